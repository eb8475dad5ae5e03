' Holds several time-tracking types: a change check for shift-schedule type configurations, a
' device record stored in tbl_sys_device, a TCP client for a time-recording terminal, and plain
' country and country-state holders. TimeDevice and Shiftshedule_Type_Config_Model build on the
' cls_functions base. Their setters go through prs_Property_Changed, and TimeDevice calls
' pus_AcceptChanges after each fill and save. cls_timerecordingtool sends every command over one
' TcpClient as a frame: STX, a letter, an optional argument and CR. GetAllRecords takes the row
' count first, which also selects the device, and downloads every row before parsing any of them.
Imports System.Net
Imports System.Net.Sockets

Namespace data
Partial Public Class timetracking

    Partial Public Class Shiftshedule_Type_Config_Model
        Inherits ixledor.database.cls_functions
        Implements IObserver


        ''' <summary>
        ''' True when this object itself is new or changed, or when any entry in List_Worktime is
        ''' new or changed. An empty list leaves the answer to the object's own flags.
        ''' </summary>
        Public Overrides Function puf_getChangestate() As Boolean
            Try

                If isNew Or isChanged Then
                    Return True
                End If

                ' Returns at the first changed worktime, so later entries are not inspected.
                For Each worktime In Me.List_Worktime
                    If worktime.isChanged Or worktime.isNew Then
                        Return True
                    End If
                Next

                Return False

            Catch ex As Exception
                Throw ex
            End Try
        End Function

        Public Sub updateObserver() Implements IObserver.updateObserver

        End Sub

        'Shiftshedule Typen
        Public Enum Shiftshedule_Types
            ''' <summary>
            ''' Explicit values fix each type's integer, so reordering the members does not change
            ''' the number each one stands for.
            ''' </summary>
            Work = 0
            Holiday = 1
            Sick = 2
            School = 3
            Education = 4
            Other = 5
            Overtime = 6
            NoWork = 7
            Shorttime = 8
        End Enum

    End Class

    ''' <summary>
    ''' Every instance gets a fresh Guid in _id when it is constructed. A new device therefore
    ''' already has the key that pus_Save filters on, without any setter call.
    ''' </summary>
    Public Class TimeDevice
        Inherits ixledor.database.cls_functions
        ''' <summary>
        ''' Klasse zur Verwaltung der Endgeräte
        ''' </summary>
        Private _id As Guid = Guid.NewGuid '(PK)
        Private _id_client As Guid '(PK FK)
        Private _id_location As Guid '(PK FK)
        Private _id_device As Integer
        Private _name As String
        Private _ip_address As String
        Private _port As Integer
        Private _devicetype As String
        Private _com_port As String
        Private _baudrate As String
        Private _type As Integer
        Private _querytime As Integer
        Private _auto_identification As Boolean

        ''' <summary>
        ''' Each setter below hands the field and NameOf of its property to prs_Property_Changed, so
        ''' renaming a property also changes the name passed to the base class.
        ''' </summary>
        Property Id As Guid
            Get
                Return _id
            End Get
            Set(value As Guid)
                prs_Property_Changed(_id, value, NameOf(Id))
            End Set
        End Property

        Property Id_client As Guid
            Get
                Return _id_client
            End Get
            Set(value As Guid)
                prs_Property_Changed(_id_client, value, NameOf(Id_client))


            End Set
        End Property

        Property Id_location As Guid
            Get
                Return _id_location
            End Get
            Set(value As Guid)
                prs_Property_Changed(_id_location, value, NameOf(Id_location))


            End Set
        End Property

        Property Id_device As Integer
            Set(value As Integer)
                prs_Property_Changed(_id_device, value, NameOf(Id_device))
            End Set
            Get
                Return _id_device

            End Get
        End Property

        Property Name As String
            Get
                Return _name
            End Get
            Set(value As String)
                prs_Property_Changed(_name, value, NameOf(Name))

            End Set
        End Property

        Property Ip_address As String
            Get
                Return _ip_address
            End Get
            Set(value As String)
                prs_Property_Changed(_ip_address, value, NameOf(Ip_address))

            End Set
        End Property

        Property Port As Integer
            Get
                Return _port
            End Get
            Set(value As Integer)
                prs_Property_Changed(_port, value, NameOf(Port))

            End Set
        End Property

        Property Devicetype As String
            Get
                Return _devicetype

            End Get
            Set(value As String)
                prs_Property_Changed(_devicetype, value, NameOf(Devicetype))

            End Set
        End Property

        Property Com_port As String
            Get
                Return _com_port
            End Get
            Set(value As String)
                prs_Property_Changed(_com_port, value, NameOf(Com_port))

            End Set
        End Property

        Property Baudrate As String
            Get
                Return _baudrate
            End Get
            Set(value As String)
                prs_Property_Changed(_baudrate, value, NameOf(Baudrate))

            End Set
        End Property

        Property Type As Integer
            Get
                Return _type
            End Get
            Set(value As Integer)
                prs_Property_Changed(_type, value, NameOf(Type))

            End Set
        End Property

        Property Querytime As Integer
            Get
                Return _querytime
            End Get
            Set(value As Integer)
                prs_Property_Changed(_querytime, value, NameOf(Querytime))

            End Set
        End Property

        Property Auto_Identification As Boolean
            Get
                Return _auto_identification
            End Get
            Set(value As Boolean)
                prs_Property_Changed(_auto_identification, value, NameOf(Auto_Identification))

            End Set
        End Property


        ''' <summary>
        ''' RFID is 0 and TIMEREADER is 1 by declaration order. The Type property is a plain
        ''' Integer, and nothing here converts between the two.
        ''' </summary>
        Enum Device_Type
            RFID
            TIMEREADER
        End Enum

        ''' <summary>
        ''' Only marks the object new; Querytime stays 0, and client, location and type stay empty.
        ''' </summary>
        Public Sub New()
            Me.isNew = True
        End Sub

        ''' <summary>
        ''' Writes the fields directly instead of through the properties, so prs_Property_Changed
        ''' does not run for them. Querytime defaults to 5 only on this path.
        ''' </summary>
        Public Sub New(IDClient As Guid, IDLocation As Guid, Type As Integer)
            _id_client = IDClient
            _id_location = IDLocation
            Me._querytime = 5
            Me._type = Type
            Me.isNew = True
        End Sub


        ''' <summary>
        ''' Fills this instance from the tbl_sys_device row whose ID column equals idDevice. It then
        ''' calls pus_AcceptChanges on the filled object, in the same way pus_Save does after
        ''' writing.
        ''' </summary>
        Public Sub pus_Fill(idDevice As Guid)
            Try

                Dim listValue As List(Of database.cls_item_value) = New List(Of database.cls_item_value)

                listValue.Add(New database.cls_item_value With {.item = "ID", .value = idDevice})

                ixledor.global.variables.cls_database_global.pus_fill_class(Me, "tbl_sys_device", Nothing, listValue, Nothing, Nothing)
                Me.pus_AcceptChanges()

            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Saves this instance to tbl_sys_device with the current _id as the ID filter. If the save
        ''' throws, pus_AcceptChanges is skipped and the exception is rethrown.
        ''' </summary>
        Public Sub pus_Save()
            Try
                Dim listValue As New List(Of database.cls_item_value)
                listValue.Add(New database.cls_item_value With {.item = "ID", .value = _id})

                ixledor.global.variables.cls_database_global.pus_save_class(Me, "tbl_sys_device", Nothing, listValue, False)

                Me.pus_AcceptChanges()
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

    End Class

    Public Class cls_timerecordingtool

        ''' <summary>
        ''' Replaced on each OpenConnection call, because a closed TcpClient cannot connect again.
        ''' </summary>
        Private _tcpClient As TcpClient = New TcpClient
        Private _remoteAddress As IPEndPoint = New IPEndPoint(IPAddress.Parse("0.0.0.0"), 1001)

        ''' <summary>
        ''' Sent after the D command to choose the terminal; it is kept at two characters by
        ''' set_DeviceId.
        ''' </summary>
        Private _deviceId As String = "00"

        ''' <summary>
        ''' Splits one record reply into its fields in GetAllRecords.
        ''' </summary>
        Private _seperator As Char = ","c

        ''' <summary>
        ''' STX opens and CR closes each outgoing frame. prs_Replace strips STX and character 255
        ''' from replies.
        ''' </summary>
        Const STX As Integer = 2
        Const CR As Integer = 13
        Const IEC As Integer = 255

        Public Property RemoteIP As String
            Get
                Return _remoteAddress.Address.ToString
            End Get
            Set(value As String)
                ' IPAddress.Parse throws FormatException for text that is not an IP address, and
                ' the endpoint then stays as it was.
                _remoteAddress.Address = IPAddress.Parse(value)
            End Set
        End Property

        Public Property RemotePort As Integer
            Get
                Return _remoteAddress.Port
            End Get
            Set(value As Integer)
                _remoteAddress.Port = value
            End Set
        End Property

        Public ReadOnly Property get_DeviceId As String
            Get
                ' "07" gives "7", while "00" trims to an empty string and is reported as "0".
                Dim id = _deviceId.TrimStart("0")
                If id = "" Then id = "0"
                Return id
            End Get
        End Property
        Public WriteOnly Property set_DeviceId As Integer
            Set(value As Integer)
                ' Pads single digits to two characters: 7 becomes "07" and 12 stays "12". Values
                ' of 100 and above give three or more characters.
                If value < 10 Then
                    _deviceId = "0" + value.ToString
                Else
                    _deviceId = value.ToString
                End If

            End Set
        End Property


        ''' <summary>
        ''' Closes and discards the current client before connecting. If the terminal cannot be
        ''' reached, Connect throws a SocketException, which is rethrown rather than turned into
        ''' False.
        ''' </summary>
        Public Function OpenConnection() As Boolean
            Try
                _tcpClient.Close()
                _tcpClient = New System.Net.Sockets.TcpClient()
                _tcpClient.Connect(_remoteAddress)

                If _tcpClient.Connected = True Then
                    Return True
                End If

                Return False
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Returns True once the client reports not connected. The closed client object stays in
        ''' place until the next command's OpenConnection replaces it.
        ''' </summary>
        Public Function CloseConnection() As Boolean
            Try
                _tcpClient.Close()
                If _tcpClient.Connected = False Then
                    Return True
                End If

                Return False
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Sends one frame and returns the raw reply text with its control characters. For example,
        ''' command "G" with value "001A" goes out as STX, "G001A", CR, encoded with
        ''' Encoding.Default.
        ''' </summary>
        Private Function prf_ExecuteCommand(command As String, Optional value As String = Nothing) As String
            Try

                If _tcpClient.Connected = False Then
                    Me.OpenConnection()
                End If
                Dim fullCmd As String = Chr(STX) & command & value & Chr(CR)

                Dim bytedata() As Byte = System.Text.Encoding.Default.GetBytes(fullCmd)

                Dim listOfInt As List(Of Integer) = New List(Of Integer)

                Dim networkStream As NetworkStream = _tcpClient.GetStream()
                networkStream.Write(bytedata, 0, bytedata.Length)

                ' response(1024) allocates 1025 bytes in VB; longer replies are gathered over
                ' several reads.
                Dim response(1024) As Byte
                Dim m_sb As New System.Text.StringBuilder

                Dim intBytesRead As Int32 = 0

                ' Read blocks until at least one byte arrives; if the connection has closed it
                ' returns 0 and nothing is appended. The loop treats the reply as complete once no
                ' more bytes are buffered after the pause.
                Do
                    intBytesRead = networkStream.Read(response, 0, response.Length)
                    m_sb.AppendFormat("{0}", System.Text.Encoding.Default.GetString(response, 0, intBytesRead))
                    System.Threading.Thread.Sleep(50) ' Asynchronous reading, need to wait.
                Loop While networkStream.DataAvailable = True

                Return m_sb.ToString


            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' First sends D with _deviceId and discards that reply, then asks N for the count. After
        ''' control characters and leading 'A' characters are stripped, the first four characters
        ''' are read as hex: a cleaned reply "A0012" becomes "0012", which is 18. Fewer than four
        ''' remaining characters make Substring throw.
        ''' </summary>
        Public Function GetRowCount() As Integer
            Try
                Dim rowCount As String = Nothing
                Dim rowCountInt As Integer

                rowCount = Me.prf_ExecuteCommand("D", _deviceId)
                rowCount = Me.prf_ExecuteCommand("N")
                Me.prs_Replace(rowCount)

                rowCount = rowCount.TrimStart("A")

                rowCount = rowCount.Substring(0, 4)

                ' Parses base 16; four hex digits give at most 65535, which fits in Integer.
                rowCountInt = Convert.ToUInt32(rowCount, 16)

                Return rowCountInt

            Catch ex As Exception
                Throw ex
            End Try

        End Function

        ''' <summary>
        ''' Fetches every row with G before parsing any, so an exception on any row discards
        ''' everything fetched so far. When the terminal reports zero rows it returns Nothing, not
        ''' an empty list, so callers must check for Nothing.
        ''' </summary>
        Public Function GetAllRecords() As List(Of timetracking.cls_temp_timerecord)
            Try

                Dim row As String = Nothing
                Dim step_str As String = Nothing
                Dim list As List(Of String) = New List(Of String)
                Dim listrecord As List(Of cls_temp_timerecord) = New List(Of cls_temp_timerecord)

                Dim rowCount As Integer = GetRowCount()
                If rowCount > 0 Then
                    For i = 0 To rowCount - 1
                        ' The row index goes out as four upper-case hex digits: i = 26 gives "1A"
                        ' and then "001A".
                        Dim tmp = Hex(i)
                        If tmp.Length = 1 Then
                            row = "000" + tmp
                        ElseIf tmp.Length = 2 Then
                            row = "00" + tmp
                        ElseIf tmp.Length = 3 Then
                            row = "0" + tmp
                        ElseIf tmp.Length = 4 Then
                            row = tmp
                        End If

                        step_str = prf_ExecuteCommand("G", row)
                        prs_Replace(step_str)
                        list.Add(step_str)
                    Next
                    For i = 0 To list.Count - 1
                        Dim record As New cls_temp_timerecord
                        ' The fields are number, card number, state, date and time. A row with a
                        ' non-empty first field needs at least five fields, and a fifth of at
                        ' least eight characters, or the indexing throws.
                        Dim parsedStr = list(i).Split(_seperator)

                        If parsedStr.Count > 0 Then
                            With record
                                ' Rows with an empty first field are skipped, so the result can be
                                ' shorter than rowCount. Each kept record gets a fresh Guid, and
                                ' its number loses any leading 'A' characters.
                                If parsedStr(0) IsNot Nothing And parsedStr(0) IsNot "" Then
                                    .Id = Guid.NewGuid
                                    .Number = parsedStr(0).TrimStart("A")
                                    .Cardnumber = parsedStr(1)
                                    .State = parsedStr(2)
                                    .Date_str = parsedStr(3)
                                    .Time_str = parsedStr(4).Substring(0, 8)
                                    listrecord.Add(record)
                                End If

                            End With
                        End If
                    Next

                    Return listrecord
                End If
                Return Nothing
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Sends E and returns the terminal's reply as received, without prs_Replace.
        ''' </summary>
        Public Function ClearDatabase() As String
            Try
                Return Me.prf_ExecuteCommand("E")
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Cleans the caller's string in place through ByRef. It removes NUL, STX, character 255,
        ''' CR and LF anywhere in the text and leaves Nothing unchanged.
        ''' </summary>
        Private Sub prs_Replace(ByRef text As String)
            Try
                If Not text Is Nothing Then
                    text = text.Replace(Chr(0), "").Replace(Chr(STX), "").Replace(Chr(IEC), "").Replace(vbNewLine, "").Replace(vbCr, "").Replace(vbLf, "")
                End If

            Catch ex As Exception
                Throw ex
            End Try
        End Sub
    End Class

    ''' <summary>
    ''' Holds an id and a name with no change tracking, unlike the cls_functions types above.
    ''' </summary>
    Public Class cls_country

        Private _id As Guid
        Private _name As String

        Public Property ID As Guid
            Get
                Return _id
            End Get
            Set(value As Guid)
                _id = value
            End Set
        End Property

        Public Property Name As String
            Get
                Return _name
            End Get
            Set(value As String)
                _name = value
            End Set
        End Property

    End Class

    Public Class cls_country_state

        Private _id As Guid
        Private _name As String
        ''' <summary>
        ''' A public field rather than a property, and no code here sets it from ID or Country_ID.
        ''' </summary>
        Public _enum_id As country_state
        Private _country_id As Guid

        Public Property ID As Guid
            Get
                Return _id
            End Get
            Set(value As Guid)
                _id = value
            End Set
        End Property

        Public Property Name As String
            Get
                Return _name
            End Get
            Set(value As String)
                _name = value
            End Set
        End Property

        Public Property Country_ID As Guid
            Get
                Return _country_id
            End Get
            Set(value As Guid)
                _country_id = value
            End Set
        End Property

        ''' <summary>
        ''' One member per German federal state, numbered 0 to 15 in alphabetical order.
        ''' </summary>
        Public Enum country_state
            BadenWuerttemberg = 0
            Bayern = 1
            Berlin = 2
            Brandenburg = 3
            Bremen = 4
            Hamburg = 5
            Hessen = 6
            MecklenburgVorpommern = 7
            Niedersachsen = 8
            NordrheinWestfalen = 9
            RheinlandPfalz = 10
            Saarland = 11
            Sachsen = 12
            SachsenAnhalt = 13
            SchleswigHolstein = 14
            Thueringen = 15
        End Enum

    End Class
End Class
End Namespace
