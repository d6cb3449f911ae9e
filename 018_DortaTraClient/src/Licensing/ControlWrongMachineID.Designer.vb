Namespace Licensing
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ControlWrongMachineID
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ControlWrongMachineID))
        Me.lblRetryInfo = New System.Windows.Forms.Label()
        Me.lblRequiredMachineID = New System.Windows.Forms.Label()
        Me.lblRequiredInfo1 = New System.Windows.Forms.Label()
        Me.lblLicenseFileMachineID = New System.Windows.Forms.Label()
        Me.lblErrorInfo = New System.Windows.Forms.Label()
        Me.lblErrorTitle = New System.Windows.Forms.Label()
        Me.BackgroundExtender1 = New Bribelio.WinForms.BackgroundExtender(Me.components)
        Me.btnShowLicense = New System.Windows.Forms.Button()
        Me.lblLicenseFileHaspID = New System.Windows.Forms.Label()
        Me.lblRequiredHaspID = New System.Windows.Forms.Label()
        Me.lblExpectedHaspID = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lblActualMachineIdHeader = New System.Windows.Forms.Label()
        Me.lblActualHaspIdHeader = New System.Windows.Forms.Label()
        Me.lblLicenseIDMatch = New System.Windows.Forms.Label()
        Me.lblRequiredInfo2 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'lblRetryInfo
        '
        resources.ApplyResources(Me.lblRetryInfo, "lblRetryInfo")
        Me.lblRetryInfo.BackColor = System.Drawing.Color.Transparent
        Me.lblRetryInfo.Name = "lblRetryInfo"
        '
        'lblRequiredMachineID
        '
        resources.ApplyResources(Me.lblRequiredMachineID, "lblRequiredMachineID")
        Me.lblRequiredMachineID.BackColor = System.Drawing.Color.Transparent
        Me.lblRequiredMachineID.Name = "lblRequiredMachineID"
        '
        'lblRequiredInfo1
        '
        resources.ApplyResources(Me.lblRequiredInfo1, "lblRequiredInfo1")
        Me.lblRequiredInfo1.BackColor = System.Drawing.Color.Transparent
        Me.lblRequiredInfo1.Name = "lblRequiredInfo1"
        '
        'lblLicenseFileMachineID
        '
        resources.ApplyResources(Me.lblLicenseFileMachineID, "lblLicenseFileMachineID")
        Me.lblLicenseFileMachineID.BackColor = System.Drawing.Color.Transparent
        Me.lblLicenseFileMachineID.Name = "lblLicenseFileMachineID"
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
        Me.BackgroundExtender1.BorderStyle = Bribelio.WinForms.PanelBorderStyle.Rounded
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
        'lblLicenseFileHaspID
        '
        resources.ApplyResources(Me.lblLicenseFileHaspID, "lblLicenseFileHaspID")
        Me.lblLicenseFileHaspID.BackColor = System.Drawing.Color.Transparent
        Me.lblLicenseFileHaspID.Name = "lblLicenseFileHaspID"
        '
        'lblRequiredHaspID
        '
        resources.ApplyResources(Me.lblRequiredHaspID, "lblRequiredHaspID")
        Me.lblRequiredHaspID.BackColor = System.Drawing.Color.Transparent
        Me.lblRequiredHaspID.Name = "lblRequiredHaspID"
        '
        'lblExpectedHaspID
        '
        resources.ApplyResources(Me.lblExpectedHaspID, "lblExpectedHaspID")
        Me.lblExpectedHaspID.BackColor = System.Drawing.Color.Transparent
        Me.lblExpectedHaspID.Name = "lblExpectedHaspID"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Name = "Label1"
        '
        'lblActualMachineIdHeader
        '
        resources.ApplyResources(Me.lblActualMachineIdHeader, "lblActualMachineIdHeader")
        Me.lblActualMachineIdHeader.BackColor = System.Drawing.Color.Transparent
        Me.lblActualMachineIdHeader.Name = "lblActualMachineIdHeader"
        '
        'lblActualHaspIdHeader
        '
        resources.ApplyResources(Me.lblActualHaspIdHeader, "lblActualHaspIdHeader")
        Me.lblActualHaspIdHeader.BackColor = System.Drawing.Color.Transparent
        Me.lblActualHaspIdHeader.Name = "lblActualHaspIdHeader"
        '
        'lblLicenseIDMatch
        '
        resources.ApplyResources(Me.lblLicenseIDMatch, "lblLicenseIDMatch")
        Me.lblLicenseIDMatch.BackColor = System.Drawing.Color.Transparent
        Me.lblLicenseIDMatch.Name = "lblLicenseIDMatch"
        '
        'lblRequiredInfo2
        '
        resources.ApplyResources(Me.lblRequiredInfo2, "lblRequiredInfo2")
        Me.lblRequiredInfo2.BackColor = System.Drawing.Color.Transparent
        Me.lblRequiredInfo2.Name = "lblRequiredInfo2"
        '
        'ControlWrongMachineID
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.lblRequiredInfo2)
        Me.Controls.Add(Me.lblLicenseIDMatch)
        Me.Controls.Add(Me.lblActualMachineIdHeader)
        Me.Controls.Add(Me.lblActualHaspIdHeader)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lblExpectedHaspID)
        Me.Controls.Add(Me.lblRequiredHaspID)
        Me.Controls.Add(Me.lblLicenseFileHaspID)
        Me.Controls.Add(Me.btnShowLicense)
        Me.Controls.Add(Me.lblRetryInfo)
        Me.Controls.Add(Me.lblRequiredMachineID)
        Me.Controls.Add(Me.lblRequiredInfo1)
        Me.Controls.Add(Me.lblLicenseFileMachineID)
        Me.Controls.Add(Me.lblErrorInfo)
        Me.Controls.Add(Me.lblErrorTitle)
        Me.DoubleBuffered = True
        Me.Name = "ControlWrongMachineID"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lblRetryInfo As Label
    Friend WithEvents lblRequiredMachineID As Label
    Friend WithEvents lblRequiredInfo1 As Label
    Friend WithEvents lblLicenseFileMachineID As Label
    Friend WithEvents lblErrorInfo As Label
    Friend WithEvents lblErrorTitle As Label
    Friend WithEvents BackgroundExtender1 As Bribelio.WinForms.BackgroundExtender
    Friend WithEvents btnShowLicense As Button
    Friend WithEvents lblRequiredHaspID As Label
    Friend WithEvents lblLicenseFileHaspID As Label
    Friend WithEvents lblActualMachineIdHeader As Label
    Friend WithEvents lblActualHaspIdHeader As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents lblExpectedHaspID As Label
    Friend WithEvents lblRequiredInfo2 As Label
    Friend WithEvents lblLicenseIDMatch As Label
End Class
End Namespace
