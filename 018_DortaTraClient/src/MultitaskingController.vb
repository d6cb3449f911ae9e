' Drives the shared TaskManager from the UI. A 50 ms System.Timers timer calls ProcessAllTasks on
' each tick, and exceptions raised by tasks are written to the diagnostic log. Init must be called
' first to hook the main-form change event. The timer runs only while a main form exists, and its
' ticks are marshaled onto that form's thread through SynchronizingObject.
Imports System.Timers
Imports Bribelio.Core.Multitasking

Public Class MultitaskingController

    '=======================================================================================
    '   Constants
    '=======================================================================================

    Public Const IntervalInMilliseconds As Integer = 50

    '=======================================================================================
    '   Class Variables
    '=======================================================================================

    Private Shared WithEvents s_timProcess As New Timers.Timer(IntervalInMilliseconds)

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Nothing starts the timer until MainFormChanged fires after this call.
    ''' </summary>
    Public Shared Sub Init()
        AddHandler AppInfo.MainFormChanged, AddressOf AppInfo_MainFormChanged

        AddHandler TaskManager.TaskExceptionOccurred, AddressOf TaskManager_TaskExceptionOccurred
    End Sub

    '=======================================================================================
    '   Timer Control
    '=======================================================================================

    Private Shared Sub AppInfo_MainFormChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' Stopped before SynchronizingObject is swapped so no tick is raised against the old form;
        ' when the main form becomes Nothing, the timer stays stopped.
        s_timProcess.Stop()
        s_timProcess.SynchronizingObject = AppInfo.MainForm

        If AppInfo.MainForm IsNot Nothing Then
            s_timProcess.Start()
        End If
    End Sub

    '=======================================================================================
    '   Task Processing
    '=======================================================================================
    Private Shared Sub s_timProcess_Elapsed(ByVal sender As Object, ByVal e As ElapsedEventArgs) Handles s_timProcess.Elapsed
        TaskManager.ProcessAllTasks()
    End Sub

    '=======================================================================================
    '   Exception Control
    '=======================================================================================

    Private Shared Sub TaskManager_TaskExceptionOccurred(ByVal sender As Object, ByVal e As TaskExceptionEventArgs)
        ' Task failures are only logged here, not rethrown.
        Logging.DiagnosticServices.Log(e.Exception)
    End Sub

End Class
