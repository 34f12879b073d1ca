<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormImportInfo
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormImportInfo))
        Me.successLabel = New System.Windows.Forms.Label()
        Me.failedLabel = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.SkipCntLabel = New System.Windows.Forms.Label()
        Me.FailCntLabel = New System.Windows.Forms.Label()
        Me.SuccessCntLabel = New System.Windows.Forms.Label()
        Me.skippedLabel = New System.Windows.Forms.Label()
        Me.StartLabel = New System.Windows.Forms.Label()
        Me.EndLabel = New System.Windows.Forms.Label()
        Me.StopButton = New System.Windows.Forms.Button()
        Me.StatusGroupbox = New System.Windows.Forms.GroupBox()
        Me.ErrorLabel = New System.Windows.Forms.Label()
        Me.StatusLabel = New System.Windows.Forms.Label()
        Me.ImportProgressBar = New System.Windows.Forms.ProgressBar()
        Me.IgnoreButton = New System.Windows.Forms.Button()
        Me.GroupBox1.SuspendLayout()
        Me.StatusGroupbox.SuspendLayout()
        Me.SuspendLayout()
        '
        'successLabel
        '
        resources.ApplyResources(Me.successLabel, "successLabel")
        Me.successLabel.Name = "successLabel"
        '
        'failedLabel
        '
        resources.ApplyResources(Me.failedLabel, "failedLabel")
        Me.failedLabel.Name = "failedLabel"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.SkipCntLabel)
        Me.GroupBox1.Controls.Add(Me.FailCntLabel)
        Me.GroupBox1.Controls.Add(Me.SuccessCntLabel)
        Me.GroupBox1.Controls.Add(Me.skippedLabel)
        Me.GroupBox1.Controls.Add(Me.StartLabel)
        Me.GroupBox1.Controls.Add(Me.EndLabel)
        Me.GroupBox1.Controls.Add(Me.successLabel)
        Me.GroupBox1.Controls.Add(Me.failedLabel)
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        '
        'SkipCntLabel
        '
        resources.ApplyResources(Me.SkipCntLabel, "SkipCntLabel")
        Me.SkipCntLabel.Name = "SkipCntLabel"
        '
        'FailCntLabel
        '
        resources.ApplyResources(Me.FailCntLabel, "FailCntLabel")
        Me.FailCntLabel.Name = "FailCntLabel"
        '
        'SuccessCntLabel
        '
        resources.ApplyResources(Me.SuccessCntLabel, "SuccessCntLabel")
        Me.SuccessCntLabel.Name = "SuccessCntLabel"
        '
        'skippedLabel
        '
        resources.ApplyResources(Me.skippedLabel, "skippedLabel")
        Me.skippedLabel.Name = "skippedLabel"
        '
        'StartLabel
        '
        resources.ApplyResources(Me.StartLabel, "StartLabel")
        Me.StartLabel.Name = "StartLabel"
        '
        'EndLabel
        '
        resources.ApplyResources(Me.EndLabel, "EndLabel")
        Me.EndLabel.Name = "EndLabel"
        '
        'StopButton
        '
        resources.ApplyResources(Me.StopButton, "StopButton")
        Me.StopButton.Name = "StopButton"
        Me.StopButton.UseVisualStyleBackColor = True
        '
        'StatusGroupbox
        '
        Me.StatusGroupbox.Controls.Add(Me.ErrorLabel)
        Me.StatusGroupbox.Controls.Add(Me.StatusLabel)
        resources.ApplyResources(Me.StatusGroupbox, "StatusGroupbox")
        Me.StatusGroupbox.Name = "StatusGroupbox"
        Me.StatusGroupbox.TabStop = False
        '
        'ErrorLabel
        '
        resources.ApplyResources(Me.ErrorLabel, "ErrorLabel")
        Me.ErrorLabel.ForeColor = System.Drawing.Color.Red
        Me.ErrorLabel.Name = "ErrorLabel"
        '
        'StatusLabel
        '
        resources.ApplyResources(Me.StatusLabel, "StatusLabel")
        Me.StatusLabel.Name = "StatusLabel"
        '
        'ImportProgressBar
        '
        resources.ApplyResources(Me.ImportProgressBar, "ImportProgressBar")
        Me.ImportProgressBar.Name = "ImportProgressBar"
        '
        'IgnoreButton
        '
        resources.ApplyResources(Me.IgnoreButton, "IgnoreButton")
        Me.IgnoreButton.Name = "IgnoreButton"
        Me.IgnoreButton.UseVisualStyleBackColor = True
        '
        'FormImportInfo
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.IgnoreButton)
        Me.Controls.Add(Me.ImportProgressBar)
        Me.Controls.Add(Me.StatusGroupbox)
        Me.Controls.Add(Me.StopButton)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormImportInfo"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.StatusGroupbox.ResumeLayout(False)
        Me.StatusGroupbox.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents successLabel As Label
    Friend WithEvents failedLabel As Label
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents StartLabel As Label
    Friend WithEvents EndLabel As Label
    Friend WithEvents skippedLabel As Label
    Friend WithEvents StopButton As Button
    Friend WithEvents StatusGroupbox As GroupBox
    Friend WithEvents StatusLabel As Label
    Friend WithEvents ImportProgressBar As ProgressBar
    Friend WithEvents ErrorLabel As Label
    Friend WithEvents IgnoreButton As Button
    Friend WithEvents SkipCntLabel As Label
    Friend WithEvents FailCntLabel As Label
    Friend WithEvents SuccessCntLabel As Label
End Class
