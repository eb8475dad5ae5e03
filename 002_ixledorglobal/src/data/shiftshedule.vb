' Keeps a shift schedule in memory for each employee: each employee entry holds one value row per
' day, and each row carries the time booking for that employee and day. Rows are either loaded for
' a date range or created on demand for a date. Creating a row inserts it into tbl_td_shiftshedule
' at once and makes sure a matching row exists in tbl_td_time_bookings. pus_set_selected_values
' turns a day's selected schedule values into per-category day and minute totals, copies the
' chosen worktime window onto the booking and can start the booking calculation. pus_calculate
' sums those row values per employee, and pus_Save writes rows, bookings and time records back
' before accepting changes from the innermost objects outward.
Imports System.Linq.Expressions
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.ProgressBar
Namespace data
Partial Public Class timetracking


    Partial Public Class Shiftshedule
        Inherits database.cls_functions


        ''' <summary>
        ''' Writes each employee entry's rows to tbl_td_shiftshedule keyed by ID. Then, for each row
        ''' that has a booking, it saves the booking, saves the booking's time records and deletes
        ''' the records queued for deletion. pus_AcceptChanges runs on an object only after that
        ''' object's writes have returned. If a save throws part-way, the objects not yet written
        ''' have not had their changes accepted.
        ''' </summary>
        Public Sub pus_Save()
            Try
                ' The two filter items are created once. Their values are overwritten for each row
                ' before use, so the initial empty Guid and current time are never used as a
                ' filter.
                Dim list_IDs As New List(Of database.cls_item_value)
                list_IDs.Add(New database.cls_item_value With {.item = "id_employee", .value = Guid.Empty})
                list_IDs.Add(New database.cls_item_value With {.item = "date", .value = DateTime.Now})

                ' Start_Output and End_Output are passed to the booking save as output fields. The
                ' same pair is used when bookings are loaded in puf_GetTimebooking and
                ' puss_fill_lst_shiftshedule_worth.
                Dim lst_Output_Fields = New List(Of String) From {"Start_Output", "End_Output"}
                Dim list_primary_keys As New List(Of String) From {"ID"}
                For Each cls_ssd In List_Shiftshedule_Employee
                    ' All rows of one employee are written in a single call, before any of their
                    ' bookings are handled.
                    variables.cls_database_global.pus_save_class(cls_ssd.List_Shiftshedule_Worth, "tbl_td_shiftshedule", Nothing, list_primary_keys)

                    For Each cls_ssw In cls_ssd.List_Shiftshedule_Worth
                        ' A row without a booking object skips the booking tables but still has
                        ' its own changes accepted below.
                        If cls_ssw.cls_timebookings Is Nothing = False Then
                            ' The booking is matched by employee and day rather than by its own
                            ' Id, so the filter values are taken from the row.
                            list_IDs(0).value = cls_ssw.Id_employee
                            list_IDs(1).value = cls_ssw.Date
                            variables.cls_database_global.pus_save_class(Of cls_time_booking)(cls_ssw.cls_timebookings, "tbl_td_time_bookings", lst_Output_Fields, list_IDs)
                            variables.cls_database_global.pus_save_class(cls_ssw.cls_timebookings.lst_timerecords, "tbl_td_timerecords", Nothing, list_primary_keys)
                            ' Runs after the records are saved, so time records removed from the
                            ' booking leave tbl_td_timerecords by primary key in the same pass.
                            variables.cls_database_global.pus_delete_class(Of TimeRecords)(cls_ssw.cls_timebookings.lst_timebookings_delete, "tbl_td_timerecords", list_primary_keys)
                            cls_ssw.cls_timebookings.pus_AcceptChanges()
                        End If

                        ' Acceptance goes booking, then row, then employee entry, each after the
                        ' writes it depends on.
                        cls_ssw.pus_AcceptChanges()
                    Next
                    cls_ssd.pus_AcceptChanges()
                Next

            Catch ex As Exception

                Throw ex
            End Try
        End Sub


        ''' <summary>
        ''' Looks up the employee entry by the given row's Id_employee and the row for the same
        ''' calendar day, then removes it from the in-memory list only. No database delete happens
        ''' here. The removed instance is the one found by date, which need not be the object passed
        ''' in. If the employee or the day is not found, nothing changes. Because pus_Save only
        ''' walks the list, a removed row is no longer written by it.
        ''' </summary>
        Public Sub pus_delete_shiftshedule_worth(cls_shiftshedule_worth As Shiftshedule_Worth)
            Try
                Dim cls_Shiftshedule_Employee = puf_Search_Shiftshedule_Employee(cls_shiftshedule_worth.Id_employee)
                If cls_Shiftshedule_Employee Is Nothing Then Exit Sub
                Dim cls_Shiftshedule_Worth0 = cls_Shiftshedule_Employee.puf_Search_ShiftsheduleWorth(cls_shiftshedule_worth.Date, False)
                If cls_Shiftshedule_Worth0 Is Nothing = False Then
                    cls_Shiftshedule_Employee.List_Shiftshedule_Worth.Remove(cls_Shiftshedule_Worth0)
                End If


            Catch ex As Exception

                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Returns True as soon as any row of any employee reports a change. Only the rows are
        ''' asked, not the employee entries or bookings, and an empty schedule returns False.
        ''' </summary>
        Public Overrides Function puf_getChangestate() As Boolean
            Try
                For Each cls_ssd In List_Shiftshedule_Employee
                    For Each cls_ssw In cls_ssd.List_Shiftshedule_Worth
                        If cls_ssw.puf_getChangestate() Then Return True
                    Next
                Next
                Return False
            Catch ex As Exception

                Throw ex
            End Try
        End Function
    End Class


    ''' <summary>
    ''' Employee record extended with that employee's schedule rows and with totals over them that
    ''' pus_calculate fills.
    ''' </summary>
    Public Class Shiftshedule_Employee
        Inherits staff.cls_employee
        ''' <summary>
        ''' puf_AddShiftsheduleWorth appends to this list, and puf_Search_ShiftsheduleWorth scans it
        ''' by calendar day.
        ''' </summary>
        Public List_Shiftshedule_Worth As New List(Of Shiftshedule_Worth)
        Public Holiday_Summary As Decimal = 0 'Urlaubsanrechnung    
        Public School_Summary As Decimal = 0 'Dienstfreistellung
        Public Education_Summary As Decimal = 0 'Bildungsfreistellung
        Public Sick_Summary As Decimal = 0 'Krankentag
        ''' <summary>
        ''' Summed from the rows' Work_minute, so it counts minutes, while the Decimal totals sum
        ''' the rows' day values.
        ''' </summary>
        Public Worktime_Summary As Integer = 0 'Arbeitszeit Summe
        Public Other_Summary As Decimal = 0 'Sonderurlaub
        Public Worktime_Summary_Output As String = Nothing

        ''' <summary>
        ''' Rebuilds every total from zero, so calling it twice gives the same result. Example: rows
        ''' with Work_minute 480 and 240 and Holiday 1 and 0.5 give Worktime_Summary 720 and
        ''' Holiday_Summary 1.5. Shorttime, Overtime and NoWork are not summed here, and
        ''' Other_Summary takes only each row's Other.
        ''' </summary>
        Public Sub pus_calculate()
            Try
                Holiday_Summary = 0 'Urlaubsanrechnung    
                School_Summary = 0 'Dienstfreistellung
                Education_Summary = 0 'Bildungsfreistellung
                Sick_Summary = 0 'Krankentag
                Worktime_Summary = 0 'Arbeitszeit Summe
                Other_Summary = 0 'Sonderurlaub
                ' Overwritten after the loop by the conversion, which also runs with 0 when the
                ' list is empty.
                Worktime_Summary_Output = "00:00"


                For Each cls_ssw In List_Shiftshedule_Worth
                    Holiday_Summary += cls_ssw.Holiday
                    School_Summary += cls_ssw.School
                    Education_Summary += cls_ssw.Education
                    Sick_Summary += cls_ssw.Sick
                    Worktime_Summary += cls_ssw.Work_minute
                    Other_Summary += cls_ssw.Other
                Next
                Worktime_Summary_Output = timetracking_functions.pusf_convert_minute_to_timestring(Worktime_Summary)
            Catch ex As Exception

                Throw ex
            End Try
        End Sub


        ''' <summary>
        ''' Returns the first row on the same calendar day as shiftdate. The comparison goes through
        ''' ToShortDateString on both sides, so the time of day is ignored: a row at 08:00 matches a
        ''' search at 17:30 on that day. With addNew, a missing day is created and inserted through
        ''' puf_AddShiftsheduleWorth. Otherwise Nothing is returned.
        ''' </summary>
        Public Function puf_Search_ShiftsheduleWorth(shiftdate As Date, Optional addNew As Boolean = False) As Shiftshedule_Worth
            Try
                For Each cls_ssw In List_Shiftshedule_Worth
                    If CDate(cls_ssw.Date.ToShortDateString) = CDate(shiftdate.Date.ToShortDateString) Then Return cls_ssw
                Next
                If addNew Then
                    Return puf_AddShiftsheduleWorth(shiftdate)
                Else
                    Return Nothing
                End If

            Catch ex As Exception

                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Builds a row for selectedDate, gets or creates its booking and loads the booking's time
        ''' records. It then appends the row to the list and inserts it into tbl_td_shiftshedule.
        ''' Callers get back a row that already exists in the database.
        ''' </summary>
        Public Function puf_AddShiftsheduleWorth(selectedDate As Date, Optional _IdEmployee As Guid = Nothing) As Shiftshedule_Worth
            Try
                Dim IdEmployee As New Guid
                ' A Guid parameter defaulted to Nothing arrives as Guid.Empty, so omitting the
                ' argument falls back to this entry's id.
                If _IdEmployee = Guid.Empty Then
                    IdEmployee = Me.id
                Else
                    IdEmployee = _IdEmployee
                End If

                ' Id is set here so that it already exists when puf_GetTimebooking runs, which
                ' stores it as Id_shiftshedule on a booking it has to create. selectedDate keeps
                ' its time part on the row, while the booking lookup strips it.
                Dim cls_Shiftshedule_Worth = New Shiftshedule_Worth With {.Id = Guid.NewGuid(), .Id_employee = IdEmployee, .Date = selectedDate, .isNew = True}
                cls_Shiftshedule_Worth.cls_timebookings = cls_Shiftshedule_Worth.puf_GetTimebooking(cls_Shiftshedule_Worth.Id_employee, selectedDate)


                ' Stores the shift schedule group that applies to this employee on that day.
                cls_Shiftshedule_Worth.Id_Shiftshedulegroup = staff.cls_employee_shiftshedulegroup.pusf_get_current_shiftshedulegroup_id(IdEmployee, selectedDate)

                With cls_Shiftshedule_Worth
                    ' Time records are loaded by the booking's Id, so the booking must already be
                    ' loaded or inserted by the call above.
                    .cls_timebookings.lst_timerecords = TimeRecords.pusf_fill_timerecords(.cls_timebookings.Id, False)
                    Me.List_Shiftshedule_Worth.Add(cls_Shiftshedule_Worth)
                    Dim list_Primary = New List(Of database.cls_item_value)
                    list_Primary.Add(New database.cls_item_value With {.item = "id", .value = cls_Shiftshedule_Worth.Id})
                    ' If this save throws, the entry is removed from the list and the exception is
                    ' passed on.
                    Try
                        variables.cls_database_global.pus_save_class(Of Shiftshedule_Worth)(cls_Shiftshedule_Worth, "tbl_td_shiftshedule", Nothing, list_Primary)
                    Catch ex As Exception
                        Me.List_Shiftshedule_Worth.Remove(cls_Shiftshedule_Worth)
                        ' Rethrows the same exception after the list has been restored.
                        Throw
                    End Try
                    ' Reached only when the insert succeeded.
                    .pus_AcceptChanges()
                    Return cls_Shiftshedule_Worth
                End With

            Catch ex As Exception

                Throw ex
            End Try
        End Function

    End Class
    <Serializable>
    Partial Public Class Shiftshedule_Worth
        Inherits database.cls_functions
        ''' <summary>
        ''' One schedule row for an employee and day. It holds per-category day values (Decimal) and
        ''' minutes (Integer), the chosen worktime and shift group ids, and the attached booking.
        ''' Each property setter hands its backing field, the new value and the property name to
        ''' prs_Property_Changed.
        ''' </summary>
        Private _id As Guid
        Private _id_employee As Guid
        Private _id_worktime As Guid
        Private _id_shiftshedulegroup As Guid
        Private _date As Date
        Private _value As Long
        Private _work As Decimal
        Private _holiday As Decimal
        Private _school As Decimal
        Private _education As Decimal
        Private _sick As Decimal
        Private _Shorttime As Decimal
        Private _other As Decimal
        Private _work_minute As Integer
        Private _holiday_minute As Integer
        Private _school_minute As Integer
        Private _education_minute As Integer
        Private _sick_minute As Integer
        Private _Shorttime_Minute As Integer
        Private _other_minute As Integer
        ''' <summary>
        ''' Raw text of the selected values; its setter splits it into List_Value_Guid.
        ''' </summary>
        Private _value_guid As String
        Private _overtime_minute As Integer
        Private _overtime As Decimal
        Private _nowork As Decimal
        Private _nowork_minute As Integer
        Private _no_holiday_reduction As Boolean
        Private _sick_certificate_of_disability_available As Boolean
        Private _sick_certificate_of_disability_date As Nullable(Of Date)


        ''' <summary>
        ''' Kept in step with Value_GUID by that property's setter. Assigning this list directly
        ''' bypasses that.
        ''' </summary>
        Public List_Value_Guid As New List(Of Guid)
        ''' <summary>
        ''' Starts as an empty booking, so the row always has a booking object. puf_GetTimebooking
        ''' replaces it and puss_fill_lst_shiftshedule_worth fills it.
        ''' </summary>
        Public cls_timebookings As New cls_time_booking

        Public Property Id As Guid
            Get
                Return _id
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_id, value, "Id")
            End Set
        End Property

        Public Property Id_employee As Guid
            Get
                Return _id_employee
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_id_employee, value, "Id_employee")
            End Set
        End Property

        Public Property Id_worktime As Guid
            Get
                Return _id_worktime
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_id_worktime, value, "Id_worktime")
            End Set
        End Property

        Public Property Id_Shiftshedulegroup As Guid
            Get
                Return _id_shiftshedulegroup
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_id_shiftshedulegroup, value, "Id_Shiftshedulegroup")
            End Set
        End Property

        Public Property [Date] As Date
            Get
                Return _date
            End Get
            Set(ByVal value As Date)
                prs_Property_Changed(_date, value, "Date")
            End Set
        End Property

        ''' <summary>
        ''' Only a different string goes through change tracking and re-splitting, so assigning the
        ''' same text leaves List_Value_Guid as it is.
        ''' </summary>
        Public Property Value_GUID As String
            Get
                Return _value_guid
            End Get
            Set(ByVal value As String)
                If value <> _value_guid Then
                    prs_Property_Changed(_value_guid, value, "Value_GUID")
                    List_Value_Guid = timetracking_functions.pusf_Split_Shiftshedulevalue_to_Guid(value)
                End If
            End Set
        End Property


        Public Property Value As Long
            Get
                Return _value
            End Get
            Set(ByVal value As Long)
                prs_Property_Changed(_value, value, "Value")
            End Set
        End Property

        Public Property Work As Decimal
            Get
                Return _work
            End Get
            Set(ByVal value As Decimal)
                prs_Property_Changed(_work, value, "Work")
            End Set
        End Property

        Public Property Holiday As Decimal
            Get
                Return _holiday
            End Get
            Set(ByVal value As Decimal)
                prs_Property_Changed(_holiday, value, "Holiday")
            End Set
        End Property

        Public Property School As Decimal
            Get
                Return _school
            End Get
            Set(ByVal value As Decimal)
                prs_Property_Changed(_school, value, "School")
            End Set
        End Property

        Public Property Education As Decimal
            Get
                Return _education
            End Get
            Set(ByVal value As Decimal)
                prs_Property_Changed(_education, value, "Education")
            End Set
        End Property

        Public Property Sick As Decimal
            Get
                Return _sick
            End Get
            Set(ByVal value As Decimal)
                prs_Property_Changed(_sick, value, "Sick")
            End Set
        End Property

        Public Property Shorttime As Decimal
            Get
                Return _Shorttime
            End Get
            Set(ByVal value As Decimal)
                prs_Property_Changed(_Shorttime, value, "Shorttime")
            End Set
        End Property

        Public Property Other As Decimal
            Get
                Return _other
            End Get
            Set(ByVal value As Decimal)
                prs_Property_Changed(_other, value, "Other")
            End Set
        End Property

        Public Property Overtime As Decimal
            Get
                Return _overtime
            End Get
            Set(ByVal value As Decimal)
                prs_Property_Changed(_overtime, value, "Overtime")
            End Set
        End Property

        Public Property Work_minute As Integer
            Get
                Return _work_minute
            End Get
            Set(ByVal value As Integer)
                prs_Property_Changed(_work_minute, value, "Work_minute")
            End Set
        End Property

        Public Property Holiday_minute As Integer
            Get
                Return _holiday_minute
            End Get
            Set(ByVal value As Integer)
                prs_Property_Changed(_holiday_minute, value, "Holiday_minute")
            End Set
        End Property

        Public Property School_minute As Integer
            Get
                Return _school_minute
            End Get
            Set(ByVal value As Integer)
                prs_Property_Changed(_school_minute, value, "School_minute")
            End Set
        End Property

        Public Property Education_minute As Integer
            Get
                Return _education_minute
            End Get
            Set(ByVal value As Integer)
                prs_Property_Changed(_education_minute, value, "Education_minute")
            End Set
        End Property

        Public Property Sick_minute As Integer
            Get
                Return _sick_minute
            End Get
            Set(ByVal value As Integer)
                prs_Property_Changed(_sick_minute, value, "Sick_minute")
            End Set
        End Property

        Public Property Shorttime_Minute As Integer
            Get
                Return _Shorttime_Minute
            End Get
            Set(ByVal value As Integer)
                prs_Property_Changed(_Shorttime_Minute, value, "Shorttime_Minute")
            End Set
        End Property

        Public Property Other_minute As Integer
            Get
                Return _other_minute
            End Get
            Set(ByVal value As Integer)
                prs_Property_Changed(_other_minute, value, "Other_minute")
            End Set
        End Property

        Public Property Overtime_Minute As Integer
            Get
                Return _overtime_minute
            End Get
            Set(ByVal value As Integer)
                prs_Property_Changed(_overtime_minute, value, "Overtime_Minute")
            End Set
        End Property

        Public Property NoWork As Decimal
            Get
                Return _nowork
            End Get
            Set(ByVal value As Decimal)
                prs_Property_Changed(_nowork, value, "NoWork")
            End Set
        End Property

        Public Property NoWork_minute As Integer
            Get
                Return _nowork_minute
            End Get
            Set(ByVal value As Integer)
                prs_Property_Changed(_nowork_minute, value, "NoWork_minute")
            End Set
        End Property
        Public Property No_Holiday_Reduction As Boolean
            Get
                Return _no_holiday_reduction
            End Get
            Set(ByVal value As Boolean)
                prs_Property_Changed(_no_holiday_reduction, value, "No_Holiday_Reduction")
            End Set
        End Property

        Public Property Sick_certificate_of_disability_available As Boolean
            Get
                Return _sick_certificate_of_disability_available
            End Get
            Set(ByVal value As Boolean)
                prs_Property_Changed(_sick_certificate_of_disability_available, value, "Sick_certificate_of_disability_available")
            End Set
        End Property
        Public Property Sick_certificate_of_disability_date As Nullable(Of Date)
            Get
                Return _sick_certificate_of_disability_date
            End Get
            Set(ByVal value As Nullable(Of Date))
                prs_Property_Changed(_sick_certificate_of_disability_date, value, "Sick_certificate_of_disability_date")
            End Set
        End Property

        ''' <summary>
        ''' Counts bookings for idEmployee on the calendar day of selectedDate. If there are none,
        ''' it inserts a new booking tied to this row's Id; otherwise it loads the existing one.
        ''' Either way the returned booking has had pus_AcceptChanges called, and the row's own
        ''' cls_timebookings is not touched: callers assign the result.
        ''' </summary>
        Public Function puf_GetTimebooking(idEmployee As Guid, selectedDate As Date) As timetracking.cls_time_booking
            Try
                Dim cls_timebooking As cls_time_booking = Nothing
                Dim recordcount As Integer = 0
                Using conn As New SqlClient.SqlConnection(variables.cls_database_global.conn_str)

                    Using cmd As New SqlClient.SqlCommand("SELECT COUNT(*) FROM tbl_td_time_bookings WHERE ID_Employee = @Param1 AND Date = @Param2", conn)
                        conn.Open()
                        cmd.Parameters.AddWithValue("@Param1", idEmployee)
                        ' The date is stripped of its time through ToShortDateString, so the count
                        ' matches the whole day whatever time was passed.
                        cmd.Parameters.AddWithValue("@Param2", CDate(selectedDate.ToShortDateString()))
                        ' The scalar passes through pusf_check_DBNULL before being stored as the
                        ' count.
                        recordcount = database.Global_Functions.pusf_check_DBNULL(cmd.ExecuteScalar())

                    End Using
                End Using
                Dim list_filter_fields = New List(Of database.cls_item_value) From {New database.cls_item_value With {.item = "id_employee", .value = idEmployee},
                                                                                    New database.cls_item_value With {.item = "date", .value = CDate(selectedDate.ToShortDateString)}}
                Dim lst_Output_Fields = New List(Of String) From {"Start_Output", "End_Output"}
                ' With no booking yet, one is built with the True constructor argument and given
                ' the employee, the day and this row's Id. It is then inserted using the same
                ' employee and date filters. Otherwise a fresh object is filled from the stored
                ' row.
                If recordcount = 0 Then
                    cls_timebooking = New cls_time_booking(True)
                    cls_timebooking.Id_employee = idEmployee
                    cls_timebooking.Date = CDate(selectedDate.ToShortDateString)
                    ' This row's Id must already be set; puf_AddShiftsheduleWorth does so before
                    ' calling.
                    cls_timebooking.Id_shiftshedule = Id
                    variables.cls_database_global.pus_save_class(Of cls_time_booking)(cls_timebooking, "tbl_td_time_bookings", lst_Output_Fields, list_filter_fields, True)
                    cls_timebooking.pus_AcceptChanges()
                Else
                    cls_timebooking = New cls_time_booking
                    variables.cls_database_global.pus_fill_class(Of cls_time_booking)(cls_timebooking, "tbl_td_time_bookings", lst_Output_Fields, list_filter_fields)
                    cls_timebooking.pus_AcceptChanges()

                End If

                Return cls_timebooking
            Catch ex As Exception

                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Fills lst_ShiftsheduleWorth with all rows of idEmployee whose Date lies between dateFrom
        ''' and dateTo, both ends included. It then makes sure each loaded row has its booking. A
        ''' missing booking is created through puf_GetTimebooking and its time records are
        ''' calculated; an existing one is filled into the row's booking object. Finally, changes
        ''' are accepted on each booking and on the whole list.
        ''' </summary>
        Public Shared Sub puss_fill_lst_shiftshedule_worth(idEmployee As Guid, dateFrom As Date, dateTo As Date, ByRef lst_ShiftsheduleWorth As List(Of Shiftshedule_Worth))
            Try
                Dim list_filter_fields = New List(Of database.cls_item_value)
                With list_filter_fields
                    list_filter_fields.Add(New database.cls_item_value With {.item = "id_employee", .value = idEmployee})
                    list_filter_fields.Add(New database.cls_item_value With {.item = "Date", .value = dateFrom, .Operator = database.cls_item_value.Operator_Type.Bigger_or_equal})
                    list_filter_fields.Add(New database.cls_item_value With {.item = "Date", .value = dateTo, .Operator = database.cls_item_value.Operator_Type.Less_or_equal})

                End With

                variables.cls_database_global.pus_fill_class(Of Shiftshedule_Worth)(lst_ShiftsheduleWorth, "tbl_td_shiftshedule", Nothing, list_filter_fields, Nothing, Nothing, True)



                'Timebooking
                Dim list_IDs As New List(Of database.cls_item_value)
                With list_IDs
                    ' Same reuse pattern as in pus_Save: both items are overwritten per row before
                    ' the count.
                    list_IDs.Add(New database.cls_item_value With {.item = "id_employee", .value = Guid.Empty})
                    list_IDs.Add(New database.cls_item_value With {.item = "Date", .value = DateTime.Now})
                End With

                Dim lst_Output_Fields = New List(Of String) From {"Start_Output", "End_Output"}

                For Each cls_shiftshedule_worth In lst_ShiftsheduleWorth
                    list_IDs(0).value = cls_shiftshedule_worth.Id_employee
                    list_IDs(1).value = cls_shiftshedule_worth.Date
                    ' This count uses the row's Date as stored. puf_GetTimebooking then counts
                    ' again with the time stripped before inserting.
                    If variables.cls_database_global.puf_select_aggregate(Of Integer)("*", "tbl_td_time_bookings", list_IDs, database.IDatabase.aggregate_type.Count) = 0 Then
                        cls_shiftshedule_worth.cls_timebookings = cls_shiftshedule_worth.puf_GetTimebooking(cls_shiftshedule_worth.Id_employee, cls_shiftshedule_worth.Date)
                        ' Only newly created bookings get pus_calculate_timerecords here; loaded
                        ' bookings keep their stored values.
                        cls_shiftshedule_worth.cls_timebookings.pus_calculate_timerecords()
                    Else

                        ' Fills the row's existing booking object in place instead of replacing
                        ' it.
                        variables.cls_database_global.pus_fill_class(Of cls_time_booking)(cls_shiftshedule_worth.cls_timebookings, "tbl_td_time_bookings", lst_Output_Fields, list_IDs)
                    End If


                    cls_shiftshedule_worth.cls_timebookings.pus_AcceptChanges()


                Next

                variables.cls_database_global.pus_Accept_Changes(lst_ShiftsheduleWorth)


            Catch ex As Exception

                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Recomputes this row's totals from the schedule values selected for its day and picks the
        ''' row's worktime. It copies that worktime's window onto the booking and, unless running as
        ''' the calculation service, starts the booking calculation. All results go through the
        ''' property setters, so they are change tracked.
        ''' </summary>
        Public Sub pus_set_selected_values(List_SelectedShiftworth As List(Of system_config.cls_values), cls_timecalc_config As cls_timecalculation_configuration, TimeCalculationService As Boolean)
            Try

                Dim Worktime_minute As Integer
                Dim cls_worktime As cls_worktime = Nothing
                Dim cls_worktime_selected As cls_worktime = Nothing

                ' Loads the row's employee, who is needed for the worktime lookup and for the
                ' regular day length.
                Dim cls_employee As New Shiftshedule_Employee
                cls_employee.pus_Fill(Id_employee)
                ' Every total and the flag are reset first, so a value removed from the selection
                ' no longer counts.
                Me.Work = 0
                Me.Holiday = 0
                Me.Sick = 0
                Me.School = 0
                Me.Education = 0
                Me.Shorttime = 0
                Me.Other = 0
                Me.Overtime = 0
                Me.Work_minute = 0
                Me.Holiday_minute = 0
                Me.School_minute = 0
                Me.Education_minute = 0
                Me.Sick_minute = 0
                Me.Shorttime_Minute = 0
                Me.Other_minute = 0
                Me.Overtime_Minute = 0
                Me.NoWork = 0
                Me.NoWork_minute = 0
                Me.No_Holiday_Reduction = False
                For Each shiftsheduleWorth In List_SelectedShiftworth
                    ' Worktime is looked up per selected value, for this employee and the row's
                    ' date.
                    cls_worktime = timetracking.cls_worktime.pusf_get_cls_worktime(cls_employee, [Date], shiftsheduleWorth)
                    Worktime_minute = 0
                    If cls_worktime Is Nothing = False Then

                        ' With several values, only work-type values (type 0) set the row's
                        ' worktime, and if more than one does, the last one wins. A non-work value
                        ' still keeps its own worktime in cls_worktime for the minute calculation
                        ' below.
                        If List_SelectedShiftworth.Count > 1 Then

                            If (cls_worktime Is Nothing = False And shiftsheduleWorth.Shiftshedule_Type = 0) Then
                                Me.Id_worktime = cls_worktime.Id
                                cls_worktime_selected = cls_worktime
                            End If
                        ElseIf List_SelectedShiftworth.Count = 1 And cls_worktime Is Nothing = False Then
                            Me.Id_worktime = cls_worktime.Id
                            If List_SelectedShiftworth(0).Shiftshedule_Type = 0 Then
                                cls_worktime_selected = cls_worktime
                            Else
                                cls_worktime = Nothing
                            End If

                        End If

                    End If

                    ' Unit 0 counts in days of the worktime's length, or without one in regular
                    ' days in hours times 60; unit 1 counts hours; unit 2 counts minutes. Example:
                    ' unit 0 with no worktime, Regular_worktime_day 8 and Rating 0.5 gives 8 * 60
                    ' * 0.5 = 240 minutes. Unit 1 with Rating 7.5 gives 450, and any other unit
                    ' leaves 0.
                    Select Case shiftsheduleWorth.Unit
                        Case 0
                            If Not cls_worktime Is Nothing Then
                                Worktime_minute = cls_worktime.Worktime_summary * shiftsheduleWorth.Rating
                            Else
                                Worktime_minute = cls_employee.Regular_worktime_day * 60 * shiftsheduleWorth.Rating

                            End If

                        Case 1
                            Worktime_minute = shiftsheduleWorth.Rating * 60

                        Case 2
                            Worktime_minute = shiftsheduleWorth.Rating

                    End Select
                    ' The rating adds to the category's day total and the minutes to its minute
                    ' total. Types 5 and 7 both feed Other, and a type not listed adds nothing.
                    ' NoWork was reset above but no case increases it.
                    Select Case shiftsheduleWorth.Shiftshedule_Type
                        Case 0
                            Me.Work += shiftsheduleWorth.Rating
                            Me.Work_minute += Worktime_minute
                        Case 1 'Urlaub     

                            Me.Holiday += shiftsheduleWorth.Rating
                            Me.Holiday_minute += Worktime_minute

                            ' One selected holiday value with No_Holiday_Reduction is enough to
                            ' set the row flag, and nothing in the loop clears it again.
                            If shiftsheduleWorth.No_Holiday_Reduction = True Then
                                Me.No_Holiday_Reduction = True
                            End If
                        Case 2 'Krank
                            Me.Sick += shiftsheduleWorth.Rating
                            Me.Sick_minute += Worktime_minute
                        Case 3 'Dienstfreistellung
                            Me.School += shiftsheduleWorth.Rating
                            Me.School_minute += Worktime_minute
                        Case 4 'Bildungsfreistellung
                            Me.Education += shiftsheduleWorth.Rating
                            Me.Education_minute += Worktime_minute
                        Case 8 'Kurzarbeit
                            Me.Shorttime += shiftsheduleWorth.Rating
                            Me.Shorttime_Minute += Worktime_minute
                        Case 6 'Mehrarbeit Zuschlag
                            Me.Overtime += shiftsheduleWorth.Rating
                            Me.Overtime_Minute += Worktime_minute
                        Case 7 'Sonderurlaub
                            Me.Other += shiftsheduleWorth.Rating
                            Me.Other_minute += Worktime_minute
                        Case 5 'Sonstiges
                            Me.Other += shiftsheduleWorth.Rating
                            Me.Other_minute += Worktime_minute


                    End Select
                Next

                ' With no selected values, the employee's worktime for the day is looked up
                ' without a value, and Id_worktime becomes its Id or Guid.Empty.
                ' cls_worktime_selected stays Nothing, so the booking gets the default window
                ' below.
                If List_SelectedShiftworth.Count = 0 Then
                    cls_worktime = timetracking.cls_worktime.pusf_get_cls_worktime(cls_employee, [Date], Nothing)
                    If cls_worktime Is Nothing = False Then
                        Me.Id_worktime = cls_worktime.Id
                    Else
                        Me.Id_worktime = Guid.Empty
                    End If
                End If
                ' The booking's window comes from the selected work worktime, or is reset to
                ' default_timestring and zero totals when none was selected.
                If cls_timebookings Is Nothing = False Then
                    With cls_timebookings
                        If cls_worktime_selected Is Nothing = False Then
                            .Worktime_from = cls_worktime_selected.Worktime_from
                            .Worktime_to = cls_worktime_selected.Worktime_to
                            .Worktime_nextday = cls_worktime_selected.Worktime_nextday
                            .Worktime_summary = cls_worktime_selected.Worktime_summary
                            .Bookingtime_from = cls_worktime_selected.Bookingtime_from
                            .Bookingtime_to = cls_worktime_selected.Bookingtime_to
                            .Bookingtime_nextday = cls_worktime_selected.Bookingtime_nextday
                            .Breaktime_summary = cls_worktime_selected.Breaktime_summary
                        Else
                            .Worktime_from = default_timestring
                            .Worktime_to = default_timestring
                            .Worktime_nextday = False
                            .Worktime_summary = 0
                            .Bookingtime_from = default_timestring
                            .Bookingtime_to = default_timestring
                            .Bookingtime_nextday = False
                            .Breaktime_summary = 0
                        End If

                    End With

                    ' Skipped when running as the calculation service. The call receives
                    ' cls_worktime as the loop or the empty-list lookup left it, which can differ
                    ' from cls_worktime_selected.
                    If TimeCalculationService = False Then
                        timetracking.cls_time_calculation.puss_start_calculate_timebooking(cls_worktime, Me, cls_employee, List_SelectedShiftworth, cls_timecalc_config, TimeCalculationService)
                    End If

                    ' isChanged is set whenever a booking exists, whether or not the calculation
                    ' ran.
                    isChanged = True
                End If


            Catch ex As Exception

                Throw ex
            End Try
        End Sub

    End Class



End Class
End Namespace
