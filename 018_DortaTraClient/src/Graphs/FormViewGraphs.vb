' Shows the graph configurations the current user may see in a list view, and keeps a matching set
' of child view links so each graph can be reached by navigation. On load it fills the view-mode
' and group-by combos, installs a column sorter, builds the list and subscribes to graph and login
' events, which are unsubscribed again on Disposed. New, Setup, Delete and Display requests from
' the view controller, the task panel, the context menu and item activation all run through the
' same handlers, which act on the first selected item. The selection sets the task panel's
' SelectedItem and enables Setup and Delete through UpdateCommand. A private graph is shown only
' to its owner or to an Admin, in both BuildConfigList and GraphServices_AddedGraph.
Imports Bribelio.WinForms
Imports DortaTra.Client.Viewing
Imports DortaTra.Client.ImageLists
Imports Bribelio.DortaTra.Service.Graphs
Imports Bribelio.DotNet.Core
Imports DortaTra.WinForms
Imports DortaTra.Core


Namespace Graphs
Partial Public Class FormViewGraphs
    Implements IFormView

    ''' <summary>
    ''' Tells the host which view commands are enabled; each raise carries one command type and one
    ''' flag, so a change of state takes one raise per command.
    ''' </summary>
    Public Event UpdateCommand As EventHandler(Of EventArgsViewCommand) Implements IFormView.UpdateCommand
    ''' <summary>
    ''' Controller created with this form as its view; its ShowedView and command events are handled
    ''' below.
    ''' </summary>
    Private WithEvents m_ctlView As New ViewController(Me)
    ''' <summary>
    ''' Task panel owned by this form; its commands are forwarded to the same handlers as the
    ''' controller's, and it is given the selected configuration.
    ''' </summary>
    Private WithEvents m_frmTaskPanel As New FormPanelGraphs

    '
    ' Handles the load event for the form.
    '
    Private Sub FormViewGraphs_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' Initialize view mode combo box
        cmbViewMode.BeginUpdate()
        cmbViewMode.Items.Clear()

        Dim name As String
        name = Strings.ListViewModeDetails
        ' Each combo entry pairs display text with a View value that
        ' cmbViewMode_SelectedIndexChanged casts back and applies to lstConfigs.
        cmbViewMode.Items.Add(New ComboBoxItem(name, View.Details))

        name = Strings.ListViewModeIcons
        cmbViewMode.Items.Add(New ComboBoxItem(name, View.LargeIcon))

        ' Tile view is offered only when OSFeature reports theme support, and it then becomes the
        ' default; otherwise the entry matching the list's current View is selected.
        If OSFeature.Feature.IsPresent(OSFeature.Themes) Then
            name = Strings.ListViewModeTiles
            cmbViewMode.Items.Add(New ComboBoxItem(name, View.Tile))
            ' Setting SelectedIndex raises SelectedIndexChanged, which applies the chosen view to
            ' lstConfigs at once.
            cmbViewMode.SelectedIndex = ComboBoxItem.FindItem(View.Tile, cmbViewMode)
        Else
            cmbViewMode.SelectedIndex = ComboBoxItem.FindItem(lstConfigs.View, cmbViewMode)
        End If

        cmbViewMode.EndUpdate()


        ' Initialize group by column combo box.
        If OSFeature.Feature.IsPresent(OSFeature.Themes) Then
            cmbGroupBy.BeginUpdate()
            cmbGroupBy.Items.Clear()
            name = Strings.GroupByNone

            ' The data value -1 marks the no-grouping entry; cmbGroupBy_SelectedIndexChanged turns
            ' grouping off for any negative index.
            cmbGroupBy.Items.Add(New ComboBoxItem(name, -1))

            For Each header As ColumnHeader In lstConfigs.Columns
                ' Column 0, the graph name, is left out, so every entry is a column from 1 up with
                ' its own index as data; a header at index 2 becomes an entry whose data is 2.
                If header IsNot Nothing AndAlso header.Index > 0 Then
                    cmbGroupBy.Items.Add(New ComboBoxItem(header.Text, header.Index))
                End If
            Next
            ' Groups by column 2 by default, which AddConfig fills with the owner's name;
            ' selecting it runs the group-by handler, and AutoGroup is applied again once
            ' BuildConfigList has filled the list.
            cmbGroupBy.SelectedIndex = ComboBoxItem.FindItem(2, cmbGroupBy)
            cmbGroupBy.EndUpdate()

        Else
            lblGroupBy.Visible = False
            cmbGroupBy.Visible = False
        End If

        ' Initialize list view images and sort order.
        lstConfigs.LargeImageList = Views.ImageList_32x32
        lstConfigs.SmallImageList = Views.ImageList_16x16
        ' The sorter works with m_listViewExtender and receives one rule per sortable column.
        Dim sorter As New ListViewItemSorter(m_listViewExtender)
        Dim ruleSet As ListViewSortColumnRules

        ' Sorting by column 1, 2 or 3 breaks ties on column 0, so two public graphs are ordered by
        ' name within the access column.
        ruleSet = New ListViewSortColumnRules(1)
        ruleSet.SubSortColumnIndexes.Add(0)
        sorter.SortColumnRules.Add(ruleSet)

        ruleSet = New ListViewSortColumnRules(2)
        ruleSet.SubSortColumnIndexes.Add(0)
        sorter.SortColumnRules.Add(ruleSet)

        ruleSet = New ListViewSortColumnRules(3)
        ruleSet.SubSortColumnIndexes.Add(0)
        sorter.SortColumnRules.Add(ruleSet)

        lstConfigs.ListViewItemSorter = sorter
        ' The list is still empty here; later calls to Sort after items are added or changed reuse
        ' this sorter.
        lstConfigs.Sort()


        ' Add the existing graph configurations
        BuildConfigList()

        ' Add event handlers
        AddHandler GraphServices.AddedGraph, AddressOf GraphServices_AddedGraph
        AddHandler GraphServices.ModifiedGraph, AddressOf GraphServices_ModifiedGraph
        AddHandler GraphServices.RemovedGraph, AddressOf GraphServices_RemovedGraph

        AddHandler DortaTra.Database.Database.UserServices.UserLoggedIn, AddressOf UserServices_UserLoggedIn
        AddHandler DortaTra.Database.Database.UserServices.UserLoggedOut, AddressOf UserServices_UserLoggedOut
    End Sub

    '
    ' Handles the disposed event for the form.
    '
    Private Sub FormViewGraphs_Disposed(sender As Object, e As EventArgs) Handles MyBase.Disposed

        ' Remove event handlers
        RemoveHandler GraphServices.AddedGraph, AddressOf GraphServices_AddedGraph
        RemoveHandler GraphServices.ModifiedGraph, AddressOf GraphServices_ModifiedGraph
        RemoveHandler GraphServices.RemovedGraph, AddressOf GraphServices_RemovedGraph

        RemoveHandler DortaTra.Database.Database.UserServices.UserLoggedIn, AddressOf UserServices_UserLoggedIn
        RemoveHandler DortaTra.Database.Database.UserServices.UserLoggedOut, AddressOf UserServices_UserLoggedOut
    End Sub

    '
    ' Handles the selected index changed event for the list view.
    '
    Private Sub lstConfigs_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstConfigs.SelectedIndexChanged

        ' Stays Nothing when no item is selected, which clears the task panel's item and disables
        ' Setup and Delete.
        Dim config As ConfigGraph = Nothing

        If lstConfigs.SelectedItems.Count > 0 Then
            Dim item As ListViewItem
            ' Single selection
            item = lstConfigs.SelectedItems(0)
            If item IsNot Nothing Then
                config = DirectCast(item.Tag, ConfigGraph)
            End If
        End If

        If m_frmTaskPanel IsNot Nothing Then
            m_frmTaskPanel.SelectedItem = config
        End If

        Dim args As EventArgsViewCommand
        ' Setup and Delete follow whether a configuration is selected; New and the other commands
        ' are left as ShowedView set them.
        args = New EventArgsViewCommand(ViewCommandType.Setup, config IsNot Nothing)
        RaiseEvent UpdateCommand(Me, args)

        args = New EventArgsViewCommand(ViewCommandType.Delete, config IsNot Nothing)
        RaiseEvent UpdateCommand(Me, args)

    End Sub

    '
    ' Handles the item activate event for the list view.
    '
    Private Sub lstConfigs_ItemActivate(sender As Object, e As EventArgs) Handles lstConfigs.ItemActivate
        ' Activation, such as a double-click, opens the selected graph through the Display
        ' handler, which reads SelectedItems(0).
        m_frmTaskPanel_CommandDisplay(sender, e)
    End Sub

    '
    ' Handles the selection changed event for the group by comboBox.
    '
    Private Sub cmbGroupBy_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbGroupBy.SelectedIndexChanged
        If cmbGroupBy.SelectedIndex >= 0 Then
            Dim item As ComboBoxItem = DirectCast(cmbGroupBy.SelectedItem, ComboBoxItem)
            ' The data was stored as a boxed Integer in Load, so DirectCast unboxes it directly.
            Dim columnIndex As Integer = DirectCast(item.Data, Integer)

            ' The -1 "none" entry turns grouping off both in the list and in the extender.
            If columnIndex < 0 Then
                lstConfigs.ShowGroups = False
                m_listViewExtender.AutoGroupStyle = ListViewAutoGroupStyle.None

            Else
                lstConfigs.ShowGroups = True
                ' The column is set before the style, so the following AutoGroup groups the
                ' existing items by that column's text.
                m_listViewExtender.AutoGroupColumn = columnIndex
                m_listViewExtender.AutoGroupStyle = ListViewAutoGroupStyle.ColumnText
            End If

            m_listViewExtender.AutoGroup()
        End If
    End Sub

    '
    ' Handles the selection changed event of the view mode combobox. 
    '
    Private Sub cmbViewMode_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbViewMode.SelectedIndexChanged
        If cmbViewMode.SelectedItem IsNot Nothing Then
            Dim item As ComboBoxItem = DirectCast(cmbViewMode.SelectedItem, ComboBoxItem)
            lstConfigs.View = DirectCast(item.Data, View)
        End If
    End Sub


    '
    ' Handles the opening event of the context menu.
    '
    Private Sub m_contextMenu_Opening(sender As Object, e As ComponentModel.CancelEventArgs) Handles m_contextMenu.Opening
        If e IsNot Nothing Then
            Dim p As Point
            ' The current mouse position, mapped into the list's coordinates, decides which item
            ' the menu is for; if it is over empty space, no item is found.
            p = lstConfigs.PointToClient(Control.MousePosition)

            Dim item As ListViewItem
            item = lstConfigs.GetItemAt(p.X, p.Y)

            Dim config As ConfigGraph = Nothing
            If item IsNot Nothing Then
                config = DirectCast(item.Tag, ConfigGraph)
            End If

            If item IsNot Nothing Then
                ' Selecting the clicked item makes the Setup and Delete handlers, which read
                ' SelectedItems(0), act on it, and also updates the task panel through
                ' SelectionIndexChanged.
                item.Selected = True
            End If

            ' Over empty space only the Add entry stays visible, so Setup and Delete cannot be
            ' chosen without a target.
            If config Is Nothing Then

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

    '
    ' Handles the click event for the context menu item.
    '
    Private Sub m_menuItemAdd_Click(sender As Object, e As EventArgs) Handles m_menuItemAdd.Click
        ' Menu clicks pass Nothing as sender into the same handlers the controller uses.
        m_ctlView_CommandNew(Nothing, EventArgs.Empty)
    End Sub

    '
    ' Handles the click event for the context menu item.
    '
    Private Sub m_menuItemSetup_Click(sender As Object, e As EventArgs) Handles m_menuItemSetup.Click
        m_ctlView_CommandSetup(Nothing, EventArgs.Empty)
    End Sub

    '
    ' Handles the click event for the context menu item.
    '
    Private Sub m_menuItemDelete_Click(sender As Object, e As EventArgs) Handles m_menuItemDelete.Click
        m_ctlView_CommandDelete(Nothing, EventArgs.Empty)
    End Sub

    '
    ' Handles the showed view event for the view controller. This event occurs when this view 
    ' is shown or activated, i.e. brought to the top of the z-order.
    '
    Private Sub m_ctlView_ShowedView(sender As Object, e As EventArgsViewLink) Handles m_ctlView.ShowedView
        ' When the view is shown, New, Setup and Delete are enabled and SaveAs, Print and
        ' PrintPreview disabled; the call at the end raises Setup and Delete again, so their final
        ' state follows the actual selection.
        Dim args As EventArgsViewCommand

        args = New EventArgsViewCommand(ViewCommandType.New, True)
        RaiseEvent UpdateCommand(Me, args)

        args = New EventArgsViewCommand(ViewCommandType.Setup, True)
        RaiseEvent UpdateCommand(Me, args)

        args = New EventArgsViewCommand(ViewCommandType.Delete, True)
        RaiseEvent UpdateCommand(Me, args)

        args = New EventArgsViewCommand(ViewCommandType.SaveAs, False)
        RaiseEvent UpdateCommand(Me, args)

        args = New EventArgsViewCommand(ViewCommandType.Print, False)
        RaiseEvent UpdateCommand(Me, args)

        args = New EventArgsViewCommand(ViewCommandType.PrintPreview, False)
        RaiseEvent UpdateCommand(Me, args)

        ' Update controls
        lstConfigs_SelectedIndexChanged(Nothing, EventArgs.Empty)
    End Sub

    '
    ' Handles the new command event for the view controller.
    '
    Private Sub m_ctlView_CommandNew(sender As Object, e As EventArgs) Handles m_ctlView.CommandNew
        ' A Nothing result means no graph was created and nothing changes; otherwise the new
        ' graph's list item is looked up.
        Dim config As ConfigGraph = GraphWindowServices.CreateGraph()
        If config IsNot Nothing Then
            ' The item is found only if the list already holds it, as it does once
            ' GraphServices_AddedGraph has added the graph.
            Dim item As ListViewItem = ListViewItemTag.FindItem(config, lstConfigs)
            If item IsNot Nothing Then
                ' Clearing the selection first makes the new item SelectedItems(0), which the
                ' Display handler opens.
                lstConfigs.SelectedItems.Clear()
                item.Focused = True
                item.Selected = True
                m_frmTaskPanel_CommandDisplay(Me, EventArgs.Empty)
            End If
        End If
    End Sub

    '
    ' Handles the setup command event for the view controller.
    '
    Private Sub m_ctlView_CommandSetup(sender As Object, e As EventArgs) Handles m_ctlView.CommandSetup
        If lstConfigs.SelectedItems.Count > 0 Then
            Dim item As ListViewItem
            item = lstConfigs.SelectedItems(0) ' Single selection.
            If item IsNot Nothing Then
                Dim config As ConfigGraph
                config = DirectCast(item.Tag, ConfigGraph)
                If config IsNot Nothing Then
                    ' Setup is requested by graph ID; any resulting change reaches the list
                    ' through GraphServices_ModifiedGraph.
                    GraphWindowServices.SetupGraph(config.GraphID)
                End If
            End If
        End If
    End Sub


    '
    ' Handles the delete command event for the view controller.
    '
    Private Sub m_ctlView_CommandDelete(sender As Object, e As EventArgs) Handles m_ctlView.CommandDelete
        If lstConfigs.SelectedItems.Count > 0 Then
            Dim item As ListViewItem
            item = lstConfigs.SelectedItems(0) ' Single selection.
            If item IsNot Nothing Then
                Dim config As ConfigGraph
                config = DirectCast(item.Tag, ConfigGraph)
                If config IsNot Nothing Then

                    ' Deletion passes these steps in order: at least User authority, ownership
                    ' unless Admin, confirmation, re-authentication, then removal and logging; any
                    ' failure stops it.
                    If Security.SecurityWindowServices.ValidateCurrentUserAuthority( _
                       Global.Security.UserAuthorities.User) Then

                        Dim user As Global.Security.ConfigUser
                        user = DortaTra.Database.Database.UserServices.CurrentUser

                        If user IsNot Nothing Then
                            Dim msg As String
                            ' CompareTo below zero means below Admin, so a User deleting another
                            ' user's graph gets the error, while an Admin may delete any graph.
                            If user.Authority.CompareTo(Global.Security.UserAuthorities.Admin) < 0 AndAlso _
                               config.OwnerID <> user.UserID Then

                                msg = Strings.ErrorGraphCantDeleteConfigYouDontOwn
                                MessageBox.Show(msg, MessageBoxType.Error)
                                Exit Sub
                            Else
                                msg = Strings.MessageGraphOkToDelete
                                Dim result As DialogResult
                                result = MessageBox.Show(msg, MessageBoxType.Question)
                                If result = DialogResult.Yes Then

                                    If Security.SecurityWindowServices.AuthenticateCurrentUser() Then
                                        ' Only a successful removal is logged; the list item and
                                        ' view link are removed by GraphServices_RemovedGraph, not
                                        ' here.
                                        If GraphServices.Items.Remove(config.GraphID) Then
                                            ' log it
                                            msg = String.Format(Strings.LogGraphDeleted, _
                                                                GraphServices.BuildUniqueName(config))
                                            DortaTra.Database.Database.LogServices.Write(Logging.LogEntryType.Delete, msg, False)
                                        End If

                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    '
    ' Handles the new command event for the task panel.
    '
    Private Sub m_frmTaskPanel_CommandNew(sender As Object, e As EventArgs) Handles m_frmTaskPanel.CommandNew
        ' Task panel commands reuse the controller handlers so both paths behave the same.
        m_ctlView_CommandNew(sender, e)
    End Sub

    '
    ' Handles the setup command event for the task panel.
    '
    Private Sub m_frmTaskPanel_CommandSetup(sender As Object, e As EventArgs) Handles m_frmTaskPanel.CommandSetup
        m_ctlView_CommandSetup(sender, e)
    End Sub

    '
    ' Handles the delete command event for the task panel.
    '
    Private Sub m_frmTaskPanel_CommandDelete(sender As Object, e As EventArgs) Handles m_frmTaskPanel.CommandDelete
        m_ctlView_CommandDelete(sender, e)
    End Sub

    '
    ' Handles the display command event for the task panel.
    '
    Private Sub m_frmTaskPanel_CommandDisplay(sender As Object, e As EventArgs) Handles m_frmTaskPanel.CommandDisplay
        If lstConfigs.SelectedItems.Count > 0 Then
            Dim item As ListViewItem
            ' Single selection
            item = lstConfigs.SelectedItems(0)
            If item IsNot Nothing Then
                Dim config As ConfigGraph
                config = DirectCast(item.Tag, ConfigGraph)
                If config IsNot Nothing Then
                    ' The view type and graph ID identify the graph's link; the same pair is used
                    ' to find it in GraphServices_ModifiedGraph and GraphServices_RemovedGraph,
                    ' and Invoke opens it.
                    Dim link As ViewLink = New ViewLink(GetType(FormViewGraph), New Object() {config.GraphID})
                    If link IsNot Nothing Then
                        link.Invoke()
                    End If
                End If
            End If
        End If


    End Sub

    '
    ' Handles adding a graph configuration
    '
    Private Sub GraphServices_AddedGraph(sender As Object, e As EventArgsGraph)
        If e IsNot Nothing AndAlso e.Graph IsNot Nothing Then
            ' Double check to see if the graph is in the list already since the
            ' event could have been triggered by this application.
            ' Private graphs follow the same visibility rule as BuildConfigList.
            Dim user As Global.Security.ConfigUser = DortaTra.Database.Database.UserServices.CurrentUser
            ' A private graph owned by user 5 is added for user 5 or for an Admin, but not for
            ' user 7 with User authority; with nobody logged in only public graphs are added.
            If ListViewItemTag.IndexOf(e.Graph, lstConfigs) < 0 AndAlso _
               (e.Graph.IsPublic OrElse (user IsNot Nothing AndAlso _
                (user.Authority.CompareTo(Global.Security.UserAuthorities.Admin) >= 0 OrElse user.UserID = e.Graph.OwnerID))) Then
                AddConfig(e.Graph)
                ' Sorting and regrouping after each add places the new item in its ordered
                ' position and group.
                lstConfigs.Sort()
                m_listViewExtender.AutoGroup()

                ' Update the view link
                Dim parentLink As ViewLink
                ' The child link is registered under this view's own link, built the same way as
                ' in BuildConfigList.
                parentLink = ViewLinkServices.Items.GetByViewID(ViewLinkServices.GetViewID(Me))
                Dim childLink As New ViewLink( _
                    GraphServices.BuildUniqueName(e.Graph), _
                    Views.GetImageIndexFor(e.Graph), _
                    ViewLinkServices.GetViewID(GetType(FormViewGraph)), _
                    New Object() {e.Graph.GraphID}, _
                    parentLink)
                ViewLinkServices.Items.Add(childLink)
            End If
        End If
    End Sub

    '
    ' Handles modification to a graph configuration.
    '
    Private Sub GraphServices_ModifiedGraph(sender As Object, e As EventArgsGraph)
        If e IsNot Nothing AndAlso e.Graph IsNot Nothing Then
            ' Only graphs already in the list are updated; a graph that has no item here is
            ' ignored.
            Dim item As ListViewItem = ListViewItemTag.FindItem(e.Graph, lstConfigs)
            If item IsNot Nothing Then
                UpdateConfig(e.Graph, item)
                lstConfigs.Sort()
                m_listViewExtender.AutoGroup()

                ' The task panel is given the changed configuration only when its item is the
                ' selected one.
                If item.Selected AndAlso m_frmTaskPanel IsNot Nothing Then
                    m_frmTaskPanel.SelectedItem = e.Graph
                End If

                ' Update the view link
                Dim link As New ViewLink(GetType(FormViewGraph), New Object() {e.Graph.GraphID})
                ' The lookup by type and graph ID returns the registered link, so the changes
                ' below apply to that instance.
                link = ViewLinkServices.Items.GetByLink(link)
                If link IsNot Nothing Then
                    If Not link.Name.Equals(e.Graph.Name) Then
                        link.Name = GraphServices.BuildUniqueName(e.Graph)
                    End If
                    ' The image index is refreshed on every change, and ViewLinkServices.Update is
                    ' passed the changed link.
                    link.ImageIndex = Views.GetImageIndexFor(e.Graph)
                    ViewLinkServices.Update(link)
                End If
            End If
        End If
    End Sub

    '
    ' Handles removing a graph configuration.
    '
    Private Sub GraphServices_RemovedGraph(sender As Object, e As EventArgsGraph)
        If e IsNot Nothing AndAlso e.Graph IsNot Nothing Then
            ' Every list item tagged with this graph is removed, and the link is removed by an
            ' equal type-and-ID link.
            ListViewItemTag.RemoveAllItems(e.Graph, lstConfigs)

            ' Remove corresponding view link. 
            Dim link As New ViewLink(GetType(FormViewGraph), New Object() {e.Graph.GraphID})
            ViewLinkServices.Items.Remove(link)
        End If
    End Sub

    '
    ' Handles user logged in event
    '
    Private Sub UserServices_UserLoggedIn(sender As Object, e As Global.Security.EventArgsUser)
        ' A login changes which private graphs are visible, so the list and links are rebuilt.
        BuildConfigList()
    End Sub

    '
    ' Handles the user logged out event
    '
    Private Sub UserServices_UserLoggedOut(sender As Object, e As Global.Security.EventArgsUser)
        ' After logout only public graphs pass the visibility rule, so the list is rebuilt.
        BuildConfigList()
    End Sub

    Public ReadOnly Property Controller As ViewController Implements IFormView.Controller
        Get
            Return m_ctlView
        End Get
    End Property

    Public ReadOnly Property Form As Form Implements IFormView.Form
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' Exposes the panel that receives the selected configuration and raises the New, Setup, Delete
    ''' and Display commands.
    ''' </summary>
    Public ReadOnly Property TaskPanel As IFormPanel Implements IFormView.TaskPanel
        Get
            Return m_frmTaskPanel
        End Get
    End Property

    '
    ' Adds each graph the user can see to the list view.
    '
    Private Sub BuildConfigList()

        ' Get the link so we can update it later
        Dim parentLink As ViewLink
        ' The parent link is taken first; only links with FormViewGraph's view ID are removed, so
        ' this view's own link stays.
        parentLink = ViewLinkServices.Items.GetByViewID(ViewLinkServices.GetViewID(Me))

        Dim user As Global.Security.ConfigUser
        user = DortaTra.Database.Database.UserServices.CurrentUser

        Dim viewID As String
        viewID = ViewLinkServices.GetViewID(GetType(FormViewGraph))
        ' All earlier child links are removed so the rebuild adds each graph's link once.
        ViewLinkServices.Items.RemoveAll(viewID)

        lstConfigs.Items.Clear()
        ' Redrawing is held off while items are added, sorted and grouped, and resumes with
        ' EndUpdate.
        lstConfigs.BeginUpdate()

        Dim childLink As ViewLink
        Dim config As ConfigGraph
        For Each config In GraphServices.Items
            If config IsNot Nothing Then
                ' Private graphs are skipped with nobody logged in, and for a non-Admin who is not
                ' the owner.
                If config.IsPublic = False Then
                    ' private configuration
                    If user Is Nothing Then
                        Continue For
                    ElseIf user.Authority.CompareTo(Global.Security.UserAuthorities.Admin) < 0 AndAlso user.UserID <> config.OwnerID Then
                        Continue For
                    End If
                End If

                ' Each visible graph gets both a child link and a list item, so the two sets stay
                ' in step.
                childLink = New ViewLink(GraphServices.BuildUniqueName(config), Views.GetImageIndexFor(config), ViewLinkServices.GetViewID(GetType(FormViewGraph)), New Object() {config.GraphID}, parentLink)
                ViewLinkServices.Items.Add(childLink)

                AddConfig(config)
            End If
        Next

        lstConfigs.Sort()
        m_listViewExtender.AutoGroup()

        lstConfigs.EndUpdate()

        ' Selecting the first item in sorted order raises SelectedIndexChanged; an empty list
        ' raises nothing, so the handler is called directly to clear the panel and disable Setup
        ' and Delete.
        If lstConfigs.Items.Count > 0 Then
            lstConfigs.Items(0).Focused = True
            lstConfigs.Items(0).Selected = True
        Else
            lstConfigs_SelectedIndexChanged(Me, EventArgs.Empty)
        End If
    End Sub

    '
    ' Adds a ConfigGraph to the list view.
    '
    Private Sub AddConfig(ByVal cfgGraph As ConfigGraph)
        If cfgGraph IsNot Nothing Then
            Dim viewItem As New ListViewItem
            If viewItem IsNot Nothing Then
                ' add the config info
                viewItem.Tag = cfgGraph

                ' Three empty sub-items are made so that indexes 1 to 3 exist before UpdateConfig
                ' writes them; without them SubItems(1) would throw.
                viewItem.SubItems.Add(String.Empty) ' access
                viewItem.SubItems.Add(String.Empty) ' owner
                viewItem.SubItems.Add(String.Empty) ' time range
                UpdateConfig(cfgGraph, viewItem)

                lstConfigs.Items.Add(viewItem)
            End If
        End If
    End Sub

    '
    ' Updates the list view item info given the graph configuration.
    '
    Private Sub UpdateConfig(ByVal cfgGraph As ConfigGraph, ByVal item As ListViewItem)
        If cfgGraph IsNot Nothing AndAlso item IsNot Nothing Then
            ' The item shows the graph's own name, while its view link uses
            ' GraphServices.BuildUniqueName.
            item.ImageIndex = Views.GetImageIndexFor(cfgGraph)
            item.Text = cfgGraph.Name

            Dim subItem As ListViewItem.ListViewSubItem
            Dim info As String

            subItem = item.SubItems(1)
            If subItem IsNot Nothing Then
                If cfgGraph.IsPublic Then
                    info = Strings.AccessPublic
                Else
                    info = Strings.AccessPrivate
                End If
                subItem.Text = info
            End If

            ' add the owner
            Dim owner As Global.Security.ConfigUser
            ' The owner is looked up by ID, and a Nothing result shows the unknown-user text.
            owner = DortaTra.Database.Database.UserServices.Items.Item(cfgGraph.OwnerID)
            If owner Is Nothing Then
                info = Strings.UserNameUnknown
            Else
                info = owner.NameFull
            End If
            subItem = item.SubItems(2)
            If subItem IsNot Nothing Then
                subItem.Text = info
            End If

            ' add time range
            subItem = item.SubItems(3)
            If subItem IsNot Nothing Then
                ' The time-range column shows the display name for the graph's duration type.
                subItem.Text = GraphServices.GetDurationTypeName(cfgGraph.DurationType)
            End If
        End If
    End Sub
End Class
End Namespace
