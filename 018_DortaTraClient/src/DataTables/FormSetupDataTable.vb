Imports DortaTra.Core
Imports DortaTra.Database.DataSets
Imports DortaTra.Database.Extensions
Imports Bribelio.DortaTra.Service.DataTables
Imports DortaTra.WinForms

Namespace DataTables
''' <summary>
''' Dialog that edits the ConfigDataTable given through Config: name, owner, view rights, the data
''' sets shown as columns and the time range. Nothing in that object changes until OK passes every
''' check and the user re-authenticates.
''' </summary>
Public Class FormSetupDataTable

    ''' <summary>
    ''' The date pattern is read once, after the designer has built the controls; the field is
    ''' ReadOnly, so only this constructor can set it.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        InitializeComponent()
        ' Both static date pickers use this pattern, so they keep the culture the form was opened
        ' with.
        CultureShortDateFormat = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern
    End Sub

    Private ReadOnly CultureShortDateFormat As String

    ''' <summary>
    ''' The table being edited. Load and btnOK_Click both stop at once when it or its DataSetList is
    ''' Nothing.
    ''' </summary>
    Private m_cfgTable As ConfigDataTable = Nothing

    Public Property Config() As ConfigDataTable
        Get
            ' Must be set before the form is shown, and it is edited in place on OK.
            Return m_cfgTable
        End Get
        Set(ByVal value As ConfigDataTable)
            m_cfgTable = value
        End Set
    End Property

    ''' <summary>
    ''' Fills the General, Data and Time Range tabs from m_cfgTable in that order. UpdateButtons
    ''' runs last so the list buttons and the tip match the filled list.
    ''' </summary>
    Private Sub FormSetupDataTable_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim cfgUser As Global.Security.ConfigUser
        Dim idxItem As Integer
        Dim bIsRolling As Boolean

        ' Setting DialogResult on a modal form closes it, so the caller gets Abort and nothing can
        ' be edited.
        If m_cfgTable Is Nothing OrElse m_cfgTable.DataSetList Is Nothing Then
            Me.DialogResult = Windows.Forms.DialogResult.Abort
            Exit Sub
        End If

        ' General Tab
        txtName.MaxLength = ConfigDataTable.MaxNameLength
        txtName.Text = m_cfgTable.Name
        Me.ActiveControl = txtName

        ' Users with an empty full name are left out; the owner, else the current user, else the
        ' first user is selected.
        With cmbOwner
            .BeginUpdate()
            .Items.Clear()
            For Each cfgUser In DortaTra.Database.Database.UserServices.Items
                If cfgUser IsNot Nothing AndAlso cfgUser.NameFull.Length > 0 Then
                    idxItem = .Items.Add(cfgUser)
                    If cfgUser.UserID = m_cfgTable.OwnerID Then .SelectedIndex = idxItem
                End If
            Next cfgUser

            ' This fallback runs only when no listed user has the table's OwnerID. If IndexOf
            ' finds no match for the current user (for example, one left out for an empty full
            ' name), the first user is chosen.
            If .SelectedIndex < 0 AndAlso .Items.Count > 0 Then
                idxItem = .Items.IndexOf(DortaTra.Database.Database.UserServices.CurrentUser)
                If idxItem < 0 Then idxItem = 0
                .SelectedIndex = idxItem
            End If
            .EndUpdate()
        End With

        With cmbViewRights
            .BeginUpdate()
            .Items.Clear()
            ' Each item's Data holds the IsPublic value. Load selects by that value, and btnOK
            ' casts it back to Boolean.
            .Items.Add(New ComboBoxItem(Strings.ViewableByPrivate, False))
            .Items.Add(New ComboBoxItem(Strings.ViewableByPublic, True))
            .EndUpdate()
            .SelectedIndex = ComboBoxItem.FindItem(m_cfgTable.IsPublic, cmbViewRights)
        End With

        ' Only Admins may change owner and visibility.
        cfgUser = DortaTra.Database.Database.UserServices.CurrentUser
        ' CompareTo >= 0 admits Admin and any authority ordered above it. With no current user,
        ' both combos stay disabled but still show the stored values.
        Dim bEnableCombos As Boolean = (cfgUser IsNot Nothing) AndAlso (cfgUser.Authority.CompareTo(Global.Security.UserAuthorities.Admin) >= 0)
        cmbOwner.Enabled = bEnableCombos
        cmbViewRights.Enabled = bEnableCombos

        ' Data Tab
        chkShowInstrument.Checked = m_cfgTable.ShowInstrument
        chkShowLocation.Checked = m_cfgTable.ShowLocation
        chkShowChannel.Checked = m_cfgTable.ShowChannel

        ' A data set that no longer exists is left out, and so dropped from the saved list.
        lstData.BeginUpdate()
        lstData.Items.Clear()
        For Each itmSet As ConfigDataSetListItem In m_cfgTable.DataSetList.Items
            If itmSet IsNot Nothing AndAlso DataSetServices.Items.Item(itmSet.DataSetID) IsNot Nothing Then
                ' The text starts empty; UpdateDataSetNames fills it once all items are in, still
                ' inside BeginUpdate, so the list repaints once.
                lstData.Items.Add(New ListBoxItem(String.Empty, itmSet.DataSetID))
            End If
        Next itmSet
        UpdateDataSetNames()
        lstData.EndUpdate()

        ' Time Range Tab
        bIsRolling = (m_cfgTable.DurationType = DurationType.Rolling)

        ' Without real-time collection in the licence, the table is static.
        If (Not DortaTra.Database.Licensing.LicenseMonitor.StartupLicense.SupportsRealTimeDataCollection()) Then
            radRolling.Visible = False
            lblRollingDays.Visible = False
            cmbRollingDays.Visible = False
            lblRollingTime.Visible = False
            dtpRollingTime.Visible = False

            ' Because the radio is forced to static, pressing OK saves a rolling table as static,
            ' using the start and end pickers.
            bIsRolling = False
        End If

        radRolling.Checked = bIsRolling
        radStatic.Checked = Not bIsRolling
        ' Both handlers are called directly because assigning Checked its current value raises no
        ' CheckedChanged, which would leave the pickers' Enabled state as designed.
        radRolling_CheckedChanged(Me, System.EventArgs.Empty)
        radStatic_CheckedChanged(Me, System.EventArgs.Empty)

        With cmbRollingDays
            .BeginUpdate()
            .Items.Clear()
            ' An item's index equals its day count; more than 31 days falls back to 0.
            For idxItem = 0 To 31
                .Items.Add(idxItem)
            Next idxItem
            ' IndexOf compares the boxed day count by value. For example, a RollingDuration of
            ' 3.06:30:00 has Days = 3 and selects index 3.
            idxItem = .Items.IndexOf(m_cfgTable.RollingDuration.Days)
            If idxItem < 0 Then idxItem = 0
            .SelectedIndex = idxItem
            .MaxDropDownItems = 8
            .EndUpdate()
        End With

        ' The time pickers are pinned to 2000-01-01; their offset from it is the time of day.
        With dtpRollingTime
            ' These limits keep the picker on that single day, so subtracting 2000-01-01 in btnOK
            ' gives a span from 0 to 23:59:59.
            .MinDate = New DateTime(2000, 1, 1, 0, 0, 0)
            .MaxDate = New DateTime(2000, 1, 1, 23, 59, 59)
            ' The days go to cmbRollingDays, so only hours, minutes and seconds are set here. For
            ' example, 1.06:30:00 shows as day 1 and 06:30:00.
            .Value = New DateTime(2000, 1, 1, m_cfgTable.RollingDuration.Hours, m_cfgTable.RollingDuration.Minutes, m_cfgTable.RollingDuration.Seconds)
        End With

        With dtpStaticStartDate
            .Format = DateTimePickerFormat.Custom
            .CustomFormat = CultureShortDateFormat
            ' Only the date part goes here; the matching time picker holds the time of day, and
            ' btnOK adds the two back together.
            .Value = m_cfgTable.StartTime.Date
        End With
        dtpStaticStartTime.Value = New DateTime(2000, 1, 1, m_cfgTable.StartTime.Hour, m_cfgTable.StartTime.Minute, m_cfgTable.StartTime.Second)

        With dtpStaticEndDate
            .Format = DateTimePickerFormat.Custom
            .CustomFormat = CultureShortDateFormat
            .Value = m_cfgTable.EndTime.Date
        End With
        dtpStaticEndTime.Value = New DateTime(2000, 1, 1, m_cfgTable.EndTime.Hour, m_cfgTable.EndTime.Minute, m_cfgTable.EndTime.Second)

        UpdateButtons()
    End Sub

    ''' <summary>
    ''' CheckedChanged fires for both the radio that turns on and the one that turns off, so each
    ''' toggle refreshes both groups of controls.
    ''' </summary>
    Private Sub radStatic_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radStatic.CheckedChanged
        Dim bEnabled As Boolean = radStatic.Checked
        dtpStaticStartDate.Enabled = bEnabled
        dtpStaticStartTime.Enabled = bEnabled
        dtpStaticEndDate.Enabled = bEnabled
        dtpStaticEndTime.Enabled = bEnabled
    End Sub

    Private Sub radRolling_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radRolling.CheckedChanged
        Dim bEnabled As Boolean = radRolling.Checked
        cmbRollingDays.Enabled = bEnabled
        dtpRollingTime.Enabled = bEnabled
    End Sub

    Private Sub lstData_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstData.SelectedIndexChanged
        UpdateButtons()
    End Sub

    ''' <summary>
    ''' Using disposes the selection dialog. The new items start with empty text, as in Load, and
    ''' UpdateButtons hides the tip once the list is no longer empty.
    ''' </summary>
    Private Sub btnDataAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDataAdd.Click
        Using frmSelectDataSets As New DataSets.FormSelectDataSets()

        If frmSelectDataSets.ShowDialog() = Windows.Forms.DialogResult.OK AndAlso
           frmSelectDataSets.SelectedDataSetIDs() IsNot Nothing Then

            lstData.BeginUpdate()
            For Each idxSet As Integer In frmSelectDataSets.SelectedDataSetIDs()
                ' A set already in the list is skipped.
                If DataSetServices.Items.Item(idxSet) IsNot Nothing AndAlso ListBoxItem.FindItem(idxSet, lstData) < 0 Then
                    lstData.Items.Add(New ListBoxItem(String.Empty, idxSet))
                End If
            Next idxSet
            UpdateDataSetNames()
            lstData.EndUpdate()
            UpdateButtons()
        End If
        End Using
    End Sub

    ''' <summary>
    ''' Example: removing index 2 of 3 items leaves 2, so index 1 is selected. Removing the only
    ''' item sets -1, which clears the selection.
    ''' </summary>
    Private Sub btnDataRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDataRemove.Click
        Dim idxSel As Integer = lstData.SelectedIndex
        If idxSel < 0 Then Exit Sub

        lstData.Items.RemoveAt(idxSel)
        ' The next item is selected, or the new last one.
        If idxSel >= lstData.Items.Count Then idxSel = lstData.Items.Count - 1
        lstData.SelectedIndex = idxSel
        UpdateButtons()
    End Sub

    Private Sub btnDataMoveUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDataMoveUp.Click
        MoveSelectedDataSet(-1)
    End Sub

    Private Sub btnDataMoveDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDataMoveDown.Click
        MoveSelectedDataSet(1)
    End Sub

    Private Sub chkShowName_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkShowInstrument.CheckedChanged, chkShowLocation.CheckedChanged, chkShowChannel.CheckedChanged
        UpdateDataSetNames()
    End Sub

    ''' <summary>
    ''' The checks run in tab order: name, owner, name uniqueness for that owner, view rights, then
    ''' the time range. Each failure switches to its tab, focuses the control and shows a message.
    ''' m_cfgTable changes only after every check passes and re-authentication succeeds.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' btnOK carries no DialogResult (Mono would close on it); every early exit keeps the dialog open.
        Me.DialogResult = System.Windows.Forms.DialogResult.None

        Dim dtmStart As Date, dtmEnd As Date, spnDuration As TimeSpan
        Dim idxOwner As Integer, idxItem As Integer
        Dim bIsPublic As Boolean, bIsRolling As Boolean

        If m_cfgTable Is Nothing OrElse m_cfgTable.DataSetList Is Nothing Then Exit Sub

        btnOK.Focus()
        ' Trimming makes a name of only spaces count as empty, and the trimmed text is what gets
        ' saved.
        txtName.Text = Trim(txtName.Text)

        If txtName.Text.Length <= 0 Then
            tabMain.SelectedTab = pgGeneral
            txtName.Focus()
            MessageBox.Show(Strings.ErrorDataTableMustEnterName, MessageBoxType.Exclamation)
            Exit Sub
        End If

        If cmbOwner.SelectedIndex < 0 Then
            tabMain.SelectedTab = pgGeneral
            cmbOwner.Focus()
            MessageBox.Show(Strings.ErrorDataTableMustSelectOwner, MessageBoxType.Exclamation)
            Exit Sub
        End If
        ' The owner is looked up again because the user may have been removed since Load filled
        ' the combo.
        idxOwner = DirectCast(cmbOwner.SelectedItem, Global.Security.ConfigUser).UserID
        If DortaTra.Database.Database.UserServices.Items.Item(idxOwner) Is Nothing Then
            tabMain.SelectedTab = pgGeneral
            cmbOwner.Focus()
            MessageBox.Show(Strings.ErrorDataTableOwnerDoesntExist, MessageBoxType.Error)
            Exit Sub
        End If
        ' A new table has no ID of its own to skip yet.
        If Not DataTableServices.IsNameUnique(txtName.Text, idxOwner, If(m_cfgTable.IsNew, -1, m_cfgTable.DataTableID)) Then
            tabMain.SelectedTab = pgGeneral
            txtName.Focus()
            MessageBox.Show(Strings.ErrorDataTableNameAndOwnerNotUnique, MessageBoxType.Exclamation)
            Exit Sub
        End If

        If cmbViewRights.SelectedIndex < 0 Then
            tabMain.SelectedTab = pgGeneral
            cmbViewRights.Focus()
            MessageBox.Show(Strings.ErrorDataTableMustSelectViewRights, MessageBoxType.Exclamation)
            Exit Sub
        End If
        bIsPublic = DirectCast(DirectCast(cmbViewRights.SelectedItem, ComboBoxItem).Data, Boolean)

        bIsRolling = radRolling.Checked
        If bIsRolling Then
            ' Example: a picker at 06:30:00 with 2 days selected gives a duration of 2.06:30:00.
            ' With no day selected, only the time part is used.
            spnDuration = dtpRollingTime.Value.Subtract(New DateTime(2000, 1, 1))
            If cmbRollingDays.SelectedItem IsNot Nothing Then
                spnDuration = spnDuration.Add(New TimeSpan(DirectCast(cmbRollingDays.SelectedItem, Integer), 0, 0, 0))
            End If
        Else
            ' The date comes from one picker and the time-of-day offset from the other; 15 March
            ' with 08:00:00 gives 15 March 08:00. Rolling mode skips the order check below.
            dtmStart = dtpStaticStartDate.Value.Date.Add(dtpStaticStartTime.Value.Subtract(New DateTime(2000, 1, 1)))
            dtmEnd = dtpStaticEndDate.Value.Date.Add(dtpStaticEndTime.Value.Subtract(New DateTime(2000, 1, 1)))

            ' An end equal to the start is refused as well.
            If dtmStart >= dtmEnd Then
                tabMain.SelectedTab = pgTimeRange
                If dtpStaticStartDate.Enabled Then dtpStaticStartDate.Focus()
                MessageBox.Show(Strings.ErrorDataTableStaticStartGreaterThanEnd, MessageBoxType.Exclamation)
                Exit Sub
            End If
        End If

        ' A refusal leaves the config untouched and the dialog open.
        If Not Security.SecurityWindowServices.AuthenticateCurrentUser() Then Exit Sub

        ' The list items are matched to the list box by position: existing items are rewritten,
        ' missing ones created, surplus ones removed.
        Dim colItems As ConfigDataSetListItemCollection = m_cfgTable.DataSetList.Items
        ' Example: with 3 list entries and 5 stored items, the first 3 are rewritten and the last
        ' 2 removed. With 4 entries and 2 items, 2 are rewritten and 2 are created with DataOrder
        ' 2 and 3.
        For idxItem = 0 To (lstData.Items.Count - 1)
            Dim idxSet As Integer = DirectCast(DirectCast(lstData.Items(idxItem), ListBoxItem).Data, Integer)

            If idxItem >= colItems.Count Then
                colItems.Add(New ConfigDataSetListItem(m_cfgTable.DataSetList.ListID, -1, idxSet, CShort(idxItem), Nothing, Nothing))
            Else
                colItems(idxItem).DataSetID = idxSet
                colItems(idxItem).DataOrder = CShort(idxItem)
            End If
        Next idxItem
        While colItems.Count > lstData.Items.Count
            colItems.RemoveAt(colItems.Count - 1)
            ' Only removals set WasModified here; rewritten and added items are changed through
            ' their own properties.
            m_cfgTable.WasModified = True
        End While

        m_cfgTable.Name = txtName.Text
        m_cfgTable.OwnerID = idxOwner
        m_cfgTable.IsPublic = bIsPublic

        ' Only the chosen mode's fields are overwritten.
        If bIsRolling Then
            m_cfgTable.DurationType = DurationType.Rolling
            m_cfgTable.RollingDuration = spnDuration
        Else
            m_cfgTable.DurationType = DurationType.Static
            m_cfgTable.StartTime = dtmStart
            m_cfgTable.EndTime = dtmEnd
        End If

        m_cfgTable.ShowInstrument = chkShowInstrument.Checked
        m_cfgTable.ShowLocation = chkShowLocation.Checked
        m_cfgTable.ShowChannel = chkShowChannel.Checked

        ' OK is set last, so the dialog closes only after every field has been written.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

    ''' <summary>
    ''' Example: the item at index 2 with offset -1 moves to index 1. Moving the top item up or the
    ''' bottom item down leaves the list unchanged. Setting SelectedIndex raises
    ''' SelectedIndexChanged, which calls UpdateButtons.
    ''' </summary>
    Private Sub MoveSelectedDataSet(ByVal iOffset As Integer)
        Dim idxSel As Integer = lstData.SelectedIndex
        Dim idxNew As Integer = idxSel + iOffset
        If idxSel < 0 OrElse idxNew < 0 OrElse idxNew >= lstData.Items.Count Then Exit Sub

        Dim item As Object = lstData.Items(idxSel)
        lstData.Items.RemoveAt(idxSel)
        lstData.Items.Insert(idxNew, item)
        lstData.SelectedIndex = idxNew
    End Sub

    ''' <summary>
    ''' Names each data set with the instrument, location and channel as the check boxes say.
    ''' </summary>
    Private Sub UpdateDataSetNames()
        For idxItem As Integer = 0 To (lstData.Items.Count - 1)
            Dim item As ListBoxItem = DirectCast(lstData.Items(idxItem), ListBoxItem)
            ' An item whose data set no longer exists keeps its current text.
            Dim cfgSet As DataStructures.DataSets.ConfigDataSet = DataSetServices.Items.Item(DirectCast(item.Data, Integer))
            If cfgSet IsNot Nothing Then
                Dim strName As String = cfgSet.Name(chkShowInstrument.Checked, chkShowLocation.Checked, chkShowChannel.Checked, True)
                ' Reassigning the item makes the list box repaint its new text.
                If Not strName.Equals(item.Name) Then
                    item.Name = strName
                    lstData.Items(idxItem) = item
                End If
            End If
        Next idxItem
    End Sub

    ''' <summary>
    ''' Up needs an item above the selection and Down one below it. With 4 items and index 3
    ''' selected, Down is disabled. The tip shows only while the list is empty.
    ''' </summary>
    Private Sub UpdateButtons()
        Dim idxSel As Integer = lstData.SelectedIndex
        btnDataRemove.Enabled = (idxSel >= 0)
        btnDataMoveUp.Enabled = (idxSel > 0)
        btnDataMoveDown.Enabled = (idxSel >= 0) AndAlso (idxSel < lstData.Items.Count - 1)
        lblAddDataTip.Visible = (lstData.Items.Count <= 0)
    End Sub

End Class
End Namespace
