' Loads the login settings into a dialog and, on OK, saves back only the ones that changed,
' writing one Modify log entry per change. Load reads each property through PropertyManager with a
' default, fills the radio buttons, check boxes and number box, then runs the enable handler so
' the dependent controls match the loaded state. The OK handler first re-authenticates the current
' user. Only if that succeeds does it compare each control with the stored value, save and log any
' differences, and set DialogResult to OK.
Imports System.Resources
Imports DortaTra.Core
Imports DortaTra.Database
Imports Bribelio.WinForms

Namespace Security
Public Class FormSetupAppLogin

    Private Sub FormSetupAppLogin_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' Login Enable
        Dim IsEnabled As Boolean = CBool(DortaTra.Database.Properties.PropertyManager.Get("login_enable", True))
        radLoginEnable.Checked = IsEnabled
        radLoginDisable.Checked = Not IsEnabled
        ' Calling the handler directly makes the dependent controls match the loaded value even if
        ' setting Checked raised no CheckedChanged because the state was already the same.
        radLoginEnable_CheckedChanged(Me, EventArgs.Empty)

        ' Login On Startup
        Dim LoginOnStartup As Boolean = CBool(DortaTra.Database.Properties.PropertyManager.Get("login_on_startup", False))
        chkLoginOnStartup.Checked = LoginOnStartup

        ' Simple Logins
        Dim SimpleLogins As Boolean = CBool(DortaTra.Database.Properties.PropertyManager.Get("login_enter_name", False))
        ' The check box is the inverse of login_enter_name: a stored True shows unchecked. This
        ' inversion must stay in step with the save code in btnOK_Click.
        chkSimpleLogins.Checked = Not SimpleLogins

        ' Authentication
        Dim Authenticate As Boolean = CBool(DortaTra.Database.Properties.PropertyManager.Get("login_authenticate", False))
        chkAuthenticate.Checked = Authenticate

        ' Min Password Length
        Dim MinPasswordLength As Integer = DortaTra.Database.Properties.PropertyManager.Get("login_minimum_password_length", 6)
        ' Maximum and Minimum are set before Value because NumericUpDown throws
        ' ArgumentOutOfRangeException for a value outside its range. A stored length outside 6 to
        ' 32, such as 4, still throws here.
        nudMinPasswordLength.Maximum = 32
        nudMinPasswordLength.Minimum = 6
        nudMinPasswordLength.Value = MinPasswordLength
    End Sub

    Private Sub radLoginEnable_CheckedChanged(sender As Object, e As EventArgs) Handles radLoginEnable.CheckedChanged
        Dim IsEnableChecked As Boolean = radLoginEnable.Checked
        ' Each option below only matters when login is enabled, so all of them are greyed out
        ' together when login is disabled.
        chkLoginOnStartup.Enabled = IsEnableChecked
        lblLoginOnStartupInfo.Enabled = IsEnableChecked
        lblLoginOnStartupRecommendation.Enabled = IsEnableChecked
        chkSimpleLogins.Enabled = IsEnableChecked
        lblSimpleLoginsInfo.Enabled = IsEnableChecked
        lblSimpleLoginsInfoUnchecked.Enabled = IsEnableChecked
        chkAuthenticate.Enabled = IsEnableChecked
        lblAuthenticateInfo.Enabled = IsEnableChecked
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click

        ' The result stays None until the end, so failed authentication keeps the dialog open
        ' with nothing saved.
        Me.DialogResult = DialogResult.None

        ' check current authentication
        Dim Verified As Boolean = SecurityWindowServices.AuthenticateCurrentUser()
        If Not Verified Then Exit Sub

        Dim Message As String
        Dim NewValue As Boolean
        Dim NewIntValue As Integer

        ' Set login_enable
        NewValue = CBool(radLoginEnable.Checked)
        ' Each setting is compared with a fresh read from the store, using the same default as
        ' Load, so an unchanged setting gets no write and no log entry.
        If NewValue <> CBool(DortaTra.Database.Properties.PropertyManager.Get("login_enable", True)) Then
            DortaTra.Database.Properties.PropertyManager.Set("login_enable", NewValue)
            Message = DortaTra.Core.Strings.LogLoginEnableModified
            ' The log argument is 1 when login was enabled and -1 when it was disabled.
            Message = String.Format(Message, Eval.IIf(NewValue, 1, -1))
            DortaTra.Database.Database.LogServices.Write(Logging.LogEntryType.Modify, Message, False)
        End If

        ' Set login_on_startup
        NewValue = CBool(chkLoginOnStartup.Checked)
        If NewValue <> CBool(DortaTra.Database.Properties.PropertyManager.Get("login_on_startup", False)) Then
            DortaTra.Database.Properties.PropertyManager.Set("login_on_startup", NewValue)
            Message = DortaTra.Core.Strings.LogLoginOnStartupModified
            Message = String.Format(Message, Eval.IIf(NewValue, 1, -1))
            DortaTra.Database.Database.LogServices.Write(Logging.LogEntryType.Modify, Message, False)
        End If

        ' Set simple login
        NewValue = CBool(Not chkSimpleLogins.Checked)
        If NewValue <> DortaTra.Database.Properties.PropertyManager.Get("login_enter_name", False) Then
            DortaTra.Database.Properties.PropertyManager.Set("login_enter_name", NewValue)
            Message = DortaTra.Core.Strings.LogLoginSimpleEnableModified
            ' Not NewValue is used so that 1 means simple logins were turned on, which means
            ' login_enter_name was saved as False.
            Message = String.Format(Message, Eval.IIf(Not NewValue, 1, -1))
            DortaTra.Database.Database.LogServices.Write(Logging.LogEntryType.Modify, Message, False)
        End If

        ' Set authenticate
        NewValue = CBool(chkAuthenticate.Checked)
        If NewValue <> DortaTra.Database.Properties.PropertyManager.Get("login_authenticate", False) Then
            DortaTra.Database.Properties.PropertyManager.Set("login_authenticate", NewValue)
            Message = DortaTra.Core.Strings.LogLoginAuthenticateEnableModified
            Message = String.Format(Message, Eval.IIf(NewValue, 1, -1))
            DortaTra.Database.Database.LogServices.Write(Logging.LogEntryType.Modify, Message, False)
        End If

        ' Set min password length
        NewIntValue = CInt(nudMinPasswordLength.Value)
        If NewIntValue <> DortaTra.Database.Properties.PropertyManager.Get("login_minimum_password_length", 6) Then
            DortaTra.Database.Properties.PropertyManager.Set("login_minimum_password_length", NewIntValue)
            Message = DortaTra.Core.Strings.LogLoginMinPasswordLengthChanged
            Message = String.Format(Message, NewIntValue)
            DortaTra.Database.Database.LogServices.Write(Logging.LogEntryType.Modify, Message, False)
        End If

        ' OK is set only after every save and log step, so the dialog closes only when the whole
        ' save path has completed.
        Me.DialogResult = DialogResult.OK

    End Sub

End Class
End Namespace
