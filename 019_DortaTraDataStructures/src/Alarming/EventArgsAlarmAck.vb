' Event argument that carries a single alarm acknowledgement, handed in at construction and
' exposed read-only to event handlers.
Imports System


Namespace Alarming


    Public Class EventArgsAlarmAck
        Inherits System.EventArgs


        Private m_ackItem As AlarmAck


        Public Sub New(ByVal ack As AlarmAck)
            m_ackItem = ack
        End Sub


        Public ReadOnly Property Acknowledgement() As AlarmAck
            Get
                Return m_ackItem
            End Get
        End Property

    End Class


End Namespace
