' Event argument types for the connection layer: one carries the IoConn raising an event, a
' subclass adds log details, and another pair carries a connection configuration plus a handled
' flag. The connection and log fields are fixed at construction, while the configuration and
' handled flag are settable, so a handler can write a result back into the arguments it received.
Namespace Instrumentation.IO


    Public Class EventArgsIoConn
        Inherits EventArgs

        Private m_connObj As IoConn

        Public Sub New(ByVal connObj As IoConn)
            m_connObj = connObj
        End Sub

        Public ReadOnly Property Connection As IoConn
            Get
                Return m_connObj
            End Get
        End Property

    End Class

    Public Class EventArgsIoConnLog
        Inherits EventArgsIoConn

        Private m_bSave As Boolean
        Private m_bIsError As Boolean
        Private m_sMessage As String

        Public Sub New(ByVal connObj As IoConn, ByVal bSave As Boolean, ByVal bIsError As Boolean, ByVal sMessage As String)
            MyBase.New(connObj)
            m_bSave = bSave
            m_bIsError = bIsError
            ' A null message is stored as an empty string, so Message never returns Nothing and
            ' handlers need no null check.
            If sMessage Is Nothing Then sMessage = String.Empty
            m_sMessage = sMessage
        End Sub

        ''' <summary>True if the event should be saved, false if it should not.</summary>
        Public ReadOnly Property CanSave As Boolean
            Get
                Return m_bSave
            End Get
        End Property

        ''' <summary>True if the event represents an error, false otherwise.</summary>
        Public ReadOnly Property IsError As Boolean
            Get
                Return m_bIsError
            End Get
        End Property

        Public ReadOnly Property Message As String
            Get
                Return m_sMessage
            End Get
        End Property

    End Class


    Public Class EventArgsConfigConn
        Inherits EventArgs

        Private m_cfgConn As ConfigConn

        Public Sub New(ByVal cfgConn As ConfigConn)
            m_cfgConn = cfgConn
        End Sub

        ''' <summary>
        ''' Settable so a handler can supply a configuration; IoConn's handler assigns a clone of
        ''' its own configuration here instead of the live object.
        ''' </summary>
        Public Property Config As ConfigConn
            Get
                Return m_cfgConn
            End Get
            Set(value As ConfigConn)
                m_cfgConn = value
            End Set
        End Property

    End Class

    Public Class EventArgsConfigConnHandled
        Inherits EventArgsConfigConn

        Private m_bHandled As Boolean

        Public Sub New(ByVal cfgConn As ConfigConn)
            MyBase.New(cfgConn)
            ' Starts False, and a handler sets it to report that it dealt with the request.
            m_bHandled = False
        End Sub

        Public Property Handled As Boolean
            Get
                Return m_bHandled
            End Get
            Set(value As Boolean)
                m_bHandled = value
            End Set
        End Property

    End Class

End Namespace
