' Carries a ConfigMap to event handlers and exposes the map given to the constructor through the
' read-only Map property.
Namespace Maps
Public Class EventArgsConfigMap
    Inherits EventArgs

#Region "Member Variables"
    Private m_cfgMap As ConfigMap
#End Region

#Region "Constructor"
    Public Sub New(cfgMap As ConfigMap)
        MyBase.New()

        m_cfgMap = cfgMap
    End Sub
#End Region

#Region "Properties"
    Public ReadOnly Property Map As ConfigMap
        Get
            Return m_cfgMap
        End Get
    End Property
#End Region
End Class
End Namespace
