Imports ixledor.global.control
Imports ixledor.global.report
Imports Independentsoft.Office.Spreadsheet
Imports BL = ixledor.bl

Namespace data
Partial Public Class timetracking
    Partial Public Class cls_shiftshedule_preview_header

        ''' <summary>
        ''' Each day from 16 to 31 has the same four properties: a date plus worth, color and
        ''' calendarweek strings. The strings are stored and returned unchanged, with no checks, and
        ''' read as Nothing until they are set.
        ''' </summary>
        Public Property day16_worth As String
            Get
                Return _day16_worth
            End Get
            Set(value As String)
                _day16_worth = value
            End Set
        End Property
        ''' <summary>
        ''' The colour is kept as free text. Nothing in this class validates or converts it, so
        ''' whatever the writer stores is what a reader gets back.
        ''' </summary>
        Public Property day16_color As String
            Get
                Return _day16_color
            End Get
            Set(value As String)
                _day16_color = value
            End Set
        End Property
        ''' <summary>
        ''' The calendar week is held as a string rather than a number, so any formatting the writer
        ''' chooses is kept exactly as given.
        ''' </summary>
        Public Property day16_calendarweek As String
            Get
                Return _day16_calendarweek
            End Get
            Set(value As String)
                _day16_calendarweek = value
            End Set
        End Property

        ''' <summary>
        ''' From day17 to day28 the date is a plain Date. A day that was never assigned therefore
        ''' reads as Date.MinValue rather than Nothing, and a reader cannot tell "unset" from that
        ''' value.
        ''' </summary>
        Public Property day17 As Date
            Get
                Return _day17
            End Get
            Set(value As Date)
                _day17 = value
            End Set
        End Property
        ''' <summary>
        ''' This is plain storage like the day16 strings. The setter below overwrites the value
        ''' without comparing it to the old one.
        ''' </summary>
        Public Property day17_worth As String
            Get
                Return _day17_worth
            End Get
            Set(value As String)
                _day17_worth = value
            End Set
        End Property
        Public Property day17_color As String
            Get
                Return _day17_color
            End Get
            Set(value As String)
                _day17_color = value
            End Set
        End Property
        Public Property day17_calendarweek As String
            Get
                Return _day17_calendarweek
            End Get
            Set(value As String)
                _day17_calendarweek = value
            End Set
        End Property

        Public Property day18 As Date
            Get
                Return _day18
            End Get
            Set(value As Date)
                _day18 = value
            End Set
        End Property
        Public Property day18_worth As String
            Get
                Return _day18_worth
            End Get
            Set(value As String)
                _day18_worth = value
            End Set
        End Property
        Public Property day18_color As String
            Get
                Return _day18_color
            End Get
            Set(value As String)
                _day18_color = value
            End Set
        End Property
        Public Property day18_calendarweek As String
            Get
                Return _day18_calendarweek
            End Get
            Set(value As String)
                _day18_calendarweek = value
            End Set
        End Property

        ''' <summary>
        ''' The same four-property pattern repeats for every day up to day28, each one backed by its
        ''' own field.
        ''' </summary>
        Public Property day19 As Date
            Get
                Return _day19
            End Get
            Set(value As Date)
                _day19 = value
            End Set
        End Property
        Public Property day19_worth As String
            Get
                Return _day19_worth
            End Get
            Set(value As String)
                _day19_worth = value
            End Set
        End Property
        Public Property day19_color As String
            Get
                Return _day19_color
            End Get
            Set(value As String)
                _day19_color = value
            End Set
        End Property
        Public Property day19_calendarweek As String
            Get
                Return _day19_calendarweek
            End Get
            Set(value As String)
                _day19_calendarweek = value
            End Set
        End Property

        Public Property day20 As Date
            Get
                Return _day20
            End Get
            Set(value As Date)
                _day20 = value
            End Set
        End Property
        Public Property day20_worth As String
            Get
                Return _day20_worth
            End Get
            Set(value As String)
                _day20_worth = value
            End Set
        End Property
        Public Property day20_color As String
            Get
                Return _day20_color
            End Get
            Set(value As String)
                _day20_color = value
            End Set
        End Property
        Public Property day20_calendarweek As String
            Get
                Return _day20_calendarweek
            End Get
            Set(value As String)
                _day20_calendarweek = value
            End Set
        End Property

        ''' <summary>
        ''' Writing one day's properties never touches another day's fields, so callers can fill the
        ''' days in any order.
        ''' </summary>
        Public Property day21 As Date
            Get
                Return _day21
            End Get
            Set(value As Date)
                _day21 = value
            End Set
        End Property
        Public Property day21_worth As String
            Get
                Return _day21_worth
            End Get
            Set(value As String)
                _day21_worth = value
            End Set
        End Property
        Public Property day21_color As String
            Get
                Return _day21_color
            End Get
            Set(value As String)
                _day21_color = value
            End Set
        End Property
        Public Property day21_calendarweek As String
            Get
                Return _day21_calendarweek
            End Get
            Set(value As String)
                _day21_calendarweek = value
            End Set
        End Property

        Public Property day22 As Date
            Get
                Return _day22
            End Get
            Set(value As Date)
                _day22 = value
            End Set
        End Property
        Public Property day22_worth As String
            Get
                Return _day22_worth
            End Get
            Set(value As String)
                _day22_worth = value
            End Set
        End Property
        Public Property day22_color As String
            Get
                Return _day22_color
            End Get
            Set(value As String)
                _day22_color = value
            End Set
        End Property
        Public Property day22_calendarweek As String
            Get
                Return _day22_calendarweek
            End Get
            Set(value As String)
                _day22_calendarweek = value
            End Set
        End Property

        Public Property day23 As Date
            Get
                Return _day23
            End Get
            Set(value As Date)
                _day23 = value
            End Set
        End Property
        Public Property day23_worth As String
            Get
                Return _day23_worth
            End Get
            Set(value As String)
                _day23_worth = value
            End Set
        End Property
        Public Property day23_color As String
            Get
                Return _day23_color
            End Get
            Set(value As String)
                _day23_color = value
            End Set
        End Property
        Public Property day23_calendarweek As String
            Get
                Return _day23_calendarweek
            End Get
            Set(value As String)
                _day23_calendarweek = value
            End Set
        End Property

        ''' <summary>
        ''' day24 to day28 follow the same plain pattern. Only days 29 to 31 switch to a nullable
        ''' date.
        ''' </summary>
        Public Property day24 As Date
            Get
                Return _day24
            End Get
            Set(value As Date)
                _day24 = value
            End Set
        End Property
        Public Property day24_worth As String
            Get
                Return _day24_worth
            End Get
            Set(value As String)
                _day24_worth = value
            End Set
        End Property
        Public Property day24_color As String
            Get
                Return _day24_color
            End Get
            Set(value As String)
                _day24_color = value
            End Set
        End Property
        Public Property day24_calendarweek As String
            Get
                Return _day24_calendarweek
            End Get
            Set(value As String)
                _day24_calendarweek = value
            End Set
        End Property

        Public Property day25 As Date
            Get
                Return _day25
            End Get
            Set(value As Date)
                _day25 = value
            End Set
        End Property
        Public Property day25_worth As String
            Get
                Return _day25_worth
            End Get
            Set(value As String)
                _day25_worth = value
            End Set
        End Property
        Public Property day25_color As String
            Get
                Return _day25_color
            End Get
            Set(value As String)
                _day25_color = value
            End Set
        End Property
        Public Property day25_calendarweek As String
            Get
                Return _day25_calendarweek
            End Get
            Set(value As String)
                _day25_calendarweek = value
            End Set
        End Property

        Public Property day26 As Date
            Get
                Return _day26
            End Get
            Set(value As Date)
                _day26 = value
            End Set
        End Property
        Public Property day26_worth As String
            Get
                Return _day26_worth
            End Get
            Set(value As String)
                _day26_worth = value
            End Set
        End Property
        Public Property day26_color As String
            Get
                Return _day26_color
            End Get
            Set(value As String)
                _day26_color = value
            End Set
        End Property
        Public Property day26_calendarweek As String
            Get
                Return _day26_calendarweek
            End Get
            Set(value As String)
                _day26_calendarweek = value
            End Set
        End Property

        Public Property day27 As Date
            Get
                Return _day27
            End Get
            Set(value As Date)
                _day27 = value
            End Set
        End Property
        Public Property day27_worth As String
            Get
                Return _day27_worth
            End Get
            Set(value As String)
                _day27_worth = value
            End Set
        End Property
        Public Property day27_color As String
            Get
                Return _day27_color
            End Get
            Set(value As String)
                _day27_color = value
            End Set
        End Property
        Public Property day27_calendarweek As String
            Get
                Return _day27_calendarweek
            End Get
            Set(value As String)
                _day27_calendarweek = value
            End Set
        End Property

        ''' <summary>
        ''' day28 is the last day held as a non-nullable Date. Every month has at least 28 days, and
        ''' day29 onwards can be left empty.
        ''' </summary>
        Public Property day28 As Date
            Get
                Return _day28
            End Get
            Set(value As Date)
                _day28 = value
            End Set
        End Property
        Public Property day28_worth As String
            Get
                Return _day28_worth
            End Get
            Set(value As String)
                _day28_worth = value
            End Set
        End Property
        Public Property day28_color As String
            Get
                Return _day28_color
            End Get
            Set(value As String)
                _day28_color = value
            End Set
        End Property
        Public Property day28_calendarweek As String
            Get
                Return _day28_calendarweek
            End Get
            Set(value As String)
                _day28_calendarweek = value
            End Set
        End Property

        ''' <summary>
        ''' From day 29 onwards the date is Nullable(Of Date), so a header can leave these days
        ''' unset. Callers must check HasValue before they read Value, or reading Value throws.
        ''' </summary>
        Public Property day29 As Nullable(Of Date)
            Get
                ' Both branches return the stored value. Nothing comes back when no date was set.
                If _day29.HasValue Then
                    Return New Nullable(Of Date)(_day29.Value)
                Else
                    Return _day29
                End If
            End Get
            Set(value As Nullable(Of Date))
                ' The value is stored as is. Assigning Nothing clears a day that was set before.
                _day29 = value
            End Set
        End Property
        Public Property day29_worth As String
            Get
                Return _day29_worth
            End Get
            Set(value As String)
                _day29_worth = value
            End Set
        End Property
        Public Property day29_color As String
            Get
                Return _day29_color
            End Get
            Set(value As String)
                _day29_color = value
            End Set
        End Property
        Public Property day29_calendarweek As String
            Get
                Return _day29_calendarweek
            End Get
            Set(value As String)
                _day29_calendarweek = value
            End Set
        End Property

        ''' <summary>
        ''' Same nullable pattern as day29.
        ''' </summary>
        Public Property day30 As Nullable(Of Date)
            Get
                ' The getter works the same way as day29: it returns Nothing when no date was
                ' stored, and otherwise the stored date.
                If _day30.HasValue Then
                    Return New Nullable(Of Date)(_day30.Value)
                Else
                    Return _day30
                End If
            End Get
            Set(value As Nullable(Of Date))
                ' Assigning Nothing clears the day, just as with day29.
                _day30 = value
            End Set
        End Property
        Public Property day30_worth As String
            Get
                Return _day30_worth
            End Get
            Set(value As String)
                _day30_worth = value
            End Set
        End Property
        Public Property day30_color As String
            Get
                Return _day30_color
            End Get
            Set(value As String)
                _day30_color = value
            End Set
        End Property
        Public Property day30_calendarweek As String
            Get
                Return _day30_calendarweek
            End Get
            Set(value As String)
                _day30_calendarweek = value
            End Set
        End Property

        ''' <summary>
        ''' day31 is the last nullable day and uses the same getter and setter behaviour as day29
        ''' and day30.
        ''' </summary>
        Public Property day31 As Nullable(Of Date)
            Get
                If _day31.HasValue Then
                    Return New Nullable(Of Date)(_day31.Value)
                Else
                    Return _day31
                End If
            End Get
            Set(value As Nullable(Of Date))
                ' The value is stored unchanged, and Nothing is allowed.
                _day31 = value
            End Set
        End Property
        Public Property day31_worth As String
            Get
                Return _day31_worth
            End Get
            Set(value As String)
                _day31_worth = value
            End Set
        End Property
        Public Property day31_color As String
            Get
                Return _day31_color
            End Get
            Set(value As String)
                _day31_color = value
            End Set
        End Property
        Public Property day31_calendarweek As String
            Get
                Return _day31_calendarweek
            End Get
            Set(value As String)
                _day31_calendarweek = value
            End Set
        End Property

        ''' <summary>
        ''' Builds the plain preview of one month. Nothing is passed for the employee list, whereas
        ''' the Employee_ builders pass a one-element list, and this variant takes no _dsgvo flag.
        ''' </summary>
        Public Shared Function pusf_GetPreviewData_All_Month(_month As Integer, _year As Integer, cls_shiftshedule_config As Shiftshedule_Configuration) As cls_shiftshedule_preview_header
            ' Any failure in parsing, building the header, loading or sorting leaves this method
            ' through the Catch. No partly built header is returned.
            Try
                ' A new header is created on every call, so separate calls share no state through
                ' the returned object.
                Dim cls As New cls_shiftshedule_preview_header
                ' Only _month and _year record the request here. This builder leaves Date_from and
                ' Date_to unset, while the range builder and both year builders do set them.
                cls._month = _month
                cls._year = _year

                ' The text is parsed with the current culture, so the result depends on that
                ' culture reading the order day.month.year. A month outside 1 to 12 makes CDate
                ' throw.
                Dim _date_from As Date = CDate("01." & _month & "." & _year)
                ' This is the last day of the month: 01.02.2024 plus one month is 01.03.2024, and
                ' minus one day gives 29.02.2024. Leap years need no special case.
                Dim _date_to As Date = _date_from.AddMonths(1).AddDays(-1)

                ' The header is built from the two computed dates and the configuration. It
                ' receives cls so it can set the header fields on it before the rows are loaded.
                prss_create_date_header(_date_from, _date_to, cls, cls_shiftshedule_config)

                ' Only the plain list is assigned. lst_shiftshedule_preview_color keeps whatever a
                ' new instance holds.
                cls.lst_shiftshedule_preview = cls_shiftshedule_preview.pusf_load_shiftshedule_preview(_date_from, _date_to, Nothing)
                ' The sort works in place on the list just stored in cls, so the returned header
                ' already holds the ordered rows.
                prss_sort_lst_shiftshedule_preview(cls.lst_shiftshedule_preview)

                Return cls
            Catch ex As Exception
                ' The exception is rethrown to the caller, so this builder never swallows an
                ' error.
                Throw ex
            End Try
        End Function
        ''' <summary>
        ''' Colour variant of the month preview. _dsgvo is handed only to the colour loader.
        ''' </summary>
        Public Shared Function pusf_GetPreviewData_All_Month_color(_month As Integer, _year As Integer, _dsgvo As Boolean, cls_shiftshedule_config As Shiftshedule_Configuration) As cls_shiftshedule_preview_header
            Try
                ' Each call starts with its own new header object.
                Dim cls As New cls_shiftshedule_preview_header
                cls._month = _month
                ' As in the plain month builder, Date_from and Date_to are not set here.
                cls._year = _year

                ' Same culture-dependent parse and last-day-of-month calculation as in the plain
                ' month builder.
                Dim _date_from As Date = CDate("01." & _month & "." & _year)
                Dim _date_to As Date = _date_from.AddMonths(1).AddDays(-1)

                ' The header days are built before the colour rows are loaded, in the same order
                ' as the plain month builder.
                prss_create_date_header(_date_from, _date_to, cls, cls_shiftshedule_config)

                ' Only the colour list is set, and _dsgvo is passed through unchanged. The plain
                ' list keeps whatever a new instance holds.
                cls.lst_shiftshedule_preview_color = cls_shiftshedule_preview_color.pusf_load_shiftshedule_preview_color(_date_from, _date_to, _dsgvo, Nothing)
                ' The sort reorders the list stored in cls in place. The header returned below
                ' therefore carries the ordered colour rows.
                prss_sort_lst_shiftshedule_preview_color(cls.lst_shiftshedule_preview_color)

                Return cls
            Catch ex As Exception
                ' All errors reach the caller.
                Throw ex
            End Try
        End Function
        ''' <summary>
        ''' Range variant, not tied to a calendar month. It sets Date_from and Date_to, and _month
        ''' and _year from the start date. The two dates are used as given, and nothing here checks
        ''' that from is not after to.
        ''' </summary>
        Public Shared Function pusf_GetPreviewData_All_Date_color(_Date_from As Date, _Date_to As Date, _dsgvo As Boolean, cls_shiftshedule_config As Shiftshedule_Configuration) As cls_shiftshedule_preview_header
            Try
                ' A new header is created for every range request.
                Dim cls As New cls_shiftshedule_preview_header
                ' _month and _year come only from the start date. For example, 15.03.2024 to
                ' 10.05.2024 gives _month 3 and _year 2024, even though the rows run into May.
                cls._month = _Date_from.Month
                cls._year = _Date_from.Year
                cls.Date_from = _Date_from
                ' Unlike the two month builders, this one stores the exact requested range on the
                ' header, so consumers can read the real bounds.
                cls.Date_to = _Date_to

                ' The header is built from the given range rather than from a whole calendar
                ' month, with no adjustment to the first or last day.
                prss_create_date_header(_Date_from, _Date_to, cls, cls_shiftshedule_config)

                ' The same two dates go to the loader, so the rows cover the same span as the
                ' header.
                cls.lst_shiftshedule_preview_color = cls_shiftshedule_preview_color.pusf_load_shiftshedule_preview_color(_Date_from, _Date_to, _dsgvo, Nothing)
                prss_sort_lst_shiftshedule_preview_color(cls.lst_shiftshedule_preview_color)

                Return cls
            Catch ex As Exception
                ' Errors from the loader or the sort reach the caller unchanged.
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Loads both the plain and the colour list for one employee, while every other builder
        ''' fills only one of them. _dsgvo reaches only the colour list, so the plain list is loaded
        ''' the same way whatever the flag.
        ''' </summary>
        Public Shared Function pusf_GetPreviewData_Employee_Month(_month As Integer, _year As Integer, idEmployee As Guid, cls_shiftshedule_config As Shiftshedule_Configuration, Optional _dsgvo As Boolean = False) As cls_shiftshedule_preview_header
            Try
                ' A fresh header is created per employee and month.
                Dim cls As New cls_shiftshedule_preview_header
                cls._month = _month
                ' This builder does not set _id_employee. Only the two year builders store the
                ' employee id on the header.
                cls._year = _year

                ' The date is parsed with the same current-culture text format as the other month
                ' builders, and a month outside 1 to 12 throws here.
                Dim _date_from As Date = CDate("01." & _month & "." & _year)
                ' This gives the last day of the month; for example, 01.04.2024 gives 30.04.2024.
                Dim _date_to As Date = _date_from.AddMonths(1).AddDays(-1)
                ' A list holding just this one id is built once and handed to both loaders below.
                Dim vid_employee As New List(Of Guid)
                vid_employee.Add(idEmployee)

                ' The header is built once, and both lists below share it.
                prss_create_date_header(_date_from, _date_to, cls, cls_shiftshedule_config)

                ' The plain rows are loaded first and sorted in place before the colour rows are
                ' loaded.
                cls.lst_shiftshedule_preview = cls_shiftshedule_preview.pusf_load_shiftshedule_preview(_date_from, _date_to, vid_employee)
                prss_sort_lst_shiftshedule_preview(cls.lst_shiftshedule_preview)


                ' Both loads use the same one-element id list and the same date range, so the two
                ' lists describe the same employee and month.
                cls.lst_shiftshedule_preview_color = cls_shiftshedule_preview_color.pusf_load_shiftshedule_preview_color(_date_from, _date_to, _dsgvo, vid_employee)
                ' The colour rows are sorted by the same group-and-name key, so both lists use one
                ' ordering rule.
                prss_sort_lst_shiftshedule_preview_color(cls.lst_shiftshedule_preview_color)

                ' The returned header carries both sorted lists.
                Return cls
            Catch ex As Exception
                ' A failure in either load discards the whole header.
                Throw ex
            End Try
        End Function
        ''' <summary>
        ''' Returns one header per month, January to December, for a single employee. The list
        ''' always has 12 entries, including months without rows, unless a load throws. Rows are not
        ''' sorted here.
        ''' </summary>
        Public Shared Function pusf_GetPreviewData_Employee_Year(idEmployee As Guid, _year As Integer, cls_shiftshedule_config As Shiftshedule_Configuration) As List(Of cls_shiftshedule_preview_header)
            Try
                ' The result list is filled in month order, so index 0 is January and index 11 is
                ' December.
                Dim lst_cls As New List(Of cls_shiftshedule_preview_header)
                ' The one-element id list is built once and reused for all twelve loads.
                Dim vid_employee As New List(Of Guid)
                vid_employee.Add(idEmployee)

                ' Each pass builds an independent header, and nothing carries over from the
                ' previous month.
                For _month As Integer = 1 To 12
                    Dim cls As New cls_shiftshedule_preview_header
                    ' The employee id is stored on every monthly header, so each entry can be used
                    ' on its own.
                    cls._id_employee = idEmployee
                    cls._month = _month
                    cls._year = _year

                    ' For example, with _year 2023 and _month 2, the range is 01.02.2023 to
                    ' 28.02.2023. In 2024 the same month ends on 29.02.2024.
                    Dim _date_from As Date = CDate("01." & _month & "." & _year)
                    Dim _date_to As Date = _date_from.AddMonths(1).AddDays(-1)
                    ' The range is stored on the header, unlike in the single-month builders.
                    cls.Date_from = _date_from
                    cls.Date_to = _date_to

                    ' Each month gets its own header built from its own range.
                    prss_create_date_header(_date_from, _date_to, cls, cls_shiftshedule_config)

                    ' Only the plain list is loaded, and the colour list of each monthly header is
                    ' left as a new instance holds it.
                    cls.lst_shiftshedule_preview = cls_shiftshedule_preview.pusf_load_shiftshedule_preview(_date_from, _date_to, vid_employee)

                    ' In VB, comparing a string to Nothing with = is also true for an empty
                    ' string, so this catches both cases. Only Day_1 of the first row is touched,
                    ' and it gets a tab so that cell is not empty. The Count check guards Item(0)
                    ' when a month has no rows.
                    If cls.lst_shiftshedule_preview.Count > 0 AndAlso CStr(cls.lst_shiftshedule_preview.Item(0).Day_1) = Nothing Then
                        cls.lst_shiftshedule_preview.Item(0).Day_1 = vbTab
                    End If

                    ' The header is added whether or not rows were found, which keeps the twelve
                    ' entries aligned with the months.
                    lst_cls.Add(cls)
                Next

                Return lst_cls
            Catch ex As Exception
                ' One failing month aborts the whole year, and no partial list is returned.
                Throw ex
            End Try
        End Function
        ''' <summary>
        ''' Same as the plain year builder, but it runs over from_month to to_month inclusive. If
        ''' from_month is greater than to_month, the result is an empty list. A bound outside 1 to
        ''' 12 makes CDate throw when that month is reached.
        ''' </summary>
        Public Shared Function pusf_GetPreviewData_Employee_Year_color(idEmployee As Guid, _year As Integer, dsgvo As Boolean, cls_shiftshedule_config As Shiftshedule_Configuration, Optional from_month As Integer = 1, Optional to_month As Integer = 12) As List(Of cls_shiftshedule_preview_header)
            Try
                ' The result list is in ascending month order. For example, from_month 4 and
                ' to_month 6 give three headers, and index 0 is April.
                Dim lst_cls As New List(Of cls_shiftshedule_preview_header)
                ' The one-element id list is shared by every monthly load in the loop.
                Dim vid_employee As New List(Of Guid)
                vid_employee.Add(idEmployee)

                ' Both bounds are inclusive, so equal bounds give exactly one header.
                For _month As Integer = from_month To to_month
                    Dim cls As New cls_shiftshedule_preview_header
                    ' As in the plain year builder, each header stores the employee id, its month
                    ' and its range.
                    cls._id_employee = idEmployee
                    cls._month = _month
                    cls._year = _year

                    Dim _date_from As Date = CDate("01." & _month & "." & _year)
                    Dim _date_to As Date = _date_from.AddMonths(1).AddDays(-1)
                    cls.Date_from = _date_from
                    ' Date_from and Date_to are set before the header is built, just as in the
                    ' plain year builder.
                    cls.Date_to = _date_to

                    ' The header is built for each month on its own, from that month's range.
                    prss_create_date_header(_date_from, _date_to, cls, cls_shiftshedule_config)

                    ' Only the colour list is filled, dsgvo is passed on unchanged, and the rows
                    ' are not sorted.
                    cls.lst_shiftshedule_preview_color = cls_shiftshedule_preview_color.pusf_load_shiftshedule_preview_color(_date_from, _date_to, dsgvo, vid_employee)
                    ' Same empty-cell handling as in the plain year builder: only Day_1 of the
                    ' first row, when empty or Nothing, becomes a tab.
                    If cls.lst_shiftshedule_preview_color.Count > 0 AndAlso CStr(cls.lst_shiftshedule_preview_color.Item(0).Day_1) = Nothing Then
                        cls.lst_shiftshedule_preview_color.Item(0).Day_1 = vbTab
                    End If

                    ' A month without rows is still added, so the list length always equals
                    ' to_month minus from_month plus one when from_month is not greater than
                    ' to_month.
                    lst_cls.Add(cls)
                Next

                Return lst_cls
            Catch ex As Exception
                ' An error in any month ends the loop and reaches the caller.
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Sorts in place by the text of the group number followed directly by the employee name,
        ''' with no separator. Group numbers compare as text, not as numbers. For example, group 10
        ''' with name "Adam" gives "10Adam", which sorts before group 1 "Zoe" ("1Zoe") and before
        ''' group 2 "Ben" ("2Ben").
        ''' </summary>
        Private Shared Sub prss_sort_lst_shiftshedule_preview(ByVal lst_shiftshedule_preview As List(Of cls_shiftshedule_preview))
            Try
                ' The comparison rebuilds both keys on every call and keeps no cached keys between
                ' comparisons.
                lst_shiftshedule_preview.Sort(Function(x As cls_shiftshedule_preview, y As cls_shiftshedule_preview)
                                                  ' The & operator turns a Nothing name into an empty
                                                  ' string, so a row without a name is keyed by its
                                                  ' group text alone. For example, group 3 without a
                                                  ' name gives "3", which sorts before "3Anna".
                                                  Dim group_name_1 = CStr(x.Employee_shiftshedule_group_number) & x.Employee_name
                                                  Dim group_name_2 = CStr(y.Employee_shiftshedule_group_number) & y.Employee_name
                                                  ' String.CompareTo uses the current culture.
                                                  ' List.Sort is not stable, so rows with equal keys
                                                  ' may come out in any order.
                                                  Return group_name_1.CompareTo(group_name_2)
                                              End Function)
            Catch ex As Exception
                ' An exception thrown inside the comparison leaves through here to the builder,
                ' which rethrows it in turn.
                Throw ex
            End Try
        End Sub
        ''' <summary>
        ''' Same key and ordering rules as the plain sort, applied to the colour rows.
        ''' </summary>
        Private Shared Sub prss_sort_lst_shiftshedule_preview_color(ByVal lst_shiftshedule_preview As List(Of cls_shiftshedule_preview_color))
            Try
                ' The key is built the same way as in the plain sort, so the colour rows line up
                ' with the plain rows when both lists hold the same employees.
                lst_shiftshedule_preview.Sort(Function(x As cls_shiftshedule_preview_color, y As cls_shiftshedule_preview_color)
                                                  Dim group_name_1 = CStr(x.Employee_shiftshedule_group_number) & x.Employee_name
                                                  Dim group_name_2 = CStr(y.Employee_shiftshedule_group_number) & y.Employee_name
                                                  ' The comparison uses the current culture and is not
                                                  ' stable, just like the plain sort.
                                                  Return group_name_1.CompareTo(group_name_2)
                                              End Function)
            Catch ex As Exception
                ' Errors from the comparison reach the calling builder.
                Throw ex
            End Try
        End Sub
    End Class
End Class
End Namespace
