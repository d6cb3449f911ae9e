' Constant codes for the named channels, matching the keys in DataType's name dictionary and the
' codes tested by IsSelectable and StatusApplies. None is the empty code that DataType stores for
' Nothing input. DataTypes builds ready-made DataType values from the same strings.
Namespace DataSets

    ''' <summary>
    ''' Represents Data's type.
    ''' </summary> 
    Public Class DataTypeStrings

        Public Const None As String = ""
        Public Const SampleTime As String = "STIM"
        Public Const SampleVolume As String = "SVOL"
        Public Const LiquidSampleVolume As String = "LSVOL"
        Public Const Temperature As String = "TEMP"
        Public Const RelativeHumidity As String = "RH"
        Public Const AirVelocity As String = "AIRV"
        Public Const DiffPressure As String = "DPRS"
        Public Const ESD As String = "ESD"
        Public Const Voltage As String = "VOLT"
        Public Const FlowRate As String = "FLOW"
        Public Const LaserVoltage As String = "LASV"
        Public Const Pressure As String = "PRES"
        Public Const Vacuum As String = "VAC"
        Public Const CalibrationReference As String = "CALR"
        Public Const ManifoldPosition As String = "MPOS"
        Public Const Conductivity As String = "COND"

        ''' <summary>
        ''' The private constructor means the class is only a holder for its constants.
        ''' </summary>
        Private Sub New()
            ' Nothing to do
        End Sub
    End Class

End Namespace
