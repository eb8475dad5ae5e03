' Holds data objects for a time-tracking preview: one class describes a single day of an
' employee's time recording, the other a month-wide shift schedule header. In the day class each
' minute count drives a paired display string. Its setter stores the number and at once recomputes
' the string through timetracking_functions.pusf_convert_minute_to_timestring, so callers only
' need to assign minutes. The header class carries a month and year, a date range, three lists of
' related preview objects and a block of per-day slots. Its month name is computed from Month on
' each read.
Namespace data
Partial Public Class timetracking
#Region "Classes"
    ''' <summary>
    ''' One row of a day preview. The minute fields back the numeric properties, and their setters
    ''' keep the matching *_timeformat auto-properties in step.
    ''' </summary>
    Public Class cls_timerecording_preview_day
        ''' <summary>
        ''' Backing fields for the five minute properties. They are written only through the setters
        ''' below, which is what keeps the formatted strings current.
        ''' </summary>
        Private _break_minutes As Integer
        Private _net_time_minute As Integer
        Private _target_time_minute As Integer
        Private _lzk_day_minute As Integer
        Private _lzk_month_minute As Integer

        Public Property ID_Employee As Guid
        Public Property [Date] As DateTime
        Public Property Day_name As String
        Public Property Type As String
        Public Property Start As String
        Public Property [End] As String
        ''' <summary>
        ''' Filled by the Break_minutes setter, which writes this property's implicit backing field.
        ''' Assigning it directly is allowed, but a later Break_minutes assignment overwrites it, so
        ''' set minutes last if both are assigned.
        ''' </summary>
        Public Property Break_timeformat As String
        Public Property Break_minutes As Integer
            Get
                Return _break_minutes
            End Get
            Set
                ' The number is stored first, then the string is derived from the same Value. For
                ' example, setting 45 stores 45 and puts the converter's text for 45 into
                ' Break_timeformat.
                _break_minutes = Value
                ' _break_timeformat is the implicit backing field of the Break_timeformat
                ' auto-property, since VB names are case-insensitive. No separate assignment of
                ' the string is needed.
                _break_timeformat = timetracking_functions.pusf_convert_minute_to_timestring(Value)
            End Set
        End Property
        Public Property Net_time_timeformat As String
        Public Property Net_time_minute As Integer
            Get
                Return _net_time_minute
            End Get
            Set
                ' Same pattern as Break_minutes. No range check is made, so zero or negative
                ' minutes are passed to the converter unchanged.
                _net_time_minute = Value
                _net_time_timeformat = timetracking_functions.pusf_convert_minute_to_timestring(Value)
            End Set
        End Property
        Public Property Target_time_timeformat As String
        Public Property Target_time_minute As Integer
            Get
                Return _target_time_minute
            End Get
            Set
                _target_time_minute = Value
                _target_time_timeformat = timetracking_functions.pusf_convert_minute_to_timestring(Value)
            End Set
        End Property
        Public Property Lzk_day_timeformat As String
        Public Property Lzk_day_minute As Integer
            Get
                Return _lzk_day_minute
            End Get
            Set
                ' Day-level and month-level Lzk values are stored independently; setting one does
                ' not touch the other.
                _lzk_day_minute = Value
                _lzk_day_timeformat = timetracking_functions.pusf_convert_minute_to_timestring(Value)
            End Set
        End Property
        Public Property Lzk_month_timeformat As String
        Public Property Lzk_month_minute As Integer
            Get
                Return _lzk_month_minute
            End Get
            Set
                _lzk_month_minute = Value
                _lzk_month_timeformat = timetracking_functions.pusf_convert_minute_to_timestring(Value)
            End Set
        End Property
    End Class

    Partial Public Class cls_shiftshedule_preview_header
        Private _month_name As String
        Private _id_employee As Guid

        ''' <summary>
        ''' Must lie in 1 to 13 before Month_name is read, because MonthName throws an
        ''' ArgumentException outside that range. The Integer default of 0 would throw.
        ''' </summary>
        Public Property Month As Integer
        Public Property Month_name As String
            Get
                ' Reads _month, the implicit backing field of Month, and returns the month name
                ' for the current culture. For example, Month = 3 gives that culture's name for
                ' March. A value assigned to Month_name is not consulted here.
                Return MonthName(_month)
            End Get
            Set(ByVal value As String)
                _month_name = value
            End Set
        End Property
        Public Property Year As Integer
        Public Property Date_from As Date
        Public Property Date_to As Date

        ''' <summary>
        ''' These lists start as Nothing, so callers must create them before adding items.
        ''' </summary>
        Public Property lst_shiftshedule_preview_header_date As List(Of cls_shiftshedule_preview_header_date)
        Public Property lst_shiftshedule_preview As List(Of cls_shiftshedule_preview)
        Public Property lst_shiftshedule_preview_color As List(Of cls_shiftshedule_preview_color)


        ''' <summary>
        ''' Each day slot groups a date with display text, a color string and a calendar-week
        ''' string. The properties are independent, and nothing here links dayN to Date_from or
        ''' Date_to.
        ''' </summary>
        Public Property day1 As Date
        Public Property day1_worth As String
        Public Property day1_color As String
        Public Property day1_calendarweek As String

        Public Property day2 As Date
        Public Property day2_worth As String
        Public Property day2_color As String
        Public Property day2_calendarweek As String

        Public Property day3 As Date
        Public Property day3_worth As String
        Public Property day3_color As String
        Public Property day3_calendarweek As String

        Public Property day4 As Date
        Public Property day4_worth As String
        Public Property day4_color As String
        Public Property day4_calendarweek As String

        Public Property day5 As Date
        Public Property day5_worth As String
        Public Property day5_color As String
        Public Property day5_calendarweek As String

        Public Property day6 As Date
        Public Property day6_worth As String
        Public Property day6_color As String
        Public Property day6_calendarweek As String

        Public Property day7 As Date
        Public Property day7_worth As String
        Public Property day7_color As String
        Public Property day7_calendarweek As String

        Public Property day8 As Date
        Public Property day8_worth As String
        Public Property day8_color As String
        Public Property day8_calendarweek As String

        Public Property day9 As Date
        Public Property day9_worth As String
        Public Property day9_color As String
        Public Property day9_calendarweek As String

        Public Property day10 As Date
        Public Property day10_worth As String
        Public Property day10_color As String
        Public Property day10_calendarweek As String

        Public Property day11 As Date
        Public Property day11_worth As String
        Public Property day11_color As String
        Public Property day11_calendarweek As String

        Public Property day12 As Date
        Public Property day12_worth As String
        Public Property day12_color As String
        Public Property day12_calendarweek As String

        Public Property day13 As Date
        Public Property day13_worth As String
        Public Property day13_color As String
        Public Property day13_calendarweek As String

        Public Property day14 As Date
        Public Property day14_worth As String
        Public Property day14_color As String
        Public Property day14_calendarweek As String

        Public Property day15 As Date
        Public Property day15_worth As String
        Public Property day15_color As String
        Public Property day15_calendarweek As String

        Public Property day16 As Date
        ''' <summary>
        ''' From day16_worth on, the slot data are private fields, so only code inside the class can
        ''' read or set them.
        ''' </summary>
        Private _day16_worth As String
        Private _day16_color As String
        Private _day16_calendarweek As String

        Private _day17 As Date
        Private _day17_worth As String
        Private _day17_color As String
        Private _day17_calendarweek As String

        Private _day18 As Date
        Private _day18_worth As String
        Private _day18_color As String
        Private _day18_calendarweek As String

        Private _day19 As Date
        Private _day19_worth As String
        Private _day19_color As String
        Private _day19_calendarweek As String

        Private _day20 As Date
        Private _day20_worth As String
        Private _day20_color As String
        Private _day20_calendarweek As String

        Private _day21 As Date
        Private _day21_worth As String
        Private _day21_color As String
        Private _day21_calendarweek As String

        Private _day22 As Date
        Private _day22_worth As String
        Private _day22_color As String
        Private _day22_calendarweek As String

        Private _day23 As Date
        Private _day23_worth As String
        Private _day23_color As String
        Private _day23_calendarweek As String

        Private _day24 As Date
        Private _day24_worth As String
        Private _day24_color As String
        Private _day24_calendarweek As String

        Private _day25 As Date
        Private _day25_worth As String
        Private _day25_color As String
        Private _day25_calendarweek As String

        Private _day26 As Date
        Private _day26_worth As String
        Private _day26_color As String
        Private _day26_calendarweek As String

        Private _day27 As Date
        Private _day27_worth As String
        Private _day27_color As String
        Private _day27_calendarweek As String

        Private _day28 As Date
        Private _day28_worth As String
        Private _day28_color As String
        Private _day28_calendarweek As String

        ''' <summary>
        ''' Only days 29 to 31 are nullable, so they can hold Nothing for "no date". Days 17 to 28,
        ''' as plain Date, default to DateTime.MinValue when never set.
        ''' </summary>
        Private _day29 As DateTime?
        Private _day29_worth As String
        Private _day29_color As String
        Private _day29_calendarweek As String

        Private _day30 As DateTime?
        Private _day30_worth As String
        Private _day30_color As String
        Private _day30_calendarweek As String

        Private _day31 As DateTime?
        Private _day31_worth As String
        Private _day31_color As String
        Private _day31_calendarweek As String

    End Class
#End Region

End Class
End Namespace
