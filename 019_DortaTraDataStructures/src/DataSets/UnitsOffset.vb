' Looks up a fixed additive temperature offset for a from/to unit pair. The shared constructor
' fills a Hashtable keyed by UnitsOffsetPair objects, which compare by value so that Get and
' Contains can find an entry using a newly built pair. Get returns 0.0 for any pair that is not
' stored, and Contains also accepts identical units.
Imports DortaTra.Core

Namespace DataSets
Public Class UnitsOffset
    'Temperature
    Public Const F_To_C As Double = -17.77777778
    Public Const F_To_K As Double = 255.3722222
    Public Const C_To_F As Double = 32
    Public Const C_To_K As Double = 273.15
    Public Const K_To_F As Double = -459.666
    Public Const K_To_C As Double = -273.15

    ''' <summary>
    ''' Runs once before Get or Contains first uses the table. It stores six ordered pairs, one per
    ''' direction, so (Celsius, Kelvin) and (Kelvin, Celsius) are separate keys.
    ''' </summary>
    Shared Sub New()
        'Build the hashed collection of offset values
        m_hashOffsets = New Hashtable()
        If m_hashOffsets IsNot Nothing Then
            m_hashOffsets.Add(New UnitsOffsetPair(UnitTypes.Fahrenheit, UnitTypes.Celsius), F_To_C)
            m_hashOffsets.Add(New UnitsOffsetPair(UnitTypes.Fahrenheit, UnitTypes.Kelvin), F_To_K)
            m_hashOffsets.Add(New UnitsOffsetPair(UnitTypes.Celsius, UnitTypes.Fahrenheit), C_To_F)
            m_hashOffsets.Add(New UnitsOffsetPair(UnitTypes.Celsius, UnitTypes.Kelvin), C_To_K)
            m_hashOffsets.Add(New UnitsOffsetPair(UnitTypes.Kelvin, UnitTypes.Fahrenheit), K_To_F)
            m_hashOffsets.Add(New UnitsOffsetPair(UnitTypes.Kelvin, UnitTypes.Celsius), K_To_C)
        End If
    End Sub

    ''' <summary>
    ''' The constructor is private, so the class is used only through its shared members.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' For example, Get(Celsius, Kelvin) finds C_To_K and returns 273.15, while a same-unit pair
    ''' such as (Celsius, Celsius) returns 0.0.
    ''' </summary>
    Overloads Shared Function [Get](unitsFrom As Units, unitsTo As Units) As Double
        Dim offset As Double = 0.0
        If m_hashOffsets IsNot Nothing Then
            Dim pair As UnitsOffsetPair
            pair = New UnitsOffsetPair(unitsFrom, unitsTo)
            If pair IsNot Nothing AndAlso m_hashOffsets.Contains(pair) Then
                offset = DirectCast(m_hashOffsets(pair), Double)
            End If
        End If
        Return offset
    End Function

    ''' <summary>
    ''' Identical units return True without a table lookup, consistent with the 0.0 that Get returns
    ''' for them.
    ''' </summary>
    Overloads Shared Function Contains(unitsFrom As Units, unitsTo As Units) As Boolean
        If unitsFrom.Equals(unitsTo) Then
            Return True
        End If
        If m_hashOffsets Is Nothing Then
            Return False
        End If
        Return m_hashOffsets.Contains(New UnitsOffsetPair(unitsFrom, unitsTo))
    End Function

    ''' <summary>
    ''' sub-class encapsulating the convert-from and convert-to pair
    ''' <seealso cref="T:UnitsOffset"/>
    ''' </summary>
    Private Class UnitsOffsetPair
        Public Sub New(unitsConvertFrom As Units, unitsConvertTo As Units)
            ConvertFrom = unitsConvertFrom
            ConvertTo = unitsConvertTo
        End Sub

        ''' <summary>
        ''' XOR ignores order, so (F, C) and (C, F) share a hash and any same-unit pair hashes to 0.
        ''' Equals still tells reversed pairs apart.
        ''' </summary>
        Public Overrides Function GetHashCode() As Integer
            Return ConvertFrom.GetHashCode() Xor ConvertTo.GetHashCode()
        End Function

        Overloads Function Equals(pair As UnitsOffsetPair) As Boolean
            If Not ConvertFrom.Equals(pair.ConvertFrom) Then
                Return False
            End If
            If Not ConvertTo.Equals(pair.ConvertTo) Then
                Return False
            End If
            Return True
        End Function

        ''' <summary>
        ''' The Hashtable calls this overload, which sends UnitsOffsetPair arguments to the typed
        ''' comparison and returns False for anything else.
        ''' </summary>
        Overrides Function Equals(obj As Object) As Boolean
            If obj IsNot Nothing AndAlso TypeOf obj Is UnitsOffsetPair Then
                Return Equals(CType(obj, UnitsOffsetPair))
            End If
            Return False
        End Function

        Public ReadOnly ConvertFrom As Units
        Public ReadOnly ConvertTo As Units
    End Class

    ''' <summary>
    ''' hashed collection of offset values keyed by unit pair
    ''' </summary>
    Private Shared m_hashOffsets As Hashtable

End Class
End Namespace
