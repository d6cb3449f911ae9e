Namespace Security
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormViewUsers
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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormViewUsers))
        Me.lstUsers = New System.Windows.Forms.ListView()
        Me.colNameFull = New System.Windows.Forms.ColumnHeader()
        Me.colNameLogin = New System.Windows.Forms.ColumnHeader()
        Me.colAuthority = New System.Windows.Forms.ColumnHeader()
        Me.colDescription = New System.Windows.Forms.ColumnHeader()
        Me.m_contextMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.m_menuItemAdd = New System.Windows.Forms.ToolStripMenuItem()
        Me.m_menuItemSetup = New System.Windows.Forms.ToolStripMenuItem()
        Me.m_menuItemSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.m_menuItemDelete = New System.Windows.Forms.ToolStripMenuItem()
        Me.lblViewMode = New System.Windows.Forms.Label()
        Me.cmbView = New System.Windows.Forms.ComboBox()
        Me.m_listViewExtender = New Bribelio.WinForms.ListViewExtender(Me.components)
        Me.lblUserListInfo = New System.Windows.Forms.Label()
        Me.colNotification = New System.Windows.Forms.ColumnHeader()
        Me.m_contextMenu.SuspendLayout()
        Me.SuspendLayout()
        '
        'lstUsers
        '
        resources.ApplyResources(Me.lstUsers, "lstUsers")
        Me.lstUsers.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colNameFull, Me.colNameLogin, Me.colAuthority, Me.colDescription, Me.colNotification})
        Me.lstUsers.ContextMenuStrip = Me.m_contextMenu
        Me.lstUsers.FullRowSelect = True
        Me.lstUsers.HideSelection = False
        Me.lstUsers.MultiSelect = False
        Me.lstUsers.Name = "lstUsers"
        Me.lstUsers.Sorting = System.Windows.Forms.SortOrder.Ascending
        Me.lstUsers.UseCompatibleStateImageBehavior = False
        Me.lstUsers.View = System.Windows.Forms.View.Details
        '
        'colNameFull
        '
        resources.ApplyResources(Me.colNameFull, "colNameFull")
        '
        'colNameLogin
        '
        resources.ApplyResources(Me.colNameLogin, "colNameLogin")
        '
        'colAuthority
        '
        resources.ApplyResources(Me.colAuthority, "colAuthority")
        '
        'colDescription
        '
        resources.ApplyResources(Me.colDescription, "colDescription")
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
        'lblViewMode
        '
        resources.ApplyResources(Me.lblViewMode, "lblViewMode")
        Me.lblViewMode.Name = "lblViewMode"
        '
        'cmbView
        '
        resources.ApplyResources(Me.cmbView, "cmbView")
        Me.cmbView.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbView.Name = "cmbView"
        '
        'm_listViewExtender
        '
        Me.m_listViewExtender.ListView = Me.lstUsers
        Me.m_listViewExtender.SortOrder = System.Windows.Forms.SortOrder.Ascending
        '
        'lblUserListInfo
        '
        resources.ApplyResources(Me.lblUserListInfo, "lblUserListInfo")
        Me.lblUserListInfo.Name = "lblUserListInfo"
        '
        'colNotification
        '
        resources.ApplyResources(Me.colNotification, "colNotification")
        '
        'FormViewUsers
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ControlBox = False
        Me.Controls.Add(Me.cmbView)
        Me.Controls.Add(Me.lstUsers)
        Me.Controls.Add(Me.lblViewMode)
        Me.Controls.Add(Me.lblUserListInfo)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormViewUsers"
        Me.ShowInTaskbar = False
        Me.m_contextMenu.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents lstUsers As System.Windows.Forms.ListView
    Friend WithEvents colNameLogin As System.Windows.Forms.ColumnHeader
    Friend WithEvents colDescription As System.Windows.Forms.ColumnHeader
    Friend WithEvents lblViewMode As System.Windows.Forms.Label
    Friend WithEvents cmbView As System.Windows.Forms.ComboBox

    Friend WithEvents colNameFull As System.Windows.Forms.ColumnHeader
    Friend WithEvents colAuthority As System.Windows.Forms.ColumnHeader
    Friend WithEvents m_listViewExtender As Bribelio.WinForms.ListViewExtender
    Friend WithEvents m_contextMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents m_menuItemAdd As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents m_menuItemSetup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents m_menuItemSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents m_menuItemDelete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents colNotification As System.Windows.Forms.ColumnHeader
    Friend WithEvents lblUserListInfo As System.Windows.Forms.Label
End Class
End Namespace
