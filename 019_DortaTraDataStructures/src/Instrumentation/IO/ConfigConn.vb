Imports DortaTra.Core

Namespace Instrumentation.IO


    ''' <summary>
    ''' This class represents the configuration of a physical connection to instruments.
    ''' </summary>
    Public MustInherit Class ConfigConn
        Inherits Config


        ''' <summary>Magic number that indicates the connection ID is not valid.</summary>
        Public Const InvalidConnectionID As Integer = -1

        ''' <summary>Default maximum instruments.</summary>
        Public Const DefaultMaxInstruments As UInt16 = 32

        ''' <summary>Id of the connection. This value is inconsequential and is just to provide a unique identifier.</summary>
        Protected m_iConnID As Integer

        ''' <summary>Should the subsystem be managed by the app or not?</summary>
        Protected m_bEnabled As Boolean

        ''' <summary>Constructor</summary>
        Public Sub New()
            MyBase.New()
            ' A new configuration has no identifier (-1) until one is assigned.
            m_iConnID = InvalidConnectionID
            m_bEnabled = True
        End Sub


        ''' <summary>Connection identifier.</summary>
        Public Property ConnectionID As Integer
            Get
                Return m_iConnID
            End Get
            Set(value As Integer)
                ' WasModified is set only on a real change. Assigning the same value leaves the
                ' modified flag untouched.
                If m_iConnID <> value Then
                    m_iConnID = value
                    WasModified = True
                End If
            End Set
        End Property


        ''' <summary>Connection Type.</summary>
        Public MustOverride ReadOnly Property ConnectionType As ConnectionType


        ''' <summary>Should the subsystem be managed by the app or not?</summary>
        Public Property Enabled As Boolean
            Get
                Return m_bEnabled
            End Get
            Set(value As Boolean)
                ' Same rule as ConnectionID: only a change of value marks the configuration
                ' modified.
                If m_bEnabled <> value Then
                    m_bEnabled = value
                    WasModified = True
                End If
            End Set
        End Property


        ''' <summary>Name of the configuration.</summary>
        Public MustOverride ReadOnly Property Name As String

        ''' <summary>String describing the configuration.</summary>
        ''' <returns>String describing the configuration.</returns>
        Public Overrides Function ToString() As String
            ' Lists and combo boxes that show the object display its Name.
            Return Name
        End Function


        ''' <summary>
        ''' Derived configurations override this to set their own limit. The default is 32.
        ''' </summary>
        Public Overridable ReadOnly Property MaxInstruments As UInt16
            Get
                Return DefaultMaxInstruments
            End Get
        End Property

    End Class


End Namespace
