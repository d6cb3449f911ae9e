Namespace Licensing
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ControlWrongLicense
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ControlWrongLicense))
        Me.lblRetryInfo = New System.Windows.Forms.Label()
        Me.lblRequiredProduct = New System.Windows.Forms.Label()
        Me.lblRequiredInfo = New System.Windows.Forms.Label()
        Me.lblCurrentProduct = New System.Windows.Forms.Label()
        Me.lblErrorInfo = New System.Windows.Forms.Label()
        Me.lblErrorTitle = New System.Windows.Forms.Label()
        Me.BackgroundExtender1 = New Bribelio.WinForms.BackgroundExtender(Me.components)
        Me.btnShowLicense = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblRetryInfo
        '
        resources.ApplyResources(Me.lblRetryInfo, "lblRetryInfo")
        Me.lblRetryInfo.BackColor = System.Drawing.Color.Transparent
        Me.lblRetryInfo.Name = "lblRetryInfo"
        '
        'lblRequiredProduct
        '
        resources.ApplyResources(Me.lblRequiredProduct, "lblRequiredProduct")
        Me.lblRequiredProduct.BackColor = System.Drawing.Color.Transparent
        Me.lblRequiredProduct.Name = "lblRequiredProduct"
        '
        'lblRequiredInfo
        '
        resources.ApplyResources(Me.lblRequiredInfo, "lblRequiredInfo")
        Me.lblRequiredInfo.BackColor = System.Drawing.Color.Transparent
        Me.lblRequiredInfo.Name = "lblRequiredInfo"
        '
        'lblCurrentProduct
        '
        resources.ApplyResources(Me.lblCurrentProduct, "lblCurrentProduct")
        Me.lblCurrentProduct.BackColor = System.Drawing.Color.Transparent
        Me.lblCurrentProduct.Name = "lblCurrentProduct"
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
        Me.BackgroundExtender1.BorderStyle = Bribelio.WinForms.PanelBorderStyle.Etched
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
        'ControlWrongLicense
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.btnShowLicense)
        Me.Controls.Add(Me.lblRetryInfo)
        Me.Controls.Add(Me.lblRequiredProduct)
        Me.Controls.Add(Me.lblRequiredInfo)
        Me.Controls.Add(Me.lblCurrentProduct)
        Me.Controls.Add(Me.lblErrorInfo)
        Me.Controls.Add(Me.lblErrorTitle)
        Me.DoubleBuffered = True
        Me.Name = "ControlWrongLicense"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lblRetryInfo As Label
    Friend WithEvents lblRequiredProduct As Label
    Friend WithEvents lblRequiredInfo As Label
    Friend WithEvents lblCurrentProduct As Label
    Friend WithEvents lblErrorInfo As Label
    Friend WithEvents lblErrorTitle As Label
    Friend WithEvents BackgroundExtender1 As Bribelio.WinForms.BackgroundExtender
    Friend WithEvents btnShowLicense As Button
End Class
End Namespace
