''' <summary>
''' On load, shows the add-in assembly's title and version; the debug button turns debug output on
''' and opens its window, and the close button closes the form.
''' </summary>
Public Class FormInformation

    Private Sub FormInformation_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The add-in's own assembly: My.Application.Info would describe the program that loads it.
        Dim info As New ApplicationServices.AssemblyInfo(GetType(FormInformation).Assembly)
        lblName.Text = info.Title
        lblVersion.Text = "Version " & info.Version.ToString()
    End Sub

    Private Sub cmdDebug_Click(sender As Object, e As EventArgs) Handles cmdDebug.Click
        DebugData.Instance.isDebugEnabled = True
        DebugData.Instance.ShowWindow()
    End Sub

    Private Sub cmdClose_Click(sender As Object, e As EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub
End Class
