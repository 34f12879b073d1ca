Imports System.IO
Imports System.Security.Cryptography.X509Certificates
Imports System.Threading
Imports System.Windows.Forms
Imports MailKit
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' What the tests share: the archive stand-in of stubs/uma that the test command starts, its
''' certificate, the sample store of the Outlook stand-in, and a wait that keeps the forms running.
''' </summary>
Module StandIn
    Public ReadOnly RunFolder As String = If(Environment.GetEnvironmentVariable("UMA_RUN"), "/tmp/uma-stand-in")
    Public ReadOnly Certificate As New X509Certificate(Path.Combine(RunFolder, "cert.pem"))
    Public ReadOnly Store As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "store")
    Public Const User As String = "anna"
    Public Const Password As String = "anna-secret"

    ''' <summary>Stores the stand-in's address and user, and trusts its certificate the way
    ''' ValidateServerCertificate keeps a trusted issuer, so that no dialog opens.</summary>
    Public Sub UseStandIn(Optional host As String = "localhost")
        UmaSettings.setUmaHostAddress(host)
        UmaSettings.setUsername(User)
        UmaSettings.setUserPassword(Password)
        UmaSettings.setTrustIssuer(Certificate.Issuer)
        UmaSettings.setTrustCertificateExpireDate(Certificate.GetExpirationDateString())
    End Sub

    ''' <summary>Hands on the archive's import folder, opened through the add-in's own IMAP calls.</summary>
    Public Sub WithImportFolder(access As FolderAccess, work As Action(Of IMailFolder))
        Dim conn As Net.Imap.ImapClient = Nothing
        Dim folder As IMailFolder = Nothing
        Assert.Equal(ConnError.None, Uma.connectImap(conn))
        Assert.Equal(ConnError.None, Uma.getUmaImportFolder(conn, folder))
        folder.Open(access)
        work(folder)
        conn.Disconnect(True)
    End Sub

    Public Sub EmptyImportFolder()
        WithImportFolder(FolderAccess.ReadWrite, Sub(folder)
                                                     If folder.Count = 0 Then Return
                                                     folder.AddFlags(Enumerable.Range(0, folder.Count).ToList(), MessageFlags.Deleted, True)
                                                     folder.Expunge()
                                                 End Sub)
    End Sub

    Public Function ImportedSubjects() As List(Of String)
        Dim subjects As New List(Of String)
        WithImportFolder(FolderAccess.ReadOnly, Sub(folder)
                                                    If folder.Count = 0 Then Return
                                                    subjects.AddRange(folder.Fetch(0, -1, MessageSummaryItems.Envelope).Select(Function(m) m.Envelope.Subject))
                                                End Sub)
        subjects.Sort()
        Return subjects
    End Function

    ''' <summary>Runs the forms' messages until the condition holds, for at most 30 s.</summary>
    Public Sub WaitFor(condition As Func(Of Boolean))
        Dim watch = Stopwatch.StartNew()
        While Not condition() AndAlso watch.Elapsed.TotalSeconds < 30
            Application.DoEvents()
            Thread.Sleep(20)
        End While
        Assert.True(condition(), "timed out")
    End Sub
End Module
