' A read-only view over a DataTypeCollection. It keeps a reference rather than a copy, so
' additions and removals made through the wrapped collection show up here right away. Only reading
' members are exposed.
Imports System.Collections.Generic
Imports DortaTra.Core

Namespace DataSets

    ''' <summary>
    ''' Represents a collection of Data types.
    ''' </summary> 
    Public Class ReadOnlyDataTypeCollection
        Implements System.Collections.Generic.IEnumerable(Of DataType)

        Private m_collection As DataTypeCollection

        ''' <summary>
        ''' There is no null check; the collection must not be Nothing for any member to work.
        ''' </summary>
        Public Sub New(collection As DataTypeCollection)
            m_collection = collection
            ' Nothing else to do.
        End Sub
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
        Public Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return Me.GetEnumerator()
        End Function
    End Class

End Namespace
