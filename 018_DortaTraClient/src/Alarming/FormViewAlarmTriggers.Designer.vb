Namespace Alarming
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormViewAlarmTriggers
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormViewAlarmTriggers))
        Me.m_contextMenuItemSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.cmbViewMode = New System.Windows.Forms.ComboBox()
        Me.lblViewMode = New System.Windows.Forms.Label()
        Me.lstConfigs = New System.Windows.Forms.ListView()
        Me.clmName = New System.Windows.Forms.ColumnHeader()
        Me.clmDataType = New System.Windows.Forms.ColumnHeader()
        Me.clmUnits = New System.Windows.Forms.ColumnHeader()
        Me.clmAlarmHigh = New System.Windows.Forms.ColumnHeader()
        Me.clmWarningHigh = New System.Windows.Forms.ColumnHeader()
        Me.clmWarningLow = New System.Windows.Forms.ColumnHeader()
        Me.clmAlarmLow = New System.Windows.Forms.ColumnHeader()
        Me.clmAlarmDelayEnabled = New System.Windows.Forms.ColumnHeader()
        Me.clmAlarmDelayXStatusFlags = New System.Windows.Forms.ColumnHeader()
        Me.clmAlarmDelayYSamples = New System.Windows.Forms.ColumnHeader()
        Me.m_contextMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.m_contextMenuItemNew = New System.Windows.Forms.ToolStripMenuItem()
        Me.m_contextMenuItemSetup = New System.Windows.Forms.ToolStripMenuItem()
        Me.m_contextMenuItemDelete = New System.Windows.Forms.ToolStripMenuItem()
        Me.m_listViewExtender = New Bribelio.WinForms.ListViewExtender(Me.components)
        Me.m_contextMenu.SuspendLayout()
        Me.SuspendLayout()
        '
        'm_contextMenuItemSeparator
        '
        Me.m_contextMenuItemSeparator.Name = "m_contextMenuItemSeparator"
        resources.ApplyResources(Me.m_contextMenuItemSeparator, "m_contextMenuItemSeparator")
        '
        'cmbViewMode
        '
        resources.ApplyResources(Me.cmbViewMode, "cmbViewMode")
        Me.cmbViewMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbViewMode.Name = "cmbViewMode"
        '
        'lblViewMode
        '
        resources.ApplyResources(Me.lblViewMode, "lblViewMode")
        Me.lblViewMode.Name = "lblViewMode"
        '
        'lstConfigs
        '
        resources.ApplyResources(Me.lstConfigs, "lstConfigs")
        Me.lstConfigs.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.clmName, Me.clmDataType, Me.clmUnits, Me.clmAlarmHigh, Me.clmWarningHigh, Me.clmWarningLow, Me.clmAlarmLow, Me.clmAlarmDelayEnabled, Me.clmAlarmDelayXStatusFlags, Me.clmAlarmDelayYSamples})
        Me.lstConfigs.ContextMenuStrip = Me.m_contextMenu
        Me.lstConfigs.FullRowSelect = True
        Me.lstConfigs.HideSelection = False
        Me.lstConfigs.MultiSelect = False
        Me.lstConfigs.Name = "lstConfigs"
        Me.lstConfigs.Sorting = System.Windows.Forms.SortOrder.Ascending
        Me.lstConfigs.UseCompatibleStateImageBehavior = False
        Me.lstConfigs.View = System.Windows.Forms.View.Details
        '
        'clmName
        '
        resources.ApplyResources(Me.clmName, "clmName")
        '
        'clmDataType
        '
        resources.ApplyResources(Me.clmDataType, "clmDataType")
        '
        'clmUnits
        '
        resources.ApplyResources(Me.clmUnits, "clmUnits")
        '
        'clmAlarmHigh
        '
        resources.ApplyResources(Me.clmAlarmHigh, "clmAlarmHigh")
        '
        'clmWarningHigh
        '
        resources.ApplyResources(Me.clmWarningHigh, "clmWarningHigh")
        '
        'clmWarningLow
        '
        resources.ApplyResources(Me.clmWarningLow, "clmWarningLow")
        '
        'clmAlarmLow
        '
        resources.ApplyResources(Me.clmAlarmLow, "clmAlarmLow")
        '
        'clmAlarmDelayEnabled
        '
        resources.ApplyResources(Me.clmAlarmDelayEnabled, "clmAlarmDelayEnabled")
        '
        'clmAlarmDelayXStatusFlags
        '
        resources.ApplyResources(Me.clmAlarmDelayXStatusFlags, "clmAlarmDelayXStatusFlags")
        '
        'clmAlarmDelayYSamples
        '
        resources.ApplyResources(Me.clmAlarmDelayYSamples, "clmAlarmDelayYSamples")
        '
        'm_contextMenu
        '
        Me.m_contextMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.m_contextMenuItemNew, Me.m_contextMenuItemSetup, Me.m_contextMenuItemSeparator, Me.m_contextMenuItemDelete})
        Me.m_contextMenu.Name = "m_contextMenu"
        resources.ApplyResources(Me.m_contextMenu, "m_contextMenu")
        '
        'm_contextMenuItemNew
        '
        Me.m_contextMenuItemNew.Image = Images.New_16x16
        Me.m_contextMenuItemNew.Name = "m_contextMenuItemNew"
        resources.ApplyResources(Me.m_contextMenuItemNew, "m_contextMenuItemNew")
        '
        'm_contextMenuItemSetup
        '
        Me.m_contextMenuItemSetup.Image = Images.Properties_16x16
        Me.m_contextMenuItemSetup.Name = "m_contextMenuItemSetup"
        resources.ApplyResources(Me.m_contextMenuItemSetup, "m_contextMenuItemSetup")
        '
        'm_contextMenuItemDelete
        '
        Me.m_contextMenuItemDelete.Image = Images.Delete_16x16
        Me.m_contextMenuItemDelete.Name = "m_contextMenuItemDelete"
        resources.ApplyResources(Me.m_contextMenuItemDelete, "m_contextMenuItemDelete")
        '
        'm_listViewExtender
        '
        Me.m_listViewExtender.ListView = Me.lstConfigs
        Me.m_listViewExtender.SortOrder = System.Windows.Forms.SortOrder.Ascending
        '
        'FormViewAlarmTriggers
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ControlBox = False
        Me.Controls.Add(Me.lstConfigs)
        Me.Controls.Add(Me.cmbViewMode)
        Me.Controls.Add(Me.lblViewMode)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormViewAlarmTriggers"
        Me.ShowInTaskbar = False
        Me.m_contextMenu.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents cmbViewMode As ComboBox
    Friend WithEvents lblViewMode As Label
    Friend WithEvents lstConfigs As ListView
    Friend WithEvents clmName As ColumnHeader
    Friend WithEvents clmDataType As ColumnHeader
    Friend WithEvents clmUnits As ColumnHeader
    Friend WithEvents clmAlarmHigh As ColumnHeader
    Friend WithEvents clmWarningHigh As ColumnHeader
    Friend WithEvents clmWarningLow As ColumnHeader
    Friend WithEvents clmAlarmLow As ColumnHeader
    Friend WithEvents m_contextMenu As ContextMenuStrip
    Friend WithEvents m_contextMenuItemNew As ToolStripMenuItem
    Friend WithEvents m_contextMenuItemSetup As ToolStripMenuItem
    Friend WithEvents m_contextMenuItemSeparator As ToolStripSeparator
    Friend WithEvents m_listViewExtender As Bribelio.WinForms.ListViewExtender
    Friend WithEvents clmAlarmDelayEnabled As ColumnHeader
    Friend WithEvents clmAlarmDelayXStatusFlags As ColumnHeader
    Friend WithEvents clmAlarmDelayYSamples As ColumnHeader
    Friend WithEvents m_contextMenuItemDelete As ToolStripMenuItem
End Class
End Namespace
