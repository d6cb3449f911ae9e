Imports DortaTra.Core
Imports DortaTra.Database
Imports DortaTra.Database.Database
Imports DortaTra.Database.Properties
Imports DortaTra.WinForms
Imports DortaTra.Client.Database
Imports DortaTra.Client.Security


Imports Bribelio.WinForms
Imports Bribelio.DortaTra.Service

Namespace Database
Partial Public Class FormSetupAutoMaintenance

    ''' <summary>
    ''' Fills the dialog from the stored properties. The enable setting is applied before the combo
    ''' is filled and selected.
    ''' </summary>
    Private Sub FormSetupAutoMaintenance_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim tspf As New TimeSpanFormatter
        Dim expireTime As Integer
        Dim i As Integer

        Const defDefaultEnable As Boolean = False

        'Fill expiration time combo
        'Based on AutoMaintenance.ExpireTimes array.
        'Load from array into combo
        '
        Dim expiredEnabled As Boolean = PropertyManager.Get("db_auto_expire_enable", defDefaultEnable)
        radExpireEnable.Checked = expiredEnabled
        radExpireDisable.Checked = Not expiredEnabled
        ' Called directly because CheckedChanged does not fire when the stored value leaves the
        ' radio state unchanged, so the label and combo would not get their enabled state.
        Me.radExpireEnable_CheckedChanged(Nothing, EventArgs.Empty)

        'Show the disable info if the database has a 2GB limit
        'Inform the user to run Compact and Repair to go under 2GB
        'or to Enable Deletion of Old Data
        lblExpireDisableInfo.Visible = DatabaseServices.DB.Main.Has2GBLimit

        'add expiration times to combobox
        With cmbExpireTime
            .BeginUpdate()
            .Items.Clear()
            With tspf
                .Format = TimeSpanFormatter.FormatType.LocalizedDays
                For Each expireTime In DatabaseWindowServices.AutoMaintenance.ExpireTimes
                    ' Each entry is a whole number of days, so 30 becomes a 30 day span shown as
                    ' localized text.
                    .TimeSpan = New TimeSpan(expireTime, 0, 0, 0)
                    cmbExpireTime.Items.Add(New ComboBoxItem(.ToString, expireTime))
                Next
            End With
            .EndUpdate()
        End With

        'set default depending on property value
        'but if the property value does not exactly match an expiration time value
        'we select the first entry in the list
        expireTime = PropertyManager.Get("db_auto_expire_older_than", DatabaseWindowServices.AutoMaintenance.DefaultExpireTime)
        i = ComboBoxItem.FindItem(expireTime, cmbExpireTime)

        'selected item
        If i < 0 AndAlso cmbExpireTime.Items.Count > 0 Then
            ' A stored value not in the list falls back to the first entry.
            i = 0
        End If

        ' With an empty list nothing is selected.
        If i >= 0 Then
            cmbExpireTime.SelectedIndex = i
        End If

    End Sub

    Private Sub radExpireEnable_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles radExpireEnable.CheckedChanged
        Dim enable As Boolean = radExpireEnable.Checked
        lblExpireOlderThan.Enabled = enable
        cmbExpireTime.Enabled = enable
    End Sub

    ''' <summary>
    ''' The dialog result is reset to None at the start so that any Exit Sub keeps the
    ''' dialog open. OK is set again only after every step has finished.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click

        Dim changed As Boolean = False
        Const defDefaultEnable As Boolean = False
        Dim bitProperty As Boolean
        Dim quip As String
        Dim item As ComboBoxItem
        Dim newExpireTime As Integer
        Dim oldExpireTime As Integer

        'To ensure User validation when called from the Main menu/advanced
        Me.DialogResult = DialogResult.None

        'Authenticate user if security is enabled and
        If Not SecurityWindowServices.AuthenticateCurrentUser() Then
            Exit Sub
        End If

        'Get values
        bitProperty = radExpireEnable.Checked

        If (bitProperty <> PropertyManager.Get("db_auto_expire_enable", defDefaultEnable)) Then
            If bitProperty = True Then
                quip = Strings.MessageDatabaseOkToEnableAutoExpire
                If MessageBox.Show(quip, MessageBoxType.YesNo) <> DialogResult.Yes Then
                    ' Declining also drops any time change, because nothing has been saved yet.
                    Exit Sub
                End If
            End If

            changed = True

            PropertyManager.Set("db_auto_expire_enable", bitProperty)
            ' Logged as 1 when enabled and -1 when disabled.
            quip = String.Format(Strings.LogDatabaseAutoExpireEnableChanged, Eval.IIf(bitProperty, 1, -1))
            LogServices.Write(Logging.LogEntryType.Modify, quip, False)
        End If

        ' Used when the combo has no selection.
        newExpireTime = DatabaseWindowServices.AutoMaintenance.DefaultExpireTime

        If cmbExpireTime.SelectedIndex >= 0 Then
            item = DirectCast(cmbExpireTime.SelectedItem, ComboBoxItem)
            If Not item Is Nothing AndAlso Not item.Data Is Nothing Then
                newExpireTime = DirectCast(item.Data, Integer)
            End If
        End If

        oldExpireTime = PropertyManager.Get("db_auto_expire_older_than", DatabaseWindowServices.AutoMaintenance.DefaultExpireTime)

        If (newExpireTime <> oldExpireTime) Then

            changed = True

            PropertyManager.Set("db_auto_expire_older_than", newExpireTime)

            With New TimeSpanFormatter
                .Format = TimeSpanFormatter.FormatType.LocalizedDays
                'new
                .TimeSpan = New TimeSpan(newExpireTime, 0, 0, 0)
                Dim newvalue As String = .ToString
                'old
                .TimeSpan = New TimeSpan(oldExpireTime, 0, 0, 0)
                Dim oldvalue As String = .ToString
                quip = String.Format(Strings.LogDatabaseAutoExpireTimeChanged, oldvalue, newvalue)
                LogServices.Write(Logging.LogEntryType.Modify, quip, False)
            End With
        End If

        'Run maintenance now if a setting changed and expiration is on
        bitProperty = PropertyManager.Get("db_auto_expire_enable", defDefaultEnable)
        ' The stored flag is read again, so a time change saved while deletion is off does not
        ' start maintenance.
        If changed And bitProperty Then
            Me.Cursor = Cursors.WaitCursor
            DatabaseWindowServices.AutoMaintenance.DoMaintenance()
            Me.Cursor = Cursors.Default
        End If

        Me.DialogResult = DialogResult.OK

    End Sub

End Class
End Namespace
