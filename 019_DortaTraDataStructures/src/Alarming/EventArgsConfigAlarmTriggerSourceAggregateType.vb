' Event argument that passes one alarm trigger source aggregate-type configuration to event
' handlers; the constructor stores it and the AlarmTriggerAggregateType property returns it.
Imports System


Namespace Alarming


    Public Class EventArgsConfigAlarmTriggerSourceAggregateType
        Inherits System.EventArgs


        Private m_cfgAlarmTriggerAggregate As ConfigAlarmTriggerSourceAggregateType

        Public Sub New(ByVal cfg As ConfigAlarmTriggerSourceAggregateType)
            m_cfgAlarmTriggerAggregate = cfg
        End Sub

        Public ReadOnly Property AlarmTriggerAggregateType As ConfigAlarmTriggerSourceAggregateType
            Get
                Return m_cfgAlarmTriggerAggregate
            End Get
        End Property

    End Class


End Namespace
