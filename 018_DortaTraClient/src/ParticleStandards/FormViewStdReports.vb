' Lists the standard report configurations the current user may see, keeps that list and the
' application's window list in step with report and login events, and sends New, Setup, Delete and
' Display commands to the report services. The list rows and the command handlers meet on the
' selected row. Each row's Tag holds its ConfigStdReport, and every command reads the report from
' the first selected row. Load must run first: it builds the view-mode and grouping choices and
' the sorter, fills the list, and then subscribes to the service events that Disposed later
' removes.
Imports System.ComponentModel
Imports Bribelio.DortaTra.Service.ParticleStandards
Imports DortaTra.Client.Security
Imports DortaTra.Client.Viewing
Imports DortaTra.Database
Imports DortaTra.WinForms
Imports Bribelio.WinForms
Imports Security
Imports Bribelio.DortaTra.Service
Imports DortaTra.Core

Namespace ParticleStandards
    ''' <summary>
    ''' A view form: the controller, the task panel and the menus reach it through IFormView, and it
    ''' reports back which commands are enabled through UpdateCommand.
    ''' </summary>
    Public Class FormViewStdReports
        Implements IFormView

        ''' <summary>
        ''' Raised once per command type with an enabled flag. The host uses it to enable or disable
        ''' its menu and toolbar entries for this view.
        ''' </summary>
        Public Event UpdateCommand As EventHandler(Of EventArgsViewCommand) Implements IFormView.UpdateCommand

        ''' <summary>
        ''' Encapsulates the class that manages this View.
        ''' </summary>
        Private WithEvents m_ctlView As New ViewController(Me)

        ''' <summary>
        ''' Encapsulates the Window's Task Panel.
        ''' </summary>
        Private WithEvents m_frmTaskPanel As New FormPanelStdReports()

        ' *****************************************************************************
        ' *****************************************************************************
        ' *****************************************************************************

#Region " Form "

        ''' <summary>
        ''' The order matters. The combo boxes and the sorter are set up before BuildConfigList
        ''' fills the list, and the service events are subscribed only after the first fill, so no
        ''' event handler touches a list that is still being built.
        ''' </summary>
        Private Sub FormViewStdReports_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

            ' Initialize ViewMode drop down box.

            cmbViewMode.BeginUpdate()
            cmbViewMode.Items.Clear()

            ' Always add Details and Icons. Add Tiles only if OS supports Themes.

            Dim strMode As String

            ' Details and Icons are always offered. The data of each combo entry is the ListView
            ' View value that cmbViewMode_SelectedIndexChanged applies.
            strMode = Core.Strings.ListViewModeDetails
            cmbViewMode.Items.Add(New ComboBoxItem(strMode, View.Details))

            strMode = Core.Strings.ListViewModeIcons
            cmbViewMode.Items.Add(New ComboBoxItem(strMode, View.LargeIcon))

            ' Only Windows XP and higher support views beyond large and small icons.

            If OSFeature.Feature.IsPresent(OSFeature.Themes) Then

                strMode = Core.Strings.ListViewModeTiles
                cmbViewMode.Items.Add(New ComboBoxItem(strMode, View.Tile))

                ' Setting SelectedIndex raises cmbViewMode_SelectedIndexChanged, which switches
                ' lstConfigs to Tile view when themes are present. Otherwise the combo simply
                ' selects whatever mode the list already has.
                cmbViewMode.SelectedIndex = ComboBoxItem.FindItem(View.Tile, cmbViewMode)
            Else
                ' Add the selection after adding all possible modes to avoid FindItem
                ' failure.

                cmbViewMode.SelectedIndex = ComboBoxItem.FindItem(lstConfigs.View, cmbViewMode)
            End If

            cmbViewMode.EndUpdate()

            ' Initialize GroupBy drop down box.  The combo box is available only
            ' if the OS supports Themes (this implies that Groups are supported).

            If OSFeature.Feature.IsPresent(OSFeature.Themes) Then

                cmbGroupBy.BeginUpdate()
                cmbGroupBy.Items.Clear()

                ' GroupBy None.

                Dim strGroupBy As String
                strGroupBy = Core.Strings.GroupByNone
                ' The data value -1 is the sentinel that cmbGroupBy_SelectedIndexChanged reads as
                ' "turn grouping off".
                cmbGroupBy.Items.Add(New ComboBoxItem(strGroupBy, -1))

                ' GroupBy columns.

                For Each clmListView As ColumnHeader In lstConfigs.Columns

                    ' Column 0, the configuration name, is left out, so only Access, Owner and
                    ' Standard can be chosen for grouping.
                    If clmListView IsNot Nothing AndAlso _
                       clmListView.Index > 0 Then

                        cmbGroupBy.Items.Add( _
                            New ComboBoxItem(clmListView.Text, clmListView.Index))
                    End If
                Next

                ' FindItem matches on the item data, so 2 selects the Owner column, and the list
                ' starts out grouped by owner.
                cmbGroupBy.SelectedIndex = ComboBoxItem.FindItem(2, cmbGroupBy)

                cmbGroupBy.EndUpdate()
            Else
                ' Without themes the list has no groups, so the grouping label and box are hidden
                ' and cmbGroupBy stays empty.
                lblGroupBy.Visible = False
                cmbGroupBy.Visible = False
            End If

            ' Set view modes.

            lstConfigs.LargeImageList = ImageLists.Views.ImageList_32x32
            lstConfigs.SmallImageList = ImageLists.Views.ImageList_16x16

            ' Initialize the List View Sorter.
            Const COLUMN_FILE_NAME As Integer = 0
            Const COLUMN_ACCESS As Integer = 1
            Const COLUMN_OWNER As Integer = 2
            Const COLUMN_STANDARD As Integer = 3

            ' The sorter works through m_listViewExtender, the same extender that does the
            ' grouping, so sorting and AutoGroup act on the same column settings.
            Dim compSort As New ListViewItemSorter(m_listViewExtender)
            Dim rule As ListViewSortColumnRules

            ' Each of the three non-name columns gets a rule that breaks ties on the name. For
            ' example, two rows both owned by the same user are ordered by name within that owner.
            rule = New ListViewSortColumnRules(COLUMN_ACCESS)
            rule.SubSortColumnIndexes.Add(COLUMN_FILE_NAME)
            compSort.SortColumnRules.Add(rule)

            rule = New ListViewSortColumnRules(COLUMN_OWNER)
            rule.SubSortColumnIndexes.Add(COLUMN_FILE_NAME)
            compSort.SortColumnRules.Add(rule)

            rule = New ListViewSortColumnRules(COLUMN_STANDARD)
            rule.SubSortColumnIndexes.Add(COLUMN_FILE_NAME)
            compSort.SortColumnRules.Add(rule)

            ' The sorter must be attached before BuildConfigList, because that method and the
            ' event handlers call lstConfigs.Sort() and rely on these rules.
            lstConfigs.ListViewItemSorter = compSort
            lstConfigs.Sort()

            ' Build list of configurations.

            BuildConfigList()

            ' Subscribe to events.

            AddHandler StdReportServices.AddedStdReport, AddressOf StdReportServices_AddedDataTable
            ' These events come from the service types, not from an instance of this form. The
            ' subscriptions therefore outlive the form unless Disposed removes them, and Disposed
            ' removes each one added here.
            AddHandler StdReportServices.ModifiedStdReport, AddressOf StdReportServices_ModifiedDataTable
            AddHandler StdReportServices.RemovedStdReport, AddressOf StdReportServices_RemovedDataTable

            AddHandler DortaTra.Database.Database.UserServices.UserLoggedIn, AddressOf UserServices_UserLoggedIn
            AddHandler DortaTra.Database.Database.UserServices.UserLoggedOut, AddressOf UserServices_UserLoggedOut
        End Sub

        ''' <summary>
        ''' Removes every handler that Load added. Without this, the services would keep calling
        ''' into a disposed form and keep it referenced.
        ''' </summary>
        Private Sub FormViewStdReports_Disposed(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Disposed

            ' Unsubscribe to events.

            RemoveHandler StdReportServices.AddedStdReport, AddressOf StdReportServices_AddedDataTable
            RemoveHandler StdReportServices.ModifiedStdReport, AddressOf StdReportServices_ModifiedDataTable
            RemoveHandler StdReportServices.RemovedStdReport, AddressOf StdReportServices_RemovedDataTable

            RemoveHandler DortaTra.Database.Database.UserServices.UserLoggedIn, AddressOf UserServices_UserLoggedIn
            RemoveHandler DortaTra.Database.Database.UserServices.UserLoggedOut, AddressOf UserServices_UserLoggedOut
        End Sub

#End Region

#Region " Controls "

        ''' <summary>
        ''' Derives the current report from the first selected row, or Nothing when nothing is
        ''' selected. That one value drives both the task panel and whether Setup and Delete are
        ''' enabled.
        ''' </summary>
        Private Sub lstConfigs_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles lstConfigs.SelectedIndexChanged
            Dim cmdEventArgs As EventArgsViewCommand
            Dim cfgReport As ConfigStdReport = Nothing
            Dim itemSelected As ListViewItem

            If lstConfigs.SelectedItems.Count > 0 Then

                itemSelected = lstConfigs.SelectedItems(0)

                If itemSelected IsNot Nothing Then
                    ' Tag is always the ConfigStdReport stored by AddConfig.
                    cfgReport = itemSelected.Tag
                End If
            End If

            ' Update TaskPanel.

            If m_frmTaskPanel IsNot Nothing Then
                m_frmTaskPanel.SelectedItem = cfgReport
            End If

            ' Update menus.

            cmdEventArgs = New EventArgsViewCommand(ViewCommandType.Setup, cfgReport IsNot Nothing)
            RaiseEvent UpdateCommand(Me, cmdEventArgs)

            cmdEventArgs = New EventArgsViewCommand(ViewCommandType.Delete, cfgReport IsNot Nothing)
            RaiseEvent UpdateCommand(Me, cmdEventArgs)
        End Sub

        ''' <summary>
        ''' Double-click or Enter on a row opens that report's own view, through the same path as
        ''' the task panel's Display command.
        ''' </summary>
        Private Sub lstConfigs_ItemActivate(ByVal sender As Object, ByVal e As EventArgs) Handles lstConfigs.ItemActivate
            ' Invoke View Configuration command.

            m_frmTaskPanel_CommandDisplay(sender, e)
        End Sub

        ''' <summary>
        ''' A negative index means no selection at all, and nothing changes. Otherwise the item data
        ''' is either -1 (no grouping) or the column index to group by.
        ''' </summary>
        Private Sub cmbGroupBy_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbGroupBy.SelectedIndexChanged

            If cmbGroupBy.SelectedIndex >= 0 Then

                ' Get the selected item's data.

                Dim itemSelected As ComboBoxItem = cmbGroupBy.SelectedItem
                Dim nColumn As Integer = itemSelected.Data

                ' Update the ListView's Group settings.

                If nColumn < 0 Then
                    ' Grouping off: groups are hidden, and the extender's automatic grouping is
                    ' disabled before AutoGroup runs.
                    lstConfigs.ShowGroups = False
                    m_listViewExtender.AutoGroupStyle = ListViewAutoGroupStyle.None
                Else
                    lstConfigs.ShowGroups = True
                    ' The column is set before the style, so the AutoGroup call below groups by
                    ' the newly chosen column, for example 3 for the Standard column.
                    m_listViewExtender.AutoGroupColumn = nColumn
                    m_listViewExtender.AutoGroupStyle = ListViewAutoGroupStyle.SortColumnOnly
                End If

                m_listViewExtender.AutoGroup()
            End If
        End Sub

        ''' <summary>
        ''' The combo item data is a View value stored by Load, so the cast always gets one of
        ''' Details, LargeIcon or Tile.
        ''' </summary>
        Private Sub cmbViewMode_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbViewMode.SelectedIndexChanged

            If cmbViewMode.SelectedItem IsNot Nothing Then

                Dim itemSelected As ComboBoxItem
                itemSelected = cmbViewMode.SelectedItem

                lstConfigs.View = CType(itemSelected.Data, View)
            End If
        End Sub

        ''' <summary>
        ''' Runs when the context menu opens. It works out which row is under the mouse, selects
        ''' that row, and shows Setup and Delete only when a report is under the pointer. Add stays
        ''' visible in every case.
        ''' </summary>
        Private Sub m_contextMenu_Opening(ByVal sender As Object, ByVal e As CancelEventArgs) Handles m_contextMenu.Opening

            If e IsNot Nothing Then
                Dim cfgReport As ConfigStdReport
                Dim itemSelected As ListViewItem

                ' Find out what item is underneath the mouse pointer.

                Dim ptClient As Point
                ' MousePosition is in screen coordinates. It is converted to list coordinates
                ' before the hit test.
                ptClient = lstConfigs.PointToClient(MousePosition)

                itemSelected = lstConfigs.GetItemAt(ptClient.X, ptClient.Y)

                ' Select the item.

                cfgReport = Nothing

                If itemSelected IsNot Nothing Then

                    cfgReport = itemSelected.Tag
                End If

                If itemSelected IsNot Nothing Then

                    ' Selecting the row under the pointer means that the Setup and Delete menu
                    ' items, which read SelectedItems(0), act on the row that was right-clicked.
                    itemSelected.Selected = True
                End If

                ' Show/hide the context menu.

                If cfgReport Is Nothing Then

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

        Private Sub m_menuItemAdd_Click(ByVal sender As Object, ByVal e As EventArgs) Handles m_menuItemAdd.Click

            ' The context menu items reuse the controller command handlers. Those handlers ignore
            ' sender and e, so passing Nothing is harmless.
            m_ctlView_CommandNew(Nothing, EventArgs.Empty)
        End Sub

        Private Sub m_menuItemSetup_Click(ByVal sender As Object, ByVal e As EventArgs) Handles m_menuItemSetup.Click

            m_ctlView_CommandSetup(Nothing, EventArgs.Empty)
        End Sub

        Private Sub m_menuItemDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles m_menuItemDelete.Click

            m_ctlView_CommandDelete(Nothing, EventArgs.Empty)
        End Sub

#End Region

#Region " Mediator "

        Private Sub m_ctlView_ShowedView(ByVal sender As Object, ByVal e As EventArgsViewLink) Handles m_ctlView.ShowedView
            ' Runs each time the view is shown. New, Setup and Delete are enabled first, and
            ' SaveAs, Print and PrintPreview are disabled.
            Dim cmdEventArgs As New EventArgsViewCommand(ViewCommandType.New, True)

            RaiseEvent UpdateCommand(Me, cmdEventArgs)

            cmdEventArgs = New EventArgsViewCommand(ViewCommandType.Setup, True)
            RaiseEvent UpdateCommand(Me, cmdEventArgs)

            cmdEventArgs = New EventArgsViewCommand(ViewCommandType.Delete, True)
            RaiseEvent UpdateCommand(Me, cmdEventArgs)

            ' Configurations cannot be saved from this window.

            cmdEventArgs = New EventArgsViewCommand(ViewCommandType.SaveAs, False)
            RaiseEvent UpdateCommand(Me, cmdEventArgs)

            cmdEventArgs = New EventArgsViewCommand(ViewCommandType.Print, False)
            RaiseEvent UpdateCommand(Me, cmdEventArgs)

            cmdEventArgs = New EventArgsViewCommand(ViewCommandType.PrintPreview, False)
            RaiseEvent UpdateCommand(Me, cmdEventArgs)

            ' Corrects the Setup and Delete flags just raised as True to match the actual
            ' selection. With no row selected they end up disabled.
            lstConfigs_SelectedIndexChanged(Nothing, EventArgs.Empty)
        End Sub

        Private Sub m_ctlView_CommandNew(ByVal sender As Object, ByVal e As EventArgs) Handles m_ctlView.CommandNew
            ' Create a new configuration.

            Dim cfgReport As ConfigStdReport = Nothing
            Dim itemFound As ListViewItem

            ' The service creates the configuration. A Nothing result means nothing was created,
            ' and the handler does nothing further.
            cfgReport = StdReportWindowServices.CreateStdReport()

            ' Reflect changes in the UI.

            If cfgReport IsNot Nothing Then
                ' The new report is found by its Tag. If the Added event has already listed it,
                ' the new row becomes the only selection.
                itemFound = ListViewItemTag.FindItem(cfgReport, lstConfigs)

                If itemFound IsNot Nothing Then

                    lstConfigs.SelectedItems.Clear()

                    itemFound.Focused = True
                    itemFound.Selected = True
                End If

                ' Display opens whatever row is selected, which is why the new row is selected
                ' first.
                m_frmTaskPanel_CommandDisplay(Me, EventArgs.Empty)
            End If
        End Sub

        ''' <summary>
        ''' Opens the setup for the first selected report by its ID. With no selection, or a row
        ''' without a report, nothing happens.
        ''' </summary>
        Private Sub m_ctlView_CommandSetup(ByVal sender As Object, ByVal e As EventArgs) Handles m_ctlView.CommandSetup
            Dim itemSelected As ListViewItem
            Dim cfgReport As ConfigStdReport

            If lstConfigs.SelectedItems.Count > 0 Then

                itemSelected = lstConfigs.SelectedItems(0)
                If itemSelected IsNot Nothing Then

                    cfgReport = itemSelected.Tag

                    If cfgReport IsNot Nothing Then

                        StdReportWindowServices.SetupStdReport(cfgReport.StdReportID)
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Deletes the first selected report. The steps run in order: check that the current user
        ''' has at least User authority, check ownership, ask for confirmation, authenticate again,
        ''' then remove and log.
        ''' </summary>
        Private Sub m_ctlView_CommandDelete(ByVal sender As Object, ByVal e As EventArgs) Handles m_ctlView.CommandDelete
            Dim cfgReport As ConfigStdReport
            Dim itemSelected As ListViewItem
            Dim cfgUser As ConfigUser
            Dim strMessage As String

            If lstConfigs.SelectedItems.Count > 0 Then

                itemSelected = lstConfigs.SelectedItems(0)
                If itemSelected IsNot Nothing Then

                    cfgReport = itemSelected.Tag

                    ' AndAlso short-circuits, so the authority check runs only when a report is
                    ' selected.
                    If cfgReport IsNot Nothing AndAlso _
                       SecurityWindowServices.ValidateCurrentUserAuthority(UserAuthorities.User) Then

                        cfgUser = DortaTra.Database.Database.UserServices.CurrentUser()

                        If cfgUser IsNot Nothing Then

                            ' Does the user own this configuration?

                            If cfgUser.Authority.CompareTo(UserAuthorities.Admin) < 0 AndAlso _
                               cfgReport.OwnerID <> cfgUser.UserID Then

                                ' No, the user does not own this configuration.

                                strMessage = Core.Strings.ErrorStdReportCantDeleteConfigYouDontOwn
                                ' Users below Admin may delete only their own configurations. For
                                ' example, a User whose UserID is 5 trying to delete a report with
                                ' OwnerID 8 gets this warning and the method stops.
                                MessageBox.Show(strMessage, MessageBoxType.Warning)
                                Exit Sub
                            End If

                            ' Yes, the user owns this configuration. Ask if he/she is sure.

                            strMessage = Core.Strings.MessageStdReportOkToDelete

                            ' Authentication is asked for only after the user answers Yes, and
                            ' deletion needs both.
                            If MessageBox.Show(strMessage, MessageBoxType.Question) = DialogResult.Yes AndAlso _
                               SecurityWindowServices.AuthenticateCurrentUser() Then

                                ' The user has been authenticated, delete the configuration.

                                If StdReportServices.Items.Remove(cfgReport.StdReportID) Then
                                    ' The log text names the report by BuildUniqueName. That name
                                    ' is read from cfgReport after removal, so the local object
                                    ' must still be used here.
                                    strMessage = String.Format( _
                                        Core.Strings.LogStdReportDeleted, _
                                        StdReportServices.BuildUniqueName(cfgReport))

                                    ' A log entry is written only when Remove reports success. The
                                    ' list itself is not edited here; rows leave the list in
                                    ' StdReportServices_RemovedDataTable.
                                    DortaTra.Database.Database.LogServices.Write(Logging.LogEntryType.Delete, strMessage, False)
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End Sub

        Private Sub m_frmTaskPanel_CommandNew(ByVal sender As Object, ByVal e As EventArgs) Handles m_frmTaskPanel.CommandNew
            ' The task panel's commands are forwarded to the same handlers as the controller's, so
            ' both paths behave the same way.
            m_ctlView_CommandNew(sender, e)
        End Sub

        Private Sub m_frmTaskPanel_CommandSetup(ByVal sender As Object, ByVal e As EventArgs) Handles m_frmTaskPanel.CommandSetup
            m_ctlView_CommandSetup(sender, e)
        End Sub

        Private Sub m_frmTaskPanel_CommandDelete(ByVal sender As Object, ByVal e As EventArgs) Handles m_frmTaskPanel.CommandDelete
            m_ctlView_CommandDelete(sender, e)
        End Sub

        ''' <summary>
        ''' Opens the single-report view for the first selected report, identified by its
        ''' StdReportID. Without a selected report nothing happens.
        ''' </summary>
        Private Sub m_frmTaskPanel_CommandDisplay(ByVal sender As Object, ByVal e As EventArgs) Handles m_frmTaskPanel.CommandDisplay
            Dim itemSelected As ListViewItem
            Dim cfgReport As ConfigStdReport
            Dim viewRequested As ViewLink

            If lstConfigs.SelectedItems.Count > 0 Then

                itemSelected = lstConfigs.SelectedItems(0)

                If itemSelected IsNot Nothing Then
                    cfgReport = itemSelected.Tag

                    If cfgReport IsNot Nothing Then

                        viewRequested = New ViewLink(GetType(FormViewStdReport), {cfgReport.StdReportID})

                        If viewRequested IsNot Nothing Then
                            viewRequested.Invoke()
                        End If
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Handles a report added anywhere in the application. The IndexOf check keeps the same
        ''' report from getting a second row if it is already listed.
        ''' </summary>
        Private Sub StdReportServices_AddedDataTable(ByVal sender As Object, ByVal e As EventArgsStdReport)

            If e IsNot Nothing AndAlso _
               e.StdReport IsNot Nothing AndAlso _
               ListViewItemTag.IndexOf(e.StdReport, lstConfigs) < 0 Then

                ' A private setup is listed only for its owner or a user of Admin authority or
                ' higher, as in BuildConfigList.

                Dim cfgUser As ConfigUser = DortaTra.Database.Database.UserServices.CurrentUser()

                ' This is the same visibility rule as BuildConfigList. For example, a private
                ' report owned by user 7 is skipped for user 9 below Admin, is listed for an
                ' Admin, and is skipped when nobody is logged in.
                If e.StdReport.IsPublic = False AndAlso _
                   (cfgUser Is Nothing OrElse _
                    (cfgUser.Authority.CompareTo(UserAuthorities.Admin) < 0 AndAlso _
                     cfgUser.UserID <> e.StdReport.OwnerID)) Then

                    Exit Sub
                End If

                ' Add the new configuration.

                AddConfig(e.StdReport)

                ' Sort the list.

                lstConfigs.Sort()
                ' A new row goes through the same sort and regrouping as a full rebuild, so it
                ' lands in its sorted place and group.
                m_listViewExtender.AutoGroup()

                ' Update Veiw window list.

                Dim viewLinkContainer As ViewLink
                ' Window-list entries for reports are placed under this form's own entry, the same
                ' container that BuildConfigList uses.
                viewLinkContainer = ViewLinkServices.Items.GetByViewID(ViewLinkServices.GetViewID(Me))

                Dim viewLink As ViewLink
                viewLink = New ViewLink( _
                    StdReportServices.BuildUniqueName(e.StdReport), _
                    ImageLists.Views.GetImageIndexFor(e.StdReport), _
                    ViewLinkServices.GetViewID(GetType(FormViewStdReport)), _
                    New Object() {e.StdReport.StdReportID}, _
                    viewLinkContainer)

                ViewLinkServices.Items.Add(viewLink)
            End If
        End Sub

        ''' <summary>
        ''' Updates a report that is already listed. A report that is not in the list is ignored
        ''' here.
        ''' </summary>
        Private Sub StdReportServices_ModifiedDataTable(ByVal sender As Object, ByVal e As EventArgsStdReport)

            If e IsNot Nothing AndAlso _
               e.StdReport IsNot Nothing Then

                ' Update configuration in list view.

                Dim itemFound As ListViewItem

                itemFound = ListViewItemTag.FindItem(e.StdReport, lstConfigs)

                If itemFound IsNot Nothing Then

                    ' UpdateConfig rewrites the name, access, owner and standard columns in place.
                    ' Sorting and grouping run again because any of those columns may have
                    ' changed.
                    UpdateConfig(e.StdReport, itemFound)

                    ' Sort the list.

                    lstConfigs.Sort()
                    m_listViewExtender.AutoGroup()

                    ' If selected, push changes to the Taskpanel.

                    If itemFound.Selected AndAlso _
                       m_frmTaskPanel IsNot Nothing Then

                        ' Gives the task panel the updated report so that it does not show stale
                        ' details for the selected row.
                        m_frmTaskPanel.SelectedItem = e.StdReport
                    End If

                    ' Update Window list.

                    Dim viewLink As ViewLink
                    viewLink = New ViewLink( _
                        GetType(FormViewStdReport), _
                        {e.StdReport.StdReportID})

                    ' The window-list entry is looked up by view type plus report ID, using a
                    ' probe link built only for the lookup. Nothing happens when no entry exists.
                    viewLink = ViewLinkServices.Items.GetByLink(viewLink)

                    If viewLink IsNot Nothing Then

                        ' The entry is renamed only when its name differs from the report's Name,
                        ' and it is given the BuildUniqueName form. The icon is always refreshed.
                        If Not viewLink.Name.Equals(e.StdReport.Name) Then
                            viewLink.Name = StdReportServices.BuildUniqueName(e.StdReport)
                        End If

                        viewLink.ImageIndex = ImageLists.Views.GetImageIndexFor(e.StdReport)

                        ViewLinkServices.Update(viewLink)
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Removes every row tagged with the removed report, then removes its window-list entry,
        ''' found by view type and report ID.
        ''' </summary>
        Private Sub StdReportServices_RemovedDataTable(ByVal sender As Object, ByVal e As EventArgsStdReport)

            If e IsNot Nothing AndAlso _
               e.StdReport IsNot Nothing Then

                ' Remove configuration from list view.

                ListViewItemTag.RemoveAllItems(e.StdReport, lstConfigs)

                ' Remove items from Window list.

                Dim viewLink As ViewLink

                viewLink = New ViewLink( _
                    GetType(FormViewStdReport), _
                    {e.StdReport.StdReportID})

                ViewLinkServices.Items.Remove(viewLink)
            End If
        End Sub

        ''' <summary>
        ''' Logging in or out changes which private reports are visible, so the whole list and
        ''' window list are rebuilt.
        ''' </summary>
        Private Sub UserServices_UserLoggedIn(ByVal sender As Object, ByVal e As EventArgsUser)
            BuildConfigList()
        End Sub

        Private Sub UserServices_UserLoggedOut(ByVal sender As Object, ByVal e As EventArgsUser)
            BuildConfigList()
        End Sub

#End Region

#Region " Interfaces "

        ''' <summary>
        ''' Implements IFormView.Controller.
        ''' </summary>
        ''' <value></value>
        ''' <remarks>Returns the controller object.</remarks>
        Public ReadOnly Property Controller() As ViewController Implements IFormView.Controller
            Get
                Return m_ctlView
            End Get
        End Property

        ''' <summary>
        ''' Implements IFormView.Form.
        ''' </summary>
        ''' <value></value>
        ''' <remarks>Returns the form object.</remarks>
        Public ReadOnly Property Form() As Form Implements IFormView.Form
            Get
                Return Me
            End Get
        End Property

        ''' <summary>
        ''' Implements IFormView.TaskPanel.
        ''' </summary>
        ''' <value></value>
        ''' <remarks>Returns the form's Task Panel.</remarks>
        Public ReadOnly Property TaskPanel() As IFormPanel Implements IFormView.TaskPanel
            Get
                Return m_frmTaskPanel
            End Get
        End Property

#End Region

#Region " Private "

        ''' <summary>
        ''' Build list of configurations.
        ''' </summary>
        Private Sub BuildConfigList()

            ' Rebuilds everything: first all window-list entries for single-report views are
            ' removed, then the list is cleared, and then each visible report gets a new
            ' window-list entry and a new row.
            Dim viewLinkContainer As ViewLink
            Dim viewLink As ViewLink
            Dim cfgReport As ConfigStdReport
            Dim cfgUser As ConfigUser = DortaTra.Database.Database.UserServices.CurrentUser()
            ' This is the view ID shared by every single-report view, so RemoveAll below drops the
            ' entries for all reports, including any this user can no longer see.
            Dim strViewID As String = Viewing.ViewLinkServices.GetViewID(GetType(FormViewStdReport))

            ' Update current window entries.

            viewLinkContainer = ViewLinkServices.Items.GetByViewID(ViewLinkServices.GetViewID(Me))

            ' Remove existing View entries.

            Viewing.ViewLinkServices.Items.RemoveAll(strViewID)

            ' Update list.

            lstConfigs.Items.Clear()

            ' The visibility check below runs for each report. Public reports are always listed.
            ' Private ones are listed only for their owner or for a user of Admin authority or
            ' higher.
            lstConfigs.BeginUpdate()

            For Each cfgReport In StdReportServices.Items

                If cfgReport IsNot Nothing Then

                    If cfgReport.IsPublic = False Then

                        ' Does user have permission to view this configuration?

                        If cfgUser Is Nothing OrElse _
                           (cfgUser.Authority.CompareTo(UserAuthorities.Admin) < 0 AndAlso _
                            cfgUser.UserID <> cfgReport.OwnerID) Then

                            ' No, the user does not have permission.

                            Continue For
                        End If
                    End If

                    ' The entry's parameter is the report ID, which is the same key that the
                    ' Modified and Removed handlers use to find it again.
                    viewLink = New ViewLink( _
                    StdReportServices.BuildUniqueName(cfgReport), _
                    ImageLists.Views.GetImageIndexFor(cfgReport), _
                    ViewLinkServices.GetViewID(GetType(FormViewStdReport)), _
                    New Object() {cfgReport.StdReportID}, _
                    viewLinkContainer)

                    Viewing.ViewLinkServices.Items.Add(viewLink)

                    AddConfig(cfgReport)
                End If
            Next

            ' Sorting and grouping run once after all rows are added, not once per row, while
            ' updates are still suspended.
            lstConfigs.Sort()
            m_listViewExtender.AutoGroup()

            lstConfigs.EndUpdate()

            ' Select the first item.

            If lstConfigs.Items.Count > 0 Then
                ' Selecting the first row raises SelectedIndexChanged, which updates the task
                ' panel and the Setup and Delete commands.
                lstConfigs.Items(0).Focused = True
                lstConfigs.Items(0).Selected = True
            Else
                ' An empty list selects nothing, so the handler is called directly. This clears
                ' the task panel and disables Setup and Delete.
                lstConfigs_SelectedIndexChanged(Me, EventArgs.Empty)
            End If
        End Sub

        ''' <summary>
        ''' Creates one row for a report. The row has four cells, and UpdateConfig fills them.
        ''' </summary>
        Private Sub AddConfig(ByVal cfgReport As ConfigStdReport)
            If cfgReport IsNot Nothing Then

                Dim item As New ListViewItem()

                If item IsNot Nothing Then

                    ' The Tag is how every other method maps a row back to its report, including
                    ' ListViewItemTag lookups.
                    item.Tag = cfgReport

                    ' SubItem[0] - Name of the configuration. Set by UpdateConfig().
                    ' SubItem[1] - Access. Set by UpdateConfig().
                    ' SubItem[2] - Owner. Set by UpdateConfig().
                    ' SubItem[3] - Standard type. Set by UpdateConfig().
                    item.SubItems.Add(String.Empty)
                    ' A new ListViewItem already has one sub-item for its Text. These three add
                    ' indexes 1 to 3, which UpdateConfig writes and which the sort rules and
                    ' grouping columns refer to.
                    item.SubItems.Add(String.Empty)
                    item.SubItems.Add(String.Empty)

                    ' Update item with information from the configuration.

                    UpdateConfig(cfgReport, item)

                    ' Add item to ListView.

                    lstConfigs.Items.Add(item)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Writes the report's current values into an existing row. It is used both for new rows
        ''' and for updates. If either argument is Nothing, the row is left unchanged.
        ''' </summary>
        Private Sub UpdateConfig(ByVal cfgReport As ConfigStdReport, _
                              ByVal item As ListViewItem)

            If cfgReport IsNot Nothing AndAlso _
               item IsNot Nothing Then

                ' Item 0 contains the configuration name.

                Dim strName As String
                strName = cfgReport.Name

                ' The icon comes from the same GetImageIndexFor used for the window list, so both
                ' stay consistent.
                item.ImageIndex = ImageLists.Views.GetImageIndexFor(cfgReport)
                item.Text = strName

                Dim subItem As ListViewItem.ListViewSubItem

                ' Item 1 contains the access rights granted to this report configuration.

                subItem = item.SubItems(1)

                If subItem IsNot Nothing Then
                    Dim strAccess As String

                    ' The access column shows only public or private text, based on IsPublic.
                    If cfgReport.IsPublic Then
                        strAccess = Core.Strings.AccessPublic
                    Else
                        strAccess = Core.Strings.AccessPrivate
                    End If

                    subItem.Text = strAccess
                End If

                ' Item 2 is the Owner.

                Dim cfgUser As ConfigUser
                Dim strOwner As String

                ' The owner's full name is looked up by OwnerID. If no user with that ID is found,
                ' the unknown-user text is shown instead.
                cfgUser = DortaTra.Database.Database.UserServices.Items.Item(cfgReport.OwnerID)

                If cfgUser Is Nothing Then
                    strOwner = Core.Strings.UserNameUnknown
                Else
                    strOwner = cfgUser.NameFull
                End If

                subItem = item.SubItems(2)

                If subItem IsNot Nothing Then
                    subItem.Text = strOwner
                End If

                ' Item 3 contains the Standard type.

                subItem = item.SubItems(3)

                If subItem IsNot Nothing Then
                    ' The standard name comes from the rules registered for the report's
                    ' StandardType.
                    Dim rules As StdRules = StdServices.StandardRules(cfgReport.StandardType)

                    ' When no rules are found, the cell keeps its previous text: empty for a new
                    ' row, or the old name on an update.
                    If rules IsNot Nothing Then
                        subItem.Text = rules.StandardName
                    End If
                End If
            End If
        End Sub

#End Region



    End Class
End Namespace
