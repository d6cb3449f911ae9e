' Stores configuration data tables in a hashtable keyed by DataTableID, so each ID holds at most
' one entry, and exposes them as a non-generic ICollection. Add raises AddingItem before it stores
' an entry and AddedItem after, and passes the same event args to both. Remove raises RemovedItem
' after it deletes an entry. RemoveByOwner removes entries through Remove, so it raises
' RemovedItem once for each entry it removes.
Option Explicit On
Option Strict On

Imports System.Collections


Namespace DataTables


	Public Class ConfigDataTableCollection
		Implements ICollection
		''' <summary>
		''' Maps a boxed Integer DataTableID to its ConfigDataTable. The 16 is only an initial
		''' capacity, and the table grows as needed.
		''' </summary>
		Private m_hashConfigs As New Hashtable(16)

		Public Event AddingItem As EventHandler(Of EventArgsDataTable)
		Public Event AddedItem As EventHandler(Of EventArgsDataTable)
		Public Event RemovedItem As EventHandler(Of EventArgsDataTable)


		''' <summary>
		''' Returns False and raises no events when cfg is Nothing or its ID is already present.
		''' </summary>
		Public Function Add(ByVal cfg As ConfigDataTable) As Boolean
			Dim eventargs As EventArgsDataTable

			If Not m_hashConfigs Is Nothing AndAlso Not cfg Is Nothing AndAlso Not Contains(cfg.DataTableID) Then
				eventargs = New EventArgsDataTable(cfg)
				RaiseEvent AddingItem(Me, eventargs)
				'make sure another thread didn't sneak in an add
				If Not Contains(cfg.DataTableID) Then
					m_hashConfigs.Add(cfg.DataTableID, cfg)
					RaiseEvent AddedItem(Me, eventargs)
					Return True
				End If
			End If
			Return False
		End Function


		Public Function Remove(ByVal iDataTableID As Integer) As Boolean
			' The indexer returns Nothing for an unknown ID, so a missing entry returns False and
			' raises no event.
			Dim cfg As ConfigDataTable = Me(iDataTableID)

			If cfg Is Nothing Then
				Return False
			Else
				m_hashConfigs.Remove(iDataTableID)
				RaiseEvent RemovedItem(Me, New EventArgsDataTable(cfg))
				Return True
			End If
		End Function


		''' <summary>
		''' Removing an entry while a For Each runs over the hashtable would invalidate its
		''' enumerator, so each match exits the loop and the scan starts again. With three tables
		''' owned by one owner, that makes four passes, and the last pass finds nothing. Returns
		''' True if at least one entry was removed.
		''' </summary>
		Public Function RemoveByOwner(ByVal iOwnerID As Integer) As Boolean
			Dim removing As Boolean = True
			Dim cfg As ConfigDataTable
			Dim fChanged As Boolean = False

			If m_hashConfigs Is Nothing Then
				Return False
			End If

			While removing
				removing = False
				For Each cfg In Me
					If Not cfg Is Nothing Then
						If iOwnerID = cfg.OwnerID Then
							Remove(cfg.DataTableID)
							fChanged = True
							removing = True
							Exit For
						End If
					End If
				Next
			End While
			Return fChanged
		End Function


		Default Public ReadOnly Property Item(ByVal iDataTableID As Integer) As ConfigDataTable
			Get
				If m_hashConfigs Is Nothing Then
					Return Nothing
				Else
					Return CType(m_hashConfigs(iDataTableID), ConfigDataTable)
				End If
			End Get
		End Property


		Public ReadOnly Property Count() As Integer Implements ICollection.Count
			Get
				If m_hashConfigs Is Nothing Then
					Return 0
				Else
					Return m_hashConfigs.Count
				End If
			End Get
		End Property


		''' <summary>
		''' Scans every entry, so the cost grows with the size of the whole collection, not with the
		''' owner's share.
		''' </summary>
		Public ReadOnly Property CountOwned(ByVal iOwnerID As Integer) As Integer
			Get
				Dim iCount As Integer = 0
				For Each cfg As ConfigDataTable In Me
					If Not cfg Is Nothing Then
						If iOwnerID = cfg.OwnerID Then
							iCount += 1
						End If
					End If
				Next
				Return iCount
			End Get
		End Property


		Public Function Contains(ByVal iDataTableID As Integer) As Boolean
			If m_hashConfigs Is Nothing Then
				Return False
			End If
			Return m_hashConfigs.Contains(iDataTableID)
		End Function


		''' <summary>
		''' Enumerates only the stored ConfigDataTable values, in hashtable order, which is not
		''' insertion order.
		''' </summary>
		Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
			If m_hashConfigs Is Nothing Then
				Return Nothing
			Else
				Return m_hashConfigs.Values.GetEnumerator()
			End If
		End Function


		Public Sub CopyTo(ByVal array As Array, ByVal iArrayIndex As Integer) Implements ICollection.CopyTo
			If Not m_hashConfigs Is Nothing Then
				m_hashConfigs.Values.CopyTo(array, iArrayIndex)
			End If
		End Sub


		Public ReadOnly Property IsSynchronized() As Boolean Implements ICollection.IsSynchronized
			Get
				If m_hashConfigs Is Nothing Then
					Return False
				Else
					Return m_hashConfigs.IsSynchronized
				End If
			End Get
		End Property


		Public ReadOnly Property SyncRoot() As Object Implements ICollection.SyncRoot
			Get
				If m_hashConfigs Is Nothing Then
					Return Nothing
				Else
					Return m_hashConfigs.SyncRoot
				End If
			End Get
		End Property


	End Class

End Namespace
