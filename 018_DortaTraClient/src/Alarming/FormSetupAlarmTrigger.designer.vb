Namespace Alarming
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormSetupAlarmTrigger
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormSetupAlarmTrigger))
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.tabMain = New System.Windows.Forms.TabControl
        Me.pgGeneral = New System.Windows.Forms.TabPage
        Me.chkEnable = New System.Windows.Forms.CheckBox
        Me.lblEnableHeader = New Bribelio.WinForms.DividerLabel
        Me.cmbAggregateType = New System.Windows.Forms.ComboBox
        Me.lblAggregateInfo = New System.Windows.Forms.Label
        Me.lblDataInfo = New System.Windows.Forms.Label
        Me.lblDataHeader = New Bribelio.WinForms.DividerLabel
        Me.txtName = New System.Windows.Forms.TextBox
        Me.lblNameInfo = New System.Windows.Forms.Label
        Me.lblNameHeader = New Bribelio.WinForms.DividerLabel
        Me.cmbDataType = New System.Windows.Forms.ComboBox
        Me.pgLimits = New System.Windows.Forms.TabPage
        Me.chkboxAlarmDelaysEnabled = New System.Windows.Forms.CheckBox
        Me.lblYSamples = New System.Windows.Forms.Label
        Me.lblXStatusFlags = New System.Windows.Forms.Label
        Me.txtboxAlarmDelayTotalCount = New System.Windows.Forms.TextBox
        Me.txtboxAlarmDelayCount = New System.Windows.Forms.TextBox
        Me.lblAlarmDelayInfo = New System.Windows.Forms.Label
        Me.lblAlarmDelayHeader = New Bribelio.WinForms.DividerLabel
        Me.cmbUnits = New System.Windows.Forms.ComboBox
        Me.lblUnitsInfo = New System.Windows.Forms.Label
        Me.lblLimitsHeader = New Bribelio.WinForms.DividerLabel
        Me.lblUnitsHeader = New Bribelio.WinForms.DividerLabel
        Me.picAlarmLow = New System.Windows.Forms.PictureBox
        Me.picWarningLow = New System.Windows.Forms.PictureBox
        Me.picWarningHigh = New System.Windows.Forms.PictureBox
        Me.picAlarmHigh = New System.Windows.Forms.PictureBox
        Me.txtAlarmLow = New System.Windows.Forms.TextBox
        Me.chkAlarmLow = New System.Windows.Forms.CheckBox
        Me.txtWarningLow = New System.Windows.Forms.TextBox
        Me.chkWarningLow = New System.Windows.Forms.CheckBox
        Me.txtWarningHigh = New System.Windows.Forms.TextBox
        Me.chkWarningHigh = New System.Windows.Forms.CheckBox
        Me.txtAlarmHigh = New System.Windows.Forms.TextBox
        Me.chkAlarmHigh = New System.Windows.Forms.CheckBox
        Me.pgLocations = New System.Windows.Forms.TabPage
        Me.radLocationsSelected = New System.Windows.Forms.RadioButton
        Me.radLocationsAll = New System.Windows.Forms.RadioButton
        Me.grpLocations = New System.Windows.Forms.GroupBox
        Me.btnLocationRemove = New System.Windows.Forms.Button
        Me.btnLocationAdd = New System.Windows.Forms.Button
        Me.lstLocations = New System.Windows.Forms.ListBox
        Me.m_fontController = New Bribelio.WinForms.FontController(Me.components)
        Me.tabMain.SuspendLayout()
        Me.pgGeneral.SuspendLayout()
        Me.pgLimits.SuspendLayout()
        CType(Me.picAlarmLow, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picWarningLow, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picWarningHigh, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picAlarmHigh, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pgLocations.SuspendLayout()
        Me.grpLocations.SuspendLayout()
        Me.SuspendLayout()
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
        'tabMain
        '
        Me.tabMain.Controls.Add(Me.pgGeneral)
        Me.tabMain.Controls.Add(Me.pgLimits)
        Me.tabMain.Controls.Add(Me.pgLocations)
        resources.ApplyResources(Me.tabMain, "tabMain")
        Me.tabMain.Name = "tabMain"
        Me.tabMain.SelectedIndex = 0
        '
        'pgGeneral
        '
        Me.pgGeneral.Controls.Add(Me.chkEnable)
        Me.pgGeneral.Controls.Add(Me.lblEnableHeader)
        Me.pgGeneral.Controls.Add(Me.cmbAggregateType)
        Me.pgGeneral.Controls.Add(Me.lblAggregateInfo)
        Me.pgGeneral.Controls.Add(Me.lblDataInfo)
        Me.pgGeneral.Controls.Add(Me.lblDataHeader)
        Me.pgGeneral.Controls.Add(Me.txtName)
        Me.pgGeneral.Controls.Add(Me.lblNameInfo)
        Me.pgGeneral.Controls.Add(Me.lblNameHeader)
        Me.pgGeneral.Controls.Add(Me.cmbDataType)
        resources.ApplyResources(Me.pgGeneral, "pgGeneral")
        Me.pgGeneral.Name = "pgGeneral"
        Me.pgGeneral.UseVisualStyleBackColor = True
        '
        'chkEnable
        '
        resources.ApplyResources(Me.chkEnable, "chkEnable")
        Me.chkEnable.Checked = True
        Me.chkEnable.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkEnable.Name = "chkEnable"
        '
        'lblEnableHeader
        '
        resources.ApplyResources(Me.lblEnableHeader, "lblEnableHeader")
        Me.lblEnableHeader.Name = "lblEnableHeader"
        '
        'cmbAggregateType
        '
        Me.cmbAggregateType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.cmbAggregateType, "cmbAggregateType")
        Me.cmbAggregateType.Name = "cmbAggregateType"
        Me.cmbAggregateType.Sorted = True
        '
        'lblAggregateInfo
        '
        resources.ApplyResources(Me.lblAggregateInfo, "lblAggregateInfo")
        Me.lblAggregateInfo.Name = "lblAggregateInfo"
        '
        'lblDataInfo
        '
        resources.ApplyResources(Me.lblDataInfo, "lblDataInfo")
        Me.lblDataInfo.Name = "lblDataInfo"
        '
        'lblDataHeader
        '
        resources.ApplyResources(Me.lblDataHeader, "lblDataHeader")
        Me.lblDataHeader.Name = "lblDataHeader"
        '
        'txtName
        '
        resources.ApplyResources(Me.txtName, "txtName")
        Me.txtName.Name = "txtName"
        '
        'lblNameInfo
        '
        resources.ApplyResources(Me.lblNameInfo, "lblNameInfo")
        Me.lblNameInfo.Name = "lblNameInfo"
        '
        'lblNameHeader
        '
        resources.ApplyResources(Me.lblNameHeader, "lblNameHeader")
        Me.lblNameHeader.Name = "lblNameHeader"
        '
        'cmbDataType
        '
        Me.cmbDataType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.cmbDataType, "cmbDataType")
        Me.cmbDataType.Name = "cmbDataType"
        '
        'pgLimits
        '
        Me.pgLimits.Controls.Add(Me.chkboxAlarmDelaysEnabled)
        Me.pgLimits.Controls.Add(Me.lblYSamples)
        Me.pgLimits.Controls.Add(Me.lblXStatusFlags)
        Me.pgLimits.Controls.Add(Me.txtboxAlarmDelayTotalCount)
        Me.pgLimits.Controls.Add(Me.txtboxAlarmDelayCount)
        Me.pgLimits.Controls.Add(Me.lblAlarmDelayInfo)
        Me.pgLimits.Controls.Add(Me.lblAlarmDelayHeader)
        Me.pgLimits.Controls.Add(Me.cmbUnits)
        Me.pgLimits.Controls.Add(Me.lblUnitsInfo)
        Me.pgLimits.Controls.Add(Me.lblLimitsHeader)
        Me.pgLimits.Controls.Add(Me.lblUnitsHeader)
        Me.pgLimits.Controls.Add(Me.picAlarmLow)
        Me.pgLimits.Controls.Add(Me.picWarningLow)
        Me.pgLimits.Controls.Add(Me.picWarningHigh)
        Me.pgLimits.Controls.Add(Me.picAlarmHigh)
        Me.pgLimits.Controls.Add(Me.txtAlarmLow)
        Me.pgLimits.Controls.Add(Me.chkAlarmLow)
        Me.pgLimits.Controls.Add(Me.txtWarningLow)
        Me.pgLimits.Controls.Add(Me.chkWarningLow)
        Me.pgLimits.Controls.Add(Me.txtWarningHigh)
        Me.pgLimits.Controls.Add(Me.chkWarningHigh)
        Me.pgLimits.Controls.Add(Me.txtAlarmHigh)
        Me.pgLimits.Controls.Add(Me.chkAlarmHigh)
        resources.ApplyResources(Me.pgLimits, "pgLimits")
        Me.pgLimits.Name = "pgLimits"
        Me.pgLimits.UseVisualStyleBackColor = True
        '
        'chkboxAlarmDelaysEnabled
        '
        resources.ApplyResources(Me.chkboxAlarmDelaysEnabled, "chkboxAlarmDelaysEnabled")
        Me.chkboxAlarmDelaysEnabled.Name = "chkboxAlarmDelaysEnabled"
        Me.chkboxAlarmDelaysEnabled.UseVisualStyleBackColor = True
        '
        'lblYSamples
        '
        resources.ApplyResources(Me.lblYSamples, "lblYSamples")
        Me.lblYSamples.Name = "lblYSamples"
        '
        'lblXStatusFlags
        '
        resources.ApplyResources(Me.lblXStatusFlags, "lblXStatusFlags")
        Me.lblXStatusFlags.Name = "lblXStatusFlags"
        '
        'txtboxAlarmDelayTotalCount
        '
        resources.ApplyResources(Me.txtboxAlarmDelayTotalCount, "txtboxAlarmDelayTotalCount")
        Me.txtboxAlarmDelayTotalCount.Name = "txtboxAlarmDelayTotalCount"
        '
        'txtboxAlarmDelayCount
        '
        resources.ApplyResources(Me.txtboxAlarmDelayCount, "txtboxAlarmDelayCount")
        Me.txtboxAlarmDelayCount.Name = "txtboxAlarmDelayCount"
        '
        'lblAlarmDelayInfo
        '
        resources.ApplyResources(Me.lblAlarmDelayInfo, "lblAlarmDelayInfo")
        Me.lblAlarmDelayInfo.Name = "lblAlarmDelayInfo"
        '
        'lblAlarmDelayHeader
        '
        resources.ApplyResources(Me.lblAlarmDelayHeader, "lblAlarmDelayHeader")
        Me.lblAlarmDelayHeader.Name = "lblAlarmDelayHeader"
        '
        'cmbUnits
        '
        Me.cmbUnits.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.cmbUnits, "cmbUnits")
        Me.cmbUnits.Name = "cmbUnits"
        Me.cmbUnits.Sorted = True
        '
        'lblUnitsInfo
        '
        resources.ApplyResources(Me.lblUnitsInfo, "lblUnitsInfo")
        Me.lblUnitsInfo.Name = "lblUnitsInfo"
        '
        'lblLimitsHeader
        '
        resources.ApplyResources(Me.lblLimitsHeader, "lblLimitsHeader")
        Me.lblLimitsHeader.Name = "lblLimitsHeader"
        '
        'lblUnitsHeader
        '
        resources.ApplyResources(Me.lblUnitsHeader, "lblUnitsHeader")
        Me.lblUnitsHeader.Name = "lblUnitsHeader"
        '
        'picAlarmLow
        '
        Me.picAlarmLow.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.picAlarmLow, "picAlarmLow")
        Me.picAlarmLow.Name = "picAlarmLow"
        Me.picAlarmLow.TabStop = False
        '
        'picWarningLow
        '
        Me.picWarningLow.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.picWarningLow, "picWarningLow")
        Me.picWarningLow.Name = "picWarningLow"
        Me.picWarningLow.TabStop = False
        '
        'picWarningHigh
        '
        Me.picWarningHigh.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.picWarningHigh, "picWarningHigh")
        Me.picWarningHigh.Name = "picWarningHigh"
        Me.picWarningHigh.TabStop = False
        '
        'picAlarmHigh
        '
        Me.picAlarmHigh.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.picAlarmHigh, "picAlarmHigh")
        Me.picAlarmHigh.Name = "picAlarmHigh"
        Me.picAlarmHigh.TabStop = False
        '
        'txtAlarmLow
        '
        resources.ApplyResources(Me.txtAlarmLow, "txtAlarmLow")
        Me.txtAlarmLow.Name = "txtAlarmLow"
        '
        'chkAlarmLow
        '
        resources.ApplyResources(Me.chkAlarmLow, "chkAlarmLow")
        Me.chkAlarmLow.Name = "chkAlarmLow"
        '
        'txtWarningLow
        '
        resources.ApplyResources(Me.txtWarningLow, "txtWarningLow")
        Me.txtWarningLow.Name = "txtWarningLow"
        '
        'chkWarningLow
        '
        resources.ApplyResources(Me.chkWarningLow, "chkWarningLow")
        Me.chkWarningLow.Name = "chkWarningLow"
        '
        'txtWarningHigh
        '
        resources.ApplyResources(Me.txtWarningHigh, "txtWarningHigh")
        Me.txtWarningHigh.Name = "txtWarningHigh"
        '
        'chkWarningHigh
        '
        resources.ApplyResources(Me.chkWarningHigh, "chkWarningHigh")
        Me.chkWarningHigh.Name = "chkWarningHigh"
        '
        'txtAlarmHigh
        '
        resources.ApplyResources(Me.txtAlarmHigh, "txtAlarmHigh")
        Me.txtAlarmHigh.Name = "txtAlarmHigh"
        '
        'chkAlarmHigh
        '
        resources.ApplyResources(Me.chkAlarmHigh, "chkAlarmHigh")
        Me.chkAlarmHigh.Name = "chkAlarmHigh"
        '
        'pgLocations
        '
        Me.pgLocations.Controls.Add(Me.radLocationsSelected)
        Me.pgLocations.Controls.Add(Me.radLocationsAll)
        Me.pgLocations.Controls.Add(Me.grpLocations)
        resources.ApplyResources(Me.pgLocations, "pgLocations")
        Me.pgLocations.Name = "pgLocations"
        Me.pgLocations.UseVisualStyleBackColor = True
        '
        'radLocationsSelected
        '
        resources.ApplyResources(Me.radLocationsSelected, "radLocationsSelected")
        Me.radLocationsSelected.Name = "radLocationsSelected"
        '
        'radLocationsAll
        '
        resources.ApplyResources(Me.radLocationsAll, "radLocationsAll")
        Me.radLocationsAll.Checked = True
        Me.radLocationsAll.Name = "radLocationsAll"
        Me.radLocationsAll.TabStop = True
        '
        'grpLocations
        '
        Me.grpLocations.Controls.Add(Me.btnLocationRemove)
        Me.grpLocations.Controls.Add(Me.btnLocationAdd)
        Me.grpLocations.Controls.Add(Me.lstLocations)
        resources.ApplyResources(Me.grpLocations, "grpLocations")
        Me.grpLocations.Name = "grpLocations"
        Me.grpLocations.TabStop = False
        '
        'btnLocationRemove
        '
        resources.ApplyResources(Me.btnLocationRemove, "btnLocationRemove")
        Me.btnLocationRemove.Name = "btnLocationRemove"
        '
        'btnLocationAdd
        '
        resources.ApplyResources(Me.btnLocationAdd, "btnLocationAdd")
        Me.btnLocationAdd.Name = "btnLocationAdd"
        '
        'lstLocations
        '
        resources.ApplyResources(Me.lstLocations, "lstLocations")
        Me.lstLocations.Name = "lstLocations"
        Me.lstLocations.Sorted = True
        '
        'm_fontController
        '
        Me.m_fontController.Target = Me
        '
        'FormSetupAlarmTrigger
        '
        Me.AcceptButton = Me.btnOK
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.btnCancel
        Me.Controls.Add(Me.tabMain)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormSetupAlarmTrigger"
        Me.ShowInTaskbar = False
        Me.tabMain.ResumeLayout(False)
        Me.pgGeneral.ResumeLayout(False)
        Me.pgGeneral.PerformLayout()
        Me.pgLimits.ResumeLayout(False)
        Me.pgLimits.PerformLayout()
        CType(Me.picAlarmLow, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picWarningLow, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picWarningHigh, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picAlarmHigh, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pgLocations.ResumeLayout(False)
        Me.pgLocations.PerformLayout()
        Me.grpLocations.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents tabMain As System.Windows.Forms.TabControl
    Friend WithEvents pgGeneral As System.Windows.Forms.TabPage
    Friend WithEvents pgLocations As System.Windows.Forms.TabPage
    Friend WithEvents pgLimits As System.Windows.Forms.TabPage
    Friend WithEvents txtName As System.Windows.Forms.TextBox
    Friend WithEvents cmbDataType As System.Windows.Forms.ComboBox
    Friend WithEvents radLocationsAll As System.Windows.Forms.RadioButton
    Friend WithEvents radLocationsSelected As System.Windows.Forms.RadioButton
    Friend WithEvents grpLocations As System.Windows.Forms.GroupBox
    Friend WithEvents lstLocations As System.Windows.Forms.ListBox
    Friend WithEvents btnLocationRemove As System.Windows.Forms.Button
    Friend WithEvents btnLocationAdd As System.Windows.Forms.Button
    Friend WithEvents cmbUnits As System.Windows.Forms.ComboBox
    Friend WithEvents chkAlarmHigh As System.Windows.Forms.CheckBox
    Friend WithEvents txtAlarmHigh As System.Windows.Forms.TextBox
    Friend WithEvents chkWarningHigh As System.Windows.Forms.CheckBox
    Friend WithEvents txtWarningHigh As System.Windows.Forms.TextBox
    Friend WithEvents chkWarningLow As System.Windows.Forms.CheckBox
    Friend WithEvents txtWarningLow As System.Windows.Forms.TextBox
    Friend WithEvents chkAlarmLow As System.Windows.Forms.CheckBox
    Friend WithEvents txtAlarmLow As System.Windows.Forms.TextBox
    Friend WithEvents picAlarmHigh As System.Windows.Forms.PictureBox
    Friend WithEvents picWarningHigh As System.Windows.Forms.PictureBox
    Friend WithEvents picWarningLow As System.Windows.Forms.PictureBox
    Friend WithEvents picAlarmLow As System.Windows.Forms.PictureBox
    Friend WithEvents lblNameHeader As Bribelio.WinForms.DividerLabel
    Friend WithEvents lblNameInfo As System.Windows.Forms.Label
    Friend WithEvents lblDataHeader As Bribelio.WinForms.DividerLabel
    Friend WithEvents lblDataInfo As System.Windows.Forms.Label
    Friend WithEvents lblAggregateInfo As System.Windows.Forms.Label
    Friend WithEvents cmbAggregateType As System.Windows.Forms.ComboBox
    Friend WithEvents lblUnitsHeader As Bribelio.WinForms.DividerLabel
    Friend WithEvents lblLimitsHeader As Bribelio.WinForms.DividerLabel
    Friend WithEvents lblUnitsInfo As System.Windows.Forms.Label
    Friend WithEvents lblEnableHeader As Bribelio.WinForms.DividerLabel
    Friend WithEvents m_fontController As Bribelio.WinForms.FontController
    Friend WithEvents lblYSamples As System.Windows.Forms.Label
    Friend WithEvents lblXStatusFlags As System.Windows.Forms.Label
    Friend WithEvents txtboxAlarmDelayTotalCount As System.Windows.Forms.TextBox
    Friend WithEvents txtboxAlarmDelayCount As System.Windows.Forms.TextBox
    Friend WithEvents lblAlarmDelayInfo As System.Windows.Forms.Label
    Friend WithEvents lblAlarmDelayHeader As Bribelio.WinForms.DividerLabel
    Friend WithEvents chkboxAlarmDelaysEnabled As System.Windows.Forms.CheckBox
    Friend WithEvents chkEnable As System.Windows.Forms.CheckBox
End Class
End Namespace
