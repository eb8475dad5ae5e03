Imports ixledor.database
Imports pp = ixledor.global.data.pps
Imports MSG = ixledor.global.PPS.MachineryAndShiftsheduleGroup

<Collection("database")>
Public Class MasterdataDbTests
    ''' <summary>
    ''' Fixture used to seed rows directly and to count what the classes under test write.
    ''' </summary>
    Private ReadOnly db As DatabaseFixture
    Public Sub New(fixture As DatabaseFixture)
        UseGermanCulture()
        db = fixture
    End Sub

    ''' <summary>
    ''' An RTF text whose plain form is "Hallo Welt" followed by whitespace, which the assertions
    ''' trim off.
    ''' </summary>
    Private Const rtf As String = "{\rtf1\ansi{\fonttbl{\f0 Arial;}}\f0 Hallo {\b Welt}\par}"

    ''' <summary>
    ''' Inserts a number range for receipt type "Kunde" with "-" as the binding character, starting
    ''' at the given number and padded to the given fixed length.
    ''' </summary>
    Private Sub StoreNumberRange(client As Guid, location As Guid, start_date As Date, start As String, number As Integer, length As Integer)
        db.Sql("INSERT INTO tbl_sys_masterdata_numbers (Id, Id_client, Id_location, Receipt, Start_date, Start, Binding_character, Number, Fixed_length) VALUES (@p0, @p1, @p2, 'Kunde', @p3, @p4, '-', @p5, @p6)",
               Guid.NewGuid, client, location, start_date, start, number, length)
    End Sub

    <Fact>
    Public Sub D1_current_number_of_range_and_advance()
        Dim client = Guid.NewGuid
        ' Start "K", number 17 and fixed length 4 give "K-0017"; the range sits under a random
        ' location, and the lookup below passes Guid.Empty.
        StoreNumberRange(client, Guid.NewGuid, #1/1/2020#, "K", 17, 4)
        Assert.Equal("K-0017", masterdata.cls_receipt_numbers.pusf_get_current_receiptnumber("Kunde", #6/1/2024#, client, Guid.Empty))
        ' Advancing returns True and moves the stored number from 17 to 18.
        Assert.True(masterdata.cls_receipt_numbers.pusf_add_one_to_current_receiptnumber("Kunde", #6/1/2024#, client, Guid.Empty))
        Assert.Equal("K-0018", masterdata.cls_receipt_numbers.pusf_get_current_receiptnumber("Kunde", #6/1/2024#, client, Guid.Empty))
    End Sub

    <Fact>
    Public Sub D1_range_by_date_location_and_type()
        Dim client = Guid.NewGuid, loc1 = Guid.NewGuid, loc2 = Guid.NewGuid
        ' Location 1 has range A from 2020 and range B from 2024, location 2 has range C, and a
        ' "Lieferant" row checks that the receipt type is filtered.
        StoreNumberRange(client, loc1, #1/1/2020#, "A", 5, 0)
        StoreNumberRange(client, loc1, #1/1/2024#, "B", 7, 3)
        StoreNumberRange(client, loc2, #1/1/2023#, "C", 9, 0)
        db.Sql("INSERT INTO tbl_sys_masterdata_numbers (Id, Id_client, Id_location, Receipt, Start_date, Start, Number, Fixed_length) VALUES (@p0, @p1, @p2, 'Lieferant', @p3, 'L', 1, 0)", Guid.NewGuid, client, loc1, #1/1/2021#)
        ' A fixed length of 0 means no padding; on the last day of 2023 range B has not started
        ' yet, so location 1 still uses A.
        Assert.Equal("A-5", masterdata.cls_receipt_numbers.pusf_get_current_receiptnumber("Kunde", #12/31/2023#, client, loc1))
        ' The start date is inclusive: from its first day B applies, padded to three digits.
        Assert.Equal("B-007", masterdata.cls_receipt_numbers.pusf_get_current_receiptnumber("Kunde", #1/1/2024#, client, loc1))
        Assert.Equal("C-9", masterdata.cls_receipt_numbers.pusf_get_current_receiptnumber("Kunde", #12/31/2023#, client, loc2))
        ' With Guid.Empty the lookup is not limited to location 1 and returns C-9 here.
        Assert.Equal("C-9", masterdata.cls_receipt_numbers.pusf_get_current_receiptnumber("Kunde", #12/31/2023#, client, Guid.Empty))
        ' Advancing changes only the range that applies to this date and location; B and C keep
        ' their numbers.
        masterdata.cls_receipt_numbers.pusf_add_one_to_current_receiptnumber("Kunde", #12/31/2023#, client, loc1)
        Assert.Equal("A-6", masterdata.cls_receipt_numbers.pusf_get_current_receiptnumber("Kunde", #12/31/2023#, client, loc1))
        Assert.Equal("B-007", masterdata.cls_receipt_numbers.pusf_get_current_receiptnumber("Kunde", #1/1/2024#, client, loc1))
        Assert.Equal("C-9", masterdata.cls_receipt_numbers.pusf_get_current_receiptnumber("Kunde", #12/31/2023#, client, loc2))
    End Sub

    <Fact>
    Public Sub D2_operation_group_save_load_list_delete()
        ' SaveClass twice on the same object leaves one row, so the second call updates by
        ' Id_OperationGroup.
        Dim og As New masterdata.OperationGroup With {.Name = "Drehen", .Number = "AG-1", .LeadTime = 3, .Rework = False}
        og.SaveClass()
        og.Rework = True
        og.SaveClass()
        Assert.Equal(1, CInt(db.Sql("SELECT COUNT(*) FROM tbl_md_OperationGroup WHERE Id_OperationGroup = @p0", og.Id_OperationGroup)))
        Dim loaded As New masterdata.OperationGroup
        loaded.LoadClass(og.Id_OperationGroup)
        Assert.Equal("Drehen", loaded.Name)
        Assert.Equal(3, loaded.LeadTime)
        Assert.True(loaded.Rework)
        ' A freshly loaded object reports no pending changes.
        Assert.False(loaded.puf_getChangestate)
        loaded.Name = "Fräsen"
        loaded.SaveClass()
        ' The list is read again from the database, so it shows the renamed record.
        Dim all = masterdata.OperationGroup.lst_OperationGroup().FindAll(Function(o) o.Id_OperationGroup = og.Id_OperationGroup)
        Assert.Equal("Fräsen", Assert.Single(all).Name)
        loaded.DeleteClass()
        Assert.DoesNotContain(masterdata.OperationGroup.lst_OperationGroup(), Function(o) o.Id_OperationGroup = og.Id_OperationGroup)
    End Sub

    <Fact>
    Public Sub D3_terms_of_payment_new_and_unchanged_does_not_ask_or_save()
        ' puf_cls_new returns True, gives a new id, resets the values set here to 0 and puts in
        ' the placeholder text.
        Dim t As New masterdata.cls_terms_of_payment With {.cash_day_1 = 10, .cash_discount_1 = 2D, .net_days = 30}
        Dim first = t.id
        Assert.True(t.puf_cls_new())
        Assert.NotEqual(first, t.id)
        Assert.Equal(0, t.cash_day_1)
        Assert.Equal(0D, t.cash_discount_1)
        Assert.Equal(0, t.net_days)
        Assert.Equal("da steht noch nix", t.terms_of_payment)
        ' After AcceptChanges the record counts as unchanged, so pus_fill_cls returns
        ' DialogResult.None and writes no row.
        t.pus_AcceptChanges()
        Assert.Equal(DialogResult.None, t.pus_fill_cls())
        Assert.Equal(0, CInt(db.Sql("SELECT COUNT(*) FROM tbl_md_terms_of_payment WHERE id = @p0", t.id)))
    End Sub

    <Fact>
    Public Sub D4_user_setting_save_and_load()
        ' Rows are keyed by Id, so the second SaveClass on the same Id updates the Setting instead
        ' of adding a row.
        Dim s As New masterdata.user_settings With {.Id = Guid.NewGuid, .IdUser = DatabaseFixture.id_user, .Object = "frm_article.grid", .Setting = "<layout/>"}
        s.SaveClass()
        Dim loaded As New masterdata.user_settings With {.Id = s.Id}
        loaded.LoadClass()
        Assert.Equal(DatabaseFixture.id_user, loaded.IdUser)
        Assert.Equal("frm_article.grid", loaded.Object)
        Assert.Equal("<layout/>", loaded.Setting)
        loaded.Setting = "<layout2/>"
        loaded.SaveClass()
        Assert.Equal(1, CInt(db.Sql("SELECT COUNT(*) FROM tbl_sys_user_settings WHERE Id = @p0", s.Id)))
        Assert.Equal("<layout2/>", db.Sql("SELECT Setting FROM tbl_sys_user_settings WHERE Id = @p0", s.Id))
    End Sub

    <Fact>
    Public Sub D6_rtf_setters_derive_plain_text()
        ' Each RTF setter also sets the matching plain-text property.
        Dim aa As New masterdata.cls_address_article With {.Rtf_article_long_text = rtf}
        Assert.Equal("Hallo Welt", aa.article_long_text.TrimEnd)
        Dim dt As New masterdata.cls_default_text With {.rtf_text = rtf}
        Assert.Equal("Hallo Welt", dt.text.TrimEnd)
        Dim dd As New accounting.cls_dunning_document_type With {.rtf_end_text = rtf}
        Assert.Equal("Hallo Welt", dd.end_text.TrimEnd)
        Dim r As New transactiondata.cls_receipt With {.RTF_starttext = rtf}
        Assert.Equal("Hallo Welt", r.starttext.TrimEnd)
        ' Setting the RTF to Nothing reads back as an empty string, while the plain text becomes
        ' Nothing.
        r.RTF_starttext = Nothing
        Assert.Equal("", r.RTF_starttext)
        Assert.Null(r.starttext)
    End Sub

    <Fact>
    Public Sub D9_machinery_group_crud()
        ' A save with False returns DialogResult.Yes and writes the record.
        Dim g As New pp.machinery_group(True) With {.name = "Drehmaschinen", .comment = "Halle 1"}
        Assert.Equal(DialogResult.Yes, g.puf_save(False))
        Dim loaded As New pp.machinery_group
        loaded.pus_fill(g.id)
        Assert.Equal("Drehmaschinen", loaded.name)
        ' The operation group link was never set, so it loads as Nothing.
        Assert.Null(loaded.id_operation_group)
        Dim copy = loaded.Clone()
        Assert.Equal(g.id, copy.id)
        loaded.comment = "Halle 2"
        Assert.Equal(DialogResult.Yes, loaded.puf_save(False))
        Dim lst As New List(Of pp.machinery_group)
        ' pus_fill_list refills the list, since after the delete the removed record is no longer
        ' in it.
        pp.machinery_group.pus_fill_list(lst)
        Assert.Equal("Halle 2", Assert.Single(lst, Function(x) x.id = g.id).comment)
        loaded.pus_delete(False)
        pp.machinery_group.pus_fill_list(lst)
        Assert.DoesNotContain(lst, Function(x) x.id = g.id)
    End Sub

    <Fact>
    Public Sub D9_unchanged_record_counts_as_saved_without_writing()
        ' A record accepted without changes still counts as saved, yet no row exists for its id.
        Dim g As New pp.machinery_group(False) With {.name = "x"}
        g.pus_AcceptChanges()
        Assert.Equal(DialogResult.Yes, g.puf_save())
        Assert.Equal(0, CInt(db.Sql("SELECT COUNT(*) FROM tbl_md_machinery_group WHERE id = @p0", g.id)))
    End Sub

    <Fact>
    Public Sub D10_machine_save_fill_list()
        Dim m As New pp.machine(True) With {.name = "DMG 1", .construction_year = 2015, .purchase_date = #3/15/2016#, .id_machinery_group = Guid.NewGuid}
        Assert.Equal(DialogResult.Yes, m.puf_save(False))
        Dim loaded As New pp.machine
        loaded.pus_fill(m.id)
        Assert.Equal("DMG 1", loaded.name)
        Assert.Equal(2015, loaded.construction_year)
        Assert.Equal(#3/15/2016#, loaded.purchase_date.Value)
        ' A date that was never set loads as Nothing, while purchase_date keeps its value.
        Assert.Null(loaded.status_change_date)
        Assert.Equal(m.id_machinery_group, loaded.id_machinery_group)
        Dim lst As New List(Of pp.machine)
        pp.machine.pus_fill_list(lst)
        Assert.Contains(lst, Function(x) x.id = m.id)
    End Sub

    <Fact>
    Public Sub D11_operation_group_save_fill_list()
        Dim o As New pp.operation_group(True) With {.name = "Fräsen", .sequence = 20, .lead_time = 2, .capacity_planning = True}
        Assert.Equal(DialogResult.Yes, o.puf_save(False))
        Dim loaded As New pp.operation_group
        loaded.pus_fill(o.id)
        Assert.Equal("Fräsen", loaded.name)
        Assert.Equal(20, loaded.sequence)
        Assert.True(loaded.capacity_planning)
        Dim lst As New List(Of pp.operation_group)
        pp.operation_group.pus_fill_list(lst)
        Assert.Contains(lst, Function(x) x.id = o.id)
    End Sub

    <Fact>
    Public Sub D12_machine_operation_group_crud()
        ' Only the machine is set; loading afterwards shows a power factor of 100 and no machinery
        ' group.
        Dim a As New pp.machine_operation_group(True) With {.id_machine = Guid.NewGuid}
        Assert.Equal(DialogResult.Yes, a.puf_save(False))
        Dim loaded As New pp.machine_operation_group
        loaded.pus_fill(a.id)
        Assert.Equal(100, loaded.power_factor)
        Assert.Equal(a.id_machine, loaded.id_machine)
        Assert.Null(loaded.id_machinery_group)
        Dim lst As New List(Of pp.machine_operation_group)
        pp.machine_operation_group.pus_fill_list(lst)
        Assert.Contains(lst, Function(x) x.id = a.id)
        ' Deleting by the id argument works on a new, unloaded instance.
        Call New pp.machine_operation_group().pus_delete(False, a.id)
        pp.machine_operation_group.pus_fill_list(lst)
        Assert.DoesNotContain(lst, Function(x) x.id = a.id)
    End Sub

    <Fact>
    Public Sub D13_contract_read_with_state_and_article_quantity()
        Dim id = Guid.NewGuid
        ' quantity sums only the "Artikel" positions, 4 + 2.5 = 6.5, and ignores the "Text" row of
        ' 100.
        db.Sql("INSERT INTO tbl_td_contract (id, receipt_number, receipt_date, customer_number, name, town, start_date, capacity_planning) VALUES (@p0, 'AB-10001', @p1, 'K-100', 'Muster GmbH', 'Berlin', @p2, 1)", id, #5/2/2024#, #5/10/2024#)
        db.Sql("INSERT INTO tbl_td_contract_position (id, id_receipt, position_type, quantity) VALUES (@p0, @p1, 'Artikel', 4), (@p2, @p1, 'Artikel', 2.5), (@p3, @p1, 'Text', 100)", Guid.NewGuid, id, Guid.NewGuid, Guid.NewGuid)
        ' status comes from the "receipt" state row (2), not the "receipt_position" row (9).
        db.Sql("INSERT INTO tbl_td_receipt_state (Id, Statetype, State) VALUES (@p0, 'receipt', 2), (@p0, 'receipt_position', 9)", id)
        Dim c As New pp.contract
        c.pus_fill(id)
        Assert.Equal("AB-10001", c.receipt_number)
        Assert.Equal(#5/2/2024#, c.receipt_date)
        Assert.Null(c.order_date)
        Assert.Equal("Muster GmbH", c.name)
        Assert.Equal(2, c.status)
        Assert.Equal(6.5D, c.quantity)
        Assert.Equal(#5/10/2024#, c.start_date.Value)
        Assert.True(c.capacity_planning)
        Dim lst As New List(Of pp.contract)
        ' The list is filtered by item/value pairs, here the customer number, so only this
        ' contract is returned.
        pp.contract.pus_fill_list(lst, New List(Of cls_item_value) From {New cls_item_value With {.item = "customer_number", .value = "K-100"}})
        Assert.Equal(id, Assert.Single(lst).id_contract)
    End Sub

    <Fact>
    Public Sub D14_machinery_and_shiftshedule_groups()
        Dim mg As New pp.machinery_group(True) With {.name = "Pressen"}
        mg.puf_save(False)
        Dim sg = Guid.NewGuid
        ' Only the "shiftshedule_group" type should appear in the shift list, not the "holiday"
        ' entry.
        db.Sql("INSERT INTO tbl_sys_values (Id, Type, Name) VALUES (@p0, 'shiftshedule_group', 'Frühschicht'), (@p1, 'holiday', 'Urlaub')", sg, Guid.NewGuid)
        Dim link As New MSG.ClsMachineryAndShiftsheduleGroup With {.Id_MachineryGroup = mg.id, .Id_ShiftsheduleGroup = sg, .Factor = 80}
        link.SaveClass()
        link.Factor = 90
        ' The second SaveClass updates the same link, so the loaded list shows factor 90 in one
        ' entry.
        link.SaveClass()
        Dim groups As New ixledor.global.PPS.MachineryAndShiftsheduleGroup
        groups.LoadList()
        Dim found = Assert.Single(groups.ListOfMachineryAndShiftsheduleGroup, Function(x) x.Id = link.Id)
        Assert.Equal(90, found.Factor)
        Assert.False(found.puf_getChangestate)
        ' Passing True appends an "<ohne>" entry at the end of the machinery group list.
        groups.LoadListOfMachineryGroup(True)
        Assert.Contains(groups.ListOfMachineryGroup, Function(x) x.Id = mg.id AndAlso x.Name = "Pressen")
        Assert.Equal("<ohne>", groups.ListOfMachineryGroup.Last.Name)
        groups.LoadListOfShiftsheduleGroup(False)
        Assert.Contains(groups.ListOfShiftsheduleGroup, Function(x) x.Id = sg AndAlso x.Name = "Frühschicht")
        Assert.DoesNotContain(groups.ListOfShiftsheduleGroup, Function(x) x.Name = "Urlaub")
        Dim loaded As New MSG.ClsMachineryAndShiftsheduleGroup With {.Id = link.Id}
        loaded.LoadClass()
        Assert.Equal(sg, loaded.Id_ShiftsheduleGroup)
        loaded.DeleteClass()
        Assert.Equal(0, CInt(db.Sql("SELECT COUNT(*) FROM tbl_md_machinery_and_shiftshedule_group WHERE Id = @p0", link.Id)))
    End Sub

    <Fact>
    Public Sub D14_unsaved_link_is_not_deleted_and_filter_load()
        Dim mg = Guid.NewGuid
        ' A link saved without a shift group id, found again below by filtering on the machinery
        ' group.
        Dim link As New MSG.ClsMachineryAndShiftsheduleGroup With {.Id_MachineryGroup = mg, .Factor = 50}
        link.SaveClass()
        Dim other As New MSG.ClsMachineryAndShiftsheduleGroup With {.Id = link.Id}
        ' This instance has only its Id set and was never loaded, and the row survives the
        ' DeleteClass call.
        other.DeleteClass()
        Dim byGroup As New MSG.ClsMachineryAndShiftsheduleGroup
        byGroup.LoadClass(New List(Of cls_item_value) From {New cls_item_value With {.item = "Id_MachineryGroup", .value = mg}})
        Assert.Equal(link.Id, byGroup.Id)
        Assert.Equal(50, byGroup.Factor)
    End Sub

    <Fact>
    Public Sub D15_message_to_one_user_then_read_and_shown()
        Dim user = Guid.NewGuid
        ' Writes one unread message for this user, with "test" as the creator.
        infocenter.puss_send_message_to_infocenter(user, "Bitte Stempelzeit prüfen", "test", db.conn_str)
        Dim id As Guid = db.Sql("SELECT id FROM tbl_sys_infocenter WHERE id_user = @p0", user)
        Assert.Equal("Bitte Stempelzeit prüfen", db.Sql("SELECT message FROM tbl_sys_infocenter WHERE id = @p0", id))
        Assert.False(CBool(db.Sql("SELECT [read] FROM tbl_sys_infocenter WHERE id = @p0", id)))
        ' Marking as shown leaves the read flag false; only puss_set_read sets read and a
        ' read_datetime.
        infocenter.puss_set_shown(id, db.conn_str)
        Assert.True(CBool(db.Sql("SELECT shown FROM tbl_sys_infocenter WHERE id = @p0", id)))
        Assert.False(CBool(db.Sql("SELECT [read] FROM tbl_sys_infocenter WHERE id = @p0", id)))
        infocenter.puss_set_read(id, db.conn_str)
        Assert.True(CBool(db.Sql("SELECT [read] FROM tbl_sys_infocenter WHERE id = @p0", id)))
        Assert.IsType(Of Date)(db.Sql("SELECT read_datetime FROM tbl_sys_infocenter WHERE id = @p0", id))
        Assert.Equal("test", db.Sql("SELECT creator FROM tbl_sys_infocenter WHERE id = @p0", id))
    End Sub

    <Fact>
    Public Sub D15_empty_user_sends_to_every_infocenter_user()
        Dim u1 = Guid.NewGuid, u2 = Guid.NewGuid
        ' Two infocenter users, one with timetracking 1 and one with 0.
        db.Sql("INSERT INTO tbl_sys_infocenter_user (id, id_user, domainname, timetracking) VALUES (@p0, @p1, 'DOM\a', 1), (@p2, @p3, 'DOM\b', 0)", Guid.NewGuid, u1, Guid.NewGuid, u2)
        ' Guid.Empty as the recipient writes exactly one row for each infocenter user, whatever
        ' their timetracking flag.
        infocenter.puss_send_message_to_infocenter(Guid.Empty, "Rundschreiben", "test", db.conn_str)
        For Each u In {u1, u2}
            Assert.Equal("Rundschreiben", db.Sql("SELECT message FROM tbl_sys_infocenter WHERE id_user = @p0", u))
            Assert.Equal(1, CInt(db.Sql("SELECT COUNT(*) FROM tbl_sys_infocenter WHERE id_user = @p0", u)))
        Next
    End Sub
End Class
