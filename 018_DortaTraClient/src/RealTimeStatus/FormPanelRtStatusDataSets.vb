' Shows a filter panel with four combo boxes (alarm group, location, instrument and data type) and
' reports each selection change to the host through the Filter...Selected events. Load fills every
' list from the service collections, then subscribes to the services' shared events so that later
' additions, renames and removals keep the lists in step. Disposed removes exactly those handlers.
' The Filter... properties read and set the current selections. Each list stores its filter value
' in ComboBoxItem.Data, and the properties, change handlers and service handlers all read it back
' by casting.
Imports DortaTra.Core
Imports DortaTra.Database
Imports DortaTra.Database.Extensions
Imports DortaTra.DataStructures
Imports DortaTra.WinForms
Imports Strings = DortaTra.Core.Strings

Namespace RealTimeStatus
''' <remarks>
''' Left the class name unchanged for compatibility with older software
''' </remarks>
Public Class FormPanelRtStatusDataSets
    Implements Viewing.IFormPanel

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Never returns Nothing: if nothing usable is selected, the result is a newly built default
    ''' filter. Otherwise it is the Clone of the filter stored in the selected entry, not that
    ''' stored object itself.
    ''' </summary>
    Public Property FilterAlarmGroup As RtStatusAlarmGroupFilter
        Get
            Dim FilterAlarmGroupOut As New RtStatusAlarmGroupFilter

            If cmbFilterAlarmGroup.SelectedIndex >= 0 Then
                Dim item As ComboBoxItem = cmbFilterAlarmGroup.SelectedItem
                If item IsNot Nothing Then
                    If item.Data IsNot Nothing Then
                        FilterAlarmGroupOut = DirectCast(item.Data, RtStatusAlarmGroupFilter)
                        FilterAlarmGroupOut = DirectCast(FilterAlarmGroupOut.Clone, RtStatusAlarmGroupFilter)
                    End If
                End If
            End If

            Return FilterAlarmGroupOut
        End Get

        Set(value As RtStatusAlarmGroupFilter)
            ' FindItem gives a negative index when no entry matches. In that case the selection is
            ' left as it was and no event is raised.
            Dim index As Int32 = ComboBoxItem.FindItem(value, cmbFilterAlarmGroup)
            If index >= 0 Then
                cmbFilterAlarmGroup.SelectedIndex = index
            End If
        End Set
    End Property

    ''' <summary>
    ''' A result of Nothing means "no location filter". This covers both no selection and the "all"
    ''' entry, whose Data is Nothing.
    ''' </summary>
    Public Property FilterLocation As DataStructures.Locations.ConfigLocation

        Get
            Dim location As DataStructures.Locations.ConfigLocation

            If cmbFilterLocation.SelectedIndex < 0 Then
                location = Nothing
            Else
                Dim item As ComboBoxItem = cmbFilterLocation.SelectedItem
                If item Is Nothing Then
                    location = Nothing
                Else
                    If item.Data Is Nothing Then
                        location = Nothing
                    Else
                        location = DirectCast((item.Data), DataStructures.Locations.ConfigLocation)
                    End If
                End If
            End If

            Return location
        End Get

        Set(value As DataStructures.Locations.ConfigLocation)
            ' Changing SelectedIndex raises SelectedIndexChanged, so setting a different location
            ' also raises FilterLocationSelected.
            Dim index As Int32 = ComboBoxItem.FindItem(value, cmbFilterLocation)
            If index >= 0 Then
                cmbFilterLocation.SelectedIndex = index
            End If
        End Set
    End Property

    ''' <summary>
    ''' As with FilterLocation, Nothing stands for the "all" entry or for no selection, and the
    ''' setter does nothing when the instrument is not listed.
    ''' </summary>
    Public Property FilterInstrument As DataStructures.Instrumentation.Devices.ConfigInstrument

        Get
            Dim inst As DataStructures.Instrumentation.Devices.ConfigInstrument

            If cmbFilterInstrument.SelectedIndex < 0 Then
                inst = Nothing
            Else
                Dim item As ComboBoxItem = cmbFilterInstrument.SelectedItem
                If item Is Nothing Then
                    inst = Nothing
                Else
                    If item.Data Is Nothing Then
                        inst = Nothing
                    Else
                        inst = DirectCast(item.Data, DataStructures.Instrumentation.Devices.ConfigInstrument)
                    End If
                End If
            End If

            Return inst
        End Get

        Set(value As DataStructures.Instrumentation.Devices.ConfigInstrument)
            Dim index As Int32 = ComboBoxItem.FindItem(value, cmbFilterInstrument)
            If index >= 0 Then
                cmbFilterInstrument.SelectedIndex = index
            End If
        End Set
    End Property

    ''' <summary>
    ''' The getter never returns Nothing. Both the "all" entry and an empty selection map to
    ''' DataTypes.None.
    ''' </summary>
    Public Property FilterDataType As DataStructures.DataSets.DataType

        Get
            Dim dataType As DataStructures.DataSets.DataType

            If cmbFilterDataType.SelectedIndex < 0 Then
                dataType = DataStructures.DataSets.DataTypes.None
            Else
                Dim item As ComboBoxItem = cmbFilterDataType.SelectedItem
                If item Is Nothing Then
                    dataType = DataStructures.DataSets.DataTypes.None
                Else
                    If item.Data Is Nothing Then
                        dataType = DataStructures.DataSets.DataTypes.None
                    Else
                        dataType = DirectCast(item.Data, DataStructures.DataSets.DataType)
                    End If
                End If
            End If

            Return dataType
        End Get

        Set(value As DataStructures.DataSets.DataType)
            Dim item As ComboBoxItem

            Dim index As Int32
            ' The scan runs from the last entry to the first, so the highest matching index wins.
            ' The "all" entry at index 0 is checked last.
            For index = cmbFilterDataType.Items.Count - 1 To 0 Step -1
                item = cmbFilterDataType.Items(index)
                If item IsNot Nothing Then
                    If item.Data IsNot Nothing Then
                        Dim curFilterDataType As DataStructures.DataSets.DataType = DirectCast(item.Data, DataStructures.DataSets.DataType)
                        ' Load and DataSetServices_AddedDataSet keep one entry per particle
                        ' category, holding the type of the first data set met in that category. A
                        ' requested type therefore selects that entry if it shares the category,
                        ' even when it is not equal to the stored type. Example: two different
                        ' particle-count types collapse into one entry, and setting either one
                        ' selects it.
                        If (value.IsParticleCount AndAlso curFilterDataType.IsParticleCount) OrElse _
                                (value.IsNormalizedParticleCount AndAlso curFilterDataType.IsNormalizedParticleCount) OrElse _
                                (value.IsDifferentialParticleCount AndAlso curFilterDataType.IsDifferentialParticleCount) OrElse _
                                (value.IsIAQMassConcentration AndAlso curFilterDataType.IsIAQMassConcentration) OrElse _
                                (value.IsSummationParticleCount AndAlso curFilterDataType.IsSummationParticleCount) OrElse _
                                value.Equals(curFilterDataType) Then

                            cmbFilterDataType.SelectedIndex = index
                            ' The first match ends the search. If nothing matches, the selection
                            ' is unchanged.
                            Exit Property
                        End If
                    End If
                End If
            Next index
        End Set
    End Property

#Region " Events - Form "

    ''' <summary>
    ''' Each list is rebuilt with its "all" or "none" entry selected. Selecting it raises
    ''' SelectedIndexChanged, so the matching Filter...Selected event fires here for any handler
    ''' already attached.
    ''' </summary>
    Private Sub FormPanelRtStatusDataSets_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        RebuildAlarmGroupList()

        With cmbFilterLocation
            .BeginUpdate()

            .Items.Clear()
            Dim name As String = Core.Strings.DataSetSelectAll
            ' The "all" location entry carries Nothing, which the getter and the change handler
            ' pass on as "no location".
            Dim index As Int32 = .Items.Add(New ComboBoxItem(name, Nothing))
            .SelectedIndex = index

            ' Nothing entries in the service collection are skipped. Each location is listed under
            ' its NameLong.
            For Each location As DataStructures.Locations.ConfigLocation In DortaTra.Database.DataSets.DataSetServices.Locations
                If location IsNot Nothing Then
                    .Items.Add(New ComboBoxItem(location.NameLong, location))
                End If
            Next

            .EndUpdate()
        End With

        With cmbFilterInstrument
            .BeginUpdate()

            .Items.Clear()
            Dim name As String = Core.Strings.DataSetSelectAll
            Dim index As Int32 = .Items.Add(New ComboBoxItem(name, Nothing))
            .SelectedIndex = index

            For Each config As DataStructures.Instrumentation.Devices.ConfigInstrument In DortaTra.Database.Instrumentation.Devices.InstrumentServices.Items
                If config IsNot Nothing Then
                    .Items.Add(New ComboBoxItem(config.Name, config))
                End If
            Next

            .EndUpdate()
        End With

        With cmbFilterDataType
            .BeginUpdate()

            .Items.Clear()
            Dim name As String = Core.Strings.DataSetSelectAll
            ' The "all" data-type entry carries DataTypes.None rather than Nothing, so
            ' FilterDataTypeSelected always carries a data type.
            Dim index As Int32 = .Items.Add(New ComboBoxItem(name, DataStructures.DataSets.DataTypes.None))
            .SelectedIndex = index

            For Each dataSet As DataStructures.DataSets.ConfigDataSet In DortaTra.Database.DataSets.DataSetServices.Items
                If dataSet IsNot Nothing Then
                    ' All data types in one particle category share a single label, and other
                    ' types use their own Name. This label logic is repeated in
                    ' DataSetServices_AddedDataSet, and the two copies must match for the
                    ' duplicate check by label to work.
                    If dataSet.DataType.IsParticleCount Then
                        name = Core.Strings.DataSetSelectParticleCounts
                    ElseIf dataSet.DataType.IsNormalizedParticleCount Then
                        name = Core.Strings.DataSetSelectParticleNormalized
                    ElseIf dataSet.DataType.IsDifferentialParticleCount Then
                        name = Core.Strings.DataSetSelectParticleDifferential
                    ElseIf dataSet.DataType.IsIAQMassConcentration Then
                        name = Core.Strings.DataSetSelectParticleIAQ
                    ElseIf dataSet.DataType.IsSummationParticleCount Then
                        name = Core.Strings.DataSetSelectParticleSummationCounts
                    Else
                        name = dataSet.DataType.Name
                    End If

                    ' Types with an empty label or that are not selectable are not listed.
                    ' FindStringExact drops a second entry with the same label, so only the first
                    ' data set's type is kept for each label.
                    If name.Length > 0 Then
                        If dataSet.DataType.IsSelectable AndAlso .FindStringExact(name) < 0 Then
                            .Items.Add(New ComboBoxItem(name, dataSet.DataType))
                        End If
                    End If
                End If
            Next

            .EndUpdate()
        End With

        ' The service events are reached through type names, so these are shared events.
        ' Subscribing after the lists are filled means every handler can assume its list is
        ' already built.
        AddHandler DortaTra.Database.Locations.LocationServices.ModifiedLocation, AddressOf LocationServices_ModifiedLocation
        AddHandler DortaTra.Database.Instrumentation.Devices.InstrumentServices.AddedInstrument, AddressOf InstrumentServices_AddedInstrument
        AddHandler DortaTra.Database.Instrumentation.Devices.InstrumentServices.ModifiedInstrumentName, AddressOf InstrumentServices_ModifiedInstrumentName
        AddHandler DortaTra.Database.DataSets.DataSetServices.AddedDataSet, AddressOf DataSetServices_AddedDataSet
        AddHandler DortaTra.Database.Alarming.AlarmServices.AddedAlarmTrigger, AddressOf AlarmServices_AddedAlarmTrigger
        AddHandler DortaTra.Database.Alarming.AlarmServices.ModifiedAlarmTrigger, AddressOf AlarmServices_ModifiedAlarmTrigger
        AddHandler DortaTra.Database.Alarming.AlarmServices.RemovedAlarmTrigger, AddressOf AlarmServices_RemovedAlarmTrigger
    End Sub

    ''' <summary>
    ''' Must mirror the AddHandler calls in Load one for one. A handler left attached here would
    ''' keep receiving service events after the form is disposed.
    ''' </summary>
    Private Sub FormPanelRtStatusDataSets_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        RemoveHandler DortaTra.Database.Locations.LocationServices.ModifiedLocation, AddressOf LocationServices_ModifiedLocation
        RemoveHandler DortaTra.Database.Instrumentation.Devices.InstrumentServices.AddedInstrument, AddressOf InstrumentServices_AddedInstrument
        RemoveHandler DortaTra.Database.Instrumentation.Devices.InstrumentServices.ModifiedInstrumentName, AddressOf InstrumentServices_ModifiedInstrumentName
        RemoveHandler DortaTra.Database.DataSets.DataSetServices.AddedDataSet, AddressOf DataSetServices_AddedDataSet
        RemoveHandler DortaTra.Database.Alarming.AlarmServices.AddedAlarmTrigger, AddressOf AlarmServices_AddedAlarmTrigger
        RemoveHandler DortaTra.Database.Alarming.AlarmServices.ModifiedAlarmTrigger, AddressOf AlarmServices_ModifiedAlarmTrigger
        RemoveHandler DortaTra.Database.Alarming.AlarmServices.RemovedAlarmTrigger, AddressOf AlarmServices_RemovedAlarmTrigger
    End Sub

#End Region

#Region " Events - User Interface "

    ''' <summary>
    ''' Opens the view for the given form type through ViewLink. Nothing on this panel changes.
    ''' </summary>
    Private Sub lnkViewAlarmTriggers_LinkClicked(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkViewAlarmTriggers.LinkClicked
        Dim view As New Viewing.ViewLink(GetType(Alarming.FormViewAlarmTriggers))
        view.Invoke()
    End Sub

    Private Sub lnkViewAlarmLog_LinkClicked(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkViewAlarmLog.LinkClicked
        Dim view As New Viewing.ViewLink(GetType(Alarming.FormViewAlarmLog))
        view.Invoke()
    End Sub

    ''' <summary>
    ''' The event carries the filter object stored in the list, not the Clone returned by the
    ''' FilterAlarmGroup getter.
    ''' </summary>
    Private Sub cmbFilterAlarmGroup_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbFilterAlarmGroup.SelectedIndexChanged
        ' Filtering by alarm group status
        Dim alarmGroupFilter As RtStatusAlarmGroupFilter = Nothing

        With cmbFilterAlarmGroup
            If .SelectedIndex < 0 Then Exit Sub
            Dim item As ComboBoxItem = .SelectedItem
            If item Is Nothing Then Exit Sub
            alarmGroupFilter = DirectCast(item.Data, RtStatusAlarmGroupFilter)
        End With

        RaiseEvent FilterAlarmGroupSelected(Me, New EventArgsRtStatusAlarmGroupFilter(alarmGroupFilter))
    End Sub

    ''' <summary>
    ''' Choosing the "all" entry raises the event with a Nothing location, which means clear the
    ''' location filter.
    ''' </summary>
    Private Sub cmbFilterLocation_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles cmbFilterLocation.SelectedIndexChanged

        ' Filtering by location
        Dim location As DataStructures.Locations.ConfigLocation

        With cmbFilterLocation
            If .SelectedIndex < 0 Then Exit Sub
            Dim item As ComboBoxItem = .SelectedItem
            If item Is Nothing Then Exit Sub
            location = DirectCast(item.Data, DataStructures.Locations.ConfigLocation)
        End With

        RaiseEvent FilterLocationSelected(Me, New DataStructures.Locations.EventArgsLocation(location))
    End Sub

    ''' <summary>
    ''' As with location, the "all" entry produces an event with a Nothing instrument.
    ''' </summary>
    Private Sub cmbFilterInstrument_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
         Handles cmbFilterInstrument.SelectedIndexChanged

        ' Filtering by instrument
        Dim instrument As DataStructures.Instrumentation.Devices.ConfigInstrument

        With cmbFilterInstrument
            If .SelectedIndex < 0 Then Exit Sub
            Dim item As ComboBoxItem = .SelectedItem
            If item Is Nothing Then Exit Sub
            instrument = DirectCast(item.Data, DataStructures.Instrumentation.Devices.ConfigInstrument)
        End With

        RaiseEvent FilterInstrumentSelected(Me, New DataStructures.Instrumentation.Devices.EventArgsInstrument(instrument))
    End Sub

    ''' <summary>
    ''' The "all" entry produces an event carrying DataTypes.None.
    ''' </summary>
    Private Sub cmbFilterDataType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles cmbFilterDataType.SelectedIndexChanged

        ' Filtering by data type
        Dim dataType As DataStructures.DataSets.DataType

        With cmbFilterDataType
            If .SelectedIndex < 0 Then Exit Sub
            Dim item As ComboBoxItem = .SelectedItem
            If item Is Nothing Then Exit Sub
            dataType = DirectCast(item.Data, DataStructures.DataSets.DataType)
        End With

        RaiseEvent FilterDataTypeSelected(Me, New EventArgsFilterDataType(dataType))
    End Sub

#End Region

#Region " Events - Observed Objects "

    ''' <summary>
    ''' Only renames an entry that is already listed. Locations are added to this list only by
    ''' DataSetServices_AddedDataSet.
    ''' </summary>
    Private Sub LocationServices_ModifiedLocation(ByVal sender As Object, ByVal e As DataStructures.Locations.EventArgsLocation)
        If e Is Nothing Then Exit Sub
        If e.Location Is Nothing Then Exit Sub

        ' Update the specified item in the list
        Dim index As Int32 = ComboBoxItem.FindItem(e.Location, cmbFilterLocation)
        If index >= 0 Then
            Dim item As ComboBoxItem = cmbFilterLocation.Items(index)
            If item IsNot Nothing Then
                ' The comparison uses the entry's display text, so an unchanged name causes no
                ' write back to the list.
                If Not item.ToString.Equals(e.Location.NameLong) Then
                    item.Name = e.Location.NameLong
                    ' Changing item.Name alone would not refresh the text the combo box has
                    ' already drawn. Assigning the item back at the same index makes the list show
                    ' the new name.
                    cmbFilterLocation.Items(index) = item      ' Reset to the list
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The new instrument is appended to the end without a duplicate check. Each event therefore
    ''' adds one more entry.
    ''' </summary>
    Private Sub InstrumentServices_AddedInstrument(ByVal sender As Object, ByVal e As DataStructures.Instrumentation.Devices.EventArgsInstrument)
        If e Is Nothing Then Exit Sub
        If e.Instrument Is Nothing Then Exit Sub

        ' Add the instrument to the list
        cmbFilterInstrument.Items.Add(New ComboBoxItem(e.Instrument.Name, e.Instrument))
    End Sub

    ''' <summary>
    ''' Mirrors LocationServices_ModifiedLocation: it renames the entry in place and writes it back
    ''' so the displayed text refreshes.
    ''' </summary>
    Private Sub InstrumentServices_ModifiedInstrumentName(ByVal sender As Object, ByVal e As DataStructures.Instrumentation.Devices.EventArgsInstrument)
        If e Is Nothing Then Exit Sub
        If e.Instrument Is Nothing Then Exit Sub

        ' Update the specified instrument name in the list
        Dim index As Int32 = ComboBoxItem.FindItem(e.Instrument, cmbFilterInstrument)
        If index >= 0 Then
            Dim item As ComboBoxItem = cmbFilterInstrument.Items(index)
            If item IsNot Nothing Then
                If Not item.ToString.Equals(e.Instrument.Name) Then
                    item.Name = e.Instrument.Name
                    cmbFilterInstrument.Items(index) = item
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Adds the data type and the location of a new data set to their lists if no entry with the
    ''' same label exists. Data sets with no config are ignored.
    ''' </summary>
    Private Sub DataSetServices_AddedDataSet(ByVal sender As Object, ByVal e As DortaTra.Database.DataSets.EventArgsCurrentData)
        If e Is Nothing Then Exit Sub
        If e.CurrentData Is Nothing Then Exit Sub
        If e.CurrentData.Config Is Nothing Then Exit Sub

        ' Must produce the same labels as Load. Otherwise FindStringExact would not see an
        ' existing entry and the same category would be listed twice.
        Dim name As String
        If e.CurrentData.Config.DataType.IsParticleCount Then
            name = Core.Strings.DataSetSelectParticleCounts
        ElseIf e.CurrentData.Config.DataType.IsNormalizedParticleCount Then
            name = Core.Strings.DataSetSelectParticleNormalized
        ElseIf e.CurrentData.Config.DataType.IsDifferentialParticleCount Then
            name = Core.Strings.DataSetSelectParticleDifferential
        ElseIf e.CurrentData.Config.DataType.IsIAQMassConcentration Then
            name = Core.Strings.DataSetSelectParticleIAQ
        ElseIf e.CurrentData.Config.DataType.IsSummationParticleCount Then
            name = Core.Strings.DataSetSelectParticleSummationCounts
        Else
            name = e.CurrentData.Config.DataType.Name
        End If

        ' Add the data type to the list
        If name.Length > 0 Then
            If e.CurrentData.Config.DataType.IsSelectable AndAlso _
            cmbFilterDataType.FindStringExact(name) < 0 Then
                cmbFilterDataType.Items.Add(New ComboBoxItem(name, e.CurrentData.Config.DataType))
            End If
        End If

        ' Add the location to the list
        If cmbFilterLocation.FindStringExact(e.CurrentData.Config.LocationName) < 0 Then
            cmbFilterLocation.Items.Add( _
             New ComboBoxItem(e.CurrentData.Config.LocationName, DortaTra.Database.Locations.LocationServices.Items.Item(e.CurrentData.Config.LocationID)))
        End If
    End Sub

    ''' <summary>
    ''' AddAlarmGroupToList decides whether the trigger belongs in the list, so triggers that are
    ''' not group-status triggers are ignored.
    ''' </summary>
    Private Sub AlarmServices_AddedAlarmTrigger(ByVal sender As Object, ByVal e As DataStructures.Alarming.EventArgsConfigAlarmTrigger)
        If e Is Nothing Then Exit Sub
        If e.AlarmTrigger Is Nothing Then Exit Sub

        AddAlarmGroupToList(e.AlarmTrigger)
    End Sub

    ''' <summary>
    ''' A filter is built from the trigger only to find its entry through FindItem. Only the name is
    ''' updated, and a trigger that is not listed is ignored.
    ''' </summary>
    Private Sub AlarmServices_ModifiedAlarmTrigger(ByVal sender As Object, ByVal e As DataStructures.Alarming.EventArgsConfigAlarmTrigger)
        If e Is Nothing Then Exit Sub
        If e.AlarmTrigger Is Nothing Then Exit Sub

        Dim filter As New RtStatusAlarmGroupFilter
        filter.ChangeToAlarmGroup(e.AlarmTrigger)

        Dim index As Int32 = ComboBoxItem.FindItem(filter, cmbFilterAlarmGroup)
        If index >= 0 Then
            Dim item As ComboBoxItem = cmbFilterAlarmGroup.Items(index)
            If item IsNot Nothing Then
                If Not item.Name.Equals(e.AlarmTrigger.Name) Then
                    item.Name = e.AlarmTrigger.Name
                    ' The item is written back at the same index so the combo box shows the new
                    ' name.
                    cmbFilterAlarmGroup.Items(index) = item      ' Reset to the list
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Removes every entry matching the trigger, not only the first one found.
    ''' </summary>
    Private Sub AlarmServices_RemovedAlarmTrigger(ByVal sender As Object, ByVal e As DataStructures.Alarming.EventArgsConfigAlarmTrigger)
        If e Is Nothing Then Exit Sub
        If e.AlarmTrigger Is Nothing Then Exit Sub

        Dim filter As New RtStatusAlarmGroupFilter
        filter.ChangeToAlarmGroup(e.AlarmTrigger)

        Dim index As Int32 = ComboBoxItem.FindItem(filter, cmbFilterAlarmGroup)
        If index >= 0 Then
            ' If the removed entry is selected, the selection first moves to index 0, the "none"
            ' entry built by RebuildAlarmGroupList. This raises FilterAlarmGroupSelected with that
            ' filter before the entry disappears.
            If cmbFilterAlarmGroup.SelectedIndex = index Then
                cmbFilterAlarmGroup.SelectedIndex = 0
            End If
            ComboBoxItem.RemoveAllItems(filter, cmbFilterAlarmGroup)
        End If
    End Sub


#End Region

#Region " "

    ''' <summary>
    ''' Builds the list in fixed positions: index 0 is "none" and is selected, index 1 is "all",
    ''' then one entry per alarm group status. AlarmServices_RemovedAlarmTrigger relies on index 0
    ''' being "none".
    ''' </summary>
    Private Sub RebuildAlarmGroupList()
        With cmbFilterAlarmGroup
            .BeginUpdate()

            ' None
            .Items.Clear()
            Dim filterAlarmGroup As New RtStatusAlarmGroupFilter
            filterAlarmGroup.ChangeToNone()

            Dim name As String = Core.Strings.DataSetSelectNone
            Dim index As Int32 = .Items.Add(New ComboBoxItem(name, filterAlarmGroup))
            .SelectedIndex = index

            ' All
            filterAlarmGroup = New RtStatusAlarmGroupFilter
            filterAlarmGroup.ChangeToAll()

            name = Core.Strings.DataSetSelectAll
            .Items.Add(New ComboBoxItem(name, filterAlarmGroup))

            ' Add each configured alarm trigger that is a group type
            For Each statusAlarmGroupItem As DortaTra.Database.Statuses.CurrentAlarmGroupStatus In DortaTra.Database.Statuses.StatusServices.AlarmGroupStatuses
                ' Each group status is resolved to its configured trigger by AlarmGroupID.
                ' AddAlarmGroupToList returns without adding anything when the lookup gives
                ' Nothing.
                Dim cfgTrigger As DataStructures.Alarming.ConfigAlarmTrigger = DortaTra.Database.Alarming.AlarmServices.AlarmTriggers(statusAlarmGroupItem.AlarmGroupID)
                AddAlarmGroupToList(cfgTrigger)
            Next

            .EndUpdate()
        End With
    End Sub

    ''' <summary>
    ''' Only triggers of type GroupStatus are added. The entry is appended with no duplicate check,
    ''' so repeated calls for the same trigger list it more than once.
    ''' </summary>
    Private Sub AddAlarmGroupToList(ByVal cfgTrigger As DataStructures.Alarming.ConfigAlarmTrigger)
        If cfgTrigger Is Nothing Then Exit Sub

        If cfgTrigger.TriggerType.Equals(DataStructures.Alarming.AlarmTriggerTypes.GroupStatus) Then
            ' Add a new alarm group item to the list
            Dim filterAlarmGroup As New RtStatusAlarmGroupFilter
            filterAlarmGroup.ChangeToAlarmGroup(cfgTrigger)

            Dim item As New ComboBoxItem(cfgTrigger.Name, filterAlarmGroup)
            cmbFilterAlarmGroup.Items.Add(item)
        End If
    End Sub

    ''' <summary>
    ''' Lets an IFormPanel host reach this panel as a Form.
    ''' </summary>
    Public ReadOnly Property Form As System.Windows.Forms.Form Implements Viewing.IFormPanel.Form
        Get
            Return Me
        End Get
    End Property

#End Region

#Region "EventArgsFilterDataType"

    ''' <summary>
    ''' Carries the data type chosen in the filter list. DataTypes.None stands for the "all" entry.
    ''' </summary>
    Public Class EventArgsFilterDataType
        Inherits EventArgs

        Public Sub New(ByVal typeData As DataStructures.DataSets.DataType)
            m_typeData = typeData
        End Sub

        Public ReadOnly Property DataType As DataStructures.DataSets.DataType
            Get
                Return m_typeData
            End Get
        End Property

        Private m_typeData As DataStructures.DataSets.DataType

    End Class

#End Region

#Region " Events - Locations "

    ''' <summary>
    ''' These events are raised only from the SelectedIndexChanged handlers. Selection changes made
    ''' by the user, by the property setters, by Load or by the alarm-removal handler all reach
    ''' subscribers the same way.
    ''' </summary>
    Public Event FilterLocationSelected As EventHandler(Of DataStructures.Locations.EventArgsLocation)

    Public Event FilterInstrumentSelected As EventHandler(Of DataStructures.Instrumentation.Devices.EventArgsInstrument)

    Public Event FilterDataTypeSelected As EventHandler(Of EventArgsFilterDataType)

    Public Event FilterAlarmGroupSelected As EventHandler(Of EventArgsRtStatusAlarmGroupFilter)

#End Region

End Class
End Namespace
