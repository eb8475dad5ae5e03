' Builds a year's German public holidays and stores them per client and location in
' tbl_sys_holiday. The full list holds fixed-date holidays, the movable feasts derived from Easter
' Sunday, and the Wednesday on or before 22 November. A region check then removes the holidays the
' given state does not keep. The public _from_db functions first count the stored rows for the
' year. When the count is zero, they create and save the filtered set, then read back the
' requested month or year, so the first query for a year also writes it.
Namespace data
Partial Public Class timetracking

    Partial Public Class cls_regular_holiday
        Inherits ixledor.database.cls_functions


        Private _id As Guid
        Private _id_client As Guid
        Private _id_location As Guid
        Private _name As String
        Private _type As Integer
        ''' <summary>
        ''' The share of a day a holiday counts for; it stays 1 unless set, and only Silvester is
        ''' built with 0.5.
        ''' </summary>
        Private _worth As Decimal = 1

        Property Id As Guid
            Get
                Return _id
            End Get
            Set(value As Guid)
                prs_Property_Changed(_id, value, NameOf(Id))
            End Set
        End Property

        Property Id_Client As Guid
            Get
                Return _id_client
            End Get
            Set(value As Guid)
                prs_Property_Changed(_id_client, value, NameOf(Id_Client))
            End Set
        End Property

        Property Id_Location As Guid
            Get
                Return _id_location
            End Get
            Set(value As Guid)
                prs_Property_Changed(_id_location, value, NameOf(Id_Location))
            End Set
        End Property


        Property Holiday_date As Date
            Get
                Return _holiday_date
            End Get
            Set(value As Date)
                prs_Property_Changed(_holiday_date, value, NameOf(Holiday_date))
            End Set
        End Property

        Property Name As String
            Get
                Return _name
            End Get
            Set(value As String)
                prs_Property_Changed(_name, value, NameOf(Name))
            End Set
        End Property

        Property Type As Integer
            Get
                Return _type
            End Get
            Set(value As Integer)
                prs_Property_Changed(_type, value, NameOf(Type))
            End Set
        End Property

        Property Worth As Decimal
            Get
                Return _worth
            End Get
            Set(value As Decimal)
                prs_Property_Changed(_worth, value, NameOf(Worth))
            End Set
        End Property

        ''' <summary>
        ''' Builds new instances on each call, with Id, client and location left empty. The
        ''' initializers write backing fields directly, so prs_Property_Changed does not run for
        ''' these values. Fixed dates come from day.month.year strings passed to CDate, which parses
        ''' them with the current culture.
        ''' </summary>
        Public Shared Function pusf_get_all_holidays_for_year(year As Integer) As List(Of timetracking.cls_regular_holiday)
            Try

                Dim year_str As String = year.ToString()

                'Allgemeine Feiertage
                Dim holiday_newYear As cls_regular_holiday = New cls_regular_holiday With {
                    ._holiday_date = CDate("01.01." & year_str),
                    ._name = "Neujahr Januar",
                    ._type = Holiday_Types.Neujahr
                                                                     }

                Dim holiday_threeKings As cls_regular_holiday = New cls_regular_holiday With {
                   ._holiday_date = CDate("06.01." & year_str),
                   ._name = "Heilige Drei Könige",
                   ._type = Holiday_Types.HeiligeDreiKoenige
                                                                     }

                Dim holiday_labourDay As cls_regular_holiday = New cls_regular_holiday With {
                   ._holiday_date = CDate("01.05." & year_str),
                   ._name = "Erster Mai",
                   ._type = Holiday_Types.TagDerArbeit
                                                                     }

                Dim holiday_mary As cls_regular_holiday = New cls_regular_holiday With {
                  ._holiday_date = CDate("15.08." & year_str),
                  ._name = "Mariä Himmelfahrt",
                  ._type = Holiday_Types.MariaeHimmelfahrt
                                                                         }

                Dim holiday_unity As cls_regular_holiday = New cls_regular_holiday With {
                 ._holiday_date = CDate("03.10." & year_str),
                 ._name = "Tag der deutschen Einheit",
                 ._type = Holiday_Types.TagDerDeutschenEinheit
                                                                     }

                Dim holiday_reformation As cls_regular_holiday = New cls_regular_holiday With {
                ._holiday_date = CDate("31.10." & year_str),
                ._name = "Reformationstag",
                ._type = Holiday_Types.Reformationstag
                                                                    }

                Dim holiday_allsaints As cls_regular_holiday = New cls_regular_holiday With {
                ._holiday_date = CDate("01.11." & year_str),
                ._name = "Allerheiligen",
                ._type = Holiday_Types.Allerheiligen
                                                                    }

                Dim holiday_christmas_1 As cls_regular_holiday = New cls_regular_holiday With {
               ._holiday_date = CDate("24.12." & year_str),
               ._name = "Weihnachten",
               ._type = Holiday_Types.Weihnachten
                                                                   }

                Dim holiday_christmas_2 As cls_regular_holiday = New cls_regular_holiday With {
              ._holiday_date = CDate("25.12." & year_str),
              ._name = "Erster Weihnachtsfeiertag",
              ._type = Holiday_Types.ErsterWeihnachtsfeiertag
                                                                  }

                Dim holiday_christmas_3 As cls_regular_holiday = New cls_regular_holiday With {
              ._holiday_date = CDate("26.12." & year_str),
              ._name = "Zweiter Weihnachtsfeiertag",
              ._type = Holiday_Types.ZweiterWeihnachtsfeiertag
                                                                  }

                Dim holiday_newyearseve As cls_regular_holiday = New cls_regular_holiday With {
                   ._holiday_date = CDate("31.12." & year_str),
                   ._name = "Silvester",
                   ._type = Holiday_Types.Silvester,
                ._worth = New Decimal(0.5)
                                                             }

                ' Every movable holiday is an offset from this date. For 2024 it is 31 March,
                ' giving Karfreitag 29 March, Ostermontag 1 April, Christi Himmelfahrt 9 May,
                ' Pfingstsonntag 19 May, Pfingstmontag 20 May and Fronleichnam 30 May.
                Dim holiday_easter As cls_regular_holiday = New cls_regular_holiday With {
              ._holiday_date = prsf_calculate_eastersunday(year),
              ._name = "Ostersonntag",
              ._type = Holiday_Types.Ostersonntag
                                                          }

                ' This and the following offsets read holiday_easter._holiday_date, so they must
                ' be built after holiday_easter. Buß- und Bettag steps back from 22 November to
                ' the Wednesday on or before it: in 2024, 22 November is a Friday, (5 - 3 + 7) Mod
                ' 7 = 2, giving 20 November. A 22 November that falls on a Wednesday is kept as
                ' is.
                Dim holiday_easter_monday As cls_regular_holiday = New cls_regular_holiday With {
             ._holiday_date = holiday_easter._holiday_date.AddDays(1),
             ._name = "Ostermontag",
             ._type = Holiday_Types.Ostermontag
                            }
                'Berechnete Feiertage
                '-------------------                                            

                '2 Tage vor Ostersonntag
                Dim holiday_good_friday As cls_regular_holiday = New cls_regular_holiday With {
            ._holiday_date = holiday_easter._holiday_date.AddDays(-2),
            ._name = "Karfreitag",
            ._type = Holiday_Types.Karfreitag
                         }

                '39 Tage nach Ostersonntag
                Dim holiday_ascension As cls_regular_holiday = New cls_regular_holiday With {
           ._holiday_date = holiday_easter._holiday_date.AddDays(39),
           ._name = "Christi Himmelfahrt",
           ._type = Holiday_Types.ChristiHimmelfahrt
                        }

                '49 Tage nach Ostersonntag
                Dim holiday_whitsunday As cls_regular_holiday = New cls_regular_holiday With {
           ._holiday_date = holiday_easter._holiday_date.AddDays(49),
           ._name = "Pfingstsonntag",
           ._type = Holiday_Types.Pfingstsonntag
                        }

                '50 Tage nach Ostersonntag         
                Dim holiday_whitmonday As cls_regular_holiday = New cls_regular_holiday With {
         ._holiday_date = holiday_easter._holiday_date.AddDays(50),
         ._name = "Pfingstmontag",
         ._type = Holiday_Types.Pfingstmontag
                      }

                '60 Tage nach Ostersonntag 
                Dim holiday_corpus_christi As cls_regular_holiday = New cls_regular_holiday With {
       ._holiday_date = holiday_easter._holiday_date.AddDays(60),
       ._name = "Fronleichnam",
       ._type = Holiday_Types.Fronleichnam
                    }

                'Mittwoch vor dem 23. November
                Dim holiday_repentance As cls_regular_holiday = New cls_regular_holiday With {
       ._holiday_date = CDate("22.11." & year_str).AddDays(-((CDate("22.11." & year_str).DayOfWeek - DayOfWeek.Wednesday + 7) Mod 7)),
       ._name = "Buß- und Bettag",
       ._type = Holiday_Types.BussUndBettag
                    }

                ' Nineteen entries, fixed dates first and calculated ones after. The region
                ' filter keeps this order.
                Return New List(Of cls_regular_holiday) From {holiday_newYear, holiday_threeKings, holiday_labourDay, holiday_mary, holiday_unity, holiday_reformation, holiday_allsaints, holiday_christmas_1, holiday_christmas_2, holiday_christmas_3, holiday_newyearseve, holiday_easter, holiday_easter_monday, holiday_good_friday, holiday_ascension, holiday_whitsunday, holiday_whitmonday, holiday_corpus_christi, holiday_repentance}

            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' The result is 22 March plus e + m days. Worked for 2024: a = 10, b = 20, c = 4, d = 13,
        ''' e = (190 + 24) Mod 30 = 4 and m = (13 + 24 + 0 + 4 + 6) Mod 7 = 5. So 1 March plus 4 + 5
        ''' + 21 days is 31 March.
        ''' </summary>
        Private Shared Function prsf_calculate_eastersunday(year As Integer) As Date
            Try

                Dim a As Integer = 0
                Dim b As Integer = 0
                Dim c As Integer = 0
                Dim d As Integer = 0
                Dim e As Integer = 0
                Dim m As Integer = 0

                a = year Mod 19
                b = year \ 100
                c = (8 * b + 13) \ 25 - 2
                d = b - year \ 400 - 2

                ' Mod binds tighter than +, so (15 - c + d) is reduced mod 30 before it is added
                ' to 19 times year Mod 19, which is a.
                e = (19 * (year Mod 19) + (15 - c + d) Mod 30) Mod 30

                ' After this step e is at most 28 and m is at most 6, so the result falls no later
                ' than 25 April.
                If e = 28 Then
                    If a > 10 Then
                        e = 27
                    End If
                ElseIf e = 29 Then
                    e = 28
                End If

                m = (d + 6 * e + 2 * (year Mod 4) + 4 * (year Mod 7) + 6) Mod 7

                ' New DateTime throws for years outside 1 to 9999.
                Return New DateTime(year, 3, 1).AddDays(e + m + 21)
               
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Keeps the full list's order. Any holiday the region check does not name passes for every
        ''' state.
        ''' </summary>
        Public Shared Function pusf_get_holidays_for_year_and_countrystate(year As Integer, countryState As Country_States) As List(Of cls_regular_holiday)
            Try

                Dim holidaysForCountryState As New List(Of cls_regular_holiday)
                Dim allHolidaysForYear = pusf_get_all_holidays_for_year(year)

                For Each holiday In allHolidaysForYear
                    If prsf_check_holiday_belongs_to_countrystate(countryState, holiday) Then
                        holidaysForCountryState.Add(holiday)
                    End If
                Next

                Return holidaysForCountryState

            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Only six holiday types depend on the state; every other type falls through to True. For
        ''' example, Fronleichnam gives True for Hessen and False for Berlin.
        ''' </summary>
        Private Shared Function prsf_check_holiday_belongs_to_countrystate(countryState As Country_States, regularHoliday As cls_regular_holiday) As Boolean
            Try

                Select Case regularHoliday._type
                    Case Holiday_Types.HeiligeDreiKoenige

                        Return (countryState = Country_States.BadenWuerttemberg Or countryState = Country_States.Bayern Or countryState = Country_States.SachsenAnhalt)

                    Case Holiday_Types.Fronleichnam

                        Return (countryState = Country_States.BadenWuerttemberg Or countryState = Country_States.Bayern Or _
                                countryState = Country_States.Hessen Or countryState = Country_States.NordrheinWestfalen Or _
                                countryState = Country_States.RheinlandPfalz Or countryState = Country_States.Saarland)

                    Case Holiday_Types.MariaeHimmelfahrt

                        Return (countryState = Country_States.Saarland Or countryState = Country_States.Bayern)

                    Case Holiday_Types.Allerheiligen

                        Return (countryState = Country_States.BadenWuerttemberg Or countryState = Country_States.Bayern Or _
                               countryState = Country_States.NordrheinWestfalen Or countryState = Country_States.RheinlandPfalz Or countryState = Country_States.Saarland)

                    ' Reformationstag and Buß- und Bettag are kept for Sachsen alone.
                    Case Holiday_Types.Reformationstag
                        Return countryState = Country_States.Sachsen

                    Case Holiday_Types.BussUndBettag
                        Return countryState = Country_States.Sachsen

                End Select

                Return True

            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Gives each filtered holiday a new Guid plus the client and location, through the
        ''' property setters. It saves the whole list to tbl_sys_holiday and only then calls
        ''' pus_AcceptChanges on each item, returning the same saved instances. Nothing here checks
        ''' for rows already stored; the _from_db callers do that with the count.
        ''' </summary>
        Public Shared Function pusf_create_regular_holidays(idClient As Guid, idLocation As Guid, countryState As Country_States, year As Integer) As List(Of cls_regular_holiday)
            Try
                'Feiertage für bundesland und jahr erstellen
                Dim holidaysForCountrystateAndYear = pusf_get_holidays_for_year_and_countrystate(year, countryState)

                For Each holiday In holidaysForCountrystateAndYear
                    holiday.Id = Guid.NewGuid
                    holiday.Id_Client = idClient
                    holiday.Id_Location = idLocation
                Next

                Dim primaryKeys_tbl As New List(Of String)

                ' Each row is keyed by its new Id: other locations hold the same dates.
                primaryKeys_tbl.Add("id")

                ixledor.global.variables.cls_database_global.pus_save_class(holidaysForCountrystateAndYear, "tbl_sys_holiday",
                                                                          Nothing, primaryKeys_tbl, Nothing, False)
                For Each holiday In holidaysForCountrystateAndYear
                    holiday.pus_AcceptChanges()
                Next


                Return holidaysForCountrystateAndYear
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Counts the tbl_sys_holiday rows for the client and location whose YEAR(holiday_date)
        ''' equals year. The year filter is the expression item flagged with .Function. A result of
        ''' zero is what triggers creation in the callers.
        ''' </summary>
        Private Shared Function prsf_get_holidaycount_from_db(idClient As Guid, idLocation As Guid, year As Integer) As Integer
            Try
                Dim listItemValue As New List(Of database.cls_item_value)

                listItemValue.Add(New database.cls_item_value With {.item = "id_client", .value = idClient})
                listItemValue.Add(New database.cls_item_value With {.item = "id_location", .value = idLocation})
                listItemValue.Add(New database.cls_item_value With {.item = "YEAR(holiday_date)", .value = year, .Function = True})

                Dim currentGroups As New List(Of database.cls_item_value)

                currentGroups.Add(New database.cls_item_value With {.item = "holiday_date"})

                Return ixledor.global.variables.cls_database_global.puf_select_aggregate(Of Integer)("*", "tbl_sys_holiday", listItemValue, ixledor.database.IDatabase.aggregate_type.Count)
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Reads the client's and location's holidays for the year. A month from 1 to 12 also
        ''' bounds the date to that month, and any other value returns the whole year. For example,
        ''' month 2 of 2024 adds 01.02.2024 to 29.02.2024, the last day being the first of the next
        ''' month minus one day.
        ''' </summary>
        Private Shared Function prsf_get_holidays_from_db(id_client As Guid, id_location As Guid, year As Integer, Optional month As Integer = 0) As List(Of cls_regular_holiday)
            Try

                Dim holidaysFromDB As List(Of cls_regular_holiday)

                'Feiertage aus der Datenbank holen.
                Dim listItemValue As New List(Of database.cls_item_value)

                listItemValue.Add(New database.cls_item_value With {.item = "id_client", .value = id_client})
                listItemValue.Add(New database.cls_item_value With {.item = "id_location", .value = id_location})
                listItemValue.Add(New database.cls_item_value With {.item = "YEAR(holiday_date)", .value = year, .Function = True})

                Dim currentGroups As New List(Of database.cls_item_value)

                currentGroups.Add(New database.cls_item_value With {.item = "holiday_date"})
                If month > 0 And month < 13 Then

                    ' For month 2 the text is "01.2.2024", which CDate parses with the current
                    ' culture.
                    Dim monthStart = CDate("01." & month & "." & year)

                    listItemValue.Add(New database.cls_item_value With {.item = "holiday_date", .value = monthStart, .Operator = ixledor.database.cls_item_value.Operator_Type.GreaterEqual})
                    listItemValue.Add(New database.cls_item_value With {.item = "holiday_date", .value = monthStart.AddMonths(1).AddDays(-1), .Operator = ixledor.database.cls_item_value.Operator_Type.LesserEqual})

                End If

                holidaysFromDB = New List(Of cls_regular_holiday)

                ixledor.global.variables.cls_database_global.pus_fill_class(holidaysFromDB, "tbl_sys_holiday", Nothing, listItemValue, currentGroups,
                                                                    Nothing, True)

                Return holidaysFromDB
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Selects holidays whose date is at least dateFrom and at most dateTo, instead of
        ''' filtering by YEAR.
        ''' </summary>
        Private Shared Function prsf_get_holidays_from_db(idClient As Guid, idLocation As Guid, dateFrom As Date, dateTo As Date) As List(Of cls_regular_holiday)

            Try

                'Feiertage aus der Datenbank holen.
                Dim listItemValue As New List(Of database.cls_item_value)

                listItemValue.Add(New database.cls_item_value With {.item = "id_client", .value = idClient})
                listItemValue.Add(New database.cls_item_value With {.item = "id_location", .value = idLocation})
                listItemValue.Add(New database.cls_item_value With {.item = "holiday_date", .value = dateFrom, .Operator = ixledor.database.cls_item_value.Operator_Type.GreaterEqual})
                listItemValue.Add(New database.cls_item_value With {.item = "holiday_date", .value = dateTo, .Operator = ixledor.database.cls_item_value.Operator_Type.LesserEqual})

                Dim currentGroups As New List(Of database.cls_item_value)
                currentGroups.Add(New database.cls_item_value With {.item = "holiday_date"})

                Dim listholidaysFromDB As New List(Of cls_regular_holiday)

                ixledor.global.variables.cls_database_global.pus_fill_class(listholidaysFromDB, "tbl_sys_holiday", Nothing, listItemValue, currentGroups,
                                                                    Nothing, True)

                Return listholidaysFromDB
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' The state matters only when nothing is stored for the year yet. Once any row exists for
        ''' that year, a different countryState has no effect, and only the requested month is read
        ''' back.
        ''' </summary>
        Public Shared Function pusf_get_holidays_for_month_from_db(idClient As Guid, idLocation As Guid, month As Integer, year As Integer, countryState As Country_States) As List(Of cls_regular_holiday)

            Try

                'Prüfen ob Feiertage existieren -> Ansonsten erzeugen
                If prsf_get_holidaycount_from_db(idClient, idLocation, year) = 0 Then
                    pusf_create_regular_holidays(idClient, idLocation, countryState, year)

                End If

                Return prsf_get_holidays_from_db(idClient, idLocation, year, month)
            Catch ex As Exception
                Throw ex
            End Try
        End Function


        ''' <summary>
        ''' Works like the month variant but passes month 0, so the whole year is returned.
        ''' </summary>
        Public Shared Function pusf_get_holidays_for_year_from_db(idClient As Guid, idLocation As Guid, year As Integer, countryState As Country_States) As List(Of cls_regular_holiday)
            Try

                'Prüfen ob Feiertage existieren -> Ansonsten erzeugen
                If prsf_get_holidaycount_from_db(idClient, idLocation, year) = 0 Then
                    pusf_create_regular_holidays(idClient, idLocation, countryState, year)
                End If

                Return prsf_get_holidays_from_db(idClient, idLocation, year, 0)
            Catch ex As Exception
                Throw ex
            End Try
        End Function

    End Class

End Class
End Namespace
