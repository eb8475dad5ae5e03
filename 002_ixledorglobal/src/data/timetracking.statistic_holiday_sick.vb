' Builds yearly holiday and sick-leave statistics per employee, month by month, from SQL Server
' tables for the shift schedule, time bookings and employee master data. Statistic_Holiday sums
' the scheduled holiday for each month of one employee and year, and reads that year's claim and
' carried-over rest from the yearworth table. It can also fold a list of employee rows into one
' "Gesamt: " totals row, and prs_calculate derives total entitlement, used and remaining holiday
' from its fields. statistic_sick first loads a list of employees, either by flags and an optional
' id or by an active-in-year query that can be limited to one report. For each employee it then
' runs the monthly hour, sick-day and workday lookups, and every monthly setter re-sums its
' group's year total. The employee id on a statistic object must be set before its month loader
' runs, because the loader binds it as the query filter.
Imports System.Data.SqlClient

Namespace data
Partial Public Class timetracking

#Region "Statistic"
    Partial Public Class Statistic_Holiday
        ''' <summary>
        ''' Backing fields for the holiday statistic. Claim and rest come from the yearworth row and
        ''' the twelve month fields come from the shift schedule sums. _holiday_summary, _summary
        ''' and _holiday_remaining are only ever written by prs_calculate in this code, so they are
        ''' derived values and not loaded ones.
        ''' </summary>
        Dim _holiday_claim As Decimal
        Dim _holiday_rest As Decimal
        Dim _holiday_summary As Decimal
        ''' <summary>
        ''' Holiday used per month, one field per calendar month from January (1) to December (12),
        ''' each filled with the SUM of the schedule's holiday column for that month.
        ''' </summary>
        Dim _january As Decimal
        Dim _february As Decimal
        Dim _march As Decimal
        Dim _april As Decimal
        Dim _may As Decimal
        Dim _juni As Decimal
        Dim _july As Decimal
        Dim _august As Decimal
        Dim _september As Decimal
        Dim _october As Decimal
        Dim _november As Decimal
        Dim _december As Decimal
        Dim _summary As Decimal
        Dim _holiday_remaining As Decimal

        Private Shared Sub prss_set_monthworths(ByVal stat_holiday As Statistic_Holiday, ByVal year As Integer)
            Try
                ' Only schedule rows whose No_Holiday_Reduction is 0 or NULL count toward the sum.
                ' Example: March rows with holiday 1, 1 and 0.5, plus one row of 1 flagged
                ' No_Holiday_Reduction = 1, give March = 2.5.
                Dim sql As String = "SELECT SUM(holiday) FROM tbl_td_shiftshedule WHERE [id_employee] =  @Param1 AND MONTH(Date) =  @Param2 AND YEAR(Date) =  @Param3 AND (No_Holiday_Reduction = 0 OR No_Holiday_Reduction IS NULL)"
                Using conn As New SqlConnection(variables.cls_database_global.conn_str)
                    Using cmd As New SqlCommand(sql, conn)
                        With cmd.Parameters
                            .AddWithValue("@Param1", stat_holiday.Id_Employee)
                            ' The month is first added as 0 and is overwritten inside the loop
                            ' before every ExecuteScalar, so no query is ever sent with month 0.
                            .AddWithValue("@Param2", 0)
                            .AddWithValue("@Param3", year)
                        End With
                        ' The connection is opened once and shared by all twelve executions. The
                        ' Using blocks close it even when an execution throws.
                        conn.Open()
                        For i = 1 To 12
                            ' The index is positional: Parameters(1) is @Param2, the month,
                            ' because it was the second one added. Reordering the AddWithValue
                            ' calls above would make the loop write the month into the wrong
                            ' parameter.
                            cmd.Parameters(1).Value = i
                            ' SUM returns NULL when no schedule row matches the month, so the
                            ' scalar goes through pusf_check_DBNULL before it becomes a Decimal.
                            Dim _value As Decimal = functions.pusf_check_DBNULL(cmd.ExecuteScalar)
                            With stat_holiday
                                ' The Select maps the loop counter to a month property: 1 is
                                ' January and 12 is December. No other values occur because the
                                ' loop runs only from 1 to 12.
                                Select Case i
                                    Case 1
                                        .January = _value
                                    Case 2
                                        .February = _value
                                    Case 3
                                        .March = _value
                                    Case 4
                                        .April = _value
                                    Case 5
                                        .May = _value
                                    Case 6
                                        .Juni = _value
                                    Case 7
                                        .July = _value
                                    Case 8
                                        .August = _value
                                    Case 9
                                        .September = _value
                                    Case 10
                                        .October = _value
                                    Case 11
                                        .November = _value
                                    Case 12
                                        .December = _value
                                End Select
                            End With
                        Next
                    End Using
                End Using
            Catch ex As Exception
                Throw ex
            Finally
            End Try
        End Sub

        ''' <summary>
        ''' Loads the holiday claim and the carried-over rest for one employee and year from
        ''' tbl_md_employee_yearworth. It reads the row with the lowest month present for that year.
        ''' The filter list is built in stages, so the month filter is only added after the
        ''' aggregate has been computed over the unfiltered year rows.
        ''' </summary>
        Private Shared Sub prss_set_yearworths(ByVal stat_holiday As Statistic_Holiday, ByVal year As Integer)
            Try
                Dim lst_id_fiter As New List(Of database.cls_item_value)
                Dim str_month As Integer
                lst_id_fiter.Add(New database.cls_item_value With {.item = "year", .value = year})
                lst_id_fiter.Add(New database.cls_item_value With {.item = "id_employee", .value = stat_holiday.Id_Employee})
                ' Takes the minimum month among this employee's yearworth rows for the year.
                ' Example: if rows exist for months 4 and 9, then month 4 is chosen.
                str_month = variables.cls_database_global.puf_select_aggregate(Of Integer)("month", "tbl_md_employee_yearworth", lst_id_fiter, database.IDatabase.aggregate_type.min)
                ' When the aggregate yields 0, month 1 is used as the lookup month instead of 0.
                If str_month = 0 Then str_month = 1
                ' The month filter is appended last, so the fill below matches on year, employee
                ' and the chosen month together.
                lst_id_fiter.Add(New database.cls_item_value With {.item = "month", .value = str_month})
                Dim klasse As New staff.cls_employee_yearworth
                ' pus_fill_class populates klasse from the yearworth row that matches the three
                ' filters. Its Holiday and Rest_holiday values are then copied into the statistic.
                variables.cls_database_global.pus_fill_class(klasse, "tbl_md_employee_yearworth", Nothing, lst_id_fiter, Nothing, Nothing)
                stat_holiday.Holiday_claim = klasse.Holiday
                stat_holiday.Holiday_rest = klasse.Rest_holiday
            Catch ex As Exception
                Throw ex
            Finally
            End Try
        End Sub

        ''' <summary>
        ''' Folds all rows into one totals row and returns it as a one-item list. Holiday_summary,
        ''' Summary and Holiday_remaining are recalculated from the totals by the setters. With an
        ''' empty input list the single row holds zeros and no name, because the label is only set
        ''' inside the loop.
        ''' </summary>
        Public Shared Function pusf_load_statistic_holiday_summary(ByVal lst_statistic_holiday As List(Of Statistic_Holiday)) As List(Of Statistic_Holiday)
            Try
                Dim stat_holiday As New Statistic_Holiday
                For Each item As Statistic_Holiday In lst_statistic_holiday
                    stat_holiday.Employee_name = "Gesamt: "
                    With stat_holiday
                        .January += item.January
                        .February += item.February
                        .March += item.March
                        .April += item.April
                        .May += item.May
                        .Juni += item.Juni
                        .July += item.July
                        .August += item.August
                        .September += item.September
                        .October += item.October
                        .November += item.November
                        .December += item.December
                        .Holiday_claim += item.Holiday_claim
                        .Holiday_remaining += item.Holiday_remaining
                        .Holiday_rest += item.Holiday_rest
                    End With
                Next
                Return New List(Of Statistic_Holiday) From {stat_holiday}
            Catch ex As Exception
                Throw ex
            Finally
            End Try
        End Function
        ''' <summary>
        ''' Folds the rows in the same way as pusf_load_statistic_holiday_summary, but returns the
        ''' single totals object itself instead of wrapping it in a list. With an empty list the
        ''' result keeps all-zero values and has no Employee_name.
        ''' </summary>
        Public Shared Function pusf_load_statistic_holiday_only_summary(ByVal lst_statistic_holiday As List(Of Statistic_Holiday)) As Statistic_Holiday
            Try
                Dim stat_holiday As New Statistic_Holiday
                For Each item As Statistic_Holiday In lst_statistic_holiday
                    ' The label is reassigned on every pass and has no effect on the sums. It is
                    ' only missing when the loop never runs.
                    stat_holiday.Employee_name = "Gesamt: "
                    With stat_holiday
                        .January += item.January
                        .February += item.February
                        .March += item.March
                        .April += item.April
                        .May += item.May
                        .Juni += item.Juni
                        .July += item.July
                        .August += item.August
                        .September += item.September
                        .October += item.October
                        .November += item.November
                        .December += item.December
                        .Holiday_claim += item.Holiday_claim
                        .Holiday_remaining += item.Holiday_remaining
                        .Holiday_rest += item.Holiday_rest
                    End With
                Next
                Return stat_holiday
            Catch ex As Exception
                Throw ex
            Finally
            End Try
        End Function
        ''' <summary>
        ''' Derives the three dependent values from the stored fields. The total entitlement is
        ''' claim plus rest, used holiday is the sum of the twelve months, and remaining is their
        ''' difference.
        ''' </summary>
        Private Sub prs_calculate()
            Try
                _holiday_summary = _holiday_claim + _holiday_rest
                _summary = _january + _february + _march + _april + _may + _juni + _july + _august + _september + _october + _november + _december
                ' Example: claim 30 plus rest 5 gives 35, and month values that add up to 12 give
                ' _summary 12, so _holiday_remaining is 23. A negative result means that more
                ' holiday was used than the claim and rest together allow.
                _holiday_remaining = _holiday_summary - _summary
            Catch ex As Exception
                Throw ex
            Finally
            End Try
        End Sub
    End Class

    Partial Public Class statistic_sick
        ' These fields hold the values for the public properties.
        Private _id_employee As Guid
        ''' <summary>
        ''' Three parallel groups of twelve monthly values follow, each with its own yearly summary
        ''' field. The groups are sick hours, sick days and workdays, and each group is re-summed by
        ''' its own private calculate method.
        ''' </summary>
        Private _employee_number As Integer
        Private _employee_name As String
        Private _employee_shiftshedule_group_name As String
        Private _employee_shiftshedule_group_number As Integer
        Private _employee_shiftshedule_group_id As Guid
        ''' <summary>
        ''' Sick values per month, taken from the SickHours query, which mixes planned schedule
        ''' values with booked values divided by worktime. _summary holds their yearly total.
        ''' </summary>
        Private _january As Decimal
        Private _february As Decimal
        Private _march As Decimal
        Private _april As Decimal
        Private _may As Decimal
        Private _juni As Decimal
        Private _july As Decimal
        Private _august As Decimal
        Private _september As Decimal
        Private _october As Decimal
        Private _november As Decimal
        Private _december As Decimal
        Private _summary As Decimal
        ''' <summary>
        ''' Number of sick days per month, taken from the SickDays COUNT query. _day_summary holds
        ''' their yearly total.
        ''' </summary>
        Private _day_january As Decimal
        Private _day_february As Decimal
        Private _day_march As Decimal
        Private _day_april As Decimal
        Private _day_may As Decimal
        Private _day_juni As Decimal
        Private _day_july As Decimal
        Private _day_august As Decimal
        Private _day_september As Decimal
        Private _day_october As Decimal
        Private _day_november As Decimal
        Private _day_december As Decimal
        Private _day_summary As Decimal
        ''' <summary>
        ''' Workday count per month, returned by prsf_get_workday_count_of_month. _workday_summary
        ''' holds their yearly total.
        ''' </summary>
        Private _workday_january As Decimal
        Private _workday_february As Decimal
        Private _workday_march As Decimal
        Private _workday_april As Decimal
        Private _workday_may As Decimal
        Private _workday_juni As Decimal
        Private _workday_july As Decimal
        Private _workday_august As Decimal
        Private _workday_september As Decimal
        Private _workday_october As Decimal
        Private _workday_november As Decimal
        Private _workday_december As Decimal
        Private _workday_summary As Decimal

        Public Property Id_employee As Guid
            Get
                Return Me._id_employee
            End Get
            Set(ByVal value As Guid)
                Me._id_employee = value
            End Set
        End Property
        Public Property Employee_number As Integer
            Get
                Return Me._employee_number
            End Get
            Set(ByVal value As Integer)
                Me._employee_number = value
            End Set
        End Property
        Public Property Employee_name As String
            Get
                Return Me._employee_name
            End Get
            Set(ByVal value As String)
                Me._employee_name = value
            End Set
        End Property
        ''' <summary>
        ''' Each month setter of this group calls prs_calculate, so Summary matches the twelve
        ''' months whatever order they are set in. Example: after January is set to 2 and March to
        ''' 3, Summary is 5.
        ''' </summary>
        Public Property January As Decimal
            Get
                Return Me._january
            End Get
            Set(ByVal value As Decimal)
                Me._january = value
                Call prs_calculate()
            End Set
        End Property

        Public Property February As Decimal
            Get
                Return Me._february
            End Get
            Set(ByVal value As Decimal)
                Me._february = value
                Call prs_calculate()
            End Set
        End Property
        Public Property March As Decimal
            Get
                Return Me._march
            End Get
            Set(ByVal value As Decimal)
                Me._march = value
                Call prs_calculate()
            End Set
        End Property
        Public Property April As Decimal
            Get
                Return Me._april
            End Get
            Set(ByVal value As Decimal)
                Me._april = value
                Call prs_calculate()
            End Set
        End Property

        Public Property May As Decimal
            Get
                Return Me._may
            End Get
            Set(ByVal value As Decimal)
                Me._may = value
                Call prs_calculate()
            End Set
        End Property

        Public Property Juni As Decimal
            Get
                Return Me._juni
            End Get
            Set(ByVal value As Decimal)
                Me._juni = value
                Call prs_calculate()
            End Set
        End Property

        Public Property July As Decimal
            Get
                Return Me._july
            End Get
            Set(ByVal value As Decimal)
                Me._july = value
                Call prs_calculate()
            End Set
        End Property

        Public Property August As Decimal
            Get
                Return Me._august
            End Get
            Set(ByVal value As Decimal)
                Me._august = value
                Call prs_calculate()
            End Set
        End Property

        Public Property September As Decimal
            Get
                Return Me._september
            End Get
            Set(ByVal value As Decimal)
                Me._september = value
                Call prs_calculate()
            End Set
        End Property

        Public Property October As Decimal
            Get
                Return Me._october
            End Get
            Set(ByVal value As Decimal)
                Me._october = value
                Call prs_calculate()
            End Set
        End Property

        Public Property November As Decimal
            Get
                Return Me._november
            End Get
            Set(ByVal value As Decimal)
                Me._november = value
                Call prs_calculate()
            End Set
        End Property

        Public Property December As Decimal
            Get
                Return Me._december
            End Get
            Set(ByVal value As Decimal)
                Me._december = value
                Call prs_calculate()
            End Set
        End Property

        ''' <summary>
        ''' A value written here is stored as it is, without any check against the months. It is
        ''' replaced as soon as any month setter runs prs_calculate again.
        ''' </summary>
        Public Property Summary As Decimal
            Get
                Return Me._summary
            End Get
            Set(ByVal value As Decimal)
                Me._summary = value
            End Set
        End Property
        Public Property Employee_shiftshedule_group_name As String
            Get
                Return Me._employee_shiftshedule_group_name
            End Get
            Set(ByVal value As String)
                Me._employee_shiftshedule_group_name = value
            End Set
        End Property

        Public Property Employee_shiftshedule_group_number As Integer
            Get
                Return Me._employee_shiftshedule_group_number
            End Get
            Set(ByVal value As Integer)
                Me._employee_shiftshedule_group_number = value
            End Set
        End Property
        Public Property Employee_shiftshedule_group_id As Guid
            Get
                Return Me._employee_shiftshedule_group_id
            End Get
            Set(ByVal value As Guid)
                Me._employee_shiftshedule_group_id = value
            End Set
        End Property
        ''' <summary>
        ''' Each Day_ month setter re-sums Day_summary through prs_calculate_day, independently of
        ''' the hours group.
        ''' </summary>
        Public Property Day_january As Decimal
            Get
                Return Me._day_january
            End Get
            Set(ByVal value As Decimal)
                Me._day_january = value
                Call prs_calculate_day()

            End Set
        End Property
        Public Property Day_february As Decimal
            Get
                Return Me._day_february
            End Get
            Set(ByVal value As Decimal)
                Me._day_february = value
                Call prs_calculate_day()

            End Set
        End Property

        Public Property Day_march As Decimal
            Get
                Return Me._day_march
            End Get
            Set(ByVal value As Decimal)
                Me._day_march = value
                Call prs_calculate_day()

            End Set
        End Property

        Public Property Day_april As Decimal
            Get
                Return Me._day_april
            End Get
            Set(ByVal value As Decimal)
                Me._day_april = value
                Call prs_calculate_day()

            End Set
        End Property

        Public Property Day_may As Decimal
            Get
                Return Me._day_may
            End Get
            Set(ByVal value As Decimal)
                Me._day_may = value
                Call prs_calculate_day()

            End Set
        End Property

        Public Property Day_juni As Decimal
            Get
                Return Me._day_juni
            End Get
            Set(ByVal value As Decimal)
                Me._day_juni = value
                Call prs_calculate_day()

            End Set
        End Property

        Public Property Day_july As Decimal
            Get
                Return Me._day_july
            End Get
            Set(ByVal value As Decimal)
                Me._day_july = value
                Call prs_calculate_day()

            End Set
        End Property

        Public Property Day_august As Decimal
            Get
                Return Me._day_august
            End Get
            Set(ByVal value As Decimal)
                Me._day_august = value
                Call prs_calculate_day()

            End Set
        End Property

        Public Property Day_september As Decimal
            Get
                Return Me._day_september
            End Get
            Set(ByVal value As Decimal)
                Me._day_september = value
                Call prs_calculate_day()

            End Set
        End Property

        Public Property Day_october As Decimal
            Get
                Return Me._day_october
            End Get
            Set(ByVal value As Decimal)
                Me._day_october = value
                Call prs_calculate_day()
            End Set
        End Property

        Public Property Day_november As Decimal
            Get
                Return Me._day_november
            End Get
            Set(ByVal value As Decimal)
                Me._day_november = value
                Call prs_calculate_day()
            End Set
        End Property

        Public Property Day_december As Decimal
            Get
                Return Me._day_december
            End Get
            Set(ByVal value As Decimal)
                Me._day_december = value
                Call prs_calculate_day()
            End Set
        End Property

        ''' <summary>
        ''' Written directly, this value is kept only until the next Day_ month setter recalculates
        ''' it.
        ''' </summary>
        Public Property Day_summary As Decimal
            Get
                Return Me._day_summary
            End Get
            Set(ByVal value As Decimal)
                Me._day_summary = value
            End Set
        End Property
        ''' <summary>
        ''' Each Workday_ month setter re-sums Workday_summary through prs_calculate_workday.
        ''' </summary>
        Public Property Workday_january As Decimal
            Get
                Return Me._workday_january
            End Get
            Set(ByVal value As Decimal)
                Me._workday_january = value
                Call prs_calculate_workday()
            End Set
        End Property

        Public Property Workday_february As Decimal
            Get
                Return Me._workday_february
            End Get
            Set(ByVal value As Decimal)
                Me._workday_february = value
                Call prs_calculate_workday()
            End Set
        End Property

        Public Property Workday_march As Decimal
            Get
                Return Me._workday_march
            End Get
            Set(ByVal value As Decimal)
                Me._workday_march = value
                Call prs_calculate_workday()
            End Set
        End Property

        Public Property Workday_april As Decimal
            Get
                Return Me._workday_april
            End Get
            Set(ByVal value As Decimal)
                Me._workday_april = value
                Call prs_calculate_workday()
            End Set
        End Property

        Public Property Workday_may As Decimal
            Get
                Return Me._workday_may
            End Get
            Set(ByVal value As Decimal)
                Me._workday_may = value
                Call prs_calculate_workday()
            End Set
        End Property

        Public Property Workday_juni As Decimal
            Get
                Return Me._workday_juni
            End Get
            Set(ByVal value As Decimal)
                Me._workday_juni = value
                Call prs_calculate_workday()
            End Set
        End Property

        Public Property Workday_july As Decimal
            Get
                Return Me._workday_july
            End Get
            Set(ByVal value As Decimal)
                Me._workday_july = value
                Call prs_calculate_workday()
            End Set
        End Property

        Public Property Workday_august As Decimal
            Get
                Return Me._workday_august
            End Get
            Set(ByVal value As Decimal)
                Me._workday_august = value
                Call prs_calculate_workday()
            End Set
        End Property

        Public Property Workday_september As Decimal
            Get
                Return Me._workday_september
            End Get
            Set(ByVal value As Decimal)
                Me._workday_september = value
                Call prs_calculate_workday()
            End Set
        End Property

        Public Property Workday_october As Decimal
            Get
                Return Me._workday_october
            End Get
            Set(ByVal value As Decimal)
                Me._workday_october = value
                Call prs_calculate_workday()
            End Set
        End Property

        Public Property Workday_november As Decimal
            Get
                Return Me._workday_november
            End Get
            Set(ByVal value As Decimal)
                Me._workday_november = value
                Call prs_calculate_workday()
            End Set
        End Property

        Public Property Workday_december As Decimal
            Get
                Return Me._workday_december
            End Get
            Set(ByVal value As Decimal)
                Me._workday_december = value
                Call prs_calculate_workday()
            End Set
        End Property

        ''' <summary>
        ''' Written directly, this value is replaced by the next Workday_ month setter.
        ''' </summary>
        Public Property Workday_summary As Decimal
            Get
                Return Me._workday_summary
            End Get
            Set(ByVal value As Decimal)
                Me._workday_summary = value
            End Set
        End Property

        ''' <summary>
        ''' Adds the twelve month fields together. Decimal addition throws an OverflowException only
        ''' past Decimal's range, and the exception is rethrown to the setter's caller.
        ''' </summary>
        Private Sub prs_calculate()
            Try
                _summary = _january + _february + _march + _april + _may + _juni + _july + _august + _september + _october + _november + _december
            Catch ex As Exception
                Throw ex
            Finally
            End Try
        End Sub
        ''' <summary>
        ''' Same re-summing as prs_calculate, but over the twelve sick-day counts.
        ''' </summary>
        Private Sub prs_calculate_day()
            Try
                _day_summary = _day_january + _day_february + _day_march + _day_april + _day_may + _day_juni + _day_july + _day_august + _day_september + _day_october + _day_november + _day_december
            Catch ex As Exception
                Throw ex
            Finally
            End Try
        End Sub
        ''' <summary>
        ''' Same re-summing again, over the twelve workday counts.
        ''' </summary>
        Private Sub prs_calculate_workday()
            Try
                _workday_summary = _workday_january + _workday_february + _workday_march + _workday_april + _workday_may + _workday_juni + _workday_july + _workday_august + _workday_september + _workday_october + _workday_november + _workday_december
            Catch ex As Exception
                Throw ex
            Finally
            End Try
        End Sub
        ''' <summary>
        ''' Loads the employees selected by filter, then builds one statistic_sick per employee with
        ''' all twelve months filled for the given year. Passing Guid.Empty as idEmployee selects
        ''' every employee that matches the flag filters. Any other id restricts the result to that
        ''' employee, so the list then holds zero or one entry.
        ''' </summary>
        Public Shared Function pusf_load_statistics_sick(ByVal year As Integer, ByVal idEmployee As Guid) As List(Of statistic_sick)
            Try
                Dim lst_column As New List(Of database.cls_item_value)
                lst_column.Add(New database.cls_item_value With {.item = "Name"})
                Dim lst_filter As New List(Of database.cls_item_value)
                lst_filter.Clear()
                ' This filter keeps only employees whose inactive column is not equal to 1.
                lst_filter.Add(New database.cls_item_value With {.item = "inactive", .value = 1, .Operator = database.cls_item_value.Operator_Type.not_equal})
                ' Only employees whose statistic_sick_year flag is set are included.
                lst_filter.Add(New database.cls_item_value With {.item = "statistic_sick_year", .value = True})
                ' The id filter is added only for a non-empty Guid. Guid.Empty therefore means no
                ' restriction on the id.
                If Not idEmployee = Guid.Empty Then
                    lst_filter.Add(New database.cls_item_value With {.item = "id", .value = idEmployee})
                End If
                Dim lst_employees As New List(Of staff.cls_employee)
                ' The column list naming Name is passed together with the filters. The final True
                ' argument is handed on to pus_fill_class as it is.
                variables.cls_database_global.pus_fill_class(lst_employees, "tbl_md_employee", Nothing, lst_filter, lst_column, Nothing, True)
                Dim lst_statistics As New List(Of statistic_sick)
                For Each item As staff.cls_employee In lst_employees
                    Dim klasse As New statistic_sick
                    klasse.Id_employee = item.id
                    ' The display name is built as "Name, Firstname". Example: Name "A" and
                    ' Firstname "B" give "A, B".
                    klasse.Employee_name = item.Name & ", " & item.Firstname
                    klasse.Employee_number = item.Number
                    ' Inside statistic_sick this name resolves to its own private overload, the
                    ' one that takes a statistic_sick, not the Statistic_Holiday method.
                    ' Id_employee is set just before the call because the loader binds it as a
                    ' query parameter.
                    Call prss_set_monthworths(klasse, year)
                    lst_statistics.Add(klasse)
                Next
                Return lst_statistics
            Catch ex As Exception
                Throw ex
            Finally
            End Try
        End Function
        ''' <summary>
        ''' Overload that selects employees who were active during the given year, optionally
        ''' limited to those linked to one report. Calling it with only a year resolves here,
        ''' because the other overload requires idEmployee. The per-employee month loading is the
        ''' same as in the filter-based overload.
        ''' </summary>
        Public Shared Function pusf_load_statistics_sick(ByVal year As Integer, Optional ByVal _with_report As Boolean = False, Optional ByVal _id_report As Guid = Nothing) As List(Of statistic_sick)
            Try
                Dim cmd As New SqlCommand
                Dim str_SQL As String
                ' For a Guid, Nothing is Guid.Empty. So _with_report = True with no report id
                ' falls back to the query without the report join, just as _with_report = False
                ' does.
                If _with_report = False Or (_with_report = True AndAlso _id_report = Nothing) Then

                    ' AND binds before OR, so the WHERE clause has two alternatives: entered by
                    ' the year and left in or after it, or entered by the year and never left.
                    ' Both also require inactive = 0. Example: an employee who left the year
                    ' before is excluded, while one with no exit_date who entered earlier is
                    ' included. A NULL inactive value matches neither alternative.
                    str_SQL = "SELECT * FROM tbl_md_employee
                        WHERE (YEAR(entry_date) <= @year) AND (YEAR(exit_date) >= @year) AND (inactive = 0) OR
                            (YEAR(entry_date) <= @year) AND (exit_date IS NULL) AND (inactive = 0)"
                    cmd.CommandText = str_SQL
                    cmd.Parameters.AddWithValue("@year", year)
                Else

                    ' Same two alternatives as above, each additionally requiring a
                    ' tbl_md_employee_reports row with the given id_report. Because of the inner
                    ' join, an employee is returned once for each matching link row.
                    str_SQL = "SELECT tbl_md_employee.* 
                        FROM tbl_md_employee INNER JOIN tbl_md_employee_reports 
                        ON tbl_md_employee.id = tbl_md_employee_reports.id_employee
                        WHERE (YEAR(tbl_md_employee.entry_date) <= @year) AND (YEAR(tbl_md_employee.exit_date) >= @year) AND (tbl_md_employee.inactive = 0) AND (tbl_md_employee_reports.id_report = @id_report) OR
                            (YEAR(tbl_md_employee.entry_date) <= @year) AND (tbl_md_employee.exit_date IS NULL) AND (tbl_md_employee.inactive = 0) AND (tbl_md_employee_reports.id_report = @id_report)"
                    cmd.CommandText = str_SQL
                    cmd.Parameters.AddWithValue("@year", year)
                    ' @id_report is only added in this branch, because only this query text refers
                    ' to it.
                    cmd.Parameters.AddWithValue("@id_report", _id_report)
                End If
                Dim lst_employees As New List(Of staff.cls_employee)
                ' The prepared command, with its text and parameters, is handed to pus_fill_class,
                ' which fills the employee list from its result.
                variables.cls_database_global.pus_fill_class(lst_employees, cmd, True)

                Dim lst_statistics As New List(Of statistic_sick)
                For Each item As staff.cls_employee In lst_employees
                    Dim klasse As New statistic_sick
                    klasse.Id_employee = item.id
                    klasse.Employee_name = item.Name & ", " & item.Firstname
                    klasse.Employee_number = item.Number
                    ' Each employee gets the full year loaded before it is added, so a failure in
                    ' any month throws out of the whole load and no partial list is returned.
                    Call prss_set_monthworths(klasse, year)
                    lst_statistics.Add(klasse)
                Next
                Return lst_statistics
            Catch ex As Exception
                Throw ex
            Finally
            End Try
        End Function

        ''' <summary>
        ''' Fills all twelve months of one statistic for the given year. It runs a sick-hours scalar
        ''' and a sick-day scalar per month, then asks for the month's workday count. That makes
        ''' three lookups per month and thirty-six per employee.
        ''' </summary>
        Private Shared Sub prss_set_monthworths(ByVal vStatistic_Sick As statistic_sick, ByVal year As Integer)
            Try
                ' For dates from today onward the planned sick value from the shift schedule is
                ' used. For earlier dates the booked sick value is divided by
                ' Worktime_Summary_Decimal, and a NULL or zero divisor is replaced by 1 so the
                ' division cannot fail. Example: booked sick 4 with worktime 8 adds 0.5, and
                ' booked sick 4 with worktime 0 adds 4. An earlier day counts only when a time
                ' booking exists for that employee and date.
                Dim sql_sick_hour As String = "SELECT SUM(CASE WHEN CONVERT(date, GETDATE()) <= tbl_td_shiftshedule.Date THEN tbl_td_shiftshedule.sick else tbl_td_time_bookings.Sick / CASE WHEN tbl_td_time_bookings.Worktime_Summary_Decimal IS NULL THEN 1 ELSE CASE WHEN tbl_td_time_bookings.Worktime_Summary_Decimal = 0 THEN 1 ELSE tbl_td_time_bookings.Worktime_Summary_Decimal END END END) AS SickHours
                        FROM tbl_td_shiftshedule LEFT JOIN tbl_td_time_bookings ON tbl_td_shiftshedule.Date = tbl_td_time_bookings.date AND tbl_td_shiftshedule.ID_Employee = tbl_td_time_bookings.id_employee
                        WHERE tbl_td_shiftshedule.id_employee = @IdEmployee AND MONTH(tbl_td_shiftshedule.Date) = @DateMonth AND YEAR(tbl_td_shiftshedule.Date) = @DateYear AND (tbl_td_shiftshedule.Sick <> 0)"
                ' COUNT skips rows whose CASE value is NULL, so a day is counted only when the
                ' chosen sick value is present. It uses the same today cut-off and the same join
                ' as the hours query, so both figures are taken from the same rows.
                Dim sql_sick_day As String = "SELECT COUNT(CASE WHEN CONVERT(date, GETDATE()) <= tbl_td_shiftshedule.Date THEN tbl_td_shiftshedule.sick else tbl_td_time_bookings.Sick END) AS SickDays
                        FROM tbl_td_shiftshedule LEFT JOIN tbl_td_time_bookings ON tbl_td_shiftshedule.Date = tbl_td_time_bookings.date AND tbl_td_shiftshedule.ID_Employee = tbl_td_time_bookings.id_employee
                        WHERE tbl_td_shiftshedule.id_employee = @IdEmployee AND MONTH(tbl_td_shiftshedule.Date) = @DateMonth AND YEAR(tbl_td_shiftshedule.Date) = @DateYear AND (tbl_td_shiftshedule.Sick <> 0)"
                ' The commands are created without a connection and are executed through
                ' puf_get_scalar. Only their parameters are changed between months.
                Dim cmd_sick_hour As New SqlCommand(sql_sick_hour)
                Dim cmd_sick_day As New SqlCommand(sql_sick_day)

                ' Both commands get identical parameter sets. The month is added as 0 and
                ' overwritten inside the loop before any execution.
                With cmd_sick_hour.Parameters
                    .AddWithValue("@IdEmployee", vStatistic_Sick.Id_employee)
                    .AddWithValue("@DateMonth", 0)
                    .AddWithValue("@DateYear", year)
                End With
                With cmd_sick_day.Parameters
                    .AddWithValue("@IdEmployee", vStatistic_Sick.Id_employee)
                    .AddWithValue("@DateMonth", 0)
                    .AddWithValue("@DateYear", year)
                End With
                For i = 1 To 12
                    ' Parameters are set by name here, so the order in which they were added does
                    ' not matter.
                    cmd_sick_hour.Parameters("@DateMonth").Value = i
                    cmd_sick_day.Parameters("@DateMonth").Value = i
                    ' SUM yields NULL for a month with no matching rows, while COUNT yields 0.
                    ' Both results pass through pusf_check_DBNULL before they are stored as
                    ' Decimal.
                    Dim decSickHours As Decimal = functions.pusf_check_DBNULL(variables.cls_database_global.puf_get_scalar(Of Decimal)(cmd_sick_hour))
                    Dim decSickDays As Decimal = functions.pusf_check_DBNULL(variables.cls_database_global.puf_get_scalar(Of Decimal)(cmd_sick_day))
                    With vStatistic_Sick
                        Select Case i
                            Case 1
                                .January = decSickHours
                                .Day_january = decSickDays
                                ' Setting the three properties for a month re-sums all three
                                ' yearly totals. After case 12 has run, Summary, Day_summary and
                                ' Workday_summary therefore each hold the full-year totals.
                                .Workday_january = cls_shiftshedule_worth_statistics_percent.prsf_get_workday_count_of_month(i, year, vStatistic_Sick.Id_employee)
                            Case 2
                                .February = decSickHours
                                .Day_february = decSickDays
                                .Workday_february = cls_shiftshedule_worth_statistics_percent.prsf_get_workday_count_of_month(i, year, vStatistic_Sick.Id_employee)
                            Case 3
                                .March = decSickHours
                                .Day_march = decSickDays
                                .Workday_march = cls_shiftshedule_worth_statistics_percent.prsf_get_workday_count_of_month(i, year, vStatistic_Sick.Id_employee)
                            Case 4
                                .April = decSickHours
                                .Day_april = decSickDays
                                .Workday_april = cls_shiftshedule_worth_statistics_percent.prsf_get_workday_count_of_month(i, year, vStatistic_Sick.Id_employee)
                            Case 5
                                .May = decSickHours
                                .Day_may = decSickDays
                                .Workday_may = cls_shiftshedule_worth_statistics_percent.prsf_get_workday_count_of_month(i, year, vStatistic_Sick.Id_employee)
                            Case 6
                                .Juni = decSickHours
                                .Day_juni = decSickDays
                                .Workday_juni = cls_shiftshedule_worth_statistics_percent.prsf_get_workday_count_of_month(i, year, vStatistic_Sick.Id_employee)
                            Case 7
                                .July = decSickHours
                                .Day_july = decSickDays
                                .Workday_july = cls_shiftshedule_worth_statistics_percent.prsf_get_workday_count_of_month(i, year, vStatistic_Sick.Id_employee)
                            Case 8
                                .August = decSickHours
                                .Day_august = decSickDays
                                .Workday_august = cls_shiftshedule_worth_statistics_percent.prsf_get_workday_count_of_month(i, year, vStatistic_Sick.Id_employee)
                            Case 9
                                .September = decSickHours
                                .Day_september = decSickDays
                                .Workday_september = cls_shiftshedule_worth_statistics_percent.prsf_get_workday_count_of_month(i, year, vStatistic_Sick.Id_employee)
                            Case 10
                                .October = decSickHours
                                .Day_october = decSickDays
                                .Workday_october = cls_shiftshedule_worth_statistics_percent.prsf_get_workday_count_of_month(i, year, vStatistic_Sick.Id_employee)
                            Case 11
                                .November = decSickHours
                                .Day_november = decSickDays
                                .Workday_november = cls_shiftshedule_worth_statistics_percent.prsf_get_workday_count_of_month(i, year, vStatistic_Sick.Id_employee)
                            Case 12
                                .December = decSickHours
                                .Day_december = decSickDays
                                .Workday_december = cls_shiftshedule_worth_statistics_percent.prsf_get_workday_count_of_month(i, year, vStatistic_Sick.Id_employee)
                        End Select
                    End With
                Next
            Catch ex As Exception
                Throw ex
            Finally
            End Try
        End Sub
    End Class
#End Region

End Class ' Timetracking
End Namespace
