' Keeps composite statuses in a dictionary keyed by their config key and relays their change
' notifications to collection listeners. Add raises AddingItem before storing an item and
' AddedItem after it has subscribed to the item's UpdatedStatus. Removal detaches that handler and
' raises RemovedItem. Clear detaches every handler, raises Clearing while the items are still
' present, and then empties the dictionary. Each relayed change is raised again as UpdatedStatus,
' with the changed status wrapped in event args.
Namespace Statuses
Public Class CurrentCompositeStateStatusCollection(Of T As CurrentCompositeStateStatus)
  Implements IEnumerable(Of T)

  Public Event AddingItem As EventHandler(Of EventArgsCurrentCompositeStateStatus(Of T))
  Public Event AddedItem As EventHandler(Of EventArgsCurrentCompositeStateStatus(Of T))
  Public Event RemovedItem As EventHandler(Of EventArgsCurrentCompositeStateStatus(Of T))
  Public Event Clearing As EventHandler(Of EventArgs)
  Public Event UpdatedStatus As EventHandler(Of EventArgsCurrentCompositeStateStatus(Of T))

  Private m_collection As New Dictionary(Of StatusKey, T)

  Public Sub Add(ByVal status As T)
    ' A status with no config has no key, so it is ignored. A second status with an existing key
    ' is also ignored, so the first one added for a key stays, and no events are raised for the
    ' rejected one.
    If (status Is Nothing) OrElse (status.Config Is Nothing) Then Exit Sub
    If ContainsStatusKey(status.Config.Key) Then Exit Sub

    ' AddingItem and AddedItem share one args instance. AddingItem fires before the dictionary
    ' insert, so its handlers still see the old Count.
    Dim args As New EventArgsCurrentCompositeStateStatus(Of T)(status)
    RaiseEvent AddingItem(Me, args)
    m_collection.Add(status.Config.Key, status)
    ' This subscription is what lets item changes reach UpdatedStatus. Every removal path must
    ' detach the same handler, or removed items would keep raising events through this collection.
    AddHandler status.UpdatedStatus, AddressOf CurrentStatus_UpdatedStatus
    RaiseEvent AddedItem(Me, args)
  End Sub

  Public Function Remove(ByVal status As T) As Boolean
    If status Is Nothing Then Return False
    If status.Config Is Nothing Then Return False

    Return RemoveByStatusKey(status.Config.Key)
  End Function

  Public Function RemoveByStatusKey(ByVal key As StatusKey) As Boolean
    ' The indexer returns Nothing for a Nothing key or an unknown key, so both cases return False
    ' without changing anything.
    Dim status As T = Me(key)
    If status Is Nothing Then Return False

    m_collection.Remove(key)
    RemoveHandler status.UpdatedStatus, AddressOf CurrentStatus_UpdatedStatus
    RaiseEvent RemovedItem(Me, New EventArgsCurrentCompositeStateStatus(Of T)(status))
    Return True
  End Function
  Public Sub Clear()
    ' No RemovedItem is raised per item. Listeners to Clearing can still enumerate the items,
    ' because the dictionary is emptied only afterwards.
    For Each status As CurrentStatus In Me
      RemoveHandler status.UpdatedStatus, AddressOf CurrentStatus_UpdatedStatus
    Next
    RaiseEvent Clearing(Me, EventArgs.Empty)
    m_collection.Clear()
  End Sub

  Public ReadOnly Default Property Item(ByVal key As StatusKey) As T
    Get
      Item = Nothing
      If key Is Nothing Then Exit Property

      ' When the key is missing, TryGetValue sets Item to the default for T, which is Nothing.
      m_collection.TryGetValue(key, Item)
    End Get
  End Property

  Public ReadOnly Property Count As Integer
    Get
      Return m_collection.Count
    End Get
  End Property

  Public Function ContainsStatusKey(ByVal key As StatusKey) As Boolean
    If key Is Nothing Then Return False

    Return m_collection.ContainsKey(key)
  End Function
  Public Function Contains(ByVal status As T) As Boolean
    ' This matches by value through a linear scan, unlike the keyed lookup in ContainsStatusKey.
    Return m_collection.ContainsValue(status)
  End Function

  Public Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
    Return CType(m_collection.Values.GetEnumerator(), IEnumerator(Of T))
  End Function

  Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
    Return Me.GetEnumerator()
  End Function

  Private Sub CurrentStatus_UpdatedStatus(ByVal sender As Object, _
                                          ByVal e As EventArgs)
    If sender Is Nothing Then Exit Sub

    ' The sender is the status whose handler was attached in Add, so it is passed on as the item
    ' that changed.
    RaiseEvent UpdatedStatus(Me, New EventArgsCurrentCompositeStateStatus(Of T)(CType(sender, T)))
  End Sub


End Class
End Namespace
