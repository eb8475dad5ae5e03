' Stand-in for Microsoft SQL Server: the TDS 7.4 side as Mono's System.Data.SqlClient speaks it
' (packets, PRELOGIN/LOGIN7, SQLBatch and RPC requests, result tokens, parameter and column types).

Imports System.IO
Imports System.Numerics
Imports System.Text

''' <summary>One client request: packet type, the reset-connection flag and the whole payload.</summary>
Friend Class TdsMessage
    Public Type As Byte
    Public Reset As Boolean
    Public Data As Byte()
End Class

''' <summary>A parameter of an RPC request.</summary>
Friend Class TdsParam
    Public Name As String
    Public Value As Object
End Class

''' <summary>The column types sent back to the client.</summary>
Friend Enum ColKind
    Guid
    Bit
    TinyInt
    SmallInt
    Int
    BigInt
    Real
    Float
    [Decimal]
    DateTime
    [Date]
    Time
    NVarChar
    VarBinary
End Enum

Friend Class TdsColumn
    Public Name As String
    Public Kind As ColKind
    Public Size As Integer          ' characters or bytes; -1 is MAX
    Public Precision As Byte
    Public Scale As Byte
    Public Identity As Boolean
End Class

''' <summary>Reads little-endian values from a request payload.</summary>
Friend Class ByteReader
    Private ReadOnly data As Byte()
    Public Pos As Integer

    Public Sub New(data As Byte(), Optional pos As Integer = 0)
        Me.data = data
        Me.Pos = pos
    End Sub

    Public ReadOnly Property AtEnd As Boolean
        Get
            Return Pos >= data.Length
        End Get
    End Property

    Public Function Peek() As Integer
        Return data(Pos)
    End Function

    Public Function U8() As Integer
        Pos += 1
        Return data(Pos - 1)
    End Function

    Public Function U16() As Integer
        Pos += 2
        Return CInt(data(Pos - 2)) Or (CInt(data(Pos - 1)) << 8)
    End Function

    Public Function I32() As Integer
        Pos += 4
        Return BitConverter.ToInt32(data, Pos - 4)
    End Function

    Public Function I64() As Long
        Pos += 8
        Return BitConverter.ToInt64(data, Pos - 8)
    End Function

    Public Function Bytes(n As Integer) As Byte()
        Dim b(n - 1) As Byte
        Array.Copy(data, Pos, b, 0, n)
        Pos += n
        Return b
    End Function

    ''' <summary>Unsigned little-endian integer of n bytes.</summary>
    Public Function UInt(n As Integer) As Long
        Dim v As Long = 0
        For i = n - 1 To 0 Step -1
            v = (v << 8) Or data(Pos + i)
        Next
        Pos += n
        Return v
    End Function

    Public Function UStr(chars As Integer) As String
        Pos += chars * 2
        Return Encoding.Unicode.GetString(data, Pos - chars * 2, chars * 2)
    End Function

    ''' <summary>A PLP value: total length, chunks, terminator; Nothing for NULL.</summary>
    Public Function Plp() As Byte()
        Dim total = I64()
        If total = -1 Then Return Nothing
        Dim ms As New MemoryStream
        Do
            Dim chunk = I32()
            If chunk = 0 Then Exit Do
            ms.Write(data, Pos, chunk)
            Pos += chunk
        Loop
        Return ms.ToArray()
    End Function
End Class

''' <summary>Reads request messages and writes reply packets on one client connection.</summary>
Friend Class TdsStream
    Public Const Batch As Byte = 1, Rpc As Byte = 3, Reply As Byte = 4, Attention As Byte = 6, Login7 As Byte = 16, Prelogin As Byte = 18
    ' Latin1_General_CI_AS: LCID 0x0409, ignore case/kana/width, sort id 52 (code page 1252).
    Public Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}
    Public Shared ReadOnly Ansi As Encoding = Encoding.GetEncoding(1252)

    Private ReadOnly net As Stream
    Private ReadOnly buf As New MemoryStream
    Public PacketSize As Integer = 4096
    Private rowStart As Long = -1

    Public Sub New(net As Stream)
        Me.net = net
    End Sub

    Private Function ReadExact(n As Integer) As Byte()
        Dim b(n - 1) As Byte
        Dim got = 0
        While got < n
            Dim k = net.Read(b, got, n - got)
            If k <= 0 Then Return Nothing
            got += k
        End While
        Return b
    End Function

    ''' <summary>The next request, joined over its packets; Nothing when the client has gone.</summary>
    Public Function ReadMessage() As TdsMessage
        Dim msg As TdsMessage = Nothing
        Dim body As New MemoryStream
        Do
            Dim h = ReadExact(8)
            If h Is Nothing Then Return Nothing
            Dim len = (CInt(h(2)) << 8) Or h(3)
            Dim payload = If(len > 8, ReadExact(len - 8), New Byte() {})
            If payload Is Nothing Then Return Nothing
            If msg Is Nothing Then msg = New TdsMessage With {.Type = h(0), .Reset = (h(1) And &H18) <> 0}
            body.Write(payload, 0, payload.Length)
            If (h(1) And 1) <> 0 Then Exit Do
        Loop
        msg.Data = body.ToArray()
        Return msg
    End Function

#Region "Writing"
    Public Sub B(v As Integer)
        buf.WriteByte(CByte(v And &HFF))
    End Sub

    Public Sub Bytes(v As Byte())
        buf.Write(v, 0, v.Length)
        If rowStart < 0 AndAlso buf.Length >= PacketSize * 4 Then Send(False)
    End Sub

    Public Sub U16(v As Integer)
        B(v) : B(v >> 8)
    End Sub

    Public Sub I32(v As Integer)
        Bytes(BitConverter.GetBytes(v))
    End Sub

    Public Sub I64(v As Long)
        Bytes(BitConverter.GetBytes(v))
    End Sub

    Public Sub BVarChar(s As String)
        B(s.Length) : Bytes(Encoding.Unicode.GetBytes(s))
    End Sub

    Public Sub UsVarChar(s As String)
        U16(s.Length) : Bytes(Encoding.Unicode.GetBytes(s))
    End Sub

    ''' <summary>Sends the buffered reply as packets; the last one carries end-of-message when final.</summary>
    Public Sub Send(final As Boolean)
        Dim data = buf.ToArray()
        Dim room = PacketSize - 8
        Dim pos = 0
        While data.Length - pos > room OrElse (final AndAlso pos <= data.Length)
            Dim n = Math.Min(room, data.Length - pos)
            Dim last = final AndAlso pos + n = data.Length
            ' Each header carries SPID 0 and packet number 1. SQL Server sends the session's SPID
            ' and counts the packet number up from packet to packet.
            Dim h As Byte() = {Reply, CByte(If(last, 1, 0)), CByte((n + 8) >> 8), CByte((n + 8) And &HFF), 0, 0, 1, 0}
            net.Write(h, 0, 8)
            net.Write(data, pos, n)
            pos += n
            If last Then Exit While
        End While
        buf.SetLength(0)
        buf.Write(data, pos, data.Length - pos)
        If final Then net.Flush()
    End Sub
#End Region

#Region "Tokens"
    Public Sub PreloginReply()
        ' VERSION (15.0.2000), ENCRYPTION = NOT_SUP, INSTOPT = 0, MARS = 0
        Dim opts As Byte()() = {New Byte() {15, 0, 7, &HD0, 0, 0}, New Byte() {2}, New Byte() {0}, New Byte() {0}}
        ' Because encryption is answered as not supported, a client whose connection string
        ' demands encryption cannot connect, whereas SQL Server would set up TLS.
        Dim ids As Byte() = {0, 1, 2, 4}
        Dim offset = ids.Length * 5 + 1
        For i = 0 To ids.Length - 1
            B(ids(i)) : B(offset >> 8) : B(offset) : B(0) : B(opts(i).Length)
            offset += opts(i).Length
        Next
        B(&HFF)
        For Each o In opts
            Bytes(o)
        Next
        Send(True)
    End Sub

    Public Sub EnvChange(type As Integer, newValue As String, oldValue As String)
        B(&HE3) : U16(3 + 2 * (newValue.Length + oldValue.Length))
        B(type) : BVarChar(newValue) : BVarChar(oldValue)
    End Sub

    Public Sub CollationChange()
        B(&HE3) : U16(8) : B(7) : B(5) : Bytes(Collation) : B(0)
    End Sub

    Public Sub LoginAck()
        Const prog = "Microsoft SQL Server"
        B(&HAD) : U16(1 + 4 + 1 + prog.Length * 2 + 4)
        ' TDS 7.4 is acknowledged whatever version the client asked for, while SQL Server answers
        ' with the version both sides support.
        B(1) : Bytes(New Byte() {&H74, 0, 0, 4}) : BVarChar(prog) : Bytes(New Byte() {15, 0, 7, &HD0})
    End Sub

    ''' <summary>DONE (0xFD), DONEPROC (0xFE) or DONEINPROC (0xFF).</summary>
    Public Sub Done(token As Integer, status As Integer, curCmd As Integer, count As Long)
        B(token) : U16(status) : U16(curCmd) : I64(count)
    End Sub

    Public Sub ErrorToken(number As Integer, message As String)
        If message.Length > 4000 Then message = message.Substring(0, 4000)
        B(&HAA) : U16(4 + 1 + 1 + 2 + message.Length * 2 + 1 + 1 + 4)
        I32(number) : B(1) : B(16) : UsVarChar(message) : B(0) : B(0) : I32(1)
    End Sub

    Public Sub ReturnStatus(value As Integer)
        B(&H79) : I32(value)
    End Sub

    Public Sub ColMetadata(cols As List(Of TdsColumn))
        B(&H81) : U16(cols.Count)
        For Each c In cols
            I32(0)
            ' Every column is sent nullable: SqlClient reads a non-nullable INTN as the fixed INT.
            U16(1 Or If(c.Identity, &H10, 0) Or &H8)
            Select Case c.Kind
                Case ColKind.Guid : B(&H24) : B(16)
                Case ColKind.Bit : B(&H68) : B(1)
                Case ColKind.TinyInt : B(&H26) : B(1)
                Case ColKind.SmallInt : B(&H26) : B(2)
                Case ColKind.Int : B(&H26) : B(4)
                Case ColKind.BigInt : B(&H26) : B(8)
                Case ColKind.Real : B(&H6D) : B(4)
                Case ColKind.Float : B(&H6D) : B(8)
                Case ColKind.Decimal : B(&H6A) : B(DecimalBytes(c.Precision)) : B(c.Precision) : B(c.Scale)
                Case ColKind.DateTime : B(&H6F) : B(8)
                Case ColKind.Date : B(&H28)
                Case ColKind.Time : B(&H29) : B(7)
                Case ColKind.NVarChar : B(&HE7) : U16(If(c.Size < 0, &HFFFF, c.Size * 2)) : Bytes(Collation)
                Case ColKind.VarBinary : B(&HA5) : U16(If(c.Size < 0, &HFFFF, c.Size))
            End Select
            BVarChar(If(c.Name.Length > 128, c.Name.Substring(0, 128), c.Name))
        Next
    End Sub

    Private Shared Function DecimalBytes(precision As Integer) As Integer
        Return If(precision <= 9, 5, If(precision <= 19, 9, If(precision <= 28, 13, 17)))
    End Function

    ''' <summary>One ROW token; values are already .NET values (DBNull for NULL).</summary>
    Public Sub Row(cols As List(Of TdsColumn), values As Object())
        rowStart = buf.Length
        Try
            B(&HD1)
            For i = 0 To cols.Count - 1
                WriteValue(cols(i), values(i))
            Next
        Catch
            buf.SetLength(rowStart)   ' a value that cannot be sent leaves no half row behind
            Throw
        Finally
            rowStart = -1
        End Try
        If buf.Length >= PacketSize * 4 Then Send(False)
    End Sub

    Private Sub WriteValue(c As TdsColumn, v As Object)
        Dim isNull = v Is Nothing OrElse TypeOf v Is DBNull
        Select Case c.Kind
            Case ColKind.NVarChar, ColKind.VarBinary
                Dim data As Byte() = Nothing
                If Not isNull Then data = If(c.Kind = ColKind.NVarChar, Encoding.Unicode.GetBytes(CStr(TextOf(v))), CType(v, Byte()))
                If c.Size < 0 Then
                    If isNull Then I64(-1) : Return
                    I64(data.Length)
                    If data.Length > 0 Then I32(data.Length) : Bytes(data)
                    I32(0)
                Else
                    If isNull Then U16(&HFFFF) : Return
                    U16(data.Length) : Bytes(data)
                End If
                Return
            Case ColKind.Date
                If isNull Then B(0) : Return
                Dim days = CDate(v).Date.Subtract(Date.MinValue).Days
                B(3) : B(days) : B(days >> 8) : B(days >> 16)
                Return
        End Select
        If isNull Then B(0) : Return
        Select Case c.Kind
            Case ColKind.Guid
                B(16) : Bytes(If(TypeOf v Is Guid, CType(v, Guid), Guid.Parse(CStr(v))).ToByteArray())
            Case ColKind.Bit : B(1) : B(If(Convert.ToBoolean(v), 1, 0))
            Case ColKind.TinyInt : B(1) : B(Convert.ToByte(v))
            Case ColKind.SmallInt : B(2) : U16(Convert.ToInt16(v))
            Case ColKind.Int
                Dim l = Convert.ToInt64(v)
                If l > Integer.MaxValue OrElse l < Integer.MinValue Then Throw New OverflowException("Arithmetic overflow error converting expression to data type int.")
                B(4) : I32(CInt(l))
            Case ColKind.BigInt : B(8) : I64(Convert.ToInt64(v))
            Case ColKind.Real : B(4) : Bytes(BitConverter.GetBytes(Convert.ToSingle(v)))
            Case ColKind.Float : B(8) : Bytes(BitConverter.GetBytes(Convert.ToDouble(v)))
            Case ColKind.Decimal
                Dim d = Decimal.Round(Convert.ToDecimal(v), c.Scale, MidpointRounding.AwayFromZero)
                Dim bits = Decimal.GetBits(d)
                Dim mant = (New BigInteger(CLng(bits(2)) And &HFFFFFFFFL) << 64) + (New BigInteger(CLng(bits(1)) And &HFFFFFFFFL) << 32) + New BigInteger(CLng(bits(0)) And &HFFFFFFFFL)
                mant *= BigInteger.Pow(10, c.Scale - ((bits(3) >> 16) And &HFF))
                Dim size = DecimalBytes(c.Precision)
                Dim mag = mant.ToByteArray()
                B(size) : B(If(d < 0, 0, 1))
                For i = 0 To size - 2
                    B(If(i < mag.Length, mag(i), 0))
                Next
            Case ColKind.DateTime
                Dim t = CDate(v)
                ' Years before 1753 are sent as 1 January 1753, where SQL Server would fail the
                ' conversion to datetime with an error.
                If t.Year < 1753 Then t = New Date(1753, 1, 1)
                Dim days = t.Date.Subtract(New Date(1900, 1, 1)).Days
                Dim ticks = CLng(Math.Round(t.TimeOfDay.Ticks * 300.0 / TimeSpan.TicksPerSecond))
                If ticks >= 300L * 86400 Then days += 1 : ticks = 0
                B(8) : I32(days) : I32(CInt(ticks))
            Case ColKind.Time
                Dim ticks = If(TypeOf v Is TimeSpan, CType(v, TimeSpan), CDate(v).TimeOfDay).Ticks
                B(5)
                For i = 0 To 4
                    B(CInt((ticks >> (8 * i)) And &HFF))
                Next
        End Select
    End Sub

    Private Shared Function TextOf(v As Object) As String
        If TypeOf v Is Date Then Return CDate(v).ToString("yyyy-MM-dd HH:mm:ss.fff", Globalization.CultureInfo.InvariantCulture)
        Return Convert.ToString(v, Globalization.CultureInfo.InvariantCulture)
    End Function
#End Region

#Region "Requests"
    ''' <summary>The database name of a LOGIN7 request (empty when none was given).</summary>
    Public Shared Function LoginDatabase(data As Byte(), ByRef packetSize As Integer) As String
        Dim r As New ByteReader(data, 8)
        packetSize = r.I32()
        r.Pos = 36 + 4 * 8
        Dim offset = r.U16(), length = r.U16()
        Return New ByteReader(data, offset).UStr(length)
    End Function

    ''' <summary>Skips ALL_HEADERS at the start of a SQLBatch or RPC payload.</summary>
    Private Shared Function AfterHeaders(data As Byte()) As Integer
        If data.Length < 4 Then Return 0
        Dim total = BitConverter.ToInt32(data, 0)
        Return If(total >= 4 AndAlso total <= data.Length, total, 0)
    End Function

    Public Shared Function BatchText(data As Byte()) As String
        Dim start = AfterHeaders(data)
        Return Encoding.Unicode.GetString(data, start, data.Length - start)
    End Function

    ''' <summary>Parses an RPC request into the procedure name and its parameters.</summary>
    Public Shared Function ParseRpc(data As Byte(), params As List(Of TdsParam)) As String
        Dim r As New ByteReader(data, AfterHeaders(data))
        Dim nameLen = r.U16()
        Dim proc As String
        If nameLen = &HFFFF Then
            Dim id = r.U16()
            proc = If(id = 10, "sp_executesql", "procedure id " & id)
        Else
            proc = r.UStr(nameLen)
        End If
        ' The RPC option flags are read and dropped, so options such as recompile have no effect
        ' here.
        r.U16()
        ' Reading stops at the first batch separator, 0xFF or 0x80, so only the first RPC of a
        ' request runs. SQL Server runs every RPC in a batched request.
        While Not r.AtEnd AndAlso r.Peek() <> &HFF AndAlso r.Peek() <> &H80
            Dim p As New TdsParam With {.Name = r.UStr(r.U8())}
            ' The status byte is dropped, so an output parameter is treated as input and no value
            ' is ever returned for it, unlike SQL Server.
            r.U8()
            p.Value = ReadValue(r)
            params.Add(p)
        End While
        Return proc
    End Function

    ''' <summary>Reads TYPE_INFO and the value of one parameter; DBNull for NULL.</summary>
    Private Shared Function ReadValue(r As ByteReader) As Object
        Dim t = r.U8()
        Select Case t
            Case &H1F : Return DBNull.Value
            Case &H30 : Return CByte(r.U8())
            Case &H32 : Return r.U8() <> 0
            Case &H34 : Return BitConverter.ToInt16(r.Bytes(2), 0)
            Case &H38 : Return r.I32()
            Case &H7F : Return r.I64()
            Case &H3B : Return BitConverter.ToSingle(r.Bytes(4), 0)
            Case &H3E : Return BitConverter.ToDouble(r.Bytes(8), 0)
            Case &H3D : Return FixedValue(&H6F, 8, r, 0)
            Case &H3C : Return FixedValue(&H6E, 8, r, 0)
            Case &H24, &H26, &H68, &H6D, &H6E, &H6F, &H6A, &H6C, &H25, &H2D, &H27, &H2F
                r.U8()
                Dim scale = 0
                If t = &H6A OrElse t = &H6C Then r.U8() : scale = r.U8()
                Dim n = r.U8()
                If n = 0 Then Return DBNull.Value
                If t = &H25 OrElse t = &H2D Then Return r.Bytes(n)
                If t = &H27 OrElse t = &H2F Then Return Ansi.GetString(r.Bytes(n))
                Return FixedValue(t, n, r, scale)
            Case &H28
                If r.U8() = 0 Then Return DBNull.Value
                Return Date.MinValue.AddDays(r.UInt(3))
            Case &H29, &H2A, &H2B
                Dim scale = r.U8()
                Dim n = r.U8()
                If n = 0 Then Return DBNull.Value
                Dim timeLen = n - If(t = &H29, 0, If(t = &H2A, 3, 5))
                Dim time = TimeSpan.FromTicks(r.UInt(timeLen) * CLng(Math.Pow(10, 7 - scale)))
                If t = &H29 Then Return time
                Dim day = Date.MinValue.AddDays(r.UInt(3)).Add(time)
                If t = &H2A Then Return day
                Dim offset = CShort(r.UInt(2) And &HFFFF)
                Return day.AddMinutes(offset)
            Case &HE7, &HEF, &HA7, &HAF, &HA5, &HAD
                Dim max = r.U16()
                Dim isChar = t <> &HA5 AndAlso t <> &HAD
                If isChar Then r.Bytes(5)
                Dim data As Byte()
                If max = &HFFFF Then
                    data = r.Plp()
                Else
                    Dim n = r.U16()
                    data = If(n = &HFFFF, Nothing, r.Bytes(n))
                End If
                If data Is Nothing Then Return DBNull.Value
                If Not isChar Then Return data
                Return If(t = &HE7 OrElse t = &HEF, Encoding.Unicode.GetString(data), Ansi.GetString(data))
            Case &H23, &H63, &H22
                r.I32()
                If t <> &H22 Then r.Bytes(5)
                Dim n = r.I32()
                If n = -1 Then Return DBNull.Value
                Dim data = r.Bytes(n)
                Return If(t = &H63, Encoding.Unicode.GetString(data), If(t = &H23, Ansi.GetString(data), CObj(data)))
            Case &HF1
                If (r.U8() And 1) <> 0 Then r.Bytes(r.U8() * 2) : r.Bytes(r.U8() * 2) : r.Bytes(r.U16() * 2)
                Dim data = r.Plp()
                If data Is Nothing Then Return DBNull.Value
                ' As on SQL Server, a value of type xml keeps no XML declaration.
                Return Text.RegularExpressions.Regex.Replace(Encoding.Unicode.GetString(data).TrimStart(ChrW(&HFEFF)), "^\s*<\?xml[^>]*\?>\s*", "")
        End Select
        ' TDS types not handled above, such as table-valued parameters or sql_variant, end the
        ' request with this error, while SQL Server accepts them.
        Throw New NotSupportedException("The SQL Server stand-in does not take parameters of TDS type 0x" & t.ToString("X2") & ".")
    End Function

    ''' <summary>Values of the byte-length types (and their fixed-length forms).</summary>
    Private Shared Function FixedValue(t As Integer, n As Integer, r As ByteReader, scale As Integer) As Object
        Select Case t
            Case &H24 : Return New Guid(r.Bytes(16))
            Case &H68 : Return r.U8() <> 0
            Case &H26
                Select Case n
                    Case 1 : Return CByte(r.U8())
                    Case 2 : Return BitConverter.ToInt16(r.Bytes(2), 0)
                    Case 4 : Return r.I32()
                    Case Else : Return r.I64()
                End Select
            Case &H6D : Return If(n = 4, CDbl(BitConverter.ToSingle(r.Bytes(4), 0)), BitConverter.ToDouble(r.Bytes(8), 0))
            Case &H6E
                If n = 4 Then Return CDec(r.I32()) / 10000D
                Dim hi = CLng(r.I32()), lo = CLng(CUInt(r.I32()))
                Return CDec((hi << 32) Or lo) / 10000D
            Case &H6F
                If n = 4 Then
                    Dim d = r.UInt(2), m = r.UInt(2)
                    Return New Date(1900, 1, 1).AddDays(d).AddMinutes(m)
                End If
                Dim days = r.I32(), ticks = CLng(CUInt(r.I32()))
                Return New Date(1900, 1, 1).AddDays(days).AddTicks(CLng(Math.Round(ticks * TimeSpan.TicksPerSecond / 300.0 / 10000)) * 10000)
            Case Else ' DECIMALN, NUMERICN
                Dim positive = r.U8() = 1
                Dim mag = New BigInteger(r.Bytes(n - 1).Concat(New Byte() {0}).ToArray())
                Dim v = CDec(mag) / CDec(BigInteger.Pow(10, scale))
                Return If(positive, v, -v)
        End Select
    End Function
#End Region
End Class
