' Keeps the most recent alarm status for one monitored item, together with the status before it,
' the time of the change and the trigger configuration that applied. Each Update call moves the
' current status into the previous slot before storing the new values. It then raises
' UpdatedAlarmStatus, so listeners read a consistent snapshot.
Imports System
Imports DortaTra.Core


Namespace Alarming


    Public MustInherit Class CurrentStatus

        ''' <summary>
        ''' Both status fields start as Unknown, so after the first Update LastAlarmStatus still
        ''' reads Unknown.
        ''' </summary>
        Protected m_statusAlarm As AlarmStatus = AlarmStatuses.Unknown
        Protected m_statusAlarmLast As AlarmStatus = AlarmStatuses.Unknown
        Protected m_dtLastUpdate As DateTime = Date.MinValue
        Protected m_cfgTrigger As ConfigAlarmTrigger = Nothing

        Public Event UpdatedAlarmStatus As EventHandler(Of EventArgs)

        Public Sub New()
            ' do nothing
        End Sub

        Public ReadOnly Property AlarmStatus() As AlarmStatus
            Get
                Return m_statusAlarm
            End Get
        End Property

        Public ReadOnly Property LastAlarmStatus() As AlarmStatus
            Get
                Return m_statusAlarmLast
            End Get
        End Property

        Public ReadOnly Property LastUpdated() As DateTime
            Get
                Return m_dtLastUpdate
            End Get
        End Property

        Public ReadOnly Property AlarmTrigger As ConfigAlarmTrigger
            Get
                Return m_cfgTrigger
            End Get
        End Property

        Public Overloads Sub Update(ByVal statusAlarm As AlarmStatus, ByVal cfgTrigger As ConfigAlarmTrigger)
            ' Stamps the update with the local clock.
            Update(statusAlarm, cfgTrigger, DateTime.Now)
        End Sub

        Public Overloads Sub Update(ByVal statusAlarm As AlarmStatus, ByVal cfgTrigger As ConfigAlarmTrigger, ByVal dtUpdateTime As DateTime)
            m_statusAlarmLast = m_statusAlarm
            m_statusAlarm = statusAlarm
            m_dtLastUpdate = dtUpdateTime
            m_cfgTrigger = cfgTrigger

            ' Raised only after all four fields are set.
            RaiseEvent UpdatedAlarmStatus(Me, EventArgs.Empty)
        End Sub

    End Class


End Namespace
