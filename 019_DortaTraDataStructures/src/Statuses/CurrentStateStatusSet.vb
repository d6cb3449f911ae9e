' Ordered set of state statuses that holds at most one status per StateType. A list keeps
' insertion order and index access, and a dictionary keyed by StateType gives direct lookup and
' enforces uniqueness. Add and Remove keep both containers in step and attach or detach the change
' handler. Changes are raised again as UpdatedStatus, and lookups by config key scan the list.
Namespace Statuses
Public Class CurrentStateStatusSet
  Implements IEnumerable(Of CurrentStateStatus)

  Public Event UpdatedStatus As EventHandler(Of EventArgsCurrentStatus)

  Private m_list As New List(Of CurrentStateStatus)
  Private m_dictionary As New Dictionary(Of StateType, CurrentStateStatus)

  Public Sub Add(ByVal status As CurrentStateStatus)
    ' A second status with an already present state type is rejected, even if its config key
    ' differs.
    If (status Is Nothing) OrElse _
       (status.Config Is Nothing) OrElse _
       ContainsType(status.Config.StateType) Then Exit Sub

    ' Both containers receive the same object. Remove and Clear depend on the list and the
    ' dictionary always holding the same statuses.
    m_list.Add(status)
    m_dictionary.Add(status.Config.StateType, status)
    AddHandler status.UpdatedStatus, AddressOf CurrentStatus_UpdatedStatus
  End Sub
  Public Function Remove(ByVal status As CurrentStateStatus) As Boolean
    If status Is Nothing Then Return False
    If status.Config Is Nothing Then Return False

    ' Removal from the list decides the return value; the dictionary entry for its StateType follows.
    If Not m_list.Remove(status) Then Return False

    m_dictionary.Remove(status.Config.StateType)
    RemoveHandler status.UpdatedStatus, AddressOf CurrentStatus_UpdatedStatus
    Return True
  End Function
  Public Function RemoveByType(ByVal typeState As StateType) As Boolean
    ' An unknown type gives Nothing from the indexer, and Remove returns False for Nothing.
    Return Me.Remove(Me(typeState))
  End Function
  Public Function RemoveByStatusKey(ByVal key As StatusKey) As Boolean
    If key Is Nothing Then Return False
    ' The method returns right after Remove, so the list is never changed while this enumeration
    ' goes on.
    For Each status As CurrentStateStatus In Me
      If status.Config.Key.Equals(key) Then
        Return Me.Remove(status)
      End If
    Next
    Return False
  End Function
  Public Sub Clear()
    ' Handlers are detached from the list. Because both containers hold the same objects, this
    ' covers every dictionary entry too.
    For Each status As CurrentStateStatus In m_list
      RemoveHandler status.UpdatedStatus, AddressOf CurrentStatus_UpdatedStatus
    Next
    m_list.Clear()
    m_dictionary.Clear()
  End Sub

  Public ReadOnly Default Property Item(ByVal typeState As StateType) As CurrentStateStatus
    Get
      Item = Nothing
      ' A type that is not present leaves Item as Nothing.
      m_dictionary.TryGetValue(typeState, Item)
    End Get
  End Property
  Public ReadOnly Default Property Item(ByVal iIndex As Integer) As CurrentStateStatus
    Get
      ' An index outside 0 to Count minus 1 makes the list throw ArgumentOutOfRangeException.
      Return m_list(iIndex)
    End Get
  End Property
  Public Function GetByStatusKey(ByVal key As StatusKey) As CurrentStateStatus
    If key Is Nothing Then Return Nothing
    For Each status As CurrentStateStatus In m_list
      If status.Config.Key.Equals(key) Then
        Return status
      End If
    Next
    Return Nothing
  End Function

  Public Function IndexOf(ByVal status As CurrentStateStatus) As Integer
    Return m_list.IndexOf(status)
  End Function
  Public Function IndexOfType(ByVal typeState As StateType) As Integer
    ' Add allows only one status per type, so this backward scan finds that status's position. For
    ' example, with the list [Alarm, Warning], IndexOfType(Warning) returns 1.
    For iIndex As Integer = m_list.Count - 1 To 0 Step -1
      If m_list(iIndex).Config.StateType.Equals(typeState) Then
        Return iIndex
      End If
    Next
    Return -1
  End Function
  Public ReadOnly Property Count As Integer
    Get
      Return m_list.Count
    End Get
  End Property
  Public Function ContainsStatusKey(ByVal key As StatusKey) As Boolean
    ' A Nothing key gives False, because GetByStatusKey returns Nothing for it.
    Return Me.GetByStatusKey(key) IsNot Nothing
  End Function
  Public Function ContainsType(ByVal typeState As StateType) As Boolean
    Return m_dictionary.ContainsKey(typeState)
  End Function
  Public Function Contains(ByVal status As CurrentStateStatus) As Boolean
    Return m_list.Contains(status)
  End Function

  Public Function GetEnumerator() As IEnumerator(Of CurrentStateStatus) Implements IEnumerable(Of CurrentStateStatus).GetEnumerator
    ' Enumerates in insertion order. Changing the set during a For Each makes the list enumerator
    ' throw InvalidOperationException.
    Return m_list.GetEnumerator
  End Function

  Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
    Return Me.GetEnumerator()
  End Function

  Private Sub CurrentStatus_UpdatedStatus(ByVal sender As Object, _
                                          ByVal e As EventArgs)
    If sender Is Nothing Then Exit Sub

    RaiseEvent UpdatedStatus(Me, _
                             New EventArgsCurrentStatus(CType(sender, CurrentStatus)))
  End Sub
End Class
End Namespace
