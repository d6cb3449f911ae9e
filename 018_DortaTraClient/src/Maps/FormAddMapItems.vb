Imports Bribelio.DortaTra.Service
Imports Bribelio.DortaTra.Service.Maps
Imports Bribelio.WinForms
Imports DortaTra.Core
Namespace Maps
 ''' <summary>
 ''' Dialog that adds one kind of item to Config, which must be set before it is shown; the map is
 ''' capped at fifty items.
 ''' </summary>
 Public Class FormAddMapItems

  ' map being configured
  Private m_cfgMap As ConfigMap = Nothing

  '----------------------------------------------------------------------------------------------------------------------------
  ' Function Name: Form Event Handlers
  '
  '  Description:  
  '
  'Date     By      Comments
  '----------------------------------------------------------------------------------------------------------------------------

  Private Sub FormAddMapItems_Load(sender As Object, e As EventArgs) Handles MyBase.Load
   ' check conditions under which we can not add at all

   ' check for valid config
   If m_cfgMap Is Nothing OrElse m_cfgMap.Items Is Nothing Then
    ' Setting DialogResult during Load closes the modal dialog at once, so the caller sees Abort
    ' when Config or its Items is missing.
    DialogResult = Windows.Forms.DialogResult.Abort
    Return
   ElseIf m_cfgMap.Items.Count >= 50 Then
    ' if already at limit
    DortaTra.WinForms.MessageBox.Show(String.Format(Strings.ErrorMapItemCantAddMore, 50),
                          DortaTra.WinForms.MessageBoxType.Exclamation)
    ' Abort rather than Cancel, so the caller can tell a full map from the user closing the
    ' dialog.
    DialogResult = Windows.Forms.DialogResult.Abort
    Return
   End If
  End Sub

  Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
   Dim bSuccess As Boolean = False

   ' None keeps the dialog open unless an add succeeds (btnOK carries no DialogResult: Mono
   ' would close on it).
   DialogResult = DialogResult.None

   ' radInstrument starts checked, so one branch always runs unless the radio buttons are changed.
   If radDataSets.Checked Then
    bSuccess = AddDataSets()
   ElseIf radInstrument.Checked Then
    bSuccess = AddInstrument()
   ElseIf radAlarmGroup.Checked Then
    bSuccess = AddAlarmGroup()
   ElseIf radInternetCamera.Checked Then
    bSuccess = AddInternetCamera()
   End If

   If bSuccess Then
    DialogResult = Windows.Forms.DialogResult.OK
   End If

  End Sub

#Region "Properties"
  '----------------------------------------------------------------------------------------------------------------------------
  ' Function Name: Properites
  '
  '  Description:  Public Properties that provides access to configuration data 
  '
  'Date     By      Comments
  '----------------------------------------------------------------------------------------------------------------------------
  ' Map to configure
  Public Property Config As ConfigMap
   Get
    Return m_cfgMap
   End Get
   Set(value As ConfigMap)
    ' Stored as given, so items are added straight into the caller's map.
    m_cfgMap = value
   End Set
  End Property

#End Region
#Region "Private Methods"

  '----------------------------------------------------------------------------------------------------------------------------
  ' Function Name: AddDataSets
  '
  '  Description:  Show dialog for user to select DataSets to add
  '
  'Date     By      Comments
  '----------------------------------------------------------------------------------------------------------------------------
  Private Function AddDataSets() As Boolean
   ' point to show items
   Dim xPt As Single = 0.0F
   Dim yPt As Single = 0.0F
   Dim DataSetID As Integer
   Dim numDuplicates As Integer = 0
   ' check for valid config
   If m_cfgMap Is Nothing Then Return False
   If m_cfgMap.Items Is Nothing Then Return False

   Using frm As New DortaTra.Client.DataSets.FormSelectDataSets
   If frm Is Nothing Then Return False

   ' get the remaining slots for new items
   frm.MaxSelection = 50 - m_cfgMap.Items.Count
   ' Load already rejects a full map, so this only stops a selection dialog with no free slots;
   ' for example, 47 items leaves 3 slots.
   If frm.MaxSelection = 0 Then Return False

   If frm.ShowDialog <> Windows.Forms.DialogResult.OK Then Return False

   ' get dataset IDs that we selected
   For Each DataSetID In frm.SelectedDataSetIDs()
    ' first see if the dataset already exists in the item collection
    Dim cfgNewItem As ConfigMapItem = ConfigMapItemDataSet.GetFromCollection(m_cfgMap.Items, DataSetID)
    ' Items are matched by data set ID; repeats are counted and skipped, not added twice.
    If cfgNewItem IsNot Nothing Then
     ' dataset already exists in collection of map items, so skip it
     numDuplicates += 1
     Continue For
    End If
    ' add one
    cfgNewItem = New ConfigMapItemDataSet(DataSetID)
    If cfgNewItem Is Nothing Then Continue For

    ' set position on map
    cfgNewItem.Point = New PointF(xPt, yPt)
    ' adds item to the map
    m_cfgMap.Items.Add(cfgNewItem)

    ' now increment the x point
    xPt += 0.1F
    ' Positions are fractions of the map image, stepping 0.1 across a row and then 0.1 down. Every
    ' call starts again at 0,0, so new items can sit on top of earlier ones.
    If xPt >= 0.9F Then
     ' exceeded the width of the image, reset x to start
     xPt = 0.0F
     ' increment by the y point
     yPt += 0.1F
     If yPt >= 0.9F Then yPt = 0.0F
    End If

   Next
   End Using

   ' now see if we found duplicates
   If numDuplicates > 0 Then
    ' The count covers only skipped duplicates; the other selected data sets are already on the
    ' map.
    DortaTra.WinForms.MessageBox.Show(String.Format(Strings.MessageMapItemDataSetDuplicatesNotAdded, numDuplicates.ToString),
                          DortaTra.WinForms.MessageBoxType.Exclamation)
   End If


   ' True even when every selection was a duplicate, so OK still closes the dialog.
   Return True

  End Function

  '----------------------------------------------------------------------------------------------------------------------------
  ' Function Name: AddInstrument
  '
  '  Description:  Show dialog for user to select and add one instrument
  '
  'Date     By      Comments
  '----------------------------------------------------------------------------------------------------------------------------
  Private Function AddInstrument() As Boolean
   ' check for valid config
   If m_cfgMap Is Nothing Then Return False
   If m_cfgMap.Items Is Nothing Then Return False

   Using frm As New FormSetupMapItemInstrument
   If frm Is Nothing Then Return False

   ' create one
   Dim cfgNewItem As New ConfigMapItemInstrument
   If cfgNewItem Is Nothing Then Return False

   ' The new item goes on the map only if the setup dialog returns OK, so cancelling there leaves
   ' the map unchanged.
   frm.MapConfig = m_cfgMap
   frm.MapItemConfig = cfgNewItem
   frm.ReadOnly = False
   If frm.ShowDialog <> Windows.Forms.DialogResult.OK Then Return False

   ' set position on map
   cfgNewItem.Point = New PointF(0.1F, 0.1F)
   ' The result of Add decides whether this dialog closes with OK.
   Return m_cfgMap.Items.Add(cfgNewItem)
   End Using

  End Function

  '----------------------------------------------------------------------------------------------------------------------------
  ' Function Name: AddAlarmGroup
  '
  '  Description:  Show dialog for user to select and add one AlarmGroup
  '
  'Date     By      Comments
  '----------------------------------------------------------------------------------------------------------------------------
  Private Function AddAlarmGroup() As Boolean
   ' check for valid config
   If m_cfgMap Is Nothing Then Return False
   If m_cfgMap.Items Is Nothing Then Return False

   Using frm As New FormSetupMapItemAlarmGroup
   If frm Is Nothing Then Return False

   ' create one
   Dim cfgNewItem As New ConfigMapItemAlarmGroup
   If cfgNewItem Is Nothing Then Return False

   frm.MapConfig = m_cfgMap
   frm.MapItemConfig = cfgNewItem
   frm.ReadOnly = False
   If frm.ShowDialog <> Windows.Forms.DialogResult.OK Then Return False

   ' set position on map
   cfgNewItem.Point = New PointF(0.1F, 0.1F)
   Return m_cfgMap.Items.Add(cfgNewItem)
   End Using

  End Function

  '----------------------------------------------------------------------------------------------------------------------------
  ' Function Name: AddInternetCamera
  '
  '  Description:  Show dialog for user to select and add one webcam
  '
  'Date     By      Comments
  '----------------------------------------------------------------------------------------------------------------------------
  Private Function AddInternetCamera() As Boolean
   ' check for valid config
   If m_cfgMap Is Nothing Then Return False
   If m_cfgMap.Items Is Nothing Then Return False

   Using frm As New FormSetupMapItemWebCam
   If frm Is Nothing Then Return False

   ' create one
   Dim cfgNewItem As New ConfigMapItemWebCam
   If cfgNewItem Is Nothing Then Return False

   frm.MapConfig = m_cfgMap
   frm.MapItemConfig = cfgNewItem
   frm.ReadOnly = False
   If frm.ShowDialog <> Windows.Forms.DialogResult.OK Then Return False

   ' set position on map
   cfgNewItem.Point = New PointF(0.1F, 0.1F)
   Return m_cfgMap.Items.Add(cfgNewItem)
   End Using

  End Function

#End Region

 End Class 'FormAddMapItems
End Namespace
