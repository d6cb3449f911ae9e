Option Explicit On
Option Infer Off
Option Strict On

Imports System.Collections.Specialized
Imports Bribelio.DotNet.Core
Imports DortaTra.Core
Imports DortaTra.DataStructures.Instrumentation.Drivers
Imports DortaTra.DataStructures.Instrumentation.Drivers.Oscilloscopes
Imports Instrumentation.Drivers

Namespace Locations
''' <summary>
''' Base for upload drivers. The top of m_qMessages is the command being sent or awaited. Each
''' queued message carries a DriverMsgTagLocationUpload holding its send time, delay, retries,
''' timeout and handlers.
''' </summary>
Public MustInherit Class DriverLocationUpload
    Inherits DortaTra.DataStructures.Instrumentation.Drivers.Driver

    '************************* Constructors and Destructors **************************
    Public Sub New()
        Me.New(Nothing)
    End Sub
    Public Sub New(cfgDriver As ConfigDriver)
        MyBase.New(cfgDriver)

        '********** Protected Member Variables **********
        m_iInstrumentAddress = 1
        m_qMessages = New DriverMsgQueue()
        m_colLocationNames = Nothing
    End Sub
    '*********************************** Events **********************************
    Public Event DetectedInstrument As EventHandler(Of EventArgsDetectInstrument)

    Public Event Finished As EventHandler(Of EventArgs)

    Public Event Stopped As EventHandler(Of EventArgs)

    Public Event TimedOut As EventHandler(Of EventArgs)

    '*************************** Abstract Public Methods *************************
    Public MustOverride Function PercentUploaded() As Integer

    '**************************** Protected Member Variable **********************
    Protected m_iInstrumentAddress As Integer
    Protected m_qMessages As DriverMsgQueue
    Protected m_colLocationNames As StringCollection
    Private m_msgRequeued As DriverMsg

    '************************* Public Properties ***************************
    Public Property InstrumentAddress As Integer
        Get
            Return m_iInstrumentAddress
        End Get
        Set(value As Integer)
            m_iInstrumentAddress = value
        End Set
    End Property
    Public Property LocationNames As StringCollection
        Get
            Return m_colLocationNames
        End Get
        Set(value As StringCollection)
            m_colLocationNames = value
        End Set
    End Property

    '************************* Base Member Functions *************************
    Public Overrides Function Start() As Boolean

        'Check the parameters.
        If (m_qMessages Is Nothing) OrElse (m_colLocationNames Is Nothing) OrElse (m_colLocationNames.Count <= 0) Then
            Return False
        End If

        'Try to start the base class.
        If (Not MyBase.Start()) Then
            Return False
        End If

        'Clear the messages.
        Dim msgInProgress As DriverMsg = m_qMessages.Top
        m_qMessages.Clear()
        ' A command already sent is put back so its late response or timeout still pops it instead
        ' of a new message. Handlers are cleared so the old caller isn't notified. Retries is set
        ' to 0 so a timeout ends it without a resend.
        If (msgInProgress IsNot Nothing) AndAlso (msgInProgress.Tag IsNot Nothing) AndAlso (TypeOf msgInProgress.Tag Is DriverMsgTagLocationUpload) Then

            'Save the message that was in progress and remove any handlers.
            Dim msgTagInProgress As DriverMsgTagLocationUpload = DirectCast(msgInProgress.Tag, DriverMsgTagLocationUpload)
            If (msgTagInProgress.CommandWasSent) Then
                msgTagInProgress.ResponseHandler = Nothing
                msgTagInProgress.TimeoutHandler = Nothing
                msgTagInProgress.Retries = 0
                m_qMessages.Push(msgInProgress)
                m_msgRequeued = msgInProgress
            End If

        End If

        Return True
    End Function
    Public Overrides Sub [Stop]()

        'Have we been started?
        If (Me.DriverState = DriverState.Stopped) OrElse (Me.DriverState = DriverState.Stopping) Then
            Exit Sub
        End If

        'Going through the stopping procedure.
        UpdateDriverState(DriverState.Stopping)

        'Clear the messages.
        Dim msgInProgress As DriverMsg = m_qMessages.Top
        m_qMessages.Clear()
        ' Same handling as in Start. Because a sent command is put back, Stopped waits until that
        ' command is answered or times out.
        If (msgInProgress IsNot Nothing) AndAlso (msgInProgress.Tag IsNot Nothing) AndAlso (TypeOf msgInProgress.Tag Is DriverMsgTagLocationUpload) Then

            'Save the message that was in progress and remove any handlers.
            Dim msgTagInProgress As DriverMsgTagLocationUpload = DirectCast(msgInProgress.Tag, DriverMsgTagLocationUpload)
            If (msgTagInProgress.CommandWasSent) Then
                msgTagInProgress.ResponseHandler = Nothing
                msgTagInProgress.TimeoutHandler = Nothing
                msgTagInProgress.Retries = 0
                m_qMessages.Push(msgInProgress)
            End If

        End If

    End Sub
    Public Overrides Function Service() As Boolean

        'Check the parameters.
        If (m_qMessages Is Nothing) Then
            Return False
        End If

        'Are there any messages?
        If (m_qMessages.Count <= 0) Then
            ' Stopped is raised only here, from a Service call on an empty queue while in the
            ' Stopping state.
            If (Me.DriverState = DriverState.Stopping) Then
                UpdateDriverState(DriverState.Stopped)
                RaiseEvent Stopped(Me, EventArgs.Empty)
            End If
            Return False
        End If

        'Get the top message.
        Dim msgTop As DriverMsg = m_qMessages.Top
        Dim msgTagTop As DriverMsgTagLocationUpload = Nothing
        If (msgTop IsNot Nothing) AndAlso (msgTop.Tag IsNot Nothing) AndAlso (TypeOf msgTop.Tag Is DriverMsgTagLocationUpload) Then
            msgTagTop = DirectCast(msgTop.Tag, DriverMsgTagLocationUpload)
        End If
        ' A message without a location upload tag is dropped, and nothing is sent on this call.
        If (msgTop Is Nothing) OrElse (msgTagTop Is Nothing) Then
            'Throw away the bad message.
            m_qMessages.Pop()
            Return False
        End If

        'Was the command already sent?
        If (msgTagTop.CommandWasSent) Then
            ' Only one command is outstanding at a time. The queue waits for OnResponse or
            ' OnTimeout to pop or resend it.
            Return False
        End If

        'Has a delay expired?
        If (msgTagTop.SendTime.CompareTo(Ticks.Now) > 0) Then
            Return False
        End If

        'Let the interface know how long to wait for a response.
        SendMessage(New DriverMsgSetConnTimeout(Me.DriverID, Nothing, msgTagTop.TimeoutInMilliseconds))

        'Send the command.
        msgTagTop.CommandWasSent = SendMessage(msgTop)
        If (Not msgTagTop.CommandWasSent) Then

            ' A command that fails to send goes through OnTimeout so its retry count applies. Any
            ' other message type is simply dropped.
            If (TypeOf msgTop Is DriverMsgCommand) Then
                OnTimeout(New DriverMsgTimeout(Me.DriverID, Nothing, DirectCast(msgTop, DriverMsgCommand)))
            Else
                m_qMessages.Pop()
            End If

        End If

        Return msgTagTop.CommandWasSent
    End Function

    Protected Overrides Sub OnResponse(msgResponse As DriverMsgResponse)

        '********** Not sure how we got here so quit. **********
        If (msgResponse Is Nothing) OrElse (m_qMessages Is Nothing) Then
            Exit Sub
        End If

        'Remove the message that was answered.
        m_qMessages.Pop()

        '********** Notify the caller that the command completed. **********
        Dim msgTagLast As DriverMsgTagLocationUpload
        Dim msgLast As DriverMsg = msgResponse.CommandSent
        If (msgLast IsNot Nothing) AndAlso (msgLast.Tag IsNot Nothing) AndAlso (TypeOf msgLast.Tag Is DriverMsgTagLocationUpload) Then
            msgTagLast = DirectCast(msgLast.Tag, DriverMsgTagLocationUpload)
            If (msgTagLast.ResponseHandler IsNot Nothing) Then
                msgTagLast.ResponseHandler.Invoke(Me, New EventArgsDriverMsgResponse(msgResponse))
            End If
        End If

        '********** Should we set the delay for the next message? **********
        msgLast = m_qMessages.Top
        If (msgLast IsNot Nothing) AndAlso (msgLast.Tag IsNot Nothing) AndAlso (TypeOf msgLast.Tag Is DriverMsgTagLocationUpload) Then
            msgTagLast = DirectCast(msgLast.Tag, DriverMsgTagLocationUpload)
            If (msgTagLast.DelayInMilliseconds > 0) Then
                msgTagLast.SendTime = Ticks.Now.AddMilliseconds(msgTagLast.DelayInMilliseconds)
            End If
        End If

    End Sub

    Protected Overrides Sub OnTimeout(msgTimeout As DriverMsgTimeout)

        '********** Not sure how we got here so quit. **********
        If (msgTimeout Is Nothing) OrElse (m_qMessages Is Nothing) Then
            Exit Sub
        End If

        '********** Get the last message. **********
        Dim msgTagLast As DriverMsgTagLocationUpload = Nothing
        Dim msgLast As DriverMsg = m_qMessages.Top
        If (msgLast IsNot Nothing) AndAlso (msgLast.Tag IsNot Nothing) AndAlso (TypeOf msgLast.Tag Is DriverMsgTagLocationUpload) Then
            msgTagLast = DirectCast(msgLast.Tag, DriverMsgTagLocationUpload)
        End If
        If (msgLast Is Nothing) OrElse (msgTagLast Is Nothing) Then
            'Throw away the bad message.
            m_qMessages.Pop()
            Exit Sub
        End If

        '********** A command left over from before Start is only dropped. **********
        If (msgLast Is m_msgRequeued) Then
            m_msgRequeued = Nothing
            m_qMessages.Pop()
            Exit Sub
        End If

        '********** Try again? **********
        If (msgTagLast.Retries > 0) Then
            msgTagLast.Retries -= 1
            msgTagLast.CommandWasSent = False
            Exit Sub
        End If

        '********** Clear the message queue and stop **********
        m_qMessages.Clear()
        UpdateDriverState(DriverState.Stopping)
        RaiseEvent TimedOut(Me, EventArgs.Empty)

        '********** Notify the caller that the command timed out. **********
        If (msgTagLast.TimeoutHandler IsNot Nothing) Then
            msgTagLast.TimeoutHandler.Invoke(Me, New EventArgsDriverMsgTimeout(msgTimeout))
        End If
    End Sub
    Protected Overrides Sub OnConnectionFailure(msgConnFailure As DriverMsgConnFailure)

        '********** Stop **********
        m_qMessages.Clear()
        UpdateDriverState(DriverState.Stopping)
        RaiseEvent TimedOut(Me, EventArgs.Empty)
    End Sub

    '************************* Protected Event Raisers  **********************
    Protected Sub RaiseDetectedInstrumentEvent(e As EventArgsDetectInstrument)
        RaiseEvent DetectedInstrument(Me, e)
    End Sub
    Protected Overridable Sub OnFinished()
        RaiseEvent Finished(Me, EventArgs.Empty)
    End Sub

    '************************* Protected Member Functions **********************
    Protected Sub QueueMessage(msg As DriverMsg, iCommandID As Integer, iDelay As Integer, iRetries As Integer, iTimeout As Integer, delResponseHandler As ResponseHandler, delTimeoutHandler As TimeoutHandler)
        Me.QueueMessage(msg, iCommandID, iDelay, iRetries, iTimeout, delResponseHandler, delTimeoutHandler, Nothing)
    End Sub
    Protected Sub QueueMessage(msg As DriverMsg, iCommandID As Integer, iDelay As Integer, iRetries As Integer, iTimeout As Integer, delResponseHandler As ResponseHandler, delTimeoutHandler As TimeoutHandler, objData As Object)

        '********** Make sure we have a message. **********
        If (m_qMessages Is Nothing) OrElse (msg Is Nothing) Then
            Exit Sub
        End If

        '********** Otherwise, create the tag. **********
        Dim msgTag As DriverMsgTagLocationUpload
        Dim tksSendTime As Ticks = Ticks.Now

        'Is this the only message?
        If (m_qMessages.Count <= 0) Then

            'Any messages that come in while we're waiting for this one should just wait the inter-message delay.
            If (iDelay > 0) Then
                tksSendTime = tksSendTime.AddMilliseconds(iDelay)
            End If
            iDelay = 0

        End If

        '********** Create the message tag. **********
        msgTag = New DriverMsgTagLocationUpload(iCommandID, tksSendTime, iDelay, iRetries, iTimeout, delResponseHandler, delTimeoutHandler, objData)

        '********** Add the message to the queue. **********
        If (msgTag IsNot Nothing) Then
            msg.Tag = msgTag
            m_qMessages.Push(msg)
        End If
    End Sub
End Class

Public Class DriverMsgTagLocationUpload
    Inherits DriverMsgTagRt

    Public Sub New()
        ' The defaults are command ID -1, send now, no delay, no retries and a 500 ms timeout.
        Me.New(-1, Ticks.Now, 0, 0, 500, Nothing, Nothing, Nothing)
    End Sub
    Public Sub New(iCommandID As Integer, tksSendTime As Ticks, iDelay As Integer, iRetries As Integer, iTimeout As Integer, delResponseHandler As ResponseHandler, delTimeoutHandler As TimeoutHandler, objTag As Object)
        MyBase.New(iCommandID, tksSendTime, iDelay, iRetries, iTimeout, delResponseHandler, delTimeoutHandler, objTag)
    End Sub
End Class
End Namespace
