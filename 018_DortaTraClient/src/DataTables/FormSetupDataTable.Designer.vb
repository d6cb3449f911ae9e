Namespace DataTables
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormSetupDataTable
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

    Friend WithEvents tabMain As System.Windows.Forms.TabControl
    Friend WithEvents pgGeneral As System.Windows.Forms.TabPage
    Friend WithEvents pgData As System.Windows.Forms.TabPage
    Friend WithEvents pgTimeRange As System.Windows.Forms.TabPage
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button

    Friend WithEvents lblName As System.Windows.Forms.Label
    Friend WithEvents txtName As System.Windows.Forms.TextBox
    Friend WithEvents lblOwner As System.Windows.Forms.Label
    Friend WithEvents cmbOwner As System.Windows.Forms.ComboBox
    Friend WithEvents lblViewRights As System.Windows.Forms.Label
    Friend WithEvents cmbViewRights As System.Windows.Forms.ComboBox

    Friend WithEvents radStatic As System.Windows.Forms.RadioButton
    Friend WithEvents lblStaticStart As System.Windows.Forms.Label
    Friend WithEvents dtpStaticStartDate As System.Windows.Forms.DateTimePicker
    Friend WithEvents dtpStaticStartTime As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblStaticEnd As System.Windows.Forms.Label
    Friend WithEvents dtpStaticEndDate As System.Windows.Forms.DateTimePicker
    Friend WithEvents dtpStaticEndTime As System.Windows.Forms.DateTimePicker
    Friend WithEvents radRolling As System.Windows.Forms.RadioButton
    Friend WithEvents lblRollingDays As System.Windows.Forms.Label
    Friend WithEvents cmbRollingDays As System.Windows.Forms.ComboBox
    Friend WithEvents lblRollingTime As System.Windows.Forms.Label
    Friend WithEvents dtpRollingTime As System.Windows.Forms.DateTimePicker

    Friend WithEvents grpData As System.Windows.Forms.GroupBox
    Friend WithEvents grpDataSetNames As System.Windows.Forms.GroupBox
    Friend WithEvents chkShowChannel As System.Windows.Forms.CheckBox
    Friend WithEvents chkShowLocation As System.Windows.Forms.CheckBox
    Friend WithEvents chkShowInstrument As System.Windows.Forms.CheckBox
    Friend WithEvents lstData As System.Windows.Forms.ListBox
    Friend WithEvents btnDataAdd As System.Windows.Forms.Button
    Friend WithEvents btnDataRemove As System.Windows.Forms.Button
    Friend WithEvents btnDataMoveDown As System.Windows.Forms.Button
    Friend WithEvents btnDataMoveUp As System.Windows.Forms.Button
    Friend WithEvents lblAddDataTip As System.Windows.Forms.Label

    Friend WithEvents m_fontController As Bribelio.WinForms.FontController

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormSetupDataTable))
        Me.tabMain = New System.Windows.Forms.TabControl()
        Me.pgGeneral = New System.Windows.Forms.TabPage()
        Me.cmbViewRights = New System.Windows.Forms.ComboBox()
        Me.lblViewRights = New System.Windows.Forms.Label()
        Me.cmbOwner = New System.Windows.Forms.ComboBox()
        Me.lblOwner = New System.Windows.Forms.Label()
        Me.txtName = New System.Windows.Forms.TextBox()
        Me.lblName = New System.Windows.Forms.Label()
        Me.pgData = New System.Windows.Forms.TabPage()
        Me.grpDataSetNames = New System.Windows.Forms.GroupBox()
        Me.chkShowChannel = New System.Windows.Forms.CheckBox()
        Me.chkShowLocation = New System.Windows.Forms.CheckBox()
        Me.chkShowInstrument = New System.Windows.Forms.CheckBox()
        Me.grpData = New System.Windows.Forms.GroupBox()
        Me.lblAddDataTip = New System.Windows.Forms.Label()
        Me.btnDataMoveDown = New System.Windows.Forms.Button()
        Me.btnDataMoveUp = New System.Windows.Forms.Button()
        Me.lstData = New System.Windows.Forms.ListBox()
        Me.btnDataRemove = New System.Windows.Forms.Button()
        Me.btnDataAdd = New System.Windows.Forms.Button()
        Me.pgTimeRange = New System.Windows.Forms.TabPage()
        Me.dtpRollingTime = New System.Windows.Forms.DateTimePicker()
        Me.lblRollingTime = New System.Windows.Forms.Label()
        Me.cmbRollingDays = New System.Windows.Forms.ComboBox()
        Me.lblRollingDays = New System.Windows.Forms.Label()
        Me.radRolling = New System.Windows.Forms.RadioButton()
        Me.dtpStaticEndTime = New System.Windows.Forms.DateTimePicker()
        Me.dtpStaticEndDate = New System.Windows.Forms.DateTimePicker()
        Me.lblStaticEnd = New System.Windows.Forms.Label()
        Me.dtpStaticStartTime = New System.Windows.Forms.DateTimePicker()
        Me.dtpStaticStartDate = New System.Windows.Forms.DateTimePicker()
        Me.lblStaticStart = New System.Windows.Forms.Label()
        Me.radStatic = New System.Windows.Forms.RadioButton()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.m_fontController = New Bribelio.WinForms.FontController(Me.components)
        Me.tabMain.SuspendLayout()
        Me.pgGeneral.SuspendLayout()
        Me.pgData.SuspendLayout()
        Me.grpDataSetNames.SuspendLayout()
        Me.grpData.SuspendLayout()
        Me.pgTimeRange.SuspendLayout()
        Me.SuspendLayout()
        '
        'tabMain
        '
        Me.tabMain.Controls.Add(Me.pgGeneral)
        Me.tabMain.Controls.Add(Me.pgData)
        Me.tabMain.Controls.Add(Me.pgTimeRange)
        resources.ApplyResources(Me.tabMain, "tabMain")
        Me.tabMain.Name = "tabMain"
        Me.tabMain.SelectedIndex = 0
        '
        'pgGeneral
        '
        Me.pgGeneral.BackColor = System.Drawing.Color.Transparent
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
        'pgData
        '
        Me.pgData.BackColor = System.Drawing.Color.Transparent
        Me.pgData.Controls.Add(Me.grpDataSetNames)
        Me.pgData.Controls.Add(Me.grpData)
        resources.ApplyResources(Me.pgData, "pgData")
        Me.pgData.Name = "pgData"
        Me.pgData.UseVisualStyleBackColor = True
        '
        'grpDataSetNames
        '
        Me.grpDataSetNames.Controls.Add(Me.chkShowChannel)
        Me.grpDataSetNames.Controls.Add(Me.chkShowLocation)
        Me.grpDataSetNames.Controls.Add(Me.chkShowInstrument)
        resources.ApplyResources(Me.grpDataSetNames, "grpDataSetNames")
        Me.grpDataSetNames.Name = "grpDataSetNames"
        Me.grpDataSetNames.TabStop = False
        '
        'chkShowChannel
        '
        resources.ApplyResources(Me.chkShowChannel, "chkShowChannel")
        Me.chkShowChannel.Name = "chkShowChannel"
        '
        'chkShowLocation
        '
        resources.ApplyResources(Me.chkShowLocation, "chkShowLocation")
        Me.chkShowLocation.Name = "chkShowLocation"
        '
        'chkShowInstrument
        '
        resources.ApplyResources(Me.chkShowInstrument, "chkShowInstrument")
        Me.chkShowInstrument.Name = "chkShowInstrument"
        '
        'grpData
        '
        Me.grpData.Controls.Add(Me.lblAddDataTip)
        Me.grpData.Controls.Add(Me.btnDataMoveDown)
        Me.grpData.Controls.Add(Me.btnDataMoveUp)
        Me.grpData.Controls.Add(Me.lstData)
        Me.grpData.Controls.Add(Me.btnDataRemove)
        Me.grpData.Controls.Add(Me.btnDataAdd)
        resources.ApplyResources(Me.grpData, "grpData")
        Me.grpData.Name = "grpData"
        Me.grpData.TabStop = False
        '
        'lblAddDataTip
        '
        Me.lblAddDataTip.BackColor = System.Drawing.SystemColors.Window
        Me.lblAddDataTip.ForeColor = System.Drawing.SystemColors.GrayText
        resources.ApplyResources(Me.lblAddDataTip, "lblAddDataTip")
        Me.lblAddDataTip.Name = "lblAddDataTip"
        '
        'btnDataMoveDown
        '
        resources.ApplyResources(Me.btnDataMoveDown, "btnDataMoveDown")
        Me.btnDataMoveDown.Name = "btnDataMoveDown"
        Me.btnDataMoveDown.UseVisualStyleBackColor = False
        '
        'btnDataMoveUp
        '
        resources.ApplyResources(Me.btnDataMoveUp, "btnDataMoveUp")
        Me.btnDataMoveUp.Name = "btnDataMoveUp"
        Me.btnDataMoveUp.UseVisualStyleBackColor = False
        '
        'lstData
        '
        Me.lstData.IntegralHeight = False
        resources.ApplyResources(Me.lstData, "lstData")
        Me.lstData.Name = "lstData"
        '
        'btnDataRemove
        '
        resources.ApplyResources(Me.btnDataRemove, "btnDataRemove")
        Me.btnDataRemove.Name = "btnDataRemove"
        '
        'btnDataAdd
        '
        resources.ApplyResources(Me.btnDataAdd, "btnDataAdd")
        Me.btnDataAdd.Name = "btnDataAdd"
        '
        'pgTimeRange
        '
        Me.pgTimeRange.BackColor = System.Drawing.Color.Transparent
        Me.pgTimeRange.Controls.Add(Me.dtpRollingTime)
        Me.pgTimeRange.Controls.Add(Me.lblRollingTime)
        Me.pgTimeRange.Controls.Add(Me.cmbRollingDays)
        Me.pgTimeRange.Controls.Add(Me.lblRollingDays)
        Me.pgTimeRange.Controls.Add(Me.radRolling)
        Me.pgTimeRange.Controls.Add(Me.dtpStaticEndTime)
        Me.pgTimeRange.Controls.Add(Me.dtpStaticEndDate)
        Me.pgTimeRange.Controls.Add(Me.lblStaticEnd)
        Me.pgTimeRange.Controls.Add(Me.dtpStaticStartTime)
        Me.pgTimeRange.Controls.Add(Me.dtpStaticStartDate)
        Me.pgTimeRange.Controls.Add(Me.lblStaticStart)
        Me.pgTimeRange.Controls.Add(Me.radStatic)
        resources.ApplyResources(Me.pgTimeRange, "pgTimeRange")
        Me.pgTimeRange.Name = "pgTimeRange"
        Me.pgTimeRange.UseVisualStyleBackColor = True
        '
        'dtpRollingTime
        '
        resources.ApplyResources(Me.dtpRollingTime, "dtpRollingTime")
        Me.dtpRollingTime.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpRollingTime.Name = "dtpRollingTime"
        Me.dtpRollingTime.ShowUpDown = True
        '
        'lblRollingTime
        '
        resources.ApplyResources(Me.lblRollingTime, "lblRollingTime")
        Me.lblRollingTime.Name = "lblRollingTime"
        '
        'cmbRollingDays
        '
        Me.cmbRollingDays.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.cmbRollingDays, "cmbRollingDays")
        Me.cmbRollingDays.Name = "cmbRollingDays"
        '
        'lblRollingDays
        '
        resources.ApplyResources(Me.lblRollingDays, "lblRollingDays")
        Me.lblRollingDays.Name = "lblRollingDays"
        '
        'radRolling
        '
        resources.ApplyResources(Me.radRolling, "radRolling")
        Me.radRolling.Name = "radRolling"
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
        'radStatic
        '
        resources.ApplyResources(Me.radStatic, "radStatic")
        Me.radStatic.Name = "radStatic"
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
        'FormSetupDataTable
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
        Me.Name = "FormSetupDataTable"
        Me.ShowInTaskbar = False
        Me.tabMain.ResumeLayout(False)
        Me.pgGeneral.ResumeLayout(False)
        Me.pgGeneral.PerformLayout()
        Me.pgData.ResumeLayout(False)
        Me.grpDataSetNames.ResumeLayout(False)
        Me.grpDataSetNames.PerformLayout()
        Me.grpData.ResumeLayout(False)
        Me.pgTimeRange.ResumeLayout(False)
        Me.pgTimeRange.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
