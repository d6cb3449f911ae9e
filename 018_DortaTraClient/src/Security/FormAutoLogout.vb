Imports System.Runtime.InteropServices
Imports Bribelio.WinForms

Namespace Security
Public Class FormAutoLogout
    Private Declare Function FlashWindow Lib "USER32" (ByVal hWnd As Integer, ByVal bInvert As Integer) As Integer
    ' Sub PlaySound
    '
    ' Purpose: Declaration for the PlaySound function for wav files
    '
    Private Declare Auto Function PlaySound Lib "winmm.dll" ( _
      ByVal lpszSoundName As String, ByVal hModule As Int32, ByVal dwFlags As Int32) As Int32

    ' Constants used by PlaySound function
    Private Const SND_FILENAME As Int32 = &H20000, SND_ASYNC = &H1

    ''' <summary>
    ''' Seconds left. The load shows 15 and each 1000 ms tick lowers it; the tick after the label
    ''' reads 1 aborts, so the dialog closes about 15 seconds after it opens.
    ''' </summary>
    Private m_iCountDown As Integer = 15

    Private Sub FormAutoLogout_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Update label
        UpdateText()

        ' Play sound
        Try
            Dim strFile As String = IO.Path.Combine(Application.StartupPath, "Alert.wav")
            ' SND_ASYNC returns at once, so the countdown is not held up while the sound plays.
            PlaySound(strFile, Nothing, SND_FILENAME Or SND_ASYNC)
        Catch ex As Exception
            Logging.DiagnosticServices.Log(ex)
        End Try

        ' Start timer
        timCountDown.Interval = 1000
        timCountDown.Start()
    End Sub

    Private Sub timCountDown_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timCountDown.Tick
        If m_iCountDown > 1 Then
            ' Decrement counter
            m_iCountDown -= 1

            ' Update text
            UpdateText()

            ' Flash dialog (user32 is absent under Mono: the countdown goes on without it)
            Try
                FlashWindow(Process.GetCurrentProcess.MainWindowHandle.ToInt32, 1)
            Catch ex As Exception
                Logging.DiagnosticServices.Log(ex)
            End Try
        Else
            ' Timeout reached: stop timer and close dialog
            timCountDown.Stop()
            ' Setting DialogResult closes the modal dialog; Abort tells the caller the timeout ran
            ' out, unlike Cancel from the button.
            Me.DialogResult = Windows.Forms.DialogResult.Abort
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Stop countdown timer
        timCountDown.Stop()
    End Sub

    Private Sub UpdateText()
        ' Update label
        Dim sMessage As String = Core.Strings.AutoLogoutCountdown
        lblCountDown.Text = String.Format(sMessage, m_iCountDown.ToString)
    End Sub
End Class
End Namespace
