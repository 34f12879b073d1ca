Imports System.Net

Public Class WebClient
    Inherits Net.WebClient

    Private _TimeoutMS As Integer = 0

    ' on default use no timeout
    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(TimeoutMS As Integer)
        MyBase.New()
        _TimeoutMS = TimeoutMS
    End Sub

    ''' <summary>
    ''' Write only property. Set the Timeout in miliseconds.
    ''' </summary>
    Public WriteOnly Property setTimeout() As Integer
        Set(value As Integer)
            _TimeoutMS = value
        End Set
    End Property

    Protected Overrides Function GetWebRequest(address As Uri) As Net.WebRequest
        Dim request As WebRequest = MyBase.GetWebRequest(address)

        If Me._TimeoutMS <> 0 Then
            request.Timeout = Me._TimeoutMS
        End If

        Return request
    End Function

End Class
