' Ready-made DataType values for each named channel and for None. The shared constructor gathers
' every public field of type DataType, found through reflection, into an array exposed by
' Collection. Adding a new public DataType field therefore adds it to Collection with no other
' change.
Imports System.Collections
Imports System.Reflection
Imports DortaTra.DataStructures.DataSets

Namespace DataSets

    ''' <summary>
    ''' Represents Data's type. 
    ''' </summary>
    Public Class DataTypes

        ''' <summary>
        ''' Filled once by the shared constructor and returned as is by Collection.
        ''' </summary>
        Private Shared s_arrDataTypes() As DataType

        Public Shared ReadOnly None As New DataType("")
        Public Shared ReadOnly SampleTime As New DataType("STIM")
        Public Shared ReadOnly SampleVolume As New DataType("SVOL")
        Public Shared ReadOnly LiquidSampleVolume As New DataType("LSVOL")
        Public Shared ReadOnly Temperature As New DataType("TEMP")
        Public Shared ReadOnly RelativeHumidity As New DataType("RH")
        Public Shared ReadOnly AirVelocity As New DataType("AIRV")
        Public Shared ReadOnly DiffPressure As New DataType("DPRS")
        Public Shared ReadOnly ESD As New DataType("ESD")
        Public Shared ReadOnly Voltage As New DataType("VOLT")
        Public Shared ReadOnly FlowRate As New DataType("FLOW")
        Public Shared ReadOnly LaserVoltage As New DataType("LASV")
        Public Shared ReadOnly Pressure As New DataType("PRES")
        Public Shared ReadOnly Vacuum As New DataType("VAC")
        Public Shared ReadOnly CalibrationReference As New DataType("CALR")
        Public Shared ReadOnly ManifoldPosition As New DataType("MPOS")
        Public Shared ReadOnly Conductivity As New DataType("COND")

        Private Sub New()
            ' Nothing to do
        End Sub
        ''' <summary>
        ''' In a VB type initializer the shared field initializers run before this body, so GetValue
        ''' sees the finished values. Reflection does not promise any particular field order, so the
        ''' array order is not guaranteed to match the order of the fields.
        ''' </summary>
        Shared Sub New()
            Dim colTypes As New ArrayList()

            If colTypes IsNot Nothing Then
                Dim fiField As FieldInfo
                Dim fiFields() As FieldInfo = GetType(DataTypes).GetFields()

                For Each fiField In fiFields
                    If fiField IsNot Nothing Then
                        If (fiField.FieldType.Equals(GetType(DataType))) AndAlso (fiField.IsPublic) AndAlso (Not fiField.FieldType.IsArray) Then
                            colTypes.Add(fiField.GetValue(Nothing))
                        End If
                    End If
                Next

                ' With N matching fields the upper bound is N-1; CopyTo unboxes each boxed value
                ' back into a DataType.
                ReDim s_arrDataTypes(colTypes.Count - 1)
                colTypes.CopyTo(s_arrDataTypes)
            End If
        End Sub
        ''' <summary>
        ''' Gives the array as a non-generic ICollection; its items are DataType values, not codes.
        ''' </summary>
        Public Shared ReadOnly Property Collection As ICollection
            Get
                Return s_arrDataTypes
            End Get
        End Property
    End Class

End Namespace
