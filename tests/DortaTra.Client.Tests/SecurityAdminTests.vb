Imports System.IO
Imports System.Reflection
Imports DortaTra.Client
Imports DortaTra.Client.Database
Imports DortaTra.Client.EventLog
Imports DortaTra.Client.Security
Imports DortaTra.Database.Database
Imports DortaTra.Database.Properties

''' <summary>
''' Login, automatic logout, the login and maintenance policy dialogs, the event log view and data
''' deletion, on a new database with the built-in administrator (no password) logged in.
''' </summary>
Public Class SecurityAdminTests
    Implements IClassFixture(Of NewDatabase)

    ''' <summary>
    ''' xUnit builds one NewDatabase for the whole class but a new instance of this class for each
    ''' test. This line therefore makes the built-in administrator current again before every test
    ''' on the shared database.
    ''' </summary>
    Public Sub New(db As NewDatabase)
        UserServices.CurrentUserID = UserServices.GodUserID
    End Sub

    ''' <summary>Runs act on each shown form of the type named, once per showing, until the returned remover is called.</summary>
    Private Shared Function OnShown(typeName As String, act As Action(Of Form)) As Action
        ' Each form that has been acted on is kept in done. HashSet.Add returns False for a form
        ' already seen, which short-circuits the call to act, so a dialog that stays up across
        ' many idle events is driven only once per showing.
        Dim done As New HashSet(Of Form)
        Dim h As EventHandler = Sub(s, e)
                                    ' ToList snapshots the open forms first, because act may open
                                    ' or close forms (message boxes, nested dialogs) while
                                    ' Application.OpenForms is being walked.
                                    For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                        If f.Visible AndAlso f.GetType().Name = typeName AndAlso done.Add(f) Then act(f)
                                    Next
                                End Sub
        ' Application.Idle is raised by the message loop of a modal ShowDialog as well. The
        ' handler can therefore reach a dialog once it is visible, while the caller is still
        ' blocked in ShowDialog.
        AddHandler Application.Idle, h
        ' Callers run the remover in Finally, so a failed assertion does not leave the handler
        ' acting on forms shown by later tests; every form it touched is disposed here.
        Return Sub()
                   RemoveHandler Application.Idle, h
                   ' Disposed here: a form left to the finalizer is laid out off the UI thread, where Mono's GDI+ fails.
                   For Each f As Form In done
                       f.Dispose()
                   Next
               End Sub
    End Function

    Private Shared Function AllControls(c As Control) As IEnumerable(Of Control)
        ' Yields each child before the child's own descendants, depth first, giving the whole
        ' control tree under c but not c itself.
        Return c.Controls.Cast(Of Control)().SelectMany(Function(x) {x}.Concat(AllControls(x)))
    End Function

    ''' <summary>Answers every message box with the result given, keeping their titles.</summary>
    Private Shared Function Answer(result As DialogResult, texts As List(Of String)) As Action
        ' Setting DialogResult on a modal form ends its ShowDialog, so each box closes with result
        ' at the next idle event. The titles collected in texts let the tests count how many boxes
        ' appeared.
        Return OnShown("MessageBoxForm", Sub(f)
                                             texts.Add(f.Text)
                                             f.DialogResult = result
                                         End Sub)
    End Function

    ''' <summary>Counts the stored event log entries of a type, or with a message when one is given.</summary>
    Private Shared Function LogCount(iType As Logging.LogEntryType, Optional sMessage As String = Nothing) As Integer
        Dim n As Integer = 0
        ' Every row of event_log is read and filtered here: the type must match, and the message
        ' must also match unless sMessage is Nothing.
        Using r As IDataReader = DatabaseServices.DB.Main.SqlSelect("SELECT type, message FROM event_log")
            While r.Read()
                If r.GetInt32(0) = CInt(iType) AndAlso (sMessage Is Nothing OrElse r.GetString(1) = sMessage) Then n += 1
            End While
        End Using
        Return n
    End Function

    <Fact>
    Public Sub LoginRejectsWrongPasswordAndDisabledUserAndForcesThePasswordChange()
        ' The password is stored in the form EncryptPassword gives, the same form the stored
        ' password is compared against after the change below.
        Dim cfg As New Global.Security.ConfigUser With {.NameLogin = "operator", .NameFull = "Operator", .Description = " ",
            .Authority = Global.Security.UserAuthorities.User, .Enabled = True, .PasswordEnabled = True,
            .PasswordLogin = UserServices.EncryptPassword("first01"), .PasswordModifyDate = Date.Now, .EmailAddress = " ", .PhoneNumber = " "}
        ' The add must report True before any dialog is shown, so a failed add stops the test
        ' here.
        Assert.True(UserServices.Items.Add(cfg))
        PropertyManager.Set("login_enter_name", True)
        Dim texts As New List(Of String)
        ' Every message box from now until unanswer runs in Finally is closed with OK, and its
        ' title is recorded in texts.
        Dim unanswer = Answer(DialogResult.OK, texts)
        ' The handler reads password each time a login form shows, so changing this variable
        ' between rounds changes what is typed.
        Dim password As String = "wrong"
        ' shown ends up holding the last FormLogin handled, which is the one the start-up login
        ' creates at the end.
        Dim shown As Form = Nothing
        Dim unlogin = OnShown("FormLogin", Sub(f)
                                               shown = f
                                               Ctl(Of TextBox)(f, "txtUser").Text = "operator"
                                               Ctl(Of TextBox)(f, "txtPassword").Text = password
                                               ' Three wrong passwords: the dialog stays up twice, then aborts.
                                               For i As Integer = 1 To 3
                                                   ' The guard stops clicking once a click has closed
                                                   ' the form by setting its DialogResult.
                                                   If f.DialogResult = DialogResult.None Then Ctl(Of Button)(f, "btnOK").PerformClick()
                                               Next
                                           End Sub)
        Try
            Using frm As New FormLogin
                Assert.Equal(DialogResult.Abort, frm.ShowDialog())
            End Using
            ' One message box per wrong password, counting the one on the third try that ends in
            ' Abort.
            Assert.Equal(3, texts.Count)
            Assert.Equal(1, LogCount(Logging.LogEntryType.Alert, DortaTra.Core.Strings.LogLoginMaxRetriesExceeded))

            ' The right password of a disabled user is refused as well.
            cfg.Enabled = False
            ' cfg is the same object held in Items (CurrentUser is checked below to be this
            ' instance), so the change is made on it and only its ID is passed to Update.
            UserServices.Update(cfg.UserID)
            password = "first01"
            texts.Clear()
            Using frm As New FormLogin
                Assert.Equal(DialogResult.Abort, frm.ShowDialog())
            End Using
            Assert.Equal(3, texts.Count)
            ' A refused login leaves the administrator set in the constructor as current user.
            Assert.Equal(UserServices.GodUserID, UserServices.CurrentUserID)

            ' Enabled and flagged: the change dialog must take a new password before the login counts.
            cfg.Enabled = True
            cfg.PasswordChangeOnLogin = True
            UserServices.Update(cfg.UserID)
            texts.Clear()
            ' This handler drives the password dialog that the login form opens for a user flagged
            ' to change the password. The login handler meanwhile still types "first01".
            Dim unchange = OnShown("FormSetupPassword", Sub(f)
                                                            ' The old password is refused first, then a new one is taken.
                                                            For Each pw As String In {"first01", "second02"}
                                                                Ctl(Of TextBox)(f, "txtPassword").Text = pw
                                                                Ctl(Of TextBox)(f, "txtConfirm").Text = pw
                                                                If f.DialogResult = DialogResult.None Then Ctl(Of Button)(f, "btnOK").PerformClick()
                                                            Next
                                                        End Sub)
            Try
                Using frm As New FormLogin
                    Assert.Equal(DialogResult.OK, frm.ShowDialog())
                End Using
            Finally
                ' Removed in its own Finally, so no password-change handler is left for the
                ' start-up login below.
                unchange()
            End Try
            ' One refusal: the new password may not be the old one.
            Assert.Single(texts)
            ' Same instance: the login makes the object from Items current rather than a copy.
            Assert.Same(cfg, UserServices.CurrentUser)
            ' Users are reloaded from the database, so this checks the stored password and not
            ' just the field on cfg.
            Assert.Equal(UserServices.EncryptPassword("second02"), UserServices.LoadUsers(DatabaseServices.DB.Main).Item(cfg.UserID).PasswordLogin)
            Assert.False(cfg.PasswordChangeOnLogin)
            Assert.Equal(1, LogCount(Logging.LogEntryType.Modify, DortaTra.Core.Strings.LogLoginPasswordChangedOnLogin))

            ' The start-up login disposes its dialog, here after three wrong (old) passwords.
            PropertyManager.Set("login_enable", True)
            PropertyManager.Set("login_on_startup", True)
            ' Login is private and shared, so it is invoked by reflection. The login handler is
            ' still attached and still types "first01", which is now the old password. The result
            ' is three refusals and False.
            Assert.False(CBool(GetType(Main).GetMethod("Login", BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, Nothing)))
            Assert.True(shown.IsDisposed)
        Finally
            ' Properties, handlers and the current user are restored and the added user removed,
            ' leaving the shared database as the constructor leaves it.
            PropertyManager.Set("login_enable", False)
            PropertyManager.Set("login_on_startup", False)
            unlogin()
            unanswer()
            PropertyManager.Set("login_enter_name", False)
            UserServices.CurrentUserID = UserServices.GodUserID
            UserServices.Items.Remove(cfg.UserID)
        End Try
    End Sub

    <Fact>
    Public Sub AutoLogoutFollowsTheUserTimeAndLoginSwitchAndItsWarningCountsDown()
        ' The same controller is read after each change below to see how it reacts to the login
        ' switch, the user's time and the current user.
        Dim alc As AutoLogoutController = SecurityWindowServices.AutoLogout
        Dim main As New Form
        ' Reading Handle creates the window of a form that is never shown, before it is set as
        ' AppInfo.MainForm.
        Dim h As IntPtr = main.Handle
        AppInfo.MainForm = main
        Dim god As Global.Security.ConfigUser = UserServices.CurrentUser
        ' First throws unless the new database holds a user with login name "user"; the test
        ' depends on one.
        Dim cfg As Global.Security.ConfigUser = UserServices.Items.Cast(Of Global.Security.ConfigUser)().First(Function(u) u.NameLogin = "user")
        Try
            PropertyManager.Set("login_enable", True)
            ' The time is set before the user becomes current, so IntervalInMinutes is 3 as soon
            ' as the login happens.
            cfg.AutoLogoutTime = 3
            UserServices.CurrentUser = cfg
            Assert.True(alc.Enabled)
            Assert.Equal(3, alc.IntervalInMinutes)
            ' Logins switched off stop the countdown; switched on again restart it.
            PropertyManager.Set("login_enable", False)
            Assert.False(alc.Enabled)
            PropertyManager.Set("login_enable", True)
            Assert.True(alc.Enabled)
            ' A user without a time has none.
            cfg.AutoLogoutTime = 0
            ' The user is already current at this point, so the new time of 0 takes effect through
            ' Update and the controller turns off.
            UserServices.Update(cfg.UserID)
            Assert.False(alc.Enabled)
            UserServices.CurrentUser = Nothing
            Assert.False(alc.Enabled)
        Finally
            PropertyManager.Set("login_enable", False)
            UserServices.CurrentUser = god
            AppInfo.MainForm = Nothing
            main.Dispose()
        End Try

        ' The warning closes itself with Abort when its countdown runs out (started near the end here).
        Using frm As New FormAutoLogout
            ' m_iCountDown is private. Starting it at 2 lets the form run only its last steps
            ' instead of a full countdown.
            GetType(FormAutoLogout).GetField("m_iCountDown", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(frm, 2)
            Dim sLast As String = Nothing
            ' Records each new label text; after the dialog closes, sLast holds the final text
            ' shown.
            AddHandler Ctl(Of Label)(frm, "lblCountDown").TextChanged, Sub(s, e) sLast = DirectCast(s, Label).Text
            Assert.Equal(DialogResult.Abort, frm.ShowDialog())
            ' Starting from 2, the last text shown carries 1 before the form aborts.
            Assert.Equal(String.Format(DortaTra.Core.Strings.AutoLogoutCountdown, 1), sLast)
        End Using
    End Sub

    <Fact>
    Public Sub LoginPolicyAndAutoMaintenanceDialogsSaveTheirProperties()
        ' The database is shared with other tests, so only the growth in Modify entries from this
        ' point is checked.
        Dim before As Integer = LogCount(Logging.LogEntryType.Modify)
        Dim unpolicy = OnShown("FormSetupAppLogin", Sub(f)
                                                        Ctl(Of RadioButton)(f, "radLoginEnable").Checked = True
                                                        Ctl(Of CheckBox)(f, "chkLoginOnStartup").Checked = True
                                                        Ctl(Of CheckBox)(f, "chkSimpleLogins").Checked = False
                                                        ' 8 differs from the default of 6 read below and
                                                        ' restored in Finally, so it counts as a changed
                                                        ' property.
                                                        Ctl(Of NumericUpDown)(f, "nudMinPasswordLength").Value = 8
                                                        Ctl(Of Button)(f, "btnOK").PerformClick()
                                                    End Sub)
        Dim texts As New List(Of String)
        ' Every box is answered Yes; the maintenance dialog is expected to show exactly one.
        Dim unanswer = Answer(DialogResult.Yes, texts)
        Dim unmaint = OnShown("FormSetupAutoMaintenance", Sub(f)
                                                              Ctl(Of RadioButton)(f, "radExpireEnable").Checked = True
                                                              Dim cmb = Ctl(Of ComboBox)(f, "cmbExpireTime")
                                                              ' The item whose Data is 31 is chosen, which differs
                                                              ' from the default 62 read below.
                                                              cmb.SelectedItem = cmb.Items.Cast(Of DortaTra.WinForms.ComboBoxItem)().First(Function(i) CInt(i.Data) = 31)
                                                              Ctl(Of Button)(f, "btnOK").PerformClick()
                                                          End Sub)
        Try
            Using frm As New FormSetupAppLogin
                Assert.Equal(DialogResult.OK, frm.ShowDialog())
            End Using
            Assert.True(PropertyManager.Get("login_enable", False))
            Assert.True(PropertyManager.Get("login_on_startup", False))
            ' The handler set no control of this name, yet this is expected True after
            ' chkSimpleLogins was unchecked.
            Assert.True(PropertyManager.Get("login_enter_name", False))
            Assert.Equal(8, PropertyManager.Get("login_minimum_password_length", 6))
            ' login_enable, login_on_startup, login_enter_name and the length changed; authenticate did not.
            Assert.Equal(before + 4, LogCount(Logging.LogEntryType.Modify))

            Using frm As New FormSetupAutoMaintenance
                Assert.Equal(DialogResult.OK, frm.ShowDialog())
            End Using
            Assert.Single(texts)
            Assert.True(PropertyManager.Get("db_auto_expire_enable", False))
            Assert.Equal(31, PropertyManager.Get("db_auto_expire_older_than", 62))
            ' Two more Modify entries, one each for the expire switch and the age: 4 + 2 = 6.
            Assert.Equal(before + 6, LogCount(Logging.LogEntryType.Modify))
        Finally
            unpolicy()
            unmaint()
            unanswer()
            For Each k As String In {"login_enable", "login_on_startup", "login_enter_name", "db_auto_expire_enable"}
                PropertyManager.Set(k, False)
            Next
            PropertyManager.Set("login_minimum_password_length", 6)
        End Try
    End Sub

    <Fact>
    Public Sub EventLogShowsItsTimeWindowsAndExportsThem()
        ' A single reference time, so the inserted ages and the window bounds below are computed
        ' from the same instant.
        Dim now As Date = Date.Now
        ' Post entries at 10 days, 2 days and 1 hour ago. The rolling and static windows below
        ' each select a different subset of them.
        For Each p In {Tuple.Create(now.AddDays(-10), "ten days"), Tuple.Create(now.AddDays(-2), "two days"), Tuple.Create(now.AddHours(-1), "one hour")}
            DatabaseServices.DB.Main.SqlExecute("INSERT INTO event_log (date_time, type, user_name, message) VALUES (" &
                DatabaseServices.DB.Main.Convert.DateTimeToSql(p.Item1) & ", " & CInt(Logging.LogEntryType.Post) & ", 'Administrator', '" & p.Item2 & "')")
        Next
        Using view As New FormViewEventLog
            ' The view is shown modeless, so its grid can be read right after each command.
            view.Show()
            Dim sheet = Ctl(Of FarPoint.Win.Spread.FpSpread)(view, "sprLog").ActiveSheet
            ' Column 4 of every row is read again on each call, so the result reflects the grid
            ' after each command or new entry.
            Dim messages = Function() Enumerable.Range(0, sheet.RowCount).Select(Function(r) sheet.Cells(r, 4).Text).ToList()
            ' Attaches a handler that applies act and clicks OK, sends Setup so the view opens its
            ' setup dialog, and then removes the handler.
            Dim setup = Sub(act As Action(Of Form))
                            Dim un = OnShown("FormSetupEventLog", Sub(f)
                                                                      act(f)
                                                                      Ctl(Of Button)(f, "btnOK").PerformClick()
                                                                  End Sub)
                            view.Controller.SendCommand(Viewing.ViewCommandType.Setup)
                            un()
                        End Sub
            ' Rolling three days.
            setup(Sub(f)
                      Ctl(Of RadioButton)(f, "radRolling").Checked = True
                      Ctl(Of ComboBox)(f, "cmbRollingDays").SelectedItem = 3
                  End Sub)
            Assert.Contains("two days", messages())
            Assert.Contains("one hour", messages())
            Assert.DoesNotContain("ten days", messages())
            ' The window narrows to a day in place, as time passing does: the next entry drops only what aged out.
            Dim recent = Enumerable.Range(0, sheet.RowCount).Where(Function(r) CDate(sheet.Cells(r, 1).Value) > now.AddHours(-23)).Select(Function(r) sheet.Cells(r, 4).Text).ToList()
            ' The private configuration is changed in place, so no reload happens and only the
            ' next write updates the grid.
            DirectCast(GetType(FormViewEventLog).GetField("m_cfgLog", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(view), Logging.ConfigLog).RollingDuration = TimeSpan.FromDays(1)
            LogServices.Write(Logging.LogEntryType.Post, "rolling entry", False)
            ' The kept rows in their order, with the new entry appended last.
            Assert.Equal(recent.Concat({"rolling entry"}), messages())
            ' Static: from twelve to five days ago.
            setup(Sub(f)
                      Ctl(Of RadioButton)(f, "radStatic").Checked = True
                      Ctl(Of DateTimePicker)(f, "dtpStaticStartDate").Value = now.Date.AddDays(-12)
                      Ctl(Of DateTimePicker)(f, "dtpStaticEndDate").Value = now.Date.AddDays(-5)
                  End Sub)
            ' Only the 10-day entry falls between 12 and 5 days ago.
            Assert.Equal({"ten days"}, messages().ToArray())
            ' A new entry while the window is static stays out; back to rolling, it shows.
            LogServices.Write(Logging.LogEntryType.Post, "live entry", False)
            Assert.DoesNotContain("live entry", messages())

            ' Export as text through the grid, as Save As does: the hidden sort key is left out.
            ' An empty folder, and Save clicked a little after the dialog shows: Mono's dialog lists the folder on a
            ' thread that fails (and ends the process) when the dialog is gone before the listing is.
            Dim sDir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "eventlog-" & Guid.NewGuid().ToString("N"))).FullName
            Dim sFile As String = Path.Combine(sDir, "eventlog.csv")
            Try
                ' dlgSaveAs is a private property. Presetting its FileName and FilterIndex decides
                ' what the dialog returns when Save is clicked.
                Dim dlg As SaveFileDialog = DirectCast(GetType(FormViewEventLog).GetProperty("dlgSaveAs", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(view), SaveFileDialog)
                dlg.FileName = sFile
                ' FilterIndex counts from 1, so 2 selects the dialog's second filter.
                dlg.FilterIndex = 2
                Dim un = OnShown("DialogForm", Sub(f)
                                                   ' The timer runs on the UI thread and waits 500 ms.
                                                   ' It disposes itself on the first tick, so Save is
                                                   ' clicked only once.
                                                   Dim t As New Timer With {.Interval = 500}
                                                   AddHandler t.Tick, Sub()
                                                                          t.Dispose()
                                                                          ' The button is found by its caption with the &
                                                                          ' mnemonic marker removed.
                                                                          AllControls(f).OfType(Of Button)().First(Function(b) b.Text.Replace("&", "") = "Save").PerformClick()
                                                                      End Sub
                                                   t.Start()
                                               End Sub)
                view.Controller.SendCommand(Viewing.ViewCommandType.SaveAs)
                un()
                Dim lines As String() = File.ReadAllLines(sFile)
                ' A single line: the static window still holds only the 10-day entry, with the
                ' live entry left out.
                Assert.Single(lines)
                ' Skip(1) drops the first field; the rest are compared after their surrounding
                ' quotes are trimmed.
                Assert.Equal({"Administrator", "Post", "ten days"}, lines(0).Split(","c).Skip(1).Select(Function(x) x.Trim(""""c)).ToArray())
            Finally
                Directory.Delete(sDir, True)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub DeleteDataRemovesOnlyPointsBeforeTheDate()
        Dim now As Date = Date.Now
        ' Points at 40, 20 and 1 day ago, all on data set 1.
        For Each d As Date In {now.AddDays(-40), now.AddDays(-20), now.AddDays(-1)}
            DatabaseServices.DB.Main.SqlExecute("INSERT INTO data_point (data_set_id, val, date_time, status) VALUES (1, 1.5, " &
                DatabaseServices.DB.Main.Convert.DateTimeToSql(d) & ", 0)")
        Next
        Dim texts As New List(Of String)
        Dim unanswer = Answer(DialogResult.Yes, texts)
        Dim un = OnShown("FormDeleteData", Sub(f)
                                               ' The cut-off is 10 days ago. The 40- and 20-day
                                               ' points lie before it and should go, while the
                                               ' 1-day point stays.
                                               Ctl(Of DateTimePicker)(f, "dtpEndTime").Value = now.AddDays(-10)
                                               Ctl(Of Button)(f, "btnOK").PerformClick()
                                           End Sub)
        Try
            Using frm As New FormDeleteData
                Assert.Equal(DialogResult.OK, frm.ShowDialog())
            End Using
        Finally
            un()
            unanswer()
        End Try
        ' The question, then the done message.
        Assert.Equal(2, texts.Count)
        Using r As IDataReader = DatabaseServices.DB.Main.SqlSelect("SELECT COUNT(*), MIN(date_time) FROM data_point")
            r.Read()
            Assert.Equal(1, r.GetInt32(0))
            ' The earliest row left must be the 1-day point, which is newer than two days ago.
            Assert.True(r.GetDateTime(1) > now.AddDays(-2))
        End Using
        ' A single Delete entry is expected for the whole deletion.
        Assert.Equal(1, LogCount(Logging.LogEntryType.Delete))
    End Sub
End Class
