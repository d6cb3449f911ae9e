' Represents a class level whose type is a number, using the type text itself as the display name
' and ordering levels numerically.
Option Explicit On
Option Strict On

Imports DortaTra.Core


Namespace ParticleStandards.ISO
    '' <summary>
    '' Summary of ClassLevelIso14644_1.
    '' </summary>
    Public Class ClassLevelIso14644_1 : Inherits ClassLevel

        Public Sub New(ByVal sType As String)
            MyBase.New(sType)
        End Sub

        Protected Overrides Function OnGetName() As String
            Return (m_sType)
        End Function

        ''' <summary>
        ''' Nothing, an empty type or any other ClassLevel subclass, including the 2015 ISO levels,
        ''' returns 1, so levels of different classes never compare as equal.
        ''' </summary>
        Protected Overrides Function OnCompareTo(ByVal cls As ClassLevel) As Integer
            If (cls Is Nothing) Then Return (1)
            If (cls.Type.Length <= 0) Then Return (1)
            If Not (TypeOf (cls) Is ClassLevelIso14644_1) Then Return (1)

            ' Parsing the text makes the order numeric rather than alphabetical. "9" against "10"
            ' gives -1, where a text comparison would put "9" last. Values within 0.01 are equal.
            Dim dThis As Double = ExpressConvert.StringToFloat(m_sType, False)
            Dim dThat As Double = ExpressConvert.StringToFloat(cls.Type, False)

            If (dThis > (dThat + 0.01)) Then Return (1)
            If (dThis < (dThat - 0.01)) Then Return (-1)

            Return (0)
        End Function


        Public Shared ReadOnly Class2 As ClassLevelIso14644_1 = New ClassLevelIso14644_1("2")
        Public Shared ReadOnly Class3 As ClassLevelIso14644_1 = New ClassLevelIso14644_1("3")
        Public Shared ReadOnly Class4 As ClassLevelIso14644_1 = New ClassLevelIso14644_1("4")
        Public Shared ReadOnly Class5 As ClassLevelIso14644_1 = New ClassLevelIso14644_1("5")
        Public Shared ReadOnly Class6 As ClassLevelIso14644_1 = New ClassLevelIso14644_1("6")
        Public Shared ReadOnly Class7 As ClassLevelIso14644_1 = New ClassLevelIso14644_1("7")
        Public Shared ReadOnly Class8 As ClassLevelIso14644_1 = New ClassLevelIso14644_1("8")
        Public Shared ReadOnly Class9 As ClassLevelIso14644_1 = New ClassLevelIso14644_1("9")

    End Class
End Namespace
