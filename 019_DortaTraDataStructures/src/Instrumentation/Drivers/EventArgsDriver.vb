Namespace Instrumentation.Drivers
    ''' <summary>Supplies info about a configuration item in an event.</summary>
    Public Class EventArgsDriver : Inherits EventArgs
        ''' <summary>
        ''' Holds the driver reference as passed; Nothing is stored as given.
        ''' </summary>
        Private m_drvBuf As Driver

#Region "Constructors --------------------------------------- ---------------------------------------"
        Public Sub New(ByVal drv As Driver)
            MyBase.New()
            m_drvBuf = drv
        End Sub
#End Region

#Region "Access to Data --------------------------------------- ---------------------------------------"
        ''' <summary>Gets the driver from the event</summary>
        Public ReadOnly Property Driver() As Driver
            Get
                Return (m_drvBuf)
            End Get
        End Property
#End Region
    End Class

    ''' <summary>Supplies info about a configuration item in an event.</summary>
    Public Class EventArgsDriverMsg : Inherits EventArgs
        ''' <summary>
        ''' Holds the message as passed; it can only be read afterwards.
        ''' </summary>
        Private m_msgBuf As DriverMsg

#Region "Constructors --------------------------------------- ---------------------------------------"
        Public Sub New(ByVal msg As DriverMsg)
            MyBase.New()
            m_msgBuf = msg
        End Sub
#End Region

#Region "Access to Data --------------------------------------- ---------------------------------------"
        ''' <summary>Gets the driver message from the event</summary>
        Public ReadOnly Property Message() As DriverMsg
            Get
                Return (m_msgBuf)
            End Get
        End Property
#End Region
    End Class

    ''' <summary>
    ''' Carries a driver message response to event handlers. The response is stored as given and can
    ''' only be read afterwards.
    ''' </summary>
    Public Class EventArgsDriverMsgResponse : Inherits EventArgs
        Private m_msgResponse As DriverMsgResponse

#Region "Constructors --------------------------------------- ---------------------------------------"
        Public Sub New(ByVal msgResponse As DriverMsgResponse)
            MyBase.New()
            m_msgResponse = msgResponse
        End Sub
#End Region

#Region "Access to Data --------------------------------------- ---------------------------------------"
        ''' <summary>Gets the driver message response from the event</summary>
        Public ReadOnly Property Message() As DriverMsgResponse
            Get
                Return (m_msgResponse)
            End Get
        End Property
#End Region
    End Class

    ''' <summary>Supplies info on a driver message timeout when waiting for a response.</summary>
    Public Class EventArgsDriverMsgTimeout : Inherits EventArgs
        ''' <summary>
        ''' Holds the timed-out message as passed, with no copy made.
        ''' </summary>
        Private m_msgTimeout As DriverMsgTimeout

#Region "Constructors --------------------------------------- ---------------------------------------"
        Public Sub New(ByVal msgTimeout As DriverMsgTimeout)
            MyBase.New()
            m_msgTimeout = msgTimeout
        End Sub
#End Region

#Region "Access to Data --------------------------------------- ---------------------------------------"
        ''' <summary>Gets the driver message that timed out waiting for a response.</summary>
        Public ReadOnly Property Message() As DriverMsgTimeout
            Get
                Return (m_msgTimeout)
            End Get
        End Property
#End Region
    End Class

    ''' <summary>Supplies info about a configuration item in an event.</summary>
    Public Class EventArgsDriverMsgHandled : Inherits EventArgsDriverMsg
        ''' <summary>
        ''' Starts False. All handlers share this instance, so one handler can set it to True and
        ''' the raiser can check it after the event returns.
        ''' </summary>
        Private m_bWasHandled As Boolean

#Region "Constructors --------------------------------------- ---------------------------------------"
        Public Sub New(ByVal msg As DriverMsg)
            ' Message comes from EventArgsDriverMsg; this class only adds the handled flag.
            MyBase.New(msg)
            m_bWasHandled = False
        End Sub
#End Region

#Region "Access to Data --------------------------------------- ---------------------------------------"
        ''' <summary>True if the message is handled, false otherwise.</summary>
        Public Property WasHandled() As Boolean
            Get
                Return (m_bWasHandled)
            End Get
            Set(ByVal Value As Boolean)
                m_bWasHandled = Value
            End Set
        End Property
#End Region
    End Class

    ''' <summary>Supplies info about the driver log, which will be saved if true.</summary>
    Public Class EventArgsDriverLog : Inherits EventArgsDriver
        Private m_bSave As Boolean
        Private m_bIsError As Boolean
        Private m_sMessage As String

#Region "Constructors --------------------------------------- ---------------------------------------"
        Public Sub New(ByVal drv As Driver, ByVal bSave As Boolean, ByVal bIsError As Boolean, ByVal sMessage As String)
            ' Inherits EventArgsDriver, so Driver is available on log events too.
            MyBase.new(drv)
            m_bSave = bSave
            m_bIsError = bIsError
            ' A Nothing message becomes String.Empty, so Message never returns Nothing.
            If (sMessage Is Nothing) Then
                sMessage = String.Empty
            End If
            m_sMessage = sMessage
        End Sub
#End Region

#Region "Access to Data - Log Attributes --------------------------------------- ---------------------------------------"
        ''' <summary>Is it OK to save the log?</summary>
        ''' <value>True if the log can be saved, false if not. </value>
        Public ReadOnly Property CanSave() As Boolean
            Get
                ' CanSave and IsError are independent flags; neither implies the other.
                Return (m_bSave)
            End Get
        End Property

        ''' <summary>Is this log an error log?</summary>
        ''' <value>Gets the error flag for this log.</value>
        ''' <remarks>CanSave may be true for an non-error log but false for an error log.</remarks>
        Public ReadOnly Property IsError() As Boolean
            Get
                Return (m_bIsError)
            End Get
        End Property

        ''' <summary>Gets the driver log message.</summary>
        Public ReadOnly Property Message() As String
            Get
                Return (m_sMessage)
            End Get
        End Property
#End Region
    End Class

    ''' <summary>Supplies info about a configuration item in an event.</summary>
    Public Class EventArgsConfigDriver : Inherits EventArgs
        ''' <summary>
        ''' Holds the driver configuration as passed.
        ''' </summary>
        Private m_cfgDriver As ConfigDriver

#Region "Constructors --------------------------------------- ---------------------------------------"
        Public Sub New(ByVal cfgDriver As ConfigDriver)
            MyBase.New()
            m_cfgDriver = cfgDriver
        End Sub
#End Region

#Region "Access to Data --------------------------------------- ---------------------------------------"
        ''' <summary>Gets the driver from the event</summary>
        Public ReadOnly Property Driver() As ConfigDriver
            Get
                Return (m_cfgDriver)
            End Get
        End Property
#End Region
    End Class

    ''' <summary>Supplies info about a configuration item in an event.</summary>
    Public Class EventArgsConfigDriverParam : Inherits EventArgs
        Private m_cfgParam As ConfigDriverParam

#Region "Constructors --------------------------------------- ---------------------------------------"
        Public Sub New(ByVal cfgParam As ConfigDriverParam)
            MyBase.New()
            m_cfgParam = cfgParam
        End Sub
#End Region

#Region "Access to Data --------------------------------------- ---------------------------------------"
        ''' <summary>Gets the driver params from event</summary>
        Public ReadOnly Property DriverParam() As ConfigDriverParam
            Get
                Return (m_cfgParam)
            End Get
        End Property
#End Region
    End Class

    ''' <summary>
    ''' Carries a contact configuration to event handlers; it is read-only after construction.
    ''' </summary>
    Public Class EventArgsConfigInstrumentContact : Inherits EventArgs
        Private m_cfgContact As ConfigInstrumentContact

        Public Sub New(cfgContact As ConfigInstrumentContact)
            MyBase.new()
            m_cfgContact = cfgContact
        End Sub

        Public ReadOnly Property Config As ConfigInstrumentContact
            Get
                Return m_cfgContact
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Carries an InstrumentContactStatus reference. Handlers see any later changes made to that
    ''' same status object.
    ''' </summary>
    Public Class EventArgsInstrumentContactStatus : Inherits EventArgs
        Private m_statusContact As InstrumentContactStatus

        Public Sub New(ByVal statusContact As InstrumentContactStatus)
            MyBase.new()
            m_statusContact = statusContact
        End Sub

        Public ReadOnly Property Status As InstrumentContactStatus
            Get
                Return m_statusContact
            End Get
        End Property
    End Class

    ''' <summary>Supplies info about a configuration item in an event.</summary>
    Public Class EventArgsRtLog : Inherits EventArgs
        ''' <summary>
        ''' Unlike EventArgsDriverLog, carries no driver and no save flag.
        ''' </summary>
        Private m_bIsError As Boolean
        Private m_sMessage As String

#Region "Constructors --------------------------------------- ---------------------------------------"
        Public Sub New(ByVal bIsError As Boolean, ByVal sMessage As String)
            MyBase.new()
            m_bIsError = bIsError
            ' Same rule as EventArgsDriverLog: Nothing becomes String.Empty.
            If (sMessage Is Nothing) Then
                sMessage = String.Empty
            End If
            m_sMessage = sMessage
        End Sub
#End Region

#Region "Access to Data --------------------------------------- ---------------------------------------"
        ''' <summary>Is the RT log an error log?</summary>
        Public ReadOnly Property IsError() As Boolean
            Get
                Return (m_bIsError)
            End Get
        End Property

        Public ReadOnly Property Message() As String
            Get
                Return (m_sMessage)
            End Get
        End Property
#End Region
    End Class
End Namespace
