' Lists data table configurations in a list view and keeps that list, and the view links that open
' each table, in step with data table and login events. Which private tables appear depends on the
' current user. Commands from the view controller, the task panel, the context menu and item
' activation all go to the same New, Setup, Delete and Display handlers. Those handlers act on the
' first selected item, whose Tag holds its ConfigDataTable. Selection changes push the selected
' table to the task panel and raise UpdateCommand so Setup and Delete follow the selection.
' Handlers for the shared service events are attached at the end of Load and detached on Disposed.
Option Explicit On
Option Infer Off
Option Strict On

Imports Bribelio.DortaTra.Service.DataTables
Imports DortaTra.Client.Viewing
Imports DortaTra.Database
Imports DortaTra.WinForms
Imports Security

Namespace DataTables
Public Class FormViewDataTables
    Implements IFormView

    'Raised to display a view (ie FlexGrid setup or display window) for a data table.
    Public Event UpdateCommand As EventHandler(Of EventArgsViewCommand) _
        Implements IFormView.UpdateCommand

    ''' <summary>
    ''' Controller created for this form; its CommandNew, CommandSetup, CommandDelete and ShowedView
    ''' events are handled below.
    ''' </summary>
    Private WithEvents m_ctlView As New ViewController(Me)
    ''' <summary>
    ''' Task panel owned by this form; its SelectedItem is kept equal to the selected table, and its
    ''' commands are forwarded to the controller handlers.
    ''' </summary>
    Private WithEvents m_frmTaskPanel As New FormPanelDataTables()

    Private Sub FormViewDataTables_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Items are rebuilt inside Begin/EndUpdate so the combo repaints once.
        Me.cmbViewMode.BeginUpdate()
        Me.cmbViewMode.Items.Clear()
        Dim caption As String = Core.Strings.ListViewModeDetails
        Me.cmbViewMode.Items.Add(New ComboBoxItem(caption, View.Details))
        caption = Core.Strings.ListViewModeIcons
        Me.cmbViewMode.Items.Add(New ComboBoxItem(caption, View.LargeIcon))
        ' Tiles are only offered when themes are present, and then become the starting view;
        ' otherwise the list view's current View is preselected.
        If OSFeature.Feature.IsPresent(OSFeature.Themes) = True Then
            caption = Core.Strings.ListViewModeTiles
            Me.cmbViewMode.Items.Add(New ComboBoxItem(caption, View.Tile))
            ' Setting SelectedIndex raises cmbViewMode_SelectedIndexChanged, which applies the
            ' chosen View to lstConfigs.
            Me.cmbViewMode.SelectedIndex = ComboBoxItem.FindItem(View.Tile, Me.cmbViewMode)
        Else
            Me.cmbViewMode.SelectedIndex = ComboBoxItem.FindItem(Me.lstConfigs.View, Me.cmbViewMode)
        End If
        Me.cmbViewMode.EndUpdate()

        ' Grouping is only offered when themes are present; without them the label and combo are
        ' hidden and the list stays ungrouped.
        If OSFeature.Feature.IsPresent(OSFeature.Themes) = True Then
            Me.cmbGroupBy.BeginUpdate()
            Me.cmbGroupBy.Items.Clear()
            caption = Core.Strings.GroupByNone
            Me.cmbGroupBy.Items.Add(New ComboBoxItem(caption, -1)) '-1 means don't group.
            For Each column As ColumnHeader In Me.lstConfigs.Columns
                If column IsNot Nothing Then
                    ' Column 0 holds the table name, so only columns 1 and up (access, owner and
                    ' duration as filled by UpdateConfig) are offered for grouping.
                    If column.Index > 0 Then
                        Me.cmbGroupBy.Items.Add(New ComboBoxItem(column.Text, column.Index))
                    End If
                End If
            Next
            ' Starts grouped by column 2, the owner column; setting the index raises
            ' cmbGroupBy_SelectedIndexChanged, which turns grouping on.
            Me.cmbGroupBy.SelectedIndex = ComboBoxItem.FindItem(2, Me.cmbGroupBy)
            Me.cmbGroupBy.EndUpdate()
        Else
            Me.lblGroupBy.Visible = False
            Me.cmbGroupBy.Visible = False
        End If

        Me.lstConfigs.LargeImageList = ImageLists.Views.ImageList_32x32
        Me.lstConfigs.SmallImageList = ImageLists.Views.ImageList_16x16
        ' For sorts on columns 1, 2 and 3, ties fall back to column 0. For example, two tables
        ' with the same owner are ordered by name inside that owner's run.
        Dim customSorter As New Bribelio.WinForms.ListViewItemSorter(Me.m_listViewExtender)
        Dim sortColumnRules As Bribelio.WinForms.ListViewSortColumnRules
        sortColumnRules = New Bribelio.WinForms.ListViewSortColumnRules(1)
        sortColumnRules.SubSortColumnIndexes.Add(0)
        customSorter.SortColumnRules.Add(sortColumnRules)
        sortColumnRules = New Bribelio.WinForms.ListViewSortColumnRules(2)
        sortColumnRules.SubSortColumnIndexes.Add(0)
        customSorter.SortColumnRules.Add(sortColumnRules)
        sortColumnRules = New Bribelio.WinForms.ListViewSortColumnRules(3)
        sortColumnRules.SubSortColumnIndexes.Add(0)
        customSorter.SortColumnRules.Add(sortColumnRules)
        Me.lstConfigs.ListViewItemSorter = customSorter
        ' The list is filled before the service handlers are attached, so no change event reaches
        ' a half-built list.
        Me.BuildConfigList()

        ' These are shared service events that hold a reference to this form until the matching
        ' RemoveHandler calls in the Disposed handler run.
        AddHandler DataTableServices.AddedDataTable, AddressOf DataTableServices_AddedDataTable
        AddHandler DataTableServices.ModifiedDataTable, AddressOf DataTableServices_ModifiedDataTable
        AddHandler DataTableServices.RemovedDataTable, AddressOf DataTableServices_RemovedDataTable
        AddHandler DortaTra.Database.Database.UserServices.UserLoggedIn, AddressOf UserServices_UserLoggedIn
        AddHandler DortaTra.Database.Database.UserServices.UserLoggedOut, AddressOf UserServices_UserLoggedOut
    End Sub

    Private Sub FormViewDataTables_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        RemoveHandler DataTableServices.AddedDataTable, AddressOf DataTableServices_AddedDataTable
        RemoveHandler DataTableServices.ModifiedDataTable, AddressOf DataTableServices_ModifiedDataTable
        RemoveHandler DataTableServices.RemovedDataTable, AddressOf DataTableServices_RemovedDataTable
        RemoveHandler DortaTra.Database.Database.UserServices.UserLoggedIn, AddressOf UserServices_UserLoggedIn
        RemoveHandler DortaTra.Database.Database.UserServices.UserLoggedOut, AddressOf UserServices_UserLoggedOut
    End Sub

    ''' <summary>
    ''' Also called directly by ShowedView and by BuildConfigList when the list is empty. With no
    ''' selection cfgTable stays Nothing, which clears the task panel and disables Setup and Delete.
    ''' </summary>
    Private Sub lstConfigs_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstConfigs.SelectedIndexChanged
        Dim cfgTable As ConfigDataTable = Nothing

        If lstConfigs.SelectedItems.Count > 0 Then
            Dim item As ListViewItem = lstConfigs.SelectedItems.Item(0)

            If item IsNot Nothing Then
                cfgTable = CType(item.Tag, ConfigDataTable)
            End If
        End If

        If Me.m_frmTaskPanel IsNot Nothing Then
            Me.m_frmTaskPanel.SelectedItem = cfgTable
        End If

        Dim cmdEventArgs As EventArgsViewCommand

        cmdEventArgs = New EventArgsViewCommand(ViewCommandType.Setup, (cfgTable IsNot Nothing))
        RaiseEvent UpdateCommand(Me, cmdEventArgs)

        cmdEventArgs = New EventArgsViewCommand(ViewCommandType.Delete, (cfgTable IsNot Nothing))
        RaiseEvent UpdateCommand(Me, cmdEventArgs)
    End Sub

    ''' <summary>
    ''' Activating an item (double-click or Enter) opens it through the same path as the task
    ''' panel's Display command.
    ''' </summary>
    Private Sub lstConfigs_ItemActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstConfigs.ItemActivate
        Me.m_frmTaskPanel_CommandDisplay(sender, e)
    End Sub

    Private Sub cmbGroupBy_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbGroupBy.SelectedIndexChanged
        ' SelectedIndex is -1 while the combo is empty or cleared, so nothing is regrouped then.
        If Me.cmbGroupBy.SelectedIndex >= 0 Then
            Dim item As ComboBoxItem = CType(Me.cmbGroupBy.SelectedItem, ComboBoxItem)
            Dim columnIndex As Integer

            columnIndex = CInt(item.Data)

            ' The "none" item carries -1, so grouping is switched off instead of grouping by a
            ' column.
            If columnIndex < 0 Then
                Me.lstConfigs.ShowGroups = False
                Me.m_listViewExtender.AutoGroupStyle = Bribelio.WinForms.ListViewAutoGroupStyle.None
            Else
                Me.lstConfigs.ShowGroups = True
                Me.m_listViewExtender.AutoGroupColumn = columnIndex
                Me.m_listViewExtender.AutoGroupStyle = Bribelio.WinForms.ListViewAutoGroupStyle.ColumnValues
            End If

            ' Regroups at once so the list reflects the new choice without waiting for a data
            ' change.
            Me.m_listViewExtender.AutoGroup()
        End If
    End Sub

    Private Sub cmbViewMode_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbViewMode.SelectedIndexChanged
        If Me.cmbViewMode.SelectedItem IsNot Nothing Then
            Dim item As ComboBoxItem = CType(Me.cmbViewMode.SelectedItem, ComboBoxItem)
            Me.lstConfigs.View = CType(item.Data, View)
        End If
    End Sub

    ''' <summary>
    ''' Right-clicking selects the item under the pointer, because the Setup and Delete handlers
    ''' read SelectedItems rather than the clicked point.
    ''' </summary>
    Private Sub m_contextMenu_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles m_contextMenu.Opening
        If e IsNot Nothing Then
            Dim mousePoint As Point = Me.lstConfigs.PointToClient(Control.MousePosition)
            Dim item As ListViewItem = Me.lstConfigs.GetItemAt(mousePoint.X, mousePoint.Y)
            Dim cfgTable As ConfigDataTable = Nothing

            If item IsNot Nothing Then
                cfgTable = CType(item.Tag, ConfigDataTable)
            End If

            If item IsNot Nothing Then
                item.Selected = True
            End If

            'Set the visibility of the menu items based on whether or not a 
            'configuration is selected.
            If cfgTable Is Nothing Then
                Me.m_menuItemSetup.Visible = False
                Me.m_menuItemSeparator.Visible = False
                Me.m_menuItemDelete.Visible = False
            Else
                Me.m_menuItemSetup.Visible = True
                Me.m_menuItemSeparator.Visible = True
                Me.m_menuItemDelete.Visible = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' The menu items call the controller handlers directly with no sender, so all sources share
    ''' one implementation.
    ''' </summary>
    Private Sub m_menuItemAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_menuItemAdd.Click
        Me.m_ctlView_CommandNew(Nothing, EventArgs.Empty)
    End Sub

    Private Sub m_menuItemSetup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_menuItemSetup.Click
        Me.m_ctlView_CommandSetup(Nothing, EventArgs.Empty)
    End Sub

    Private Sub m_menuItemDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_menuItemDelete.Click
        Me.m_ctlView_CommandDelete(Nothing, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' When the view is shown, New, Setup and Delete are enabled and SaveAs, Print and PrintPreview
    ''' are disabled. The selection handler then runs last, so Setup and Delete end up disabled when
    ''' nothing is selected; running it first would let the True values above override it.
    ''' </summary>
    Private Sub m_ctlView_ShowedView(ByVal sender As System.Object, ByVal e As EventArgsViewLink) Handles m_ctlView.ShowedView
        Dim cmdEventArgs As EventArgsViewCommand

        cmdEventArgs = New EventArgsViewCommand(ViewCommandType.[New], True)
        RaiseEvent UpdateCommand(Me, cmdEventArgs)

        cmdEventArgs = New EventArgsViewCommand(ViewCommandType.Setup, True)
        RaiseEvent UpdateCommand(Me, cmdEventArgs)

        cmdEventArgs = New EventArgsViewCommand(ViewCommandType.Delete, True)
        RaiseEvent UpdateCommand(Me, cmdEventArgs)

        cmdEventArgs = New EventArgsViewCommand(ViewCommandType.SaveAs, False)
        RaiseEvent UpdateCommand(Me, cmdEventArgs)

        cmdEventArgs = New EventArgsViewCommand(ViewCommandType.Print, False)
        RaiseEvent UpdateCommand(Me, cmdEventArgs)

        cmdEventArgs = New EventArgsViewCommand(ViewCommandType.PrintPreview, False)
        RaiseEvent UpdateCommand(Me, cmdEventArgs)

        Me.lstConfigs_SelectedIndexChanged(Nothing, EventArgs.Empty)
    End Sub

    Private Sub m_ctlView_CommandNew(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_ctlView.CommandNew
        'Invoke a dialog box that allows the user to create a new configuration.

        Dim cfgTable As ConfigDataTable = DataTableWindowServices.CreateDataTable

        ' A Nothing result means no table was created, and nothing further happens.
        If cfgTable IsNot Nothing Then
            'Configuration was created, select its item in the list view.

            Dim item As ListViewItem = ListViewItemTag.FindItem(cfgTable, Me.lstConfigs)

            If item IsNot Nothing Then
                ' Clearing first makes the new item the only, and so the first, entry of
                ' SelectedItems, which the Display handler reads.
                Me.lstConfigs.SelectedItems.Clear()
                item.Focused = True
                item.Selected = True
            End If

            Me.m_frmTaskPanel_CommandDisplay(Me, EventArgs.Empty)
        End If
    End Sub

    ''' <summary>
    ''' Setup is passed the table's ID, not the object, and acts on the first selected item only.
    ''' </summary>
    Private Sub m_ctlView_CommandSetup(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_ctlView.CommandSetup
        If Me.lstConfigs.SelectedItems.Count > 0 Then
            Dim item As ListViewItem = Me.lstConfigs.SelectedItems.Item(0)

            If item IsNot Nothing Then
                Dim cfgTable As ConfigDataTable
                cfgTable = CType(item.Tag, ConfigDataTable)

                If cfgTable IsNot Nothing Then
                    DataTableWindowServices.SetupDataTable(cfgTable.DataTableID)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Delete passes several gates in order: the authority check, then ownership, then
    ''' confirmation, then re-authentication. For example, a non-admin trying to delete another
    ''' user's table gets an error message. An admin, or the owner, is asked to confirm and then to
    ''' authenticate. lstConfigs is not changed here; its item goes only through
    ''' DataTableServices_RemovedDataTable.
    ''' </summary>
    Private Sub m_ctlView_CommandDelete(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_ctlView.CommandDelete
        If Me.lstConfigs.SelectedItems.Count > 0 Then
            Dim item As ListViewItem = Me.lstConfigs.SelectedItems.Item(0)

            If item IsNot Nothing Then
                Dim cfgTable As ConfigDataTable
                cfgTable = CType(item.Tag, ConfigDataTable)

                If cfgTable IsNot Nothing Then
                    If Security.SecurityWindowServices _
                    .ValidateCurrentUserAuthority(UserAuthorities.User) = True Then
                        'User has write access, so invoke the deletion procedure.

                        Dim currentUser As ConfigUser
                        currentUser = DortaTra.Database.Database.UserServices.CurrentUser

                        If currentUser IsNot Nothing Then
                            ' CompareTo below zero means an authority lower than Admin; only such
                            ' users are limited to tables they own.
                            If currentUser.Authority.CompareTo(UserAuthorities.Admin) < 0 _
                            AndAlso cfgTable.OwnerID <> currentUser.UserID Then
                                Dim message As String

                                message = Core.Strings.ErrorDataTableCantDeleteConfigYouDontOwn
                                DortaTra.WinForms.MessageBox.Show(message, DortaTra.WinForms.MessageBoxType.Error)
                            Else
                                Dim message As String
                                Dim result As DialogResult

                                message = Core.Strings.MessageDataTableOkToDelete
                                result = DortaTra.WinForms.MessageBox.Show(message, DortaTra.WinForms.MessageBoxType.Question)
                                ' AndAlso means the authentication prompt appears only after the
                                ' user answers Yes.
                                If result = System.Windows.Forms.DialogResult.Yes AndAlso Security.SecurityWindowServices.AuthenticateCurrentUser = True Then
                                    ' The log entry is written only when Remove reports success.
                                    ' The name is built from the cfgTable object still held after
                                    ' removal.
                                    If DataTableServices.Items.Remove(cfgTable.DataTableID) = True Then
                                        Dim tableName As String

                                        tableName = DataTableServices.BuildUniqueName(cfgTable)
                                        message = String.Format(Core.Strings.LogDataTableDeleted, tableName)
                                        DortaTra.Database.Database.LogServices.Write(Logging.LogEntryType.Delete, message, False)
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Task panel commands are forwarded unchanged to the controller handlers.
    ''' </summary>
    Private Sub m_frmTaskPanel_CommandNew(ByVal sender As Object, ByVal e As EventArgs) Handles m_frmTaskPanel.CommandNew
        Me.m_ctlView_CommandNew(sender, e)
    End Sub

    Private Sub m_frmTaskPanel_CommandSetup(ByVal sender As Object, ByVal e As EventArgs) Handles m_frmTaskPanel.CommandSetup
        Me.m_ctlView_CommandSetup(sender, e)
    End Sub

    Private Sub m_frmTaskPanel_CommandDelete(ByVal sender As Object, ByVal e As EventArgs) Handles m_frmTaskPanel.CommandDelete
        Me.m_ctlView_CommandDelete(sender, e)
    End Sub

    ''' <summary>
    ''' Opens the first selected table by building a ViewLink to FormViewDataTable with the table ID
    ''' as its argument and invoking it.
    ''' </summary>
    Private Sub m_frmTaskPanel_CommandDisplay(ByVal sender As Object, ByVal e As EventArgs) Handles m_frmTaskPanel.CommandDisplay
        If lstConfigs.SelectedItems.Count > 0 Then
            Dim item As ListViewItem = Me.lstConfigs.SelectedItems.Item(0)

            If item IsNot Nothing Then
                Dim cfgTable As ConfigDataTable

                cfgTable = CType(item.Tag, ConfigDataTable)

                If cfgTable IsNot Nothing Then
                    Dim tableLink As ViewLink

                    tableLink = New ViewLink(GetType(FormViewDataTable), {cfgTable.DataTableID})

                    If tableLink IsNot Nothing Then
                        tableLink.Invoke()
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub DataTableServices_AddedDataTable(ByVal sender As Object, ByVal e As EventArgsDataTable)
        ' Private tables follow the same visibility rule as BuildConfigList.
        Dim currentUser As ConfigUser = DortaTra.Database.Database.UserServices.CurrentUser
        ' A table already in the list is skipped, so a repeated add event creates no duplicate
        ' item or view link.
        If e IsNot Nothing _
        AndAlso e.DataTable IsNot Nothing _
        AndAlso ListViewItemTag.IndexOf(e.DataTable, Me.lstConfigs) < 0 _
        AndAlso (e.DataTable.IsPublic OrElse (currentUser IsNot Nothing AndAlso _
            (currentUser.Authority.CompareTo(UserAuthorities.Admin) >= 0 OrElse currentUser.UserID = e.DataTable.OwnerID))) Then
            'Add new item.
            Me.AddConfig(e.DataTable)

            'Sort the list alphabetically.
            Me.lstConfigs.Sort()

            ' Sorting and regrouping follow each add, since AddConfig only appends the item.
            Me.m_listViewExtender.AutoGroup()

            'Remember the new item.
            Dim viewID As String = ViewLinkServices.GetViewID(Me)
            ' The new link is parented to this form's own link, matching the links BuildConfigList
            ' creates.
            Dim ownerLink As ViewLink = ViewLinkServices.Items.GetByViewID(viewID)
            Dim tableLink As ViewLink

            tableLink = New ViewLink _
                (DataTableServices.BuildUniqueName(e.DataTable), ImageLists.Views.GetImageIndexFor(e.DataTable), _
                 ViewLinkServices.GetViewID(GetType(FormViewDataTable)), {e.DataTable.DataTableID}, ownerLink)

            ViewLinkServices.Items.Add(tableLink)
        End If
    End Sub

    ''' <summary>
    ''' Only tables already shown are refreshed; the item is re-sorted and regrouped because its
    ''' name, access or owner may have changed.
    ''' </summary>
    Private Sub DataTableServices_ModifiedDataTable(ByVal sender As Object, ByVal e As EventArgsDataTable)
        If e IsNot Nothing _
        AndAlso e.DataTable IsNot Nothing Then
            Dim item As ListViewItem = ListViewItemTag.FindItem(e.DataTable, Me.lstConfigs)

            If item IsNot Nothing Then
                Me.UpdateConfig(e.DataTable, item)
                Me.lstConfigs.Sort()
                Me.m_listViewExtender.AutoGroup()

                ' A selected item is pushed to the task panel again so the panel shows the changed
                ' values.
                If item.Selected = True Then
                    If Me.m_frmTaskPanel IsNot Nothing Then
                        Me.m_frmTaskPanel.SelectedItem = e.DataTable
                    End If
                End If

                Dim tableLink As ViewLink

                ' A ViewLink with only the view type and table ID is built as a key; GetByLink
                ' returns the registered link, or Nothing if there is none.
                tableLink = New ViewLink(GetType(FormViewDataTable), {e.DataTable.DataTableID})
                tableLink = ViewLinkServices.Items.GetByLink(tableLink)

                If tableLink IsNot Nothing Then
                    ' The link name is rebuilt with BuildUniqueName whenever the stored name
                    ' differs from the table's plain Name.
                    If tableLink.Name.Equals(e.DataTable.Name) = False Then
                        tableLink.Name = DataTableServices.BuildUniqueName(e.DataTable)
                    End If

                    tableLink.ImageIndex = ImageLists.Views.GetImageIndexFor(e.DataTable)

                    ViewLinkServices.Update(tableLink)
                End If
            End If
        End If
    End Sub

    Private Sub DataTableServices_RemovedDataTable(ByVal sender As Object, ByVal e As EventArgsDataTable)
        If e IsNot Nothing _
        AndAlso e.DataTable IsNot Nothing Then
            ' Every item tagged with the table is removed, not just the first match.
            ListViewItemTag.RemoveAllItems(e.DataTable, Me.lstConfigs)

            Dim tableLink As ViewLink

            ' The same type-and-ID key identifies the registered link to remove.
            tableLink = New ViewLink(GetType(FormViewDataTable), {e.DataTable.DataTableID})
            ViewLinkServices.Items.Remove(tableLink)
        End If
    End Sub

    ''' <summary>
    ''' Which private tables are visible depends on the current user, so logging in or out rebuilds
    ''' the whole list.
    ''' </summary>
    Private Sub UserServices_UserLoggedIn(ByVal sender As Object, ByVal e As EventArgsUser)
        Me.BuildConfigList()
    End Sub

    Private Sub UserServices_UserLoggedOut(ByVal sender As Object, ByVal e As EventArgsUser)
        Me.BuildConfigList()
    End Sub

#Region "IView Interface Implementation"
    Public ReadOnly Property Controller() As ViewController Implements IFormView.Controller
        Get
            Return Me.m_ctlView
        End Get
    End Property

    Public ReadOnly Property Form() As System.Windows.Forms.Form Implements IFormView.Form
        Get
            Return Me
        End Get
    End Property

    Public ReadOnly Property TaskPanel() As IFormPanel Implements IFormView.TaskPanel
        Get
            Return Me.m_frmTaskPanel
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Rebuilds both the list and this form's child view links. Private tables are skipped when no
    ''' one is logged in, and skipped for a non-admin who does not own them. An admin sees every
    ''' table. For example, user A with User authority sees all public tables plus A's own private
    ''' ones.
    ''' </summary>
    Private Sub BuildConfigList()
        Dim parentLink As ViewLink = ViewLinkServices _
            .Items.GetByViewID(ViewLinkServices.GetViewID(Me))

        Dim currentUser As ConfigUser = DortaTra.Database.Database.UserServices.CurrentUser

        'Get the id of the current form view so we can remove all of the form view
        'links from the mdi window view link, so that they are not duplicated.
        Dim viewID As String = ViewLinkServices.GetViewID(GetType(FormViewDataTable))

        'Remove all of the form view links.
        ViewLinkServices.Items.RemoveAll(viewID)

        'Clear the item list.
        Me.lstConfigs.Items.Clear()
        ' Updates are suspended after the clear so the adding, sorting and grouping below repaint
        ' once.
        Me.lstConfigs.BeginUpdate()

        'Add new items to the list view control for each configuration in the item list
        'that user name matches the configuration owner.
        For Each cfgTable As ConfigDataTable In DataTableServices.Items
            If cfgTable IsNot Nothing Then
                If cfgTable.IsPublic = False Then
                    'The configuration belongs to a private user account.

                    If currentUser Is Nothing Then
                        Continue For
                    ElseIf currentUser.Authority.CompareTo(UserAuthorities.Admin) < 0 Then
                        If currentUser.UserID <> cfgTable.OwnerID Then
                            Continue For
                        End If
                    End If
                End If

                'Create a view link for the form opened to display the configuration.
                Dim link As ViewLink

                ' Each visible table gets a link parented to this form's link, carrying the table
                ' ID that FormViewDataTable opens.
                link = New ViewLink _
                            (DataTableServices.BuildUniqueName(cfgTable), ImageLists.Views.GetImageIndexFor(cfgTable), _
                             ViewLinkServices.GetViewID(GetType(FormViewDataTable)), {cfgTable.DataTableID}, parentLink)

                ViewLinkServices.Items.Add(link)
                Me.AddConfig(cfgTable)
            End If
        Next

        'Sort the list alphabetically.
        Me.lstConfigs.Sort()
        Me.m_listViewExtender.AutoGroup()
        Me.lstConfigs.EndUpdate()

        ' Selecting the first item raises SelectedIndexChanged itself. An empty list raises
        ' nothing, so the handler is called directly to clear the task panel and disable commands.
        If Me.lstConfigs.Items.Count > 0 Then
            Me.lstConfigs.Items.Item(0).Focused = True
            Me.lstConfigs.Items.Item(0).Selected = True
        Else
            Me.lstConfigs_SelectedIndexChanged(Me, EventArgs.Empty)
        End If
    End Sub

    ''' <summary>
    ''' Appends one item without sorting or grouping; callers do both afterwards.
    ''' </summary>
    Private Sub AddConfig(ByVal cfgTable As ConfigDataTable)
        If cfgTable IsNot Nothing Then
            Dim item As New ListViewItem

            If item IsNot Nothing Then
                item.Tag = cfgTable
                ' Three empty subitems make indexes 1 to 3 exist before UpdateConfig writes to
                ' them.
                item.SubItems.Add(String.Empty)
                item.SubItems.Add(String.Empty)
                item.SubItems.Add(String.Empty)
                Me.UpdateConfig(cfgTable, item)
                Me.lstConfigs.Items.Add(item)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fills the item from the table: icon and name, then column 1 access, column 2 owner, column 3
    ''' duration type name.
    ''' </summary>
    Private Sub UpdateConfig(ByVal cfgTable As ConfigDataTable, ByVal item As ListViewItem)
        If cfgTable IsNot Nothing AndAlso item IsNot Nothing Then
            Dim subItem As ListViewItem.ListViewSubItem
            Dim str As String

            item.ImageIndex = ImageLists.Views.GetImageIndexFor(cfgTable)
            item.Text = cfgTable.Name

            subItem = item.SubItems.Item(1)
            If subItem IsNot Nothing Then
                If cfgTable.IsPublic Then
                    str = Core.Strings.AccessPublic
                Else
                    str = Core.Strings.AccessPrivate
                End If

                subItem.Text = str
            End If

            Dim ownerUser As Global.Security.ConfigUser
            ' The owner's full name is looked up by OwnerID; when the lookup yields Nothing the
            ' unknown-user text is shown.
            ownerUser = DortaTra.Database.Database.UserServices.Items.Item(cfgTable.OwnerID)

            If ownerUser Is Nothing Then
                str = Core.Strings.UserNameUnknown
            Else
                str = ownerUser.NameFull
            End If

            subItem = item.SubItems.Item(2)
            If subItem IsNot Nothing Then
                subItem.Text = str
            End If

            subItem = item.SubItems.Item(3)
            If subItem IsNot Nothing Then
                subItem.Text = DataTableServices.GetDurationTypeName(cfgTable.DurationType)
            End If
        End If
    End Sub
End Class
End Namespace
