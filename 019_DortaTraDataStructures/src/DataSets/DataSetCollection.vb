Imports System.Runtime.CompilerServices

Namespace DataSets
''' <summary>A collection of data sets</summary>
Public Class DataSetCollection : Implements ICollection, IEnumerable
    Private m_colDataSets As ArrayList

    ''' <summary>Initialize members</summary>
    Public Sub New()
        ' Starts with room for 16 sets and grows beyond that as needed.
        m_colDataSets = New ArrayList(16)
    End Sub

    ''' <summary>Append a data buffer to end of collection</summary>
    ''' <param name="dsBuf">the data buffer to add</param>
    ''' <remarks>Only adds a data buffer with a unique configuration</remarks>
    Public Function Add(ByVal dsBuf As DataSet) As Boolean

        If m_colDataSets Is Nothing OrElse dsBuf Is Nothing Then
            Return False
        ElseIf dsBuf.Config Is Nothing Then
            Return False
        ElseIf Contains(dsBuf) = True Then
            Return False 'the same data buffer cannot exist twice
        Else
            ' ArrayList.Add returns the new index, which is never negative.
            Return (m_colDataSets.Add(dsBuf) >= 0)
        End If

    End Function

    ''' <summary>Remove a data buffer from collection</summary>
    ''' <param name="dsBuf">the data buffer to remove</param>
    Public Function Remove(ByVal dsBuf As DataSet) As Boolean

        If m_colDataSets Is Nothing OrElse dsBuf Is Nothing Then
            Return False
        ElseIf IndexOf(dsBuf) < 0 Then
            Return False
        Else
            ' Removes only the first occurrence, matched the same way as Contains.
            m_colDataSets.Remove(dsBuf)
            Return True
        End If

    End Function

    ''' <summary>Remove a data buffer from collection</summary>
    ''' <param name="iIndex">the index of data buffer to remove</param>
    Public Function RemoveAt(ByVal iIndex As Integer) As Boolean

        If m_colDataSets Is Nothing OrElse iIndex < 0 OrElse iIndex >= m_colDataSets.Count Then
            Return False
        Else
            m_colDataSets.RemoveAt(iIndex)
            Return True
        End If

    End Function

    ''' <summary>Empty the collection</summary>
    Public Sub Clear()

        If Not m_colDataSets Is Nothing Then m_colDataSets.Clear()

    End Sub

    ''' <summary>Get the data buffer at index</summary>
    ''' <param name="iIndex">The index to get</param>
    Public Default ReadOnly Property Item(ByVal iIndex As Integer) As DataSet
        Get
            ' An index out of range gives Nothing instead of an exception.
            If m_colDataSets Is Nothing OrElse iIndex < 0 OrElse iIndex >= m_colDataSets.Count Then
                Return Nothing
            Else
                Return CType(m_colDataSets.Item(iIndex), DataSet)
            End If
        End Get
    End Property

    ''' <summary>Count the number of objects in the list</summary>
    Public ReadOnly Property Count() As Integer Implements ICollection.Count
        Get
            If m_colDataSets Is Nothing Then
                Return 0
            Else
                Return m_colDataSets.Count
            End If
        End Get
    End Property

    ''' <summary>Search for a data buffer</summary>
    ''' <param name="dsBuf">the data buffer to find</param> 
    Public Function Contains(ByVal dsBuf As DataSet) As Boolean

        If m_colDataSets Is Nothing OrElse dsBuf Is Nothing Then
            Return False
        Else
            Return m_colDataSets.Contains(dsBuf)
        End If

    End Function

    ''' <summary>Search for a data buffer</summary>
    ''' <param name="iDataSetID">the data set id to search for</param>
    Public Function Contains(ByVal iDataSetID As Integer) As Boolean

        Return (IndexOf(iDataSetID) >= 0)

    End Function

    ''' <summary>Get the index of the specified data buffer</summary>
    ''' <param name="dsBuf">the data buffer</param>
    Public Function IndexOf(ByVal dsBuf As DataSet) As Integer

        If m_colDataSets Is Nothing OrElse dsBuf Is Nothing Then
            Return -1
        Else
            Return m_colDataSets.IndexOf(dsBuf)
        End If

    End Function

    ''' <summary>Get the index of the specified data set</summary>
    ''' <param name="iDataSetID">the data set id of data set</param>
    Public Function IndexOf(ByVal iDataSetID As Integer) As Integer

        ' Linear search returning the first set whose configuration has the ID; later sets with
        ' the same ID are never reached.
        For Index As Integer = 0 To Me.Count - 1
            Dim dsBuf As DataSet = Me.Item(Index)
            If dsBuf Is Nothing Then
                Continue For
            End If

            Dim cfgDataSet As ConfigDataSet = dsBuf.Config
            If cfgDataSet Is Nothing Then
                Continue For
            End If

            If iDataSetID = cfgDataSet.DataSetID Then
                Return Index
            End If
        Next

        Return -1
    End Function

    ''' <summary>Get the enumerator for the buffers in the collection</summary>
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements IEnumerable.GetEnumerator

        If m_colDataSets Is Nothing Then Return Nothing

        Return m_colDataSets.GetEnumerator

    End Function

    ''' <summary>Copy the buffers in the collection to an array</summary>
    Public Sub CopyTo(ByVal array As System.Array, ByVal iArrayIndex As Integer) Implements ICollection.CopyTo

        If m_colDataSets IsNot Nothing Then m_colDataSets.CopyTo(array, iArrayIndex)

    End Sub

    ''' <summary>Whether access to the collection is thread safe</summary>
    Public ReadOnly Property IsSynchronized() As Boolean Implements ICollection.IsSynchronized
        Get
            If m_colDataSets Is Nothing Then
                Return False
            Else
                ' The list made in the constructor is not a synchronized wrapper, so this reports
                ' False; code sharing the collection across threads locks SyncRoot itself.
                Return m_colDataSets.IsSynchronized
            End If
        End Get
    End Property

    ''' <summary>The object used to synchronize access to the collection</summary>
    Public ReadOnly Property SyncRoot() As Object Implements ICollection.SyncRoot
        Get
            If m_colDataSets Is Nothing Then
                Return Nothing
            Else
                Return m_colDataSets.SyncRoot
            End If
        End Get
    End Property

End Class
End Namespace
