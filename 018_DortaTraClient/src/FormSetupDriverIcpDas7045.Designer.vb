<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FormSetupDriverIcpDas7045
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormSetupDriverIcpDas7045))
        Me.btnRelay16Clear = New System.Windows.Forms.Button()
        Me.btnRelay15Clear = New System.Windows.Forms.Button()
        Me.btnRelay14Clear = New System.Windows.Forms.Button()
        Me.btnRelay13Clear = New System.Windows.Forms.Button()
        Me.btnRelay16Setup = New System.Windows.Forms.Button()
        Me.btnRelay15Setup = New System.Windows.Forms.Button()
        Me.btnRelay14Setup = New System.Windows.Forms.Button()
        Me.btnRelay13Setup = New System.Windows.Forms.Button()
        Me.txtRelay16 = New System.Windows.Forms.TextBox()
        Me.txtRelay15 = New System.Windows.Forms.TextBox()
        Me.txtRelay14 = New System.Windows.Forms.TextBox()
        Me.txtRelay13 = New System.Windows.Forms.TextBox()
        Me.lblRelay16 = New System.Windows.Forms.Label()
        Me.lblRelay15 = New System.Windows.Forms.Label()
        Me.lblRelay14 = New System.Windows.Forms.Label()
        Me.lblRelay13 = New System.Windows.Forms.Label()
        Me.btnRelay12Clear = New System.Windows.Forms.Button()
        Me.btnRelay11Clear = New System.Windows.Forms.Button()
        Me.btnRelay10Clear = New System.Windows.Forms.Button()
        Me.btnRelay9Clear = New System.Windows.Forms.Button()
        Me.btnRelay12Setup = New System.Windows.Forms.Button()
        Me.btnRelay11Setup = New System.Windows.Forms.Button()
        Me.btnRelay10Setup = New System.Windows.Forms.Button()
        Me.btnRelay9Setup = New System.Windows.Forms.Button()
        Me.txtRelay12 = New System.Windows.Forms.TextBox()
        Me.txtRelay11 = New System.Windows.Forms.TextBox()
        Me.txtRelay10 = New System.Windows.Forms.TextBox()
        Me.txtRelay9 = New System.Windows.Forms.TextBox()
        Me.lblRelay12 = New System.Windows.Forms.Label()
        Me.lblRelay11 = New System.Windows.Forms.Label()
        Me.lblRelay10 = New System.Windows.Forms.Label()
        Me.lblRelay9 = New System.Windows.Forms.Label()
        Me.btnRelay8Clear = New System.Windows.Forms.Button()
        Me.btnRelay7Clear = New System.Windows.Forms.Button()
        Me.btnRelay6Clear = New System.Windows.Forms.Button()
        Me.btnRelay5Clear = New System.Windows.Forms.Button()
        Me.btnRelay8Setup = New System.Windows.Forms.Button()
        Me.btnRelay7Setup = New System.Windows.Forms.Button()
        Me.btnRelay6Setup = New System.Windows.Forms.Button()
        Me.btnRelay5Setup = New System.Windows.Forms.Button()
        Me.txtRelay8 = New System.Windows.Forms.TextBox()
        Me.txtRelay7 = New System.Windows.Forms.TextBox()
        Me.txtRelay6 = New System.Windows.Forms.TextBox()
        Me.txtRelay5 = New System.Windows.Forms.TextBox()
        Me.lblRelay8 = New System.Windows.Forms.Label()
        Me.lblRelay7 = New System.Windows.Forms.Label()
        Me.lblRelay6 = New System.Windows.Forms.Label()
        Me.lblRelay5 = New System.Windows.Forms.Label()
        Me.btnRelay4Clear = New System.Windows.Forms.Button()
        Me.btnRelay3Clear = New System.Windows.Forms.Button()
        Me.btnRelay2Clear = New System.Windows.Forms.Button()
        Me.btnRelay1Clear = New System.Windows.Forms.Button()
        Me.btnRelay4Setup = New System.Windows.Forms.Button()
        Me.btnRelay3Setup = New System.Windows.Forms.Button()
        Me.btnRelay2Setup = New System.Windows.Forms.Button()
        Me.btnRelay1Setup = New System.Windows.Forms.Button()
        Me.txtRelay4 = New System.Windows.Forms.TextBox()
        Me.txtRelay3 = New System.Windows.Forms.TextBox()
        Me.txtRelay2 = New System.Windows.Forms.TextBox()
        Me.txtRelay1 = New System.Windows.Forms.TextBox()
        Me.picRelay = New System.Windows.Forms.PictureBox()
        Me.lblRelayInfo = New System.Windows.Forms.Label()
        Me.lblRelay4 = New System.Windows.Forms.Label()
        Me.lblRelay3 = New System.Windows.Forms.Label()
        Me.lblRelay2 = New System.Windows.Forms.Label()
        Me.lblRelay1 = New System.Windows.Forms.Label()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.WatchdogBox = New System.Windows.Forms.CheckBox()
        Me.LabelSafePowerOnValues = New System.Windows.Forms.Label()
        Me.CheckBoxSafePowerOn1 = New System.Windows.Forms.CheckBox()
        Me.CheckBoxSafePowerOn2 = New System.Windows.Forms.CheckBox()
        Me.CheckBoxSafePowerOn3 = New System.Windows.Forms.CheckBox()
        Me.CheckBoxSafePowerOn4 = New System.Windows.Forms.CheckBox()
        Me.CheckBoxSafePowerOn5 = New System.Windows.Forms.CheckBox()
        Me.CheckBoxSafePowerOn6 = New System.Windows.Forms.CheckBox()
        Me.CheckBoxSafePowerOn7 = New System.Windows.Forms.CheckBox()
        Me.CheckBoxSafePowerOn8 = New System.Windows.Forms.CheckBox()
        Me.CheckBoxSafePowerOn9 = New System.Windows.Forms.CheckBox()
        Me.CheckBoxSafePowerOn10 = New System.Windows.Forms.CheckBox()
        Me.CheckBoxSafePowerOn11 = New System.Windows.Forms.CheckBox()
        Me.CheckBoxSafePowerOn12 = New System.Windows.Forms.CheckBox()
        Me.CheckBoxSafePowerOn13 = New System.Windows.Forms.CheckBox()
        Me.CheckBoxSafePowerOn14 = New System.Windows.Forms.CheckBox()
        Me.CheckBoxSafePowerOn15 = New System.Windows.Forms.CheckBox()
        Me.CheckBoxSafePowerOn16 = New System.Windows.Forms.CheckBox()
        CType(Me.picRelay, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnRelay16Clear
        '
        Me.btnRelay16Clear.Image = CType(resources.GetObject("btnRelay16Clear.Image"), System.Drawing.Image)
        Me.btnRelay16Clear.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnRelay16Clear.Location = New System.Drawing.Point(329, 393)
        Me.btnRelay16Clear.Name = "btnRelay16Clear"
        Me.btnRelay16Clear.Size = New System.Drawing.Size(20, 20)
        Me.btnRelay16Clear.TabIndex = 83
        Me.btnRelay16Clear.UseVisualStyleBackColor = True
        '
        'btnRelay15Clear
        '
        Me.btnRelay15Clear.Image = CType(resources.GetObject("btnRelay15Clear.Image"), System.Drawing.Image)
        Me.btnRelay15Clear.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnRelay15Clear.Location = New System.Drawing.Point(329, 369)
        Me.btnRelay15Clear.Name = "btnRelay15Clear"
        Me.btnRelay15Clear.Size = New System.Drawing.Size(20, 20)
        Me.btnRelay15Clear.TabIndex = 79
        Me.btnRelay15Clear.UseVisualStyleBackColor = True
        '
        'btnRelay14Clear
        '
        Me.btnRelay14Clear.Image = CType(resources.GetObject("btnRelay14Clear.Image"), System.Drawing.Image)
        Me.btnRelay14Clear.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnRelay14Clear.Location = New System.Drawing.Point(329, 344)
        Me.btnRelay14Clear.Name = "btnRelay14Clear"
        Me.btnRelay14Clear.Size = New System.Drawing.Size(20, 20)
        Me.btnRelay14Clear.TabIndex = 75
        Me.btnRelay14Clear.UseVisualStyleBackColor = True
        '
        'btnRelay13Clear
        '
        Me.btnRelay13Clear.Image = CType(resources.GetObject("btnRelay13Clear.Image"), System.Drawing.Image)
        Me.btnRelay13Clear.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnRelay13Clear.Location = New System.Drawing.Point(329, 320)
        Me.btnRelay13Clear.Name = "btnRelay13Clear"
        Me.btnRelay13Clear.Size = New System.Drawing.Size(20, 20)
        Me.btnRelay13Clear.TabIndex = 71
        Me.btnRelay13Clear.UseVisualStyleBackColor = True
        '
        'btnRelay16Setup
        '
        Me.btnRelay16Setup.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnRelay16Setup.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnRelay16Setup.Location = New System.Drawing.Point(311, 393)
        Me.btnRelay16Setup.Name = "btnRelay16Setup"
        Me.btnRelay16Setup.Size = New System.Drawing.Size(20, 20)
        Me.btnRelay16Setup.TabIndex = 82
        Me.btnRelay16Setup.Text = "..."
        Me.btnRelay16Setup.UseVisualStyleBackColor = True
        '
        'btnRelay15Setup
        '
        Me.btnRelay15Setup.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnRelay15Setup.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnRelay15Setup.Location = New System.Drawing.Point(311, 369)
        Me.btnRelay15Setup.Name = "btnRelay15Setup"
        Me.btnRelay15Setup.Size = New System.Drawing.Size(20, 20)
        Me.btnRelay15Setup.TabIndex = 78
        Me.btnRelay15Setup.Text = "..."
        Me.btnRelay15Setup.UseVisualStyleBackColor = True
        '
        'btnRelay14Setup
        '
        Me.btnRelay14Setup.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnRelay14Setup.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnRelay14Setup.Location = New System.Drawing.Point(311, 344)
        Me.btnRelay14Setup.Name = "btnRelay14Setup"
        Me.btnRelay14Setup.Size = New System.Drawing.Size(20, 20)
        Me.btnRelay14Setup.TabIndex = 74
        Me.btnRelay14Setup.Text = "..."
        Me.btnRelay14Setup.UseVisualStyleBackColor = True
        '
        'btnRelay13Setup
        '
        Me.btnRelay13Setup.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnRelay13Setup.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnRelay13Setup.Location = New System.Drawing.Point(311, 320)
        Me.btnRelay13Setup.Name = "btnRelay13Setup"
        Me.btnRelay13Setup.Size = New System.Drawing.Size(20, 20)
        Me.btnRelay13Setup.TabIndex = 70
        Me.btnRelay13Setup.Text = "..."
        Me.btnRelay13Setup.UseVisualStyleBackColor = True
        '
        'txtRelay16
        '
        Me.txtRelay16.Location = New System.Drawing.Point(65, 395)
        Me.txtRelay16.Name = "txtRelay16"
        Me.txtRelay16.ReadOnly = True
        Me.txtRelay16.Size = New System.Drawing.Size(245, 20)
        Me.txtRelay16.TabIndex = 81
        '
        'txtRelay15
        '
        Me.txtRelay15.Location = New System.Drawing.Point(65, 370)
        Me.txtRelay15.Name = "txtRelay15"
        Me.txtRelay15.ReadOnly = True
        Me.txtRelay15.Size = New System.Drawing.Size(245, 20)
        Me.txtRelay15.TabIndex = 77
        '
        'txtRelay14
        '
        Me.txtRelay14.Location = New System.Drawing.Point(65, 346)
        Me.txtRelay14.Name = "txtRelay14"
        Me.txtRelay14.ReadOnly = True
        Me.txtRelay14.Size = New System.Drawing.Size(245, 20)
        Me.txtRelay14.TabIndex = 73
        '
        'txtRelay13
        '
        Me.txtRelay13.Location = New System.Drawing.Point(65, 322)
        Me.txtRelay13.Name = "txtRelay13"
        Me.txtRelay13.ReadOnly = True
        Me.txtRelay13.Size = New System.Drawing.Size(245, 20)
        Me.txtRelay13.TabIndex = 69
        '
        'lblRelay16
        '
        Me.lblRelay16.AutoSize = True
        Me.lblRelay16.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblRelay16.Location = New System.Drawing.Point(9, 398)
        Me.lblRelay16.Name = "lblRelay16"
        Me.lblRelay16.Size = New System.Drawing.Size(55, 13)
        Me.lblRelay16.TabIndex = 80
        Me.lblRelay16.Text = "Relay 16 :"
        '
        'lblRelay15
        '
        Me.lblRelay15.AutoSize = True
        Me.lblRelay15.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblRelay15.Location = New System.Drawing.Point(9, 374)
        Me.lblRelay15.Name = "lblRelay15"
        Me.lblRelay15.Size = New System.Drawing.Size(55, 13)
        Me.lblRelay15.TabIndex = 76
        Me.lblRelay15.Text = "Relay 15 :"
        '
        'lblRelay14
        '
        Me.lblRelay14.AutoSize = True
        Me.lblRelay14.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblRelay14.Location = New System.Drawing.Point(9, 348)
        Me.lblRelay14.Name = "lblRelay14"
        Me.lblRelay14.Size = New System.Drawing.Size(55, 13)
        Me.lblRelay14.TabIndex = 72
        Me.lblRelay14.Text = "Relay 14 :"
        '
        'lblRelay13
        '
        Me.lblRelay13.AutoSize = True
        Me.lblRelay13.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblRelay13.Location = New System.Drawing.Point(9, 324)
        Me.lblRelay13.Name = "lblRelay13"
        Me.lblRelay13.Size = New System.Drawing.Size(55, 13)
        Me.lblRelay13.TabIndex = 68
        Me.lblRelay13.Text = "Relay 13 :"
        '
        'btnRelay12Clear
        '
        Me.btnRelay12Clear.Image = CType(resources.GetObject("btnRelay12Clear.Image"), System.Drawing.Image)
        Me.btnRelay12Clear.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnRelay12Clear.Location = New System.Drawing.Point(329, 298)
        Me.btnRelay12Clear.Name = "btnRelay12Clear"
        Me.btnRelay12Clear.Size = New System.Drawing.Size(20, 20)
        Me.btnRelay12Clear.TabIndex = 67
        Me.btnRelay12Clear.UseVisualStyleBackColor = True
        '
        'btnRelay11Clear
        '
        Me.btnRelay11Clear.Image = CType(resources.GetObject("btnRelay11Clear.Image"), System.Drawing.Image)
        Me.btnRelay11Clear.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnRelay11Clear.Location = New System.Drawing.Point(329, 274)
        Me.btnRelay11Clear.Name = "btnRelay11Clear"
        Me.btnRelay11Clear.Size = New System.Drawing.Size(20, 20)
        Me.btnRelay11Clear.TabIndex = 63
        Me.btnRelay11Clear.UseVisualStyleBackColor = True
        '
        'btnRelay10Clear
        '
        Me.btnRelay10Clear.Image = CType(resources.GetObject("btnRelay10Clear.Image"), System.Drawing.Image)
        Me.btnRelay10Clear.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnRelay10Clear.Location = New System.Drawing.Point(329, 249)
        Me.btnRelay10Clear.Name = "btnRelay10Clear"
        Me.btnRelay10Clear.Size = New System.Drawing.Size(20, 20)
        Me.btnRelay10Clear.TabIndex = 59
        Me.btnRelay10Clear.UseVisualStyleBackColor = True
        '
        'btnRelay9Clear
        '
        Me.btnRelay9Clear.Image = CType(resources.GetObject("btnRelay9Clear.Image"), System.Drawing.Image)
        Me.btnRelay9Clear.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnRelay9Clear.Location = New System.Drawing.Point(329, 225)
        Me.btnRelay9Clear.Name = "btnRelay9Clear"
        Me.btnRelay9Clear.Size = New System.Drawing.Size(20, 20)
        Me.btnRelay9Clear.TabIndex = 55
        Me.btnRelay9Clear.UseVisualStyleBackColor = True
        '
        'btnRelay12Setup
        '
        Me.btnRelay12Setup.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnRelay12Setup.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnRelay12Setup.Location = New System.Drawing.Point(311, 298)
        Me.btnRelay12Setup.Name = "btnRelay12Setup"
        Me.btnRelay12Setup.Size = New System.Drawing.Size(20, 20)
        Me.btnRelay12Setup.TabIndex = 66
        Me.btnRelay12Setup.Text = "..."
        Me.btnRelay12Setup.UseVisualStyleBackColor = True
        '
        'btnRelay11Setup
        '
        Me.btnRelay11Setup.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnRelay11Setup.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnRelay11Setup.Location = New System.Drawing.Point(311, 274)
        Me.btnRelay11Setup.Name = "btnRelay11Setup"
        Me.btnRelay11Setup.Size = New System.Drawing.Size(20, 20)
        Me.btnRelay11Setup.TabIndex = 62
        Me.btnRelay11Setup.Text = "..."
        Me.btnRelay11Setup.UseVisualStyleBackColor = True
        '
        'btnRelay10Setup
        '
        Me.btnRelay10Setup.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnRelay10Setup.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnRelay10Setup.Location = New System.Drawing.Point(311, 249)
        Me.btnRelay10Setup.Name = "btnRelay10Setup"
        Me.btnRelay10Setup.Size = New System.Drawing.Size(20, 20)
        Me.btnRelay10Setup.TabIndex = 58
        Me.btnRelay10Setup.Text = "..."
        Me.btnRelay10Setup.UseVisualStyleBackColor = True
        '
        'btnRelay9Setup
        '
        Me.btnRelay9Setup.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnRelay9Setup.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnRelay9Setup.Location = New System.Drawing.Point(311, 225)
        Me.btnRelay9Setup.Name = "btnRelay9Setup"
        Me.btnRelay9Setup.Size = New System.Drawing.Size(20, 20)
        Me.btnRelay9Setup.TabIndex = 54
        Me.btnRelay9Setup.Text = "..."
        Me.btnRelay9Setup.UseVisualStyleBackColor = True
        '
        'txtRelay12
        '
        Me.txtRelay12.Location = New System.Drawing.Point(65, 300)
        Me.txtRelay12.Name = "txtRelay12"
        Me.txtRelay12.ReadOnly = True
        Me.txtRelay12.Size = New System.Drawing.Size(245, 20)
        Me.txtRelay12.TabIndex = 65
        '
        'txtRelay11
        '
        Me.txtRelay11.Location = New System.Drawing.Point(65, 276)
        Me.txtRelay11.Name = "txtRelay11"
        Me.txtRelay11.ReadOnly = True
        Me.txtRelay11.Size = New System.Drawing.Size(245, 20)
        Me.txtRelay11.TabIndex = 61
        '
        'txtRelay10
        '
        Me.txtRelay10.Location = New System.Drawing.Point(65, 250)
        Me.txtRelay10.Name = "txtRelay10"
        Me.txtRelay10.ReadOnly = True
        Me.txtRelay10.Size = New System.Drawing.Size(245, 20)
        Me.txtRelay10.TabIndex = 57
        '
        'txtRelay9
        '
        Me.txtRelay9.Location = New System.Drawing.Point(65, 226)
        Me.txtRelay9.Name = "txtRelay9"
        Me.txtRelay9.ReadOnly = True
        Me.txtRelay9.Size = New System.Drawing.Size(245, 20)
        Me.txtRelay9.TabIndex = 53
        '
        'lblRelay12
        '
        Me.lblRelay12.AutoSize = True
        Me.lblRelay12.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblRelay12.Location = New System.Drawing.Point(9, 303)
        Me.lblRelay12.Name = "lblRelay12"
        Me.lblRelay12.Size = New System.Drawing.Size(55, 13)
        Me.lblRelay12.TabIndex = 64
        Me.lblRelay12.Text = "Relay 12 :"
        '
        'lblRelay11
        '
        Me.lblRelay11.AutoSize = True
        Me.lblRelay11.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblRelay11.Location = New System.Drawing.Point(9, 279)
        Me.lblRelay11.Name = "lblRelay11"
        Me.lblRelay11.Size = New System.Drawing.Size(55, 13)
        Me.lblRelay11.TabIndex = 60
        Me.lblRelay11.Text = "Relay 11 :"
        '
        'lblRelay10
        '
        Me.lblRelay10.AutoSize = True
        Me.lblRelay10.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblRelay10.Location = New System.Drawing.Point(9, 253)
        Me.lblRelay10.Name = "lblRelay10"
        Me.lblRelay10.Size = New System.Drawing.Size(55, 13)
        Me.lblRelay10.TabIndex = 56
        Me.lblRelay10.Text = "Relay 10 :"
        '
        'lblRelay9
        '
        Me.lblRelay9.AutoSize = True
        Me.lblRelay9.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblRelay9.Location = New System.Drawing.Point(9, 229)
        Me.lblRelay9.Name = "lblRelay9"
        Me.lblRelay9.Size = New System.Drawing.Size(49, 13)
        Me.lblRelay9.TabIndex = 52
        Me.lblRelay9.Text = "Relay 9 :"
        '
        'btnRelay8Clear
        '
        Me.btnRelay8Clear.Image = CType(resources.GetObject("btnRelay8Clear.Image"), System.Drawing.Image)
        Me.btnRelay8Clear.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnRelay8Clear.Location = New System.Drawing.Point(329, 201)
        Me.btnRelay8Clear.Name = "btnRelay8Clear"
        Me.btnRelay8Clear.Size = New System.Drawing.Size(20, 20)
        Me.btnRelay8Clear.TabIndex = 51
        Me.btnRelay8Clear.UseVisualStyleBackColor = True
        '
        'btnRelay7Clear
        '
        Me.btnRelay7Clear.Image = CType(resources.GetObject("btnRelay7Clear.Image"), System.Drawing.Image)
        Me.btnRelay7Clear.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnRelay7Clear.Location = New System.Drawing.Point(329, 177)
        Me.btnRelay7Clear.Name = "btnRelay7Clear"
        Me.btnRelay7Clear.Size = New System.Drawing.Size(20, 20)
        Me.btnRelay7Clear.TabIndex = 47
        Me.btnRelay7Clear.UseVisualStyleBackColor = True
        '
        'btnRelay6Clear
        '
        Me.btnRelay6Clear.Image = CType(resources.GetObject("btnRelay6Clear.Image"), System.Drawing.Image)
        Me.btnRelay6Clear.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnRelay6Clear.Location = New System.Drawing.Point(329, 152)
        Me.btnRelay6Clear.Name = "btnRelay6Clear"
        Me.btnRelay6Clear.Size = New System.Drawing.Size(20, 20)
        Me.btnRelay6Clear.TabIndex = 43
        Me.btnRelay6Clear.UseVisualStyleBackColor = True
        '
        'btnRelay5Clear
        '
        Me.btnRelay5Clear.Image = CType(resources.GetObject("btnRelay5Clear.Image"), System.Drawing.Image)
        Me.btnRelay5Clear.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnRelay5Clear.Location = New System.Drawing.Point(329, 128)
        Me.btnRelay5Clear.Name = "btnRelay5Clear"
        Me.btnRelay5Clear.Size = New System.Drawing.Size(20, 20)
        Me.btnRelay5Clear.TabIndex = 39
        Me.btnRelay5Clear.UseVisualStyleBackColor = True
        '
        'btnRelay8Setup
        '
        Me.btnRelay8Setup.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnRelay8Setup.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnRelay8Setup.Location = New System.Drawing.Point(311, 201)
        Me.btnRelay8Setup.Name = "btnRelay8Setup"
        Me.btnRelay8Setup.Size = New System.Drawing.Size(20, 20)
        Me.btnRelay8Setup.TabIndex = 50
        Me.btnRelay8Setup.Text = "..."
        Me.btnRelay8Setup.UseVisualStyleBackColor = True
        '
        'btnRelay7Setup
        '
        Me.btnRelay7Setup.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnRelay7Setup.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnRelay7Setup.Location = New System.Drawing.Point(311, 177)
        Me.btnRelay7Setup.Name = "btnRelay7Setup"
        Me.btnRelay7Setup.Size = New System.Drawing.Size(20, 20)
        Me.btnRelay7Setup.TabIndex = 46
        Me.btnRelay7Setup.Text = "..."
        Me.btnRelay7Setup.UseVisualStyleBackColor = True
        '
        'btnRelay6Setup
        '
        Me.btnRelay6Setup.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnRelay6Setup.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnRelay6Setup.Location = New System.Drawing.Point(311, 152)
        Me.btnRelay6Setup.Name = "btnRelay6Setup"
        Me.btnRelay6Setup.Size = New System.Drawing.Size(20, 20)
        Me.btnRelay6Setup.TabIndex = 42
        Me.btnRelay6Setup.Text = "..."
        Me.btnRelay6Setup.UseVisualStyleBackColor = True
        '
        'btnRelay5Setup
        '
        Me.btnRelay5Setup.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnRelay5Setup.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnRelay5Setup.Location = New System.Drawing.Point(311, 128)
        Me.btnRelay5Setup.Name = "btnRelay5Setup"
        Me.btnRelay5Setup.Size = New System.Drawing.Size(20, 20)
        Me.btnRelay5Setup.TabIndex = 38
        Me.btnRelay5Setup.Text = "..."
        Me.btnRelay5Setup.UseVisualStyleBackColor = True
        '
        'txtRelay8
        '
        Me.txtRelay8.Location = New System.Drawing.Point(65, 203)
        Me.txtRelay8.Name = "txtRelay8"
        Me.txtRelay8.ReadOnly = True
        Me.txtRelay8.Size = New System.Drawing.Size(245, 20)
        Me.txtRelay8.TabIndex = 49
        '
        'txtRelay7
        '
        Me.txtRelay7.Location = New System.Drawing.Point(65, 179)
        Me.txtRelay7.Name = "txtRelay7"
        Me.txtRelay7.ReadOnly = True
        Me.txtRelay7.Size = New System.Drawing.Size(245, 20)
        Me.txtRelay7.TabIndex = 45
        '
        'txtRelay6
        '
        Me.txtRelay6.Location = New System.Drawing.Point(65, 153)
        Me.txtRelay6.Name = "txtRelay6"
        Me.txtRelay6.ReadOnly = True
        Me.txtRelay6.Size = New System.Drawing.Size(245, 20)
        Me.txtRelay6.TabIndex = 41
        '
        'txtRelay5
        '
        Me.txtRelay5.Location = New System.Drawing.Point(65, 129)
        Me.txtRelay5.Name = "txtRelay5"
        Me.txtRelay5.ReadOnly = True
        Me.txtRelay5.Size = New System.Drawing.Size(245, 20)
        Me.txtRelay5.TabIndex = 37
        '
        'lblRelay8
        '
        Me.lblRelay8.AutoSize = True
        Me.lblRelay8.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblRelay8.Location = New System.Drawing.Point(9, 206)
        Me.lblRelay8.Name = "lblRelay8"
        Me.lblRelay8.Size = New System.Drawing.Size(49, 13)
        Me.lblRelay8.TabIndex = 48
        Me.lblRelay8.Text = "Relay 8 :"
        '
        'lblRelay7
        '
        Me.lblRelay7.AutoSize = True
        Me.lblRelay7.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblRelay7.Location = New System.Drawing.Point(9, 182)
        Me.lblRelay7.Name = "lblRelay7"
        Me.lblRelay7.Size = New System.Drawing.Size(49, 13)
        Me.lblRelay7.TabIndex = 44
        Me.lblRelay7.Text = "Relay 7 :"
        '
        'lblRelay6
        '
        Me.lblRelay6.AutoSize = True
        Me.lblRelay6.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblRelay6.Location = New System.Drawing.Point(9, 157)
        Me.lblRelay6.Name = "lblRelay6"
        Me.lblRelay6.Size = New System.Drawing.Size(49, 13)
        Me.lblRelay6.TabIndex = 40
        Me.lblRelay6.Text = "Relay 6 :"
        '
        'lblRelay5
        '
        Me.lblRelay5.AutoSize = True
        Me.lblRelay5.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblRelay5.Location = New System.Drawing.Point(9, 133)
        Me.lblRelay5.Name = "lblRelay5"
        Me.lblRelay5.Size = New System.Drawing.Size(49, 13)
        Me.lblRelay5.TabIndex = 36
        Me.lblRelay5.Text = "Relay 5 :"
        '
        'btnRelay4Clear
        '
        Me.btnRelay4Clear.Image = CType(resources.GetObject("btnRelay4Clear.Image"), System.Drawing.Image)
        Me.btnRelay4Clear.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnRelay4Clear.Location = New System.Drawing.Point(329, 103)
        Me.btnRelay4Clear.Name = "btnRelay4Clear"
        Me.btnRelay4Clear.Size = New System.Drawing.Size(20, 20)
        Me.btnRelay4Clear.TabIndex = 34
        Me.btnRelay4Clear.UseVisualStyleBackColor = True
        '
        'btnRelay3Clear
        '
        Me.btnRelay3Clear.Image = CType(resources.GetObject("btnRelay3Clear.Image"), System.Drawing.Image)
        Me.btnRelay3Clear.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnRelay3Clear.Location = New System.Drawing.Point(329, 79)
        Me.btnRelay3Clear.Name = "btnRelay3Clear"
        Me.btnRelay3Clear.Size = New System.Drawing.Size(20, 20)
        Me.btnRelay3Clear.TabIndex = 30
        Me.btnRelay3Clear.UseVisualStyleBackColor = True
        '
        'btnRelay2Clear
        '
        Me.btnRelay2Clear.Image = CType(resources.GetObject("btnRelay2Clear.Image"), System.Drawing.Image)
        Me.btnRelay2Clear.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnRelay2Clear.Location = New System.Drawing.Point(329, 54)
        Me.btnRelay2Clear.Name = "btnRelay2Clear"
        Me.btnRelay2Clear.Size = New System.Drawing.Size(20, 20)
        Me.btnRelay2Clear.TabIndex = 26
        Me.btnRelay2Clear.UseVisualStyleBackColor = True
        '
        'btnRelay1Clear
        '
        Me.btnRelay1Clear.Image = CType(resources.GetObject("btnRelay1Clear.Image"), System.Drawing.Image)
        Me.btnRelay1Clear.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnRelay1Clear.Location = New System.Drawing.Point(329, 30)
        Me.btnRelay1Clear.Name = "btnRelay1Clear"
        Me.btnRelay1Clear.Size = New System.Drawing.Size(20, 20)
        Me.btnRelay1Clear.TabIndex = 22
        Me.btnRelay1Clear.UseVisualStyleBackColor = True
        '
        'btnRelay4Setup
        '
        Me.btnRelay4Setup.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnRelay4Setup.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnRelay4Setup.Location = New System.Drawing.Point(311, 103)
        Me.btnRelay4Setup.Name = "btnRelay4Setup"
        Me.btnRelay4Setup.Size = New System.Drawing.Size(20, 20)
        Me.btnRelay4Setup.TabIndex = 33
        Me.btnRelay4Setup.Text = "..."
        Me.btnRelay4Setup.UseVisualStyleBackColor = True
        '
        'btnRelay3Setup
        '
        Me.btnRelay3Setup.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnRelay3Setup.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnRelay3Setup.Location = New System.Drawing.Point(311, 79)
        Me.btnRelay3Setup.Name = "btnRelay3Setup"
        Me.btnRelay3Setup.Size = New System.Drawing.Size(20, 20)
        Me.btnRelay3Setup.TabIndex = 29
        Me.btnRelay3Setup.Text = "..."
        Me.btnRelay3Setup.UseVisualStyleBackColor = True
        '
        'btnRelay2Setup
        '
        Me.btnRelay2Setup.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnRelay2Setup.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnRelay2Setup.Location = New System.Drawing.Point(311, 54)
        Me.btnRelay2Setup.Name = "btnRelay2Setup"
        Me.btnRelay2Setup.Size = New System.Drawing.Size(20, 20)
        Me.btnRelay2Setup.TabIndex = 25
        Me.btnRelay2Setup.Text = "..."
        Me.btnRelay2Setup.UseVisualStyleBackColor = True
        '
        'btnRelay1Setup
        '
        Me.btnRelay1Setup.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnRelay1Setup.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnRelay1Setup.Location = New System.Drawing.Point(311, 30)
        Me.btnRelay1Setup.Name = "btnRelay1Setup"
        Me.btnRelay1Setup.Size = New System.Drawing.Size(20, 20)
        Me.btnRelay1Setup.TabIndex = 21
        Me.btnRelay1Setup.Text = "..."
        Me.btnRelay1Setup.UseVisualStyleBackColor = True
        '
        'txtRelay4
        '
        Me.txtRelay4.Location = New System.Drawing.Point(65, 105)
        Me.txtRelay4.Name = "txtRelay4"
        Me.txtRelay4.ReadOnly = True
        Me.txtRelay4.Size = New System.Drawing.Size(245, 20)
        Me.txtRelay4.TabIndex = 32
        '
        'txtRelay3
        '
        Me.txtRelay3.Location = New System.Drawing.Point(65, 81)
        Me.txtRelay3.Name = "txtRelay3"
        Me.txtRelay3.ReadOnly = True
        Me.txtRelay3.Size = New System.Drawing.Size(245, 20)
        Me.txtRelay3.TabIndex = 28
        '
        'txtRelay2
        '
        Me.txtRelay2.Location = New System.Drawing.Point(65, 55)
        Me.txtRelay2.Name = "txtRelay2"
        Me.txtRelay2.ReadOnly = True
        Me.txtRelay2.Size = New System.Drawing.Size(245, 20)
        Me.txtRelay2.TabIndex = 24
        '
        'txtRelay1
        '
        Me.txtRelay1.Location = New System.Drawing.Point(65, 31)
        Me.txtRelay1.Name = "txtRelay1"
        Me.txtRelay1.ReadOnly = True
        Me.txtRelay1.Size = New System.Drawing.Size(245, 20)
        Me.txtRelay1.TabIndex = 20
        '
        'picRelay
        '
        Me.picRelay.Image = CType(resources.GetObject("picRelay.Image"), System.Drawing.Image)
        Me.picRelay.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.picRelay.Location = New System.Drawing.Point(17, 6)
        Me.picRelay.Name = "picRelay"
        Me.picRelay.Size = New System.Drawing.Size(25, 24)
        Me.picRelay.TabIndex = 35
        Me.picRelay.TabStop = False
        '
        'lblRelayInfo
        '
        Me.lblRelayInfo.AutoSize = True
        Me.lblRelayInfo.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblRelayInfo.Location = New System.Drawing.Point(57, 6)
        Me.lblRelayInfo.Name = "lblRelayInfo"
        Me.lblRelayInfo.Size = New System.Drawing.Size(211, 13)
        Me.lblRelayInfo.TabIndex = 18
        Me.lblRelayInfo.Text = "Select the status that will trigger each relay."
        '
        'lblRelay4
        '
        Me.lblRelay4.AutoSize = True
        Me.lblRelay4.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblRelay4.Location = New System.Drawing.Point(9, 108)
        Me.lblRelay4.Name = "lblRelay4"
        Me.lblRelay4.Size = New System.Drawing.Size(49, 13)
        Me.lblRelay4.TabIndex = 31
        Me.lblRelay4.Text = "Relay 4 :"
        '
        'lblRelay3
        '
        Me.lblRelay3.AutoSize = True
        Me.lblRelay3.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblRelay3.Location = New System.Drawing.Point(9, 84)
        Me.lblRelay3.Name = "lblRelay3"
        Me.lblRelay3.Size = New System.Drawing.Size(49, 13)
        Me.lblRelay3.TabIndex = 27
        Me.lblRelay3.Text = "Relay 3 :"
        '
        'lblRelay2
        '
        Me.lblRelay2.AutoSize = True
        Me.lblRelay2.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblRelay2.Location = New System.Drawing.Point(9, 58)
        Me.lblRelay2.Name = "lblRelay2"
        Me.lblRelay2.Size = New System.Drawing.Size(49, 13)
        Me.lblRelay2.TabIndex = 23
        Me.lblRelay2.Text = "Relay 2 :"
        '
        'lblRelay1
        '
        Me.lblRelay1.AutoSize = True
        Me.lblRelay1.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblRelay1.Location = New System.Drawing.Point(9, 34)
        Me.lblRelay1.Name = "lblRelay1"
        Me.lblRelay1.Size = New System.Drawing.Size(49, 13)
        Me.lblRelay1.TabIndex = 19
        Me.lblRelay1.Text = "Relay 1 :"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnCancel.Location = New System.Drawing.Point(273, 501)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 68
        Me.btnCancel.Text = "&Cancel"
        '
        'btnOK
        '
        Me.btnOK.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnOK.Location = New System.Drawing.Point(191, 501)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 67
        Me.btnOK.Text = "&OK"
        '
        'WatchdogBox
        '
        Me.WatchdogBox.AutoSize = True
        Me.WatchdogBox.Location = New System.Drawing.Point(59, 505)
        Me.WatchdogBox.Name = "WatchdogBox"
        Me.WatchdogBox.Size = New System.Drawing.Size(112, 17)
        Me.WatchdogBox.TabIndex = 69
        Me.WatchdogBox.Text = "Enable Watchdog"
        Me.WatchdogBox.UseVisualStyleBackColor = True
        '
        'LabelSafePowerOnValues
        '
        Me.LabelSafePowerOnValues.AutoSize = True
        Me.LabelSafePowerOnValues.Location = New System.Drawing.Point(57, 425)
        Me.LabelSafePowerOnValues.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.LabelSafePowerOnValues.Name = "LabelSafePowerOnValues"
        Me.LabelSafePowerOnValues.Size = New System.Drawing.Size(122, 13)
        Me.LabelSafePowerOnValues.TabIndex = 84
        Me.LabelSafePowerOnValues.Text = "Safe / Power On Values"
        '
        'CheckBoxSafePowerOn1
        '
        Me.CheckBoxSafePowerOn1.AutoSize = True
        Me.CheckBoxSafePowerOn1.Location = New System.Drawing.Point(29, 450)
        Me.CheckBoxSafePowerOn1.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.CheckBoxSafePowerOn1.Name = "CheckBoxSafePowerOn1"
        Me.CheckBoxSafePowerOn1.Size = New System.Drawing.Size(32, 17)
        Me.CheckBoxSafePowerOn1.TabIndex = 85
        Me.CheckBoxSafePowerOn1.Text = "1"
        Me.CheckBoxSafePowerOn1.UseVisualStyleBackColor = True
        '
        'CheckBoxSafePowerOn2
        '
        Me.CheckBoxSafePowerOn2.AutoSize = True
        Me.CheckBoxSafePowerOn2.Location = New System.Drawing.Point(68, 450)
        Me.CheckBoxSafePowerOn2.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.CheckBoxSafePowerOn2.Name = "CheckBoxSafePowerOn2"
        Me.CheckBoxSafePowerOn2.Size = New System.Drawing.Size(32, 17)
        Me.CheckBoxSafePowerOn2.TabIndex = 86
        Me.CheckBoxSafePowerOn2.Text = "2"
        Me.CheckBoxSafePowerOn2.UseVisualStyleBackColor = True
        '
        'CheckBoxSafePowerOn3
        '
        Me.CheckBoxSafePowerOn3.AutoSize = True
        Me.CheckBoxSafePowerOn3.Location = New System.Drawing.Point(107, 450)
        Me.CheckBoxSafePowerOn3.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.CheckBoxSafePowerOn3.Name = "CheckBoxSafePowerOn3"
        Me.CheckBoxSafePowerOn3.Size = New System.Drawing.Size(32, 17)
        Me.CheckBoxSafePowerOn3.TabIndex = 87
        Me.CheckBoxSafePowerOn3.Text = "3"
        Me.CheckBoxSafePowerOn3.UseVisualStyleBackColor = True
        '
        'CheckBoxSafePowerOn4
        '
        Me.CheckBoxSafePowerOn4.AutoSize = True
        Me.CheckBoxSafePowerOn4.Location = New System.Drawing.Point(147, 450)
        Me.CheckBoxSafePowerOn4.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.CheckBoxSafePowerOn4.Name = "CheckBoxSafePowerOn4"
        Me.CheckBoxSafePowerOn4.Size = New System.Drawing.Size(32, 17)
        Me.CheckBoxSafePowerOn4.TabIndex = 88
        Me.CheckBoxSafePowerOn4.Text = "4"
        Me.CheckBoxSafePowerOn4.UseVisualStyleBackColor = True
        '
        'CheckBoxSafePowerOn5
        '
        Me.CheckBoxSafePowerOn5.AutoSize = True
        Me.CheckBoxSafePowerOn5.Location = New System.Drawing.Point(186, 450)
        Me.CheckBoxSafePowerOn5.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.CheckBoxSafePowerOn5.Name = "CheckBoxSafePowerOn5"
        Me.CheckBoxSafePowerOn5.Size = New System.Drawing.Size(32, 17)
        Me.CheckBoxSafePowerOn5.TabIndex = 89
        Me.CheckBoxSafePowerOn5.Text = "5"
        Me.CheckBoxSafePowerOn5.UseVisualStyleBackColor = True
        '
        'CheckBoxSafePowerOn6
        '
        Me.CheckBoxSafePowerOn6.AutoSize = True
        Me.CheckBoxSafePowerOn6.Location = New System.Drawing.Point(225, 450)
        Me.CheckBoxSafePowerOn6.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.CheckBoxSafePowerOn6.Name = "CheckBoxSafePowerOn6"
        Me.CheckBoxSafePowerOn6.Size = New System.Drawing.Size(32, 17)
        Me.CheckBoxSafePowerOn6.TabIndex = 90
        Me.CheckBoxSafePowerOn6.Text = "6"
        Me.CheckBoxSafePowerOn6.UseVisualStyleBackColor = True
        '
        'CheckBoxSafePowerOn7
        '
        Me.CheckBoxSafePowerOn7.AutoSize = True
        Me.CheckBoxSafePowerOn7.Location = New System.Drawing.Point(265, 450)
        Me.CheckBoxSafePowerOn7.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.CheckBoxSafePowerOn7.Name = "CheckBoxSafePowerOn7"
        Me.CheckBoxSafePowerOn7.Size = New System.Drawing.Size(32, 17)
        Me.CheckBoxSafePowerOn7.TabIndex = 91
        Me.CheckBoxSafePowerOn7.Text = "7"
        Me.CheckBoxSafePowerOn7.UseVisualStyleBackColor = True
        '
        'CheckBoxSafePowerOn8
        '
        Me.CheckBoxSafePowerOn8.AutoSize = True
        Me.CheckBoxSafePowerOn8.Location = New System.Drawing.Point(304, 450)
        Me.CheckBoxSafePowerOn8.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.CheckBoxSafePowerOn8.Name = "CheckBoxSafePowerOn8"
        Me.CheckBoxSafePowerOn8.Size = New System.Drawing.Size(32, 17)
        Me.CheckBoxSafePowerOn8.TabIndex = 92
        Me.CheckBoxSafePowerOn8.Text = "8"
        Me.CheckBoxSafePowerOn8.UseVisualStyleBackColor = True
        '
        'CheckBoxSafePowerOn9
        '
        Me.CheckBoxSafePowerOn9.AutoSize = True
        Me.CheckBoxSafePowerOn9.Location = New System.Drawing.Point(29, 470)
        Me.CheckBoxSafePowerOn9.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.CheckBoxSafePowerOn9.Name = "CheckBoxSafePowerOn9"
        Me.CheckBoxSafePowerOn9.Size = New System.Drawing.Size(32, 17)
        Me.CheckBoxSafePowerOn9.TabIndex = 93
        Me.CheckBoxSafePowerOn9.Text = "9"
        Me.CheckBoxSafePowerOn9.UseVisualStyleBackColor = True
        '
        'CheckBoxSafePowerOn10
        '
        Me.CheckBoxSafePowerOn10.AutoSize = True
        Me.CheckBoxSafePowerOn10.Location = New System.Drawing.Point(68, 470)
        Me.CheckBoxSafePowerOn10.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.CheckBoxSafePowerOn10.Name = "CheckBoxSafePowerOn10"
        Me.CheckBoxSafePowerOn10.Size = New System.Drawing.Size(38, 17)
        Me.CheckBoxSafePowerOn10.TabIndex = 94
        Me.CheckBoxSafePowerOn10.Text = "10"
        Me.CheckBoxSafePowerOn10.UseVisualStyleBackColor = True
        '
        'CheckBoxSafePowerOn11
        '
        Me.CheckBoxSafePowerOn11.AutoSize = True
        Me.CheckBoxSafePowerOn11.Location = New System.Drawing.Point(107, 470)
        Me.CheckBoxSafePowerOn11.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.CheckBoxSafePowerOn11.Name = "CheckBoxSafePowerOn11"
        Me.CheckBoxSafePowerOn11.Size = New System.Drawing.Size(38, 17)
        Me.CheckBoxSafePowerOn11.TabIndex = 95
        Me.CheckBoxSafePowerOn11.Text = "11"
        Me.CheckBoxSafePowerOn11.UseVisualStyleBackColor = True
        '
        'CheckBoxSafePowerOn12
        '
        Me.CheckBoxSafePowerOn12.AutoSize = True
        Me.CheckBoxSafePowerOn12.Location = New System.Drawing.Point(147, 470)
        Me.CheckBoxSafePowerOn12.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.CheckBoxSafePowerOn12.Name = "CheckBoxSafePowerOn12"
        Me.CheckBoxSafePowerOn12.Size = New System.Drawing.Size(38, 17)
        Me.CheckBoxSafePowerOn12.TabIndex = 96
        Me.CheckBoxSafePowerOn12.Text = "12"
        Me.CheckBoxSafePowerOn12.UseVisualStyleBackColor = True
        '
        'CheckBoxSafePowerOn13
        '
        Me.CheckBoxSafePowerOn13.AutoSize = True
        Me.CheckBoxSafePowerOn13.Location = New System.Drawing.Point(186, 470)
        Me.CheckBoxSafePowerOn13.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.CheckBoxSafePowerOn13.Name = "CheckBoxSafePowerOn13"
        Me.CheckBoxSafePowerOn13.Size = New System.Drawing.Size(38, 17)
        Me.CheckBoxSafePowerOn13.TabIndex = 97
        Me.CheckBoxSafePowerOn13.Text = "13"
        Me.CheckBoxSafePowerOn13.UseVisualStyleBackColor = True
        '
        'CheckBoxSafePowerOn14
        '
        Me.CheckBoxSafePowerOn14.AutoSize = True
        Me.CheckBoxSafePowerOn14.Location = New System.Drawing.Point(225, 470)
        Me.CheckBoxSafePowerOn14.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.CheckBoxSafePowerOn14.Name = "CheckBoxSafePowerOn14"
        Me.CheckBoxSafePowerOn14.Size = New System.Drawing.Size(38, 17)
        Me.CheckBoxSafePowerOn14.TabIndex = 98
        Me.CheckBoxSafePowerOn14.Text = "14"
        Me.CheckBoxSafePowerOn14.UseVisualStyleBackColor = True
        '
        'CheckBoxSafePowerOn15
        '
        Me.CheckBoxSafePowerOn15.AutoSize = True
        Me.CheckBoxSafePowerOn15.Location = New System.Drawing.Point(265, 470)
        Me.CheckBoxSafePowerOn15.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.CheckBoxSafePowerOn15.Name = "CheckBoxSafePowerOn15"
        Me.CheckBoxSafePowerOn15.Size = New System.Drawing.Size(38, 17)
        Me.CheckBoxSafePowerOn15.TabIndex = 99
        Me.CheckBoxSafePowerOn15.Text = "15"
        Me.CheckBoxSafePowerOn15.UseVisualStyleBackColor = True
        '
        'CheckBoxSafePowerOn16
        '
        Me.CheckBoxSafePowerOn16.AutoSize = True
        Me.CheckBoxSafePowerOn16.Location = New System.Drawing.Point(304, 470)
        Me.CheckBoxSafePowerOn16.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.CheckBoxSafePowerOn16.Name = "CheckBoxSafePowerOn16"
        Me.CheckBoxSafePowerOn16.Size = New System.Drawing.Size(38, 17)
        Me.CheckBoxSafePowerOn16.TabIndex = 100
        Me.CheckBoxSafePowerOn16.Text = "16"
        Me.CheckBoxSafePowerOn16.UseVisualStyleBackColor = True
        '
        'FormSetupDriverIcpDas7045
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(359, 532)
        Me.Controls.Add(Me.CheckBoxSafePowerOn16)
        Me.Controls.Add(Me.CheckBoxSafePowerOn15)
        Me.Controls.Add(Me.CheckBoxSafePowerOn14)
        Me.Controls.Add(Me.CheckBoxSafePowerOn13)
        Me.Controls.Add(Me.CheckBoxSafePowerOn12)
        Me.Controls.Add(Me.CheckBoxSafePowerOn11)
        Me.Controls.Add(Me.CheckBoxSafePowerOn10)
        Me.Controls.Add(Me.CheckBoxSafePowerOn9)
        Me.Controls.Add(Me.CheckBoxSafePowerOn8)
        Me.Controls.Add(Me.CheckBoxSafePowerOn7)
        Me.Controls.Add(Me.CheckBoxSafePowerOn6)
        Me.Controls.Add(Me.CheckBoxSafePowerOn5)
        Me.Controls.Add(Me.CheckBoxSafePowerOn4)
        Me.Controls.Add(Me.CheckBoxSafePowerOn3)
        Me.Controls.Add(Me.CheckBoxSafePowerOn2)
        Me.Controls.Add(Me.CheckBoxSafePowerOn1)
        Me.Controls.Add(Me.LabelSafePowerOnValues)
        Me.Controls.Add(Me.picRelay)
        Me.Controls.Add(Me.btnRelay16Clear)
        Me.Controls.Add(Me.WatchdogBox)
        Me.Controls.Add(Me.btnRelay5Clear)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnRelay6Clear)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnRelay15Clear)
        Me.Controls.Add(Me.lblRelayInfo)
        Me.Controls.Add(Me.btnRelay8Setup)
        Me.Controls.Add(Me.btnRelay4Setup)
        Me.Controls.Add(Me.btnRelay7Clear)
        Me.Controls.Add(Me.btnRelay10Clear)
        Me.Controls.Add(Me.btnRelay14Clear)
        Me.Controls.Add(Me.btnRelay11Clear)
        Me.Controls.Add(Me.btnRelay7Setup)
        Me.Controls.Add(Me.btnRelay1Clear)
        Me.Controls.Add(Me.btnRelay8Clear)
        Me.Controls.Add(Me.btnRelay3Setup)
        Me.Controls.Add(Me.btnRelay13Clear)
        Me.Controls.Add(Me.btnRelay9Clear)
        Me.Controls.Add(Me.btnRelay6Setup)
        Me.Controls.Add(Me.btnRelay12Clear)
        Me.Controls.Add(Me.btnRelay16Setup)
        Me.Controls.Add(Me.btnRelay2Clear)
        Me.Controls.Add(Me.lblRelay9)
        Me.Controls.Add(Me.btnRelay2Setup)
        Me.Controls.Add(Me.lblRelay1)
        Me.Controls.Add(Me.btnRelay12Setup)
        Me.Controls.Add(Me.btnRelay5Setup)
        Me.Controls.Add(Me.lblRelay13)
        Me.Controls.Add(Me.btnRelay15Setup)
        Me.Controls.Add(Me.btnRelay3Clear)
        Me.Controls.Add(Me.lblRelay10)
        Me.Controls.Add(Me.btnRelay1Setup)
        Me.Controls.Add(Me.lblRelay2)
        Me.Controls.Add(Me.btnRelay11Setup)
        Me.Controls.Add(Me.txtRelay8)
        Me.Controls.Add(Me.lblRelay14)
        Me.Controls.Add(Me.btnRelay14Setup)
        Me.Controls.Add(Me.btnRelay4Clear)
        Me.Controls.Add(Me.lblRelay11)
        Me.Controls.Add(Me.txtRelay4)
        Me.Controls.Add(Me.lblRelay3)
        Me.Controls.Add(Me.btnRelay10Setup)
        Me.Controls.Add(Me.txtRelay7)
        Me.Controls.Add(Me.lblRelay15)
        Me.Controls.Add(Me.btnRelay13Setup)
        Me.Controls.Add(Me.lblRelay5)
        Me.Controls.Add(Me.lblRelay12)
        Me.Controls.Add(Me.txtRelay3)
        Me.Controls.Add(Me.lblRelay4)
        Me.Controls.Add(Me.btnRelay9Setup)
        Me.Controls.Add(Me.txtRelay6)
        Me.Controls.Add(Me.lblRelay16)
        Me.Controls.Add(Me.txtRelay16)
        Me.Controls.Add(Me.lblRelay6)
        Me.Controls.Add(Me.txtRelay9)
        Me.Controls.Add(Me.txtRelay2)
        Me.Controls.Add(Me.txtRelay12)
        Me.Controls.Add(Me.txtRelay5)
        Me.Controls.Add(Me.txtRelay13)
        Me.Controls.Add(Me.txtRelay15)
        Me.Controls.Add(Me.lblRelay7)
        Me.Controls.Add(Me.txtRelay10)
        Me.Controls.Add(Me.txtRelay1)
        Me.Controls.Add(Me.lblRelay8)
        Me.Controls.Add(Me.txtRelay11)
        Me.Controls.Add(Me.txtRelay14)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormSetupDriverIcpDas7045"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Setup ICP Das 7045"
        CType(Me.picRelay, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents btnRelay16Clear As System.Windows.Forms.Button
    Friend WithEvents btnRelay15Clear As System.Windows.Forms.Button
    Friend WithEvents btnRelay14Clear As System.Windows.Forms.Button
    Friend WithEvents btnRelay13Clear As System.Windows.Forms.Button
    Friend WithEvents btnRelay16Setup As System.Windows.Forms.Button
    Friend WithEvents btnRelay15Setup As System.Windows.Forms.Button
    Friend WithEvents btnRelay14Setup As System.Windows.Forms.Button
    Friend WithEvents btnRelay13Setup As System.Windows.Forms.Button
    Friend WithEvents txtRelay16 As System.Windows.Forms.TextBox
    Friend WithEvents txtRelay15 As System.Windows.Forms.TextBox
    Friend WithEvents txtRelay14 As System.Windows.Forms.TextBox
    Friend WithEvents txtRelay13 As System.Windows.Forms.TextBox
    Friend WithEvents lblRelay16 As System.Windows.Forms.Label
    Friend WithEvents lblRelay15 As System.Windows.Forms.Label
    Friend WithEvents lblRelay14 As System.Windows.Forms.Label
    Friend WithEvents lblRelay13 As System.Windows.Forms.Label
    Friend WithEvents btnRelay12Clear As System.Windows.Forms.Button
    Friend WithEvents btnRelay11Clear As System.Windows.Forms.Button
    Friend WithEvents btnRelay10Clear As System.Windows.Forms.Button
    Friend WithEvents btnRelay9Clear As System.Windows.Forms.Button
    Friend WithEvents btnRelay12Setup As System.Windows.Forms.Button
    Friend WithEvents btnRelay11Setup As System.Windows.Forms.Button
    Friend WithEvents btnRelay10Setup As System.Windows.Forms.Button
    Friend WithEvents btnRelay9Setup As System.Windows.Forms.Button
    Friend WithEvents txtRelay12 As System.Windows.Forms.TextBox
    Friend WithEvents txtRelay11 As System.Windows.Forms.TextBox
    Friend WithEvents txtRelay10 As System.Windows.Forms.TextBox
    Friend WithEvents txtRelay9 As System.Windows.Forms.TextBox
    Friend WithEvents lblRelay12 As System.Windows.Forms.Label
    Friend WithEvents lblRelay11 As System.Windows.Forms.Label
    Friend WithEvents lblRelay10 As System.Windows.Forms.Label
    Friend WithEvents lblRelay9 As System.Windows.Forms.Label
    Friend WithEvents btnRelay8Clear As System.Windows.Forms.Button
    Friend WithEvents btnRelay7Clear As System.Windows.Forms.Button
    Friend WithEvents btnRelay6Clear As System.Windows.Forms.Button
    Friend WithEvents btnRelay5Clear As System.Windows.Forms.Button
    Friend WithEvents btnRelay8Setup As System.Windows.Forms.Button
    Friend WithEvents btnRelay7Setup As System.Windows.Forms.Button
    Friend WithEvents btnRelay6Setup As System.Windows.Forms.Button
    Friend WithEvents btnRelay5Setup As System.Windows.Forms.Button
    Friend WithEvents txtRelay8 As System.Windows.Forms.TextBox
    Friend WithEvents txtRelay7 As System.Windows.Forms.TextBox
    Friend WithEvents txtRelay6 As System.Windows.Forms.TextBox
    Friend WithEvents txtRelay5 As System.Windows.Forms.TextBox
    Friend WithEvents lblRelay8 As System.Windows.Forms.Label
    Friend WithEvents lblRelay7 As System.Windows.Forms.Label
    Friend WithEvents lblRelay6 As System.Windows.Forms.Label
    Friend WithEvents lblRelay5 As System.Windows.Forms.Label
    Friend WithEvents btnRelay4Clear As System.Windows.Forms.Button
    Friend WithEvents btnRelay3Clear As System.Windows.Forms.Button
    Friend WithEvents btnRelay2Clear As System.Windows.Forms.Button
    Friend WithEvents btnRelay1Clear As System.Windows.Forms.Button
    Friend WithEvents btnRelay4Setup As System.Windows.Forms.Button
    Friend WithEvents btnRelay3Setup As System.Windows.Forms.Button
    Friend WithEvents btnRelay2Setup As System.Windows.Forms.Button
    Friend WithEvents btnRelay1Setup As System.Windows.Forms.Button
    Friend WithEvents txtRelay4 As System.Windows.Forms.TextBox
    Friend WithEvents txtRelay3 As System.Windows.Forms.TextBox
    Friend WithEvents txtRelay2 As System.Windows.Forms.TextBox
    Friend WithEvents txtRelay1 As System.Windows.Forms.TextBox
    Friend WithEvents picRelay As System.Windows.Forms.PictureBox
    Friend WithEvents lblRelayInfo As System.Windows.Forms.Label
    Friend WithEvents lblRelay4 As System.Windows.Forms.Label
    Friend WithEvents lblRelay3 As System.Windows.Forms.Label
    Friend WithEvents lblRelay2 As System.Windows.Forms.Label
    Friend WithEvents lblRelay1 As System.Windows.Forms.Label
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents WatchdogBox As CheckBox
    Friend WithEvents LabelSafePowerOnValues As Label
    Friend WithEvents CheckBoxSafePowerOn1 As CheckBox
    Friend WithEvents CheckBoxSafePowerOn2 As CheckBox
    Friend WithEvents CheckBoxSafePowerOn3 As CheckBox
    Friend WithEvents CheckBoxSafePowerOn4 As CheckBox
    Friend WithEvents CheckBoxSafePowerOn5 As CheckBox
    Friend WithEvents CheckBoxSafePowerOn6 As CheckBox
    Friend WithEvents CheckBoxSafePowerOn7 As CheckBox
    Friend WithEvents CheckBoxSafePowerOn8 As CheckBox
    Friend WithEvents CheckBoxSafePowerOn9 As CheckBox
    Friend WithEvents CheckBoxSafePowerOn10 As CheckBox
    Friend WithEvents CheckBoxSafePowerOn11 As CheckBox
    Friend WithEvents CheckBoxSafePowerOn12 As CheckBox
    Friend WithEvents CheckBoxSafePowerOn13 As CheckBox
    Friend WithEvents CheckBoxSafePowerOn14 As CheckBox
    Friend WithEvents CheckBoxSafePowerOn15 As CheckBox
    Friend WithEvents CheckBoxSafePowerOn16 As CheckBox
End Class
