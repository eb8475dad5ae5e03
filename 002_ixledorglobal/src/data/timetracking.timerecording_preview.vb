' Builds a monthly time-recording preview for every employee who has a shift-schedule entry in the
' chosen month. pusf_load_timerecording_preview opens one SqlConnection and passes it to the
' prsf_get_* helpers, which each run one aggregate query and fill the preview's year-to-date and
' monthly totals. It then builds the per-day list with pusf_load_timerecording_preview_day, which
' keeps a running balance starting from the previous month's carry-over.
' prss_get_shiftshedule_worth labels each day with its shift names. For employees whose Assistance
' flag is False, prss_calculate_data works out the month's target time from the work-time
' configuration and holidays.
Imports ixledor.database
Imports ixledor.global.variables

Namespace data
Partial Public Class timetracking

    Partial Class cls_timerecording_preview
        ''' <summary>
        ''' Per-day rows for this preview in booking order, assigned in
        ''' pusf_load_timerecording_preview from pusf_load_timerecording_preview_day; the last row's
        ''' Lzk_month_minute becomes the month-end balance.
        ''' </summary>
        Public List_Timerecording_Preview_Day As List(Of cls_timerecording_preview_day)

#Region "Properties"
        ''' <summary>
        ''' Only the Decimal setter keeps the three sick fields in step: assigning Sick_in_month
        ''' also recomputes Sick_in_month_minute and Sick_in_month_timeformat. prss_calculate_data
        ''' reads the minute field, so the Decimal value must be assigned before that call.
        ''' </summary>
        Private _Sick_in_month As Decimal
        Public Property Sick_in_month As Decimal
            Get
                Return _Sick_in_month
            End Get
            Set(value As Decimal)
                _Sick_in_month = value
                _Sick_in_month_minute = pusf_convert_decimal_to_minutes(value)
                _Sick_in_month_timeformat = pusf_convert_decimal_to_timestring(value)
            End Set
        End Property
        ''' <summary>
        ''' Assigning this property directly changes only the minute value; Sick_in_month and
        ''' Sick_in_month_timeformat keep their old values.
        ''' </summary>
        Private _Sick_in_month_minute As Integer
        Public Property Sick_in_month_minute As Integer
            Get
                Return _Sick_in_month_minute
            End Get
            Set(value As Integer)
                _Sick_in_month_minute = value
            End Set
        End Property
        Private _Sick_in_month_timeformat As String
        Public Property Sick_in_month_timeformat As String
            Get
                Return _Sick_in_month_timeformat
            End Get
            Set(value As String)
                _Sick_in_month_timeformat = value
            End Set
        End Property

        ''' <summary>
        ''' Backing fields for the extra-free total. Like the sick fields, only the Decimal setter
        ''' refreshes the minute and text forms.
        ''' </summary>
        Private _Extra_free_in_month_timeformat As String
        Private _Extra_free_in_month_minute As Integer
        Private _Extra_free_in_month As Decimal
        Public Property Extra_Free_in_month As Decimal
            Get
                Return _Extra_free_in_month
            End Get
            Set(value As Decimal)
                _Extra_free_in_month = value
                _Extra_free_in_month_minute = pusf_convert_decimal_to_minutes(value)
                _Extra_free_in_month_timeformat = pusf_convert_decimal_to_timestring(value)
            End Set
        End Property
        ''' <summary>
        ''' A direct assignment here leaves Extra_Free_in_month and its text form unchanged.
        ''' </summary>
        Public Property Extra_free_in_month_minute As Integer
            Get
                Return _Extra_free_in_month_minute
            End Get
            Set(value As Integer)
                _Extra_free_in_month_minute = value
            End Set
        End Property
        Public Property Extra_free_in_month_timeformat As String
            Get
                Return _Extra_free_in_month_timeformat
            End Get
            Set(value As String)
                _Extra_free_in_month_timeformat = value
            End Set
        End Property


        ''' <summary>
        ''' Backing fields for the month's overtime total. The Decimal setter fills the minute and
        ''' text forms, and prss_calculate_data adds the minute form to the target time.
        ''' </summary>
        Private _overtime_in_month_timeformat As String
        Private _overtime_in_month_minute As Integer
        Private _overtime_in_month As Decimal
        Public Property Overtime_in_month As Decimal
            Get
                Return _overtime_in_month
            End Get
            Set(value As Decimal)
                _overtime_in_month = value
                _overtime_in_month_minute = pusf_convert_decimal_to_minutes(value)
                _overtime_in_month_timeformat = pusf_convert_decimal_to_timestring(value)
            End Set
        End Property
        ''' <summary>
        ''' A direct assignment here changes only the minute value, not Overtime_in_month or its
        ''' text.
        ''' </summary>
        Public Property Overtime_in_month_minute As Integer
            Get
                Return _overtime_in_month_minute
            End Get
            Set(value As Integer)
                _overtime_in_month_minute = value
            End Set
        End Property
        Public Property Overtime_in_month_timeformat As String
            Get
                Return _overtime_in_month_timeformat
            End Get
            Set(value As String)
                _overtime_in_month_timeformat = value
            End Set
        End Property
#End Region

#Region "Functions"
        ''' <summary>
        ''' Returns one preview per distinct employee ID found in tbl_td_shiftshedule for the month,
        ''' in the order the query returns the IDs. Any exception is rethrown after the Finally
        ''' block closes the connection. An empty month gives an empty list.
        ''' </summary>
        Public Shared Function pusf_load_timerecording_preview(month As Integer, year As Integer) As List(Of cls_timerecording_preview)
            Dim conn As New SqlClient.SqlConnection(cls_database_global.conn_str)

            Try
                Dim dt_timerecording As New DataTable
                Dim lst_idEmployee As New List(Of Guid)

                Dim lst_timerecording_preview As New List(Of cls_timerecording_preview)
                Dim timerecording_preview As cls_timerecording_preview
                Dim employee As New staff.cls_employee

                Dim startdate As Date = CDate("01.01." & year)
                ' The date string is day.month.year, so CDate must run under a culture that reads
                ' that order. For month 3 and year 2024 it builds "01.3.2024".
                Dim date_from As Date = CDate("01." & month & "." & year)
                ' Gives the last day of the month: for month 2 of 2024, date_from is 1 Feb and
                ' date_to is 29 Feb.
                Dim date_to As Date = date_from.AddMonths(1).AddDays(-1)

                ' The query matches both bounds inclusively, so every employee with at least one
                ' schedule row on any day of the month is included once because of DISTINCT.
                Dim cmd_timerecording As New SqlClient.SqlCommand("SELECT DISTINCT(ID_Employee) AS ID FROM tbl_td_shiftshedule WHERE Date >= @Param1 AND Date <= @Param2", conn)
                cmd_timerecording.Parameters.AddWithValue("@Param1", date_from)
                cmd_timerecording.Parameters.AddWithValue("@Param2", date_to)
                Dim adp_timerecording As New SqlClient.SqlDataAdapter(cmd_timerecording)

                ' The holiday total depends only on month, year and the logged-in client and
                ' location, so it is computed once and shared by all employees.
                Dim hol_cnt As Decimal = prsf_get_holiday_count(month, year)

                ' The prsf_get_* helpers run their commands on this connection without opening it,
                ' so it has to be open before the employee loop starts.
                If conn.State = ConnectionState.Closed Then conn.Open()
                'load idEmployee which are in the shiftshedule
                adp_timerecording.Fill(dt_timerecording)
                For Each dr As DataRow In dt_timerecording.Rows
                    ' Each ID value is passed through pusf_check_DBNULL and turned into text
                    ' before Guid.Parse. A value that is not a GUID string makes Parse throw,
                    ' which aborts the whole load.
                    lst_idEmployee.Add(Guid.Parse(pusf_check_DBNULL(dr("ID")).ToString))
                Next
                dt_timerecording = Nothing

                'fill class for every employee
                For Each idEmployee As Guid In lst_idEmployee
                    timerecording_preview = New cls_timerecording_preview
                    ' A single cls_employee instance is refilled for each ID. Only values copied
                    ' out of it in the With block stay on the preview.
                    employee.pus_Fill(idEmployee)

                    With timerecording_preview
                        'month and employee parameter
                        .ID_Employee = employee.id
                        .Clientname = system_config.pcls_credentials.client_name
                        .Employee_name = employee.Name & " " & employee.Firstname
                        .Employee_number = employee.Number.ToString
                        .Month = MonthName(month, False)
                        .Year = year
                        ' Assistance decides three things below: whether a carry-over is loaded,
                        ' how the daily running balance accumulates, and whether the month
                        ' summaries are calculated.
                        .Assistance = prsf_get_assistance_state(employee.id, conn)
                        'holiday count
                        .Holiday_summary = hol_cnt

                        'summary fields of the year until current month
                        .Vacacion_summary = prsf_get_holiday_summary_year(month, year, employee.id, conn)
                        ' The year-to-date values come from tbl_td_shiftshedule for months 1
                        ' through the chosen month. The monthly values below come from
                        ' tbl_td_time_bookings.
                        .Sick_summary = prsf_get_sick_summary(month, year, employee.id, conn)

                        'summary fields for current month
                        .Vacacion_in_month = prsf_get_vacacion_summary_month(month, year, employee.id, conn)
                        ' These go through the Decimal setters, which also fill the minute fields
                        ' that prss_calculate_data later subtracts from the target time.
                        .Sick_in_month = prsf_get_sick_summary_month(month, year, employee.id, conn)
                        .Extra_Free_in_month = prsf_get_extra_free_summary_month(month, year, employee.id, conn)

                        'lzk 
                        .Overtime_in_month = prsf_get_lzk_summary_month(month, year, employee.id, conn)
                        ' Previews with Assistance set start their running balance at zero; all
                        ' others continue from the stored total of the previous month.
                        If .Assistance Then
                            .Takeover_lzk_previous_month = 0
                        Else
                            .Takeover_lzk_previous_month = prsf_get_lzk_month_previous(month, year, employee.id, conn)
                        End If

                        'calculate frontend and fill days
                        .List_Timerecording_Preview_Day = pusf_load_timerecording_preview_day(employee.id, date_from, date_to, .Takeover_lzk_previous_month, .Assistance)

                        ' For previews with Assistance set, the target, working and difference
                        ' summary fields are not assigned here.
                        If .Assistance = False Then
                            'calculate summary and difference
                            prss_calculate_data(.List_Timerecording_Preview_Day, timerecording_preview)
                        End If

                        ' The month-end balance is the running balance of the last entry in list
                        ' order. If the employee has no bookings in the month, it is the
                        ' carried-over balance in minutes.
                        .Lzk_end_of_month_minute = If(.List_Timerecording_Preview_Day.Count > 0, .List_Timerecording_Preview_Day(.List_Timerecording_Preview_Day.Count - 1).Lzk_month_minute, .Takeover_lzk_previous_month * 60)
                    End With
                    ' The preview is added after all of its fields are set, so callers get fully
                    ' built items.
                    lst_timerecording_preview.Add(timerecording_preview)
                Next

                Return lst_timerecording_preview
            Catch ex As Exception
                Throw ex
            Finally
                ' Runs on success and on failure, so the connection opened above is closed
                ' whichever way the function exits.
                If conn.State = ConnectionState.Open Then conn.Close()
            End Try
        End Function

        ''' <summary>
        ''' Adds up the Worth of the holidays that fall in the month. A holiday with Worth 0.5
        ''' counts as half a day, so two such holidays give 1.
        ''' </summary>
        Private Shared Function prsf_get_holiday_count(month As Integer, year As Integer) As Decimal
            Try
                Dim worth_sum As Decimal = 0
                Dim date_from As Date = CDate("01." & month & "." & year)
                Dim date_to As Date = date_from.AddMonths(1).AddDays(-1)
                Dim lst_holiday As List(Of cls_regular_holiday)
                ' Holidays are requested for the Bayern entry of Country_States and for the client
                ' and location of the current credentials.
                lst_holiday = cls_regular_holiday.pusf_get_holidays_for_month_from_db(system_config.pcls_credentials.id_client, system_config.pcls_credentials.id_location, month, year, cls_regular_holiday.Country_States.Bayern)

                For Each holiday As cls_regular_holiday In lst_holiday
                    ' Both bounds are inclusive, so only holidays dated from the 1st to the last
                    ' day of the month are summed, whatever the loader returned.
                    If holiday.Holiday_date >= date_from And holiday.Holiday_date <= date_to Then worth_sum += holiday.Worth
                Next

                Return worth_sum
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Reads the Aushilfe column for the employee. The scalar goes through pusf_check_DBNULL
        ''' and is converted implicitly to Boolean.
        ''' </summary>
        Private Shared Function prsf_get_assistance_state(idEmployee As Guid, conn As SqlClient.SqlConnection) As Boolean
            Try
                Dim cmd As New SqlClient.SqlCommand("SELECT Aushilfe FROM tbl_SD_Mitarbeiter WHERE ID = @Param", conn)
                cmd.Parameters.AddWithValue("@Param", idEmployee)

                Return pusf_check_DBNULL(cmd.ExecuteScalar)
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Sums the Holiday column of the employee's time bookings whose Date falls in the given
        ''' month and year.
        ''' </summary>
        Private Shared Function prsf_get_vacacion_summary_month(month As Integer, year As Integer, idEmployee As Guid, conn As SqlClient.SqlConnection) As Decimal
            Try
                Dim vacacion_sum As Decimal

                Dim querystring As String = "SELECT SUM(Holiday) FROM tbl_td_time_bookings WHERE Month(Date) = @Param1 AND Year(Date) = @Param2 AND ID_Employee = @Param3"
                Dim cmd As New SqlClient.SqlCommand(querystring, conn)
                With cmd.Parameters
                    .AddWithValue("@Param1", month)
                    .AddWithValue("@Param2", year)
                    .AddWithValue("@Param3", idEmployee)
                End With

                vacacion_sum = pusf_check_DBNULL(cmd.ExecuteScalar)

                Return vacacion_sum
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        Private Shared Function prsf_get_extra_free_summary_month(month As Integer, year As Integer, idEmployee As Guid, conn As SqlClient.SqlConnection) As Decimal
            Try
                Dim extra_free_sum As Decimal

                ' Free time here is school plus other plus education. In SQL, if any of the three
                ' SUMs is NULL, for example when no rows match, the whole expression is NULL
                ' before pusf_check_DBNULL sees it.
                Dim querystring As String = "SELECT SUM(school) + SUM(other) + SUM(education) FROM tbl_td_time_bookings WHERE Month(Date) = @Param1 AND Year(Date) = @Param2 AND ID_Employee = @Param3"
                Dim cmd As New SqlClient.SqlCommand(querystring, conn)
                With cmd.Parameters
                    .AddWithValue("@Param1", month)
                    .AddWithValue("@Param2", year)
                    .AddWithValue("@Param3", idEmployee)
                End With

                extra_free_sum = pusf_check_DBNULL(cmd.ExecuteScalar)

                Return extra_free_sum
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Sums the employee's sick column over the month's time bookings, matched by Month(Date)
        ''' and Year(Date).
        ''' </summary>
        Private Shared Function prsf_get_sick_summary_month(month As Integer, year As Integer, idEmployee As Guid, conn As SqlClient.SqlConnection) As Decimal
            Try
                Dim sick_sum As Decimal

                Dim querystring As String = "SELECT SUM(sick) FROM tbl_td_time_bookings WHERE Month(Date) = @Param1 AND Year(Date) = @Param2 AND ID_Employee = @Param3"
                Dim cmd As New SqlClient.SqlCommand(querystring, conn)
                With cmd.Parameters
                    .AddWithValue("@Param1", month)
                    .AddWithValue("@Param2", year)
                    .AddWithValue("@Param3", idEmployee)
                End With

                sick_sum = pusf_check_DBNULL(cmd.ExecuteScalar)

                Return sick_sum
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' The overtime sum becomes Overtime_in_month, whose minute form is later added to the
        ''' target time.
        ''' </summary>
        Private Shared Function prsf_get_lzk_summary_month(month As Integer, year As Integer, idEmployee As Guid, conn As SqlClient.SqlConnection) As Decimal
            Try
                Dim lzk_sum As Decimal

                Dim querystring As String = "SELECT SUM(overtime) FROM tbl_td_time_bookings WHERE Month(Date) = @Param1 AND Year(Date) = @Param2 AND ID_Employee = @Param3"
                Dim cmd As New SqlClient.SqlCommand(querystring, conn)
                With cmd.Parameters
                    .AddWithValue("@Param1", month)
                    .AddWithValue("@Param2", year)
                    .AddWithValue("@Param3", idEmployee)
                End With

                lzk_sum = pusf_check_DBNULL(cmd.ExecuteScalar)

                Return lzk_sum
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        Private Shared Function prsf_get_holiday_summary_year(month As Integer, year As Integer, idEmployee As Guid, conn As SqlClient.SqlConnection) As Decimal
            Try
                Dim holiday_sum As Decimal

                ' Month(Date) <= month inside the same year covers January through the chosen
                ' month, so the value is a year-to-date sum.
                Dim querystring As String = "SELECT SUM(Holiday) FROM tbl_td_shiftshedule WHERE Month(Date) <= @Param1 AND Year(Date) = @Param2 AND ID_Employee = @Param3"
                Dim cmd As New SqlClient.SqlCommand(querystring, conn)
                With cmd.Parameters
                    .AddWithValue("@Param1", month)
                    .AddWithValue("@Param2", year)
                    .AddWithValue("@Param3", idEmployee)
                End With

                holiday_sum = pusf_check_DBNULL(cmd.ExecuteScalar)

                Return holiday_sum
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        Private Shared Function prsf_get_sick_summary(month As Integer, year As Integer, id_employee As Guid, conn As SqlClient.SqlConnection) As Decimal
            Try
                Dim sick_sum As Decimal

                Dim querystring As String = "SELECT SUM(Sick) FROM tbl_td_shiftshedule WHERE Month(Date) <= @Param1 AND Year(Date) = @Param2 AND ID_Employee = @Param3"
                Dim cmd As New SqlClient.SqlCommand(querystring, conn)
                With cmd.Parameters
                    .AddWithValue("@Param1", month)
                    .AddWithValue("@Param2", year)
                    .AddWithValue("@Param3", id_employee)
                End With

                sick_sum = pusf_check_DBNULL(cmd.ExecuteScalar)

                Return sick_sum
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Reads LZK_Gesamt from tbl_SD_LZK_Monat for the month before the given one. This becomes
        ''' the starting value of the daily running balance.
        ''' </summary>
        Private Shared Function prsf_get_lzk_month_previous(month As Integer, year As Integer, id_employee As Guid, conn As SqlClient.SqlConnection) As Decimal
            Try
                Dim querystring As String = "SELECT LZK_Gesamt FROM tbl_SD_LZK_Monat WHERE Monat = @Param1 AND Jahr = @Param2 AND ID_tbl_SD_Mitarbeiter = @Param3"
                Dim cmd As New SqlClient.SqlCommand(querystring, conn)

                ' Going back one month crosses the year correctly: for month 1 of 2024, Monat is
                ' 12 and Jahr is 2023.
                Dim today As Date = CDate("01." & month & "." & year).AddMonths(-1)

                With cmd.Parameters
                    .AddWithValue("@Param1", today.Month)
                    .AddWithValue("@Param2", today.Year)
                    .AddWithValue("@Param3", id_employee)
                End With

                Return pusf_check_DBNULL(cmd.ExecuteScalar)
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Creates one preview day per time booking of the employee between dateFrom and dateTo,
        ''' then fills in shift names. lzkMonth is passed by value and serves as the running
        ''' balance, so the caller's carry-over is not changed. The list order decides the balance
        ''' on each row.
        ''' </summary>
        Public Shared Function pusf_load_timerecording_preview_day(idEmployee As Guid, dateFrom As Date, dateTo As Date, lzkMonth As Decimal, assistance As Boolean) As List(Of cls_timerecording_preview_day)
            Try
                Dim lst_timerecording_booking As New List(Of cls_time_booking)
                Dim lst_timerecording_preview_day As New List(Of cls_timerecording_preview_day)
                Dim timerecording_preview_day As cls_timerecording_preview_day

                ' Holds the day's absence minutes, which are subtracted from the planned work
                ' time.
                Dim pause_corrigated As Integer = 0

                'Load Timebookings for day
                'fill class
                Dim lst_orderby_idstring As New List(Of String)
                ' Start_Output and End_Output are passed as the ordering columns, so the running
                ' balance builds up in that booking order.
                lst_orderby_idstring.Add("Start_Output")
                lst_orderby_idstring.Add("End_Output")

                Dim lst_comparing_values As New List(Of cls_item_value)
                ' The three conditions restrict the bookings to this employee and to dates from
                ' dateFrom to dateTo inclusive.
                lst_comparing_values.Add(New cls_item_value With {.item = "ID_Employee", .value = idEmployee})
                lst_comparing_values.Add(New cls_item_value With {.item = "Date", .value = dateFrom, .Operator = cls_item_value.Operator_Type.greaterequal})
                lst_comparing_values.Add(New cls_item_value With {.item = "Date", .value = dateTo, .Operator = cls_item_value.Operator_Type.smallerequal})

                Dim lst_values As New List(Of cls_item_value)
                lst_values.Add(New cls_item_value With {.item = "Date"})

                cls_database_global.pus_fill_class(lst_timerecording_booking, "tbl_td_time_bookings", lst_orderby_idstring, lst_comparing_values, lst_values, Nothing, True)

                For Each timerecording_booking As cls_time_booking In lst_timerecording_booking

                    timerecording_preview_day = New cls_timerecording_preview_day
                    'sum of day corrigated pause
                    pause_corrigated = timerecording_booking.Education_minute + timerecording_booking.Holiday_minute + timerecording_booking.Sick_minute + timerecording_booking.School_minute + timerecording_booking.Other_minute + timerecording_booking.Shorttime_Minute
                    With timerecording_preview_day
                        .ID_Employee = idEmployee

                        'date, day name, start end
                        .Date = timerecording_booking.Date
                        .Day_name = pusf_get_short_dayname(timerecording_booking.Date)
                        .Start = timerecording_booking.Start_Output
                        .End = timerecording_booking.End_Output

                        'break
                        .Break_minutes = timerecording_booking.Pause

                        'calculate target time minutes
                        If timerecording_booking.Worktime_summary > 0 Then
                            ' The day's target is the planned time minus the absence minutes. With
                            ' 480 planned and 480 holiday, the target is 0.
                            .Target_time_minute = timerecording_booking.Worktime_summary - pause_corrigated

                            ' Absences larger than the planned time would give a negative target;
                            ' with 480 planned and 600 absent, the -120 is clamped to 0.
                            If .Target_time_minute < 0 Then .Target_time_minute = 0
                        Else
                            ' A planned time of zero or less is copied as it is, without
                            ' subtracting absences.
                            .Target_time_minute = timerecording_booking.Worktime_summary
                        End If

                        'calculate netto tme minutes

                        If timerecording_booking.Working_time = 0 AndAlso timerecording_booking.Overtime_minute < 0 Then
                            ' Days with no working time and negative overtime use that overtime as
                            ' net time. Example: target 480 and overtime -120 give net -120 and a
                            ' day balance of 360.
                            .Net_time_minute = timerecording_booking.Overtime_minute
                            .Lzk_day_minute = .Target_time_minute + .Net_time_minute
                        Else
                            .Net_time_minute = timerecording_booking.Working_time
                            ' Otherwise the day balance is actual minus target: 500 worked against
                            ' 480 planned gives +20.
                            .Lzk_day_minute = .Net_time_minute - .Target_time_minute
                        End If

                        ' Previews with Assistance set add the full net time to the running
                        ' balance; all others add only the deviation from the target. Each row
                        ' stores the running total times 60 as Lzk_month_minute.
                        If assistance = True Then
                            lzkMonth = lzkMonth + pusf_convert_minute_to_decimal(.Net_time_minute)
                            .Lzk_month_minute = lzkMonth * 60
                        Else
                            lzkMonth = lzkMonth + pusf_convert_minute_to_decimal(.Lzk_day_minute)
                            .Lzk_month_minute = lzkMonth * 60
                        End If

                    End With

                    lst_timerecording_preview_day.Add(timerecording_preview_day)
                Next

                ' Shift names are added after the whole list is built, so the balance calculation
                ' does not depend on them.
                prss_get_shiftshedule_worth(lst_timerecording_preview_day)

                Return lst_timerecording_preview_day
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Sets Type on each day to the names of its scheduled shift values, or "Frei" when none
        ''' are found. The lookup class and the condition list are reused for every day, with their
        ''' values replaced each time.
        ''' </summary>
        Private Shared Sub prss_get_shiftshedule_worth(ByRef List_Timerecording_Preview_Day As List(Of cls_timerecording_preview_day))
            Try
                Dim lst_values As List(Of system_config.cls_values) = Nothing
                Dim Shiftshedule_Worth_tmp As New Shiftshedule_Worth
                Dim lst_comparing_values As New List(Of cls_item_value)

                lst_comparing_values.Add(New cls_item_value With {.item = "ID_Employee"})
                lst_comparing_values.Add(New cls_item_value With {.item = "Date"})

                'for every day of shiftshedule
                For Each timerecordingday As cls_timerecording_preview_day In List_Timerecording_Preview_Day
                    ' Resetting to Nothing stops the previous day's shift names from being applied
                    ' to a day that has no worth GUIDs.
                    lst_values = Nothing
                    lst_comparing_values(0).value = timerecordingday.ID_Employee
                    lst_comparing_values(1).value = timerecordingday.Date
                    'Get idString with worth GUIDs
                    cls_database_global.pus_fill_class(Shiftshedule_Worth_tmp, "tbl_td_shiftshedule", Nothing, lst_comparing_values, Nothing, Nothing)
                    ' Names are resolved only when the schedule row lists at least one worth GUID.
                    If Shiftshedule_Worth_tmp.List_Value_Guid.Count > 0 Then
                        lst_values = pusf_get_shiftshedule_worth_from_idString(Shiftshedule_Worth_tmp.Value_GUID, False)
                    End If

                    If lst_values IsNot Nothing Then
                        If lst_values.Count = 0 Then
                            'if there is no shift, so the employee is free
                            timerecordingday.Type = "Frei"
                        Else
                            For Each value As system_config.cls_values In lst_values
                                ' Each name gets ", " appended. Example: "Early" and "Late" give
                                ' "Early, Late, ", and the two Trim calls then reduce this to
                                ' "Early, Late".
                                timerecordingday.Type += value.Name & ", "
                            Next
                            timerecordingday.Type = timerecordingday.Type.Trim(" "c).Trim(","c)
                        End If
                    Else
                        ' No lookup result at all is treated the same as an empty list: the day is
                        ' marked "Frei".
                        timerecordingday.Type = "Frei"
                    End If
                Next
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Computes the month's target, working and difference totals in minutes and in decimal
        ''' form, and writes them to the preview. The target comes from the employee's week or shift
        ''' configuration, reduced by holidays.
        ''' </summary>
        Private Shared Sub prss_calculate_data(List_Timerecording_Preview_Day As List(Of cls_timerecording_preview_day), ByRef Timerecording_Preview As cls_timerecording_preview)
            Try
                Dim target_time_summary_minute As Decimal = Nothing
                Dim Shiftshedule_Employee As New Shiftshedule_Employee
                Dim daySum As Decimal = 0
                Dim lst_holiday As New List(Of cls_regular_holiday)
                Dim regularHoliday As New cls_regular_holiday
                ' The date range is built from the Month and Year already stored on the preview,
                ' and the loops below walk every day from date_from through date_to.
                Dim date_from As Date = CDate("01." & Timerecording_Preview.Month & "." & Timerecording_Preview.Year)
                Dim date_to As Date = date_from.AddMonths(1).AddDays(-1)
                Dim checkDate As Date = date_from

                Dim target_time_summary As Integer = 0
                Dim working_time_summary As Integer = 0
                Dim difference_summary As Integer = 0

                'load class
                Shiftshedule_Employee.pus_Fill(Timerecording_Preview.ID_Employee)

                'get holidays of year
                lst_holiday = cls_regular_holiday.pusf_get_holidays_for_year_from_db(system_config.pcls_credentials.id_client, system_config.pcls_credentials.id_location, Timerecording_Preview.Year, cls_regular_holiday.Country_States.Bayern)

                ' Week mode takes each weekday's planned minutes from lst_worktime. When that list
                ' is empty, daySum stays 0. If neither week nor shift mode is set, daySum also
                ' stays 0.
                If Shiftshedule_Employee.cls_worktime_configuration.Worktime_week = True Then
                    'WORKTIME WEEK
                    If Shiftshedule_Employee.lst_worktime.Count > 0 Then
                        'daysum for weektime work
                        Do
                            ' Cleared for each day so that a holiday found on an earlier date is
                            ' not applied again. If two holidays share a date, the last one in the
                            ' list is used.
                            regularHoliday = Nothing
                            'search for holiday
                            For Each holiday As cls_regular_holiday In lst_holiday
                                If holiday.Holiday_date = checkDate Then regularHoliday = holiday
                            Next
                            'minutes
                            For Each worktime As cls_worktime In Shiftshedule_Employee.lst_worktime
                                'if day search from sunday until saturday
                                If CInt(checkDate.DayOfWeek) > 0 Then
                                    ' DayOfWeek runs from Monday = 1 to Saturday = 6, which is
                                    ' matched directly against Sequence. Only entries with
                                    ' Selection set count.
                                    If worktime.Sequence = CInt(checkDate.DayOfWeek) AndAlso worktime.Selection = True Then
                                        'if holiday
                                        If regularHoliday IsNot Nothing Then
                                            ' A holiday reduces the day by its Worth: with 480
                                            ' planned minutes, Worth 1 adds 0 and Worth 0.5 adds
                                            ' 240.
                                            daySum += (1 - regularHoliday.Worth) * worktime.Worktime_summary
                                        Else
                                            daySum += worktime.Worktime_summary
                                        End If
                                    End If
                                Else
                                    ' Sunday is DayOfWeek 0, so it is matched against Sequence 7
                                    ' instead.
                                    If worktime.Sequence = 7 AndAlso worktime.Selection = True Then
                                        'if holiday
                                        If regularHoliday IsNot Nothing Then
                                            daySum += (1 - regularHoliday.Worth) * worktime.Worktime_summary
                                        Else
                                            daySum += worktime.Worktime_summary
                                        End If
                                    End If
                                End If
                            Next

                            checkDate = checkDate.AddDays(1)
                        Loop While checkDate <= date_to
                    End If
                ElseIf Shiftshedule_Employee.cls_worktime_configuration.Worktime_shift = True Then
                    'WORKTIME SHIFT
                    'daysum for worktime work
                    Dim worktime_day As Decimal = Nothing

                    ' Shift mode uses a single regular daily work time for every weekday. The
                    ' value is multiplied by 60 to get minutes.
                    worktime_day = cls_time_calculation.pusf_get_regular_worktime(Timerecording_Preview.ID_Employee)
                    worktime_day = worktime_day * 60

                    Do
                        regularHoliday = Nothing
                        'to get days where employee works not on weekend
                        Select Case checkDate.DayOfWeek
                            ' Only Monday to Friday add planned time, reduced by the holiday's
                            ' Worth in the same way as in week mode.
                            Case DayOfWeek.Monday, DayOfWeek.Tuesday, DayOfWeek.Wednesday, DayOfWeek.Thursday, DayOfWeek.Friday
                                'search for holiday
                                For Each holiday As cls_regular_holiday In lst_holiday
                                    If holiday.Holiday_date = checkDate Then regularHoliday = holiday
                                Next

                                If regularHoliday IsNot Nothing Then
                                    daySum += (1 - regularHoliday.Worth) * worktime_day
                                Else
                                    daySum += worktime_day
                                End If
                            ' Weekend days add nothing in shift mode.
                            Case DayOfWeek.Sunday, DayOfWeek.Saturday
                        End Select
                        checkDate = checkDate.AddDays(1)
                    Loop While checkDate <= date_to
                End If

                'SUMMARY
                'calculate summaries
                target_time_summary = 0
                ' Convert.ToInt32 rounds to the nearest whole number and rounds halves to even, so
                ' 2400.5 becomes 2400.
                target_time_summary = Convert.ToInt32(daySum)
                ' Vacation, sick and extra-free minutes lower the target, and the month's overtime
                ' minutes raise it. Example: 9600 - 480 - 0 - 0 + 0 gives 9120.
                target_time_summary = target_time_summary - Timerecording_Preview.Vacacion_in_month_minute - Timerecording_Preview.Sick_in_month_minute - Timerecording_Preview.Extra_free_in_month_minute + Timerecording_Preview.Overtime_in_month_minute
                working_time_summary = 0
                'get summary over loop from list of recordingday's
                For Each timerecordingDayPreview As cls_timerecording_preview_day In List_Timerecording_Preview_Day
                    ' The working total is the sum of the days' net minutes, including negative
                    ' net values taken from overtime.
                    working_time_summary = working_time_summary + timerecordingDayPreview.Net_time_minute
                Next
                ' A positive result means more time worked than planned: 9200 worked against a
                ' target of 9120 gives +80.
                difference_summary = working_time_summary - target_time_summary

                'timerecording_preview summary
                With Timerecording_Preview
                    .Target_time_summary_minute = target_time_summary
                    .Working_time_summary_minute = working_time_summary
                    .Difference_summary_minute = difference_summary

                    ' The decimal forms are derived from the same minute totals, so both forms
                    ' describe the same values.
                    .Target_time_summary = pusf_convert_minute_to_decimal(target_time_summary)
                    .Working_time_summary = pusf_convert_minute_to_decimal(working_time_summary)
                    .Difference_summary = pusf_convert_minute_to_decimal(difference_summary)
                End With
            Catch ex As Exception
                Throw ex
            End Try
        End Sub


#End Region

    End Class

End Class
End Namespace
