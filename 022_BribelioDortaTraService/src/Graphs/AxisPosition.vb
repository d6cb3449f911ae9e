' Lists the two sides, left and right, where an axis can sit.
Namespace Graphs
    Public Enum AxisPosition
        Left = 1
        Right
    End Enum
End Namespace
