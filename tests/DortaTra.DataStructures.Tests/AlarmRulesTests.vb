Imports DortaTra.DataStructures.Alarming
Imports DortaTra.DataStructures.DataSets

Public Class AlarmRulesTests

    ''' <summary>
    ''' Builds an enabled data-limits trigger that delays an alarm until iX of the last iY samples
    ''' are alarms, with AlarmDelayIncludeAlarms set.
    ''' </summary>
    Private Shared Function DelayTrigger(iX As Integer, iY As Integer) As ConfigAlarmTrigger
        Dim trigger As New ConfigAlarmTrigger(AlarmTriggerTypes.DataLimits)
        trigger.Enabled = True
        trigger.AlarmDelayCount = iX
        trigger.AlarmDelayTotalCount = iY
        trigger.AlarmDelayIncludeAlarms = True
        Return trigger
    End Function

    <Fact>
    Public Sub FaultsAreTheLevelPlusFortyAndCompareByLevel()
        ' With the fault flag True, Alarm becomes FaultAlarm; with False, FaultWarning goes back
        ' to Warning. FaultNone stays FaultNone when flagged.
        Assert.Equal(AlarmStatusID.FaultAlarm, New AlarmStatus(AlarmStatusID.Alarm, True).ID)
        Assert.Equal(AlarmStatusID.Warning, New AlarmStatus(AlarmStatusID.FaultWarning, False).ID)
        Assert.Equal(AlarmStatusID.FaultNone, New AlarmStatus(AlarmStatusID.FaultNone, True).ID)
        Assert.True(New AlarmStatus(60).InFault())
        ' An unrecognised byte such as 246 maps to Unknown.
        Assert.Equal(AlarmStatusID.Unknown, New AlarmStatus(CByte(246)).ID)
        ' With True as the second argument the comparison goes by level: FaultWarning ranks below
        ' Alarm, and FaultAlarm equals Alarm.
        Assert.True(AlarmStatuses.FaultWarning.CompareTo(AlarmStatuses.Alarm, True) < 0)
        Assert.True(AlarmStatuses.FaultAlarm.Equals(AlarmStatuses.Alarm, True))

        Assert.Equal(AlarmStatuses.Alarm, AlarmLimitTypes.AlarmLow.AlarmStatus)
        Assert.Equal(AlarmStatuses.Warning, AlarmLimitTypes.WarningHigh.AlarmStatus)
        Assert.False(AlarmLimitTypes.AlarmHigh.Equals(AlarmLimitTypes.AlarmLow))
        Assert.Equal("Alarm High", AlarmLimitTypes.AlarmHigh.Name)
    End Sub

    <Fact>
    Public Sub AnAlarmIsHeldBackUntilXOfTheLastYSamplesAreAlarms()
        Dim trigger As ConfigAlarmTrigger = DelayTrigger(2, 3)
        Dim current As New CurrentStatusDataSet(1)
        ' Sets a normal starting status before any sample passes through the delay.
        current.Update(AlarmStatuses.Normal, trigger, DateTime.Now)

        ' First alarm of three samples: held back as a warning.
        Dim status As AlarmStatus = AlarmStatuses.Alarm
        ' status is rewritten to what should be shown. One alarm out of three is not enough for 2
        ' of 3, so Warning is shown, while the alarm is still counted.
        Assert.True(current.CheckAlarmDelay(status, trigger))
        Assert.Equal(AlarmStatuses.Warning, status)
        Assert.Equal(1, current.StatusesInAlarm)

        ' A warning is not counted and is suppressed while the delay runs.
        status = AlarmStatuses.Warning
        Assert.False(current.CheckAlarmDelay(status, trigger))
        Assert.Equal(AlarmStatuses.Normal, status)

        ' The second alarm within three samples passes.
        status = AlarmStatuses.Alarm
        ' Window is alarm, warning, alarm: two alarms reach 2 of 3, so the alarm passes.
        Assert.True(current.CheckAlarmDelay(status, trigger))
        Assert.Equal(AlarmStatuses.Alarm, status)
        Assert.Equal(2, current.StatusesInAlarm)

        ' The oldest sample leaves the window of three: alarm, warning, alarm becomes
        ' warning, alarm, fault warning with one alarm; a fault alarm then makes two and passes.
        status = AlarmStatuses.FaultWarning
        current.CheckAlarmDelay(status, trigger)
        Assert.Equal(1, current.StatusesInAlarm)
        status = AlarmStatuses.FaultAlarm
        ' A fault alarm counts as an alarm, so the window warning... is now alarm, fault warning,
        ' fault alarm, which holds two.
        Assert.True(current.CheckAlarmDelay(status, trigger))
        Assert.Equal(AlarmStatuses.FaultAlarm, status)
        Assert.Equal(2, current.StatusesInAlarm)

        ' A normal sample is not delayed; clearing empties the window.
        status = AlarmStatuses.Normal
        Assert.False(current.CheckAlarmDelay(status, trigger))
        current.ClearAlarmDelayHistory()
        Assert.Equal(0, current.StatusesInAlarm)
    End Sub

    <Fact>
    Public Sub NormalSamplesAgeOldAlarmsOutOfTheDelayWindow()
        Dim trigger As ConfigAlarmTrigger = DelayTrigger(2, 3)
        Dim current As New CurrentStatusDataSet(1)
        Dim status As AlarmStatus = AlarmStatuses.Alarm
        current.CheckAlarmDelay(status, trigger)
        For i As Integer = 1 To 3
            status = AlarmStatuses.Normal
            ' Normal samples are recorded even with no trigger; the test depends on them filling
            ' the window.
            current.CheckAlarmDelay(status, Nothing)
        Next

        ' The first alarm is four samples back, so this one is the only alarm of the last three.
        status = AlarmStatuses.Alarm
        ' The last three samples are normal, normal, alarm: one alarm, below 2, so it is held back
        ' as Warning.
        current.CheckAlarmDelay(status, trigger)
        Assert.Equal(AlarmStatuses.Warning, status)
    End Sub

    <Fact>
    Public Sub ShrinkingAPartlyFilledWindowKeepsTheNewestSamples()
        Dim trigger As ConfigAlarmTrigger = DelayTrigger(2, 10)
        Dim current As New CurrentStatusDataSet(1)
        Dim status As AlarmStatus
        For Each sample As AlarmStatus In {AlarmStatuses.Warning, AlarmStatuses.Warning, AlarmStatuses.Warning,
                                           AlarmStatuses.Alarm, AlarmStatuses.Warning, AlarmStatuses.Warning}
            status = sample
            current.CheckAlarmDelay(status, trigger)
        Next

        ' Of the last four samples, the fourth above and this one are alarms.
        trigger.AlarmDelayTotalCount = 4
        status = AlarmStatuses.Alarm
        Assert.True(current.CheckAlarmDelay(status, trigger))
        Assert.Equal(AlarmStatuses.Alarm, status)
    End Sub

    <Fact>
    Public Sub AcknowledgementHistoriesKeepTheNewestFirst()
        Dim history As New AlarmAckHistory(9)
        Dim dt As New DateTime(2024, 5, 1, 12, 0, 0)
        ' The acks are added out of order by time (5, 1, 9 minutes). The history lists them newest
        ' first: 9, 5, 1.
        history.Add(New AlarmAck(9, 4, dt, dt.AddMinutes(5), "A", "second"))
        history.Add(New AlarmAck(9, 4, dt, dt.AddMinutes(1), "A", "first"))
        history.Add(New AlarmAck(9, 4, dt, dt.AddMinutes(9), "B", "third"))
        Assert.Equal(New String() {"third", "second", "first"}, history.Select(Function(a) a.Message).ToArray())
        Assert.Equal(New AlarmAck(9, 4, dt, dt.AddMinutes(9), "B", "third"), history(0))
        ' An index past the last entry gives Nothing instead of throwing.
        Assert.Null(history(3))

        Dim histories As New AlarmAckHistoryCollection()
        histories.Add(history)
        ' Histories are looked up by alarm entry ID, and an unknown ID gives Nothing.
        Assert.Same(history, histories.GetByAlarmEntryID(9))
        Assert.Null(histories.GetByAlarmEntryID(10))
    End Sub

End Class
