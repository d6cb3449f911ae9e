Namespace Maps
''' <summary>
''' Map items kept in a Hashtable keyed by each item's Guid ID. Enumeration yields the items in no
''' fixed order.
''' </summary>
Public Class ConfigMapItemCollection
    Implements ICollection, ICloneable
#Region "Member Variables"
    Private m_colConfigs As Hashtable
#End Region

#Region "Events"
    Public Event AddingItem As EventHandler(Of EventArgsConfigMapItem)
    Public Event AddedItem As EventHandler(Of EventArgsConfigMapItem)
    Public Event RemovedItem As EventHandler(Of EventArgsConfigMapItem)

    ''' <summary>
    ''' Clearing fires before the table is emptied, while the items are still present. Clear raises
    ''' no RemovedItem for each item.
    ''' </summary>
    Public Event Clearing As EventHandler(Of EventArgs)
#End Region

#Region "Constructors"
    Public Sub New()
        Me.New(New Hashtable())
    End Sub

    ''' <summary>
    ''' The given table is used as it is, not copied, so outside changes to it show through here.
    ''' With Nothing there is no table: Add, Remove and Contains return False and Count is 0.
    ''' </summary>
    Public Sub New(colConfigs As Hashtable)
        MyBase.new()

        If colConfigs IsNot Nothing Then
            m_colConfigs = colConfigs
        End If
    End Sub
#End Region

#Region "Clone Methods"
    ''' <summary>
    ''' Each item's own Clone is added to a fresh collection. Handlers attached to this collection's
    ''' events are not carried over to it.
    ''' </summary>
    Public Overloads Function Clone() As Object Implements ICloneable.Clone
        ' (1) Initialize
        Dim colConfigs As ConfigMapItemCollection = New ConfigMapItemCollection
        Dim cfgThis As ConfigMapItem

        ' (2) Clone all of our items
        If colConfigs IsNot Nothing Then
            For Each cfgThis In Me
                If cfgThis IsNot Nothing Then
                    colConfigs.Add(cfgThis.Clone)
                End If
            Next
        End If

        ' (3) Return our cloned configurations
        Return colConfigs
    End Function
#End Region

#Region "IConfigCollection Implementation"
    ' Adds new MapItem to the Collection
    Public Function Add(cfg As ConfigMapItem) As Boolean
        ' (0) Set our result
        Dim bSucceess As Boolean

        ' (1) Validate our member variables
        If m_colConfigs Is Nothing Then
            bSucceess = False
        ElseIf cfg Is Nothing Then
            bSucceess = False
        ElseIf Contains(cfg.ID) = True Then
            ' Duplicate IDs are refused here because Hashtable.Add throws ArgumentException on an
            ' existing key. Refused items raise no events.
            bSucceess = False
        Else
            ' (2) Initialize
            Dim objArgs As EventArgsConfigMapItem = New EventArgsConfigMapItem(cfg)

            ' (3) Fire our adding event
            RaiseEvent AddingItem(Me, objArgs)

            ' (4) Add the new guid / MapItem
            m_colConfigs.Add(cfg.ID, cfg)
            ' AddedItem receives the same args object as AddingItem. AddingItem ran before the
            ' item was stored, so its handlers could not find it by ID yet.
            RaiseEvent AddedItem(Me, objArgs)

            ' (5) Return Success
            bSucceess = True
        End If

        ' (6) Return our success
        Return bSucceess
    End Function

    ' Removes a MapItem by it's guidID
    Public Function Remove(guidMapItemID As Guid) As Boolean
        ' (0) Set our result
        Dim bSuccess As Boolean

        ' (1) Validate our member variable
        If m_colConfigs Is Nothing Then
            bSuccess = False
        Else
            ' (2) Find the MapItem
            Dim cfgMapItem As ConfigMapItem = Me(guidMapItemID)

            ' (3) If we couldn't find the MapItem, return failure
            If cfgMapItem Is Nothing Then
                bSuccess = False
            Else
                ' (4) Remove the item from our collection
                m_colConfigs.Remove(guidMapItemID)
                ' RemovedItem fires after the entry is gone and carries the item that was removed.
                RaiseEvent RemovedItem(Me, New EventArgsConfigMapItem(cfgMapItem))

                ' (5) Return success
                bSuccess = True
            End If
        End If

        ' (6) Return our success
        Return bSuccess
    End Function

    ' Clears the Collection
    Public Sub Clear()
        ' (1) Validate our member variable
        If m_colConfigs IsNot Nothing Then
            ' (2) Fire the Clearing event
            RaiseEvent Clearing(Me, EventArgs.Empty)

            ' (3) Clear our collection
            m_colConfigs.Clear()
        End If
    End Sub

    ' Retrieves a MapItem by its guidID
    Default Public ReadOnly Property Item(guidMapItemID As Guid) As ConfigMapItem
        Get
            ' (0) Set our result
            Dim cfgItem As ConfigMapItem

            ' (1) Validate our member variable
            If m_colConfigs Is Nothing Then
                ' With no table the result is Nothing. An absent ID also gives Nothing, since the
                ' Hashtable indexer returns Nothing for a missing key.
                cfgItem = Nothing
            Else
                ' (2) Get our item
                cfgItem = CType(m_colConfigs(guidMapItemID), ConfigMapItem)
            End If

            ' (3) Return our item
            Return cfgItem
        End Get
    End Property

    ' Returns the number of elements of the collection.
    Public ReadOnly Property Count() As Integer Implements ICollection.Count
        Get
            ' (0) Set our result
            Dim iCount As Integer

            ' (1) Validate our member variable
            If m_colConfigs Is Nothing Then
                iCount = 0
            Else
                iCount = m_colConfigs.Count
            End If

            ' (2) Return our count
            Return iCount
        End Get
    End Property

    ' Determine if we have any NEW configuration items
    Public Function HasNew() As Boolean
        Dim cfg As ConfigMapItem

        ' (1) Loop through all of our items
        For Each cfg In Me
            ' (2) Determine if we have a new item
            If cfg IsNot Nothing Then
                ' The loop stops at the first match. The order of items is not fixed, but the
                ' Boolean result does not depend on it.
                If cfg.IsNew = True Then
                    Return True
                End If
            End If
        Next

        ' (3) Return failure
        Return False
    End Function

    ' Determine if we have any MODIFIED configuration items
    Public Function HasModified() As Boolean
        Dim cfg As ConfigMapItem

        ' (1) Loop through all of our items
        For Each cfg In Me
            ' (2) Determine if we have a modified item
            If cfg IsNot Nothing Then
                If cfg.WasModified = True Then
                    Return True
                End If
            End If
        Next

        ' (3) Return failure
        Return False
    End Function

    ' Determine if we have any INVALID configuration items
    Public Function HasInvalid() As Boolean
        Dim cfg As ConfigMapItem

        ' (1) Loop through all of our items
        For Each cfg In Me
            ' (2) Determine if we have an invalid item
            If cfg IsNot Nothing Then
                If cfg.IsValid = False Then
                    Return True
                End If
            End If
        Next

        ' (3) Return failure
        Return False
    End Function

    ' Determine if we have a specific configuration item
    Public Function Contains(guidMapItemID As Guid) As Boolean
        ' (0) Set our result
        Dim bContains As Boolean

        ' (1) Validate our member variables
        If m_colConfigs Is Nothing Then
            bContains = False
        Else
            bContains = m_colConfigs.Contains(guidMapItemID)
        End If

        ' (2) Return our result
        Return bContains
    End Function

    ' Returns the list of settings
    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        ' (0) Set our result
        Dim objEnum As IEnumerator

        ' (1) Validate our member variable
        If m_colConfigs Is Nothing Then
            objEnum = (New Object() {}).GetEnumerator()
        Else
            ' (2) Return our results
            objEnum = m_colConfigs.Values.GetEnumerator
        End If

        ' (3) Return our enumararor
        Return objEnum
    End Function

    ''' <summary>
    ''' Makes this collection mirror colConfigs. Existing IDs get replaced by clones, unknown IDs
    ''' are cloned, marked IsNew and added, and IDs missing from colConfigs are removed.
    ''' </summary>
    Public Sub CopyFrom(colConfigs As ConfigMapItemCollection)
        ' (0) Validate our member variable
        If m_colConfigs IsNot Nothing AndAlso colConfigs IsNot Nothing Then
            ' (1) Add new configurations, or update old configurations from the list
            For Each cfgNew As ConfigMapItem In colConfigs
                ' (2) Validate our new configuration
                If cfgNew IsNot Nothing Then
                    ' (3) Find if we already have the setting
                    Dim cfgExisting As ConfigMapItem = Me(cfgNew.ID)

                    ' (4) Check for existing setting
                    If cfgExisting IsNot Nothing Then
                        ' (5) Replace the existing setting
                        m_colConfigs.Remove(cfgNew.ID)
                        ' Replacement goes straight to the table, so it raises no AddingItem,
                        ' AddedItem or RemovedItem, and IsNew is not forced on the replacement.
                        m_colConfigs.Add(cfgNew.ID, cfgNew.Clone)

                        ' (6) Go onto next setting
                        Continue For
                    End If

                    ' (6) Create a new setting
                    cfgExisting = cfgNew.Clone
                    If cfgExisting IsNot Nothing Then
                        ' Only items new to this collection are flagged IsNew. They go through
                        ' Add, so the adding events fire for them.
                        cfgExisting.IsNew = True
                        Add(cfgExisting)
                    End If
                End If
            Next

            ' (7) Delete improper keys
            Dim stkKeys As Stack = New Stack
            If stkKeys IsNot Nothing Then
                ' (8) Search for improper keys
                For Each cfgCurrent As ConfigMapItem In Me
                    ' (9) Validate our item, check to see if the current key is valid
                    If cfgCurrent IsNot Nothing AndAlso colConfigs.Contains(cfgCurrent.ID) = False Then
                        ' Keys are gathered first and removed after the loop, because removing
                        ' from a Hashtable while enumerating it throws InvalidOperationException.
                        stkKeys.Push(cfgCurrent.ID)
                    End If
                Next

                ' (10) Remove improper keys
                Do While stkKeys.Count > 0
                    ' Removal goes through Remove, so RemovedItem fires once for each dropped
                    ' item.
                    Remove(CType(stkKeys.Pop, Guid))
                Loop
            End If
        End If
    End Sub
#End Region

#Region "ICollection Implementation"
    ' Copies the elements of the Collection to the specified array
    Public Sub CopyTo(array As Array, iArrayIndex As Integer) Implements ICollection.CopyTo
        ' (1) Validate our member variable
        If m_colConfigs IsNot Nothing Then
            ' (2) Copy our elements
            m_colConfigs.CopyTo(array, iArrayIndex)
        End If
    End Sub

    ' Alerts if we should synchronize our object
    Public ReadOnly Property IsSynchronized() As Boolean Implements ICollection.IsSynchronized
        Get
            ' (0) Set our result
            Dim bSynchronized As Boolean

            ' (1) Validate our member variable
            If m_colConfigs Is Nothing Then
                bSynchronized = False
            Else
                ' (2) Return our result
                bSynchronized = m_colConfigs.IsSynchronized
            End If

            ' (2) Return our result
            Return bSynchronized
        End Get
    End Property

    ' Retrieves the object for synchronization
    Public ReadOnly Property SyncRoot() As Object Implements ICollection.SyncRoot
        Get
            ' (1) Validate our member variable
            If m_colConfigs Is Nothing Then
                Return Nothing
            End If

            ' (2) Return our root item for synchronization
            Return m_colConfigs.SyncRoot
        End Get
    End Property
#End Region
End Class
End Namespace
