' Computes the minute statistics of a shift schedule's timebookings and checks booked break time
' against planned break time. puss_start_time_collect takes the list returned by
' pusf_load_tmp_timerecords_to_tbl_td_timerecords, finds the date span of those records and passes
' it to puss_calculate_time_for_datespan; with no span it uses the last days up to today.
' puss_calculate_lzk_for_datespan steps day by day into puss_calculate_lzk_for_day. That method
' loads one day's schedule, resolves each employee's worktime, reloads the day's stamps, runs
' prss_calculate_statistics and then saves the schedule. pusf_get_regular_worktime supplies the
' fallback daily target when a booking has no planned worktime.
Imports System.Data.SqlClient
Imports ixledor.database
Imports ixledor.global.data.timetracking
Imports ixledor.global.data.timetracking.cls_time_calculation
Imports ixledor.global.variables
Namespace data
Partial Public Class timetracking
    Partial Public Class cls_time_calculation
        Enum break_mark_options
            mark_unmarked
            mark_all_between_first_last_record
            mark_all_break
        End Enum

        ''' <summary>
        ''' Codes stored in a booking's Fail_number. In this file only the break check sets codes,
        ''' namely NOT_ENOUGH_BREAK and TOO_MUCH_BREAK.
        ''' </summary>
        Enum TimeCalculationExceptions
            COME_TO_LATE
            GO_TO_EARLY
            GO_TO_LATE
            AUTOMATIC_BOOKING_GO
            DUPLICATE_BOOKING
            AUTOMATIC_BOOKING_BREAK
            NO_BREAK_BOOKING
            INCOMPLETE_BOOKING_WORK
            INCOMPLETE_BOOKING_BREAK
            TOO_MUCH_BREAK
            NOT_ENOUGH_BREAK
            NOT_PRESENT
        End Enum

        ''' <summary>
        ''' this proceedure checks the break duration and sets a fail
        ''' </summary>
        Private Shared Sub prss_check_breaktime_duration(shiftworth As Shiftshedule_Worth,
                                                 worktime As cls_worktime,
                                                 cls_timecalc_config As cls_timecalculation_configuration)
            Try
                ' The check runs only when a worktime was found and at least one active stamp
                ' exists. Otherwise the booking's fail fields are left as they are.
                If worktime IsNot Nothing AndAlso shiftworth.cls_timebookings.lst_timerecords.Exists(Function(r) Not r.Inactive) Then
                    Dim obj_bookingdate_to As Date
                    With shiftworth.cls_timebookings

                        ' The end moment is built by appending ":00" seconds to Bookingtime_to and
                        ' adding a date, and CDate parses that text with the current culture. A
                        ' next-day booking, or equal from and to times, ends on the following day,
                        ' so 22:00 to 06:00 on the 5th ends at 06:00 on the 6th.
                        If .Bookingtime_nextday OrElse .Bookingtime_from = .Bookingtime_to Then
                            obj_bookingdate_to = CDate(.Bookingtime_to & ":00 " & .Date.AddDays(1))
                        Else
                            obj_bookingdate_to = CDate(.Bookingtime_to & ":00 " & .Date)
                        End If
                    End With

                    ' Only a booking whose end has already passed is judged. A shift still running
                    ' would otherwise show too little break before the break was booked.
                    If obj_bookingdate_to < Now Then
                        'the booking start date is not in the future
                        Dim int_planned_break_length As Integer = 0
                        ' The planned amount is the sum of the worktime's breaks. With no planned
                        ' breaks the sum stays 0, so any booked break or pause gives a mismatch.
                        For Each cls_break_record As cls_worktime In worktime.List_Break
                            int_planned_break_length += cls_break_record.Worktime_summary
                        Next

                        ' The booked amount is Break plus Pause. It must match the planned sum
                        ' exactly; there is no tolerance.
                        Dim int_booked_break_length As Integer = shiftworth.cls_timebookings.Break + shiftworth.cls_timebookings.Pause
                        If int_booked_break_length <> int_planned_break_length Then
                            If int_booked_break_length < int_planned_break_length Then
                                'the employee took to little break
                                shiftworth.cls_timebookings.Fail = True
                                ' Fail_number tells which check failed. Finished is reset so the
                                ' booking counts as unfinished again.
                                shiftworth.cls_timebookings.Fail_number = TimeCalculationExceptions.NOT_ENOUGH_BREAK
                                shiftworth.cls_timebookings.Finished = False

                                ' The protocol entry depends on the configuration switch, but the
                                ' fail fields above are set whether or not it is written.
                                If cls_timecalc_config.Show_exception_not_enough_break Then
                                    cls_timetracking_protocol.prss_write_timetracking_protocol(shiftworth.cls_timebookings, "Der Mitarbeiter hat zu wenig Pause genommen. - Dauer: " & shiftworth.cls_timebookings.Pause & " am " & shiftworth.Date.ToShortDateString, True)
                                End If
                            ElseIf int_booked_break_length > int_planned_break_length Then
                                'the employee took to much break
                                shiftworth.cls_timebookings.Fail = True
                                shiftworth.cls_timebookings.Fail_number = TimeCalculationExceptions.TOO_MUCH_BREAK
                                shiftworth.cls_timebookings.Finished = False

                                ' The too-much case mirrors the too-little case: the fail fields
                                ' are always set, and the protocol entry is written only when its
                                ' own switch is on.
                                If cls_timecalc_config.Show_exception_too_much_break Then
                                    cls_timetracking_protocol.prss_write_timetracking_protocol(shiftworth.cls_timebookings, "Der Mitarbeiter hat zu viel Pause genommen. - Dauer: " & shiftworth.cls_timebookings.Pause & " am " & shiftworth.Date.ToShortDateString, True)
                                End If
                            End If
                        End If

                    End If
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Fills the booking's absence and overtime minute fields from the day factors (Holiday,
        ''' Sick, School, Education, Other, Shorttime, Overtime, Work). Each factor is a fraction of
        ''' a day and is multiplied by the daily target in minutes. TimeCalculationService applies
        ''' the past-day Work adjustment to today and later days as well.
        ''' </summary>
        Private Shared Sub prss_calculate_statistics(ByRef shiftworth As Shiftshedule_Worth,
                                             worktime As cls_worktime,
                                             ByRef employee As Shiftshedule_Employee,
                                             TimeCalculationService As Boolean)
            Try
                Dim int_worktime_current As Decimal = 0
                'load the current worktime
                With shiftworth.cls_timebookings
                    'set default values
                    .Sick_minute = 0
                    ' Every minute field starts at zero, so a factor that has dropped back to 0
                    ' leaves no minutes from an earlier run.
                    .School_minute = 0
                    .Education_minute = 0
                    .Holiday_minute = 0
                    .Shorttime_Minute = 0
                    .Nowork_minute = 0
                    .Other_minute = 0
                    .Overtime_minute = 0

                    ' Only active stamps count here. The booking's own list is not changed, so
                    ' inactive stamps stay in it.
                    Dim timerecords As New List(Of TimeRecords)
                    'delete marked timerecords with the state inactive
                    For Each tr As TimeRecords In shiftworth.cls_timebookings.lst_timerecords
                        If Not tr.Inactive Then
                            timerecords.Add(tr)
                        End If
                    Next

                    'set the field work only until today
                    If CDate(shiftworth.cls_timebookings.Date.ToShortDateString) < CDate(Now.ToShortDateString) OrElse TimeCalculationService Then
                        ' This Work adjustment is skipped for one client name held in the
                        ' credentials.
                        If system_config.pcls_credentials.client_name <> "E. Evvivo GmbH" Then

                            If timerecords.Count = 0 Then
                                shiftworth.Work = 0
                            End If

                            If shiftworth.Holiday = 1 Then
                                shiftworth.Work = 0
                            ElseIf shiftworth.Holiday = 0.5 Then
                                shiftworth.Work = 0.5
                            End If
                        End If
                    End If

                    ' Worktime_summary is the day's planned minutes and serves as the target for
                    ' every conversion below.
                    int_worktime_current = .Worktime_summary

                    'load regular work if there is no configuration for this shiftshedule
                    If int_worktime_current = 0 Then
                        ' Fallback target: the employee's regular_worktime_day value is multiplied
                        ' by 60, so it is taken as hours. For example, 8 gives 480 minutes.
                        int_worktime_current = pusf_get_regular_worktime(shiftworth.Id_employee)
                        int_worktime_current = int_worktime_current * 60
                    End If

                    'calculate work
                    'to calculate the work the time can not be calculated automatically, because work can be paid without working, for example "Wikingerfest"
                    'the worktime record automatically calculates the worktime and there cant be a break for something like "Wikingerfest"
                    If shiftworth.Work > 0 AndAlso timerecords.Count = 0 Then
                        ' Paid work without stamps is recorded as negative overtime. Work 1 with a
                        ' 480-minute target gives -480. A later Overtime factor replaces this
                        ' value rather than adding to it.
                        .Overtime_minute = (shiftworth.Work * int_worktime_current) * (-1)
                    End If

                    'calculate holiday, illness, school, education, other, shorttime and overtime
                    'set the holiday sick school education other shorttime and overtime to the minutes
                    If shiftworth.Holiday > 0 Then
                        ' For example, Holiday 0.5 with a 480-minute target gives 240.
                        .Holiday_minute = shiftworth.Holiday * int_worktime_current
                    End If
                    If shiftworth.Sick > 0 Then
                        ' When some work was booked, sick time is the rest of the planned
                        ' worktime. Example: 480 planned and 300 worked give 180. This uses
                        ' the daily target, including the fallback.
                        If shiftworth.cls_timebookings.Work_minute > 0 Then
                            .Sick_minute = int_worktime_current - .Work_minute
                        Else
                            .Sick_minute = shiftworth.Sick * int_worktime_current
                        End If
                    End If
                    If shiftworth.School > 0 Then
                        .School_minute = shiftworth.School * int_worktime_current
                    End If
                    If shiftworth.Education > 0 Then
                        .Education_minute = shiftworth.Education * int_worktime_current
                    End If
                    If shiftworth.Other > 0 Then
                        .Other_minute = shiftworth.Other * int_worktime_current
                    End If
                    If shiftworth.Shorttime > 0 Then
                        ' Uses the same remainder rule as sick time. The Shorttime factor is used
                        ' only when no work minutes were booked.
                        If shiftworth.cls_timebookings.Work_minute > 0 Then
                            .Shorttime_Minute = int_worktime_current - .Work_minute
                        Else
                            .Shorttime_Minute = shiftworth.Shorttime * int_worktime_current
                        End If
                    End If

                    If shiftworth.Overtime > 0 Then
                        ' For example, Overtime 0.25 with a 480-minute target gives -120. The sign
                        ' matches the paid-work case above.
                        .Overtime_minute = (shiftworth.Overtime * int_worktime_current) * (-1)
                    End If


                End With
            Catch ex As Exception
                Throw ex
            End Try
        End Sub


        ''' <summary>
        ''' Reads the employee's regular daily worktime by ID. A null result goes through
        ''' pusf_check_DBNULL, and the returned value is converted to Decimal.
        ''' </summary>
        Public Shared Function pusf_get_regular_worktime(idEmployee As System.Guid) As Decimal
            Dim conn As New SqlConnection(cls_database_global.conn_str)
            Try
                Dim cmd As New SqlCommand("SELECT regular_worktime_day FROM tbl_md_employee WHERE ID = @Param", conn)
                cmd.Parameters.AddWithValue("@Param", idEmployee)

                ' The connection is opened only when it is closed. The Finally block closes it on
                ' both success and error.
                If conn.State = ConnectionState.Closed Then conn.Open()

                Return Global_Functions.pusf_check_DBNULL(cmd.ExecuteScalar)

            Catch ex As Exception
                Throw ex
            Finally
                If conn.State = ConnectionState.Open Then conn.Close()
            End Try
        End Function

        ''' <summary>
        ''' _SetMinMaxDate False skips the span search, so the calculation falls back to the recent
        ''' days. _ExecuteCalculation False loads the records and calculates nothing.
        ''' </summary>
        Public Shared Sub puss_start_time_collect(Optional _SetMinMaxDate As Boolean = True, Optional _ExecuteCalculation As Boolean = True)
            Try
                ' The configuration is loaded for the client and location of the current
                ' credentials and is passed on to the day calculation.
                Dim _cls_timecalc_config As New cls_timecalculation_configuration

                'load the time calculation configuration
                _cls_timecalc_config.pus_Fill(system_config.pcls_credentials.id_client,
                                            system_config.pcls_credentials.id_location)

                Dim lst_timerecords As List(Of TimeRecords) = cls_get_time_class.pusf_load_tmp_timerecords_to_tbl_td_timerecords

                Dim obj_date_min As Date = Nothing
                Dim obj_date_max As Date = Nothing
                If _SetMinMaxDate Then
                    If lst_timerecords IsNot Nothing AndAlso lst_timerecords.Count > 0 Then
                        For Each lst_item As TimeRecords In lst_timerecords
                            ' A Date set to Nothing holds Date.MinValue, which serves here as "not
                            ' set yet", and the first record seeds both ends. Records on the 3rd,
                            ' 1st and 5th give a minimum of the 1st and a maximum of the 5th.
                            If obj_date_min = Nothing AndAlso obj_date_max = Nothing Then
                                obj_date_min = lst_item.Date
                                obj_date_max = lst_item.Date
                            Else
                                If obj_date_min > lst_item.Date Then
                                    obj_date_min = lst_item.Date
                                End If

                                If obj_date_max < lst_item.Date Then
                                    obj_date_max = lst_item.Date
                                End If
                            End If
                        Next
                    End If
                End If


                If _ExecuteCalculation Then
                    ' With no span (no records, or the search was skipped), the range runs from
                    ' three days before today through today. On the 10th that covers the 7th to
                    ' the 10th.
                    If obj_date_min = Nothing AndAlso obj_date_max = Nothing Then
                        Dim obj_date_tmp As Date = Date.Now
                        puss_calculate_time_for_datespan(CDate(obj_date_tmp.ToShortDateString).AddDays(-3), CDate(Date.Now.ToShortDateString), _cls_timecalc_config, True)
                    Else
                        puss_calculate_time_for_datespan(obj_date_min, obj_date_max, _cls_timecalc_config, True)
                    End If
                End If

            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Calculates each date from dateFrom through dateTo inclusive. The loop tests its
        ''' condition at the end, so dateFrom is calculated once even when it lies after dateTo.
        ''' </summary>
        Public Shared Sub puss_calculate_lzk_for_datespan(dateFrom As Date, dateTo As Date)
            Try
                Dim obj_datetmp As Date = dateFrom
                Do
                    puss_calculate_lzk_for_day(obj_datetmp)

                    obj_datetmp = obj_datetmp.AddDays(1)
                Loop While obj_datetmp <= dateTo

            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Recalculates the statistics of every employee in one day's shift schedule and then saves
        ''' the whole schedule once.
        ''' </summary>
        Public Shared Sub puss_calculate_lzk_for_day(currentDate As Date)
            Try
                'define classes
                Dim cls_worktime As cls_worktime = Nothing
                Dim worth As Shiftshedule_Worth = Nothing
                Dim shiftshedule As New Shiftshedule
                ' The schedule is filled for this single day, so each employee has at most that
                ' day's worth.
                shiftshedule.pus_Fill(currentDate, currentDate, Nothing)

                'load shiftshedule typs
                Dim list_shiftshedule_types As List(Of system_config.cls_values) = timetracking_functions.pusf_Fill_List_ValueWorth("shiftshedule_type")

                For Each cls_employee As Shiftshedule_Employee In shiftshedule.List_Shiftshedule_Employee
                    'get the worth and the worktime and calculate the datatimes
                    worth = shiftshedule.puf_Search_Shiftshedule_Worth(cls_employee.id, currentDate)
                    ' Nothing for an employee who has left by this day; there is no day to calculate.
                    If worth Is Nothing Then Continue For
                    'get the shiftshedule type from the worth
                    list_shiftshedule_types = timetracking_functions.pusf_get_shiftshedule_worth_from_idString(worth.Value_GUID, True)
                    'sometimes the type is not exists
                    If list_shiftshedule_types IsNot Nothing AndAlso list_shiftshedule_types.Count > 0 Then
                        ' The worktime is looked up with the first shift schedule type found for
                        ' the worth's value.
                        cls_worktime = cls_worktime.pusf_get_cls_worktime(cls_employee.id, currentDate, list_shiftshedule_types.Item(0).Id)
                    End If

                    ' The stamps of the day are loaded, as the statistics set Work to 0 for a past
                    ' day without stamps.
                    worth.cls_timebookings.lst_timerecords = TimeRecords.pusf_fill_timerecords(worth.cls_timebookings.Id, False)
                    ' TimeCalculationService is False here, so only days before today get Work
                    ' zeroed for missing stamps.
                    prss_calculate_statistics(worth, cls_worktime, cls_employee, False)
                Next

                'save not calculated worth
                shiftshedule.pus_Save()
            Catch ex As Exception
                Throw ex
            End Try
        End Sub


    End Class

End Class
End Namespace
