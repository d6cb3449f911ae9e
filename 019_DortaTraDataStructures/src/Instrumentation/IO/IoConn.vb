Imports System.ComponentModel
Imports DortaTra.Core
Imports Bribelio.Instrumentation
Imports DortaTra.DataStructures.Instrumentation.Drivers

Namespace Instrumentation.IO


    ''' <summary>
    ''' This class represents a physical connection to instruments.
    ''' </summary>
    Public MustInherit Class IoConn
        Implements IDisposable

        ''' <summary>This event indicate that a communication line needs to create a log entry.</summary>
        Public Event LoggingConnEvent As EventHandler(Of EventArgsIoConnLog)
        ''' <summary>Event raised when the driver has created a loggable event.</summary>
        Public Event LoggingDriverEvent As EventHandler(Of EventArgsDriverLog)
        ''' <summary>Event indicating that the status of a driver was updated.</summary>
        Public Event UpdatedDriverStatus As EventHandler(Of EventArgsDriver)

        ''' <summary>The connection to the instruments.</summary>
        Protected m_cfgConn As ConfigConn

        ''' <summary>Queue of drivers sorted by priority.</summary>
        Protected WithEvents m_qDrivers As DriverQueue

        ''' <summary>Time indicating when drivers should been switched in the conn.</summary>
        Protected m_tksSwitchDriversTime As Ticks

        ''' <summary>Should the drivers be switched on the next service loop.</summary>
        Protected m_bSwitchDrivers As Boolean

        ''' <summary>Should we not open communications for a period of time due to connection problems.</summary>
        Protected m_bInError As Boolean

        ''' <summary>Should we not open communications for a period of time due to a driver error.</summary>
        Protected m_bSleep As Boolean

        ''' <summary>Used to determine when the driver should resume communications.</summary>
        Protected m_tksSleepEndTime As Ticks

        ''' <summary>Should this channel be allowed to communicate with the instruments.</summary>
        Protected m_bCommunicationsEnabled As Boolean

        ''' <summary>Constructor</summary>
        ''' <param name="cfgConn">Object containing the configuration of the connection.</param>
        Public Sub New(ByVal cfgConn As ConfigConn)

            ' Both times start at the moment of construction, so no failure pause is pending and
            ' no time slice is running yet.
            m_cfgConn = cfgConn

            m_qDrivers = New DriverQueue
            m_tksSwitchDriversTime = Ticks.Now
            m_bSwitchDrivers = False
            m_bInError = False
            m_tksSleepEndTime = Ticks.Now
            m_bSleep = False
            m_bCommunicationsEnabled = True
        End Sub


        ''' <summary>Dispose routine.</summary>
        Public Overridable Sub Dispose() Implements IDisposable.Dispose
            ' Clear runs before the queue reference is dropped. Clearing raises ClearingItems,
            ' which detaches this connection's handlers from every driver. After this, Service and
            ' SendMessage return early because the queue is Nothing.
            If m_qDrivers IsNot Nothing Then m_qDrivers.Clear()
            m_qDrivers = Nothing
            m_cfgConn = Nothing
        End Sub


        ''' <summary>Configuration of the connection.</summary>
        Public Property Config As ConfigConn
            Get
                Return m_cfgConn
            End Get
            Set(value As ConfigConn)
                ' Nothing and an equal configuration are ignored. A real change closes an open
                ' link, so the next Service call reopens it with the new settings while a driver
                ' still needs it.
                If value IsNot Nothing AndAlso Not value.Equals(m_cfgConn) Then
                    m_cfgConn = value
                    If IsOpen() Then
                        Close()
                    End If
                End If
            End Set
        End Property


        ''' <summary>List of drivers associated with this connection.</summary>
        Public ReadOnly Property Drivers As DriverQueue
            Get
                Return m_qDrivers
            End Get
        End Property


        ''' <summary>Should this channel be allowed to communicate with the instruments.</summary>
        Public Property CommunicationsEnabled As Boolean
            Get
                Return m_bCommunicationsEnabled
            End Get
            Set(value As Boolean)
                m_bCommunicationsEnabled = value
            End Set
        End Property


        ''' <summary>This function should process the received driver message.</summary>
        ''' <param name="msg">Message that represents the event.</param>
        ''' <returns>True if the message was handled, false otherwise.</returns>
        Public Overridable Function HandleMessage(ByVal msg As DriverMsg) As Boolean
            ' The base class handles no driver requests. Derived connections override this to act
            ' on messages from drivers.
            Dim bHandled As Boolean
            bHandled = False

            Return bHandled
        End Function


        ''' <summary>Send a message to the active driver.</summary>
        ''' <param name="msg">Message that represents the event.</param>
        ''' <returns>True if the message was handled, false otherwise.</returns>
        Public Function SendMessage(ByVal msg As DriverMsg) As Boolean
            Return SendMessage(msg, False)
        End Function


        ''' <summary>Send a message to the active driver.</summary>
        ''' <param name="msg">Message that represents the event</param>
        ''' <param name="bBroadcast">If true, send the message to all connections.
        ''' If False send the message to the active driver.</param>
        ''' <returns>True if the message was handled, false otherwise.</returns>
        Public Overridable Function SendMessage(msg As DriverMsg, bBroadcast As Boolean) As Boolean
            ' Returns False after Dispose or for a null message.
            If m_qDrivers Is Nothing Then Return False
            If msg Is Nothing Then Return False

            Dim bHandled As Boolean
            bHandled = False

            If bBroadcast Then

                ' A broadcast reaches every driver even after one has handled it. The result is
                ' True if any driver handled it.
                For Each driver As Driver In m_qDrivers
                    If driver IsNot Nothing AndAlso driver.HandleMessage(msg) Then
                        bHandled = True
                    End If
                Next

            Else

                Dim driver As Driver
                ' A directed message goes to the driver matching msg.DriverID, which need not be
                ' the driver currently at the top.
                driver = m_qDrivers.GetByDriverID(msg.DriverID)
                If driver IsNot Nothing Then
                    bHandled = driver.HandleMessage(msg)
                End If
            End If

            Return bHandled
        End Function


        ''' <summary>Service loop.</summary>
        Public Overridable Sub Service()


            If m_qDrivers Is Nothing Then Exit Sub
            ' After a connection failure, Service does nothing until the pause ends. A driver's
            ' Starting event also ends the pause early.
            If m_bSleep Then
                If Ticks.Now.CompareTo(m_tksSleepEndTime) < 0 Then Exit Sub
                m_bSleep = False
            End If

            If m_bCommunicationsEnabled = False Then Exit Sub
            ' Busy means an asynchronous exchange is running, and it must not be interrupted.
            If IsBusy Then Exit Sub

            Dim driver As Driver

            Dim bDriverReadyToRun As Boolean

            bDriverReadyToRun = False
            ' The link stays needed while any driver is not Stopped. A Stopping driver keeps an
            ' already open link open so it can finish.
            For Each driver In m_qDrivers
                If driver IsNot Nothing AndAlso driver.DriverState <> DriverState.Stopped Then
                    bDriverReadyToRun = True
                    Exit For
                End If
            Next

            If bDriverReadyToRun Then
                If Not IsOpen() Then

                    bDriverReadyToRun = False
                    For Each driver In m_qDrivers
                        ' A closed link is opened only for drivers that are neither Stopped nor
                        ' Stopping, so a driver that is winding down never forces a reopen.
                        If driver IsNot Nothing AndAlso driver.DriverState <> DriverState.Stopped AndAlso driver.DriverState <> DriverState.Stopping Then
                            bDriverReadyToRun = True
                            Exit For
                        End If

                    Next
                    If bDriverReadyToRun Then
                        If Open() Then
                            ' The switch time is set to now, so the time-slice check below rotates
                            ' the queue on this same pass.
                            m_tksSwitchDriversTime = Ticks.Now
                        End If
                    End If

                End If
            Else

                ' No driver needs the link, so it is closed.
                If IsOpen() Then
                    Close()
                End If

            End If

            ' Open may have failed, or the derived class may not yet report Open.
            If Not IsOpen() Then Exit Sub

            ' Checked again after Open, which runs derived code and broadcasts to the drivers.
            If m_bCommunicationsEnabled = False Then Exit Sub

            If IsBusy Then Exit Sub

            ' The time slice for the top driver has run out.
            If m_tksSwitchDriversTime.CompareTo(Ticks.Now) <= 0 Then
                m_bSwitchDrivers = True
            End If

            ' Pop followed by Push is the rotation step that moves the serviced driver off the
            ' top. The next slice then ends DriverTimeSlice ms later. For example, at 5000 a
            ' driver that keeps working is switched out after 5 s.
            If m_bSwitchDrivers AndAlso Not IsBusy Then

                m_qDrivers.Push(m_qDrivers.Pop())
                m_bSwitchDrivers = False
                m_tksSwitchDriversTime = Ticks.Now.AddMilliseconds(DriverTimeSlice)

            End If

            bDriverReadyToRun = False
            Dim top As Driver = m_qDrivers.Top
            If top IsNot Nothing AndAlso top.DriverState <> DriverState.Stopped Then
                ' Only the top driver is serviced on each call. A False result means it has
                ' nothing to do right now.
                bDriverReadyToRun = top.Service()
            End If

            ' The switch is not requested while busy, so an exchange the driver has just started
            ' is not cut off. While a switch is pending, IsReadyForDriver refuses every driver.
            If bDriverReadyToRun = False AndAlso IsBusy = False Then
                m_bSwitchDrivers = True
            End If

        End Sub


        Public MustOverride ReadOnly Property State As ConnectionState

        ''' <summary>When this property returns true, the driver shouldn't be allowed to start another asynchronoic communications loop.</summary>
        Protected MustOverride ReadOnly Property IsBusy As Boolean

        ''' <summary>True if the connection is open.</summary>
        Protected Function IsOpen() As Boolean
            ' Closing counts as open. Service will not try to reopen a link that is still shutting
            ' down.
            If State = ConnectionState.Open OrElse State = ConnectionState.Closing Then
                Return True
            Else
                Return False
            End If
        End Function


        ''' <summary>Open the connection to the instruments.</summary>
        ''' <returns>True on success, false on failure.</returns>
        Protected Function Open() As Boolean

            ' Calling Open on an open link returns True without calling OnOpen or broadcasting
            ' again.
            If IsOpen() Then Return True

            Dim bSuccess As Boolean = OnOpen()

            If bSuccess Then
                ' Clearing the error flag means the next failure is saved to the log again.
                m_bInError = False
                SendMessage(New DriverMsgConnOpened, True)
            Else
                OnConnectionFailure(Strings.LogConnectionCantConnect)
            End If

            Return bSuccess
        End Function


        ''' <summary>Close the connection to the instruments.</summary>
        Protected Sub Close()
            If State = ConnectionState.Closed OrElse State = ConnectionState.Closing Then Exit Sub
            OnClose()
        End Sub

        ''' <summary>Called by derived class to let the class know that the connection to the instrument failed.</summary>
        ''' <param name="sErrorMessage">Log message to write.</param>
        Protected Overridable Sub OnConnectionFailure(ByVal sErrorMessage As String)

            ' Only the first failure in a run of failures is saved. Repeats while already in error
            ' are logged unsaved until a successful Open. Each failure pauses opening for one
            ' minute; a failure at 10:00:00 blocks retries until 10:01:00.
            Log(Not m_bInError, True, sErrorMessage)
            SendMessage(New DriverMsgConnFailure(sErrorMessage), True)
            m_tksSleepEndTime = Ticks.Now.AddMinutes(1)
            m_bSleep = True
            m_bInError = True
        End Sub


        ''' <summary>Is iDriverID the id of the driver that is allowed to run.</summary>
        ''' <param name="iDriverID">driver id of the driver asking if it can start its transaction.</param>
        ''' <returns>True if the driver with the specified DriverID can run, false otherwise.</returns>
        ''' <remarks>When the driver is done its processing, then return from its service cycle.</remarks>
        Protected Overridable Function IsReadyForDriver(iDriverID As Integer) As Boolean
            ' A driver may begin a transaction only when no rotation is pending, the link is idle,
            ' communications are enabled and that driver is at the top.
            If m_bSwitchDrivers Then Return False
            If IsBusy Then Return False
            If m_bCommunicationsEnabled = False Then Return False
            If m_qDrivers Is Nothing Then Return False
            Dim driver As Driver
            driver = m_qDrivers.Top
            If driver Is Nothing Then Return False
            If driver.DriverID <> iDriverID Then Return False
            Return True
        End Function

        ''' <summary>This event indicates that the line needs to create a log entry.</summary>
        ''' <param name="bSave">Whether or not this event should be saved to the system log files.
        ''' While this parameter provides this level of control most classes will typically pass True for this parameter.</param>
        ''' <param name="bIsError">True if the event represents an error, false otherwise.</param>
        ''' <param name="sMessage">The message that will be logged.</param>
        Protected Overridable Sub Log(ByVal bSave As Boolean, ByVal bIsError As Boolean, ByVal sMessage As String)
            RaiseEvent LoggingConnEvent(Me, New EventArgsIoConnLog(Me, bSave, bIsError, sMessage))
        End Sub


        ''' <summary>This routine is called when the driver is about to be serviced.</summary>
        Private Sub Driver_Starting(sender As Object, e As EventArgs)
            ' A driver starting ends any failure pause at once.
            m_bSleep = False
        End Sub


        '' <summary>When the driver requests the line to send a message.</summary>
        '' <param name="sender">Object Raising the event.</param>
        '' <param name="e">Event arguments.</param>
        Private Sub Driver_SendingMessage(sender As Object, e As EventArgsDriverMsgHandled)
            If e IsNot Nothing Then
                ' Requests raised by a driver are answered by this connection's HandleMessage. In
                ' the base class that returns False.
                e.WasHandled = HandleMessage(e.Message)
            End If
        End Sub


        Private Sub Driver_LoggingEvent(sender As Object, e As EventArgsDriverLog)
            RaiseEvent LoggingDriverEvent(Me, e)
        End Sub


        Private Sub Driver_UpdatedStatus(sender As Object, e As EventArgsDriver)
            RaiseEvent UpdatedDriverStatus(Me, e)
        End Sub


        Private Sub Driver_QueryConnectionConfig(ByVal sender As Object, ByVal e As EventArgsConfigConn)
            If e IsNot Nothing AndAlso m_cfgConn IsNot Nothing Then
                ' Drivers receive the result of Clone, not the connection's own configuration
                ' object.
                e.Config = CType(m_cfgConn.Clone, ConfigConn)
            End If
        End Sub


        ''' <summary>Let the line know when a driver is added.</summary>
        ''' <param name="sender">Object sending the event.</param>
        ''' <param name="e">Object containing the information on the driver being added.</param>
        Private Sub m_qDrivers_AddedItem(sender As Object, e As EventArgsDriver) Handles m_qDrivers.AddedItem
            If e IsNot Nothing AndAlso e.Driver IsNot Nothing Then
                ' This set of handlers must mirror the set removed in RemovedItem, or drivers
                ' removed from the queue keep raising events into this connection.
                AddHandler e.Driver.Starting, AddressOf Driver_Starting
                AddHandler e.Driver.SendingMessage, AddressOf Driver_SendingMessage
                AddHandler e.Driver.LoggingEvent, AddressOf Driver_LoggingEvent
                AddHandler e.Driver.UpdatedStatus, AddressOf Driver_UpdatedStatus
                AddHandler e.Driver.QueryConnectionConfig, AddressOf Driver_QueryConnectionConfig
            End If
        End Sub


        ''' <summary>Let the line know when a driver is deleted.</summary>
        ''' <param name="sender">Object sending the event.</param>
        ''' <param name="e">Object containing the information on the driver being removed.</param>
        Private Sub m_qDrivers_RemovedItem(sender As Object, e As EventArgsDriver) Handles m_qDrivers.RemovedItem
            If e IsNot Nothing AndAlso e.Driver IsNot Nothing Then
                RemoveHandler e.Driver.Starting, AddressOf Driver_Starting
                RemoveHandler e.Driver.SendingMessage, AddressOf Driver_SendingMessage
                RemoveHandler e.Driver.LoggingEvent, AddressOf Driver_LoggingEvent
                RemoveHandler e.Driver.UpdatedStatus, AddressOf Driver_UpdatedStatus
                RemoveHandler e.Driver.QueryConnectionConfig, AddressOf Driver_QueryConnectionConfig
            End If
        End Sub


        ''' <summary>Let the line know when the driver list is cleared.</summary>
        ''' <param name="sender">Object sending the event.</param>
        ''' <param name="e">Always Nothing.</param>
        Private Sub m_qDrivers_ClearingItems(sender As Object, e As EventArgs) Handles m_qDrivers.ClearingItems
            If sender IsNot Nothing AndAlso TypeOf sender Is DriverQueue Then
                Dim driver As Driver
                ' Each driver is detached as if it were removed, while the queue still holds them.
                For Each driver In CType(sender, DriverQueue)
                    m_qDrivers_RemovedItem(sender, New EventArgsDriver(driver))
                Next
            End If
        End Sub


        ''' <summary>On open event to be implemented by the derived class.</summary>
        Protected MustOverride Function OnOpen() As Boolean


        ''' <summary>On Close event to be implemented by the derived class.</summary>
        Protected MustOverride Sub OnClose()

        ''' <summary>
        ''' Time slice in milliseconds that the top driver keeps before rotation, 5000 ms = 5 s.
        ''' </summary>
        Protected Const DriverTimeSlice As Integer = 5000
    End Class

End Namespace
