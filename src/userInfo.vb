''' <summary>
''' Holds four string values for a user, each set to an empty string rather than Nothing.
''' </summary>
Public Class UserInfo
    Public Property userdb As String
    Public Property tenantid As String
    Public Property clientid As String
    Public Property authtype As String

    Public Sub New()
        Me.userdb = ""
        Me.tenantid = ""
        Me.clientid = ""
        Me.authtype = ""
    End Sub
End Class
