Namespace Alarming
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormPanelAlarmTriggers
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents lnkNew As Bribelio.WinForms.ImageLinkLabel
    Friend WithEvents lnkSetup As Bribelio.WinForms.ImageLinkLabel
    Friend WithEvents lnkDelete As Bribelio.WinForms.ImageLinkLabel

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'Required by the Windows Form Designer
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormPanelAlarmTriggers))
        Me.lblDetailsName = New System.Windows.Forms.Label()
        Me.lnkViewAlarmsUnacked = New Bribelio.WinForms.ImageLinkLabel()
        Me.lnkViewAlarmLog = New Bribelio.WinForms.ImageLinkLabel()
        Me.lnkDelete = New Bribelio.WinForms.ImageLinkLabel()
        Me.lnkSetup = New Bribelio.WinForms.ImageLinkLabel()
        Me.lnkNew = New Bribelio.WinForms.ImageLinkLabel()
        Me.boxTasks = New Bribelio.WinForms.TaskPanel()
        Me.boxDetails = New Bribelio.WinForms.TaskPanel()
        Me.BackgroundExtender1 = New Bribelio.WinForms.BackgroundExtender(Me.components)
        Me.boxAcks = New Bribelio.WinForms.TaskPanel()
        Me.btnSetupAcks = New System.Windows.Forms.Button()
        Me.lblAckInfo = New System.Windows.Forms.Label()
        Me.lblAcksEnabled = New System.Windows.Forms.Label()
        Me.boxTasks.SuspendLayout()
        Me.boxDetails.SuspendLayout()
        Me.boxAcks.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblDetailsName
        '
        resources.ApplyResources(Me.lblDetailsName, "lblDetailsName")
        Me.lblDetailsName.AutoEllipsis = True
        Me.lblDetailsName.Name = "lblDetailsName"
        '
        'lnkViewAlarmsUnacked
        '
        resources.ApplyResources(Me.lnkViewAlarmsUnacked, "lnkViewAlarmsUnacked")
        Me.lnkViewAlarmsUnacked.AutoEllipsis = True
        Me.lnkViewAlarmsUnacked.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lnkViewAlarmsUnacked.Image = Images.ViewAlarmsUnacked_16x16
        Me.lnkViewAlarmsUnacked.Name = "lnkViewAlarmsUnacked"
        '
        'lnkViewAlarmLog
        '
        resources.ApplyResources(Me.lnkViewAlarmLog, "lnkViewAlarmLog")
        Me.lnkViewAlarmLog.AutoEllipsis = True
        Me.lnkViewAlarmLog.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lnkViewAlarmLog.Image = Images.ViewAlarmLog_16x16
        Me.lnkViewAlarmLog.Name = "lnkViewAlarmLog"
        '
        'lnkDelete
        '
        resources.ApplyResources(Me.lnkDelete, "lnkDelete")
        Me.lnkDelete.AutoEllipsis = True
        Me.lnkDelete.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lnkDelete.Image = Images.Delete_16x16
        Me.lnkDelete.Name = "lnkDelete"
        '
        'lnkSetup
        '
        resources.ApplyResources(Me.lnkSetup, "lnkSetup")
        Me.lnkSetup.AutoEllipsis = True
        Me.lnkSetup.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lnkSetup.Image = Images.Properties_16x16
        Me.lnkSetup.Name = "lnkSetup"
        '
        'lnkNew
        '
        resources.ApplyResources(Me.lnkNew, "lnkNew")
        Me.lnkNew.AutoEllipsis = True
        Me.lnkNew.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lnkNew.Image = Images.New_16x16
        Me.lnkNew.Name = "lnkNew"
        '
        'boxTasks
        '
        Me.boxTasks.BackColor = System.Drawing.Color.Transparent
        Me.boxTasks.BorderColor = System.Drawing.SystemColors.InactiveCaption
        Me.boxTasks.BorderStyle = CType(3, Bribelio.WinForms.PanelBorderStyle)
        Me.boxTasks.Controls.Add(Me.lnkViewAlarmsUnacked)
        Me.boxTasks.Controls.Add(Me.lnkNew)
        Me.boxTasks.Controls.Add(Me.lnkViewAlarmLog)
        Me.boxTasks.Controls.Add(Me.lnkSetup)
        Me.boxTasks.Controls.Add(Me.lnkDelete)
        resources.ApplyResources(Me.boxTasks, "boxTasks")
        Me.boxTasks.HeaderFill = New Bribelio.WinForms.FillFormat(Bribelio.WinForms.FillStyle.LinearGradient, Bribelio.WinForms.ThemeComponentColorType.Undefined, System.Drawing.Color.White, System.Drawing.Drawing2D.LinearGradientMode.Vertical, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelStandardHeaderGradientBegin, System.Drawing.Color.White, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelStandardHeaderGradientEnd, System.Drawing.Color.White)
        Me.boxTasks.HeaderImage = Images.Tasks_32x32
        Me.boxTasks.HeaderTextColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.boxTasks.HoverHeaderTextColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.boxTasks.Name = "boxTasks"
        Me.boxTasks.PanelFill = New Bribelio.WinForms.FillFormat(Bribelio.WinForms.FillStyle.LinearGradient, Bribelio.WinForms.ThemeComponentColorType.Undefined, System.Drawing.Color.White, System.Drawing.Drawing2D.LinearGradientMode.Vertical, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelGradientBegin, System.Drawing.Color.White, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelGradientEnd, System.Drawing.Color.White)
        Me.boxTasks.Theme = CType(2, Bribelio.WinForms.TaskPanelThemeStyle)
        '
        'boxDetails
        '
        Me.boxDetails.BackColor = System.Drawing.Color.Transparent
        Me.boxDetails.BorderColor = System.Drawing.SystemColors.InactiveCaption
        Me.boxDetails.BorderStyle = CType(3, Bribelio.WinForms.PanelBorderStyle)
        Me.boxDetails.Controls.Add(Me.lblDetailsName)
        resources.ApplyResources(Me.boxDetails, "boxDetails")
        Me.boxDetails.HeaderFill = New Bribelio.WinForms.FillFormat(Bribelio.WinForms.FillStyle.LinearGradient, Bribelio.WinForms.ThemeComponentColorType.Undefined, System.Drawing.Color.White, System.Drawing.Drawing2D.LinearGradientMode.Vertical, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelSpecialHeaderGradientBegin, System.Drawing.Color.White, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelSpecialHeaderGradientEnd, System.Drawing.Color.White)
        Me.boxDetails.HeaderImage = Images.Details_32x32
        Me.boxDetails.HeaderTextColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.boxDetails.HoverHeaderTextColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.boxDetails.Name = "boxDetails"
        Me.boxDetails.PanelFill = New Bribelio.WinForms.FillFormat(Bribelio.WinForms.FillStyle.LinearGradient, Bribelio.WinForms.ThemeComponentColorType.Undefined, System.Drawing.Color.White, System.Drawing.Drawing2D.LinearGradientMode.Vertical, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelGradientBegin, System.Drawing.Color.White, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelGradientEnd, System.Drawing.Color.White)
        Me.boxDetails.Theme = CType(3, Bribelio.WinForms.TaskPanelThemeStyle)
        '
        'BackgroundExtender1
        '
        Me.BackgroundExtender1.BorderColor = System.Drawing.SystemColors.InactiveCaption
        Me.BackgroundExtender1.BorderStyle = CType(1, Bribelio.WinForms.PanelBorderStyle)
        Me.BackgroundExtender1.ControlToExtend = Me
        Me.BackgroundExtender1.FillFormat = New Bribelio.WinForms.FillFormat(Bribelio.WinForms.FillStyle.LinearGradient, Bribelio.WinForms.ThemeComponentColorType.Undefined, System.Drawing.Color.White, System.Drawing.Drawing2D.LinearGradientMode.Vertical, Bribelio.WinForms.ThemeComponentColorType.ExpressSidePanelGradientBegin, System.Drawing.Color.White, Bribelio.WinForms.ThemeComponentColorType.ExpressSidePanelGradientEnd, System.Drawing.Color.White)
        Me.BackgroundExtender1.Theme = CType(4, Bribelio.WinForms.PanelThemeStyle)
        '
        'boxAcks
        '
        Me.boxAcks.BackColor = System.Drawing.Color.Transparent
        Me.boxAcks.BorderColor = System.Drawing.SystemColors.InactiveCaption
        Me.boxAcks.BorderStyle = CType(3, Bribelio.WinForms.PanelBorderStyle)
        Me.boxAcks.Controls.Add(Me.btnSetupAcks)
        Me.boxAcks.Controls.Add(Me.lblAckInfo)
        Me.boxAcks.Controls.Add(Me.lblAcksEnabled)
        resources.ApplyResources(Me.boxAcks, "boxAcks")
        Me.boxAcks.HeaderFill = New Bribelio.WinForms.FillFormat(Bribelio.WinForms.FillStyle.LinearGradient, Bribelio.WinForms.ThemeComponentColorType.Undefined, System.Drawing.Color.White, System.Drawing.Drawing2D.LinearGradientMode.Vertical, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelStandardHeaderGradientBegin, System.Drawing.Color.White, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelStandardHeaderGradientEnd, System.Drawing.Color.White)
        Me.boxAcks.HeaderImage = Images.AlarmAck_32x32
        Me.boxAcks.HeaderTextColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.boxAcks.HoverHeaderTextColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.boxAcks.Name = "boxAcks"
        Me.boxAcks.PanelFill = New Bribelio.WinForms.FillFormat(Bribelio.WinForms.FillStyle.LinearGradient, Bribelio.WinForms.ThemeComponentColorType.Undefined, System.Drawing.Color.White, System.Drawing.Drawing2D.LinearGradientMode.Vertical, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelGradientBegin, System.Drawing.Color.White, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelGradientEnd, System.Drawing.Color.White)
        Me.boxAcks.Theme = CType(2, Bribelio.WinForms.TaskPanelThemeStyle)
        '
        'btnSetupAcks
        '
        resources.ApplyResources(Me.btnSetupAcks, "btnSetupAcks")
        Me.btnSetupAcks.Name = "btnSetupAcks"
        Me.btnSetupAcks.UseVisualStyleBackColor = False
        '
        'lblAckInfo
        '
        resources.ApplyResources(Me.lblAckInfo, "lblAckInfo")
        Me.lblAckInfo.Name = "lblAckInfo"
        '
        'lblAcksEnabled
        '
        resources.ApplyResources(Me.lblAcksEnabled, "lblAcksEnabled")
        Me.lblAcksEnabled.Name = "lblAcksEnabled"
        '
        'FormPanelAlarmTriggers
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ControlBox = False
        Me.Controls.Add(Me.boxDetails)
        Me.Controls.Add(Me.boxAcks)
        Me.Controls.Add(Me.boxTasks)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormPanelAlarmTriggers"
        Me.ShowInTaskbar = False
        Me.boxTasks.ResumeLayout(False)
        Me.boxDetails.ResumeLayout(False)
        Me.boxAcks.ResumeLayout(False)
        Me.boxAcks.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents lblDetailsName As System.Windows.Forms.Label
    Friend WithEvents lnkViewAlarmLog As Bribelio.WinForms.ImageLinkLabel
    Friend WithEvents boxTasks As Bribelio.WinForms.TaskPanel
    Friend WithEvents boxDetails As Bribelio.WinForms.TaskPanel
    Friend WithEvents BackgroundExtender1 As Bribelio.WinForms.BackgroundExtender
    Friend WithEvents boxAcks As Bribelio.WinForms.TaskPanel
    Friend WithEvents lblAcksEnabled As System.Windows.Forms.Label
    Friend WithEvents btnSetupAcks As Button
    Friend WithEvents lblAckInfo As Label
    Friend WithEvents lnkViewAlarmsUnacked As Bribelio.WinForms.ImageLinkLabel
End Class
End Namespace
