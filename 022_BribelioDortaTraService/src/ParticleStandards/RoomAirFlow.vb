Namespace ParticleStandards
    ''' <summary>
    ''' Starts at 1, so an unset value (0) gives an empty name from RoomAirFlowName.
    ''' </summary>
    Public Enum RoomAirFlow
        Unidirectional = 1
        Nonunidirectional
    End Enum
End Namespace
