' Connects the license monitor to the Windows Forms application. The shared constructor creates
' the monitor's timer and subscribes to main-form changes and license nags, and each nag shows
' FormLicenseInfo modally. Calling the empty Init is enough to run that constructor.
Option Explicit On
Option Infer Off
Option Strict On

Imports Bribelio.DotNet.WinForms
Imports DortaTra.Database.Licensing
Imports System.Windows.Forms
Imports Bribelio.DotNet.Core
Imports DortaTra.Core

Namespace Licensing
Public Class LicenseWindowServices

    Private Sub New()
    End Sub

    Shared Sub New()

        'Create the license timer.
        LicenseMonitor.Timer = New Timers.Timer

        AddHandler AppInfo.MainFormChanged, AddressOf AppInfo_MainFormChanged
        AddHandler LicenseMonitor.LicenseNotFoundNag, AddressOf LicenseMonitor_LicenseNotFoundNag
    End Sub

    Public Shared Sub Init()
    End Sub

    ''' <summary>
    ''' Timer events are marshalled onto the current main form, and the timer stays stopped while
    ''' there is none.
    ''' </summary>
    Private Shared Sub AppInfo_MainFormChanged(sender As Object, e As EventArgs)

        'Change the timer's synchronization object as the main form changes.
        Dim license_timer As Timers.Timer = LicenseMonitor.Timer
        If (license_timer IsNot Nothing) Then
            license_timer.Stop()
            license_timer.SynchronizingObject = AppInfo.MainForm
            If (AppInfo.MainForm IsNot Nothing) Then
                license_timer.Start()
            End If

        End If
    End Sub

    Private Shared Sub LicenseMonitor_LicenseNotFoundNag(sender As Object, e As EventArgs)
        Dim dlgLicenseInfo As New FormLicenseInfo()
        ' If a form with this name is already open, a repeated nag is skipped. The new instance is
        ' disposed either way.
        If (Application.OpenForms.Item(dlgLicenseInfo.Name) Is Nothing) Then
            dlgLicenseInfo.ShowInvalidLicenseInfo = False
            dlgLicenseInfo.CloseWhenValidLicenseFound = True
            ' Without an owner, the dialog gets a taskbar button and an icon so that it can still
            ' be found.
            If (AppInfo.MainForm Is Nothing) Then
                dlgLicenseInfo.StartPosition = FormStartPosition.WindowsDefaultLocation
                dlgLicenseInfo.ShowInTaskbar = True
                dlgLicenseInfo.ShowIcon = True
                dlgLicenseInfo.ShowDialog()
            Else
                dlgLicenseInfo.ShowDialog(AppInfo.MainForm)
            End If
        End If
        dlgLicenseInfo.Dispose()
    End Sub
End Class
End Namespace
