Imports Bribelio.WinForms

Namespace Security
Partial Class FormPanelUsers
    Inherits System.Windows.Forms.Form


    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents lblLoginsEnabled As System.Windows.Forms.Label
    Friend WithEvents lblLoginInfo As System.Windows.Forms.Label
    Friend WithEvents btnSetupLogins As System.Windows.Forms.Button
    Friend WithEvents lnkAdd As Bribelio.WinForms.ImageLinkLabel
    Friend WithEvents lnkSetup As Bribelio.WinForms.ImageLinkLabel
    Friend WithEvents boxTasks As Bribelio.WinForms.TaskPanel
    Friend WithEvents boxLogins As Bribelio.WinForms.TaskPanel
    Friend WithEvents BackgroundExtender1 As Bribelio.WinForms.BackgroundExtender
    Friend WithEvents boxDetails As Bribelio.WinForms.TaskPanel
    Friend WithEvents lblDetails As System.Windows.Forms.Label
    Friend WithEvents TaskPanel1 As Bribelio.WinForms.TaskPanel
    Friend WithEvents lnkEmailSetup As Bribelio.WinForms.ImageLinkLabel
    Friend WithEvents lnkSmsSetup As Bribelio.WinForms.ImageLinkLabel
    Friend WithEvents lnkDelete As Bribelio.WinForms.ImageLinkLabel

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormPanelUsers))
        Me.BackgroundExtender1 = New Bribelio.WinForms.BackgroundExtender(Me.components)
        Me.boxLogins = New Bribelio.WinForms.TaskPanel()
        Me.btnSetupLogins = New System.Windows.Forms.Button()
        Me.lblLoginsEnabled = New System.Windows.Forms.Label()
        Me.lblLoginInfo = New System.Windows.Forms.Label()
        Me.boxTasks = New Bribelio.WinForms.TaskPanel()
        Me.lnkDelete = New Bribelio.WinForms.ImageLinkLabel()
        Me.lnkAdd = New Bribelio.WinForms.ImageLinkLabel()
        Me.lnkSetup = New Bribelio.WinForms.ImageLinkLabel()
        Me.TaskPanel1 = New Bribelio.WinForms.TaskPanel()
        Me.lnkEmailSetup = New Bribelio.WinForms.ImageLinkLabel()
        Me.lnkSmsSetup = New Bribelio.WinForms.ImageLinkLabel()
        Me.boxDetails = New Bribelio.WinForms.TaskPanel()
        Me.lblDetails = New System.Windows.Forms.Label()
        Me.boxLogins.SuspendLayout()
        Me.boxTasks.SuspendLayout()
        Me.TaskPanel1.SuspendLayout()
        Me.boxDetails.SuspendLayout()
        Me.SuspendLayout()
        '
        'BackgroundExtender1
        '
        Me.BackgroundExtender1.BorderColor = System.Drawing.SystemColors.InactiveCaption
        Me.BackgroundExtender1.BorderStyle = Bribelio.WinForms.PanelBorderStyle.None
        Me.BackgroundExtender1.ControlToExtend = Me
        Me.BackgroundExtender1.FillFormat = New Bribelio.WinForms.FillFormat(Bribelio.WinForms.FillStyle.LinearGradient, Bribelio.WinForms.ThemeComponentColorType.Undefined, System.Drawing.Color.White, System.Drawing.Drawing2D.LinearGradientMode.Vertical, Bribelio.WinForms.ThemeComponentColorType.ExpressSidePanelGradientBegin, System.Drawing.Color.White, Bribelio.WinForms.ThemeComponentColorType.ExpressSidePanelGradientEnd, System.Drawing.Color.White)
        Me.BackgroundExtender1.Theme = Bribelio.WinForms.PanelThemeStyle.ExpressSidePanel
        '
        'boxLogins
        '
        Me.boxLogins.BackColor = System.Drawing.Color.Transparent
        Me.boxLogins.BorderColor = System.Drawing.SystemColors.InactiveCaption
        Me.boxLogins.BorderStyle = Bribelio.WinForms.PanelBorderStyle.Solid
        Me.boxLogins.Controls.Add(Me.btnSetupLogins)
        Me.boxLogins.Controls.Add(Me.lblLoginsEnabled)
        Me.boxLogins.Controls.Add(Me.lblLoginInfo)
        resources.ApplyResources(Me.boxLogins, "boxLogins")
        Me.boxLogins.HeaderFill = New Bribelio.WinForms.FillFormat(Bribelio.WinForms.FillStyle.LinearGradient, Bribelio.WinForms.ThemeComponentColorType.Undefined, System.Drawing.Color.White, System.Drawing.Drawing2D.LinearGradientMode.Vertical, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelStandardHeaderGradientBegin, System.Drawing.Color.White, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelStandardHeaderGradientEnd, System.Drawing.Color.White)
        Me.boxLogins.HeaderImage = Global.DortaTra.Client.Images.Logon_32x32
        Me.boxLogins.HeaderTextColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.boxLogins.HoverHeaderTextColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.boxLogins.Name = "boxLogins"
        Me.boxLogins.PanelFill = New Bribelio.WinForms.FillFormat(Bribelio.WinForms.FillStyle.LinearGradient, Bribelio.WinForms.ThemeComponentColorType.Undefined, System.Drawing.Color.White, System.Drawing.Drawing2D.LinearGradientMode.Vertical, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelGradientBegin, System.Drawing.Color.White, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelGradientEnd, System.Drawing.Color.White)
        Me.boxLogins.Theme = Bribelio.WinForms.TaskPanelThemeStyle.ExpressStandard
        '
        'btnSetupLogins
        '
        resources.ApplyResources(Me.btnSetupLogins, "btnSetupLogins")
        Me.btnSetupLogins.Name = "btnSetupLogins"
        '
        'lblLoginsEnabled
        '
        resources.ApplyResources(Me.lblLoginsEnabled, "lblLoginsEnabled")
        Me.lblLoginsEnabled.AutoEllipsis = True
        Me.lblLoginsEnabled.Name = "lblLoginsEnabled"
        '
        'lblLoginInfo
        '
        resources.ApplyResources(Me.lblLoginInfo, "lblLoginInfo")
        Me.lblLoginInfo.AutoEllipsis = True
        Me.lblLoginInfo.Name = "lblLoginInfo"
        '
        'boxTasks
        '
        Me.boxTasks.BackColor = System.Drawing.Color.Transparent
        Me.boxTasks.BorderColor = System.Drawing.SystemColors.InactiveCaption
        Me.boxTasks.BorderStyle = Bribelio.WinForms.PanelBorderStyle.Solid
        Me.boxTasks.Controls.Add(Me.lnkDelete)
        Me.boxTasks.Controls.Add(Me.lnkAdd)
        Me.boxTasks.Controls.Add(Me.lnkSetup)
        resources.ApplyResources(Me.boxTasks, "boxTasks")
        Me.boxTasks.HeaderFill = New Bribelio.WinForms.FillFormat(Bribelio.WinForms.FillStyle.LinearGradient, Bribelio.WinForms.ThemeComponentColorType.Undefined, System.Drawing.Color.White, System.Drawing.Drawing2D.LinearGradientMode.Vertical, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelStandardHeaderGradientBegin, System.Drawing.Color.White, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelStandardHeaderGradientEnd, System.Drawing.Color.White)
        Me.boxTasks.HeaderImage = Global.DortaTra.Client.Images.Tasks_32x32
        Me.boxTasks.HeaderTextColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.boxTasks.HoverHeaderTextColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.boxTasks.Name = "boxTasks"
        Me.boxTasks.PanelFill = New Bribelio.WinForms.FillFormat(Bribelio.WinForms.FillStyle.LinearGradient, Bribelio.WinForms.ThemeComponentColorType.Undefined, System.Drawing.Color.White, System.Drawing.Drawing2D.LinearGradientMode.Vertical, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelGradientBegin, System.Drawing.Color.White, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelGradientEnd, System.Drawing.Color.White)
        Me.boxTasks.Theme = Bribelio.WinForms.TaskPanelThemeStyle.ExpressStandard
        '
        'lnkDelete
        '
        resources.ApplyResources(Me.lnkDelete, "lnkDelete")
        Me.lnkDelete.AutoEllipsis = True
        Me.lnkDelete.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lnkDelete.Image = Global.DortaTra.Client.Images.Delete_16x16
        Me.lnkDelete.Name = "lnkDelete"
        '
        'lnkAdd
        '
        resources.ApplyResources(Me.lnkAdd, "lnkAdd")
        Me.lnkAdd.AutoEllipsis = True
        Me.lnkAdd.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lnkAdd.Image = Global.DortaTra.Client.Images.User_16x16
        Me.lnkAdd.Name = "lnkAdd"
        '
        'lnkSetup
        '
        resources.ApplyResources(Me.lnkSetup, "lnkSetup")
        Me.lnkSetup.AutoEllipsis = True
        Me.lnkSetup.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lnkSetup.Image = Global.DortaTra.Client.Images.Properties_16x16
        Me.lnkSetup.Name = "lnkSetup"
        '
        'TaskPanel1
        '
        Me.TaskPanel1.BackColor = System.Drawing.Color.Transparent
        Me.TaskPanel1.BorderColor = System.Drawing.SystemColors.InactiveCaption
        Me.TaskPanel1.BorderStyle = Bribelio.WinForms.PanelBorderStyle.Solid
        Me.TaskPanel1.Controls.Add(Me.lnkEmailSetup)
        Me.TaskPanel1.Controls.Add(Me.lnkSmsSetup)
        resources.ApplyResources(Me.TaskPanel1, "TaskPanel1")
        Me.TaskPanel1.HeaderFill = New Bribelio.WinForms.FillFormat(Bribelio.WinForms.FillStyle.LinearGradient, Bribelio.WinForms.ThemeComponentColorType.Undefined, System.Drawing.Color.White, System.Drawing.Drawing2D.LinearGradientMode.Vertical, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelStandardHeaderGradientBegin, System.Drawing.Color.White, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelStandardHeaderGradientEnd, System.Drawing.Color.White)
        Me.TaskPanel1.HeaderImage = Global.DortaTra.Client.Images.ViewProperties_32x32
        Me.TaskPanel1.HeaderTextColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.TaskPanel1.HoverHeaderTextColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.TaskPanel1.Name = "TaskPanel1"
        Me.TaskPanel1.PanelFill = New Bribelio.WinForms.FillFormat(Bribelio.WinForms.FillStyle.LinearGradient, Bribelio.WinForms.ThemeComponentColorType.Undefined, System.Drawing.Color.White, System.Drawing.Drawing2D.LinearGradientMode.Vertical, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelGradientBegin, System.Drawing.Color.White, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelGradientEnd, System.Drawing.Color.White)
        Me.TaskPanel1.Theme = Bribelio.WinForms.TaskPanelThemeStyle.ExpressStandard
        '
        'lnkEmailSetup
        '
        resources.ApplyResources(Me.lnkEmailSetup, "lnkEmailSetup")
        Me.lnkEmailSetup.AutoEllipsis = True
        Me.lnkEmailSetup.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lnkEmailSetup.Image = Global.DortaTra.Client.Images.Website_16x16
        Me.lnkEmailSetup.Name = "lnkEmailSetup"
        '
        'lnkSmsSetup
        '
        resources.ApplyResources(Me.lnkSmsSetup, "lnkSmsSetup")
        Me.lnkSmsSetup.AutoEllipsis = True
        Me.lnkSmsSetup.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lnkSmsSetup.Image = Global.DortaTra.Client.Images.Portrait_16x16
        Me.lnkSmsSetup.Name = "lnkSmsSetup"
        '
        'boxDetails
        '
        Me.boxDetails.BackColor = System.Drawing.Color.Transparent
        Me.boxDetails.BorderColor = System.Drawing.SystemColors.InactiveCaption
        Me.boxDetails.BorderStyle = Bribelio.WinForms.PanelBorderStyle.Solid
        Me.boxDetails.Controls.Add(Me.lblDetails)
        resources.ApplyResources(Me.boxDetails, "boxDetails")
        Me.boxDetails.HeaderFill = New Bribelio.WinForms.FillFormat(Bribelio.WinForms.FillStyle.LinearGradient, Bribelio.WinForms.ThemeComponentColorType.Undefined, System.Drawing.Color.White, System.Drawing.Drawing2D.LinearGradientMode.Vertical, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelSpecialHeaderGradientBegin, System.Drawing.Color.White, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelSpecialHeaderGradientEnd, System.Drawing.Color.White)
        Me.boxDetails.HeaderImage = Global.DortaTra.Client.Images.Details_32x32
        Me.boxDetails.HeaderTextColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.boxDetails.HoverHeaderTextColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.boxDetails.Name = "boxDetails"
        Me.boxDetails.PanelFill = New Bribelio.WinForms.FillFormat(Bribelio.WinForms.FillStyle.LinearGradient, Bribelio.WinForms.ThemeComponentColorType.Undefined, System.Drawing.Color.White, System.Drawing.Drawing2D.LinearGradientMode.Vertical, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelGradientBegin, System.Drawing.Color.White, Bribelio.WinForms.ThemeComponentColorType.ExpressTaskPanelGradientEnd, System.Drawing.Color.White)
        Me.boxDetails.Theme = Bribelio.WinForms.TaskPanelThemeStyle.ExpressSpecial
        '
        'lblDetails
        '
        resources.ApplyResources(Me.lblDetails, "lblDetails")
        Me.lblDetails.AutoEllipsis = True
        Me.lblDetails.Name = "lblDetails"
        '
        'FormPanelUsers
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ControlBox = False
        Me.Controls.Add(Me.boxDetails)
        Me.Controls.Add(Me.TaskPanel1)
        Me.Controls.Add(Me.boxLogins)
        Me.Controls.Add(Me.boxTasks)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormPanelUsers"
        Me.ShowInTaskbar = False
        Me.boxLogins.ResumeLayout(False)
        Me.boxTasks.ResumeLayout(False)
        Me.TaskPanel1.ResumeLayout(False)
        Me.boxDetails.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
