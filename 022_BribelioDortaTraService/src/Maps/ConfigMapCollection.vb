' Stores map settings in a Hashtable keyed by MapID, so each ID is held at most once. Add raises
' AddingItem before it stores a map and AddedItem after. Remove raises RemovedItem once the entry
' is gone. Enumerating the collection yields ConfigMap values in no defined order. CountOwned and
' RemoveByOwner filter those values by OwnerID.
Option Explicit On
Option Strict On
Option Infer Off

Imports System.Collections
Imports DortaTra.Core

Namespace Maps
''' <summary>
''' A collection of Configuration for MAPS
''' </summary>
Public Class ConfigMapCollection
    Implements ICollection

#Region "Member Variables"

    ''' <summary>
    ''' The key is the MapID read when the map was added, and a later change to a map's MapID does
    ''' not move its entry.
    ''' </summary>
    Private m_hashConfigs As Hashtable = New Hashtable(16)

#End Region


#Region "Events"

    Public Event AddingItem As EventHandler(Of EventArgsConfigMap)
    Public Event AddedItem As EventHandler(Of EventArgsConfigMap)
    Public Event RemovedItem As EventHandler(Of EventArgsConfigMap)

#End Region


#Region "Public Methods"

    ''' <summary>
    ''' Returns False for Nothing or for an ID that is already present. Otherwise it returns True
    ''' and raises both events.
    ''' </summary>
    Public Function Add(ByVal cfg As ConfigMap) As Boolean
        If m_hashConfigs Is Nothing OrElse cfg Is Nothing Then
            Return False
        End If

        If Contains(cfg.MapID) Then
            Return False
        End If

        Dim e As New EventArgsConfigMap(cfg)
        RaiseEvent AddingItem(Me, e)

        ' Checked again because an AddingItem handler may have added a map under this ID, or
        ' changed this map's MapID, which makes Hashtable.Add below throw on a duplicate key.
        If Contains(cfg.MapID) Then
            Return False
        End If

        m_hashConfigs.Add(cfg.MapID, cfg)

        RaiseEvent AddedItem(Me, e)
        Return True
    End Function

    Public Function Remove(ByVal iMapID As Integer) As Boolean
        Dim cfg As ConfigMap = Me(iMapID)
        If cfg Is Nothing Then
            Return False
        End If

        m_hashConfigs.Remove(iMapID)
        ' Raised after the entry is gone, so handlers already see the collection without it.
        RaiseEvent RemovedItem(Me, New EventArgsConfigMap(cfg))

        Return True
    End Function

    Public Function RemoveByOwner(ByVal iOwnerID As Integer) As Boolean
        Dim bRemovedItem As Boolean = False
        If m_hashConfigs Is Nothing Then
            Return False
        End If

        Dim bRestartRequested As Boolean
        Dim cfg As ConfigMap
        Dim entry As DictionaryEntry
        ' Removing during a For Each invalidates the Hashtable enumerator, so every removal
        ' restarts the scan. The loop ends after one full pass that finds no map for the owner.
        Do
            bRestartRequested = False
            For Each entry In m_hashConfigs
                cfg = CType(entry.Value, ConfigMap)
                If cfg IsNot Nothing AndAlso iOwnerID = cfg.OwnerID Then
                    Remove(CInt(entry.Key))
                    bRemovedItem = True
                    bRestartRequested = True
                    Exit For '... since collection was modified, we need to restart the for-each
                End If
            Next
        Loop While bRestartRequested

        Return bRemovedItem
    End Function

    Default Public ReadOnly Property Item(ByVal iMapID As Integer) As ConfigMap
        Get
            ' Returns Nothing for an ID that is not present, because the Hashtable indexer does
            ' not throw on a missing key.
            Return If(m_hashConfigs Is Nothing, Nothing, CType(m_hashConfigs(iMapID), ConfigMap))
        End Get
    End Property


    Public ReadOnly Property Count() As Integer Implements ICollection.Count
        Get
            Return If(m_hashConfigs Is Nothing, 0, m_hashConfigs.Count)
        End Get
    End Property

    Public ReadOnly Property CountOwned(ByVal iOwnerID As Integer) As Integer
        Get
            Dim iCount As Integer = 0
            ' Enumerates through GetEnumerator, so each element is a map value and not a key/value
            ' pair.
            For Each cfg As ConfigMap In Me
                If cfg IsNot Nothing Then
                    If iOwnerID = cfg.OwnerID Then
                        iCount += 1
                    End If
                End If
            Next

            Return iCount
        End Get
    End Property

    Public Function Contains(ByVal iMapID As Integer) As Boolean
        If m_hashConfigs Is Nothing Then
            Return False
        End If

        Return m_hashConfigs.Contains(iMapID)
    End Function

    Public Function GetEnumerator() As System.Collections.IEnumerator Implements IEnumerable.GetEnumerator
        Return If(m_hashConfigs Is Nothing, Nothing, m_hashConfigs.Values.GetEnumerator)
    End Function

    Public Sub CopyTo(ByVal array As System.Array, ByVal iArrayIndex As Integer) Implements ICollection.CopyTo
        If m_hashConfigs IsNot Nothing Then
            m_hashConfigs.CopyTo(array, iArrayIndex)
        End If
    End Sub

    Public ReadOnly Property IsSynchronized() As Boolean Implements ICollection.IsSynchronized
        Get
            Return If(m_hashConfigs Is Nothing, False, m_hashConfigs.IsSynchronized)
        End Get
    End Property

    Public ReadOnly Property SyncRoot() As Object Implements ICollection.SyncRoot
        Get
            Return If(m_hashConfigs Is Nothing, Nothing, m_hashConfigs.SyncRoot)
        End Get
    End Property

#End Region

End Class
End Namespace
