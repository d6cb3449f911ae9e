Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Ipc
Imports Bribelio.DortaTra.Opc

''' <summary>
''' The controller against a remote controller offered in the test at the URL the server uses
''' (so no OPC server may be running meanwhile).
''' </summary>
Public Class OpcServerControllerTests

    ''' <summary>
    ''' The IPC channel stands in for the OPC server, and calls reach this object by reference. The
    ''' counts it records can be read directly after the controller's calls.
    ''' </summary>
    Public Class RecordingRemoteController
        Inherits MarshalByRefObject
        Implements IOpcServerRemoteController

        Public Heartbeats As Integer
        Public Calls As New List(Of String)
        Public LastData As OpcDaItemData

        Public Sub SendHeartbeat() Implements IOpcServerRemoteController.SendHeartbeat
            Heartbeats += 1
        End Sub

        Public Sub DaAddItem(iHandle As Integer, sName As String, data As OpcDaItemData) Implements IOpcServerRemoteController.DaAddItem
            Calls.Add("add " & iHandle & " " & sName)
            LastData = data
        End Sub

        Public Sub DaUpdateItem(iHandle As Integer, sName As String, data As OpcDaItemData) Implements IOpcServerRemoteController.DaUpdateItem
            Calls.Add("update " & iHandle & " " & sName)
            LastData = data
        End Sub
    End Class

    <Fact>
    Public Sub HeartbeatFailsWithoutServerThenReconnectsAndSendsItems()
        Dim controller As New OpcServerController
        ' No channel is registered yet, so the heartbeat reports False instead of throwing.
        Assert.False(controller.SendHeartbeat())

        Dim remote As New RecordingRemoteController
        ' Named, because under Mono the unnamed client and server IPC channels share the name "unix".
        Dim channel As New IpcServerChannel("opc test server", Constants.OpcServerRemoteControllerPortName)
        ChannelServices.RegisterChannel(channel, False)
        ' The object is published under the name the controller connects to.
        Dim objRef As ObjRef = RemotingServices.Marshal(remote, Constants.OpcServerRemoteControllerObjectName)
        Try
            ' The same controller succeeds now without being recreated, so it connects again after
            ' the earlier failure.
            Assert.True(controller.SendHeartbeat())
            Dim stamp As New DateTime(2024, 1, 2, 3, 4, 5, 678)
            Dim item As New ConfigOpcDaItem(5, "LMS/Inputs/Location 001/Data", New OpcDaItemData(1.5, stamp, OpcDaItemQualities.Uncertain.NonSpecific))
            ' The update is sent before the add, and both pass through in call order. The
            ' controller does not require an add first.
            controller.DA.UpdateItem(item)
            controller.DA.AddItem(item)

            ' The failed heartbeat never arrived, so only one is counted.
            Assert.Equal(1, remote.Heartbeats)
            Assert.Equal({"update 5 LMS/Inputs/Location 001/Data", "add 5 LMS/Inputs/Location 001/Data"}, remote.Calls)
            Assert.Equal(1.5, remote.LastData.Value)
            ' The full milliseconds survive remoting, unlike in the config file, which keeps whole
            ' seconds.
            Assert.Equal(stamp, remote.LastData.TimeStamp)
            Assert.True(remote.LastData.Quality.IsUncertain())
        Finally
            ' The object is disconnected and the channel unregistered so the port name is free
            ' again for the real server or later tests.
            RemotingServices.Disconnect(remote)
            ChannelServices.UnregisterChannel(channel)
        End Try
    End Sub

End Class
