' Replaces the EU GMP limit tables with its own set and widens the minimum total sample volume for
' the two cleanest grades. Its constructor runs the EU GMP constructor first, then builds fresh
' at-rest and in-operation tables and assigns them to the inherited fields, so the base tables are
' discarded for instances of this class. The 0.5 size rows match the base values, while for the
' 5.0 size grades A and B hold 1 rather than 0. ConcentrationLimit and ConcentrationLimitTable are
' inherited unchanged and read whichever tables were assigned last.
Option Explicit On
Option Strict On

Imports DortaTra
Imports DortaTra.Core


Namespace ParticleStandards.EU
    '' <summary>
    '' Summary of StdRulesEuGmpAnnex1_2003.
    '' </summary>
    Public Class StdRulesEuGmpAnnex1_2003 : Inherits StdRulesEuGmp

        Public Sub New()
            MyBase.New()

            ' As in the base class, these Static locals belong to the object, so each new instance
            ' fills both tables itself.
            Static s_tblLimitsAtRest As ConcentrationLimitTable
            Static s_tblLimitsInOperations As ConcentrationLimitTable
            Dim typeParticleSize As DataStructures.DataSets.DataType

            If (s_tblLimitsAtRest Is Nothing) Then
                s_tblLimitsAtRest = New ConcentrationLimitTable()

                If Not (s_tblLimitsAtRest Is Nothing) Then
                    ' Initialize the limits.
                    s_tblLimitsAtRest.Units = DataStructures.DataSets.UnitTypes.ParticlesPerCubicMeter

                    typeParticleSize = DataStructures.DataSets.DataType.CreateAirborneParticleCountType(0.5)
                    s_tblLimitsAtRest.Add(ClassLevelEuGmp.GradeA, typeParticleSize, 3500)   '' <UNITS> ParticlesPerCubicMeter
                    s_tblLimitsAtRest.Add(ClassLevelEuGmp.GradeB, typeParticleSize, 3500)   '' <UNITS> ParticlesPerCubicMeter
                    s_tblLimitsAtRest.Add(ClassLevelEuGmp.GradeC, typeParticleSize, 350000) '' <UNITS> ParticlesPerCubicMeter
                    s_tblLimitsAtRest.Add(ClassLevelEuGmp.GradeD, typeParticleSize, 3500000)    '' <UNITS> ParticlesPerCubicMeter

                    typeParticleSize = DataStructures.DataSets.DataType.CreateAirborneParticleCountType(5.0)
                    ' Grades A and B both carry a 5.0 size limit of 1 at rest. In operation only
                    ' Grade A does, and Grade B is 2000.
                    s_tblLimitsAtRest.Add(ClassLevelEuGmp.GradeA, typeParticleSize, 1)  '' <UNITS> ParticlesPerCubicMeter
                    s_tblLimitsAtRest.Add(ClassLevelEuGmp.GradeB, typeParticleSize, 1)  '' <UNITS> ParticlesPerCubicMeter
                    s_tblLimitsAtRest.Add(ClassLevelEuGmp.GradeC, typeParticleSize, 2000)   '' <UNITS> ParticlesPerCubicMeter
                    s_tblLimitsAtRest.Add(ClassLevelEuGmp.GradeD, typeParticleSize, 20000)  '' <UNITS> ParticlesPerCubicMeter
                End If
            End If

            m_tblLimitsAtRest = s_tblLimitsAtRest

            ' Grade D is again left out of the in-operation table.
            If (s_tblLimitsInOperations Is Nothing) Then
                s_tblLimitsInOperations = New ConcentrationLimitTable()

                If Not (s_tblLimitsInOperations Is Nothing) Then
                    ' Initialize the limits.
                    s_tblLimitsInOperations.Units = DataStructures.DataSets.UnitTypes.ParticlesPerCubicMeter

                    typeParticleSize = DataStructures.DataSets.DataType.CreateAirborneParticleCountType(0.5)
                    s_tblLimitsInOperations.Add(ClassLevelEuGmp.GradeA, typeParticleSize, 3500) '' <UNITS> ParticlesPerCubicMeter
                    s_tblLimitsInOperations.Add(ClassLevelEuGmp.GradeB, typeParticleSize, 350000)   '' <UNITS> ParticlesPerCubicMeter
                    s_tblLimitsInOperations.Add(ClassLevelEuGmp.GradeC, typeParticleSize, 3500000)  '' <UNITS> ParticlesPerCubicMeter

                    typeParticleSize = DataStructures.DataSets.DataType.CreateAirborneParticleCountType(5.0)
                    s_tblLimitsInOperations.Add(ClassLevelEuGmp.GradeA, typeParticleSize, 1)    '' <UNITS> ParticlesPerCubicMeter
                    s_tblLimitsInOperations.Add(ClassLevelEuGmp.GradeB, typeParticleSize, 2000) '' <UNITS> ParticlesPerCubicMeter
                    s_tblLimitsInOperations.Add(ClassLevelEuGmp.GradeC, typeParticleSize, 20000)    '' <UNITS> ParticlesPerCubicMeter
                End If
            End If

            m_tblLimitsInOperation = s_tblLimitsInOperations
        End Sub

        Public Overrides ReadOnly Property StandardTypeString() As String
            Get
                Return ("EU GMP Annex 1")
            End Get
        End Property

        Public Overrides ReadOnly Property StandardName() As String
            Get
                Return (Strings.ParticleStandardTypeEuGmpAnnex1_2003)
            End Get
        End Property


        ''' <summary>
        ''' Grades A and B get a fixed total of one cubic meter expressed in cubic feet, and every
        ''' other grade is answered by the base implementation. The 2009 rules inherit this
        ''' override, since they do not replace it.
        ''' </summary>
        Public Overloads Overrides ReadOnly Property [MinLocationSampleVolumeTotal](ByVal clsLevel As ClassLevel) As Double
            Get
                '' <summary>Gets the minimum total sample volume (in cubic feet) for an individual sampling 
                '' location into which the specified class level can be binned.
                ''</summary>
                ''<param name="clsLevel">The class level in question.</param>
                Const EU_MIN_VOLUME_GRADE12 As Double = (35.31466672@) '' 1 cubic meter

                ' Equals is called on the shared grade objects with clsLevel as its argument, so
                ' the result depends on how ClassLevel defines equality for those grades.
                If (ClassLevelEuGmp.GradeA.Equals(clsLevel) OrElse _
                    ClassLevelEuGmp.GradeB.Equals(clsLevel)) Then
                    Return (EU_MIN_VOLUME_GRADE12)
                Else : Return (MyBase.MinLocationSampleVolumeTotal(clsLevel))
                End If
            End Get
        End Property

    End Class
End Namespace
