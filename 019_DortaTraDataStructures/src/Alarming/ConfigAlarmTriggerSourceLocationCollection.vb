Imports System
Imports System.Collections
Imports System.Collections.Generic

Namespace Alarming
    ''' <summary>
    ''' Defines a collection that holds alarm trigger sources keyed by location.
    ''' Prevents two entries for the same location.
    ''' </summary>
    Public Class ConfigAlarmTriggerSourceLocationCollection
        Implements ICollection, ICloneable
        'Constants (Private and Public)

        'Types and Events 
        Public Event AddingItem As EventHandler(Of EventArgsConfigAlarmTriggerSourceLocation)
        ''' <summary>
        ''' AddingItem fires before the list changes and AddedItem after it. RemovedItem fires once
        ''' per removed item. Clearing fires once for the whole list.
        ''' </summary>
        Public Event AddedItem As EventHandler(Of EventArgsConfigAlarmTriggerSourceLocation)
        Public Event RemovedItem As EventHandler(Of EventArgsConfigAlarmTriggerSourceLocation)
        Public Event Clearing As EventHandler(Of EventArgs)

        'Member Variables (private and Protected)
        ''' <summary>
        ''' Holds member collection of configs.
        ''' Lists can contain nothing i.e. count = 0 or be null.
        ''' </summary>
        Private m_colConfigs As ArrayList

        'Properties (Public, then Protected / Friend, and Private last)

        ''' <summary>
        ''' This is the pattern for declaring an enumerable and indexed list.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal iIndex As Integer) As ConfigAlarmTriggerSourceLocation
            Get

                ' With no list, or for any index outside 0 to Count - 1, the indexer returns
                ' Nothing instead of throwing, so callers must check the result.
                If (Me.m_colConfigs Is Nothing) Then
                    Return Nothing
                End If

                If (iIndex < 0) OrElse (iIndex >= Me.m_colConfigs.Count) Then
                    Return Nothing
                End If

                Return DirectCast(m_colConfigs(iIndex), ConfigAlarmTriggerSourceLocation)
            End Get
        End Property

        ''' <summary>
        ''' Returns the count of items in the collection.
        ''' Supported by Interface ICollection.
        ''' </summary>
        Public ReadOnly Property Count As Integer Implements ICollection.Count
            Get
                ' A collection without a list reports zero items rather than failing.
                If (Me.m_colConfigs Is Nothing) Then
                    Return 0
                End If

                Return Me.m_colConfigs.Count
            End Get
        End Property

        ''' <summary>
        ''' Returns true if the underlying collection is Synchronized. 
        ''' Supported by Interface ICollection.
        ''' </summary>
        Public ReadOnly Property IsSynchronized As Boolean Implements ICollection.IsSynchronized
            Get
                If (Me.m_colConfigs Is Nothing) Then
                    Return False
                End If

                Return Me.m_colConfigs.IsSynchronized
            End Get
        End Property

        ''' <summary>
        ''' Returns SyncRoot from underlying collection. 
        ''' Supported by Interface ICollection.
        ''' </summary>
        Public ReadOnly Property SyncRoot As Object Implements ICollection.SyncRoot
            Get
                ' Nothing here means there is no list to lock on, so callers that synchronize on
                ' SyncRoot must check for it.
                If (Me.m_colConfigs Is Nothing) Then
                    Return Nothing
                End If

                Return Me.m_colConfigs.SyncRoot
            End Get
        End Property

        '       Public Functions 
        Public Sub New()
            ' The default constructor always supplies a fresh list, so only the other constructor
            ' can leave the collection without one.
            Me.New(New ArrayList())
        End Sub

        ''' <summary>
        ''' Sets the member reference to the collection to that passed in.
        ''' </summary>
        ''' <param name="colConfigs">The list that holds the configs.</param>
        Public Sub New(ByVal colConfigs As ArrayList)
            ' The given list is kept by reference, not copied. Changes made through the caller's
            ' ArrayList reach this collection without the location duplicate check or any event.
            ' Passing Nothing leaves the collection without a list.
            If colConfigs IsNot Nothing Then
                Me.m_colConfigs = colConfigs
            End If
        End Sub

        ''' <summary>
        ''' Performs a deep clone of the collection.
        ''' Supported by Interface ICloneable.
        ''' </summary>
        Public Function Clone() As Object Implements ICloneable.Clone
            ' The copy starts with its own new list and with no event handlers attached.
            Dim colAlarmTrigSrc As ConfigAlarmTriggerSourceLocationCollection =
                    New ConfigAlarmTriggerSourceLocationCollection()
            Dim cfgAlarmTrigSrc As ConfigAlarmTriggerSourceLocation
            Dim itor As IEnumerator = Nothing

            If (colAlarmTrigSrc IsNot Nothing) Then
                Try
                    itor = Me.GetEnumerator()

                    While (itor IsNot Nothing) AndAlso (itor.MoveNext())
                        cfgAlarmTrigSrc = CType(itor.Current(), ConfigAlarmTriggerSourceLocation)

                        ' Null entries are skipped, so the copy can hold fewer items than Count.
                        If (cfgAlarmTrigSrc IsNot Nothing) Then
                            ' Each item is cloned through its own Clone and then added through
                            ' Add, so the location duplicate check applies again. Of two items
                            ' sharing a location ID, only the first is kept.
                            Call colAlarmTrigSrc.Add(CType(cfgAlarmTrigSrc.Clone(), ConfigAlarmTriggerSourceLocation))
                        End If
                    End While
                Finally
                    ' The enumerator is disposed only if it implements IDisposable.
                    If (TypeOf itor Is IDisposable) Then
                        CType(itor, IDisposable).Dispose()
                    End If
                End Try
            End If

            Return colAlarmTrigSrc
        End Function

        ''' <summary>
        ''' Adds a config to the collection.
        ''' Prevents duplicate item addition.
        ''' </summary>
        Public Function Add(ByVal cfg As ConfigAlarmTriggerSourceLocation) As Boolean
            Dim eaArgs As EventArgsConfigAlarmTriggerSourceLocation

            If (Me.m_colConfigs Is Nothing) OrElse (cfg Is Nothing) Then
                Return False
            End If

            ' Duplicates are judged by location ID, not by reference. For example, adding a second
            ' source for location 5 returns False and raises no event.
            If (Me.GetByLocationID(cfg.LocationID) IsNot Nothing) Then
                Return False
            End If

            eaArgs = New EventArgsConfigAlarmTriggerSourceLocation(cfg)
            ' Handlers of AddingItem still see the old Count. AddedItem receives the same args
            ' object.
            RaiseEvent AddingItem(Me, eaArgs)

            Call Me.m_colConfigs.Add(cfg)

            RaiseEvent AddedItem(Me, eaArgs)
            Return True
        End Function

        ''' <summary>
        ''' Removes a config form the collection.
        ''' </summary>
        Public Function Remove(ByVal cfg As ConfigAlarmTriggerSourceLocation) As Boolean

            If (Me.m_colConfigs Is Nothing) OrElse (cfg Is Nothing) Then
                Return False
            End If

            ' Membership uses ArrayList.Contains, which compares with Equals. Only the first
            ' matching entry is removed.
            If (Not Me.Contains(cfg)) Then
                Return False
            End If

            Call Me.m_colConfigs.Remove(cfg)
            ' The event is raised after removal and carries the object that was passed in.
            RaiseEvent RemovedItem(Me, New EventArgsConfigAlarmTriggerSourceLocation(cfg))
            Return True
        End Function

        ''' <summary>
        ''' Removes a config form the collection at the index provided.
        ''' </summary>
        Public Function RemoveAt(ByVal iIndex As Integer) As Boolean

            Dim cfg As ConfigAlarmTriggerSourceLocation

            If (Me.m_colConfigs Is Nothing) Then
                Return False
            End If

            If (iIndex < 0) OrElse (iIndex >= Me.m_colConfigs.Count) Then
                Return False
            End If

            ' The item is read before removal so the event can report it.
            cfg = CType(Me.m_colConfigs(iIndex), ConfigAlarmTriggerSourceLocation)

            Call Me.m_colConfigs.RemoveAt(iIndex)
            RaiseEvent RemovedItem(Me, New EventArgsConfigAlarmTriggerSourceLocation(cfg))
            Return True
        End Function

        ''' <summary>
        ''' Clears the underlying collection.
        ''' </summary>
        Public Sub Clear()
            If (Me.m_colConfigs IsNot Nothing) Then
                ' Clearing fires before the list is emptied, so handlers can still read the items.
                ' No RemovedItem event is raised for each item.
                RaiseEvent Clearing(Me, EventArgs.Empty)
                Call Me.m_colConfigs.Clear()
            End If
        End Sub

        ''' <summary>
        ''' Returns config with the given ID or null if not found
        ''' </summary>
        Public Function GetByID(ByVal iID As Integer) As ConfigAlarmTriggerSourceLocation
            If Me.m_colConfigs IsNot Nothing Then
                ' Each entry is cast to the location type as it is read, and null entries are
                ' skipped.
                For Each cfg As ConfigAlarmTriggerSourceLocation In m_colConfigs
                    If (cfg Is Nothing) Then
                        Continue For
                    End If

                    ' The first match wins. Add does not check IDs, so a later entry with the same
                    ' ID is never returned.
                    If (cfg.ID = iID) Then
                        Return cfg
                    End If
                Next
            End If

            Return Nothing
        End Function

        ''' <summary>
        ''' Returns config with the given location ID or null if not found
        ''' </summary>
        Public Function GetByLocationID(ByVal iLocationID As Integer) As ConfigAlarmTriggerSourceLocation
            If Me.m_colConfigs IsNot Nothing Then
                For Each cfg As ConfigAlarmTriggerSourceLocation In m_colConfigs
                    If (cfg Is Nothing) Then
                        Continue For
                    End If

                    ' This is the lookup Add uses to refuse a second source for the same location.
                    If (cfg.LocationID = iLocationID) Then
                        Return cfg
                    End If
                Next
            End If

            Return Nothing
        End Function

        ''' <summary>
        ''' Identifies if a given value exists in the collection.
        ''' </summary>
        Public Function Contains(ByVal cfg As ConfigAlarmTriggerSourceLocation) As Boolean

            If (Me.m_colConfigs Is Nothing) OrElse (cfg Is Nothing) Then
                Return False
            End If

            Return Me.m_colConfigs.Contains(cfg)
        End Function

        ''' <summary>
        ''' Returns the index of the config withing the collection.
        ''' </summary>
        Public Function IndexOf(ByVal cfg As ConfigAlarmTriggerSourceLocation) As Integer

            If (Me.m_colConfigs Is Nothing) OrElse (cfg Is Nothing) Then
                Return -1
            End If

            Return Me.m_colConfigs.IndexOf(cfg)
        End Function

        ''' <summary>
        ''' Provides standard enumerator support.
        ''' Supported by Interface IEnumerable.   
        ''' </summary>
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            ' Callers that enumerate must handle Nothing when the collection has no list.
            If (Me.m_colConfigs Is Nothing) Then
                Return Nothing
            End If

            Return Me.m_colConfigs.GetEnumerator()
        End Function

        ''' <summary>
        ''' Copies the underlying collection to the given array.
        ''' Supported by Interface ICollection.
        ''' </summary>
        Public Sub CopyTo(ByVal array As Array, ByVal iArrayIndex As Integer) Implements ICollection.CopyTo

            ' With no list, the target array is left untouched.
            If (Me.m_colConfigs Is Nothing) Then
                Return
            End If

            Call Me.m_colConfigs.CopyTo(array, iArrayIndex)
        End Sub

        ''' <summary>
        ''' Sorts the collection by location ID.
        ''' </summary>
        Public Sub Sort()
            If (Me.m_colConfigs Is Nothing) Then
                Return
            End If

            ' The sort runs in place, so indexes used by Item, IndexOf and RemoveAt change
            ' afterwards.
            Call Me.m_colConfigs.Sort(New SortByLocationID())
        End Sub

        ' 'Private Functions, 
        Private Class SortByLocationID
            Implements IComparer

            ''' <summary>
            ''' Orders by LocationID ascending, with null entries first.
            ''' </summary>
            Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer _
                Implements IComparer.Compare

                If (x Is Nothing) AndAlso (y Is Nothing) Then
                    Return 0
                End If

                ' A null y sorts before any non-null x, which places nulls at the front.
                If (y Is Nothing) Then
                    Return 1
                End If

                If (x Is Nothing) Then
                    Return -1
                End If

                ' Both arguments must be location sources, because CType throws for any other type
                ' in the list.
                Dim cfg As ConfigAlarmTriggerSourceLocation = CType(x, ConfigAlarmTriggerSourceLocation)
                Dim cfgNext As ConfigAlarmTriggerSourceLocation = CType(y, ConfigAlarmTriggerSourceLocation)
                ' Comparing the IDs rather than subtracting them avoids overflow. For example,
                ' Integer.MinValue minus 1 does not fit in an Integer.
                If (cfg.LocationID < cfgNext.LocationID) Then
                    Return -1
                ElseIf (cfg.LocationID > cfgNext.LocationID) Then
                    Return 1
                Else
                    ' ArrayList.Sort is not stable, so entries with equal location IDs may change
                    ' order. Add prevents such ties, so they can only come from a list passed to
                    ' the constructor.
                    Return 0
                End If
            End Function
        End Class
    End Class
End Namespace
