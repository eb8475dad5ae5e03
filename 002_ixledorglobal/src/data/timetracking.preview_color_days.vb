' Builds shift-schedule preview rows, one per employee and calendar month. For each schedule entry
' it fills the day slot matching the entry's date with the entry's text, color, week number and
' the color's red, green and blue parts. The fill method looks up the row in a list that the
' caller passes in and keeps between calls. The first time an employee and month appear, it
' creates a row with employee details and holiday figures and appends it, so calling it once per
' schedule entry builds up the whole list. ConvertToRbg turns the stored hex color text into the
' numeric parts kept for spreadsheet output. The same partial class also holds
' Timebooking_Listing_Position, a row of fields for a time-booking listing whose target-hours text
' is always rebuilt from its decimal value on read.
Imports ixledor.Global.data
Imports System.Drawing.Imaging
Imports Independentsoft
Imports System.Math
Imports system.Threading
Imports VB = Microsoft.VisualBasic
Imports combit.ListLabel28

Namespace data
Partial Public Class timetracking


#Region "shiftshedule_preview"
    Partial Class cls_shiftshedule_preview_color
        Inherits cls_shiftshedule_preview

        ''' <summary>
        ''' Adds one schedule entry to lst_shiftshedule_preview: finds or creates the row for the
        ''' entry's employee and month, then writes the entry's text and color into the slot for its
        ''' day of the month. Two calls for the same employee and day overwrite each other, so the
        ''' last call wins. date_from and date_to are used only for the holiday figures of a newly
        ''' created row, and dsgvo picks which value text is shown. The list is changed in place;
        ''' the method only appends to it and never replaces it.
        ''' </summary>
        Private Shared Sub prss_fill_preview_list_with_worth_color(ByVal shiftworth As Shiftshedule_Worth, ByVal employee As Shiftshedule_Employee, ByVal date_from As DateTime, ByVal date_to As DateTime, ByVal dsgvo As Boolean, ByRef lst_shiftshedule_preview As List(Of cls_shiftshedule_preview_color))
            Try
                ' Stays Nothing when no existing row matches, which is the signal below to create
                ' one.
                Dim preview As cls_shiftshedule_preview_color = Nothing

                ' Linear search. A row is keyed by employee id together with the month and year of
                ' the entry's date, so the same employee gets a separate row for each month. The
                ' first match is taken, so any duplicate row further down the list is never
                ' filled.
                For Each entry As cls_shiftshedule_preview_color In lst_shiftshedule_preview
                    If entry.Id_employee = shiftworth.Id_employee Then
                        If entry.Month = shiftworth.Date.Month AndAlso entry.Year = shiftworth.Date.Year Then
                            preview = entry
                            Exit For
                        End If
                    End If
                Next
                ' First entry for this employee and month: create the row, fill the fields that do
                ' not depend on the day, and append it so that later calls find it.
                If preview Is Nothing Then
                    preview = New cls_shiftshedule_preview_color
                    With preview
                        ' Id, month and year set here form the key the search above matches on;
                        ' changing them after the row is added would make later entries create a
                        ' second row.
                        .Id_employee = shiftworth.Id_employee
                        .Month = shiftworth.Date.Month
                        .Year = shiftworth.Date.Year
                        .Employee_number = employee.Number
                        ' Display name is built as surname, comma, space, first name; for example
                        ' Name N and Firstname F give "N, F".
                        .Employee_name = employee.Name & ", " & employee.Firstname
                        ' Copied once when the row is created; later calls for the same row do not
                        ' refresh any of these employee fields.
                        .Employee_shiftshedule_group_id = employee.id_shiftshedule_group
                        'Holiday claim und holiday rest
                        .Holidayclaim = pusf_get_holidayclaim(date_from.Year, .Id_employee)
                        ' Builds the first day of date_from's month as day.month.year text and
                        ' converts it implicitly to Date, so the current culture must accept that
                        ' order. For a date_from in March this gives the first of March of the
                        ' same year.
                        Dim shiftshedule_date_from As Date = "01." & date_from.Month & "." & date_from.Year
                        ' Last day of the same year; with the line above this spans from the start
                        ' of date_from's month to year end.
                        Dim shiftshedule_date_to As Date = "31.12." & shiftshedule_date_from.Year
                        ' Vacation counted from the start of date_from's month through year end,
                        ' so days taken earlier in that year are not part of this figure.
                        .Used_holiday = pusf_get_vacacion_count(shiftshedule_date_from, shiftshedule_date_to, .Id_employee)
                        ' Remaining holiday is requested up to year end of date_from's year,
                        ' passed as day.month.year text rather than as a Date.
                        .Holidayrest_year = pusf_get_current_holiday_to_enddate(.Id_employee, ("31.12." & date_from.Year))
                        'Vacation count for shiftplan month
                        .Used_holiday_month = pusf_get_vacacion_count(date_from, date_to, .Id_employee)
                    End With
                    ' Appended only after every header field is set. The month vacation count just
                    ' above uses the exact date_from to date_to range, not the calendar month of
                    ' the row.
                    lst_shiftshedule_preview.Add(preview)
                End If
                ' Resolves the entry's Value_GUID into its list of values from system_config; each
                ' value carries two display texts and a color.
                Dim shiftworth_lst As List(Of system_config.cls_values) = pusf_get_shiftshedule_worth_from_idString(shiftworth.Value_GUID, False)
                ' Both start empty, so when the lookup returns Nothing the day slot is still
                ' written, with empty text and empty color.
                Dim entry_to_preview As String = ""
                Dim preview_day_color As String = ""
                ' A Nothing result skips both the loop and the trim; an empty list leaves the same
                ' empty text and color.
                If shiftworth_lst IsNot Nothing Then
                    For Each shift_oject_year In shiftworth_lst
                        ' dsgvo False shows Worth and True shows Worth2; every value is followed
                        ' by the separator.
                        If dsgvo = False Then
                            entry_to_preview = entry_to_preview & shift_oject_year.Worth & seperator
                        Else
                            entry_to_preview = entry_to_preview & shift_oject_year.Worth2 & seperator
                        End If

                        ' Overwritten on each value, so with several values only the color of the
                        ' last one in the list is kept for the day.
                        preview_day_color = shift_oject_year.Color
                    Next
                    ' Strips separator characters from both ends, which removes the one appended
                    ' after the last value. For example, values A and B give A, separator, B,
                    ' separator before this line and A, separator, B after it.
                    entry_to_preview = entry_to_preview.Trim(seperator)
                End If
                ' Runs for both new and found rows, so every call fills exactly one day slot and
                ' reapplies the end-of-month marking below.
                With preview
                    ' Day of month 1 to 31 selects which slot group is written. Every case sets
                    ' the same fields: text, color, week number and three color parts. Slots for
                    ' other days keep what earlier calls wrote.
                    Select Case shiftworth.Date.Day
                        Case 1
                            .Day_1 = entry_to_preview
                            .Day_1_color = preview_day_color
                            ' Week number is computed from this entry's own date, so slots in one
                            ' row can hold different weeks.
                            .Day_1_kw = pusf_GetWeekNumber(shiftworth.Date)
                            'Generate Color for Excel
                            .day_1_r = ConvertToRbg(.Day_1_color).R
                            ' The color is stored as separate red, green and blue numbers besides
                            ' the hex text, each from its own ConvertToRbg call on the same text.
                            ' For example, "#FF8000" gives 255, 128 and 0.
                            .day_1_g = ConvertToRbg(.Day_1_color).G
                            .day_1_b = ConvertToRbg(.Day_1_color).B
                        ' Cases 2 to 31 repeat the day 1 pattern for their own slot fields, so a
                        ' change to one case has to be made in all 31.
                        Case 2
                            .Day_2 = entry_to_preview
                            .Day_2_color = preview_day_color
                            .Day_2_kw = pusf_GetWeekNumber(shiftworth.Date)
                            'Generate Color for Excel
                            .day_2_r = ConvertToRbg(.Day_2_color).R
                            .day_2_g = ConvertToRbg(.Day_2_color).G
                            .day_2_b = ConvertToRbg(.Day_2_color).B
                        Case 3
                            .Day_3 = entry_to_preview
                            .Day_3_color = preview_day_color
                            .Day_3_kw = pusf_GetWeekNumber(shiftworth.Date)
                            'Generate Color for Excel
                            .day_3_r = ConvertToRbg(.Day_3_color).R
                            .day_3_g = ConvertToRbg(.Day_3_color).G
                            .day_3_b = ConvertToRbg(.Day_3_color).B
                        Case 4
                            .Day_4 = entry_to_preview
                            .Day_4_color = preview_day_color
                            .Day_4_kw = pusf_GetWeekNumber(shiftworth.Date)
                            'Generate Color for Excel
                            .day_4_r = ConvertToRbg(.Day_4_color).R
                            .day_4_g = ConvertToRbg(.Day_4_color).G
                            .day_4_b = ConvertToRbg(.Day_4_color).B
                        Case 5
                            .Day_5 = entry_to_preview
                            .Day_5_color = preview_day_color
                            .Day_5_kw = pusf_GetWeekNumber(shiftworth.Date)
                            'Generate Color for Excel
                            .day_5_r = ConvertToRbg(.Day_5_color).R
                            .day_5_g = ConvertToRbg(.Day_5_color).G
                            .day_5_b = ConvertToRbg(.Day_5_color).B
                        Case 6
                            .Day_6 = entry_to_preview
                            .Day_6_color = preview_day_color
                            .Day_6_kw = pusf_GetWeekNumber(shiftworth.Date)
                            'Generate Color for Excel
                            .day_6_r = ConvertToRbg(.Day_6_color).R
                            .day_6_g = ConvertToRbg(.Day_6_color).G
                            .day_6_b = ConvertToRbg(.Day_6_color).B
                        Case 7
                            .Day_7 = entry_to_preview
                            .Day_7_color = preview_day_color
                            .Day_7_kw = pusf_GetWeekNumber(shiftworth.Date)
                            'Generate Color for Excel
                            .day_7_r = ConvertToRbg(.Day_7_color).R
                            .day_7_g = ConvertToRbg(.Day_7_color).G
                            .day_7_b = ConvertToRbg(.Day_7_color).B
                        Case 8
                            .Day_8 = entry_to_preview
                            .Day_8_color = preview_day_color
                            .Day_8_kw = pusf_GetWeekNumber(shiftworth.Date)
                            'Generate Color for Excel
                            .day_8_r = ConvertToRbg(.Day_8_color).R
                            .day_8_g = ConvertToRbg(.Day_8_color).G
                            .day_8_b = ConvertToRbg(.Day_8_color).B
                        Case 9
                            .Day_9 = entry_to_preview
                            .Day_9_color = preview_day_color
                            .Day_9_kw = pusf_GetWeekNumber(shiftworth.Date)
                            'Generate Color for Excel
                            .day_9_r = ConvertToRbg(.Day_9_color).R
                            .day_9_g = ConvertToRbg(.Day_9_color).G
                            .day_9_b = ConvertToRbg(.Day_9_color).B
                        Case 10
                            .Day_10 = entry_to_preview
                            .Day_10_color = preview_day_color
                            .Day_10_kw = pusf_GetWeekNumber(shiftworth.Date)
                            'Generate Color for Excel
                            .day_10_r = ConvertToRbg(.Day_10_color).R
                            .day_10_g = ConvertToRbg(.Day_10_color).G
                            .day_10_b = ConvertToRbg(.Day_10_color).B
                        Case 11
                            .Day_11 = entry_to_preview
                            .Day_11_color = preview_day_color
                            .Day_11_kw = pusf_GetWeekNumber(shiftworth.Date)
                            'Generate Color for Excel
                            .day_11_r = ConvertToRbg(.Day_11_color).R
                            .day_11_g = ConvertToRbg(.Day_11_color).G
                            .day_11_b = ConvertToRbg(.Day_11_color).B
                        Case 12
                            .Day_12 = entry_to_preview
                            .Day_12_color = preview_day_color
                            .Day_12_kw = pusf_GetWeekNumber(shiftworth.Date)
                            'Generate Color for Excel
                            .day_12_r = ConvertToRbg(.Day_12_color).R
                            .day_12_g = ConvertToRbg(.Day_12_color).G
                            .day_12_b = ConvertToRbg(.Day_12_color).B
                        Case 13
                            .Day_13 = entry_to_preview
                            .Day_13_color = preview_day_color
                            .Day_13_kw = pusf_GetWeekNumber(shiftworth.Date)
                            'Generate Color for Excel
                            .day_13_r = ConvertToRbg(.Day_13_color).R
                            .day_13_g = ConvertToRbg(.Day_13_color).G
                            .day_13_b = ConvertToRbg(.Day_13_color).B
                        Case 14
                            .Day_14 = entry_to_preview
                            .Day_14_color = preview_day_color
                            .Day_14_kw = pusf_GetWeekNumber(shiftworth.Date)
                            'Generate Color for Excel
                            .day_14_r = ConvertToRbg(.Day_14_color).R
                            .day_14_g = ConvertToRbg(.Day_14_color).G
                            .day_14_b = ConvertToRbg(.Day_14_color).B
                        Case 15
                            .Day_15 = entry_to_preview
                            .Day_15_color = preview_day_color
                            .Day_15_kw = pusf_GetWeekNumber(shiftworth.Date)
                            'Generate Color for Excel
                            .day_15_r = ConvertToRbg(.Day_15_color).R
                            .day_15_g = ConvertToRbg(.Day_15_color).G
                            .day_15_b = ConvertToRbg(.Day_15_color).B
                        Case 16
                            .Day_16 = entry_to_preview
                            .Day_16_color = preview_day_color
                            .Day_16_kw = pusf_GetWeekNumber(shiftworth.Date)
                            'Generate Color for Excel
                            .day_16_r = ConvertToRbg(.Day_16_color).R
                            .day_16_g = ConvertToRbg(.Day_16_color).G
                            .day_16_b = ConvertToRbg(.Day_16_color).B
                        Case 17
                            .Day_17 = entry_to_preview
                            .Day_17_color = preview_day_color
                            .Day_17_kw = pusf_GetWeekNumber(shiftworth.Date)
                            'Generate Color for Excel
                            .day_17_r = ConvertToRbg(.Day_17_color).R
                            .day_17_g = ConvertToRbg(.Day_17_color).G
                            .day_17_b = ConvertToRbg(.Day_17_color).B
                        Case 18
                            .Day_18 = entry_to_preview
                            .Day_18_color = preview_day_color
                            .Day_18_kw = pusf_GetWeekNumber(shiftworth.Date)
                            'Generate Color for Excel
                            .day_18_r = ConvertToRbg(.Day_18_color).R
                            .day_18_g = ConvertToRbg(.Day_18_color).G
                            .day_18_b = ConvertToRbg(.Day_18_color).B
                        Case 19
                            .Day_19 = entry_to_preview
                            .Day_19_color = preview_day_color
                            .Day_19_kw = pusf_GetWeekNumber(shiftworth.Date)
                            'Generate Color for Excel
                            .day_19_r = ConvertToRbg(.Day_19_color).R
                            .day_19_g = ConvertToRbg(.Day_19_color).G
                            .day_19_b = ConvertToRbg(.Day_19_color).B
                        Case 20
                            .Day_20 = entry_to_preview
                            .Day_20_color = preview_day_color
                            .Day_20_kw = pusf_GetWeekNumber(shiftworth.Date)
                            'Generate Color for Excel
                            .day_20_r = ConvertToRbg(.Day_20_color).R
                            .day_20_g = ConvertToRbg(.Day_20_color).G
                            .day_20_b = ConvertToRbg(.Day_20_color).B
                        Case 21
                            .Day_21 = entry_to_preview
                            .Day_21_color = preview_day_color
                            .Day_21_kw = pusf_GetWeekNumber(shiftworth.Date)
                            'Generate Color for Excel
                            .day_21_r = ConvertToRbg(.Day_21_color).R
                            .day_21_g = ConvertToRbg(.Day_21_color).G
                            .day_21_b = ConvertToRbg(.Day_21_color).B
                        Case 22
                            .Day_22 = entry_to_preview
                            .Day_22_color = preview_day_color
                            .Day_22_kw = pusf_GetWeekNumber(shiftworth.Date)
                            'Generate Color for Excel
                            .day_22_r = ConvertToRbg(.Day_22_color).R
                            .day_22_g = ConvertToRbg(.Day_22_color).G
                            .day_22_b = ConvertToRbg(.Day_22_color).B
                        Case 23
                            .Day_23 = entry_to_preview
                            .Day_23_color = preview_day_color
                            .Day_23_kw = pusf_GetWeekNumber(shiftworth.Date)
                            'Generate Color for Excel
                            .day_23_r = ConvertToRbg(.Day_23_color).R
                            .day_23_g = ConvertToRbg(.Day_23_color).G
                            .day_23_b = ConvertToRbg(.Day_23_color).B
                        Case 24
                            .Day_24 = entry_to_preview
                            .Day_24_color = preview_day_color
                            .Day_24_kw = pusf_GetWeekNumber(shiftworth.Date)
                            'Generate Color for Excel
                            .day_24_r = ConvertToRbg(.Day_24_color).R
                            .day_24_g = ConvertToRbg(.Day_24_color).G
                            .day_24_b = ConvertToRbg(.Day_24_color).B
                        Case 25
                            .Day_25 = entry_to_preview
                            .Day_25_color = preview_day_color
                            .Day_25_kw = pusf_GetWeekNumber(shiftworth.Date)
                            'Generate Color for Excel
                            .day_25_r = ConvertToRbg(.Day_25_color).R
                            .day_25_g = ConvertToRbg(.Day_25_color).G
                            .day_25_b = ConvertToRbg(.Day_25_color).B
                        Case 26
                            .Day_26 = entry_to_preview
                            .Day_26_color = preview_day_color
                            .Day_26_kw = pusf_GetWeekNumber(shiftworth.Date)
                            'Generate Color for Excel
                            .day_26_r = ConvertToRbg(.Day_26_color).R
                            .day_26_g = ConvertToRbg(.Day_26_color).G
                            .day_26_b = ConvertToRbg(.Day_26_color).B
                        Case 27
                            .Day_27 = entry_to_preview
                            .Day_27_color = preview_day_color
                            .Day_27_kw = pusf_GetWeekNumber(shiftworth.Date)
                            'Generate Color for Excel
                            .day_27_r = ConvertToRbg(.Day_27_color).R
                            .day_27_g = ConvertToRbg(.Day_27_color).G
                            .day_27_b = ConvertToRbg(.Day_27_color).B
                        Case 28
                            .Day_28 = entry_to_preview
                            .Day_28_color = preview_day_color
                            .Day_28_kw = pusf_GetWeekNumber(shiftworth.Date)
                            'Generate Color for Excel
                            .day_28_r = ConvertToRbg(.Day_28_color).R
                            .day_28_g = ConvertToRbg(.Day_28_color).G
                            .day_28_b = ConvertToRbg(.Day_28_color).B
                        Case 29
                            .Day_29 = entry_to_preview
                            .Day_29_color = preview_day_color
                            .Day_29_kw = pusf_GetWeekNumber(shiftworth.Date)
                            'Generate Color for Excel
                            .day_29_r = ConvertToRbg(.Day_29_color).R
                            .day_29_g = ConvertToRbg(.Day_29_color).G
                            .day_29_b = ConvertToRbg(.Day_29_color).B
                        Case 30
                            .Day_30 = entry_to_preview
                            .Day_30_color = preview_day_color
                            .Day_30_kw = pusf_GetWeekNumber(shiftworth.Date)
                            'Generate Color for Excel
                            .day_30_r = ConvertToRbg(.Day_30_color).R
                            .day_30_g = ConvertToRbg(.Day_30_color).G
                            .day_30_b = ConvertToRbg(.Day_30_color).B
                        ' Reached only by entries dated the 31st, which exist only in 31-day
                        ' months.
                        Case 31
                            .Day_31 = entry_to_preview
                            .Day_31_color = preview_day_color
                            .Day_31_kw = pusf_GetWeekNumber(shiftworth.Date)
                            'Generate Color for Excel
                            .day_31_r = ConvertToRbg(.Day_31_color).R
                            .day_31_g = ConvertToRbg(.Day_31_color).G
                            .day_31_b = ConvertToRbg(.Day_31_color).B
                    End Select
                    ' Day slots past the last day of this row's month are set to "(NULL)" text on
                    ' every call. Only the code text changes; color, week number and RGB parts keep
                    ' their values. For example, a row for February 2023 marks days 29 to 31, and an
                    ' April row marks only day 31. The check uses the length of this row's month,
                    ' not the day of date_to.
                    If Date.DaysInMonth(.Year, .Month) < 31 Then
                        .Day_31 = "(NULL)"
                    End If
                    ' Each check recomputes the month length from the row's own Year and Month,
                    ' which were fixed when the row was created, so the three checks are
                    ' independent and a 28-day month passes all of them.
                    If Date.DaysInMonth(.Year, .Month) < 30 Then
                        .Day_30 = "(NULL)"
                    End If
                    If Date.DaysInMonth(.Year, .Month) < 29 Then
                        .Day_29 = "(NULL)"
                    End If
                End With
            Catch ex As Exception
                ' Rethrows any failure from the lookups or conversions to the caller. If a step
                ' after the append fails, the new row stays in the list with its day slot
                ' unfilled.
                Throw ex
            End Try
        End Sub
        ''' <summary>
        ''' Parses hex color text of the form "#RRGGBB" into a Color. The # is optional because
        ''' every # is removed first. The characters at positions 1-2, 3-4 and 5-6 become red, green
        ''' and blue, and any characters after the sixth are ignored. Worked example: "#1E90FF"
        ''' becomes "1E90FF", giving 30, 144 and 255.
        ''' </summary>
        Private Shared Function ConvertToRbg(ByVal HexColor As String) As Drawing.Color
            HexColor = VB.Replace(HexColor, "#", "")

            ' Val reads the "&H" prefix as hexadecimal, and two hex digits limit each part to 0
            ' through 255, the range FromArgb accepts. The parts are held as text and converted
            ' back to numbers implicitly in the call below.
            Dim Red As String = Val("&H" & Mid(HexColor, 1, 2))
            Dim Green As String = Val("&H" & Mid(HexColor, 3, 2))
            Dim Blue As String = Val("&H" & Mid(HexColor, 5, 2))

            ' This overload leaves alpha at 255, fully opaque.
            Return Drawing.Color.FromArgb(Red, Green, Blue)
        End Function


    End Class
#End Region
#Region "timebooking_listing"

    Partial Public Class Timebooking_Listing_Position
        ''' <summary>
        ''' Fields of one time-booking listing line. Every property stores and returns its value as
        ''' given, except Target_hours, whose getter derives its text from Target_hours_decimal.
        ''' </summary>
        Private _id_employee As Guid
        Public Property Id_employee As Guid
            Get
                Return _id_employee
            End Get
            Set(value As Guid)
                _id_employee = value
            End Set
        End Property

        Private _id_timebooking As Guid
        Public Property Id_timebooking As Guid
            Get
                Return _id_timebooking
            End Get
            Set(value As Guid)
                _id_timebooking = value
            End Set
        End Property

        Private _date_time As DateTime
        Public Property Date_time As DateTime
            Get
                Return _date_time
            End Get
            Set(value As DateTime)
                _date_time = value
            End Set
        End Property

        Private _date_name As String
        Public Property Date_name As String
            Get
                Return _date_name
            End Get
            Set(value As String)
                _date_name = value
            End Set
        End Property

        Private _shift As String
        Public Property Shift As String
            Get
                Return _shift
            End Get
            Set(value As String)
                _shift = value
            End Set
        End Property

        Private _begin As String
        Public Property Begin As String
            Get
                Return _begin
            End Get
            Set(value As String)
                _begin = value
            End Set
        End Property

        Private _end As String
        ''' <summary>
        ''' End is a reserved word in Visual Basic, so the property name is bracketed; callers use
        ''' it as .End.
        ''' </summary>
        Public Property [End] As String
            Get
                Return _end
            End Get
            Set(value As String)
                _end = value
            End Set
        End Property

        Private _pause As String
        Public Property Pause As String
            Get
                Return _pause
            End Get
            Set(value As String)
                _pause = value
            End Set
        End Property

        Private _net_hours As String
        Public Property Net_hours As String
            Get
                Return _net_hours
            End Get
            Set(value As String)
                _net_hours = value
            End Set
        End Property

        Private _target_hours As String
        ''' <summary>
        ''' The getter rebuilds the text from Target_hours_decimal on every read and stores it back.
        ''' A value given to the setter is therefore replaced at the next read; set
        ''' Target_hours_decimal to change what is shown.
        ''' </summary>
        Public Property Target_hours As String
            Get
                _target_hours = pusf_convert_decimal_to_timestring(_target_hours_decimal)
                Return _target_hours
            End Get
            Set(value As String)
                ' The stored text lasts only until the next read of the getter above.
                _target_hours = value
            End Set
        End Property

        Private _day_overtime As String
        Public Property Day_overtime As String
            Get
                Return _day_overtime
            End Get
            Set(value As String)
                _day_overtime = value
            End Set
        End Property

        Private _month_overtime As String
        Public Property Month_overtime As String
            Get
                Return _month_overtime
            End Get
            Set(value As String)
                _month_overtime = value
            End Set
        End Property

        ''' <summary>
        ''' Day and month overtime are held both as text and as whole minutes. None of these
        ''' properties updates its counterpart, so whoever fills the line has to keep each pair
        ''' consistent.
        ''' </summary>
        Private _day_overtime_minute As Integer
        Public Property Day_overtime_Minute As Integer
            Get
                Return _day_overtime_minute
            End Get
            Set(value As Integer)
                _day_overtime_minute = value
            End Set
        End Property

        Private _month_overtime_minute As Integer
        Public Property Month_overtime_Minute As Integer
            Get
                Return _month_overtime_minute
            End Get
            Set(value As Integer)
                _month_overtime_minute = value
            End Set
        End Property
        Private _comment As String
        Public Property Comment As String
            Get
                Return _comment
            End Get
            Set(value As String)
                _comment = value
            End Set
        End Property

        ''' <summary>
        ''' Net hours also have separate text and decimal forms with no link between them, unlike
        ''' target hours, whose text follows the decimal.
        ''' </summary>
        Private _net_hours_decimal As Decimal

        Public Property Net_hours_decimal As Decimal
            Get
                Return _net_hours_decimal
            End Get
            Set(value As Decimal)
                _net_hours_decimal = value
            End Set
        End Property

        ''' <summary>
        ''' Source of the Target_hours text. It is zero when never set, and the getter then formats
        ''' zero.
        ''' </summary>
        Private _target_hours_decimal As Decimal
        Public Property Target_hours_decimal As Decimal
            Get
                Return _target_hours_decimal
            End Get
            Set(value As Decimal)
                _target_hours_decimal = value
            End Set
        End Property

        ''' <summary>
        ''' Holiday, sick and extra-free worths are stored as given; nothing in this class derives
        ''' them or checks their range.
        ''' </summary>
        Private _holiday_worth As Decimal
        Public Property Holiday_worth As Decimal
            Get
                Return _holiday_worth
            End Get
            Set(value As Decimal)
                _holiday_worth = value
            End Set
        End Property

        Private _sick_worth As Decimal
        Public Property Sick_worth As Decimal
            Get
                Return _sick_worth
            End Get
            Set(value As Decimal)
                _sick_worth = value
            End Set
        End Property

        Private _extrafree_worth As Decimal
        Public Property Extrafree_worth As Decimal
            Get
                Return _extrafree_worth
            End Get
            Set(value As Decimal)
                _extrafree_worth = value
            End Set
        End Property

    End Class


#End Region

End Class
End Namespace
