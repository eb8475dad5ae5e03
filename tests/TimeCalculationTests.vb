Imports TT = ixledor.global.data.timetracking

''' <summary>
''' Area H: time calculation, collection run, protocol and personnel sheet, against the stand-in
''' database. Each test stores its own employee (weekly worktime 08:00-16:30, booking window
''' 06:00-20:00, 480 minutes) and shift days on dates of its own.
''' </summary>
<Collection("database")>
Public Class TimeCalculationTests
    Private ReadOnly db As DatabaseFixture

    Public Sub New(fixture As DatabaseFixture)
        UseGermanCulture()
        db = fixture
    End Sub

    ''' <summary>
    ''' Parameters in order: Id, owner, Sequence, Type, booking window, worktime from and to, the
    ''' worktime total in minutes and as text, and the break total in minutes and as text. Both
    ''' next-day flags are 0; the night shift sets them afterwards by UPDATE.
    ''' </summary>
    Private Const WorktimeRow = "INSERT INTO tbl_md_worktime (Id, Id_owner, Sequence, Type, Bookingtime_from, Bookingtime_to, Bookingtime_nextday, Worktime_from, Worktime_to, Worktime_nextday, Worktime_summary, Worktime_summary_output, Breaktime_summary, Breaktime_summary_output) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, 0, @p6, @p7, 0, @p8, @p9, @p10, @p11)"

    ''' <summary>An employee with a worktime row for every weekday, with one planned break 12:00-12:30 if asked.</summary>
    Private Function Employee(number As Integer, Optional withBreak As Boolean = False) As Guid
        Dim id = Guid.NewGuid
        ' Regular_worktime_day 8 is in hours; the absence test falls back on it when the model has
        ' no worktime.
        db.Sql("INSERT INTO tbl_md_employee (id, Number, Name, Firstname, Regular_worktime_day, Inactive) VALUES (@p0, @p1, 'Huber', 'Anna', 8, 0)", id, number)
        For day = 1 To 7
            Dim wt = Guid.NewGuid
            ' Rows with Sequence 1 to 7 and Type 0; the 480-minute total is stored as given and
            ' not derived from 08:00–16:30.
            db.Sql(WorktimeRow, wt, id, day, 0, "06:00", "20:00", "08:00", "16:30", 480, "08:00", If(withBreak, 30, 0), If(withBreak, "00:30", "00:00"))
            ' The break row is owned by the day row, has Sequence 0 and Type 2, and lasts 30
            ' minutes.
            If withBreak Then db.Sql(WorktimeRow, Guid.NewGuid, wt, 0, 2, "12:00", "12:30", "12:00", "12:30", 30, "00:30", 0, "00:00")
        Next
        Return id
    End Function

    ''' <summary>A shift value of tbl_sys_values ("shiftshedule_type") of the session's client.</summary>
    Private Function ShiftValue(worth As String, shiftType As Integer) As String
        Dim id = Guid.NewGuid
        ' Name and Worth both hold the short code; the row belongs to the session's client, so H2
        ' creates it only after switching clients. The tests use type 0 for work, 1 for holiday, 2
        ' for sickness and 6 for extra free time.
        db.Sql("INSERT INTO tbl_sys_values (Id, Id_client, Id_location, Type, Name, Worth, Rating, Unit, Shiftshedule_Type, Show) VALUES (@p0, @p1, @p2, 'shiftshedule_type', @p3, @p3, 1, 0, @p4, 1)", id, system_config.pcls_credentials.id_client, system_config.pcls_credentials.id_location, worth, shiftType)
        Return id.ToString
    End Function

    ''' <summary>A shift day with one value of 1 in column field (and field_minute 480).</summary>
    Private Sub Plan(employee As Guid, day As Date, value As String, Optional field As String = "Work")
        ' The column name is joined into the SQL; callers pass only Work, Holiday, Sick or
        ' Overtime.
        db.Sql("INSERT INTO tbl_td_shiftshedule (Id, Id_employee, Date, Value_GUID, " & field & ", " & field & "_minute) VALUES (@p0, @p1, @p2, @p3, 1, 480)", Guid.NewGuid, employee, day, value)
    End Sub

    ''' <summary>A work day with its booking and stamps ("hh:mm" of type 0, "hh:mm/8" of type 8); returns the booking id.</summary>
    Private Function WorkDay(employee As Guid, day As Date, value As String, ParamArray stamps As String()) As Guid
        Dim booking = Guid.NewGuid
        Plan(employee, day, value)
        db.Sql("INSERT INTO tbl_td_time_bookings (Id, Id_employee, Date) VALUES (@p0, @p1, @p2)", booking, employee, day)
        For Each s In stamps
            ' The "/8" suffix is cut off before parsing. Every stamp is stored with State 0 and
            ' booking_datetime equal to Datetime, and the calculation decides come and go.
            Dim time = TimeSpan.Parse(s.Split("/"c)(0))
            db.Sql("INSERT INTO tbl_td_timerecords (Id, Id_employee, Id_Timebooking, Date, Time, State, Datetime, Type, booking_datetime, Inactive) VALUES (@p0, @p1, @p2, @p3, @p4, 0, @p5, @p6, @p5, 0)", Guid.NewGuid, employee, booking, day, time, day.Add(time), If(s.EndsWith("/8"), 8, 0))
        Next
        Return booking
    End Function

    Private Shared Function Config() As TT.cls_timecalculation_configuration
        ' Duplicate_minutes 2 makes a stamp within two minutes of the previous one inactive.
        Return New TT.cls_timecalculation_configuration With {.Autobooking_overtime = True, .Track_Duplicate_Bookings = True, .Duplicate_minutes = 2, .Show_exception_come_to_late = True,
            .Show_exception_go_to_early = True, .Show_exception_not_present = True, .Show_exception_automatic_booking_go = True, .Show_exception_automatic_booking_break = True}
    End Function

    ''' <summary>Fail (its number or "-"), Finished, Pause and Working_time of the stored booking.</summary>
    Private Shared Function Result(employee As Guid, day As Date) As String
        Dim b = TT.cls_time_booking.pusf_get_timebooking(employee, day)
        ' For example "-,True,0,517" means no fail, finished, no pause and 517 minutes worked.
        Return String.Join(",", If(b.Fail, b.Fail_number.ToString, "-"), b.Finished, b.Pause, b.Working_time)
    End Function

    Private Shared Function Stamps(booking As Guid) As String
        ' For example "07:59/0x" is an inactive stamp of type 0.
        Return String.Join(" ", TT.TimeRecords.pusf_fill_timerecords(booking).Select(Function(r) r.Time.ToString("hh\:mm") & "/" & r.Type & If(r.Inactive, "x", "")))
    End Function

    Private Function Protocol(employee As Guid, day As Date) As String
        ' The tests expect Nothing when no protocol row exists for the day.
        Return CStr(db.Sql("SELECT Message FROM tbl_sys_timetracking_protocol WHERE Id_employee = @p0 AND Timebooking_date = @p1", employee, day))
    End Function

    <Fact>
    Public Sub H1_calculate_a_normal_day()
        Dim day = #3/1/2021#
        Dim emp = Employee(8101)
        WorkDay(emp, day, ShiftValue("F", 0), "07:58", "16:35")
        TT.cls_time_calculation.puss_calculate_time_for_datespan(day, day, Config, False)
        Dim tb = TT.cls_time_booking.pusf_get_timebooking(emp, day)
        ' 07:58–16:35 gives 517 minutes, 37 over the target of 480.
        Assert.Equal("-,True,0,517", Result(emp, day))
        Assert.Equal("07:58-16:35", tb.Start_Output & "-" & tb.End_Output)
        Assert.Equal(480, tb.Target_Time_Minute)
        Assert.Equal(37, tb.Work_overtime_minute)
        ' With Autobooking_overtime the 37 minutes are booked as 37 / 60 = 0.6167 hours.
        Assert.Equal(0.6167D, CDec(db.Sql("SELECT Bookingworth FROM tbl_td_overtime WHERE ID_Employee = @p0 AND Bookingtype = 1", emp)), 4)
    End Sub

    <Fact>
    Public Sub Calculation_of_missing_go_break_and_duplicate_stamps()
        Dim day = #3/2/2021#
        Dim emp = Employee(8102, True)
        Dim f = ShiftValue("F", 0)
        ' Day one lacks a go; day two has a second come one minute after the first.
        Dim b1 = WorkDay(emp, day, f, "07:58", "12:00/8", "12:30/8")
        Dim b2 = WorkDay(emp, day.AddDays(1), f, "07:58", "07:59", "12:00/8", "12:30/8", "16:30")
        TT.cls_time_calculation.puss_calculate_time_for_datespan(day, day.AddDays(1), Config, False)
        ' The missing go is added at the end of the planned work (3).
        Assert.Equal("07:58/0 12:00/8 12:30/8 16:30/100", Stamps(b1))
        ' 07:58–16:30 is 512 minutes minus the 30-minute break, giving 482; the day stays
        ' unfinished with fail 3.
        Assert.Equal("3,False,30,482", Result(emp, day))
        Assert.True(TT.cls_time_booking.pusf_get_timebooking(emp, day).Automatic_booking)
        Assert.StartsWith("Der Mitarbeiter hat sich nicht abgemeldet.", Protocol(emp, day))
        ' The second stamp within two minutes is set inactive (4).
        Assert.Equal("07:58/0 07:59/0x 12:00/8 12:30/8 16:30/0", Stamps(b2))
        Assert.Equal("4,False,30,482", Result(emp, day.AddDays(1)))
        Assert.StartsWith("Der Mitarbeiter hat doppelt gebucht.", Protocol(emp, day.AddDays(1)))
        ' 482 − 480 = 2 minutes of overtime.
        Assert.Equal(2, TT.cls_time_booking.pusf_get_timebooking(emp, day.AddDays(1)).Work_overtime_minute)
    End Sub

    <Fact>
    Public Sub Calculation_checks_entry_exit_and_absence()
        ' Five days from Monday 8 March 2021, one case per day.
        Dim day = #3/8/2021#
        Dim emp = Employee(8103)
        Dim f = ShiftValue("F", 0)
        Dim days = {"08:20 16:30", "07:55 15:00", "05:30 16:30", "07:55 21:00", ""}
        ' Splitting "" with RemoveEmptyEntries gives no stamps, so the fifth day has none.
        Dim ids = days.Select(Function(s, i) WorkDay(emp, day.AddDays(i), f, s.Split({" "c}, StringSplitOptions.RemoveEmptyEntries))).ToList
        TT.cls_time_calculation.puss_calculate_time_for_datespan(day, day.AddDays(4), Config, False)
        ' Late come (0), early go (1), come before the booking window (moved to its start), go after it (2), absent (11).
        Assert.Equal({"0", "1", "-", "2", "11"}, ids.Select(Function(b, i) Result(emp, day.AddDays(i)).Split(","c)(0)))
        Assert.StartsWith("Der Mitarbeiter ist zu spät gekommen. Uhrzeit: 08:20:00", Protocol(emp, day))
        Assert.StartsWith("Der Mitarbeiter ist zu früh gegangen. Uhrzeit: 15:00:00", Protocol(emp, day.AddDays(1)))
        ' 05:30 lies before the 06:00 window start and becomes 06:00 of type 99; 06:00–16:30 = 630
        ' minutes.
        Assert.Equal("06:00/99 16:30/0", Stamps(ids(2)))
        Assert.Equal("-,True,0,630", Result(emp, day.AddDays(2)))
        ' 21:00 lies after the 20:00 window end, so the go is booked at 20:00 as type 100.
        Assert.Equal("07:55/0 20:00/100", Stamps(ids(3)))
        Assert.StartsWith("Der Mitarbeiter ist zu spät gegangen. Uhrzeit: 21:00:00", Protocol(emp, day.AddDays(3)))
        Assert.StartsWith("Der Mitarbeiter war nicht anwesend.", Protocol(emp, day.AddDays(4)))
    End Sub

    <Fact>
    Public Sub Calculation_of_absence_days()
        Dim day = #4/5/2021#
        Dim emp = Employee(8113)
        Plan(emp, day, ShiftValue("U", 1), "Holiday")
        Plan(emp, day.AddDays(1), ShiftValue("K", 2), "Sick")
        TT.cls_time_calculation.puss_calculate_time_for_datespan(day, day.AddDays(1), Config, False)
        ' Days of absence values only are finished without an exception.
        Dim tb = TT.cls_time_booking.pusf_get_timebooking(emp, day)
        ' Substring(0, 6) keeps "-,True", the fail and finished parts of Result.
        Assert.Equal("-,True,480,0", String.Join(",", Result(emp, day).Substring(0, 6), tb.Holiday_minute, tb.Target_Time_Minute))
        tb = TT.cls_time_booking.pusf_get_timebooking(emp, day.AddDays(1))
        Assert.Equal("-,True,480,0", String.Join(",", Result(emp, day.AddDays(1)).Substring(0, 6), tb.Sick_minute, tb.Target_Time_Minute))
        Assert.Null(Protocol(emp, day))
        ' Half a sick day with four hours worked, and no worktime set in the model: the sick time is
        ' the rest of the regular daily worktime (8 hours).
        emp = Employee(8115)
        db.Sql("UPDATE tbl_md_worktime SET Worktime_summary = 0 WHERE Id_owner = @p0", emp)
        WorkDay(emp, day, ShiftValue("K", 2), "08:00", "12:00")
        db.Sql("UPDATE tbl_td_shiftshedule SET Work = 0, Work_minute = 0, Sick = 0.5, Sick_minute = 240 WHERE Id_employee = @p0", emp)
        TT.cls_time_calculation.puss_calculate_time_for_datespan(day, day, Config, False)
        ' 480 regular minutes minus the 240 worked from 08:00 to 12:00 leaves 240 sick minutes.
        Assert.Equal(240, TT.cls_time_booking.pusf_get_timebooking(emp, day).Sick_minute)
    End Sub

    <Fact>
    Public Sub Service_calculation_books_a_missing_break_and_checks_its_length()
        Dim day = #4/12/2021#
        Dim emp = Employee(8114, True)
        Dim f = ShiftValue("F", 0)
        Dim b1 = WorkDay(emp, day, f, "07:55", "16:40")
        WorkDay(emp, day.AddDays(1), f, "07:55", "11:50/8", "12:35/8", "16:40")
        WorkDay(emp, day.AddDays(2), f)
        Dim cfg = Config()
        ' Correct_breaktime lets the run book missing breaks.
        cfg.Correct_breaktime = True
        TT.Service = True
        Try
            ' TT.Service is reset in Finally so a failing run does not leave it set for other
            ' tests.
            TT.cls_time_calculation.puss_calculate_time_for_datespan(day, day.AddDays(2), cfg, True)
        Finally
            TT.Service = False
        End Try
        ' An uncovered break is booked (5); a break longer than planned is too much (9).
        Assert.Equal("07:55/0 12:00/9 12:30/9 16:40/0", Stamps(b1))
        ' 07:55–16:40 is 525 minutes minus the booked 30-minute break: 495, fail 5.
        Assert.Equal("5,False,30,495", Result(emp, day))
        Assert.StartsWith("Eine automatische Buchung der Pausen", Protocol(emp, day))
        ' The 11:50–12:35 break lasts 45 minutes instead of the planned 30: fail 9, and 525 − 45 =
        ' 480.
        Assert.Equal("9,False,45,480", Result(emp, day.AddDays(1)))
        ' A day without stamps is absent (11) only, with no break check.
        Assert.Equal("11,False,0,0", Result(emp, day.AddDays(2)))
        Assert.Equal(1, db.Sql("SELECT COUNT(*) FROM tbl_sys_timetracking_protocol WHERE Id_employee = @p0 AND Timebooking_date = @p1", emp, day.AddDays(2)))
        ' A night shift (Thursday 18:00 to 06:00) whose break is booked inside the planned 22:00-22:30 keeps
        ' that break and gets no automatic one.
        Dim night = Guid.NewGuid, wt = Guid.NewGuid, thursday = day.AddDays(3)
        db.Sql("INSERT INTO tbl_md_employee (id, Number, Name, Firstname, Regular_worktime_day, Inactive) VALUES (@p0, 8116, 'Huber', 'Anna', 8, 0)", night)
        ' Sequence 4 is Thursday; 18:00–06:00 is 720 minutes minus 30, so 690, or "11:30", inside
        ' a 17:00–07:00 window.
        db.Sql(WorktimeRow, wt, night, 4, 0, "17:00", "07:00", "18:00", "06:00", 690, "11:30", 30, "00:30")
        db.Sql(WorktimeRow, Guid.NewGuid, wt, 0, 2, "22:00", "22:30", "22:00", "22:30", 30, "00:30", 0, "00:00")
        ' The next-day flags let the window and the worktime end on Friday morning.
        db.Sql("UPDATE tbl_md_worktime SET Bookingtime_nextday = 1, Worktime_nextday = 1 WHERE Id = @p0", wt)
        Dim b4 = WorkDay(night, thursday, f, "18:00", "22:05/8", "22:25/8")
        ' The closing go keeps Thursday as its Date, while its Datetime is Thursday + 30 h, Friday
        ' 06:00.
        db.Sql("INSERT INTO tbl_td_timerecords (Id, Id_employee, Id_Timebooking, Date, Time, State, Datetime, Type, booking_datetime, Inactive) VALUES (@p0, @p1, @p2, @p3, '06:00', 0, @p4, 0, @p4, 0)", Guid.NewGuid, night, b4, thursday, thursday.AddHours(30))
        TT.Service = True
        Try
            TT.cls_time_calculation.puss_calculate_time_for_datespan(thursday, thursday, cfg, True)
        Finally
            TT.Service = False
        End Try
        Assert.Equal("18:00/0 22:05/8 22:25/8 06:00/0", Stamps(b4))
    End Sub

    <Fact>
    Public Sub H2_collect_terminal_stamps_and_correct_the_break()
        Dim day = #3/15/2021#
        Dim emp = Employee(8104, True)
        ' A unique card number keeps the rows this test collects apart from any others.
        Dim card = "H2-" & Guid.NewGuid.ToString("N").Substring(0, 8)
        db.Sql("INSERT INTO tbl_md_employee_timecard (ID, Id_employee, CreationTime, Cardserialnumber) VALUES (@p0, @p1, '2020-01-01', @p2)", Guid.NewGuid, emp, card)
        For Each t In {"07:55:00", "12:02:00", "12:28:00", "16:40:00"}
            ' The date text matches 15 March 2021 in the terminal's dd.MM.yyyy form.
            db.Sql("INSERT INTO tbl_tmp_timerecording (Id, Cardnumber, State, Date_str, Time_str) VALUES (@p0, @p1, '0', '15.03.2021', @p2)", Guid.NewGuid, card, t)
        Next
        ' The service of a client of its own, so the stored settings are the test's.
        Dim c = system_config.pcls_credentials
        Dim client = c.id_client, location = c.id_location
        ' With a new client and location, pus_Fill creates fresh settings and the shift value
        ' belongs to that client; the Finally block restores the session.
        c.id_client = Guid.NewGuid : c.id_location = Guid.NewGuid
        Try
            Dim cfg As New TT.cls_timecalculation_configuration
            cfg.pus_Fill(c.id_client, c.id_location)
            cfg.Correct_breaktime = True
            cfg.Autobooking_overtime = True
            cfg.pus_Save()
            Plan(emp, day, ShiftValue("F", 0))
            TT.cls_time_calculation.puss_start_time_collect()
        Finally
            c.id_client = client : c.id_location = location
        End Try
        ' The collection empties the temporary rows of this card and keeps all four in the copy
        ' table.
        Assert.Equal(0, db.Sql("SELECT COUNT(*) FROM tbl_tmp_timerecording WHERE Cardnumber = @p0", card))
        Assert.Equal(4, db.Sql("SELECT COUNT(*) FROM tbl_td_timerecords_copy WHERE Cardnumber = @p0", card))
        Dim tb = TT.cls_time_booking.pusf_get_timebooking(emp, day)
        ' The go stamp inside the break moves to its start; the come-back stamp is marked as break.
        Assert.Equal("07:55/0 12:00/9 12:28/10 16:40/0", Stamps(tb.Id))
        ' 07:55–12:00 = 245 plus 12:28–16:40 = 252 gives 497; the pause is 12:00–12:28 = 28, and
        ' 497 − 480 = 17 minutes of overtime.
        Assert.Equal("-,True,28,497", Result(emp, day))
        Assert.True(tb.Automatic_booking)
        Assert.Equal(17, tb.Work_overtime_minute)
    End Sub

    <Fact>
    Public Sub H3_lzk_recalculation_of_absence_and_work()
        Dim day = #3/22/2021#
        Dim holiday = Employee(8105)
        Plan(holiday, day, ShiftValue("U", 1), "Holiday")
        ' The stored booking starts with −480 overtime minutes on a holiday.
        db.Sql("INSERT INTO tbl_td_time_bookings (Id, Id_employee, Date, Overtime_minute) VALUES (@p0, @p1, @p2, -480)", Guid.NewGuid, holiday, day)
        Dim worker = Employee(8106)
        WorkDay(worker, day, ShiftValue("F", 0), "08:00", "16:30")
        ' Left before the day: no shift day is served for this employee.
        Dim left = Employee(8107)
        db.Sql("UPDATE tbl_md_employee SET Inactive = 1, Exit_date = @p1 WHERE id = @p0", left, day.AddDays(-10))
        Plan(left, day, ShiftValue("F", 0))
        TT.cls_time_calculation.puss_calculate_lzk_for_datespan(day, day)
        Dim tb = TT.cls_time_booking.pusf_get_timebooking(holiday, day)
        ' After the run the holiday counts 480 minutes and the overtime is back to 0.
        Assert.Equal("480,0", tb.Holiday_minute & "," & tb.Overtime_minute)
        ' The worker's planned work value stays at 1.
        Assert.Equal(1D, CDec(db.Sql("SELECT Work FROM tbl_td_shiftshedule WHERE Id_employee = @p0", worker)))
    End Sub

    <Fact>
    Public Sub H4_regular_daily_worktime()
        Dim emp = Employee(8108)
        db.Sql("UPDATE tbl_md_employee SET Regular_worktime_day = 7.5 WHERE id = @p0", emp)
        Assert.Equal(7.5D, TT.cls_time_calculation.pusf_get_regular_worktime(emp))
        ' An unknown employee gives 0.
        Assert.Equal(0D, TT.cls_time_calculation.pusf_get_regular_worktime(Guid.NewGuid))
    End Sub

    <Fact>
    Public Sub H5_protocol_row_once_per_employee_day_and_fail()
        Dim emp = Employee(8109)
        Dim tb As New TT.cls_time_booking With {.Id_employee = emp, .Date = #3/23/2021#, .Fail_number = 7}
        TT.cls_timetracking_protocol.prss_write_timetracking_protocol(tb, "unvollständig", True)
        ' Same employee, day and fail number: still one row, and it keeps the first message.
        TT.cls_timetracking_protocol.prss_write_timetracking_protocol(tb, "noch einmal", True)
        tb.Fail_number = 8
        ' A different fail number adds a second row.
        TT.cls_timetracking_protocol.prss_write_timetracking_protocol(tb, "Pause", False)
        Assert.Equal(2, db.Sql("SELECT COUNT(*) FROM tbl_sys_timetracking_protocol WHERE Id_employee = @p0", emp))
        ' The stored name is "Firstname Name", and Send_to_infocenter holds the flag passed on the
        ' first write.
        Assert.Equal("8109|Anna Huber|unvollständig|1", db.Sql("SELECT CONCAT(Employee_number, '|', Employee_name, '|', Message, '|', IIF(Send_to_infocenter = 1, 1, 0)) FROM tbl_sys_timetracking_protocol WHERE Id_employee = @p0 AND Fail_number = 7", emp))
    End Sub

    Private Function Notices(user As Guid) As Integer
        ' The notice text is the employee name, " - " and the protocol message, with creator
        ' TIMETRACKING.
        Return db.Sql("SELECT COUNT(*) FROM tbl_sys_infocenter WHERE id_user = @p0 AND message = 'Anna Huber - nicht anwesend' AND creator = 'TIMETRACKING'", user)
    End Function

    <Fact>
    Public Sub H6_forward_protocol_to_infocenter_users()
        Dim emp = Employee(8110)
        TT.cls_timetracking_protocol.prss_write_timetracking_protocol(New TT.cls_time_booking With {.Id_employee = emp, .Date = #3/24/2021#, .Fail_number = 11}, "nicht anwesend", True)
        Dim allowed = Guid.NewGuid, other = Guid.NewGuid
        ' One user with timetracking = 1 and one with 0.
        db.Sql("INSERT INTO tbl_sys_infocenter_user (id, id_user, domainname, timetracking) VALUES (@p0, @p1, 'h6a', 1), (@p2, @p3, 'h6b', 0)", Guid.NewGuid, allowed, Guid.NewGuid, other)
        ' The loop runs on its own thread, as in the service; its first pass is awaited.
        Dim loop_thread As New Threading.Thread(AddressOf TT.cls_timetracking_protocol.puss_send_messages_to_infocenter) With {.IsBackground = True}
        loop_thread.Start()
        Try
            Dim until = Now.AddSeconds(30)
            ' Polls every 200 ms for up to 30 seconds until the allowed user has a notice.
            While Notices(allowed) = 0 AndAlso Now < until
                Threading.Thread.Sleep(200)
            End While
        Finally
            loop_thread.Abort()
        End Try
        Assert.Equal(1, Notices(allowed))
        Assert.Equal(0, Notices(other))
        ' After forwarding, the protocol row's send flag is cleared.
        Assert.Equal(False, db.Sql("SELECT Send_to_infocenter FROM tbl_sys_timetracking_protocol WHERE Id_employee = @p0", emp))
    End Sub

    <Fact>
    Public Sub H7_personnel_sheet_import_from_bookings()
        Dim day = #6/10/2019#
        Dim emp = Employee(8112)
        ' The first day has only a booking, no plan; the second day is planned as holiday.
        Plan(emp, day.AddDays(1), ShiftValue("U", 1), "Holiday")
        db.Sql("INSERT INTO tbl_td_time_bookings (Id, Id_employee, Date, Working_time) VALUES (@p0, @p1, @p2, 480)", Guid.NewGuid, emp, day)
        db.Sql("INSERT INTO tbl_td_time_bookings (Id, Id_employee, Date, Holiday_minute) VALUES (@p0, @p1, @p2, 480)", Guid.NewGuid, emp, day.AddDays(1))
        TT.cls_time_booking.cls_personalstamm.puss_start_personalstamm_import(day, day.AddDays(1))
        ' The second import over the same days leaves two rows, not four.
        TT.cls_time_booking.cls_personalstamm.puss_start_personalstamm_import(day, day.AddDays(1))
        Dim row = "SELECT CONCAT(Personalnr, '|', Name, '|', Sp_wert, '|', LEFT(CAST(Wert_Stunden AS varchar(20)), 5), '|', Urlaub, '|', LEFT(CAST(Urlaub_stunden AS varchar(20)), 5), '|', Montag) FROM tbl_bd_schichtplan WHERE Id_tbl_sd_mitarbeiter = @p0 AND Datum = @p1"
        Assert.Equal(2, db.Sql("SELECT COUNT(*) FROM tbl_bd_schichtplan WHERE Id_tbl_sd_mitarbeiter = @p0", emp))
        ' 10 June 2019 is a Monday, so Montag is 1; 480 minutes give Sp_wert 8 and 08:00, and the
        ' name is written "Name Firstname".
        Assert.Equal("8112|Huber Anna|8|08:00|0.0000|00:00|1", db.Sql(row, emp, day))
        ' The holiday day takes the code U as Sp_wert and books one holiday of 08:00.
        Assert.Equal("8112|Huber Anna|U|00:00|1.0000|08:00|0", db.Sql(row, emp, day.AddDays(1)))
    End Sub

    <Fact>
    Public Sub Personnel_sheet_list_maps_each_absence_to_its_fields()
        Dim day = #6/3/2019#
        Dim emp = Employee(8111)
        ' The department comes from a tbl_SD_Mitarbeiter row that shares the employee's id.
        db.Sql("INSERT INTO tbl_SD_Mitarbeiter (ID, Abteilung) VALUES (@p0, 'Lager')", emp)
        Plan(emp, day, ShiftValue("F", 0))
        Plan(emp, day.AddDays(1), ShiftValue("U", 1), "Holiday")
        Plan(emp, day.AddDays(2), ShiftValue("K", 2), "Sick")
        ' Type 6 planned in the Overtime column is listed as extra free time.
        Plan(emp, day.AddDays(3), ShiftValue("A", 6), "Overtime")
        Dim rows = TT.cls_time_booking.cls_personalstamm.pusf_Fill_Personalstamm_List(day, day.AddDays(3)).Where(Function(r) r.Id_tbl_sd_mitarbeiter = emp).OrderBy(Function(r) r.Datum)
        ' Per day: number, department, Monday, then value and hours of work, holiday, sickness and extra free time.
        Assert.Equal({"8111 Lager True 1 08:00 0 00:00 0 00:00 0 00:00", "8111 Lager False 0 00:00 1 08:00 0 00:00 0 00:00",
                      "8111 Lager False 0 00:00 0 00:00 1 08:00 0 00:00", "8111 Lager False 0 00:00 0 00:00 0 00:00 1 08:00"},
                     rows.Select(Function(r) String.Join(" ", r.Personalnr, r.Abteilung, r.Montag, r.Wert.ToString("0"), r.Wert_Stunden.ToString("hh\:mm"), r.Urlaub.ToString("0"), r.Urlaub_stunden.ToString("hh\:mm"),
                                                         r.Krank.ToString("0"), r.Krank_stunden.ToString("hh\:mm"), r.Extrafrei.ToString("0"), r.Extrafrei_stunden.ToString("hh\:mm"))))
    End Sub
End Class
