' Holds per-instrument contact settings, a keyed collection of those contacts, an abstract driver
' base class and the message types that drivers exchange. Contacts are stored in the collection by
' ContactID, so a contact's ID must be set before it is added. The collection raises events around
' each add, remove and clear. A driver talks to its host only through events. Incoming messages go
' through HandleMessage to overridable OnX hooks. Outgoing commands go through SendMessage, which
' raises SendingMessage and reports whether a handler set WasHandled. Connection settings are
' pulled by raising QueryConnectionConfig and reading back what a handler put in the args.
Option Strict On
Option Explicit On
Option Infer Off

Imports DortaTra.DataStructures.Instrumentation.IO


Namespace Instrumentation.Drivers

    ''' <summary>
    ''' Persistent settings such as IDs, address, location, driver and buffer options set the
    ''' inherited WasModified flag, and only when the value really changes. The runtime flags from
    ''' Sampling onwards never touch WasModified.
    ''' </summary>
    Public Class ConfigInstrumentContact
        Inherits Core.Config

        ''' <summary>
        ''' Used as the key in ConfigInstrumentContactCollection, so changing it after the contact
        ''' is added leaves the contact stored under its old key.
        ''' </summary>
        Private m_iID As Integer
        Private m_iConnID As Integer
        Private m_typeConn As ConnectionType
        Private m_bEnabled As Boolean
        Private m_iInstrumentAddress As Integer
        Private m_iLocationID As Integer
        ''' <summary>
        ''' Holds the location in effect before the most recent LocationID change. It stays at the
        ''' -1 sentinel until the first change.
        ''' </summary>
        Private m_iPreviousLocationID As Integer
        Private m_iDriverID As Integer
        Private m_bEnableBufferDownload As Boolean
        Private m_bEnableDeleteBuffer As Boolean
        Private m_bRACConnected As Boolean
        Private m_bNewRACInstrumentWithPause As Boolean
        Private m_bSupportsValidationMode As Boolean

        ''' <summary>
        ''' Runtime state, not configuration; its setters do not mark the object modified.
        ''' </summary>
        Private m_bSampling As Boolean
        Private m_bPause As Boolean
        Private m_bValidating As Boolean

        ''' <summary>
        ''' Also serves as the "unset" sentinel for the current and previous location IDs.
        ''' </summary>
        Public Const InvalidContactID As Integer = -1

        Public Sub New()
            ' Note: The user must set the contact ID to a valid ID after creating an instance of this class.
            '----------------------------------------------------------------------------
            m_iPreviousLocationID = ConfigInstrumentContact.InvalidContactID
            '----------------------------------------------------------------------------
            m_iID = ConfigInstrumentContact.InvalidContactID
            ' Connection and driver IDs use the literal -1, the same value as InvalidContactID, to
            ' mean "not assigned".
            m_iConnID = -1
            m_typeConn = Instrumentation.IO.ConnectionType.ModbusSerial
            m_bEnabled = True
            m_iInstrumentAddress = 1
            m_iLocationID = ConfigInstrumentContact.InvalidContactID
            m_iDriverID = -1
            m_bEnableBufferDownload = True
            m_bEnableDeleteBuffer = False
            m_bNewRACInstrumentWithPause = False
            m_bSampling = False
            m_bPause = False
            m_bValidating = False
            m_bRACConnected = False
            m_bSupportsValidationMode = False
        End Sub

        Public Property ContactID As Integer
            Get
                Return m_iID
            End Get
            Set(Value As Integer)
                ' Comparing first means that assigning the current value leaves WasModified
                ' untouched.
                If m_iID <> Value Then
                    m_iID = Value
                    WasModified = True
                End If
            End Set
        End Property

        Public Property ConnectionID As Integer
            Get
                Return m_iConnID
            End Get
            Set(ByVal Value As Integer)
                If m_iConnID <> Value Then
                    m_iConnID = Value
                    WasModified = True
                End If
            End Set
        End Property

        Public Property ConnectionType As ConnectionType
            Get
                Return m_typeConn
            End Get
            Set(Value As ConnectionType)
                If m_typeConn <> Value Then
                    m_typeConn = Value
                    WasModified = True
                End If
            End Set
        End Property

        Public Property Enabled As Boolean
            Get
                Return m_bEnabled
            End Get
            Set(Value As Boolean)
                If m_bEnabled <> Value Then
                    m_bEnabled = Value
                    WasModified = True
                End If
            End Set
        End Property

        Public Property InstrumentAddress As Integer
            Get
                Return m_iInstrumentAddress
            End Get
            Set(Value As Integer)
                If m_iInstrumentAddress <> Value Then
                    m_iInstrumentAddress = Value
                    WasModified = True
                End If
            End Set
        End Property

        Public Property LocationID As Integer
            Get
                Return m_iLocationID
            End Get
            Set(Value As Integer)
                If m_iLocationID <> Value Then
                    ' The old value is captured before it is overwritten. Example: moving from
                    ' location 5 to 7 leaves previous = 5, and setting 7 again keeps previous at
                    ' 5. The first move from -1 to 5 stores -1 as previous.
                    m_iPreviousLocationID = m_iLocationID
                    m_iLocationID = Value
                    WasModified = True
                End If
            End Set
        End Property

        Public ReadOnly Property PreviousLocationID As Integer
            Get
                ' If the contact has not been assigned a previous location ID, then return the
                ' current location ID, as opposed to returning a previous location
                ' ID that is not set to a valid value:
                If m_iPreviousLocationID < 0 Then
                    Return Me.LocationID
                Else
                    Return m_iPreviousLocationID
                End If
            End Get
        End Property

        Public Property DriverID As Integer
            Get
                Return m_iDriverID
            End Get
            Set(Value As Integer)
                If m_iDriverID <> Value Then
                    m_iDriverID = Value
                    WasModified = True
                End If
            End Set
        End Property

        Public Property DataBufferDownloadEnabled As Boolean
            Get
                Return m_bEnableBufferDownload
            End Get
            Set(Value As Boolean)
                If m_bEnableBufferDownload <> Value Then
                    m_bEnableBufferDownload = Value
                    WasModified = True
                End If
            End Set
        End Property

        Public Property DeleteDataBufferEnabled As Boolean
            Get
                Return m_bEnableDeleteBuffer
            End Get
            Set(Value As Boolean)
                If m_bEnableDeleteBuffer <> Value Then
                    m_bEnableDeleteBuffer = Value
                    WasModified = True
                End If
            End Set
        End Property

        Public Property Sampling As Boolean
            Get
                Return m_bSampling
            End Get
            Set(Value As Boolean)
                ' Unlike the configuration properties above, this and the other runtime-flag
                ' setters never set WasModified.
                If m_bSampling <> Value Then
                    m_bSampling = Value
                End If
            End Set
        End Property

        Public Property Validating As Boolean
            Get
                Return m_bValidating
            End Get
            Set(Value As Boolean)
                If m_bValidating <> Value Then
                    m_bValidating = Value
                End If
            End Set
        End Property

        Public Property Pause As Boolean
            Get
                Return m_bPause
            End Get
            Set(Value As Boolean)
                If m_bPause <> Value Then
                    m_bPause = Value
                End If
            End Set
        End Property

        Public Property NewRACInstrumentWithPause As Boolean
            Get
                Return m_bNewRACInstrumentWithPause
            End Get
            Set(Value As Boolean)
                If m_bNewRACInstrumentWithPause <> Value Then
                    m_bNewRACInstrumentWithPause = Value
                End If
            End Set
        End Property

        Public Property RACConnected As Boolean
            Get
                Return m_bRACConnected
            End Get
            Set(Value As Boolean)
                If m_bRACConnected <> Value Then
                    m_bRACConnected = Value
                End If
            End Set
        End Property

        Public Property SupportsValidationMode As Boolean
            Get
                Return m_bSupportsValidationMode
            End Get
            Set(Value As Boolean)
                If m_bSupportsValidationMode <> Value Then
                    m_bSupportsValidationMode = Value
                End If
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Wraps a Hashtable keyed by ContactID, so at most one contact exists per ID. Enumeration
    ''' yields the contacts in the Hashtable's own order, which does not follow insertion order.
    ''' </summary>
    Public Class ConfigInstrumentContactCollection
        Implements ICollection, IEnumerable

        ''' <summary>
        ''' Created only in the constructor. The Nothing checks in the members below make every
        ''' operation fall back to an empty result instead of throwing.
        ''' </summary>
        Private m_colConfigs As Hashtable

        ''' <summary>
        ''' AddingItem fires before insertion and AddedItem after it. RemovedItem fires after a
        ''' single removal. ClearingItems fires once before a bulk clear and is not followed by
        ''' per-item RemovedItem events.
        ''' </summary>
        Public Event AddingItem As EventHandler(Of EventArgsConfigInstrumentContact)
        Public Event AddedItem As EventHandler(Of EventArgsConfigInstrumentContact)
        Public Event RemovedItem As EventHandler(Of EventArgsConfigInstrumentContact)
        Public Event ClearingItems As EventHandler(Of EventArgs)

        Public Sub New()
            m_colConfigs = New Hashtable(32)
        End Sub

        Public Function Add(cfgContact As ConfigInstrumentContact) As Boolean
            If m_colConfigs Is Nothing Then Return False
            If cfgContact Is Nothing Then Return False
            ' Returns False, rather than throwing, for Nothing or for an ID already present.
            If Me.Contains(cfgContact.ContactID) Then Return False
            '----------------------------------
            Dim args As New EventArgsConfigInstrumentContact(cfgContact)
            RaiseEvent AddingItem(Me, args)
            ' Checked again because an AddingItem handler may itself have added a contact with
            ' this ID. Without this check, Hashtable.Add would throw on the duplicate key.
            If Me.Contains(cfgContact.ContactID) Then Return False
            '-----------------------------------
            m_colConfigs.Add(cfgContact.ContactID, cfgContact)
            ' The same args instance is passed to AddingItem and AddedItem.
            RaiseEvent AddedItem(Me, args)
            '-----------------------------------
            Return True
        End Function

        Public Function Remove(iContactID As Integer) As Boolean
            ' The default indexer returns Nothing for a missing key, so an unknown ID simply
            ' yields False.
            Dim target As ConfigInstrumentContact = Me(iContactID)
            If target Is Nothing Then Return False
            '-------------------------------
            m_colConfigs.Remove(iContactID)
            '--------------------------------------------
            RaiseEvent RemovedItem(Me, New EventArgsConfigInstrumentContact(target))
            Return True
        End Function

        ''' <summary>
        ''' Removes every contact whose connection type and connection ID both match, and returns
        ''' True if at least one was removed.
        ''' </summary>
        Public Function RemoveByConnection(iConnType As ConnectionType, iConnID As Integer) As Boolean
            Dim bFound As Boolean = False
            If m_colConfigs Is Nothing Then Return False
            '-----------------------------------------
            Dim bContinue As Boolean
            ' Removing from the Hashtable during a For Each invalidates the enumerator. The loop
            ' therefore removes one match, leaves the scan, and starts a new pass, stopping after
            ' a pass that finds nothing. Three matching contacts take four passes.
            Do
                bContinue = False
                For Each ext As ConfigInstrumentContact In Me
                    If Not ext Is Nothing Then
                        If iConnType = ext.ConnectionType Then
                            If iConnID = ext.ConnectionID Then
                                ' Goes through Remove so that RemovedItem is raised for each
                                ' contact taken out.
                                Me.Remove(ext.ContactID)
                                bFound = True
                                bContinue = True
                                Exit For
                            End If
                        End If
                    End If
                Next
            Loop While bContinue
            Return bFound
        End Function

        Public Sub Clear()
            If Not m_colConfigs Is Nothing Then
                ' An empty collection raises no ClearingItems event.
                If m_colConfigs.Count > 0 Then
                    ' Raised before the clear, so handlers can still enumerate the contacts that
                    ' are about to go.
                    RaiseEvent ClearingItems(Me, EventArgs.Empty)
                    m_colConfigs.Clear()
                End If
            End If
        End Sub

        ''' <summary>
        ''' A missing ID yields Nothing because Hashtable returns Nothing for an absent key, and
        ''' CType of Nothing is Nothing.
        ''' </summary>
        Default Public ReadOnly Property Item(iContactID As Integer) As ConfigInstrumentContact
            Get
                If m_colConfigs Is Nothing Then Return Nothing
                Return CType(m_colConfigs.Item(iContactID), ConfigInstrumentContact)
            End Get
        End Property

        ''' <summary>
        ''' Gives the same result as the default Item indexer.
        ''' </summary>
        Public Function GetItemByContactId(iContactID As Integer) As ConfigInstrumentContact
            If m_colConfigs Is Nothing Then Return Nothing
            Return CType(m_colConfigs.Item(iContactID), ConfigInstrumentContact)
        End Function

        Public ReadOnly Property Count As Integer Implements ICollection.Count
            Get
                If m_colConfigs Is Nothing Then Return 0
                Return m_colConfigs.Count
            End Get
        End Property

        Public Function Contains(iContactID As Integer) As Boolean
            If m_colConfigs Is Nothing Then Return False
            Return m_colConfigs.Contains(iContactID)
        End Function

        Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            If m_colConfigs Is Nothing Then Return Nothing
            ' Enumerates only the stored contacts (the Hashtable values), which is what the For
            ' Each over ConfigInstrumentContact in RemoveByConnection relies on.
            Return m_colConfigs.Values.GetEnumerator()
        End Function

        Public Sub CopyTo(ByVal array As System.Array, ByVal iArrayIndex As Integer) Implements System.Collections.ICollection.CopyTo
            If m_colConfigs Is Nothing Then Exit Sub
            '------------------------------------------
            m_colConfigs.CopyTo(array, iArrayIndex)
        End Sub

        Public ReadOnly Property IsSynchronized() As Boolean Implements System.Collections.ICollection.IsSynchronized
            Get
                If m_colConfigs Is Nothing Then Return False
                '------------------------------------------
                Return m_colConfigs.IsSynchronized
            End Get
        End Property

        Public ReadOnly Property SyncRoot() As Object Implements System.Collections.ICollection.SyncRoot
            Get
                If m_colConfigs Is Nothing Then Return Nothing
                '-------------------------------------------------
                Return m_colConfigs.SyncRoot
            End Get
        End Property

    End Class


    ''' <summary>
    ''' Subclasses must supply Stop and Service and can override Start, HandleMessage and the OnX
    ''' hooks. The driver state is private and changes only through UpdateDriverState.
    ''' </summary>
    Public MustInherit Class Driver

        Public Event QueryConnectionConfig As EventHandler(Of EventArgsConfigConn)
        Public Event Starting As EventHandler(Of EventArgs)
        Public Event SendingMessage As EventHandler(Of EventArgsDriverMsgHandled)
        Public Event LoggingEvent As EventHandler(Of EventArgsDriverLog)
        Public Event UpdatedStatus As EventHandler(Of EventArgsDriver)

        ''' <summary>
        ''' Protected so subclasses can read it directly. It can be Nothing, and DriverID and
        ''' DriverType allow for that.
        ''' </summary>
        Protected m_cfgDriver As ConfigDriver
        Private m_iDriverState As DriverState

        Public Sub New()
            ' Leaves the configuration Nothing, so DriverID reports -1 and DriverType reports None
            ' until DriverConfig is assigned.
            Me.New(Nothing)
        End Sub

        Public Sub New(ByVal cfgDriver As ConfigDriver)
            m_cfgDriver = cfgDriver
            ' Every driver begins in the Stopped state.
            m_iDriverState = Drivers.DriverState.Stopped
        End Sub

        Public Property DriverConfig As ConfigDriver
            Get
                Return m_cfgDriver
            End Get
            Set(value As ConfigDriver)
                ' Replacing the configuration does not change the driver state or raise any event.
                m_cfgDriver = value
            End Set
        End Property

        Public ReadOnly Property DriverID As Integer
            Get
                If m_cfgDriver Is Nothing Then
                    ' Mirrors the -1 "not assigned" convention that ConfigInstrumentContact uses
                    ' for driver IDs.
                    Return -1
                End If
                Return m_cfgDriver.DriverID
            End Get
        End Property

        Public ReadOnly Property DriverType As DriverType
            Get
                If m_cfgDriver Is Nothing Then
                    ' With no driver configuration, a None driver type is returned instead of
                    ' Nothing.
                    Return New DriverType(Drivers.DriverTypeID.None)
                End If
                Return m_cfgDriver.DriverType
            End Get
        End Property

        Public ReadOnly Property DriverState As DriverState
            Get
                Return m_iDriverState
            End Get
        End Property

        ''' <summary>
        ''' Dispatches on the runtime type to the matching OnX hook. Returns True when a hook was
        ''' called, and False for Nothing or any other message type, including command messages such
        ''' as DriverMsgSetConnTimeout. The four shown message classes each derive directly from
        ''' DriverMsg, so the order of the tests does not change which hook runs.
        ''' </summary>
        Public Overridable Function HandleMessage(msg As DriverMsg) As Boolean
            If msg Is Nothing Then Return False
            '------------------------------------
            If TypeOf (msg) Is DriverMsgResponse Then
                OnResponse(CType(msg, DriverMsgResponse))
            ElseIf TypeOf (msg) Is DriverMsgTimeout Then
                OnTimeout(CType(msg, DriverMsgTimeout))
            ElseIf TypeOf (msg) Is DriverMsgConnFailure Then
                OnConnectionFailure(CType(msg, DriverMsgConnFailure))
            ElseIf TypeOf (msg) Is DriverMsgConnOpened Then
                OnConnectionOpened(CType(msg, DriverMsgConnOpened))
            Else
                Return False
            End If
            Return True
        End Function

        Public Overridable Function Start() As Boolean
            ' The state is set before the Starting event is raised, so handlers already see
            ' Starting in DriverState. The base class never moves the state beyond Starting.
            Me.UpdateDriverState(Drivers.DriverState.Starting)
            RaiseEvent Starting(Me, EventArgs.Empty)
            '-----------------------------------------------------
            Return True
        End Function

        Public MustOverride Sub [Stop]()

        Public MustOverride Function Service() As Boolean

        Protected Overridable Function SendMessage(ByVal msg As DriverMsg) As Boolean
            If msg Is Nothing Then Return False
            '-------------------------------------------------
            Dim args As New EventArgsDriverMsgHandled(msg) With {.WasHandled = False}
            RaiseEvent SendingMessage(Me, args)
            Return args.WasHandled
        End Function

        Protected Overridable Sub Log(ByVal bSave As Boolean, ByVal bIsError As Boolean, ByVal sMessage As String)
            ' The bSave and bIsError flags are passed unchanged to the event args, along with this
            ' driver as the source.
            RaiseEvent LoggingEvent(Me, New EventArgsDriverLog(Me, bSave, bIsError, sMessage))
        End Sub

        Protected Overridable Sub UpdateDriverState(ByVal iDriverState As DriverState)
            ' Raises no event by itself. Call UpdateDriverStatus to notify UpdatedStatus listeners
            ' of the change.
            m_iDriverState = iDriverState
        End Sub

        Protected Overridable Sub UpdateDriverStatus()
            RaiseEvent UpdatedStatus(Me, New EventArgsDriver(Me))
        End Sub

        Protected Overridable Function RaiseQueryConnectionConfig() As ConfigConn
            ' The args start with a Nothing config. If no handler fills in Config, the method
            ' returns Nothing, so callers must handle that.
            Dim args As New EventArgsConfigConn(Nothing)
            If args Is Nothing Then Return Nothing
            '------------------------------
            RaiseEvent QueryConnectionConfig(Me, args)
            Return args.Config
        End Function

        ''' <summary>
        ''' The base implementations of the four hooks do nothing, so HandleMessage in a subclass
        ''' that does not override them only reports whether the type was recognised.
        ''' </summary>
        Protected Overridable Sub OnResponse(ByVal msgResponse As DriverMsgResponse)
            'Nothing for now...
        End Sub

        Protected Overridable Sub OnTimeout(ByVal msgTimeout As DriverMsgTimeout)
            'Nothing for now...
        End Sub

        Protected Overridable Sub OnConnectionFailure(ByVal msgConnFailure As DriverMsgConnFailure)
            'Nothing for now...
        End Sub

        Protected Overridable Sub OnConnectionOpened(ByVal msgConnOpened As DriverMsgConnOpened)
            'Nothing for now...
        End Sub

    End Class


    ''' <summary>
    ''' Every message carries a driver ID, -1 by default, and a Tag that passes through the message
    ''' unchanged.
    ''' </summary>
    Public MustInherit Class DriverMsg

        Protected m_iDriverID As Integer
        Protected m_objTag As Object

        Public Sub New()
            Me.New(-1, Nothing)
        End Sub

        Public Sub New(ByVal iDriverID As Integer, ByVal objTag As Object)
            m_iDriverID = iDriverID
            m_objTag = objTag
        End Sub

        Public Property DriverID As Integer
            Get
                Return m_iDriverID
            End Get
            Set(Value As Integer)
                m_iDriverID = Value
            End Set
        End Property

        Public Property Tag As Object
            Get
                Return m_objTag
            End Get
            Set(Value As Object)
                m_objTag = Value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Base for outgoing commands. HandleMessage does not dispatch commands, but responses and
    ''' timeouts can hold a reference to the command that caused them.
    ''' </summary>
    Public MustInherit Class DriverMsgCommand
        Inherits DriverMsg

        Public Sub New(ByVal iDriverID As Integer, ByVal objTag As Object)
            MyBase.New(iDriverID, objTag)
        End Sub

    End Class


    Public Class DriverMsgResponse
        Inherits DriverMsg

        ''' <summary>
        ''' Stays Nothing when the two-argument constructor is used, so CommandSent can return
        ''' Nothing.
        ''' </summary>
        Protected m_msgCommand As DriverMsgCommand

        Public Sub New(ByVal iDriverID As Integer, ByVal objTag As Object)
            Me.New(iDriverID, objTag, Nothing)
        End Sub

        Public Sub New(ByVal iDriverID As Integer, ByVal objTag As Object, ByVal msgCommand As DriverMsgCommand)
            MyBase.New(iDriverID, objTag)
            '------------------------------------------------------------------------
            m_msgCommand = msgCommand
        End Sub

        Public ReadOnly Property CommandSent As DriverMsgCommand
            Get
                Return m_msgCommand
            End Get
        End Property

    End Class

    Public Class DriverMsgTimeout
        Inherits DriverMsg

        ''' <summary>
        ''' The command whose reply did not arrive, as given to the constructor.
        ''' </summary>
        Protected m_msgCommand As DriverMsgCommand

        Public Sub New(ByVal iDriverID As Integer, ByVal objTag As Object, ByVal msgCommand As DriverMsgCommand)
            MyBase.New(iDriverID, objTag)
            '------------------------------------------------------------------------
            m_msgCommand = msgCommand
        End Sub

        Public ReadOnly Property CommandSent As DriverMsgCommand
            Get
                Return m_msgCommand
            End Get
        End Property

    End Class

    Public Class DriverMsgConnOpened
        Inherits DriverMsg

        ''' <summary>
        ''' Uses the base defaults, so DriverID is -1 and Tag is Nothing.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

    End Class

    Public Class DriverMsgConnFailure
        Inherits DriverMsg

        Private m_sErrorMessage As String

        Public Sub New(ByVal sErrorMessage As String)
            MyBase.New()
            ' Nothing is turned into an empty string, so ErrorMessage never returns Nothing.
            If sErrorMessage Is Nothing Then sErrorMessage = String.Empty
            m_sErrorMessage = sErrorMessage
        End Sub

        Public ReadOnly Property ErrorMessage As String
            Get
                Return m_sErrorMessage
            End Get
        End Property

    End Class

    Public Class DriverMsgSetConnTimeout
        Inherits DriverMsgCommand

        ''' <summary>
        ''' Stored exactly as given, in milliseconds. No range check is made, so zero or negative
        ''' values pass through.
        ''' </summary>
        Protected m_iTimeout As Integer

        Public Sub New(ByVal iDriverID As Integer, ByVal objTag As Object, ByVal iTimeoutMillisecs As Integer)
            MyBase.New(iDriverID, objTag)
            '------------------------------------------------------------------------------
            m_iTimeout = iTimeoutMillisecs
        End Sub

        Public ReadOnly Property TimeoutInMilliseconds As Integer
            Get
                Return m_iTimeout
            End Get
        End Property

    End Class

    Public Class DriverMsgSetConnConfig
        Inherits DriverMsgCommand

        ''' <summary>
        ''' The connection settings to apply, stored as given. Nothing is accepted.
        ''' </summary>
        Protected m_cfgConn As ConfigConn

        Public Sub New(ByVal iDriverID As Integer, ByVal objTag As Object, ByVal cfgConn As ConfigConn)
            MyBase.New(iDriverID, objTag)
            '---------------------------------------------------------------------------------------
            m_cfgConn = cfgConn
        End Sub

        Public ReadOnly Property Config As ConfigConn
            Get
                Return m_cfgConn
            End Get
        End Property

    End Class


End Namespace
