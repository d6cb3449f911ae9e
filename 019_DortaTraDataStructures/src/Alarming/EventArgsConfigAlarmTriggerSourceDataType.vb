' Event argument that passes one alarm trigger source data-type configuration to event handlers;
' the constructor stores it and the AlarmTriggerDataType property returns it.
Imports System


Namespace Alarming


    Public Class EventArgsConfigAlarmTriggerSourceDataType
        Inherits System.EventArgs


        Private m_cfgAlarmTriggerDataType As ConfigAlarmTriggerSourceDataType

        Public Sub New(ByVal cfg As ConfigAlarmTriggerSourceDataType)
            m_cfgAlarmTriggerDataType = cfg
        End Sub

        Public ReadOnly Property AlarmTriggerDataType As ConfigAlarmTriggerSourceDataType
            Get
                Return m_cfgAlarmTriggerDataType
            End Get
        End Property

    End Class


End Namespace
