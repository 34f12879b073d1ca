Imports System.Net.Security
Imports MimeKit
Imports Newtonsoft.Json.Linq
Imports Xunit

''' <summary>
''' The add-in's calls to the archive, against the stand-in of stubs/uma.
''' </summary>
Public Class ServerTests

    ''' <summary>
    ''' Runs before each test, since xUnit makes a new instance for each one.
    ''' </summary>
    Public Sub New()
        UseStandIn()
    End Sub

    Private Function login() As JObject
        ' The answer is JSON, and the tests read its sessionid and token.
        Dim answer = Uma.sendHttpRequestPost("https://localhost/spcgi.cgi", "{""command"":""login"",""arguments"":{""username"":""" & User & """,""password"":""" & Password & """}}")
        Return JObject.Parse(answer)
    End Function

    <Fact>
    Public Sub SessionIsValidAfterLoginAndInvalidAfterLogout()
        Dim sessionId As String = login()("sessionid")
        Assert.True(Uma.checkForValidSession(sessionId))

        Dim browser As New OWebBrowser With {.sessionId = sessionId}
        browser.logout()
        ' Logout clears the browser's session id, and the server then refuses the old one.
        Assert.Equal("", browser.sessionId)
        Assert.False(Uma.checkForValidSession(sessionId))
    End Sub

    <Fact>
    Public Sub DownloadReturnsTheArchivedMessage()
        Dim message As New MimeMessage()
        message.From.Add(New MailboxAddress("Carla", "carla@sample.example"))
        message.Subject = "Archived " & Guid.NewGuid().ToString("N")
        message.Body = New TextPart("plain") With {.Text = "kept in the archive"}
        Dim uid As String = ""
        ' Appended straight to the import folder over IMAP; Value reads the UID from the append
        ' result, so the server must return one.
        WithImportFolder(MailKit.FolderAccess.ReadWrite, Sub(folder) uid = folder.Append(message).Value.Id.ToString())

        Dim session = login()
        Dim eml = Uma.downloadEmlFromUma(session("sessionid"), session("token"), uid, "import", "localhost")
        Assert.Contains("Subject: " & message.Subject, eml)
        ' A wrong token gives the string "404", not an exception.
        Assert.Equal("404", Uma.downloadEmlFromUma(session("sessionid"), "wrong", uid, "import", "localhost"))
    End Sub

    <Fact>
    Public Sub PostAnswersOfflineAndNotFound()
        ' Failures come back as strings: nothing listens on port 1, which gives "offline", and an
        ' unknown path on a live server gives "404".
        Assert.Equal("offline", Uma.sendHttpRequestPost("https://localhost:1/spcgi.cgi", "{}"))
        Assert.Equal("404", Uma.sendHttpRequestPost("https://localhost/nothing.cgi", "{}"))
    End Sub

    <Fact>
    Public Sub ConnectImapTellsTheCauseOfAFailure()
        Dim conn As MailKit.Net.Imap.ImapClient = Nothing
        Dim folder As MailKit.IMailFolder = Nothing
        Assert.Equal(ConnError.None, Uma.connectImap(conn))
        Assert.Equal(ConnError.None, Uma.getUmaImportFolder(conn, folder))
        Assert.Equal("import", folder.Name)
        conn.Disconnect(True)

        ' A reconnect during an import, before any web call has set the process-wide callback.
        Net.ServicePointManager.ServerCertificateValidationCallback = Nothing
        conn = Uma.Reconnect()
        Assert.True(conn IsNot Nothing AndAlso conn.IsAuthenticated)
        conn.Disconnect(True)

        ' A rejected login is told apart from an unreachable server: here by the wrong password,
        ' and below by an address with no listener.
        UmaSettings.setUserPassword("wrong")
        Assert.Equal(ConnError.UmaWrongCredentials, Uma.connectImap(conn))

        UseStandIn("127.0.0.3")
        Assert.Equal(ConnError.UmaSocketError, Uma.connectImap(conn))
    End Sub

    <Fact>
    Public Sub TrustedIssuerAndExpiryAreTakenWithoutADialog()
        Assert.True(Uma.ValidateServerCertificate(Nothing, Certificate, Nothing, SslPolicyErrors.RemoteCertificateChainErrors))
    End Sub
End Class
