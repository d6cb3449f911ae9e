' Records the outcome for one contact of one instrument: its IDs, two error flags, a driver
' message and a set of error messages. StatusMessages returns a read-only result built from a
' clone of the error set, with the driver message placed first. ErrorMessages hands out the stored
' set itself, so callers add errors through it.
Imports Bribelio.Core.Collections
Imports DortaTra.DataStructures.Instrumentation

Namespace Instrumentation.Drivers
    Public Class InstrumentContactStatus
        Private m_iContactID As Int32
        Private m_iInstrumentID As Int32
        Private m_bDataCollectionErrorOccurred As Boolean
        Private m_bMeasurementErrorOccurred As Boolean
        Private m_sDriverMessage As String
        Private m_colErrorMessages As StringSet

#Region "Constructors  --------------------------------------- ---------------------------------------"
        Public Sub New()
            MyBase.New()
            ' -1 marks an ID that has not been assigned yet.
            m_iContactID = -1
            m_iInstrumentID = -1
            m_bDataCollectionErrorOccurred = False
            m_bMeasurementErrorOccurred = False
            m_sDriverMessage = String.Empty
            m_colErrorMessages = New StringSet()
        End Sub
#End Region

#Region "Access to Data -------------------------------------- ---------------------------------------"
        Public Property ContactID() As Int32
            Get
                Return (m_iContactID)
            End Get
            Set(ByVal Value As Int32)
                m_iContactID = Value
            End Set
        End Property

        Public Property InstrumentID() As Int32
            Get
                Return (m_iInstrumentID)
            End Get
            Set(ByVal Value As Int32)
                m_iInstrumentID = Value
            End Set
        End Property

        Public Function InError() As Boolean
            ' Or evaluates both properties. The result is True when either error flag is set.
            Return (DataCollectionErrorOccurred Or MeasurementErrorOccurred)
        End Function

        Public Property DataCollectionErrorOccurred As Boolean
            Get
                Return (m_bDataCollectionErrorOccurred)
            End Get
            Set(ByVal Value As Boolean)
                m_bDataCollectionErrorOccurred = Value
            End Set
        End Property

        Public Property MeasurementErrorOccurred As Boolean
            Get
                Return (m_bMeasurementErrorOccurred)
            End Get
            Set(ByVal Value As Boolean)
                m_bMeasurementErrorOccurred = Value
            End Set
        End Property

        Public ReadOnly Property StatusMessages As ReadOnlyStringSet
            Get
                ' The driver message goes into the cloned set rather than into m_colErrorMessages,
                ' so the stored errors are not changed by reading this property.
                Dim setMessages As StringSet = CType(m_colErrorMessages.Clone(), StringSet)
                ' An empty driver message is left out. With errors A and B and message M the
                ' result reads M, A, B; with an empty message it reads A, B.
                If (m_sDriverMessage.Length > 0) Then
                    setMessages.Insert(0, m_sDriverMessage)
                End If

                Return (New ReadOnlyStringSet(setMessages))
            End Get
        End Property

        Public Property DriverMessage() As String
            Get
                Return (m_sDriverMessage)
            End Get
            Set(ByVal Value As String)
                ' Nothing is stored as an empty string so that the Length check in StatusMessages
                ' never meets a null.
                If (Value Is Nothing) Then
                    Value = String.Empty
                End If
                m_sDriverMessage = Value
            End Set
        End Property

        Public ReadOnly Property ErrorMessages() As StringSet
            Get
                ' Returns the stored set, not a copy, so changes made through it show in later
                ' StatusMessages reads.
                Return (m_colErrorMessages)
            End Get
        End Property
#End Region
    End Class
End Namespace
