' Event argument that passes one alarm trigger source location configuration to event handlers;
' the constructor stores it and the AlarmTriggerLocation property returns it.
Imports System


Namespace Alarming


    Public Class EventArgsConfigAlarmTriggerSourceLocation
        Inherits System.EventArgs


        Private m_cfgAlarmTriggerLocation As ConfigAlarmTriggerSourceLocation

        Public Sub New(ByVal cfg As ConfigAlarmTriggerSourceLocation)
            m_cfgAlarmTriggerLocation = cfg
        End Sub

        Public ReadOnly Property AlarmTriggerLocation As ConfigAlarmTriggerSourceLocation
            Get
                Return m_cfgAlarmTriggerLocation
            End Get
        End Property

    End Class


End Namespace
