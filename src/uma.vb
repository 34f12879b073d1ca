Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates
Imports MailKit.Net.Imap
Imports MailKit.Security
Imports MailKit

Module Uma
    Public Const TOKENLENGTHTOSTERNERISE As Integer = 3
    ''' <summary>
    ''' Shared by both request functions: useragent is sent as the User-Agent header, and an empty
    ''' userLanguage makes them derive Accept-Language from the current culture.
    ''' </summary>
    Public useragent As String = ""
    Public userLanguage As String = ""
    ''' <summary>
    ''' Fetches a message as .eml through getdocument.cgi, using emailId both as uid and as the file
    ''' name. Only the folder is URL-escaped; the other values go into the query string as given.
    ''' The result is whatever sendHttpRequest returns, including its "offline" and "404" markers or
    ''' an empty string for other HTTP errors.
    ''' </summary>
    Public Function downloadEmlFromUma(sessionId As String, token As String, emailId As String, emailFolder As String, umaAddress As String) As String
        Dim content As String
        Dim emlHttpCommand As String = "https://" & umaAddress & "/getdocument.cgi?sessionid=" & sessionId & "&token=" & token & "&command=getemail" + "&uid=" & emailId & "&mimeid=" & "&folder=" & Uri.EscapeDataString(emailFolder) & "&filename=" & emailId & ".eml"
        content = sendHttpRequest(emlHttpCommand)

        Return content
    End Function

    ''' <summary>
    ''' Asks the server whether sessionId is still alive by posting a noop command. If no host is
    ''' stored, the settings dialog is shown once, and an exception is thrown when the host is still
    ''' empty after it closes.
    ''' </summary>
    Public Function checkForValidSession(sessionId As String) As Boolean
        Dim umaAddress As String = UmaSettings.umaHostAddress()
        Dim settingsForm As FormSettings
        If umaAddress = "" Then
            settingsForm = New FormSettings
            settingsForm.ShowDialog()
            umaAddress = UmaSettings.umaHostAddress()
            If umaAddress = "" Then
                Throw New Exception("Host address is empty!")
            End If
        End If

        Dim webString As String = "https://" & umaAddress & "/spcgi.cgi"
        ' Produces {command:"noop", sessionid: "<id>"} with unquoted keys; sessionId is inserted
        ' without escaping.
        Dim post As String = "{command:" & Chr(34) & "noop" & Chr(34) & ", sessionid: " & Chr(34) & sessionId & Chr(34) + "}"
        Dim content As String = sendHttpRequestPost(webString, post)
        If content = "" Then Return False

        ' Only a reply whose success value parses to exactly true counts; "offline", "404" or a
        ' reply without that key gives an empty value and therefore False.
        If findValueFromKey(content, "success") = "true" Then
            Return (True)
        End If
        Return (False)
    End Function


    ''' <summary>
    ''' Sends a POST with no body to url through the system proxy and returns the response text. A
    ''' WebException without a response returns "offline", a 404 returns "404", and any other HTTP
    ''' error returns an empty string; other exceptions propagate. Only the part before "?" is
    ''' logged, so query values such as session id and token stay out of the debug log.
    ''' </summary>
    Public Function sendHttpRequest(url As String) As String
        DebugData.Instance.AddMessage("Send: " & Split(url, "?")(0))
        ' Help: https://stackoverflow.com/questions/2859790/the-request-was-aborted-could-not-create-ssl-tls-secure-channel
        ServicePointManager.ServerCertificateValidationCallback = AddressOf ValidateServerCertificate
        ' Wir verwenden das maximale SSL/TLS welches unterstützt wird
        ServicePointManager.SecurityProtocol = SecurityProtocolType.SystemDefault
        ' 1. Daten aufbereiten ("Connection URL")
        Dim checkedUri As New System.Uri(url)
        Dim returnContent As String = ""
        ' 2. Request vorausfüllen
        Try
            Dim myWebProxy As System.Net.IWebProxy
            myWebProxy = WebRequest.GetSystemWebProxy()
            ' The proxy authenticates with the logged-on user's network credentials, as does the
            ' request itself.
            myWebProxy.Credentials = CredentialCache.DefaultNetworkCredentials
            Dim myUri As New Uri(url)
            Dim proxyUri As Uri = myWebProxy.GetProxy(myUri)
            DebugData.Instance.AddMessage("Use proxy " + proxyUri.AbsoluteUri.ToString)
            Dim httpWebRequestID As HttpWebRequest = DirectCast(WebRequest.Create(myUri), HttpWebRequest)
            httpWebRequestID.Credentials = CredentialCache.DefaultCredentials
            httpWebRequestID.Method = "POST"
            httpWebRequestID.Proxy = myWebProxy
            ' The 5000 ms limit covers GetResponse; a timeout raises a WebException without a
            ' response and therefore ends as "offline".
            httpWebRequestID.Timeout = 5000

            httpWebRequestID.UserAgent = useragent
            Dim heads As System.Net.WebHeaderCollection = httpWebRequestID.Headers
            Dim userLangHeader As String
            ' With no configured language, the two-letter culture name is doubled into a region
            ' form: culture de gives "de-DE", and culture en gives "en-EN".
            If userLanguage = "" Then
                userLangHeader = CultureInfo.CurrentCulture.TwoLetterISOLanguageName
                userLangHeader += ("-" & userLangHeader.ToUpper)
                DebugData.Instance.AddMessage("SHR: Language is empty. Set " + userLangHeader)
            Else
                userLangHeader = userLanguage
                DebugData.Instance.AddMessage("SHR: Find Language. Set " + userLangHeader)
            End If
            heads.Add("Accept-Language:" & userLangHeader)

            Dim responseID As HttpWebResponse = DirectCast(httpWebRequestID.GetResponse(), HttpWebResponse)

            Dim streamID As Stream = responseID.GetResponseStream()
            Dim streamReaderID As New StreamReader(streamID)
            returnContent = streamReaderID.ReadToEnd()
            streamReaderID.Close()
            streamID.Close()
            responseID.Close()
        Catch wex As System.Net.WebException
            Dim response As System.Net.HttpWebResponse = wex.Response
            If response Is Nothing Then
                returnContent = "offline"
            ElseIf response.StatusCode = System.Net.HttpStatusCode.NotFound Then
                returnContent = "404"
            End If
            If response IsNot Nothing Then response.Close()

        End Try
        DebugData.Instance.AddMessage("Recv: " & returnContent)
        Return returnContent
    End Function

    ''' <summary>
    ''' Uses the same request setup and error mapping as sendHttpRequest, but writes postData as a
    ''' UTF-8 body labelled form-urlencoded. It also logs the exception message, status code and
    ''' headers. Only the body length is logged, not its content.
    ''' </summary>
    Public Function sendHttpRequestPost(url As String, postData As String) As String
        DebugData.Instance.AddMessage("Send: " & Split(url, "?")(0))
        DebugData.Instance.AddMessage("Post: " & Len(postData) & " characters")
        ' Help: https://stackoverflow.com/questions/2859790/the-request-was-aborted-could-not-create-ssl-tls-secure-channel
        ServicePointManager.ServerCertificateValidationCallback = AddressOf ValidateServerCertificate
        ' Wir verwenden das maximale SSL/TLS welches unterstützt wird
        ServicePointManager.SecurityProtocol = SecurityProtocolType.SystemDefault
        ' 1. Daten aufbereiten ("Connection URL")
        Dim checkedUri As New System.Uri(url)
        Dim returnContent As String = ""
        ' 2. Request vorausfüllen
        Try
            Dim myWebProxy As System.Net.IWebProxy
            myWebProxy = WebRequest.GetSystemWebProxy()
            myWebProxy.Credentials = CredentialCache.DefaultNetworkCredentials
            Dim myUri As New Uri(url)
            Dim proxyUri As Uri = myWebProxy.GetProxy(myUri)
            DebugData.Instance.AddMessage("Use proxy " + proxyUri.AbsoluteUri.ToString)
            Dim httpWebRequestID As HttpWebRequest = DirectCast(WebRequest.Create(myUri), HttpWebRequest)
            httpWebRequestID.Credentials = CredentialCache.DefaultCredentials
            httpWebRequestID.Method = "POST"
            httpWebRequestID.Proxy = myWebProxy
            httpWebRequestID.Timeout = 5000

            httpWebRequestID.UserAgent = useragent
            Dim heads As System.Net.WebHeaderCollection = httpWebRequestID.Headers
            Dim userLangHeader As String
            If userLanguage = "" Then
                userLangHeader = CultureInfo.CurrentCulture.TwoLetterISOLanguageName
                userLangHeader += ("-" & userLangHeader.ToUpper)
                DebugData.Instance.AddMessage("SHRP: Language is empty. Set " + userLangHeader)
            Else
                userLangHeader = userLanguage
                DebugData.Instance.AddMessage("SHRP: Find Language. Set " + userLangHeader)
            End If
            heads.Add("Accept-Language:" & userLangHeader)
            Dim PostBytes() As Byte = System.Text.Encoding.UTF8.GetBytes(postData)
            httpWebRequestID.ContentType = "application/x-www-form-urlencoded; charset=UTF-8"
            ' ContentLength must be the byte count, not the string length, because non-ASCII
            ' characters take several UTF-8 bytes; it has to be set before GetRequestStream.
            httpWebRequestID.ContentLength = PostBytes.Length
            Dim dataStream As Stream
            dataStream = httpWebRequestID.GetRequestStream()
            dataStream.Write(PostBytes, 0, PostBytes.Length)
            dataStream.Flush()
            dataStream.Close()
            Dim responseID As HttpWebResponse = DirectCast(httpWebRequestID.GetResponse(), HttpWebResponse)

            dataStream = responseID.GetResponseStream()
            Dim streamReaderID As New StreamReader(dataStream)
            returnContent = streamReaderID.ReadToEnd()
            streamReaderID.Close()
            dataStream.Close()
            responseID.Close()
        Catch wex As System.Net.WebException
            If Not wex Is Nothing Then
                DebugData.Instance.AddMessage(wex.Message)
            End If
            Dim response As System.Net.HttpWebResponse = wex.Response
            If Not response Is Nothing Then
                DebugData.Instance.AddMessage("Http response error, see below!")
                DebugData.Instance.AddMessage("Error : " + response.StatusCode.ToString)
                DebugData.Instance.AddMessage("Http headers: " + response.Headers.ToString)
            End If

            If response Is Nothing Then
                returnContent = "offline"
            ElseIf response.StatusCode = System.Net.HttpStatusCode.NotFound Then
                returnContent = "404"
            End If
            If response IsNot Nothing Then response.Close()
        End Try
        DebugData.Instance.AddMessage("Recv: " & returnContent)
        Return returnContent
    End Function

    ''' <summary>
    ''' Certificate callback shared by the HTTP functions, where it is set on the static
    ''' ServicePointManager and so applies to every HttpWebRequest in the process, and by the IMAP
    ''' clients. A certificate without policy errors passes. Otherwise, one whose issuer and
    ''' expiration string both match the stored pair passes without asking. Anything else opens
    ''' FormAcceptCertificate modally.
    ''' </summary>
    Public Function ValidateServerCertificate(sender As Object, certificate As X509Certificate,
                                              chain As X509Chain, policyErrors As SslPolicyErrors) As Boolean
        If policyErrors = SslPolicyErrors.None Then
            DebugData.Instance.AddMessage("Certificate is trusted!")
            Return True
        End If
        Dim trustIssuer = UmaSettings.trustIssuer()
        If trustIssuer <> "" AndAlso (trustIssuer = certificate.Issuer And UmaSettings.trustCertificateExpireDate = certificate.GetExpirationDateString) Then
            DebugData.Instance.AddMessage("Certificate is valid!")
            Return True
        End If
        ' system certificate is not valid or user wants to override
        Dim acceptCertificateForm = New FormAcceptCertificate(certificate)
        acceptCertificateForm.ShowDialog()
        ' The pair is remembered only when the user both accepts and chooses to trust the issuer.
        ' Any other answer, including a one-time accept, clears the stored pair, so the next
        ' certificate with errors prompts again.
        If acceptCertificateForm.userTrustIssuer And acceptCertificateForm.userAccepted Then
            UmaSettings.setTrustIssuer(certificate.Issuer)
            UmaSettings.setTrustCertificateExpireDate(certificate.GetExpirationDateString)
        Else
            UmaSettings.clearTrustIssuer()
            UmaSettings.clearTrustCertificateExpireDate()
        End If
        Return acceptCertificateForm.userAccepted
    End Function

    ''' <summary>
    ''' Reads a value from flat JSON-like text without a parser: it takes the text from the first
    ''' occurrence of key up to the next comma, splits it on colons and returns the second piece
    ''' with quotes removed. Example: {"success":true,"id":5} with key success gives the slice
    ''' success":true, the pieces success" and true, and the result true. The first match anywhere
    ''' in the text is used. Empty data, a missing key or a slice without a colon returns an empty
    ''' string.
    ''' </summary>
    Public Function findValueFromKey(data As String, key As String) As String
        If data = "" Then Return ""
        Dim ret As String = ""
        Try
            Dim indexOfKey As Integer = data.IndexOf(key)
            If indexOfKey = -1 Then
                Return ""
            End If
            Dim indexOfDelimitor = data.IndexOf(",", indexOfKey)
            If indexOfDelimitor = -1 Then
                indexOfDelimitor = data.Length
            End If
            Dim length As Integer = indexOfDelimitor - indexOfKey
            Dim splitArray As String() = data.Substring(indexOfKey, length).Split(":"c)
            If splitArray.Length > 1 Then
                ret = splitArray(1)
            End If
            ret = ret.Replace(Chr(34), "").Trim
        Catch
            DebugData.Instance.debugMessages.Add("Error on find value for key")
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' Opens an IMAP connection over implicit TLS on port 993 to the stored host and logs in. conn
    ''' is assigned only after a successful login, so on any failure the caller's variable keeps its
    ''' previous value. Authentication failures map to UmaWrongCredentials, socket failures to
    ''' UmaSocketError and anything else to Unknown, each after disconnecting if the connection was
    ''' already open.
    ''' </summary>
    Public Function connectImap(ByRef conn As ImapClient) As ConnError
        Dim umaUser As String = UmaSettings.userName
        Dim umaPassword As String = UmaSettings.userPassword
        Dim umaAddress As String = UmaSettings.umaHostAddress
        ' If either stored value is empty, the credentials dialog is shown prefilled. Its fields
        ' are read after it closes, so Cancel yields two empty strings, and OK with the save box
        ' checked also stores the values in UmaSettings.
        If umaUser = "" Or umaPassword = "" Then
            Dim userCredentialsForm As New FormUserData
            userCredentialsForm.setUserName(umaUser)
            userCredentialsForm.setUserPassword(umaPassword)
            userCredentialsForm.ShowDialog()
            umaUser = userCredentialsForm.userName()
            umaPassword = userCredentialsForm.userPassword()
        End If
        Dim imapClient As New ImapClient
        ' Uses the same certificate callback as the HTTP functions, so the trust prompt and the
        ' stored issuer pair apply here too.
        imapClient.ServerCertificateValidationCallback = AddressOf ValidateServerCertificate
        Try
            imapClient.Connect(umaAddress, 993, SecureSocketOptions.SslOnConnect, Nothing)
            imapClient.Authenticate(umaUser, umaPassword, Nothing)
            conn = imapClient
        Catch ex As MailKit.Security.AuthenticationException
            If imapClient.IsConnected Then
                imapClient.Disconnect(True, Nothing)
            End If
            Return ConnError.UmaWrongCredentials
        Catch ex As System.Net.Sockets.SocketException
            DebugData.Instance.AddMessage("Socket Exception.")
            If imapClient.IsConnected Then
                imapClient.Disconnect(True, Nothing)
            End If
            Return ConnError.UmaSocketError
        Catch ex As Exception
            DebugData.Instance.AddMessage("Imap connection counldn't be established because of an exception.")
            DebugData.Instance.AddMessage(ex.Message)
            If imapClient.IsConnected Then
                imapClient.Disconnect(True, Nothing)
            End If
            Return ConnError.Unknown
        End Try
        Return ConnError.None
    End Function

    ''' <summary>
    ''' Builds a fresh authenticated client from the stored settings without prompting. On any
    ''' failure it logs the message, disposes the client and returns Nothing, so callers must check
    ''' the result.
    ''' </summary>
    Public Function Reconnect() As MailKit.Net.Imap.ImapClient
        Dim NewConn As New MailKit.Net.Imap.ImapClient
        Try
            NewConn.ServerCertificateValidationCallback = AddressOf ValidateServerCertificate
            NewConn.Connect(UmaSettings.umaHostAddress(), 993, SecureSocketOptions.SslOnConnect, Nothing)
            NewConn.Authenticate(UmaSettings.userName(), UmaSettings.userPassword(), Nothing)

        Catch e As Exception
            DebugData.Instance.AddMessage(e.Message)
            NewConn.Dispose()
            Return Nothing
        End Try
        Return NewConn
    End Function

    ''' <summary>
    ''' Looks for a direct subfolder named exactly import, compared case-sensitively, in the first
    ''' personal namespace. importFolder is reset to Nothing first and stays Nothing, with
    ''' UmaImportFolderIsNothing returned, when the folder is absent or any call throws, for example
    ''' when the server lists no personal namespace.
    ''' </summary>
    Public Function getUmaImportFolder(conn As MailKit.Net.Imap.ImapClient, ByRef importFolder As MailKit.IMailFolder) As ConnError
        Dim retError As ConnError = ConnError.None
        importFolder = Nothing
        Try
            Dim personal = conn.GetFolder(conn.PersonalNamespaces(0))
            ' GetSubfolders(False) lists all subfolders, not only subscribed ones.
            For Each item In personal.GetSubfolders(False, Nothing)
                If item.Name = "import" Then
                    importFolder = item
                    Exit For
                End If
            Next
        Catch ex As Exception
            DebugData.Instance.AddMessage(ex.Message)
            retError = ConnError.UmaImportFolderIsNothing
        End Try
        If importFolder Is Nothing Then
            retError = ConnError.UmaImportFolderIsNothing
        End If
        Return retError
    End Function

End Module
