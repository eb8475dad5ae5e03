Imports Infragistics.Win.UltraWinEditors
Imports Infragistics.Win.UltraWinGrid
Imports CI = ixledor.infragisticstools.cls_infragistics

Public Class InfragisticsToolsTests
    Public Sub New()
        UseGermanCulture()
    End Sub

    Private Shared Function Editors() As Control()
        Return {New UltraTextEditor, New UltraComboEditor, New UltraNumericEditor, New UltraDateTimeEditor, New UltraCombo}
    End Function

    <Fact>
    Public Sub A8_set_readonly_and_enabled_in_container()
        Dim top = Editors(), nested = Editors()
        Dim inner As New Panel, outer As New Panel, box As New TextBox
        inner.Controls.AddRange(nested)
        outer.Controls.AddRange(top)
        outer.Controls.Add(inner)
        outer.Controls.Add(box)
        Dim ro = Function(c As Control) CObj(c).ReadOnly
        CI.SetControlReadOnly(outer, True)
        Assert.All(top, Sub(c) Assert.True(ro(c)))
        Assert.All(nested, Sub(c) Assert.False(ro(c)))
        Assert.False(box.ReadOnly)
        CI.SetControlReadOnly(outer, True, True)
        Assert.All(nested, Sub(c) Assert.True(ro(c)))
        CI.SetControlEnabled(outer, False)
        Assert.All(top, Sub(c) Assert.False(c.Enabled))
        Assert.All(nested, Sub(c) Assert.True(c.Enabled))
        Assert.True(box.Enabled)
        CI.SetControlEnabled(outer, False, True)
        Assert.All(nested, Sub(c) Assert.False(c.Enabled))
        CI.SetControlEnabled(outer, True, True)
        Assert.All(top.Concat(nested), Sub(c) Assert.True(c.Enabled))
    End Sub

    <Fact>
    Public Sub A9_fill_month_combos()
        Dim uce As New UltraComboEditor
        CI.puss_uce_fill_month(uce)
        Assert.Equal(12, uce.Items.Count)
        Assert.Equal(12, uce.MaxDropDownItems)
        Assert.Equal(3, uce.Items(2).DataValue)
        Assert.Equal("März", uce.Items(2).DisplayText)
        Assert.Equal("Dezember", uce.Items(11).DisplayText)
        Assert.Null(uce.Value)
        uce = New UltraComboEditor
        CI.puss_uce_fill_month(uce, 5)
        Assert.Equal(5, uce.Value)
        uce = New UltraComboEditor
        CI.puss_uce_fill_month(uce, 0)
        Assert.Null(uce.Value)
        uce = New UltraComboEditor
        CI.puss_uce_fill_month(uce, #11/15/2024#)
        Assert.Equal(11, uce.Value)
        Dim lst As New List(Of UltraComboEditor) From {New UltraComboEditor, New UltraComboEditor}
        CI.puss_uce_fill_month(lst, 7)
        Assert.All(lst, Sub(u) Assert.Equal({12, 7}, {u.Items.Count, CInt(u.Value)}))
    End Sub

    <Fact>
    Public Sub A9_fill_year_combos()
        Dim now = Date.Now.Year
        Dim years = Function(u As UltraComboEditor) Enumerable.Range(0, u.Items.Count).Select(Function(i) CInt(u.Items(i).DataValue)).ToArray()
        Dim uce As New UltraComboEditor
        CI.puss_uce_fill_year(uce, 3, 2)
        Assert.Equal(Enumerable.Range(now - 3, 6), years(uce))
        Assert.Null(uce.Value)
        uce = New UltraComboEditor
        CI.puss_uce_fill_year(uce, 2020, 1, 1)
        Assert.Equal({now - 1, now, now + 1}, years(uce))
        Assert.Equal(2020, uce.Value)
        uce = New UltraComboEditor
        CI.puss_uce_fill_year(uce, #6/1/2023#)
        Assert.Equal(Enumerable.Range(now - 5, 11), years(uce))
        Assert.Equal(2023, uce.Value)
        Dim lst As New List(Of UltraComboEditor) From {New UltraComboEditor, New UltraComboEditor}
        CI.puss_uce_fill_year(lst, 1, 2, 2024)
        Assert.All(lst, Sub(u) Assert.Equal({now - 1, now, now + 1, now + 2}, years(u)))
        Assert.All(lst, Sub(u) Assert.Equal(2024, u.Value))
    End Sub
End Class
