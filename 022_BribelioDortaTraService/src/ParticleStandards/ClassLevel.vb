' Models a classification level as a value identified by its type string, with two shared sentinel
' levels for results that cannot be classified or are out of range. Equality compares only type
' strings. Name and ToString give Strings texts for the sentinels and defer to OnGetName for
' everything else. Ordering places both sentinels after every ordinary level and then defers to
' the overridable OnCompareTo.
Imports DortaTra.Core

Namespace ParticleStandards


    ''' <summary>
    ''' A class that represents a classification level enumeration.
    ''' </summary>
    Public Class ClassLevel
        Implements IComparable


        Public Shared ReadOnly CannotClassify As ClassLevel = New ClassLevel("CannotClassify")

        Public Shared ReadOnly OutOfRange As ClassLevel = New ClassLevel("OutOfRange")


        Public Sub New(ByVal sType As String)

            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            '   Validate and save the arguments.
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

            If sType Is Nothing Then
                ' Nothing is stored as empty, so the constructor never leaves m_sType Nothing, and
                ' Equals and CompareTo can call it directly.
                sType = String.Empty
            End If

            m_sType = sType

        End Sub

        Public ReadOnly Property Type() As String
            Get

                Return m_sType

            End Get
        End Property

        Public ReadOnly Property Name() As String
            Get

                ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                '   Determine if this enumeration value is equal to one of
                '   the known special cases.
                ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

                If CannotClassify.Type.Equals(m_sType) Then
                    Return Strings.ParticleStandardCannotClassify

                ElseIf OutOfRange.Type.Equals(m_sType) Then
                    Return Strings.ParticleStandardClassOutOfRange

                End If

                Return OnGetName()

            End Get
        End Property

        Protected Overridable Function OnGetName() As String

            Return m_sType

        End Function

        Public Overrides Function ToString() As String

            Return Name

        End Function

        Public Overloads Function Equals(ByVal cls As ClassLevel) As Boolean

            If (Not (cls Is Nothing)) Then
                ' Only the type strings are compared, so instances of different subclasses that
                ' share a type are equal.
                Return m_sType.Equals(cls.m_sType)
            End If

            Return False

        End Function

        Public Overrides Function Equals(ByVal obj As Object) As Boolean

            If (Not (obj Is Nothing)) AndAlso TypeOf (obj) Is ClassLevel Then
                Return Equals(CType(obj, ClassLevel))
            End If

            Return False

        End Function

        Public Overloads Function CompareTo(ByVal cls As ClassLevel) As Integer

            If cls Is Nothing Then
                ' Every level sorts after Nothing.
                Return 1
            End If

            Dim cls2 As ClassLevel = ClassLevel.CannotClassify

            ' Sentinels sort last. An ordinary level compared with CannotClassify gives -1, and
            ' CannotClassify compared with OutOfRange gives 1 at this first check, so the order is
            ' ordinary levels, then OutOfRange, then CannotClassify.
            If Equals(cls2) OrElse cls.Equals(cls2) Then
                If Equals(cls2) Then
                    If cls.Equals(cls2) Then
                        Return 0
                    End If

                    Return 1
                End If

                Return -1
            End If

            cls2 = ClassLevel.OutOfRange

            If Equals(cls2) OrElse cls.Equals(cls2) Then
                If Equals(cls2) Then
                    If cls.Equals(cls2) Then
                        Return 0
                    End If

                    Return 1
                End If

                Return -1
            End If

            Return OnCompareTo(cls)

        End Function

        Protected Overridable Function OnCompareTo(ByVal cls As ClassLevel) As Integer

            If cls Is Nothing Then
                Return 1
            End If

            ' The culture-aware String.CompareTo of the type strings is the default order for
            ' ordinary levels.
            Return m_sType.CompareTo(cls.m_sType)

        End Function

        Public Overloads Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo

            If obj Is Nothing Then
                Return 1
            End If

            If Not (TypeOf (obj) Is ClassLevel) Then
                ' Objects of other types also compare as smaller than this level.
                Return 1
            End If

            Return CompareTo(CType(obj, ClassLevel))

        End Function

        Public Overloads Shared Function Compare(ByVal x As ClassLevel, ByVal y As ClassLevel) As Integer

            If x Is Nothing Then
                If y Is Nothing Then
                    Return 0
                End If

                ' Nothing sorts before any level, which matches CompareTo returning 1 when its
                ' argument is Nothing.
                Return -1
            End If

            Return x.CompareTo(y)

        End Function


        Protected m_sType As String

    End Class
End Namespace
