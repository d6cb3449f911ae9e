Namespace Properties
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormPanelProperties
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

    Friend WithEvents boxDetails As Bribelio.WinForms.TaskPanel
    Friend WithEvents BackgroundExtender1 As Bribelio.WinForms.BackgroundExtender
    Friend WithEvents lblDetails As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormPanelProperties))
        Me.lblDetails = New System.Windows.Forms.Label()
        Me.boxDetails = New Bribelio.WinForms.TaskPanel()
        Me.BackgroundExtender1 = New Bribelio.WinForms.BackgroundExtender(Me.components)
        Me.boxDetails.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblDetails
        '
        resources.ApplyResources(Me.lblDetails, "lblDetails")
        Me.lblDetails.AutoEllipsis = True
        Me.lblDetails.Name = "lblDetails"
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
        Me.BackgroundExtender1.BorderStyle = Bribelio.WinForms.PanelBorderStyle.Solid
        Me.BackgroundExtender1.ControlToExtend = Me
        Me.BackgroundExtender1.FillFormat = New Bribelio.WinForms.FillFormat(Bribelio.WinForms.FillStyle.LinearGradient, Bribelio.WinForms.ThemeComponentColorType.Undefined, System.Drawing.Color.White, System.Drawing.Drawing2D.LinearGradientMode.Vertical, Bribelio.WinForms.ThemeComponentColorType.ExpressSidePanelGradientBegin, System.Drawing.Color.White, Bribelio.WinForms.ThemeComponentColorType.ExpressSidePanelGradientEnd, System.Drawing.Color.White)
        Me.BackgroundExtender1.Theme = Bribelio.WinForms.PanelThemeStyle.ExpressSidePanel
        '
        'FormPanelProperties
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ControlBox = False
        Me.Controls.Add(Me.boxDetails)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormPanelProperties"
        Me.ShowInTaskbar = False
        Me.boxDetails.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
