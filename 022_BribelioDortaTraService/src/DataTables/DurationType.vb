' Lists static and rolling durations; RollingDuration is another name for Rolling.
Namespace DataTables
    Public Enum DurationType
        [Static] = 1
        Rolling
        RollingDuration = Rolling
    End Enum
End Namespace
