' Checks and repairs one employee's daily time bookings against the planned shift, then derives
' and stores that day's overtime. Each routine works on a Shiftshedule_Worth, whose
' cls_timebookings holds the record list and the status flags Fail, Fail_number, Finished and
' Automatic_booking that the routines read and set. prss_correct_break_pause_timerecords converts
' or inserts break records and calls prss_mark_break to retype records inside break windows.
' prss_check_zero_timerecords and prss_check_complete_timebooking judge whether a day is complete
' or faulty. prss_check_overtime_bookings runs puss_calculate_overtime_bookings before replacing
' the day's entry in tbl_td_overtime, and most steps act only once the shift's end time, built
' from a booking time and the day's date, lies in the past.
Namespace data
Partial Public Class timetracking
    Partial Public Class cls_time_calculation

#Region "subs"
        ''' <summary>
        ''' Flags a scheduled day that has no presence-type records. When the shift carries value
        ''' GUIDs and no such record exists, the matching entries of lst_value_worth decide the
        ''' outcome for days before today. A presence value (Shiftshedule_Type 0) sets Fail and any
        ''' other type sets Finished, so a day with both kinds of value ends with both flags set. A
        ''' shift with no value GUIDs, or with at least one presence record, is left unchanged.
        ''' </summary>
        Private Shared Sub prss_check_zero_timerecords(ByRef shiftworth As Shiftshedule_Worth, ByVal lst_value_worth As List(Of system_config.cls_values))
            Try
                Dim lstPresenceType As New List(Of TimeRecords)
                shiftworth.cls_timebookings.pus_sort_list_timerecord()
                For Each timerecord In shiftworth.cls_timebookings.lst_timerecords
                    If timerecord.Inactive = False Then
                        ' Only active records of type 0, 98, 99, 100 or 101 count as presence
                        ' here, so records of the break types 8, 9 and 10 alone do not stop the
                        ' check.
                        If timerecord.Type = 98 OrElse timerecord.Type = 99 OrElse timerecord.Type = 100 OrElse timerecord.Type = 101 OrElse timerecord.Type = 0 Then
                            lstPresenceType.Add(timerecord)
                        End If
                    End If
                Next

                If shiftworth.List_Value_Guid.Count > 0 Then
                    If lstPresenceType.Count = 0 Then
                        Dim lst_value_shiftshedule As New List(Of system_config.cls_values)
                        ' Matches by Id with a nested scan. A GUID listed twice adds its value
                        ' twice, which changes nothing because the flags below are only ever set
                        ' to True.
                        For Each worthguid As Guid In shiftworth.List_Value_Guid
                            For Each value In lst_value_worth
                                If worthguid = value.Id Then
                                    lst_value_shiftshedule.Add(value)
                                End If
                            Next
                        Next

                        ' The string form of today's date converts back to today at midnight, so
                        ' only days strictly before today are judged and an empty current day
                        ' stays open.
                        If shiftworth.Date < Date.Now.ToShortDateString Then
                            For Each value In lst_value_shiftshedule
                                If value.Shiftshedule_Type = 0 Then 'presence
                                    shiftworth.cls_timebookings.Fail = True
                                Else
                                    shiftworth.cls_timebookings.Finished = True
                                End If
                            Next
                        End If
                    End If
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Aligns break bookings with the break windows in worktime.List_Break. firstRecord and
        ''' lastRecord are the day's outer bookings and are compared by reference, so they must be
        ''' objects from shiftworth.cls_timebookings.lst_timerecords. With Correct_breaktime off,
        ''' once the shift has ended, every record between first and last is retyped as a break.
        ''' With it on and at least two presence records, records are first matched or corrected to
        ''' each window. Windows still without a break then get two inserted break records, and
        ''' records inside booking windows are marked once the shift has ended.
        ''' </summary>
        Private Shared Sub prss_correct_break_pause_timerecords(ByRef shiftworth As Shiftshedule_Worth, ByRef worktime As cls_worktime, ByRef firstRecord As TimeRecords, _
                                                                ByRef lastRecord As TimeRecords, ByVal cls_timecalc_config As cls_timecalculation_configuration)
            Try
                Dim EndTime As Date
                Dim lst_timerecords As TimeRecords = Nothing
                With shiftworth.cls_timebookings
                    ' A night shift, or one whose from and to times are equal, ends on the next
                    ' day; for example, Bookingtime_to 06:00 on a night shift gives 06:00 on the
                    ' day after the booking date. The joined string is converted to Date
                    ' implicitly.
                    If .Bookingtime_nextday OrElse .Bookingtime_from = .Bookingtime_to Then
                        EndTime = .Bookingtime_to & ":00 " & .Date.AddDays(1)
                    Else
                        EndTime = .Bookingtime_to & ":00 " & .Date
                    End If
                End With

                If cls_timecalc_config.Correct_breaktime Then
                    ' The same presence filter as in prss_check_zero_timerecords decides whether
                    ' the correction runs at all.
                    Dim lstPresenceType As New List(Of TimeRecords)
                    shiftworth.cls_timebookings.pus_sort_list_timerecord()
                    For Each timerecord In shiftworth.cls_timebookings.lst_timerecords
                        If timerecord.Inactive = False Then
                            If timerecord.Type = 98 OrElse timerecord.Type = 99 OrElse timerecord.Type = 100 OrElse timerecord.Type = 101 OrElse timerecord.Type = 0 Then
                                lstPresenceType.Add(timerecord)
                            End If
                        End If
                    Next

                    ' Break correction needs at least two presence records; with fewer, the method
                    ' does nothing, not even the final marking.
                    If lstPresenceType.Count >= 2 Then
                        Dim BreakTime_from As TimeSpan
                        Dim BreakTime_to As TimeSpan
                        ' Collects each break window that is already covered by a break booking,
                        ' so the insertion pass below skips it. A window may be added several
                        ' times, which only matters as a yes/no test.
                        Dim lst_auto_break_timeperiod As New List(Of cls_worktime)
                        For Each timerecord In shiftworth.cls_timebookings.lst_timerecords
                            If timerecord.Inactive = False Then
                                For Each break In worktime.List_Break
                                    ' Window times are stored as hours and minutes, so ":00" is
                                    ' appended before parsing into a TimeSpan that can be compared
                                    ' with record times.
                                    BreakTime_from = TimeSpan.Parse(break.Worktime_from & ":00")
                                    BreakTime_to = TimeSpan.Parse(break.Worktime_to & ":00")

                                    ' Day case: the day's span strictly encloses the window, for
                                    ' example first 08:00, last 17:00 and a window from 12:00 to
                                    ' 12:30.
                                    If firstRecord.Time < BreakTime_from AndAlso lastRecord.Time > BreakTime_to Then
                                        ' A type 9 record exactly on the window start or end, or a
                                        ' type 8 record at or inside the window, counts as that
                                        ' window's break and is left unchanged.
                                        If timerecord.Type = 9 And (timerecord.Time = BreakTime_from Or timerecord.Time = BreakTime_to) Then
                                            lst_auto_break_timeperiod.Add(break)
                                        ElseIf timerecord.Type = 8 Then
                                            If timerecord.Time = BreakTime_from Then
                                                lst_auto_break_timeperiod.Add(break)
                                            ElseIf timerecord.Time = BreakTime_to Then
                                                lst_auto_break_timeperiod.Add(break)
                                            ElseIf timerecord.Time > BreakTime_from AndAlso timerecord.Time < BreakTime_to Then
                                                lst_auto_break_timeperiod.Add(break)
                                            End If
                                        ElseIf timerecord.Time < BreakTime_to AndAlso timerecord.Time > BreakTime_from AndAlso timerecord.Type <> 8 AndAlso ((timerecord Is firstRecord) OrElse timerecord.State = 0) Then
                                            timerecord.Time = BreakTime_from
                                            timerecord.Type = 9
                                            timerecord.Description = "Automatische Korrektur: Pause"
                                            shiftworth.cls_timebookings.Automatic_booking = True
                                            lst_auto_break_timeperiod.Add(break)
                                        End If
                                    ElseIf firstRecord.Time > lastRecord.Time AndAlso ((firstRecord.Time > BreakTime_from AndAlso lastRecord.Time > BreakTime_to) OrElse firstRecord.Time < BreakTime_from) Then
                                        If timerecord.Type = 9 And (timerecord.Time = BreakTime_from Or timerecord.Time = BreakTime_to) Then
                                            lst_auto_break_timeperiod.Add(break)
                                        ElseIf timerecord.Type = 8 Then
                                            If timerecord.Time = BreakTime_from Then
                                                lst_auto_break_timeperiod.Add(break)
                                            ElseIf timerecord.Time = BreakTime_to Then
                                                lst_auto_break_timeperiod.Add(break)
                                            ElseIf timerecord.Time > BreakTime_from AndAlso timerecord.Time < BreakTime_to Then
                                                lst_auto_break_timeperiod.Add(break)
                                            End If
                                        ElseIf timerecord.Time < BreakTime_to AndAlso timerecord.Time > BreakTime_from AndAlso timerecord.Type <> 8 Then
                                            If (timerecord Is firstRecord) OrElse timerecord.State = 0 Then
                                                timerecord.Time = BreakTime_from
                                                timerecord.Type = 9
                                                timerecord.Description = "Automatische Korrektur: Pause"
                                                shiftworth.cls_timebookings.Automatic_booking = True
                                                lst_auto_break_timeperiod.Add(break)
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        Next

                        ' Second pass: every window that no record covered gets a pair of inserted
                        ' break records, but only when the record before the window has State 1.
                        For Each break In worktime.List_Break
                            Dim dt_Time_from As Date = Date.MinValue
                            Dim dt_Time_to As Date = Date.MinValue
                            Dim boolAutoBreakTimeperiod As Boolean = False
                            For Each lst_auto_break In lst_auto_break_timeperiod
                                ' Identity comparison: a window counts as covered only if that
                                ' same cls_worktime object was collected in the first pass.
                                If lst_auto_break Is break Then
                                    boolAutoBreakTimeperiod = True
                                End If
                            Next
                            If Not boolAutoBreakTimeperiod Then
                                BreakTime_from = TimeSpan.Parse(break.Worktime_from & ":00")
                                BreakTime_to = TimeSpan.Parse(break.Worktime_to & ":00")
                                ' Overnight shift: each window end gets its own calendar date,
                                ' because clock times earlier than the first record's time fall
                                ' after midnight. With a first record at 22:00, a 02:00 window
                                ' start lands on the next day, while a 23:00 start stays on the
                                ' shift date.
                                If firstRecord.Time > lastRecord.Time Then
                                    If firstRecord.Time > BreakTime_from Then
                                        dt_Time_from = shiftworth.Date.AddDays(1).ToShortDateString & " " & BreakTime_from.ToString
                                    Else
                                        dt_Time_from = shiftworth.Date.ToShortDateString & " " & BreakTime_from.ToString
                                    End If
                                    If firstRecord.Time > BreakTime_to Then
                                        dt_Time_to = shiftworth.Date.AddDays(1).ToShortDateString & " " & BreakTime_to.ToString
                                    Else
                                        dt_Time_to = shiftworth.Date.ToShortDateString & " " & BreakTime_to.ToString
                                    End If

                                    For Each timerecord In shiftworth.cls_timebookings.lst_timerecords
                                        ' Only records with State below 3 take part.
                                        ' lst_timerecords holds the last such record at or before
                                        ' the window start, and every later record tests that same
                                        ' predecessor.
                                        If timerecord.State < 3 Then
                                            If timerecord.Datetime <= dt_Time_from Then
                                                lst_timerecords = timerecord
                                            Else
                                                If Not lst_timerecords Is Nothing Then
                                                    ' When that predecessor has State 1, the window's
                                                    ' start and end are inserted as type 9 records dated
                                                    ' from dt_Time_from and dt_Time_to, and the day
                                                    ' fails with Fail_number 5.
                                                    If lst_timerecords.State = 1 Then
                                                        Dim new_timerecord = TimeRecords.pusf_create_new_timerecord(shiftworth)
                                                        new_timerecord.booking_datetime = dt_Time_from
                                                        new_timerecord.Date = dt_Time_from.Date.ToShortDateString
                                                        new_timerecord.Time = BreakTime_from
                                                        new_timerecord.Type = 9
                                                        new_timerecord.Description = "Automatische Buchung: Pause"
                                                        shiftworth.cls_timebookings.lst_timerecords.Add(new_timerecord)

                                                        new_timerecord = TimeRecords.pusf_create_new_timerecord(shiftworth)
                                                        new_timerecord.booking_datetime = dt_Time_to
                                                        new_timerecord.Date = dt_Time_to.Date.ToShortDateString
                                                        new_timerecord.Time = BreakTime_to
                                                        new_timerecord.Type = 9
                                                        new_timerecord.Description = "Automatische Buchung: Pause"
                                                        shiftworth.cls_timebookings.lst_timerecords.Add(new_timerecord)

                                                        shiftworth.cls_timebookings.Fail = True
                                                        shiftworth.cls_timebookings.Fail_number = 5
                                                        If cls_timecalc_config.Show_exception_automatic_booking_break Then
                                                            timetracking.cls_timetracking_protocol.prss_write_timetracking_protocol(shiftworth.cls_timebookings, _
                                                                                                                    "Eine automatische Buchung der Pausen wurde bei dem Mitarbeiter benötigt.", _
                                                                                                                    True)
                                                        End If
                                                        ' Leaving the loop at once is required: the list
                                                        ' being enumerated has just grown, and a List(Of T)
                                                        ' enumerator throws on its next step after such a
                                                        ' change. It also limits the insertion to one pair
                                                        ' per window.
                                                        Exit For
                                                    End If
                                                End If
                                            End If
                                        End If
                                    Next
                                ElseIf firstRecord.Time < BreakTime_from AndAlso lastRecord.Time > BreakTime_to Then
                                    BreakTime_from = TimeSpan.Parse(break.Worktime_from & ":00")
                                    BreakTime_to = TimeSpan.Parse(break.Worktime_to & ":00")
                                    lst_timerecords = Nothing

                                    For Each timerecord In shiftworth.cls_timebookings.lst_timerecords
                                        If timerecord.State < 3 Then
                                            If timerecord.Time <= BreakTime_from Then
                                                lst_timerecords = timerecord
                                            Else
                                                If Not lst_timerecords Is Nothing Then
                                                    If lst_timerecords.State = 1 Then
                                                        Dim new_timerecord = TimeRecords.pusf_create_new_timerecord(shiftworth)
                                                        With new_timerecord
                                                            ' The break time string and the shift date are
                                                            ' joined and parsed into the booking date-time, so
                                                            ' both inserted records sit on the shift date.
                                                            .booking_datetime = Date.Parse(break.Worktime_from & " " & shiftworth.Date.ToShortDateString)
                                                            .Date = shiftworth.Date
                                                            .Time = BreakTime_from
                                                            .Type = 9
                                                            .Description = "Automatische Buchung: Pause"
                                                        End With
                                                        shiftworth.cls_timebookings.lst_timerecords.Add(new_timerecord)

                                                        new_timerecord = TimeRecords.pusf_create_new_timerecord(shiftworth)
                                                        With new_timerecord
                                                            .booking_datetime = Date.Parse(break.Worktime_to & " " & shiftworth.Date.ToShortDateString)
                                                            .Date = shiftworth.Date
                                                            .Time = BreakTime_to
                                                            .Type = 9
                                                            .Description = "Automatische Buchung: Pause"
                                                        End With
                                                        shiftworth.cls_timebookings.lst_timerecords.Add(new_timerecord)
                                                        shiftworth.cls_timebookings.Fail = True
                                                        shiftworth.cls_timebookings.Fail_number = 5
                                                        If cls_timecalc_config.Show_exception_automatic_booking_break Then
                                                            timetracking.cls_timetracking_protocol.prss_write_timetracking_protocol(shiftworth.cls_timebookings, _
                                                                                                                    "Eine automatische Buchung der Pausen wurde bei dem Mitarbeiter benötigt.", _
                                                                                                                    True)
                                                        End If
                                                        Exit For
                                                    End If
                                                End If
                                            End If
                                        End If
                                    Next

                                End If
                            End If
                        Next

                        ' Type 0 records inside the windows' booking ranges become type 10 only
                        ' after the shift end, so a shift still in progress is not retyped.
                        If EndTime < Date.Now Then
                            prss_mark_break(firstRecord, lastRecord, shiftworth, worktime)
                        End If
                    End If
                Else
                    If EndTime < Date.Now Then
                        ' With correction switched off, once the shift has ended, every record
                        ' other than the first and last becomes a type 10 record.
                        prss_mark_break(firstRecord, lastRecord, shiftworth, worktime, break_mark_options.mark_all_between_first_last_record)
                    End If

                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Retypes records as type 10 according to break_mark_option, matching firstRecord and
        ''' lastRecord by reference. The correction pass uses the default mark_unmarked, and the
        ''' path with correction switched off uses mark_all_between_first_last_record.
        ''' </summary>
        Private Shared Sub prss_mark_break(ByVal firstRecord As TimeRecords, ByVal lastRecord As TimeRecords, ByRef shiftworth As Shiftshedule_Worth, _
                                           ByVal worktime As cls_worktime, _
                                           Optional ByVal break_mark_option As break_mark_options = break_mark_options.mark_unmarked)
            Try
                Select Case break_mark_option
                    Case break_mark_options.mark_unmarked
                        For Each timerecord In shiftworth.cls_timebookings.lst_timerecords
                            For Each break In worktime.List_Break
                                ' Bounds are inclusive and come from the break's Bookingtime_from
                                ' and Bookingtime_to, not the Worktime_ times used for correction.
                                ' Only active type 0 records change; for example, a type 0 record
                                ' at 12:15 in a 12:00 to 12:45 range becomes type 10.
                                If timerecord.Time >= TimeSpan.Parse(break.Bookingtime_from) AndAlso timerecord.Time <= TimeSpan.Parse(break.Bookingtime_to) AndAlso _
                                   timerecord.Type = 0 AndAlso timerecord.Inactive = False Then
                                    timerecord.Type = 10
                                End If
                            Next
                        Next

                    Case break_mark_options.mark_all_between_first_last_record
                        Dim I As Integer = 0
                        For Each timerecord In shiftworth.cls_timebookings.lst_timerecords
                            ' Inactive records are retyped here as well. With only the first and
                            ' last record in the list, nothing changes.
                            If timerecord IsNot firstRecord AndAlso timerecord IsNot lastRecord Then
                                I += 1
                                timerecord.Type = 10
                            End If
                        Next
                    Case break_mark_options.mark_all_break
                End Select
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Judges, once the shift has ended, whether the day's bookings are complete, and sets
        ''' Fail_number, Fail and Finished. Only active records are counted, and types 8, 9 and 10
        ''' count toward both totals. Each later failing check overwrites Fail_number, so a day with
        ''' an odd record count and an odd break count ends with 8, not 7. Protocol entries are
        ''' written only when the matching Show_exception_ option is on.
        ''' </summary>
        Private Shared Sub prss_check_complete_timebooking(ByRef shiftworth As Shiftshedule_Worth, ByVal worktime As cls_worktime, ByVal cls_timecalc_config As cls_timecalculation_configuration)
            Try
                Dim countrecords As Integer = 0
                Dim countbreak As Integer = 0
                Dim EndTime As Date
                For Each timecord In shiftworth.cls_timebookings.lst_timerecords
                    If timecord.Inactive = False Then
                        countrecords += 1
                        If timecord.Type = 8 Or timecord.Type = 9 Or timecord.Type = 10 Then
                            countbreak += 1
                        End If
                    End If
                Next

                ' Same end-time rule as in the correction routine, but read from worktime instead
                ' of the booking object.
                If worktime.Bookingtime_nextday OrElse worktime.Bookingtime_from = worktime.Bookingtime_to Then
                    EndTime = worktime.Bookingtime_to & ":00 " & shiftworth.Date.AddDays(1)
                Else
                    EndTime = worktime.Bookingtime_to & ":00 " & shiftworth.Date
                End If

                If EndTime < Date.Now Then
                    ' No active records although work was planned (Worktime_summary above 0) marks
                    ' the employee absent with Fail_number 11 and skips the break and empty-day
                    ' checks in the Else branch. The odd-count checks below still run, and zero is
                    ' even, so they do not fire.
                    If countrecords = 0 AndAlso shiftworth.cls_timebookings.Worktime_summary > 0 Then
                        shiftworth.cls_timebookings.Fail_number = 11
                        shiftworth.cls_timebookings.Fail = True
                        If cls_timecalc_config.Show_exception_not_present Then
                            timetracking.cls_timetracking_protocol.prss_write_timetracking_protocol(shiftworth.cls_timebookings, _
                            "Der Mitarbeiter war nicht anwesend. - " & shiftworth.Date.ToShortDateString, True)
                        End If
                    Else
                        ' A day that has records but no break record fails with 6 only when the
                        ' worktime defines at least one break.
                        If countbreak = 0 AndAlso worktime.List_Break.Count > 0 Then
                            shiftworth.cls_timebookings.Fail_number = 6
                            shiftworth.cls_timebookings.Fail = True
                            If cls_timecalc_config.Show_exception_no_break_booking Then
                                timetracking.cls_timetracking_protocol.prss_write_timetracking_protocol(shiftworth.cls_timebookings, _
                                "Der Mitarbeiter hat keine Pausenbuchung durchgeführt. - " & shiftworth.Date.ToShortDateString, True)
                            End If
                        End If
                        ' A day with nothing planned and nothing booked counts as finished.
                        If countrecords = 0 AndAlso shiftworth.cls_timebookings.Worktime_summary = 0 Then
                            shiftworth.cls_timebookings.Finished = True
                        End If
                    End If
                    ' Records come in start and end pairs, so an odd count such as 3 (3 Mod 2 = 1)
                    ' is reported as an incomplete work booking with Fail_number 7.
                    If countrecords Mod 2 > 0 Then
                        shiftworth.cls_timebookings.Fail_number = 7
                        shiftworth.cls_timebookings.Fail = True
                        If cls_timecalc_config.Show_exception_incomplete_booking_work Then
                            timetracking.cls_timetracking_protocol.prss_write_timetracking_protocol(shiftworth.cls_timebookings, _
                            "Der Mitarbeiter hat eine unvollständige Arbeitszeitenbuchung. - " & shiftworth.Date.ToShortDateString, True)
                        End If
                    End If
                    ' The same pairing rule applied to break records gives Fail_number 8.
                    If countbreak Mod 2 > 0 Then
                        shiftworth.cls_timebookings.Fail_number = 8
                        shiftworth.cls_timebookings.Fail = True
                        If cls_timecalc_config.Show_exception_incomplete_booking_break Then
                            timetracking.cls_timetracking_protocol.prss_write_timetracking_protocol(shiftworth.cls_timebookings, _
                            "Der Mitarbeiter hat eine unvollständige Pausenbuchung. - " & shiftworth.Date.ToShortDateString, True)
                        End If
                    End If
                End If

                ' In this code Fail is only ever set to True, so a Fail left by an earlier step
                ' also keeps the day from being Finished. A faultless day is finished only if it
                ' lies before today, even when its end time has already passed.
                If Not shiftworth.cls_timebookings.Fail Then
                    If shiftworth.Date < Date.Now.ToShortDateString Then
                        shiftworth.cls_timebookings.Finished = True
                    End If

                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Derives Add_overtime and Work_overtime_minute for one booking day once its end has
        ''' passed; an empty employee GUID leaves the object untouched. Both inner Try blocks
        ''' swallow errors. If the end time cannot be built, EndTime keeps Date's default value,
        ''' which is earlier than now, so the calculation still runs.
        ''' </summary>
        Public Shared Sub puss_calculate_overtime_bookings(ByRef timebookings As cls_time_booking)
            Dim EndTime As Date
            Try
                If Not timebookings.Id_employee = Guid.Empty Then
                    Try
                        If timebookings.Bookingtime_nextday OrElse timebookings.Bookingtime_from = timebookings.Bookingtime_to Then
                            ' When Bookingtime_to equals default_timestring, midnight is used
                            ' instead of the stored time.
                            If timebookings.Bookingtime_to = default_timestring Then
                                EndTime = "00:00:00 " & timebookings.Date.AddDays(1)
                            Else
                                EndTime = timebookings.Bookingtime_to & ":00 " & timebookings.Date.AddDays(1)
                            End If
                        Else
                            If timebookings.Bookingtime_to = default_timestring Then
                                EndTime = "00:00:00 " & timebookings.Date
                            Else
                                EndTime = timebookings.Bookingtime_to & ":00 " & timebookings.Date
                            End If
                        End If
                    Catch ex As Exception
                    End Try

                    Try
                        If EndTime < Date.Now Then
                            With timebookings
                                ' With planned time, overtime is all counted minutes minus the
                                ' planned summary. For example, 500 work minutes plus 30 holiday
                                ' minutes against a Worktime_summary of 480 gives 50, and fewer
                                ' minutes give a negative value. When Working_time equals
                                ' Worktime_summary, the Else branch sets zero even if the minute
                                ' totals differ.
                                If .Working_time > 0 AndAlso .Working_time <> .Worktime_summary Then
                                    .Add_overtime = True
                                    .Work_overtime_minute = (.Work_minute + .Sick_minute + .School_minute + .Holiday_minute + .Shorttime_Minute + .Other_minute + .Nowork_minute) - .Worktime_summary
                                ' Without planned working time, the stored Overtime_minute is
                                ' taken over as it is.
                                ElseIf .Working_time = 0 AndAlso .Overtime_minute <> 0 Then
                                    .Add_overtime = True
                                    .Work_overtime_minute = .Overtime_minute
                                Else
                                    .Add_overtime = False
                                    .Work_overtime_minute = 0
                                End If
                            End With
                        End If
                    Catch ex As Exception
                    End Try

                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Recalculates and stores one day's overtime after the shift end. It refreshes the
        ''' booking's overtime fields, then deletes from tbl_td_overtime by the ID of the entry
        ''' filled for the employee and date. A new entry is written only for a non-zero result. A
        ''' Nothing worktime leaves EndTime at Date's default, which lies in the past, so the day is
        ''' still processed.
        ''' </summary>
        Public Shared Sub prss_check_overtime_bookings(ByRef shiftworth As Shiftshedule_Worth, ByVal worktime As cls_worktime)
            Try
                Dim EndTime As Date
                If Not worktime Is Nothing Then
                    If worktime.Bookingtime_nextday OrElse worktime.Bookingtime_from = worktime.Bookingtime_to Then
                        EndTime = worktime.Bookingtime_to & ":00 " & shiftworth.Date.AddDays(1)
                    Else
                        EndTime = worktime.Bookingtime_to & ":00 " & shiftworth.Date
                    End If
                End If
                If EndTime < Date.Now Then
                    puss_calculate_overtime_bookings(shiftworth.cls_timebookings)

                    Dim lst_itemvalue As New List(Of database.cls_item_value)
                    lst_itemvalue.Add(New database.cls_item_value With {.item = "id_employee", .value = shiftworth.cls_timebookings.Id_employee})
                    lst_itemvalue.Add(New database.cls_item_value With {.item = "date_timebooking", .value = shiftworth.cls_timebookings.Date})
                    Dim cls_overtime As New cls_overtime
                    ' The item/value pairs select by employee and booking date, and the filled
                    ' object's ID then serves as the delete key.
                    variables.cls_database_global.pus_fill_class(cls_overtime, "tbl_td_overtime", Nothing, lst_itemvalue, Nothing, Nothing)
                    lst_itemvalue.Clear()
                    lst_itemvalue.Add(New database.cls_item_value With {.item = "id", .value = cls_overtime.ID})
                    variables.cls_database_global.puf_delete_class("tbl_td_overtime", lst_itemvalue, False)

                    ' A zero result writes nothing, so after the delete the day keeps no overtime
                    ' entry.
                    If shiftworth.cls_timebookings.Work_overtime_minute <> 0 Then
                        cls_overtime = New cls_overtime
                        With cls_overtime
                            .ID = Guid.NewGuid
                            .ID_Employee = shiftworth.cls_timebookings.Id_employee
                            .Date_Timebooking = shiftworth.cls_timebookings.Date
                            .ID_Creator = system_config.pcls_credentials.id_user
                            ' Creation and edit stamps carry only the date part, converted back
                            ' from the short date string.
                            .Creationdate = Date.Now.ToShortDateString
                            .ID_Editor = system_config.pcls_credentials.id_user
                            .Editdate = Date.Now.ToShortDateString
                            .Bookingdate = shiftworth.cls_timebookings.Date
                            .Bookingtype = 1 '0=Zeitkonto, 1=ÜberStd
                            ' Work_overtime_minute may be negative here; it is handed to
                            ' pusf_convert_minute_to_decimal as it is.
                            .Bookingworth = timetracking_functions.pusf_convert_minute_to_decimal(shiftworth.cls_timebookings.Work_overtime_minute)
                            .Payout = shiftworth.cls_timebookings.Add_payout
                            .isNew = True
                        End With

                        ' The list is rebuilt with the same employee and date pairs, which serve
                        ' as the key for the save.
                        lst_itemvalue.Clear()
                        lst_itemvalue.Add(New database.cls_item_value With {.item = "id_employee", .value = shiftworth.cls_timebookings.Id_employee})
                        lst_itemvalue.Add(New database.cls_item_value With {.item = "date_timebooking", .value = shiftworth.cls_timebookings.Date})

                        variables.cls_database_global.pus_save_class(cls_overtime, "tbl_td_overtime", Nothing, lst_itemvalue, False)
                    End If
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
#End Region

    End Class
End Class
End Namespace
