Imports H = ixledor.global.data.timetracking.cls_regular_holiday

<Collection("database")>
Public Class HolidayTests
    ''' <summary>
    ''' Used only to count the holiday rows written for each location.
    ''' </summary>
    Private ReadOnly db As DatabaseFixture

    Public Sub New(fixture As DatabaseFixture)
        UseGermanCulture()
        db = fixture
    End Sub

    ''' <summary>
    ''' Single throws when the name is missing or listed twice, so every asserted holiday must
    ''' appear exactly once in the list.
    ''' </summary>
    Private Shared Function DateOf(lst As List(Of H), name As String) As Date
        Return lst.Single(Function(h) h.Name = name).Holiday_date
    End Function

    <Fact>
    Public Sub G8_easter_sunday_and_movable_feasts()
        ' Movable feasts follow Easter Sunday by fixed offsets: Good Friday at -2, Easter Monday
        ' at +1, Ascension at +39, Whit Monday at +50 and Corpus Christi at +60; with Easter on 31
        ' March this gives 9 May, 20 May and 30 May.
        Dim y2024 = H.pusf_get_all_holidays_for_year(2024)
        Assert.Equal(19, y2024.Count)
        Assert.Equal(#3/31/2024#, DateOf(y2024, "Ostersonntag"))
        Assert.Equal(#4/20/2025#, DateOf(H.pusf_get_all_holidays_for_year(2025), "Ostersonntag"))
        Assert.Equal(#3/29/2024#, DateOf(y2024, "Karfreitag"))
        Assert.Equal(#4/1/2024#, DateOf(y2024, "Ostermontag"))
        Assert.Equal(#5/9/2024#, DateOf(y2024, "Christi Himmelfahrt"))
        Assert.Equal(#5/20/2024#, DateOf(y2024, "Pfingstmontag"))
        Assert.Equal(#5/30/2024#, DateOf(y2024, "Fronleichnam"))
        Assert.Equal(#10/3/2024#, DateOf(y2024, "Tag der deutschen Einheit"))
    End Sub

    <Fact>
    Public Sub G8_easter_gauss_exceptions_and_bounds()
        ' 1981/2076: April 19 instead of 26; 1954/2049: April 18 instead of 25; earliest and latest.
        For Each expected In {#4/19/1981#, #4/19/2076#, #4/18/1954#, #4/18/2049#, #4/25/2038#, #3/22/2285#}
            ' The year is taken from the expected date, and 22 March and 25 April are the outer
            ' bounds of Easter Sunday in the Gregorian calendar.
            Assert.Equal(expected, DateOf(H.pusf_get_all_holidays_for_year(expected.Year), "Ostersonntag"))
        Next
    End Sub

    <Fact>
    Public Sub G8_holidays_per_federal_state()
        ' Lists the holiday names that apply to one federal state in 2024.
        Dim names = Function(s As H.Country_States) H.pusf_get_holidays_for_year_and_countrystate(2024, s).Select(Function(h) h.Name).ToList()
        ' Holidays that only some states keep; each state below is checked against exactly this
        ' subset.
        Dim regional = {"Heilige Drei Könige", "Fronleichnam", "Mariä Himmelfahrt", "Allerheiligen"}
        Assert.Equal(17, names(H.Country_States.Bayern).Count)
        Dim berlin = names(H.Country_States.Berlin)
        Assert.Equal(13, berlin.Count)
        ' Berlin keeps none of the regional holidays, which leaves it with 13 of them against 17
        ' for Bayern.
        Assert.Empty(berlin.Intersect(regional))
        Assert.Equal({"Fronleichnam"}, names(H.Country_States.Hessen).Intersect(regional))
        Assert.Equal({"Heilige Drei Könige"}, names(H.Country_States.SachsenAnhalt).Intersect(regional))
        Assert.Equal({"Mariä Himmelfahrt", "Allerheiligen", "Fronleichnam"}, names(H.Country_States.Saarland).Intersect(regional))
        Assert.Equal({"Allerheiligen", "Fronleichnam"}, names(H.Country_States.NordrheinWestfalen).Intersect(regional))
        ' Sachsen alone: Reformationstag and Buß- und Bettag, the Wednesday before 23 November.
        Dim sachsen = H.pusf_get_holidays_for_year_and_countrystate(2027, H.Country_States.Sachsen)
        ' In 2027, 23 November is a Tuesday, so the Wednesday before is the 17th; in 2023 it is a
        ' Thursday, which gives the 22nd.
        Assert.Equal({#10/31/2027#, #11/17/2027#}, {DateOf(sachsen, "Reformationstag"), DateOf(sachsen, "Buß- und Bettag")})
        Assert.Equal(#11/22/2023#, DateOf(H.pusf_get_all_holidays_for_year(2023), "Buß- und Bettag"))
    End Sub

    <Fact>
    Public Sub G8_holiday_of_the_session_location_filled_and_saved_by_its_id()
        Dim bayern = DatabaseFixture.id_location, sachsen = Guid.NewGuid
        ' Both calls write the year's holidays for one location; the session location is Bayern's,
        ' and a random Guid stands for Sachsen.
        H.pusf_get_holidays_for_year_from_db(DatabaseFixture.id_client, bayern, 2027, H.Country_States.Bayern)
        H.pusf_get_holidays_for_year_from_db(DatabaseFixture.id_client, sachsen, 2027, H.Country_States.Sachsen)
        Dim may As New H
        ' Filling by date finds the row of the session location, not the Sachsen row with the same
        ' date.
        may.pus_fill(#5/1/2027#)
        Assert.Equal(bayern, may.Id_Location)
        may.Name = "Maifeiertag"
        ' The save renames only the row with this id, so the Sachsen row keeps "Erster Mai".
        may.pus_save()
        For Each row In {({bayern, "Maifeiertag"}), ({sachsen, "Erster Mai"})}
            ' Exactly one row per location with the expected name shows that the save updated in
            ' place and did not insert a copy.
            Assert.Equal(1, db.Sql("SELECT COUNT(*) FROM tbl_sys_holiday WHERE Id_Location = @p0 AND Holiday_date = '2027-05-01' AND Name = @p1", row(0), row(1)))
        Next
    End Sub
End Class
