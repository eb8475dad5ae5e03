' Stand-in for Microsoft SQL Server: a TDS listener on 127.0.0.1 that runs every statement on a private
' MariaDB through MySqlConnector. Settings: SQLSERVER_PORT (default 1433), SQLSERVER_MARIADB (a
' MySqlConnector connection string of the MariaDB server), SQLSERVER_TRACE=1 (log each statement).

Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports MySqlConnector

Module Program
    Public MariaDb As String
    Public Trace As Boolean

    Function Main() As Integer
        Dim port = Integer.Parse(If(Environment.GetEnvironmentVariable("SQLSERVER_PORT"), "1433"))
        MariaDb = If(Environment.GetEnvironmentVariable("SQLSERVER_MARIADB"), "Server=127.0.0.1;Port=3306;User ID=root")
        Trace = Environment.GetEnvironmentVariable("SQLSERVER_TRACE") = "1"
        Try
            Using probe As New MySqlConnection(Session.ConnString(""))
                probe.Open()
            End Using
        Catch ex As MySqlException
            Console.Error.WriteLine("sqlserver stand-in: MariaDB is not reachable: " & ex.Message)
            Return 1
        End Try
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        Try
            listener.Start()
        Catch ex As SocketException
            Console.Error.WriteLine("sqlserver stand-in: cannot listen on 127.0.0.1," & port & ": " & ex.Message)
            Return 1
        End Try
        Console.WriteLine("SQL Server stand-in ready on 127.0.0.1," & port)
        Console.Out.Flush()
        Do
            Dim client = listener.AcceptTcpClient()
            client.NoDelay = True
            Dim worker As New Thread(AddressOf New Session(client).Run) With {.IsBackground = True}
            worker.Start()
        Loop
    End Function
End Module

''' <summary>One client connection: its TDS stream and its MariaDB session.</summary>
Friend Class Session
    Private ReadOnly client As TcpClient
    Private ReadOnly tds As TdsStream
    Private db As MySqlConnection
    Private loginDb As String
    Private currentDb As String

    ' MariaDB error numbers → the SQL Server numbers that callers may test for.
    Private Shared ReadOnly Numbers As New Dictionary(Of Integer, Integer) From {
        {1062, 2627}, {1146, 208}, {1054, 207}, {1064, 102}, {1048, 515}, {1452, 547}, {1451, 547}, {1406, 8152},
        {1050, 2714}, {1007, 1801}, {1049, 911}, {1008, 3701}, {1051, 3701}, {1365, 8134}, {1292, 241}, {1366, 245}}

    Public Sub New(client As TcpClient)
        Me.client = client
        tds = New TdsStream(client.GetStream())
    End Sub

    Public Shared Function ConnString(database As String) As String
        Dim b As New MySqlConnectionStringBuilder(Program.MariaDb) With {
            .Database = database, .AllowUserVariables = True, .GuidFormat = MySqlGuidFormat.Char36, .CharacterSet = "utf8mb4",
            .Pooling = False, .ConvertZeroDateTime = True, .DefaultCommandTimeout = 0, .SslMode = MySqlSslMode.None}
        Return b.ConnectionString
    End Function

    Public Sub Run()
        Try
            Do
                Dim m = tds.ReadMessage()
                If m Is Nothing Then Exit Do
                If m.Reset AndAlso db IsNot Nothing Then ResetSession()
                Select Case m.Type
                    Case TdsStream.Prelogin : tds.PreloginReply()
                    Case TdsStream.Login7 : Login(m.Data)
                    Case TdsStream.Batch : Execute(TdsStream.BatchText(m.Data), New List(Of TdsParam), False)
                    Case TdsStream.Rpc : Rpc(m.Data)
                    Case TdsStream.Attention
                        ' Mono's client sends it only after the reply is complete: acknowledge it.
                        tds.Done(&HFD, &H20, 0, 0)
                        tds.Send(True)
                    Case Else
                        ' Other request types, such as bulk load or transaction manager requests,
                        ' which SQL Server carries out, are answered here only with error 40000.
                        Fail(&HFD, 40000, "The SQL Server stand-in does not take TDS requests of type " & m.Type & ".")
                End Select
            Loop
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is SocketException OrElse TypeOf ex Is ObjectDisposedException
        Catch ex As Exception
            Console.Error.WriteLine("sqlserver stand-in: " & ex.ToString())
        Finally
            If db IsNot Nothing Then db.Dispose()
            client.Close()
        End Try
    End Sub

    Private Sub Fail(token As Integer, number As Integer, message As String)
        tds.ErrorToken(number, message)
        tds.Done(token, 2, 0, 0)
        tds.Send(True)
    End Sub

    Private Sub Init()
        Using cmd As New MySqlCommand("SET sql_mode = 'MSSQL,STRICT_ALL_TABLES', NAMES utf8mb4", db)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>LOGIN7: opens the MariaDB session on the requested database, creating it when missing.</summary>
    Private Sub Login(data As Byte())
        Dim size As Integer
        ' Only the database name and packet size are read from LOGIN7. No user name or password is
        ' checked, unlike SQL Server, which rejects a login with wrong credentials.
        Dim name = TdsStream.LoginDatabase(data, size)
        If name = "" Then name = "master"
        Try
            db = New MySqlConnection(ConnString(""))
            db.Open()
            Init()
            ' SQL Server refuses a login to a database that does not exist, but here the database
            ' is created, so any name in the connection string opens.
            Using cmd As New MySqlCommand("CREATE DATABASE IF NOT EXISTS " & Translator.Q(name), db)
                cmd.ExecuteNonQuery()
            End Using
            db.ChangeDatabase(name)
        Catch ex As MySqlException
            Fail(&HFD, 18456, "Login failed: " & ex.Message)
            Return
        End Try
        loginDb = name
        currentDb = name
        If size < 512 OrElse size > 32767 Then size = 4096
        tds.EnvChange(1, name, "master")
        tds.CollationChange()
        tds.EnvChange(4, size.ToString(), "4096")
        tds.LoginAck()
        tds.Done(&HFD, 0, 0, 0)
        tds.Send(True)
        tds.PacketSize = size
    End Sub

    ''' <summary>A pooled connection was taken again: user variables go, the login database comes back.</summary>
    Private Sub ResetSession()
        Try
            db.ResetConnectionAsync().GetAwaiter().GetResult()
        Catch ex As Exception When TypeOf ex Is MySqlException OrElse TypeOf ex Is InvalidOperationException
            db.Close()
            db.Open()
        End Try
        Init()
        Try
            db.ChangeDatabase(loginDb)
            currentDb = loginDb
        Catch ex As MySqlException
        End Try
    End Sub

    Private Sub Rpc(data As Byte())
        Dim params As New List(Of TdsParam)
        Dim proc As String
        Try
            proc = TdsStream.ParseRpc(data, params)
        Catch ex As NotSupportedException
            Fail(&HFE, 8016, ex.Message)
            Return
        End Try
        If Not proc.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase) OrElse params.Count = 0 Then
            ' Every other procedure, including the system procedures SQL Server provides, fails
            ' here with 2812 instead of running.
            Fail(&HFE, 2812, "The SQL Server stand-in runs no stored procedure '" & proc & "'.")
            Return
        End If
        ' The second parameter, the declaration of the parameter list, is skipped. Values are
        ' bound with the types they arrived in rather than being converted to the declared types,
        ' as SQL Server does.
        Execute(Convert.ToString(params(0).Value), params.Skip(2).ToList(), True)
    End Sub

    ''' <summary>Translates and runs a batch statement by statement, writing the reply tokens.</summary>
    Private Sub Execute(sql As String, params As List(Of TdsParam), isRpc As Boolean)
        Dim doneToken = If(isRpc, &HFF, &HFD)
        Dim failed = False
        Dim current As Translated = Nothing
        If Program.Trace Then Console.Error.WriteLine("T-SQL: " & sql)
        Try
            Dim tr As New Translator With {.Describe = Function(q) Describe(q, params)}
            For Each st In Translator.Split(Translator.Parse(sql))
                current = tr.Translate(st)
                If current Is Nothing Then Continue For
                If Program.Trace Then Console.Error.WriteLine("  MariaDB: " & current.Sql)
                RunStatement(current, params, doneToken)
            Next
        Catch ex As Exception When Not (TypeOf ex Is IOException OrElse TypeOf ex Is SocketException OrElse TypeOf ex Is ObjectDisposedException)
            Dim number = 50000
            Dim message = ex.Message
            If TypeOf ex Is MySqlException Then
                Dim my = DirectCast(ex, MySqlException).Number
                ' An error with no entry in Numbers is reported as MariaDB's number plus 50000.
                ' For example, MariaDB 1205 reaches the client as 51205, a number SQL Server
                ' itself would not send for that failure.
                If Not Numbers.TryGetValue(my, number) Then number = 50000 + my
            ElseIf TypeOf ex Is OverflowException Then
                number = 8115
            ElseIf TypeOf ex Is TsqlException Then
                number = 102
            ElseIf TypeOf ex Is NullReferenceException OrElse TypeOf ex Is ArgumentOutOfRangeException Then
                number = 102
                message = "Incorrect syntax: the SQL Server stand-in cannot read this statement."
            End If
            Console.Error.WriteLine("sqlserver stand-in: " & If(Program.Trace, ex.ToString(), ex.Message) & vbLf & "  T-SQL: " & sql & If(current Is Nothing, "", vbLf & "  MariaDB: " & current.Sql))
            tds.ErrorToken(number, message)
            failed = True
        End Try
        If isRpc Then
            tds.ReturnStatus(0)
            tds.Done(&HFE, If(failed, 2, 0), 0, 0)
        Else
            tds.Done(&HFD, If(failed, 2, 0), 0, 0)
        End If
        tds.Send(True)
    End Sub

    Private Function Command(sql As String, params As List(Of TdsParam)) As MySqlCommand
        Dim cmd As New MySqlCommand(sql, db)
        For Each p In params
            Dim v = p.Value
            If TypeOf v Is DateTimeOffset Then v = CType(v, DateTimeOffset).DateTime
            cmd.Parameters.AddWithValue(If(p.Name.StartsWith("@"), p.Name, "@" & p.Name), v)
        Next
        Return cmd
    End Function

    Private Function Describe(sql As String, params As List(Of TdsParam)) As List(Of KeyValuePair(Of String, Type))
        Dim res As New List(Of KeyValuePair(Of String, Type))
        Using cmd = Command(sql, params), r = cmd.ExecuteReader()
            For i = 0 To r.FieldCount - 1
                res.Add(New KeyValuePair(Of String, Type)(r.GetName(i), r.GetFieldType(i)))
            Next
        End Using
        Return res
    End Function

    Private Sub RunStatement(t As Translated, params As List(Of TdsParam), doneToken As Integer)
        Dim affected As Integer
        Using cmd = Command(t.Sql, params), r = cmd.ExecuteReader()
            Do
                If r.FieldCount > 0 Then WriteRows(r, t, doneToken)
            Loop While r.NextResult()
            affected = r.RecordsAffected
        End Using
        Select Case t.Verb
            Case "INSERT" : tds.Done(doneToken, &H11, &HC3, affected)
            Case "UPDATE" : tds.Done(doneToken, &H11, &HC5, affected)
            Case "DELETE" : tds.Done(doneToken, &H11, &HC4, affected)
            Case "USE"
                tds.EnvChange(1, t.UseDatabase, currentDb)
                currentDb = t.UseDatabase
                tds.Done(doneToken, 1, 0, 0)
            Case "SELECT", "SET", "DECLARE", "IF"
            Case Else : tds.Done(doneToken, 1, 0, 0)
        End Select
    End Sub

    ''' <summary>COLMETADATA, the rows and their DONE for one result set.</summary>
    Private Sub WriteRows(r As MySqlDataReader, t As Translated, doneToken As Integer)
        Dim schema = r.GetSchemaTable()
        Dim cols As New List(Of TdsColumn)
        For i = 0 To r.FieldCount - 1
            cols.Add(MapColumn(schema.Rows(i), r.GetFieldType(i), t.GuidColumns))
        Next
        tds.ColMetadata(cols)
        Dim values(r.FieldCount - 1) As Object
        Dim count = 0L
        While r.Read()
            For i = 0 To r.FieldCount - 1
                values(i) = If(r.IsDBNull(i), DBNull.Value, r.GetValue(i))
            Next
            tds.Row(cols, values)
            count += 1
        End While
        tds.Done(doneToken, &H11, &HC1, count)
    End Sub

    ''' <summary>SQL Server column type for a MariaDB result column.</summary>
    Private Shared Function MapColumn(row As DataRow, type As Type, guidColumns As HashSet(Of String)) As TdsColumn
        Dim c As New TdsColumn With {.Name = Convert.ToString(row("ColumnName"))}
        c.Identity = Object.Equals(row("IsAutoIncrement"), True)
        Dim size = If(IsDBNull(row("ColumnSize")), 0, Convert.ToInt64(row("ColumnSize")))
        Dim computed = String.IsNullOrEmpty(Convert.ToString(row("BaseTableName")))
        Dim provider = CType(Convert.ToInt32(row("ProviderType")), MySqlDbType)
        If guidColumns.Contains(c.Name) OrElse type Is GetType(Guid) Then
            c.Kind = ColKind.Guid
        ElseIf type Is GetType(Boolean) Then
            c.Kind = ColKind.Bit
        ElseIf type Is GetType(Byte) Then
            c.Kind = ColKind.TinyInt
        ElseIf type Is GetType(SByte) OrElse type Is GetType(Short) Then
            c.Kind = ColKind.SmallInt
        ElseIf type Is GetType(UShort) OrElse type Is GetType(Integer) OrElse (type Is GetType(Long) AndAlso computed) Then
            c.Kind = ColKind.Int
        ElseIf type Is GetType(Long) OrElse type Is GetType(UInteger) Then
            c.Kind = ColKind.BigInt
        ElseIf type Is GetType(Single) Then
            c.Kind = ColKind.Real
        ElseIf type Is GetType(Double) Then
            c.Kind = ColKind.Float
        ElseIf type Is GetType(Decimal) OrElse type Is GetType(ULong) Then
            c.Kind = ColKind.Decimal
            ' Expressions on user variables come with MariaDB's open scale (30 and more): keep 10 places,
            ' so that the value still fits the client's System.Decimal.
            Dim scale = If(IsDBNull(row("NumericScale")), 0, Convert.ToInt32(row("NumericScale")))
            If scale > 20 Then scale = 10
            Dim precision = If(IsDBNull(row("NumericPrecision")), 38, Convert.ToInt32(row("NumericPrecision")))
            c.Precision = CByte(Math.Max(Math.Min(precision, 38), scale + 1))
            c.Scale = CByte(scale)
        ElseIf type Is GetType(Date) Then
            c.Kind = If(provider = MySqlDbType.Date OrElse provider = MySqlDbType.Newdate, ColKind.Date, ColKind.DateTime)
        ElseIf type Is GetType(TimeSpan) Then
            c.Kind = ColKind.Time
        ElseIf type Is GetType(Byte()) Then
            c.Kind = ColKind.VarBinary
            c.Size = If(size >= 1 AndAlso size <= 8000, CInt(size), -1)
        Else
            c.Kind = ColKind.NVarChar
            c.Size = If(size >= 1 AndAlso size <= 4000, CInt(size), If(size = 0, 1, -1))
        End If
        Return c
    End Function
End Class
