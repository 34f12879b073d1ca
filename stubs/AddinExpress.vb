' Stand-in for AddinExpress.MSO, the add-in framework's Office declarations: the window interface
' that Outlook's explorer would expose. Declarations only.
Namespace AddinExpress.MSO

    Public Interface IOleWindow
        Sub GetWindow(ByRef phwnd As IntPtr)
    End Interface

End Namespace
