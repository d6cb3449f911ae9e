Imports Bribelio.DotNet.Core
Imports DortaTra.Core
Imports DortaTra.DataStructures
Imports DortaTra.DataStructures.Alarming

Namespace Alarming
''' <summary>
''' Lets the user pick the alarm type. The setup dialog and the save both run while this form stays
''' open.
''' </summary>
Public Class FormAddAlarmTrigger

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click

        Dim fSuccess As Boolean = False
        ' None keeps the dialog open (btnOK carries no DialogResult: Mono would close on it). The
        ' form only closes once a config is actually created, so cancelling the setup dialog keeps
        ' this one open.
        Me.DialogResult = Windows.Forms.DialogResult.None

        If radAlarmTrigger.Checked Then
            fSuccess = AddAlarmTrigger()

        ElseIf radAlarmGroup.Checked Then
            fSuccess = AddAlarmGroup()
        Else
            Exit Sub

        End If

        If fSuccess Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
        End If

    End Sub

    ''' <summary>
    ''' Gets the AlarmTrigger that was added. Only valid if the DialogResult was OK.
    ''' </summary>
    Public ReadOnly Property AddedConfig() As ConfigAlarmTrigger
        Get
            ' Nothing until a creation succeeds. A later failed attempt resets it to Nothing.
            Return m_addedConfig
        End Get
    End Property
    Private m_addedConfig As ConfigAlarmTrigger = Nothing

    ''' <returns>Returns true if a trigger was successfully added; otherwise returns false.</returns>
    Private Function AddAlarmTrigger() As Boolean

        m_addedConfig = AlarmWindowServices.CreateAlarmTrigger(AlarmTriggerTypes.DataLimits)
        Return (m_addedConfig IsNot Nothing)

    End Function

    Private Function AddAlarmGroup() As Boolean

        m_addedConfig = AlarmWindowServices.CreateAlarmTrigger(AlarmTriggerTypes.GroupStatus)
        Return (m_addedConfig IsNot Nothing)

    End Function
End Class
End Namespace
