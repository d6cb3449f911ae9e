' A dialog for choosing configured data sets: candidates from the active data-set collection are
' filtered by room, instrument, location, data type and particle sub-type, copied into a selected
' list, and on OK returned as data-set IDs. Load fills every filter combo, then turns on
' m_bUpdateList and builds the candidate list once. After that, each filter change re-runs
' UpdateListDataSet, which rebuilds lstDataSets from the snapshot taken at Load. Add merges into
' lstSelected; OK checks the count against MaxSelection and writes IDs that SelectedDataSetIDs
' reads. MaxSelection must be set before the form loads, because Load builds the limit label from
' it.
Imports DortaTra.Database.Extensions
Imports DortaTra.DataStructures.DataSets
Imports DortaTra.Database.Services
Imports DortaTra.WinForms

Namespace DataSets
Public Class FormSelectDataSets

#Region " Private Variables "
 
    ''' <summary>
    ''' A value of zero or less means no limit; both the Load label and the OK check treat it that
    ''' way.
    ''' </summary>
    Private m_iMaxSelect As Integer = -1
    ''' <summary>
    ''' Stays False while Load is filling the combos, so the SelectedIndexChanged events raised by
    ''' Clear and by setting SelectedIndex do not rebuild the candidate list from half-filled
    ''' filters.
    ''' </summary>
    Private m_bUpdateList As Boolean = False
    ''' <summary>
    ''' Reset to Nothing at Load and filled only by a successful OK, so a cancelled dialog returns
    ''' Nothing from SelectedDataSetIDs.
    ''' </summary>
    Private m_lstDataSetIDs() As Integer

    ''' <summary>
    ''' A snapshot taken at Load; the instrument, location, data type and sub-type combos and every
    ''' filter pass all read from this same collection.
    ''' </summary>
    Private m_colActiveDataSets As DortaTra.Database.DataSets.ReadOnlyConfigDataSetCollection
#End Region

#Region " Private Constants "
    ''' <summary>
    ''' -2 marks the "All" entry in the integer-valued combos, so no real instrument, location or
    ''' room ID may be -2 or it would be read as "All".
    ''' </summary>
    Private Const SEL_INSTRUMENT_ALL As Integer = -2
    Private Const SEL_LOCATION_ALL As Integer = -2
    Private Const SEL_ROOM_ALL As Integer = -2
#End Region

#Region " Form Control "
    '----------------------------
    '***  FORM EVENTS  ***
    '----------------------------
    Private Sub FormSelectDataSets_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim colTypes As New Bribelio.Core.Collections.SortedSet(Of DataType)
        Dim configDataSet As ConfigDataSet

        Cursor = Cursors.WaitCursor

        ' Reset here as well as at declaration, so a form that is loaded again also suppresses
        ' list rebuilds until all combos are ready.
        m_bUpdateList = False

        m_colActiveDataSets = DortaTra.Database.DataSets.DataSetServices.Items

        lstSelected.Items.Clear()
        m_lstDataSetIDs = Nothing

        cmbInstrument.BeginUpdate()
        cmbInstrument.Items.Clear()                 
        Dim instrument As DataStructures.Instrumentation.Devices.ConfigInstrument
        Dim textAll As String = Core.Strings.DataSetSelectAll
        ' Items.Add returns the new index (0 right after Clear), so "All" becomes both the first
        ' entry and the selected one.
        cmbInstrument.SelectedIndex = cmbInstrument.Items.Add(New ComboBoxItem(textAll, SEL_INSTRUMENT_ALL))
        For Each configDataSet In m_colActiveDataSets
            instrument = DortaTra.Database.Instrumentation.Devices.InstrumentServices.Items(configDataSet.InstrumentID)
            ' FindItem keeps one entry per instrument even when several data sets share it; data
            ' sets whose instrument is not found add nothing.
            If (instrument IsNot Nothing) AndAlso (ComboBoxItem.FindItem(instrument.InstrumentID, cmbInstrument) < 0) Then
                cmbInstrument.Items.Add(New ComboBoxItem(instrument.Name, instrument.InstrumentID))
            End If
        Next
        cmbInstrument.EndUpdate()

        RoomComboBox.BeginUpdate()
        RoomComboBox.Items.Clear()
        textAll = Core.Strings.DataSetSelectAll
        ' Unlike instruments and locations, rooms come from the full room list, not only from
        ' rooms used by active data sets.
        RoomComboBox.SelectedIndex = RoomComboBox.Items.Add(New ComboBoxItem(textAll, SEL_ROOM_ALL))
        For Each room As LorledorRoom In DortaTra.Database.Locations.LocationServices.Rooms
            RoomComboBox.Items.Add(New ComboBoxItem(room.RoomName, room.RoomId))
        Next
        RoomComboBox.EndUpdate()

        'update location combo box
        UpdateLocationComboBox()

        cmbDataType.BeginUpdate()
        cmbDataType.Items.Clear()

        textAll = Core.Strings.DataSetSelectAll
        ' The "All" entry carries a DataType with an empty type string, and UpdateListDataSet
        ' treats an empty TypeString as no data-type filter.
        cmbDataType.SelectedIndex = cmbDataType.Items.Add(New ComboBoxItem(textAll, New DataType(String.Empty)))
        Dim dtype As DataType
        For Each configDataSet In m_colActiveDataSets
            dtype = configDataSet.DataType
            ' Particle families collapse into one entry per family label; for example,
            ' particle-count sets at two sizes give a single "particle counts" entry, whose stored
            ' DataType is the first such set's type. Filtering then tests only the family
            ' predicate.
            If dtype.IsParticleCount Then
                textAll = Core.Strings.DataSetSelectParticleCounts
            ElseIf configDataSet.DataType.IsNormalizedParticleCount Then
                textAll = Core.Strings.DataSetSelectParticleNormalized
            ElseIf configDataSet.DataType.IsDifferentialParticleCount Then
                textAll = Core.Strings.DataSetSelectParticleDifferential
            ElseIf configDataSet.DataType.IsIAQMassConcentration Then
                textAll = Core.Strings.DataSetSelectParticleIAQ
            ElseIf configDataSet.DataType.IsSummationParticleCount Then
                textAll = Core.Strings.DataSetSelectParticleSummationCounts
            Else
                textAll = configDataSet.DataType.Name
            End If

            ' A type with an empty name gets no entry.
            If textAll.Length > 0 Then
                dtype = configDataSet.DataType
                ' Duplicates are detected by display text, so distinct types that share a label
                ' appear once.
                If dtype.IsSelectable AndAlso configDataSet.DataType.IsUserEnable AndAlso (cmbDataType.FindStringExact(textAll) < 0) Then
                    cmbDataType.Items.Add(New ComboBoxItem(textAll, configDataSet.DataType))
                End If
            End If
        Next
        cmbDataType.EndUpdate()

        cmbSubType.BeginUpdate()
        cmbSubType.Items.Clear()
        textAll = Core.Strings.DataSetSelectAll
        cmbSubType.SelectedIndex = cmbSubType.Items.Add(New ComboBoxItem(textAll, New DataType(String.Empty)))
        Dim type As DataType
        ' Only particle-count sets contribute sub-types; each is rebuilt from its particle size
        ' alone, so variants of the same size map to one type, collected in the sorted set before
        ' being added.
        For Each configDataSet In m_colActiveDataSets
            type = configDataSet.DataType
            If type.IsParticleCount Then
                type = DataType.CreateAirborneParticleCountType(type.ToParticleSize)
                colTypes.Add(type)
            End If
        Next
        For Each type In colTypes
            cmbSubType.Items.Add(New ComboBoxItem(type.Name, type))
        Next
        cmbSubType.EndUpdate()

        ' Shows or hides the sub-type combo to match the data type selected above ("All" at this
        ' point).
        UpdateListSubType()

        ' For example, MaxSelection 5 shows "5" in the label; 0 or -1 shows the unlimited text.
        If m_iMaxSelect > 0 Then
            textAll = m_iMaxSelect.ToString
        Else
            textAll = Core.Strings.DataSetSelectUnlimited

        End If
        textAll = String.Format(Core.Strings.DataSetSelectMax, textAll)
        lblMaxSelect.Text = textAll

        ' Enabled only now that every combo holds its final items, followed by a single rebuild.
        m_bUpdateList = True
        UpdateListDataSet()

        Cursor = Cursors.Default

    End Sub

    '----------------------------
    '***  COMBO BOX EVENTS  ***
    '----------------------------

    Private Sub cmbInstrument_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbInstrument.SelectedIndexChanged
        ' Instrument and location changes also re-check sub-type visibility, although visibility
        ' depends only on the data-type combo.
        UpdateListSubType()
        UpdateListDataSet()
    End Sub

    Private Sub cmbLocation_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbLocation.SelectedIndexChanged
        UpdateListSubType()
        UpdateListDataSet()
    End Sub

    Private Sub SelectedRoomChanged(sender As Object, e As EventArgs) Handles RoomComboBox.SelectedValueChanged
        ' The location combo is rebuilt with the same entries whatever the room, and its selection
        ' returns to "All"; setting that index can itself raise the location handler's rebuild
        ' before the one below.
        UpdateLocationComboBox()
        UpdateListDataSet()
    End Sub

    Private Sub cmbDataType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbDataType.SelectedIndexChanged
        UpdateListSubType()
        UpdateListDataSet()
    End Sub

    Private Sub cmbSubType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbSubType.SelectedIndexChanged
        UpdateListDataSet()
    End Sub

    '----------------------------
    '***  LIST BOX EVENTS  ***
    '----------------------------
    Private Sub lstDataSets_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstDataSets.SelectedIndexChanged
        UpdateButtons()
    End Sub

    Private Sub lstSelected_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstSelected.SelectedIndexChanged
        UpdateButtons()
    End Sub

    Private Sub lstDataSets_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstDataSets.DoubleClick
        ' A double-click adds whatever is currently selected in the candidate list, exactly as the
        ' Add button does.
        btnAdd_Click(sender, e)
    End Sub

    '----------------------------
    '***  BUTTON EVENTS  ***
    '----------------------------
    Private Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.Click

        ' Remembers the highlighted rows of lstSelected so they can be re-selected after the list
        ' is rebuilt.
        Dim arrSelected As New List(Of FormConfigDataSetWrapper)
        Dim colNew As New Bribelio.Core.Collections.SortedSet(Of FormConfigDataSetWrapper)
        Dim cds As FormConfigDataSetWrapper

        If (lstDataSets.SelectedItems.Count <= 0) Then
            Exit Sub
        End If

        ' New and already-chosen wrappers go into one sorted set, so the rebuilt list comes out in
        ' order, with duplicates collapsed according to the wrapper's comparison.
        For Each cds In lstDataSets.SelectedItems
            colNew.Add(cds)
        Next

        For Each cds In lstSelected.Items
            colNew.Add(cds)
        Next

        For Each cds In lstSelected.SelectedItems
            arrSelected.Add(cds)
        Next

        lstSelected.BeginUpdate()
        lstSelected.Items.Clear()
        Dim mode As SelectionMode = lstSelected.SelectionMode
        ' Selection is switched off while items are added, then the previous mode is restored
        ' before re-selecting.
        lstSelected.SelectionMode = SelectionMode.None

        For Each cds In colNew
            lstSelected.Items.Add(cds)
        Next

        lstSelected.SelectionMode = mode
        For Each cds In arrSelected
            ' Only rows that were highlighted before stay highlighted; newly added rows stay
            ' unselected.
            lstSelected.SelectedItems.Add(cds)
        Next

        lstSelected.EndUpdate()
        UpdateButtons()

    End Sub

    Private Sub btnRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemove.Click

        ' SelectedIndex is the lowest selected index. For example, with items 0–4 and rows 1 and 3
        ' selected, both are removed and row 1, now the former item 2, gets the selection.
        Dim iTopSelIdx As Integer = lstSelected.SelectedIndex
        Dim iTotal As Integer
        Dim ctr As Integer

        lstSelected.BeginUpdate()

        iTotal = lstSelected.SelectedItems.Count

        ' Walking backwards keeps the indexes not yet visited valid after RemoveAt, and the loop
        ' stops once the counted selected rows are all gone.
        For ctr = lstSelected.Items.Count - 1 To 0 Step -1
            If lstSelected.GetSelected(ctr) Then
                lstSelected.Items.RemoveAt(ctr)
                iTotal -= 1
                If iTotal <= 0 Then
                    Exit For
                End If
            End If
        Next ctr

        lstSelected.EndUpdate()

        ' If the removal leaves fewer items than the old index, the last remaining item is
        ' selected instead.
        If lstSelected.Items.Count > 0 Then
            If lstSelected.Items.Count <= iTopSelIdx Then
                iTopSelIdx = lstSelected.Items.Count - 1
            End If
            lstSelected.SetSelected(iTopSelIdx, True)
        End If

        UpdateButtons()

    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click

        ' None keeps the dialog open when validation fails (btnOK carries no DialogResult: Mono
        ' would close on it); only the success path sets OK.
        DialogResult = DialogResult.None

        ' An empty list leaves the dialog open with no message; UpdateButtons keeps OK disabled in
        ' that case anyway.
        If lstSelected.Items.Count > 0 Then
            ' For example, MaxSelection 3 with 4 chosen shows the warning and keeps the dialog
            ' open; a limit of zero or less skips this check.
            If (m_iMaxSelect > 0) AndAlso (lstSelected.Items.Count > m_iMaxSelect) Then
                MessageBox.Show(String.Format(Core.Strings.ErrorDataSetSelectedTooMany, m_iMaxSelect.ToString), MessageBoxType.Warning)
            Else
                ' IDs are stored in list order, which is the sorted order produced by Add.
                ReDim m_lstDataSetIDs(lstSelected.Items.Count - 1)

                Dim ctr As Integer
                For ctr = 0 To lstSelected.Items.Count - 1
                    m_lstDataSetIDs(ctr) = DirectCast(lstSelected.Items(ctr), FormConfigDataSetWrapper).ConfigDataSet.DataSetID
                Next ctr
                DialogResult = DialogResult.OK
            End If
        End If

    End Sub

#End Region

#Region " Form Functions "
    ''' <summary>
    ''' Called after every change to either list, so the buttons always match the current selection
    ''' and contents.
    ''' </summary>
    Private Sub UpdateButtons()
        btnAdd.Enabled = lstDataSets.SelectedItems.Count > 0
        btnRemove.Enabled = lstSelected.SelectedItems.Count > 0
        btnOK.Enabled = lstSelected.Items.Count > 0
    End Sub

    Private Sub UpdateListSubType()


        Dim cmbItem As ComboBoxItem
        ' Starts from an empty type so that having no data-type selection counts as non-particle.
        Dim datype As DataType = New DataType(String.Empty)

        Dim index As Integer = cmbDataType.SelectedIndex
        If index >= 0 Then
            cmbItem = DirectCast(cmbDataType.Items(index), ComboBoxItem)
            If cmbItem IsNot Nothing Then
                datype = DirectCast(cmbItem.Data, DataType)
            End If
        End If

        ' The sub-type combo is shown only for particle types; UpdateListDataSet ignores it while
        ' hidden.
        Dim bEnable As Boolean = datype.IsParticle()
        lblSubType.Visible = bEnable
        cmbSubType.Visible = bEnable
    End Sub

    ''' <summary>
    ''' Lists only locations used by active data sets, one entry per ID, and always returns the
    ''' selection to "All".
    ''' </summary>
    Private Sub UpdateLocationComboBox()
        cmbLocation.BeginUpdate()
        cmbLocation.Items.Clear()
        Dim textAll As String = Core.Strings.DataSetSelectAll
        cmbLocation.SelectedIndex = cmbLocation.Items.Add(New ComboBoxItem(textAll, SEL_LOCATION_ALL))

        For Each configDataSet As ConfigDataSet In m_colActiveDataSets
            Dim cfgLocation As DataStructures.Locations.ConfigLocation = DortaTra.Database.Locations.LocationServices.Items(configDataSet.LocationID)
            If (cfgLocation IsNot Nothing) AndAlso (ComboBoxItem.FindItem(cfgLocation.ID, cmbLocation) < 0) Then
                cmbLocation.Items.Add(New ComboBoxItem(cfgLocation.NameLong, cfgLocation.ID))
            End If
        Next
        cmbLocation.EndUpdate()
    End Sub

    Private Sub UpdateListDataSet()
        Dim lstSearch As New List(Of ConfigDataSet)

        ' Skipped during Load until every combo is filled.
        If Not m_bUpdateList Then
            Exit Sub
        End If

        '
        ' get data filter values
        '

        Dim filterRoom As Integer = SEL_ROOM_ALL
        'room
        Dim selectedItemIndex As Integer = RoomComboBox.SelectedIndex
        If selectedItemIndex >= 0 Then
            Dim cmbItem As ComboBoxItem = DirectCast(RoomComboBox.Items(selectedItemIndex), ComboBoxItem)
            If cmbItem IsNot Nothing Then
                ' Integer combos store either a real ID or the -2 "All" sentinel in Data.
                filterRoom = DirectCast(cmbItem.Data, Int32)
            End If
        End If

        Dim filterInstrument As Integer = SEL_INSTRUMENT_ALL
        selectedItemIndex = cmbInstrument.SelectedIndex
        If selectedItemIndex >= 0 Then
            Dim cmbItem As ComboBoxItem = DirectCast(cmbInstrument.Items(selectedItemIndex), ComboBoxItem)
            If cmbItem IsNot Nothing Then
                filterInstrument = DirectCast(cmbItem.Data, Int32)
            End If
        End If

        Dim filterLocation As Integer = SEL_LOCATION_ALL
        selectedItemIndex = cmbLocation.SelectedIndex
        If selectedItemIndex >= 0 Then
            Dim cmbItem As ComboBoxItem = DirectCast(cmbLocation.Items(selectedItemIndex), ComboBoxItem)
            If cmbItem IsNot Nothing Then
                filterLocation = DirectCast(cmbItem.Data, Int32)
            End If
        End If

        Dim filterDataType As DataType = DataTypes.None
        selectedItemIndex = cmbDataType.SelectedIndex
        If selectedItemIndex >= 0 Then
            Dim cmbItem As ComboBoxItem = DirectCast(cmbDataType.Items(selectedItemIndex), ComboBoxItem)
            If cmbItem IsNot Nothing Then
                filterDataType = DirectCast(cmbItem.Data, DataType)
            End If
        End If

        ' Read only while the combo is visible, so a sub-type left selected is ignored once a
        ' non-particle data type is chosen.
        Dim filterSubType As DataType = DataTypes.None
        If cmbSubType.Visible Then
            selectedItemIndex = cmbSubType.SelectedIndex
            If selectedItemIndex >= 0 Then
                Dim cmbItem As ComboBoxItem = DirectCast(cmbSubType.Items(selectedItemIndex), ComboBoxItem)
                If cmbItem IsNot Nothing Then
                    filterSubType = DirectCast(cmbItem.Data, DataType)
                End If
            End If
        End If

        For Each configDataSet As ConfigDataSet In m_colActiveDataSets

            If (configDataSet IsNot Nothing) Then

                ' The same selectable and user-enabled rule used to fill the data-type combo.
                If configDataSet.DataType.IsSelectable AndAlso configDataSet.DataType.IsUserEnable Then

                    ' Room matches go through the data set's location RoomNumber. For a particle
                    ' family, membership uses that family's predicate, and any other type needs
                    ' exact equality; for example, a particle-count filter accepts every
                    ' particle-count set, and the sub-type then narrows by size.
                    If (filterRoom = SEL_ROOM_ALL OrElse filterRoom = DortaTra.Database.Locations.LocationServices.Items(configDataSet.LocationID).RoomNumber) AndAlso
                       (filterInstrument = SEL_INSTRUMENT_ALL OrElse filterInstrument = configDataSet.InstrumentID) AndAlso
                       (filterLocation = SEL_LOCATION_ALL OrElse filterLocation = configDataSet.LocationID) AndAlso
                       (filterDataType.TypeString.Length <= 0 OrElse
                        If(filterDataType.IsParticleCount, configDataSet.DataType.IsParticleCount,
                        If(filterDataType.IsNormalizedParticleCount, configDataSet.DataType.IsNormalizedParticleCount,
                        If(filterDataType.IsDifferentialParticleCount, configDataSet.DataType.IsDifferentialParticleCount,
                        If(filterDataType.IsIAQMassConcentration, configDataSet.DataType.IsIAQMassConcentration,
                        If(filterDataType.IsSummationParticleCount, configDataSet.DataType.IsSummationParticleCount,
                        filterDataType.Equals(configDataSet.DataType))))))) AndAlso
                       (filterSubType.TypeString.Length <= 0 OrElse
                        DataType.CreateAirborneParticleCountType(configDataSet.DataType.ToParticleSize).Equals(filterSubType)) Then

                        lstSearch.Add(configDataSet)
                    End If
                End If
            End If

        Next configDataSet

        ' Uses ConfigDataSet's default ordering.
        lstSearch.Sort()

        lstDataSets.BeginUpdate()
        lstDataSets.Items.Clear()

        Dim mode As SelectionMode = lstDataSets.SelectionMode
        lstDataSets.SelectionMode = SelectionMode.None
        For Each configDataSet As ConfigDataSet In lstSearch
            lstDataSets.Items().Add(New FormConfigDataSetWrapper(configDataSet))
        Next
        lstDataSets.SelectionMode = mode

        lstDataSets.EndUpdate()

        If lstDataSets.Items.Count > 0 Then
            ' The first candidate is pre-selected so Add works at once.
            lstDataSets.SetSelected(0, True)
        End If

        UpdateButtons()
    End Sub

    ''' <summary>
    ''' Read at Load for the label and again at OK, so it has to be set before the dialog is shown.
    ''' </summary>
    Public Property MaxSelection() As Integer
        Get
            Return m_iMaxSelect
        End Get
        Set(ByVal value As Integer)
            m_iMaxSelect = value
        End Set
    End Property

    ''' <summary>
    ''' Returns Nothing unless OK succeeded since the last Load.
    ''' </summary>
    Public Function SelectedDataSetIDs() As Integer()
        Return m_lstDataSetIDs
    End Function

#End Region

End Class
End Namespace
