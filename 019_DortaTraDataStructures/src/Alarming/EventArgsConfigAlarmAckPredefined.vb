' Event argument carrying one predefined acknowledgement configuration, stored at construction and
' exposed read-only to event handlers through the Acknowledgement property.
Imports System


Namespace Alarming


    Public Class EventArgsConfigAlarmAckPredefined
        Inherits System.EventArgs

        Private m_cfgAck As ConfigAlarmAckPredefined

        Public Sub New(ByVal cfg As ConfigAlarmAckPredefined)
            m_cfgAck = cfg
        End Sub

        Public ReadOnly Property Acknowledgement() As ConfigAlarmAckPredefined
            Get
                Return m_cfgAck
            End Get
        End Property

    End Class


End Namespace
