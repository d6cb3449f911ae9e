' Edits one graph configuration, held in Config, in a tabbed modal dialog. Load copies the
' ConfigGraph's name, owner, visibility, per-axis datasets, time range, axis scales and control
' lines into the controls. The OK handler validates every tab, writes the controls back into that
' same object and only then sets DialogResult to OK. The caller must assign Config before showing
' the form; without a graph and its Axes the dialog aborts during Load. The dataset tree is the
' working copy of each axis's dataset list: axis nodes carry an AxisPosition tag, dataset nodes
' carry an Integer dataset ID, and the helper functions recognise node kinds only by those tags.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging

Imports DortaTra.Core
Imports DortaTra.Database.DataSets
Imports DortaTra.Database.Extensions
Imports Bribelio.DortaTra.Service.Graphs
Imports DortaTra.WinForms

Namespace Graphs
''' <summary>
''' Keeps no state besides the graph being edited, the captured date format and the shared list of
''' line styles. Only btnOK_Click writes to m_cfgGraph, and only after every check has passed, so
''' closing the dialog any other way leaves the graph as it was.
''' </summary>
Public Class FormSetupGraph
    ' ---------------------------------------------------------------------------
    ' Constructor
    ' ---------------------------------------------------------------------------

    Public Sub New()
        MyBase.New()

        ' Save system culture settings here in case they are changed while the form is open
        ' ---------------------------------------------------------------------------------------------

        InitializeComponent()
        ' Read once after the controls exist; Load applies it as the custom format of both static
        ' date pickers.
        CultureShortDateFormat = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern

    End Sub

    ''' <summary>
    ''' Short date pattern of the culture current at construction; being ReadOnly, it cannot be
    ''' reassigned after the constructor.
    ''' </summary>
    Private ReadOnly CultureShortDateFormat As String


    ' ---------------------------------------------------------------------------
    '   FormSetupGraph_Load
    ' ---------------------------------------------------------------------------
    Private Sub FormSetupGraph_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Fills the tabs in order (General, Data, Time Range, Scale, Control Lines) and ends with
        ' UpdateButtons. idxItem is reused as the combo index in each block, so each block sets it
        ' before use.
        Dim cfgUser As Global.Security.ConfigUser
        Dim idxItem As Integer
        Dim bIsRolling As Boolean

        ' Without a graph or its axis table there is nothing to show. Setting DialogResult on a
        ' modal form closes it, so the caller sees Abort rather than OK or Cancel.
        If m_cfgGraph Is Nothing OrElse m_cfgGraph.Axes Is Nothing Then
            Me.DialogResult = Windows.Forms.DialogResult.Abort
            Exit Sub
        End If

        ' General Tab
        txtName.MaxLength = 32 ' 16 Release 8.6.3
        txtName.Text = m_cfgGraph.Name
        Me.ActiveControl = txtName

        ' Populate user list
        With cmbOwner
            Call .BeginUpdate()
            .Items.Clear() ' This should not be necessary. There is a bug in the .NET controls.
            ' Only users with a non-empty full name are listed. The item whose UserID equals the
            ' graph's OwnerID becomes the selection as it is added.
            For Each cfgUser In DortaTra.Database.Database.UserServices.Items
                If cfgUser IsNot Nothing AndAlso cfgUser.NameFull.Length > 0 Then
                    idxItem = .Items.Add(cfgUser)
                    If cfgUser.UserID = m_cfgGraph.OwnerID Then .SelectedIndex = idxItem
                End If
            Next cfgUser

            ' Fallback when the owner was not listed, for example a user without a full name. The
            ' current user is selected if IndexOf finds it, otherwise the first entry.
            If .SelectedIndex < 0 AndAlso .Items.Count > 0 Then
                idxItem = .Items.IndexOf(DortaTra.Database.Database.UserServices.CurrentUser)
                If idxItem < 0 Then idxItem = 0
                .SelectedIndex = idxItem
            End If

            Call .EndUpdate()
        End With

        ' Populate view rights list
        With cmbViewRights
            Dim strItem As String, bIsPublic As Boolean

            Call .BeginUpdate()
            .Items.Clear() ' This should not be necessary. There is a bug in the .NET controls.

            ' The two entries carry Boolean data, False then True. FindItem below matches the
            ' graph's IsPublic flag to the right text, and OK reads the flag back from the
            ' selected item's Data.
            bIsPublic = False
            strItem = Strings.ViewableByPrivate
            Call .Items.Add(New WinForms.ComboBoxItem(strItem, bIsPublic))

            bIsPublic = True
            strItem = Strings.ViewableByPublic
            Call .Items.Add(New WinForms.ComboBoxItem(strItem, bIsPublic))

            Call .EndUpdate()

            idxItem = ComboBoxItem.FindItem(m_cfgGraph.IsPublic, cmbViewRights)
            .SelectedIndex = idxItem
        End With

        ' Special case for Owner or Viewer rights

        With cmbOwner
            Dim bEnableCombos As Boolean

            cfgUser = DortaTra.Database.Database.UserServices.CurrentUser
            If cfgUser IsNot Nothing Then
                ' Only a current user whose authority compares at or above Admin may change owner
                ' or visibility. With no current user both combos stay disabled, but their
                ' selections are still validated and saved on OK.
                bEnableCombos = (cfgUser.Authority.CompareTo(Global.Security.UserAuthorities.Admin) >= 0)
            Else
                bEnableCombos = False
            End If

            cmbOwner.Enabled = bEnableCombos
            cmbViewRights.Enabled = bEnableCombos
        End With


        ' Data Tab
        chkShowInstrument.Checked = m_cfgGraph.ShowInstrument
        chkShowLocation.Checked = m_cfgGraph.ShowLocation
        chkShowChannel.Checked = m_cfgGraph.ShowChannel
        ' Must run after the three Show boxes are set, because the node text is built from their
        ' Checked state.
        Call InitDataSetTreeView()


        ' Time Range Tab
        bIsRolling = (m_cfgGraph.DurationType = DurationType.Rolling)

        ' Without real-time collection licensing, the rolling option and its controls are hidden
        ' and the graph is shown as static. Pressing OK then saves it with DurationType Static and
        ' the start and end times from the static pickers.
        If (Not DortaTra.Database.Licensing.LicenseMonitor.StartupLicense.SupportsRealTimeDataCollection()) Then

            radRolling.Visible = False
            lblRollingDays.Visible = False
            cmbRollingDays.Visible = False
            lblRollingTime.Visible = False
            dtpRollingTime.Visible = False

            bIsRolling = False
        End If

        radRolling.Checked = bIsRolling
        radStatic.Checked = Not bIsRolling


        ' Setting Checked raises CheckedChanged only when the value actually changes, so both
        ' handlers are called directly to make the enabled state match the radios in every case.
        Call radRolling_CheckedChanged(Me, System.EventArgs.Empty)
        Call radStatic_CheckedChanged(Me, System.EventArgs.Empty)

        With cmbRollingDays
            Call .BeginUpdate()
            .Items.Clear() ' This should not be necessary. There is a bug in the .NET controls.
            ' Offers 0 through 31 whole days as boxed Integers; OK casts the selected item
            ' straight back to Integer. A stored duration whose Days is not in this range is not
            ' found by IndexOf and shows as 0.
            For idxItem = 0 To 31
                Call .Items.Add(idxItem)
            Next idxItem

            idxItem = .Items.IndexOf(m_cfgGraph.RollingDuration.Days)
            If idxItem < 0 Then idxItem = 0
            .SelectedIndex = idxItem

            .MaxDropDownItems = 8

            Call .EndUpdate()
        End With

        With dtpRollingTime
            ' All time pickers use one fixed reference day, so only the time of day varies. Min
            ' and Max keep the rolling picker inside that day, and OK subtracts the reference
            ' day's midnight to recover a TimeSpan.
            .MinDate = New DateTime(2000, 1, 1, 0, 0, 0)
            .MaxDate = New DateTime(2000, 1, 1, 23, 59, 59)

            ' Example: a RollingDuration of 1.06:30:15 shows 1 in the day combo and 06:30:15 here.
            ' Fractions of a second are dropped, since only hours, minutes and seconds are copied.
            .Value = New DateTime(2000, 1, 1, m_cfgGraph.RollingDuration.Hours, m_cfgGraph.RollingDuration.Minutes, m_cfgGraph.RollingDuration.Seconds)
        End With

        With dtpStaticStartDate
            .Format = DateTimePickerFormat.Custom
            .CustomFormat = CultureShortDateFormat
            ' Start and end are each split across two pickers: the date picker gets only the date
            ' part, and the time picker gets the time part on the reference day. OK recombines the
            ' two.
            .Value = New DateTime(m_cfgGraph.StartTime.Year, m_cfgGraph.StartTime.Month, m_cfgGraph.StartTime.Day)
        End With

        dtpStaticStartTime.Value = New DateTime(2000, 1, 1, m_cfgGraph.StartTime.Hour, m_cfgGraph.StartTime.Minute, m_cfgGraph.StartTime.Second)

        With dtpStaticEndDate
            .Format = DateTimePickerFormat.Custom
            .CustomFormat = CultureShortDateFormat
            .Value = New DateTime(m_cfgGraph.EndTime.Year, m_cfgGraph.EndTime.Month, m_cfgGraph.EndTime.Day)
        End With

        With dtpStaticEndTime
            .Value = New DateTime(2000, 1, 1, m_cfgGraph.EndTime.Hour, m_cfgGraph.EndTime.Minute, m_cfgGraph.EndTime.Second)
        End With


        ' Scale Tab
        Dim objScale As Bribelio.DortaTra.Service.Graphs.ConfigGraphAxis
        Dim strScale As String

        ' Both scale combos get Linear then Logarithmic, with the AxisScale value as item data. A
        ' missing axis leaves index 0, which is Linear.
        strScale = GraphServices.GetAxisScaleName(AxisScale.Linear)
        Call cmbScalingLeft.Items.Add(New DortaTra.WinForms.ComboBoxItem(strScale, AxisScale.Linear))

        strScale = GraphServices.GetAxisScaleName(AxisScale.Logarithmic)
        Call cmbScalingLeft.Items.Add(New DortaTra.WinForms.ComboBoxItem(strScale, AxisScale.Logarithmic))

        idxItem = 0
        objScale = m_cfgGraph.Axes(AxisPosition.Left)
        ' When the resulting index is -1 the combo has no selection, and OK then leaves that
        ' axis's Scale unchanged.
        If objScale IsNot Nothing Then idxItem = ComboBoxItem.FindItem(objScale.Scale, cmbScalingLeft)
        cmbScalingLeft.SelectedIndex = idxItem

        strScale = GraphServices.GetAxisScaleName(AxisScale.Linear)
        Call cmbScalingRight.Items.Add(New DortaTra.WinForms.ComboBoxItem(strScale, AxisScale.Linear))

        strScale = GraphServices.GetAxisScaleName(AxisScale.Logarithmic)
        Call cmbScalingRight.Items.Add(New DortaTra.WinForms.ComboBoxItem(strScale, AxisScale.Logarithmic))

        idxItem = 0
        objScale = m_cfgGraph.Axes(AxisPosition.Right)
        If objScale IsNot Nothing Then idxItem = ComboBoxItem.FindItem(objScale.Scale, cmbScalingRight)

        cmbScalingRight.SelectedIndex = idxItem


        ' Control Lines Tab
        Call InitControlLineStyles()

        ' The style list must exist before the image lists are built, since each list gets one
        ' bitmap per style, in list order. Alarm images draw in red, warning images in khaki and
        ' target images in green.
        Call InitControlLineImageList(ilstLinesAlarm, ControlLineType.RedHigh)
        Call InitControlLineImageList(ilstLinesWarning, ControlLineType.YellowHigh)
        Call InitControlLineImageList(ilstLinesNormal, ControlLineType.GreenNormal)

        ' Fills the line checkboxes, values and style combos. The combo entries refer by index to
        ' the images just created, so this must come after the image lists.
        Call InitControlLineFields()

        ' Update button state
        Call UpdateButtons()

    End Sub


    ' ---------------------------------------------------------------------------
    '   Support Tab - Time Range
    ' ---------------------------------------------------------------------------
    Private Sub radStatic_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radStatic.CheckedChanged
        ' Static pickers are editable only while the static radio is checked. Disabled pickers
        ' keep their values, and OK reads only the set that belongs to the checked radio.
        Dim bEnabled As Boolean

        bEnabled = radStatic.Checked
        dtpStaticStartDate.Enabled = bEnabled
        dtpStaticStartTime.Enabled = bEnabled
        dtpStaticEndDate.Enabled = bEnabled
        dtpStaticEndTime.Enabled = bEnabled
    End Sub
    ''' <summary>
    ''' Counterpart of radStatic_CheckedChanged for the day combo and the rolling time picker.
    ''' </summary>
    Private Sub radRolling_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radRolling.CheckedChanged
        Dim bEnabled As Boolean

        bEnabled = radRolling.Checked
        cmbRollingDays.Enabled = bEnabled
        dtpRollingTime.Enabled = bEnabled
    End Sub

    ' ---------------------------------------------------------------------------
    '   Support Tab - Sample List
    ' ---------------------------------------------------------------------------
    Private Sub treeData_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles treeData.AfterSelect
        ' Runs on every selection change, including those set from code by the remove and move
        ' handlers, so the Add, Remove and Move buttons always reflect the current node.
        Call UpdateButtons()
    End Sub
    Private Sub btnDataAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDataAdd.Click
        Dim frmSelectDataSets As DataSets.FormSelectDataSets
        Dim cfgSet As DortaTra.DataStructures.DataSets.ConfigDataSet
        Dim idxSet As Integer, nodAxis As TreeNode, nodSet As TreeNode
        ' At most 10 datasets are allowed across both axes together; the count covers the whole
        ' tree, not a single axis.
        Dim intCount As Integer = GetTreeViewDataSetCount()

        ' Example: with 7 datasets already in the tree, the picker allows 3 more. At 10, Add is
        ' disabled and a message names the limit.
        If (10 - intCount) <= 0 Then

            btnDataAdd.Enabled = False
            Call DortaTra.WinForms.MessageBox.Show(String.Format(Strings.ErrorGraphCantAddMoreDataSets, 10.ToString), MessageBoxType.Information)
            Exit Sub
        End If

        ' New datasets go to the selected axis, or to the parent axis of a selected dataset. With
        ' nothing usable selected, the first root node is selected and used; InitDataSetTreeView
        ' always adds the left axis first.
        nodAxis = GetSelectedAxisNode()
        If nodAxis Is Nothing Then
            nodAxis = treeData.Nodes.Item(0)
            If nodAxis Is Nothing Then Exit Sub
            treeData.SelectedNode = nodAxis
        End If

        frmSelectDataSets = New DataSets.FormSelectDataSets()
        If frmSelectDataSets IsNot Nothing Then
            ' The picker may return at most the remaining room, so adding cannot push the total
            ' past 10.
            frmSelectDataSets.MaxSelection = (10 - intCount)

            If frmSelectDataSets.ShowDialog() = Windows.Forms.DialogResult.OK Then
                If frmSelectDataSets.SelectedDataSetIDs() IsNot Nothing AndAlso frmSelectDataSets.SelectedDataSetIDs.Length > 0 Then

                    Call treeData.BeginUpdate()

                    ' Each chosen ID is looked up in DataSetServices. Unknown IDs and IDs already
                    ' under this axis are skipped, but the same dataset may appear under both axes
                    ' because the duplicate check covers only this axis's children.
                    For Each idxSet In frmSelectDataSets.SelectedDataSetIDs()
                        cfgSet = DataSetServices.Items.Item(idxSet)
                        If cfgSet IsNot Nothing Then
                            If TreeViewItemTag.FindNode(idxSet, nodAxis.Nodes) Is Nothing Then
                                ' The node starts with the dataset's ToString text.
                                ' UpdateDataSetTreeView below rewrites it in the format chosen by
                                ' the Show boxes.
                                nodSet = New TreeNode(cfgSet.ToString)
                                If nodSet IsNot Nothing Then
                                    nodSet.Tag = idxSet
                                    Call nodAxis.Nodes.Add(nodSet)
                                    Call nodAxis.Expand()
                                End If
                            End If
                        End If
                    Next idxSet

                    ' Update tree view to hide/show instrument/location/channel and default connectors

                    Call UpdateDataSetTreeView()

                    Call treeData.EndUpdate()
                    Call UpdateButtons()

                End If
            End If
            ' The picker form is disposed whether or not the user confirmed.
            Call frmSelectDataSets.Dispose()
        End If
    End Sub
    Private Sub btnDataRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDataRemove.Click
        Dim nodSel As TreeNode

        ' A new selection is chosen before the node is removed: the next sibling, else the
        ' previous one, else the parent axis. This way the selection never stays on a removed node
        ' and UpdateButtons sees the new state.
        nodSel = GetSelectedDataSetNode()
        If nodSel IsNot Nothing Then
            Dim nodNew As TreeNode

            nodNew = nodSel.NextNode
            If nodNew Is Nothing Then
                nodNew = nodSel.PrevNode
                If nodNew Is Nothing Then nodNew = GetSelectedAxisNode()
            End If

            treeData.SelectedNode = nodNew

            nodSel.Remove()
            Call UpdateButtons()
        End If
    End Sub
    ''' <summary>
    ''' Swaps Text and Tag with the previous sibling instead of moving nodes. The dataset order,
    ''' which OK reads by position, changes while the node objects stay in place. Example: with A,
    ''' B, C and B selected, the children become B, A, C and the first node is selected.
    ''' </summary>
    Private Sub btnDataMoveUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDataMoveUp.Click
        Dim nodSel As TreeNode

        nodSel = GetSelectedDataSetNode()
        If nodSel IsNot Nothing Then
            Dim nodPrev As TreeNode

            nodPrev = nodSel.PrevNode
            If nodPrev IsNot Nothing Then
                Dim strText As String, objTag As Object

                strText = nodSel.Text
                objTag = nodSel.Tag

                nodSel.Tag = nodPrev.Tag
                nodSel.Text = nodPrev.Text

                nodPrev.Tag = objTag
                nodPrev.Text = strText

                nodPrev.EnsureVisible()
                treeData.SelectedNode = nodPrev
            End If
        End If
    End Sub
    ''' <summary>
    ''' Mirror of btnDataMoveUp_Click. Example: with A, B, C and B selected, the children become A,
    ''' C, B and the last node is selected, which disables Move Down through AfterSelect.
    ''' </summary>
    Private Sub btnDataMoveDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDataMoveDown.Click
        Dim nodSel As TreeNode

        nodSel = GetSelectedDataSetNode()
        If nodSel IsNot Nothing Then
            Dim nodNext As TreeNode

            nodNext = nodSel.NextNode
            If nodNext IsNot Nothing Then
                Dim strText As String, objTag As Object

                strText = nodSel.Text
                objTag = nodSel.Tag

                nodSel.Tag = nodNext.Tag
                nodSel.Text = nodNext.Text

                nodNext.Tag = objTag
                nodNext.Text = strText

                nodNext.EnsureVisible()
                treeData.SelectedNode = nodNext
            End If
        End If
    End Sub

    ' ---------------------------------------------------------------------------
    '   Support Tab - Dataset Entries
    ' ---------------------------------------------------------------------------
    Private Sub chkShowInstrument_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkShowInstrument.CheckedChanged
        ' Update tree view to hide/show instrument/location/channel and default connectors

        Call UpdateDataSetTreeView()
    End Sub
    ''' <summary>
    ''' Show flags change only node text through UpdateDataSetTreeView; the dataset IDs in the tags,
    ''' and so what OK stores, are unaffected.
    ''' </summary>
    Private Sub chkShowLocation_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkShowLocation.CheckedChanged
        ' Update tree view to hide/show instrument/location/channel and default connectors

        Call UpdateDataSetTreeView()
    End Sub
    Private Sub chkShowChannel_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkShowChannel.CheckedChanged
        ' Update tree view to hide/show instrument/location/channel and default connectors

        Call UpdateDataSetTreeView()
    End Sub

    ' ---------------------------------------------------------------------------
    '   Support Tab - Control Lines
    ' ---------------------------------------------------------------------------
    Private Sub chkLineAlarmHigh_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkLineAlarmHigh.CheckedChanged
        ' The five line checkbox handlers only toggle whether each line's value box and style
        ' combo can be edited.
        Call UpdateControlLineFields()
    End Sub
    Private Sub chkLineAlarmLow_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkLineAlarmLow.CheckedChanged
        Call UpdateControlLineFields()
    End Sub
    Private Sub chkLineTarget_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkLineTarget.CheckedChanged
        Call UpdateControlLineFields()
    End Sub
    Private Sub chkLineWarningHigh_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkLineWarningHigh.CheckedChanged
        Call UpdateControlLineFields()
    End Sub
    Private Sub chkLineWarningLow_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkLineWarningLow.CheckedChanged
        Call UpdateControlLineFields()
    End Sub


    ' ---------------------------------------------------------------------------
    '   btnOK_Click
    ' ---------------------------------------------------------------------------
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' None keeps the dialog open on every early Exit Sub (btnOK carries no DialogResult: Mono
        ' would close on it); only the final line sets OK.
        Me.DialogResult = System.Windows.Forms.DialogResult.None

        ' Checks run in a fixed order: name, owner chosen, owner still exists, name unique for
        ' that owner, view rights, at least one dataset, time range, control lines, then
        ' authentication. The first failure switches to the relevant tab, focuses the control,
        ' shows a message and returns with the dialog still open. After that, each axis's dataset
        ' list is rewritten from the tree, followed by the graph's own fields.
        Dim itmTag As DortaTra.WinForms.ComboBoxItem
        Dim nodAxis As TreeNode, nodSet As TreeNode
        Dim itmSet As ConfigDataSetListItem
        Dim cfgAxis As Bribelio.DortaTra.Service.Graphs.ConfigGraphAxis
        Dim dtmStart As New Date(), dtmEnd As New Date(), spnDuration As New TimeSpan()
        Dim idxOwner As Integer, idxItem As Integer, idxSet As Integer
        Dim bIsPublic As Boolean, bIsRolling As Boolean

        If m_cfgGraph Is Nothing OrElse m_cfgGraph.Axes Is Nothing Then Exit Sub

        ' clean name string and copy back to textbox so user sees what's what
        btnOK.Focus()
        txtName.Text = Trim(txtName.Text)

        If txtName.Text.Length <= 0 Then
            tabMain.SelectedTab = pgGeneral
            txtName.Focus()
            Call DortaTra.WinForms.MessageBox.Show(Strings.ErrorGraphMustEnterName, MessageBoxType.Exclamation)
            Exit Sub
        End If

        If cmbOwner.SelectedIndex < 0 Then
            tabMain.SelectedTab = pgGeneral
            cmbOwner.Focus()
            Call DortaTra.WinForms.MessageBox.Show(Strings.ErrorGraphMustSelectOwner, MessageBoxType.Exclamation)
            Exit Sub
        End If
        ' The selected owner is looked up again in the user service, so a user who is no longer
        ' there is rejected even though they are in the combo.
        idxOwner = DirectCast(cmbOwner.SelectedItem, Global.Security.ConfigUser).UserID
        If DortaTra.Database.Database.UserServices.Items.Item(idxOwner) Is Nothing Then
            tabMain.SelectedTab = pgGeneral
            cmbOwner.Focus()
            Call DortaTra.WinForms.MessageBox.Show(Strings.ErrorGraphOwnerDoesntExist, MessageBoxType.Error)
            Exit Sub
        End If
        ' Uniqueness is checked per owner. An existing graph passes its own GraphID so it does not
        ' clash with itself, and a new graph passes -1. idxSet is reused later for the day count
        ' and dataset IDs.
        idxSet = -1
        If Not m_cfgGraph.IsNew Then idxSet = m_cfgGraph.GraphID
        If Not GraphServices.IsNameUnique(txtName.Text, idxOwner, idxSet) Then
            tabMain.SelectedTab = pgGeneral
            txtName.Focus()
            Call DortaTra.WinForms.MessageBox.Show(Strings.ErrorGraphNameAndOwnerNotUnique, MessageBoxType.Exclamation)
            Exit Sub
        End If

        If cmbViewRights.SelectedIndex < 0 Then
            tabMain.SelectedTab = pgGeneral
            cmbViewRights.Focus()
            Call DortaTra.WinForms.MessageBox.Show(Strings.ErrorGraphMustSelectViewRights, MessageBoxType.Exclamation)
            Exit Sub
        End If

        itmTag = DirectCast(cmbViewRights.SelectedItem, DortaTra.WinForms.ComboBoxItem)
        ' The Boolean that Load stored in the item's Data becomes IsPublic.
        bIsPublic = DirectCast(itmTag.Data, Boolean)

        If GetTreeViewDataSetCount() <= 0 Then
            tabMain.SelectedTab = pgData
            Call DortaTra.WinForms.MessageBox.Show(Strings.ErrorGraphMustSelectDataSet, MessageBoxType.Exclamation)
            btnDataAdd.Focus()
            Exit Sub
        End If

        bIsRolling = radRolling.Checked
        If bIsRolling Then
            ' Example: 2 in the day combo and 06:30:00 in the time picker give 2.06:30:00. This
            ' total must lie within MinRollingDuration and MaxRollingDuration; both bounds are
            ' allowed.
            spnDuration = dtpRollingTime.Value.Subtract(New DateTime(2000, 1, 1))
            If cmbRollingDays.SelectedItem IsNot Nothing Then

                idxSet = DirectCast(cmbRollingDays.SelectedItem, Integer)

                spnDuration = spnDuration.Add(New TimeSpan(idxSet, 0, 0, 0))
            End If

            If (TimeSpan.Compare(spnDuration, ConfigGraph.MinRollingDuration) < 0) OrElse (TimeSpan.Compare(spnDuration, ConfigGraph.MaxRollingDuration) > 0) Then

                tabMain.SelectedTab = pgTimeRange

                If dtpRollingTime.Enabled Then dtpRollingTime.Focus()

                ' Only the minimum duration is passed into the message text.
                Call DortaTra.WinForms.MessageBox.Show(String.Format(Strings.ErrorGraphBadRollingDuration, ConfigGraph.MinRollingDuration), MessageBoxType.Exclamation)
                Exit Sub
            End If
        Else
            ' Validate pgTimeRange.Static - start time is before end time

            dtmStart = dtpStaticStartDate.Value
            ' Each end point is the date picker's value plus the time picker's offset from the
            ' reference day's midnight. Example: a chosen day and 14:00:00 give that day at 14:00.
            ' A start equal to the end is rejected, just like a start after the end.
            dtmStart = dtmStart.Add(dtpStaticStartTime.Value.Subtract(New DateTime(2000, 1, 1)))

            dtmEnd = dtpStaticEndDate.Value
            dtmEnd = dtmEnd.Add(dtpStaticEndTime.Value.Subtract(New DateTime(2000, 1, 1)))

            If dtmStart >= dtmEnd Then
                tabMain.SelectedTab = pgTimeRange

                If dtpStaticStartDate.Enabled Then dtpStaticStartDate.Focus()

                Call DortaTra.WinForms.MessageBox.Show(Strings.ErrorGraphStaticStartGreaterThanEnd, MessageBoxType.Exclamation)
                Exit Sub
            End If
        End If

        ' Control line checks come after all other tabs. Authentication runs only once every field
        ' is valid, and a False result leaves the dialog open with nothing written.
        If Not ValidateControlLineFields() Then Exit Sub

        If Not Security.SecurityWindowServices.AuthenticateCurrentUser() Then Exit Sub


        ' Each axis's DataSetList is rewritten by position from the tree: item i takes the ID of
        ' child node i and order i, extra nodes append new items, and surplus items are cut from
        ' the end. Datasets that got no node at load, because their ID did not resolve, drop out
        ' of the list this way.
        For Each nodAxis In treeData.Nodes
            If nodAxis IsNot Nothing Then
                ' The axis node's Tag selects which entry of Axes receives this node's children.
                cfgAxis = m_cfgGraph.Axes(DirectCast(nodAxis.Tag, AxisPosition))

                If cfgAxis IsNot Nothing AndAlso cfgAxis.DataSetList IsNot Nothing Then
                    For idxItem = 0 To (nodAxis.Nodes.Count - 1)
                        nodSet = nodAxis.Nodes.Item(idxItem)
                        If nodSet IsNot Nothing Then
                            idxSet = DirectCast(nodSet.Tag, Integer)

                            If idxItem >= cfgAxis.DataSetList.Items.Count Then
                                ' Item does not exist. Create it and add it to the list.

                                itmSet = New ConfigDataSetListItem(cfgAxis.DataSetList.ListID, -1, idxSet, CShort(idxItem), Nothing, Nothing)
                                ' New items carry the list's ListID, the dataset ID and the node
                                ' position as a Short order.
                                Call cfgAxis.DataSetList.Items.Add(itmSet)
                            Else
                                ' Item already exists. Make it match the node.

                                itmSet = cfgAxis.DataSetList.Items(idxItem)
                                If itmSet IsNot Nothing Then
                                    itmSet.DataSetID = idxSet ' This check is performed in the set method
                                    itmSet.DataOrder = CShort(idxItem) ' This check is performed in the set method
                                End If
                            End If

                        End If
                    Next idxItem

                    ' Delete all items that are beyond the last node.

                    For idxItem = (cfgAxis.DataSetList.Items.Count - idxItem - 1) To 0 Step -1
                        ' After the previous loop idxItem equals the node count N, so this loop
                        ' runs Count - N times, each time removing the last item. Example: 5 items
                        ' and 3 nodes start at 1 and run for 1 and 0, leaving 3 items. When N is
                        ' at least Count the start is negative and nothing is removed.
                        Call cfgAxis.DataSetList.Items.RemoveAt(cfgAxis.DataSetList.Items.Count - 1)
                        cfgAxis.WasModified = True
                    Next idxItem
                End If
            End If
        Next nodAxis


        ' All OK. Update config object.

        m_cfgGraph.Name = txtName.Text
        m_cfgGraph.OwnerID = idxOwner
        m_cfgGraph.IsPublic = bIsPublic

        ' Only the fields of the chosen duration type are written; the stored values of the other
        ' type are left as they were.
        If bIsRolling Then
            m_cfgGraph.DurationType = DurationType.Rolling
            m_cfgGraph.RollingDuration = spnDuration
        Else
            m_cfgGraph.DurationType = DurationType.Static
            m_cfgGraph.StartTime = dtmStart
            m_cfgGraph.EndTime = dtmEnd
        End If

        m_cfgGraph.ShowInstrument = chkShowInstrument.Checked
        m_cfgGraph.ShowLocation = chkShowLocation.Checked
        m_cfgGraph.ShowChannel = chkShowChannel.Checked

        cfgAxis = m_cfgGraph.Axes(AxisPosition.Left)
        ' A scale is stored only when the axis exists and its combo has a selection.
        If cfgAxis IsNot Nothing AndAlso cmbScalingLeft.SelectedIndex >= 0 Then
            itmTag = DirectCast(cmbScalingLeft.SelectedItem, DortaTra.WinForms.ComboBoxItem)

            If itmTag IsNot Nothing Then cfgAxis.Scale = DirectCast(itmTag.Data, AxisScale)
        End If

        cfgAxis = m_cfgGraph.Axes(AxisPosition.Right)
        If cfgAxis IsNot Nothing AndAlso cmbScalingRight.SelectedIndex >= 0 Then
            itmTag = DirectCast(cmbScalingRight.SelectedItem, DortaTra.WinForms.ComboBoxItem)

            If itmTag IsNot Nothing Then cfgAxis.Scale = DirectCast(itmTag.Data, AxisScale)
        End If

        ' Every checked value already passed the same parse in ValidateControlLineTextBox.
        Call StoreControlLineChanges(chkLineAlarmHigh, txtLineAlarmHigh, cmbLineAlarmHigh)
        Call StoreControlLineChanges(chkLineWarningHigh, txtLineWarningHigh, cmbLineWarningHigh)
        Call StoreControlLineChanges(chkLineTarget, txtLineTarget, cmbLineTarget)
        Call StoreControlLineChanges(chkLineWarningLow, txtLineWarningLow, cmbLineWarningLow)
        ' StoreControlLineChanges reports its own exceptions and returns normally, so a failure on
        ' one line does not stop the remaining lines or the OK result below.
        Call StoreControlLineChanges(chkLineAlarmLow, txtLineAlarmLow, cmbLineAlarmLow)

        ' Set only here, after every write. A modal form closes on this, and the caller can take
        ' OK to mean the graph was updated.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK

    End Sub
#Region "Config - Property"

    ' ---------------------------------------------------------------------------
    '   Config Property
    ' ---------------------------------------------------------------------------

    Public Property Config() As ConfigGraph
        Get
            ' Get returns whatever Set stored. Load and OK both work directly on this object, so
            ' the caller sees the edits through the object it passed in.
            Return m_cfgGraph
        End Get
        Set(ByVal value As ConfigGraph)
            m_cfgGraph = value
        End Set
    End Property
#End Region

#Region "DataSetTree Functions"

    ' ---------------------------------------------------------------------------
    '   InitDataSetTreeView
    ' ---------------------------------------------------------------------------

    Private Sub InitDataSetTreeView()
        ' Builds two root nodes, left axis then right, each tagged with its AxisPosition. It then
        ' adds one child per list item, in list order, tagged with the dataset ID. Items whose ID
        ' no longer resolves in DataSetServices get no node. Clearing first makes repeated calls
        ' rebuild rather than append.
        Dim itmSet As ConfigDataSetListItem
        Dim cfgSet As DataStructures.DataSets.ConfigDataSet
        Dim cfgAxis As Bribelio.DortaTra.Service.Graphs.ConfigGraphAxis
        Dim nodAxis As TreeNode, nodSet As TreeNode

        If m_cfgGraph IsNot Nothing AndAlso m_cfgGraph.Axes IsNot Nothing Then
            Call treeData.BeginUpdate()

            With treeData
                .Nodes.Clear()

                ' add nodes to represent axes

                nodAxis = New TreeNode(Strings.GraphLeftYAxis)
                If nodAxis IsNot Nothing Then
                    nodAxis.Tag = AxisPosition.Left
                    .Nodes.Add(nodAxis)
                    Call nodAxis.Expand()
                End If

                nodAxis = New TreeNode(Strings.GraphRightYAxis)
                If nodAxis IsNot Nothing Then
                    nodAxis.Tag = AxisPosition.Right
                    .Nodes.Add(nodAxis)
                    Call nodAxis.Expand()
                End If

                ' check each axis node
                For Each nodAxis In treeData.Nodes
                    If nodAxis IsNot Nothing Then
                        ' The Tag set just above is the only link between an axis node and its
                        ' ConfigGraphAxis.
                        cfgAxis = m_cfgGraph.Axes(DirectCast(nodAxis.Tag, AxisPosition))

                        If cfgAxis IsNot Nothing AndAlso cfgAxis.DataSetList IsNot Nothing AndAlso cfgAxis.DataSetList.Items IsNot Nothing Then

                            For Each itmSet In cfgAxis.DataSetList.Items
                                If itmSet IsNot Nothing Then
                                    cfgSet = DataSetServices.Items.Item(itmSet.DataSetID)
                                    If cfgSet IsNot Nothing Then
                                        nodSet = New TreeNode(cfgSet.Name)
                                        If nodSet IsNot Nothing Then
                                            nodSet.Tag = itmSet.DataSetID
                                            Call nodAxis.Nodes.Add(nodSet)
                                        End If
                                    End If
                                End If
                            Next itmSet
                        End If

                    End If
                Next nodAxis
            End With

            ' Update tree view to hide/show instrument/location/channel
            Call UpdateDataSetTreeView()
            ' The nodes were created with the plain dataset name; the call above applies the Show
            ' flags before the tree repaints.
            Call treeData.EndUpdate()
        End If
    End Sub
    ' ---------------------------------------------------------------------------
    '   UpdateDataSetTreeView
    ' ---------------------------------------------------------------------------

    Private Sub UpdateDataSetTreeView()
        ' Rebuilds each dataset node's text from its dataset and the three Show flags, and assigns
        ' Text only when it differs, which avoids redrawing unchanged nodes. Nodes whose ID no
        ' longer resolves keep their current text.
        Dim cfgSet As DataStructures.DataSets.ConfigDataSet
        Dim nodAxis As TreeNode, nodSet As TreeNode
        Dim strName As String


        For Each nodAxis In treeData.Nodes
            If nodAxis IsNot Nothing Then
                For Each nodSet In nodAxis.Nodes
                    If nodSet IsNot Nothing Then
                        cfgSet = DataSetServices.Items.Item(DirectCast(nodSet.Tag, Integer))

                        If cfgSet IsNot Nothing Then
                            strName = cfgSet.Name(chkShowInstrument.Checked, chkShowLocation.Checked, chkShowChannel.Checked, True)

                            If Not nodSet.Text.Equals(strName) Then nodSet.Text = strName
                        End If
                    End If
                Next nodSet
            End If
        Next nodAxis
    End Sub
    ' ---------------------------------------------------------------------------
    '   GetSelectedAxisNode
    ' ---------------------------------------------------------------------------

    Private Function GetSelectedAxisNode() As TreeNode
        ' Returns the axis for the current selection: the selected node if its Tag is an
        ' AxisPosition, otherwise its parent if that parent's Tag is one. It returns Nothing for
        ' no selection or for untagged nodes.
        Dim nodSel As TreeNode

        nodSel = treeData.SelectedNode
        If nodSel Is Nothing Then
            Return Nothing
        ElseIf nodSel.Tag Is Nothing Then
            Return Nothing
        ElseIf (TypeOf nodSel.Tag Is AxisPosition) Then
            Return nodSel
        Else
            nodSel = nodSel.Parent
            If nodSel Is Nothing Then
                Return Nothing
            ElseIf nodSel.Tag Is Nothing Then
                Return Nothing
            ElseIf Not (TypeOf nodSel.Tag Is AxisPosition) Then
                Return Nothing
            Else
                Return nodSel
            End If
        End If
    End Function
    ' ---------------------------------------------------------------------------
    '   GetSelectedDataSetNode
    ' ---------------------------------------------------------------------------

    Private Function GetSelectedDataSetNode() As TreeNode
        ' Returns the selected node only when its Tag is an Integer dataset ID, so axis nodes
        ' never count as datasets for Remove or the Move buttons.
        Dim nodSel As TreeNode

        nodSel = treeData.SelectedNode
        If nodSel Is Nothing Then
            Return Nothing
        ElseIf nodSel.Tag Is Nothing Then
            Return Nothing
        ElseIf Not (TypeOf nodSel.Tag Is Integer) Then
            Return Nothing
        Else
            Return nodSel
        End If
    End Function
    ' ---------------------------------------------------------------------------
    '   GetTreeViewDataSetCount
    ' ---------------------------------------------------------------------------

    Private Function GetTreeViewDataSetCount() As Integer
        ' Sums the children of every root node. The tree has only two levels, so this is the total
        ' number of datasets across both axes; it is used for the limit of 10 and for the
        ' at-least-one rule on OK.
        Dim nodAxis As TreeNode, intDataSetCount As Integer = 0

        For Each nodAxis In treeData.Nodes
            If Not (nodAxis Is Nothing) Then intDataSetCount += nodAxis.Nodes.Count
        Next nodAxis
        Return intDataSetCount
    End Function
    ' ---------------------------------------------------------------------------
    '   UpdateButtons
    ' ---------------------------------------------------------------------------

    Private Sub UpdateButtons()
        ' Recomputes button states from the tree. Add stays enabled below 10 datasets, Remove
        ' needs a dataset node, and Move Up and Move Down need a sibling on that side. The hint
        ' label shows only while the tree holds no dataset.
        Dim nodSet As TreeNode, bNode As Boolean
        Dim intCount As Integer = GetTreeViewDataSetCount()

        ' determine datasets status and enable control accordingly


        nodSet = GetSelectedDataSetNode()
        btnDataAdd.Enabled = (10 - intCount) > 0
        btnDataRemove.Enabled = (nodSet IsNot Nothing)

        bNode = False
        If nodSet IsNot Nothing Then bNode = (nodSet.PrevNode IsNot Nothing)
        btnDataMoveUp.Enabled = bNode

        bNode = False
        If nodSet IsNot Nothing Then bNode = (nodSet.NextNode IsNot Nothing)
        btnDataMoveDown.Enabled = bNode

        ' set visibility of The Add Souce Tip 
        Me.lblAddDataTip.Visible = (intCount <= 0)
    End Sub
#End Region

#Region "Lines Tab - Functions"



    ' ---------------------------------------------------------------------------
    '   InitControlLineFields
    ' ---------------------------------------------------------------------------

    Private Sub InitControlLineFields()
        ' Only the left axis's ControlLines are shown and edited. Each line is matched to its
        ' checkbox, text box and combo by LineType. The ConfigGraphLine is stored in both the text
        ' box's and the combo's Tag, which validation and StoreControlLineChanges later read back.
        Dim cfgAxis As Bribelio.DortaTra.Service.Graphs.ConfigGraphAxis
        Dim cfgLine As ConfigGraphLine
        Dim chkLine As CheckBox, txtLine As TextBox, cmbLine As Bribelio.WinForms.ImageComboBox

        If m_cfgGraph Is Nothing OrElse m_cfgGraph.Axes Is Nothing Then Exit Sub

        cfgAxis = m_cfgGraph.Axes(AxisPosition.Left)
        If cfgAxis Is Nothing OrElse cfgAxis.ControlLines Is Nothing Then Exit Sub

        For Each cfgLine In cfgAxis.ControlLines
            If cfgLine Is Nothing Then Continue For

            Select Case cfgLine.LineType
                Case ControlLineType.RedHigh
                    chkLine = chkLineAlarmHigh
                    txtLine = txtLineAlarmHigh
                    cmbLine = cmbLineAlarmHigh

                Case ControlLineType.RedLow
                    chkLine = chkLineAlarmLow
                    txtLine = txtLineAlarmLow
                    cmbLine = cmbLineAlarmLow

                Case ControlLineType.GreenNormal
                    chkLine = chkLineTarget
                    txtLine = txtLineTarget
                    cmbLine = cmbLineTarget

                Case ControlLineType.YellowHigh
                    chkLine = chkLineWarningHigh
                    txtLine = txtLineWarningHigh
                    cmbLine = cmbLineWarningHigh

                Case ControlLineType.YellowLow
                    chkLine = chkLineWarningLow
                    txtLine = txtLineWarningLow
                    cmbLine = cmbLineWarningLow

                Case Else
                    Continue For ' should never happen
            End Select

            chkLine.Checked = cfgLine.Visible

            ' The value is shown in round-trip form, so 12.345 appears as 12.345. On OK the text, not
            ' the original value, is parsed and stored.
            txtLine.MaxLength = 13
            txtLine.Text = cfgLine.LineValue.ToString("R")
            txtLine.Tag = cfgLine

            ' The combo Tag must be set before InitControlLineImageComboBox, which exits unless
            ' the Tag is a ConfigGraphLine.
            cmbLine.Tag = cfgLine
            Call InitControlLineImageComboBox(cmbLine)

        Next cfgLine

        ' enable/disable controls based on the checked values
        Call UpdateControlLineFields()
    End Sub
    ' ---------------------------------------------------------------------------
    '   UpdateControlLineFields
    ' ---------------------------------------------------------------------------

    Private Sub UpdateControlLineFields()
        ' Each line's value and style are editable only while its box is checked. Disabled fields
        ' keep their text but are skipped by validation, and StoreControlLineChanges then stores
        ' only Visible as False.
        txtLineAlarmHigh.Enabled = chkLineAlarmHigh.Checked
        cmbLineAlarmHigh.Enabled = chkLineAlarmHigh.Checked

        txtLineWarningHigh.Enabled = chkLineWarningHigh.Checked
        cmbLineWarningHigh.Enabled = chkLineWarningHigh.Checked

        txtLineTarget.Enabled = chkLineTarget.Checked
        cmbLineTarget.Enabled = chkLineTarget.Checked

        txtLineWarningLow.Enabled = chkLineWarningLow.Checked
        cmbLineWarningLow.Enabled = chkLineWarningLow.Checked

        txtLineAlarmLow.Enabled = chkLineAlarmLow.Checked
        cmbLineAlarmLow.Enabled = chkLineAlarmLow.Checked
    End Sub

    'This function forces the user to enter values for all enabled limit lines.
    'Also the Alarms level should be higher, followed by warning then target and finally
    'warning low and Alarm low which should be least of the rest. The order of priority
    'is also validated.

    ' ---------------------------------------------------------------------------
    '   ValidateControlLineFields
    ' ---------------------------------------------------------------------------

    Private Function ValidateControlLineFields() As Boolean
        ' The first pass requires every checked line to hold a number. The later blocks enforce
        ' the top-to-bottom order AlarmHigh, WarningHigh, Target, WarningLow, AlarmLow, comparing
        ' every pair of checked lines directly, so an unchecked line in the middle does not break
        ' the chain.
        If chkLineAlarmHigh.Checked AndAlso Not ValidateControlLineTextBox(txtLineAlarmHigh) Then
            Return False

        ElseIf chkLineWarningHigh.Checked AndAlso Not ValidateControlLineTextBox(txtLineWarningHigh) Then
            Return False

        ElseIf chkLineTarget.Checked AndAlso Not ValidateControlLineTextBox(txtLineTarget) Then
            Return False

        ElseIf chkLineWarningLow.Checked AndAlso Not ValidateControlLineTextBox(txtLineWarningLow) Then
            Return False

        ElseIf chkLineAlarmLow.Checked AndAlso Not ValidateControlLineTextBox(txtLineAlarmLow) Then
            Return False
        End If

        ' A high line compared with a low line must be strictly greater; all other pairs may be
        ' equal. Example: AlarmHigh 10 with WarningLow 10 fails, while Target 5 with WarningLow 5
        ' passes. Only the first failing pair is reported.
        If chkLineAlarmHigh.Checked Then
            If chkLineWarningHigh.Checked _
                    AndAlso Not ValidateControlLineIsGreater(txtLineAlarmHigh, txtLineWarningHigh, True) Then
                Return False
            ElseIf chkLineTarget.Checked _
                    AndAlso Not ValidateControlLineIsGreater(txtLineAlarmHigh, txtLineTarget, True) Then
                Return False
            ElseIf chkLineWarningLow.Checked _
                    AndAlso Not ValidateControlLineIsGreater(txtLineAlarmHigh, txtLineWarningLow, False) Then
                Return False
            ElseIf chkLineAlarmLow.Checked _
                    AndAlso Not ValidateControlLineIsGreater(txtLineAlarmHigh, txtLineAlarmLow, False) Then
                Return False
            End If
        End If

        If chkLineWarningHigh.Checked Then
            If chkLineTarget.Checked _
                    AndAlso Not ValidateControlLineIsGreater(txtLineWarningHigh, txtLineTarget, True) Then
                Return False
            ElseIf chkLineWarningLow.Checked _
                    AndAlso Not ValidateControlLineIsGreater(txtLineWarningHigh, txtLineWarningLow, False) Then
                Return False
            ElseIf chkLineAlarmLow.Checked _
                    AndAlso Not ValidateControlLineIsGreater(txtLineWarningHigh, txtLineAlarmLow, False) Then
                Return False
            End If
        End If

        If chkLineTarget.Checked Then
            If chkLineWarningLow.Checked _
                    AndAlso Not ValidateControlLineIsGreater(txtLineTarget, txtLineWarningLow, True) Then
                Return False
            ElseIf chkLineAlarmLow.Checked _
                    AndAlso Not ValidateControlLineIsGreater(txtLineTarget, txtLineAlarmLow, True) Then
                Return False
            End If
        End If

        If chkLineWarningLow.Checked AndAlso chkLineAlarmLow.Checked _
                AndAlso Not ValidateControlLineIsGreater(txtLineWarningLow, txtLineAlarmLow, True) Then
            Return False
        End If

        Return True

    End Function
    ' ---------------------------------------------------------------------------
    '   StoreControlLineChanges
    ' ---------------------------------------------------------------------------

    Private Sub StoreControlLineChanges(ByVal chkLineEnable As CheckBox, ByVal txtLineValue As TextBox, ByVal cmbLineStyle As Bribelio.WinForms.ImageComboBox)
        ' Copies one line's edits into the ConfigGraphLine held in the text box's Tag. Visible
        ' always comes from the checkbox. The parsed value, dash style and width are written only
        ' for visible lines, so unchecked lines keep their earlier value and style.
        Dim cgaLine As ConfigGraphLine
        Dim objTag As GraphLineInfo


        If chkLineEnable Is Nothing OrElse txtLineValue Is Nothing OrElse cmbLineStyle Is Nothing Then Exit Sub
        If txtLineValue.Tag Is Nothing OrElse Not (TypeOf txtLineValue.Tag Is ConfigGraphLine) Then Exit Sub

        cgaLine = DirectCast(txtLineValue.Tag, ConfigGraphLine)

        Try

            cgaLine.Visible = chkLineEnable.Checked

            If cgaLine.Visible Then
                cgaLine.LineValue = Double.Parse(txtLineValue.Text)

                If cmbLineStyle.SelectedIndex >= 0 Then
                    ' The selected entry's Tag is the GraphLineInfo that
                    ' InitControlLineImageComboBox attached, so its style and width copy over
                    ' directly.
                    objTag = DirectCast(DirectCast(cmbLineStyle.SelectedItem, Bribelio.WinForms.ImageComboBoxItem).Tag, GraphLineInfo)
                    cgaLine.LineStyle = objTag.LineStyle
                    cgaLine.LineWidth = objTag.LineWidth
                End If

            End If

        Catch excError As Exception
            ' Any exception is shown in a message box and swallowed, so the caller continues with
            ' the next line.
            Call DortaTra.WinForms.MessageBox.Show(excError.Message, MessageBoxType.Exceptional)
        End Try


    End Sub
    ' ---------------------------------------------------------------------------
    '   ValidateControlLineTextBox
    ' ---------------------------------------------------------------------------

    Private Function ValidateControlLineTextBox(ByVal txtField As TextBox) As Boolean
        ' Trims the text and writes it back. An empty value and a non-numeric value each get their
        ' own message naming the line, and both switch to the control lines tab and focus the
        ' field.
        Dim cfgLine As ConfigGraphLine
        Dim dblValue As Double

        If txtField Is Nothing Then Return False
        If txtField.Tag Is Nothing Then Return False

        cfgLine = DirectCast(txtField.Tag, ConfigGraphLine)

        txtField.Text = txtField.Text.Trim() ' Trim any spaces from the string

        If txtField.Text.Length <= 0 Then
            tabMain.SelectedTab = pgControlLines
            Call DortaTra.WinForms.MessageBox.Show(String.Format(Strings.ErrorGraphLineMustEnterValue, cfgLine.Name), MessageBoxType.Exclamation)
            txtField.Focus()
            Return False
        ElseIf Not Double.TryParse(txtField.Text, dblValue) Then
            tabMain.SelectedTab = pgControlLines
            Call DortaTra.WinForms.MessageBox.Show(String.Format(Strings.ErrorGraphLineValueNotNumeric, cfgLine.Name), MessageBoxType.Exclamation)
            txtField.Focus()
            Return False
        Else
            Return True
        End If
    End Function
    ' ---------------------------------------------------------------------------
    '   ValidateControlLineIsGreater
    ' ---------------------------------------------------------------------------

    Private Function ValidateControlLineIsGreater(ByVal txtLine1 As TextBox, ByVal txtLine2 As TextBox, ByVal bOrEqual As Boolean) As Boolean

        If txtLine1 Is Nothing OrElse txtLine2 Is Nothing Then Return False
        If txtLine1.Tag Is Nothing OrElse txtLine2.Tag Is Nothing Then Return False

        Try
            If bOrEqual Then
                ' value of line 1 must be greater than or equal to line 2

                If Double.Parse(txtLine1.Text) < Double.Parse(txtLine2.Text) Then
                    tabMain.SelectedTab = pgControlLines
                    Call DortaTra.WinForms.MessageBox.Show(String.Format(Strings.ErrorGraphLineValueNotGreaterOrEqual, DirectCast(txtLine1.Tag, ConfigGraphLine).Name, DirectCast(txtLine2.Tag, ConfigGraphLine).Name), MessageBoxType.Exclamation)
                    Return False
                End If
            Else
                If CDbl(txtLine1.Text) <= CDbl(txtLine2.Text) Then
                    ' value of line 1 must be greater than line 2
                    tabMain.SelectedTab = pgControlLines
                    Call DortaTra.WinForms.MessageBox.Show(String.Format(Strings.ErrorGraphLineValueNotGreater, DirectCast(txtLine1.Tag, ConfigGraphLine).Name, DirectCast(txtLine2.Tag, ConfigGraphLine).Name), MessageBoxType.Exclamation)
                    Return False
                End If
            End If

        Catch
            Return False
        End Try

        Return True

    End Function
#End Region

#Region "Lines Tab - Styles"


    ' ---------------------------------------------------------------------------
    '   GraphLineInfo - local class
    ' ---------------------------------------------------------------------------
    Private Class GraphLineInfo
        ''' <summary>
        ''' Immutable pair of dash style and width. It serves as the Tag of each style combo entry
        ''' and is the source from which StoreControlLineChanges copies both values.
        ''' </summary>
        Public ReadOnly LineStyle As System.Drawing.Drawing2D.DashStyle
        Public ReadOnly LineWidth As Integer

        Public Sub New(ByVal iLineStyle As DashStyle, ByVal iLineWidth As Integer)
            MyBase.New()

            Me.LineStyle = iLineStyle
            Me.LineWidth = iLineWidth

        End Sub
    End Class
    ' ---------------------------------------------------------------------------
    '   ControlLineStyles list
    Private m_colControlLineStyles As ArrayList = New ArrayList()
    ' ---------------------------------------------------------------------------
    '   InitControlLineStyles
    ' ---------------------------------------------------------------------------

    Private Sub InitControlLineStyles()
        ' Fills the shared list once with 3 dash styles times widths 1 to 6, giving 18 entries
        ' ordered Solid 1-6, Dash 1-6, Dot 1-6. Entry i has style i \ 6 and width (i Mod 6) + 1;
        ' for example, index 8 is Dash width 3. The Count guard stops a second call from appending
        ' copies that would put images and combo indices out of step.
        Dim iStyles() As DashStyle = {DashStyle.Solid, DashStyle.Dash, DashStyle.Dot}
        Dim iLineStyle As DashStyle, iLineWidth As Integer

        If m_colControlLineStyles Is Nothing Then Exit Sub
        If m_colControlLineStyles.Count > 0 Then Exit Sub
        If iStyles Is Nothing Then Exit Sub

        For Each iLineStyle In iStyles
            For iLineWidth = 1 To 6
                Call m_colControlLineStyles.Add(New GraphLineInfo(iLineStyle, iLineWidth))
            Next iLineWidth
        Next iLineStyle
    End Sub
    ' ---------------------------------------------------------------------------
    '   InitControlLineImageList
    ' ---------------------------------------------------------------------------
    Private Sub InitControlLineImageList(ByVal ilstLines As ImageList, ByVal iLineType As ControlLineType)
        ' Renders one 64 by 16 preview per style entry, in list order, so image i shows style
        ' entry i. Red is used for the alarm types, khaki for the warning types and green for
        ' everything else.
        Dim objGraphics As Graphics, objBitmap As Bitmap
        Dim objPen As Pen, iColor As Color, objStyle As GraphLineInfo

        If ilstLines Is Nothing Then Exit Sub
        If m_colControlLineStyles Is Nothing Then Exit Sub

        ' Set before any image is added, because changing these properties on a filled ImageList
        ' discards its images.
        ilstLines.ColorDepth = ColorDepth.Depth32Bit
        ilstLines.ImageSize = New Size(64, 16)

        Select Case iLineType

            Case ControlLineType.RedHigh, ControlLineType.RedLow
                iColor = Color.Red

            Case ControlLineType.YellowHigh, ControlLineType.YellowLow
                iColor = Color.Khaki

            Case Else
                iColor = Color.Green
        End Select

        For Each objStyle In m_colControlLineStyles
            If objStyle Is Nothing Then Continue For
            ' Pen width comes from the entry's LineWidth, and its dash style is applied before
            ' drawing.
            objPen = New Pen(iColor, CSng(objStyle.LineWidth))
            If objPen Is Nothing Then Continue For


            objBitmap = New Bitmap(64, 16, PixelFormat.Format32bppArgb)
            If objBitmap Is Nothing Then Continue For

            objGraphics = Graphics.FromImage(objBitmap)
            If objGraphics Is Nothing Then Continue For

            objPen.DashStyle = objStyle.LineStyle
            objGraphics.Clear(Color.White)
            ' The line runs across the middle row at y 8. White fills the rest and is registered
            ' as transparent, so only the line itself shows in the combo.
            objGraphics.DrawLine(objPen, 1, 8, 63, 8)

            ilstLines.Images.Add(objBitmap, Color.White)
            ilstLines.TransparentColor = Color.White

            objGraphics.Dispose()
            objPen.Dispose()

        Next objStyle
    End Sub
    ' ---------------------------------------------------------------------------
    '   InitControlLineImageComboBox
    ' ---------------------------------------------------------------------------

    Private Sub InitControlLineImageComboBox(ByVal cmbLines As Bribelio.WinForms.ImageComboBox)
        ' Rebuilds the combo with one entry per style. Each entry gets its list index, which
        ' equals the position of that style's preview in the image lists.
        If cmbLines Is Nothing Then Exit Sub
        If m_colControlLineStyles Is Nothing Then Exit Sub
        If cmbLines.Tag Is Nothing OrElse Not (TypeOf cmbLines.Tag Is ConfigGraphLine) Then Exit Sub

        Dim iStyleIndex As Integer, objLineStyle As GraphLineInfo, objItem As Bribelio.WinForms.ImageComboBoxItem
        Dim cfgLine As ConfigGraphLine = DirectCast(cmbLines.Tag, ConfigGraphLine)

        Call cmbLines.BeginUpdate()
        cmbLines.Items.Clear()
        For iStyleIndex = 0 To (m_colControlLineStyles.Count - 1)
            objLineStyle = DirectCast(m_colControlLineStyles.Item(iStyleIndex), GraphLineInfo)
            If objLineStyle Is Nothing Then Continue For

            objItem = New Bribelio.WinForms.ImageComboBoxItem(String.Empty, iStyleIndex)
            If objItem Is Nothing Then Continue For

            objItem.Tag = objLineStyle
            cmbLines.Items.Add(objItem)

            ' The entry whose dash style and width both match the line is selected. Example: a
            ' line stored as Dash width 3 selects index 8.
            If cfgLine.LineStyle = objLineStyle.LineStyle AndAlso cfgLine.LineWidth = objLineStyle.LineWidth Then
                cmbLines.SelectedIndex = iStyleIndex
            End If
        Next iStyleIndex

        ' When no entry matches, the first one (Solid, width 1) is selected, so OK always has a
        ' style to store.
        If cmbLines.SelectedIndex < 0 AndAlso cmbLines.Items.Count > 0 Then cmbLines.SelectedIndex = 0

        Call cmbLines.EndUpdate()
    End Sub
#End Region

#Region "Class Variables"
    ' ---------------------------------------------------------------------------
    '   m_cfgGraph Class variable
    ' ---------------------------------------------------------------------------
    Private m_cfgGraph As Bribelio.DortaTra.Service.Graphs.ConfigGraph = Nothing
#End Region

    ' ---------------------------------------------------------------------------

End Class
End Namespace
