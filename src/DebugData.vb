''' <summary>
''' Keeps one shared debug log and its viewer window. The Instance property creates the object on
''' first use, and AddMessage appends text only while isDebugEnabled is true. The Debug form polls
''' debugMessages on a timer that ShowWindow starts and CloseWindow stops. The window is created
''' together with the instance.
''' </summary>
Public Class DebugData
    ' Singleton design pattern, https://en.wikipedia.org/wiki/Singleton_pattern
    Public isDebugEnabled As Boolean = False
    Public debugMessages As New List(Of String)
    Private debugWindow As Debug = New Debug
    Private Shared instanceObject As DebugData = Nothing

    Private Sub New()
        ' Do nothing here.
    End Sub

    Public Sub AddMessage(message As String)
        If isDebugEnabled Then
            debugMessages.Add(message)
        End If
    End Sub

    Public Sub ClearMessages()
        debugMessages.Clear()
    End Sub

    Public Sub ShowWindow()
        debugWindow.StartTimer()
        debugWindow.Show()
    End Sub

    Public Sub CloseWindow()
        debugWindow.StopTimer()
        debugWindow.Hide()
    End Sub

    Public Shared ReadOnly Property Instance() As DebugData
        Get
            If IsNothing(instanceObject) Then
                instanceObject = New DebugData
            End If
            Return instanceObject
        End Get
    End Property

End Class
