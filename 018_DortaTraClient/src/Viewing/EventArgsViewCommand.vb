' Carries a view command and whether it is enabled. Command is fixed at construction, while
' Enabled is writable, so handlers can change that flag after the event is raised.
Imports Bribelio.DortaTra.Infrastructure
Namespace Viewing
Public Class EventArgsViewCommand
    Inherits EventArgs

#Region "Private Variables"
    Private m_iCommand As ViewCommandType
    Private m_bEnabled As Boolean
#End Region

#Region "Constructors & Destructor"

    Public Sub New(ByVal iCommand As ViewCommandType, ByVal bEnabled As Boolean)
        m_iCommand = iCommand
        m_bEnabled = bEnabled
    End Sub

#End Region

#Region "Public Properties"
    Public ReadOnly Property Command() As ViewCommandType
        Get
            Return m_iCommand
        End Get
    End Property

    Public Property Enabled() As Boolean
        Get
            Return m_bEnabled
        End Get
        Set(ByVal Value As Boolean)
            m_bEnabled = Value
        End Set
    End Property
#End Region

End Class
End Namespace
