' Shows a live status view of continuous-collection data sets as either a list or a grid,
' switching between two controllers that share the RtStatusDataSetsBaseController base. When a
' view link is shown, its arguments become filters on the task panel, and the active controller
' reads those filters back through QueryDataSetFilter. Events from the data set, alarm, location,
' instrument and status services either update rows in place or ask for a full rebuild. In-place
' updates and rebuild requests from new or retyped data sets are batched through the update timer,
' which rebuilds if flagged and then sorts. Service handlers are attached in Load and must be
' removed in Disposed.
Option Strict On
Option Explicit On
Option Infer Off

Imports DortaTra.Client.Viewing
Imports DortaTra.Core
Imports DortaTra.Database.Alarming
Imports DortaTra.Database.DataSets
Imports DortaTra.Database.Instrumentation.Devices
Imports DortaTra.Database.Locations
Imports DortaTra.Database.Statuses
Imports DortaTra.DataStructures.Alarming
Imports DortaTra.DataStructures.DataSets
Imports DortaTra.DataStructures.Instrumentation.Devices
Imports DortaTra.DataStructures.Locations
Imports DortaTra.DataStructures.Statuses
Imports DortaTra.Database

Namespace RealTimeStatus
Public Class FormViewRtStatusDataSets
    Implements DortaTra.Client.Viewing.IFormView

#Region "Constants"
    ''' <summary>
    ''' Text values accepted in the fourth view argument (index 3) to set the alarm group filter to
    ''' none or to all groups; any other string leaves the filter at none.
    ''' </summary>
    Public Const ViewArgumentFilterOptionNone As String = "None"
    Public Const ViewArgumentFilterOptionAll As String = "All"
#End Region 'Constants

#Region "Constants Private"

    ''' <summary>
    ''' Stored as the Data of each view mode combo item and compared in
    ''' cmbViewMode_SelectedIndexChanged to pick the controller, so these values must stay distinct.
    ''' </summary>
    Private Const ViewModeDetailsResourceName As String = "ListViewModeDetails"
    Private Const ViewModeGridResourceName As String = "CustomViewModeGrid"

#End Region 'Constants Private

#Region "Interface DortaTra.Client.Viewing.IFormView"

    Public Event UpdateCommand As EventHandler(Of EventArgsViewCommand) Implements IFormView.UpdateCommand

    ''' <summary>
    ''' WithEvents so ShowedView is handled here; the form passes itself to the controller it
    ''' exposes through the Controller property.
    ''' </summary>
    Private WithEvents m_ctlView As New ViewController(Me)

#Region "Properties Interface DortaTra.Client.Viewing.IFormView"

    Public ReadOnly Property Controller() As ViewController Implements IFormView.Controller
        Get
            Return Me.m_ctlView
        End Get
    End Property 'Controller

    Public ReadOnly Property Form() As System.Windows.Forms.Form Implements IFormView.Form
        Get
            Return Me
        End Get
    End Property 'Form

    Public ReadOnly Property TaskPanel() As IFormPanel Implements IFormView.TaskPanel
        Get
            Return Me.m_frmTaskPanel
        End Get
    End Property 'TaskPanel

#End Region 'Properties Interface DortaTra.Client.Viewing.IFormView

#End Region 'Interface DortaTra.Client.Viewing.IFormView

    ''' <summary>
    ''' The task panel holds the current filter selections, and the active status controller reads
    ''' them through QueryDataSetFilter.
    ''' </summary>
    Private WithEvents m_frmTaskPanel As New FormPanelRtStatusDataSets

    ''' <summary>
    ''' The currently active controller, pointing at one of the two fields below or at Nothing.
    ''' Because it is WithEvents, assigning it moves the QueryDataSetFilter handler to the new
    ''' controller, so only the visible controller is served filters.
    ''' </summary>
    Private WithEvents m_statusController As RtStatusDataSetsBaseController = Nothing
    Private m_statusControllerListView As New RtStatusDataSetsListViewController()
    Private m_statusControllerGrid As New RtStatusDataSetsGridController()

    ''' <summary>
    ''' Set by handlers that need a full rebuild instead of a row update; timUpdate_Tick consumes it
    ''' and clears it after rebuilding.
    ''' </summary>
    Private m_bRebuildStatusOnUpdate As Boolean = False

#Region "Methods"

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub FormViewRtStatusDataSets_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.lstStatus.Dock = DockStyle.Fill
        Me.canvasStatus.Dock = DockStyle.Fill

        ' Attach each controller to its own control, which fills the form; which one ends up
        ' visible is decided by the view mode selection below.
        If (Not Me.m_statusControllerListView Is Nothing) Then
            Me.m_statusControllerListView.ListView = Me.lstStatus
            Me.m_statusControllerListView.Visible = False
        End If

        If (Not Me.m_statusControllerGrid Is Nothing) Then
            Me.m_statusControllerGrid.GridControl = Me.canvasStatus
            Me.m_statusControllerGrid.Visible = True
        End If

        ' Start with the list controller as active so that selecting index 1 below differs from
        ' it: the change handler then hides the list, shows the grid and builds it from the
        ' current data.
        Me.m_statusController = Me.m_statusControllerListView

        Me.cmbViewMode.BeginUpdate()

        Me.cmbViewMode.Items.Clear()

        Me.cmbViewMode.Items.Add(New WinForms.ComboBoxItem(Strings.ListViewModeDetails, ViewModeDetailsResourceName))
        Me.cmbViewMode.Items.Add(New WinForms.ComboBoxItem(Strings.CustomViewModeGrid, ViewModeGridResourceName))

        ' Index 1 is the grid item added just above. Setting it raises SelectedIndexChanged, so
        ' the grid is the starting mode and gets its first Build here; BeginUpdate only holds back
        ' redrawing.
        Me.cmbViewMode.SelectedIndex = 1

        Me.cmbViewMode.EndUpdate()

        ' Handlers are attached by AddressOf so Disposed can detach the same delegates; otherwise
        ' the services would keep calling into a disposed form.
        AddHandler DataSetServices.AddedDataSet, AddressOf DataSetServices_AddedDataSet
        AddHandler DataSetServices.ReceivedCurrentData, AddressOf DataSetServices_ReceivedCurrentData
        AddHandler DataSetServices.ChangedCurrentDataUnits, AddressOf DataSetServices_ChangedCurrentDataUnits
        AddHandler DataSetServices.ChangedCurrentDataStatus, AddressOf DataSetServices_ChangedCurrentDataStatus
        AddHandler DataSetServices.ChangedCurrentDataCollectionType, AddressOf DataSetServices_ChangedCurrentDataCollectionType

        AddHandler AlarmServices.UpdatedAlarmStatusDataSet, AddressOf AlarmServices_UpdatedAlarmStatusDataSet

        AddHandler LocationServices.ModifiedLocation, AddressOf LocationServices_ModifiedLocation
        AddHandler InstrumentServices.ModifiedInstrumentName, AddressOf InstrumentServices_ModifiedInstrumentName
        AddHandler StatusServices.UpdatedAlarmGroupOwnedDataSets, AddressOf StatusServices_UpdatedAlarmGroupOwnedDataSets
    End Sub

    Private Sub FormViewRtStatusDataSets_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        RemoveHandler DataSetServices.AddedDataSet, AddressOf DataSetServices_AddedDataSet
        RemoveHandler DataSetServices.ReceivedCurrentData, AddressOf DataSetServices_ReceivedCurrentData
        RemoveHandler DataSetServices.ChangedCurrentDataUnits, AddressOf DataSetServices_ChangedCurrentDataUnits
        RemoveHandler DataSetServices.ChangedCurrentDataStatus, AddressOf DataSetServices_ChangedCurrentDataStatus
        RemoveHandler DataSetServices.ChangedCurrentDataCollectionType, AddressOf DataSetServices_ChangedCurrentDataCollectionType

        RemoveHandler AlarmServices.UpdatedAlarmStatusDataSet, AddressOf AlarmServices_UpdatedAlarmStatusDataSet

        RemoveHandler LocationServices.ModifiedLocation, AddressOf LocationServices_ModifiedLocation
        RemoveHandler InstrumentServices.ModifiedInstrumentName, AddressOf InstrumentServices_ModifiedInstrumentName
        RemoveHandler StatusServices.UpdatedAlarmGroupOwnedDataSets, AddressOf StatusServices_UpdatedAlarmGroupOwnedDataSets
    End Sub

    ''' <summary>
    ''' Switches the active controller to match the chosen mode. If the stored resource name matches
    ''' neither constant, the active controller becomes Nothing and every later handler skips its
    ''' work.
    ''' </summary>
    Private Sub cmbViewMode_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbViewMode.SelectedIndexChanged
        Dim statusController As RtStatusDataSetsBaseController = Nothing

        If (Not Me.cmbViewMode.SelectedItem Is Nothing) Then
            Dim itemViewMode As WinForms.ComboBoxItem = CType(Me.cmbViewMode.SelectedItem, WinForms.ComboBoxItem)

            If (Not itemViewMode.Data Is Nothing) Then
                Dim sViewModeResourceName As String = DirectCast(itemViewMode.Data, String)

                If (sViewModeResourceName.Equals(FormViewRtStatusDataSets.ViewModeDetailsResourceName)) Then
                    statusController = Me.m_statusControllerListView
                ElseIf (sViewModeResourceName.Equals(FormViewRtStatusDataSets.ViewModeGridResourceName)) Then
                    statusController = Me.m_statusControllerGrid
                End If

                ' Reselecting the mode that is already active does nothing, which avoids a
                ' needless rebuild. On a real change the old view is hidden before the new one is
                ' shown and rebuilt from all current data.
                If (Me.m_statusController IsNot statusController) Then
                    If (Not Me.m_statusController Is Nothing) Then
                        Me.m_statusController.Visible = False
                    End If

                    Me.m_statusController = statusController

                    If (Not Me.m_statusController Is Nothing) Then
                        Me.m_statusController.Visible = True
                        Me.m_statusController.Build(DataSetServices.CurrentData)
                    End If
                End If
            End If
        End If
    End Sub

#Region "Event Handlers Controller"

    ''' <summary>
    ''' Raises UpdateCommand once for each of six command types with False, and then turns the view
    ''' link's arguments into task panel filters.
    ''' </summary>
    Private Sub m_ctlView_ShowedView(ByVal sender As Object, ByVal e As EventArgsViewLink) Handles m_ctlView.ShowedView
        If (Not e Is Nothing AndAlso Not e.ViewLink Is Nothing) Then
            RaiseEvent UpdateCommand(Me, New EventArgsViewCommand(ViewCommandType.[New], False))
            RaiseEvent UpdateCommand(Me, New EventArgsViewCommand(ViewCommandType.Setup, False))
            RaiseEvent UpdateCommand(Me, New EventArgsViewCommand(ViewCommandType.Delete, False))
            RaiseEvent UpdateCommand(Me, New EventArgsViewCommand(ViewCommandType.SaveAs, False))
            RaiseEvent UpdateCommand(Me, New EventArgsViewCommand(ViewCommandType.Print, False))
            RaiseEvent UpdateCommand(Me, New EventArgsViewCommand(ViewCommandType.PrintPreview, False))

            If (Not Me.m_frmTaskPanel Is Nothing) Then
                Dim filterLocation As ConfigLocation = Nothing
                Dim filterInstrument As ConfigInstrument = Nothing
                Dim filterDataType As DataType = DataTypes.None
                Dim filterAlarmGroup As New RtStatusAlarmGroupFilter
                Dim nID As Integer
                ' Start from no alarm group, so a missing fourth argument or an unknown string
                ' leaves the filter at none.
                filterAlarmGroup.ChangeToNone()

                If (Not e.ViewLink.ViewArguments Is Nothing) Then
                    ' Arguments are read by position: 0 location ID, 1 instrument ID, 2 data type
                    ' text, 3 alarm group as a text option or a trigger ID. With fewer arguments
                    ' the later filters keep their defaults; for example two arguments (5, -1)
                    ' give location 5, no instrument, DataTypes.None and no alarm group.
                    If (e.ViewLink.ViewArguments.GetLength(0) >= 1) Then
                        nID = DirectCast(e.ViewLink.ViewArguments(0), Integer)
                        filterLocation = LocationServices.Items(nID)
                    End If

                    If (e.ViewLink.ViewArguments.GetLength(0) >= 2) Then
                        nID = DirectCast(e.ViewLink.ViewArguments(1), Integer)
                        ' -1 means no instrument filter, so filterInstrument stays Nothing.
                        If (nID <> -1) Then filterInstrument = InstrumentServices.Items(nID)
                    End If

                    If (e.ViewLink.ViewArguments.GetLength(0) >= 3) Then
                        filterDataType = New DataType(DirectCast(e.ViewLink.ViewArguments(2), String))
                    End If

                    If (e.ViewLink.ViewArguments.GetLength(0) >= 4) Then
                        If (TypeOf e.ViewLink.ViewArguments(3) Is String) Then
                            Dim sAlarmGroup As String = DirectCast(e.ViewLink.ViewArguments(3), String)

                            If (sAlarmGroup.Equals(ViewArgumentFilterOptionNone)) Then
                                filterAlarmGroup.ChangeToNone()
                            ElseIf (sAlarmGroup.Equals(ViewArgumentFilterOptionAll)) Then
                                filterAlarmGroup.ChangeToAll()
                            End If
                        ElseIf (TypeOf e.ViewLink.ViewArguments(3) Is Integer) Then
                            nID = DirectCast(e.ViewLink.ViewArguments(3), Integer)
                            filterAlarmGroup.ChangeToAlarmGroup(AlarmServices.AlarmTriggers(nID))
                        End If
                    End If
                End If

                ' All four filters are written, including the defaults, so filters from an earlier
                ' view link do not carry over.
                Me.m_frmTaskPanel.FilterAlarmGroup = filterAlarmGroup
                Me.m_frmTaskPanel.FilterLocation = filterLocation
                Me.m_frmTaskPanel.FilterInstrument = filterInstrument
                Me.m_frmTaskPanel.FilterDataType = filterDataType
            End If
        End If
    End Sub

#End Region 'Event Handlers Controller

#Region "Event Handlers Task Panel"

    ''' <summary>
    ''' Each filter change on the task panel rebuilds the active view from all current data; the new
    ''' filter values come back through QueryDataSetFilter.
    ''' </summary>
    Private Sub m_frmTaskPanel_FilterAlarmGroupSelected(ByVal sender As Object, ByVal e As EventArgsRtStatusAlarmGroupFilter) Handles m_frmTaskPanel.FilterAlarmGroupSelected
        If (Not Me.m_statusController Is Nothing) Then
            Me.m_statusController.Build(DataSetServices.CurrentData)
        End If
    End Sub

    Private Sub m_frmTaskPanel_FilterLocationSelected(ByVal sender As Object, ByVal e As EventArgsLocation) Handles m_frmTaskPanel.FilterLocationSelected
        If (Not Me.m_statusController Is Nothing) Then
            Me.m_statusController.Build(DataSetServices.CurrentData)
        End If
    End Sub

    Private Sub m_frmTaskPanel_FilterInstrumentSelected(ByVal sender As Object, ByVal e As EventArgsInstrument) Handles m_frmTaskPanel.FilterInstrumentSelected
        If (Not Me.m_statusController Is Nothing) Then
            Me.m_statusController.Build(DataSetServices.CurrentData)
        End If
    End Sub

    Private Sub m_frmTaskPanel_FilterDataTypeSelected(ByVal sender As Object, ByVal e As FormPanelRtStatusDataSets.EventArgsFilterDataType) Handles m_frmTaskPanel.FilterDataTypeSelected
        If (Not Me.m_statusController Is Nothing) Then
            Me.m_statusController.Build(DataSetServices.CurrentData)
        End If
    End Sub

    ''' <summary>
    ''' Fills the filter object the controller supplies. The alarm group is copied into the existing
    ''' object with CopyFrom, while the other three are assigned, so the controller never holds the
    ''' task panel's own alarm group filter instance.
    ''' </summary>
    Private Sub m_statusController_QueryDataSetFilter(ByVal sender As Object, ByVal e As EventArgsRtStatusDataSetFilter) Handles m_statusController.QueryDataSetFilter
        If (Not e Is Nothing AndAlso Not Me.m_frmTaskPanel Is Nothing AndAlso Not e.Filter Is Nothing) Then
            e.Filter.AlarmGroup.CopyFrom(Me.m_frmTaskPanel.FilterAlarmGroup)
            e.Filter.Location = Me.m_frmTaskPanel.FilterLocation
            e.Filter.Instrument = Me.m_frmTaskPanel.FilterInstrument
            e.Filter.DataType = Me.m_frmTaskPanel.FilterDataType
        End If
    End Sub

#End Region 'Event Handlers Task Panel

#Region "Event Handlers Data Set Services"

    ''' <summary>
    ''' Only continuous-collection data sets are handled. A new one needs a row rather than an
    ''' update in place, so it asks for a rebuild and starts the timer, leaving the Build to the
    ''' next tick.
    ''' </summary>
    Private Sub DataSetServices_AddedDataSet(ByVal sender As Object, ByVal e As EventArgsCurrentData)
        If (Not e Is Nothing AndAlso Not e.CurrentData Is Nothing) Then
            If (Not e.CurrentData.DataCollectionType.NotEquals(DataCollectionTypes.Continuous)) Then
                Me.m_bRebuildStatusOnUpdate = True
                If (Not Me.timUpdate.Enabled) Then
                    Me.timUpdate.Enabled = True
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Updates the matching row of a continuous data set at once, but leaves sorting to the timer
    ''' so a burst of updates gives a single sort.
    ''' </summary>
    Private Sub DataSetServices_ReceivedCurrentData(ByVal sender As System.Object, ByVal e As EventArgsCurrentData)
        If (Not e Is Nothing AndAlso Not Me.m_statusController Is Nothing) Then
            If (Not e.CurrentData.DataCollectionType.NotEquals(DataCollectionTypes.Continuous)) Then
                Me.m_statusController.UpdateDataSetData(e.CurrentData)
                If (Not Me.timUpdate.Enabled) Then
                    Me.timUpdate.Enabled = True
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' A change of units is handled like newly received data, updating the row in place.
    ''' </summary>
    Private Sub DataSetServices_ChangedCurrentDataUnits(sender As Object, e As EventArgsCurrentData)
        DataSetServices_ReceivedCurrentData(sender, e)
    End Sub

    ''' <summary>
    ''' A status change is also handled like newly received data.
    ''' </summary>
    Private Sub DataSetServices_ChangedCurrentDataStatus(sender As Object, e As EventArgsCurrentData)
        DataSetServices_ReceivedCurrentData(sender, e)
    End Sub

    ''' <summary>
    ''' Asks for a rebuild whatever the new type is, since a data set can move into or out of
    ''' continuous collection and so join or leave the rows shown.
    ''' </summary>
    Private Sub DataSetServices_ChangedCurrentDataCollectionType(sender As Object, e As EventArgsCurrentData)
        Me.m_bRebuildStatusOnUpdate = True
        If (Not Me.timUpdate.Enabled) Then
            Me.timUpdate.Enabled = True
        End If
    End Sub

#End Region 'Event Handlers Data Set Services

#Region "Event Handlers Alarm Services"

    ''' <summary>
    ''' The status event carries only a data set ID, so the current data is looked up to check that
    ''' the data set is continuous before its status row is updated; the sort again waits for the
    ''' timer.
    ''' </summary>
    Private Sub AlarmServices_UpdatedAlarmStatusDataSet(ByVal sender As Object, ByVal e As EventArgsCurrentStatusDataSet)
        If (Not e Is Nothing AndAlso Not Me.m_statusController Is Nothing AndAlso Not e.CurrentStatus Is Nothing) Then
            Dim data As CurrentData = DataSetServices.CurrentData(e.CurrentStatus.DataSetID)

            If (Not data Is Nothing) Then
                If (Not data.DataCollectionType.NotEquals(DataCollectionTypes.Continuous)) Then
                    Me.m_statusController.UpdateDataSetStatus(e.CurrentStatus)
                    If (Not Me.timUpdate.Enabled) Then
                        Me.timUpdate.Enabled = True
                    End If
                End If
            End If
        End If
    End Sub

#End Region 'Event Handlers Alarm Services

#Region "Event Handlers Location Services"

    ''' <summary>
    ''' Location changes rebuild the whole view right away, without the timer, since the displayed
    ''' location details may change.
    ''' </summary>
    Private Sub LocationServices_ModifiedLocation(ByVal sender As Object, ByVal e As EventArgsLocation)
        If (Not Me.m_statusController Is Nothing) Then
            Me.m_statusController.Build(DataSetServices.CurrentData)
        End If
    End Sub

#End Region 'Event Handlers Location Services

#Region "Event Handlers Instrument Services"

    Private Sub InstrumentServices_ModifiedInstrumentName(ByVal sender As Object, ByVal e As EventArgsInstrument)
        If (Not Me.m_statusController Is Nothing) Then
            Me.m_statusController.Build(DataSetServices.CurrentData)
        End If
    End Sub

#End Region 'Event Handlers Instrument Services

#Region "Event Handlers Status Services"

    ''' <summary>
    ''' Rebuilds only when the alarm group filter is set to all groups or names the group whose
    ''' owned data sets changed; with the filter at none nothing is rebuilt.
    ''' </summary>
    Private Sub StatusServices_UpdatedAlarmGroupOwnedDataSets(sender As Object, e As EventArgsCurrentCompositeStateStatus(Of CurrentAlarmGroupStatus))
        If (Not e Is Nothing AndAlso Not e.Status Is Nothing AndAlso Not Me.m_frmTaskPanel Is Nothing AndAlso Not Me.m_statusController Is Nothing) Then
            Dim alarmGroup As ConfigAlarmTrigger = Me.m_frmTaskPanel.FilterAlarmGroup.ByAlarmGroup

            If (Me.m_frmTaskPanel.FilterAlarmGroup.ByAll OrElse (Not alarmGroup Is Nothing AndAlso (alarmGroup.AlarmTriggerID = e.Status.AlarmGroupID))) Then
                Me.m_statusController.Build(DataSetServices.CurrentData)
            End If
        End If
    End Sub

#End Region 'Event Handlers Status Services

    ''' <summary>
    ''' Turning the timer off first makes each batch of events run one tick; later events turn it
    ''' back on. A rebuild, if requested, comes before the sort so the new rows are sorted too.
    ''' </summary>
    Private Sub timUpdate_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles timUpdate.Tick
        Me.timUpdate.Enabled = False

        If (Not Me.m_statusController Is Nothing) Then
            If (Me.m_bRebuildStatusOnUpdate) Then
                Me.m_statusController.Build(DataSetServices.CurrentData)
                Me.m_bRebuildStatusOnUpdate = False
            End If

            Me.m_statusController.Sort()
        End If
    End Sub

#End Region 'Methods

End Class 'FormViewRtStatusDataSets
End Namespace
