<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormSetupDriverIcpDas7017Channel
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
        Me.lblDataType = New System.Windows.Forms.Label()
        Me.grpDeviceInfo = New System.Windows.Forms.GroupBox()
        Me.cmbDataUnits = New System.Windows.Forms.ComboBox()
        Me.txtDataMax = New System.Windows.Forms.TextBox()
        Me.txtDataMin = New System.Windows.Forms.TextBox()
        Me.lblDataHeader = New System.Windows.Forms.Label()
        Me.cmbAnalogUnits = New System.Windows.Forms.ComboBox()
        Me.txtAnalogMax = New System.Windows.Forms.TextBox()
        Me.txtAnalogMin = New System.Windows.Forms.TextBox()
        Me.lblAnalogHeader = New System.Windows.Forms.Label()
        Me.lblDataUnits = New System.Windows.Forms.Label()
        Me.lblDataMax = New System.Windows.Forms.Label()
        Me.lblDataMin = New System.Windows.Forms.Label()
        Me.cmbDataType = New System.Windows.Forms.ComboBox()
        Me.grpLocation = New System.Windows.Forms.GroupBox()
        Me.txtLocation = New System.Windows.Forms.TextBox()
        Me.radLocationCustom = New System.Windows.Forms.RadioButton()
        Me.radLocationInstrument = New System.Windows.Forms.RadioButton()
        Me.btnLocationSelect = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.grpDeviceInfo.SuspendLayout()
        Me.grpLocation.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblDataType
        '
        Me.lblDataType.AutoSize = True
        Me.lblDataType.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblDataType.Location = New System.Drawing.Point(6, 19)
        Me.lblDataType.Name = "lblDataType"
        Me.lblDataType.Size = New System.Drawing.Size(125, 13)
        Me.lblDataType.TabIndex = 0
        Me.lblDataType.Text = "Type of Data Measured :"
        '
        'grpDeviceInfo
        '
        Me.grpDeviceInfo.Controls.Add(Me.cmbDataUnits)
        Me.grpDeviceInfo.Controls.Add(Me.txtDataMax)
        Me.grpDeviceInfo.Controls.Add(Me.txtDataMin)
        Me.grpDeviceInfo.Controls.Add(Me.lblDataHeader)
        Me.grpDeviceInfo.Controls.Add(Me.cmbAnalogUnits)
        Me.grpDeviceInfo.Controls.Add(Me.txtAnalogMax)
        Me.grpDeviceInfo.Controls.Add(Me.txtAnalogMin)
        Me.grpDeviceInfo.Controls.Add(Me.lblAnalogHeader)
        Me.grpDeviceInfo.Controls.Add(Me.lblDataUnits)
        Me.grpDeviceInfo.Controls.Add(Me.lblDataMax)
        Me.grpDeviceInfo.Controls.Add(Me.lblDataMin)
        Me.grpDeviceInfo.Controls.Add(Me.cmbDataType)
        Me.grpDeviceInfo.Controls.Add(Me.lblDataType)
        Me.grpDeviceInfo.Location = New System.Drawing.Point(12, 12)
        Me.grpDeviceInfo.Name = "grpDeviceInfo"
        Me.grpDeviceInfo.Size = New System.Drawing.Size(352, 120)
        Me.grpDeviceInfo.TabIndex = 1
        Me.grpDeviceInfo.TabStop = False
        Me.grpDeviceInfo.Text = "Device Information"
        '
        'cmbDataUnits
        '
        Me.cmbDataUnits.IntegralHeight = False
        Me.cmbDataUnits.Location = New System.Drawing.Point(224, 85)
        Me.cmbDataUnits.MaxDropDownItems = 10
        Me.cmbDataUnits.Name = "cmbDataUnits"
        Me.cmbDataUnits.Size = New System.Drawing.Size(120, 21)
        Me.cmbDataUnits.Sorted = True
        Me.cmbDataUnits.TabIndex = 12
        '
        'txtDataMax
        '
        Me.txtDataMax.Location = New System.Drawing.Point(144, 85)
        Me.txtDataMax.Name = "txtDataMax"
        Me.txtDataMax.Size = New System.Drawing.Size(80, 20)
        Me.txtDataMax.TabIndex = 11
        Me.txtDataMax.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtDataMin
        '
        Me.txtDataMin.Location = New System.Drawing.Point(64, 85)
        Me.txtDataMin.Name = "txtDataMin"
        Me.txtDataMin.Size = New System.Drawing.Size(80, 20)
        Me.txtDataMin.TabIndex = 10
        Me.txtDataMin.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblDataHeader
        '
        Me.lblDataHeader.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblDataHeader.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblDataHeader.Location = New System.Drawing.Point(8, 85)
        Me.lblDataHeader.Name = "lblDataHeader"
        Me.lblDataHeader.Size = New System.Drawing.Size(56, 20)
        Me.lblDataHeader.TabIndex = 9
        Me.lblDataHeader.Text = "Data"
        Me.lblDataHeader.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmbAnalogUnits
        '
        Me.cmbAnalogUnits.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbAnalogUnits.Enabled = False
        Me.cmbAnalogUnits.IntegralHeight = False
        Me.cmbAnalogUnits.Location = New System.Drawing.Point(224, 64)
        Me.cmbAnalogUnits.Name = "cmbAnalogUnits"
        Me.cmbAnalogUnits.Size = New System.Drawing.Size(120, 21)
        Me.cmbAnalogUnits.Sorted = True
        Me.cmbAnalogUnits.TabIndex = 8
        Me.cmbAnalogUnits.TabStop = False
        '
        'txtAnalogMax
        '
        Me.txtAnalogMax.Location = New System.Drawing.Point(144, 64)
        Me.txtAnalogMax.Name = "txtAnalogMax"
        Me.txtAnalogMax.ReadOnly = True
        Me.txtAnalogMax.Size = New System.Drawing.Size(80, 20)
        Me.txtAnalogMax.TabIndex = 7
        Me.txtAnalogMax.TabStop = False
        Me.txtAnalogMax.Text = 20#.ToString("0.0")
        Me.txtAnalogMax.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtAnalogMin
        '
        Me.txtAnalogMin.Location = New System.Drawing.Point(64, 64)
        Me.txtAnalogMin.Name = "txtAnalogMin"
        Me.txtAnalogMin.ReadOnly = True
        Me.txtAnalogMin.Size = New System.Drawing.Size(80, 20)
        Me.txtAnalogMin.TabIndex = 6
        Me.txtAnalogMin.TabStop = False
        Me.txtAnalogMin.Text = 4#.ToString("0.0")
        Me.txtAnalogMin.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblAnalogHeader
        '
        Me.lblAnalogHeader.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblAnalogHeader.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblAnalogHeader.Location = New System.Drawing.Point(8, 64)
        Me.lblAnalogHeader.Name = "lblAnalogHeader"
        Me.lblAnalogHeader.Size = New System.Drawing.Size(56, 20)
        Me.lblAnalogHeader.TabIndex = 5
        Me.lblAnalogHeader.Text = "Analog"
        Me.lblAnalogHeader.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblDataUnits
        '
        Me.lblDataUnits.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblDataUnits.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblDataUnits.Location = New System.Drawing.Point(224, 48)
        Me.lblDataUnits.Name = "lblDataUnits"
        Me.lblDataUnits.Size = New System.Drawing.Size(120, 16)
        Me.lblDataUnits.TabIndex = 4
        Me.lblDataUnits.Text = "Units"
        Me.lblDataUnits.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblDataMax
        '
        Me.lblDataMax.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblDataMax.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblDataMax.Location = New System.Drawing.Point(144, 48)
        Me.lblDataMax.Name = "lblDataMax"
        Me.lblDataMax.Size = New System.Drawing.Size(80, 16)
        Me.lblDataMax.TabIndex = 3
        Me.lblDataMax.Text = "Max"
        Me.lblDataMax.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblDataMin
        '
        Me.lblDataMin.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblDataMin.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblDataMin.Location = New System.Drawing.Point(64, 48)
        Me.lblDataMin.Name = "lblDataMin"
        Me.lblDataMin.Size = New System.Drawing.Size(80, 16)
        Me.lblDataMin.TabIndex = 2
        Me.lblDataMin.Text = "Min"
        Me.lblDataMin.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'cmbDataType
        '
        Me.cmbDataType.IntegralHeight = False
        Me.cmbDataType.Location = New System.Drawing.Point(136, 16)
        Me.cmbDataType.Name = "cmbDataType"
        Me.cmbDataType.Size = New System.Drawing.Size(208, 21)
        Me.cmbDataType.Sorted = True
        Me.cmbDataType.TabIndex = 1
        '
        'grpLocation
        '
        Me.grpLocation.Controls.Add(Me.txtLocation)
        Me.grpLocation.Controls.Add(Me.radLocationCustom)
        Me.grpLocation.Controls.Add(Me.radLocationInstrument)
        Me.grpLocation.Controls.Add(Me.btnLocationSelect)
        Me.grpLocation.Location = New System.Drawing.Point(11, 125)
        Me.grpLocation.Name = "grpLocation"
        Me.grpLocation.Size = New System.Drawing.Size(353, 64)
        Me.grpLocation.TabIndex = 2
        Me.grpLocation.TabStop = False
        Me.grpLocation.Text = "Location"
        '
        'txtLocation
        '
        Me.txtLocation.Location = New System.Drawing.Point(96, 35)
        Me.txtLocation.Name = "txtLocation"
        Me.txtLocation.ReadOnly = True
        Me.txtLocation.Size = New System.Drawing.Size(224, 20)
        Me.txtLocation.TabIndex = 2
        '
        'radLocationCustom
        '
        Me.radLocationCustom.AutoSize = True
        Me.radLocationCustom.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.radLocationCustom.Location = New System.Drawing.Point(8, 37)
        Me.radLocationCustom.Name = "radLocationCustom"
        Me.radLocationCustom.Size = New System.Drawing.Size(81, 17)
        Me.radLocationCustom.TabIndex = 1
        Me.radLocationCustom.Text = "Record at..."
        '
        'radLocationInstrument
        '
        Me.radLocationInstrument.AutoSize = True
        Me.radLocationInstrument.Checked = True
        Me.radLocationInstrument.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.radLocationInstrument.Location = New System.Drawing.Point(8, 16)
        Me.radLocationInstrument.Name = "radLocationInstrument"
        Me.radLocationInstrument.Size = New System.Drawing.Size(197, 17)
        Me.radLocationInstrument.TabIndex = 0
        Me.radLocationInstrument.TabStop = True
        Me.radLocationInstrument.Text = "Record data at instrument's location."
        '
        'btnLocationSelect
        '
        Me.btnLocationSelect.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnLocationSelect.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnLocationSelect.Location = New System.Drawing.Point(320, 35)
        Me.btnLocationSelect.Name = "btnLocationSelect"
        Me.btnLocationSelect.Size = New System.Drawing.Size(20, 20)
        Me.btnLocationSelect.TabIndex = 3
        Me.btnLocationSelect.Text = "..."
        '
        'btnOK
        '
        Me.btnOK.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnOK.Location = New System.Drawing.Point(208, 195)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 3
        Me.btnOK.Text = "&OK"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnCancel.Location = New System.Drawing.Point(289, 195)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 4
        Me.btnCancel.Text = "&Cancel"
        '
        'FormSetupDriverIcpDas7017Channel
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(374, 224)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.grpLocation)
        Me.Controls.Add(Me.grpDeviceInfo)
        Me.Name = "FormSetupDriverIcpDas7017Channel"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Setup ICP Das 7017 Channel"
        Me.grpDeviceInfo.ResumeLayout(False)
        Me.grpDeviceInfo.PerformLayout()
        Me.grpLocation.ResumeLayout(False)
        Me.grpLocation.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblDataType As System.Windows.Forms.Label
    Friend WithEvents grpDeviceInfo As System.Windows.Forms.GroupBox
    Friend WithEvents cmbDataUnits As System.Windows.Forms.ComboBox
    Friend WithEvents txtDataMax As System.Windows.Forms.TextBox
    Friend WithEvents txtDataMin As System.Windows.Forms.TextBox
    Friend WithEvents lblDataHeader As System.Windows.Forms.Label
    Friend WithEvents cmbAnalogUnits As System.Windows.Forms.ComboBox
    Friend WithEvents txtAnalogMax As System.Windows.Forms.TextBox
    Friend WithEvents txtAnalogMin As System.Windows.Forms.TextBox
    Friend WithEvents lblAnalogHeader As System.Windows.Forms.Label
    Friend WithEvents lblDataUnits As System.Windows.Forms.Label
    Friend WithEvents lblDataMax As System.Windows.Forms.Label
    Friend WithEvents lblDataMin As System.Windows.Forms.Label
    Friend WithEvents cmbDataType As System.Windows.Forms.ComboBox
    Friend WithEvents grpLocation As System.Windows.Forms.GroupBox
    Friend WithEvents txtLocation As System.Windows.Forms.TextBox
    Friend WithEvents radLocationCustom As System.Windows.Forms.RadioButton
    Friend WithEvents radLocationInstrument As System.Windows.Forms.RadioButton
    Friend WithEvents btnLocationSelect As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
End Class
