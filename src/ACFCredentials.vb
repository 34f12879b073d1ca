''' <summary>
''' Holds four strings (state, access token, account username and error message), each set to an
''' empty string when constructed, so none starts as Nothing.
''' </summary>
Public Class ACFCredentials
    Public Property state As String
    Public Property accessToken As String
    Public Property accountUsername As String
    Public Property errorMessage As String

    Public Sub New()
        Me.state = ""
        Me.accessToken = ""
        Me.accountUsername = ""
        Me.errorMessage = ""
    End Sub
End Class
