Imports System.Data.SqlClient
Imports ixledor.database
Imports Infragistics.Win.UltraWinEditors
Imports Values = ixledor.global.system_config.cls_values
Imports Editing = ixledor.global.ClassT.DataClass(Of ixledor.global.system_config.cls_values)

''' <summary>
''' Record and list editing through bound editors, the change log and form templates (area B),
''' on rows of tbl_sys_values (system_config.cls_values).
''' </summary>
<Collection("database")>
Public Class EditingTests
    ''' <summary>
    ''' Shared collection fixture; Stored and the seeding inserts use its Sql helper to check the
    ''' table without the editing class.
    ''' </summary>
    Private ReadOnly db As DatabaseFixture

    Public Sub New(fixture As DatabaseFixture)
        ' B3 compares ToShortDateString with 01.03.2024, which depends on the culture set here.
        UseGermanCulture()
        db = fixture
    End Sub

    ''' <summary>
    ''' A shown form with DBV_Name and DBC_Default in a panel, bound as the ERP's edit forms are.
    ''' </summary>
    Private Shared Function Bind(editing As Editing, ByRef name As UltraTextEditor, ByRef dflt As UltraCheckEditor) As Form
        ' The panel sits between form and editors, so the binding has to find them below the
        ' form's top level.
        Dim form As New Form, panel As New Panel
        ' Once bound, DBV_Name shows the column Name and DBC_Default writes [Default], as B1 reads
        ' and asserts.
        name = New UltraTextEditor With {.Name = "DBV_Name"}
        dflt = New UltraCheckEditor With {.Name = "DBC_Default"}
        panel.Controls.AddRange({name, dflt})
        form.Controls.Add(panel)
        ' Binding is set up on the form's controls first; SetDatabinding then connects the data
        ' source, and the form is shown before tests read editor values.
        editing.ControlDataBinding(form)
        editing.SetDatabinding()
        form.Show()
        ' The caller disposes the form through Using at the end of each test.
        Return form
    End Function

    Private Function Stored(column As String, id As Guid) As Object
        ' The column is spliced into the SQL text, so callers pass column names or COUNT(*);
        ' Default is bracketed because it is a T-SQL keyword.
        Return db.Sql("SELECT " & column & " FROM tbl_sys_values WHERE Id = @p0", id)
    End Function

    <Fact>
    Public Sub B1_edit_in_bound_editors_is_saved_and_deleted()
        Dim id = Guid.NewGuid
        db.Sql("INSERT INTO tbl_sys_values (Id, Type, Name, [Default]) VALUES (@p0, 'unit', 'Alt', 0)", id)
        ' The object is a DataClass editing a single record of tbl_sys_values, loaded by SetItem.
        Dim editing As New Editing("tbl_sys_values", Editing.ListDataType.DataClass)
        Dim name As UltraTextEditor = Nothing, dflt As UltraCheckEditor = Nothing
        Using Bind(editing, name, dflt)
            ' Loading by Id fills the bound editors, so the text editor shows "Alt".
            editing.SetItem(editing.IdList, id)
            Assert.Equal("Alt", name.Value)
            name.Value = "Neu"
            dflt.CheckedValue = True
            ' SaveItem(False) returns Yes and writes both edited editors; [Default] changes from 0
            ' to True.
            Assert.Equal(DialogResult.Yes, editing.SaveItem(False))
            Assert.Equal("Neu", Stored("Name", id))
            Assert.Equal(True, Stored("[Default]", id))
            Assert.Equal(DialogResult.Yes, editing.DeleteItem(False))
            ' After DeleteItem the row with this Id is gone, so COUNT(*) is 0.
            Assert.Equal(0, Stored("COUNT(*)", id))
        End Using
    End Sub

    <Fact>
    Public Sub B1_new_item_keeps_pk_and_is_inserted_once()
        Dim id = Guid.NewGuid, client = Guid.NewGuid, added = Guid.NewGuid
        db.Sql("INSERT INTO tbl_sys_values (Id, Id_client, Type, Name) VALUES (@p0, @p1, 'unit', 'Alt')", id, client)
        ' The fourth argument lists Id_client and Type; NewItem copies these from the current
        ' record, while Name and Id start empty.
        Dim editing As New Editing("tbl_sys_values", Editing.ListDataType.DataClass, , New List(Of String) From {"Id_client", "Type"})
        Dim name As UltraTextEditor = Nothing, dflt As UltraCheckEditor = Nothing
        Using Bind(editing, name, dflt)
            editing.SetItem(editing.IdList, id)
            editing.NewItem()
            Dim item As Values = editing.DataBindingSource.Current
            ' The copied client and "unit" come from the loaded row; Name is Nothing and Id is
            ' Guid.Empty until set.
            Assert.Equal({client.ToString, "unit", Nothing, Guid.Empty.ToString}, {item.Id_client.ToString, item.Type, item.Name, item.Id.ToString})
            Assert.Equal("", If(name.Value, "").ToString)
            ' The key is set before the first save so both saves address the same row.
            item.Id = added
            name.Value = "Neu"
            editing.SaveItem(False)
            name.Value = "Neu 2"
            ' The second save must update the row inserted by the first: one row, last name "Neu
            ' 2", client kept.
            editing.SaveItem(False)
            Assert.Equal(1, Stored("COUNT(*)", added))
            Assert.Equal(client, Stored("Id_client", added))
            Assert.Equal("Neu 2", Stored("Name", added))
        End Using
    End Sub

    <Fact>
    Public Sub B1_list_of_filtered_rows_is_edited_by_key_and_deleted()
        Dim type = Guid.NewGuid.ToString
        ' Parameters bind in order p0, p1, p2, p3: rows A and B get the random type, C gets
        ' 'anders' and stays outside the filter.
        db.Sql("INSERT INTO tbl_sys_values (Id, Type, Name) VALUES (@p0, @p2, 'A'), (@p1, @p2, 'B'), (@p3, 'anders', 'C')", Guid.NewGuid, Guid.NewGuid, type, Guid.NewGuid)
        ' A DataList filtered on Type lists only A and B.
        Dim editing As New Editing("tbl_sys_values", Editing.ListDataType.DataList, , , , New List(Of cls_item_value) From {New cls_item_value With {.item = "Type", .value = type}})
        ' An Id key with no value; after SaveItem it holds the Id of the saved row.
        editing.LstPK.Add(New cls_item_value With {.item = "Id"})
        Dim name As UltraTextEditor = Nothing, dflt As UltraCheckEditor = Nothing
        Using Bind(editing, name, dflt)
            Assert.Equal(2, editing.DataBindingSource.Count)
            ' Position 1 is the second of the two rows; the text editor follows the current row.
            editing.DataBindingSource.Position = 1
            Dim gone As Values = editing.DataBindingSource.Current
            Assert.Equal(gone.Name, name.Value)
            ' Deleting removes the current row from both the table and the list, leaving the other
            ' row current.
            editing.DeleteItem(False)
            Assert.Equal(0, Stored("COUNT(*)", gone.Id))
            Dim row As Values = editing.DataBindingSource.Current
            Assert.Equal({1, 1}, {editing.DataBindingSource.Count, db.Sql("SELECT COUNT(*) FROM tbl_sys_values WHERE Type = @p0", type)})
            name.Value = "X"
            editing.SaveItem(False)
            Assert.Equal("X", Stored("Name", row.Id))
            ' After the save the key entry carries the Id of the edited row.
            Assert.Equal(row.Id, editing.LstPK(0).value)
            ' A saved row reports no pending change.
            Assert.False(row.puf_getChangestate)
        End Using
    End Sub

    <Fact>
    Public Sub B2_one_log_row_per_changed_property()
        Dim id = Guid.NewGuid
        db.Sql("INSERT INTO tbl_sys_values (Id, Type, Name, Number_worth, [Default]) VALUES (@p0, 'unit', 'Alt', 1, 1)", id)
        ' All three properties are changed, but Default was already 1, so only Name and
        ' Number_worth differ from the stored values.
        Dim item = Values.pusf_get_cls_from_tbl_sys_values(id)
        item.Name = "Neu"
        item.Number_worth = 2
        item.Default = True
        ' Each differing property must produce its own log row.
        Call New SystemLogging(Of Values)().LogChanges(item, id)
        Dim log As New DataTable
        Using adapter As New SqlDataAdapter("SELECT Property, OldValue, NewValue, Editor, Class, Form FROM tblSysLogging WHERE ChangedId = @p0 ORDER BY Property", db.conn_str)
            adapter.SelectCommand.Parameters.AddWithValue("@p0", id)
            adapter.Fill(log)
        End Using
        ' Rows are ordered by Property; Editor is "test", the user_name set by the fixture; Class
        ' is the type name; Form is the table.
        Assert.Equal({"Name|Alt|Neu|test|cls_values|tbl_sys_values", "Number_worth|1|2|test|cls_values|tbl_sys_values"},
                     log.Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray)))
        ' Every row of a receipt carries its receipt number.
        id = Guid.NewGuid
        db.Sql("INSERT INTO tbl_td_offer (id, receipt_number, name) VALUES (@p0, 'AN-7', 'Alt')", id)
        Dim receipt As New ixledor.global.data.transactiondata.cls_receipt
        ' The receipt is filled from the offer table and its position table; the only change is
        ' the name.
        receipt.pus_fill(id, "tbl_td_offer", "tbl_td_offer_position")
        receipt.name = "Neu"
        Call New SystemLogging(Of ixledor.global.data.transactiondata.cls_receipt)().LogChanges(receipt, id)
        ' The name change is logged with the receipt number AN-7 in the Receipt column.
        Assert.Equal("name|AN-7", String.Join("|", db.Sql("SELECT Property FROM tblSysLogging WHERE ChangedId = @p0", id), db.Sql("SELECT Receipt FROM tblSysLogging WHERE ChangedId = @p0", id)))
    End Sub

    <Fact>
    Public Sub B3_saved_template_is_loaded_with_items_and_listed()
        ' Created on 1 March 2024; with the culture set in the constructor, its short date reads
        ' 01.03.2024.
        Dim t As New form_templates.cls_form_templates With {.id = Guid.NewGuid, .id_client = DatabaseFixture.id_client, .id_location = DatabaseFixture.id_location, .name = "Lieferschein", .active = True, .created = New Date(2024, 3, 1)}
        For i = 1 To 2
            t.lst_form_template_items.Add(New form_templates.cls_form_templates_items With {.id = Guid.NewGuid, .id_link = t.id, .area = "Kopf", .sorting = i, .field1 = "Feld " & i})
        Next
        ' prs_save and prs_load return Nothing on success.
        Assert.Null(t.prs_save())
        Dim loaded As New form_templates.cls_form_templates
        Assert.Null(loaded.prs_load(t.id))
        Assert.Equal({"Lieferschein", "01.03.2024", "True"}, {loaded.name, loaded.created.ToShortDateString, loaded.active.ToString})
        ' Items are sorted by their sorting field before comparing, so load order does not matter.
        Assert.Equal({"Feld 1", "Feld 2"}, loaded.lst_form_template_items.OrderBy(Function(x) x.sorting).Select(Function(x) x.field1))
        Assert.Contains(t.id, t.prs_load_list().Select(Function(x) x.id))
        ' The default view query must return a first cell that is not null.
        Assert.NotNull(db.Sql(form_templates.cls_form_templates.default_view))
    End Sub

    <Fact>
    Public Sub B3_list_is_narrowed_to_the_location_in_location_mode()
        Dim here As New form_templates.cls_form_templates With {.id = Guid.NewGuid, .id_client = DatabaseFixture.id_client, .id_location = DatabaseFixture.id_location}
        Dim there As New form_templates.cls_form_templates With {.id = Guid.NewGuid, .id_client = DatabaseFixture.id_client, .id_location = Guid.NewGuid}
        ' Three templates: the active location, another location of the same client, and another
        ' client at the active location.
        Dim other As New form_templates.cls_form_templates With {.id = Guid.NewGuid, .id_client = Guid.NewGuid, .id_location = DatabaseFixture.id_location}
        here.prs_save() : there.prs_save() : other.prs_save()
        ' Intersect keeps the order of the left array, so expected arrays list ids in the order
        ' here, there, other.
        Dim listed = Function() {here.id, there.id, other.id}.Intersect(here.prs_load_list().Select(Function(x) x.id)).ToArray
        ' Without location mode the list covers the active client only, so the other client's
        ' template is left out.
        Assert.Equal({here.id, there.id}, listed())
        system_config.pcls_active_session.location_mode = True
        Try
            Assert.Equal({here.id}, listed())
        Finally
            ' The session object is shared by every test in the collection, so the flag is reset
            ' even if the assertion fails.
            system_config.pcls_active_session.location_mode = False
        End Try
    End Sub
End Class
