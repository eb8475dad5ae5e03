''' <summary>
''' Checks in-memory rules with no database: discounts of an address article, the display text of an
''' article, and the length limits of a cost unit. The constructor sets the German culture first.
''' Each discount test sets one of type, percent, amount or price and reads back the values derived
''' from it.
''' </summary>
Public Class MasterdataTests
    Public Sub New()
        UseGermanCulture()
    End Sub

    <Fact>
    Public Sub D5_percent_discount_gives_amount_and_net_price()
        Dim a As New masterdata.cls_address_article With {.Retail_price = 200D, .Discount_type = "Prozent", .Discount_percent = 10D}
        ' 10 percent of 200 is 20, which leaves 180.
        Assert.Equal(20D, a.Discount_amount)
        Assert.Equal(180D, a.Retail_net_price)
    End Sub

    <Fact>
    Public Sub D5_amount_discount_gives_percent_and_zero_price_keeps_values()
        Dim a As New masterdata.cls_address_article With {.Discount_type = "Betrag", .Discount_amount = 30D, .Retail_net_price = 99D}
        ' With no retail price, the percent stays 0 and the net price keeps the value it was
        ' given.
        Assert.Equal(0D, a.Discount_percent)
        Assert.Equal(99D, a.Retail_net_price)
        a.Retail_price = 200D
        ' Once the price is 200, an amount of 30 gives 30 / 200 = 15 percent and 200 - 30 = 170
        ' net.
        Assert.Equal(15D, a.Discount_percent)
        Assert.Equal(170D, a.Retail_net_price)
        ' With a price present the net price is derived, so writing 99 is expected to change
        ' nothing.
        a.Retail_net_price = 99D
        Assert.Equal(170D, a.Retail_net_price)
    End Sub

    <Fact>
    Public Sub D7_article_display_text()
        Dim a As New masterdata.cls_article With {.article_number = "A-100", .article_title = "Schraube", .article_description = "M8 x 40", .article_additional_text = "verzinkt", .article_long_text = "lang"}
        ' The long text is left out; number and title share the first line, and each part ends
        ' with a line break.
        Assert.Equal("A-100 Schraube" & vbNewLine & "M8 x 40" & vbNewLine & "verzinkt" & vbNewLine, a.puf_article())
    End Sub

    <Fact>
    Public Sub D7_article_display_text_skips_empty_parts()
        ' An empty text that is not the interned literal, as a copied or loaded value can be.
        Dim a As New masterdata.cls_article With {.article_number = String.Copy(""), .article_title = "Schraube", .article_description = String.Copy("")}
        Assert.Equal("Schraube" & vbNewLine, a.puf_article())
    End Sub

    <Fact>
    Public Sub D8_cost_unit_length_limits()
        Dim c As New accounting.cls_cost_unit With {.cost_unit = "KST-0001", .cost_unit_description = New String("x"c, 100)}
        ' A cost unit of 9 characters throws and leaves the old value in place.
        Dim ex = Assert.ThrowsAny(Of Exception)(Sub() c.cost_unit = "KST-00012")
        Assert.Contains("8 Zeichen", ex.Message)
        Assert.Equal("KST-0001", c.cost_unit)
        Assert.Contains("100 Zeichen", Assert.ThrowsAny(Of Exception)(Sub() c.cost_unit_description = New String("x"c, 101)).Message)
        ' An empty string is expected to be stored as Nothing.
        c.cost_unit = ""
        Assert.Null(c.cost_unit)
    End Sub
End Class
