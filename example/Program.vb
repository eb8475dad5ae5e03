Imports System.Configuration
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports System.Threading
Imports Infragistics.Win.UltraWinGrid
Imports ixledor.infragisticstools
Imports Holiday = ixledor.global.data.timetracking.cls_regular_holiday

''' <summary>
''' What the ERP does at start (culture, database from the setting, session), then one job of each
''' library: a year's public holidays stored and read back (002), a grid formatted and its layout
''' saved and loaded for the user (001). A database without tables gets both schemas first.
''' </summary>
Module Program
    Sub Main()
        Thread.CurrentThread.CurrentCulture = CultureInfo.GetCultureInfo("de-DE")
        Thread.CurrentThread.CurrentUICulture = Thread.CurrentThread.CurrentCulture
        Dim conn_str = ConfigurationManager.ConnectionStrings("ixledor").ConnectionString
        variables.cls_database_global = New ixledor.database.Database_Mssql(conn_str, Guid.Empty)
        variables.cls_database_erp = variables.cls_database_global
        If Not variables.cls_database_global.puf_check_table_exists("tbl_sys_holiday") Then
            For Each file In {"002_ixledorglobal.sql", "001_ixledorinfragisticstools.sql"}
                For Each statement In Regex.Split(IO.File.ReadAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "sql", file)), ";[ \t]*\r?$", RegexOptions.Multiline)
                    If Regex.Replace(statement, "--.*", "").Trim <> "" Then variables.cls_database_global.puf_create_table(statement)
                Next
            Next
        End If
        With system_config.pcls_credentials
            .id_user = Guid.NewGuid : .id_client = Guid.NewGuid : .id_location = Guid.NewGuid
            .user_name = "example" : .client_name = "Beispiel GmbH" : .language = "Deutsch"
        End With
        With system_config.pcls_active_session
            .id_user = system_config.pcls_credentials.id_user
            .id_client = system_config.pcls_credentials.id_client
            .id_location = system_config.pcls_credentials.id_location
        End With
        Dim credentials = system_config.pcls_credentials

        ' 002: the holidays of Bavaria in 2026, generated on the first request and read back.
        For Each day In Holiday.pusf_get_holidays_for_year_from_db(credentials.id_client, credentials.id_location, 2026, Holiday.Country_States.Bayern)
            Console.WriteLine("{0:dd.MM.yyyy}  {1}", day.Holiday_date, day.Name)
        Next

        ' 001: a grid in the standard look, its layout saved for the user and loaded on a new grid.
        Dim table As New DataTable
        table.Columns.Add("ID", GetType(Guid))
        table.Columns.Add("Name", GetType(String))
        table.Columns.Add("Betrag", GetType(Decimal))
        Dim grid As New UltraGrid With {.Name = "ugr_example", .DataSource = table}
        cls_infragistics.gpf_UltraGrid_Format(grid)
        cls_infragistics.puss_UltraGrid_ID_ausblenden(grid)
        cls_infragistics.gpf_UltraGrid_Feld_umbenennen(grid, "Betrag", "Betrag (EUR)")
        cls_infragistics.puss_ultragrid_save(conn_str, "frm_example", grid, 0, True, True, credentials.id_user, credentials.id_client)
        Dim reloaded As New UltraGrid With {.Name = "ugr_example", .DataSource = table.Clone}
        cls_infragistics.puss_ultragrid_load(conn_str, "frm_example", reloaded, 0, credentials.id_user, credentials.id_client)
        For Each column As UltraGridColumn In reloaded.DisplayLayout.Bands(0).Columns
            Console.WriteLine("{0}: ""{1}""{2}", column.Key, column.Header.Caption, If(column.Hidden, " (ausgeblendet)", ""))
        Next
    End Sub
End Module
