Namespace Maps
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormSetupMap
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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormSetupMap))
        Me.tabMain = New System.Windows.Forms.TabControl
        Me.pgGeneral = New System.Windows.Forms.TabPage
        Me.cmbViewRights = New System.Windows.Forms.ComboBox
        Me.lblViewRights = New System.Windows.Forms.Label
        Me.cmbOwner = New System.Windows.Forms.ComboBox
        Me.lblOwner = New System.Windows.Forms.Label
        Me.txtName = New System.Windows.Forms.TextBox
        Me.lblName = New System.Windows.Forms.Label
        Me.pgLayout = New System.Windows.Forms.TabPage
        Me.txtAlarmGroupCount = New System.Windows.Forms.TextBox
        Me.lblAlarmGroups = New System.Windows.Forms.Label
        Me.txtWebCamCount = New System.Windows.Forms.TextBox
        Me.txtDataSetCount = New System.Windows.Forms.TextBox
        Me.txtInstrumentCount = New System.Windows.Forms.TextBox
        Me.lblWebCams = New System.Windows.Forms.Label
        Me.lblInstruments = New System.Windows.Forms.Label
        Me.btnEditMap = New System.Windows.Forms.Button
        Me.picPreview = New ControlMapPreview
        Me.lblPreview = New Bribelio.WinForms.DividerLabel
        Me.lblDataSets = New System.Windows.Forms.Label
        Me.lblDetails = New Bribelio.WinForms.DividerLabel
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.m_fontController = New Bribelio.WinForms.FontController(Me.components)
        Me.tabMain.SuspendLayout()
        Me.pgGeneral.SuspendLayout()
        Me.pgLayout.SuspendLayout()
        Me.SuspendLayout()
        '
        'tabMain
        '
        Me.tabMain.Controls.Add(Me.pgGeneral)
        Me.tabMain.Controls.Add(Me.pgLayout)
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
        'pgLayout
        '
        Me.pgLayout.Controls.Add(Me.txtAlarmGroupCount)
        Me.pgLayout.Controls.Add(Me.lblAlarmGroups)
        Me.pgLayout.Controls.Add(Me.txtWebCamCount)
        Me.pgLayout.Controls.Add(Me.txtDataSetCount)
        Me.pgLayout.Controls.Add(Me.txtInstrumentCount)
        Me.pgLayout.Controls.Add(Me.lblWebCams)
        Me.pgLayout.Controls.Add(Me.lblInstruments)
        Me.pgLayout.Controls.Add(Me.btnEditMap)
        Me.pgLayout.Controls.Add(Me.picPreview)
        Me.pgLayout.Controls.Add(Me.lblPreview)
        Me.pgLayout.Controls.Add(Me.lblDataSets)
        Me.pgLayout.Controls.Add(Me.lblDetails)
        resources.ApplyResources(Me.pgLayout, "pgLayout")
        Me.pgLayout.Name = "pgLayout"
        Me.pgLayout.UseVisualStyleBackColor = True
        '
        'txtAlarmGroupCount
        '
        resources.ApplyResources(Me.txtAlarmGroupCount, "txtAlarmGroupCount")
        Me.txtAlarmGroupCount.Name = "txtAlarmGroupCount"
        Me.txtAlarmGroupCount.ReadOnly = True
        '
        'lblAlarmGroups
        '
        resources.ApplyResources(Me.lblAlarmGroups, "lblAlarmGroups")
        Me.lblAlarmGroups.Name = "lblAlarmGroups"
        '
        'txtWebCamCount
        '
        resources.ApplyResources(Me.txtWebCamCount, "txtWebCamCount")
        Me.txtWebCamCount.Name = "txtWebCamCount"
        Me.txtWebCamCount.ReadOnly = True
        '
        'txtDataSetCount
        '
        resources.ApplyResources(Me.txtDataSetCount, "txtDataSetCount")
        Me.txtDataSetCount.Name = "txtDataSetCount"
        Me.txtDataSetCount.ReadOnly = True
        '
        'txtInstrumentCount
        '
        resources.ApplyResources(Me.txtInstrumentCount, "txtInstrumentCount")
        Me.txtInstrumentCount.Name = "txtInstrumentCount"
        Me.txtInstrumentCount.ReadOnly = True
        '
        'lblWebCams
        '
        resources.ApplyResources(Me.lblWebCams, "lblWebCams")
        Me.lblWebCams.Name = "lblWebCams"
        '
        'lblInstruments
        '
        resources.ApplyResources(Me.lblInstruments, "lblInstruments")
        Me.lblInstruments.Name = "lblInstruments"
        '
        'btnEditMap
        '
        resources.ApplyResources(Me.btnEditMap, "btnEditMap")
        Me.btnEditMap.Name = "btnEditMap"
        '
        'picPreview
        '
        resources.ApplyResources(Me.picPreview, "picPreview")
        Me.picPreview.Name = "picPreview"
        '
        'lblPreview
        '
        resources.ApplyResources(Me.lblPreview, "lblPreview")
        Me.lblPreview.Name = "lblPreview"
        '
        'lblDataSets
        '
        resources.ApplyResources(Me.lblDataSets, "lblDataSets")
        Me.lblDataSets.Name = "lblDataSets"
        '
        'lblDetails
        '
        resources.ApplyResources(Me.lblDetails, "lblDetails")
        Me.lblDetails.Name = "lblDetails"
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
        'FormSetupMap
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
        Me.Name = "FormSetupMap"
        Me.ShowInTaskbar = False
        Me.tabMain.ResumeLayout(False)
        Me.pgGeneral.ResumeLayout(False)
        Me.pgGeneral.PerformLayout()
        Me.pgLayout.ResumeLayout(False)
        Me.pgLayout.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents tabMain As System.Windows.Forms.TabControl
    Friend WithEvents pgGeneral As System.Windows.Forms.TabPage
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents cmbViewRights As System.Windows.Forms.ComboBox
    Friend WithEvents lblViewRights As System.Windows.Forms.Label
    Friend WithEvents cmbOwner As System.Windows.Forms.ComboBox
    Friend WithEvents lblOwner As System.Windows.Forms.Label
    Friend WithEvents txtName As System.Windows.Forms.TextBox
    Friend WithEvents lblName As System.Windows.Forms.Label
    Friend WithEvents pgLayout As System.Windows.Forms.TabPage
    Friend WithEvents lblDetails As Bribelio.WinForms.DividerLabel
    Friend WithEvents lblDataSets As System.Windows.Forms.Label
    Friend WithEvents lblPreview As Bribelio.WinForms.DividerLabel
    Friend WithEvents picPreview As ControlMapPreview
    Friend WithEvents btnEditMap As System.Windows.Forms.Button
    Friend WithEvents lblInstruments As System.Windows.Forms.Label
    Friend WithEvents lblWebCams As System.Windows.Forms.Label
    Friend WithEvents txtInstrumentCount As System.Windows.Forms.TextBox
    Friend WithEvents txtDataSetCount As System.Windows.Forms.TextBox
    Friend WithEvents txtAlarmGroupCount As System.Windows.Forms.TextBox
    Friend WithEvents lblAlarmGroups As System.Windows.Forms.Label
    Friend WithEvents m_fontController As Bribelio.WinForms.FontController
    Friend WithEvents txtWebCamCount As System.Windows.Forms.TextBox
End Class
End Namespace
