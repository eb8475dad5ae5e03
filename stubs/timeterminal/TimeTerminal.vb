' Stand-in for the time-clock terminal that cls_timerecordingtool (002 data/timetracking.devices.vb) talks to
' over TCP. It listens on the address and port it is given (a setting of its caller) and answers each
' command STX <letters> <value> CR with STX <reply> CR, from the records it is given:
'   D<nn>     select the terminal with this two-digit id  → "A", or "N" for another id
'   N         number of stored rows                       → "A" + four hex digits
'   G<hhhh>   row by zero-based number in four hex digits → "A" + number,card,state,date,time
'   E         erase all rows                              → "A"
' N and G answer "N" until the terminal's own id has been selected on the connection.
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Public Class TimeTerminal
    Implements IDisposable

    Private Const STX As Char = ChrW(2)
    Private Const CR As Char = ChrW(13)

    Private ReadOnly listener As TcpListener
    Private ReadOnly rows As New List(Of String)
    Private next_number As Integer = 1

    ''' <summary>The terminal's id, as selected by the D command.</summary>
    Public ReadOnly Property DeviceId As Integer

    Public Sub New(address As String, port As Integer, deviceId As Integer)
        Me.DeviceId = deviceId
        listener = New TcpListener(IPAddress.Parse(address), port)
        listener.Start()
        Dim accepting As New Thread(AddressOf Accept) With {.IsBackground = True}
        accepting.Start()
    End Sub

    ''' <summary>Stores one stamp: card number, stamp type (the collection run takes it as the record's Type:
    ''' 0 a come or go stamp, their order telling which; 8 a break stamp) and the moment.</summary>
    Public Sub AddRecord(cardnumber As String, type As Integer, moment As Date)
        SyncLock rows
            rows.Add(next_number & "," & cardnumber & "," & type & "," & moment.ToString("dd.MM.yyyy") & "," & moment.ToString("HH:mm:ss"))
            next_number += 1
        End SyncLock
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            SyncLock rows
                Return rows.Count
            End SyncLock
        End Get
    End Property

    Private Sub Accept()
        Try
            Do
                Dim client = listener.AcceptTcpClient()
                Dim serving As New Thread(Sub() Serve(client)) With {.IsBackground = True}
                serving.Start()
            Loop
        Catch ex As SocketException
        Catch ex As ObjectDisposedException
        End Try
    End Sub

    Private Sub Serve(client As TcpClient)
        Using client
            Dim stream = client.GetStream()
            Dim command As New StringBuilder
            Dim selected = False
            Try
                Do
                    Dim b = stream.ReadByte()
                    If b < 0 Then Exit Do
                    If b = AscW(STX) Then
                        command.Clear()
                    ElseIf b = AscW(CR) Then
                        Dim reply = Encoding.ASCII.GetBytes(STX & Answer(command.ToString, selected) & CR)
                        stream.Write(reply, 0, reply.Length)
                    Else
                        command.Append(ChrW(b))
                    End If
                Loop
            Catch ex As IO.IOException
            End Try
        End Using
    End Sub

    Private Function Answer(command As String, ByRef selected As Boolean) As String
        If command = "" Then Return "N"
        Dim value = command.Substring(1)
        SyncLock rows
            Select Case command(0)
                Case "D"c
                    Dim id As Integer
                    selected = Integer.TryParse(value, id) AndAlso id = DeviceId
                    Return If(selected, "A", "N")
                Case "N"c
                    Return If(selected, "A" & rows.Count.ToString("X4"), "N")
                Case "G"c
                    Dim row As Integer
                    If Not selected OrElse Not Integer.TryParse(value, Globalization.NumberStyles.HexNumber, Nothing, row) OrElse row >= rows.Count Then Return "N"
                    Return "A" & rows(row)
                Case "E"c
                    rows.Clear()
                    Return "A"
            End Select
        End SyncLock
        Return "N"
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        listener.Stop()
    End Sub
End Class
