Namespace Instruments
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormPanelInstruments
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

    Friend WithEvents lblDetails As System.Windows.Forms.Label
    Friend WithEvents boxTasks As Bribelio.WinForms.TaskPanel
    Friend WithEvents boxDetails As Bribelio.WinForms.TaskPanel
    Friend WithEvents BackgroundExtender1 As Bribelio.WinForms.BackgroundExtender
    Friend WithEvents lnkSetup As Bribelio.WinForms.ImageLinkLabel

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormPanelInstruments))
        Me.lblDetails = New System.Windows.Forms.Label()
        Me.lnkSetup = New Bribelio.WinForms.ImageLinkLabel()
        Me.boxTasks = New Bribelio.WinForms.TaskPanel()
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
        'lnkSetup
        '
        resources.ApplyResources(Me.lnkSetup, "lnkSetup")
        Me.lnkSetup.AutoEllipsis = True
        Me.lnkSetup.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lnkSetup.Image = Images.Rename_16x16
        Me.lnkSetup.Name = "lnkSetup"
        '
        'boxTasks
        '
        Me.boxTasks.BackColor = System.Drawing.Color.Transparent
        Me.boxTasks.BorderColor = System.Drawing.SystemColors.InactiveCaption
        Me.boxTasks.BorderStyle = Bribelio.WinForms.PanelBorderStyle.Solid
        Me.boxTasks.Controls.Add(Me.lnkSetup)
        resources.ApplyResources(Me.boxTasks, "boxTasks")
        Me.boxTasks.HeaderFill = New Bribelio.WinForms.FillFormat(Bribelio.WinForms.FillStyle.LinearGradient, Bribelio.WinForms.ThemeComponentColorType.Undefined, System.Drawing.Color.White, System.Drawing.Drawing2D.LinearGradientMode.Vertical, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelStandardHeaderGradientBegin, System.Drawing.Color.White, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelStandardHeaderGradientEnd, System.Drawing.Color.White)
        Me.boxTasks.HeaderImage = Images.Tasks_32x32
        Me.boxTasks.HeaderTextColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.boxTasks.HoverHeaderTextColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.boxTasks.Name = "boxTasks"
        Me.boxTasks.PanelFill = New Bribelio.WinForms.FillFormat(Bribelio.WinForms.FillStyle.LinearGradient, Bribelio.WinForms.ThemeComponentColorType.Undefined, System.Drawing.Color.White, System.Drawing.Drawing2D.LinearGradientMode.Vertical, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelGradientBegin, System.Drawing.Color.White, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelGradientEnd, System.Drawing.Color.White)
        Me.boxTasks.Theme = Bribelio.WinForms.TaskPanelThemeStyle.ExpressStandard
        '
        'boxDetails
        '
        Me.boxDetails.BackColor = System.Drawing.Color.Transparent
        Me.boxDetails.BorderColor = System.Drawing.SystemColors.InactiveCaption
        Me.boxDetails.BorderStyle = Bribelio.WinForms.PanelBorderStyle.Solid
        Me.boxDetails.Controls.Add(Me.lblDetails)
        resources.ApplyResources(Me.boxDetails, "boxDetails")
        Me.boxDetails.HeaderFill = New Bribelio.WinForms.FillFormat(Bribelio.WinForms.FillStyle.LinearGradient, Bribelio.WinForms.ThemeComponentColorType.Undefined, System.Drawing.Color.White, System.Drawing.Drawing2D.LinearGradientMode.Vertical, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelSpecialHeaderGradientBegin, System.Drawing.Color.White, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelSpecialHeaderGradientEnd, System.Drawing.Color.White)
        Me.boxDetails.HeaderImage = Images.Details_32x32
        Me.boxDetails.HeaderTextColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.boxDetails.HoverHeaderTextColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.boxDetails.Name = "boxDetails"
        Me.boxDetails.PanelFill = New Bribelio.WinForms.FillFormat(Bribelio.WinForms.FillStyle.LinearGradient, Bribelio.WinForms.ThemeComponentColorType.Undefined, System.Drawing.Color.White, System.Drawing.Drawing2D.LinearGradientMode.Vertical, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelGradientBegin, System.Drawing.Color.White, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelGradientEnd, System.Drawing.Color.White)
        Me.boxDetails.Theme = Bribelio.WinForms.TaskPanelThemeStyle.ExpressSpecial
        '
        'BackgroundExtender1
        '
        Me.BackgroundExtender1.BorderColor = System.Drawing.SystemColors.InactiveCaption
        Me.BackgroundExtender1.BorderStyle = Bribelio.WinForms.PanelBorderStyle.None
        Me.BackgroundExtender1.ControlToExtend = Me
        Me.BackgroundExtender1.FillFormat = New Bribelio.WinForms.FillFormat(Bribelio.WinForms.FillStyle.LinearGradient, Bribelio.WinForms.ThemeComponentColorType.Undefined, System.Drawing.Color.White, System.Drawing.Drawing2D.LinearGradientMode.Vertical, Bribelio.WinForms.ThemeComponentColorType.ExpressSidePanelGradientBegin, System.Drawing.Color.White, Bribelio.WinForms.ThemeComponentColorType.ExpressSidePanelGradientEnd, System.Drawing.Color.White)
        Me.BackgroundExtender1.Theme = Bribelio.WinForms.PanelThemeStyle.ExpressSidePanel
        '
        'FormPanelInstruments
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
        Me.Name = "FormPanelInstruments"
        Me.ShowInTaskbar = False
        Me.boxTasks.ResumeLayout(False)
        Me.boxDetails.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
