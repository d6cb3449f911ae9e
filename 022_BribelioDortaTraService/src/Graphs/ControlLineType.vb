Namespace Graphs
    ''' <summary>
    ''' Members start at 1, so a default 0 value matches none of them.
    ''' </summary>
    Public Enum ControlLineType
        AlarmHigh = 1
        AlarmLow
        WarnHigh
        WarnLow
        Target
    End Enum
End Namespace
