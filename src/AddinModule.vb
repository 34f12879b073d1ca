Imports System.IO
Imports Microsoft.Office.Interop
Imports Redemption
Imports UMA_Plugin.Redemption

''' <summary>
''' The add-in's start. Outlook creates it once with its Application and calls the public commands
''' from the ribbon.
''' </summary>
Public Class AddinModule
    ''' <summary>
    ''' OpenUMA sets this to the result of the login check, and LogOut resets it to False; because
    ''' it is shared, it shows whatever the last change made it.
    ''' </summary>
    Public Shared UMAisOpen As Boolean = False
    ''' <summary>
    ''' The most recently constructed module, which refreshUMA reaches through this field, so a
    ''' module must have been created before refreshUMA runs.
    ''' </summary>
    Private Shared current As AddinModule = Nothing
    Private app As Outlook._Application
    Private browser As New OWebBrowser

    Public Sub New(outlookApp As Outlook._Application)
        app = outlookApp
        ' The browser gets the same Application before any command can use it.
        browser.ThisAddIn = outlookApp
        current = Me
        ' Before anything touches UmaSettings: its DES would store a fresh CryptKey, and the
        ' migrated values would no longer decrypt.
        My.Settings.Upgrade()
        ' An empty old key means there is nothing to carry over; after a migration the old key
        ' reads empty, as the tests check, so later starts skip this step.
        If My.Settings.CryptKey <> "" Then
            PluginSettings.Instance.MigrateFromOldSettings()
        End If
    End Sub

    Public Sub initWeb()
        Try
            ' Both values come from the web view; when it cannot be reached the error is only
            ' logged, and OpenUMA goes on to the login check with whatever values Uma already
            ' held.
            Uma.useragent = browser.userAgent()
            Uma.userLanguage = browser.userLanguage()
        Catch ex As Exception
            DebugData.Instance.AddMessage("Web view not reachable: " & ex.Message)
        End Try
    End Sub

    Public Sub OpenUMA()
        ' With no archive address set, the settings dialog opens first, and it is handed initWeb
        ' so it can refresh these values itself.
        If UmaSettings.umaHostAddress() = "" Then
            ShowSettings()
        End If
        initWeb()
        UMAisOpen = browser.checkLoggedIn()
    End Sub

    Public Sub ImportSelectedEmails()
        ' False hides the subfolder checkbox, which has no meaning for a selection.
        If confirmImport(False) IsNot Nothing Then
            Dim info As New FormImportInfo(app)
            info.RunImport(app.ActiveExplorer().Selection)
        End If
    End Sub

    Public Sub ImportFolder()
        Dim confirm As FormImportConfirm = confirmImport(True)
        If confirm IsNot Nothing Then
            Dim info As New FormImportInfo(app)
            ' The checkbox state decides whether the folder's subfolders are imported too.
            info.RunImport(app.ActiveExplorer().CurrentFolder, confirm.SubfolderCheckbox.Checked)
        End If
    End Sub

    ''' <summary>
    ''' Returns the confirmation when the user answered Yes, else Nothing.
    ''' </summary>
    Private Function confirmImport(withSubfolders As Boolean) As FormImportConfirm
        Dim confirm As New FormImportConfirm
        confirm.umaHostLabel.Text = UmaSettings.umaHostAddress()
        confirm.accountLabel.Text = UmaSettings.userName()
        confirm.SubfolderCheckbox.Visible = withSubfolders
        ' Any answer but Yes, including closing the dialog, gives Nothing, and the caller then
        ' starts no import.
        If confirm.ShowDialog() = DialogResult.Yes Then
            Return confirm
        End If
        Return Nothing
    End Function

    Public Sub RestoreSelectedEmails()
        ' Renews the login first when the stored session id is no longer valid, because each
        ' download below goes through the browser's session.
        If Not Uma.checkForValidSession(browser.sessionId) Then
            browser.checkLoggedIn()
        End If
        ' A Redemption session on Outlook's own MAPI session, so the folder it resolves is the
        ' explorer's current folder in the same profile.
        Dim session As RDOSession = RedemptionLoader.new_RDOSession()
        session.MAPIOBJECT = app.Session.MAPIOBJECT
        Dim folder As RDOFolder = session.GetRDOObjectFromOutlookObject(app.ActiveExplorer().CurrentFolder, Type.Missing)
        For Each selected As UidFolder In browser.selectedEMails()
            ' Each selected mail is downloaded as text, written to a fresh temporary file,
            ' imported into a new IPM.Note item as RFC 822 and saved, and then that file is
            ' deleted.
            Dim tmpName As String = Path.GetTempFileName()
            File.WriteAllText(tmpName, browser.downloadEmailFromUma(selected.uid, selected.folder))
            Dim mail As RDOMail = folder.Items.Add("IPM.Note")
            mail.Import(tmpName, rdoSaveAsType.olRFC822_Redemption)
            mail.Save()
            File.Delete(tmpName)
        Next
        ' The checkmarks in the web view are cleared only after every selected mail has been
        ' restored.
        browser.uncheckAllEMails()
    End Sub

    Public Sub LogOut()
        browser.logout()
        UMAisOpen = False
    End Sub

    Public Sub ShowSettings()
        Dim settings As New FormSettings
        settings.initWebMethod = AddressOf initWeb
        settings.ShowDialog()
    End Sub

    Public Shared Sub refreshUMA()
        ' Flags the credentials as changed, then reruns the whole OpenUMA sequence, including the
        ' settings dialog when no address is set.
        current.browser.CredentialsChanged = True
        current.OpenUMA()
    End Sub
End Class
