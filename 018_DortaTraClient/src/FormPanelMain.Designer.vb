<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormPanelMain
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

    Friend WithEvents lblWelcome As System.Windows.Forms.Label
    Friend WithEvents lnkManual As Bribelio.WinForms.ImageLinkLabel
    Friend WithEvents lnkWebsiteLorledor As Bribelio.WinForms.ImageLinkLabel
    Friend WithEvents boxTasks As Bribelio.WinForms.TaskPanel
    Friend WithEvents boxWelcome As Bribelio.WinForms.TaskPanel
    Friend WithEvents BackgroundExtender1 As Bribelio.WinForms.BackgroundExtender
    Friend WithEvents ApexPanel As Bribelio.WinForms.TaskPanel
    Friend WithEvents LnkConfigManager As Bribelio.WinForms.ImageLinkLabel
    Friend WithEvents ImageLinkLabel3 As Bribelio.WinForms.ImageLinkLabel
    Friend WithEvents LnkApexAuditTrail As Bribelio.WinForms.ImageLinkLabel
    Friend WithEvents lnkApexDataDownload As Bribelio.WinForms.ImageLinkLabel
    Friend WithEvents lnkAbout As Bribelio.WinForms.ImageLinkLabel

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormPanelMain))
        Me.lblWelcome = New System.Windows.Forms.Label()
        Me.lnkAbout = New Bribelio.WinForms.ImageLinkLabel()
        Me.lnkWebsiteLorledor = New Bribelio.WinForms.ImageLinkLabel()
        Me.lnkManual = New Bribelio.WinForms.ImageLinkLabel()
        Me.boxTasks = New Bribelio.WinForms.TaskPanel()
        Me.boxWelcome = New Bribelio.WinForms.TaskPanel()
        Me.BackgroundExtender1 = New Bribelio.WinForms.BackgroundExtender(Me.components)
        Me.ApexPanel = New Bribelio.WinForms.TaskPanel()
        Me.LnkConfigManager = New Bribelio.WinForms.ImageLinkLabel()
        Me.ImageLinkLabel3 = New Bribelio.WinForms.ImageLinkLabel()
        Me.LnkApexAuditTrail = New Bribelio.WinForms.ImageLinkLabel()
        Me.lnkApexDataDownload = New Bribelio.WinForms.ImageLinkLabel()
        Me.boxTasks.SuspendLayout()
        Me.boxWelcome.SuspendLayout()
        Me.ApexPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblWelcome
        '
        Me.lblWelcome.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblWelcome.AutoEllipsis = True
        Me.lblWelcome.Location = New System.Drawing.Point(12, 47)
        Me.lblWelcome.Name = "lblWelcome"
        Me.lblWelcome.Size = New System.Drawing.Size(176, 76)
        Me.lblWelcome.TabIndex = 0
        Me.lblWelcome.Text = "Welcome to {0}!" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Click on the displayed links to navigate in this applic" &
    "ation."
        '
        'lnkAbout
        '
        Me.lnkAbout.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lnkAbout.AutoEllipsis = True
        Me.lnkAbout.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lnkAbout.Image = Images.About_16x16
        Me.lnkAbout.Location = New System.Drawing.Point(15, 84)
        Me.lnkAbout.Margin = New System.Windows.Forms.Padding(1)
        Me.lnkAbout.Name = "lnkAbout"
        Me.lnkAbout.Size = New System.Drawing.Size(169, 16)
        Me.lnkAbout.TabIndex = 5
        Me.lnkAbout.Text = "About this Software"
        Me.lnkAbout.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lnkWebsiteLorledor
        '
        Me.lnkWebsiteLorledor.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lnkWebsiteLorledor.AutoEllipsis = True
        Me.lnkWebsiteLorledor.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lnkWebsiteLorledor.Image = Images.Website_16x16
        Me.lnkWebsiteLorledor.Location = New System.Drawing.Point(15, 66)
        Me.lnkWebsiteLorledor.Margin = New System.Windows.Forms.Padding(1)
        Me.lnkWebsiteLorledor.Name = "lnkWebsiteLorledor"
        Me.lnkWebsiteLorledor.Size = New System.Drawing.Size(169, 16)
        Me.lnkWebsiteLorledor.TabIndex = 4
        Me.lnkWebsiteLorledor.Text = "Go to Contoso Website"
        Me.lnkWebsiteLorledor.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lnkManual
        '
        Me.lnkManual.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lnkManual.AutoEllipsis = True
        Me.lnkManual.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lnkManual.Image = Images.Help_16x16
        Me.lnkManual.Location = New System.Drawing.Point(15, 48)
        Me.lnkManual.Margin = New System.Windows.Forms.Padding(1)
        Me.lnkManual.Name = "lnkManual"
        Me.lnkManual.Size = New System.Drawing.Size(169, 16)
        Me.lnkManual.TabIndex = 3
        Me.lnkManual.Text = "Open Software Manual"
        Me.lnkManual.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'boxTasks
        '
        Me.boxTasks.BackColor = System.Drawing.Color.Transparent
        Me.boxTasks.BorderColor = System.Drawing.SystemColors.InactiveCaption
        Me.boxTasks.BorderStyle = Bribelio.WinForms.PanelBorderStyle.Solid
        Me.boxTasks.Controls.Add(Me.lnkAbout)
        Me.boxTasks.Controls.Add(Me.lnkManual)
        Me.boxTasks.Controls.Add(Me.lnkWebsiteLorledor)
        Me.boxTasks.Dock = System.Windows.Forms.DockStyle.Top
        Me.boxTasks.HeaderFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.boxTasks.HeaderImage = Images.Tasks_32x32
        Me.boxTasks.HeaderText = "Tasks"
        Me.boxTasks.HeaderTextColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.boxTasks.HoverHeaderTextColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.boxTasks.Location = New System.Drawing.Point(0, 0)
        Me.boxTasks.Name = "boxTasks"
        Me.boxTasks.Size = New System.Drawing.Size(200, 108)
        Me.boxTasks.TabIndex = 2
        Me.boxTasks.Theme = Bribelio.WinForms.TaskPanelThemeStyle.ExpressStandard
        '
        'boxWelcome
        '
        Me.boxWelcome.BackColor = System.Drawing.Color.Transparent
        Me.boxWelcome.BorderColor = System.Drawing.SystemColors.InactiveCaption
        Me.boxWelcome.BorderStyle = Bribelio.WinForms.PanelBorderStyle.Solid
        Me.boxWelcome.Controls.Add(Me.lblWelcome)
        Me.boxWelcome.Dock = System.Windows.Forms.DockStyle.Top
        Me.boxWelcome.HeaderFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.boxWelcome.HeaderImage = Images.Favorite_32x32
        Me.boxWelcome.HeaderText = "Welcome"
        Me.boxWelcome.HeaderTextColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.boxWelcome.HoverHeaderTextColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.boxWelcome.Location = New System.Drawing.Point(0, 108)
        Me.boxWelcome.Name = "boxWelcome"
        Me.boxWelcome.Size = New System.Drawing.Size(200, 123)
        Me.boxWelcome.TabIndex = 3
        Me.boxWelcome.Theme = Bribelio.WinForms.TaskPanelThemeStyle.ExpressStandard
        '
        'BackgroundExtender1
        '
        Me.BackgroundExtender1.BorderColor = System.Drawing.SystemColors.InactiveCaption
        Me.BackgroundExtender1.BorderStyle = Bribelio.WinForms.PanelBorderStyle.Solid
        Me.BackgroundExtender1.ControlToExtend = Me
        Me.BackgroundExtender1.Theme = Bribelio.WinForms.PanelThemeStyle.ExpressSidePanel
        '
        'ApexPanel
        '
        Me.ApexPanel.BackColor = System.Drawing.Color.Transparent
        Me.ApexPanel.BorderColor = System.Drawing.SystemColors.InactiveCaption
        Me.ApexPanel.BorderStyle = Bribelio.WinForms.PanelBorderStyle.Solid
        Me.ApexPanel.Controls.Add(Me.LnkConfigManager)
        Me.ApexPanel.Controls.Add(Me.ImageLinkLabel3)
        Me.ApexPanel.Controls.Add(Me.LnkApexAuditTrail)
        Me.ApexPanel.Controls.Add(Me.lnkApexDataDownload)
        Me.ApexPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.ApexPanel.HeaderFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.ApexPanel.HeaderImage = CType(resources.GetObject("ApexPanel.HeaderImage"), System.Drawing.Image)
        Me.ApexPanel.HeaderText = "ApexZ Quick Links"
        Me.ApexPanel.HeaderTextColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.ApexPanel.HoverHeaderTextColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.ApexPanel.Location = New System.Drawing.Point(0, 231)
        Me.ApexPanel.Name = "ApexPanel"
        Me.ApexPanel.Size = New System.Drawing.Size(200, 123)
        Me.ApexPanel.TabIndex = 4
        Me.ApexPanel.Theme = Bribelio.WinForms.TaskPanelThemeStyle.ExpressStandard
        '
        'LnkConfigManager
        '
        Me.LnkConfigManager.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LnkConfigManager.AutoEllipsis = True
        Me.LnkConfigManager.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LnkConfigManager.Image = Images.ViewProperties_16x16
        Me.LnkConfigManager.Location = New System.Drawing.Point(15, 102)
        Me.LnkConfigManager.Margin = New System.Windows.Forms.Padding(1)
        Me.LnkConfigManager.Name = "LnkConfigManager"
        Me.LnkConfigManager.Size = New System.Drawing.Size(169, 16)
        Me.LnkConfigManager.TabIndex = 7
        Me.LnkConfigManager.Text = "Configuration Manager"
        Me.LnkConfigManager.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'ImageLinkLabel3
        '
        Me.ImageLinkLabel3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ImageLinkLabel3.AutoEllipsis = True
        Me.ImageLinkLabel3.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ImageLinkLabel3.Image = Images.ViewUpload_16x16
        Me.ImageLinkLabel3.Location = New System.Drawing.Point(15, 84)
        Me.ImageLinkLabel3.Margin = New System.Windows.Forms.Padding(1)
        Me.ImageLinkLabel3.Name = "ImageLinkLabel3"
        Me.ImageLinkLabel3.Size = New System.Drawing.Size(169, 16)
        Me.ImageLinkLabel3.TabIndex = 6
        Me.ImageLinkLabel3.Text = "Import LSDx File"
        Me.ImageLinkLabel3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LnkApexAuditTrail
        '
        Me.LnkApexAuditTrail.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LnkApexAuditTrail.AutoEllipsis = True
        Me.LnkApexAuditTrail.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LnkApexAuditTrail.Image = Images.ViewEventLog_16x16
        Me.LnkApexAuditTrail.Location = New System.Drawing.Point(16, 66)
        Me.LnkApexAuditTrail.Margin = New System.Windows.Forms.Padding(1)
        Me.LnkApexAuditTrail.Name = "LnkApexAuditTrail"
        Me.LnkApexAuditTrail.Size = New System.Drawing.Size(169, 16)
        Me.LnkApexAuditTrail.TabIndex = 5
        Me.LnkApexAuditTrail.Text = "Download Audit Trail"
        Me.LnkApexAuditTrail.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lnkApexDataDownload
        '
        Me.lnkApexDataDownload.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lnkApexDataDownload.AutoEllipsis = True
        Me.lnkApexDataDownload.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lnkApexDataDownload.Image = Images.ViewDownload_16x16
        Me.lnkApexDataDownload.Location = New System.Drawing.Point(16, 48)
        Me.lnkApexDataDownload.Margin = New System.Windows.Forms.Padding(1)
        Me.lnkApexDataDownload.Name = "lnkApexDataDownload"
        Me.lnkApexDataDownload.Size = New System.Drawing.Size(168, 16)
        Me.lnkApexDataDownload.TabIndex = 4
        Me.lnkApexDataDownload.Text = "Manual Download"
        Me.lnkApexDataDownload.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'FormPanelMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(200, 429)
        Me.ControlBox = False
        Me.Controls.Add(Me.ApexPanel)
        Me.Controls.Add(Me.boxWelcome)
        Me.Controls.Add(Me.boxTasks)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormPanelMain"
        Me.ShowInTaskbar = False
        Me.Text = "Main Task Panel"
        Me.boxTasks.ResumeLayout(False)
        Me.boxWelcome.ResumeLayout(False)
        Me.ApexPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
