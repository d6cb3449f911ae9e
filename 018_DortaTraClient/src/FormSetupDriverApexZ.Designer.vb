<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormSetupDriverApexZ
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormSetupDriverApexZ))
        Me.dtpHoldTime = New System.Windows.Forms.DateTimePicker()
        Me.lblHoldTimeInfo = New System.Windows.Forms.Label()
        Me.picHoldTime = New System.Windows.Forms.PictureBox()
        Me.lblHoldTimeHeader = New Bribelio.WinForms.DividerLabel()
        Me.dtpSampleTime = New System.Windows.Forms.DateTimePicker()
        Me.lblSampleTimeInfo = New System.Windows.Forms.Label()
        Me.picSampleTime = New System.Windows.Forms.PictureBox()
        Me.lblSampleTimeHeader = New Bribelio.WinForms.DividerLabel()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        CType(Me.picHoldTime, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picSampleTime, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'dtpHoldTime
        '
        Me.dtpHoldTime.CustomFormat = "HH:mm:ss"
        Me.dtpHoldTime.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpHoldTime.Location = New System.Drawing.Point(231, 119)
        Me.dtpHoldTime.Name = "dtpHoldTime"
        Me.dtpHoldTime.ShowUpDown = True
        Me.dtpHoldTime.Size = New System.Drawing.Size(88, 20)
        Me.dtpHoldTime.TabIndex = 15
        '
        'lblHoldTimeInfo
        '
        Me.lblHoldTimeInfo.AutoSize = True
        Me.lblHoldTimeInfo.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblHoldTimeInfo.Location = New System.Drawing.Point(52, 94)
        Me.lblHoldTimeInfo.Name = "lblHoldTimeInfo"
        Me.lblHoldTimeInfo.Size = New System.Drawing.Size(246, 13)
        Me.lblHoldTimeInfo.TabIndex = 14
        Me.lblHoldTimeInfo.Text = "Set the amount of time to wait in between samples."
        '
        'picHoldTime
        '
        Me.picHoldTime.Image = CType(resources.GetObject("picHoldTime.Image"), System.Drawing.Image)
        Me.picHoldTime.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.picHoldTime.Location = New System.Drawing.Point(12, 94)
        Me.picHoldTime.Name = "picHoldTime"
        Me.picHoldTime.Size = New System.Drawing.Size(32, 32)
        Me.picHoldTime.TabIndex = 13
        Me.picHoldTime.TabStop = False
        '
        'lblHoldTimeHeader
        '
        Me.lblHoldTimeHeader.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblHoldTimeHeader.Location = New System.Drawing.Point(4, 78)
        Me.lblHoldTimeHeader.Name = "lblHoldTimeHeader"
        Me.lblHoldTimeHeader.Size = New System.Drawing.Size(320, 16)
        Me.lblHoldTimeHeader.TabIndex = 12
        Me.lblHoldTimeHeader.Text = "Hold Time"
        '
        'dtpSampleTime
        '
        Me.dtpSampleTime.CustomFormat = "HH:mm:ss"
        Me.dtpSampleTime.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpSampleTime.Location = New System.Drawing.Point(228, 46)
        Me.dtpSampleTime.Name = "dtpSampleTime"
        Me.dtpSampleTime.ShowUpDown = True
        Me.dtpSampleTime.Size = New System.Drawing.Size(88, 20)
        Me.dtpSampleTime.TabIndex = 11
        '
        'lblSampleTimeInfo
        '
        Me.lblSampleTimeInfo.AutoSize = True
        Me.lblSampleTimeInfo.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblSampleTimeInfo.Location = New System.Drawing.Point(52, 22)
        Me.lblSampleTimeInfo.Name = "lblSampleTimeInfo"
        Me.lblSampleTimeInfo.Size = New System.Drawing.Size(243, 13)
        Me.lblSampleTimeInfo.TabIndex = 10
        Me.lblSampleTimeInfo.Text = "Set the amount of time to measure particle counts."
        '
        'picSampleTime
        '
        Me.picSampleTime.Image = CType(resources.GetObject("picSampleTime.Image"), System.Drawing.Image)
        Me.picSampleTime.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.picSampleTime.Location = New System.Drawing.Point(12, 22)
        Me.picSampleTime.Name = "picSampleTime"
        Me.picSampleTime.Size = New System.Drawing.Size(32, 32)
        Me.picSampleTime.TabIndex = 9
        Me.picSampleTime.TabStop = False
        '
        'lblSampleTimeHeader
        '
        Me.lblSampleTimeHeader.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblSampleTimeHeader.Location = New System.Drawing.Point(4, 6)
        Me.lblSampleTimeHeader.Name = "lblSampleTimeHeader"
        Me.lblSampleTimeHeader.Size = New System.Drawing.Size(320, 16)
        Me.lblSampleTimeHeader.TabIndex = 8
        Me.lblSampleTimeHeader.Text = "Sample Time"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnCancel.Location = New System.Drawing.Point(244, 293)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 68
        Me.btnCancel.Text = "&Cancel"
        '
        'btnOK
        '
        Me.btnOK.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnOK.Location = New System.Drawing.Point(163, 293)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 67
        Me.btnOK.Text = "&OK"
        '
        'FormSetupDriverApexZ
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(328, 328)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.dtpHoldTime)
        Me.Controls.Add(Me.lblHoldTimeInfo)
        Me.Controls.Add(Me.picHoldTime)
        Me.Controls.Add(Me.lblHoldTimeHeader)
        Me.Controls.Add(Me.dtpSampleTime)
        Me.Controls.Add(Me.lblSampleTimeInfo)
        Me.Controls.Add(Me.picSampleTime)
        Me.Controls.Add(Me.lblSampleTimeHeader)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormSetupDriverApexZ"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Setup RtLorledorApexZ"
        CType(Me.picHoldTime, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picSampleTime, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents dtpHoldTime As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblHoldTimeInfo As System.Windows.Forms.Label
    Friend WithEvents picHoldTime As System.Windows.Forms.PictureBox
    Friend WithEvents lblHoldTimeHeader As Bribelio.WinForms.DividerLabel
    Friend WithEvents dtpSampleTime As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblSampleTimeInfo As System.Windows.Forms.Label
    Friend WithEvents picSampleTime As System.Windows.Forms.PictureBox
    Friend WithEvents lblSampleTimeHeader As Bribelio.WinForms.DividerLabel
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
End Class
