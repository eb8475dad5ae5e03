' Shared helpers for time tracking. They convert between "hh:mm" text, signed minute counts,
' decimal hours and TimeSpans, and work out weekday names and calendar-week dates. They also read
' per-employee overtime, holiday and sick totals from the yearworth, overtime, shiftshedule and
' time-booking tables. Most balance queries take the employee's latest yearworth row, by year and
' then month, as the opening value and then add or subtract bookings from that period.
' puss_set_employee_yearworth uses prsf_get_yearworth, prsf_get_holiday_count and
' prsf_get_overtime to carry those balances into a January row for the following year. Most
' methods rethrow errors, puss_check_timeformat shows them in a message box instead, and
' pusf_timespan_subtract returns 0.
Imports ixledor.database
Imports ixledor.global.data
Imports ixledor.global.data.timetracking
Imports ixledor.global.system_config
Imports ixledor.global.variables
Imports System.Globalization
Imports System.Data.SqlClient

''' <summary>
''' Every member is Shared and the class holds no state, so calls can be made in any order.
''' </summary>
Public Class timetracking_functions
    ''' <summary>
    ''' Normalizes user-typed time text in place through ByRef into "hh:mm". A lone digit is read as
    ''' hours, and a lone digit after a colon or a third digit is read as tens of minutes. Examples:
    ''' "7" gives "07:00", "12" gives "12:00", "123" gives "12:30" and "1230" gives "12:30". Four
    ''' characters that include a colon, such as "08:30", match no branch and stay as typed.
    ''' </summary>
    Public Shared Sub puss_check_timeformat(ByRef newValue As String)
        Try
            ' For a String, "= Nothing" is also true for "", so both null and empty input become
            ' "00:00".
            If newValue = Nothing Then
                newValue = "00:00"
            Else
                ' Only a single character without a colon reaches this branch. A lone ":" matches
                ' no branch and is left as it is.
                If newValue.Length = 1 And newValue.IndexOf(":") = -1 Then
                    newValue = "0" & newValue & ":00"
                ElseIf newValue.Length = 2 And newValue.IndexOf(":") > -1 Then
                    ' A leading colon means minutes only. For example, ":3" becomes "00:30", so
                    ' the digit counts as tens of minutes.
                    If newValue.IndexOf(":") = 0 Then
                        newValue = "00" & newValue & "0"
                    ElseIf newValue.IndexOf(":") = 1 Then
                        newValue = "0" & newValue & "00"
                    End If
                ElseIf newValue.Length = 2 And newValue.IndexOf(":") = -1 Then
                    newValue = newValue & ":00"
                ElseIf newValue.Length = 3 And newValue.IndexOf(":") = -1 Then
                    ' The third digit becomes the tens of minutes: "123" gives "12:3" and then
                    ' "12:30".
                    newValue = newValue.Insert(2, ":")
                    newValue = newValue & "0"
                ElseIf newValue.Length = 3 And newValue.IndexOf(":") > -1 Then
                    ' Three characters with a colon are padded by where the colon sits: ":30"
                    ' gives "00:30", and "12:" gives "12:00".
                    If newValue.IndexOf(":") = 0 Then
                        newValue = "00" & newValue
                    ElseIf newValue.IndexOf(":") = 1 Then
                        newValue = "0" & newValue
                    ElseIf newValue.IndexOf(":") = 2 Then
                        newValue = newValue & "00"
                    End If
                ElseIf newValue.Length = 4 And newValue.IndexOf(":") = -1 Then
                    ' Four digits are split after the second one, so "1230" gives "12:30".
                    newValue = newValue.Insert(2, ":")
                ElseIf newValue.Length = 5 And newValue.IndexOf(":") = -1 Then
                    ' Five characters with no colon, such as "12300", cannot be split into hours
                    ' and minutes and are rejected.
                    Throw New Exception("Ungültiges Zeitformat. (Gültige Eingaben sind 'hh:mm' oder 'hhmm')")
                ElseIf newValue.Length > 5 And newValue.IndexOf(":") <> newValue.Length - 3 Then
                    ' Longer text passes only as more hour digits before ":mm", such as "160:30".
                    Throw New Exception("Ungültiges Zeitformat. (Gültige Eingaben sind 'hh:mm' oder 'hhmm')")
                End If
            End If
        Catch ex As Exception
            ' Errors are shown to the user and are not passed to the caller. Every throw happens
            ' before any assignment, so rejected input leaves newValue as it was typed.
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Convert.ToInt32 on a Decimal rounds to the nearest integer, and exact halves go to the even
    ''' neighbour. For example, 1.25 hours gives 75 minutes, and 0.0125 hours gives 0.75 minutes,
    ''' which rounds to 1.
    ''' </summary>
    Public Shared Function pusf_convert_decimal_to_minutes(value As Decimal) As Integer
        Return Convert.ToInt32(value * 60)
    End Function

    ''' <summary>
    ''' Converts decimal hours to rounded minutes and then to text. For example, 1.5 gives 90 and
    ''' then "01:30", and -0.25 gives -15 and then "-00:15".
    ''' </summary>
    Public Shared Function pusf_convert_decimal_to_timestring(value As Decimal) As String
        Try
            Return pusf_convert_minute_to_timestring(Convert.ToInt32(value * 60))
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Integer divided by Integer with "/" yields a Double, which is converted to Decimal on
    ''' return. For example, 90 gives 1.5 and 20 gives about 0.3333. The zero branch returns the
    ''' same value the division would.
    ''' </summary>
    Public Shared Function pusf_convert_minute_to_decimal(value As Integer) As Decimal
        Try
            If value = 0 Then
                Return 0
            Else
                Return value / 60
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Formats signed minutes as hh:mm with at least two hour digits, and hours above 99 keep all
    ''' their digits. For example, 6030 gives "100:30". pusf_convert_timestring_to_minute reads this
    ''' format back.
    ''' </summary>
    Public Shared Function pusf_convert_minute_to_timestring(value As Integer) As String
        Try
            Dim hour As Integer
            Dim minute As Integer
            Dim stringhour As String
            Dim stringminute As String
            Dim isNegative As Boolean = False

            ' The sign is removed before splitting so that Mod and Int work on a positive value.
            ' It is put back as a leading "-", so -75 gives "-01:15".
            If value < 0 Then
                isNegative = True
                value *= -1
            End If

            ' value / 60 is a Double and Int floors it. For example, 135 gives 2.25, which floors
            ' to 2 hours.
            hour = Int(value / 60)
            ' 135 Mod 60 leaves 15 minutes, so 135 is shown as "02:15".
            minute = value Mod 60

            If hour < 10 Then stringhour = "0" & hour.ToString Else stringhour = hour.ToString
            If minute < 10 Then stringminute = "0" & minute Else stringminute = minute.ToString

            If isNegative Then
                Return "-" & stringhour & ":" & stringminute
            Else
                Return stringhour & ":" & stringminute
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Reads "hh:mm" or "-hh:mm" back into signed total minutes and returns 0 for Nothing. Text
    ''' without a colon has no time(1), so the IndexOutOfRangeException is rethrown, and non-numeric
    ''' parts fail in CInt.
    ''' </summary>
    Public Shared Function pusf_convert_timestring_to_minute(value As String) As Integer
        Try
            If value IsNot Nothing AndAlso value IsNot "" Then
                Dim isNegative As Boolean = False
                Dim time() As String

                ' The sign is taken from any "-" in the text rather than from the hour value. This
                ' is needed because "-00:30" parses its hour as CInt("-00") = 0, which has no
                ' sign. It still gives -30.
                If value.IndexOf("-") > -1 Then
                    isNegative = True
                End If

                time = value.Split(":")

                Dim hour As Integer = CInt(time(0))
                Dim minute As Integer = CInt(time(1))

                ' Hours are made positive so they add in the same direction as the minutes before
                ' the sign is applied. For example, "-01:15" gives 1 hour, then 75 minutes, then
                ' -75.
                If hour < 0 Then hour *= -1

                minute = minute + (60 * hour)

                If isNegative Then minute *= -1

                Return minute
            Else
                Return 0
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' CDate parses with the current culture, and text it cannot read raises an exception that is
    ''' rethrown.
    ''' </summary>
    Public Shared Function pusf_convert_timestring_to_timespan(value As String) As TimeSpan
        Try
            ' Only the time of day of the parsed value is kept; any date part in value is
            ' dropped. Example: "08:30" gives 08:30:00.
            Return CDate(value).TimeOfDay
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns German two-letter weekday abbreviations from Monday "Mo" to Sunday "So".
    ''' </summary>
    Public Shared Function pusf_get_short_dayname(currentDate As Date) As String
        Try
            Select Case currentDate.DayOfWeek
                Case DayOfWeek.Monday
                    Return "Mo"
                Case DayOfWeek.Tuesday
                    Return "Di"
                Case DayOfWeek.Wednesday
                    Return "Mi"
                Case DayOfWeek.Thursday
                    Return "Do"
                Case DayOfWeek.Friday
                    Return "Fr"
                Case DayOfWeek.Saturday
                    Return "Sa"
                ' Sunday is the only DayOfWeek value not listed above, so Case Else always means
                ' Sunday.
                Case Else
                    Return "So"
            End Select
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Finds the Monday that starts an ISO week. 4 January always falls in week 1, so the method
    ''' steps back to that week's Monday and then adds whole weeks.
    ''' </summary>
    Public Shared Function pusf_get_startdate_from_calendarWeek(weekNumber As Integer, year As Integer) As Date
        Try
            ' The text "04.01.yyyy" is converted by the current culture, and it means 4 January
            ' only where day comes before month.
            Dim startdate As Date = "04.01." & year.ToString
            ' Maps .NET's Sunday=0 numbering to Monday=1 through Sunday=7. Sunday gives (0+6) Mod
            ' 7 + 1 = 7, and Monday gives (1+6) Mod 7 + 1 = 1.
            Dim dayOfWeek As Integer = CInt((startdate).DayOfWeek + 6) Mod 7 + 1

            ' If 4 January is a Thursday, dayOfWeek is 4 and the date moves back 3 days to Monday
            ' 1 January. Week 3 then adds 14 days, which gives 15 January.
            Return startdate.AddDays(1 - dayOfWeek).AddDays((weekNumber - 1) * 7)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Public Shared Function pusf_GetNumberOfWeeks(year As Integer) As Integer
        Try
            ' "01.01." reads the same whether the culture puts day or month first, so this
            ' conversion does not depend on that order.
            Dim dateFrom As Date = CDate("01.01." & year.ToString)
            ' Adding a year and subtracting a day always lands on 31 December, including in leap
            ' years.
            Dim dateTo As Date = dateFrom.AddYears(1).AddDays(-1)

            ' Under ISO 8601 a year has 53 calendar weeks when it starts or ends on a Thursday.
            If dateFrom.DayOfWeek = DayOfWeek.Thursday OrElse dateTo.DayOfWeek = DayOfWeek.Thursday Then Return 53 Else Return 52
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Uses the current culture's CalendarWeekRule and FirstDayOfWeek, so the result depends on the
    ''' machine's regional settings. GetWeekOfYear gives late-December days a week of the same year,
    ''' so it can differ from the ISO-based pusf_get_startdate_from_calendarWeek around the turn of
    ''' the year.
    ''' </summary>
    Public Shared Function pusf_GetWeekNumber(currentDate As Date) As Integer
        Try
            Dim myCI = CultureInfo.CurrentCulture
            Return myCI.Calendar.GetWeekOfYear(currentDate, myCI.DateTimeFormat.CalendarWeekRule, myCI.DateTimeFormat.FirstDayOfWeek)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the Monday of the given week, using first-four-day weeks that start on Monday. The
    ''' branch depends on whether 1 January belongs to week 1 of its own year.
    ''' </summary>
    Public Shared Function pusf_GetFirstDayOfWeek(weekNumber As Integer, year As Integer) As Date
        Try

            ' Get the calendar.
            Dim calendar As Calendar = CultureInfo.CurrentCulture.Calendar

            ' First day of the year.
            Dim YearStart As Date = New Date(year, 1, 1)

            ' 1 January is in week 1 when it falls on Monday to Thursday, and then week 1's Monday
            ' is on or before it. For example, on a Wednesday the count is 3, so the offset is -3
            ' + 1 = -2, which is 30 December of the previous year. Week 2 then adds 7 days.
            If (calendar.GetWeekOfYear(YearStart, CalendarWeekRule.FirstFourDayWeek, DayOfWeek.Monday) = 1) Then
                Return calendar.AddDays(YearStart, ((weekNumber - 1) * 7) - prsf_GetDayCountFromMonday(calendar.GetDayOfWeek(YearStart)) + 1)
            Else
                Dim dow As DayOfWeek = calendar.GetDayOfWeek(YearStart)
                Dim doyInt As Integer = Convert.ToInt32(dow)
                ' 1 January on Friday to Sunday belongs to the previous year's last week, so week
                ' 1 starts on the following Monday. For example, a Saturday gives 7 - 6 + 1 = 2
                ' days later, which is 3 January, and a Sunday gives 1 day later.
                Return calendar.AddDays(YearStart, ((weekNumber - 1) * 7) + ((7 - prsf_GetDayCountFromMonday(calendar.GetDayOfWeek(YearStart))) + 1))
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Numbers weekdays from Monday = 1 to Sunday = 7, unlike the DayOfWeek enum, where Sunday is
    ''' 0. The week-start offsets above rely on this numbering.
    ''' </summary>
    Private Shared Function prsf_GetDayCountFromMonday(dow As DayOfWeek) As Integer
        Select Case dow
            Case DayOfWeek.Monday
                Return 1
            Case DayOfWeek.Tuesday
                Return 2
            Case DayOfWeek.Wednesday
                Return 3
            Case DayOfWeek.Thursday
                Return 4
            Case DayOfWeek.Friday
                Return 5
            Case DayOfWeek.Saturday
                Return 6
            Case Else
                Return 7
        End Select
    End Function

    ''' <summary>
    ''' Returns the minutes from timeFrom to timeTo and wraps past midnight. For example, 22:00 to
    ''' 06:00 gives -16 hours, which is -960 minutes, and adding 1440 gives 480. Equal times give 0,
    ''' not a full day.
    ''' </summary>
    Public Shared Function pusf_timespan_subtract(timeFrom As TimeSpan, timeTo As TimeSpan) As Integer
        Try
            If timeFrom = timeTo Then
                Return 0
            Else
                Dim minutes As Integer = 0
                Dim ts As TimeSpan = timeTo.Subtract(timeFrom)

                ' Only Hours and Minutes are read, so seconds are dropped and any whole days in
                ' the difference are lost.
                minutes = (ts.Hours * 60) + ts.Minutes

                ' A negative result is taken as a span that crosses midnight, and one day of 1440
                ' minutes is added.
                If minutes < 0 Then minutes += 1440
                Return minutes
            End If
        Catch
            ' Any error yields 0 minutes instead of an exception.
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Splits idString by timetracking.db_seperator and loads one tbl_sys_values row per ID into a
    ''' new cls_values, keeping input order and any duplicates. When workOnly is set, only entries
    ''' with Shiftshedule_Type 0 are kept. The result is Nothing, not an empty list, for empty input
    ''' or when that filter leaves nothing, so callers must check for Nothing.
    ''' </summary>
    Public Shared Function pusf_get_shiftshedule_worth_from_idString(idString As String, workOnly As Boolean) As List(Of cls_values)
        Try
            Dim lst_values As New List(Of cls_values)
            Dim scl_value As cls_values
            Dim lst_id As List(Of String)
            Dim lst_clauses As New List(Of database.cls_item_value)

            If idString IsNot Nothing AndAlso idString <> "" Then
                lst_id = idString.Split(timetracking.db_seperator).ToList

                If lst_id IsNot Nothing AndAlso lst_id.Count > 0 Then
                    ' A single "ID" clause is built once and its value is replaced for each ID, so
                    ' each fill query filters on the current ID only.
                    lst_clauses.Add(New database.cls_item_value With {.item = "ID"})

                    For Each currentID As String In lst_id
                        scl_value = New cls_values
                        ' Guid.Parse throws a FormatException for a malformed or empty piece. A
                        ' trailing separator produces such a piece, and the exception is rethrown.
                        lst_clauses(0).value = Guid.Parse(currentID)

                        cls_database_global.pus_fill_class(scl_value, "tbl_sys_values", Nothing, lst_clauses, Nothing, Nothing)
                        lst_values.Add(scl_value)
                    Next

                    If workOnly Then
                        Dim lst_workOnly As New List(Of cls_values)

                        For Each currentValue As cls_values In lst_values
                            If currentValue.Shiftshedule_Type = 0 Then lst_workOnly.Add(currentValue)
                        Next

                        ' If workOnly removes every entry, the method returns Nothing. Otherwise
                        ' the filtered list replaces the full one.
                        If lst_workOnly.Count = 0 Then Return Nothing Else lst_values = lst_workOnly
                    End If

                    Return lst_values
                Else
                    Return Nothing
                End If
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Public Shared Function pusf_get_current_overtime_planning(idEmployee As Guid) As Decimal
        Try
            Dim sql As String = "
				DECLARE @id_employee UNIQUEIDENTIFIER; 
				SET @id_employee = @Param1; 

				DECLARE @year INT; 
				SET @year = (SELECT MAX([year]) FROM tbl_md_employee_yearworth WHERE id_employee = @id_employee); 

				DECLARE @month INT; 
				SET @month = (SELECT MAX([month]) FROM tbl_md_employee_yearworth WHERE id_employee = @id_employee AND [year] = @year);

				DECLARE @overtime DECIMAL(18,2); 
				SET @overtime = (SELECT lzk FROM tbl_md_employee_yearworth WHERE id_employee = @id_employee AND [year] = @year AND [month] = @month); 
				SET @overtime = (CASE WHEN @overtime IS NULL THEN 0 ELSE @overtime END); 

				DECLARE @current_overtime DECIMAL(18,2); 
				SET @current_overtime = (SELECT SUM(Bookingworth) FROM tbl_td_overtime WHERE YEAR(Bookingdate) = @year AND ID_Employee = @id_employee AND Locked = 0 AND Bookingtype != 2); 
				SET @current_overtime = (CASE WHEN @current_overtime IS NULL THEN 0 ELSE @current_overtime END); 

				DECLARE @overtime_payout DECIMAL(18,2); 
				SET @overtime_payout = (SELECT SUM(Bookingworth) FROM tbl_td_overtime WHERE YEAR(Bookingdate) = @year AND ID_Employee = @id_employee AND Locked = 0 AND Bookingtype = 2); 
				SET @overtime_payout = (CASE WHEN @overtime_payout IS NULL THEN 0 ELSE @overtime_payout END) * -1; 

                SELECT @overtime + @current_overtime + @overtime_payout; 
			"
            Dim clauses As New List(Of database.cls_item_value)
            ' The employee ID is passed as the @Param1 parameter, and the script copies it into
            ' @id_employee.
            clauses.Add(New database.cls_item_value With {.item = "@Param1", .value = idEmployee})

            ' Wrapped in pusf_check_DBNULL, like the other scalar queries in this class.
            Return database.Global_Functions.pusf_check_DBNULL(cls_database_global.puf_get_scalar(Of Decimal)(sql, clauses))
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Create new rows for the specific year for every employee
    ''' </summary>
    ''' <param name="year">created year</param>
    Public Shared Sub puss_set_employee_yearworth(year As Integer)
        ' Processes employees with inactive = False one at a time and saves one January row for
        ' year + 1 per employee, whichever branch is taken.
        Try
            Dim lst_employee As New List(Of staff.cls_employee)
            Dim lst_clauses As New List(Of database.cls_item_value)
            lst_clauses.Add(New database.cls_item_value With {.item = "inactive", .value = False})

            cls_database_global.pus_fill_class(lst_employee, "tbl_md_employee", Nothing, lst_clauses, Nothing, Nothing, True)

            For Each currentEmployee As staff.cls_employee In lst_employee
                Dim yw As New staff.cls_employee_yearworth

                ' prsf_get_yearworth returns the row with the lowest month in the given year, or
                ' Nothing when the employee has no row for it.
                yw = prsf_get_yearworth(year, currentEmployee.id)

                ' With no row for the year, the new row starts with zero overtime, the employee's
                ' full Vacacion_per_year and no carried-over holiday.
                If yw Is Nothing Then
                    yw = New staff.cls_employee_yearworth
                    yw.isChanged = True
                    yw.isNew = True

                    yw.Id = Guid.NewGuid
                    yw.Id_employee = currentEmployee.id
                    yw.Year = year + 1
                    yw.Month = 1

                    yw.Lzk = 0
                    yw.Holiday = currentEmployee.Vacacion_per_year
                    yw.Rest_holiday = 0
                Else
                    ' The carry-over holiday is holiday plus rest of that row, minus holiday used
                    ' from its month to December. Overtime is lzk plus net bookings over the same
                    ' months. For example, holiday 30, rest 5 and 28 used give rest_holiday 7. lzk
                    ' 4 with bookings 6 and payouts 2 gives Lzk 8.
                    Dim rest_holiday As Decimal = yw.Holiday + yw.Rest_holiday
                    Dim overtime As Decimal = yw.Lzk
                    Dim holiday_count As Decimal = prsf_get_holiday_count(currentEmployee.id, year, yw.Month, 12)
                    Dim overtime_count As Decimal = prsf_get_overtime(currentEmployee.id, year, yw.Month, 12)

                    ' The loaded object is reused for the next-year row. It gets a fresh Id and
                    ' the same isNew and isChanged flags as the branch above, so it does not keep
                    ' the Id of the row it was read from.
                    yw.isChanged = True
                    yw.isNew = True

                    yw.Id = Guid.NewGuid
                    yw.Id_employee = currentEmployee.id
                    yw.Year = year + 1
                    yw.Month = 1

                    yw.Lzk = overtime + overtime_count
                    yw.Holiday = currentEmployee.Vacacion_per_year
                    yw.Rest_holiday = rest_holiday - holiday_count
                End If

                ' Each employee's row is saved inside the loop. An exception stops the loop, and
                ' rows already saved for earlier employees stay saved.
                cls_database_global.pus_save_class(yw, "tbl_md_employee_yearworth", Nothing, Nothing, Nothing, False, False)
            Next
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Uses the lowest month of the year (MIN), unlike pusf_get_yearworth, which uses the highest.
    ''' A month of 0 or less is taken to mean the employee has no row for that year.
    ''' </summary>
    Private Shared Function prsf_get_yearworth(year As Integer, idEmployee As Guid) As staff.cls_employee_yearworth
        Try
            Dim lst_clauses As New List(Of database.cls_item_value)
            lst_clauses.Add(New database.cls_item_value With {.item = "year", .value = year})
            lst_clauses.Add(New database.cls_item_value With {.item = "id_employee", .value = idEmployee})

            Dim month As Integer = cls_database_global.puf_select_aggregate(Of Integer)("month", "tbl_md_employee_yearworth", lst_clauses, database.IDatabase.aggregate_type.MIN)

            If month > 0 Then
                ' The month clause is added after the aggregate so that the fill loads exactly the
                ' row with that month.
                lst_clauses.Add(New database.cls_item_value With {.item = "month", .value = month})

                Dim yearworth As New staff.cls_employee_yearworth
                cls_database_global.pus_fill_class(yearworth, "tbl_md_employee_yearworth", Nothing, lst_clauses, Nothing, Nothing)

                Return yearworth
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns net overtime for an inclusive month range of one year. This is the sum of unlocked
    ''' non-payout bookings minus the sum of unlocked payouts. For example, months 3 to 12 with
    ''' bookings 6 and payouts 2 give 4. The same parameter list serves both queries.
    ''' </summary>
    Private Shared Function prsf_get_overtime(id_employee As Guid, year As Integer, Optional month_from As Integer = 1, Optional month_to As Integer = 12) As Decimal
        Try
            Dim lst_clauses As New List(Of database.cls_item_value)
            lst_clauses.Add(New database.cls_item_value With {.item = "@id_employee", .value = id_employee})
            lst_clauses.Add(New database.cls_item_value With {.item = "@year", .value = year})
            lst_clauses.Add(New database.cls_item_value With {.item = "@month_from", .value = month_from})
            lst_clauses.Add(New database.cls_item_value With {.item = "@month_to", .value = month_to})
            Dim sql As String

            sql = "SELECT SUM(Bookingworth) FROM tbl_td_overtime WHERE YEAR(Bookingdate) = @year AND MONTH(Bookingdate) >= @month_from AND MONTH(Bookingdate) <= @month_to AND ID_Employee = @id_employee AND Locked = 0 AND Bookingtype != 2"
            ' pusf_check_DBNULL wraps each sum, so months with no bookings can be combined in the
            ' subtraction below.
            Dim current_overtime As Decimal = database.Global_Functions.pusf_check_DBNULL(cls_database_global.puf_get_scalar(Of Decimal)(sql, lst_clauses))

            sql = "SELECT SUM(Bookingworth) FROM tbl_td_overtime WHERE YEAR(Bookingdate) = @year AND MONTH(Bookingdate) >= @month_from AND MONTH(Bookingdate) <= @month_to AND ID_Employee = @id_employee AND Locked = 0 AND Bookingtype = 2"
            Dim overtime_payout As Decimal = database.Global_Functions.pusf_check_DBNULL(cls_database_global.puf_get_scalar(Of Decimal)(sql, lst_clauses))

            Return current_overtime - overtime_payout
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Shared Function prsf_get_overtime_end_of_year(id_employee As Guid, year As Integer) As Decimal
        Try
            Dim sql As String = "
				DECLARE @id_employee UNIQUEIDENTIFIER; 
				SET @id_employee = @par_id_employee;                 

				DECLARE @year INT; 
				SET @year = @par_year; 

				DECLARE @month INT; 
				SET @month = (SELECT MAX([month]) FROM tbl_md_employee_yearworth WHERE id_employee = @id_employee AND [year] = @year);
                SET @month = (CASE WHEN @month IS NULL THEN 0 ELSE @month END);

				DECLARE @overtime DECIMAL(18,2); 
				SET @overtime = (SELECT lzk FROM tbl_md_employee_yearworth WHERE id_employee = @id_employee AND [year] = @year AND [month] = @month); 
				SET @overtime = (CASE WHEN @overtime IS NULL THEN 0 ELSE @overtime END); 

				DECLARE @current_overtime DECIMAL(18,2); 
				SET @current_overtime = (SELECT SUM(Bookingworth) FROM tbl_td_overtime WHERE YEAR(Bookingdate) = @year AND MONTH(Bookingdate) >= @month AND ID_Employee = @id_employee AND Locked = 0 AND Bookingtype != 2); 
				SET @current_overtime = (CASE WHEN @current_overtime IS NULL THEN 0 ELSE @current_overtime END); 

				DECLARE @overtime_payout DECIMAL(18,2); 
				SET @overtime_payout = (SELECT SUM(Bookingworth) FROM tbl_td_overtime WHERE YEAR(Bookingdate) = @year AND MONTH(Bookingdate) >= @month AND ID_Employee = @id_employee AND Locked = 0 AND Bookingtype = 2); 
				SET @overtime_payout = (CASE WHEN @overtime_payout IS NULL THEN 0 ELSE @overtime_payout END) * -1; 

                SELECT @overtime + @current_overtime + @overtime_payout; 
			"
            Dim clauses As New List(Of database.cls_item_value)
            clauses.Add(New database.cls_item_value With {.item = "@par_id_employee", .value = id_employee})
            clauses.Add(New database.cls_item_value With {.item = "@par_year", .value = year})

            Return database.Global_Functions.pusf_check_DBNULL(cls_database_global.puf_get_scalar(Of Decimal)(sql, clauses))
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Sums planned holiday from tbl_td_shiftshedule for one year and a month range, leaving out
    ''' rows where No_holiday_reduction is True. Clauses marked Function name an SQL expression such
    ''' as MONTH(date) in place of a plain column.
    ''' </summary>
    Private Shared Function prsf_get_holiday_count(id_employee As Guid, year As Integer, Optional month_from As Integer = 1, Optional month_to As Integer = 12) As Decimal
        Try
            Dim lst_clauses As New List(Of database.cls_item_value)
            lst_clauses.Add(New database.cls_item_value With {.item = "id_employee", .value = id_employee})
            ' Both month bounds are inclusive.
            lst_clauses.Add(New database.cls_item_value With {.item = "MONTH(date)", .value = month_from, .Function = True, .Operator = cls_item_value.Operator_Type.GreatherEquals})
            lst_clauses.Add(New database.cls_item_value With {.item = "MONTH(date)", .value = month_to, .Function = True, .Operator = cls_item_value.Operator_Type.LesserEquals})
            lst_clauses.Add(New database.cls_item_value With {.item = "YEAR(date)", .value = year, .Function = True, .Operator = cls_item_value.Operator_Type.Equals})
            lst_clauses.Add(New database.cls_item_value With {.item = "No_holiday_reduction", .value = True, .Operator = cls_item_value.Operator_Type.Different})

            ' Returns the SUM aggregate of the holiday column over the rows matched by these
            ' clauses.
            Return cls_database_global.puf_select_aggregate(Of Decimal)("holiday", "tbl_td_shiftshedule", lst_clauses, database.IDatabase.aggregate_type.SUM)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the overtime balance as of endDate. It uses the latest yearworth row whose year and
    ''' month are not after endDate's, then adds unlocked bookings of that year up to endDate and
    ''' subtracts payouts. When Autobooking_overtime is set, it also subtracts Overtime_Minute from
    ''' shiftshedule days in that period, converted to hours by dividing by 60. For example, lzk 10,
    ''' bookings 3, payouts 2 and 90 shift minutes give 10 + 3 - 2 - 1.5 = 9.5.
    ''' </summary>
    Public Shared Function pusf_get_current_overtime_to_enddate(idEmployee As Guid, endDate As Date, cls_timecalc_config As timetracking.cls_timecalculation_configuration) As Decimal
        Try
            Dim sql As String = Nothing
            ' The two scripts differ only by the @overtime_shift term, which is included only when
            ' overtime is booked automatically.
            If cls_timecalc_config.Autobooking_overtime Then
                sql = "
                    DECLARE @id_employee UNIQUEIDENTIFIER; 
                    SET @id_employee = @Param1; 

                    DECLARE @enddate DATE; 
                    SET @enddate = @Param2; 

                    DECLARE @year INT; 
                    SET @year = (SELECT MAX([year]) FROM tbl_md_employee_yearworth WHERE id_employee = @id_employee AND [year] <= YEAR(@enddate) AND [month] <= MONTH(@enddate)); 

                    DECLARE @month INT; 
                    SET @month = (SELECT MAX([month]) FROM tbl_md_employee_yearworth WHERE id_employee = @id_employee AND [year] = @year AND [month] <= MONTH(@enddate));

                    DECLARE @overtime DECIMAL(18,2); 
                    SET @overtime = (SELECT lzk FROM tbl_md_employee_yearworth WHERE id_employee = @id_employee AND [year] = @year AND [month] = @month); 
                    SET @overtime = (CASE WHEN @overtime IS NULL THEN 0 ELSE @overtime END); 

                    DECLARE @current_overtime DECIMAL(18,2); 
                    SET @current_overtime = (SELECT SUM(Bookingworth) FROM tbl_td_overtime WHERE Bookingdate <= @enddate AND YEAR(Bookingdate) = @year AND ID_Employee = @id_employee AND Locked = 0 AND Bookingtype != 2); 
                    SET @current_overtime = (CASE WHEN @current_overtime IS NULL THEN 0 ELSE @current_overtime END); 

                    DECLARE @overtime_payout DECIMAL(18,2); 
                    SET @overtime_payout = (SELECT SUM(Bookingworth) FROM tbl_td_overtime WHERE Bookingdate <= @enddate AND YEAR(Bookingdate) = @year AND ID_Employee = @id_employee AND Locked = 0 AND Bookingtype = 2); 
                    SET @overtime_payout = (CASE WHEN @overtime_payout IS NULL THEN 0 ELSE @overtime_payout END) * -1; 

                    DECLARE @overtime_shift DECIMAL(18,2); 
                    SET @overtime_shift = (SELECT SUM(Overtime_Minute) FROM tbl_td_shiftshedule WHERE [Date] <= @enddate AND YEAR([Date]) = @year AND MONTH([Date]) >= @month AND ID_Employee = @id_employee);
                    SET @overtime_shift = (CASE WHEN @overtime_shift IS NULL THEN 0 ELSE @overtime_shift / 60 END); 
                    
                    SELECT @overtime + @current_overtime + @overtime_payout - @overtime_shift;  
                    "
            Else
                sql = "
                    DECLARE @id_employee UNIQUEIDENTIFIER; 
                    SET @id_employee = @Param1; 

                    DECLARE @enddate DATE; 
                    SET @enddate = @Param2; 

                    DECLARE @year INT; 
                    SET @year = (SELECT MAX([year]) FROM tbl_md_employee_yearworth WHERE id_employee = @id_employee AND [year] <= YEAR(@enddate) AND [month] <= MONTH(@enddate)); 

                    DECLARE @month INT; 
                    SET @month = (SELECT MAX([month]) FROM tbl_md_employee_yearworth WHERE id_employee = @id_employee AND [year] = @year AND [month] <= MONTH(@enddate));

                    DECLARE @overtime DECIMAL(18,2); 
                    SET @overtime = (SELECT lzk FROM tbl_md_employee_yearworth WHERE id_employee = @id_employee AND [year] = @year AND [month] = @month); 
                    SET @overtime = (CASE WHEN @overtime IS NULL THEN 0 ELSE @overtime END); 

                    DECLARE @current_overtime DECIMAL(18,2); 
                    SET @current_overtime = (SELECT SUM(Bookingworth) FROM tbl_td_overtime WHERE Bookingdate <= @enddate AND YEAR(Bookingdate) = @year AND ID_Employee = @id_employee AND Locked = 0 AND Bookingtype != 2); 
                    SET @current_overtime = (CASE WHEN @current_overtime IS NULL THEN 0 ELSE @current_overtime END); 

                    DECLARE @overtime_payout DECIMAL(18,2); 
                    SET @overtime_payout = (SELECT SUM(Bookingworth) FROM tbl_td_overtime WHERE Bookingdate <= @enddate AND YEAR(Bookingdate) = @year AND ID_Employee = @id_employee AND Locked = 0 AND Bookingtype = 2); 
                    SET @overtime_payout = (CASE WHEN @overtime_payout IS NULL THEN 0 ELSE @overtime_payout END) * -1; 

                    SELECT @overtime + @current_overtime + @overtime_payout;  
                    "
            End If

            Dim clauses As New List(Of database.cls_item_value)
            clauses.Add(New database.cls_item_value With {.item = "@Param1", .value = idEmployee})
            ' The script declares @enddate as DATE, so any time part of endDate is dropped before
            ' the comparisons.
            clauses.Add(New database.cls_item_value With {.item = "@Param2", .value = endDate})

            Return database.Global_Functions.pusf_check_DBNULL(cls_database_global.puf_get_scalar(Of Decimal)(sql, clauses))
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' This overload only reads the stored lzk for the given year and adds no bookings.
    ''' </summary>
    Public Shared Function pusf_get_current_overtime_to_enddate(idEmployee As Guid, year As Integer) As Decimal
        Try
            Dim sql As String = Nothing

            sql = "SELECT lzk FROM tbl_md_employee_yearworth WHERE id_employee = @IdEmployee AND [year] = @Year"

            Dim clauses As New List(Of database.cls_item_value)
            clauses.Add(New database.cls_item_value With {.item = "@IdEmployee", .value = idEmployee})
            clauses.Add(New database.cls_item_value With {.item = "@Year", .value = year})

            Return database.Global_Functions.pusf_check_DBNULL(cls_database_global.puf_get_scalar(Of Decimal)(sql, clauses))
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' For example, holiday 30 plus rest_holiday 4 with 12 days planned gives 22. There is no date
    ''' limit, so holiday planned later in the year is already deducted.
    ''' </summary>
    Public Shared Function pusf_get_current_holiday_planning(idEmployee As Guid) As Decimal
        Try
            ' Remaining holiday is holiday + rest_holiday of the latest row, minus holiday planned
            ' from the row's own month on, as in the end-date variants. Entries with
            ' No_Holiday_Reduction = 1 are not deducted, and NULL counts like 0.
            Dim sql As String = "
			DECLARE @id_employee UNIQUEIDENTIFIER; 
			SET @id_employee = @Param1; 

			DECLARE @year INT; 
			SET @year = (SELECT MAX([year]) FROM tbl_md_employee_yearworth WHERE id_employee = @id_employee); 

			DECLARE @month INT; 
			SET @month = (SELECT MAX([month]) FROM tbl_md_employee_yearworth WHERE id_employee = @id_employee AND [year] = @year); 

			DECLARE @holiday DECIMAL(18,2); 
			SET @holiday = (SELECT holiday + rest_holiday FROM tbl_md_employee_yearworth WHERE id_employee = @id_employee AND [year] = @year AND [month] = @month); 
			SET @holiday = (CASE WHEN @holiday IS NULL THEN 0 ELSE @holiday END); 

			DECLARE @used_holiday DECIMAL(18,2); 
			SET @used_holiday = (SELECT SUM(Holiday) FROM tbl_td_shiftshedule WHERE ID_Employee = @id_employee AND YEAR(Date) >= @year AND MONTH(Date) >= @month AND (No_Holiday_Reduction = 0 OR No_Holiday_Reduction IS NULL)); 
			SET @used_holiday = (CASE WHEN @used_holiday IS NULL THEN 0 ELSE @used_holiday END); 

			SELECT @holiday - @used_holiday; 
			"
            Dim clauses As New List(Of database.cls_item_value)
            ' The employee ID is the only input, and the script finds the year and month itself.
            clauses.Add(New database.cls_item_value With {.item = "@Param1", .value = idEmployee})

            Return database.Global_Functions.pusf_check_DBNULL(cls_database_global.puf_get_scalar(Of Decimal)(sql, clauses))
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Like pusf_get_current_holiday_planning, but the yearworth row must lie at or before
    ''' enddate's year and month. Only holiday dated up to enddate is deducted. For example, 34
    ''' available with 5 days planned before enddate and 7 after gives 29.
    ''' </summary>
    Public Shared Function pusf_get_current_holiday_to_enddate(id_employee As Guid, enddate As Date) As Decimal
        Try
            Dim sql As String = "
DECLARE @id_employee UNIQUEIDENTIFIER; 
SET @id_employee = @Param1; 

DECLARE @enddate DATE; 
SET @enddate = @Param2; 
 
DECLARE @year INT; 
SET @year = (SELECT MAX([year]) FROM tbl_md_employee_yearworth WHERE id_employee = @id_employee AND [year] <= YEAR(@enddate) AND [month] <= MONTH(@enddate)); 
 
DECLARE @month INT; 
SET @month = (SELECT MAX([month]) FROM tbl_md_employee_yearworth WHERE id_employee = @id_employee AND [year] = @year AND [month] <= MONTH(@enddate)); 
 
DECLARE @holiday DECIMAL(18,2); 
SET @holiday = (SELECT holiday + rest_holiday FROM tbl_md_employee_yearworth WHERE id_employee = @id_employee AND [year] = @year AND [month] = @month); 
SET @holiday = (CASE WHEN @holiday IS NULL THEN 0 ELSE @holiday END); 
 
DECLARE @used_holiday DECIMAL(18,2); 
SET @used_holiday = (SELECT SUM(Holiday) FROM tbl_td_shiftshedule WHERE ID_Employee = @id_employee AND [Date] <= @enddate AND MONTH(Date) >= @month AND YEAR(Date) >= @year AND (No_Holiday_Reduction = 0 OR No_Holiday_Reduction IS NULL)); 
SET @used_holiday = (CASE WHEN @used_holiday IS NULL THEN 0 ELSE @used_holiday END); 
 
SELECT @holiday - @used_holiday;"
            Dim clauses As New List(Of database.cls_item_value)
            clauses.Add(New database.cls_item_value With {.item = "@Param1", .value = id_employee})
            clauses.Add(New database.cls_item_value With {.item = "@Param2", .value = enddate})

            Return database.Global_Functions.pusf_check_DBNULL(cls_database_global.puf_get_scalar(Of Decimal)(sql, clauses))
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' The opening balance is the row chosen by todate. Only holiday dated from fromdate to todate,
    ''' both inclusive, is deducted, and it must also fall in or after that row's month. The result
    ''' is therefore the full available holiday minus what that range uses.
    ''' </summary>
    Public Shared Function pusf_get_current_holiday_from_to_date(id_employee As Guid, fromdate As Date, todate As Date) As Decimal
        Try
            Dim sql As String = "
DECLARE @id_employee UNIQUEIDENTIFIER; 
SET @id_employee = @Param1; 

DECLARE @fromdate DATE; 
SET @fromdate = @Param2; 
 
DECLARE @todate DATE; 
SET @todate = @Param3; 

DECLARE @year INT; 
SET @year = (SELECT MAX([year]) FROM tbl_md_employee_yearworth WHERE id_employee = @id_employee AND [year] <= YEAR(@todate) AND [month] <= MONTH(@todate)); 
 
DECLARE @month INT; 
SET @month = (SELECT MAX([month]) FROM tbl_md_employee_yearworth WHERE id_employee = @id_employee AND [year] = @year AND [month] <= MONTH(@todate)); 
 
DECLARE @holiday DECIMAL(18,2); 
SET @holiday = (SELECT holiday + rest_holiday FROM tbl_md_employee_yearworth WHERE id_employee = @id_employee AND [year] = @year AND [month] = @month); 
SET @holiday = (CASE WHEN @holiday IS NULL THEN 0 ELSE @holiday END); 
 
DECLARE @used_holiday DECIMAL(18,2); 
SET @used_holiday = (SELECT SUM(Holiday) FROM tbl_td_shiftshedule WHERE ID_Employee = @id_employee AND [Date] >= @fromdate AND [Date] <= @todate AND MONTH(Date) >= @month AND YEAR(Date) >= @year AND (No_Holiday_Reduction = 0 OR No_Holiday_Reduction IS NULL)); 
SET @used_holiday = (CASE WHEN @used_holiday IS NULL THEN 0 ELSE @used_holiday END); 
 
SELECT @holiday - @used_holiday;"
            Dim clauses As New List(Of database.cls_item_value)
            clauses.Add(New database.cls_item_value With {.item = "@Param1", .value = id_employee})
            clauses.Add(New database.cls_item_value With {.item = "@Param2", .value = fromdate})
            clauses.Add(New database.cls_item_value With {.item = "@Param3", .value = todate})

            Return database.Global_Functions.pusf_check_DBNULL(cls_database_global.puf_get_scalar(Of Decimal)(sql, clauses))
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns holiday plus rest_holiday from the latest-month yearworth row of the year. With no
    ''' row, it returns New Decimal, which is 0.
    ''' </summary>
    Public Shared Function pusf_get_holidayclaim(ByVal year As Integer, ByVal idEmployee As Guid) As Decimal
        Try
            Dim lst_clauses As New List(Of database.cls_item_value)
            lst_clauses.Add(New database.cls_item_value With {.item = "year", .value = year})
            lst_clauses.Add(New database.cls_item_value With {.item = "id_employee", .value = idEmployee})

            Dim month As Integer = cls_database_global.puf_select_aggregate(Of Integer)("month", "tbl_md_employee_yearworth", lst_clauses, database.IDatabase.aggregate_type.MAX)

            ' A month of 0 or less is taken to mean the employee has no row for that year.
            If month > 0 Then
                lst_clauses.Add(New database.cls_item_value With {.item = "month", .value = month})

                Dim yearWorth As New staff.cls_employee_yearworth
                cls_database_global.pus_fill_class(yearWorth, "tbl_md_employee_yearworth", Nothing, lst_clauses, Nothing, Nothing)

                Return yearWorth.Rest_holiday + yearWorth.Holiday
            Else
                Return New Decimal
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Uses the same lookup as pusf_get_holidayclaim but returns the whole row, or Nothing when the
    ''' year has no row.
    ''' </summary>
    Public Shared Function pusf_get_yearworth(year As Integer, idEmployee As Guid) As staff.cls_employee_yearworth
        Try
            Dim lst_clauses As New List(Of database.cls_item_value)
            lst_clauses.Add(New database.cls_item_value With {.item = "year", .value = year})
            lst_clauses.Add(New database.cls_item_value With {.item = "id_employee", .value = idEmployee})

            Dim month As Integer = cls_database_global.puf_select_aggregate(Of Integer)("month", "tbl_md_employee_yearworth", lst_clauses, database.IDatabase.aggregate_type.MAX)

            If month > 0 Then
                lst_clauses.Add(New database.cls_item_value With {.item = "month", .value = month})

                Dim yearWorth As New staff.cls_employee_yearworth
                cls_database_global.pus_fill_class(yearWorth, "tbl_md_employee_yearworth", Nothing, lst_clauses, Nothing, Nothing)

                Return yearWorth
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Sums planned holiday days for one employee and year, leaving out rows where
    ''' No_holiday_reduction is True.
    ''' </summary>
    Public Shared Function pusf_get_vacacion_count(year As Integer, idEmployee As Guid) As Decimal
        Try
            Dim lst_clauses As New List(Of database.cls_item_value)
            ' Covers the whole calendar year.
            lst_clauses.Add(New database.cls_item_value With {.item = "YEAR(date)", .value = year, .Function = True, .Operator = cls_item_value.Operator_Type.Equals})
            lst_clauses.Add(New database.cls_item_value With {.item = "id_employee", .value = idEmployee})
            lst_clauses.Add(New database.cls_item_value With {.item = "No_holiday_reduction", .value = True, .Operator = cls_item_value.Operator_Type.Different})

            Return cls_database_global.puf_select_aggregate(Of Decimal)("holiday", "tbl_td_shiftshedule", lst_clauses, database.IDatabase.aggregate_type.SUM)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Same sum for a date range, with both dateFrom and dateTo included.
    ''' </summary>
    Public Shared Function pusf_get_vacacion_count(dateFrom As Date, dateTo As Date, idEmployee As Guid) As Decimal
        Try
            Dim lst_clauses As New List(Of database.cls_item_value)
            lst_clauses.Add(New database.cls_item_value With {.item = "date", .value = dateFrom, .Operator = cls_item_value.Operator_Type.GreatherEquals})
            lst_clauses.Add(New database.cls_item_value With {.item = "date", .value = dateTo, .Operator = cls_item_value.Operator_Type.LesserEquals})
            lst_clauses.Add(New database.cls_item_value With {.item = "id_employee", .value = idEmployee})
            lst_clauses.Add(New database.cls_item_value With {.item = "No_holiday_reduction", .value = True, .Operator = cls_item_value.Operator_Type.Different})

            Return cls_database_global.puf_select_aggregate(Of Decimal)("holiday", "tbl_td_shiftshedule", lst_clauses, database.IDatabase.aggregate_type.SUM)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Same sum for one calendar month.
    ''' </summary>
    Public Shared Function pusf_get_vacacion_count(month As Integer, year As Integer, id_employee As Guid) As Decimal
        Try
            ' The text "01.M.yyyy" is converted by the current culture, which reads it as the
            ' first of the month where day comes first.
            Dim current_date As Date = "01." & month & "." & year
            ' Steps to the next month and back one day, so month 2 ends on the 28th or 29th as the
            ' year requires.
            Dim enddate As Date = current_date.AddMonths(1).AddDays(-1)

            Dim lst_clauses As New List(Of database.cls_item_value)
            lst_clauses.Add(New database.cls_item_value With {.item = "date", .value = current_date, .Operator = cls_item_value.Operator_Type.GreatherEquals})
            lst_clauses.Add(New database.cls_item_value With {.item = "date", .value = enddate, .Operator = cls_item_value.Operator_Type.LesserEquals})
            lst_clauses.Add(New database.cls_item_value With {.item = "id_employee", .value = id_employee})
            lst_clauses.Add(New database.cls_item_value With {.item = "No_holiday_reduction", .value = True, .Operator = cls_item_value.Operator_Type.Different})

            Return cls_database_global.puf_select_aggregate(Of Decimal)("holiday", "tbl_td_shiftshedule", lst_clauses, database.IDatabase.aggregate_type.SUM)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Sums sick days of one year from shiftshedule rows with non-zero Sick. Each row is joined to
    ''' that employee's time bookings for the same date.
    ''' </summary>
    Public Shared Function pusf_get_sick_count(year As Integer, idEmployee As Guid) As Decimal
        Try
            Dim scl_sql As New SqlClient.SqlCommand
            ' Today and future days count the planned shiftshedule.sick. Past days count booked
            ' Sick divided by Worktime_Summary_Decimal, e.g. 4 sick hours on an 8-hour day give
            ' 0.5, and NULL or 0 worktime divides by 1 instead. Past days without a time booking
            ' are not counted. GETDATE() is the database server's date.
            scl_sql.CommandText = "SELECT SUM(CASE WHEN CONVERT(date, GETDATE()) <= tbl_td_shiftshedule.Date THEN tbl_td_shiftshedule.sick else tbl_td_time_bookings.Sick / CASE WHEN tbl_td_time_bookings.Worktime_Summary_Decimal IS NULL THEN 1 ELSE CASE WHEN tbl_td_time_bookings.Worktime_Summary_Decimal = 0 THEN 1 ELSE tbl_td_time_bookings.Worktime_Summary_Decimal END END END) 
                FROM tbl_td_shiftshedule LEFT JOIN tbl_td_time_bookings ON tbl_td_shiftshedule.Date = tbl_td_time_bookings.date AND tbl_td_shiftshedule.ID_Employee = tbl_td_time_bookings.id_employee
                WHERE tbl_td_shiftshedule.id_employee = @id_employee AND YEAR(tbl_td_shiftshedule.Date) = @year AND (tbl_td_shiftshedule.Sick <> 0)"

            scl_sql.Parameters.AddWithValue("year", year)
            scl_sql.Parameters.AddWithValue("id_employee", idEmployee)

            ' The parameters are passed through a SqlCommand rather than as clause items, using
            ' the puf_get_scalar overload that takes a command.
            Return cls_database_global.puf_get_scalar(Of Decimal)(scl_sql)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Sums the planned sick column of shiftshedule over an inclusive date range. Unlike the year
    ''' overload, it does not convert booked hours into days.
    ''' </summary>
    Public Shared Function pusf_get_sick_count(dateFrom As Date, dateTo As Date, idEmployee As Guid) As Decimal
        Try
            Dim lst_clauses As New List(Of database.cls_item_value)
            lst_clauses.Add(New database.cls_item_value With {.item = "date", .value = dateFrom, .Operator = cls_item_value.Operator_Type.GreatherEquals})
            lst_clauses.Add(New database.cls_item_value With {.item = "date", .value = dateTo, .Operator = cls_item_value.Operator_Type.LesserEquals})
            lst_clauses.Add(New database.cls_item_value With {.item = "id_employee", .value = idEmployee})

            Return cls_database_global.puf_select_aggregate(Of Decimal)("sick", "tbl_td_shiftshedule", lst_clauses, database.IDatabase.aggregate_type.SUM)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Load all values from type and sort them by rating
    ''' </summary>
    ''' <param name="Type">type of values which should be loaded</param>
    ''' <returns></returns>
    Public Shared Function pusf_Fill_List_ValueWorth(Type As String) As List(Of cls_values)
        ' Reads values of the given Type for the client and location in the global
        ' pcls_credentials. It sorts them ascending by Rating. List.Sort is not stable, so entries
        ' with equal Rating may end up in any order.
        Try
            Dim lst_value As List(Of cls_values)
            lst_value = cls_values.pusf_get_lst_from_tbl_sys_values(pcls_credentials.id_client, pcls_credentials.id_location, Type)
            lst_value.Sort(Function(x, y) x.Rating.CompareTo(y.Rating))

            Return lst_value
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Searches the list in order and returns the first view whose Number matches, or Nothing when
    ''' none does.
    ''' </summary>
    Public Shared Function pusf_get_current_view(lstViews As List(Of Views), number As Integer) As Views
        Try
            For Each currentView As Views In lstViews
                If currentView.Number = number Then Return currentView
            Next

            Return Nothing
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Fills the caller's list in place with tbl_sys_views rows whose Form equals formName. Nothing
    ''' is returned.
    ''' </summary>
    Public Shared Sub puss_fill_list_views(lst_Views As List(Of Views), formName As String)
        Try
            Dim lst_clauses As New List(Of database.cls_item_value)
            lst_clauses.Add(New database.cls_item_value With {.item = "Form", .value = formName})

            cls_database_global.pus_fill_class(lst_Views, "tbl_sys_views", Nothing, lst_clauses, Nothing, Nothing, True)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Splits value_guid by timetracking.db_seperator into Guids and keeps their order. A Nothing
    ''' input gives an empty list, not Nothing.
    ''' </summary>
    Public Shared Function pusf_Split_Shiftshedulevalue_to_Guid(value_guid As String) As List(Of Guid)
        Try
            Dim result As Guid

            Dim lst_id As New List(Of Guid)

            If value_guid IsNot Nothing And value_guid IsNot "" Then
                For Each id In value_guid.Split(timetracking.db_seperator)
                    ' Trim(" ") removes only spaces, so input such as "id1 , id2" still parses.
                    id = id.Trim(" ")
                    ' Empty pieces from doubled or trailing separators are skipped here.
                    ' pusf_get_shiftshedule_worth_from_idString parses every piece instead.
                    If id <> "" AndAlso id <> Nothing Then
                        ' A piece that is not a valid Guid raises a FormatException, which is
                        ' rethrown.
                        result = Guid.Parse(id)
                        lst_id.Add(result)
                    End If
                Next
            End If
            Return lst_id
        Catch ex As Exception
            Throw ex
        End Try
    End Function
End Class
