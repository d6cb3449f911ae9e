' Defines one fixed set of class levels, each holding a single letter as its type. The letter
' serves as the display name and as the sort key, so these levels order alphabetically among
' themselves.
Namespace ParticleStandards.British
    Public Class ClassLevelBritish5295
        Inherits ClassLevel

        Public Sub New(ByVal sType As String)
            MyBase.New(sType)
        End Sub

#Region "Static Members"
        Public Shared ReadOnly ClassC As New ClassLevelBritish5295("C")
        Public Shared ReadOnly ClassD As New ClassLevelBritish5295("D")
        Public Shared ReadOnly ClassE As New ClassLevelBritish5295("E")
        Public Shared ReadOnly ClassF As New ClassLevelBritish5295("F")
        Public Shared ReadOnly ClassG As New ClassLevelBritish5295("G")
        Public Shared ReadOnly ClassH As New ClassLevelBritish5295("H")
        Public Shared ReadOnly ClassJ As New ClassLevelBritish5295("J")
        Public Shared ReadOnly ClassK As New ClassLevelBritish5295("K")
        Public Shared ReadOnly ClassL As New ClassLevelBritish5295("L")
        Public Shared ReadOnly ClassM As New ClassLevelBritish5295("M")
#End Region

#Region "Must Implement"

        Protected Overrides Function OnGetName() As String
            Return m_sType
        End Function

        ''' <summary>
        ''' For example, ClassD against ClassF compares "D" with "F", which gives a negative result,
        ''' so D sorts before F.
        ''' </summary>
        Protected Overrides Function OnCompareTo(ByVal cls As ClassLevel) As Integer

            ' Returning 1 places this level after a null level or a level from any other class.
            If cls Is Nothing Then
                Return 1
            End If

            If Not TypeOf cls Is ClassLevelBritish5295 Then
                Return 1
            End If

            Return m_sType.CompareTo(cls.Type)

        End Function

#End Region
    End Class
End Namespace
