' Defines the shared grades A to D of ClassLevelEuGmp as ClassLevel instances, each named by its
' type string.
Imports DortaTra.DataStructures.DataSets
Imports Bribelio.DortaTra.Service.ParticleStandards

Namespace ParticleStandards.EU
    Public Class ClassLevelEuGmp
        Inherits ClassLevel

        Public Shared ReadOnly GradeA As New ClassLevelEuGmp("A")
        Public Shared ReadOnly GradeB As New ClassLevelEuGmp("B")
        Public Shared ReadOnly GradeC As New ClassLevelEuGmp("C")
        Public Shared ReadOnly GradeD As New ClassLevelEuGmp("D")

        Sub New(ByVal sType As String)
            MyBase.New(sType)
        End Sub

        Protected Overrides Function OnGetName() As String
            Return m_sType
        End Function

        Protected Overrides Function OnCompareTo([cls] As ClassLevel) As Integer
            ' Against another ClassLevelEuGmp, this grade's type string is compared with the
            ' other's Type, so GradeA against GradeC gives a negative result. Nothing or any other
            ' ClassLevel subclass always yields 1, ranking this grade above it.
            If [cls] Is Nothing Then Return 1
            If Not TypeOf [cls] Is ClassLevelEuGmp Then Return 1
            Return m_sType.CompareTo([cls].Type)
        End Function

    End Class

End Namespace
