''' -----------------------------------------------------------------------------
''' Project	 : OPC_Server
''' Class	 : Constants
''' 
''' -----------------------------------------------------------------------------
''' <summary>
''' Defines constants needed by the LMS Client OPC Management Ui.
''' </summary>
''' -----------------------------------------------------------------------------
Public Class Constants

    ''' <summary>
    ''' The name of the object which wraps the server remote controller interface.
    ''' </summary>
    Public Shared OpcServerRemoteControllerObjectName As String = "OpcServerRemoteController.rem"

    ''' <summary>
    ''' The port name used by the opc server for remote controller comunication.
    ''' </summary>
    Public Shared OpcServerRemoteControllerPortName As String = "DortaTra.OpcServer"

    ''' <summary>
    ''' A joined string that together define the complete URL of the opc server remote
    ''' controller.
    ''' </summary>
    Public Shared OpcServerRemoteControllerUrl As String = "ipc://" & OpcServerRemoteControllerPortName & "/" & OpcServerRemoteControllerObjectName

    ''' <summary>
    ''' The name of the opc server executable.
    ''' </summary>
    Public Shared OpcServerFileName As String = "DortaTra.OpcServer.exe"

    ''' <summary>
    ''' The name of the hosting Windows service.
    ''' </summary>
    Public Shared OpcServerServiceName As String = "Bribelio.DortaTra.OpcServer"

    ''' <summary>
    ''' The name of the file containing the OPC Config data.
    ''' </summary>
    Public Shared OpcServerConfigFileName As String = "DortaTra.OpcServer.OpcConfig"

    Private Sub New()
        MyBase.New()
    End Sub


End Class
