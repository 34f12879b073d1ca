Imports System.IO
Imports System.Net
Imports System.Net.Security
Imports System.Net.Sockets
Imports System.Security.Cryptography.X509Certificates
Imports System.Text.RegularExpressions
Imports System.Threading
Imports System.Windows.Forms
Imports Microsoft.Office.Interop.Outlook
Imports Xunit

''' <summary>
''' The add-in as AddinModule joins it, in the Outlook stand-in built from the sample store.
''' </summary>
Public Class AddinTests

    ''' <summary>
    ''' xUnit makes a new instance for each test, so each test starts from its own application over
    ''' the sample store and its own explorer state.
    ''' </summary>
    Private ReadOnly app As New _Application(Store)
    Private ReadOnly root As MAPIFolder = app.Session.DefaultStore.GetRootFolder()

    Public Sub New()
        ' Called with no address here; importAgainstAnswer calls it again with the address of its
        ' own IMAP server.
        UseStandIn()
        ' The import form's completion runs on this thread, as on Outlook's UI thread.
        SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
    End Sub

    ''' <summary>Runs an import until its form shows the end; on Mono the release of Outlook's
    ''' namespace that follows refuses the stand-in, which is not a COM object.</summary>
    Private Function import(start As Action(Of FormImportInfo)) As UmaImporter
        Dim info As New FormImportInfo(app)
        ' Taken before the import starts, so its counts can still be read after the form is
        ' disposed.
        Dim importer = info.importer
        Assert.NotNull(importer)
        start(info)
        ' Both must hold before Dispose, so the form is not torn down while the import still runs.
        WaitFor(Function() Not info.worker.IsBusy AndAlso Not info.StopButton.Enabled)
        info.Dispose()
        Return importer
    End Function

    Private Function mailSubjects(items As IEnumerable) As List(Of String)
        ' Only mail items count; the subjects are read from the files with MimeKit and sorted, so
        ' the order the import ran in does not affect the comparison.
        Return items.Cast(Of OutlookItem)().Where(Function(i) i.MessageClass = "IPM.Note").
            Select(Function(i) MimeKit.MimeMessage.Load(i.FilePath).Subject).OrderBy(Function(s) s).ToList()
    End Function

    <Fact>
    Public Sub ImportingASelectionPutsEachMailIntoTheArchive()
        EmptyImportFolder()
        ' Takes the first two mail items in file-name order, since the message class test skips
        ' the contact.
        Dim mails = root.Items.Cast(Of OutlookItem)().Where(Function(i) i.MessageClass = "IPM.Note").Take(2).ToList()
        app.ActiveExplorer().Selection = New Selection(mails)

        Dim importer = import(Sub(info) info.RunImport(app.ActiveExplorer().Selection))

        Assert.Equal(2, importer.successCnt)
        Assert.Equal(0, importer.failedCnt)
        Assert.Equal(mailSubjects(mails), ImportedSubjects())
    End Sub

    <Fact>
    Public Sub ImportingAFolderTakesItsMailsAndLeavesTheContactOut()
        EmptyImportFolder()

        ' Imports the whole root with subfolders, but the expected list holds only the root's own
        ' mails, because mailSubjects drops the .vcf contact, so a contact reaching the archive
        ' fails the equality.
        Dim importer = import(Sub(info) info.RunImport(root, True))

        Assert.Equal(0, importer.failedCnt)
        Assert.Equal(mailSubjects(root.Items), ImportedSubjects())
    End Sub

    <Fact>
    Public Sub StartCarriesTheOldSettingsOver()
        Dim key As String = PluginSettings.Instance.CryptKey
        If key = "" Then key = "OLDKEY12"
        PluginSettings.Instance.CryptKey = key
        ' DES is created while PluginSettings holds the same key the old settings get, so the
        ' values below are encrypted under the key the migration will find.
        Dim old As New DES
        My.Settings.CryptKey = key
        My.Settings.HostAddress = old.EncryptData("archive.example")
        My.Settings.UserName = old.EncryptData("carla")
        My.Settings.Save()
        ' Emptied so the values asserted below can only come from the migration.
        PluginSettings.Instance.CryptKey = ""
        PluginSettings.Instance.HostAddress = ""
        PluginSettings.Instance.UserName = ""

        Dim addin As New AddinModule(app)

        Assert.Equal("archive.example", UmaSettings.umaHostAddress())
        Assert.Equal("carla", UmaSettings.userName())
        ' The old settings are left empty, so on the next start the constructor's key test skips
        ' the migration.
        Assert.Equal("", My.Settings.CryptKey)
        Assert.Equal("", My.Settings.HostAddress)
    End Sub

    ''' <summary>Imports one item against the tiny IMAP server of answer.</summary>
    Private Function importAgainstAnswer(refusal As String, item As OutlookItem, reported As List(Of String)) As UmaImporter
        ' Port 993 is the IMAP-over-TLS port, and a second loopback address keeps this server
        ' apart from the one the other tests use.
        Dim listener As New TcpListener(IPAddress.Parse("127.0.0.2"), 993)
        listener.Start()
        ' Runs as a background thread so it cannot keep the test process alive if no client ever
        ' connects.
        Dim answerer As New Thread(Sub() answer(listener, refusal)) With {.IsBackground = True}
        answerer.Start()
        UseStandIn("127.0.0.2")
        app.ActiveExplorer().Selection = New Selection({item})
        Try
            Return import(Sub(info)
                              ' Subscribed before the import starts, so the first reported error
                              ' is caught.
                              AddHandler info.importer.ErrorHappened, Sub(msg) reported.Add(msg)
                              info.RunImport(app.ActiveExplorer().Selection)
                              ' The importer waits until the user ignores an error.
                              If refusal <> "" Then
                                  WaitFor(Function() info.IgnoreButton.Visible)
                                  info.IgnoreButton.PerformClick()
                              End If
                          End Sub)
        Finally
            ' Stopped even when the import throws, so the port is free again for the next call;
            ' the refusal test makes two calls in a row.
            listener.Stop()
        End Try
    End Function

    <Fact>
    Public Sub RefusedUploadIsCountedAndReported()
        ' A draft has no sender.
        Dim draft = Path.Combine(Path.GetTempPath(), "draft.eml")
        ' Headers, a blank line and one body line make a minimal RFC 822 message that has only a
        ' subject.
        File.WriteAllText(draft, "Subject: Draft" & vbCrLf & vbCrLf & "not sent yet" & vbCrLf)
        ' Each refusal text picks its own item and expected report: "Invalid license" with the
        ' store's first mail expects the license message, and "Mailbox is full" with the draft
        ' expects the general upload failure.
        For Each refusal In {"Invalid license", "Mailbox is full"}
            Dim reported As New List(Of String)
            Dim item = If(refusal = "Invalid license", root.Items.Cast(Of OutlookItem)().First(), New OutlookItem(draft))

            Dim importer = importAgainstAnswer(refusal, item, reported)

            Assert.Equal(0, importer.successCnt)
            Assert.Equal(1, importer.failedCnt)
            Dim expected = If(refusal = "Invalid license", My.Resources.err_email_upload_failed_license_error, My.Resources.err_email_upload_failed)
            Assert.Equal({expected}, reported)
        Next
    End Sub

    <Fact>
    Public Sub UploadWithoutUidIsCountedAsFailed()
        Dim reported As New List(Of String)

        ' An empty refusal makes the server accept the APPEND without a UID; the import still
        ' counts it as failed but reports no error, so no Ignore click is needed.
        Dim importer = importAgainstAnswer("", root.Items.Cast(Of OutlookItem)().First(), reported)

        Assert.Equal(0, importer.successCnt)
        Assert.Equal(1, importer.failedCnt)
        Assert.Empty(reported)
    End Sub

    ''' <summary>A tiny IMAP server over TLS that takes the login and refuses each APPEND, or with
    ''' no refusal takes it without the UID that a server of UIDPLUS would give.</summary>
    Private Sub answer(listener As TcpListener, refusal As String)
        ' Serves a single client, and the Using block closes the connection after LOGOUT or when
        ' the client hangs up.
        Using client = listener.AcceptTcpClient(), tls As New SslStream(client.GetStream())
            tls.AuthenticateAsServer(New X509Certificate2(Path.Combine(RunFolder, "cert.p12"), ""))
            Dim reader As New StreamReader(tls, Text.Encoding.ASCII)
            Dim writer As New StreamWriter(tls, Text.Encoding.ASCII) With {.NewLine = vbCrLf, .AutoFlush = True}
            ' The greeting lists IMAP4rev1 only, without UIDPLUS, so the client cannot expect an
            ' APPENDUID answer.
            writer.WriteLine("* OK [CAPABILITY IMAP4rev1] ready")
            Dim line As String = reader.ReadLine()
            While line IsNot Nothing
                ' The tag is the command's first word and must start the tagged reply, as IMAP
                ' requires.
                Dim tag = line.Split(" "c)(0)
                ' A line ending in {n} announces a literal: for "A5 APPEND import {120}" the
                ' server sends the continuation, reads exactly 120 ASCII characters and then the
                ' CRLF that ends the command.
                Dim literal = Regex.Match(line, "\{(\d+)\}$")
                If line.Contains(" LIST ") Then
                    ' A pattern ending in "" asks only for the hierarchy delimiter and gets a
                    ' non-selectable root with "/"; any other LIST names the single folder import.
                    writer.WriteLine(If(line.EndsWith(""""""), "* LIST (\Noselect) ""/"" """"", "* LIST () ""/"" import"))
                End If
                If literal.Success Then
                    writer.WriteLine("+ go")
                    Dim message(CInt(literal.Groups(1).Value) - 1) As Char
                    reader.ReadBlock(message, 0, message.Length)
                    reader.ReadLine()
                    writer.WriteLine(tag & If(refusal = "", " OK done", " NO " & refusal))
                Else
                    ' Every other command, LOGIN included, is accepted whatever its arguments.
                    writer.WriteLine(tag & " OK done")
                End If
                ' Ends after answering LOGOUT; a closed connection also ends the loop, because
                ' ReadLine then gives Nothing.
                If line.Contains(" LOGOUT") Then Exit While
                line = reader.ReadLine()
            End While
        End Using
    End Sub
End Class
