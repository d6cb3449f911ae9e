Namespace ParticleStandards
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormSetupStdReport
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormSetupStdReport))
        Me.tabMain = New System.Windows.Forms.TabControl()
        Me.pgGeneral = New System.Windows.Forms.TabPage()
        Me.cmbViewRights = New System.Windows.Forms.ComboBox()
        Me.lblViewRights = New System.Windows.Forms.Label()
        Me.cmbOwner = New System.Windows.Forms.ComboBox()
        Me.lblOwner = New System.Windows.Forms.Label()
        Me.txtName = New System.Windows.Forms.TextBox()
        Me.lblName = New System.Windows.Forms.Label()
        Me.pgCleanroom = New System.Windows.Forms.TabPage()
        Me.dtpTestTime = New System.Windows.Forms.DateTimePicker()
        Me.dtpTestDate = New System.Windows.Forms.DateTimePicker()
        Me.lblTestDate = New System.Windows.Forms.Label()
        Me.txtOperator = New System.Windows.Forms.TextBox()
        Me.lblOperator = New System.Windows.Forms.Label()
        Me.lblRoomInfoHeader = New Bribelio.WinForms.DividerLabel()
        Me.lblClassHeader = New Bribelio.WinForms.DividerLabel()
        Me.cmbRoomStatus = New System.Windows.Forms.ComboBox()
        Me.lblRoomStatus = New System.Windows.Forms.Label()
        Me.cmbRoomAirFlow = New System.Windows.Forms.ComboBox()
        Me.lblRoomAirFlow = New System.Windows.Forms.Label()
        Me.cmbRoomAreaUnits = New System.Windows.Forms.ComboBox()
        Me.txtRoomArea = New System.Windows.Forms.TextBox()
        Me.lblRoomArea = New System.Windows.Forms.Label()
        Me.cmbClassLevel = New System.Windows.Forms.ComboBox()
        Me.lblClassLevel = New System.Windows.Forms.Label()
        Me.cmbStandard = New System.Windows.Forms.ComboBox()
        Me.lblStandard = New System.Windows.Forms.Label()
        Me.pgData = New System.Windows.Forms.TabPage()
        Me.lblExcludedParticleSizes = New System.Windows.Forms.Label()
        Me.lblMDescriptorMessage = New System.Windows.Forms.Label()
        Me.grpTimeRange = New System.Windows.Forms.GroupBox()
        Me.dtpStaticEndTime = New System.Windows.Forms.DateTimePicker()
        Me.dtpStaticEndDate = New System.Windows.Forms.DateTimePicker()
        Me.lblStaticEnd = New System.Windows.Forms.Label()
        Me.dtpStaticStartTime = New System.Windows.Forms.DateTimePicker()
        Me.dtpStaticStartDate = New System.Windows.Forms.DateTimePicker()
        Me.lblStaticStart = New System.Windows.Forms.Label()
        Me.lstParticleSizes = New System.Windows.Forms.CheckedListBox()
        Me.lblParticleSizes = New System.Windows.Forms.Label()
        Me.lstLocations = New System.Windows.Forms.CheckedListBox()
        Me.lblLocations = New System.Windows.Forms.Label()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.m_fontController = New Bribelio.WinForms.FontController(Me.components)
        Me.tabMain.SuspendLayout()
        Me.pgGeneral.SuspendLayout()
        Me.pgCleanroom.SuspendLayout()
        Me.pgData.SuspendLayout()
        Me.grpTimeRange.SuspendLayout()
        Me.SuspendLayout()
        '
        'tabMain
        '
        Me.tabMain.Controls.Add(Me.pgGeneral)
        Me.tabMain.Controls.Add(Me.pgCleanroom)
        Me.tabMain.Controls.Add(Me.pgData)
        resources.ApplyResources(Me.tabMain, "tabMain")
        Me.tabMain.Name = "tabMain"
        Me.tabMain.SelectedIndex = 0
        '
        'pgGeneral
        '
        Me.pgGeneral.Controls.Add(Me.cmbViewRights)
        Me.pgGeneral.Controls.Add(Me.lblViewRights)
        Me.pgGeneral.Controls.Add(Me.cmbOwner)
        Me.pgGeneral.Controls.Add(Me.lblOwner)
        Me.pgGeneral.Controls.Add(Me.txtName)
        Me.pgGeneral.Controls.Add(Me.lblName)
        resources.ApplyResources(Me.pgGeneral, "pgGeneral")
        Me.pgGeneral.Name = "pgGeneral"
        Me.pgGeneral.UseVisualStyleBackColor = True
        '
        'cmbViewRights
        '
        Me.cmbViewRights.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.cmbViewRights, "cmbViewRights")
        Me.cmbViewRights.Name = "cmbViewRights"
        Me.cmbViewRights.Sorted = True
        '
        'lblViewRights
        '
        resources.ApplyResources(Me.lblViewRights, "lblViewRights")
        Me.lblViewRights.Name = "lblViewRights"
        '
        'cmbOwner
        '
        Me.cmbOwner.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.cmbOwner, "cmbOwner")
        Me.cmbOwner.Name = "cmbOwner"
        Me.cmbOwner.Sorted = True
        '
        'lblOwner
        '
        resources.ApplyResources(Me.lblOwner, "lblOwner")
        Me.lblOwner.Name = "lblOwner"
        '
        'txtName
        '
        resources.ApplyResources(Me.txtName, "txtName")
        Me.txtName.Name = "txtName"
        '
        'lblName
        '
        resources.ApplyResources(Me.lblName, "lblName")
        Me.lblName.Name = "lblName"
        '
        'pgCleanroom
        '
        Me.pgCleanroom.Controls.Add(Me.dtpTestTime)
        Me.pgCleanroom.Controls.Add(Me.dtpTestDate)
        Me.pgCleanroom.Controls.Add(Me.lblTestDate)
        Me.pgCleanroom.Controls.Add(Me.txtOperator)
        Me.pgCleanroom.Controls.Add(Me.lblOperator)
        Me.pgCleanroom.Controls.Add(Me.lblRoomInfoHeader)
        Me.pgCleanroom.Controls.Add(Me.lblClassHeader)
        Me.pgCleanroom.Controls.Add(Me.cmbRoomStatus)
        Me.pgCleanroom.Controls.Add(Me.lblRoomStatus)
        Me.pgCleanroom.Controls.Add(Me.cmbRoomAirFlow)
        Me.pgCleanroom.Controls.Add(Me.lblRoomAirFlow)
        Me.pgCleanroom.Controls.Add(Me.cmbRoomAreaUnits)
        Me.pgCleanroom.Controls.Add(Me.txtRoomArea)
        Me.pgCleanroom.Controls.Add(Me.lblRoomArea)
        Me.pgCleanroom.Controls.Add(Me.cmbClassLevel)
        Me.pgCleanroom.Controls.Add(Me.lblClassLevel)
        Me.pgCleanroom.Controls.Add(Me.cmbStandard)
        Me.pgCleanroom.Controls.Add(Me.lblStandard)
        resources.ApplyResources(Me.pgCleanroom, "pgCleanroom")
        Me.pgCleanroom.Name = "pgCleanroom"
        Me.pgCleanroom.UseVisualStyleBackColor = True
        '
        'dtpTestTime
        '
        resources.ApplyResources(Me.dtpTestTime, "dtpTestTime")
        Me.dtpTestTime.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpTestTime.Name = "dtpTestTime"
        Me.dtpTestTime.ShowUpDown = True
        '
        'dtpTestDate
        '
        resources.ApplyResources(Me.dtpTestDate, "dtpTestDate")
        Me.dtpTestDate.Name = "dtpTestDate"
        '
        'lblTestDate
        '
        resources.ApplyResources(Me.lblTestDate, "lblTestDate")
        Me.lblTestDate.Name = "lblTestDate"
        '
        'txtOperator
        '
        resources.ApplyResources(Me.txtOperator, "txtOperator")
        Me.txtOperator.Name = "txtOperator"
        '
        'lblOperator
        '
        resources.ApplyResources(Me.lblOperator, "lblOperator")
        Me.lblOperator.Name = "lblOperator"
        '
        'lblRoomInfoHeader
        '
        resources.ApplyResources(Me.lblRoomInfoHeader, "lblRoomInfoHeader")
        Me.lblRoomInfoHeader.Name = "lblRoomInfoHeader"
        '
        'lblClassHeader
        '
        resources.ApplyResources(Me.lblClassHeader, "lblClassHeader")
        Me.lblClassHeader.Name = "lblClassHeader"
        '
        'cmbRoomStatus
        '
        Me.cmbRoomStatus.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.cmbRoomStatus, "cmbRoomStatus")
        Me.cmbRoomStatus.Name = "cmbRoomStatus"
        Me.cmbRoomStatus.Sorted = True
        '
        'lblRoomStatus
        '
        resources.ApplyResources(Me.lblRoomStatus, "lblRoomStatus")
        Me.lblRoomStatus.Name = "lblRoomStatus"
        '
        'cmbRoomAirFlow
        '
        Me.cmbRoomAirFlow.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.cmbRoomAirFlow, "cmbRoomAirFlow")
        Me.cmbRoomAirFlow.Name = "cmbRoomAirFlow"
        Me.cmbRoomAirFlow.Sorted = True
        '
        'lblRoomAirFlow
        '
        resources.ApplyResources(Me.lblRoomAirFlow, "lblRoomAirFlow")
        Me.lblRoomAirFlow.Name = "lblRoomAirFlow"
        '
        'cmbRoomAreaUnits
        '
        Me.cmbRoomAreaUnits.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.cmbRoomAreaUnits, "cmbRoomAreaUnits")
        Me.cmbRoomAreaUnits.Name = "cmbRoomAreaUnits"
        Me.cmbRoomAreaUnits.Sorted = True
        '
        'txtRoomArea
        '
        resources.ApplyResources(Me.txtRoomArea, "txtRoomArea")
        Me.txtRoomArea.Name = "txtRoomArea"
        '
        'lblRoomArea
        '
        resources.ApplyResources(Me.lblRoomArea, "lblRoomArea")
        Me.lblRoomArea.Name = "lblRoomArea"
        '
        'cmbClassLevel
        '
        Me.cmbClassLevel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.cmbClassLevel, "cmbClassLevel")
        Me.cmbClassLevel.Name = "cmbClassLevel"
        '
        'lblClassLevel
        '
        resources.ApplyResources(Me.lblClassLevel, "lblClassLevel")
        Me.lblClassLevel.Name = "lblClassLevel"
        '
        'cmbStandard
        '
        Me.cmbStandard.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.cmbStandard, "cmbStandard")
        Me.cmbStandard.Name = "cmbStandard"
        Me.cmbStandard.Sorted = True
        '
        'lblStandard
        '
        resources.ApplyResources(Me.lblStandard, "lblStandard")
        Me.lblStandard.Name = "lblStandard"
        '
        'pgData
        '
        Me.pgData.Controls.Add(Me.lblExcludedParticleSizes)
        Me.pgData.Controls.Add(Me.lblMDescriptorMessage)
        Me.pgData.Controls.Add(Me.grpTimeRange)
        Me.pgData.Controls.Add(Me.lstParticleSizes)
        Me.pgData.Controls.Add(Me.lblParticleSizes)
        Me.pgData.Controls.Add(Me.lstLocations)
        Me.pgData.Controls.Add(Me.lblLocations)
        resources.ApplyResources(Me.pgData, "pgData")
        Me.pgData.Name = "pgData"
        Me.pgData.UseVisualStyleBackColor = True
        '
        'lblExcludedParticleSizes
        '
        resources.ApplyResources(Me.lblExcludedParticleSizes, "lblExcludedParticleSizes")
        Me.lblExcludedParticleSizes.ForeColor = System.Drawing.SystemColors.MenuHighlight
        Me.lblExcludedParticleSizes.Name = "lblExcludedParticleSizes"
        '
        'lblMDescriptorMessage
        '
        resources.ApplyResources(Me.lblMDescriptorMessage, "lblMDescriptorMessage")
        Me.lblMDescriptorMessage.ForeColor = System.Drawing.Color.DarkRed
        Me.lblMDescriptorMessage.Name = "lblMDescriptorMessage"
        '
        'grpTimeRange
        '
        Me.grpTimeRange.Controls.Add(Me.dtpStaticEndTime)
        Me.grpTimeRange.Controls.Add(Me.dtpStaticEndDate)
        Me.grpTimeRange.Controls.Add(Me.lblStaticEnd)
        Me.grpTimeRange.Controls.Add(Me.dtpStaticStartTime)
        Me.grpTimeRange.Controls.Add(Me.dtpStaticStartDate)
        Me.grpTimeRange.Controls.Add(Me.lblStaticStart)
        resources.ApplyResources(Me.grpTimeRange, "grpTimeRange")
        Me.grpTimeRange.Name = "grpTimeRange"
        Me.grpTimeRange.TabStop = False
        '
        'dtpStaticEndTime
        '
        resources.ApplyResources(Me.dtpStaticEndTime, "dtpStaticEndTime")
        Me.dtpStaticEndTime.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpStaticEndTime.Name = "dtpStaticEndTime"
        Me.dtpStaticEndTime.ShowUpDown = True
        '
        'dtpStaticEndDate
        '
        resources.ApplyResources(Me.dtpStaticEndDate, "dtpStaticEndDate")
        Me.dtpStaticEndDate.Name = "dtpStaticEndDate"
        '
        'lblStaticEnd
        '
        resources.ApplyResources(Me.lblStaticEnd, "lblStaticEnd")
        Me.lblStaticEnd.Name = "lblStaticEnd"
        '
        'dtpStaticStartTime
        '
        resources.ApplyResources(Me.dtpStaticStartTime, "dtpStaticStartTime")
        Me.dtpStaticStartTime.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpStaticStartTime.Name = "dtpStaticStartTime"
        Me.dtpStaticStartTime.ShowUpDown = True
        '
        'dtpStaticStartDate
        '
        resources.ApplyResources(Me.dtpStaticStartDate, "dtpStaticStartDate")
        Me.dtpStaticStartDate.Name = "dtpStaticStartDate"
        '
        'lblStaticStart
        '
        resources.ApplyResources(Me.lblStaticStart, "lblStaticStart")
        Me.lblStaticStart.Name = "lblStaticStart"
        '
        'lstParticleSizes
        '
        Me.lstParticleSizes.CheckOnClick = True
        resources.ApplyResources(Me.lstParticleSizes, "lstParticleSizes")
        Me.lstParticleSizes.Name = "lstParticleSizes"
        '
        'lblParticleSizes
        '
        resources.ApplyResources(Me.lblParticleSizes, "lblParticleSizes")
        Me.lblParticleSizes.Name = "lblParticleSizes"
        '
        'lstLocations
        '
        Me.lstLocations.CheckOnClick = True
        resources.ApplyResources(Me.lstLocations, "lstLocations")
        Me.lstLocations.Name = "lstLocations"
        Me.lstLocations.Sorted = True
        '
        'lblLocations
        '
        resources.ApplyResources(Me.lblLocations, "lblLocations")
        Me.lblLocations.Name = "lblLocations"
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
        'm_fontController
        '
        Me.m_fontController.Target = Me
        '
        'FormSetupStdReport
        '
        Me.AcceptButton = Me.btnOK
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.btnCancel
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.tabMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormSetupStdReport"
        Me.ShowInTaskbar = False
        Me.tabMain.ResumeLayout(False)
        Me.pgGeneral.ResumeLayout(False)
        Me.pgGeneral.PerformLayout()
        Me.pgCleanroom.ResumeLayout(False)
        Me.pgCleanroom.PerformLayout()
        Me.pgData.ResumeLayout(False)
        Me.pgData.PerformLayout()
        Me.grpTimeRange.ResumeLayout(False)
        Me.grpTimeRange.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents tabMain As System.Windows.Forms.TabControl
    Friend WithEvents pgGeneral As System.Windows.Forms.TabPage
    Friend WithEvents pgData As System.Windows.Forms.TabPage
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents lblName As System.Windows.Forms.Label
    Friend WithEvents txtName As System.Windows.Forms.TextBox
    Friend WithEvents lblOwner As System.Windows.Forms.Label
    Friend WithEvents cmbOwner As System.Windows.Forms.ComboBox
    Friend WithEvents lblViewRights As System.Windows.Forms.Label
    Friend WithEvents cmbViewRights As System.Windows.Forms.ComboBox
    Friend WithEvents lblLocations As System.Windows.Forms.Label
    Friend WithEvents lstLocations As System.Windows.Forms.CheckedListBox
    Friend WithEvents lblParticleSizes As System.Windows.Forms.Label
    Friend WithEvents lstParticleSizes As System.Windows.Forms.CheckedListBox
    Friend WithEvents grpTimeRange As System.Windows.Forms.GroupBox
    Friend WithEvents dtpStaticEndTime As System.Windows.Forms.DateTimePicker
    Friend WithEvents dtpStaticEndDate As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblStaticEnd As System.Windows.Forms.Label
    Friend WithEvents dtpStaticStartTime As System.Windows.Forms.DateTimePicker
    Friend WithEvents dtpStaticStartDate As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblStaticStart As System.Windows.Forms.Label
    Friend WithEvents pgCleanroom As System.Windows.Forms.TabPage
    Friend WithEvents lblStandard As System.Windows.Forms.Label
    Friend WithEvents cmbStandard As System.Windows.Forms.ComboBox
    Friend WithEvents lblClassLevel As System.Windows.Forms.Label
    Friend WithEvents cmbClassLevel As System.Windows.Forms.ComboBox
    Friend WithEvents lblRoomArea As System.Windows.Forms.Label
    Friend WithEvents txtRoomArea As System.Windows.Forms.TextBox
    Friend WithEvents cmbRoomAreaUnits As System.Windows.Forms.ComboBox
    Friend WithEvents lblRoomAirFlow As System.Windows.Forms.Label
    Friend WithEvents cmbRoomAirFlow As System.Windows.Forms.ComboBox
    Friend WithEvents lblRoomStatus As System.Windows.Forms.Label
    Friend WithEvents cmbRoomStatus As System.Windows.Forms.ComboBox
    Friend WithEvents lblClassHeader As Bribelio.WinForms.DividerLabel
    Friend WithEvents m_fontController As Bribelio.WinForms.FontController
    Friend WithEvents lblOperator As Windows.Forms.Label
    Friend WithEvents txtOperator As Windows.Forms.TextBox
    Friend WithEvents dtpTestDate As Windows.Forms.DateTimePicker
    Friend WithEvents lblTestDate As Windows.Forms.Label
    Friend WithEvents dtpTestTime As Windows.Forms.DateTimePicker
    Friend WithEvents lblMDescriptorMessage As Windows.Forms.Label
    Friend WithEvents lblExcludedParticleSizes As Windows.Forms.Label
    Friend WithEvents lblRoomInfoHeader As Bribelio.WinForms.DividerLabel
End Class
End Namespace
