' Supplies the particle concentration limits and display strings for the EU GMP cleanroom grades,
' on top of the StdRules base. The constructor fills two ConcentrationLimitTable objects, one for
' the at-rest state and one for operation, and stores them in the protected fields. The limit
' properties then read only those fields. ConcentrationLimit picks a table by room status and asks
' it for the limit of a grade and particle size. Derived standards run this constructor first and
' then assign their own tables to the same fields, so every lookup sees the tables built last, by
' the most derived constructor.
Option Explicit On
Option Strict On

Imports Bribelio.DortaTra.Service.ParticleStandards
Imports DortaTra
Imports DortaTra.Core


Namespace ParticleStandards.EU
    '' <summary>
    '' Summary of StdRulesEuGmp.
    '' </summary>
    Public Class StdRulesEuGmp : Inherits StdRules

        Public Sub New()
            MyBase.New()

            ' In Visual Basic, Static locals in an instance constructor are kept per object, and
            ' the constructor runs once per object, so each instance builds its own pair of tables
            ' here.
            Static s_tblLimitsAtRest As ConcentrationLimitTable
            Static s_tblLimitsInOperations As ConcentrationLimitTable
            Dim typeParticleSize As DataStructures.DataSets.DataType

            If (s_tblLimitsAtRest Is Nothing) Then
                s_tblLimitsAtRest = New ConcentrationLimitTable()

                If Not (s_tblLimitsAtRest Is Nothing) Then
                    ' Initialize the limits.
                    s_tblLimitsAtRest.Units = DataStructures.DataSets.UnitTypes.ParticlesPerCubicMeter

                    ' Rows are keyed by grade and particle-count type. The 0.5 and 5.0 sizes each
                    ' get one row per grade, all in particles per cubic meter.
                    typeParticleSize = DataStructures.DataSets.DataType.CreateAirborneParticleCountType(0.5)
                    s_tblLimitsAtRest.Add(ClassLevelEuGmp.GradeA, typeParticleSize, 3500)
                    s_tblLimitsAtRest.Add(ClassLevelEuGmp.GradeB, typeParticleSize, 3500)
                    s_tblLimitsAtRest.Add(ClassLevelEuGmp.GradeC, typeParticleSize, 350000)
                    s_tblLimitsAtRest.Add(ClassLevelEuGmp.GradeD, typeParticleSize, 3500000)

                    typeParticleSize = DataStructures.DataSets.DataType.CreateAirborneParticleCountType(5.0)
                    s_tblLimitsAtRest.Add(ClassLevelEuGmp.GradeA, typeParticleSize, 0)
                    s_tblLimitsAtRest.Add(ClassLevelEuGmp.GradeB, typeParticleSize, 0)
                    s_tblLimitsAtRest.Add(ClassLevelEuGmp.GradeC, typeParticleSize, 2000)
                    s_tblLimitsAtRest.Add(ClassLevelEuGmp.GradeD, typeParticleSize, 20000)
                End If
            End If

            m_tblLimitsAtRest = s_tblLimitsAtRest

            ' The in-operation table gets rows for grades A to C only. No Grade D row is added for
            ' either size.
            If (s_tblLimitsInOperations Is Nothing) Then
                s_tblLimitsInOperations = New ConcentrationLimitTable()

                If Not (s_tblLimitsInOperations Is Nothing) Then
                    ' Initialize the limits.
                    s_tblLimitsInOperations.Units = DataStructures.DataSets.UnitTypes.ParticlesPerCubicMeter

                    typeParticleSize = DataStructures.DataSets.DataType.CreateAirborneParticleCountType(0.5)
                    s_tblLimitsInOperations.Add(ClassLevelEuGmp.GradeA, typeParticleSize, 3500)
                    s_tblLimitsInOperations.Add(ClassLevelEuGmp.GradeB, typeParticleSize, 350000)
                    s_tblLimitsInOperations.Add(ClassLevelEuGmp.GradeC, typeParticleSize, 3500000)

                    typeParticleSize = DataStructures.DataSets.DataType.CreateAirborneParticleCountType(5.0)
                    s_tblLimitsInOperations.Add(ClassLevelEuGmp.GradeA, typeParticleSize, 0)
                    s_tblLimitsInOperations.Add(ClassLevelEuGmp.GradeB, typeParticleSize, 2000)
                    s_tblLimitsInOperations.Add(ClassLevelEuGmp.GradeC, typeParticleSize, 20000)
                End If
            End If

            m_tblLimitsInOperation = s_tblLimitsInOperations
        End Sub

        Public Overrides ReadOnly Property StandardTypeString() As String
            Get
                Return ("EU GMP")
            End Get
        End Property

        Public Overrides ReadOnly Property StandardName() As String
            Get
                Return (Strings.ParticleStandardTypeEuGmp)
            End Get
        End Property


        Public Overrides ReadOnly Property RoomStatuses() As RoomStatus()
            Get
                ' The array is created once per object, so every call on the same instance returns
                ' the same array, listing AtRest before Operational.
                Static s_aryRoomStatuses() As RoomStatus = {RoomStatus.AtRest, _
                                                            RoomStatus.Operational}
                Return (s_aryRoomStatuses)
            End Get
        End Property

#Region " Concentration Limits "

        Public Overrides ReadOnly Property ConcentrationLimitTable() As ConcentrationLimitTable
            Get
                Return Me.ConcentrationLimitTable(RoomStatus.AtRest)
            End Get
        End Property

        ''' <summary>
        ''' Any status other than Operational selects the at-rest table. The parameterless overload
        ''' above relies on this by passing AtRest.
        ''' </summary>
        Public Overrides ReadOnly Property ConcentrationLimitTable(ByVal iRoomStatus As RoomStatus) As ConcentrationLimitTable
            Get
                If (iRoomStatus = RoomStatus.Operational) Then
                    Return (m_tblLimitsInOperation)
                Else : Return (m_tblLimitsAtRest)
                End If
            End Get
        End Property

        Public Overrides ReadOnly Property ConcentrationLimit(ByVal clsLevel As ClassLevel, _
                                                              ByVal iRoomStatus As RoomStatus, _
                                                              ByVal typeParticleSize As DataStructures.DataSets.DataType) As Double
            Get
                Dim tblLimits As ConcentrationLimitTable = Me.ConcentrationLimitTable(iRoomStatus)
                ' -1 is returned when the chosen table is Nothing, so callers must treat a
                ' negative result as no limit available rather than as a particle count.
                If (tblLimits Is Nothing) Then Return (-1)
                Return (tblLimits.GetLimit(clsLevel, typeParticleSize))
            End Get
        End Property


        Public Overrides ReadOnly Property ClassLevelHeaderName() As String
            Get
                Return (Strings.ParticleStandardGrade)
            End Get
        End Property

        Public Overrides ReadOnly Property ClassLevelLimitName() As String
            Get
                Return (Strings.StandardReportStatisticGradeLimit)
            End Get
        End Property

#End Region

        ''' <summary>
        ''' Set by the constructors of this class and its subclasses. Each subclass constructor
        ''' overwrites the value its base left here.
        ''' </summary>
        Protected m_tblLimitsAtRest As ConcentrationLimitTable
        Protected m_tblLimitsInOperation As ConcentrationLimitTable

    End Class
End Namespace
