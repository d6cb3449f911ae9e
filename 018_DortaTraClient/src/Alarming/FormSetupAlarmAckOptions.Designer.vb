Namespace Alarming
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormSetupAlarmAckOptions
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

    Friend WithEvents tabMain As System.Windows.Forms.TabControl
    Friend WithEvents pgMessages As System.Windows.Forms.TabPage
    Friend WithEvents lstMessages As System.Windows.Forms.ListBox
    Friend WithEvents btnMessageAdd As System.Windows.Forms.Button
    Friend WithEvents btnMessageRemove As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnMessageEdit As System.Windows.Forms.Button
    Friend WithEvents chkMustSelectPredefinedMessages As System.Windows.Forms.CheckBox
    Friend WithEvents lblMustSelectPredefinedMessages As System.Windows.Forms.Label
    Friend WithEvents lblMessageInfo As System.Windows.Forms.Label
    Friend WithEvents pgAlerts As System.Windows.Forms.TabPage
    Friend WithEvents radAlertsEnabled As System.Windows.Forms.RadioButton
    Friend WithEvents lblAlertsEnabledInfo As System.Windows.Forms.Label
    Friend WithEvents lblAlertsDisabledInfo As System.Windows.Forms.Label
    Friend WithEvents radAlertsDisabled As System.Windows.Forms.RadioButton
    Friend WithEvents m_fontController As Bribelio.WinForms.FontController
    Friend WithEvents lblMessagePageDivider As Bribelio.WinForms.DividerLabel

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormSetupAlarmAckOptions))
        Me.tabMain = New System.Windows.Forms.TabControl()
        Me.pgAlerts = New System.Windows.Forms.TabPage()
        Me.lblAlertsDisabledInfo = New System.Windows.Forms.Label()
        Me.radAlertsDisabled = New System.Windows.Forms.RadioButton()
        Me.lblAlertsEnabledInfo = New System.Windows.Forms.Label()
        Me.radAlertsEnabled = New System.Windows.Forms.RadioButton()
        Me.pgMessages = New System.Windows.Forms.TabPage()
        Me.lblMessagePageDivider = New Bribelio.WinForms.DividerLabel()
        Me.lblMessageInfo = New System.Windows.Forms.Label()
        Me.lblMustSelectPredefinedMessages = New System.Windows.Forms.Label()
        Me.chkMustSelectPredefinedMessages = New System.Windows.Forms.CheckBox()
        Me.btnMessageRemove = New System.Windows.Forms.Button()
        Me.btnMessageEdit = New System.Windows.Forms.Button()
        Me.btnMessageAdd = New System.Windows.Forms.Button()
        Me.lstMessages = New System.Windows.Forms.ListBox()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.m_fontController = New Bribelio.WinForms.FontController(Me.components)
        Me.tabMain.SuspendLayout()
        Me.pgAlerts.SuspendLayout()
        Me.pgMessages.SuspendLayout()
        Me.SuspendLayout()
        '
        'tabMain
        '
        Me.tabMain.Controls.Add(Me.pgAlerts)
        Me.tabMain.Controls.Add(Me.pgMessages)
        resources.ApplyResources(Me.tabMain, "tabMain")
        Me.tabMain.Name = "tabMain"
        Me.tabMain.SelectedIndex = 0
        '
        'pgAlerts
        '
        Me.pgAlerts.Controls.Add(Me.lblAlertsDisabledInfo)
        Me.pgAlerts.Controls.Add(Me.radAlertsDisabled)
        Me.pgAlerts.Controls.Add(Me.lblAlertsEnabledInfo)
        Me.pgAlerts.Controls.Add(Me.radAlertsEnabled)
        resources.ApplyResources(Me.pgAlerts, "pgAlerts")
        Me.pgAlerts.Name = "pgAlerts"
        Me.pgAlerts.UseVisualStyleBackColor = True
        '
        'lblAlertsDisabledInfo
        '
        resources.ApplyResources(Me.lblAlertsDisabledInfo, "lblAlertsDisabledInfo")
        Me.lblAlertsDisabledInfo.Name = "lblAlertsDisabledInfo"
        '
        'radAlertsDisabled
        '
        resources.ApplyResources(Me.radAlertsDisabled, "radAlertsDisabled")
        Me.radAlertsDisabled.Name = "radAlertsDisabled"
        Me.radAlertsDisabled.TabStop = True
        Me.radAlertsDisabled.UseVisualStyleBackColor = True
        '
        'lblAlertsEnabledInfo
        '
        resources.ApplyResources(Me.lblAlertsEnabledInfo, "lblAlertsEnabledInfo")
        Me.lblAlertsEnabledInfo.Name = "lblAlertsEnabledInfo"
        '
        'radAlertsEnabled
        '
        resources.ApplyResources(Me.radAlertsEnabled, "radAlertsEnabled")
        Me.radAlertsEnabled.Name = "radAlertsEnabled"
        Me.radAlertsEnabled.TabStop = True
        Me.radAlertsEnabled.UseVisualStyleBackColor = True
        '
        'pgMessages
        '
        Me.pgMessages.Controls.Add(Me.lblMessagePageDivider)
        Me.pgMessages.Controls.Add(Me.lblMessageInfo)
        Me.pgMessages.Controls.Add(Me.lblMustSelectPredefinedMessages)
        Me.pgMessages.Controls.Add(Me.chkMustSelectPredefinedMessages)
        Me.pgMessages.Controls.Add(Me.btnMessageRemove)
        Me.pgMessages.Controls.Add(Me.btnMessageEdit)
        Me.pgMessages.Controls.Add(Me.btnMessageAdd)
        Me.pgMessages.Controls.Add(Me.lstMessages)
        resources.ApplyResources(Me.pgMessages, "pgMessages")
        Me.pgMessages.Name = "pgMessages"
        Me.pgMessages.UseVisualStyleBackColor = True
        '
        'lblMessagePageDivider
        '
        resources.ApplyResources(Me.lblMessagePageDivider, "lblMessagePageDivider")
        Me.lblMessagePageDivider.Name = "lblMessagePageDivider"
        '
        'lblMessageInfo
        '
        resources.ApplyResources(Me.lblMessageInfo, "lblMessageInfo")
        Me.lblMessageInfo.Name = "lblMessageInfo"
        '
        'lblMustSelectPredefinedMessages
        '
        resources.ApplyResources(Me.lblMustSelectPredefinedMessages, "lblMustSelectPredefinedMessages")
        Me.lblMustSelectPredefinedMessages.Name = "lblMustSelectPredefinedMessages"
        '
        'chkMustSelectPredefinedMessages
        '
        resources.ApplyResources(Me.chkMustSelectPredefinedMessages, "chkMustSelectPredefinedMessages")
        Me.chkMustSelectPredefinedMessages.Name = "chkMustSelectPredefinedMessages"
        '
        'btnMessageRemove
        '
        resources.ApplyResources(Me.btnMessageRemove, "btnMessageRemove")
        Me.btnMessageRemove.Name = "btnMessageRemove"
        '
        'btnMessageEdit
        '
        resources.ApplyResources(Me.btnMessageEdit, "btnMessageEdit")
        Me.btnMessageEdit.Name = "btnMessageEdit"
        '
        'btnMessageAdd
        '
        resources.ApplyResources(Me.btnMessageAdd, "btnMessageAdd")
        Me.btnMessageAdd.Name = "btnMessageAdd"
        '
        'lstMessages
        '
        resources.ApplyResources(Me.lstMessages, "lstMessages")
        Me.lstMessages.Name = "lstMessages"
        Me.lstMessages.Sorted = True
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
        'FormSetupAlarmAckOptions
        '
        Me.AcceptButton = Me.btnOK
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.btnCancel
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.tabMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormSetupAlarmAckOptions"
        Me.ShowInTaskbar = False
        Me.tabMain.ResumeLayout(False)
        Me.pgAlerts.ResumeLayout(False)
        Me.pgAlerts.PerformLayout()
        Me.pgMessages.ResumeLayout(False)
        Me.pgMessages.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
