Imports System.IO
Imports System.Net.Sockets
Imports System.Threading
Imports MimeKit
Imports MailKit
Imports Redemption
Imports UMA_Plugin.Redemption
Imports Microsoft.Office.Interop

Public Class UmaImporter
    Private app As Outlook._Application
    ''' <summary>
    ''' Set by Init through Uma.connectImap and replaced by Uma.Reconnect after a lost connection;
    ''' imapDisconnect closes it before each replacement.
    ''' </summary>
    Private imapConn As MailKit.Net.Imap.ImapClient = Nothing
    ''' <summary>
    ''' processEmail appends every message here, so Init must succeed before either import method
    ''' runs; it is fetched again after each reconnect.
    ''' </summary>
    Private umaImportFolder As IMailFolder = Nothing
    ''' <summary>
    ''' Opened by Init in append mode. recordError adds one line per failure and clean flushes and
    ''' disposes it. It stays Nothing if the log could not be created, and failures are then only
    ''' counted and raised.
    ''' </summary>
    Public errFile As StreamWriter
    ''' <summary>
    ''' Each import call creates a new Redemption session attached to Outlook's own MAPI session and
    ''' releases it when its loop ends.
    ''' </summary>
    Dim session As RDOSession = Nothing


    Public Delegate Sub ErrorHandler(ByVal msg As String)
    Public Event ErrorHappened As ErrorHandler
    Public successCnt As Integer = 0
    ''' <summary>
    ''' Raised either by recordError or directly in processEmail when no temp file could be made or
    ''' no UID came back.
    ''' </summary>
    Public failedCnt As Integer = 0
    ''' <summary>
    ''' recordError sets this, and the import loop then spins until other code sets it back to
    ''' False. In effect, an error holds the import until the ErrorHappened handler's side releases
    ''' it.
    ''' </summary>
    Public pauseOnError As Boolean = False
    ''' <summary>
    ''' importOneFolder checks this before each item and leaves the loop; importEmails does not read
    ''' it.
    ''' </summary>
    Public stopImport As Boolean = False

    ''' <summary>
    ''' Must run before an import: it resets both counters, connects, locates the import folder and
    ''' opens the error log. A connection failure code is returned as is. A folder lookup code is
    ''' returned only when no folder came back. A failure to create the log is only written to debug
    ''' output.
    ''' </summary>
    Public Function Init(ByVal outlookNamespace As Outlook.NameSpace) As ConnError
        Dim retVal As ConnError = ConnError.None
        successCnt = 0
        failedCnt = 0
        retVal = Uma.connectImap(imapConn)
        If (retVal <> ConnError.None) Then
            Return retVal
        End If
        retVal = Uma.getUmaImportFolder(imapConn, umaImportFolder)
        If (umaImportFolder Is Nothing) Then
            Return retVal
        End If
        Try
            If Not Directory.Exists(System.IO.Path.GetTempPath() & "UmaPluginErrorReport\\") Then
                Directory.CreateDirectory(System.IO.Path.GetTempPath() & "UmaPluginErrorReport\\")
            End If
            ' The log name gets a day-month-hour-minute-second stamp, so each Init in a different
            ' second starts a new file.
            errFile = New StreamWriter(System.IO.Path.GetTempPath() & "UmaPluginErrorReport\\" & "Import_Error_log" & DateTime.Now.ToString("ddMMHHmmss") & ".log", True)
        Catch e As Exception
            DebugData.Instance.AddMessage("Exception creating error file. " & e.Message)
        End Try

        Return ConnError.None
    End Function

    Public Sub importOneFolder(ByVal folder As Microsoft.Office.Interop.Outlook.MAPIFolder, ByVal outlookNamespace As Microsoft.Office.Interop.Outlook.NameSpace)


        Try
            session = RedemptionLoader.new_RDOSession()
            ' Sharing Outlook's MAPIOBJECT lets Redemption open items from the profile Outlook
            ' already has open, without a second logon.
            session.MAPIOBJECT = outlookNamespace.MAPIOBJECT
        Catch ee As Exception
            DebugData.Instance.AddMessage(ee.Message)
        End Try

        If session IsNot Nothing Then
            Dim rdoFolder As RDOFolder = Nothing
            Try
                rdoFolder = session.GetRDOObjectFromOutlookObject(folder, Type.Missing)
            Catch oe As Exception
                DebugData.Instance.AddMessage(oe.Message)
                System.Runtime.InteropServices.Marshal.ReleaseComObject(session)
                Return
            End Try


            'Using Redemption

            For i As Integer = 1 To rdoFolder.Items.Count
                ' Redemption item collections are 1-based. The upper bound is read once when the
                ' loop starts.
                If stopImport = True Then
                    Exit For
                End If

                Dim rdoOneItem As RDOMail = Nothing
                Try
                    rdoOneItem = rdoFolder.Items.Item(i)
                Catch ex As Exception
                    DebugData.Instance.AddMessage(ex.Message)
                    ' rdoOneItem stays Nothing, so after the error is recorded (which also sets
                    ' pauseOnError) the item is skipped.
                    recordError(My.Resources.err_cant_read_email_from_outlook, "")
                End Try

                ' The test is a substring match, so "IPM.Note.SMIME" passes while
                ' "IPM.Appointment" is skipped.
                If rdoOneItem IsNot Nothing AndAlso rdoOneItem.MessageClass.Contains("IPM.Note") Then
                    Dim ok = processEmail(rdoOneItem)
                    If pauseOnError Then
                        ' This blocks the add-in thread until pauseOnError is cleared from
                        ' outside, because nothing in this loop can reset it while spinning.
                        SpinWait.SpinUntil(Function() Not pauseOnError)
                    End If

                    'connection to UMA server is lost. Reconnect.
                    If ok = ImportError.ConnectionLost Then
                        ' After a reconnect returns Nothing, the old folder reference is kept and
                        ' later appends go on to fail through processEmail's error paths.
                        imapDisconnect()
                        imapConn = Uma.Reconnect()
                        If imapConn IsNot Nothing Then
                            Uma.getUmaImportFolder(imapConn, umaImportFolder)
                        End If
                    End If
                End If
            Next

            System.Runtime.InteropServices.Marshal.ReleaseComObject(rdoFolder)
            System.Runtime.InteropServices.Marshal.ReleaseComObject(session)

        End If
    End Sub

    Public Sub clean()

        If errFile IsNot Nothing Then
            errFile.Flush()
            errFile.Dispose()
        End If

    End Sub

    ''' <summary>
    ''' Exports the item as RFC 822 to a temp file, parses it with MimeKit and appends it to the
    ''' import folder. Exceptions are mapped to ImportError codes, and callers react only to
    ''' ConnectionLost. Every exception path counts a failure through recordError.
    ''' </summary>
    Private Function processEmail(mail As RDOMail) As ImportError

        Dim retVal As ImportError = ImportError.None
        Dim tmpName As String = ""
        Try
            ' GetTempFileName creates an empty file. If it fails, the failure is counted without
            ' recordError, so there is no pause, log line or event.
            tmpName = Path.GetTempFileName()

        Catch outerEx As IOException
            failedCnt += 1
            Return ImportError.TempFileError
        End Try

        Try
            mail.SaveAs(tmpName, rdoSaveAsType.olRFC822_Redemption)

            Dim message As MimeMessage = MimeMessage.Load(tmpName)
            Dim uid As UniqueId = New UniqueId
            If umaImportFolder IsNot Nothing Then
                ' Append returns a nullable UID; GetValueOrDefault turns a missing one into the
                ' default value tested below.
                uid = umaImportFolder.Append(message).GetValueOrDefault()
            Else
                DebugData.Instance.AddMessage("Import folder in UMA is null.")
                failedCnt += 1
                File.Delete(tmpName)
                Return ImportError.ImportFolderNotFound
            End If

            ' A missing UID is counted as a failure without recordError, so the import neither
            ' pauses nor raises ErrorHappened.
            If uid = Nothing Then
                DebugData.Instance.AddMessage("Imap Append failed for email with subject: " & message.Subject)
                failedCnt += 1
                retVal = ImportError.AppendFailed
            Else
                successCnt += 1
                ' A successful append releases any pause still pending.
                pauseOnError = False
            End If

        Catch ex As MailKit.Net.Imap.ImapCommandException
            DebugData.Instance.AddMessage(ex.ResponseText)
            retVal = parseCommandErrorResponse(ex.ResponseText)

            ' parseCommandErrorResponse never returns None, so only the license codes take the
            ' license message.
            If retVal <> ImportError.AppendFailed And retVal <> ImportError.None Then
                recordError(My.Resources.err_email_upload_failed_license_error, My.Resources.subject & mail.Subject & My.Resources.sender & mail.Sender?.SMTPAddress)
            Else
                recordError(My.Resources.err_email_upload_failed, My.Resources.subject & mail.Subject & My.Resources.sender & mail.Sender?.SMTPAddress)
            End If

        Catch ex As MailKit.ServiceNotConnectedException
            DebugData.Instance.AddMessage("IMAP server disconnected.")

            ' Both disconnect exceptions map to ConnectionLost, which tells the caller to
            ' reconnect before the next item.
            retVal = ImportError.ConnectionLost
            recordError(My.Resources.err_imap_conn_lost, My.Resources.subject & mail.Subject & My.Resources.sender & mail.Sender?.SMTPAddress)

        Catch ex As MailKit.Net.Imap.ImapProtocolException
            DebugData.Instance.AddMessage("IMAP server disconnected.")

            retVal = ImportError.ConnectionLost
            recordError(My.Resources.err_imap_conn_lost, My.Resources.subject & mail.Subject & My.Resources.sender & mail.Sender?.SMTPAddress)

        Catch ex As IOException
            DebugData.Instance.AddMessage(ex.Message)
            retVal = ImportError.IOError
            recordError(My.Resources.err_failed_read_email, My.Resources.subject & mail.Subject & My.Resources.sender & mail.Sender?.SMTPAddress)

        Catch ex As Exception
            DebugData.Instance.AddMessage(ex.Message)
            retVal = ImportError.Unknown
            recordError(My.Resources.err_general_error, My.Resources.subject & mail.Subject & My.Resources.sender & mail.Sender?.SMTPAddress)
        End Try

        Try
            'delete temp file
            If tmpName <> "" And File.Exists(tmpName) Then
                File.Delete(tmpName)
            End If

        Catch x As Exception
            DebugData.Instance.AddMessage("Error deleting temp file.")
        End Try

        Return retVal
    End Function

    ''' <summary>
    ''' Matches license-related server texts case-sensitively, taking the first match in this order.
    ''' Any other text is treated as an ordinary append failure.
    ''' </summary>
    Private Function parseCommandErrorResponse(cmdResponse As String) As ImportError
        If cmdResponse.Contains("Invalid license") Then
            Return ImportError.LicenseInvalid
        ElseIf cmdResponse.Contains("License period expired") Then
            Return ImportError.LicenseExpired
        ElseIf cmdResponse.Contains("Free license period expired") Then
            Return ImportError.FreeLicenseExpired
        ElseIf cmdResponse.Contains("Invalid user") Then
            Return ImportError.LicenseInvalidUser
        ElseIf cmdResponse.Contains("Invalid account limit") Then
            Return ImportError.LicenseInvalidAccLimit
        ElseIf cmdResponse.Contains("Invalid spuser") Then
            Return ImportError.LicenseInvalidSpuser
        ElseIf cmdResponse.Contains("Can not lock file") Then
            Return ImportError.LicenseCannotLockFile
        ElseIf cmdResponse.Contains("User is not in archive user list") Then
            Return ImportError.LicenseUserNotInArcvhiveList
        ElseIf cmdResponse.Contains("Exceeded number of licensed users") Then
            Return ImportError.LicenseExceedLicensedUsers
        ElseIf cmdResponse.Contains("License directory not exist") Then
            Return ImportError.LicenseDirectoryNotExist
        Else
            Return ImportError.AppendFailed
        End If
    End Function

    ''' <summary>
    ''' Every reported failure sets the pause flag, appends the message plus mail details to the log
    ''' if one is open, counts the failure and notifies listeners.
    ''' </summary>
    Private Sub recordError(ByVal errmsg As String, ByVal mailinfo As String)
        pauseOnError = True
        If errFile IsNot Nothing Then errFile.WriteLine(errmsg & mailinfo)
        failedCnt += 1
        RaiseEvent ErrorHappened(errmsg)
    End Sub

    Public Sub importEmails(ByVal emails As Microsoft.Office.Interop.Outlook.Selection, ByVal outlookNamespace As Microsoft.Office.Interop.Outlook.NameSpace)

        Dim item As Object = Nothing
        Dim mail As RDOMail = Nothing

        Try
            session = RedemptionLoader.new_RDOSession()
            session.MAPIOBJECT = outlookNamespace.MAPIOBJECT
        Catch e As Exception
            DebugData.Instance.AddMessage(e.Message)
        End Try

        If session IsNot Nothing Then
            'Using Redemption
            For Each item In emails
                ' Each selected Outlook item is converted to its Redemption counterpart. No
                ' message-class filter applies here, unlike importOneFolder.
                mail = session.GetRDOObjectFromOutlookObject(item, Type.Missing)
                Dim result = processEmail(mail)
                If pauseOnError Then
                    SpinWait.SpinUntil(Function() Not pauseOnError)
                End If
                'connection to UMA server is lost. Reconnect.
                If result = ImportError.ConnectionLost Then
                    imapDisconnect()
                    imapConn = Uma.Reconnect()
                    If imapConn IsNot Nothing Then
                        Uma.getUmaImportFolder(imapConn, umaImportFolder)
                    End If
                End If
            Next

            If mail IsNot Nothing Then System.Runtime.InteropServices.Marshal.ReleaseComObject(mail)
            If session IsNot Nothing Then System.Runtime.InteropServices.Marshal.ReleaseComObject(session)

        End If
    End Sub

    Public Sub imapDisconnect()
        If imapConn IsNot Nothing Then imapConn.Disconnect(True)
    End Sub

    ''' <summary>
    ''' Maps a ConnError from Init to its user-facing resource string. None and any unlisted code
    ''' give an empty string.
    ''' </summary>
    Public Function getErrorMessage(ByVal err As ConnError) As String
        Dim errstr As String = ""
        Select Case err
            Case ConnError.OutlookImportDeactivated
                errstr = My.Resources.err_plugin_deactivated

            Case ConnError.OutlookNotConnected
                errstr = My.Resources.err_cant_connect_outlook_store

            Case ConnError.UmaImportFolderIsNothing
                errstr = My.Resources.err_uma_user_inbox

            Case ConnError.UmaWrongCredentials
                errstr = My.Resources.err_wrong_credentials

            Case ConnError.Unknown
                errstr = My.Resources.err_unknown_error

            Case ConnError.UmaSocketError
                errstr = My.Resources.err_uma_server_not_connected
            Case Else
                errstr = ""
        End Select
        Return errstr
    End Function


End Class
