' Turns shift-schedule entries into month rows for a preview grid. Each row covers one employee
' and one calendar month and has 31 numbered day slots. The base-class helper finds or creates the
' row for an entry's employee and month. When it creates a row it fills in the employee and
' holiday figures. It then writes the entry's joined values, a colour and a week number into the
' slot for the entry's day. The colour subclass adds red, green and blue integers for each day
' slot. Its loader fills a Shiftshedule for the range, hands every entry (optionally only for
' listed employees) to a per-entry helper, then stamps each row with the employee's shift group at
' the range end.
Namespace data
Partial Public Class timetracking


    Partial Public Class cls_shiftshedule_preview
        Inherits ixledor.database.cls_functions

        ''' <summary>
        ''' Merges one schedule entry into lst_shiftshedule_preview, a list owned by the caller that
        ''' is changed in place. Rows are keyed by employee id plus the month and year of the
        ''' entry's date. Entries for the same employee and month therefore accumulate in one row.
        ''' Calling this for every entry of a range yields one row per employee per month that has
        ''' at least one entry.
        ''' </summary>
        Private Shared Sub prss_fill_preview_list_with_worth(ByVal shiftworth As Shiftshedule_Worth, ByVal employee As Shiftshedule_Employee, ByVal date_from As Date, ByVal date_to As Date, ByRef lst_shiftshedule_preview As List(Of cls_shiftshedule_preview))
            Try
                Dim new_obj_shiftshedule_prev As cls_shiftshedule_preview = Nothing
                ' Linear search for an existing row with the same employee, month and year. The
                ' first match wins. The list holds at most one row per key because this method
                ' only adds a row after the search misses. Each call scans the list from the
                ' start, so the cost grows with the number of rows already built.
                For Each obj As cls_shiftshedule_preview In lst_shiftshedule_preview
                    ' Month and year are compared separately. Comparing only the month would merge
                    ' March 2024 and March 2025 into one row when a range spans more than a year.
                    If obj.Id_employee = shiftworth.Id_employee AndAlso obj.Month = shiftworth.Date.Month AndAlso obj.Year = shiftworth.Date.Year Then
                        new_obj_shiftshedule_prev = obj
                        Exit For
                    End If
                Next
                ' A row is created only on the first entry for its key. Everything set inside this
                ' block, including the holiday figures, is computed once from that first call's
                ' arguments. Later entries for the same row do not refresh it.
                If new_obj_shiftshedule_prev Is Nothing Then
                    new_obj_shiftshedule_prev = New cls_shiftshedule_preview
                    With new_obj_shiftshedule_prev
                        ' The three key fields are copied from the entry, so the new row matches
                        ' this entry's key. Later entries for the same employee and month then
                        ' find it in the search above.
                        .Id_employee = shiftworth.Id_employee
                        .Month = shiftworth.Date.Month
                        .Year = shiftworth.Date.Year
                        .Employee_number = employee.Number
                        ' The display name is the last name, a comma and a space, then the first
                        ' name. For example, Name "A" and Firstname "B" give "A, B".
                        .Employee_name = employee.Name & ", " & employee.Firstname

                        ' Only the group id is taken from the employee record here. This helper
                        ' leaves the group name and number unset.
                        .Employee_shiftshedule_group_id = employee.id_shiftshedule_group

                        ' The holiday claim is looked up for the year of date_from, not the year
                        ' of the entry's date. In a range that crosses a year end, every row,
                        ' including rows for the later year, carries the claim of the starting
                        ' year.
                        .Holidayclaim = timetracking_functions.pusf_get_holidayclaim(date_from.Year, .Id_employee)

                        ' Builds the first day of date_from's month as text and converts it with
                        ' CType, which parses strings by the current culture. The day.month.year
                        ' text therefore needs a culture that reads that order. Example: date_from
                        ' 15.03.2024 gives datefrom 01.03.2024 and dateto 31.12.2024.
                        Dim datefrom As Date = CType("01." & date_from.Month & "." & date_from.Year, Date)
                        Dim dateto As Date = CType("31.12." & datefrom.Year, Date)
                        ' Like the claim, this span is tied to date_from rather than to the row's
                        ' own month. A row for April in a March-to-April range still counts
                        ' vacation from 1 March through 31 December.
                        .Used_holiday = timetracking_functions.pusf_get_vacacion_count(datefrom, dateto, .Id_employee)

                        ' Remaining holiday is measured up to 31 December of date_from's year.
                        ' That date is also built as text and parsed by the current culture.
                        .Holidayrest_year = timetracking_functions.pusf_get_current_holiday_to_enddate(.Id_employee, CType("31.12." & date_from.Year, Date))
                        ' This figure covers exactly the range the caller passed. When the range
                        ' is one month it matches the row's month. With a wider range, every row
                        ' gets the count for the whole range.
                        .Used_holiday_month = timetracking_functions.pusf_get_vacacion_count(date_from, date_to, .Id_employee)

                    End With
                    ' The row is added only here, after the search missed. This keeps the
                    ' one-row-per-key rule that the search above depends on.
                    lst_shiftshedule_preview.Add(new_obj_shiftshedule_prev)
                End If
                ' Looks up the configured values for the entry's Value_GUID, passing False as the
                ' second argument. If the lookup returns Nothing, both strings stay empty. The day
                ' slot below is then cleared rather than left as it was.
                Dim lst_worth As List(Of system_config.cls_values) = timetracking_functions.pusf_get_shiftshedule_worth_from_idString(shiftworth.Value_GUID, False)
                Dim new_worth As String = ""
                Dim new_color As String = ""
                If lst_worth IsNot Nothing Then
                    ' Each value's Worth is appended followed by seperator, and the trailing
                    ' separator is trimmed afterwards. Example with two values F and S: the loop
                    ' builds F, sep, S, sep and the trim leaves F, sep, S. The colour is
                    ' overwritten on each pass, so only the last value's Color survives. An empty
                    ' list yields empty text and an empty colour.
                    For Each obj In lst_worth
                        new_worth &= obj.Worth & seperator
                        new_color = obj.Color
                    Next
                    ' Trim removes separator characters at both ends of the joined text. A first
                    ' Worth that starts with the separator, or a last one that ends with it, loses
                    ' those characters too.
                    new_worth = new_worth.Trim(seperator)
                End If

                ' Routes the entry to the slot for its day of the month, 1 to 31. A second entry
                ' on the same date replaces the first one's text, colour and week in that slot
                ' rather than adding to it.
                With new_obj_shiftshedule_prev
                    Select Case shiftworth.Date.Day
                        ' Each Case makes the same three assignments for its own day number. For
                        ' example, an entry dated the 14th fills Day_14, Day_14_color and
                        ' Day_14_kw. The week number is computed from the entry's own date, so
                        ' slots in one row can carry different weeks.
                        Case 1
                            .Day_1 = new_worth
                            .Day_1_color = new_color
                            .Day_1_kw = timetracking_functions.pusf_GetWeekNumber(shiftworth.Date)
                        Case 2
                            .Day_2 = new_worth
                            .Day_2_color = new_color
                            .Day_2_kw = timetracking_functions.pusf_GetWeekNumber(shiftworth.Date)
                        Case 3
                            .Day_3 = new_worth
                            .Day_3_color = new_color
                            .Day_3_kw = timetracking_functions.pusf_GetWeekNumber(shiftworth.Date)
                        Case 4
                            .Day_4 = new_worth
                            .Day_4_color = new_color
                            .Day_4_kw = timetracking_functions.pusf_GetWeekNumber(shiftworth.Date)
                        Case 5
                            .Day_5 = new_worth
                            .Day_5_color = new_color
                            .Day_5_kw = timetracking_functions.pusf_GetWeekNumber(shiftworth.Date)
                        Case 6
                            .Day_6 = new_worth
                            .Day_6_color = new_color
                            .Day_6_kw = timetracking_functions.pusf_GetWeekNumber(shiftworth.Date)
                        Case 7
                            .Day_7 = new_worth
                            .Day_7_color = new_color
                            .Day_7_kw = timetracking_functions.pusf_GetWeekNumber(shiftworth.Date)
                        Case 8
                            .Day_8 = new_worth
                            .Day_8_color = new_color
                            .Day_8_kw = timetracking_functions.pusf_GetWeekNumber(shiftworth.Date)
                        Case 9
                            .Day_9 = new_worth
                            .Day_9_color = new_color
                            .Day_9_kw = timetracking_functions.pusf_GetWeekNumber(shiftworth.Date)
                        Case 10
                            .Day_10 = new_worth
                            .Day_10_color = new_color
                            .Day_10_kw = timetracking_functions.pusf_GetWeekNumber(shiftworth.Date)
                        Case 11
                            .Day_11 = new_worth
                            .Day_11_color = new_color
                            .Day_11_kw = timetracking_functions.pusf_GetWeekNumber(shiftworth.Date)
                        Case 12
                            .Day_12 = new_worth
                            .Day_12_color = new_color
                            .Day_12_kw = timetracking_functions.pusf_GetWeekNumber(shiftworth.Date)
                        Case 13
                            .Day_13 = new_worth
                            .Day_13_color = new_color
                            .Day_13_kw = timetracking_functions.pusf_GetWeekNumber(shiftworth.Date)
                        Case 14
                            .Day_14 = new_worth
                            .Day_14_color = new_color
                            .Day_14_kw = timetracking_functions.pusf_GetWeekNumber(shiftworth.Date)
                        Case 15
                            .Day_15 = new_worth
                            .Day_15_color = new_color
                            .Day_15_kw = timetracking_functions.pusf_GetWeekNumber(shiftworth.Date)
                        Case 16
                            .Day_16 = new_worth
                            .Day_16_color = new_color
                            .Day_16_kw = timetracking_functions.pusf_GetWeekNumber(shiftworth.Date)
                        Case 17
                            .Day_17 = new_worth
                            .Day_17_color = new_color
                            .Day_17_kw = timetracking_functions.pusf_GetWeekNumber(shiftworth.Date)
                        Case 18
                            .Day_18 = new_worth
                            .Day_18_color = new_color
                            .Day_18_kw = timetracking_functions.pusf_GetWeekNumber(shiftworth.Date)
                        Case 19
                            .Day_19 = new_worth
                            .Day_19_color = new_color
                            .Day_19_kw = timetracking_functions.pusf_GetWeekNumber(shiftworth.Date)
                        Case 20
                            .Day_20 = new_worth
                            .Day_20_color = new_color
                            .Day_20_kw = timetracking_functions.pusf_GetWeekNumber(shiftworth.Date)
                        Case 21
                            .Day_21 = new_worth
                            .Day_21_color = new_color
                            .Day_21_kw = timetracking_functions.pusf_GetWeekNumber(shiftworth.Date)
                        Case 22
                            .Day_22 = new_worth
                            .Day_22_color = new_color
                            .Day_22_kw = timetracking_functions.pusf_GetWeekNumber(shiftworth.Date)
                        Case 23
                            .Day_23 = new_worth
                            .Day_23_color = new_color
                            .Day_23_kw = timetracking_functions.pusf_GetWeekNumber(shiftworth.Date)
                        Case 24
                            .Day_24 = new_worth
                            .Day_24_color = new_color
                            .Day_24_kw = timetracking_functions.pusf_GetWeekNumber(shiftworth.Date)
                        Case 25
                            .Day_25 = new_worth
                            .Day_25_color = new_color
                            .Day_25_kw = timetracking_functions.pusf_GetWeekNumber(shiftworth.Date)
                        Case 26
                            .Day_26 = new_worth
                            .Day_26_color = new_color
                            .Day_26_kw = timetracking_functions.pusf_GetWeekNumber(shiftworth.Date)
                        Case 27
                            .Day_27 = new_worth
                            .Day_27_color = new_color
                            .Day_27_kw = timetracking_functions.pusf_GetWeekNumber(shiftworth.Date)
                        Case 28
                            .Day_28 = new_worth
                            .Day_28_color = new_color
                            .Day_28_kw = timetracking_functions.pusf_GetWeekNumber(shiftworth.Date)
                        Case 29
                            .Day_29 = new_worth
                            .Day_29_color = new_color
                            .Day_29_kw = timetracking_functions.pusf_GetWeekNumber(shiftworth.Date)
                        Case 30
                            .Day_30 = new_worth
                            .Day_30_color = new_color
                            .Day_30_kw = timetracking_functions.pusf_GetWeekNumber(shiftworth.Date)
                        ' Days 29 to 31 are written like any other day when an entry carries them.
                        ' In shorter months no entry can have such a day, and the checks after the
                        ' Select mark those slots instead.
                        Case 31
                            .Day_31 = new_worth
                            .Day_31_color = new_color
                            .Day_31_kw = timetracking_functions.pusf_GetWeekNumber(shiftworth.Date)
                    End Select
                    ' These markers run on every call, not only on the last worth of a row, so
                    ' they are in place however the worths are ordered. They test the length of
                    ' the row's own month. A February 2023 row gets "(NULL)" on days 29, 30 and
                    ' 31, an April row only on day 31.
                    If Date.DaysInMonth(.Year, .Month) < 31 Then
                        .Day_31 = "(NULL)"
                    End If
                    If Date.DaysInMonth(.Year, .Month) < 30 Then
                        .Day_30 = "(NULL)"
                    End If
                    If Date.DaysInMonth(.Year, .Month) < 29 Then
                        .Day_29 = "(NULL)"
                    End If
                End With
            Catch ex As Exception
                ' If a failure happens while a new row is being built, it happens before the Add,
                ' so no half-built row enters the list. A failure after the Add leaves the row in
                ' the list with this entry's day slot not yet written. Throw ex passes the
                ' exception on and restarts its stack trace at this line.
                Throw ex
            End Try
        End Sub
    End Class
    Partial Public Class cls_shiftshedule_preview_color
        Inherits cls_shiftshedule_preview

        ''' <summary>
        ''' Per-day colour channels, three integers for each of the 31 slots, numbered like the base
        ''' row's Day_N slots. They start at 0, so an unassigned day reads as red 0, green 0, blue
        ''' 0. Nothing here limits them to 0 to 255.
        ''' </summary>
        Private _day_1_r As Integer
        Private _day_1_g As Integer
        Private _day_1_b As Integer
        Private _day_2_r As Integer
        Private _day_2_g As Integer
        Private _day_2_b As Integer
        Private _day_3_r As Integer
        Private _day_3_g As Integer
        Private _day_3_b As Integer
        Private _day_4_r As Integer
        Private _day_4_g As Integer
        Private _day_4_b As Integer
        Private _day_5_r As Integer
        Private _day_5_g As Integer
        Private _day_5_b As Integer
        Private _day_6_r As Integer
        Private _day_6_g As Integer
        Private _day_6_b As Integer
        Private _day_7_r As Integer
        Private _day_7_g As Integer
        Private _day_7_b As Integer
        Private _day_8_r As Integer
        Private _day_8_g As Integer
        Private _day_8_b As Integer
        Private _day_9_r As Integer
        Private _day_9_g As Integer
        Private _day_9_b As Integer
        Private _day_10_r As Integer
        Private _day_10_g As Integer
        Private _day_10_b As Integer
        Private _day_11_r As Integer
        Private _day_11_g As Integer
        Private _day_11_b As Integer
        Private _day_12_r As Integer
        Private _day_12_g As Integer
        Private _day_12_b As Integer
        Private _day_13_r As Integer
        Private _day_13_g As Integer
        Private _day_13_b As Integer
        Private _day_14_r As Integer
        Private _day_14_g As Integer
        Private _day_14_b As Integer
        Private _day_15_r As Integer
        Private _day_15_g As Integer
        Private _day_15_b As Integer
        Private _day_16_r As Integer
        Private _day_16_g As Integer
        Private _day_16_b As Integer
        Private _day_17_r As Integer
        Private _day_17_g As Integer
        Private _day_17_b As Integer
        Private _day_18_r As Integer
        Private _day_18_g As Integer
        Private _day_18_b As Integer
        Private _day_19_r As Integer
        Private _day_19_g As Integer
        Private _day_19_b As Integer
        Private _day_20_r As Integer
        Private _day_20_g As Integer
        Private _day_20_b As Integer
        Private _day_21_r As Integer
        Private _day_21_g As Integer
        Private _day_21_b As Integer
        Private _day_22_r As Integer
        Private _day_22_g As Integer
        Private _day_22_b As Integer
        Private _day_23_r As Integer
        Private _day_23_g As Integer
        Private _day_23_b As Integer
        Private _day_24_r As Integer
        Private _day_24_g As Integer
        Private _day_24_b As Integer
        Private _day_25_r As Integer
        Private _day_25_g As Integer
        Private _day_25_b As Integer
        Private _day_26_r As Integer
        Private _day_26_g As Integer
        Private _day_26_b As Integer
        Private _day_27_r As Integer
        Private _day_27_g As Integer
        Private _day_27_b As Integer
        Private _day_28_r As Integer
        Private _day_28_g As Integer
        Private _day_28_b As Integer
        Private _day_29_r As Integer
        Private _day_29_g As Integer
        Private _day_29_b As Integer
        Private _day_30_r As Integer
        Private _day_30_g As Integer
        Private _day_30_b As Integer
        Private _day_31_r As Integer
        Private _day_31_g As Integer
        Private _day_31_b As Integer

        ''' <summary>
        ''' Each property is a direct pass-through to its field, with no validation or conversion.
        ''' The day_N_r, day_N_g and day_N_b names share their number with the inherited Day_N,
        ''' Day_N_color and Day_N_kw slots of the same row.
        ''' </summary>
        Public Property day_1_r() As Integer
            Get
                Return _day_1_r
            End Get
            Set(ByVal value As Integer)
                _day_1_r = value
            End Set
        End Property
        Public Property day_1_g() As Integer
            Get
                Return _day_1_g
            End Get
            Set(ByVal value As Integer)
                _day_1_g = value
            End Set
        End Property
        Public Property day_1_b() As Integer
            Get
                Return _day_1_b
            End Get
            Set(ByVal value As Integer)
                _day_1_b = value
            End Set
        End Property
        Public Property day_2_r() As Integer
            Get
                Return _day_2_r
            End Get
            Set(ByVal value As Integer)
                _day_2_r = value
            End Set
        End Property
        Public Property day_2_g() As Integer
            Get
                Return _day_2_g
            End Get
            Set(ByVal value As Integer)
                _day_2_g = value
            End Set
        End Property
        Public Property day_2_b() As Integer
            Get
                Return _day_2_b
            End Get
            Set(ByVal value As Integer)
                _day_2_b = value
            End Set
        End Property
        Public Property day_3_r() As Integer
            Get
                Return _day_3_r
            End Get
            Set(ByVal value As Integer)
                _day_3_r = value
            End Set
        End Property
        Public Property day_3_g() As Integer
            Get
                Return _day_3_g
            End Get
            Set(ByVal value As Integer)
                _day_3_g = value
            End Set
        End Property
        Public Property day_3_b() As Integer
            Get
                Return _day_3_b
            End Get
            Set(ByVal value As Integer)
                _day_3_b = value
            End Set
        End Property
        Public Property day_4_r() As Integer
            Get
                Return _day_4_r
            End Get
            Set(ByVal value As Integer)
                _day_4_r = value
            End Set
        End Property
        Public Property day_4_g() As Integer
            Get
                Return _day_4_g
            End Get
            Set(ByVal value As Integer)
                _day_4_g = value
            End Set
        End Property
        Public Property day_4_b() As Integer
            Get
                Return _day_4_b
            End Get
            Set(ByVal value As Integer)
                _day_4_b = value
            End Set
        End Property
        ''' <summary>
        ''' Setters store the value as given. Assigning the same channel twice keeps only the second
        ''' value, and reading a channel that was never assigned returns 0.
        ''' </summary>
        Public Property day_5_r() As Integer
            Get
                Return _day_5_r
            End Get
            Set(ByVal value As Integer)
                _day_5_r = value
            End Set
        End Property
        Public Property day_5_g() As Integer
            Get
                Return _day_5_g
            End Get
            Set(ByVal value As Integer)
                _day_5_g = value
            End Set
        End Property
        Public Property day_5_b() As Integer
            Get
                Return _day_5_b
            End Get
            Set(ByVal value As Integer)
                _day_5_b = value
            End Set
        End Property
        Public Property day_6_r() As Integer
            Get
                Return _day_6_r
            End Get
            Set(ByVal value As Integer)
                _day_6_r = value
            End Set
        End Property
        Public Property day_6_g() As Integer
            Get
                Return _day_6_g
            End Get
            Set(ByVal value As Integer)
                _day_6_g = value
            End Set
        End Property
        Public Property day_6_b() As Integer
            Get
                Return _day_6_b
            End Get
            Set(ByVal value As Integer)
                _day_6_b = value
            End Set
        End Property
        Public Property day_7_r() As Integer
            Get
                Return _day_7_r
            End Get
            Set(ByVal value As Integer)
                _day_7_r = value
            End Set
        End Property
        Public Property day_7_g() As Integer
            Get
                Return _day_7_g
            End Get
            Set(ByVal value As Integer)
                _day_7_g = value
            End Set
        End Property
        Public Property day_7_b() As Integer
            Get
                Return _day_7_b
            End Get
            Set(ByVal value As Integer)
                _day_7_b = value
            End Set
        End Property
        Public Property day_8_r() As Integer
            Get
                Return _day_8_r
            End Get
            Set(ByVal value As Integer)
                _day_8_r = value
            End Set
        End Property
        Public Property day_8_g() As Integer
            Get
                Return _day_8_g
            End Get
            Set(ByVal value As Integer)
                _day_8_g = value
            End Set
        End Property
        Public Property day_8_b() As Integer
            Get
                Return _day_8_b
            End Get
            Set(ByVal value As Integer)
                _day_8_b = value
            End Set
        End Property
        Public Property day_9_r() As Integer
            Get
                Return _day_9_r
            End Get
            Set(ByVal value As Integer)
                _day_9_r = value
            End Set
        End Property
        Public Property day_9_g() As Integer
            Get
                Return _day_9_g
            End Get
            Set(ByVal value As Integer)
                _day_9_g = value
            End Set
        End Property
        Public Property day_9_b() As Integer
            Get
                Return _day_9_b
            End Get
            Set(ByVal value As Integer)
                _day_9_b = value
            End Set
        End Property
        ''' <summary>
        ''' From day 10 on, the numbering continues with the same three-channel pattern. The field
        ''' and property for each channel are named alike apart from the leading underscore.
        ''' </summary>
        Public Property day_10_r() As Integer
            Get
                Return _day_10_r
            End Get
            Set(ByVal value As Integer)
                _day_10_r = value
            End Set
        End Property
        Public Property day_10_g() As Integer
            Get
                Return _day_10_g
            End Get
            Set(ByVal value As Integer)
                _day_10_g = value
            End Set
        End Property
        Public Property day_10_b() As Integer
            Get
                Return _day_10_b
            End Get
            Set(ByVal value As Integer)
                _day_10_b = value
            End Set
        End Property
        Public Property day_11_r() As Integer
            Get
                Return _day_11_r
            End Get
            Set(ByVal value As Integer)
                _day_11_r = value
            End Set
        End Property
        Public Property day_11_g() As Integer
            Get
                Return _day_11_g
            End Get
            Set(ByVal value As Integer)
                _day_11_g = value
            End Set
        End Property
        Public Property day_11_b() As Integer
            Get
                Return _day_11_b
            End Get
            Set(ByVal value As Integer)
                _day_11_b = value
            End Set
        End Property
        Public Property day_12_r() As Integer
            Get
                Return _day_12_r
            End Get
            Set(ByVal value As Integer)
                _day_12_r = value
            End Set
        End Property
        Public Property day_12_g() As Integer
            Get
                Return _day_12_g
            End Get
            Set(ByVal value As Integer)
                _day_12_g = value
            End Set
        End Property
        Public Property day_12_b() As Integer
            Get
                Return _day_12_b
            End Get
            Set(ByVal value As Integer)
                _day_12_b = value
            End Set
        End Property
        Public Property day_13_r() As Integer
            Get
                Return _day_13_r
            End Get
            Set(ByVal value As Integer)
                _day_13_r = value
            End Set
        End Property
        Public Property day_13_g() As Integer
            Get
                Return _day_13_g
            End Get
            Set(ByVal value As Integer)
                _day_13_g = value
            End Set
        End Property
        Public Property day_13_b() As Integer
            Get
                Return _day_13_b
            End Get
            Set(ByVal value As Integer)
                _day_13_b = value
            End Set
        End Property
        Public Property day_14_r() As Integer
            Get
                Return _day_14_r
            End Get
            Set(ByVal value As Integer)
                _day_14_r = value
            End Set
        End Property
        Public Property day_14_g() As Integer
            Get
                Return _day_14_g
            End Get
            Set(ByVal value As Integer)
                _day_14_g = value
            End Set
        End Property
        Public Property day_14_b() As Integer
            Get
                Return _day_14_b
            End Get
            Set(ByVal value As Integer)
                _day_14_b = value
            End Set
        End Property
        ''' <summary>
        ''' The channels of one day are independent. Setting day_15_r does not touch day_15_g,
        ''' day_15_b or the inherited Day_15_color string, so keeping them consistent is up to
        ''' whoever assigns them.
        ''' </summary>
        Public Property day_15_r() As Integer
            Get
                Return _day_15_r
            End Get
            Set(ByVal value As Integer)
                _day_15_r = value
            End Set
        End Property
        Public Property day_15_g() As Integer
            Get
                Return _day_15_g
            End Get
            Set(ByVal value As Integer)
                _day_15_g = value
            End Set
        End Property
        Public Property day_15_b() As Integer
            Get
                Return _day_15_b
            End Get
            Set(ByVal value As Integer)
                _day_15_b = value
            End Set
        End Property
        Public Property day_16_r() As Integer
            Get
                Return _day_16_r
            End Get
            Set(ByVal value As Integer)
                _day_16_r = value
            End Set
        End Property
        Public Property day_16_g() As Integer
            Get
                Return _day_16_g
            End Get
            Set(ByVal value As Integer)
                _day_16_g = value
            End Set
        End Property
        Public Property day_16_b() As Integer
            Get
                Return _day_16_b
            End Get
            Set(ByVal value As Integer)
                _day_16_b = value
            End Set
        End Property
        Public Property day_17_r() As Integer
            Get
                Return _day_17_r
            End Get
            Set(ByVal value As Integer)
                _day_17_r = value
            End Set
        End Property
        Public Property day_17_g() As Integer
            Get
                Return _day_17_g
            End Get
            Set(ByVal value As Integer)
                _day_17_g = value
            End Set
        End Property
        Public Property day_17_b() As Integer
            Get
                Return _day_17_b
            End Get
            Set(ByVal value As Integer)
                _day_17_b = value
            End Set
        End Property
        Public Property day_18_r() As Integer
            Get
                Return _day_18_r
            End Get
            Set(ByVal value As Integer)
                _day_18_r = value
            End Set
        End Property
        Public Property day_18_g() As Integer
            Get
                Return _day_18_g
            End Get
            Set(ByVal value As Integer)
                _day_18_g = value
            End Set
        End Property
        Public Property day_18_b() As Integer
            Get
                Return _day_18_b
            End Get
            Set(ByVal value As Integer)
                _day_18_b = value
            End Set
        End Property
        Public Property day_19_r() As Integer
            Get
                Return _day_19_r
            End Get
            Set(ByVal value As Integer)
                _day_19_r = value
            End Set
        End Property
        Public Property day_19_g() As Integer
            Get
                Return _day_19_g
            End Get
            Set(ByVal value As Integer)
                _day_19_g = value
            End Set
        End Property
        Public Property day_19_b() As Integer
            Get
                Return _day_19_b
            End Get
            Set(ByVal value As Integer)
                _day_19_b = value
            End Set
        End Property
        ''' <summary>
        ''' These properties are instance members with no shared state. Two rows for the same
        ''' employee in different months hold separate colour values for day 20.
        ''' </summary>
        Public Property day_20_r() As Integer
            Get
                Return _day_20_r
            End Get
            Set(ByVal value As Integer)
                _day_20_r = value
            End Set
        End Property
        Public Property day_20_g() As Integer
            Get
                Return _day_20_g
            End Get
            Set(ByVal value As Integer)
                _day_20_g = value
            End Set
        End Property
        Public Property day_20_b() As Integer
            Get
                Return _day_20_b
            End Get
            Set(ByVal value As Integer)
                _day_20_b = value
            End Set
        End Property
        Public Property day_21_r() As Integer
            Get
                Return _day_21_r
            End Get
            Set(ByVal value As Integer)
                _day_21_r = value
            End Set
        End Property
        Public Property day_21_g() As Integer
            Get
                Return _day_21_g
            End Get
            Set(ByVal value As Integer)
                _day_21_g = value
            End Set
        End Property
        Public Property day_21_b() As Integer
            Get
                Return _day_21_b
            End Get
            Set(ByVal value As Integer)
                _day_21_b = value
            End Set
        End Property
        Public Property day_22_r() As Integer
            Get
                Return _day_22_r
            End Get
            Set(ByVal value As Integer)
                _day_22_r = value
            End Set
        End Property
        Public Property day_22_g() As Integer
            Get
                Return _day_22_g
            End Get
            Set(ByVal value As Integer)
                _day_22_g = value
            End Set
        End Property
        Public Property day_22_b() As Integer
            Get
                Return _day_22_b
            End Get
            Set(ByVal value As Integer)
                _day_22_b = value
            End Set
        End Property
        Public Property day_23_r() As Integer
            Get
                Return _day_23_r
            End Get
            Set(ByVal value As Integer)
                _day_23_r = value
            End Set
        End Property
        Public Property day_23_g() As Integer
            Get
                Return _day_23_g
            End Get
            Set(ByVal value As Integer)
                _day_23_g = value
            End Set
        End Property
        Public Property day_23_b() As Integer
            Get
                Return _day_23_b
            End Get
            Set(ByVal value As Integer)
                _day_23_b = value
            End Set
        End Property
        Public Property day_24_r() As Integer
            Get
                Return _day_24_r
            End Get
            Set(ByVal value As Integer)
                _day_24_r = value
            End Set
        End Property
        Public Property day_24_g() As Integer
            Get
                Return _day_24_g
            End Get
            Set(ByVal value As Integer)
                _day_24_g = value
            End Set
        End Property
        Public Property day_24_b() As Integer
            Get
                Return _day_24_b
            End Get
            Set(ByVal value As Integer)
                _day_24_b = value
            End Set
        End Property
        ''' <summary>
        ''' Values outside the byte range, or negative values, are accepted and returned unchanged,
        ''' because each field is a plain Integer.
        ''' </summary>
        Public Property day_25_r() As Integer
            Get
                Return _day_25_r
            End Get
            Set(ByVal value As Integer)
                _day_25_r = value
            End Set
        End Property
        Public Property day_25_g() As Integer
            Get
                Return _day_25_g
            End Get
            Set(ByVal value As Integer)
                _day_25_g = value
            End Set
        End Property
        Public Property day_25_b() As Integer
            Get
                Return _day_25_b
            End Get
            Set(ByVal value As Integer)
                _day_25_b = value
            End Set
        End Property
        Public Property day_26_r() As Integer
            Get
                Return _day_26_r
            End Get
            Set(ByVal value As Integer)
                _day_26_r = value
            End Set
        End Property
        Public Property day_26_g() As Integer
            Get
                Return _day_26_g
            End Get
            Set(ByVal value As Integer)
                _day_26_g = value
            End Set
        End Property
        Public Property day_26_b() As Integer
            Get
                Return _day_26_b
            End Get
            Set(ByVal value As Integer)
                _day_26_b = value
            End Set
        End Property
        Public Property day_27_r() As Integer
            Get
                Return _day_27_r
            End Get
            Set(ByVal value As Integer)
                _day_27_r = value
            End Set
        End Property
        Public Property day_27_g() As Integer
            Get
                Return _day_27_g
            End Get
            Set(ByVal value As Integer)
                _day_27_g = value
            End Set
        End Property
        Public Property day_27_b() As Integer
            Get
                Return _day_27_b
            End Get
            Set(ByVal value As Integer)
                _day_27_b = value
            End Set
        End Property
        Public Property day_28_r() As Integer
            Get
                Return _day_28_r
            End Get
            Set(ByVal value As Integer)
                _day_28_r = value
            End Set
        End Property
        Public Property day_28_g() As Integer
            Get
                Return _day_28_g
            End Get
            Set(ByVal value As Integer)
                _day_28_g = value
            End Set
        End Property
        Public Property day_28_b() As Integer
            Get
                Return _day_28_b
            End Get
            Set(ByVal value As Integer)
                _day_28_b = value
            End Set
        End Property
        ''' <summary>
        ''' The channel fields for days 29 to 31 exist in every row, whatever the month's length.
        ''' Setting them does not consult the row's Year and Month, so a February row can still hold
        ''' colours for day 30.
        ''' </summary>
        Public Property day_29_r() As Integer
            Get
                Return _day_29_r
            End Get
            Set(ByVal value As Integer)
                _day_29_r = value
            End Set
        End Property
        Public Property day_29_g() As Integer
            Get
                Return _day_29_g
            End Get
            Set(ByVal value As Integer)
                _day_29_g = value
            End Set
        End Property
        Public Property day_29_b() As Integer
            Get
                Return _day_29_b
            End Get
            Set(ByVal value As Integer)
                _day_29_b = value
            End Set
        End Property
        Public Property day_30_r() As Integer
            Get
                Return _day_30_r
            End Get
            Set(ByVal value As Integer)
                _day_30_r = value
            End Set
        End Property
        Public Property day_30_g() As Integer
            Get
                Return _day_30_g
            End Get
            Set(ByVal value As Integer)
                _day_30_g = value
            End Set
        End Property
        Public Property day_30_b() As Integer
            Get
                Return _day_30_b
            End Get
            Set(ByVal value As Integer)
                _day_30_b = value
            End Set
        End Property
        ''' <summary>
        ''' Day 31 is the last slot. No channels exist beyond it, which matches the 31 cases of the
        ''' day switch in the base class.
        ''' </summary>
        Public Property day_31_r() As Integer
            Get
                Return _day_31_r
            End Get
            Set(ByVal value As Integer)
                _day_31_r = value
            End Set
        End Property
        Public Property day_31_g() As Integer
            Get
                Return _day_31_g
            End Get
            Set(ByVal value As Integer)
                _day_31_g = value
            End Set
        End Property
        Public Property day_31_b() As Integer
            Get
                Return _day_31_b
            End Get
            Set(ByVal value As Integer)
                _day_31_b = value
            End Set
        End Property

        ''' <param name="date_from">Start Datum, muss dem Start des Monats entsprechen</param>
        ''' <param name="date_to">End Datum, muss dem Ende des Monats entsprechen</param>
        ''' <param name="dsgvo">true für Personen die ausgeschieden sind und deren Schichtplan nicht mehr nach der DSGVO gespeichert werden sollen, dieser wird ab dem VERTRAGSENDE unkenntlich gemacht</param>
        Public Shared Function pusf_load_shiftshedule_preview_color(ByVal date_from As Date, ByVal date_to As Date, dsgvo As Boolean, Optional ByVal lst_id_employee As List(Of Guid) = Nothing) As List(Of cls_shiftshedule_preview_color)
            ' On success this returns a list, empty if nothing was loaded or matched, and never
            ' Nothing. The list is filled only by the per-entry helper, which receives it together
            ' with the range and the dsgvo flag.
            Try
                ' The list is typed to the colour subclass. The group fields set later are the
                ' inherited base-row properties of those colour rows.
                Dim new_lst_shiftshedule_preview As New List(Of cls_shiftshedule_preview_color)
                Dim obj_shiftshedule As New Shiftshedule
                ' The schedule is filled for the whole range before any filtering, with Nothing as
                ' the third argument. The employee filter below only selects from what was loaded;
                ' it does not narrow the load itself.
                obj_shiftshedule.pus_Fill(date_from, date_to, Nothing)


                ' With an id list, each loaded employee is compared to every id in it. Ids that
                ' match no loaded employee produce nothing. An empty list, unlike Nothing, selects
                ' no one and yields an empty result.
                If lst_id_employee IsNot Nothing Then
                    For Each obj_shiftshedule_employee As Shiftshedule_Employee In obj_shiftshedule.List_Shiftshedule_Employee
                        For Each employee_id In lst_id_employee
                            ' The Guid comparison checks the whole value. After a match the inner
                            ' loop continues over the remaining ids rather than stopping. An
                            ' employee whose id appears twice in the list therefore has all its
                            ' entries passed to the helper twice.
                            If employee_id = obj_shiftshedule_employee.id Then
                                ' Every entry of the matched employee goes to the helper with the
                                ' same range, dsgvo flag and result list. Rows for one employee
                                ' and month are built up across these calls.
                                For Each obj_shiftworth As Shiftshedule_Worth In obj_shiftshedule_employee.List_Shiftshedule_Worth
                                    prss_fill_preview_list_with_worth_color(obj_shiftworth, obj_shiftshedule_employee, date_from, date_to, dsgvo, new_lst_shiftshedule_preview)
                                Next
                            End If
                        Next
                    Next
                Else
                    ' Without an id list, every loaded employee and every one of its entries is
                    ' passed to the helper.
                    For Each obj_shiftshedule_employee As Shiftshedule_Employee In obj_shiftshedule.List_Shiftshedule_Employee
                        For Each obj_shiftworth As Shiftshedule_Worth In obj_shiftshedule_employee.List_Shiftshedule_Worth
                            prss_fill_preview_list_with_worth_color(obj_shiftworth, obj_shiftshedule_employee, date_from, date_to, dsgvo, new_lst_shiftshedule_preview)
                        Next
                    Next
                End If
                ' The shift group is set after all entries are merged, once per row, using the
                ' group valid at date_to. An employee with rows for several months gets the same
                ' group on each, because the lookup date does not change. For a range from 1 to 31
                ' March, each lookup uses 31 March.
                For Each obj_shift As cls_shiftshedule_preview_color In new_lst_shiftshedule_preview
                    ' The lookup uses the row's employee id and date_to, not the row's own month.
                    ' It is repeated for every row, even when several rows belong to the same
                    ' employee.
                    Dim shift_group As system_config.cls_values = staff.cls_employee_shiftshedulegroup.pusf_get_current_shiftshedulegroup(obj_shift.Id_employee, date_to)
                    ' When no group is found, the row keeps whatever group values it already had.
                    If shift_group IsNot Nothing Then
                        With shift_group
                            ' The group value's Id, Worth and Number_worth become the row's group
                            ' id, group name and group number respectively.
                            obj_shift.Employee_shiftshedule_group_id = .Id
                            obj_shift.Employee_shiftshedule_group_name = .Worth
                            obj_shift.Employee_shiftshedule_group_number = .Number_worth
                        End With
                    End If
                Next
                Return new_lst_shiftshedule_preview
            Catch ex As Exception
                ' Any failure, including one inside the per-entry helper or the group lookup,
                ' abandons the partly built list. The exception is passed on, and Throw ex
                ' restarts its stack trace at this line.
                Throw ex
            End Try
        End Function
    End Class
End Class
End Namespace
