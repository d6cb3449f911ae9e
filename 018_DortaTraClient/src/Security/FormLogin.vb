Imports DortaTra.WinForms
Imports Security
Namespace Security
Public Class FormLogin
    Private m_minAuthority As UserAuthority = UserAuthorities.User      ' Minimum valid authority level for login
    Private m_iRetryCount As Integer                                    ' Number of failed retries that have occurred
    Private m_bPropEnterName As Boolean                                 ' Login uses name or list

    ''' <summary>
    ''' With the count starting at 0, the first two failures keep the dialog open and the third
    ''' aborts, so three attempts in all.
    ''' </summary>
    Public Const MaxRetries As Integer = 2      ' Number of retries allowed before application exit

    Private Sub FormLogin_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Read property to determine if user must enter name or select from list
        m_bPropEnterName = DortaTra.Database.Properties.PropertyManager.Get("login_enter_name", False)

        ' Adjust UI
        txtUser.Visible = m_bPropEnterName
        txtUser.Text = String.Empty

        cmbUser.Visible = Not m_bPropEnterName
        cmbUser.BeginUpdate()

        ' Set up user lists
        cmbUser.Items.Clear()
        Dim cfgUser As ConfigUser

        ' Only enabled users at or above m_minAuthority are listed. The filter runs once at load,
        ' so MinAuthority must be set before the dialog is shown.
        For Each cfgUser In DortaTra.Database.Database.UserServices.Items
            If cfgUser IsNot Nothing AndAlso cfgUser.Enabled Then
                ' User is valid: check whether entry meets minimum authority level
                If cfgUser.Authority.CompareTo(m_minAuthority) >= 0 Then
                    cmbUser.Items.Add(New ComboBoxItem(cfgUser.NameLogin, cfgUser))
                End If
            End If
        Next

        ' Now that the list has been set up, resume redraws.
        cmbUser.EndUpdate()

        ' Clear password
        txtPassword.Text = String.Empty
        ' The list was just cleared and nothing is selected, so in list mode the password field
        ' starts hidden until a user is chosen.
        ShowPasswordField()
    End Sub

   
    Private Sub cmbUser_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbUser.SelectedIndexChanged
        ShowPasswordField()
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' First, read which user from the list (if enabled) was selected
        Dim sNameLogin As String
        ' Visibility mirrors login_enter_name as set in Load, so it selects the list or the typed
        ' name.
        If cmbUser.Visible Then
            ' User enters login from list
            If cmbUser.SelectedIndex >= 0 Then
                ' Item is selected
                sNameLogin = cmbUser.Items(cmbUser.SelectedIndex).ToString
            Else
                ' No item is selected: unlikely but possible
                sNameLogin = String.Empty
            End If
        Else
            ' Login is entered
            sNameLogin = txtUser.Text
        End If

        ' Read the entered password, if appropriate
        Dim sPassword As String
        If txtPassword.Visible Then
            ' Encrypt entered password for comparison
            sPassword = DortaTra.Database.Database.UserServices.EncryptPassword(txtPassword.Text)
        Else
            ' A hidden field means the selected user has no password enabled or an empty one, so
            ' the lookup uses an empty string.
            sPassword = String.Empty
        End If

        ' Now, attempt to find a matching login and password.
        Dim cfgUser As ConfigUser = DortaTra.Database.Database.UserServices.Items.GetByLogin(sNameLogin, sPassword)

        ' If the login is disabled, it's dropped from the list.
        If cfgUser IsNot Nothing AndAlso Not cfgUser.Enabled Then cfgUser = Nothing

        ' Force exact match for login name
        If cfgUser IsNot Nothing AndAlso Not cfgUser.NameLogin.Equals(sNameLogin) Then cfgUser = Nothing

        ' Check if a valid login was found.
        Dim sMessage As String      ' Message to display
        Dim dtExpires As DateTime   ' Expiration date for password
        Dim bOK As Boolean          ' True if login is successful

        If cfgUser Is Nothing Then
            ' Invalid user and password combination - dialog stays up
            WinForms.MessageBox.Show(Core.Strings.ErrorLoginInvalid, MessageBoxType.Error)

            If m_iRetryCount < MaxRetries Then
                ' Retry attempts still remain: increment retry count, clear password, and keep dialog open.
                m_iRetryCount += 1
                txtPassword.Text = String.Empty
                ' None keeps the dialog open (btnOK carries no DialogResult: Mono would close on it).
                Me.DialogResult = Windows.Forms.DialogResult.None
            Else
                ' Maximum number of retries exceeded.
                DortaTra.Database.Database.LogServices.Write(Logging.LogEntryType.Alert, Core.Strings.LogLoginMaxRetriesExceeded, False)
                Me.DialogResult = Windows.Forms.DialogResult.Abort
            End If
        ElseIf cfgUser.Authority.CompareTo(m_minAuthority) < 0 Then
            ' Login authority level is too low: dialog stays up
            sMessage = String.Format(Core.Strings.ErrorLoginAuthorityTooLow, m_minAuthority.ToString())
            WinForms.MessageBox.Show(sMessage, MessageBoxType.Warning)
            ' An authority rejection keeps the dialog open but does not count toward MaxRetries.
            Me.DialogResult = Windows.Forms.DialogResult.None
        Else
            ' Success: dialog closes.
            sMessage = String.Empty

            ' Next, check if user's password is enabled; if so, check whether it's expired.
            ' If so, prompt user to enter a new password
            If cfgUser.PasswordEnabled Then
                ' Password is enabled: check whether it's flagged to be changed on login
                bOK = True
                ' A forced change on login takes precedence; the expiry check runs only when no
                ' change is flagged.
                If cfgUser.PasswordChangeOnLogin Then
                    ' Password MUST be changed on login: prompt for it
                    bOK = ChangePassword(cfgUser, Core.Strings.LoginPasswordMustChangeOnLogin)
                    If bOK Then sMessage = Core.Strings.LogLoginPasswordChangedOnLogin
                ElseIf cfgUser.PasswordExpires > 0 Then
                    ' Password does not need to be changed on login: check if it's expired.
                    dtExpires = cfgUser.PasswordModifyDate.AddDays(cfgUser.PasswordExpires)
                    ' Expiry is the modify date plus PasswordExpires days: changed at day 0 with
                    ' 30 days, it expires from day 30 at the same time of day. Zero or less skips
                    ' this check.
                    If Date.Now >= dtExpires Then
                        ' Password has expired: prompt for it
                        bOK = ChangePassword(cfgUser, Core.Strings.LoginPasswordHasExpired)
                        If bOK Then sMessage = Core.Strings.LogLoginExpiredPasswordChanged
                    End If
                End If

                ' bOK is False only when a required change was not completed; Abort closes the
                ' dialog without setting CurrentUser.
                If Not bOK Then
                    ' User did not enter a password, so access is denied
                    Me.DialogResult = Windows.Forms.DialogResult.Abort
                    Exit Sub
                End If
            End If

            ' Set user login
            DortaTra.Database.Database.UserServices.CurrentUser = cfgUser

            ' Write entries to system log: for successful login and where present, password change
            DortaTra.Database.Database.LogServices.Write(Logging.LogEntryType.Login, String.Empty, False)
            ' sMessage is non-empty only after a successful forced or expiry change.
            If sMessage.Length > 0 Then DortaTra.Database.Database.LogServices.Write(Logging.LogEntryType.Modify, sMessage, False)

            Me.DialogResult = Windows.Forms.DialogResult.OK
        End If
    End Sub

    ''' <summary>
    ''' Read at load for the user list and again on OK for the authority check.
    ''' </summary>
    Public Property MinAuthority() As UserAuthority
        Get
            Return m_minAuthority
        End Get
        Set(ByVal value As UserAuthority)
            m_minAuthority = value
        End Set
    End Property

    ''' <summary>
    ''' Control whether the password field is shown or not, if a user has a password set
    ''' </summary>
    Private Sub ShowPasswordField()
        ' Show password field if user has one and property to show password field is enabled.
        Dim cfgUser As ConfigUser
        Dim iIndex As Integer
        Dim bVisible As Boolean = False

        If Not m_bPropEnterName Then
            ' User enters login from list
            iIndex = cmbUser.SelectedIndex

            If iIndex >= 0 Then
                ' Item is selected
                cfgUser = DirectCast(CType(cmbUser.Items(iIndex), WinForms.ComboBoxItem).Data, ConfigUser)

                ' Set visibility to true if valid user was found and a password has been enabled.
                ' If a user explicitly enters a password of length 0, they're allowed to login.
                If cfgUser IsNot Nothing Then bVisible = cfgUser.PasswordEnabled AndAlso cfgUser.PasswordLogin.Length > 0
            End If
        Else
            ' User must manually enter a login name, so just show the password field
            bVisible = True
        End If

        ' Update visibility
        lblPassword.Visible = bVisible
        txtPassword.Visible = bVisible
    End Sub

    ''' <summary>
    ''' Uses the change password dialog to prompt a user to enter a new password.
    ''' </summary>
    ''' <param name="cfgUser">User for which the password is to be changed</param>
    ''' <param name="sMessage">Message to display to the user at the top of the dialog</param>
    ''' <returns>True if the password is changed, false otherwise</returns>
    Private Function ChangePassword(ByVal cfgUser As ConfigUser, ByVal sMessage As String) As Boolean
        If cfgUser Is Nothing Then Return False

        ' Default new password is nothing
        Dim sPasswordNew As String = String.Empty

        ' Bring up change password dialog
        Using frmPass As New FormSetupPassword
        If frmPass IsNot Nothing Then
            ' Initialize text, set the current password, and show the dialog
            frmPass.SetMainText(sMessage)
            frmPass.SetLastPassword(cfgUser.PasswordLogin)
            If frmPass.ShowDialog <> Windows.Forms.DialogResult.OK Then Return False
            sPasswordNew = frmPass.GetEnteredPassword
        End If
        End Using

        ' If a new password was entered, update the cfgUser, set the modification date, and save to the database.
        If sPasswordNew.Length <= 0 Then Return False

        cfgUser.PasswordLogin = sPasswordNew
        cfgUser.PasswordChangeOnLogin = False
        ' Resetting the modify date restarts the expiry period from now.
        cfgUser.PasswordModifyDate = Date.Now
        ' The result decides the login: False from Update makes the caller abort.
        Return DortaTra.Database.Database.UserServices.Update(cfgUser.UserID)
    End Function
End Class
End Namespace
