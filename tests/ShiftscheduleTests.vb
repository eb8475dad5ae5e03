Imports TT = ixledor.global.data.timetracking

<Collection("database")>
Public Class ShiftscheduleTests
    ''' <summary>
    ''' Shared database fixture. Employees, users and form names are fresh GUIDs, so tests do not
    ''' see each other's rows.
    ''' </summary>
    Private ReadOnly db As DatabaseFixture

    Public Sub New(fixture As DatabaseFixture)
        UseGermanCulture()
        db = fixture
    End Sub

    ''' <summary>An active employee (8 hours a day) whose shift planning is on since 2020.</summary>
    Private Function NewEmployee() As Guid
        ' Number 7 and Regular_worktime_day 8 feed the name text of the pivot and the 480 minutes
        ' of a work day.
        Dim id = Guid.NewGuid
        db.Sql("INSERT INTO tbl_md_employee (id, Number, Name, Firstname, Inactive, Regular_worktime_day, Id_client, Id_location) VALUES (@p0, 7, 'Muster', 'Max', 0, 8, @p1, @p2)",
               id, DatabaseFixture.id_client, DatabaseFixture.id_location)
        ' The worktime configuration is owned by the employee; its Planning flag and date make
        ' this employee planned for the fill tests.
        db.Sql("INSERT INTO tbl_md_worktime_configuration (Id, Id_owner, Worktime_week, Worktime_fixed, Breaktime_fixed, Planning, Planning_date) VALUES (@p0, @p1, 1, 1, 1, 1, '2020-01-01')", Guid.NewGuid, id)
        Return id
    End Function

    ''' <summary>The employee's Monday worktime: 08:00 to 16:30, 480 minutes.</summary>
    Private Function AddMondayWorktime(employee As Guid) As Guid
        Dim id = Guid.NewGuid
        ' G3 works on a Monday and expects this row as the day's worktime, with its 08:00 start
        ' and 480 minutes copied into the booking.
        db.Sql("INSERT INTO tbl_md_worktime (Id, Id_owner, Sequence, Type, Worktime_from, Worktime_to, Worktime_summary, Worktime_summary_output, Bookingtime_from, Bookingtime_to, Breaktime_summary, Breaktime_summary_output) VALUES (@p0, @p1, 1, 0, '08:00', '16:30', 480, '08:00', '06:00', '18:00', 30, '00:30')", id, employee)
        Return id
    End Function

    Private Shared Function Value(type As Integer, unit As Integer, rating As Decimal) As system_config.cls_values
        ' Type picks the kind of time (0 work, 1 holiday, 2 sick in the G3 tests); unit and rating
        ' give its size.
        Return New system_config.cls_values With {.Id = Guid.NewGuid, .Shiftshedule_Type = type, .Unit = unit, .Rating = rating}
    End Function

    <Fact>
    Public Sub G1_fill_loads_stored_days_and_adds_the_first_day()
        Dim emp = NewEmployee()
        ' A stored day with 480 work minutes and no time booking row of its own.
        db.Sql("INSERT INTO tbl_td_shiftshedule (Id, Id_employee, [Date], Work, Work_minute) VALUES (@p0, @p1, '2024-03-06', 1, 480)", Guid.NewGuid, emp)
        Dim plan As New TT.Shiftshedule
        ' Fill is expected to add the first day of the range, keep the stored day and leave the
        ' other days out.
        plan.pus_Fill(#3/4/2024#, #3/8/2024#, emp)
        Dim e = Assert.Single(plan.List_Shiftshedule_Employee)
        Assert.Equal("Muster", e.Name)
        Assert.Equal({#3/4/2024#, #3/6/2024#}, e.List_Shiftshedule_Worth.Select(Function(w) w.Date).OrderBy(Function(d) d))
        Assert.Equal(480, e.List_Shiftshedule_Worth.Single(Function(w) w.Date = #3/6/2024#).Work_minute)
        ' Both days exist in the database afterwards, each with a time booking row, so fill writes
        ' what it adds.
        Assert.Equal(2, db.Sql("SELECT COUNT(*) FROM tbl_td_shiftshedule WHERE Id_employee = @p0", emp))
        Assert.Equal(2, db.Sql("SELECT COUNT(*) FROM tbl_td_time_bookings WHERE Id_employee = @p0", emp))
    End Sub

    <Fact>
    Public Sub G1_fill_skips_the_first_day_of_inactive_employees_and_finds_planned_ones()
        Dim inactive = NewEmployee(), planned = NewEmployee()
        ' The inactive employee's exit date falls the day after their only stored day.
        db.Sql("UPDATE tbl_md_employee SET Inactive = 1, Exit_date = '2024-03-05' WHERE id = @p0", inactive)
        db.Sql("INSERT INTO tbl_td_shiftshedule (Id, Id_employee, [Date]) VALUES (@p0, @p1, '2024-03-04')", Guid.NewGuid, inactive)
        Dim plan As New TT.Shiftshedule
        plan.pus_Fill(#3/6/2024#, #3/8/2024#, planned)
        ' The planned employee gets exactly one day, the first of the range.
        Assert.Single(Assert.Single(plan.List_Shiftshedule_Employee).List_Shiftshedule_Worth)
        plan.pus_Fill(#3/4/2024#, #3/8/2024#, inactive)
        ' The inactive employee keeps only the stored day on the first date, and the exit date
        ' itself is not found.
        Assert.Single(Assert.Single(plan.List_Shiftshedule_Employee).List_Shiftshedule_Worth)
        Assert.Null(plan.puf_Search_Shiftshedule_Worth(inactive, #3/5/2024#))
        Assert.NotNull(plan.puf_Search_Shiftshedule_Worth(inactive, #3/4/2024#))
    End Sub

    <Fact>
    Public Sub G2_day_added_saved_reloaded_and_removed()
        Dim emp = NewEmployee()
        Dim plan As New TT.Shiftshedule
        plan.pus_Fill(#4/1/2024#, #4/5/2024#, emp)
        Dim e = plan.puf_Search_Shiftshedule_Employee(emp)
        ' The lookup ignores the time of day: 10:00 finds the same object that the employee's own
        ' search returns for that date.
        Dim day = plan.puf_Search_Shiftshedule_Worth(emp, #4/3/2024 10:00#)
        Assert.Same(day, e.puf_Search_ShiftsheduleWorth(#4/3/2024#))
        day.Work = 1 : day.Work_minute = 450
        day.cls_timebookings.Worktime_summary = 450
        ' The new stamp is built from the day and is saved only once it is added to the booking's
        ' timerecords.
        Dim stamp = TT.TimeRecords.pusf_create_new_timerecord(day)
        stamp.Datetime = #4/3/2024 7:00# : stamp.State = 1
        day.cls_timebookings.lst_timerecords.Add(stamp)
        ' Change tracking sees the edited day and the added stamp, and saving clears it.
        Assert.True(plan.puf_getChangestate())
        plan.pus_Save()
        Assert.False(plan.puf_getChangestate())
        e.pus_calculate()
        ' 450 minutes are shown as 07:30.
        Assert.Equal(450, e.Worktime_Summary)
        Assert.Equal("07:30", e.Worktime_Summary_Output)
        Dim reloaded As New List(Of TT.Shiftshedule_Worth)
        ' A fresh load from the database confirms that the minutes and the booking were saved and
        ' that the stamp row points at the day's booking.
        TT.Shiftshedule_Worth.puss_fill_lst_shiftshedule_worth(emp, #4/1/2024#, #4/5/2024#, reloaded)
        Dim back = reloaded.Single(Function(w) w.Date = #4/3/2024#)
        Assert.Equal(450, back.Work_minute)
        Assert.Equal(450, back.cls_timebookings.Worktime_summary)
        Assert.Equal(day.cls_timebookings.Id, db.Sql("SELECT Id_Timebooking FROM tbl_td_timerecords WHERE Id = @p0", stamp.Id))
        day.cls_timebookings.lst_timerecords.Remove(stamp)
        ' The stamp is moved to lst_timebookings_delete, and the next save removes its row.
        day.cls_timebookings.lst_timebookings_delete.Add(stamp)
        plan.pus_Save()
        Assert.Equal(0, db.Sql("SELECT COUNT(*) FROM tbl_td_timerecords WHERE Id = @p0", stamp.Id))
        ' Deleting the day also drops it from the employee's list.
        plan.pus_delete_shiftshedule_worth(day)
        Assert.Null(e.puf_Search_ShiftsheduleWorth(#4/3/2024#))
    End Sub

    <Fact>
    Public Sub G2_day_save_marks_finished_by_stamp_count_and_reuses_the_booking()
        Dim emp = NewEmployee()
        Dim e As New TT.Shiftshedule_Employee
        e.pus_Fill(emp)
        ' The day is added directly on the employee and gets its own booking object.
        Dim day = e.puf_AddShiftsheduleWorth(#4/8/2024#)
        ' Asking for the booking at noon on that date returns the day's existing booking, not a
        ' new one.
        Assert.Equal(day.cls_timebookings.Id, day.puf_GetTimebooking(emp, #4/8/2024 12:00#).Id)
        For i = 1 To 7
            Dim stamp = TT.TimeRecords.pusf_create_new_timerecord(day)
            stamp.Datetime = #4/8/2024 6:00#.AddHours(i)
            day.cls_timebookings.lst_timerecords.Add(stamp)
        Next
        ' With seven stamps, the save stores the booking as unfinished.
        day.pus_Save(True)
        Assert.Equal(False, db.Sql("SELECT Finished FROM tbl_td_time_bookings WHERE Id = @p0", day.cls_timebookings.Id))
        Assert.Equal(7, db.Sql("SELECT COUNT(*) FROM tbl_td_timerecords WHERE Id_Timebooking = @p0", day.cls_timebookings.Id))
        ' With the last stamp dropped, six stamps save as finished, and the same single booking
        ' row is reused.
        day.cls_timebookings.lst_timerecords.RemoveAt(6)
        day.pus_Save(True)
        Assert.Equal(True, db.Sql("SELECT Finished FROM tbl_td_time_bookings WHERE Id = @p0", day.cls_timebookings.Id))
        Assert.Equal(1, db.Sql("SELECT COUNT(*) FROM tbl_td_time_bookings WHERE Id_employee = @p0", emp))
    End Sub

    <Fact>
    Public Sub G3_selected_work_and_holiday_values_set_the_day()
        Dim emp = NewEmployee(), worktime = AddMondayWorktime(emp)
        Dim day As New TT.Shiftshedule_Worth With {.Id = Guid.NewGuid, .Id_employee = emp, .Date = #4/15/2024#}
        ' The booking is built with True and given the employee and date, so the selected values
        ' can fill it.
        day.cls_timebookings = New TT.cls_time_booking(True) With {.Id_employee = emp, .Date = #4/15/2024#}
        ' Work with unit 0 and rating 1 gives 1 × 8 h = 480 minutes; holiday with unit 1 and
        ' rating 2 gives 2 × 60 = 120. This fits unit 0 counting days and unit 1 counting hours.
        day.pus_set_selected_values(New List(Of system_config.cls_values) From {Value(0, 0, 1D), Value(1, 1, 2D)}, New TT.cls_timecalculation_configuration, True)
        Assert.Equal(1D, day.Work)
        Assert.Equal(480, day.Work_minute)
        Assert.Equal(2D, day.Holiday)
        Assert.Equal(120, day.Holiday_minute)
        ' The Monday worktime is found and its start and minutes are copied into the booking.
        Assert.Equal(worktime, day.Id_worktime)
        Assert.Equal("08:00", day.cls_timebookings.Worktime_from)
        Assert.Equal(480, day.cls_timebookings.Worktime_summary)
        Assert.True(day.isChanged)
    End Sub

    <Fact>
    Public Sub G3_absence_and_empty_selection_reset_the_booking_window()
        Dim emp = NewEmployee(), worktime = AddMondayWorktime(emp)
        Dim day As New TT.Shiftshedule_Worth With {.Id = Guid.NewGuid, .Id_employee = emp, .Date = #4/15/2024#}
        ' The booking starts with a start time and a break, so the reset can be seen.
        day.cls_timebookings = New TT.cls_time_booking(True) With {.Id_employee = emp, .Date = #4/15/2024#, .Worktime_from = "08:00", .Breaktime_summary = 30}
        ' A whole sick day counts 480 minutes and clears work. The booking window falls back to
        ' 00:00 with no break, while the worktime id stays set.
        day.pus_set_selected_values(New List(Of system_config.cls_values) From {Value(2, 0, 1D)}, New TT.cls_timecalculation_configuration, True)
        Assert.Equal(1D, day.Sick)
        Assert.Equal(480, day.Sick_minute)
        Assert.Equal(0D, day.Work)
        Assert.Equal(worktime, day.Id_worktime)
        Assert.Equal("00:00", day.cls_timebookings.Worktime_from)
        Assert.Equal(0, day.cls_timebookings.Breaktime_summary)
        ' After the id is cleared, an empty selection zeroes the sick value and looks the worktime
        ' up again.
        day.Id_worktime = Guid.Empty
        day.pus_set_selected_values(New List(Of system_config.cls_values), New TT.cls_timecalculation_configuration, True)
        Assert.Equal(0D, day.Sick)
        Assert.Equal(worktime, day.Id_worktime)
    End Sub

    <Fact>
    Public Sub G4_pivot_of_shift_values_per_employee_and_day()
        Dim emp = NewEmployee(), group = Guid.NewGuid
        ' A group value with Number_worth 3, which the info variant shows as the Gruppe column.
        db.Sql("INSERT INTO tbl_sys_values (Id, Type, Number_worth) VALUES (@p0, 'shiftshedule_group', 3)", group)
        db.Sql("INSERT INTO tbl_td_shiftshedule (Id, Id_employee, [Date], Value_GUID, Id_Shiftshedulegroup) VALUES (@p0, @p1, '2024-05-06', 'a', @p2)", Guid.NewGuid, emp, group)
        db.Sql("INSERT INTO tbl_td_shiftshedule (Id, Id_employee, [Date], Value_GUID, Id_Shiftshedulegroup) VALUES (@p0, @p1, '2024-05-07', 'b', @p2)", Guid.NewGuid, emp, group)
        ' One row per employee. Under the German culture the date columns are named dd.MM.yyyy;
        ' they hold the Value_GUID text and are DBNull on days with no entry.
        Dim table = TT.Shiftshedule.pusf_fill_datatable_shiftshedule(#5/6/2024#, #5/8/2024#, DatabaseFixture.id_location, False, emp, Guid.Empty)
        Dim row = Assert.Single(table.Rows.Cast(Of DataRow))
        ' The name column joins surname, first name and number in parentheses.
        Assert.Equal("Muster, Max (7)", row("Name"))
        Assert.Equal("a", row("06.05.2024"))
        Assert.Equal("b", row("07.05.2024"))
        Assert.True(IsDBNull(row("08.05.2024")))
        Dim groups As New List(Of system_config.cls_values) From {New system_config.cls_values With {.Id = group}}
        ' The overload with a group list and a trailing True adds the group's Number_worth as
        ' Gruppe; with an empty location and employee it still finds this row.
        Dim info = TT.Shiftshedule.pusf_fill_datatable_shiftshedule(#5/6/2024#, #5/8/2024#, Guid.Empty, True, Guid.Empty, groups, True)
        row = Assert.Single(info.Rows.Cast(Of DataRow))
        Assert.Equal(3, row("Gruppe"))
        Assert.Equal("b", row("07.05.2024"))
    End Sub

    <Fact>
    Public Sub G4_pivot_filters_by_the_employees_shift_group()
        Dim emp = NewEmployee(), other = NewEmployee(), group = Guid.NewGuid
        ' Only emp is assigned to the group, with a change date before the planned day.
        db.Sql("INSERT INTO tbl_md_employee_shiftshedulegroup (Id, Id_employee, Id_group, Change_date) VALUES (@p0, @p1, @p2, '2024-01-01')", Guid.NewGuid, emp, group)
        For Each id In {emp, other}
            db.Sql("INSERT INTO tbl_td_shiftshedule (Id, Id_employee, [Date], Value_GUID) VALUES (@p0, @p1, '2024-05-13', 'x')", Guid.NewGuid, id)
        Next
        ' Both employees have an entry that day, yet filtering by the group id, or by a list that
        ' contains it, leaves only emp.
        Dim one = TT.Shiftshedule.pusf_fill_datatable_shiftshedule(#5/13/2024#, #5/13/2024#, DatabaseFixture.id_location, False, Guid.Empty, group)
        Assert.Equal(emp, Assert.Single(one.Rows.Cast(Of DataRow))("ID_Employee"))
        Dim groups As New List(Of system_config.cls_values) From {New system_config.cls_values With {.Id = group}}
        Dim listed = TT.Shiftshedule.pusf_fill_datatable_shiftshedule(#5/13/2024#, #5/13/2024#, DatabaseFixture.id_location, False, Guid.Empty, groups)
        Assert.Equal(emp, Assert.Single(listed.Rows.Cast(Of DataRow))("ID_Employee"))
    End Sub

    <Fact>
    Public Sub G5_shift_type_with_model_saved_and_loaded()
        Dim type As New TT.Shiftshedule_Type_Config
        ' pus_New creates the value record and its id, which the model is tied to.
        type.pus_New()
        type.cls_Value_Worth.Name = "Frühschicht"
        Dim model As New TT.Shiftshedule_Type_Config_Model
        model.pus_New(type.cls_Value_Worth.Id)
        model.name = "Standard"
        model.Default = True
        ' The model's first worktime entry is set to 06:00 to 14:00, eight hours, which reads back
        ' as 480 minutes.
        model.List_Worktime(0).Worktime_from = "06:00"
        model.List_Worktime(0).Worktime_to = "14:00"
        type.List_Type_Config_Model.Add(model)
        ' Adding the model counts as a change; after the reload no change is reported.
        Assert.True(type.puf_getChangeState())
        type.pus_Save()
        Dim back As New TT.Shiftshedule_Type_Config
        back.pus_Fill(type.cls_Value_Worth.Id)
        Assert.Equal("Frühschicht", back.cls_Value_Worth.Name)
        Assert.Equal(DatabaseFixture.id_client, back.cls_Value_Worth.Id_client)
        Dim m = Assert.Single(back.List_Type_Config_Model)
        Assert.Equal("Standard", m.name)
        Assert.True(m.Default)
        ' The model's worktime configuration keeps its id, and all seven worktime entries come
        ' back.
        Assert.Equal(model.cls_worktime_config.Id, m.cls_worktime_config.Id)
        Assert.Equal(7, m.List_Worktime.Count)
        Assert.Equal(480, m.List_Worktime.Single(Function(w) w.Sequence = 1).Worktime_summary)
        Assert.False(back.puf_getChangeState())
    End Sub

    <Fact>
    Public Sub G6_view_settings_inserted_with_defaults_then_saved()
        Dim client = Guid.NewGuid, location = Guid.NewGuid
        Dim config As New TT.Shiftshedule_Configuration(client, location)
        ' Fill on a client and location with no settings inserts a row with defaults, including a
        ' column width of 50, and derives colorSaturday from its HTML string.
        config.pus_Fill(client, location)
        Assert.Equal(50, db.Sql("SELECT Column_width FROM tbl_sys_shiftshedule_configuration WHERE Id_client = @p0", client))
        Assert.Equal(System.Drawing.ColorTranslator.FromHtml(config.HtmlColorSaturday), config.colorSaturday)
        config.Column_width = 80
        config.HtmlColorHoliday = "#00FF00"
        config.pus_Save()
        Dim back As New TT.Shiftshedule_Configuration(client, location)
        back.pus_Fill(client, location)
        Assert.Equal(80, back.Column_width)
        ' #00FF00 reads back as opaque green, ARGB FF00FF00. Saving updated the existing row
        ' rather than adding a second one.
        Assert.Equal(&HFF00FF00, back.colorHoliday.ToArgb)
        Assert.Equal(1, db.Sql("SELECT COUNT(*) FROM tbl_sys_shiftshedule_configuration WHERE Id_client = @p0", client))
    End Sub

    <Fact>
    Public Sub G7_planner_view_of_a_user_saved_and_loaded()
        Dim user = Guid.NewGuid
        Dim view As New TT.Shiftshedule_Selected_UserView
        ' With no stored view, the user gets a new one with Selection_1 at 1 and the current year.
        view.pus_Fill(user)
        Assert.True(view.isNew)
        Assert.Equal(1, view.Selection_1)
        Assert.Equal(Date.Today.Year, view.Year)
        view.Selection_2 = 3
        view.Show_overtime = True
        view.pus_Save()
        Dim back As New TT.Shiftshedule_Selected_UserView
        back.pus_Fill(user)
        ' Filling again after the save returns the same record by Id, with no pending change until
        ' a field is set.
        Assert.Equal(view.Id, back.Id)
        Assert.Equal(3, back.Selection_2)
        Assert.True(back.Show_overtime)
        Assert.False(back.puf_getChangestate())
        back.Show_holiday_from_to = True
        Assert.True(back.puf_getChangestate())
    End Sub

    <Fact>
    Public Sub G16_free_form_is_locked_and_unlocked()
        Dim form = "frm_" & Guid.NewGuid.ToString
        ' Locking a free form returns False and records the lock for the fixture user under the
        ' name test.
        Assert.False(TT.cls_sys_form_locking.pusf_lock_form(form))
        Assert.Equal("test", db.Sql("SELECT Name FROM tbl_sys_form_locking WHERE Formname = @p0 AND Id_user = @p1", form, DatabaseFixture.id_user))
        ' Unlocking removes this user's lock row for the form.
        TT.cls_sys_form_locking.puss_unlock_form(form)
        Assert.Equal(0, db.Sql("SELECT COUNT(*) FROM tbl_sys_form_locking WHERE Formname = @p0", form))
    End Sub

    <Fact>
    Public Sub G16_unlock_keeps_other_users_locks_and_jdoe_never_locks()
        Dim form = "frm_" & Guid.NewGuid.ToString
        ' Another user's lock on the same form is expected to survive the unlock.
        db.Sql("INSERT INTO tbl_sys_form_locking (Id, Id_user, Name, Formname) VALUES (@p0, @p1, 'andere', @p2)", Guid.NewGuid, Guid.NewGuid, form)
        TT.cls_sys_form_locking.puss_unlock_form(form)
        Assert.Equal(1, db.Sql("SELECT COUNT(*) FROM tbl_sys_form_locking WHERE Formname = @p0", form))
        Dim name = system_config.pcls_credentials.user_name
        ' The credentials' user name is shared static state. It is swapped inside Try so that
        ' Finally restores it even if the assert fails, and later tests keep the normal user.
        Try
            system_config.pcls_credentials.user_name = "JDoe"
            ' With this user name, locking returns False and adds no row.
            Assert.False(TT.cls_sys_form_locking.pusf_lock_form(form))
        Finally
            system_config.pcls_credentials.user_name = name
        End Try
        Assert.Equal(1, db.Sql("SELECT COUNT(*) FROM tbl_sys_form_locking WHERE Formname = @p0", form))
    End Sub

    <Fact>
    Public Sub G21_saved_views_of_a_form()
        Dim form = "frm_" & Guid.NewGuid.ToString
        For Each n In {1, 2}
            ' Two views for the fixture user on a fresh form name, numbered 1 and 2.
            db.Sql("INSERT INTO tbl_sys_views (Id, Id_user, Number, Name, Form, [Sql]) VALUES (@p0, @p1, @p2, @p3, @p4, 'SELECT 1')", Guid.NewGuid, DatabaseFixture.id_user, n, "Ansicht " & n, form)
        Next
        Dim views As New List(Of TT.Views)
        timetracking_functions.puss_fill_list_views(views, form)
        Assert.Equal(2, views.Count)
        ' Views are picked by Number; an unknown number gives Nothing.
        Assert.Equal("Ansicht 2", timetracking_functions.pusf_get_current_view(views, 2).Name)
        Assert.Null(timetracking_functions.pusf_get_current_view(views, 3))
    End Sub
End Class
