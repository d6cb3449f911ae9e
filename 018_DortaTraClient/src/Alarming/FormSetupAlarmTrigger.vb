' Edits one alarm trigger configuration in a modal dialog: its name, on/off state, monitored data
' type, aggregate function, units, the locations it covers, four threshold limits and an alarm
' delay made of two counts. The caller assigns the trigger through Config before showing the form.
' Load aborts when the trigger or any of its collections is missing; otherwise it copies the
' trigger's values into the controls. Choosing a data type refills the aggregate list, and either
' choice refills the units list, so the three combo boxes form a cascade. The limit check boxes
' decide which value and delay fields are enabled. OK validates every page and asks the current
' user to authenticate; only then does it write the values back into the same trigger object and
' close with OK.
Imports Bribelio.DotNet
Imports DortaTra.DataStructures.DataSets
Imports DortaTra.DataStructures.Alarming
Imports DortaTra.DataStructures.Locations
Imports DortaTra.Database.DataSets
Imports DortaTra.Database.Locations
Imports DortaTra.Database.Alarming
Imports DortaTra.Database.Extensions
Imports Bribelio.DortaTra.Opc
Imports DortaTra.Core
Imports DortaTra.WinForms
Imports DortaTra.Client.Security

Namespace Alarming
''' <summary>
''' All state beyond the controls lives in the single trigger field. The form reads it on Load and
''' changes its properties only from the OK handler.
''' </summary>
Public Class FormSetupAlarmTrigger

    ''' <summary>
    ''' The trigger being edited, set through Config. Load and btnOK both refuse to work unless the
    ''' trigger and its Limits, DataTypes, Locations and AggregateTypes collections are all
    ''' non-Nothing. btnOK changes this object in place.
    ''' </summary>
    Private m_cfgTrigger As ConfigAlarmTrigger = Nothing

    ' ******************************************************************************************
    ' *** Methods ******************************************************************************
    ' ******************************************************************************************

#Region "Methods"

    ''' <summary>
    ''' Copies the trigger into the controls, and the order matters. The data type combo is filled
    ''' and selected first, because selecting it raises its SelectedIndexChanged handler, which
    ''' fills the aggregate and units combos that later steps pick values from. Handlers that would
    ''' not fire when a control keeps its initial value are called directly, so that enabling always
    ''' matches the loaded state.
    ''' </summary>
    Private Sub FormSetupAlarmTrigger_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        If m_cfgTrigger Is Nothing OrElse _
            m_cfgTrigger.Limits Is Nothing OrElse _
            m_cfgTrigger.DataTypes Is Nothing OrElse _
            m_cfgTrigger.Locations Is Nothing OrElse _
            m_cfgTrigger.AggregateTypes Is Nothing Then
            ' Assigning DialogResult closes a dialog shown modally, so the caller gets Abort and
            ' no control is filled.
            Me.DialogResult = System.Windows.Forms.DialogResult.Abort

        Else

            ' Set Dialog Values

            Me.chkEnable.Checked = m_cfgTrigger.Enabled

            ' Typing is capped at 32 characters. btnOK itself only rejects empty and duplicate
            ' names.
            Me.txtName.MaxLength = 32
            Me.txtName.Text = m_cfgTrigger.Name
            Me.ActiveControl = txtName

            ' Data Types

            Dim colDataTypes As New ArrayList
            Dim cfgSet As ConfigDataSet
            Dim cfgTypeAlarm As ConfigAlarmTriggerSourceDataType

            If Not colDataTypes Is Nothing Then

                ' Offers the data type of every data set that is selectable and user-enabled,
                ' excluding the sample time, sample volume and manifold position types. Each type
                ' appears once even when several data sets share it.
                For Each cfgSet In DataSetServices.Items
                    If Not cfgSet Is Nothing Then
                        If cfgSet.DataType.IsSelectable AndAlso _
                            cfgSet.DataType.IsUserEnable AndAlso _
                            Not cfgSet.DataType.Equals(DataTypes.SampleTime) AndAlso _
                            Not cfgSet.DataType.Equals(DataTypes.SampleVolume) AndAlso _
                            Not cfgSet.DataType.Equals(DataTypes.ManifoldPosition) Then
                            If Not colDataTypes.Contains(cfgSet.DataType) Then colDataTypes.Add(cfgSet.DataType)
                        End If
                    End If
                Next cfgSet

                ' Only the first DataTypes entry is edited. Its type is added even when no data
                ' set offers it, so an existing trigger keeps its own type in the list instead of
                ' being moved to another.
                If m_cfgTrigger.DataTypes.Count > 0 Then
                    cfgTypeAlarm = m_cfgTrigger.DataTypes(0)
                    If Not cfgTypeAlarm Is Nothing Then
                        If Not colDataTypes.Contains(cfgTypeAlarm.DataType) Then
                            colDataTypes.Add(cfgTypeAlarm.DataType)
                        End If
                    End If
                End If

                ' ArrayList.Sort uses the default comparer, so the order comes from DataType's own
                ' comparison, and the first sorted item becomes the fallback selection.
                colDataTypes.Sort()

                With cmbDataType
                    Dim typItem As DataType
                    Dim strName As String

                    .BeginUpdate()
                    .Items.Clear()

                    For Each oData As Object In colDataTypes
                        Dim oDataType As DataType

                        If oData Is Nothing Then
                            oDataType = Nothing
                        Else
                            oDataType = CType(oData, DataType)
                        End If

                        typItem = oDataType
                        strName = typItem.FullName
                        ' Types with an empty FullName are left out, so FindItem below can miss
                        ' the stored type and fall back to the first entry.
                        If strName.Length > 0 Then
                            .Items.Add(New ComboBoxItem(strName, typItem))
                        End If
                    Next

                    ' FindItem gives a negative index when nothing matches. For example, if the
                    ' stored type is absent and three items are listed, index 0 is chosen. An
                    ' empty list leaves no selection, which btnOK reports as a missing data type.
                    Dim intIndex As Integer = -1
                    If m_cfgTrigger.DataTypes.Count > 0 Then
                        cfgTypeAlarm = m_cfgTrigger.DataTypes(0)
                        If Not cfgTypeAlarm Is Nothing Then
                            intIndex = ComboBoxItem.FindItem(cfgTypeAlarm.DataType, cmbDataType)
                        End If
                    End If

                    If intIndex < 0 AndAlso .Items.Count > 0 Then intIndex = 0
                    ' Moving SelectedIndex away from -1 raises cmbDataType_SelectedIndexChanged
                    ' here, during Load, which fills the aggregate and units combos.
                    If intIndex >= 0 Then .SelectedIndex = intIndex
                    .EndUpdate()
                End With
            End If

            ' The aggregate combo was filled by the data type handler. It is empty when the chosen
            ' type has no aggregate data sets, and then the stored aggregate is not restored. A
            ' successful restore raises the aggregate handler, which refreshes the units list
            ' again.
            If cmbAggregateType.Items.Count > 0 AndAlso m_cfgTrigger.AggregateTypes.Count > 0 Then
                Dim cfgLimitAlarms As ConfigAlarmTriggerSourceAggregateType = m_cfgTrigger.AggregateTypes(0)
                If Not cfgLimitAlarms Is Nothing Then
                    Dim intIndex As Integer = ComboBoxItem.FindItem( _
                        cfgLimitAlarms.AggregateType, cmbAggregateType)
                    If intIndex >= 0 Then cmbAggregateType.SelectedIndex = intIndex
                End If
            End If

            ' Locations

            With Me.lstLocations
                Dim strName As String

                ' Each configured location is shown by its LocationName, with its LocationID kept
                ' as item data. Remove, Add and the save step in btnOK all match entries by that
                ' ID.
                .BeginUpdate()
                .Items.Clear()
                ' Selection is switched off while items are added, then set back to single
                ' selection with the first item selected if there is one.
                .SelectionMode = SelectionMode.None

                ' Nothing entries in Locations are skipped, so they never appear in the list.
                For Each cfgLoc As ConfigAlarmTriggerSourceLocation In m_cfgTrigger.Locations
                    If Not cfgLoc Is Nothing Then
                        strName = cfgLoc.LocationName
                        .Items.Add(New ListBoxItem(strName, cfgLoc.LocationID))
                    End If
                Next

                .SelectionMode = SelectionMode.One
                If .Items.Count > 0 Then .SelectedIndex = 0
                .EndUpdate()
            End With

            ' Limits Assigned to Locations

            Me.radLocationsAll.Checked = (m_cfgTrigger.Locations.Count <= 0)
            ' An empty Locations collection means the trigger covers all locations, so the All
            ' option is checked. Any entries check the Selected option instead.
            Me.radLocationsSelected.Checked = Not Me.radLocationsAll.Checked

            ' Called directly because CheckedChanged is raised only when Checked actually changes.
            ' If the radio button already held the loaded value, the list and buttons would
            ' otherwise keep their initial enabled state.
            Call radLocationsAll_CheckedChanged(Me, EventArgs.Empty)

            ' Limits

            Dim intIndexUnit As Integer = ComboBoxItem.FindItem(m_cfgTrigger.Units, cmbUnits)
            ' Units were listed by UpdateUnitsComboBox through the data type cascade. The stored
            ' unit is selected when it is listed; otherwise that method's choice stays.
            If intIndexUnit >= 0 Then cmbUnits.SelectedIndex = intIndexUnit

            ' Limits is indexed by limit type. A missing limit leaves its check box, text and Tag
            ' unchanged.
            Dim cfgLimit As ConfigAlarmTriggerLimit = _
                m_cfgTrigger.Limits(AlarmLimitTypes.AlarmHigh)

            If Not cfgLimit Is Nothing Then
                Me.chkAlarmHigh.Checked = cfgLimit.Enabled

                ' Called directly for the same reason as the locations handler: it enables the
                ' value box and recalculates the delay controls even when Checked did not change.
                Call chkAlarmHigh_CheckedChanged(Me, EventArgs.Empty)

                ' Values show with three decimals, for example 12.5 becomes "12.500". The Tag
                ' holds the limit type, which the validation methods cast to AlarmLimitType to
                ' name it in messages. A box left without a Tag fails ValidateLimitTextBox.
                Me.txtAlarmHigh.Text = cfgLimit.Value.ToString("0.000")
                Me.txtAlarmHigh.Tag = AlarmLimitTypes.AlarmHigh
            End If

            cfgLimit = m_cfgTrigger.Limits(AlarmLimitTypes.AlarmLow)
            If Not cfgLimit Is Nothing Then
                Me.chkAlarmLow.Checked = cfgLimit.Enabled

                Call chkAlarmLow_CheckedChanged(Me, EventArgs.Empty)

                Me.txtAlarmLow.Text = cfgLimit.Value.ToString("0.000")
                Me.txtAlarmLow.Tag = AlarmLimitTypes.AlarmLow
            End If

            cfgLimit = m_cfgTrigger.Limits(AlarmLimitTypes.WarningHigh)
            If Not cfgLimit Is Nothing Then
                Me.chkWarningHigh.Checked = cfgLimit.Enabled

                Call chkWarningHigh_CheckedChanged(Me, EventArgs.Empty)

                Me.txtWarningHigh.Text = cfgLimit.Value.ToString("0.000")
                Me.txtWarningHigh.Tag = AlarmLimitTypes.WarningHigh
            End If

            cfgLimit = m_cfgTrigger.Limits(AlarmLimitTypes.WarningLow)
            If Not cfgLimit Is Nothing Then
                Me.chkWarningLow.Checked = cfgLimit.Enabled

                Call chkWarningLow_CheckedChanged(Me, EventArgs.Empty)

                Me.txtWarningLow.Text = cfgLimit.Value.ToString("0.000")
                Me.txtWarningLow.Tag = AlarmLimitTypes.WarningLow
            End If

            ' Background Colors

            Me.picAlarmHigh.BackColor = AlarmStatuses.Alarm.Colors.Highlight
            Me.picAlarmLow.BackColor = AlarmStatuses.Alarm.Colors.Highlight
            Me.picWarningHigh.BackColor = AlarmStatuses.Warning.Colors.Highlight
            Me.picWarningLow.BackColor = AlarmStatuses.Warning.Colors.Highlight

            ' Set checkbox to enabled when at least one limit is enabled
            Me.chkboxAlarmDelaysEnabled.Enabled = _
                (Me.chkAlarmHigh.Checked OrElse Me.chkAlarmLow.Checked OrElse _
                 Me.chkWarningHigh.Checked OrElse Me.chkWarningLow.Checked)

            ' if both checkbox and enabled are checked, enable the count numeric text fields
            Me.chkboxAlarmDelaysEnabled.Checked = _
                (m_cfgTrigger.AlarmDelayIncludeAlarms OrElse m_cfgTrigger.AlarmDelayIncludeWarnings OrElse _
                 m_cfgTrigger.AlarmDelayIncludeFaults)
            ' The delay box loads checked when any of the three include flags is set. If delays
            ' are stored but every limit is off, the box loads checked yet disabled, so both count
            ' boxes stay disabled.
            Me.txtboxAlarmDelayTotalCount.Enabled = (Me.chkboxAlarmDelaysEnabled.Enabled And _
                                                     Me.chkboxAlarmDelaysEnabled.Checked)
            Me.txtboxAlarmDelayCount.Enabled = (Me.chkboxAlarmDelaysEnabled.Enabled And _
                                                Me.chkboxAlarmDelaysEnabled.Checked)

            ' Counts of zero or less load as empty text, for example 3 shows "3" and -1 shows "".
            Me.txtboxAlarmDelayCount.Text = Eval.IIf(m_cfgTrigger.AlarmDelayCount > 0, _
                m_cfgTrigger.AlarmDelayCount.ToString, String.Empty)
            ' The Tag gives the delay boxes a limit type that the validation messages use for
            ' their names, just as with the limit boxes.
            Me.txtboxAlarmDelayCount.Tag = AlarmLimitTypes.NumberOfStatusFlagsX

            Me.txtboxAlarmDelayTotalCount.Text = Eval.IIf(m_cfgTrigger.AlarmDelayTotalCount > 0, _
                m_cfgTrigger.AlarmDelayTotalCount.ToString, String.Empty)
            Me.txtboxAlarmDelayTotalCount.Tag = AlarmLimitTypes.NumberOfSamplesY

        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the aggregate list for the newly selected data type from the data sets holding
    ''' aggregate data of that type. It keeps the previous aggregate when it still applies, then
    ''' refreshes the units. It does nothing without a selection or when the item's Data is Nothing.
    ''' </summary>
    Private Sub cmbDataType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbDataType.SelectedIndexChanged

        If cmbDataType.SelectedIndex >= 0 Then

            Dim itemType As ComboBoxItem = _
                CType(cmbDataType.SelectedItem, ComboBoxItem)

            If Not itemType.Data Is Nothing Then

                Dim typData As DataType = _
                    CType(itemType.Data, DataType)

                With cmbAggregateType
                    Dim intIndex As Integer
                    Dim typFunc As AggregateFunctionType = AggregateFunctionTypes.None

                    Dim itemFunc As ComboBoxItem
                    Dim cfgData As ConfigDataSet

                    ' The current aggregate is read before the list is cleared so it can be
                    ' selected again. For example, switching between two types that both offer the
                    ' same aggregate keeps it; otherwise the first entry is taken.
                    If .SelectedIndex >= 0 Then
                        itemFunc = CType(.SelectedItem, ComboBoxItem)
                        If Not itemFunc.Data Is Nothing Then
                            typFunc = CType(itemFunc.Data, AggregateFunctionType)
                        End If
                    End If

                    .BeginUpdate()
                    .Items.Clear()

                    For Each cfgData In DataSetServices.Items
                        If Not cfgData Is Nothing Then
                            If cfgData.DataType.Equals(typData) Then
                                If cfgData.IsAggregateData Then
                                    ' Checking FindItem against the list being built drops
                                    ' duplicates when several data sets share an aggregate type.
                                    intIndex = ComboBoxItem.FindItem(cfgData.AggregateType, cmbAggregateType)
                                    If intIndex < 0 Then
                                        .Items.Add(New ComboBoxItem(cfgData.AggregateType.Name, cfgData.AggregateType))
                                    End If
                                End If
                            End If
                        End If
                    Next

                    .EndUpdate()

                    ' Assigning SelectedIndex raises the aggregate handler, which already
                    ' refreshes the units, so UpdateUnitsComboBox below runs a second time with
                    ' the same selections.
                    If .Items.Count > 0 Then
                        intIndex = ComboBoxItem.FindItem(typFunc, cmbAggregateType)
                        If intIndex < 0 Then intIndex = 0
                        .SelectedIndex = intIndex
                        .Visible = True
                        lblAggregateInfo.Visible = True
                    Else
                        ' The list and its label are hidden when the type has no aggregate data.
                        ' btnOK then skips the aggregate check and clears the trigger's
                        ' AggregateTypes.
                        .Visible = False
                        lblAggregateInfo.Visible = False
                    End If

                End With

                ' This call also covers the empty-list case, where no aggregate selection change
                ' is raised.
                Call UpdateUnitsComboBox()

            End If

        End If

    End Sub

    ''' <summary>
    ''' Units depend on the data type and the aggregate together, so any aggregate change rebuilds
    ''' them.
    ''' </summary>
    Private Sub cmbAggregateType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbAggregateType.SelectedIndexChanged

        Call UpdateUnitsComboBox()

    End Sub

    ''' <summary>
    ''' Only the All option has a handler: checking Selected unchecks All, which raises this event.
    ''' The list and its Add and Remove buttons are usable only while All is unchecked, and the list
    ''' turns grey when disabled.
    ''' </summary>
    Private Sub radLocationsAll_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles radLocationsAll.CheckedChanged

        Dim bolEnabled As Boolean = Not Me.radLocationsAll.Checked

        Me.lstLocations.Enabled = bolEnabled

        Me.btnLocationAdd.Enabled = bolEnabled
        Me.btnLocationRemove.Enabled = bolEnabled

        If bolEnabled Then Me.lstLocations.BackColor = SystemColors.Window _
        Else Me.lstLocations.BackColor = SystemColors.ControlLight

    End Sub

    Private Sub btnLocationAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLocationAdd.Click

        ' Opens the location picker. Each picked ID not already listed is added under the
        ' location's NameLong, so repeated picks never duplicate entries. IDs for which
        ' LocationServices returns Nothing are skipped.
        Using frmLocs As Locations.FormSelectLocations = New Locations.FormSelectLocations

        If Not frmLocs Is Nothing Then
            With frmLocs

                .MaxSelection = -1

                If .ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                    For Each intLoc As Integer In .SelectedLocations
                        If ListBoxItem.FindItem(intLoc, Me.lstLocations) < 0 Then
                            Dim cfgLoc As ConfigLocation = LocationServices.Items(intLoc)
                            If Not cfgLoc Is Nothing Then
                                Me.lstLocations.Items.Add(New ListBoxItem(cfgLoc.NameLong, intLoc))
                            End If
                        End If
                    Next
                End If

            End With
        End If
        End Using

    End Sub

    ''' <summary>
    ''' Removes the selected location and selects the item now at the same position, or the new last
    ''' one. For example, with three items, removing index 2 selects index 1, and removing the only
    ''' item leaves no selection. Nothing happens when no item is selected.
    ''' </summary>
    Private Sub btnLocationRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLocationRemove.Click

        Dim intIndex As Integer = Me.lstLocations.SelectedIndex
        If intIndex >= 0 Then

            Me.lstLocations.Items.RemoveAt(intIndex)

            If intIndex >= Me.lstLocations.Items.Count Then intIndex = Me.lstLocations.Items.Count - 1
            If intIndex >= 0 Then Me.lstLocations.SelectedIndex = intIndex

        End If

    End Sub

    ''' <summary>
    ''' The four limit handlers share one pattern. Each enables its own value box, enables the delay
    ''' box only while at least one limit is checked, and enables the delay fields only if that box
    ''' is also checked. Unchecking the last limit disables the delay box but keeps its Checked
    ''' value.
    ''' </summary>
    Private Sub chkAlarmHigh_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkAlarmHigh.CheckedChanged

        Me.txtAlarmHigh.Enabled = Me.chkAlarmHigh.Checked
        ' Set checkbox to enabled when at least one limit is enabled
        Me.chkboxAlarmDelaysEnabled.Enabled = _
            (Me.chkAlarmHigh.Checked OrElse Me.chkAlarmLow.Checked OrElse _
             Me.chkWarningHigh.Checked OrElse Me.chkWarningLow.Checked)
        Dim checkbox As Boolean = _
            Me.chkboxAlarmDelaysEnabled.Enabled And Me.chkboxAlarmDelaysEnabled.Checked
        Call EnableAlarmDelay(checkbox)

    End Sub

    Private Sub chkWarningHigh_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkWarningHigh.CheckedChanged

        Me.txtWarningHigh.Enabled = Me.chkWarningHigh.Checked
        ' Set checkbox to enabled when at least one limit is enabled
        Me.chkboxAlarmDelaysEnabled.Enabled = _
            (Me.chkAlarmHigh.Checked OrElse Me.chkAlarmLow.Checked OrElse _
             Me.chkWarningHigh.Checked OrElse Me.chkWarningLow.Checked)
        Dim checkbox As Boolean = _
            Me.chkboxAlarmDelaysEnabled.Enabled And Me.chkboxAlarmDelaysEnabled.Checked
        Call EnableAlarmDelay(checkbox)

    End Sub

    Private Sub chkWarningLow_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkWarningLow.CheckedChanged

        Me.txtWarningLow.Enabled = Me.chkWarningLow.Checked
        Me.chkboxAlarmDelaysEnabled.Enabled = _
            (Me.chkAlarmHigh.Checked OrElse Me.chkAlarmLow.Checked OrElse _
             Me.chkWarningHigh.Checked OrElse Me.chkWarningLow.Checked) ' Set checkbox to enabled when at least one limit is enabled
        Dim checkbox As Boolean = _
            Me.chkboxAlarmDelaysEnabled.Enabled And Me.chkboxAlarmDelaysEnabled.Checked
        Call EnableAlarmDelay(checkbox)

    End Sub

    Private Sub chkAlarmLow_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkAlarmLow.CheckedChanged

        Me.txtAlarmLow.Enabled = Me.chkAlarmLow.Checked
        ' Set checkbox to enabled when at least one limit is enabled
        Me.chkboxAlarmDelaysEnabled.Enabled = _
            (Me.chkAlarmHigh.Checked OrElse Me.chkAlarmLow.Checked OrElse _
             Me.chkWarningHigh.Checked OrElse Me.chkWarningLow.Checked)
        Dim checkbox As Boolean = _
            Me.chkboxAlarmDelaysEnabled.Enabled And Me.chkboxAlarmDelaysEnabled.Checked
        Call EnableAlarmDelay(checkbox)

    End Sub

    ''' <summary>
    ''' Checking the delay box affects the count fields only while the box is enabled, which Load
    ''' and the limit handlers tie to having at least one limit checked.
    ''' </summary>
    Private Sub chkboxAlarmDelays_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkboxAlarmDelaysEnabled.CheckedChanged

        Dim checkbox As Boolean = _
            Me.chkboxAlarmDelaysEnabled.Enabled And Me.chkboxAlarmDelaysEnabled.Checked
        Call EnableAlarmDelay(checkbox)

    End Sub

    ''' <summary>
    ''' The validation order decides which message the user sees first: name, uniqueness, data type,
    ''' aggregate, units, limits and delay counts, locations, then authentication. Each failing step
    ''' switches to the page holding the field, focuses it where it can, and returns with the dialog
    ''' still open.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click

        ' None keeps the dialog open when any check below returns early (btnOK carries no
        ' DialogResult: Mono would close on it). Only the assignment near the end, after validation
        ' and authentication succeed, closes it with OK.
        Me.DialogResult = System.Windows.Forms.DialogResult.None

        ' Same precondition as Load. If it fails, nothing is validated and the dialog stays open.
        If Not m_cfgTrigger Is Nothing AndAlso _
            Not m_cfgTrigger.Limits Is Nothing AndAlso _
            Not m_cfgTrigger.DataTypes Is Nothing AndAlso _
            Not m_cfgTrigger.Locations Is Nothing AndAlso _
            Not m_cfgTrigger.AggregateTypes Is Nothing Then

            ' Validate Dialog

            Me.txtName.Text = Trim(Me.txtName.Text)
            ' The name is trimmed first, so a name of only spaces counts as empty and the saved
            ' name has no outer spaces.
            If Me.txtName.Text.Length <= 0 Then
                tabMain.SelectedTab = pgGeneral
                txtName.Focus()
                MessageBox.Show(Strings.ErrorAlarmTriggerMustEnterName, MessageBoxType.Information)
                Return
            End If

            Dim cfgTrigger As ConfigAlarmTrigger = _
                AlarmServices.AlarmTriggers.GetByName(Me.txtName.Text)

            ' A match with the same ID is the trigger being edited, so keeping its own name
            ' passes.
            If Not cfgTrigger Is Nothing AndAlso _
                cfgTrigger.AlarmTriggerID <> m_cfgTrigger.AlarmTriggerID Then
                Me.tabMain.SelectedTab = pgGeneral
                txtName.Focus()
                MessageBox.Show(Strings.ErrorAlarmTriggerNameAlreadyExists, MessageBoxType.Information)
                Return
            End If

            Dim typData As DataType = DataTypes.None

            If Not Me.cmbDataType.SelectedIndex < 0 Then

                Dim itemType As ComboBoxItem = _
                    CType(Me.cmbDataType.SelectedItem, ComboBoxItem)

                If Not itemType.Data Is Nothing Then
                    typData = CType(itemType.Data, DataType)
                End If

            End If

            ' None stands for both no selection and a selected item without data.
            If typData.Equals(DataTypes.None) Then
                tabMain.SelectedTab = pgGeneral
                cmbDataType.Focus()
                MessageBox.Show(Strings.ErrorAlarmTriggerMustSelectDataType, MessageBoxType.Information)
                Return
            End If

            Dim typFunc As AggregateFunctionType = AggregateFunctionTypes.None

            ' Aggregate and units are required only when their combo has entries. An empty units
            ' list leaves typUnit as None, and that value is saved.
            If Me.cmbAggregateType.Items.Count > 0 Then

                If Not Me.cmbAggregateType.SelectedIndex < 0 Then

                    Dim itemFunc As ComboBoxItem = _
                        CType(Me.cmbAggregateType.SelectedItem, ComboBoxItem)

                    If Not itemFunc.Data Is Nothing Then
                        typFunc = CType(itemFunc.Data, AggregateFunctionType)
                    End If

                End If

                ' When the list has entries, either no selection or an item without data leaves
                ' None, and that is rejected.
                If typFunc.Equals(AggregateFunctionTypes.None) Then
                    tabMain.SelectedTab = pgGeneral
                    cmbAggregateType.Focus()
                    MessageBox.Show(Strings.ErrorAlarmTriggerMustSelectAggregateType, MessageBoxType.Information)
                    Return
                End If

            End If

            Dim typUnit As Units = UnitTypes.None

            If Me.cmbUnits.Items.Count > 0 Then

                If Not Me.cmbUnits.SelectedIndex < 0 Then

                    Dim item As ComboBoxItem = _
                        CType(Me.cmbUnits.SelectedItem, ComboBoxItem)

                    If Not item.Data Is Nothing Then typUnit = _
                        CType(item.Data, Units)

                End If

                If typUnit.Equals(UnitTypes.None) Then
                    tabMain.SelectedTab = pgLimits
                    cmbUnits.Focus()
                    MessageBox.Show(Strings.ErrorAlarmTriggerMustSelectUnits, MessageBoxType.Information)
                    Return
                End If

            End If

            ' ValidateLimits shows its own message and moves the focus before returning False.
            If ValidateLimits() Then

                ' Selected with an empty list is rejected because an empty Locations collection
                ' would read back as all locations.
                If Me.radLocationsSelected.Checked AndAlso _
                    Me.lstLocations.Items.Count <= 0 Then
                    Me.tabMain.SelectedTab = Me.pgLocations
                    Me.btnLocationAdd.Focus()
                    MessageBox.Show(Strings.ErrorAlarmTriggerMustSelectLocations, MessageBoxType.Information)
                    Return
                End If

                ' Nothing is written to the trigger before authentication succeeds, so a failed
                ' login leaves it unchanged.
                If SecurityWindowServices.AuthenticateCurrentUser Then

                    ' Update Dialog Values

                    m_cfgTrigger.Name = txtName.Text
                    m_cfgTrigger.Enabled = chkEnable.Checked
                    m_cfgTrigger.Units = typUnit

                    ' Data Types

                    If m_cfgTrigger.DataTypes.Count <= 0 Then
                        ' Only the first entry of DataTypes and AggregateTypes is written,
                        ' matching what Load reads; any further entries are left as they are.
                        m_cfgTrigger.DataTypes.Add( _
                            New ConfigAlarmTriggerSourceDataType(typData))
                    Else
                        Dim cfgTypeAlarm As ConfigAlarmTriggerSourceDataType = m_cfgTrigger.DataTypes(0)
                        If Not cfgTypeAlarm Is Nothing Then cfgTypeAlarm.DataType = typData
                    End If

                    ' Aggregate Types

                    If Me.cmbAggregateType.Items.Count <= 0 Then
                        ' An empty aggregate list means the data type has no aggregate data, so
                        ' any stored aggregate is removed.
                        m_cfgTrigger.AggregateTypes.Clear()
                    Else
                        If m_cfgTrigger.AggregateTypes.Count <= 0 Then
                            m_cfgTrigger.AggregateTypes.Add( _
                                New ConfigAlarmTriggerSourceAggregateType(typFunc))
                        Else
                            Dim cfgAlarmAggregate As ConfigAlarmTriggerSourceAggregateType = _
                                m_cfgTrigger.AggregateTypes(0)
                            If Not cfgAlarmAggregate Is Nothing Then cfgAlarmAggregate.AggregateType = typFunc
                        End If
                    End If

                    ' Limits Assigned to Locations

                    Dim cfgLimit As ConfigAlarmTriggerLimit = _
                        m_cfgTrigger.Limits(AlarmLimitTypes.AlarmHigh)
                    ' A disabled limit keeps its previous Value. For every checked limit,
                    ' Double.Parse reads text that ValidateLimitTextBox has already checked and
                    ' trimmed.
                    If Not cfgLimit Is Nothing Then
                        cfgLimit.Enabled = Me.chkAlarmHigh.Checked()
                        If cfgLimit.Enabled Then cfgLimit.Value = Double.Parse(Me.txtAlarmHigh.Text)
                    End If

                    cfgLimit = m_cfgTrigger.Limits(AlarmLimitTypes.AlarmLow)
                    If Not cfgLimit Is Nothing Then
                        cfgLimit.Enabled = Me.chkAlarmLow.Checked()
                        If cfgLimit.Enabled Then cfgLimit.Value = Double.Parse(Me.txtAlarmLow.Text)
                    End If

                    cfgLimit = m_cfgTrigger.Limits(AlarmLimitTypes.WarningHigh)
                    If Not cfgLimit Is Nothing Then
                        cfgLimit.Enabled = Me.chkWarningHigh.Checked()
                        If cfgLimit.Enabled Then cfgLimit.Value = Double.Parse(Me.txtWarningHigh.Text)
                    End If

                    cfgLimit = m_cfgTrigger.Limits(AlarmLimitTypes.WarningLow)
                    If Not cfgLimit Is Nothing Then
                        cfgLimit.Enabled = Me.chkWarningLow.Checked()
                        If cfgLimit.Enabled Then cfgLimit.Value = Double.Parse(Me.txtWarningLow.Text)
                    End If

                    ' Locations

                    If Me.radLocationsAll.Checked Then
                        ' Clearing the collection is how "all locations" is stored.
                        m_cfgTrigger.Locations.Clear()
                    Else
                        ' Remove unselected locations

                        For intIndex As Integer = m_cfgTrigger.Locations.Count - 1 To 0 Step -1
                            ' Walking backwards lets RemoveAt drop entries without shifting the
                            ' ones still to be visited. For example, with {5, 7} stored and {7, 9}
                            ' listed, 5 is removed and 7 kept, then 9 is added, giving {7, 9}.
                            Dim cfgLoc As ConfigAlarmTriggerSourceLocation = m_cfgTrigger.Locations(intIndex)
                            If Not cfgLoc Is Nothing Then
                                If ListBoxItem.FindItem(cfgLoc.LocationID, Me.lstLocations) < 0 Then
                                    m_cfgTrigger.Locations.RemoveAt(intIndex)
                                End If
                            End If
                        Next

                        ' Add any selected locations

                        For Each item As ListBoxItem In Me.lstLocations.Items
                            If Not item Is Nothing Then
                                ' Data holds the LocationID put there by Load or by
                                ' btnLocationAdd.
                                Dim intLocationID As Integer = CInt(item.Data)
                                If m_cfgTrigger.Locations.GetByLocationID(intLocationID) Is Nothing Then
                                    m_cfgTrigger.Locations.Add(New ConfigAlarmTriggerSourceLocation(intLocationID))
                                End If
                            End If
                        Next
                    End If

                    ' save the alarm delays to config
                    If Integer.TryParse(Me.txtboxAlarmDelayCount.Text, Nothing) Then
                        ' TryParse has already accepted the text, so Parse reads the same value.
                        ' When the delay box is checked, ValidateLimits has already limited it to
                        ' 1 through 1440.
                        m_cfgTrigger.AlarmDelayCount = Integer.Parse(Me.txtboxAlarmDelayCount.Text)
                    Else
                        ' An empty count, or one that is no Integer (left while the delay is off),
                        ' is stored as -1. Load shows any count of zero or less as an empty field,
                        ' so the round trip keeps it empty.
                        m_cfgTrigger.AlarmDelayCount = -1
                    End If

                    If Integer.TryParse(Me.txtboxAlarmDelayTotalCount.Text, Nothing) Then
                        m_cfgTrigger.AlarmDelayTotalCount = Integer.Parse(Me.txtboxAlarmDelayTotalCount.Text)
                    Else
                        m_cfgTrigger.AlarmDelayTotalCount = -1
                    End If

                    ' All three include flags are set from the one check box, while Load checks
                    ' that box when any flag is set. For example, a trigger stored with only
                    ' warnings included comes back with all three flags set after OK.
                    m_cfgTrigger.AlarmDelayIncludeAlarms = Me.chkboxAlarmDelaysEnabled.Checked
                    m_cfgTrigger.AlarmDelayIncludeWarnings = Me.chkboxAlarmDelaysEnabled.Checked
                    m_cfgTrigger.AlarmDelayIncludeFaults = Me.chkboxAlarmDelaysEnabled.Checked

                    ' This is the only place the dialog is given OK.
                    Me.DialogResult = System.Windows.Forms.DialogResult.OK

                End If

            End If

        End If

    End Sub

#End Region

    ' ******************************************************************************************
    ' *** Properties ***************************************************************************
    ' ******************************************************************************************

#Region "Properties"

    ''' <summary>
    ''' The caller sets the trigger before showing the dialog and reads it afterwards. The setter
    ''' stores the reference, so the changes made by OK are visible through the object the caller
    ''' passed.
    ''' </summary>
    Public Property Config() As ConfigAlarmTrigger
        Get
            Return m_cfgTrigger
        End Get
        Set(ByVal value As ConfigAlarmTrigger)
            m_cfgTrigger = value
        End Set
    End Property

#End Region

    ' ******************************************************************************************
    ' *** Support Functions ********************************************************************
    ' ******************************************************************************************
#Region "Support Functions"
    ''' <summary>
    ''' Enables or disables the two count boxes and their three labels together. Callers pass
    ''' whether the delay box is both enabled and checked.
    ''' </summary>
    Private Sub EnableAlarmDelay(ByVal isEnabled As Boolean)

        Me.txtboxAlarmDelayTotalCount.Enabled = isEnabled
        Me.txtboxAlarmDelayCount.Enabled = isEnabled
        Me.lblAlarmDelayInfo.Enabled = isEnabled
        Me.lblXStatusFlags.Enabled = isEnabled
        Me.lblYSamples.Enabled = isEnabled

    End Sub

    ''' <summary>
    ''' Rebuilds the units list for the selected data type and aggregate. Candidates are the units
    ''' UnitServices lists for the data type, plus the units of every data set with that data type
    ''' and aggregate type. Duplicates and units with an empty NameLong are skipped. Nothing happens
    ''' when no data type is selected.
    ''' </summary>
    Private Sub UpdateUnitsComboBox()
        Dim itemType As ComboBoxItem
        Dim typData As DataType
        Dim typFunc As AggregateFunctionType
        Dim typUnit As Units
        Dim cfgData As ConfigDataSet
        Dim intIndex As Integer
        If cmbDataType.SelectedIndex >= 0 Then

            itemType = CType(cmbDataType.SelectedItem, ComboBoxItem)
            If Not itemType.Data Is Nothing Then

                typData = CType(itemType.Data, DataType)
                ' With no aggregate selected, typFunc stays None, so only data sets whose
                ' AggregateType equals None contribute units.
                typFunc = AggregateFunctionTypes.None
                If cmbAggregateType.SelectedIndex >= 0 Then
                    itemType = CType(cmbAggregateType.SelectedItem, ComboBoxItem)
                    If Not itemType.Data Is Nothing Then
                        typFunc = CType(itemType.Data, AggregateFunctionType)
                    End If
                End If

                With cmbUnits
                    typUnit = UnitTypes.None
                    ' The current unit is read before the list is cleared, so it survives when
                    ' still offered.
                    If .SelectedIndex >= 0 Then
                        itemType = CType(.SelectedItem, ComboBoxItem)
                        If Not itemType.Data Is Nothing Then
                            typUnit = CType(itemType.Data, Units)
                        End If
                    End If
                    .BeginUpdate()
                    .Items.Clear()
                    For Each typItem As Units In UnitServices.DataTypeUnits(typData)
                        If typItem.NameLong.Length > 0 AndAlso ComboBoxItem.FindItem(typItem, cmbUnits) < 0 Then
                            .Items.Add(New ComboBoxItem(typItem.NameLong, typItem))
                        End If
                    Next
                    For Each cfgData In DataSetServices.Items
                        If Not cfgData Is Nothing Then
                            If cfgData.DataType.Equals(typData) Then
                                If cfgData.AggregateType.Equals(typFunc) Then
                                    If cfgData.Units.NameLong.Length > 0 AndAlso _
                                        ComboBoxItem.FindItem(cfgData.Units, cmbUnits) < 0 Then
                                        .Items.Add(New ComboBoxItem(cfgData.Units.NameLong, cfgData.Units))
                                    End If
                                End If
                            End If
                        End If
                    Next
                    .EndUpdate()
                    ' The selection falls back in steps: the previous unit, then the data type's
                    ' default unit, then the first entry. For example, switching to a data type
                    ' that does not offer the current unit selects that type's default if listed,
                    ' else index 0.
                    intIndex = ComboBoxItem.FindItem(typUnit, cmbUnits)
                    If intIndex < 0 Then
                        typUnit = UnitServices.GetDefault(typData)
                        intIndex = ComboBoxItem.FindItem(typUnit, cmbUnits)
                        If intIndex < 0 Then intIndex = 0
                    End If
                    ' An empty list gets no selection, and btnOK then skips the units check.
                    If .Items.Count > 0 Then .SelectedIndex = intIndex
                End With

            End If

        End If

    End Sub

    ''' <summary>
    ''' Checks the limits page in a fixed order and stops at the first failure, whose message has
    ''' already been shown. First at least one limit must be checked. Next, each checked value must
    ''' be present and numeric, tested alarm high, warning high, warning low, then alarm low. The
    ''' delay counts must be whole numbers when the delay box is checked. Last come the limit
    ''' ordering and the delay ranges.
    ''' </summary>
    Private Function ValidateLimits() As Boolean

        If Not Me.chkAlarmHigh.Checked AndAlso Not Me.chkAlarmLow.Checked AndAlso _
           Not Me.chkWarningHigh.Checked AndAlso Not Me.chkWarningLow.Checked Then
            Me.tabMain.SelectedTab = Me.pgLimits
            Me.chkAlarmHigh.Focus()
            MessageBox.Show(Strings.ErrorAlarmTriggerLimitMustEnableAtLeast1, _
                MessageBoxType.Information)
            Return False

        ElseIf Me.chkAlarmHigh.Checked AndAlso Not ValidateLimitTextBox(Me.txtAlarmHigh) Then
            Return False

        ElseIf Me.chkWarningHigh.Checked AndAlso Not ValidateLimitTextBox(Me.txtWarningHigh) Then
            Return False

        ElseIf Me.chkWarningLow.Checked AndAlso Not ValidateLimitTextBox(Me.txtWarningLow) Then
            Return False

        ElseIf Me.chkAlarmLow.Checked AndAlso Not ValidateLimitTextBox(Me.txtAlarmLow) Then
            Return False

        ElseIf Me.chkboxAlarmDelaysEnabled.Checked AndAlso Not ValidateLimitTextBox(Me.txtboxAlarmDelayCount) Then
            Return False
        ElseIf Me.chkboxAlarmDelaysEnabled.Checked AndAlso Not ValidateLimitTextBox(Me.txtboxAlarmDelayTotalCount) Then

            Return False

        Else

            ' Enabled limits must be strictly ordered alarm high > warning high > warning low >
            ' alarm low. Every pair of enabled limits is compared, so a disabled limit does not
            ' break the chain. For example, 100, 90, 10, 0 passes, but a warning high of 100 equal
            ' to an alarm high of 100 fails because equal values are rejected.
            If Me.chkAlarmHigh.Checked Then
                If Me.chkWarningHigh.Checked AndAlso _
                    Not ValidateLimitTextIsGreater(Me.txtAlarmHigh, Me.txtWarningHigh) Then
                    Return False
                ElseIf Me.chkWarningLow.Checked AndAlso _
                    Not ValidateLimitTextIsGreater(Me.txtAlarmHigh, Me.txtWarningLow) Then
                    Return False
                ElseIf Me.chkAlarmLow.Checked AndAlso _
                    Not ValidateLimitTextIsGreater(Me.txtAlarmHigh, Me.txtAlarmLow) Then
                    Return False
                End If
            End If

            If Me.chkWarningHigh.Checked Then
                If Me.chkWarningLow.Checked AndAlso _
                    Not ValidateLimitTextIsGreater(Me.txtWarningHigh, Me.txtWarningLow) Then
                    Return False
                ElseIf Me.chkAlarmLow.Checked AndAlso _
                    Not ValidateLimitTextIsGreater(Me.txtWarningHigh, Me.txtAlarmLow) Then
                    Return False
                End If
            End If

            If Me.chkWarningLow.Checked AndAlso _
                Me.chkAlarmLow.Checked AndAlso _
                Not ValidateLimitTextIsGreater(Me.txtWarningLow, Me.txtAlarmLow) Then
                Return False
            Else
                If Me.chkboxAlarmDelaysEnabled.Checked Then
                    ' These counts are validated only while the delay checkbox is checked. When it
                    ' is unchecked, a box holding an Integer is saved as that count, any other text
                    ' as -1.
                    Dim intXCount As Integer = Integer.Parse(Me.txtboxAlarmDelayCount.Text)
                    Dim intYQuantity As Integer = Integer.Parse(Me.txtboxAlarmDelayTotalCount.Text)
                    ' Both counts must lie between 1 and 1440, and the X count may not exceed the
                    ' Y count. For example, X 3 with Y 5 passes, while X 6 with Y 5 fails and X 0
                    ' fails. Integer.Parse reads text that ValidateLimitTextBox already required
                    ' to be an Integer.
                    If intXCount <= 0 Then
                        MessageBox.Show( _
                            String.Format(Strings.ErrorAlarmTriggerLimitValueNotGreater, _
                                    CType(Me.txtboxAlarmDelayCount.Tag, AlarmLimitType).Name, "0"), _
                            MessageBoxType.Information)
                        Return False
                    End If

                    If intYQuantity <= 0 Then
                        MessageBox.Show( _
                            String.Format(Strings.ErrorAlarmTriggerLimitValueNotGreater, _
                                    CType(Me.txtboxAlarmDelayTotalCount.Tag, AlarmLimitType).Name, "0"), _
                            MessageBoxType.Information)
                        Return False
                    End If

                    If intXCount > 1440 Then
                        MessageBox.Show( _
                            String.Format(Strings.ErrorAlarmDelayValueNotLessThan, _
                                    CType(Me.txtboxAlarmDelayCount.Tag, AlarmLimitType).Name, _
                                          1440.ToString), _
                            MessageBoxType.Information)
                        Return False
                    End If

                    If intYQuantity > 1440 Then
                        MessageBox.Show( _
                            String.Format(Strings.ErrorAlarmDelayValueNotLessThan, _
                                    CType(Me.txtboxAlarmDelayTotalCount.Tag, AlarmLimitType).Name, _
                                          1440.ToString), _
                            MessageBoxType.Information)
                        Return False
                    End If

                    If intXCount > intYQuantity Then
                        MessageBox.Show( _
                            String.Format(Strings.ErrorAlarmDelayValueNotLessThan, _
                                    CType(Me.txtboxAlarmDelayCount.Tag, AlarmLimitType).Name, _
                                    CType(Me.txtboxAlarmDelayTotalCount.Tag, AlarmLimitType).Name), _
                            MessageBoxType.Information)
                        Return False
                    End If
                End If

                Return True
            End If

        End If

    End Function

    ''' <summary>
    ''' Checks one value box. It returns False without a message when the box or its Tag is Nothing.
    ''' Otherwise it trims the text in place and rejects empty or non-numeric text with a message
    ''' naming the limit type from the Tag, switching to the limits page and focusing the box.
    ''' </summary>
    Private Function ValidateLimitTextBox( _
            ByVal txtField As TextBox _
            ) As Boolean

        If txtField Is Nothing Then
            Return False
        ElseIf txtField.Tag Is Nothing Then
            Return False
        Else
            Dim typLimit As AlarmLimitType = CType(txtField.Tag, AlarmLimitType)

            ' The trimmed text is written back, so the later Double.Parse calls in btnOK and
            ' ValidateLimitTextIsGreater read it without spaces.
            txtField.Text = txtField.Text.Trim

            If txtField.Text.Length <= 0 Then
                Me.tabMain.SelectedTab = Me.pgLimits
                MessageBox.Show( _
                    String.Format(Strings.ErrorAlarmTriggerLimitMustEnterValue, typLimit.Name), _
                    MessageBoxType.Information)
                txtField.Focus()
                Return False
            Else

                Dim fltValue As Double
                ' The text is parsed with the current culture and NumberStyles.Number, which
                ' allows a sign, a decimal point and thousands separators. The delay counts are
                ' saved as Integers, so they must parse as one as well.
                If Not Double.TryParse(txtField.Text, Globalization.NumberStyles.Number, _
                    Nothing, fltValue) OrElse _
                    ((txtField Is Me.txtboxAlarmDelayCount OrElse txtField Is Me.txtboxAlarmDelayTotalCount) AndAlso _
                     Not Integer.TryParse(txtField.Text, Nothing)) Then
                    Me.tabMain.SelectedTab = Me.pgLimits
                    MessageBox.Show( _
                        String.Format(Strings.ErrorAlarmTriggerLimitNotNumeric, typLimit.Name), _
                        MessageBoxType.Information)
                    txtField.Focus()
                    Return False
                Else
                    Return True
                End If

            End If

        End If

    End Function

    ''' <summary>
    ''' Returns True only when the first box's value is strictly greater than the second's. For
    ''' example, 90 against 10 passes, and 10 against 10 fails with a message naming both limit
    ''' types. Missing boxes or Tags, or text that fails to parse, return False without a message;
    ''' ValidateLimits checks each box with ValidateLimitTextBox before calling this.
    ''' </summary>
    Private Function ValidateLimitTextIsGreater( _
            ByVal txtLimit1 As TextBox, _
            ByVal txtLimit2 As TextBox _
            ) As Boolean

        If txtLimit1 Is Nothing OrElse txtLimit2 Is Nothing Then
            Return False
        ElseIf txtLimit1.Tag Is Nothing OrElse txtLimit2.Tag Is Nothing Then
            Return False
        Else
            Try

                If Double.Parse(txtLimit1.Text) <= Double.Parse(txtLimit2.Text) Then
                    Me.tabMain.SelectedTab = Me.pgLimits
                    MessageBox.Show( _
                        String.Format(Strings.ErrorAlarmTriggerLimitValueNotGreater, _
                            CType(txtLimit1.Tag, AlarmLimitType).Name, _
                            CType(txtLimit2.Tag, AlarmLimitType).Name), _
                        MessageBoxType.Information)
                    Return False
                End If

            Catch

                Return False

            End Try

            Return True

        End If

    End Function

#End Region


End Class
End Namespace
