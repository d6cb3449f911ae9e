Namespace ParticleStandards
    ''' <summary>
    ''' Starts at 1, so an unset value (0) gives an empty name from RoomAirFlowName.
    ''' </summary>
    Public Enum RoomAirFlow
        Unidirectional = 1
        Nonunidirectional
        ' Names the client's room air flow list uses, in the same order
        Detailed = Unidirectional
        Summary = Nonunidirectional
    End Enum
End Namespace
