' Holds a fixed list of ClassLevel values copied at construction from an array or collection,
' skipping Nothing and non-ClassLevel items. The indexer returns Nothing instead of throwing when
' the index is out of range.
Namespace ParticleStandards


    Public Class ClassLevelCollectionReadOnly
        Inherits System.Collections.ReadOnlyCollectionBase


        Public Sub New(ByVal arrClassLevels() As ClassLevel)

            Me.New(CType(arrClassLevels, System.Collections.ICollection))

        End Sub

        Public Sub New(ByVal colClassLevels As System.Collections.ICollection)

            'Validate the arguments.
            If colClassLevels Is Nothing Then

                ' A Nothing source, including a Nothing array passed through the other
                ' constructor, leaves the collection empty.
                Return
            End If

            'Validate the state of this instance.
            If InnerList Is Nothing Then

                Return
            End If

            'Add members from the input collection..
            For Each objCls As Object In colClassLevels

                If objCls Is Nothing Then
                    Continue For
                End If

                If Not (TypeOf (objCls) Is ClassLevel) Then
                    Continue For
                End If

                InnerList.Add(objCls)

            Next

        End Sub

        Default Public ReadOnly Property Item(ByVal iIndex As Integer) As ClassLevel
            Get

                If InnerList Is Nothing Then
                    Return Nothing
                End If

                If iIndex < 0 OrElse iIndex >= Count Then
                    Return Nothing
                End If

                Return CType(InnerList.Item(iIndex), ClassLevel)

            End Get
        End Property

        Public Function IndexOf(ByVal cls As ClassLevel) As Integer

            Return IndexOf(cls, 0)

        End Function

        Public Function IndexOf(ByVal cls As ClassLevel, ByVal iStartIndex As Integer) As Integer

            If InnerList Is Nothing Then
                Return -1
            End If

            ' ArrayList.IndexOf matches with Equals, so any level with the same type string is
            ' found; a start index beyond Count throws.
            Return InnerList.IndexOf(cls, iStartIndex)

        End Function

    End Class
End Namespace
