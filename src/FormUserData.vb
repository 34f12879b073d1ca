''' <summary>
''' Dialog that collects a user name and password, prefilled with setUserName and setUserPassword
''' and read back with userName and userPassword after it closes. OK, or Enter in the password box,
''' passes both values to UmaSettings only when the save box is checked, then closes. Cancel blanks
''' both fields first, so a caller that reads them after ShowDialog gets empty strings.
''' </summary>
Public Class FormUserData
    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        txtPassword.Text = ""
        txtUserName.Text = ""
        Me.Close()
    End Sub

    Private Sub ProcessOkAction()
        If (cbSaveCredentials.Checked = True) Then
            UmaSettings.setUsername(txtUserName.Text)
            UmaSettings.setUserPassword(txtPassword.Text)
        End If
        Me.Close()
    End Sub

    ''' <summary>
    ''' Unchecks and locks the save box, so ProcessOkAction skips the UmaSettings calls while this
    ''' dialog is open.
    ''' </summary>
    Public Sub disableSaveCredentials()
        cbSaveCredentials.Checked = False
        cbSaveCredentials.Enabled = False
    End Sub

    Private Sub cmdOk_Click(sender As Object, e As EventArgs) Handles cmdOk.Click
        ProcessOkAction()
    End Sub

    Public Sub setUserName(userName As String)
        txtUserName.Text = userName
    End Sub

    Public Function userName() As String
        Return txtUserName.Text
    End Function

    Public Sub setUserPassword(userPassword As String)
        txtPassword.Text = userPassword
    End Sub

    Public Function userPassword() As String
        Return txtPassword.Text
    End Function

    Private Sub FormUserData_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Centers the dialog in the working area of the screen that holds its current location;
        ' for example, an area at left 0 with width 1920 and a form width of 400 gives x = (1920 -
        ' 400) \ 2 = 760.
        Dim screenArea As Rectangle = System.Windows.Forms.Screen.FromPoint(Me.Location).WorkingArea
        Dim x As Integer = screenArea.Left + ((screenArea.Width - Me.Width) \ 2)
        Dim y As Integer = screenArea.Top + ((screenArea.Height - Me.Height) \ 2)
        Me.Location = New Point(x, y)
    End Sub

    Private Sub txtUserName_KeyUp(sender As Object, e As KeyEventArgs) Handles txtUserName.KeyUp
        If (e.KeyCode = Keys.Enter) Then
            txtPassword.Focus()
        End If
    End Sub

    Private Sub txtPassword_KeyUp(sender As Object, e As KeyEventArgs) Handles txtPassword.KeyUp
        If (e.KeyCode = Keys.Enter) Then
            ProcessOkAction()
        End If
    End Sub
End Class
