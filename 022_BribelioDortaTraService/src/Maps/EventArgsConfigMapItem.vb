' Carries one ConfigMapItem to event handlers; ConfigMapItemCollection raises it when an item is
' added or removed and exposes it through MapItem.
Namespace Maps
Public Class EventArgsConfigMapItem
    Inherits EventArgs

#Region "Member Variables"
    Private m_cfgMapItem As ConfigMapItem
#End Region

#Region "Constructor"
    Public Sub New(cfgMapItem As ConfigMapItem)
        MyBase.New()

        m_cfgMapItem = cfgMapItem
    End Sub
#End Region

#Region "Properties"
    Public ReadOnly Property MapItem As ConfigMapItem

        Get
            Return m_cfgMapItem
        End Get
    End Property
#End Region
End Class
End Namespace
