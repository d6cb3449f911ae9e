' Connection kinds numbered from one; Default is an alias equal to ModbusSerial.
Namespace Instrumentation.IO
  Public Enum ConnectionType
    ModbusSerial = 1
    ModbusEthernet
    DconSerial
    DconEthernet
    Websocket
    [Default] = ModbusSerial
  End Enum
End Namespace
