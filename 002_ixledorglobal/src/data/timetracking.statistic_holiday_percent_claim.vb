' Builds report rows for time-tracking statistics and holds the summary figures of a monthly
' time-recording preview. For the holiday-claim statistic, one fill function loads the selected
' employees and computes each monthly vacation count and its percentage of a starting holiday
' value. A summary function then folds those rows into one total row and recomputes the
' percentages from the totals. Confrontation_Shiftworths follows the same load-then-summarise
' pattern, with remaining holiday, overtime and sick figures per employee.
' cls_timerecording_preview keeps its summaries as decimal hours, minutes and a time string; some
' setters keep these forms in step and others do not.
Imports ixledor.database
Imports ixledor.[global].variables


Namespace data
Partial Public Class timetracking

#Region "Standardtime for employee"

    Partial Public Class Statistic_Holiday_Percent_HolidayClaim

        ''' <summary>
        ''' Each month property pairs with a _percent property. The plain value holds the count that
        ''' pusf_get_vacacion_count returns for that month. The _percent value is that count
        ''' expressed against Startworth by prss_get_percent_worth. All are plain pass-throughs to
        ''' backing fields, so setting one never recalculates another.
        ''' </summary>
        Property January As Decimal
            Get
                Return _january
            End Get
            Set(value As Decimal)
                _january = value
            End Set
        End Property

        ''' <summary>
        ''' Written only by prss_get_percent_worth in the fill functions, so changing January
        ''' afterwards leaves this percentage stale.
        ''' </summary>
        Property January_percent As Decimal
            Get
                Return _january_percent
            End Get
            Set(value As Decimal)
                _january_percent = value
            End Set
        End Property

        Property February As Decimal
            Get
                Return _february
            End Get
            Set(value As Decimal)
                _february = value
            End Set
        End Property

        Property February_percent As Decimal
            Get
                Return _february_percent
            End Get
            Set(value As Decimal)
                _february_percent = value
            End Set
        End Property

        Property March As Decimal
            Get
                Return _march
            End Get
            Set(value As Decimal)
                _march = value
            End Set
        End Property

        Property March_percent As Decimal
            Get
                Return _march_percent
            End Get
            Set(value As Decimal)
                _march_percent = value
            End Set
        End Property

        Property April As Decimal
            Get
                Return _april
            End Get
            Set(value As Decimal)
                _april = value
            End Set
        End Property

        Property April_percent As Decimal
            Get
                Return _april_percent
            End Get
            Set(value As Decimal)
                _april_percent = value
            End Set
        End Property

        Property May As Decimal
            Get
                Return _may
            End Get
            Set(value As Decimal)
                _may = value
            End Set
        End Property

        Property May_percent As Decimal
            Get
                Return _may_percent
            End Get
            Set(value As Decimal)
                _may_percent = value
            End Set
        End Property

        Property June As Decimal
            Get
                Return _june
            End Get
            Set(value As Decimal)
                _june = value
            End Set
        End Property

        Property June_percent As Decimal
            Get
                Return _june_percent
            End Get
            Set(value As Decimal)
                _june_percent = value
            End Set
        End Property

        Property July As Decimal
            Get
                Return _july
            End Get
            Set(value As Decimal)
                _july = value
            End Set
        End Property

        Property July_percent As Decimal
            Get
                Return _july_percent
            End Get
            Set(value As Decimal)
                _july_percent = value
            End Set
        End Property

        Property August As Decimal
            Get
                Return _august
            End Get
            Set(value As Decimal)
                _august = value
            End Set
        End Property

        Property August_percent As Decimal
            Get
                Return _august_percent
            End Get
            Set(value As Decimal)
                _august_percent = value
            End Set
        End Property

        Property September As Decimal
            Get
                Return _september
            End Get
            Set(value As Decimal)
                _september = value
            End Set
        End Property

        Property September_percent As Decimal
            Get
                Return _september_percent
            End Get
            Set(value As Decimal)
                _september_percent = value
            End Set
        End Property

        Property October As Decimal
            Get
                Return _october
            End Get
            Set(value As Decimal)
                _october = value
            End Set
        End Property

        Property October_percent As Decimal
            Get
                Return _october_percent
            End Get
            Set(value As Decimal)
                _october_percent = value
            End Set
        End Property

        Property November As Decimal
            Get
                Return _november
            End Get
            Set(value As Decimal)
                _november = value
            End Set
        End Property

        Property November_percent As Decimal
            Get
                Return _november_percent
            End Get
            Set(value As Decimal)
                _november_percent = value
            End Set
        End Property

        Property December As Decimal
            Get
                Return _december
            End Get
            Set(value As Decimal)
                _december = value
            End Set
        End Property

        Property December_percent As Decimal
            Get
                Return _december_percent
            End Get
            Set(value As Decimal)
                _december_percent = value
            End Set
        End Property

        ''' <summary>
        ''' For one employee this is the sum of the twelve monthly counts. In the summary row it is
        ''' the sum of every employee's Summary, which equals the sum of the monthly totals.
        ''' </summary>
        Property Summary As Decimal
            Get
                Return _summary
            End Get
            Set(value As Decimal)
                _summary = value
            End Set
        End Property

        ''' <summary>
        ''' Whole-year vacation measured against Startworth; e.g. Startworth 30 and Summary 24 give
        ''' 80.
        ''' </summary>
        Property Summary_percent As Decimal
            Get
                Return _summary_percent
            End Get
            Set(value As Decimal)
                _summary_percent = value
            End Set
        End Property

        ''' <summary>
        ''' Returns one row per matching employee for the given year, in Name order. Guid.Empty
        ''' selects every employee that is not inactive and has the statistic flag set. Any other id
        ''' narrows the query to that employee, who still has to pass both conditions, so an
        ''' employee without the flag yields an empty list.
        ''' </summary>
        Public Shared Function pusf_Fill_Statistic_Holiday_Percent_HolidayClaim_List(ByVal year As Integer, ByVal idEmployee As Guid) As List(Of timetracking.Statistic_Holiday_Percent_HolidayClaim)
            Try
                ' The employee query orders its result by the Name column.
                Dim lst_sort As New List(Of cls_item_value)
                lst_sort.Add(New cls_item_value With {.item = "Name"})

                Dim lst_where As New List(Of cls_item_value)
                lst_where.Clear()
                ' Both conditions must hold: inactive must differ from 1 and the holiday-claim
                ' statistic flag must be True.
                lst_where.Add(New cls_item_value With {.item = "inactive", .value = 1, .Operator = cls_item_value.Operator_Type.unequal})
                lst_where.Add(New cls_item_value With {.item = "statistic_vacacion_percent_holidayclaim", .value = True})
                If Not idEmployee = Guid.Empty Then
                    lst_where.Add(New cls_item_value With {.item = "id", .value = idEmployee})
                End If

                Dim lst_employee As New List(Of staff.cls_employee)
                ' pus_fill_class loads the matching tbl_md_employee rows into lst_employee. An
                ' empty result skips the loop, and the function returns an empty list.
                cls_database_global.pus_fill_class(lst_employee, "tbl_md_employee", Nothing, lst_where, lst_sort, Nothing, True)

                Dim lst_statistic_holiday As New List(Of Statistic_Holiday_Percent_HolidayClaim)
                ' Each loaded employee produces exactly one row, keeping the database sort order.
                For Each row_employee In lst_employee
                    Dim statistic_holiday As New Statistic_Holiday_Percent_HolidayClaim
                    With statistic_holiday
                        .Id_employee = row_employee.id
                        .Employee_name = row_employee.Name & ", " & row_employee.Firstname
                        .Employee_number = row_employee.Number
                        ' Startworth is the value returned for the last day of the previous year,
                        ' and every percentage in the row is measured against it. Arithmetic binds
                        ' tighter than &, so year - 1 is computed before it is appended to the
                        ' day.month. prefix.
                        .Startworth = timetracking_functions.pusf_get_current_holiday_to_enddate(row_employee.id, CDate("31.12." & year - 1))
                        ' Twelve separate calls each ask for one month's vacation count in the
                        ' selected year; the month number comes first.
                        .January = timetracking_functions.pusf_get_vacacion_count(1, year, row_employee.id)
                        .February = timetracking_functions.pusf_get_vacacion_count(2, year, row_employee.id)
                        .March = timetracking_functions.pusf_get_vacacion_count(3, year, row_employee.id)
                        .April = timetracking_functions.pusf_get_vacacion_count(4, year, row_employee.id)
                        .May = timetracking_functions.pusf_get_vacacion_count(5, year, row_employee.id)
                        .June = timetracking_functions.pusf_get_vacacion_count(6, year, row_employee.id)
                        .July = timetracking_functions.pusf_get_vacacion_count(7, year, row_employee.id)
                        .August = timetracking_functions.pusf_get_vacacion_count(8, year, row_employee.id)
                        .September = timetracking_functions.pusf_get_vacacion_count(9, year, row_employee.id)
                        .October = timetracking_functions.pusf_get_vacacion_count(10, year, row_employee.id)
                        .November = timetracking_functions.pusf_get_vacacion_count(11, year, row_employee.id)
                        .December = timetracking_functions.pusf_get_vacacion_count(12, year, row_employee.id)

                        ' Summary is zero on a freshly created object, so += simply stores the
                        ' sum. E.g. 2 in January, 3 in July and nothing else gives 5.
                        .Summary += (.January + .February + .March + .April + .May + .June + .July + .August + .September + .October + .November + .December)
                        'Prozent berechnen
                        prss_get_percent_worth(.Startworth, .January, .January_percent)
                        ' The percentage calls run only after every monthly value and Summary are
                        ' set, because each call reads them. Passing a property ByRef makes VB
                        ' copy the result back through that property's setter when the call
                        ' returns.
                        prss_get_percent_worth(.Startworth, .February, .February_percent)
                        prss_get_percent_worth(.Startworth, .March, .March_percent)
                        prss_get_percent_worth(.Startworth, .April, .April_percent)
                        prss_get_percent_worth(.Startworth, .May, .May_percent)
                        prss_get_percent_worth(.Startworth, .June, .June_percent)
                        prss_get_percent_worth(.Startworth, .July, .July_percent)
                        prss_get_percent_worth(.Startworth, .August, .August_percent)
                        prss_get_percent_worth(.Startworth, .September, .September_percent)
                        prss_get_percent_worth(.Startworth, .October, .October_percent)
                        prss_get_percent_worth(.Startworth, .November, .November_percent)
                        prss_get_percent_worth(.Startworth, .December, .December_percent)
                        prss_get_percent_worth(.Startworth, .Summary, .Summary_percent)
                    End With

                    ' The row is added even when all counts are zero, so every selected employee
                    ' appears in the report.
                    lst_statistic_holiday.Add(statistic_holiday)
                Next

                Return lst_statistic_holiday
            Catch ex As Exception
                ' A failure in the query or in any helper ends the whole call, and the caller
                ' receives no partial list.
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Folds already-filled employee rows into one total row, returned as a new single-element
        ''' list; the input list is only read. Only raw values are summed. Percentages are
        ''' recomputed from the totals, not averaged from the rows.
        ''' </summary>
        Public Shared Function pusf_Fill_Statistic_Holiday_Percent_HolidayClaim_List_Summary(ByVal lst_statistic_holiday As List(Of timetracking.Statistic_Holiday_Percent_HolidayClaim)) As List(Of timetracking.Statistic_Holiday_Percent_HolidayClaim)
            Try
                Dim row_summary As New Statistic_Holiday_Percent_HolidayClaim
                With row_summary
                    ' An empty input leaves every total at zero, and the zero guard in
                    ' prss_get_percent_worth then sets every percentage to 0.
                    For Each statistic_holiday In lst_statistic_holiday
                        .Startworth += statistic_holiday.Startworth
                        .January += statistic_holiday.January
                        .February += statistic_holiday.February
                        .March += statistic_holiday.March
                        .April += statistic_holiday.April
                        .May += statistic_holiday.May
                        .June += statistic_holiday.June
                        .July += statistic_holiday.July
                        .August += statistic_holiday.August
                        .September += statistic_holiday.September
                        .October += statistic_holiday.October
                        .November += statistic_holiday.November
                        .December += statistic_holiday.December
                        .Summary += statistic_holiday.Summary
                    Next
                    'Prozent berechnen
                    prss_get_percent_worth(.Startworth, .January, .January_percent)
                    ' Example: employee A has Startworth 30 and January 6 (20%), employee B has
                    ' Startworth 20 and January 0 (0%). The totals 50 and 6 give a January_percent
                    ' of 12, not the 10 that averaging the two percentages would give.
                    prss_get_percent_worth(.Startworth, .February, .February_percent)
                    prss_get_percent_worth(.Startworth, .March, .March_percent)
                    prss_get_percent_worth(.Startworth, .April, .April_percent)
                    prss_get_percent_worth(.Startworth, .May, .May_percent)
                    prss_get_percent_worth(.Startworth, .June, .June_percent)
                    prss_get_percent_worth(.Startworth, .July, .July_percent)
                    prss_get_percent_worth(.Startworth, .August, .August_percent)
                    prss_get_percent_worth(.Startworth, .September, .September_percent)
                    prss_get_percent_worth(.Startworth, .October, .October_percent)
                    prss_get_percent_worth(.Startworth, .November, .November_percent)
                    prss_get_percent_worth(.Startworth, .December, .December_percent)
                    prss_get_percent_worth(.Startworth, .Summary, .Summary_percent)
                    ' Only the name carries the total label. Id_employee and Employee_number keep
                    ' their default values in this row.
                    .Employee_name = "Gesamt: "
                End With

                Return New List(Of Statistic_Holiday_Percent_HolidayClaim) From {row_summary}
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Writes worth as a percentage of startWorth into percentWorth. startWorth / 100 is the
        ''' value of one percent, and worth divided by that gives the number of percents. E.g.
        ''' startWorth 25 and worth 5: one percent is 0.25, and 5 / 0.25 = 20. A zero startWorth
        ''' yields 0 instead of a division error. A negative startWorth flips the sign of the
        ''' result.
        ''' </summary>
        Private Shared Sub prss_get_percent_worth(ByVal startWorth As Decimal, ByVal worth As Decimal, ByRef percentWorth As Decimal)
            Try
                If Not startWorth = 0 Then
                    Dim prozwert As Decimal = startWorth / 100
                    percentWorth = worth / prozwert
                Else
                    percentWorth = 0
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
    End Class

    ''' <summary>
    ''' One row of the comparison report: an employee's remaining holiday, overtime and sick
    ''' figures, with display name and shift schedule group.
    ''' </summary>
    Public Class Confrontation_Shiftworths
        Private _id_employee As Guid
        Private _employee_department As String
        Private _employee_number As Integer
        Private _employee_name As String
        ''' <summary>
        ''' Holiday is the remaining entitlement, Overtime the balance up to the end of last month,
        ''' and Sick the year's sick count. The summary row adds up these three fields only.
        ''' </summary>
        Private _holiday As Decimal
        Private _overtime As Decimal
        Private _sick As Decimal

        ''' <summary>
        ''' All fields keep their defaults here: Guid.Empty, Nothing for strings and zero for
        ''' numbers.
        ''' </summary>
        Public Sub New()
        End Sub

        Property Id_employee As Guid
            Get
                Return _id_employee
            End Get
            Set(value As Guid)
                _id_employee = value
            End Set
        End Property

        Property Employee_department As String
            Get
                Return _employee_department
            End Get
            Set(value As String)
                _employee_department = value
            End Set
        End Property

        Property Employee_number As Integer
            Get
                Return _employee_number
            End Get
            Set(value As Integer)
                _employee_number = value
            End Set
        End Property

        Property Employee_name As String
            Get
                Return _employee_name
            End Get
            Set(value As String)
                _employee_name = value
            End Set
        End Property

        Property Holiday As Decimal
            Get
                Return _holiday
            End Get
            Set(value As Decimal)
                _holiday = value
            End Set
        End Property

        Property Overtime As Decimal
            Get
                Return _overtime
            End Get
            Set(value As Decimal)
                _overtime = value
            End Set
        End Property

        Property Sick As Decimal
            Get
                Return _sick
            End Get
            Set(value As Decimal)
                _sick = value
            End Set
        End Property

        ''' <summary>
        ''' Uses the same selection pattern as the holiday statistic but filters on the
        ''' statistic_confrontation flag. The configuration object is passed only to the overtime
        ''' calculation.
        ''' </summary>
        Public Shared Function pusf_Fill_List_Confrontation_Shiftworths(ByVal year As Integer, ByVal idEmployee As Guid, ByVal cls_timecalc_config As timetracking.cls_timecalculation_configuration) As List(Of timetracking.Confrontation_Shiftworths)
            Try
                Dim lst_sort As New List(Of cls_item_value)
                lst_sort.Add(New cls_item_value With {.item = "Name"})

                Dim lst_where As New List(Of cls_item_value)
                lst_where.Clear()
                lst_where.Add(New cls_item_value With {.item = "inactive", .value = 1, .Operator = cls_item_value.Operator_Type.unequal})
                lst_where.Add(New cls_item_value With {.item = "statistic_confrontation", .value = True})
                If Not idEmployee = Guid.Empty Then
                    lst_where.Add(New cls_item_value With {.item = "id", .value = idEmployee})
                End If

                Dim lst_employee As New List(Of staff.cls_employee)
                cls_database_global.pus_fill_class(lst_employee, "tbl_md_employee", Nothing, lst_where, lst_sort, Nothing, True)

                Dim lst_confrontation_shiftworth As New List(Of Confrontation_Shiftworths)
                ' Each employee yields exactly one row, in Name order.
                For Each row_employee In lst_employee
                    Dim confrontation_shiftworth As New Confrontation_Shiftworths

                    Dim row_employee_yearworth As New staff.cls_employee_yearworth
                    ' If pusf_get_yearworth returns Nothing, If() falls back to the freshly
                    ' created instance. That keeps the Holiday line below from reading members of
                    ' Nothing.
                    row_employee_yearworth = If(timetracking_functions.pusf_get_yearworth(year, row_employee.id), row_employee_yearworth)


                    With confrontation_shiftworth
                        .Id_employee = row_employee.id
                        ' The department is the shift schedule group current at Now, not in the
                        ' selected year, so past years show today's group; none without a group.
                        .Employee_department = staff.cls_employee_shiftshedulegroup.pusf_get_current_shiftshedulegroup(row_employee.id, Now)?.Name
                        ' The display name has the form "Name, Firstname (Number)". The number is
                        ' embedded here and also stored separately in Employee_number.
                        .Employee_name = row_employee.Name & ", " & row_employee.Firstname & " (" & row_employee.Number & ")"
                        .Employee_number = row_employee.Number
                        ' Remaining holiday is entitlement plus carried-over holiday minus
                        ' vacation taken in the year, e.g. 25 + 5 - 12 = 18. This call of
                        ' pusf_get_vacacion_count passes only the year and id, not a month.
                        .Holiday = (row_employee_yearworth.Holiday + row_employee_yearworth.Rest_holiday) - timetracking_functions.pusf_get_vacacion_count(year, row_employee.id)
                        ' Day 0 of the current month rolls back to the last day of the previous
                        ' month. Overtime therefore runs up to the end of last month relative to
                        ' today, whatever year was selected.
                        .Overtime = timetracking_functions.pusf_get_current_overtime_to_enddate(row_employee.id, DateSerial(Now.Year, Now.Month, 0), cls_timecalc_config)
                        ' The sick count follows the selected year, unlike Overtime, which follows
                        ' the current date.
                        .Sick = timetracking_functions.pusf_get_sick_count(year, row_employee.id)
                    End With
                    lst_confrontation_shiftworth.Add(confrontation_shiftworth)
                Next

                Return lst_confrontation_shiftworth
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Builds one total row by summing Holiday, Overtime and Sick. Id, department and number
        ''' are not summed and stay at their defaults.
        ''' </summary>
        Public Shared Function pusf_Fill_List_Confrontation_Shiftworths_Summary(ByVal lst_confrontation_shiftworth As List(Of timetracking.Confrontation_Shiftworths)) As List(Of timetracking.Confrontation_Shiftworths)
            Try
                Dim lst_summary As New List(Of Confrontation_Shiftworths)

                Dim row_summary As New Confrontation_Shiftworths
                For Each row In lst_confrontation_shiftworth
                    With row_summary
                        ' The label is assigned inside the loop. An empty input list therefore
                        ' returns one row whose Employee_name is Nothing and whose figures are all
                        ' zero.
                        .Employee_name = "Gesamt"
                        .Holiday += row.Holiday
                        .Overtime += row.Overtime
                        .Sick += row.Sick
                    End With
                Next

                lst_summary.Add(row_summary)

                Return lst_summary
            Catch ex As Exception
                Throw ex
            End Try
        End Function

    End Class

#End Region


    Partial Public Class cls_timerecording_preview

#Region "Attributes"

        ''' <summary>
        ''' Header data of a monthly preview for one employee; Month is held as text while Year is
        ''' numeric.
        ''' </summary>
        Private _id_employee As Guid
        Private _clientname As String
        Private _employee_name As String
        Private _employee_number As String
        Private _month As String
        Private _year As Integer

        ''' <summary>
        ''' These values are carried over from the previous month. Only the lzk carry-over also gets
        ''' a time string, which its property setter produces.
        ''' </summary>
        Private _takeover_lzk_previous_month As Decimal
        Private _takeover_holiday_previous_month As Decimal
        Private _takeover_sick_previous_month As Decimal

        ''' <summary>
        ''' Decimal-hour forms of the summaries. The matching _minute setters overwrite them with
        ''' minutes / 60. Setting them through their own properties never touches the minute or text
        ''' forms.
        ''' </summary>
        Private _target_time_summary_decimal As Decimal
        Private _working_time_summary_decimal As Decimal
        Private _difference_summary_decimal As Decimal

        Private _vacacion_summary_decimal As Decimal
        Private _sick_summary_decimal As Decimal
        Private _extra_free_summary_decimal As Decimal
        Private _holiday_summary_decimal As Decimal

        ''' <summary>
        ''' Text forms, filled by the conversion helpers inside the setters. Those without an
        ''' explicit start value remain Nothing until a setter runs.
        ''' </summary>
        Private _takeover_lzk_previous_month_timeformat As String
        Private _target_time_summary_timeformat As String
        Private _working_time_summary_timeformat As String
        Private _difference_summary_timeformat As String
        Private _vacacion_summary_timeformat As String
        Private _sick_summary_timeformat As String
        Private _extra_free_summary_timeformat As String
        Private _holiday_summary_timeformat As String

        ''' <summary>
        ''' Minute forms. Setting one through its property also refreshes its text form and, when
        ''' nonzero, its decimal form.
        ''' </summary>
        Private _target_time_summary_minute As Integer
        Private _working_time_summary_minute As Integer
        Private _difference_summary_minute As Integer
        Private _vacacion_summary_minute As Integer
        Private _sick_summary_minute As Integer
        Private _extra_free_summary_minute As Integer
        Private _holiday_summary_minute As Integer

        Private _assistance As Boolean

        ''' <summary>
        ''' End-of-month lzk stored in all three forms; the constructor starts them at a consistent
        ''' zero state.
        ''' </summary>
        Private _lzk_end_of_month As Decimal
        Private _lzk_end_of_month_minute As Integer
        Private _lzk_end_of_month_timeformat As String

#End Region

#Region "Properties"
        ''' <summary>
        ''' Starts every lzk form at zero, with "00:00" as text, and creates an empty day list, so
        ''' callers can add days right away.
        ''' </summary>
        Public Sub New()
            _assistance = False 'Standardmäßig wird der Parameter auf False gesetzt damit im Formular die Stundenart Dropdowns auf Disabled gesetzt werden -> Je nach Benutzerrecht wird bestimmt ob die Felder bearbeitet werden können
            _lzk_end_of_month = 0
            _lzk_end_of_month_minute = 0
            _lzk_end_of_month_timeformat = "00:00"
            List_Timerecording_Preview_Day = New List(Of cls_timerecording_preview_day)
        End Sub
        Property ID_Employee As Guid
            Get
                Return _id_employee
            End Get
            Set(ByVal value As Guid)
                _id_employee = value
            End Set
        End Property
        Property Clientname As String
            Get
                Return _clientname
            End Get
            Set(ByVal value As String)
                _clientname = value
            End Set
        End Property
        Property Employee_name As String
            Get
                Return _employee_name
            End Get
            Set(ByVal value As String)
                _employee_name = value
            End Set
        End Property
        Property Employee_number As String
            Get
                Return _employee_number
            End Get
            Set(ByVal value As String)
                _employee_number = value
            End Set
        End Property
        Property Month As String
            Get
                Return _month
            End Get
            Set(ByVal value As String)
                _month = value
            End Set
        End Property
        Property Year As Integer
            Get
                Return _year
            End Get
            Set(ByVal value As Integer)
                _year = value
            End Set
        End Property

        ''' <summary>
        ''' The setter also rebuilds the time string through pusf_convert_decimal_to_timestring, so
        ''' both forms agree when set this way.
        ''' </summary>
        Property Takeover_lzk_previous_month As Decimal
            Get
                Return _takeover_lzk_previous_month
            End Get
            Set(ByVal value As Decimal)
                _takeover_lzk_previous_month = value
                _takeover_lzk_previous_month_timeformat = timetracking_functions.pusf_convert_decimal_to_timestring(value)
            End Set
        End Property
        Property Takeover_holiday_previous_month As Decimal
            Get
                Return _takeover_holiday_previous_month
            End Get
            Set(ByVal value As Decimal)
                _takeover_holiday_previous_month = value
            End Set
        End Property
        Property Takeover_sick_previous_month As Decimal
            Get
                Return _takeover_sick_previous_month
            End Get
            Set(ByVal value As Decimal)
                _takeover_sick_previous_month = value
            End Set
        End Property

        ''' <summary>
        ''' A plain setter, leaving the minute and text forms unchanged. If a caller sets both this
        ''' and Target_time_summary_minute, whichever is set last decides the decimal value.
        ''' </summary>
        Property Target_time_summary As Decimal
            Get
                Return _target_time_summary_decimal
            End Get
            Set(ByVal value As Decimal)
                _target_time_summary_decimal = value
            End Set
        End Property
        Property Working_time_summary As Decimal
            Get
                Return _working_time_summary_decimal
            End Get
            Set(ByVal value As Decimal)
                _working_time_summary_decimal = value
            End Set
        End Property
        Property Difference_summary As Decimal
            Get
                Return _difference_summary_decimal
            End Get
            Set(ByVal value As Decimal)
                _difference_summary_decimal = value
            End Set
        End Property

        Property Vacacion_summary As Decimal
            Get
                Return _vacacion_summary_decimal
            End Get
            Set(ByVal value As Decimal)
                _vacacion_summary_decimal = value
            End Set
        End Property
        Property Sick_summary As Decimal
            Get
                Return _sick_summary_decimal
            End Get
            Set(ByVal value As Decimal)
                _sick_summary_decimal = value
            End Set
        End Property
        Property Extra_free_summary As Decimal
            Get
                Return _extra_free_summary_decimal
            End Get
            Set(ByVal value As Decimal)
                _extra_free_summary_decimal = value
            End Set
        End Property
        Property Holiday_summary As Decimal
            Get
                Return _holiday_summary_decimal
            End Get
            Set(ByVal value As Decimal)
                _holiday_summary_decimal = value
            End Set
        End Property

        ''' <summary>
        ''' Normally written by the Takeover_lzk_previous_month setter. A direct set here replaces
        ''' only the string and is not reflected in the decimal.
        ''' </summary>
        Property Takeover_lzk_previous_month_timeformat As String
            Get
                Return _takeover_lzk_previous_month_timeformat
            End Get
            Set(ByVal value As String)
                _takeover_lzk_previous_month_timeformat = value
            End Set
        End Property

        Property Target_time_summary_timeformat As String
            Get
                Return _target_time_summary_timeformat
            End Get
            Set(ByVal value As String)
                _target_time_summary_timeformat = value
            End Set
        End Property
        Property Working_time_summary_timeformat As String
            Get
                Return _working_time_summary_timeformat
            End Get
            Set(ByVal value As String)
                _working_time_summary_timeformat = value
            End Set
        End Property
        Property Difference_summary_timeformat As String
            Get
                Return _difference_summary_timeformat
            End Get
            Set(ByVal value As String)
                _difference_summary_timeformat = value
            End Set
        End Property

        Property Vacacion_summary_timeformat As String
            Get
                Return _vacacion_summary_timeformat
            End Get
            Set(ByVal value As String)
                _vacacion_summary_timeformat = value
            End Set
        End Property
        Property Sick_summary_timeformat As String
            Get
                Return _sick_summary_timeformat
            End Get
            Set(ByVal value As String)
                _sick_summary_timeformat = value
            End Set
        End Property
        Property Extra_free_summary_timeformat As String
            Get
                Return _extra_free_summary_timeformat
            End Get
            Set(ByVal value As String)
                _extra_free_summary_timeformat = value
            End Set
        End Property
        Property Holiday_summary_timeformat As String
            Get
                Return _holiday_summary_timeformat
            End Get
            Set(ByVal value As String)
                _holiday_summary_timeformat = value
            End Set
        End Property

        ''' <summary>
        ''' Keeps three forms in step: it stores the minutes, converts them to text, and divides by
        ''' 60 for decimal hours, e.g. 90 gives 1.5 and 50 about 0.8333. Zero skips the decimal
        ''' update, so setting 0 after 90 leaves the decimal at 1.5 while the text is rebuilt from
        ''' 0.
        ''' </summary>
        Property Target_time_summary_minute As Integer
            Get
                Return _target_time_summary_minute
            End Get
            Set(ByVal value As Integer)
                _target_time_summary_minute = value
                _target_time_summary_timeformat = timetracking_functions.pusf_convert_minute_to_timestring(value)

                If Not value = 0 Then
                    _target_time_summary_decimal = value / 60
                End If

            End Set
        End Property
        ''' <summary>
        ''' Same three-way update as Target_time_summary_minute, including the skipped decimal
        ''' update when the value is zero.
        ''' </summary>
        Property Working_time_summary_minute As Integer
            Get
                Return _working_time_summary_minute
            End Get
            Set(ByVal value As Integer)
                _working_time_summary_minute = value
                _working_time_summary_timeformat = timetracking_functions.pusf_convert_minute_to_timestring(value)
                If Not value = 0 Then
                    _working_time_summary_decimal = value / 60
                End If
            End Set
        End Property

        ''' <summary>
        ''' The difference can be negative: -30 minutes gives -0.5 hours, and the helper receives
        ''' the signed minutes for the text.
        ''' </summary>
        Property Difference_summary_minute As Integer
            Get
                Return _difference_summary_minute
            End Get
            Set(ByVal value As Integer)
                _difference_summary_minute = value
                _difference_summary_timeformat = timetracking_functions.pusf_convert_minute_to_timestring(value)
                If Not value = 0 Then
                    _difference_summary_decimal = value / 60
                End If
            End Set
        End Property

        ''' <summary>
        ''' Same update pattern. A zero keeps the previous decimal rather than clearing it.
        ''' </summary>
        Property Vacacion_summary_minute As Integer
            Get
                Return _vacacion_summary_minute
            End Get
            Set(ByVal value As Integer)
                _vacacion_summary_minute = value
                _vacacion_summary_timeformat = timetracking_functions.pusf_convert_minute_to_timestring(value)
                If Not value = 0 Then
                    _vacacion_summary_decimal = value / 60
                End If
            End Set
        End Property
        ''' <summary>
        ''' Same update pattern as the other summary minute setters.
        ''' </summary>
        Property Sick_summary_minute As Integer
            Get
                Return _sick_summary_minute
            End Get
            Set(ByVal value As Integer)
                _sick_summary_minute = value
                _sick_summary_timeformat = timetracking_functions.pusf_convert_minute_to_timestring(value)
                If Not value = 0 Then
                    _sick_summary_decimal = value / 60
                End If
            End Set
        End Property

        ''' <summary>
        ''' Same update pattern as the other summary minute setters, including the zero case.
        ''' </summary>
        Property Extra_free_summary_minute As Integer
            Get
                Return _extra_free_summary_minute
            End Get
            Set(ByVal value As Integer)
                _extra_free_summary_minute = value
                _extra_free_summary_timeformat = timetracking_functions.pusf_convert_minute_to_timestring(value)
                If Not value = 0 Then
                    _extra_free_summary_decimal = value / 60
                End If
            End Set
        End Property

        ''' <summary>
        ''' Same update pattern. E.g. 480 minutes gives 8 decimal hours.
        ''' </summary>
        Property Holiday_summary_minute As Integer
            Get
                Return _holiday_summary_minute
            End Get
            Set(ByVal value As Integer)
                _holiday_summary_minute = value
                _holiday_summary_timeformat = timetracking_functions.pusf_convert_minute_to_timestring(value)
                If Not value = 0 Then
                    _holiday_summary_decimal = value / 60
                End If
            End Set
        End Property

        Property Assistance As Boolean
            Get
                Return _assistance
            End Get
            Set(ByVal value As Boolean)
                _assistance = value
            End Set
        End Property

        ''' <summary>
        ''' Setting the decimal directly leaves the minute and text forms as they were.
        ''' </summary>
        Property Lzk_end_of_month As Decimal
            Get
                Return _lzk_end_of_month
            End Get
            Set(ByVal value As Decimal)
                _lzk_end_of_month = value
            End Set
        End Property

        ''' <summary>
        ''' Unlike the summary minute setters, this one always updates the decimal, so 0 resets
        ''' Lzk_end_of_month to 0. E.g. 135 minutes gives 2.25 hours.
        ''' </summary>
        Property Lzk_end_of_month_minute As Integer
            Get
                Return _lzk_end_of_month_minute
            End Get
            Set(ByVal value As Integer)
                _lzk_end_of_month_minute = value
                _lzk_end_of_month_timeformat = timetracking_functions.pusf_convert_minute_to_timestring(value)
                _lzk_end_of_month = value / 60
            End Set
        End Property

        Property Lzk_end_of_month_timeformat As String
            Get
                Return _lzk_end_of_month_timeformat
            End Get
            Set(ByVal value As String)
                _lzk_end_of_month_timeformat = value
            End Set
        End Property


        Private _vacacion_in_month As Decimal
        ''' <summary>
        ''' Here the decimal form drives the other two: its setter derives the minutes and the text
        ''' through the conversion helpers. Setting the minute or text property directly never flows
        ''' back to this value.
        ''' </summary>
        Property Vacacion_in_month As Decimal
            Get
                Return _vacacion_in_month
            End Get
            Set(value As Decimal)
                _vacacion_in_month = value
                _vacacion_in_month_minute = timetracking_functions.pusf_convert_decimal_to_minutes(value)
                _vacacion_in_month_timeformat = timetracking_functions.pusf_convert_decimal_to_timestring(value)
            End Set
        End Property

        Private _vacacion_in_month_minute As Integer
        ''' <summary>
        ''' A plain setter; its value normally comes from the Vacacion_in_month setter.
        ''' </summary>
        Property Vacacion_in_month_minute As Integer
            Get
                Return _vacacion_in_month_minute
            End Get
            Set(value As Integer)
                _vacacion_in_month_minute = value
            End Set
        End Property

        Private _vacacion_in_month_timeformat As String
        ''' <summary>
        ''' A plain setter; its value normally comes from the Vacacion_in_month setter through
        ''' pusf_convert_decimal_to_timestring.
        ''' </summary>
        Property Vacacion_in_month_timeformat As String
            Get
                Return _vacacion_in_month_timeformat
            End Get
            Set(value As String)
                _vacacion_in_month_timeformat = value
            End Set
        End Property

#End Region

    End Class


End Class
End Namespace
