Namespace Viewing

''' <summary>
''' A double-ended queue that holds at most a fixed number of items. Pushing onto a full
''' queue drops the item at the other end.
''' </summary>
Public Class FixedDeque
  Implements System.Collections.ICollection

  Private m_lstItems As New LinkedList(Of Object)
  Private m_iCapacity As Integer

  Public Sub New(ByVal iCapacity As Integer)
    m_iCapacity = iCapacity
  End Sub

  Public ReadOnly Property Capacity As Integer
    Get
      Return m_iCapacity
    End Get
  End Property

  Public Sub PushFront(ByVal obj As Object)
    m_lstItems.AddFirst(obj)
    Do While m_lstItems.Count > m_iCapacity
      m_lstItems.RemoveLast()
    Loop
  End Sub

  ''' <summary>Removes and returns the front item; Nothing when the queue is empty.</summary>
  Public Function PopFront() As Object
    If m_lstItems.Count = 0 Then
      Return Nothing
    End If
    Dim obj As Object = m_lstItems.First.Value
    m_lstItems.RemoveFirst()
    Return obj
  End Function

  ''' <summary>Returns the front item without removing it; Nothing when the queue is empty.</summary>
  Public Function PeekFront() As Object
    If m_lstItems.Count = 0 Then
      Return Nothing
    End If
    Return m_lstItems.First.Value
  End Function

  Public Sub Clear()
    m_lstItems.Clear()
  End Sub

  Public ReadOnly Property Count As Integer Implements System.Collections.ICollection.Count
    Get
      Return m_lstItems.Count
    End Get
  End Property

  Public ReadOnly Property IsSynchronized As Boolean Implements System.Collections.ICollection.IsSynchronized
    Get
      Return False
    End Get
  End Property

  Public ReadOnly Property SyncRoot As Object Implements System.Collections.ICollection.SyncRoot
    Get
      Return Me
    End Get
  End Property

  Public Sub CopyTo(ByVal array As Array, ByVal index As Integer) Implements System.Collections.ICollection.CopyTo
    For Each obj As Object In m_lstItems
      array.SetValue(obj, index)
      index += 1
    Next
  End Sub

  Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
    Return m_lstItems.GetEnumerator()
  End Function

End Class

End Namespace
