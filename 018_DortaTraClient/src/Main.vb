Imports DortaTra.Core
Imports DortaTra.Database
Imports DortaTra.Database.Alarming
Imports DortaTra.Database.Database
Imports DortaTra.Database.DataSets
Imports DortaTra.Database.Instrumentation.Devices
Imports DortaTra.Database.Licensing
Imports DortaTra.Database.Locations
Imports DortaTra.Database.Statuses
Imports DortaTra.WebServer

Imports System.Threading
Imports DortaTra.Database.Properties
Imports DortaTra.Client.Security

Public Class Main
  <STAThread>
  Public Shared Sub Main(ByVal CmdArgs() As String)
    ' init
    Dim enmFrmState As FormWindowState = FormWindowState.Normal
    Dim fIsFullScreen As Boolean = False
    Dim sDBPath As String = String.Empty

    ' catch unhandled exceptions on the UI thread
    ' add the event handler for handling UI thread exceptions to the event
    ' force Application.ThreadException to use our exception handler
    AddHandler Application.ThreadException, AddressOf Application_ThreadException

    ' if the application is in debug, we don't want the event to fire if the 
    ' application is started with debugging enabled (default in Visual Studio)
    ' - the event would be useless in this case, as the debugger catches the
    ' exception before the event can fire
    Application.SetUnhandledExceptionMode(UnhandledExceptionMode.CatchException)

    ' handle unhandled exceptions on all other threads
    AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf CurrentDomain_UnhandledException

    Application.EnableVisualStyles()
    ' Must also run before the first window; the splash and wizard forms are created later.
    Application.SetCompatibleTextRenderingDefault(False)

    ' init my resources
    Telerik.Windows.Controls.LocalizationManager.Manager = New Telerik.Windows.Controls.LocalizationManager() With {
      .ResourceManager = My.Resources.GridViewResources.ResourceManager
    }

    ' check for another instance of application
    If Not ValidateSingleAppInstance() Then
      ' A second instance stops here before arguments are read, so even "/?" only brings the
      ' running instance forward.
      Return
    End If

    Dim strArg As String

    ' initialize toolstrip renderer
    If Environment.OSVersion.Version.Major >= 6 Then
      ToolStripManager.Renderer = New Bribelio.WinForms.ToolStripAeroBasicRenderer()
    Else
      ToolStripManager.Renderer = New Bribelio.WinForms.ToolStripExpress2006Renderer()
    End If

    For iArg As Integer = 0 To CmdArgs.Length - 1
      strArg = CmdArgs(iArg)

      ' Empty arguments are skipped because Chars(0) below would throw on them.
      If String.IsNullOrEmpty(strArg) Then
        Continue For
      End If

      ' Replace swaps every dash, not only the leading one: "-a-b" becomes "/a/b".
      If strArg.Chars(0).Equals("-"c) Then
        strArg = strArg.Replace("-"c, "/"c)
      End If

      If strArg.Chars(0).Equals("/"c) Then
        ' Switches are compared in lower case, so they are case-insensitive. An unknown switch
        ' shows an error and ends the program before licensing or the database is touched.
        strArg = strArg.ToLower()

        If strArg.Equals("/maximized") OrElse strArg.Equals("/maximize") Then
          enmFrmState = FormWindowState.Maximized
        ElseIf strArg.Equals("/minimized") OrElse strArg.Equals("/minimize") Then
          enmFrmState = FormWindowState.Minimized
        ElseIf strArg.Equals("/fullscreen") Then
          fIsFullScreen = True
        ElseIf strArg.Equals("/bufferdownloadlog") Then
          Global.Instrumentation.RealTimeServices.BufferDownloadLogging = True
        ElseIf strArg.Equals("/checksampletimeinterval") Then
          Global.Instrumentation.RealTimeServices.CheckSampleTimeInterval = True
        ElseIf strArg.Equals("/loghwids") Then
          Global.Instrumentation.RealTimeServices.LogHWIds = True
        ElseIf strArg.Equals("/productionmode") Then
          Global.Instrumentation.RealTimeServices.ProductionMode = True
        ElseIf strArg.Equals("/?") Then
          ' show help
          strArg = Application.ExecutablePath
          WinForms.MessageBox.Show(Strings.DortaTraClientCommandLineHelp, IO.Path.GetFileNameWithoutExtension(strArg), WinForms.MessageBoxType.Information)
          Return
        Else
          ' illegal argument, inform the user
          strArg = String.Format(Strings.ErrorInvalidCommandLineArgument, CmdArgs(iArg))
          WinForms.MessageBox.Show(strArg, WinForms.MessageBoxType.Stop)
          Return
        End If
      ElseIf String.IsNullOrEmpty(sDBPath) Then
        ' The first argument that is not a switch is the database path; later ones are ignored.
        sDBPath = strArg
      End If
    Next

    ' Enable hwID logging based on command line argument /loghwids
    LicenseServices.LogHWIds = Global.Instrumentation.RealTimeServices.LogHWIds
    Dim s As String = LicenseServices.MachineID

    ' initialize configuration and run time license control
    Licensing.LicenseWindowServices.Init()

    ' Startup stops here if the license does not validate, before any database is opened.
    If Not LicenseMonitor.Validate Then
      Return
    End If

    ' no database specified as command line parameter?
    If String.IsNullOrEmpty(sDBPath) Then
      ' try default db path
      sDBPath = IO.Path.Combine(Application.StartupPath, "main.db3")

      ' if no default db file found
      If Not IO.File.Exists(sDBPath) Then
        ' check for legacy mdb filename
        sDBPath = IO.Path.Combine(Application.StartupPath, "main.mdb")

        ' if no default db file found - run setup wizard
        If Not IO.File.Exists(sDBPath) Then
          ' With no database beside the executable, the setup wizard runs as its own message
          ' loop before the main form. Any result other than OK ends startup.
          Dim frmSetupWizard As New FormSetupSystemWizard
          Application.Run(frmSetupWizard)
          If frmSetupWizard.DialogResult <> DialogResult.OK Then
            Return
          End If

          ' The DB wizard page in the setup launches the FormDatabaseMigration.
          ' If the database is saved before the dialog closes then we won't need 
          ' the following dialog to do the same thing again.
          sDBPath = frmSetupWizard.DatabasePath
          ' Case-sensitive substring test. An .mdb path is migrated, and startup then continues
          ' with main.db3 in the startup folder whatever the migration dialog returned.
          If sDBPath.Contains("main.mdb") Then
            Using frmDBMigration = New FormDatabaseMigration(sDBPath, False)
            frmDBMigration.ShowDialog()
            End Using
            sDBPath = IO.Path.Combine(Application.StartupPath, "main.db3")
          End If
        Else
          ' A legacy main.mdb beside the executable is migrated the same way.
          Using frmDBMigration = New FormDatabaseMigration(sDBPath, False)
          frmDBMigration.ShowDialog()
          End Using
          sDBPath = IO.Path.Combine(Application.StartupPath, "main.db3")
        End If
      End If
    End If

    ' enable diagnostics
    Logging.DiagnosticServices.Enabled = True

    ' create splash form
    SplashScreenController.Form = New FormSplash()
    SplashScreenController.TopMost = False
    SplashScreenController.Show()

    ' initialize database window services
    Database.DatabaseWindowServices.Initialize()

    ' open databases
    If DatabaseServices.OpenMain(sDBPath) = False Then
      Return
    End If

    ' init non-window database services
    MultitaskingController.Init()
    PropertyManager.Init() ' init the property manager before anyone else trys to use it
    UserServices.Init()
    Security.SecurityWindowServices.AutoLogout.Reset()
    InstrumentServices.Init()
    LocationServices.Init()
    DataSetServices.Init()
    DataSetListServices.Init()
    StatusServices.Init()
    AlarmServices.Init()

    ' initialize other window services
    Alarming.AlarmWindowServices.Init()

    ' init any datasource objects in design that need runtime initialization
    Bribelio.DortaTra.Service.Graphs.GraphServices.Init()
    Bribelio.DortaTra.Service.DataTables.DataTableServices.Init()
    Bribelio.DortaTra.Service.ParticleStandards.StdReportServices.Init()
    Bribelio.DortaTra.Service.Maps.MapServices.Init()

    ' write product version info to log
    LogServices.Write(Logging.NonUserNames.System, Logging.LogEntryType.Startup, String.Format(Strings.EventLogSWVersion, AppInfo.VerString(True)), False)

    ' check for database repair and compact
    If DatabaseServices.DB.Main.DidLastQueryFail Then
      ' DidLastQueryFail reflects only the most recent query, here one run by the Init calls
      ' above.
      Dim fCompactFailed As Boolean = False

      ' ask if they want to try and compact and repair
      If WinForms.MessageBox.Show(Strings.ErrorDatabaseAskToCompactAndRepair, WinForms.MessageBoxType.YesNo) <> DialogResult.No Then
        If DatabaseServices.Compact(DatabaseServices.DB.Main,
                                    DatabaseServices.DB.Main.PathFileName) = False Then
          fCompactFailed = True
        End If
      Else
        ' Declining the compact is treated as fatal: a message naming the database file is shown
        ' and the application exits.
        strArg = String.Format(Strings.ErrorDatabaseNotHaveWritePermissions,
                                DatabaseServices.DB.Main.PathFileName)
        WinForms.MessageBox.Show(strArg, WinForms.MessageBoxType.Error)
        fCompactFailed = True
      End If

      ' exit system if the compact failed
      If fCompactFailed Then
        ExitApp()
        Return
      End If
    End If

    ' if the security feature is disabled, set to god user
    If Not Login() Then
      ExitApp()
      Return
    End If

    ' start and initialize user interface
    Application.DoEvents()

    ' open forms last used state
    If enmFrmState = FormWindowState.Normal AndAlso fIsFullScreen = False Then
      ' The stored startup state is used only when no window switch was given; command-line
      ' switches always win.
      strArg = PropertyManager.Get("window_startup_state", WindowState.Normal.ToInvariantString)

      If strArg.Equals(WindowState.Minimized.ToInvariantString) Then
        enmFrmState = FormWindowState.Minimized
      ElseIf strArg.Equals(WindowState.Maximized.ToInvariantString) Then
        enmFrmState = FormWindowState.Maximized
      ElseIf strArg.Equals(WindowState.FullScreen.ToInvariantString) Then
        fIsFullScreen = True
      End If
    End If

    ' the automatic logout follows the main form, so it must exist before it
    Security.SecurityWindowServices.AutoLogout.Reset()

    ' create form
    AppInfo.MainForm = New FormMain

    ' start internet listener
    DortaTraWebServer.Init(AppInfo.MainForm)

    ' resume previous session
    If fIsFullScreen = True Then
      ' Full screen takes precedence over any window state.
      CType(AppInfo.MainForm, FormMain).FullScreen = True
    ElseIf enmFrmState <> FormWindowState.Normal Then
      AppInfo.MainForm.WindowState = enmFrmState
    End If

    ' run the main form
    Application.Run(AppInfo.MainForm)

    ' stop web server
    DortaTraWebServer.StopServer()

    ' release form
    AppInfo.MainForm = Nothing

    ' woohooo!
    ExitApp()
  End Sub

  ' returns false if login failed and system should exit
  Private Shared Function Login() As Boolean
    ' init
    If PropertyManager.Get("login_enable", True) Then
      ' if the security feature is enabled, check if we should display login
      If PropertyManager.Get("login_on_startup", False) Then
        ' show login window
        Using loginForm As New FormLogin()
          If Not loginForm.ShowDialog() = DialogResult.OK Then
            Return False
          End If
        End Using
      Else
        ' With login enabled but not shown at startup, the application runs with no current
        ' user.
        UserServices.CurrentUser = Nothing
      End If
    Else
      ' if login is disabled, automatic authentication
      UserServices.CurrentUserID = UserServices.GodUserID
      LogServices.Write(Logging.LogEntryType.Startup, String.Empty, False)
    End If

    Return True
  End Function

  Private Shared Function ValidateSingleAppInstance() As Boolean
    ' nop

    ' Get this process.
    Dim currentProcess = Process.GetCurrentProcess()

    ' Check for other processes with the same name
    Dim instances() = Process.GetProcessesByName(currentProcess.ProcessName)
    ' Under Mono other instances are named after the runtime and hold this executable as a module.
    If Type.GetType("Mono.Runtime") IsNot Nothing Then instances = instances.Concat(Process.GetProcessesByName("mono-sgen").Where(Function(p) IsThisExecutable(p, currentProcess))).ToArray()
    ' An upper bound of 0 or less means at most one process has this name, which is this one.
    ' Processes whose name contains "vshost" always pass.
    If currentProcess.ProcessName.Contains("vshost") OrElse instances.GetUpperBound(0) <= 0 Then
      Return True
    End If

    For Each p As Process In instances
      ' A process that exits or denies access during the loop throws. The exception is swallowed
      ' and the next process is tried.
      Try
        ' Ignore the current process
        If p.Id = currentProcess.Id Then
          Continue For
        End If

        ' Get process handle
        Dim hWnd As IntPtr = p.MainWindowHandle
        ' A process with no main window yet is skipped. If no other instance has one, the error
        ' box below is shown instead.
        If hWnd = IntPtr.Zero Then
          Continue For
        End If

        ' Make sure the window is not minimized
        Bribelio.Win32.NativeMethods.SetForegroundWindow(hWnd)

        ' hWnd is set to intPtr.Zero if it fails so we need to  
        ' check and present this window again if necessary
        If Bribelio.Win32.NativeMethods.IsIconic(hWnd) Then
          ' 1 is SW_SHOWNORMAL, which restores a minimized window.
          Bribelio.Win32.NativeMethods.ShowWindow(hWnd, 1)
        End If

        ' Return false because the app is already running
        Return False
      Catch ex As Exception
        ' ignore exception for processing current process
      End Try
    Next

    ' Error text
    WinForms.MessageBox.Show(String.Format(Strings.MessageAppAlreadyRunning, Application.ProductName), WinForms.MessageBoxType.Error)

    Return False
  End Function

  ''' <summary>
  ''' Writes the exit log entry, stops the web server, then closes the database. Application.Exit
  ''' only ends message loops, so callers still Return after calling this.
  ''' </summary>
  Private Shared Sub ExitApp()
    ' nop

    ' write shutdown to log
    LogServices.Write(Logging.NonUserNames.System, Logging.LogEntryType.Shutdown, String.Empty, False)

    ' shutdown web interface
    DortaTraWebServer.StopServer()

    ' close databases and exit
    DatabaseServices.CloseMain()
    Application.Exit()
  End Sub

  Private Shared Sub Application_ThreadException(ByVal sender As Object, ByVal e As ThreadExceptionEventArgs)
    ' Add app specific code to process the exception before we exit.
    ' For example:  Get the current user’s input, save it to a file so the user won’t lose work.

    ' Write to log
    Logging.DiagnosticServices.Log(e.Exception)

    ' If you want, show the user a dialog box that indicates it must shutdown.  Or, don’t
    ' show anything and silently shutdown.  Some applications may want to look at the exception 
    ' message to decide whether or not to shutdown the app.

    ' Show unhandled exception and quit
    Dim result As String = e.Exception.GetType.FullName
    ' The message is appended only when non-empty, so the dialog always shows at least the
    ' exception type name.
    If e.Exception.Message.Length > 0 Then result = result & System.Environment.NewLine & e.Exception.Message

    ' A failing dialog must not prevent the shutdown that follows.
    Try
      ' Show error dialog
      WinForms.MessageBox.Show(result, WinForms.MessageBoxType.Exception)
    Catch
    End Try

    ' Set shutdown return code
    Environment.ExitCode = 1

    ' shutdown application
    Application.Exit()
  End Sub


  'NOTE: This exception cannot be kept from terminating the application - it can only 
  ' log the event.
  Private Shared Sub CurrentDomain_UnhandledException(ByVal sender As Object, ByVal e As UnhandledExceptionEventArgs)
    ' log the exception
    Logging.DiagnosticServices.Log(CType(e.ExceptionObject, Exception))

    ' exit program
    Application.Exit()
  End Sub

  ' A process that ended or can't be read is not another instance.
  Private Shared Function IsThisExecutable(ByVal p As Process, ByVal currentProcess As Process) As Boolean
    Try
      Return p.Id <> currentProcess.Id AndAlso p.Modules.Cast(Of ProcessModule).Any(Function(m) m.FileName = GetType(Main).Assembly.Location)
    Catch ex As Exception
      Return False
    End Try
  End Function

End Class
