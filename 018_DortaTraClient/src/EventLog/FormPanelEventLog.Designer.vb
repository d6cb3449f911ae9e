Imports System.ComponentModel
Imports System.Windows.Forms

Imports Bribelio.WinForms

Namespace EventLog
Partial Class FormPanelEventLog
    Inherits Form

    <DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    <DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.lblDetails = New System.Windows.Forms.Label()
        Me.lnkPrint = New Bribelio.WinForms.ImageLinkLabel()
        Me.lnkPost = New Bribelio.WinForms.ImageLinkLabel()
        Me.lnkSaveAs = New Bribelio.WinForms.ImageLinkLabel()
        Me.lnkSetup = New Bribelio.WinForms.ImageLinkLabel()
        Me.boxTasks = New Bribelio.WinForms.TaskPanel()
        Me.lnkPrintPreview = New Bribelio.WinForms.ImageLinkLabel()
        Me.lnkDelete = New Bribelio.WinForms.ImageLinkLabel()
        Me.boxDetails = New Bribelio.WinForms.TaskPanel()
        Me.BackgroundExtender1 = New Bribelio.WinForms.BackgroundExtender(Me.components)
        Me.boxTasks.SuspendLayout()
        Me.boxDetails.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblDetails
        '
        Me.lblDetails.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblDetails.AutoEllipsis = True
        Me.lblDetails.Location = New System.Drawing.Point(12, 47)
        Me.lblDetails.Name = "lblDetails"
        Me.lblDetails.Size = New System.Drawing.Size(176, 48)
        Me.lblDetails.TabIndex = 0
        Me.lblDetails.Text = "<Details>"
        '
        'lnkPrint
        '
        Me.lnkPrint.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lnkPrint.AutoEllipsis = True
        Me.lnkPrint.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lnkPrint.Image = Global.DortaTra.Client.Images.Print_16x16
        Me.lnkPrint.Location = New System.Drawing.Point(15, 84)
        Me.lnkPrint.Margin = New System.Windows.Forms.Padding(1)
        Me.lnkPrint.Name = "lnkPrint"
        Me.lnkPrint.Size = New System.Drawing.Size(170, 16)
        Me.lnkPrint.TabIndex = 2
        Me.lnkPrint.Text = "Print Log"
        Me.lnkPrint.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lnkPost
        '
        Me.lnkPost.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lnkPost.AutoEllipsis = True
        Me.lnkPost.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lnkPost.Image = Global.DortaTra.Client.Images.Post_16x16
        Me.lnkPost.Location = New System.Drawing.Point(15, 120)
        Me.lnkPost.Margin = New System.Windows.Forms.Padding(1)
        Me.lnkPost.Name = "lnkPost"
        Me.lnkPost.Size = New System.Drawing.Size(170, 16)
        Me.lnkPost.TabIndex = 4
        Me.lnkPost.Text = "Post a Custom Message"
        Me.lnkPost.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lnkSaveAs
        '
        Me.lnkSaveAs.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lnkSaveAs.AutoEllipsis = True
        Me.lnkSaveAs.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lnkSaveAs.Image = Global.DortaTra.Client.Images.Save_16x16
        Me.lnkSaveAs.Location = New System.Drawing.Point(15, 66)
        Me.lnkSaveAs.Margin = New System.Windows.Forms.Padding(1)
        Me.lnkSaveAs.Name = "lnkSaveAs"
        Me.lnkSaveAs.Size = New System.Drawing.Size(170, 16)
        Me.lnkSaveAs.TabIndex = 1
        Me.lnkSaveAs.Text = "Save to File"
        Me.lnkSaveAs.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lnkSetup
        '
        Me.lnkSetup.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lnkSetup.AutoEllipsis = True
        Me.lnkSetup.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lnkSetup.Image = Global.DortaTra.Client.Images.Properties_16x16
        Me.lnkSetup.Location = New System.Drawing.Point(15, 48)
        Me.lnkSetup.Margin = New System.Windows.Forms.Padding(1)
        Me.lnkSetup.Name = "lnkSetup"
        Me.lnkSetup.Size = New System.Drawing.Size(170, 16)
        Me.lnkSetup.TabIndex = 0
        Me.lnkSetup.Text = "Change Log's Time Period"
        Me.lnkSetup.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'boxTasks
        '
        Me.boxTasks.BackColor = System.Drawing.Color.Transparent
        Me.boxTasks.BorderColor = System.Drawing.SystemColors.InactiveCaption
        Me.boxTasks.BorderStyle = Bribelio.WinForms.PanelBorderStyle.Rounded
        Me.boxTasks.Controls.Add(Me.lnkDelete)
        Me.boxTasks.Controls.Add(Me.lnkPrintPreview)
        Me.boxTasks.Controls.Add(Me.lnkPrint)
        Me.boxTasks.Controls.Add(Me.lnkPost)
        Me.boxTasks.Controls.Add(Me.lnkSetup)
        Me.boxTasks.Controls.Add(Me.lnkSaveAs)
        Me.boxTasks.Dock = System.Windows.Forms.DockStyle.Top
        Me.boxTasks.HeaderFill = New Bribelio.WinForms.FillFormat(Bribelio.WinForms.FillStyle.LinearGradient, Bribelio.WinForms.ThemeComponentColorType.Undefined, System.Drawing.Color.White, System.Drawing.Drawing2D.LinearGradientMode.Vertical, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelStandardHeaderGradientBegin, System.Drawing.Color.White, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelStandardHeaderGradientEnd, System.Drawing.Color.White)
        Me.boxTasks.HeaderFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.boxTasks.HeaderImage = Global.DortaTra.Client.Images.Tasks_32x32
        Me.boxTasks.HeaderText = "Tasks"
        Me.boxTasks.HeaderTextColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.boxTasks.HoverHeaderTextColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.boxTasks.Location = New System.Drawing.Point(0, 0)
        Me.boxTasks.Name = "boxTasks"
        Me.boxTasks.PanelFill = New Bribelio.WinForms.FillFormat(Bribelio.WinForms.FillStyle.LinearGradient, Bribelio.WinForms.ThemeComponentColorType.Undefined, System.Drawing.Color.White, System.Drawing.Drawing2D.LinearGradientMode.Vertical, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelGradientBegin, System.Drawing.Color.White, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelGradientEnd, System.Drawing.Color.White)
        Me.boxTasks.Size = New System.Drawing.Size(200, 181)
        Me.boxTasks.TabIndex = 0
        Me.boxTasks.Theme = Bribelio.WinForms.TaskPanelThemeStyle.ExpressStandard
        '
        'lnkPrintPreview
        '
        Me.lnkPrintPreview.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lnkPrintPreview.AutoEllipsis = True
        Me.lnkPrintPreview.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lnkPrintPreview.Image = Global.DortaTra.Client.Images.PrintPreview_16x16
        Me.lnkPrintPreview.Location = New System.Drawing.Point(15, 102)
        Me.lnkPrintPreview.Margin = New System.Windows.Forms.Padding(1)
        Me.lnkPrintPreview.Name = "lnkPrintPreview"
        Me.lnkPrintPreview.Size = New System.Drawing.Size(170, 16)
        Me.lnkPrintPreview.TabIndex = 3
        Me.lnkPrintPreview.Text = "Print Preview"
        Me.lnkPrintPreview.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lnkDelete
        '
        Me.lnkDelete.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lnkDelete.AutoEllipsis = True
        Me.lnkDelete.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lnkDelete.Image = Global.DortaTra.Client.Images.Delete_16x16
        Me.lnkDelete.Location = New System.Drawing.Point(15, 138)
        Me.lnkDelete.Margin = New System.Windows.Forms.Padding(1)
        Me.lnkDelete.Name = "lnkDelete"
        Me.lnkDelete.Size = New System.Drawing.Size(170, 16)
        Me.lnkDelete.TabIndex = 5
        Me.lnkDelete.Text = "Delete Log Entries"
        Me.lnkDelete.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'boxDetails
        '
        Me.boxDetails.BackColor = System.Drawing.Color.Transparent
        Me.boxDetails.BorderColor = System.Drawing.SystemColors.InactiveCaption
        Me.boxDetails.BorderStyle = Bribelio.WinForms.PanelBorderStyle.Rounded
        Me.boxDetails.Controls.Add(Me.lblDetails)
        Me.boxDetails.Dock = System.Windows.Forms.DockStyle.Top
        Me.boxDetails.HeaderFill = New Bribelio.WinForms.FillFormat(Bribelio.WinForms.FillStyle.LinearGradient, Bribelio.WinForms.ThemeComponentColorType.Undefined, System.Drawing.Color.White, System.Drawing.Drawing2D.LinearGradientMode.Vertical, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelSpecialHeaderGradientBegin, System.Drawing.Color.White, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelSpecialHeaderGradientEnd, System.Drawing.Color.White)
        Me.boxDetails.HeaderFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.boxDetails.HeaderImage = Global.DortaTra.Client.Images.Details_32x32
        Me.boxDetails.HeaderText = "Details"
        Me.boxDetails.HeaderTextColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.boxDetails.HoverHeaderTextColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.boxDetails.Location = New System.Drawing.Point(0, 181)
        Me.boxDetails.Name = "boxDetails"
        Me.boxDetails.PanelFill = New Bribelio.WinForms.FillFormat(Bribelio.WinForms.FillStyle.LinearGradient, Bribelio.WinForms.ThemeComponentColorType.Undefined, System.Drawing.Color.White, System.Drawing.Drawing2D.LinearGradientMode.Vertical, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelGradientBegin, System.Drawing.Color.White, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelGradientEnd, System.Drawing.Color.White)
        Me.boxDetails.Size = New System.Drawing.Size(200, 99)
        Me.boxDetails.TabIndex = 1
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
        'FormPanelEventLog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(200, 285)
        Me.ControlBox = False
        Me.Controls.Add(Me.boxDetails)
        Me.Controls.Add(Me.boxTasks)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormPanelEventLog"
        Me.ShowInTaskbar = False
        Me.Text = "Event Log Panel"
        Me.boxTasks.ResumeLayout(False)
        Me.boxDetails.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents lnkSetup As ImageLinkLabel
    Friend WithEvents lnkSaveAs As ImageLinkLabel
    Friend WithEvents lnkPost As ImageLinkLabel
    Friend WithEvents lblDetails As Label
    Friend WithEvents boxTasks As TaskPanel
    Friend WithEvents boxDetails As TaskPanel
    Friend WithEvents BackgroundExtender1 As BackgroundExtender
    Friend WithEvents lnkPrintPreview As ImageLinkLabel
    Friend WithEvents lnkPrint As ImageLinkLabel
    Friend WithEvents lnkDelete As ImageLinkLabel

End Class
End Namespace
