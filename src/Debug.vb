Imports System.Windows.Forms.Form
Imports System.Security.Permissions

Public Class Debug
    Private messageCount As Integer = 0

    ''' <summary>
    ''' Class style bit that disables the window's close button; OR-ing it keeps the existing
    ''' styles.
    ''' </summary>
    Const CP_NOCLOSE_BUTTON As Integer = &H200

    Protected Overrides ReadOnly Property CreateParams() As CreateParams
        Get
            Dim myCp As CreateParams = MyBase.CreateParams
            myCp.ClassStyle = myCp.ClassStyle Or CP_NOCLOSE_BUTTON
            Return myCp
        End Get
    End Property

    Public Sub StartTimer()
        updateTimer.Enabled = True
    End Sub

    Public Sub StopTimer()
        updateTimer.Stop()
    End Sub

    Private Sub updateTimer_Tick(sender As Object, e As EventArgs) Handles updateTimer.Tick
        ' Polls the shared list and rebuilds the whole box only when the count differs from the
        ' last tick.
        If messageCount <> DebugData.Instance.debugMessages.Count Then
            messageCount = DebugData.Instance.debugMessages.Count
            debugText.Text = "" ' clear the box.
            For Each msg As String In DebugData.Instance.debugMessages
                debugText.AppendText(msg)
                debugText.AppendText(Environment.NewLine)
                ' Moving the caret to the end and scrolling keeps the newest message in view.
                debugText.SelectionStart = debugText.Text.Length
                debugText.ScrollToCaret()
            Next
        End If
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' Clears the shared list as well, so the box does not refill on the next tick.
        DebugData.Instance.ClearMessages()
        debugText.Clear()
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        ' Pauses updates; Button3 resumes them.
        updateTimer.Enabled = False
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        updateTimer.Enabled = True
    End Sub

End Class
