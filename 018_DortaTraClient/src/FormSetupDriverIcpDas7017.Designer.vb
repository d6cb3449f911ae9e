<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormSetupDriverIcpDas7017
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormSetupDriverIcpDas7017))
        Me.lblChannelsInfo = New System.Windows.Forms.Label()
        Me.picChannels = New System.Windows.Forms.PictureBox()
        Me.btnChannel4Setup = New System.Windows.Forms.Button()
        Me.txtChannel4 = New System.Windows.Forms.TextBox()
        Me.lblChannel4 = New System.Windows.Forms.Label()
        Me.btnChannel3Setup = New System.Windows.Forms.Button()
        Me.txtChannel3 = New System.Windows.Forms.TextBox()
        Me.lblChannel3 = New System.Windows.Forms.Label()
        Me.btnChannel2Setup = New System.Windows.Forms.Button()
        Me.txtChannel2 = New System.Windows.Forms.TextBox()
        Me.lblChannel2 = New System.Windows.Forms.Label()
        Me.btnChannel1Setup = New System.Windows.Forms.Button()
        Me.txtChannel1 = New System.Windows.Forms.TextBox()
        Me.lblChannel1 = New System.Windows.Forms.Label()
        Me.lblChannelsHeader = New Bribelio.WinForms.DividerLabel()
        Me.dtpSampleTime = New System.Windows.Forms.DateTimePicker()
        Me.lblSampleTimeInfo = New System.Windows.Forms.Label()
        Me.picSampleTime = New System.Windows.Forms.PictureBox()
        Me.lblSampleTimeHeader = New Bribelio.WinForms.DividerLabel()
        Me.btnChannel5Setup = New System.Windows.Forms.Button()
        Me.txtChannel5 = New System.Windows.Forms.TextBox()
        Me.lblChannel5 = New System.Windows.Forms.Label()
        Me.btnChannel6Setup = New System.Windows.Forms.Button()
        Me.txtChannel6 = New System.Windows.Forms.TextBox()
        Me.lblChannel6 = New System.Windows.Forms.Label()
        Me.btnChannel7Setup = New System.Windows.Forms.Button()
        Me.txtChannel7 = New System.Windows.Forms.TextBox()
        Me.lblChannel7 = New System.Windows.Forms.Label()
        Me.btnChannel8Setup = New System.Windows.Forms.Button()
        Me.txtChannel8 = New System.Windows.Forms.TextBox()
        Me.lblChannel8 = New System.Windows.Forms.Label()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnClearChannel1 = New System.Windows.Forms.Button()
        Me.btnClearChannel2 = New System.Windows.Forms.Button()
        Me.btnClearChannel3 = New System.Windows.Forms.Button()
        Me.btnClearChannel4 = New System.Windows.Forms.Button()
        Me.btnClearChannel5 = New System.Windows.Forms.Button()
        Me.btnClearChannel6 = New System.Windows.Forms.Button()
        Me.btnClearChannel7 = New System.Windows.Forms.Button()
        Me.btnClearChannel8 = New System.Windows.Forms.Button()
        CType(Me.picChannels, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picSampleTime, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblChannelsInfo
        '
        Me.lblChannelsInfo.AutoSize = True
        Me.lblChannelsInfo.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblChannelsInfo.Location = New System.Drawing.Point(60, 88)
        Me.lblChannelsInfo.Name = "lblChannelsInfo"
        Me.lblChannelsInfo.Size = New System.Drawing.Size(267, 13)
        Me.lblChannelsInfo.TabIndex = 38
        Me.lblChannelsInfo.Text = "Select the type of devices connected to each channel."
        '
        'picChannels
        '
        Me.picChannels.Image = CType(Images.AnalogChannel_32x32, System.Drawing.Image)
        Me.picChannels.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.picChannels.Location = New System.Drawing.Point(20, 88)
        Me.picChannels.Name = "picChannels"
        Me.picChannels.Size = New System.Drawing.Size(32, 32)
        Me.picChannels.TabIndex = 52
        Me.picChannels.TabStop = False
        '
        'btnChannel4Setup
        '
        Me.btnChannel4Setup.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnChannel4Setup.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnChannel4Setup.Location = New System.Drawing.Point(313, 190)
        Me.btnChannel4Setup.Name = "btnChannel4Setup"
        Me.btnChannel4Setup.Size = New System.Drawing.Size(20, 20)
        Me.btnChannel4Setup.TabIndex = 51
        Me.btnChannel4Setup.Text = "..."
        '
        'txtChannel4
        '
        Me.txtChannel4.Location = New System.Drawing.Point(121, 190)
        Me.txtChannel4.Name = "txtChannel4"
        Me.txtChannel4.ReadOnly = True
        Me.txtChannel4.Size = New System.Drawing.Size(192, 20)
        Me.txtChannel4.TabIndex = 50
        '
        'lblChannel4
        '
        Me.lblChannel4.AutoSize = True
        Me.lblChannel4.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblChannel4.Location = New System.Drawing.Point(57, 193)
        Me.lblChannel4.Name = "lblChannel4"
        Me.lblChannel4.Size = New System.Drawing.Size(61, 13)
        Me.lblChannel4.TabIndex = 49
        Me.lblChannel4.Text = "Channel 4 :"
        '
        'btnChannel3Setup
        '
        Me.btnChannel3Setup.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnChannel3Setup.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnChannel3Setup.Location = New System.Drawing.Point(313, 164)
        Me.btnChannel3Setup.Name = "btnChannel3Setup"
        Me.btnChannel3Setup.Size = New System.Drawing.Size(20, 20)
        Me.btnChannel3Setup.TabIndex = 48
        Me.btnChannel3Setup.Text = "..."
        '
        'txtChannel3
        '
        Me.txtChannel3.Location = New System.Drawing.Point(121, 164)
        Me.txtChannel3.Name = "txtChannel3"
        Me.txtChannel3.ReadOnly = True
        Me.txtChannel3.Size = New System.Drawing.Size(192, 20)
        Me.txtChannel3.TabIndex = 47
        '
        'lblChannel3
        '
        Me.lblChannel3.AutoSize = True
        Me.lblChannel3.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblChannel3.Location = New System.Drawing.Point(57, 167)
        Me.lblChannel3.Name = "lblChannel3"
        Me.lblChannel3.Size = New System.Drawing.Size(61, 13)
        Me.lblChannel3.TabIndex = 46
        Me.lblChannel3.Text = "Channel 3 :"
        '
        'btnChannel2Setup
        '
        Me.btnChannel2Setup.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnChannel2Setup.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnChannel2Setup.Location = New System.Drawing.Point(313, 138)
        Me.btnChannel2Setup.Name = "btnChannel2Setup"
        Me.btnChannel2Setup.Size = New System.Drawing.Size(20, 20)
        Me.btnChannel2Setup.TabIndex = 45
        Me.btnChannel2Setup.Text = "..."
        '
        'txtChannel2
        '
        Me.txtChannel2.Location = New System.Drawing.Point(121, 138)
        Me.txtChannel2.Name = "txtChannel2"
        Me.txtChannel2.ReadOnly = True
        Me.txtChannel2.Size = New System.Drawing.Size(192, 20)
        Me.txtChannel2.TabIndex = 44
        '
        'lblChannel2
        '
        Me.lblChannel2.AutoSize = True
        Me.lblChannel2.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblChannel2.Location = New System.Drawing.Point(57, 141)
        Me.lblChannel2.Name = "lblChannel2"
        Me.lblChannel2.Size = New System.Drawing.Size(61, 13)
        Me.lblChannel2.TabIndex = 42
        Me.lblChannel2.Text = "Channel 2 :"
        '
        'btnChannel1Setup
        '
        Me.btnChannel1Setup.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnChannel1Setup.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnChannel1Setup.Location = New System.Drawing.Point(313, 112)
        Me.btnChannel1Setup.Name = "btnChannel1Setup"
        Me.btnChannel1Setup.Size = New System.Drawing.Size(20, 20)
        Me.btnChannel1Setup.TabIndex = 41
        Me.btnChannel1Setup.Text = "..."
        '
        'txtChannel1
        '
        Me.txtChannel1.Location = New System.Drawing.Point(121, 112)
        Me.txtChannel1.Name = "txtChannel1"
        Me.txtChannel1.ReadOnly = True
        Me.txtChannel1.Size = New System.Drawing.Size(192, 20)
        Me.txtChannel1.TabIndex = 40
        '
        'lblChannel1
        '
        Me.lblChannel1.AutoSize = True
        Me.lblChannel1.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblChannel1.Location = New System.Drawing.Point(57, 115)
        Me.lblChannel1.Name = "lblChannel1"
        Me.lblChannel1.Size = New System.Drawing.Size(61, 13)
        Me.lblChannel1.TabIndex = 39
        Me.lblChannel1.Text = "Channel 1 :"
        '
        'lblChannelsHeader
        '
        Me.lblChannelsHeader.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblChannelsHeader.Location = New System.Drawing.Point(12, 72)
        Me.lblChannelsHeader.Name = "lblChannelsHeader"
        Me.lblChannelsHeader.Size = New System.Drawing.Size(336, 16)
        Me.lblChannelsHeader.TabIndex = 37
        Me.lblChannelsHeader.Text = "Channels"
        '
        'dtpSampleTime
        '
        Me.dtpSampleTime.CustomFormat = "HH:mm:ss"
        Me.dtpSampleTime.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpSampleTime.Location = New System.Drawing.Point(252, 49)
        Me.dtpSampleTime.Name = "dtpSampleTime"
        Me.dtpSampleTime.ShowUpDown = True
        Me.dtpSampleTime.Size = New System.Drawing.Size(88, 20)
        Me.dtpSampleTime.TabIndex = 36
        '
        'lblSampleTimeInfo
        '
        Me.lblSampleTimeInfo.AutoSize = True
        Me.lblSampleTimeInfo.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblSampleTimeInfo.Location = New System.Drawing.Point(60, 25)
        Me.lblSampleTimeInfo.Name = "lblSampleTimeInfo"
        Me.lblSampleTimeInfo.Size = New System.Drawing.Size(265, 13)
        Me.lblSampleTimeInfo.TabIndex = 35
        Me.lblSampleTimeInfo.Text = "Set the amount of time to wait between measurements."
        '
        'picSampleTime
        '
        Me.picSampleTime.Image = CType(resources.GetObject("picSampleTime.Image"), System.Drawing.Image)
        Me.picSampleTime.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.picSampleTime.Location = New System.Drawing.Point(20, 25)
        Me.picSampleTime.Name = "picSampleTime"
        Me.picSampleTime.Size = New System.Drawing.Size(32, 32)
        Me.picSampleTime.TabIndex = 43
        Me.picSampleTime.TabStop = False
        '
        'lblSampleTimeHeader
        '
        Me.lblSampleTimeHeader.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblSampleTimeHeader.Location = New System.Drawing.Point(12, 9)
        Me.lblSampleTimeHeader.Name = "lblSampleTimeHeader"
        Me.lblSampleTimeHeader.Size = New System.Drawing.Size(336, 16)
        Me.lblSampleTimeHeader.TabIndex = 34
        Me.lblSampleTimeHeader.Text = "Sample Time"
        '
        'btnChannel5Setup
        '
        Me.btnChannel5Setup.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnChannel5Setup.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnChannel5Setup.Location = New System.Drawing.Point(313, 216)
        Me.btnChannel5Setup.Name = "btnChannel5Setup"
        Me.btnChannel5Setup.Size = New System.Drawing.Size(20, 20)
        Me.btnChannel5Setup.TabIndex = 55
        Me.btnChannel5Setup.Text = "..."
        '
        'txtChannel5
        '
        Me.txtChannel5.Location = New System.Drawing.Point(121, 216)
        Me.txtChannel5.Name = "txtChannel5"
        Me.txtChannel5.ReadOnly = True
        Me.txtChannel5.Size = New System.Drawing.Size(192, 20)
        Me.txtChannel5.TabIndex = 54
        '
        'lblChannel5
        '
        Me.lblChannel5.AutoSize = True
        Me.lblChannel5.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblChannel5.Location = New System.Drawing.Point(57, 219)
        Me.lblChannel5.Name = "lblChannel5"
        Me.lblChannel5.Size = New System.Drawing.Size(61, 13)
        Me.lblChannel5.TabIndex = 53
        Me.lblChannel5.Text = "Channel 5 :"
        '
        'btnChannel6Setup
        '
        Me.btnChannel6Setup.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnChannel6Setup.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnChannel6Setup.Location = New System.Drawing.Point(313, 242)
        Me.btnChannel6Setup.Name = "btnChannel6Setup"
        Me.btnChannel6Setup.Size = New System.Drawing.Size(20, 20)
        Me.btnChannel6Setup.TabIndex = 58
        Me.btnChannel6Setup.Text = "..."
        '
        'txtChannel6
        '
        Me.txtChannel6.Location = New System.Drawing.Point(121, 242)
        Me.txtChannel6.Name = "txtChannel6"
        Me.txtChannel6.ReadOnly = True
        Me.txtChannel6.Size = New System.Drawing.Size(192, 20)
        Me.txtChannel6.TabIndex = 57
        '
        'lblChannel6
        '
        Me.lblChannel6.AutoSize = True
        Me.lblChannel6.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblChannel6.Location = New System.Drawing.Point(57, 245)
        Me.lblChannel6.Name = "lblChannel6"
        Me.lblChannel6.Size = New System.Drawing.Size(61, 13)
        Me.lblChannel6.TabIndex = 56
        Me.lblChannel6.Text = "Channel 6 :"
        '
        'btnChannel7Setup
        '
        Me.btnChannel7Setup.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnChannel7Setup.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnChannel7Setup.Location = New System.Drawing.Point(313, 268)
        Me.btnChannel7Setup.Name = "btnChannel7Setup"
        Me.btnChannel7Setup.Size = New System.Drawing.Size(20, 20)
        Me.btnChannel7Setup.TabIndex = 61
        Me.btnChannel7Setup.Text = "..."
        '
        'txtChannel7
        '
        Me.txtChannel7.Location = New System.Drawing.Point(121, 268)
        Me.txtChannel7.Name = "txtChannel7"
        Me.txtChannel7.ReadOnly = True
        Me.txtChannel7.Size = New System.Drawing.Size(192, 20)
        Me.txtChannel7.TabIndex = 60
        '
        'lblChannel7
        '
        Me.lblChannel7.AutoSize = True
        Me.lblChannel7.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblChannel7.Location = New System.Drawing.Point(57, 271)
        Me.lblChannel7.Name = "lblChannel7"
        Me.lblChannel7.Size = New System.Drawing.Size(61, 13)
        Me.lblChannel7.TabIndex = 59
        Me.lblChannel7.Text = "Channel 7 :"
        '
        'btnChannel8Setup
        '
        Me.btnChannel8Setup.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnChannel8Setup.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnChannel8Setup.Location = New System.Drawing.Point(313, 294)
        Me.btnChannel8Setup.Name = "btnChannel8Setup"
        Me.btnChannel8Setup.Size = New System.Drawing.Size(20, 20)
        Me.btnChannel8Setup.TabIndex = 64
        Me.btnChannel8Setup.Text = "..."
        '
        'txtChannel8
        '
        Me.txtChannel8.Location = New System.Drawing.Point(121, 294)
        Me.txtChannel8.Name = "txtChannel8"
        Me.txtChannel8.ReadOnly = True
        Me.txtChannel8.Size = New System.Drawing.Size(192, 20)
        Me.txtChannel8.TabIndex = 63
        '
        'lblChannel8
        '
        Me.lblChannel8.AutoSize = True
        Me.lblChannel8.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblChannel8.Location = New System.Drawing.Point(57, 297)
        Me.lblChannel8.Name = "lblChannel8"
        Me.lblChannel8.Size = New System.Drawing.Size(61, 13)
        Me.lblChannel8.TabIndex = 62
        Me.lblChannel8.Text = "Channel 8 :"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnCancel.Location = New System.Drawing.Point(273, 322)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 66
        Me.btnCancel.Text = "&Cancel"
        '
        'btnOK
        '
        Me.btnOK.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnOK.Location = New System.Drawing.Point(192, 322)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 65
        Me.btnOK.Text = "&OK"
        '
        'btnClearChannel1
        '
        Me.btnClearChannel1.BackColor = System.Drawing.Color.Transparent
        Me.btnClearChannel1.BackgroundImage = CType(Images.OverlayDisabled_16x16, System.Drawing.Image)
        Me.btnClearChannel1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.btnClearChannel1.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnClearChannel1.Location = New System.Drawing.Point(333, 112)
        Me.btnClearChannel1.Name = "btnClearChannel1"
        Me.btnClearChannel1.Size = New System.Drawing.Size(20, 20)
        Me.btnClearChannel1.TabIndex = 67
        Me.btnClearChannel1.UseVisualStyleBackColor = False
        '
        'btnClearChannel2
        '
        Me.btnClearChannel2.BackColor = System.Drawing.Color.Transparent
        Me.btnClearChannel2.BackgroundImage = CType(Images.OverlayDisabled_16x16, System.Drawing.Image)
        Me.btnClearChannel2.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.btnClearChannel2.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnClearChannel2.Location = New System.Drawing.Point(333, 138)
        Me.btnClearChannel2.Name = "btnClearChannel2"
        Me.btnClearChannel2.Size = New System.Drawing.Size(20, 20)
        Me.btnClearChannel2.TabIndex = 68
        Me.btnClearChannel2.UseVisualStyleBackColor = False
        '
        'btnClearChannel3
        '
        Me.btnClearChannel3.BackColor = System.Drawing.Color.Transparent
        Me.btnClearChannel3.BackgroundImage = CType(Images.OverlayDisabled_16x16, System.Drawing.Image)
        Me.btnClearChannel3.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.btnClearChannel3.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnClearChannel3.Location = New System.Drawing.Point(333, 164)
        Me.btnClearChannel3.Name = "btnClearChannel3"
        Me.btnClearChannel3.Size = New System.Drawing.Size(20, 20)
        Me.btnClearChannel3.TabIndex = 69
        Me.btnClearChannel3.UseVisualStyleBackColor = False
        '
        'btnClearChannel4
        '
        Me.btnClearChannel4.BackColor = System.Drawing.Color.Transparent
        Me.btnClearChannel4.BackgroundImage = CType(Images.OverlayDisabled_16x16, System.Drawing.Image)
        Me.btnClearChannel4.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.btnClearChannel4.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnClearChannel4.Location = New System.Drawing.Point(333, 190)
        Me.btnClearChannel4.Name = "btnClearChannel4"
        Me.btnClearChannel4.Size = New System.Drawing.Size(20, 20)
        Me.btnClearChannel4.TabIndex = 70
        Me.btnClearChannel4.UseVisualStyleBackColor = False
        '
        'btnClearChannel5
        '
        Me.btnClearChannel5.BackColor = System.Drawing.Color.Transparent
        Me.btnClearChannel5.BackgroundImage = CType(Images.OverlayDisabled_16x16, System.Drawing.Image)
        Me.btnClearChannel5.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.btnClearChannel5.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnClearChannel5.Location = New System.Drawing.Point(333, 216)
        Me.btnClearChannel5.Name = "btnClearChannel5"
        Me.btnClearChannel5.Size = New System.Drawing.Size(20, 20)
        Me.btnClearChannel5.TabIndex = 71
        Me.btnClearChannel5.UseVisualStyleBackColor = False
        '
        'btnClearChannel6
        '
        Me.btnClearChannel6.BackColor = System.Drawing.Color.Transparent
        Me.btnClearChannel6.BackgroundImage = CType(Images.OverlayDisabled_16x16, System.Drawing.Image)
        Me.btnClearChannel6.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.btnClearChannel6.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnClearChannel6.Location = New System.Drawing.Point(333, 242)
        Me.btnClearChannel6.Name = "btnClearChannel6"
        Me.btnClearChannel6.Size = New System.Drawing.Size(20, 20)
        Me.btnClearChannel6.TabIndex = 72
        Me.btnClearChannel6.UseVisualStyleBackColor = False
        '
        'btnClearChannel7
        '
        Me.btnClearChannel7.BackColor = System.Drawing.Color.Transparent
        Me.btnClearChannel7.BackgroundImage = CType(Images.OverlayDisabled_16x16, System.Drawing.Image)
        Me.btnClearChannel7.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.btnClearChannel7.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnClearChannel7.Location = New System.Drawing.Point(333, 268)
        Me.btnClearChannel7.Name = "btnClearChannel7"
        Me.btnClearChannel7.Size = New System.Drawing.Size(20, 20)
        Me.btnClearChannel7.TabIndex = 73
        Me.btnClearChannel7.UseVisualStyleBackColor = False
        '
        'btnClearChannel8
        '
        Me.btnClearChannel8.BackColor = System.Drawing.Color.Transparent
        Me.btnClearChannel8.BackgroundImage = CType(Images.OverlayDisabled_16x16, System.Drawing.Image)
        Me.btnClearChannel8.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.btnClearChannel8.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnClearChannel8.Location = New System.Drawing.Point(333, 294)
        Me.btnClearChannel8.Name = "btnClearChannel8"
        Me.btnClearChannel8.Size = New System.Drawing.Size(20, 20)
        Me.btnClearChannel8.TabIndex = 74
        Me.btnClearChannel8.UseVisualStyleBackColor = False
        '
        'FormSetupDriverIcpDas7017
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(360, 357)
        Me.Controls.Add(Me.btnClearChannel8)
        Me.Controls.Add(Me.btnClearChannel7)
        Me.Controls.Add(Me.btnClearChannel6)
        Me.Controls.Add(Me.btnClearChannel5)
        Me.Controls.Add(Me.btnClearChannel4)
        Me.Controls.Add(Me.btnClearChannel3)
        Me.Controls.Add(Me.btnClearChannel2)
        Me.Controls.Add(Me.btnClearChannel1)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnChannel8Setup)
        Me.Controls.Add(Me.txtChannel8)
        Me.Controls.Add(Me.lblChannel8)
        Me.Controls.Add(Me.btnChannel7Setup)
        Me.Controls.Add(Me.txtChannel7)
        Me.Controls.Add(Me.lblChannel7)
        Me.Controls.Add(Me.btnChannel6Setup)
        Me.Controls.Add(Me.txtChannel6)
        Me.Controls.Add(Me.lblChannel6)
        Me.Controls.Add(Me.btnChannel5Setup)
        Me.Controls.Add(Me.txtChannel5)
        Me.Controls.Add(Me.lblChannel5)
        Me.Controls.Add(Me.lblChannelsInfo)
        Me.Controls.Add(Me.picChannels)
        Me.Controls.Add(Me.btnChannel4Setup)
        Me.Controls.Add(Me.txtChannel4)
        Me.Controls.Add(Me.lblChannel4)
        Me.Controls.Add(Me.btnChannel3Setup)
        Me.Controls.Add(Me.txtChannel3)
        Me.Controls.Add(Me.lblChannel3)
        Me.Controls.Add(Me.btnChannel2Setup)
        Me.Controls.Add(Me.txtChannel2)
        Me.Controls.Add(Me.lblChannel2)
        Me.Controls.Add(Me.btnChannel1Setup)
        Me.Controls.Add(Me.txtChannel1)
        Me.Controls.Add(Me.lblChannel1)
        Me.Controls.Add(Me.lblChannelsHeader)
        Me.Controls.Add(Me.dtpSampleTime)
        Me.Controls.Add(Me.lblSampleTimeInfo)
        Me.Controls.Add(Me.picSampleTime)
        Me.Controls.Add(Me.lblSampleTimeHeader)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormSetupDriverIcpDas7017"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Setup ICP Das 7017"
        CType(Me.picChannels, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picSampleTime, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblChannelsInfo As System.Windows.Forms.Label
    Friend WithEvents picChannels As System.Windows.Forms.PictureBox
    Friend WithEvents btnChannel4Setup As System.Windows.Forms.Button
    Friend WithEvents txtChannel4 As System.Windows.Forms.TextBox
    Friend WithEvents lblChannel4 As System.Windows.Forms.Label
    Friend WithEvents btnChannel3Setup As System.Windows.Forms.Button
    Friend WithEvents txtChannel3 As System.Windows.Forms.TextBox
    Friend WithEvents lblChannel3 As System.Windows.Forms.Label
    Friend WithEvents btnChannel2Setup As System.Windows.Forms.Button
    Friend WithEvents txtChannel2 As System.Windows.Forms.TextBox
    Friend WithEvents lblChannel2 As System.Windows.Forms.Label
    Friend WithEvents btnChannel1Setup As System.Windows.Forms.Button
    Friend WithEvents txtChannel1 As System.Windows.Forms.TextBox
    Friend WithEvents lblChannel1 As System.Windows.Forms.Label
    Friend WithEvents lblChannelsHeader As Bribelio.WinForms.DividerLabel
    Friend WithEvents dtpSampleTime As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblSampleTimeInfo As System.Windows.Forms.Label
    Friend WithEvents picSampleTime As System.Windows.Forms.PictureBox
    Friend WithEvents lblSampleTimeHeader As Bribelio.WinForms.DividerLabel
    Friend WithEvents btnChannel5Setup As System.Windows.Forms.Button
    Friend WithEvents txtChannel5 As System.Windows.Forms.TextBox
    Friend WithEvents lblChannel5 As System.Windows.Forms.Label
    Friend WithEvents btnChannel6Setup As System.Windows.Forms.Button
    Friend WithEvents txtChannel6 As System.Windows.Forms.TextBox
    Friend WithEvents lblChannel6 As System.Windows.Forms.Label
    Friend WithEvents btnChannel7Setup As System.Windows.Forms.Button
    Friend WithEvents txtChannel7 As System.Windows.Forms.TextBox
    Friend WithEvents lblChannel7 As System.Windows.Forms.Label
    Friend WithEvents btnChannel8Setup As System.Windows.Forms.Button
    Friend WithEvents txtChannel8 As System.Windows.Forms.TextBox
    Friend WithEvents lblChannel8 As System.Windows.Forms.Label
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnClearChannel1 As System.Windows.Forms.Button
    Friend WithEvents btnClearChannel2 As System.Windows.Forms.Button
    Friend WithEvents btnClearChannel3 As System.Windows.Forms.Button
    Friend WithEvents btnClearChannel4 As System.Windows.Forms.Button
    Friend WithEvents btnClearChannel5 As System.Windows.Forms.Button
    Friend WithEvents btnClearChannel6 As System.Windows.Forms.Button
    Friend WithEvents btnClearChannel7 As System.Windows.Forms.Button
    Friend WithEvents btnClearChannel8 As System.Windows.Forms.Button
End Class
