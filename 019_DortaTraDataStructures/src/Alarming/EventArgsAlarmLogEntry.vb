' Event argument wrapping one alarm log entry, set once in the constructor and returned unchanged
' by the AlarmLogEntry property.
Imports System


Namespace Alarming


    Public Class EventArgsAlarmLogEntry
        Inherits System.EventArgs


        Private m_logEntry As AlarmLogEntry

        Public Sub New(ByVal entry As AlarmLogEntry)
            m_logEntry = entry
        End Sub

        Public ReadOnly Property AlarmLogEntry As AlarmLogEntry
            Get
                Return m_logEntry
            End Get
        End Property

    End Class


End Namespace
