Imports Security
Imports DortaTra.Core
Imports DortaTra.DataStructures
Imports DortaTra.DataStructures.Alarming
Imports DortaTra.Database
Imports DortaTra.Database.Alarming
Imports DortaTra.Client.Security
Imports DortaTra.Client.Viewing
Imports DortaTra.WinForms
Imports Bribelio.WinForms

Namespace Alarming
''' <summary>
''' Class FormViewAlarmTriggers.
''' </summary>
Public Class FormViewAlarmTriggers
    Implements IFormView

    ''' <summary>
    ''' This is raised to enable or disable the host's commands, one ViewCommandType per event.
    ''' </summary>
    Public Event UpdateCommand As EventHandler(Of EventArgsViewCommand) Implements IFormView.UpdateCommand

    '*************************************************************************
    ' Class Members
    '*************************************************************************

    '*************************************************************************
    ' Private Fields
    '*************************************************************************

    ''' <summary>
    ''' The controller.
    ''' </summary>
    Private WithEvents m_ctlView As New ViewController(Me)

    ''' <summary>
    ''' The task panel.
    ''' </summary>
    Private WithEvents m_frmTaskPanel As New FormPanelAlarmTriggers()

    ''' <summary>
    ''' The 16x16 icons.
    ''' </summary>
    Private m_ilstIcons16x16 As New ImageList

    ''' <summary>
    ''' The 32x32 icons.
    ''' </summary>
    Private m_ilstIcons32x32 As New ImageList

    '*************************************************************************
    ' Public Methods
    '*************************************************************************

    ''' <summary>
    ''' Default constructor.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    '*************************************************************************
    ' Private Methods
    '*************************************************************************

    ''' <summary>
    ''' Handles the Load event of the FormViewAlarmTriggers control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the event data.</param>
    Private Sub FormViewAlarmTriggers_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' Initialize the list view controls
        m_ilstIcons16x16.ColorDepth = ColorDepth.Depth32Bit
        m_ilstIcons32x32.ColorDepth = ColorDepth.Depth32Bit
        m_ilstIcons16x16.ImageSize = New Size(16, 16)
        m_ilstIcons32x32.ImageSize = New Size(32, 32)

        ' Populate image lists.
        m_ilstIcons16x16.Images.Add(Images.ViewAlarmTriggers_16x16)
        ' The order of these Add calls fixes the image indexes used in UpdateConfig: 0 and 1 for
        ' data-limit triggers, 2 and 3 for other trigger types. Both lists share one ImageIndex
        ' per item, so they must always be added to in the same order.
        m_ilstIcons32x32.Images.Add(Images.ViewAlarmTriggers_32x32)

        m_ilstIcons16x16.Images.Add(Images.AlarmTriggerDisabled_16x16)
        m_ilstIcons32x32.Images.Add(Images.AlarmTriggerDisabled_32x32)

        m_ilstIcons16x16.Images.Add(Images.AlarmGroupAlarm_16x16)
        m_ilstIcons32x32.Images.Add(Images.AlarmGroupAlarm_32x32)

        m_ilstIcons16x16.Images.Add(Images.AlarmGroupDisabled_16x16)
        m_ilstIcons32x32.Images.Add(Images.AlarmGroupDisabled_32x32)

        ' Set images.
        lstConfigs.SmallImageList = m_ilstIcons16x16
        lstConfigs.LargeImageList = m_ilstIcons32x32

        ' Initialize the list view sort comparer
        Dim sorter As New ListViewItemSorter(Me.m_listViewExtender)
        Dim sortColumn As ListViewSortColumnRules

        ' Column 1, the data type, is given no comparer of its own, unlike the columns after it.
        sortColumn = New ListViewSortColumnRules(1)
        sortColumn.SubSortColumnIndexes.Add(0)
        sorter.SortColumnRules.Add(sortColumn)

        sortColumn = New ListViewSortColumnRules(2)
        sortColumn.SubSortColumnIndexes.Add(0)
        sortColumn.Comparer = New ListViewSubItemTagComparer
        sorter.SortColumnRules.Add(sortColumn)

        ' Columns 3 to 6 hold the limits. Their comparer reads the sub-item Tag rather than the
        ' formatted text. Each rule adds column 0, the name, as its sub-sort column. Columns 7 to
        ' 9 get no rule here.
        sortColumn = New ListViewSortColumnRules(3)
        sortColumn.SubSortColumnIndexes.Add(0)
        sortColumn.Comparer = New ListViewSubItemTagComparer
        sorter.SortColumnRules.Add(sortColumn)

        sortColumn = New ListViewSortColumnRules(4)
        sortColumn.SubSortColumnIndexes.Add(0)
        sortColumn.Comparer = New ListViewSubItemTagComparer
        sorter.SortColumnRules.Add(sortColumn)

        sortColumn = New ListViewSortColumnRules(5)
        sortColumn.SubSortColumnIndexes.Add(0)
        sortColumn.Comparer = New ListViewSubItemTagComparer
        sorter.SortColumnRules.Add(sortColumn)

        sortColumn = New ListViewSortColumnRules(6)
        sortColumn.SubSortColumnIndexes.Add(0)
        sortColumn.Comparer = New ListViewSubItemTagComparer
        sorter.SortColumnRules.Add(sortColumn)

        Me.lstConfigs.ListViewItemSorter = sorter

        ' Loop thru each trigger type and add a group.
        For Each triggerType As AlarmTriggerType In DortaTra.DataStructures.Alarming.AlarmTriggerTypes.Collection
            ' Groups are keyed by TypeString and must exist before BuildListView runs, because
            ' AddConfig looks an item's group up by the same key. A trigger whose type is not in
            ' this collection finds no group and stays ungrouped.
            lstConfigs.Groups.Add(triggerType.TypeString, triggerType.PluralName)
        Next

        ' Build the ListView
        Call BuildListView()

        ' Populate view mode combo box.
        Call cmbViewMode.BeginUpdate()
        Call cmbViewMode.Items.Clear()

        Dim txt As String

        txt = DortaTra.Core.Strings.ListViewModeDetails
        cmbViewMode.Items.Add(New ComboBoxItem(txt, View.Details))

        txt = DortaTra.Core.Strings.ListViewModeIcons
        cmbViewMode.Items.Add(New ComboBoxItem(txt, View.LargeIcon))

        ' Setting SelectedIndex raises cmbViewMode_SelectedIndexChanged, which applies
        ' View.Details to the list. This matches the designer default.
        cmbViewMode.SelectedIndex = ComboBoxItem.FindItem(View.Details, cmbViewMode)
        Call cmbViewMode.EndUpdate()

        ' Watch for changes to the database.
        AddHandler AlarmServices.AddedAlarmTrigger, AddressOf AlarmServices_AddedAlarmTrigger
        ' These are subscribed after the list is first built. Items added from here on arrive
        ' through the handlers, which skip triggers already listed. The AlarmServices events keep
        ' a reference to this form until the matching RemoveHandler calls in Disposed run.
        AddHandler AlarmServices.ModifiedAlarmTrigger, AddressOf AlarmServices_ModifiedAlarmTrigger
        AddHandler AlarmServices.RemovedAlarmTrigger, AddressOf AlarmServices_RemovedAlarmTrigger

    End Sub

    ''' <summary>
    ''' Handles the Disposed event of the FormViewAlarmTriggers control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the event data.</param>
    Private Sub FormViewAlarmTriggers_Disposed(sender As Object, e As EventArgs) Handles MyBase.Disposed

        ' Stop watching for changes to the database.
        RemoveHandler AlarmServices.AddedAlarmTrigger, AddressOf AlarmServices_AddedAlarmTrigger
        ' Without these removals, later trigger changes would still call into this form and its
        ' disposed list view.
        RemoveHandler AlarmServices.ModifiedAlarmTrigger, AddressOf AlarmServices_ModifiedAlarmTrigger
        RemoveHandler AlarmServices.RemovedAlarmTrigger, AddressOf AlarmServices_RemovedAlarmTrigger

    End Sub

    ''' <summary>
    ''' Handles the SelectedIndexChanged event of the LstConfigs control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the event data.</param>
    Private Sub lstConfigs_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstConfigs.SelectedIndexChanged

        ' Get the selected item
        Dim cfg As ConfigAlarmTrigger = Nothing
        Dim item As ListViewItem

        ' The event also fires when the selection is cleared. In that case cfg stays Nothing, the
        ' task panel is cleared and Setup and Delete are disabled.
        If lstConfigs.SelectedItems.Count > 0 Then

            ' Get the item
            item = lstConfigs.SelectedItems(0)
            If Not item Is Nothing Then

                ' Get the selected config
                cfg = item.Tag
            End If
        End If

        ' Update the context panel.
        If Not m_frmTaskPanel Is Nothing Then
            m_frmTaskPanel.SelectedItem = cfg
        End If

        ' Raise the menu update event.
        Dim argsSetup As EventArgsViewCommand = New EventArgsViewCommand(ViewCommandType.Setup, Not cfg Is Nothing)
        RaiseEvent UpdateCommand(Me, argsSetup)

        Dim argsDelete As EventArgsViewCommand = New EventArgsViewCommand(ViewCommandType.Delete, Not cfg Is Nothing)
        RaiseEvent UpdateCommand(Me, argsDelete)

    End Sub

    ''' <summary>
    ''' Handles the ItemActivate event of the LstConfigs control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="EventArgs" /> instance containing the event data.</param>
    Private Sub lstConfigs_ItemActivate(sender As Object, e As EventArgs) Handles lstConfigs.ItemActivate

        ' Handles setup of an item.
        m_frmTaskPanel_CommandSetup(sender, e)

    End Sub

    ''' <summary>
    ''' Handles the SelectedIndexChanged event of the CmbViewMode control control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the event data.</param>
    Private Sub cmbViewMode_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbViewMode.SelectedIndexChanged

        ' Change view mode based on selection.
        If cmbViewMode.SelectedItem Is Nothing = False Then

            Dim viewMode As View = DirectCast(CType(cmbViewMode.SelectedItem, ComboBoxItem).Data, View)
            lstConfigs.View = viewMode
        End If

    End Sub

    ''' <summary>
    ''' Handles the Opening event of the M_contextMenu control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.ComponentModel.CancelEventArgs" /> instance containing the event data.</param>
    Private Sub m_contextMenu_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles m_contextMenu.Opening

        ' Determine if the context menu should be enabled.
        Dim mousePosition As Point = lstConfigs.PointToClient(Control.MousePosition)
        ' MousePosition is in screen coordinates and must be converted to list coordinates. If the
        ' menu opens by keyboard, or over an empty area, no item is found and only New stays
        ' visible.
        Dim item As ListViewItem = lstConfigs.GetItemAt(mousePosition.X, mousePosition.Y)
        Dim cfg As ConfigAlarmTrigger = Nothing

        If Not item Is Nothing Then
            cfg = item.Tag
        End If

        ' Select the item under the mouse.
        If Not item Is Nothing Then
            ' Setup and Delete act on SelectedItems(0), so selecting the row under the mouse makes
            ' them target that row. MultiSelect is off, so any earlier selection is dropped.
            item.Selected = True
        End If

        Dim hasSelectedItem As Boolean = Not cfg Is Nothing

        ' The delete, setup, and separator items should only show if there is a selected item.
        m_contextMenuItemSetup.Visible = hasSelectedItem
        m_contextMenuItemDelete.Visible = hasSelectedItem
        m_contextMenuItemSeparator.Visible = hasSelectedItem

    End Sub

    ''' <summary>
    ''' Handles the Click event of the M_contextMenuItemNew control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the event data.</param>
    Private Sub m_contextMenuItemNew_Click(sender As Object, e As EventArgs) Handles m_contextMenuItemNew.Click

        ' Handles adding a new task.
        Call m_ctlView_CommandNew(Nothing, EventArgs.Empty)

    End Sub

    ''' <summary>
    ''' Handles the Click event of the M_contextMenuItemSetup control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the event data.</param>
    Private Sub m_contextMenuItemSetup_Click(sender As Object, e As EventArgs) Handles m_contextMenuItemSetup.Click

        ' Handles editing a task.
        Call m_ctlView_CommandSetup(Nothing, EventArgs.Empty)

    End Sub

    ''' <summary>
    ''' Handles the Click event of the M_contextMenuItemDelete control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the event data.</param>
    Private Sub m_contextMenuItemDelete_Click(sender As Object, e As EventArgs) Handles m_contextMenuItemDelete.Click

        ' Handles deleteing a task.
        Call m_ctlView_CommandDelete(Nothing, EventArgs.Empty)

    End Sub

    ''' <summary>
    ''' Handles the ShowedView event of the CtlView control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="EventArgsViewLink"/> instance containing the event data.</param>
    Private Sub m_ctlView_ShowedView(sender As Object, e As EventArgsViewLink) Handles m_ctlView.ShowedView

        ' Enable commands
        Dim argsNew As New EventArgsViewCommand(ViewCommandType.New, True)
        ' Setup and Delete are enabled here unconditionally. The lstConfigs_SelectedIndexChanged
        ' call at the end then disables them again when nothing is selected, so that call must
        ' stay after these events are raised.
        Dim argsSetup As New EventArgsViewCommand(ViewCommandType.Setup, True)
        Dim argsDelete As New EventArgsViewCommand(ViewCommandType.Delete, True)

        ' Disable commands
        Dim argsSaveAs As New EventArgsViewCommand(ViewCommandType.SaveAs, False)
        Dim argsPrint As New EventArgsViewCommand(ViewCommandType.Print, False)
        Dim argsPrintPreview As New EventArgsViewCommand(ViewCommandType.PrintPreview, False)

        ' Update the file commands.
        RaiseEvent UpdateCommand(Me, argsNew)
        RaiseEvent UpdateCommand(Me, argsSetup)
        RaiseEvent UpdateCommand(Me, argsDelete)
        RaiseEvent UpdateCommand(Me, argsSaveAs)
        RaiseEvent UpdateCommand(Me, argsPrint)
        RaiseEvent UpdateCommand(Me, argsPrintPreview)

        ' Update the selected item.
        Call lstConfigs_SelectedIndexChanged(Nothing, EventArgs.Empty)

    End Sub

    ''' <summary>
    ''' Handles the QueryCanShowView event of the CtlView control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="EventArgsViewLinkCanShow" /> instance containing the event data.</param>
    Private Sub m_ctlView_QueryCanShowView(sender As Object, e As EventArgsViewLinkCanShow) Handles m_ctlView.QueryCanShowView

        ' Only Administrators can show this view.
        If Not SecurityWindowServices.ValidateCurrentUserAuthority(UserAuthorities.Admin) Then
            ' This only ever denies the view and never sets CanShow to True, so a denial from
            ' elsewhere is not undone.
            If Not e Is Nothing Then
                e.CanShow = False
            End If
        End If

    End Sub

    ''' <summary>
    ''' Handles the CommandNew event of the CtlView control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the event data.</param>
    Private Sub m_ctlView_CommandNew(sender As Object, e As EventArgs) Handles m_ctlView.CommandNew

        ' Create a form.
        Dim addedConfig As DortaTra.DataStructures.Alarming.ConfigAlarmTrigger = Nothing
        ' The dialog result is ignored. Only AddedConfig decides whether anything was added.
        Using frm As New FormAddAlarmTrigger

            ' Show the wizard.
            Call frm.ShowDialog()

            ' Get the added configs.
            addedConfig = frm.AddedConfig
        End Using

        ' Select the added item.
        If Not addedConfig Is Nothing Then

            ' Find list item.
            Dim item As ListViewItem = ListViewItemTag.FindItem(addedConfig, lstConfigs)
            ' The list item is not created here. It is expected to be there already, added through
            ' the AddedAlarmTrigger event during the dialog. If it is not found, the selection is
            ' left as it was.
            If Not item Is Nothing Then

                ' Select and focus.
                lstConfigs.SelectedItems.Clear()
                ' Selecting raises SelectedIndexChanged, which refreshes the task panel and the
                ' Setup and Delete commands.
                item.Focused = True
                item.Selected = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' Occurs when [command setup].
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the event data.</param>
    Private Sub m_ctlView_CommandSetup(sender As Object, e As EventArgs) Handles m_ctlView.CommandSetup

        ' This only opens the editor by ID. The row is refreshed later through the
        ' ModifiedAlarmTrigger event, not here.
        If lstConfigs.SelectedItems.Count > 0 Then

            ' Get the selected item.
            Dim item As ListViewItem = lstConfigs.SelectedItems(0)
            If Not item Is Nothing Then

                ' Get the config.
                Dim config As DortaTra.DataStructures.Alarming.ConfigAlarmTrigger = item.Tag
                If Not config Is Nothing Then

                    ' Setup the alarm.
                    Call AlarmWindowServices.SetupAlarmTrigger(config.AlarmTriggerID)
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Occurs when [command delete].
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the event data.</param>
    Private Sub m_ctlView_CommandDelete(sender As Object, e As EventArgs) Handles m_ctlView.CommandDelete

        ' Verify one item is selected.
        If lstConfigs.SelectedItems.Count > 0 Then

            ' Get the selected item.
            Dim item As ListViewItem = lstConfigs.SelectedItems(0)
            If Not item Is Nothing Then

                ' Get the config.
                Dim config As DortaTra.DataStructures.Alarming.ConfigAlarmTrigger = item.Tag
                If Not config Is Nothing Then

                    ' Verify deletion.
                    Dim msg As String = DortaTra.Core.Strings.MessageAlarmTriggerOkToDelete
                    ' Deletion needs a Yes answer and a successful re-authentication, in that
                    ' order. The row itself is removed by the RemovedAlarmTrigger event, not here.
                    If DortaTra.WinForms.MessageBox.Show(msg, DortaTra.WinForms.MessageBoxType.YesNo) = DialogResult.Yes Then

                        ' Authenticate the current user
                        If SecurityWindowServices.AuthenticateCurrentUser() Then

                            ' Delete the alarm trigger
                            If AlarmServices.AlarmTriggers.Remove(config.AlarmTriggerID) Then

                                ' Log it.
                                msg = String.Format(DortaTra.Core.Strings.LogAlarmTriggerDeleted, config.Name)
                                Dim log As Logging.LogEntryType = Logging.LogEntryType.Delete
                                DortaTra.Database.Database.LogServices.Write(log, msg, False)
                            End If
                        End If
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Occurs when [command new].
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the event data.</param>
    Private Sub m_frmTaskPanel_CommandNew(sender As Object, e As EventArgs) Handles m_frmTaskPanel.CommandNew

        ' Handle adding a new item.
        Call m_ctlView_CommandNew(sender, e)

    End Sub

    ''' <summary>
    ''' Occurs when [command setup].
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the event data.</param>
    Private Sub m_frmTaskPanel_CommandSetup(sender As Object, e As EventArgs) Handles m_frmTaskPanel.CommandSetup

        ' Handles editing an existing item.
        Call m_ctlView_CommandSetup(sender, e)

    End Sub

    ''' <summary>
    ''' Occurs when [command delete].
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the event data.</param>
    Private Sub m_frmTaskPanel_CommandDelete(sender As Object, e As EventArgs) Handles m_frmTaskPanel.CommandDelete

        ' Handles deleting an item.
        Call m_ctlView_CommandDelete(sender, e)

    End Sub

    ''' <summary>
    ''' Handles the AddedAlarmTrigger event of the AlarmServices control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="EventArgsConfigAlarmTrigger"/> instance containing the event data.</param>
    Private Sub AlarmServices_AddedAlarmTrigger(sender As Object, e As EventArgsConfigAlarmTrigger)

        ' If args are defined
        If Not e Is Nothing Then

            ' If trigger is defined
            If Not e.AlarmTrigger Is Nothing Then

                ' If trigger is not in the list yet
                If ListViewItemTag.IndexOf(e.AlarmTrigger, lstConfigs) < 0 Then

                    ' Add the trigger to the list
                    Call AddConfig(e.AlarmTrigger)
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Handles the ModifiedAlarmTrigger event of the AlarmServices control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="EventArgsConfigAlarmTrigger"/> instance containing the event data.</param>
    Private Sub AlarmServices_ModifiedAlarmTrigger(sender As Object, e As EventArgsConfigAlarmTrigger)

        ' If args are defined
        If Not e Is Nothing Then

            ' If trigger is defined
            If Not e.AlarmTrigger Is Nothing Then

                ' Find list item
                Dim item As ListViewItem = ListViewItemTag.FindItem(e.AlarmTrigger, lstConfigs)
                ' A modified trigger that is not already listed is ignored, not added.
                If Not item Is Nothing Then

                    ' Update the trigger in the list
                    Call UpdateConfig(e.AlarmTrigger, item)

                    ' Sort the list
                    lstConfigs.Sort()

                    ' If item is selected
                    If item.Selected Then

                        ' Update the selected item in the control panel.
                        If Not m_frmTaskPanel Is Nothing Then
                            ' The panel is updated only for the selected row, so a change to any
                            ' other trigger does not replace what the panel shows.
                            m_frmTaskPanel.SelectedItem = e.AlarmTrigger
                        End If
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Handles the RemovedAlarmTrigger event of the AlarmServices control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="EventArgsConfigAlarmTrigger"/> instance containing the event data.</param>
    Private Sub AlarmServices_RemovedAlarmTrigger(sender As Object, e As EventArgsConfigAlarmTrigger)

        ' If args are defined
        If Not e Is Nothing Then

            ' If trigger is defined
            If Not e.AlarmTrigger Is Nothing Then

                ' Remove trigger from the list
                Call ListViewItemTag.RemoveAllItems(e.AlarmTrigger, lstConfigs)
            End If
        End If

    End Sub

    '*************************************************************************
    ' Public Properties
    '*************************************************************************

    Public ReadOnly Property Controller As ViewController Implements IFormView.Controller
        Get
            Return m_ctlView
        End Get
    End Property

    Public ReadOnly Property Form As System.Windows.Forms.Form Implements IFormView.Form
        Get
            Return Me
        End Get
    End Property

    Public ReadOnly Property TaskPanel As IFormPanel Implements IFormView.TaskPanel
        Get
            Return m_frmTaskPanel
        End Get
    End Property

    '*************************************************************************
    ' Private Methods
    '*************************************************************************

    ''' <summary>
    ''' Builds the ListView.
    ''' </summary>
    Private Sub BuildListView()

        ' Initialize
        Me.lstConfigs.BeginUpdate()
        ' Clearing first keeps a rebuild from listing each trigger twice. Between BeginUpdate and
        ' EndUpdate the list does not repaint for each added row.
        Me.lstConfigs.Items.Clear()

        ' Loop thru configs.
        Dim cfg As DortaTra.DataStructures.Alarming.ConfigAlarmTrigger
        For Each cfg In DortaTra.Database.Alarming.AlarmServices.AlarmTriggers

            ' Add the trigger to the list
            Call AddConfig(cfg)
        Next

        ' Sort the list
        Call Me.lstConfigs.Sort()

        ' Initialize
        Me.lstConfigs.EndUpdate()

        ' Initialize selection
        If Me.lstConfigs.Items.Count > 0 Then
            ' Selecting the first row raises SelectedIndexChanged, so the task panel starts with a
            ' trigger loaded. An empty list leaves nothing selected.
            Me.lstConfigs.Items(0).Focused = True
            Me.lstConfigs.Items(0).Selected = True
        End If

    End Sub

    ''' <summary>
    ''' Add the specified config.
    ''' </summary>
    ''' <param name="cfg">The configuration.</param>
    Private Sub AddConfig(cfg As DortaTra.DataStructures.Alarming.ConfigAlarmTrigger)

        ' If trigger is defined
        If Not cfg Is Nothing Then

            ' Create a new item
            Dim item As New ListViewItem
            If Not item Is Nothing Then

                ' Populate the new item.
                item.UseItemStyleForSubItems = False
                item.Tag = cfg
                ' This is Nothing when no group was added for this type string in Load.
                item.Group = lstConfigs.Groups(cfg.TriggerType.TypeString)

                ' UpdateConfig writes SubItems(1) through SubItems(9), so those indexes must exist
                ' first. Index 0 is the item text itself, and a missing index would throw.
                item.SubItems.Add(String.Empty)
                item.SubItems.Add(String.Empty)
                item.SubItems.Add(String.Empty)
                item.SubItems.Add(String.Empty)
                item.SubItems.Add(String.Empty)
                item.SubItems.Add(String.Empty)
                item.SubItems.Add(String.Empty)
                item.SubItems.Add(String.Empty)
                item.SubItems.Add(String.Empty)
                item.SubItems.Add(String.Empty)

                ' Update the item
                Call UpdateConfig(cfg, item)

                ' Add the new item.
                lstConfigs.Items.Add(item)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Updates the specified config in the list view
    ''' </summary>
    ''' <param name="cfg">The configuration.</param>
    Private Sub UpdateConfig(cfg As DortaTra.DataStructures.Alarming.ConfigAlarmTrigger, item As ListViewItem)

        ' If config and item is defined.
        If Not cfg Is Nothing AndAlso Not item Is Nothing Then

            ' Update item
            item.Text = cfg.Name

            If cfg.TriggerType.Equals(AlarmTriggerTypes.DataLimits) Then
                ' Indexes 0 and 1 refer to the first two images added in Load, and cfg.Enabled
                ' picks between them. Other trigger types use the group images at 2 and 3.
                item.ImageIndex = Eval.IIf(cfg.Enabled, 0, 1)
            Else
                item.ImageIndex = Eval.IIf(cfg.Enabled, 2, 3)
            End If

            ' If type is data limits.
            Dim subItem As ListViewItem.ListViewSubItem

            ' Other trigger types leave columns 1 to 9 as they are, which is empty for a new row.
            If cfg.TriggerType.Equals(AlarmTriggerTypes.DataLimits) Then

                ' Datatype
                subItem = item.SubItems(1)
                ' Only the first data type is shown, even when the trigger has several.
                If Not subItem Is Nothing AndAlso Not cfg.DataTypes Is Nothing AndAlso cfg.DataTypes.Count > 0 Then

                    ' Dataype
                    Dim cfgType As ConfigAlarmTriggerSourceDataType = cfg.DataTypes(0)
                    If Not cfgType Is Nothing Then

                        ' Update datatype.
                        subItem.Text = cfgType.DataType.FullName
                        subItem.Tag = cfgType.DataType
                    End If
                End If

                ' Units
                subItem = item.SubItems(2)
                If Not subItem Is Nothing Then

                    ' Update units.
                    subItem.Text = cfg.Units.NameShort
                    subItem.Tag = cfg.Units.NameShort
                End If

                ' Update limits
                UpdateConfigLimit(cfg.Limits(AlarmLimitTypes.AlarmHigh), item.SubItems(3))
                UpdateConfigLimit(cfg.Limits(AlarmLimitTypes.WarningHigh), item.SubItems(4))
                UpdateConfigLimit(cfg.Limits(AlarmLimitTypes.WarningLow), item.SubItems(5))
                UpdateConfigLimit(cfg.Limits(AlarmLimitTypes.AlarmLow), item.SubItems(6))

                ' Update alarm delay values
                UpdateAlarmDelayField(cfg.AlarmDelayIncludeAlarms OrElse cfg.AlarmDelayIncludeWarnings, item.SubItems(7))
                UpdateAlarmDelayField(cfg.AlarmDelayCount, item.SubItems(8))
                UpdateAlarmDelayField(cfg.AlarmDelayTotalCount, item.SubItems(9))
            End If
        End If

    End Sub

    ''' <summary>
    ''' Updates the configuration limit.
    ''' </summary>
    Private Sub UpdateConfigLimit(cfgLimit As DortaTra.DataStructures.Alarming.ConfigAlarmTriggerLimit, subItem As ListViewItem.ListViewSubItem)

        ' If configuration and subitem are defined.
        If Not cfgLimit Is Nothing AndAlso Not subItem Is Nothing Then

            ' Set the limit
            If cfgLimit.Enabled Then
                ' The text is formatted to three decimals, for example 12.5 shows as "12.500". The
                ' Tag keeps the raw number so the tag comparer sorts by value; as text, "10.000"
                ' would sort before "9.000". A disabled limit shows dashes and has a Nothing Tag.
                subItem.Text = cfgLimit.Value.ToString("0.000")
                subItem.Tag = cfgLimit.Value
            Else
                subItem.Text = "--------"
                subItem.Tag = Nothing
            End If

            ' Set the color.
            subItem.ForeColor = cfgLimit.Type.AlarmStatus.Colors.ControlText
        End If

    End Sub

    ''' <summary>
    ''' Updates the alarm delay field.
    ''' </summary>
    Private Sub UpdateAlarmDelayField(enabled As Boolean, subItem As ListViewItem.ListViewSubItem)

        ' If subitem is defined.
        If Not subItem Is Nothing Then
            If enabled Then
                ' Set the value
                subItem.Text = DortaTra.Core.Strings.Yes
                ' The Tag is True only for Yes and Nothing for No.
                subItem.Tag = enabled
            Else
                ' Set the value
                subItem.Text = DortaTra.Core.Strings.No
                subItem.Tag = Nothing
            End If
        End If

    End Sub

    ''' <summary>
    ''' Updates the alarm delay field.
    ''' </summary>
    ''' <param name="value">The value.</param>
    ''' <param name="subItem">The sub item.</param>
    Private Sub UpdateAlarmDelayField(value As Integer, subItem As ListViewItem.ListViewSubItem)

        ' If subitem is defined.
        If Not subItem Is Nothing Then
            ' Zero or a negative count shows as dashes with a Nothing Tag. For example, 0 shows
            ' "--------" and 3 shows "3".
            If value > 0 Then
                ' Set the value
                subItem.Text = value.ToString()
                subItem.Tag = value
            Else
                ' Default value
                subItem.Text = "--------"
                subItem.Tag = Nothing
            End If
        End If

    End Sub

End Class
End Namespace
