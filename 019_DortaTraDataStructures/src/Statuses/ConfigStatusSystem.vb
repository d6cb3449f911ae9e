Namespace Statuses

    ''' <summary>Defines a state of a system in a particular status.</summary>
    Public Class ConfigStatusSystem
        Inherits ConfigStatus

#Region "Constructors  --------------------------------- ---------------------------------------"
        Public Sub New()
            MyBase.New()
            ' System status with both params empty and a composite state. ConfigStatusSystemState
            ' builds on this key.
            m_statusKey = New StatusKey(StatusTypes.System, String.Empty, String.Empty, StateTypes.CompositeState)
        End Sub
#End Region

        ''' <summary>Gets name of system status.</summary>
        Public Overrides Readonly Property Name() As String
            Get
                Return(StatusType.Name)
            End Get
        End Property
    End Class

End Namespace
