Imports TF = ixledor.global.timetracking_functions

Public Class TimetrackingHelpersTests
    ''' <summary>
    ''' xUnit creates a new instance for each test, so German culture is set before every test, and
    ''' the expected "So" and "Mo" day names depend on it.
    ''' </summary>
    Public Sub New()
        UseGermanCulture()
    End Sub

    <Fact>
    Public Sub G22_first_and_last_day_of_month()
        Assert.Equal(#2/1/2024#, timetracking.FirstDayOfMonth(2, 2024))
        ' A leap-year February ends on the 29th, while February 2023 ends on the 28th.
        Assert.Equal(#2/29/2024#, timetracking.LastDayOfMonth(2, 2024))
        Assert.Equal(#2/28/2023#, timetracking.LastDayOfMonth(2, 2023))
        Assert.Equal(#12/31/2024#, timetracking.LastDayOfMonth(12, 2024))
        ' An out-of-range month yields Date.MinValue instead of throwing.
        Assert.Equal(Date.MinValue, timetracking.LastDayOfMonth(13, 2024))
        Dim tt As New timetracking
        ' The instance overloads take a full date and drop both the day and the time of day.
        Assert.Equal(#11/1/2024#, tt.FirstDayOfMonth(#11/15/2024 10:30#))
        Assert.Equal(#11/30/2024#, tt.LastDayOfMonth(#11/15/2024 10:30#))
    End Sub

    <Fact>
    Public Sub G22_parse_employee()
        Dim id = Guid.NewGuid()
        ' The Guid and string overloads must agree, and a string that is not a GUID throws
        ' FormatException.
        Assert.Equal(id, timetracking.ParseEmployee(id))
        Assert.Equal(id, timetracking.ParseEmployee(id.ToString()))
        Assert.Throws(Of FormatException)(Sub() timetracking.ParseEmployee("x"))
    End Sub

    <Fact>
    Public Sub I1_check_timeformat_normalises_typed_times()
        ' Input is normalised in place to HH:mm: one or two digits are hours, four digits split as
        ' hhmm, three digits read as 12:30 rather than 01:23, and an empty entry becomes 00:00.
        For Each c In {({"7", "07:00"}), ({"12", "12:00"}), ({"0830", "08:30"}), ({"123", "12:30"}),
                       ({":30", "00:30"}), ({"12:", "12:00"}), ({"7:", "07:00"}), ({"", "00:00"}), ({"08:30", "08:30"})}
            Dim v = c(0)
            TF.puss_check_timeformat(v)
            Assert.Equal(c(1), v)
        Next
    End Sub

    <Fact>
    Public Sub I1_time_conversions()
        ' The sign is kept, and hours are not wrapped at 24.
        Assert.Equal("-01:15", TF.pusf_convert_minute_to_timestring(-75))
        Assert.Equal("100:00", TF.pusf_convert_minute_to_timestring(6000))
        ' 1.75 decimal hours is 1 hour plus 0.75 × 60 = 45 minutes.
        Assert.Equal("01:45", TF.pusf_convert_decimal_to_timestring(1.75D))
        Assert.Equal(-30, TF.pusf_convert_timestring_to_minute("-00:30"))
        Assert.Equal(90, TF.pusf_convert_timestring_to_minute("01:30"))
        Assert.Equal(0, TF.pusf_convert_timestring_to_minute(""))
        Assert.Equal(90, TF.pusf_convert_decimal_to_minutes(1.5D))
        Assert.Equal(1.5D, TF.pusf_convert_minute_to_decimal(90))
        Assert.Equal(New TimeSpan(8, 30, 0), TF.pusf_convert_timestring_to_timespan("08:30"))
        Assert.Equal(480, TF.pusf_timespan_subtract(New TimeSpan(22, 0, 0), New TimeSpan(6, 0, 0)))
        Assert.Equal(0, TF.pusf_timespan_subtract(New TimeSpan(6, 0, 0), New TimeSpan(6, 0, 0)))
    End Sub

    <Fact>
    Public Sub I1_calendar_weeks_and_day_names()
        ' ISO 8601: 53 weeks when the year starts or ends on a Thursday.
        Assert.Equal(53, TF.pusf_GetNumberOfWeeks(2020))
        Assert.Equal(52, TF.pusf_GetNumberOfWeeks(2024))
        Assert.Equal(53, TF.pusf_GetNumberOfWeeks(2026))
        Assert.Equal(52, TF.pusf_GetNumberOfWeeks(2028))
        ' 1 January 2021 is a Friday, so it still belongs to week 53 of 2020, and week 1 starts on
        ' Monday 4 January.
        Assert.Equal(53, TF.pusf_GetWeekNumber(#1/1/2021#))
        Assert.Equal(1, TF.pusf_GetWeekNumber(#1/4/2021#))
        Assert.Equal(#1/4/2021#, TF.pusf_GetFirstDayOfWeek(1, 2021))
        ' 2026 starts on a Thursday, so its week 1 begins on Monday 29 December 2025.
        Assert.Equal(#12/29/2025#, TF.pusf_GetFirstDayOfWeek(1, 2026))
        Assert.Equal(#12/29/2025#, TF.pusf_get_startdate_from_calendarWeek(1, 2026))
        ' Week 1 of 2024 starts on Monday 1 January, and nine weeks later is 4 March.
        Assert.Equal(#3/4/2024#, TF.pusf_get_startdate_from_calendarWeek(10, 2024))
        Assert.Equal("So", TF.pusf_get_short_dayname(#3/31/2024#))
        Assert.Equal("Mo", TF.pusf_get_short_dayname(#4/1/2024#))
    End Sub
End Class
