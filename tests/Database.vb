Imports System.Configuration
Imports System.Data.SqlClient
Imports System.IO
Imports System.Text.RegularExpressions

''' <summary>
''' Before the database tests: a fresh database on the SQL Server of the setting "ixledor" (the
''' stand-in; the environment variable IXLEDOR_CONNECTION overrides it), both schemas loaded through
''' SqlClient, and the session set as the ERP sets it.
''' </summary>
Public Class DatabaseFixture
    Public Shared ReadOnly id_client As Guid = Guid.NewGuid
    Public Shared ReadOnly id_location As Guid = Guid.NewGuid
    Public Shared ReadOnly id_user As Guid = Guid.NewGuid
    Public ReadOnly conn_str As String

    Public Sub New()
        UseGermanCulture()
        Dim builder As New SqlConnectionStringBuilder(If(Environment.GetEnvironmentVariable("IXLEDOR_CONNECTION"), ConfigurationManager.ConnectionStrings("ixledor").ConnectionString))
        Dim name = builder.InitialCatalog
        builder.InitialCatalog = "master"
        Using conn As New SqlConnection(builder.ConnectionString), cmd As New SqlCommand("DROP DATABASE IF EXISTS [" & name & "]; CREATE DATABASE [" & name & "]", conn)
            conn.Open()
            cmd.ExecuteNonQuery()
        End Using
        builder.InitialCatalog = name
        conn_str = builder.ConnectionString
        For Each file In {"002_ixledorglobal.sql", "001_ixledorinfragisticstools.sql"}
            For Each statement In Regex.Split(IO.File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "sql", file)), ";[ \t]*\r?$", RegexOptions.Multiline)
                If Regex.Replace(statement, "--.*", "").Trim = "" Then Continue For
                Sql(statement)
            Next
        Next
        ixledor.global.variables.cls_database_global = New ixledor.database.Database_Mssql(conn_str, Guid.Empty)
        ixledor.global.variables.cls_database_erp = ixledor.global.variables.cls_database_global
        With system_config.pcls_credentials
            .id_user = id_user : .id_client = id_client : .id_location = id_location
            .user_name = "test" : .client_name = "Testfirma" : .language = "de"
        End With
        system_config.pcls_client.id = id_client
        system_config.pcls_client.language = "de"
        system_config.pcls_client.style_path = AppDomain.CurrentDomain.BaseDirectory
        system_config.pcls_client.style_name = "ixledor GridStandard.xml"
        With system_config.pcls_active_session
            .id_user = id_user : .id_client = id_client : .id_location = id_location
        End With
    End Sub

    ''' <summary>
    ''' Runs SQL with @p0, @p1 … bound to values, as a test stores its data first; the first
    ''' column of the first row, if any.
    ''' </summary>
    Public Function Sql(text As String, ParamArray values As Object()) As Object
        Using conn As New SqlConnection(conn_str), cmd As New SqlCommand(text, conn)
            For i = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, If(values(i), DBNull.Value))
            Next
            conn.Open()
            Return cmd.ExecuteScalar
        End Using
    End Function
End Class

<CollectionDefinition("database")>
Public Class DatabaseCollection
    Implements ICollectionFixture(Of DatabaseFixture)
End Class
