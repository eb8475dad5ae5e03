' Works out one employee's day from raw time stamps and turns the result into a report row, loads
' day records from the database, and tracks whether a record and its stamps need saving.
' pus_calculate_timerecords drives the calculation in a fixed order. It calls
' pus_sort_list_timerecord, pairs the active work stamps into Working_time, sets Start_Output and
' End_Output, then calls prs_calculate_break to deduct pause and break pairs. After that it hands
' the object to cls_time_calculation.puss_calculate_overtime_bookings and finally raises
' timebooking_changed. lst_timerecords is shared by the calculation, the first and last lookups,
' pus_AcceptChanges and puf_getChangestate, and To_cls_Personalstamm reads the fields this
' calculation leaves behind.
Imports ixledor.database
Imports ixledor.[global].variables

Namespace data

    Partial Public Class timetracking


#Region " Classes "

        Partial Public Class cls_time_booking
            Inherits cls_functions

            ''' <summary>
            ''' Holds the time stamps for this booking. pus_sort_list_timerecord sorts it in place
            ''' and rewrites each stamp's State, both calculation methods read it, and
            ''' pus_AcceptChanges and puf_getChangestate pass it to cls_database_global.
            ''' </summary>
            Public lst_timerecords As New List(Of TimeRecords)
            ''' <summary>
            ''' Holds stamps queued for deletion. Any entry makes puf_getChangestate return True,
            ''' and only pus_AcceptChanges clears it here.
            ''' </summary>
            Public lst_timebookings_delete As New List(Of TimeRecords)

            ''' <summary>
            ''' Writes go through prs_Property_Changed, together with the property name, only while
            ''' _manual_calculation is False. While the flag is True, an assignment is dropped
            ''' without error and the old value stays.
            ''' </summary>
            Public Property Target_Time_Decimal As Decimal
                Get
                    Return _Target_Time_Decimal
                End Get
                Set(value As Decimal)
                    If _manual_calculation = False Then
                        prs_Property_Changed(_Target_Time_Decimal, value, NameOf(Target_Time_Decimal))
                    End If
                End Set
            End Property


            ''' <summary>
            ''' Classconstructor...
            ''' </summary>
            Public Sub New()

                ' Gives the object a fresh id. Clearing _manual_calculation lets
                ' Target_Time_Decimal accept writes.
                _id = Guid.NewGuid
                _manual_calculation = False
            End Sub


            ''' <summary>
            ''' Erstellt ein Zeitbuchungs-Objekt mit vordefinierten Werten...
            ''' </summary>
            Public Sub New(default_worth As Boolean)


                ' With False, no field is assigned, so _id keeps Guid.Empty. pusf_get_timebooking
                ' depends on this to recognise that nothing was loaded into the object.
                If default_worth Then

                    _id = Guid.NewGuid
                    _id_shiftshedule = Guid.Empty
                    _worktime_from = default_timestring
                    _worktime_to = default_timestring
                    _worktime_nextday = False
                    _bookingtime_to = default_timestring
                    _bookingtime_from = default_timestring
                    _bookingtime_nextday = False
                    _breaktime_summary = 0
                    _work = 0
                    _holiday = 0
                    _school = 0
                    _education = 0
                    _sick = 0
                    _other = 0

                    _work_minute = 0
                    _holiday_minute = 0
                    _school_minute = 0
                    _education_minute = 0
                    _sick_minute = 0
                    _other_minute = 0

                    ' Parsing "00:00:00" yields a zero TimeSpan, so a new default booking starts
                    ' and ends at midnight with zero durations.
                    _start = TimeSpan.Parse("00:00:00")
                    _end = TimeSpan.Parse("00:00:00")
                    _break = 0
                    _working_time = 0
                    _finished = False
                    _automatic_booking = False

                    _overtime = 0
                    _overtime_minute = 0
                    _nowork = 0
                    _nowork_minute = 0

                    _manual_calculation = False

                End If

            End Sub


            ''' <summary>
            ''' Berechnet die Zeitwerte auf Basis der Zeitaufzeichnungen
            ''' </summary>
            Public Sub pus_calculate_timerecords()
                ' Collects only active stamps whose Type is 0, 98, 99, 100 or 101. Because sorting
                ' happens first, this list is in chronological order, which the pairing below
                ' requires.
                Dim lst_records As New List(Of TimeRecords)
                Try

                    ' Must run before the filter and pairing. Otherwise stamps would be paired out
                    ' of time order and the intervals could come out negative or wrong. It also
                    ' renumbers State on every stamp.
                    pus_sort_list_timerecord()

                    For Each item In lst_timerecords
                        If item.Inactive = False Then
                            If item.Type = 98 OrElse item.Type = 99 OrElse
                                item.Type = 100 OrElse item.Type = 101 OrElse item.Type = 0 Then
                                lst_records.Add(item)
                            End If
                        End If
                    Next

                    Dim start_date, end_date As TimeRecords
                    start_date = Nothing
                    end_date = Nothing

                    Dim int_working_time As Integer = 0
                    ' Pairs stamps as (0,1), (2,3) and so on. The extra i = i + 1 inside the loop,
                    ' plus the loop's own step, advances by two. Example: 08:00, 12:00, 12:30,
                    ' 16:45 give 240 + 255 = 495 minutes. With 08:00, 12:00, 13:00 the lone 13:00
                    ' stamp has no partner and adds nothing, so the total is 240.
                    For i As Integer = 0 To lst_records.Count - 1

                        If i + 1 <= lst_records.Count - 1 Then
                            start_date = lst_records(i)
                            end_date = lst_records(i + 1)

                            ' Subtracts full Datetime values, so a pair that crosses midnight
                            ' still gives a positive span. CInt rounds fractional minutes to the
                            ' nearest whole number, with halves going to the even neighbour.
                            int_working_time += CInt(end_date.Datetime.Subtract(start_date.Datetime).TotalMinutes)
                            i = i + 1

                        End If
                    Next

                    ' Arbeitszeit eintragen...
                    Working_time = int_working_time

                    ' One stamp shows its own time as start and default_timestring as end. Two or
                    ' more show the first and last filtered stamp. None resets both to
                    ' default_timestring. Formatting errors are swallowed so the calculation can
                    ' continue.
                    If lst_records.Count = 1 Then
                        Try
                            Start_Output = lst_records.Item(0).Datetime.ToString("HH:mm")
                            End_Output = default_timestring
                        Catch ex As Exception

                        End Try
                    ElseIf lst_records.Count > 1 Then
                        Try
                            Start_Output = lst_records.Item(0).Datetime.ToString("HH:mm")
                            End_Output = lst_records.Item(lst_records.Count - 1).Datetime.ToString("HH:mm")
                        Catch ex As Exception

                        End Try
                    Else
                        Try
                            Start_Output = default_timestring
                            End_Output = default_timestring
                        Catch ex As Exception

                        End Try
                    End If


                    ' Must come after Working_time is assigned, because the break step subtracts
                    ' from it. Its errors are swallowed so the overtime step still runs.
                    Try
                        prs_calculate_break()
                    Catch ex As Exception
                    End Try

                    Try
                        ' Receives this object only after working time, pause and break are final,
                        ' so it sees the net figures.
                        Call cls_time_calculation.puss_calculate_overtime_bookings(Me)
                    Catch ex As Exception
                    End Try

                    Try
                        ' Raised last so that listeners read the completed values. An exception
                        ' thrown by a handler is swallowed here.
                        RaiseEvent timebooking_changed()
                    Catch ex As Exception
                    End Try


                Catch ex As Exception
                    Throw ex
                End Try

            End Sub


            ''' <summary>
            ''' Sums time between pairs of active pause stamps (Type 8, 9 or 10) into Pause and
            ''' pairs of Type 9999 stamps into Break. Each total is taken off Working_time in turn.
            ''' It reads lst_timerecords directly and depends on the caller having sorted it so that
            ''' pairs are chronological.
            ''' </summary>
            Private Sub prs_calculate_break()
                Try

                    Dim lst_pause_recors As New List(Of TimeRecords)
                    Dim lst_break_recors As New List(Of TimeRecords)

                    Dim var_count As Integer = 0

                    For Each item In lst_timerecords
                        ' Or and And evaluate both sides, which is harmless here because every
                        ' operand is a plain property read.
                        If ((item.Type = 9 Or item.Type = 8 Or item.Type = 10) And item.Inactive = False) Then
                            lst_pause_recors.Add(item)
                        ElseIf item.Type = 9999 And item.Inactive = False Then
                            lst_break_recors.Add(item)
                        End If
                    Next

                    ' Pause berechnen...
                    var_count = lst_pause_recors.Count
                    If var_count > 0 Then
                        Dim var_pause As Integer = 0
                        ' Both branches pair (0,1), (2,3) and so on. With an odd count the loop
                        ' stops at var_count - 2, so the last unpaired stamp is ignored. Example:
                        ' three pause stamps 12:00, 12:30 and 15:00 count only the 12:00 to 12:30
                        ' pair.
                        If var_count Mod 2 = 0 Then
                            For i As Integer = 0 To var_count - 1 Step 2
                                var_pause = var_pause + timetracking_functions.pusf_timespan_subtract(lst_pause_recors(i).Time, lst_pause_recors(i + 1).Time)
                            Next
                        Else
                            For i As Integer = 0 To var_count - 2 Step 2
                                var_pause = var_pause + timetracking_functions.pusf_timespan_subtract(lst_pause_recors(i).Time, lst_pause_recors(i + 1).Time)
                            Next
                        End If
                        ' Pause is always overwritten, so repeated calculations do not accumulate.
                        Me.Pause = var_pause

                        ' Deducts the pause only when Working_time is positive and at least as
                        ' large. Example: 30 working and 45 pause leaves Working_time at 30 rather
                        ' than making it negative.
                        If Me.Working_time > 0 AndAlso Me.Working_time >= Me.Pause Then
                            ' Wird die Arbeitszeit benötigt?
                            Me.Working_time = Me.Working_time - Me.Pause
                        End If

                    Else

                        ' With no pause stamps, Pause is reset to 0 so a value from an earlier run
                        ' does not survive.
                        Me.Pause = 0

                    End If

                    ' Pause berechnen...
                    var_count = lst_break_recors.Count
                    ' Type 9999 stamps are paired the same way, with the same rule that an odd
                    ' trailing stamp is dropped. The result goes into Break instead of Pause.
                    If var_count > 0 Then
                        Dim var_pause As Integer = 0
                        If var_count Mod 2 = 0 Then
                            For i As Integer = 0 To var_count - 1 Step 2
                                var_pause = var_pause + timetracking_functions.pusf_timespan_subtract(lst_break_recors(i).Time, lst_break_recors(i + 1).Time)
                            Next
                        Else
                            For i As Integer = 0 To var_count - 2 Step 2
                                var_pause = var_pause + timetracking_functions.pusf_timespan_subtract(lst_break_recors(i).Time, lst_break_recors(i + 1).Time)
                            Next
                        End If
                        Me.Break = var_pause

                    Else

                        Me.Break = 0

                    End If

                    ' Break is taken from the value already reduced by Pause, under the same
                    ' non-negative guard. Example: 495 working, 30 pause and 15 break gives 495 -
                    ' 30 = 465, then 465 - 15 = 450.
                    If Me.Working_time > 0 AndAlso Me.Working_time >= Me.Break Then
                        ' Wird die Arbeitszeit benötigt?
                        Me.Working_time = Me.Working_time - Me.Break
                    End If


                Catch ex As Exception
                    Throw ex
                End Try

            End Sub


            ''' <summary>
            ''' Überschreibt die AcceptChanges-Funktion...
            ''' </summary>
            Public Overrides Sub pus_AcceptChanges()
                ' Runs the base acceptance first, then accepts the stamp list, then empties the
                ' deletion queue. This clears the two list-based conditions that
                ' puf_getChangestate checks.
                Try

                    MyBase.pus_AcceptChanges()

                    ' Geänderte Zeiterfassungsstempel bestätigen...
                    Call cls_database_global.pus_Accept_Changes(lst_timerecords)

                    ' Once cleared, pending deletions no longer make puf_getChangestate return
                    ' True.
                    lst_timebookings_delete.Clear()

                Catch ex As Exception
                    Throw ex
                End Try
            End Sub

            ''' <summary>
            ''' Überschreibt die bestehende Klassenfunktion "puf_get_ChangeState"
            ''' </summary>
            ''' <returns>Datensatzstatus als Boolean</returns>
            Public Overrides Function puf_getChangestate() As Boolean
                Try

                    ' Reports a change if this record is changed or new, if cls_database_global
                    ' finds a changed stamp, or if deletions are queued. The cheap own-state
                    ' checks come first and return early.
                    If Me.isChanged Or Me.isNew Then Return True

                    If cls_database_global.puf_Get_ChangeState(Me.lst_timerecords) Then Return True

                    If Me.lst_timebookings_delete.Count > 0 Then Return True


                    Return False
                Catch ex As Exception
                    Throw ex
                End Try
            End Function

            ''' <summary>
            ''' Builds one cls_personalstamm row for this employee and day from the calculated
            ''' fields. It returns Nothing when the loaded employee has personnel number 0. Call it
            ''' after pus_calculate_timerecords so the working time and overtime values are current.
            ''' </summary>
            Public Function To_cls_Personalstamm() As cls_personalstamm
                Try

                    Dim text_sp As String = " / "
                    Dim text As String = ""
                    Dim abw_minuten_norm As Integer = 0

                    Dim tmp_personalstamm As New cls_personalstamm ' neue Personalstammklasse!
                    Dim tmp_employee As New staff.cls_employee
                    Dim lst_holidays As New List(Of cls_regular_holiday)
                    Dim lst_conditions As New List(Of cls_item_value)
                    Dim tmp_shiftshedule As New Shiftshedule_Worth
                    Dim lst_shifts As New List(Of system_config.cls_values)

                    ' Loads the configured values under "shiftshedule_type". The shift loop
                    ' further down matches shift ids against this list to pick the labels written
                    ' into Sp_wert.
                    lst_shifts = timetracking_functions.pusf_Fill_List_ValueWorth("shiftshedule_type")
                    ' The regular worktime is multiplied by 60 into minutes; for example, 8
                    ' becomes 480. That figure is the divisor for the day fractions and the
                    ' reference for the Langzeitkonto check.
                    Dim decimal_max_work_minutes As Decimal = cls_time_calculation.pusf_get_regular_worktime(Me._id_employee)
                    decimal_max_work_minutes = decimal_max_work_minutes * 60

                    ' The employee is loaded by id first, because Personalnr and Name are copied
                    ' from it below.
                    tmp_employee.pus_Fill(Me._id_employee)

                    With tmp_personalstamm
                        ' Each call creates a new row id, so converting the same booking twice
                        ' gives two distinct rows.
                        .ID = Guid.NewGuid
                        .Id_tbl_sd_mitarbeiter = Me._id_employee

                        'Setzen des Datums...
                        .Datum = Me._date

                        'Setzen der Personalnummer...
                        .Personalnr = tmp_employee.Number

                        'Bestimmen des Namens...
                        .Name = tmp_employee.Name & " " & tmp_employee.Firstname

                        ' Datensätze immer anzeigen...
                        .Anzeigen = True

                        ' A personnel number of 0 is taken to mean no employee. The partly filled
                        ' row is discarded and Nothing is returned.
                        If .Personalnr = 0 Then

                            ' Person nicht vorhanden...
                            Return Nothing

                        Else

                            ' With no working time and negative overtime, the hours value shows
                            ' the missing time as a positive duration. Example: overtime -480 is
                            ' negated to 480 minutes, converted to a time string and parsed into a
                            ' TimeSpan. If neither branch applies, Wert and Wert_Stunden keep 0
                            ' and TimeSpan.Zero.
                            If Me._working_time = 0 AndAlso Me._overtime_minute < 0 Then
                                ' Es wurde keine Loggzeit gebucht, also muss das Soll angezogen werden
                                .Wert_Stunden = TimeSpan.Parse(timetracking_functions.pusf_convert_minute_to_timestring(Me._overtime_minute * -1))
                                .Wert = Me._overtime

                            ElseIf Me._working_time > 0 Then
                                ' Arbeitszeit oder Stempelzeit wurde registriert.
                                .Wert_Stunden = TimeSpan.Parse(timetracking_functions.pusf_convert_minute_to_timestring(Me._working_time))
                                ' Logged or stamped working time takes priority for display, and
                                ' Wert comes from _work rather than _overtime.
                                .Wert = Me._work

                            End If

                            'Urlaub...
                            .Urlaub_stunden = TimeSpan.Parse(timetracking_functions.pusf_convert_minute_to_timestring(Me._holiday_minute))
                            ' Holiday is carried both as a TimeSpan built from the minutes and as
                            ' the decimal value stored on the booking.
                            .Urlaub_stundendecimal = Me._holiday

                            'Krank...
                            .Krank_stunden = TimeSpan.Parse(timetracking_functions.pusf_convert_minute_to_timestring(Me._sick_minute))
                            .Krank_stundendecimal = Me._sick

                            'Extrafrei...
                            abw_minuten_norm = Me._school_minute + Me._education_minute + Me._other_minute
                            ' School, education and other absence are combined into one
                            ' extra-leave figure in decimals and, via abw_minuten_norm, in
                            ' minutes. Example: 60 + 0 + 30 gives 90 minutes.
                            .Extrafrei_stundendecimal = Me._school + Me._education + Me._other
                            .Extrafrei_stunden = TimeSpan.Parse(timetracking_functions.pusf_convert_minute_to_timestring(abw_minuten_norm))

                            'Wochentage ermitteln...
                            Select Case Me._date.DayOfWeek
                                ' Exactly one weekday flag is set, matching the booking date. The
                                ' other six stay False.
                                Case DayOfWeek.Monday
                                    .Montag = True

                                Case DayOfWeek.Tuesday
                                    .Dienstag = True

                                Case DayOfWeek.Wednesday
                                    .Mittwoch = True

                                Case DayOfWeek.Thursday
                                    .Donnerstag = True

                                Case DayOfWeek.Friday
                                    .Freitag = True

                                Case DayOfWeek.Saturday
                                    .Samstag = True

                                Case DayOfWeek.Sunday
                                    .Sonntag = True

                            End Select

                            'Feiertage ermitteln...
                            lst_holidays = cls_regular_holiday.pusf_get_holidays_for_year_from_db(system_config.pcls_credentials.id_client, system_config.pcls_credentials.id_location, Me._date.Year, cls_regular_holiday.Country_States.Bayern)
                            ' The holiday list is fetched for the credentials' client and
                            ' location, the booking year and the fixed state Bayern. Dates are
                            ' compared with =, so any time part must match too. If several entries
                            ' match, the last one's Worth wins.
                            For Each item As cls_regular_holiday In lst_holidays
                                If item.Holiday_date = Me._date Then
                                    .Feiertag_kennzeichen = True
                                    .Feiertag = item.Worth
                                End If
                            Next

                            'Prüfen, ob Minus...
                            If decimal_max_work_minutes * -1 = Me._overtime_minute Then 'normales Minus
                                ' The flag is set only when overtime minutes are exactly the
                                ' negated regular minutes. Example: with 480 regular minutes, -480
                                ' sets it, but -479 or -960 do not.
                                .Langzeitkonto = True
                            End If

                            ' Schichten anzeigen...
                            With lst_conditions
                                ' The shift schedule lookup is filtered by employee and booking
                                ' date.
                                .Clear()
                                .Add(New cls_item_value With {.item = "ID_Employee", .value = Me._id_employee})
                                .Add(New cls_item_value With {.item = "Date", .value = Me._date})
                            End With

                            ' Hinzufügen der berechneten Sollzeit
                            cls_database_global.pus_fill_class(Of Shiftshedule_Worth)(tmp_shiftshedule, "tbl_td_shiftshedule", Nothing, lst_conditions, Nothing, Nothing)
                            ' Each shift id in the loaded schedule is compared with every
                            ' configured entry. Matches with Show set and Shiftshedule_Type above
                            ' 0 append their Worth plus " / ". An id listed twice is appended
                            ' twice.
                            For Each guid_shiftshedule In tmp_shiftshedule.List_Value_Guid
                                For Each cls_shiftshedule In lst_shifts
                                    If cls_shiftshedule.Id = guid_shiftshedule AndAlso (cls_shiftshedule.Show And cls_shiftshedule.Shiftshedule_Type > 0) Then
                                        text = text & cls_shiftshedule.Worth & "" & text_sp
                                    End If
                                Next
                            Next

                            ' A nonzero _work is rounded to two places and appended after the
                            ' shift labels. Example: labels "A / " with work 7.456 give "A /
                            ' 7.46", with the decimal separator following the current culture.
                            ' With zero work, every " / " is removed, so "A / B / " becomes "AB".
                            If Me._work <> 0 Then
                                text = text & System.Math.Round(Me._work, 2).ToString("G")

                            Else
                                text = text.Replace(" / ", "")
                            End If
                            ' Trim(" ") strips only space characters, so an empty or space-only
                            ' result stores Nothing instead of an empty string.
                            If text.Trim(" ") = "" Then
                                .Sp_wert = Nothing
                            Else
                                .Sp_wert = text
                            End If

                            ' Holiday minutes become a fraction of the regular day. Example: 240 /
                            ' 480 gives 0.5. When there are zero minutes, Urlaub is left at its
                            ' default 0.
                            If Me._holiday_minute <> 0 Then
                                .Urlaub = Me._holiday_minute / decimal_max_work_minutes
                            End If

                            ' Sick minutes are turned into a fraction of the regular day the same
                            ' way, and the field is skipped when there are no sick minutes.
                            If Me._sick_minute <> 0 Then
                                .Krank = Me._sick_minute / decimal_max_work_minutes
                            End If

                            ' The combined extra-leave minutes from school, education and other
                            ' become a fraction of the regular day. Example: 90 / 480 = 0.1875.
                            If abw_minuten_norm <> 0 Then
                                .Extrafrei = abw_minuten_norm / decimal_max_work_minutes
                            End If

                        End If
                    End With

                    ' Reached only for an existing employee, because the personnel number 0 case
                    ' has already returned Nothing.
                    Return tmp_personalstamm

                Catch ex As Exception
                    Throw ex
                End Try
            End Function


            ''' <summary>
            ''' Ermittelt den ersten Zeitstempel aus der Aufzählung...
            ''' </summary>
            ''' <returns>Erster Zeitstempel als TimeRecords oder NULL</returns>
            Public Function puf_get_first_timerecord() As TimeRecords
                Try

                    Dim result As TimeRecords = Nothing

                    ' Returns Nothing for a missing list and also when every stamp is inactive.
                    ' The scan does not need the list to be sorted.
                    If Me.lst_timerecords Is Nothing Then Return Nothing

                    For Each item In lst_timerecords

                        If item.Inactive = False Then
                            ' The first active stamp seeds the result. Because the comparison is
                            ' strict, a later stamp with the same time does not replace it, so
                            ' ties go to list order.
                            If result Is Nothing Then
                                result = item
                            ElseIf result.Datetime > item.Datetime Then
                                result = item
                            End If
                        End If

                    Next


                    Return result
                Catch ex As Exception
                    Throw ex
                End Try
            End Function

            ''' <summary>
            ''' Ermittelt den letzten (neusten) Zeitstempel
            ''' </summary>
            ''' <returns>Zeitstempel als TimeRecords oder NULL</returns>
            Public Function puf_get_last_timerecord() As TimeRecords
                Try

                    Dim result As TimeRecords = Nothing

                    ' Mirrors puf_get_first_timerecord but keeps the latest Datetime. It returns
                    ' Nothing for a missing list or when all stamps are inactive.
                    If Me.lst_timerecords Is Nothing Then Return Nothing

                    For Each item In lst_timerecords

                        If item.Inactive = False Then
                            ' The strict < keeps the earlier-listed stamp when two share the
                            ' latest time.
                            If result Is Nothing Then
                                result = item
                            ElseIf result.Datetime < item.Datetime Then
                                result = item
                            End If
                        End If

                    Next


                    Return result
                Catch ex As Exception
                    Throw ex
                End Try
            End Function

            ''' <summary>
            ''' Sortiert die Zeitbuchungen aufsteigend nach Uhrzeiten
            ''' </summary>
            Public Sub pus_sort_list_timerecord()
                Try

                    ' Sorts ascending by Datetime. List.Sort is not stable, so stamps with equal
                    ' times may change their relative order.
                    Me.lst_timerecords.Sort(Function(x As TimeRecords, y As TimeRecords) x.Datetime.CompareTo(y.Datetime))

                    ' Active stamps get alternating State values in time order, starting with 1.
                    ' Example: four active stamps get 1, 0, 1, 0. The counter skips inactive
                    ' stamps, so they do not break the alternation.
                    Dim state_next As Integer = 0

                    For Each item In Me.lst_timerecords
                        If item.Inactive = False Then
                            If state_next = 0 Then
                                state_next = 1
                            Else
                                state_next = 0
                            End If
                            item.State = state_next
                        Else
                            ' Inactive stamps are reset to enu_stamp_state.Nothing unless their
                            ' State is Absence or AbsenceEnds, which are preserved.
                            If item.State <> enu_stamp_state.Absence And item.State <> enu_stamp_state.AbsenceEnds Then
                                item.State = enu_stamp_state.[Nothing]
                            End If
                        End If
                    Next

                Catch ex As Exception
                    Throw ex
                End Try
            End Sub


            ''' <summary>
            ''' Prüft, ob ein Zeitobjekt für eine bestimmtes Datum vorhanden ist
            ''' </summary>
            ''' <param name="idEmployee">ID-Employee als Guid</param>
            ''' <param name="selectedDate">Date</param>
            ''' <returns>Zeitbuchung (cls_time_booking) wenn Buchungen vorhanden, ansonsten NULL</returns>
            Public Shared Function pusf_get_timebooking(idEmployee As Guid, selectedDate As Date) As cls_time_booking
                Try

                    ' Start_Output and End_Output are passed to pus_fill_class as the
                    ' selected-items argument for this load.
                    Dim lst_selected_items As New List(Of String)
                    lst_selected_items.Add("Start_Output")
                    lst_selected_items.Add("End_Output")


                    Dim lst_condition_items As New List(Of cls_item_value)
                    lst_condition_items.Add(New cls_item_value With {.item = "id_employee", .value = idEmployee})
                    lst_condition_items.Add(New cls_item_value With {.item = "date", .value = selectedDate})

                    ' Built with False so no defaults are assigned and the id stays Guid.Empty
                    ' unless the fill finds a row.
                    Dim tmp_time_booking As New cls_time_booking(False)
                    cls_database_global.pus_fill_class(Of cls_time_booking)(tmp_time_booking, cls_time_booking.con_Table, lst_selected_items, lst_condition_items, Nothing, Nothing)
                    ' Change tracking is accepted right after loading, so the values just read are
                    ' not reported as pending edits.
                    tmp_time_booking.pus_AcceptChanges()

                    ' An empty id means no record matched this employee and date, and the caller
                    ' receives Nothing.
                    If tmp_time_booking.Id = Guid.Empty Then

                        Return Nothing

                    Else

                        Return tmp_time_booking

                    End If

                Catch ex As Exception
                    Throw ex
                End Try
            End Function
            ''' <summary>
            ''' Loads every booking for the employee whose date lies in the inclusive range from
            ''' dateFrom to dateTo. It passes True as the extra final argument to pus_fill_class and
            ''' returns the list created here, which may be empty.
            ''' </summary>
            Public Shared Function pusf_get_timebooking(idEmployee As Guid, dateFrom As Date, dateTo As Date) As List(Of cls_time_booking)
                Try

                    Dim lst_selected_items As New List(Of String)
                    lst_selected_items.Add("Start_Output")
                    lst_selected_items.Add("End_Output")


                    Dim lst_condition_items As New List(Of cls_item_value)
                    lst_condition_items.Add(New cls_item_value With {.item = "id_employee", .value = idEmployee})
                    lst_condition_items.Add(New cls_item_value With {.item = "date", .value = dateFrom, .[Operator] = cls_item_value.Operator_Type.GreaterOrEqualTo})
                    lst_condition_items.Add(New cls_item_value With {.item = "date", .value = dateTo, .[Operator] = cls_item_value.Operator_Type.SmallerOrEqualTo})

                    Dim tmp_time_booking As New List(Of cls_time_booking)
                    cls_database_global.pus_fill_class(Of cls_time_booking)(tmp_time_booking, cls_time_booking.con_Table, lst_selected_items, lst_condition_items, Nothing, Nothing, True)
                    ' Accepts changes on the whole loaded list so none of the fresh records counts
                    ' as modified.
                    cls_database_global.pus_Accept_Changes(tmp_time_booking)

                    Return tmp_time_booking

                Catch ex As Exception
                    Throw ex
                End Try
            End Function


            Partial Public Class cls_personalstamm
                Inherits cls_functions

                ''' <summary>
                ''' cls_personalstamm is a plain data holder with one row per employee and day. Its
                ''' properties only read and write these fields. To_cls_Personalstamm does not set
                ''' Abteilung, Bemerkung, Gesperrt, Feiertag_stunden or Feiertag_stundendecimal, so
                ''' they keep their default values.
                ''' </summary>
                Private _id As Guid
                Private _id_tbl_sd_mitarbeiter As Guid
                Private _personalnr As Integer
                Private _name As String
                Private _abteilung As String
                Private _datum As DateTime
                Private _sp_wert As String
                Private _wert As Decimal
                Private _wert_stunden As TimeSpan
                Private _bemerkung As String
                Private _urlaub As Decimal
                Private _urlaub_stunden As TimeSpan
                Private _urlaub_stundendecimal As Decimal
                Private _krank As Decimal
                Private _krank_stunden As TimeSpan
                Private _krank_stundendecimal As Decimal
                Private _extrafrei As Decimal
                Private _extrafrei_stunden As TimeSpan
                Private _extrafrei_stundendecimal As Decimal
                Private _feiertag As Decimal
                Private _feiertag_stunden As TimeSpan
                Private _feiertag_stundendecimal As Decimal
                Private _gesperrt As Boolean
                Private _anzeigen As Boolean
                Private _montag As Boolean
                Private _dienstag As Boolean
                Private _mittwoch As Boolean
                Private _donnerstag As Boolean
                Private _freitag As Boolean
                Private _samstag As Boolean
                Private _sonntag As Boolean
                Private _feiertag_kennzeichen As Boolean
                Private _langzeitkonto As Boolean

                Public Property ID As Guid
                    Get
                        Return _id
                    End Get
                    Set(value As Guid)
                        _id = value
                    End Set
                End Property
                Public Property Id_tbl_sd_mitarbeiter As Guid
                    Get
                        Return _id_tbl_sd_mitarbeiter
                    End Get
                    Set(value As Guid)
                        _id_tbl_sd_mitarbeiter = value
                    End Set
                End Property
                Public Property Personalnr As Integer
                    Get
                        Return _personalnr
                    End Get
                    Set(value As Integer)
                        _personalnr = value
                    End Set
                End Property
                Public Property Name As String
                    Get
                        Return _name
                    End Get
                    Set(value As String)
                        _name = value
                    End Set
                End Property
                Public Property Abteilung As String
                    Get
                        Return _abteilung
                    End Get
                    Set(value As String)
                        _abteilung = value
                    End Set
                End Property
                Public Property Datum As DateTime
                    Get
                        Return _datum
                    End Get
                    Set(value As DateTime)
                        _datum = value
                    End Set
                End Property
                ''' <summary>
                ''' Holds the shift labels joined by " / ", optionally followed by the rounded work
                ''' value. To_cls_Personalstamm stores Nothing instead of a blank string.
                ''' </summary>
                Public Property Sp_wert As String
                    Get
                        Return _sp_wert
                    End Get
                    Set(value As String)
                        _sp_wert = value
                    End Set
                End Property
                Public Property Wert As Decimal
                    Get
                        Return _wert
                    End Get
                    Set(value As Decimal)
                        _wert = value
                    End Set
                End Property
                ''' <summary>
                ''' Holds the displayed duration: working time when some is recorded, otherwise the
                ''' missing time from negative overtime.
                ''' </summary>
                Public Property Wert_Stunden As TimeSpan
                    Get
                        Return _wert_stunden
                    End Get
                    Set(value As TimeSpan)
                        _wert_stunden = value
                    End Set
                End Property
                Public Property Bemerkung As String
                    Get
                        Return _bemerkung
                    End Get
                    Set(value As String)
                        _bemerkung = value
                    End Set
                End Property
                ''' <summary>
                ''' Holds holiday as a fraction of the regular day in minutes, for example 0.5 for
                ''' 240 of 480. It is 0 when no holiday minutes exist.
                ''' </summary>
                Public Property Urlaub As Decimal
                    Get
                        Return _urlaub
                    End Get
                    Set(value As Decimal)
                        _urlaub = value
                    End Set
                End Property
                Public Property Urlaub_stunden As TimeSpan
                    Get
                        Return _urlaub_stunden
                    End Get
                    Set(value As TimeSpan)
                        _urlaub_stunden = value
                    End Set
                End Property
                Public Property Urlaub_stundendecimal As Decimal
                    Get
                        Return _urlaub_stundendecimal
                    End Get
                    Set(value As Decimal)
                        _urlaub_stundendecimal = value
                    End Set
                End Property
                Public Property Krank As Decimal
                    Get
                        Return _krank
                    End Get
                    Set(value As Decimal)
                        _krank = value
                    End Set
                End Property
                Public Property Krank_stunden As TimeSpan
                    Get
                        Return _krank_stunden
                    End Get
                    Set(value As TimeSpan)
                        _krank_stunden = value
                    End Set
                End Property
                Public Property Krank_stundendecimal As Decimal
                    Get
                        Return _krank_stundendecimal
                    End Get
                    Set(value As Decimal)
                        _krank_stundendecimal = value
                    End Set
                End Property
                Public Property Extrafrei As Decimal
                    Get
                        Return _extrafrei
                    End Get
                    Set(value As Decimal)
                        _extrafrei = value
                    End Set
                End Property
                Public Property Extrafrei_stunden As TimeSpan
                    Get
                        Return _extrafrei_stunden
                    End Get
                    Set(value As TimeSpan)
                        _extrafrei_stunden = value
                    End Set
                End Property
                Public Property Extrafrei_stundendecimal As Decimal
                    Get
                        Return _extrafrei_stundendecimal
                    End Get
                    Set(value As Decimal)
                        _extrafrei_stundendecimal = value
                    End Set
                End Property
                Public Property Feiertag As Decimal
                    Get
                        Return _feiertag
                    End Get
                    Set(value As Decimal)
                        _feiertag = value
                    End Set
                End Property
                Public Property Feiertag_stunden As TimeSpan
                    Get
                        Return _feiertag_stunden
                    End Get
                    Set(value As TimeSpan)
                        _feiertag_stunden = value
                    End Set
                End Property
                Public Property Feiertag_stundendecimal As Decimal
                    Get
                        Return _feiertag_stundendecimal
                    End Get
                    Set(value As Decimal)
                        _feiertag_stundendecimal = value
                    End Set
                End Property
                Public Property Gesperrt As Boolean
                    Get
                        Return _gesperrt
                    End Get
                    Set(value As Boolean)
                        _gesperrt = value
                    End Set
                End Property
                Public Property Anzeigen As Boolean
                    Get
                        Return _anzeigen
                    End Get
                    Set(value As Boolean)
                        _anzeigen = value
                    End Set
                End Property
                Public Property Montag As Boolean
                    Get
                        Return _montag
                    End Get
                    Set(value As Boolean)
                        _montag = value
                    End Set
                End Property
                Public Property Dienstag As Boolean
                    Get
                        Return _dienstag
                    End Get
                    Set(value As Boolean)
                        _dienstag = value
                    End Set
                End Property
                Public Property Mittwoch As Boolean
                    Get
                        Return _mittwoch
                    End Get
                    Set(value As Boolean)
                        _mittwoch = value
                    End Set
                End Property
                Public Property Donnerstag As Boolean
                    Get
                        Return _donnerstag
                    End Get
                    Set(value As Boolean)
                        _donnerstag = value
                    End Set
                End Property
                Public Property Freitag As Boolean
                    Get
                        Return _freitag
                    End Get
                    Set(value As Boolean)
                        _freitag = value
                    End Set
                End Property
                Public Property Samstag As Boolean
                    Get
                        Return _samstag
                    End Get
                    Set(value As Boolean)
                        _samstag = value
                    End Set
                End Property
                Public Property Sonntag As Boolean
                    Get
                        Return _sonntag
                    End Get
                    Set(value As Boolean)
                        _sonntag = value
                    End Set
                End Property
                Public Property Feiertag_kennzeichen As Boolean
                    Get
                        Return _feiertag_kennzeichen
                    End Get
                    Set(value As Boolean)
                        _feiertag_kennzeichen = value
                    End Set
                End Property
                ''' <summary>
                ''' Set only when the day's overtime minutes equal exactly the negated regular daily
                ''' minutes.
                ''' </summary>
                Public Property Langzeitkonto As Boolean
                    Get
                        Return _langzeitkonto
                    End Get
                    Set(value As Boolean)
                        _langzeitkonto = value
                    End Set
                End Property
                ''' <summary>
                ''' The constructor leaves every field at its default, and To_cls_Personalstamm
                ''' fills the row field by field.
                ''' </summary>
                Public Sub New()
                End Sub

            End Class


        End Class


#End Region


    End Class

End Namespace
