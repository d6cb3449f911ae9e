' Lists static and rolling durations for graphs; RollingDuration shares Rolling's value.
Namespace Graphs
    Public Enum DurationType
        [Static] = 1
        Rolling
        RollingDuration = Rolling
    End Enum
End Namespace
