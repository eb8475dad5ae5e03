Imports System.Runtime.CompilerServices
Imports TF = ixledor.global.timetracking_functions
Imports TT = ixledor.global.data.timetracking

''' <summary>
''' Test data of area I, stored as the ERP's screens store it: employees, shift rows, bookings,
''' overtime rows and year values.
''' </summary>
Friend Module AreaIData
    ''' <summary>INSERT of name/value pairs into table; a later pair overrides an earlier one.</summary>
    <Extension>
    Sub InsertRow(db As DatabaseFixture, table As String, ParamArray nv As Object())
        ' The dictionary ignores case, so "Id" and "id" name one column; assigning an existing key
        ' replaces its value but keeps its first spelling and place. Keys and Values enumerate in
        ' the same order, which pairs the i-th column with the i-th value.
        Dim row As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        ' Pairs are read as name, value; an odd number of arguments makes nv(i + 1) throw
        ' IndexOutOfRangeException.
        For i = 0 To nv.Length - 1 Step 2
            row(CStr(nv(i))) = nv(i + 1)
        Next
        ' Column names are bracketed and the table name is concatenated as given; each value goes
        ' as a parameter named @p0, @p1 and so on, in column order.
        db.Sql("INSERT INTO " & table & " ([" & String.Join("],[", row.Keys) & "]) VALUES (" &
               String.Join(",", row.Keys.Select(Function(k, i) "@p" & i)) & ")", row.Values.ToArray)
    End Sub

    ''' <summary>An active employee flagged for every statistic; 28 days of holiday, 8 hours a day.</summary>
    <Extension>
    Function StoreEmployee(db As DatabaseFixture, name As String, ParamArray extra As Object()) As Guid
        Dim id = Guid.NewGuid
        ' Random.Next excludes its upper bound, so Number lies in 10000 to 99998.
        Dim nv As New List(Of Object) From {"id", id, "Number", New Random().Next(10000, 99999), "Name", name, "Firstname", "Eva",
            "Entry_date", #1/1/2000#, "Inactive", False, "Id_client", DatabaseFixture.id_client, "Id_location", DatabaseFixture.id_location,
            "Vacacion_per_year", 28D, "Regular_worktime_day", 8D, "Regular_worktime_week", 40D}
        ' Each of the seven Statistic_ flags is added as a name/value pair set to True.
        For Each flag In {"vacacion_year", "vacacion_percent_holidayclaim", "sick_year", "overtime", "confrontation", "lzk", "timebooking_overview"}
            nv.AddRange({"Statistic_" & flag, True})
        Next
        ' The extra pairs come after the defaults, so a caller's pair replaces a default through
        ' InsertRow's override rule.
        db.InsertRow("tbl_md_employee", nv.Concat(extra).ToArray)
        Return id
    End Function

    ''' <summary>A shift-plan day of an employee (values in days, No_Holiday_Reduction 0 as saved).</summary>
    <Extension>
    Sub StoreShift(db As DatabaseFixture, emp As Guid, day As Date, ParamArray values As Object())
        ' Because the caller's values follow the defaults, passing "No_Holiday_Reduction", True
        ' replaces the False, as I4 and I6 do.
        db.InsertRow("tbl_td_shiftshedule", {"Id", Guid.NewGuid, "Id_employee", emp, "Date", day, "No_Holiday_Reduction", False}.Concat(values).ToArray)
    End Sub

    ''' <summary>
    ''' Stores one time-booking row; the values are name/value pairs whose time names are given in
    ''' minutes.
    ''' </summary>
    <Extension>
    Sub StoreBooking(db As DatabaseFixture, emp As Guid, day As Date, ParamArray values As Object())
        Dim nv As New List(Of Object) From {"Id", Guid.NewGuid, "Id_employee", emp, "Date", day}
        For i = 0 To values.Length - 1 Step 2
            ' Times are given in minutes and stored with their hours, as the calculation stores them.
            Dim name = CStr(values(i)), v = values(i + 1)
            Select Case name
                Case "Work"
                    ' For example, 540 gives Working_time 540, Work_minute 540 and Work 9.
                    nv.AddRange({"Working_time", v, "Work_minute", v, name, v / 60D})
                ' For example, Sick 240 gives Sick_minute 240 and Sick 4.
                Case "Holiday", "Sick", "School", "Education", "Other", "Shorttime", "Overtime"
                    nv.AddRange({name & "_minute", v, name, v / 60D})
                ' These two names keep their hours in a column with a _decimal suffix instead of
                ' the plain name.
                Case "Work_overtime", "Target_Time"
                    nv.AddRange({name & "_minute", v, name & "_decimal", v / 60D})
                ' The minutes stay in Worktime_summary itself; the hours go into
                ' Worktime_Summary_Decimal.
                Case "Worktime_summary"
                    nv.AddRange({name, v, "Worktime_Summary_Decimal", v / 60D})
                ' Any other name is stored unchanged, without a minute or hour conversion.
                Case Else
                    nv.AddRange({name, v})
            End Select
        Next
        db.InsertRow("tbl_td_time_bookings", nv.ToArray)
    End Sub

    <Extension>
    Sub StoreYearWorth(db As DatabaseFixture, emp As Guid, year As Integer, month As Integer, holiday As Decimal, rest As Decimal, lzk As Decimal)
        ' Holiday is the year's claim in days, Rest_holiday the carried days and Lzk the carried
        ' overtime hours.
        db.InsertRow("tbl_md_employee_yearworth", "Id", Guid.NewGuid, "Id_employee", emp, "Year", year, "Month", month, "Holiday", holiday, "Rest_holiday", rest, "Lzk", lzk)
    End Sub

    ''' <summary>An overtime row: type 0 manual, 1 booked, 2 payout.</summary>
    <Extension>
    Sub StoreOvertime(db As DatabaseFixture, emp As Guid, day As Date, type As Integer, worth As Decimal, Optional locked As Boolean = False)
        db.InsertRow("tbl_td_overtime", "ID", Guid.NewGuid, "ID_Employee", emp, "Bookingdate", day, "Bookingtype", type, "Bookingworth", worth, "Locked", locked)
    End Sub

    Function TimecalculationConfig(Optional autobooking As Boolean = False) As TT.cls_timecalculation_configuration
        ' Only Autobooking_overtime is set; every other setting keeps the configuration's
        ' defaults.
        Return New TT.cls_timecalculation_configuration With {.Autobooking_overtime = autobooking}
    End Function
End Module

''' <summary>
''' Area I: balances (overtime, holiday, sick, year values) and the LZK statement, against the
''' stand-in database.
''' </summary>
<Collection("database")>
Public Class BalanceTests
    Private ReadOnly db As DatabaseFixture

    Public Sub New(fixture As DatabaseFixture)
        ' xUnit builds a new instance for each test, so this runs before every test.
        UseGermanCulture()
        db = fixture
    End Sub

    <Fact>
    Public Sub I2_shift_values_from_id_string()
        ' A unique Type keeps pusf_Fill_List_ValueWorth to the two rows inserted here, even though
        ' the database is shared.
        Dim type = "I2_" & Guid.NewGuid.ToString("N")
        Dim early = Guid.NewGuid, leave = Guid.NewGuid
        db.InsertRow("tbl_sys_values", "Id", early, "Id_client", DatabaseFixture.id_client, "Id_location", DatabaseFixture.id_location, "Type", type, "Name", "Früh", "Rating", 2D, "Shiftshedule_Type", 0)
        db.InsertRow("tbl_sys_values", "Id", leave, "Id_client", DatabaseFixture.id_client, "Id_location", DatabaseFixture.id_location, "Type", type, "Name", "Urlaub", "Rating", 1D, "Shiftshedule_Type", 1)
        Dim ids = early.ToString & ";" & leave.ToString
        Assert.Equal({"Früh", "Urlaub"}, TF.pusf_get_shiftshedule_worth_from_idString(ids, False).Select(Function(v) v.Name))
        ' With True, only the entry of Shiftshedule_Type 0 is expected.
        Assert.Equal({"Früh"}, TF.pusf_get_shiftshedule_worth_from_idString(ids, True).Select(Function(v) v.Name))
        ' When the filter leaves nothing, the expected result is Nothing, not an empty list.
        Assert.Null(TF.pusf_get_shiftshedule_worth_from_idString(leave.ToString, True))
        Assert.Null(TF.pusf_get_shiftshedule_worth_from_idString("", False))
        ' Surrounding spaces and the empty part between ";;" are expected to be dropped.
        Assert.Equal({early, leave}, TF.pusf_Split_Shiftshedulevalue_to_Guid(" " & early.ToString & " ;;" & leave.ToString))
        Assert.Empty(TF.pusf_Split_Shiftshedulevalue_to_Guid(Nothing))
        ' The expected order reverses both insertion and name order: Urlaub with Rating 1 comes
        ' before Früh with Rating 2.
        Assert.Equal({"Urlaub", "Früh"}, TF.pusf_Fill_List_ValueWorth(type).Select(Function(v) v.Name))
    End Sub

    <Fact>
    Public Sub I3_overtime_balance()
        Dim e = db.StoreEmployee("I3")
        ' The 2018 value of 50 appears in none of the sums, so the expected totals take the start
        ' value from the 2019 row.
        db.StoreYearWorth(e, 2018, 1, 0, 0, 50)
        db.StoreYearWorth(e, 2019, 1, 28, 0, 10)
        db.StoreOvertime(e, #3/10/2019#, 1, 5)
        db.StoreOvertime(e, #5/10/2019#, 2, 2)
        ' The locked row of 100 and the 2018 row of 9 below are left out of every expected sum.
        db.StoreOvertime(e, #5/11/2019#, 1, 100, locked:=True)
        db.StoreOvertime(e, #8/10/2019#, 0, 7)
        db.StoreOvertime(e, #8/10/2018#, 1, 9)
        db.StoreShift(e, #3/12/2019#, "Overtime_Minute", 90)
        ' 10 + 5 + 7 - 2; up to 30 June 10 + 5 - 2, less 90 shift minutes when they are booked automatically.
        Assert.Equal(20D, TF.pusf_get_current_overtime_planning(e))
        Assert.Equal(13D, TF.pusf_get_current_overtime_to_enddate(e, #6/30/2019#, TimecalculationConfig()))
        ' The 90 shift minutes are 1.5 hours: 13 - 1.5 = 11.5.
        Assert.Equal(11.5D, TF.pusf_get_current_overtime_to_enddate(e, #6/30/2019#, TimecalculationConfig(True)))
        ' With only a year, the expected value is the 2019 start value of 10.
        Assert.Equal(10D, TF.pusf_get_current_overtime_to_enddate(e, 2019))
        ' An employee without any rows is expected to have a balance of 0.
        Assert.Equal(0D, TF.pusf_get_current_overtime_planning(Guid.NewGuid))
    End Sub

    <Fact>
    Public Sub I4_holiday_balance_claim_and_count()
        Dim e = db.StoreEmployee("I4")
        db.StoreYearWorth(e, 2019, 1, 28, 5, 0)
        db.StoreShift(e, #1/15/2019#, "Holiday", 1D)
        db.StoreShift(e, #3/11/2019#, "Holiday", 1D)
        db.StoreShift(e, #3/12/2019#, "Holiday", 0.5D)
        db.StoreShift(e, #3/13/2019#, "Holiday", 1D, "No_Holiday_Reduction", True)
        db.StoreShift(e, #5/6/2019#, "Holiday", 2D)
        ' 33 days for 2019; taken: January 1, March 1.5 (one day does not reduce), May 2.
        Assert.Equal(28.5D, TF.pusf_get_current_holiday_planning(e))
        ' To 31 March: 33 - 1 - 1.5 = 30.5.
        Assert.Equal(30.5D, TF.pusf_get_current_holiday_to_enddate(e, #3/31/2019#))
        ' Only March counts here: 33 - 1.5 = 31.5.
        Assert.Equal(31.5D, TF.pusf_get_current_holiday_from_to_date(e, #3/1/2019#, #3/31/2019#))
        Assert.Equal(33D, TF.pusf_get_holidayclaim(2019, e))
        ' Without a 2018 year row, the claim is 0.
        Assert.Equal(0D, TF.pusf_get_holidayclaim(2018, e))
        ' 1 + 1.5 + 2 = 4.5; the day of 13 March does not count.
        Assert.Equal(4.5D, TF.pusf_get_vacacion_count(2019, e))
        Assert.Equal(1.5D, TF.pusf_get_vacacion_count(#3/1/2019#, #3/31/2019#, e))
        Assert.Equal(1.5D, TF.pusf_get_vacacion_count(3, 2019, e))
        Assert.Equal(0D, TF.pusf_get_vacacion_count(2, 2019, e))
    End Sub

    <Fact>
    Public Sub I5_sick_count()
        Dim e = db.StoreEmployee("I5")
        db.StoreShift(e, #2/5/2019#, "Sick", 1D)
        db.StoreBooking(e, #2/5/2019#, "Sick", 480, "Worktime_summary", 480)
        db.StoreShift(e, #2/6/2019#, "Sick", 1D)
        ' 240 of 480 minutes is half a day, so the year count is 1 + 0.5 = 1.5.
        db.StoreBooking(e, #2/6/2019#, "Sick", 240, "Worktime_summary", 480)
        db.StoreShift(e, #3/1/2019#, "Sick", 1D)
        ' Past days count the booked share of the day; a day without booking does not count in the
        ' yearly figure, the date range counts planned days.
        Assert.Equal(1.5D, TF.pusf_get_sick_count(2019, e))
        ' February's two planned sick days count in full over a date range.
        Assert.Equal(2D, TF.pusf_get_sick_count(#2/1/2019#, #2/28/2019#, e))
        ' The unbooked 1 March counts here as well: 2 + 1 = 3.
        Assert.Equal(3D, TF.pusf_get_sick_count(#1/1/2019#, #12/31/2019#, e))
        ' A sick day planned ahead counts before any time booking exists.
        Dim planned = Date.Today.AddYears(1)
        db.StoreShift(e, planned, "Sick", 1D)
        Assert.Equal(1D, TF.pusf_get_sick_count(planned.Year, e))
        ' A single statistics row is expected, with Summary and Day_summary both 1.
        Assert.Equal({1D, 1D}, TT.statistic_sick.pusf_load_statistics_sick(planned.Year, e).Select(Function(r) {r.Summary, r.Day_summary}).Single)
    End Sub

    <Fact>
    Public Sub I6_year_rollover_carries_rest_holiday_and_overtime()
        Dim e = db.StoreEmployee("I6a")
        ' This employee has no year row for 1990, so the rollover is expected to carry nothing for
        ' them.
        Dim fresh = db.StoreEmployee("I6b")
        Try
            db.StoreYearWorth(e, 1990, 1, 30, 5, 10)
            db.StoreShift(e, #3/5/1990#, "Holiday", 1D)
            db.StoreShift(e, #7/9/1990#, "Holiday", 1.5D)
            db.StoreShift(e, #7/10/1990#, "Holiday", 1D, "No_Holiday_Reduction", True)
            db.StoreOvertime(e, #4/2/1990#, 1, 6)
            db.StoreOvertime(e, #9/3/1990#, 2, 2)
            db.StoreOvertime(e, #9/4/1990#, 1, 100, locked:=True)
            ' The rollover for 1990 writes the 1991 rows that are read back below.
            TF.puss_set_employee_yearworth(1990)
            Dim next_year = TF.pusf_get_yearworth(1991, e)
            ' Holiday 28 is the employee's Vacacion_per_year. Rest 30 + 5 - 1 - 1.5 = 32.5,
            ' without the No_Holiday_Reduction day. Lzk 10 + 6 - 2 = 14, without the locked 100.
            Assert.Equal({1, 28D, 32.5D, 14D}, {CDec(next_year.Month), next_year.Holiday, next_year.Rest_holiday, next_year.Lzk})
            next_year = TF.pusf_get_yearworth(1991, fresh)
            Assert.Equal({1, 28D, 0D, 0D}, {CDec(next_year.Month), next_year.Holiday, next_year.Rest_holiday, next_year.Lzk})
        Finally
            ' The rollover writes a 1991 row for every active employee of the shared database.
            db.Sql("DELETE FROM tbl_md_employee_yearworth WHERE [Year] = 1991")
        End Try
    End Sub

    <Fact>
    Public Sub I7_year_values_row_of_the_latest_month()
        Dim e = db.StoreEmployee("I7")
        db.StoreYearWorth(e, 2019, 1, 28, 5, 10)
        db.StoreYearWorth(e, 2019, 7, 28, 3, 12)
        Dim yw = TF.pusf_get_yearworth(2019, e)
        ' The July row wins over the January row of the same year.
        Assert.Equal({7, 28D, 3D, 12D}, {CDec(yw.Month), yw.Holiday, yw.Rest_holiday, yw.Lzk})
        Assert.Null(TF.pusf_get_yearworth(2018, e))
    End Sub

    <Fact>
    Public Sub I8_lzk_statement_and_quarterly_interest()
        Dim e = db.StoreEmployee("I8")
        db.StoreYearWorth(e, 2019, 1, 28, 0, 10)
        db.StoreShift(e, #3/4/2019#, "Work", 1D)
        ' 540 minutes worked are 9 hours against a target of 8, which leaves 90 minutes, or 1.5
        ' hours, of overtime.
        db.StoreBooking(e, #3/4/2019#, "Work", 540, "Target_Time", 480, "Work_overtime", 90, "Worktime_summary", 480)
        db.StoreOvertime(e, #3/15/2019#, 0, 2)
        db.StoreOvertime(e, #3/20/2019#, 2, 3)
        Dim lzk = TT.LZK_Week.pusf_get_lzk_week_employee(e, 2019, TimecalculationConfig())
        Assert.Equal(10D, lzk.Lzk_previous_year)
        ' Monday 4 March 2019 lies in calendar week 10.
        Dim week10 = lzk.lst_lzk_week.Single(Function(w) w.Calendar_week = 10)
        Assert.Equal({9D, 9D, 1.5D, 8D}, {week10.Monday, week10.Hour_week, week10.Lzk_week, week10.Week_duty_time})
        ' Week 9 (25.2.-3.3.) is split at the month end; week 13 closes March and the quarter.
        Assert.Equal({#2/25/2019#, #2/28/2019#, #3/1/2019#, #3/3/2019#}, lzk.lst_lzk_week.Where(Function(w) w.Calendar_week = 9).SelectMany(Function(w) {w.Date_from, w.Date_to}))
        ' The month-closing entry is the one with Monthworth set, here for March.
        Dim march = lzk.lst_lzk_week.Single(Function(w) w.Monthworth AndAlso w.Month = 3)
        Assert.Equal({#3/25/2019#, #3/31/2019#}, {march.Date_from, march.Date_to})
        Assert.True(march.Quarter)
        ' March: 1.5 hours overtime, 2 entered by hand, 3 paid out: balance 10.5, a tenth as interest.
        Assert.Equal({9D, 1.5D, -1D, 10.5D, 1.05D}, {march.Hour_month, march.Lzk_month, march.Ue_month, march.Lzk_time_summary, march.Quarterly_interest})
        Dim interest = TT.LZK_Interest.pusf_fill_list_lzk_interest(1, 2019, TimecalculationConfig()).Single(Function(i) i.Id_employee = e)
        ' 1.05 rounded to one decimal is expected to become 1.1, so halves round away from zero,
        ' not to the even digit.
        Assert.Equal({1.05D, 1.1D}, {interest.Interest, interest.Interest_roundet})
        ' The whole-year list is expected to carry the same previous-year value of 10 for this
        ' employee.
        Assert.Equal(10D, TT.LZK_Week.pusf_fill_lzk_week_list(2019, TimecalculationConfig()).Single(Function(l) l.Id_employee = e).Lzk_previous_year)
    End Sub
End Class
