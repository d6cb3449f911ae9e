' Represents an aggregate function, such as minimum or average, by its trimmed type code and turns
' that code into a localized display name. The shared constructor fills a shared dictionary that
' maps each accepted code, including long and short spellings, to a string resource. Name looks
' the code up there and falls back to the raw code when no text is found.
' AggregateFunctionTypeStrings holds the canonical codes, and AggregateFunctionTypes builds a
' fresh value from each of them. Values are compared with Equals, which goes by the code text
' alone.
Imports System
Imports System.Collections.Generic
Imports System.Globalization
Imports Bribelio.Core.Resources


Namespace DataSets


    ''' <summary>
    ''' Because this is a structure, a default instance has a Nothing code; GetHashCode and Equals
    ''' treat that the same as an empty code, that is, as None.
    ''' </summary>
    Public Structure AggregateFunctionType

        ' instance member variables

        Private m_sType As String


        ' shared member variables

        Private Shared s_typeDictionary As New Dictionary(Of String, Resource(Of String))(16)


        ' constructors / destructors

        Public Sub New(ByVal sTypeStr As String)
            ' A Nothing argument is stored as an empty code and any other input is trimmed, so "
            ' MAX " and "MAX" compare equal; case is kept, so "max" stays distinct.
            If sTypeStr Is Nothing Then
                m_sType = String.Empty
            Else
                m_sType = sTypeStr.Trim
            End If
        End Sub

        Shared Sub New()
            ' MIN and MINIMUM share one resource object, as do MAX and MAXIMUM, and AVERAGE and
            ' AVG; the dictionary uses the default string comparer, which is case-sensitive.
            If Not s_typeDictionary Is Nothing Then
                Dim resType As Resource(Of String)
                resType = ResourceServices.Strings.FetchResource("AggregateFunctionMin")
                s_typeDictionary.Add("MIN", resType)
                s_typeDictionary.Add("MINIMUM", resType)

                resType = ResourceServices.Strings.FetchResource("AggregateFunctionMax")
                s_typeDictionary.Add("MAX", resType)
                s_typeDictionary.Add("MAXIMUM", resType)

                resType = ResourceServices.Strings.FetchResource("AggregateFunctionAverage")
                s_typeDictionary.Add("AVERAGE", resType)
                s_typeDictionary.Add("AVG", resType)

                resType = ResourceServices.Strings.FetchResource("AggregateFunctionTrend")
                s_typeDictionary.Add("TREND", resType)
                resType = ResourceServices.Strings.FetchResource("AggregateFunctionPeak")
                s_typeDictionary.Add("PEAK", resType)
                resType = ResourceServices.Strings.FetchResource("AggregateFunctionSwing")
                s_typeDictionary.Add("SWING", resType)
            End If
        End Sub


        ' instance properties

        Public ReadOnly Property TypeString() As String
            Get
                Return m_sType
            End Get
        End Property

        Public ReadOnly Property Name() As String
            Get
                Return Me.Name(CultureInfo.CurrentCulture)
            End Get
        End Property

        ''' <summary>
        ''' Returns an empty string for an empty code. Otherwise it returns the resource text for
        ''' the given culture, or for the current culture when culture is Nothing. When the code is
        ''' unknown or the resource yields empty text, it returns the code itself. For example,
        ''' "AVG" gives the average resource text, while "avg" is not a key and comes back as "avg".
        ''' </summary>
        Public ReadOnly Property Name(ByVal culture As CultureInfo) As String
            Get
                Dim resType As Resource(Of String) = Nothing
                Dim sTypeName As String = String.Empty

                If String.IsNullOrEmpty(m_sType) Then
                    Return String.Empty

                Else
                    If culture Is Nothing Then culture = CultureInfo.CurrentCulture
                    If Not s_typeDictionary Is Nothing _
                    AndAlso s_typeDictionary.TryGetValue(m_sType, resType) Then
                        If Not resType Is Nothing Then sTypeName = resType.FetchValue(culture)
                        If sTypeName.Length > 0 Then
                            Return sTypeName
                        End If
                    End If

                    Return m_sType
                End If
            End Get
        End Property


        ' overridden methods

        Public Overrides Function ToString() As String
            ' Returns the localized name, so the result varies with the current culture, while
            ' TypeString does not.
            Return Me.Name()
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return If(m_sType, String.Empty).GetHashCode()
        End Function

        ''' <summary>
        ''' Compares the codes ordinally, so AVG and AVERAGE are unequal even though both display
        ''' the same name.
        ''' </summary>
        Public Overloads Function Equals(ByVal type As AggregateFunctionType) As Boolean
            If String.Equals(If(m_sType, String.Empty), If(type.m_sType, String.Empty)) Then
                Return True
            Else
                Return False
            End If
        End Function

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            If (Not obj Is Nothing) AndAlso (TypeOf obj Is AggregateFunctionType) Then
                Return Me.Equals(DirectCast(obj, AggregateFunctionType))
            Else
                Return False
            End If
        End Function

    End Structure


    ''' <summary>
    ''' Canonical codes only; MINIMUM, MAXIMUM and AVG are accepted by the name dictionary but have
    ''' no constant here.
    ''' </summary>
    Public Class AggregateFunctionTypeStrings

        ''' <summary>
        ''' An empty code means no aggregation; ConfigDataSet treats it as a plain, non-aggregate
        ''' data set.
        ''' </summary>
        Public Const None As String = ""
        Public Const Min As String = "MIN"
        Public Const Max As String = "MAX"
        Public Const Average As String = "AVERAGE"

        Public Const Trend As String = "TREND"
        Public Const Peak As String = "PEAK"
        Public Const Swing As String = "SWING"


        Private Sub New()
        End Sub

    End Class


    ''' <summary>
    ''' Each property returns a new value, built from the matching constant, on every call.
    ''' </summary>
    Public Class AggregateFunctionTypes

        Private Sub New()
        End Sub


        Public Shared ReadOnly Property None() As AggregateFunctionType
            Get
                Return New AggregateFunctionType(AggregateFunctionTypeStrings.None)
            End Get
        End Property

        Public Shared ReadOnly Property Min() As AggregateFunctionType
            Get
                Return New AggregateFunctionType(AggregateFunctionTypeStrings.Min)
            End Get
        End Property

        Public Shared ReadOnly Property Max() As AggregateFunctionType
            Get
                Return New AggregateFunctionType(AggregateFunctionTypeStrings.Max)
            End Get
        End Property

        Public Shared ReadOnly Property Average() As AggregateFunctionType
            Get
                Return New AggregateFunctionType(AggregateFunctionTypeStrings.Average)
            End Get
        End Property


        Public Shared ReadOnly Property Trend() As AggregateFunctionType
            Get
                Return New AggregateFunctionType(AggregateFunctionTypeStrings.Trend)
            End Get
        End Property

        Public Shared ReadOnly Property Peak() As AggregateFunctionType
            Get
                Return New AggregateFunctionType(AggregateFunctionTypeStrings.Peak)
            End Get
        End Property

        Public Shared ReadOnly Property Swing() As AggregateFunctionType
            Get
                Return New AggregateFunctionType(AggregateFunctionTypeStrings.Swing)
            End Get
        End Property

    End Class


End Namespace
