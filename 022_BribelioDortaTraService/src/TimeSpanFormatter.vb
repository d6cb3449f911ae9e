' Turns a TimeSpan into display text in one of three styles chosen by Format, which starts as
' LongDaysShortTime. Approximate names one rounded unit, from minutes up to years, using localized
' templates. ShortTime prints total hours, minutes and seconds, and any other value prints days
' plus a time of day.
Imports System.Globalization
Imports DortaTra.Core

Public Class TimeSpanFormatter
    Public Enum FormatType
        Approximate = 0
        ShortTime
        LongDaysShortTime
        LocalizedDays = Approximate
    End Enum

    Public Sub New()
        Me.New(TimeSpan.Zero)
    End Sub

    Public Sub New(ByVal tsValue As TimeSpan)
        MyBase.New()

        m_tsValue = tsValue
        m_typeFormat = FormatType.LongDaysShortTime
    End Sub

    Public Property TimeSpan() As TimeSpan
        Get
            Return m_tsValue
        End Get
        Set(ByVal Value As TimeSpan)
            m_tsValue = Value
        End Set
    End Property
    Private m_tsValue As TimeSpan

    Public Property Format() As FormatType
        Get
            Return m_typeFormat
        End Get
        Set(ByVal Value As FormatType)
            m_typeFormat = Value
        End Set
    End Property
    Private m_typeFormat As FormatType

    ''' <summary>
    ''' Approximate first rounds the total minutes into an Integer; a span beyond Integer range,
    ''' about 4,000 years of minutes, throws OverflowException on that assignment, and negative
    ''' spans fall to the zero-minute text.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim iValue As Integer
        Dim sBase As String

        Select Case m_typeFormat
            Case FormatType.Approximate
                iValue = Math.Round(m_tsValue.TotalMinutes)
                If iValue < 1 Then 'Less than a minute
                    sBase = Strings.DurationXMinutes
                    Return String.Format(sBase, "0")
                End If
                If iValue = 1 Then 'One minute
                    Return Strings.Duration1Minute
                End If
                If iValue < 60 Then 'Less than an hour
                    sBase = Strings.DurationXMinutes
                    Return String.Format(sBase, iValue.ToString)
                End If

                'At least 1 hour, but less than an hour and ½
                If iValue < 90 Then
                    Return Strings.Duration1Hour
                End If

                'At least 1 hour, 30 minutes, but less than a day
                If iValue < 1410 Then
                    sBase = Strings.DurationXHours
                    Return String.Format(sBase, Math.Round(iValue / 60).ToString("0"))
                End If

                ' Days come from a fresh rounding of TotalDays. From 7 to 10 days the text reads
                ' one week; 20 days gives 20 / 7 = 2.86, shown as 3 weeks; 100 days gives 100 /
                ' 30.5 = 3.28, shown as 3 months; 800 days gives 2 years.
                iValue = Math.Round(m_tsValue.TotalDays)
                If iValue <= 1 Then 'a Day
                    Return Strings.Duration1Day
                End If
                If iValue < 7 Then 'Less than a week
                    sBase = Strings.DurationXDays
                    Return String.Format(sBase, iValue.ToString)
                End If

                'At least 1 week, but less than 1 month
                If iValue < 11 Then
                    Return Strings.Duration1Week
                End If
                If iValue < 27 Then
                    sBase = Strings.DurationXWeeks
                    Return String.Format(sBase, Math.Round(iValue / 7).ToString("0"))
                End If

                If iValue < 47 Then 'At least 1 month, but less than 2 months
                    Return Strings.Duration1Month
                End If
                If iValue < 349 Then 'Less than a year
                    sBase = Strings.DurationXMonths
                    Return String.Format(sBase, Math.Round(iValue / 30.5).ToString("0"))
                End If

                ' iValue is a whole number, so this branch takes spans of up to 547 days.
                If iValue < 547.5 Then 'At least 1 year, but less than 1 year and ½
                    Return Strings.Duration1Year
                End If

                'At least 1 year, 180 days or more
                sBase = Strings.DurationXYears
                Return String.Format(sBase, Math.Round(iValue / 365).ToString("0"))
            Case FormatType.ShortTime
                ' Hours are floored from TotalHours so whole days fold into them: 1 day 2:03:04
                ' prints as 26:03:04 with the culture's time separator, and the hours may run past
                ' two digits.
                iValue = System.Math.Floor(m_tsValue.TotalHours)
                sBase = CultureInfo.CurrentCulture().DateTimeFormat().TimeSeparator

                Return String.Format("{0:00}{1}{2:00}{1}{3:00}", iValue, sBase, m_tsValue.Minutes, m_tsValue.Seconds)
            Case Else
                iValue = m_tsValue.Days
                ' Days are printed on their own, and rebuilding the span from hours, minutes and
                ' seconds drops the milliseconds.
                Dim tsPartial As TimeSpan = New TimeSpan( _
                        m_tsValue.Hours, _
                        m_tsValue.Minutes, _
                        m_tsValue.Seconds)
                sBase = Strings.DurationDaysAndTime

                Return String.Format(sBase, iValue.ToString, tsPartial.ToString)
        End Select
    End Function
End Class
