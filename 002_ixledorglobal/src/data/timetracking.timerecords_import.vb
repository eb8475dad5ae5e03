' Moves raw clock-ins from a temporary table into the time-record table and links those records to
' scheduled time bookings. pusf_load_tmp_timerecords_to_tbl_td_timerecords copies each temporary
' row into a copy table unless an equal one is already there. It then converts the rows, deleting
' each temporary row as it goes, resolves the employee from the card assignment in force at
' booking time, and saves records not yet present. Finally it walks the shift schedule over the
' affected dates so each day's bookings get their record references. TimeRecords adds loading by
' booking, creation from a shift value, and a check that stops two records in a row from having
' the same state. Queries go either through cls_database_global helpers with cls_item_value filter
' lists or through direct SqlClient commands.
Imports ixledor.database
Imports ixledor.database.Global_Functions
Imports ixledor.[global].variables

Namespace data
Partial Class timetracking

#Region "Classes"

    Partial Public Class TimeRecords
        Inherits ixledor.database.cls_functions

        ''' <summary>
        ''' Checks this record's State against the employee's preceding record, then inverts the
        ''' state of the rows loaded for the same timestamp and employee. The connection opened here
        ''' is closed in Finally if it is still open, including when a validation exception leaves
        ''' the method.
        ''' </summary>
        Private Sub prs_set_State()

            Dim conn As New SqlClient.SqlConnection(cls_database_global.conn_str)

            Try

                Dim last_timestamp As DateTime

                Dim current_value As Integer = 0
                Dim next_value As Integer = 0

                Dim mySqlCommand As New SqlClient.SqlCommand

                ' Becomes True when the employee has no earlier record. That switches the check
                ' from the "must differ from predecessor" rule to the "first record" rule.
                Dim first_data_set As Boolean = False

                ' conn.State = 0 is ConnectionState.Closed, which is the state of a freshly
                ' created connection.
                If conn.State = 0 Then conn.Open()

                With mySqlCommand

                    .Connection = conn

                    .Parameters.Add("@Param1", SqlDbType.DateTime)
                    ' The predecessor search uses the Datetime property, while the table fill
                    ' further down filters by the _datetime field.
                    .Parameters("@Param1").Value = Datetime

                    .Parameters.AddWithValue("@Param2", _id_employee)

                    'Letzer Datensatz
                    .CommandText = "SELECT MAX([Datetime]) FROM tbl_td_timerecords WHERE [Datetime] < @Param1 AND ID_Employee = @Param2"

                    ' With no earlier record MAX gives NULL: the earliest SQL Server date is used, where no record is found.
                    last_timestamp = DateTime.Parse(If(pusf_check_DBNULL(.ExecuteScalar()), SqlTypes.SqlDateTime.MinValue.Value).ToString())

                    'aktueller Status
                    .Parameters("@Param1").Value = last_timestamp
                    ' Reuses @Param1, which now holds the predecessor's timestamp, to read its
                    ' State. With no predecessor it holds the minimum SQL date, no row matches,
                    ' and the first-record case applies.
                    .CommandText = "SELECT State FROM tbl_td_timerecords WHERE [Datetime] = @Param1 AND ID_Employee = @Param2"

                    If pusf_check_DBNULL(.ExecuteScalar()) Is Nothing Then
                        first_data_set = True
                    Else
                        ' The scalar is queried a second time, and its string form is converted
                        ' implicitly to Integer, so a stored 1 gives current_value = 1.
                        current_value = pusf_check_DBNULL(.ExecuteScalar()).ToString()
                    End If

                End With

                If first_data_set = False Then
                    ' Two records in a row may not have the same state. A predecessor of 1 with a
                    ' new State of 1 throws; a predecessor of 1 with a new State of 0 passes. The
                    ' message says the selected state already exists on the predecessor.
                    If current_value = State Then Throw New Exception("Der ausgewählte Status ist bereits beim Vorgänger vorhanden.")
                Else
                    ' For an employee's first record, State 0 is rejected and any other value
                    ' passes.
                    If State = 0 Then Throw New Exception("Der erste Datensatz muss immer den Status 'Kommt' haben.")
                End If

                Dim dt As DataTable

                With mySqlCommand

                    ' Loads the rows matching this record's _datetime and _id_employee; these are
                    ' the rows whose State is rewritten below.
                    dt = cls_database_global.puf_fill_datatable(Nothing, "tbl_td_timerecords",
                                                                    New List(Of cls_item_value) From {
                                                                        New cls_item_value() With {.item = "Datetime", .value = _datetime},
                                                                        New cls_item_value() With {.item = "ID_Employee", .value = _id_employee}},
                                                                    Nothing,
                                                                    Nothing)

                    .Connection = conn

                    ' The parameters from the validation queries are cleared so the UPDATE gets
                    ' its own typed set.
                    .Parameters.Clear()

                    .Parameters.Add("@Param1", SqlDbType.Int)
                    .Parameters.Add("@Param2", SqlDbType.DateTime)
                    .Parameters.AddWithValue("@Param3", _id_employee)

                    .CommandText = "UPDATE tbl_td_timerecords SET State = @Param1 WHERE [Datetime] = @Param2 AND ID_Employee = @Param3"

                    ' Each row's state is inverted: 0 becomes 1, 1 becomes 0, and any other value
                    ' is written back unchanged. The UPDATE matches by timestamp and employee, so
                    ' all rows sharing that pair receive the value computed for the current row.
                    For Each dr As DataRow In dt.Rows

                        next_value = dr("State")

                        If next_value = 0 Then
                            next_value = 1
                        ElseIf next_value = 1 Then
                            next_value = 0
                        End If

                        .Parameters("@Param1").Value = next_value
                        .Parameters("@Param2").Value = dr("Datetime")

                        .ExecuteNonQuery()

                    Next

                End With

            Catch ex As Exception
                Throw ex
            Finally
                If conn.State = System.Data.ConnectionState.Open Then conn.Close()
            End Try

        End Sub

        ''' <summary>
        ''' Returns the records of one time booking, sorted by Datetime in ascending order, with
        ''' pus_AcceptChanges called on each so they start out without pending changes. With
        ''' onlyActive set, an Inactive = False filter is added before the booking filter.
        ''' idTimebooking is passed ByRef but is only read.
        ''' </summary>
        Public Shared Function pusf_fill_timerecords(ByRef idTimebooking As Guid, Optional onlyActive As Boolean = False) As List(Of TimeRecords)

            Try

                Dim lst_val As New List(Of cls_item_value)

                If onlyActive Then lst_val.Add(New cls_item_value With {.item = "Inactive", .value = False})

                lst_val.Add(New cls_item_value With {.item = "id_timebooking", .value = idTimebooking})

                Dim ret As New List(Of TimeRecords)

                cls_database_global.pus_fill_class(ret, "tbl_td_timerecords", Nothing, lst_val, Nothing, Nothing, True)

                ' The sort happens in memory after the fill, so the order doesn't depend on the
                ' query.
                ret.Sort(Function(x, y) x.Datetime.CompareTo(y.Datetime))

                For Each cls As ixledor.database.cls_functions In ret
                    cls.pus_AcceptChanges()
                Next

                Return ret

            Catch ex As Exception
                Throw ex
            End Try

        End Function

        ''' <summary>
        ''' Builds an unsaved record for a shift value: a new Guid, an empty device id, and the
        ''' employee, booking id and date taken from shiftworth, with isNew set.
        ''' shiftworth.cls_timebookings must not be Nothing, or reading its Id throws.
        ''' </summary>
        Public Shared Function pusf_create_new_timerecord(shiftworth As Shiftshedule_Worth) As TimeRecords
            Try

                Return New TimeRecords With {.Id = Guid.NewGuid(), .Id_device = Guid.Empty, .Id_employee = shiftworth.Id_employee, .Id_Timebooking = shiftworth.cls_timebookings.Id, .Date = shiftworth.Date, .isNew = True}

            Catch ex As Exception
                Throw ex
            End Try
        End Function

    End Class

    Partial Public Class cls_get_time_class

        Private WithEvents _cls_tool_timerecording As New timetracking.cls_timerecordingtool
        Private _list_records As New List(Of timetracking.cls_temp_timerecord)

        'eindeutig
        Private Shared Function prsf_convert_tmp_timerecords_to_tbl_td_timerecords(lst_TempTimerecords As List(Of cls_temp_timerecord)) As List(Of TimeRecords)

            ' Converts temporary rows to TimeRecords and deletes each source row from
            ' tbl_tmp_timerecording right after converting it, all on one connection. The
            ' temporary State goes into Type, while State and Id_employee are left unset; the
            ' caller fills in the employee.
            Try

                Dim lst_Timerecords As New List(Of TimeRecords)

                Using conn As New SqlClient.SqlConnection(cls_database_global.conn_str)

                    If conn.State = ConnectionState.Closed Then conn.Open()

                    Using mysqlcommand As New SqlClient.SqlCommand("DELETE FROM tbl_tmp_timerecording WHERE ID = @Param", conn)

                        ' Guid.Empty is only the starting value; each pass sets the real Id before
                        ' the command runs.
                        mysqlcommand.Parameters.AddWithValue("@Param", Guid.Empty)

                        For Each ttr As cls_temp_timerecord In lst_TempTimerecords

                            Dim tr As New TimeRecords
                            With tr
                                .Id = Guid.NewGuid()
                                .Id_device = ttr.ID_Device
                                .Cardnumber = ttr.Cardnumber
                                ' Only the time of day of the parsed value is kept.
                                .Time = System.DateTime.Parse(ttr.Time_str).TimeOfDay
                                ' Time_str and Date_str are parsed with the current culture. A
                                ' value that fails to parse throws and ends the loop, and the rows
                                ' converted before it have already been deleted by then.
                                .Date = System.DateTime.Parse(ttr.Date_str)
                                .Type = ttr.State
                                ' The time span and the short date string are joined into one text
                                ' and parsed back into a single date and time. The round trip
                                ' depends on the current culture reading its own short date
                                ' format.
                                .booking_datetime = System.DateTime.Parse(.Time.ToString("\.hh\:mm\:ss") + " " + .Date.ToShortDateString())
                            End With

                            'Füge tr zur Liste hinzu
                            lst_Timerecords.Add(tr)

                            ' The delete is keyed by the temporary row's Id, so only that source
                            ' row is removed.
                            mysqlcommand.Parameters("@Param").Value = ttr.Id
                            mysqlcommand.ExecuteNonQuery()

                        Next

                    End Using

                End Using

                Return lst_Timerecords

            Catch ex As Exception
                Throw ex
            End Try

        End Function

        'eindeutig
        Private Shared Function prsf_convert_tmp_timerecords_to_tbl_td_timerecords(TempTimerecords As cls_temp_timerecord, Type As Integer, IdEmployee As Guid) As TimeRecords

            ' Builds one record from a temporary row with a given Type and employee. Unlike the
            ' list overload, it copies the temporary State into State and deletes nothing.
            Try

                Dim tr As New TimeRecords
                With tr
                    .Id = Guid.NewGuid()
                    .Id_employee = IdEmployee
                    .Id_device = TempTimerecords.ID_Device
                    .Cardnumber = TempTimerecords.Cardnumber
                    .Time = System.DateTime.Parse(TempTimerecords.Time_str).TimeOfDay
                    .Date = System.DateTime.Parse(TempTimerecords.Date_str)
                    .Type = Type
                    .State = TempTimerecords.State
                    ' Uses the same time-plus-date text round trip as the list overload.
                    .booking_datetime = System.DateTime.Parse(.Time.ToString("\.hh\:mm\:ss") + " " + .Date.ToShortDateString())
                End With

                Return tr

            Catch ex As Exception
                Throw ex
            End Try

        End Function

        'bearbeitet 05.11.2022
        Public Shared Function pusf_load_tmp_timerecords_to_tbl_td_timerecords() As List(Of TimeRecords)

            ' Runs the whole import: copy, convert, resolve the employee, save, then relink
            ' bookings. It returns every converted record, including those skipped below as
            ' already present.
            Try

                Dim TmpTimeRecords As New List(Of cls_temp_timerecord)
                ' All temporary rows are loaded, with no filter.
                cls_database_global.pus_fill_class(TmpTimeRecords, "tbl_tmp_timerecording", Nothing, Nothing, Nothing, Nothing, True)

                Dim where As New List(Of cls_item_value) From {New cls_item_value With {.item = "id"}}

                ' A temporary row counts as already copied when the copy table has a row with the
                ' same card number, date text and time text.
                Dim eindeutigkeitskriterien As New List(Of cls_item_value)
                eindeutigkeitskriterien.Add(New cls_item_value With {.item = "cardnumber"})
                eindeutigkeitskriterien.Add(New cls_item_value With {.item = "date_str"})
                eindeutigkeitskriterien.Add(New cls_item_value With {.item = "time_str"})

                For Each TmpTimeRecord As cls_temp_timerecord In TmpTimeRecords

                    ' The criteria list is reused across iterations; only its values change.
                    eindeutigkeitskriterien(0).value = TmpTimeRecord.Cardnumber
                    eindeutigkeitskriterien(1).value = TmpTimeRecord.Date_str
                    eindeutigkeitskriterien(2).value = TmpTimeRecord.Time_str

                    Dim Count As Integer = cls_database_global.puf_select_aggregate(Of Integer)("*",
                                                                                                 "tbl_td_timerecords_copy",
                                                                                                 eindeutigkeitskriterien,
                                                                                                 IDatabase.aggregate_type.count)

                    ' Only unseen rows are copied, so running the import twice doesn't duplicate
                    ' rows in the copy table.
                    If Count = 0 Then

                        'Kopiere temporäre Buchung
                        where(0).value = TmpTimeRecord.Id
                        cls_database_global.pus_save_class(TmpTimeRecord, "tbl_td_timerecords_copy", Nothing, Nothing, True, Nothing, False)

                    End If

                Next

                ' The conversion deletes the temporary rows, so after this call they are gone from
                ' the temporary table whether or not they are saved below.
                Dim TimeRecords As List(Of TimeRecords) = cls_get_time_class.prsf_convert_tmp_timerecords_to_tbl_td_timerecords(TmpTimeRecords)

                ' In the target table a record counts as a duplicate when both booking_datetime
                ' and the card number match an existing row.
                eindeutigkeitskriterien.Clear()
                eindeutigkeitskriterien.Add(New cls_item_value With {.item = "booking_datetime"})
                eindeutigkeitskriterien.Add(New cls_item_value With {.item = "cardnumber"})

                where.Clear()

                ' The timecard filter selects rows for this card whose creationtime is earlier
                ' than the booking, that is, card assignments that already existed when the card
                ' was used.
                where.Add(New cls_item_value With {.item = "cardserialnumber"})
                where.Add(New cls_item_value With {.item = "creationtime", .Operator = cls_item_value.Operator_Type.smallerthan})

                For Each TimeRecord As TimeRecords In TimeRecords

                    eindeutigkeitskriterien(0).value = TimeRecord.booking_datetime
                    eindeutigkeitskriterien(1).value = TimeRecord.Cardnumber

                    where(0).value = TimeRecord.Cardnumber
                    where(1).value = TimeRecord.booking_datetime
                    ' The employee lookup below changes this operator inside the loop, so it is
                    ' set back to smallerthan for every record.
                    where(1).Operator = cls_item_value.Operator_Type.smallerthan

                    Dim Count As Integer = cls_database_global.puf_select_aggregate(Of Integer)("*",
                                                                                                "tbl_td_timerecords",
                                                                                                eindeutigkeitskriterien,
                                                                                                IDatabase.aggregate_type.count)

                    ' Records already present are skipped; new ones get an employee and are saved.
                    If Count = 0 Then

                        'Finde gültigste id_employee Referenz (vgl. Timecard)

                        Dim creationtime As Datetime = cls_database_global.puf_select_aggregate(Of Datetime)("creationtime", "tbl_md_employee_timecard", where, IDatabase.aggregate_type.max)

                        ' The latest timecard creation before the booking identifies who held the
                        ' card at that moment. For example, a card assigned to one employee and
                        ' later reassigned to another maps each booking to whoever held it at
                        ' booking time.
                        If creationtime <> Nothing Then

                            ' The creation-time filter is switched to operator value 0 and given
                            ' the found timestamp, and id_employee is then read with that filter.
                            where(1).Operator = 0
                            where(1).value = creationtime

                            Dim id_employee As Guid = cls_database_global.puf_get_scalar_object(Of Guid)("id_employee", "tbl_md_employee_timecard", where, Nothing)

                            ' A default Guid means the timecard gave no employee; the card number
                            ' is then looked up as an employee number in tbl_md_employee.
                            If id_employee <> Nothing Then
                                'Der MA wurde gefunden (vgl. Timecard)
                                TimeRecord.Id_employee = id_employee
                            Else
                                'Der MA wurde nicht gefunden
                                TimeRecord.Id_employee = cls_database_global.puf_get_scalar_object(Of Guid)("id", "tbl_md_employee", New List(Of cls_item_value) From {New cls_item_value With {.item = "number", .value = TimeRecord.Cardnumber}}, Nothing)
                            End If

                            ' The record is saved with whichever employee id the lookups returned.
                            cls_database_global.pus_save_class(TimeRecord, "tbl_td_timerecords", Nothing, Nothing, True)

                        Else
                            'Der Mitarbeiter wurde nicht gefunden
                            TimeRecord.Id_employee = cls_database_global.puf_get_scalar_object(Of Guid)("id", "tbl_md_employee", New List(Of cls_item_value) From {New cls_item_value With {.item = "number", .value = TimeRecord.Cardnumber}}, Nothing)

                            ' Same fallback and save as above, for cards with no timecard entry
                            ' before the booking.
                            cls_database_global.pus_save_class(TimeRecord, "tbl_td_timerecords", Nothing, Nothing, True)

                        End If

                    End If

                Next

                ' Nothing here means DateTime.MinValue; if both bounds stay at MinValue, there
                ' were no records.
                Dim timestamp_min As DateTime = Nothing
                Dim timestamp_max As DateTime = Nothing

                If TimeRecords IsNot Nothing Then

                    For Each td As TimeRecords In TimeRecords

                        ' The first record sets both bounds and later ones widen them. For
                        ' example, dates D+1, D and D+3 give a minimum of D and a maximum of D+3.
                        If timestamp_max = Nothing AndAlso timestamp_min = Nothing Then

                            timestamp_max = td.Date
                            timestamp_min = td.Date

                        Else

                            If timestamp_max < td.Date Then
                                timestamp_max = td.Date
                            End If


                            If timestamp_min > td.Date Then
                                timestamp_min = td.Date
                            End If

                        End If

                    Next

                End If

                ' With no records, the relink covers the last seven days. Assigning the short date
                ' string back to dt_From cuts it to midnight, so at 14:30 the range runs from
                ' midnight seven days ago to midnight today.
                If timestamp_min = Nothing AndAlso timestamp_max = Nothing Then
                    Dim dt_From As DateTime = DateTime.Now
                    dt_From = dt_From.ToShortDateString
                    prss_set_timebooking_reference_to_timerecords(dt_From.AddDays(-7), DateTime.Now.ToShortDateString)
                Else
                    ' Two days before the earliest record date are included; records on D and D+3
                    ' relink D-2 through D+3.
                    prss_set_timebooking_reference_to_timerecords(timestamp_min.AddDays(-2), timestamp_max)
                End If

                Return TimeRecords

            Catch ex As Exception
                Throw ex
            End Try

        End Function

        'nicht aufrufen/einklinken! 05.11.2022
        Public Shared Function InsertBookingInTimeRecord(TmpTimeBooking As cls_temp_timerecord,
                                                         Type As Integer,
                                                         IdEmployee As Guid,
                                                         BookingTime As DateTime)

            'bearbeitet 05.11.2022

            Try

                ' Handles a single booking: copies the temporary row unless an equal one exists,
                ' converts it with the given Type and employee, saves it, and relinks that
                ' employee's bookings. It declares no return type and has no Return, so it returns
                ' Nothing.
                Dim lst_val As New List(Of cls_item_value)
                lst_val.Add(New cls_item_value With {.item = "id", .value = TmpTimeBooking.Id})

                Dim eindeutigkeitskriterien As New List(Of cls_item_value)
                eindeutigkeitskriterien.Add(New cls_item_value With {.item = "cardnumber"})
                eindeutigkeitskriterien.Add(New cls_item_value With {.item = "date_str"})
                eindeutigkeitskriterien.Add(New cls_item_value With {.item = "time_str"})

                eindeutigkeitskriterien(0).value = TmpTimeBooking.Cardnumber
                eindeutigkeitskriterien(1).value = TmpTimeBooking.Date_str
                eindeutigkeitskriterien(2).value = TmpTimeBooking.Time_str

                Dim Count As Integer = cls_database_global.puf_select_aggregate(Of Integer)("*",
                                                                                            "tbl_td_timerecords_copy",
                                                                                            eindeutigkeitskriterien,
                                                                                            IDatabase.aggregate_type.count)

                'Kopiere temporäre Buchung
                If Count = 0 Then cls_database_global.pus_save_class(TmpTimeBooking, "tbl_td_timerecords_copy", Nothing, Nothing, True, Nothing, False)

                'Konvertiere TmpTimeRecord in TimeRecord
                Dim TimeRecord As TimeRecords = cls_get_time_class.prsf_convert_tmp_timerecords_to_tbl_td_timerecords(TmpTimeBooking, Type, IdEmployee)

                ' The caller's BookingTime is stored in _datetime on top of the converted values,
                ' while booking_datetime keeps the time parsed from the temporary row.
                TimeRecord._datetime = BookingTime

                cls_database_global.pus_save_class(TimeRecord, "tbl_td_timerecords", Nothing, Nothing, True)

                Dim timestamp_min As DateTime = Nothing
                Dim timestamp_max As DateTime = Nothing

                ' With a single record both bounds become its Date, so the relink range runs from
                ' two days before that Date through the Date itself.
                If TimeRecord IsNot Nothing Then

                    If timestamp_max = Nothing AndAlso timestamp_min = Nothing Then

                        timestamp_max = TimeRecord.Date
                        timestamp_min = TimeRecord.Date

                    Else

                        If timestamp_max < TimeRecord.Date Then
                            timestamp_max = TimeRecord.Date
                        End If

                        If timestamp_min > TimeRecord.Date Then
                            timestamp_min = TimeRecord.Date
                        End If

                    End If

                End If

                ' Uses the same seven-day default as the batch import, here limited to IdEmployee.
                If timestamp_min = Nothing AndAlso timestamp_max = Nothing Then
                    Dim dt_From As DateTime = DateTime.Now
                    dt_From = dt_From.ToShortDateString
                    SetTimebookingReferenceToTimerecords(dt_From.AddDays(-7), DateTime.Now.ToShortDateString, IdEmployee)
                Else
                    SetTimebookingReferenceToTimerecords(timestamp_min.AddDays(-2), timestamp_max, IdEmployee)
                End If

            Catch ex As Exception
                Throw ex
            End Try

        End Function

        ''' <summary>
        ''' Links time records to the scheduled bookings of each employee in the filled schedule,
        ''' day by day from date_from through date_to inclusive. A date_from of MinValue means
        ''' nothing is done. The day loop checks its condition only after the first pass, so a
        ''' date_from later than date_to still processes date_from. For each day with a shift value,
        ''' the values referenced by Value_GUID are applied first, then
        ''' prss_set_id_timebooking_to_timerecords sets the booking references, and then the shift
        ''' value is saved.
        ''' </summary>
        Public Shared Sub prss_set_timebooking_reference_to_timerecords(date_from As DateTime, date_to As DateTime)

            Try

                If date_from <> DateTime.MinValue Then

                    Dim _cls_timecalculation_configuration As New cls_timecalculation_configuration
                    ' The configuration is loaded for the client and location of the current
                    ' credentials and passed to every shift value update.
                    _cls_timecalculation_configuration.pus_Fill(system_config.pcls_credentials.id_client, system_config.pcls_credentials.id_location)

                    Dim cls_shiftshedule As New timetracking.Shiftshedule()
                    ' No employee filter is passed to the schedule fill here.
                    cls_shiftshedule.pus_Fill(date_from, date_to, Nothing)

                    For Each se As Shiftshedule_Employee In cls_shiftshedule.List_Shiftshedule_Employee

                        Dim loop_date As DateTime = date_from

                        Do

                            Dim sw As Shiftshedule_Worth = se.puf_Search_ShiftsheduleWorth(loop_date, False)

                            If sw IsNot Nothing Then

                                If sw.Value_GUID IsNot Nothing Then
                                    sw.pus_set_selected_values(timetracking_functions.pusf_get_shiftshedule_worth_from_idString(sw.Value_GUID, False), _cls_timecalculation_configuration, True)
                                End If

                                prss_set_id_timebooking_to_timerecords(sw.cls_timebookings)

                                sw.pus_Save(False)

                            End If

                            ' Steps one day at a time; date_from D-2 and date_to D process D-2,
                            ' D-1 and D.
                            loop_date = loop_date.AddDays(1)

                        Loop Until loop_date > date_to

                    Next

                End If

            Catch ex As Exception
                Throw ex
            End Try

        End Sub

        ''' <summary>
        ''' Does the same day-by-day relink as prss_set_timebooking_reference_to_timerecords, but
        ''' passes IdEmployee to the schedule fill. The MinValue guard, the day loop that always
        ''' runs at least once and the order of steps are identical.
        ''' </summary>
        Public Shared Sub SetTimebookingReferenceToTimerecords(date_from As DateTime, date_to As DateTime, ByVal IdEmployee As Guid)

            Try

                If date_from <> DateTime.MinValue Then

                    Dim _cls_timecalculation_configuration As New cls_timecalculation_configuration
                    _cls_timecalculation_configuration.pus_Fill(system_config.pcls_credentials.id_client, system_config.pcls_credentials.id_location)

                    Dim cls_shiftshedule As New timetracking.Shiftshedule()
                    Call cls_shiftshedule.pus_Fill(date_from, date_to, IdEmployee)

                    For Each se As Shiftshedule_Employee In cls_shiftshedule.List_Shiftshedule_Employee

                        Dim loop_date As DateTime = date_from

                        Do

                            Dim sw As Shiftshedule_Worth = se.puf_Search_ShiftsheduleWorth(loop_date, False)

                            If sw IsNot Nothing Then

                                If sw.Value_GUID IsNot Nothing Then
                                    sw.pus_set_selected_values(timetracking_functions.pusf_get_shiftshedule_worth_from_idString(sw.Value_GUID, False), _cls_timecalculation_configuration, True)
                                End If

                                prss_set_id_timebooking_to_timerecords(sw.cls_timebookings)

                                sw.pus_Save(False)

                            End If

                            loop_date = loop_date.AddDays(1)

                        Loop Until loop_date > date_to

                    Next

                End If

            Catch ex As Exception
                Throw ex
            End Try

        End Sub

        ''' <summary>
        ''' Loads one employee's records in a time window built from a booking's Date,
        ''' Bookingtime_from and Bookingtime_to, and marks them unchanged. If both times are 00:00,
        ''' the window is that whole day. Otherwise a start of 00:00 is moved 2 hours earlier and
        ''' any other start 4 hours earlier, and the end follows the cases below. Records match when
        ''' Datetime is at or after the start and before the end.
        ''' </summary>
        Private Shared Function prsf_get_timerecords(cls_timebooking As cls_time_booking) As List(Of TimeRecords)

            Try

                Dim time_from As DateTime = DateTime.MinValue
                Dim time_to As DateTime = DateTime.MinValue

                Dim bookingtime_from As TimeSpan = TimeSpan.Parse(cls_timebooking.Bookingtime_from)
                Dim bookingtime_to As TimeSpan = TimeSpan.Parse(cls_timebooking.Bookingtime_to)

                ' Both times at zero give the whole day, from D 00:00:01 up to D 23:59:59.
                If bookingtime_from = TimeSpan.Parse("00:00:00") AndAlso bookingtime_to = TimeSpan.Parse("00:00:00") Then

                    ' The date text and the time text are joined and converted implicitly to
                    ' DateTime using the current culture.
                    time_from = cls_timebooking.Date.ToShortDateString() & " 00:00:01"
                    time_to = cls_timebooking.Date.ToShortDateString() & " 23:59:59"

                Else

                    ' A start of 00:00 gives D-1 22:00; a start of 08:00 gives D 04:00.
                    If bookingtime_from = TimeSpan.Parse("00:00:00") Then
                        time_from = cls_timebooking.Date.ToShortDateString & " " & cls_timebooking.Bookingtime_from
                        time_from = time_from.AddHours(-2)
                    Else
                        time_from = cls_timebooking.Date.ToShortDateString & " " & cls_timebooking.Bookingtime_from
                        time_from = time_from.AddHours(-4)
                    End If

                    ' An end of 00:00 with Bookingtime_nextday set gives 23:59:59 plus 2 hours,
                    ' that is D+1 01:59:59. Without the flag it gives the whole next day, up to
                    ' D+1 23:59:59.
                    If bookingtime_to = TimeSpan.Parse("00:00:00") Then

                        If cls_timebooking.Bookingtime_nextday = True Then
                            time_to = cls_timebooking.Date.ToShortDateString & " 23:59:59"
                            time_to = time_to.AddHours(2)
                        Else
                            time_to = cls_timebooking.Date.AddDays(1).ToShortDateString & " 23:59:59"
                        End If

                    ElseIf cls_timebooking.Bookingtime_nextday = True Then

                        ' With the next-day flag, the end is D+1 at Bookingtime_to, with no extra
                        ' margin.
                        time_to = cls_timebooking.Date.AddDays(1).ToShortDateString & " " & cls_timebooking.Bookingtime_to

                    ElseIf bookingtime_from > bookingtime_to OrElse bookingtime_from = bookingtime_to Then

                        ' An end at or before the start is treated as an overnight shift: 22:00 to
                        ' 06:00 gives a window from D 18:00 to D+1 06:00.
                        time_to = cls_timebooking.Date.AddDays(1).ToShortDateString & " " & cls_timebooking.Bookingtime_to

                    Else

                        ' A same-day shift gets 4 extra hours after its end: 08:00 to 16:00 gives
                        ' a window from D 04:00 to D 20:00.
                        time_to = cls_timebooking.Date.ToShortDateString & " " & cls_timebooking.Bookingtime_to
                        time_to = time_to.AddHours(4)

                    End If

                End If

                Dim where As New List(Of cls_item_value)
                where.Add(New cls_item_value With {.item = "ID_Employee", .value = cls_timebooking.Id_employee})
                where.Add(New cls_item_value With {.item = "Datetime", .Operator = cls_item_value.Operator_Type.greaterthanorequalto, .value = time_from})
                where.Add(New cls_item_value With {.item = "Datetime", .Operator = cls_item_value.Operator_Type.smallerthan, .value = time_to})

                Dim eindeutigkeitskriterien As New List(Of cls_item_value)
                eindeutigkeitskriterien.Add(New cls_item_value With {.item = "Datetime"})

                Dim lst_Calc As New List(Of TimeRecords)

                cls_database_global.pus_fill_class(lst_Calc,
                                                   "tbl_td_timerecords",
                                                   Nothing,
                                                   where,
                                                   eindeutigkeitskriterien,
                                                   Nothing,
                                                   True)

                ' The loaded records are marked unchanged before they are returned.
                cls_database_global.pus_Accept_Changes(lst_Calc)

                'Gibt die gefüllten Calculations zurück
                Return lst_Calc

            Catch ex As Exception
                Throw ex
            End Try

        End Function

    End Class

#End Region

End Class
End Namespace
