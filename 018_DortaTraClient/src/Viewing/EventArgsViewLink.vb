' Holds event data for view links. The base class carries a ViewLink that is fixed at
' construction, and the derived class adds a CanShow flag. That flag starts at the constructor's
' value and handlers can change it while the link stays the same.
Namespace Viewing
Public Class EventArgsViewLink
    Inherits EventArgs

#Region "Private Variables"
    Private m_lnkView As ViewLink
#End Region

#Region "Constructors & Destructor"
    Public Sub New(ByVal lnkView As ViewLink)
        m_lnkView = lnkView
    End Sub

#End Region

#Region "Public Properties"
    Public ReadOnly Property ViewLink() As ViewLink
        Get
            Return m_lnkView
        End Get
    End Property

#End Region

End Class

Public Class EventArgsViewLinkCanShow : Inherits EventArgsViewLink

#Region "Private Variables"
    Private m_bCanShow As Boolean
#End Region

#Region "Constructors & Destructor"

    Public Sub New(ByVal lnkView As ViewLink, ByVal bCanShow As Boolean)
        MyBase.New(lnkView)
        m_bCanShow = bCanShow
    End Sub


#End Region

#Region "Public Properties"
    Public Property CanShow() As Boolean
        Get
            Return Me.m_bCanShow
        End Get
        Set(ByVal Value As Boolean)
            Me.m_bCanShow = Value
        End Set
    End Property

#End Region

End Class
End Namespace
