<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FormSettings
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormSettings))
        Me.gbUserdata = New System.Windows.Forms.GroupBox()
        Me.cbMFA = New System.Windows.Forms.CheckBox()
        Me.cmdClearSavedData = New System.Windows.Forms.Button()
        Me.txtPassword = New System.Windows.Forms.TextBox()
        Me.lblPassword = New System.Windows.Forms.Label()
        Me.lblUser = New System.Windows.Forms.Label()
        Me.txtUserName = New System.Windows.Forms.TextBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.IpCheck = New System.Windows.Forms.Button()
        Me.txtUmaIPAddress = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.cmdOk = New System.Windows.Forms.Button()
        Me.cbTrustIssuer = New System.Windows.Forms.CheckBox()
        Me.cmdShow = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.cmdInfo = New System.Windows.Forms.Button()
        Me.cmdTestUserdata = New System.Windows.Forms.Button()
        Me.BackgroundWorker1 = New System.ComponentModel.BackgroundWorker()
        Me.BackgroundWorker2 = New System.ComponentModel.BackgroundWorker()
        Me.gbUserdata.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbUserdata
        '
        Me.gbUserdata.Controls.Add(Me.cbMFA)
        Me.gbUserdata.Controls.Add(Me.cmdClearSavedData)
        Me.gbUserdata.Controls.Add(Me.txtPassword)
        Me.gbUserdata.Controls.Add(Me.lblPassword)
        Me.gbUserdata.Controls.Add(Me.lblUser)
        Me.gbUserdata.Controls.Add(Me.txtUserName)
        resources.ApplyResources(Me.gbUserdata, "gbUserdata")
        Me.gbUserdata.Name = "gbUserdata"
        Me.gbUserdata.TabStop = False
        '
        'cbMFA
        '
        resources.ApplyResources(Me.cbMFA, "cbMFA")
        Me.cbMFA.Name = "cbMFA"
        Me.cbMFA.UseVisualStyleBackColor = True
        '
        'cmdClearSavedData
        '
        resources.ApplyResources(Me.cmdClearSavedData, "cmdClearSavedData")
        Me.cmdClearSavedData.Name = "cmdClearSavedData"
        Me.cmdClearSavedData.UseVisualStyleBackColor = True
        '
        'txtPassword
        '
        resources.ApplyResources(Me.txtPassword, "txtPassword")
        Me.txtPassword.Name = "txtPassword"
        '
        'lblPassword
        '
        resources.ApplyResources(Me.lblPassword, "lblPassword")
        Me.lblPassword.Name = "lblPassword"
        '
        'lblUser
        '
        resources.ApplyResources(Me.lblUser, "lblUser")
        Me.lblUser.Name = "lblUser"
        '
        'txtUserName
        '
        resources.ApplyResources(Me.txtUserName, "txtUserName")
        Me.txtUserName.Name = "txtUserName"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.IpCheck)
        Me.GroupBox2.Controls.Add(Me.txtUmaIPAddress)
        Me.GroupBox2.Controls.Add(Me.Label3)
        resources.ApplyResources(Me.GroupBox2, "GroupBox2")
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.TabStop = False
        '
        'IpCheck
        '
        resources.ApplyResources(Me.IpCheck, "IpCheck")
        Me.IpCheck.Name = "IpCheck"
        Me.IpCheck.UseVisualStyleBackColor = True
        '
        'txtUmaIPAddress
        '
        resources.ApplyResources(Me.txtUmaIPAddress, "txtUmaIPAddress")
        Me.txtUmaIPAddress.Name = "txtUmaIPAddress"
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        '
        'cmdClose
        '
        resources.ApplyResources(Me.cmdClose, "cmdClose")
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'cmdOk
        '
        resources.ApplyResources(Me.cmdOk, "cmdOk")
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.UseVisualStyleBackColor = True
        '
        'cbTrustIssuer
        '
        resources.ApplyResources(Me.cbTrustIssuer, "cbTrustIssuer")
        Me.cbTrustIssuer.Name = "cbTrustIssuer"
        Me.cbTrustIssuer.UseVisualStyleBackColor = True
        '
        'cmdShow
        '
        resources.ApplyResources(Me.cmdShow, "cmdShow")
        Me.cmdShow.Name = "cmdShow"
        Me.cmdShow.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.cbTrustIssuer)
        Me.GroupBox1.Controls.Add(Me.cmdShow)
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        '
        'cmdInfo
        '
        resources.ApplyResources(Me.cmdInfo, "cmdInfo")
        Me.cmdInfo.Name = "cmdInfo"
        Me.cmdInfo.UseVisualStyleBackColor = True
        '
        'cmdTestUserdata
        '
        resources.ApplyResources(Me.cmdTestUserdata, "cmdTestUserdata")
        Me.cmdTestUserdata.Name = "cmdTestUserdata"
        Me.cmdTestUserdata.UseVisualStyleBackColor = True
        '
        'BackgroundWorker2
        '
        Me.BackgroundWorker2.WorkerReportsProgress = True
        '
        'FormSettings
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.cmdTestUserdata)
        Me.Controls.Add(Me.cmdInfo)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.cmdOk)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.gbUserdata)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormSettings"
        Me.gbUserdata.ResumeLayout(False)
        Me.gbUserdata.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gbUserdata As GroupBox
    Friend WithEvents lblUser As Label
    Friend WithEvents txtUserName As TextBox
    Friend WithEvents txtPassword As TextBox
    Friend WithEvents lblPassword As Label
    Friend WithEvents cmdClearSavedData As Button
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents txtUmaIPAddress As TextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents cmdClose As Button
    Friend WithEvents cmdOk As Button
    Friend WithEvents cbTrustIssuer As CheckBox
    Friend WithEvents cmdShow As Button
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents cmdInfo As Button
    Friend WithEvents cmdTestUserdata As Button
    Friend WithEvents cbMFA As CheckBox
    Friend WithEvents IpCheck As Button
    Friend WithEvents BackgroundWorker1 As System.ComponentModel.BackgroundWorker
    Friend WithEvents BackgroundWorker2 As System.ComponentModel.BackgroundWorker
End Class
