' Edits the alarm-acknowledgement options: whether unacknowledged-alarm alerts are enabled,
' whether operators must pick a predefined message, and the list of predefined messages. Load
' reads both settings and fills the list with clones of AlarmServices.PredefinedAlarmAcks, so Add,
' Edit and Remove change only the list. Nothing is written back until OK. OK authenticates the
' user and validates the settings. It then saves both properties and reconciles the shared
' collection against the list in order: removals, additions, then edits, logging each change.
' StartPage must be set before the form loads to pick the opening tab.
Imports DortaTra.Core
Imports DortaTra.Database
Imports DortaTra.Database.Alarming
Imports DortaTra.DataStructures.Alarming
Imports DortaTra.WinForms
Imports Bribelio.WinForms

Namespace Alarming

Public Class FormSetupAlarmAckOptions


#Region "Types"
    ''' <summary>
    ''' Chooses which tab the dialog opens on through StartPage.
    ''' </summary>
    Public Enum SetupAlarmAckOptionsPage
        Alerts
        Messages
    End Enum

#End Region

#Region "Data Members"
    ''' <summary>
    ''' Read only in the Load handler, so setting StartPage after the form has loaded has no effect.
    ''' </summary>
    Private m_iStartPage As SetupAlarmAckOptionsPage = SetupAlarmAckOptionsPage.Alerts
#End Region

#Region "form / control initialization"
    ''' <summary>
    ''' An unrecognised StartPage value falls back to the Alerts tab, as the default does.
    ''' </summary>
    Private Sub FormSetupAlarmAckOptions_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' Select a tab to go to
        ' 
        Select Case (m_iStartPage)
            Case SetupAlarmAckOptionsPage.Alerts
                tabMain.SelectedTab = pgAlerts

            Case SetupAlarmAckOptionsPage.Messages
                tabMain.SelectedTab = pgMessages

            Case Else
                tabMain.SelectedTab = pgAlerts

        End Select

        ' Populate fields that must be updated only once
        '
        Dim bEnabled As Boolean
        ' The fallback True here matches the one used when OK compares and saves, so both reads
        ' agree when the property is unset.
        bEnabled = DortaTra.Database.Properties.PropertyManager.Get("alarm_ack_alerts_enable", True)
        radAlertsEnabled.Checked = bEnabled
        ' Both radio buttons are set explicitly so exactly one is checked whatever their designer
        ' state.
        radAlertsDisabled.Checked = Not bEnabled

        bEnabled = DortaTra.Database.Properties.PropertyManager.Get("alarm_ack_must_select_predefined", False)
        chkMustSelectPredefinedMessages.Checked = bEnabled

        Dim ack As ConfigAlarmAckPredefined = Nothing
        For Each ack In AlarmServices.PredefinedAlarmAcks
            If Not (ack Is Nothing) Then
                ' Each item holds a clone, so editing in this dialog leaves the shared objects
                ' untouched until OK copies changes back by ID.
                lstMessages.Items.Add(New ListBoxItem(ack.Message, ack.Clone))
            End If
        Next

        ' Selecting the first message starts Edit and Remove enabled whenever the list is not
        ' empty.
        If lstMessages.Items.Count > 0 Then
            lstMessages.SelectedIndex = 0
        End If

        UpdatePredefineAckButtons()

    End Sub


#End Region

#Region "Event Handlers"
    Private Sub btnMessageAdd_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnMessageAdd.Click
        ' Cancel simply discards the new config, because it is only added to the list when the
        ' dialog returns OK.
        Using form As FormSetupAlarmAckPredefined = New FormSetupAlarmAckPredefined
        Dim ack As ConfigAlarmAckPredefined = New ConfigAlarmAckPredefined

        If Not (form Is Nothing) AndAlso Not (ack Is Nothing) Then
            ' Add the new message
            '
            form.Config = ack
            ' Built from the list rather than AlarmServices, so the dialog sees unsaved additions,
            ' edits and removals.
            form.ConfigCollection = MakePredefinedAckCollection()

            If (form.ShowDialog() = DialogResult.OK) Then
                Dim iIndex As Integer
                ' Items.Add returns the new item's index, which is used to select it.
                iIndex = lstMessages.Items.Add(New ListBoxItem(ack.Message, ack))
                lstMessages.SelectedIndex = iIndex
                UpdatePredefineAckButtons()
            End If

        End If
        End Using
    End Sub

    ''' <summary>
    ''' Edits the clone in item.Data directly; the shared original is updated only when OK runs.
    ''' </summary>
    Private Sub btnMessageEdit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnMessageEdit.Click
        If Not (lstMessages.SelectedIndex < 0) Then
            Dim item As ListBoxItem = CType(lstMessages.SelectedItem, ListBoxItem)
            If Not (item.Data Is Nothing) Then
                Dim ack As ConfigAlarmAckPredefined = CType(item.Data, ConfigAlarmAckPredefined)
                Using form As FormSetupAlarmAckPredefined = New FormSetupAlarmAckPredefined

                If Not (form Is Nothing) Then
                    ' Edit the message
                    '
                    form.Config = ack
                    form.ConfigCollection = MakePredefinedAckCollection()

                    If (form.ShowDialog() = DialogResult.OK) Then
                        Dim iIndex As Integer
                        ' The item is removed and added again so the list shows the new name. In
                        ' an unsorted list of three, editing item 0 makes Add return 2, so the
                        ' edited message moves to the end.
                        lstMessages.Items.RemoveAt(lstMessages.SelectedIndex)
                        item.Name = ack.Message
                        iIndex = lstMessages.Items.Add(item)
                        lstMessages.SelectedIndex = iIndex
                        UpdatePredefineAckButtons()

                    End If

                End If
                End Using

            End If
        End If
    End Sub


    ''' <summary>
    ''' Reuses the edit path, which already ignores a double-click with nothing selected.
    ''' </summary>
    Private Sub lstMessages_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles lstMessages.DoubleClick
        btnMessageEdit_Click(sender, e)
    End Sub
    ''' <summary>
    ''' Removal only affects the list; the shared collection loses the message when OK reconciles
    ''' it.
    ''' </summary>
    Private Sub btnMessageRemove_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnMessageRemove.Click
        Dim iIndex As Integer
        iIndex = lstMessages.SelectedIndex
        If Not (iIndex < 0) Then
            ' Prompt to delete
            '
            Dim strMessage As String = Strings.MessagePredefinedAlarmAckOkToDelete
            If (MessageBox.Show(strMessage, MessageBoxType.YesNo) = DialogResult.Yes) Then
                lstMessages.Items.RemoveAt(iIndex)
                ' Keeps the selection at the same position or clamps it to the last item: removing
                ' index 2 of three leaves two items and selects index 1. Removing the only item
                ' gives -1, leaving nothing selected and the buttons disabled.
                If iIndex >= lstMessages.Items.Count Then
                    iIndex = lstMessages.Items.Count - 1
                End If
                If (iIndex >= 0) Then
                    lstMessages.SelectedIndex = iIndex
                End If
                UpdatePredefineAckButtons()
            End If
        End If

    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        ' None keeps the dialog open when sign-in fails or a check below exits early (btnOK carries
        ' no DialogResult: Mono would close on it). It is set to OK only after every save step has run.
        DialogResult = DialogResult.None

        ' If sign-in fails nothing is saved and DialogResult stays None, so the dialog remains
        ' open.
        If (Security.SecurityWindowServices.AuthenticateCurrentUser()) Then
            Dim ack As ConfigAlarmAckPredefined
            Dim item As ListBoxItem
            Dim strMessage As String
            '
            ' Validation checks
            '
            ' -- Cannot force selection with no predefined messages
            '
            If (chkMustSelectPredefinedMessages.Checked) AndAlso (lstMessages.Items.Count <= 0) Then
                ' Switches to the tab holding the offending setting before showing the error.
                tabMain.SelectedTab = pgMessages
                strMessage = Strings.ErrorPredefinedAlarmAckSelectionForceButNoMessagesExist
                MessageBox.Show(strMessage, MessageBoxType.Exclamation)
                Exit Sub

            End If

            '
            ' Confirm disabling alerts while unacknowledged alarms exist
            '
            Dim bValue As Boolean
            ' The stored value is compared so that the confirmation appears only when alerts go
            ' from enabled to disabled while unacknowledged entries exist. Declining leaves
            ' everything unsaved.
            bValue = DortaTra.Database.Properties.PropertyManager.Get("alarm_ack_alerts_enable", True)
            If (radAlertsDisabled.Checked) Then
                If (bValue) AndAlso (AlarmServices.UnackedAlarmLogEntries.Count > 0) Then
                    tabMain.SelectedTab = pgAlerts
                    strMessage = Strings.MessageAlarmAckOkToDisableAlerts
                    If (MessageBox.Show(strMessage, MessageBoxType.YesNo) <> DialogResult.Yes) Then
                        Exit Sub

                    End If
                End If
            End If

            ' Save - part 1 - alerts
            '
            bValue = radAlertsEnabled.Checked
            ' The property is written and logged only when it actually changes. The log message
            ' receives 1 for enabled and -1 for disabled.
            If (bValue <> DortaTra.Database.Properties.PropertyManager.Get("alarm_ack_alerts_enable", True)) Then
                DortaTra.Database.Properties.PropertyManager.Set("alarm_ack_alerts_enable", bValue)
                strMessage = Strings.LogUnackedAlarmAlertEnableChanged
                strMessage = String.Format(strMessage, Eval.IIf(bValue, 1, -1))
                DortaTra.Database.Database.LogServices.Write(Logging.LogEntryType.Modify, strMessage, False)

            End If

            bValue = chkMustSelectPredefinedMessages.Checked
            If (bValue <> DortaTra.Database.Properties.PropertyManager.Get("alarm_ack_must_select_predefined", False)) Then
                DortaTra.Database.Properties.PropertyManager.Set("alarm_ack_must_select_predefined", bValue)
                strMessage = Strings.LogPredefinedAlarmAckForcedSelectionChanged
                strMessage = String.Format(strMessage, Eval.IIf(bValue, 1, -1))
                DortaTra.Database.Database.LogServices.Write(Logging.LogEntryType.Modify, strMessage, False)

            End If

            '
            ' Save - part 2 - predefined alarm acks
            '
            Dim alRemoved As ArrayList
            ' Deletions are gathered first and removed in a second loop, so PredefinedAlarmAcks is
            ' not changed while it is being enumerated.
            alRemoved = New ArrayList
            If Not (alRemoved Is Nothing) Then
                '
                ' Remove deleted predefined alarm acks
                '
                For Each ack In AlarmServices.PredefinedAlarmAcks
                    ' An original with no matching list item was removed by the user in this
                    ' dialog.
                    If Not (ack Is Nothing) AndAlso (ListBoxItem.FindItem(ack, lstMessages) < 0) Then
                        alRemoved.Add(ack)

                    End If
                Next

                For Each ack In alRemoved
                    If Not (ack Is Nothing) Then
                        ' The alarm config is not a member of our list of known config objects.
                        ' It was deleted by the user...remove it now.
                        '
                        If (AlarmServices.PredefinedAlarmAcks.Remove(ack.ID)) Then
                            strMessage = Strings.LogPredefinedAlarmAckDeleted
                            strMessage = String.Format(strMessage, ack.Message)
                            DortaTra.Database.Database.LogServices.Write(Logging.LogEntryType.Delete, strMessage, False)

                        End If
                    End If

                Next

            End If

            '
            ' Add new predefine alarm acks
            '
            For Each item In lstMessages.Items
                If Not (item Is Nothing) AndAlso Not (item.Data Is Nothing) Then
                    ack = CType(item.Data, ConfigAlarmAckPredefined)
                    ' The list's own object, a config created through Add, becomes the member of
                    ' the shared collection.
                    If (ack.IsNew) Then
                        AlarmServices.PredefinedAlarmAcks.Add(ack)
                        strMessage = Strings.LogPredefinedAlarmAckAdded
                        strMessage = String.Format(strMessage, ack.Message)
                        DortaTra.Database.Database.LogServices.Write(Logging.LogEntryType.Add, strMessage, False)

                    End If
                End If
            Next

            '
            ' Edit existing predefined alarm acks
            '
            Dim ackOriginal As ConfigAlarmAckPredefined
            For Each item In lstMessages.Items
                If Not (item Is Nothing) AndAlso Not (item.Data Is Nothing) Then
                    ack = CType(item.Data, ConfigAlarmAckPredefined)
                    ' Only existing, modified entries are handled here; new ones were added in the
                    ' loop above.
                    If Not (ack.IsNew) AndAlso (ack.WasModified) Then
                        ' The clone's ID locates the shared original; if that entry no longer
                        ' exists the edit is skipped.
                        ackOriginal = AlarmServices.PredefinedAlarmAcks(ack.ID)
                        If Not (ackOriginal Is Nothing) Then
                            ' A copy of the original is taken before CopyTo overwrites it, so
                            ' LogChanges can compare the new values with the old ones.
                            ackOriginal = ackOriginal.Clone()
                            ack.CopyTo(AlarmServices.PredefinedAlarmAcks(ack.ID))
                            AlarmServices.UpdatePredefinedAlarmAck(ack.ID)
                            AlarmServices.LogChanges(ack, ackOriginal)
                        End If

                    End If
                End If
            Next

            ' Reached only after every save step above, so the dialog closes with OK only on a
            ' full save.
            DialogResult = DialogResult.OK
        End If

    End Sub
#End Region

    ''' <summary>
    ''' Edit and Remove need a selected message; Add is never disabled here.
    ''' </summary>
    Private Sub UpdatePredefineAckButtons()
        Dim bHasSelection As Boolean = Not (lstMessages.SelectedIndex < 0)
        btnMessageEdit.Enabled = bHasSelection
        btnMessageRemove.Enabled = bHasSelection
    End Sub

    ''' <summary>
    ''' The collection holds the list's own config objects rather than copies, so it reflects every
    ''' unsaved change. Items without data are skipped.
    ''' </summary>
    Private Function MakePredefinedAckCollection() As ConfigAlarmAckPredefinedCollection
        Dim newCollection As ConfigAlarmAckPredefinedCollection = New ConfigAlarmAckPredefinedCollection()

        If Not (newCollection Is Nothing) Then
            Dim item As ListBoxItem

            For Each item In lstMessages.Items
                If Not (item Is Nothing) AndAlso Not (item.Data Is Nothing) Then
                    newCollection.Add(CType(item.Data, ConfigAlarmAckPredefined))
                End If
            Next

        End If

        Return newCollection
    End Function


#Region "Properties"
    ''' <summary>
    ''' Must be set before the form is shown, because it is read only when the form loads.
    ''' </summary>
    Public Property StartPage() As SetupAlarmAckOptionsPage
        Get
            Return m_iStartPage
        End Get
        Set(ByVal Value As SetupAlarmAckOptionsPage)
            m_iStartPage = Value
        End Set
    End Property

#End Region

End Class

End Namespace
