' Event argument carrying one alarm trigger configuration, so handlers can tell which trigger an
' event concerns; the value is fixed at construction.
Imports System


Namespace Alarming


    Public Class EventArgsConfigAlarmTrigger
        Inherits System.EventArgs


        Private m_cfgAlarmTrigger As ConfigAlarmTrigger

        Public Sub New(ByVal cfg As ConfigAlarmTrigger)
            m_cfgAlarmTrigger = cfg
        End Sub

        Public ReadOnly Property AlarmTrigger As ConfigAlarmTrigger
            Get
                Return m_cfgAlarmTrigger
            End Get
        End Property

    End Class


End Namespace
