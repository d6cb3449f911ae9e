''' <summary> Lightweight interface for use by applications controlling an OPC server. </summary>
Public Interface IOpcServerRemoteController

#Region "General"

    ''' <summary> Send a heartbeat to the server. </summary>
    Sub SendHeartbeat()

#End Region

    ''' <summary>
    ''' Items are identified by an integer handle and a name. Each call carries the item's full
    ''' data.
    ''' </summary>
    Sub DaAddItem(ByVal iHandle As Integer, ByVal sName As String, ByVal data As OpcDaItemData)
    Sub DaUpdateItem(ByVal iHandle As Integer, ByVal sName As String, ByVal data As OpcDaItemData)

End Interface
