<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormAcceptCertificate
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormAcceptCertificate))
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.lblExpire = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lblIssue = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cbTrustSolvelia = New System.Windows.Forms.CheckBox()
        Me.cmdReject = New System.Windows.Forms.Button()
        Me.cmdTrust = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.Controls.Add(Me.lblExpire)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.lblIssue)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        '
        'lblExpire
        '
        resources.ApplyResources(Me.lblExpire, "lblExpire")
        Me.lblExpire.Name = "lblExpire"
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'lblIssue
        '
        resources.ApplyResources(Me.lblIssue, "lblIssue")
        Me.lblIssue.Name = "lblIssue"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'cbTrustSolvelia
        '
        resources.ApplyResources(Me.cbTrustSolvelia, "cbTrustSolvelia")
        Me.cbTrustSolvelia.Name = "cbTrustSolvelia"
        Me.cbTrustSolvelia.UseVisualStyleBackColor = True
        '
        'cmdReject
        '
        resources.ApplyResources(Me.cmdReject, "cmdReject")
        Me.cmdReject.Name = "cmdReject"
        Me.cmdReject.UseVisualStyleBackColor = True
        '
        'cmdTrust
        '
        resources.ApplyResources(Me.cmdTrust, "cmdTrust")
        Me.cmdTrust.Name = "cmdTrust"
        Me.cmdTrust.UseVisualStyleBackColor = True
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        '
        'FormAcceptCertificate
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ControlBox = False
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.cmdTrust)
        Me.Controls.Add(Me.cmdReject)
        Me.Controls.Add(Me.cbTrustSolvelia)
        Me.Controls.Add(Me.GroupBox1)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormAcceptCertificate"
        Me.TopMost = True
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
	Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
	Friend WithEvents lblIssue As System.Windows.Forms.Label
	Friend WithEvents Label1 As System.Windows.Forms.Label
	Friend WithEvents lblExpire As System.Windows.Forms.Label
	Friend WithEvents Label2 As System.Windows.Forms.Label
	Friend WithEvents cbTrustSolvelia As System.Windows.Forms.CheckBox
	Friend WithEvents cmdReject As System.Windows.Forms.Button
	Friend WithEvents cmdTrust As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
End Class
