Imports DortaTra.Core
Imports DortaTra.DataStructures
Imports DortaTra.DataStructures.Instrumentation.Drivers
Imports DortaTra.WinForms

Namespace DataCollection.RealTime
''' <summary>
''' Setup dialog for the mini manifold controller driver. Config must be set before the form is
''' shown. The timing, sequence and location mapping are read from and written back to that config's
''' parameters.
''' </summary>
Public Class FormSetupDriverLorledorMiniManifoldController
  Implements IFormSetupDriver

  'driver config object
  Private m_cfgDriver As ConfigDriver = Nothing

  'manifold positions image labels
  Private Shared s_ilstPositions As ImageList = New ImageList

  'instrument contact config object
  Private m_cfgContact As ConfigInstrumentContact = Nothing

  ''' <summary>
  ''' Runs once for all instances. Icon i stands for valve position i + 1, and every list sets
  ''' ImageIndex = position - 1, so this order must stay 01 to 06.
  ''' </summary>
  Shared Sub New()
    'load the icons for the 6 positions (16x16)
    If Not s_ilstPositions Is Nothing Then
      s_ilstPositions.Images.Add(Images.MiniManifoldPosition01_16x16)
      s_ilstPositions.Images.Add(Images.MiniManifoldPosition02_16x16)
      s_ilstPositions.Images.Add(Images.MiniManifoldPosition03_16x16)
      s_ilstPositions.Images.Add(Images.MiniManifoldPosition04_16x16)
      s_ilstPositions.Images.Add(Images.MiniManifoldPosition05_16x16)
      s_ilstPositions.Images.Add(Images.MiniManifoldPosition06_16x16)
    End If
  End Sub

  Public Sub New()
    InitializeComponent()
  End Sub

  '
  '  form load
  '
  Private Sub FormSetupDriverLorledorMiniManifoldController_Load(sender As Object, e As EventArgs) Handles Me.Load
    'check if the driver object is set
    If m_cfgDriver Is Nothing Then
      ' Without a config there is nothing to edit, so the dialog closes with Abort.
      DialogResult = DialogResult.Abort
      Return
    End If

    'get the settings from the driver config
    Dim sValue As String

    'locals
    Dim cfgLocation As DataStructures.Locations.ConfigLocation
    Dim itmPosition As ListViewItem
    Dim iPos As Integer

    '*******************
    'set the timing tab
    '*******************
    'purge time
    sValue = m_cfgDriver.Parameters.Param("purge_time")
    ' An empty or non-numeric parameter keeps the default of 15 seconds.
    Dim iPurgeTime As Integer = 15
    If sValue.Length > 0 Then
      Try
        iPurgeTime = Integer.Parse(sValue)
      Catch
      End Try
    End If
    ' The picker edits only a time of day, so the seconds are added to a fixed base date (e.g. 600
    ' shows as 00:10:00). A stored value of 86400 or more rolls into the next day, and OK later
    ' reads only hour, minute and second.
    dtpPurgeTime.Value = New Date(2000, 1, 1).Add(New TimeSpan(0, 0, iPurgeTime))

    'sample time
    sValue = m_cfgDriver.Parameters.Param("sample_time")
    Dim iSampleTime As Integer = 600
    If sValue.Length > 0 Then
      Try
        iSampleTime = Integer.Parse(sValue)
      Catch
      End Try
    End If
    dtpSampleTime.Value = New Date(2000, 1, 1).Add(New TimeSpan(0, 0, iSampleTime))

    'hold time
    sValue = m_cfgDriver.Parameters.Param("hold_time")
    Dim iHoldTime As Integer = 0
    If sValue.Length > 0 Then
      Try
        iHoldTime = Integer.Parse(sValue)
      Catch
      End Try
    End If
    dtpHoldTime.Value = New Date(2000, 1, 1).Add(New TimeSpan(0, 0, iHoldTime))

    '************************************
    'initialize the sequence display grid
    '************************************
    lstSequence.SmallImageList = s_ilstPositions
    ' Must run after the pickers are set, because it reads the same parameters for the times shown
    ' in each row.
    BuildSequenceListView()

    '*****************************************
    'initialize the location mapping grid view
    '*****************************************
    lstPositions.BeginUpdate()
    lstPositions.Items.Clear()

    For iPos = 1 To 6
      itmPosition = New ListViewItem(iPos.ToString("00"))
      If Not itmPosition Is Nothing Then
        'valve#(1-6)
        sValue = "position_{0:00}_location"
        sValue = String.Format(sValue, iPos)
        sValue = m_cfgDriver.Parameters.Param(sValue)
        ' An unset position maps to location ID iPos - 1, e.g. position 1 gives 0.
        Dim iLocationID As Integer = iPos - 1
        If sValue.Length > 0 Then
          Try
            iLocationID = Integer.Parse(sValue)
          Catch
          End Try
        End If

        'set the location name code
        cfgLocation = DortaTra.Database.Locations.LocationServices.Items(iLocationID)
        If Not cfgLocation Is Nothing Then
          sValue = cfgLocation.NameLong
        Else
          ' An ID with no known location still gets a display name built from the ID.
          sValue = DortaTra.Database.Locations.LocationServices.BuildNameLong(iLocationID)
        End If

        itmPosition.SubItems.Add(sValue)
        ' Tag holds the location ID as Integer; btnSetLocation_Click and btnOK_Click DirectCast it
        ' back.
        itmPosition.Tag = iLocationID

        lstPositions.Items.Add(itmPosition)
      End If
    Next

    If lstPositions.Items.Count > 0 Then
      lstPositions.Items(0).Focused = True
      lstPositions.Items(0).Selected = True
    End If
    ' -2 sizes the last column to fill the remaining width.
    lstPositions.Columns(1).Width = -2
    lstPositions.EndUpdate()
  End Sub

  '
  ' sequence selected - catch if opened - show setup
  '
  Private Sub tabMain_SelectedIndexChanged(sender As Object, e As EventArgs) Handles tabMain.SelectedIndexChanged
    ' Every row shows the same times from the timing tab, so they are refreshed whenever this tab
    ' is opened.
    If tabMain.SelectedTab Is pgSequence Then
      UpdateSequenceListView()
    End If
  End Sub

  '
  ' sequence adding to sequence list
  '
  Private Sub btnPositionAdd_Click(sender As Object, e As EventArgs) Handles btnPositionAdd.Click
    'make sure we don't try to add more than 32
    If lstSequence.Items.Count >= 32 Then
      ' 32 is the number of sequence_NN_position keys read and cleared below.
      MessageBox.Show(Strings.ErrorRTDriverCantAddMoreManifoldSequencePositions, MessageBoxType.Exclamation)
      Return
    End If

    'initialized with zero time offset
    Dim dt0 As Date = New Date(2000, 1, 1)

    'get the selected item - null if empty
    Dim itmSel As ListViewItem = Nothing
    If lstSequence.SelectedItems.Count > 0 Then itmSel = lstSequence.SelectedItems.Item(0)

    'get the selected index or use EOF
    Dim iListIndex As Integer = lstSequence.Items.Count
    ' A new entry is inserted before the selected row, or appended when nothing is selected.
    If Not itmSel Is Nothing Then iListIndex = itmSel.Index

    'display the manifold selection window
    Using frm As New FormSelectManifoldPosition()
    If Not frm Is Nothing Then
      'pass the position icons and default to 1st position
      frm.PositionImageList = s_ilstPositions
      frm.SelectedPosition = 1

      If frm.ShowDialog() = DialogResult.OK Then
        'get the new valve position we will use this as the sequence item id
        Dim valvePosition As Integer = frm.SelectedPosition

        lstSequence.BeginUpdate()

        'make a sequence item
        itmSel = New ListViewItem(valvePosition.ToString("00"))
        If Not itmSel Is Nothing Then
          itmSel.SubItems.Add((dtpPurgeTime.Value.Subtract(dt0)).ToString())
          itmSel.SubItems.Add((dtpSampleTime.Value.Subtract(dt0)).ToString())
          itmSel.SubItems.Add((dtpHoldTime.Value.Subtract(dt0)).ToString())

          'store id (actual valve position) in tag
          itmSel.Tag = valvePosition

          'set icon
          itmSel.ImageIndex = valvePosition - 1

          'add the item
          If iListIndex >= lstSequence.Items.Count Then
            lstSequence.Items.Add(itmSel)
          Else
            lstSequence.Items.Insert(iListIndex, itmSel)
          End If

          'set as selected item - ensure it appears in view
          itmSel.Selected = True
          itmSel.EnsureVisible()

          'size the last column
          lstSequence.Columns.Item(lstSequence.Columns.Count - 1).Width = -2
        End If

        lstSequence.EndUpdate()
      End If
    End If
    End Using
  End Sub

  '
  ' sequency changing position id
  '
  Private Sub btnPositionChange_Click(sender As Object, e As EventArgs) Handles btnPositionChange.Click
    If lstSequence.SelectedItems.Count <= 0 Then Return

    'get the selected item
    Dim itmSel As ListViewItem = lstSequence.SelectedItems.Item(0)
    If itmSel Is Nothing Then Return

    'derived from the current position
    Dim iPosition As Integer = DirectCast(itmSel.Tag, Integer)

    'show the dialog
    ' - pass the position icons and the current position
    Using frm As New FormSelectManifoldPosition
    If frm Is Nothing Then Return
    frm.PositionImageList = s_ilstPositions
    frm.SelectedPosition = iPosition

    If frm.ShowDialog() <> Windows.Forms.DialogResult.OK Then Return

    'update the item with the new position - set tag, index and text to new position
    iPosition = frm.SelectedPosition
    itmSel.Tag = iPosition
    ' The icon always follows the valve position.
    itmSel.ImageIndex = iPosition - 1
    itmSel.Text = iPosition.ToString("00")
    End Using
  End Sub

  '
  ' sequence position change event generated by list item was activated (Double clicked - we want to change the position)
  '
  Private Sub lstSequence_ItemActivate(sender As Object, e As EventArgs) Handles lstSequence.ItemActivate
    ' Activating a row (double-click or Enter) is the same as pressing Change.
    btnPositionChange_Click(Me, EventArgs.Empty)
  End Sub

  '
  ' sequency removeing position id
  '
  Private Sub btnPositionRemove_Click(sender As Object, e As EventArgs) Handles btnPositionRemove.Click
    If lstSequence.SelectedItems.Count <= 0 Then Return

    'get the selected item
    Dim itmSel As ListViewItem = lstSequence.SelectedItems.Item(0)
    If itmSel Is Nothing Then Return

    'cache the position (index)
    Dim iPosition As Integer = itmSel.Index

    'don't remove it if it is the last item
    If lstSequence.Items.Count <= 1 Then
      ' The sequence always keeps at least one entry.
      MessageBox.Show(Strings.ErrorRTDriverCantRemoveLastManifoldSequencePosition, MessageBoxType.Error)
      Return
    End If

    '1. remove the item
    lstSequence.Items.Remove(itmSel)

    '2. set the selected item using the cached index, if less than count (assume we removed the last one selected)
    If iPosition >= lstSequence.Items.Count Then iPosition = lstSequence.Items.Count - 1
    ' Reselect the row now at the removed index, or the new last row if the last one was removed.
    If iPosition >= 0 Then
      itmSel = lstSequence.Items.Item(iPosition)
      itmSel.Selected = True
      itmSel.EnsureVisible()
    End If
  End Sub

  Private Sub btnPositionUp_Click(sender As Object, e As EventArgs) Handles btnPositionUp.Click
    MoveSequenceItem(True)
  End Sub
  Private Sub btnPositionDown_Click(sender As Object, e As EventArgs) Handles btnPositionDown.Click
    MoveSequenceItem(False)
  End Sub

  Private Sub btnSetLocation_Click(sender As Object, e As EventArgs) Handles btnSetLocation.Click
    If lstPositions.SelectedItems.Count <= 0 Then Return

    'get the selected item
    Dim itmSel As ListViewItem = lstPositions.SelectedItems(0)
    If itmSel Is Nothing Then Return

    'get the location currently mapped to this postion
    Dim iLocationID As Integer = DirectCast(itmSel.Tag, Integer)
    ' Location IDs outside 1 to 999 (e.g. the default 0 for position 1) start the selector at 1.
    If iLocationID < DortaTra.DataStructures.Locations.Constants.MinLocationID OrElse iLocationID > DortaTra.DataStructures.Locations.Constants.MaxLocationID Then iLocationID = 1

    Using frm As New Client.Locations.FormSelectLocation
    If frm Is Nothing Then Return
    frm.LocationID = iLocationID

    If frm.ShowDialog() <> DialogResult.OK Then Return
    ' Nothing changed, so the row is left as it is.
    If frm.LocationID = iLocationID Then Return

    iLocationID = frm.LocationID
    Dim cfgLocation As DataStructures.Locations.ConfigLocation = DortaTra.Database.Locations.LocationServices.Items(iLocationID)
    ' An ID with no known location leaves the mapping unchanged.
    If cfgLocation Is Nothing Then Return

    'set the location on the grid
    itmSel.SubItems(1).Text = cfgLocation.NameLong
    itmSel.Tag = iLocationID

    lstPositions.Update()
    End Using
  End Sub

  '
  ' Location mapping going to change position
  '
  Private Sub lstPositions_ItemActivate(sender As Object, e As EventArgs) Handles lstPositions.ItemActivate
    btnSetLocation_Click(Me, EventArgs.Empty)
  End Sub

  '
  ' OK button clicked
  '
  Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
    ' None keeps the dialog open when a check below fails (btnOK carries no DialogResult: Mono
    ' would close on it).
    DialogResult = DialogResult.None

    'make sure we have a valid config object
    If m_cfgDriver Is Nothing Then Return

    'lose the focus of the current control
    btnOK.Focus()

    'get the time entries from the form
    Dim iPurgeTime As Integer = dtpPurgeTime.Value.Second + dtpPurgeTime.Value.Minute * 60 + dtpPurgeTime.Value.Hour * 3600
    ' Seconds since midnight of the picker value, e.g. 00:10:00 gives 600. The date part is
    ' ignored, so the maximum is 23:59:59, which is 86399.
    Dim iSampleTime As Integer = dtpSampleTime.Value.Second + dtpSampleTime.Value.Minute * 60 + dtpSampleTime.Value.Hour * 3600
    Dim iHoldTime As Integer = dtpHoldTime.Value.Second + dtpHoldTime.Value.Minute * 60 + dtpHoldTime.Value.Hour * 3600

    'validate the entries as needed
    Dim sError As String
    Dim iMin As Integer
    Dim iMax As Integer

    'purge time
    If iPurgeTime < 5 OrElse iPurgeTime > 86399 Then
      sError = Strings.ErrorRTDriverBadPurgeTime
      ' Purge time must be 5 to 86399 seconds. The bounds are shown as h:mm:ss, e.g. 00:00:05 and
      ' 23:59:59.
      iMin = 5
      iMax = 86399
      sError = String.Format(sError, New TimeSpan(0, 0, iMin).ToString(), New TimeSpan(0, 0, iMax).ToString())

      MessageBox.Show(sError, MessageBoxType.Error)
      dtpPurgeTime.Focus()
      Return
    End If

    'sample time
    If iSampleTime < 30 OrElse iSampleTime > 86399 Then
      sError = Strings.ErrorRTDriverBadSampleTime
      ' Sample time must be 30 to 86399 seconds.
      iMin = 30
      iMax = 86399
      sError = String.Format(sError, New TimeSpan(0, 0, iMin).ToString(), New TimeSpan(0, 0, iMax).ToString())

      MessageBox.Show(sError, MessageBoxType.Error)
      dtpSampleTime.Focus()
      Return
    End If

    'hold time
    If iHoldTime < 0 OrElse iHoldTime > 86399 Then
      sError = Strings.ErrorRTDriverBadHoldTime
      iMin = 0
      iMax = 86399
      sError = String.Format(sError, New TimeSpan(0, 0, iMin).ToString(), New TimeSpan(0, 0, iMax).ToString())

      MessageBox.Show(sError, MessageBoxType.Error)
      dtpHoldTime.Focus()
      Return
    End If

    'update the driver parameters
    m_cfgDriver.Parameters.Param("purge_time") = iPurgeTime.ToString()
    m_cfgDriver.Parameters.Param("sample_time") = iSampleTime.ToString()
    m_cfgDriver.Parameters.Param("hold_time") = iHoldTime.ToString()

    'write the sequence list to the driver parameters
    Dim itmSeq As ListViewItem
    Dim sTemp As String
    ' Keys follow list order, 1-based. The third row writes sequence_03_position with its valve
    ' position as two digits, e.g. "04".
    For Each itmSeq In lstSequence.Items
      If Not itmSeq Is Nothing Then
        sTemp = "sequence_{0:00}_position"
        sTemp = String.Format(sTemp, itmSeq.Index + 1)
        m_cfgDriver.Parameters.Param(sTemp) = DirectCast(itmSeq.Tag, Integer).ToString("00")
      End If
    Next

    'clear the rest of the sequence list configs (1 to 32)
    Dim iIndex As Integer
    ' Keys left over from a longer earlier sequence are blanked, so the reader stops at the new
    ' end. With 5 entries, keys 06 to 32 are cleared if present.
    For iIndex = lstSequence.Items.Count + 1 To 32
      sTemp = "sequence_{0:00}_position"
      sTemp = String.Format(sTemp, iIndex)
      If m_cfgDriver.Parameters.Contains(sTemp) Then m_cfgDriver.Parameters.Param(sTemp) = String.Empty
    Next

    'write the positions list to the driver parameters
    Dim itmPos As ListViewItem
    ' Rows are always 01 to 06 in order, so the row index gives the position number of
    ' position_NN_location.
    For Each itmPos In lstPositions.Items
      If Not itmPos Is Nothing Then
        sTemp = "position_{0:00}_location"
        sTemp = String.Format(sTemp, itmPos.Index + 1)
        m_cfgDriver.Parameters.Param(sTemp) = DirectCast(itmPos.Tag, Integer).ToString("00")
      End If
    Next

    'return OK
    DialogResult = DialogResult.OK
  End Sub

  '
  ' driver config object
  '
  Public Property Config() As ConfigDriver Implements IFormSetupDriver.Config
    Get
      Return m_cfgDriver
    End Get
    Set(value As ConfigDriver)
      m_cfgDriver = value
    End Set
  End Property

  '
  ' driver instrument contact config object
  '
  Public Property InstrumentContact() As ConfigInstrumentContact Implements IFormSetupDriver.InstrumentContact
    Get
      Return m_cfgContact
    End Get
    Set(value As ConfigInstrumentContact)
      m_cfgContact = value
    End Set
  End Property

  '
  ' the form
  '
  Public ReadOnly Property Form() As System.Windows.Forms.Form Implements IFormSetupDriver.Form
    Get
      Return Me
    End Get
  End Property

  '
  ' build the sequence list from the driver parameters
  '
  Private Sub BuildSequenceListView()
    'clear the list
    lstSequence.Items.Clear()

    'make sure we have config and parameter collections first
    If m_cfgDriver Is Nothing OrElse m_cfgDriver.Parameters Is Nothing Then Return

    'start off with times
    Dim iTime As Integer
    Dim sPurgeTime As String
    Dim sSampleTime As String
    Dim sHoldTime As String
    Dim sTemp As String

    'purge time
    iTime = 15
    ' Unlike the load code, a parse failure here, including an empty value, keeps the default.
    sTemp = m_cfgDriver.Parameters.Param("purge_time")
    Try
      iTime = Integer.Parse(sTemp)
    Catch
    End Try
    ' The TimeSpan text, e.g. 600 gives "00:10:00", has the same format as the picker differences
    ' used when adding or refreshing rows.
    sPurgeTime = New TimeSpan(0, 0, iTime).ToString()

    'sample time
    iTime = 600
    sTemp = m_cfgDriver.Parameters.Param("sample_time")
    Try
      iTime = Integer.Parse(sTemp)
    Catch
    End Try
    sSampleTime = New TimeSpan(0, 0, iTime).ToString()

    'hold time
    iTime = 0
    sTemp = m_cfgDriver.Parameters.Param("hold_time")
    Try
      iTime = Integer.Parse(sTemp)
    Catch
    End Try
    sHoldTime = New TimeSpan(0, 0, iTime).ToString()

    '(32) sequencing time events
    Dim itmSeq As ListViewItem
    Dim iPos As Integer
    Dim iValvePosition As Integer

    lstSequence.BeginUpdate()

    For iPos = 1 To 32
      'get the valve position
      sTemp = "sequence_{0:00}_position"
      sTemp = String.Format(sTemp, iPos)
      sTemp = m_cfgDriver.Parameters.Param(sTemp).Trim()
      ' Reading stops at the first empty key after the first. An empty first key still yields one
      ' entry, with valve position 1, so the list never starts empty.
      If sTemp.Length <= 0 AndAlso iPos > 1 Then Exit For

      'get sequence valve position out of param config - default to the sequence index
      iValvePosition = iPos
      Try
        iValvePosition = Integer.Parse(sTemp)
      Catch
      End Try

      'keep the position within 1 to 6
      If iValvePosition < 1 Then
        iValvePosition = 1
      ElseIf iValvePosition > 6 Then
        iValvePosition = 6
      End If

      itmSeq = lstSequence.Items.Add(iValvePosition.ToString("00"))
      If Not itmSeq Is Nothing Then
        ' Tag holds the valve position as Integer; btnOK_Click, btnPositionChange_Click and
        ' MoveSequenceItem DirectCast it back.
        itmSeq.Tag = iValvePosition
        itmSeq.ImageIndex = iValvePosition - 1
        itmSeq.SubItems.Add(sPurgeTime)
        itmSeq.SubItems.Add(sSampleTime)
        itmSeq.SubItems.Add(sHoldTime)
      End If
    Next

    If lstSequence.Items.Count > 0 Then
      lstSequence.Items.Item(0).Selected = True
      lstSequence.Items.Item(0).EnsureVisible()
    End If

    'size the last column
    lstSequence.Columns.Item(lstSequence.Columns.Count - 1).Width = -2

    lstSequence.EndUpdate()
  End Sub

  'update the event list display
  Private Sub UpdateSequenceListView()
    'get the interval times out
    Dim dt0 As Date = New Date(2000, 1, 1)
    Dim sPurgeTime As String = (dtpPurgeTime.Value.Subtract(dt0)).ToString()
    Dim sSampleTime As String = (dtpSampleTime.Value.Subtract(dt0)).ToString()
    Dim sHoldTime As String = (dtpHoldTime.Value.Subtract(dt0)).ToString()

    'update the list
    Dim itmSeq As ListViewItem

    lstSequence.BeginUpdate()
    For Each itmSeq In lstSequence.Items
      If Not itmSeq Is Nothing Then
        itmSeq.SubItems.Item(1).Text = sPurgeTime
        itmSeq.SubItems.Item(2).Text = sSampleTime
        itmSeq.SubItems.Item(3).Text = sHoldTime
      End If
    Next

    lstSequence.EndUpdate()
  End Sub

  'move sequence item
  Private Sub MoveSequenceItem(ByVal bMoveUp As Boolean)
    'make sure we have a selected item to work with
    If lstSequence.SelectedItems.Count <= 0 Then Return

    'get the selected item
    Dim itmSel As ListViewItem = lstSequence.SelectedItems.Item(0)
    If itmSel Is Nothing Then Return

    '1. if it is the 1st item - return - can't move up
    If bMoveUp Then
      If itmSel.Index = 0 Then Return
    Else
      '2. if last item - return - can't move down
      If lstSequence.Items.Count - 1 = itmSel.Index Then Return
    End If

    'get the target item
    Dim itmTarget As ListViewItem = lstSequence.Items.Item(itmSel.Index + Eval.IIf(bMoveUp, -1, +1))
    ' The two items keep their places in the list and only their text, tag, icon and times are
    ' swapped. Selecting the target afterwards makes the selection follow the moved entry.
    If itmTarget Is Nothing Then Return

    'begin item updates
    lstSequence.BeginUpdate()

    'swap the properties and subitem values
    Dim sTemp As String = itmSel.Text
    itmSel.Text = itmTarget.Text
    itmTarget.Text = sTemp
    Dim iTemp As Integer

    iTemp = DirectCast(itmSel.Tag, Integer)
    itmSel.Tag = itmTarget.Tag
    itmTarget.Tag = iTemp

    iTemp = itmSel.ImageIndex
    itmSel.ImageIndex = itmTarget.ImageIndex
    itmTarget.ImageIndex = iTemp

    'now the subitems
    Dim iSubItem As Integer
    ' Subitem 0 is the item text swapped above, so only columns 1 and up are swapped here.
    For iSubItem = lstSequence.Columns.Count - 1 To 1 Step -1
      sTemp = itmSel.SubItems.Item(iSubItem).Text
      itmSel.SubItems.Item(iSubItem).Text = itmTarget.SubItems.Item(iSubItem).Text
      itmTarget.SubItems.Item(iSubItem).Text = sTemp
    Next

    'select and show the target 
    itmTarget.Selected = True
    itmTarget.EnsureVisible()

    lstSequence.EndUpdate()
  End Sub
End Class

End Namespace
