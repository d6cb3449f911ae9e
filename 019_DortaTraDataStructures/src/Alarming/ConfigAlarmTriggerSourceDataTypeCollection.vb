Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports DortaTra.DataStructures.DataSets

Namespace Alarming
    ''' <summary>
    ''' Defines a collection that holds alarm trigger sources keyed by data type.
    ''' Prevents two entries for the same data type.
    ''' </summary>
    Public Class ConfigAlarmTriggerSourceDataTypeCollection
        Implements ICollection, ICloneable
        'Constants (Private and Public)

        'Types and Events 
        Public Event AddingItem As EventHandler(Of EventArgsConfigAlarmTriggerSourceDataType)
        ''' <summary>
        ''' AddingItem fires before the list changes and AddedItem after it. RemovedItem fires once
        ''' per removed item. Clearing fires once for the whole list.
        ''' </summary>
        Public Event AddedItem As EventHandler(Of EventArgsConfigAlarmTriggerSourceDataType)
        Public Event RemovedItem As EventHandler(Of EventArgsConfigAlarmTriggerSourceDataType)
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
        Default Public ReadOnly Property Item(ByVal iIndex As Integer) As ConfigAlarmTriggerSourceDataType
            Get
                ' With no list, or for any index outside 0 to Count - 1, the indexer returns
                ' Nothing instead of throwing, so callers must check the result.
                If m_colConfigs Is Nothing Then
                    Return Nothing
                End If

                If (iIndex < 0) OrElse (iIndex >= m_colConfigs.Count) Then
                    Return Nothing
                End If

                Return DirectCast(m_colConfigs(iIndex), ConfigAlarmTriggerSourceDataType)
            End Get
        End Property

        ''' <summary>
        ''' Returns the count of items in the collection.
        ''' Supported by Interface ICollection.
        ''' </summary>
        Public ReadOnly Property Count As Integer Implements ICollection.Count
            Get
                ' A collection without a list reports zero items rather than failing.
                If m_colConfigs Is Nothing Then
                    Return 0
                End If

                Return m_colConfigs.Count
            End Get
        End Property

        ''' <summary>
        ''' Returns true if the underlying collection is Synchronized. 
        ''' Supported by Interface ICollection.
        ''' </summary>
        Public ReadOnly Property IsSynchronized As Boolean Implements ICollection.IsSynchronized
            Get
                If (m_colConfigs Is Nothing) Then
                    Return False
                End If

                Return m_colConfigs.IsSynchronized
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
                If (m_colConfigs Is Nothing) Then
                    Return Nothing
                End If

                Return m_colConfigs.SyncRoot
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
            ' ArrayList reach this collection without the duplicate check or any event. Passing
            ' Nothing leaves the collection without a list, and members then return their empty
            ' results.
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
            Dim colAlarmTrigSrc As ConfigAlarmTriggerSourceDataTypeCollection = New ConfigAlarmTriggerSourceDataTypeCollection()
            Dim cfgAlarmTrigSrc As ConfigAlarmTriggerSourceDataType
            Dim itor As IEnumerator = Nothing

            If (colAlarmTrigSrc IsNot Nothing) Then
                Try
                    itor = Me.GetEnumerator()

                    While (itor IsNot Nothing AndAlso itor.MoveNext())
                        cfgAlarmTrigSrc = CType(itor.Current(), ConfigAlarmTriggerSourceDataType)

                        ' Null entries are skipped, so the copy can hold fewer items than Count.
                        If (cfgAlarmTrigSrc IsNot Nothing) Then
                            ' Each item is cloned through its own Clone and then added through
                            ' Add, so the data-type duplicate check applies again. Of two items
                            ' sharing a data type, only the first is kept.
                            Call colAlarmTrigSrc.Add(CType(cfgAlarmTrigSrc.Clone(), ConfigAlarmTriggerSourceDataType))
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
        Public Function Add(ByVal cfg As ConfigAlarmTriggerSourceDataType) As Boolean
            Dim eaArgs As EventArgsConfigAlarmTriggerSourceDataType

            If (m_colConfigs Is Nothing) OrElse (cfg Is Nothing) Then
                Return False
            End If

            ' Duplicates are judged by data type, not by reference. A different object whose data
            ' type is already present is refused, False is returned and no event is raised.
            If (GetByDataType(cfg.DataType) IsNot Nothing) Then
                Return False
            End If

            eaArgs = New EventArgsConfigAlarmTriggerSourceDataType(cfg)
            ' Handlers of AddingItem still see the old Count. AddedItem receives the same args
            ' object.
            RaiseEvent AddingItem(Me, eaArgs)

            Call m_colConfigs.Add(cfg)

            RaiseEvent AddedItem(Me, eaArgs)
            Return True
        End Function

        ''' <summary>
        ''' Removes a config form the collection.
        ''' </summary>
        Public Function Remove(ByVal cfg As ConfigAlarmTriggerSourceDataType) As Boolean
            If (m_colConfigs Is Nothing) OrElse (cfg Is Nothing) Then
                Return False
            End If

            ' Membership uses ArrayList.Contains, which compares with Equals. Only the first
            ' matching entry is removed.
            If (Not Contains(cfg)) Then
                Return False
            End If

            Call m_colConfigs.Remove(cfg)
            ' The event is raised after removal and carries the object that was passed in.
            RaiseEvent RemovedItem(Me, New EventArgsConfigAlarmTriggerSourceDataType(cfg))
            Return True
        End Function

        ''' <summary>
        ''' Removes a config form the collection at the index provided.
        ''' </summary>
        Public Function RemoveAt(ByVal iIndex As Integer) As Boolean
            Dim cfg As ConfigAlarmTriggerSourceDataType

            If (m_colConfigs Is Nothing) Then
                Return False
            End If

            If (iIndex < 0) OrElse (iIndex >= m_colConfigs.Count) Then
                Return False
            End If

            ' The item is read before removal so the event can report it.
            cfg = CType(m_colConfigs(iIndex), ConfigAlarmTriggerSourceDataType)

            Call m_colConfigs.RemoveAt(iIndex)
            RaiseEvent RemovedItem(Me, New EventArgsConfigAlarmTriggerSourceDataType(cfg))
            Return True
        End Function

        ''' <summary>
        ''' Clears the underlying collection.
        ''' </summary>
        Public Sub Clear()
            If (m_colConfigs IsNot Nothing) Then
                ' Clearing fires before the list is emptied, so handlers can still read the items.
                ' No RemovedItem event is raised for each item.
                RaiseEvent Clearing(Me, EventArgs.Empty)
                Call m_colConfigs.Clear()
            End If
        End Sub

        ''' <summary>
        ''' Returns config with the given ID or null if not found
        ''' </summary>
        Public Function GetByID(ByVal iID As Integer) As ConfigAlarmTriggerSourceDataType
            If m_colConfigs IsNot Nothing Then
                ' Each entry is cast to the config type as it is read, and null entries are
                ' skipped.
                For Each cfg As ConfigAlarmTriggerSourceDataType In m_colConfigs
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
        ''' Returns config with the given data type or null if not found
        ''' </summary>
        Public Function GetByDataType(ByVal typeData As DataType) As ConfigAlarmTriggerSourceDataType
            If (m_colConfigs IsNot Nothing) Then
                For Each cfg As ConfigAlarmTriggerSourceDataType In m_colConfigs
                    If (cfg Is Nothing) Then
                        Continue For
                    End If

                    ' Matching uses Equals on the data type, which is the same test Add uses to
                    ' refuse duplicates.
                    If cfg.DataType.Equals(typeData) Then
                        Return cfg
                    End If
                Next
            End If

            Return Nothing
        End Function

        ''' <summary>
        ''' Identifies if a given value exists in the collection.
        ''' </summary>
        Public Function Contains(ByVal cfg As ConfigAlarmTriggerSourceDataType) As Boolean
            If (m_colConfigs Is Nothing) OrElse (cfg Is Nothing) Then
                Return False
            End If

            Return m_colConfigs.Contains(cfg)
        End Function

        ''' <summary>
        ''' Returns the index of the config withing the collection.
        ''' </summary>
        Public Function IndexOf(ByVal cfg As ConfigAlarmTriggerSourceDataType) As Integer
            If (m_colConfigs Is Nothing) OrElse (cfg Is Nothing) Then
                Return -1
            End If

            Return m_colConfigs.IndexOf(cfg)
        End Function

        ''' <summary>
        ''' Sorts the underlying collection with the default comparer.
        ''' </summary>
        Public Sub Sort()
            If (m_colConfigs Is Nothing) Then
                Return
            End If

            ' Without a comparer, ArrayList.Sort orders by the items' own IComparable
            ' implementation. No key is supplied here, unlike the location collection.
            m_colConfigs.Sort()
        End Sub

        ''' <summary>
        ''' Provides standard enumerator support.
        ''' Supported by Interface IEnumerable.   
        ''' </summary>
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            ' Callers that enumerate must handle Nothing when the collection has no list.
            If (m_colConfigs Is Nothing) Then
                Return Nothing
            End If

            Return m_colConfigs.GetEnumerator()
        End Function

        ''' <summary>
        ''' Copies the underlying collection to the given array.
        ''' Supported by Interface ICollection.
        ''' </summary>
        Public Sub CopyTo(ByVal array As Array, ByVal iArrayIndex As Integer) Implements ICollection.CopyTo
            ' With no list, the target array is left untouched.
            If (m_colConfigs Is Nothing) Then
                Return
            End If

            Call m_colConfigs.CopyTo(array, iArrayIndex)
        End Sub
    End Class
End Namespace
