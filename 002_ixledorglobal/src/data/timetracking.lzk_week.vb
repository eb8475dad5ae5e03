' Builds weekly and monthly LZK figures and yearly holiday statistics for employees. For the week
' side, three passes fill LZK_Week objects. prss_set_holiday_for_lzk_week writes "F" into the day
' fields that fall on a holiday. prss_set_work_worth_to_lzk_week fills day values from the
' employee's shift schedule worths and adds up Lzk_week and Week_duty_time.
' prss_set_work_worth_month then walks the weeks in list order and, at each week flagged
' Monthworth, closes a month using overtime rows from tbl_td_overtime and a running total seeded
' from the employee's year worth. Statistic_Holiday rows are built per employee from
' tbl_md_employee; most of its value setters call prs_calculate to recompute.
Imports ixledor.database
Imports ixledor.global.timetracking_functions
Imports ixledor.global.variables

Namespace data
Partial Public Class timetracking

#Region "Klasse_Lzk_week"

    Partial Public Class LZK_Week

        ''' <summary>
        ''' Diese private Sub setzt für alle Feiertage, die auch innerhalb der Lzk-Wochen liegen, den Vewrt "F". Innerhalb der Lzk-Wochen stehend für den jeweiligen Tag.
        ''' </summary>
        ''' <param name="lst_lzk_week"></param>
        ''' <param name="lst_holiday"></param>
        Private Shared Sub prss_set_holiday_for_lzk_week(ByRef lst_lzk_week As List(Of LZK_Week), lst_holiday As List(Of cls_regular_holiday))
            ' The list is changed in place; the ByRef only matters if the caller's variable is
            ' reassigned, which never happens here.
            Try
                ' Every calendar day from Date_from through Date_to is visited, both ends
                ' included. If Date_from is later than Date_to, that week is skipped without
                ' error.
                For Each cls_lzk_week As LZK_Week In lst_lzk_week
                    Dim i_date As Date = cls_lzk_week.Date_from
                    Do While i_date <= cls_lzk_week.Date_to
                        Dim is_holiday_week As Boolean = False
                        ' This is a linear search of the holiday list for each day. Date equality
                        ' compares the full value including any time part, so a holiday only
                        ' matches if both sides carry the same time of day.
                        For Each cls_holiday As cls_regular_holiday In lst_holiday
                            If cls_holiday.Holiday_date = i_date Then
                                is_holiday_week = True
                                Exit For
                            End If
                        Next
                        If is_holiday_week Then
                            ' The weekday picks the field. If a span were longer than seven days,
                            ' a later date with the same weekday would write to the same field
                            ' again.
                            Select Case i_date.DayOfWeek
                                Case DayOfWeek.Monday : cls_lzk_week.Monday_worth = "F"
                                Case DayOfWeek.Tuesday : cls_lzk_week.Tuesday_worth = "F"
                                Case DayOfWeek.Wednesday : cls_lzk_week.Wednesday_worth = "F"
                                Case DayOfWeek.Thursday : cls_lzk_week.Thursday_worth = "F"
                                Case DayOfWeek.Friday : cls_lzk_week.Friday_worth = "F"
                                Case DayOfWeek.Saturday : cls_lzk_week.Saturday_worth = "F"
                                Case DayOfWeek.Sunday : cls_lzk_week.Sunday_worth = "F"
                            End Select
                        End If
                        ' AddDays returns a new value, so it must be reassigned or the loop would
                        ' never end.
                        i_date = i_date.AddDays(1)
                    Loop
                Next
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Über diese private Sub werden den Lzk-Wochen-Objekte die arbeitstage, mit dem für den Mitarbeiter gültigen Wert aus der Zeiterfassung übertragen.
        ''' </summary>
        ''' <param name="lst_lzk_week"></param>
        ''' <param name="cls_employee"></param>
        Private Shared Sub prss_set_work_worth_to_lzk_week(ByRef lst_lzk_week As List(Of LZK_Week), cls_employee As Shiftshedule_Employee)
            Try
                ' Same inclusive day walk as the holiday pass. The day fields written here can
                ' overwrite an earlier "F": whichever pass runs last wins for a day with a nonzero
                ' booked value.
                For Each cls_lzk_week As LZK_Week In lst_lzk_week
                    Dim i_date As Date = cls_lzk_week.Date_from
                    Do While i_date <= cls_lzk_week.Date_to
                        ' Days with no shift schedule worth (Nothing) are skipped entirely, so
                        ' they change neither the day value nor the weekly totals below.
                        Dim cls_worth As Shiftshedule_Worth = cls_employee.puf_Search_ShiftsheduleWorth(i_date, False)
                        If cls_worth IsNot Nothing Then
                            ' Day values are set only for dates up to the current moment; since
                            ' Date.Now carries the time, today counts. Future days that have a
                            ' worth still feed Lzk_week and Week_duty_time below.
                            If i_date <= Date.Now Then
                                Select Case i_date.DayOfWeek
                                    Case DayOfWeek.Monday
                                        With cls_worth.cls_timebookings
                                            ' When work was booked, all booking kinds are added:
                                            ' Work 6 plus Sick 2 gives 8. When no work was booked,
                                            ' the target time is subtracted instead. Holiday 8
                                            ' against Target 8 gives 0; nothing at all booked
                                            ' against Target 8 gives -8.
                                            If .Work <> 0 Then
                                                cls_lzk_week.Monday = .Work + .Holiday + .School + .Education + .Sick + .Shorttime + .Other
                                            Else
                                                cls_lzk_week.Monday = (.Holiday + .School + .Education + .Sick + .Shorttime + .Other) - .Target_Time_Decimal
                                            End If
                                            ' The text field is written only for a nonzero value,
                                            ' so a zero day keeps whatever was there before, such
                                            ' as an "F" from the holiday pass.
                                            If cls_lzk_week.Monday <> 0 Then cls_lzk_week.Monday_worth = pusf_round(cls_lzk_week.Monday, 2).ToString
                                        End With
                                    ' Tuesday to Sunday repeat the Monday formula exactly, each on
                                    ' its own numeric field and text field.
                                    Case DayOfWeek.Tuesday
                                        With cls_worth.cls_timebookings
                                            If .Work <> 0 Then
                                                cls_lzk_week.Tuesday = .Work + .Holiday + .School + .Education + .Sick + .Shorttime + .Other
                                            Else
                                                cls_lzk_week.Tuesday = (.Holiday + .School + .Education + .Sick + .Shorttime + .Other) - .Target_Time_Decimal
                                            End If
                                            If cls_lzk_week.Tuesday <> 0 Then cls_lzk_week.Tuesday_worth = pusf_round(cls_lzk_week.Tuesday, 2).ToString
                                        End With
                                    Case DayOfWeek.Wednesday
                                        With cls_worth.cls_timebookings
                                            If .Work <> 0 Then
                                                cls_lzk_week.Wednesday = .Work + .Holiday + .School + .Education + .Sick + .Shorttime + .Other
                                            Else
                                                cls_lzk_week.Wednesday = (.Holiday + .School + .Education + .Sick + .Shorttime + .Other) - .Target_Time_Decimal
                                            End If
                                            If cls_lzk_week.Wednesday <> 0 Then cls_lzk_week.Wednesday_worth = pusf_round(cls_lzk_week.Wednesday, 2).ToString
                                        End With
                                    Case DayOfWeek.Thursday
                                        With cls_worth.cls_timebookings
                                            If .Work <> 0 Then
                                                cls_lzk_week.Thursday = .Work + .Holiday + .School + .Education + .Sick + .Shorttime + .Other
                                            Else
                                                cls_lzk_week.Thursday = (.Holiday + .School + .Education + .Sick + .Shorttime + .Other) - .Target_Time_Decimal
                                            End If
                                            If cls_lzk_week.Thursday <> 0 Then cls_lzk_week.Thursday_worth = pusf_round(cls_lzk_week.Thursday, 2).ToString
                                        End With
                                    Case DayOfWeek.Friday
                                        With cls_worth.cls_timebookings
                                            If .Work <> 0 Then
                                                cls_lzk_week.Friday = .Work + .Holiday + .School + .Education + .Sick + .Shorttime + .Other
                                            Else
                                                cls_lzk_week.Friday = (.Holiday + .School + .Education + .Sick + .Shorttime + .Other) - .Target_Time_Decimal
                                            End If
                                            If cls_lzk_week.Friday <> 0 Then cls_lzk_week.Friday_worth = pusf_round(cls_lzk_week.Friday, 2).ToString
                                        End With
                                    Case DayOfWeek.Saturday
                                        With cls_worth.cls_timebookings
                                            If .Work <> 0 Then
                                                cls_lzk_week.Saturday = .Work + .Holiday + .School + .Education + .Sick + .Shorttime + .Other
                                            Else
                                                cls_lzk_week.Saturday = (.Holiday + .School + .Education + .Sick + .Shorttime + .Other) - .Target_Time_Decimal
                                            End If
                                            If cls_lzk_week.Saturday <> 0 Then cls_lzk_week.Saturday_worth = pusf_round(cls_lzk_week.Saturday, 2).ToString
                                        End With
                                    Case DayOfWeek.Sunday
                                        With cls_worth.cls_timebookings
                                            If .Work <> 0 Then
                                                cls_lzk_week.Sunday = .Work + .Holiday + .School + .Education + .Sick + .Shorttime + .Other
                                            Else
                                                cls_lzk_week.Sunday = (.Holiday + .School + .Education + .Sick + .Shorttime + .Other) - .Target_Time_Decimal
                                            End If
                                            If cls_lzk_week.Sunday <> 0 Then cls_lzk_week.Sunday_worth = pusf_round(cls_lzk_week.Sunday, 2).ToString
                                        End With
                                End Select
                            End If
                            ' Work_overtime_decimal is added for every day that has a worth,
                            ' regardless of date. Because it uses +=, Lzk_week must start at zero
                            ' or values from an earlier run would be counted again.
                            With cls_worth.cls_timebookings
                                cls_lzk_week.Lzk_week += .Work_overtime_decimal
                            End With
                            ' Worktime_summary is passed through pusf_convert_minute_to_decimal,
                            ' rounded to two places and added to the week's duty time, again for
                            ' every day that has a worth.
                            cls_lzk_week.Week_duty_time += CDec(pusf_round(pusf_convert_minute_to_decimal(cls_worth.cls_timebookings.Worktime_summary), 2))
                        End If
                        i_date = i_date.AddDays(1)
                    Loop
                Next
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Vergibt alle Daten für die Monatsberechnung zum jeweiligen Lzk-Wochen-Objekt.
        ''' </summary>
        ''' <param name="lzk_week_empl">Das Lzk-Wochen-Objekt.</param>
        ''' <param name="cls_timecalc_config">Das Konfigurationsobjekt</param>
        ''' <param name="i_year">Das Jahr</param>
        ''' <param name="idEmployee">Die Id des Mitarbeiters</param>
        Private Shared Sub prss_set_work_worth_month(ByRef lzk_week_empl As LZK_Week_Employee, cls_timecalc_config As cls_timecalculation_configuration, i_year As Integer, idEmployee As Guid)
            ' Runs after the weekly passes, because it reads Hour_week and Lzk_week from each
            ' week.
            Try
                ' These two accumulators gather week values until the next week flagged
                ' Monthworth, then are reset to zero.
                Dim i_lzk_month_h As Decimal = 0
                Dim i_lzk_month_lzk As Decimal = 0
                ' The year worth supplies the starting running total. If none exists, a fresh
                ' object with Lzk 0 stands in, so every later read of its Lzk yields 0.
                Dim cls_yearworth As staff.cls_employee_yearworth = pusf_get_yearworth(i_year, idEmployee)
                Dim i_last_lzk_summary As Decimal = 0
                Dim lst_item_values As New List(Of cls_item_value)
                If cls_yearworth IsNot Nothing Then
                    i_last_lzk_summary = cls_yearworth.Lzk
                Else
                    cls_yearworth = New staff.cls_employee_yearworth
                    cls_yearworth.Lzk = 0
                    cls_yearworth.Month = 0
                End If
                Dim queryHeader As String
                ' Sums this employee's overtime from January through @month of @year. Booking type
                ' 1 counts positive and every other type is negated. The row's date is
                ' Date_Timebooking, falling back to Bookingdate when that is NULL.
                queryHeader = "SELECT SUM(CASE WHEN Bookingtype = 1 THEN Bookingworth ELSE Bookingworth * (- 1) END) AS Overtime
                        FROM tbl_td_overtime
                        WHERE (CASE WHEN tbl_td_overtime.Date_Timebooking IS NULL THEN YEAR(tbl_td_overtime.Bookingdate) ELSE YEAR(tbl_td_overtime.Date_Timebooking) END = @year) 
                            AND (CASE WHEN tbl_td_overtime.Date_Timebooking IS NULL THEN MONTH(tbl_td_overtime.Bookingdate) ELSE MONTH(tbl_td_overtime.Date_Timebooking) END >= 1) 
                            AND (ID_Employee = @employee) 
                            AND (CASE WHEN tbl_td_overtime.Date_Timebooking IS NULL THEN MONTH(tbl_td_overtime.Bookingdate) ELSE MONTH(tbl_td_overtime.Date_Timebooking) END <= @month)"
                ' Weeks are taken in list order. The month totals assume the weeks are
                ' chronological and that the Monthworth week is the last one of its month: every
                ' week since the previous Monthworth week is rolled into it.
                For Each cls_lzk_week As LZK_Week In lzk_week_empl.lst_lzk_week
                    i_lzk_month_h += cls_lzk_week.Hour_week
                    i_lzk_month_lzk += cls_lzk_week.Lzk_week
                    If cls_lzk_week.Monthworth Then
                        ' A new parameter list is built per month. Its item names match the
                        ' @employee, @month and @year placeholders in the query.
                        lst_item_values = New List(Of cls_item_value)
                        lst_item_values.Add(New cls_item_value With {.item = "employee", .value = cls_lzk_week.Id_employee})
                        lst_item_values.Add(New cls_item_value With {.item = "month", .value = cls_lzk_week.Month})
                        lst_item_values.Add(New cls_item_value With {.item = "year", .value = cls_lzk_week.Year})
                        ' The result is cumulative, from January up to this week's month, not just
                        ' for the month itself.
                        Dim i_overtime As Decimal = cls_database_global.puf_get_scalar(Of Decimal)(queryHeader, lst_item_values)
                        cls_lzk_week.Lzk_month = pusf_round(i_lzk_month_lzk, 2)
                        ' Ue_month combines the negated sum of booking type 2 with the plain sum
                        ' of booking type 0 for the calendar month of this week.
                        cls_lzk_week.Ue_month = prsf_get_overtime_payout_from_month(cls_lzk_week.Id_employee, cls_lzk_week.Month, cls_lzk_week.Year)
                        cls_lzk_week.Ue_month += prsf_get_overitem_manually_from_month(cls_lzk_week.Id_employee, cls_lzk_week.Month, cls_lzk_week.Year)
                        ' Lzk_month_2 is the month's LZK plus its Ue amount, rounded: Lzk_month 5
                        ' and Ue_month -2 give 3.
                        cls_lzk_week.Lzk_month_2 = pusf_round(cls_lzk_week.Lzk_month + cls_lzk_week.Ue_month, 2)
                        cls_lzk_week.Lzk_Time = i_overtime + cls_lzk_week.Ue_month
                        cls_lzk_week.Lzk_time_summary = i_overtime + cls_yearworth.Lzk
                        cls_lzk_week.Hour_month = pusf_round(i_lzk_month_h, 2)
                        ' The running total carries across months. Start 10, January LZK 5 with Ue
                        ' -2 gives 13; February LZK 4 with Ue 0 then gives 17. That running value
                        ' is what Lzk_time_summary ends up holding.
                        i_last_lzk_summary += pusf_round(i_lzk_month_lzk + cls_lzk_week.Ue_month, 2)
                        cls_lzk_week.Lzk_time_summary = pusf_round(i_last_lzk_summary, 2)
                        ' The reset makes the next month start from the week after this one.
                        i_lzk_month_lzk = 0
                        i_lzk_month_h = 0
                        ' For quarter weeks, the interest is ten percent of the running total: 17
                        ' gives 1.7, and -20 gives -2. A zero total leaves Quarterly_interest
                        ' unchanged.
                        If cls_lzk_week.Quarter And cls_lzk_week.Lzk_time_summary <> 0 Then
                            ' ((Überstundensummer / 100) * 10)
                            cls_lzk_week.Quarterly_interest = ((cls_lzk_week.Lzk_time_summary / 100) * 10)
                        End If
                    End If
                Next
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Über diese private Function wird die Summe der von der Firma ausgezahlten Überstunden für den übergebenen Mitarbeiter, im übertragenen Monat des Jahres zurückgegeben.
        ''' </summary>
        ''' <param name="idEmployee"></param>
        ''' <param name="i_month"></param>
        ''' <param name="i_year"></param>
        ''' <returns></returns>
        Private Shared Function prsf_get_overtime_payout_from_month(idEmployee As Guid, i_month As Integer, i_year As Integer) As Decimal
            Try
                Dim i_overtime_back As Decimal = 0
                ' CDate parses the day.month.year text with the current culture, so this expects a
                ' culture that reads that order. The month end is the day before the first of the
                ' next month, so month lengths and leap years come out right.
                Dim date_month_begin As Date = CDate("01." & i_month & "." & i_year)
                Dim date_month_end As Date = date_month_begin.AddMonths(1).AddDays(-1)
                Dim lst_item_values As New List(Of cls_item_value)
                ' The two bookingdate items with greater-or-equal and less-or-equal operators
                ' bracket the month, and the filter is limited to booking type 2 for this
                ' employee.
                lst_item_values.Add(New cls_item_value With {.item = "id_employee", .value = idEmployee})
                lst_item_values.Add(New cls_item_value With {.item = "bookingdate", .value = date_month_begin, .[Operator] = cls_item_value.Operator_Type.groeser_gleich})
                lst_item_values.Add(New cls_item_value With {.item = "bookingdate", .value = date_month_end, .[Operator] = cls_item_value.Operator_Type.kleiner_gleich})
                lst_item_values.Add(New cls_item_value With {.item = "bookingtype", .value = 2})
                Dim lst_ue As New List(Of cls_overtime)
                ' Loads the matching rows of tbl_td_overtime into lst_ue for summing.
                cls_database_global.pus_fill_class(Of cls_overtime)(lst_ue, "tbl_td_overtime", Nothing, lst_item_values, Nothing, Nothing, True)
                For Each cls_ue As cls_overtime In lst_ue
                    i_overtime_back += cls_ue.Bookingworth
                Next
                ' The sum is negated, so rows of 3 and 5 return -8, and this amount lowers
                ' Ue_month.
                i_overtime_back = i_overtime_back * -1
                Return i_overtime_back
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Über diese private Function wird die Summe der von Hand hinzugefügten Überstunden des übergebenen Mitarbeiters im übertragenen Monat/Jahr zurückgegeben.
        ''' </summary>
        ''' <param name="idEmployee"></param>
        ''' <param name="i_month"></param>
        ''' <param name="i_year"></param>
        ''' <returns></returns>
        Private Shared Function prsf_get_overitem_manually_from_month(idEmployee As Guid, i_month As Integer, i_year As Integer) As Decimal
            ' Mirrors the payout function, but filters on booking type 0 and returns the sum as it
            ' is.
            Try
                Dim i_overtime_back As Decimal = 0
                Dim date_month_begin As Date = CDate("01." & i_month & "." & i_year)
                Dim date_month_end As Date = date_month_begin.AddMonths(1).AddDays(-1)
                Dim lst_item_values As New List(Of cls_item_value)
                lst_item_values.Add(New cls_item_value With {.item = "id_employee", .value = idEmployee})
                lst_item_values.Add(New cls_item_value With {.item = "bookingdate", .value = date_month_begin, .[Operator] = cls_item_value.Operator_Type.groeser_gleich})
                lst_item_values.Add(New cls_item_value With {.item = "bookingdate", .value = date_month_end, .[Operator] = cls_item_value.Operator_Type.kleiner_gleich})
                ' Unlike the payout query, the result is not negated: rows of 2 and 1.5 return
                ' 3.5.
                lst_item_values.Add(New cls_item_value With {.item = "bookingtype", .value = 0})
                Dim lst_ue As New List(Of cls_overtime)
                cls_database_global.pus_fill_class(Of cls_overtime)(lst_ue, "tbl_td_overtime", Nothing, lst_item_values, Nothing, Nothing, True)
                For Each cls_ue As cls_overtime In lst_ue
                    i_overtime_back += cls_ue.Bookingworth
                Next
                Return i_overtime_back
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' MemberwiseClone makes a shallow copy. Value fields are copied, while reference-type
        ''' members such as strings or lists are shared between the original and the clone.
        ''' </summary>
        Public Function Clone() As LZK_Week
            Try
                Return DirectCast(MemberwiseClone(), LZK_Week)
            Catch ex As Exception
                Throw ex
            End Try
        End Function
    End Class

    ''' <summary>
    ''' Diese Klasse dient der Lzk-Berechnung für den übertragenen Mittarbeiter.
    ''' </summary>
    Public Class LZK_Week_Employee
        ''' <summary>
        ''' Groups one employee's LZK_Week objects with the employee's identity and the yearly
        ''' figures that go with them.
        ''' </summary>
        Private _id_employee As Guid
        Private _employee_name As String
        Private _employee_number As Integer
        Private _lzk_previous_year As Decimal
        Private _target_worktime As Decimal
        Private _lst_lzk_week As List(Of LZK_Week)

        ''' <summary>
        ''' Starting with an empty list lets prss_set_work_worth_month iterate without a Nothing
        ''' check. The setter still accepts Nothing if a caller assigns it.
        ''' </summary>
        Sub New()
            lst_lzk_week = New List(Of LZK_Week)
        End Sub

        ''' <summary>
        ''' Order matters: the month calculation walks this list from first to last and closes each
        ''' month at its Monthworth week.
        ''' </summary>
        Public Property lst_lzk_week() As List(Of LZK_Week)
            Get
                Return _lst_lzk_week
            End Get
            Set(value As List(Of LZK_Week))
                _lst_lzk_week = value
            End Set
        End Property
        Public Property Id_employee() As Guid
            Get
                Return _id_employee
            End Get
            Set(value As Guid)
                _id_employee = value
            End Set
        End Property
        Public Property Employee_name() As String
            Get
                Return _employee_name
            End Get
            Set(value As String)
                _employee_name = value
            End Set
        End Property
        Public Property Employee_number() As Integer
            Get
                Return _employee_number
            End Get
            Set(value As Integer)
                _employee_number = value
            End Set
        End Property
        Public Property Lzk_previous_year() As Decimal
            Get
                Return _lzk_previous_year
            End Get
            Set(value As Decimal)
                _lzk_previous_year = value
            End Set
        End Property
        Public Property Target_worktime() As Decimal
            Get
                Return _target_worktime
            End Get
            Set(value As Decimal)
                _target_worktime = value
            End Set
        End Property

    End Class


#End Region

#Region "Klasse_Statistic_Holiday"

    Partial Public Class Statistic_Holiday
        Private _id_employee As Guid
        Private _employee_number As Integer
        Private _employee_name As String
        Private _employee_shiftshedule_group_name As String
        Private _employee_shiftshedule_group_number As Integer
        Private _employee_shiftshedule_group_id As Guid

        Public Property Id_Employee As Guid
            Get
                Return _id_employee
            End Get
            Set(value As Guid)
                _id_employee = value
            End Set
        End Property

        Public Property Employee_number As Integer
            Get
                Return _employee_number
            End Get
            Set(value As Integer)
                _employee_number = value
            End Set
        End Property

        Public Property Employee_name As String
            Get
                Return _employee_name
            End Get
            Set(value As String)
                _employee_name = value
            End Set
        End Property

        Public Property Employee_shiftshedule_group_name As String
            Get
                Return _employee_shiftshedule_group_name
            End Get
            Set(value As String)
                _employee_shiftshedule_group_name = value
            End Set
        End Property

        Public Property Employee_shiftshedule_group_number As Integer
            Get
                Return _employee_shiftshedule_group_number
            End Get
            Set(value As Integer)
                _employee_shiftshedule_group_number = value
            End Set
        End Property

        Public Property Employee_shiftshedule_group_id As Guid
            Get
                Return _employee_shiftshedule_group_id
            End Get
            Set(value As Guid)
                _employee_shiftshedule_group_id = value
            End Set
        End Property

        ''' <summary>
        ''' Storing a value runs prs_calculate straight away, so derived figures follow each
        ''' assignment. Holiday_rest and all twelve month properties behave the same way.
        ''' </summary>
        Public Property Holiday_claim As Decimal
            Get
                Return _holiday_claim
            End Get
            Set(value As Decimal)
                _holiday_claim = value
                Me.prs_calculate()
            End Set
        End Property

        Public Property Holiday_rest As Decimal
            Get
                Return _holiday_rest
            End Get
            Set(value As Decimal)
                _holiday_rest = value
                Me.prs_calculate()
            End Set
        End Property

        ''' <summary>
        ''' Holiday_summary, Summary and Holiday_remaining only store their value and trigger no
        ''' recalculation.
        ''' </summary>
        Public Property Holiday_summary As Decimal
            Get
                Return _holiday_summary
            End Get
            Set(value As Decimal)
                _holiday_summary = value
            End Set
        End Property

        ''' <summary>
        ''' Each month setter recalculates on its own, so filling all twelve months runs
        ''' prs_calculate twelve times.
        ''' </summary>
        Public Property January As Decimal
            Get
                Return _january
            End Get
            Set(value As Decimal)
                _january = value
                Me.prs_calculate()
            End Set
        End Property

        Public Property February As Decimal
            Get
                Return _february
            End Get
            Set(value As Decimal)
                _february = value
                Me.prs_calculate()
            End Set
        End Property

        Public Property March As Decimal
            Get
                Return _march
            End Get
            Set(value As Decimal)
                _march = value
                Me.prs_calculate()
            End Set
        End Property

        Public Property April As Decimal
            Get
                Return _april
            End Get
            Set(value As Decimal)
                _april = value
                Me.prs_calculate()
            End Set
        End Property

        Public Property May As Decimal
            Get
                Return _may
            End Get
            Set(value As Decimal)
                _may = value
                Me.prs_calculate()
            End Set
        End Property

        Public Property Juni As Decimal
            Get
                Return _juni
            End Get
            Set(value As Decimal)
                _juni = value
                Me.prs_calculate()
            End Set
        End Property

        Public Property July As Decimal
            Get
                Return _july
            End Get
            Set(value As Decimal)
                _july = value
                Me.prs_calculate()
            End Set
        End Property

        Public Property August As Decimal
            Get
                Return _august
            End Get
            Set(value As Decimal)
                _august = value
                Me.prs_calculate()
            End Set
        End Property

        Public Property September As Decimal
            Get
                Return _september
            End Get
            Set(value As Decimal)
                _september = value
                Me.prs_calculate()
            End Set
        End Property

        Public Property October As Decimal
            Get
                Return _october
            End Get
            Set(value As Decimal)
                _october = value
                Me.prs_calculate()
            End Set
        End Property

        Public Property November As Decimal
            Get
                Return _november
            End Get
            Set(value As Decimal)
                _november = value
                Me.prs_calculate()
            End Set
        End Property

        Public Property December As Decimal
            Get
                Return _december
            End Get
            Set(value As Decimal)
                _december = value
                Me.prs_calculate()
            End Set
        End Property

        Public Property Summary As Decimal
            Get
                Return _summary
            End Get
            Set(value As Decimal)
                _summary = value
            End Set
        End Property

        Public Property Holiday_remaining As Decimal
            Get
                Return _holiday_remaining
            End Get
            Set(value As Decimal)
                _holiday_remaining = value
            End Set
        End Property

        ''' <summary>
        ''' Passing Guid.Empty loads every matching employee; any other id restricts the result to
        ''' that one employee.
        ''' </summary>
        Public Shared Function pusf_load_statistics_holiday(year As Integer, idEmployee As Guid) As List(Of Statistic_Holiday)
            Try
                Dim lstsort As New List(Of cls_item_value)
                ' The item carries no value, so it acts as a sort key for the rows by Name.
                lstsort.Add(New cls_item_value() With {.item = "Name"})

                Dim lst_item_value As New List(Of cls_item_value)
                lst_item_value.Clear()
                ' The filter keeps employees whose inactive flag is not 1 and whose
                ' statistic_vacacion_year flag is set.
                lst_item_value.Add(New cls_item_value With {.item = "inactive", .value = 1, .[Operator] = cls_item_value.Operator_Type.ungleich})

                lst_item_value.Add(New cls_item_value With {.item = "statistic_vacacion_year", .value = True})

                If Not idEmployee = Guid.Empty Then
                    lst_item_value.Add(New cls_item_value With {.item = "id", .value = idEmployee})
                End If

                Dim lst_employee As New List(Of staff.cls_employee)
                cls_database_global.pus_fill_class(lst_employee, "tbl_md_employee", Nothing, lst_item_value, lstsort, Nothing, True)

                Dim lst_statist_holy As New List(Of Statistic_Holiday)
                ' One statistics row per employee, with the display name built as "Name,
                ' Firstname".
                For Each cls_employee As staff.cls_employee In lst_employee
                    Dim cls_statist_holy As New Statistic_Holiday
                    cls_statist_holy.Id_Employee = cls_employee.id
                    cls_statist_holy.Employee_name = cls_employee.Name & ", " & cls_employee.Firstname
                    cls_statist_holy.Employee_number = cls_employee.Number
                    ' Month values are filled before year values for each row.
                    prss_set_monthworths(cls_statist_holy, year)
                    prss_set_yearworths(cls_statist_holy, year)
                    lst_statist_holy.Add(cls_statist_holy)
                Next
                Return lst_statist_holy
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Function lädt die Urlaubsliste für das Urlaubsreport
        ''' </summary>
        ''' <param name="year">Jahr</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function pusf_load_statistics_holiday(year As Integer, Optional _with_report As Boolean = False, Optional _id_report As Guid = Nothing) As List(Of Statistic_Holiday)

            Try

                Dim sqlcmd As New SqlClient.SqlCommand
                Dim query As String

                ' Without a report flag, or with the flag but an id equal to Nothing (which for a
                ' Guid is Guid.Empty), every employee active in the year is loaded instead of the
                ' report's employees.
                If Not _with_report Or (_with_report = True AndAlso _id_report = Nothing) Then
                    ' AND binds tighter than OR, so the two groups are alternatives: the employee
                    ' entered by the year and either left in or after it, or has no exit date.
                    ' Both groups require inactive = 0, and an employee with no entry_date never
                    ' matches.
                    query = "SELECT * FROM tbl_md_employee
                        WHERE (YEAR(entry_date) <= @year) AND (YEAR(exit_date) >= @year) AND (inactive = 0) OR
                            (YEAR(entry_date) <= @year) AND (exit_date IS NULL) AND (inactive = 0)"

                    sqlcmd.CommandText = query
                    sqlcmd.Parameters.AddWithValue("@year", year)
                Else
                    ' Same year rules, but limited to employees joined to the given report through
                    ' tbl_md_employee_reports.
                    query = "SELECT tbl_md_employee.* 
                        FROM tbl_md_employee INNER JOIN tbl_md_employee_reports 
                        ON tbl_md_employee.id = tbl_md_employee_reports.id_employee
                        WHERE (YEAR(tbl_md_employee.entry_date) <= @year) AND (YEAR(tbl_md_employee.exit_date) >= @year) AND (tbl_md_employee.inactive = 0) AND (tbl_md_employee_reports.id_report = @id_report) OR
                            (YEAR(tbl_md_employee.entry_date) <= @year) AND (tbl_md_employee.exit_date IS NULL) AND (tbl_md_employee.inactive = 0) AND (tbl_md_employee_reports.id_report = @id_report)"

                    sqlcmd.CommandText = query
                    sqlcmd.Parameters.AddWithValue("@year", year)
                    sqlcmd.Parameters.AddWithValue("@id_report", _id_report)
                End If

                Dim lst_employee As New List(Of staff.cls_employee)
                ' The prepared command, with its parameters, fills the employee list directly
                ' instead of using filter items.
                cls_database_global.pus_fill_class(lst_employee, sqlcmd, True)
                Dim lst_statist_holy As New List(Of Statistic_Holiday)
                ' Rows are built exactly as in the other overload: name, number, then month and
                ' year values.
                For Each cls_employee As staff.cls_employee In lst_employee
                    Dim cls_statist_holy As New Statistic_Holiday
                    cls_statist_holy.Id_Employee = cls_employee.id
                    cls_statist_holy.Employee_name = cls_employee.Name & ", " & cls_employee.Firstname
                    cls_statist_holy.Employee_number = cls_employee.Number
                    prss_set_monthworths(cls_statist_holy, year)
                    prss_set_yearworths(cls_statist_holy, year)
                    lst_statist_holy.Add(cls_statist_holy)
                Next
                Return lst_statist_holy
            Catch ex As Exception
                Throw ex
            End Try

        End Function

    End Class



#End Region

End Class
End Namespace
