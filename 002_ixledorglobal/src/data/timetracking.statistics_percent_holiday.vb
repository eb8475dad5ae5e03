' Builds yearly per-employee statistic rows, one field per month, for two measures. The first
' measure is short time taken from the shift schedule. For this, a Shiftshedule filled for the
' whole year is matched by id against active employees read from the database. Each match yields
' monthly short-time sums, monthly workday counts and the latest short-time date. A separate
' shared function folds a list of such rows into a single total row, so it is meant to run on the
' result of the short-time function. The second measure is remaining holiday, which the
' holiday-claim class samples for filtered employees at the end of each month through
' timetracking_functions.
Option Explicit On

Imports combit.ListLabel28
Imports Independentsoft
Imports ixledor.[global].variables
Imports ixledor.[global].timetracking_functions
Imports ixledor.[global].data.staff_functions
Imports ixledor.[global].data.attendance_management_functions
Imports ixledor.database

Namespace data
    Partial Public Class timetracking

        Partial Public Class cls_shiftshedule_worth_statistics_percent

#Region "Enums"

            ''' <summary>
            ''' Selects which measure the short-time statistic accumulates; work through free take
            ''' the implicit values 0 and 2 to 7 around the explicit holiday = 1, so shorttime = 8
            ''' matches the implicit sequence.
            ''' </summary>
            Public Enum shifttype
                work
                holiday = 1
                sick
                school
                education
                other
                overtime
                free
                shorttime = 8
            End Enum

#End Region 'Enums

#Region "Properties"

#End Region 'Properties

#Region "Functions"

            ''' <summary>
            ''' Sums every month value, monthly workday count, Year and Year_workday_count of all
            ''' rows into one new row labelled "Gesamt: ", then returns a list holding only that
            ''' row. An empty list gives one row with all totals zero. Id, number, Last_day and
            ''' Days_without_sickness stay at their defaults on the total row.
            ''' </summary>
            Public Shared Function pusf_fill_shiftshedule_sick_statistics_summary(lst_shiftshedule_worth_statistics_percent As List(Of cls_shiftshedule_worth_statistics_percent))
                Try
                    Dim summaryLine As New cls_shiftshedule_worth_statistics_percent
                    With summaryLine
                        .Employee_name = "Gesamt: "

                        ' The inner With re-targets the same summaryLine, so each iteration adds
                        ' one row's values onto the running totals.
                        For Each obj In lst_shiftshedule_worth_statistics_percent
                            With summaryLine
                                .January += obj.January
                                .January_workday_count += obj.January_workday_count
                                .February += obj.February
                                .February_workday_count += obj.February_workday_count
                                .March += obj.March
                                .March_workday_count += obj.March_workday_count
                                .April += obj.April
                                .April_workday_count += obj.April_workday_count
                                .May += obj.May
                                .May_workday_count += obj.May_workday_count
                                .June += obj.June
                                .June_workday_count += obj.June_workday_count
                                .July += obj.July
                                .July_workday_count += obj.July_workday_count
                                .August += obj.August
                                .August_workday_count += obj.August_workday_count
                                .September += obj.September
                                .September_workday_count += obj.September_workday_count
                                .October += obj.October
                                .October_workday_count += obj.October_workday_count
                                .November += obj.November
                                .November_workday_count += obj.November_workday_count
                                .December += obj.December
                                .December_workday_count += obj.December_workday_count
                                .Year += obj.Year
                                .Year_workday_count += obj.Year_workday_count
                            End With
                        Next
                    End With

                    ' The total is wrapped in a fresh list so callers receive the same list shape
                    ' as the detail function and can bind it the same way.
                    Dim lst_new_shift = New List(Of cls_shiftshedule_worth_statistics_percent)
                    lst_new_shift.Add(summaryLine)
                    Return lst_new_shift

                Catch ex As Exception
                    Throw ex
                End Try
            End Function

            ''' <summary>
            ''' Returns one row per scheduled employee who is also found by the employee query,
            ''' passes the idEmployee filter and has Statistic_sick_year set. Month values only
            ''' accumulate when shifttype is shorttime. With any other value, including the default
            ''' sick, those values stay zero, Year is zero and Last_day stays Nothing. Workday
            ''' counts are filled either way.
            ''' </summary>
            Public Shared Function pusf_fill_shiftshedule_shorttime_statistics(year As Integer, idEmployee As Guid,
                                                                               Optional shifttype As shifttype = shifttype.sick,
                                                                               Optional _with_report As Boolean = False,
                                                                               Optional _id_report As Guid = Nothing) As List(Of cls_shiftshedule_worth_statistics_percent)
                Try
                    Dim lst_shiftshedule_shorttime = New List(Of cls_shiftshedule_worth_statistics_percent)
                    ' Holds the latest past date with short time for the employee being processed;
                    ' Nothing compares equal to Date.MinValue, which serves as the not-found
                    ' marker.
                    Dim max_first_shorttime_date As Date = Nothing

                    Dim Shiftshedule = New Shiftshedule
                    ' The schedule covers the whole year; the bounds are built as day.month.year
                    ' strings, so CDate parses them with the current culture.
                    Shiftshedule.pus_Fill(CDate("01.01." & year.ToString), CDate("31.12." & year.ToString), Nothing)

                    Dim sqlcmd As New SqlClient.SqlCommand
                    Dim sql_command As String
                    ' A report filter only applies when _with_report is set and _id_report is not
                    ' Guid.Empty; a report flag without an id falls back to all active employees
                    ' of the year.
                    If (Not _with_report) Or (_with_report AndAlso _id_report = Nothing) Then
                        ' In SQL, AND binds tighter than OR, so this reads as two alternatives.
                        ' Either the employee entered by the year and left in or after it, or the
                        ' employee entered by the year and has no exit date. Both alternatives
                        ' require inactive = 0.
                        sql_command = "SELECT * FROM tbl_md_employee
                        WHERE (YEAR(entry_date) <= @year) AND (YEAR(exit_date) >= @year) AND (inactive = 0) OR
                            (YEAR(entry_date) <= @year) AND (exit_date IS NULL) AND (inactive = 0)"
                        sqlcmd.CommandText = sql_command
                        sqlcmd.Parameters.AddWithValue("@year", year)
                    Else
                        ' Same two year alternatives as the unfiltered query, each additionally
                        ' restricted to employees linked to @id_report through
                        ' tbl_md_employee_reports.
                        sql_command = "SELECT tbl_md_employee.* 
                        FROM tbl_md_employee INNER JOIN tbl_md_employee_reports 
                        ON tbl_md_employee.id = tbl_md_employee_reports.id_employee
                        WHERE (YEAR(tbl_md_employee.entry_date) <= @year) AND (YEAR(tbl_md_employee.exit_date) >= @year) AND (tbl_md_employee.inactive = 0) AND (tbl_md_employee_reports.id_report = @id_report) OR
                            (YEAR(tbl_md_employee.entry_date) <= @year) AND (tbl_md_employee.exit_date IS NULL) AND (tbl_md_employee.inactive = 0) AND (tbl_md_employee_reports.id_report = @id_report)"
                        sqlcmd.CommandText = sql_command
                        sqlcmd.Parameters.AddWithValue("@year", year)
                        sqlcmd.Parameters.AddWithValue("@id_report", _id_report)
                    End If

                    Dim lst_employee As New List(Of staff.cls_employee)
                    ' Loads the selected employees so the schedule entries below can be limited to
                    ' them by id.
                    cls_database_global.pus_fill_class(lst_employee, sqlcmd, True)

                    ' The outer loop runs over the schedule, so result rows follow the schedule's
                    ' employee order, not the query order.
                    For Each employeeShift As Shiftshedule_Employee In Shiftshedule.List_Shiftshedule_Employee
                        For Each employee As staff.cls_employee In lst_employee
                            ' The inner loop does not stop at the first match, so an id that
                            ' appears twice in lst_employee produces two identical result rows.
                            If employee.id = employeeShift.id Then
                                ' Workday counts are computed for every id match, even when the
                                ' idEmployee or Statistic_sick_year checks below then skip the
                                ' employee.
                                Dim workdays_january = prsf_get_workday_count_of_month(1, year, employeeShift)
                                Dim workdays_february = prsf_get_workday_count_of_month(2, year, employeeShift)
                                Dim workdays_march = prsf_get_workday_count_of_month(3, year, employeeShift)
                                Dim workdays_april = prsf_get_workday_count_of_month(4, year, employeeShift)
                                Dim workdays_may = prsf_get_workday_count_of_month(5, year, employeeShift)
                                Dim workdays_june = prsf_get_workday_count_of_month(6, year, employeeShift)
                                Dim workdays_july = prsf_get_workday_count_of_month(7, year, employeeShift)
                                Dim workdays_august = prsf_get_workday_count_of_month(8, year, employeeShift)
                                Dim workdays_september = prsf_get_workday_count_of_month(9, year, employeeShift)
                                Dim workdays_october = prsf_get_workday_count_of_month(10, year, employeeShift)
                                Dim workdays_november = prsf_get_workday_count_of_month(11, year, employeeShift)
                                Dim workdays_december = prsf_get_workday_count_of_month(12, year, employeeShift)

                                Dim workdays_total = workdays_january + workdays_february + workdays_march + workdays_april +
                                                            workdays_may + workdays_june + workdays_july + workdays_august +
                                                            workdays_september + workdays_october + workdays_november + workdays_december

                                ' Guid.Empty in idEmployee means no single-employee filter;
                                ' otherwise only that employee's row is built.
                                If (idEmployee = Nothing OrElse idEmployee = employeeShift.id) Then
                                    ' Only employees flagged with Statistic_sick_year get a row,
                                    ' whatever shifttype is requested.
                                    If employeeShift.Statistic_sick_year Then

                                        ' Identity and workday counts are set first; the month
                                        ' values start at zero and are summed from the schedule
                                        ' entries below.
                                        Dim shiftstatObj = New cls_shiftshedule_worth_statistics_percent
                                        With shiftstatObj
                                            .Id_employee = employeeShift.id
                                            .Employee_name = employeeShift.Name & ", " & employeeShift.Firstname
                                            .Employee_number = employeeShift.Number
                                            .January_workday_count = workdays_january
                                            .February_workday_count = workdays_february
                                            .March_workday_count = workdays_march
                                            .April_workday_count = workdays_april
                                            .May_workday_count = workdays_may
                                            .June_workday_count = workdays_june
                                            .July_workday_count = workdays_july
                                            .August_workday_count = workdays_august
                                            .September_workday_count = workdays_september
                                            .October_workday_count = workdays_october
                                            .November_workday_count = workdays_november
                                            .December_workday_count = workdays_december
                                            .Year_workday_count = workdays_total
                                        End With

                                        ' Reset per employee so a previous employee's latest date
                                        ' cannot leak into this row.
                                        max_first_shorttime_date = Nothing
                                        For Each shorttimeObject In employeeShift.List_Shiftshedule_Worth
                                            ' Entries are bucketed by month number alone; the year
                                            ' is not checked here and rests on the schedule having
                                            ' been filled for 01.01 to 31.12 of year.
                                            Select Case shorttimeObject.Date.Month
                                                Case 1
                                                    If shifttype = cls_shiftshedule_worth_statistics_percent.shifttype.shorttime Then
                                                        shiftstatObj.January += shorttimeObject.Shorttime
                                                    End If
                                                Case 2
                                                    If shifttype = cls_shiftshedule_worth_statistics_percent.shifttype.shorttime Then
                                                        shiftstatObj.February += shorttimeObject.Shorttime
                                                    End If
                                                Case 3
                                                    If shifttype = cls_shiftshedule_worth_statistics_percent.shifttype.shorttime Then
                                                        shiftstatObj.March += shorttimeObject.Shorttime
                                                    End If
                                                Case 4
                                                    If shifttype = cls_shiftshedule_worth_statistics_percent.shifttype.shorttime Then
                                                        shiftstatObj.April += shorttimeObject.Shorttime
                                                    End If
                                                Case 5
                                                    If shifttype = cls_shiftshedule_worth_statistics_percent.shifttype.shorttime Then
                                                        shiftstatObj.May += shorttimeObject.Shorttime
                                                    End If
                                                Case 6
                                                    If shifttype = cls_shiftshedule_worth_statistics_percent.shifttype.shorttime Then
                                                        shiftstatObj.June += shorttimeObject.Shorttime
                                                    End If
                                                Case 7
                                                    If shifttype = cls_shiftshedule_worth_statistics_percent.shifttype.shorttime Then
                                                        shiftstatObj.July += shorttimeObject.Shorttime
                                                    End If
                                                Case 8
                                                    If shifttype = cls_shiftshedule_worth_statistics_percent.shifttype.shorttime Then
                                                        shiftstatObj.August += shorttimeObject.Shorttime
                                                    End If
                                                Case 9
                                                    If shifttype = cls_shiftshedule_worth_statistics_percent.shifttype.shorttime Then
                                                        shiftstatObj.September += shorttimeObject.Shorttime
                                                    End If
                                                Case 10
                                                    If shifttype = cls_shiftshedule_worth_statistics_percent.shifttype.shorttime Then
                                                        shiftstatObj.October += shorttimeObject.Shorttime
                                                    End If
                                                Case 11
                                                    If shifttype = cls_shiftshedule_worth_statistics_percent.shifttype.shorttime Then
                                                        shiftstatObj.November += shorttimeObject.Shorttime
                                                    End If
                                                Case 12
                                                    If shifttype = cls_shiftshedule_worth_statistics_percent.shifttype.shorttime Then
                                                        shiftstatObj.December += shorttimeObject.Shorttime
                                                    End If
                                            End Select

                                            ' Future entries still count in the monthly sums above
                                            ' but are excluded from the latest-date search, so
                                            ' Last_day is never after the current time.
                                            If shorttimeObject.Date <= Date.Now Then
                                                If shifttype = cls_shiftshedule_worth_statistics_percent.shifttype.shorttime Then
                                                    ' Only days with a positive Shorttime value can
                                                    ' become the latest short-time date; zero entries
                                                    ' are ignored.
                                                    If shorttimeObject.Shorttime > 0 Then
                                                        ' The first qualifying entry seeds the date, and
                                                        ' later ones replace it only if they are newer. The
                                                        ' result is the maximum regardless of the order of
                                                        ' entries in the list.
                                                        If max_first_shorttime_date = Nothing Then
                                                            max_first_shorttime_date = shorttimeObject.Date
                                                        Else
                                                            If max_first_shorttime_date < shorttimeObject.Date Then
                                                                max_first_shorttime_date = shorttimeObject.Date
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        Next

                                        With shiftstatObj
                                            .Year = .January + .February + .March + .April + .May + .June +
                                                    .July + .August + .September + .October + .November + .December
                                            ' This overwrites the total set from workdays_total,
                                            ' so Year_workday_count always equals the sum of the
                                            ' twelve monthly counts.
                                            .Year_workday_count = .January_workday_count + .February_workday_count + .March_workday_count + .April_workday_count + .May_workday_count + .June_workday_count +
                                                                    .July_workday_count + .August_workday_count + .September_workday_count + .October_workday_count + .November_workday_count + .December_workday_count

                                            ' A not-found date is still Date.MinValue here, so
                                            ' this branch runs only when at least one past
                                            ' short-time day exists.
                                            If max_first_shorttime_date <> Nothing Then
                                                ' Subtract yields a TimeSpan and Days truncates it
                                                ' to whole days. For example, a latest date of the
                                                ' 3rd at midnight and a current time of the 10th at
                                                ' 14:00 gives 7 days 14 hours, which becomes 7.
                                                .Days_without_sickness = (CDate(Date.Now)).Subtract(max_first_shorttime_date).Days
                                                .Last_day = max_first_shorttime_date
                                            Else
                                                ' Zero also results when the latest short-time day
                                                ' is today, since less than a full day has passed;
                                                ' Last_day distinguishes the two cases.
                                                .Days_without_sickness = 0
                                                .Last_day = Nothing
                                            End If
                                        End With

                                        lst_shiftshedule_shorttime.Add(shiftstatObj)


                                    End If
                                End If
                            End If


                        Next

                    Next

                    ' An employee with no row is simply absent; the list is empty when nothing
                    ' matches.
                    Return lst_shiftshedule_shorttime

                Catch ex As Exception
                    Throw ex
                End Try
            End Function


#End Region 'Functions

        End Class


        ''' <summary>
        ''' One row per employee with the remaining holiday at the end of the previous year in Start
        ''' and at each month end of the year. The percent properties are not filled by the function
        ''' below and stay zero.
        ''' </summary>
        Public Class cls_statistic_holiday_percent_from_claim
            Public Property Id_employee As Guid
            Public Property Employee_name As String
            Public Property Employee_number As Integer

            ''' <summary>
            ''' Holiday value as of 31.12 of the year before, the baseline for the twelve month-end
            ''' values.
            ''' </summary>
            Public Property Start As Decimal
            Public Property January As Decimal
            Public Property January_percent As Decimal
            Public Property February As Decimal
            Public Property February_percent As Decimal
            Public Property March As Decimal
            Public Property March_percent As Decimal

            Public Property April As Decimal
            Public Property April_percent As Decimal
            Public Property May As Decimal
            Public Property May_percent As Decimal
            Public Property June As Decimal
            Public Property June_percent As Decimal

            Public Property July As Decimal
            Public Property July_percent As Decimal
            Public Property August As Decimal
            Public Property August_percent As Decimal
            Public Property September As Decimal
            Public Property September_percent As Decimal

            Public Property October As Decimal
            Public Property October_percent As Decimal
            Public Property November As Decimal
            Public Property November_percent As Decimal
            Public Property December As Decimal
            Public Property December_percent As Decimal

            ''' <summary>
            ''' Loads the selected employees, computes twelve month-end dates, and asks
            ''' pusf_get_current_holiday_to_enddate for each employee at the previous year end and
            ''' every month end. It returns one row per employee in load order; no employees give an
            ''' empty list.
            ''' </summary>
            Public Shared Function pusf_fill_statistic_holiday_percent_from_claim(year As Integer, idEmployee As Guid) As List(Of cls_statistic_holiday_percent_from_claim)

                Try
                    Dim lst_parameternames As New List(Of database.cls_item_value)
                    ' Passed to pus_fill_class together with the conditions; only the item "Name"
                    ' is set on it.
                    lst_parameternames.Add(New database.cls_item_value With {.item = "Name"})

                    '-----------------------------
                    Dim lst_conditions_employee = New List(Of database.cls_item_value)
                    lst_conditions_employee.Clear()
                    ' Excludes employees whose inactive value equals 1 by using the Ungleich
                    ' operator.
                    lst_conditions_employee.Add(New database.cls_item_value With {.item = "inactive", .value = 1, .Operator = database.cls_item_value.Operator_Type.Ungleich})
                    ' Only employees flagged for the holiday-claim percent statistic are included.
                    lst_conditions_employee.Add(New database.cls_item_value With {.item = "statistic_vacacion_percent_holidayclaim", .value = True})

                    ' Guid.Empty means all flagged employees; any other id narrows the result to
                    ' that one employee.
                    If idEmployee <> Guid.Empty Then
                        lst_conditions_employee.Add(New database.cls_item_value With {.item = "id", .value = idEmployee})
                    End If

                    Dim lst_employee As New List(Of staff.cls_employee)
                    ' Fills lst_employee from tbl_md_employee using the conditions built above.
                    cls_database_global.pus_fill_class(lst_employee, "tbl_md_employee", Nothing, lst_conditions_employee, lst_parameternames, Nothing, True)
                    '-----------------------------

                    Dim start_date As Date = "31.12." & year - 1

                    ' The start date string above computes year - 1 before concatenation, since &
                    ' binds weaker than minus; year 2024 gives "31.12.2023". Each month end is the
                    ' first of that month plus one month minus one day; for 2024, 01.02 becomes
                    ' 01.03 and then 29.02, so leap years need no special case.
                    Dim January_end As Date = "01.01." & year
                    January_end = January_end.AddMonths(1)
                    January_end = January_end.AddDays(-1)

                    Dim February_end As Date = "01.02." & year
                    February_end = February_end.AddMonths(1)
                    February_end = February_end.AddDays(-1)

                    Dim March_end As Date = "01.03." & year
                    March_end = March_end.AddMonths(1)
                    March_end = March_end.AddDays(-1)

                    Dim April_end As Date = "01.04." & year
                    April_end = April_end.AddMonths(1)
                    April_end = April_end.AddDays(-1)

                    Dim May_end As Date = "01.05." & year
                    May_end = May_end.AddMonths(1)
                    May_end = May_end.AddDays(-1)

                    Dim June_end As Date = "01.06." & year
                    June_end = June_end.AddMonths(1)
                    June_end = June_end.AddDays(-1)

                    Dim July_end As Date = "01.07." & year
                    July_end = July_end.AddMonths(1)
                    July_end = July_end.AddDays(-1)

                    Dim August_end As Date = "01.08." & year
                    August_end = August_end.AddMonths(1)
                    August_end = August_end.AddDays(-1)

                    Dim September_end As Date = "01.09." & year
                    September_end = September_end.AddMonths(1)
                    September_end = September_end.AddDays(-1)

                    Dim October_end As Date = "01.10." & year
                    October_end = October_end.AddMonths(1)
                    October_end = October_end.AddDays(-1)

                    Dim November_end As Date = "01.11." & year
                    November_end = November_end.AddMonths(1)
                    November_end = November_end.AddDays(-1)

                    Dim December_end As Date = "01.12." & year
                    December_end = December_end.AddMonths(1)
                    December_end = December_end.AddDays(-1)


                    ' The month-end dates are computed once and reused for every employee.
                    Dim lst_result As New List(Of cls_statistic_holiday_percent_from_claim)
                    For Each employeeitem As staff.cls_employee In lst_employee
                        Dim obj = New cls_statistic_holiday_percent_from_claim
                        With obj
                            .Id_employee = employeeitem.id
                            .Employee_name = employeeitem.Name & ", " & employeeitem.Firstname
                            .Employee_number = employeeitem.Number

                            ' Each value is a separate call with a growing end date, so one
                            ' employee costs thirteen calls to
                            ' pusf_get_current_holiday_to_enddate.
                            .Start = timetracking_functions.pusf_get_current_holiday_to_enddate(employeeitem.id, start_date)
                            .January = timetracking_functions.pusf_get_current_holiday_to_enddate(employeeitem.id, January_end)
                            .February = timetracking_functions.pusf_get_current_holiday_to_enddate(employeeitem.id, February_end)
                            .March = timetracking_functions.pusf_get_current_holiday_to_enddate(employeeitem.id, March_end)
                            .April = timetracking_functions.pusf_get_current_holiday_to_enddate(employeeitem.id, April_end)
                            .May = timetracking_functions.pusf_get_current_holiday_to_enddate(employeeitem.id, May_end)
                            .June = timetracking_functions.pusf_get_current_holiday_to_enddate(employeeitem.id, June_end)
                            .July = timetracking_functions.pusf_get_current_holiday_to_enddate(employeeitem.id, July_end)
                            .August = timetracking_functions.pusf_get_current_holiday_to_enddate(employeeitem.id, August_end)
                            .September = timetracking_functions.pusf_get_current_holiday_to_enddate(employeeitem.id, September_end)
                            .October = timetracking_functions.pusf_get_current_holiday_to_enddate(employeeitem.id, October_end)
                            .November = timetracking_functions.pusf_get_current_holiday_to_enddate(employeeitem.id, November_end)
                            .December = timetracking_functions.pusf_get_current_holiday_to_enddate(employeeitem.id, December_end)
                        End With
                        lst_result.Add(obj)
                    Next

                    ' Rows keep the order in which pus_fill_class returned the employees.
                    Return lst_result

                Catch ex As Exception
                    Throw ex
                End Try

            End Function
        End Class

        Partial Public Class Statistic_Holiday_Percent_HolidayClaim

#Region "Properties"
            ''' <summary>
            ''' Holds per-employee holiday values and percentages by month plus a summary; here
            ''' Employee_number is a String, unlike the Integer in
            ''' cls_statistic_holiday_percent_from_claim.
            ''' </summary>
            Public Property Id_employee As Guid
            Public Property Employee_name As String
            Public Property Employee_number As String

            ''' <summary>
            ''' Backing fields for the month values, the summary and their percentages; only
            ''' _startworth is exposed through a property in this class body.
            ''' </summary>
            Private _startworth As Decimal
            Private _january As Decimal
            Private _february As Decimal
            Private _march As Decimal
            Private _april As Decimal
            Private _may As Decimal
            Private _june As Decimal
            Private _july As Decimal
            Private _august As Decimal
            Private _september As Decimal
            Private _october As Decimal
            Private _november As Decimal
            Private _december As Decimal
            Private _summary As Decimal

            Private _january_percent As Decimal
            Private _february_percent As Decimal
            Private _march_percent As Decimal
            Private _april_percent As Decimal
            Private _may_percent As Decimal
            Private _june_percent As Decimal
            Private _july_percent As Decimal
            Private _august_percent As Decimal
            Private _september_percent As Decimal
            Private _october_percent As Decimal
            Private _november_percent As Decimal
            Private _december_percent As Decimal
            Private _summary_percent As Decimal

            ''' <summary>
            ''' Reads and writes _startworth directly, with no conversion or check.
            ''' </summary>
            Public Property Startworth As Decimal
                Get
                    Return _startworth
                End Get
                Set(value As Decimal)
                    _startworth = value
                End Set
            End Property

#End Region 'Properties

        End Class


    End Class

End Namespace
