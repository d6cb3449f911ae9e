' Implements the 2009 EU GMP Annex 1 rules as a further layer over the 2003 rules. It adds new
' limit tables, an area-based count of sampling locations, one sample per location, a limit-based
' minimum sample volume and a table of upper-confidence-limit factors. The constructor chain runs
' EU GMP, then 2003, then this constructor, which assigns its own tables last and finally fills a
' shared area lookup list that MinLocations walks. MinSampleVolume reads limits back through the
' inherited ConcentrationLimit, so it sees this class's tables. Properties not overridden here,
' such as the minimum total location volume, come from the 2003 rules.
Option Explicit On
Option Strict On

Imports System.Math
Imports DortaTra
Imports DortaTra.Core


' REFERENCE: EU GMP Annex 1 Manufacture of Sterile Medicinal Products
Namespace ParticleStandards.EU
    '' <summary>
    '' Summary of StdRulesEuGmpAnnex1_2009.
    '' </summary>
    Public Class StdRulesEuGmpAnnex1_2009 : Inherits StdRulesEuGmpAnnex1_2003

#Region " Constructor "

        Public Sub New()
            MyBase.New()

            Static s_tblLimitsAtRest As ConcentrationLimitTable
            Static s_tblLimitsInOperations As ConcentrationLimitTable
            Dim typeParticleSize As DataStructures.DataSets.DataType

            If (s_tblLimitsAtRest Is Nothing) Then
                s_tblLimitsAtRest = New ConcentrationLimitTable()

                If Not (s_tblLimitsAtRest Is Nothing) Then
                    ' Initialize the limits.
                    s_tblLimitsAtRest.Units = DataStructures.DataSets.UnitTypes.ParticlesPerCubicMeter

                    typeParticleSize = DataStructures.DataSets.DataType.CreateAirborneParticleCountType(0.5)
                    s_tblLimitsAtRest.Add(ClassLevelEuGmp.GradeA, typeParticleSize, 3520)   '' <UNITS> ParticlesPerCubicMeter
                    s_tblLimitsAtRest.Add(ClassLevelEuGmp.GradeB, typeParticleSize, 3520)   '' <UNITS> ParticlesPerCubicMeter
                    s_tblLimitsAtRest.Add(ClassLevelEuGmp.GradeC, typeParticleSize, 352000) '' <UNITS> ParticlesPerCubicMeter
                    s_tblLimitsAtRest.Add(ClassLevelEuGmp.GradeD, typeParticleSize, 3520000)    '' <UNITS> ParticlesPerCubicMeter

                    typeParticleSize = DataStructures.DataSets.DataType.CreateAirborneParticleCountType(5.0)
                    ' Every 5.0 size limit in the 2009 tables is at least 20. For grades other
                    ' than A, MinSampleVolume therefore divides by these values instead of falling
                    ' back to the base rule.
                    s_tblLimitsAtRest.Add(ClassLevelEuGmp.GradeA, typeParticleSize, 20) '' <UNITS> ParticlesPerCubicMeter
                    s_tblLimitsAtRest.Add(ClassLevelEuGmp.GradeB, typeParticleSize, 29) '' <UNITS> ParticlesPerCubicMeter
                    s_tblLimitsAtRest.Add(ClassLevelEuGmp.GradeC, typeParticleSize, 2900)   '' <UNITS> ParticlesPerCubicMeter
                    s_tblLimitsAtRest.Add(ClassLevelEuGmp.GradeD, typeParticleSize, 29000)  '' <UNITS> ParticlesPerCubicMeter
                End If
            End If

            m_tblLimitsAtRest = s_tblLimitsAtRest

            ' No Nothing check guards this table. Since the Static locals live per object, both
            ' tables are still built once for each instance.
            s_tblLimitsInOperations = New ConcentrationLimitTable()

            If Not (s_tblLimitsInOperations Is Nothing) Then
                ' Initialize the limits.
                s_tblLimitsInOperations.Units = DataStructures.DataSets.UnitTypes.ParticlesPerCubicMeter

                typeParticleSize = DataStructures.DataSets.DataType.CreateAirborneParticleCountType(0.5)
                s_tblLimitsInOperations.Add(ClassLevelEuGmp.GradeA, typeParticleSize, 3520) '' <UNITS> ParticlesPerCubicMeter
                s_tblLimitsInOperations.Add(ClassLevelEuGmp.GradeB, typeParticleSize, 352000)   '' <UNITS> ParticlesPerCubicMeter
                s_tblLimitsInOperations.Add(ClassLevelEuGmp.GradeC, typeParticleSize, 3520000)  '' <UNITS> ParticlesPerCubicMeter

                typeParticleSize = DataStructures.DataSets.DataType.CreateAirborneParticleCountType(5.0)
                s_tblLimitsInOperations.Add(ClassLevelEuGmp.GradeA, typeParticleSize, 20)   '' <UNITS> ParticlesPerCubicMeter
                s_tblLimitsInOperations.Add(ClassLevelEuGmp.GradeB, typeParticleSize, 2900) '' <UNITS> ParticlesPerCubicMeter
                s_tblLimitsInOperations.Add(ClassLevelEuGmp.GradeC, typeParticleSize, 29000)    '' <UNITS> ParticlesPerCubicMeter
            End If

            m_tblLimitsInOperation = s_tblLimitsInOperations

            ' Must run before MinLocations is used. It returns at once if the shared list is
            ' already filled, so later constructions add nothing.
            PopulateMinSampleLookupTable()
        End Sub

        Public Overrides ReadOnly Property StandardTypeString() As String
            Get
                Return ("EU GMP Annex 1 (2009)")
            End Get
        End Property

        Public Overrides ReadOnly Property StandardName() As String
            Get
                Return (Strings.ParticleStandardTypeEuGmpAnnex1_2009)
            End Get
        End Property

#End Region

#Region " Sampling Locations "

        ''' <summary>
        ''' The count depends only on dRoomArea. The grade and air flow are part of the overridden
        ''' signature.
        ''' </summary>
        Public Overrides ReadOnly Property [MinLocations](ByVal clsLevel As ClassLevel, _
                                                          ByVal iRoomAirFlow As RoomAirFlow, _
                                                          ByVal dRoomArea As Double) As Integer
            Get
                Dim iMinLocations As Integer = (-1)

                ' Return the number of locations for the cleanroom size
                For Each kvp As Generic.KeyValuePair(Of Integer, Integer) In _
                         s_cleanRoomMinSampleLookupTable
                    If (kvp.Key >= dRoomArea) Then
                        iMinLocations = kvp.Value
                        Exit For
                    End If
                Next kvp

                ' Past the last key of 1000, the count grows by 27 per 1000. An area of 1500 gives
                ' 27 × 1.5 = 40.5, which is rounded up to 41.
                If (iMinLocations < 0) Then

                    iMinLocations = CInt(Ceiling(27 * (dRoomArea / 1000)))
                End If

                ' Account for the minimum number of locations, which is 1
                iMinLocations = Max(iMinLocations, 1)

                Return (iMinLocations)
            End Get
        End Property

#End Region

#Region " Sample Validation "

        ''' <summary>
        ''' None of the four arguments affects the result. The count of 1 applies to every grade,
        ''' area, air flow and number of sampled locations.
        ''' </summary>
        Public Overrides ReadOnly Property [MinRoomSamples](ByVal clsLevel As ClassLevel, _
                                                            ByVal iRoomAirFlow As RoomAirFlow, _
                                                            ByVal dRoomArea As Double, _
                                                            ByVal iSampledLocations As Integer) As Integer
            Get
                '' <summary>
                '' Gets the minimum number of samples that must be obtained in order to report validity.
                '' </summary>
                '' <param name="clsLevel">The class level to validate.</param>
                '' <param name="iRoomAirFlow">The type of air flow.</param>
                '' <param name="dRoomArea">The area of the room.</param>
                '' <param name="iSampledLocations">The number of locations that were sampled.</param>
                '' <remarks>
                '' The GMP 2009 changed from multiple samples per location to a minimum of 1 samples per location
                '' </remarks>
                Return 1
            End Get

        End Property

#End Region

#Region " Sample Volumes "

        Public Overrides ReadOnly Property MinSampleVolume(ByVal clsLevel As ClassLevel, _
                                                           ByVal iRoomStatus As RoomStatus, _
                                                           ByVal typeParticleSize As DataStructures.DataSets.DataType) As Double
            Get
                ' Grade A takes one cubic meter in cubic feet for every room status and particle
                ' size, without consulting the limit tables.
                If (ClassLevelEuGmp.GradeA.Equals(clsLevel)) Then

                    ' This amount represents 1 cubic meter in units of cubic feet
                    Return DataStructures.DataSets.UnitsScale.M3_To_Ft3

                Else : Dim ci As Double = MyBase.ConcentrationLimit(clsLevel, iRoomStatus, typeParticleSize)
                    ' ci falls below 1 when ConcentrationLimit returns -1 for a missing table or
                    ' when GetLimit yields a value under 1. Those cases go to the base rule, which
                    ' also keeps the division below away from zero.
                    If (ci < 1.0#) Then

                        Return MyBase.MinSampleVolume(clsLevel, iRoomStatus, typeParticleSize)
                    Else

                        ' 20 / ci is the volume in cubic meters expected to hold 20 particles at
                        ' the limit, and × 1000 turns it into liters, with a floor of 2 liters.
                        ' For Grade B at rest and the 0.5 size, ci = 3520 gives 20 / 3520 × 1000 ≈
                        ' 5.68 liters. For Grade C at rest and the 0.5 size, ci = 352000 gives
                        ' about 0.057, so the 2-liter floor applies. The liter figure passes
                        ' through RoundToDecimalPlace with 3 places before L_To_Ft3 converts it.
                        Return Math.RoundToDecimalPlace(Max(20.0# / ci * 1000.0#, 2.0#), 3) * DataStructures.DataSets.UnitsScale.L_To_Ft3
                    End If
                End If
            End Get
        End Property

        Public Overrides ReadOnly Property MinSampleTime() As Integer
            Get
                Return 60
            End Get
        End Property

#End Region

#Region " Overall Mean Concentrations "

        ''' <summary>
        ''' A zero result means no factor is tabulated. Counts of 1 or less and of 10 or more all
        ''' fall to Case Else.
        ''' </summary>
        Public Overrides ReadOnly Property [UclFactor](ByVal iLocationCount As Integer) As Double
            Get
                Select Case iLocationCount
                    Case 2 : Return (6.3)
                    Case 3 : Return (2.9)
                    Case 4 : Return (2.4)
                    Case 5 : Return (2.1)
                    Case 6 : Return (2.0)
                    Case 7 : Return (1.9)
                    Case 8 : Return (1.9)
                    Case 9 : Return (1.9)
                    Case Else : Return (0.0)
                End Select
            End Get
        End Property

#End Region

        ''' <summary>
        ''' Shared by all instances and filled only through PopulateMinSampleLookupTable. Each pair
        ''' maps an area threshold to the location count for areas up to and including it.
        ''' </summary>
        Private Shared ReadOnly s_cleanRoomMinSampleLookupTable As New Generic.List(Of Generic.KeyValuePair(Of Integer, Integer))

        ''' <summary>
        ''' The Count check makes the fill happen once per process, so the constructor can call this
        ''' every time without duplicating rows.
        ''' </summary>
        Private Shared Sub PopulateMinSampleLookupTable()
            If (s_cleanRoomMinSampleLookupTable.Count > 0) Then Return

            s_cleanRoomMinSampleLookupTable.Add(New Generic.KeyValuePair(Of Integer, Integer)(2, 1))
            s_cleanRoomMinSampleLookupTable.Add(New Generic.KeyValuePair(Of Integer, Integer)(4, 2))
            s_cleanRoomMinSampleLookupTable.Add(New Generic.KeyValuePair(Of Integer, Integer)(6, 3))
            s_cleanRoomMinSampleLookupTable.Add(New Generic.KeyValuePair(Of Integer, Integer)(8, 4))
            s_cleanRoomMinSampleLookupTable.Add(New Generic.KeyValuePair(Of Integer, Integer)(10, 5))

            s_cleanRoomMinSampleLookupTable.Add(New Generic.KeyValuePair(Of Integer, Integer)(24, 6))
            s_cleanRoomMinSampleLookupTable.Add(New Generic.KeyValuePair(Of Integer, Integer)(28, 7))
            s_cleanRoomMinSampleLookupTable.Add(New Generic.KeyValuePair(Of Integer, Integer)(32, 8))
            s_cleanRoomMinSampleLookupTable.Add(New Generic.KeyValuePair(Of Integer, Integer)(36, 9))

            s_cleanRoomMinSampleLookupTable.Add(New Generic.KeyValuePair(Of Integer, Integer)(52, 10))
            s_cleanRoomMinSampleLookupTable.Add(New Generic.KeyValuePair(Of Integer, Integer)(56, 11))
            s_cleanRoomMinSampleLookupTable.Add(New Generic.KeyValuePair(Of Integer, Integer)(64, 12))
            s_cleanRoomMinSampleLookupTable.Add(New Generic.KeyValuePair(Of Integer, Integer)(68, 13))
            s_cleanRoomMinSampleLookupTable.Add(New Generic.KeyValuePair(Of Integer, Integer)(72, 14))
            s_cleanRoomMinSampleLookupTable.Add(New Generic.KeyValuePair(Of Integer, Integer)(76, 15))

            s_cleanRoomMinSampleLookupTable.Add(New Generic.KeyValuePair(Of Integer, Integer)(104, 16))
            s_cleanRoomMinSampleLookupTable.Add(New Generic.KeyValuePair(Of Integer, Integer)(108, 17))
            s_cleanRoomMinSampleLookupTable.Add(New Generic.KeyValuePair(Of Integer, Integer)(116, 18))

            s_cleanRoomMinSampleLookupTable.Add(New Generic.KeyValuePair(Of Integer, Integer)(148, 19))
            s_cleanRoomMinSampleLookupTable.Add(New Generic.KeyValuePair(Of Integer, Integer)(156, 20))

            s_cleanRoomMinSampleLookupTable.Add(New Generic.KeyValuePair(Of Integer, Integer)(192, 21))

            s_cleanRoomMinSampleLookupTable.Add(New Generic.KeyValuePair(Of Integer, Integer)(232, 22))

            s_cleanRoomMinSampleLookupTable.Add(New Generic.KeyValuePair(Of Integer, Integer)(276, 23))

            s_cleanRoomMinSampleLookupTable.Add(New Generic.KeyValuePair(Of Integer, Integer)(352, 24))

            s_cleanRoomMinSampleLookupTable.Add(New Generic.KeyValuePair(Of Integer, Integer)(436, 25))

            s_cleanRoomMinSampleLookupTable.Add(New Generic.KeyValuePair(Of Integer, Integer)(636, 26))

            ' 1000 is the last key, and for larger areas MinLocations switches to the 27-per-1000
            ' formula, which meets this row. An area of 1000 gives 27 either way, and 1001 gives
            ' 28.
            s_cleanRoomMinSampleLookupTable.Add(New Generic.KeyValuePair(Of Integer, Integer)(1000, 27))
        End Sub

    End Class
End Namespace
