' Finds the web page shown inside the active Outlook explorer's folder web view and drives it. It
' walks native window handles down to the "Internet Explorer_Server" child, asks that window for
' its HTML document, then injects JScript and reads back global script variables. Login runs in
' order: checkLoggedIn probes the host over HTTP, tries continueSession with the stored sessionId
' unless CredentialsChanged is set, and otherwise falls back to makeLogin. Both paths poll
' outlookAPI.readyState through isOffline and isIdle, and call fetchACFCredentials when the cbMFA
' setting is "true". The sessionId and acfToken fields carry that state to later calls such as
' downloadEmailFromUma and logout, and several public helpers first call CheckOutlookToday so that
' a web-view folder, and with it the browser window, is present.
Imports System.Globalization
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.ComTypes
Imports AddinExpress.MSO
Imports Newtonsoft
Imports Outlook = Microsoft.Office.Interop.Outlook

Partial Public Class OWebBrowser
    ''' <summary>
    ''' Outlook application object that every window lookup starts from; OutlookApp returns this
    ''' same reference, so it must be set before any other member is used.
    ''' </summary>
    Public ThisAddIn As Microsoft.Office.Interop.Outlook._Application
    ''' <summary>
    ''' When True, checkLoggedIn skips continueSession and goes straight to makeLogin; makeLogin
    ''' sets it back to False after the login script has been sent.
    ''' </summary>
    Public CredentialsChanged As Boolean = False
    Private FirstTimeLoaded As Boolean = True
    ''' <summary>
    ''' Empty means no session: downloadEmailFromUma returns "" and continueSession returns False.
    ''' isIdle fills it from oSessionCache.getSession() once the page is idle, and it is cleared by
    ''' logout and when isIdle or isOffline meet an error state.
    ''' </summary>
    Public sessionId As String = ""
    ''' <summary>
    ''' Written only by fetchACFCredentials, with the accessToken of a successful ACF response.
    ''' </summary>
    Public acfToken As String = ""

#Disable Warning BC40000 ' Typ oder Element ist obsolet
    ''' <summary>
    ''' Returns the ThisAddIn field; all Outlook calls in this class go through this property.
    ''' </summary>
    ReadOnly Property OutlookApp As Microsoft.Office.Interop.Outlook._Application
#Enable Warning BC40000 ' Typ oder Element ist obsolet
        Get
            Return ThisAddIn
        End Get
    End Property

#Disable Warning BC40000 ' Typ oder Element ist obsolet
    ''' <summary>
    ''' Returns the native handle of the active explorer, or IntPtr.Zero when there is no active
    ''' explorer (ActiveExplorer gives Nothing and the TypeOf test fails) or when it does not expose
    ''' IOleWindow.
    ''' </summary>
    Public Function GetExplorerWindow(ByVal app As Outlook._Application) As IntPtr
#Enable Warning BC40000 ' Typ oder Element ist obsolet
        Dim wnd As IntPtr = IntPtr.Zero
#Disable Warning BC40000 ' Typ oder Element ist obsolet
        Dim expl As Outlook.Explorer = app.ActiveExplorer()
#Enable Warning BC40000 ' Typ oder Element ist obsolet
        If TypeOf expl Is AddinExpress.MSO.IOleWindow Then
            CType(expl, IOleWindow).GetWindow(wnd)
        End If
        ' Only the explorer's runtime wrapper is released; the handle in wnd is a plain window
        ' handle and is returned unchanged.
        If expl IsNot Nothing Then Marshal.ReleaseComObject(expl)
        Return wnd
    End Function

    ''' <summary>
    ''' Walks from the explorer window down to the embedded browser's "Internet Explorer_Server"
    ''' window and returns IntPtr.Zero if any step finds nothing. For example, with major version 12
    ''' the path is rctrl_renwnd32, then AfxWndW, then Shell Embedding; from version 14 on, Shell
    ''' Embedding is searched directly under the explorer window.
    ''' </summary>
    Private Function GetWebBrowserWindow(ByVal parent As IntPtr, ByVal OutlookVersion As Version, ByVal bNoForce As Boolean) As IntPtr
        Dim wnd As IntPtr = IntPtr.Zero
        Dim hwndParent As IntPtr = parent
        ' Major version 13 matches none of the inner branches, so only the rctrl_renwnd32 step is
        ' applied for it.
        If OutlookVersion.Major < 14 Then
            hwndParent = NativeMethods.FindWindowEx(hwndParent, IntPtr.Zero, "rctrl_renwnd32", vbNullString)
            If OutlookVersion.Major <= 9 Then
                hwndParent = NativeMethods.FindWindowEx(hwndParent, IntPtr.Zero, "AfxWnd", vbNullString)
            ElseIf OutlookVersion.Major = 10 Then
                hwndParent = NativeMethods.FindWindowEx(hwndParent, IntPtr.Zero, "AfxWndA", vbNullString)
            ElseIf OutlookVersion.Major = 11 OrElse OutlookVersion.Major = 12 Then
                hwndParent = NativeMethods.FindWindowEx(hwndParent, IntPtr.Zero, "AfxWndW", vbNullString)
            End If
        End If

        ' "Shell Embedding" > "Shell DocObject View" > "Internet Explorer_Server" is the window
        ' nesting of a hosted WebBrowser control. The innermost window is the one that answers the
        ' HTML-object message.
        Dim hShellObj As IntPtr = NativeMethods.FindWindowEx(hwndParent, IntPtr.Zero, "Shell Embedding", vbNullString)
        If hShellObj <> IntPtr.Zero Then
            ' With bNoForce True a hidden Shell Embedding window is ignored; with False any one
            ' found is accepted. Every caller in this class passes False.
            If bNoForce = False OrElse (bNoForce AndAlso NativeMethods.IsWindowVisible(hShellObj)) Then
                Dim hShellView As IntPtr = NativeMethods.FindWindowEx(hShellObj, IntPtr.Zero, "Shell DocObject View", vbNullString)
                Dim hIE As IntPtr = NativeMethods.FindWindowEx(hShellView, IntPtr.Zero, "Internet Explorer_Server", vbNullString)
                If hIE <> IntPtr.Zero Then
                    wnd = hIE
                End If
            End If
        End If

        Return wnd
    End Function

    ''' <summary>
    ''' Turns the browser's window handle into the page's script window, or returns Nothing.
    ''' </summary>
    Private Function GetHTMLWindow(ByVal window As IntPtr) As mshtml.IHTMLWindow2
        ' RegisterWindowMessage returns the same message id for the same string in every process,
        ' which is what lets the browser window recognise this request.
        Dim msg As UInteger = NativeMethods.RegisterWindowMessage("WM_HTML_GETOBJECT")
        ' The browser answers with an LRESULT that ObjectFromLresult turns back into a COM
        ' interface; zero means no document object was handed out.
        Dim res As IntPtr = NativeMethods.SendMessage(window, msg, IntPtr.Zero, IntPtr.Zero)
        If res <> IntPtr.Zero Then
            Dim IID_IHTMLDocument As Guid = New Guid("332C4425-26CB-11D0-B483-00C04FD90119")
            Try
                ' Any failure in the conversion or cast is swallowed, and Nothing is returned
                ' below; getHtmlWindowObject turns that into the "NO_HTML_WINDOW" exception.
                Dim doc As mshtml.IHTMLDocument2 = DirectCast(NativeMethods.ObjectFromLresult(res, IID_IHTMLDocument, IntPtr.Zero), mshtml.IHTMLDocument2)
                If doc IsNot Nothing Then
                    Return doc.parentWindow
                End If
            Catch
            End Try
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Waits up to 30 seconds for outlookAPI.readyState to become "idle", polling every 250 ms (at
    ''' most 120 polls). On "idle" it copies the page's session id into sessionId and returns True.
    ''' "offline" ends the wait with False, and any other state shows parseError's message, clears
    ''' sessionId and returns False.
    ''' </summary>
    Private Function isIdle() As Boolean
        Dim waitTime As TimeSpan = TimeSpan.FromSeconds(30)
        Dim htmlWindow2 As mshtml.IHTMLWindow2 = Nothing
        Dim readyState As String = ""
        Try
            htmlWindow2 = getHtmlWindowObject()

            ' execScript cannot return a value, so the state is stored in the page global
            ' pReadyState. That global then becomes a property of document.Script, and the
            ' late-bound InvokeMember call reads it.
            htmlWindow2.execScript("try{pReadyState=outlookAPI.readyState;}catch(error){}", "JScript")
            readyState = htmlWindow2.document.Script.GetType.InvokeMember("pReadyState",
                                                                          BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.GetProperty,
                                                                          Nothing, htmlWindow2.document.Script, Nothing).ToString
            Dim pastTime As Integer = 0
            ' The loop ends on "idle" or once pastTime reaches 30000; a page still "busy" at that
            ' point leaves readyState non-idle, so False is returned below and sessionId keeps its
            ' old value.
            Do While Not readyState = "idle" And pastTime < waitTime.TotalMilliseconds
                If readyState = "busy" Then
                    ' DoEvents lets queued window messages, including those of the hosted page, be
                    ' processed between polls, since the wait runs on the calling thread.
                    System.Windows.Forms.Application.DoEvents()
                ElseIf readyState = "offline" Then
                    isIdle = False
                    Exit Do
                Else
                    ' outlookAPI.error is read late-bound through the script object; parseError
                    ' maps known texts to localized resources.
                    MessageBox.Show(parseError(htmlWindow2.document.Script.outlookAPI.error.ToString))
                    sessionId = ""
                    isIdle = False
                    Exit Do
                End If

                Threading.Thread.Sleep(250)
                pastTime = pastTime + 250
                htmlWindow2.execScript("try{pReadyState=outlookAPI.readyState;fu = true}catch(error){fu = false}", "JScript")
                readyState = htmlWindow2.document.Script.GetType.InvokeMember("pReadyState",
                                                                          BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.GetProperty,
                                                                          Nothing, htmlWindow2.document.Script, Nothing).ToString
            Loop

            ' Reached after idle, after an early Exit Do, or on timeout; only "idle" counts as
            ' success.
            If readyState = "idle" Then
                ' The session id is fetched in the same script-global way as the state and is
                ' later used by logout and downloadEmailFromUma.
                htmlWindow2.execScript("sessionId=oSessionCache.getSession();", "javascript")
                sessionId = htmlWindow2.document.Script.GetType.InvokeMember("sessionId",
                                                                         BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.GetProperty,
                                                                         Nothing, htmlWindow2.document.Script, Nothing).ToString
                isIdle = True
            Else
                isIdle = False
            End If

            If htmlWindow2 IsNot Nothing Then
                Marshal.ReleaseComObject(htmlWindow2)
            End If
            If isIdle Then
                DebugData.Instance.AddMessage("State is idle.")
            End If
            Return isIdle
        Catch ex As Exception
            DebugData.Instance.AddMessage("")
            DebugData.Instance.AddMessage(ex.Message)
            If htmlWindow2 IsNot Nothing Then
                Marshal.ReleaseComObject(htmlWindow2)
            End If
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Mirror of isIdle that waits up to 30 seconds for "offline", the state in which the page
    ''' accepts a login or continueSession call. "idle" returns False at once, meaning a session is
    ''' already active, and an unknown state shows the error and clears sessionId.
    ''' </summary>
    Private Function isOffline() As Boolean
        Dim waitTime As TimeSpan = TimeSpan.FromSeconds(30)
        Dim htmlWindow2 As mshtml.IHTMLWindow2 = Nothing
        Dim readyState As String = ""
        Try
            htmlWindow2 = getHtmlWindowObject()

            htmlWindow2.execScript("try{pReadyState=outlookAPI.readyState;}catch(error){}", "JScript")
            readyState = htmlWindow2.document.Script.GetType.InvokeMember("pReadyState",
                                                                          BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.GetProperty,
                                                                          Nothing, htmlWindow2.document.Script, Nothing).ToString
            Dim pastTime As Integer = 0
            Do While Not readyState = "offline" And pastTime < waitTime.TotalMilliseconds
                If readyState = "busy" Then
                    System.Windows.Forms.Application.DoEvents()
                ElseIf readyState = "idle" Then
                    ' Return inside Try still runs the Finally block, so the window object is
                    ' released on this path too.
                    Return False
                Else
                    MessageBox.Show(parseError(htmlWindow2.document.Script.outlookAPI.error.ToString))
                    sessionId = ""
                    Return False
                End If
                Threading.Thread.Sleep(250)
                pastTime = pastTime + 250
                htmlWindow2.execScript("try{pReadyState=outlookAPI.readyState;fu = true}catch(error){fu = false}", "JScript")
                readyState = htmlWindow2.document.Script.GetType.InvokeMember("pReadyState",
                                                                          BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.GetProperty,
                                                                          Nothing, htmlWindow2.document.Script, Nothing).ToString
            Loop

            ' After the loop, readyState is "offline" only if the page reached that state within
            ' the 30-second budget.
            If readyState = "offline" Then
                isOffline = True
            Else
                isOffline = False
            End If
        Catch ex As Exception
            DebugData.Instance.AddMessage("")
            DebugData.Instance.AddMessage(ex.Message)
            Return False
        Finally
            If htmlWindow2 IsNot Nothing Then
                Marshal.ReleaseComObject(htmlWindow2)
            End If
        End Try
    End Function

    ''' <summary>
    ''' The parameter shadows the sessionId field, so an empty value passed in returns False without
    ''' touching the page.
    ''' </summary>
    Private Function continueSession(ByVal sessionId As String) As Boolean
        If sessionId = "" Then
            Return False
        Else
            DebugData.Instance.AddMessage("Try to continue already opened session.")
            Dim htmlWindow2 As mshtml.IHTMLWindow2 = getHtmlWindowObject()

            If Not htmlWindow2.document.url.StartsWith("https://" + UmaSettings.umaHostAddress()) Then
                htmlWindow2.navigate("https://" + UmaSettings.umaHostAddress() + "/?outlook=1")
                While (htmlWindow2.document.readyState <> "complete")
                    System.Windows.Forms.Application.DoEvents()
                End While
            End If

            ' The continueSession script is sent only when the page is offline; if it is already
            ' idle, isOffline returns False, nothing is sent, and isIdle below succeeds at once.
            If isOffline() Then
                If UmaSettings.cbMFA() = "true" Then
                    ' In MFA mode an empty user name is passed; otherwise the stored user name is
                    ' used.
                    htmlWindow2.execScript("try{outlookAPI.continueSession(""" + "" + """, """ + sessionId + """)}catch(error){}", "javascript")
                Else
                    Dim user As String = UmaSettings.userName()
                    ' Backslashes are escaped before quotes so the backslashes added for quotes
                    ' are not doubled. For example, dom\a"b becomes dom\\a\"b, which the
                    ' JavaScript string literal reads back as dom\a"b.
                    user = user.Replace("\", "\\")
                    user = user.Replace("""", "\""")
                    htmlWindow2.execScript("try{outlookAPI.continueSession(""" + user + """, """ + sessionId + """)}catch(error){}", "javascript")
                End If
            End If
            ' Released before isIdle, which obtains its own window object through
            ' getHtmlWindowObject.
            If htmlWindow2 IsNot Nothing Then
                Marshal.ReleaseComObject(htmlWindow2)
            End If

            ' isIdle also refreshes the sessionId field. fetchACFCredentials' own result is not
            ' checked, so True is returned once the page is idle.
            If isIdle() Then
                If UmaSettings.cbMFA() = "true" Then
                    fetchACFCredentials()
                End If
                Return True
            Else
                Return False
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns True if the host answers and either the stored session can be resumed or a fresh
    ''' login reaches the idle state.
    ''' </summary>
    Public Function checkLoggedIn() As Boolean
        ' An unreachable host is reported to the user and ends the check before the page is
        ' touched.
        If Not checkOnline() Then
            MessageBox.Show(My.Resources.err_cant_connect_uma_offline_or_older_version)
            Return False
        End If
        If Not CredentialsChanged Then
            Dim bContinueSession As Boolean = continueSession(sessionId)
            If bContinueSession Then
                Return True
            End If
        End If

        ' Also reached when a resume attempt fails, so a stale session falls back to a full login.
        Dim bLogin As Boolean = makeLogin()
        If bLogin Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Maps the page's error text to a localized message through case-sensitive substring checks.
    ''' Unknown texts are shown after the err_error resource prefix, for example err_error followed
    ''' by "timeout".
    ''' </summary>
    Private Function parseError(ByVal errorMsg As String) As String
        Dim parsedMsg As String = ""

        If errorMsg.Contains("indexing database") Then
            parsedMsg = My.Resources.err_database_first_time_indexing
        ElseIf errorMsg.Contains("wrong credentials") Then
            parsedMsg = My.Resources.err_wrong_credentials
        Else
            parsedMsg = My.Resources.err_error & errorMsg
        End If

        Return parsedMsg
    End Function

    ''' <summary>
    ''' Treats the host as online when a GET to its "/?outlook=1" page completes within 5000 ms. A
    ''' WebException, which HttpWebRequest also raises for HTTP error statuses, gives False after
    ''' the status is logged; other exception types are not caught here.
    ''' </summary>
    Private Function checkOnline() As Boolean
        DebugData.Instance.AddMessage("Send request to check server online.")
        Dim response As System.Net.HttpWebResponse
        Dim rawUrl As String = "https://" + UmaSettings.umaHostAddress() + "/?outlook=1"

        ' ServicePointManager.SecurityProtocol is process-wide, so this setting also applies to
        ' every later request made through it in the same process.
        System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.SystemDefault
        Try
            Dim request As System.Net.HttpWebRequest
            request = CType(System.Net.HttpWebRequest.Create(rawUrl), System.Net.HttpWebRequest)
            request.Timeout = 5000


            response = DirectCast(request.GetResponse(), System.Net.HttpWebResponse)
            response.Close()
        Catch werror As System.Net.WebException
            DebugData.Instance.AddMessage(werror.Message)
            response = DirectCast(werror.Response, System.Net.HttpWebResponse)
            If response IsNot Nothing Then
                DebugData.Instance.AddMessage("Http error: " & response.StatusCode)
                response.Close()
            End If
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Runs the three lookups in order and throws a distinct message for the first one that fails.
    ''' The caller owns the returned window and has to release it with Marshal.ReleaseComObject.
    ''' </summary>
    Private Function getHtmlWindowObject() As mshtml.IHTMLWindow2
        ' Built from OutlookApp.Version; for example "16.0.5000.1000" gives 16.0, which makes
        ' GetWebBrowserWindow skip the pre-14 window walk.
        Dim version As New Version(Me.outlookMajorVersionAsInteger(), Me.outlookMinorVersionAsInteger())
        Dim expWnd As IntPtr = GetExplorerWindow(OutlookApp)
        If (expWnd = IntPtr.Zero) Then
            Throw New Exception("NO_ACTIVE_EXPLORER_HWND")
        End If
        Dim ieWnd As IntPtr = GetWebBrowserWindow(expWnd, version, False)
        If (ieWnd = IntPtr.Zero) Then
            Throw New Exception("NO_WEB_BROWSER_HWND")
        End If
        Dim htmlWindow2 As mshtml.IHTMLWindow2 = GetHTMLWindow(ieWnd)
        If (htmlWindow2 Is Nothing) Then
            Throw New Exception("NO_HTML_WINDOW")
        End If
        Return htmlWindow2
    End Function

    ''' <summary>
    ''' Posts a logout command carrying the current sessionId to the host's spcgi.cgi endpoint
    ''' through Uma.sendHttpRequestPost. sessionId is cleared afterwards whatever the server
    ''' answers, so the next checkLoggedIn cannot resume and performs a full login.
    ''' </summary>
    Public Sub logout()
        DebugData.Instance.AddMessage("Start logout...")
        Dim rawUrl As String = "https://" + UmaSettings.umaHostAddress() + "/spcgi.cgi"
        Dim postData As String = "{command:""logout"", arguments:{}, sessionid:""" + sessionId + """}"
        Dim httpDataFromServer As String = Uma.sendHttpRequestPost(rawUrl, postData)
        DebugData.Instance.AddMessage("Server Response: " + httpDataFromServer)
        sessionId = ""
    End Sub

    ''' <summary>
    ''' Wait till given window is loaded
    ''' </summary>
    ''' <param name="htmlWindow"></param>
    ''' <returns>True - Page is successfully loaded</returns>
    ''' <remarks></remarks>
    Private Function pageLoaded(ByVal htmlWindow As mshtml.IHTMLWindow2) As Boolean
        ' Spins with DoEvents until the document reports "complete", keeping window messages
        ' flowing while the page loads.
        While (htmlWindow.document.readyState <> "complete")
            System.Windows.Forms.Application.DoEvents()
        End While
        ' Both sides are lower-cased, so only letter case may differ; a page that ended on any
        ' other path or query returns False.
        If (htmlWindow.document.url.ToLower = "https://" + UmaSettings.umaHostAddress().ToLower + "/?outlook=1") Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Make login at the Uma server and save session id
    ''' </summary>
    ''' <returns>True - Login succeeded</returns>
    ''' <remarks></remarks>
    Private Function makeLogin() As Boolean
        ' Navigates to the host's "/?outlook=1" page, waits for it to load, sends outlookAPI.login
        ' if the page is offline, then waits for idle through isIdle. In MFA mode empty strings
        ' are passed as user and password, and on idle fetchACFCredentials runs afterwards.
        DebugData.Instance.AddMessage("Start login...")

        Dim htmlWindow2 As mshtml.IHTMLWindow2 = Nothing
        Try
            htmlWindow2 = getHtmlWindowObject()

            htmlWindow2.navigate("https://" + UmaSettings.umaHostAddress() + "/?outlook=1")
            If (Not pageLoaded(htmlWindow2)) Then
                Return False
            End If

            ' Same escaping order as in continueSession: backslashes first, then quotes, so the
            ' values survive inside the JavaScript string literals below.
            Dim user As String = UmaSettings.userName()
            user = user.Replace("\", "\\")
            user = user.Replace("""", "\""")
            Dim pass As String = UmaSettings.userPassword()
            pass = pass.Replace("\", "\\")
            pass = pass.Replace("""", "\""")

            ' If the page is already idle, isOffline returns False and no login is sent; isIdle
            ' then simply picks up the existing session id.
            If isOffline() Then
                If UmaSettings.cbMFA() = "true" Then
                    htmlWindow2.execScript("try {outlookAPI.login(""" + "" + """, """ + "" + """)} catch(error){}", "javascript")
                Else
                    htmlWindow2.execScript("try {outlookAPI.login(""" + user + """, """ + pass + """)} catch(error){}", "javascript")
                End If
            End If

            ' Cleared even when no login script was sent, so the next checkLoggedIn tries
            ' continueSession first again.
            CredentialsChanged = False

            If htmlWindow2 IsNot Nothing Then
                Marshal.ReleaseComObject(htmlWindow2)
            End If

            ' Wait for idle state
            If isIdle() Then
                If UmaSettings.cbMFA() = "true" Then
                    fetchACFCredentials()
                End If
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            DebugData.Instance.AddMessage("Login exception.")
            DebugData.Instance.AddMessage(ex.Message)
            If htmlWindow2 IsNot Nothing Then
                Marshal.ReleaseComObject(htmlWindow2)
            End If
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Asks the page to fetch ACF credentials, then polls outlookAPI.getACFCredentials every 250 ms
    ''' for up to 30 seconds until the JSON state is "success" or "error". On success the access
    ''' token and account user name replace the stored password and user name settings.
    ''' </summary>
    Public Function fetchACFCredentials() As Boolean
        Dim acfCredentials As New ACFCredentials
        Dim errorMsg As String = "Ooops, something happend."
        ' The caption of the error box follows the current UI culture; any two-letter code other
        ' than "de" keeps the English text.
        If CultureInfo.CurrentCulture.TwoLetterISOLanguageName.ToLower = "de" Then
            errorMsg = "Ooops, da ging was schief."
        End If

        Dim htmlWindow2 As mshtml.IHTMLWindow2 = Nothing
        Try
            htmlWindow2 = getHtmlWindowObject()

            Dim waitTime As TimeSpan = TimeSpan.FromSeconds(30)
            htmlWindow2.execScript("outlookAPI.fetchACFCredentials();", "javascript")
            htmlWindow2.execScript("jsonString=outlookAPI.getACFCredentials();", "javascript")
            ' The JSON text is read from the page global jsonString and deserialized by Json.NET
            ' into ACFCredentials, whose state, accessToken, accountUsername and errorMessage
            ' members are used below.
            acfCredentials = Json.JsonConvert.DeserializeObject(Of ACFCredentials)(htmlWindow2.document.Script.GetType.InvokeMember("jsonString",
                                                                                                                                      BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.GetProperty,
                                                                                                                                      Nothing, htmlWindow2.document.Script, Nothing).ToString)
            Dim pastTime As Integer = 0
            ' Wait till Uma fill in all ACF credentials
            Do While acfCredentials.state <> "success" And acfCredentials.state <> "error" And pastTime < waitTime.TotalMilliseconds
                Threading.Thread.Sleep(250)
                pastTime = pastTime + 250
                System.Windows.Forms.Application.DoEvents()

                htmlWindow2.execScript("jsonString=outlookAPI.getACFCredentials();", "javascript")
                acfCredentials = Json.JsonConvert.DeserializeObject(Of ACFCredentials)(htmlWindow2.document.Script.GetType.InvokeMember("jsonString",
                                                                                                                                          BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.GetProperty,
                                                                                                                                          Nothing, htmlWindow2.document.Script, Nothing).ToString)

            Loop

            If acfCredentials.state = "success" Then
                Me.acfToken = acfCredentials.accessToken
                ' accessToken is written both to acfToken and to the stored user password setting.
                UmaSettings.setUserPassword(acfCredentials.accessToken)
                UmaSettings.setUsername(acfCredentials.accountUsername)

                Return True
            ElseIf acfCredentials.state = "error" Then
                MessageBox.Show(acfCredentials.errorMessage, errorMsg)
                Return False
            End If

        Catch ex As Exception
            DebugData.Instance.AddMessage("")
            DebugData.Instance.AddMessage(ex.Message)
            Return False
        Finally
            If htmlWindow2 IsNot Nothing Then
                Marshal.ReleaseComObject(htmlWindow2)
            End If
        End Try

        ' Reached when the wait ended by timeout with a state that is neither "success" nor
        ' "error".
        Return False
    End Function

    ''' <summary>
    ''' Needs a session from an earlier login or resume; with an empty sessionId it returns ""
    ''' without any request.
    ''' </summary>
    Public Function downloadEmailFromUma(ByVal uid As String, ByVal folder As String) As String
        If sessionId = "" Then
            Return ""
        End If
        Dim uma_host As String = UmaSettings.umaHostAddress()
        ' An empty host setting opens FormSettings modally once; if the host is still empty
        ' afterwards, an exception is thrown.
        If uma_host = "" Then
            Dim form As New FormSettings
            form.ShowDialog()
            uma_host = UmaSettings.umaHostAddress()
            If uma_host = "" Then
                Throw New Exception("Host address is empty!")
            End If
        End If

        ' No CheckOutlookToday call precedes this, so the web view must already exist, or
        ' getHtmlWindowObject throws.
        Dim htmlWindow2 As mshtml.IHTMLWindow2 = getHtmlWindowObject()
        ' The page token is read through the script global myToken and passed along with sessionId
        ' to Uma.downloadEmlFromUma, whose result is returned as is.
        htmlWindow2.execScript("myToken=outlookAPI.getToken();", "javascript")

        Dim token As String = htmlWindow2.document.Script.GetType.InvokeMember("myToken",
                                                                          BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.GetProperty,
                                                                          Nothing, htmlWindow2.document.Script, Nothing).ToString
        Marshal.ReleaseComObject(htmlWindow2)

        Return Uma.downloadEmlFromUma(sessionId, token, uid, folder, uma_host)
    End Function

    Private Sub BrowserDownloadComplete()
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Arrow
    End Sub

    ''' <summary>
    ''' Prefers the AcceptLanguage value under Internet Explorer's International registry key. Only
    ''' when that value is absent does it ensure a web view and return the hosted page's
    ''' navigator.browserLanguage. It returns "" when CheckOutlookToday fails or the navigator
    ''' object is Nothing.
    ''' </summary>
    Public Function userLanguage()
        DebugData.Instance.AddMessage("Determine user language")
        Dim value As Object = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\Microsoft\Internet Explorer\International", "AcceptLanguage", Nothing)
        If value Is Nothing Then
            DebugData.Instance.AddMessage("Determine user language fail")
            If Not CheckOutlookToday() Then
                Return ""
            End If

            Dim version As New Version(outlookMajorVersionAsInteger(), outlookMinorVersionAsInteger())
            Dim expWnd As IntPtr = GetExplorerWindow(OutlookApp)
            If (expWnd = IntPtr.Zero) Then
                Throw New Exception("NO_ACTIVE_EXPLORER_HWND")
            End If
            Dim ieWnd As IntPtr = GetWebBrowserWindow(expWnd, version, False)
            If (ieWnd = IntPtr.Zero) Then
                Throw New Exception("NO_WEB_BROWSER_HWND")
            End If
            Dim htmlWindow2 As mshtml.IHTMLWindow2 = GetHTMLWindow(ieWnd)
            If (htmlWindow2 Is Nothing) Then
                Throw New Exception("NO_HTML_WINDOW")
            End If
            Try
                Dim navig As mshtml.IOmNavigator = htmlWindow2.navigator
                If Not navig Is Nothing Then
                    Return navig.browserLanguage
                End If
            Finally
                Marshal.ReleaseComObject(htmlWindow2)
            End Try
        Else
            ' Reads the value a second time; the "DE-de" default applies only if it is missing on
            ' this second read.
            Dim language As String = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\Microsoft\Internet Explorer\International", "AcceptLanguage", "DE-de").ToString
            DebugData.Instance.AddMessage("Determine user language " + language)
            Return language
        End If
        Return ""
    End Function

    ''' <summary>
    ''' The target is opened only after CheckOutlookToday confirms that a web-view folder is shown;
    ''' otherwise the call just logs the URL and returns.
    ''' </summary>
    Public Sub Navigate(ByVal url As String)
        DebugData.Instance.AddMessage("Open: " + url)
        If Not CheckOutlookToday() Then Exit Sub

        NavigateToWebPageInternal(url)
    End Sub

    ''' <summary>
    ''' Makes the active explorer show a folder that has a web view, so that the embedded browser
    ''' window exists. It first tries the default store's root folder, then the root of each store,
    ''' then the direct subfolders of each root. With switchBack True, the previous folder is
    ''' selected again after the switch.
    ''' </summary>
    Public Function SwitchToTheNextWebViewFolder(Optional ByVal switchBack As Boolean = True) As Boolean
        Try
            Dim [nameSpace] As Outlook.NameSpace = OutlookApp.GetNamespace("MAPI")
            Dim fOutlookToday As Outlook.MAPIFolder = [nameSpace].DefaultStore.GetRootFolder

            ' Switch to Outlook.MAPIFolder to create a new tab
            Dim result As Boolean = False
            ' This first shortcut returns True without switching back, even when switchBack is
            ' True; any exception in it is ignored and the store search below runs.
            If (fOutlookToday.WebViewOn) Then
                OutlookApp.ActiveExplorer().CurrentFolder = fOutlookToday
                result = True
            End If
            If Not [nameSpace] Is Nothing Then
                Marshal.ReleaseComObject([nameSpace])
            End If

            If result Then
                Return True
            End If
        Catch
        End Try

        Dim session As Outlook.NameSpace = Nothing
        Dim pstList As Outlook.Stores = Nothing
        Dim store As Outlook.Store = Nothing
        Dim rootFolder As Outlook.MAPIFolder = Nothing
        Dim alternateFolders As Outlook.Folders = Nothing
        Dim alternateView As Outlook.Folder = Nothing
        Dim success As Boolean = False

        Try
            Dim currentFolder = OutlookApp.ActiveExplorer().CurrentFolder
            session = OutlookApp.Session
            pstList = session.Stores
            ' Outlook collections are 1-based, so indexes run from 1 to Count.
            For i As Integer = 1 To pstList.Count
                store = pstList.Item(i)
                rootFolder = store.GetRootFolder

                ' Check the root folder of each store for a web view, otherwise its direct subfolders.
                If rootFolder.WebViewOn Then
                    OutlookApp.ActiveExplorer().CurrentFolder = rootFolder
                    If switchBack Then
                        OutlookApp.ActiveExplorer().CurrentFolder = currentFolder
                    End If
                    success = True
                Else
                    ' Sub Folders and webview
                    alternateFolders = rootFolder.Folders

                    ' Only direct children of each root are examined; deeper folders are never
                    ' searched.
                    For j As Integer = 1 To alternateFolders.Count
                        alternateView = alternateFolders.Item(j)

                        ' Check if we found a compatible folder
                        If alternateView.WebViewOn Then
                            ' Selecting the folder is what makes Outlook show its web view; the
                            ' optional switch back restores the user's folder afterwards.
                            OutlookApp.ActiveExplorer().CurrentFolder = alternateView
                            If switchBack Then
                                OutlookApp.ActiveExplorer().CurrentFolder = currentFolder
                            End If
                            success = True
                            Exit For
                        ElseIf Not alternateView Is Nothing Then
                            Marshal.ReleaseComObject(alternateView)
                        End If
                    Next
                End If
                If Not alternateFolders Is Nothing Then
                    Marshal.ReleaseComObject(alternateFolders)
                End If
                If Not rootFolder Is Nothing Then
                    Marshal.ReleaseComObject(rootFolder)
                End If
                If Not store Is Nothing Then
                    Marshal.ReleaseComObject(store)
                End If

                ' Stops at the first store that provided a web-view folder; the COM objects of
                ' that store have already been released above.
                If success Then
                    Exit For
                End If
            Next
        Catch
            MessageBox.Show("Error on find active web view")
        Finally


            Try
                If Not pstList Is Nothing Then
                    Marshal.ReleaseComObject(pstList)
                End If
                If Not session Is Nothing Then
                    Marshal.ReleaseComObject(session)
                End If
            Catch
                MessageBox.Show("Error on free com objects")
            End Try
        End Try

        Return success
    End Function

    ''' <summary>
    ''' Returns False after a failure, including the absence of any folder with a web view, which
    ''' a message box reports.
    ''' </summary>
    Private Function CheckOutlookToday() As Boolean
        ' Does nothing further when the browser window already exists. Otherwise it selects the
        ' default root folder if it has a web view, or else lets
        ' SwitchToTheNextWebViewFolder(False) pick another one. Either way the chosen folder stays
        ' selected.
        Try
            Dim expWnd As IntPtr = GetExplorerWindow(OutlookApp)

            Dim version As New Version(Me.outlookMajorVersionAsInteger(), Me.outlookMinorVersionAsInteger())
            Dim ieWnd As IntPtr = GetWebBrowserWindow(expWnd, version, False)
            If ieWnd = IntPtr.Zero Then
                ' Make sure that outlook today is set up correctly
#Disable Warning BC40000 ' Typ oder Element ist obsolet
                Dim [nameSpace] As Outlook.NameSpace = OutlookApp.GetNamespace("MAPI")
#Enable Warning BC40000 ' Typ oder Element ist obsolet
                Dim fOutlookToday As Outlook.MAPIFolder = [nameSpace].DefaultStore.GetRootFolder

                ' Switch to Outlook.MAPIFolder to create a new tab
                If (fOutlookToday.WebViewOn) Then
                    OutlookApp.ActiveExplorer().CurrentFolder = fOutlookToday
                Else
                    If Not SwitchToTheNextWebViewFolder(False) Then
                        ' Thrown when no store offers a web-view folder; the Catch below turns it
                        ' into the message box and a False result.
                        Throw New Exception("OUTLOOK_TODAY_NOT_CONFIGURED")
                    End If
                End If
                If Not [nameSpace] Is Nothing Then
                    Marshal.ReleaseComObject([nameSpace])
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("Check Outlook Today error")
            Return False
        End Try


        Return True
    End Function

    ''' <summary>
    ''' Only when no browser window exists yet: it selects the default root folder if it has a web
    ''' view and then immediately reselects the folder that was open, so the user's view is
    ''' unchanged.
    ''' </summary>
    Public Sub SwitchToOutlookToday()
        Dim expWnd As IntPtr = GetExplorerWindow(OutlookApp)

        Dim version As New Version(Me.outlookMajorVersionAsInteger(), Me.outlookMinorVersionAsInteger())
        Dim ieWnd As IntPtr = GetWebBrowserWindow(expWnd, version, False)
        If ieWnd = IntPtr.Zero Then
            Dim fOutlookToday As Outlook.MAPIFolder = OutlookApp.GetNamespace("MAPI").DefaultStore.GetRootFolder
            Dim fOriginal As Outlook.MAPIFolder = OutlookApp.ActiveExplorer.CurrentFolder
            If fOutlookToday.WebViewOn Then
                OutlookApp.ActiveExplorer().CurrentFolder = fOutlookToday
                OutlookApp.ActiveExplorer().CurrentFolder = fOriginal
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns navigator.userAgent of the hosted page, or "" when CheckOutlookToday fails. If the
    ''' window chain breaks after that check, it throws instead of returning "".
    ''' </summary>
    Public Function userAgent() As String
        Dim retString As String = ""
        If Not CheckOutlookToday() Then Return retString

        Dim version As New Version(Me.outlookMajorVersionAsInteger(), Me.outlookMinorVersionAsInteger())
        Dim expWnd As IntPtr = GetExplorerWindow(OutlookApp)
        If expWnd = IntPtr.Zero Then
            Throw New Exception("NO_ACTIVE_EXPLORER_HWND")
        End If
        Dim ieWnd As IntPtr = GetWebBrowserWindow(expWnd, version, False)
        If ieWnd = IntPtr.Zero Then
            Throw New Exception("NO_WEB_BROWSER_HWND")
        End If
        Dim htmlWindow2 As mshtml.IHTMLWindow2 = GetHTMLWindow(ieWnd)
        If htmlWindow2 Is Nothing Then
            Throw New Exception("NO_HTML_WINDOW")
        Else
            Try
                ' The script stores the value in the global x; page globals are properties of the
                ' window object, so the late-bound CObj(htmlWindow2).x can read it.
                htmlWindow2.execScript("eval('x=navigator.userAgent;')", "javascript")
                retString = CObj(htmlWindow2).x.ToString
            Finally
                Marshal.ReleaseComObject(htmlWindow2)
            End Try
        End If

        Return retString
    End Function

    ''' <summary>
    ''' Same pattern as userAgent, but returns navigator.language through the global xfoo.
    ''' </summary>
    Public Function language() As String
        Dim retString As String = ""
        If Not CheckOutlookToday() Then Return retString

        Dim version As New Version(Me.outlookMajorVersionAsInteger(), Me.outlookMinorVersionAsInteger())
        Dim expWnd As IntPtr = GetExplorerWindow(OutlookApp)
        If expWnd = IntPtr.Zero Then
            Throw New Exception("NO_ACTIVE_EXPLORER_HWND")
        End If
        Dim ieWnd As IntPtr = GetWebBrowserWindow(expWnd, version, False)
        If ieWnd = IntPtr.Zero Then
            Throw New Exception("NO_WEB_BROWSER_HWND")
        End If
        Dim htmlWindow2 As mshtml.IHTMLWindow2 = GetHTMLWindow(ieWnd)
        If htmlWindow2 Is Nothing Then
            Throw New Exception("NO_HTML_WINDOW")
        Else
            Try
                htmlWindow2.execScript("eval('xfoo=navigator.language;')", "javascript")
                retString = CObj(htmlWindow2).xfoo.ToString
            Finally
                Marshal.ReleaseComObject(htmlWindow2)
            End Try
        End If

        Return retString
    End Function

    ''' <summary>
    ''' Return uid and folder from selected e-mails in Uma
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function selectedEMails() As Generic.List(Of UidFolder)
        ' Returns the uid and folder pairs that the hosted page reports as selected, deserialized
        ' from JSON. The list stays empty when CheckOutlookToday fails or when the page is not on
        ' the configured host.
        Dim results As New Generic.List(Of UidFolder)

        DebugData.Instance.AddMessage("Get selected emails.")
        If Not CheckOutlookToday() Then Return results

        Dim htmlWindow2 As mshtml.IHTMLWindow2 = getHtmlWindowObject()

        Try
            If (htmlWindow2.document.url.StartsWith("https://" + UmaSettings.umaHostAddress())) Then
                htmlWindow2.execScript("selectedResult=outlookAPI.getSelectedResults();", "javascript")
                results = Json.JsonConvert.DeserializeObject(Of Generic.List(Of UidFolder))(htmlWindow2.document.Script.GetType.InvokeMember("selectedResult",
                                                                                      BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.GetProperty,
                                                                                      Nothing, htmlWindow2.document.Script, Nothing).ToString)
            End If
        Catch err As SystemException
            htmlWindow2.navigate("https://" + UmaSettings.umaHostAddress() + "/?outlook=1")
        Finally
            If htmlWindow2 IsNot Nothing Then
                Marshal.ReleaseComObject(htmlWindow2)
            End If
        End Try


        Return results
    End Function

    ''' <summary>
    ''' Uncheck all e-mails in Uma list
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub uncheckAllEMails()
        ' Uses the same window chain as userAgent and throws if it breaks after CheckOutlookToday
        ' has succeeded.
        If Not CheckOutlookToday() Then Exit Sub

        Dim version As New Version(Me.outlookMajorVersionAsInteger(), Me.outlookMinorVersionAsInteger())
        Dim expWnd As IntPtr = GetExplorerWindow(OutlookApp)
        If expWnd = IntPtr.Zero Then
            Throw New Exception("NO_ACTIVE_EXPLORER_HWND")
        End If
        Dim ieWnd As IntPtr = GetWebBrowserWindow(expWnd, version, False)
        If ieWnd = IntPtr.Zero Then
            Throw New Exception("NO_WEB_BROWSER_HWND")
        End If

        Dim htmlWindow2 As mshtml.IHTMLWindow2 = GetHTMLWindow(ieWnd)
        If htmlWindow2 Is Nothing Then
            Throw New Exception("NO_HTML_WINDOW")
        Else
            Try
                ' Runs outlookAPI.deselectAllResults in the page; the return value is not read.
                htmlWindow2.execScript("eval('outlookAPI.deselectAllResults();')", "javascript")
            Finally
                Marshal.ReleaseComObject(htmlWindow2)
            End Try
        End If
    End Sub


    ''' <summary>
    ''' Takes the text before the first dot, for example "16.0.5000.1000" gives 16; a version string
    ''' without a dot makes Substring throw ArgumentOutOfRangeException.
    ''' </summary>
    Private Function outlookMajorVersionAsInteger() As Integer
        Return Convert.ToInt32(OutlookApp.Version.Substring(0, OutlookApp.Version.IndexOf(".")))
    End Function

    ''' <summary>
    ''' A version string with fewer than two dots gives a negative length, and Substring throws
    ''' ArgumentOutOfRangeException.
    ''' </summary>
    Private Function outlookMinorVersionAsInteger() As Integer
        ' Takes the part between the first and the second dot, for example "16.0.5000.1000"
        ' gives 0.
        Return Convert.ToInt32(OutlookApp.Version.Substring(OutlookApp.Version.IndexOf(".") + 1, OutlookApp.Version.IndexOf(".", OutlookApp.Version.IndexOf(".") + 1) - OutlookApp.Version.IndexOf(".") - 1))
    End Function

End Class
