' Holds a fixed list of Units values, filled once by the constructor and afterwards only read.
' Every member delegates to one ArrayList, checking it for Nothing first and otherwise returning
' an empty-collection answer: zero, False, Nothing or UnitTypes.None.
Namespace DataSets
	Public Class UnitCollection
		Implements ICollection

#Region " Private Members "

		Private m_lstUnits As ArrayList

#End Region

#Region " Constructor "

		''' <summary>
		''' With ParamArray, units can be passed one by one or as an array, and order is kept;
		''' New(a, b) gives Count 2, while New() gives an empty list.
		''' </summary>
		Public Sub New(ParamArray lstUnits As Units())
			m_lstUnits = New ArrayList

			m_lstUnits.AddRange(lstUnits)
		End Sub

#End Region

#Region " Public Methods "

		Default Public ReadOnly Property Item(ByVal iIndex As Integer) As Units
			Get
				Dim uReturnValue As Units

				If m_lstUnits Is Nothing Then
					uReturnValue = UnitTypes.None
				Else
					' The ArrayList indexer throws ArgumentOutOfRangeException for an index below
					' zero or at or past Count.
					uReturnValue = m_lstUnits(iIndex)
				End If

				Return uReturnValue
			End Get
		End Property

		ReadOnly Property Count() As Integer _
			Implements System.Collections.ICollection.Count
			Get
				Dim iReturnValue As Integer

				If m_lstUnits Is Nothing Then
					iReturnValue = 0
				Else
					iReturnValue = m_lstUnits.Count
				End If

				Return iReturnValue
			End Get
		End Property

		Public Overloads Function Contains(unit As Units) As Boolean
			Dim bReturnValue As Boolean

			If m_lstUnits Is Nothing Then
				bReturnValue = False
			Else
				' ArrayList.Contains compares items with Equals, so any matching value yields
				' True.
				bReturnValue = m_lstUnits.Contains(unit)
			End If

			Return bReturnValue
		End Function

		Public Function GetEnumerator() As System.Collections.IEnumerator _
			Implements System.Collections.IEnumerable.GetEnumerator
			Dim enumReturnValue As IEnumerator

			If m_lstUnits Is Nothing Then
				enumReturnValue = Nothing
			Else
				enumReturnValue = m_lstUnits.GetEnumerator
			End If

			Return enumReturnValue
		End Function

		''' <summary>
		''' Copies in list order into the target array, starting at iArrayIndex.
		''' </summary>
		Sub CopyTo(array As Array, iArrayIndex As Integer) _
			Implements System.Collections.ICollection.CopyTo
			If m_lstUnits Is Nothing Then
			Else
				m_lstUnits.CopyTo(array, iArrayIndex)
			End If

		End Sub

#End Region

#Region " Properties From ICollection "

		ReadOnly Property IsSynchronized() As Boolean _
			Implements System.Collections.ICollection.IsSynchronized
			Get
				Dim bReturnValue As Boolean

				If m_lstUnits Is Nothing Then
					bReturnValue = False
				Else
					bReturnValue = m_lstUnits.IsSynchronized
				End If

				Return bReturnValue
			End Get
		End Property

		ReadOnly Property SyncRoot() As Object _
			Implements System.Collections.ICollection.SyncRoot
			Get
				Dim objReturnValue As Object

				If m_lstUnits Is Nothing Then
					objReturnValue = Nothing
				Else
					objReturnValue = m_lstUnits.SyncRoot
				End If

				Return objReturnValue
			End Get
		End Property

#End Region

		''' <summary>
		''' Always True, since the class offers no way to add or remove units after construction.
		''' </summary>
		Public ReadOnly Property IsReadOnly As Boolean
			Get
				Return True
			End Get
		End Property
	End Class
End Namespace
