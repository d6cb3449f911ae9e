Namespace DataCollection.RealTime
Partial Class FormViewRealTime
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormViewRealTime))
        Me.treeSetup = New System.Windows.Forms.TreeView()
        Me.m_contextMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.m_menuItemAddSerialConnection = New System.Windows.Forms.ToolStripMenuItem()
        Me.m_menuItemAddEthernetConnection = New System.Windows.Forms.ToolStripMenuItem()
        Me.m_menuItemAddInstrument = New System.Windows.Forms.ToolStripMenuItem()
        Me.m_menuItemAddSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.m_menuItemSetupConnection = New System.Windows.Forms.ToolStripMenuItem()
        Me.m_menuItemSetupInstrument = New System.Windows.Forms.ToolStripMenuItem()
        Me.m_menuItemEnableConnection = New System.Windows.Forms.ToolStripMenuItem()
        Me.m_menuItemDisableConnection = New System.Windows.Forms.ToolStripMenuItem()
        Me.m_menuItemStartInstrument = New System.Windows.Forms.ToolStripMenuItem()
        Me.m_menuItemStopInstrument = New System.Windows.Forms.ToolStripMenuItem()
        Me.m_menuItemViewApexStatus = New System.Windows.Forms.ToolStripMenuItem()
        Me.m_menuItemStartSamplingInstrument = New System.Windows.Forms.ToolStripMenuItem()
        Me.m_menuItemStopSamplingInstrument = New System.Windows.Forms.ToolStripMenuItem()
        Me.m_menuItemPauseSamplingInstrument = New System.Windows.Forms.ToolStripMenuItem()
        Me.m_menuItemResumeSamplingInstrument = New System.Windows.Forms.ToolStripMenuItem()
        Me.m_menuItemSetupSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.m_menuItemRemoveConnection = New System.Windows.Forms.ToolStripMenuItem()
        Me.m_menuItemRemoveInstrument = New System.Windows.Forms.ToolStripMenuItem()
        Me.lstLog = New System.Windows.Forms.ListView()
        Me.clmTimestamp = New System.Windows.Forms.ColumnHeader()
        Me.clmMessage = New System.Windows.Forms.ColumnHeader()
        Me.m_treeViewExtender = New Bribelio.WinForms.TreeViewExtender(Me.components)
        Me.m_listViewExtender = New Bribelio.WinForms.ListViewExtender(Me.components)
        Me.m_contextMenu.SuspendLayout()
        Me.SuspendLayout()
        '
        'treeSetup
        '
        Me.treeSetup.ContextMenuStrip = Me.m_contextMenu
        resources.ApplyResources(Me.treeSetup, "treeSetup")
        Me.treeSetup.HideSelection = False
        Me.treeSetup.Name = "treeSetup"
        Me.treeSetup.ShowRootLines = False
        '
        'm_contextMenu
        '
        Me.m_contextMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.m_menuItemAddSerialConnection, Me.m_menuItemAddEthernetConnection, Me.m_menuItemAddInstrument, Me.m_menuItemAddSeparator, Me.m_menuItemSetupConnection, Me.m_menuItemSetupInstrument, Me.m_menuItemEnableConnection, Me.m_menuItemDisableConnection, Me.m_menuItemStartInstrument, Me.m_menuItemStopInstrument, Me.m_menuItemViewApexStatus, Me.m_menuItemStartSamplingInstrument, Me.m_menuItemStopSamplingInstrument, Me.m_menuItemPauseSamplingInstrument, Me.m_menuItemResumeSamplingInstrument, Me.m_menuItemSetupSeparator, Me.m_menuItemRemoveConnection, Me.m_menuItemRemoveInstrument})
        Me.m_contextMenu.Name = "m_contextMenu"
        resources.ApplyResources(Me.m_contextMenu, "m_contextMenu")
        '
        'm_menuItemAddSerialConnection
        '
        Me.m_menuItemAddSerialConnection.Image = Images.SerialPort_16x16
        Me.m_menuItemAddSerialConnection.Name = "m_menuItemAddSerialConnection"
        resources.ApplyResources(Me.m_menuItemAddSerialConnection, "m_menuItemAddSerialConnection")
        '
        'm_menuItemAddEthernetConnection
        '
        Me.m_menuItemAddEthernetConnection.Image = Images.Ethernet_16x16
        Me.m_menuItemAddEthernetConnection.Name = "m_menuItemAddEthernetConnection"
        resources.ApplyResources(Me.m_menuItemAddEthernetConnection, "m_menuItemAddEthernetConnection")
        '
        'm_menuItemAddInstrument
        '
        Me.m_menuItemAddInstrument.Image = Images.ViewInstruments_16x16
        Me.m_menuItemAddInstrument.Name = "m_menuItemAddInstrument"
        resources.ApplyResources(Me.m_menuItemAddInstrument, "m_menuItemAddInstrument")
        '
        'm_menuItemAddSeparator
        '
        Me.m_menuItemAddSeparator.Name = "m_menuItemAddSeparator"
        resources.ApplyResources(Me.m_menuItemAddSeparator, "m_menuItemAddSeparator")
        '
        'm_menuItemSetupConnection
        '
        Me.m_menuItemSetupConnection.Image = Images.Properties_16x16
        Me.m_menuItemSetupConnection.Name = "m_menuItemSetupConnection"
        resources.ApplyResources(Me.m_menuItemSetupConnection, "m_menuItemSetupConnection")
        '
        'm_menuItemSetupInstrument
        '
        Me.m_menuItemSetupInstrument.Image = Images.Properties_16x16
        Me.m_menuItemSetupInstrument.Name = "m_menuItemSetupInstrument"
        resources.ApplyResources(Me.m_menuItemSetupInstrument, "m_menuItemSetupInstrument")
        '
        'm_menuItemEnableConnection
        '
        Me.m_menuItemEnableConnection.Image = Images.Enable_16x16
        Me.m_menuItemEnableConnection.Name = "m_menuItemEnableConnection"
        resources.ApplyResources(Me.m_menuItemEnableConnection, "m_menuItemEnableConnection")
        '
        'm_menuItemDisableConnection
        '
        Me.m_menuItemDisableConnection.Image = Images.Disable_16x16
        Me.m_menuItemDisableConnection.Name = "m_menuItemDisableConnection"
        resources.ApplyResources(Me.m_menuItemDisableConnection, "m_menuItemDisableConnection")
        '
        'm_menuItemStartInstrument
        '
        Me.m_menuItemStartInstrument.Image = Images.Start_16x16
        Me.m_menuItemStartInstrument.Name = "m_menuItemStartInstrument"
        resources.ApplyResources(Me.m_menuItemStartInstrument, "m_menuItemStartInstrument")
        '
        'm_menuItemStopInstrument
        '
        Me.m_menuItemStopInstrument.Image = Images.Stop_16x16
        Me.m_menuItemStopInstrument.Name = "m_menuItemStopInstrument"
        resources.ApplyResources(Me.m_menuItemStopInstrument, "m_menuItemStopInstrument")
        '
        'm_menuItemViewApexStatus
        '
        Me.m_menuItemViewApexStatus.Image = Images.ViewProperties_16x16
        Me.m_menuItemViewApexStatus.Name = "m_menuItemViewApexStatus"
        resources.ApplyResources(Me.m_menuItemViewApexStatus, "m_menuItemViewApexStatus")
        '
        'm_menuItemStartSamplingInstrument
        '
        Me.m_menuItemStartSamplingInstrument.Image = Icons.StartSampling_16x16
        Me.m_menuItemStartSamplingInstrument.Name = "m_menuItemStartSamplingInstrument"
        resources.ApplyResources(Me.m_menuItemStartSamplingInstrument, "m_menuItemStartSamplingInstrument")
        '
        'm_menuItemStopSamplingInstrument
        '
        Me.m_menuItemStopSamplingInstrument.Image = Icons.StopSampling_16x16
        Me.m_menuItemStopSamplingInstrument.Name = "m_menuItemStopSamplingInstrument"
        resources.ApplyResources(Me.m_menuItemStopSamplingInstrument, "m_menuItemStopSamplingInstrument")
        '
        'm_menuItemPauseSamplingInstrument
        '
        Me.m_menuItemPauseSamplingInstrument.Image = Icons.Pause_16x16
        Me.m_menuItemPauseSamplingInstrument.Name = "m_menuItemPauseSamplingInstrument"
        resources.ApplyResources(Me.m_menuItemPauseSamplingInstrument, "m_menuItemPauseSamplingInstrument")
        '
        'm_menuItemResumeSamplingInstrument
        '
        Me.m_menuItemResumeSamplingInstrument.Image = Icons.ResumeSampling_16x16
        Me.m_menuItemResumeSamplingInstrument.Name = "m_menuItemResumeSamplingInstrument"
        resources.ApplyResources(Me.m_menuItemResumeSamplingInstrument, "m_menuItemResumeSamplingInstrument")
        '
        'm_menuItemSetupSeparator
        '
        Me.m_menuItemSetupSeparator.Name = "m_menuItemSetupSeparator"
        resources.ApplyResources(Me.m_menuItemSetupSeparator, "m_menuItemSetupSeparator")
        '
        'm_menuItemRemoveConnection
        '
        Me.m_menuItemRemoveConnection.Image = Images.Delete_16x16
        Me.m_menuItemRemoveConnection.Name = "m_menuItemRemoveConnection"
        resources.ApplyResources(Me.m_menuItemRemoveConnection, "m_menuItemRemoveConnection")
        '
        'm_menuItemRemoveInstrument
        '
        Me.m_menuItemRemoveInstrument.Image = Images.Delete_16x16
        Me.m_menuItemRemoveInstrument.Name = "m_menuItemRemoveInstrument"
        resources.ApplyResources(Me.m_menuItemRemoveInstrument, "m_menuItemRemoveInstrument")
        '
        'lstLog
        '
        Me.lstLog.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.clmTimestamp, Me.clmMessage})
        resources.ApplyResources(Me.lstLog, "lstLog")
        Me.lstLog.FullRowSelect = True
        Me.lstLog.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lstLog.HideSelection = False
        Me.lstLog.MultiSelect = False
        Me.lstLog.Name = "lstLog"
        Me.lstLog.UseCompatibleStateImageBehavior = False
        Me.lstLog.View = System.Windows.Forms.View.Details
        '
        'clmTimestamp
        '
        resources.ApplyResources(Me.clmTimestamp, "clmTimestamp")
        '
        'clmMessage
        '
        resources.ApplyResources(Me.clmMessage, "clmMessage")
        '
        'm_treeViewExtender
        '
        Me.m_treeViewExtender.TreeView = Me.treeSetup
        '
        'm_listViewExtender
        '
        Me.m_listViewExtender.ListView = Me.lstLog
        Me.m_listViewExtender.ShowShadedSortColumn = False
        Me.m_listViewExtender.ShowSortColumnArrow = False
        Me.m_listViewExtender.SortOrder = System.Windows.Forms.SortOrder.None
        '
        'FormViewRealTime
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ControlBox = False
        Me.Controls.Add(Me.treeSetup)
        Me.Controls.Add(Me.lstLog)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormViewRealTime"
        Me.ShowInTaskbar = False
        Me.m_contextMenu.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents treeSetup As System.Windows.Forms.TreeView
    Friend WithEvents lstLog As System.Windows.Forms.ListView
    Friend WithEvents clmTimestamp As System.Windows.Forms.ColumnHeader
    Friend WithEvents m_contextMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents m_menuItemAddSerialConnection As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents m_menuItemAddEthernetConnection As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents m_menuItemAddInstrument As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents m_menuItemAddSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents m_menuItemSetupConnection As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents m_menuItemSetupInstrument As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents m_menuItemEnableConnection As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents m_menuItemDisableConnection As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents m_menuItemStartInstrument As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents m_menuItemStopInstrument As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents m_menuItemSetupSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents m_menuItemRemoveConnection As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents clmMessage As System.Windows.Forms.ColumnHeader
    Friend WithEvents m_treeViewExtender As Bribelio.WinForms.TreeViewExtender
    Friend WithEvents m_listViewExtender As Bribelio.WinForms.ListViewExtender
    Friend WithEvents m_menuItemStartSamplingInstrument As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents m_menuItemStopSamplingInstrument As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents m_menuItemPauseSamplingInstrument As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents m_menuItemResumeSamplingInstrument As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents m_menuItemViewApexStatus As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents m_menuItemRemoveInstrument As System.Windows.Forms.ToolStripMenuItem
End Class
End Namespace
