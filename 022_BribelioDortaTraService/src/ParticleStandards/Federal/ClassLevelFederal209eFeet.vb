' Represents a cleanroom class level whose type string is a plain number, formatting it with group
' separators and ordering levels by numeric value.
Option Explicit On
Option Strict On

Imports DortaTra.Core


Namespace ParticleStandards.Federal
    '' <summary>
    '' Summary of ClassLevelFederal209eFeet.
    '' </summary>
    Public Class ClassLevelFederal209eFeet : Inherits ClassLevel

        Public Sub New(ByVal sType As String)
            MyBase.New(sType)
        End Sub

        Protected Overrides Function OnGetName() As String
            ' The name is the parsed value formatted with group separators, so a value of 100000
            ' shows as "100,000".
            Dim fValue As Double = ExpressConvert.StringToFloat(m_sType, True)
            Return fValue.ToString("#,###,###")
        End Function

        ''' <summary>
        ''' A Nothing argument, an empty type or a level of another class ranks below this one and
        ''' returns 1. Otherwise two values within 0.01 of each other count as equal.
        ''' </summary>
        Protected Overrides Function OnCompareTo(ByVal cls As ClassLevel) As Integer
            If (cls Is Nothing) Then Return (1)
            If (cls.Type.Length <= 0) Then Return (1)
            If Not (TypeOf (cls) Is ClassLevelFederal209eFeet) Then Return (1)

            Dim dThis As Double = ExpressConvert.StringToFloat(m_sType, True)
            Dim dThat As Double = ExpressConvert.StringToFloat(cls.Type, True)

            If (dThis > (dThat + 0.01)) Then Return (1)
            If (dThis < (dThat - 0.01)) Then Return (-1)

            Return (0)
        End Function

        Public Shared ReadOnly Class10 As ClassLevelFederal209eFeet = New ClassLevelFederal209eFeet("10")
        Public Shared ReadOnly Class100 As ClassLevelFederal209eFeet = New ClassLevelFederal209eFeet("100")
        Public Shared ReadOnly Class1000 As ClassLevelFederal209eFeet = New ClassLevelFederal209eFeet("1,000")
        Public Shared ReadOnly Class10000 As ClassLevelFederal209eFeet = New ClassLevelFederal209eFeet("10,000")
        Public Shared ReadOnly Class100000 As ClassLevelFederal209eFeet = New ClassLevelFederal209eFeet("100,000")

    End Class
End Namespace
