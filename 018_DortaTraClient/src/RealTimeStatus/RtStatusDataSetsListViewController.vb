' Shows real-time data sets as rows of an assigned ListView and keeps the rows in step with
' incoming values and alarm statuses. Build clears and refills the list. AddDataSets and
' AddDataSet create rows through NewListItem, which drops data sets the filter rejects and tags
' each row with its DataSetID. UpdateDataSetData and UpdateDataSetStatus find a row by that ID and
' rewrite its columns or alarm colours. The nested sorter reads the ID back from the tag and
' orders rows from live data by the clicked column, with fixed tie-breaks. Until a ListView is
' assigned, the public methods return False or do nothing.
Option Strict On
Option Explicit On

Imports DortaTra.Core
Imports DortaTra.Database
Imports DortaTra.Database.DataSets
Imports DortaTra.Database.Extensions
Imports DortaTra.DataStructures
Imports DortaTra.DataStructures.Alarming
Imports DortaTra.WinForms

Namespace RealTimeStatus

	Partial Public Class RtStatusDataSetsListViewController
		Inherits RtStatusDataSetsBaseController

#Region "Private Data"

		''' <summary>
		''' Attached through the ListView property; WithEvents lets lstStatus_ColumnClick follow
		''' whichever control is currently assigned.
		''' </summary>
		Private WithEvents m_lstStatus As ListView = Nothing

#End Region

#Region "Construction / Destruction"

		Public Sub New()
			MyBase.New()
		End Sub

#End Region

#Region "Properties"

		''' <summary>
		''' Setting a control also installs the image lists and a sorter keyed on alarm status, so a
		''' newly assigned list sorts by alarm until a column header is clicked. Assigning Nothing
		''' detaches the list without touching the old control.
		''' </summary>
		Public Property ListView As ListView
			Get
				Return (m_lstStatus)
			End Get
			Set(value As ListView)
				m_lstStatus = value

				If (m_lstStatus IsNot Nothing) Then
					m_lstStatus.LargeImageList = DortaTra.WinForms.ImageLists.DataTypes.ImageList_32x32
					m_lstStatus.SmallImageList = DortaTra.WinForms.ImageLists.DataTypes.ImageList_32x32

					m_lstStatus.ListViewItemSorter = New RtStatusDataSetsListViewSorter(RtStatusDataSetsListViewSorter.SortType.AlarmStatus)
				End If
			End Set
		End Property

		Overrides Property Visible As Boolean
			Get
				If (m_lstStatus Is Nothing) Then Return (False)

				Return(m_lstStatus.Visible)
			End Get
			Set(value As Boolean)
				If (m_lstStatus IsNot Nothing) Then m_lstStatus.Visible = value
			End Set
		End Property

#End Region

#Region "Build"

		''' <summary>
		''' Rebuilds from scratch: existing rows are removed first, because AddDataSets only
		''' appends.
		''' </summary>
		Overrides Function Build(ByVal colData As CurrentDataCollection) As Boolean
			' Check Noise
			If (m_lstStatus Is Nothing) Then Return (False)
			If (colData Is Nothing) Then Return (False)

			' Clear
			m_lstStatus.Items.Clear()

			' Build
			Return (AddDataSets(colData))
		End Function

#End Region

#Region "Add Item"

		''' <summary>
		''' Adds one row, or none if the filter rejects the data set. Unlike AddDataSets it does not
		''' re-sort, so a caller that wants the new row in order calls Sort afterwards.
		''' </summary>
		Overrides Function AddDataSet(ByVal dataCurrent As CurrentData) As Boolean
			' Add
			Return (AddListItem(dataCurrent))
		End Function

		''' <summary>
		''' Returns True even when every data set was filtered out; only a missing list or
		''' collection gives False.
		''' </summary>
		Overrides Function AddDataSets(ByVal colData As CurrentDataCollection) As Boolean
			' Check Noise
			If (m_lstStatus Is Nothing) Then Return (False)
			If (colData Is Nothing) Then Return (False)

			Dim filter As RtStatusDataSetFilter = GetDataSetFilter()

			' Pre-Allocate
			m_lstStatus.BeginUpdate()
			' The array is sized for every data set but filled only with rows NewListItem
			' returned, with ixItem counting them.
			Dim ixItem As Integer = 0
			Dim items(colData.Count - 1) As System.Windows.Forms.ListViewItem
			For Each data As CurrentData In colData
				' New List Item
				Dim item As ListViewItem = NewListItem(data, filter)
				If (item Is Nothing) Then Continue For

				' Add
				items(ixItem) = item
				ixItem += 1
			Next
			' Trims the unused tail so AddRange gets no Nothing entries. For example, 10 data sets
			' with 3 filtered out leave ixItem at 7 and a 7-element array. With all of them
			' filtered out, ReDim to (-1) gives an empty array.
			If (ixItem < items.GetLength(0)) Then ReDim Preserve items(ixItem - 1)
			m_lstStatus.Items.AddRange(items)

			' Sort
			m_lstStatus.Sort()
			m_lstStatus.EndUpdate()

			' Done
			Return (True)
		End Function

		''' <summary>
		''' Returns False when the data set has no row, which includes data sets the filter
		''' rejected. No row is created here.
		''' </summary>
		Overrides Function UpdateDataSetData(ByVal dataCurrent As CurrentData) As Boolean
			' Check Noise
			If (m_lstStatus Is Nothing) Then Return (False)
			If (dataCurrent Is Nothing) Then Return (False)
			If (dataCurrent.Config Is Nothing) Then Return (False)

			' Find List Item
			Dim item As ListViewItem = ListViewItemTag.FindItem(dataCurrent.Config.DataSetID, m_lstStatus)
			If (item Is Nothing) Then Return (False)

			' Update
			Return (UpdateListItemData(item, dataCurrent, GetDataSetFilter()))
		End Function

		''' <summary>
		''' Only the alarm colours and the Last Alarm column change. The list is not re-sorted, so
		''' callers call Sort if the alarm order should follow.
		''' </summary>
		Overrides Function UpdateDataSetStatus(ByVal statusCurrent As CurrentStatusDataSet) As Boolean
			' Check Noise
			If (m_lstStatus Is Nothing) Then Return (False)
			If (statusCurrent Is Nothing) Then Return (False)

			' Find List Item
			Dim item As ListViewItem = ListViewItemTag.FindItem(statusCurrent.DataSetID, m_lstStatus)
			If (item Is Nothing) Then Return (False)

			' Update
			Return (UpdateListItemStatus(item, statusCurrent))
		End Function

		Overrides Sub Sort()
			If (m_lstStatus Is Nothing) Then Return
			m_lstStatus.Sort()
		End Sub

#End Region

#Region "Private Methods"

		''' <summary>
		''' Returns Nothing for a data set the filter rejects, which is how both add paths skip it.
		''' </summary>
		Private Function NewListItem(ByVal data As CurrentData, ByVal filter As RtStatusDataSetFilter) As ListViewItem
			' Check Noise
			If (data Is Nothing) Then Return (Nothing)

			' Check Filtered
			If (filter IsNot Nothing) Then
				If (filter.IsFilteredOut(data) = True) Then Return (Nothing)
			End If

			' List Item
			Dim item As New ListViewItem()
			If (item Is Nothing) Then Return (Nothing)
			' The DataSetID in the tag is the row's identity: FindItem locates rows by it, and the
			' sorter converts it to Int32 to fetch live data.
			item.Tag = data.Config.DataSetID
			' Five empty sub-items plus the item text give six columns, indexes 0 to 5. These
			' match the sub-item indexes used below and the column numbers in
			' lstStatus_ColumnClick.
			item.SubItems.Add(String.Empty)
			item.SubItems.Add(String.Empty)
			item.SubItems.Add(String.Empty)
			item.SubItems.Add(String.Empty)
			item.SubItems.Add(String.Empty)

			' Update
			UpdateListItemData(item, data, filter)
			UpdateListItemStatus(item, DortaTra.Database.Alarming.AlarmServices.DataSetStatuses(data.Config.DataSetID))

			' Done
			Return (item)
		End Function

		Private Function AddListItem(ByVal data As CurrentData) As Boolean
			' Check Noise
			If (m_lstStatus Is Nothing) Then Return (False)
			If (data Is Nothing) Then Return (False)

			' New List Item
			Dim item As ListViewItem = NewListItem(data, GetDataSetFilter())
			If (item Is Nothing) Then Return (False)

			' Add
			m_lstStatus.Items.Add(item)

			' Done
			Return (True)
		End Function

		''' <summary>
		''' Fills the name, value, units, time stamp and status-message columns from dataCurrent.
		''' The row colours depend on whether a data point exists.
		''' </summary>
		Private Function UpdateListItemData(ByVal item As ListViewItem, ByVal dataCurrent As CurrentData, ByVal filter As RtStatusDataSetFilter) As Boolean
			' Check Noise
			If (dataCurrent Is Nothing) Then Return (False)
			If (item Is Nothing) Then Return (False)
			If (dataCurrent.Config Is Nothing) Then Return (False)

			' List Item Image
			item.ImageIndex = DortaTra.WinForms.ImageLists.DataTypes.GetImageIndexFrom(dataCurrent.Config.DataType)

			' Modify Name with Filter
			Dim strText As String
			If (filter IsNot Nothing) Then
				' The first two flags are True when the filter leaves Instrument or Location
				' unset, respectively. Without a filter the parameterless Name is used.
				strText = dataCurrent.Config.Name((filter.Instrument Is Nothing), (filter.Location Is Nothing), True, True)
			Else
				strText = dataCurrent.Config.Name()
			End If

			' List Item Text Name
			item.Text = strText

			' Last Alarm
			Dim item_col As ListViewItem.ListViewSubItem = item.SubItems(1) ' colLastAlarm
			If (item_col IsNot Nothing) Then
				' Only a blank Last Alarm cell gets the None name, so alarm text already written
				' by UpdateListItemStatus survives data refreshes.
				If (item_col.Text.Length <= 0) Then item_col.Text = (AlarmStatuses.None.Name)
			End If

			' List Item Text Value
			item_col = item.SubItems(2) ' colValue
			If (item_col IsNot Nothing) Then
				If (dataCurrent.HasDataPoint() = True) Then
					' The decimal format comes from the units for this data type, so the displayed
					' precision follows the units.
					Dim strFormat As String = dataCurrent.Units.DecimalFormat(dataCurrent.Config.DataType)
					item_col.Text = (dataCurrent.DataPoint.Value.ToString(strFormat))
				Else
					item_col.Text = (String.Empty)
				End If
			End If

			' List Item Text Units
			item_col = item.SubItems(3) ' colUnits
			If (item_col IsNot Nothing) Then
				item_col.Text = (dataCurrent.Units.NameShort)
			End If

			' List Item Text Time Stamp
			item_col = item.SubItems(4) ' colTimeStamp
			If (item_col IsNot Nothing) Then
				' Uses the culture's short date followed by 24-hour time; a short date pattern of
				' M/d/yyyy gives "M/d/yyyy HH:mm:ss".
				Dim strFormat As String = (Application.CurrentCulture.DateTimeFormat.ShortDatePattern & " " & "HH:mm:ss")
				If (dataCurrent.HasDataPoint() = True) Then
					item_col.Text = (dataCurrent.DataPoint.TimeStamp.ToString(strFormat))
				Else
					' Without a data point the last update time is shown instead. Date.MinValue
					' means no update was recorded, so the cell is left blank.
					If (dataCurrent.LastUpdated.Equals(Date.MinValue) = False) Then
						item_col.Text = (dataCurrent.LastUpdated.ToString(strFormat))
					Else
						item_col.Text = (String.Empty)
					End If
				End If
			End If

			' Sample Status
			item_col = item.SubItems(5) ' colSampleStatus
			If (item_col IsNot Nothing) Then
				item_col.Text = (dataCurrent.StatusMessages.ToString(". "))
			End If

			' Sample Status
			If (dataCurrent.HasDataPoint() = False) Then
				item.BackColor = dataCurrent.StatusColors.Highlight
				item.ForeColor = dataCurrent.StatusColors.HighlightText
			Else
				Dim statusCurrent As CurrentStatusDataSet = DortaTra.Database.Alarming.AlarmServices.DataSetStatuses(dataCurrent.Config.DataSetID)
				If (statusCurrent Is Nothing OrElse statusCurrent.AlarmStatus.Equals(AlarmStatuses.Unknown) = True) Then
					item.BackColor = System.Drawing.Color.Empty
					item.ForeColor = System.Drawing.Color.Empty
				End If
			End If

			' Done
			Return (True)
		End Function

		Private Function UpdateListItemStatus(ByVal item As ListViewItem, ByVal statusCurrent As CurrentStatusDataSet) As Boolean
			' Check Noise
			If (m_lstStatus Is Nothing) Then Return (False)
			If (item Is Nothing) Then Return (False)
			If (statusCurrent Is Nothing) Then Return (False)

			' List Item Back Color
			If (statusCurrent.AlarmStatus.Equals(AlarmStatuses.Unknown) = False) Then
				' An Unknown status leaves the current colours, so a row coloured for missing data
				' keeps those colours.
				item.BackColor = statusCurrent.AlarmStatus.Colors.Highlight
				item.ForeColor = statusCurrent.AlarmStatus.Colors.HighlightText
			End If

			' Last Alarm: Text
			Dim item_col As ListViewItem.ListViewSubItem = item.SubItems(1) ' colLastAlarm
			If (item_col IsNot Nothing) Then
				item_col.Text = (statusCurrent.AlarmStatus.Name)
			End If

			' Done
			Return (True)
		End Function

#End Region

#Region "Event Handlers"

		''' <summary>
		''' Maps the clicked column to a sort key. Clicking the column already sorted on flips the
		''' direction. Clicking another column changes the key but keeps the current direction.
		''' </summary>
		Private Sub lstStatus_ColumnClick(sender As Object, e As ColumnClickEventArgs) Handles m_lstStatus.ColumnClick
			If (m_lstStatus Is Nothing) Then Return
			If (e Is Nothing) Then Return
			If (m_lstStatus.ListViewItemSorter Is Nothing) Then Return
			If ((TypeOf m_lstStatus.ListViewItemSorter Is RtStatusDataSetsListViewSorter) = False) Then Return

			' Which Sort?
			Dim scheme As RtStatusDataSetsListViewSorter = DirectCast(m_lstStatus.ListViewItemSorter, RtStatusDataSetsListViewSorter)
			Dim sortNew As RtStatusDataSetsListViewSorter.SortType
			Select Case (e.Column)
				Case (0) : sortNew = RtStatusDataSetsListViewSorter.SortType.Name
				Case (1) : sortNew = RtStatusDataSetsListViewSorter.SortType.AlarmStatus
				Case (2) : sortNew = RtStatusDataSetsListViewSorter.SortType.Value
				Case (3) : sortNew = RtStatusDataSetsListViewSorter.SortType.Units
				Case (4) : sortNew = RtStatusDataSetsListViewSorter.SortType.TimeStamp
				Case (5) : sortNew = RtStatusDataSetsListViewSorter.SortType.SampleStatus
				Case Else : Return ' Unknown
			End Select

			' When Sorting is None, a repeat click on the current column returns without
			' re-sorting.
			If (scheme.SortBy = sortNew) Then
				If (m_lstStatus.Sorting = SortOrder.Ascending) Then
					m_lstStatus.Sorting = SortOrder.Descending

				ElseIf (m_lstStatus.Sorting = SortOrder.Descending) Then
					m_lstStatus.Sorting = SortOrder.Ascending
				Else
					Return ' Unknown
				End If
			Else
				scheme.SortBy = sortNew
			End If

			' Sort
			m_lstStatus.Sort()
		End Sub

#End Region

#Region "RtStatusDataSetsSorter"

		''' <summary>
		''' Orders rows by re-reading live data through the DataSetID in each row's tag, so the
		''' order follows current values rather than cell text. SampleStatus is the exception and
		''' compares the displayed text.
		''' </summary>
		Private Class RtStatusDataSetsListViewSorter
			Implements IComparer

			Public Enum SortType
				Name
				AlarmStatus
				Value
				Units
				TimeStamp
				SampleStatus
			End Enum

			Public SortBy As SortType

			Public Sub New()
				Me.New(SortType.AlarmStatus)
			End Sub

			Public Sub New(ByVal iSortBy As SortType)
				Me.SortBy = iSortBy
			End Sub

			''' <summary>
			''' An item that is not a ListViewItem, has no tag, or whose data set cannot be found
			''' compares as 1.
			''' </summary>
			Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
				' Return Zero = "Equal", -1 implies ascending order, 1 means descending order
				If (x Is Nothing OrElse y Is Nothing) Then Return (1)

				' Pull Data Sets
				Dim iDataSetIDX As Integer
				Dim iDataSetIDY As Integer
				Dim dataX As CurrentData
				Dim dataY As CurrentData
				Try
					Dim itemX As System.Windows.Forms.ListViewItem = DirectCast(x, ListViewItem)
					Dim itemY As System.Windows.Forms.ListViewItem = DirectCast(y, ListViewItem)

					' Must be Non-Nothing and Integer
					If (itemX.Tag Is Nothing OrElse itemY.Tag Is Nothing) Then Return (1)
					iDataSetIDX = CType(itemX.Tag, Int32)
					iDataSetIDY = CType(itemY.Tag, Int32)

					' Lookup
					dataX = DortaTra.Database.DataSets.DataSetServices.CurrentData.Item(iDataSetIDX)
					dataY = DortaTra.Database.DataSets.DataSetServices.CurrentData.Item(iDataSetIDY)
					If (dataX Is Nothing OrElse dataY Is Nothing) Then Return (1)
				Catch
					Return (1)
				End Try

				' COMP
				Dim Result As Integer = 1
				' Several keys are negated so that ascending order already puts the most relevant
				' rows first. The final Descending check then reverses the whole result.
				Select Case (SortBy)
					Case SortType.Name : Result = dataX.Config.CompareTo(dataY.Config)

					Case SortType.AlarmStatus
						Dim statusCurrentX As DortaTra.DataStructures.Alarming.CurrentStatusDataSet = DortaTra.Database.Alarming.AlarmServices.DataSetStatuses(iDataSetIDX)
						Dim statusCurrentY As DortaTra.DataStructures.Alarming.CurrentStatusDataSet = DortaTra.Database.Alarming.AlarmServices.DataSetStatuses(iDataSetIDY)
						If (statusCurrentX IsNot Nothing AndAlso statusCurrentY IsNot Nothing) Then
							Result = statusCurrentX.AlarmStatus.CompareTo(statusCurrentY.AlarmStatus)
							' Negated so the status that compares greater comes first in ascending
							' order. If either status is missing, Result stays 1 and the
							' tie-breaks are skipped.
							Result *= (-1)
						End If

					Case SortType.Value
						' Before inversion, a data set without a data point counts as smaller.
						' After inversion, rows without values go last and values run from largest
						' to smallest. For example, if X has no point and Y has one, -1 becomes 1
						' and X follows Y.
						If (dataX.HasDataPoint() = False AndAlso dataY.HasDataPoint() = False) Then
							Result = (0) : ' Equal
						ElseIf (dataX.HasDataPoint() = False) Then
							Result = (-1) : ' Ascending
						ElseIf (dataY.HasDataPoint() = False) Then
							Result = (1) : ' Descending
						Else
							Result = (dataX.DataPoint.Value.CompareTo(dataY.DataPoint.Value))
						End If

						' Inverse
						Result *= (-1)

					Case SortType.Units : Result = (String.Compare(dataX.Units.NameShort, dataY.Units.NameShort))
					' Negated so the newest time stamps come first in ascending order.
					Case SortType.TimeStamp : Result = (Date.Compare(dataX.DataPoint.TimeStamp, dataY.DataPoint.TimeStamp)) : Result *= (-1)
					Case SortType.SampleStatus
						' Have a Value
						Dim strX As String = DirectCast(x, ListViewItem).SubItems(5).Text
						Dim strY As String = DirectCast(y, ListViewItem).SubItems(5).Text

						' Rows with an empty status message go after rows that have one; two
						' non-empty texts compare as strings.
						If (strX.Length <= 0 AndAlso strY.Length > 0) Then
							Result = (1)
						ElseIf (strX.Length > 0 AndAlso strY.Length <= 0) Then
							Result = (-1)
						Else
							Result = (strX.CompareTo(strY))
						End If
				End Select

				' Refinement
				If (SortBy <> SortType.Name AndAlso Result = 0) Then
					' For any key but Name, a tie is broken in turn. Rows with a data point come
					' first, then rows whose collection failed, then rows not Stopped, and finally
					' configuration order.
					Result = (dataX.HasDataPoint().CompareTo(dataY.HasDataPoint()))
					Result *= (-1)

					If (Result = 0) Then
						' Optional Refine on Failed Data
						Result = (dataX.HasDataCollectionFailed().CompareTo(dataY.HasDataCollectionFailed()))
						Result *= (-1)

						If (Result = 0) Then
							' Optional Refine on Error
							If (dataX.DataCollectionState <> DortaTra.DataStructures.DataSets.DataCollectionState.Stopped AndAlso dataY.DataCollectionState = DortaTra.DataStructures.DataSets.DataCollectionState.Stopped) Then
								Result = (-1)
							ElseIf (dataX.DataCollectionState = DortaTra.DataStructures.DataSets.DataCollectionState.Stopped AndAlso dataY.DataCollectionState <> DortaTra.DataStructures.DataSets.DataCollectionState.Stopped) Then
								Result = (1)
							Else
								' Optional Refine on Alphabetically ("Name")
								Result = (dataX.Config.CompareTo(dataY.Config))
							End If
						End If
					End If
				End If

				' Changed because of IComparer Implementation
				If (DirectCast(x, ListViewItem).ListView.Sorting = SortOrder.Descending) Then result *= -1
				' With ListViewItemSorter set, the ListView uses this result as returned. The
				' Descending direction is therefore applied just above by negating Result.
				Return (Result)
			End Function

		End Class

#End Region

	End Class

End Namespace
