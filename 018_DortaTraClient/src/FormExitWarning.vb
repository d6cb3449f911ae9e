''' <summary>
''' Asks before the program closes while instruments are still collecting data. Yes closes the
''' program, No keeps it running.
''' </summary>
Public Class FormExitWarning
    Inherits System.Windows.Forms.Form

    Friend WithEvents picIcon As System.Windows.Forms.PictureBox
    Friend WithEvents lblMessage As System.Windows.Forms.Label
    ''' <summary>
    ''' Yes and No close the dialog through their DialogResult, and Enter and Esc both choose No.
    ''' </summary>
    Friend WithEvents btnYes As System.Windows.Forms.Button
    Friend WithEvents btnNo As System.Windows.Forms.Button

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.picIcon = New System.Windows.Forms.PictureBox()
        Me.lblMessage = New System.Windows.Forms.Label()
        Me.btnYes = New System.Windows.Forms.Button()
        Me.btnNo = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'picIcon
        '
        Me.picIcon.Image = System.Drawing.SystemIcons.Warning.ToBitmap()
        Me.picIcon.Location = New System.Drawing.Point(12, 12)
        Me.picIcon.Size = New System.Drawing.Size(32, 32)
        '
        'lblMessage
        '
        Me.lblMessage.Location = New System.Drawing.Point(56, 12)
        Me.lblMessage.Size = New System.Drawing.Size(300, 60)
        Me.lblMessage.Text = "Instruments are still collecting data. If you exit, data collection stops." & vbCrLf & vbCrLf & "Do you want to exit?"
        '
        'btnYes
        '
        Me.btnYes.DialogResult = System.Windows.Forms.DialogResult.Yes
        Me.btnYes.Location = New System.Drawing.Point(200, 84)
        Me.btnYes.Size = New System.Drawing.Size(75, 23)
        Me.btnYes.Text = "&Yes"
        '
        'btnNo
        '
        Me.btnNo.DialogResult = System.Windows.Forms.DialogResult.No
        Me.btnNo.Location = New System.Drawing.Point(281, 84)
        Me.btnNo.Size = New System.Drawing.Size(75, 23)
        Me.btnNo.Text = "&No"
        '
        'FormExitWarning
        '
        Me.AcceptButton = Me.btnNo
        Me.CancelButton = Me.btnNo
        Me.ClientSize = New System.Drawing.Size(368, 119)
        Me.Controls.Add(Me.picIcon)
        Me.Controls.Add(Me.lblMessage)
        Me.Controls.Add(Me.btnYes)
        Me.Controls.Add(Me.btnNo)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormExitWarning"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = AppInfo.ProductName
        Me.ResumeLayout(False)
    End Sub

End Class
