' Calculates employees' daily time bookings over a date range and writes the results back to the
' shift schedule. puss_calculate_time_for_datespan walks each employee day by day and passes that
' day's shift value to puss_calculate_timebooking. That method reloads the records when none is
' active, picks the worktime, and for past days or in service mode calls
' puss_start_calculate_timebooking. That routine deactivates duplicates, corrects come and go
' records against the worktime windows, sets Fail and Fail_number, computes overtime and saves.
' All the helpers change the same cls_timebookings object, so their order decides which
' Fail_number remains.
Imports ixledor.database
Imports ixledor.global.variables

Namespace data
Partial Public Class timetracking
    Partial Public Class cls_time_calculation

        ''' <summary>
        ''' Do ... Loop Until runs the body before it tests, so each employee gets at least the
        ''' date_from day. A range from the 1st to the 3rd visits the 1st, 2nd and 3rd.
        ''' </summary>
        Public Shared Sub puss_calculate_time_for_datespan(date_from As Date, date_to As Date, cls_timecalc_config As timetracking.cls_timecalculation_configuration, TimeCalculationService As Boolean)
            Try
                Dim cls_Shiftshedule As New Shiftshedule
                cls_Shiftshedule.pus_Fill(date_from, date_to, Nothing)
                Dim lstValueWorth As List(Of system_config.cls_values) = timetracking_functions.pusf_Fill_List_ValueWorth("shiftshedule_type")
                For Each cls_employee As Shiftshedule_Employee In cls_Shiftshedule.List_Shiftshedule_Employee
                    Dim currentDate As Date = date_from
                    Do
                        ' The search may return Nothing for a day without a shift value. The
                        ' calculation then does nothing and the save below is skipped.
                        Dim cls_shiftworth As Shiftshedule_Worth = cls_employee.puf_Search_ShiftsheduleWorth(currentDate, False)
                        puss_calculate_timebooking(cls_shiftworth, cls_employee, lstValueWorth, cls_timecalc_config, TimeCalculationService)
                        If Not cls_shiftworth Is Nothing Then
                            ' Days left unfinished are recalculated and saved once more here. In
                            ' service mode Finished is not set, so those days pass this test
                            ' unless they were already finished.
                            If cls_shiftworth.cls_timebookings.Finished = False Then
                                cls_shiftworth.cls_timebookings.pus_calculate_timerecords()
                                cls_shiftworth.pus_Save(False)
                            End If
                        End If
                        currentDate = currentDate.AddDays(1)
                    Loop Until currentDate > date_to
                Next
                cls_Shiftshedule.pus_Save()
            Catch ex As Exception
                Throw ex
            End Try
        End Sub


        Public Shared Sub puss_calculate_timebooking(ByRef cls_shiftworth As Shiftshedule_Worth, cls_employee As Shiftshedule_Employee, lst_valueworth As List(Of system_config.cls_values), cls_timecalc_config As timetracking.cls_timecalculation_configuration, TimeCalculationService As Boolean)
            Try
                If Not cls_shiftworth Is Nothing Then
                    Dim true_timerecords As New List(Of timetracking.TimeRecords)
                    For Each timerecord As timetracking.TimeRecords In cls_shiftworth.cls_timebookings.lst_timerecords
                        If timerecord.Inactive = False Then
                            true_timerecords.Add(timerecord)
                        End If
                    Next
                    ' When no loaded record is active, the list is read again from the store by
                    ' the timebookings Id, so a day whose records were all deactivated is refilled
                    ' before calculating.
                    If (Not cls_shiftworth.cls_timebookings.lst_timerecords Is Nothing) AndAlso (true_timerecords.Count = 0) Then
                        cls_shiftworth.cls_timebookings.lst_timerecords = timetracking.TimeRecords.pusf_fill_timerecords(cls_shiftworth.cls_timebookings.Id, False)
                    End If
                    Dim worktime As timetracking.cls_worktime = Nothing
                    Dim lst_Values As List(Of system_config.cls_values) = timetracking_functions.pusf_get_shiftshedule_worth_from_idString(cls_shiftworth.Value_GUID, True)
                    ' The worktime is chosen by the first work value's Id; without any value,
                    ' Nothing is passed. A day of absence values only gets no worktime, as in
                    ' Shiftshedule_Worth.pus_set_selected_values.
                    If Not lst_Values Is Nothing AndAlso lst_Values.Count > 0 Then
                        worktime = timetracking.cls_worktime.pusf_get_cls_worktime(cls_shiftworth.Id_employee, cls_shiftworth.Date, lst_Values(0).Id)
                    ElseIf cls_shiftworth.List_Value_Guid.Count = 0 Then
                        worktime = timetracking.cls_worktime.pusf_get_cls_worktime(cls_shiftworth.Id_employee, cls_shiftworth.Date, Nothing)
                    End If
                    ' Both sides go through ToShortDateString and back, which drops the time of
                    ' day. Without TimeCalculationService only days before today are calculated,
                    ' and today stays untouched.
                    If CDate(cls_shiftworth.cls_timebookings.Date.ToShortDateString) < CDate(Now.ToShortDateString) OrElse TimeCalculationService Then
                        puss_start_calculate_timebooking(worktime, cls_shiftworth, cls_employee, lst_valueworth, cls_timecalc_config, TimeCalculationService)
                        With cls_shiftworth.cls_timebookings
                            ' Target minutes are the worktime less holiday, sick and short-time
                            ' minutes, clamped at zero. 480 - 240 - 0 - 0 gives 240, while 480 -
                            ' 480 - 60 gives -60 and is stored as 0.
                            .Target_Time_Minute = (.Worktime_summary - .Holiday_minute - .Sick_minute - .Shorttime_Minute)
                            If .Target_Time_Minute < 0 Then .Target_Time_Minute = 0
                        End With
                        ' A day is marked Finished only outside service mode and only when it has
                        ' no failure, so service runs and failed days stay open for a later run.
                        If TimeCalculationService = False Then
                            If cls_shiftworth.cls_timebookings.Fail = False Then
                                cls_shiftworth.cls_timebookings.Finished = True
                            End If
                        End If
                    End If
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Sub


        Public Shared Sub puss_start_calculate_timebooking(worktime As timetracking.cls_worktime, ByRef shiftworth As Shiftshedule_Worth, ByRef employee As Shiftshedule_Employee, list_ValueWorth As List(Of system_config.cls_values), cls_timecalc_config As timetracking.cls_timecalculation_configuration, TimeCalculationService As Boolean)
            Try
                ' Finished days and manually calculated days skip the calculation, but the
                ' overtime booking, the past-day overtime rules and the save below still run for
                ' them.
                If shiftworth.cls_timebookings.Finished = False AndAlso shiftworth.cls_timebookings.Manual_calculation = False Then
                    With shiftworth.cls_timebookings
                        ' Each check writes Fail_number only when it finds something, so this code
                        ' 4 is replaced if a later entry or exit check fails too.
                        If cls_timecalc_config.Track_Duplicate_Bookings Then
                            If prsf_check_duplicate_timerecords(.lst_timerecords, cls_timecalc_config.Duplicate_minutes) = True Then
                                shiftworth.cls_timebookings.Fail = True
                                shiftworth.cls_timebookings.Fail_number = 4
                                If cls_timecalc_config.Show_exception_duplicate_booking Then
                                    timetracking.cls_timetracking_protocol.prss_write_timetracking_protocol(shiftworth.cls_timebookings, "Der Mitarbeiter hat doppelt gebucht. - " & shiftworth.Date.ToShortDateString, True)
                                End If
                            End If
                        End If

                        ' Without a worktime no corrections are made, but the records are still
                        ' recalculated and the statistics computed below.
                        If Not worktime Is Nothing Then
                            shiftworth.cls_timebookings.pus_calculate_timerecords()
                            Dim objFirstRecord As timetracking.TimeRecords = .puf_get_first_timerecord
                            Dim objLastRecord As timetracking.TimeRecords = .puf_get_last_timerecord
                            Dim come_count As Integer = 0
                            Dim go_count As Integer = 0
                            Dim education_count As Integer = 0
                            For Each timerecord As timetracking.TimeRecords In .lst_timerecords
                                Select Case timerecord.Type
                                    Case 9
                                        education_count += 1
                                    Case 99
                                        come_count += 1
                                    Case 100
                                        go_count += 1
                                End Select
                            Next
                            puss_set_worktimeconfiguration_to_shiftshedule(worktime, shiftworth)
                            ' Entry is corrected only when no record has come type 99, and exit
                            ' only when none has go type 100. A day corrected once therefore keeps
                            ' its records on later runs.
                            If come_count = 0 Then
                                prss_correct_entry_time(objFirstRecord, shiftworth, worktime, cls_timecalc_config)
                            End If
                            If go_count = 0 Then
                                ' objLastRecord is passed ByRef and may be replaced by a newly
                                ' added go record, which the break correction then receives.
                                prss_correct_exit_time(objLastRecord, shiftworth, worktime, cls_timecalc_config)
                            End If
                            prss_check_zero_timerecords(shiftworth, list_ValueWorth)
                            If TimeCalculationService Then prss_correct_break_pause_timerecords(shiftworth, worktime, objFirstRecord, objLastRecord, cls_timecalc_config)
                            prss_check_complete_timebooking(shiftworth, worktime, cls_timecalc_config)
                        End If
                    End With
                    ' Recalculated after the corrections, so changed times and any added go record
                    ' are included before the breaktime check and the statistics.
                    shiftworth.cls_timebookings.pus_calculate_timerecords()
                    If _Service = True Then prss_check_breaktime_duration(shiftworth, worktime, cls_timecalc_config)
                    prss_calculate_statistics(shiftworth, worktime, employee, TimeCalculationService)
                End If
                ' This also runs for skipped days, and with worktime Nothing when none was found.
                If cls_timecalc_config.Autobooking_overtime = True Then prss_check_overtime_bookings(shiftworth, worktime)
                If CDate(shiftworth.cls_timebookings.Date.ToShortDateString) < CDate(Now.ToShortDateString) Then
                    ' Applies to past days only. A day without work and without target time gets
                    ' zero work overtime. A work day (Work = 1) with no work minutes and no
                    ' absence counts the whole target as missing, so 480 target minutes give -480.
                    If shiftworth.Work = 0 AndAlso shiftworth.cls_timebookings.Worktime_summary = 0 Then
                        shiftworth.cls_timebookings.Work_overtime_minute = 0
                        shiftworth.cls_timebookings.Work_overtime_decimal = 0
                    ElseIf shiftworth.Work = 1 AndAlso shiftworth.cls_timebookings.Work_minute = 0 AndAlso shiftworth.cls_timebookings.Holiday + shiftworth.cls_timebookings.School + shiftworth.cls_timebookings.Sick + shiftworth.cls_timebookings.Shorttime + shiftworth.cls_timebookings.Other + shiftworth.cls_timebookings.Education = 0 Then
                        shiftworth.cls_timebookings.Work_overtime_minute = shiftworth.cls_timebookings.Worktime_summary * -1
                    End If
                    ' A nonzero Overtime factor sets Overtime_minute to minus the target times
                    ' that factor, so factor 1 with 480 minutes gives -480.
                    If Not shiftworth.Overtime = 0 Then shiftworth.cls_timebookings.Overtime_minute = shiftworth.cls_timebookings.Worktime_summary * shiftworth.Overtime * -1
                End If
                shiftworth.pus_Save(False)
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Compares each active record with every other active record of a different Id. When two
        ''' share a time of day or lie within duplicate_minutes of each other, the inner one is set
        ''' Inactive and is then skipped as an outer record. With 08:00, 08:02 and 16:00 and a limit
        ''' of 5, only 08:02 is deactivated and True is returned. Equal Time values match even on
        ''' different dates. A Nothing or empty list returns False.
        ''' </summary>
        Private Shared Function prsf_check_duplicate_timerecords(ByRef list_timerecords As List(Of timetracking.TimeRecords), duplicate_minutes As Integer) As Boolean
            Try
                Dim is_duplicate_booking As Boolean = False
                If Not list_timerecords Is Nothing Then
                    If list_timerecords.Count > 0 Then
                        For Each time_record As timetracking.TimeRecords In list_timerecords
                            If time_record.Inactive = False Then
                                For Each _time_record As timetracking.TimeRecords In list_timerecords
                                    If Not time_record.Id = _time_record.Id Then
                                        If _time_record.Inactive = False Then
                                            If time_record.Time = _time_record.Time OrElse prsf_subtract_datetime(time_record.Datetime, _time_record.Datetime) <= duplicate_minutes Then
                                                _time_record.Inactive = True
                                                is_duplicate_booking = True
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        Next
                    End If
                End If
                Return is_duplicate_booking
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' CInt rounds the fractional minutes before the sign is removed. For example, 08:00
        ''' against 08:02:40 gives 2.67 minutes, which rounds to 3, and swapping the arguments gives
        ''' the same result.
        ''' </summary>
        Private Shared Function prsf_subtract_datetime(datetime_one As DateTime, datetime_two As DateTime) As Integer
            Try
                Dim minutes As Integer = 0
                minutes = CInt(datetime_one.Subtract(datetime_two).TotalMinutes)
                If minutes < 0 Then minutes = minutes * -1
                Return minutes
            Catch ex As Exception
                Throw ex
            End Try
        End Function


        ''' <summary>
        ''' With a worktime, copies its windows, target and break total onto the bookings object.
        ''' Without one, it resets them to default_timestring, zero and "00:00". Pause and the two
        ''' outputs are written only in the reset case, and Breaktime_summary only in the copy case.
        ''' </summary>
        Private Shared Sub puss_set_worktimeconfiguration_to_shiftshedule(worktime As timetracking.cls_worktime, ByRef shiftworth As Shiftshedule_Worth)
            Try
                If Not shiftworth.cls_timebookings Is Nothing Then
                    With shiftworth.cls_timebookings
                        If Not worktime Is Nothing Then
                            .Worktime_from = worktime.Worktime_from
                            .Worktime_to = worktime.Worktime_to
                            .Worktime_nextday = worktime.Worktime_nextday
                            .Worktime_summary = worktime.Worktime_summary
                            .Bookingtime_from = worktime.Bookingtime_from
                            .Bookingtime_to = worktime.Bookingtime_to
                            .Bookingtime_nextday = worktime.Bookingtime_nextday
                            .Breaktime_summary = worktime.Breaktime_summary
                        Else
                            .Worktime_from = default_timestring
                            .Worktime_to = default_timestring
                            .Worktime_nextday = False
                            .Worktime_summary = 0
                            .Bookingtime_from = default_timestring
                            .Bookingtime_to = default_timestring
                            .Bookingtime_nextday = False
                            .Pause = 0
                            .Start_Output = "00:00"
                            .End_Output = "00:00"
                        End If
                    End With
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        Private Shared Sub prss_correct_entry_time(ByRef firstRecord As timetracking.TimeRecords, ByRef shiftworth As Shiftshedule_Worth, worktime As timetracking.cls_worktime, cls_timecalc_config As timetracking.cls_timecalculation_configuration)
            Try
                ' The windows are stored as hour-and-minute text, and ":00" adds the seconds so
                ' "07:30" parses as 07:30:00. The parse runs before any null check, so worktime
                ' must not be Nothing, which the only caller ensures.
                Dim worktime_from As TimeSpan = TimeSpan.Parse(worktime.Bookingtime_from & ":00")
                Dim come_to_late_time As TimeSpan = TimeSpan.Parse(worktime.Worktime_from & ":00")
                If Not firstRecord Is Nothing Then
                    ' A first record before the booking start is moved to that start and retyped
                    ' as come. One after the work start is flagged late with Fail_number 0 and
                    ' left as it is, and type 98 records are exempt. With a 06:00 booking start
                    ' and a 07:00 work start, 05:45 becomes 06:00, 07:10 is late, and 06:30 is not
                    ' changed.
                    If firstRecord.Time < worktime_from AndAlso firstRecord.Type <> 98 Then
                        firstRecord.Time = worktime_from
                        firstRecord.Type = 99
                        firstRecord.Description = "Automatische Korrektur: Kommt"
                        shiftworth.cls_timebookings.Automatic_booking = True
                    ElseIf firstRecord.Time > come_to_late_time AndAlso firstRecord.Type <> 98 Then
                        shiftworth.cls_timebookings.Fail = True
                        shiftworth.cls_timebookings.Fail_number = 0
                        If cls_timecalc_config.Show_exception_come_to_late Then
                            timetracking.cls_timetracking_protocol.prss_write_timetracking_protocol(shiftworth.cls_timebookings, "Der Mitarbeiter ist zu spät gekommen. Uhrzeit: " & firstRecord.Time.ToString & " " & firstRecord.Date.ToShortDateString, True)
                        End If
                    End If
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        Private Shared Sub prss_correct_exit_time(ByRef lastRecord As timetracking.TimeRecords, ByRef shiftworth As Shiftshedule_Worth, worktime As timetracking.cls_worktime, cls_timecalc_config As timetracking.cls_timecalculation_configuration)
            Try
                Dim worktime_to As DateTime
                Dim worktime_go As DateTime
                ' The go limit falls on the next day when the booking window is marked next-day,
                ' or when it starts and ends at the same time. The work end depends on
                ' Worktime_nextday alone. Both values are built as text and parsed by CDate under
                ' the current culture.
                If worktime.Bookingtime_nextday = True OrElse worktime.Bookingtime_from = worktime.Bookingtime_to Then
                    worktime_go = CDate(worktime.Bookingtime_to & ":00 " & shiftworth.Date.AddDays(1))
                Else
                    worktime_go = CDate(worktime.Bookingtime_to & ":00 " & shiftworth.Date)
                End If
                If worktime.Worktime_nextday = True Then
                    worktime_to = CDate(worktime.Worktime_to & ":00 " & shiftworth.Date.AddDays(1))
                Else
                    worktime_to = CDate(worktime.Worktime_to & ":00 " & shiftworth.Date)
                End If
                If Not lastRecord Is Nothing Then
                    ' A last record with State 1, once the go limit has passed, gets a go record
                    ' added at the work end. The day is flagged with Fail_number 3, and lastRecord
                    ' is replaced for the caller.
                    If lastRecord.State = 1 AndAlso worktime_go < Now Then
                        Dim new_timerecord As timetracking.TimeRecords = timetracking.TimeRecords.pusf_create_new_timerecord(shiftworth)
                        new_timerecord.booking_datetime = worktime_to
                        new_timerecord.Date = worktime_to.Date
                        new_timerecord.Time = worktime_to.TimeOfDay
                        new_timerecord.Type = 100
                        new_timerecord.Description = "Automatische Buchung: Geht"
                        new_timerecord.booking_datetime = new_timerecord.Datetime
                        shiftworth.cls_timebookings.lst_timerecords.Add(new_timerecord)
                        shiftworth.cls_timebookings.Automatic_booking = True
                        shiftworth.cls_timebookings.Fail = True
                        shiftworth.cls_timebookings.Fail_number = 3
                        lastRecord = new_timerecord
                        If cls_timecalc_config.Show_exception_automatic_booking_go Then
                            timetracking.cls_timetracking_protocol.prss_write_timetracking_protocol(shiftworth.cls_timebookings, "Der Mitarbeiter hat sich nicht abgemeldet. - " & shiftworth.Date, True)
                        End If
                    ElseIf lastRecord.State = 0 AndAlso lastRecord.Datetime > worktime_go AndAlso worktime_go < Now AndAlso lastRecord.Type <> 101 Then
                        shiftworth.cls_timebookings.Fail = True
                        shiftworth.cls_timebookings.Fail_number = 2
                        If cls_timecalc_config.Show_exception_go_to_late Then
                            timetracking.cls_timetracking_protocol.prss_write_timetracking_protocol(shiftworth.cls_timebookings, "Der Mitarbeiter ist zu spät gegangen. Uhrzeit: " & lastRecord.Time.ToString & " " & lastRecord.Date.ToShortDateString, True)
                        End If
                        ' Only the time of day moves, and the record's Date stays even when the go
                        ' limit is on the next day.
                        lastRecord.Time = worktime_go.TimeOfDay
                        lastRecord.Type = 100
                        lastRecord.Description = "Automatische Buchung: Geht"
                    ElseIf lastRecord.State = 0 AndAlso lastRecord.Datetime < worktime_to AndAlso worktime_go < Now AndAlso lastRecord.Type <> 101 Then
                        shiftworth.cls_timebookings.Fail = True
                        shiftworth.cls_timebookings.Fail_number = 1
                        If cls_timecalc_config.Show_exception_go_to_early Then
                            timetracking.cls_timetracking_protocol.prss_write_timetracking_protocol(shiftworth.cls_timebookings, "Der Mitarbeiter ist zu früh gegangen. Uhrzeit: " & lastRecord.Time.ToString & " " & lastRecord.Date.ToShortDateString, True)
                        End If
                    End If
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
    End Class
End Class
End Namespace
