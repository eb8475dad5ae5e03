Imports Infragistics.Win.UltraWinEditors
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinToolbars
Imports CI = ixledor.infragisticstools.cls_infragistics

''' <summary>
''' No Collection attribute and no fixture: these tests work only on controls in memory and never
''' touch the database.
''' </summary>
Public Class InfragisticsToolsTests
    Public Sub New()
        UseGermanCulture()
    End Sub

    ''' <summary>
    ''' Five editor types that all have a ReadOnly property; each call creates new instances, so the
    ''' top-level and nested sets are distinct objects.
    ''' </summary>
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
        ' Late-bound access to ReadOnly through Object, so one lambda covers editor types that
        ' share no common interface.
        Dim ro = Function(c As Control) CObj(c).ReadOnly
        ' Without the third argument only direct children change: the editors in the inner panel
        ' stay writable, and the plain TextBox is never touched.
        CI.SetControlReadOnly(outer, True)
        Assert.All(top, Sub(c) Assert.True(ro(c)))
        Assert.All(nested, Sub(c) Assert.False(ro(c)))
        Assert.False(box.ReadOnly)
        ' The third argument True also reaches controls in nested containers.
        CI.SetControlReadOnly(outer, True, True)
        Assert.All(nested, Sub(c) Assert.True(ro(c)))
        ' Enabled follows the same rules as ReadOnly: direct children only, the TextBox left
        ' alone, and nested editors changed only when recursion is asked for.
        CI.SetControlEnabled(outer, False)
        Assert.All(top, Sub(c) Assert.False(c.Enabled))
        Assert.All(nested, Sub(c) Assert.True(c.Enabled))
        Assert.True(box.Enabled)
        CI.SetControlEnabled(outer, False, True)
        Assert.All(nested, Sub(c) Assert.False(c.Enabled))
        ' A recursive re-enable brings back both the top-level and the nested editors.
        CI.SetControlEnabled(outer, True, True)
        Assert.All(top.Concat(nested), Sub(c) Assert.True(c.Enabled))
    End Sub

    <Fact>
    Public Sub A9_fill_month_combos()
        Dim uce As New UltraComboEditor
        ' Twelve items with DataValue 1 to 12 and German month names, so item index 2 holds 3 and
        ' "März"; with no month given, nothing is selected.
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
        ' A month of 0 leaves the selection empty instead of failing.
        CI.puss_uce_fill_month(uce, 0)
        Assert.Null(uce.Value)
        uce = New UltraComboEditor
        ' The Date overload selects the month of the date.
        CI.puss_uce_fill_month(uce, #11/15/2024#)
        Assert.Equal(11, uce.Value)
        Dim lst As New List(Of UltraComboEditor) From {New UltraComboEditor, New UltraComboEditor}
        ' The list overload fills each combo and selects the same month in every one.
        CI.puss_uce_fill_month(lst, 7)
        Assert.All(lst, Sub(u) Assert.Equal({12, 7}, {u.Items.Count, CInt(u.Value)}))
    End Sub

    <Fact>
    Public Sub A9_fill_year_combos()
        ' The year lists are relative to the current year, so the expectations are computed from
        ' Date.Now as well.
        Dim now = Date.Now.Year
        Dim years = Function(u As UltraComboEditor) Enumerable.Range(0, u.Items.Count).Select(Function(i) CInt(u.Items(i).DataValue)).ToArray()
        Dim uce As New UltraComboEditor
        ' Three years back and two forward give six items from now-3 to now+2, with nothing
        ' selected.
        CI.puss_uce_fill_year(uce, 3, 2)
        Assert.Equal(Enumerable.Range(now - 3, 6), years(uce))
        Assert.Null(uce.Value)
        uce = New UltraComboEditor
        ' Here the first number is the selected year, then years back and years forward; the value
        ' 2020 is set even though it lies outside the three listed years.
        CI.puss_uce_fill_year(uce, 2020, 1, 1)
        Assert.Equal({now - 1, now, now + 1}, years(uce))
        Assert.Equal(2020, uce.Value)
        uce = New UltraComboEditor
        ' The Date overload lists five years on each side (eleven items) and selects the date's
        ' year.
        CI.puss_uce_fill_year(uce, #6/1/2023#)
        Assert.Equal(Enumerable.Range(now - 5, 11), years(uce))
        Assert.Equal(2023, uce.Value)
        Dim lst As New List(Of UltraComboEditor) From {New UltraComboEditor, New UltraComboEditor}
        ' The list overload takes back and forward first and the selected year last: one back and
        ' two forward give four items with 2024 selected.
        CI.puss_uce_fill_year(lst, 1, 2, 2024)
        Assert.All(lst, Sub(u) Assert.Equal({now - 1, now, now + 1, now + 2}, years(u)))
        Assert.All(lst, Sub(u) Assert.Equal(2024, u.Value))
    End Sub

    ''' <summary>
    ''' Builds an unnamed grid or combo whose String columns carry the given keys.
    ''' </summary>
    Private Shared Function Grid(Of T As {UltraGridBase, New})(ParamArray keys As String()) As T
        Dim table As New DataTable
        For Each key In keys
            table.Columns.Add(key)
        Next
        Return New T With {.DataSource = table}
    End Function

    ''' <summary>
    ''' Returns the keys of the hidden band 0 columns in column order, which is what the exact array
    ''' comparisons depend on.
    ''' </summary>
    Private Shared Function Hidden(grid As UltraGridBase) As String()
        Dim cols = grid.DisplayLayout.Bands(0).Columns
        Return Enumerable.Range(0, cols.Count).Select(Function(i) cols(i)).Where(Function(c) c.Hidden).Select(Function(c) c.Key).ToArray()
    End Function

    ''' <summary>
    ''' A mix of technical names and near misses: "Passwort", "Name" and "Guidance" must stay
    ''' visible even though they resemble hidden names.
    ''' </summary>
    Private Shared ReadOnly Technical As String() = {"ID", "IDENT", "ID_Kunde", "GUID", "GUID_x", "XID", "XID_a", "XGUID", "CLS_a", "RTF_Text", "Passwort", "Password", "X_Info", "Name", "Guidance"}

    <Fact>
    Public Sub A2_hide_technical_columns()
        Dim g = Grid(Of UltraGrid)(Technical)
        ' The default call hides twelve columns and also takes them out of the column chooser.
        CI.puss_ultragrid_field_hide(g)
        Assert.Equal({"ID", "IDENT", "ID_Kunde", "GUID", "GUID_x", "XID", "XID_a", "XGUID", "CLS_a", "RTF_Text", "Password", "X_Info"}, Hidden(g))
        Assert.Equal(ExcludeFromColumnChooser.True, g.DisplayLayout.Bands(0).Columns("ID").ExcludeFromColumnChooser)
    End Sub

    <Fact>
    Public Sub A2_hide_variants_keep_their_own_rules()
        Dim g = Grid(Of UltraGrid)(Technical)
        ' _default_exclude False leaves hidden columns in the chooser, _hide_x_field False keeps
        ' "X_Info" visible, and _field with _field_caption renames "Name" and excludes it from the
        ' chooser.
        CI.puss_ultragrid_field_hide(g, _default_exclude:=False, _field:="Name", _field_caption:="Kunde", _hide_x_field:=False)
        Assert.DoesNotContain("X_Info", Hidden(g))
        Assert.Equal(ExcludeFromColumnChooser.False, g.DisplayLayout.Bands(0).Columns("ID").ExcludeFromColumnChooser)
        Assert.Equal("Kunde", g.DisplayLayout.Bands(0).Columns("Name").Header.Caption)
        Assert.Equal(ExcludeFromColumnChooser.True, g.DisplayLayout.Bands(0).Columns("Name").ExcludeFromColumnChooser)
        g = Grid(Of UltraGrid)(Technical)
        ' This variant hides a smaller set: "IDENT", "RTF_Text" and "X_Info" stay visible.
        CI.puss_UltraGrid_ID_ausblenden(g)
        Assert.Equal({"ID", "ID_Kunde", "GUID", "GUID_x", "XID", "XID_a", "XGUID", "CLS_a", "Password"}, Hidden(g))
        ' The combo variant hides "ID" and "ID_Art" but not lower-case "id_klein" or "IDENT".
        Dim c = Grid(Of UltraCombo)("ID", "ID_Art", "id_klein", "IDENT", "Name")
        Assert.True(CI.gpf_UltraCombo_ID_ausblenden(c).status)
        Assert.Equal({"ID", "ID_Art"}, Hidden(c))
        g = Grid(Of UltraGrid)("Nummer", "Name")
        ' With _Versteckt False the column is still hidden, but it is not excluded from the
        ' chooser; the default excludes it, as the next call shows.
        Dim r = CI.gpf_UltraGrid_Versteckt(g, _Feld:="Nummer", _Versteckt:=False)
        Assert.Equal({"Nummer"}, Hidden(g))
        Assert.Equal(ExcludeFromColumnChooser.Default, g.DisplayLayout.Bands(0).Columns("Nummer").ExcludeFromColumnChooser)
        CI.gpf_UltraGrid_Versteckt(g, _Feld:="Name")
        Assert.Equal(ExcludeFromColumnChooser.True, g.DisplayLayout.Bands(0).Columns("Name").ExcludeFromColumnChooser)
        ' Without _Feld no column is named, and the call reports status False and fehler True.
        r = CI.gpf_UltraGrid_Versteckt(g)
        Assert.Equal({False, True}, {r.status, r.fehler})
    End Sub

    <Fact>
    Public Sub A3_format_money_numbers_captions_and_colors()
        Dim g = Grid(Of UltraGrid)("Preis", "Menge", "Gewicht", "Stück")
        Dim col = Function(key As String) g.DisplayLayout.Bands(0).Columns(key)
        ' Money gives Format "C"; Zahl defaults to two decimals with thousands separators,
        ' _Stellen 3 without thousands gives "#0.000", and _Stellen 7 leaves Format unset, while
        ' every column is right-aligned.
        Assert.True(CI.gpf_UltraGrid_Money(g, "Preis").status)
        CI.gpf_UltraGrid_Zahl(g, "Menge")
        CI.gpf_UltraGrid_Zahl(g, "Gewicht", _Stellen:=3, _Tausender:=False)
        CI.gpf_UltraGrid_Zahl(g, "Stück", _Stellen:=7)
        Assert.Equal({"C", "#,##0.00", "#0.000", Nothing}, {col("Preis").Format, col("Menge").Format, col("Gewicht").Format, col("Stück").Format})
        Assert.All({"Preis", "Menge", "Gewicht", "Stück"}, Sub(k) Assert.Equal(Infragistics.Win.HAlign.Right, col(k).CellAppearance.TextHAlign))
        ' Only the header caption changes; the column keeps the key "Menge".
        CI.gpf_UltraGrid_Feld_umbenennen(g, "Menge", "Anzahl")
        Assert.Equal("Anzahl", col("Menge").Header.Caption)
        ' gsf_UltraGrid_ForeColor colors the active row, while gpf_UltraGrid_Colors colors the
        ' headers.
        CI.gsf_UltraGrid_ForeColor(g, Drawing.Color.Red)
        CI.gpf_UltraGrid_Colors(g, Drawing.Color.Blue)
        Assert.Equal(Drawing.Color.Red, g.DisplayLayout.Override.ActiveRowAppearance.ForeColor)
        Assert.Equal(Drawing.Color.Blue, g.DisplayLayout.Override.HeaderAppearance.ForeColor)
    End Sub

    <Fact>
    Public Sub A3_missing_column_is_reported_not_thrown()
        Dim g = Grid(Of UltraGrid)("Preis")
        ' All three helpers report a missing column through status False, fehler True and a
        ' non-null wert instead of throwing.
        For Each r In {CI.gpf_UltraGrid_Money(g, "Fehlt"), CI.gpf_UltraGrid_Zahl(g, "Fehlt"), CI.gpf_UltraGrid_Feld_umbenennen(g, "Fehlt", "x")}
            Assert.Equal({False, True}, {r.status, r.fehler})
            Assert.NotNull(r.wert)
        Next
    End Sub

    ''' <summary>
    ''' Builds one ribbon entry for form "frmA10": the parent id fills both parent arguments, and
    ''' the caption is the key plus " Text", so every caption can be predicted.
    ''' </summary>
    Private Shared Function Item(id As Guid, parent As Guid, type As String, key As String, Optional size As Integer = 0, Optional visible As Boolean = True) As system_config.cls_toolbarsmanager_configuration
        Return New system_config.cls_toolbarsmanager_configuration(id, parent, parent, "frmA10", type, key, key & " Text") With {.Size = size, .Visible = visible}
    End Function

    ''' <summary>
    ''' Builds a new manager from the flat list of entries, which are linked into tabs, groups and
    ''' tools by their parent ids.
    ''' </summary>
    Private Shared Function Ribbon(ParamArray items As system_config.cls_toolbarsmanager_configuration()) As UltraToolbarsManager
        Dim utm As New UltraToolbarsManager
        ixledor.infragisticstools.toolbar.puss_create_ultratoolbars_manager(utm, items.ToList())
        Return utm
    End Function

    <Fact>
    Public Sub A10_ribbon_from_configuration()
        Dim tab = Guid.NewGuid, group = Guid.NewGuid
        ' A 4×4 PNG in memory supplies real image bytes for the large image.
        Dim png As New IO.MemoryStream
        Using bmp As New Drawing.Bitmap(4, 4)
            bmp.Save(png, Drawing.Imaging.ImageFormat.Png)
        End Using
        Dim neu = Item(Guid.NewGuid, group, "tool", "Neu")
        neu.Image_large = png.ToArray()
        ' Tools with Size 0, 1 and 2 end up with ribbon sizes Large, Normal and Default, and the
        ' group prefers Large.
        Dim utm = Ribbon(Item(tab, Nothing, "tab", "Start"), Item(group, tab, "group", "Belege"), neu, Item(Guid.NewGuid, group, "tool", "Suchen", 1), Item(Guid.NewGuid, group, "tool", "Druck", 2))
        Assert.Equal({"Start", "Start Text"}, {utm.Ribbon.Tabs(0).Key, utm.Ribbon.Tabs(0).Caption})
        Dim g = utm.Ribbon.Tabs(0).Groups(0)
        Assert.Equal({"Belege", "Belege Text"}, {g.Key, g.Caption})
        Assert.Equal(RibbonToolSize.Large, g.PreferredToolSize)
        Dim tools = Enumerable.Range(0, g.Tools.Count).Select(Function(i) g.Tools(i)).ToArray()
        Assert.Equal({"Neu", "Suchen", "Druck"}, tools.Select(Function(t) t.Key))
        Assert.Equal({"Neu Text", "Suchen Text", "Druck Text"}, tools.Select(Function(t) t.SharedProps.Caption))
        Assert.Equal({RibbonToolSize.Large, RibbonToolSize.Normal, RibbonToolSize.Default}, tools.Select(Function(t) t.InstanceProps.PreferredSizeOnRibbon).ToArray())
        ' The bytes are set only as the large image; the small appearance stays empty.
        Assert.NotNull(tools(0).SharedProps.AppearancesLarge.Appearance.Image)
        Assert.Null(tools(0).SharedProps.AppearancesSmall.Appearance.Image)
    End Sub

    <Fact>
    Public Sub A10_hidden_entries_and_other_types_are_left_out()
        Dim ids = Enumerable.Range(0, 4).Select(Function(i) Guid.NewGuid).ToArray()
        ' Left out: a hidden tab and the group under it, a hidden group and its tool, a hidden
        ' tool, and a "menu" entry; only tab "Start", group "Belege" and tool "Neu" remain.
        Dim utm = Ribbon(Item(ids(0), Nothing, "tab", "Start"), Item(ids(1), Nothing, "tab", "Aus", visible:=False), Item(ids(2), ids(0), "group", "Belege"),
                         Item(ids(3), ids(0), "group", "Leer", visible:=False), Item(Guid.NewGuid, ids(1), "group", "Weg"), Item(Guid.NewGuid, Nothing, "menu", "Menü"),
                         Item(Guid.NewGuid, ids(2), "tool", "Neu"), Item(Guid.NewGuid, ids(2), "tool", "Nicht", visible:=False), Item(Guid.NewGuid, ids(3), "tool", "Versteckt"))
        Assert.Equal(1, utm.Ribbon.Tabs.Count)
        Assert.Equal(1, utm.Ribbon.Tabs(0).Groups.Count)
        Assert.Equal(1, utm.Ribbon.Tabs(0).Groups(0).Tools.Count)
        Assert.Equal("Neu", utm.Tools(0).Key)
        ' The manager's own tool collection holds only "Neu", so skipped entries are not
        ' registered at all.
        Assert.Equal(1, utm.Tools.Count)
    End Sub
End Class
