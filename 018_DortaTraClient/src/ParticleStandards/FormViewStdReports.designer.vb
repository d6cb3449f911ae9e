Namespace ParticleStandards
    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Class FormViewStdReports
        Inherits System.Windows.Forms.Form

        'Form overrides dispose to clean up the component list.
        <System.Diagnostics.DebuggerNonUserCode()> _
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
            MyBase.Dispose(disposing)
        End Sub

        Private components As System.ComponentModel.IContainer

        'NOTE: The following procedure is required by the Windows Form Designer
        'It can be modified using the Windows Form Designer.  
        'Do not modify it using the code editor.
        <System.Diagnostics.DebuggerStepThrough()>
        Private Sub InitializeComponent()
            components = New System.ComponentModel.Container
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormViewStdReports))
            Me.lblInfo = New System.Windows.Forms.Label
            Me.cmbViewMode = New System.Windows.Forms.ComboBox
            Me.lblViewMode = New System.Windows.Forms.Label
            Me.cmbGroupBy = New System.Windows.Forms.ComboBox
            Me.lblGroupBy = New System.Windows.Forms.Label
            Me.lstConfigs = New System.Windows.Forms.ListView
            Me.clmName = New System.Windows.Forms.ColumnHeader
            Me.clmAccess = New System.Windows.Forms.ColumnHeader
            Me.clmOwner = New System.Windows.Forms.ColumnHeader
            Me.clmStandard = New System.Windows.Forms.ColumnHeader
            Me.m_contextMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
            Me.m_menuItemAdd = New System.Windows.Forms.ToolStripMenuItem
            Me.m_menuItemSetup = New System.Windows.Forms.ToolStripMenuItem
            Me.m_menuItemSeparator = New System.Windows.Forms.ToolStripSeparator
            Me.m_menuItemDelete = New System.Windows.Forms.ToolStripMenuItem
            Me.m_listViewExtender = New Bribelio.WinForms.ListViewExtender(Me.components)
            Me.m_contextMenu.SuspendLayout()
            Me.SuspendLayout()
            '
            'lblInfo
            '
            resources.ApplyResources(Me.lblInfo, "lblInfo")
            Me.lblInfo.Name = "lblInfo"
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
            'cmbGroupBy
            '
            resources.ApplyResources(Me.cmbGroupBy, "cmbGroupBy")
            Me.cmbGroupBy.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
            Me.cmbGroupBy.Name = "cmbGroupBy"
            '
            'lblGroupBy
            '
            resources.ApplyResources(Me.lblGroupBy, "lblGroupBy")
            Me.lblGroupBy.Name = "lblGroupBy"
            '
            'lstConfigs
            '
            resources.ApplyResources(Me.lstConfigs, "lstConfigs")
            Me.lstConfigs.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.clmName, Me.clmAccess, Me.clmOwner, Me.clmStandard})
            Me.lstConfigs.ContextMenuStrip = Me.m_contextMenu
            Me.lstConfigs.FullRowSelect = True
            Me.lstConfigs.HideSelection = False
            Me.lstConfigs.MultiSelect = False
            Me.lstConfigs.Name = "lstConfigs"
            Me.lstConfigs.Sorting = System.Windows.Forms.SortOrder.Ascending
            Me.lstConfigs.TileSize = New System.Drawing.Size(200, 60)
            Me.lstConfigs.UseCompatibleStateImageBehavior = False
            Me.lstConfigs.View = System.Windows.Forms.View.Details
            '
            'clmName
            '
            resources.ApplyResources(Me.clmName, "clmName")
            '
            'clmAccess
            '
            resources.ApplyResources(Me.clmAccess, "clmAccess")
            '
            'clmOwner
            '
            resources.ApplyResources(Me.clmOwner, "clmOwner")
            '
            'clmStandard
            '
            resources.ApplyResources(Me.clmStandard, "clmStandard")
            '
            'm_contextMenu
            '
            Me.m_contextMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.m_menuItemAdd, Me.m_menuItemSetup, Me.m_menuItemSeparator, Me.m_menuItemDelete})
            Me.m_contextMenu.Name = "m_contextMenu"
            resources.ApplyResources(Me.m_contextMenu, "m_contextMenu")
            '
            'm_menuItemAdd
            '
            Me.m_menuItemAdd.Image = Images.New_16x16
            Me.m_menuItemAdd.Name = "m_menuItemAdd"
            resources.ApplyResources(Me.m_menuItemAdd, "m_menuItemAdd")
            '
            'm_menuItemSetup
            '
            Me.m_menuItemSetup.Image = Images.Properties_16x16
            Me.m_menuItemSetup.Name = "m_menuItemSetup"
            resources.ApplyResources(Me.m_menuItemSetup, "m_menuItemSetup")
            '
            'm_menuItemSeparator
            '
            Me.m_menuItemSeparator.Name = "m_menuItemSeparator"
            resources.ApplyResources(Me.m_menuItemSeparator, "m_menuItemSeparator")
            '
            'm_menuItemDelete
            '
            Me.m_menuItemDelete.Image = Images.Delete_16x16
            Me.m_menuItemDelete.Name = "m_menuItemDelete"
            resources.ApplyResources(Me.m_menuItemDelete, "m_menuItemDelete")
            '
            'm_listViewExtender
            '
            Me.m_listViewExtender.ListView = Me.lstConfigs
            Me.m_listViewExtender.SortOrder = System.Windows.Forms.SortOrder.Ascending
            '
            'FormViewStdReports
            '
            resources.ApplyResources(Me, "$this")
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
            Me.ControlBox = False
            Me.Controls.Add(Me.lblInfo)
            Me.Controls.Add(Me.cmbViewMode)
            Me.Controls.Add(Me.cmbGroupBy)
            Me.Controls.Add(Me.lstConfigs)
            Me.Controls.Add(Me.lblViewMode)
            Me.Controls.Add(Me.lblGroupBy)
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.Name = "FormViewStdReports"
            Me.ShowInTaskbar = False
            Me.m_contextMenu.ResumeLayout(False)
            Me.ResumeLayout(False)
            Me.PerformLayout()

        End Sub
        Friend WithEvents lblInfo As System.Windows.Forms.Label
        Friend WithEvents cmbViewMode As System.Windows.Forms.ComboBox
        Friend WithEvents lblViewMode As System.Windows.Forms.Label
        Friend WithEvents cmbGroupBy As System.Windows.Forms.ComboBox
        Friend WithEvents lblGroupBy As System.Windows.Forms.Label
        Friend WithEvents lstConfigs As System.Windows.Forms.ListView
        Friend WithEvents clmName As System.Windows.Forms.ColumnHeader
        Friend WithEvents clmAccess As System.Windows.Forms.ColumnHeader
        Friend WithEvents clmOwner As System.Windows.Forms.ColumnHeader
        Friend WithEvents clmStandard As System.Windows.Forms.ColumnHeader
        Friend WithEvents m_contextMenu As System.Windows.Forms.ContextMenuStrip
        Friend WithEvents m_menuItemAdd As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents m_menuItemSetup As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents m_menuItemSeparator As System.Windows.Forms.ToolStripSeparator
        Friend WithEvents m_menuItemDelete As System.Windows.Forms.ToolStripMenuItem

        Friend WithEvents m_listViewExtender As Bribelio.WinForms.ListViewExtender
    End Class
End Namespace
