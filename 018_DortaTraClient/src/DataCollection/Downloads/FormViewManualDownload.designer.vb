Namespace DataCollection.Downloads
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormViewManualDownload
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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormViewManualDownload))
        Me.btnDownload = New System.Windows.Forms.Button()
        Me.btnImport = New System.Windows.Forms.Button()
        Me.pnlDownload = New System.Windows.Forms.Panel()
        Me.picDownload = New System.Windows.Forms.PictureBox()
        Me.picDownloadToComputer = New System.Windows.Forms.PictureBox()
        Me.lblDownload = New System.Windows.Forms.Label()
        Me.m_downloadPanelExtender = New Bribelio.WinForms.BackgroundExtender(Me.components)
        Me.ApexPanelExtender = New Bribelio.WinForms.BackgroundExtender(Me.components)
        Me.ApexPanel = New System.Windows.Forms.Panel()
        Me.DownloadAuditTrail = New System.Windows.Forms.Button()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.DownloadApexData = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.pnlImport = New System.Windows.Forms.Panel()
        Me.picImport = New System.Windows.Forms.PictureBox()
        Me.picImportToComputer = New System.Windows.Forms.PictureBox()
        Me.lblImport = New System.Windows.Forms.Label()
        Me.m_importPanelExtender = New Bribelio.WinForms.BackgroundExtender(Me.components)
        Me.pnlDownload.SuspendLayout()
        CType(Me.picDownload, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picDownloadToComputer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ApexPanel.SuspendLayout()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlImport.SuspendLayout()
        CType(Me.picImport, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picImportToComputer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnDownload
        '
        Me.btnDownload.BackColor = System.Drawing.SystemColors.Control
        resources.ApplyResources(Me.btnDownload, "btnDownload")
        Me.btnDownload.Name = "btnDownload"
        Me.btnDownload.UseVisualStyleBackColor = True
        '
        'btnImport
        '
        Me.btnImport.BackColor = System.Drawing.SystemColors.Control
        resources.ApplyResources(Me.btnImport, "btnImport")
        Me.btnImport.Name = "btnImport"
        Me.btnImport.UseVisualStyleBackColor = True
        '
        'pnlDownload
        '
        Me.pnlDownload.BackColor = System.Drawing.Color.Transparent
        Me.pnlDownload.Controls.Add(Me.picDownload)
        Me.pnlDownload.Controls.Add(Me.picDownloadToComputer)
        Me.pnlDownload.Controls.Add(Me.btnDownload)
        Me.pnlDownload.Controls.Add(Me.lblDownload)
        resources.ApplyResources(Me.pnlDownload, "pnlDownload")
        Me.pnlDownload.Name = "pnlDownload"
        '
        'picDownload
        '
        resources.ApplyResources(Me.picDownload, "picDownload")
        Me.picDownload.Image = Images.TransferDataFromInstruments
        Me.picDownload.Name = "picDownload"
        Me.picDownload.TabStop = False
        '
        'picDownloadToComputer
        '
        resources.ApplyResources(Me.picDownloadToComputer, "picDownloadToComputer")
        Me.picDownloadToComputer.Image = Images.TransferDataToComputer
        Me.picDownloadToComputer.Name = "picDownloadToComputer"
        Me.picDownloadToComputer.TabStop = False
        '
        'lblDownload
        '
        resources.ApplyResources(Me.lblDownload, "lblDownload")
        Me.lblDownload.Name = "lblDownload"
        '
        'm_downloadPanelExtender
        '
        Me.m_downloadPanelExtender.BorderColor = System.Drawing.Color.Gray
        Me.m_downloadPanelExtender.BorderStyle = Bribelio.WinForms.PanelBorderStyle.Rounded
        Me.m_downloadPanelExtender.ControlToExtend = Me.pnlDownload
        Me.m_downloadPanelExtender.FillFormat = New Bribelio.WinForms.FillFormat(Bribelio.WinForms.FillStyle.Solid, Bribelio.WinForms.ThemeComponentColorType.Undefined, System.Drawing.Color.White, System.Drawing.Drawing2D.LinearGradientMode.Vertical, Bribelio.WinForms.ThemeComponentColorType.ExpressSidePanelGradientBegin, System.Drawing.Color.White, Bribelio.WinForms.ThemeComponentColorType.ExpressSidePanelGradientEnd, System.Drawing.Color.White)
        Me.m_downloadPanelExtender.Theme = Bribelio.WinForms.PanelThemeStyle.ExpressSidePanel
        '
        'ApexPanelExtender
        '
        Me.ApexPanelExtender.BorderColor = System.Drawing.Color.Gray
        Me.ApexPanelExtender.BorderStyle = Bribelio.WinForms.PanelBorderStyle.Rounded
        Me.ApexPanelExtender.ControlToExtend = Me.ApexPanel
        Me.ApexPanelExtender.FillFormat = New Bribelio.WinForms.FillFormat(Bribelio.WinForms.FillStyle.Solid, Bribelio.WinForms.ThemeComponentColorType.Undefined, System.Drawing.Color.White, System.Drawing.Drawing2D.LinearGradientMode.Vertical, Bribelio.WinForms.ThemeComponentColorType.ExpressSidePanelGradientBegin, System.Drawing.Color.White, Bribelio.WinForms.ThemeComponentColorType.ExpressSidePanelGradientEnd, System.Drawing.Color.White)
        Me.ApexPanelExtender.Theme = Bribelio.WinForms.PanelThemeStyle.ExpressSidePanel
        '
        'ApexPanel
        '
        Me.ApexPanel.BackColor = System.Drawing.Color.Transparent
        Me.ApexPanel.Controls.Add(Me.DownloadAuditTrail)
        Me.ApexPanel.Controls.Add(Me.PictureBox2)
        Me.ApexPanel.Controls.Add(Me.DownloadApexData)
        Me.ApexPanel.Controls.Add(Me.Label1)
        resources.ApplyResources(Me.ApexPanel, "ApexPanel")
        Me.ApexPanel.Name = "ApexPanel"
        '
        'DownloadAuditTrail
        '
        Me.DownloadAuditTrail.BackColor = System.Drawing.SystemColors.Control
        resources.ApplyResources(Me.DownloadAuditTrail, "DownloadAuditTrail")
        Me.DownloadAuditTrail.Name = "DownloadAuditTrail"
        Me.DownloadAuditTrail.UseVisualStyleBackColor = True
        '
        'PictureBox2
        '
        resources.ApplyResources(Me.PictureBox2, "PictureBox2")
        Me.PictureBox2.Image = Images.TransferDataFromApexZs
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.TabStop = False
        '
        'DownloadApexData
        '
        Me.DownloadApexData.BackColor = System.Drawing.SystemColors.Control
        resources.ApplyResources(Me.DownloadApexData, "DownloadApexData")
        Me.DownloadApexData.Name = "DownloadApexData"
        Me.DownloadApexData.UseVisualStyleBackColor = True
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'pnlImport
        '
        Me.pnlImport.BackColor = System.Drawing.Color.Transparent
        Me.pnlImport.Controls.Add(Me.picImport)
        Me.pnlImport.Controls.Add(Me.picImportToComputer)
        Me.pnlImport.Controls.Add(Me.btnImport)
        Me.pnlImport.Controls.Add(Me.lblImport)
        resources.ApplyResources(Me.pnlImport, "pnlImport")
        Me.pnlImport.Name = "pnlImport"
        '
        'picImport
        '
        resources.ApplyResources(Me.picImport, "picImport")
        Me.picImport.Image = Images.TransferDataFromFlashDrive
        Me.picImport.Name = "picImport"
        Me.picImport.TabStop = False
        '
        'picImportToComputer
        '
        resources.ApplyResources(Me.picImportToComputer, "picImportToComputer")
        Me.picImportToComputer.Image = Images.TransferDataToComputer
        Me.picImportToComputer.Name = "picImportToComputer"
        Me.picImportToComputer.TabStop = False
        '
        'lblImport
        '
        resources.ApplyResources(Me.lblImport, "lblImport")
        Me.lblImport.Name = "lblImport"
        '
        'm_importPanelExtender
        '
        Me.m_importPanelExtender.BorderColor = System.Drawing.Color.Gray
        Me.m_importPanelExtender.BorderStyle = Bribelio.WinForms.PanelBorderStyle.Rounded
        Me.m_importPanelExtender.ControlToExtend = Me.pnlImport
        Me.m_importPanelExtender.FillFormat = New Bribelio.WinForms.FillFormat(Bribelio.WinForms.FillStyle.Solid, Bribelio.WinForms.ThemeComponentColorType.Undefined, System.Drawing.Color.White, System.Drawing.Drawing2D.LinearGradientMode.Vertical, Bribelio.WinForms.ThemeComponentColorType.ExpressSidePanelGradientBegin, System.Drawing.Color.White, Bribelio.WinForms.ThemeComponentColorType.ExpressSidePanelGradientEnd, System.Drawing.Color.White)
        Me.m_importPanelExtender.Theme = Bribelio.WinForms.PanelThemeStyle.ExpressSidePanel
        '
        'FormViewManualDownload
        '
        Me.AcceptButton = Me.btnDownload
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ControlBox = False
        Me.Controls.Add(Me.ApexPanel)
        Me.Controls.Add(Me.pnlImport)
        Me.Controls.Add(Me.pnlDownload)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormViewManualDownload"
        Me.ShowInTaskbar = False
        Me.pnlDownload.ResumeLayout(False)
        Me.pnlDownload.PerformLayout()
        CType(Me.picDownload, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picDownloadToComputer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ApexPanel.ResumeLayout(False)
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlImport.ResumeLayout(False)
        Me.pnlImport.PerformLayout()
        CType(Me.picImport, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picImportToComputer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents btnImport As System.Windows.Forms.Button

    Friend WithEvents pnlDownload As System.Windows.Forms.Panel
    Friend WithEvents m_downloadPanelExtender As Bribelio.WinForms.BackgroundExtender
    Friend WithEvents lblDownload As System.Windows.Forms.Label
    Friend WithEvents picDownload As System.Windows.Forms.PictureBox
    Friend WithEvents pnlImport As System.Windows.Forms.Panel
    Friend WithEvents picImport As System.Windows.Forms.PictureBox
    Friend WithEvents m_importPanelExtender As Bribelio.WinForms.BackgroundExtender
    Friend WithEvents lblImport As System.Windows.Forms.Label
    Friend WithEvents picDownloadToComputer As System.Windows.Forms.PictureBox
    Friend WithEvents picImportToComputer As System.Windows.Forms.PictureBox
    Friend WithEvents ApexPanelExtender As Bribelio.WinForms.BackgroundExtender
    Friend WithEvents ApexPanel As System.Windows.Forms.Panel
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents DownloadApexData As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents DownloadAuditTrail As System.Windows.Forms.Button
    Friend WithEvents btnDownload As System.Windows.Forms.Button
End Class

End Namespace
