Namespace ParticleStandards
    ''' <summary>
    ''' Starts at 1. StdRules.RoomStatuses lists the members in this order.
    ''' </summary>
    Public Enum RoomStatus
        AsBuilt = 1
        AtRest
        Operational
    End Enum
End Namespace
