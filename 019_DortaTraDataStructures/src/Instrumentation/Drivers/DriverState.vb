' Driver lifecycle states; Stopped is zero and later members count up from one.
Namespace Instrumentation.Drivers

  Public Enum DriverState

    Stopped = 0
    Starting
    Stopping
    Running
    Yielding

  End Enum

End Namespace
