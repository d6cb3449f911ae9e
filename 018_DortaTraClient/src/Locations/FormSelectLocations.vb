Option Explicit On
Option Strict On

Imports lnqs = DortaTra.DataStructures
Imports lndb = DortaTra.Database

Imports Bribelio.WinForms


Namespace Locations

Public Class FormSelectLocations

   ''' <summary>
   ''' Defaults to one location. Zero or less lifts the limit.
   ''' </summary>
   Dim m_iMaxSelect As Integer = 1
   Dim m_iMaxShortLocationNameLength As Integer = 8
   Dim m_lstLocIDs() As Integer = Nothing

   ''' <summary>
   ''' Gets or sets the maximum number of allow location(s) to be selected
   ''' </summary>
   ''' <returns>Returns the maximum number of allow location(s) to be selected</returns>
   ''' <remarks>By setting the value 0 to this property, the user will be allow to select
   ''' unlimited number of locations.</remarks>
   Public Property MaxSelection() As Integer
      Get
         Return m_iMaxSelect
      End Get
      Set( _
      ByVal value As Integer)
         m_iMaxSelect = value
      End Set
   End Property

   ''' <summary>
   ''' Gets or sets the maximum allowable length of the short location (number) name
   ''' </summary>
   ''' <returns>Returns the maximum allowable length of the short location (number) name</returns>
   ''' <remarks>A short location (number) name may be at most 8 characters long. But because of
   ''' various setups where the short location (number) may be prefix it can be set to be less
   ''' than 8 characters long.</remarks>
   Public Property MaxShortLocationNameLength() As Integer
      Get
         Return m_iMaxShortLocationNameLength
      End Get
      Set( _
      ByVal value As Integer)
         m_iMaxShortLocationNameLength = value
      End Set
   End Property

   Public ReadOnly Property SelectedLocations() As Integer()
      Get
         Return m_lstLocIDs
      End Get
   End Property

   Private Sub FormSelectLocations_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
      Dim strMaxSelect As String

      ' Zero or less means unlimited, which is the same rule the OK handler applies.
      If m_iMaxSelect > 0 Then
         strMaxSelect = m_iMaxSelect.ToString
      Else
         strMaxSelect = Core.Strings.LocationSelectUnlimited
      End If
      lblMax.Text = String.Format(Core.Strings.LocationMaxSelect, strMaxSelect)

      ' Cleared so SelectedLocations stays Nothing unless OK passes every check.
      m_lstLocIDs = Nothing
      Cursor = Cursors.WaitCursor

      lstLocations.BeginUpdate()

      'Add all of the locations' ID as the numbered item. Also insert the ID in
      'the tag attribute of the list view item, and in the main sub-item (i.e first sub-item)
      'so that it can be used for sorting.

      Dim i As Integer
      ' Location numbers run from 1 to 999. Unconfigured numbers are skipped, and each number is
      ' shown padded, e.g. 7 as "007".
      For i = DortaTra.DataStructures.Locations.Constants.MinLocationID To DortaTra.DataStructures.Locations.Constants.MaxLocationID
         Dim cfgLoc As lnqs.Locations.ConfigLocation = lndb.Locations.LocationServices.Items(i)
         If Not cfgLoc Is Nothing Then
            Dim nodItem As New ListViewItem(i.ToString("000"))
            nodItem.Tag = i
            nodItem.SubItems(0).Tag = i
            nodItem.SubItems.Add(cfgLoc.NameShort)
            nodItem.SubItems.Add(cfgLoc.NameLong)
            lstLocations.Items.Add(nodItem)
         End If
      Next

      ' A width of -2 lets the last column fill the remaining width of the list.
      lstLocations.Columns(2).Width = -2

      'Enable Sorting
      Dim listViewItemSorter As ListViewItemSorter = New ListViewItemSorter(m_listViewExtender)

      'rule for location number sort order
      Dim locSortRule As ListViewSortColumnRules
      ' The number column compares the integer tags, so 10 sorts after 9 rather than before it as
      ' text would.
      locSortRule = New ListViewSortColumnRules(0)
      locSortRule.Comparer = New ListViewSubItemTagComparer
      listViewItemSorter.SortColumnRules.Add(locSortRule)

      'rule for location short name sort order
      listViewItemSorter.SortColumnRules.Add(New ListViewSortColumnRules(1))

      'rule for location long name sort order
      listViewItemSorter.SortColumnRules.Add(New ListViewSortColumnRules(2))

      'Add the sorter to the listview
      lstLocations.ListViewItemSorter = listViewItemSorter
      lstLocations.Sorting = SortOrder.Ascending

      lstLocations.EndUpdate()
      lstLocations.Focus()

      Cursor = Cursors.Default
   End Sub

   Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
      Dim alProposedLocIDs As New ArrayList
      ' None keeps the dialog open on each failed check below (btnOK carries no DialogResult:
      ' Mono would close on it).
      Me.DialogResult = Windows.Forms.DialogResult.None

      Dim objItem As ListViewItem
      If Not alProposedLocIDs Is Nothing Then
         For Each objItem In lstLocations.Items
            If Not objItem Is Nothing AndAlso objItem.Checked Then
               alProposedLocIDs.Add(objItem.Tag)
            End If
         Next

         'Check for the minimum # of location required
         If alProposedLocIDs.Count <= 0 Then
            WinForms.MessageBox.Show(Core.Strings.ErrorLocationSelectAtLeast1, WinForms.MessageBoxType.Error)
            lstLocations.Focus()
            Return
         End If

         'Check for maximum # of location allowed to be selected.
         If m_iMaxSelect > 0 AndAlso alProposedLocIDs.Count > m_iMaxSelect Then
            WinForms.MessageBox.Show( _
                 String.Format(Core.Strings.ErrorLocationSelectedTooMany, m_iMaxSelect.ToString), _
                 WinForms.MessageBoxType.Error)
            lstLocations.Focus()
            Return
         End If

         'Check if the length of the short location (number) name does no exceed
         'the maximum allowable length.
         Dim iLocID As Integer
         For Each iLocID In alProposedLocIDs
            Dim cfgLoc As lnqs.Locations.ConfigLocation = lndb.Locations.LocationServices.Items(iLocID)
            ' A location that no longer exists is skipped here rather than rejected.
            If Not cfgLoc Is Nothing AndAlso cfgLoc.NameShort.Length > m_iMaxShortLocationNameLength Then
               WinForms.MessageBox.Show( _
                    String.Format( _
                       Core.Strings.ErrorLocationSelectedTooLong, _
                       m_iMaxShortLocationNameLength.ToString), _
                    WinForms.MessageBoxType.Error)
               lstLocations.Focus()
               Return
            End If
         Next

         ' The tags are boxed Integers, so the typed ToArray yields an Integer array that the cast
         ' accepts.
         m_lstLocIDs = CType(alProposedLocIDs.ToArray(GetType(Integer)), Integer())
         Me.DialogResult = Windows.Forms.DialogResult.OK
      End If
   End Sub
End Class
End Namespace
