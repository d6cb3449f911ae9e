' Holds state statuses keyed by their config key. It subscribes to each status's change event on
' Add, detaches on removal, and raises every change again as the collection's UpdatedStatus.
' GetStatusesOfType builds new collections that share the same status objects. Each filtered
' collection subscribes on its own, so one change is raised by the original collection and by
' every filtered collection that still holds that status.
Namespace Statuses
Public Class CurrentStateStatusCollection
  Implements IEnumerable(Of CurrentStateStatus)

  Public Event UpdatedStatus As EventHandler(Of EventArgsCurrentStateStatus)

  Private m_collection As New Dictionary(Of StatusKey, CurrentStateStatus)

  Public Sub Add(ByVal status As CurrentStateStatus)
    ' Nothing, a status with no config, or a duplicate key is dropped silently. The caller cannot
    ' tell whether the add happened.
    If status Is Nothing OrElse _
       status.Config Is Nothing OrElse _
       m_collection.ContainsKey(status.Config.Key) Then Exit Sub

    m_collection.Add(status.Config.Key, status)
    AddHandler status.UpdatedStatus, AddressOf CurrentStatus_UpdatedStatus
  End Sub
  Public Function Remove(ByVal status As CurrentStateStatus) As Boolean
    If status Is Nothing Then Return False
    If status.Config Is Nothing Then Return False
    Return RemoveByKey(status.Config.Key)
  End Function
  Public Function RemoveByKey(ByVal key As StatusKey) As Boolean
    ' The indexer yields Nothing for a Nothing key or an unknown key, and that case returns False.
    Dim status As CurrentStateStatus = Me(key)
    If status Is Nothing Then Return False

    ' The handler is detached before the entry is removed. The key is known to be present here, so
    ' the dictionary's result is True.
    RemoveHandler status.UpdatedStatus, AddressOf CurrentStatus_UpdatedStatus
    Return m_collection.Remove(key)
  End Function
  Public Sub Clear()
    ' Only handlers are detached and the dictionary emptied; no event reports the clear.
    For Each status As CurrentStateStatus In Me
      RemoveHandler status.UpdatedStatus, AddressOf CurrentStatus_UpdatedStatus
    Next
    m_collection.Clear()
  End Sub
  Public ReadOnly Default Property Item(ByVal key As StatusKey) As CurrentStateStatus
    Get
      Item = Nothing
      If key Is Nothing Then Exit Property

      m_collection.TryGetValue(key, Item)
    End Get
  End Property

  Public Function GetStatusesOfType(ByVal typeStatus As StatusType) _
                              As CurrentStateStatusCollection
    ' Items go through Add, so the new collection subscribes to the shared statuses itself.
    Dim statusCollection As New CurrentStateStatusCollection
    Dim currentStatus As CurrentStateStatus
    For Each currentStatus In Me
      ' Reading Config without a check relies on Add never storing a status whose config is
      ' Nothing.
      If currentStatus.Config.StatusType.Equals(typeStatus) Then
        statusCollection.Add(currentStatus)
      End If
    Next
    Return statusCollection
  End Function
  Public Function GetStatusesOfType(ByVal typeState As StateType) _
                              As CurrentStateStatusCollection
    Dim statusCollection As New CurrentStateStatusCollection
    Dim currentStatus As CurrentStateStatus
    For Each currentStatus In Me
      ' Same filter as above, but it compares the config's StateType instead of its StatusType.
      If currentStatus.Config.StateType.Equals(typeState) Then
        statusCollection.Add(currentStatus)
      End If
    Next
    Return statusCollection
  End Function

  Public ReadOnly Property Count As Integer
    Get
      Return m_collection.Count
    End Get
  End Property

  Public Function ContainsKey(ByVal key As StatusKey) As Boolean
    If key Is Nothing Then Return False

    Return m_collection.ContainsKey(key)
  End Function
  Public Function Contains(ByVal status As CurrentStateStatus) As Boolean
    ' Linear search by value; ContainsKey is the keyed lookup.
    Return m_collection.ContainsValue(status)
  End Function

  Public Function GetEnumerator() As IEnumerator(Of CurrentStateStatus) Implements IEnumerable(Of CurrentStateStatus).GetEnumerator
    Return CType(m_collection.Values.GetEnumerator(), IEnumerator(Of CurrentStateStatus))
  End Function

  Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
    Return Me.GetEnumerator()
  End Function

  Private Sub CurrentStatus_UpdatedStatus(ByVal sender As Object, _
                                          ByVal e As EventArgs)
    If sender Is Nothing Then Exit Sub
    RaiseEvent UpdatedStatus(Me, _
                             New EventArgsCurrentStateStatus(CType(sender, CurrentStateStatus)))
  End Sub
End Class
End Namespace
