' Dialog for picking one configured state status, optionally narrowed by status type, and
' returning its key. The caller sets SelectedStatusKey before showing the dialog. Load fills the
' type combo with an all-types entry plus every StatusType, and selecting that first entry makes
' cmbStatusType_SelectedIndexChanged fill lstStatuses. Load then reselects the status matching the
' key, or else the first row. OK or a double-click stores the chosen status's key back in
' SelectedStatusKey and sets DialogResult.OK.
Imports DortaTra.Core
Imports DortaTra.Database
Imports DortaTra.DataStructures
Imports DortaTra.WinForms

Namespace Statuses
Public Class FormSelectStateStatus
#Region "Private Members"
	''' <summary>
	''' Holds the key to preselect on load and, after OK, the key of the chosen status.
	''' </summary>
	Private m_keySelectedStatus As DataStructures.Statuses.StatusKey = Nothing
#End Region

#Region "Construction and Destruction"
	Public Sub New()

		' This call is required by the Windows Form Designer.
		InitializeComponent()

		' Add any initialization after the InitializeComponent() call.

	End Sub
#End Region

#Region "Form Events"
	Private Sub FormSelectStateStatus_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
		Dim itemSelected As DataStructures.Statuses.CurrentStateStatus
		Dim iSelectedItem As Integer = -1

		cmbStatusType.BeginUpdate()
		cmbStatusType.Items.Clear()

		Dim strAllItem As String = DortaTra.Core.Strings.DataSetSelectAll
		' Its Data is Nothing, which the type handler reads as no type filter. Add returns its
		' index, which is 0 after Clear.
		iSelectedItem = cmbStatusType.Items.Add(New ComboBoxItem(strAllItem, Nothing))

		' Add All Status Types to the Status type Combo
		For Each statusType As DataStructures.Statuses.StatusType In DataStructures.Statuses.StatusTypes.Collection
			cmbStatusType.Items.Add(New ComboBoxItem(statusType.Name, statusType))
		Next
		cmbStatusType.EndUpdate()

		' Changing the index from -1 raises SelectedIndexChanged, which fills lstStatuses before
		' the lookup below.
		cmbStatusType.SelectedIndex = iSelectedItem

		'now try to select the status
		iSelectedItem = -1

		' The status is looked up by key, and its Config is then found in the list. An unknown key
		' or an absent config falls back to the first row.
		itemSelected = DortaTra.Database.Statuses.StatusServices.AllStateStatuses.Item(m_keySelectedStatus)
		If itemSelected IsNot Nothing Then
			iSelectedItem = lstStatuses.Items.IndexOf(itemSelected.Config)
		End If

		If (iSelectedItem < 0) Then
			iSelectedItem = 0
		End If

		'Set SelectedIndex of lstStatuses
		If (lstStatuses.Items.Count > 0) Then
			lstStatuses.SelectedIndex = iSelectedItem
		End If


	End Sub

	Private Sub cmbStatusType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbStatusType.SelectedIndexChanged

		Dim statusSelected As DataStructures.Statuses.ConfigStatus
		Dim iAddedItem As Integer
		'Make selection for all device types
		Dim objStatusType As New DataStructures.Statuses.StatusType(String.Empty)
		Dim cboItem As WinForms.ComboBoxItem
		Dim bAllLocations As Boolean = False

		If cmbStatusType.SelectedIndex < 0 Then
			Return
		End If

		cboItem = DirectCast(cmbStatusType.SelectedItem, WinForms.ComboBoxItem)
		' An entry with no Data means all types; otherwise only statuses whose type equals the
		' chosen StatusType are listed.
		If cboItem.Data Is Nothing Then
			bAllLocations = True
		Else
			objStatusType = DirectCast(cboItem.Data, DataStructures.Statuses.StatusType)
		End If

		' The previous selection is remembered so that, matched by reference, it stays selected
		' after the refill.
		statusSelected = CType(lstStatuses.SelectedItem, DataStructures.Statuses.ConfigStatus)

		lstStatuses.BeginUpdate()
		lstStatuses.Items.Clear()
		For Each state In DortaTra.Database.Statuses.StatusServices.AllStateStatuses
			If bAllLocations = False Then
				If state.Config.StatusType.Equals(objStatusType) = False Then
					Continue For
				End If
			End If

			iAddedItem = lstStatuses.Items.Add(state.Config)

			If state.Config Is statusSelected Then
				lstStatuses.SelectedIndex = iAddedItem
			End If
		Next

		' If the previous selection was filtered out, the first remaining row is selected.
		If (lstStatuses.SelectedIndex < 0) AndAlso (lstStatuses.Items.Count > 0) Then
			lstStatuses.SelectedIndex = 0
		End If
		lstStatuses.EndUpdate()
	End Sub

	Private Sub lstStatuses_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstStatuses.DoubleClick
		btnOK_Click(sender, e)
	End Sub

	Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
		Dim iSelected As Integer
		Dim oSensor As DataStructures.Statuses.ConfigStatus

		' None keeps the dialog open when nothing is selected (btnOK carries no DialogResult: Mono
		' would close on it).
		Me.DialogResult = Windows.Forms.DialogResult.None

		' With no row selected, an error is shown, the dialog stays open and focus returns to the
		' list.
		iSelected = lstStatuses.SelectedIndex
		If (iSelected < 0) Then
			Dim strMessage As String
			strMessage = DortaTra.Core.Strings.ErrorLocationMustSelect
			DortaTra.WinForms.MessageBox.Show(strMessage, MessageBoxType.Error)

			lstStatuses.Focus()
			Return
		End If

		oSensor = DirectCast(lstStatuses.Items(iSelected), DataStructures.Statuses.ConfigStatus)

		If Not oSensor Is Nothing Then
			m_keySelectedStatus = oSensor.Key
			Me.DialogResult = Windows.Forms.DialogResult.OK
		End If
	End Sub
#End Region

#Region "Public Properties"
	Public Property SelectedStatusKey() As DataStructures.Statuses.StatusKey
		Get
			Return m_keySelectedStatus
		End Get
		Set(value As DataStructures.Statuses.StatusKey)
			m_keySelectedStatus = value
		End Set
	End Property
#End Region

End Class
End Namespace
