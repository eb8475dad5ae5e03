' Builds monthly time-booking reports per employee: each day of a range becomes a display row
' built from shift-schedule entries and their time bookings, and the rows are then totalled into
' month sums, a running overtime column, year-to-date vacation and sick counts and a weekday
' public-holiday allowance. The per-employee pusf_fill_timebooking_listing loads the employee from
' a Shiftshedule filled for the month, calls
' Timebooking_Listing_Position.pusf_fill_list_timebooking_listing for the day rows and then sums
' them. The all-employees overload runs that for each employee whose
' Statistic_timebooking_overview is True. The *_output properties format the decimal totals on
' each read. The file also holds cell-format containers for a spreadsheet export and a
' change-tracked overtime record.
Imports Independentsoft.Office.Spreadsheet
Imports Independentsoft.Office.Spreadsheet.Styles

Namespace data
Partial Public Class timetracking

#Region "Timeaccount"
    Partial Public Class Timebooking_Listing_Position
        ''' <summary>
        ''' Returns one row per calendar day from dateFrom to dateTo inclusive, in date order. Days
        ''' without a shift-schedule entry become blank rows, and days with one are filled from the
        ''' entry's time booking. Month_overtime is set to "00:00" here; the caller overwrites it
        ''' with the running total.
        ''' </summary>
        Public Shared Function pusf_fill_list_timebooking_listing(idEmployee As Guid, dateFrom As Date, dateTo As Date) As List(Of Timebooking_Listing_Position)
            Try
                ' Holidays are loaded once for the whole range, using the logged-in client and
                ' location and the Bayern state. They are only consulted for days whose shift
                ' value resolves to no shift names.
                Dim lst_holiday As List(Of cls_regular_holiday) = cls_regular_holiday.pusf_get_holidays_for_daterange_from_db(pcls_credentials.id_client, pcls_credentials.id_location, dateFrom, dateTo, cls_regular_holiday.Country_States.Bayern)

                Dim cls_shiftshedule_list As New Shiftshedule
                ' Filling is restricted to this one employee, but the list is still scanned below
                ' to pick out the matching entry.
                cls_shiftshedule_list.pus_Fill(dateFrom, dateTo, idEmployee)
                Dim cls As New Shiftshedule_Employee
                ' If several entries carry the same id, the last one wins, because the loop keeps
                ' overwriting cls and does not exit early.
                If cls_shiftshedule_list.List_Shiftshedule_Employee.Count > 0 Then
                    For Each cls_test In cls_shiftshedule_list.List_Shiftshedule_Employee
                        If cls_test.id = idEmployee Then
                            cls = cls_test
                        End If
                    Next
                End If

                If cls IsNot Nothing Then
                    Dim lst As New List(Of Timebooking_Listing_Position)
                    Dim loop_date As Date = dateFrom
                    Do While loop_date <= dateTo
                        Dim cls_shiftshedule_worth As Shiftshedule_Worth = Nothing
                        ' Looks up the schedule entry for this single day; Nothing means the day
                        ' has no entry and gets a blank row.
                        cls_shiftshedule_worth = cls.puf_Search_ShiftsheduleWorth(loop_date, False)
                        Dim cls_loop As New Timebooking_Listing_Position
                        If cls_shiftshedule_worth Is Nothing Then
                            With cls_loop
                                .Id_timebooking = Nothing
                                .Id_employee = idEmployee
                                .Date_time = loop_date
                                ' "ddd" gives the abbreviated weekday name in the current culture.
                                .Date_name = loop_date.ToString("ddd")
                                .Begin = ""
                                .End = ""
                                .Pause = ""
                                .Net_hours = ""
                                .Target_hours = ""
                                .Day_overtime = ""
                                ' The minute fields stay 0 so the caller's summing loop can treat
                                ' blank days like any other row.
                                .Day_overtime_Minute = 0
                                .Month_overtime = "00:00"
                                .Month_overtime_Minute = 0
                            End With
                        Else
                            With cls_loop
                                .Id_timebooking = cls_shiftshedule_worth.cls_timebookings.Id
                                .Id_employee = cls_shiftshedule_worth.cls_timebookings.Id_employee
                                .Date_time = cls_shiftshedule_worth.cls_timebookings.Date
                                .Date_name = loop_date.ToString("ddd")
                                .Begin = cls_shiftshedule_worth.cls_timebookings.Start_Output
                                .End = cls_shiftshedule_worth.cls_timebookings.End_Output
                                ' Pause and Work_minute are minute counts and are turned into time
                                ' strings here; Net_hours_decimal keeps the numeric value for
                                ' summing.
                                .Pause = pusf_convert_minute_to_timestring(cls_shiftshedule_worth.cls_timebookings.Pause)
                                .Net_hours = pusf_convert_minute_to_timestring(cls_shiftshedule_worth.cls_timebookings.Work_minute)
                                .Net_hours_decimal = cls_shiftshedule_worth.cls_timebookings.Work
                                ' Target hours are the shift's Work factor multiplied by the
                                ' booking's Worktime_summary, then converted from minutes to
                                ' decimal. A factor of 0 gives a target of 0, which the caller
                                ' skips when summing.
                                .Target_hours_decimal = pusf_convert_minute_to_decimal(cls_shiftshedule_worth.Work * cls_shiftshedule_worth.cls_timebookings.Worktime_summary)
                                ' With no scheduled work the day's overtime comes from
                                ' Overtime_minute; otherwise it comes from Work_overtime_minute.
                                If cls_shiftshedule_worth.cls_timebookings.Work = 0 Then
                                    .Day_overtime_Minute = cls_shiftshedule_worth.cls_timebookings.Overtime_minute
                                Else
                                    .Day_overtime_Minute = cls_shiftshedule_worth.cls_timebookings.Work_overtime_minute
                                End If
                                ' The minute value is set first because the string is derived from
                                ' it, and the caller re-parses this string for the running total.
                                .Day_overtime = pusf_convert_minute_to_timestring(.Day_overtime_Minute)
                                .Month_overtime = "00:00"
                                ' Order matters: Begin is blanked only when both Begin and End
                                ' hold default_timestring, and the next two lines test the blanked
                                ' Begin. End and Pause are therefore cleared only for days where
                                ' no start was booked.
                                If .Begin = default_timestring AndAlso .End = default_timestring Then .Begin = ""
                                If .End = default_timestring AndAlso .Begin = "" Then .End = ""
                                If .Pause = default_timestring AndAlso .Begin = "" Then .Pause = ""
                                If .Net_hours = default_timestring Then .Net_hours = ""
                                ' Resolves the schedule value id into shift definitions; when
                                ' several resolve, their names are joined with ", ", for example
                                ' "A, B".
                                Dim lst_worth As List(Of system_config.cls_values) = pusf_get_shiftshedule_worth_from_idString(cls_shiftshedule_worth.Value_GUID, False)
                                If lst_worth IsNot Nothing Then
                                    For Each loop_worth In lst_worth
                                        If .Shift = Nothing Then
                                            .Shift = loop_worth.Name
                                        Else
                                            .Shift &= ", " & loop_worth.Name
                                        End If

                                    Next
                                Else
                                    Dim holiday As Boolean = False
                                    For Each loop_holiday_test In lst_holiday
                                        ' The comparison uses the booking's Date_time, not
                                        ' loop_date, so it depends on the booking date carrying no
                                        ' time part.
                                        If loop_holiday_test.Holiday_date = cls_loop.Date_time Then
                                            holiday = True
                                            Exit For
                                        End If
                                    Next
                                    If holiday Then
                                        .Shift = "Feiertag"
                                    Else
                                        .Shift = "Frei"
                                    End If
                                End If
                                .Holiday_worth = cls_shiftshedule_worth.Holiday
                                .Sick_worth = cls_shiftshedule_worth.Sick
                                ' Other, School and Education are added into one worth; the caller
                                ' multiplies it by the daily regular work time.
                                .Extrafree_worth = cls_shiftshedule_worth.Other + cls_shiftshedule_worth.School + cls_shiftshedule_worth.Education
                            End With
                        End If
                        lst.Add(cls_loop)
                        ' The loop stops once loop_date passes dateTo. If dateFrom is later than
                        ' dateTo, the result is an empty list.
                        loop_date = loop_date.AddDays(1)
                    Loop
                    Return lst
                End If
                Return Nothing
            Catch ex As Exception
                Throw ex
            End Try
        End Function
    End Class
    ''' <summary>
    ''' Gives the class a fixed COM GUID.
    ''' </summary>
    <System.Runtime.InteropServices.Guid("BE94F3EF-E331-455B-9CF5-614DE7592B9F")>
    Public Class Timebooking_Listing
        Public Sub New()
            lst_timebooking_listing_position = New List(Of Timebooking_Listing_Position)
        End Sub

        ''' <summary>
        ''' Day rows in date order, set by the per-employee fill function. The constructor makes
        ''' sure it is never Nothing, even when the employee is not found.
        ''' </summary>
        Public Property lst_timebooking_listing_position As List(Of Timebooking_Listing_Position)
        Public Property Id_employee As Guid
        Public Property Month As Integer
        Public Property Year As Integer
        Public Property Employee_name As String
        Public Property Employee_number As Integer
        Public Property Overtime_previous_month As Decimal
        ''' <summary>
        ''' Covers the first day of the year through the end of the month, so this is a year-to-date
        ''' value, not a monthly one.
        ''' </summary>
        Public Property UsedHoliday_endOfMonth As Decimal
        Public Property sickDays_endOfMonth As Decimal
        Public Property Target_time_summary As Decimal
        Public Property Working_time_summary As Decimal
        Public Property Difference_target_working_time As Decimal
        Public Property HolidayInMonth As Decimal
        Public Property SickInMonth As Decimal
        Public Property ExtraFreeInMonth As Decimal
        Public Property Holiday_count As Decimal

        Private _month_worktime As Decimal
        Private _overtime_previous_month_output As String
        Private _target_time_summary_output As String
        Private _working_time_summary_output As String
        Private _difference_target_working_time_output As String
        Private _holidayInMonth_output As String
        Private _sickInMonth_output As String
        Private _extraFreeInMonth_output As String
        Private _holiday_count_output As String
        Private _month_worktime_output As String
        ''' <summary>
        ''' Each *_output getter reformats the matching decimal auto-property's backing field on
        ''' every read. A value assigned through the setter is replaced the next time the property
        ''' is read.
        ''' </summary>
        Public Property Target_time_summary_output As String
            Get
                _target_time_summary_output = pusf_convert_decimal_to_timestring(_target_time_summary)
                Return _target_time_summary_output
            End Get
            Set(value As String)
                _target_time_summary_output = value
            End Set
        End Property
        Public Property Working_time_summary_output As String
            Get
                _working_time_summary_output = pusf_convert_decimal_to_timestring(_working_time_summary)
                Return _working_time_summary_output
            End Get
            Set(value As String)
                _working_time_summary_output = value
            End Set
        End Property
        Public Property Difference_target_working_time_output As String
            Get
                _difference_target_working_time_output = pusf_convert_decimal_to_timestring(_difference_target_working_time)
                Return _difference_target_working_time_output
            End Get
            Set(value As String)
                _difference_target_working_time_output = value
            End Set
        End Property
        Public Property HolidayInMonth_output As String
            Get
                _holidayInMonth_output = pusf_convert_decimal_to_timestring(_holidayInMonth)
                Return _holidayInMonth_output
            End Get
            Set(value As String)
                _holidayInMonth_output = value
            End Set
        End Property
        Public Property SickInMonth_output As String
            Get
                _sickInMonth_output = pusf_convert_decimal_to_timestring(_sickInMonth)
                Return _sickInMonth_output
            End Get
            Set(value As String)
                _sickInMonth_output = value
            End Set
        End Property
        Public Property ExtraFreeInMonth_output As String
            Get
                _extraFreeInMonth_output = pusf_convert_decimal_to_timestring(_extraFreeInMonth)
                Return _extraFreeInMonth_output
            End Get
            Set(value As String)
                _extraFreeInMonth_output = value
            End Set
        End Property
        Public Property Holiday_count_output As String
            Get
                _holiday_count_output = pusf_convert_decimal_to_timestring(_holiday_count)
                Return _holiday_count_output
            End Get
            Set(value As String)
                _holiday_count_output = value
            End Set
        End Property
        Private _month_name As String
        ''' <summary>
        ''' Derived from Month through MonthName; a Month of 0 (the default) gives an empty string.
        ''' The getter does not read the value stored by the setter.
        ''' </summary>
        Public Property Month_name As String
            Get
                If _month = 0 Then
                    Return ""
                End If
                Return MonthName(_month)
            End Get
            Set(value As String)
                _month_name = value
            End Set
        End Property
        Public Property Overtime_previous_month_output As String
            Get
                _overtime_previous_month_output = pusf_convert_decimal_to_timestring(_overtime_previous_month)
                Return _overtime_previous_month_output
            End Get
            Set(value As String)
                _overtime_previous_month_output = value
            End Set
        End Property
        Public Property Employee_assistant As Boolean
        ''' <summary>
        ''' Used only for assistant employees, where it holds the month's summed net hours instead
        ''' of the target/actual comparison.
        ''' </summary>
        Public Property Month_worktime As Decimal
            Get
                Return _month_worktime
            End Get
            Set(value As Decimal)
                _month_worktime = value
            End Set
        End Property
        Public Property Month_worktime_output As String
            Get
                _month_worktime_output = pusf_convert_decimal_to_timestring(_month_worktime)
                Return _month_worktime_output
            End Get
            Set(value As String)
                _month_worktime_output = value
            End Set
        End Property


        ''' <summary>
        ''' Builds one listing per employee loaded by pusf_Fill_Employee_List(False, False) whose
        ''' Statistic_timebooking_overview flag is set. Overtime carried from the previous month is
        ''' always computed, never supplied manually.
        ''' </summary>
        Public Shared Function pusf_fill_timebooking_listing(month As Integer, year As Integer, cls_timecalc_config As cls_timecalculation_configuration) As List(Of Timebooking_Listing)
            Dim lst_employee As List(Of staff.cls_employee)
            Try
                lst_employee = staff.cls_employee.pusf_Fill_Employee_List(False, False)
                Dim lst_result As New List(Of Timebooking_Listing)
                For Each emp As staff.cls_employee In lst_employee
                    If emp.Statistic_timebooking_overview = True Then
                        lst_result.Add(pusf_fill_timebooking_listing(emp.id, month, year, cls_timecalc_config))
                    End If
                Next
                Return lst_result
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Builds the report for one employee and month. If the employee is not in the month's
        ''' shift schedule, an empty listing (with only an empty row list) is returned. Pass
        ''' manuell_overtime = True to use overtime as the carried-over value instead of computing
        ''' it.
        ''' </summary>
        Public Shared Function pusf_fill_timebooking_listing(idEmployee As Guid, month As Integer, year As Integer, cls_timecalc_config As cls_timecalculation_configuration, Optional manuell_overtime As Boolean = False, Optional overtime As Decimal = 0) As Timebooking_Listing
            Try
                Dim cls As New Timebooking_Listing

                ' Both dates are built by parsing strings in day.month.year order, so the
                ' conversion depends on the current culture reading that format.
                Dim dateFrom As Date = "01.01." & year
                Dim dateFrom_this_month As Date = "01." & month & "." & year
                ' The first day of the next month minus one day gives the month's last day; for
                ' month 4 this is day 30.
                Dim dateTo As Date = dateFrom_this_month.AddMonths(1).AddDays(-1)

                Dim cls_shiftshedule_list As New Shiftshedule
                cls_shiftshedule_list.pus_Fill(dateFrom_this_month, dateTo, idEmployee)
                Dim Shiftshedule_Employee As Shiftshedule_Employee = cls_shiftshedule_list.puf_Search_Shiftshedule_Employee(idEmployee)
                If Shiftshedule_Employee IsNot Nothing Then
                    With cls
                        .Id_employee = Shiftshedule_Employee.id
                        .Employee_name = Shiftshedule_Employee.Name & " " & Shiftshedule_Employee.Firstname
                        .Employee_number = Shiftshedule_Employee.Number
                        .Employee_assistant = Shiftshedule_Employee.Assistance
                        .Month = month
                        .Year = year
                        ' The rows must exist before the totals below, because every total is
                        ' accumulated from them.
                        cls.lst_timebooking_listing_position = Timebooking_Listing_Position.pusf_fill_list_timebooking_listing(idEmployee, dateFrom_this_month, dateTo)
                        If manuell_overtime = False Then
                            ' The carried overtime is taken at the last day of the previous month.
                            ' In January that day falls in the prior year, so the first of the
                            ' month itself is passed instead, keeping the query within the current
                            ' year. For month 3 the end date is the last day of February.
                            If dateFrom_this_month.AddDays(-1).Year <> dateFrom_this_month.Year Then
                                .Overtime_previous_month = pusf_get_current_overtime_to_enddate(idEmployee, dateFrom_this_month, cls_timecalc_config)
                            Else
                                .Overtime_previous_month = pusf_get_current_overtime_to_enddate(idEmployee, dateFrom_this_month.AddDays(-1), cls_timecalc_config)
                            End If
                        Else
                            .Overtime_previous_month = overtime
                        End If
                        ' Vacation and sick counts span the first day of the year through dateTo.
                        .UsedHoliday_endOfMonth = pusf_get_vacacion_count(dateFrom, dateTo, idEmployee)
                        .sickDays_endOfMonth = pusf_get_sick_count(dateFrom, dateTo, idEmployee)
                        If cls.Employee_assistant = False Then
                            ' The running total starts from the carried-over overtime. It is kept
                            ' in hours, which is why it is multiplied by 60 before being turned
                            ' back into a time string for each row.
                            Dim temp As Decimal = .Overtime_previous_month
                            For Each tab As Timebooking_Listing_Position In cls.lst_timebooking_listing_position
                                ' Days with no target or a zero target add nothing, so only
                                ' scheduled days raise the target sum.
                                If tab.Target_hours_decimal > 0 Then
                                    .Target_time_summary += tab.Target_hours_decimal
                                End If
                                .Working_time_summary += tab.Net_hours_decimal
                                ' Day worths are multiplied by the employee's regular daily work
                                ' time to become hours; for example a worth of 0.5 with 8 hours
                                ' adds 4.
                                .HolidayInMonth += tab.Holiday_worth * Shiftshedule_Employee.Regular_worktime_day
                                .SickInMonth += tab.Sick_worth * Shiftshedule_Employee.Regular_worktime_day
                                .ExtraFreeInMonth += tab.Extrafree_worth * Shiftshedule_Employee.Regular_worktime_day
                                ' Each row's overtime is re-parsed from its formatted Day_overtime
                                ' string, so a blank string on a day without a booking must
                                ' convert to zero minutes.
                                temp += pusf_convert_minute_to_decimal(pusf_convert_timestring_to_minute(tab.Day_overtime))
                                tab.Month_overtime = pusf_convert_minute_to_timestring(temp * 60)
                            Next
                            ' A positive difference means more hours were worked than targeted.
                            .Difference_target_working_time = .Working_time_summary - .Target_time_summary

                            ' This uses the employee's own client and location, unlike the row
                            ' builder, which uses the logged-in credentials.
                            Dim lst_month_holiday As List(Of cls_regular_holiday) = cls_regular_holiday.pusf_get_holidays_for_daterange_from_db(Shiftshedule_Employee.Id_client, Shiftshedule_Employee.Id_location, dateFrom_this_month, dateTo, cls_regular_holiday.Country_States.Bayern)
                            Dim lst_holiday_load As New List(Of cls_regular_holiday)
                            If lst_month_holiday IsNot Nothing Then
                                For Each holiday As cls_regular_holiday In lst_month_holiday
                                    ' Weekend holidays are skipped, and a date already counted is
                                    ' ignored, so two holiday records on the same weekday date
                                    ' count once, using the first record's Worth.
                                    If holiday.Holiday_date.DayOfWeek <> DayOfWeek.Saturday AndAlso holiday.Holiday_date.DayOfWeek <> DayOfWeek.Sunday Then
                                        Dim double_holiday_found As Boolean = False
                                        For Each holiday_load As cls_regular_holiday In lst_holiday_load
                                            If holiday_load.Holiday_date = holiday.Holiday_date Then
                                                double_holiday_found = True
                                            End If
                                        Next
                                        If double_holiday_found = False Then
                                            .Holiday_count += holiday.Worth * Shiftshedule_Employee.Regular_worktime_day
                                            lst_holiday_load.Add(holiday)
                                        End If
                                    End If
                                Next
                            End If
                        Else
                            ' For assistants, no target or overtime figures are computed. Each
                            ' row's Month_overtime column instead shows the running sum of net
                            ' hours, and Month_worktime ends as the month total.
                            Dim Month_worktime As Decimal = Nothing
                            Dim Month_worktime_output As String = ""
                            For Each tab As Timebooking_Listing_Position In cls.lst_timebooking_listing_position
                                Month_worktime += tab.Net_hours_decimal
                                Month_worktime_output = pusf_convert_decimal_to_timestring(Month_worktime)
                                tab.Month_overtime = Month_worktime_output
                                .Month_worktime = Month_worktime
                            Next

                        End If
                    End With
                End If
                Return cls
            Catch ex As Exception
                Throw ex
            End Try
        End Function

    End Class
#End Region


    Public Class Shiftshedule_Excel_Export
        ''' <summary>
        ''' Groups the prepared spreadsheet cell formats used when exporting a shift schedule, with
        ''' one format per day kind plus a list of per-shift-type formats.
        ''' </summary>
        Public Class cls_shift_cellformat_summary
            Public Property format_holiday As Independentsoft.Office.Spreadsheet.Styles.CellFormat
            Public Property format_saturday As Independentsoft.Office.Spreadsheet.Styles.CellFormat
            Public Property format_sunday As Independentsoft.Office.Spreadsheet.Styles.CellFormat
            Public Property format_nowork As Independentsoft.Office.Spreadsheet.Styles.CellFormat
            Public Property format_timeaccount_holiday As Independentsoft.Office.Spreadsheet.Styles.CellFormat
            Public Property format_employee As Independentsoft.Office.Spreadsheet.Styles.CellFormat
            Public Property format_date As Independentsoft.Office.Spreadsheet.Styles.CellFormat
            Public Property format_shiftshedulegroup As Independentsoft.Office.Spreadsheet.Styles.CellFormat
            Public Property format_title As Independentsoft.Office.Spreadsheet.Styles.CellFormat
            Public Property lst_format_shifttype As List(Of cls_shift_cellformat)
        End Class
        ''' <summary>
        ''' Links one shift schedule id and value to its colour and the CellFormat built for it.
        ''' </summary>
        Public Class cls_shift_cellformat
            Public Property Shiftshedule_id As Guid
            Public Property Shiftshedule_worth As String
            Public Property Shiftshedule_color As String
            Public Property Shiftshedule_cellformat As Independentsoft.Office.Spreadsheet.Styles.CellFormat
        End Class
    End Class

    Partial Public Class cls_overtime
        Inherits database.cls_functions
        Implements IObserver_Subject
        Private _ID As Guid
        Private _ID_Employee As Guid
        Private _Date_Timebooking As Date?
        Private _Bookingdate As Date?
        ''' <summary>
        ''' Setters of this class hand the field, the new value and the property name to the
        ''' inherited prs_Property_Changed rather than assigning the field directly.
        ''' </summary>
        Property ID As Guid
            Get
                Return _ID
            End Get
            Set(value As Guid)
                Me.prs_Property_Changed(_ID, value, "ID")
            End Set
        End Property

        ''' <summary>
        ''' Declared WithEvents so handlers elsewhere in the partial class can subscribe to this
        ''' booking's events.
        ''' </summary>
        Public WithEvents cls_timebooking As New cls_time_booking
        Property ID_Employee As Guid
            Get
                Return _ID_Employee
            End Get
            Set(value As Guid)
                Me.prs_Property_Changed(_ID_Employee, value, "ID_Employee")
            End Set
        End Property

        Property Date_Timebooking As Date?
            Get
                ' Returns a fresh nullable that wraps the stored value, or the empty nullable when
                ' no date is set.
                If _Date_Timebooking.HasValue Then Return New Date?(_Date_Timebooking.Value) Else Return _Date_Timebooking
            End Get
            Set(value As Date?)
                Me.prs_Property_Changed(_Date_Timebooking, value, "Date_Timebooking")
            End Set
        End Property

        Public Property Bookingdate As Date?
            Get
                If _Bookingdate.HasValue Then Return New Date?(_Bookingdate.Value) Else Return _Bookingdate
            End Get
            Set(value As Date?)
                ' The editor id and edit time are stamped before the change is passed on.
                ' Comparing nullable dates gives Nothing when either side is empty, and If treats
                ' that as False, so the stamp is written only when both old and new dates have
                ' values and differ.
                If Not _Bookingdate = value Then
                    Me.ID_Editor = pcls_credentials.id_user
                    Me._Editdate = Date.Now
                End If
                Me.prs_Property_Changed(_Bookingdate, value, "Bookingdate")
            End Set
        End Property

    End Class

End Class
End Namespace
