Imports TT = ixledor.global.data.timetracking
Imports SP = ixledor.global.data.timetracking.cls_shiftshedule_worth_statistics_percent

''' <summary>
''' Area I: statistics, previews and listings, each checked against figures worked out by hand from
''' the data stored for two employees over 2018.
''' </summary>
<Collection("database")>
Public Class StatisticsTests
    Private ReadOnly db As DatabaseFixture

    Public Sub New(fixture As DatabaseFixture)
        ' The asserted month and day names, such as "Februar", "Mai" and "Mo", depend on the
        ' German culture set here.
        UseGermanCulture()
        db = fixture
    End Sub

    ''' <summary>
    ''' A: 10 days left from 2017, 28 for 2018, lzk 10; holiday 1.5 in March and 2 on 1 August;
    ''' sick 1 and 0.5 days in February; 1.5 h overtime on 12 February, 3 h paid out in March, 2 h
    ''' entered by hand in April; short time 0.5 and 1 day in February.
    ''' B: 30 days for 2018, lzk -2; holiday 2 days in February; sick 1 day in February; 1.5 h
    ''' entered by hand in January; short time 1 day in March.
    ''' </summary>
    Private Function Staff(tag As String) As (a As Guid, b As Guid)
        ' Creates both employees with the data described above. The tag keeps each test's
        ' employees apart in the shared database.
        Dim a = db.StoreEmployee(tag & "A"), b = db.StoreEmployee(tag & "B")
        ' Two 2017 holidays against the 2017 year values leave the 10 days that A carries into
        ' 2018.
        db.StoreYearWorth(a, 2017, 1, 12, 0, 0)
        db.StoreShift(a, #6/6/2017#, "Holiday", 1D)
        db.StoreShift(a, #6/7/2017#, "Holiday", 1D)
        ' Per the summary, 28 is A's 2018 claim and the last value is A's lzk of 10.
        db.StoreYearWorth(a, 2018, 1, 28, 10, 10)
        db.StoreShift(a, #3/5/2018#, "Holiday", 1D)
        db.StoreShift(a, #3/6/2018#, "Holiday", 0.5D)
        db.StoreShift(a, #8/1/2018#, "Holiday", 2D)
        For Each d In {#2/5/2018#, #2/6/2018#}
            db.StoreShift(a, d, "Sick", 1D)
            ' Sick bookings of 480 and 240 minutes against a 480-minute worktime give shares of 1
            ' and 0.5, which total 1.5 sick days.
            db.StoreBooking(a, d, "Sick", If(d.Day = 5, 480, 240), "Worktime_summary", 480)
        Next
        db.StoreShift(a, #2/12/2018#, "Work", 1D)
        ' 540 minutes worked against a 480-minute target gives the 90 minutes, or 1.5 h, of
        ' overtime.
        db.StoreBooking(a, #2/12/2018#, "Work", 540, "Work_overtime", 90, "Target_Time", 480, "Worktime_summary", 480)
        ' The three overtime entries match the summary in order: 1.5 h booked, 3 h paid out and 2
        ' h entered by hand.
        db.StoreOvertime(a, #2/12/2018#, 1, 1.5D)
        db.StoreOvertime(a, #3/20/2018#, 2, 3)
        db.StoreOvertime(a, #4/10/2018#, 0, 2)
        db.StoreShift(a, #2/13/2018#, "Shorttime", 0.5D, "Shorttime_Minute", 240)
        db.StoreShift(a, #2/14/2018#, "Shorttime", 1D, "Shorttime_Minute", 480)
        db.StoreYearWorth(b, 2018, 1, 30, 0, -2)
        db.StoreShift(b, #2/1/2018#, "Holiday", 1D)
        db.StoreShift(b, #2/2/2018#, "Holiday", 1D)
        db.StoreShift(b, #2/7/2018#, "Sick", 1D)
        db.StoreBooking(b, #2/7/2018#, "Sick", 480, "Worktime_summary", 480)
        db.StoreOvertime(b, #1/10/2018#, 0, 1.5D)
        db.StoreShift(b, #3/1/2018#, "Shorttime", 1D, "Shorttime_Minute", 480)
        Return (a, b)
    End Function

    Private Shared Function Two(Of T)(lst As IEnumerable(Of T), id As Func(Of T, Guid), s As (a As Guid, b As Guid)) As List(Of T)
        ' Returns the rows for a and b in that order. Single fails if either employee is missing
        ' or appears twice.
        Return {lst.Single(Function(x) id(x) = s.a), lst.Single(Function(x) id(x) = s.b)}.ToList
    End Function

    <Fact>
    Public Sub I9_vacation_statistic_with_summaries()
        Dim s = Staff("I9")
        ' This holiday is marked as not reducing the claim. The asserted March total stays 1.5 (1
        ' + 0.5), so the 7 March day is left out.
        db.StoreShift(s.a, #3/7/2018#, "Holiday", 1D, "No_Holiday_Reduction", True)
        Dim rows = Two(TT.Statistic_Holiday.pusf_load_statistics_holiday(2018, Guid.Empty), Function(r) r.Id_Employee, s)
        Dim a = rows(0), b = rows(1)
        ' A: claim 28 plus 10 left gives 38. Taken is 1.5 + 2 = 3.5, so 38 - 3.5 = 34.5 remains.
        Assert.Equal({1.5D, 2D, 28D, 10D, 38D, 3.5D, 34.5D}, {a.March, a.August, a.Holiday_claim, a.Holiday_rest, a.Holiday_summary, a.Summary, a.Holiday_remaining})
        Assert.Equal({2D, 30D, 28D}, {b.February, b.Holiday_summary, b.Holiday_remaining})
        For Each total In {TT.Statistic_Holiday.pusf_load_statistic_holiday_summary(rows).Single, TT.Statistic_Holiday.pusf_load_statistic_holiday_only_summary(rows)}
            Assert.Equal("Gesamt: ", total.Employee_name)
            ' Both summary functions must give the same totals over A and B. Claim 28 + 30 = 58,
            ' summary 38 + 30 = 68, taken 3.5 + 2 = 5.5, remaining 34.5 + 28 = 62.5.
            Assert.Equal({2D, 1.5D, 2D, 58D, 10D, 68D, 5.5D, 62.5D}, {total.February, total.March, total.August, total.Holiday_claim, total.Holiday_rest, total.Holiday_summary, total.Summary, total.Holiday_remaining})
        Next
    End Sub

    <Fact>
    Public Sub I9_vacation_statistic_by_employee_and_report()
        Dim s = (a:=db.StoreEmployee("I9rA"), b:=db.StoreEmployee("I9rB"))
        Dim report = Guid.NewGuid
        db.InsertRow("tbl_md_employee_reports", "id_employee", s.b, "id_report", report)
        Dim left = db.StoreEmployee("I9x", "Exit_date", #12/31/2017#)
        ' Passing an employee id restricts the statistic to that employee.
        Assert.Equal({s.a}, TT.Statistic_Holiday.pusf_load_statistics_holiday(2018, s.a).Select(Function(r) r.Id_Employee))
        ' This overload filters by report membership, so only the linked b is returned.
        Assert.Equal({s.b}, TT.Statistic_Holiday.pusf_load_statistics_holiday(2018, True, report).Select(Function(r) r.Id_Employee))
        Dim all = TT.Statistic_Holiday.pusf_load_statistics_holiday(2018).Select(Function(r) r.Id_Employee).ToList
        Assert.Contains(s.a, all)
        ' The year-only overload leaves out an employee who left on 31 December 2017.
        Assert.DoesNotContain(left, all)
    End Sub

    <Fact>
    Public Sub I10_sick_statistic_with_summary()
        Dim s = Staff("I10")
        Dim rows = Two(TT.statistic_sick.pusf_load_statistics_sick(2018, Guid.Empty), Function(r) r.Id_employee, s)
        Dim a = rows(0), b = rows(1)
        ' Booked sick hours as shares of the day's worktime; February 2018 has 20 workdays.
        Assert.Equal({1.5D, 2D, 20D, 1.5D, 2D}, {a.February, a.Day_february, a.Workday_february, a.Summary, a.Day_summary})
        ' B's single sick booking covers its full worktime, so it counts as one day.
        Assert.Equal({1D, 1D}, {b.February, b.Summary})
        Assert.Equal({s.b}, TT.statistic_sick.pusf_load_statistics_sick(2018, s.b).Select(Function(r) r.Id_employee))
        Dim total = DirectCast(TT.statistic_sick.pusf_load_statistic_sick_summary(rows), List(Of TT.statistic_sick)).Single
        ' February total: A's 1.5 plus B's 1 gives 2.5.
        Assert.Equal({2.5D, 2.5D}, {total.February, total.Summary})
        Assert.Contains(TT.statistic_sick.pusf_load_statistics_sick(2018), Function(r) r.Id_employee = s.a)
    End Sub

    <Fact>
    Public Sub I11_overtime_statistic_both_ways_with_summary()
        Dim s = Staff("I11")
        ' Month-end balances: A 10, 11.5, 8.5, then 10.5; B -2 at the start, -0.5 from January on.
        Dim rows = Two(TT.cls_statistic_overtime.pusf_fill_statistic_overtime(DatabaseFixture.id_client, DatabaseFixture.id_location, 2018, Guid.Empty, TimecalculationConfig()), Function(r) r.Id_employee, s)
        Dim rows2 = Two(TT.cls_statistic_overtime.pusf_fill_statistic_overtime2(DatabaseFixture.id_client, DatabaseFixture.id_location, 2018, Guid.Empty, TimecalculationConfig(), _overtime:=True), Function(r) r.Id_employee, s)
        For Each r In {rows, rows2}
            ' A's February change of +1.5 comes from the booked overtime. March's -3 is the
            ' payout. April brings the balance back up to 10.5 through the 2 hours entered by
            ' hand.
            Assert.Equal({10D, 10D, 11.5D, 8.5D, 10.5D, 10.5D, 1.5D, -3D}, {r(0).Start_of_year, r(0).January, r(0).February, r(0).March, r(0).April, r(0).December, r(0).February_change, r(0).March_change})
            ' B goes from -2 to -0.5 through the 1.5 hours entered by hand in January.
            Assert.Equal({-2D, -0.5D, 1.5D, -0.5D}, {r(1).Start_of_year, r(1).January, r(1).January_change, r(1).December})
            For Each total In {TT.cls_statistic_overtime.pusf_fill_statistic_overtime_summary(r).Single, TT.cls_statistic_comparison.pusf_fill_statistic_overtime_summary(r).Single}
                ' Both summary functions add the two employees month by month. Start 10 - 2 = 8,
                ' January 10 - 0.5 = 9.5, February 11.5 - 0.5 = 11, December 10.5 - 0.5 = 10.
                Assert.Equal({8D, 9.5D, 11D, 10D, 1.5D, 2D}, {total.Start_of_year, total.January, total.February, total.December, total.January_change, total.April_change})
            Next
        Next
        ' Without the hand entries and payouts, only the booked overtime changes the balance.
        Dim plain = TT.cls_statistic_overtime.pusf_fill_statistic_overtime2(DatabaseFixture.id_client, DatabaseFixture.id_location, 2018, s.a, TimecalculationConfig())
        ' Only the 1.5 booked hours move A's balance from 10 to 11.5, and it stays there through
        ' December.
        Assert.Equal({11.5D, 11.5D}, {plain.Single.February, plain.Single.December})
    End Sub

    <Fact>
    Public Sub I12_year_comparison()
        Dim s = Staff("I12")
        ' Gives A a second start value, which is read back as year_overtime2_before 3.
        db.Sql("UPDATE tbl_md_employee_yearworth SET lzk2 = 3 WHERE id_employee = @p0", s.a)
        db.InsertRow("tbl_td_employee_lzk", "Id", Guid.NewGuid, "IdEmployee", s.a, "DateTime", #5/2/2018#, "TimeBooking", 4D)
        db.InsertRow("tbl_td_employee_lzk", "Id", Guid.NewGuid, "IdEmployee", s.b, "DateTime", #6/15/2018 8:00#, "TimeBooking", 2D)
        ' The cut-off is 15 June 2018 at 10:00.
        Dim rows = Two(TT.cls_statistic_comparison.pusf_fill_statistic_comparison(DatabaseFixture.id_client, DatabaseFixture.id_location, #6/15/2018 10:00#, 2018, Guid.Empty, TimecalculationConfig()), Function(r) r.Id_employee, s)
        Dim a = rows(0), b = rows(1)
        ' As of 15 June: 1.5 days taken, 2 planned; overtime 1.5 booked + 2 by hand - 3 paid out.
        Assert.Equal({1.5D, 2D, 28D, 10D, 10D, 3D, 0.5D, 4D, 1.5D}, {a.year_taken_holiday, a.year_planned_holiday, a.year_holiday_claim, a.year_remaining_holiday,
                     a.year_overtime_before, a.year_overtime2_before, a.year_overtime, a.year_overtime2, a.year_sick})
        ' For B: 2 February holidays, nothing planned, the lzk of -2 as the start value, 1.5
        ' overtime hours entered by hand and 1 sick day.
        Assert.Equal({2D, 0D, 30D, -2D, 1.5D, 1D}, {b.year_taken_holiday, b.year_planned_holiday, b.year_holiday_claim, b.year_overtime_before, b.year_overtime, b.year_sick})
        ' An entry on the end day counts whatever its time of day.
        Assert.Equal(2D, b.year_overtime2)
    End Sub

    <Fact>
    Public Sub I13_yearly_absence_shares_with_summary()
        Dim s = Staff("I13")
        Dim rows = Two(SP.pusf_fill_shiftshedule_sick_statistics(2018, Guid.Empty), Function(r) r.Id_employee, s)
        Dim a = rows(0), b = rows(1)
        ' February 2018 has 20 workdays: A 1.5 sick days (7.5 %), B 1 (5 %).
        Assert.Equal({1.5D, 20D, 7.5D, 1.5D}, {a.February, a.February_workday_count, a.February_procent, a.Year})
        ' Last_day is the latest day of the counted type, here A's second sick day.
        Assert.Equal(#2/6/2018#, a.Last_day.Value)
        Assert.Equal({1D, 5D}, {b.February, b.February_procent})
        Dim total = DirectCast(SP.pusf_fill_shiftshedule_sick_statistics_summary(rows), List(Of SP)).Single
        ' The summary adds the workday counts (20 + 20 = 40) and takes the percentage from the
        ' totals: 2.5 / 40 = 6.25 %.
        Assert.Equal({2.5D, 40D, 6.25D, 2.5D}, {total.February, total.February_workday_count, total.February_procent, total.Year})
        ' Asking for the holiday type instead of the default counts A's holidays: 1.5 in March and
        ' 2 in August, 3.5 for the year.
        Dim holiday = SP.pusf_fill_shiftshedule_sick_statistics(2018, s.a, SP.shifttype.holiday).Single
        Assert.Equal({1.5D, 2D, 3.5D}, {holiday.March, holiday.August, holiday.Year})
        Assert.Equal(#8/1/2018#, holiday.Last_day.Value)
    End Sub

    <Fact>
    Public Sub I14_short_time_statistic()
        Dim s = Staff("I14")
        Dim rows = Two(SP.pusf_fill_shiftshedule_shorttime_statistics(2018, Guid.Empty, SP.shifttype.shorttime), Function(r) r.Id_employee, s)
        ' 1.5 short-time days of 20 workdays in February: the workday count stays 20.
        Assert.Equal({1.5D, 20D, 7.5D, 1.5D}, {rows(0).February, rows(0).February_workday_count, rows(0).February_procent, rows(0).Year})
        ' The last short-time day is 14 February, after the half day on the 13th.
        Assert.Equal(#2/14/2018#, rows(0).Last_day.Value)
        ' B's one short-time day is in March.
        Assert.Equal({1D, 1D}, {rows(1).March, rows(1).Year})
        ' The year's workdays are the same whichever type is counted.
        Assert.Equal(rows(1).Year_workday_count, SP.pusf_fill_shiftshedule_shorttime_statistics(2018, s.b).Single.Year_workday_count)
    End Sub

    <Fact>
    Public Sub I15_remaining_holiday_per_month()
        Dim s = Staff("I15")
        Dim rows = Two(TT.cls_statistic_holiday_percent_from_claim.pusf_fill_statistic_holiday_percent_from_claim(2018, Guid.Empty), Function(r) r.Id_employee, s)
        Dim a = rows(0), b = rows(1)
        ' A: 10 left at the end of 2017, then 38 for 2018 less what was taken up to each month end.
        Assert.Equal({10D, 38D, 38D, 36.5D, 36.5D, 34.5D, 34.5D}, {a.Start, a.January, a.February, a.March, a.July, a.August, a.December})
        ' B has nothing left from 2017. January starts at the 30-day claim, and February drops to
        ' 28 after two holidays.
        Assert.Equal({0D, 30D, 28D, 28D}, {b.Start, b.January, b.February, b.December})
    End Sub

    <Fact>
    Public Sub I16_holiday_percentage_of_the_claim_with_summary()
        Dim s = Staff("I16")
        Dim rows = Two(TT.Statistic_Holiday_Percent_HolidayClaim.pusf_Fill_Statistic_Holiday_Percent_HolidayClaim_List(2018, Guid.Empty), Function(r) r.Id_employee, s)
        Dim a = rows(0), b = rows(1)
        ' The base is the holiday left on 31 December 2017: 10 days for A, none for B.
        Assert.Equal({10D, 1.5D, 15D, 2D, 20D, 3.5D, 35D}, {a.Startworth, a.March, a.March_percent, a.August, a.August_percent, a.Summary, a.Summary_percent})
        ' With a base of 0, B's percentage comes out as 0 and not as a division error.
        Assert.Equal({0D, 2D, 0D, 2D}, {b.Startworth, b.February, b.February_percent, b.Summary})
        Dim total = TT.Statistic_Holiday_Percent_HolidayClaim.pusf_Fill_Statistic_Holiday_Percent_HolidayClaim_List_Summary(rows).Single
        ' The total takes its percentages from the summed base of 10. February 2 / 10 = 20 %,
        ' March 1.5 / 10 = 15 %, and 5.5 / 10 = 55 % overall.
        Assert.Equal({10D, 20D, 15D, 5.5D, 55D}, {total.Startworth, total.February_percent, total.March_percent, total.Summary, total.Summary_percent})
    End Sub

    <Fact>
    Public Sub I17_confrontation_of_holiday_overtime_and_sick()
        Dim s = Staff("I17")
        Dim group = Guid.NewGuid
        db.InsertRow("tbl_sys_values", "Id", group, "Id_client", DatabaseFixture.id_client, "Id_location", DatabaseFixture.id_location, "Type", "I17", "Name", "Montage")
        ' Links A to the "Montage" group from 2017 on, so it is valid throughout 2018. The
        ' department shown comes from that group.
        db.InsertRow("tbl_md_employee_shiftshedulegroup", "Id", Guid.NewGuid, "Id_employee", s.a, "Id_group", group, "Change_date", #1/1/2017#)
        Dim c = db.StoreEmployee("I17C")
        Dim all = TT.Confrontation_Shiftworths.pusf_Fill_List_Confrontation_Shiftworths(2018, Guid.Empty, TimecalculationConfig())
        Dim rows = Two(all, Function(r) r.Id_employee, s)
        Dim a = rows(0), b = rows(1)
        ' C has no year values for 2018: no claim, nothing taken.
        Assert.Equal(0D, all.Single(Function(r) r.Id_employee = c).Holiday)
        Assert.Equal("Montage", a.Employee_department)
        ' A's remaining holiday is 38 - 3.5 = 34.5, the overtime is the year-end 10.5, and the
        ' sick days are 1.5.
        Assert.Equal({34.5D, 10.5D, 1.5D}, {a.Holiday, a.Overtime, a.Sick})
        Assert.Null(b.Employee_department)
        ' The display name is built as name, first name and employee number in brackets.
        Assert.Equal("I17B, Eva (" & b.Employee_number & ")", b.Employee_name)
        Assert.Equal({28D, -0.5D, 1D}, {b.Holiday, b.Overtime, b.Sick})
        Dim total = TT.Confrontation_Shiftworths.pusf_Fill_List_Confrontation_Shiftworths_Summary(rows).Single
        ' The totals add both employees: 34.5 + 28 = 62.5, 10.5 - 0.5 = 10, 1.5 + 1 = 2.5.
        Assert.Equal({62.5D, 10D, 2.5D}, {total.Holiday, total.Overtime, total.Sick})
    End Sub

    ''' <summary>A shift value of the client: type 0 work, 1 absence.</summary>
    Private Function Value(name As String, worth As String, color As String, Optional type As Integer = 0) As Guid
        Dim id = Guid.NewGuid
        ' Every value carries "X" as Worth2, which the colour grids show instead of Worth.
        db.InsertRow("tbl_sys_values", "Id", id, "Id_client", DatabaseFixture.id_client, "Id_location", DatabaseFixture.id_location, "Type", "Schicht",
               "Name", name, "Worth", worth, "Worth2", "X", "Color", color, "Shiftshedule_Type", type)
        Return id
    End Function

    <Fact>
    Public Sub I18_monthly_time_recording_preview()
        ' February 2016: 21 workdays of 8 hours on shift worktime; 2.5 hours carried from January.
        Dim a = db.StoreEmployee("I18A"), b = db.StoreEmployee("I18B")
        db.InsertRow("tbl_md_worktime_configuration", "Id", Guid.NewGuid, "Id_owner", a, "Worktime_shift", True)
        ' Stores a January balance of 2.5 hours, which is 150 minutes, as the carry-over into
        ' February.
        db.InsertRow("tbl_SD_LZK_Monat", "ID", Guid.NewGuid, "ID_tbl_SD_Mitarbeiter", a, "Jahr", 2016, "Monat", 1, "LZK_Gesamt", 2.5D)
        db.StoreShift(a, #2/1/2016#, "Work", 1D, "Value_GUID", Value("Früh", "F", "#FF0000").ToString)
        ' 7:00 to 15:45 is 525 minutes less a 15-minute pause, giving the 510 net minutes.
        db.StoreBooking(a, #2/1/2016#, "Work", 510, "Worktime_summary", 480, "Start", New TimeSpan(7, 0, 0), "End", New TimeSpan(15, 45, 0), "Pause", 15)
        db.StoreShift(a, #2/2/2016#, "Sick", 1D)
        db.StoreBooking(a, #2/2/2016#, "Sick", 480, "Worktime_summary", 480)
        db.StoreShift(b, #2/10/2016#, "Work", 1D)
        db.InsertRow("tbl_SD_LZK_Monat", "ID", Guid.NewGuid, "ID_tbl_SD_Mitarbeiter", b, "Jahr", 2016, "Monat", 1, "LZK_Gesamt", 1.5D)
        Dim rows = Two(TT.cls_timerecording_preview.pusf_load_timerecording_preview(2, 2016), Function(r) r.ID_Employee, (a, b))
        Dim p = rows(0)
        Assert.Equal({"Februar", "I18A Eva", "Testfirma"}, {p.Month, p.Employee_name, p.Clientname})
        Assert.Equal({2.5D, 1D, 8D}, {p.Takeover_lzk_previous_month, p.Sick_summary, p.Sick_in_month})
        Dim days = p.List_Timerecording_Preview_Day
        ' The day's type is the name of the shift value stored on it.
        Assert.Equal({"Mo", "Früh", "07:00", "15:45"}, {days(0).Day_name, days(0).Type, days(0).Start, days(0).End})
        ' Monday: 510 worked against 480; Tuesday sick: no target. Balance 2.5 h + 30 min.
        Assert.Equal({480, 510, 30, 180}, {days(0).Target_time_minute, days(0).Net_time_minute, days(0).Lzk_day_minute, days(0).Lzk_month_minute})
        ' The sick day has no target and adds nothing, so the balance stays at 150 + 30 = 180.
        Assert.Equal({0, 0, 180}, {days(1).Target_time_minute, days(1).Lzk_day_minute, days(1).Lzk_month_minute})
        Assert.Equal("Frei", days(1).Type)
        Assert.Equal(180, p.Lzk_end_of_month_minute)
        ' Month target 21 x 480 less the sick day; worked 510.
        Assert.Equal({9600, 510, -9090}, {p.Target_time_summary_minute, p.Working_time_summary_minute, p.Difference_summary_minute})
        ' B has a shift day but no booking: no days, the balance stays at the carry-over.
        Assert.Empty(rows(1).List_Timerecording_Preview_Day)
        ' B's carry-over of 1.5 hours gives 90 minutes.
        Assert.Equal(90, rows(1).Lzk_end_of_month_minute)
        ' A helper has no target: the balance adds the net time.
        days = TT.cls_timerecording_preview.pusf_load_timerecording_preview_day(a, #2/1/2016#, #2/29/2016#, 1D, True)
        ' Both days show 570 because the sick day on 2 February adds nothing to Monday's balance.
        Assert.Equal({570, 570}, days.Select(Function(d) d.Lzk_month_minute))
    End Sub

    <Fact>
    Public Sub I19_shift_plan_preview_grids()
        ' May 2015: 1 May is a Friday and a public holiday in Bavaria.
        Dim a = db.StoreEmployee("I19A"), b = db.StoreEmployee("I19B")
        Dim early = Value("Früh", "F", "#FF0000"), late = Value("Spät", "S", "#00FF00")
        Dim group = Guid.NewGuid
        ' A group value whose Worth, "Montage", is shown as the employee's group name in the grid.
        db.InsertRow("tbl_sys_values", "Id", group, "Id_client", DatabaseFixture.id_client, "Id_location", DatabaseFixture.id_location, "Type", "Gruppe", "Worth", "Montage", "Number_worth", 2)
        db.InsertRow("tbl_md_employee_shiftshedulegroup", "Id", Guid.NewGuid, "Id_employee", a, "Id_group", group, "Change_date", #1/1/2015#)
        db.StoreYearWorth(a, 2015, 1, 30, 0, 0)
        db.StoreShift(a, #5/4/2015#, "Work", 1D, "Value_GUID", early.ToString)
        db.StoreShift(a, #5/5/2015#, "Work", 1D, "Value_GUID", late.ToString)
        ' Two value ids joined by ";" show up as "F,S". The colour of the later value, late,
        ' becomes the day's colour.
        db.StoreShift(a, #5/6/2015#, "Work", 1D, "Value_GUID", early.ToString & ";" & late.ToString)
        ' Shift type 1 marks this value as an absence. The preview counts the day as taken
        ' holiday.
        db.StoreShift(a, #5/7/2015#, "Holiday", 1D, "Value_GUID", Value("Urlaub", "U", "#0000FF", 1).ToString)
        db.StoreShift(b, #5/4/2015#, "Work", 1D, "Value_GUID", late.ToString)
        Dim cfg As New TT.Shiftshedule_Configuration(DatabaseFixture.id_client, DatabaseFixture.id_location) With {.HtmlColorHoliday = "#FF00FF", .HtmlColorSaturday = "#CCCCCC", .HtmlColorSunday = "#999999"}
        Dim header = TT.cls_shiftshedule_preview_header.pusf_GetPreviewData_All_Month(5, 2015, cfg)
        ' 1 May 2015 falls in calendar week 18.
        Assert.Equal({"Mai", "Fr 01.05.", "18"}, {header.Month_name, header.day1_worth, header.day1_calendarweek})
        ' Days 1 to 3 take the holiday, Saturday and Sunday colours. Monday the 4th has no colour.
        Assert.Equal({"#FF00FF", "#CCCCCC", "#999999", Nothing}, {header.day1_color, header.day2_color, header.day3_color, header.day4_color})
        Dim row = header.lst_shiftshedule_preview.Single(Function(r) r.Id_employee = a)
        Assert.Equal({"F", "S", "F,S", "#00FF00", "Montage"}, {row.Day_4, row.Day_5, row.Day_6, row.Day_6_color, row.Employee_shiftshedule_group_name})
        ' Claim 30, one day taken in May.
        Assert.Equal({30D, 1D, 29D, 1D}, {row.Holidayclaim, row.Used_holiday, row.Holidayrest_year, row.Used_holiday_month})
        Dim color = TT.cls_shiftshedule_preview_header.pusf_GetPreviewData_All_Month_color(5, 2015, True, cfg).lst_shiftshedule_preview_color.Single(Function(r) r.Id_employee = b)
        ' With the flag set, the colour grid shows Worth2 ("X") instead of the shift's Worth.
        Assert.Equal({"X", "#00FF00"}, {color.Day_4, color.Day_4_color})
        ' The hex colour #00FF00 is split into its red, green and blue parts.
        Assert.Equal({0, 255, 0}, {color.day_4_r, color.day_4_g, color.day_4_b})
        Dim week = TT.cls_shiftshedule_preview_header.pusf_GetPreviewData_All_Date_color(#5/4/2015#, #5/10/2015#, False, cfg)
        ' The day fields are numbered by day of the month, so day4 is 4 May even in a grid that
        ' starts on that date.
        Assert.Equal({"Mai", "Mo 04.05."}, {week.Month_name, week.day4_worth})
        Assert.Equal("F", week.lst_shiftshedule_preview_color.Single(Function(r) r.Id_employee = a).Day_4)
        Dim own = TT.cls_shiftshedule_preview_header.pusf_GetPreviewData_Employee_Month(5, 2015, a, cfg)
        Assert.Equal({"F", "F"}, {own.lst_shiftshedule_preview.Single.Day_4, own.lst_shiftshedule_preview_color.Single.Day_4})
        Dim year = TT.cls_shiftshedule_preview_header.pusf_GetPreviewData_Employee_Year(a, 2015, cfg)
        Assert.Equal(12, year.Count)
        ' Index 4 of the twelve months is May, where 5 May carries the late shift.
        Assert.Equal("S", year(4).lst_shiftshedule_preview.Single.Day_5)
        Dim months = TT.cls_shiftshedule_preview_header.pusf_GetPreviewData_Employee_Year_color(a, 2015, True, cfg, 5, 6)
        Assert.Equal({"Mai", "Juni"}, months.Select(Function(m) m.Month_name))
        ' The two values on 6 May both show their Worth2, joined as "X,X".
        Assert.Equal("X,X", months(0).lst_shiftshedule_preview_color.Single.Day_6)
    End Sub

    <Fact>
    Public Sub I20_monthly_time_account_listing()
        Dim s = Staff("I20")
        Dim a = TT.Timebooking_Listing.pusf_fill_timebooking_listing(s.a, 2, 2018, TimecalculationConfig())
        Assert.Equal({2, 28}, {a.Month, a.lst_timebooking_listing_position.Count})
        ' Position 11 is 12 February, the day with 540 minutes worked.
        Dim work = a.lst_timebooking_listing_position(11)
        ' The running monthly balance is the 10 hours carried in plus that day's 1:30, giving
        ' 11:30.
        Assert.Equal({"09:00", "01:30", "11:30"}, {work.Net_hours, work.Day_overtime, work.Month_overtime})
        Assert.Equal(8D, work.Target_hours_decimal)
        ' 10 hours carried from January; one day of 9 hours against 8; two sick days of 8 hours.
        Assert.Equal({10D, 8D, 9D, 1D, 16D, 2D, 0D}, {a.Overtime_previous_month, a.Target_time_summary, a.Working_time_summary, a.Difference_target_working_time, a.SickInMonth, a.sickDays_endOfMonth, a.UsedHoliday_endOfMonth})
        ' No later day changes the balance, so the last position still shows 11:30.
        Assert.Equal("11:30", a.lst_timebooking_listing_position.Last.Month_overtime)
        Dim all = TT.Timebooking_Listing.pusf_fill_timebooking_listing(2, 2018, TimecalculationConfig())
        Dim b = all.Single(Function(l) l.Id_employee = s.b)
        ' B starts February at -0.5 (-2 plus January's 1.5). The two holidays count as 16 hours.
        Assert.Equal({-0.5D, 16D, 2D}, {b.Overtime_previous_month, b.HolidayInMonth, b.UsedHoliday_endOfMonth})
        Assert.Contains(all, Function(l) l.Id_employee = s.a)
        ' January takes the balance of 1 January; a balance given by hand replaces it.
        db.StoreShift(s.b, #1/2/2018#, "Work", 1D)
        ' With a January shift stored, B's January starts from the lzk of -2.
        Assert.Equal(-2D, TT.Timebooking_Listing.pusf_fill_timebooking_listing(s.b, 1, 2018, TimecalculationConfig()).Overtime_previous_month)
        ' Passing True with 5 replaces the carried balance of 10 with 5.
        Assert.Equal(5D, TT.Timebooking_Listing.pusf_fill_timebooking_listing(s.a, 2, 2018, TimecalculationConfig(), True, 5D).Overtime_previous_month)
    End Sub
End Class
