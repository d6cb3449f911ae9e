' Shows a dialog that lists location numbers from MinLocationID to MaxLocationID and returns the
' one the user confirms through LocationID. When the form loads, LoadLocations first works out
' which locations are already in use. A location counts as used if an instrument contact names it
' directly, or if its driver's parameters name it. Used locations are hidden unless both
' m_showUsedLocations and m_allowUsedLocations are True. The checkbox handler clears the list and
' calls LoadLocations again. OK and item activation write the chosen Tag into m_iLocID.
Namespace Locations
Public Class FormSelectLocation
    ''' <summary>
    ''' Location to preselect on load and the result after OK; callers set it through LocationID
    ''' before showing the dialog.
    ''' </summary>
    Private m_iLocID As Integer = 1
    Private m_allowUsedLocations As Boolean = True
    Private m_showUsedLocations As Boolean = False
    Public Sub New()
        MyBase.New()
        'This call is required by the WinForms Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call.
        Me.chkBoxShowLocations.Checked = m_showUsedLocations
    End Sub

    ''' <summary>
    ''' When allowUsedLocations is False, the checkbox is disabled and used locations are hidden
    ''' whatever showUsedLocations says.
    ''' </summary>
    Public Sub New(Optional ByVal allowUsedLocations As Boolean = True, Optional ByVal showUsedLocations As Boolean = False)
        MyBase.New()
        'This call is required by the WinForms Designer.
        m_allowUsedLocations = allowUsedLocations
        m_showUsedLocations = showUsedLocations
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call.
        Me.chkBoxShowLocations.Checked = m_showUsedLocations
        Me.chkBoxShowLocations.Enabled = m_allowUsedLocations
    End Sub

#Region " Private Functions "
    Private Sub FormSelectLocation_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LoadLocations()
    End Sub

    Private Sub LoadLocations()
        ' get location number using contact list and contact interface list
        Dim cc As List(Of DataStructures.Instrumentation.Drivers.ConfigInstrumentContact) = _
            DortaTra.Database.Instrumentation.InstrumentContactServices.InstrumentContacts.OfType(Of DataStructures.Instrumentation.Drivers.ConfigInstrumentContact).ToList()
        Dim ccl As List(Of LocationDetails) = _
            cc.SelectMany(Function(cts) cc.Select(Function(contact) DortaTra.Database.Instrumentation.ConnectionServices.GetConnection(contact.ConnectionType, contact.ConnectionID)).Where(Function(connection) connection.ConnectionID.Equals(cts.ConnectionID)).DefaultIfEmpty(),
            Function(cts As DataStructures.Instrumentation.Drivers.ConfigInstrumentContact, con As DataStructures.Instrumentation.IO.ConfigConn) New With {.cts = cts, .con = con}).
            SelectMany(Function(join) DortaTra.Database.DriverServices.Drivers.OfType(Of DataStructures.Instrumentation.Drivers.ConfigDriver).Where(Function(driver) driver.DriverID.Equals(join.cts.DriverID)).DefaultIfEmpty(),
            Function(join, driver) New LocationDetails With {.Contact = join.cts, .Connection = join.con, .Driver = driver}).ToList()

        Dim locDict As New Dictionary(Of Integer, List(Of LocationDetails))
        ' need to parse parameters to find locations
        Dim sLocLinePattern = "analog_{0:00}_location".Replace("{0:00}", "[0-9]+")
        ccl.ForEach(Sub(loc)
                        ' Each location number maps to every LocationDetails that claims it,
                        ' starting with the contact's own LocationID.
                        If locDict.ContainsKey(loc.Contact.LocationID) Then
                            locDict.Item(loc.Contact.LocationID).Add(loc)
                        Else
                            locDict.Add(loc.Contact.LocationID, New List(Of LocationDetails) From {loc})
                        End If
                        ' find location on the driver parameter - update the address list so only the entered addresses are displayed
                        If loc.Driver IsNot Nothing Then
                            ' find all parameters with location info
                            loc.Driver.Parameters.OfType(Of DataStructures.Instrumentation.Drivers.ConfigDriverParam) _
                            .Where(Function(param) System.Text.RegularExpressions.Regex.Match(param.Key, sLocLinePattern).Success _
                            ).Where(Function(param) Integer.TryParse(param.Value, Nothing)).Select(Function(param) Integer.Parse(param.Value)).ToList() _
                            .ForEach(Sub(locNum)
                                         If locDict.ContainsKey(locNum) Then
                                             locDict.Item(locNum).Add(loc)
                                         Else
                                             locDict.Add(locNum, New List(Of LocationDetails) From {loc})
                                         End If
                                     End Sub)
                        End If
                    End Sub)
        ' draw the device locations into the list
        If (Me.lstLocations.Items.Count <= 0) Then
            Dim temp As List(Of ListViewItem) = New List(Of ListViewItem)
            Me.Cursor = Cursors.WaitCursor
            Me.lstLocations.BeginUpdate()
            Dim locDet As LocationDetails = Nothing
            Dim sAssignedFormat As String = "Type: {0} Conn: {1} Address: {2}"
            Dim sAss As String = ""
            ' Missing locations and used locations are checked for every ID in the range.
            For i As Integer = DortaTra.DataStructures.Locations.Constants.MinLocationID To DortaTra.DataStructures.Locations.Constants.MaxLocationID
                Dim loc As DataStructures.Locations.ConfigLocation = DortaTra.Database.Locations.LocationServices.Items(i)
                ' VB's And binds tighter than Or and neither short-circuits. The test reads: skip
                ' if there is no location, or if it is used and either showing or allowing used
                ' locations is off.
                If loc Is Nothing Or locDict.ContainsKey(i) And (Me.m_showUsedLocations = False Or Me.m_allowUsedLocations = False) Then
                    Continue For
                End If
                ' Text is zero-padded, so 7 shows as "007". The integer Tag is what sorting and
                ' FindItem use.
                Dim itm = New System.Windows.Forms.ListViewItem(i.ToString("000"))
                itm.Tag = i
                itm.SubItems(0).Tag = i
                itm.SubItems.Add(loc.NameLong)
                If locDict.ContainsKey(i) Then
                    ' Only the first entry for a location is described in the assignment column.
                    locDet = locDict(i).First
                    Dim status = DortaTra.Database.Instrumentation.InstrumentContactServices.GetInstrumentContactStatus(locDet.Contact.ContactID)
                    Try
                        ' If there is no status or the InstrumentID is negative, shows driver
                        ' type, connection and address. Otherwise it shows the instrument's name.
                        sAss = If(status Is Nothing OrElse status.InstrumentID < 0, String.Format(sAssignedFormat, locDet.Driver.DriverType.Name, locDet.Connection.Name, locDet.Contact.InstrumentAddress), DortaTra.Database.Instrumentation.Devices.InstrumentServices.Items(status.InstrumentID).Name)
                    Catch ex As Exception
                        ' Covers a Nothing Driver or Connection from the outer joins, or any
                        ' failing lookup.
                        sAss = "Assigned"
                    End Try
                    itm.SubItems.Add(sAss)
                End If
                temp.Add(itm)
            Next
            Me.lstLocations.Items.AddRange(temp.ToArray())
            ' A width of -2 asks WinForms to auto-size the name column.
            Me.lstLocations.Columns(1).Width = -2
            Dim lvItmSort = New Bribelio.WinForms.ListViewItemSorter(m_listViewExtender)
            Dim rule As Bribelio.WinForms.ListViewSortColumnRules = New Bribelio.WinForms.ListViewSortColumnRules(0)
            ' Column 0 compares the integer Tags, giving numeric rather than text order; column 1
            ' sorts by its text.
            rule.Comparer = New Bribelio.WinForms.ListViewSubItemTagComparer()
            lvItmSort.SortColumnRules.Add(rule)
            rule = New Bribelio.WinForms.ListViewSortColumnRules(1)
            lvItmSort.SortColumnRules.Add(rule)
            Me.lstLocations.ListViewItemSorter = lvItmSort
            Me.lstLocations.Sorting = SortOrder.Ascending
            Me.lstLocations.EndUpdate()
            Me.Cursor = Cursors.Default
        End If
        Me.lstLocations.Focus()

        ' select the current location
        Dim itmExisting = DortaTra.WinForms.ListViewItemTag.FindItem(Me.m_iLocID, Me.lstLocations)
        ' Falls back to the first row when the stored ID is not listed, such as a used location
        ' that is now hidden.
        If itmExisting Is Nothing AndAlso Me.lstLocations.Items.Count > 0 Then
            itmExisting = Me.lstLocations.Items(0)
        End If
        If itmExisting IsNot Nothing Then
            itmExisting.Focused = True
            itmExisting.Selected = True
            Me.lstLocations.EnsureVisible(itmExisting.Index)
        End If
    End Sub

    Private Sub lstLocations_ItemActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstLocations.ItemActivate
        Call btnOK_Click(sender, e)
    End Sub
    ''' <summary>
    ''' Runs both for the button and for list activation, such as a double-click.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' None keeps the dialog open until a selection is confirmed (btnOK carries no DialogResult:
        ' Mono would close on it).
        DialogResult = Windows.Forms.DialogResult.None
        If Me.lstLocations.SelectedItems.Count <= 0 Then
            DortaTra.WinForms.MessageBox.Show(Core.Strings.ErrorLocationMustSelect, DortaTra.WinForms.MessageBoxType.WarningOKCancel)
            Me.lstLocations.Focus()
            Exit Sub
        End If
        Dim lvItmAssign As ListViewItem = Me.lstLocations.SelectedItems(0)
        ' Tag was set to the boxed integer location number when the row was built, so the
        ' DirectCast holds.
        Me.m_iLocID = DirectCast(lvItmAssign.Tag, Integer)
        ' Setting OK closes the modal dialog; callers then read LocationID.
        DialogResult = Windows.Forms.DialogResult.OK
    End Sub
#End Region

#Region " Public Functions "
    Public Property LocationID() As Integer
        Get
            Return Me.m_iLocID
        End Get
        Set(ByVal value As Integer)
            ' Out-of-range values are replaced by 1. For example, MaxLocationID + 1 becomes 1.
            If value < DortaTra.DataStructures.Locations.Constants.MinLocationID OrElse value > DortaTra.DataStructures.Locations.Constants.MaxLocationID Then value = 1
            Me.m_iLocID = value
        End Set
    End Property
#End Region

    Private Sub chkBoxShowLocations_CheckedChanged(sender As Object, e As EventArgs) Handles chkBoxShowLocations.CheckedChanged
        ' reload automatically triggered when checked state changes
        Me.m_showUsedLocations = Me.chkBoxShowLocations.Checked
        ' Clearing is required because LoadLocations skips rebuilding when the list already has
        ' items.
        Me.lstLocations.Items.Clear()
        LoadLocations()
    End Sub
End Class
End Namespace
