Imports DortaTra.Core

Namespace Statuses
    Public Class ConfigStatusSystemState
        Inherits ConfigStatusSystem

#Region "Constructors  --------------------------- ---------------------------------------"
        Public Sub New(ByVal typeState As StateType)
            MyBase.New()
            ' Copies the base system key's type and both params, then replaces only its state type
            ' with typeState.
            m_statusKey = New StatusKey(m_statusKey.StatusType, m_statusKey.StatusParam1, m_statusKey.StatusParam2, typeState)
        End Sub
#End Region

        Public Overrides Readonly Property Name() As String
            Get
                ' For example, a system named S with state X is named S, then the separator from
                ' Strings.DataSetNameSeparator, then X.
                Return (MyBase.Name() & Strings.DataSetNameSeparator & StateType.Name)
            End Get
        End Property
    End Class
End Namespace
