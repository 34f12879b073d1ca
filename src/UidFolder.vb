''' <summary>
''' Pairs an archived mail's uid with its folder, both empty at first; a restore downloads each mail
''' by these two values.
''' </summary>
Public Class UidFolder
    Public Property uid As String
    Public Property folder As String

    Public Sub New()
        Me.uid = ""
        Me.folder = ""
    End Sub
End Class
