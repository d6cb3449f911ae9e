Namespace Graphs
''' <summary>
''' The camera control mode.
''' </summary>
Public Enum GraphCameraControllerMode
    ''' <summary>
    ''' None is zero, so an unassigned mode means no camera control.
    ''' </summary>
    None = 0
    ZoomXY = 1
    PanXY = 2
End Enum
End Namespace
