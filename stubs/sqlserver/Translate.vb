' Stand-in for Microsoft SQL Server: turns the T-SQL that the project sends into MariaDB SQL
' (run with sql_mode MSSQL). Only the forms the project uses are translated; the rest passes as written.

Imports System.Globalization
Imports System.Text

''' <summary>
''' Translation runs in three steps: Parse turns the text into tokens, with parentheses nested as
''' groups; Split cuts the batch into statements and IF/ELSE trees; and Translate turns each
''' statement into one MariaDB string. A Translator keeps state between the statements it handles:
''' the declared types of variables, which later SET statements reuse, and the Translated record of
''' the statement being built. Describe must be set before any statement with PIVOT is translated,
''' because the pivot's key columns come from running a query on the session.
''' </summary>
Friend Enum TokKind
    Word
    Quoted
    Str
    Num
    Var
    Op
    Raw
End Enum

''' <summary>A token, or a parenthesized group when Kids is set.</summary>
Friend Class Node
    Public Kind As TokKind
    Public Text As String
    Public Kids As List(Of Node)
    Public IsString As Boolean

    Public Sub New(kind As TokKind, text As String, Optional isString As Boolean = False)
        Me.Kind = kind
        Me.Text = text
        Me.IsString = isString
    End Sub

    Public ReadOnly Property IsGroup As Boolean
        Get
            Return Kids IsNot Nothing
        End Get
    End Property

    Public ReadOnly Property Up As String
        Get
            Return If(Kind = TokKind.Word, Text.ToUpperInvariant(), "")
        End Get
    End Property

    Public Function IsWord(ParamArray words As String()) As Boolean
        Return Kind = TokKind.Word AndAlso Not IsGroup AndAlso words.Contains(Up)
    End Function

    Public Function IsOp(ParamArray ops As String()) As Boolean
        Return Kind = TokKind.Op AndAlso ops.Contains(Text)
    End Function

    Public Shared Function Group(kids As List(Of Node)) As Node
        Return New Node(TokKind.Op, "(") With {.Kids = kids}
    End Function
End Class

''' <summary>Statements of a batch: simple ones, and IF … ELSE with their bodies.</summary>
Friend Class Stmt
    Public Nodes As List(Of Node)
    Public IfCond As List(Of Node)
    Public IfBody As List(Of Stmt)
    Public ElseBody As List(Of Stmt)
End Class

''' <summary>One MariaDB statement to run, with what the reply needs to know about it.</summary>
Friend Class Translated
    Public Sql As String
    Public Verb As String               ' SELECT, INSERT, UPDATE, DELETE, USE, SET, IF, …
    Public UseDatabase As String
    Public GuidColumns As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
End Class

Friend Class TsqlException
    Inherits Exception
    Public Sub New(message As String)
        MyBase.New(message)
    End Sub
End Class

Friend Class Translator
    ''' <summary>Column names and .NET types of a query, run on the session (used for PIVOT).</summary>
    Public Describe As Func(Of String, List(Of KeyValuePair(Of String, Type)))
    Private ReadOnly varTypes As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    Private current As Translated

    ' Words that end an operand (for + → CONCAT) and cannot be function names.
    Private Shared ReadOnly Keywords As New HashSet(Of String)(("SELECT FROM WHERE AND OR NOT AS ON WHEN THEN ELSE END CASE SET VALUES IN LIKE IS BY HAVING ORDER GROUP " &
        "UNION JOIN INNER OUTER FULL CROSS DISTINCT TOP INTO BETWEEN EXISTS ALL ANY SOME ASC DESC INSERT UPDATE DELETE RETURN PRINT IF BEGIN " &
        "WITH OVER PARTITION DECLARE ESCAPE COLLATE PIVOT FOR").Split(" "c))
    ' MariaDB reserved words that T-SQL leaves free as names: quoted when used as names.
    Private Shared ReadOnly MariaReserved As New HashSet(Of String)(("ACCESSIBLE ANALYZE ASENSITIVE BEFORE BOTH CALL CHANGE CONDITION CURRENT_ROLE DATABASES " &
        "DELAYED DESCRIBE DETERMINISTIC DISTINCTROW DIV DUAL EACH ELSEIF ENCLOSED ESCAPED EXPLAIN FALSE FORCE FULLTEXT HIGH_PRIORITY IGNORE INFILE " &
        "INOUT INSENSITIVE INTERVAL ITERATE KEYS LEADING LEAVE LIMIT LINEAR LINES LOAD LOCALTIME LOCALTIMESTAMP LOCK LONG LOOP LOW_PRIORITY MATCH " &
        "MAXVALUE MOD MODIFIES NATURAL OPTIMIZE OPTIONALLY OUT OUTFILE PORTION PURGE READ READS READ_WRITE RECURSIVE REGEXP RELEASE RENAME REPEAT " &
        "REQUIRE RESIGNAL RETURNING RLIKE SCHEMAS SENSITIVE SEPARATOR SHOW SIGNAL SPATIAL SPECIFIC SQL SQLEXCEPTION SQLSTATE SQLWARNING SSL " &
        "STARTING STRAIGHT_JOIN TERMINATED TRAILING TRUE UNDO UNLOCK UNSIGNED USAGE WRITE XOR ZEROFILL BLOB TINYBLOB MEDIUMBLOB LONGBLOB " &
        "TINYTEXT MEDIUMTEXT LONGTEXT MEDIUMINT MIDDLEINT INT1 INT2 INT3 INT4 INT8 FLOAT4 FLOAT8 VARCHARACTER").Split(" "c))
    Private Shared ReadOnly StringFuncs As New HashSet(Of String)("LEFT RIGHT SUBSTRING REPLACE UPPER LOWER LTRIM RTRIM TRIM CONCAT FORMAT STR".Split(" "c))
    ' Words that begin a column constraint in CREATE TABLE.
    Private Shared ReadOnly ColumnWords As String() = "NOT NULL PRIMARY UNIQUE CHECK REFERENCES CONSTRAINT IDENTITY DEFAULT COLLATE ROWGUIDCOL CLUSTERED NONCLUSTERED FOREIGN SPARSE".Split(" "c)

#Region "Tokens"
    ''' <summary>Splits T-SQL into tokens, nesting parentheses into groups; comments are dropped.</summary>
    Public Shared Function Parse(sql As String) As List(Of Node)
        Dim stack As New Stack(Of List(Of Node))
        Dim cur As New List(Of Node)
        Dim i = 0
        While i < sql.Length
            Dim c = sql(i)
            Dim nx = If(i + 1 < sql.Length, sql(i + 1), ChrW(0))
            If Char.IsWhiteSpace(c) Then
                i += 1
            ElseIf c = "-"c AndAlso nx = "-"c Then
                While i < sql.Length AndAlso sql(i) <> vbLf : i += 1 : End While
            ElseIf c = "/"c AndAlso nx = "*"c Then
                Dim depth = 0
                Do
                    If i + 1 < sql.Length AndAlso sql(i) = "/"c AndAlso sql(i + 1) = "*"c Then
                        depth += 1 : i += 2
                    ElseIf i + 1 < sql.Length AndAlso sql(i) = "*"c AndAlso sql(i + 1) = "/"c Then
                        depth -= 1 : i += 2
                    Else
                        i += 1
                    End If
                Loop While depth > 0 AndAlso i < sql.Length
            ElseIf c = "'"c OrElse ((c = "N"c OrElse c = "n"c) AndAlso nx = "'"c) Then
                If c <> "'"c Then i += 1
                cur.Add(New Node(TokKind.Str, ReadQuoted(sql, i, "'"c)))
            ElseIf c = "["c Then
                cur.Add(New Node(TokKind.Quoted, ReadQuoted(sql, i, "]"c)))
            ElseIf c = """"c OrElse c = "`"c Then
                cur.Add(New Node(TokKind.Quoted, ReadQuoted(sql, i, c)))
            ElseIf c = "("c Then
                stack.Push(cur)
                cur = New List(Of Node)
                i += 1
            ElseIf c = ")"c Then
                If stack.Count = 0 Then Throw New TsqlException("Incorrect syntax near ')'.")
                Dim g = Node.Group(cur)
                cur = stack.Pop()
                cur.Add(g)
                i += 1
            ElseIf c = "@"c OrElse Char.IsLetter(c) OrElse c = "_"c OrElse c = "#"c Then
                Dim s = i
                i += 1
                While i < sql.Length AndAlso (Char.IsLetterOrDigit(sql(i)) OrElse "_@#$".Contains(sql(i))) : i += 1 : End While
                cur.Add(New Node(If(c = "@"c, TokKind.Var, TokKind.Word), sql.Substring(s, i - s)))
            ElseIf Char.IsDigit(c) OrElse (c = "."c AndAlso Char.IsDigit(nx)) Then
                Dim s = i
                If c = "0"c AndAlso (nx = "x"c OrElse nx = "X"c) Then
                    i += 2
                    While i < sql.Length AndAlso Uri.IsHexDigit(sql(i)) : i += 1 : End While
                Else
                    While i < sql.Length AndAlso (Char.IsDigit(sql(i)) OrElse sql(i) = "."c) : i += 1 : End While
                    If i + 1 < sql.Length AndAlso (sql(i) = "e"c OrElse sql(i) = "E"c) AndAlso (Char.IsDigit(sql(i + 1)) OrElse "+-".Contains(sql(i + 1))) Then
                        i += 2
                        While i < sql.Length AndAlso Char.IsDigit(sql(i)) : i += 1 : End While
                    End If
                End If
                cur.Add(New Node(TokKind.Num, sql.Substring(s, i - s)))
            Else
                Dim two = c & nx
                If {"<=", ">=", "<>", "!=", "!<", "!>", "+=", "-=", "*=", "/=", "::"}.Contains(two) Then
                    cur.Add(New Node(TokKind.Op, If(two = "!<", ">=", If(two = "!>", "<=", two))))
                    i += 2
                Else
                    cur.Add(New Node(TokKind.Op, c.ToString()))
                    i += 1
                End If
            End If
        End While
        If stack.Count > 0 Then Throw New TsqlException("Incorrect syntax: missing ')'.")
        Return cur
    End Function

    Private Shared Function ReadQuoted(sql As String, ByRef i As Integer, close As Char) As String
        Dim sb As New StringBuilder
        i += 1
        While i < sql.Length
            If sql(i) = close Then
                If i + 1 < sql.Length AndAlso sql(i + 1) = close Then
                    sb.Append(close) : i += 2 : Continue While
                End If
                i += 1
                Return sb.ToString()
            End If
            sb.Append(sql(i)) : i += 1
        End While
        Throw New TsqlException("Unclosed quotation mark after the character string '" & sb.ToString() & "'.")
    End Function

    ''' <summary>MariaDB text of nodes.</summary>
    Public Shared Function Emit(nodes As List(Of Node)) As String
        Dim sb As New StringBuilder
        Dim prev As Node = Nothing
        For i = 0 To nodes.Count - 1
            Dim n = nodes(i)
            Dim glue = prev Is Nothing OrElse prev.IsOp(".") OrElse n.IsOp(".", ",") OrElse
                (n.IsGroup AndAlso (prev.Kind = TokKind.Word OrElse prev.Kind = TokKind.Quoted) AndAlso Not prev.IsGroup)
            If Not glue Then sb.Append(" "c)
            If n.IsGroup Then
                sb.Append("(").Append(Emit(n.Kids)).Append(")")
            Else
                Select Case n.Kind
                    Case TokKind.Str : sb.Append(Lit(n.Text))
                    Case TokKind.Quoted : sb.Append(Q(n.Text))
                    Case TokKind.Word
                        Dim nxt = If(i + 1 < nodes.Count, nodes(i + 1), Nothing)
                        Dim isName = (MariaReserved.Contains(n.Up) AndAlso Not (nxt IsNot Nothing AndAlso nxt.IsGroup)) OrElse n.Text.StartsWith("#")
                        sb.Append(If(isName, Q(n.Text), n.Text))
                    Case Else : sb.Append(n.Text)
                End Select
            End If
            prev = n
        Next
        Return sb.ToString()
    End Function

    Public Shared Function Q(name As String) As String
        Return "`" & name.Replace("`", "``") & "`"
    End Function

    Public Shared Function Lit(value As String) As String
        Return "'" & value.Replace("\", "\\").Replace("'", "''") & "'"
    End Function

    Private Shared Function Raw(text As String, Optional isString As Boolean = False) As Node
        Return New Node(TokKind.Raw, text, isString)
    End Function

    ''' <summary>Node lists between the top-level commas.</summary>
    Private Shared Function SplitArgs(nodes As List(Of Node)) As List(Of List(Of Node))
        Dim res As New List(Of List(Of Node)) From {New List(Of Node)}
        For Each n In nodes
            If n.IsOp(",") Then res.Add(New List(Of Node)) Else res(res.Count - 1).Add(n)
        Next
        If res.Count = 1 AndAlso res(0).Count = 0 Then res.Clear()
        Return res
    End Function

#End Region

#Region "Batch"
    ''' <summary>Splits a batch into statements, also where T-SQL leaves out the semicolons.</summary>
    Public Shared Function Split(nodes As List(Of Node)) As List(Of Stmt)
        Dim pos = 0
        Dim res = ParseList(nodes, pos)
        If pos < nodes.Count Then Throw New TsqlException("Incorrect syntax near '" & nodes(pos).Text & "'.")
        Return res
    End Function

    Private Shared Function ParseList(nodes As List(Of Node), ByRef pos As Integer) As List(Of Stmt)
        Dim res As New List(Of Stmt)
        While pos < nodes.Count
            Dim n = nodes(pos)
            If n.IsOp(";") OrElse n.IsWord("GO") Then pos += 1 : Continue While
            If n.IsWord("END", "ELSE") Then Exit While
            res.AddRange(ParseOne(nodes, pos))
        End While
        Return res
    End Function

    Private Shared Function ParseOne(nodes As List(Of Node), ByRef pos As Integer) As List(Of Stmt)
        While pos < nodes.Count AndAlso nodes(pos).IsOp(";") : pos += 1 : End While
        If pos >= nodes.Count Then Throw New TsqlException("Incorrect syntax near the end of the batch.")
        Dim n = nodes(pos)
        Dim nxt = If(pos + 1 < nodes.Count, nodes(pos + 1), Nothing)
        If n.IsWord("IF") Then
            pos += 1
            Dim s As New Stmt With {.IfCond = New List(Of Node)}
            While pos < nodes.Count AndAlso Not StartsStatement(nodes(pos), Nothing, nodes(pos - 1))
                s.IfCond.Add(nodes(pos)) : pos += 1
            End While
            s.IfBody = ParseOne(nodes, pos)
            Dim p = pos
            While p < nodes.Count AndAlso nodes(p).IsOp(";") : p += 1 : End While
            If p < nodes.Count AndAlso nodes(p).IsWord("ELSE") Then
                pos = p + 1
                s.ElseBody = ParseOne(nodes, pos)
            End If
            Return New List(Of Stmt) From {s}
        End If
        If n.IsWord("BEGIN") AndAlso Not (nxt IsNot Nothing AndAlso nxt.IsWord("TRAN", "TRANSACTION")) Then
            pos += 1
            Dim inner = ParseList(nodes, pos)
            If pos >= nodes.Count OrElse Not nodes(pos).IsWord("END") Then Throw New TsqlException("Incorrect syntax: BEGIN without END.")
            pos += 1
            Return inner
        End If
        Dim start = pos
        Dim caseDepth = If(n.IsWord("CASE"), 1, 0)
        pos += 1
        While pos < nodes.Count
            Dim x = nodes(pos)
            If x.IsOp(";") Then Exit While
            If x.IsWord("CASE") Then
                caseDepth += 1
            ElseIf x.IsWord("END") Then
                If caseDepth = 0 Then Exit While
                caseDepth -= 1
            ElseIf caseDepth = 0 AndAlso (x.IsWord("ELSE") OrElse StartsStatement(x, n, nodes(pos - 1))) Then
                Exit While
            End If
            pos += 1
        End While
        Return New List(Of Stmt) From {New Stmt With {.Nodes = nodes.GetRange(start, pos - start)}}
    End Function

    ''' <summary>Whether a top-level word begins a new statement (T-SQL needs no semicolons).</summary>
    Private Shared Function StartsStatement(x As Node, first As Node, prev As Node) As Boolean
        If x.Kind <> TokKind.Word OrElse x.IsGroup OrElse (prev IsNot Nothing AndAlso prev.IsOp(".")) Then Return False
        Dim firstUp = If(first Is Nothing, "", first.Up)
        Select Case x.Up
            Case "IF"
                Return Not (prev IsNot Nothing AndAlso prev.IsWord("DATABASE", "TABLE", "VIEW"))
            Case "DECLARE", "USE", "PRINT", "EXEC", "EXECUTE", "BEGIN", "RETURN", "CREATE", "TRUNCATE", "GO", "COMMIT", "ROLLBACK"
                Return True
            Case "SET"
                Return firstUp <> "UPDATE" AndAlso firstUp <> "ALTER"
            Case "SELECT"
                If prev IsNot Nothing AndAlso prev.IsWord("UNION", "ALL", "EXCEPT", "INTERSECT") Then Return False
                Return Not {"INSERT", "CREATE", "ALTER", "WITH"}.Contains(firstUp)
            Case "INSERT", "UPDATE", "DELETE", "MERGE"
                Return Not (prev IsNot Nothing AndAlso prev.IsWord("ON", "FOR", "AFTER", "OF"))
            Case "ALTER", "DROP"
                Return firstUp <> "ALTER"
        End Select
        Return False
    End Function
#End Region

#Region "Statements"
    ''' <summary>MariaDB form of one statement; Nothing when there is nothing to run (SET NOCOUNT …).</summary>
    Public Function Translate(s As Stmt) As Translated
        current = New Translated
        If s.IfCond IsNot Nothing Then
            current.Sql = IfSql(s)
            current.Verb = "IF"
            current.UseDatabase = Nothing
            Return current
        End If
        Dim sql = StatementSql(s.Nodes)
        If sql Is Nothing Then Return Nothing
        current.Sql = sql
        Return current
    End Function

    Private Function IfSql(s As Stmt) As String
        Dim sql = "IF " & Emit(Tr(s.IfCond)) & " THEN " & BodySql(s.IfBody)
        If s.ElseBody IsNot Nothing Then sql &= " ELSE " & BodySql(s.ElseBody)
        Return sql & " END IF"
    End Function

    Private Function BodySql(stmts As List(Of Stmt)) As String
        Dim sb As New StringBuilder
        For Each st In stmts
            Dim sql = If(st.IfCond IsNot Nothing, IfSql(st), StatementSql(st.Nodes))
            If sql IsNot Nothing Then sb.Append(sql).Append("; ")
        Next
        Return If(sb.Length = 0, "DO 0; ", sb.ToString())
    End Function

    Private Function StatementSql(nodes As List(Of Node)) As String
        Dim first = nodes(0)
        Dim second = If(nodes.Count > 1, nodes(1), Nothing)
        current.Verb = first.Up
        Select Case first.Up
            Case "DECLARE" : Return DeclareSql(nodes)
            Case "SET"
                ' A SET of a session option such as NOCOUNT, ANSI_NULLS or DATEFIRST produces no
                ' SQL and has no effect, while SQL Server changes that session setting.
                If second Is Nothing OrElse second.Kind <> TokKind.Var Then Return Nothing
                Return SetSql(nodes)
            ' PRINT runs nothing here, so no informational message reaches the client as it would
            ' from SQL Server.
            Case "PRINT" : Return Nothing
            Case "USE"
                current.UseDatabase = second.Text
                Return "USE " & Q(second.Text)
            ' In MariaDB, START TRANSACTION commits any transaction already open. An inner BEGIN
            ' TRAN therefore commits the work done so far, where SQL Server only raises
            ' @@TRANCOUNT and keeps the outer transaction open.
            Case "BEGIN" : Return "START TRANSACTION"
            Case "COMMIT" : Return "COMMIT"
            Case "ROLLBACK" : Return "ROLLBACK"
            Case "CREATE"
                If second.IsWord("TABLE") Then Return CreateTableSql(nodes)
                If second.IsWord("OR") AndAlso nodes(2).IsWord("ALTER") Then nodes = nodes.Take(1).Concat({New Node(TokKind.Word, "OR"), New Node(TokKind.Word, "REPLACE")}).Concat(nodes.Skip(3)).ToList()
                Return Emit(CleanDdl(Tr(nodes)))
            Case "ALTER"
                If second.IsWord("TABLE") Then Return AlterTableSql(nodes)
            Case "DELETE"
                If second IsNot Nothing AndAlso Not second.IsWord("FROM", "TOP") Then nodes = nodes.Take(1).Concat({New Node(TokKind.Word, "FROM")}).Concat(nodes.Skip(1)).ToList()
            Case "EXEC", "EXECUTE"
                Throw New TsqlException("The SQL Server stand-in runs no stored procedures.")
        End Select
        Return Emit(Tr(nodes))
    End Function

    Private Function DeclareSql(nodes As List(Of Node)) As String
        Dim sets As New List(Of String)
        For Each part In SplitArgs(nodes.Skip(1).ToList())
            Dim name = part(0).Text
            Dim k = 1
            If part.Count > k AndAlso part(k).IsWord("AS") Then k += 1
            ' SQL Server accepts table variables and cursors, but here they throw.
            If part.Count <= k OrElse part(k).IsWord("TABLE", "CURSOR") Then Throw New TsqlException("The SQL Server stand-in supports DECLARE of scalar variables only.")
            Dim typeName = part(k).Text
            Dim args As List(Of String) = Nothing
            k += 1
            If part.Count > k AndAlso part(k).IsGroup Then args = SplitArgs(part(k).Kids).Select(Function(a) Emit(a)).ToList() : k += 1
            ' A variable declared as varchar or nvarchar without a length gets CHAR with no limit,
            ' so longer values are kept whole, where SQL Server gives it a length of one and cuts
            ' them.
            varTypes(name) = CastType(typeName, args)
            If part.Count > k AndAlso part(k).IsOp("=") Then
                sets.Add(name & " = CAST((" & Emit(Tr(part.Skip(k + 1).ToList())) & ") AS " & varTypes(name) & ")")
            Else
                sets.Add(name & " = NULL")
            End If
        Next
        Return "SET " & String.Join(", ", sets)
    End Function

    Private Function SetSql(nodes As List(Of Node)) As String
        Dim name = nodes(1).Text
        Dim op = nodes(2)
        Dim expr = Emit(Tr(nodes.Skip(3).ToList()))
        If op.IsOp("+=", "-=", "*=", "/=") Then expr = name & " " & op.Text.Substring(0, 1) & " (" & expr & ")"
        Dim t As String = Nothing
        If varTypes.TryGetValue(name, t) Then expr = "CAST((" & expr & ") AS " & t & ")"
        Return "SET " & name & " = " & expr
    End Function
#End Region

#Region "DDL"
    Private Function CreateTableSql(nodes As List(Of Node)) As String
        Dim gi = nodes.FindIndex(Function(n) n.IsGroup)
        If gi < 0 Then Return Emit(Tr(nodes))
        Dim name = Emit(Tr(nodes.GetRange(2, gi - 2)))
        Dim defs As New List(Of String)
        Dim widths As New Dictionary(Of Integer, Integer)
        For Each el In SplitArgs(nodes(gi).Kids)
            If el(0).IsWord("CONSTRAINT", "PRIMARY", "UNIQUE", "FOREIGN", "CHECK", "INDEX", "KEY") Then
                defs.Add(Emit(CleanDdl(Tr(el))))
            Else
                Dim width = 0
                defs.Add(ColumnDef(el, width))
                If width > 0 Then widths(defs.Count - 1) = width
            End If
        Next
        ' MariaDB limits the declared width of a row to 64 KB; the widest VARCHARs become TEXT.
        While widths.Values.Sum(Function(w) w * 4 + 2) > 65000
            Dim widest = widths.OrderByDescending(Function(kv) kv.Value).First().Key
            defs(widest) = System.Text.RegularExpressions.Regex.Replace(defs(widest), "VARCHAR\(\d+\)", "TEXT")
            widths.Remove(widest)
        End While
        Return "CREATE TABLE " & name & " (" & String.Join(", ", defs) & ")"
    End Function

    Private Function AlterTableSql(nodes As List(Of Node)) As String
        Dim i = 2
        While i < nodes.Count AndAlso Not nodes(i).IsWord("ADD", "ALTER") : i += 1 : End While
        If i >= nodes.Count Then Return Emit(CleanDdl(Tr(nodes)))
        Dim head = "ALTER TABLE " & Emit(Tr(nodes.GetRange(2, i - 2))) & " "
        Dim rest = nodes.Skip(i + 1).ToList()
        If nodes(i).IsWord("ALTER") Then
            If rest.Count > 0 AndAlso rest(0).IsWord("COLUMN") Then rest.RemoveAt(0)
            Return head & "MODIFY COLUMN " & ColumnDef(rest, 0)
        End If
        If rest.Count > 0 AndAlso rest(0).IsWord("CONSTRAINT", "PRIMARY", "UNIQUE", "FOREIGN", "CHECK") Then Return head & "ADD " & Emit(CleanDdl(Tr(rest)))
        Return head & String.Join(", ", SplitArgs(rest).Select(Function(el) "ADD COLUMN " & ColumnDef(el, 0)))
    End Function

    ''' <summary>A column definition of CREATE/ALTER TABLE with the types mapped; width is set for VARCHAR(n).</summary>
    Private Function ColumnDef(el As List(Of Node), ByRef width As Integer) As String
        Dim k = 2
        Dim args As List(Of String) = Nothing
        If el.Count > k AndAlso el(k).IsGroup Then args = SplitArgs(el(k).Kids).Select(Function(a) Emit(a)).ToList() : k += 1
        Dim type = DdlType(el(1).Text, args)
        If type.StartsWith("VARCHAR(") Then width = Integer.Parse(type.Substring(8, type.Length - 9))
        Dim parts As New List(Of String) From {Q(el(0).Text), type}
        Dim rest = el.Skip(k).ToList()
        Dim identity = False
        Dim i = 0
        While i < rest.Count
            Dim n = rest(i)
            If n.IsWord("IDENTITY") Then
                identity = True
                parts.Add("AUTO_INCREMENT")
                ' The seed and increment of IDENTITY(seed, increment) are skipped, so numbering
                ' starts and steps as MariaDB's AUTO_INCREMENT does by default rather than as
                ' given.
                i += If(i + 1 < rest.Count AndAlso rest(i + 1).IsGroup, 2, 1)
            ElseIf n.IsWord("CONSTRAINT", "COLLATE") Then
                i += 2
            ElseIf n.IsWord("ROWGUIDCOL", "SPARSE", "CLUSTERED", "NONCLUSTERED") Then
                i += 1
            ElseIf n.IsWord("DEFAULT") Then
                Dim e = Math.Min(i + 2, rest.Count)
                While e < rest.Count AndAlso Not rest(e).IsWord(ColumnWords) : e += 1 : End While
                Dim expr = Tr(rest.GetRange(i + 1, e - i - 1))
                Dim text = Emit(expr)
                Dim plain = expr.Count = 1 AndAlso (expr(0).Kind = TokKind.Str OrElse expr(0).Kind = TokKind.Num OrElse expr(0).IsGroup OrElse expr(0).IsWord("NULL")) OrElse
                    (expr.Count = 2 AndAlso expr(0).IsOp("-") AndAlso expr(1).Kind = TokKind.Num)
                parts.Add("DEFAULT " & If(plain, text, "(" & text & ")"))
                i = e
            Else
                Dim e = i + 1
                While e < rest.Count AndAlso Not (rest(e).IsWord(ColumnWords) AndAlso Not (rest(e).IsWord("NULL") AndAlso rest(e - 1).IsWord("NOT")))
                    e += 1
                End While
                parts.Add(Emit(Tr(rest.GetRange(i, e - i))))
                i = e
            End If
        End While
        ' The added UNIQUE key rejects duplicate values that SQL Server would allow in an identity
        ' column without a key, for example rows inserted with IDENTITY_INSERT on.
        If identity AndAlso Not rest.Any(Function(n) n.IsWord("PRIMARY")) Then parts.Add("UNIQUE")
        Return String.Join(" ", parts)
    End Function

    ''' <summary>Drops SQL Server storage options (CLUSTERED, WITH (…), ON [PRIMARY], TEXTIMAGE_ON …).</summary>
    Private Shared Function CleanDdl(nodes As List(Of Node)) As List(Of Node)
        Dim res As New List(Of Node)
        Dim i = 0
        While i < nodes.Count
            Dim n = nodes(i)
            Dim nxt = If(i + 1 < nodes.Count, nodes(i + 1), Nothing)
            ' Index and storage options are dropped, so an index keeps its key columns but has no
            ' included columns, fill factor or filegroup as it would in SQL Server.
            If n.IsWord("CLUSTERED", "NONCLUSTERED") Then
                i += 1
            ElseIf n.IsWord("INCLUDE") AndAlso nxt IsNot Nothing AndAlso nxt.IsGroup Then
                i += 2
            ElseIf n.IsWord("WITH") AndAlso nxt IsNot Nothing AndAlso nxt.IsGroup AndAlso Not res.Any(Function(r) r.IsWord("VIEW")) Then
                i += 2
            ElseIf (n.IsWord("ON") AndAlso nxt IsNot Nothing AndAlso nxt.Text.Equals("PRIMARY", StringComparison.OrdinalIgnoreCase)) OrElse n.IsWord("TEXTIMAGE_ON") Then
                i += 2
            Else
                If n.IsGroup Then n = Node.Group(CleanDdl(n.Kids))
                res.Add(n)
                i += 1
            End If
        End While
        Return res
    End Function

    Private Shared Function Arg(args As List(Of String), i As Integer, def As Integer) As Integer
        Dim v As Integer
        If args IsNot Nothing AndAlso args.Count > i AndAlso Integer.TryParse(args(i), v) Then Return v
        Return def
    End Function

    Private Shared Function IsMax(args As List(Of String)) As Boolean
        Return args IsNot Nothing AndAlso args.Count > 0 AndAlso args(0).Equals("MAX", StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>Column type of SQL Server → MariaDB.</summary>
    Private Shared Function DdlType(name As String, args As List(Of String)) As String
        Select Case name.ToLowerInvariant()
            ' A uniqueidentifier is stored as 36-character text, so ORDER BY on such a column
            ' sorts by the text form, not by SQL Server's GUID byte order.
            Case "uniqueidentifier" : Return "CHAR(36)"
            Case "bit" : Return "TINYINT(1)"
            Case "tinyint" : Return "TINYINT UNSIGNED"
            Case "smallint", "int", "integer", "bigint" : Return name.ToUpperInvariant()
            Case "decimal", "numeric" : Return "DECIMAL(" & Arg(args, 0, 18) & "," & Arg(args, 1, 0) & ")"
            Case "money" : Return "DECIMAL(19,4)"
            Case "smallmoney" : Return "DECIMAL(10,4)"
            Case "float" : Return If(Arg(args, 0, 53) <= 24, "FLOAT", "DOUBLE")
            Case "real" : Return "FLOAT"
            Case "date" : Return "DATE"
            ' SQL Server allows seven fractional-second digits and MariaDB at most six, so
            ' precision 7 becomes 6 and the seventh digit is lost.
            Case "time" : Return "TIME(" & Math.Min(Arg(args, 0, 7), 6) & ")"
            ' SQL Server datetime rounds to steps of 1/300 second (.000, .003, .007), while
            ' DATETIME(3) keeps whole milliseconds, so stored values can differ in the last digit.
            Case "datetime" : Return "DATETIME(3)"
            ' A datetimeoffset loses its time-zone offset here; only the date and time are kept.
            Case "datetime2", "datetimeoffset" : Return "DATETIME(" & Math.Min(Arg(args, 0, 7), 6) & ")"
            Case "smalldatetime" : Return "DATETIME"
            Case "char", "nchar" : Return "CHAR(" & Arg(args, 0, 1) & ")"
            Case "varchar", "nvarchar" : Return If(IsMax(args), "LONGTEXT", "VARCHAR(" & Arg(args, 0, 1) & ")")
            Case "text", "ntext", "xml" : Return "LONGTEXT"
            Case "binary" : Return "BINARY(" & Arg(args, 0, 1) & ")"
            Case "varbinary" : Return If(IsMax(args), "LONGBLOB", "VARBINARY(" & Arg(args, 0, 1) & ")")
            Case "image" : Return "LONGBLOB"
            Case "sysname" : Return "VARCHAR(128)"
        End Select
        Return name & If(args Is Nothing, "", "(" & String.Join(",", args) & ")")
    End Function

    ''' <summary>Target type of CAST/CONVERT and of declared variables.</summary>
    Private Shared Function CastType(name As String, args As List(Of String)) As String
        Select Case name.ToLowerInvariant()
            Case "char", "varchar", "nchar", "nvarchar", "text", "ntext", "sysname", "xml"
                ' A CAST to varchar without a length gives CHAR with no limit, where SQL Server
                ' cuts the result to 30 characters.
                Return If(args Is Nothing OrElse IsMax(args), "CHAR", "CHAR(" & Arg(args, 0, 30) & ")")
            ' bit maps to SIGNED, so CAST(5 AS bit) yields 5 here rather than 1 as in SQL Server.
            ' int and smallint casts take the range of a 64-bit integer and raise no overflow
            ' error where SQL Server would.
            Case "int", "integer", "smallint", "tinyint", "bigint", "bit" : Return "SIGNED"
            Case "decimal", "numeric" : Return "DECIMAL(" & Arg(args, 0, 18) & "," & Arg(args, 1, 0) & ")"
            Case "money" : Return "DECIMAL(19,4)"
            Case "smallmoney" : Return "DECIMAL(10,4)"
            Case "float", "real" : Return "DOUBLE"
            Case "date" : Return "DATE"
            Case "time" : Return "TIME(6)"
            Case "datetime" : Return "DATETIME(3)"
            Case "datetime2", "datetimeoffset" : Return "DATETIME(6)"
            Case "smalldatetime" : Return "DATETIME"
            Case "uniqueidentifier" : Return "CHAR(36)"
            Case "binary", "varbinary", "image" : Return "BINARY"
        End Select
        Throw New TsqlException("Type " & name & " is not a defined system type.")
    End Function
#End Region

#Region "Expressions"
    ''' <summary>Translates one level of nodes (groups recursively): names, functions, TOP, + on strings, PIVOT.</summary>
    Private Function Tr(src As List(Of Node)) As List(Of Node)
        Dim out As New List(Of Node)
        Dim i = 0
        While i < src.Count
            Dim n = src(i)
            Dim nxt = If(i + 1 < src.Count, src(i + 1), Nothing)
            If n.IsGroup Then
                out.Add(Node.Group(Tr(n.Kids)))
                i += 1
                Continue While
            End If
            If n.Kind = TokKind.Word AndAlso nxt IsNot Nothing AndAlso nxt.IsGroup Then
                Dim f = Func(n, nxt.Kids)
                If f IsNot Nothing Then out.Add(f) : i += 2 : Continue While
            End If
            If (n.Kind = TokKind.Word OrElse n.Kind = TokKind.Quoted) AndAlso nxt IsNot Nothing AndAlso nxt.IsOp(".") Then
                If n.Text.Equals("dbo", StringComparison.OrdinalIgnoreCase) Then i += 2 : Continue While
                Dim view = CatalogView(n.Text, If(i + 2 < src.Count, src(i + 2).Text, ""))
                If view IsNot Nothing Then
                    out.Add(Raw("(" & view & ")"))
                    Dim after = If(i + 3 < src.Count, src(i + 3), Nothing)
                    If after Is Nothing OrElse after.Kind = TokKind.Op OrElse (after.Kind = TokKind.Word AndAlso Keywords.Contains(after.Up)) OrElse after.IsWord("LEFT", "RIGHT", "ORDER", "GROUP", "WHERE") Then
                        out.Add(Raw("AS " & Q(src(i + 2).Text)))
                    End If
                    i += 3
                    Continue While
                End If
            End If
            If n.Kind = TokKind.Var Then
                Select Case n.Text.ToUpperInvariant()
                    Case "@@IDENTITY" : n = Raw("LAST_INSERT_ID()")
                    ' In MariaDB, ROW_COUNT() gives -1 after a SELECT, while SQL Server's
                    ' @@ROWCOUNT counts the rows selected.
                    Case "@@ROWCOUNT" : n = Raw("ROW_COUNT()")
                End Select
            End If
            If n.IsWord("WITH") AndAlso nxt IsNot Nothing AndAlso nxt.IsGroup AndAlso nxt.Kids.All(Function(k) k.IsWord("NOLOCK", "ROWLOCK", "UPDLOCK", "HOLDLOCK", "READUNCOMMITTED") OrElse k.IsOp(",")) Then
                i += 2
                Continue While
            End If
            out.Add(n)
            i += 1
        End While
        ApplyTop(out)
        ApplyConcat(out)
        ApplyPivot(out)
        Return out
    End Function

    ''' <summary>INFORMATION_SCHEMA and sys views of SQL Server, limited to the current database.</summary>
    Private Shared Function CatalogView(schema As String, name As String) As String
        Dim head = "SELECT TABLE_SCHEMA AS TABLE_CATALOG, 'dbo' AS TABLE_SCHEMA, TABLE_NAME"
        Dim tail = " WHERE TABLE_SCHEMA = DATABASE()"
        Select Case (schema & "." & name).ToUpperInvariant()
            Case "INFORMATION_SCHEMA.TABLES" : Return head & ", TABLE_TYPE FROM information_schema.TABLES" & tail
            Case "INFORMATION_SCHEMA.VIEWS" : Return head & ", VIEW_DEFINITION FROM information_schema.VIEWS" & tail
            Case "INFORMATION_SCHEMA.COLUMNS"
                Return head & ", COLUMN_NAME, ORDINAL_POSITION, COLUMN_DEFAULT, IS_NULLABLE, DATA_TYPE, CHARACTER_MAXIMUM_LENGTH, " &
                    "NUMERIC_PRECISION, NUMERIC_SCALE FROM information_schema.COLUMNS" & tail
            Case "SYS.TABLES" : Return "SELECT TABLE_NAME AS name FROM information_schema.TABLES" & tail & " AND TABLE_TYPE = 'BASE TABLE'"
            Case "SYS.VIEWS" : Return "SELECT TABLE_NAME AS name FROM information_schema.TABLES" & tail & " AND TABLE_TYPE = 'VIEW'"
        End Select
        Return Nothing
    End Function

    ''' <summary>The MariaDB form of a function call, or Nothing to keep it as written.</summary>
    Private Function Func(name As Node, kids As List(Of Node)) As Node
        Dim up = name.Up
        If Keywords.Contains(up) AndAlso up <> "LEFT" AndAlso up <> "RIGHT" Then Return Nothing
        Dim args = SplitArgs(kids)
        Dim a = Function(i As Integer) Emit(Tr(args(i)))
        Select Case up
            ' IFNULL takes the wider type of its two arguments, while SQL Server's ISNULL takes
            ' the type of the first. A replacement longer than the first argument's column is
            ' therefore not truncated here.
            Case "ISNULL" : Return Raw("IFNULL(" & a(0) & ", " & a(1) & ")", args(0).Any(Function(x) x.Kind = TokKind.Str) OrElse args(1).Any(Function(x) x.Kind = TokKind.Str))
            Case "GETDATE" : Return Raw("NOW(3)")
            Case "GETUTCDATE" : Return Raw("UTC_TIMESTAMP(3)")
            Case "SYSDATETIME" : Return Raw("NOW(6)")
            Case "NEWID" : Return Raw("UUID()", True)
            Case "SCOPE_IDENTITY" : Return Raw("LAST_INSERT_ID()")
            Case "LEN" : Return Raw("CHAR_LENGTH(RTRIM(" & a(0) & "))")
            Case "CHARINDEX" : Return Raw("LOCATE(" & String.Join(", ", args.Select(Function(x) Emit(Tr(x)))) & ")")
            Case "IIF" : Return Raw("IF(" & a(0) & ", " & a(1) & ", " & a(2) & ")")
            Case "CAST"
                Dim asAt = kids.FindLastIndex(Function(k) k.IsWord("AS"))
                If asAt < 0 Then Return Nothing
                Dim t = CastTypeOf(kids.Skip(asAt + 1).ToList())
                Return Raw("CAST(" & Emit(Tr(kids.Take(asAt).ToList())) & " AS " & t & ")", t.StartsWith("CHAR"))
            Case "CONVERT"
                Dim t = CastTypeOf(args(0))
                If args.Count > 2 Then
                    Dim fmt = DateStyle(Emit(args(2)))
                    If t.StartsWith("CHAR") Then Return Raw("DATE_FORMAT(" & a(1) & ", '" & fmt & "')", True)
                    If t.StartsWith("DATE") Then Return Raw("CAST(STR_TO_DATE(" & a(1) & ", '" & fmt & "') AS " & t & ")")
                End If
                Return Raw("CAST(" & a(1) & " AS " & t & ")", t.StartsWith("CHAR"))
            Case "DATEADD"
                Dim unit = DateUnit(args(0))
                If unit = "MILLISECOND" Then Return Raw("DATE_ADD(" & a(2) & ", INTERVAL (" & a(1) & ") * 1000 MICROSECOND)")
                Return Raw("DATE_ADD(" & a(2) & ", INTERVAL (" & a(1) & ") " & unit & ")")
            Case "DATEDIFF"
                Dim x = a(1), y = a(2)
                Select Case DateUnit(args(0))
                    Case "YEAR" : Return Raw("(YEAR(" & y & ") - YEAR(" & x & "))")
                    Case "QUARTER" : Return Raw("((YEAR(" & y & ") * 4 + QUARTER(" & y & ")) - (YEAR(" & x & ") * 4 + QUARTER(" & x & ")))")
                    Case "MONTH" : Return Raw("((YEAR(" & y & ") * 12 + MONTH(" & y & ")) - (YEAR(" & x & ") * 12 + MONTH(" & x & ")))")
                    Case "DAY" : Return Raw("DATEDIFF(" & y & ", " & x & ")")
                    Case "WEEK" : Return Raw("(((TO_DAYS(" & y & ") - DAYOFWEEK(" & y & ")) - (TO_DAYS(" & x & ") - DAYOFWEEK(" & x & "))) DIV 7)")
                    Case "HOUR" : Return Raw("TIMESTAMPDIFF(HOUR, DATE_FORMAT(" & x & ", '%Y-%m-%d %H:00:00'), DATE_FORMAT(" & y & ", '%Y-%m-%d %H:00:00'))")
                    Case "MINUTE" : Return Raw("TIMESTAMPDIFF(MINUTE, DATE_FORMAT(" & x & ", '%Y-%m-%d %H:%i:00'), DATE_FORMAT(" & y & ", '%Y-%m-%d %H:%i:00'))")
                    Case "SECOND" : Return Raw("TIMESTAMPDIFF(SECOND, DATE_FORMAT(" & x & ", '%Y-%m-%d %H:%i:%s'), DATE_FORMAT(" & y & ", '%Y-%m-%d %H:%i:%s'))")
                    Case Else : Return Raw("(TIMESTAMPDIFF(MICROSECOND, " & x & ", " & y & ") DIV 1000)")
                End Select
            Case "DATEPART"
                Dim d = a(1)
                Select Case DateUnit(args(0))
                    Case "WEEK" : Return Raw("((DAYOFYEAR(" & d & ") + DAYOFWEEK(MAKEDATE(YEAR(" & d & "), 1)) - 2) DIV 7 + 1)")
                    ' DAYOFWEEK always counts Sunday as 1, which matches SQL Server's default
                    ' DATEFIRST but not a changed one, and SET DATEFIRST has no effect here.
                    Case "WEEKDAY" : Return Raw("DAYOFWEEK(" & d & ")")
                    Case "DAYOFYEAR" : Return Raw("DAYOFYEAR(" & d & ")")
                    Case "MILLISECOND" : Return Raw("(MICROSECOND(" & d & ") DIV 1000)")
                    Case Else : Return Raw(DateUnit(args(0)) & "(" & d & ")")
                End Select
            Case "OBJECT_ID"
                Dim obj = If(args(0).Count = 1 AndAlso args(0)(0).Kind = TokKind.Str, args(0)(0).Text, Emit(args(0)))
                obj = obj.Split("."c).Last().Trim("["c, "]"c)
                ' The result is 1 when a table or view of that name exists in the current database
                ' and NULL otherwise, not the object's id number. Only tests against NULL behave
                ' as they would in SQL Server.
                Return Raw("(SELECT MIN(1) FROM information_schema.TABLES WHERE TABLE_SCHEMA = DATABASE() AND TABLE_NAME = " & Lit(obj) & ")")
        End Select
        If StringFuncs.Contains(up) Then Return Raw(name.Text & "(" & Emit(Tr(kids)) & ")", True)
        Return Nothing
    End Function

    Private Shared Function CastTypeOf(nodes As List(Of Node)) As String
        Dim args As List(Of String) = Nothing
        If nodes.Count > 1 AndAlso nodes(1).IsGroup Then args = SplitArgs(nodes(1).Kids).Select(Function(x) Emit(x)).ToList()
        Return CastType(nodes(0).Text, args)
    End Function

    Private Shared Function DateUnit(arg As List(Of Node)) As String
        Select Case arg(0).Text.ToLowerInvariant()
            Case "year", "yy", "yyyy" : Return "YEAR"
            Case "quarter", "qq", "q" : Return "QUARTER"
            Case "month", "mm", "m" : Return "MONTH"
            Case "dayofyear", "dy", "y" : Return "DAYOFYEAR"
            Case "day", "dd", "d" : Return "DAY"
            Case "week", "wk", "ww" : Return "WEEK"
            Case "weekday", "dw", "w" : Return "WEEKDAY"
            Case "hour", "hh" : Return "HOUR"
            Case "minute", "mi", "n" : Return "MINUTE"
            Case "second", "ss", "s" : Return "SECOND"
            Case "millisecond", "ms" : Return "MILLISECOND"
        End Select
        Throw New TsqlException("'" & arg(0).Text & "' is not a recognized datepart option.")
    End Function

    ''' <summary>DATE_FORMAT pattern of a CONVERT style.</summary>
    Private Shared Function DateStyle(style As String) As String
        Select Case style
            Case "104" : Return "%d.%m.%Y"
            Case "4" : Return "%d.%m.%y"
            Case "103" : Return "%d/%m/%Y"
            Case "101" : Return "%m/%d/%Y"
            Case "102" : Return "%Y.%m.%d"
            Case "112" : Return "%Y%m%d"
            Case "108", "8" : Return "%H:%i:%s"
            Case "23" : Return "%Y-%m-%d"
            Case "120", "20" : Return "%Y-%m-%d %H:%i:%s"
            ' %f prints six fractional digits, whereas SQL Server styles 121 and 126 print three.
            Case "121", "21", "126" : Return "%Y-%m-%d %H:%i:%s.%f"
        End Select
        ' Styles not listed above throw here, while SQL Server accepts many more.
        Throw New TsqlException(style & " is not a valid style number when converting to or from a date.")
    End Function

    ''' <summary>SELECT TOP n / TOP (n) → LIMIT n at the end of the same level (UPDATE and DELETE too).</summary>
    Private Shared Sub ApplyTop(nodes As List(Of Node))
        For i = 0 To nodes.Count - 3
            If Not nodes(i).IsWord("SELECT", "UPDATE", "DELETE") Then Continue For
            Dim j = i + 1
            If nodes(j).IsWord("DISTINCT", "ALL") Then j += 1
            If j + 1 >= nodes.Count OrElse Not nodes(j).IsWord("TOP") Then Continue For
            Dim count = If(nodes(j + 1).IsGroup, Emit(nodes(j + 1).Kids), nodes(j + 1).Text)
            nodes.RemoveRange(j, 2)
            Dim percent = j < nodes.Count AndAlso nodes(j).IsWord("PERCENT")
            If percent Then nodes.RemoveAt(j)
            ' WITH TIES is dropped, so rows that tie with the last row are not added as SQL Server
            ' would add them.
            If j + 1 < nodes.Count AndAlso nodes(j).IsWord("WITH") AndAlso nodes(j + 1).IsWord("TIES") Then nodes.RemoveRange(j, 2)
            ' With PERCENT no LIMIT is added, so every row is returned rather than the given share
            ' of rows.
            If Not percent Then nodes.Add(Raw("LIMIT " & count))
            Exit For
        Next
    End Sub

#Region "String +"
    ''' <summary>a + 'x' + b → CONCAT(a, 'x', b) where an operand is a string.</summary>
    Private Shared Sub ApplyConcat(nodes As List(Of Node))
        Dim i = 1
        While i < nodes.Count
            If Not nodes(i).IsOp("+") Then i += 1 : Continue While
            Dim ls = OperandStart(nodes, i - 1)
            If ls < 0 Then i += 1 : Continue While
            Dim ranges As New List(Of Integer()) From {New Integer() {ls, i - 1}}
            Dim j = i
            Dim ok = True
            While j < nodes.Count AndAlso nodes(j).IsOp("+")
                Dim re = If(j + 1 < nodes.Count, OperandEnd(nodes, j + 1), -1)
                If re < 0 Then ok = False : Exit While
                ranges.Add(New Integer() {j + 1, re})
                j = re + 1
            End While
            ok = ok AndAlso ranges.Any(Function(r) IsStringy(nodes, r(0), r(1))) AndAlso
                Not (j < nodes.Count AndAlso nodes(j).IsOp("-")) AndAlso Not (ls > 0 AndAlso nodes(ls - 1).IsOp("-"))
            If ok Then
                Dim text = "CONCAT(" & String.Join(", ", ranges.Select(Function(r) Emit(nodes.GetRange(r(0), r(1) - r(0) + 1)))) & ")"
                nodes.RemoveRange(ls, j - ls)
                nodes.Insert(ls, Raw(text, True))
                i = ls + 1
            Else
                i = Math.Max(j, i + 1)
            End If
        End While
    End Sub

    Private Shared Function IsFuncName(n As Node) As Boolean
        Return (n.Kind = TokKind.Word AndAlso (Not Keywords.Contains(n.Up) OrElse n.IsWord("LEFT", "RIGHT"))) OrElse n.Kind = TokKind.Quoted
    End Function

    Private Shared Function IsLeaf(n As Node) As Boolean
        If n.IsGroup Then Return True
        Select Case n.Kind
            Case TokKind.Str, TokKind.Num, TokKind.Var, TokKind.Raw, TokKind.Quoted : Return True
            Case TokKind.Word : Return Not Keywords.Contains(n.Up)
        End Select
        Return False
    End Function

    Private Shared Function PrimaryStart(nodes As List(Of Node), k As Integer) As Integer
        If k < 0 Then Return -1
        Dim n = nodes(k)
        Dim p = k
        If n.IsWord("END") Then
            Dim depth = 0
            For p = k To 0 Step -1
                If nodes(p).IsWord("END") Then depth += 1
                If nodes(p).IsWord("CASE") Then depth -= 1 : If depth = 0 Then Return p
            Next
            Return -1
        End If
        If Not IsLeaf(n) Then Return -1
        If n.IsGroup AndAlso p > 0 AndAlso IsFuncName(nodes(p - 1)) Then p -= 1
        While p >= 2 AndAlso nodes(p - 1).IsOp(".") : p -= 2 : End While
        Return p
    End Function

    Private Shared Function PrimaryEnd(nodes As List(Of Node), k As Integer) As Integer
        If k >= nodes.Count Then Return -1
        Dim n = nodes(k)
        If n.IsOp("-", "+") Then Return PrimaryEnd(nodes, k + 1)
        If n.IsWord("CASE") Then
            Dim depth = 0
            For p = k To nodes.Count - 1
                If nodes(p).IsWord("CASE") Then depth += 1
                If nodes(p).IsWord("END") Then depth -= 1 : If depth = 0 Then Return p
            Next
            Return -1
        End If
        If Not IsLeaf(n) AndAlso Not n.IsWord("LEFT", "RIGHT") Then Return -1
        Dim e = k
        If IsFuncName(n) AndAlso e + 1 < nodes.Count AndAlso nodes(e + 1).IsGroup Then e += 1
        While e + 2 < nodes.Count AndAlso nodes(e + 1).IsOp(".")
            e += 2
            If e + 1 < nodes.Count AndAlso nodes(e + 1).IsGroup Then e += 1
        End While
        Return e
    End Function

    Private Shared Function OperandStart(nodes As List(Of Node), k As Integer) As Integer
        Dim p = PrimaryStart(nodes, k)
        While p >= 2 AndAlso nodes(p - 1).IsOp("*", "/", "%")
            p = PrimaryStart(nodes, p - 2)
        End While
        Return p
    End Function

    Private Shared Function OperandEnd(nodes As List(Of Node), k As Integer) As Integer
        Dim e = PrimaryEnd(nodes, k)
        While e >= 0 AndAlso e + 2 < nodes.Count AndAlso nodes(e + 1).IsOp("*", "/", "%")
            e = PrimaryEnd(nodes, e + 2)
        End While
        Return e
    End Function

    Private Shared Function IsStringy(nodes As List(Of Node), a As Integer, b As Integer) As Boolean
        Dim n = nodes(a)
        If a = b Then
            If n.Kind = TokKind.Str OrElse n.IsString Then Return True
            If n.IsGroup AndAlso n.Kids.Count > 0 Then Return OperandEnd(n.Kids, 0) = n.Kids.Count - 1 AndAlso IsStringy(n.Kids, 0, n.Kids.Count - 1)
            Return False
        End If
        Return b = a + 1 AndAlso n.Kind = TokKind.Word AndAlso StringFuncs.Contains(n.Up) AndAlso nodes(b).IsGroup
    End Function
#End Region

    ''' <summary>FROM src [AS] a PIVOT (agg(v) FOR c IN ([x], …)) [AS] b → a grouped subquery with one CASE per value.</summary>
    Private Sub ApplyPivot(nodes As List(Of Node))
        Dim p = nodes.FindIndex(Function(n) n.IsWord("PIVOT"))
        If p < 2 OrElse p + 1 >= nodes.Count OrElse Not nodes(p + 1).IsGroup Then Return
        Dim alias1 = nodes(p - 1).Text
        Dim s = p - 2
        If nodes(s).IsWord("AS") Then s -= 1
        Dim srcStart = s
        If Not nodes(s).IsGroup Then
            While srcStart >= 2 AndAlso nodes(srcStart - 1).IsOp(".") : srcStart -= 2 : End While
        End If
        Dim src = Emit(nodes.GetRange(srcStart, s - srcStart + 1))
        Dim spec = nodes(p + 1).Kids
        Dim forAt = spec.FindIndex(Function(n) n.IsWord("FOR"))
        If forAt < 2 OrElse forAt + 3 >= spec.Count OrElse Not spec(forAt + 2).IsWord("IN") Then Throw New TsqlException("Incorrect syntax near 'PIVOT'.")
        Dim agg = spec(0).Text
        Dim valueNodes = spec(1).Kids
        Dim valueCol = valueNodes(valueNodes.Count - 1).Text
        Dim forCol = spec(forAt + 1).Text
        Dim values = SplitArgs(spec(forAt + 3).Kids).Select(Function(v) v(0).Text).ToList()
        Dim e = p + 2
        Dim alias2 = "pvt"
        If e < nodes.Count AndAlso nodes(e).IsWord("AS") Then e += 1
        If e < nodes.Count AndAlso (nodes(e).Kind = TokKind.Quoted OrElse (nodes(e).Kind = TokKind.Word AndAlso Not Keywords.Contains(nodes(e).Up))) Then alias2 = nodes(e).Text : e += 1
        Dim cols = Describe("SELECT * FROM " & src & " AS " & Q(alias1) & " LIMIT 0")
        Dim keys = cols.Where(Function(c) Not c.Key.Equals(forCol, StringComparison.OrdinalIgnoreCase) AndAlso Not c.Key.Equals(valueCol, StringComparison.OrdinalIgnoreCase)).Select(Function(c) Q(c.Key)).ToList()
        If cols.Any(Function(c) c.Key.Equals(valueCol, StringComparison.OrdinalIgnoreCase) AndAlso c.Value Is GetType(Guid)) Then
            For Each v In values : current.GuidColumns.Add(v) : Next
        End If
        Dim items = keys.Concat(values.Select(Function(v) agg & "(CASE WHEN " & Q(forCol) & " = " & Lit(v) & " THEN " & Q(valueCol) & " END) AS " & Q(v)))
        Dim sql = "(SELECT " & String.Join(", ", items) & " FROM " & src & " AS " & Q(alias1) &
            If(keys.Count > 0, " GROUP BY " & String.Join(", ", keys), "") & ") AS " & Q(alias2)
        nodes.RemoveRange(srcStart, e - srcStart)
        nodes.Insert(srcStart, Raw(sql))
    End Sub
#End Region
End Class
