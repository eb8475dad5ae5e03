Imports System.Configuration
Imports TT = ixledor.global.data.timetracking
Imports H = ixledor.global.data.timetracking.cls_regular_holiday
Imports WC = ixledor.global.data.timetracking.cls_worktime_configuration

<Collection("database")>
Public Class TimeBookingTests
    Private ReadOnly db As DatabaseFixture

    Public Sub New(fixture As DatabaseFixture)
        UseGermanCulture()
        db = fixture
    End Sub

    ''' <summary>
    ''' Builds an unsaved stamp with a fresh Id. In these tests state 1 is a come and 0 a go, and
    ''' type 8 marks the break stamps that the day calculation books as Pause.
    ''' </summary>
    Private Shared Function Stamp(employee As Guid, booking As Guid, at As Date, state As Integer, Optional type As Integer = 0) As TT.TimeRecords
        Return New TT.TimeRecords With {.Id = Guid.NewGuid, .Id_employee = employee, .Id_Timebooking = booking, .Datetime = at, .State = state, .Type = type}
    End Function

    ''' <summary>A week of worktime rows of an owner (fixed work and break times), as the screens load it.</summary>
    Private Shared Function Week(owner As Guid) As List(Of TT.cls_worktime)
        ' For an owner without stored rows this returns seven new rows with 00:00 times; once rows
        ' are stored only those come back, as the loaded-row test gets a single row.
        Return TT.cls_worktime.pusf_Fill_List_Worktime(owner, Nothing, WC.Worktime_Type.Worktime_Week, WC.Worktime_Model.Worktime_Fixed, WC.Worktime_Model.Breaktime_Fixed, 7)
    End Function

    ''' <summary>
    ''' Counts updateObserver calls so a test can check how often a cls_overtime notifies.
    ''' </summary>
    Private Class Observer
        Implements IObserver
        Public Calls As Integer
        Public Sub updateObserver() Implements IObserver.updateObserver
            Calls += 1
        End Sub
    End Class

    ''' <summary>
    ''' Fresh client and location ids mean nothing is stored yet, so the first month query has to
    ''' generate holidays.
    ''' </summary>
    <Fact>
    Public Sub G8_holidays_of_a_month_from_db_generate_the_year_once()
        Dim client = Guid.NewGuid, location = Guid.NewGuid
        ' May 2025 in Bayern gives 1 May and 29 May, yet the whole year is stored: 17 rows for the
        ' client.
        Dim may = H.pusf_get_holidays_for_month_from_db(client, location, 5, 2025, H.Country_States.Bayern)
        Assert.Equal({#5/1/2025#, #5/29/2025#}, may.Select(Function(h) h.Holiday_date))
        Assert.Equal(17, db.Sql("SELECT COUNT(*) FROM tbl_sys_holiday WHERE Id_Client = @p0", client))
        ' The year query with another state returns 17 and the count stays 17, so the stored year
        ' is read instead of being generated again.
        Assert.Equal(17, H.pusf_get_holidays_for_year_from_db(client, location, 2025, H.Country_States.Berlin).Count)
        Assert.Equal(17, db.Sql("SELECT COUNT(*) FROM tbl_sys_holiday WHERE Id_Client = @p0", client))
    End Sub

    <Fact>
    Public Sub G8_holidays_of_a_date_range_from_db_generated_or_stored()
        Dim client = Guid.NewGuid, location = Guid.NewGuid
        Dim expected = {#12/24/2025#, #12/25/2025#, #12/26/2025#, #12/31/2025#, #1/1/2026#, #1/6/2026#}
        ' The first pass generates and stores both years the range touches; the second must read
        ' the same six dates back.
        For i = 1 To 2
            Dim range = H.pusf_get_holidays_for_daterange_from_db(client, location, #12/20/2025#, #1/10/2026#, H.Country_States.Bayern)
            Assert.Equal(expected, range.Select(Function(h) h.Holiday_date).OrderBy(Function(d) d))
        Next
        ' 34 = 17 rows for each of 2025 and 2026; the second pass added none.
        Assert.Equal(34, db.Sql("SELECT COUNT(*) FROM tbl_sys_holiday WHERE Id_Client = @p0", client))
    End Sub

    <Fact>
    Public Sub G9_day_booking_from_stamps()
        Dim emp = Guid.NewGuid
        Dim booking As New TT.cls_time_booking(True) With {.Id_employee = emp, .Date = #3/4/2024#, .Worktime_summary = 480, .Bookingtime_from = "06:00", .Bookingtime_to = "18:00"}
        ' This inactive stamp lies after the last active one and must not become the end of the
        ' day.
        Dim inactive = Stamp(emp, booking.Id, #3/4/2024 17:00#, 1)
        inactive.Inactive = True
        For Each s In {Stamp(emp, booking.Id, #3/4/2024 12:33#, 0), Stamp(emp, booking.Id, #3/4/2024 16:30#, 0), inactive, Stamp(emp, booking.Id, #3/4/2024 7:58#, 0),
                       Stamp(emp, booking.Id, #3/4/2024 12:03#, 0), Stamp(emp, booking.Id, #3/4/2024 10:00#, 0, 8), Stamp(emp, booking.Id, #3/4/2024 10:15#, 0, 8)}
            booking.lst_timerecords.Add(s)
        Next
        ' Sorted by time: 07:58–10:00 = 122, 10:15–12:03 = 108 and 12:33–16:30 = 237 give 467.
        ' Only the type-8 gap 10:00–10:15 counts as Pause (15); the 30-minute gap at noon does
        ' not. Overtime is 467 − 480 = −13.
        booking.pus_calculate_timerecords()
        Assert.Equal(467, booking.Working_time)
        Assert.Equal(15, booking.Pause)
        Assert.Equal("07:58", booking.Start_Output)
        Assert.Equal("16:30", booking.End_Output)
        Assert.Equal(-13, booking.Work_overtime_minute)
        ' States follow time order after the calculation: alternating come and go for active
        ' stamps, and −1 for the inactive 17:00.
        Assert.Equal({1, 0, 1, 0, 1, 0, -1}, booking.lst_timerecords.Select(Function(s) s.State))
        Assert.Equal(#3/4/2024 7:58#, booking.puf_get_first_timerecord().Datetime)
        Assert.Equal(#3/4/2024 16:30#, booking.puf_get_last_timerecord().Datetime)
    End Sub

    ''' <summary>
    ''' With no stamps, Start shows 00:00 and there is no first record; a lone come gives 0 minutes
    ''' and End stays 00:00 because no go closes it.
    ''' </summary>
    <Fact>
    Public Sub G9_open_day_and_empty_day()
        Dim booking As New TT.cls_time_booking(True) With {.Id_employee = Guid.NewGuid, .Date = #3/4/2024#}
        booking.pus_calculate_timerecords()
        Assert.Equal("00:00", booking.Start_Output)
        Assert.Null(booking.puf_get_first_timerecord())
        booking.lst_timerecords.Add(Stamp(booking.Id_employee, booking.Id, #3/4/2024 7:00#, 0))
        booking.pus_calculate_timerecords()
        Assert.Equal(0, booking.Working_time)
        Assert.Equal("07:00", booking.Start_Output)
        Assert.Equal("00:00", booking.End_Output)
    End Sub

    <Fact>
    Public Sub G10_bookings_loaded_by_day_and_range()
        Dim emp = Guid.NewGuid
        For Each d In {"2024-02-05", "2024-02-06"}
            ' Dates go in as ISO strings; Start and Start_Output are stored as text.
            db.Sql("INSERT INTO tbl_td_time_bookings (Id, Id_employee, [Date], Working_time, Start, Start_Output) VALUES (@p0, @p1, @p2, 480, '08:00', '08:00')", Guid.NewGuid, emp, d)
        Next
        Dim day = TT.cls_time_booking.pusf_get_timebooking(emp, #2/5/2024#)
        Assert.Equal(480, day.Working_time)
        Assert.Equal("08:00", day.Start_Output)
        ' A booking read from the table reports no pending changes.
        Assert.False(day.puf_getChangestate())
        Assert.Null(TT.cls_time_booking.pusf_get_timebooking(emp, #2/7/2024#))
        ' Both range ends are inclusive: 5–6 February finds both rows, and 6–29 February only the
        ' one on the 6th.
        Assert.Equal(2, TT.cls_time_booking.pusf_get_timebooking(emp, #2/5/2024#, #2/6/2024#).Count)
        Assert.Single(TT.cls_time_booking.pusf_get_timebooking(emp, #2/6/2024#, #2/29/2024#))
    End Sub

    <Fact>
    Public Sub G11_first_stamp_and_its_going_stamp_saved_and_loaded()
        Dim emp = Guid.NewGuid, booking = Guid.NewGuid
        ' The come is saved first because the save checks each stamp against its predecessor.
        Dim comes = Stamp(emp, booking, #3/4/2024 7:58#, 1)
        comes.pus_Save()
        Stamp(emp, booking, #3/4/2024 16:30#, 0).pus_Save()
        Dim back As New TT.TimeRecords
        back.pus_Fill(comes.Id)
        Assert.Equal(#3/4/2024 7:58#, back.Datetime)
        ' Time is the time-of-day part of Datetime.
        Assert.Equal(New TimeSpan(7, 58, 0), back.Time)
        Assert.Equal(1, back.State)
        Dim stamps = TT.TimeRecords.pusf_fill_timerecords(booking)
        ' Stamps of a booking come back in time order, loaded as unchanged.
        Assert.Equal({1, 0}, stamps.Select(Function(s) s.State))
        Assert.False(stamps(1).puf_getChangestate())
    End Sub

    <Fact>
    Public Sub G11_state_check_and_active_stamps()
        Dim emp = Guid.NewGuid, booking = Guid.NewGuid
        ' A booking whose first saved stamp is a go is refused with a message containing Kommt.
        Dim ex = Assert.Throws(Of Exception)(Sub() Stamp(emp, booking, #3/5/2024 7:00#, 0).pus_Save())
        Assert.Contains("Kommt", ex.Message)
        Stamp(emp, booking, #3/5/2024 7:00#, 1).pus_Save()
        ' A second come directly after a come is refused with a message containing Vorgänger.
        ex = Assert.Throws(Of Exception)(Sub() Stamp(emp, booking, #3/5/2024 9:00#, 1).pus_Save())
        Assert.Contains("Vorgänger", ex.Message)
        Dim old = Stamp(emp, booking, #3/5/2024 12:00#, 0)
        old.Inactive = True
        old.pus_Save()
        ' With True only active stamps are returned: the 7:00 come, not the inactive 12:00 go.
        Assert.Single(TT.TimeRecords.pusf_fill_timerecords(booking, True))
        Dim day As New TT.Shiftshedule_Worth With {.Id_employee = emp, .Date = #3/5/2024#}
        ' The new stamp takes its booking id from the day's cls_timebookings and the day's date at
        ' midnight, and stays unsaved.
        Dim fresh = TT.TimeRecords.pusf_create_new_timerecord(day)
        Assert.Equal(day.cls_timebookings.Id, fresh.Id_Timebooking)
        Assert.Equal(#3/5/2024#, fresh.Datetime)
        Assert.True(fresh.isNew)
    End Sub

    <Fact>
    Public Sub G12_worktime_rows_with_breaks_copied_saved_and_reloaded()
        Dim owner = Guid.NewGuid
        Dim days = Week(owner)
        Assert.Equal(7, days.Count)
        Dim monday = days(0)
        Assert.True(monday.Monday)
        monday.Worktime_from = "08:00"
        monday.Worktime_to = "16:30"
        ' 08:00–16:30 is 510 minutes; the 30-minute break then lowers it to 480.
        Assert.Equal(510, monday.Worktime_summary)
        monday.pus_Add_Break()
        monday.List_Break(0).Worktime_from = "12:00"
        monday.List_Break(0).Worktime_to = "12:30"
        Assert.Equal(30, monday.Breaktime_summary)
        Assert.Equal(480, monday.Worktime_summary)
        ' Copies Monday's times and breaks onto the rows up to Friday: days(4) gets them, while
        ' days(5), Saturday, keeps 00:00.
        TT.cls_worktime.puss_Copy_From_Monday_To_Friday(Nothing, days, monday)
        Assert.Equal(480, days(4).Worktime_summary)
        Assert.Equal("12:00", days(4).List_Break(0).Worktime_from)
        Assert.Equal("00:00", days(5).Worktime_from)
        days.ForEach(Sub(w) w.pus_Save())
        Dim back = Week(owner)
        ' Sequence numbers the weekdays from Monday = 1, so 5 is Friday; its break comes back as a
        ' row of its own.
        Dim friday = back.Single(Function(w) w.Sequence = 5)
        Assert.Equal(480, friday.Worktime_summary)
        Assert.Equal(30, Assert.Single(friday.List_Break).Worktime_summary)
        Assert.False(friday.puf_getChangestate())
        ' Breaks copied from a template of variable worktime keep the break model and recalculate.
        monday.pus_SetWorkingTimeModel(WC.Worktime_Model.Worktime_Variable)
        TT.cls_worktime.puss_Copy_From_Monday_To_Friday(Nothing, days, monday)
        ' 12:00–12:45 gives 45, so a break copied under the variable model still recalculates when
        ' edited.
        days(4).List_Break(0).Worktime_to = "12:45"
        Assert.Equal(45, days(4).List_Break(0).Worktime_summary)
    End Sub

    <Fact>
    Public Sub G12_loaded_row_and_its_breaks_recalculate_on_edit()
        Dim owner = Guid.NewGuid, monday = Guid.NewGuid
        ' A stored day 07:00–16:00 with only text totals, plus its break as a row owned by the
        ' day's Id with Sequence 0.
        db.Sql("INSERT INTO tbl_md_worktime (Id, Id_owner, Sequence, Worktime_from, Worktime_to, Worktime_summary_output, Breaktime_summary_output) VALUES (@p0, @p1, 1, '07:00', '16:00', '08:00', '01:00')", monday, owner)
        db.Sql("INSERT INTO tbl_md_worktime (Id, Id_owner, Sequence, Worktime_from, Worktime_to, Worktime_summary_output) VALUES (@p0, @p1, 0, '12:00', '13:00', '01:00')", Guid.NewGuid, monday)
        Dim day = Assert.Single(Week(owner))
        Assert.False(day.puf_getChangestate())
        ' The totals are recomputed from the times on edit: 07:00–17:00 = 600 minus the 60-minute
        ' break gives 540.
        day.Worktime_to = "17:00"
        Assert.Equal(540, day.Worktime_summary)
        day.List_Break(0).Worktime_to = "12:30"
        ' The break is shortened to 30 minutes, so 600 − 30 = 570.
        Assert.Equal(570, day.Worktime_summary)
        day.pus_Add_Break()
        day.List_Break(1).Worktime_from = "15:00"
        day.List_Break(1).Worktime_to = "15:10"
        Assert.Equal(40, day.Breaktime_summary)
        ' Breaks now add up to 30 + 10 = 40, and 600 − 40 = 560.
        Assert.Equal(560, day.Worktime_summary)
    End Sub

    <Fact>
    Public Sub G12_removed_break_is_deleted_and_models_set_the_calculation()
        Dim owner = Guid.NewGuid
        Dim days = Week(owner)
        ' days(6) is Sunday; 22:00 to 06:00 crosses midnight and still counts 480 minutes.
        Dim night = days(6)
        night.Worktime_from = "22:00"
        night.Worktime_to = "06:00"
        Assert.Equal(480, night.Worktime_summary)
        night.pus_Add_Break()
        Dim break = night.List_Break(0)
        break.Worktime_from = "02:00"
        break.Worktime_to = "02:45"
        ' 480 − 45 for the 02:00–02:45 break.
        Assert.Equal(435, night.Worktime_summary)
        night.pus_Save()
        ' The save writes the day row and its break row: two rows.
        Assert.Equal(2, db.Sql("SELECT COUNT(*) FROM tbl_md_worktime WHERE Id = @p0 OR Id_owner = @p0", night.Id))
        night.pus_Remove_Break(break.Id)
        Assert.Equal(480, night.Worktime_summary)
        night.pus_Save()
        ' Saving after the removal deletes the break row itself.
        Assert.Equal(0, db.Sql("SELECT COUNT(*) FROM tbl_md_worktime WHERE Id = @p0", break.Id))
        night.pus_SetWorkingTimeModel(WC.Worktime_Model.Worktime_Variable)
        night.Worktime_to = "07:00"
        ' Under the variable worktime model, moving the end to 07:00 leaves the summary at 480
        ' instead of recomputing it from the times.
        Assert.Equal(480, night.Worktime_summary)
        ' A break entered under the variable break model is recalculated when the model turns fixed.
        night.pus_SetBreakTimeModel(WC.Worktime_Model.Breaktime_Variable)
        night.pus_Add_Break()
        night.List_Break(0).Worktime_from = "03:00"
        night.List_Break(0).Worktime_to = "03:30"
        night.pus_SetBreakTimeModel(WC.Worktime_Model.Breaktime_Fixed)
        ' Turning the model back to fixed recalculates 03:00–03:30 to 30.
        Assert.Equal(30, night.List_Break(0).Worktime_summary)
    End Sub

    <Fact>
    Public Sub G13_worktime_of_a_weekly_employee_on_a_date()
        Dim emp = Guid.NewGuid, monday = Guid.NewGuid
        db.Sql("INSERT INTO tbl_md_employee (id, Name) VALUES (@p0, 'Woche')", emp)
        db.Sql("INSERT INTO tbl_md_worktime (Id, Id_owner, Sequence, Worktime_from, Worktime_summary, Worktime_summary_output) VALUES (@p0, @p1, 1, '07:00', 480, '08:00')", monday, emp)
        ' 15 April 2024 is a Monday, so the Sequence 1 row of the weekly employee is found;
        ' Guid.Empty is passed as worth.
        Assert.Equal(monday, TT.cls_worktime.pusf_get_cls_worktime(emp, #4/15/2024#, Guid.Empty).Id)
        Dim employee As New staff.cls_employee
        employee.pus_Fill(emp)
        ' 22 April 2024 is also a Monday, read through the overload taking a filled employee.
        Assert.Equal(480, TT.cls_worktime.pusf_get_cls_worktime(employee, #4/22/2024#, Nothing).Worktime_summary)
        ' 21 April 2024 is a Sunday and has no row, so the result is Nothing.
        Assert.Null(TT.cls_worktime.pusf_get_cls_worktime(emp, #4/21/2024#, Guid.Empty))
    End Sub

    <Fact>
    Public Sub G13_worktime_of_a_shift_employee_from_own_or_default_model()
        Dim emp = Guid.NewGuid, worth = Guid.NewGuid, model = Guid.NewGuid, fallback = Guid.NewGuid, other = Guid.NewGuid
        db.Sql("INSERT INTO tbl_md_employee (id, Name) VALUES (@p0, 'Schicht')", emp)
        ' Worktime_shift = 1 makes the lookup go through shift models instead of the employee's
        ' own rows.
        db.Sql("INSERT INTO tbl_md_worktime_configuration (Id, Id_owner, Worktime_shift) VALUES (@p0, @p1, 1)", Guid.NewGuid, emp)
        db.Sql("INSERT INTO tbl_md_employee_shifttype (ID, ID_Employee, ID_Worth, ID_Model) VALUES (@p0, @p1, @p2, @p3)", Guid.NewGuid, emp, worth, model)
        ' The employee's shift type links this worth to the model "eigenes".
        db.Sql("INSERT INTO tbl_sys_worth_shiftshedule (Id, Id_Worth, name, [Default]) VALUES (@p0, @p1, 'eigenes', 0)", model, worth)
        db.Sql("INSERT INTO tbl_sys_worth_shiftshedule (Id, Id_Worth, name, [Default]) VALUES (@p0, @p1, 'Standard', 1)", fallback, other)
        Dim tuesday = Guid.NewGuid, standard = Guid.NewGuid
        db.Sql("INSERT INTO tbl_md_worktime (Id, Id_owner, Sequence, Worktime_from) VALUES (@p0, @p1, 2, '06:00')", tuesday, model)
        db.Sql("INSERT INTO tbl_md_worktime (Id, Id_owner, Sequence, Worktime_from) VALUES (@p0, @p1, 2, '14:00')", standard, fallback)
        db.Sql("INSERT INTO tbl_md_worktime (Id, Id_owner, Sequence, Worktime_from, Worktime_to) VALUES (@p0, @p1, 0, '10:00', '10:15')", Guid.NewGuid, tuesday)
        ' 16 April 2024 is a Tuesday: the Sequence 2 row of the linked model, loaded with its
        ' break row.
        Dim own = TT.cls_worktime.pusf_get_cls_worktime(emp, #4/16/2024#, worth)
        Assert.Equal(tuesday, own.Id)
        Assert.Equal("10:00", Assert.Single(own.List_Break).Worktime_from)
        ' For a worth the employee has no shift type for, the model marked Default of that worth
        ' is used.
        Assert.Equal(standard, TT.cls_worktime.pusf_get_cls_worktime(emp, #4/16/2024#, other).Id)
        ' 17 April 2024 is a Wednesday and neither model has a Sequence 3 row, so the result is
        ' Nothing.
        Assert.Null(TT.cls_worktime.pusf_get_cls_worktime(emp, #4/17/2024#, worth))
    End Sub

    <Fact>
    Public Sub G14_worktime_configuration_loaded_or_defaulted()
        Dim owner = Guid.NewGuid
        Dim fresh As New WC
        ' With no stored row the configuration comes back new, bound to the owner and defaulted to
        ' the weekly type.
        fresh.pus_Fill(owner)
        Assert.True(fresh.isNew)
        Assert.Equal(owner, fresh.Id_owner)
        Assert.True(fresh.Worktime_week)
        Assert.Equal(WC.Worktime_Type.Worktime_Week, fresh.puf_Worktime_Type)
        ' Flags stored: shift type, variable worktime, fixed break time, planning on.
        db.Sql("INSERT INTO tbl_md_worktime_configuration (Id, Id_owner, Worktime_week, Worktime_month, Worktime_shift, Worktime_fixed, Worktime_variable, Breaktime_fixed, Breaktime_variable, Planning) VALUES (@p0, @p1, 0, 0, 1, 0, 1, 1, 0, 1)", Guid.NewGuid, owner)
        Dim stored As New WC
        stored.pus_Fill(owner)
        Assert.False(stored.puf_getChangestate())
        Assert.Equal(WC.Worktime_Type.Worktime_Shift, stored.puf_Worktime_Type)
        Assert.Equal(WC.Worktime_Model.Worktime_Variable, stored.puf_Worktime_Model)
        Assert.Equal(WC.Worktime_Model.Breaktime_Fixed, stored.puf_Breaktime_Model)
        Assert.True(stored.Planning)
    End Sub

    <Fact>
    Public Sub G14_month_model_target_of_more_than_99_hours_loads()
        Dim owner = Guid.NewGuid
        ' 9630 minutes = 160 h 30 min; the text total needs more than two hour digits.
        db.Sql("INSERT INTO tbl_md_worktime_configuration (Id, Id_owner, Worktime_week, Worktime_month, Worktime_shift, Worktime_fixed, Breaktime_fixed, Worktime_month_summary, Worktime_month_summary_output) VALUES (@p0, @p1, 0, 1, 0, 1, 1, 9630, '160:30')", Guid.NewGuid, owner)
        Dim month As New WC
        ' A refused time text shows a message box, which would block the test: it then fails by time.
        Assert.True(Task.Run(Sub() month.pus_Fill(owner)).Wait(30000), "pus_Fill asked")
        Assert.Equal(WC.Worktime_Type.Worktime_Month, month.puf_Worktime_Type)
        Assert.Equal(9630, month.Worktime_month_summary)
        Assert.Equal("160:30", month.Worktime_month_summary_output)
    End Sub

    <Fact>
    Public Sub G15_time_calculation_configuration_created_then_saved()
        Dim client = Guid.NewGuid, location = Guid.NewGuid
        Dim config As New TT.cls_timecalculation_configuration
        ' Filling a missing configuration already stores its row; the flag read straight from the
        ' table is True.
        config.pus_Fill(client, location)
        Assert.Equal(True, db.Sql("SELECT Track_Duplicate_Bookings FROM tbl_sys_timecalculation_configuration WHERE Id_client = @p0 AND Id_location = @p1", client, location))
        config.Duplicate_minutes = 5
        config.Autobooking_overtime = True
        ' The save updates that row, so the client keeps exactly one row.
        config.pus_Save()
        Dim back As New TT.cls_timecalculation_configuration
        back.pus_Fill(client, location)
        Assert.Equal(5, back.Duplicate_minutes)
        Assert.True(back.Autobooking_overtime)
        ' Show_exception_not_present was never set here, so it comes back True by default.
        Assert.True(back.Show_exception_not_present)
        Assert.Equal(1, db.Sql("SELECT COUNT(*) FROM tbl_sys_timecalculation_configuration WHERE Id_client = @p0", client))
    End Sub

    <Fact>
    Public Sub G17_time_clock_device_saved_and_loaded()
        Dim client = Guid.NewGuid
        Dim device As New TT.TimeDevice(client, Guid.NewGuid, TT.TimeDevice.Device_Type.TIMEREADER) With {.Name = "Eingang", .Ip_address = "127.0.0.1", .Port = 1001, .Id_device = 7}
        device.pus_Save()
        Dim back As New TT.TimeDevice
        back.pus_Fill(device.Id)
        Assert.Equal("Eingang", back.Name)
        ' Querytime was not set and comes back as 5; TIMEREADER is stored as type 1.
        Assert.Equal(5, back.Querytime)
        Assert.Equal(1, back.Type)
        Assert.Equal(client, back.Id_client)
        back.Port = 1002
        ' Saving a loaded device updates its row: the port changes and the count stays 1.
        back.pus_Save()
        Assert.Equal(1002, db.Sql("SELECT Port FROM tbl_sys_device WHERE Id_client = @p0", client))
        Assert.Equal(1, db.Sql("SELECT COUNT(*) FROM tbl_sys_device WHERE Id_client = @p0", client))
    End Sub

    <Fact>
    Public Sub G18_terminal_rows_read_and_erased()
        ' The address and port of the terminal are read from the application settings.
        Dim address = ConfigurationManager.AppSettings("timeterminal_address")
        Dim port = CInt(ConfigurationManager.AppSettings("timeterminal_port"))
        Using terminal As New timeterminal.TimeTerminal(address, port, 7)
            For i = 0 To 26
                ' 27 rows with cards 470…4726, state 8 on row 1 only, and times one minute apart
                ' from 07:58:12.
                terminal.AddRecord("47" & i, If(i = 1, 8, 0), #3/4/2024 7:58:12#.AddMinutes(i))
            Next
            Dim tool As New TT.cls_timerecordingtool With {.RemoteIP = address, .RemotePort = port, .set_DeviceId = 7}
            Assert.True(tool.OpenConnection())
            Assert.Equal(27, tool.GetRowCount())
            Dim records = tool.GetAllRecords()
            Assert.Equal(27, records.Count)
            Dim last = records(26)
            ' Row i = 26 is numbered 27 from 1, has card "4726" and time 07:58:12 + 26 min =
            ' 08:24:12; dates come back as dd.MM.yyyy.
            Assert.Equal({"27", "4726", "0", "04.03.2024", "08:24:12"}, {last.Number, last.Cardnumber, last.State, last.Date_str, last.Time_str})
            Assert.Equal("8", records(1).State)
            ' Clearing empties the terminal, and a later read gives Nothing rather than an empty
            ' list.
            Assert.Contains("A", tool.ClearDatabase())
            Assert.Equal(0, terminal.Count)
            Assert.Null(tool.GetAllRecords())
            Assert.True(tool.CloseConnection())
        End Using
    End Sub

    <Fact>
    Public Sub G19_overtime_record_stamps_the_editor_and_notifies_its_observer()
        Dim overtime As New TT.cls_overtime
        overtime.Comment = ""
        ' Setting Comment alone leaves the editor empty.
        Assert.Equal(Guid.Empty, overtime.ID_Editor)
        overtime.Bookingworth = 1.5D
        ' Setting Bookingworth stamps the session user from the fixture and an edit date.
        Assert.Equal(DatabaseFixture.id_user, overtime.ID_Editor)
        Assert.True(overtime.Editdate.HasValue)
        Dim watcher As New Observer
        overtime.AddObserver(watcher)
        overtime.Payout = True
        overtime.Payout = True
        ' Both assignments of the same value notified, so each set counts, not just a change.
        Assert.Equal(2, watcher.Calls)
        overtime.RemoveObserver(New Observer)
        overtime.Payout = False
        Assert.Equal(2, watcher.Calls)
    End Sub

    <Fact>
    Public Sub G20_infocenter_user_table_created_and_read()
        db.Sql("DROP TABLE tbl_sys_infocenter_user")
        TT.Infocenter_User.puss_Create_Tables()
        ' The second call runs against an existing table and must not fail.
        TT.Infocenter_User.puss_Create_Tables()
        Dim user = Guid.NewGuid, domain = "FIRMA\" & user.ToString
        db.Sql("INSERT INTO tbl_sys_infocenter_user (id_user, domainname, timetracking) VALUES (@p0, @p1, 1)", user, domain)
        Dim found As New TT.Infocenter_User
        found.pus_Fill(domain)
        Assert.Equal(user, found.Id_user)
        ' The insert supplies no id, so a non-empty Id comes from the created table.
        Assert.NotEqual(Guid.Empty, found.Id)
        Assert.True(found.timetracking)
        Assert.Contains(TT.Infocenter_User.pusf_fill_list(), Function(u) u.Id_user = user)
    End Sub

    <Fact>
    Public Sub G22_overtime_lookups_of_an_employee()
        Dim emp = Guid.NewGuid
        ' Two June rows and one July row; only the ones in the queried range may count.
        For Each b In {({"2024-06-03", 30, 0.5D, 0D}), ({"2024-06-04", 60, 1D, 1D}), ({"2024-07-01", 15, 0.25D, 0D})}
            db.Sql("INSERT INTO tbl_td_time_bookings (Id, Id_employee, [Date], Work_overtime_minute, Work_overtime_decimal, Overtime) VALUES (@p0, @p1, @p2, @p3, @p4, @p5)", Guid.NewGuid, emp, b(0), b(1), b(2), b(3))
        Next
        db.Sql("INSERT INTO tbl_md_employee_yearworth (Id, Id_employee, [Month], [Year], Lzk) VALUES (@p0, @p1, 2, 2024, 9)", Guid.NewGuid, emp)
        db.Sql("INSERT INTO tbl_md_employee_yearworth (Id, Id_employee, [Month], [Year], Lzk) VALUES (@p0, @p1, 1, 2024, 2.25)", Guid.NewGuid, emp)
        ' 30 + 60 = 90 minutes from June; July's 15 is outside the range.
        Assert.Equal(90, TT.pusf_fill_overtime_minute(emp, #6/1/2024#, #6/30/2024#))
        Assert.Equal(2.5D, TT.pusf_fill_overtime_decimal(emp, #6/1/2024#, #6/30/2024#))
        ' True adds the carried-over value for the year, 2.25, so 2.5 + 2.25 = 4.75, shown as
        ' "4:45".
        Assert.Equal(4.75D, TT.pusf_fill_overtime_decimal(emp, #6/1/2024#, #6/30/2024#, True))
        Assert.Equal("2:30", TT.pusf_fill_overtime_string(emp, #6/1/2024#, #6/30/2024#))
        Assert.Equal("4:45", TT.pusf_fill_overtime_string(emp, #6/1/2024#, #6/30/2024#, True))
        ' The carry-over is the Lzk of the January row of 2024, not February's 9; 2.25 h = 135 min
        ' = "2:15".
        Assert.Equal(2.25D, TT.pusf_fill_overtime_before_decimal(emp, 2024))
        Assert.Equal(135, TT.pusf_fill_overtime_before_minute(emp, 2024))
        Assert.Equal("2:15", TT.pusf_fill_overtime_before_string(emp, 2024))
        ' A year without rows gives 0.
        Assert.Equal(0D, TT.pusf_fill_overtime_before_decimal(emp, 2023))
    End Sub
End Class
