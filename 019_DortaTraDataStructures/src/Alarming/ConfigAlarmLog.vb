' Holds the time window settings for an alarm log: either a rolling window of a given length or a
' fixed start and end time, chosen by IsRolling. New instances default to rolling over seven days.
' Their fixed window covers the seven days up to the time of construction. Each setter marks the
' inherited modified flag only when the stored value changes.
Option Strict On
Option Explicit On

Namespace Alarming
    Public Class ConfigAlarmLog
        Inherits Core.Config

        Private m_bIsRolling As Boolean = True
        Private m_dtStaticStartTime As DateTime
        Private m_dtStaticEndTime As DateTime
        Private m_tsRollingDuration As TimeSpan


        '  Note: These are relaxed limits.
        Public Const MinRollingDurationSecs As Integer = 1 * 60
        Public Const MaxRollingDurationDays As Integer = 8

        Public Shared ReadOnly MinRollingDuration As New TimeSpan(0, 0, MinRollingDurationSecs)
        Public Shared ReadOnly MaxRollingDuration As New TimeSpan(MaxRollingDurationDays, 0, 0, 0)


        Public Sub New()
            ' Subtracting the Second component truncates to the minute but keeps the milliseconds;
            ' for example, 10:15:42.300 becomes 10:15:00.300.
            m_dtStaticEndTime = Date.Now

            '  Remove Seconds and the rest...
            m_dtStaticEndTime = m_dtStaticEndTime.Subtract(
                New TimeSpan(0, 0, m_dtStaticEndTime.Second))

            ' The fixed start is exactly seven days before that end, matching the default rolling
            ' duration set below.
            m_dtStaticStartTime = m_dtStaticEndTime.Subtract(
                New TimeSpan(7, 0, 0, 0))

            m_tsRollingDuration = New TimeSpan(7, 0, 0, 0)
        End Sub  '  New


        '   Backwards Compatibility Mode - for eventual use use ConfigUtils...
        Public Property IsRolling As Boolean
            Get
                Return m_bIsRolling
            End Get
            Set(value As Boolean)
                If (m_bIsRolling <> value) Then
                    m_bIsRolling = value
                    Me.WasModified = True
                End If
            End Set
        End Property  '  IsRolling


        Public Property StartTime As DateTime
            Get
                Return m_dtStaticStartTime
            End Get
            Set(value As DateTime)
                If Not (Date.Equals(m_dtStaticStartTime, value)) Then
                    m_dtStaticStartTime = value
                    m_bWasModified = True
                End If
            End Set
        End Property  '  StartTime


        Public Property EndTime As DateTime
            Get
                Return m_dtStaticEndTime
            End Get
            Set(value As DateTime)
                If Not (Date.Equals(m_dtStaticEndTime, value)) Then
                    m_dtStaticEndTime = value
                    m_bWasModified = True
                End If
            End Set
        End Property  '  EndTime


        Public Property RollingDuration As TimeSpan
            Get
                Return m_tsRollingDuration
            End Get

            Set(value As TimeSpan)
                ' Clamps the value to the range from one minute to eight days before comparing: 30
                ' seconds is stored as one minute, and ten days as eight days. If the clamped
                ' value equals the current one, the config stays unmodified.
                If (TimeSpan.Compare(value, MinRollingDuration) < 0) Then
                    value = MinRollingDuration

                ElseIf (TimeSpan.Compare(value, MaxRollingDuration) > 0) Then
                    value = MaxRollingDuration
                End If

                If Not (TimeSpan.Equals(m_tsRollingDuration, value)) Then
                    m_tsRollingDuration = value
                    m_bWasModified = True
                End If
            End Set

        End Property  '  RollingDuration
    End Class  '  ConfigAlarmLog
End Namespace  '  DortaTra.DataStructures.Alarming
