' A dialog edits a standard particle report configuration: name, owner, visibility, cleanroom
' standard, class level, room details, locations, particle sizes and the static time range. The
' caller must assign Config before showing it, because Load fills every control from that object
' and aborts the dialog when the config or its location or particle size collections are missing.
' Choosing a standard rebuilds the class level, air flow and room status lists and sets two
' standard flags. Choosing a class level rebuilds the particle size list and hides the sizes the
' standard rules out. OK validates each tab in turn and writes the values back into the same
' config object only after the current user re-authenticates.
Imports System.Globalization
Imports System.Text
Imports DortaTra.Client.Security.SecurityWindowServices
Imports DortaTra.Core
Imports DortaTra.DataStructures.DataSets
Imports DortaTra.DataStructures.Locations
Imports DortaTra.Database
Imports DortaTra.Database.DataSets
Imports DortaTra.WinForms
Imports Bribelio.DortaTra.Service.ParticleStandards

Namespace ParticleStandards
Public Class FormSetupStdReport

    ''' <summary>
    ''' Short date pattern of the current culture, read once in the constructor and applied to every
    ''' date picker so dates show in the user's locale.
    ''' </summary>
    Private ReadOnly CultureShortDateFormat As String

    ''' <summary>
    ''' Config being edited, set through Config; btnOK_Click changes this object in place rather
    ''' than returning a copy.
    ''' </summary>
    Private m_cfgReport As ConfigStdReport = Nothing
    ''' <summary>
    ''' Set by cmbStandard_SelectedIndexChanged from the chosen standard's name; it controls whether
    ''' operator and test time are shown and required, the M descriptor checks, and filtering by
    ''' concentration limit.
    ''' </summary>
    Private b_IsISO14644_1_2015 As Boolean
    ''' <summary>
    ''' Set alongside the ISO flag; when true, the class level handler keeps only the "0.5" and
    ''' "5.0" particle sizes in the list.
    ''' </summary>
    Private b_IsEUGMPAnnex1_2009 As Boolean
    ''' <summary>
    ''' Particle sizes taken out of the checked list by the class level handler, mapped to whether
    ''' each was checked at removal, kept sorted by DataType.
    ''' </summary>
    Private m_ExcludedParticleSizes As SortedDictionary(Of DataType, Boolean) = New SortedDictionary(Of DataType, Boolean)
    ''' <summary>
    ''' Balloon tooltip on the excluded sizes label; under the ISO standard it lists the sizes that
    ''' were filtered out.
    ''' </summary>
    Private m_ExcludeParticleSizesTooltip As ToolTip
    ''' <summary>
    ''' Distinct airborne particle count data types gathered from the data sets. Entries are only
    ''' ever added, never removed, so the list grows across calls and stays free of duplicates
    ''' through the Contains check.
    ''' </summary>
    Private colItems As ArrayList = New ArrayList

    ''' <summary>
    ''' Only records the culture date pattern; all control filling waits for Load, once Config has
    ''' been assigned.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        CultureShortDateFormat = CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern
    End Sub

    Private Sub FormSetupStdReport_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' verify we have a config to set up
        If m_cfgReport Is Nothing OrElse m_cfgReport.Locations Is Nothing OrElse m_cfgReport.ParticleSizes Is Nothing Then
            ' Abort tells the caller the dialog could not run; the early exit means none of the
            ' controls below get filled.
            DialogResult = Windows.Forms.DialogResult.Abort
            Exit Sub
        End If
        m_ExcludeParticleSizesTooltip = New ToolTip()
        m_ExcludeParticleSizesTooltip.IsBalloon = True
        ' Starts with empty text; the class level handler fills in the real excluded size list
        ' once it filters sizes.
        m_ExcludeParticleSizesTooltip.SetToolTip(lblExcludedParticleSizes, String.Empty)

        ' Limits the name to 32 characters at entry, so a longer name can never reach the save
        ' step.
        txtName.MaxLength = 32
        txtName.Text = m_cfgReport.Name

        ActiveControl = txtName


        ' build our list of users
        ' populate our room status/room air flow combo boxes
        Dim item As Global.Security.ConfigUser
        Dim item2 As ConfigLocation
        Dim index As Integer
        Dim selected As Boolean
        Dim unit As Units
        Dim standard As StdRules

        ' Build owners drop down
        cmbOwner.BeginUpdate()
        cmbOwner.Items.Clear()
        For Each item In DortaTra.Database.Database.UserServices.Items
            ' Users with an empty full name are left out, so they can't be picked as owner.
            If Not item Is Nothing AndAlso item.NameFull.Length > 0 Then
                index = cmbOwner.Items.Add(item)
                ' Matching on UserID selects the config's current owner; if several users share
                ' that ID, the last one added wins.
                If item.UserID = m_cfgReport.OwnerID Then cmbOwner.SelectedIndex = index
            End If
        Next
        ' insure something is selected if we have a list
        If cmbOwner.SelectedIndex < 0 AndAlso cmbOwner.Items.Count > 0 Then
            ' A new config, or one whose owner is no longer listed, falls back to the current
            ' user, and then to the first entry if the current user isn't in the list either.
            index = cmbOwner.Items.IndexOf(DortaTra.Database.Database.UserServices.CurrentUser)
            If index < 0 Then index = 0
            cmbOwner.SelectedIndex = index
        End If
        cmbOwner.EndUpdate()

        ' build view rights drop down
        cmbViewRights.BeginUpdate()
        cmbViewRights.Items.Clear()
        ' Each item's Data holds the IsPublic value, so FindItem below maps the config's flag
        ' straight onto the entry to select.
        cmbViewRights.Items.Add(New ComboBoxItem(Strings.ViewableByPrivate, False))
        cmbViewRights.Items.Add(New ComboBoxItem(Strings.ViewableByPublic, True))
        cmbViewRights.EndUpdate()
        ' set current rights selected based on config
        index = ComboBoxItem.FindItem(m_cfgReport.IsPublic, cmbViewRights)
        ' If FindItem gives -1, nothing is selected, and btnOK_Click then stops with the view
        ' rights error.
        cmbViewRights.SelectedIndex = index

        ' prevent updates if the current user doesn't have rights
        item = DortaTra.Database.Database.UserServices.CurrentUser
        ' Only users whose authority compares at or above Admin can change owner and visibility;
        ' with no current user, both combos are disabled.
        selected = If(Not item Is Nothing, item.Authority.CompareTo(Global.Security.UserAuthorities.Admin) >= 0, False)
        cmbOwner.Enabled = selected
        cmbViewRights.Enabled = selected

        ' build room air flow drop down
        cmbRoomAirFlow.BeginUpdate()
        ' Names start empty; cmbStandard_SelectedIndexChanged replaces them with the wording of
        ' the chosen standard.
        cmbRoomAirFlow.Items.Add(New ComboBoxItem(String.Empty, RoomAirFlow.Detailed))
        cmbRoomAirFlow.Items.Add(New ComboBoxItem(String.Empty, RoomAirFlow.Summary))
        index = ComboBoxItem.FindItem(m_cfgReport.RoomAirFlow, cmbRoomAirFlow)
        If index < 0 Then index = 0
        If cmbRoomAirFlow.Items.Count > 0 Then cmbRoomAirFlow.SelectedIndex = index
        cmbRoomAirFlow.EndUpdate()

        ' build standards drop down
        cmbStandard.BeginUpdate()
        cmbStandard.Items.Clear()
        For Each standard In StdServices.StandardRules
            ' The exact-type test drops only StdRulesEuGmp instances themselves, so classes
            ' derived from it still appear in the list.
            If Not (standard Is Nothing OrElse standard.GetType.Equals(GetType(Bribelio.DortaTra.Service.ParticleStandards.EU.StdRulesEuGmp))) Then
                cmbStandard.Items.Add(standard)
            End If
        Next
        ' find current standard if any is selected
        For index = cmbStandard.Items.Count - 1 To 0 Step -1
            standard = CType(cmbStandard.Items(index), StdRules)
            If standard.StandardTypeString.Equals(m_cfgReport.StandardType) Then
                cmbStandard.SelectedIndex = index
                Exit For
            End If
        Next
        ' insure something is selected if we have a list
        If cmbStandard.SelectedIndex < 0 AndAlso cmbStandard.Items.Count > 0 Then cmbStandard.SelectedIndex = 0
        cmbStandard.EndUpdate()
        ' Called directly so the class level, air flow and room status lists exist before the code
        ' below selects from them, even when no selection change event fired.
        Call cmbStandard_SelectedIndexChanged(Me, EventArgs.Empty)

        ' find current class level if any selected
        index = cmbClassLevel.Items.IndexOf(m_cfgReport.ClassLevel)
        ' A class level not found in the rebuilt list falls back to the first entry.
        If index < 0 Then index = 0
        If cmbClassLevel.Items.Count > 0 Then cmbClassLevel.SelectedIndex = index

        ' fill room area units drop down
        txtRoomArea.MaxLength = 7
        ' Three decimals with a seven-character limit: for example 125.5 shows as "125.500", which
        ' is exactly seven characters.
        txtRoomArea.Text = m_cfgReport.RoomArea.ToString("0.000")
        cmbRoomAreaUnits.BeginUpdate()
        unit = UnitTypes.FeetSquared
        cmbRoomAreaUnits.Items.Add(New ComboBoxItem(unit.NameShort, unit))
        unit = UnitTypes.MetersSquared
        cmbRoomAreaUnits.Items.Add(New ComboBoxItem(unit.NameShort, unit))
        index = ComboBoxItem.FindItem(m_cfgReport.RoomAreaUnits, cmbRoomAreaUnits)
        If index < 0 Then index = 0
        cmbRoomAreaUnits.SelectedIndex = index
        cmbRoomAreaUnits.EndUpdate()

        ' fill room status drop down
        index = ComboBoxItem.FindItem(m_cfgReport.RoomStatus, cmbRoomStatus)
        If index < 0 Then index = 0
        If cmbRoomStatus.Items.Count > 0 Then cmbRoomStatus.SelectedIndex = index

        'fill room information
        txtOperator.Text = m_cfgReport.OperatorName
        dtpTestDate.Format = DateTimePickerFormat.Custom
        dtpTestDate.CustomFormat = CultureShortDateFormat
        ' Only the date part is taken here; dtpTestTime carries the time on the fixed day
        ' 2000-01-01, and btnOK_Click joins the two again.
        dtpTestDate.Value = New Date(m_cfgReport.TestDate.Year, m_cfgReport.TestDate.Month, m_cfgReport.TestDate.Day)
        dtpTestTime.Value = New Date(2000, 1, 1, m_cfgReport.TestDate.Hour, m_cfgReport.TestDate.Minute, m_cfgReport.TestDate.Second)

        ' Build list of locations
        For Each item2 In DataSetServices.Locations
            If Not item2 Is Nothing Then
                ' A location starts checked when the config already links it by location ID.
                selected = Not m_cfgReport.Locations.GetByLocationID(item2.ID) Is Nothing
                lstLocations.Items.Add(item2, selected)
            End If
        Next

        ' build dictionary of particle sizes
        If colItems IsNot Nothing Then
            ' These list entries are temporary: the class level handler, called just below, clears
            ' lstParticleSizes and fills it again with the standard's filtering applied.
            For Each smpsettings As ConfigDataSet In DataSetServices.Items
                If smpsettings IsNot Nothing Then
                    If smpsettings.DataType.IsParticleCount() Then
                        If smpsettings.DataType.IsAirborneParticle AndAlso Not colItems.Contains(smpsettings.DataType) Then
                            colItems.Add(smpsettings.DataType)
                        End If
                    End If
                End If
            Next

            colItems.Sort()
            ' loop through all standard data types and add them to a checked list
            For Each itemObj As Object In colItems
                Dim item3 As DataType = CType(itemObj, DataType)
                selected = Not m_cfgReport.ParticleSizes.GetByDataType(item3) Is Nothing
                lstParticleSizes.Items.Add(item3, selected)
            Next
        End If

        ' start/end dates
        Call cmbClassLevel_SelectedIndexChanged(Me, EventArgs.Empty)

        dtpStaticStartDate.Format = DateTimePickerFormat.Custom
        dtpStaticStartDate.CustomFormat = CultureShortDateFormat
        dtpStaticStartDate.Value = New Date(m_cfgReport.StartTime.Year, m_cfgReport.StartTime.Month, m_cfgReport.StartTime.Day)
        ' The time is placed on 2000-01-01 so btnOK_Click can get the time of day back by
        ' subtracting that same date.
        dtpStaticStartTime.Value = New Date(2000, 1, 1, m_cfgReport.StartTime.Hour, m_cfgReport.StartTime.Minute, m_cfgReport.StartTime.Second)

        dtpStaticEndDate.Format = DateTimePickerFormat.Custom
        dtpStaticEndDate.CustomFormat = CultureShortDateFormat
        dtpStaticEndDate.Value = New Date(m_cfgReport.EndTime.Year, m_cfgReport.EndTime.Month, m_cfgReport.EndTime.Day)
        dtpStaticEndTime.Value = New Date(2000, 1, 1, m_cfgReport.EndTime.Hour, m_cfgReport.EndTime.Minute, m_cfgReport.EndTime.Second)

    End Sub

    '
    '  standards drop down has been changed
    '     we need to rebuild the class level and room status drop downs
    '
    Private Sub cmbStandard_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbStandard.SelectedIndexChanged
        ' Rebuilds every list that depends on the standard while keeping earlier selections by
        ' position where possible.
        Dim item As ComboBoxItem
        Dim index As Integer

        If cmbStandard.SelectedItem IsNot Nothing Then
            Dim std As StdRules = CType(cmbStandard.SelectedItem, StdRules)
            ' The standard is matched by the name its rules give. These two flags decide whether operator and
            ' test time are shown and required, and how particle sizes are filtered.
            b_IsISO14644_1_2015 = (std.StandardName = Global.DortaTra.Core.Strings.ParticleStandardTypeIso14644_1_2015)
            b_IsEUGMPAnnex1_2009 = (std.StandardName = Global.DortaTra.Core.Strings.ParticleStandardTypeEuGmpAnnex1_2009)

            If b_IsISO14644_1_2015 Then
                lblOperator.Visible = True
                txtOperator.Visible = True
                lblTestDate.Visible = True
                dtpTestDate.Visible = True
                dtpTestTime.Visible = True
            Else
                lblOperator.Visible = False
                txtOperator.Visible = False
                lblTestDate.Visible = False
                dtpTestDate.Visible = False
                dtpTestTime.Visible = False
            End If
            lblClassLevel.Text = std.ClassLevelHeaderName
            ' The position is saved before the list is cleared so the same row can be selected
            ' again in the new standard's list.
            index = cmbClassLevel.SelectedIndex
            cmbClassLevel.BeginUpdate()
            cmbClassLevel.Items.Clear()

            ' add all class levels
            Dim classLevelList As List(Of ClassLevel) = New List(Of ClassLevel)
            For Each level As ClassLevel In std.ConcentrationLimitTable.ClassLevels
                If level IsNot Nothing Then
                    classLevelList.Add(level)
                End If
            Next

            ' Only standards whose name contains "iso" in any case get their levels sorted by
            ' name, as strings; for example, names "10" and "9" would put "10" first.
            If std.StandardName.ToLowerInvariant().Contains("iso") Then
                classLevelList = classLevelList.OrderBy(Function(x) x.Name).ToList()
            End If


            For Each level As ClassLevel In classLevelList
                If level IsNot Nothing Then
                    cmbClassLevel.Items.Add(level)
                End If
            Next

            ' insure something is selected
            If index < 0 Then index = 2
            If index >= cmbClassLevel.Items.Count Then index = cmbClassLevel.Items.Count - 1
            If index >= 0 Then cmbClassLevel.SelectedIndex = index
            cmbClassLevel.EndUpdate()

            ' update room air flow drop down
            cmbRoomAirFlow.BeginUpdate()
            index = cmbRoomAirFlow.Items.Count - 1
            Do While index >= 0
                item = CType(cmbRoomAirFlow.Items(index), ComboBoxItem)
                If Not item Is Nothing Then
                    item.Name = std.RoomAirFlowName(DirectCast(item.Data, RoomAirFlow))
                    ' Putting the same item back at its index makes the combo show the new Name
                    ' text, because changing the property alone doesn't refresh the display.
                    cmbRoomAirFlow.Items(index) = item
                End If
                index -= 1
            Loop
            cmbRoomAirFlow.EndUpdate()

            ' update room status drop down
            index = cmbRoomStatus.SelectedIndex
            cmbRoomStatus.BeginUpdate()
            cmbRoomStatus.Items.Clear()
            For Each status As RoomStatus In std.RoomStatuses
                ' The rows come from the standard's own room statuses, and each one's Data keeps
                ' the RoomStatus that is saved.
                cmbRoomStatus.Items.Add(New ComboBoxItem(std.RoomStatusName(status), status))
            Next
            ' insure something is selected
            If index < 0 Then index = 0
            ' Clamps the kept position to the new list, e.g. position 3 with only two statuses
            ' becomes 1; with no statuses nothing is selected.
            If index >= cmbRoomStatus.Items.Count Then index = cmbRoomStatus.Items.Count - 1
            If index >= 0 Then cmbRoomStatus.SelectedIndex = index
            cmbRoomStatus.EndUpdate()
            ' The class level list changed above while the previous standard's room statuses were
            ' still listed, so the particle sizes are filtered again with the new room statuses.
            Call cmbClassLevel_SelectedIndexChanged(Me, EventArgs.Empty)
        End If
    End Sub

    ''' <summary>
    ''' Checks inputs in tab order and stops at the first failure, moving to its tab, focusing the
    ''' control and showing a message; the config is written only after every check passes and
    ''' authentication succeeds.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' Save changes
        Dim userID As Integer
        Dim isPublic As Boolean
        Dim standard As StdRules
        Dim dt1 As Date
        Dim dt2 As Date
        Dim [Operator] As String
        Dim testDate As Date
        Dim roomArea As Double
        Dim roomAreaUnits As Units
        Dim status As RoomStatus
        Dim rportLocation As ConfigStdReportLocation
        Dim particleSize As ConfigStdReportParticleSize
        Dim sizeType As DataType
        Dim cfgLocation As ConfigLocation
        Dim index As Integer
        Dim airFlow As RoomAirFlow
        Dim combo As ComboBoxItem

        ' None keeps the dialog open while validation runs (btnOK carries no DialogResult: Mono
        ' would close on it). Every early Exit Sub leaves it at None, and only the last step of a
        ' confirmed save sets it to OK.
        DialogResult = Windows.Forms.DialogResult.None

        'verify we can only be called if we have a valid config data table
        If Not (m_cfgReport Is Nothing OrElse m_cfgReport.Locations Is Nothing OrElse m_cfgReport.ParticleSizes Is Nothing) Then
            ' prevent double click of OK button
            btnOK.Focus()

            ' Validate name/owner
            txtName.Text = txtName.Text.Trim
            If txtName.Text.Length <= 0 Then
                tabMain.SelectedTab = pgGeneral
                txtName.Focus()
                MessageBox.Show(Strings.ErrorDataTableMustEnterName, MessageBoxType.Exclamation)
                Exit Sub
            ElseIf cmbOwner.SelectedIndex < 0 Then
                tabMain.SelectedTab = pgGeneral
                cmbOwner.Focus()
                MessageBox.Show(Strings.ErrorDataTableMustSelectOwner, MessageBoxType.Exclamation)
                Exit Sub
            End If
            userID = CType(cmbOwner.SelectedItem, Global.Security.ConfigUser).UserID

            ' verify the owner still exists
            If DortaTra.Database.Database.UserServices.Items.Item(userID) Is Nothing Then
                tabMain.SelectedTab = pgGeneral
                cmbOwner.Focus()
                MessageBox.Show(Strings.ErrorDataTableOwnerDoesntExist, MessageBoxType.Stop)
                Exit Sub
            End If

            ' check if we already have one with the same name,owner,locations,particles
            index = -1
            ' A new report passes -1 so that no existing report is skipped in the uniqueness
            ' check; an existing one passes its own ID so it doesn't clash with itself.
            If Not Me.m_cfgReport.IsNew() Then index = m_cfgReport.StdReportID
            If Not StdReportServices.IsNameUnique(txtName.Text, userID, index) Then
                tabMain.SelectedTab = pgGeneral
                txtName.Focus()
                MessageBox.Show(Strings.ErrorDataTableNameAndOwnerNotUnique, MessageBoxType.Exclamation)
                Exit Sub
            End If

            ' verify view rights are selected
            If cmbViewRights.SelectedIndex < 0 Then
                tabMain.SelectedTab = pgGeneral
                cmbViewRights.Focus()
                MessageBox.Show(Strings.ErrorDataTableMustSelectViewRights, MessageBoxType.Exclamation)
                Exit Sub
            End If
            combo = CType(cmbViewRights.SelectedItem, ComboBoxItem)
            isPublic = DirectCast(combo.Data, Boolean)

            ' verify we have a standard selected
            standard = Nothing
            If cmbStandard.SelectedIndex >= 0 Then standard = CType(cmbStandard.Items(cmbStandard.SelectedIndex), StdRules)
            If standard Is Nothing Then
                tabMain.SelectedTab = pgCleanroom
                cmbStandard.Focus()
                MessageBox.Show(Strings.ErrorStdReportMustSelectStandard, MessageBoxType.Exclamation)
                Exit Sub
            End If

            ' verify we have a Class Level
            If cmbClassLevel.SelectedIndex < 0 Then
                tabMain.SelectedTab = pgCleanroom
                cmbClassLevel.Focus()
                MessageBox.Show(Strings.ErrorStdReportMustSelectClassLevel, MessageBoxType.Exclamation)
                Exit Sub
            End If

            ' verify we have room area units
            combo = Nothing
            If cmbRoomAreaUnits.SelectedIndex >= 0 Then combo = CType(cmbRoomAreaUnits.SelectedItem, ComboBoxItem)
            If combo Is Nothing Then
                tabMain.SelectedTab = pgCleanroom
                cmbRoomAreaUnits.Focus()
                MessageBox.Show(Strings.ErrorStdReportMustSelectRoomAreaUnits, MessageBoxType.Exclamation)
                Exit Sub
            End If
            roomAreaUnits = CType(combo.Data, Units)

            ' verify we have a room area
            If txtRoomArea.Text.Length <= 0 Then
                tabMain.SelectedTab = pgCleanroom
                txtRoomArea.Focus()
                MessageBox.Show(Strings.ErrorStdReportMustEnterRoomArea, MessageBoxType.Exclamation)
                Exit Sub
            ElseIf Not Double.TryParse(txtRoomArea.Text,
                                       System.Globalization.NumberStyles.Number,
                                       Nothing,
                                       roomArea) Then
                tabMain.SelectedTab = pgCleanroom
                txtRoomArea.Focus()
                MessageBox.Show(Strings.ErrorStdReportRoomAreaNotNumeric, MessageBoxType.Exclamation)
                Exit Sub
            ElseIf roomArea < 0.001 Then
                tabMain.SelectedTab = pgCleanroom
                txtRoomArea.Focus()
                MessageBox.Show(String.Format(Strings.ErrorStdReportRoomAreaTooSmall, 0.001.ToString("0.000")), MessageBoxType.Exclamation)
                Exit Sub
            End If

            ' verify we have a room air flow
            combo = Nothing
            If cmbRoomAirFlow.SelectedIndex >= 0 Then combo = CType(cmbRoomAirFlow.SelectedItem, ComboBoxItem)
            If combo Is Nothing Then
                tabMain.SelectedTab = pgCleanroom
                cmbRoomAirFlow.Focus()
                MessageBox.Show(Strings.ErrorStdReportMustSelectAirFlow, MessageBoxType.Exclamation)
                Exit Sub
            End If
            airFlow = DirectCast(combo.Data, RoomAirFlow)

            ' verify we have a room status
            combo = Nothing
            If cmbRoomStatus.SelectedIndex >= 0 Then combo = CType(cmbRoomStatus.SelectedItem, ComboBoxItem)
            If combo Is Nothing Then
                tabMain.SelectedTab = pgCleanroom
                cmbRoomStatus.Focus()
                MessageBox.Show(Strings.ErrorStdReportMustSelectRoomStatus, MessageBoxType.Exclamation)
                Exit Sub
            End If
            status = DirectCast(combo.Data, RoomStatus)


            ' verify we have locations selected
            If lstLocations.CheckedItems.Count <= 0 Then
                tabMain.SelectedTab = pgData
                lstLocations.Focus()
                MessageBox.Show(Strings.ErrorStdReportMustSelectLocation, MessageBoxType.Exclamation)
                Exit Sub
            End If

            ' Verify we have particle sizes selected
            If lstParticleSizes.CheckedItems.Count <= 0 Then
                tabMain.SelectedTab = pgData
                lstParticleSizes.Focus()
                MessageBox.Show(Strings.ErrorStdReportMustSelectParticleSize, MessageBoxType.Exclamation)
                Exit Sub
            End If

            ' verify valid range for static start/end times
            dt1 = dtpStaticStartDate.Value
            ' Subtracting the fixed day 2000-01-01 from the time picker leaves only the time of
            ' day; for example 14:30:00 becomes a 14h30m span added to the chosen start date.
            dt1 = dt1.Add(dtpStaticStartTime.Value.Subtract(New Date(2000, 1, 1)))
            dt2 = dtpStaticEndDate.Value
            dt2 = dt2.Add(dtpStaticEndTime.Value.Subtract(New Date(2000, 1, 1)))
            ' Equal start and end are rejected too, so the range always has a length above zero.
            If dt1 >= dt2 Then
                tabMain.SelectedTab = pgData
                If dtpStaticStartDate.Enabled Then dtpStaticStartDate.Focus()
                MessageBox.Show(Strings.ErrorDataTableStaticStartGreaterThanEnd, MessageBoxType.Exclamation)
                Exit Sub
            End If

            ' verify valid range for operator and test date/time
            testDate = dtpTestDate.Value
            ' Built the same way as the static range; it is saved even when the standard hides the
            ' test date pickers.
            testDate = testDate.Add(dtpTestTime.Value.Subtract(New Date(2000, 1, 1)))
            If b_IsISO14644_1_2015 AndAlso String.IsNullOrEmpty(txtOperator.Text) Then
                tabMain.SelectedTab = pgCleanroom
                txtOperator.Focus()
                MessageBox.Show(Strings.ErrorNoOperatorName, MessageBoxType.Exclamation)
                ' When not under ISO the operator text is still saved, and it holds whatever Load
                ' put in the hidden box.
                Exit Sub
            Else : [Operator] = txtOperator.Text
            End If

            'verify if M descriptor too is selected
            index = -1
            ' Looks for the "5.0" size among the checked items; setting i to the count ends the
            ' loop at the first match.
            For i As Integer = 0 To lstParticleSizes.CheckedItems.Count - 1 Step 1
                If (CType(lstParticleSizes.CheckedItems(i), DataStructures.DataSets.DataType).TypeString = "5.0") Then
                    index = i
                    i = lstParticleSizes.CheckedItems.Count
                End If
            Next

            If b_IsISO14644_1_2015 Then
                If index >= 0 Then
                    ' Under ISO, "5.0" as the only checked size is refused: checking just "5.0"
                    ' gives a count of 1 and the save stops, while "5.0" together with "0.5"
                    ' passes.
                    If lstParticleSizes.CheckedItems.Count = 1 Then
                        Dim msg As String = Strings.ErrorMDescriptorWithoutBackingParticleSize
                        MessageBox.Show(msg, MessageBoxType.Exclamation)
                        Return
                    End If
                End If
            End If

            ' confirm password
            If AuthenticateCurrentUser() Then
                ' update config data
                m_cfgReport.Name = txtName.Text
                m_cfgReport.OwnerID = userID
                m_cfgReport.IsPublic = isPublic
                m_cfgReport.StartTime = dt1
                m_cfgReport.EndTime = dt2
                m_cfgReport.TestDate = testDate
                ' The standard is stored by its type string, which is how Load matches it again in
                ' cmbStandard.
                m_cfgReport.StandardType = standard.StandardTypeString
                m_cfgReport.ClassLevel = CType(cmbClassLevel.SelectedItem, ClassLevel)
                m_cfgReport.RoomArea = roomArea
                m_cfgReport.RoomAreaUnits = roomAreaUnits
                m_cfgReport.RoomAirFlow = airFlow
                m_cfgReport.RoomStatus = status
                m_cfgReport.OperatorName = [Operator]

                ' update locations
                index = lstLocations.Items.Count - 1
                Do While index >= 0
                    cfgLocation = CType(lstLocations.Items(index), ConfigLocation)
                    If Not cfgLocation Is Nothing Then
                        rportLocation = m_cfgReport.Locations.GetByLocationID(cfgLocation.ID)
                        If lstLocations.GetItemChecked(index) Then
                            If rportLocation Is Nothing Then
                                rportLocation = New ConfigStdReportLocation
                                If Not rportLocation Is Nothing Then
                                    rportLocation.StdReportID = m_cfgReport.StdReportID
                                    rportLocation.LocationID = cfgLocation.ID
                                    m_cfgReport.Locations.Add(rportLocation)
                                End If
                            End If
                        Else
                            If Not rportLocation Is Nothing Then
                                m_cfgReport.Locations.Remove(rportLocation)
                            End If
                        End If
                    End If
                    index -= 1
                Loop

                ' update particle sizes
                m_cfgReport.ParticleSizes.Clear()
                index = lstParticleSizes.Items.Count - 1
                Do While index >= 0
                    sizeType = CType(lstParticleSizes.Items(index), DataType)
                    particleSize = m_cfgReport.ParticleSizes.GetByDataType(sizeType)
                    If lstParticleSizes.GetItemChecked(index) Then
                        If particleSize Is Nothing Then
                            particleSize = New ConfigStdReportParticleSize
                            If Not particleSize Is Nothing Then
                                particleSize.StdReportID = m_cfgReport.StdReportID
                                particleSize.ParticleSize = sizeType
                                m_cfgReport.ParticleSizes.Add(particleSize)
                            End If
                        End If
                    End If
                    index -= 1
                Loop

                ' Setting OK here is what closes the dialog and tells the caller the config was
                ' updated.
                DialogResult = Windows.Forms.DialogResult.OK
            End If
        End If
    End Sub


    'Selecting M Descriptor checkbox in particle size list
    Private Sub lstParticleSizes_ItemCheck(sender As Object, e As Windows.Forms.ItemCheckEventArgs) Handles lstParticleSizes.ItemCheck
        ' Only matters under ISO, with class level "5" and the "5.0" size, where that size serves
        ' as the M descriptor.
        If b_IsISO14644_1_2015 Then
            If Not (cmbClassLevel.SelectedIndex < 0 Or cmbRoomStatus.SelectedIndex < 0) Then
                ' ItemCheck fires before the check state changes, so the new state is read from
                ' e.NewValue and not from the list.
                Dim sizeType As DataType = CType(lstParticleSizes.Items(e.Index), DataType)
                If (CType(cmbClassLevel.SelectedItem, ClassLevel).Name = "5") Then
                    If (sizeType.TypeString = "5.0") Then
                        If (e.NewValue = CheckState.Checked) Then
                            ShowMDescriptorLabelToggle(True)
                        Else
                            ShowMDescriptorLabelToggle(False)
                        End If
                        ' The call above resets the particle list height, so the excluded label
                        ' layout is applied again from its current visibility: M message shown
                        ' gives 124, then 109 with the label.
                        ShowExcludedSamplesToggle(lblExcludedParticleSizes.Visible)
                    End If

                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the particle size list from colItems and then removes the sizes the current
    ''' standard rules out for this class level and room status. Check marks come from the saved
    ''' config, not from the boxes the user ticked before.
    ''' </summary>
    Private Sub cmbClassLevel_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbClassLevel.SelectedIndexChanged
        lstParticleSizes.Items.Clear()
        For Each smpsettings As ConfigDataSet In DataSetServices.Items
            If smpsettings IsNot Nothing Then
                If smpsettings.DataType.IsParticleCount() Then
                    If smpsettings.DataType.IsAirborneParticle AndAlso Not colItems.Contains(smpsettings.DataType) Then
                        colItems.Add(smpsettings.DataType)
                    End If
                End If
            End If
        Next

        ' Sorted with DataType's default ordering so sizes keep a stable order between rebuilds.
        colItems.Sort()
        ' loop through all standard data types and add them to a checked list
        For Each item As Object In colItems
            Dim item3 As DataType = CType(item, DataType)
            Dim selected As Boolean = Not m_cfgReport.ParticleSizes.GetByDataType(item3) Is Nothing
            lstParticleSizes.Items.Add(item3, selected)
        Next

        If b_IsISO14644_1_2015 Then
            ' Check if the selected size is below the threshold in Limit of Detection table
            Dim standard As StdRules = Nothing
            If Not cmbStandard.SelectedIndex < 0 Then standard = CType(cmbStandard.Items(cmbStandard.SelectedIndex), StdRules)
            ' Under ISO the header is replaced with the generic class level text, whatever the
            ' standard's own header said.
            lblClassLevel.Text = Strings.ParticleStandardClassLevel
            If Not (IsNothing(standard) Or cmbClassLevel.SelectedIndex < 0 Or cmbRoomStatus.SelectedIndex < 0) Then
                ShowMDescriptorLabelToggle(False)
                Dim selectedClassLevel As ClassLevel = CType(cmbClassLevel.SelectedItem, ClassLevel)
                Dim selectedRoomStatus As RoomStatus = CType(CType(cmbRoomStatus.SelectedItem, ComboBoxItem).Data, RoomStatus)
                Dim pSizeType As DataType
                Dim value As Double

                m_ExcludedParticleSizes.Clear()
                For i As Integer = 0 To lstParticleSizes.Items.Count - 1 Step 1
                    pSizeType = CType(lstParticleSizes.Items(i), DataType)
                    ' A limit of zero or less for this class, status and size means the standard
                    ' sets no limit for it, so the size is taken out of the list.
                    value = standard.ConcentrationLimit(selectedClassLevel, selectedRoomStatus, pSizeType)
                    If value <= 0 Then
                        ' Class type "5" with size "5.0" is kept even without a limit because it
                        ' stands for the M descriptor; if it is checked, the M message is shown.
                        If Not (selectedClassLevel.Type = "5" And pSizeType.TypeString = "5.0") Then
                            ' The check state is stored so the size can be put back with the same
                            ' state later.
                            m_ExcludedParticleSizes.Add(pSizeType, lstParticleSizes.GetItemChecked(i))
                        ElseIf lstParticleSizes.GetItemChecked(i) Then
                            'The M descriptor is selected in the list
                            ShowMDescriptorLabelToggle(True)
                        End If
                    End If
                Next

                If m_ExcludedParticleSizes.Count > 0 Then
                    Dim exludedParticleList As StringBuilder = New StringBuilder()
                    ' The tooltip begins with a heading holding the class level name, then lists
                    ' each excluded size by name, one per line.
                    exludedParticleList.AppendLine(String.Format(Strings.StandardReportExcludedParticleSizesTooltip, selectedClassLevel.Name))
                    For Each key In m_ExcludedParticleSizes
                        ' Removal happens after the scan and not inside it, so the indexes the
                        ' scan relies on don't shift while it runs.
                        lstParticleSizes.Items.Remove(key.Key)
                        exludedParticleList.AppendLine(key.Key.Name)
                    Next
                    ' Old tooltip text is removed before the new list is set, so a previous class
                    ' level's exclusions don't stay.
                    m_ExcludeParticleSizesTooltip.RemoveAll()
                    m_ExcludeParticleSizesTooltip.SetToolTip(lblExcludedParticleSizes, exludedParticleList.ToString())
                    ShowExcludedSamplesToggle(True)
                Else : ShowExcludedSamplesToggle(False)
                End If
            End If
        ElseIf b_IsEUGMPAnnex1_2009 Then
            m_ExcludedParticleSizes.Clear()
            For i As Integer = 0 To lstParticleSizes.Items.Count - 1 Step 1
                Dim pSizeType As DataType = CType(lstParticleSizes.Items(i), DataType)
                ' Under EU GMP Annex 1 only the "0.5" and "5.0" sizes stay in the list; every
                ' other size is excluded, whether checked or not.
                If Not (pSizeType.TypeString = "5.0" Or pSizeType.TypeString = "0.5") Then
                    m_ExcludedParticleSizes.Add(pSizeType, lstParticleSizes.GetItemChecked(i))
                ElseIf lstParticleSizes.GetItemChecked(i) Then
                    'The M descriptor is selected in the list
                    ShowMDescriptorLabelToggle(True)
                End If
            Next

            'Remove exluded particle sizes
            If m_ExcludedParticleSizes.Count > 0 Then
                For Each particle In m_ExcludedParticleSizes
                    lstParticleSizes.Items.Remove(particle.Key)
                Next
                ' Unlike the ISO branch, no tooltip text is set again here, so the label shows no
                ' list of sizes.
                m_ExcludeParticleSizesTooltip.RemoveAll()
                ShowExcludedSamplesToggle(True)
            Else : ShowExcludedSamplesToggle(False)
            End If
            ShowMDescriptorLabelToggle(False)
        Else
            ShowMDescriptorLabelToggle(False)
            ShowExcludedSamplesToggle(False)
        End If

    End Sub

    ''' <summary>
    ''' Must be assigned before the form loads; Load aborts the dialog when it is Nothing or lacks
    ''' locations or particle sizes.
    ''' </summary>
    Public Property Config() As ConfigStdReport
        Get
            Return m_cfgReport
        End Get
        Set(ByVal value As ConfigStdReport)
            m_cfgReport = value
        End Set
    End Property


    ''' <summary>
    ''' Appends each excluded size back to the end of the list with the check state recorded when it
    ''' was removed, then empties the dictionary so the same sizes can't be added twice.
    ''' </summary>
    Private Sub InsertAndSortExcludedParticleSizes()
        'Adding excluded particle sizes
        For Each particle In m_ExcludedParticleSizes
            lstParticleSizes.Items.Add(particle.Key, particle.Value)
        Next

        m_ExcludedParticleSizes.Clear()
    End Sub

    ''' <summary>
    ''' Shrinks both lists from 139 to 124 to make room for the M descriptor message and restores
    ''' them when it is hidden; both lists always end at the same height.
    ''' </summary>
    Private Sub ShowMDescriptorLabelToggle(ByVal enabled As Boolean)
        If enabled Then
            lstLocations.Height = 124
            lstParticleSizes.Height = 124
            lblMDescriptorMessage.Visible = True
        Else
            lstLocations.Height = 139
            lstParticleSizes.Height = 139
            lblMDescriptorMessage.Visible = False
        End If
    End Sub

    ''' <summary>
    '''  Toggles the visibility of excluded samples from the list and toggles for the tooltip
    ''' </summary>
    Private Sub ShowExcludedSamplesToggle(ByVal enabled As Boolean)
        If enabled Then
            ' Subtracts 15 from the current height rather than setting a fixed value, so the
            ' result depends on the height left by the M descriptor toggle (139 becomes 124, 124
            ' becomes 109).
            lstParticleSizes.Height -= 15
            ' The label is placed 25 below the list's new height, e.g. at Y 134 when the list is
            ' 109 tall.
            lblExcludedParticleSizes.Location = New Point(lblExcludedParticleSizes.Location.X, lstParticleSizes.Height + 25)
            lblExcludedParticleSizes.Visible = True
        Else
            ' Hiding restores the particle list to the locations list height, which
            ' ShowMDescriptorLabelToggle sets to 124 or 139.
            lstParticleSizes.Height = lstLocations.Height
            lblExcludedParticleSizes.Visible = False
        End If
    End Sub
End Class
End Namespace
