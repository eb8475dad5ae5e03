' Reads an employee's overtime from the time-booking table and from the yearly carried-over
' balance, returning it as whole minutes, decimal hours or an "h:mm" string; it also holds shared
' helpers, statistics row types, form locking and time-calculation settings. Each overtime reader
' follows one path: build a parameter list, run a scalar SUM or TOP(1) query through
' cls_database_global, then convert the Decimal result, with any exception turned into 0 or
' "0:00". The minute and string forms of the carried balance are both derived from
' pusf_fill_overtime_before_decimal, so the three forms stay consistent. Form locking keeps rows
' in tbl_sys_form_locking, and a pusf_lock_form call that returns False should later be matched by
' puss_unlock_form for the same form name.
Imports ixledor.database
Imports ixledor.global.variables
Imports ixledor.global.system_config


Namespace data
Partial Public Class timetracking

    Public Shared Property Service As Boolean = False

    Public Const default_timestring = "0000"

    ''' <summary>
    ''' Sums work_overtime_minute for one employee over the inclusive date range. The Decimal scalar
    ''' goes through CInt, which rounds to the nearest integer with ties to even, so 90.5 becomes
    ''' 90. Only this one column is read, while the decimal and string variants also add the
    ''' Overtime column. A database error returns 0, which cannot be told apart from a real zero
    ''' sum.
    ''' </summary>
    Public Shared Function pusf_fill_overtime_minute(id_employee As Guid, start_date As DateTime, end_date As DateTime) As Integer
        Try

            Dim values As New List(Of cls_item_value)
            values.Clear()
            values.Add(New cls_item_value With {.item = "start_date", .value = start_date})
            values.Add(New cls_item_value With {.item = "end_date", .value = end_date})
            values.Add(New cls_item_value With {.item = "id_employee", .value = id_employee})

            ' Both bounds are inclusive against [Date]; if [Date] carries a time part, rows later
            ' on the end day than the time in end_date fall outside the range.
            Dim sql = "SELECT SUM(work_overtime_minute) FROM tbl_td_time_bookings WHERE ID_Employee = @id_employee AND ([Date] >= @start_date AND [Date] <= @end_date)"

            Dim overtime As Integer = CInt(cls_database_global.puf_get_scalar(Of Decimal)(sql, values))


            Return overtime
        Catch ex As Exception

            Return 0

        End Try

    End Function

    ''' <summary>
    ''' Adds two separate sums over the same employee and inclusive range, work_overtime_decimal and
    ''' then Overtime, reusing the one values list for both queries. With with_overtime_before, the
    ''' carried balance for the year of start_date is added once, even when the range runs into
    ''' another year: 10.5 + 2 + a carried 3.25 gives 15.75.
    ''' </summary>
    Public Shared Function pusf_fill_overtime_decimal(id_employee As Guid, start_date As DateTime, end_date As DateTime, Optional with_overtime_before As Boolean = False) As Decimal
        Try

            Dim values As New List(Of cls_item_value)
            values.Clear()
            values.Add(New cls_item_value With {.item = "start_date", .value = start_date})
            values.Add(New cls_item_value With {.item = "end_date", .value = end_date})
            values.Add(New cls_item_value With {.item = "id_employee", .value = id_employee})

            Dim overtime_decimal As Decimal = 0

            Dim sql = "SELECT SUM(work_overtime_decimal) FROM tbl_td_time_bookings WHERE ID_Employee = @id_employee AND ([Date] >= @start_date AND [Date] <= @end_date)"
            overtime_decimal = cls_database_global.puf_get_scalar(Of Decimal)(sql, values)


            sql = "SELECT SUM(Overtime) FROM tbl_td_time_bookings WHERE ID_Employee = @id_employee AND ([Date] >= @start_date AND [Date] <= @end_date)"
            overtime_decimal += cls_database_global.puf_get_scalar(Of Decimal)(sql, values)

            If with_overtime_before = True Then
                overtime_decimal += timetracking.pusf_fill_overtime_before_decimal(id_employee, Microsoft.VisualBasic.Year(start_date))
            End If

            Return overtime_decimal
        Catch ex As Exception

            Return 0

        End Try

    End Function

    ''' <summary>
    ''' Builds the same total as pusf_fill_overtime_decimal, using the same two queries and the
    ''' optional carried balance, and then formats it as hours and minutes. Any failure yields
    ''' "0:00".
    ''' </summary>
    Public Shared Function pusf_fill_overtime_string(id_employee As Guid, start_date As DateTime, end_date As DateTime, Optional with_overtime_before As Boolean = False) As String
        Try

            Dim values As New List(Of cls_item_value)
            values.Clear()
            values.Add(New cls_item_value With {.item = "start_date", .value = start_date})
            values.Add(New cls_item_value With {.item = "end_date", .value = end_date})
            values.Add(New cls_item_value With {.item = "id_employee", .value = id_employee})

            Dim overtime_decimal As Decimal = 0

            Dim sql = "SELECT SUM(work_overtime_decimal) FROM tbl_td_time_bookings WHERE ID_Employee = @id_employee AND ([Date] >= @start_date AND [Date] <= @end_date)"
            overtime_decimal = cls_database_global.puf_get_scalar(Of Decimal)(sql, values)


            sql = "SELECT SUM(Overtime) FROM tbl_td_time_bookings WHERE ID_Employee = @id_employee AND ([Date] >= @start_date AND [Date] <= @end_date)"
            overtime_decimal += cls_database_global.puf_get_scalar(Of Decimal)(sql, values)

            If with_overtime_before = True Then
                overtime_decimal += timetracking.pusf_fill_overtime_before_decimal(id_employee, Microsoft.VisualBasic.Year(start_date))
            End If

            ' Whole hours go before the colon and the fractional hour times 60, in two digits,
            ' after it. For 7.5 hours that is 7 and 60 × 0.5 = 30. Math.Truncate rounds toward
            ' zero, so a negative balance carries the sign in both parts: -1.5 gives -1 and -30.
            Return Math.Truncate(overtime_decimal).ToString & ":" & (60 * (overtime_decimal - Math.Truncate(overtime_decimal))).ToString("00")
        Catch ex As Exception

            Return "0:00"

        End Try

    End Function


    ''' <summary>
    ''' Reads lzk from the employee's yearworth rows for the given year. TOP(1) with ORDER BY
    ''' [month] picks the lowest month present, so with rows for months 1 and 2 the month 1 value is
    ''' returned. The value is treated as decimal hours by the callers below, and any exception
    ''' gives 0.
    ''' </summary>
    Public Shared Function pusf_fill_overtime_before_decimal(id_employee As Guid, year As Integer) As Decimal
        Try

            Dim values As New List(Of cls_item_value)
            values.Clear()
            values.Add(New cls_item_value With {.item = "year", .value = year})
            values.Add(New cls_item_value With {.item = "id_employee", .value = id_employee})

            Dim overtime_before As Decimal = 0

            Dim sql = "SELECT TOP(1) lzk FROM tbl_md_employee_yearworth WHERE ID_Employee = @id_employee AND [year] = @year ORDER BY [month]"
            overtime_before = cls_database_global.puf_get_scalar(Of Decimal)(sql, values)


            Return overtime_before
        Catch ex As Exception

            Return 0

        End Try

    End Function


    ''' <summary>
    ''' Converts the carried balance to minutes: the whole-hour part times 60 plus the fraction
    ''' times 60, which equals the value times 60. So 2.25 gives 120 + 15 = 135, and -1.5 gives -60
    ''' - 30 = -90. CInt then rounds any leftover fraction to the nearest integer, ties to even.
    ''' </summary>
    Public Shared Function pusf_fill_overtime_before_minute(id_employee As Guid, year As Integer) As Integer
        Try


            Dim overtime_before_decimal As Decimal

            overtime_before_decimal = pusf_fill_overtime_before_decimal(id_employee, year)

            Dim int_overtime_before As Integer = CInt((Math.Truncate(overtime_before_decimal) * 60) + (60 * (overtime_before_decimal - Math.Truncate(overtime_before_decimal))))

            Return int_overtime_before
        Catch ex As Exception

            Return 0

        End Try

    End Function

    ''' <summary>
    ''' Formats the carried balance the same way as pusf_fill_overtime_string, so 3.75 gives "3:45".
    ''' pusf_fill_overtime_before_decimal already turns errors into 0, so a failed lookup also shows
    ''' "0:00".
    ''' </summary>
    Public Shared Function pusf_fill_overtime_before_string(id_employee As Guid, year As Integer) As String
        Try


            Dim overtime_before_decimal As Decimal

            overtime_before_decimal = pusf_fill_overtime_before_decimal(id_employee, year)

            Dim str_overtime_before As String = Math.Truncate(overtime_before_decimal).ToString & ":" & (60 * (overtime_before_decimal - Math.Truncate(overtime_before_decimal))).ToString("00")

            Return str_overtime_before
        Catch ex As Exception

            Return "0:00"

        End Try

    End Function


    ''' <summary>
    ''' Shared separator characters, one set for the whole process; changing them affects every
    ''' caller of this class.
    ''' </summary>
    Public Shared Property seperator As Char = ","c

    Public Shared Property db_seperator As Char = ";"c

    ''' <summary>
    ''' Shared lists created once, when the class is first used. Every caller reads and modifies the
    ''' same instance, so contents persist until someone clears them.
    ''' </summary>
    Public Shared Property List_ValueWorth_Shiftshedule As New List(Of cls_values)

    Public Shared Property List_ValueWorth_DaysOfWeek As New List(Of cls_values)

    ''' <summary>
    ''' The instance helpers need a timetracking object; the shared overloads below take a month and
    ''' a year instead of a date.
    ''' </summary>
    Public Function FirstDayOfMonth(ByVal sourceDate As DateTime) As DateTime
        Dim first As New DateTime(sourceDate.Year, sourceDate.Month, 1)

        Return first
    End Function

    ''' <summary>
    ''' Goes to day 1, forward one month, then back one day, so month lengths and leap years come
    ''' from DateTime: month 2 of a leap year ends on day 29.
    ''' </summary>
    Public Function LastDayOfMonth(ByVal sourceDate As DateTime) As DateTime
        Dim first As New DateTime(sourceDate.Year, sourceDate.Month, 1)
        Dim last As DateTime = first.AddMonths(1).AddDays(-1)

        Return last
    End Function


    ''' <summary>
    ''' month and year are untyped, so they are bound late and converted at run time. An
    ''' out-of-range value such as month 13 throws in the DateTime constructor and is caught there.
    ''' Returning Nothing then yields DateTime.MinValue, not a null.
    ''' </summary>
    Public Shared Function FirstDayOfMonth(month, year) As DateTime
        Try
            Dim first As New DateTime(year, month, 1)
            Return first
        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Uses the same end-of-month steps as the instance overload; invalid input also returns
    ''' DateTime.MinValue.
    ''' </summary>
    Public Shared Function LastDayOfMonth(month, year) As DateTime
        Try
            Dim first As New DateTime(year, month, 1)
            Dim last As DateTime = first.AddMonths(1).AddDays(-1)
            Return last
        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Accepts any object whose text form is a GUID, such as a Guid or a string. Nothing or
    ''' malformed text throws, since there is no Try here.
    ''' </summary>
    Public Shared Function ParseEmployee(ByVal id_employee) As Guid
        Return System.Guid.Parse(id_employee.ToString())
    End Function

    ''' <summary>
    ''' Result row types for monthly and yearly employee statistics.
    ''' </summary>
    Public Class Analysis

        ''' <summary>
        ''' One row per employee and statistic. It inherits the booking fields of cls_time_booking
        ''' and adds identity, group and shift fields plus result values in integer, decimal and
        ''' string form.
        ''' </summary>
        Public Class Employee_Monthly_Statistics
            Inherits timetracking.cls_time_booking

            Public Property Statistic As String

            Public Property Execute_DateTime As DateTime

            Public Property Number As Integer

            Public Property Name As String

            Public Property Firstname As String

            Public Property Assistance As Boolean

            Public Property Shiftshedule_Group_Number As Integer

            Public Property Shiftshedule_Group_Name As String

            Public Property Value_Guid As String

            Public Property Shift_Type As String

            Public Property ResultValue As Integer

            Public Property ResultDecimal As Decimal

            Public Property ResultString As String

            Public Property Result2Decimal As Decimal

            Public Property Result2String As String

            Public Property DayOfWeek As Integer

            Public Property Info As String

            Public Property IsHoliday As Boolean

        End Class

        ''' <summary>
        ''' One row per employee, with three parallel sets of twelve month values plus a year total:
        ''' Decimal, Decimal2 and Integer.
        ''' </summary>
        Public Class Employee_Yearly_Statistics
            Inherits cls_functions

            Public Property Statistic As String

            Public Property Execute_DateTime As DateTime

            Public Property ID_Employee As Guid

            Public Property Number As Integer

            Public Property Name As String

            Public Property Firstname As String

            Public Property Shiftshedule_Group_Number As Integer

            Public Property Shiftshedule_Group_Name As String

            Public Property January_Decimal As Decimal
            Public Property February_Decimal As Decimal
            Public Property March_Decimal As Decimal
            Public Property April_Decimal As Decimal
            Public Property May_Decimal As Decimal
            Public Property June_Decimal As Decimal
            Public Property July_Decimal As Decimal
            Public Property August_Decimal As Decimal
            Public Property September_Decimal As Decimal
            Public Property October_Decimal As Decimal
            Public Property November_Decimal As Decimal
            Public Property December_Decimal As Decimal
            Public Property Year_Decimal As Decimal

            Public Property January_Decimal2 As Decimal
            Public Property February_Decimal2 As Decimal
            Public Property March_Decimal2 As Decimal
            Public Property April_Decimal2 As Decimal
            Public Property May_Decimal2 As Decimal
            Public Property June_Decimal2 As Decimal
            Public Property July_Decimal2 As Decimal
            Public Property August_Decimal2 As Decimal
            Public Property September_Decimal2 As Decimal
            Public Property October_Decimal2 As Decimal
            Public Property November_Decimal2 As Decimal
            Public Property December_Decimal2 As Decimal
            Public Property Year_Decimal2 As Decimal

            Public Property January_Integer As Integer
            Public Property February_Integer As Integer
            Public Property March_Integer As Integer
            Public Property April_Integer As Integer
            Public Property May_Integer As Integer
            Public Property June_Integer As Integer
            Public Property July_Integer As Integer
            Public Property August_Integer As Integer
            Public Property September_Integer As Integer
            Public Property October_Integer As Integer
            Public Property November_Integer As Integer
            Public Property December_Integer As Integer
            Public Property Year_Integer As Integer

            Private _January_Integer2 As Integer
            Private _February_Integer2 As Integer
            Private _March_Integer2 As Integer
            Private _April_Integer2 As Integer
            Private _May_Integer2 As Integer
            Private _June_Integer2 As Integer
            Private _July_Integer2 As Integer
            Private _August_Integer2 As Integer
            Private _September_Integer2 As Integer
            Private _October_Integer2 As Integer
            Private _November_Integer2 As Integer
            Private _December_Integer2 As Integer
            Private _Year_Integer2 As Integer

        End Class

    End Class

    ''' <summary>
    ''' Row type of tbl_sys_form_locking; each row marks a form name as opened by one user.
    ''' </summary>
    Public Class cls_sys_form_locking

        Public Property Id As Guid

        Public Property Id_user As Guid

        Public Property Name As String

        Public Property Formname As String

        ''' <summary>
        ''' Set when the object is constructed, so a saved lock row records when the object was
        ''' made.
        ''' </summary>
        Public Property Timestamp As DateTime = DateTime.Now()

        ''' <summary>
        ''' Returns True when the form is already held and should open read-only, and False when the
        ''' caller now holds it. All rows for the form name are read regardless of user, so a lock
        ''' the same user left behind also counts. One particular user name skips both the check and
        ''' the insert and gets False. Exceptions are rethrown to the caller.
        ''' </summary>
        Public Shared Function pusf_lock_form(ByVal formName As String) As Boolean
            Try
                If pcls_credentials.user_name.ToLower() = "jdoe" Then
                    Return False
                End If

                Dim values As New List(Of cls_item_value)

                values.Add(New cls_item_value With {.item = "formname", .value = formName})

                Dim list_locking As New List(Of timetracking.cls_sys_form_locking)

                cls_database_global.pus_fill_class(Of timetracking.cls_sys_form_locking)(list_locking, "tbl_sys_form_locking", Nothing, values, Nothing, Nothing, True)

                If list_locking.Count > 0 Then
                    Dim text = ""
                    ' Holder names are joined with "/" and the trailing slash is trimmed, so
                    ' holders A and B give "A/B".
                    For Each entry In list_locking
                        text += entry.Name + "/"
                    Next
                    text = text.TrimEnd("/"c)

                    MessageBox.Show("Der Beleg wird aktuell von einem oder mehreren Benutzern (" & text & ") verwendet." & vbCrLf & "Sie haben nur Lesezugriff auf das Formular.", "Schichtplan", MessageBoxButtons.OK, MessageBoxIcon.Information)

                    Return True
                End If

                ' A new row with a fresh id and the current credentials claims the form;
                ' puss_unlock_form later removes it by that id.
                Dim locking = New timetracking.cls_sys_form_locking() With {
                    .Id = System.Guid.NewGuid(),
                    .Id_user = pcls_credentials.id_user,
                    .Name = pcls_credentials.user_name,
                    .Formname = formName
                }

                cls_database_global.pus_save_class(Of timetracking.cls_sys_form_locking)(locking, "tbl_sys_form_locking", Nothing, Nothing, True, Nothing, False)

                Return False
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Loads only the rows for this form name and the current user id, then deletes them keyed
        ''' on "id". Other users' locks stay in place, and several leftover rows of this user are
        ''' all removed. Exceptions propagate to the caller.
        ''' </summary>
        Public Shared Sub puss_unlock_form(ByVal formName As String)
            Try
                Dim values As New List(Of cls_item_value)

                values.Add(New cls_item_value With {.item = "formname", .value = formName})
                values.Add(New cls_item_value With {.item = "id_user", .value = pcls_credentials.id_user})

                Dim list_locking As New List(Of timetracking.cls_sys_form_locking)

                cls_database_global.pus_fill_class(Of timetracking.cls_sys_form_locking)(list_locking, "tbl_sys_form_locking", Nothing, values, Nothing, Nothing, True)

                Dim list_key As New List(Of String)
                list_key.Add("id")

                cls_database_global.pus_delete_class(Of timetracking.cls_sys_form_locking)(list_locking, "tbl_sys_form_locking", list_key, False)

            Catch ex As Exception
                Throw ex
            End Try
        End Sub

    End Class

    Partial Public Class cls_timecalculation_configuration
        Inherits cls_functions

        ''' <summary>
        ''' Backing fields with their defaults: duplicate tracking is on with a value of 2, overtime
        ''' autobooking and break correction are off, and every show_exception flag is on.
        ''' </summary>
        Private _id_client As Guid
        Private _id_location As Guid
        Private _autobooking_overtime As Boolean = False
        Private _correct_breaktime As Boolean = False
        Private _track_duplicate_bookings As Boolean = True
        Private _duplicate_minutes As Integer = 2
        Private _show_exception_come_to_late As Boolean = True
        Private _show_exception_go_to_early As Boolean = True
        Private _show_exception_go_to_late As Boolean = True
        Private _show_exception_automatic_booking_go As Boolean = True
        Private _show_exception_duplicate_booking As Boolean = True
        Private _show_exception_automatic_booking_break As Boolean = True
        Private _show_exception_no_break_booking As Boolean = True
        Private _show_exception_incomplete_booking_work As Boolean = True
        Private _show_exception_incomplete_booking_break As Boolean = True
        Private _show_exception_too_much_break As Boolean = True
        Private _show_exception_not_enough_break As Boolean = True
        Private _show_exception_not_present As Boolean = True

        ''' <summary>
        ''' Each setter hands the backing field, the new value and the property's name to
        ''' prs_Property_Changed, inherited from cls_functions, instead of assigning directly. A new
        ''' property should follow the same pattern, with the name string matching the property.
        ''' </summary>
        Public Property Id_client As Guid
            Set(value As Guid)
                prs_Property_Changed(Me._id_client, value, "Id_client")
            End Set
            Get
                Return Me._id_client
            End Get
        End Property

        Public Property Id_location As Guid
            Set(value As Guid)
                prs_Property_Changed(Me._id_location, value, "Id_location")
            End Set
            Get
                Return Me._id_location
            End Get
        End Property

        Public Property Autobooking_overtime As Boolean
            Set(value As Boolean)
                prs_Property_Changed(Me._autobooking_overtime, value, "Autobooking_overtime")
            End Set
            Get
                Return Me._autobooking_overtime
            End Get
        End Property

        Public Property Correct_breaktime As Boolean
            Set(value As Boolean)
                prs_Property_Changed(Me._correct_breaktime, value, "Correct_breaktime")
            End Set
            Get
                Return Me._correct_breaktime
            End Get
        End Property

        Public Property Track_Duplicate_Bookings As Boolean
            Set(value As Boolean)
                prs_Property_Changed(Me._track_duplicate_bookings, value, "Track_Duplicate_Bookings")
            End Set
            Get
                Return Me._track_duplicate_bookings
            End Get
        End Property

        Public Property Duplicate_minutes As Integer
            Set(value As Integer)
                prs_Property_Changed(Me._duplicate_minutes, value, "Duplicate_minutes")
            End Set
            Get
                Return Me._duplicate_minutes
            End Get
        End Property

        Public Property Show_exception_come_to_late() As Boolean
            Set(value As Boolean)
                prs_Property_Changed(Me._show_exception_come_to_late, value, "Show_exception_come_to_late")
            End Set
            Get
                Return Me._show_exception_come_to_late
            End Get
        End Property

        Public Property Show_exception_go_to_early As Boolean
            Set(value As Boolean)
                prs_Property_Changed(Me._show_exception_go_to_early, value, "Show_exception_go_to_early")
            End Set
            Get
                Return Me._show_exception_go_to_early
            End Get
        End Property

        Public Property Show_exception_go_to_late As Boolean
            Set(value As Boolean)
                prs_Property_Changed(Me._show_exception_go_to_late, value, "Show_exception_go_to_late")
            End Set
            Get
                Return Me._show_exception_go_to_late
            End Get
        End Property

        Public Property Show_exception_automatic_booking_go As Boolean
            Set(value As Boolean)
                prs_Property_Changed(Me._show_exception_automatic_booking_go, value, "Show_exception_automatic_booking_go")
            End Set
            Get
                Return Me._show_exception_automatic_booking_go
            End Get
        End Property

    End Class

End Class
End Namespace
