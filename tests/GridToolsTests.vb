Imports System.Data.SqlClient
Imports Infragistics.Win.UltraWinGrid
Imports CI = ixledor.infragisticstools.cls_infragistics

''' <summary>
''' The grid and control tools that read or write the database: A1, A4–A7.
''' </summary>
<Collection("database")>
Public Class GridToolsTests
    ''' <summary>
    ''' Fixture shared by the "database" collection; the tests use its Sql helper to seed rows the
    ''' library reads and to count the rows it writes.
    ''' </summary>
    Private ReadOnly db As DatabaseFixture
    ''' <summary>
    ''' Every layout and position row in these tests is keyed by this one client id from the
    ''' fixture, so rows from different tests are told apart by user, form and object name instead.
    ''' </summary>
    Private ReadOnly client As Guid = DatabaseFixture.id_client
    ''' <summary>
    ''' Read once from the global database settings, so the string overloads (puss_...) and the
    ''' connection overloads (gpf_... via Conn) work on the same database.
    ''' </summary>
    Private ReadOnly conn_str As String

    ''' <summary>
    ''' xUnit builds a new instance for every test method, so UseGermanCulture and the connection
    ''' string lookup run again before each test.
    ''' </summary>
    Public Sub New(fixture As DatabaseFixture)
        UseGermanCulture()
        db = fixture
        conn_str = ixledor.global.variables.cls_database_global.conn_str
    End Sub

    ''' <summary>
    ''' Builds a bound grid or combo with a Guid "ID", a String "Name" and a Decimal "Betrag"
    ''' column; the column types matter because hiding, alignment and filter operators are checked
    ''' per type, and the Name property matters because layouts are stored and found by object name.
    ''' </summary>
    Private Shared Function NewGrid(Of T As {UltraGridBase, New})(name As String) As T
        Dim table As New DataTable
        table.Columns.Add("ID", GetType(Guid))
        table.Columns.Add("Name", GetType(String))
        table.Columns.Add("Betrag", GetType(Decimal))
        Return New T With {.Name = name, .DataSource = table}
    End Function

    ''' <summary>
    ''' The bound tables are flat, so band 0 holds every column the tests look at.
    ''' </summary>
    Private Shared Function Col(grid As UltraGridBase, key As String) As UltraGridColumn
        Return grid.DisplayLayout.Bands(0).Columns(key)
    End Function

    ''' <summary>
    ''' Hands out a new, unopened connection on each call; one test checks that it is closed again
    ''' after the library has used it.
    ''' </summary>
    Private Function Conn() As SqlConnection
        Return New SqlConnection(conn_str)
    End Function

    <Fact>
    Public Sub A1_format_applies_preset_standard_look_hidden_ids_and_grid_strings()
        ' Seeds a grid string that formatting is expected to load into the shared
        ' Resources.Customizer, which is checked at the end of the test.
        db.Sql("INSERT INTO tbl_sys_user_settings_language (Field, Description, Language) VALUES ('A1_GroupBy', 'Spalte hierher ziehen', 'de')")
        Dim grid = NewGrid(Of UltraGrid)("grdA1")
        ' The wrapper receives its grid through the grid property before pus_format runs; called
        ' without arguments, it applies the standard look.
        Dim cls As New CI.cls_ultrawingrid With {.grid = grid}
        cls.pus_format()
        With grid.DisplayLayout
            ' No test ever sets a width of 250, so this value comes from the preset and serves in
            ' several tests as the sign that the preset was applied.
            Assert.Equal(250, Col(grid, "Name").Width)
            Assert.Equal(Drawing.Color.Navy, .Override.HeaderAppearance.ForeColor)
            Assert.Equal(CellClickAction.RowSelect, .Override.CellClickAction)
            Assert.Equal(FilterUIType.FilterRow, .Override.FilterUIType)
            Assert.Equal(ViewStyleBand.OutlookGroupBy, .ViewStyleBand)
            Assert.Equal(SummaryDisplayAreas.BottomFixed, .Override.SummaryDisplayArea)
        End With
        ' The Guid key column is hidden by formatting while the plain text column stays visible.
        Assert.True(Col(grid, "ID").Hidden)
        Assert.False(Col(grid, "Name").Hidden)
        Assert.Equal("Spalte hierher ziehen", Resources.Customizer.GetCustomizedString("A1_GroupBy"))
    End Sub

    <Fact>
    Public Sub A1_format_options_and_parameters_switch_the_standard_look()
        Dim grid = NewGrid(Of UltraGrid)("grdA1o")
        Dim cls As New CI.cls_ultrawingrid With {.grid = grid}
        ' The option keys switch single parts of the look: "edit" gives cell selection and allows
        ' new rows, and turning "filter", "group" and "sum" off gives the default filter UI, the
        ' horizontal band style and no summary area.
        cls.pus_format(New Dictionary(Of String, Object) From {{"edit", True}, {"filter", False}, {"group", False}, {"sum", False}})
        With grid.DisplayLayout
            ' The two values are of different enum types, so both sides are compared as sequences
            ' of Object.
            Assert.Equal({CellClickAction.CellSelect, AllowAddNew.Yes}, {.Override.CellClickAction, .Override.AllowAddNew}.Cast(Of Object))
            Assert.Equal(FilterUIType.Default, .Override.FilterUIType)
            Assert.Equal(ViewStyleBand.Horizontal, .ViewStyleBand)
            Assert.Equal(SummaryDisplayAreas.None, .Override.SummaryDisplayArea)
        End With
        grid = NewGrid(Of UltraGrid)("grdA1p")
        ' The parameter overload returns a result object: _Schreiben True gives cell selection,
        ' _RowSingleSelect False gives extended row selection, and _FixedHeader False turns off
        ' fixed headers, while the preset width is still applied.
        Dim r = CI.gpf_UltraGrid_Format(grid, _Schreiben:=True, _RowSingleSelect:=False, _FixedHeader:=False, _CellActivation:=CType(2, Activation), _FilterOperator:=CType(3, FilterOperatorDefaultValue), _ApplyPresetFromXml:=True)
        Assert.True(r.status)
        With grid.DisplayLayout
            Assert.Equal(250, Col(grid, "Name").Width)
            Assert.Equal(CellClickAction.CellSelect, .Override.CellClickAction)
            Assert.Equal(SelectType.Extended, .Override.SelectTypeRow)
            Assert.False(.UseFixedHeaders)
        End With
        ' The activation value passed in reaches the Decimal column unchanged.
        Assert.Equal(CType(2, Activation), Col(grid, "Betrag").CellActivation)
        ' Alignment follows the column type: text left, Decimal right.
        Assert.Equal(Infragistics.Win.HAlign.Left, Col(grid, "Name").CellAppearance.TextHAlign)
        Assert.Equal(Infragistics.Win.HAlign.Right, Col(grid, "Betrag").CellAppearance.TextHAlign)
        ' The filter operator passed in is set only on the String column, while the Decimal column
        ' keeps Default.
        Assert.Equal(CType(3, FilterOperatorDefaultValue), Col(grid, "Name").FilterOperatorDefaultValue)
        Assert.Equal(FilterOperatorDefaultValue.Default, Col(grid, "Betrag").FilterOperatorDefaultValue)
    End Sub

    <Fact>
    Public Sub A1_format_without_client_style_applies_the_standard_preset()
        ' The client style lives in shared global state, so the test saves it first and restores
        ' it in Finally; otherwise later tests would run with no style.
        Dim style = system_config.pcls_client.style_name
        system_config.pcls_client.style_name = Nothing
        Try
            Dim grid = NewGrid(Of UltraGrid)("grdA1d")
            Assert.True(CI.gpf_UltraGrid_Format(grid, _ApplyPresetFromXml:=True).status)
            ' The preset width still appears, so formatting falls back to the standard preset when
            ' no client style is set.
            Assert.Equal(250, Col(grid, "Name").Width)
        Finally
            system_config.pcls_client.style_name = style
        End Try
    End Sub

    <Fact>
    Public Sub A1_search_grid_applies_preset_hides_ids_and_translates_captions()
        ' A row for form and name "default" maps column key "Betrag" in band 0 (name2) to the
        ' caption "Summe" (text2); SearchGrid is expected to apply it to a grid that has its own
        ' name.
        db.Sql("INSERT INTO tbl_sys_inscriptions (form, name, band2, name2, text2, sorting, language) VALUES ('default', 'default', 0, 'Betrag', 'Summe', 1, 'de')")
        Dim grid = NewGrid(Of UltraGrid)("grdA1s")
        CI.SearchGrid(grid)
        Assert.Equal(250, Col(grid, "Name").Width)
        Assert.Equal(FilterUIType.FilterRow, grid.DisplayLayout.Override.FilterUIType)
        Assert.True(Col(grid, "ID").Hidden)
        Assert.Equal("Summe", Col(grid, "Betrag").Header.Caption)
    End Sub

    <Fact>
    Public Sub A4_grid_layout_saved_for_user_restores_on_new_grid()
        ' A fresh user id keeps this test's layout row apart from rows written by other tests.
        Dim user = Guid.NewGuid
        Dim grid = NewGrid(Of UltraGrid)("grdA4")
        Col(grid, "Name").Header.Caption = "Straße"
        Col(grid, "Name").Width = 180
        Col(grid, "Betrag").Hidden = True
        ' Stores the grid's layout for form "frmA4", value 1, this user and this client; the last
        ' boolean before the user decides between saving and removing, as the fallback test shows.
        CI.puss_ultragrid_save(conn_str, "frmA4", grid, 1, True, True, user, client)
        Dim loaded = NewGrid(Of UltraGrid)("grdA4")
        ' The load targets a new grid with the same name, so caption, width and hidden state can
        ' only come from the stored row.
        CI.puss_ultragrid_load(conn_str, "frmA4", loaded, 1, user, client)
        Assert.Equal("Straße", Col(loaded, "Name").Header.Caption)
        Assert.Equal(180, Col(loaded, "Name").Width)
        Assert.True(Col(loaded, "Betrag").Hidden)
    End Sub

    <Fact>
    Public Sub A4_user_without_layout_falls_back_to_default_row_and_save_without_grid_removes()
        Dim user = Guid.NewGuid
        Dim standard = NewGrid(Of UltraGrid)("grdA4d")
        Col(standard, "Name").Header.Caption = "Standard"
        ' Guid.Empty as the user stores the default row that users without a row of their own fall
        ' back to.
        CI.puss_ultragrid_save(conn_str, "frmA4d", standard, 1, True, True, Guid.Empty, client)
        Dim own = NewGrid(Of UltraGrid)("grdA4d")
        Col(own, "Name").Header.Caption = "Eigen"
        CI.puss_ultragrid_save(conn_str, "frmA4d", own, 1, True, True, user, client)
        ' Loads into a fresh grid for the given user and value and returns the Name caption, so
        ' each call sees only what the database supplies.
        Dim caption = Function(u As Guid, value As Integer)
                          Dim g = NewGrid(Of UltraGrid)("grdA4d")
                          CI.puss_ultragrid_load(conn_str, "frmA4d", g, value, u, client)
                          Return Col(g, "Name").Header.Caption
                      End Function
        ' The user's own row wins over the default row; a random user gets the default row; value
        ' 2 has no rows at all, so the caption stays the column key "Name".
        Assert.Equal("Eigen", caption(user, 1))
        Assert.Equal("Standard", caption(Guid.NewGuid, 1))
        Assert.Equal("Name", caption(user, 2))
        ' Passing False as the last boolean removes this user's row, so the next load for the same
        ' user falls back to the default row.
        CI.puss_ultragrid_save(conn_str, "frmA4d", own, 1, True, False, user, client)
        Assert.Equal("Standard", caption(user, 1))
    End Sub

    <Fact>
    Public Sub A4_connection_overloads_take_alternate_name_and_report_errors()
        Dim user = Guid.NewGuid
        Dim grid = NewGrid(Of UltraGrid)("grdA4c")
        Col(grid, "Name").Header.Caption = "Kunde"
        Dim c = Conn()
        ' The last argument stores the layout under "grdAlt" instead of the grid's own name; the
        ' result carries status and fehler flags.
        Dim r = CI.gpf_UltraGrid_Speichern(c, "frmA4c", grid, 1, True, True, user, client, "grdAlt")
        Assert.Equal({True, False}, {r.status, r.fehler})
        Assert.Equal(ConnectionState.Closed, c.State)
        ' The target grid has a different name, so the caption can only arrive through the
        ' alternate name "grdAlt".
        Dim loaded = NewGrid(Of UltraGrid)("grdOther")
        ' Conn without parentheses still calls the function, so each call gets its own new
        ' connection.
        r = CI.gpf_UltraGrid_Laden(Conn, "frmA4c", loaded, 1, user, client, "grdAlt")
        Assert.True(r.status)
        Assert.Equal("Kunde", Col(loaded, "Name").Header.Caption)
        ' Replacing the stored Description with text that is not a layout makes the next load
        ' fail.
        db.Sql("UPDATE tbl_sys_user_settings_masks SET Description = 'kein Layout' WHERE Form = 'frmA4c'")
        r = CI.gpf_UltraGrid_Laden(Conn, "frmA4c", loaded, 1, user, client, "grdAlt")
        ' The connection overload reports the failure through status False, fehler True and a
        ' non-null wert, while the string overload below throws instead.
        Assert.Equal({False, True}, {r.status, r.fehler})
        Assert.NotNull(r.wert)
        Assert.ThrowsAny(Of Exception)(Sub() CI.puss_ultragrid_load(conn_str, "frmA4c", loaded, 1, user, client, "grdAlt"))
    End Sub

    <Fact>
    Public Sub A5_combo_layout_saved_for_user_restores_on_new_combo()
        Dim user = Guid.NewGuid
        ' UltraCombo derives from UltraGridBase, so the same helper builds it with the same three
        ' columns.
        Dim combo = NewGrid(Of UltraCombo)("cboA5")
        Col(combo, "Name").Header.Caption = "Lieferant"
        Assert.True(CI.gpf_UltraCombo_Speichern(Conn, "frmA5", combo, 1, True, True, user, client).status)
        Dim loaded = NewGrid(Of UltraCombo)("cboA5")
        Assert.True(CI.gpf_UltraCombo_Laden(Conn, "frmA5", loaded, 1, user, client).status)
        Assert.Equal("Lieferant", Col(loaded, "Name").Header.Caption)
    End Sub

    <Fact>
    Public Sub A5_combo_of_user_without_row_loads_default_row_without_user()
        ' A default row written directly with IDUser NULL; the XML shows the layout format that
        ' the Description column holds.
        db.Sql("INSERT INTO tbl_sys_user_settings_masks (IDUser, IDMandant, Form, Object, Value, Description) VALUES (NULL, @p0, 'frmA5d', 'cboA5d', 1, @p1)", client,
               "<UltraGridLayout><Band Index=""0""><Column Key=""Name"" Caption=""Standard"" /></Band></UltraGridLayout>")
        Dim loaded = NewGrid(Of UltraCombo)("cboA5d")
        ' A random user has no row, so the load must fall back to the row without a user.
        Assert.True(CI.gpf_UltraCombo_Laden(Conn, "frmA5d", loaded, 1, Guid.NewGuid, client).status)
        Assert.Equal("Standard", Col(loaded, "Name").Header.Caption)
    End Sub

    <Fact>
    Public Sub A6_position_saved_per_control_and_read_back()
        Dim user = Guid.NewGuid
        ' A position row is keyed by form, control name, kind ("Position") and user; x is 10 and y
        ' is 20.
        Assert.True(CI.gpf_Object_Position_Size_Save(Conn, "frmA6", "pnlA6", "Position", 10, 20, user, client).status)
        Dim p = CI.gpf_Object_Position_Size_Load(Conn, "frmA6", "pnlA6", "Position", user, client)
        Assert.Equal({10, 20}, {p.x, p.y})
    End Sub

    <Fact>
    Public Sub A6_save_replaces_per_art_and_load_without_row_gives_defaults()
        Dim user = Guid.NewGuid
        ' Reads from this form and control, which have no rows yet, so the first calls show the
        ' fallback values for each kind.
        Dim load = Function(art As String) CI.gpf_Object_Position_Size_Load(Conn, "frmA6r", "pnlA6r", art, user, client)
        ' Without a row, "Position" gives -1/-1, "Size" gives 300/150, and any other kind gives
        ' 0/0.
        Assert.Equal({-1, -1}, {load("Position").x, load("Position").y})
        Assert.Equal({300, 150}, {load("Size").x, load("Size").y})
        Assert.Equal({0, 0}, {load("Andere").x, load("Andere").y})
        CI.gpf_Object_Position_Size_Save(Conn, "frmA6r", "pnlA6r", "Position", 10, 20, user, client)
        ' A second save of the same kind replaces the first, so load returns 40/50 rather than
        ' 10/20, and the "Size" row is kept apart.
        CI.gpf_Object_Position_Size_Save(Conn, "frmA6r", "pnlA6r", "Position", 40, 50, user, client)
        CI.gpf_Object_Position_Size_Save(Conn, "frmA6r", "pnlA6r", "Size", 640, 480, user, client)
        Assert.Equal({40, 50}, {load("Position").x, load("Position").y})
        Assert.Equal({640, 480}, {load("Size").x, load("Size").y})
    End Sub

    <Fact>
    Public Sub A6_object_position_of_current_user_reads_saved_x_y()
        ' ObjectPosition takes no user argument; the rows are saved under the fixture's user so it
        ' can find them, and the "Size" row shows it picks the "Position" kind.
        CI.gpf_Object_Position_Size_Save(Conn, "frmA6o", "pnlA6o", "Size", 800, 600, DatabaseFixture.id_user, client)
        CI.gpf_Object_Position_Size_Save(Conn, "frmA6o", "pnlA6o", "Position", 15, 25, DatabaseFixture.id_user, client)
        ' The lookup key is the form name from cls_forms together with the control's Name.
        Dim pos = CI.ObjectPosition(New system_config.cls_forms With {.formname = "frmA6o"}, New Panel With {.Name = "pnlA6o"})
        Assert.Equal({15, 25}, {pos.PosX, pos.PosY})
    End Sub

    <Fact>
    Public Sub A4_A5_A6_integer_key_overloads_round_trip()
        Dim grid = NewGrid(Of UltraGrid)("grdInt")
        Col(grid, "Name").Header.Caption = "Artikel"
        ' The integer overloads take user 7 and client 3 in place of Guids, for grid, combo and
        ' position rows alike.
        Assert.True(CI.gpf_UltraGrid_Speichern(Conn, "frmInt", grid, 1, True, True, 7, 3).status)
        Dim loaded = NewGrid(Of UltraGrid)("grdInt")
        Assert.True(CI.gpf_UltraGrid_Laden(Conn, "frmInt", loaded, 1, 7, 3).status)
        Assert.Equal("Artikel", Col(loaded, "Name").Header.Caption)
        Dim combo = NewGrid(Of UltraCombo)("cboInt")
        Col(combo, "Name").Header.Caption = "Lager"
        Assert.True(CI.gpf_UltraCombo_Speichern(Conn, "frmInt", combo, 1, True, True, 7, 3).status)
        Dim loadedCombo = NewGrid(Of UltraCombo)("cboInt")
        Assert.True(CI.gpf_UltraCombo_Laden(Conn, "frmInt", loadedCombo, 1, 7, 3).status)
        Assert.Equal("Lager", Col(loadedCombo, "Name").Header.Caption)
        Assert.True(CI.gpf_Object_Position_Size_Save(Conn, "frmInt", "pnlInt", "Size", 640, 480, 7, 3).status)
        Dim size = CI.gpf_Object_Position_Size_Load(Conn, "frmInt", "pnlInt", "Size", 7, 3)
        Assert.Equal({640, 480}, {size.x, size.y})
    End Sub

    <Fact>
    Public Sub A7_captions_from_inscriptions_on_the_open_form()
        ' This inscription is scoped to form "frmA7", control type "ultrawingrid" and the grid
        ' name "grdA7", in the language "Deutsch".
        db.Sql("INSERT INTO tbl_sys_inscriptions (form, control, name, band2, name2, text2, language) VALUES ('frmA7', 'ultrawingrid', 'grdA7', 0, 'Betrag', 'Summe', 'Deutsch')")
        ' The grid sits inside a Panel rather than directly on the form, so the caption lookup has
        ' to reach nested controls; the form is shown before the call and disposed by Using.
        Using form As New Form With {.Name = "frmA7", .ShowInTaskbar = False}
            Dim grid = NewGrid(Of UltraGrid)("grdA7")
            form.Controls.Add(New Panel)
            form.Controls(0).Controls.Add(grid)
            form.Show()
            CI.puss_control_label_language(conn_str, "frmA7", "Deutsch")
            Assert.Equal("Summe", Col(grid, "Betrag").Header.Caption)
        End Using
    End Sub

    <Fact>
    Public Sub A7_grid_labels_default_rows_then_form_rows_in_sort_order()
        ' Five rows in sorting order: a default Name caption (1), a form-wide Name caption (2), a
        ' grid-specific Betrag caption (3), a default row for a missing column that must be
        ' skipped (4), and a row for another form that must not apply (5).
        db.Sql("INSERT INTO tbl_sys_inscriptions (form, name, band2, name2, text2, sorting, language) VALUES " &
               "('default', 'default', 0, 'Name', 'Bezeichnung', 1, 'A7'), ('frmA7l', 'default', 0, 'Name', 'Kunde', 2, 'A7'), " &
               "('frmA7l', 'grdA7l', 0, 'Betrag', 'Summe', 3, 'A7'), ('default', 'default', 0, 'Fehlt', 'x', 4, 'A7'), ('andere', 'default', 0, 'Betrag', 'y', 5, 'A7')")
        Dim grid = NewGrid(Of UltraGrid)("grdA7l")
        ' Without form and grid names only the "default" rows apply: Name becomes "Bezeichnung"
        ' and Betrag keeps its key as caption.
        CI.puss_ultragrid_label_language(conn_str, grid, "A7")
        Assert.Equal({"Bezeichnung", "Betrag"}, {Col(grid, "Name").Header.Caption, Col(grid, "Betrag").Header.Caption})
        ' With form and grid names the form rows are applied after the default rows in sorting
        ' order, so "Kunde" overrides "Bezeichnung" and the grid row sets "Summe"; the "andere"
        ' row never takes effect.
        CI.puss_ultragrid_label_language(conn_str, grid, "A7", "frmA7l", "grdA7l")
        Assert.Equal({"Kunde", "Summe"}, {Col(grid, "Name").Header.Caption, Col(grid, "Betrag").Header.Caption})
    End Sub

    <Fact>
    Public Sub A7_grid_strings_per_language_and_control()
        ' The same field in two languages, so the chosen language decides which text lands in the
        ' customizer.
        db.Sql("INSERT INTO tbl_sys_user_settings_language (Field, Description, Language) VALUES ('A7_Msg', 'Meldung', 'Deutsch'), ('A7_Msg', 'Message', 'English')")
        ' Control strings are keyed by control type; only the "ultrawingrid" row should reach the
        ' grid customizer.
        db.Sql("INSERT INTO tbl_sys_controls_language (control, language, field, description) VALUES " &
               "('ultrawingrid', 'Deutsch', 'A7_Grid', 'Gitter'), ('UltraWinTree', 'Deutsch', 'A7_Tree', 'Baum')")
        Dim rc = Resources.Customizer
        ' Called without a language, it loads the "Deutsch" row in this setup.
        Dim r = CI.gpf_UltraGrid_Meldungen(Conn)
        Assert.True(r.status)
        Assert.Equal("Meldung", rc.GetCustomizedString("A7_Msg"))
        CI.gpf_UltraGrid_Meldungen(Conn, "English")
        Assert.Equal("Message", rc.GetCustomizedString("A7_Msg"))
        ' Loading strings for "UltraWinTree" leaves the grid customizer untouched, while the
        ' "ultrawingrid" call below fills it.
        CI.puss_controls_language(conn_str, "UltraWinTree", "Deutsch")
        Assert.Null(rc.GetCustomizedString("A7_Tree"))
        CI.puss_controls_language(conn_str, "ultrawingrid", "Deutsch")
        Assert.Equal("Gitter", rc.GetCustomizedString("A7_Grid"))
        ' A separate customizer instance, given no connection and no language, receives the tree
        ' string but not the grid string.
        Dim gantt As New Infragistics.Shared.ResourceCustomizer
        CI.puss_ultraganttview_language(gantt)
        Assert.Equal({"Baum", Nothing}, {gantt.GetCustomizedString("A7_Tree"), gantt.GetCustomizedString("A7_Grid")})
    End Sub
End Class
