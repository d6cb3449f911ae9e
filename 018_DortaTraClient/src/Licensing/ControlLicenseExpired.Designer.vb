Namespace Licensing
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ControlLicenseExpired
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ControlLicenseExpired))
        Me.lblErrorTitle = New System.Windows.Forms.Label()
        Me.lblInfo = New System.Windows.Forms.Label()
        Me.lblExpirationDate = New System.Windows.Forms.Label()
        Me.lblSolution1 = New System.Windows.Forms.Label()
        Me.BackgroundExtender1 = New Bribelio.WinForms.BackgroundExtender(Me.components)
        Me.btnShowLicense = New System.Windows.Forms.Button()
        Me.lblSolution2 = New System.Windows.Forms.Label()
        Me.lblLicenseFileDir = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'lblErrorTitle
        '
        resources.ApplyResources(Me.lblErrorTitle, "lblErrorTitle")
        Me.lblErrorTitle.ForeColor = System.Drawing.Color.Red
        Me.lblErrorTitle.Name = "lblErrorTitle"
        '
        'lblInfo
        '
        resources.ApplyResources(Me.lblInfo, "lblInfo")
        Me.lblInfo.Name = "lblInfo"
        '
        'lblExpirationDate
        '
        resources.ApplyResources(Me.lblExpirationDate, "lblExpirationDate")
        Me.lblExpirationDate.Name = "lblExpirationDate"
        '
        'lblSolution1
        '
        resources.ApplyResources(Me.lblSolution1, "lblSolution1")
        Me.lblSolution1.Name = "lblSolution1"
        '
        'BackgroundExtender1
        '
        Me.BackgroundExtender1.BorderColor = System.Drawing.SystemColors.ButtonShadow
        Me.BackgroundExtender1.BorderStyle = Bribelio.WinForms.PanelBorderStyle.Solid
        Me.BackgroundExtender1.ControlToExtend = Me
        Me.BackgroundExtender1.FillFormat = New Bribelio.WinForms.FillFormat(Bribelio.WinForms.FillStyle.LinearGradient, Bribelio.WinForms.ThemeComponentColorType.Undefined, System.Drawing.SystemColors.ControlLight, System.Drawing.Drawing2D.LinearGradientMode.Vertical, Bribelio.WinForms.ThemeComponentColorType.ExpressSidePanelGradientBegin, System.Drawing.Color.White, Bribelio.WinForms.ThemeComponentColorType.ExpressSidePanelGradientEnd, System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer)))
        Me.BackgroundExtender1.Theme = Bribelio.WinForms.PanelThemeStyle.ExpressSidePanel
        '
        'btnShowLicense
        '
        resources.ApplyResources(Me.btnShowLicense, "btnShowLicense")
        Me.btnShowLicense.Name = "btnShowLicense"
        Me.btnShowLicense.UseVisualStyleBackColor = True
        '
        'lblSolution2
        '
        resources.ApplyResources(Me.lblSolution2, "lblSolution2")
        Me.lblSolution2.Name = "lblSolution2"
        '
        'lblLicenseFileDir
        '
        resources.ApplyResources(Me.lblLicenseFileDir, "lblLicenseFileDir")
        Me.lblLicenseFileDir.Name = "lblLicenseFileDir"
        '
        'ControlLicenseExpired
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.Transparent
        Me.Controls.Add(Me.lblLicenseFileDir)
        Me.Controls.Add(Me.lblSolution2)
        Me.Controls.Add(Me.btnShowLicense)
        Me.Controls.Add(Me.lblSolution1)
        Me.Controls.Add(Me.lblExpirationDate)
        Me.Controls.Add(Me.lblInfo)
        Me.Controls.Add(Me.lblErrorTitle)
        Me.DoubleBuffered = True
        Me.Name = "ControlLicenseExpired"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblErrorTitle As System.Windows.Forms.Label
    Friend WithEvents lblInfo As System.Windows.Forms.Label
    Friend WithEvents lblExpirationDate As System.Windows.Forms.Label
    Friend WithEvents lblSolution1 As System.Windows.Forms.Label
    Friend WithEvents BackgroundExtender1 As Bribelio.WinForms.BackgroundExtender
    Friend WithEvents btnShowLicense As System.Windows.Forms.Button
    Friend WithEvents lblLicenseFileDir As System.Windows.Forms.Label
    Friend WithEvents lblSolution2 As System.Windows.Forms.Label

End Class
End Namespace
