Namespace DataCollection.RealTime
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormSetupDriverLorledorActiveCountSampler
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents lblSampleTimeHeader As Bribelio.WinForms.DividerLabel
    Friend WithEvents picSampleTime As System.Windows.Forms.PictureBox
    Friend WithEvents lblSampleTimeInfo As System.Windows.Forms.Label
    Friend WithEvents lblHoldTimeHeader As Bribelio.WinForms.DividerLabel
    Friend WithEvents picHoldTime As System.Windows.Forms.PictureBox
    Friend WithEvents lblHoldTimeInfo As System.Windows.Forms.Label
    Friend WithEvents dtpHoldTime As System.Windows.Forms.DateTimePicker
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents m_fontController As Bribelio.WinForms.FontController
    Friend WithEvents lblNumberOfCycleHeader As Bribelio.WinForms.DividerLabel
    Friend WithEvents picNumberOfCycles As System.Windows.Forms.PictureBox
    Friend WithEvents lblNumSubSamplesInfo As System.Windows.Forms.Label
    Friend WithEvents txtNumberOfCycles As System.Windows.Forms.TextBox
    Friend WithEvents txtSampleVolume As System.Windows.Forms.TextBox
    Friend WithEvents cmbBoxSampleVolumeUnits As System.Windows.Forms.ComboBox
    Friend WithEvents lblTotalSampleTime As System.Windows.Forms.Label
    Friend WithEvents lblSubSampleTime As System.Windows.Forms.Label
    Friend WithEvents lblTotalSampleTimeHeader As System.Windows.Forms.Label
    Friend WithEvents lblSubSampleTimeHeader As System.Windows.Forms.Label
    Friend WithEvents radioBtnMultipleSamples As RadioButton
    Friend WithEvents radioBtnSingleSample As RadioButton
    Friend WithEvents btnCancel As Button

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormSetupDriverLorledorActiveCountSampler))
        Me.lblSampleTimeHeader = New Bribelio.WinForms.DividerLabel()
        Me.picSampleTime = New System.Windows.Forms.PictureBox()
        Me.lblSampleTimeInfo = New System.Windows.Forms.Label()
        Me.lblHoldTimeHeader = New Bribelio.WinForms.DividerLabel()
        Me.picHoldTime = New System.Windows.Forms.PictureBox()
        Me.lblHoldTimeInfo = New System.Windows.Forms.Label()
        Me.dtpHoldTime = New System.Windows.Forms.DateTimePicker()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.m_fontController = New Bribelio.WinForms.FontController(Me.components)
        Me.lblNumberOfCycleHeader = New Bribelio.WinForms.DividerLabel()
        Me.picNumberOfCycles = New System.Windows.Forms.PictureBox()
        Me.lblNumSubSamplesInfo = New System.Windows.Forms.Label()
        Me.txtNumberOfCycles = New System.Windows.Forms.TextBox()
        Me.txtSampleVolume = New System.Windows.Forms.TextBox()
        Me.cmbBoxSampleVolumeUnits = New System.Windows.Forms.ComboBox()
        Me.radioBtnSingleSample = New System.Windows.Forms.RadioButton()
        Me.radioBtnMultipleSamples = New System.Windows.Forms.RadioButton()
        Me.lblSubSampleTimeHeader = New System.Windows.Forms.Label()
        Me.lblTotalSampleTimeHeader = New System.Windows.Forms.Label()
        Me.lblSubSampleTime = New System.Windows.Forms.Label()
        Me.lblTotalSampleTime = New System.Windows.Forms.Label()
        CType(Me.picSampleTime, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picHoldTime, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picNumberOfCycles, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblSampleTimeHeader
        '
        resources.ApplyResources(Me.lblSampleTimeHeader, "lblSampleTimeHeader")
        Me.lblSampleTimeHeader.Name = "lblSampleTimeHeader"
        '
        'picSampleTime
        '
        resources.ApplyResources(Me.picSampleTime, "picSampleTime")
        Me.picSampleTime.Name = "picSampleTime"
        Me.picSampleTime.TabStop = False
        '
        'lblSampleTimeInfo
        '
        resources.ApplyResources(Me.lblSampleTimeInfo, "lblSampleTimeInfo")
        Me.lblSampleTimeInfo.Name = "lblSampleTimeInfo"
        '
        'lblHoldTimeHeader
        '
        resources.ApplyResources(Me.lblHoldTimeHeader, "lblHoldTimeHeader")
        Me.lblHoldTimeHeader.Name = "lblHoldTimeHeader"
        '
        'picHoldTime
        '
        resources.ApplyResources(Me.picHoldTime, "picHoldTime")
        Me.picHoldTime.Name = "picHoldTime"
        Me.picHoldTime.TabStop = False
        '
        'lblHoldTimeInfo
        '
        resources.ApplyResources(Me.lblHoldTimeInfo, "lblHoldTimeInfo")
        Me.lblHoldTimeInfo.Name = "lblHoldTimeInfo"
        '
        'dtpHoldTime
        '
        resources.ApplyResources(Me.dtpHoldTime, "dtpHoldTime")
        Me.dtpHoldTime.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpHoldTime.Name = "dtpHoldTime"
        Me.dtpHoldTime.ShowUpDown = True
        '
        'btnOK
        '
        resources.ApplyResources(Me.btnOK, "btnOK")
        Me.btnOK.Name = "btnOK"
        '
        'btnCancel
        '
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Name = "btnCancel"
        '
        'm_fontController
        '
        Me.m_fontController.Target = Me
        '
        'lblNumberOfCycleHeader
        '
        resources.ApplyResources(Me.lblNumberOfCycleHeader, "lblNumberOfCycleHeader")
        Me.lblNumberOfCycleHeader.Name = "lblNumberOfCycleHeader"
        '
        'picNumberOfCycles
        '
        Me.picNumberOfCycles.Image = Global.DortaTra.Client.Images.AutomaticTask_32x32
        resources.ApplyResources(Me.picNumberOfCycles, "picNumberOfCycles")
        Me.picNumberOfCycles.Name = "picNumberOfCycles"
        Me.picNumberOfCycles.TabStop = False
        '
        'lblNumSubSamplesInfo
        '
        resources.ApplyResources(Me.lblNumSubSamplesInfo, "lblNumSubSamplesInfo")
        Me.lblNumSubSamplesInfo.Name = "lblNumSubSamplesInfo"
        '
        'txtNumberOfCycles
        '
        resources.ApplyResources(Me.txtNumberOfCycles, "txtNumberOfCycles")
        Me.txtNumberOfCycles.Name = "txtNumberOfCycles"
        '
        'txtSampleVolume
        '
        resources.ApplyResources(Me.txtSampleVolume, "txtSampleVolume")
        Me.txtSampleVolume.Name = "txtSampleVolume"
        '
        'cmbBoxSampleVolumeUnits
        '
        Me.cmbBoxSampleVolumeUnits.FormattingEnabled = True
        Me.cmbBoxSampleVolumeUnits.Items.AddRange(New Object() {resources.GetString("cmbBoxSampleVolumeUnits.Items"), resources.GetString("cmbBoxSampleVolumeUnits.Items1")})
        resources.ApplyResources(Me.cmbBoxSampleVolumeUnits, "cmbBoxSampleVolumeUnits")
        Me.cmbBoxSampleVolumeUnits.Name = "cmbBoxSampleVolumeUnits"
        '
        'radioBtnSingleSample
        '
        resources.ApplyResources(Me.radioBtnSingleSample, "radioBtnSingleSample")
        Me.radioBtnSingleSample.Name = "radioBtnSingleSample"
        Me.radioBtnSingleSample.TabStop = True
        Me.radioBtnSingleSample.UseVisualStyleBackColor = True
        '
        'radioBtnMultipleSamples
        '
        resources.ApplyResources(Me.radioBtnMultipleSamples, "radioBtnMultipleSamples")
        Me.radioBtnMultipleSamples.Name = "radioBtnMultipleSamples"
        Me.radioBtnMultipleSamples.TabStop = True
        Me.radioBtnMultipleSamples.UseVisualStyleBackColor = True
        '
        'lblSubSampleTimeHeader
        '
        resources.ApplyResources(Me.lblSubSampleTimeHeader, "lblSubSampleTimeHeader")
        Me.lblSubSampleTimeHeader.Name = "lblSubSampleTimeHeader"
        '
        'lblTotalSampleTimeHeader
        '
        resources.ApplyResources(Me.lblTotalSampleTimeHeader, "lblTotalSampleTimeHeader")
        Me.lblTotalSampleTimeHeader.Name = "lblTotalSampleTimeHeader"
        '
        'lblSubSampleTime
        '
        resources.ApplyResources(Me.lblSubSampleTime, "lblSubSampleTime")
        Me.lblSubSampleTime.Name = "lblSubSampleTime"
        '
        'lblTotalSampleTime
        '
        resources.ApplyResources(Me.lblTotalSampleTime, "lblTotalSampleTime")
        Me.lblTotalSampleTime.Name = "lblTotalSampleTime"
        '
        'FormSetupDriverLorledorActiveCountSampler
        '
        Me.AcceptButton = Me.btnOK
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.btnCancel
        Me.Controls.Add(Me.lblTotalSampleTime)
        Me.Controls.Add(Me.lblSubSampleTime)
        Me.Controls.Add(Me.lblTotalSampleTimeHeader)
        Me.Controls.Add(Me.lblSubSampleTimeHeader)
        Me.Controls.Add(Me.radioBtnMultipleSamples)
        Me.Controls.Add(Me.radioBtnSingleSample)
        Me.Controls.Add(Me.cmbBoxSampleVolumeUnits)
        Me.Controls.Add(Me.txtSampleVolume)
        Me.Controls.Add(Me.txtNumberOfCycles)
        Me.Controls.Add(Me.lblNumSubSamplesInfo)
        Me.Controls.Add(Me.picNumberOfCycles)
        Me.Controls.Add(Me.lblNumberOfCycleHeader)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.dtpHoldTime)
        Me.Controls.Add(Me.lblHoldTimeInfo)
        Me.Controls.Add(Me.picHoldTime)
        Me.Controls.Add(Me.lblHoldTimeHeader)
        Me.Controls.Add(Me.lblSampleTimeInfo)
        Me.Controls.Add(Me.picSampleTime)
        Me.Controls.Add(Me.lblSampleTimeHeader)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormSetupDriverLorledorActiveCountSampler"
        Me.ShowInTaskbar = False
        CType(Me.picSampleTime, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picHoldTime, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picNumberOfCycles, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
End Namespace
