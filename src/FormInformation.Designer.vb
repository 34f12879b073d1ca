<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FormInformation
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.lblName = New System.Windows.Forms.Label()
        Me.lblVersion = New System.Windows.Forms.Label()
        Me.cmdDebug = New System.Windows.Forms.Button()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblName
        '
        Me.lblName.Location = New System.Drawing.Point(12, 12)
        Me.lblName.Size = New System.Drawing.Size(260, 20)
        '
        'lblVersion
        '
        Me.lblVersion.Location = New System.Drawing.Point(12, 36)
        Me.lblVersion.Size = New System.Drawing.Size(260, 20)
        '
        'cmdDebug
        '
        Me.cmdDebug.Location = New System.Drawing.Point(12, 68)
        Me.cmdDebug.Size = New System.Drawing.Size(130, 25)
        Me.cmdDebug.Text = "Show debug output"
        '
        'cmdClose
        '
        Me.cmdClose.Location = New System.Drawing.Point(197, 68)
        Me.cmdClose.Size = New System.Drawing.Size(75, 25)
        Me.cmdClose.Text = "Close"
        '
        'FormInformation
        '
        Me.ClientSize = New System.Drawing.Size(284, 105)
        Me.Controls.Add(Me.lblName)
        Me.Controls.Add(Me.lblVersion)
        Me.Controls.Add(Me.cmdDebug)
        Me.Controls.Add(Me.cmdClose)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Text = "Information"
        Me.ResumeLayout(False)
    End Sub
    Friend WithEvents lblName As Label
    Friend WithEvents lblVersion As Label
    Friend WithEvents cmdDebug As Button
    Friend WithEvents cmdClose As Button
End Class
