Imports ixledor.[global].data.timetracking.cls_shift_plan_entry.Day_numbers
Imports Infragistics.Win.UltraWinGrid
Imports ixledor.[global].data.staff
Imports Independentsoft.Office
Imports Independentsoft.Office.Spreadsheet
Imports Infragistics.Win.UltraWinEditors

Namespace data
Partial Public Class timetracking
    Partial Public Class cls_shiftshedule_worth_statistics_percent

        ''' <summary>
        ''' Holds, for September to December and for the whole year, a month value, a workday count
        ''' and a percentage of the value over the workdays, plus days without sickness and a last
        ''' day. Setting a month value or its workday count recomputes the percentage through
        ''' prf_get_procent, so whichever of the pair is set last fixes the result, and a directly
        ''' set percentage lasts only until the next such change. Workday counts come from
        ''' prsf_get_workday_count_of_month, which walks a month day by day, skips weekends, and
        ''' reduces holidays by their worth.
        ''' </summary>
        Public Property September_procent() As Decimal
            Get
                Return _september_procent
            End Get
            Set(ByVal value As Decimal)
                ' Setting this directly replaces the computed percentage. A later change to
                ' September_workday_count recomputes it from _september and the new count.
                _september_procent = value
            End Set
        End Property
        Public Property September_workday_count() As Decimal
            Get
                Return _september_workday_count
            End Get
            Set(ByVal value As Decimal)
                _september_workday_count = value
                ' Recomputes with the current _september value, so the two fields may be set in
                ' either order. For example, _september 3 and a workday count of 20 give 15.
                _september_procent = prf_get_procent(_september, _september_workday_count)
            End Set
        End Property
        Public Property October() As Decimal
            Get
                Return _october
            End Get
            Set(ByVal value As Decimal)
                _october = value
                ' Reads _october_workday_count as it stands; if that is still 0, the percentage
                ' stays 0 until the workday count is set.
                _october_procent = prf_get_procent(_october, _october_workday_count)
            End Set
        End Property
        Public Property October_procent() As Decimal
            Get
                Return _october_procent
            End Get
            Set(ByVal value As Decimal)
                ' Overwritten again by the next change to October or October_workday_count.
                _october_procent = value
            End Set
        End Property
        Public Property October_workday_count() As Decimal
            Get
                Return _october_workday_count
            End Get
            Set(ByVal value As Decimal)
                _october_workday_count = value
                _october_procent = prf_get_procent(_october, _october_workday_count)
            End Set
        End Property

        Public Property November() As Decimal
            Get
                Return _november
            End Get
            Set(ByVal value As Decimal)
                _november = value
                ' Same pairing as the other months: the value and the workday count each trigger a
                ' recomputation of _november_procent.
                _november_procent = prf_get_procent(_november, _november_workday_count)
            End Set
        End Property
        Public Property November_procent() As Decimal
            Get
                Return _november_procent
            End Get
            Set(ByVal value As Decimal)
                _november_procent = value
            End Set
        End Property
        Public Property November_workday_count() As Decimal
            Get
                Return _november_workday_count
            End Get
            Set(ByVal value As Decimal)
                _november_workday_count = value
                _november_procent = prf_get_procent(_november, _november_workday_count)
            End Set
        End Property
        Public Property December() As Decimal
            Get
                Return _december
            End Get
            Set(ByVal value As Decimal)
                _december = value
                ' December follows the same rule. A zero on either side yields a percentage of 0.
                _december_procent = prf_get_procent(_december, _december_workday_count)
            End Set
        End Property
        Public Property December_procent() As Decimal
            Get
                Return _december_procent
            End Get
            Set(ByVal value As Decimal)
                _december_procent = value
            End Set
        End Property
        Public Property December_workday_count() As Decimal
            Get
                Return _december_workday_count
            End Get
            Set(ByVal value As Decimal)
                _december_workday_count = value
                _december_procent = prf_get_procent(_december, _december_workday_count)
            End Set
        End Property

        Public Property Year() As Decimal
            Get
                Return _year
            End Get
            Set(ByVal value As Decimal)
                _year = value
                ' The year totals use the same formula as the months, so Year and
                ' Year_workday_count are expected to be sums over the same period.
                _year_procent = prf_get_procent(_year, _year_workday_count)
            End Set
        End Property
        Public Property Year_procent() As Decimal
            Get
                Return _year_procent
            End Get
            Set(ByVal value As Decimal)
                _year_procent = value
            End Set
        End Property
        Public Property Year_workday_count() As Decimal
            Get
                Return _year_workday_count
            End Get
            Set(ByVal value As Decimal)
                _year_workday_count = value
                ' Setting the yearly workday count after Year gives the final yearly percentage,
                ' for example 12 over 220 gives 5.45.
                _year_procent = prf_get_procent(_year, _year_workday_count)
            End Set
        End Property

        Public Property Days_without_sickness() As Decimal
            Get
                Return _days_without_sickness
            End Get
            Set(ByVal value As Decimal)
                ' This value is stored only and does not feed any percentage.
                _days_without_sickness = value
            End Set
        End Property

        Public Property Last_day() As Nullable(Of DateTime)
            Get
                ' Both branches yield the stored value, so Nothing comes back when no last day is
                ' set.
                If Me._last_day.HasValue Then
                    Return Me._last_day.Value
                Else
                    Return Me._last_day
                End If
            End Get
            Set(value As Nullable(Of DateTime))
                Me._last_day = value
            End Set
        End Property

        ''' <summary>
        ''' Returns sick_days as a percentage of workdays, rounded to two places by pusf_round. A
        ''' zero in either argument returns 0 before the division, so a zero workday count never
        ''' divides. Example: 2.5 over 21 gives 0.11904… times 100, which rounds to 11.9.
        ''' </summary>
        Private Function prf_get_procent(ByVal sick_days As Decimal, ByVal workdays As Decimal) As Decimal
            Try
                If workdays = 0 OrElse sick_days = 0 Then
                    Return 0
                End If
                ' The division is done in Decimal and converted to Double only for rounding, and
                ' the result returns as Decimal.
                Return pusf_round(Convert.ToDouble(sick_days / workdays * 100), 2)


            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Counts weekdays from the first of the month up to, but not including, the first of the
        ''' next month. For an inactive employee who left within that month, the count stops at the
        ''' exit date. Weekday holidays add 1 minus their Worth instead of 1.
        ''' </summary>
        Private Shared Function prsf_get_workday_count_of_month(ByVal month As Integer, ByVal year As Integer, ByVal employee As staff.cls_employee) As Decimal
            Try
                ' The start date is parsed from a day.month.year string by CDate, so it relies on
                ' the current culture reading dotted dates day first.
                Dim dt_start As DateTime = CDate("01." + month.ToString + "." + year.ToString)
                Dim dt_ende As DateTime = dt_start.AddMonths(1)
                ' If Exit_date is Nothing, the lifted comparison is Nothing and the If treats it
                ' as False, so the full month is counted.
                If dt_ende > employee.Exit_date AndAlso employee.Inactive Then
                    ' The exit date is before the next month's start but in another month, so the
                    ' employee left earlier and no workdays remain.
                    If employee.Exit_date.HasValue AndAlso employee.Exit_date.Value.Month <> month Then
                        Return 0
                    End If
                    ' The loop stops before dt_ende, so a time-free exit date on the 15th counts
                    ' days 1 to 14 only.
                    dt_ende = CType(employee.Exit_date, DateTime)
                End If

                ' Holidays are always fetched for Bayern, for the client and location in
                ' pcls_credentials.
                Dim holidays As List(Of cls_regular_holiday) = cls_regular_holiday.pusf_get_holidays_for_month_from_db(pcls_credentials.id_client, pcls_credentials.id_location, month, year, cls_regular_holiday.Country_States.Bayern)

                Dim TotalDaysInMonth As Integer = dt_ende.Subtract(dt_start).Days
                Dim workd_day_count As Decimal = 0
                Dim sunday_count As Integer = 0
                Dim holiday_count As Integer = 0
                Dim day_counter As Integer = 0
                Dim is_holiday As Boolean = False


                While dt_start < dt_ende
                    ' Saturdays and Sundays are skipped entirely. A holiday falling on a weekend
                    ' therefore changes nothing.
                    If dt_start.DayOfWeek = DayOfWeek.Saturday OrElse dt_start.DayOfWeek = DayOfWeek.Sunday Then
                        sunday_count += 1
                    Else
                        is_holiday = False
                        For Each holiday As cls_regular_holiday In holidays
                            ' This is an exact DateTime comparison, so a holiday stored with a
                            ' time part would not match. Only the first matching holiday is used.
                            If holiday.Holiday_date = dt_start Then
                                holiday_count += holiday.Worth
                                ' A half holiday with Worth 0.5 adds 0.5 workdays. A Worth of 1 or
                                ' more adds nothing.
                                If holiday.Worth < 1 Then
                                    workd_day_count += 1 - holiday.Worth
                                End If
                                is_holiday = True
                                Exit For
                            End If
                        Next
                        ' An ordinary weekday with no matching holiday counts as one full workday.
                        If Not is_holiday Then
                            workd_day_count += 1
                        End If
                    End If
                    day_counter += 1
                    dt_start = dt_start.AddDays(1)

                End While
                ' Example: a month of 22 weekdays containing one full and one half holiday returns
                ' 20.5.
                Return workd_day_count

            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Loads the employee by id with pus_Fill and then counts exactly as the private overload
        ''' does, so changes to the counting rules have to be made in both.
        ''' </summary>
        Public Shared Function prsf_get_workday_count_of_month(ByVal month As Integer, ByVal year As Integer, ByVal Idemployee As Guid) As Decimal
            Try
                Dim employee As New cls_employee
                employee.pus_Fill(Idemployee)
                Dim dt_start As DateTime = CDate("01." + month.ToString + "." + year.ToString)
                Dim dt_ende As DateTime = dt_start.AddMonths(1)
                If dt_ende > employee.Exit_date AndAlso employee.Inactive Then
                    If employee.Exit_date.HasValue AndAlso employee.Exit_date.Value.Month <> month Then
                        ' This is the same early exit as in the private overload: the employee
                        ' left in a month before this one.
                        Return 0
                    End If
                    dt_ende = CType(employee.Exit_date, DateTime)
                End If

                ' These are the same Bayern holidays for the credentials' client and location,
                ' fetched once per call.
                Dim holidays As List(Of cls_regular_holiday) = cls_regular_holiday.pusf_get_holidays_for_month_from_db(pcls_credentials.id_client, pcls_credentials.id_location, month, year, cls_regular_holiday.Country_States.Bayern)

                Dim TotalDaysInMonth As Integer = dt_ende.Subtract(dt_start).Days
                Dim workd_day_count As Decimal = 0
                Dim sunday_count As Integer = 0
                Dim holiday_count As Integer = 0
                Dim day_counter As Integer = 0
                Dim is_holiday As Boolean = False


                While dt_start < dt_ende
                    If dt_start.DayOfWeek = DayOfWeek.Saturday OrElse dt_start.DayOfWeek = DayOfWeek.Sunday Then
                        sunday_count += 1
                    Else
                        is_holiday = False
                        For Each holiday As cls_regular_holiday In holidays
                            ' A weekday matching a holiday date uses that holiday's Worth. The day
                            ' counts fully only when no holiday matches.
                            If holiday.Holiday_date = dt_start Then
                                holiday_count += holiday.Worth
                                If holiday.Worth < 1 Then
                                    workd_day_count += 1 - holiday.Worth
                                End If
                                is_holiday = True
                                Exit For
                            End If
                        Next
                        If Not is_holiday Then
                            workd_day_count += 1
                        End If
                    End If
                    day_counter += 1
                    dt_start = dt_start.AddDays(1)

                End While
                ' The result is Decimal because half holidays can leave fractional workday counts.
                Return workd_day_count

            Catch ex As Exception
                Throw ex
            End Try
        End Function

    End Class
End Class
End Namespace
