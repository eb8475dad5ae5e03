Imports Employee = ixledor.global.data.staff.cls_employee
Imports Worktime = ixledor.global.data.timetracking.cls_worktime

''' <summary>
''' Area F: employees with their worktime configuration, timecards and worktime rows, and the
''' per-employee parts (module settings, power factor, shift-group history).
''' </summary>
<Collection("database")>
Public Class StaffTests
    Private ReadOnly db As DatabaseFixture

    Public Sub New(fixture As DatabaseFixture)
        ' The German culture set here is what later tests rely on when they compare formatted
        ' values such as "08:00" and German month and day names.
        UseGermanCulture()
        db = fixture
    End Sub

    ''' <summary>
    ''' A new employee as the employee screen prepares and saves it: seven worktime rows, Monday
    ''' 08:00-16:30 with a break 12:00-12:30, two timecards.
    ''' </summary>
    Private Function SavedEmployee(name As String, Optional inactive As Boolean = False) As Employee
        ' Builds the employee the way the employee screen does. The returned instance is still the
        ' one held in memory, not one read back from the database.
        Dim e As New Employee(DatabaseFixture.id_client, DatabaseFixture.id_location) With {.Name = name, .Inactive = inactive}
        With e.cls_worktime_configuration
            ' Creates seven worktime rows, one per weekday. Their type and models come from the
            ' employee's new worktime configuration.
            e.lst_worktime = Worktime.pusf_Fill_List_Worktime(e.id, e, .puf_Worktime_Type, .puf_Worktime_Model, .puf_Breaktime_Model, 7)
        End With
        ' Row 0 is Monday, as the Monday lookups in the round-trip tests confirm. Its worked time
        ' is 08:00 to 16:30, which is 510 minutes, less the 30-minute break from 12:00 to 12:30,
        ' giving 480.
        With e.lst_worktime(0)
            .Worktime_from = "0800"
            .Worktime_to = "1630"
            .pus_Add_Break()
            .List_Break(0).Worktime_from = "1200"
            .List_Break(0).Worktime_to = "1230"
        End With
        ' Both cards are added before the save, so the single pus_Save call has to store the
        ' employee, its configuration, its worktime rows, the break and the cards together.
        e.Add_Timecard(e.id, DatabaseFixture.id_user, "C-1")
        e.Add_Timecard(e.id, DatabaseFixture.id_user, "C-2")
        e.pus_Save()
        Return e
    End Function

    Private Shared Function Loaded(id As Guid) As Employee
        Dim r As New Employee
        ' Loads into a fresh instance, so any assertion on it checks what was stored rather than
        ' what is still in memory.
        r.pus_Fill(id)
        Return r
    End Function

    Private Shared Function Cards(e As Employee) As String()
        ' Card numbers are sorted so that the comparisons do not depend on the order the cards are
        ' loaded in.
        Return e.lst_timecard.Select(Function(c) c.Cardserialnumber).OrderBy(Function(s) s).ToArray
    End Function

    <Fact>
    Public Sub F1_lists_active_inactive_and_all_employees()
        ' The second employee is saved as inactive. This gives each list filter one employee it
        ' should keep and one it should drop.
        Dim a = SavedEmployee("F1 aktiv"), i = SavedEmployee("F1 inaktiv", True)
        Dim ids = Function(l As List(Of Employee)) l.Select(Function(x) x.id).ToList
        Dim active = Employee.pusf_Fill_Employee_List(False, False)
        Assert.Contains(a.id, ids(active))
        Assert.DoesNotContain(i.id, ids(active))
        Assert.Equal(7, active.Single(Function(x) x.id = a.id).lst_worktime.Count)
        ' The first flag selects inactive employees and the second selects all employees.
        ' Intersect narrows each result to the two employees made here, because the shared
        ' database also holds rows from other tests.
        Assert.Equal({i.id}, ids(Employee.pusf_Fill_Employee_List(True, False)).Intersect({a.id, i.id}))
        Assert.Equal({a.id, i.id}, ids(Employee.pusf_Fill_Employee_List(False, True)).Intersect({a.id, i.id}))
    End Sub

    <Fact>
    Public Sub F2_lists_the_employees_of_a_report()
        Dim a = SavedEmployee("F2 a"), b = SavedEmployee("F2 b"), c = SavedEmployee("F2 c", True), report = Guid.NewGuid
        For Each e In {b, c}
            ' Only b and c are linked to the report. a stays unlinked and must not appear in any
            ' list filtered by this report.
            db.Sql("INSERT INTO tbl_md_employee_reports (id_employee, id_report) VALUES (@p0, @p1)", e.id, report)
        Next
        ' Active employees of the report: a is not linked and c is inactive, so b is the only one
        ' left.
        Dim list = Employee.pusf_Fill_Employee_List(False, False, report)
        Assert.Equal(b.id, list.Single.id)
        ' The list query also loads each employee's timecards, not just the employee row.
        Assert.Equal({"C-1", "C-2"}, Cards(list.Single))
        Assert.Equal(c.id, Employee.pusf_Fill_Employee_List(True, False, report).Single.id)
        ' With the all flag set, the inactive c is listed next to b.
        Assert.Equal({b.id, c.id}, Employee.pusf_Fill_Employee_List(False, True, report).Select(Function(x) x.id))
    End Sub

    <Fact>
    Public Sub F3_F5_employee_round_trip_with_parts()
        Dim e = SavedEmployee("F3 Rund")
        ' 480 is the Monday worktime worked out in SavedEmployee: 510 minutes less the 30-minute
        ' break.
        Assert.Equal(480, e.lst_worktime(0).Worktime_summary)
        Dim r = Loaded(e.id)
        Assert.Equal("F3 Rund", r.Name)
        Assert.Equal(e.cls_worktime_configuration.Id, r.cls_worktime_configuration.Id)
        Assert.True(r.cls_worktime_configuration.Worktime_week)
        Assert.Equal({"C-1", "C-2"}, Cards(r))
        Assert.Equal(7, r.lst_worktime.Count)
        Dim monday = r.lst_worktime.Single(Function(w) w.Monday)
        ' The times were stored as "0800" and "1630" and come back formatted as "08:00" and
        ' "16:30".
        Assert.Equal({"08:00", "16:30"}, {monday.Worktime_from, monday.Worktime_to})
        Assert.Equal({480, 30}, {monday.Worktime_summary, monday.Breaktime_summary})
        Assert.Equal(30, monday.List_Break.Single.Worktime_summary)
    End Sub

    <Fact>
    Public Sub F3_employee_without_parts_gets_default_configuration_and_week_rows()
        Dim id = Guid.NewGuid
        ' Inserts a bare employee row, with no worktime configuration and no worktime rows.
        db.Sql("INSERT INTO tbl_md_employee (id, Name, Inactive) VALUES (@p0, 'F3 ohne', 0)", id)
        Dim r = Loaded(id)
        ' Loading an employee that has no stored configuration builds a new default one,
        ' week-based and owned by that employee.
        Assert.True(r.cls_worktime_configuration.isNew And r.cls_worktime_configuration.Worktime_week)
        Assert.Equal(id, r.cls_worktime_configuration.Id_owner)
        ' The missing week rows are filled in as sequences 1 to 7. Index 6, the seventh row, is
        ' Sunday.
        Assert.Equal({1, 2, 3, 4, 5, 6, 7}, r.lst_worktime.Select(Function(w) w.Sequence))
        Assert.True(r.lst_worktime(6).Sunday)
        ' Because the parts were created during loading, the loaded employee already counts as
        ' changed before anything is edited.
        Assert.True(r.puf_getChangestate)
        r.pus_Save()
        ' Saving writes all seven generated rows.
        Assert.Equal(7, db.Sql("SELECT COUNT(*) FROM tbl_md_worktime WHERE Id_owner = @p0", id))
        ' Reloading finds the same configuration id. This shows the generated configuration was
        ' stored and not built again on the next load.
        Assert.Equal(r.cls_worktime_configuration.Id, Loaded(id).cls_worktime_configuration.Id)
    End Sub

    <Fact>
    Public Sub F4_new_employee_defaults()
        Dim e As New Employee(DatabaseFixture.id_client, DatabaseFixture.id_location)
        Assert.NotEqual(Guid.Empty, e.id)
        ' A new employee's entry date is set to the current day.
        Assert.Equal(Date.Today, e.Entry_date.Value.Date)
        Assert.True(e.isNew And e.Statistic_overtime And Not e.Inactive)
        With e.cls_worktime_configuration
            Assert.Equal(e.id, .Id_owner)
            Assert.Equal(timetracking.cls_worktime_configuration.Worktime_Type.Worktime_Week, .puf_Worktime_Type)
            Assert.Equal(timetracking.cls_worktime_configuration.Worktime_Model.Breaktime_Fixed, .puf_Breaktime_Model)
        End With
        ' The parameterless constructor does not set up the employee's parts; pus_New does that
        ' for the id assigned here.
        Dim n As New Employee With {.id = Guid.NewGuid}
        n.pus_New()
        Assert.Equal(n.id, n.cls_worktime_configuration.Id_owner)
        Assert.NotEqual(Guid.Empty, n.cls_worktime_configuration.Id)
    End Sub

    <Fact>
    Public Sub F5_saving_a_loaded_employee_updates_and_deletes_removed_breaks()
        Dim e = SavedEmployee("F5 alt")
        Dim r = Loaded(e.id)
        r.Name = "F5 neu"
        Dim monday = r.lst_worktime.Single(Function(w) w.Monday)
        monday.pus_Remove_Break(monday.List_Break.Single.Id)
        r.pus_Save()
        ' The employee and its configuration still have one row each. Saving a loaded employee
        ' updates the existing rows instead of inserting new ones.
        Assert.Equal(1, db.Sql("SELECT COUNT(*) FROM tbl_md_employee WHERE id = @p0", e.id))
        Assert.Equal(1, db.Sql("SELECT COUNT(*) FROM tbl_md_worktime_configuration WHERE id_owner = @p0", e.id))
        Dim again = Loaded(e.id)
        Assert.Equal("F5 neu", again.Name)
        Assert.Equal(7, again.lst_worktime.Count)
        ' The break removed before the save is also deleted from storage, not just dropped from
        ' the in-memory list.
        Assert.Empty(again.lst_worktime.Single(Function(w) w.Monday).List_Break)
    End Sub

    <Fact>
    Public Sub F6_change_state_covers_parts_and_pending_deletions()
        Dim r = Loaded(SavedEmployee("F6").id)
        ' Calls through the base-type reference to check that the employee's change state,
        ' worktime rows included, is the one the base type reports.
        Dim asBase As ixledor.database.cls_functions = r
        Assert.False(asBase.puf_getChangestate)
        r.lst_worktime(3).Worktime_to = "1700"
        Assert.True(asBase.puf_getChangestate)
        ' AcceptChanges clears the change state on the worktime rows as well.
        r.AcceptChanges()
        Assert.False(r.puf_getChangestate)
        ' A timecard removed but not yet deleted in storage still counts as a change.
        r.Remove_Timecard(r.lst_timecard(0).ID)
        Assert.True(r.puf_getChangestate)
        r.pus_Save()
        ' Saving carries out the pending deletion and leaves nothing marked as changed.
        Assert.False(r.puf_getChangestate)
    End Sub

    <Fact>
    Public Sub F7_removed_timecard_stays_removed_and_added_one_is_stored()
        Dim e = SavedEmployee("F7")
        Dim r = Loaded(e.id)
        r.Remove_Timecard(r.lst_timecard.Single(Function(c) c.Cardserialnumber = "C-1").ID)
        r.Add_Timecard(r.id, DatabaseFixture.id_user, "C-3")
        r.pus_Save()
        ' Reads the cards straight from storage, separately from the employee, to confirm both the
        ' deletion of C-1 and the insertion of C-3.
        Dim cardsOf = staff.cls_employee_timecard.pusf_Fill_List_Timecard(e.id)
        Assert.Equal({"C-2", "C-3"}, cardsOf.Select(Function(c) c.Cardserialnumber).OrderBy(Function(s) s))
        ' Cards freshly read from storage carry no change state.
        Assert.False(cardsOf.Any(Function(c) c.puf_getChangestate))
    End Sub

    <Fact>
    Public Sub F8_module_setting_save_count_fill_delete()
        Dim id = Guid.NewGuid
        ' A module setting is keyed by employee id, module name and setting name.
        Dim p As New staff.cls_employee_properties(id, "Zeiterfassung", "Ansicht") With {.Value = "Monat"}
        ' Count on a setting that has not been saved yet returns 0.
        Assert.Equal(0, p.Count)
        p.Save()
        ' q uses the same key as p, so Fill reads the value that p saved.
        Dim q As New staff.cls_employee_properties(id, "Zeiterfassung", "Ansicht")
        q.Fill()
        Assert.Equal("Monat", q.Value)
        q.Value = "Woche"
        q.Save()
        ' The second save updated the existing row, so the key still has exactly one row.
        Assert.Equal(1, q.Count(id, "Zeiterfassung", "Ansicht"))
        Assert.Equal("Woche", db.Sql("SELECT Value FROM tbl_md_employee_properties WHERE IdEmployee = @p0", id))
        q.Delete()
        ' Because p shares q's key, its Count sees the row that q deleted.
        Assert.Equal(0, p.Count)
    End Sub

    <Fact>
    Public Sub F9_power_factor_valid_on_a_date_whatever_the_row_order()
        Dim id = Guid.NewGuid
        ' The rows are inserted latest-first so the lookup cannot depend on insertion order.
        For Each row In {({#1/20/2024#, 80}), ({#1/10/2024#, 100})}
            db.Sql("INSERT INTO tbl_md_employee_power_factor (Id, Id_tbl_md_employee, [From], Power_factor) VALUES (NEWID(), @p0, @p1, @p2)", id, row(0), row(1))
        Next
        ' 15 January falls after the 10 January row and before the 20 January row, so the factor
        ' is 100.
        Assert.Equal(100, staff.cls_employee_power_factor.pusf_get_powerfactor(id, #1/15/2024#).Power_factor)
        ' A row already applies on its own From date.
        Assert.Equal(80, staff.cls_employee_power_factor.pusf_get_powerfactor(id, #1/20/2024#).Power_factor)
        ' An employee with no rows gets Nothing back, not a default factor.
        Assert.Null(staff.cls_employee_power_factor.pusf_get_powerfactor(Guid.NewGuid, #1/15/2024#))
    End Sub

    ''' <summary>
    ''' An employee whose shift group changes to A on 10.03.2025 and to B on 20.03.2025.
    ''' </summary>
    Private Function GroupHistory(ByRef a As Guid, ByRef b As Guid) As Guid
        Dim id = Guid.NewGuid
        ' The group ids are handed back through ByRef so the tests can compare against them.
        a = Guid.NewGuid : b = Guid.NewGuid
        For Each g In {({a, "A", #3/10/2025#}), ({b, "B", #3/20/2025#})}
            db.Sql("INSERT INTO tbl_sys_values (Id, Name) VALUES (@p0, @p1)", g(0), g(1))
            ' Each group gets a name row in tbl_sys_values. The lookup by date returns that name.
            db.Sql("INSERT INTO tbl_md_employee_shiftshedulegroup (Id, Id_employee, Id_group, Change_date) VALUES (NEWID(), @p0, @p1, @p2)", id, g(0), g(2))
        Next
        Return id
    End Function

    <Fact>
    Public Sub F10_group_history_and_group_valid_on_a_date()
        Dim a, b As Guid
        Dim id = GroupHistory(a, b)
        Dim history = staff.cls_employee_shiftshedulegroup.pusf_fill_lst_shiftshedulegroup(id)
        Assert.Equal(2, history.Count)
        Assert.False(history.Any(Function(h) h.puf_getChangestate))
        ' 19 March is still before the change to B, so group A applies.
        Assert.Equal("A", staff.cls_employee_shiftshedulegroup.pusf_get_current_shiftshedulegroup(id, #3/19/2025#).Name)
        ' The change date itself already belongs to the new group.
        Assert.Equal("B", staff.cls_employee_shiftshedulegroup.pusf_get_current_shiftshedulegroup(id, #3/20/2025#).Name)
        Assert.Equal(b, staff.cls_employee_shiftshedulegroup.pusf_get_current_shiftshedulegroup_id(id, #4/1/2025#))
        ' An employee with no history gets Guid.Empty instead of an exception.
        Assert.Equal(Guid.Empty, staff.cls_employee_shiftshedulegroup.pusf_get_current_shiftshedulegroup_id(Guid.NewGuid, #4/1/2025#))
    End Sub

    <Fact>
    Public Sub F11_group_history_written_into_shift_rows()
        Dim a, b As Guid
        Dim id = GroupHistory(a, b), old = Guid.NewGuid, other = Guid.NewGuid
        ' The dates sit before, on, between and after the two change dates. Every row starts with
        ' the same placeholder group.
        For Each d In {#3/5/2025#, #3/10/2025#, #3/19/2025#, #3/20/2025#, #4/1/2025#}
            db.Sql("INSERT INTO tbl_td_shiftshedule (Id, Id_employee, [Date], Id_Shiftshedulegroup) VALUES (NEWID(), @p0, @p1, @p2)", id, d, old)
        Next
        ' This employee has no group history at all.
        db.Sql("INSERT INTO tbl_td_shiftshedule (Id, Id_employee, [Date], Id_Shiftshedulegroup) VALUES (NEWID(), @p0, @p1, @p2)", other, #3/12/2025#, old)
        staff.cls_employee_shiftshedulegroup.puss_set_current_shiftshedulegroup_config(id)
        Dim group = Function(e As Guid, d As Date) db.Sql("SELECT Id_Shiftshedulegroup FROM tbl_td_shiftshedule WHERE Id_employee = @p0 AND [Date] = @p1", e, d)
        ' 5 March comes before the first change and keeps its old group. 10 and 19 March take A.
        ' 20 March and 1 April take B.
        Assert.Equal({old, a, a, b, b}, {group(id, #3/5/2025#), group(id, #3/10/2025#), group(id, #3/19/2025#), group(id, #3/20/2025#), group(id, #4/1/2025#)})
        staff.cls_employee_shiftshedulegroup.puss_set_current_shiftshedulegroup_config(other)
        ' With no history, the employee's shift rows get their group cleared to NULL.
        Assert.Equal(DBNull.Value, group(other, #3/12/2025#))
    End Sub
End Class
