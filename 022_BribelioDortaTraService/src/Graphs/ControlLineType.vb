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
        ' Names the client uses for the same lines, by their colours
        RedHigh = AlarmHigh
        RedLow = AlarmLow
        YellowHigh = WarnHigh
        YellowLow = WarnLow
        GreenNormal = Target
    End Enum
End Namespace
