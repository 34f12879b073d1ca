''' <summary>
''' Settings dialog for the host address, user name, password, MFA choice and trusted certificate
''' issuer, read from and written back to UmaSettings. The "Use" button runs BackgroundWorker1 to
''' fetch the host's user database and auth type while BackgroundWorker2 shows a seconds countdown
''' on that button. They share the serverResponse field and the fetching and ready flags, and
''' updateLoginUI turns the fetched values into which inputs are enabled. Closing is blocked until
''' BackgroundWorker1 completes, and OK saves the fields and can refresh an open UMA.
''' </summary>
Public Class FormSettings
    Public connectionDataChanged As Boolean = False
    Public initWebMethod As Action = Nothing
    Dim serverResponse As New UserInfo
    ''' <summary>
    ''' Stays False from the IpCheck click until BackgroundWorker1 completes, and
    ''' FormSettings_FormClosing cancels every close in that span.
    ''' </summary>
    Dim closeable As Boolean = True
    ''' <summary>
    ''' Keeps BackgroundWorker2's countdown loop running. It is cleared by a failed fetch in
    ''' refreshUserDbInfo or by BackgroundWorker1's completion.
    ''' </summary>
    Dim fetching As Boolean = False
    ''' <summary>
    ''' Each ready flag is set by its own worker's completion handler. IpCheck_Click needs both, so
    ''' it never starts a worker that is still busy.
    ''' </summary>
    Dim bgworker1Rdy As Boolean = True
    Dim bgworker2Rdy As Boolean = True

    Private Sub cmdClose_Click(sender As Object, e As EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub

    Private Sub cmdOk_Click(sender As Object, e As EventArgs) Handles cmdOk.Click

        If txtUmaIPAddress.Text = "" Then
            MessageBox.Show("Uma address is empty!")
            Exit Sub
        End If


        'Check whether connection settings are changed
        If UmaSettings.userName() <> txtUserName.Text Then
            connectionDataChanged = True
        ElseIf UmaSettings.userPassword() <> txtPassword.Text Then
            connectionDataChanged = True
        ElseIf UmaSettings.umaHostAddress() <> txtUmaIPAddress.Text Then
            connectionDataChanged = True
        End If

        'save settings
        UmaSettings.setUsername(txtUserName.Text)
        UmaSettings.setUserPassword(txtPassword.Text)
        UmaSettings.setUmaHostAddress(txtUmaIPAddress.Text)

        ' MFA is stored as "true" or an empty string, and FormSettings_Load treats only "true" as
        ' checked.
        If cbMFA.Checked Then
            UmaSettings.setcbMFA("true")
        Else
            UmaSettings.setcbMFA("")
        End If

        ' Unchecking the box discards the stored issuer and its expiry date together, so the
        ' issuer must be accepted again on a later connection.
        If cbTrustIssuer.Checked = False Then
            UmaSettings.clearTrustIssuer()
            UmaSettings.clearTrustCertificateExpireDate()
        End If

        Me.Close()

        'refresh uma when open
        If connectionDataChanged And AddinModule.UMAisOpen Then
            Me.Hide()
            AddinModule.refreshUMA()
        End If
    End Sub

    Private Sub FormSettings_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Centers the form in the working area of the screen holding its current location. With
        ' integer division, a left edge of 0, a width of 1920 and a form width of 400 give x =
        ' 760.
        Dim Workingrectangle As Rectangle = Screen.FromPoint(Me.Location).WorkingArea
        Dim xp As Integer = Workingrectangle.Left + (Workingrectangle.Width - Me.Width) \ 2
        Dim yp As Integer = Workingrectangle.Top + (Workingrectangle.Height - Me.Height) \ 2
        Me.Location = New System.Drawing.Point(xp, yp)


        txtUmaIPAddress.Text = UmaSettings.umaHostAddress()
        txtUserName.Text = UmaSettings.userName()
        txtPassword.Text = UmaSettings.userPassword()
        If UmaSettings.cbMFA = "true" Then
            cbMFA.Checked = True
        End If
        ' The login controls are shaped from the user database and auth type saved by an earlier
        ' fetch, and only when a host is known.
        If txtUmaIPAddress.Text <> "" Then
            updateLoginUI(UmaSettings.userDb(), UmaSettings.authType(), UmaSettings.umaHostAddress())
        End If
        ' Reset after loading so that only cmdOk_Click decides whether the connection settings
        ' changed.
        connectionDataChanged = False
        ' The trust controls are usable only while an issuer is stored, because cmdShow just
        ' displays that stored value.
        If UmaSettings.trustIssuer <> "" Then
            cbTrustIssuer.Checked = True
            cbTrustIssuer.Enabled = True
            cmdShow.Enabled = True
        Else
            cbTrustIssuer.Checked = False
            cbTrustIssuer.Enabled = False
            cmdShow.Enabled = False
        End If

    End Sub

    Private Sub cmdClearSavedData_Click(sender As Object, e As EventArgs) Handles cmdClearSavedData.Click
        txtUserName.Text = ""
        txtPassword.Text = ""
        UmaSettings.clearUserName()
        UmaSettings.clearUserPassword()
    End Sub

    Private Sub cmdShow_Click(sender As Object, e As EventArgs) Handles cmdShow.Click

        MessageBox.Show(UmaSettings.trustIssuer)

    End Sub

    Private Sub cmdInfo_Click(sender As Object, e As EventArgs) Handles cmdInfo.Click

        Dim fInfo As New FormInformation()
        fInfo.ShowDialog()

    End Sub

    Private Sub cmdTestUserdata_Click(sender As Object, e As EventArgs) Handles cmdTestUserdata.Click

        Dim noConnection As String = "Can't connect to host."
        Dim noUMA As String = "Host is not an UMA."
        Dim invalidCredentials As String = "Invalid credentials!"
        Dim noJSON As String = "Invalid credentials!"
        Dim successful As String = "User data check successfully."

        ' Messages switch to German when the current culture's two-letter language code is "de".
        If System.Globalization.CultureInfo.CurrentCulture.TwoLetterISOLanguageName.ToLower = "de" Then
            noConnection = "Keine Verbindung zum Host."
            noUMA = "Host ist keine UMA."
            invalidCredentials = "Benutzerdaten sind falsch!"
            noJSON = "Ungültige Antwort!"
            successful = "Benutzerdaten wurden erfolgreich überprüft."
        End If

        Cursor.Current = Cursors.WaitCursor
        ' The optional hook set by the caller runs before the request, on the UI thread.
        If (initWebMethod IsNot Nothing) Then
            initWebMethod()
        End If


        Cursor.Current = Cursors.WaitCursor
        Dim url As String = "https://" & txtUmaIPAddress.Text & "/spcgi.cgi"

        'escape json string
        Dim user As String = txtUserName.Text
        Dim pass As String = txtPassword.Text

        ' Backslashes are escaped before quotes. Reversing the order would double the backslash
        ' added for each quote, so a"b must become a\"b and not a\\"b.
        user = user.Replace("\", "\\")
        user = user.Replace("""", "\""")
        pass = pass.Replace("\", "\\")
        pass = pass.Replace("""", "\""")

        Dim data As String = "{""command"":""login"",""arguments"":{""username"":""" & user & """,""password"":""" & pass & """}}"

        ' Besides a response body, the result can be "" (no usable answer), "offline" or "404",
        ' and each of these gets its own message.
        Dim js As String = Uma.sendHttpRequestPost(url, data)
        If js = "" Then
            Cursor.Current = Cursors.Arrow

            MessageBox.Show(noJSON)
        ElseIf js = "offline" Then
            Cursor.Current = Cursors.Arrow
            MessageBox.Show(noConnection)
        ElseIf js = "404" Then
            Cursor.Current = Cursors.Arrow
            MessageBox.Show(noUMA)
        Else
            Dim state As String = Uma.findValueFromKey(js, "success")
            ' A reply whose "success" value is not "true" shows a message only if its text
            ' contains "credentials"; any other failure ends silently.
            If state = "true" Then
                ' An issuer may now be stored, so the trust controls are enabled to match
                ' FormSettings_Load.
                If UmaSettings.trustIssuer <> "" Then
                    cbTrustIssuer.Checked = True
                    cbTrustIssuer.Enabled = True
                    cmdShow.Enabled = True
                End If
                MessageBox.Show(successful)
                Cursor.Current = Cursors.Arrow
            Else
                Cursor.Current = Cursors.Arrow
                If js.Contains("credentials") Then
                    MessageBox.Show(invalidCredentials)
                End If
            End If
        End If

    End Sub

    Private Sub txtUmaIPAddress_Leave(sender As Object, e As EventArgs) Handles txtUmaIPAddress.Leave
        txtUmaIPAddress.Text = txtUmaIPAddress.Text.Replace("/", "")
        txtUmaIPAddress.Text = txtUmaIPAddress.Text.Replace("<", "")
        txtUmaIPAddress.Text = txtUmaIPAddress.Text.Replace(">", "")
        txtUmaIPAddress.Text = txtUmaIPAddress.Text.Replace("\", "")
        txtUmaIPAddress.Text = txtUmaIPAddress.Text.Replace(",", ".")
    End Sub


    ''' <summary>
    ''' Waits for the given number of milliseconds while still pumping window messages through
    ''' Application.DoEvents.
    ''' </summary>
    Private Sub wait(ByVal interval As Integer)
        Dim sw As Stopwatch = New Stopwatch()
        sw.Start()
        Do While sw.ElapsedMilliseconds < interval
            Application.DoEvents()
        Loop
        sw.Stop()
    End Sub

    ''' <summary>
    ''' Runs on BackgroundWorker1's thread. It reads the textbox and shows its message through
    ''' Me.Invoke, and leaves its result in serverResponse for the completion handler.
    ''' </summary>
    Private Sub refreshUserDbInfo()

        ' A fresh object means a failed download or parse leaves empty values rather than the
        ' previous host's answer.
        serverResponse = New UserInfo
        Dim serverIP As String = Me.Invoke(Function() txtUmaIPAddress.Text)
        Dim noConnection As String = "Can't connect to host."

        If System.Globalization.CultureInfo.CurrentCulture.TwoLetterISOLanguageName.ToLower = "de" Then

            noConnection = "Keine Verbindung zum Host."

        End If


        Dim urlRequest As String = "https://" & serverIP & "/getuserdbinfo"

        Try
            Using client As WebClient = New WebClient(30000)
                'check the server's certificate, asking the user where it isn't trusted
                Net.ServicePointManager.ServerCertificateValidationCallback =
                        New Net.Security.RemoteCertificateValidationCallback(AddressOf Uma.ValidateServerCertificate)
                Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.SystemDefault

                Dim content As String = client.DownloadString(urlRequest)
                serverResponse = Newtonsoft.Json.JsonConvert.DeserializeObject(Of UserInfo)(content)
            End Using

        Catch ex As Exception
            DebugData.Instance.AddMessage("refreshUserDbInfo() Exception: " + ex.ToString())
        End Try

        ' In VB, Nothing compares equal to "", so both a missing and an empty userdb take the
        ' failure branch.
        If serverResponse.userdb <> "" Then
            DebugData.Instance.AddMessage(urlRequest & ": " & serverResponse.userdb & ", " & serverResponse.authtype)
        Else
            ' Clearing fetching here stops the countdown right away instead of at completion.
            fetching = False
            Me.Invoke(Sub() MessageBox.Show(noConnection))
            DebugData.Instance.AddMessage(urlRequest & ": no /getuserdbinfo response")
        End If

        ' The values are saved even after a failure, which replaces the earlier stored values with
        ' empty ones.
        UmaSettings.setUserDb(serverResponse.userdb)
        UmaSettings.setAuthType(serverResponse.authtype)

    End Sub

    ''' <summary>
    ''' Maps the user database and auth type to the login controls. Setting cbMFA.Checked can raise
    ''' cbMFA_CheckedChanged, which clears the credentials and toggles the buttons. For example,
    ''' AZURE_AD with "acf" forces MFA on and disables every credential input.
    ''' </summary>
    Private Sub updateLoginUI(userdb As String, authtype As String, url As String)
        If userdb = "AD" Or userdb = "LDAP" Or userdb = "LOCAL" Then
            txtUserName.Enabled = True
            txtPassword.Enabled = True
            cbMFA.Enabled = False
            cbMFA.Checked = False
        ElseIf userdb = "AZURE_AD" And authtype = "ropc" Then
            txtUserName.Enabled = True
            txtPassword.Enabled = True
            cbMFA.Enabled = False
            cbMFA.Checked = False
        ElseIf userdb = "AZURE_AD" And authtype = "acf" Then
            txtUserName.Enabled = False
            txtPassword.Enabled = False
            cbMFA.Enabled = False
            cbMFA.Checked = True
        ElseIf userdb = "AZURE_AD" And authtype = "both" Then
            txtUserName.Enabled = True
            txtPassword.Enabled = True
            cbMFA.Enabled = True
            If cbMFA.Checked Then
                txtUserName.Enabled = False
                txtPassword.Enabled = False
            End If
        Else
            txtUserName.Enabled = True
            txtPassword.Enabled = True
            cbMFA.Enabled = True
            If cbMFA.Checked Then
                txtUserName.Enabled = False
                txtPassword.Enabled = False
            End If

        End If

    End Sub
    Private Sub cbMFA_CheckedChanged(sender As Object, e As EventArgs) Handles cbMFA.CheckedChanged
        ' With MFA on, no credentials are kept or tested, so the fields are emptied and the test
        ' and clear buttons are disabled.
        If cbMFA.Checked Then
            txtUserName.Clear()
            txtPassword.Clear()
            txtUserName.Enabled = False
            txtPassword.Enabled = False
            cmdClearSavedData.Enabled = False
            cmdTestUserdata.Enabled = False
        ElseIf cbMFA.Checked = False Then
            txtUserName.Enabled = True
            txtPassword.Enabled = True
            cmdClearSavedData.Enabled = True
            cmdTestUserdata.Enabled = True
        End If
    End Sub

    Private Sub IpCheck_Click(sender As Object, e As EventArgs) Handles IpCheck.Click

        ' Both workers must be idle. BackgroundWorker2 can finish up to about a second after
        ' BackgroundWorker1, and a click during that gap does nothing.
        If bgworker1Rdy And bgworker2Rdy Then
            IpCheck.Enabled = False
            txtUmaIPAddress.Enabled = False
            cmdOk.Enabled = False
            cmdClose.Enabled = False
            cbMFA.Enabled = False
            cmdTestUserdata.Enabled = False
            closeable = False
            Me.Cursor = Cursors.WaitCursor
            bgworker1Rdy = False
            bgworker2Rdy = False
            fetching = True
            BackgroundWorker1.RunWorkerAsync()
            BackgroundWorker2.RunWorkerAsync()
        End If

    End Sub

    Private Sub BackgroundWorker1_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        refreshUserDbInfo()

    End Sub


    Private Sub BackgroundWorker1_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted


        ' This handler runs on the UI thread after refreshUserDbInfo returns, so serverResponse
        ' already holds the fetched values or empty ones.
        updateLoginUI(serverResponse.userdb, serverResponse.authtype, txtUmaIPAddress.Text)
        Me.Cursor = Cursors.Default
        IpCheck.Enabled = True
        txtUmaIPAddress.Enabled = True
        cmdOk.Enabled = True
        cmdClose.Enabled = True
        ' The test button stays disabled while MFA is checked, matching cbMFA_CheckedChanged.
        If cbMFA.Checked = False Then
            cmdTestUserdata.Enabled = True
        End If

        closeable = True
        fetching = False
        bgworker1Rdy = True
    End Sub

    Private Sub FormSettings_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing

        e.Cancel = Not closeable
    End Sub

    Private Sub BackgroundWorker2_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker2.DoWork
        ' The first tick comes after one second and shows 29, then the count drops by one each
        ' second while fetching stays True.
        System.Threading.Thread.Sleep(1000)
        Dim percentage As Integer = 30
        While fetching

            percentage = percentage - 1
            BackgroundWorker2.ReportProgress(percentage)
            System.Threading.Thread.Sleep(1000)
        End While

    End Sub

    Private Sub BackgroundWorker2_ProgressChanged(sender As Object, e As System.ComponentModel.ProgressChangedEventArgs) Handles BackgroundWorker2.ProgressChanged
        Dim time As String = CStr(e.ProgressPercentage)
        Me.IpCheck.Text = time + "s"

    End Sub

    ''' <summary>
    ''' Restores the button caption that the countdown replaced, in German when the culture is "de".
    ''' </summary>
    Private Sub BackgroundWorker2_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker2.RunWorkerCompleted
        Dim Btext As String = "Use"
        If System.Globalization.CultureInfo.CurrentCulture.TwoLetterISOLanguageName.ToLower = "de" Then
            Btext = "Benutzen"
        End If
        Me.IpCheck.Text = Btext
        bgworker2Rdy = True
    End Sub
End Class
