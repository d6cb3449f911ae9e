Namespace Security
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormSetupUser
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormSetupUser))
        Me.lblEnable = New System.Windows.Forms.Label()
        Me.chkEnable = New System.Windows.Forms.CheckBox()
        Me.lblNameLogin = New System.Windows.Forms.Label()
        Me.txtNameLogin = New System.Windows.Forms.TextBox()
        Me.lblNameFull = New System.Windows.Forms.Label()
        Me.txtNameFull = New System.Windows.Forms.TextBox()
        Me.lblDescription = New System.Windows.Forms.Label()
        Me.txtDescription = New System.Windows.Forms.TextBox()
        Me.lblAuthority = New System.Windows.Forms.Label()
        Me.cmbAuthority = New System.Windows.Forms.ComboBox()
        Me.lblAutoLogout = New System.Windows.Forms.Label()
        Me.cmbAutoLogout = New System.Windows.Forms.ComboBox()
        Me.grpPassword = New System.Windows.Forms.GroupBox()
        Me.cmbPasswordExpires = New System.Windows.Forms.ComboBox()
        Me.lblPasswordExpires = New System.Windows.Forms.Label()
        Me.chkPasswordChangeOnLogin = New System.Windows.Forms.CheckBox()
        Me.lblPasswordChangeOnLogin = New System.Windows.Forms.Label()
        Me.btnPasswordSetup = New System.Windows.Forms.Button()
        Me.lblPasswordLogin = New System.Windows.Forms.Label()
        Me.chkPasswordEnable = New System.Windows.Forms.CheckBox()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.m_fontController = New Bribelio.WinForms.FontController(Me.components)
        Me.grpPassword.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblEnable
        '
        resources.ApplyResources(Me.lblEnable, "lblEnable")
        Me.lblEnable.Name = "lblEnable"
        '
        'chkEnable
        '
        Me.chkEnable.Checked = True
        Me.chkEnable.CheckState = System.Windows.Forms.CheckState.Checked
        resources.ApplyResources(Me.chkEnable, "chkEnable")
        Me.chkEnable.Name = "chkEnable"
        '
        'lblNameLogin
        '
        resources.ApplyResources(Me.lblNameLogin, "lblNameLogin")
        Me.lblNameLogin.Name = "lblNameLogin"
        '
        'txtNameLogin
        '
        resources.ApplyResources(Me.txtNameLogin, "txtNameLogin")
        Me.txtNameLogin.Name = "txtNameLogin"
        '
        'lblNameFull
        '
        resources.ApplyResources(Me.lblNameFull, "lblNameFull")
        Me.lblNameFull.Name = "lblNameFull"
        '
        'txtNameFull
        '
        resources.ApplyResources(Me.txtNameFull, "txtNameFull")
        Me.txtNameFull.Name = "txtNameFull"
        '
        'lblDescription
        '
        resources.ApplyResources(Me.lblDescription, "lblDescription")
        Me.lblDescription.Name = "lblDescription"
        '
        'txtDescription
        '
        resources.ApplyResources(Me.txtDescription, "txtDescription")
        Me.txtDescription.Name = "txtDescription"
        '
        'lblAuthority
        '
        resources.ApplyResources(Me.lblAuthority, "lblAuthority")
        Me.lblAuthority.Name = "lblAuthority"
        '
        'cmbAuthority
        '
        Me.cmbAuthority.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.cmbAuthority, "cmbAuthority")
        Me.cmbAuthority.Name = "cmbAuthority"
        '
        'lblAutoLogout
        '
        resources.ApplyResources(Me.lblAutoLogout, "lblAutoLogout")
        Me.lblAutoLogout.Name = "lblAutoLogout"
        '
        'cmbAutoLogout
        '
        Me.cmbAutoLogout.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.cmbAutoLogout, "cmbAutoLogout")
        Me.cmbAutoLogout.Name = "cmbAutoLogout"
        '
        'grpPassword
        '
        Me.grpPassword.Controls.Add(Me.cmbPasswordExpires)
        Me.grpPassword.Controls.Add(Me.lblPasswordExpires)
        Me.grpPassword.Controls.Add(Me.chkPasswordChangeOnLogin)
        Me.grpPassword.Controls.Add(Me.lblPasswordChangeOnLogin)
        Me.grpPassword.Controls.Add(Me.btnPasswordSetup)
        Me.grpPassword.Controls.Add(Me.lblPasswordLogin)
        Me.grpPassword.Controls.Add(Me.chkPasswordEnable)
        resources.ApplyResources(Me.grpPassword, "grpPassword")
        Me.grpPassword.Name = "grpPassword"
        Me.grpPassword.TabStop = False
        '
        'cmbPasswordExpires
        '
        Me.cmbPasswordExpires.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.cmbPasswordExpires, "cmbPasswordExpires")
        Me.cmbPasswordExpires.Name = "cmbPasswordExpires"
        '
        'lblPasswordExpires
        '
        resources.ApplyResources(Me.lblPasswordExpires, "lblPasswordExpires")
        Me.lblPasswordExpires.Name = "lblPasswordExpires"
        '
        'chkPasswordChangeOnLogin
        '
        Me.chkPasswordChangeOnLogin.Checked = True
        Me.chkPasswordChangeOnLogin.CheckState = System.Windows.Forms.CheckState.Checked
        resources.ApplyResources(Me.chkPasswordChangeOnLogin, "chkPasswordChangeOnLogin")
        Me.chkPasswordChangeOnLogin.Name = "chkPasswordChangeOnLogin"
        '
        'lblPasswordChangeOnLogin
        '
        resources.ApplyResources(Me.lblPasswordChangeOnLogin, "lblPasswordChangeOnLogin")
        Me.lblPasswordChangeOnLogin.Name = "lblPasswordChangeOnLogin"
        '
        'btnPasswordSetup
        '
        resources.ApplyResources(Me.btnPasswordSetup, "btnPasswordSetup")
        Me.btnPasswordSetup.Name = "btnPasswordSetup"
        '
        'lblPasswordLogin
        '
        resources.ApplyResources(Me.lblPasswordLogin, "lblPasswordLogin")
        Me.lblPasswordLogin.Name = "lblPasswordLogin"
        '
        'chkPasswordEnable
        '
        resources.ApplyResources(Me.chkPasswordEnable, "chkPasswordEnable")
        Me.chkPasswordEnable.Checked = True
        Me.chkPasswordEnable.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkPasswordEnable.Name = "chkPasswordEnable"
        '
        'btnOK
        '
        resources.ApplyResources(Me.btnOK, "btnOK")
        Me.btnOK.Name = "btnOK"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.Name = "btnCancel"
        '
        'm_fontController
        '
        Me.m_fontController.Target = Me
        '
        'FormSetupUser
        '
        Me.AcceptButton = Me.btnOK
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.btnCancel
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.grpPassword)
        Me.Controls.Add(Me.cmbAutoLogout)
        Me.Controls.Add(Me.lblAutoLogout)
        Me.Controls.Add(Me.cmbAuthority)
        Me.Controls.Add(Me.lblAuthority)
        Me.Controls.Add(Me.txtDescription)
        Me.Controls.Add(Me.lblDescription)
        Me.Controls.Add(Me.txtNameFull)
        Me.Controls.Add(Me.lblNameFull)
        Me.Controls.Add(Me.txtNameLogin)
        Me.Controls.Add(Me.lblNameLogin)
        Me.Controls.Add(Me.chkEnable)
        Me.Controls.Add(Me.lblEnable)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormSetupUser"
        Me.ShowInTaskbar = False
        Me.grpPassword.ResumeLayout(False)
        Me.grpPassword.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lblEnable As System.Windows.Forms.Label
    Friend WithEvents chkEnable As System.Windows.Forms.CheckBox
    Friend WithEvents lblNameLogin As System.Windows.Forms.Label
    Friend WithEvents txtNameLogin As System.Windows.Forms.TextBox
    Friend WithEvents lblNameFull As System.Windows.Forms.Label
    Friend WithEvents txtNameFull As System.Windows.Forms.TextBox
    Friend WithEvents lblDescription As System.Windows.Forms.Label
    Friend WithEvents txtDescription As System.Windows.Forms.TextBox
    Friend WithEvents lblAuthority As System.Windows.Forms.Label
    Friend WithEvents cmbAuthority As System.Windows.Forms.ComboBox
    Friend WithEvents lblAutoLogout As System.Windows.Forms.Label
    Friend WithEvents cmbAutoLogout As System.Windows.Forms.ComboBox
    Friend WithEvents grpPassword As System.Windows.Forms.GroupBox
    Friend WithEvents chkPasswordEnable As System.Windows.Forms.CheckBox
    Friend WithEvents lblPasswordLogin As System.Windows.Forms.Label
    Friend WithEvents btnPasswordSetup As System.Windows.Forms.Button
    Friend WithEvents lblPasswordChangeOnLogin As System.Windows.Forms.Label
    Friend WithEvents chkPasswordChangeOnLogin As System.Windows.Forms.CheckBox
    Friend WithEvents lblPasswordExpires As System.Windows.Forms.Label
    Friend WithEvents cmbPasswordExpires As System.Windows.Forms.ComboBox
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents m_fontController As Bribelio.WinForms.FontController
    Friend WithEvents btnCancel As System.Windows.Forms.Button
End Class
End Namespace
