' Keeps the settings of the shift schedule view for one client and location: fonts and sizes,
' column width, behaviour switches, the auto refresh interval, colours for calendar weeks and the
' current day, and the colours for the HTML report. Every field starts from a default in its
' initializer. pus_Fill either overwrites the object from the matching
' tbl_sys_shiftshedule_configuration row or, when no row exists, writes those defaults as the row.
' Each HTML colour string is mirrored into a public System.Drawing.Color field that its setter
' keeps in step. Every String and Integer setter skips Nothing, and zero for integers, so the
' previous value stays in force.
Imports ixledor.database

Namespace data

    Partial Public Class timetracking
        Public Class Shiftshedule_Configuration
            Inherits cls_functions

            ''' <summary>
            ''' _id_client and _id_location are set by the constructor, and pus_Save uses them as
            ''' the key of the row it writes.
            ''' </summary>
            Private _id As Guid
            Private _id_client As Guid
            Private _id_location As Guid
            ''' <summary>
            ''' These initial values are what a new row receives, because when pus_Fill finds no row
            ''' it saves the object without changing any setting.
            ''' </summary>
            Private _column_font_name As String = "Arial"
            Private _column_font_size As Integer = 11
            Private _column_width As Integer = 50
            Private _cell_font_name As String = "Arial"
            Private _cell_font_size As Integer = 9
            Private _group_font_name As String = "Arial"
            Private _group_font_size As Integer = 12
            ''' <summary>
            ''' The Boolean defaults below can be set to either value later, because the Boolean
            ''' setters have no guard.
            ''' </summary>
            Private _allow_multiuser As Boolean = False
            Private _show_context_menu As Boolean = False
            Private _context_menu_item_empty As String = "Entfernen"
            Private _show_certification_of_sickness As Boolean = True
            Private _save_changes_question As Boolean = True
            Private _high_fontsize As Boolean = False
            Private _editShiftsheduleAfterDate As Boolean = False
            Private _show_vertical_gridlines As Boolean = False
            Private _refreshView As Boolean = False
            Private _refreshViewInterval As Integer = 10
            ''' <summary>
            ''' The calendar-week and current-day colours are kept only as HTML strings and have no
            ''' Color field next to them, unlike the report colours below.
            ''' </summary>
            Private _calendarweek_color1 As String = "#bbe1f7"
            Private _calendarweek_color2 As String = "#bbefff"
            Private _calendarweek_font_size As Integer = 10
            Private _calendarweek_font_name As String = "Arial"
            Private _currentDay_linecolor As String = "#777a7f"
            Private _currentDay_useHeaderColor As Boolean = False
            Private _currentDay_headercolor As String = "#777a7f"
            'Welche Farbe die Zellen im HTML Bericht haben sollen
            Private _htmlColorHoliday As String = "#B376B1"
            Private _htmlColorSaturday As String = "#8FB3BF"
            Private _htmlColorSunday As String = "#B376B1"
            Private _htmlEmployeePresent As String = "#FF90EE"
            Private _htmlEmployeeNotPresent As String = "#FF0000"
            Private _htmlEmployeeNoWork As String = "#FFD3D3"
            Private _htmlSickWithoutCertificateOfDisability As String = "#FF0000"

            ''' <summary>
            ''' The three Guid properties pass every value, unchecked, to prs_Property_Changed.
            ''' </summary>
            Public Property Id() As Guid
                Get
                    Return _id
                End Get
                Set(ByVal Value As Guid)
                    prs_Property_Changed(_id, Value, "Id")
                End Set
            End Property

            Public Property Id_client() As Guid
                Get
                    Return _id_client
                End Get
                Set(ByVal Value As Guid)
                    prs_Property_Changed(_id_client, Value, "Id_client")
                End Set
            End Property

            Public Property Id_location() As Guid
                Get
                    Return _id_location
                End Get
                Set(ByVal Value As Guid)
                    prs_Property_Changed(_id_location, Value, "Id_location")
                End Set
            End Property

            Public Property Column_font_name() As String
                Get
                    Return _column_font_name
                End Get
                Set(ByVal Value As String)
                    ' VB compares a String with Nothing as if Nothing were an empty string, so
                    ' both Nothing and an empty string fail this test. The setter then returns
                    ' without touching the field, for example Column_font_name = "" keeps "Arial".
                    If Value <> Nothing Then
                        prs_Property_Changed(_column_font_name, Value, "Column_font_name")
                    End If
                End Set
            End Property

            Public Property Column_font_size() As Integer
                Get
                    Return _column_font_size
                End Get
                Set(ByVal Value As Integer)
                    ' For an Integer, Nothing is 0, so this test skips only zero. Column_font_size
                    ' = 0 leaves 11 in place, while negative sizes pass through to
                    ' prs_Property_Changed.
                    If Value <> Nothing Then
                        prs_Property_Changed(_column_font_size, Value, "Column_font_size")
                    End If
                End Set
            End Property

            Public Property Cell_font_name() As String
                Get
                    Return _cell_font_name
                End Get
                Set(ByVal Value As String)
                    If Value <> Nothing Then
                        prs_Property_Changed(_cell_font_name, Value, "Cell_font_name")
                    End If
                End Set
            End Property

            Public Property Cell_font_size() As Integer
                Get
                    Return _cell_font_size
                End Get
                Set(ByVal Value As Integer)
                    ' The same zero rule applies: Cell_font_size = 0 keeps the default 9.
                    If Value <> Nothing Then
                        prs_Property_Changed(_cell_font_size, Value, "Cell_font_size")
                    End If
                End Set
            End Property

            Public Property Group_font_name() As String
                Get
                    Return _group_font_name
                End Get
                Set(ByVal Value As String)
                    ' The same guard as Column_font_name: Nothing or an empty name leaves the
                    ' previous group font.
                    If Value <> Nothing Then
                        prs_Property_Changed(_group_font_name, Value, "Group_font_name")
                    End If
                End Set
            End Property

            Public Property Group_font_size() As Integer
                Get
                    Return _group_font_size
                End Get
                Set(ByVal Value As Integer)
                    If Value <> Nothing Then
                        prs_Property_Changed(_group_font_size, Value, "Group_font_size")
                    End If
                End Set
            End Property

            ''' <summary>
            ''' Boolean setters carry no guard. Comparing with Nothing would make False, the Boolean
            ''' value of Nothing, impossible to store.
            ''' </summary>
            Public Property Allow_multiuser() As Boolean
                Get
                    Return _allow_multiuser
                End Get
                Set(ByVal Value As Boolean)
                    prs_Property_Changed(_allow_multiuser, Value, "Allow_multiuser")
                End Set
            End Property

            Public Property Column_width() As Integer
                Get
                    Return _column_width
                End Get
                Set(ByVal Value As Integer)
                    ' Column_width follows the zero rule, so assigning 0 keeps the default 50.
                    If Value <> Nothing Then
                        prs_Property_Changed(_column_width, Value, "Column_width")
                    End If
                End Set
            End Property

            Public Property Show_context_menu() As Boolean
                Get
                    Return _show_context_menu
                End Get
                Set(ByVal Value As Boolean)
                    prs_Property_Changed(_show_context_menu, Value, "Show_context_menu")
                End Set
            End Property

            Public Property Show_certification_of_sickness() As Boolean
                Get
                    Return _show_certification_of_sickness
                End Get
                Set(ByVal Value As Boolean)
                    prs_Property_Changed(_show_certification_of_sickness, Value, "Show_certification_of_sickness")
                End Set
            End Property

            Public Property Save_changes_question() As Boolean
                Get
                    Return _save_changes_question
                End Get
                Set(ByVal Value As Boolean)
                    prs_Property_Changed(_save_changes_question, Value, "Save_changes_question")
                End Set
            End Property

            Public Property High_fontsize() As Boolean
                Get
                    Return _high_fontsize
                End Get
                Set(ByVal Value As Boolean)
                    prs_Property_Changed(_high_fontsize, Value, "High_fontsize")
                End Set
            End Property

            ''' <summary>
            ''' CurrentDay_linecolor and CurrentDay_headercolor are stored as plain strings. No
            ''' ColorTranslator conversion runs in their setters, so they raise no error for any
            ''' non-empty text.
            ''' </summary>
            Public Property CurrentDay_linecolor() As String
                Get
                    Return _currentDay_linecolor
                End Get
                Set(ByVal Value As String)
                    If Value <> Nothing Then
                        prs_Property_Changed(_currentDay_linecolor, Value, "CurrentDay_linecolor")
                    End If
                End Set
            End Property

            ''' <summary>
            ''' This switch is stored next to CurrentDay_headercolor, but nothing in this class
            ''' links the two values.
            ''' </summary>
            Public Property CurrentDay_useHeaderColor() As Boolean
                Get
                    Return _currentDay_useHeaderColor
                End Get
                Set(ByVal Value As Boolean)
                    prs_Property_Changed(_currentDay_useHeaderColor, Value, "CurrentDay_useHeaderColor")
                End Set
            End Property

            Public Property CurrentDay_headercolor() As String
                Get
                    Return _currentDay_headercolor
                End Get
                Set(ByVal Value As String)
                    If Value <> Nothing Then
                        prs_Property_Changed(_currentDay_headercolor, Value, "CurrentDay_headercolor")
                    End If
                End Set
            End Property

            ''' <summary>
            ''' Context_menu_item_empty starts with a fixed text, and its guard keeps it from being
            ''' cleared to Nothing or an empty string.
            ''' </summary>
            Public Property Context_menu_item_empty() As String
                Get
                    Return _context_menu_item_empty
                End Get
                Set(ByVal Value As String)
                    If Value <> Nothing Then
                        prs_Property_Changed(_context_menu_item_empty, Value, "Context_menu_item_empty")
                    End If
                End Set
            End Property

            Public Property EditShiftsheduleAfterDate() As Boolean
                Get
                    Return _editShiftsheduleAfterDate
                End Get
                Set(ByVal Value As Boolean)
                    prs_Property_Changed(_editShiftsheduleAfterDate, Value, "EditShiftsheduleAfterDate")
                End Set
            End Property

            Public Property Show_vertical_gridlines() As Boolean
                Get
                    Return _show_vertical_gridlines
                End Get
                Set(ByVal Value As Boolean)
                    prs_Property_Changed(_show_vertical_gridlines, Value, "Show_vertical_gridlines")
                End Set
            End Property

            Public Property Calendarweek_color1() As String
                Get
                    Return _calendarweek_color1
                End Get
                Set(ByVal Value As String)
                    ' Both calendar-week colours use the string guard, so an empty value keeps the
                    ' earlier colour string.
                    If Value <> Nothing Then
                        prs_Property_Changed(_calendarweek_color1, Value, "Calendarweek_color1")
                    End If
                End Set
            End Property

            Public Property Calendarweek_color2() As String
                Get
                    Return _calendarweek_color2
                End Get
                Set(ByVal Value As String)
                    If Value <> Nothing Then
                        prs_Property_Changed(_calendarweek_color2, Value, "Calendarweek_color2")
                    End If
                End Set
            End Property

            Public Property Calendarweek_font_size() As Integer
                Get
                    Return _calendarweek_font_size
                End Get
                Set(ByVal Value As Integer)
                    ' Calendarweek_font_size follows the zero rule, so 0 keeps the default 10.
                    If Value <> Nothing Then
                        prs_Property_Changed(_calendarweek_font_size, Value, "Calendarweek_font_size")
                    End If
                End Set
            End Property

            Public Property Calendarweek_font_name() As String
                Get
                    Return _calendarweek_font_name
                End Get
                Set(ByVal Value As String)
                    If Value <> Nothing Then
                        prs_Property_Changed(_calendarweek_font_name, Value, "Calendarweek_font_name")
                    End If
                End Set
            End Property

            Public Property HtmlColorHoliday() As String
                Get
                    Return _htmlColorHoliday
                End Get
                Set(ByVal Value As String)
                    If Value <> Nothing Then
                        prs_Property_Changed(_htmlColorHoliday, Value, "HtmlColorHoliday")
                        ' colorHoliday is assigned here, after the string has been handed to
                        ' prs_Property_Changed, and starts from the default string in its own
                        ' initializer. A string ColorTranslator.FromHtml cannot parse throws
                        ' from this setter.
                        colorHoliday = System.Drawing.ColorTranslator.FromHtml(Value)
                    End If
                End Set
            End Property
            ''' <summary>
            ''' Field initializers run in declaration order, so _htmlColorHoliday, declared near the
            ''' top, already holds its default when this line converts it. Moving the string field
            ''' below this line would hand FromHtml an uninitialized string.
            ''' </summary>
            Public colorHoliday As System.Drawing.Color = System.Drawing.ColorTranslator.FromHtml(_htmlColorHoliday)

            Public Property HtmlColorSaturday() As String
                Get
                    Return _htmlColorSaturday
                End Get
                Set(ByVal Value As String)
                    If Value <> Nothing Then
                        prs_Property_Changed(_htmlColorSaturday, Value, "HtmlColorSaturday")
                        ' Same pairing as colorHoliday: colorSaturday keeps its default colour until
                        ' this setter runs.
                        colorSaturday = System.Drawing.ColorTranslator.FromHtml(Value)
                    End If
                End Set
            End Property
            Public colorSaturday As System.Drawing.Color = System.Drawing.ColorTranslator.FromHtml(_htmlColorSaturday)

            Public Property HtmlColorSunday() As String
                Get
                    Return _htmlColorSunday
                End Get
                Set(ByVal Value As String)
                    If Value <> Nothing Then
                        prs_Property_Changed(_htmlColorSunday, Value, "HtmlColorSunday")
                        ' FromHtml accepts the "#rrggbb" form used by the defaults as well as
                        ' known colour names, and the result replaces colorSunday in the same
                        ' setter call.
                        colorSunday = System.Drawing.ColorTranslator.FromHtml(Value)
                    End If
                End Set
            End Property
            ''' <summary>
            ''' Like the other colour fields, this initializer depends on _htmlColorSunday being
            ''' declared, and therefore initialized, earlier in the class.
            ''' </summary>
            Public colorSunday As System.Drawing.Color = System.Drawing.ColorTranslator.FromHtml(_htmlColorSunday)

            Public Property HtmlEmployeePresent() As String
                Get
                    Return _htmlEmployeePresent
                End Get
                Set(ByVal Value As String)
                    If Value <> Nothing Then
                        prs_Property_Changed(_htmlEmployeePresent, Value, "HtmlEmployeePresent")
                        ' colorEmployeePresent changes only after prs_Property_Changed has run for
                        ' the string. Readers of the Color field therefore see the new colour as
                        ' soon as the setter finishes.
                        colorEmployeePresent = System.Drawing.ColorTranslator.FromHtml(Value)
                    End If
                End Set
            End Property
            Public colorEmployeePresent As System.Drawing.Color = System.Drawing.ColorTranslator.FromHtml(_htmlEmployeePresent)

            Public Property HtmlEmployeeNotPresent() As String
                Get
                    Return _htmlEmployeeNotPresent
                End Get
                Set(ByVal Value As String)
                    If Value <> Nothing Then
                        prs_Property_Changed(_htmlEmployeeNotPresent, Value, "HtmlEmployeeNotPresent")
                        colorEmployeeNotPresent = System.Drawing.ColorTranslator.FromHtml(Value)
                    End If
                End Set
            End Property
            Public colorEmployeeNotPresent As System.Drawing.Color = System.Drawing.ColorTranslator.FromHtml(_htmlEmployeeNotPresent)

            Public Property HtmlEmployeeNoWork() As String
                Get
                    Return _htmlEmployeeNoWork
                End Get
                Set(ByVal Value As String)
                    If Value <> Nothing Then
                        prs_Property_Changed(_htmlEmployeeNoWork, Value, "HtmlEmployeeNoWork")
                        ' Nothing or an empty string skips both the string update and the colour
                        ' conversion, so colorEmployeeNoWork stays unchanged as well.
                        colorEmployeeNoWork = System.Drawing.ColorTranslator.FromHtml(Value)
                    End If
                End Set
            End Property
            Public colorEmployeeNoWork As System.Drawing.Color = System.Drawing.ColorTranslator.FromHtml(_htmlEmployeeNoWork)

            Public Property HtmlSickWithoutCertificateOfDisability() As String
                Get
                    Return _htmlSickWithoutCertificateOfDisability
                End Get
                Set(ByVal Value As String)
                    If Value <> Nothing Then
                        prs_Property_Changed(_htmlSickWithoutCertificateOfDisability, Value, "HtmlSickWithoutCertificateOfDisability")
                        ' Same pairing: without a call to this setter,
                        ' colorSickWithoutCertificateOfDisability keeps its default colour.
                        colorSickWithoutCertificateOfDisability = System.Drawing.ColorTranslator.FromHtml(Value)
                    End If
                End Set
            End Property
            Public colorSickWithoutCertificateOfDisability As System.Drawing.Color = System.Drawing.ColorTranslator.FromHtml(_htmlSickWithoutCertificateOfDisability)

            ''' <summary>
            ''' Ob die Schichtplanansicht automatisch aktuellisiert werden soll
            ''' </summary>
            Public Property RefreshView() As Boolean
                Get
                    Return _refreshView
                End Get
                Set(ByVal Value As Boolean)
                    prs_Property_Changed(_refreshView, Value, "RefreshView")
                End Set
            End Property


            ''' <summary>
            ''' Intervall der Viewaktualisierung in Sekunden
            ''' </summary>
            Public Property RefreshViewInterval() As Integer
                Get
                    Return _refreshViewInterval
                End Get
                Set(ByVal Value As Integer)
                    ' Zero is skipped as with the font sizes, so an interval of 0 cannot be
                    ' stored, for example RefreshViewInterval = 0 keeps 10. Negative values are
                    ' not checked.
                    If Value <> Nothing Then
                        prs_Property_Changed(_refreshViewInterval, Value, "RefreshViewInterval")
                    End If
                End Set
            End Property


            ''' <summary>
            ''' This is the only constructor. It sets client and location through the property
            ''' setters, so both go through prs_Property_Changed like any later edit. pus_Fill later
            ''' ends with pus_AcceptChanges.
            ''' </summary>
            Public Sub New(ByVal idClient As Guid, ByVal idLocation As Guid)
                Try
                    Me.Id_client = idClient
                    Me.Id_location = idLocation

                Catch ex As Exception
                    Throw ex
                End Try
            End Sub

            ''' <summary>
            ''' The WHERE list is built from the parameters. A row created in the Else branch
            ''' carries the ids already on the object, which are the ones given to the constructor
            ''' unless they were changed since.
            ''' </summary>
            Public Sub pus_Fill(ByVal idClient As Guid, ByVal idLocation As Guid)
                Try
                    Dim whereCondition As New List(Of cls_item_value)
                    whereCondition.Add(New cls_item_value With {.item = "id_client", .value = idClient})
                    whereCondition.Add(New cls_item_value With {.item = "id_location", .value = idLocation})

                    ' The matching rows are counted first. Any count above 0 fills the object from
                    ' the table. A count of 0 writes the initializer defaults as the row, so the
                    ' first load for a location yields column width 50 and "Arial" fonts.
                    If (variables.cls_database_global.puf_select_aggregate(Of Integer)("*", "tbl_sys_shiftshedule_configuration", whereCondition, IDatabase.aggregate_type.Count)) > 0 Then
                        ' The DirectCast fixes the static argument type of the object handed to
                        ' pus_fill_class as cls_functions.
                        variables.cls_database_global.pus_fill_class(DirectCast(Me, cls_functions), "tbl_sys_shiftshedule_configuration", Nothing, whereCondition, Nothing, Nothing)
                    Else
                        variables.cls_database_global.pus_save_class(Me, "tbl_sys_shiftshedule_configuration", Nothing, whereCondition, False)
                    End If

                    ' This runs after either branch, so the object leaves pus_Fill in the same
                    ' accepted state whether it was loaded or just written.
                    Me.pus_AcceptChanges()

                Catch ex As Exception
                    Throw ex
                End Try
            End Sub

            Public Sub pus_Save()

                Try
                    Dim whereCondition As New List(Of cls_item_value)
                    ' The key comes from the current Id_client and Id_location properties, so
                    ' changing them before pus_Save targets a different row.
                    whereCondition.Add(New cls_item_value With {.item = "id_client", .value = Me.Id_client})
                    whereCondition.Add(New cls_item_value With {.item = "id_location", .value = Me.Id_location})

                    variables.cls_database_global.pus_save_class(Me, "tbl_sys_shiftshedule_configuration", Nothing, whereCondition, False)

                    ' Changes are accepted only after pus_save_class returns, so a failing save
                    ' propagates through the Catch and leaves the change state as it was.
                    Me.pus_AcceptChanges()
                Catch ex As Exception

                    Throw ex
                End Try
            End Sub
        End Class

    End Class

End Namespace
