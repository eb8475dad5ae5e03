' Builds the data behind a shift schedule preview: a per-employee row type with string slots for
' every day of a month, a header whose per-day properties are filled through reflection, and a
' small descriptor for a single date. The loader fills a Shiftshedule for a date range and hands
' each selected employee's worth entries to a fill helper that writes into one shared result list.
' It then looks up, for every resulting row, the employee's shift schedule group for the range's
' end date and copies it in when one is found. The header routine walks the same range day by day,
' picks the properties whose names carry that day's number, and writes a label, a colour, a
' calendar week or the date into them. Holidays for that routine are loaded once, before the walk
' starts.
Namespace data
Partial Public Class timetracking
#Region "Classes"
#Region "Shiftshedule"
    Partial Public Class cls_shiftshedule_preview_header

        ''' <summary>
        ''' Writes per-day values into the header object for each calendar day from date_from to
        ''' date_to, both inclusive, matching properties by the day of month in their names. The
        ''' object is changed in place through reflection, and the ByRef reference itself is never
        ''' reassigned. Only the day number is matched, so a range that crosses a month boundary
        ''' wraps around: for 30 Jan to 2 Feb the properties for days 30, 31, 1 and 2 are written.
        ''' In a range longer than a month, later dates overwrite earlier ones that share a day
        ''' number.
        ''' </summary>
        Private Shared Sub prss_create_date_header(ByVal date_from As Date, ByVal date_to As Date,
                                                   ByRef cls_date_header As cls_shiftshedule_preview_header,
                                                   ByVal cls_shiftshedule_config As Shiftshedule_Configuration)

            Try
                ' The running date keeps date_from's time of day, because AddDays only moves whole
                ' days.
                Dim _date As Date = date_from
                ' Properties are read once, from the runtime type of the passed object, so any
                ' public properties a subclass adds also take part in the name matching.
                Dim lst_prop_info_cls_date_header As System.Reflection.PropertyInfo() = cls_date_header.GetType.GetProperties()
                ' Reused across days; it is cleared at the start of each day so that only the
                ' current day's matches remain in it.
                Dim lst_prop_info_cls_date_day As New List(Of Reflection.PropertyInfo)
                ' Holidays for the whole range are fetched in one call, for the client and
                ' location of the current credentials and the Bayern state setting, and are then
                ' scanned in memory for each day instead of being queried per day.
                Dim lst_holidays As List(Of cls_regular_holiday) = cls_regular_holiday.pusf_get_holidays_for_daterange_from_db(system_config.pcls_credentials.id_client, system_config.pcls_credentials.id_location, date_from, date_to, cls_regular_holiday.Country_States.Bayern)

                ' The condition is inclusive, so date_to itself is processed. If date_to is
                ' earlier than date_from, the body never runs and nothing is written, but the
                ' holiday lookup above has already run.
                Do While _date <= date_to

                    lst_prop_info_cls_date_day.Clear()
                    ' This is a full reflection pass over every header property for each date, so
                    ' the cost grows with the number of days times the number of properties.
                    For Each prop As Reflection.PropertyInfo In lst_prop_info_cls_date_header
                        ' A property belongs to the current day when its name contains "day" plus
                        ' the day number and an underscore, or when it is exactly "day" plus the
                        ' number (it contains that text and has the same length). For day 1 the
                        ' underscore keeps names such as day11_… or day21_… out, because no
                        ' underscore follows the "day1" inside them. For day 3 a bare name like
                        ' day30 fails the length test (5 against 4). IndexOf here is
                        ' case-sensitive, so capitalised names such as Day_1 never match.
                        If prop.Name.IndexOf("day" & _date.Day & "_") > -1 OrElse
                        (prop.Name.IndexOf("day" & _date.Day) > -1 AndAlso prop.Name.Length = ("day" & _date.Day).Length) Then
                            lst_prop_info_cls_date_day.Add(prop)
                        End If
                    Next

                    ' Each matched property is routed by a keyword in its name, tested in a fixed
                    ' order: worth, then color, then calendarweek, and any other name receives the
                    ' Date itself. A name that contains two keywords takes the branch of the first
                    ' one in that order.
                    For Each prop_day In lst_prop_info_cls_date_day

                        If prop_day.Name.IndexOf("worth") > -1 Then
                            ' For 5 March this gives the current culture's abbreviated weekday, a
                            ' space and "05.03."; only the weekday part varies with culture.
                            ' SetValue does no type conversion, so the receiving property must
                            ' accept a String.
                            prop_day.SetValue(cls_date_header, _date.ToString("ddd dd.MM."))
                        ElseIf prop_day.Name.IndexOf("color") > -1 Then
                            ' Only the first holiday that matches is applied, because Exit For
                            ' ends the scan; duplicate holiday entries for one date therefore
                            ' change nothing.
                            For Each c In lst_holidays
                                ' This is plain equality against the running date, which carries
                                ' date_from's time of day.
                                If _date = c.Holiday_date Then
                                    prop_day.SetValue(cls_date_header, cls_shiftshedule_config.HtmlColorHoliday)
                                    Exit For
                                End If
                            Next
                            ' This runs after the holiday check, so a holiday that falls on a
                            ' weekend ends up with the weekend colour. Saturday takes
                            ' HtmlColorSaturday and Sunday HtmlColorSunday. On a weekday that is
                            ' not a holiday, the colour property is not written at all and keeps
                            ' its previous value.
                            Select Case _date.DayOfWeek
                                Case DayOfWeek.Sunday
                                    prop_day.SetValue(cls_date_header, cls_shiftshedule_config.HtmlColorSunday)
                                Case DayOfWeek.Saturday
                                    prop_day.SetValue(cls_date_header, cls_shiftshedule_config.HtmlColorSaturday)
                            End Select
                        ElseIf prop_day.Name.IndexOf("calendarweek") > -1 Then
                            ' The week number is written as text, so the target property must
                            ' accept a String; SetValue throws an ArgumentException on a type
                            ' mismatch.
                            prop_day.SetValue(cls_date_header, timetracking_functions.pusf_GetWeekNumber(_date).ToString)
                        Else
                            ' Fallback for any other matched name, such as a bare day name: the
                            ' raw Date is stored, so such a property must accept a Date or Object,
                            ' or SetValue throws.
                            prop_day.SetValue(cls_date_header, _date)
                        End If
                    Next
                    ' Advancing one day per pass guarantees that the loop ends once the running
                    ' date passes date_to.
                    _date = _date.AddDays(1)
                Loop

            Catch ex As Exception
                ' Failures go to the caller unchanged in type; because this is Throw ex and not a
                ' bare Throw, the reported stack trace starts here rather than at the original
                ' failure point.
                Throw ex
            End Try
        End Sub
    End Class
#End Region
#End Region
End Class

Partial Public Class timetracking
#Region "Shiftshedule_preview"

    ''' <summary>
    ''' Describes one date in several text forms, all computed once in the constructor. The setters
    ''' let callers replace any of them independently, so afterwards the text values can disagree
    ''' with Date.
    ''' </summary>
    Public Class cls_shiftshedule_preview_header_date
        Private _date As Date
        Public Property [Date]() As Date
            Get
                Return _date
            End Get
            Set(ByVal value As Date)
                _date = value
            End Set
        End Property

        ''' <summary>
        ''' Holds the date in the current culture's long date pattern, which includes more than the
        ''' weekday.
        ''' </summary>
        Private _dayname As String
        Public Property Dayname() As String
            Get
                Return _dayname
            End Get
            Set(ByVal value As String)
                _dayname = value
            End Set
        End Property

        ''' <summary>
        ''' Holds the two-digit day of month, for example "07" for the 7th.
        ''' </summary>
        Private _dayname_short As String
        Public Property Dayname_short() As String
            Get
                Return _dayname_short
            End Get
            Set(ByVal value As String)
                _dayname_short = value
            End Set
        End Property

        ''' <summary>
        ''' Holds the result of timetracking_functions.pusf_GetWeekNumber as text.
        ''' </summary>
        Private _dayname_kw As String
        Public Property Dayname_kw() As String
            Get
                Return _dayname_kw
            End Get
            Set(ByVal value As String)
                _dayname_kw = value
            End Set
        End Property

        ''' <summary>
        ''' Derives all four values from the single argument. The parameter shadows the field of the
        ''' same name, which is why the field is reached through Me. Both ToString calls use the
        ''' current culture, so Dayname reads differently under German and English settings.
        ''' </summary>
        Public Sub New(ByVal _date As Date)
            Try
                Me._date = _date
                Me._dayname = _date.ToString("D")
                Me._dayname_short = _date.ToString("dd")
                Me._dayname_kw = CStr(timetracking_functions.pusf_GetWeekNumber(_date))
            Catch ex As Exception
                ' Passes any failure from formatting or the week calculation to the caller.
                Throw ex
            End Try
        End Sub
    End Class


    Partial Public Class cls_shiftshedule_preview
        Inherits ixledor.database.cls_functions

#Region "Properties"
        ''' <summary>
        ''' The group lookup at the end of pusf_load_shiftshedule_preview reads this value for each
        ''' row.
        ''' </summary>
        Private _id_employee As Guid
        Public Property Id_employee() As Guid
            Get
                Return _id_employee
            End Get
            Set(ByVal value As Guid)
                _id_employee = value
            End Set
        End Property

        Private _employee_number As Integer
        Public Property Employee_number() As Integer
            Get
                Return _employee_number
            End Get
            Set(ByVal value As Integer)
                _employee_number = value
            End Set
        End Property

        Private _employee_name As String
        Public Property Employee_name() As String
            Get
                Return _employee_name
            End Get
            Set(ByVal value As String)
                _employee_name = value
            End Set
        End Property

        ''' <summary>
        ''' This field and the group number and group id below are written only by
        ''' pusf_load_shiftshedule_preview, and only when a group is found for the employee at
        ''' date_to.
        ''' </summary>
        Private _employee_shiftshedule_group_name As String
        Public Property Employee_shiftshedule_group_name() As String
            Get
                Return _employee_shiftshedule_group_name
            End Get
            Set(ByVal value As String)
                _employee_shiftshedule_group_name = value
            End Set
        End Property

        Private _employee_shiftshedule_group_number As Integer
        Public Property Employee_shiftshedule_group_number() As Integer
            Get
                Return _employee_shiftshedule_group_number
            End Get
            Set(ByVal value As Integer)
                _employee_shiftshedule_group_number = value
            End Set
        End Property

        Private _employee_shiftshedule_group_id As Guid
        Public Property Employee_shiftshedule_group_id() As Guid
            Get
                Return _employee_shiftshedule_group_id
            End Get
            Set(ByVal value As Guid)
                _employee_shiftshedule_group_id = value
            End Set
        End Property

        Private _month As Integer
        Public Property Month() As Integer
            Get
                Return _month
            End Get
            Set(ByVal value As Integer)
                _month = value
            End Set
        End Property

        Private _year As Integer
        Public Property Year() As Integer
            Get
                Return _year
            End Get
            Set(ByVal value As Integer)
                _year = value
            End Set
        End Property

        ''' <summary>
        ''' Holiday amounts are Decimal, so they can hold fractional values such as 2.5.
        ''' </summary>
        Private _holidayclaim As Decimal
        Public Property Holidayclaim() As Decimal
            Get
                Return _holidayclaim
            End Get
            Set(ByVal value As Decimal)
                _holidayclaim = value
            End Set
        End Property

        Private _used_holiday As Decimal
        Public Property Used_holiday() As Decimal
            Get
                Return _used_holiday
            End Get
            Set(ByVal value As Decimal)
                _used_holiday = value
            End Set
        End Property

        Private _holidayrest_year As Decimal
        Public Property Holidayrest_year() As Decimal
            Get
                Return _holidayrest_year
            End Get
            Set(ByVal value As Decimal)
                _holidayrest_year = value
            End Set
        End Property

        Private _used_holiday_month As Decimal
        Public Property Used_holiday_month() As Decimal
            Get
                Return _used_holiday_month
            End Get
            Set(ByVal value As Decimal)
                _used_holiday_month = value
            End Set
        End Property

        'Day_x
        Private _day_1 As String
        ''' <summary>
        ''' Each day of the month has three String slots, Day_N, Day_N_color and Day_N_kw, numbered
        ''' 1 to 31, so one row covers a whole month. All 31 sets exist in every row, whatever the
        ''' length of the month.
        ''' </summary>
        Public Property Day_1() As String
            Get
                Return _day_1
            End Get
            Set(ByVal value As String)
                _day_1 = value
            End Set
        End Property
        Private _day_1_color As String
        Public Property Day_1_color() As String
            Get
                Return _day_1_color
            End Get
            Set(ByVal value As String)
                _day_1_color = value
            End Set
        End Property

        Private _day_1_kw As String
        Public Property Day_1_kw() As String
            Get
                Return _day_1_kw
            End Get
            Set(ByVal value As String)
                _day_1_kw = value
            End Set
        End Property

        Private _day_2 As String
        Public Property Day_2() As String
            Get
                Return _day_2
            End Get
            Set(ByVal value As String)
                _day_2 = value
            End Set
        End Property

        Private _day_2_kw As String
        Public Property Day_2_kw() As String
            Get
                Return _day_2_kw
            End Get
            Set(ByVal value As String)
                _day_2_kw = value
            End Set
        End Property

        Private _day_2_color As String
        Public Property Day_2_color() As String
            Get
                Return _day_2_color
            End Get
            Set(ByVal value As String)
                _day_2_color = value
            End Set
        End Property

        Private _day_3 As String
        Public Property Day_3() As String
            Get
                Return _day_3
            End Get
            Set(ByVal value As String)
                _day_3 = value
            End Set
        End Property
        Private _day_3_color As String
        Public Property Day_3_color() As String
            Get
                Return _day_3_color
            End Get
            Set(ByVal value As String)
                _day_3_color = value
            End Set
        End Property

        Private _day_3_kw As String
        Public Property Day_3_kw() As String
            Get
                Return _day_3_kw
            End Get
            Set(ByVal value As String)
                _day_3_kw = value
            End Set
        End Property

        Private _day_4 As String
        Public Property Day_4() As String
            Get
                Return _day_4
            End Get
            Set(ByVal value As String)
                _day_4 = value
            End Set
        End Property
        Private _day_4_color As String
        Public Property Day_4_color() As String
            Get
                Return _day_4_color
            End Get
            Set(ByVal value As String)
                _day_4_color = value
            End Set
        End Property

        Private _day_4_kw As String
        Public Property Day_4_kw() As String
            Get
                Return _day_4_kw
            End Get
            Set(ByVal value As String)
                _day_4_kw = value
            End Set
        End Property

        Private _day_5 As String
        Public Property Day_5() As String
            Get
                Return _day_5
            End Get
            Set(ByVal value As String)
                _day_5 = value
            End Set
        End Property
        Private _day_5_color As String
        Public Property Day_5_color() As String
            Get
                Return _day_5_color
            End Get
            Set(ByVal value As String)
                _day_5_color = value
            End Set
        End Property

        Private _day_5_kw As String
        Public Property Day_5_kw() As String
            Get
                Return _day_5_kw
            End Get
            Set(ByVal value As String)
                _day_5_kw = value
            End Set
        End Property

        Private _day_6 As String
        Public Property Day_6() As String
            Get
                Return _day_6
            End Get
            Set(ByVal value As String)
                _day_6 = value
            End Set
        End Property
        Private _day_6_color As String
        Public Property Day_6_color() As String
            Get
                Return _day_6_color
            End Get
            Set(ByVal value As String)
                _day_6_color = value
            End Set
        End Property

        Private _day_6_kw As String
        Public Property Day_6_kw() As String
            Get
                Return _day_6_kw
            End Get
            Set(ByVal value As String)
                _day_6_kw = value
            End Set
        End Property

        Private _day_7 As String
        Public Property Day_7() As String
            Get
                Return _day_7
            End Get
            Set(ByVal value As String)
                _day_7 = value
            End Set
        End Property
        Private _day_7_color As String
        Public Property Day_7_color() As String
            Get
                Return _day_7_color
            End Get
            Set(ByVal value As String)
                _day_7_color = value
            End Set
        End Property

        Private _day_7_kw As String
        Public Property Day_7_kw() As String
            Get
                Return _day_7_kw
            End Get
            Set(ByVal value As String)
                _day_7_kw = value
            End Set
        End Property

        Private _day_8 As String
        Public Property Day_8() As String
            Get
                Return _day_8
            End Get
            Set(ByVal value As String)
                _day_8 = value
            End Set
        End Property
        Private _day_8_color As String
        Public Property Day_8_color() As String
            Get
                Return _day_8_color
            End Get
            Set(ByVal value As String)
                _day_8_color = value
            End Set
        End Property

        Private _day_8_kw As String
        Public Property Day_8_kw() As String
            Get
                Return _day_8_kw
            End Get
            Set(ByVal value As String)
                _day_8_kw = value
            End Set
        End Property

        Private _day_9 As String
        Public Property Day_9() As String
            Get
                Return _day_9
            End Get
            Set(ByVal value As String)
                _day_9 = value
            End Set
        End Property
        Private _day_9_color As String
        Public Property Day_9_color() As String
            Get
                Return _day_9_color
            End Get
            Set(ByVal value As String)
                _day_9_color = value
            End Set
        End Property

        Private _day_9_kw As String
        Public Property Day_9_kw() As String
            Get
                Return _day_9_kw
            End Get
            Set(ByVal value As String)
                _day_9_kw = value
            End Set
        End Property

        Private _day_10 As String
        Public Property Day_10() As String
            Get
                Return _day_10
            End Get
            Set(ByVal value As String)
                _day_10 = value
            End Set
        End Property
        Private _day_10_color As String
        Public Property Day_10_color() As String
            Get
                Return _day_10_color
            End Get
            Set(ByVal value As String)
                _day_10_color = value
            End Set
        End Property

        Private _day_10_kw As String
        Public Property Day_10_kw() As String
            Get
                Return _day_10_kw
            End Get
            Set(ByVal value As String)
                _day_10_kw = value
            End Set
        End Property

        Private _day_11 As String
        Public Property Day_11() As String
            Get
                Return _day_11
            End Get
            Set(ByVal value As String)
                _day_11 = value
            End Set
        End Property
        Private _day_11_color As String
        Public Property Day_11_color() As String
            Get
                Return _day_11_color
            End Get
            Set(ByVal value As String)
                _day_11_color = value
            End Set
        End Property

        Private _day_11_kw As String
        Public Property Day_11_kw() As String
            Get
                Return _day_11_kw
            End Get
            Set(ByVal value As String)
                _day_11_kw = value
            End Set
        End Property

        Private _day_12 As String
        Public Property Day_12() As String
            Get
                Return _day_12
            End Get
            Set(ByVal value As String)
                _day_12 = value
            End Set
        End Property
        Private _day_12_color As String
        Public Property Day_12_color() As String
            Get
                Return _day_12_color
            End Get
            Set(ByVal value As String)
                _day_12_color = value
            End Set
        End Property

        Private _day_12_kw As String
        Public Property Day_12_kw() As String
            Get
                Return _day_12_kw
            End Get
            Set(ByVal value As String)
                _day_12_kw = value
            End Set
        End Property

        Private _day_13 As String
        Public Property Day_13() As String
            Get
                Return _day_13
            End Get
            Set(ByVal value As String)
                _day_13 = value
            End Set
        End Property
        Private _day_13_color As String
        Public Property Day_13_color() As String
            Get
                Return _day_13_color
            End Get
            Set(ByVal value As String)
                _day_13_color = value
            End Set
        End Property

        Private _day_13_kw As String
        Public Property Day_13_kw() As String
            Get
                Return _day_13_kw
            End Get
            Set(ByVal value As String)
                _day_13_kw = value
            End Set
        End Property

        Private _day_14 As String
        Public Property Day_14() As String
            Get
                Return _day_14
            End Get
            Set(ByVal value As String)
                _day_14 = value
            End Set
        End Property
        Private _day_14_color As String
        Public Property Day_14_color() As String
            Get
                Return _day_14_color
            End Get
            Set(ByVal value As String)
                _day_14_color = value
            End Set
        End Property

        Private _day_14_kw As String
        Public Property Day_14_kw() As String
            Get
                Return _day_14_kw
            End Get
            Set(ByVal value As String)
                _day_14_kw = value
            End Set
        End Property

        Private _day_15 As String
        Public Property Day_15() As String
            Get
                Return _day_15
            End Get
            Set(ByVal value As String)
                _day_15 = value
            End Set
        End Property
        Private _day_15_color As String
        Public Property Day_15_color() As String
            Get
                Return _day_15_color
            End Get
            Set(ByVal value As String)
                _day_15_color = value
            End Set
        End Property

        Private _day_15_kw As String
        Public Property Day_15_kw() As String
            Get
                Return _day_15_kw
            End Get
            Set(ByVal value As String)
                _day_15_kw = value
            End Set
        End Property

        Private _day_16 As String
        Public Property Day_16() As String
            Get
                Return _day_16
            End Get
            Set(ByVal value As String)
                _day_16 = value
            End Set
        End Property
        Private _day_16_color As String
        Public Property Day_16_color() As String
            Get
                Return _day_16_color
            End Get
            Set(ByVal value As String)
                _day_16_color = value
            End Set
        End Property

        Private _day_16_kw As String
        Public Property Day_16_kw() As String
            Get
                Return _day_16_kw
            End Get
            Set(ByVal value As String)
                _day_16_kw = value
            End Set
        End Property

        Private _day_17 As String
        Public Property Day_17() As String
            Get
                Return _day_17
            End Get
            Set(ByVal value As String)
                _day_17 = value
            End Set
        End Property
        Private _day_17_color As String
        Public Property Day_17_color() As String
            Get
                Return _day_17_color
            End Get
            Set(ByVal value As String)
                _day_17_color = value
            End Set
        End Property

        Private _day_17_kw As String
        Public Property Day_17_kw() As String
            Get
                Return _day_17_kw
            End Get
            Set(ByVal value As String)
                _day_17_kw = value
            End Set
        End Property

        Private _day_18 As String
        Public Property Day_18() As String
            Get
                Return _day_18
            End Get
            Set(ByVal value As String)
                _day_18 = value
            End Set
        End Property
        Private _day_18_color As String
        Public Property Day_18_color() As String
            Get
                Return _day_18_color
            End Get
            Set(ByVal value As String)
                _day_18_color = value
            End Set
        End Property

        Private _day_18_kw As String
        Public Property Day_18_kw() As String
            Get
                Return _day_18_kw
            End Get
            Set(ByVal value As String)
                _day_18_kw = value
            End Set
        End Property

        Private _day_19 As String
        Public Property Day_19() As String
            Get
                Return _day_19
            End Get
            Set(ByVal value As String)
                _day_19 = value
            End Set
        End Property
        Private _day_19_color As String
        Public Property Day_19_color() As String
            Get
                Return _day_19_color
            End Get
            Set(ByVal value As String)
                _day_19_color = value
            End Set
        End Property

        Private _day_19_kw As String
        Public Property Day_19_kw() As String
            Get
                Return _day_19_kw
            End Get
            Set(ByVal value As String)
                _day_19_kw = value
            End Set
        End Property

        Private _day_20 As String
        Public Property Day_20() As String
            Get
                Return _day_20
            End Get
            Set(ByVal value As String)
                _day_20 = value
            End Set
        End Property
        Private _day_20_color As String
        Public Property Day_20_color() As String
            Get
                Return _day_20_color
            End Get
            Set(ByVal value As String)
                _day_20_color = value
            End Set
        End Property

        Private _day_20_kw As String
        Public Property Day_20_kw() As String
            Get
                Return _day_20_kw
            End Get
            Set(ByVal value As String)
                _day_20_kw = value
            End Set
        End Property

        Private _day_21 As String
        Public Property Day_21() As String
            Get
                Return _day_21
            End Get
            Set(ByVal value As String)
                _day_21 = value
            End Set
        End Property
        Private _day_21_color As String
        Public Property Day_21_color() As String
            Get
                Return _day_21_color
            End Get
            Set(ByVal value As String)
                _day_21_color = value
            End Set
        End Property

        Private _day_21_kw As String
        Public Property Day_21_kw() As String
            Get
                Return _day_21_kw
            End Get
            Set(ByVal value As String)
                _day_21_kw = value
            End Set
        End Property

        Private _day_22 As String
        Public Property Day_22() As String
            Get
                Return _day_22
            End Get
            Set(ByVal value As String)
                _day_22 = value
            End Set
        End Property
        Private _day_22_color As String
        Public Property Day_22_color() As String
            Get
                Return _day_22_color
            End Get
            Set(ByVal value As String)
                _day_22_color = value
            End Set
        End Property

        Private _day_22_kw As String
        Public Property Day_22_kw() As String
            Get
                Return _day_22_kw
            End Get
            Set(ByVal value As String)
                _day_22_kw = value
            End Set
        End Property

        Private _day_23 As String
        Public Property Day_23() As String
            Get
                Return _day_23
            End Get
            Set(ByVal value As String)
                _day_23 = value
            End Set
        End Property
        Private _day_23_color As String
        Public Property Day_23_color() As String
            Get
                Return _day_23_color
            End Get
            Set(ByVal value As String)
                _day_23_color = value
            End Set
        End Property

        Private _day_23_kw As String
        Public Property Day_23_kw() As String
            Get
                Return _day_23_kw
            End Get
            Set(ByVal value As String)
                _day_23_kw = value
            End Set
        End Property

        Private _day_24 As String
        Public Property Day_24() As String
            Get
                Return _day_24
            End Get
            Set(ByVal value As String)
                _day_24 = value
            End Set
        End Property
        Private _day_24_color As String
        Public Property Day_24_color() As String
            Get
                Return _day_24_color
            End Get
            Set(ByVal value As String)
                _day_24_color = value
            End Set
        End Property

        Private _day_24_kw As String
        Public Property Day_24_kw() As String
            Get
                Return _day_24_kw
            End Get
            Set(ByVal value As String)
                _day_24_kw = value
            End Set
        End Property

        Private _day_25 As String
        Public Property Day_25() As String
            Get
                Return _day_25
            End Get
            Set(ByVal value As String)
                _day_25 = value
            End Set
        End Property
        Private _day_25_color As String
        Public Property Day_25_color() As String
            Get
                Return _day_25_color
            End Get
            Set(ByVal value As String)
                _day_25_color = value
            End Set
        End Property

        Private _day_25_kw As String
        Public Property Day_25_kw() As String
            Get
                Return _day_25_kw
            End Get
            Set(ByVal value As String)
                _day_25_kw = value
            End Set
        End Property

        Private _day_26 As String
        Public Property Day_26() As String
            Get
                Return _day_26
            End Get
            Set(ByVal value As String)
                _day_26 = value
            End Set
        End Property
        Private _day_26_color As String
        Public Property Day_26_color() As String
            Get
                Return _day_26_color
            End Get
            Set(ByVal value As String)
                _day_26_color = value
            End Set
        End Property

        Private _day_26_kw As String
        Public Property Day_26_kw() As String
            Get
                Return _day_26_kw
            End Get
            Set(ByVal value As String)
                _day_26_kw = value
            End Set
        End Property

        Private _day_27 As String
        Public Property Day_27() As String
            Get
                Return _day_27
            End Get
            Set(ByVal value As String)
                _day_27 = value
            End Set
        End Property
        Private _day_27_color As String
        Public Property Day_27_color() As String
            Get
                Return _day_27_color
            End Get
            Set(ByVal value As String)
                _day_27_color = value
            End Set
        End Property

        Private _day_27_kw As String
        Public Property Day_27_kw() As String
            Get
                Return _day_27_kw
            End Get
            Set(ByVal value As String)
                _day_27_kw = value
            End Set
        End Property

        Private _day_28 As String
        Public Property Day_28() As String
            Get
                Return _day_28
            End Get
            Set(ByVal value As String)
                _day_28 = value
            End Set
        End Property

        Private _day_28_color As String
        Public Property Day_28_color() As String
            Get
                Return _day_28_color
            End Get
            Set(ByVal value As String)
                _day_28_color = value
            End Set
        End Property

        Private _day_28_kw As String
        Public Property Day_28_kw() As String
            Get
                Return _day_28_kw
            End Get
            Set(ByVal value As String)
                _day_28_kw = value
            End Set
        End Property

        Private _day_29 As String
        Public Property Day_29() As String
            Get
                Return _day_29
            End Get
            Set(ByVal value As String)
                _day_29 = value
            End Set
        End Property

        Private _day_29_color As String
        Public Property Day_29_color() As String
            Get
                Return _day_29_color
            End Get
            Set(ByVal value As String)
                _day_29_color = value
            End Set
        End Property

        Private _day_29_kw As String
        Public Property Day_29_kw() As String
            Get
                Return _day_29_kw
            End Get
            Set(ByVal value As String)
                _day_29_kw = value
            End Set
        End Property

        Private _day_30 As String
        Public Property Day_30() As String
            Get
                Return _day_30
            End Get
            Set(ByVal value As String)
                _day_30 = value
            End Set
        End Property

        Private _day_30_color As String
        Public Property Day_30_color() As String
            Get
                Return _day_30_color
            End Get
            Set(ByVal value As String)
                _day_30_color = value
            End Set
        End Property

        Private _day_30_kw As String
        Public Property Day_30_kw() As String
            Get
                Return _day_30_kw
            End Get
            Set(ByVal value As String)
                _day_30_kw = value
            End Set
        End Property

        Private _day_31 As String
        Public Property Day_31() As String
            Get
                Return _day_31
            End Get
            Set(ByVal value As String)
                _day_31 = value
            End Set
        End Property

        Private _day_31_color As String
        Public Property Day_31_color() As String
            Get
                Return _day_31_color
            End Get
            Set(ByVal value As String)
                _day_31_color = value
            End Set
        End Property

        Private _day_31_kw As String
        Public Property Day_31_kw() As String
            Get
                Return _day_31_kw
            End Get
            Set(ByVal value As String)
                _day_31_kw = value
            End Set
        End Property

#End Region

        ''' <summary>
        ''' Builds preview rows for the date range by filling a Shiftshedule and passing each worth
        ''' entry of each selected employee to prss_fill_preview_list_with_worth, together with the
        ''' shared result list. Passing Nothing for lst_id_employee selects every employee; an empty
        ''' list selects none and returns an empty list. Once the rows exist, each one gets its
        ''' shift schedule group for date_to.
        ''' </summary>
        Public Shared Function pusf_load_shiftshedule_preview(date_from As Date, date_to As Date,
                                                              Optional lst_id_employee As List(Of Guid) = Nothing) As List(Of cls_shiftshedule_preview)
            Try
                Dim lst_ssp As New List(Of cls_shiftshedule_preview)

                ' A fresh Shiftshedule is filled for exactly this range, with Nothing passed as
                ' the third argument, so nothing is reused between calls.
                Dim cls_shiftshedule As New timetracking.Shiftshedule()
                cls_shiftshedule.pus_Fill(date_from, date_to, Nothing)

                ' In the filter path the outer loop runs over employees, so rows come out in the
                ' Shiftshedule's employee order, not in the order of lst_id_employee. If an id
                ' appears twice in the list, that employee's worth entries go through the fill
                ' helper twice.
                If lst_id_employee IsNot Nothing Then
                    For Each emp In cls_shiftshedule.List_Shiftshedule_Employee
                        ' This is a nested scan, so the work grows with the number of employees
                        ' times the number of ids. Ids that match no employee are skipped without
                        ' notice.
                        For Each f As Guid In lst_id_employee
                            If f = emp.id Then
                                For Each w In emp.List_Shiftshedule_Worth
                                    ' The helper receives the range and the shared list, so what
                                    ' is added to lst_ssp, and where, is decided inside it.
                                    prss_fill_preview_list_with_worth(w, emp, date_from, date_to,
                                                                      lst_ssp)
                                Next
                            End If
                        Next
                    Next
                Else
                    ' No filter: every employee, and every worth entry of each employee, goes
                    ' through the helper.
                    For Each emp In cls_shiftshedule.List_Shiftshedule_Employee
                        For Each w In emp.List_Shiftshedule_Worth
                            prss_fill_preview_list_with_worth(w, emp, date_from, date_to,
                                                              lst_ssp)
                        Next
                    Next
                End If

                ' This runs only after all rows are filled, so it covers rows from either path.
                ' The lookup is keyed on date_to, so if an employee changes group within the
                ' range, the row shows the group returned for the end date. Several rows for one
                ' employee each repeat the same lookup.
                For Each cls In lst_ssp
                    Dim cls_shiftshedulegroup = staff.cls_employee_shiftshedulegroup.pusf_get_current_shiftshedulegroup(cls.Id_employee, date_to)
                    ' When no group comes back, the three group fields keep whatever values they
                    ' already held (Guid.Empty, Nothing and 0 unless the fill helper set them).
                    If cls_shiftshedulegroup IsNot Nothing Then
                        With cls_shiftshedulegroup
                            cls.Employee_shiftshedule_group_id = .Id
                            ' The group's Worth becomes the displayed group name, and its
                            ' Number_worth becomes the group number.
                            cls.Employee_shiftshedule_group_name = .Worth
                            cls.Employee_shiftshedule_group_number = .Number_worth
                        End With
                    End If
                Next

                Return lst_ssp

            Catch ex As Exception
                ' Any failure in filling, the helper or the group lookup is passed to the caller,
                ' and no partial list is returned.
                Throw ex
            End Try
        End Function

    End Class
#End Region
End Class
End Namespace
