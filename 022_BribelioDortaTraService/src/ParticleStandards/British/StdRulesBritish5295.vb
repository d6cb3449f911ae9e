' Supplies the British 5295 rule set to the StdRules framework: labels for the standard and its
' room states, concentration limits by class and particle size, minimum sampling locations and
' samples, and fixed volume and flow minimums. All instances share one ConcentrationLimitTable,
' which the shared constructor fills once, so ConcentrationLimitTable and ConcentrationLimit read
' the same data. Location and sample counts come from class bands, not from the table.
Imports DortaTra.DataStructures
Imports DortaTra.DataStructures.DataSets

Imports DortaTra.Core

Namespace ParticleStandards.British


    Public Class StdRulesBritish5295
        Inherits StdRules

#Region " Public Constructors "

#End Region


#Region " Public Properties "


        Public Overrides ReadOnly Property StandardTypeString() As String
            Get

                ' A fixed literal, unlike StandardName, which is read from Strings.
                Return "British Standard 5295"

            End Get
        End Property

        Public Overrides ReadOnly Property StandardName() As String
            Get

                Return Strings.ParticleStandardTypeBritish5295

            End Get
        End Property


        Public Overrides ReadOnly Property RoomStatusHeaderName() As String
            Get

                Return Strings.ParticleStandardRoomState

            End Get
        End Property

        Public Overloads Overrides ReadOnly Property RoomStatusName(ByVal iRoomStatus As RoomStatus) As String
            Get

                ' AtRest maps to the unmanned text and Operational to the manned text; any other
                ' status, such as an undefined enum value, yields String.Empty rather than an
                ' error.
                Select Case iRoomStatus

                    Case RoomStatus.AsBuilt
                        Return Strings.ParticleStandardRoomStatusAsBuilt

                    Case RoomStatus.AtRest
                        Return Strings.ParticleStandardRoomStatusUnmanned

                    Case RoomStatus.Operational
                        Return Strings.ParticleStandardRoomStatusManned

                    Case Else
                        Return String.Empty

                End Select

            End Get
        End Property

        Public Overrides ReadOnly Property ConcentrationLimitTable() As ConcentrationLimitTable
            Get

                ' The shared instance is returned rather than a copy, so an Add made through it
                ' changes the limits seen by every instance.
                Return s_tblLimits

            End Get
        End Property

        Public Overrides ReadOnly Property ConcentrationLimit(ByVal clsLevel As ClassLevel, ByVal iRoomStatus As RoomStatus, ByVal typeParticleSize As DataType) As Double
            Get

                ' Room status is ignored, so the limit depends only on class and size. -1 means
                ' there is no table, and GetLimit also returns -1 for a pair that was never added,
                ' such as ClassC with the 10 size.
                If s_tblLimits Is Nothing Then
                    Return -1
                End If

                Return s_tblLimits.GetLimit(clsLevel, typeParticleSize)

            End Get
        End Property

        Public Overrides ReadOnly Property MinLocations(ByVal clsLevel As ClassLevel, ByVal iRoomAirFlow As RoomAirFlow, ByVal dRoomArea As Double) As Integer
            Get

                Dim dDivider As Double

                ' Classes comparing at or below ClassE divide the area by 10, those up to ClassJ
                ' by 25, and the rest by 50. A Nothing class compares as -1 against ClassE and so
                ' takes the divider 10.
                If ClassLevel.Compare(clsLevel, ClassLevelBritish5295.ClassE) <= 0 Then
                    dDivider = 10

                ElseIf ClassLevel.Compare(clsLevel, ClassLevelBritish5295.ClassJ) <= 0 Then
                    dDivider = 25

                Else
                    dDivider = 50

                End If

                ' The result is never below 4: area 20 with divider 25 gives 0.799 before
                ' rounding, which Max lifts to 4. Area 100 with divider 10 gives 9.999, so an
                ' exact multiple is rounded from just under the quotient.
                Return System.Math.Max(CInt(Math.RoundUp((dRoomArea / dDivider) - 0.001)), 4)

            End Get
        End Property

        Public Overrides ReadOnly Property MinLocationSamples(ByVal clsLevel As ClassLevel) As Integer
            Get

                ' Classes C and D need 20 and 10 samples, and E, F and G need 5; every other
                ' class, including Nothing, falls through to 1.
                If ClassLevelBritish5295.ClassC.Equals(clsLevel) Then
                    Return 20

                ElseIf ClassLevelBritish5295.ClassD.Equals(clsLevel) Then
                    Return 10

                ElseIf (ClassLevelBritish5295.ClassE.Equals(clsLevel)) OrElse (ClassLevelBritish5295.ClassF.Equals(clsLevel)) OrElse (ClassLevelBritish5295.ClassG.Equals(clsLevel)) Then
                    Return 5

                End If

                Return 1

            End Get
        End Property

        Public Overrides ReadOnly Property MinSampleVolume(ByVal clsLevel As ClassLevel, ByVal iRoomStatus As RoomStatus, ByVal typeParticleSize As DataType) As Double
            Get

                ' The same value is returned for every class, room status and size.
                Return 1

            End Get
        End Property

        Public Overrides ReadOnly Property MinFlowRate() As Double
            Get

                Return 0.848

            End Get
        End Property

#End Region


#Region " Private Shared Fields "

        ''' <summary>
        ''' Filled only by the shared constructor.
        ''' </summary>
        Private Shared s_tblLimits As ConcentrationLimitTable

#End Region


#Region " Static Constructor "

        ''' <summary>
        ''' Runs once, before the first instance is created or any shared member is used, so
        ''' s_tblLimits is populated before any property reads it.
        ''' </summary>
        Shared Sub New()

            s_tblLimits = New ConcentrationLimitTable()

            If s_tblLimits Is Nothing Then

                Return
            End If

            ' Replaces the per cubic foot units set by ConcentrationLimitTable's constructor, so
            ' all limits below are per cubic meter.
            s_tblLimits.Units = UnitTypes.ParticlesPerCubicMeter

            'Add class C - class G data types.
            Dim typeSize As DataType = DataType.CreateAirborneParticleCountType(0.3)

            ' Add returns False for duplicates and negative limits, and those results are ignored
            ' here. ClassF has no entry at this size, so lookups for it return -1.
            s_tblLimits.Add(ClassLevelBritish5295.ClassC, typeSize, 100)
            s_tblLimits.Add(ClassLevelBritish5295.ClassD, typeSize, 1000)
            s_tblLimits.Add(ClassLevelBritish5295.ClassE, typeSize, 10000)
            s_tblLimits.Add(ClassLevelBritish5295.ClassG, typeSize, 100000)

            'Add class C - class K data types.
            typeSize = DataType.CreateAirborneParticleCountType(0.5)

            s_tblLimits.Add(ClassLevelBritish5295.ClassC, typeSize, 35)
            s_tblLimits.Add(ClassLevelBritish5295.ClassD, typeSize, 350)
            s_tblLimits.Add(ClassLevelBritish5295.ClassE, typeSize, 3500)
            s_tblLimits.Add(ClassLevelBritish5295.ClassF, typeSize, 3500)
            s_tblLimits.Add(ClassLevelBritish5295.ClassG, typeSize, 35000)
            s_tblLimits.Add(ClassLevelBritish5295.ClassH, typeSize, 35000)
            s_tblLimits.Add(ClassLevelBritish5295.ClassJ, typeSize, 350000)
            s_tblLimits.Add(ClassLevelBritish5295.ClassK, typeSize, 3500000)

            'Add class C - class L data types.
            typeSize = DataType.CreateAirborneParticleCountType(5)

            ' Zero passes Add's negative check and is stored, so a zero limit is a real cell,
            ' distinct from a missing one that GetLimit reports as -1.
            s_tblLimits.Add(ClassLevelBritish5295.ClassC, typeSize, 0)
            s_tblLimits.Add(ClassLevelBritish5295.ClassD, typeSize, 0)
            s_tblLimits.Add(ClassLevelBritish5295.ClassE, typeSize, 0)
            s_tblLimits.Add(ClassLevelBritish5295.ClassF, typeSize, 0)
            s_tblLimits.Add(ClassLevelBritish5295.ClassG, typeSize, 200)
            s_tblLimits.Add(ClassLevelBritish5295.ClassH, typeSize, 200)
            s_tblLimits.Add(ClassLevelBritish5295.ClassJ, typeSize, 2000)
            s_tblLimits.Add(ClassLevelBritish5295.ClassK, typeSize, 20000)
            s_tblLimits.Add(ClassLevelBritish5295.ClassL, typeSize, 200000)

            'Add class G - class M data types.
            typeSize = DataType.CreateAirborneParticleCountType(10)

            s_tblLimits.Add(ClassLevelBritish5295.ClassG, typeSize, 0)
            s_tblLimits.Add(ClassLevelBritish5295.ClassH, typeSize, 0)
            s_tblLimits.Add(ClassLevelBritish5295.ClassJ, typeSize, 450)
            s_tblLimits.Add(ClassLevelBritish5295.ClassK, typeSize, 4500)
            s_tblLimits.Add(ClassLevelBritish5295.ClassL, typeSize, 45000)
            s_tblLimits.Add(ClassLevelBritish5295.ClassM, typeSize, 450000)

            'Add class J - class M data types.
            typeSize = DataType.CreateAirborneParticleCountType(25)

            s_tblLimits.Add(ClassLevelBritish5295.ClassJ, typeSize, 0)
            s_tblLimits.Add(ClassLevelBritish5295.ClassK, typeSize, 500)
            s_tblLimits.Add(ClassLevelBritish5295.ClassL, typeSize, 5000)
            s_tblLimits.Add(ClassLevelBritish5295.ClassM, typeSize, 50000)

        End Sub

#End Region

    End Class

End Namespace
