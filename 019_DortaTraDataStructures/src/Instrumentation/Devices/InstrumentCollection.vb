' Keeps instrument configurations in a Hashtable keyed by InstrumentID and raises AddedItem or
' RemovedItem after each successful Add or Remove, so listeners see the collection already
' changed. ConfigInstrument carries one instrument's settings. Every one of its constructors ends
' in one of two full constructors that set fields directly, while the Name and ViewVolume setters
' clamp values assigned later. Identity is the InstrumentID: the collection refuses a second entry
' with the same ID, and the Equals overloads compare only that ID. Enumerating the collection
' yields ConfigInstrument values rather than key/value entries.
Namespace Instrumentation.Devices
Public Class InstrumentCollection
	Implements ICollection, Collections.IEnumerable

	Public Event AddedItem As EventHandler(Of EventArgsInstrument)
	Public Event RemovedItem As EventHandler(Of EventArgsInstrument)

	''' <summary>
	''' Keys are boxed Integer InstrumentIDs and values are ConfigInstrument instances. Lookups by
	''' Integer match these keys, and a missing key reads back as Nothing.
	''' </summary>
	Private m_hashConfigs As Hashtable


	Public Sub New()
		m_hashConfigs = New Hashtable(16)
	End Sub

	Public Sub New(ByVal hashInstruments As Hashtable)
		m_hashConfigs = New Hashtable(16)

		If hashInstruments IsNot Nothing Then
			Dim instrument As ConfigInstrument
			Dim entry As DictionaryEntry

			' Each entry is re-keyed by its instrument's own InstrumentID, not by the source
			' table's key. Nothing values are skipped, a repeated ID makes Hashtable.Add throw,
			' and no AddedItem events are raised while filling.
			For Each entry In hashInstruments
				instrument = entry.Value

				If instrument IsNot Nothing Then
					m_hashConfigs.Add(instrument.InstrumentID, instrument)
				End If
			Next entry
		End If
	End Sub

	Public Function Add(ByVal cfgInstrument As ConfigInstrument) As Boolean
		If m_hashConfigs Is Nothing OrElse cfgInstrument Is Nothing Then
			Return False
		End If

		' Nothing or an ID already present returns False with no change, so the first instrument
		' stored with a given ID wins.
		If Me.Contains(cfgInstrument.InstrumentID) Then
			Return False
		End If

		m_hashConfigs.Add(cfgInstrument.InstrumentID, cfgInstrument)

		RaiseEvent AddedItem(Me, New EventArgsInstrument(cfgInstrument))

		Return True
	End Function

	Public Function Remove(ByVal iInstrumentID As Integer) As Boolean
		Dim cfgInstrument As ConfigInstrument

		' The lookup comes first so the RemovedItem event can carry the removed instance. An
		' unknown ID returns False and raises nothing.
		cfgInstrument = Me.Item(iInstrumentID)
		If cfgInstrument Is Nothing Then
			Return False
		End If

		m_hashConfigs.Remove(iInstrumentID)
		RaiseEvent RemovedItem(Me, New EventArgsInstrument(cfgInstrument))

		Return True
	End Function

	Default Public ReadOnly Property Item(ByVal iInstrumentID As Integer) As ConfigInstrument
		Get
			If m_hashConfigs Is Nothing Then
				Return Nothing
			End If

			' Returns Nothing for an unknown ID, which Remove relies on to detect a missing entry.
			' GetItemById performs the same lookup under a method name.
			Return m_hashConfigs.Item(iInstrumentID)
		End Get
	End Property

	Public Function GetItemById(ByVal iInstrumentID As Integer) As ConfigInstrument
		If m_hashConfigs Is Nothing Then
			Return Nothing
		End If

		Return m_hashConfigs.Item(iInstrumentID)
	End Function

	Public ReadOnly Property Count() As Integer Implements ICollection.Count
		Get
			If m_hashConfigs Is Nothing Then
				Return 0
			End If

			Return m_hashConfigs.Count
		End Get
	End Property

	Public Function Contains(ByVal iInstrumentID As Integer) As Boolean
		If m_hashConfigs Is Nothing Then
			Return False
		End If

		Return m_hashConfigs.Contains(iInstrumentID)
	End Function

	Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
		If m_hashConfigs Is Nothing Then
			Return Nothing
		End If

		' Enumerates the stored values only, so For Each yields ConfigInstrument objects directly.
		Return m_hashConfigs.Values.GetEnumerator()
	End Function

	Public Sub CopyTo(ByVal array As System.Array, ByVal iArrayIndex As Integer) Implements System.Collections.ICollection.CopyTo
		If m_hashConfigs IsNot Nothing Then
			' Hashtable.CopyTo writes DictionaryEntry items, not the bare ConfigInstrument values
			' that enumeration yields.
			m_hashConfigs.CopyTo(array, iArrayIndex)
		End If
	End Sub

	Public ReadOnly Property IsSynchronized() As Boolean Implements System.Collections.ICollection.IsSynchronized
		Get
			If m_hashConfigs Is Nothing Then
				Return False
			End If

			Return m_hashConfigs.IsSynchronized
		End Get
	End Property

	Public ReadOnly Property SyncRoot() As Object Implements System.Collections.ICollection.SyncRoot
		Get
			If m_hashConfigs Is Nothing Then
				Return Nothing
			End If

			Return m_hashConfigs.SyncRoot
		End Get
	End Property
End Class	'// InstrumentCollection

Public Class ConfigInstrument
	Implements ICloneable

	Public Sub New()
		' Defaults are the unassigned ID, empty model and name, the never-downloaded sentinel,
		' flow rate 1.0, firmware Short.MinValue (stored as the text -32768) and the not-supported
		' calibration text.
		Me.New(ConfigInstrument.InvalidInstrumentID, String.Empty, String.Empty, NeverDownloadedDate, 1.0F, Short.MinValue, DortaTra.Core.Strings.CalDueDateNotSupported)
	End Sub

	Public Sub New(ByVal iInstrumentID As Integer, ByVal sModel As String, ByVal sName As String, ByVal dtLastDownload As DateTime, ByVal fFlowRate As Single, ByVal siFirmwareVersion As Short, ByVal sCalDueDate As String)
		' CInt steers the call to the Integer-firmware overload, whose body turns the number into
		' text. Flow units default to cubic feet per minute.
		Me.New(iInstrumentID, sModel, sName, dtLastDownload, fFlowRate, DataStructures.DataSets.UnitTypes.CubicFeetPerMinute, CInt(siFirmwareVersion), sCalDueDate)
	End Sub

	Public Sub New(ByVal iInstrumentID As Integer, ByVal sModel As String, ByVal sName As String, ByVal dtLastDownload As DateTime, ByVal fFlowRate As Single)
		Me.New(iInstrumentID, sModel, sName, dtLastDownload, fFlowRate, DataStructures.DataSets.UnitTypes.CubicFeetPerMinute, -32768, DortaTra.Core.Strings.CalDueDateNotSupported)
	End Sub

	Public Sub New(ByVal iInstrumentID As Integer, ByVal sModel As String, ByVal sName As String, ByVal dtLastDownload As DateTime, ByVal fFlowRate As Single, ByVal unitsFlowRate As DataStructures.DataSets.Units)
		Me.New(iInstrumentID, sModel, sName, dtLastDownload, fFlowRate, unitsFlowRate, -32768, DortaTra.Core.Strings.CalDueDateNotSupported)
	End Sub


	Public Sub New(ByVal iInstrumentID As Integer, ByVal sModel As String, ByVal sName As String, ByVal dtLastDownload As DateTime, ByVal fFlowRate As Single, ByVal unitsFlowRate As DataStructures.DataSets.Units, ByVal sFirmwareVersion As Integer, ByVal sCalDueDate As String)
		' Fields are assigned directly, so the name here bypasses the Name setter's null-to-empty
		' and 64-character rules. ViewVolume starts at MaxViewVolume rather than zero.
		m_iInstrumentID = iInstrumentID
		m_sModel = sModel
		m_sName = sName

		m_dtLastDownload = dtLastDownload

		m_fFlowRate = fFlowRate
		m_unitsFlowRate = unitsFlowRate

		m_fViewVolume = ConfigInstrument.MaxViewVolume   '// to be safe

		m_sFirmwareVersion = sFirmwareVersion.ToString()
		m_dtCalDueDate = sCalDueDate
	End Sub

	'/ <summary>
	'/ <para>Temporary constructor for new models V5.7</para>
	'/ </summary>
	Public Sub New(ByVal iInstrumentID As Integer, ByVal sModel As String, ByVal sName As String, ByVal dtLastDownload As DateTime, ByVal fFlowRate As Single, ByVal unitsFlowRate As DataStructures.DataSets.Units, ByVal sFirmwareVersion As String, ByVal sCalDueDate As String)
		' Same field setup as the Integer overload, except the firmware version text is stored
		' unchanged.
		m_iInstrumentID = iInstrumentID
		m_sModel = sModel
		m_sName = sName

		m_dtLastDownload = dtLastDownload

		m_fFlowRate = fFlowRate
		m_unitsFlowRate = unitsFlowRate

		m_fViewVolume = ConfigInstrument.MaxViewVolume   '// to be safe

		m_sFirmwareVersion = sFirmwareVersion
		m_dtCalDueDate = sCalDueDate
	End Sub

	'//
	'//  ICloneable
	'//
	Public Function Clone() As Object Implements ICloneable.Clone
		' MemberwiseClone gives a shallow copy. Fields are copied as they stand, with no deeper
		' copying.
		Return Me.MemberwiseClone()
	End Function


	'//
	'//  Members
	'//
	Public Const InvalidInstrumentID As Integer = -1   '// UNIT_ID_UNASSIGNED constant in Na2

	Private m_iInstrumentID As Integer
	Public Property InstrumentID() As Integer
		Get
			Return m_iInstrumentID
		End Get
		Set(ByVal Value As Integer)
			m_iInstrumentID = Value
		End Set
	End Property

	Public ReadOnly Property SerialNumber() As String
		Get
			' The ID is read as an unsigned 32-bit number, so adding 2^32 maps a negative ID to
			' its unsigned value: -1 becomes 4294967295. The format pads to at least nine digits,
			' so 42 gives 000000042, while longer values keep all their digits.
			If Me.InstrumentID < 0 Then
				Return (Me.InstrumentID + 4294967296).ToString("000000000", System.Globalization.CultureInfo.InvariantCulture)
			Else
				Return Me.InstrumentID.ToString("000000000", System.Globalization.CultureInfo.InvariantCulture)
			End If
		End Get
	End Property

	Public Const MaxModelNameLength As Integer = 64
	Private m_sModel As String
	Public ReadOnly Property Model() As String
		Get
			Return m_sModel
		End Get
	End Property

	Public Const MaxAliasNameLength As Integer = 64
	Private m_sName As String
	Public Property Name() As String
		Get
			Return m_sName
		End Get
		Set(ByVal Value As String)
			' Nothing becomes an empty string, and longer text is cut to the first 64 characters:
			' a 70-character name keeps characters 1 to 64.
			If Value Is Nothing Then
				m_sName = String.Empty
			ElseIf Value.Length > MaxAliasNameLength Then
				m_sName = Value.Substring(0, MaxAliasNameLength)
			Else
				m_sName = Value
			End If
		End Set
	End Property

	Private m_sFirmwareVersion As String
	Public Property FirmwareVersion() As String
		Get
			Return m_sFirmwareVersion
		End Get
		Set(ByVal Value As String)
			m_sFirmwareVersion = Value
		End Set
	End Property

	Private m_dtCalDueDate As String
	Public Property CalDueDate() As String
		Get
			Return m_dtCalDueDate
		End Get
		Set(ByVal Value As String)
			m_dtCalDueDate = Value
		End Set
	End Property

	Private m_dtLastDownload As System.DateTime
	Public Property LastDownload() As DateTime
		Get
			Return m_dtLastDownload
		End Get
		Set(ByVal Value As DateTime)
			m_dtLastDownload = Value
		End Set
	End Property

	Public Function HasDownloadedData() As Boolean
		' Only a time strictly later than the sentinel counts as downloaded. The sentinel itself,
		' or any earlier value, means no data.
		Return m_dtLastDownload > ConfigInstrument.NeverDownloadedDate
	End Function

	Public Shared ReadOnly Property NeverDownloadedDate() As DateTime
		Get
			' A new DateTime is built on each call, and comparisons with it are by value.
			Return New DateTime(1900, 1, 1)
		End Get
	End Property

	Private m_fFlowRate As Single
	Public Property FlowRate() As Single
		Get
			Return m_fFlowRate
		End Get
		Set(ByVal Value As Single)
			m_fFlowRate = Value
		End Set
	End Property

	Private m_unitsFlowRate As DataStructures.DataSets.Units
	Public Property FlowRateUnits() As DataStructures.DataSets.Units
		Get
			Return m_unitsFlowRate
		End Get
		Set(ByVal Value As DataStructures.DataSets.Units)
			m_unitsFlowRate = Value
		End Set
	End Property

	Public Const MinViewVolume As Single = 0.0F   '// zero pops the overview display; zero means recirculating (not overview mode)
	Public Const MaxViewVolume As Single = 100.0F '// changed to tank max for 3700

	Private m_fViewVolume As Single
	Public Property ViewVolume() As Single
		Get
			Return m_fViewVolume
		End Get
		Set(ByVal Value As Single)
			' Out-of-range values are clamped instead of rejected: 150 is stored as 100 and -5 as
			' 0.
			If Value < ConfigInstrument.MinViewVolume Then
				Value = ConfigInstrument.MinViewVolume
			ElseIf Value > ConfigInstrument.MaxViewVolume Then
				Value = ConfigInstrument.MaxViewVolume
			End If

			m_fViewVolume = Value
		End Set
	End Property

	'//
	'//  Methods
	'//
	Public Overrides Function ToString() As String
		' Displays as the name, which may be empty.
		Return m_sName
	End Function

	Public Overloads Function Equals(ByVal cfg As ConfigInstrument) As Boolean
		If cfg Is Nothing Then
			Return False
		End If

		' Equality rests on InstrumentID alone, so two instances with different names or settings
		' but the same ID are equal.
		If cfg.m_iInstrumentID = m_iInstrumentID Then
			Return True
		End If

		Return False
	End Function

	Public Overrides Function Equals(ByVal obj As Object) As Boolean
		If obj Is Nothing Then
			Return False
		End If

		' Any object that is not a ConfigInstrument compares unequal.
		If TypeOf obj Is ConfigInstrument Then
			Return Me.Equals(CType(obj, ConfigInstrument))
		Else
			Return False
		End If
	End Function

	Public Overloads Shared Function Equals(ByVal cfg1 As ConfigInstrument, ByVal cfg2 As ConfigInstrument) As Boolean
		' Two Nothing values are equal. Nothing against an instance is False in either order, the
		' second case through the instance Equals.
		If (cfg1 Is Nothing) AndAlso (cfg2 Is Nothing) Then
			Return True
		ElseIf cfg1 IsNot Nothing Then
			Return cfg1.Equals(cfg2)
		Else
			Return False
		End If
	End Function
End Class	'// ConfigInstrument
End Namespace
