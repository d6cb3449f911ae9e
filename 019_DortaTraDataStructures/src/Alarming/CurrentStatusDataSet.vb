Imports System
Imports System.Collections
Imports DortaTra.Core


Namespace Alarming



    ''' <summary>
    ''' Alarm status for one data set, plus a rolling bit history of flagged samples used for
    ''' delayed "X of Y samples" alarms.
    ''' </summary>
    Public Class CurrentStatusDataSet
        Inherits CurrentStatus

        ''' <summary>
        ''' History length used when no trigger configuration is supplied.
        ''' </summary>
        Public Const MAX_HISTORY_SAMPLES As Integer = 1440

        Private m_iDataSetID As Integer
        Private m_alarmDelayHistory As BitArray
        Private m_currentAlarmDelayHistoryIndex As Integer
        Private m_AlarmDelayEnabled As Boolean
        Private m_AlarmDelayXStatusFlags As Integer
        Private m_AlarmDelayYSamples As Integer

        Public Sub New(ByVal iDataSetID As Integer)
            m_iDataSetID = iDataSetID
            m_AlarmDelayEnabled = False
            m_alarmDelayHistory = Nothing
            m_currentAlarmDelayHistoryIndex = 0
        End Sub

        Public ReadOnly Property DataSetID() As Integer
            Get
                Return m_iDataSetID
            End Get
        End Property

        Public ReadOnly Property AlarmDelayEnabled() As Boolean
            Get
                Return m_AlarmDelayEnabled
            End Get
        End Property

        ''' <summary>
        ''' The history must already exist. CheckAlarmDelay creates it on the first non-normal call
        ''' that has no trigger or has a delayed trigger.
        ''' </summary>
        Public ReadOnly Property StatusesInAlarm() As Integer
            Get
                Dim iCount As Integer = 0
                Dim objItem

                For Each objItem In m_alarmDelayHistory
                    If objItem Then
                        iCount += 1
                    End If
                Next

                Return iCount
            End Get
        End Property

        Public ReadOnly Property AlarmDelayXStatusFlags As Integer
            Get
                Return m_AlarmDelayXStatusFlags
            End Get
        End Property

        Public ReadOnly Property AlarmDelayYSamples As Integer
            Get
                Return m_AlarmDelayYSamples
            End Get
        End Property

        Public Sub ClearAlarmDelayHistory()
            If Not m_alarmDelayHistory Is Nothing Then
                m_alarmDelayHistory.SetAll(False)
            End If
        End Sub

        ''' <summary>
        ''' Appends one sample to the delay history, so the window advances.
        ''' </summary>
        Private Sub RecordDelaySample(ByVal bDelay As Boolean)
            If m_currentAlarmDelayHistoryIndex >= m_alarmDelayHistory.Count Then
                ' Shift all values down by one
                For i1 As Integer = 1 To m_alarmDelayHistory.Count - 1
                    ' When the history is full, shifting left drops the oldest sample at index
                    ' 0, and the newest goes in the last slot.
                    m_alarmDelayHistory.Set(i1 - 1, m_alarmDelayHistory.Get(i1))
                Next
                m_alarmDelayHistory.Set(m_alarmDelayHistory.Count - 1, bDelay)
            Else
                m_alarmDelayHistory.Set(m_currentAlarmDelayHistoryIndex, bDelay)
                m_currentAlarmDelayHistoryIndex += 1
            End If
        End Sub

        ''' <summary>
        ''' Records one sample in the delay history and reports whether the delayed-alarm count is
        ''' met. statusAlarm is ByRef and may be stepped down to Normal, Warning or FaultNormal
        ''' while the count is still short.
        ''' </summary>
        Public Function CheckAlarmDelay(ByRef statusAlarm As AlarmStatus, ByVal cfgTrigger As ConfigAlarmTrigger) As Boolean
            ' Normal and lower statuses record an uncounted False in an existing history, so older
            ' flags age out, and then return early.
            If statusAlarm.ID <= AlarmStatusID.Normal Then
                If Not m_alarmDelayHistory Is Nothing Then RecordDelaySample(False)
                Return False
            End If

            If Not cfgTrigger Is Nothing Then
                m_AlarmDelayEnabled = cfgTrigger.AlarmDelayedEnabled
            End If

            ' On the first call, allocate 1440 bits with no trigger or Y bits with a delayed
            ' trigger. Otherwise it stays Nothing and the tracking below is skipped.
            If m_alarmDelayHistory Is Nothing Then
                ' Initialize delay history array and index
                If cfgTrigger Is Nothing Then
                    m_alarmDelayHistory = New BitArray(CurrentStatusDataSet.MAX_HISTORY_SAMPLES, False)
                ElseIf cfgTrigger.AlarmDelayedEnabled AndAlso cfgTrigger.AlarmDelayTotalCount > 0 Then
                    m_alarmDelayHistory = New BitArray(cfgTrigger.AlarmDelayTotalCount, False)
                End If
                m_currentAlarmDelayHistoryIndex = 0
            Else
                ' Check for length change
                If Not cfgTrigger Is Nothing AndAlso cfgTrigger.AlarmDelayedEnabled AndAlso cfgTrigger.AlarmDelayTotalCount > 0 _
                AndAlso m_alarmDelayHistory.Length <> cfgTrigger.AlarmDelayTotalCount Then
                    ' Do we need to shift the array down
                    If cfgTrigger.AlarmDelayTotalCount < m_alarmDelayHistory.Length _
                    AndAlso m_currentAlarmDelayHistoryIndex >= cfgTrigger.AlarmDelayTotalCount Then
                        ' Copy wanted values from end of array
                        Dim altList As New BitArray(m_alarmDelayHistory)
                        Dim i As Integer

                        ' When shrinking, keep the newest entries by starting at the newest written
                        ' bit and copying backwards. For example, length 10, index 10 and new
                        ' Y 4: bits 9, 8, 7 and 6 land in 3, 2, 1 and 0.
                        m_currentAlarmDelayHistoryIndex = Eval.IIf(m_currentAlarmDelayHistoryIndex >= altList.Count, altList.Count - 1, m_currentAlarmDelayHistoryIndex - 1)
                        For i = cfgTrigger.AlarmDelayTotalCount - 1 To 0 Step -1
                            m_alarmDelayHistory.Set(i, altList.Get(m_currentAlarmDelayHistoryIndex))
                            m_currentAlarmDelayHistoryIndex -= 1
                        Next
                        ' An index equal to Y marks the history as full, so the next sample shifts
                        ' instead of appending.
                        m_currentAlarmDelayHistoryIndex = cfgTrigger.AlarmDelayTotalCount
                    End If

                    ' Truncates to Y, or pads with False bits when Y grows. If the index is
                    ' already below the new Y, the kept prefix is still correct.
                    m_alarmDelayHistory.Length = cfgTrigger.AlarmDelayTotalCount
                End If
            End If

            ' Does this alarm include Delayed Alarm Tracking

            ' With no configuration, push an uncounted False so the window still advances, then
            ' judge the sample against the trigger stored by the last Update.
            If cfgTrigger Is Nothing AndAlso statusAlarm.ID > AlarmStatusID.Normal Then   '   *** unknown configuration
                ' Delay any Warning and Alarm status when there is no configuration
                RecordDelaySample(False)

                ' This uses m_cfgTrigger from the last Update, not the argument, which is Nothing
                ' here.
                If Not m_cfgTrigger Is Nothing AndAlso m_cfgTrigger.Enabled Then
                    Select Case m_cfgTrigger.TriggerType.TypeString

                        Case AlarmTriggerTypeStrings.DataLimits
                            If m_cfgTrigger.AlarmDelayedEnabled Then
                                If StatusesInAlarm >= m_cfgTrigger.AlarmDelayCount Then
                                    ' delay is enabled and count limit has been met.
                                    Return True

                                ElseIf (statusAlarm.ID = AlarmStatusID.Warning OrElse statusAlarm.ID = AlarmStatusID.Alarm _
                                OrElse statusAlarm.ID = AlarmStatusID.FaultWarning OrElse statusAlarm.ID = AlarmStatusID.FaultAlarm) Then
                                    ' delay enabled but count limit has not yet been met
                                    ' suppress warning and alarm statuses
                                    statusAlarm = CType(IIf(statusAlarm.InFault, AlarmStatuses.FaultNormal, AlarmStatuses.Normal), AlarmStatus)
                                End If

                                ' nothing else to do
                                Return False
                            End If

                    End Select
                End If
            End If

            ' Track Alarm Flags
            If Not cfgTrigger Is Nothing AndAlso cfgTrigger.Enabled _
            AndAlso Not m_alarmDelayHistory Is Nothing Then
               Select Case cfgTrigger.TriggerType.TypeString

                  Case AlarmTriggerTypeStrings.DataLimits
                     If cfgTrigger.AlarmDelayTotalCount > 0 Then
                        ' Cache the trigger's X and Y for the read-only properties.
                        m_AlarmDelayEnabled = cfgTrigger.AlarmDelayedEnabled
                        m_AlarmDelayXStatusFlags = cfgTrigger.AlarmDelayCount
                        m_AlarmDelayYSamples = cfgTrigger.AlarmDelayTotalCount

                        ' A sample counts toward X only if the trigger includes its level: alarms
                        ' and fault alarms, warnings and fault warnings.
                        Dim bAlarm As Boolean = (cfgTrigger.AlarmDelayIncludeAlarms AndAlso _
                           (statusAlarm.ID = AlarmStatusID.Alarm OrElse statusAlarm.ID = AlarmStatusID.FaultAlarm))
                        Dim bWarning As Boolean = (cfgTrigger.AlarmDelayIncludeWarnings AndAlso _
                           (statusAlarm.ID = AlarmStatusID.Warning OrElse statusAlarm.ID = AlarmStatusID.FaultWarning))
                        ' Equivalent to bAlarm OrElse bWarning.
                        Dim bDelay As Boolean = If(bAlarm, True, bWarning)

                        ' Add value to the History
                        RecordDelaySample(bDelay)

                        ' With the delay disabled, the sample is still recorded, but the status
                        ' passes through unchanged and the method returns False.
                        If m_AlarmDelayEnabled Then
                           ' Track Alarm Delay (x of X)
                           If StatusesInAlarm >= cfgTrigger.AlarmDelayCount Then
                              ' delay is enabled and count limit has been met. Return value to signal the alarm delay status
                              Return True
                           ElseIf bAlarm Then
                              ' An included alarm below X is reported as Warning, or FaultNormal
                              ' when in fault, and still returns True.
                              statusAlarm = CType(IIf(statusAlarm.InFault, AlarmStatuses.FaultNormal, AlarmStatuses.Warning), AlarmStatus)
                              Return True
                           Else
                              ' Any other warning or alarm below X is suppressed to Normal or
                              ' FaultNormal.
                              If statusAlarm.ID = AlarmStatusID.Warning OrElse statusAlarm.ID = AlarmStatusID.Alarm _
                              OrElse statusAlarm.ID = AlarmStatusID.FaultWarning OrElse statusAlarm.ID = AlarmStatusID.FaultAlarm Then
                                 ' delay enabled but count limit has not yet been met
                                 ' suppress warning and alarm statuses
                                 statusAlarm = CType(IIf(statusAlarm.InFault, AlarmStatuses.FaultNormal, AlarmStatuses.Normal), AlarmStatus)
                              End If
                              Return False
                           End If
                        End If
                     End If

               End Select
            End If

            ' Reached when no delay rule applies, and the status is left unchanged.
            Return False
        End Function


    End Class

End Namespace
