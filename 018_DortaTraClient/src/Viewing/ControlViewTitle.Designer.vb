Namespace Viewing
Partial Class ControlViewTitle
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.lblViewTitle = New System.Windows.Forms.Label()
        Me.picViewIcon = New System.Windows.Forms.PictureBox()
        Me.BackgroundExtender1 = New Bribelio.WinForms.BackgroundExtender(Me.components)
        CType(Me.picViewIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblViewTitle
        '
        Me.lblViewTitle.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblViewTitle.AutoEllipsis = True
        Me.lblViewTitle.BackColor = System.Drawing.Color.Transparent
        Me.lblViewTitle.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblViewTitle.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.lblViewTitle.Location = New System.Drawing.Point(48, 0)
        Me.lblViewTitle.Name = "lblViewTitle"
        Me.lblViewTitle.Size = New System.Drawing.Size(192, 32)
        Me.lblViewTitle.TabIndex = 1
        Me.lblViewTitle.Text = "Title"
        Me.lblViewTitle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'picViewIcon
        '
        Me.picViewIcon.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.picViewIcon.BackColor = System.Drawing.Color.Transparent
        Me.picViewIcon.Location = New System.Drawing.Point(8, 0)
        Me.picViewIcon.Name = "picViewIcon"
        Me.picViewIcon.Size = New System.Drawing.Size(32, 32)
        Me.picViewIcon.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.picViewIcon.TabIndex = 0
        Me.picViewIcon.TabStop = False
        '
        'BackgroundExtender1
        '
        Me.BackgroundExtender1.BorderColor = System.Drawing.SystemColors.ButtonShadow
        Me.BackgroundExtender1.BorderStyle = Bribelio.WinForms.PanelBorderStyle.None
        Me.BackgroundExtender1.ControlToExtend = Me
        Me.BackgroundExtender1.FillFormat = New Bribelio.WinForms.FillFormat(Bribelio.WinForms.FillStyle.LinearGradient, Bribelio.WinForms.ThemeComponentColorType.Undefined, System.Drawing.Color.White, System.Drawing.Drawing2D.LinearGradientMode.Vertical, Bribelio.WinForms.ThemeComponentColorType.ExpressSidePanelGradientBegin, System.Drawing.Color.White, Bribelio.WinForms.ThemeComponentColorType.ExpressSidePanelGradientEnd, System.Drawing.Color.White)
        Me.BackgroundExtender1.Theme = Bribelio.WinForms.PanelThemeStyle.ExpressSidePanel
        '
        'ControlViewTitle
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.Controls.Add(Me.picViewIcon)
        Me.Controls.Add(Me.lblViewTitle)
        Me.DoubleBuffered = True
        Me.Name = "ControlViewTitle"
        Me.Size = New System.Drawing.Size(256, 32)
        CType(Me.picViewIcon, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents picViewIcon As System.Windows.Forms.PictureBox
    Friend WithEvents BackgroundExtender1 As Bribelio.WinForms.BackgroundExtender
    Friend WithEvents lblViewTitle As System.Windows.Forms.Label

End Class
End Namespace
