Imports Bribelio.WinForms

Namespace Alarming
Partial Class FormPanelAlarmLog
  Inherits System.Windows.Forms.Form

  'Form overrides dispose to clean up the component list.
  <System.Diagnostics.DebuggerNonUserCode()>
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
  <System.Diagnostics.DebuggerStepThrough()>
  Private Sub InitializeComponent()
    Me.components = New System.ComponentModel.Container()
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormPanelAlarmLog))
    Me.lblDetails = New System.Windows.Forms.Label()
    Me.lnkViewAlarmsUnacked = New Bribelio.WinForms.ImageLinkLabel()
    Me.lnkAck = New Bribelio.WinForms.ImageLinkLabel()
    Me.lnkViewAlarmTriggers = New Bribelio.WinForms.ImageLinkLabel()
    Me.lnkPrint = New Bribelio.WinForms.ImageLinkLabel()
    Me.lnkSaveAs = New Bribelio.WinForms.ImageLinkLabel()
    Me.lnkSetup = New Bribelio.WinForms.ImageLinkLabel()
    Me.boxTasks = New Bribelio.WinForms.TaskPanel()
    Me.lnkPrintPreview = New Bribelio.WinForms.ImageLinkLabel()
    Me.boxDetails = New Bribelio.WinForms.TaskPanel()
    Me.BackgroundExtender1 = New Bribelio.WinForms.BackgroundExtender(Me.components)
    Me.boxTasks.SuspendLayout()
    Me.boxDetails.SuspendLayout()
    Me.SuspendLayout()
    '
    'lblDetails
    '
    resources.ApplyResources(Me.lblDetails, "lblDetails")
    Me.lblDetails.AutoEllipsis = True
    Me.lblDetails.Name = "lblDetails"
    '
    'lnkViewAlarmsUnacked
    '
    resources.ApplyResources(Me.lnkViewAlarmsUnacked, "lnkViewAlarmsUnacked")
    Me.lnkViewAlarmsUnacked.AutoEllipsis = True
    Me.lnkViewAlarmsUnacked.Cursor = System.Windows.Forms.Cursors.Hand
    Me.lnkViewAlarmsUnacked.Image = Images.ViewAlarmsUnacked_16x16
    Me.lnkViewAlarmsUnacked.Name = "lnkViewAlarmsUnacked"
    '
    'lnkAck
    '
    resources.ApplyResources(Me.lnkAck, "lnkAck")
    Me.lnkAck.AutoEllipsis = True
    Me.lnkAck.Cursor = System.Windows.Forms.Cursors.Hand
    Me.lnkAck.Image = Images.AlarmAck_16x16
    Me.lnkAck.Name = "lnkAck"
    '
    'lnkViewAlarmTriggers
    '
    resources.ApplyResources(Me.lnkViewAlarmTriggers, "lnkViewAlarmTriggers")
    Me.lnkViewAlarmTriggers.AutoEllipsis = True
    Me.lnkViewAlarmTriggers.Cursor = System.Windows.Forms.Cursors.Hand
    Me.lnkViewAlarmTriggers.Image = Images.ViewAlarmTriggers_16x16
    Me.lnkViewAlarmTriggers.Name = "lnkViewAlarmTriggers"
    '
    'lnkPrint
    '
    resources.ApplyResources(Me.lnkPrint, "lnkPrint")
    Me.lnkPrint.AutoEllipsis = True
    Me.lnkPrint.Cursor = System.Windows.Forms.Cursors.Hand
    Me.lnkPrint.Image = Images.Print_16x16
    Me.lnkPrint.Name = "lnkPrint"
    '
    'lnkSaveAs
    '
    resources.ApplyResources(Me.lnkSaveAs, "lnkSaveAs")
    Me.lnkSaveAs.AutoEllipsis = True
    Me.lnkSaveAs.Cursor = System.Windows.Forms.Cursors.Hand
    Me.lnkSaveAs.Image = Images.Save_16x16
    Me.lnkSaveAs.Name = "lnkSaveAs"
    '
    'lnkSetup
    '
    resources.ApplyResources(Me.lnkSetup, "lnkSetup")
    Me.lnkSetup.AutoEllipsis = True
    Me.lnkSetup.Cursor = System.Windows.Forms.Cursors.Hand
    Me.lnkSetup.Image = Images.Properties_16x16
    Me.lnkSetup.Name = "lnkSetup"
    '
    'boxTasks
    '
    Me.boxTasks.BackColor = System.Drawing.Color.Transparent
    Me.boxTasks.BorderColor = System.Drawing.SystemColors.InactiveCaption
    Me.boxTasks.BorderStyle = Bribelio.WinForms.PanelBorderStyle.Rounded
    Me.boxTasks.Controls.Add(Me.lnkPrintPreview)
    Me.boxTasks.Controls.Add(Me.lnkViewAlarmsUnacked)
    Me.boxTasks.Controls.Add(Me.lnkSetup)
    Me.boxTasks.Controls.Add(Me.lnkViewAlarmTriggers)
    Me.boxTasks.Controls.Add(Me.lnkAck)
    Me.boxTasks.Controls.Add(Me.lnkSaveAs)
    Me.boxTasks.Controls.Add(Me.lnkPrint)
    resources.ApplyResources(Me.boxTasks, "boxTasks")
    Me.boxTasks.HeaderFill = New Bribelio.WinForms.FillFormat(Bribelio.WinForms.FillStyle.Solid, Bribelio.WinForms.ThemeComponentColorType.Undefined, System.Drawing.Color.White, System.Drawing.Drawing2D.LinearGradientMode.Vertical, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelStandardHeaderGradientBegin, System.Drawing.Color.White, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelStandardHeaderGradientEnd, System.Drawing.Color.White)
    Me.boxTasks.HeaderImage = Images.Tasks_32x32
    Me.boxTasks.HeaderTextColor = System.Drawing.SystemColors.ActiveCaptionText
    Me.boxTasks.HoverHeaderTextColor = System.Drawing.SystemColors.InactiveCaptionText
    Me.boxTasks.Name = "boxTasks"
    Me.boxTasks.PanelFill = New Bribelio.WinForms.FillFormat(Bribelio.WinForms.FillStyle.Solid, Bribelio.WinForms.ThemeComponentColorType.Undefined, System.Drawing.Color.White, System.Drawing.Drawing2D.LinearGradientMode.Vertical, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelGradientBegin, System.Drawing.Color.White, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelGradientEnd, System.Drawing.Color.White)
    Me.boxTasks.Theme = Bribelio.WinForms.TaskPanelThemeStyle.ExpressStandard
    '
    'lnkPrintPreview
    '
    resources.ApplyResources(Me.lnkPrintPreview, "lnkPrintPreview")
    Me.lnkPrintPreview.AutoEllipsis = True
    Me.lnkPrintPreview.Cursor = System.Windows.Forms.Cursors.Hand
    Me.lnkPrintPreview.Image = Images.PrintPreview_16x16
    Me.lnkPrintPreview.Name = "lnkPrintPreview"
    '
    'boxDetails
    '
    Me.boxDetails.BackColor = System.Drawing.Color.Transparent
    Me.boxDetails.BorderColor = System.Drawing.SystemColors.InactiveCaption
    Me.boxDetails.BorderStyle = Bribelio.WinForms.PanelBorderStyle.Rounded
    Me.boxDetails.Controls.Add(Me.lblDetails)
    resources.ApplyResources(Me.boxDetails, "boxDetails")
    Me.boxDetails.HeaderFill = New Bribelio.WinForms.FillFormat(Bribelio.WinForms.FillStyle.Solid, Bribelio.WinForms.ThemeComponentColorType.Undefined, System.Drawing.Color.White, System.Drawing.Drawing2D.LinearGradientMode.Vertical, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelSpecialHeaderGradientBegin, System.Drawing.Color.White, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelSpecialHeaderGradientEnd, System.Drawing.Color.White)
    Me.boxDetails.HeaderImage = Images.Details_32x32
    Me.boxDetails.HeaderTextColor = System.Drawing.SystemColors.ActiveCaptionText
    Me.boxDetails.HoverHeaderTextColor = System.Drawing.SystemColors.InactiveCaptionText
    Me.boxDetails.Name = "boxDetails"
    Me.boxDetails.PanelFill = New Bribelio.WinForms.FillFormat(Bribelio.WinForms.FillStyle.Solid, Bribelio.WinForms.ThemeComponentColorType.Undefined, System.Drawing.Color.White, System.Drawing.Drawing2D.LinearGradientMode.Vertical, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelGradientBegin, System.Drawing.Color.White, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelGradientEnd, System.Drawing.Color.White)
    Me.boxDetails.Theme = Bribelio.WinForms.TaskPanelThemeStyle.ExpressSpecial
    '
    'BackgroundExtender1
    '
    Me.BackgroundExtender1.BorderColor = System.Drawing.SystemColors.InactiveCaption
    Me.BackgroundExtender1.BorderStyle = Bribelio.WinForms.PanelBorderStyle.Solid
    Me.BackgroundExtender1.ControlToExtend = Me
    Me.BackgroundExtender1.FillFormat = New Bribelio.WinForms.FillFormat(Bribelio.WinForms.FillStyle.Solid, Bribelio.WinForms.ThemeComponentColorType.Undefined, System.Drawing.Color.White, System.Drawing.Drawing2D.LinearGradientMode.Vertical, Bribelio.WinForms.ThemeComponentColorType.ExpressSidePanelGradientBegin, System.Drawing.Color.White, Bribelio.WinForms.ThemeComponentColorType.ExpressSidePanelGradientEnd, System.Drawing.Color.White)
    Me.BackgroundExtender1.Theme = Bribelio.WinForms.PanelThemeStyle.ExpressSidePanel
    '
    'FormPanelAlarmLog
    '
    resources.ApplyResources(Me, "$this")
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
    Me.ControlBox = False
    Me.Controls.Add(Me.boxDetails)
    Me.Controls.Add(Me.boxTasks)
    Me.DoubleBuffered = True
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Name = "FormPanelAlarmLog"
    Me.ShowInTaskbar = False
    Me.boxTasks.ResumeLayout(False)
    Me.boxDetails.ResumeLayout(False)
    Me.ResumeLayout(False)

  End Sub

  Friend WithEvents lnkSetup As ImageLinkLabel
  Friend WithEvents lnkSaveAs As ImageLinkLabel
  Friend WithEvents lnkPrint As ImageLinkLabel
  Friend WithEvents lnkViewAlarmTriggers As ImageLinkLabel
  Friend WithEvents lblDetails As System.Windows.Forms.Label
  Friend WithEvents lnkAck As bribelio.winforms.ImageLinkLabel
  Friend WithEvents boxTasks As Bribelio.WinForms.TaskPanel
  Friend WithEvents boxDetails As Bribelio.WinForms.TaskPanel
  Friend WithEvents BackgroundExtender1 As Bribelio.WinForms.BackgroundExtender
  Friend WithEvents lnkPrintPreview As bribelio.winforms.ImageLinkLabel
  Friend WithEvents lnkViewAlarmsUnacked As Bribelio.WinForms.ImageLinkLabel
End Class
End Namespace
