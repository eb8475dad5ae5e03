Imports ixledor.database
Imports Holiday = ixledor.global.data.timetracking.cls_regular_holiday

''' <summary>
''' The data layer's call forms and the SQL Server stand-in's translations, each through a class of
''' the first commit that uses them.
''' </summary>
<Collection("database")>
Public Class DataLayerTests
    Private ReadOnly db As DatabaseFixture

    Public Sub New(fixture As DatabaseFixture)
        UseGermanCulture()
        db = fixture
    End Sub

    <Fact>
    Public Sub Holidays_saved_as_list_and_filtered_by_function_item()
        Dim client = Guid.NewGuid, location = Guid.NewGuid
        Dim year = Holiday.pusf_get_holidays_for_year_from_db(client, location, 2026, Holiday.Country_States.Bayern)
        Assert.Equal(17, year.Count)
        Assert.Equal(17, db.Sql("SELECT COUNT(*) FROM tbl_sys_holiday WHERE id_client = @p0", client))
    End Sub
End Class
