Namespace Instrumentation.Drivers
    ''' <summary>
    ''' FIFO list of drivers that refuses duplicate DriverIDs. Events are raised after each add or
    ''' removal, so handlers already see the changed list.
    ''' </summary>
    Public Class DriverQueue
        Implements ICollection

        ''' <summary>
        ''' Only assigned in the constructor, so after construction it is never Nothing; the Nothing
        ''' checks below guard only that state.
        ''' </summary>
        Private m_colDrivers As ArrayList

#Region "EventArgs ------------------------- --------------------------"
        Public Event AddedItem As EventHandler(Of EventArgsDriver)
        Public Event RemovedItem As EventHandler(Of EventArgsDriver)
        Public Event ClearingItems As EventHandler(Of EventArgs)
        Public Event ClearedItems As EventHandler(Of EventArgs)
#End Region

#Region "Initialization ------------------- --------------------------"
        Public Sub New()
            m_colDrivers = New ArrayList()
        End Sub
#End Region

#Region "Access to Data ------------------- --------------------------"
        ''' <summary>
        ''' Add a configuration item to the end of the collection.
        ''' Add Driver to the collection unless it is a duplicate (drv.DriverID is a duplicate of
        ''' a driver owned by this collection).
        ''' </summary>
        ''' <param name="drv">Driver to add to collection</param>
        ''' <returns>True if Driver successfully pushed, otherwise false.</returns>
        ''' <remarks>If Push is successful, the AddedItem event is raised.</remarks>
        Public Function Push(ByVal drv As Driver) As Boolean
            ' Every failed check returns False without raising AddedItem.
            If (m_colDrivers Is Nothing Or drv Is Nothing) Then
                Return (False)
            End If

            ' A driver whose type ID is zero is refused. A DriverType left at its default value
            ' also holds zero, so it is refused too.
            If (drv.DriverType.ID = 0) Then
                Return (False)
            End If

            ' Duplicate check by DriverID, using a linear search. This keeps IDs unique, which
            ' Remove and RemoveAt rely on.
            If (Not (GetByDriverID(drv.DriverID) Is Nothing)) Then
                Return (False)
            End If

            m_colDrivers.Add(drv)
            RaiseEvent AddedItem(Me, New EventArgsDriver(drv))
            Return (True)
        End Function

        ''' <summary>
        ''' Remove the first in driver of the collection and return it.
        ''' </summary>
        ''' <returns>The dequeued driver. Null if there are no driver in the queue.</returns>
        ''' <remarks>If Pop is successful, the RemovedItem event is raised.</remarks>
        Public Function Pop() As Driver
            If (m_colDrivers Is Nothing) Then
                Return (Nothing)
            End If

            ' An empty queue gives Nothing rather than an exception.
            If (m_colDrivers.Count <= 0) Then
                Return (Nothing)
            End If

            Dim drv As Driver = CType(m_colDrivers(0), Driver)
            ' Removing index 0 shifts every remaining item down one, so each Pop costs time in
            ' proportion to the count.
            m_colDrivers.RemoveAt(0)
            RaiseEvent RemovedItem(Me, New EventArgsDriver(drv))
            Return (drv)
        End Function

        ''' <summary>
        ''' Remove the driver specified by iDriverID from the collection.
        ''' </summary>
        ''' <param name="iDriverID">DriverID to remove.</param>
        ''' <returns>Returns true if item was removed. Returns false otherwise.</returns>
        ''' <remarks>If Remove is successful, the RemovedItem event is raised.</remarks>
        Public Function Remove(ByVal iDriverID As Integer) As Boolean
            ' The lookup is by ID, so the driver holding that ID is removed wherever it sits in
            ' the queue.
            Dim drv As Driver = GetByDriverID(iDriverID)
            If (drv Is Nothing) Then
                Return (False)
            End If

            m_colDrivers.Remove(drv)
            RaiseEvent RemovedItem(Me, New EventArgsDriver(drv))
            Return (True)
        End Function

        ''' <summary>
        ''' Remove item at the specified index.
        ''' </summary>
        ''' <param name="iIndex">Index of item to remove.</param>
        ''' <returns>Returns true if item was removed. Returns false otherwise.</returns>
        ''' <remarks>If RemoveAt is successful, the RemovedItem event is raised.</remarks>
        Public Function RemoveAt(ByVal iIndex As Integer) As Boolean
            ' The indexer gives Nothing for an out-of-range index, so this returns False instead
            ' of throwing.
            Dim drv As Driver = Me(iIndex)
            If (drv Is Nothing) Then
                Return (False)
            End If

            ' Goes through Remove so that RemovedItem is raised exactly once, from one place.
            Return (Remove(drv.DriverID))
        End Function

        ''' <summary>
        ''' Clear the collection and raise the ClearingItems event prior to clearing and raise
        ''' the ClearedItems event after collection is cleared.
        ''' </summary>
        Public Sub Clear()
            If (m_colDrivers Is Nothing) Then
                Exit Sub
            End If

            ' Raised before clearing so handlers can still read the drivers. No RemovedItem is
            ' raised for each driver.
            RaiseEvent ClearingItems(Me, EventArgs.Empty)
            m_colDrivers.Clear()
            RaiseEvent ClearedItems(Me, EventArgs.Empty)
        End Sub
#End Region

#Region "Access to Data - Indexed Collection ---------------- --------------------------"
        ''' <summary>Top of queue.</summary>
        Public ReadOnly Property Top() As Driver
            Get
                ' Nothing when the queue is empty; Top does not remove the driver.
                Return (Me(0))
            End Get
        End Property

        ''' <summary>Returns item at specified index from the collection.</summary>
        ''' <remarks>Returns null if iIndex out of range.</remarks>
        Default Public ReadOnly Property Item(ByVal iIndex As Integer) As Driver
            Get
                If (m_colDrivers Is Nothing) Then
                    Return (Nothing)
                End If

                If (iIndex < 0 OrElse iIndex >= m_colDrivers.Count) Then
                    Return (Nothing)
                End If

                Return (CType(m_colDrivers(iIndex), Driver))
            End Get
        End Property

        ''' <summary>Gets the config driver associated with the specified ID.</summary>
        ''' <param name="iDriverID">ID of config to get.</param>
        ''' <returns>Returns config driver or null if it doesn't exist.</returns>
        Public Function GetByDriverID(ByVal iDriverID As Integer) As Driver
            If (m_colDrivers Is Nothing) Then
                Return (Nothing)
            End If

            ' Nothing entries are skipped.
            For Each drv As Driver In Me
                If Not (drv Is Nothing) Then
                    If (drv.DriverID = iDriverID) Then
                        Return (drv)
                    End If
                End If
            Next

            Return (Nothing)
        End Function
#End Region

#Region "Access to Data - Standard Collection Interface  ---------------- --------------------------"
        ''' <summary>Gets number of items in collection.</summary>
        Public ReadOnly Property Count() As Integer Implements ICollection.Count
            Get
                If (m_colDrivers Is Nothing) Then
                    Return (0)
                End If

                Return (m_colDrivers.Count)
            End Get
        End Property

        ''' <summary>Determines if collection contains the given driver.</summary>
        Public Function Contains(ByVal drv As Driver) As Boolean
            If (m_colDrivers Is Nothing) Then
                Return (False)
            End If

            ' Compares with the driver's Equals, not by DriverID; GetByDriverID is the ID-based
            ' lookup.
            Return (m_colDrivers.Contains(drv))
        End Function

        ''' <summary>Determines where the given driver is in the collection.</summary>
        Public Function IndexOf(ByVal drv As Driver) As Integer
            If (m_colDrivers Is Nothing) Then
                Return (-1)
            End If

            Return (m_colDrivers.IndexOf(drv))
        End Function


        ''' <summary>Gets enumerator to collection.</summary>
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            If (m_colDrivers Is Nothing) Then
                Return (Nothing)
            End If

            Return (m_colDrivers.GetEnumerator())
        End Function

        ''' <summary>
        ''' Copy all the elements of the current one-dimensional array to the specified
        ''' one-dimensional array starting at the specified destination array index.
        ''' </summary>
        ''' <param name="array">Array to copy to</param>
        ''' <param name="iArrayIndex">Index of array to begin copy.</param>
        Public Sub CopyTo(ByVal array As Array, ByVal iArrayIndex As Integer) Implements ICollection.CopyTo
            If (m_colDrivers Is Nothing) Then
                Exit Sub
            End If

            ' Copies references in queue order. ArrayList.CopyTo throws if the array is too small
            ' or of an incompatible type.
            m_colDrivers.CopyTo(array, iArrayIndex)
        End Sub

        ''' <summary>Returns true for synchronized, false otherwise.</summary>
        Public ReadOnly Property IsSynchronized() As Boolean Implements ICollection.IsSynchronized
            Get
                If (m_colDrivers Is Nothing) Then
                    Return (False)
                End If

                Return (m_colDrivers.IsSynchronized)
            End Get
        End Property

        ''' <summary>Gets the object to use for synchronized access.</summary>
        Public ReadOnly Property SyncRoot() As Object Implements ICollection.SyncRoot
            Get
                If (m_colDrivers Is Nothing) Then
                    Return (Nothing)
                End If

                Return (m_colDrivers.SyncRoot)
            End Get
        End Property

#End Region
    End Class
End Namespace
