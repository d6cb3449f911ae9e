Imports DortaTra.Core
Imports DortaTra.Database
Imports DortaTra.Database.Alarming
Imports DortaTra.DataStructures.Alarming
Imports Logging

Namespace Alarming

    ''' <summary>
    ''' Contains Alarm-related services that are specific to the Client section (Forms, Dialogs, etc).
    ''' </summary>
    Public Class AlarmWindowServices

        ''' <summary>
        ''' Private so the class is only used through its shared members.
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Runs before the first use of the class, so the handler is attached before Init. Until
        ''' Init creates the timer, the handler exits without doing anything.
        ''' </summary>
        Shared Sub New()
            AddHandler AppInfo.MainFormChanged, AddressOf AppInfo_MainFormChanged
        End Sub

        ''' <summary>
        ''' The timer starts disabled at 100 ms. The direct handler call picks up a main form that
        ''' was set before Init, since the event only reports later changes.
        ''' </summary>
        Public Shared Sub Init()
            Dim alarmDatabaseMillis As Integer = 100
            DortaTra.Database.Alarming.AlarmServices.Timer = New System.Timers.Timer(alarmDatabaseMillis) With {.Enabled = False}

            AppInfo_MainFormChanged(Nothing, EventArgs.Empty)
        End Sub

        ''' <summary>
        ''' Adds a new AlarmTrigger to the database, and records this event in the Log.
        ''' </summary>
        Public Shared Function CreateAlarmTrigger(typeTrigger As AlarmTriggerType) As ConfigAlarmTrigger

            Dim CurrentCredentials = DortaTra.Database.Database.UserServices.CurrentUser
            If CurrentCredentials Is Nothing Then Return Nothing
            ' A user whose UserID is -1 also gets Nothing, before any dialog opens.
            If CurrentCredentials.UserID = -1 Then
                Return Nothing
            End If

            Dim addedConfig As New ConfigAlarmTrigger(typeTrigger)
            Dim userResponse As DialogResult

            ' Any other type shows no dialog and goes straight to Add.
            If typeTrigger.Equals(AlarmTriggerTypes.DataLimits) Then
                ' Configure the AlarmTrigger
                Using setupForm As New FormSetupAlarmTrigger()

                    ' Configure the AlarmTrigger
                    With setupForm
                        .Config = addedConfig

                        userResponse = .ShowDialog
                        If userResponse <> Windows.Forms.DialogResult.OK Then Return Nothing
                    End With
                End Using
            ElseIf typeTrigger.Equals(AlarmTriggerTypes.GroupStatus) Then
                ' Configure the AlarmTrigger
                Using setupForm As New FormSetupAlarmGroup()

                    ' Configure the AlarmTrigger
                    With setupForm
                        .Config = addedConfig

                        userResponse = .ShowDialog
                        If userResponse <> Windows.Forms.DialogResult.OK Then Return Nothing
                    End With
                End Using
            End If

            ' Add the AlarmTrigger
            Dim success As Boolean
            ' Nothing is logged unless the add succeeds.
            success = AlarmServices.AlarmTriggers.Add(addedConfig)
            If Not success Then Return Nothing

            ' Log the event
            Dim message As String = Core.Strings.LogAlarmTriggerAdded
            message = String.Format(message, addedConfig.Name)
            DortaTra.Database.Database.LogServices.Write(LogEntryType.Add, message, False)

            Return addedConfig

        End Function

        ''' <summary>
        ''' Launches the AlarmTrigger Setup Form, and updates the existing Trigger if successful.
        ''' </summary>
        ''' <returns>Dialog result of the user's response to the setup form. If an error occurs, this will be Abort.</returns>
        Public Shared Function SetupAlarmTrigger(iAlarmTriggerID As Integer) As DialogResult

            Dim userResponse As DialogResult = DialogResult.Abort

            Dim existingConfig = AlarmServices.AlarmTriggers(iAlarmTriggerID)
            If existingConfig Is Nothing Then Return DialogResult.Abort

            ' The clone is taken before the dialog runs, so it keeps the values from before
            ' editing. The form is handed existingConfig, not the clone.
            Dim updatedConfig = DirectCast(existingConfig.Clone(), ConfigAlarmTrigger)
            If updatedConfig Is Nothing Then Return DialogResult.Abort

            ' Launch the "Setup" Form.
            If existingConfig.TriggerType.Equals(AlarmTriggerTypes.DataLimits) Then
                Using setupForm As New FormSetupAlarmTrigger()

                    ' Configure the AlarmTrigger
                    With setupForm
                        .Config = existingConfig

                        userResponse = .ShowDialog
                    End With
                End Using
            ElseIf existingConfig.TriggerType.Equals(AlarmTriggerTypes.GroupStatus) Then
                Using setupForm As New FormSetupAlarmGroup()
                    ' Configure the AlarmTrigger
                    With setupForm
                        .Config = existingConfig

                        userResponse = .ShowDialog
                    End With
                End Using

            Else
                ' Throws here rather than returning Abort.
                Throw New InvalidOperationException("Given AlarmTriggerType does not have a Setup form.")
            End If

            ' Cancel and other results come back unchanged, with nothing saved or logged.
            If userResponse <> Windows.Forms.DialogResult.OK Then Return userResponse

            ' If the user apparently clicked "OK", see if any properties were changed. If so, save them
            ' and add a log entry.
            Dim success = AlarmServices.UpdateAlarmTrigger(iAlarmTriggerID)
            If success Then
                ' Compares the pre-dialog snapshot against the edited config.
                AlarmServices.LogChanges(existingConfig, updatedConfig)
            Else
                Return DialogResult.Abort
            End If

            Return userResponse

        End Function

        ''' <summary>
        ''' When the Client section's MainForm is initialized, update the Forms that need to react to AppState changes.
        ''' </summary>
        Private Shared Sub AppInfo_MainFormChanged(sender As Object, e As EventArgs)

            Dim reactFormTimer = AlarmServices.Timer
            If reactFormTimer Is Nothing Then Exit Sub

            ' Stopped before swapping the synchronizing object, so no tick runs while the target
            ' form changes.
            reactFormTimer.Stop()

            ' Forms react on the main thread.
            reactFormTimer.SynchronizingObject = AppInfo.MainForm

            ' With no main form the timer stays stopped.
            If AppInfo.MainForm IsNot Nothing Then reactFormTimer.Start()

        End Sub

    End Class

End Namespace
