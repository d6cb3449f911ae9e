' Lists linear and log axis scales; Logarithmic shares Log's value.
Namespace Graphs
    Public Enum AxisScale
        Linear = 1
        Log
        Logarithmic = Log
    End Enum
End Namespace
