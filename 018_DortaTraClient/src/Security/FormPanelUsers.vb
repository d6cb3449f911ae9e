' Runs a users panel inside a host form: it shows one selected user's details, shows whether
' application logins are enabled, and opens the login, e-mail and SMS setup dialogs. The New,
' Properties and Delete links do no work themselves. They only raise events, and the host handles
' them and passes the chosen user back through UpdateDetails. The login status box is refreshed on
' load and again whenever the property manager reports a change to login_enable, through a handler
' attached on load and removed on dispose.
Imports DortaTra.Core
Imports DortaTra.Core.Notification
Imports DortaTra.Database.Services
Imports DortaTra.Instrumentation
Imports DortaTra.WpfForms.Notification
Imports DortaTra.Client.Viewing
Imports DortaTra.Database.Properties
Imports Security
Imports System.Windows
Imports System.Windows.Interop
Imports Telerik.Windows.Controls

Namespace Security
Public Class FormPanelUsers
    Implements IFormPanel

    ''' <summary>
    ''' Invoked when user clicks 'New'
    ''' </summary>
    Public Event CommandNew As EventHandler(Of EventArgs)

    ''' <summary>
    ''' Invoked when user clicks 'Properties'
    ''' </summary>
    Public Event CommandSetup As EventHandler(Of EventArgs)

    ''' <summary>
    ''' Invoked when user clicks 'Delete'
    ''' </summary>
    Public Event CommandDelete As EventHandler(Of EventArgs)

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub FormPanelUsers_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        UpdateUserLoginsBox()
        ' Passing Nothing shows the no-selection text and disables the Properties and Delete links
        ' until the host supplies a user.
        UpdateDetails(Nothing)
        AddHandler PropertyManager.ModifiedProperty, AddressOf PropertyMngr_ModifiedProperty
    End Sub

    ''' <summary>
    ''' Removes the handler added on load, so the property manager keeps no reference to this panel
    ''' and stops updating its labels once it is disposed.
    ''' </summary>
    Private Sub FormPanelUsers_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        RemoveHandler PropertyManager.ModifiedProperty, AddressOf PropertyMngr_ModifiedProperty
    End Sub

    ''' <summary>
    ''' The host decides which user to create, edit or delete.
    ''' </summary>
    Private Sub lnkAdd_Clicked(sender As Object, e As EventArgs) Handles lnkAdd.LinkClicked
        RaiseEvent CommandNew(Me, EventArgs.Empty)
    End Sub

    Private Sub lnkSetup_Clicked(sender As Object, e As EventArgs) Handles lnkSetup.LinkClicked
        RaiseEvent CommandSetup(Me, EventArgs.Empty)
    End Sub

    Private Sub lnkDelete_Clicked(sender As Object, e As EventArgs) Handles lnkDelete.LinkClicked
        RaiseEvent CommandDelete(Me, EventArgs.Empty)
    End Sub

    Private Sub btnSetupLogins_Click(sender As Object, e As EventArgs) Handles btnSetupLogins.Click
        Using f As New FormSetupAppLogin()
        f?.ShowDialog()
        End Using
    End Sub

    Private Sub lnkEmailSetup_Clicked(sender As Object, e As EventArgs) Handles lnkEmailSetup.LinkClicked
        ' The dialog edits the configuration loaded here, which is stored only when the dialog
        ' reports ResultOK, so cancelling leaves the saved configuration unchanged.
        Dim cfg As ConfigNotification = NotificationServices.GetConfiguration()
        Dim f As New FormEmailNotificationSetup(cfg)
        If (f IsNot Nothing) Then
            f.WindowStartupLocation = WindowStartupLocation.CenterOwner
            ' The WPF dialog gets its owner from the main form's handle once its host window
            ' exists, which lets CenterOwner center it over that form.
            AddHandler f.HostCreated, Sub(x, y)
                                          Dim interopHelper As New WindowInteropHelper(y.HostWindow)
                                          interopHelper.Owner = AppInfo.MainForm.Handle
                                      End Sub
            f.ShowDialog()
        End If
        If (f.ResultOK) Then
            NotificationServices.StoreNotificationConfiguration(f.ConfigNotification)
        End If
    End Sub

    ''' <summary>
    ''' Follows the same load, show and store flow as the e-mail setup, using the SMS dialog on the
    ''' same notification configuration.
    ''' </summary>
    Private Sub lnkSmsSetup_Clicked(sender As Object, e As EventArgs) Handles lnkSmsSetup.LinkClicked
        Dim cfg As ConfigNotification = NotificationServices.GetConfiguration()
        Dim f As New FormSmsNotification(cfg)
        f.WindowStartupLocation = WindowStartupLocation.CenterOwner
        If (f IsNot Nothing) Then
            AddHandler f.HostCreated, Sub(x, y)
                                          Dim interopHelper As New WindowInteropHelper(y.HostWindow)
                                          interopHelper.Owner = AppInfo.MainForm.Handle
                                      End Sub
            f.ShowDialog()
        End If
        If (f.ResultOK) Then
            NotificationServices.StoreNotificationConfiguration(f.ConfigNotification)
        End If
    End Sub

    Private Sub PropertyMngr_ModifiedProperty(sender As Object, e As EventArgsProperty)
        ' Only the login_enable key triggers a refresh, and Equals compares it case-sensitively,
        ' so other keys and null arguments are ignored.
        If (e IsNot Nothing) AndAlso (e.Key IsNot Nothing) AndAlso (e.Key.Equals("login_enable")) Then
            UpdateUserLoginsBox()
        End If
    End Sub

    ''' <summary>
    ''' Returns the panel itself as the WinForms form that the host embeds.
    ''' </summary>
    Public ReadOnly Property Form As System.Windows.Forms.Form Implements IFormPanel.Form
        Get
            Return Me
        End Get
    End Property

    Public Sub UpdateDetails(cfg As ConfigUser)
        lnkSetup.Enabled = (cfg IsNot Nothing)
        lnkDelete.Enabled = (cfg IsNot Nothing)
        Dim text As String
        If (cfg Is Nothing) Then
            text = Strings.UserPanelDetailsNone
        Else
            ' The third format argument is 1 for an enabled user and -1 for a disabled one, and
            ' the resource string decides how that appears.
            text = String.Format(Strings.UserPanelDetails, cfg.NameFull, cfg.Authority.ToString(), Eval.IIf(cfg.Enabled, 1, -1), cfg.Description)
        End If
        lblDetails.Text = text
    End Sub

    ''' <summary>
    ''' A missing login_enable property counts as enabled, because True is the default passed to
    ''' PropertyManager.Get.
    ''' </summary>
    Private Sub UpdateUserLoginsBox()
        ' Login Box
        If (PropertyManager.Get("login_enable", True)) Then
            lblLoginsEnabled.ForeColor = Color.Green
            lblLoginsEnabled.Text = Strings.UserLoginsEnabled
            lblLoginInfo.Text = Strings.UserPanelLoginsEnabledInfo
        Else
            lblLoginsEnabled.ForeColor = Color.Red
            lblLoginsEnabled.Text = Strings.UserLoginsDisabled
            lblLoginInfo.Text = Strings.UserPanelLoginsDisabledInfo
        End If
    End Sub
End Class
End Namespace
