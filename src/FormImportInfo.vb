' Runs an import of Outlook mail through UmaImporter on a BackgroundWorker while this form shows
' progress, either for a selection of items or for a folder with or without its subfolders. The
' constructor must succeed first: if importer.Init fails, importer is set to Nothing and both
' RunImport overloads do nothing. RunImport sets totalCount and the progress bar maximum, then
' starts the worker and a one-second timer. The timer polls importer.successCnt and failedCnt on
' the form's side, and the stop and ignore buttons write importer.stopImport and pauseOnError
' while the worker runs. RunWorkerCompleted writes the final counts and releases the MAPI
' namespace.
Imports Microsoft.Office.Interop.Outlook
Imports System.ComponentModel
Imports System.Runtime.InteropServices

Public Class FormImportInfo

    Private outlookNamespace As [NameSpace] = Nothing
    Public worker As BackgroundWorker
    Public importer As UmaImporter
    Private timer As Timer
    Private app As _Application
    Private totalCount As Integer = 0

    Public Sub New(outlookApp As Microsoft.Office.Interop.Outlook._Application)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        worker = New BackgroundWorker With {
            .WorkerReportsProgress = True,
            .WorkerSupportsCancellation = True
        }
        importer = New UmaImporter
        ' ErrorHappened can be raised while the worker is running, so reportError marshals its UI
        ' updates with BeginInvoke.
        AddHandler importer.ErrorHappened, AddressOf reportError
        Me.outlookNamespace = outlookApp.GetNamespace("MAPI")
        Dim init As ConnError = importer.Init(Me.outlookNamespace)
        If init <> ConnError.None Then
            MessageBox.Show(importer.getErrorMessage(init))
            If Me.outlookNamespace IsNot Nothing Then
                Marshal.ReleaseComObject(Me.outlookNamespace)
            End If
            ' On failure the form is never shown and timer stays Nothing; the importer check in
            ' RunImport keeps later calls from using either.
            importer = Nothing
            Return
        End If

        Me.Show()
        timer = New Timer
        ' Tick fires every 1000 ms, so the counters on screen lag the importer by up to one
        ' second.
        timer.Interval = 1000 's
        AddHandler timer.Tick, AddressOf timer_Tick
        AddHandler worker.RunWorkerCompleted, AddressOf RunWorkerCompleted
    End Sub

    Private Sub reportError(msg As String)
        If ErrorLabel.InvokeRequired Then
            ErrorLabel.BeginInvoke(Sub()
                                       ErrorLabel.Text = My.Resources.error_occured & msg
                                   End Sub)
        Else
            ErrorLabel.Text = My.Resources.error_occured & msg
        End If

        If IgnoreButton.InvokeRequired Then
            IgnoreButton.BeginInvoke(Sub()
                                         Me.IgnoreButton.Visible = True
                                     End Sub)

        Else
            Me.IgnoreButton.Visible = True
        End If
    End Sub

    Private Sub timer_Tick(sender As Object, e As EventArgs)
        ProgressChanged()
    End Sub

    Public Sub RunImport(emails As Selection)
        If importer IsNot Nothing Then
            ' The progress maximum is the raw selection count, which can include items that are
            ' not mail.
            ImportProgressBar.Maximum = emails.Count
            totalCount = emails.Count
            ' DoWork_ImportEmails returns at once when totalCount is 0, so an empty selection goes
            ' straight to RunWorkerCompleted.
            AddHandler worker.DoWork, AddressOf DoWork_ImportEmails
            beginImport()
            worker.RunWorkerAsync(emails)
            timer.Start()
        End If
    End Sub

    Public Sub RunImport(folder As MAPIFolder, recursive As Boolean)
        If importer IsNot Nothing Then
            AddHandler worker.DoWork, AddressOf DoWork_ImportFolders
            Dim flist As New List(Of MAPIFolder) From {
                folder
            }
            If recursive Then
                Try
                    ' The top folder and its subfolders count only mail classes. If this fails,
                    ' the count and the folder list stay partial.
                    totalCount = getEmailsCountInFolder(folder)
                    ' The list is filled depth first and counts are summed along the way. For
                    ' example, a top folder with 10 mails, a subfolder with 5 and its child with 2
                    ' gives three folders and totalCount 17.
                    loadSubFolder(flist, folder.Folders, totalCount)
                Catch ex As System.Exception
                    DebugData.Instance.AddMessage(ex.Message)
                End Try
            Else
                totalCount = getEmailsCountInFolder(folder)
            End If

            ImportProgressBar.Maximum = totalCount
            beginImport()
            worker.RunWorkerAsync(flist)
            timer.Start()
        End If
    End Sub

    ''' <summary>
    ''' Appends every descendant of subFolders to flist in pre-order and adds each folder's mail
    ''' count to cnt, which the caller reads back through ByRef.
    ''' </summary>
    Private Sub loadSubFolder(ByRef flist As List(Of MAPIFolder), subFolders As Folders, ByRef cnt As Integer)
        Dim f As MAPIFolder = Nothing
        If subFolders.Count = 0 Then
            Return
        End If
        For Each f In subFolders
            flist.Add(f)
            cnt = cnt + getEmailsCountInFolder(f)
            loadSubFolder(flist, f.Folders, cnt)
        Next
    End Sub

    Private Function getEmailsCountInFolder(folder As MAPIFolder) As Integer
        ' Restrict keeps only items whose MessageClass equals one of these values, so
        ' appointments, contacts and other classes are left out of the count.
        Dim outlookEmailFilter = "[MessageClass] = 'IPM.Note' " &
                        "Or [MessageClass] = 'IPM.Note.SMIME'" &
                        "Or [MessageClass] = 'IPM.Note.SMIME.MultipartSigned'" &
                        "Or [MessageClass] = 'IPM.Note.Receipt.SMIME'" &
                        "Or [MessageClass] = 'REPORT.IPM.NOTE.NDR'" &
                        "Or [MessageClass] = 'REPORT.IPM.NOTE.DR'" &
                        "Or [MessageClass] = 'REPORT.IPM.NOTE.DELAYED'" &
                        "Or [MessageClass] = 'REPORT.IPM.NOTE.IPNRN'" &
                        "Or [MessageClass] = 'REPORT.IPM.NOTE.IPNNRN'" &
                        "Or [MessageClass] = 'REPORT.IPM.NOTE.SMIME.NDR'" &
                        "Or [MessageClass] = 'REPORT.IPM.NOTE.SMIME.DR'" &
                        "Or [MessageClass] = 'REPORT.IPM.NOTE.SMIME.MULTIPARTSIGNED.NDR'" &
                        "Or [MessageClass] = 'REPORT.IPM.NOTE.SMIME.MULTIPARTSIGNED.DR'"

        Dim folderItems = folder.Items.Restrict(outlookEmailFilter)
        Return folderItems.Count
    End Function

    Private Sub DoWork_ImportEmails(sender As Object, e As System.ComponentModel.DoWorkEventArgs)
        If Me.totalCount = 0 Then Return
        Dim selection As Selection = CType(e.Argument, Selection)
        importer.importEmails(selection, outlookNamespace)
    End Sub

    Private Sub DoWork_ImportFolders(sender As Object, e As System.ComponentModel.DoWorkEventArgs)
        Dim flist As List(Of MAPIFolder)
        If Me.totalCount = 0 Then Return
        flist = CType(e.Argument, List(Of MAPIFolder))
        For Each f As MAPIFolder In flist
            ' The worker thread must not touch the label directly; Invoke blocks until the UI
            ' thread has shown the folder name.
            If Me.StatusLabel.InvokeRequired Then
                Me.StatusLabel.Invoke(Sub()
                                          Me.StatusLabel.Text = My.Resources.import_folder & f.Name & "..."
                                      End Sub)
            Else
                Me.StatusLabel.Text = My.Resources.import_folder & f.Name & "..."
            End If
            ' Cancellation is checked only before each folder, so a folder that has started is
            ' left to importer.stopImport to cut short.
            If worker.CancellationPending Then
                e.Cancel = True
                Return
            End If
            importer.importOneFolder(f, Me.outlookNamespace)
        Next
    End Sub

    Private Sub beginImport()
        ' Hiding the control box keeps the user from closing the form while the worker still uses
        ' it.
        ControlBox = False
        Cursor.Current = Cursors.WaitCursor
        ' The current time is appended to the label's existing text, which acts as its prefix.
        Me.StartLabel.Text &= DateTime.Now.ToString("HH:mm:ss")
    End Sub

    Private Sub endImport()
        ControlBox = True
        Me.SuccessCntLabel.Text = importer.successCnt.ToString() & " E-mail(s)"
        ' Skipped is what is neither imported nor failed. For example, 17 total with 12 succeeded
        ' and 2 failed shows 3 skipped.
        Me.SkipCntLabel.Text = (Me.totalCount - (importer.successCnt + importer.failedCnt)).ToString() & " E-mail(s)"
        Me.FailCntLabel.Text = importer.failedCnt.ToString() & " E-mail(s)"
        Me.EndLabel.Text &= DateTime.Now.ToString("HH:mm:ss")
        importer.imapDisconnect()
        Cursor.Current = Cursors.Arrow
    End Sub

    Public Sub ProgressChanged()
        ' ProgressBar.Value throws if it goes outside Minimum..Maximum, so successCnt plus
        ' failedCnt must stay within the totalCount set by RunImport.
        Me.ImportProgressBar.Value = importer.successCnt + importer.failedCnt
        Me.SuccessCntLabel.Text = importer.successCnt.ToString() & " E-mail(s)"
        Me.FailCntLabel.Text = importer.failedCnt.ToString() & " E-mail(s)"
    End Sub

    Private Sub RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs)
        If e.Error IsNot Nothing Then
            DebugData.Instance.AddMessage("Backgroundworker ended inproperly.")
            DebugData.Instance.AddMessage(e.Error.Message)
        End If
        ' endImport runs before the timer stops and writes the final counts itself, so a last tick
        ' is not needed.
        endImport()
        timer.Stop()
        Me.StopButton.Enabled = False
        ' Setting both values to 1 shows a full bar even when nothing was counted or the import
        ' stopped early.
        ImportProgressBar.Maximum = 1
        ImportProgressBar.Value = 1
        importer.clean()
        ' The namespace is released here, so the form cannot start another import after this.
        Marshal.ReleaseComObject(Me.outlookNamespace)
        If importer.failedCnt = 0 Then
            Me.StatusLabel.Text = My.Resources.import_finished
        Else
            Me.StatusLabel.Text = My.Resources.import_finished_errors
        End If
    End Sub

    Private Sub StopButton_Click(sender As Object, e As EventArgs) Handles StopButton.Click
        importer.stopImport = True
        ' The pause flag is cleared and the ignore button hidden as well. CancelAsync only sets
        ' CancellationPending, which DoWork_ImportFolders checks.
        skipError()
        worker.CancelAsync()
    End Sub

    Private Sub IgnoreButton_Click(sender As Object, e As EventArgs) Handles IgnoreButton.Click
        ' Clears the shown error and resets importer.pauseOnError through skipError.
        ErrorLabel.Text = ""
        skipError()
    End Sub

    Private Sub skipError()
        importer.pauseOnError = False
        Me.IgnoreButton.Visible = False
    End Sub
End Class
