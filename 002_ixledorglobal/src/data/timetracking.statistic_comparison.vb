' Builds yearly per-employee statistics for time tracking: one row per employee with holiday,
' overtime and sick figures, a single total row for monthly overtime values, and monthly
' shift-schedule values with percentages. cls_statistic_comparison.pusf_fill_statistic_comparison
' first loads the employees for a year and then fills each row through private helpers, each
' running one scalar query against a table keyed by employee and date or year. Every helper turns
' any exception into 0, so a failed query cannot be told apart from an empty result.
' cls_shiftshedule_worth_statistics_percent keeps each month's percentage in step with its value
' and workday count through its property setters.
Imports System.Data.SqlClient

Namespace data
Partial Public Class timetracking


#Region "class"

    Partial Public Class cls_statistic_overtime

        ''' <summary>
        ''' Folds every row of the list into one new row by adding Start_of_year and each month's
        ''' value and change field by field. The result is a single total row; for example, two rows
        ''' with January 5 and -2 give January 3.
        ''' </summary>
        Public Shared Function pusf_fill_statistic_overtime_summary(ByVal lst_statistic_overtime As List(Of cls_statistic_overtime)) As List(Of cls_statistic_overtime)
            Try
                ' The accumulator starts as a fresh instance, so an empty input list still yields
                ' one row, holding only the instance's initial values plus the label.
                Dim data_statistic_overtime = New cls_statistic_overtime

                For Each data As cls_statistic_overtime In lst_statistic_overtime
                    data_statistic_overtime.Start_of_year += data.Start_of_year
                    data_statistic_overtime.January += data.January
                    data_statistic_overtime.January_change += data.January_change
                    data_statistic_overtime.February += data.February
                    data_statistic_overtime.February_change += data.February_change
                    data_statistic_overtime.March += data.March
                    data_statistic_overtime.March_change += data.March_change
                    data_statistic_overtime.April += data.April
                    data_statistic_overtime.April_change += data.April_change
                    data_statistic_overtime.May += data.May
                    data_statistic_overtime.May_change += data.May_change
                    data_statistic_overtime.June += data.June
                    data_statistic_overtime.June_change += data.June_change
                    data_statistic_overtime.July += data.July
                    data_statistic_overtime.July_change += data.July_change
                    data_statistic_overtime.August += data.August
                    data_statistic_overtime.August_change += data.August_change
                    data_statistic_overtime.September += data.September
                    data_statistic_overtime.September_change += data.September_change
                    data_statistic_overtime.October += data.October
                    data_statistic_overtime.October_change += data.October_change
                    data_statistic_overtime.November += data.November
                    data_statistic_overtime.November_change += data.November_change
                    data_statistic_overtime.December += data.December
                    data_statistic_overtime.December_change += data.December_change
                Next

                ' The name column carries a fixed label instead of an employee name, which marks
                ' this row as the total. Nothing is summed into it.
                data_statistic_overtime.Employee_name = "Gesamt: "
                ' The total is wrapped in a one-element list of the same type as the input, so
                ' callers can treat it like any other row list.
                Return New List(Of cls_statistic_overtime) From {data_statistic_overtime}
            Catch ex As Exception
                Throw ex
            End Try
        End Function

    End Class

    ''' <summary>
    ''' One row of the yearly comparison per employee. Only pusf_fill_statistic_comparison fills it,
    ''' using the shared private scalar helpers below.
    ''' </summary>
    Public Class cls_statistic_comparison
#Region "properties"
        Public Property Id_employee As Guid
        Public Property Employee_number As Integer
        Public Property Employee_name As String
        Public Property Employee_shiftshedule_group_name As String
        Public Property Employee_shiftshedule_group_number As Integer
        Public Property Employee_shiftshedule_group_id As Guid
        ''' <summary>
        ''' Read from the earliest-month row of tbl_md_employee_yearworth for the year.
        ''' year_remaining_holiday, year_overtime_before and year_overtime2_before come from other
        ''' columns of that same kind of row.
        ''' </summary>
        Public Property year_holiday_claim As Decimal
        Public Property year_remaining_holiday As Decimal
        ''' <summary>
        ''' Planned covers the day after date_now through Dec 31, and taken covers Jan 1 through
        ''' date_now, so together they split the year at date_now.
        ''' </summary>
        Public Property year_planned_holiday As Decimal
        Public Property year_taken_holiday As Decimal
        ''' <summary>
        ''' Summed from Jan 1 of the year up to date_now. The range is not cut at the year's end.
        ''' </summary>
        Public Property year_overtime As Decimal
        Public Property year_overtime2 As Decimal
        Public Property year_overtime_before As Decimal
        Public Property year_overtime2_before As Decimal
        ' EFZ
        Public Property year_sick As Decimal
#End Region

#Region "loading"
        ''' <summary>
        ''' Selects the employees for the year, optionally limited to one report, then builds one
        ''' row per employee, in the order the query returns them. Holiday and overtime figures
        ''' depend on date_now as the split point. idClient, idLocation, idEmployee and
        ''' cls_timecalc_config are accepted but not read in this body.
        ''' </summary>
        Public Shared Function pusf_fill_statistic_comparison(ByVal idClient As Guid, ByVal idLocation As Guid, ByVal date_now As Date, ByVal year As Integer, ByVal idEmployee As Guid, ByVal cls_timecalc_config As timetracking.cls_timecalculation_configuration, Optional ByVal _with_report As Boolean = False, Optional ByVal _id_report As Guid = Nothing) As List(Of cls_statistic_comparison)
            Try
                ' Mitarbeiter laden
                Dim cmd = New SqlCommand
                Dim sql As String
                ' The plain selection is used when no report is asked for, and also when one is
                ' asked for but the id is Guid.Empty. The default for _id_report, Nothing, is
                ' Guid.Empty, so passing only _with_report = True still lists all employees.
                If _with_report = False Or (_with_report = True AndAlso _id_report = System.Guid.Empty) Then
                    ' An employee qualifies when active (inactive = 0), with an entry year no
                    ' later than @year, and either an exit year no earlier than @year or no exit
                    ' date. For example, for year 2023, entry in 2020 and exit in 2023 is
                    ' included, but exit in 2022 is not.
                    sql = "SELECT * FROM tbl_md_employee
                        WHERE (YEAR(entry_date) <= @year) AND (YEAR(exit_date) >= @year) AND (inactive = 0) OR
                            (YEAR(entry_date) <= @year) AND (exit_date IS NULL) AND (inactive = 0)"
                    cmd.CommandText = sql
                    cmd.Parameters.AddWithValue("@year", year)
                Else
                    ' Same year and active rules as the plain query, but each branch also requires
                    ' a link in tbl_md_employee_reports to @id_report, so only employees assigned
                    ' to that report are returned.
                    sql = "SELECT tbl_md_employee.* 
                        FROM tbl_md_employee INNER JOIN tbl_md_employee_reports 
                        ON tbl_md_employee.id = tbl_md_employee_reports.id_employee
                        WHERE (YEAR(tbl_md_employee.entry_date) <= @year) AND (YEAR(tbl_md_employee.exit_date) >= @year) AND (tbl_md_employee.inactive = 0) AND (tbl_md_employee_reports.id_report = @id_report) OR
                            (YEAR(tbl_md_employee.entry_date) <= @year) AND (tbl_md_employee.exit_date IS NULL) AND (tbl_md_employee.inactive = 0) AND (tbl_md_employee_reports.id_report = @id_report)"
                    cmd.CommandText = sql
                    cmd.Parameters.AddWithValue("@year", year)
                    cmd.Parameters.AddWithValue("@id_report", _id_report)
                End If

                Dim lst_employee = New List(Of staff.cls_employee)
                ' Fills lst_employee from the command's result rows.
                variables.cls_database_global.pus_fill_class(lst_employee, cmd, True)


                ' 01.01. - Jahresende
                Dim start_of_year = CDate("01.01." & year.ToString)
                ' CDate parses the text with the current culture's date format; both strings are
                ' built as day.month.year.
                Dim end_of_year = CDate("31.12." & year.ToString)

                ' Urlaub laden
                timetracking.Statistic_Holiday.pusf_load_statistics_holiday(year, False, Guid.Empty)


                Dim lst_statistic_comparison = New List(Of cls_statistic_comparison)

                ' Daten laden
                For Each employee In lst_employee
                    ' A new row per employee, so no values carry over between employees.
                    Dim data_statistic_comparison = New cls_statistic_comparison

                    ' Mitarbeiter
                    data_statistic_comparison.Id_employee = employee.id
                    data_statistic_comparison.Employee_number = employee.Number
                    ' Shown as "Name, Firstname", for example "Miller, Anna".
                    data_statistic_comparison.Employee_name = employee.Name & ", " & employee.Firstname
                    data_statistic_comparison.Employee_shiftshedule_group_id = employee.id_shiftshedule_group
                    'Holiday immer vom 01.01 bis Ende des Jahres
                    data_statistic_comparison.year_planned_holiday = prsf_fill_holiday(employee.id, year, DateAdd(DateInterval.Day, 1, date_now), end_of_year)
                    ' With date_now = 10.05.2023 and year 2023, taken sums 01.01 to 10.05 and the
                    ' planned call above sums 11.05 to 31.12. Both also filter on YEAR(Date) =
                    ' year, so for a past year taken covers the whole year and the planned range
                    ' is empty.
                    data_statistic_comparison.year_taken_holiday = prsf_fill_holiday(employee.id, year, start_of_year, date_now)
                    ' Both values come from the first month's row of the year, not from a running
                    ' total.
                    data_statistic_comparison.year_holiday_claim = prsf_fill_holiday_claim(employee.id, year)
                    data_statistic_comparison.year_remaining_holiday = prsf_fill_remaining_holiday(employee.id, year)

                    ' The opening balances for the year, read from the same earliest-month
                    ' yearworth row. They are kept separate from the in-year sums below.
                    data_statistic_comparison.year_overtime_before = prsf_fill_overtime_before(employee.id, year)
                    data_statistic_comparison.year_overtime2_before = prsf_fill_overtime2_before(employee.id, year)

                    ' The two overtime sums come from different tables: time bookings plus
                    ' overtime bookings, and tbl_td_employee_lzk. Both run from Jan 1 to date_now.
                    data_statistic_comparison.year_overtime = prsf_fill_overtime_decimal(employee.id, start_of_year, date_now)
                    data_statistic_comparison.year_overtime2 = prsf_fill_overtime2_decimal(employee.id, start_of_year, date_now)
                    ' Receives only the year and the employee, so unlike overtime and holiday it
                    ' is not bounded by date_now.
                    data_statistic_comparison.year_sick = timetracking_functions.pusf_get_sick_count(year, employee.id)

                    lst_statistic_comparison.Add(data_statistic_comparison)
                Next

                Return lst_statistic_comparison

            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Builds the same total row as the summing method on cls_statistic_overtime, but is
        ''' reachable through cls_statistic_comparison. It follows the same field-by-field addition
        ''' and the same label.
        ''' </summary>
        Public Shared Function pusf_fill_statistic_overtime_summary(ByVal lst_statistic_overtime As List(Of cls_statistic_overtime)) As List(Of cls_statistic_overtime)
            Try
                Dim data_statistic_overtime = New cls_statistic_overtime

                For Each data As cls_statistic_overtime In lst_statistic_overtime
                    ' Each field adds independently, so the Start_of_year total is just the sum of
                    ' the opening values, not a running balance.
                    data_statistic_overtime.Start_of_year += data.Start_of_year
                    data_statistic_overtime.January += data.January
                    data_statistic_overtime.January_change += data.January_change
                    data_statistic_overtime.February += data.February
                    data_statistic_overtime.February_change += data.February_change
                    data_statistic_overtime.March += data.March
                    data_statistic_overtime.March_change += data.March_change
                    data_statistic_overtime.April += data.April
                    data_statistic_overtime.April_change += data.April_change
                    data_statistic_overtime.May += data.May
                    data_statistic_overtime.May_change += data.May_change
                    data_statistic_overtime.June += data.June
                    data_statistic_overtime.June_change += data.June_change
                    data_statistic_overtime.July += data.July
                    data_statistic_overtime.July_change += data.July_change
                    data_statistic_overtime.August += data.August
                    data_statistic_overtime.August_change += data.August_change
                    data_statistic_overtime.September += data.September
                    data_statistic_overtime.September_change += data.September_change
                    data_statistic_overtime.October += data.October
                    data_statistic_overtime.October_change += data.October_change
                    data_statistic_overtime.November += data.November
                    data_statistic_overtime.November_change += data.November_change
                    data_statistic_overtime.December += data.December
                    data_statistic_overtime.December_change += data.December_change
                Next

                ' Only the name column is set after the loop, so the label never mixes with summed
                ' values.
                data_statistic_overtime.Employee_name = "Gesamt: "
                Return New List(Of cls_statistic_overtime) From {data_statistic_overtime}
            Catch ex As Exception
                Throw ex
            End Try
        End Function

#Region "private"
        ''' <summary>
        ''' Sums holiday days between two months of one year, both inclusive. For example,
        ''' start_month 3 and end_month 5 covers March, April and May.
        ''' </summary>
        Private Shared Function prsf_fill_holiday(ByVal id_employee As Guid, year As Integer, start_month As Integer, end_month As Integer) As Decimal
            Try
                ' Funktion zur Bestimmung des Urlaubsstandes zum angegeben Datum
                ' =============================================================================
                Dim lst_params = New List(Of database.cls_item_value)
                ' The list is new, so Clear leaves it empty as before.
                lst_params.Clear()
                lst_params.Add(New database.cls_item_value With {
                    .item = "year",
                    .value = year
                               })
                lst_params.Add(New database.cls_item_value With {
                    .item = "start_month",
                    .value = start_month
                               })
                lst_params.Add(New database.cls_item_value With {
                    .item = "end_month",
                    .value = end_month
                               })
                lst_params.Add(New database.cls_item_value With {
                    .item = "id_employee",
                    .value = id_employee
                               })
                ' Days flagged No_Holiday_Reduction other than 0 are left out, while a NULL flag
                ' counts like 0, so those days never reduce holiday in this sum.
                Dim sql As String = "SELECT SUM(Holiday) FROM tbl_td_shiftshedule WHERE ID_Employee = @id_employee AND YEAR(Date) = @year AND MONTH(Date) >= @start_month AND MONTH(Date) <= @end_month AND (No_Holiday_Reduction = 0 OR No_Holiday_Reduction IS NULL)"
                Return variables.cls_database_global.puf_get_scalar(Of Decimal)(sql, lst_params)
            Catch ex As Exception
                ' Any failure, including a failed scalar conversion, reports 0 holiday days.
                Return 0
            End Try
        End Function

        ''' <summary>
        ''' Date-range version of the holiday sum, called twice per employee to split the year at
        ''' date_now into taken and planned.
        ''' </summary>
        Private Shared Function prsf_fill_holiday(ByVal id_employee As Guid, year As Integer, start_date As Date, end_date As Date) As Decimal
            Try
                ' Converting through the short date string drops the time of day, so both bounds
                ' sit at midnight.
                start_date = CDate(start_date.ToShortDateString)
                end_date = CDate(end_date.ToShortDateString)

                Dim lst_params = New List(Of database.cls_item_value)
                lst_params.Clear()
                lst_params.Add(New database.cls_item_value With {
                    .item = "year",
                    .value = year
                               })
                lst_params.Add(New database.cls_item_value With {
                    .item = "start_date",
                    .value = start_date
                               })
                lst_params.Add(New database.cls_item_value With {
                    .item = "end_date",
                    .value = end_date
                               })
                lst_params.Add(New database.cls_item_value With {
                    .item = "id_employee",
                    .value = id_employee
                               })
                ' Both bounds are inclusive, and the YEAR filter keeps the sum inside the
                ' requested year even when the range reaches past it.
                Dim sql As String = "SELECT SUM(Holiday) FROM tbl_td_shiftshedule WHERE ID_Employee = @id_employee AND YEAR(Date) = @year AND Date >= @start_date AND Date <= @end_date AND (No_Holiday_Reduction = 0 OR No_Holiday_Reduction IS NULL)"
                Return variables.cls_database_global.puf_get_scalar(Of Decimal)(sql, lst_params)
            Catch ex As Exception
                ' Errors yield 0, so an empty range or failed query shows as no holiday.
                Return 0
            End Try
        End Function

        ''' <summary>
        ''' Returns the holiday column of the earliest month stored for that employee and year in
        ''' tbl_md_employee_yearworth.
        ''' </summary>
        Private Shared Function prsf_fill_holiday_claim(id_employee As Guid, year As Integer) As Decimal
            Dim lst_params = New List(Of database.cls_item_value)
            Try
                lst_params.Clear()
                lst_params.Add(New database.cls_item_value With {
                                    .item = "year",
                                    .value = year
                               })
                lst_params.Add(New database.cls_item_value With {
                                    .item = "id_employee",
                                    .value = id_employee
                               })
                ' ORDER BY [month] with TOP(1) picks the lowest month number present. If January
                ' is missing, the next stored month supplies the value.
                Dim sql As String = "SELECT TOP(1) holiday FROM tbl_md_employee_yearworth WHERE ID_Employee = @id_employee AND [year] = @year ORDER BY [month]"
                Return variables.cls_database_global.puf_get_scalar(Of Decimal)(sql, lst_params)
            Catch ex As Exception
                ' A missing row or query error gives 0.
                Return 0
            End Try
        End Function

        ''' <summary>
        ''' Same lookup as the claim, reading rest_holiday from the earliest stored month of the
        ''' year.
        ''' </summary>
        Private Shared Function prsf_fill_remaining_holiday(id_employee As Guid, year As Integer) As Decimal
            Dim lst_params = New List(Of database.cls_item_value)
            Try
                lst_params.Clear()
                lst_params.Add(New database.cls_item_value With {
                                    .item = "year",
                                    .value = year
                               })
                lst_params.Add(New database.cls_item_value With {
                                    .item = "id_employee",
                                    .value = id_employee
                               })
                Dim sql As String = "SELECT TOP(1) rest_holiday FROM tbl_md_employee_yearworth WHERE ID_Employee = @id_employee AND [year] = @year ORDER BY [month]"
                Return variables.cls_database_global.puf_get_scalar(Of Decimal)(sql, lst_params)
            Catch ex As Exception
                Return 0
            End Try
        End Function

        ''' <summary>
        ''' Sums overtime minutes from time bookings over an inclusive date range and returns them
        ''' as a whole number.
        ''' </summary>
        Private Shared Function prsf_fill_overtime_minute(id_employee As Guid, start_date As Date, end_date As Date) As Integer
            Dim lst_params = New List(Of database.cls_item_value)
            Try
                lst_params.Clear()
                lst_params.Add(New database.cls_item_value With {
                                                   .item = "start_date",
                                                   .value = start_date
                               })
                lst_params.Add(New database.cls_item_value With {
                                                    .item = "end_date",
                                                    .value = end_date
                               })
                lst_params.Add(New database.cls_item_value With {
                                                .item = "id_employee",
                                                .value = id_employee
                               })
                ' The bounds are compared as given, without dropping the time of day, so a time
                ' part on end_date limits which rows dated that day match.
                Dim sql = "SELECT SUM(work_overtime_minute) FROM tbl_td_time_bookings WHERE ID_Employee = @id_employee AND ([Date] >= @start_date AND [Date] <= @end_date)"
                ' CInt rounds half to even, so a sum of 90.5 becomes 90 and 91.5 becomes 92.
                Return CInt(variables.cls_database_global.puf_get_scalar(Of Decimal)(sql, lst_params))
            Catch ex As Exception
                Return 0
            End Try
        End Function

        ''' <summary>
        ''' Year-to-date overtime in decimal units: booked overtime plus Bookingtype 0 overtime
        ''' entries minus Bookingtype 2 entries, all over the same inclusive date range.
        ''' </summary>
        Private Shared Function prsf_fill_overtime_decimal(id_employee As Guid, start_date As Date, end_date As Date) As Decimal
            Dim lst_params = New List(Of database.cls_item_value)
            Try

                ' The same three parameters serve all three queries below, so every query must use
                ' @id_employee, @start_date and @end_date.
                lst_params.Clear()
                lst_params.Add(New database.cls_item_value With {
                                           .item = "start_date",
                                           .value = start_date
                })
                lst_params.Add(New database.cls_item_value With {
                                            .item = "end_date",
                                            .value = end_date
                })
                lst_params.Add(New database.cls_item_value With {
                                        .item = "id_employee",
                                        .value = id_employee
                })
                ' Starts at 0 so each following query adds to a known base.
                Dim overtime As Decimal = 0

                Dim sql = "SELECT SUM(work_overtime_decimal) FROM tbl_td_time_bookings WHERE ID_Employee = @id_employee AND ([Date] >= @start_date AND [Date] <= @end_date)"
                ' The time-bookings sum is the base. If this query fails, the outer catch returns
                ' 0 and skips the adjustments.
                overtime = variables.cls_database_global.puf_get_scalar(Of Decimal)(sql, lst_params)

                Try
                    ' Bookingtype 0 entries are added as stored. A failure here only drops this
                    ' part; the rest of the sum stays.
                    sql = "SELECT SUM(Bookingworth) FROM tbl_td_overtime WHERE Bookingtype = 0 AND ID_Employee = @id_employee AND (Bookingdate >= @start_date AND Bookingdate <= @end_date)"
                    overtime += variables.cls_database_global.puf_get_scalar(Of Decimal)(sql, lst_params)
                Catch ex As Exception
                    ' bookingtype = schicht must be alway zero -> no component in sum
                End Try
                Try
                    ' Bookingtype 2 entries are negated in SQL before adding, so they reduce the
                    ' total. For example, bookings 12.5, type 0 at 3 and type 2 at 4 give 12.5 + 3
                    ' - 4 = 11.5.
                    sql = "SELECT SUM(Bookingworth * - 1) FROM tbl_td_overtime WHERE Bookingtype = 2 AND ID_Employee = @id_employee AND (Bookingdate >= @start_date AND Bookingdate <= @end_date)"
                    overtime += variables.cls_database_global.puf_get_scalar(Of Decimal)(sql, lst_params)
                Catch ex As Exception
                    ' bookingtype = schicht must be alway zero -> no component in sum
                End Try

                ' Every part that succeeded is included. Any Bookingtype other than 0 or 2 is
                ' never counted.
                Return overtime
            Catch ex As Exception
                Return 0
            End Try
        End Function

        ''' <summary>
        ''' Sums TimeBooking from tbl_td_employee_lzk for one employee, using a half-open range from
        ''' start_date's midnight to the midnight after end_date.
        ''' </summary>
        Private Shared Function prsf_fill_overtime2_decimal(id_employee As Guid, start_date As Date, end_date As Date) As Decimal
            Try
                Dim cmd As New SqlCommand("SELECT SUM(TimeBooking) FROM tbl_td_employee_lzk WHERE DateTime >= @DateFrom AND DateTime < @DateTo AND IdEmployee = @Id")
                ' Both bounds are cut to midnight, and the end bound is the exclusive start of the
                ' following day, so every entry on the end day counts whatever its time of day.
                cmd.Parameters.AddWithValue("DateFrom", CDate(start_date.ToShortDateString))
                ' For example, end_date 10.05.2023 14:30 becomes 11.05.2023 00:00, and rows at
                ' exactly that instant are excluded by the < comparison.
                cmd.Parameters.AddWithValue("DateTo", CDate(end_date.ToShortDateString).AddDays(1))
                cmd.Parameters.AddWithValue("Id", id_employee)
                ' This overload takes the prepared command instead of the item/value parameter
                ' list used by the other helpers.
                Return variables.cls_database_global.puf_get_scalar(Of Decimal)(cmd)
            Catch ex As Exception
                Return 0
            End Try
        End Function

        ''' <summary>
        ''' Opening value for the year from the lzk column of the earliest stored month's yearworth
        ''' row, used next to the in-year overtime sum.
        ''' </summary>
        Private Shared Function prsf_fill_overtime_before(id_employee As Guid, year As Integer) As Decimal
            Dim lst_params = New List(Of database.cls_item_value)
            Try
                lst_params.Clear()
                lst_params.Add(New database.cls_item_value With {
                                    .item = "year",
                                    .value = year
                })
                lst_params.Add(New database.cls_item_value With {
                                    .item = "id_employee",
                                    .value = id_employee
                })
                ' Uses the same earliest-month pick as the holiday lookups, so all four yearworth
                ' values for an employee come from rows chosen the same way.
                Dim sql As String = "SELECT TOP(1) lzk FROM tbl_md_employee_yearworth WHERE ID_Employee = @id_employee AND [year] = @year ORDER BY [month]"
                Return variables.cls_database_global.puf_get_scalar(Of Decimal)(sql, lst_params)
            Catch ex As Exception
                Return 0
            End Try
        End Function

        ''' <summary>
        ''' Same as the lookup above but reads lzk2, giving the opening value paired with
        ''' prsf_fill_overtime2_decimal.
        ''' </summary>
        Private Shared Function prsf_fill_overtime2_before(id_employee As Guid, year As Integer) As Decimal
            Dim lst_params = New List(Of database.cls_item_value)
            Try
                lst_params.Clear()
                lst_params.Add(New database.cls_item_value With {
                                    .item = "year",
                                    .value = year
                })
                lst_params.Add(New database.cls_item_value With {
                                    .item = "id_employee",
                                    .value = id_employee
                })
                ' Returns 0 through the catch when the query fails.
                Dim sql As String = "SELECT TOP(1) lzk2 FROM tbl_md_employee_yearworth WHERE ID_Employee = @id_employee AND [year] = @year ORDER BY [month]"
                Return variables.cls_database_global.puf_get_scalar(Of Decimal)(sql, lst_params)
            Catch ex As Exception
                Return 0
            End Try
        End Function

#End Region

#End Region

    End Class

    Partial Public Class cls_shiftshedule_worth_statistics_percent

#Region "fields"
        ''' <summary>
        ''' Backing fields for the properties. Each month has a value, a percentage and a workday
        ''' count, and the percentage is kept derived from the other two.
        ''' </summary>
        Private _id_employee As Guid
        Private _employee_name As String
        Private _employee_number As Integer
        Private _employee_shiftshedule_group_name As String
        Private _employee_shiftshedule_group_number As Integer
        Private _employee_shiftshedule_group_id As Guid
        ''' <summary>
        ''' Holds the monthly value. Writing it through the property also recomputes
        ''' _january_procent.
        ''' </summary>
        Private _january As Decimal
        Private _january_procent As Decimal
        Private _january_workday_count As Decimal
        Private _february As Decimal
        Private _february_procent As Decimal
        Private _february_workday_count As Decimal
        Private _march As Decimal
        Private _march_procent As Decimal
        Private _march_workday_count As Decimal
        Private _april As Decimal
        Private _april_procent As Decimal
        Private _april_workday_count As Decimal
        Private _may As Decimal
        Private _may_procent As Decimal
        Private _may_workday_count As Decimal
        Private _june As Decimal
        Private _june_procent As Decimal
        Private _june_workday_count As Decimal
        Private _july As Decimal
        Private _july_procent As Decimal
        Private _july_workday_count As Decimal
        Private _august As Decimal
        Private _august_procent As Decimal
        Private _august_workday_count As Decimal
        Private _september As Decimal
        Private _september_procent As Decimal
        Private _september_workday_count As Decimal
        Private _october As Decimal
        Private _october_procent As Decimal
        Private _october_workday_count As Decimal
        Private _november As Decimal
        Private _november_procent As Decimal
        Private _november_workday_count As Decimal
        Private _december As Decimal
        Private _december_procent As Decimal
        Private _december_workday_count As Decimal
        ''' <summary>
        ''' Year-level counterparts of the monthly fields. No property in this class writes to them.
        ''' </summary>
        Private _year As Decimal
        Private _year_procent As Decimal
        Private _year_workday_count As Decimal
        Private _days_without_sickness As Decimal
        Private _last_day As Date?
#End Region

#Region "properties"
        Public Property Id_employee As Guid
            Get
                Return _id_employee
            End Get
            Set(value As Guid)
                _id_employee = value
            End Set
        End Property

        Public Property Employee_name As String
            Get
                Return _employee_name
            End Get
            Set(value As String)
                _employee_name = value
            End Set
        End Property

        Public Property Employee_number As Integer
            Get
                Return _employee_number
            End Get
            Set(value As Integer)
                _employee_number = value
            End Set
        End Property

        Public Property Employee_shiftshedule_group_name As String
            Get
                Return _employee_shiftshedule_group_name
            End Get
            Set(value As String)
                _employee_shiftshedule_group_name = value
            End Set
        End Property

        Public Property Employee_shiftshedule_group_number As Integer
            Get
                Return _employee_shiftshedule_group_number
            End Get
            Set(value As Integer)
                _employee_shiftshedule_group_number = value
            End Set
        End Property

        Public Property Employee_shiftshedule_group_id As Guid
            Get
                Return _employee_shiftshedule_group_id
            End Get
            Set(value As Guid)
                _employee_shiftshedule_group_id = value
            End Set
        End Property

        ''' <summary>
        ''' Setting the value recomputes the percentage with prf_get_procent from the value and the
        ''' current workday count.
        ''' </summary>
        Public Property January As Decimal
            Get
                Return _january
            End Get
            Set(value As Decimal)
                _january = value
                _january_procent = prf_get_procent(_january, _january_workday_count)
            End Set
        End Property

        ''' <summary>
        ''' A directly assigned percentage stays only until January or January_workday_count is set
        ''' again, which recomputes and overwrites it.
        ''' </summary>
        Public Property January_procent As Decimal
            Get
                Return _january_procent
            End Get
            Set(value As Decimal)
                _january_procent = value
            End Set
        End Property

        ''' <summary>
        ''' Both setters recompute, so assignment order does not matter for the final percentage.
        ''' The first computation simply runs with the other input still at its default.
        ''' </summary>
        Public Property January_workday_count As Decimal
            Get
                Return _january_workday_count
            End Get
            Set(value As Decimal)
                _january_workday_count = value
                _january_procent = prf_get_procent(_january, _january_workday_count)
            End Set
        End Property

        ''' <summary>
        ''' Follows January's pattern: value and workday count each trigger a recomputation of the
        ''' month's percentage.
        ''' </summary>
        Public Property February As Decimal
            Get
                Return _february
            End Get
            Set(value As Decimal)
                _february = value
                _february_procent = prf_get_procent(_february, _february_workday_count)
            End Set
        End Property

        Public Property February_procent As Decimal
            Get
                Return _february_procent
            End Get
            Set(value As Decimal)
                ' Overwritten by the next change to February or February_workday_count.
                _february_procent = value
            End Set
        End Property

        Public Property February_workday_count As Decimal
            Get
                Return _february_workday_count
            End Get
            Set(value As Decimal)
                _february_workday_count = value
                _february_procent = prf_get_procent(_february, _february_workday_count)
            End Set
        End Property

        ''' <summary>
        ''' March keeps the same coupling between value, workday count and percentage.
        ''' </summary>
        Public Property March As Decimal
            Get
                Return _march
            End Get
            Set(value As Decimal)
                _march = value
                _march_procent = prf_get_procent(_march, _march_workday_count)
            End Set
        End Property

        Public Property March_procent As Decimal
            Get
                Return _march_procent
            End Get
            Set(value As Decimal)
                _march_procent = value
            End Set
        End Property

        Public Property March_workday_count As Decimal
            Get
                Return _march_workday_count
            End Get
            Set(value As Decimal)
                _march_workday_count = value
                _march_procent = prf_get_procent(_march, _march_workday_count)
            End Set
        End Property

        ''' <summary>
        ''' Setting April reruns prf_get_procent with April's current workday count.
        ''' </summary>
        Public Property April As Decimal
            Get
                Return _april
            End Get
            Set(value As Decimal)
                _april = value
                _april_procent = prf_get_procent(_april, _april_workday_count)
            End Set
        End Property

        Public Property April_procent As Decimal
            Get
                Return _april_procent
            End Get
            Set(value As Decimal)
                _april_procent = value
            End Set
        End Property

        Public Property April_workday_count As Decimal
            Get
                Return _april_workday_count
            End Get
            Set(value As Decimal)
                _april_workday_count = value
                _april_procent = prf_get_procent(_april, _april_workday_count)
            End Set
        End Property

        ''' <summary>
        ''' May follows the same rule; its percentage tracks both May and May_workday_count.
        ''' </summary>
        Public Property May As Decimal
            Get
                Return _may
            End Get
            Set(value As Decimal)
                _may = value
                _may_procent = prf_get_procent(_may, _may_workday_count)
            End Set
        End Property

        Public Property May_procent As Decimal
            Get
                Return _may_procent
            End Get
            Set(value As Decimal)
                _may_procent = value
            End Set
        End Property

        Public Property May_workday_count As Decimal
            Get
                Return _may_workday_count
            End Get
            Set(value As Decimal)
                _may_workday_count = value
                _may_procent = prf_get_procent(_may, _may_workday_count)
            End Set
        End Property

        ''' <summary>
        ''' Setting June recomputes June_procent from the value and June_workday_count.
        ''' </summary>
        Public Property June As Decimal
            Get
                Return _june
            End Get
            Set(value As Decimal)
                _june = value
                _june_procent = prf_get_procent(_june, _june_workday_count)
            End Set
        End Property

        Public Property June_procent As Decimal
            Get
                Return _june_procent
            End Get
            Set(value As Decimal)
                _june_procent = value
            End Set
        End Property

        Public Property June_workday_count As Decimal
            Get
                Return _june_workday_count
            End Get
            Set(value As Decimal)
                _june_workday_count = value
                _june_procent = prf_get_procent(_june, _june_workday_count)
            End Set
        End Property

        ''' <summary>
        ''' July's value and workday count feed prf_get_procent the same way.
        ''' </summary>
        Public Property July As Decimal
            Get
                Return _july
            End Get
            Set(value As Decimal)
                _july = value
                _july_procent = prf_get_procent(_july, _july_workday_count)
            End Set
        End Property

        Public Property July_procent As Decimal
            Get
                Return _july_procent
            End Get
            Set(value As Decimal)
                _july_procent = value
            End Set
        End Property

        Public Property July_workday_count As Decimal
            Get
                Return _july_workday_count
            End Get
            Set(value As Decimal)
                _july_workday_count = value
                _july_procent = prf_get_procent(_july, _july_workday_count)
            End Set
        End Property

        ''' <summary>
        ''' Setting August refreshes August_procent immediately.
        ''' </summary>
        Public Property August As Decimal
            Get
                Return _august
            End Get
            Set(value As Decimal)
                _august = value
                _august_procent = prf_get_procent(_august, _august_workday_count)
            End Set
        End Property

        Public Property August_procent As Decimal
            Get
                Return _august_procent
            End Get
            Set(value As Decimal)
                _august_procent = value
            End Set
        End Property

        Public Property August_workday_count As Decimal
            Get
                Return _august_workday_count
            End Get
            Set(value As Decimal)
                _august_workday_count = value
                _august_procent = prf_get_procent(_august, _august_workday_count)
            End Set
        End Property

        ''' <summary>
        ''' Setting September recomputes _september_procent from the value and
        ''' _september_workday_count.
        ''' </summary>
        Public Property September As Decimal
            Get
                Return _september
            End Get
            Set(value As Decimal)
                _september = value
                _september_procent = prf_get_procent(_september, _september_workday_count)
            End Set
        End Property

#End Region

    End Class

#End Region


End Class
End Namespace
