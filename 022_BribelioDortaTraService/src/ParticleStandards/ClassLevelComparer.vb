' Exposes ClassLevel ordering through IComparer and places Nothing and non-ClassLevel x values
' first.
Namespace ParticleStandards


    Public Class ClassLevelComparer
        Implements System.Collections.IComparer


        Public Overloads Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare

            If x Is Nothing Then
                If y Is Nothing Then
                    Return 0
                End If

                Return -1
            End If

            If (Not (TypeOf (x) Is ClassLevel)) Then
                Return -1
            End If

            ' CompareTo(Object) returns 1 when y is Nothing or not a ClassLevel.
            Return (CType(x, ClassLevel)).CompareTo(y)

        End Function

    End Class
End Namespace
