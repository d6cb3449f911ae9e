' Manages the OPC server as a Windows service and talks to the running instance over .NET Remoting
' IPC. Installation is detected from an install path stored in the registry; registration means a
' service with the configured name exists and its registered ImagePath matches that installed
' executable. Register and UnRegister run the executable with command-line switches, while Start,
' Stop and IsRunning use ServiceController on the service name. ConnectToServer builds the remote
' proxy and wraps it in an OpcDaServerController for DA; a failed heartbeat clears the proxy so
' the next DA or SendHeartbeat access reconnects.
Imports System.Diagnostics
Imports System.IO
Imports System.ServiceProcess

Imports Microsoft.Win32

Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Ipc

''' <summary> Client for starting and stopping DortaTra Opc Server Service. </summary>
Public Class OpcServerController

    ''' <summary>
    ''' Nothing means not connected, which makes DA and SendHeartbeat call ConnectToServer again.
    ''' </summary>
    Private m_remoteController As IOpcServerRemoteController
    ''' <summary>
    ''' Rebuilt by every ConnectToServer around the current proxy, which may be Nothing.
    ''' </summary>
    Private m_opcDaServerController As OpcDaServerController

    ''' <summary>
    ''' Set True by IsServiceRegistered or Start; nothing here sets it back to False.
    ''' </summary>
    Private m_ServiceExists As Boolean = False
    ''' <summary>
    ''' Running state seen by the previous IsRunning call, used to detect a running-to-not-running
    ''' change.
    ''' </summary>
    Private m_WasRunning As Boolean = False

    ''' <summary> Create new client. </summary>
    Public Sub New()
        ' RegisterChannel throws when a channel with the same name is already registered, as with
        ' a second instance of this class; the error is ignored.
        Try
            Dim ipcClient As New Ipc.IpcClientChannel
            ChannelServices.RegisterChannel(ipcClient, False)
        Catch
        End Try
        ConnectToServer()
    End Sub

    ''' <summary> Get full path to server. </summary>
    ''' <returns> File path </returns>
    ''' <remarks> DortaTra should be installed for this to work. </remarks>
    Public Function FetchFilePath() As String
        ' Stays empty when the key or Path value is missing or not a string, the executable does
        ' not exist, or any registry or path call throws.
        Dim sFilePath As String = String.Empty
        Try
            Dim regPath As String = "SOFTWARE\EvriVia\DortaTra\Install"
            Using regInstall As RegistryKey = Registry.LocalMachine.OpenSubKey(regPath)
                If regInstall IsNot Nothing Then
                    Dim objPath = regInstall.GetValue("Path")
                    If objPath IsNot Nothing AndAlso TypeOf objPath Is String Then
                        sFilePath = Path.GetFullPath(CType(objPath, String))
                        sFilePath = Path.Combine(sFilePath, Constants.OpcServerFileName)
                        If Not File.Exists(sFilePath) Then
                            sFilePath = String.Empty
                        End If
                    End If
                End If
            End Using
        Catch
        End Try

        Return sFilePath
    End Function

    ''' <returns> True if the server is installed. </returns>
    Public Function IsInstalled() As Boolean
        ' Installed means FetchFilePath found an existing executable.
        Return FetchFilePath().Length > 0
    End Function

    ''' <returns> True if the server is installed and registered. </returns>
    ''' <remarks> IsInstalled should also return True. </remarks>
    Public Function IsRegistered() As Boolean
        If Not IsServiceRegistered() Then
            Return False
        End If

        Return IsRegisteredServicePathCorrect()
    End Function

    ''' <summary> Register OPC server. </summary>
    Public Sub Register()
        ' A registration already pointing at the installed executable is kept; one pointing
        ' elsewhere is removed before /Service is run.
        Dim process As Process = Nothing
        If IsServiceRegistered() Then
            If IsRegisteredServicePathCorrect() Then
                Return
            End If
            UnRegister()
        End If
        Try
            ' Waits up to 30 s; a timeout is not reported, and errors, including an empty path
            ' from FetchFilePath, are swallowed.
            process = Process.Start(FetchFilePath(), "/Service")
            If process IsNot Nothing Then
                process.WaitForExit(30 * 1000)
                process.Close()
                process.Dispose()
            End If
        Catch
        End Try
    End Sub

    ''' <summary> Unregister OPC server. </summary>
    Public Sub UnRegister()
        Dim process As Process = Nothing
        If IsServiceRegistered() Then
            Try
                process = Process.Start(FetchFilePath(), "/UnregServer")
                If process IsNot Nothing Then
                    process.WaitForExit(30 * 1000)
                    process.Close()
                    process.Dispose()
                End If
            Catch
            End Try
        End If
    End Sub

    ''' <returns> True if the OPC server is currently running. </returns>
    Public Function IsRunning() As Boolean
        Dim serviceController As ServiceController = Nothing
        Dim bRunning As Boolean = False

        ' Called for its side effect: IsServiceRegistered can set m_ServiceExists. The result is
        ' discarded, and since the flag is not reset, a service found once keeps this gate open.
        IsRegistered()
        If Not m_ServiceExists Then
            Return False
        End If

        Try
            serviceController = New ServiceController(Constants.OpcServerServiceName)
            If serviceController IsNot Nothing Then
                bRunning = (serviceController.Status = ServiceControllerStatus.Running)

                ' If the last call saw Running and this one does not, Stop is requested; Stop does
                ' nothing for a service already stopped or stopping.
                If m_WasRunning AndAlso Not bRunning Then
                    Me.Stop()
                End If
                m_WasRunning = bRunning
            End If
        Catch
        End Try
        ' A failed status read leaves bRunning False.
        If serviceController IsNot Nothing Then
            serviceController.Close()
            serviceController.Dispose()
        End If

        Return bRunning
    End Function

    ''' <summary> Start OPC server. </summary>
    ''' <returns> True if the server can be (is) started. </returns>
    Public Function Start() As Boolean
        Dim serviceController As ServiceController = Nothing
        Dim bStarted As Boolean = False

        Try
            serviceController = New ServiceController(Constants.OpcServerServiceName)
            If serviceController IsNot Nothing Then
                ' Running or StartPending counts as started without action; StopPending,
                ' PausePending and ContinuePending return False.
                If serviceController.Status = ServiceControllerStatus.Running OrElse _
                        serviceController.Status = ServiceControllerStatus.StartPending Then
                    bStarted = True
                ElseIf serviceController.Status = ServiceControllerStatus.Stopped Then
                    ' Only requests the start; True is returned without waiting for Running.
                    serviceController.Start()
                    bStarted = True
                ElseIf serviceController.Status = ServiceControllerStatus.Paused Then
                    serviceController.Continue()
                    bStarted = True
                End If
                ' Reached only when no call above threw.
                m_ServiceExists = True
            End If
        Catch
        End Try
        If serviceController IsNot Nothing Then
            serviceController.Close()
            serviceController.Dispose()
        End If

        Return bStarted
    End Function

    ''' <summary> Stop OPC server. </summary>
    ''' <returns> True if the server was stopped or is (already) stopped. </returns>
    Public Function [Stop]() As Boolean
        Dim serviceController As ServiceController = Nothing
        Dim bStopped As Boolean = False

        Try
            serviceController = New ServiceController(Constants.OpcServerServiceName)
            If serviceController IsNot Nothing Then
                ' No request is sent when the service is already stopped or stopping, yet True is
                ' returned; False comes only from an exception, such as the service not existing.
                If serviceController.Status <> ServiceControllerStatus.Stopped AndAlso _
                        serviceController.Status <> ServiceControllerStatus.StopPending Then
                    serviceController.Stop()
                End If
                bStopped = True
            End If
        Catch
        End Try
        If serviceController IsNot Nothing Then
            serviceController.Close()
            serviceController.Dispose()
        End If

        Return bStopped
    End Function

    ''' <value> An OPC-DA server controller. </value>
    Public ReadOnly Property DA() As OpcDaServerController
        Get
            ' The returned controller wraps whatever proxy reconnecting produced, possibly
            ' Nothing.
            If m_remoteController Is Nothing Then
                ConnectToServer()
            End If

            Try
                Return m_opcDaServerController
            Catch
                m_remoteController = Nothing
                Throw
            End Try
        End Get
    End Property

    ''' <summary> Send server heartbeat. </summary>
    ''' <returns> True if the heartbeat was successfully send. False when there is no communication with the server. </returns>
    Public Function SendHeartbeat() As Boolean
        ' One reconnect attempt; False if still not connected.
        If m_remoteController Is Nothing Then
            ConnectToServer()
            If m_remoteController Is Nothing Then
                Return False
            End If
        End If
        Try
            ' The first real call over the channel; any failure clears the proxy so the next
            ' access reconnects.
            m_remoteController.SendHeartbeat()
        Catch
            m_remoteController = Nothing
            Return False
        End Try
        Return True
    End Function

    Private Sub ConnectToServer()
        ' Cleared first so a failed lookup leaves Nothing rather than an old proxy.
        m_remoteController = Nothing
        Try
            ' GetObject only builds a proxy without contacting the server, so a stopped server
            ' shows up on the first call through it.
            Dim obj As Object = Activator.GetObject(GetType(IOpcServerRemoteController), Constants.OpcServerRemoteControllerUrl)
            If obj IsNot Nothing Then
                m_remoteController = CType(obj, IOpcServerRemoteController)
            End If
        Catch
        End Try
        ' Created even when the proxy is Nothing.
        m_opcDaServerController = New OpcDaServerController(m_remoteController)
    End Sub

    Private Function IsServiceRegistered() As Boolean
        Dim bIsServiceRegistered As Boolean = False
        Try
            ' Compares each service name ordinally, so case differences do not match; each
            ' controller examined is closed.
            Dim arrServices As ServiceController() = ServiceController.GetServices()
            For Each service As ServiceController In arrServices
                If service IsNot Nothing Then
                    ' Overwritten for each service, so it ends True only when the loop exits at
                    ' the match.
                    bIsServiceRegistered = service.ServiceName.Equals(Constants.OpcServerServiceName)
                    service.Close()
                    service.Dispose()
                    If bIsServiceRegistered Then
                        m_ServiceExists = True
                        Exit For
                    End If
                End If
            Next service
        Catch
        End Try

        Return bIsServiceRegistered
    End Function

    Private Function IsRegisteredServicePathCorrect() As Boolean
        Dim bIsPathCorrect As Boolean = False
        Try
            Dim regPath As String = "SYSTEM\CurrentControlSet\Services\" + Constants.OpcServerServiceName
            Using regService As RegistryKey = Registry.LocalMachine.OpenSubKey(regPath)
                If regService IsNot Nothing Then
                    Dim objPath = regService.GetValue("ImagePath")
                    If objPath IsNot Nothing AndAlso TypeOf objPath Is String Then
                        ' Both paths are normalized and compared ordinally; an empty FetchFilePath
                        ' makes GetFullPath throw, which is caught and yields False.
                        Dim sFilePath As String = Path.GetFullPath(CType(objPath, String))
                        If Path.GetFullPath(FetchFilePath()).Equals(sFilePath) Then
                            bIsPathCorrect = True
                        End If
                    End If
                End If
            End Using
        Catch
        End Try

        Return bIsPathCorrect
    End Function

End Class
