' Looks up holidays, maps infocenter user rows, and builds the week-by-week time account layout
' used for yearly and quarterly evaluations. Holidays for a date range are read per calendar year
' from the database, and generated regular holidays fill in any year that has none stored. An
' employee's year is cut into week records from the shift schedule and split wherever a month ends
' inside a week. Flags mark the records that close a month or a quarter, and LZK_Interest reads
' the Quarterly_interest of the n-th quarter-flagged record. Setting a day's hours on a week
' record recomputes its weekly total at once, and setting an interest recomputes its rounded value
' at once.
Imports System.Data.SqlClient

Namespace data
Partial Public Class timetracking
    Partial Public Class cls_regular_holiday
        Inherits database.cls_functions

        ''' <summary>
        ''' Members get the implicit values 0 to 18 in declaration order, so inserting or reordering
        ''' members changes those numbers.
        ''' </summary>
        Public Enum Holiday_Types
            Neujahr
            HeiligeDreiKoenige
            TagDerArbeit
            MariaeHimmelfahrt
            TagDerDeutschenEinheit
            AllerHeiligen
            Weihnachten
            ErsterWeihnachtsfeiertag
            ZweiterWeihnachtsfeiertag
            Silvester
            Ostersonntag
            Ostermontag
            Karfreitag
            ChristiHimmelfahrt
            Pfingstsonntag
            Pfingstmontag
            Fronleichnam
            BussUndBettag
            Reformationstag
        End Enum
        ''' <summary>
        ''' Passed to pusf_create_regular_holidays to choose which regular holidays a year gets when
        ''' the database has none for it; the week-layout methods below always pass Bayern.
        ''' </summary>
        Public Enum Country_States
            BadenWuerttemberg
            Bayern
            Berlin
            Brandenburg
            Bremen
            Hamburg
            Hessen
            MecklenburgVorpommern
            Niedersachsen
            NordrheinWestfalen
            RheinlandPfalz
            Saarland
            Sachsen
            SachsenAnhalt
            SchleswigHolstein
            Thueringen
        End Enum

        Private _holiday_date As Date

        ''' <summary>
        ''' Returns the holidays whose date lies within dateFrom to dateTo, both ends inclusive, for
        ''' one client and location. Each calendar year the range touches is decided on its own. A
        ''' range running from mid-December into January can therefore mix the stored holidays of
        ''' one year with generated ones of the next. If dateFrom is later than dateTo, the loop
        ''' does not run and the list is empty.
        ''' </summary>
        Public Shared Function pusf_get_holidays_for_daterange_from_db(idClient As Guid, idLocation As Guid, dateFrom As Date, dateTo As Date, countryState As Country_States) As List(Of cls_regular_holiday)
            Try
                Dim lstholidays = New List(Of cls_regular_holiday)
                For year As Integer = dateFrom.Year To dateTo.Year
                    ' A year with no stored holidays for this client and location gets the regular
                    ' holidays of countryState. These are added with the same range check as the
                    ' stored holidays below.
                    If prsf_get_holidaycount_from_db(idClient, idLocation, year) = 0 Then
                        lstholidays.AddRange(pusf_create_regular_holidays(idClient, idLocation, countryState, year).FindAll(Function(itm) itm.Holiday_date >= dateFrom AndAlso itm.Holiday_date <= dateTo))
                    Else
                        Dim holidaysOfYear = prsf_get_holidays_from_db(idClient, idLocation, year, 0)
                        For Each itm In holidaysOfYear
                            ' The whole year is loaded and filtered here, so only the first and
                            ' last year of the range are actually trimmed to the requested days.
                            If itm.Holiday_date >= dateFrom AndAlso itm.Holiday_date <= dateTo Then
                                lstholidays.Add(itm)
                            End If
                        Next
                    End If
                Next

                Return lstholidays
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Loads this instance from tbl_sys_holiday by matching holiday_date together with the
        ''' client and location of the current credentials, so same-dated rows of other clients or
        ''' locations are not matched. pus_AcceptChanges then resets the change state to the loaded
        ''' values.
        ''' </summary>
        Public Sub pus_fill(holidaydate As Date)
            Try
                Dim lstitem_value As New List(Of database.cls_item_value)
                lstitem_value.Add(New database.cls_item_value With {.item = "holiday_date", .value = holidaydate})
                lstitem_value.Add(New database.cls_item_value With {.item = "id_client", .value = system_config.pcls_credentials.id_client})
                lstitem_value.Add(New database.cls_item_value With {.item = "id_location", .value = system_config.pcls_credentials.id_location})
                variables.cls_database_global.pus_fill_class(Me, "tbl_sys_holiday",, lstitem_value)
                Me.pus_AcceptChanges()
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Writes this instance to tbl_sys_holiday, locating the row by the current _id;
        ''' pus_AcceptChanges afterwards makes the saved values the new baseline for the next save.
        ''' </summary>
        Public Sub pus_save()
            Try
                Dim lstitem_value As New List(Of database.cls_item_value)
                lstitem_value.Add(New database.cls_item_value With {.item = "id", .value = _id})
                variables.cls_database_global.pus_save_class(Me, "tbl_sys_holiday",, lstitem_value, False)
                Me.pus_AcceptChanges()
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
    End Class

    ''' <summary>
    ''' Maps one row of tbl_sys_infocenter_user; the column names created in puss_Create_Tables
    ''' match the property names used by the fill helpers.
    ''' </summary>
    Public Class Infocenter_User
        Inherits database.cls_functions

#Region "Properties"
        Private _id As Guid
        ''' <summary>
        ''' Each of the four setters hands the backing field, the new value and the property name to
        ''' prs_Property_Changed instead of assigning directly, so every edit goes through the base
        ''' class change handling.
        ''' </summary>
        Property Id As Guid
            Get
                Return _id
            End Get
            Set(value As Guid)
                Me.prs_Property_Changed(_id, value, "Id")
            End Set
        End Property

        Private _id_user As Guid
        Property Id_user As Guid
            Get
                Return _id_user
            End Get
            Set(value As Guid)
                Me.prs_Property_Changed(_id_user, value, "Id_user")
            End Set
        End Property

        ''' <summary>
        ''' Lookup key for pus_Fill; the table limits it to 100 characters and forbids NULL.
        ''' </summary>
        Private _domainname As String
        Property domainname As String
            Get
                Return _domainname
            End Get
            Set(value As String)
                Me.prs_Property_Changed(_domainname, value, "domainname")
            End Set
        End Property

        Private _timetracking As Boolean
        Property timetracking As Boolean
            Get
                Return _timetracking
            End Get
            Set(value As Boolean)
                Me.prs_Property_Changed(_timetracking, value, "timetracking")
            End Set
        End Property
#End Region


#Region "Construct"
        ''' <summary>
        ''' Fields start as Guid.Empty, Nothing and False until a fill method sets them.
        ''' </summary>
        Sub New()

        End Sub

#End Region


#Region "Functions"
        ''' <summary>
        ''' Fills a new list from tbl_sys_infocenter_user with no filter list passed, then accepts
        ''' changes on the whole list so every loaded entry starts unchanged.
        ''' </summary>
        Public Shared Function pusf_fill_list() As List(Of Infocenter_User)
            Try
                Dim lst As New List(Of Infocenter_User)
                variables.cls_database_global.pus_fill_class(lst, "tbl_sys_infocenter_user",,,,, True)
                variables.cls_database_global.pus_Accept_Changes(lst)
                Return lst
            Catch ex As Exception
                Throw ex
            End Try
        End Function


        ''' <summary>
        ''' Filters only on domainname, passing the argument as given; how text comparison behaves
        ''' is left to the database column.
        ''' </summary>
        Public Sub pus_Fill(domainName As String)
            Try
                Dim lstFilter = New List(Of database.cls_item_value)
                lstFilter.Add(New database.cls_item_value With {.item = "domainname", .value = domainName})
                variables.cls_database_global.pus_fill_class(Me, "tbl_sys_infocenter_user",, lstFilter)
                Me.pus_AcceptChanges()
            Catch ex As Exception
                Throw ex
            End Try
        End Sub


#End Region

#Region "Databaseupdates"

        ''' <summary>
        ''' Creates the table only when puf_check_table_exists reports it missing, so repeated calls
        ''' leave an existing table as it is; existing tables are not altered here.
        ''' </summary>
        Public Shared Sub puss_Create_Tables()
            Try

                If variables.cls_database_global.puf_check_table_exists("tbl_sys_infocenter_user") = False Then
                    ' id defaults to newid() and is the primary key; the other three columns are
                    ' NOT NULL, so any insert has to supply id_user, domainname and timetracking.
                    Dim strsql = "CREATE TABLE tbl_sys_infocenter_user (
                                                id uniqueidentifier Not NULL Default newid() PRIMARY KEY, 
                                                id_user uniqueidentifier NOT NULL, 
                                                domainname nvarchar(100) NOT NULL,
                                                timetracking bit NOT NULL)"
                    variables.cls_database_global.puf_create_table(strsql)
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

#End Region

    End Class

    ''' <summary>
    ''' One entry per employee, holding the quarterly interest taken from the week layout and a
    ''' rounded copy of it.
    ''' </summary>
    Public Class LZK_Interest
        Private _id_employee As Guid
        Property Id_employee() As Guid
            Get
                Return _id_employee
            End Get
            Set(ByVal Value As Guid)
                _id_employee = Value
            End Set
        End Property

        Private _employee_name As String
        Property Employee_name() As String
            Get
                Return _employee_name
            End Get
            Set(ByVal Value As String)
                _employee_name = Value
            End Set
        End Property

        Private _interest As Decimal
        Property Interest() As Decimal
            Get
                Return _interest
            End Get
            Set(ByVal Value As Decimal)
                _interest = Value
                ' Keeps Interest_roundet in step with Interest, so a value written directly to
                ' Interest_roundet lasts only until the next Interest assignment.
                prs_round_interest()
            End Set
        End Property

        Private _interest_roundet As Decimal
        Property Interest_roundet() As Decimal
            Get
                Return _interest_roundet
            End Get
            Set(ByVal Value As Decimal)
                _interest_roundet = Value
            End Set
        End Property

        ''' <summary>
        ''' Rounds up to the next tenth whenever the hundredths digit is not zero. Example: 1.234
        ''' becomes 123.4, then 123, then 120, and the result is 1.2 plus 0.1, which gives 1.3. An
        ''' Interest of 0 gives 0.
        ''' </summary>
        Public Sub prs_round_interest()
            Try
                Dim decInterest As Decimal = _interest
                decInterest = decInterest * 100
                ' Converting Decimal to Integer rounds to the nearest value with ties to even, so
                ' 123.4 gives 123 and 123.5 gives 124. A scaled value outside the Integer range
                ' throws an OverflowException.
                Dim intInterest As Integer = decInterest
                Dim intpos As Integer = intInterest.ToString.Length - 1
                ' The digit is read from the text of the number, so for negative values the minus
                ' sign is skipped: -1.23 gives digit 3, then -120, and the result is -1.2 plus
                ' 0.1, which gives -1.1.
                Dim intlast_digit As Integer = intInterest.ToString.Substring(intpos)
                If intlast_digit > 0 Then
                    intInterest = intInterest - intlast_digit
                    ' intInterest / 100 is floating-point division plus a Double 0.1, and the sum
                    ' is converted back to Decimal when Interest_roundet is assigned.
                    decInterest = (intInterest / 100) + 0.1
                Else
                    ' This divides the scaled, unrounded decimal, so the result equals the
                    ' original Interest. For example, 1.204 becomes 120.4 and then 120, which ends
                    ' in 0, so the result is 1.204.
                    decInterest = decInterest / 100
                End If
                Interest_roundet = decInterest
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Builds the full-year layout for every employee that the list fill returns and reads the
        ''' Quarterly_interest left on the week records. Quarter 1 takes the first record flagged
        ''' Quarter, quarter 2 the second, and so on. An employee with fewer flagged records than
        ''' quarter keeps Interest and Interest_roundet at 0, because the setter never runs.
        ''' </summary>
        Public Shared Function pusf_fill_list_lzk_interest(quarter As Integer, year As Integer, cls_timecalc_config As cls_timecalculation_configuration) As List(Of LZK_Interest)
            Try
                Dim lst_lzk_weeks = LZK_Week.pusf_fill_lzk_week_list(year, cls_timecalc_config)
                Dim lst_lzk_interest As New List(Of LZK_Interest)
                For Each week_emp In lst_lzk_weeks
                    Dim emp_interest = New LZK_Interest()
                    emp_interest.Employee_name = week_emp.Employee_name
                    emp_interest.Id_employee = week_emp.Id_employee
                    Dim q As Integer = 0
                    For Each itm In week_emp.lst_lzk_week
                        If itm.Quarter Then
                            q = q + 1
                            If q = quarter Then
                                emp_interest.Interest = itm.Quarterly_interest
                                ' Stops at the first match, so later flagged records of the same
                                ' employee are never read.
                                Exit For
                            End If
                        End If
                    Next
                    lst_lzk_interest.Add(emp_interest)
                Next
                Return lst_lzk_interest
            Catch ex As Exception
                Throw ex
            End Try
        End Function
    End Class

    Partial Public Class LZK_Week
        Private _id As Guid
        Property Id() As Guid
            Get
                Return _id
            End Get
            Set(ByVal Value As Guid)
                _id = Value
            End Set
        End Property

        Private _id_employee As Guid
        Property Id_employee() As Guid
            Get
                Return _id_employee
            End Get
            Set(ByVal Value As Guid)
                _id_employee = Value
            End Set
        End Property

        Private _employee_name As String
        Property Employee_name() As String
            Get
                Return _employee_name
            End Get
            Set(ByVal Value As String)
                _employee_name = Value
            End Set
        End Property

        ''' <summary>
        ''' Calendar month of the record's days; a week cut at a month boundary yields two records
        ''' with different Month values.
        ''' </summary>
        Private _month As Integer
        Property Month() As Integer
            Get
                Return _month
            End Get
            Set(ByVal Value As Integer)
                _month = Value
            End Set
        End Property

        Private _year As Integer
        Property Year() As Integer
            Get
                Return _year
            End Get
            Set(ByVal Value As Integer)
                _year = Value
            End Set
        End Property

        Private _date_from As Date
        Property Date_from() As Date
            Get
                Return _date_from
            End Get
            Set(ByVal Value As Date)
                _date_from = Value
            End Set
        End Property

        Private _date_to As Date
        Property Date_to() As Date
            Get
                Return _date_to
            End Get
            Set(ByVal Value As Date)
                _date_to = Value
            End Set
        End Property

        ''' <summary>
        ''' Holds the loop's week index, or, for a leading record before week 1, the culture-based
        ''' week number of the previous 31 December.
        ''' </summary>
        Private _calendar_week As Integer
        Property Calendar_week() As Integer
            Get
                Return _calendar_week
            End Get
            Set(ByVal Value As Integer)
                _calendar_week = Value
            End Set
        End Property
#Region "Worktime"

        Private _monday As Decimal
        Property Monday() As Decimal
            Get
                Return _monday
            End Get
            Set(ByVal Value As Decimal)
                _monday = Value
                ' Every day setter triggers a full recomputation, so Hour_week always reflects all
                ' seven current day values.
                prs_calculate_worked_weekhours()
            End Set
        End Property

        Private _monday_worth As String
        Property Monday_worth() As String
            Get
                Return _monday_worth
            End Get
            Set(ByVal Value As String)
                _monday_worth = Value
            End Set
        End Property

        Private _tuesday As Decimal
        Property Tuesday() As Decimal
            Get
                Return _tuesday
            End Get
            Set(ByVal Value As Decimal)
                _tuesday = Value
                prs_calculate_worked_weekhours()
            End Set
        End Property

        Private _tuesday_worth As String
        Property Tuesday_worth() As String
            Get
                Return _tuesday_worth
            End Get
            Set(ByVal Value As String)
                _tuesday_worth = Value
            End Set
        End Property

        Private _wednesday As Decimal
        Property Wednesday() As Decimal
            Get
                Return _wednesday
            End Get
            Set(ByVal Value As Decimal)
                _wednesday = Value
                prs_calculate_worked_weekhours()
            End Set
        End Property

        Private _wednesday_worth As String
        Property Wednesday_worth() As String
            Get
                Return _wednesday_worth
            End Get
            Set(ByVal Value As String)
                _wednesday_worth = Value
            End Set
        End Property

        Private _thursday As Decimal
        Property Thursday() As Decimal
            Get
                Return _thursday
            End Get
            Set(ByVal Value As Decimal)
                _thursday = Value
                prs_calculate_worked_weekhours()
            End Set
        End Property

        Private _thursday_worth As String
        Property Thursday_worth() As String
            Get
                Return _thursday_worth
            End Get
            Set(ByVal Value As String)
                _thursday_worth = Value
            End Set
        End Property

        Private _friday As Decimal
        Property Friday() As Decimal
            Get
                Return _friday
            End Get
            Set(ByVal Value As Decimal)
                _friday = Value
                prs_calculate_worked_weekhours()
            End Set
        End Property

        Private _friday_worth As String
        Property Friday_worth() As String
            Get
                Return _friday_worth
            End Get
            Set(ByVal Value As String)
                _friday_worth = Value
            End Set
        End Property

        Private _saturday As Decimal
        Property Saturday() As Decimal
            Get
                Return _saturday
            End Get
            Set(ByVal Value As Decimal)
                _saturday = Value
                prs_calculate_worked_weekhours()
            End Set
        End Property

        Private _saturday_worth As String
        Property Saturday_worth() As String
            Get
                Return _saturday_worth
            End Get
            Set(ByVal Value As String)
                _saturday_worth = Value
            End Set
        End Property

        Private _sunday As Decimal
        Property Sunday() As Decimal
            Get
                Return _sunday
            End Get
            Set(ByVal Value As Decimal)
                _sunday = Value
                prs_calculate_worked_weekhours()
            End Set
        End Property

        Private _sunday_worth As String
        Property Sunday_worth() As String
            Get
                Return _sunday_worth
            End Get
            Set(ByVal Value As String)
                _sunday_worth = Value
            End Set
        End Property

        ''' <summary>
        ''' A value written directly here is replaced as soon as any day property is set.
        ''' </summary>
        Private _hour_week As Decimal
        Property Hour_week() As Decimal
            Get
                Return _hour_week
            End Get
            Set(ByVal Value As Decimal)
                _hour_week = Value
            End Set
        End Property

        Private _lzk_week As Decimal
        Property Lzk_week() As Decimal
            Get
                Return _lzk_week
            End Get
            Set(ByVal Value As Decimal)
                _lzk_week = Value
            End Set
        End Property
#End Region
        Private _week_duty_time As Decimal
        Property Week_duty_time() As Decimal
            Get
                Return _week_duty_time
            End Get
            Set(ByVal Value As Decimal)
                _week_duty_time = Value
            End Set
        End Property

        Private _hour_month As Decimal
        Property Hour_month() As Decimal
            Get
                Return _hour_month
            End Get
            Set(ByVal Value As Decimal)
                _hour_month = Value
            End Set
        End Property

        Private _lzk_month As Decimal
        Property Lzk_month() As Decimal
            Get
                Return _lzk_month
            End Get
            Set(ByVal Value As Decimal)
                _lzk_month = Value
            End Set
        End Property

        Private _ue_month As Decimal
        Property Ue_month() As Decimal
            Get
                Return _ue_month
            End Get
            Set(ByVal Value As Decimal)
                _ue_month = Value
            End Set
        End Property

        Private _lzk_month_2 As Decimal
        Property Lzk_month_2() As Decimal
            Get
                Return _lzk_month_2
            End Get
            Set(ByVal Value As Decimal)
                _lzk_month_2 = Value
            End Set
        End Property


        Private _lzk_time As Decimal
        Property Lzk_Time() As Decimal
            Get
                Return _lzk_time
            End Get
            Set(ByVal Value As Decimal)
                _lzk_time = Value
            End Set
        End Property

        Private _lzk_time_summary As Decimal
        Property Lzk_time_summary() As Decimal
            Get
                Return _lzk_time_summary
            End Get
            Set(ByVal Value As Decimal)
                _lzk_time_summary = Value
            End Set
        End Property

        ''' <summary>
        ''' True on the record that closes a month; prsf_create_lzk_weeks sets it on the earlier
        ''' part of a month-split week, on a week ending exactly at a month end, and on the final
        ''' record of the year.
        ''' </summary>
        Private _monthworth As Boolean
        Property Monthworth() As Boolean
            Get
                Return _monthworth
            End Get
            Set(ByVal Value As Boolean)
                _monthworth = Value
            End Set
        End Property

        Private _quarterly_interest As Decimal
        Property Quarterly_interest() As Decimal
            Get
                Return _quarterly_interest
            End Get
            Set(ByVal Value As Decimal)
                _quarterly_interest = Value
            End Set
        End Property

        ''' <summary>
        ''' True on month-closing records of months 3, 6, 9 and 12 and on the final record of the
        ''' year; LZK_Interest counts these records to find a quarter.
        ''' </summary>
        Private _quarter As Boolean
        Property Quarter() As Boolean
            Get
                Return _quarter
            End Get
            Set(ByVal Value As Boolean)
                _quarter = Value
            End Set
        End Property

        ''' <summary>
        ''' Only positive day values count, and each is rounded to 2 decimals before adding.
        ''' Example: Monday 8, Tuesday -2 and Wednesday 7.5 give 15.5.
        ''' </summary>
        Private Sub prs_calculate_worked_weekhours()
            Try
                _hour_week = 0
                If _monday > 0 Then _hour_week += functions.pusf_round(_monday, 2)
                If _tuesday > 0 Then _hour_week += functions.pusf_round(_tuesday, 2)
                If _wednesday > 0 Then _hour_week += functions.pusf_round(_wednesday, 2)
                If _thursday > 0 Then _hour_week += functions.pusf_round(_thursday, 2)
                If _friday > 0 Then _hour_week += functions.pusf_round(_friday, 2)
                If _saturday > 0 Then _hour_week += functions.pusf_round(_saturday, 2)
                If _sunday > 0 Then _hour_week += functions.pusf_round(_sunday, 2)
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Builds the layout for one employee and one year, always with Bayern holidays. If the
        ''' schedule holds no employee with idEmployee, the returned LZK_Week_Employee has none of
        ''' the fields below assigned.
        ''' </summary>
        Public Shared Function pusf_get_lzk_week_employee(idEmployee As Guid, year As Integer, cls_timecalc_config As cls_timecalculation_configuration) As LZK_Week_Employee

            Try
                Dim lstholidays = cls_regular_holiday.pusf_get_holidays_for_year_from_db(system_config.pcls_credentials.id_client, system_config.pcls_credentials.id_location, year, cls_regular_holiday.Country_States.Bayern)


                Dim cls_shiftschedule = New Shiftshedule
                ' The year bounds are built as day.month.year text and parsed with the current
                ' culture, so that culture must read dd.MM.yyyy; with a month-first culture,
                ' 31.12. cannot be parsed.
                cls_shiftschedule.pus_Fill(CDate("01.01." & year.ToString), CDate("31.12." & year.ToString), idEmployee)

                ' The week count decides how many loop steps prsf_create_lzk_weeks runs and which
                ' step becomes the year-end record.
                Dim cnt_weeks As Integer = timetracking_functions.pusf_GetNumberOfWeeks(year)
                Dim lzk_week_emp = New LZK_Week_Employee

                For Each employee In cls_shiftschedule.List_Shiftshedule_Employee
                    If idEmployee = employee.id Then
                        With lzk_week_emp
                            .Id_employee = employee.id
                            .Employee_name = employee.Name & ", " & employee.Firstname
                            .Employee_number = employee.Number
                            .Target_worktime = employee.Regular_worktime_week
                            ' This uses the carry-over overload taking an id and a year, while
                            ' pusf_fill_lzk_week_list uses the overload taking an end date and the
                            ' configuration.
                            .Lzk_previous_year = timetracking_functions.pusf_get_current_overtime_to_enddate(employee.id, year)
                            ' Weeks are created first; holidays, day values and monthly values are
                            ' then written in this order onto the same list.
                            .lst_lzk_week = prsf_create_lzk_weeks(employee, cnt_weeks, year)
                            prss_set_holiday_for_lzk_week(.lst_lzk_week, lstholidays)
                            prss_set_work_worth_to_lzk_week(.lst_lzk_week, employee)
                            prss_set_work_worth_month(lzk_week_emp, cls_timecalc_config, year, idEmployee)
                        End With
                    End If
                Next
                Return lzk_week_emp
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Same layout as pusf_get_lzk_week_employee, but the schedule is filled with Guid.Empty as
        ''' the employee argument. Only employees with Statistic_lzk set get an entry.
        ''' </summary>
        Public Shared Function pusf_fill_lzk_week_list(year As Integer, cls_timecalc_config As cls_timecalculation_configuration) As List(Of LZK_Week_Employee)

            Try
                Dim lstholidays = cls_regular_holiday.pusf_get_holidays_for_year_from_db(system_config.pcls_credentials.id_client, system_config.pcls_credentials.id_location, year, cls_regular_holiday.Country_States.Bayern)
                Dim cls_shiftschedule = New Shiftshedule
                cls_shiftschedule.pus_Fill(CDate("01.01." & year.ToString), CDate("31.12." & year.ToString), Guid.Empty)

                Dim cnt_weeks As Integer = timetracking_functions.pusf_GetNumberOfWeeks(year)
                Dim lst_lzk_weeks As New List(Of LZK_Week_Employee)

                For Each employee In cls_shiftschedule.List_Shiftshedule_Employee
                    If employee.Statistic_lzk Then
                        Dim lzk_week_emp = New LZK_Week_Employee
                        With lzk_week_emp
                            .Id_employee = employee.id
                            .Employee_name = employee.Name & ", " & employee.Firstname
                            .Employee_number = employee.Number
                            .Target_worktime = employee.Regular_worktime_week
                            ' Carry-over is taken up to 1 January of the evaluated year, using the
                            ' passed configuration.
                            .Lzk_previous_year = timetracking_functions.pusf_get_current_overtime_to_enddate(employee.id, CDate("01.01." & year.ToString), cls_timecalc_config)
                            .lst_lzk_week = prsf_create_lzk_weeks(employee, cnt_weeks, year)
                            prss_set_holiday_for_lzk_week(.lst_lzk_week, lstholidays)
                            prss_set_work_worth_to_lzk_week(.lst_lzk_week, employee)
                            prss_set_work_worth_month(lzk_week_emp, cls_timecalc_config, year, employee.id)
                        End With
                        lst_lzk_weeks.Add(lzk_week_emp)
                    End If
                Next
                Return lst_lzk_weeks
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Cuts the year into records: an optional leading record for days before week 1, one
        ''' record per week that stays within a month, two records for a week crossing a month end,
        ''' and a final record running to 31 December. Records are added in date order.
        ''' </summary>
        Private Shared Function prsf_create_lzk_weeks(employee As staff.cls_employee, numberOfWeeks As Integer, year As Integer) As List(Of LZK_Week)

            Try
                Dim lst_lzk_weeks As New List(Of LZK_Week)
                ' When week 1 starts after 1 January, the days from 1 January up to the day before
                ' week 1 get their own record.
                If timetracking_functions.pusf_GetFirstDayOfWeek(1, year) > CDate("01.01." & year.ToString) Then
                    Dim lzk_week_prev_year = New LZK_Week
                    With lzk_week_prev_year
                        .Id = Guid.NewGuid
                        ' This record counts as the previous year and carries the week number of
                        ' the previous 31 December, because Kalenderwoche is given the day before
                        ' Date_from.
                        .Year = year - 1
                        .Id_employee = employee.id
                        .Employee_name = employee.Firstname & ", " & employee.Name
                        .Date_from = CDate("01.01." & year.ToString)
                        .Date_to = DateAdd(DateInterval.Day, -1, timetracking_functions.pusf_GetFirstDayOfWeek(1, year))
                        .Calendar_week = Kalenderwoche(DateAdd(DateInterval.Day, -1, .Date_from))
                        .Month = 1
                    End With
                    lst_lzk_weeks.Add(lzk_week_prev_year)
                End If

                For i = 1 To numberOfWeeks
                    ' This unclamped week start drives the split scan below, while Date_from comes
                    ' from pusf_get_startdate_from_calendarWeek and is clamped to 1 January.
                    Dim date_from_calendar_week = timetracking_functions.pusf_GetFirstDayOfWeek(i, year)
                    If i < numberOfWeeks Then

                        Dim lzk_week_add_month As LZK_Week = Nothing

                        Dim cur_lzk_week = New LZK_Week
                        With cur_lzk_week
                            .Id = Guid.NewGuid
                            .Id_employee = employee.id
                            .Employee_name = employee.Firstname & ", " & employee.Name
                            .Calendar_week = i
                            .Date_from = timetracking_functions.pusf_get_startdate_from_calendarWeek(i, year)
                            ' A week starting in December of the previous year begins on 1 January
                            ' instead, so no record reaches back into the prior year.
                            If CDate(.Date_from) < CDate("01.01." & year.ToString) Then .Date_from = CDate("01.01." & year.ToString)
                            .Year = year

                            '---Monat neu wenn Trennung
                            .Month = CDate(.Date_from).Month

                            ' True when the week runs into the next month, or ends exactly on a
                            ' month's last day because the day 7 days later is in the next month.
                            ' Example: a week starting on Monday the 24th of a 30-day month ends
                            ' on the 30th, so only the plus-7 test fires.
                            If CDate(.Date_from).AddDays(6).Month <> CDate(.Date_from).Month OrElse CDate(.Date_from).AddDays(7).Month <> CDate(.Date_from).Month Then
                                .Monthworth = True
                                ' Months 3, 6, 9 and 12 close a quarter; the flag goes on the part
                                ' of the week before the month change.
                                If .Month Mod 3 = 0 Then .Quarter = True

                                Dim d As Date = CDate(date_from_calendar_week)
                                Dim date_to_calendar_week As Date = CDate(date_from_calendar_week).AddDays(6)
                                ' Walks the seven days and stops at the first one whose month
                                ' differs from the week start; that day begins the second record.
                                Do While d <= date_to_calendar_week
                                    If date_from_calendar_week.Month <> d.Month Then
                                        ' The clone is taken after Month, Monthworth and Quarter
                                        ' were set, so these are reset on the later part, leaving
                                        ' only the earlier part to close the month.
                                        lzk_week_add_month = cur_lzk_week.Clone
                                        lzk_week_add_month.Id = Guid.NewGuid
                                        lzk_week_add_month.Date_from = d
                                        lzk_week_add_month.Date_to = date_to_calendar_week
                                        With lzk_week_add_month
                                            .Month = .Date_from.Month
                                            .Monthworth = False
                                            .Quarter = False
                                        End With
                                        ' Example: a week starting on Monday the 29th of a 30-day
                                        ' month gives this record the 29th to the 30th, and the
                                        ' clone covers the 1st to the 5th of the next month.
                                        cur_lzk_week.Date_to = d.AddDays(-1)

                                        Exit Do
                                    End If
                                    d = d.AddDays(1)
                                Loop
                                ' No day changed month, because the week ends on the month's last
                                ' day, so this record covers the whole week.
                                If cur_lzk_week.Date_to = Nothing Then cur_lzk_week.Date_to = date_to_calendar_week
                            Else
                                ' A week lying entirely inside one month runs from its start date
                                ' through 6 days later.
                                .Date_to = timetracking_functions.pusf_get_startdate_from_calendarWeek(i, year).AddDays(6)
                            End If
                        End With
                        lst_lzk_weeks.Add(cur_lzk_week)
                        If lzk_week_add_month IsNot Nothing Then lst_lzk_weeks.Add(lzk_week_add_month)
                    Else
                        Dim lzk_week_end_year = New LZK_Week
                        With lzk_week_end_year
                            .Id = Guid.NewGuid
                            .Id_employee = employee.id
                            .Employee_name = employee.Firstname & ", " & employee.Name
                            .Calendar_week = numberOfWeeks
                            .Date_from = timetracking_functions.pusf_get_startdate_from_calendarWeek(numberOfWeeks, year)
                            ' The last week always ends on 31 December, even if the calendar week
                            ' runs on into January.
                            .Date_to = CDate("31.12." & year)
                            .Year = year
                            .Month = .Date_from.Month
                        End With
                        lst_lzk_weeks.Add(lzk_week_end_year)
                    End If
                Next

                ' The final record closes both December and the fourth quarter. This assumes the
                ' list is not empty: with no leading record and numberOfWeeks below 1, the index
                ' would be -1 and throw.
                lst_lzk_weeks(lst_lzk_weeks.Count - 1).Monthworth = True
                lst_lzk_weeks(lst_lzk_weeks.Count - 1).Quarter = True

                Return lst_lzk_weeks
            Catch ex As Exception
                Throw ex
            End Try
        End Function


        ''' <summary>
        ''' The week number follows the current culture's CalendarWeekRule and FirstDayOfWeek, so
        ''' the same date can get a different number under another thread culture.
        ''' </summary>
        Private Shared Function Kalenderwoche(ByVal Datum As DateTime) As Integer

            Dim Cult As System.Globalization.CultureInfo = System.Globalization.CultureInfo.CurrentCulture()
            Return Cult.Calendar.GetWeekOfYear(Datum, Cult.DateTimeFormat.CalendarWeekRule, Cult.DateTimeFormat.FirstDayOfWeek)

        End Function

    End Class

End Class
End Namespace
