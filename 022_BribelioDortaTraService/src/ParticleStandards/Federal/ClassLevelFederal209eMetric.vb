' Represents class levels written as an optional "M" followed by a number, naming and ordering
' them by that number. Both the name and the comparison drop a leading "M" before parsing, so "M2"
' and "2" stand for the same level.
Option Explicit On
Option Strict On

Imports DortaTra.Core


Namespace ParticleStandards.Federal
    '' <summary>
    '' Summary of ClassLevelFederal209eMetric.
    '' </summary>
    Public Class ClassLevelFederal209eMetric : Inherits ClassLevel

        Public Sub New(ByVal sType As String)
            MyBase.New(sType)
        End Sub

        Protected Overrides Function OnGetName() As String
            Dim sValue As String

            ' StartsWith here is case-sensitive, so only an upper-case M is removed before
            ' parsing.
            If (m_sType.StartsWith("M")) Then
                sValue = m_sType.Substring(1)

            Else
                sValue = m_sType
            End If

            Dim fValue As Double = ExpressConvert.StringToFloat(sValue, True)
            ' A parsed value of zero or below falls back to the base name. A positive value gets
            ' the M prefix and at most one decimal, so "4" becomes "M4" and "M1.5" stays "M1.5".
            If (fValue < Double.Epsilon) Then
                Return MyBase.OnGetName()
            Else
                Return ("M" + fValue.ToString("0.#"))
            End If
        End Function

        Protected Overrides Function OnCompareTo(ByVal cls As ClassLevel) As Integer
            ' Values within this distance count as equal, so "M3.5" and "M3.505" compare as 0.
            Dim THRESHOLD As Double = 0.01

            If (cls Is Nothing) Then Return (1)
            If (cls.Type.Length <= 0) Then Return (1)
            ' As with the other level classes, Nothing, an empty type or a level of another class
            ' returns 1.
            If Not (TypeOf (cls) Is ClassLevelFederal209eMetric) Then Return (1)

            Dim sThis As String
            If (m_sType.StartsWith("M")) Then
                sThis = m_sType.Substring(1)

            Else
                sThis = m_sType
            End If

            Dim dThis As Double = ExpressConvert.StringToFloat(sThis, True)

            Dim sThat As String
            ' The argument is stripped the same way as this level, so a mix of prefixed and bare
            ' types still compares by number. For example, "M2" against "2.5" gives -1.
            If (cls.Type.StartsWith("M")) Then
                sThat = cls.Type.Substring(1)

            Else
                sThat = cls.Type
            End If

            Dim dThat As Double = ExpressConvert.StringToFloat(sThat, True)

            If (dThis > (dThat + THRESHOLD)) Then Return (1)
            If (dThis < (dThat - THRESHOLD)) Then Return (-1)

            Return (0)
        End Function


        Public Shared ReadOnly ClassM1_5 As ClassLevelFederal209eMetric = New ClassLevelFederal209eMetric("M1.5")
        Public Shared ReadOnly ClassM2 As ClassLevelFederal209eMetric = New ClassLevelFederal209eMetric("M2")
        Public Shared ReadOnly ClassM2_5 As ClassLevelFederal209eMetric = New ClassLevelFederal209eMetric("M2.5")
        Public Shared ReadOnly ClassM3 As ClassLevelFederal209eMetric = New ClassLevelFederal209eMetric("M3")
        Public Shared ReadOnly ClassM3_5 As ClassLevelFederal209eMetric = New ClassLevelFederal209eMetric("M3.5")
        Public Shared ReadOnly ClassM4 As ClassLevelFederal209eMetric = New ClassLevelFederal209eMetric("M4")
        Public Shared ReadOnly ClassM4_5 As ClassLevelFederal209eMetric = New ClassLevelFederal209eMetric("M4.5")
        Public Shared ReadOnly ClassM5 As ClassLevelFederal209eMetric = New ClassLevelFederal209eMetric("M5")
        Public Shared ReadOnly ClassM5_5 As ClassLevelFederal209eMetric = New ClassLevelFederal209eMetric("M5.5")
        Public Shared ReadOnly ClassM6 As ClassLevelFederal209eMetric = New ClassLevelFederal209eMetric("M6")
        Public Shared ReadOnly ClassM6_5 As ClassLevelFederal209eMetric = New ClassLevelFederal209eMetric("M6.5")
        Public Shared ReadOnly ClassM7 As ClassLevelFederal209eMetric = New ClassLevelFederal209eMetric("M7")

    End Class
End Namespace
