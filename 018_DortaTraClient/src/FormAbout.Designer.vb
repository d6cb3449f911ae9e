<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormAbout
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents lblCopyright As System.Windows.Forms.Label
    Friend WithEvents lblLicenseHeader As System.Windows.Forms.Label
    Friend WithEvents lblVersion As System.Windows.Forms.Label
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents lnkCompany As System.Windows.Forms.LinkLabel
    Friend WithEvents txtLicense As System.Windows.Forms.RichTextBox

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents m_formBackgroundExtender As Bribelio.WinForms.BackgroundExtender
    Friend WithEvents pnlLicense As Panel
    Friend WithEvents m_licenseBackgroundExtender As Bribelio.WinForms.BackgroundExtender
    Friend WithEvents lblVersionHeader As Label
    Friend WithEvents pnlLogo As Panel
    Friend WithEvents pnlMain As Panel
    Friend WithEvents lnkLicense As LinkLabel
    Friend WithEvents m_fontController As Bribelio.WinForms.FontController
    Friend WithEvents lblMachineIDHeader As Label
    Friend WithEvents txtMachineID As TextBox
    Friend WithEvents txtHaspID As TextBox
    Friend WithEvents lblHaspIDHeader As Label
    Friend WithEvents picLogo As PictureBox
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormAbout))
        Me.lblCopyright = New System.Windows.Forms.Label()
        Me.lblLicenseHeader = New System.Windows.Forms.Label()
        Me.lblVersion = New System.Windows.Forms.Label()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.lnkCompany = New System.Windows.Forms.LinkLabel()
        Me.picLogo = New System.Windows.Forms.PictureBox()
        Me.txtLicense = New System.Windows.Forms.RichTextBox()
        Me.m_formBackgroundExtender = New Bribelio.WinForms.BackgroundExtender(Me.components)
        Me.pnlMain = New System.Windows.Forms.Panel()
        Me.txtHaspID = New System.Windows.Forms.TextBox()
        Me.lblHaspIDHeader = New System.Windows.Forms.Label()
        Me.txtMachineID = New System.Windows.Forms.TextBox()
        Me.lblMachineIDHeader = New System.Windows.Forms.Label()
        Me.lnkLicense = New System.Windows.Forms.LinkLabel()
        Me.pnlLicense = New System.Windows.Forms.Panel()
        Me.lblVersionHeader = New System.Windows.Forms.Label()
        Me.m_licenseBackgroundExtender = New Bribelio.WinForms.BackgroundExtender(Me.components)
        Me.pnlLogo = New System.Windows.Forms.Panel()
        Me.m_fontController = New Bribelio.WinForms.FontController(Me.components)
        CType(Me.picLogo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlMain.SuspendLayout()
        Me.pnlLicense.SuspendLayout()
        Me.pnlLogo.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblCopyright
        '
        resources.ApplyResources(Me.lblCopyright, "lblCopyright")
        Me.lblCopyright.BackColor = System.Drawing.Color.Transparent
        Me.lblCopyright.Name = "lblCopyright"
        '
        'lblLicenseHeader
        '
        resources.ApplyResources(Me.lblLicenseHeader, "lblLicenseHeader")
        Me.lblLicenseHeader.BackColor = System.Drawing.Color.Transparent
        Me.lblLicenseHeader.Name = "lblLicenseHeader"
        '
        'lblVersion
        '
        resources.ApplyResources(Me.lblVersion, "lblVersion")
        Me.lblVersion.BackColor = System.Drawing.Color.Transparent
        Me.lblVersion.Name = "lblVersion"
        '
        'btnOK
        '
        resources.ApplyResources(Me.btnOK, "btnOK")
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnOK.Name = "btnOK"
        '
        'lnkCompany
        '
        resources.ApplyResources(Me.lnkCompany, "lnkCompany")
        Me.lnkCompany.BackColor = System.Drawing.Color.Transparent
        Me.lnkCompany.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.lnkCompany.Name = "lnkCompany"
        Me.lnkCompany.TabStop = True
        '
        'picLogo
        '
        Me.picLogo.BackColor = System.Drawing.Color.White
        Me.picLogo.Image = Images.LorledorBanner_250x50
        resources.ApplyResources(Me.picLogo, "picLogo")
        Me.picLogo.Name = "picLogo"
        Me.picLogo.TabStop = False
        '
        'txtLicense
        '
        Me.txtLicense.BackColor = System.Drawing.Color.White
        Me.txtLicense.BorderStyle = System.Windows.Forms.BorderStyle.None
        resources.ApplyResources(Me.txtLicense, "txtLicense")
        Me.txtLicense.Name = "txtLicense"
        Me.txtLicense.ReadOnly = True
        '
        'm_formBackgroundExtender
        '
        Me.m_formBackgroundExtender.BorderColor = System.Drawing.SystemColors.InactiveCaption
        Me.m_formBackgroundExtender.BorderStyle = Bribelio.WinForms.PanelBorderStyle.None
        Me.m_formBackgroundExtender.ControlToExtend = Me.pnlMain
        Me.m_formBackgroundExtender.FillFormat = New Bribelio.WinForms.FillFormat(Bribelio.WinForms.FillStyle.LinearGradient, Bribelio.WinForms.ThemeComponentColorType.Undefined, System.Drawing.Color.White, System.Drawing.Drawing2D.LinearGradientMode.Vertical, Bribelio.WinForms.ThemeComponentColorType.ExpressSidePanelGradientBegin, System.Drawing.Color.White, Bribelio.WinForms.ThemeComponentColorType.ExpressSidePanelGradientEnd, System.Drawing.Color.White)
        Me.m_formBackgroundExtender.Theme = Bribelio.WinForms.PanelThemeStyle.ExpressSidePanel
        '
        'pnlMain
        '
        Me.pnlMain.BackColor = System.Drawing.Color.Transparent
        Me.pnlMain.Controls.Add(Me.txtHaspID)
        Me.pnlMain.Controls.Add(Me.lblHaspIDHeader)
        Me.pnlMain.Controls.Add(Me.txtMachineID)
        Me.pnlMain.Controls.Add(Me.lblMachineIDHeader)
        Me.pnlMain.Controls.Add(Me.lnkLicense)
        Me.pnlMain.Controls.Add(Me.pnlLicense)
        Me.pnlMain.Controls.Add(Me.lblVersionHeader)
        Me.pnlMain.Controls.Add(Me.btnOK)
        Me.pnlMain.Controls.Add(Me.lblCopyright)
        Me.pnlMain.Controls.Add(Me.lblVersion)
        Me.pnlMain.Controls.Add(Me.lblLicenseHeader)
        Me.pnlMain.Controls.Add(Me.lnkCompany)
        resources.ApplyResources(Me.pnlMain, "pnlMain")
        Me.pnlMain.Name = "pnlMain"
        '
        'txtHaspID
        '
        Me.txtHaspID.BackColor = System.Drawing.Color.White
        Me.txtHaspID.BorderStyle = System.Windows.Forms.BorderStyle.None
        resources.ApplyResources(Me.txtHaspID, "txtHaspID")
        Me.txtHaspID.Name = "txtHaspID"
        Me.txtHaspID.ReadOnly = True
        '
        'lblHaspIDHeader
        '
        resources.ApplyResources(Me.lblHaspIDHeader, "lblHaspIDHeader")
        Me.lblHaspIDHeader.BackColor = System.Drawing.Color.Transparent
        Me.lblHaspIDHeader.Name = "lblHaspIDHeader"
        '
        'txtMachineID
        '
        Me.txtMachineID.BackColor = System.Drawing.Color.White
        Me.txtMachineID.BorderStyle = System.Windows.Forms.BorderStyle.None
        resources.ApplyResources(Me.txtMachineID, "txtMachineID")
        Me.txtMachineID.Name = "txtMachineID"
        Me.txtMachineID.ReadOnly = True
        '
        'lblMachineIDHeader
        '
        resources.ApplyResources(Me.lblMachineIDHeader, "lblMachineIDHeader")
        Me.lblMachineIDHeader.BackColor = System.Drawing.Color.Transparent
        Me.lblMachineIDHeader.Name = "lblMachineIDHeader"
        '
        'lnkLicense
        '
        resources.ApplyResources(Me.lnkLicense, "lnkLicense")
        Me.lnkLicense.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.lnkLicense.Name = "lnkLicense"
        Me.lnkLicense.TabStop = True
        '
        'pnlLicense
        '
        Me.pnlLicense.BackColor = System.Drawing.Color.Transparent
        Me.pnlLicense.Controls.Add(Me.txtLicense)
        resources.ApplyResources(Me.pnlLicense, "pnlLicense")
        Me.pnlLicense.Name = "pnlLicense"
        '
        'lblVersionHeader
        '
        resources.ApplyResources(Me.lblVersionHeader, "lblVersionHeader")
        Me.lblVersionHeader.BackColor = System.Drawing.Color.Transparent
        Me.lblVersionHeader.Name = "lblVersionHeader"
        '
        'm_licenseBackgroundExtender
        '
        Me.m_licenseBackgroundExtender.BorderColor = System.Drawing.SystemColors.InactiveCaption
        Me.m_licenseBackgroundExtender.BorderStyle = Bribelio.WinForms.PanelBorderStyle.Solid
        Me.m_licenseBackgroundExtender.ControlToExtend = Me.pnlLicense
        Me.m_licenseBackgroundExtender.FillFormat = New Bribelio.WinForms.FillFormat(Bribelio.WinForms.FillStyle.Solid, Bribelio.WinForms.ThemeComponentColorType.Undefined, System.Drawing.Color.White, System.Drawing.Drawing2D.LinearGradientMode.Vertical, Bribelio.WinForms.ThemeComponentColorType.ExpressSidePanelGradientBegin, System.Drawing.SystemColors.ControlLight, Bribelio.WinForms.ThemeComponentColorType.ExpressSidePanelGradientEnd, System.Drawing.SystemColors.ControlLight)
        Me.m_licenseBackgroundExtender.Theme = Bribelio.WinForms.PanelThemeStyle.Custom
        '
        'pnlLogo
        '
        Me.pnlLogo.BackColor = System.Drawing.Color.White
        Me.pnlLogo.Controls.Add(Me.picLogo)
        resources.ApplyResources(Me.pnlLogo, "pnlLogo")
        Me.pnlLogo.Name = "pnlLogo"
        '
        'm_fontController
        '
        Me.m_fontController.Target = Me
        '
        'FormAbout
        '
        Me.AcceptButton = Me.btnOK
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.btnOK
        Me.Controls.Add(Me.pnlMain)
        Me.Controls.Add(Me.pnlLogo)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormAbout"
        Me.ShowInTaskbar = False
        CType(Me.picLogo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlMain.ResumeLayout(False)
        Me.pnlMain.PerformLayout()
        Me.pnlLicense.ResumeLayout(False)
        Me.pnlLogo.ResumeLayout(False)
        Me.pnlLogo.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
