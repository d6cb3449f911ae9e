' Valid location IDs run from 1 to 999, formatted to three digits, so 7 appears as "007".
Namespace Locations
    Public Class Constants
        Public Const MinLocationID As Integer = 1
        Public Const MaxLocationID As Integer = 999
        Public Const StrFormatLocationID As String = "000"

        Private Sub New()
            MyBase.New()
        End Sub
    End Class
End Namespace
