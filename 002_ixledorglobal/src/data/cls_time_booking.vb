' Rebuilds the rows of tbl_bd_schichtplan for a date range and builds per-day personnel records
' from the shift schedule. The import loads bookings from the time booking table and converts each
' one to a cls_personalstamm. It then deletes the range and saves the converted rows again as new
' ones. The list builder walks each employee and each shift value of a filled Shiftshedule. It
' looks up the employee's number and department once per employee, then sets each day's weekday
' flag and its work or absence columns through two helpers that change the passed object in place.
Imports System.Data.SqlClient
Imports ixledor.database
Imports ixledor.global.variables


Namespace data
Partial Public Class timetracking
    Partial Public Class cls_time_booking
        Inherits cls_functions
#Region "Classes"
#Region "Personalstamm"
        Partial Public Class cls_personalstamm
            Inherits database.cls_functions

            Public Shared Sub puss_start_personalstamm_import(dateFrom As Date, dateTo As Date)
                Try
                    Dim local_list_personalstamm As New List(Of cls_personalstamm)
                    Dim list_personalstamm As New List(Of cls_time_booking)
                    Dim lst_item_filter As New List(Of cls_item_value)
                    Dim list_fields As New List(Of String)
                    ' Bookings are loaded and converted before the delete, so a failure there leaves
                    ' the rows in place. The delete runs on its own connection and completes before
                    ' the rows are saved.
                    ' Both bounds are inclusive, matching the >= and <= of the delete.
                    lst_item_filter.Add(New cls_item_value With {.item = "Date", .value = dateFrom, .Operator = cls_item_value.Operator_Type.bigger_equal})
                    lst_item_filter.Add(New cls_item_value With {.item = "Date", .value = dateTo, .Operator = cls_item_value.Operator_Type.smaller_equal})
                    list_fields.Add("Start_Output")
                    list_fields.Add("End_Output")
                    cls_database_global.pus_fill_class(Of cls_time_booking)(list_personalstamm, cls_time_booking.con_Table, list_fields, lst_item_filter, Nothing, Nothing, True)
                    For Each obj_staff As cls_time_booking In list_personalstamm
                        ' To_cls_Personalstamm may return Nothing. Such bookings are dropped and
                        ' get no row after the delete.
                        Dim objTmp As cls_personalstamm = obj_staff.To_cls_Personalstamm
                        If objTmp IsNot Nothing Then local_list_personalstamm.Add(objTmp)
                    Next
                    ' From here until the save loop ends, tbl_bd_schichtplan holds no rows for the
                    ' range except those already saved again.
                    prss_delete_personalstamm(dateFrom, dateTo)
                    lst_item_filter.Clear()
                    ' The filter now holds a single ID item, and that same object at index 0 is
                    ' reused for every save by overwriting its value.
                    lst_item_filter.Add(New cls_item_value With {.item = "ID"})
                    For Each objTmp As cls_personalstamm In local_list_personalstamm
                        lst_item_filter(0).value = objTmp.ID
                        ' Each converted row is flagged as new before it is saved with its ID
                        ' filter, since the rows of its range were removed just before.
                        objTmp.isNew = True
                        cls_database_global.pus_save_class(Of cls_personalstamm)(objTmp, "tbl_bd_schichtplan", Nothing, lst_item_filter, False)
                    Next
                Catch ex As Exception
                    Throw ex
                End Try
            End Sub

            ''' <summary>
            ''' Deletes each tbl_bd_schichtplan row whose Datum lies between the two inclusive
            ''' bounds. It uses a connection of its own, which the Finally block closes whether the
            ''' command succeeds or throws.
            ''' </summary>
            Private Shared Sub prss_delete_personalstamm(dateFrom As Date, dateTo As Date)
                Dim local_conn As New SqlConnection(cls_database_global.conn_str)
                Try
                    Dim cmd As New SqlCommand("DELETE FROM tbl_bd_schichtplan WHERE Datum >= @Param1 AND Datum <= @Param2", local_conn)
                    cmd.Parameters.AddWithValue("@Param1", dateFrom)
                    cmd.Parameters.AddWithValue("@Param2", dateTo)
                    If local_conn.State = ConnectionState.Closed Then local_conn.Open()
                    cmd.ExecuteNonQuery()
                Catch ex As Exception
                    Throw ex
                Finally
                    If local_conn.State = ConnectionState.Open Then local_conn.Close()
                End Try
            End Sub

            ''' <summary>
            ''' Returns one cls_personalstamm per shift value of each employee in the range. An
            ''' employee without shift values adds nothing, and an empty schedule yields an empty
            ''' list.
            ''' </summary>
            Public Shared Function pusf_Fill_Personalstamm_List(dateFrom As DateTime, dateTo As DateTime) As List(Of cls_personalstamm)
                Try
                    Dim lst_shiftshedule_Personalstamm As New List(Of cls_personalstamm)
                    Dim personalnumer As Integer
                    Dim department As String
                    Dim obj_personalstamm As cls_personalstamm

                    Dim obj_shiftshedule As New Shiftshedule
                    obj_shiftshedule.pus_Fill(dateFrom, dateTo, Nothing)

                    For Each obj_shiftshedule_employee As Shiftshedule_Employee In obj_shiftshedule.List_Shiftshedule_Employee
                        ' Number and department are read once per employee, before the day loop,
                        ' so each employee costs two queries however many days it has.
                        personalnumer = prsf_get_personal_number(obj_shiftshedule_employee.id)
                        department = prsf_get_personal_department(obj_shiftshedule_employee.id)
                        For Each obj_shiftshedule_worth As Shiftshedule_Worth In obj_shiftshedule_employee.List_Shiftshedule_Worth
                            'Neues Personalstammobjekt erstellen und ausfüllen
                            obj_personalstamm = New cls_personalstamm
                            With obj_personalstamm
                                .Id_tbl_sd_mitarbeiter = obj_shiftshedule_employee.id
                                ' Name and first name are joined directly, with no space or
                                ' separator between them.
                                .Name = obj_shiftshedule_employee.Name & obj_shiftshedule_employee.Firstname
                                .Personalnr = personalnumer
                                .Abteilung = department

                                .Datum = obj_shiftshedule_worth.Date
                                ' The weekday flag is set before the values, and both helpers
                                ' write into obj_personalstamm itself rather than into a copy.
                                prss_set_weekday_holiday(obj_personalstamm, obj_shiftshedule_worth.Date)
                                prss_set_personalstamm_worth(obj_personalstamm, obj_shiftshedule_worth)
                            End With
                            lst_shiftshedule_Personalstamm.Add(obj_personalstamm)
                        Next
                    Next
                    Return lst_shiftshedule_Personalstamm
                Catch ex As Exception
                    Throw ex
                End Try
            End Function

            ''' <summary>
            ''' Sets only the one weekday flag that matches currentDate, for example Samstag for a
            ''' Saturday. The other six flags are not touched, so on a new object they keep their
            ''' defaults.
            ''' </summary>
            Private Shared Sub prss_set_weekday_holiday(ByRef clsPersonalstamm As cls_personalstamm, currentDate As Date)
                Try
                    Select Case currentDate.DayOfWeek
                        Case DayOfWeek.Monday
                            clsPersonalstamm.Montag = True
                        Case DayOfWeek.Tuesday
                            clsPersonalstamm.Dienstag = True
                        Case DayOfWeek.Wednesday
                            clsPersonalstamm.Mittwoch = True
                        Case DayOfWeek.Thursday
                            clsPersonalstamm.Donnerstag = True
                        Case DayOfWeek.Friday
                            clsPersonalstamm.Freitag = True
                        Case DayOfWeek.Saturday
                            clsPersonalstamm.Samstag = True
                        Case DayOfWeek.Sunday
                            clsPersonalstamm.Sonntag = True
                    End Select
                Catch ex As Exception
                    Throw ex
                End Try
            End Sub

            ''' <summary>
            ''' Types 1, 3, 4 and 5 write Urlaub from Holiday, type 2 writes Krank from Sick and
            ''' type 6 writes Extrafrei from Overtime, each with its hours from the matching
            ''' minutes. The minute text must be in a form TimeSpan.Parse accepts, or a
            ''' FormatException is thrown.
            ''' </summary>
            Private Shared Sub prss_set_personalstamm_worth(ByRef clsPersonalstamm As cls_personalstamm, shiftsheduleWorth As Shiftshedule_Worth)
                Try
                    ' Value_GUID is resolved to the list of configured values for this shift
                    ' value. Each value writes its own pair of columns, so a day with several
                    ' values fills several pairs, and a later value of the same group overwrites
                    ' an earlier one.
                    Dim lst As List(Of system_config.cls_values) = timetracking_functions.pusf_get_shiftshedule_worth_from_idString(shiftsheduleWorth.Value_GUID, False)
                    With clsPersonalstamm
                        For Each value As system_config.cls_values In lst
                            ' Type 0 sets Wert and Wert_Stunden from Work and Work_minute. Type 7
                            ' and any type not listed leave the object unchanged.
                            Select Case value.Shiftshedule_Type
                                Case 0 'Arbeit
                                    .Wert = shiftsheduleWorth.Work
                                    .Wert_Stunden = TimeSpan.Parse(timetracking_functions.pusf_convert_minute_to_timestring(shiftsheduleWorth.Work_minute).ToString)
                                Case 1 'Urlaub
                                    .Urlaub = shiftsheduleWorth.Holiday
                                    .Urlaub_stunden = TimeSpan.Parse(timetracking_functions.pusf_convert_minute_to_timestring(shiftsheduleWorth.Holiday_minute).ToString)
                                Case 2 'Krank
                                    .Krank = shiftsheduleWorth.Sick
                                    .Krank_stunden = TimeSpan.Parse(timetracking_functions.pusf_convert_minute_to_timestring(shiftsheduleWorth.Sick_minute).ToString)
                                Case 3 'Verkürzt
                                    .Urlaub = shiftsheduleWorth.Holiday
                                    .Urlaub_stunden = TimeSpan.Parse(timetracking_functions.pusf_convert_minute_to_timestring(shiftsheduleWorth.Holiday_minute).ToString)
                                Case 4 'Sonstige
                                    .Urlaub = shiftsheduleWorth.Holiday
                                    .Urlaub_stunden = TimeSpan.Parse(timetracking_functions.pusf_convert_minute_to_timestring(shiftsheduleWorth.Holiday_minute).ToString)
                                Case 5 'Bildungsurlaub
                                    .Urlaub = shiftsheduleWorth.Holiday
                                    .Urlaub_stunden = TimeSpan.Parse(timetracking_functions.pusf_convert_minute_to_timestring(shiftsheduleWorth.Holiday_minute).ToString)
                                Case 6 'Überstundenfrei
                                    .Extrafrei = shiftsheduleWorth.Overtime
                                    .Extrafrei_stunden = TimeSpan.Parse(timetracking_functions.pusf_convert_minute_to_timestring(shiftsheduleWorth.Overtime_Minute).ToString)
                                Case 7
                            End Select
                        Next
                    End With
                Catch ex As Exception
                    Throw ex
                End Try
            End Sub

            ''' <summary>
            ''' Reads number from tbl_md_employee for the employee ID on a connection of its own,
            ''' closed in Finally. The scalar passes through pusf_check_DBNULL before the CInt
            ''' conversion.
            ''' </summary>
            Private Shared Function prsf_get_personal_number(idEmployee As Guid) As Integer
                Dim local_conn As New SqlConnection(cls_database_global.conn_str)
                Try
                    Dim cmd As New SqlCommand("SELECT number FROM tbl_md_employee WHERE ID = @Param", local_conn)
                    cmd.Parameters.AddWithValue("@Param", idEmployee)
                    If local_conn.State = ConnectionState.Closed Then local_conn.Open()
                    Return CInt(Global_Functions.pusf_check_DBNULL(cmd.ExecuteScalar))
                Catch ex As Exception
                    Throw ex
                Finally
                    If local_conn.State = ConnectionState.Open Then local_conn.Close()
                End Try
            End Function

            ''' <summary>
            ''' Reads Abteilung from tbl_SD_Mitarbeiter, a different table from the one the number
            ''' comes from, and returns it as text after pusf_check_DBNULL.
            ''' </summary>
            Private Shared Function prsf_get_personal_department(idEmployee As Guid) As String
                Dim local_conn As New SqlConnection(cls_database_global.conn_str)
                Try
                    Dim cmd As New SqlCommand("SELECT Abteilung FROM tbl_SD_Mitarbeiter WHERE ID = @Param", local_conn)
                    cmd.Parameters.AddWithValue("@Param", idEmployee)
                    If local_conn.State = ConnectionState.Closed Then local_conn.Open()
                    Return Global_Functions.pusf_check_DBNULL(cmd.ExecuteScalar).ToString
                Catch ex As Exception
                    Throw ex
                Finally
                    If local_conn.State = ConnectionState.Open Then local_conn.Close()
                End Try
            End Function
        End Class


#End Region

#Region "Events"
        ''' <summary>
        ''' Declares a delegate type with no parameters and no return value.
        ''' </summary>
        Public Delegate Sub timebooking_changedEventHandler()
#End Region
#End Region
    End Class
End Class
End Namespace
