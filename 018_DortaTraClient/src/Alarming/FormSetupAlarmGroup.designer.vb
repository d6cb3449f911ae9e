Namespace Alarming
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormSetupAlarmGroup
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormSetupAlarmGroup))
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.tabMain = New System.Windows.Forms.TabControl()
        Me.pgGeneral = New System.Windows.Forms.TabPage()
        Me.txtName = New System.Windows.Forms.TextBox()
        Me.lblNameInfo = New System.Windows.Forms.Label()
        Me.lblNameHeader = New Bribelio.WinForms.DividerLabel()
        Me.chkEnable = New System.Windows.Forms.CheckBox()
        Me.lblEnableHeader = New Bribelio.WinForms.DividerLabel()
        Me.pgDataGroupings = New System.Windows.Forms.TabPage()
        Me.radDataTypesSelected = New System.Windows.Forms.RadioButton()
        Me.grpDataTypes = New System.Windows.Forms.GroupBox()
        Me.btnDataTypeRemove = New System.Windows.Forms.Button()
        Me.btnDataTypeAdd = New System.Windows.Forms.Button()
        Me.lstDataTypes = New System.Windows.Forms.ListBox()
        Me.radDataTypesAll = New System.Windows.Forms.RadioButton()
        Me.pgLocationGroupings = New System.Windows.Forms.TabPage()
        Me.radLocationsSelected = New System.Windows.Forms.RadioButton()
        Me.radLocationsAll = New System.Windows.Forms.RadioButton()
        Me.grpLocations = New System.Windows.Forms.GroupBox()
        Me.btnLocationRemove = New System.Windows.Forms.Button()
        Me.btnLocationAdd = New System.Windows.Forms.Button()
        Me.lstLocations = New System.Windows.Forms.ListBox()
        Me.m_fontController = New Bribelio.WinForms.FontController(Me.components)
        Me.tabMain.SuspendLayout()
        Me.pgGeneral.SuspendLayout()
        Me.pgDataGroupings.SuspendLayout()
        Me.grpDataTypes.SuspendLayout()
        Me.pgLocationGroupings.SuspendLayout()
        Me.grpLocations.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnOK
        '
        resources.ApplyResources(Me.btnOK, "btnOK")
        Me.btnOK.Name = "btnOK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'tabMain
        '
        resources.ApplyResources(Me.tabMain, "tabMain")
        Me.tabMain.Controls.Add(Me.pgGeneral)
        Me.tabMain.Controls.Add(Me.pgDataGroupings)
        Me.tabMain.Controls.Add(Me.pgLocationGroupings)
        Me.tabMain.Name = "tabMain"
        Me.tabMain.SelectedIndex = 0
        '
        'pgGeneral
        '
        Me.pgGeneral.Controls.Add(Me.txtName)
        Me.pgGeneral.Controls.Add(Me.lblNameInfo)
        Me.pgGeneral.Controls.Add(Me.lblNameHeader)
        Me.pgGeneral.Controls.Add(Me.chkEnable)
        Me.pgGeneral.Controls.Add(Me.lblEnableHeader)
        resources.ApplyResources(Me.pgGeneral, "pgGeneral")
        Me.pgGeneral.Name = "pgGeneral"
        Me.pgGeneral.UseVisualStyleBackColor = True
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
        'pgDataGroupings
        '
        Me.pgDataGroupings.Controls.Add(Me.radDataTypesSelected)
        Me.pgDataGroupings.Controls.Add(Me.grpDataTypes)
        Me.pgDataGroupings.Controls.Add(Me.radDataTypesAll)
        resources.ApplyResources(Me.pgDataGroupings, "pgDataGroupings")
        Me.pgDataGroupings.Name = "pgDataGroupings"
        Me.pgDataGroupings.UseVisualStyleBackColor = True
        '
        'radDataTypesSelected
        '
        resources.ApplyResources(Me.radDataTypesSelected, "radDataTypesSelected")
        Me.radDataTypesSelected.Name = "radDataTypesSelected"
        Me.radDataTypesSelected.TabStop = True
        Me.radDataTypesSelected.UseVisualStyleBackColor = True
        '
        'grpDataTypes
        '
        Me.grpDataTypes.Controls.Add(Me.btnDataTypeRemove)
        Me.grpDataTypes.Controls.Add(Me.btnDataTypeAdd)
        Me.grpDataTypes.Controls.Add(Me.lstDataTypes)
        resources.ApplyResources(Me.grpDataTypes, "grpDataTypes")
        Me.grpDataTypes.Name = "grpDataTypes"
        Me.grpDataTypes.TabStop = False
        '
        'btnDataTypeRemove
        '
        resources.ApplyResources(Me.btnDataTypeRemove, "btnDataTypeRemove")
        Me.btnDataTypeRemove.Name = "btnDataTypeRemove"
        '
        'btnDataTypeAdd
        '
        resources.ApplyResources(Me.btnDataTypeAdd, "btnDataTypeAdd")
        Me.btnDataTypeAdd.Name = "btnDataTypeAdd"
        '
        'lstDataTypes
        '
        resources.ApplyResources(Me.lstDataTypes, "lstDataTypes")
        Me.lstDataTypes.Name = "lstDataTypes"
        Me.lstDataTypes.Sorted = True
        '
        'radDataTypesAll
        '
        resources.ApplyResources(Me.radDataTypesAll, "radDataTypesAll")
        Me.radDataTypesAll.Checked = True
        Me.radDataTypesAll.Name = "radDataTypesAll"
        Me.radDataTypesAll.TabStop = True
        Me.radDataTypesAll.UseVisualStyleBackColor = True
        '
        'pgLocationGroupings
        '
        Me.pgLocationGroupings.Controls.Add(Me.radLocationsSelected)
        Me.pgLocationGroupings.Controls.Add(Me.radLocationsAll)
        Me.pgLocationGroupings.Controls.Add(Me.grpLocations)
        resources.ApplyResources(Me.pgLocationGroupings, "pgLocationGroupings")
        Me.pgLocationGroupings.Name = "pgLocationGroupings"
        Me.pgLocationGroupings.UseVisualStyleBackColor = True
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
        'FormSetupAlarmGroup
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
        Me.Name = "FormSetupAlarmGroup"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.tabMain.ResumeLayout(False)
        Me.pgGeneral.ResumeLayout(False)
        Me.pgGeneral.PerformLayout()
        Me.pgDataGroupings.ResumeLayout(False)
        Me.pgDataGroupings.PerformLayout()
        Me.grpDataTypes.ResumeLayout(False)
        Me.pgLocationGroupings.ResumeLayout(False)
        Me.pgLocationGroupings.PerformLayout()
        Me.grpLocations.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents tabMain As System.Windows.Forms.TabControl
    Friend WithEvents pgGeneral As System.Windows.Forms.TabPage
    Friend WithEvents pgDataGroupings As System.Windows.Forms.TabPage
    Friend WithEvents pgLocationGroupings As System.Windows.Forms.TabPage
    Friend WithEvents lblEnableHeader As Bribelio.WinForms.DividerLabel
    Friend WithEvents chkEnable As System.Windows.Forms.CheckBox
    Friend WithEvents lblNameHeader As Bribelio.WinForms.DividerLabel
    Friend WithEvents lblNameInfo As System.Windows.Forms.Label
    Friend WithEvents txtName As System.Windows.Forms.TextBox
    Friend WithEvents radLocationsSelected As System.Windows.Forms.RadioButton
    Friend WithEvents radLocationsAll As System.Windows.Forms.RadioButton
    Friend WithEvents grpLocations As System.Windows.Forms.GroupBox
    Friend WithEvents btnLocationRemove As System.Windows.Forms.Button
    Friend WithEvents btnLocationAdd As System.Windows.Forms.Button
    Friend WithEvents lstLocations As System.Windows.Forms.ListBox
    Friend WithEvents radDataTypesAll As System.Windows.Forms.RadioButton
    Friend WithEvents grpDataTypes As System.Windows.Forms.GroupBox
    Friend WithEvents radDataTypesSelected As System.Windows.Forms.RadioButton
    Friend WithEvents btnDataTypeRemove As System.Windows.Forms.Button
    Friend WithEvents btnDataTypeAdd As System.Windows.Forms.Button
    Friend WithEvents lstDataTypes As System.Windows.Forms.ListBox
    Friend WithEvents m_fontController As Bribelio.WinForms.FontController
End Class
End Namespace
