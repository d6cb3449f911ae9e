Imports System.Globalization
Imports System.Threading

Public Class TimeSpanFormatterTests

    <Fact>
    Public Sub ApproximateRoundsToTheNearestUnitAndOtherFormatsShowTheTime()
        ' LocalizedDays rounds to the nearest whole unit, so 31 days shows as "1 month", 182 as "6
        ' months" and 365 as "1 year".
        Dim fmt As New TimeSpanFormatter With {.Format = TimeSpanFormatter.FormatType.LocalizedDays}
        Dim lst As New List(Of String)
        ' The auto-maintenance expiry choices, in days.
        For Each iDays As Integer In {1, 2, 7, 14, 31, 62, 92, 182, 365, 730}
            fmt.TimeSpan = TimeSpan.FromDays(iDays)
            lst.Add(fmt.ToString())
        Next
        Assert.Equal("1 day|2 days|1 week|2 weeks|1 month|2 months|3 months|6 months|1 year|2 years", String.Join("|", lst))
        ' 20 s rounds down to "0 minutes", while 100 min, about 1.67 h, rounds up to "2 hours".
        fmt.TimeSpan = TimeSpan.FromSeconds(20)
        Assert.Equal("0 minutes", fmt.ToString())
        fmt.TimeSpan = TimeSpan.FromMinutes(100)
        Assert.Equal("2 hours", fmt.ToString())

        Dim ts As New TimeSpan(1, 2, 3, 4, 500)
        Dim culture As CultureInfo = Thread.CurrentThread.CurrentCulture
        ' The invariant culture fixes the separators, and Finally restores the thread's culture
        ' for later tests.
        Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
        Try
            ' ShortTime totals the hours, so 1 day and 2 h become 26, and the 500 ms are dropped.
            Assert.Equal("26:03:04", New TimeSpanFormatter(ts) With {.Format = TimeSpanFormatter.FormatType.ShortTime}.ToString())
        Finally
            Thread.CurrentThread.CurrentCulture = culture
        End Try
        Assert.Equal("1 days 02:03:04", New TimeSpanFormatter(ts).ToString())
    End Sub

End Class
