Namespace Alarming
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormAddAlarmTrigger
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormAddAlarmTrigger))
        Me.hdrInfo = New Bribelio.WinForms.WizardHeader()
        Me.radAlarmTrigger = New System.Windows.Forms.RadioButton()
        Me.lblAlarmTriggerInfo = New System.Windows.Forms.Label()
        Me.radAlarmGroup = New System.Windows.Forms.RadioButton()
        Me.lblAlarmGroupInfo = New System.Windows.Forms.Label()
        Me.pnlBottom = New System.Windows.Forms.Panel()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.lblSeparator = New Bribelio.WinForms.DividerLabel()
        Me.picAlarmTrigger = New System.Windows.Forms.PictureBox()
        Me.picAlarmGroup = New System.Windows.Forms.PictureBox()
        Me.m_fontController = New Bribelio.WinForms.FontController(Me.components)
        Me.pnlBottom.SuspendLayout()
        CType(Me.picAlarmTrigger, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picAlarmGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'hdrInfo
        '
        Me.hdrInfo.BackColor = System.Drawing.SystemColors.Window
        Me.hdrInfo.CausesValidation = False
        Me.hdrInfo.Description = " "
        resources.ApplyResources(Me.hdrInfo, "hdrInfo")
        Me.hdrInfo.Image = Global.DortaTra.Client.Images.Blank_32x32
        Me.hdrInfo.Name = "hdrInfo"
        Me.hdrInfo.Title = "Please select the type of alarm configuration you want to create."
        '
        'radAlarmTrigger
        '
        resources.ApplyResources(Me.radAlarmTrigger, "radAlarmTrigger")
        Me.radAlarmTrigger.Checked = True
        Me.radAlarmTrigger.Name = "radAlarmTrigger"
        Me.radAlarmTrigger.TabStop = True
        Me.radAlarmTrigger.UseVisualStyleBackColor = True
        '
        'lblAlarmTriggerInfo
        '
        resources.ApplyResources(Me.lblAlarmTriggerInfo, "lblAlarmTriggerInfo")
        Me.lblAlarmTriggerInfo.Name = "lblAlarmTriggerInfo"
        '
        'radAlarmGroup
        '
        resources.ApplyResources(Me.radAlarmGroup, "radAlarmGroup")
        Me.radAlarmGroup.Name = "radAlarmGroup"
        Me.radAlarmGroup.UseVisualStyleBackColor = True
        '
        'lblAlarmGroupInfo
        '
        resources.ApplyResources(Me.lblAlarmGroupInfo, "lblAlarmGroupInfo")
        Me.lblAlarmGroupInfo.Name = "lblAlarmGroupInfo"
        '
        'pnlBottom
        '
        Me.pnlBottom.Controls.Add(Me.btnCancel)
        Me.pnlBottom.Controls.Add(Me.btnOK)
        Me.pnlBottom.Controls.Add(Me.lblSeparator)
        resources.ApplyResources(Me.pnlBottom, "pnlBottom")
        Me.pnlBottom.Name = "pnlBottom"
        '
        'btnCancel
        '
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        resources.ApplyResources(Me.btnOK, "btnOK")
        Me.btnOK.Name = "btnOK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'lblSeparator
        '
        resources.ApplyResources(Me.lblSeparator, "lblSeparator")
        Me.lblSeparator.Name = "lblSeparator"
        '
        'picAlarmTrigger
        '
        Me.picAlarmTrigger.Image = Global.DortaTra.Client.Images.ViewAlarmTriggers_16x16
        resources.ApplyResources(Me.picAlarmTrigger, "picAlarmTrigger")
        Me.picAlarmTrigger.Name = "picAlarmTrigger"
        Me.picAlarmTrigger.TabStop = False
        '
        'picAlarmGroup
        '
        Me.picAlarmGroup.Image = Global.DortaTra.Client.Images.AlarmGroupAlarm_16x16
        resources.ApplyResources(Me.picAlarmGroup, "picAlarmGroup")
        Me.picAlarmGroup.Name = "picAlarmGroup"
        Me.picAlarmGroup.TabStop = False
        '
        'm_fontController
        '
        Me.m_fontController.Target = Me
        '
        'FormAddAlarmTrigger
        '
        Me.AcceptButton = Me.btnOK
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.btnCancel
        Me.Controls.Add(Me.picAlarmGroup)
        Me.Controls.Add(Me.picAlarmTrigger)
        Me.Controls.Add(Me.pnlBottom)
        Me.Controls.Add(Me.lblAlarmGroupInfo)
        Me.Controls.Add(Me.radAlarmGroup)
        Me.Controls.Add(Me.lblAlarmTriggerInfo)
        Me.Controls.Add(Me.radAlarmTrigger)
        Me.Controls.Add(Me.hdrInfo)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormAddAlarmTrigger"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.pnlBottom.ResumeLayout(False)
        CType(Me.picAlarmTrigger, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picAlarmGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents hdrInfo As Bribelio.WinForms.WizardHeader
    Friend WithEvents radAlarmTrigger As System.Windows.Forms.RadioButton
    Friend WithEvents lblAlarmTriggerInfo As System.Windows.Forms.Label
    Friend WithEvents radAlarmGroup As System.Windows.Forms.RadioButton
    Friend WithEvents lblAlarmGroupInfo As System.Windows.Forms.Label
    Friend WithEvents pnlBottom As System.Windows.Forms.Panel
    Friend WithEvents lblSeparator As Bribelio.WinForms.DividerLabel
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents picAlarmTrigger As System.Windows.Forms.PictureBox
    Friend WithEvents picAlarmGroup As System.Windows.Forms.PictureBox
    Friend WithEvents m_fontController As Bribelio.WinForms.FontController
End Class
End Namespace
