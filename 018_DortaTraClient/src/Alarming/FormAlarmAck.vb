' Shows and records an acknowledgement for one alarm log entry; the caller sets AlarmLogEntry
' before showing the dialog. Load fills the entered-by, entered-on and message fields from the
' acknowledgement at index 0 of the entry's list, or from the current user when that slot is
' Nothing. A stored property decides whether the message may be typed freely, and the key handlers
' enforce that through m_bCanEditMessage. Picking the leading setup item in the message list is
' handled after the selection event, restoring the text saved when the list opened. OK validates
' the message, re-authenticates, writes a new acknowledgement and appends it to the entry's
' history.
Imports Bribelio.BribelioCoreLib
Imports Keys = System.Windows.Forms.Keys
Imports DortaTra.Client.Security
Imports DortaTra.Core
Imports DortaTra.DataStructures.Alarming
Imports DortaTra.Database
Imports DortaTra.Database.Alarming
Imports DortaTra.Database.Properties
Imports DortaTra.WinForms

Namespace Alarming

    Public Class FormAlarmAck
        ''' <summary>
        ''' Set through the AlarmLogEntry property; if it is still Nothing when the form loads, Load
        ''' aborts.
        ''' </summary>
        Private m_logEntry As AlarmLogEntry = Nothing
        ''' <summary>
        ''' Filled from a stored property in UpdateMessageComboBox; False means only predefined
        ''' messages may be chosen and typing is swallowed.
        ''' </summary>
        Private m_bCanEditMessage As Boolean = True
        ''' <summary>
        ''' Combo text captured when the drop-down opens, so it can be put back if the setup item is
        ''' chosen.
        ''' </summary>
        Private m_sCurrentMessage As String = String.Empty

        ''' <summary>
        ''' Signature used to queue HandleMessageComboBoxSelection through BeginInvoke.
        ''' </summary>
        Private Delegate Sub HandleMessageComboBoxSelectionHandler()

        Private Sub FormAlarmAck_Load(sender As Object, e As EventArgs) Handles MyBase.Load
            ' If the log entry or its acknowledgements are null, then get outta here
            If (m_logEntry Is Nothing) OrElse m_logEntry.Acknowledgements Is Nothing Then
                ' Abort tells the caller nothing could be shown.
                Me.DialogResult = System.Windows.Forms.DialogResult.Abort
                Exit Sub
            End If

            ' Get the relevant acknowledgement
            Dim ack As AlarmAck = m_logEntry.Acknowledgements(0)
            ' Nothing when nobody is logged in; an existing acknowledgement can still be viewed,
            ' but the message box is then disabled.
            Dim user As Global.Security.ConfigUser = DortaTra.Database.Database.UserServices.CurrentUser

            ' If the relevant log entry has been acknowledged already, use it.

            'Set entered by
            Dim s As String
            ' A Nothing acknowledgement means none exists yet, so a new one needs a logged-in user
            ' as its author.
            If ack Is Nothing Then
                ' If the user isn't logged in, then we're outta here
                If user Is Nothing Then
                    Me.DialogResult = System.Windows.Forms.DialogResult.Abort
                    Exit Sub
                End If
                ' Otherwise, use the current user info
                s = user.NameFull
            Else
                s = ack.EnteredBy
            End If
            Me.txtEnteredBy.Text = s

            'Set entered on
            If ack Is Nothing Then
                s = String.Empty
            Else
                ' Culture short date plus 24-hour time, so an en-US pattern of "M/d/yyyy" becomes
                ' "M/d/yyyy HH:mm:ss".
                s = Application.CurrentCulture.DateTimeFormat.ShortDatePattern & " HH:mm:ss"
                s = ack.EnteredOn.ToString(s)
            End If
            Me.txtEnteredOn.Text = s

            'Set message
            If ack Is Nothing Then
                s = String.Empty
            Else
                s = ack.Message
            End If
            ' Runs before Text is set because it clears the items and sets m_bCanEditMessage,
            ' which the key handlers read.
            UpdateMessageComboBox()
            ' An empty context menu replaces the default one, so right-click offers no edit
            ' commands.
            cmbMessage.ContextMenu = New ContextMenu
            ' Typed messages are capped at 255 characters.
            cmbMessage.MaxLength = 255
            cmbMessage.Text = s
            cmbMessage.Enabled = (user IsNot Nothing)

            'If any history at all exists, enable the history button
            btnHistory.Enabled = (m_logEntry.Acknowledgements.Count > 1)

        End Sub

        Private Sub cmbMessage_KeyPress(sender As Object, e As KeyPressEventArgs) _
            Handles cmbMessage.KeyPress
            ' Typed characters pass only when editing is allowed; otherwise every character is
            ' marked handled, leaving list selection as the only way to change the text.
            If (e Is Nothing) OrElse (m_bCanEditMessage) Then
                Exit Sub
            End If
            e.Handled = True
        End Sub

        Private Sub cmbMessage_KeyDown(sender As Object, e As KeyEventArgs) Handles cmbMessage.KeyDown

            If (e Is Nothing) Then
                Exit Sub
            End If

            ' Every key code outside the listed navigation keys is marked handled; Insert and
            ' Delete are let through only when editing is allowed.
            If (m_bCanEditMessage) Then
                Select Case e.KeyCode
                    Case Keys.End, Keys.Home, Keys.Left, Keys.Right, Keys.Insert, Keys.Delete
                        'Do nothing; do not handle the event
                    Case Else
                        e.Handled = True
                End Select
            Else
                Select Case e.KeyCode
                    Case Keys.End, Keys.Home, Keys.Left, Keys.Right
                        'Do nothing; do not handle the event
                    Case Else
                        e.Handled = True
                End Select
            End If

        End Sub

        Private Sub cmbMessage_DropDown(sender As Object, e As EventArgs) _
            Handles cmbMessage.DropDown
            ' Snapshot taken before a selection can replace the text.
            m_sCurrentMessage = cmbMessage.Text
        End Sub

        Private Sub cmbMessage_SelectedIndexChanged(sender As Object, e As EventArgs) _
            Handles cmbMessage.SelectedIndexChanged
            Dim handler As HandleMessageComboBoxSelectionHandler _
                = New HandleMessageComboBoxSelectionHandler(AddressOf HandleMessageComboBoxSelection)
            If (handler IsNot Nothing) Then
                ' Queues the handler on the UI thread to run after this event returns, so its
                ' changes to Text come after the combo box finishes processing the selection.
                cmbMessage.BeginInvoke(handler)
            End If
        End Sub

        Private Sub btnHistory_Click(sender As Object, e As EventArgs) Handles btnHistory.Click
            ' Requires two or more entries, matching the condition that enables the history button
            ' in Load.
            If (Not m_logEntry Is Nothing) AndAlso Not m_logEntry.Acknowledgements Is Nothing _
                    AndAlso m_logEntry.Acknowledgements.Count >= 2 Then
                ' Open the history window
                Using history As FormAlarmAckHistory = New FormAlarmAckHistory
                If Not history Is Nothing Then
                    history.AckHistory = m_logEntry.Acknowledgements
                    history.ShowDialog()
                End If
                End Using
            End If
        End Sub

        Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click

            ' None keeps the dialog open unless a branch below sets a result (btnOK carries no
            ' DialogResult: Mono would close on it).
            Me.DialogResult = System.Windows.Forms.DialogResult.None

            If (m_logEntry Is Nothing) Then
                Exit Sub
            End If

            ' Trimming first means a whitespace-only message counts as empty and is rejected.
            cmbMessage.Text = cmbMessage.Text.Trim
            If (cmbMessage.Text.Length <= 0) Then
                DortaTra.WinForms.MessageBox.Show(Strings.ErrorAlarmAckMustEnterMessage, MessageBoxType.Warning)
                cmbMessage.Focus()
                Exit Sub
            End If

            'If the message has not changed, just dismiss and leave!
            Dim alarmAck As AlarmAck
            If (Not m_logEntry.Acknowledgements Is Nothing) Then
                alarmAck = m_logEntry.Acknowledgements(0)
                ' Case-sensitive comparison with the index 0 acknowledgement; an unchanged message
                ' closes with Cancel and writes nothing.
                If (Not alarmAck Is Nothing) AndAlso alarmAck.Message.Equals(Me.cmbMessage.Text) Then
                    Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
                    Exit Sub
                End If
            End If

            'Authenticate with writable privilege
            If Not SecurityWindowServices.AuthenticateCurrentUser() Then
                'You are no longer permitted to be here
                Exit Sub
            End If

            ' Write the ack to the database
            alarmAck = AlarmAckWriter.Write(m_logEntry, cmbMessage.Text, Nothing)
            ' Nothing from the writer means the save failed; DialogResult stays None, so the
            ' dialog remains open for another try.
            If (alarmAck Is Nothing) Then
                DortaTra.WinForms.MessageBox.Show(Strings.ErrorAlarmAckCantSave, MessageBoxType.Error)
            Else
                If m_logEntry.Acknowledgements Is Nothing Then
                    ' Creates a history keyed by the entry ID, so the new acknowledgement is kept
                    ' on the entry the caller holds.
                    m_logEntry.Acknowledgements = New AlarmAckHistory(m_logEntry.ID)
                End If
                If Not m_logEntry.Acknowledgements Is Nothing Then
                    m_logEntry.Acknowledgements.Add(alarmAck)
                End If
                ' OK closes the dialog only after a successful write.
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
            End If

        End Sub

        Public Property AlarmLogEntry() As AlarmLogEntry
            Get
                Return m_logEntry
            End Get
            Set(ByVal Value As AlarmLogEntry)
                m_logEntry = Value
            End Set
        End Property

        Private Sub UpdateMessageComboBox()

            Dim alarmAckPredefined As ConfigAlarmAckPredefined

            'Read property
            Dim s As String = "alarm_ack_must_select_predefined"
            ' The property defaults to False, which leaves free editing on; True restricts the
            ' user to predefined messages.
            Me.m_bCanEditMessage = Not PropertyManager.Get(s, False)

            'Set up the UI
            Me.lblMustSelect.Visible = Not m_bCanEditMessage
            If m_bCanEditMessage Then
                cmbMessage.BackColor = SystemColors.Window
            Else
                cmbMessage.BackColor = SystemColors.ControlLight
            End If

            'Add predefined ack options
            cmbMessage.Items.Clear()
            ' Predefined messages are added sorted; sorting is then turned off so the setup item
            ' inserted at index 0 stays first whatever its text.
            cmbMessage.Sorted = True

            For Each alarmAckPredefined In AlarmServices.PredefinedAlarmAcks
                If alarmAckPredefined IsNot Nothing Then
                    ' Each item carries its predefined record as Data; the setup item gets
                    ' Nothing, which is how HandleMessageComboBoxSelection recognises it.
                    cmbMessage.Items.Add(New DortaTra.WinForms.ComboBoxItem(alarmAckPredefined.Message, alarmAckPredefined))
                End If
            Next

            'Disable sorting and add "setup acks" item
            cmbMessage.Sorted = False
            s = Strings.AlarmAckMessageOptionSetupPredefinedAcks
            cmbMessage.Items.Insert(0, New DortaTra.WinForms.ComboBoxItem(s, Nothing))

        End Sub

        Private Sub HandleMessageComboBoxSelection()
            cmbMessage.SelectionLength = 0
            ' Leaves when nothing is selected or the item holds data, so only the setup item falls
            ' through to the code below.
            If (cmbMessage.SelectedIndex < 0) OrElse Not ((CType(cmbMessage.SelectedItem,
                DortaTra.WinForms.ComboBoxItem)).Data Is Nothing) Then
                Exit Sub
            End If

            'It wasn't valid, so restore the old text
            cmbMessage.Text = Me.m_sCurrentMessage
            ' Clears any highlight the restored text might carry.
            cmbMessage.SelectionLength = 0

            'Only admins can add new acks
            If Not SecurityWindowServices.ValidateCurrentUserAuthority(Global.Security.UserAuthorities.Admin) Then
                Exit Sub
            End If

            'Prompt
            Using form As FormSetupAlarmAckOptions = New FormSetupAlarmAckOptions
            If form Is Nothing Then
                Exit Sub
            End If

            form.StartPage = FormSetupAlarmAckOptions.SetupAlarmAckOptionsPage.Messages
            ' If setup is cancelled, the list is left as it was.
            If form.ShowDialog <> DialogResult.OK Then
                Exit Sub
            End If

            'The form updates the persistent store. Let's refresh the display
            UpdateMessageComboBox()
            ' Restores the earlier text again, since rebuilding the list cleared the items.
            cmbMessage.Text = Me.m_sCurrentMessage
            End Using

        End Sub
    End Class
End Namespace
