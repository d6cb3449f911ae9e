Imports DortaTra.Database.Database
Imports DortaTra.Database.Alarming
Imports DortaTra.DataStructures.Alarming

Namespace Alarming

''' <summary>
''' Loads the alarm log entries whose time falls in a set range (both ends inclusive), in time
''' order, each with the acknowledgements AlarmAckReader finds for it.
''' </summary>
Public Class AlarmLogReader

#Region "Data Members"
    Private ReadOnly m_colEntries As New AlarmLogEntryCollection
    ' MinValue marks the range as unset; Load refuses to run until SetTimeRange replaces both ends.
    Private m_dtStart As Date = Date.MinValue
    Private m_dtEnd As Date = Date.MinValue
#End Region

#Region "Public Members"
    Public ReadOnly Property Entries As AlarmLogEntryCollection
        Get
            Return m_colEntries
        End Get
    End Property

    Public ReadOnly Property StartTime As Date
        Get
            Return m_dtStart
        End Get
    End Property

    Public ReadOnly Property EndTime As Date
        Get
            Return m_dtEnd
        End Get
    End Property

    Public Sub Clear()
        m_colEntries.Clear()
    End Sub

    ''' <summary>
    ''' Returns False only for a reversed range; a changed range clears the loaded entries.
    ''' </summary>
    Public Function SetTimeRange(dtStart As Date, dtEnd As Date) As Boolean
        If Date.Compare(dtStart, dtEnd) > 0 Then Return False
        If Date.Equals(dtStart, m_dtStart) AndAlso Date.Equals(dtEnd, m_dtEnd) Then Return True
        Clear()
        m_dtStart = dtStart
        m_dtEnd = dtEnd
        Return True
    End Function

    Public Function Load() As Boolean
        Clear()

        If Date.Equals(m_dtStart, Date.MinValue) OrElse Date.Equals(m_dtEnd, Date.MinValue) OrElse
           Date.Compare(m_dtStart, m_dtEnd) > 0 Then
            Return False
        End If

        ' The acknowledgements are stored with the alarm's time, so the same range finds them.
        Dim ackReader As New AlarmAckReader
        ackReader.SetTimeRange(m_dtStart, m_dtEnd)
        ackReader.Load()

        Dim sSql As String = "SELECT id, date_time, alarm_status, alarm_status_last, data_set_id, message" &
                             " FROM alarm_log" &
                             " WHERE date_time >= ? AND date_time <= ?" &
                             " ORDER BY date_time"
        Dim reader As IDataReader = DirectCast(DatabaseServices.DB.Main, DortaTra.Database.DatabaseConnectionSQLite).SqlSelect(sSql, m_dtStart, m_dtEnd)
        If reader Is Nothing Then Return False

        While reader.Read()
            Dim entry As New AlarmLogEntry(reader.GetInt32(0),
                                           reader.GetDateTime(1),
                                           New AlarmStatus(reader.GetInt32(2)),
                                           New AlarmStatus(reader.GetInt32(3)),
                                           reader.GetInt32(4),
                                           If(reader.IsDBNull(5), String.Empty, reader.GetString(5)))
            entry.Acknowledgements = If(ackReader.AckHistories.GetByAlarmEntryID(entry.ID), entry.Acknowledgements)
            m_colEntries.Add(entry)
        End While
        reader.Close()
        reader.Dispose()
        ackReader.Clear()

        Return True
    End Function
#End Region

End Class

End Namespace
