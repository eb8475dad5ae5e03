''' <summary>
''' Checks the transactiondata receipt and position classes under German culture. Receipt type names
''' and numbers must map to each other, the receipt builds an address block, and the receipt derives
''' totals from article positions with discount and VAT. A position derives its per-unit discount
''' and net prices. Several properties are read again after a setter or a type change without
''' recalculating, so those values are derived when read.
''' </summary>
Public Class TransactiondataTests
    Public Sub New()
        UseGermanCulture()
    End Sub

    <Fact>
    Public Sub E2_receipt_type_name_and_number()
        Assert.Equal("invoice", transactiondata.cls_receipt_type.pusf_Get_Receipt_Name(50))
        Assert.Equal(50, transactiondata.cls_receipt_type.pusf_Get_Receipt_Number("invoice"))
    End Sub

    <Fact>
    Public Sub E2_every_receipt_name_maps_back_to_its_number()
        ' Every enum value must survive a round trip from number to name and back.
        For Each t As Integer In [Enum].GetValues(GetType(transactiondata.cls_receipt_type.receipt_type))
            Assert.Equal(t, transactiondata.cls_receipt_type.pusf_Get_Receipt_Number(transactiondata.cls_receipt_type.pusf_Get_Receipt_Name(t)))
        Next
        ' 70 is not a defined type, so no name comes back, and an unknown name gives 0.
        Assert.Null(transactiondata.cls_receipt_type.pusf_Get_Receipt_Name(70))
        Assert.Equal(0, transactiondata.cls_receipt_type.pusf_Get_Receipt_Number("rechnung"))
    End Sub

    <Fact>
    Public Sub E3_receipt_address_block()
        Dim r As New transactiondata.cls_receipt With {.name = "Muster GmbH", .street = "Hauptstr. 1", .postcode = "10115", .town = "Berlin", .country = "Deutschland"}
        ' A country of Germany is left out of the block, postcode and town share one line, and
        ' every line ends in CrLf.
        Assert.Equal("Muster GmbH" & vbCrLf & "Hauptstr. 1" & vbCrLf & "10115 Berlin" & vbCrLf, r.puf_address())
        ' An empty second name adds no line.
        r.name2 = String.Copy("")
        r.country = "Österreich"
        Assert.Equal("Muster GmbH" & vbCrLf & "Hauptstr. 1" & vbCrLf & "10115 Berlin" & vbCrLf & "Österreich" & vbCrLf, r.puf_address())
    End Sub

    <Fact>
    Public Sub E3_receipt_totals_from_article_positions()
        Dim positions = {
            New transactiondata.cls_position With {.position_type = "Artikel", .retail_net_price_summary = 192D},
            New transactiondata.cls_position With {.position_type = "Text", .retail_net_price_summary = 1000D},
            New transactiondata.cls_position With {.position_type = "Artikel", .retail_net_price_summary = 7.99D}}
        Dim r As New transactiondata.cls_receipt With {.vat_percent = 19D, .discount_type = "percent", .discount_percent = 3.5D}
        ' Only Artikel positions count: 192 + 7.99 = 199.99, and the 1000 on the Text position is
        ' ignored. 3.5 % of 199.99 is about 7.00, giving a net of 192.99, and 192.99 × 1.19 =
        ' 229.6581 rounds to 229.66.
        r.pus_calculate(positions)
        Assert.Equal(199.99D, r.total_amount)
        Assert.Equal(192.99D, r.net_amount)
        Assert.Equal(229.66D, r.gross_amount)
    End Sub

    <Fact>
    Public Sub E3_receipt_amount_discount_and_other_types()
        Dim r As New transactiondata.cls_receipt With {.vat_percent = 19D, .discount_type = "amount", .discount_amount = 30D}
        Assert.Equal(0D, r.discount_percent)
        ' The percentage is only derived once pus_calculate has run: 30 of 200 is 15 %, the net is
        ' 170, and 170 × 1.19 = 202.3.
        r.pus_calculate({New transactiondata.cls_position With {.position_type = "Artikel", .retail_net_price_summary = 200D}})
        Assert.Equal(15D, r.discount_percent)
        Assert.Equal(170D, r.net_amount)
        Assert.Equal(202.3D, r.gross_amount)
        ' Clearing the discount type makes the amount read as 0 and brings the net back to 200
        ' without another pus_calculate call.
        r.discount_type = Nothing
        Assert.Equal(0D, r.discount_amount)
        Assert.Equal(200D, r.net_amount)
    End Sub

    <Fact>
    Public Sub E10_position_price_with_discount_and_retooling()
        Dim p As New transactiondata.cls_position With {.decimal_places = 2, .discount_type = "percent", .discount_percent = 10D, .retail_price = 50D, .quantity = 4D, .retooling_price_summary = 12D}
        ' 10 % of 50 is 5 per unit, so quantity 4 gives 20. The retooling summary of 12 spread
        ' over 4 units adds 3, so the unit net price is 45 + 3 = 48 and the line total is 192.
        Assert.Equal(20D, p.discount_summary)
        Assert.Equal(48D, p.retail_net_price)
        Assert.Equal(192D, p.retail_net_price_summary)
    End Sub

    <Fact>
    Public Sub E10_discount_summary_switches_to_amount_and_zero_quantity_clears()
        Dim p As New transactiondata.cls_position With {.decimal_places = 2, .retail_price = 50D, .quantity = 4D, .discount_summary = 20D}
        ' Setting discount_summary switches the type to amount and splits it per unit: 20 / 4 = 5,
        ' which is 10 % of 50, leaving 45 per unit and 180 in total.
        Assert.Equal("amount", p.discount_type)
        Assert.Equal(5D, p.discount_amount)
        Assert.Equal(10D, p.discount_percent)
        Assert.Equal(45D, p.retail_net_price)
        Assert.Equal(180D, p.retail_net_price_summary)
        ' With zero quantity the summary is not spread over units, so the per-unit discount stays
        ' 0, the unit price stays 50 and the line total is 0.
        p.quantity = 0D
        p.discount_summary = 20D
        Assert.Equal(0D, p.discount_amount)
        Assert.Equal(50D, p.retail_net_price)
        Assert.Equal(0D, p.retail_net_price_summary)
    End Sub
End Class
