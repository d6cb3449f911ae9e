Option Strict On
Option Explicit On
Option Infer Off


Imports System
Imports System.Collections.Generic


Namespace Alarming
    ''' <summary>
    ''' One acknowledgement of an alarm log entry (a row of alarm_log_ack).
    ''' </summary>
    Public Class AlarmAck
        Private m_iAlarmLogEntryID As Integer
        Private m_iDataSetID As Integer
        Private m_dtAlarmedOn As DateTime
        Private m_dtEnteredOn As DateTime
        Private m_sEnteredBy As String
        Private m_sMessage As String


        Public Sub New(iAlarmLogEntryID As Integer,
            iDataSetID As Integer,
            dtAlarmedOn As DateTime,
            dtEnteredOn As DateTime,
            sEnteredBy As String,
            sMessage As String)

            m_iAlarmLogEntryID = iAlarmLogEntryID
            m_iDataSetID = iDataSetID
            m_dtAlarmedOn = dtAlarmedOn
            m_dtEnteredOn = dtEnteredOn
            m_sEnteredBy = sEnteredBy
            m_sMessage = sMessage
        End Sub  '  New


        Public ReadOnly Property AlarmLogEntryID As Integer
            Get
                Return m_iAlarmLogEntryID
            End Get
        End Property  '  AlarmLogEntryID

        Public ReadOnly Property DataSetID As Integer
            Get
                Return m_iDataSetID
            End Get
        End Property  '  DataSetID

        ''' <summary>
        ''' The time of the alarm log entry that was acknowledged.
        ''' </summary>
        Public ReadOnly Property AlarmedOn As DateTime
            Get
                Return m_dtAlarmedOn
            End Get
        End Property  '  AlarmedOn

        Public ReadOnly Property EnteredOn As DateTime
            Get
                Return m_dtEnteredOn
            End Get
        End Property  '  EnteredOn

        Public ReadOnly Property EnteredBy As String
            Get
                Return m_sEnteredBy
            End Get
        End Property  '  EnteredBy

        Public ReadOnly Property Message As String
            Get
                Return m_sMessage
            End Get
        End Property  '  Message


        Public Overrides Function Equals(obj As Object) _
            As Boolean

            Dim ack As AlarmAck = TryCast(obj, AlarmAck)
            If (ack Is Nothing) Then
                Return False
            End If

            Return (m_iAlarmLogEntryID = ack.m_iAlarmLogEntryID) AndAlso
                (m_iDataSetID = ack.m_iDataSetID) AndAlso
                (Date.Equals(m_dtAlarmedOn, ack.m_dtAlarmedOn)) AndAlso
                (Date.Equals(m_dtEnteredOn, ack.m_dtEnteredOn)) AndAlso
                (String.Equals(m_sEnteredBy, ack.m_sEnteredBy)) AndAlso
                (String.Equals(m_sMessage, ack.m_sMessage))
        End Function  '  Equals

        Public Overrides Function GetHashCode() As Integer
            Return m_iAlarmLogEntryID Xor m_dtEnteredOn.GetHashCode()
        End Function  '  GetHashCode
    End Class  '  AlarmAck


    ''' <summary>
    ''' The acknowledgements of one alarm log entry, newest first: Item(0) is the current one.
    ''' </summary>
    Public Class AlarmAckHistory
        Implements IEnumerable(Of AlarmAck)

        Private m_iAlarmLogEntryID As Integer
        Private m_listAcks As New List(Of AlarmAck)


        Public Sub New(iAlarmLogEntryID As Integer)
            m_iAlarmLogEntryID = iAlarmLogEntryID
        End Sub  '  New


        Public ReadOnly Property AlarmLogEntryID As Integer
            Get
                Return m_iAlarmLogEntryID
            End Get
        End Property  '  AlarmLogEntryID


        ''' <summary>
        ''' Inserts the ack before the first one entered earlier, so the list stays newest first
        ''' whatever order the acks arrive in. An ack already in the list is not added again.
        ''' </summary>
        Public Sub Add(ack As AlarmAck)
            ' The writer's event and the acknowledging dialog both add the same new ack; keep one.
            If (ack Is Nothing) OrElse m_listAcks.Contains(ack) Then
                Return
            End If

            Dim iIndex As Integer = 0
            While (iIndex < m_listAcks.Count) AndAlso
                (DateTime.Compare(m_listAcks(iIndex).EnteredOn, ack.EnteredOn) > 0)

                iIndex += 1
            End While
            m_listAcks.Insert(iIndex, ack)
        End Sub  '  Add


        ''' <summary>
        ''' Nothing for an index outside the list.
        ''' </summary>
        Default Public ReadOnly Property Item(iIndex As Integer) As AlarmAck
            Get
                If (iIndex < 0) OrElse (iIndex >= m_listAcks.Count) Then
                    Return Nothing
                End If
                Return m_listAcks(iIndex)
            End Get
        End Property  '  Item

        Public ReadOnly Property Count As Integer
            Get
                Return m_listAcks.Count
            End Get
        End Property  '  Count


        Public Function GetEnumerator() As IEnumerator(Of AlarmAck) Implements IEnumerable(Of AlarmAck).GetEnumerator
            Return m_listAcks.GetEnumerator()
        End Function  '  GetEnumerator

        Private Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return m_listAcks.GetEnumerator()
        End Function  '  GetEnumerator1
    End Class  '  AlarmAckHistory


    ''' <summary>
    ''' Acknowledgement histories, one per alarm log entry.
    ''' </summary>
    Public Class AlarmAckHistoryCollection
        Implements IEnumerable(Of AlarmAckHistory)

        Private m_listHistories As New List(Of AlarmAckHistory)


        Public Sub Add(history As AlarmAckHistory)
            If (history IsNot Nothing) Then
                m_listHistories.Add(history)
            End If
        End Sub  '  Add

        Public Sub Clear()
            m_listHistories.Clear()
        End Sub  '  Clear

        ''' <summary>
        ''' Nothing when no history belongs to the entry.
        ''' </summary>
        Public Function GetByAlarmEntryID(iAlarmLogEntryID As Integer) _
            As AlarmAckHistory

            Dim history As AlarmAckHistory
            For Each history In m_listHistories
                If (history.AlarmLogEntryID = iAlarmLogEntryID) Then
                    Return history
                End If
            Next
            Return Nothing
        End Function  '  GetByAlarmEntryID

        Public ReadOnly Property Count As Integer
            Get
                Return m_listHistories.Count
            End Get
        End Property  '  Count


        Public Function GetEnumerator() As IEnumerator(Of AlarmAckHistory) Implements IEnumerable(Of AlarmAckHistory).GetEnumerator
            Return m_listHistories.GetEnumerator()
        End Function  '  GetEnumerator

        Private Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return m_listHistories.GetEnumerator()
        End Function  '  GetEnumerator1
    End Class  '  AlarmAckHistoryCollection
End Namespace  '  DortaTra.DataStructures.Alarming
