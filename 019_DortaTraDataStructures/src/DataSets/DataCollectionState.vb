' Lists data collection states, with Stopped as zero, the default value.
Namespace DataSets

  Public Enum DataCollectionState
    Stopped = 0
    Sampling = 1
    Suspended = 2
    Starting = 3
  End Enum 'DataCollectionState

End Namespace
