Imports System.ComponentModel
Imports Bribelio.DortaTra.Service.Maps
Imports DortaTra.Core
Imports DortaTra.WinForms

Namespace Maps
''' <summary>
''' Represents the map editor form.
''' </summary>
Public Class FormMapEditor

#Region " Class Member Variables "

  ''' <summary>
  ''' Our copy of the map configuration data to be edited.
  ''' </summary>
  Private m_cfgMap As ConfigMap = Nothing

  ''' <summary>
  ''' Represents the map controller.
  ''' </summary>
  Private WithEvents m_mapController As New MapController

#End Region

#Region " Form Event Handlers "

#Region " FormMapEditor_Load() Function "
  ''' <summary>
  ''' Handles the Load event of the form.
  ''' </summary>
  ''' <param name="sender">The sender.</param>
  ''' <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>
  Private Sub FormMapEditor_Load(sender As Object, e As EventArgs) Handles Me.Load

    ' Config must be set, with its Items, before the form is shown. Setting DialogResult during
    ' Load closes the dialog at once with Abort.
    If m_cfgMap Is Nothing OrElse m_cfgMap.Items Is Nothing Then
      Me.DialogResult = DialogResult.Abort
      Exit Sub
    End If

    If m_mapController IsNot Nothing Then
      m_mapController.AllowZooms = False
      m_mapController.AllowPans = False
      m_mapController.AllowItemSelection = True
      m_mapController.AllowItemDragDrop = True
      m_mapController.AllowItemData = False
      m_mapController.MapControl = canvasMap
      ' The controller works on a clone, so every edit in this dialog touches only that copy. The
      ' caller's object in m_cfgMap changes only when OK copies the clone back; Cancel leaves it
      ' as it was.
      m_mapController.MapConfig = CType(m_cfgMap.Clone, ConfigMap)
    End If

    lblBackground.Text = m_cfgMap.BackgroundFileName

    ' With no item selected at start, this call disables the setup and delete links.
    m_mapController_SelectedItemChanged(Me, New EventArgsConfigMapItem(CType(Nothing, ConfigMapItem)))

    UpdatePanels()

  End Sub
#End Region ' FormMapEditor_Load() Function

#Region " FormMapEditor_Closed() Function "
  ''' <summary>
  ''' Handles the Closed event of the form.
  ''' </summary>
  ''' <param name="sender">The sender.</param>
  ''' <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>
  Private Sub FormMapEditor_Closed(sender As Object, e As EventArgs) Handles Me.Closed

    ' The controller is disposed as soon as the dialog closes, not when the form itself is
    ' disposed.
    If m_mapController IsNot Nothing Then m_mapController.Dispose()

  End Sub
#End Region ' FormMapEditor_Closed() Function

#End Region ' Form Event Handlers

#Region " UI Event Handlers "

#Region " lnkSetBackground_LinkClicked() Function "
  ''' <summary>
  ''' Handles the LinkClicked event of the lnkSetBackground control.
  ''' </summary>
  ''' <param name="sender">The sender.</param>
  ''' <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>
  Private Sub lnkSetBackground_LinkClicked(sender As Object, e As EventArgs) Handles lnkSetBackground.LinkClicked

    If m_cfgMap Is Nothing OrElse dlgFileOpen Is Nothing Then Exit Sub

    dlgFileOpen.Filter = DortaTra.Core.Strings.MapOpenBackgroundFileFilter
    ' The length check rejects an empty path even when the dialog returns OK.
    If dlgFileOpen.ShowDialog = DialogResult.OK AndAlso dlgFileOpen.FileName.Length > 0 Then

      ' Attempt to load the image, if not show error message.
      Dim imgBackground As Image = Nothing
      Try
        ' Image.FromFile throws for a missing or unreadable file and for unsupported formats.
        ' Every failure is mapped to Nothing and reported as "not an image".
        imgBackground = Image.FromFile(dlgFileOpen.FileName)
      Catch
        ' Eat all errors.
        imgBackground = Nothing
      End Try
      ' Image.FromFile holds the file open until the image is disposed, so it is released right
      ' after the check.
      If imgBackground Is Nothing Then
        DortaTra.WinForms.MessageBox.Show(DortaTra.Core.Strings.ErrorMapBackgroundFileNotAnImage, MessageBoxType.Warning)
        Exit Sub
      End If
      ' The image was only loaded to validate the file; release it.
      imgBackground.Dispose()

      ' The label is the single record of the background file name. An empty string means no
      ' background.
      lblBackground.Text = dlgFileOpen.FileName
      UpdatePanelBackground()

      If m_mapController IsNot Nothing Then
        ' Only the controller's working copy gets the new name. UpdateBackground then redraws the
        ' canvas from it.
        If m_mapController.MapConfig IsNot Nothing Then m_mapController.MapConfig.BackgroundFileName = lblBackground.Text
        m_mapController.UpdateBackground()
      End If
    End If

  End Sub
#End Region ' lnkSetBackground_LinkClicked() Function

#Region " lnkRemoveBackground_LinkClicked() Function "
  ''' <summary>
  ''' Handles the LinkClicked event of the lnkRemoveBackground control.
  ''' </summary>
  ''' <param name="sender">The sender.</param>
  ''' <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>
  Private Sub lnkRemoveBackground_LinkClicked(sender As Object, e As EventArgs) Handles lnkRemoveBackground.LinkClicked

    If DortaTra.WinForms.MessageBox.Show(DortaTra.Core.Strings.MessageMapBackgroundOkToClear, MessageBoxType.Question) = DialogResult.Yes Then
      ' Clearing the label also disables the remove link through UpdatePanelBackground.
      lblBackground.Text = String.Empty
      UpdatePanelBackground()
      If m_mapController IsNot Nothing Then
        If m_mapController.MapConfig IsNot Nothing Then m_mapController.MapConfig.BackgroundFileName = lblBackground.Text
        m_mapController.UpdateBackground()
      End If
    End If

  End Sub
#End Region ' lnkRemoveBackground_LinkClicked() Function

#Region " lnkAddItem_LinkClicked() Function "
  ''' <summary>
  ''' Handles the LinkClicked event of the lnkAddItem control.
  ''' </summary>
  ''' <param name="sender">The sender.</param>
  ''' <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>
  Private Sub lnkAddItem_LinkClicked(sender As Object, e As EventArgs) Handles lnkAddItem.LinkClicked

    If m_mapController IsNot Nothing AndAlso
       m_mapController.MapConfig IsNot Nothing Then

      ' Obtain a list of items to add from the user.
      Using dlgAddItems As FormAddMapItems = New FormAddMapItems
      If dlgAddItems IsNot Nothing Then
        ' The add dialog receives the controller's working copy itself. Its result is not checked,
        ' so whatever it commits to that copy stays.
        dlgAddItems.Config = m_mapController.MapConfig
        dlgAddItems.ShowDialog()
      End If
      End Using

    End If

  End Sub
#End Region ' lnkAddItem_LinkClicked() Function

#Region " lnkSetupItem_LinkClicked() Function "
  ''' <summary>
  ''' Handles the LinkClicked event of the lnkSetupItem control.
  ''' </summary>
  ''' <param name="sender">The sender.</param>
  ''' <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>
  Private Sub lnkSetupItem_LinkClicked(sender As Object, e As EventArgs) Handles lnkSetupItem.LinkClicked

    If m_mapController IsNot Nothing AndAlso
       m_mapController.SelectedItem IsNot Nothing Then
      Dim cfgMapItem As ConfigMapItem = m_mapController.SelectedItem
      ' ItemType is compared case-sensitively. A type matching none of these branches opens no
      ' dialog. Each CType assumes the item's class agrees with its ItemType string, and throws
      ' InvalidCastException otherwise.
      If cfgMapItem.ItemType.Equals("DataSet") Then
        Using dlgSetupDataSet As FormSetupMapItemDataSet = New FormSetupMapItemDataSet
        If dlgSetupDataSet IsNot Nothing Then
          dlgSetupDataSet.MapConfig = m_mapController.MapConfig
          dlgSetupDataSet.MapItemConfig = CType(cfgMapItem, ConfigMapItemDataSet)
          dlgSetupDataSet.ShowDialog()
        End If
        End Using

      ElseIf cfgMapItem.ItemType.Equals("AlarmGroup") Then
        Using dlgSetupAlarmGroup As FormSetupMapItemAlarmGroup = New FormSetupMapItemAlarmGroup
        If dlgSetupAlarmGroup IsNot Nothing Then
          dlgSetupAlarmGroup.MapConfig = m_mapController.MapConfig
          dlgSetupAlarmGroup.MapItemConfig = CType(cfgMapItem, ConfigMapItemAlarmGroup)
          ' Alarm groups open read-only, so nothing here needs refreshing afterwards.
          dlgSetupAlarmGroup.ReadOnly = True
          dlgSetupAlarmGroup.ShowDialog()
        End If
        End Using

      ElseIf cfgMapItem.ItemType.Equals("Instrument") Then
        Using dlgSetupInstrument As FormSetupMapItemInstrument = New FormSetupMapItemInstrument
        If dlgSetupInstrument IsNot Nothing Then
          dlgSetupInstrument.MapConfig = m_mapController.MapConfig
          dlgSetupInstrument.MapItemConfig = CType(cfgMapItem, ConfigMapItemInstrument)
          ' Instruments also open read-only. Only webcams are editable from this dialog.
          dlgSetupInstrument.ReadOnly = True
          dlgSetupInstrument.ShowDialog()
        End If
        End Using

      ElseIf cfgMapItem.ItemType.Equals("WebCam") Then
        Using dlgSetupWebCam As FormSetupMapItemWebCam = New FormSetupMapItemWebCam
        If dlgSetupWebCam IsNot Nothing Then
          dlgSetupWebCam.MapConfig = m_mapController.MapConfig
          dlgSetupWebCam.MapItemConfig = CType(cfgMapItem, ConfigMapItemWebCam)
          dlgSetupWebCam.ReadOnly = False
          ' The display is refreshed only when the webcam dialog ends with OK.
          If dlgSetupWebCam.ShowDialog() = Windows.Forms.DialogResult.OK Then
            ' Must update the display of this item (not just the control).
            m_mapController.Update()
            ' If we deselect the item then reselect it then we get the other handles again so the new image
            ' is properly resized with respect to the other handles.
            m_mapController.SelectedItem = Nothing
            m_mapController.SelectedItem = cfgMapItem
          End If
        End If
        End Using
      End If
    End If

  End Sub
#End Region ' lnkSetupItem_LinkClicked() Function

#Region " lnkDeleteItem_LinkClicked() Function "
  ''' <summary>
  ''' Handles the LinkClicked event of the lnkDeleteItem control.
  ''' </summary>
  ''' <param name="sender">The sender.</param>
  ''' <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>
  Private Sub lnkDeleteItem_LinkClicked(sender As Object, e As EventArgs) Handles lnkDeleteItem.LinkClicked

    If m_mapController IsNot Nothing AndAlso
       m_mapController.SelectedItem IsNot Nothing AndAlso
       m_mapController.MapConfig IsNot Nothing AndAlso
       m_mapController.MapConfig.Items IsNot Nothing Then
      If DortaTra.WinForms.MessageBox.Show(DortaTra.Core.Strings.MessageMapItemOkToDelete, MessageBoxType.Question) = DialogResult.Yes Then
        ' Items are removed by ID from the working copy. WasMapConfigModified also counts
        ' RemovedItems when deciding whether to save.
        m_mapController.MapConfig.Items.Remove(m_mapController.SelectedItem.ID)
      End If
    End If

  End Sub
#End Region ' lnkDeleteItem_LinkClicked() Function

#Region " canvasMap_KeyUp() "
  ''' <summary>
  ''' Handles the KeyUp event of the canvasMap control.
  ''' </summary>
  ''' <param name="sender">The sender.</param>
  ''' <param name="e">The <see cref="KeyEventArgs"/> instance containing the event data.</param>
  Private Sub canvasMap_KeyUp(sender As Object, e As KeyEventArgs) Handles canvasMap.KeyUp
    ' Provide support for deleting items from the canvas.
    If e.KeyCode = Keys.Delete Then

      ' Raise the lnkDeleteItem_LinkClicked() event.
      lnkDeleteItem_LinkClicked(Me, EventArgs.Empty)
      ' The Delete key shares the link's path, including the confirmation prompt. Marking it
      ' handled stops further processing of the key.
      e.Handled = True

    End If
  End Sub
#End Region ' canvasMap_KeyUp()

#Region " m_mapController_SelectedItemChanged() Function "
  ''' <summary>
  ''' Handles the SelectedItemChanged event of the m_mapController control.
  ''' </summary>
  ''' <param name="sender">The sender.</param>
  ''' <param name="e">The <see cref="EventArgsConfigMapItem"/> instance containing the event data.</param>
  Private Sub m_mapController_SelectedItemChanged(sender As Object, e As EventArgsConfigMapItem) Handles m_mapController.SelectedItemChanged

    If e IsNot Nothing Then
      ' The setup and delete links are usable only while an item is selected. A Nothing argument
      ' leaves their state unchanged.
      lnkSetupItem.Enabled = (e.MapItem IsNot Nothing)
      lnkDeleteItem.Enabled = (e.MapItem IsNot Nothing)
    End If

  End Sub
#End Region ' m_mapController_SelectedItemChanged() Function

#Region " m_contextMenu_Opening() Function "
  ''' <summary>
  ''' Handles the Opening event of the m_contextMenu control, which allows post-processing
  ''' before the control is being displayed.
  ''' </summary>
  ''' <param name="sender">The sender.</param>
  ''' <param name="e">The <see cref="CancelEventArgs"/> instance containing the event data.</param>
  Private Sub m_contextMenu_Opening(sender As Object, e As CancelEventArgs) Handles m_contextMenu.Opening
    If e IsNot Nothing AndAlso
       m_mapController IsNot Nothing AndAlso
       m_mapController.SelectedItem Is Nothing Then
      ' With nothing selected the menu does not open. If the controller is missing, the menu still
      ' opens.
      e.Cancel = True
    End If
  End Sub
#End Region ' m_contextMenu_Opening() Function

#Region " m_menuItemProperties_Click() Function "
  ''' <summary>
  ''' Handles the Click event of the m_menuItemProperties control.
  ''' </summary>
  ''' <param name="sender">The sender.</param>
  ''' <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>
  Private Sub m_menuItemProperties_Click(sender As Object, e As EventArgs) Handles m_menuItemProperties.Click
    ' Raise lnkSetupItem_LinkClicked() event.
    lnkSetupItem_LinkClicked(Nothing, EventArgs.Empty)
  End Sub
#End Region ' m_menuItemProperties_Click() Function

#Region " m_menuItemDelete_Click() Function "
  ''' <summary>
  ''' Handles the Click event of the m_menuItemDelete control.
  ''' </summary>
  ''' <param name="sender">The sender.</param>
  ''' <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>
  Private Sub m_menuItemDelete_Click(sender As Object, e As EventArgs) Handles m_menuItemDelete.Click
    ' Raise lnkDeleteItem_LinkClicked() event.
    lnkDeleteItem_LinkClicked(Nothing, EventArgs.Empty)
  End Sub
#End Region ' m_menuItemDelete_Click() Function


#Region " btnOK_Click() Function "
  ''' <summary>
  ''' Handles the Click event of the btnOK control.
  ''' </summary>
  ''' <param name="sender">The sender.</param>
  ''' <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>
  Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click

    ' None keeps the form open if the controller or its map is missing (btnOK carries no
    ' DialogResult: Mono would close on it). Only the branches below close the dialog.
    Me.DialogResult = DialogResult.None
    If m_mapController IsNot Nothing AndAlso
       m_mapController.MapConfig IsNot Nothing Then

      ' Before we exit, check if the map was modified.
      If Not WasMapConfigModified() Then
        ' An unmodified map closes as Cancel, so the caller sees OK only when there is something
        ' to save.
        Me.DialogResult = DialogResult.Cancel
        Exit Sub
      End If

      ' Save edited map and exit.
      m_cfgMap.CopyFrom(m_mapController.MapConfig)
      ' OK is set only after CopyFrom has written the edits into the caller's object.
      Me.DialogResult = DialogResult.OK

    End If

  End Sub
#End Region ' btnOK_Click() Function

#End Region ' UI Event Handlers

#Region " Class Properties "

#Region " Config Property "
  ''' <summary>
  ''' Used to configure this form with the map.
  ''' </summary>
  Public Property Config As ConfigMap
    Get
      Return m_cfgMap
    End Get
    Set(value As ConfigMap)
      ' The reference is kept, not copied. OK later writes the edits back into this same object.
      m_cfgMap = value
    End Set
  End Property
#End Region ' Config Property

#End Region ' Class Properties

#Region " Class Private Functions "

#Region " UpdatePanels() Function "
  ''' <summary>
  ''' Updates all UI elements.
  ''' </summary>
  Private Sub UpdatePanels()

    UpdatePanelBackground()
    UpdatePanelMapItems()

  End Sub
#End Region ' UpdatePanels() Function

#Region " UpdatePanelBackground() Function "
  ''' <summary>
  ''' Updates the background UI elements.
  ''' </summary>
  Private Sub UpdatePanelBackground()
    ' The remove link is enabled only while a background file name is shown.
    lnkRemoveBackground.Enabled = lblBackground.Text.Length > 0

  End Sub
#End Region ' UpdatePanelBackground() Function

#Region " UpdatePanelMapItems() Function "
  ''' <summary>
  ''' Updates the map items UI elements.
  ''' </summary>
  Private Sub UpdatePanelMapItems()
    ' Setup and delete act on the selected item, so they are usable only while one is selected.
    lnkSetupItem.Enabled = m_mapController IsNot Nothing AndAlso m_mapController.SelectedItem IsNot Nothing
    lnkDeleteItem.Enabled = lnkSetupItem.Enabled

  End Sub
#End Region ' UpdatePanelMapItems() Function

#Region " WasMapConfigModified() Function "
  ''' <summary>
  ''' Returns a <see cref="Boolean"/> value representing whether the map editor parameters were modified.
  ''' </summary>
  ''' <returns><c>True</c>, is the map editor parameters were modified, <c>False</c> otherwise.</returns>
  Private Function WasMapConfigModified() As Boolean

    ' Is the controller valid?
    If m_mapController Is Nothing Then Return False

    ' Is the map configuration valid?
    Dim cfgMap As ConfigMap = m_mapController.MapConfig
    ' False here makes OK close as Cancel. Otherwise the map counts as changed if the map itself
    ' was modified, or its items were modified, added or removed.
    If cfgMap Is Nothing Then Return False

    ' Return result of modification status.
    If cfgMap.WasModified OrElse
       cfgMap.Items.HasModified OrElse
       cfgMap.Items.HasNew OrElse
       cfgMap.RemovedItems.Count > 0 Then Return True

    ' Otherwise we made no changes.
    Return False

  End Function
#End Region ' WasMapConfigModified() Function

#End Region ' Class Private Functions

End Class
End Namespace
