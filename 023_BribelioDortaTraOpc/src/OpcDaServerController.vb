Imports System.Security.Permissions




''' -----------------------------------------------------------------------------
''' Project	 : Bribelio.DortaTra.Opc
''' Class    : OpcDaServerController
''' 
''' -----------------------------------------------------------------------------
Public Class OpcDaServerController


    ''' <summary>
    ''' Friend access limits construction to the same assembly. The instance only forwards calls to
    ''' the controller it is given.
    ''' </summary>
    Friend Sub New(remoteController As IOpcServerRemoteController)
        Me.m_remoteController = remoteController
    End Sub

    Public Sub AddItem(cfgItem As ConfigOpcDaItem)
        ' Passes the item's handle, name and data to DaAddItem. A Nothing cfgItem raises
        ' NullReferenceException here.
        Me.m_remoteController.DaAddItem(cfgItem.Handle, cfgItem.Name, cfgItem.Data)
    End Sub

    Public Sub UpdateItem(cfgItem As ConfigOpcDaItem)
        ' Same as AddItem, but forwards the item's handle, name and data to DaUpdateItem instead.
        Me.m_remoteController.DaUpdateItem(cfgItem.Handle, cfgItem.Name, cfgItem.Data)
    End Sub

#Region " Implementation "

    Private m_remoteController As IOpcServerRemoteController


#End Region

End Class
