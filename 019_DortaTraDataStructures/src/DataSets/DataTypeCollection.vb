' Wraps a set type from the core collections library that holds DataType values. It exposes add,
' remove, clear, index access, lookup and enumeration, and each call forwards to that inner set.
' Ordering, duplicate handling and what an index refers to are therefore defined by the inner set.
' ReadOnlyDataTypeCollection gives a read-only view of an instance.
Imports System.Collections.Generic
Imports DortaTra.Core


Namespace DataSets

    ''' <summary>
    ''' Represents a collection of Data types.
    ''' </summary> 
    Public Class DataTypeCollection
        Implements System.Collections.Generic.IEnumerable(Of DataType)

        Private m_collection As Bribelio.Core.Collections.SortedSet(Of DataType)

        Public Sub New()
            m_collection = New Bribelio.Core.Collections.SortedSet(Of DataType)()
            ' Nothing else to do.
        End Sub
        Public Sub Add(typeData As DataType)
            m_collection.Add(typeData)
        End Sub
        Public Function Remove(typeData As DataType) As Boolean
            Return m_collection.Remove(typeData)
        End Function
        ''' <summary>
        ''' Checks the range itself and returns False for an index that is negative or not below
        ''' Count, instead of passing a bad index on.
        ''' </summary>
        Public Function RemoveAt(iIndex As Integer) As Boolean
            If (iIndex < 0) OrElse (iIndex >= m_collection.Count) Then
                Return False
            End If
            m_collection.RemoveAt(iIndex)
            Return True
        End Function
        Public Sub Clear()
            m_collection.Clear()
        End Sub
        ''' <summary>
        ''' Unlike RemoveAt, no range check is done here; the index goes straight to the inner set.
        ''' </summary>
        Default Public ReadOnly Property Item(iIndex As Integer) As DataType
            Get
                Return m_collection(iIndex)
            End Get
        End Property
        Public ReadOnly Property Count() As Integer
            Get
                Return m_collection.Count
            End Get
        End Property
        Public Function Contains(typeData As DataType) As Boolean
            Return m_collection.Contains(typeData)
        End Function
        Public Function IndexOf(typeData As DataType) As Integer
            Return m_collection.IndexOf(typeData)
        End Function
        Public Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of DataType) Implements System.Collections.Generic.IEnumerable(Of DataType).GetEnumerator
            Return m_collection.GetEnumerator()
        End Function
        ''' <summary>
        ''' The non-generic enumerator reuses the generic one, so both walk the same sequence.
        ''' </summary>
        Public Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return Me.GetEnumerator()
        End Function

    End Class

End Namespace
