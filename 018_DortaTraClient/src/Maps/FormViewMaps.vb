' Shows the map configurations the current user may see in a list view. It keeps that list, the
' map favorites links and the host's command states in step with the map and user services. Load
' fills the view-mode and group-by pickers, installs the sorter, builds the list, and then
' subscribes to the service events; Disposed unsubscribes them again. Commands come from the
' context menu, the view controller and the task panel, and all of them run through the
' m_ctlView_Command handlers, which act on the ConfigMap kept in the first selected item's Tag.
' Selection changes push Setup and Delete enablement to the host through UpdateCommand.
Imports System.ComponentModel
Imports System.Windows.Forms.View
Imports DortaTra.Client.Viewing
Imports DortaTra.Core
Imports DortaTra.WinForms
Imports Bribelio.DortaTra.Service.Maps
Imports Bribelio.WinForms

Namespace Maps
    Public Class FormViewMaps
        Implements IFormView

#Region "Loading and closing"

        Private Sub FormViewMaps_Load(sender As Object, e As EventArgs) _
            Handles Me.Load

            'Setup the view modes.
            cmbViewMode.BeginUpdate()
            ' Details and large icons are always offered. Tiles are added only when visual themes
            ' are present, and in that case tiles become the starting mode.
            cmbViewMode.Items.Clear()
            Dim strText As String = Strings.ListViewModeDetails
            cmbViewMode.Items.Add(New ComboBoxItem(strText, Details))
            strText = Strings.ListViewModeIcons
            cmbViewMode.Items.Add(New ComboBoxItem(strText, LargeIcon))
            If OSFeature.Feature.IsPresent(OSFeature.Themes) Then
                strText = Strings.ListViewModeTiles
                cmbViewMode.Items.Add(New ComboBoxItem(strText, Tile))
                ' Setting SelectedIndex raises cmbViewMode_SelectedIndexChanged, which applies the
                ' chosen mode to lstConfigs, so the list starts in tile view.
                cmbViewMode.SelectedIndex = ComboBoxItem.FindItem(Tile, cmbViewMode)
            Else
                ' Without themes, the picker is pointed at whatever View lstConfigs already has,
                ' so the list keeps its current mode.
                cmbViewMode.SelectedIndex = ComboBoxItem.FindItem(lstConfigs.View, cmbViewMode)
            End If
            cmbViewMode.EndUpdate()

            ' Grouping is offered only when visual themes are present. Otherwise the picker and
            ' its label are hidden and grouping is never switched on.
            If OSFeature.Feature.IsPresent(OSFeature.Themes) Then

                'Setup the group-by modes.
                cmbGroupBy.BeginUpdate()
                cmbGroupBy.Items.Clear()
                strText = Strings.GroupByNone
                ' The None entry carries -1, which cmbGroupBy_SelectedIndexChanged reads as
                ' turning grouping off.
                cmbGroupBy.Items.Add(New ComboBoxItem(strText, -1))
                For Each columnHeader As ColumnHeader In lstConfigs.Columns
                    ' Column 0 holds the map name, so only the later columns become grouping
                    ' choices, each carrying its own column index. UpdateConfig fills those
                    ' columns with access and owner.
                    If columnHeader IsNot Nothing AndAlso
                        columnHeader.Index > 0 Then

                        cmbGroupBy.Items.Add(New ComboBoxItem(
                            columnHeader.Text,
                            columnHeader.Index))
                    End If
                Next
                ' Selecting the entry whose data is 2 fires cmbGroupBy_SelectedIndexChanged, so
                ' the list is grouped by the owner column from the start.
                cmbGroupBy.SelectedIndex = ComboBoxItem.FindItem(2, cmbGroupBy)
                cmbGroupBy.EndUpdate()
            Else

                'Disable that ugly looking group-by control.
                lblGroupBy.Visible = False
                cmbGroupBy.Visible = False
            End If

            'Assign the image lists for the views.
            lstConfigs.LargeImageList = ImageLists.Views.ImageList_32x32
            lstConfigs.SmallImageList = ImageLists.Views.ImageList_16x16

            'Setup the sort and group rules for the list view.
            Dim sorter As New ListViewItemSorter(m_listViewExtender)
            ' Columns 1 and 2 each get a rule that lists column 0 as a sub-sort column, so rows
            ' that tie on access or owner can be ordered by name.
            Dim rules As New ListViewSortColumnRules(1)
            rules.SubSortColumnIndexes.Add(0)
            sorter.SortColumnRules.Add(rules)
            rules = New ListViewSortColumnRules(2)
            rules.SubSortColumnIndexes.Add(0)
            sorter.SortColumnRules.Add(rules)
            lstConfigs.ListViewItemSorter = sorter
            ' The list is still empty at this point; BuildConfigList sorts again after filling it.
            lstConfigs.Sort()

            'Assign the event handlers.
            BuildConfigList()
            ' The list is filled before subscribing, so the map events handled from here on work
            ' against a populated list.
            AddHandler MapServices.AddedMap, AddressOf MapServices_AddedMap
            AddHandler MapServices.ModifiedMap, AddressOf MapServices_ModifiedMap
            AddHandler MapServices.RemovedMap, AddressOf MapServices_RemovedMap
            ' Logging in or out changes which private maps are visible, so both user events
            ' rebuild the list.
            AddHandler DortaTra.Database.Database.UserServices.UserLoggedIn, AddressOf UserServices_UserLoggedIn
            AddHandler DortaTra.Database.Database.UserServices.UserLoggedOut, AddressOf UserServices_UserLoggedOut
        End Sub

        Private Sub FormViewMaps_Disposed(sender As Object, e As EventArgs) _
            Handles Me.Disposed

            ' Each handler added in Load is removed on dispose, so the services stop holding and
            ' calling into this form once it is gone.
            RemoveHandler MapServices.AddedMap, AddressOf MapServices_AddedMap
            RemoveHandler MapServices.ModifiedMap, AddressOf MapServices_ModifiedMap
            RemoveHandler MapServices.RemovedMap, AddressOf MapServices_RemovedMap
            RemoveHandler DortaTra.Database.Database.UserServices.UserLoggedIn, AddressOf UserServices_UserLoggedIn
            RemoveHandler DortaTra.Database.Database.UserServices.UserLoggedOut, AddressOf UserServices_UserLoggedOut
        End Sub

#End Region

#Region "Event handlers"

        Private Sub lstConfigs_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) _
            Handles lstConfigs.SelectedIndexChanged

            'Get the selected item.
            Dim cfgMap As ConfigMap = Nothing
            ' Only the first selected item counts. With no selection, cfgMap stays Nothing, which
            ' clears the task panel's selected item and disables Setup and Delete.
            If lstConfigs.SelectedItems.Count > 0 Then
                Dim item As ListViewItem = lstConfigs.SelectedItems(0)
                If item IsNot Nothing Then
                    cfgMap = DirectCast(item.Tag, ConfigMap)
                End If
            End If

            'Update and control enabled state?
            If m_frmTaskPanel IsNot Nothing Then m_frmTaskPanel.SelectedItem = cfgMap
            ' Setup and Delete are enabled exactly when a ConfigMap is selected; the New command
            ' is not touched here.
            Dim e2 As New EventArgsViewCommand(ViewCommandType.Setup, (cfgMap IsNot Nothing))
            RaiseEvent UpdateCommand(Me, e2)
            e2 = New EventArgsViewCommand(ViewCommandType.Delete, (cfgMap IsNot Nothing))
            RaiseEvent UpdateCommand(Me, e2)
        End Sub

        ''' <summary>
        ''' Activating an item opens it the same way the task panel's Display command does.
        ''' </summary>
        Private Sub lstConfigs_ItemActivate(ByVal sender As Object, ByVal e As EventArgs) _
            Handles lstConfigs.ItemActivate

            'Display the currently selected configuration.
            m_frmTaskPanel_CommandDisplay(sender, e)
        End Sub

        Private Sub cmbGroupBy_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) _
            Handles cmbGroupBy.SelectedIndexChanged

            ' A negative index means nothing is selected, and it is ignored.
            If cmbGroupBy.SelectedIndex >= 0 Then
                Dim item As ComboBoxItem = DirectCast(cmbGroupBy.SelectedItem, ComboBoxItem)
                Dim groupColumn As Integer = DirectCast(item.Data, Integer)
                ' Data -1 (None) hides groups and switches auto grouping off. Data 2 shows groups
                ' built from column 2, so maps with the same owner share a group.
                If groupColumn < 0 Then
                    lstConfigs.ShowGroups = False
                    m_listViewExtender.AutoGroupStyle = ListViewAutoGroupStyle.None
                Else
                    lstConfigs.ShowGroups = True
                    m_listViewExtender.AutoGroupColumn = groupColumn
                    m_listViewExtender.AutoGroupStyle = ListViewAutoGroupStyle.FromColumnIndex
                End If
                ' Regrouping runs after every change, so existing rows move into the new groups at
                ' once.
                m_listViewExtender.AutoGroup()
            End If
        End Sub

        Private Sub cmbViewMode_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) _
            Handles cmbViewMode.SelectedIndexChanged

            If cmbViewMode.SelectedItem IsNot Nothing Then
                Dim item As ComboBoxItem = DirectCast(cmbViewMode.SelectedItem, ComboBoxItem)
                ' The item data is the View value stored in Load, and every entry is built there,
                ' so the cast matches.
                lstConfigs.View = DirectCast(item.Data, System.Windows.Forms.View)
            End If
        End Sub

        Private Sub m_contextMenu_Opening(ByVal sender As Object, ByVal e As CancelEventArgs) _
            Handles m_contextMenu.Opening

            If e IsNot Nothing Then

                'Get the item under the last mouse right click.
                Dim pt As Point = lstConfigs.PointToClient(MousePosition)
                Dim listItem As ListViewItem = lstConfigs.GetItemAt(pt.X, pt.Y)

                'Get the configuration object.
                Dim cfgMap As ConfigMap = Nothing
                ' Selecting the clicked row raises lstConfigs_SelectedIndexChanged and makes it
                ' part of the selection that the Setup and Delete commands read.
                If listItem IsNot Nothing Then
                    cfgMap = DirectCast(listItem.Tag, ConfigMap)
                End If

                'Select the item.
                If listItem IsNot Nothing Then listItem.Selected = True

                'Will we show all menu items??
                If cfgMap Is Nothing Then
                    ' Over empty space, Setup, the separator and Delete are hidden. Entries this
                    ' code does not touch, such as Add, keep their visibility.
                    m_menuItemSetup.Visible = False
                    m_menuItemSeparator.Visible = False
                    m_menuItemDelete.Visible = False
                Else
                    m_menuItemSetup.Visible = True
                    m_menuItemSeparator.Visible = True
                    m_menuItemDelete.Visible = True
                End If
            End If
        End Sub

        ''' <summary>
        ''' The command handlers do not use their sender, so Nothing is passed.
        ''' </summary>
        Private Sub m_menuItemAdd_Click(ByVal sender As Object, ByVal e As EventArgs) _
            Handles m_menuItemAdd.Click

            'Just pass the execution to the command handler.
            m_ctlView_CommandNew(Nothing, EventArgs.Empty)
        End Sub

        Private Sub m_menuItemSetup_Click(ByVal sender As Object, ByVal e As EventArgs) _
            Handles m_menuItemSetup.Click

            'Just pass the execution to the command handler.
            m_ctlView_CommandSetup(Nothing, EventArgs.Empty)
        End Sub

        Private Sub m_menuItemDelete_Click(ByVal sender As Object, ByVal e As EventArgs) _
            Handles m_menuItemDelete.Click

            'Just pass the execution to the command handler.
            m_ctlView_CommandDelete(Nothing, EventArgs.Empty)
        End Sub

        ''' <summary>
        ''' Runs when the controller reports that the view is shown, and announces a complete
        ''' command state to the host.
        ''' </summary>
        Private Sub m_ctlView_ShowedView(ByVal sender As Object, ByVal e As EventArgsViewLink) _
            Handles m_ctlView.ShowedView

            'Inform for new is always ok.
            Dim e2 As New EventArgsViewCommand(ViewCommandType.New, True)
            RaiseEvent UpdateCommand(Me, e2)

            'Disable inapplicable commands.
            e2 = New EventArgsViewCommand(ViewCommandType.Setup, True)
            RaiseEvent UpdateCommand(Me, e2)
            e2 = New EventArgsViewCommand(ViewCommandType.Delete, True)
            RaiseEvent UpdateCommand(Me, e2)
            ' Save As, Print and Print Preview are switched off for this list.
            e2 = New EventArgsViewCommand(ViewCommandType.SaveAs, False)
            RaiseEvent UpdateCommand(Me, e2)
            e2 = New EventArgsViewCommand(ViewCommandType.Print, False)
            RaiseEvent UpdateCommand(Me, e2)
            e2 = New EventArgsViewCommand(ViewCommandType.PrintPreview, False)
            RaiseEvent UpdateCommand(Me, e2)
            ' Setup and Delete were just announced as enabled. This call re-announces them from
            ' the real selection, so it must stay last, or an empty list would leave them enabled.
            lstConfigs_SelectedIndexChanged(Nothing, EventArgs.Empty)
        End Sub

        ''' <summary>
        ''' When CreateMap returns Nothing, no map was created and nothing else happens.
        ''' </summary>
        Private Sub m_ctlView_CommandNew(ByVal sender As Object, ByVal e As EventArgs) _
            Handles m_ctlView.CommandNew

            'Let the user create a new component.
            Dim newMap As ConfigMap = MapWindowServices.CreateMap()

            'Any new map created?
            If newMap IsNot Nothing Then

                'Select the new map in the list.
                Dim item As ListViewItem = ListViewItemTag.FindItem(newMap, lstConfigs)
                ' The list may already have a row tagged with the new map. If so, the selection is
                ' replaced by that row so the display step below opens it. Otherwise the selection
                ' stays as it was.
                If item IsNot Nothing Then
                    lstConfigs.SelectedItems.Clear()
                    item.Focused = True
                    item.Selected = True
                End If

                'Display the new configuration.
                m_frmTaskPanel_CommandDisplay(Me, EventArgs.Empty)
            End If
        End Sub

        ''' <summary>
        ''' Works on the first selected row and passes only its MapID to MapWindowServices. The row
        ''' itself is refreshed only by MapServices_ModifiedMap.
        ''' </summary>
        Private Sub m_ctlView_CommandSetup(ByVal sender As Object, ByVal e As EventArgs) _
            Handles m_ctlView.CommandSetup

            'Get the selected item.
            If lstConfigs.SelectedItems.Count > 0 Then
                Dim listItem As ListViewItem = lstConfigs.SelectedItems(0)
                If listItem IsNot Nothing Then
                    Dim cfgMap As ConfigMap = DirectCast(listItem.Tag, ConfigMap)

                    'Setup the configuration.
                    If cfgMap IsNot Nothing Then MapWindowServices.SetupMap(cfgMap.MapID)
                End If
            End If
        End Sub

        Private Sub m_ctlView_CommandDelete(ByVal sender As Object, ByVal e As EventArgs) _
            Handles m_ctlView.CommandDelete

            'Get the selected item.
            If lstConfigs.SelectedItems.Count > 0 Then
                Dim listItem As ListViewItem = lstConfigs.SelectedItems(0)
                If listItem IsNot Nothing Then
                    ' Deleting requires at least User authority from the security service. Without
                    ' it, nothing happens and no message is shown.
                    Dim cfgMap As ConfigMap = DirectCast(listItem.Tag, ConfigMap)

                    'Is admin mode switched off??
                    If cfgMap IsNot Nothing AndAlso
                        Security.SecurityWindowServices.ValidateCurrentUserAuthority(Global.Security.UserAuthorities.User) Then

                        'Validate the user has authority to delete the map.
                        Dim userConfig As Global.Security.ConfigUser = DortaTra.Database.Database.UserServices.CurrentUser
                        If userConfig IsNot Nothing Then
                            Dim strMsg As String
                            ' Authority below Admin combined with a different owner is refused
                            ' with a warning. Example: a plain user with ID 5 deleting a map owned
                            ' by 7 gets the warning. Admins pass this check for any map.
                            If userConfig.Authority.CompareTo(Global.Security.UserAuthorities.Admin) < 0 AndAlso
                                cfgMap.OwnerID <> userConfig.UserID Then
                                strMsg = Strings.ErrorMapCantDeleteConfigYouDontOwn
                                DortaTra.WinForms.MessageBox.Show(strMsg, DortaTra.WinForms.MessageBoxType.Warning)
                                Exit Sub
                            End If

                            'Make sure this is what the user really wants to do.
                            strMsg = Strings.MessageMapOkToDelete
                            ' Only a Yes answer continues. AuthenticateCurrentUser must then
                            ' return True and Remove must report success before anything is
                            ' logged, so a refused authentication or a failed removal writes no
                            ' log entry.
                            If DortaTra.WinForms.MessageBox.Show(strMsg, DortaTra.WinForms.MessageBoxType.Question) = Windows.Forms.DialogResult.Yes Then
                                If Security.SecurityWindowServices.AuthenticateCurrentUser AndAlso
                                    MapServices.Items.Remove(cfgMap.MapID) Then

                                    'Log the event.
                                    strMsg = String.Format(Strings.LogMapDeleted, MapServices.BuildUniqueName(cfgMap))
                                    ' lstConfigs is not changed in this handler; removing the row
                                    ' is left to MapServices_RemovedMap.
                                    DortaTra.Database.Database.LogServices.Write(Logging.LogEntryType.Delete, strMsg, False)
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' The task panel's New, Setup and Delete commands reuse the controller handlers, so both
        ''' sources behave the same way.
        ''' </summary>
        Private Sub m_frmTaskPanel_CommandNew(ByVal sender As Object, ByVal e As EventArgs) _
            Handles m_frmTaskPanel.CommandNew

            'Just pass the execution to the command handler.
            m_ctlView_CommandNew(sender, e)
        End Sub

        Private Sub m_frmTaskPanel_CommandSetup(ByVal sender As Object, ByVal e As EventArgs) _
            Handles m_frmTaskPanel.CommandSetup

            'Just pass the execution to the command handler.
            m_ctlView_CommandSetup(sender, e)
        End Sub

        Private Sub m_frmTaskPanel_CommandDelete(ByVal sender As Object, ByVal e As EventArgs) _
            Handles m_frmTaskPanel.CommandDelete

            'Just pass the execution to the command handler.
            m_ctlView_CommandDelete(sender, e)
        End Sub

        ''' <summary>
        ''' Opens the first selected map by building a view link to FormViewMap, with the MapID as
        ''' its only argument, and invoking it. Without a selection, nothing opens.
        ''' </summary>
        Private Sub m_frmTaskPanel_CommandDisplay(ByVal sender As Object, ByVal e As EventArgs) _
            Handles m_frmTaskPanel.CommandDisplay

            'Get the selected configuration object.
            If lstConfigs.SelectedItems.Count > 0 Then
                Dim listViewItem As ListViewItem = lstConfigs.SelectedItems(0)
                If listViewItem IsNot Nothing Then
                    Dim cfgMaps As ConfigMap = DirectCast(listViewItem.Tag, ConfigMap)

                    'Oh, the beauty of OOP.
                    If cfgMaps IsNot Nothing Then
                        Dim link As New ViewLink(GetType(FormViewMap), New Object() {cfgMaps.MapID})
                        If link IsNot Nothing Then link.Invoke()
                    End If
                End If
            End If
        End Sub
#End Region

#Region "Model event handlers"

        Private Sub MapServices_AddedMap(ByVal sender As Object, ByVal e As EventArgsConfigMap)
            ' The IndexOf check keeps a map that is already listed from getting a second row.
            If e IsNot Nothing AndAlso
                e.Map IsNot Nothing AndAlso
                ListViewItemTag.IndexOf(e.Map, lstConfigs) < 0 Then

                Dim currentUser As Global.Security.ConfigUser = DortaTra.Database.Database.UserServices.CurrentUser
                ' Uses the same visibility rule as BuildConfigList: a private map is listed only
                ' for an admin or its owner. Example: a private map with OwnerID 7, received while
                ' non-admin user 5 is logged in, is skipped along with its favorite link.
                If Not e.Map.IsPublic AndAlso
                    currentUser.Authority.CompareTo(Global.Security.UserAuthorities.Admin) < 0 AndAlso
                    currentUser.UserID <> e.Map.OwnerID Then

                    Exit Sub
                End If

                AddConfig(e.Map)
                ' Sorting and regrouping again places the new row according to the active sort and
                ' group columns.
                lstConfigs.Sort()
                m_listViewExtender.AutoGroup()

                'Add the link to the favorites.
                Dim fromLink As ViewLink = ViewLinkServices.Items.GetByViewID(ViewLinkServices.GetViewID(Me))
                If fromLink IsNot Nothing Then
                    Dim link As New ViewLink(
                        MapServices.BuildUniqueName(e.Map),
                        ImageLists.Views.GetImageIndexFor(e.Map),
                        ViewLinkServices.GetViewID(GetType(FormViewMap)),
                        New Object() {e.Map.MapID},
                        fromLink)
                    ViewLinkServices.Items.Add(link)
                End If
            End If
        End Sub

        Private Sub MapServices_ModifiedMap(ByVal sender As Object, ByVal e As EventArgsConfigMap)
            If e IsNot Nothing AndAlso e.Map IsNot Nothing Then

                'Get any item to update.
                Dim item As ListViewItem = ListViewItemTag.FindItem(e.Map, lstConfigs)
                ' Only maps that already have a row are refreshed; this handler never adds a row.
                If item IsNot Nothing Then
                    UpdateConfig(e.Map, item)
                    lstConfigs.Sort()
                    m_listViewExtender.AutoGroup()

                    'Is this item selected??
                    If item.Selected AndAlso m_frmTaskPanel IsNot Nothing Then
                        ' When the changed map's row is selected, the task panel receives the map
                        ' again so it shows the new data.
                        m_frmTaskPanel.SelectedItem = e.Map
                    End If

                    'Update the favorite links.
                    Dim link As New ViewLink(GetType(FormViewMap), New Object() {e.Map.MapID})
                    ' GetByLink looks up the stored favorite that matches a FormViewMap link for
                    ' the same MapID. A map without a stored favorite is skipped.
                    link = ViewLinkServices.Items.GetByLink(link)
                    If link IsNot Nothing Then
                        ' The name is rebuilt with BuildUniqueName only when the stored name
                        ' differs from the map's Name. The icon is refreshed in every case before
                        ' the link is passed to Update.
                        If Not link.Name.Equals(e.Map.Name) Then
                            link.Name = MapServices.BuildUniqueName(e.Map)
                        End If
                        link.ImageIndex = ImageLists.Views.GetImageIndexFor(e.Map)
                        ViewLinkServices.Update(link)
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Removes every row tagged with the map, then removes the favorite that matches a
        ''' FormViewMap link for the same MapID.
        ''' </summary>
        Private Sub MapServices_RemovedMap(ByVal sender As Object, ByVal e As EventArgsConfigMap)
            If e IsNot Nothing AndAlso e.Map IsNot Nothing Then

                'Remove the item.
                ListViewItemTag.RemoveAllItems(e.Map, lstConfigs)

                'Remove any views for the duplicate views.
                Dim link As New ViewLink(GetType(FormViewMap), New Object() {e.Map.MapID})
                ViewLinkServices.Items.Remove(link)
            End If
        End Sub

        Private Sub UserServices_UserLoggedIn(ByVal sender As Object, ByVal e As Global.Security.EventArgsUser)
            BuildConfigList()
        End Sub

        Private Sub UserServices_UserLoggedOut(ByVal sender As Object, ByVal e As Global.Security.EventArgsUser)
            BuildConfigList()
        End Sub
#End Region

#Region "Member variables"

        ''' <summary>
        ''' Carries (command type, enabled) pairs to the host. It is raised on selection changes and
        ''' when the view is shown.
        ''' </summary>
        Public Event UpdateCommand As EventHandler(Of EventArgsViewCommand) _
            Implements IFormView.UpdateCommand

        ''' <summary>
        ''' The controller is created with this form. Its CommandNew, CommandSetup, CommandDelete
        ''' and ShowedView events are handled above.
        ''' </summary>
        Private WithEvents m_ctlView As New ViewController(Me)
        ''' <summary>
        ''' The task panel's SelectedItem follows the list selection, and its commands are routed to
        ''' the same handlers as the controller's.
        ''' </summary>
        Private WithEvents m_frmTaskPanel As New FormPanelMaps

#End Region

#Region "Public properties"

        Public ReadOnly Property Controller As ViewController _
            Implements IFormView.Controller
            Get
                Return m_ctlView
            End Get
        End Property

        Public ReadOnly Property Form As Form _
            Implements IFormView.Form
            Get
                ' The view is itself the form, so it returns itself.
                Return Me
            End Get
        End Property

        Public ReadOnly Property TaskPanel As IFormPanel _
            Implements IFormView.TaskPanel
            Get
                Return m_frmTaskPanel
            End Get
        End Property

#End Region

#Region "Public Methods"

        Public Sub New()
            InitializeComponent()
        End Sub

#End Region

#Region "Private methods"
        ''' <summary>
        ''' Rebuilds both the list and all FormViewMap favorites from MapServices.Items, applying
        ''' the current user's visibility rule. Runs at load, login and logout.
        ''' </summary>
        Private Sub BuildConfigList()

            'Get the currently selected favorite folder.
            Dim folder As ViewLink = ViewLinkServices.Items.GetByViewID(
                ViewLinkServices.GetViewID(Me))

            'Delete all map favorite links.
            Dim viewID As String = ViewLinkServices.GetViewID(GetType(FormViewMap))
            ' All map favorites are dropped first, including ones a previous user could see.
            ' Below, they are re-added only for maps that pass the visibility check.
            ViewLinkServices.Items.RemoveAll(viewID)

            'Populate the view
            lstConfigs.Items.Clear()

            'Populate the view.
            lstConfigs.BeginUpdate()
            ' A map is skipped only when it is private, the user ranks below Admin, and the user
            ' does not own it. Public maps are never skipped.
            Dim currentUser As Global.Security.ConfigUser = DortaTra.Database.Database.UserServices.CurrentUser
            For Each config As ConfigMap In MapServices.Items

                'Roll on if user not authorized for map.
                If config IsNot Nothing AndAlso
                    Not config.IsPublic AndAlso
                    config IsNot Nothing Then
                    If currentUser.Authority.CompareTo(Global.Security.UserAuthorities.Admin) < 0 AndAlso
                        currentUser.UserID <> config.OwnerID Then

                        Continue For
                    End If
                End If

                'Add the favorite link.
                If folder IsNot Nothing Then
                    ' Favorites are created only when this view has its own link to place them
                    ' under.
                    Dim link As New ViewLink(
                        MapServices.BuildUniqueName(config), ImageLists.Views.GetImageIndexFor(config),
                        ViewLinkServices.GetViewID(GetType(FormViewMap)), New Object() {config.MapID}, folder)
                    ViewLinkServices.Items.Add(link)
                End If

                'Add the configuration.
                AddConfig(config)
            Next
            ' Sorting and regrouping run once, after all rows are in and inside BeginUpdate, so
            ' the list is not redrawn for each row.
            lstConfigs.Sort()
            m_listViewExtender.AutoGroup()
            lstConfigs.EndUpdate()

            'Select the first item.
            If lstConfigs.Items.Count > 0 Then
                ' Selecting the first row after sorting raises lstConfigs_SelectedIndexChanged.
                ' With no rows, the handler is called directly so Setup and Delete are switched
                ' off.
                lstConfigs.Items(0).Focused = True
                lstConfigs.Items(0).Selected = True
            Else

                'Make sure the window command is widely enabled or disabled.
                Call lstConfigs_SelectedIndexChanged(Me, EventArgs.Empty)
            End If
        End Sub

        ''' <summary>
        ''' Stores the map in the item's Tag, which the handlers above cast back to ConfigMap or
        ''' search with ListViewItemTag.
        ''' </summary>
        Private Sub AddConfig(ByVal cfgMap As ConfigMap)
            If cfgMap IsNot Nothing Then

                Dim item As New ListViewItem
                If item IsNot Nothing Then
                    item.Tag = cfgMap
                    ' Two empty subitems make SubItems(1) and SubItems(2) exist before
                    ' UpdateConfig fills the access and owner columns; SubItems(0) is the item
                    ' text.
                    item.SubItems.Add(String.Empty)
                    item.SubItems.Add(String.Empty)
                    UpdateConfig(cfgMap, item)
                    lstConfigs.Items.Add(item)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Writes the icon, name, access and owner columns of one row. New rows and
        ''' MapServices_ModifiedMap both use it.
        ''' </summary>
        Private Sub UpdateConfig(ByVal cfgMap As ConfigMap, ByVal item As ListViewItem)
            If cfgMap IsNot Nothing AndAlso item IsNot Nothing Then

                'Update the item control.
                item.ImageIndex = ImageLists.Views.GetImageIndexFor(cfgMap)
                item.Text = cfgMap.Name

                'Setup access column.
                Dim subItem As ListViewItem.ListViewSubItem = item.SubItems(1)
                If subItem IsNot Nothing Then
                    Dim str As String
                    If cfgMap.IsPublic Then
                        str = Strings.AccessPublic
                    Else
                        str = Strings.AccessPrivate
                    End If
                    subItem.Text = str
                End If

                'Setup the user column.
                Dim userConfig As Global.Security.ConfigUser = DortaTra.Database.Database.UserServices.Items.Item(cfgMap.OwnerID)
                Dim strUser As String
                If userConfig Is Nothing Then
                    strUser = Strings.UserNameUnknown
                Else
                    strUser = userConfig.NameFull
                End If
                subItem = item.SubItems(2)
                If subItem IsNot Nothing Then subItem.Text = strUser
            End If
        End Sub
#End Region
    End Class
End Namespace
