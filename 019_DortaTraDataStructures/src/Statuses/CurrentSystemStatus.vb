' Represents overall system status as a composite of five state statuses plus the latest alarm
' status. The constructor registers the states, which the properties then look up by state type.
' Update sets Alarm, Warning and Normal from the given alarm status, marks a data-collection error
' on fault, and stores the alarm status, all between BeginUpdate and EndUpdate. The message and
' colors follow one priority: an active data-collection error first, then unacknowledged alarms,
' otherwise the alarm status itself.
Imports DortaTra.DataStructures.Alarming

Namespace Statuses
Public Class CurrentSystemStatus
  Inherits CurrentCompositeStateStatus
  Public Sub New(ByVal cfgStatus As ConfigStatusSystem)
    MyBase.New(cfgStatus)

    ' Each state gets its own config built from a state type. StatusMessage, StatusColors and
    ' Update index m_allStateStatuses and AllStates by these same types.
    Dim cfgState As New ConfigStatusSystemState(StateTypes.DataCollectionError)
    m_allStateStatuses.Add(New CurrentStateStatus(cfgState))
    cfgState = New ConfigStatusSystemState(StateTypes.UnackedAlarmsExist)
    m_allStateStatuses.Add(New CurrentStateStatus(cfgState))
    cfgState = New ConfigStatusSystemState(StateTypes.Alarm)
    m_allStateStatuses.Add(New CurrentStateStatus(cfgState))
    cfgState = New ConfigStatusSystemState(StateTypes.Warning)
    m_allStateStatuses.Add(New CurrentStateStatus(cfgState))
    cfgState = New ConfigStatusSystemState(StateTypes.Normal)
    m_allStateStatuses.Add(New CurrentStateStatus(cfgState))
  End Sub

  Public Overrides ReadOnly Property StatusMessage() As String
    Get
      ' This check order sets the priority. If a data-collection error and unacknowledged alarms
      ' are both active, the error message is shown.
      If m_allStateStatuses(StateTypes.DataCollectionError).IsActive Then
        Return m_allStateStatuses(StateTypes.DataCollectionError).StatusMessage
      ElseIf m_allStateStatuses(StateTypes.UnackedAlarmsExist).IsActive Then
        Return m_allStateStatuses(StateTypes.UnackedAlarmsExist).StatusMessage
      Else
        Return m_statusAlarm.Name
      End If
    End Get
  End Property
  Public Overrides ReadOnly Property StatusColors() As StatusColors
    Get
      If m_allStateStatuses(StateTypes.DataCollectionError).IsActive Then
        Return m_allStateStatuses(StateTypes.DataCollectionError).StatusColors
      ElseIf m_allStateStatuses(StateTypes.UnackedAlarmsExist).IsActive Then
        Return m_allStateStatuses(StateTypes.UnackedAlarmsExist).StatusColors
      Else
        Return m_statusAlarm.Colors
      End If
    End Get
  End Property

  ''' <summary>
  ''' Until the first Update, the fallback message and colors come from the Unknown alarm status.
  ''' </summary>
  Private m_statusAlarm As AlarmStatus = AlarmStatuses.Unknown
  Public ReadOnly Property AlarmStatus() As AlarmStatus
    Get
      Return m_statusAlarm
    End Get
  End Property
  Public Sub Update(ByVal statusAlarm As AlarmStatus)
    Update(statusAlarm, DateTime.Now)
  End Sub
  Public Sub Update(ByVal statusAlarm As AlarmStatus, _
                    ByVal dtUpdateTime As DateTime)
    Me.BeginUpdate()
    ' At most one of the Alarm, Warning and Normal states ends up active, and the other two are
    ' set inactive. An alarm status matching none of them, such as Unknown, leaves all three
    ' inactive.
    Me.AllStates(StateTypes.Alarm).Update(statusAlarm.Equals(AlarmStatuses.Alarm, True), _
                                          dtUpdateTime)
    Me.AllStates(StateTypes.Warning).Update(statusAlarm.Equals(AlarmStatuses.Warning, True), _
                                            dtUpdateTime)
    Me.AllStates(StateTypes.Normal).Update(statusAlarm.Equals(AlarmStatuses.Normal, True), _
                                           dtUpdateTime)

    ' A fault only switches the data-collection error on. Nothing in this method switches it off,
    ' so a later non-fault update leaves it as it was.
    If statusAlarm.InFault() Then
      Me.AllStates(StateTypes.DataCollectionError).Update(True, dtUpdateTime)
    End If

    ' The composite raises its own event only when the alarm status changes. The state changes
    ' above raise events from their own statuses.
    If m_statusAlarm.NotEquals(statusAlarm) Then
      m_statusAlarm = statusAlarm
      Me.OnUpdatedStatus()
    End If

    ' Unlike CurrentStateStatus, the timestamp here advances on every call, even when nothing
    ' changed.
    m_dtLastUpdate = dtUpdateTime
    Me.EndUpdate()
  End Sub
End Class
End Namespace
