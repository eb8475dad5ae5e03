Imports ixledor.database
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win.UltraWinTabControl
Imports SC = ixledor.global.system_config

''' <summary>
''' Area C: system configuration, number ranges and rights, against the stand-in database.
''' </summary>
<Collection("database")>
Public Class SystemConfigTests
    Private ReadOnly db As DatabaseFixture

    ''' <summary>
    ''' xUnit builds a new instance for each test, so the German culture is set again before every
    ''' test runs.
    ''' </summary>
    Public Sub New(fixture As DatabaseFixture)
        UseGermanCulture()
        db = fixture
    End Sub

    ''' <summary>
    ''' Takes 12 of the 32 hex digits of a fresh GUID, so Key("C1_") gives a 15-character name that
    ''' no other test or earlier run in the shared database will reuse.
    ''' </summary>
    Private Shared Function Key(prefix As String) As String
        Return prefix & Guid.NewGuid.ToString("N").Substring(0, 12)
    End Function

    <Fact>
    Public Sub C1_client_setting_by_module_and_name()
        Dim m = Key("C1_")
        ' The first row belongs to a random client (@p2), so its value 30 must not be found. Only
        ' the two rows of the fixture client compete, and the name then picks 14.
        db.Sql("INSERT INTO tbl_sys_client_extensions (id_client, module, name, value_integer) VALUES (@p2, @p1, 'Tage', 30), (@p0, @p1, 'Konto', 8400), (@p0, @p1, 'Tage', 14)", DatabaseFixture.id_client, m, Guid.NewGuid)
        Dim ext As New SC.cls_client_extensions(m, "Tage")
        Assert.Equal(14, ext.value_integer)
        ' An unknown name gives 0, not an error.
        Assert.Equal(0, New SC.cls_client_extensions(m, "fehlt").value_integer)
    End Sub

    <Fact>
    Public Sub C2_report_registry_save_list_get_delete()
        ' A fresh client id keeps the filtered list free of rows from other tests.
        Dim client = Guid.NewGuid
        Dim r As New SC.cls_sys_reports With {.id = Guid.NewGuid, .id_client = client, .display_name = "Urlaubsliste", .year = True}
        Assert.Null(SC.cls_sys_reports.pusf_save_cls_sys_reports(r))
        r.display_name = "Urlaubsübersicht"
        ' Saving again with the same id updates the row instead of adding one; the list below
        ' holds only the new display name.
        Assert.Null(SC.cls_sys_reports.pusf_save_cls_sys_reports(r))
        Dim other As New SC.cls_sys_reports With {.id = Guid.NewGuid, .id_client = client, .display_name = "Abwesenheiten"}
        SC.cls_sys_reports.pusf_save_cls_sys_reports(other)
        Dim lst As New List(Of SC.cls_sys_reports)
        Dim filter As New List(Of cls_item_value) From {New cls_item_value With {.item = "id_client", .value = client}}
        ' The third argument sorts by display_name, so the expected order is alphabetical.
        Assert.Null(SC.cls_sys_reports.pusf_get_lst_sys_reports(lst, filter, New List(Of cls_item_value) From {New cls_item_value With {.item = "display_name"}}))
        Assert.Equal({"Abwesenheiten", "Urlaubsübersicht"}, lst.Select(Function(x) x.display_name))
        Dim loaded As New SC.cls_sys_reports With {.id = r.id}
        Assert.Null(SC.cls_sys_reports.pusf_get_cls_sys_reports(loaded))
        Assert.True(loaded.year)
        ' A freshly loaded record reports no pending change.
        Assert.False(loaded.puf_getChangestate)
        Assert.Null(SC.cls_sys_reports.pusf_delete_cls_sys_reports(r))
        ' The same list is passed again and holds only one entry afterwards, so the method clears
        ' it before filling.
        SC.cls_sys_reports.pusf_get_lst_sys_reports(lst, filter)
        Assert.Equal({"Abwesenheiten"}, lst.Select(Function(x) x.display_name))
    End Sub

    <Fact>
    Public Sub C3_SetForm_registers_a_form_once()
        Using f As New Form With {.Name = Key("frmC3_"), .Text = "Artikel"}
            Dim cf As New SC.cls_forms
            ' SetForm copies the form's Text into displayname and its Name into formname on the
            ' cls_forms that is passed in.
            Dim first = SC.SetForm(f, cf)
            Assert.Equal("Artikel", cf.displayname)
            Assert.Equal(f.Name, cf.formname)
            ' The second call finds the record from the first call by form name, so no second row
            ' appears. The ribbon button name is "RibBtn_" followed by the form name.
            Dim again = SC.SetForm(f, Nothing)
            Assert.Equal(first.id, again.id)
            Assert.Equal("RibBtn_" & f.Name, again.ribbonbutton)
            Assert.Equal(1, again.pusf_count_sys_forms())
        End Using
        ' Anything that is not a Form gives Nothing.
        Assert.Null(SC.SetForm(New Object, New SC.cls_forms))
    End Sub

    <Fact>
    Public Sub C3_form_record_save_get_list_load_delete()
        Dim name = Key("frmC3b_")
        Dim rec As New SC.cls_sys_forms With {.program_name = name, .formname = name, .readable_name = "Kunden"}
        ' A save that succeeds returns Nothing and leaves the new id on rec.
        Assert.Null(rec.pusf_save_cls_sys_forms())
        Dim loaded As New SC.cls_sys_forms With {.id = rec.id}
        loaded.pusf_get_cls_sys_forms()
        Assert.Equal("Kunden", loaded.readable_name)
        Dim lst As New List(Of SC.cls_sys_forms)
        Assert.Null(SC.cls_sys_forms.pusf_get_lst_sys_forms(lst, New List(Of cls_item_value) From {New cls_item_value With {.item = "program_name", .value = name}}))
        Assert.Equal(rec.id, Assert.Single(lst).id)
        Dim probe As New SC.cls_sys_forms With {.formname = name}
        ' CheckNew looks up formname and takes over the id of the existing record.
        probe.CheckNew()
        Assert.Equal(rec.id, probe.id)
        Assert.Null(rec.pusf_delete_cls_sys_forms())
        ' After the delete, the count for the probe is 0. The next CheckNew then stores a new
        ' record with a different id, and the count goes back to 1.
        Assert.Equal(0, probe.pusf_count_sys_forms())
        probe.CheckNew()
        Assert.NotEqual(rec.id, probe.id)
        Assert.Equal(1, probe.pusf_count_sys_forms())
    End Sub

    ''' <summary>
    ''' Stores the record returned by SetForm in ClsSysForms, because the rights lookups and the
    ''' tests read the form id from there.
    ''' </summary>
    Private Function RegisteredForm(f As Form) As SC.cls_forms
        Dim cf As New SC.cls_forms
        cf.ClsSysForms = SC.SetForm(f, cf)
        Return cf
    End Function

    ''' <summary>
    ''' Creates a new group, links the fixture user to it with the given active flag and priority,
    ''' and grants read and write on the form. Delete and export are always 0.
    ''' </summary>
    Private Sub GroupRight(form As Guid, priority As Integer, active As Boolean, read As Boolean, write As Boolean)
        Dim group = Guid.NewGuid
        db.Sql("INSERT INTO tbl_sys_grouprights (Id, Name) VALUES (@p0, 'Gruppe')", group)
        db.Sql("INSERT INTO tbl_sys_grouprights_user (id, id_group, id_user, active, priority) VALUES (@p0, @p1, @p2, @p3, @p4)", Guid.NewGuid, group, DatabaseFixture.id_user, active, priority)
        db.Sql("INSERT INTO tbl_sys_formrights (id, id_form, id_group, [read], [write], [delete], export) VALUES (@p0, @p1, @p2, @p3, @p4, 0, 0)", Guid.NewGuid, form, group, read, write)
    End Sub

    <Fact>
    Public Sub C4_form_rights_user_row_wins_else_active_group_with_smallest_priority()
        Using f As New Form With {.Name = Key("frmC4_"), .Text = "Aufträge"}
            Dim cf = RegisteredForm(f)
            ' With no group or user rows, no right is granted.
            cf.GetFormRights()
            Assert.False(cf.ClsFormRights.Read)
            ' Setup: the priority 2 group grants read and write, the priority 1 group grants read
            ' only, and the priority 0 group is inactive. Read without write shows that the
            ' inactive group is skipped and priority 1 beats priority 2.
            GroupRight(cf.ClsSysForms.id, 2, True, True, True)
            GroupRight(cf.ClsSysForms.id, 1, True, True, False)
            GroupRight(cf.ClsSysForms.id, 0, False, False, False)
            cf.GetFormRights()
            Assert.True(cf.ClsFormRights.Read)
            Assert.False(cf.ClsFormRights.Write)
            ' A row for the user alone (read, write, delete, no export) replaces the group result
            ' entirely. Export stays false even though groups never grant it either.
            db.Sql("INSERT INTO tbl_sys_formrights (id, id_form, id_user, [read], [write], [delete], export) VALUES (@p0, @p1, @p2, 1, 1, 1, 0)", Guid.NewGuid, cf.ClsSysForms.id, DatabaseFixture.id_user)
            cf.GetFormRights()
            Assert.True(cf.ClsFormRights.Write)
            Assert.True(cf.ClsFormRights.Delete)
            Assert.False(cf.ClsFormRights.Export)
        End Using
    End Sub

    <Fact>
    Public Sub C5_form_rights_by_program_name_of_the_first_active_group()
        Dim name = Key("orders")
        ' The registered form name wraps the key between "frm_td_" and "_customer", but Fill gets
        ' only the bare key and still finds the rights.
        Using f As New Form With {.Name = "frm_td_" & name & "_customer", .Text = "Aufträge"}
            Dim cf = RegisteredForm(f)
            ' Same pattern as above, inserted in a different order: the inactive priority 0 group
            ' is skipped and the active priority 1 group wins over priority 2, whatever the insert
            ' order. The result is read true and write false.
            GroupRight(cf.ClsSysForms.id, 0, False, True, True)
            GroupRight(cf.ClsSysForms.id, 2, True, True, True)
            GroupRight(cf.ClsSysForms.id, 1, True, True, False)
            Dim r As New UserRights.FormRights
            r.Fill(name)
            Assert.True(r.Read)
            Assert.False(r.Write)
        End Using
    End Sub

    <Fact>
    Public Sub C6_masterdata_configuration_by_id_and_by_type()
        Dim client = Guid.NewGuid, location = Guid.NewGuid, id = Guid.NewGuid
        Const sql = "INSERT INTO tbl_sys_masterdata_configuration (Id, Id_client, Id_location, Masterdata_type, Type, Name, Value_string) VALUES (@p0, @p1, @p2, 'Kunde', @p3, @p4, 'x')"
        db.Sql(sql, id, client, location, "Pflichtfeld", "Telefon")
        db.Sql(sql, Guid.NewGuid, client, location, "Pflichtfeld", "Email")
        ' A different Type, so the list below leaves it out.
        db.Sql(sql, Guid.NewGuid, client, location, "Vorgabe", "Land")
        Assert.Equal("Telefon", SC.cls_masterdata_configuration.prf_get_class_from_tbl_sys_receipt_configuration(id).Name)
        Dim lst = SC.cls_masterdata_configuration.prf_get_lst_from_tbl_sys_receipt_configuration(client, location, "Kunde", "Pflichtfeld")
        ' The test sorts the names itself, so no order is required from the list method.
        Assert.Equal({"Email", "Telefon"}, lst.Select(Function(x) x.Name).OrderBy(Function(x) x))
    End Sub

    <Fact>
    Public Sub C7_receipt_configuration_by_id_and_by_type()
        Dim client = Guid.NewGuid, location = Guid.NewGuid, id = Guid.NewGuid
        Const sql = "INSERT INTO tbl_sys_receipt_configuration (Id, Id_client, Id_location, Receipt, Type, Name, Value_int) VALUES (@p0, @p1, @p2, @p3, 'Druck', @p4, 2)"
        db.Sql(sql, id, client, location, 50, "Kopien")
        ' Same client, location and type but receipt 20. Filtering by receipt 50 leaves only the
        ' first row.
        db.Sql(sql, Guid.NewGuid, client, location, 20, "Kopien")
        Assert.Equal(2, SC.cls_receipt_configuration.pusf_get_class_from_tbl_sys_receipt_configuration(id).Value_int)
        Assert.Equal(id, Assert.Single(SC.cls_receipt_configuration.pusf_get_lst_from_tbl_sys_receipt_configuration(client, location, 50, "Druck")).Id)
    End Sub

    <Fact>
    Public Sub C8_next_number_of_the_range_in_force_on_the_date()
        Dim client = Guid.NewGuid, location = Guid.NewGuid, current = Guid.NewGuid
        Const sql = "INSERT INTO tbl_sys_masterdata (Id, Id_client, Id_location, Receipt, Start_date, Start, Binding_character, Number, Fixed_length) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, '-', @p6, @p7)"
        ' Two "Rechnung" ranges: the older one starts with prefix "RE" at number 41 with no fixed
        ' length. The newer one starts with "RE26" at number 7 with fixed length 4. The "Angebot"
        ' range must be ignored.
        db.Sql(sql, Guid.NewGuid, client, location, "Rechnung", #1/1/2025#, "RE", 41, 0)
        db.Sql(sql, current, client, location, "Rechnung", #1/1/2026#, "RE26", 7, 4)
        db.Sql(sql, Guid.NewGuid, client, location, "Angebot", #2/1/2026#, "AN", 3, 0)
        ' The date falls in the newer range, which is picked as the one in force. Its number goes
        ' from 7 to 8 and is padded to 4 digits, then joined to the prefix with "-", giving
        ' "RE26-0008". The row now stores 8.
        Assert.Equal("RE26-0008", SC.cls_autonumber.pusf_save_autonumber(client, location, "Rechnung", #3/15/2026#))
        Assert.Equal(8, db.Sql("SELECT Number FROM tbl_sys_masterdata WHERE Id = @p0", current))
        ' Uses the newer range's first day, so a start date counts as in force. With False as the
        ' sixth argument, the result repeats 0008 instead of moving on.
        Assert.Equal("RE26-0008", SC.cls_autonumber.pusf_save_autonumber(client, location, "Rechnung", #1/1/2026#, , False))
        ' The day before the newer range falls back to the older one: 41 becomes 42, and fixed
        ' length 0 means no padding, giving "RE-42".
        Assert.Equal("RE-42", SC.cls_autonumber.pusf_save_autonumber(client, location, "Rechnung", #12/31/2025#))
        ' Numbering only updates rows and never adds a range.
        Assert.Equal(3, db.Sql("SELECT COUNT(*) FROM tbl_sys_masterdata WHERE Id_client = @p0", client))
    End Sub

    <Fact>
    Public Sub C9_system_values_by_id_and_sorted_by_number()
        Dim client = Guid.NewGuid, location = Guid.NewGuid, id = Guid.NewGuid
        Const sql = "INSERT INTO tbl_sys_values (Id, Id_client, Id_location, Type, Name, Number_worth) VALUES (@p0, @p1, @p2, @p3, @p4, @p5)"
        db.Sql(sql, id, client, location, "Abwesenheit", "Krank", 3)
        db.Sql(sql, Guid.NewGuid, client, location, "Abwesenheit", "Urlaub", 1)
        db.Sql(sql, Guid.NewGuid, client, location, "Abwesenheit", "Schule", 2)
        db.Sql(sql, Guid.NewGuid, client, location, "Farbe", "Rot", 0)
        Assert.Equal("Krank", SC.cls_values.pusf_get_cls_from_tbl_sys_values(id).Name)
        ' The list is limited to the type and sorted by Number_worth ascending: 1 Urlaub, 2
        ' Schule, 3 Krank. The "Farbe" row is left out.
        Assert.Equal({"Urlaub", "Schule", "Krank"}, SC.cls_values.pusf_get_lst_from_tbl_sys_values(client, location, "Abwesenheit").Select(Function(x) x.Name))
    End Sub

    <Fact>
    Public Sub C10_extra_field_switches_of_a_form_control()
        Dim cf As New SC.cls_forms With {.formname = Key("frmC10_")}
        Const sql = "INSERT INTO tbl_sys_x_fields (form, control, field, utilize) VALUES (@p0, @p1, @p2, @p3)"
        db.Sql(sql, cf.formname, "ugd", "x_text1", True)
        db.Sql(sql, cf.formname, "ugd", "x_text2", False)
        db.Sql(sql, cf.formname, "other", "x_text3", True)
        ' The result maps each field name to its utilize flag, for the form's formname and the
        ' given control only. The "other" control's field is not included.
        Dim fields = SC.cls_x_fields.pusf_x_field_list(cf, "ugd")
        Assert.Equal(2, fields.Count)
        Assert.True(fields("x_text1"))
        Assert.False(fields("x_text2"))
        ' A third argument narrows the result to that one field.
        Assert.Equal("x_text2", Assert.Single(SC.cls_x_fields.pusf_x_field_list(cf, "ugd", "x_text2")).Key)
        ' With a second row for x_text1 the call no longer returns a dictionary but Nothing.
        db.Sql(sql, cf.formname, "ugd", "x_text1", False)
        Assert.Null(SC.cls_x_fields.pusf_x_field_list(cf, "ugd"))
    End Sub

    <Fact>
    Public Sub C11_takeover_mappings_of_a_form_or_all()
        Dim cf As New SC.cls_forms With {.formname = Key("frmC11_")}
        Dim ids = {Guid.NewGuid, Guid.NewGuid, Guid.NewGuid}
        ' Source and target field both get @p2.
        Const sql = "INSERT INTO tbl_sys_x_takeover (id, form, source_field, target_field) VALUES (@p0, @p1, @p2, @p2)"
        db.Sql(sql, ids(0), cf.formname, "name")
        db.Sql(sql, ids(1), cf.formname, "street")
        db.Sql(sql, ids(2), Key("frmC11_"), "town")
        ' With a form, only that form's mappings come back. The ids are sorted on both sides
        ' because no order is expected.
        Assert.Equal(ids.Take(2).OrderBy(Function(x) x), SC.cls_x_takeover.pusf_x_takeover_list(cf).Select(Function(x) x.id).OrderBy(Function(x) x))
        ' Without an argument, every mapping is returned, including the one of the other form.
        Dim all = SC.cls_x_takeover.pusf_x_takeover_list().Select(Function(x) x.id).ToList
        Assert.All(ids, Sub(i) Assert.Contains(i, all))
    End Sub

    <Fact>
    Public Sub C12_table_property_lookup_ignores_case()
        Dim entry As New SC.cls_database_property With {.flag = Key("C12_Kunden"), .table = "tbl_md_address"}
        ' plst_data is a shared list; the Finally block removes the entry again so that other
        ' tests never see it.
        SC.plst_data.Add(entry)
        Try
            ' The lookup compares the flag without regard to case, so the upper-case key finds the
            ' same instance.
            Assert.Same(entry, SC.puss_search_plst_data(entry.flag.ToUpper))
            Assert.Null(SC.puss_search_plst_data("C12_fehlt"))
            Assert.Null(SC.puss_search_plst_data(""))
        Finally
            SC.plst_data.Remove(entry)
        End Try
    End Sub

    <Fact>
    Public Sub C13_ribbon_caption_from_the_form_inscriptions()
        Dim form = Key("frmC13_")
        Const sql = "INSERT INTO tbl_sys_inscriptions (form, control, name, text, language) VALUES (@p0, 'ribbon', @p1, @p2, 'de')"
        db.Sql(sql, form, "Artikel", "Artikelstamm")
        ' Same name but another form; it must not end up in the list.
        db.Sql(sql, Key("frmC13_"), "Artikel", "Falsch")
        Dim lst As New List(Of SC.cls_forms.inscriptions)
        ' pss_fill loads only the inscriptions of the given form.
        SC.cls_design.pss_fill(lst, form)
        Assert.Equal("de", Assert.Single(lst).language)
        Using tbm As New UltraToolbarsManager
            tbm.Ribbon.Caption = "Artikel"
            ' The ribbon caption "Artikel" matches the inscription name and is replaced by its
            ' text. pss_form also sets the menu side-strip text to a fixed value.
            SC.cls_design.pss_form(tbm, lst)
            Assert.Equal("Artikelstamm", tbm.Ribbon.Caption)
            Assert.Equal("My Company Name", tbm.MenuSettings.SideStripText)
        End Using
    End Sub

    <Fact>
    Public Sub C13_usercontrol_options_set_enabled_and_visible()
        Using b As New Button, p As New Panel
            ' Each option sets the named property on its control. The value may be a Boolean or a
            ' string such as "False".
            SC.usercontrol_options.pus_initialize(New List(Of SC.usercontrol_options) From {
                New SC.usercontrol_options With {.control = b, .property_type = SC.usercontrol_options.control_options.enabled, .value = False},
                New SC.usercontrol_options With {.control = p, .property_type = SC.usercontrol_options.control_options.visible, .value = "False"}})
            Assert.False(b.Enabled)
            Assert.False(p.Visible)
        End Using
    End Sub

    ''' <summary>
    ''' One right of owner (typ User, Group or Modul) on a form: flags read, new, edit, delete,
    ''' export as "11100", controls as "name:EV" with Enabled and Visible 0 or 1.
    ''' </summary>
    Private Sub AddRight(owner As Guid, typ As String, form As Guid, flags As String, ParamArray controls As String())
        ' The flag string maps by position to read, new, edit, delete and export. For example
        ' "11100" grants read, new and edit. Each control string gets its own tbl_SYS_Control row,
        ' so equal names in several rights stay separate records.
        Dim r = Guid.NewGuid, rf = Guid.NewGuid
        db.Sql("INSERT INTO tbl_SYS_Rights (ID, ID_User_Group_Modul, Typ, Name) VALUES (@p0, @p1, @p2, 'Recht')", r, owner, typ)
        db.Sql("INSERT INTO tbl_SYS_Rights_Form (ID, ID_tbl_SYS_Rights, ID_tbl_SYS_Form, [Read], [New], Edit, [Delete], Export) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7)",
               rf, r, form, flags(0) = "1"c, flags(1) = "1"c, flags(2) = "1"c, flags(3) = "1"c, flags(4) = "1"c)
        For Each c In controls
            Dim ctl = Guid.NewGuid
            db.Sql("INSERT INTO tbl_SYS_Control (ID, Name) VALUES (@p0, @p1)", ctl, c.Split(":"c)(0))
            ' The last two characters of "name:EV" are Enabled and Visible; "tabExtra:10" stores
            ' enabled true and visible false.
            db.Sql("INSERT INTO tbl_SYS_Rights_Form_Control (ID, ID_tbl_SYS_Rights_Form, id_control, Enabled, Visible) VALUES (@p0, @p1, @p2, @p3, @p4)",
                   Guid.NewGuid, rf, ctl, c(c.Length - 2) = "1"c, c(c.Length - 1) = "1"c)
        Next
    End Sub

    ''' <summary>
    ''' A user "anna" with a module (read only), a group (all rights) and own rights (no delete,
    ''' no export) on one form; returns the user id and sets the form name.
    ''' </summary>
    Private Function RightsOfAnna(ByRef formname As String) As Guid
        Dim user = Guid.NewGuid, form = Guid.NewGuid, modul = Guid.NewGuid, group = Guid.NewGuid
        ' The form name is created here and handed back through ByRef, since the caller needs it
        ' for lookups.
        formname = Key("frmC15_")
        db.Sql("INSERT INTO tbl_sys_user (id, login_name) VALUES (@p0, 'anna')", user)
        db.Sql("INSERT INTO tbl_SYS_Form (ID, Name) VALUES (@p0, @p1)", form, formname)
        db.Sql("INSERT INTO tbl_SYS_Modul (ID, Name) VALUES (@p0, 'Stammdaten')", modul)
        ' Links the module to the user with priority 5; the rights tree reports this priority.
        db.Sql("INSERT INTO tbl_SYS_User_Group_Modul (ID, ID_tbl_SYS_Modul, ID_User_Group, Typ, Priorität) VALUES (@p0, @p1, @p2, 'User', 5)", Guid.NewGuid, modul, user)
        db.Sql("INSERT INTO tbl_SYS_Group (ID, Name) VALUES (@p0, 'Vertrieb')", group)
        db.Sql("INSERT INTO tbl_SYS_UserGroup (ID, ID_tbl_SYS_User, ID_tbl_SYS_Group, Priorität) VALUES (@p0, @p1, @p2, 1)", Guid.NewGuid, user, group)
        ' Setup: the module grants read only plus btnPrint, and the group grants everything plus
        ' three controls. The user's own right grants read, new and edit, blocks btnDelete, hides
        ' tabExtra and tabStamm, and disables rbNew.
        AddRight(modul, "Modul", form, "10000", "btnPrint:11")
        AddRight(group, "Group", form, "11111", "btnDelete:11", "tabExtra:11", "grpDruck:11")
        AddRight(user, "User", form, "11100", "btnDelete:00", "tabExtra:10", "rbNew:01", "tabStamm:10")
        Return user
    End Function

    <Fact>
    Public Sub C14_rights_tree_of_a_user()
        Dim formname As String = Nothing
        Dim user = RightsOfAnna(formname)
        Dim u As New rights.cls_user
        u.ps_fill_user(user, db.conn_str)
        Assert.Equal("anna", u.name)
        ' The user has exactly one module, and its rights chain leads down to the btnPrint
        ' control.
        Assert.Equal(5, Assert.Single(u.lst_cls_modul).priority)
        Assert.Equal("btnPrint", u.lst_cls_modul(0).lst_cls_rights(0).lst_cls_rights_form(0).lst_cls_rights_form_control(0).name)
        Assert.Equal("Vertrieb", Assert.Single(u.lst_cls_group).name)
        Assert.Equal(formname, Assert.Single(u.lst_cls_group(0).lst_cls_rights).lst_cls_rights_form(0).form_name)
        ' The user's own right keeps all four of its controls.
        Assert.Equal(4, Assert.Single(u.lst_cls_rights).lst_cls_rights_form(0).lst_cls_rights_form_control.Count)
        ' An unknown user id gives Nothing.
        Assert.Null(u.pf_get_user_name(Guid.NewGuid, db.conn_str))
    End Sub

    <Fact>
    Public Sub C14_FillUser_takes_the_session_user()
        Dim form = Guid.NewGuid, formname = Key("frmC14_")
        db.Sql("INSERT INTO tbl_SYS_Form (ID, Name) VALUES (@p0, @p1)", form, formname)
        AddRight(DatabaseFixture.id_user, "User", form, "10100")
        Dim u As New rights.cls_user
        ' FillUser loads the session user of the fixture, whose login name is "test".
        u.FillUser()
        Assert.Equal("test", u.name)
        ' "10100" sets read and edit, so edit is true.
        Assert.True(u.pf_get_formrights(formname).edit)
    End Sub

    <Fact>
    Public Sub C15_rights_merge_with_the_users_own_last()
        Dim formname As String = Nothing
        Dim u As New rights.cls_user
        u.ps_fill_user(RightsOfAnna(formname), db.conn_str)
        ' The form name is matched without regard to case.
        Dim f = u.pf_get_formrights(formname.ToUpper)
        Assert.True(f.read And f.[new] And f.edit)
        ' Delete and export are false even though the group grants "11111": the user's own right
        ' is applied last and replaces the earlier values.
        Assert.False(f.delete Or f.export)
        Assert.Null(u.pf_get_formrights("frmUnbekannt"))
        Dim all = u.pf_fill_rights_of_form(formname)
        Assert.False(all.delete)
        ' Control rows are collected without merging names: 1 from the module, 3 from the group
        ' and 4 from the user make 8.
        Assert.Equal(8, all.lst_cls_rights_form_control.Count)
        ' btnDelete is enabled by the group but the user's own "00" comes later, so it ends
        ' disabled.
        Assert.False(u.pf_Fill_control_rights(formname, "btnDelete").enabled)
        Assert.True(u.pf_Fill_control_rights(formname, "btnPrint").visible)
        ' An unknown form gives an empty rights object with no read and an empty control list, not
        ' Nothing.
        Dim none = u.pf_fill_rights_of_form("frmUnbekannt")
        Assert.False(none.read)
        Assert.Empty(none.lst_cls_rights_form_control)
    End Sub

    <Fact>
    Public Sub C15_Check_Rights_on_nested_controls_and_ribbon()
        Dim formname As String = Nothing
        Dim u As New rights.cls_user
        u.ps_fill_user(RightsOfAnna(formname), db.conn_str)
        Using f As New Form, tbm As New UltraToolbarsManager
            Dim pnl As New Panel, btnDelete As New Button With {.Name = "btnDelete"}, btnPrint As New Button With {.Name = "btnPrint", .Enabled = False}
            Dim tabExtra As New UltraTabPageControl With {.Name = "tabExtra", .Enabled = False}
            pnl.Controls.Add(btnDelete) : pnl.Controls.Add(btnPrint)
            f.Controls.Add(pnl) : f.Controls.Add(tabExtra)
            tbm.Tools.Add(New ButtonTool("rbNew")) : tbm.Tools.Add(New ButtonTool("rbSave"))
            Dim tab = tbm.Ribbon.Tabs.Add(New RibbonTab("tabStamm", "Stamm"))
            Dim grp = tab.Groups.Add(New RibbonGroup("grpDruck", "Druck") With {.Visible = False})
            ' Controls are found inside containers: btnDelete sits in a panel and is still
            ' disabled. btnPrint starts disabled and is enabled by the module right "11".
            u.ps_Check_Rights(formname, f, tbm)
            Assert.False(btnDelete.Enabled)
            Assert.True(btnPrint.Enabled)
            ' "tabExtra:10" keeps the page enabled but hides its tab.
            Assert.True(tabExtra.Enabled)
            Assert.False(tabExtra.Tab.Visible)
            ' "rbNew:01" disables the ribbon tool and leaves it visible. rbSave has no right row
            ' and keeps its state.
            Assert.False(tbm.Tools("rbNew").SharedProps.Enabled)
            Assert.True(tbm.Tools("rbNew").SharedProps.Visible)
            Assert.True(tbm.Tools("rbSave").SharedProps.Enabled)
            ' The ribbon tab and group are matched by key. tabStamm is hidden, and grpDruck is
            ' made visible by the group right although it started hidden.
            Assert.False(tab.Visible)
            Assert.True(grp.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub C17_list_and_label_instance_per_call()
        ' ListLabel creates a new instance on each call, with licensing info already set.
        Dim first = SC.ListLabel()
        Assert.NotNull(first)
        Assert.NotSame(first, SC.ListLabel())
        Assert.False(String.IsNullOrEmpty(first.LicensingInfo))
    End Sub
End Class
