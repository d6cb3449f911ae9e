' Byte-sized flags combined bitwise; for example 3 means BadLaser and BadFlow.
Namespace DataSets
  <Flags()>
  Public Enum StatusBits As Byte
    None = 0
    BadLaser = 1
    BadFlow = 2
    Overflow = 4
    Service = 8
    ThresholdHigh = 16
    ThresholdLow = 32
    BadSampler = 64
  End Enum
End Namespace
