Namespace Licensing
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ControlInvalidLicenseFile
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ControlInvalidLicenseFile))
        Me.lblRetryInfo1 = New System.Windows.Forms.Label()
        Me.lblRequiredInfo = New System.Windows.Forms.Label()
        Me.lblErrorInfo = New System.Windows.Forms.Label()
        Me.lblErrorTitle = New System.Windows.Forms.Label()
        Me.BackgroundExtender1 = New Bribelio.WinForms.BackgroundExtender(Me.components)
        Me.lblRetryInfo2 = New System.Windows.Forms.Label()
        Me.lblLicenseFileDir = New System.Windows.Forms.Label()
        Me.btnShowLicense = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblRetryInfo1
        '
        resources.ApplyResources(Me.lblRetryInfo1, "lblRetryInfo1")
        Me.lblRetryInfo1.BackColor = System.Drawing.Color.Transparent
        Me.lblRetryInfo1.Name = "lblRetryInfo1"
        '
        'lblRequiredInfo
        '
        resources.ApplyResources(Me.lblRequiredInfo, "lblRequiredInfo")
        Me.lblRequiredInfo.BackColor = System.Drawing.Color.Transparent
        Me.lblRequiredInfo.Name = "lblRequiredInfo"
        '
        'lblErrorInfo
        '
        resources.ApplyResources(Me.lblErrorInfo, "lblErrorInfo")
        Me.lblErrorInfo.BackColor = System.Drawing.Color.Transparent
        Me.lblErrorInfo.Name = "lblErrorInfo"
        '
        'lblErrorTitle
        '
        resources.ApplyResources(Me.lblErrorTitle, "lblErrorTitle")
        Me.lblErrorTitle.BackColor = System.Drawing.Color.Transparent
        Me.lblErrorTitle.ForeColor = System.Drawing.Color.Red
        Me.lblErrorTitle.Name = "lblErrorTitle"
        '
        'BackgroundExtender1
        '
        Me.BackgroundExtender1.BorderColor = System.Drawing.SystemColors.ButtonShadow
        Me.BackgroundExtender1.BorderStyle = Bribelio.WinForms.PanelBorderStyle.Solid
        Me.BackgroundExtender1.ControlToExtend = Me
        Me.BackgroundExtender1.FillFormat = New Bribelio.WinForms.FillFormat(Bribelio.WinForms.FillStyle.LinearGradient, Bribelio.WinForms.ThemeComponentColorType.Undefined, System.Drawing.SystemColors.ControlLight, System.Drawing.Drawing2D.LinearGradientMode.Vertical, Bribelio.WinForms.ThemeComponentColorType.ExpressSidePanelGradientBegin, System.Drawing.Color.White, Bribelio.WinForms.ThemeComponentColorType.ExpressSidePanelGradientEnd, System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer)))
        Me.BackgroundExtender1.Theme = Bribelio.WinForms.PanelThemeStyle.ExpressSidePanel
        '
        'lblRetryInfo2
        '
        resources.ApplyResources(Me.lblRetryInfo2, "lblRetryInfo2")
        Me.lblRetryInfo2.BackColor = System.Drawing.Color.Transparent
        Me.lblRetryInfo2.Name = "lblRetryInfo2"
        '
        'lblLicenseFileDir
        '
        resources.ApplyResources(Me.lblLicenseFileDir, "lblLicenseFileDir")
        Me.lblLicenseFileDir.BackColor = System.Drawing.Color.Transparent
        Me.lblLicenseFileDir.Name = "lblLicenseFileDir"
        '
        'btnShowLicense
        '
        resources.ApplyResources(Me.btnShowLicense, "btnShowLicense")
        Me.btnShowLicense.Name = "btnShowLicense"
        Me.btnShowLicense.UseVisualStyleBackColor = True
        '
        'ControlInvalidLicenseFile
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.btnShowLicense)
        Me.Controls.Add(Me.lblLicenseFileDir)
        Me.Controls.Add(Me.lblRetryInfo2)
        Me.Controls.Add(Me.lblRetryInfo1)
        Me.Controls.Add(Me.lblRequiredInfo)
        Me.Controls.Add(Me.lblErrorInfo)
        Me.Controls.Add(Me.lblErrorTitle)
        Me.DoubleBuffered = True
        Me.Name = "ControlInvalidLicenseFile"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblRetryInfo1 As System.Windows.Forms.Label
    Friend WithEvents lblRequiredInfo As System.Windows.Forms.Label
    Friend WithEvents lblErrorInfo As System.Windows.Forms.Label
    Friend WithEvents lblErrorTitle As System.Windows.Forms.Label
    Friend WithEvents BackgroundExtender1 As Bribelio.WinForms.BackgroundExtender
    Friend WithEvents lblRetryInfo2 As System.Windows.Forms.Label
    Friend WithEvents lblLicenseFileDir As System.Windows.Forms.Label
    Friend WithEvents btnShowLicense As System.Windows.Forms.Button

End Class
End Namespace
