' Edits one ConfigUser record in a modal dialog. The caller assigns Config before showing the
' form, and Load copies each setting into its control and fills the authority, auto-logout and
' password-expiry combos. The password button keeps a new password in m_sPassword without touching
' the record. OK validates every field, asks the current user to authenticate, and only then
' writes the values back into the same ConfigUser instance and returns OK. The shared state is
' m_cfgUser and m_sPassword, and nothing reaches the record before authentication succeeds.
Imports Bribelio.WinForms
Imports DortaTra.Core
Imports DortaTra.Database
Imports DortaTra.WinForms
Imports Security

Namespace Security
Public Class FormSetupUser

#Region " Master [ConfigUser] Object "

    ''' <summary>
    ''' Load reads this record and OK writes to it in place, so the caller sees the edits on the
    ''' object it passed in.
    ''' </summary>
    Private m_cfgUser As ConfigUser = Nothing
    ''' <summary>
    ''' Must be set before the form is shown, because Load reads it once to fill the controls.
    ''' </summary>
    Public Property Config As ConfigUser
        Get
            Return m_cfgUser
        End Get
        Set(value As ConfigUser)
            m_cfgUser = value
        End Set
    End Property

#End Region

#Region " Private Init/Cleanup "

    ''' <summary>
    ''' Fills every control from m_cfgUser, builds the combos, and then locks the enable flag and
    ''' authority for protected records.
    ''' </summary>
    Private Sub FormSetupUser_Load(sender As Object, e As EventArgs) _
            Handles MyBase.Load

        ' No user to configure
        If (m_cfgUser Is Nothing) Then
            DialogResult = DialogResult
            Exit Sub
        End If

        ' Load [lblEnable], [chkEnable] fields
        '
        chkEnable.Checked = m_cfgUser.Enabled

        ' Load [lblNameLogin], [txtNameLogin] fields
        '
        txtNameLogin.MaxLength = 32
        ' MaxLength limits only what the user types, so a stored name longer than 32 characters
        ' still loads in full.
        txtNameLogin.Text = m_cfgUser.NameLogin

        ' Load [lblNameFull], [txtNameFull] fields
        '
        txtNameFull.MaxLength = 64
        txtNameFull.Text = m_cfgUser.NameFull

        ' Load [lblDescription], [txtDescription] fields
        '
        txtDescription.MaxLength = 64
        txtDescription.Text = m_cfgUser.Description

        ' Load [lblAuthorities], [cmbAuthorities] fields
        '
        Dim c_Authority As UserAuthority
        Dim s_Text As String
        Dim n_Index As Integer
        cmbAuthority.Items.Clear()
        ' A UserAuthorities.God record gets a one-entry combo holding God, so its authority cannot
        ' be changed here.
        If m_cfgUser.Authority.Equals(UserAuthorities.God) Then

            ' This user is [UserAuthorities.God].  We can let him
            ' remain a [God], or less.  But no other user can make
            ' him less, of course.

            c_Authority = UserAuthorities.God
            n_Index = cmbAuthority.Items.Add( _
                      New ComboBoxItem( _
                          c_Authority.ToString, c_Authority))
            cmbAuthority.SelectedIndex = n_Index

        Else

            ' The user is [UserAuthorities.Admin], [UserAuthorities.Poweruser], etc.

            Dim a_Authorities As UserAuthority() = DirectCast(UserAuthorities.Collection.Clone, UserAuthority())
            Array.Reverse(a_Authorities)

            For Each c_Authority In a_Authorities
                ' God is left out of the list, so this dialog can never promote a user to God.
                If (c_Authority.Equals(UserAuthorities.God) = False) Then
                    cmbAuthority.Items.Add(New ComboBoxItem(c_Authority.ToString, c_Authority))
                End If
            Next

            ' A negative index means the stored authority is not in the list; the combo then has
            ' no selection, and OK rejects it.
            n_Index = ComboBoxItem.FindItem(m_cfgUser.Authority, cmbAuthority)
            If (n_Index >= 0) Then cmbAuthority.SelectedIndex = n_Index

        End If

        ' Load [lblAutoLogout], [cmbAutoLogout] fields
        '
        Call InitAutoLogoutCombo()
        n_Index = ComboBoxItem.FindItem(m_cfgUser.AutoLogoutTime, cmbAutoLogout)
        If (n_Index < 0 AndAlso cmbAutoLogout.Items.Count > 0) Then n_Index = 0
        If (n_Index >= 0) Then cmbAutoLogout.SelectedIndex = n_Index

        ' Load [chkPasswordEnable] field
        '
        chkPasswordEnable.Checked = m_cfgUser.PasswordEnabled

        ' Load [chkPasswordChangeOnLogin] field
        '
        chkPasswordChangeOnLogin.Checked = m_cfgUser.PasswordChangeOnLogin

        ' Load [btnPasswordSetup] field
        '
        m_sPassword = m_cfgUser.PasswordLogin
        ' The button caption shows whether a password already exists, so the user sees "change"
        ' rather than "enter".
        If m_sPassword.Length > 0 Then
            ' we have a password
            s_Text = Strings.UserButtonChangePassword
        Else
            ' no password yet
            s_Text = Strings.UserButtonEnterPassword
        End If
        btnPasswordSetup.Text = s_Text

        ' Load [lblPasswordExpires], [cmbPasswordExpires] fields
        '
        Call InitPasswordExpiresCombo()
        ' Uses the same fallback as auto-logout: a stored 30 is not listed (a month is 31), so the
        ' combo selects index 0, never.
        n_Index = ComboBoxItem.FindItem(m_cfgUser.PasswordExpires, cmbPasswordExpires)
        If (n_Index < 0 AndAlso cmbPasswordExpires.Items.Count > 0) Then n_Index = 0
        If (n_Index >= 0) Then cmbPasswordExpires.SelectedIndex = n_Index

        ' A [God] user, or the current user, may not change the enabled flag or the authority
        Dim b_Enable As Boolean = True
        ' Locks the enable flag and authority for a God record and for the signed-in user's own
        ' record, so nobody can disable or demote themselves here.
        If m_cfgUser.Authority.Equals(UserAuthorities.God) Then
            b_Enable = False
        ElseIf (m_cfgUser.UserID = DortaTra.Database.Database.UserServices.CurrentUserID) Then
            b_Enable = False
        End If
        chkEnable.Enabled = b_Enable
        cmbAuthority.Enabled = b_Enable

    End Sub

#End Region

#Region " Private Event Handlers "

    ''' <summary>
    ''' The label, button, change-on-login flag and expiry combo are usable only while password
    ''' login is checked.
    ''' </summary>
    Private Sub chkPasswordEnable_CheckedChanged(sender As Object, e As EventArgs) _
            Handles chkPasswordEnable.CheckedChanged

        Dim b_Enable As Boolean = chkPasswordEnable.Checked
        lblPasswordLogin.Enabled = b_Enable
        btnPasswordSetup.Enabled = b_Enable
        lblPasswordChangeOnLogin.Enabled = b_Enable
        chkPasswordChangeOnLogin.Enabled = b_Enable
        lblPasswordExpires.Enabled = b_Enable
        cmbPasswordExpires.Enabled = b_Enable

    End Sub

#End Region

#Region " Public Event Handlers "

    ''' <summary>
    ''' Working copy of the password. Load seeds it from the record, the password dialog replaces
    ''' it, and only an authenticated OK stores it, so Cancel leaves the record untouched.
    ''' </summary>
    Private m_sPassword As String = String.Empty

    ''' <summary>
    ''' The Using block disposes the password dialog after it closes. It starts with an empty
    ''' previous password, so the user always types a new one.
    ''' </summary>
    Private Sub btnPasswordSetup_Click(sender As Object, e As EventArgs) _
            Handles btnPasswordSetup.Click


        Using W_password As New FormSetupPassword

        If W_password IsNot Nothing Then

            W_password.SetMainText(Strings.UserEnterNewPassword)
            W_password.SetLastPassword(String.Empty)

            If W_password.ShowDialog = Windows.Forms.DialogResult.OK Then

                ' An empty entry, or a closed dialog, keeps the previous m_sPassword and the
                ' button caption.
                If W_password.GetEnteredPassword().Length > 0 Then

                    m_sPassword = W_password.GetEnteredPassword()
                    btnPasswordSetup.Text = Strings.UserButtonChangePassword

                End If
            End If
        End If
        End Using

    End Sub

    ''' <summary>
    ''' Resetting to None keeps the dialog open on every early Exit Sub below; only a successful
    ''' authentication sets OK again.
    ''' </summary>
    Private Sub btnOK_Click(sender As Object, e As EventArgs) _
            Handles btnOK.Click

        ' Fix us until proven otherwise
        '
        DialogResult = Windows.Forms.DialogResult.None

        ' Validate - Trim [txtNameLogin] Value
        '
        txtNameLogin.Text = txtNameLogin.Text.Trim

        ' Validate - Trim [txtNameFull] Value
        '
        txtNameFull.Text = txtNameFull.Text.Trim

        ' Validate - Trim [txtDescription] Value
        '
        txtDescription.Text = txtDescription.Text.Trim

        ' Validate - [cmbAuthority] Selection
        '
        If (cmbAuthority.SelectedIndex < 0) Then
            MessageBox.Show(Strings.ErrorUserMustSelectAuthority, MessageBoxType.Stop)
            cmbAuthority.Focus()
            Exit Sub
        End If
        Dim up_Authority As ComboBoxItem
        ' Starts from the stored authority, so a Nothing item in the combo keeps the record's
        ' current value.
        Dim Authority As UserAuthority = m_cfgUser.Authority
        up_Authority = DirectCast(cmbAuthority.Items(cmbAuthority.SelectedIndex), ComboBoxItem)
        If (up_Authority IsNot Nothing) Then
            Authority = DirectCast(up_Authority.Data, UserAuthority)
        End If

        ' Validate - [cmbAutoLogout] Selection
        '
        Dim nAutoLogoutTime As Integer
        If (cmbAutoLogout.SelectedIndex < 0) Then
            MessageBox.Show(Strings.ErrorUserMustSelectAutoLogoutOption, MessageBoxType.Stop)
            cmbAutoLogout.Focus()
            Exit Sub
        End If
        nAutoLogoutTime = m_cfgUser.AutoLogoutTime
        Dim up_AutoLogoutTime As ComboBoxItem

        up_AutoLogoutTime = DirectCast(cmbAutoLogout.Items(cmbAutoLogout.SelectedIndex), ComboBoxItem)
        If (up_AutoLogoutTime IsNot Nothing) Then
            ' Data holds the boxed Integer minutes added in InitAutoLogoutCombo, which is why the
            ' DirectCast to Int32 succeeds.
            nAutoLogoutTime = DirectCast(up_AutoLogoutTime.Data, Int32)
        End If

        ' Validate - [cmbPasswordExpires] Selection if password is enabled
        '
        Dim nPasswordExpires As Integer
        ' An expiry choice is demanded only when the password checkbox is not Unchecked; the
        ' Indeterminate state counts as enabled.
        If Not chkPasswordEnable.CheckState = Windows.Forms.CheckState.Unchecked And
           cmbPasswordExpires.SelectedIndex < 0 Then
            MessageBox.Show(Strings.ErrorUserMustSelectPasswordExpireOption, MessageBoxType.Stop)
            cmbPasswordExpires.Focus()
            Exit Sub
        End If

        ' Falls back to the stored expiry when the selected item is Nothing.
        nPasswordExpires = m_cfgUser.PasswordExpires
        Dim up_PasswordExpires As ComboBoxItem
        up_PasswordExpires = DirectCast(cmbPasswordExpires.Items(cmbPasswordExpires.SelectedIndex), ComboBoxItem)

        If (up_PasswordExpires IsNot Nothing) Then
            nPasswordExpires = DirectCast(up_PasswordExpires.Data, Int32)
        End If

        ' Assign items here
        '
        If (Not chkEnable.Checked) Then

            ' Validate - [chkEnable].Check flag if [UserAuthorities.God] user
            '
            If (Authority.Equals(UserAuthorities.God)) Then
                ' The enable box is already locked for God records in Load; this check re-ticks
                ' the box and stops the save if such a record is somehow unticked.
                MessageBox.Show(Strings.ErrorUserCannotDisableSuperAdmin, MessageBoxType.Stop)
                chkEnable.Checked = True
                Exit Sub
            End If
        End If

        ' Validate - [txtNameLogin] Less than three characters
        '
        If (txtNameLogin.Text.Length < 3) Then
            ' The minimum of 3 is passed into the message text. After trimming, "ab" is rejected
            ' and "abc" passes.
            MessageBox.Show(String.Format(Strings.ErrorUserLoginNameTooShort, 3), MessageBoxType.Stop)
            txtNameLogin.Focus()
            Exit Sub
        End If

        ' Validate - [txtNameLogin] Text contains illegal characters
        '
        If (Not DortaTra.Database.Database.UserServices.IsLoginNameValid(txtNameLogin.Text)) Then
            MessageBox.Show(Strings.ErrorUserLoginNameHasBadCharacters, MessageBoxType.Stop)
            txtNameLogin.Focus()
            Exit Sub
        End If

        ' Validate - [txtNameLogin] Is unique to this database
        '
        Dim cfgUser_B As ConfigUser
        ' A match that has this record's own UserID is the record itself, so saving with an
        ' unchanged login name does not fail as a duplicate.
        cfgUser_B = DortaTra.Database.Database.UserServices.Items.GetByLogin(txtNameLogin.Text)
        If (cfgUser_B IsNot Nothing) Then
            If (cfgUser_B.UserID <> m_cfgUser.UserID) Then
                MessageBox.Show(Strings.ErrorUserLoginNameNotUnique, MessageBoxType.Stop)
                txtNameLogin.Focus()
                Exit Sub
            End If
        End If

        ' Validate - [txtNameFull] Less than three characters
        '
        If (txtNameFull.Text.Length < 3) Then
            MessageBox.Show(String.Format(Strings.ErrorUserFullNameTooShort, 3), MessageBoxType.Stop)
            txtNameFull.Focus()
            Exit Sub
        End If

        ' Validate - [txtNameFull] Is unique to this database
        '
        cfgUser_B = DortaTra.Database.Database.UserServices.Items.GetByFullName(txtNameFull.Text)
        If (cfgUser_B IsNot Nothing) Then
            If (cfgUser_B.UserID <> m_cfgUser.UserID) Then
                MessageBox.Show(Strings.ErrorUserFullNameNotUnique, MessageBoxType.Stop)
                txtNameFull.Focus()
                Exit Sub
            End If
        End If

        ' Verify - [chkPasswordEnable] Check flag
        '
        If (chkPasswordEnable.Checked) Then
            ' With password login on, a non-empty password must have been entered or already
            ' stored.
            If (m_sPassword.Length <= 0) Then
                MessageBox.Show(Strings.ErrorUserMustEnterPassword, MessageBoxType.Stop)
                btnPasswordSetup.Focus()
                Exit Sub
            End If
        Else
            ' With password login off, only UserAuthorities.User is accepted; any other authority
            ' has the box re-ticked and must enter a password.
            If (Not Authority.Equals(UserAuthorities.User)) Then
                ' Only [UserAuthorities.User] need not have a password at all.
                '
                MessageBox.Show(Strings.ErrorUserNonUserMustHavePassword, MessageBoxType.Stop)
                chkPasswordEnable.Checked = True
                btnPasswordSetup.Focus()
                Exit Sub
            End If
        End If

        ' Authenticate the current user, then assign values -----------------------------------------
        '
        ' [chkEnable]
        ' [txtNameLogin]
        ' [txtNameFull]
        ' [txtDescription]
        ' [cmbAuthority]
        ' [cmbAutoLogout]
        ' [chkPasswordEnable]
        ' [btnPasswordSetup]
        ' [chkPasswordChangeOnLogin]
        ' [cmbPasswordExpires]

        If (SecurityWindowServices.AuthenticateCurrentUser) Then
            m_cfgUser.Enabled = chkEnable.Checked
            m_cfgUser.NameLogin = txtNameLogin.Text
            m_cfgUser.NameFull = txtNameFull.Text
            m_cfgUser.Description = txtDescription.Text
            m_cfgUser.Authority = Authority
            m_cfgUser.AutoLogoutTime = nAutoLogoutTime
            m_cfgUser.PasswordEnabled = chkPasswordEnable.Checked
            m_cfgUser.PasswordChangeOnLogin = chkPasswordChangeOnLogin.Checked
            m_cfgUser.PasswordExpires = nPasswordExpires

            ' Assign [m_sPassword] if changed since last configuration !
            '
            If (Not m_cfgUser.PasswordLogin.Equals(m_sPassword)) Then
                ' Password has changed at least once since initialization
                m_cfgUser.PasswordModifyDate = Now()
            End If

            ' Always set the password, even if unchanged
            m_cfgUser.PasswordLogin = m_sPassword

            ' Setting OK closes the modal dialog and tells the caller that m_cfgUser now holds the
            ' edited values.
            DialogResult = Windows.Forms.DialogResult.OK
        End If

    End Sub

#End Region

#Region " Private Members "

    ''' <summary>
    ''' Rebuilds the auto-logout list; Clear stops repeated calls from duplicating entries, and
    ''' BeginUpdate/EndUpdate suppress repainting while items are added.
    ''' </summary>
    Private Sub InitAutoLogoutCombo()

        cmbAutoLogout.BeginUpdate()
        cmbAutoLogout.Items.Clear()

        Dim s_IntervalDesc As String

        s_IntervalDesc = Strings.UserLogoutNever
        ' Data 0 goes with the never text, and as the first item it is the fallback that Load
        ' selects for an unlisted stored time.
        cmbAutoLogout.Items.Add(New ComboBoxItem(s_IntervalDesc, 0))

        s_IntervalDesc = Strings.UserLogout1Minute
        cmbAutoLogout.Items.Add(New ComboBoxItem(s_IntervalDesc, 1))

        s_IntervalDesc = Strings.UserLogout2Minutes
        cmbAutoLogout.Items.Add(New ComboBoxItem(s_IntervalDesc, 2))

        s_IntervalDesc = Strings.UserLogout3Minutes
        cmbAutoLogout.Items.Add(New ComboBoxItem(s_IntervalDesc, 3))

        s_IntervalDesc = Strings.UserLogout4Minutes
        cmbAutoLogout.Items.Add(New ComboBoxItem(s_IntervalDesc, 4))

        s_IntervalDesc = Strings.UserLogout5Minutes
        cmbAutoLogout.Items.Add(New ComboBoxItem(s_IntervalDesc, 5))

        s_IntervalDesc = Strings.UserLogout10Minutes
        cmbAutoLogout.Items.Add(New ComboBoxItem(s_IntervalDesc, 10))

        s_IntervalDesc = Strings.UserLogout20Minutes
        cmbAutoLogout.Items.Add(New ComboBoxItem(s_IntervalDesc, 20))

        s_IntervalDesc = Strings.UserLogout30Minutes
        cmbAutoLogout.Items.Add(New ComboBoxItem(s_IntervalDesc, 30))

        s_IntervalDesc = Strings.UserLogout1Hour
        ' The one-hour entry carries 60, which keeps every Data value in minutes, matching the
        ' shorter entries.
        cmbAutoLogout.Items.Add(New ComboBoxItem(s_IntervalDesc, 60))

        cmbAutoLogout.EndUpdate()

    End Sub

    ''' <summary>
    ''' Rebuilds the password-expiry list in the same way, with each Data value being a number of
    ''' days and 0 meaning never.
    ''' </summary>
    Private Sub InitPasswordExpiresCombo()

        cmbPasswordExpires.BeginUpdate()
        cmbPasswordExpires.Items.Clear()

        Dim s_IntervalDesc As String

        s_IntervalDesc = Strings.UserPasswordExpiresNever
        cmbPasswordExpires.Items.Add(New ComboBoxItem(s_IntervalDesc, 0))

        s_IntervalDesc = Strings.UserPasswordExpires1Day
        cmbPasswordExpires.Items.Add(New ComboBoxItem(s_IntervalDesc, 1))

        s_IntervalDesc = Strings.UserPasswordExpires2Days
        cmbPasswordExpires.Items.Add(New ComboBoxItem(s_IntervalDesc, 2))

        s_IntervalDesc = Strings.UserPasswordExpires3Days
        cmbPasswordExpires.Items.Add(New ComboBoxItem(s_IntervalDesc, 3))

        s_IntervalDesc = Strings.UserPasswordExpires4Days
        cmbPasswordExpires.Items.Add(New ComboBoxItem(s_IntervalDesc, 4))

        s_IntervalDesc = Strings.UserPasswordExpires5Days
        cmbPasswordExpires.Items.Add(New ComboBoxItem(s_IntervalDesc, 5))

        s_IntervalDesc = Strings.UserPasswordExpires6Days
        cmbPasswordExpires.Items.Add(New ComboBoxItem(s_IntervalDesc, 6))

        s_IntervalDesc = Strings.UserPasswordExpires1Week
        ' Week entries are whole multiples of 7 days: 7 for one week and 14 for two.
        cmbPasswordExpires.Items.Add(New ComboBoxItem(s_IntervalDesc, 7))

        s_IntervalDesc = Strings.UserPasswordExpires2Weeks
        cmbPasswordExpires.Items.Add(New ComboBoxItem(s_IntervalDesc, 14))

        s_IntervalDesc = Strings.UserPasswordExpires1Month
        ' Months are counted as 31 days each, so two months is 62, three is 93, six is 182 and a
        ' year is 365.
        cmbPasswordExpires.Items.Add(New ComboBoxItem(s_IntervalDesc, 31))

        s_IntervalDesc = Strings.UserPasswordExpires2Months
        cmbPasswordExpires.Items.Add(New ComboBoxItem(s_IntervalDesc, 62))

        s_IntervalDesc = Strings.UserPasswordExpires3Months
        cmbPasswordExpires.Items.Add(New ComboBoxItem(s_IntervalDesc, 93))

        s_IntervalDesc = Strings.UserPasswordExpires6Months
        cmbPasswordExpires.Items.Add(New ComboBoxItem(s_IntervalDesc, 182))

        s_IntervalDesc = Strings.UserPasswordExpires1Year
        cmbPasswordExpires.Items.Add(New ComboBoxItem(s_IntervalDesc, 365))

        cmbPasswordExpires.EndUpdate()

    End Sub

#End Region

End Class
End Namespace
