Option Strict On
Option Explicit On
Option Infer Off

Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Threading
Imports System.Timers

Imports DortaTra.Core
Imports DortaTra.Database
Imports Bribelio.WinForms
Imports Bribelio.Win32
Imports Bribelio.Win32.Constants
Imports DortaTra.Database.Properties
Imports Security

Namespace Security
   ''' ----------------------------------------------------------------------------
   ''' <summary>
   ''' This class implements algorithms for logging out users after X
   ''' minutes of inactivity.
   ''' </summary>
   ''' ----------------------------------------------------------------------------
   Public Class AutoLogoutController

#Region "Win32 Declares"

      Private Declare Function GetAsyncKeyState Lib "user32.dll" (ByVal nVirtKey As Integer) As Short
      Private Declare Function EnumThreadWindows Lib "user32.dll" (ByVal dwThreadId As Integer, ByVal lpfn As EnumForTopFormHandleDelegate, ByRef lParam As Integer) As Integer
      Private Declare Function IsWindowVisible Lib "user32.dll" (ByVal hWnd As Integer) As Integer
      Private Declare Function IsWindowEnabled Lib "user32.dll" (ByVal hWnd As Integer) As Integer

      Private Declare Function SendMessage Lib "USER32" Alias "SendMessageA" _
         (ByVal hWnd As Integer, _
          ByVal wMsg As Integer, _
          ByVal wParam As Integer, _
          ByVal lParam As Integer) _
          As Integer

      Private Declare Auto Function GetClassName Lib "user32" (ByVal hWnd As IntPtr, ByVal lpClassName As StringBuilder, ByVal nMaxCount As Integer) As Integer
      Private Declare Function GetDlgItem Lib "USER32" (ByVal hDlg As Integer, ByVal nIDDlgItem As Integer) As Integer

#End Region

#Region "Private Data Members, Private Constants"

      ' Private constants
      Private Const VK_LBUTTON As Integer = 1
      Private Const VK_RBUTTON As Integer = 2
      Private Const VK_TAB As Integer = 9
      Private Const VK_SPACE As Integer = 32
      Private Const VK_RETURN As Integer = 13
      Private Const VK_ESCAPE As Integer = 27
      Private Const VK_LEFT As Integer = 37
      Private Const VK_RIGHT As Integer = 39
      Private Const VK_UP As Integer = 38
      Private Const VK_DOWN As Integer = 40

      Private Const WM_CLOSE As Integer = 16
      Private Const WM_SYSCOMMAND As Integer = &H112
      Private Const WM_COMMAND As Integer = &H111
      Private Const SC_CLOSE As Integer = &HF060
      Private Const IDNO As Integer = 7

      Private Const ActivityCheckInterval As Integer = 100

      ' Private variables
      Private Shared s_objInstance As AutoLogoutController = New AutoLogoutController()

      Private m_bAutoLogoutEnabled As Boolean = False
      Private m_iAutoLogoutTime As Integer = 1
      Private m_iAutoLogoutState As AutoLogoutState = AutoLogoutState.WarnUser

      Private WithEvents m_timActivityChecker As Timers.Timer
      Private WithEvents m_timAutoLogout As Timers.Timer

#End Region

#Region "Constructor"

      Private Sub New()
         ' Timers are created stopped. The first interval is 1 minute × 60000 = 60000 ms until a
         ' user's own time is loaded. Neither timer runs until a main form supplies the
         ' SynchronizingObject.
         Me.m_timActivityChecker = New Timers.Timer(ActivityCheckInterval)
         Me.m_timAutoLogout = New Timers.Timer(Me.m_iAutoLogoutTime * 60000)

         ' These handlers on shared events keep the singleton reachable for the life of the
         ' process. They are the only way the timers get enabled.
         AddHandler AppInfo.MainFormChanged, AddressOf AppInfo_MainFormChanged
         AddHandler DortaTra.Database.Database.UserServices.ModifiedUser, AddressOf UserServices_ModifiedUser
         AddHandler DortaTra.Database.Database.UserServices.UserLoggedIn, AddressOf UserServices_UserLoggedIn
         AddHandler DortaTra.Database.Database.UserServices.UserLoggedOut, AddressOf UserServices_UserLoggedOut
         AddHandler PropertyManager.ModifiedProperty, AddressOf PropertyMngr_ModifiedProperty
      End Sub

#End Region

#Region "Public Properties"

      ''' ----------------------------------------------------------------------------
      ''' <summary>
      ''' Singleton instance of this class.
      ''' </summary>
      Public Shared ReadOnly Property Instance() As AutoLogoutController
         Get
            Return s_objInstance
         End Get
      End Property


      ''' ----------------------------------------------------------------------------
      ''' <summary>
      ''' Returns [True] if automatically logging user out after a period of 
      ''' inactivity is enabled.
      ''' </summary>
      Public ReadOnly Property Enabled() As Boolean
         Get
            Return Me.m_bAutoLogoutEnabled
         End Get
      End Property

      ''' ----------------------------------------------------------------------------
      ''' <summary>
      ''' Returns the time in minutes before automatically logging the user out,
      ''' assuming the feature is enabled.
      ''' </summary>
      Public ReadOnly Property IntervalInMinutes() As Integer
         Get
            Return Me.m_iAutoLogoutTime
         End Get
      End Property

#End Region

#Region "Public Methods"

      ''' ----------------------------------------------------------------------------
      ''' <summary>
      ''' Resets the activity timer.
      ''' </summary>
      ''' ----------------------------------------------------------------------------
      Public Sub Reset()
         ' Does nothing until a main form has been assigned. Until then Elapsed would fire on a
         ' pool thread rather than the UI thread.
         If Me.m_bAutoLogoutEnabled AndAlso _
            Not Me.m_timAutoLogout Is Nothing AndAlso _
            Not Me.m_timAutoLogout.SynchronizingObject Is Nothing Then

            ' Stop then Start restarts the countdown from the full interval instead of continuing
            ' the current one.
            Me.m_timAutoLogout.Stop()
            Me.m_timAutoLogout.Start()
         End If
      End Sub

#End Region

#Region "Private Methods"

      ''' ----------------------------------------------------------------------------
      ''' <summary>
      ''' Updates the activity timer interval, and reloads or resets timers.
      ''' </summary>
      ''' ----------------------------------------------------------------------------
      Private Sub Update()
         ' Update interval
         Dim szAutoLogoutTime As Integer
         Dim bEnabled As Boolean = False

         ' Auto logout only applies while logins are enabled; if the property is missing, the
         ' default is True.
         If PropertyManager.Get("login_enable", True) Then
            ' Do we have an valid user logged in, and have a defined autologout time?
            Dim user As ConfigUser = DortaTra.Database.Database.UserServices.CurrentUser
            ' UserID -1 means nobody is logged in. An AutoLogoutTime of zero or less turns the
            ' feature off for that user.
            If user IsNot Nothing AndAlso user.UserID <> -1 AndAlso user.AutoLogoutTime > 0 Then
               bEnabled = True
               szAutoLogoutTime = user.AutoLogoutTime
            End If
         End If

         ' Always start and reset the timers, because otherwise you run into a conflict
         ' when switching between users -- the timer can easily shut off again, even if
         ' the next user has Auto Logout enabled.
         If bEnabled Then
            Me.m_iAutoLogoutTime = szAutoLogoutTime
            If Not Me.m_timAutoLogout Is Nothing Then
               ' For example, 15 minutes gives 900000 ms. Values above 35791 minutes overflow
               ' Integer and throw.
               Me.m_timAutoLogout.Interval = Me.m_iAutoLogoutTime * 60000
               Reset()
            End If
         End If

         ' If timers exist, start and stop them as necessary.
         If Not Me.m_timAutoLogout Is Nothing AndAlso Not Me.m_timActivityChecker Is Nothing Then
            ' Then reset the timers if we are enabling them as appropriate.

            If Not Me.m_timAutoLogout.SynchronizingObject Is Nothing Then
               ' Setting Enabled to True starts the timer, and False stops it. Both timers are
               ' only toggled once a main form exists.
               If Me.m_timAutoLogout.Enabled <> bEnabled Then
                  Me.m_timAutoLogout.Enabled = bEnabled
               End If
            End If

            ' Timers have been setup
            If Not Me.m_timActivityChecker.SynchronizingObject Is Nothing Then
               If Me.m_timActivityChecker.Enabled <> bEnabled Then
                  Me.m_timActivityChecker.Enabled = bEnabled
               End If
            End If
            ' Except if what we want differs from the timer state

            Me.m_bAutoLogoutEnabled = (Me.m_timAutoLogout.Enabled And Me.m_timActivityChecker.Enabled)
         Else
            ' Timers are not set -- do not allow
            Me.m_bAutoLogoutEnabled = False
         End If
      End Sub

      ''' ----------------------------------------------------------------------------
      ''' <summary>
      ''' Updates the timers if the user was modified while logged in.
      ''' </summary>
      ''' ----------------------------------------------------------------------------
      Private Sub UserServices_ModifiedUser(ByVal sender As Object, ByVal e As EventArgsUser)
         ' Only changes to the logged-in user can alter the current timeout.
         If Not e Is Nothing AndAlso Not e.User Is Nothing AndAlso _
            e.User.Equals(DortaTra.Database.Database.UserServices.CurrentUser) Then

            Update()
         End If
      End Sub

      Private Sub UserServices_UserLoggedIn(ByVal sender As Object, ByVal e As EventArgsUser)
         Update()
      End Sub

      Private Sub UserServices_UserLoggedOut(ByVal sender As Object, ByVal e As EventArgsUser)
         Update()
      End Sub

      Private Sub PropertyMngr_ModifiedProperty(ByVal sender As Object, ByVal e As EventArgsProperty)
         If Not e Is Nothing AndAlso _
            Not e.Key Is Nothing AndAlso _
            e.Key.Equals("login_enable") Then

            Update()
         End If
      End Sub

      ''' ----------------------------------------------------------------------------
      ''' <summary>
      ''' Sets the synchronizing object for the current app main form.
      ''' </summary>
      ''' ----------------------------------------------------------------------------
      Private Sub AppInfo_MainFormChanged(ByVal sender As Object, ByVal e As EventArgs)
         If Not Me.m_timAutoLogout Is Nothing Then
            ' Stop before switching the sync object so no tick is marshalled to the old form.
            ' Update restarts the timers if still eligible.
            Me.m_timAutoLogout.Stop()
            Me.m_timAutoLogout.SynchronizingObject = AppInfo.MainForm
         End If

         If Not Me.m_timActivityChecker Is Nothing Then
            Me.m_timActivityChecker.Stop()
            Me.m_timActivityChecker.SynchronizingObject = AppInfo.MainForm
         End If

         Update()
      End Sub

      ''' ----------------------------------------------------------------------------
      ''' <summary>
      ''' Tests for key presses and resets the timer if detected
      ''' </summary>
      ''' ----------------------------------------------------------------------------
      Private Sub m_timActivityChecker_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles m_timActivityChecker.Elapsed
         ' Input only counts while the logout countdown runs. Only the left mouse button and the
         ' listed keys are polled; mouse movement and other keys do not reset it. Any nonzero
         ' result resets, including the low bit set for a press since the previous poll.
         If Not Me.m_timAutoLogout Is Nothing AndAlso Me.m_timAutoLogout.Enabled Then
            'Return whether a key has been pressed.
            'A value of &H8000 indicates key pressed
            If GetAsyncKeyState(VK_LBUTTON) <> 0 OrElse _
               GetAsyncKeyState(VK_RETURN) <> 0 OrElse _
               GetAsyncKeyState(VK_ESCAPE) <> 0 OrElse _
               GetAsyncKeyState(VK_SPACE) <> 0 OrElse _
               GetAsyncKeyState(VK_TAB) <> 0 OrElse _
               GetAsyncKeyState(VK_LEFT) <> 0 OrElse _
               GetAsyncKeyState(VK_RIGHT) <> 0 OrElse _
               GetAsyncKeyState(VK_UP) <> 0 OrElse _
               GetAsyncKeyState(VK_DOWN) <> 0 Then

               Reset()
            End If
         End If
      End Sub

      ''' <summary>
      ''' Three-step state machine on the UI thread: warn the user, close open dialogs one per tick,
      ''' then clear the current user.
      ''' </summary>
      Private Sub m_timAutoLogout_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles m_timAutoLogout.Elapsed
         ' Stop the timers
         Me.m_timActivityChecker.Stop()
         Me.m_timAutoLogout.Stop()

         ' Start the problematic cases
         If Me.m_iAutoLogoutState = AutoLogoutState.WarnUser Then
            ' If we're warning the user take out any edge cases that may exist with
            ' respect to who is currently logged in
            If DortaTra.Database.Database.UserServices.CurrentUserID = -1 Then
               ' make sure autologout is disabled if nobody is logged in
               Me.m_bAutoLogoutEnabled = False
               ' Quit, nothing more to do
               Exit Sub
            ElseIf Not PropertyManager.Get("login_enable", True) Then
               Me.m_bAutoLogoutEnabled = False
               ' Quit, nothing more to do
               Exit Sub
            End If
         End If

         Select Case Me.m_iAutoLogoutState
            Case AutoLogoutState.WarnUser
               ' Allow for window to not display, treat same as going ahead with
               ' the logout.
               Dim bContinue As Boolean = True

               ' if app object exists and a main form is defined and visible, then
               ' attempt to display the warning form.
               If Not AppInfo.MainForm Is Nothing AndAlso AppInfo.MainForm.Visible Then
                  ' Need to deminimize to render the warning form
                  If AppInfo.MainForm.WindowState = System.Windows.Forms.FormWindowState.Minimized Then
                     AppInfo.MainForm.WindowState = System.Windows.Forms.FormWindowState.Normal
                  End If
                  Using form As FormAutoLogout = New FormAutoLogout()
                  ' Only Cancel aborts the logout. If the main form is hidden, no warning is shown
                  ' and the logout goes ahead. On Cancel the state stays WarnUser and a full
                  ' interval restarts.
                  bContinue = (form.ShowDialog(AppInfo.MainForm) <> System.Windows.Forms.DialogResult.Cancel)
                  End Using
               End If

               If bContinue Then
                  DortaTra.Database.Database.LogServices.Write(Logging.LogEntryType.Logout, _
                     Strings.LogAutoLogout, _
                     False)
                  ' The warning interval stays on this timer until Update sets a new one. Interval
                  ' 1 makes the next steps run on almost immediate ticks, closing one window per
                  ' tick.
                  Me.m_iAutoLogoutState = AutoLogoutState.CloseAllWindows
                  Me.m_timAutoLogout.Interval = 1
               End If

            ' While the main form is hidden or minimized, nothing is closed and the state does not
            ' advance. The timers keep ticking at 1 ms until it is shown.
            Case AutoLogoutState.CloseAllWindows
               ' Will only get into this area if there are windows to handle, check below.
               If Not AppInfo.MainForm Is Nothing AndAlso _
                  AppInfo.MainForm.Visible AndAlso _
                  AppInfo.MainForm.WindowState <> System.Windows.Forms.FormWindowState.Minimized Then

                  Try
                     'Determine if there is a message box up.  If so, send the message ID for "No"
                     Dim hwndTopWindow As Integer = GetTopFormHandle()

                     ' Zero means no visible, enabled window was found. The main form only
                     ' qualifies once no modal dialog disables it, so either way no dialog is left
                     ' open.
                     If hwndTopWindow = 0 OrElse hwndTopWindow = AppInfo.MainForm.Handle.ToInt32 Then
                        ' We're done, go to next state
                        Me.m_iAutoLogoutState = AutoLogoutState.Finish

                     Else
                        'Keep using the MessageBox Parent closing methods along with our later one to get rid of the 
                        ' emergency stop type message boxes found in various tree diagram utility classes, etc.
                        Dim objClassName As StringBuilder = New StringBuilder(ActivityCheckInterval)
                        ' The buffer holds at most 100 characters, enough for the class name
                        ' compared below.
                        GetClassName(New IntPtr(hwndTopWindow), objClassName, objClassName.Capacity)

                        ' "#32770" is the standard Win32 dialog class, which message boxes use.
                        If objClassName.ToString.Equals("#32770") Then
                           ' Control ID 7 is the No button (IDNO). Message boxes that have one are
                           ' answered No; any other window gets WM_CLOSE.
                           If GetDlgItem(hwndTopWindow, 7) <> 0 Then
                              SendMessage(hwndTopWindow, WM_COMMAND, IDNO, 0)
                           Else
                              SendMessage(hwndTopWindow, WM_CLOSE, 0, 0)
                           End If
                        Else
                           SendMessage(hwndTopWindow, WM_CLOSE, 0, 0)
                        End If

                     End If

                  Catch ex As Exception
                     ' A failure is only logged. The state is unchanged, so the same close is
                     ' retried on the next tick.
                     Logging.DiagnosticServices.Log(ex)
                  End Try
               End If

            Case AutoLogoutState.Finish
               ' The state is reset first so the next countdown starts at WarnUser. Update then
               ' finds no user and disables both timers. Return skips the restart below.
               Me.m_iAutoLogoutState = AutoLogoutState.WarnUser
               DortaTra.Database.Database.UserServices.CurrentUser = Nothing
               Update()
               Return
         End Select

         ' Start the timers if we're in need of them.
         Me.m_timActivityChecker.Start()
         Me.m_timAutoLogout.Start()
      End Sub

      ''' ----------------------------------------------------------------------------
      ''' <summary>
      ''' Enumerates all threads in the progress.  This must be done, as all message
      ''' boxes and other dialogs may have separate threads running.  The best way to
      ''' determine the visibility of the top level dialog at the moment is to keep 
      ''' looking until it becomes false for all dialogs.
      ''' </summary>
      ''' ----------------------------------------------------------------------------
      Private Function GetTopFormHandle() As Integer
         ' Threads are visited in process order, not z-order. The first visible, enabled window of
         ' any thread is taken.
         Dim objThread As ProcessThread
         Dim hwndTopWindow As Integer = 0

         For Each objThread In System.Diagnostics.Process.GetCurrentProcess.Threads
            If Not objThread Is Nothing Then
               ' hwndTopWindow is passed ByRef, so the callback writes the found handle straight
               ' into it. Threads without such a window leave it at 0.
               EnumThreadWindows(objThread.Id, New EnumForTopFormHandleDelegate(AddressOf EnumForTopFormHandle), hwndTopWindow)
            End If

            ' Early Termination when WindowHandle is found
            If hwndTopWindow <> 0 Then
               Exit For
            End If
         Next

         Return hwndTopWindow
      End Function

      ''' <summary>
      ''' Returning 0 stops EnumThreadWindows. A disabled window, such as the owner of an open modal
      ''' dialog, is skipped.
      ''' </summary>
      Private Function EnumForTopFormHandle(ByVal hWnd As Integer, ByRef lParam As Integer) As Integer
         ' If a window exists, is enabled, visible, and is a top level window (hWnd is a window
         ' handle of a window with no parent), then save the handle and return 0 else return 1
         If IsWindowVisible(hWnd) <> 0 AndAlso _
            IsWindowEnabled(hWnd) <> 0 Then

            lParam = hWnd
            ' "Found it!" Return Zero to halt enumeration
            Return 0
         Else
            ' "Keep looking!" Return One to continue enumeration.
            Return 1
         End If
      End Function


#End Region

#Region "Private Enum"

      ''' ----------------------------------------------------------------------------
      ''' <summary>
      ''' Enumerates the substeps taken by the auto logout controller.
      ''' </summary>
      ''' ----------------------------------------------------------------------------
      Private Enum AutoLogoutState
         ''' Warn the user that the system has timed out.
         WarnUser = 0

         ''' Closes all modal dialogs.
         CloseAllWindows

         ''' End the timer state
         Finish
      End Enum

#End Region

#Region "Private Delegates"

      Private Delegate Function EnumForTopFormHandleDelegate(ByVal hWnd As Integer, ByRef lParam As Integer) As Integer

#End Region

   End Class

End Namespace
