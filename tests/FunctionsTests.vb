''' <summary>
''' Covers the shared helper functions under the culture set in the constructor. Rounding goes half
''' away from zero, and XML files are written without the xsi namespace. Null handling maps DBNull
''' and Nothing in both directions. Field values are validated by length, range and sign, and
''' position lists are renumbered after one entry moves.
''' </summary>
Public Class FunctionsTests
    Public Sub New()
        UseGermanCulture()
    End Sub

    <Fact>
    Public Sub B4_round_half_away_from_zero()
        ' 1.25 is an exact tie in binary, so 1.3 and -1.3 show rounding away from zero; the
        ' two-place default turns 2.345678 into 2.35.
        Assert.Equal(1.3, functions.pusf_round(1.25, 1))
        Assert.Equal(-1.3, functions.pusf_round(-1.25, 1))
        Assert.Equal(2.35, functions.pusf_round(2.345678))
        Assert.Equal(3.0, functions.pusf_commercial_round(2.5, 0))
        Assert.Equal(-3.0, functions.pusf_commercial_round(-2.5, 0))
    End Sub

    <Fact>
    Public Sub B4_xml_serialise_round_trip_to_file()
        Dim path = IO.Path.GetTempFileName()
        Try
            functions.puss_default_Serialisieren(path, New accounting.cls_cost_unit With {.cost_unit = "KST-100", .cost_unit_description = "Vertrieb"})
            Assert.DoesNotContain("xmlns:xsi", IO.File.ReadAllText(path))
            Dim loaded As accounting.cls_cost_unit = functions.pusf_default_Deserialisieren(path, New accounting.cls_cost_unit)
            Assert.Equal("KST-100", loaded.cost_unit)
            Assert.Equal("Vertrieb", loaded.cost_unit_description)
            ' A missing file gives Nothing instead of an exception.
            Assert.Null(functions.pusf_default_Deserialisieren(path & ".fehlt", New accounting.cls_cost_unit))
        Finally
            IO.File.Delete(path)
        End Try
    End Sub

    <Fact>
    Public Sub B4_check_DBNULL_and_Nothing()
        Assert.Null(functions.pusf_check_DBNULL(DBNull.Value))
        Assert.Equal("x", functions.pusf_check_DBNULL("x"))
        Assert.Equal(DBNull.Value, functions.pusf_check_Nothing(Of String)(Nothing))
        Assert.Equal(DBNull.Value, functions.pusf_check_Nothing(Of Integer?)(Nothing))
        ' A zero value type passes through unchanged; only Nothing becomes DBNull.
        Assert.Equal(0, functions.pusf_check_Nothing(0))
        Assert.Equal("x", functions.pusf_check_Nothing("x"))
    End Sub

    <Fact>
    Public Sub B4_value_validation()
        Assert.Equal("abc", functions.pusf_value("abc", 3))
        Assert.Null(functions.pusf_value("", 3))
        Assert.Contains("3 Zeichen", Assert.ThrowsAny(Of Exception)(Function() functions.pusf_value("abcd", 3)).Message)
        ' The error message starts with "Order No", taken from the field name passed in.
        Assert.StartsWith("Order No" & vbNewLine & "Pflichtfeld", Assert.ThrowsAny(Of Exception)(Function() functions.pusf_value(CStr(Nothing), 0, True, "xx_Order_No")).Message)
        ' A limit of 3 for numbers allows -999 through 999.
        Assert.Equal(-999, functions.pusf_value(-999, 3))
        Assert.Contains("Maximalwert 999 ", Assert.ThrowsAny(Of Exception)(Function() functions.pusf_value(1000, 3)).Message)
        Assert.Contains("Minimalwert -999 ", Assert.ThrowsAny(Of Exception)(Function() functions.pusf_value(-1000, 3)).Message)
        Assert.Contains("Kein negativer", Assert.ThrowsAny(Of Exception)(Function() functions.pusf_value(-1, 3, False)).Message)
        ' Decimals default to two places: 12.3456 becomes 12.35.
        Assert.Equal(12.35D, functions.pusf_value(12.3456D))
    End Sub

    <Fact>
    Public Sub B4_sort_positions_after_renumbering()
        Dim p = Enumerable.Range(1, 4).Select(Function(i) New transactiondata.cls_position With {.pos = i * 10}).ToList()
        Dim a = p(0), b = p(1), c = p(2), d = p(3)
        d.pos = 20
        ' d now holds pos 20, and its previous position 40 is passed; it is placed before b, and
        ' the list is renumbered from 10 in steps of 10.
        functions.puss_sort_lst_position(p, True, False, 10, 10, d, 40)
        Assert.Equal({a, d, b, c}, p)
        Assert.Equal({10, 20, 30, 40}, p.Select(Function(x) x.pos))
        d.pos = 40
        functions.puss_sort_lst_position(p, True, False, 10, 10, d, 20)
        Assert.Equal({a, b, c, d}, p)
        Assert.Equal({10, 20, 30, 40}, p.Select(Function(x) x.pos))
    End Sub
End Class
