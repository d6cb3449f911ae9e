' Models a driver's configuration as a ConfigDriver that owns a keyed set of ConfigDriverParam
' entries, with change tracking through the WasModified and IsNew flags of the Config base. The
' driver listens to its parameter collection: each added parameter is stamped with the driver's
' ID, and each removed or cleared one is recorded in RemovedParameters and marks the driver
' modified. Changing DriverID pushes the new ID down into the current parameters. CopyFrom brings
' one parameter collection in line with another by updating, adding and removing entries, and
' Clone uses it to give the copy collections of its own.
Namespace Instrumentation.Drivers
Public Class ConfigDriver
	Inherits DortaTra.Core.Config

	Public Sub New()
		MyBase.New()
	End Sub

	Public Overrides Function Clone() As Object
		' MemberwiseClone leaves the copy sharing both parameter collections with the original.
		' For that reason each collection is replaced with a fresh one filled by CopyFrom.
		Dim clonedConfigDriver As ConfigDriver = CType(MyBase.MemberwiseClone(), ConfigDriver)
		If clonedConfigDriver Is Nothing Then
			Return Nothing
		End If

		'// Unpack object into existing variable
		clonedConfigDriver.m_colParams = New ConfigDriverParamCollection
		' Assigning the WithEvents field wires the clone's own handlers to the new collection.
		' CopyFrom's AddedItem events then stamp each copied parameter with the clone's DriverID,
		' and the copies arrive as clones marked IsNew.
		If (m_colParams IsNot Nothing) AndAlso (clonedConfigDriver.m_colParams IsNot Nothing) Then
			clonedConfigDriver.m_colParams.CopyFrom(m_colParams)
		End If

		' The removed list is not WithEvents, so filling it raises nothing that the driver
		' handles.
		clonedConfigDriver.m_colParamsRemoved = New ConfigDriverParamCollection
		If (m_colParamsRemoved IsNot Nothing) AndAlso (clonedConfigDriver.m_colParamsRemoved IsNot Nothing) Then
			clonedConfigDriver.m_colParamsRemoved.CopyFrom(m_colParamsRemoved)
		End If

		Return clonedConfigDriver
	End Function


	Public Const InvalidDriverID As Integer = -1
	Private m_iDriverID As Integer = InvalidDriverID
	Public Property DriverID() As Integer
		Get
			Return m_iDriverID
		End Get
		Set(ByVal Value As Integer)
			' An unchanged ID returns early, leaving WasModified and the parameters untouched.
			If Value = m_iDriverID Then Exit Property

			m_iDriverID = Value
			Me.WasModified = True

			'// Force children node to also update values
			If m_colParams IsNot Nothing Then
				Dim cfgParam As ConfigDriverParam
				' Each parameter's own DriverID setter marks that parameter modified only if its
				' ID actually changes.
				For Each cfgParam In m_colParams
					If cfgParam IsNot Nothing Then cfgParam.DriverID = m_iDriverID
				Next
			End If
		End Set
	End Property

	Private m_typeDriver As DriverType = New DriverType(DriverTypeID.None)
	Public Property DriverType() As DriverType
		Get
			Return m_typeDriver
		End Get
		Set(ByVal Value As DriverType)
			' An equal type returns early, so WasModified is set only on a real change.
			If m_typeDriver.Equals(Value) Then Exit Property

			m_typeDriver = Value
			Me.WasModified = True
		End Set
	End Property

	Private m_bIsShared As Boolean = False
	Public Property [Shared]() As Boolean
		Get
			Return m_bIsShared
		End Get
		Set(ByVal Value As Boolean)
			If Not (m_bIsShared = Value) Then
				m_bIsShared = Value
				Me.WasModified = True
			End If
		End Set
	End Property


	''' <summary>
	''' WithEvents binds the three m_colParams handlers below. Replacing this field, as Clone does,
	''' moves the handlers to the new collection.
	''' </summary>
	Private WithEvents m_colParams As New ConfigDriverParamCollection
	Public ReadOnly Property Parameters() As ConfigDriverParamCollection
		Get
			Return m_colParams
		End Get
	End Property

	''' <summary>
	''' Add refuses a key already present, so a key removed twice keeps its first removed instance
	''' here.
	''' </summary>
	Private m_colParamsRemoved As New ConfigDriverParamCollection
	Public ReadOnly Property RemovedParameters() As ConfigDriverParamCollection
		Get
			Return m_colParamsRemoved
		End Get
	End Property


	'// Handle events
	Private Sub m_colParams_AddedItem(ByVal sender As Object, ByVal e As EventArgsConfigDriverParam) Handles m_colParams.AddedItem
		If (e IsNot Nothing) AndAlso (e.DriverParam IsNot Nothing) Then
			' Ties every parameter entering the collection to this driver, whatever DriverID it
			' was built with.
			e.DriverParam.DriverID = m_iDriverID
		End If
	End Sub

	Private Sub m_colParams_RemovedItem(ByVal sender As Object, ByVal e As EventArgsConfigDriverParam) Handles m_colParams.RemovedItem
		'// Add item to removed list for refresh
		If (e IsNot Nothing) AndAlso (m_colParamsRemoved IsNot Nothing) AndAlso (e.DriverParam IsNot Nothing) Then
			m_colParamsRemoved.Add(e.DriverParam)
			Me.WasModified = True
		End If
	End Sub

	Private Sub m_colParams_ClearingItems(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_colParams.ClearingItems
		' ClearingItems fires before the table is emptied, so the sender still holds every
		' parameter. Each one is routed through the removal handler, which adds it to the removed
		' list and marks the driver modified.
		If (sender IsNot Nothing) AndAlso (TypeOf sender Is ConfigDriverParamCollection) Then
			Dim cfgParam As ConfigDriverParam
			For Each cfgParam In CType(sender, ConfigDriverParamCollection)
				m_colParams_RemovedItem(sender, New EventArgsConfigDriverParam(cfgParam))
			Next cfgParam
		End If
	End Sub
End Class	'// ConfigDriver

Public Class ConfigDriverParam
	Inherits DortaTra.Core.Config

	Public Sub New(ByVal sKey As String)
		' A key-only parameter starts with ID 0, driver ID 0 and an empty value.
		Me.New(0, 0, sKey, String.Empty)
	End Sub

	Public Sub New(ByVal iParamID As Integer, ByVal iDriverID As Integer, ByVal sKey As String, ByVal sValue As String)
		' If no key supplied, setup empty value
		If sKey Is Nothing Then sKey = String.Empty
		If sValue Is Nothing Then sValue = String.Empty

		' Key and value are stored directly, without touching WasModified. The value skips the
		' MaxValueLength cut, and the key is not checked against MaxKeyLength.
		m_iID = iParamID
		m_iDriverID = iDriverID
		m_sKey = sKey
		m_sValue = sValue
	End Sub

	'// Memebers
	Public Const MaxKeyLength As Integer = 64
	Public Const MaxValueLength As Integer = 64

	Private m_iID As Integer
	Public Property ParamID() As Integer
		Get
			Return m_iID
		End Get
		Set(ByVal Value As Integer)
			If Not (m_iID = Value) Then
				m_iID = Value
				Me.WasModified = True
			End If
		End Set
	End Property

	Private m_iDriverID As Integer
	Public Property DriverID() As Integer
		Get
			Return m_iDriverID
		End Get
		Set(ByVal Value As Integer)
			If Not (m_iDriverID = Value) Then
				m_iDriverID = Value
				Me.WasModified = True
			End If
		End Set
	End Property

	Private m_sKey As String
	Public ReadOnly Property Key() As String
		Get
			Return m_sKey
		End Get
	End Property

	Private m_sValue As String
	Public Property Value() As String
		Get
			Return m_sValue
		End Get
		Set(ByVal Value As String)
			' Nothing becomes empty and text over 64 characters is cut. WasModified is set only
			' when the result differs from the stored value by ordinal comparison, so re-assigning
			' the same text changes nothing.
			If Value Is Nothing Then
				Value = String.Empty
			ElseIf Value.Length > MaxValueLength Then
				Value = Value.Substring(0, MaxValueLength)
			End If

			If Not Value.Equals(m_sValue) Then
				m_sValue = Value
				Me.WasModified = True
			End If
		End Set
	End Property
End Class   '// ConfigDriverParam

Public Class ConfigDriverParamCollection
	Implements ICollection, Collections.IEnumerable

	Public Event AddedItem As EventHandler(Of EventArgsConfigDriverParam)
	Public Event RemovedItem As EventHandler(Of EventArgsConfigDriverParam)
	Public Event ClearingItems As EventHandler(Of EventArgs)

	''' <summary>
	''' Keyed by ConfigDriverParam.Key with the default Hashtable comparer, so keys are
	''' case-sensitive.
	''' </summary>
	Private m_colParams As Hashtable

	Public Sub New()
		m_colParams = New Hashtable(64)
	End Sub

	Public Function Add(ByVal cfgParam As ConfigDriverParam) As Boolean
		If (m_colParams Is Nothing) OrElse (cfgParam Is Nothing) Then Return False
		' A Nothing or empty key, or a key already present, returns False without raising
		' AddedItem.
		If (cfgParam.Key Is Nothing) OrElse (Not (cfgParam.Key.Length > 0)) Then Return False
		If Me.Contains(cfgParam.Key) Then Return False

		m_colParams.Add(cfgParam.Key, cfgParam)

		RaiseEvent AddedItem(Me, New EventArgsConfigDriverParam(cfgParam))

		Return True
	End Function

	Public Function Remove(ByVal sKey As String) As Boolean
		Dim cfgParam As ConfigDriverParam
		' The lookup comes first so the event can carry the removed parameter. An unknown key
		' returns False.
		cfgParam = Me.Config(sKey)
		If cfgParam Is Nothing Then Return False

		m_colParams.Remove(sKey)

		RaiseEvent RemovedItem(Me, New EventArgsConfigDriverParam(cfgParam))

		Return True
	End Function

	Public Sub Clear()
		If m_colParams IsNot Nothing Then
			' Raised before Clear so handlers can still enumerate the items being dropped. Clear
			' itself raises no RemovedItem events.
			RaiseEvent ClearingItems(Me, EventArgs.Empty)

			m_colParams.Clear()
		End If
	End Sub

	Default Public ReadOnly Property Config(ByVal sKey As String) As ConfigDriverParam
		Get
			If m_colParams Is Nothing Then
				Return Nothing
			End If

			' Hashtable returns Nothing for a missing key, so an absent parameter reads as
			' Nothing.
			Return CType(m_colParams.Item(sKey), ConfigDriverParam)
		End Get
	End Property

	Public Property Param(ByVal sKey As String) As String
		Get
			Dim cfgParam As ConfigDriverParam = Me.Config(sKey)
			If (cfgParam Is Nothing) Then
				' A missing parameter reads as an empty string, which looks the same as a stored
				' empty value.
				Return String.Empty
			Else
				Return cfgParam.Value
			End If
		End Get
		Set(ByVal Value As String)
			If Value Is Nothing Then Value = String.Empty

			Dim cfgParam As ConfigDriverParam = Me.Config(sKey)
			If (cfgParam Is Nothing) Then
				' A missing key creates a parameter and adds it before setting the value, so the
				' owner's AddedItem handler runs first. For example, Param("Port") = "COM1" on an
				' empty collection yields one parameter with ID 0, the owner's driver ID and value
				' COM1, marked modified. If Add refuses the key, such as an empty one, nothing is
				' stored.
				cfgParam = New ConfigDriverParam(sKey)
				If (cfgParam IsNot Nothing) AndAlso Me.Add(cfgParam) Then
					cfgParam.Value = Value
				End If
			Else
				cfgParam.Value = Value
			End If
		End Set
	End Property

	Public ReadOnly Property Count() As Integer Implements ICollection.Count
		Get
			If m_colParams Is Nothing Then Return 0

			Return m_colParams.Count
		End Get
	End Property

	Public Function Contains(ByVal sKey As String) As Boolean
		If m_colParams Is Nothing Then Return False

		Return m_colParams.Contains(sKey)
	End Function

	Public ReadOnly Property Keys() As System.Collections.ICollection
		Get
			If m_colParams Is Nothing Then
				Return Nothing
			Else
				Return m_colParams.Keys
			End If
		End Get
	End Property

	Public ReadOnly Property HasNew() As Boolean
		Get
			If m_colParams IsNot Nothing Then
				Dim cfgParam As ConfigDriverParam
				For Each cfgParam In Me
					' Stops at the first parameter flagged IsNew; an empty collection gives False.
					If (cfgParam IsNot Nothing) AndAlso cfgParam.IsNew Then Return True
				Next
			End If

			Return False
		End Get
	End Property

	Public ReadOnly Property HasModified() As Boolean
		Get
			If m_colParams IsNot Nothing Then
				Dim cfgParam As ConfigDriverParam
				For Each cfgParam In Me
					' Same scan as HasNew, but for WasModified.
					If (cfgParam IsNot Nothing) AndAlso cfgParam.WasModified Then Return True
				Next
			End If

			Return False
		End Get
	End Property

	Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
		If m_colParams Is Nothing Then
			Return Nothing
		End If

		' Enumerates values only, so For Each yields ConfigDriverParam objects. CopyTo instead
		' writes DictionaryEntry items through Hashtable.CopyTo.
		Return m_colParams.Values.GetEnumerator()
	End Function

	Public Sub CopyFrom(ByVal colParams As ConfigDriverParamCollection)
		Dim cfgParamCopy As ConfigDriverParam
		Dim cfgParam As ConfigDriverParam
		Dim stackRemove As Stack

		' If either collection is missing, this one stays unchanged.
		If (m_colParams Is Nothing) OrElse (colParams Is Nothing) Then
			'// Nothing to do. Left here for easier breakpoint.
		Else
			'// Update existing
			For Each cfgParam In colParams
				If (cfgParam IsNot Nothing) Then
					If Me.Contains(cfgParam.Key) Then
						' Existing keys take only the source's value, through the Value setter;
						' their IDs and flags stay as they are.
						Me.Param(cfgParam.Key) = cfgParam.Value
					Else
						'// Add new - Clone to commit at current state
						cfgParamCopy = CType(cfgParam.Clone(), ConfigDriverParam)
						If (cfgParamCopy IsNot Nothing) Then
							cfgParamCopy.IsNew = True
							Me.Add(cfgParamCopy)
						End If
					End If
				End If
			Next cfgParam

			'// Remove missing
			stackRemove = New Stack
			' Keys are gathered first and removed after the scan, because removing from the
			' Hashtable while enumerating it would invalidate the enumerator. For example, this
			' {A, B} copied from {B, C} updates B, adds a new C and removes A, raising RemovedItem
			' for A.
			If (stackRemove IsNot Nothing) Then
				For Each cfgParam In Me
					If (cfgParam IsNot Nothing) AndAlso (Not colParams.Contains(cfgParam.Key)) Then
						stackRemove.Push(cfgParam.Key)
					End If
				Next cfgParam

				Do While stackRemove.Count > 0
					Me.Remove(CType(stackRemove.Pop(), String))
				Loop
			End If
		End If
	End Sub

	'//
	'//  System.Collections.ICollection members
	'//
	Public Sub CopyTo(ByVal array As System.Array, ByVal iArrayIndex As Integer) Implements System.Collections.ICollection.CopyTo
		If m_colParams IsNot Nothing Then
			m_colParams.CopyTo(array, iArrayIndex)
		End If
	End Sub

	Public ReadOnly Property IsSynchronized() As Boolean Implements System.Collections.ICollection.IsSynchronized
		Get
			If m_colParams Is Nothing Then
				Return False
			End If

			Return m_colParams.IsSynchronized
		End Get
	End Property

	Public ReadOnly Property SyncRoot() As Object Implements System.Collections.ICollection.SyncRoot
		Get
			If m_colParams Is Nothing Then
				Return Nothing
			End If

			Return m_colParams.SyncRoot
		End Get
	End Property
End Class	'// ConfigDriverParamCollection
End Namespace
