Namespace Statuses
    ''' <summary>Base class for status configuration classes.  Used to define states that are
    ''' associated with a status.</summary>
    Public MustInherit Class ConfigStatus
        ''' <summary>
        ''' Left as Nothing here. Subclasses must set it in their constructor, because StatusType
        ''' and StateType read from it directly.
        ''' </summary>
        Protected m_statusKey As StatusKey
        Public Const MaxStatusParamLength As Integer = 255

        Public MustOverride ReadOnly Property Name As String

#Region "Constructors  ---------- ---------------------------------------"
        Public Sub New()
            MyBase.New()
            m_statusKey = Nothing
        End Sub
#End Region

        ''' <summary>Gets default status key for this status type.</summary>
        Public Overridable Readonly Property Key() As StatusKey
            Get
                Return m_statusKey
            End Get
        End Property

        ''' <summary>Gets formatted name to user for status.</summary>
        Public Overrides Function ToString() As String
            ' Uses the subclass's Name.
            Return(Name)
        End Function

        Public Readonly Property StatusType() As StatusType
            Get
                Return(m_statusKey.StatusType)
            End Get
        End Property

        Public Readonly Property StateType() As StateType
            Get
                Return(m_statusKey.StateType)
            End Get
        End Property
    End Class
End Namespace
