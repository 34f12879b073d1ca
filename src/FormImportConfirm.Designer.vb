<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormImportConfirm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormImportConfirm))
        Me.YesButton = New System.Windows.Forms.Button()
        Me.ConfirmLabel = New System.Windows.Forms.Label()
        Me.SubfolderCheckbox = New System.Windows.Forms.CheckBox()
        Me.umaHostLabel = New System.Windows.Forms.Label()
        Me.accountLabel = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.NoButton = New System.Windows.Forms.Button()
        Me.wantImportLabel = New System.Windows.Forms.Label()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'YesButton
        '
        resources.ApplyResources(Me.YesButton, "YesButton")
        Me.YesButton.Name = "YesButton"
        Me.YesButton.UseVisualStyleBackColor = True
        '
        'ConfirmLabel
        '
        resources.ApplyResources(Me.ConfirmLabel, "ConfirmLabel")
        Me.ConfirmLabel.Name = "ConfirmLabel"
        '
        'SubfolderCheckbox
        '
        resources.ApplyResources(Me.SubfolderCheckbox, "SubfolderCheckbox")
        Me.SubfolderCheckbox.Name = "SubfolderCheckbox"
        Me.SubfolderCheckbox.UseVisualStyleBackColor = True
        '
        'umaHostLabel
        '
        resources.ApplyResources(Me.umaHostLabel, "umaHostLabel")
        Me.umaHostLabel.Name = "umaHostLabel"
        '
        'accountLabel
        '
        resources.ApplyResources(Me.accountLabel, "accountLabel")
        Me.accountLabel.Name = "accountLabel"
        '
        'GroupBox1
        '
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.Controls.Add(Me.umaHostLabel)
        Me.GroupBox1.Controls.Add(Me.ConfirmLabel)
        Me.GroupBox1.Controls.Add(Me.SubfolderCheckbox)
        Me.GroupBox1.Controls.Add(Me.accountLabel)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        '
        'NoButton
        '
        resources.ApplyResources(Me.NoButton, "NoButton")
        Me.NoButton.Name = "NoButton"
        Me.NoButton.UseVisualStyleBackColor = True
        '
        'wantImportLabel
        '
        resources.ApplyResources(Me.wantImportLabel, "wantImportLabel")
        Me.wantImportLabel.Name = "wantImportLabel"
        '
        'FormImportConfirm
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.wantImportLabel)
        Me.Controls.Add(Me.NoButton)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.YesButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormImportConfirm"
        Me.ShowIcon = False
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents YesButton As System.Windows.Forms.Button
    Friend WithEvents ConfirmLabel As System.Windows.Forms.Label
    Friend WithEvents SubfolderCheckbox As System.Windows.Forms.CheckBox
    Friend WithEvents umaHostLabel As System.Windows.Forms.Label
    Friend WithEvents accountLabel As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents NoButton As System.Windows.Forms.Button
    Friend WithEvents wantImportLabel As System.Windows.Forms.Label
End Class
