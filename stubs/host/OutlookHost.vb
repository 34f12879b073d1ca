' Stand-in for Outlook as the host of the add-in: it builds the Outlook stand-in from the store
' folder named on its command line, creates AddinModule as Outlook would, and shows one window with
' the store's folders, the chosen folder's items and one button per ribbon command.
Imports System.Drawing
Imports System.Windows.Forms
Imports Microsoft.Office.Interop.Outlook

Module OutlookHost
    Private app As _Application
    Private addin As AddinModule
    Private ReadOnly folders As New TreeView With {.Location = New Point(8, 8), .Size = New Size(200, 300), .HideSelection = False}
    Private ReadOnly items As New ListBox With {.Location = New Point(216, 8), .Size = New Size(456, 300), .SelectionMode = SelectionMode.MultiExtended}
    Private ReadOnly status As New Label With {.Location = New Point(8, 352), .Size = New Size(664, 40)}

    Sub Main(args As String())
        app = New _Application(IO.Path.GetFullPath(args(0)))
        addin = New AddinModule(app)
        Dim window As New Form With {.Text = "Outlook stand-in", .ClientSize = New Size(680, 400)}
        AddHandler Application.ThreadException, Sub(s, e) status.Text = "Stopped: " & e.Exception.Message
        AddHandler folders.AfterSelect, AddressOf folderChosen
        ' Replaces the explorer's Selection on each list change, whereas Outlook keeps Selection
        ' in step with its own view.
        AddHandler items.SelectedIndexChanged, Sub() app.ActiveExplorer().Selection = New Selection(items.SelectedItems)
        items.DisplayMember = "Subject"
        Dim root As MAPIFolder = app.Session.DefaultStore.GetRootFolder()
        folders.Nodes.Add(folderNode(root))
        folders.ExpandAll()
        window.Controls.AddRange({folders, items, status})
        Dim commands As New Dictionary(Of String, Action) From {
            {"Open UMA", AddressOf addin.OpenUMA}, {"Import e-mails", AddressOf addin.ImportSelectedEmails},
            {"Import folder", AddressOf addin.ImportFolder}, {"Restore e-mails", AddressOf addin.RestoreSelectedEmails},
            {"Log out", AddressOf addin.LogOut}, {"Settings", AddressOf addin.ShowSettings}}
        Dim x As Integer = 8
        For Each entry In commands
            Dim button As New Button With {.Text = entry.Key, .Location = New Point(x, 316), .Size = New Size(106, 28)}
            AddHandler button.Click, Sub()
                                         status.Text = entry.Key & "..."
                                         entry.Value.Invoke()
                                         status.Text = entry.Key & ": done"
                                         folderChosen(Nothing, Nothing)
                                     End Sub
            window.Controls.Add(button)
            x += 112
        Next
        folders.SelectedNode = folders.Nodes(0)
        Application.Run(window)
    End Sub

    Private Function folderNode(folder As MAPIFolder) As TreeNode
        Dim node As New TreeNode(folder.Name) With {.Tag = folder}
        For Each subFolder As MAPIFolder In folder.Folders
            node.Nodes.Add(folderNode(subFolder))
        Next
        Return node
    End Function

    Private Sub folderChosen(sender As Object, e As TreeViewEventArgs)
        Dim folder As MAPIFolder = folders.SelectedNode.Tag
        app.ActiveExplorer().CurrentFolder = folder
        items.Items.Clear()
        For Each item As OutlookItem In folder.Items
            items.Items.Add(item)
        Next
    End Sub
End Module
