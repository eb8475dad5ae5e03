Imports ixledor.database
Imports Holiday = ixledor.global.data.timetracking.cls_regular_holiday
Imports Op = ixledor.database.cls_item_value.Operator_Type

''' <summary>
''' The data layer's call forms, with classes of the first commit as the mapped types, on the SQL
''' Server stand-in.
''' </summary>
<Collection("database")>
Public Class DataLayerTests
    Private ReadOnly db As DatabaseFixture
    Private ReadOnly data As IDatabase = ixledor.global.variables.cls_database_global

    Public Sub New(fixture As DatabaseFixture)
        UseGermanCulture()
        db = fixture
    End Sub

    Private Shared Function Filter(item As String, value As Object, Optional op As Op = Op.Equals, Optional isFunction As Boolean = False) As cls_item_value
        Return New cls_item_value With {.item = item, .value = value, .Operator = op, .Function = isFunction}
    End Function

    <Fact>
    Public Sub Keyed_list_save_function_filter_and_order()
        Dim client = Guid.NewGuid, location = Guid.NewGuid
        Dim year = Holiday.pusf_get_holidays_for_year_from_db(client, location, 2026, Holiday.Country_States.Bayern)
        Assert.Equal(17, year.Count)
        Assert.Equal(year.OrderBy(Function(h) h.Holiday_date).Select(Function(h) h.Holiday_date), year.Select(Function(h) h.Holiday_date))
        Assert.Equal(0.5D, year.Single(Function(h) h.Holiday_date = #12/31/2026#).Worth)
        Assert.All(year, Sub(h) Assert.False(h.isNew))
        Dim may = Holiday.pusf_get_holidays_for_month_from_db(client, location, 5, 2026, Holiday.Country_States.Bayern)
        Assert.Equal({#5/1/2026#, #5/14/2026#, #5/24/2026#, #5/25/2026#}, may.Select(Function(h) h.Holiday_date))
        Assert.Equal(17, db.Sql("SELECT COUNT(*) FROM tbl_sys_holiday WHERE id_client = @p0", client))
    End Sub

    <Fact>
    Public Sub Filters_by_operator_and_null_on_a_plain_class()
        Dim user = Guid.NewGuid
        For number = 1 To 4
            db.Sql("INSERT INTO tbl_sys_views (Id, Id_user, Number, Name, Form) VALUES (@p0, @p1, @p2, @p3, 'frm')", Guid.NewGuid, user, number, If(number = 4, Nothing, "v" & number))
        Next
        Dim Load = Function(f As cls_item_value) As Integer()
                       Dim views As New List(Of timetracking.Views)
                       data.pus_fill_class(views, "tbl_sys_views", Nothing, New List(Of cls_item_value) From {f, Filter("Id_user", user)}, New List(Of cls_item_value) From {Filter("Number", Nothing)}, Nothing, True)
                       Return views.Select(Function(v) v.Number).ToArray
                   End Function
        Assert.Equal({2, 3, 4}, Load(Filter("Number", 2, Op.GreatherEquals)))
        Assert.Equal({1, 2}, Load(Filter("Number", 2, Op.kleiner_gleich)))
        Assert.Equal({1}, Load(Filter("Number", 2, Op.smallerthan)))
        Assert.Equal({1, 2, 4}, Load(Filter("Number", 3, Op.Ungleich)))
        Assert.Equal({4}, Load(Filter("Name", Nothing)))
        Assert.Equal({1, 2, 3}, Load(Filter("Name", Nothing, Op.Different)))
        Assert.Equal({3}, Load(Filter("Number * 2", 6, isFunction:=True)))
    End Sub

    <Fact>
    Public Sub Save_inserts_new_updates_loaded_and_inserts_what_the_update_misses()
        ' Only Id, Name, date and Type are set; these are the values checked after the round trip.
        Dim item As New Holiday With {.Id = Guid.NewGuid, .Name = "Stadtfest", .Holiday_date = #6/1/2026#, .Type = Holiday.Holiday_Types.Fronleichnam}
        ' Only Id, Name, date and Type are set; these are the values checked after the round trip.
        data.pus_save_class(item, "tbl_sys_holiday")
        Dim loaded As New Holiday
        data.LoadClass(loaded, "tbl_sys_holiday", New List(Of cls_item_value) From {Filter("Id", item.Id)})
        ' The date is formatted with an explicit pattern, so this check does not depend on the
        ' culture; 1 June 2026 must read 01.06.2026.
        Assert.Equal({"Stadtfest", "01.06.2026", CStr(Holiday.Holiday_Types.Fronleichnam)}, {loaded.Name, loaded.Holiday_date.ToString("dd.MM.yyyy"), CStr(loaded.Type)})
        ' A freshly loaded object must be neither new nor changed, otherwise the save below would
        ' not be an update of this row.
        Assert.False(loaded.isNew Or loaded.isChanged)
        loaded.Name = "Altstadtfest"
        data.pus_save_class(loaded, "tbl_sys_holiday")
        ' One row under the old Id after the second save shows the rename updated the row rather
        ' than inserting another.
        Assert.Equal(1, db.Sql("SELECT COUNT(*) FROM tbl_sys_holiday WHERE Id = @p0", item.Id))
        Assert.Equal("Altstadtfest", db.Sql("SELECT Name FROM tbl_sys_holiday WHERE Id = @p0", item.Id))
        ' The loaded object is no longer new, so the save tries an update first; no row has this
        ' Id, and the assertion below requires an insert instead.
        loaded.Id = Guid.NewGuid
        data.pus_save_class(loaded, "tbl_sys_holiday")
        Assert.Equal(1, db.Sql("SELECT COUNT(*) FROM tbl_sys_holiday WHERE Id = @p0", loaded.Id))
        Dim missing As New Holiday With {.Name = "unverändert"}
        ' No row matches a random Id, so the fill leaves the object as it was: still new, with its
        ' Name untouched.
        data.pus_fill_class(missing, "tbl_sys_holiday", Nothing, New List(Of cls_item_value) From {Filter("Id", Guid.NewGuid)})
        Assert.True(missing.isNew)
        Assert.Equal("unverändert", missing.Name)
    End Sub

    <Fact>
    Public Sub Deletes_by_keys_and_never_without_a_filter()
        Dim user = Guid.NewGuid
        Dim views = Enumerable.Range(1, 3).Select(Function(n) New timetracking.Views With {.Id = Guid.NewGuid, .Id_user = user, .Number = n}).ToList
        ' All three views are saved as new rows under one user, keyed by Id.
        data.pus_save_class(views, "tbl_sys_views", Nothing, New List(Of String) From {"Id"}, Nothing, True)
        ' The first two views are removed by their Id values, leaving only Number 3.
        data.pus_delete_class(views.Take(2).ToList, "tbl_sys_views", New List(Of String) From {"Id"})
        ' An empty filter list must delete nothing and return False rather than clearing the
        ' table.
        Assert.False(data.puf_delete_class("tbl_sys_views", New List(Of cls_item_value)))
        ' One row remains, so the count plus 2 equals 3.
        Assert.Equal(3, data.pus_Select_Count("tbl_sys_views", New List(Of cls_item_value) From {Filter("Id_user", user)}) + 2)
        ' Only the row with Number 3 remains, so the aggregate over Number gives 3.
        Assert.Equal(3, data.puf_select_aggregate(Of Integer)("Number", "tbl_sys_views", New List(Of cls_item_value) From {Filter("Id_user", user)}))
        ' SUM over a user with no rows yields 0, not Nothing.
        Assert.Equal(0, data.puf_select_aggregate(Of Integer)("Number", "tbl_sys_views", New List(Of cls_item_value) From {Filter("Id_user", Guid.NewGuid)}, IDatabase.aggregate_type.SUM))
        ' The filter item named "user" binds the @user parameter written in the query text.
        Assert.Equal(3, data.puf_get_scalar(Of Integer)("SELECT Number FROM tbl_sys_views WHERE Id_user = @user", New List(Of cls_item_value) From {Filter("user", user)}))
        ' Only the Number column is requested, filtered to the user; the table holds one row whose
        ' value is 3.
        Dim table = data.puf_fill_datatable(New List(Of String) From {"Number"}, "tbl_sys_views", New List(Of cls_item_value) From {Filter("Id_user", user)})
        Assert.Equal(3, table.Rows(0)("Number"))
        Assert.Equal(1, table.Rows.Count)
    End Sub
End Class
