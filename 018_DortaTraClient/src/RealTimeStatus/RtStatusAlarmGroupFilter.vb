Imports DortaTra.Database.DataSets
Imports DortaTra.Database.Statuses

Namespace RealTimeStatus
''' <summary>
''' The alarm group part of the live status filter. "None" applies no alarm group criterion,
''' "All" passes the data sets owned by any alarm group, and an alarm group passes only the data
''' sets that group owns. Two filters are equal when they choose the same thing, so a new filter
''' finds the list item that holds an equal one.
''' </summary>
Public Class RtStatusAlarmGroupFilter
    Implements ICloneable

    Public Enum FilterType
        None
        All
        AlarmGroup
    End Enum

    Private m_type As FilterType = FilterType.None
    Private m_iAlarmGroupID As Integer = -1
    Private m_cfgTrigger As DataStructures.Alarming.ConfigAlarmTrigger = Nothing

    Public Sub New()
        MyBase.New()
    End Sub

    Public ReadOnly Property Type As FilterType
        Get
            Return m_type
        End Get
    End Property

    ''' <summary>The alarm trigger ID of the group; -1 unless Type is AlarmGroup.</summary>
    Public ReadOnly Property AlarmGroupID As Integer
        Get
            Return m_iAlarmGroupID
        End Get
    End Property

    ''' <summary>True when the filter passes the data sets of every alarm group.</summary>
    Public ReadOnly Property ByAll As Boolean
        Get
            Return m_type = FilterType.All
        End Get
    End Property

    ''' <summary>The alarm group (trigger) filtered on; Nothing unless Type is AlarmGroup.</summary>
    Public ReadOnly Property ByAlarmGroup As DataStructures.Alarming.ConfigAlarmTrigger
        Get
            Return m_cfgTrigger
        End Get
    End Property

    Public Sub ChangeToNone()
        m_type = FilterType.None
        m_iAlarmGroupID = -1
        m_cfgTrigger = Nothing
    End Sub

    Public Sub ChangeToAll()
        m_type = FilterType.All
        m_iAlarmGroupID = -1
        m_cfgTrigger = Nothing
    End Sub

    ''' <summary>Filters on the group of the trigger; Nothing changes to None.</summary>
    Public Sub ChangeToAlarmGroup(ByVal cfgTrigger As DataStructures.Alarming.ConfigAlarmTrigger)
        If cfgTrigger Is Nothing Then
            ChangeToNone()
        Else
            m_type = FilterType.AlarmGroup
            m_iAlarmGroupID = cfgTrigger.AlarmTriggerID
            m_cfgTrigger = cfgTrigger
        End If
    End Sub

    Public Sub CopyFrom(ByVal filter As RtStatusAlarmGroupFilter)
        If filter Is Nothing Then Exit Sub
        m_type = filter.m_type
        m_iAlarmGroupID = filter.m_iAlarmGroupID
        m_cfgTrigger = filter.m_cfgTrigger
    End Sub

    Public Function Clone() As Object Implements ICloneable.Clone
        Dim filter As New RtStatusAlarmGroupFilter
        filter.CopyFrom(Me)
        Return filter
    End Function

    ''' <summary>Tests whether the data set is filtered in.</summary>
    Public Function IsFilteredIn(ByVal data As CurrentData) As Boolean
        If data Is Nothing Then Return False
        Select Case m_type
            Case FilterType.All
                For Each statusGroup As CurrentAlarmGroupStatus In StatusServices.AlarmGroupStatuses
                    If IsOwnedBy(statusGroup, data) Then Return True
                Next
                Return False
            Case FilterType.AlarmGroup
                Return IsOwnedBy(StatusServices.AlarmGroupStatuses.GetByAlarmGroupId(m_iAlarmGroupID), data)
            Case Else
                Return True
        End Select
    End Function

    ''' <summary>Tests whether the data set is filtered out.</summary>
    Public Function IsFilteredOut(ByVal data As CurrentData) As Boolean
        Return Not IsFilteredIn(data)
    End Function

    Private Shared Function IsOwnedBy(ByVal statusGroup As CurrentAlarmGroupStatus, ByVal data As CurrentData) As Boolean
        If statusGroup Is Nothing OrElse statusGroup.OwnedDataSets Is Nothing Then Return False
        Return statusGroup.OwnedDataSets.Contains(data)
    End Function

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Dim filter As RtStatusAlarmGroupFilter = TryCast(obj, RtStatusAlarmGroupFilter)
        If filter Is Nothing Then Return False
        Return filter.m_type = m_type AndAlso filter.m_iAlarmGroupID = m_iAlarmGroupID
    End Function

    Public Overrides Function GetHashCode() As Integer
        Return (CInt(m_type) * 397) Xor m_iAlarmGroupID
    End Function
End Class

''' <summary>
''' Event data for FilterAlarmGroupSelected: the filter of the chosen item, Nothing when the item
''' holds none.
''' </summary>
Public Class EventArgsRtStatusAlarmGroupFilter
    Inherits EventArgs

    Private ReadOnly m_filter As RtStatusAlarmGroupFilter

    Public Sub New(ByVal filter As RtStatusAlarmGroupFilter)
        MyBase.New()
        m_filter = filter
    End Sub

    Public ReadOnly Property Filter As RtStatusAlarmGroupFilter
        Get
            Return m_filter
        End Get
    End Property
End Class

''' <summary>
''' Event data for QueryDataSetFilter: handlers fill in the filter the controller passes.
''' </summary>
Public Class EventArgsRtStatusDataSetFilter
    Inherits EventArgs

    Private ReadOnly m_filter As RtStatusDataSetFilter

    Public Sub New(ByVal filter As RtStatusDataSetFilter)
        MyBase.New()
        m_filter = filter
    End Sub

    Public ReadOnly Property Filter As RtStatusDataSetFilter
        Get
            Return m_filter
        End Get
    End Property
End Class
End Namespace
