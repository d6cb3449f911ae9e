Namespace DataCollection.RealTime
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormSetupDriverLorledorMiniMultiplexerChannel
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormSetupDriverLorledorMiniMultiplexerChannel))
        Me.lblDevice = New System.Windows.Forms.Label()
        Me.cmbDevice = New System.Windows.Forms.ComboBox()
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
        Me.lblDataType = New System.Windows.Forms.Label()
        Me.grpLocation = New System.Windows.Forms.GroupBox()
        Me.txtLocation = New System.Windows.Forms.TextBox()
        Me.radLocationCustom = New System.Windows.Forms.RadioButton()
        Me.radLocationInstrument = New System.Windows.Forms.RadioButton()
        Me.btnLocationSelect = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.pnlButtons = New System.Windows.Forms.Panel()
        Me.pnlDevice = New System.Windows.Forms.Panel()
        Me.pnlDeviceInfo = New System.Windows.Forms.Panel()
        Me.pnlLocation = New System.Windows.Forms.Panel()
        Me.m_fontController = New Bribelio.WinForms.FontController(Me.components)
        Me.grpDeviceInfo.SuspendLayout()
        Me.grpLocation.SuspendLayout()
        Me.pnlButtons.SuspendLayout()
        Me.pnlDevice.SuspendLayout()
        Me.pnlDeviceInfo.SuspendLayout()
        Me.pnlLocation.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblDevice
        '
        resources.ApplyResources(Me.lblDevice, "lblDevice")
        Me.lblDevice.Name = "lblDevice"
        '
        'cmbDevice
        '
        Me.cmbDevice.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.cmbDevice, "cmbDevice")
        Me.cmbDevice.Name = "cmbDevice"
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
        resources.ApplyResources(Me.grpDeviceInfo, "grpDeviceInfo")
        Me.grpDeviceInfo.Name = "grpDeviceInfo"
        Me.grpDeviceInfo.TabStop = False
        '
        'cmbDataUnits
        '
        resources.ApplyResources(Me.cmbDataUnits, "cmbDataUnits")
        Me.cmbDataUnits.Name = "cmbDataUnits"
        Me.cmbDataUnits.Sorted = True
        '
        'txtDataMax
        '
        resources.ApplyResources(Me.txtDataMax, "txtDataMax")
        Me.txtDataMax.Name = "txtDataMax"
        '
        'txtDataMin
        '
        resources.ApplyResources(Me.txtDataMin, "txtDataMin")
        Me.txtDataMin.Name = "txtDataMin"
        '
        'lblDataHeader
        '
        Me.lblDataHeader.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        resources.ApplyResources(Me.lblDataHeader, "lblDataHeader")
        Me.lblDataHeader.Name = "lblDataHeader"
        '
        'cmbAnalogUnits
        '
        Me.cmbAnalogUnits.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.cmbAnalogUnits, "cmbAnalogUnits")
        Me.cmbAnalogUnits.Name = "cmbAnalogUnits"
        Me.cmbAnalogUnits.Sorted = True
        Me.cmbAnalogUnits.TabStop = False
        '
        'txtAnalogMax
        '
        resources.ApplyResources(Me.txtAnalogMax, "txtAnalogMax")
        Me.txtAnalogMax.Name = "txtAnalogMax"
        Me.txtAnalogMax.ReadOnly = True
        Me.txtAnalogMax.TabStop = False
        '
        'txtAnalogMin
        '
        resources.ApplyResources(Me.txtAnalogMin, "txtAnalogMin")
        Me.txtAnalogMin.Name = "txtAnalogMin"
        Me.txtAnalogMin.ReadOnly = True
        Me.txtAnalogMin.TabStop = False
        '
        'lblAnalogHeader
        '
        Me.lblAnalogHeader.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        resources.ApplyResources(Me.lblAnalogHeader, "lblAnalogHeader")
        Me.lblAnalogHeader.Name = "lblAnalogHeader"
        '
        'lblDataUnits
        '
        Me.lblDataUnits.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        resources.ApplyResources(Me.lblDataUnits, "lblDataUnits")
        Me.lblDataUnits.Name = "lblDataUnits"
        '
        'lblDataMax
        '
        Me.lblDataMax.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        resources.ApplyResources(Me.lblDataMax, "lblDataMax")
        Me.lblDataMax.Name = "lblDataMax"
        '
        'lblDataMin
        '
        Me.lblDataMin.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        resources.ApplyResources(Me.lblDataMin, "lblDataMin")
        Me.lblDataMin.Name = "lblDataMin"
        '
        'cmbDataType
        '
        resources.ApplyResources(Me.cmbDataType, "cmbDataType")
        Me.cmbDataType.Name = "cmbDataType"
        Me.cmbDataType.Sorted = True
        '
        'lblDataType
        '
        resources.ApplyResources(Me.lblDataType, "lblDataType")
        Me.lblDataType.Name = "lblDataType"
        '
        'grpLocation
        '
        Me.grpLocation.Controls.Add(Me.txtLocation)
        Me.grpLocation.Controls.Add(Me.radLocationCustom)
        Me.grpLocation.Controls.Add(Me.radLocationInstrument)
        Me.grpLocation.Controls.Add(Me.btnLocationSelect)
        resources.ApplyResources(Me.grpLocation, "grpLocation")
        Me.grpLocation.Name = "grpLocation"
        Me.grpLocation.TabStop = False
        '
        'txtLocation
        '
        resources.ApplyResources(Me.txtLocation, "txtLocation")
        Me.txtLocation.Name = "txtLocation"
        Me.txtLocation.ReadOnly = True
        '
        'radLocationCustom
        '
        resources.ApplyResources(Me.radLocationCustom, "radLocationCustom")
        Me.radLocationCustom.Name = "radLocationCustom"
        '
        'radLocationInstrument
        '
        resources.ApplyResources(Me.radLocationInstrument, "radLocationInstrument")
        Me.radLocationInstrument.Checked = True
        Me.radLocationInstrument.Name = "radLocationInstrument"
        Me.radLocationInstrument.TabStop = True
        '
        'btnLocationSelect
        '
        resources.ApplyResources(Me.btnLocationSelect, "btnLocationSelect")
        Me.btnLocationSelect.Name = "btnLocationSelect"
        '
        'btnOK
        '
        resources.ApplyResources(Me.btnOK, "btnOK")
        Me.btnOK.Name = "btnOK"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.Name = "btnCancel"
        '
        'pnlButtons
        '
        Me.pnlButtons.Controls.Add(Me.btnOK)
        Me.pnlButtons.Controls.Add(Me.btnCancel)
        resources.ApplyResources(Me.pnlButtons, "pnlButtons")
        Me.pnlButtons.Name = "pnlButtons"
        '
        'pnlDevice
        '
        Me.pnlDevice.Controls.Add(Me.lblDevice)
        Me.pnlDevice.Controls.Add(Me.cmbDevice)
        resources.ApplyResources(Me.pnlDevice, "pnlDevice")
        Me.pnlDevice.Name = "pnlDevice"
        '
        'pnlDeviceInfo
        '
        Me.pnlDeviceInfo.Controls.Add(Me.grpDeviceInfo)
        resources.ApplyResources(Me.pnlDeviceInfo, "pnlDeviceInfo")
        Me.pnlDeviceInfo.Name = "pnlDeviceInfo"
        '
        'pnlLocation
        '
        Me.pnlLocation.Controls.Add(Me.grpLocation)
        resources.ApplyResources(Me.pnlLocation, "pnlLocation")
        Me.pnlLocation.Name = "pnlLocation"
        '
        'm_fontController
        '
        Me.m_fontController.Target = Me
        '
        'FormSetupDriverLorledorMiniMultiplexerChannel
        '
        Me.AcceptButton = Me.btnOK
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.btnCancel
        Me.Controls.Add(Me.pnlButtons)
        Me.Controls.Add(Me.pnlLocation)
        Me.Controls.Add(Me.pnlDeviceInfo)
        Me.Controls.Add(Me.pnlDevice)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormSetupDriverLorledorMiniMultiplexerChannel"
        Me.ShowInTaskbar = False
        Me.grpDeviceInfo.ResumeLayout(False)
        Me.grpDeviceInfo.PerformLayout()
        Me.grpLocation.ResumeLayout(False)
        Me.grpLocation.PerformLayout()
        Me.pnlButtons.ResumeLayout(False)
        Me.pnlDevice.ResumeLayout(False)
        Me.pnlDevice.PerformLayout()
        Me.pnlDeviceInfo.ResumeLayout(False)
        Me.pnlLocation.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents lblDevice As System.Windows.Forms.Label
    Friend WithEvents cmbDevice As System.Windows.Forms.ComboBox
    Friend WithEvents grpDeviceInfo As System.Windows.Forms.GroupBox
    Friend WithEvents lblDataType As System.Windows.Forms.Label
    Friend WithEvents cmbDataType As System.Windows.Forms.ComboBox
    Friend WithEvents lblDataMin As System.Windows.Forms.Label
    Friend WithEvents txtDataMin As System.Windows.Forms.TextBox
    Friend WithEvents lblDataMax As System.Windows.Forms.Label
    Friend WithEvents txtDataMax As System.Windows.Forms.TextBox
    Friend WithEvents lblDataUnits As System.Windows.Forms.Label
    Friend WithEvents cmbDataUnits As System.Windows.Forms.ComboBox
    Friend WithEvents grpLocation As System.Windows.Forms.GroupBox
    Friend WithEvents txtLocation As System.Windows.Forms.TextBox
    Friend WithEvents btnLocationSelect As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents lblAnalogHeader As System.Windows.Forms.Label
    Friend WithEvents txtAnalogMin As System.Windows.Forms.TextBox
    Friend WithEvents txtAnalogMax As System.Windows.Forms.TextBox
    Friend WithEvents cmbAnalogUnits As System.Windows.Forms.ComboBox
    Friend WithEvents lblDataHeader As System.Windows.Forms.Label
    Friend WithEvents pnlButtons As System.Windows.Forms.Panel
    Friend WithEvents radLocationInstrument As System.Windows.Forms.RadioButton
    Friend WithEvents radLocationCustom As System.Windows.Forms.RadioButton
    Friend WithEvents pnlDevice As System.Windows.Forms.Panel
    Friend WithEvents pnlDeviceInfo As System.Windows.Forms.Panel
    Friend WithEvents m_fontController As Bribelio.WinForms.FontController
    Friend WithEvents pnlLocation As Panel
End Class
End Namespace
