Imports Bribelio.WinForms


Namespace Graphs
Partial Class FormPanelGraph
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

    Friend WithEvents lnkNew As ImageLinkLabel
    Friend WithEvents lnkSetup As Bribelio.WinForms.ImageLinkLabel
    Friend WithEvents lnkDelete As Bribelio.WinForms.ImageLinkLabel
    Friend WithEvents lnkSaveAs As Bribelio.WinForms.ImageLinkLabel
    Friend WithEvents lnkPrint As Bribelio.WinForms.ImageLinkLabel
    Friend WithEvents lblDetailsName As System.Windows.Forms.Label
    Friend WithEvents lblDetailsAccess As System.Windows.Forms.Label
    Friend WithEvents lblDetailsOwner As System.Windows.Forms.Label
    Friend WithEvents boxTasks As Bribelio.WinForms.TaskPanel
    Friend WithEvents boxDetails As Bribelio.WinForms.TaskPanel
    Friend WithEvents BackgroundExtender1 As Bribelio.WinForms.BackgroundExtender
    Friend WithEvents lnkPrintPreview As Bribelio.WinForms.ImageLinkLabel
    Friend WithEvents lblDetailsDuration As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()

        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormPanelGraph))
        Me.lblDetailsDuration = New System.Windows.Forms.Label()
        Me.lblDetailsOwner = New System.Windows.Forms.Label()
        Me.lblDetailsAccess = New System.Windows.Forms.Label()
        Me.lblDetailsName = New System.Windows.Forms.Label()
        Me.lnkPrint = New Bribelio.WinForms.ImageLinkLabel()
        Me.lnkSaveAs = New Bribelio.WinForms.ImageLinkLabel()
        Me.lnkDelete = New Bribelio.WinForms.ImageLinkLabel()
        Me.lnkSetup = New Bribelio.WinForms.ImageLinkLabel()
        Me.lnkNew = New Bribelio.WinForms.ImageLinkLabel()
        Me.boxTasks = New Bribelio.WinForms.TaskPanel()
        Me.boxDetails = New Bribelio.WinForms.TaskPanel()
        Me.BackgroundExtender1 = New Bribelio.WinForms.BackgroundExtender(Me.components)
        Me.lnkPrintPreview = New Bribelio.WinForms.ImageLinkLabel()
        Me.boxTasks.SuspendLayout()
        Me.boxDetails.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblDetailsDuration
        '
        resources.ApplyResources(Me.lblDetailsDuration, "lblDetailsDuration")
        Me.lblDetailsDuration.AutoEllipsis = True
        Me.lblDetailsDuration.Name = "lblDetailsDuration"
        '
        'lblDetailsOwner
        '
        resources.ApplyResources(Me.lblDetailsOwner, "lblDetailsOwner")
        Me.lblDetailsOwner.AutoEllipsis = True
        Me.lblDetailsOwner.Name = "lblDetailsOwner"
        '
        'lblDetailsAccess
        '
        resources.ApplyResources(Me.lblDetailsAccess, "lblDetailsAccess")
        Me.lblDetailsAccess.AutoEllipsis = True
        Me.lblDetailsAccess.Name = "lblDetailsAccess"
        '
        'lblDetailsName
        '
        resources.ApplyResources(Me.lblDetailsName, "lblDetailsName")
        Me.lblDetailsName.AutoEllipsis = True
        Me.lblDetailsName.Name = "lblDetailsName"
        '
        'lnkPrint
        '
        resources.ApplyResources(Me.lnkPrint, "lnkPrint")
        Me.lnkPrint.AutoEllipsis = True
        Me.lnkPrint.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lnkPrint.Image = Global.DortaTra.Client.Images.Print_16x16
        Me.lnkPrint.Name = "lnkPrint"
        '
        'lnkSaveAs
        '
        resources.ApplyResources(Me.lnkSaveAs, "lnkSaveAs")
        Me.lnkSaveAs.AutoEllipsis = True
        Me.lnkSaveAs.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lnkSaveAs.Image = Global.DortaTra.Client.Images.Save_16x16
        Me.lnkSaveAs.Name = "lnkSaveAs"
        '
        'lnkDelete
        '
        resources.ApplyResources(Me.lnkDelete, "lnkDelete")
        Me.lnkDelete.AutoEllipsis = True
        Me.lnkDelete.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lnkDelete.Image = Global.DortaTra.Client.Images.Delete_16x16
        Me.lnkDelete.Name = "lnkDelete"
        '
        'lnkSetup
        '
        resources.ApplyResources(Me.lnkSetup, "lnkSetup")
        Me.lnkSetup.AutoEllipsis = True
        Me.lnkSetup.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lnkSetup.Image = Global.DortaTra.Client.Images.Properties_16x16
        Me.lnkSetup.Name = "lnkSetup"
        '
        'lnkNew
        '
        resources.ApplyResources(Me.lnkNew, "lnkNew")
        Me.lnkNew.AutoEllipsis = True
        Me.lnkNew.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lnkNew.Image = Global.DortaTra.Client.Images.ViewGraph_16x16
        Me.lnkNew.Name = "lnkNew"
        '
        'boxTasks
        '
        Me.boxTasks.BackColor = System.Drawing.Color.Transparent
        Me.boxTasks.BorderColor = System.Drawing.SystemColors.InactiveCaption
        Me.boxTasks.BorderStyle = Bribelio.WinForms.PanelBorderStyle.Etched
        Me.boxTasks.Controls.Add(Me.lnkPrintPreview)
        Me.boxTasks.Controls.Add(Me.lnkPrint)
        Me.boxTasks.Controls.Add(Me.lnkNew)
        Me.boxTasks.Controls.Add(Me.lnkSaveAs)
        Me.boxTasks.Controls.Add(Me.lnkSetup)
        Me.boxTasks.Controls.Add(Me.lnkDelete)
        resources.ApplyResources(Me.boxTasks, "boxTasks")
        Me.boxTasks.HeaderFill = New Bribelio.WinForms.FillFormat(Bribelio.WinForms.FillStyle.LinearGradient, Bribelio.WinForms.ThemeComponentColorType.Undefined, System.Drawing.Color.White, System.Drawing.Drawing2D.LinearGradientMode.Vertical, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelStandardHeaderGradientBegin, System.Drawing.Color.White, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelStandardHeaderGradientEnd, System.Drawing.Color.White)
        Me.boxTasks.HeaderImage = Global.DortaTra.Client.Images.Tasks_32x32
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
        Me.boxDetails.BorderStyle = Bribelio.WinForms.PanelBorderStyle.Etched
        Me.boxDetails.Controls.Add(Me.lblDetailsDuration)
        Me.boxDetails.Controls.Add(Me.lblDetailsOwner)
        Me.boxDetails.Controls.Add(Me.lblDetailsAccess)
        Me.boxDetails.Controls.Add(Me.lblDetailsName)
        resources.ApplyResources(Me.boxDetails, "boxDetails")
        Me.boxDetails.HeaderFill = New Bribelio.WinForms.FillFormat(Bribelio.WinForms.FillStyle.LinearGradient, Bribelio.WinForms.ThemeComponentColorType.Undefined, System.Drawing.Color.White, System.Drawing.Drawing2D.LinearGradientMode.Vertical, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelSpecialHeaderGradientBegin, System.Drawing.Color.White, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelSpecialHeaderGradientEnd, System.Drawing.Color.White)
        Me.boxDetails.HeaderImage = Global.DortaTra.Client.Images.Details_32x32
        Me.boxDetails.HeaderTextColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.boxDetails.HoverHeaderTextColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.boxDetails.Name = "boxDetails"
        Me.boxDetails.PanelFill = New Bribelio.WinForms.FillFormat(Bribelio.WinForms.FillStyle.LinearGradient, Bribelio.WinForms.ThemeComponentColorType.Undefined, System.Drawing.Color.White, System.Drawing.Drawing2D.LinearGradientMode.Vertical, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelGradientBegin, System.Drawing.Color.White, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelGradientEnd, System.Drawing.Color.White)
        Me.boxDetails.Theme = Bribelio.WinForms.TaskPanelThemeStyle.ExpressSpecial
        '
        'BackgroundExtender1
        '
        Me.BackgroundExtender1.BorderColor = System.Drawing.SystemColors.InactiveCaption
        Me.BackgroundExtender1.BorderStyle = Bribelio.WinForms.PanelBorderStyle.Etched
        Me.BackgroundExtender1.ControlToExtend = Me
        Me.BackgroundExtender1.FillFormat = New Bribelio.WinForms.FillFormat(Bribelio.WinForms.FillStyle.LinearGradient, Bribelio.WinForms.ThemeComponentColorType.Undefined, System.Drawing.Color.White, System.Drawing.Drawing2D.LinearGradientMode.Vertical, Bribelio.WinForms.ThemeComponentColorType.ExpressSidePanelGradientBegin, System.Drawing.Color.White, Bribelio.WinForms.ThemeComponentColorType.ExpressSidePanelGradientEnd, System.Drawing.Color.White)
        Me.BackgroundExtender1.Theme = Bribelio.WinForms.PanelThemeStyle.ExpressSidePanel
        '
        'lnkPrintPreview
        '
        resources.ApplyResources(Me.lnkPrintPreview, "lnkPrintPreview")
        Me.lnkPrintPreview.AutoEllipsis = True
        Me.lnkPrintPreview.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lnkPrintPreview.Image = Global.DortaTra.Client.Images.PrintPreview_16x16
        Me.lnkPrintPreview.Name = "lnkPrintPreview"
        '
        'FormPanelGraph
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
        Me.Name = "FormPanelGraph"
        Me.ShowInTaskbar = False
        Me.boxTasks.ResumeLayout(False)
        Me.boxDetails.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
