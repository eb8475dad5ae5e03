Imports ixledor.database
Imports Td = ixledor.global.data.transactiondata

''' <summary>Offers (10) and orders (20) as the receipt screens drive them, each form with its own number range.</summary>
<Collection("database")>
Public Class ReceiptDbTests
    ''' <summary>
    ''' Shared database fixture; tests in the database collection run one after another against it.
    ''' </summary>
    Private ReadOnly db As DatabaseFixture

    Public Sub New(fixture As DatabaseFixture)
        UseGermanCulture()
        db = fixture
    End Sub

    ''' <summary>
    ''' Builds a form with a unique name and seeds its own number range in tbl_sys_masterdata:
    ''' prefix AN, binding character '-', number 41, no fixed length. Receipts saved through such a
    ''' form are expected to draw AN-42 and then AN-43, so each test sees the same numbers whatever
    ''' other tests did.
    ''' </summary>
    Private Function Form(type As Integer) As system_config.cls_forms
        ' Table names are tbl_td_ plus the receipt name; the assertions below show type 10 mapping
        ' to tbl_td_offer.
        Dim name = Td.cls_receipt_type.pusf_Get_Receipt_Name(type)
        Dim f As New system_config.cls_forms With {.formname = "frm_" & name & Guid.NewGuid.ToString("N"), .Receipt_type = type,
            .tablename_receipt = "tbl_td_" & name, .tablename_position = "tbl_td_" & name & "_position"}
        db.Sql("INSERT INTO tbl_sys_masterdata (Id, Id_client, Id_location, Receipt, Start_date, Start, Binding_character, Number, Fixed_length) VALUES (@p0, @p1, @p2, @p3, '20240101', 'AN', '-', 41, 0)",
               Guid.NewGuid, DatabaseFixture.id_client, DatabaseFixture.id_location, f.formname)
        Return f
    End Function

    Private Shared Function NewReceipt(f As system_config.cls_forms) As Td.cls_receipt
        ' The fixed receipt date and name are what the title text and the reload assertions check
        ' against.
        Dim r As New Td.cls_receipt With {.id = Guid.NewGuid, .id_client = DatabaseFixture.id_client, .receipt_date = #1/2/2024#, .name = "Muster GmbH"}
        r.puos_save(f)
        Return r
    End Function

    Private Shared Function NewPosition(r As Td.cls_receipt, f As system_config.cls_forms, quantity As Decimal) As Td.cls_position
        ' Mid from character 8 strips the seven-character tbl_td_ prefix, so tbl_td_offer gives
        ' offer as the receipt name.
        Dim p As New Td.cls_position With {.id = Guid.NewGuid, .id_receipt = r.id, .pos = r.puf_GetMaxPosition(r.id, Mid(f.tablename_receipt, 8)),
            .position_type = "Artikel", .decimal_places = 2, .retail_price = 50D, .quantity = quantity}
        ' Saving also gives the position a state row of its own (see E11), which Carried reads.
        p.puos_save(f)
        Return p
    End Function

    Private Shared Function Positions(r As Td.cls_receipt, f As system_config.cls_forms) As List(Of Td.cls_position)
        Dim lst As New List(Of Td.cls_position)
        ' Loads the position rows whose id_receipt matches. The tests compare the result in
        ' sequence, so it is expected in pos order.
        ixledor.global.variables.cls_database_global.pus_fill_class(lst, f.tablename_position, , New List(Of cls_item_value) From {New cls_item_value With {.item = "id_receipt", .value = r.id}}, New List(Of cls_item_value) From {New cls_item_value With {.item = "pos"}})
        Return lst
    End Function

    ''' <summary>
    ''' The quantity booked in a position's state row, that is, how much of it later receipts have
    ''' taken over, as E8 and E5_to_E9 show.
    ''' </summary>
    Private Function Carried(id As Guid) As Decimal
        Return db.Sql("SELECT Quantity FROM tbl_td_receipt_state WHERE Id = @p0 AND Statetype = 'receipt_position'", id)
    End Function

    Private Function Rows(table As String, id As Guid) As Integer
        ' The table name is concatenated into the SQL; only test literals are passed in.
        Return db.Sql("SELECT COUNT(*) FROM " & table & " WHERE id = @p0", id)
    End Function

    <Fact>
    Public Sub E1_receipt_number_range_of_the_date()
        ' A fresh client and location, so only the three ranges inserted here match. Each row
        ' holds a start date, a number and a fixed length, and the range with the latest start
        ' date not after the receipt date is expected to apply.
        Dim client = Guid.NewGuid, location = Guid.NewGuid
        For Each row In {({"20230101", "7", Nothing}), ({"20240101", "41", "4"}), ({"20250101", "900", Nothing})}
            db.Sql("INSERT INTO tbl_sys_receipt (Id, Id_client, Id_location, Receipt, Start_date, Start, Binding_character, Number, Fixed_lenght) VALUES (@p0, @p1, @p2, 'offer', @p3, 'AN', '-', @p4, @p5)",
                   Guid.NewGuid, client, location, row(0), row(1), row(2))
        Next
        ' The 2024 range applies: 41 padded to a fixed length of 4 gives AN-0041.
        Assert.Equal("AN-0041", Td.cls_receipt_numbers.pusf_get_current_receiptnumber("offer", #3/15/2024#, client, location))
        Assert.True(Td.cls_receipt_numbers.pusf_add_one_to_current_receiptnumber("offer", #3/15/2024#, client, location))
        ' After the increment, the same range yields 0042, and it is still found with an empty
        ' location.
        Assert.Equal("AN-0042", Td.cls_receipt_numbers.pusf_get_current_receiptnumber("offer", #3/15/2024#, client, Guid.Empty))
        ' The 2023 range has no fixed length, so 7 stays unpadded.
        Assert.Equal("AN-7", Td.cls_receipt_numbers.pusf_get_current_receiptnumber("offer", #12/31/2023#, client, location))
    End Sub

    <Fact>
    Public Sub E4_load_a_saved_receipt_and_save_it_again()
        Dim f = Form(10)
        Dim saved = NewReceipt(f)
        Dim r As New Td.cls_receipt
        r.pus_fill(saved.id, f.tablename_receipt, f.tablename_position)
        ' The reload reads back the number drawn on the first save.
        Assert.Equal("AN-42", r.receipt_number)
        Assert.Equal("Muster GmbH", r.name)
        Assert.Equal(#1/2/2024#, r.receipt_date)
        r.name = "Muster AG"
        ' Saving an existing receipt updates it in place: one receipt row, one state row, and the
        ' range counter stays at 42.
        r.puos_save(f)
        Assert.Equal("AN-42", db.Sql("SELECT receipt_number FROM tbl_td_offer WHERE id = @p0 AND name = 'Muster AG'", r.id))
        Assert.Equal(1, Rows("tbl_td_offer", r.id))
        Assert.Equal(1, Rows("tbl_td_receipt_state", r.id))
        Assert.Equal(42, db.Sql("SELECT Number FROM tbl_sys_masterdata WHERE Receipt = @p0", f.formname))
    End Sub

    <Fact>
    Public Sub E5_save_a_new_receipt_with_number_and_state()
        Dim f = Form(10)
        Dim r = NewReceipt(f)
        Assert.Equal("AN-42", db.Sql("SELECT receipt_number FROM tbl_td_offer WHERE id = @p0", r.id))
        ' A new receipt's state row uses the receipt id as both Id and Id_receipt, with state 0,
        ' the table name and type 10.
        Assert.Equal(0, db.Sql("SELECT State FROM tbl_td_receipt_state WHERE Id = @p0 AND Id_receipt = @p0 AND Statetype = 'receipt' AND Receipt = 'tbl_td_offer' AND Receipt_type = 10", r.id))
        Assert.Equal("AN-43", NewReceipt(f).receipt_number)
        Dim kept As New Td.cls_receipt With {.id = Guid.NewGuid, .receipt_date = #1/2/2024#, .receipt_number = "AN-1"}
        ' Saving with False keeps the given number instead of drawing a new one.
        kept.puos_save(f, False)
        Assert.Equal("AN-1", db.Sql("SELECT receipt_number FROM tbl_td_offer WHERE id = @p0", kept.id))
    End Sub

    <Fact>
    Public Sub E6_delete_a_receipt_with_its_positions()
        Dim f = Form(10)
        Dim r = NewReceipt(f)
        NewPosition(r, f, 2D)
        NewPosition(r, f, 3D)
        ' Deleting removes the receipt row, its positions and every state row tied to the receipt.
        r.puos_delete(f)
        Assert.Equal(0, Rows("tbl_td_offer", r.id))
        Assert.Equal(0, db.Sql("SELECT COUNT(*) FROM tbl_td_offer_position WHERE id_receipt = @p0", r.id))
        Assert.Equal(0, db.Sql("SELECT COUNT(*) FROM tbl_td_receipt_state WHERE Id_receipt = @p0", r.id))
    End Sub

    <Fact>
    Public Sub E7_receipt_and_position_state()
        Dim f = Form(10)
        Dim r = NewReceipt(f)
        Dim p = NewPosition(r, f, 2D)
        ' States are written directly in SQL, so GetStatus is checked as a plain read. The
        ' position overload accepts either the form or the id.
        db.Sql("UPDATE tbl_td_receipt_state SET State = 1, Quantity = 5 WHERE Id = @p0", r.id)
        db.Sql("UPDATE tbl_td_receipt_state SET State = 2 WHERE Id = @p0", p.id)
        Assert.Equal(1, r.GetStatus(r.id))
        Assert.Equal(5D, r.puf_GetStatus().Quantity)
        Assert.Equal({2, 2}, {p.GetStatus(f), p.GetStatus(p.id)})
    End Sub

    <Fact>
    Public Sub E8_take_over_one_position_with_title()
        ' The TakeOver_View value gives the label Angebot for offer, from which the title line
        ' below is built.
        db.Sql("INSERT INTO tbl_sys_values (Id, Id_client, Id_location, Type, Name, Worth) VALUES (@p0, @p1, @p2, 'TakeOver_View', 'Angebot', 'offer')", Guid.NewGuid, DatabaseFixture.id_client, DatabaseFixture.id_location)
        Dim fo = Form(10), fc = Form(20)
        Dim offer = NewReceipt(fo)
        Dim p1 = NewPosition(offer, fo, 10D)
        NewPosition(offer, fo, 4D)
        ' Four of p1's ten units are marked as already carried, so six remain to take over.
        db.Sql("UPDATE tbl_td_receipt_state SET Quantity = 4 WHERE Id = @p0", p1.id)
        Dim order = NewReceipt(fc)
        ' The title line for the source offer goes in first and takes pos 1.
        order.pus_InsertReceiptTitle(offer.id, "offer", fc)
        ' False takes the line over linked; the return value is the new position's id.
        Dim id = order.pus_TakeoverPosition(fc, "tbl_td_offer", p1.id, False)
        Dim lst = Positions(order, fc)
        Assert.Equal({"Titel", "Artikel"}, lst.Select(Function(p) p.position_type))
        ' The title text joins the view label, the offer number and the receipt date in German
        ' format.
        Assert.Equal("Angebot AN-42, 02.01.2024", lst(0).article_description)
        ' A name with no TakeOver_View value is expected back unchanged.
        Assert.Equal("contract", order.puf_GetTranslatedReceiptName("contract"))
        With lst(1)
            Assert.Equal({id, p1.id}, {.id, .id_takeover})
            Assert.Equal({2, 10}, {.pos, .Takeover_receipt_before})
            ' The new line gets 10 - 4 = 6. The offer position's carried quantity becomes its full
            ' 10, and Takeover_receipt_before keeps the original 10.
            Assert.Equal({6D, 10D}, {.quantity, Carried(p1.id)})
            Assert.Equal("AN-42", .Takeover_receipt_number)
        End With
        ' The fully carried position reaches state 2; the offer, whose other position is
        ' untouched, is at 1.
        Assert.Equal({2, 1}, {p1.GetStatus(p1.id), offer.GetStatus(offer.id)})
    End Sub

    <Fact>
    Public Sub E8_takeover_options_quantity_null_and_copy()
        Dim fo = Form(10), fc = Form(20)
        Dim offer = NewReceipt(fo)
        Dim p1 = NewPosition(offer, fo, 10D)
        Dim order = NewReceipt(fc)
        ' True copies the line: full quantity 10, no id_takeover, and nothing carried.
        order.pus_TakeoverPosition(fc, "offer", p1.id, True)
        ' With TakeoverQuantityNull the linked line starts at quantity 0, and carrying 0 leaves
        ' both p1 and the offer at state 0.
        fc.options("TakeoverQuantityNull") = True
        order.pus_TakeoverPosition(fc, "offer", p1.id, False)
        Dim lst = Positions(order, fc)
        Assert.Equal({10D, 0D}, lst.Select(Function(p) p.quantity))
        Assert.Equal({Guid.Empty, p1.id}, lst.Select(Function(p) p.id_takeover))
        Assert.Equal(0D, Carried(p1.id))
        Assert.Equal(0, offer.GetStatus(offer.id))
    End Sub

    <Fact>
    Public Sub E8_percent_discounted_position_reads_back_and_is_taken_over_as_stored()
        Dim fo = Form(10), fc = Form(20)
        Dim offer = NewReceipt(fo)
        ' Price 79.90 at 12.5 percent gives 9.9875, rounded to 9.99 at two decimal places; net is
        ' 69.91, and times 4 is 279.64.
        Dim p As New Td.cls_position With {.id = Guid.NewGuid, .id_receipt = offer.id, .pos = 1, .position_type = "Artikel", .decimal_places = 2,
            .discount_type = "percent", .retail_price = 79.9D, .quantity = 4D, .discount_percent = 12.5D}
        p.puos_save(fo)
        Dim order = NewReceipt(fc)
        order.decimal_places = 2
        order.pus_TakeoverPosition(fc, "offer", p.id, True)
        ' The source is taken over twice, once as a copy and once through pus_takeover. The stored
        ' source and both copies must read back the same discount values.
        order.pus_takeover("offer", "contract", "contract_position", Positions(offer, fo), False, 10, offer.receipt_number, offer.receipt_date, 20, fc)
        For Each line In Positions(offer, fo).Concat(Positions(order, fc))
            Assert.Equal("percent", line.discount_type)
            Assert.Equal({9.99D, 12.5D, 69.91D, 279.64D}, {line.discount_amount, line.discount_percent, line.retail_net_price, line.retail_net_price_summary})
        Next
    End Sub

    <Fact>
    Public Sub E5_to_E9_offer_taken_over_into_order_changed_and_deleted()
        Dim fo = Form(10), fc = Form(20)
        Dim offer = NewReceipt(fo)
        Dim p1 = NewPosition(offer, fo, 10D), p2 = NewPosition(offer, fo, 4D)
        Dim order = NewReceipt(fc)
        ' Takes both positions over linked; the arguments give the source and target names, source
        ' type 10, the offer's number and date, and target type 20.
        order.pus_takeover("offer", "contract", "contract_position", New List(Of Td.cls_position) From {p1, p2}, False, 10, offer.receipt_number, offer.receipt_date, 20, fc)
        Dim lst = Positions(order, fc)
        Assert.Equal({10D, 4D}, lst.Select(Function(p) p.quantity))
        Assert.Equal({10D, 4D}, {Carried(p1.id), Carried(p2.id)})
        Assert.Equal({2, 2, 2}, {p1.GetStatus(p1.id), p2.GetStatus(p2.id), offer.GetStatus(offer.id)})
        ' The order screen books a changed quantity before it saves the line.
        lst(0).quantity = 6D
        ' Booking the change first moves the carried quantity to 6 of 10, which drops both the
        ' position and the offer to state 1.
        order.pus_PositionQuantityChanged(lst(0), "offer", "contract", False)
        lst(0).puos_save(fc)
        Assert.Equal(6D, Carried(p1.id))
        Assert.Equal({1, 1}, {p1.GetStatus(p1.id), offer.GetStatus(offer.id)})
        ' Deleting the order returns all carried quantity and resets every state to 0.
        order.puos_delete(fc)
        Assert.Equal({0D, 0D}, {Carried(p1.id), Carried(p2.id)})
        Assert.Equal({0, 0, 0}, {p1.GetStatus(p1.id), p2.GetStatus(p2.id), offer.GetStatus(offer.id)})
        Assert.Equal(0, Rows("tbl_td_contract", order.id))
        Assert.Equal(0, db.Sql("SELECT COUNT(*) FROM tbl_td_receipt_state WHERE Id_receipt = @p0", order.id))
    End Sub

    <Fact>
    Public Sub E9_closed_positions_contract_increase_and_receipt_state()
        Dim fc = Form(20)
        Dim r = NewReceipt(fc)
        Dim p1 = NewPosition(r, fc, 10D), p2 = NewPosition(r, fc, 4D)
        ' p1 is forced to state 9 with its full quantity carried; p2 is also fully carried but is
        ' flagged as a contract increase.
        db.Sql("UPDATE tbl_td_receipt_state SET Quantity = 10, State = 9 WHERE Id = @p0", p1.id)
        db.Sql("UPDATE tbl_td_receipt_state SET Quantity = 4 WHERE Id = @p0", p2.id)
        db.Sql("UPDATE tbl_td_contract_position SET contract_increase = 1 WHERE id = @p0", p2.id)
        r.pus_CheckPositionState(p1.id, "contract")
        r.pus_CheckPositionState(p2.id, "contract")
        ' The check keeps state 9 on p1, puts p2 at 1 despite full carrying, and the receipt
        ' follows at 1.
        Assert.Equal({9, 1, 1}, {p1.GetStatus(p1.id), p2.GetStatus(p2.id), r.GetStatus(r.id)})
        db.Sql("UPDATE tbl_td_receipt_state SET State = 9 WHERE Id = @p0", p2.id)
        ' Once both positions are at 9, the receipt check lifts the receipt to 9.
        r.pus_CheckReceiptState("contract", r.id)
        Assert.Equal(9, r.GetStatus(r.id))
        ' Called with a state and the receipt id, it sets the receipt state directly.
        Td.cls_receipt.UpdateReceiptState(0, r.id)
        Assert.Equal(0, r.GetStatus(r.id))
        db.Sql("UPDATE tbl_td_receipt_state SET State = 0 WHERE Id = @p0", p2.id)
        ' Called with a position id and the order type 20, it is expected to derive the receipt
        ' state from its positions: p1 at 9 and p2 at 0 give 1.
        Td.cls_receipt.UpdateReceiptState(p1.id, 20)
        Assert.Equal(1, r.GetStatus(r.id))
    End Sub

    <Fact>
    Public Sub E10_discount_changes_keep_the_retooling_share()
        ' The numbers fit a net price of price less discount plus the per-unit retooling share, 12
        ' / 4 = 3: 50 - 5 + 3 = 48, and 48 × 4 = 192.
        Dim p As New Td.cls_position With {.decimal_places = 2, .discount_type = "percent", .retail_price = 50D, .quantity = 4D, .retooling_price_summary = 12D}
        p.discount_percent = 10D
        Assert.Equal({48D, 192D}, {p.retail_net_price, p.retail_net_price_summary})
        p.discount_type = "amount"
        ' An amount of 10 gives 50 - 10 + 3 = 43, and the summary is 172.
        p.discount_amount = 10D
        Assert.Equal({43D, 172D}, {p.retail_net_price, p.retail_net_price_summary})
        ' With no discount type: 50 + 3 = 53, and the summary is 212.
        p.discount_type = Nothing
        Assert.Equal({53D, 212D}, {p.retail_net_price, p.retail_net_price_summary})
        ' A summary discount of 20 comes off the total, 212 - 20 = 192, which is 48 per unit.
        p.discount_summary = 20D
        Assert.Equal({48D, 192D}, {p.retail_net_price, p.retail_net_price_summary})
    End Sub

    <Fact>
    Public Sub E11_save_and_delete_a_position_with_its_state()
        Dim f = Form(10)
        Dim r = NewReceipt(f)
        Dim p = NewPosition(r, f, 2D)
        p.quantity = 3D
        ' Saving again with quantity 3 stores the total 3 × 50 = 150 and keeps one state row.
        p.puos_save(f)
        Assert.Equal(150D, CDec(db.Sql("SELECT retail_net_price_summary FROM tbl_td_offer_position WHERE id = @p0", p.id)))
        Assert.Equal(0, db.Sql("SELECT State FROM tbl_td_receipt_state WHERE Id = @p0 AND Id_receipt = @p1 AND Statetype = 'receipt_position' AND Receipt = 'tbl_td_offer_position'", p.id, r.id))
        Assert.Equal(1, Rows("tbl_td_receipt_state", p.id))
        p.puos_delete(f)
        Assert.Equal(0, Rows("tbl_td_offer_position", p.id))
        Assert.Equal(0, Rows("tbl_td_receipt_state", p.id))
    End Sub
End Class
