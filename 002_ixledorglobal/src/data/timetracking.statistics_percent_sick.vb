' Builds one statistics row per selected employee for a given year: each month's workday count,
' plus that month's sum for one chosen category (holiday, school, sick, other or overtime). A
' shift plan for the whole year is filled first. Then the employees active in that year are read
' from the database, optionally only those linked to one report. Only plan employees whose id
' appears in that result are evaluated, and their daily worth entries are walked once. Each
' entry's category value goes into the month of its date, while the latest past day with a nonzero
' value is tracked. The months are summed into a year total, and the latest day gives the whole
' days elapsed since then.
Option Explicit On
Imports System.Data.SqlClient
Imports Independentsoft.Office.Spreadsheet
Imports Infragistics.Win.UltraWinGrid
Imports ixledor.[global].data.timetracking
Imports ixledor.[global].data.report_design
Imports ixledor.[global].data.timetracking.cls_medical_prescription
Imports ixledor.[global].data.timetracking.cls_vacation_permit
Imports ixledor.[global].data.timetracking.cls_account_billing

Namespace data
Partial Public Class timetracking

#Region "class"
    Partial Public Class cls_shiftshedule_worth_statistics_percent
#Region "methods"
        ''' <summary>
        ''' Returns an empty list when no plan employee matches the query, when idEmployee names an
        ''' employee outside the result, or when no matching employee has Statistic_sick_year set.
        ''' idEmployee = Guid.Empty selects every matching employee. shifttype picks the summed
        ''' category and defaults to sick. The default Nothing for the Guid parameter _id_report is
        ''' Guid.Empty, which the branch below treats as "no report given".
        ''' </summary>
        Public Shared Function pusf_fill_shiftshedule_sick_statistics(ByVal year As Integer,
                                                                      ByVal idEmployee As Guid,
                                                                      Optional ByVal shifttype As shifttype = shifttype.sick,
                                                                      Optional ByVal _with_report As Boolean = False,
                                                                      Optional ByVal _id_report As Guid = Nothing) As List(Of cls_shiftshedule_worth_statistics_percent)
            ' Any exception from filling the plan, running the query or the arithmetic reaches the
            ' caller, so a partly built list is never returned.
            Try
                ' Rows are appended in the order of the plan's employee list, not in the order the
                ' database returns employees.
                Dim ls_shift_worth_percent As New List(Of cls_shiftshedule_worth_statistics_percent)
                ' Holds the latest day up to now with a nonzero value of the chosen category.
                ' Nothing here is Date.MinValue, which the code reads as "no such day yet". It is
                ' declared once for the whole method, so it must be reset for each employee.
                Dim date_Last_day As Date = Nothing

                'kijk in de describing staistik 
                Dim ls_shiftshedule As New Shiftshedule
                ' The dates are built from their parts, so the current culture does not matter.
                ' The plan is meant to cover 1 January to 31 December of the requested year.
                Call ls_shiftshedule.pus_Fill(New Date(year, 1, 1), New Date(year, 12, 31), Nothing)

                ' The command only gets its text and parameters in this method and is then handed
                ' to pus_fill_class together with the list to fill.
                Dim cmd As New SqlClient.SqlCommand
                Dim query As String
                ' This branch runs with the default arguments. It also runs when a report is
                ' requested but its id is Guid.Empty; that request then falls back to all active
                ' employees instead of returning nobody.
                If _with_report = False Or (_with_report = True AndAlso _id_report = Nothing) Then
                    ' SQL AND binds tighter than OR, so the condition forms two groups, and both
                    ' require inactive = 0. The first covers employees who started in or before
                    ' the year and left in or after it. The second covers those who started in or
                    ' before the year and have no exit date. Example: entry in year Y-1 and exit
                    ' in Y+1 matches Y-1, Y and Y+1 but not Y+2.
                    query = "SELECT * FROM tbl_md_employee
                        WHERE (YEAR(entry_date) <= @year) AND (YEAR(exit_date) >= @year) AND (inactive = 0) OR
                            (YEAR(entry_date) <= @year) AND (exit_date IS NULL) AND (inactive = 0)"

                    ' A row whose entry_date is NULL fails both groups, because YEAR(NULL)
                    ' compares as unknown.
                    cmd.CommandText = query
                    ' Only the calendar year of entry and exit is compared. An employee who leaves
                    ' on the last day of the year is still included for that whole year.
                    cmd.Parameters.AddWithValue("@year", year)
                Else
                    ' Uses the same two groups as the plain query, each also requiring a link row
                    ' for @id_report. The inner join yields one row per link, so an employee
                    ' linked to the same report twice is returned twice.
                    query = "SELECT tbl_md_employee.* 
                        FROM tbl_md_employee INNER JOIN tbl_md_employee_reports 
                        ON tbl_md_employee.id = tbl_md_employee_reports.id_employee
                        WHERE (YEAR(tbl_md_employee.entry_date) <= @year) AND (YEAR(tbl_md_employee.exit_date) >= @year) AND (tbl_md_employee.inactive = 0) AND (tbl_md_employee_reports.id_report = @id_report) OR
                            (YEAR(tbl_md_employee.entry_date) <= @year) AND (tbl_md_employee.exit_date IS NULL) AND (tbl_md_employee.inactive = 0) AND (tbl_md_employee_reports.id_report = @id_report)"

                    ' The column prefixes are needed here because both joined tables could share
                    ' column names such as id.
                    cmd.CommandText = query
                    cmd.Parameters.AddWithValue("@year", year)
                    ' AddWithValue takes the parameter type from the Guid value, matching an id
                    ' column of that type.
                    cmd.Parameters.AddWithValue("@id_report", _id_report)
                End If


                ' Only the id of each loaded employee is read below, as a membership test against
                ' the plan's employees; the plan supplies all other data.
                Dim ls_employee As New List(Of staff.cls_employee)
                Call variables.cls_database_global.pus_fill_class(Of staff.cls_employee)(ls_employee, cmd, True)

                'vergelijkt alle relevanten mitarbeiter mit der davor erstelleten dienstplan sammlung
                For Each emp As Shiftshedule_Employee In ls_shiftshedule.List_Shiftshedule_Employee
                    ' The inner loop is a linear scan, so the cost grows with plan employees times
                    ' queried employees. An employee the query returns twice is processed twice
                    ' and gets two rows.
                    For Each lsemp As staff.cls_employee In ls_employee
                        ' Plan employees missing from the query result are skipped entirely:
                        ' inactive ones, those outside the year, or those not linked to the
                        ' report.
                        If lsemp.id = emp.id Then
                            'berechnung aller workdays pro monat
                            Dim january_workday_count = prsf_get_workday_count_of_month(1, year, emp)
                            Dim february_workday_count = prsf_get_workday_count_of_month(2, year, emp)
                            Dim march_workday_count = prsf_get_workday_count_of_month(3, year, emp)
                            Dim april_workday_count = prsf_get_workday_count_of_month(4, year, emp)
                            Dim may_workday_count = prsf_get_workday_count_of_month(5, year, emp)
                            Dim june_workday_count = prsf_get_workday_count_of_month(6, year, emp)
                            Dim july_workday_count = prsf_get_workday_count_of_month(7, year, emp)
                            Dim august_workday_count = prsf_get_workday_count_of_month(8, year, emp)
                            Dim september_workday_count = prsf_get_workday_count_of_month(9, year, emp)
                            Dim october_workday_count = prsf_get_workday_count_of_month(10, year, emp)
                            Dim november_workday_count = prsf_get_workday_count_of_month(11, year, emp)
                            Dim december_workday_count = prsf_get_workday_count_of_month(12, year, emp)
                            'Year
                            Dim year_workday_count = january_workday_count + february_workday_count + march_workday_count + april_workday_count + may_workday_count + june_workday_count + july_workday_count + august_workday_count + september_workday_count + october_workday_count + november_workday_count + december_workday_count

                            ' OrElse skips the id comparison when every employee is wanted. With a
                            ' specific id, at most the rows for that one employee are built.
                            If idEmployee = Guid.Empty OrElse idEmployee = emp.id Then
                                ' This flag gates the row for every category, not only sick. An
                                ' employee without it never appears, even when holiday or overtime
                                ' is requested.
                                If emp.Statistic_sick_year Then
                                    ' A fresh row for each employee, so the month fields
                                    ' accumulate with += only this employee's entries.
                                    Dim w As New cls_shiftshedule_worth_statistics_percent
                                    With w
                                        .Id_employee = emp.id
                                        ' Produces last name, comma, space, first name; e.g. Name
                                        ' "A" and Firstname "B" give "A, B".
                                        .Employee_name = emp.Name & ", " & emp.Firstname
                                        .Employee_number = emp.Number

                                        ' The workday counts are copied unchanged. The month sums
                                        ' below are not divided by them, so relating the two is
                                        ' left to whoever reads the row.
                                        .January_workday_count = january_workday_count
                                        .February_workday_count = february_workday_count
                                        .March_workday_count = march_workday_count
                                        .April_workday_count = april_workday_count
                                        .May_workday_count = may_workday_count
                                        .June_workday_count = june_workday_count
                                        .July_workday_count = july_workday_count
                                        .August_workday_count = august_workday_count
                                        .September_workday_count = september_workday_count
                                        .October_workday_count = october_workday_count
                                        .November_workday_count = november_workday_count
                                        .December_workday_count = december_workday_count
                                        ' Plain sum of the twelve months, e.g. twelve months of 21
                                        ' workdays each give 252.
                                        .Year_workday_count = year_workday_count

                                        ' Without this reset the previous employee's latest day
                                        ' would carry over to this employee whenever this one has
                                        ' no qualifying day.
                                        date_Last_day = Nothing

                                        ' Entries are routed by the month number of their date
                                        ' only; the year part of sh.Date is not compared.
                                        For Each sh As Shiftshedule_Worth In emp.List_Shiftshedule_Worth
                                            ' The twelve cases differ only in the month field they
                                            ' write, and each applies the same per-category rule.
                                            Select Case sh.Date.Month
                                                Case 1
                                                    ' For holiday, entries flagged No_Holiday_Reduction
                                                    ' add nothing. Example: two January holiday entries
                                                    ' of 1 each, one of them flagged, leave January at
                                                    ' 1.
                                                    If shifttype = shifttype.holiday Then
                                                        If Not sh.No_Holiday_Reduction Then .January += sh.Holiday
                                                    ElseIf shifttype = shifttype.school Then
                                                        ' School, other and overtime add the entry's planned
                                                        ' value as it stands, with no booking data and no
                                                        ' flag check.
                                                        .January += sh.School
                                                    ElseIf shifttype = shifttype.sick Then
                                                        ' Sick is split by time. An entry dated before the
                                                        ' current moment, time of day included, is measured
                                                        ' from its bookings. Any later entry takes the
                                                        ' planned value.
                                                        If sh.Date < Now() Then
                                                            ' If the booked worktime is zero, the planned sick
                                                            ' share is added instead, which avoids dividing by
                                                            ' zero and keeps the month total in shares of a day.
                                                            If sh.cls_timebookings.Worktime_Summary_Decimal = 0 OrElse sh.cls_timebookings.Worktime_Summary_Decimal = 0 Then
                                                                .January += sh.Sick
                                                            Else
                                                                ' Adds the booked sick share of the day. Example:
                                                                ' booked Sick 2 against booked worktime 8 adds 0.25.
                                                                ' A day adds a full 1 only when booked Sick equals
                                                                ' booked worktime.
                                                                .January += (sh.cls_timebookings.Sick / sh.cls_timebookings.Worktime_Summary_Decimal)
                                                            End If
                                                        Else
                                                            ' Entries not before the current moment add the
                                                            ' planned Sick value unchanged, so the current month
                                                            ' mixes booked shares with planned values.
                                                            .January += sh.Sick
                                                        End If
                                                    ElseIf shifttype = shifttype.other Then
                                                        ' Other and overtime ignore both the bookings and
                                                        ' No_Holiday_Reduction. A shifttype outside the five
                                                        ' compared values adds nothing to any month.
                                                        .January += sh.Other
                                                    ElseIf shifttype = shifttype.overtime Then
                                                        .January += sh.Overtime
                                                    End If
                                                ' Same rule for February. Example: one past entry
                                                ' booked Sick 8 of worktime 8 plus one later entry
                                                ' with planned Sick 1 add 2.
                                                Case 2
                                                    If shifttype = shifttype.holiday Then
                                                        If Not sh.No_Holiday_Reduction Then .February += sh.Holiday
                                                    ElseIf shifttype = shifttype.school Then
                                                        .February += sh.School
                                                    ElseIf shifttype = shifttype.sick Then
                                                        If sh.Date < Now() Then
                                                            If sh.cls_timebookings.Worktime_Summary_Decimal = 0 OrElse sh.cls_timebookings.Worktime_Summary_Decimal = 0 Then
                                                                .February += sh.Sick
                                                            Else
                                                                .February += (sh.cls_timebookings.Sick / sh.cls_timebookings.Worktime_Summary_Decimal)
                                                            End If
                                                        Else
                                                            .February += sh.Sick
                                                        End If
                                                    ElseIf shifttype = shifttype.other Then
                                                        .February += sh.Other
                                                    ElseIf shifttype = shifttype.overtime Then
                                                        .February += sh.Overtime
                                                    End If
                                                ' March through December repeat the January logic
                                                ' field for field. A change to one month's rule must
                                                ' be made in all twelve cases to keep the months
                                                ' comparable.
                                                Case 3
                                                    If shifttype = shifttype.holiday Then
                                                        If Not sh.No_Holiday_Reduction Then .March += sh.Holiday
                                                    ElseIf shifttype = shifttype.school Then
                                                        .March += sh.School
                                                    ElseIf shifttype = shifttype.sick Then
                                                        If sh.Date < Now() Then
                                                            If sh.cls_timebookings.Worktime_Summary_Decimal = 0 OrElse sh.cls_timebookings.Worktime_Summary_Decimal = 0 Then
                                                                .March += sh.Sick
                                                            Else
                                                                .March += (sh.cls_timebookings.Sick / sh.cls_timebookings.Worktime_Summary_Decimal)
                                                            End If
                                                        Else
                                                            .March += sh.Sick
                                                        End If
                                                    ElseIf shifttype = shifttype.other Then
                                                        .March += sh.Other
                                                    ElseIf shifttype = shifttype.overtime Then
                                                        .March += sh.Overtime
                                                    End If
                                                ' April example: a past entry whose booked worktime
                                                ' is 0 and planned Sick is 1 adds 1 through the
                                                ' zero-worktime branch.
                                                Case 4
                                                    If shifttype = shifttype.holiday Then
                                                        If Not sh.No_Holiday_Reduction Then .April += sh.Holiday
                                                    ElseIf shifttype = shifttype.school Then
                                                        .April += sh.School
                                                    ElseIf shifttype = shifttype.sick Then
                                                        If sh.Date < Now() Then
                                                            If sh.cls_timebookings.Worktime_Summary_Decimal = 0 OrElse sh.cls_timebookings.Worktime_Summary_Decimal = 0 Then
                                                                .April += sh.Sick
                                                            Else
                                                                .April += (sh.cls_timebookings.Sick / sh.cls_timebookings.Worktime_Summary_Decimal)
                                                            End If
                                                        Else
                                                            .April += sh.Sick
                                                        End If
                                                    ElseIf shifttype = shifttype.other Then
                                                        .April += sh.Other
                                                    ElseIf shifttype = shifttype.overtime Then
                                                        .April += sh.Overtime
                                                    End If
                                                Case 5
                                                    If shifttype = shifttype.holiday Then
                                                        If Not sh.No_Holiday_Reduction Then .May += sh.Holiday
                                                    ElseIf shifttype = shifttype.school Then
                                                        .May += sh.School
                                                    ElseIf shifttype = shifttype.sick Then
                                                        If sh.Date < Now() Then
                                                            If sh.cls_timebookings.Worktime_Summary_Decimal = 0 OrElse sh.cls_timebookings.Worktime_Summary_Decimal = 0 Then
                                                                .May += sh.Sick
                                                            Else
                                                                .May += (sh.cls_timebookings.Sick / sh.cls_timebookings.Worktime_Summary_Decimal)
                                                            End If
                                                        Else
                                                            .May += sh.Sick
                                                        End If
                                                    ElseIf shifttype = shifttype.other Then
                                                        .May += sh.Other
                                                    ElseIf shifttype = shifttype.overtime Then
                                                        .May += sh.Overtime
                                                    End If
                                                ' June example with shifttype school: entries with
                                                ' School 0.5 and 1 add 1.5, whatever their dates.
                                                Case 6
                                                    If shifttype = shifttype.holiday Then
                                                        If Not sh.No_Holiday_Reduction Then .June += sh.Holiday
                                                    ElseIf shifttype = shifttype.school Then
                                                        .June += sh.School
                                                    ElseIf shifttype = shifttype.sick Then
                                                        If sh.Date < Now() Then
                                                            If sh.cls_timebookings.Worktime_Summary_Decimal = 0 OrElse sh.cls_timebookings.Worktime_Summary_Decimal = 0 Then
                                                                .June += sh.Sick
                                                            Else
                                                                .June += (sh.cls_timebookings.Sick / sh.cls_timebookings.Worktime_Summary_Decimal)
                                                            End If
                                                        Else
                                                            .June += sh.Sick
                                                        End If
                                                    ElseIf shifttype = shifttype.other Then
                                                        .June += sh.Other
                                                    ElseIf shifttype = shifttype.overtime Then
                                                        .June += sh.Overtime
                                                    End If
                                                Case 7
                                                    If shifttype = shifttype.holiday Then
                                                        If Not sh.No_Holiday_Reduction Then .July += sh.Holiday
                                                    ElseIf shifttype = shifttype.school Then
                                                        .July += sh.School
                                                    ElseIf shifttype = shifttype.sick Then
                                                        If sh.Date < Now() Then
                                                            If sh.cls_timebookings.Worktime_Summary_Decimal = 0 OrElse sh.cls_timebookings.Worktime_Summary_Decimal = 0 Then
                                                                .July += sh.Sick
                                                            Else
                                                                .July += (sh.cls_timebookings.Sick / sh.cls_timebookings.Worktime_Summary_Decimal)
                                                            End If
                                                        Else
                                                            .July += sh.Sick
                                                        End If
                                                    ElseIf shifttype = shifttype.other Then
                                                        .July += sh.Other
                                                    ElseIf shifttype = shifttype.overtime Then
                                                        .July += sh.Overtime
                                                    End If
                                                Case 8
                                                    If shifttype = shifttype.holiday Then
                                                        If Not sh.No_Holiday_Reduction Then .August += sh.Holiday
                                                    ElseIf shifttype = shifttype.school Then
                                                        .August += sh.School
                                                    ElseIf shifttype = shifttype.sick Then
                                                        If sh.Date < Now() Then
                                                            If sh.cls_timebookings.Worktime_Summary_Decimal = 0 OrElse sh.cls_timebookings.Worktime_Summary_Decimal = 0 Then
                                                                .August += sh.Sick
                                                            Else
                                                                .August += (sh.cls_timebookings.Sick / sh.cls_timebookings.Worktime_Summary_Decimal)
                                                            End If
                                                        Else
                                                            .August += sh.Sick
                                                        End If
                                                    ElseIf shifttype = shifttype.other Then
                                                        .August += sh.Other
                                                    ElseIf shifttype = shifttype.overtime Then
                                                        .August += sh.Overtime
                                                    End If
                                                ' September example with shifttype holiday: three
                                                ' holiday entries of 1 add 3, but only 2 if one of
                                                ' them has No_Holiday_Reduction set.
                                                Case 9
                                                    If shifttype = shifttype.holiday Then
                                                        If Not sh.No_Holiday_Reduction Then .September += sh.Holiday
                                                    ElseIf shifttype = shifttype.school Then
                                                        .September += sh.School
                                                    ElseIf shifttype = shifttype.sick Then
                                                        If sh.Date < Now() Then
                                                            If sh.cls_timebookings.Worktime_Summary_Decimal = 0 OrElse sh.cls_timebookings.Worktime_Summary_Decimal = 0 Then
                                                                .September += sh.Sick
                                                            Else
                                                                .September += (sh.cls_timebookings.Sick / sh.cls_timebookings.Worktime_Summary_Decimal)
                                                            End If
                                                        Else
                                                            .September += sh.Sick
                                                        End If
                                                    ElseIf shifttype = shifttype.other Then
                                                        .September += sh.Other
                                                    ElseIf shifttype = shifttype.overtime Then
                                                        .September += sh.Overtime
                                                    End If
                                                Case 10
                                                    If shifttype = shifttype.holiday Then
                                                        If Not sh.No_Holiday_Reduction Then .October += sh.Holiday
                                                    ElseIf shifttype = shifttype.school Then
                                                        .October += sh.School
                                                    ElseIf shifttype = shifttype.sick Then
                                                        If sh.Date < Now() Then
                                                            If sh.cls_timebookings.Worktime_Summary_Decimal = 0 OrElse sh.cls_timebookings.Worktime_Summary_Decimal = 0 Then
                                                                .October += sh.Sick
                                                            Else
                                                                .October += (sh.cls_timebookings.Sick / sh.cls_timebookings.Worktime_Summary_Decimal)
                                                            End If
                                                        Else
                                                            .October += sh.Sick
                                                        End If
                                                    ElseIf shifttype = shifttype.other Then
                                                        .October += sh.Other
                                                    ElseIf shifttype = shifttype.overtime Then
                                                        .October += sh.Overtime
                                                    End If
                                                Case 11
                                                    If shifttype = shifttype.holiday Then
                                                        If Not sh.No_Holiday_Reduction Then .November += sh.Holiday
                                                    ElseIf shifttype = shifttype.school Then
                                                        .November += sh.School
                                                    ElseIf shifttype = shifttype.sick Then
                                                        If sh.Date < Now() Then
                                                            If sh.cls_timebookings.Worktime_Summary_Decimal = 0 OrElse sh.cls_timebookings.Worktime_Summary_Decimal = 0 Then
                                                                .November += sh.Sick
                                                            Else
                                                                .November += (sh.cls_timebookings.Sick / sh.cls_timebookings.Worktime_Summary_Decimal)
                                                            End If
                                                        Else
                                                            .November += sh.Sick
                                                        End If
                                                    ElseIf shifttype = shifttype.other Then
                                                        .November += sh.Other
                                                    ElseIf shifttype = shifttype.overtime Then
                                                        .November += sh.Overtime
                                                    End If
                                                ' A Date month is always 1 to 12, so these twelve
                                                ' cases cover every entry and the Select needs no
                                                ' Case Else.
                                                Case 12
                                                    If shifttype = shifttype.holiday Then
                                                        If Not sh.No_Holiday_Reduction Then .December += sh.Holiday
                                                    ElseIf shifttype = shifttype.school Then
                                                        .December += sh.School
                                                    ElseIf shifttype = shifttype.sick Then
                                                        If sh.Date < Now() Then
                                                            If sh.cls_timebookings.Worktime_Summary_Decimal = 0 OrElse sh.cls_timebookings.Worktime_Summary_Decimal = 0 Then
                                                                .December += sh.Sick
                                                            Else
                                                                .December += (sh.cls_timebookings.Sick / sh.cls_timebookings.Worktime_Summary_Decimal)
                                                            End If
                                                        Else
                                                            .December += sh.Sick
                                                        End If
                                                    ElseIf shifttype = shifttype.other Then
                                                        .December += sh.Other
                                                    ElseIf shifttype = shifttype.overtime Then
                                                        .December += sh.Overtime
                                                    End If
                                            End Select

                                            'Nur Montat/Jahr overall Sick bus Heute
                                            If sh.Date <= Date.Now Then
                                                ' Tracking here uses <= while the sick sums use <.
                                                ' It reads the planned value (sh.Holiday, sh.Sick
                                                ' and so on) rather than bookings, and for holiday
                                                ' it ignores No_Holiday_Reduction. So a flagged
                                                ' holiday still counts as the last holiday day.
                                                If shifttype = shifttype.holiday AndAlso sh.Holiday > 0 Then
                                                    ' The first qualifying entry sets the date, and
                                                    ' later entries replace it only if their date is
                                                    ' later. The result is therefore the maximum
                                                    ' regardless of list order: entries on the 3rd, 20th
                                                    ' and 9th leave the 20th.
                                                    If date_Last_day = Nothing Then
                                                        date_Last_day = sh.Date
                                                    ElseIf date_Last_day < sh.Date Then
                                                        date_Last_day = sh.Date
                                                    End If
                                                ElseIf shifttype = shifttype.school AndAlso sh.School > 0 Then
                                                    If date_Last_day = Nothing Then
                                                        date_Last_day = sh.Date
                                                    ElseIf date_Last_day < sh.Date Then
                                                        date_Last_day = sh.Date
                                                    End If
                                                ElseIf shifttype = shifttype.sick AndAlso sh.Sick > 0 Then
                                                    ' For sick, any past or current entry with planned
                                                    ' Sick above zero qualifies, even when its booked
                                                    ' share computed above was small.
                                                    If date_Last_day = Nothing Then
                                                        date_Last_day = sh.Date
                                                    ElseIf date_Last_day < sh.Date Then
                                                        date_Last_day = sh.Date
                                                    End If
                                                ElseIf shifttype = shifttype.other AndAlso sh.Other > 0 Then
                                                    If date_Last_day = Nothing Then
                                                        date_Last_day = sh.Date
                                                    ElseIf date_Last_day < sh.Date Then
                                                        date_Last_day = sh.Date
                                                    End If
                                                ElseIf shifttype = shifttype.overtime AndAlso sh.Overtime > 0 Then
                                                    ' Each category compares only its own planned value
                                                    ' with zero. With a shifttype outside the five
                                                    ' listed, date_Last_day stays at Nothing.
                                                    If date_Last_day = Nothing Then
                                                        date_Last_day = sh.Date
                                                    ElseIf date_Last_day < sh.Date Then
                                                        date_Last_day = sh.Date
                                                    End If
                                                End If
                                            End If
                                        Next

                                        'year
                                        .Year = .January + .February + .March + .April + .May + .June + .July + .August + .September + .October + .November + .December
                                        'Nur Montat/Jahr overall Sick bus Heute
                                        If date_Last_day <> Nothing Then
                                            ' Subtract returns a TimeSpan, and Days drops the
                                            ' fractional part. A last day three and a half days
                                            ' before now gives 3. The field is filled for every
                                            ' category, not only sick.
                                            .Days_without_sickness = Date.Now.Subtract(date_Last_day).Days
                                            ' Last_day keeps the latest qualifying date itself, so
                                            ' callers can tell which day the count refers to.
                                            .Last_day = date_Last_day
                                        Else
                                            ' With no qualifying day the count is 0, the same
                                            ' value a qualifying day today would give. Only
                                            ' Last_day being Nothing tells the two cases apart.
                                            .Days_without_sickness = 0
                                            .Last_day = Nothing
                                        End If

                                    End With
                                    ' The row is added only after all twelve months, the year
                                    ' total and the last-day fields are set. Its .Year is the sum
                                    ' of the twelve month fields, e.g. months of 1, 0.5 and 2 with
                                    ' the rest at 0 give 3.5.
                                    ls_shift_worth_percent.Add(w)
                                End If
                            End If
                        End If
                    Next
                Next

                ' One row per matched, selected and flagged employee; the list is empty rather
                ' than Nothing when none qualify.
                Return ls_shift_worth_percent
            Catch ex As Exception
                ' The exception is passed on unchanged in type to the caller; nothing is logged or
                ' swallowed here.
                Throw ex
            End Try
        End Function
#End Region
    End Class


#End Region

End Class
End Namespace
