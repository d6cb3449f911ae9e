Imports DortaTra.Database.Database
Imports DortaTra.WpfForms.Security

Namespace Security
''' <summary>
''' User account related functions.
''' </summary>
Public Class SecurityWindowServices
    ''' <summary>
    ''' Default hidden constructor.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Request the current user to enter their password.
    ''' </summary>
    ''' <returns>Returns true if the user succeeded, and false otherwise.</returns>
    Public Shared Function AuthenticateCurrentUser() As Boolean
        ' Prompting only happens when both login and authentication are switched on; otherwise the
        ' check passes without asking.
        If Not DortaTra.Database.Properties.PropertyManager.Get("login_enable", True) Then Return True
        If Not DortaTra.Database.Properties.PropertyManager.Get("login_authenticate", False) Then Return True

        Dim config As Global.Security.ConfigUser = UserServices.CurrentUser
        If config Is Nothing Then Return False
        ' A UserID of -1 is treated the same as having no current user.
        If config.UserID = -1 Then Return False
        ' Users without a password enabled, or with an empty one, pass without a prompt.
        If Not config.PasswordEnabled Then Return True
        If config.PasswordLogin.Length <= 0 Then Return True

        Using frm As New FormAuthenticateUser
        If frm Is Nothing Then Return False
        frm.Config = config

        ' Only OK counts as success; cancelling or closing the dialog returns False.
        Return frm.ShowDialog() = Windows.Forms.DialogResult.OK
        End Using
    End Function

    ''' <summary>
    ''' Validates the current user has the specified authority status.
    ''' </summary>
    ''' <param name="minAuthority">The minimum required authority required.</param>
    ''' <returns>Returns true if the user is valid, and false otherwise.</returns>
    Public Shared Function ValidateCurrentUserAuthority(ByVal minAuthority As Global.Security.UserAuthority) As Boolean
        'check if the current user has no authority at all
        Dim config As Global.Security.ConfigUser = UserServices.CurrentUser
        ' With no current user, or UserID -1, the authority comparison is skipped and the user
        ' goes straight to the prompt.
        If config IsNot Nothing AndAlso config.UserID <> -1 Then
            'verify authority is sufficient
            If config.Authority.CompareTo(minAuthority) >= 0 Then Return True
            'authority not sufficient - prompt user to optionally change
        End If

        'show the main form
        If AppInfo.MainForm IsNot Nothing Then
            ' The main form is shown, restored and activated before the question so the prompt is
            ' not raised while it is hidden or minimised.
            If Not AppInfo.MainForm.Visible Then AppInfo.MainForm.Show()
            If AppInfo.MainForm.WindowState = Windows.Forms.FormWindowState.Minimized Then AppInfo.MainForm.WindowState = Windows.Forms.FormWindowState.Normal
            AppInfo.MainForm.Activate()
        End If

        'prompt the user
        If WinForms.MessageBox.Show(String.Format("You do not have the authority to continue!" & Environment.NewLine &
                                          "Authority required: {0}." & Environment.NewLine & Environment.NewLine &
                                          "Would you like to login with a higher authority?", minAuthority.ToString()), WinForms.MessageBoxType.Question) <> Windows.Forms.DialogResult.Yes Then
            ' Any answer other than Yes declines.
            Return False
        End If

        'login with new authority
        Using frm As New FormLogin
        If frm Is Nothing Then Return False
        ' Only an OK result from the login form returns True; the authority is not compared again
        ' here.
        frm.MinAuthority = minAuthority
        If frm.ShowDialog <> Windows.Forms.DialogResult.OK Then Return False
        Return True
        End Using
    End Function

    ''' <summary>
    ''' Reports the current automatic logout information.
    ''' </summary>
    Public Shared ReadOnly Property AutoLogout() As AutoLogoutController
        Get
            Return DortaTra.Client.Security.AutoLogoutController.Instance
        End Get
    End Property

    ''' <summary>
    ''' Creates a new user account.
    ''' </summary>
    Public Shared Function CreateUser() As Global.Security.ConfigUser
        'check authorize to create
        If Not AuthenticateCurrentUser() Then Return Nothing

        'create the user configuration
        Dim config As New Global.Security.ConfigUser

        'create the form
        Dim frm As New WpfForms.Security.FormSetupUser(config)
        ' CenterOwner needs an owner, so the WPF host window is tied to the WinForms main form's
        ' handle once the host exists.
        frm.WindowStartupLocation = System.Windows.WindowStartupLocation.CenterOwner
        AddHandler frm.HostCreated, Sub(x, y)
                                        Dim helper = New System.Windows.Interop.WindowInteropHelper(y.HostWindow)
                                        helper.Owner = AppInfo.MainForm.Handle
                                    End Sub

        'display the form
        frm.ShowDialog()
        ' A cancelled form adds nothing and writes no log entry.
        If Not frm.ResultOK Then Return Nothing

        'add the user
        If Not UserServices.Items.Add(config) Then
            ' A failed add returns Nothing without logging.
            Return Nothing
        End If

        'log request
        Dim strMsg As String = String.Format(Core.Strings.LogUserAdded(), config.NameFull)
        LogServices.Write(Logging.LogEntryType.Add, strMsg, False)
        Return config
    End Function


    ''' <summary>
    ''' Sets up the given user account.
    ''' </summary>
    ''' <param name="iUserID">The ID of the user account to setup.</param>
    ''' <returns>Returns DialogResult.OK if the account was configured and DialogResult.Abort if not.</returns>
    Public Shared Function SetupUser(ByVal iUserID As Integer) As Windows.Forms.DialogResult
        'fetch the stored contact
        Dim config As Global.Security.ConfigUser = UserServices.Items.Item(iUserID)
        ' An unknown ID aborts before any form is shown.
        If config Is Nothing Then Return Windows.Forms.DialogResult.Abort

        'copy the contact for alterations
        Dim copy As Global.Security.ConfigUser = CType(config.Clone(), Global.Security.ConfigUser)
        ' The clone keeps the values from before editing; the form edits the stored config in
        ' place, and LogChanges later compares the edited config with this copy.
        If copy Is Nothing Then Return Windows.Forms.DialogResult.Abort

        'create the form
        Dim frm As New WpfForms.Security.FormSetupUser(config)
        frm.WindowStartupLocation = System.Windows.WindowStartupLocation.CenterOwner
        AddHandler frm.HostCreated, Sub(x, y)
                                        Dim helper = New System.Windows.Interop.WindowInteropHelper(y.HostWindow)
                                        helper.Owner = AppInfo.MainForm.Handle
                                    End Sub

        frm.ShowDialog()
        ' A cancelled form aborts before the update and before any change is logged.
        If Not frm.ResultOK Then Return Windows.Forms.DialogResult.Abort

        'update user configuration
        If Not UserServices.Update(iUserID) Then Return Windows.Forms.DialogResult.Abort

        'log changes
        UserServices.LogChanges(config, copy)
        Return Windows.Forms.DialogResult.OK
    End Function
End Class
End Namespace
