Option Strict On
Option Explicit On
Option Infer Off


Imports System


Namespace Alarming
    ''' <summary>
    ''' One row of the alarm log: a data set's alarm status changed from LastAlarmStatus to
    ''' AlarmStatus at TimeStamp. Acknowledgements starts as an empty history, which FormAlarmAck needs.
    ''' </summary>
    Public Class AlarmLogEntry
        ''' <summary>
        ''' Passed to the acknowledgement history in the constructor, so the history's
        ''' AlarmLogEntryID matches ID until Acknowledgements is set.
        ''' </summary>
        Private m_iID As Integer
        Private m_dtTimeStamp As DateTime
        ''' <summary>
        ''' The status after the change; LastAlarmStatus holds the one before.
        ''' </summary>
        Private m_statusAlarm As AlarmStatus
        Private m_statusAlarmLast As AlarmStatus
        Private m_iDataSetID As Integer
        Private m_sMessage As String
        ''' <summary>
        ''' The constructor always replaces this Nothing with an empty history, so a new entry never
        ''' starts with Nothing here.
        ''' </summary>
        Private m_historyAcks As AlarmAckHistory = Nothing


        Public Sub New(iID As Integer,
            dtTimeStamp As DateTime,
            statusAlarm As AlarmStatus,
            statusAlarmLast As AlarmStatus,
            iDataSetID As Integer,
            sMessage As String)

            m_iID = iID
            m_dtTimeStamp = dtTimeStamp
            m_statusAlarm = statusAlarm
            m_statusAlarmLast = statusAlarmLast
            m_iDataSetID = iDataSetID
            m_sMessage = sMessage
            ' Built empty and keyed by iID; acks added later stay newest first through
            ' AlarmAckHistory.Add.
            m_historyAcks = New AlarmAckHistory(iID)
        End Sub  '  New


        Public ReadOnly Property ID As Integer
            Get
                Return m_iID
            End Get
        End Property  '  ID

        Public ReadOnly Property TimeStamp As DateTime
            Get
                Return m_dtTimeStamp
            End Get
        End Property  '  TimeStamp

        Public ReadOnly Property AlarmStatus As AlarmStatus
            Get
                Return m_statusAlarm
            End Get
        End Property  '  AlarmStatus

        Public ReadOnly Property LastAlarmStatus As AlarmStatus
            Get
                Return m_statusAlarmLast
            End Get
        End Property  '  LastAlarmStatus

        Public ReadOnly Property DataSetID As Integer
            Get
                Return m_iDataSetID
            End Get
        End Property  '  DataSetID

        Public ReadOnly Property Message As String
            Get
                Return m_sMessage
            End Get
        End Property  '  Message

        Public Property Acknowledgements As AlarmAckHistory
            Get
                Return m_historyAcks
            End Get
            Set(value As AlarmAckHistory)
                ' Stores the value as given, without checking it for Nothing or for a matching
                ' AlarmLogEntryID, so after a set the constructor's guarantee no longer holds.
                m_historyAcks = value
            End Set
        End Property  '  Acknowledgements
    End Class  '  AlarmLogEntry
End Namespace  '  DortaTra.DataStructures.Alarming
