<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FormPanelAdmin
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents BackgroundExtender1 As Bribelio.WinForms.BackgroundExtender
    Friend WithEvents TaskPanel1 As Bribelio.WinForms.TaskPanel
    Friend WithEvents lblDetails As System.Windows.Forms.Label

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.lblDetails = New System.Windows.Forms.Label()
        Me.BackgroundExtender1 = New Bribelio.WinForms.BackgroundExtender(Me.components)
        Me.TaskPanel1 = New Bribelio.WinForms.TaskPanel()
        Me.TaskPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblDetails
        '
        Me.lblDetails.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblDetails.AutoEllipsis = True
        Me.lblDetails.Location = New System.Drawing.Point(12, 47)
        Me.lblDetails.Name = "lblDetails"
        Me.lblDetails.Size = New System.Drawing.Size(187, 112)
        Me.lblDetails.TabIndex = 0
        Me.lblDetails.Text = "This is where you can configure and maintain {0}." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Only administra" &
    "tors have access rights to this area." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Plea" &
    "se select a category."
        '
        'BackgroundExtender1
        '
        Me.BackgroundExtender1.BorderColor = System.Drawing.SystemColors.InactiveCaption
        Me.BackgroundExtender1.BorderStyle = Bribelio.WinForms.PanelBorderStyle.Solid
        Me.BackgroundExtender1.ControlToExtend = Me
        Me.BackgroundExtender1.FillFormat = New Bribelio.WinForms.FillFormat(Bribelio.WinForms.FillStyle.LinearGradient, Bribelio.WinForms.ThemeComponentColorType.Undefined, System.Drawing.Color.White, System.Drawing.Drawing2D.LinearGradientMode.Vertical, Bribelio.WinForms.ThemeComponentColorType.ExpressSidePanelGradientBegin, System.Drawing.Color.White, Bribelio.WinForms.ThemeComponentColorType.ExpressSidePanelGradientEnd, System.Drawing.Color.White)
        Me.BackgroundExtender1.Theme = Bribelio.WinForms.PanelThemeStyle.ExpressSidePanel
        '
        'TaskPanel1
        '
        Me.TaskPanel1.BackColor = System.Drawing.Color.Transparent
        Me.TaskPanel1.BorderColor = System.Drawing.SystemColors.InactiveCaption
        Me.TaskPanel1.BorderStyle = Bribelio.WinForms.PanelBorderStyle.Rounded
        Me.TaskPanel1.Controls.Add(Me.lblDetails)
        Me.TaskPanel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.TaskPanel1.HeaderFill = New Bribelio.WinForms.FillFormat(Bribelio.WinForms.FillStyle.LinearGradient, Bribelio.WinForms.ThemeComponentColorType.Undefined, System.Drawing.Color.White, System.Drawing.Drawing2D.LinearGradientMode.Vertical, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelStandardHeaderGradientBegin, System.Drawing.Color.White, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelStandardHeaderGradientEnd, System.Drawing.Color.White)
        Me.TaskPanel1.HeaderFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.TaskPanel1.HeaderImage = Global.DortaTra.Client.Images.Details_32x32
        Me.TaskPanel1.HeaderText = "Details"
        Me.TaskPanel1.HeaderTextColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.TaskPanel1.HoverHeaderTextColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.TaskPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TaskPanel1.Name = "TaskPanel1"
        Me.TaskPanel1.PanelFill = New Bribelio.WinForms.FillFormat(Bribelio.WinForms.FillStyle.LinearGradient, Bribelio.WinForms.ThemeComponentColorType.Undefined, System.Drawing.Color.White, System.Drawing.Drawing2D.LinearGradientMode.Vertical, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelGradientBegin, System.Drawing.Color.White, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelGradientEnd, System.Drawing.Color.White)
        Me.TaskPanel1.Size = New System.Drawing.Size(208, 159)
        Me.TaskPanel1.TabIndex = 1
        Me.TaskPanel1.Theme = Bribelio.WinForms.TaskPanelThemeStyle.ExpressStandard
        '
        'FormPanelAdmin
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(208, 264)
        Me.ControlBox = False
        Me.Controls.Add(Me.TaskPanel1)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormPanelAdmin"
        Me.ShowInTaskbar = False
        Me.Text = "Admin Options Panel"
        Me.TaskPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
