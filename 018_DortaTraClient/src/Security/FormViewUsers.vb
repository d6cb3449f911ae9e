' Shows every user from the database's user services as a row in a list view and keeps the rows in
' step with the added, modified, removed and logged-in user events. The New, Setup and Delete
' commands arrive from the view controller, the task panel, the context menu and item activation,
' and all of them land in the same m_ctlView_Command handlers. Load fills the list, installs
' sorting and the view-mode combo, then subscribes to the database events; Disposed unsubscribes
' and releases the bold font. Selection changes push the selected user into the task panel and
' raise UpdateCommand, so Setup and Delete follow whether a user is selected. m_fontBold is shared
' between CreateBoldListViewFont and HighlightLoggedInUser, and it must exist before any
' highlighting happens.
Imports Security
Namespace Security
Public Class FormViewUsers
    Inherits Form
    Implements DortaTra.Client.Viewing.IFormView

#Region "Public Events"

    ''' <summary>
    ''' Reports that this object's internal state related to a SecurityOperation has changed. This
    ''' event provides a way for the task panel to update its state when ths state of the form changes
    ''' internally. (Events provide a way for individual objects to communicate with each other in
    ''' this way rather than using a "god object".) (This event may have been generated in response to an
    ''' externally initiated evaluation of state in the UpdateCommand handler.)
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e">The type of command for which its status is being reported and its enabled state is passed in a read-only property.</param>
    ''' <remarks>This event can be externally triggered by the GainFocus event.</remarks>
    Public Event UpdateCommand As EventHandler(Of Viewing.EventArgsViewCommand) Implements Client.Viewing.IFormView.UpdateCommand

#End Region

#Region "Components"

#Region "Controller"
    ''' <summary>
    ''' The view controller
    ''' </summary>
    ''' <remarks>This control handles View level business logic</remarks>
    Private WithEvents m_ctlView As New Viewing.ViewController(Me)
#End Region

#Region "Task Panel"
    ''' <summary>
    ''' The panel is created together with the form. Selection changes push user details into it,
    ''' and its New, Setup and Delete events are forwarded to the controller handlers below.
    ''' </summary>
    Private WithEvents m_frmTaskPanel As New FormPanelUsers
#End Region

#End Region

    ''' <summary>
    ''' Bold copy of the list view's font, owned by this form. The logged-in user's row holds this
    ''' exact instance, and HighlightLoggedInUser and CreateBoldListViewFont find that row by
    ''' reference comparison against it.
    ''' </summary>
    Private m_fontBold As Font = Nothing

#Region "Form events - main"
    Private Sub FormViewUsers_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The font has to exist before HighlightLoggedInUser runs, because that method does
        ' nothing while m_fontBold is Nothing.
        CreateBoldListViewFont()

        ' BeginUpdate and EndUpdate stop the list from redrawing while every user row is added.
        lstUsers.BeginUpdate()
        lstUsers.Items.Clear()

        'Specify the imagelists to use when displaying any headers
        lstUsers.LargeImageList = DortaTra.WinForms.ImageLists.Users.ImageList_32x32
        ' The same 32x32 list serves both views, so icons in details mode are drawn at the large
        ' size too.
        lstUsers.SmallImageList = DortaTra.WinForms.ImageLists.Users.ImageList_32x32

        'clear items and add in current items
        For Each cfg As Global.Security.ConfigUser In DortaTra.Database.Database.UserServices.Items
            ' Each user becomes one row. AddConfig skips Nothing entries.
            AddConfig(cfg)
        Next
        ' Runs before sorting. The bold font sits on the item itself, so later reordering keeps
        ' the highlight.
        Me.HighlightLoggedInUser()
        lstUsers.EndUpdate()

        ' Selects the first row as loaded. The Sort below reorders rows, so the selected user may
        ' not end up at the top.
        If lstUsers.Items.Count > 0 Then
            lstUsers.Items(0).Focused = True
            lstUsers.Items(0).Selected = True
        End If

        'sorting
        Dim sorter As New Bribelio.WinForms.ListViewItemSorter(m_listViewExtender)
        ' Sorting on column 1, 2 or 3 (login, authority, description, as filled in AddConfig)
        ' breaks ties on column 0, the full name. For example, two users whose authority is both
        ' Admin, sorted by column 2, are ordered by their full names.
        Dim rule1 As New Bribelio.WinForms.ListViewSortColumnRules(1)
        Dim rule2 As New Bribelio.WinForms.ListViewSortColumnRules(2)
        Dim rule3 As New Bribelio.WinForms.ListViewSortColumnRules(3)
        rule1.SubSortColumnIndexes.Add(0)
        rule2.SubSortColumnIndexes.Add(0)
        rule3.SubSortColumnIndexes.Add(0)
        sorter.SortColumnRules.Add(rule1)
        sorter.SortColumnRules.Add(rule2)
        sorter.SortColumnRules.Add(rule3)
        lstUsers.ListViewItemSorter = sorter

        ' Applies the sorter once now, using whatever sort settings it currently holds.
        lstUsers.Sort()

        'setup combo box
        cmbView.BeginUpdate()
        cmbView.Items.Clear()

        Dim sTemp As String = DortaTra.Core.Strings.ListViewModeDetails
        ' Each combo entry carries a View value in its Data, and cmbView_SelectedIndexChanged
        ' applies that value to the list.
        cmbView.Items.Add(New WinForms.ComboBoxItem(sTemp, View.Details))
        sTemp = DortaTra.Core.Strings.ListViewModeIcons
        cmbView.Items.Add(New WinForms.ComboBoxItem(sTemp, View.LargeIcon))


        'select 
        cmbView.SelectedIndex = WinForms.ComboBoxItem.FindItem(Me.lstUsers.View, Me.cmbView)

        cmbView.EndUpdate()

        'register with database
        AddHandler DortaTra.Database.Database.UserServices.AddedUser, AddressOf Me.UserServices_AddedUser
        ' These subscriptions let the database services call back into this form. The
        ' RemoveHandler calls in FormViewUsers_Disposed must match them one for one, or events
        ' keep reaching the form after disposal.
        AddHandler DortaTra.Database.Database.UserServices.ModifiedUser, AddressOf Me.UserServices_ModifiedUser
        AddHandler DortaTra.Database.Database.UserServices.RemovedUser, AddressOf Me.UserServices_RemovedUser
        AddHandler DortaTra.Database.Database.UserServices.UserLoggedIn, AddressOf UserServices_UserLoggedIn
    End Sub

    ''' <summary>
    ''' Removes each handler added in Load, then disposes the bold font and clears the field so
    ''' HighlightLoggedInUser treats it as absent.
    ''' </summary>
    Private Sub FormViewUsers_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        'unregister with database
        RemoveHandler DortaTra.Database.Database.UserServices.AddedUser, AddressOf Me.UserServices_AddedUser
        RemoveHandler DortaTra.Database.Database.UserServices.ModifiedUser, AddressOf Me.UserServices_ModifiedUser
        RemoveHandler DortaTra.Database.Database.UserServices.RemovedUser, AddressOf Me.UserServices_RemovedUser
        RemoveHandler DortaTra.Database.Database.UserServices.UserLoggedIn, AddressOf UserServices_UserLoggedIn

        If Not m_fontBold Is Nothing Then
            m_fontBold.Dispose()
            m_fontBold = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the bold font from the list's font, which follows the form's font unless it is set
    ''' on the list itself. It then reapplies the highlight to the logged-in user's row.
    ''' </summary>
    Private Sub FormViewUsers_FontChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.FontChanged
        CreateBoldListViewFont()
        Me.HighlightLoggedInUser()
    End Sub

#End Region

#Region "Form events - list view"
    ''' <summary>
    ''' Switches the list to the View stored in the chosen entry. A Nothing selection leaves the
    ''' view as it is.
    ''' </summary>
    Private Sub cmbView_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbView.SelectedIndexChanged
        If Not cmbView.SelectedItem Is Nothing Then
            Dim item As WinForms.ComboBoxItem = cmbView.SelectedItem
            lstUsers.View = item.Data
        End If
    End Sub

    ''' <summary>
    ''' Only the first selected row counts. With no selection cfg stays Nothing, the task panel
    ''' receives Nothing, and Setup and Delete are reported as disabled.
    ''' </summary>
    Private Sub lstUsers_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstUsers.SelectedIndexChanged
        Dim cfg As Global.Security.ConfigUser = Nothing
        If lstUsers.SelectedItems.Count > 0 Then
            Dim lvitem As ListViewItem = lstUsers.SelectedItems(0)
            If Not lvitem Is Nothing Then
                cfg = lvitem.Tag
            End If
        End If

        If Not m_frmTaskPanel Is Nothing Then
            m_frmTaskPanel.UpdateDetails(cfg)
        End If

        'see if cmdSetup should be enabled 
        Dim args As Viewing.EventArgsViewCommand = New Client.Viewing.EventArgsViewCommand(Viewing.ViewCommandType.Setup, Not cfg Is Nothing)
        RaiseEvent UpdateCommand(Me, args)

        'see if cmdDelete should be enabled
        args = New Client.Viewing.EventArgsViewCommand(Viewing.ViewCommandType.Delete, Not cfg Is Nothing)
        RaiseEvent UpdateCommand(Me, args)
    End Sub

    ''' <summary>
    ''' Activating a row, by double-click or Enter, runs Setup on the selection.
    ''' </summary>
    Private Sub lstUsers_ItemActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstUsers.ItemActivate
        Me.m_ctlView_CommandSetup(sender, e)
    End Sub

    ''' <summary>
    ''' Finds the row under the current mouse position and selects it. It then hides commands that
    ''' the command handlers would refuse anyway. The Add item is never hidden here. For example, an
    ''' Admin right-clicking the God account sees neither Setup nor Delete.
    ''' </summary>
    Private Sub m_contextMenu_Opening(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles m_contextMenu.Opening
        If Not e Is Nothing Then
            Dim pointParent As Point = lstUsers.PointToClient(Windows.Forms.Control.MousePosition)
            Dim item As ListViewItem = lstUsers.GetItemAt(pointParent.X, pointParent.Y)
            Dim cfg As Global.Security.ConfigUser = Nothing
            If Not item Is Nothing Then
                cfg = item.Tag
            End If

            '----- select the item if right clicking on it
            If Not item Is Nothing Then
                item.Selected = True
            End If

            '----- gone through all logic, so now see if we are left with any active commands
            If cfg Is Nothing Then
                m_menuItemSetup.Visible = False
                m_menuItemSeparator.Visible = False
                m_menuItemDelete.Visible = False
                Return
            End If

            '       code setup
            Dim bEnable As Boolean = True
            ' The God account can be set up only when the current user's authority equals it,
            ' which is the same rule m_ctlView_CommandSetup enforces with a message.
            If cfg.Authority.Equals(UserAuthorities.God) Then
                If Not DortaTra.Database.Database.UserServices.CurrentUser.Authority.Equals(cfg.Authority) Then
                    bEnable = False
                End If
            End If
            m_menuItemSetup.Visible = bEnable

            '----- code seperator   and delete
            bEnable = True
            ' Delete is hidden for the God account and for the logged-in user, matching the two
            ' refusals in m_ctlView_CommandDelete.
            If cfg.Authority.Equals(UserAuthorities.God) Then
                bEnable = False
            ElseIf cfg.Equals(DortaTra.Database.Database.UserServices.CurrentUser) Then
                bEnable = False
            End If
            m_menuItemSeparator.Visible = bEnable
            m_menuItemDelete.Visible = bEnable
        End If
    End Sub

    ''' <summary>
    ''' The menu items call the handlers directly with a Nothing sender. The handlers never read
    ''' their arguments; they work from the current selection.
    ''' </summary>
    Private Sub m_menuItemAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_menuItemAdd.Click
        m_ctlView_CommandNew(Nothing, EventArgs.Empty)
    End Sub
    Private Sub m_menuItemSetup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_menuItemSetup.Click
        m_ctlView_CommandSetup(Nothing, EventArgs.Empty)
    End Sub
    Private Sub m_menuItemDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_menuItemDelete.Click
        m_ctlView_CommandDelete(Nothing, EventArgs.Empty)
    End Sub


#End Region

#Region "Form events - controller"
    ''' <summary>
    ''' First reports New, Setup and Delete as enabled and SaveAs, Print and PrintPreview as
    ''' disabled. The selection handler call then corrects Setup and Delete to match the actual
    ''' selection.
    ''' </summary>
    Private Sub m_ctlView_ShowedView(ByVal sender As Object, ByVal e As Viewing.EventArgsViewLink) Handles m_ctlView.ShowedView
        RaiseEvent UpdateCommand(Me, New Viewing.EventArgsViewCommand(Viewing.ViewCommandType.New, True))
        RaiseEvent UpdateCommand(Me, New Viewing.EventArgsViewCommand(Viewing.ViewCommandType.Setup, True))
        RaiseEvent UpdateCommand(Me, New Viewing.EventArgsViewCommand(Viewing.ViewCommandType.Delete, True))

        RaiseEvent UpdateCommand(Me, New Client.Viewing.EventArgsViewCommand(Viewing.ViewCommandType.SaveAs, False))
        RaiseEvent UpdateCommand(Me, New Client.Viewing.EventArgsViewCommand(Viewing.ViewCommandType.Print, False))
        RaiseEvent UpdateCommand(Me, New Client.Viewing.EventArgsViewCommand(Viewing.ViewCommandType.PrintPreview, False))

        'now do any initial logic
        Me.lstUsers_SelectedIndexChanged(Nothing, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Blocks the view for users who fail the Admin authority check. When e is Nothing, nothing is
    ''' changed.
    ''' </summary>
    Private Sub m_ctlView_QueryCanShowView(ByVal sender As Object, ByVal e As Viewing.EventArgsViewLinkCanShow) Handles m_ctlView.QueryCanShowView
        If Not SecurityWindowServices.ValidateCurrentUserAuthority(UserAuthorities.Admin) Then
            If Not e Is Nothing Then
                e.CanShow = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' After the dialog, the new user's row is looked up by its tag. The row comes from
    ''' UserServices_AddedUser, so if that row is not found nothing gets selected. Clearing the old
    ''' selection first leaves the new user as the only selected row.
    ''' </summary>
    Private Sub m_ctlView_CommandNew(ByVal sender As Object, ByVal e As EventArgs) Handles m_ctlView.CommandNew
        'show the dialog
        Dim cfg As ConfigUser = SecurityWindowServices.CreateUser()

        'search the listview for the created item
        If Not cfg Is Nothing Then
            Dim lvitem As ListViewItem = WinForms.ListViewItemTag.FindItem(cfg, lstUsers)
            If Not lvitem Is Nothing Then
                lstUsers.SelectedItems.Clear()
                lvitem.Focused = True
                lvitem.Selected = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Works on the first selected row. When no one is logged in, CurrentUser is Nothing, the God
    ''' check is skipped and setup goes ahead. Setup receives the UserID rather than the object.
    ''' </summary>
    Private Sub m_ctlView_CommandSetup(ByVal sender As Object, ByVal e As EventArgs) Handles m_ctlView.CommandSetup
        If lstUsers.SelectedItems.Count > 0 Then
            Dim lvitem As ListViewItem = lstUsers.SelectedItems(0)
            If Not lvitem Is Nothing Then
                Dim cfg As ConfigUser = lvitem.Tag
                If Not cfg Is Nothing Then
                    'don't allow modifying superadmin unless logged in as superadmin
                    Dim cfgLoggedIn As ConfigUser = DortaTra.Database.Database.UserServices.CurrentUser
                    If Not cfgLoggedIn Is Nothing Then
                        If cfg.Authority.Equals(UserAuthorities.God) Then
                            If Not cfgLoggedIn.Authority.Equals(UserAuthorities.God) Then
                                'tell user that this account can't be modified
                                WinForms.MessageBox.Show(DortaTra.Core.Strings.ErrorUserCantModifySuperAdmin, WinForms.MessageBoxType.Error)
                                Return
                            End If
                        End If
                    End If

                    SecurityWindowServices.SetupUser(cfg.UserID)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The checks run in this order: the logged-in user is refused, then the God account, then a
    ''' Yes/No prompt that defaults to No, then re-authentication of the current user, and finally
    ''' removal by UserID. The row itself disappears through UserServices_RemovedUser, not here. The
    ''' log entry is written only when Remove returns True.
    ''' </summary>
    Private Sub m_ctlView_CommandDelete(ByVal sender As Object, ByVal e As EventArgs) Handles m_ctlView.CommandDelete
        If lstUsers.SelectedItems.Count > 0 Then
            Dim lvitem As ListViewItem = lstUsers.SelectedItems(0)
            If Not lvitem Is Nothing Then
                Dim cfg As ConfigUser = lvitem.Tag
                If Not cfg Is Nothing Then
                    Dim cfgLoggedIn As ConfigUser = DortaTra.Database.Database.UserServices.CurrentUser

                    'make sure we are not deleting current user
                    Dim sMessage As String
                    If cfg.Equals(cfgLoggedIn) Then
                        sMessage = DortaTra.Core.Strings.ErrorUserCantDeleteLoggedInUser
                        WinForms.MessageBox.Show(sMessage, WinForms.MessageBoxType.Error)
                        Return
                    End If

                    'don't allow deleting superadmin
                    If cfg.Authority.Equals(UserAuthorities.God) Then
                        sMessage = DortaTra.Core.Strings.ErrorUserCantDeleteSuperAdmin
                        WinForms.MessageBox.Show(sMessage, WinForms.MessageBoxType.Error)
                        Return
                    End If

                    sMessage = DortaTra.Core.Strings.MessageUserOkToDelete
                    Dim dr As DialogResult = WinForms.MessageBox.Show(sMessage, WinForms.MessageBoxType.YesNo_DefaultNo)
                    If dr = DialogResult.Yes Then
                        If SecurityWindowServices.AuthenticateCurrentUser() Then
                            'delete the data
                            If DortaTra.Database.Database.UserServices.Items.Remove(cfg.UserID) Then
                                'log the event
                                sMessage = String.Format(DortaTra.Core.Strings.LogUserDeleted, cfg.NameFull)
                                DortaTra.Database.Database.LogServices.Write(Logging.LogEntryType.Delete, sMessage, False)
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Sub


#End Region

#Region "Form events - task panel"
    ''' <summary>
    ''' The task panel's commands reuse the controller handlers, so every command source obeys the
    ''' same checks.
    ''' </summary>
    Private Sub m_frmTaskPanel_CommandNew(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_frmTaskPanel.CommandNew
        Me.m_ctlView_CommandNew(sender, e)
    End Sub

    Private Sub m_frmTaskPanel_CommandSetup(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_frmTaskPanel.CommandSetup
        Me.m_ctlView_CommandSetup(sender, e)
    End Sub

    Private Sub m_frmTaskPanel_CommandDelete(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_frmTaskPanel.CommandDelete
        Me.m_ctlView_CommandDelete(sender, e)
    End Sub

#End Region

#Region "Events from database"

    ''' <summary>
    ''' The IndexOf check means a user already listed is not added as a second row.
    ''' </summary>
    Private Sub UserServices_AddedUser(ByVal sender As Object, ByVal e As Global.Security.EventArgsUser)
        If Not e Is Nothing Then
            If Not e.User Is Nothing Then
                Dim index As Integer = WinForms.ListViewItemTag.IndexOf(e.User, lstUsers)
                If index < 0 Then
                    AddConfig(e.User)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Updates the matching row in place. Sub-item indexes 0 to 4 must match the order AddConfig
    ''' builds: full name, login, authority, description, notification label. The list is not
    ''' re-sorted, so an edited row keeps its position.
    ''' </summary>
    Private Sub UserServices_ModifiedUser(ByVal sender As Object, ByVal e As Global.Security.EventArgsUser)
        If Not e Is Nothing Then
            Dim cfg As ConfigUser = e.User
            If Not cfg Is Nothing Then
                Dim lvitem As ListViewItem = WinForms.ListViewItemTag.FindItem(cfg, Me.lstUsers)
                If Not lvitem Is Nothing Then
                    lvitem.ImageIndex = DortaTra.WinForms.ImageLists.Users.GetImageIndexFrom(cfg)

                    ' Sub-item 0 is the item's own Text, the full name.
                    Dim lvsi As ListViewItem.ListViewSubItem = lvitem.SubItems(0)
                    If Not lvsi Is Nothing Then lvsi.Text = cfg.NameFull

                    lvsi = lvitem.SubItems(1)
                    If Not lvsi Is Nothing Then lvsi.Text = cfg.NameLogin

                    lvsi = lvitem.SubItems(2)
                    If Not lvsi Is Nothing Then lvsi.Text = cfg.Authority.ToString

                    lvsi = lvitem.SubItems(3)
                    If Not lvsi Is Nothing Then lvsi.Text = cfg.Description

                    '"Notifications"
                    lvsi = lvitem.SubItems(4)
                    If Not lvsi Is Nothing Then lvsi.Text = cfg.GetNotificationLabel()

                    'update the task panel
                    If lvitem.Selected Then
                        If Not m_frmTaskPanel Is Nothing Then
                            m_frmTaskPanel.UpdateDetails(cfg)
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' RemoveAllItems clears every row tagged with this user, so any duplicate rows go as well.
    ''' </summary>
    Private Sub UserServices_RemovedUser(ByVal sender As Object, ByVal e As Global.Security.EventArgsUser)
        If Not e Is Nothing Then
            If Not e.User Is Nothing Then
                WinForms.ListViewItemTag.RemoveAllItems(e.User, lstUsers)
            End If
        End If
    End Sub

    ''' <summary>
    ''' A different login means a different row should be bold.
    ''' </summary>
    Private Sub UserServices_UserLoggedIn(ByVal sender As Object, ByVal e As Global.Security.EventArgsUser)
        HighlightLoggedInUser()
    End Sub
#End Region

#Region "Form interface"
    ''' <summary>
    ''' Lets the hosting code reach the controller that raises the Command events handled above.
    ''' </summary>
    Public ReadOnly Property Controller() As DortaTra.Client.Viewing.ViewController Implements DortaTra.Client.Viewing.IFormView.Controller
        Get
            Return Me.m_ctlView
        End Get
    End Property

    Public ReadOnly Property Form() As System.Windows.Forms.Form Implements DortaTra.Client.Viewing.IFormView.Form
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' Returns the same panel instance whose events this form handles.
    ''' </summary>
    Public ReadOnly Property TaskPanel() As DortaTra.Client.Viewing.IFormPanel Implements DortaTra.Client.Viewing.IFormView.TaskPanel
        Get
            Return m_frmTaskPanel
        End Get
    End Property
#End Region

#Region "Helpers"

    ''' <summary>
    ''' The Text becomes sub-item 0 and the four Add calls create sub-items 1 to 4.
    ''' UserServices_ModifiedUser and the sort rules depend on these positions, and the Tag is what
    ''' the ListViewItemTag lookups match on.
    ''' </summary>
    Private Sub AddConfig(ByVal cfg As ConfigUser)
        If Not cfg Is Nothing Then
            Dim lvitem As New ListViewItem
            If Not lvitem Is Nothing Then
                lvitem.Tag = cfg
                lvitem.ImageIndex = DortaTra.WinForms.ImageLists.Users.GetImageIndexFrom(cfg)
                lvitem.Text = cfg.NameFull

                lvitem.SubItems.Add(cfg.NameLogin)
                lvitem.SubItems.Add(cfg.Authority.ToString)
                lvitem.SubItems.Add(cfg.Description)
                lvitem.SubItems.Add(cfg.GetNotificationLabel())

                lstUsers.Items.Add(lvitem)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Gives the current user's row the bold font. Any other row still holding that exact bold
    ''' instance goes back to the list's font, and rows with some other font are left alone. Does
    ''' nothing until CreateBoldListViewFont has run.
    ''' </summary>
    Private Sub HighlightLoggedInUser()
        If Not m_fontBold Is Nothing Then
            Dim cfgLoggedIn As ConfigUser = DortaTra.Database.Database.UserServices.CurrentUser
            For Each lvitem As ListViewItem In Me.lstUsers.Items
                If Not lvitem Is Nothing AndAlso Not lvitem.Tag Is Nothing Then
                    If DirectCast(lvitem.Tag, Global.Security.ConfigUser).Equals(cfgLoggedIn) Then
                        lvitem.Font = m_fontBold
                    ElseIf lvitem.Font Is m_fontBold Then
                        lvitem.Font = Me.lstUsers.Font
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Creates the new font before disposing the old one, so rows still holding the old instance
    ''' can be recognized by reference and moved to the new one. For example, if the list font
    ''' changes from 9pt to 12pt, the row carrying the old bold 9pt font switches to the new bold
    ''' 12pt font, and then the 9pt font is disposed. On the first call there is no old font, so
    ''' nothing is swapped.
    ''' </summary>
    Private Sub CreateBoldListViewFont()
        Dim fontOld As Font = m_fontBold
        m_fontBold = New Font(Me.lstUsers.Font, FontStyle.Bold)
        If Not fontOld Is Nothing Then
            For Each lvitem As ListViewItem In Me.lstUsers.Items
                If Not lvitem Is Nothing AndAlso lvitem.Font Is fontOld Then
                    lvitem.Font = m_fontBold
                End If
            Next
            fontOld.Dispose()
        End If
    End Sub

#End Region

End Class
End Namespace
