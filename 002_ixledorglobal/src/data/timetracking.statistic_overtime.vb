' Builds per-employee yearly overtime statistics: a balance at the end of each month plus the
' movement within each month, and also a grand-total row for sick statistics. Each fill method
' first loads the matching employees, then computes the month figures for every employee and
' returns one cls_statistic_overtime per employee. pusf_fill_statistic_overtime asks
' timetracking_functions for the balance at each month end and derives the monthly changes by
' subtraction. pusf_fill_statistic_overtime2 works the other way: it sums each month's movement
' from the database, can correct it with overtime ledger bookings, and then chains the balances
' forward from an opening value. Its two private helpers supply those month sums and the opening
' value, and both turn any failure into zero.
Option Strict Off
Imports ixledor.database
Imports ixledor.[global].variables
Imports System.Data.SqlClient
Imports ixledor.global.data.staff

Namespace data
Partial Public Class timetracking

    Partial Public Class statistic_sick

        ''' <summary>
        ''' Adds up every monthly sick figure across all rows into one total row labelled "Gesamt: ";
        ''' the month setters keep Summary the sum of the months. Nothing in the input list is changed.
        ''' </summary>
        Public Shared Function pusf_load_statistic_sick_summary(ByVal lst_statistic_sick As List(Of statistic_sick))
            ' The label is assigned only inside the loop, so an empty list gives back one row
            ' without the "Gesamt: " label, holding only the starting values of a new instance.
            Try
                Dim ss As New statistic_sick
                For Each item In lst_statistic_sick
                    ss.Employee_name = "Gesamt: "
                    With ss
                        ' Each month is accumulated on its own; for two rows with January 3 and 5,
                        ' the total row ends with January 8.
                        .January += item.January
                        .February += item.February
                        .March += item.March
                        .April += item.April
                        .May += item.May
                        ' The sick class uses Juni for the sixth month, unlike June on
                        ' cls_statistic_overtime below, so code that works on both classes must
                        ' use each name as it stands.
                        .Juni += item.Juni
                        .July += item.July
                        .August += item.August
                        .September += item.September
                        .October += item.October
                        .November += item.November
                        .December += item.December
                    End With
                Next
                ' The total is wrapped in a one-element list so callers can handle it like the
                ' per-employee list; with no declared return type and Option Strict Off, the
                ' function hands it back as Object.
                Dim lst_summary As New List(Of statistic_sick) From {ss}
                Return lst_summary
            Catch ex As Exception
                Throw ex
            End Try

        End Function
    End Class
    Partial Public Class cls_statistic_overtime

        ''' <summary>
        ''' Parameterless constructor; both fill methods create instances with it and then set the
        ''' figures through their With blocks.
        ''' </summary>
        Sub New()

        End Sub

        ''' <summary>
        ''' Identity fields below are copied from the employee record by both fill methods, so a row
        ''' can be traced back to its employee.
        ''' </summary>
        Public Property Id_employee As Guid
            Get
                Return _id_employee
            End Get
            Set(value As Guid)
                _id_employee = value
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
        ''' <summary>
        ''' Built as surname, comma, space, first name; Name X and Firstname Y give "X, Y".
        ''' </summary>
        Public Property Employee_name As String
            Get
                Return _employee_name
            End Get
            Set(value As String)
                _employee_name = value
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
        ''' Opening balance of the year. The first fill method sets it to the balance up to the
        ''' first day of the year. The second sets it to the lzk value of the earliest month stored
        ''' for that year.
        ''' </summary>
        Public Property Start_of_year As Decimal
            Get
                Return _start_of_year
            End Get
            Set(value As Decimal)
                _start_of_year = value
            End Set
        End Property
        ''' <summary>
        ''' The _change properties hold the movement within a month, and the plain month properties
        ''' hold the running balance at that month's end; both fill methods keep Month = previous
        ''' month (or Start_of_year for January) + Month_change.
        ''' </summary>
        Public Property January_change As Decimal
            Get
                Return _january_change
            End Get
            Set(value As Decimal)
                _january_change = value
            End Set
        End Property
        ''' <summary>
        ''' Balance at the last day of January; with Start_of_year 10 and January_change 2 it is 12.
        ''' </summary>
        Public Property January As Decimal
            Get
                Return _january
            End Get
            Set(value As Decimal)
                _january = value
            End Set
        End Property
        Public Property February_change As Decimal
            Get
                Return _february_change
            End Get
            Set(value As Decimal)
                _february_change = value
            End Set
        End Property
        Public Property February As Decimal
            Get
                Return _february
            End Get
            Set(value As Decimal)
                _february = value
            End Set
        End Property
        Public Property March_change As Decimal
            Get
                Return _march_change
            End Get
            Set(value As Decimal)
                _march_change = value
            End Set
        End Property
        Public Property March As Decimal
            Get
                Return _march
            End Get
            Set(value As Decimal)
                _march = value
            End Set
        End Property
        Public Property April_change As Decimal
            Get
                Return _april_change
            End Get
            Set(value As Decimal)
                _april_change = value
            End Set
        End Property
        Public Property April As Decimal
            Get
                Return _april
            End Get
            Set(value As Decimal)
                _april = value
            End Set
        End Property
        Public Property May_change As Decimal
            Get
                Return _may_change
            End Get
            Set(value As Decimal)
                _may_change = value
            End Set
        End Property
        Public Property May As Decimal
            Get
                Return _may
            End Get
            Set(value As Decimal)
                _may = value
            End Set
        End Property
        Public Property June_change As Decimal
            Get
                Return _june_change
            End Get
            Set(value As Decimal)
                _june_change = value
            End Set
        End Property
        Public Property June As Decimal
            Get
                Return _june
            End Get
            Set(value As Decimal)
                _june = value
            End Set
        End Property
        Public Property July_change As Decimal
            Get
                Return _july_change
            End Get
            Set(value As Decimal)
                _july_change = value
            End Set
        End Property
        Public Property July As Decimal
            Get
                Return _july
            End Get
            Set(value As Decimal)
                _july = value
            End Set
        End Property
        Public Property August_change As Decimal
            Get
                Return _august_change
            End Get
            Set(value As Decimal)
                _august_change = value
            End Set
        End Property
        Public Property August As Decimal
            Get
                Return _august
            End Get
            Set(value As Decimal)
                _august = value
            End Set
        End Property
        Public Property September_change As Decimal
            Get
                Return _september_change
            End Get
            Set(value As Decimal)
                _september_change = value
            End Set
        End Property
        Public Property September As Decimal
            Get
                Return _september
            End Get
            Set(value As Decimal)
                _september = value
            End Set
        End Property
        Public Property October_change As Decimal
            Get
                Return _october_change
            End Get
            Set(value As Decimal)
                _october_change = value
            End Set
        End Property
        Public Property October As Decimal
            Get
                Return _october
            End Get
            Set(value As Decimal)
                _october = value
            End Set
        End Property
        Public Property November_change As Decimal
            Get
                Return _november_change
            End Get
            Set(value As Decimal)
                _november_change = value
            End Set
        End Property
        Public Property November As Decimal
            Get
                Return _november
            End Get
            Set(value As Decimal)
                _november = value
            End Set
        End Property
        Public Property December_change As Decimal
            Get
                Return _december_change
            End Get
            Set(value As Decimal)
                _december_change = value
            End Set
        End Property
        Public Property December As Decimal
            Get
                Return _december
            End Get
            Set(value As Decimal)
                _december = value
            End Set
        End Property

        ''' <summary>
        ''' Backing fields; month balances and month changes are kept apart so either side can be
        ''' filled first and the other derived from it.
        ''' </summary>
        Private _id_employee As Guid
        Private _employee_number As Integer
        Private _employee_name As String
        Private _employee_shiftshedule_group_name As String
        Private _employee_shiftshedule_group_number As Integer
        Private _employee_shiftshedule_group_id As Guid
        Private _start_of_year As Decimal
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
        Private _january_change As Decimal
        Private _february_change As Decimal
        Private _march_change As Decimal
        Private _april_change As Decimal
        Private _may_change As Decimal
        Private _june_change As Decimal
        Private _july_change As Decimal
        Private _august_change As Decimal
        Private _september_change As Decimal
        Private _october_change As Decimal
        Private _november_change As Decimal
        Private _december_change As Decimal

        ''' <summary>
        ''' Returns one row per employee from tbl_md_employee who is not flagged inactive and is
        ''' marked for the overtime statistic, optionally narrowed to one employee. Balances come
        ''' from thirteen calls to pusf_get_current_overtime_to_enddate, and the changes are derived
        ''' from them.
        ''' </summary>
        Shared Function pusf_fill_statistic_overtime(ByVal idClient As Guid, ByVal idLocation As Guid, ByVal year As Integer, ByVal idEmployee As Guid, ByVal cls_timecalc_config As cls_timecalculation_configuration) As List(Of cls_statistic_overtime)
            Try
                ' A single entry naming the Name column, passed to pus_fill_class alongside the
                ' filters.
                Dim list_item_value As New List(Of cls_item_value)
                list_item_value.Add(New cls_item_value With {
                                    .item = "Name"
                                    })
                Dim filter_value As New List(Of cls_item_value)
                filter_value.Clear()
                ' The filter requires inactive to differ from 1 rather than equal 0, so rows whose
                ' flag holds any other value still pass.
                filter_value.Add(New cls_item_value With {
                                    .item = "inactive",
                                    .value = 1,
                                    .Operator = cls_item_value.Operator_Type.notequal
                                    })
                filter_value.Add(New cls_item_value With {
                                    .item = "statistic_overtime",
                                    .value = True
                                    })
                ' Guid.Empty means all employees; any other id narrows the list to that employee,
                ' who must still pass the other two filters.
                If Not idEmployee = Guid.Empty Then
                    filter_value.Add(New cls_item_value With {
                                    .item = "id",
                                    .value = idEmployee
                                    })
                End If
                Dim lst_employee As New List(Of cls_employee)
                ' The employee list is filled in place and read in the loop below; the Nothing
                ' slots and the final True are passed through as given.
                cls_database_global.pus_fill_class(lst_employee, "tbl_md_employee", Nothing, filter_value, list_item_value, Nothing, True)
                ' First day of the year, parsed from a day.month.year string; used as the end date
                ' for the opening balance.
                Dim date_start_to As Date = CDate("01.01." & year.ToString)

                ' Each month end is the first of that month plus one month minus one day, so the
                ' sixth one is the last day of June and the second one falls on 28 or 29 February
                ' depending on the year.
                Dim date_end_to_01_month As Date = CDate("01.01." & year.ToString).AddMonths(1).AddDays(-1)
                Dim date_end_to_02_month As Date = CDate("01.02." & year.ToString).AddMonths(1).AddDays(-1)
                Dim date_end_to_03_month As Date = CDate("01.03." & year.ToString).AddMonths(1).AddDays(-1)
                Dim date_end_to_04_month As Date = CDate("01.04." & year.ToString).AddMonths(1).AddDays(-1)
                Dim date_end_to_05_month As Date = CDate("01.05." & year.ToString).AddMonths(1).AddDays(-1)
                Dim date_end_to_06_month As Date = CDate("01.06." & year.ToString).AddMonths(1).AddDays(-1)
                Dim date_end_to_07_month As Date = CDate("01.07." & year.ToString).AddMonths(1).AddDays(-1)
                Dim date_end_to_08_month As Date = CDate("01.08." & year.ToString).AddMonths(1).AddDays(-1)
                Dim date_end_to_09_month As Date = CDate("01.09." & year.ToString).AddMonths(1).AddDays(-1)
                Dim date_end_to_10_month As Date = CDate("01.10." & year.ToString).AddMonths(1).AddDays(-1)
                Dim date_end_to_11_month As Date = CDate("01.11." & year.ToString).AddMonths(1).AddDays(-1)
                Dim date_end_to_12_month As Date = CDate("01.12." & year.ToString).AddMonths(1).AddDays(-1)


                Dim lst As New List(Of cls_statistic_overtime)
                For Each employee In lst_employee
                    Dim c_statistic_overtime As New cls_statistic_overtime
                    With c_statistic_overtime
                        .Id_employee = employee.id
                        .Employee_number = employee.Number
                        .Employee_name = employee.Name & ", " & employee.Firstname
                        ' Each employee costs thirteen balance lookups: one up to the first day of
                        ' the year, then one up to each month end.
                        .Start_of_year = timetracking_functions.pusf_get_current_overtime_to_enddate(employee.id, date_start_to, cls_timecalc_config)
                        .January = timetracking_functions.pusf_get_current_overtime_to_enddate(employee.id, date_end_to_01_month, cls_timecalc_config)
                        .February = timetracking_functions.pusf_get_current_overtime_to_enddate(employee.id, date_end_to_02_month, cls_timecalc_config)
                        .March = timetracking_functions.pusf_get_current_overtime_to_enddate(employee.id, date_end_to_03_month, cls_timecalc_config)
                        .April = timetracking_functions.pusf_get_current_overtime_to_enddate(employee.id, date_end_to_04_month, cls_timecalc_config)
                        .May = timetracking_functions.pusf_get_current_overtime_to_enddate(employee.id, date_end_to_05_month, cls_timecalc_config)
                        .June = timetracking_functions.pusf_get_current_overtime_to_enddate(employee.id, date_end_to_06_month, cls_timecalc_config)
                        .July = timetracking_functions.pusf_get_current_overtime_to_enddate(employee.id, date_end_to_07_month, cls_timecalc_config)
                        .August = timetracking_functions.pusf_get_current_overtime_to_enddate(employee.id, date_end_to_08_month, cls_timecalc_config)
                        .September = timetracking_functions.pusf_get_current_overtime_to_enddate(employee.id, date_end_to_09_month, cls_timecalc_config)
                        .October = timetracking_functions.pusf_get_current_overtime_to_enddate(employee.id, date_end_to_10_month, cls_timecalc_config)
                        .November = timetracking_functions.pusf_get_current_overtime_to_enddate(employee.id, date_end_to_11_month, cls_timecalc_config)
                        .December = timetracking_functions.pusf_get_current_overtime_to_enddate(employee.id, date_end_to_12_month, cls_timecalc_config)

                        ' Changes are differences of consecutive balances, with January measured
                        ' against the opening balance; for Start_of_year 5, January 8 and February
                        ' 6 this gives January_change 3 and February_change -2.
                        .January_change = .January - .Start_of_year
                        .February_change = .February - .January
                        .March_change = .March - .February
                        .April_change = .April - .March
                        .May_change = .May - .April
                        .June_change = .June - .May
                        .July_change = .July - .June
                        .August_change = .August - .July
                        .September_change = .September - .August
                        .October_change = .October - .September
                        .November_change = .November - .October
                        .December_change = .December - .November
                    End With
                    lst.Add(c_statistic_overtime)
                Next
                Return lst
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Produces the same row shape as pusf_fill_statistic_overtime, but it sums month changes
        ''' from bookings and chains the balances forward. With _with_report set and a non-empty
        ''' _id_report, only employees linked to that report are included; _overtime adds a
        ''' per-month correction from tbl_td_overtime.
        ''' </summary>
        Shared Function pusf_fill_statistic_overtime2(ByVal idClient As Guid, ByVal idLocation As Guid, ByVal year As Integer, ByVal idEmployee As Guid, ByVal cls_timecalc_config As cls_timecalculation_configuration, Optional _with_report As Boolean = False, Optional _id_report As Guid = Nothing, Optional _overtime As Boolean = False) As List(Of cls_statistic_overtime)
            Try
                Dim cmd As New SqlCommand
                Dim sql As String
                ' _id_report = Nothing compares against Guid.Empty, so asking for a report without
                ' an id falls back to the plain employee query.
                If Not _with_report Or (_with_report AndAlso _id_report = Nothing) Then
                    ' An employee counts for the year if they entered in or before it, are not
                    ' inactive, and either left in or after that year or have no exit date; an
                    ' exit in the previous year excludes them.
                    sql = "SELECT * FROM tbl_md_employee
                        WHERE ((YEAR(entry_date) <= @year) AND (YEAR(exit_date) >= @year) AND (inactive = 0) OR
                            (YEAR(entry_date) <= @year) AND (exit_date IS NULL) AND (inactive = 0))"
                    ' The whole OR condition sits inside one pair of parentheses, so the appended
                    ' id filter restricts both branches.
                    If Not idEmployee = Guid.Empty Then
                        sql = sql & " AND (ID = @IdEmployee)"
                        cmd.Parameters.AddWithValue("@IdEmployee", idEmployee)
                    End If
                    cmd.CommandText = sql
                    ' @year is added after the optional @IdEmployee; SqlClient binds parameters by
                    ' name, so the order of the Add calls does not matter.
                    cmd.Parameters.AddWithValue("@year", year)
                Else
                    ' Same year rule, with the report condition repeated inside both OR branches
                    ' so it binds to each of them.
                    sql = "SELECT tbl_md_employee.* 
                        FROM tbl_md_employee INNER JOIN tbl_md_employee_reports 
                        ON tbl_md_employee.id = tbl_md_employee_reports.id_employee
                        WHERE ((YEAR(tbl_md_employee.entry_date) <= @year) AND (YEAR(tbl_md_employee.exit_date) >= @year) AND (tbl_md_employee.inactive = 0) AND (tbl_md_employee_reports.id_report = @id_report) OR
                            (YEAR(tbl_md_employee.entry_date) <= @year) AND (tbl_md_employee.exit_date IS NULL) AND (tbl_md_employee.inactive = 0) AND (tbl_md_employee_reports.id_report = @id_report))"
                    If Not idEmployee = Guid.Empty Then
                        sql = sql & " AND (tbl_md_employee.ID = @IdEmployee)"
                        cmd.Parameters.AddWithValue("@IdEmployee", idEmployee)
                    End If
                    cmd.CommandText = sql
                    cmd.Parameters.AddWithValue("@year", year)
                    ' This branch is reached only with a non-empty report id, so @id_report always
                    ' carries a real value here.
                    cmd.Parameters.AddWithValue("@id_report", _id_report)
                End If

                Dim lst_employee As New List(Of cls_employee)
                ' The command carries only text and parameters and is handed to
                ' cls_database_global to fill the employee list.
                cls_database_global.pus_fill_class(lst_employee, cmd, True)
                Dim date_start_to As Date = CDate("01.01." & year.ToString)

                Dim date_end_to_01_month As Date = CDate("01.01." & year.ToString).AddMonths(1).AddDays(-1)
                Dim date_end_to_02_month As Date = CDate("01.02." & year.ToString).AddMonths(1).AddDays(-1)
                Dim date_end_to_03_month As Date = CDate("01.03." & year.ToString).AddMonths(1).AddDays(-1)
                Dim date_end_to_04_month As Date = CDate("01.04." & year.ToString).AddMonths(1).AddDays(-1)
                Dim date_end_to_05_month As Date = CDate("01.05." & year.ToString).AddMonths(1).AddDays(-1)
                Dim date_end_to_06_month As Date = CDate("01.06." & year.ToString).AddMonths(1).AddDays(-1)
                Dim date_end_to_07_month As Date = CDate("01.07." & year.ToString).AddMonths(1).AddDays(-1)
                Dim date_end_to_08_month As Date = CDate("01.08." & year.ToString).AddMonths(1).AddDays(-1)
                Dim date_end_to_09_month As Date = CDate("01.09." & year.ToString).AddMonths(1).AddDays(-1)
                Dim date_end_to_10_month As Date = CDate("01.10." & year.ToString).AddMonths(1).AddDays(-1)
                Dim date_end_to_11_month As Date = CDate("01.11." & year.ToString).AddMonths(1).AddDays(-1)
                Dim date_end_to_12_month As Date = CDate("01.12." & year.ToString).AddMonths(1).AddDays(-1)


                Dim lst As New List(Of cls_statistic_overtime)
                For Each employee In lst_employee
                    Dim c_statistic_overtime As New cls_statistic_overtime
                    With c_statistic_overtime
                        .Id_employee = employee.id
                        .Employee_number = employee.Number
                        .Employee_name = employee.Name & ", " & employee.Firstname
                        ' The opening balance is read from the yearly value table rather than
                        ' computed from bookings.
                        .Start_of_year = prsf_fill_overtime_before(employee.id, year)
                        ' Each month change covers that month from its first to its last day, with
                        ' both ends included by the helper's >= and <= comparisons.
                        .January_change = prsf_fill_overtime_decimal(employee.id, CDate("01.01." & year.ToString), date_end_to_01_month)
                        .February_change = prsf_fill_overtime_decimal(employee.id, CDate("01.02." & year.ToString), date_end_to_02_month)
                        .March_change = prsf_fill_overtime_decimal(employee.id, CDate("01.03." & year.ToString), date_end_to_03_month)
                        .April_change = prsf_fill_overtime_decimal(employee.id, CDate("01.04." & year.ToString), date_end_to_04_month)
                        .May_change = prsf_fill_overtime_decimal(employee.id, CDate("01.05." & year.ToString), date_end_to_05_month)
                        .June_change = prsf_fill_overtime_decimal(employee.id, CDate("01.06." & year.ToString), date_end_to_06_month)
                        .July_change = prsf_fill_overtime_decimal(employee.id, CDate("01.07." & year.ToString), date_end_to_07_month)
                        .August_change = prsf_fill_overtime_decimal(employee.id, CDate("01.08." & year.ToString), date_end_to_08_month)
                        .September_change = prsf_fill_overtime_decimal(employee.id, CDate("01.09." & year.ToString), date_end_to_09_month)
                        .October_change = prsf_fill_overtime_decimal(employee.id, CDate("01.10." & year.ToString), date_end_to_10_month)
                        .November_change = prsf_fill_overtime_decimal(employee.id, CDate("01.11." & year.ToString), date_end_to_11_month)
                        .December_change = prsf_fill_overtime_decimal(employee.id, CDate("01.12." & year.ToString), date_end_to_12_month)

                        ' The correction subtracts the month's sum of Bookingtype 2 ledger entries
                        ' and then adds the sum of Bookingtype 0 entries; a base change of 4 with
                        ' 1.5 of type 2 and 2 of type 0 becomes 4.5.
                        If _overtime Then
                            ' A fresh command replaces the employee query, whose text and
                            ' parameters no longer apply.
                            cmd = New SqlCommand
                            sql = "SELECT SUM(Bookingworth) AS overtime FROM tbl_td_overtime
                                    WHERE (ID_Employee = @id_employee) AND (Bookingtype = 2) 
                                    AND (YEAR(Bookingdate) = @year) AND (MONTH(Bookingdate) = @month)"
                            cmd.CommandText = sql
                            cmd.Parameters.AddWithValue("@id_employee", employee.id)
                            cmd.Parameters.AddWithValue("@year", year)
                            cmd.Parameters.AddWithValue("@month", 1)
                            .January_change = .January_change - cls_database_global.puf_get_scalar(Of Decimal)(cmd)
                            ' Only the @month value changes between executions; the employee and
                            ' year parameters stay bound, so the twelve queries reuse one command.
                            cmd.Parameters("@month").Value = 2
                            .February_change = .February_change - cls_database_global.puf_get_scalar(Of Decimal)(cmd)
                            cmd.Parameters("@month").Value = 3
                            .March_change = .March_change - cls_database_global.puf_get_scalar(Of Decimal)(cmd)
                            cmd.Parameters("@month").Value = 4
                            .April_change = .April_change - cls_database_global.puf_get_scalar(Of Decimal)(cmd)
                            cmd.Parameters("@month").Value = 5
                            .May_change = .May_change - cls_database_global.puf_get_scalar(Of Decimal)(cmd)
                            cmd.Parameters("@month").Value = 6
                            .June_change = .June_change - cls_database_global.puf_get_scalar(Of Decimal)(cmd)
                            cmd.Parameters("@month").Value = 7
                            .July_change = .July_change - cls_database_global.puf_get_scalar(Of Decimal)(cmd)
                            cmd.Parameters("@month").Value = 8
                            .August_change = .August_change - cls_database_global.puf_get_scalar(Of Decimal)(cmd)
                            cmd.Parameters("@month").Value = 9
                            .September_change = .September_change - cls_database_global.puf_get_scalar(Of Decimal)(cmd)
                            cmd.Parameters("@month").Value = 10
                            .October_change = .October_change - cls_database_global.puf_get_scalar(Of Decimal)(cmd)
                            cmd.Parameters("@month").Value = 11
                            .November_change = .November_change - cls_database_global.puf_get_scalar(Of Decimal)(cmd)
                            cmd.Parameters("@month").Value = 12
                            .December_change = .December_change - cls_database_global.puf_get_scalar(Of Decimal)(cmd)

                            ' A new command is needed because the booking type is written into the
                            ' SQL text, not passed as a parameter.
                            cmd = New SqlCommand
                            sql = "SELECT SUM(Bookingworth) AS overtime FROM tbl_td_overtime
                                    WHERE (ID_Employee = @id_employee) AND (Bookingtype = 0) 
                                    AND (YEAR(Bookingdate) = @year) AND (MONTH(Bookingdate) = @month)"
                            cmd.CommandText = sql
                            cmd.Parameters.AddWithValue("@id_employee", employee.id)
                            cmd.Parameters.AddWithValue("@year", year)
                            cmd.Parameters.AddWithValue("@month", 1)
                            .January_change = .January_change + cls_database_global.puf_get_scalar(Of Decimal)(cmd)
                            cmd.Parameters("@month").Value = 2
                            .February_change = .February_change + cls_database_global.puf_get_scalar(Of Decimal)(cmd)
                            cmd.Parameters("@month").Value = 3
                            .March_change = .March_change + cls_database_global.puf_get_scalar(Of Decimal)(cmd)
                            cmd.Parameters("@month").Value = 4
                            .April_change = .April_change + cls_database_global.puf_get_scalar(Of Decimal)(cmd)
                            cmd.Parameters("@month").Value = 5
                            .May_change = .May_change + cls_database_global.puf_get_scalar(Of Decimal)(cmd)
                            cmd.Parameters("@month").Value = 6
                            .June_change = .June_change + cls_database_global.puf_get_scalar(Of Decimal)(cmd)
                            cmd.Parameters("@month").Value = 7
                            .July_change = .July_change + cls_database_global.puf_get_scalar(Of Decimal)(cmd)
                            cmd.Parameters("@month").Value = 8
                            .August_change = .August_change + cls_database_global.puf_get_scalar(Of Decimal)(cmd)
                            cmd.Parameters("@month").Value = 9
                            .September_change = .September_change + cls_database_global.puf_get_scalar(Of Decimal)(cmd)
                            cmd.Parameters("@month").Value = 10
                            .October_change = .October_change + cls_database_global.puf_get_scalar(Of Decimal)(cmd)
                            cmd.Parameters("@month").Value = 11
                            .November_change = .November_change + cls_database_global.puf_get_scalar(Of Decimal)(cmd)
                            cmd.Parameters("@month").Value = 12
                            .December_change = .December_change + cls_database_global.puf_get_scalar(Of Decimal)(cmd)
                        End If

                        ' Balances are chained from the opening value, so each month already
                        ' includes every earlier change; with Start_of_year 10, January_change 2
                        ' and February_change -3, January is 12 and February 9. This must run
                        ' after the optional correction so the balances reflect it.
                        .January = .Start_of_year + .January_change
                        .February = .January + .February_change
                        .March = .February + .March_change
                        .April = .March + .April_change
                        .May = .April + .May_change
                        .June = .May + .June_change
                        .July = .June + .July_change
                        .August = .July + .August_change
                        .September = .August + .September_change
                        .October = .September + .October_change
                        .November = .October + .November_change
                        .December = .November + .December_change
                    End With
                    lst.Add(c_statistic_overtime)
                Next
                ' Rows come back in the order the employee query returned them.
                Return lst
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Sums one employee's overtime movement between two dates, both inclusive;
        ''' pusf_fill_statistic_overtime2 calls it once per month.
        ''' </summary>
        Private Shared Function prsf_fill_overtime_decimal(ByVal guid_employee As Guid, ByVal start_date As Date, ByVal end_date As Date) As Decimal
            Try
                ' The item names match the @ placeholders in either SQL text below, so both
                ' variants share one parameter list.
                Dim list_item_value As New List(Of cls_item_value)
                list_item_value.Clear()
                list_item_value.Add(New cls_item_value With {
                                    .item = "start_date",
                                    .value = start_date
                                    })
                list_item_value.Add(New cls_item_value With {
                                    .item = "end_date",
                                    .value = end_date
                                    })
                list_item_value.Add(New cls_item_value With {
                                    .item = "id_employee",
                                    .value = guid_employee
                                    })
                Dim sql As String
                ' For one configured client name, the movement comes from Bookingtype 0 rows of
                ' the overtime ledger; every other client sums work_overtime_decimal from the time
                ' bookings table.
                If system_config.pcls_credentials.client_name = "Nordwind Handel AG" Then
                    sql = "SELECT SUM(Bookingworth) FROM tbl_td_overtime WHERE ID_Employee = @id_employee AND (Bookingdate >= @start_date AND Bookingdate <= @end_date) AND Bookingtype = 0"
                Else
                    sql = "SELECT SUM(work_overtime_decimal) FROM tbl_td_time_bookings WHERE ID_Employee = @id_employee AND ([Date] >= @start_date AND [Date] <= @end_date)"
                End If
                ' The result is assigned to the function name, so the Catch below only runs if
                ' building the query or fetching the scalar throws.
                prsf_fill_overtime_decimal = cls_database_global.puf_get_scalar(Of Decimal)(sql, list_item_value)
            Catch ex As Exception
                ' Returning Nothing from a Decimal function yields 0, so a failed query looks the
                ' same as a month without overtime.
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Returns the opening overtime balance for one employee and year, used as Start_of_year by
        ''' pusf_fill_statistic_overtime2.
        ''' </summary>
        Private Shared Function prsf_fill_overtime_before(ByVal guid_employee As Guid, ByVal year As Integer) As Decimal
            Try
                Dim list_item_value As New List(Of cls_item_value)
                list_item_value.Clear()
                list_item_value.Add(New cls_item_value With {
                                    .item = "year",
                                    .value = year
                                    })
                list_item_value.Add(New cls_item_value With {
                                    .item = "id_employee",
                                    .value = guid_employee
                                    })
                ' TOP(1) with ORDER BY [month] picks the row of the earliest month stored for that
                ' year, so a year whose first stored month is March still gets a value.
                Dim sql As String = "SELECT TOP(1) lzk FROM tbl_md_employee_yearworth WHERE ID_Employee = @id_employee AND [year] = @year ORDER BY [month]"

                prsf_fill_overtime_before = cls_database_global.puf_get_scalar(Of Decimal)(sql, list_item_value)
            Catch ex As Exception
                ' As in the month helper, any error becomes 0, which then also shifts every
                ' chained month balance by nothing.
                Return Nothing
            End Try
        End Function
    End Class
End Class
End Namespace
