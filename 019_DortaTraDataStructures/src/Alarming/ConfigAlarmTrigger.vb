Option Strict On
Option Explicit On
Imports DortaTra.Core
Imports DortaTra.DataStructures.DataSets

Namespace Alarming
''' <summary>
''' An alarm trigger defines the specific set of conditions that must be
''' present in order to result in the Alarm Engine creating an alarm condition.
''' </summary>
''' <remarks></remarks>
Public Class ConfigAlarmTrigger
    Inherits Core.Config

#Region "Class Constants"
    ''' <summary>
    ''' -1 marks a trigger that has no ID yet. New triggers and their child limits start with it.
    ''' </summary>
    Public Const InvalidID As Integer = -1

    ''' <summary>
    ''' The Name setter enforces this by truncating. A 40-character name keeps only its first 32
    ''' characters.
    ''' </summary>
    Public Const MaxNameLength As Integer = 32
    Public Const MinNameLength As Integer = 1
#End Region

    ''' <summary>
    ''' ctor specifying the type of trigger.
    ''' </summary>
    ''' <param name="triggerType"></param>
    Public Sub New(ByVal triggerType As AlarmTriggerType)
        MyBase.new()
        ' Make sure that we initialize the private member fields
        m_iID = ConfigAlarmTrigger.InvalidID
        m_sName = String.Empty
        m_typeTrigger = triggerType
        m_bEnabled = True
        m_unitsOfLimits = UnitTypes.None

        ' Every trigger starts with exactly four limits, one for each alarm/warning high/low. Each
        ' limit starts disabled with a value of 0.
        m_colLimits = New ConfigAlarmTriggerLimitCollection(
            New ConfigAlarmTriggerLimit(AlarmLimitTypes.AlarmHigh),
            New ConfigAlarmTriggerLimit(AlarmLimitTypes.AlarmLow),
            New ConfigAlarmTriggerLimit(AlarmLimitTypes.WarningHigh),
            New ConfigAlarmTriggerLimit(AlarmLimitTypes.WarningLow))

        ' The live collections are WithEvents, so adding, removing or clearing them feeds the
        ' Removed* collections through the handlers below.
        m_colDataTypes = New ConfigAlarmTriggerSourceDataTypeCollection
        m_colDataTypesRemoved = New ConfigAlarmTriggerSourceDataTypeCollection

        m_colLocations = New ConfigAlarmTriggerSourceLocationCollection
        m_colLocationsRemoved = New ConfigAlarmTriggerSourceLocationCollection

        m_colAggregateTypes = New ConfigAlarmTriggerSourceAggregateTypeCollection
        m_colAggregateTypesRemoved = New ConfigAlarmTriggerSourceAggregateTypeCollection

        ' -1 means immediate, with no delay before an alarm is generated.
        m_AlarmDelayCount = -1
        m_AlarmDelayTotalCount = -1
        m_AlarmDelayIncludeAlarms = False
        m_AlarmDelayIncludeWarnings = False
        m_AlarmDelayIncludeFaults = False
    End Sub

    ''' <summary>
    ''' Create a copy of *this* AlarmTrigger, including copies of its limit and source collections.
    ''' </summary>
    ''' <returns>The copy of *this* AlarmTrigger, or Nothing if the base copy failed.</returns>
    Public Overrides Function Clone() As Object
        ' The base copy must produce a ConfigAlarmTrigger, or DirectCast throws. A Nothing result
        ' returns Nothing.
        Dim retTrigger As ConfigAlarmTrigger = DirectCast(MyBase.Clone, ConfigAlarmTrigger)
        If retTrigger Is Nothing Then Return Nothing

        ' ID, Name, Description, TriggerType and Enabled already copied via MyBase.Clone
        retTrigger.m_colLimits = DirectCast(m_colLimits.Clone, ConfigAlarmTriggerLimitCollection)

        ' Assigning a WithEvents field hooks this copy's handlers to the new collection. The
        ' copy's removals are then recorded in the copy's own Removed* lists. A new collection
        ' field must also be reassigned here.
        retTrigger.m_colDataTypes = DirectCast(m_colDataTypes.Clone, ConfigAlarmTriggerSourceDataTypeCollection)
        retTrigger.m_colDataTypesRemoved = DirectCast(m_colDataTypesRemoved.Clone, ConfigAlarmTriggerSourceDataTypeCollection)

        retTrigger.m_colLocations = DirectCast(m_colLocations.Clone, ConfigAlarmTriggerSourceLocationCollection)
        retTrigger.m_colLocationsRemoved = DirectCast(m_colLocationsRemoved.Clone, ConfigAlarmTriggerSourceLocationCollection)

        retTrigger.m_colAggregateTypes = DirectCast(m_colAggregateTypes.Clone, ConfigAlarmTriggerSourceAggregateTypeCollection)
        retTrigger.m_colAggregateTypesRemoved = DirectCast(m_colAggregateTypesRemoved.Clone, ConfigAlarmTriggerSourceAggregateTypeCollection)

        Return retTrigger
    End Function

#Region "Properties"
    Private m_iID As Integer = ConfigAlarmTrigger.InvalidID
    ''' <summary>
    ''' The unique identifier of the alarm trigger
    ''' </summary>
    ''' <value>Integer</value>
    ''' <remarks></remarks>
    Public Property AlarmTriggerID() As Integer
        Get
            Return m_iID
        End Get
        Set(ByVal value As Integer)
            ' An unchanged ID returns early. It neither marks the trigger modified nor touches the
            ' children.
            If value = m_iID Then Return
            m_iID = value
            MyBase.WasModified = True

            ' Set the ATs of our children
            For Each cfg As ConfigAlarmTriggerLimit In Limits
                If cfg Is Nothing Then Continue For
                cfg.AlarmTriggerID = m_iID
            Next
            For Each cfg As ConfigAlarmTriggerSourceDataType In DataTypes
                If cfg Is Nothing Then Continue For
                cfg.AlarmTriggerID = m_iID
            Next
            For Each cfg As ConfigAlarmTriggerSourceLocation In Locations
                If cfg Is Nothing Then Continue For
                cfg.AlarmTriggerID = m_iID
            Next
            For Each cfg As ConfigAlarmTriggerSourceAggregateType In AggregateTypes
                If cfg Is Nothing Then Continue For
                cfg.AlarmTriggerID = m_iID
            Next
        End Set
    End Property

    Private m_sName As String = String.Empty
    ''' <summary>
    ''' The trigger name
    ''' </summary>
    ''' <value>String</value>
    ''' <remarks></remarks>
    Public Property Name() As String
        Get
            Return m_sName
        End Get
        Set(ByVal value As String)
            ' The value is normalized before comparing. Setting the same over-long name twice
            ' therefore counts as a change only once.
            If value Is Nothing Then
                value = String.Empty
            ElseIf (value.Length > MaxNameLength) Then
                value = value.Substring(0, MaxNameLength)
            End If
            ' This is an ordinal, case-sensitive comparison. Renaming "Pump" to "pump" marks the
            ' trigger modified.
            If m_sName.Equals(value) Then Return
            m_sName = value
            MyBase.WasModified = True
        End Set
    End Property

    ''' <summary>
    ''' Return the name of the trigger.
    ''' </summary>
    ''' <returns></returns>
    Public Overrides Function ToString() As String
        Return Name
    End Function

    ''' <summary>
    ''' The type is fixed at construction and has no setter.
    ''' </summary>
    Private m_typeTrigger As AlarmTriggerType
    ''' <summary>
    ''' The type of the alarm trigger.
    ''' </summary>
    ''' <value>AlarmTriggerType</value>
    ''' <returns>AlarmTriggerType</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property TriggerType() As AlarmTriggerType
        Get
            Return m_typeTrigger
        End Get
    End Property

    Private m_bEnabled As Boolean = True
    ''' <summary>
    ''' Whether the trigger is active (true) or inactive (false)
    ''' </summary>
    ''' <value>Boolean</value>
    ''' <remarks></remarks>
    Public Property Enabled() As Boolean
        Get
            Return m_bEnabled
        End Get
        Set(ByVal value As Boolean)
            If m_bEnabled = value Then Return
            m_bEnabled = value
            MyBase.WasModified = True
        End Set
    End Property

    Private m_unitsOfLimits As Units = UnitTypes.None
    ''' <summary>
    ''' The units of the limits such as (C) or (F) for non-reactive trigger that
    ''' monitor temperature.
    ''' </summary>
    ''' <value>Units</value>
    ''' <remarks></remarks>
    Public Property Units() As Units
        Get
            Return m_unitsOfLimits
        End Get
        Set(ByVal value As Units)
            ' Units are compared with Equals, so only a value that is not equal marks the trigger
            ' modified.
            If m_unitsOfLimits.Equals(value) Then Return
            m_unitsOfLimits = value
            MyBase.WasModified = True
        End Set
    End Property

    Private m_colLimits As ConfigAlarmTriggerLimitCollection
    ''' <summary>
    ''' The collection of limits wherein the Alarm Trigger can monitor
    ''' for alarm and warning levels above and below.
    ''' </summary>
    ''' <value>ConfigAlarmTriggerLimitCollection</value>
    ''' <remarks></remarks>
    Public ReadOnly Property Limits() As ConfigAlarmTriggerLimitCollection
        Get
            Return m_colLimits
        End Get
    End Property

    Private WithEvents m_colDataTypes As ConfigAlarmTriggerSourceDataTypeCollection
    ''' <summary>
    ''' The collection of DataTypes wherein the Alarm Trigger will
    ''' monitor readings.
    ''' </summary>
    ''' <value>ConfigAlarmTriggerSourceDataTypeCollection</value>
    ''' <remarks></remarks>
    Public ReadOnly Property DataTypes() As ConfigAlarmTriggerSourceDataTypeCollection
        Get
            Return m_colDataTypes
        End Get
    End Property

    Private m_colDataTypesRemoved As ConfigAlarmTriggerSourceDataTypeCollection
    ''' <summary>
    ''' The collection of DataTypes that have been removed
    ''' </summary>
    ''' <value>ConfigAlarmTriggerSourceDataTypeCollection</value>
    ''' <remarks></remarks>
    Public ReadOnly Property RemovedDataTypes() As ConfigAlarmTriggerSourceDataTypeCollection
        Get
            Return m_colDataTypesRemoved
        End Get
    End Property

    ''' <summary>
    ''' The child takes the trigger's current ID before it is stored. If the trigger still has
    ''' InvalidID, the AlarmTriggerID setter later overwrites it.
    ''' </summary>
    Private Sub m_colDataTypes_AddingItem(sender As Object, e As EventArgsConfigAlarmTriggerSourceDataType) Handles m_colDataTypes.AddingItem
        If e Is Nothing OrElse e.AlarmTriggerDataType Is Nothing Then Return
        'Push our alarm trigger id into all our children
        e.AlarmTriggerDataType.AlarmTriggerID = m_iID
    End Sub

    ''' <summary>
    ''' Every item removed from DataTypes is appended to RemovedDataTypes, so the removal stays
    ''' visible after the live list changes.
    ''' </summary>
    Private Sub m_colDataTypes_RemovedItem(sender As Object, e As EventArgsConfigAlarmTriggerSourceDataType) Handles m_colDataTypes.RemovedItem
        If e Is Nothing OrElse m_colDataTypesRemoved Is Nothing OrElse e.AlarmTriggerDataType Is Nothing Then Return
        m_colDataTypesRemoved.Add(e.AlarmTriggerDataType)
    End Sub

    ''' <summary>
    ''' This handler enumerates the collection, so it only records items that are still present when
    ''' Clearing is raised. Each item goes through the RemovedItem handler, so cleared items end up
    ''' in RemovedDataTypes as well.
    ''' </summary>
    Private Sub m_colDataTypes_Clearing(sender As Object, e As System.EventArgs) Handles m_colDataTypes.Clearing
        If sender Is Nothing OrElse Not (TypeOf (sender) Is ConfigAlarmTriggerSourceDataTypeCollection) Then Return
        For Each cfg As ConfigAlarmTriggerSourceDataType In CType(sender, ConfigAlarmTriggerSourceDataTypeCollection)
            m_colDataTypes_RemovedItem(sender, New EventArgsConfigAlarmTriggerSourceDataType(cfg))
        Next
    End Sub

    Private WithEvents m_colLocations As ConfigAlarmTriggerSourceLocationCollection
    ''' <summary>
    ''' The collection of Locations wherein the Alarm Trigger will
    ''' monitor readings.
    ''' </summary>
    ''' <value>ConfigAlarmTriggerSourceLocationCollection</value>
    ''' <remarks></remarks>
    Public ReadOnly Property Locations() As ConfigAlarmTriggerSourceLocationCollection
        Get
            Return m_colLocations
        End Get
    End Property

    Private m_colLocationsRemoved As ConfigAlarmTriggerSourceLocationCollection
    ''' <summary>
    ''' The collection of Locations that have been removed
    ''' </summary>
    ''' <value>ConfigAlarmTriggerSourceLocationCollection</value>
    ''' <remarks></remarks>
    Public ReadOnly Property RemovedLocations() As ConfigAlarmTriggerSourceLocationCollection
        Get
            Return m_colLocationsRemoved
        End Get
    End Property

    ''' <summary>
    ''' Same rule as for data types: a new location takes the trigger's current ID.
    ''' </summary>
    Private Sub m_colLocations_AddingItem(sender As Object, e As EventArgsConfigAlarmTriggerSourceLocation) Handles m_colLocations.AddingItem
        If e Is Nothing OrElse e.AlarmTriggerLocation Is Nothing Then Return
        'Push our alarm trigger id into all our children
        e.AlarmTriggerLocation.AlarmTriggerID = m_iID
    End Sub

    Private Sub m_colLocations_RemovedItem(sender As Object, e As EventArgsConfigAlarmTriggerSourceLocation) Handles m_colLocations.RemovedItem
        If e Is Nothing OrElse m_colLocationsRemoved Is Nothing OrElse e.AlarmTriggerLocation Is Nothing Then Return
        m_colLocationsRemoved.Add(e.AlarmTriggerLocation)
    End Sub

    ''' <summary>
    ''' Cleared locations are recorded one by one in RemovedLocations, the same way as for data
    ''' types.
    ''' </summary>
    Private Sub m_colLocations_Clearing(sender As Object, e As System.EventArgs) Handles m_colLocations.Clearing
        If sender Is Nothing OrElse Not (TypeOf (sender) Is ConfigAlarmTriggerSourceLocationCollection) Then Return
        For Each cfg As ConfigAlarmTriggerSourceLocation In CType(sender, ConfigAlarmTriggerSourceLocationCollection)
            m_colLocations_RemovedItem(sender, New EventArgsConfigAlarmTriggerSourceLocation(cfg))
        Next
    End Sub

    Private WithEvents m_colAggregateTypes As ConfigAlarmTriggerSourceAggregateTypeCollection
    ''' <summary>
    ''' The collection of aggregate data types wherein the Alarm Trigger will
    ''' monitor readings.
    ''' </summary>
    ''' <value>ConfigAlarmTriggerSourceAggregateTypeCollection</value>
    ''' <remarks></remarks>
    Public ReadOnly Property AggregateTypes() As ConfigAlarmTriggerSourceAggregateTypeCollection
        Get
            Return m_colAggregateTypes
        End Get
    End Property

    Private m_colAggregateTypesRemoved As ConfigAlarmTriggerSourceAggregateTypeCollection
    ''' <summary>
    ''' The collection of aggregate types that have been removed
    ''' </summary>
    ''' <value>ConfigAlarmTriggerSourceAggregateTypeCollection</value>
    ''' <remarks></remarks>
    Public ReadOnly Property RemovedAggregateTypes() As ConfigAlarmTriggerSourceAggregateTypeCollection
        Get
            Return m_colAggregateTypesRemoved
        End Get
    End Property

    ''' <summary>
    ''' Same rule as for data types: a new aggregate type takes the trigger's current ID.
    ''' </summary>
    Private Sub m_colAggregateTypes_AddingItem(sender As Object, e As EventArgsConfigAlarmTriggerSourceAggregateType) Handles m_colAggregateTypes.AddingItem
        If e Is Nothing OrElse e.AlarmTriggerAggregateType Is Nothing Then Return
        'Push our alarm trigger id into all our children
        e.AlarmTriggerAggregateType.AlarmTriggerID = m_iID
    End Sub

    Private Sub m_colAggregateTypes_RemovedItem(sender As Object, e As EventArgsConfigAlarmTriggerSourceAggregateType) Handles m_colAggregateTypes.RemovedItem
        If e Is Nothing OrElse m_colAggregateTypesRemoved Is Nothing OrElse e.AlarmTriggerAggregateType Is Nothing Then Return
        m_colAggregateTypesRemoved.Add(e.AlarmTriggerAggregateType)
    End Sub

    ''' <summary>
    ''' Cleared aggregate types are recorded one by one in RemovedAggregateTypes, the same way as
    ''' for data types.
    ''' </summary>
    Private Sub m_colAggregateTypes_Clearing(sender As Object, e As System.EventArgs) Handles m_colAggregateTypes.Clearing
        If sender Is Nothing OrElse Not (TypeOf (sender) Is ConfigAlarmTriggerSourceAggregateTypeCollection) Then Return
        For Each cfg As ConfigAlarmTriggerSourceAggregateType In CType(sender, ConfigAlarmTriggerSourceAggregateTypeCollection)
            m_colAggregateTypes_RemovedItem(sender, New EventArgsConfigAlarmTriggerSourceAggregateType(cfg))
        Next
    End Sub

#Region "Alarm Delay"
    Private m_AlarmDelayCount As Integer = -1
    ''' <summary>
    ''' The number of consecutive occurances that must occur consecutively before the alarm
    ''' trigger generates an alarm node. -1 (default) implies immediate.
    ''' </summary>
    ''' <value>Integer</value>
    ''' <remarks></remarks>
    Public Property AlarmDelayCount() As Integer
        Get
            Return m_AlarmDelayCount
        End Get
        Set(ByVal value As Integer)
            If m_AlarmDelayCount = value Then Return
            m_AlarmDelayCount = value
            MyBase.WasModified = True
        End Set
    End Property

    Private m_AlarmDelayTotalCount As Integer = -1
    ''' <summary>
    ''' The total number of alarm count/delay count that must occur before the alarm
    ''' trigger generates an alarm node. -1 (default) implies immediate.
    ''' </summary>
    ''' <value>Integer</value>
    ''' <remarks></remarks>
    Public Property AlarmDelayTotalCount() As Integer
        Get
            Return m_AlarmDelayTotalCount
        End Get
        Set(ByVal value As Integer)
            If m_AlarmDelayTotalCount = value Then Return
            m_AlarmDelayTotalCount = value
            MyBase.WasModified = True
        End Set
    End Property

    Private m_AlarmDelayIncludeAlarms As Boolean = False
    ''' <summary>
    ''' Whether to include Alarm conditions when evaluating AlarmDelayCount
    ''' conditions before prior to generating an alarm condition.
    ''' </summary>
    ''' <value>Boolean</value>
    ''' <remarks></remarks>
    Public Property AlarmDelayIncludeAlarms() As Boolean
        Get
            Return m_AlarmDelayIncludeAlarms
        End Get
        Set(ByVal value As Boolean)
            If m_AlarmDelayIncludeAlarms = value Then Return
            m_AlarmDelayIncludeAlarms = value
            MyBase.WasModified = True
        End Set
    End Property

    Private m_AlarmDelayIncludeWarnings As Boolean = False
    ''' <summary>
    ''' Whether to include Warning conditions when evaluating AlarmDelayCount
    ''' conditions before prior to generating an alarm condition.
    ''' </summary>
    ''' <value>Boolean</value>
    ''' <remarks></remarks>
    Public Property AlarmDelayIncludeWarnings() As Boolean
        Get
            Return m_AlarmDelayIncludeWarnings
        End Get
        Set(ByVal value As Boolean)
            If m_AlarmDelayIncludeWarnings = value Then Return
            m_AlarmDelayIncludeWarnings = value
            MyBase.WasModified = True
        End Set
    End Property

    Private m_AlarmDelayIncludeFaults As Boolean = False
    ''' <summary>
    ''' Whether to include Fault conditions when evaluating AlarmDelayCount
    ''' conditions before prior to generating an alarm condition.
    ''' </summary>
    ''' <value>Boolean</value>
    ''' <remarks></remarks>
    Public Property AlarmDelayIncludeFaults() As Boolean
        Get
            Return m_AlarmDelayIncludeFaults
        End Get
        Set(ByVal value As Boolean)
            If m_AlarmDelayIncludeFaults = value Then Return
            m_AlarmDelayIncludeFaults = value
            MyBase.WasModified = True
        End Set
    End Property

    ''' <summary>
    ''' This checks only the three include flags, never the counts. AlarmDelayCount = 5 with every
    ''' flag False still yields False.
    ''' </summary>
    ReadOnly Property AlarmDelayedEnabled As Boolean
        Get
            Return AlarmDelayIncludeAlarms OrElse
                AlarmDelayIncludeWarnings OrElse
                AlarmDelayIncludeFaults
        End Get
    End Property
#End Region
#End Region

End Class
End Namespace
