Namespace Security
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormSetupAppLogin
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormSetupAppLogin))
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.radLoginEnable = New System.Windows.Forms.RadioButton()
        Me.radLoginDisable = New System.Windows.Forms.RadioButton()
        Me.lblLoginEnableInfo = New System.Windows.Forms.Label()
        Me.lblLoginDisableInfo = New System.Windows.Forms.Label()
        Me.chkLoginOnStartup = New System.Windows.Forms.CheckBox()
        Me.lblLoginOnStartupInfo = New System.Windows.Forms.Label()
        Me.chkSimpleLogins = New System.Windows.Forms.CheckBox()
        Me.lblSimpleLoginsInfo = New System.Windows.Forms.Label()
        Me.chkAuthenticate = New System.Windows.Forms.CheckBox()
        Me.lblAuthenticateInfo = New System.Windows.Forms.Label()
        Me.lblSimpleLoginsInfoUnchecked = New System.Windows.Forms.Label()
        Me.lblLoginOnStartupRecommendation = New System.Windows.Forms.Label()
        Me.m_fontController = New Bribelio.WinForms.FontController(Me.components)
        Me.nudMinPasswordLength = New System.Windows.Forms.NumericUpDown()
        Me.lblMinPasswordLength = New System.Windows.Forms.Label()
        CType(Me.nudMinPasswordLength, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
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
        'radLoginEnable
        '
        resources.ApplyResources(Me.radLoginEnable, "radLoginEnable")
        Me.radLoginEnable.Name = "radLoginEnable"
        '
        'radLoginDisable
        '
        resources.ApplyResources(Me.radLoginDisable, "radLoginDisable")
        Me.radLoginDisable.Name = "radLoginDisable"
        '
        'lblLoginEnableInfo
        '
        resources.ApplyResources(Me.lblLoginEnableInfo, "lblLoginEnableInfo")
        Me.lblLoginEnableInfo.Name = "lblLoginEnableInfo"
        '
        'lblLoginDisableInfo
        '
        resources.ApplyResources(Me.lblLoginDisableInfo, "lblLoginDisableInfo")
        Me.lblLoginDisableInfo.Name = "lblLoginDisableInfo"
        '
        'chkLoginOnStartup
        '
        resources.ApplyResources(Me.chkLoginOnStartup, "chkLoginOnStartup")
        Me.chkLoginOnStartup.Name = "chkLoginOnStartup"
        '
        'lblLoginOnStartupInfo
        '
        resources.ApplyResources(Me.lblLoginOnStartupInfo, "lblLoginOnStartupInfo")
        Me.lblLoginOnStartupInfo.Name = "lblLoginOnStartupInfo"
        '
        'chkSimpleLogins
        '
        resources.ApplyResources(Me.chkSimpleLogins, "chkSimpleLogins")
        Me.chkSimpleLogins.Name = "chkSimpleLogins"
        '
        'lblSimpleLoginsInfo
        '
        resources.ApplyResources(Me.lblSimpleLoginsInfo, "lblSimpleLoginsInfo")
        Me.lblSimpleLoginsInfo.Name = "lblSimpleLoginsInfo"
        '
        'chkAuthenticate
        '
        resources.ApplyResources(Me.chkAuthenticate, "chkAuthenticate")
        Me.chkAuthenticate.Name = "chkAuthenticate"
        '
        'lblAuthenticateInfo
        '
        resources.ApplyResources(Me.lblAuthenticateInfo, "lblAuthenticateInfo")
        Me.lblAuthenticateInfo.Name = "lblAuthenticateInfo"
        '
        'lblSimpleLoginsInfoUnchecked
        '
        resources.ApplyResources(Me.lblSimpleLoginsInfoUnchecked, "lblSimpleLoginsInfoUnchecked")
        Me.lblSimpleLoginsInfoUnchecked.Name = "lblSimpleLoginsInfoUnchecked"
        '
        'lblLoginOnStartupRecommendation
        '
        resources.ApplyResources(Me.lblLoginOnStartupRecommendation, "lblLoginOnStartupRecommendation")
        Me.lblLoginOnStartupRecommendation.Name = "lblLoginOnStartupRecommendation"
        '
        'm_fontController
        '
        Me.m_fontController.Target = Me
        '
        'nudMinPasswordLength
        '
        resources.ApplyResources(Me.nudMinPasswordLength, "nudMinPasswordLength")
        Me.nudMinPasswordLength.Minimum = New Decimal(New Integer() {6, 0, 0, 0})
        Me.nudMinPasswordLength.Name = "nudMinPasswordLength"
        Me.nudMinPasswordLength.ReadOnly = True
        Me.nudMinPasswordLength.Value = New Decimal(New Integer() {6, 0, 0, 0})
        '
        'lblMinPasswordLength
        '
        resources.ApplyResources(Me.lblMinPasswordLength, "lblMinPasswordLength")
        Me.lblMinPasswordLength.Name = "lblMinPasswordLength"
        '
        'FormSetupAppLogin
        '
        Me.AcceptButton = Me.btnOK
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.btnCancel
        Me.Controls.Add(Me.lblMinPasswordLength)
        Me.Controls.Add(Me.nudMinPasswordLength)
        Me.Controls.Add(Me.lblLoginDisableInfo)
        Me.Controls.Add(Me.radLoginDisable)
        Me.Controls.Add(Me.lblAuthenticateInfo)
        Me.Controls.Add(Me.chkAuthenticate)
        Me.Controls.Add(Me.lblSimpleLoginsInfoUnchecked)
        Me.Controls.Add(Me.lblSimpleLoginsInfo)
        Me.Controls.Add(Me.chkSimpleLogins)
        Me.Controls.Add(Me.lblLoginOnStartupRecommendation)
        Me.Controls.Add(Me.lblLoginOnStartupInfo)
        Me.Controls.Add(Me.chkLoginOnStartup)
        Me.Controls.Add(Me.lblLoginEnableInfo)
        Me.Controls.Add(Me.radLoginEnable)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormSetupAppLogin"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        CType(Me.nudMinPasswordLength, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents radLoginEnable As System.Windows.Forms.RadioButton
    Friend WithEvents radLoginDisable As System.Windows.Forms.RadioButton
    Friend WithEvents lblLoginEnableInfo As System.Windows.Forms.Label
    Friend WithEvents lblLoginDisableInfo As System.Windows.Forms.Label
    Friend WithEvents chkLoginOnStartup As System.Windows.Forms.CheckBox
    Friend WithEvents lblLoginOnStartupInfo As System.Windows.Forms.Label
    Friend WithEvents chkSimpleLogins As System.Windows.Forms.CheckBox
    Friend WithEvents lblSimpleLoginsInfo As System.Windows.Forms.Label
    Friend WithEvents chkAuthenticate As System.Windows.Forms.CheckBox
    Friend WithEvents lblSimpleLoginsInfoUnchecked As System.Windows.Forms.Label
    Friend WithEvents lblLoginOnStartupRecommendation As System.Windows.Forms.Label
    Friend WithEvents m_fontController As Bribelio.WinForms.FontController
    Friend WithEvents lblMinPasswordLength As System.Windows.Forms.Label
    Friend WithEvents nudMinPasswordLength As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblAuthenticateInfo As System.Windows.Forms.Label
End Class
End Namespace
