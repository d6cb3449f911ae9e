' Holds ConfigGraph objects in a Hashtable keyed by GraphID, so each ID maps to at most one
' config. Add, Remove and RemoveByOwner raise events around each change so listeners can follow
' the contents. Lookups by ID go straight to the table, while owner-based queries scan every
' stored value. Enumeration, CopyTo and the ICollection members all pass through to the table's
' values.
Imports System.Collections
Imports DortaTra.DataStructures


Namespace Graphs
Public Class GraphCollection
    Implements System.Collections.ICollection, IEnumerable

#Region "Ctor"

    Public Sub New()

    End Sub

#End Region 'Ctor

#Region "Members"

    Private m_hashConfigs As New Hashtable(16)

    Public Event AddingItem As EventHandler(Of EventArgsGraph)
    Public Event AddedItem As EventHandler(Of EventArgsGraph)
    Public Event RemovedItem As EventHandler(Of EventArgsGraph)

    ''' <summary>
    ''' Returns False rather than throwing when the config is Nothing or its GraphID is already
    ''' stored, so callers must check the result to know whether it was added.
    ''' </summary>
    Public Function Add(ByVal cfg As ConfigGraph) As Boolean
        If m_hashConfigs Is Nothing OrElse cfg Is Nothing Then Return False
        If Me.Contains(cfg.GraphID) Then Return False 'config is already in collection
        Dim argsItem As New EventArgsGraph(cfg)
        ' The same argsItem instance goes to both AddingItem and AddedItem, so handlers receive
        ' the one object for both events.
        RaiseEvent AddingItem(Me, argsItem)
        ' Checked again because an AddingItem handler may itself add a config with this GraphID,
        ' and Hashtable.Add would then throw on the duplicate key.
        If Me.Contains(cfg.GraphID) Then Return False 'config is already in collection
        m_hashConfigs.Add(cfg.GraphID, cfg)
        RaiseEvent AddedItem(Me, argsItem)
        Return True
    End Function
    Public Function Remove(ByVal iGraphID As Integer) As Boolean
        ' Hashtable returns Nothing for a missing key, so an unknown ID ends here with False and
        ' raises no event.
        Dim itemNeedsRemoval As ConfigGraph = Me.Item(iGraphID)
        If itemNeedsRemoval Is Nothing Then Return False
        m_hashConfigs.Remove(iGraphID)
        ' Raised after removal, so handlers already see the collection without the item but still
        ' get the removed config in the event args.
        RaiseEvent RemovedItem(Me, New EventArgsGraph(itemNeedsRemoval))
        Return True
    End Function
    ''' <summary>
    ''' Removing from the Hashtable while enumerating it would break the enumerator, so each pass
    ''' removes one match and restarts the scan. With three configs for the owner this takes four
    ''' passes, and the last pass finds nothing and ends the loop.
    ''' </summary>
    Public Function RemoveByOwner(ByVal iOwnerID As Integer) As Boolean
        Dim bRemovedSomething As Boolean = False
        If m_hashConfigs Is Nothing Then Return False
        Dim bItemCollectionChanged As Boolean
        Dim configItem As ConfigGraph
        Do
            bItemCollectionChanged = False
            For Each configItem In Me
                If configItem Is Nothing Then Continue For
                If iOwnerID = configItem.OwnerID Then
                    Me.Remove(configItem.GraphID)
                    bRemovedSomething = True
                    bItemCollectionChanged = True
                    Exit For
                End If
            Next configItem
        Loop While bItemCollectionChanged
        Return bRemovedSomething
    End Function
    Default Public ReadOnly Property Item(ByVal iGraphID As Integer) As ConfigGraph
        Get
            If m_hashConfigs Is Nothing Then Return Nothing
            Return DirectCast(m_hashConfigs.Item(iGraphID), ConfigGraph)
        End Get
    End Property
    Public ReadOnly Property Count() As Integer Implements System.Collections.ICollection.Count
        Get
            If m_hashConfigs Is Nothing Then Return 0
            Return m_hashConfigs.Count
        End Get
    End Property
    ''' <summary>
    ''' Counted by a full scan of the values on every call, so the cost grows with the collection
    ''' size.
    ''' </summary>
    Public ReadOnly Property CountOwned(ByVal iOwnerID As Integer) As Integer
        Get
            Dim iOwnedItemCount As Integer = 0
            Dim cfgItem As ConfigGraph
            For Each cfgItem In Me
                If cfgItem Is Nothing Then Continue For
                If iOwnerID = cfgItem.OwnerID Then iOwnedItemCount += 1
            Next cfgItem
            Return iOwnedItemCount
        End Get
    End Property
    Public Function Contains(ByVal iGraphID As Integer) As Boolean
        If m_hashConfigs Is Nothing Then Return False
        Return m_hashConfigs.Contains(iGraphID)
    End Function

#End Region 'Members

#Region "Enumeration"

    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        If m_hashConfigs Is Nothing Then Return Nothing
        ' Hashtable values come back in hash order, not in the order they were added.
        Return m_hashConfigs.Values.GetEnumerator()
    End Function

#End Region 'Enumeration

#Region "ICollection"

    Public Sub CopyTo(ByVal array As System.Array, ByVal iArrayIndex As Integer) Implements System.Collections.ICollection.CopyTo
        If m_hashConfigs Is Nothing Then Return
        m_hashConfigs.Values.CopyTo(array, iArrayIndex)
    End Sub
    Public ReadOnly Property IsSynchronized() As Boolean Implements System.Collections.ICollection.IsSynchronized
        Get
            If m_hashConfigs Is Nothing Then Return False
            Return m_hashConfigs.IsSynchronized
        End Get
    End Property
    Public ReadOnly Property SyncRoot() As Object Implements System.Collections.ICollection.SyncRoot
        Get
            If m_hashConfigs Is Nothing Then Return Nothing
            Return m_hashConfigs.SyncRoot
        End Get
    End Property

#End Region 'ICollection

End Class
End Namespace
