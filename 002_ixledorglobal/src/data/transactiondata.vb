Imports ixledor.database
Imports ixledor.global.system_config
Imports ixledor.global.data.masterdata


Namespace data
    ''' <summary>
    ''' Groups the transaction data types. cls_receipt is a receipt header and cls_position is one
    ''' receipt line. cls_state is one row of tbl_td_receipt_state, which holds the status and the
    ''' carried quantity of a receipt or position. cls_receipt_numbers reads and advances number
    ''' ranges, and cls_receipt_type maps type numbers to the bare names used to build table names.
    ''' cls_receipt and cls_position create, update and delete the cls_state rows of their receipts
    ''' and lines.
    ''' </summary>
    Public Class transactiondata

        ''' <summary>
        ''' Declares private fields for one stored file: a stream id with its byte content, name and
        ''' path locators, a file type, a cached size, three timestamps and seven attribute flags.
        ''' The class exposes no property or method for them.
        ''' </summary>
        Public Class cls_dms
            Inherits cls_functions

#Region "Properties"

#Region "Stream"
            ''' <summary>
            ''' A Guid field that defaults to Guid.Empty until it is assigned.
            ''' </summary>
            Private _stream_id As Guid
            ''' <summary>
            ''' The file content as a raw byte array. It stays Nothing until it is assigned.
            ''' </summary>
            Private _file_stream As Byte()
#End Region
#Region "Properties"
            Private _name As String
            ''' <summary>
            ''' Path locators are held as plain strings.
            ''' </summary>
            Private _path_locator As String
            Private _parent_path_locater As String
            Private _file_type As String
            ''' <summary>
            ''' Declared as Int64, so sizes beyond the Int32 range of about 2 GB fit without
            ''' overflow.
            ''' </summary>
            Private _cached_file_size As Int64
#End Region
#Region "Times"
            ''' <summary>
            ''' DateTimeOffset stores each time together with its offset from UTC, so two times
            ''' taken in different zones still compare correctly.
            ''' </summary>
            Private _creation_time As DateTimeOffset
            Private _last_write_time As DateTimeOffset
            Private _last_access_time As DateTimeOffset
#End Region
#Region "Attributes"
            ''' <summary>
            ''' Each flag defaults to False.
            ''' </summary>
            Private _is_directory As Boolean
            Private _is_offline As Boolean
            Private _is_hidden As Boolean
            Private _is_readonly As Boolean
            Private _is_archive As Boolean
            Private _is_system As Boolean
            Private _is_temporary As Boolean
#End Region

#End Region


        End Class

        ''' <summary>
        ''' Four string properties. Unlike cls_state, their setters assign the backing field
        ''' directly and do not call prs_Property_Changed.
        ''' </summary>
        Public Class cls_takeover
            Inherits cls_functions

            Private _receipt As String
            ''' <summary>
            ''' A plain get and set. The value is stored exactly as given, with no change
            ''' notification.
            ''' </summary>
            Public Property Receipt() As String
                Get
                    Return _receipt
                End Get
                Set(ByVal value As String)
                    _receipt = value

                End Set
            End Property
            Private _takeover_receipt As String
            Public Property Takeover_receipt() As String
                Get
                    Return _takeover_receipt
                End Get
                Set(ByVal value As String)
                    _takeover_receipt = value

                End Set
            End Property
            Private _receipt_property As String
            Public Property Receipt_property() As String
                Get
                    Return _receipt_property
                End Get
                Set(ByVal value As String)
                    _receipt_property = value

                End Set
            End Property
            Private _takeover_property As String
            Public Property Takeover_property() As String
                Get
                    Return _takeover_property
                End Get
                Set(ByVal value As String)
                    _takeover_property = value

                End Set
            End Property
        End Class

        ''' <summary>
        ''' Pairs a receipt string with a statetype string. Both setters assign their fields
        ''' directly, without prs_Property_Changed.
        ''' </summary>
        Public Class cls_statetype
            Inherits cls_functions

            Private _receipt As String
            Public Property Receipt() As String
                Get
                    Return _receipt
                End Get
                Set(ByVal value As String)
                    _receipt = value

                End Set
            End Property
            Private _statetype As String
            ''' <summary>
            ''' The statetype values used elsewhere in this file are "receipt" and
            ''' "receipt_position". This property does not check the value.
            ''' </summary>
            Public Property Statetype() As String
                Get
                    Return _statetype
                End Get
                Set(ByVal value As String)
                    _statetype = value

                End Set
            End Property

        End Class

        ''' <summary>
        ''' One row of tbl_td_receipt_state. On a receipt row, Id and Id_receipt are both the
        ''' receipt id and Statetype is "receipt". On a position row, Id is the position id,
        ''' Id_receipt is its receipt and Statetype is "receipt_position". State is 0, 1 or 2, and
        ''' pus_CheckPositionState keeps a stored 9. Quantity on a position row is how much of that
        ''' line has been carried into follow-up documents.
        ''' </summary>
        Public Class cls_state
            Inherits cls_functions

            Private _receipt As String
            ''' <summary>
            ''' Holds the name of the table the row belongs to. cls_receipt.pus_state writes the
            ''' form's tablename_receipt here, and cls_position.pus_state writes tablename_position.
            ''' </summary>
            Public Property Receipt() As String
                Get
                    Return _receipt
                End Get
                Set(ByVal value As String)
                    ' Every setter of this class passes the field, the new value and the literal
                    ' property name to prs_Property_Changed instead of assigning the field itself.
                    prs_Property_Changed(_receipt, value, "Receipt")

                End Set
            End Property
            Private _id As System.Guid
            ''' <summary>
            ''' cls_receipt.puos_delete and cls_position.puos_delete remove a state row by matching
            ''' id, receipt and statetype together. All three values must equal those that pus_state
            ''' saved, or the row stays in place.
            ''' </summary>
            Public Property Id() As System.Guid
                Get
                    Return _id
                End Get
                Set(ByVal value As System.Guid)
                    prs_Property_Changed(_id, value, "Id")

                End Set
            End Property
            Private _statetype As String
            Public Property Statetype() As String
                Get
                    Return _statetype
                End Get
                Set(ByVal value As String)
                    prs_Property_Changed(_statetype, value, "Statetype")

                End Set
            End Property
            Private _state As Integer
            ''' <summary>
            ''' A receipt row can also end up at 9. pus_CheckReceiptState writes 9 when every
            ''' position row of the receipt is 9, and UpdateReceiptState(Guid, Integer) writes a
            ''' value derived from the lowest and highest position state.
            ''' </summary>
            Public Property State() As Integer
                Get
                    Return _state
                End Get
                Set(ByVal value As Integer)
                    prs_Property_Changed(_state, value, "State")

                End Set
            End Property
            Private _id_receipt As System.Guid
            ''' <summary>
            ''' The receipt-state routines prs_check_receipt_state, pus_CheckReceiptState and
            ''' UpdateReceiptState find a receipt's position rows through id_receipt. A position row
            ''' with a different Id_receipt is not seen when its receipt's state is derived.
            ''' </summary>
            Public Property Id_receipt() As System.Guid
                Get
                    Return _id_receipt
                End Get
                Set(ByVal value As System.Guid)
                    prs_Property_Changed(_id_receipt, value, "Id_receipt")

                End Set
            End Property
            Private _quantity As Decimal
            ''' <summary>
            ''' pus_PositionQuantityChanged raises any negative total to 0 before saving.
            ''' prs_AddQuantityToState and prs_Save_Takeover_Changes add their change without that
            ''' check.
            ''' </summary>
            Public Property Quantity() As Decimal
                Get
                    Return _quantity
                End Get
                Set(ByVal value As Decimal)
                    prs_Property_Changed(_quantity, value, "Quantity")

                End Set
            End Property
            Private _receipt_type As Integer
            ''' <summary>
            ''' Holds a cls_receipt_type.receipt_type number, taken from cls_form.Receipt_type when
            ''' the row is created. pus_CheckPositionState tests it for 20 and 120, and
            ''' UpdateReceiptState(Guid, Integer) filters on it.
            ''' </summary>
            Public Property Receipt_type() As Integer
                Get
                    Return _receipt_type
                End Get
                Set(ByVal value As Integer)
                    prs_Property_Changed(_receipt_type, value, "Receipt_type")
                End Set
            End Property

        End Class

        ''' <summary>
        ''' Wraps one value of type Object. cls_receipt keeps these in lst_receipt_addition, which
        ''' its constructor creates as an empty list.
        ''' </summary>
        Public Class cls_receipt_addition
            Inherits cls_functions
            Private _data_field As Object
            ''' <summary>
            ''' This field holds a clone of the field from the form.
            ''' On save the data will automatic be transferred
            ''' </summary>
            ''' <remarks></remarks>
            Public Property data_field() As Object
                Get
                    Return _data_field
                End Get
                Set(ByVal value As Object)
                    _data_field = value
                End Set
            End Property
        End Class

        ''' <summary>
        ''' Links a position id to a serial number id. Unlike cls_state.Receipt, Receipt here is an
        ''' Integer.
        ''' </summary>
        Public Class cls_position_serialnumbers
            Inherits cls_functions

            Private _id_position As System.Guid
            ''' <summary>
            ''' The setters of this class report changes through prs_Property_Changed with the
            ''' literal property name.
            ''' </summary>
            Public Property ID_Position() As System.Guid
                Get
                    Return _id_position
                End Get
                Set(ByVal value As System.Guid)
                    prs_Property_Changed(_id_position, value, "ID_Position")

                End Set
            End Property
            Private _id_serialnumber As System.Guid
            Public Property ID_Serialnumber() As System.Guid
                Get
                    Return _id_serialnumber
                End Get
                Set(ByVal value As System.Guid)
                    prs_Property_Changed(_id_serialnumber, value, "ID_Serialnumber")

                End Set
            End Property
            Private _receipt As Integer
            Public Property Receipt() As Integer
                Get
                    Return _receipt
                End Get
                Set(ByVal value As Integer)
                    prs_Property_Changed(_receipt, value, "Receipt")

                End Set
            End Property

        End Class
        ''' <summary>
        ''' One number range row from tbl_sys_receipt. Number and Fixed_lenght are held as strings
        ''' and converted when the number is built or advanced.
        ''' </summary>
        Public Class cls_receipt_numbers
            Inherits cls_functions
            ''' <summary>
            ''' The id of the range row. pusf_add_one_to_current_receiptnumber uses it as the key of
            ''' its update, so it must hold the id of the row just read.
            ''' </summary>
            Private _id As System.Guid
            Public Property Id() As System.Guid
                Get
                    Return _id
                End Get
                Set(ByVal value As System.Guid)
                    _id = value

                End Set
            End Property
            ''' <summary>
            ''' pusf_get_current_receiptnumber and pusf_add_one_to_current_receiptnumber always
            ''' filter on this client id.
            ''' </summary>
            Private _id_client As System.Guid
            Public Property Id_client() As System.Guid
                Get
                    Return _id_client
                End Get
                Set(ByVal value As System.Guid)
                    _id_client = value
                End Set
            End Property
            ''' <summary>
            ''' Used as a filter only when the caller passes a location other than Guid.Empty.
            ''' </summary>
            Private _id_location As System.Guid
            Public Property Id_location() As System.Guid
                Get
                    Return _id_location
                End Get
                Set(ByVal value As System.Guid)
                    _id_location = value
                End Set
            End Property
            ''' <summary>
            ''' The receipt name that identifies which number range this row belongs to. Both range
            ''' methods match it exactly.
            ''' </summary>
            Private _receipt As String
            Public Property Receipt() As String
                Get
                    Return _receipt
                End Get
                Set(ByVal value As String)
                    _receipt = value

                End Set
            End Property
            Private _start_date As Date
            ''' <summary>
            ''' A range applies from its start date on. The query picks the newest row not later
            ''' than the receipt date, so a range with a later start date takes over only once
            ''' receipts reach that date.
            ''' </summary>
            Public Property Start_date() As Date
                Get
                    Return _start_date
                End Get
                Set(ByVal value As Date)
                    _start_date = value
                End Set
            End Property

            Private _start As String
            ''' <summary>
            ''' The prefix that comes first in the printed number, for example "RE".
            ''' </summary>
            Public Property Start() As String
                Get
                    Return _start
                End Get
                Set(ByVal value As String)
                    _start = value
                End Set
            End Property
            Private _binding_character As String
            ''' <summary>
            ''' Placed between Start and the digits. A Nothing value adds nothing, so the prefix and
            ''' the digits then join directly.
            ''' </summary>
            Public Property Binding_character() As String
                Get
                    Return _binding_character
                End Get
                Set(ByVal value As String)
                    _binding_character = value
                End Set
            End Property
            Private _number As String
            ''' <summary>
            ''' The counter kept as text. The printed number is built from it, and
            ''' pusf_add_one_to_current_receiptnumber raises it by one after each use.
            ''' </summary>
            Public Property Number() As String
                Get
                    Return _number
                End Get
                Set(ByVal value As String)
                    _number = value
                End Set
            End Property
            Private _fixed_lenght As String
            ''' <summary>
            ''' The number of digits to print. Zero or less prints the counter at its natural
            ''' length. Because the value is text, comparing it with 0 relies on implicit conversion
            ''' to a number.
            ''' </summary>
            Public Property Fixed_lenght() As String
                Get
                    Return _fixed_lenght
                End Get
                Set(ByVal value As String)
                    _fixed_lenght = value
                End Set
            End Property


            ''' <summary>
            ''' Builds the printable current number of a number range. The row used is the newest
            ''' tbl_sys_receipt entry for this client and receipt whose start_date is on or before
            ''' receipt_date.
            ''' </summary>
            Public Shared Function pusf_get_current_receiptnumber(ByVal receipt As String, ByVal receipt_date As Date, ByVal id_client As Guid, ByVal id_location As Guid) As String
                ' Any exception raised inside, including a failed conversion of Number or
                ' Fixed_lenght, is caught and rethrown below.
                Try
                    ' A fresh range object. pus_fill_class fills its properties from the row the
                    ' query selects.
                    Dim cls_receipt_number As New transactiondata.cls_receipt_numbers
                    ' TOP(1) together with the descending sort on start_date below keeps only the
                    ' newest applicable range.
                    Dim SQL As String = "Select TOP(1) * FROM tbl_sys_receipt WHERE "
                    ' A Guid.Empty location drops the location condition, so a row of any location
                    ' can match.
                    If id_location <> Nothing Then
                        ' The trailing "And " lets the fixed condition below be appended directly,
                        ' whether or not this part is present.
                        SQL += "id_location = @Param2 And "
                    End If

                    ' The comparison is <=, so a range that starts exactly on the receipt date
                    ' already applies to it.
                    SQL += "id_client = @Param1 And receipt = @Param3 And start_date <= @Param4 ORDER BY start_date DESC"
                    ' The command gets only text and parameters here. No connection is attached
                    ' before it is handed to pus_fill_class.
                    Dim sqlcmd As New SqlClient.SqlCommand(SQL)

                    With sqlcmd.Parameters
                        ' AddWithValue infers each SQL type from the .NET value: the Guids become
                        ' uniqueidentifier, the receipt name nvarchar and the Date datetime.
                        .AddWithValue("@Param1", id_client)
                        ' @Param2 is added even when the statement does not reference it;
                        ' SqlClient accepts an unreferenced parameter.
                        .AddWithValue("@Param2", id_location)
                        .AddWithValue("@Param3", receipt)
                        .AddWithValue("@Param4", receipt_date)
                    End With

                    ' Fills cls_receipt_number from the selected row. The printed number then
                    ' depends only on that row's Start, Binding_character, Number and
                    ' Fixed_lenght.
                    Call ixledor.global.variables.cls_database_global.pus_fill_class(cls_receipt_number, sqlcmd)

                    ' Fertig!
                    Dim number As New Integer
                    ' Wertbereich für den Druck erstellen
                    If cls_receipt_number.Fixed_lenght > 0 Then
                        ' With a fixed length, 10 to that power is added to the counter, and
                        ' the last Fixed_lenght digits print with leading zeros. Example:
                        ' Fixed_lenght 4 and Number 37 give 10037, printed as 0037. A counter at
                        ' or above that power of ten keeps only its last digits, for example
                        ' 12000 prints as 2000. The sum is converted to Integer, so a
                        ' Fixed_lenght above 9 overflows.
                        number = 10D ^ cls_receipt_number.Fixed_lenght + cls_receipt_number.Number
                    Else
                        ' Without a fixed length, the text counter is converted to Integer and
                        ' printed as is, so "37" prints as 37. A Number that is not numeric raises
                        ' a conversion error, which is rethrown below.
                        number = cls_receipt_number.Number
                    End If

                    ' Example: Start "RE" and Binding_character "-" with 0037 give "RE-0037". A
                    ' Nothing part adds nothing to the string.
                    pusf_get_current_receiptnumber = cls_receipt_number.Start + cls_receipt_number.Binding_character + If(cls_receipt_number.Fixed_lenght > 0, number.ToString.Substring(number.ToString.Length - cls_receipt_number.Fixed_lenght), number.ToString)

                Catch ex As Exception
                    ' Throw ex rethrows the caught exception but restarts its stack trace at this
                    ' line, so the trace no longer shows where inside the try block it first
                    ' occurred.
                    Throw ex
                End Try
            End Function
            ''' <summary>
            ''' Advances the same range row that pusf_get_current_receiptnumber reads. The WHERE
            ''' clause and ORDER BY must stay identical to it; otherwise the number shown and the
            ''' number incremented come from different rows.
            ''' </summary>
            Public Shared Function pusf_add_one_to_current_receiptnumber(ByVal receipt As String, ByVal receipt_date As Date, ByVal id_client As Guid, ByVal id_location As Guid) As Boolean
                ' Every exception raised here reaches the caller. The method only ever returns
                ' True.
                Try
                    ' Filled from the same query as in pusf_get_current_receiptnumber, so the row
                    ' advanced is the row whose number was read.
                    Dim cls_receipt_number As New transactiondata.cls_receipt_numbers
                    ' This query has to stay in step with the one in
                    ' pusf_get_current_receiptnumber, including the optional location condition
                    ' and the sort.
                    Dim SQL As String = "Select TOP(1) * FROM tbl_sys_receipt WHERE "
                    If id_location <> Nothing Then
                        SQL += "id_location = @Param2 And "
                    End If

                    ' Selects the newest range row for this client and receipt whose start date is
                    ' on or before the receipt date.
                    SQL += "id_client = @Param1 And receipt = @Param3 And start_date <= @Param4 ORDER BY start_date DESC"
                    ' As in the read method, no connection is attached here; pus_fill_class
                    ' receives the bare command.
                    Dim sqlcmd As New SqlClient.SqlCommand(SQL)

                    ' The same four parameters as in the read method. @Param2 is always supplied,
                    ' even when the location condition is left out.
                    With sqlcmd.Parameters
                        .AddWithValue("@Param1", id_client)
                        .AddWithValue("@Param2", id_location)
                        .AddWithValue("@Param3", receipt)
                        .AddWithValue("@Param4", receipt_date)
                    End With

                    ' After this call, Number holds the stored counter, which is the value
                    ' pusf_get_current_receiptnumber prints.
                    Call ixledor.global.variables.cls_database_global.pus_fill_class(cls_receipt_number, sqlcmd)

                    ' When a caller reads the printed number first and calls this afterwards, it
                    ' has used the value that was stored before the increment.
                    With cls_receipt_number
                        ' Number is a String. += 1 adds numerically and stores the result back as
                        ' text, so "41" becomes "42". Leading zeros are lost: "0041" also becomes
                        ' "42".
                        .Number += 1
                    End With

                    ' The key list for the update. It holds the single column "ID" with the id of
                    ' the range row loaded above.
                    Dim Values As New List(Of cls_item_value)
                    ' The id comes from the loaded row, not from the arguments, so the update
                    ' reaches that exact range row.
                    Values.Add(New cls_item_value With {.item = "ID", .value = cls_receipt_number.Id})
                    ' The update is keyed on the ID of the row just read.
                    Call ixledor.global.variables.cls_database_global.pus_save_class(cls_receipt_number, "tbl_sys_receipt", , Values)


                    ' Fertig!
                    pusf_add_one_to_current_receiptnumber = True

                Catch ex As Exception
                    ' Exceptions from the load, the conversion or the save all reach the caller
                    ' here.
                    Throw ex
                End Try
            End Function
        End Class

        ''' <summary>
        ''' Holds the receipt type numbers and the two lookups between a number and its bare name.
        ''' Those names are used to build table names elsewhere in this file, for example "tbl_td_"
        ''' &amp; name &amp; "_position" in puf_GetMaxPosition.
        ''' </summary>
        Public Class cls_receipt_type
            ''' <summary>
            ''' These numbers are stored in Receipt_type columns and state rows. Sales documents use
            ''' 10 to 90, supplier documents 110 to 190 and carrier documents 210 to 290. Within
            ''' each group the same kind keeps the same last two digits: request or offer 10, order
            ''' or contract 20, delivery 40, invoice 50, cancellation 60, claim 90. production_order
            ''' 130 sits inside the supplier range.
            ''' </summary>
            Enum receipt_type
                ''' <summary>
                ''' 0 means no receipt type. prs_Save_Takeover_Changes treats a
                ''' Takeover_receipt_before of 0 as a position that was not taken over.
                ''' </summary>
                none = 0
                offer = 10
                contract = 20
                ''' <summary>
                ''' pusf_Get_Receipt_Name maps this member to "service_contract", not "service".
                ''' </summary>
                service = 30
                ''' <summary>
                ''' Maps to the name "delivery_note", which is also the name pusf_Get_Receipt_Number
                ''' expects for 40.
                ''' </summary>
                delivery = 40
                invoice = 50
                cancellation_invoice = 60
                claim = 90
                supplier_request = 110
                supplier_order = 120
                supplier_delivery = 140
                supplier_invoice = 150
                supplier_cancellation_invoice = 160
                supplier_claim = 190
                carrier_request = 210
                carrier_order = 220
                carrier_delivery = 240
                carrier_invoice = 250
                carrier_cancellation_invoice = 260
                carrier_claim = 290
                ''' <summary>
                ''' Declared last but valued 130. Only the value matters when casting, so the
                ''' position in the list has no effect.
                ''' </summary>
                production_order = 130
            End Enum

            ''' <summary>
            ''' Maps a type number to the name used in table names such as "tbl_td_" &amp; name
            ''' &amp; "_position". none (0) and any number outside the enum return Nothing.
            ''' </summary>
            Public Shared Function pusf_Get_Receipt_Name(ByVal receiptType As Integer) As String
                ' CType from Integer to the enum never fails. An undeclared number matches no Case
                ' and leaves Result at Nothing.
                Try
                    Dim Result As String = Nothing
                    ' The numeric argument is cast to the enum so that each Case can name its
                    ' member instead of a bare number.
                    Select Case CType(receiptType, transactiondata.cls_receipt_type.receipt_type)
                        Case transactiondata.cls_receipt_type.receipt_type.offer
                            Result = "offer"
                        Case transactiondata.cls_receipt_type.receipt_type.contract
                            Result = "contract"
                        Case transactiondata.cls_receipt_type.receipt_type.service
                            ' The name differs from the enum member name service. Table names are
                            ' built from the returned string, not from the member name.
                            Result = "service_contract"
                        Case transactiondata.cls_receipt_type.receipt_type.delivery
                            ' The member is delivery, but the name carries the "_note" suffix. The
                            ' supplier and carrier deliveries follow the same pattern.
                            Result = "delivery_note"
                        Case transactiondata.cls_receipt_type.receipt_type.invoice
                            Result = "invoice"
                        Case transactiondata.cls_receipt_type.receipt_type.cancellation_invoice
                            Result = "cancellation_invoice"
                        Case transactiondata.cls_receipt_type.receipt_type.claim
                            Result = "claim"
                        Case transactiondata.cls_receipt_type.receipt_type.supplier_request
                            Result = "supplier_request"
                        Case transactiondata.cls_receipt_type.receipt_type.supplier_order
                            Result = "supplier_order"
                        Case transactiondata.cls_receipt_type.receipt_type.supplier_delivery
                            ' Ends in "_delivery_note", matching the case for 140 in
                            ' pusf_Get_Receipt_Number.
                            Result = "supplier_delivery_note"
                        Case transactiondata.cls_receipt_type.receipt_type.supplier_invoice
                            Result = "supplier_invoice"
                        Case transactiondata.cls_receipt_type.receipt_type.supplier_cancellation_invoice
                            Result = "supplier_cancellation_invoice"
                        Case transactiondata.cls_receipt_type.receipt_type.supplier_claim
                            Result = "supplier_claim"
                        Case transactiondata.cls_receipt_type.receipt_type.carrier_request
                            Result = "carrier_request"
                        Case transactiondata.cls_receipt_type.receipt_type.carrier_order
                            Result = "carrier_order"
                        Case transactiondata.cls_receipt_type.receipt_type.carrier_delivery
                            ' Ends in "_delivery_note", matching the case for 240 in
                            ' pusf_Get_Receipt_Number.
                            Result = "carrier_delivery_note"
                        Case transactiondata.cls_receipt_type.receipt_type.carrier_invoice
                            Result = "carrier_invoice"
                        Case transactiondata.cls_receipt_type.receipt_type.carrier_cancellation_invoice
                            Result = "carrier_cancellation_invoice"
                        Case transactiondata.cls_receipt_type.receipt_type.carrier_claim
                            Result = "carrier_claim"
                        Case transactiondata.cls_receipt_type.receipt_type.production_order
                            Result = "production_order"
                    End Select

                    ' A Nothing result makes callers build names such as "tbl_td__position".
                    ' Callers must therefore pass a known type.
                    pusf_Get_Receipt_Name = Result
                Catch ex As Exception
                    Throw ex
                End Try
            End Function

            ''' <summary>
            ''' Reverse lookup by bare name. Any other string, including a name carrying the
            ''' "tbl_td_" prefix, returns 0.
            ''' </summary>
            Public Shared Function pusf_Get_Receipt_Number(ByVal receiptType As String) As Integer
                ' Every name here must match a string returned by pusf_Get_Receipt_Name, because
                ' pus_TakeoverPosition converts a name to a number and prs_Save_Takeover_Changes
                ' converts that number back into a table name.
                Try
                    ' Strings are compared with the project's Option Compare setting. Under
                    ' Binary, the Visual Basic default, "Offer" does not match "offer" and returns
                    ' 0.
                    Select Case receiptType
                        ' The number for each name equals the enum value of the member that
                        ' pusf_Get_Receipt_Name maps to that name.
                        Case "offer" : pusf_Get_Receipt_Number = 10
                        Case "contract" : pusf_Get_Receipt_Number = 20
                        Case "service_contract" : pusf_Get_Receipt_Number = 30
                        Case "delivery_note" : pusf_Get_Receipt_Number = 40
                        Case "invoice" : pusf_Get_Receipt_Number = 50
                        Case "cancellation_invoice" : pusf_Get_Receipt_Number = 60
                        Case "claim" : pusf_Get_Receipt_Number = 90
                        Case "supplier_request" : pusf_Get_Receipt_Number = 110
                        Case "supplier_order" : pusf_Get_Receipt_Number = 120
                        Case "supplier_delivery_note" : pusf_Get_Receipt_Number = 140
                        Case "supplier_invoice" : pusf_Get_Receipt_Number = 150
                        Case "supplier_cancellation_invoice" : pusf_Get_Receipt_Number = 160
                        Case "supplier_claim" : pusf_Get_Receipt_Number = 190
                        Case "carrier_request" : pusf_Get_Receipt_Number = 210
                        Case "carrier_order" : pusf_Get_Receipt_Number = 220
                        Case "carrier_delivery_note" : pusf_Get_Receipt_Number = 240
                        Case "carrier_invoice" : pusf_Get_Receipt_Number = 250
                        Case "carrier_cancellation_invoice" : pusf_Get_Receipt_Number = 260
                        Case "carrier_claim" : pusf_Get_Receipt_Number = 290
                        ' Listed last, like its enum member, but numbered 130 inside the supplier
                        ' range.
                        Case "production_order" : pusf_Get_Receipt_Number = 130
                        Case Else : pusf_Get_Receipt_Number = 0
                    End Select
                Catch ex As Exception
                    Throw ex
                End Try
            End Function

        End Class

        ''' <summary>
        ''' A receipt header with its address blocks, payment terms, texts and totals. It also takes
        ''' positions over from other receipts and keeps their carried quantities and states in
        ''' tbl_td_receipt_state up to date. pus_calculate derives the totals, puos_save and
        ''' puos_delete persist the header together with its state row, and the takeover and state
        ''' routines update the source positions and their receipts.
        ''' </summary>
        Public Class cls_receipt
            Inherits cls_functions
            Implements IObserver

            Implements IReceipt

            ''' <summary>
            ''' Set to "receipt" by the constructor. pus_state and puos_delete use it for the
            ''' statetype column of the receipt's state row.
            ''' </summary>
            Public default_statetype As String
            Public autonumber As Boolean

            Private _property As String
            Private _id As System.Guid
            ''' <summary>
            ''' Every setter of this class passes the old field, the new value and a property name
            ''' to prs_Property_Changed.
            ''' </summary>
            Public Property id() As System.Guid
                Get
                    Return _id
                End Get
                Set(ByVal value As System.Guid)
                    ' Keeps the embedded state object's Id equal to the receipt id.
                    prs_Property_Changed(_id, value, Reflection.MethodBase.GetCurrentMethod.Name)
                    _cls_state.Id = value
                End Set
            End Property
            Private _id_client As System.Guid
            Public Property id_client() As System.Guid
                Get
                    Return _id_client
                End Get
                Set(ByVal value As System.Guid)
                    ' Inside a property setter, GetCurrentMethod.Name returns the accessor name
                    ' "set_id_client", not "id_client". Setters such as title pass the bare name
                    ' as a literal instead.
                    prs_Property_Changed(_id_client, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property
            Private _id_location As System.Guid
            Public Property id_location() As System.Guid
                Get
                    Return _id_location
                End Get
                Set(ByVal value As System.Guid)
                    prs_Property_Changed(_id_location, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property
            Private _id_branch As System.Guid
            Public Property id_branch() As System.Guid
                Get
                    Return _id_branch
                End Get
                Set(ByVal value As System.Guid)
                    prs_Property_Changed(_id_branch, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property
            Private _id_address As System.Guid
            Public Property id_address() As System.Guid
                Get
                    Return _id_address
                End Get
                Set(ByVal value As System.Guid)
                    prs_Property_Changed(_id_address, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property

            ''' <summary>
            ''' For a new receipt saved with autonumber True, puos_save overwrites this with the
            ''' number it draws, so a value set beforehand is replaced.
            ''' </summary>
            Private _receipt_number As String
            Public Property receipt_number() As String
                Get
                    Return _receipt_number
                End Get
                Set(ByVal value As String)
                    prs_Property_Changed(_receipt_number, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property
            Private _receipt_date As Date
            ''' <summary>
            ''' The date decides which number range row applies when puos_save draws a number.
            ''' pus_InsertReceiptTitle also prints it in the title line of receipts taken over from
            ''' this one.
            ''' </summary>
            Public Property receipt_date() As Date
                Get
                    Return _receipt_date
                End Get
                Set(ByVal value As Date)
                    prs_Property_Changed(_receipt_date, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property
            Private _order_number As String
            Public Property order_number() As String
                Get
                    Return _order_number
                End Get
                Set(ByVal value As String)
                    prs_Property_Changed(_order_number, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property
            Private _order_date As Nullable(Of Date)
            ''' <summary>
            ''' Nullable, so a receipt can be stored without an order date. The other Date fields,
            ''' such as receipt_date, always hold a value.
            ''' </summary>
            Public Property order_date() As Nullable(Of Date)
                Get
                    Return _order_date
                End Get
                Set(ByVal value As Nullable(Of Date))
                    prs_Property_Changed(_order_date, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property

            Private _customer_number As String
            ''' <summary>
            ''' Stored as text, with no link to the address fields.
            ''' </summary>
            Public Property customer_number() As String
                Get
                    Return _customer_number
                End Get
                Set(ByVal value As String)
                    prs_Property_Changed(_customer_number, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property

            ' Domicile
            Private _salutation As String
            Public Property salutation() As String
                Get
                    Return _salutation
                End Get
                Set(ByVal value As String)
                    prs_Property_Changed(_salutation, value, Reflection.MethodBase.GetCurrentMethod.Name)
                    ' Each domicile field that appears in the address block rebuilds _address as
                    ' soon as it is set. title, firstname and contact_person are not part of the
                    ' block and do not rebuild it.
                    ps_address()
                End Set
            End Property
            Private _title As String
            ''' <summary>
            ''' Not part of the address block, so setting it leaves _address as it was.
            ''' </summary>
            Public Property title() As String
                Get
                    Return _title
                End Get
                Set(value As String)
                    prs_Property_Changed(_title, value, "title")
                End Set

            End Property
            Private _firstname As String
            Public Property firstname() As String
                Get
                    Return _firstname
                End Get
                Set(ByVal value As String)
                    prs_Property_Changed(_firstname, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property
            Private _name As String
            Public Property name() As String
                Get
                    Return _name
                End Get
                Set(ByVal value As String)
                    prs_Property_Changed(_name, value, Reflection.MethodBase.GetCurrentMethod.Name)
                    ps_address()
                End Set
            End Property
            Private _name2 As String
            Public Property name2() As String
                Get
                    Return _name2
                End Get
                Set(ByVal value As String)
                    prs_Property_Changed(_name2, value, Reflection.MethodBase.GetCurrentMethod.Name)
                    ps_address()
                End Set
            End Property
            Private _additional As String
            Public Property additional() As String
                Get
                    Return _additional
                End Get
                Set(ByVal value As String)
                    prs_Property_Changed(_additional, value, Reflection.MethodBase.GetCurrentMethod.Name)
                    ps_address()
                End Set
            End Property

            Private _contact_person As String
            Public Property contact_person() As String
                Get
                    Return _contact_person
                End Get
                Set(value As String)
                    prs_Property_Changed(_contact_person, value, "contact_person")
                End Set
            End Property
            Private _street As String
            Public Property street() As String
                Get
                    Return _street
                End Get
                Set(ByVal value As String)
                    prs_Property_Changed(_street, value, Reflection.MethodBase.GetCurrentMethod.Name)
                    ps_address()
                End Set
            End Property
            Private _postcode As String
            Public Property postcode() As String
                Get
                    Return _postcode
                End Get
                Set(ByVal value As String)
                    prs_Property_Changed(_postcode, value, Reflection.MethodBase.GetCurrentMethod.Name)
                    ps_address()
                End Set
            End Property
            Private _town As String
            Public Property town() As String
                Get
                    Return _town
                End Get
                Set(ByVal value As String)
                    prs_Property_Changed(_town, value, Reflection.MethodBase.GetCurrentMethod.Name)
                    ps_address()
                End Set
            End Property
            ''' <summary>
            ''' Like letter_salutation and the second letter salutation, the post office box fields
            ''' are not part of the address block and do not trigger ps_address.
            ''' </summary>
            Private _post_office_box As String
            Public Property post_office_box() As String
                Get
                    Return _post_office_box
                End Get
                Set(ByVal value As String)
                    prs_Property_Changed(_post_office_box, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property
            Private _post_office_box_postcode As String
            ''' <summary>
            ''' Stored only. ps_address does not print post office box lines.
            ''' </summary>
            Public Property post_office_box_postcode() As String
                Get
                    Return _post_office_box_postcode
                End Get
                Set(ByVal value As String)
                    prs_Property_Changed(_post_office_box_postcode, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property
            Private _country As String
            Public Property country() As String
                Get
                    Return _country
                End Get
                Set(ByVal value As String)
                    prs_Property_Changed(_country, value, Reflection.MethodBase.GetCurrentMethod.Name)
                    ps_address()
                End Set
            End Property
            Private _letter_salutation As String
            ''' <summary>
            ''' Letter salutations are kept apart from the address block and do not rebuild
            ''' _address.
            ''' </summary>
            Public Property letter_salutation() As String
                Get
                    Return _letter_salutation
                End Get
                Set(ByVal value As String)
                    prs_Property_Changed(_letter_salutation, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property
            Private _letter_salutation2 As String
            Public Property letter_salutation2() As String
                Get
                    Return _letter_salutation2
                End Get
                Set(ByVal value As String)
                    prs_Property_Changed(_letter_salutation2, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property


            Private _terms_of_payment As String
            Public Property terms_of_payment() As String
                Get
                    Return _terms_of_payment
                End Get
                Set(ByVal value As String)
                    prs_Property_Changed(_terms_of_payment, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property

            Private _cash_day_1 As Integer
            Public Property cash_day_1() As Integer
                Get
                    Return _cash_day_1
                End Get
                Set(ByVal value As Integer)
                    prs_Property_Changed(_cash_day_1, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property
            Private _cash_discount_1 As Decimal
            Public Property cash_discount_1() As Decimal
                Get
                    Return _cash_discount_1
                End Get
                Set(ByVal value As Decimal)
                    prs_Property_Changed(_cash_discount_1, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property
            Private _cash_day_2 As Integer
            Public Property cash_day_2() As Integer
                Get
                    Return _cash_day_2
                End Get
                Set(ByVal value As Integer)
                    prs_Property_Changed(_cash_day_2, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property
            Private _cash_discount_2 As Decimal
            Public Property cash_discount_2() As Decimal
                Get
                    Return _cash_discount_2
                End Get
                Set(ByVal value As Decimal)
                    prs_Property_Changed(_cash_discount_2, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property
            Private _net_days As Integer
            Public Property net_days() As Integer
                Get
                    Return _net_days
                End Get
                Set(ByVal value As Integer)
                    prs_Property_Changed(_net_days, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property
            Private _debit As Boolean
            Public Property debit() As Boolean
                Get
                    Return _debit
                End Get
                Set(ByVal value As Boolean)
                    prs_Property_Changed(_debit, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property
            Private _terms_of_delivery As String
            Public Property terms_of_delivery() As String
                Get
                    Return _terms_of_delivery
                End Get
                Set(ByVal value As String)
                    prs_Property_Changed(_terms_of_delivery, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property

            ' Delivery Address
            Private _delivery_salutation As String
            Public Property delivery_salutation() As String
                Get
                    Return _delivery_salutation
                End Get
                Set(ByVal value As String)
                    prs_Property_Changed(_delivery_salutation, value, Reflection.MethodBase.GetCurrentMethod.Name)
                    ' Delivery fields that appear in the block rebuild _address_delivery.
                    ' delivery_title, delivery_firstname and delivery_contact_person do not.
                    ps_address_delivery()
                End Set
            End Property
            Private _delivery_title As String
            Public Property delivery_title() As String
                Get
                    Return _delivery_title
                End Get
                Set(value As String)
                    prs_Property_Changed(_delivery_title, value, "delivery_title")

                End Set
            End Property
            Private _delivery_firstname As String
            Public Property delivery_firstname() As String
                Get
                    Return _delivery_firstname
                End Get
                Set(ByVal value As String)
                    prs_Property_Changed(_delivery_firstname, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property
            Private _delivery_name As String
            Public Property delivery_name() As String
                Get
                    Return _delivery_name
                End Get
                Set(ByVal value As String)
                    prs_Property_Changed(_delivery_name, value, Reflection.MethodBase.GetCurrentMethod.Name)
                    ps_address_delivery()
                End Set
            End Property
            Private _delivery_name2 As String
            Public Property delivery_name2() As String
                Get
                    Return _delivery_name2
                End Get
                Set(ByVal value As String)
                    prs_Property_Changed(_delivery_name2, value, Reflection.MethodBase.GetCurrentMethod.Name)
                    ps_address_delivery()
                End Set
            End Property
            Private _delivery_additional As String
            Public Property delivery_additional() As String
                Get
                    Return _delivery_additional
                End Get
                Set(ByVal value As String)
                    prs_Property_Changed(_delivery_additional, value, Reflection.MethodBase.GetCurrentMethod.Name)
                    ps_address_delivery()
                End Set
            End Property
            Private _delivery_contact_person As String
            Public Property delivery_contact_person() As String
                Get
                    Return _delivery_contact_person
                End Get
                Set(value As String)
                    prs_Property_Changed(_delivery_contact_person, value, "delivery_contact_person")
                End Set
            End Property
            Private _delivery_street As String
            Public Property delivery_street() As String
                Get
                    Return _delivery_street
                End Get
                Set(ByVal value As String)
                    prs_Property_Changed(_delivery_street, value, Reflection.MethodBase.GetCurrentMethod.Name)
                    ps_address_delivery()
                End Set
            End Property
            Private _delivery_postcode As String
            Public Property delivery_postcode() As String
                Get
                    Return _delivery_postcode
                End Get
                Set(ByVal value As String)
                    prs_Property_Changed(_delivery_postcode, value, Reflection.MethodBase.GetCurrentMethod.Name)
                    ps_address_delivery()
                End Set
            End Property
            Private _delivery_town As String
            Public Property delivery_town() As String
                Get
                    Return _delivery_town
                End Get
                Set(ByVal value As String)
                    prs_Property_Changed(_delivery_town, value, Reflection.MethodBase.GetCurrentMethod.Name)
                    ps_address_delivery()
                End Set
            End Property
            Private _delivery_post_office_box As String
            ''' <summary>
            ''' The delivery post office box fields do not take part in ps_address_delivery.
            ''' </summary>
            Public Property delivery_post_office_box() As String
                Get
                    Return _delivery_post_office_box
                End Get
                Set(ByVal value As String)
                    prs_Property_Changed(_delivery_post_office_box, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property
            Private _delivery_post_office_box_postcode As String
            Public Property delivery_post_office_box_postcode() As String
                Get
                    Return _delivery_post_office_box_postcode
                End Get
                Set(ByVal value As String)
                    prs_Property_Changed(_delivery_post_office_box_postcode, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property
            Private _delivery_country As String
            Public Property delivery_country() As String
                Get
                    Return _delivery_country
                End Get
                Set(ByVal value As String)
                    prs_Property_Changed(_delivery_country, value, Reflection.MethodBase.GetCurrentMethod.Name)
                    ps_address_delivery()
                End Set
            End Property
            Private _delivery_letter_salutation As String
            ''' <summary>
            ''' Not part of the delivery address block, so setting it does not rebuild
            ''' _address_delivery.
            ''' </summary>
            Public Property delivery_letter_salutation() As String
                Get
                    Return _delivery_letter_salutation
                End Get
                Set(ByVal value As String)
                    prs_Property_Changed(_delivery_letter_salutation, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property

            ' Invoice Address
            Private _invoice_salutation As String
            Public Property invoice_salutation() As String
                Get
                    Return _invoice_salutation
                End Get
                Set(ByVal value As String)
                    prs_Property_Changed(_invoice_salutation, value, Reflection.MethodBase.GetCurrentMethod.Name)
                    ' Invoice fields that appear in the block rebuild _address_invoice.
                    ' invoice_title, invoice_firstname, contact person, post office box and tax
                    ' fields do not.
                    ps_address_invoice()
                End Set
            End Property
            Private _invoice_title As String
            Public Property invoice_title() As String
                Get
                    Return _invoice_title
                End Get
                Set(value As String)
                    prs_Property_Changed(_invoice_title, value, "invoice_title")
                End Set
            End Property
            Private _invoice_firstname As String
            Public Property invoice_firstname() As String
                Get
                    Return _invoice_firstname
                End Get
                Set(ByVal value As String)
                    prs_Property_Changed(_invoice_firstname, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property
            Private _invoice_name As String
            Public Property invoice_name() As String
                Get
                    Return _invoice_name
                End Get
                Set(ByVal value As String)
                    prs_Property_Changed(_invoice_name, value, Reflection.MethodBase.GetCurrentMethod.Name)
                    ps_address_invoice()
                End Set
            End Property
            Private _invoice_name2 As String
            Public Property invoice_name2() As String
                Get
                    Return _invoice_name2
                End Get
                Set(ByVal value As String)
                    prs_Property_Changed(_invoice_name2, value, Reflection.MethodBase.GetCurrentMethod.Name)
                    ps_address_invoice()
                End Set
            End Property
            Private _invoice_additional As String
            Public Property invoice_additional() As String
                Get
                    Return _invoice_additional
                End Get
                Set(ByVal value As String)
                    prs_Property_Changed(_invoice_additional, value, Reflection.MethodBase.GetCurrentMethod.Name)
                    ps_address_invoice()
                End Set
            End Property
            Private _invoice_contact_person As String
            Public Property invoice_contact_person() As String
                Get
                    Return _invoice_contact_person
                End Get
                Set(value As String)
                    prs_Property_Changed(_invoice_contact_person, value, "invoice_contact_person")
                End Set
            End Property
            Private _invoice_street As String
            Public Property invoice_street() As String
                Get
                    Return _invoice_street
                End Get
                Set(ByVal value As String)
                    prs_Property_Changed(_invoice_street, value, Reflection.MethodBase.GetCurrentMethod.Name)
                    ps_address_invoice()
                End Set
            End Property
            Private _invoice_postcode As String
            Public Property invoice_postcode() As String
                Get
                    Return _invoice_postcode
                End Get
                Set(ByVal value As String)
                    prs_Property_Changed(_invoice_postcode, value, Reflection.MethodBase.GetCurrentMethod.Name)
                    ps_address_invoice()
                End Set
            End Property
            Private _invoice_town As String
            Public Property invoice_town() As String
                Get
                    Return _invoice_town
                End Get
                Set(ByVal value As String)
                    prs_Property_Changed(_invoice_town, value, Reflection.MethodBase.GetCurrentMethod.Name)
                    ps_address_invoice()
                End Set
            End Property
            Private _invoice_post_office_box_postcode As String
            Public Property invoice_post_office_box_postcode() As String
                Get
                    Return _invoice_post_office_box_postcode
                End Get
                Set(value As String)
                    prs_Property_Changed(_invoice_post_office_box_postcode, value, "invoice_post_office_box_postcode")
                End Set
            End Property
            Private _invoice_post_office_box As String
            Public Property invoice_post_office_box() As String
                Get
                    Return _invoice_post_office_box
                End Get
                Set(value As String)
                    prs_Property_Changed(_invoice_post_office_box, value, "invoice_post_office_box")
                End Set
            End Property
            Private _invoice_country As String
            Public Property invoice_country() As String
                Get
                    Return _invoice_country
                End Get
                Set(ByVal value As String)
                    prs_Property_Changed(_invoice_country, value, Reflection.MethodBase.GetCurrentMethod.Name)
                    ps_address_invoice()
                End Set
            End Property
            Private _invoice_tax_id As String
            ''' <summary>
            ''' The tax identifiers of the invoice address are stored apart from tax_id and
            ''' tax_number further down. Nothing in this class derives one from the other.
            ''' </summary>
            Public Property invoice_tax_id() As String
                Get
                    Return _invoice_tax_id
                End Get
                Set(value As String)
                    prs_Property_Changed(_invoice_tax_id, value, "invoice_tax_id")
                End Set
            End Property
            Private _invoice_tax_number As String
            Public Property invoice_tax_number() As String
                Get
                    Return _invoice_tax_number
                End Get
                Set(value As String)
                    prs_Property_Changed(_invoice_tax_number, value, "invoice_tax_number")
                End Set
            End Property
            Private _invoice_vat_percent As Decimal
            ''' <summary>
            ''' Separate from vat_percent. pus_calculate reads only _vat_percent, so this value does
            ''' not affect the VAT it computes.
            ''' </summary>
            Public Property invoice_vat_percent() As Decimal
                Get
                    Return _invoice_vat_percent
                End Get
                Set(value As Decimal)
                    prs_Property_Changed(_invoice_vat_percent, value, "invoice_vat_percent")
                End Set
            End Property


            Private _invoice_letter_salutation As String
            Public Property invoice_letter_salutation() As String
                Get
                    Return _invoice_letter_salutation
                End Get
                Set(ByVal value As String)
                    prs_Property_Changed(_invoice_letter_salutation, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property

            Private _invoice_terms As String

            Private _advisor As String
            Public Property advisor() As String
                Get
                    Return _advisor
                End Get
                Set(ByVal value As String)
                    prs_Property_Changed(_advisor, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property
            Private _processor As String
            Public Property processor() As String
                Get
                    Return _processor
                End Get
                Set(ByVal value As String)
                    prs_Property_Changed(_processor, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property

            Private _starttext As String
            ''' <summary>
            ''' Setting starttext directly leaves RTF_starttext untouched, so the plain text and the
            ''' RTF can differ until RTF_starttext is set again.
            ''' </summary>
            Public Property starttext() As String
                Get
                    Return _starttext
                End Get
                Set(value As String)
                    prs_Property_Changed(_starttext, value, "starttext")
                End Set
            End Property

            Private _endtext As String
            Public Property endtext() As String
                Get
                    Return _endtext
                End Get
                Set(value As String)
                    prs_Property_Changed(_endtext, value, "endtext")
                End Set
            End Property
            Private _memo As String
            Public Property memo() As String
                Get
                    Return _memo
                End Get
                Set(value As String)
                    prs_Property_Changed(_memo, value, "memo")
                End Set
            End Property
            Private _starttext_break As Boolean
            Public Property starttext_break() As Boolean
                Get
                    Return _starttext_break
                End Get
                Set(value As Boolean)
                    prs_Property_Changed(_starttext_break, value, "starttext_break")
                End Set
            End Property
            Private _endtext_break As Boolean
            Public Property endtext_break() As Boolean
                Get
                    Return _endtext_break
                End Get
                Set(value As Boolean)
                    prs_Property_Changed(_endtext_break, value, "endtext_break")
                End Set
            End Property

            Private _tax_id As String
            Public Property tax_id() As String
                Get
                    Return _tax_id
                End Get
                Set(ByVal value As String)
                    prs_Property_Changed(_tax_id, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property
            Private _tax_number As String
            Public Property tax_number() As String
                Get
                    Return _tax_number
                End Get
                Set(ByVal value As String)
                    prs_Property_Changed(_tax_number, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property
            Private _total_amount As Decimal
            ''' <summary>
            ''' Setting the total does not recalculate. The next discount or VAT change, or a direct
            ''' call to pus_calculate, derives net, VAT and gross from it.
            ''' </summary>
            Public Property total_amount() As Decimal
                Get
                    Return _total_amount
                End Get
                Set(ByVal value As Decimal)
                    prs_Property_Changed(_total_amount, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property
            Private _discount_type As String
            ''' <summary>
            ''' pus_calculate recognises only "percent" and "amount", compared with =. Any other
            ''' value, including a different spelling, clears the discount.
            ''' </summary>
            Public Property discount_type() As String
                Get
                    Return _discount_type
                End Get
                Set(ByVal value As String)
                    prs_Property_Changed(_discount_type, value, Reflection.MethodBase.GetCurrentMethod.Name)
                    ' The discount and VAT setters recalculate without a position list, so the
                    ' stored total is reused.
                    Call pus_calculate()
                End Set
            End Property
            Private _discount_amount As Decimal
            ''' <summary>
            ''' In "percent" mode the value set here is replaced at once, because the pus_calculate
            ''' call below derives the amount from the total and the percent.
            ''' </summary>
            Public Property discount_amount() As Decimal
                Get
                    Return _discount_amount
                End Get
                Set(ByVal value As Decimal)
                    prs_Property_Changed(_discount_amount, value, Reflection.MethodBase.GetCurrentMethod.Name)
                    Call pus_calculate()
                End Set
            End Property
            ''' <summary>
            ''' This property holds discount in percent!
            ''' </summary>
            ''' <remarks></remarks>
            Private _discount_percent As Decimal
            ''' <summary>
            ''' In "amount" mode the value set here is replaced at once by the percent derived from
            ''' the amount and the total.
            ''' </summary>
            Public Property discount_percent() As Decimal
                Get
                    Return _discount_percent
                End Get
                Set(ByVal value As Decimal)
                    prs_Property_Changed(_discount_percent, value, Reflection.MethodBase.GetCurrentMethod.Name)
                    Call pus_calculate()
                End Set
            End Property
            Private _net_amount As Decimal
            ''' <summary>
            ''' Written by pus_calculate through its field. A value set here is overwritten by the
            ''' next calculation.
            ''' </summary>
            Public Property net_amount() As Decimal
                Get
                    Return _net_amount
                End Get
                Set(ByVal value As Decimal)
                    prs_Property_Changed(_net_amount, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property

            Private _vat_percent As Decimal
            ''' <summary>
            ''' The rate enters the calculation right away: net 180 at 19 gives VAT 34.2 and gross
            ''' 214.2, and setting 7 instead gives VAT 12.6 and gross 192.6.
            ''' </summary>
            Public Property vat_percent() As Decimal
                Get
                    Return _vat_percent
                End Get
                Set(ByVal value As Decimal)
                    prs_Property_Changed(_vat_percent, value, Reflection.MethodBase.GetCurrentMethod.Name)
                    Call pus_calculate()
                End Set
            End Property
            Private _gross_amount As Decimal
            Public Property gross_amount() As Decimal
                Get
                    Return _gross_amount
                End Get
                Set(ByVal value As Decimal)
                    prs_Property_Changed(_gross_amount, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property
            Private _currency As String
            Public Property currency() As String
                Get
                    Return _currency
                End Get
                Set(ByVal value As String)
                    prs_Property_Changed(_currency, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property
            Private _language As String
            Public Property language() As String
                Get
                    Return _language
                End Get
                Set(ByVal value As String)
                    prs_Property_Changed(_language, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property
            Private _customer_approval As Boolean
            Public Property customer_approval() As Boolean
                Get
                    Return _customer_approval
                End Get
                Set(ByVal value As Boolean)
                    prs_Property_Changed(_customer_approval, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property

            ' fax and telefon 
            Private _fax As String
            Public Property fax() As String
                Get
                    Return _fax
                End Get

                Set(ByVal value As String)
                    prs_Property_Changed(_fax, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property
            Private _telephone As String
            Public Property telephone() As String
                Get
                    Return _telephone
                End Get
                Set(ByVal value As String)
                    prs_Property_Changed(_telephone, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property
            Private _email As String
            Public Property email() As String
                Get
                    Return _email
                End Get
                Set(ByVal value As String)
                    prs_Property_Changed(_email, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property
            Private _additional_signature As String
            Public Property additional_signature() As String
                Get
                    Return _additional_signature
                End Get

                Set(ByVal value As String)
                    prs_Property_Changed(_additional_signature, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property
            Private _delivery_fax As String
            Public Property delivery_fax() As String
                Get
                    Return _delivery_fax
                End Get
                Set(ByVal value As String)
                    prs_Property_Changed(_delivery_fax, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property
            Private _delivery_email As String
            Public Property delivery_email() As String
                Get
                    Return _delivery_email
                End Get
                Set(ByVal value As String)
                    prs_Property_Changed(_delivery_email, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property
            Private _invoice_fax As String
            Public Property invoice_fax() As String
                Get
                    Return _invoice_fax
                End Get

                Set(ByVal value As String)
                    prs_Property_Changed(_invoice_fax, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property
            Private _invoice_email As String
            Public Property invoice_email() As String
                Get
                    Return _invoice_email
                End Get
                Set(ByVal value As String)
                    prs_Property_Changed(_invoice_email, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property
            Private _technical_contactperson As String
            Public Property technical_contactperson() As String
                Get
                    Return _technical_contactperson
                End Get

                Set(ByVal value As String)
                    prs_Property_Changed(_technical_contactperson, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property
            Private _technical_contactperson_telephone As String
            Public Property technical_contactperson_telephone() As String
                Get
                    Return _technical_contactperson_telephone
                End Get

                Set(ByVal value As String)
                    prs_Property_Changed(_technical_contactperson_telephone, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property

            Private _receipt_type As String
            ''' <summary>
            ''' Held as a string, while cls_form.Receipt_type and receipt_type_int are integers.
            ''' This class does not convert between them.
            ''' </summary>
            Public Property receipt_type() As String
                Get
                    Return _receipt_type
                End Get
                Set(ByVal value As String)
                    prs_Property_Changed(_receipt_type, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property

            Private _inquiry_order_date As Nullable(Of Date)
            Public Property inquiry_order_date() As Nullable(Of Date)
                Get
                    Return _inquiry_order_date
                End Get
                Set(ByVal value As Nullable(Of Date))
                    prs_Property_Changed(_inquiry_order_date, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property
            Private _inquiry_order_number As String
            Public Property inquiry_order_number() As String
                Get
                    Return _inquiry_order_number
                End Get
                Set(ByVal value As String)
                    prs_Property_Changed(_inquiry_order_number, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property
            Private _delivery_time As String
            Public Property delivery_time() As String
                Get
                    Return _delivery_time
                End Get
                Set(ByVal value As String)
                    prs_Property_Changed(_delivery_time, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property
            Private _delivery_date As Nullable(Of Date)
            Public Property delivery_date() As Nullable(Of Date)
                Get
                    Return _delivery_date
                End Get
                Set(ByVal value As Nullable(Of Date))
                    prs_Property_Changed(_delivery_date, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property


            Private _RTF_starttext As String
            Public Property RTF_starttext() As String
                Get
                    Return _RTF_starttext
                End Get
                Set(ByVal value As String)
                    ' The RTF is stored and its plain text is written straight to _starttext,
                    ' bypassing the starttext setter. Nothing stores "" as the RTF and Nothing as
                    ' the plain text.
                    If value IsNot Nothing Then
                        prs_Property_Changed(_RTF_starttext, value, "RTF_starttext")
                        _starttext = prf_ConvertRtfToText(value)
                    Else
                        prs_Property_Changed(_RTF_starttext, "", "RTF_starttext")
                        _starttext = Nothing
                    End If
                End Set
            End Property
            Private _RTF_endtext As String
            Public Property RTF_endtext() As String
                Get
                    Return _RTF_endtext
                End Get
                Set(value As String)
                    ' Same handling as RTF_starttext, for the end text.
                    If value IsNot Nothing Then
                        prs_Property_Changed(_RTF_endtext, value, "RTF_endtext")
                        _endtext = prf_ConvertRtfToText(value)
                    Else
                        prs_Property_Changed(_RTF_endtext, "", "RTF_endtext")
                        _endtext = Nothing
                    End If

                End Set
            End Property
            Private _rtf_memo As String
            Public Property rtf_memo() As String
                Get
                    Return _rtf_memo
                End Get
                Set(value As String)
                    ' Same handling as RTF_starttext, for the memo.
                    If value IsNot Nothing Then
                        prs_Property_Changed(_rtf_memo, value, "rtf_memo")
                        _memo = prf_ConvertRtfToText(value)
                    Else
                        prs_Property_Changed(_rtf_memo, "", "rtf_memo")
                        _memo = Nothing
                    End If

                End Set
            End Property
            Private _print_sum As Boolean
            Public Property print_sum() As Boolean
                Get
                    Return _print_sum
                End Get
                Set(ByVal value As Boolean)
                    prs_Property_Changed(_print_sum, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property

            Private _decimal_places As Integer
            ''' <summary>
            ''' pf_round reads this whenever it is called without a place count, and the Integer
            ''' default of 0 rounds to whole numbers. pus_takeover copies this value to every
            ''' position it creates.
            ''' </summary>
            Public Property decimal_places() As Integer
                Get
                    Return _decimal_places
                End Get
                Set(ByVal value As Integer)
                    prs_Property_Changed(_decimal_places, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property

            ' Addons
            Private _vat_amount As Decimal
            ''' <summary>
            ''' Written by pus_calculate without rounding. For example, net 33.33 at 19 percent
            ''' stores 6.3327, while the gross goes through pf_round and becomes 39.66.
            ''' </summary>
            Public Property vat_amount() As Decimal
                Get
                    Return _vat_amount
                End Get
                Set(ByVal value As Decimal)
                    prs_Property_Changed(_vat_amount, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property

            Private _valid_from As Nullable(Of Date)
            Public Property valid_from() As Nullable(Of Date)
                Get
                    Return _valid_from
                End Get
                Set(value As Nullable(Of Date))
                    prs_Property_Changed(_valid_from, value, "valid_from")
                End Set
            End Property
            Private _valid_to As Nullable(Of Date)
            Public Property valid_to() As Nullable(Of Date)
                Get
                    Return _valid_to
                End Get
                Set(ByVal value As Nullable(Of Date))
                    prs_Property_Changed(_valid_to, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property
            Private _time_from As String
            Public Property time_from() As String
                Get
                    Return _time_from
                End Get
                Set(ByVal value As String)
                    prs_Property_Changed(_time_from, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property
            Private _time_to As String
            Public Property time_to() As String
                Get
                    Return _time_to
                End Get
                Set(ByVal value As String)
                    prs_Property_Changed(_time_to, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property
            Private _hour_time As Decimal
            Public Property hour_time() As Decimal
                Get
                    Return _hour_time
                End Get
                Set(ByVal value As Decimal)
                    prs_Property_Changed(_hour_time, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property
            Private _hour_break As Decimal
            Public Property hour_break() As Decimal
                Get
                    Return _hour_break
                End Get
                Set(ByVal value As Decimal)
                    prs_Property_Changed(_hour_break, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property
            Private _hour_without_calculation As Decimal
            Public Property hour_without_calculation() As Decimal
                Get
                    Return _hour_without_calculation
                End Get
                Set(ByVal value As Decimal)
                    prs_Property_Changed(_hour_without_calculation, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property
            Private _hour_summary As Decimal
            Public Property hour_summary() As Decimal
                Get
                    Return _hour_summary
                End Get
                Set(ByVal value As Decimal)
                    prs_Property_Changed(_hour_summary, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property
            Private _work_successful As Boolean
            Public Property work_successful() As Boolean
                Get
                    Return _work_successful
                End Get
                Set(ByVal value As Boolean)
                    prs_Property_Changed(_work_successful, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property
            Private _work_without_success As Boolean
            Public Property work_without_success() As Boolean
                Get
                    Return _work_without_success
                End Get
                Set(ByVal value As Boolean)
                    prs_Property_Changed(_work_without_success, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property
            Private _print_technical_data As Boolean
            Public Property print_technical_data() As Boolean
                Get
                    Return _print_technical_data
                End Get
                Set(ByVal value As Boolean)
                    prs_Property_Changed(_print_technical_data, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property
            Private _initials As String
            Public Property initials() As String
                Get
                    Return _initials
                End Get
                Set(ByVal value As String)
                    prs_Property_Changed(_initials, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property
            Private _cost_location As String
            Public Property cost_location() As String
                Get
                    Return _cost_location
                End Get
                Set(ByVal value As String)
                    prs_Property_Changed(_cost_location, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property
            Private _delivery_date_text As String
            Public Property delivery_date_text() As String
                Get
                    Return _delivery_date_text
                End Get
                Set(ByVal value As String)
                    prs_Property_Changed(_delivery_date_text, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property
            Private _delivery_condition As String
            Public Property delivery_condition() As String
                Get
                    Return _delivery_condition
                End Get
                Set(ByVal value As String)
                    prs_Property_Changed(_delivery_condition, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property


            Private _company As String
            Public Property company() As String
                Get
                    Return _company
                End Get
                Set(ByVal value As String)
                    prs_Property_Changed(_company, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property

            Private _completed As Boolean
            Public Property completed() As Boolean
                Get
                    Return _completed
                End Get
                Set(ByVal value As Boolean)
                    prs_Property_Changed(_completed, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property

            Private _testprotocol As Boolean
            Public Property testprotocol() As Boolean
                Get
                    Return _testprotocol
                End Get
                Set(ByVal value As Boolean)
                    prs_Property_Changed(_testprotocol, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property

            ''' <summary>
            ''' Cached text of the three address blocks. Each cache is rebuilt by its ps_address
            ''' routine whenever one of its printed fields is set. Only _address is returned,
            ''' through puf_address.
            ''' </summary>
            Private _address As String
            Private _address_delivery As String
            Private _address_invoice As String


            ''' <summary>
            ''' Starts as True. Print_long_text here and print_additional_text on cls_position start
            ''' at the Boolean default False.
            ''' </summary>
            Private _print_additional_text As Boolean = True
            Public Property Print_additional_text() As Boolean
                Get
                    Return _print_additional_text
                End Get
                Set(ByVal value As Boolean)
                    prs_Property_Changed(_print_additional_text, value, "Print_additional_text")
                End Set
            End Property

            Private _print_long_text As Boolean
            Public Property Print_long_text() As Boolean
                Get
                    Return _print_long_text
                End Get
                Set(ByVal value As Boolean)
                    prs_Property_Changed(_print_long_text, value, "Print_long_text")
                End Set
            End Property

            Private _contract_increase As Boolean

            Public Property Contract_increase() As Boolean


                Get
                    Return _contract_increase
                End Get
                Set(ByVal value As Boolean)
                    prs_Property_Changed(_contract_increase, value, "Contract_increase")
                End Set
            End Property

            Private _claim As Boolean
            ''' <summary>
            ''' The claim fields are stored together with the receipt. Nothing in this class
            ''' computes with them.
            ''' </summary>
            Public Property Claim() As Boolean
                Get
                    Return _claim
                End Get
                Set(ByVal value As Boolean)
                    prs_Property_Changed(_claim, value, "Claim")
                End Set

            End Property
            Private _claim_type As Integer
            Public Property Claim_type() As Integer
                Get
                    Return _claim_type
                End Get
                Set(ByVal value As Integer)
                    prs_Property_Changed(_claim_type, value, "Claim_type")
                End Set

            End Property
            Private _claim_comment As String

            Public Property Claim_comment() As String
                Get
                    Return _claim_comment
                End Get
                Set(value As String)
                    ' Unlike the neighbouring setters, this one assigns the field directly,
                    ' without prs_Property_Changed.
                    _claim_comment = value
                End Set
            End Property

            Private _load As Boolean = Nothing

            ''' <summary>
            ''' Its Id follows the receipt id through the id setter. It is a separate object from
            ''' the state rows that pus_state writes.
            ''' </summary>
            Private _cls_state As cls_state

            Public receipt_type_int As Integer

            ''' <summary>
            ''' _cls_state has to exist before id is first assigned, because the id setter writes
            ''' through to it.
            ''' </summary>
            Public Sub New()
                ' The cls_functions constructor runs before any field of this class is initialised
                ' here.
                MyBase.New()
                _cls_state = New cls_state
                List_State = New List(Of cls_state)
                lst_receipt_addition = New List(Of cls_receipt_addition)
                ' "receipt" is the statetype of receipt rows in tbl_td_receipt_state.
                default_statetype = "receipt"
                isChanged = False
            End Sub

            Public List_State As List(Of cls_state)
            Public lst_receipt_addition As List(Of cls_receipt_addition)

            ''' <summary>
            ''' Rebuilds the block before returning it, so the text always matches the current
            ''' domicile fields. If ps_address fails, the result is an empty string rather than an
            ''' exception.
            ''' </summary>
            Public Function puf_address() As String
                Call ps_address()
                puf_address = _address
            End Function
            ''' <summary>
            ''' Builds the domicile block as one line per part that is set, each ending in vbCrLf.
            ''' The order is salutation, name, name2, additional, street, then postcode and town,
            ''' then country.
            ''' </summary>
            Private Sub ps_address()
                Try
                    ' Each rebuild starts from an empty string, so repeated setter calls never
                    ' append the block twice.
                    _address = ""
                    ' Both Nothing and an empty string are skipped here, so an unset part leaves
                    ' no blank line.
                    If _salutation IsNot Nothing AndAlso _salutation <> "" Then
                        _address &= _salutation & vbCrLf
                    End If

                    If _name IsNot Nothing AndAlso _name <> "" Then
                        _address &= _name & vbCrLf
                    End If

                    If _name2 IsNot Nothing AndAlso _name2 <> "" Then
                        _address &= _name2 & vbCrLf
                    End If

                    If _additional IsNot Nothing AndAlso _additional <> "" Then
                        _address &= _additional & vbCrLf
                    End If

                    If _street IsNot Nothing AndAlso _street <> "" Then
                        _address &= _street & vbCrLf
                    End If

                    ' Postcode and town share one line separated by a space, for example "10115
                    ' Berlin". Either one may also appear alone.
                    If _postcode IsNot Nothing Then
                        ' Only Nothing is tested in this part, so an empty postcode still starts
                        ' the line: "" with the town "Berlin" gives " Berlin". A postcode without
                        ' a town ends its line directly.
                        _address &= _postcode
                        If _town IsNot Nothing Then
                            _address += " " & _town & vbCrLf
                        Else
                            _address += vbCrLf

                        End If
                    Else
                        If _town IsNot Nothing Then
                            _address += _town & vbCrLf
                        End If
                    End If

                    ' The country line is left out for "DEUTSCHLAND" in any letter case, so only
                    ' other countries are printed.
                    If _country IsNot Nothing AndAlso _country.ToUpper <> "DEUTSCHLAND" Then
                        ' The country is compared in upper case, so "Deutschland" and
                        ' "deutschland" are both left out. An empty country string passes the test
                        ' and adds an empty line.
                        _address += _country & vbCrLf
                    End If

                Catch ex As Exception
                    ' Any error leaves an empty address instead of propagating; the delivery and
                    ' invoice variants rethrow.
                    _address = ""

                End Try
            End Sub

            ''' <summary>
            ''' Same layout and country rule as ps_address, for the delivery fields.
            ''' </summary>
            Private Sub ps_address_delivery()
                Try
                    _address_delivery = ""
                    If _delivery_salutation IsNot Nothing AndAlso _delivery_salutation IsNot "" Then
                        _address_delivery &= _delivery_salutation & vbCrLf
                    End If

                    If _delivery_name IsNot Nothing AndAlso _delivery_name IsNot "" Then
                        _address_delivery &= _delivery_name & vbCrLf
                    End If

                    If _delivery_name2 IsNot Nothing AndAlso _delivery_name2 IsNot "" Then
                        _address_delivery &= _delivery_name2 & vbCrLf
                    End If

                    If _delivery_additional IsNot Nothing AndAlso _delivery_additional IsNot "" Then
                        _address_delivery &= _delivery_additional & vbCrLf
                    End If

                    If _delivery_street IsNot Nothing AndAlso _delivery_street IsNot "" Then
                        _address_delivery &= _delivery_street & vbCrLf
                    End If

                    If _delivery_postcode IsNot Nothing Then
                        _address_delivery &= _delivery_postcode
                        If _delivery_town IsNot Nothing Then
                            _address_delivery += " " & _delivery_town & vbCrLf
                        Else
                            _address_delivery += vbCrLf

                        End If
                    Else
                        If _delivery_town IsNot Nothing Then
                            _address_delivery += _delivery_town & vbCrLf
                        End If
                    End If

                    If _delivery_country IsNot Nothing AndAlso _delivery_country.ToUpper <> "DEUTSCHLAND" Then
                        _address_delivery += _delivery_country & vbCrLf
                    End If

                Catch ex As Exception
                    Throw ex
                End Try
            End Sub

            ''' <summary>
            ''' Same layout and country rule as ps_address, for the invoice fields.
            ''' </summary>
            Private Sub ps_address_invoice()
                Try
                    _address_invoice = ""
                    If _invoice_salutation IsNot Nothing AndAlso _invoice_salutation IsNot "" Then
                        _address_invoice &= _invoice_salutation & vbCrLf
                    End If

                    If _invoice_name IsNot Nothing AndAlso _invoice_name IsNot "" Then
                        _address_invoice &= _invoice_name & vbCrLf
                    End If

                    If _invoice_name2 IsNot Nothing AndAlso _invoice_name2 IsNot "" Then
                        _address_invoice &= _invoice_name2 & vbCrLf
                    End If

                    If _invoice_additional IsNot Nothing AndAlso _invoice_additional IsNot "" Then
                        _address_invoice &= _invoice_additional & vbCrLf
                    End If


                    If _invoice_street IsNot Nothing AndAlso _invoice_street IsNot "" Then
                        _address_invoice &= _invoice_street & vbCrLf
                    End If

                    If _invoice_postcode IsNot Nothing AndAlso _invoice_postcode IsNot "" Then
                        _address_invoice &= _invoice_postcode
                        If _invoice_town IsNot Nothing AndAlso invoice_town IsNot "" Then
                            _address_invoice += " " & _invoice_town & vbCrLf
                        Else
                            _address_invoice += vbCrLf

                        End If
                    Else
                        If _invoice_town IsNot Nothing Then
                            _address_invoice += _invoice_town & vbCrLf
                        End If
                    End If

                    If _invoice_country IsNot Nothing AndAlso _invoice_country.ToUpper <> "DEUTSCHLAND" Then
                        _address_invoice += _invoice_country & vbCrLf
                    End If

                Catch ex As Exception
                    Throw ex
                End Try
            End Sub
            ''' <summary>
            ''' When a position list is passed, the total is rebuilt from the net line summaries of
            ''' positions whose position_type is exactly "Artikel". Title lines and other types add
            ''' nothing. Without a list the stored _total_amount is reused, and the discount and VAT
            ''' setters rely on that.
            ''' </summary>
            Public Overridable Sub pus_calculate(Optional ByVal lst_position As IEnumerable(Of cls_position) = Nothing)
                Try

                    ' The "Artikel" filter leaves title lines out of the total, even though
                    ' pus_InsertReceiptTitle gives them quantity 1.
                    If lst_position IsNot Nothing Then
                        Dim nettsumme As Decimal = 0
                        For Each item As cls_position In lst_position
                            If item.position_type = "Artikel" Then
                                ' The line net summary already includes the line discount and the
                                ' retooling, so the header discount below applies on top of the
                                ' line discounts.
                                nettsumme += item.retail_net_price_summary
                            End If
                        Next
                        _total_amount = nettsumme
                    End If

                    ' Example: total 200 with 10 percent gives a discount of 20 and a net of 180.
                    If _discount_type = "percent" Then
                        _discount_amount = ((_total_amount / 100) * _discount_percent)
                        _net_amount = _total_amount - _discount_amount
                    ElseIf _discount_type = "amount" Then
                        ' Amount mode derives the percent: total 200 and amount 30 give 100 / 200
                        ' * 30 = 15 percent. A zero total gives 0 percent.
                        If _total_amount <> 0 Then
                            _discount_percent = (100 / _total_amount) * _discount_amount
                        Else
                            _discount_percent = 0
                        End If
                        _net_amount = _total_amount - _discount_amount

                    Else
                        ' Any other discount type, including Nothing, clears both discount values.
                        _discount_percent = 0
                        _discount_amount = 0
                        _net_amount = _total_amount

                    End If

                    ' Net is rounded to 2 places before VAT is computed, so VAT is always based on
                    ' the rounded net.
                    _net_amount = pf_round(_net_amount, 2)

                    ' VAT example: net 180 at 19 percent gives 34.2 VAT and a gross of 214.2. A
                    ' zero rate or a zero net gives zero VAT.
                    If _vat_percent = 0 Then
                        _vat_amount = 0
                    Else
                        If _net_amount = 0 Then
                            _vat_amount = 0
                        Else

                            _vat_amount = _net_amount / 100 * _vat_percent


                        End If


                    End If

                    ' The gross goes through its property, while the other results are written
                    ' straight to their fields. vat_amount is stored as computed; the gross is
                    ' rounded to 2 places.
                    gross_amount = pf_round(_net_amount + _vat_amount, 2)


                Catch ex As Exception
                    Throw ex
                End Try
            End Sub
            ''' <summary>
            ''' Saves the receipt row keyed on id, then its state row. The optional autonumber
            ''' argument hides the public autonumber field, which is not read here.
            ''' </summary>
            Public Overridable Sub puos_save(ByVal cls_form As cls_forms, Optional ByVal autonumber As Boolean = True)
                Try

                    ' One key list is used for the receipt save below.
                    Dim lst_item_value As New List(Of ixledor.database.cls_item_value)

                    ' Set autonumber if flag is TRUE!
                    If isNew = True Then
                        If autonumber = True Then
                            ' A number is drawn only for a new receipt, and before the save, so
                            ' the stored row already carries it.
                            receipt_number = system_config.cls_autonumber.pusf_save_autonumber(system_config.pcls_credentials.id_client, system_config.pcls_credentials.id_location, cls_form.formname, Me.receipt_date, "tbl_sys_masterdata", True)
                        End If

                    End If

                    lst_item_value.Clear()
                    ' The receipt row is matched on id, so id must be set before saving. A new id
                    ' with isNew True produces a new row and a new state row.
                    lst_item_value.Add(New ixledor.database.cls_item_value With {.item = "id", .value = id})
                    ' The table name comes from the form, so the same class saves to whichever
                    ' receipt table the form is bound to.
                    Call ixledor.global.variables.cls_database_global.pus_save_class(Me, cls_form.tablename_receipt, , lst_item_value)

                    ''' update state!
                    Call pus_state(cls_form)

                    ' pus_state above writes only while isNew is True, so it has to stay ahead of
                    ' this call.
                    Call pus_AcceptChanges()


                Catch ex As Exception
                    Throw ex
                End Try
            End Sub
            ''' <summary>
            ''' Deletes the receipt together with its positions and its state row.
            ''' </summary>
            Public Overridable Sub puos_delete(cls_form As cls_forms)
                Try
                    Dim lst_item_value As New List(Of cls_item_value)
                    ' The receipt's positions are loaded in full, because the quantity each one
                    ' gives back is read from its stored row.
                    Dim lst_position As New List(Of cls_position)
                    lst_item_value.Clear()
                    ' Positions are found by their id_receipt in the form's position table.
                    lst_item_value.Add(New ixledor.database.cls_item_value With {.item = "id_receipt", .value = id})
                    ''' First get's the position to remove take over data
                    Call ixledor.global.variables.cls_database_global.puf_fill_class(lst_position, cls_form.tablename_position, , lst_item_value)
                    ' Each position first gives its quantity back to its source. This must happen
                    ' before the position row is deleted, because the old quantity is read from
                    ' that row.
                    For Each Position_item In lst_position
                        ' The source name comes from the position's Takeover_receipt_before; the
                        ' current name comes from the form's receipt type.
                        Call pus_PositionQuantityChanged(Position_item, transactiondata.cls_receipt_type.pusf_Get_Receipt_Name(Position_item.Takeover_receipt_before), transactiondata.cls_receipt_type.pusf_Get_Receipt_Name(cls_form.Receipt_type), True)
                        ' Removes the position row and its own state row. This runs after the
                        ' position has given its quantity back to its source.
                        Position_item.puos_delete(cls_form)
                    Next

                    ''' delete state

                    Dim cls_state As New transactiondata.cls_state
                    Dim List_1 As New List(Of String)

                    ' This object only carries key values. Receipt must equal the
                    ' tablename_receipt that pus_state stored, or the state row is not matched.
                    cls_state.Id = id
                    cls_state.Quantity = 0
                    cls_state.Receipt = cls_form.tablename_receipt
                    cls_state.Receipt_type = cls_form.Receipt_type
                    cls_state.State = 0
                    cls_state.Statetype = default_statetype

                    List_1.Clear()
                    List_1.Add("id")
                    ' The receipt row is deleted by id alone, after all of its positions.
                    Call ixledor.global.variables.cls_database_global.pus_delete_class(Me, cls_form.tablename_receipt, List_1)
                    List_1.Clear()
                    List_1.Add("id")
                    List_1.Add("receipt")
                    List_1.Add("statetype")
                    ' The delete is keyed on id, receipt and statetype together.
                    Call ixledor.global.variables.cls_database_global.pus_delete_class(cls_state, "tbl_td_receipt_state", List_1)

                Catch ex As Exception
                    Throw ex
                End Try
            End Sub

            ''' <summary>
            ''' Creates the "receipt" state row once, for a new receipt, with state 0 and quantity
            ''' 0. Id and Id_receipt are both the receipt id.
            ''' </summary>
            Public Sub pus_state(ByVal cls_form As cls_forms)
                Try
                    If isNew = True Then
                        ''' create state
                        Dim cls_state_receipt As New cls_state

                        cls_state_receipt.Id = id
                        cls_state_receipt.Id_receipt = id
                        cls_state_receipt.Quantity = 0
                        cls_state_receipt.Receipt = cls_form.tablename_receipt
                        cls_state_receipt.Receipt_type = cls_form.Receipt_type
                        cls_state_receipt.State = 0
                        cls_state_receipt.Statetype = default_statetype

                        ' The extra True argument is passed only when the new state rows are
                        ' created here and in cls_position.pus_state. Updates elsewhere in this
                        ' file pass a key list instead.
                        Call ixledor.global.variables.cls_database_global.pus_save_class(cls_state_receipt, "tbl_td_receipt_state", , , True)
                    End If

                Catch ex As Exception
                    Throw ex
                End Try
            End Sub

            ''' <summary>
            ''' Reads the state by receipt id with the literal statetype "receipt", independent of
            ''' default_statetype.
            ''' </summary>
            Public Function GetStatus(ByVal _IdReceipt As Guid) As Integer
                Try
                    Dim Values As New List(Of cls_item_value)
                    Values.Add(New cls_item_value With {.item = "id", .value = _IdReceipt})
                    Values.Add(New cls_item_value With {.item = "statetype", .value = "receipt"})
                    ' Looks up the state column of the row with this id and the statetype
                    ' "receipt".
                    GetStatus = ixledor.global.variables.cls_database_global.puf_get_scalar_object(Of Integer)("state", "tbl_td_receipt_state", Values)
                Catch ex As Exception
                    Throw ex
                End Try

            End Function

            ''' <summary>
            ''' Returns Nothing on any error instead of throwing.
            ''' </summary>
            Public Function puf_GetStatus() As cls_state
                Try
                    Dim lcls_state As New cls_state
                    Dim lsqlcmd As New SqlClient.SqlCommand
                    ' Unlike GetStatus, this uses the object's own id rather than an argument, and
                    ' it returns the whole state row instead of one value.
                    lsqlcmd.CommandText = "SELECT * FROM tbl_td_receipt_state WHERE statetype = 'receipt' AND id = @id"
                    ' The parameter name has no "@" here. SqlClient adds the prefix itself, so the
                    ' name still matches @id in the statement.
                    lsqlcmd.Parameters.AddWithValue("id", id)

                    Call ixledor.global.variables.cls_database_global.pus_fill_class(lcls_state, lsqlcmd)

                    ' Done
                    puf_GetStatus = lcls_state
                Catch ex As Exception
                    puf_GetStatus = Nothing
                End Try
            End Function

            ''' <summary>
            ''' Rounds half away from zero. The sign is taken off, 0.5 is added, the result is
            ''' floored and the sign is put back. Example with 2 places: 0.125 becomes 0.13, and
            ''' -0.125 becomes -0.13. A dec_places of -99 means this object's decimal_places. The
            ''' work is done in Double, so Decimal arguments are converted on the way in and out.
            ''' Zero is returned unchanged.
            ''' </summary>
            Public Function pf_round(ByVal value As Double, Optional ByVal dec_places As Integer = -99) As Double
                If value <> 0 Then
                    Dim szSign As Integer
                    If dec_places = -99 Then
                        szSign = Math.Sign(value)
                        value = Math.Abs(value)
                        ' With decimal_places 0, Math.Pow(10, 0) is 1 and the value rounds to a
                        ' whole number: 2.5 becomes 3 and -2.5 becomes -3.
                        value *= Math.Pow(10, _decimal_places)
                        ' Double cannot hold some decimal halves exactly. 1.005 times 100 is
                        ' 100.49999999999999 in Double, so pf_round(1.005, 2) returns 1 rather
                        ' than 1.01.
                        value += 0.5 ' <- convert floor to round, now for all values
                        value = Math.Floor(value) / (Math.Pow(10, _decimal_places))
                        pf_round = szSign * value
                    Else
                        szSign = Math.Sign(value)
                        value = Math.Abs(value)
                        value *= Math.Pow(10, dec_places)
                        value += 0.5 ' <- convert floor to round, now for all values
                        value = Math.Floor(value) / (Math.Pow(10, dec_places))
                        pf_round = szSign * value

                    End If
                Else
                    Return value
                End If
            End Function

            ''' <summary>
            ''' The body is empty. Being Overridable, it can be replaced by a derived receipt class.
            ''' </summary>
            Public Overridable Sub updateObserver() Implements IObserver.updateObserver

            End Sub

            ''' <summary>
            ''' Loads the header by id from tbl_receipt, then calls pus_AcceptChanges, the same call
            ''' puos_save makes after writing. A freshly loaded receipt thus starts in the same
            ''' state as a freshly saved one.
            ''' </summary>
            Public Overridable Sub pus_fill(ByVal id As Guid, tbl_receipt As String, tbl_position As String, Optional ByVal lst_ignore_receipt As List(Of String) = Nothing, Optional ByVal lst_ignore_position As List(Of String) = Nothing)
                Try
                    Dim lst_item_value As New List(Of cls_item_value)
                    lst_item_value.Clear()
                    lst_item_value.Add(New cls_item_value With {.item = "id", .value = id})
                    ' lst_ignore_receipt goes straight to pus_fill_class, together with the single
                    ' id key.
                    Call ixledor.global.variables.cls_database_global.pus_fill_class(Me, tbl_receipt, lst_ignore_receipt, lst_item_value)

                    Call pus_AcceptChanges()
                Catch ex As Exception
                    Throw ex
                End Try
            End Sub

            Private Sub load_receipt(id As Guid) Implements IReceipt.load_receipt
            End Sub

            Private Sub new_receipt() Implements IReceipt.new_receipt
            End Sub

            Private Sub save_receipt(ask As Boolean) Implements IReceipt.save_receipt
            End Sub

            Private Sub delete_receipt(ByVal id As Guid) Implements IReceipt.delete_receipt
            End Sub

            ''' <summary>
            ''' Copies a list of source positions into this receipt. With copy False, each new line
            ''' is linked to its source and takes only the quantity not yet carried, which is then
            ''' booked into the source position's state, and the source receipt's state follows.
            ''' </summary>
            Public Sub pus_takeover(receipt As String, takeover_receipt As String, receipt_position As String, List_Takeover As List(Of cls_position), copy As Boolean, receipt_before As Integer, takeover_receipt_number As String, takeover_receipt_date As Date, receipt_type As Integer, cls_form As cls_forms)
                Try

                    Dim cls_position As New cls_position
                    ' GetProperties returns properties only. Public fields such as List_State,
                    ' old_quantity and default_statetype are not copied, so each new position
                    ' keeps the values its constructor set.
                    Dim pis As Reflection.PropertyInfo() = cls_position.GetType.GetProperties
                    ' Collects only linked lines, those created with copy False. Copied lines are
                    ' saved but never booked into a source state.
                    Dim List_Position As New List(Of cls_position)
                    Dim cls_state As cls_state

                    Dim List_Value As New List(Of cls_item_value)
                    ' A single key entry is created once. Only its value is changed for each
                    ' source position.
                    List_Value.Add(New cls_item_value With {.item = "ID"})
                    For Each cls_position_takeover As cls_position In List_Takeover
                        ' Each pass builds new state and position objects, so values from the
                        ' previous source position cannot carry over into the next one.
                        cls_state = New cls_state
                        cls_position = New cls_position
                        List_Value.Item(0).value = cls_position_takeover.id
                        ' The source state is loaded only for its carried Quantity.
                        Call ixledor.global.variables.cls_database_global.pus_fill_class(cls_state, "tbl_td_receipt_state", , List_Value)
                        ' The values are copied as they are; the explicit set_quantity run below
                        ' settles the derived values. position_state discards whatever is
                        ' assigned to it.
                        cls_position.isLoading = True
                        For Each pi In pis
                            ' Each property with a getter and a setter is copied from the source
                            ' object to the new one, including inherited ones.
                            pi.SetValue(cls_position, pi.GetValue(cls_position_takeover, Nothing), Nothing)
                        Next
                        cls_position.isLoading = False
                        ' A fresh id keeps the save below from overwriting the source row.
                        cls_position.id = System.Guid.NewGuid()
                        For Each itm In cls_position.List_State
                            itm.Id = cls_position.id
                        Next
                        With cls_position
                            ' Links the new line to this receipt. Client and branch also come from
                            ' this receipt, not from the source line.
                            .id_receipt = id
                            .id_client = id_client
                            .id_branch = id_branch
                            ' Set after the copy, so puos_save treats the line as new and
                            ' pus_state creates its position state row.
                            .isNew = True
                            ' decimal_places is set before the calculation because pf_round
                            ' follows it for unit values.
                            .decimal_places = decimal_places
                            ' With copy True, the line keeps the full source quantity and no
                            ' takeover link, and it is not added to List_Position.
                            If copy = False Then
                                ' Both fields name the source position. prs_Save_Takeover_Changes
                                ' and prs_check_receipt_state read Takeover_id, and
                                ' pus_PositionQuantityChanged reads id_takeover.
                                .Takeover_id = cls_position_takeover.id
                                .id_takeover = cls_position_takeover.id
                                List_Position.Add(cls_position)
                                ' The source type number. prs_Save_Takeover_Changes turns it back
                                ' into the source table name through pusf_Get_Receipt_Name.
                                .Takeover_receipt_before = receipt_before
                                .Takeover_receipt_date = takeover_receipt_date
                                .Takeover_receipt_number = takeover_receipt_number
                                ' With old_quantity 0 and isNew True, prs_Save_Takeover_Changes
                                ' books the whole new quantity into the source state.
                                .old_quantity = 0
                                ' Example: source quantity 10 with 4 carried gives 6.
                                .quantity = cls_position_takeover.quantity - cls_state.Quantity
                            End If

                            ' Assigning .quantity above has already run set_quantity through its
                            ' setter for linked lines. This call gives copied lines the same
                            ' calculation, and the repeat does not change the result for linked
                            ' ones.
                            .pus_calculate("set_quantity")
                        End With

                        ' Each line is saved as soon as it is complete, before any source state
                        ' changes. An error in a later line leaves the earlier ones saved.
                        cls_position.puos_save(cls_form)
                    Next
                    ' With delete False, only new lines and changed quantities are booked.
                    prs_Save_Takeover_Changes(List_Position, False)
                    For Each item In List_Position
                        ' Runs once per linked line. A source receipt that supplied several lines
                        ' is therefore rechecked several times, each time with the states saved so
                        ' far.
                        prs_check_receipt_state(item.Takeover_id, "receipt_position", "receipt")
                    Next
                    ' No list is passed, so the receipt totals are re-derived from the stored
                    ' total only.
                    Me.pus_calculate()

                Catch ex As Exception
                    Throw ex
                End Try
            End Sub

            ''' <summary>
            ''' Books quantity changes of taken-over positions into the states of their source
            ''' positions. Only one change per position counts, checked in this order. A deleted
            ''' saved position gives back its old_quantity. A new position adds its whole quantity.
            ''' A changed position adds the difference, for example old 5 and new 8 add 3.
            ''' </summary>
            Private Sub prs_Save_Takeover_Changes(lst_position As List(Of cls_position), delete As Boolean)
                Try
                    Dim newChanges As Decimal = 0

                    ' One state object and one source position object are reused for every
                    ' position in the loop and refilled on each pass.
                    Dim cls_state_takeover As New cls_state
                    Dim cls_position_takeover As New cls_position
                    Dim lst_item_value As New List(Of cls_item_value)
                    Dim lst_item_value_id As New List(Of cls_item_value)
                    Dim Changes As Boolean = False

                    lst_item_value_id.Add(New cls_item_value With {.item = "ID"})
                    For Each position As cls_position In lst_position
                        Changes = False
                        With position
                            ' Only positions that came from a takeover have both a source type and
                            ' a source date.
                            If .Takeover_receipt_before <> Nothing And .Takeover_receipt_date.HasValue = True Then

                                ' The source state row is keyed on statetype "receipt_position"
                                ' and the source position id.
                                lst_item_value.Clear()
                                lst_item_value.Add(New cls_item_value With {.item = "statetype", .value = "receipt_position"})
                                lst_item_value.Add(New cls_item_value With {.item = "id", .value = position.Takeover_id})
                                ' The carried total loaded here is the starting point that the
                                ' change is added to below.
                                Call ixledor.global.variables.cls_database_global.pus_fill_class(cls_state_takeover, "tbl_td_receipt_state", , lst_item_value)

                                If delete = True Then
                                    If .isNew = False Then
                                        newChanges = .old_quantity * -1
                                        Changes = True
                                    End If
                                End If

                                If position.isNew = True Then
                                    If Changes = False Then
                                        newChanges = position.quantity
                                        Changes = True
                                    End If
                                End If

                                If .old_quantity <> .quantity Then
                                    If Changes = False Then
                                        newChanges = .quantity - .old_quantity
                                        Changes = True
                                    End If
                                End If


                                If Changes = True Then

                                    ' Example: 4 already carried and a new line of 6 give 10. Only
                                    ' the difference is added, so repeated saves accumulate
                                    ' correctly.
                                    cls_state_takeover.Quantity += newChanges
                                    lst_item_value_id.Item(0).value = position.Takeover_id
                                    ' The source line is read from "tbl_td_" & source name &
                                    ' "_Position" so the carried total can be compared with the
                                    ' ordered quantity.
                                    Call ixledor.global.variables.cls_database_global.pus_fill_class(cls_position_takeover, "tbl_td_" & cls_receipt_type.pusf_Get_Receipt_Name(position.Takeover_receipt_before) & "_Position", , lst_item_value_id)

                                    ' Carried at or above the ordered quantity gives 2, partly
                                    ' carried gives 1, and nothing carried gives 0.
                                    If cls_position_takeover.quantity <= cls_state_takeover.Quantity Then
                                        cls_state_takeover.State = 2
                                    ElseIf cls_position_takeover.quantity > cls_state_takeover.Quantity And cls_state_takeover.Quantity <> 0 Then
                                        cls_state_takeover.State = 1
                                    ElseIf cls_state_takeover.Quantity = 0 Then
                                        cls_state_takeover.State = 0
                                    End If
                                    ' Saved with the same key list it was loaded with, so the row
                                    ' written is the row read.
                                    Call ixledor.global.variables.cls_database_global.pus_save_class(cls_state_takeover, "tbl_td_receipt_state", , lst_item_value)

                                    ' old_quantity moves up to the current quantity, so the same
                                    ' change is not booked twice.
                                    .old_quantity = .quantity

                                End If
                            End If
                        End With
                    Next
                Catch ex As Exception
                    Throw ex
                End Try
            End Sub
            ''' <summary>
            ''' Derives the state of the receipt that owns IDPosition from its position state rows.
            ''' The result is 0 if every position is 0, 2 if none is below 2, and 1 otherwise.
            ''' </summary>
            Private Sub prs_check_receipt_state(IDPosition As System.Guid, PositionDefaultStateType As String, ReceiptDefaultStateType As String)
                Try
                    Dim receipt_type As Integer = 0
                    Dim receiptstate As Boolean
                    Dim PositionCount As Integer = 0
                    Dim lst_item_value As New List(Of cls_item_value)
                    Dim cls_state_receipt As New cls_state
                    Dim cls_state_position As New cls_state
                    Dim List_State As New List(Of cls_state)

                    lst_item_value.Add(New cls_item_value With {.item = "ID", .value = IDPosition})
                    ' The position's own state row is found by ID alone. Its Id_receipt leads to
                    ' the receipt whose state is derived.
                    Call ixledor.global.variables.cls_database_global.pus_fill_class(cls_state_position, "tbl_td_receipt_state", , lst_item_value)
                    receipt_type = cls_state_position.Receipt_type

                    lst_item_value.Clear()
                    ' All position rows of that receipt are collected, not only the position that
                    ' changed.
                    lst_item_value.Add(New cls_item_value With {.item = "id_receipt", .value = cls_state_position.Id_receipt})
                    lst_item_value.Add(New cls_item_value With {.item = "statetype", .value = PositionDefaultStateType})
                    Call ixledor.global.variables.cls_database_global.pus_fill_class(List_State, "tbl_td_receipt_state", , lst_item_value, , , True)
                    ' All positions found, check quantity!
                    lst_item_value.Clear()
                    lst_item_value.Add(New cls_item_value With {.item = "ID", .value = cls_state_position.Id_receipt})
                    lst_item_value.Add(New cls_item_value With {.item = "statetype", .value = ReceiptDefaultStateType})
                    Call ixledor.global.variables.cls_database_global.pus_fill_class(cls_state_receipt, "tbl_td_receipt_state", , lst_item_value)

                    ' The loop reuses cls_state_position, so after the loop it holds the last
                    ' position row, not the one loaded first.
                    For Each cls_state_position In List_State
                        ' A 9 is not below 2, so {9, 9} gives 2 here. {0, 0} gives 0, and {0, 2}
                        ' sets this flag with a sum of 2 and gives 1.
                        If cls_state_position.State < 2 Then
                            receiptstate = True
                        End If
                        receipt_type = cls_state_position.Receipt_type
                        ' Summing the states makes PositionCount 0 only when every position is 0.
                        PositionCount += cls_state_position.State
                    Next
                    ' Nothing is saved when the loaded rows carry no receipt type.
                    If receipt_type <> 0 Then
                        If PositionCount = 0 Then
                            cls_state_receipt.State = 0
                        ElseIf PositionCount > 0 And receiptstate = True Then
                            cls_state_receipt.State = 1
                        ElseIf receiptstate = False Then
                            cls_state_receipt.State = 2

                            'n/a = 0
                            'open = 1
                            'closed = 2
                        End If

                        ' The key list still holds the receipt id and the receipt statetype from
                        ' the load above, so the save reaches that same receipt row.
                        lst_item_value(0).item = "ID"
                        Call ixledor.global.variables.cls_database_global.pus_save_class(cls_state_receipt, "tbl_td_receipt_state", , lst_item_value)

                    End If


                Catch ex As Exception
                    Throw ex
                End Try
            End Sub
            ''' <summary>
            ''' Takes one source position over into this receipt as a new line and charges its
            ''' quantity to the source. Returns the new position id, or Guid.Empty on any error.
            ''' Steps completed before an error, such as the save, are not undone.
            ''' </summary>
            Public Function pus_TakeoverPosition(ByVal cls_form As cls_forms, ByVal sourceReceiptType As String, ByVal sourceIdPosition As Guid, ByVal copy As Boolean) As Guid
                Try
                    Dim sourceReceipt As String = Nothing
                    Dim sourceReceiptPosition As String

                    ' sourceReceiptType may come with or without the "tbl_td_" prefix.
                    If Left(sourceReceiptType, 7) = "tbl_td_" Then
                        sourceReceipt = sourceReceiptType
                        ' Mid from position 8 drops the seven characters of "tbl_td_", so
                        ' "tbl_td_offer" becomes "offer", the bare name that the later lookups
                        ' expect.
                        sourceReceiptType = Mid(sourceReceiptType, 8)
                    Else
                        sourceReceipt = "tbl_td_" & sourceReceiptType
                    End If
                    sourceReceiptPosition = sourceReceipt & "_Position"
                    Dim takeovercheck As Boolean = False
                    ' All options are scanned and the last "TakeoverQuantityNull" entry wins. When
                    ' it is set, the new line starts at quantity 0 instead of the open remainder.
                    For Each Item In cls_form.options
                        If Item.Key = "TakeoverQuantityNull" Then
                            ' The option value is converted to Boolean implicitly. A value that
                            ' cannot be converted raises an error, which the catch turns into
                            ' Guid.Empty.
                            takeovercheck = Item.Value
                        End If
                    Next

                    Dim cls_position As New cls_position
                    Dim lst_item_value As New List(Of cls_item_value)

                    lst_item_value.Clear()
                    lst_item_value.Add(New cls_item_value With {.item = "id", .value = sourceIdPosition})
                    ' Loads the source line by its id from the source position table. The new line
                    ' starts as a copy of it.
                    Call ixledor.global.variables.cls_database_global.pus_fill_class(cls_position, sourceReceiptPosition, , lst_item_value)

                    Dim cls_receipt As New cls_receipt

                    lst_item_value.Clear()
                    lst_item_value.Add(New cls_item_value With {.item = "id", .value = cls_position.id_receipt})
                    ' The source header is loaded only for its number and date, which are written
                    ' onto the new line.
                    Call ixledor.global.variables.cls_database_global.pus_fill_class(cls_receipt, sourceReceipt, , lst_item_value)

                    With cls_position
                        If copy = False Then
                            ' id_takeover must take the loaded source id before .id is replaced
                            ' further down.
                            .id_takeover = cls_position.id
                            ' Converts the bare name back to its number. A name that
                            ' pusf_Get_Receipt_Number does not know gives 0, and
                            ' prs_Save_Takeover_Changes then treats the line as not taken over.
                            .Takeover_receipt_before = cls_receipt_type.pusf_Get_Receipt_Number(sourceReceiptType)
                            .Takeover_receipt_number = cls_receipt.receipt_number
                            .Takeover_receipt_date = cls_receipt.receipt_date
                            If takeovercheck = True Then
                                .quantity = 0
                            Else
                                ' Open remainder example: source quantity 10 with 4 already
                                ' carried gives 6.
                                .quantity = cls_position.quantity - prf_GetUsedQuantity(sourceIdPosition, "receipt_position")
                            End If
                        End If
                        ' A new id makes the save insert a new row instead of overwriting the
                        ' source line.
                        .id = Guid.NewGuid
                        .id_receipt = id
                        .id_client = id_client
                        ' Numbered one above the highest existing pos of this receipt.
                        .pos = puf_GetMaxPosition(id, transactiondata.cls_receipt_type.pusf_Get_Receipt_Name(cls_form.Receipt_type))
                        .isNew = True
                        ' Save item...
                    End With
                    ' Saved into the form's position table. Being new, the line also gets its own
                    ' position state row.
                    Call cls_position.puos_save(cls_form)
                    ' The quantity actually saved is what gets added to the source state, so a
                    ' line started at 0 adds nothing, and a copy adds nothing.
                    If copy = False Then prs_AddQuantityToState(sourceIdPosition, sourceReceiptType, cls_position.quantity)


                    ' The id of the saved line. The caller can use it to load or select the new
                    ' position.
                    Return cls_position.id

                Catch ex As Exception

                    ' Any exception ends here as Guid.Empty, so callers must test for it.
                    Return Nothing

                End Try

            End Function

            ''' <summary>
            ''' Inserts a title line that names the source receipt, numbered after the existing
            ''' lines.
            ''' </summary>
            Public Sub pus_InsertReceiptTitle(ByVal sourceIdReceipt As Guid, ByVal sourceReceiptName As String, ByVal cls_form As cls_forms)
                Try
                    Dim lst_item_value As New List(Of ixledor.database.cls_item_value)
                    lst_item_value.Add(New ixledor.database.cls_item_value With {.item = "id", .value = sourceIdReceipt})

                    Dim cls_receipt As New cls_receipt
                    ' sourceReceiptName is the bare name; the "tbl_td_" prefix is added here.
                    ixledor.global.variables.cls_database_global.pus_fill_class(cls_receipt, "tbl_td_" & sourceReceiptName, , lst_item_value)

                    Dim cls_position As New cls_position
                    With cls_position
                        .id = Guid.NewGuid
                        .id_receipt = id
                        .id_client = id_client
                        .id_branch = id_branch
                        ' Example: if the aggregate for this receipt is 3, the title gets pos 4.
                        .pos = puf_GetMaxPosition(id, transactiondata.cls_receipt_type.pusf_Get_Receipt_Name(cls_form.Receipt_type))
                        .position_type = "Titel"
                        .quantity = 1
                        ' The description is the translated receipt name, the source number and
                        ' the receipt date in the current culture's default string form. The type
                        ' "Titel" keeps the line out of the receipt total, which only sums
                        ' "Artikel".
                        .article_description = puf_GetTranslatedReceiptName(sourceReceiptName) & " " & cls_receipt.receipt_number & ", " & cls_receipt.receipt_date
                        .isNew = True
                        ' Saved like any other line, so pus_state also creates a position state
                        ' row for the title.
                        .puos_save(cls_form)
                    End With


                Catch ex As Exception
                    Throw ex
                End Try
            End Sub

            ''' <summary>
            ''' Returns the display Name of the first "TakeOver_View" value for the current client
            ''' and location whose Worth equals receiptName. Returns the name unchanged when none
            ''' matches.
            ''' </summary>
            Public Function puf_GetTranslatedReceiptName(ByVal receiptName As String) As Object
                Try
                    ' Loads the "TakeOver_View" value list of the logged-in client and location
                    ' again on every call.
                    For Each item As cls_values In cls_values.pusf_get_lst_from_tbl_sys_values(pcls_credentials.id_client, pcls_credentials.id_location, "TakeOver_View")
                        ' Worth is compared with the bare receipt name, and Name is the text
                        ' returned for display.
                        If item.Worth = receiptName Then
                            Return item.Name
                        End If
                    Next
                    Return receiptName

                Catch ex As Exception

                    Throw ex

                End Try

            End Function

            ''' <summary>
            ''' Queries the table "tbl_td_" &amp; receiptName &amp; "_position" for this receipt and
            ''' returns the pos aggregate plus 1.
            ''' </summary>
            Public Function puf_GetMaxPosition(ByVal IdReceipt As Guid, ByVal receiptName As String) As Integer
                Try


                    Dim lst_item_value As New List(Of ixledor.database.cls_item_value)

                    lst_item_value.Add(New ixledor.database.cls_item_value With {.item = "id_receipt", .value = IdReceipt})
                    ' The table name is built from the bare receipt name given by the caller.
                    puf_GetMaxPosition = ixledor.global.variables.cls_database_global.puf_select_aggregate(Of Integer)("pos", "tbl_td_" & receiptName & "_position", lst_item_value) + 1

                Catch ex As Exception
                    Throw ex
                End Try
            End Function

            ''' <summary>
            ''' Returns the Quantity of the first state row of this id with the given statetype, or
            ''' 0 if there is none.
            ''' </summary>
            Private Function prf_GetUsedQuantity(ByVal sourceIdPosition As Guid, Optional stateType As String = "receipt_position") As Decimal
                Try
                    Dim lst_item_value As New List(Of ixledor.database.cls_item_value)
                    ' All state rows with this id are loaded, and the statetype is checked in the
                    ' loop rather than in the query.
                    lst_item_value.Add(New ixledor.database.cls_item_value With {.item = "id", .value = sourceIdPosition})
                    Dim lst_state As New List(Of cls_state)
                    ixledor.global.variables.cls_database_global.pus_fill_class(lst_state, "tbl_td_receipt_state", , lst_item_value, , , True)

                    For Each state_item As cls_state In lst_state
                        If state_item.Statetype = stateType Then
                            Return state_item.Quantity
                        End If
                    Next
                    Return 0

                Catch ex As Exception
                    Throw ex
                End Try

            End Function

            ''' <summary>
            ''' Adds usedQuantity, which may be negative, to the carried total of the source
            ''' position's state row and saves it. Then rechecks the position and receipt state.
            ''' </summary>
            Private Sub prs_AddQuantityToState(ByVal sourceIdPosition As Guid, ByVal sourceReceiptType As String, ByVal usedQuantity As Decimal, Optional ByVal stateType As String = "receipt_position")
                Try
                    Dim lst_item_value As New List(Of ixledor.database.cls_item_value)
                    lst_item_value.Add(New ixledor.database.cls_item_value With {.item = "id", .value = sourceIdPosition})
                    lst_item_value.Add(New ixledor.database.cls_item_value With {.item = "statetype", .value = stateType})
                    Dim cls_state As New cls_state
                    ixledor.global.variables.cls_database_global.pus_fill_class(cls_state, "tbl_td_receipt_state", , lst_item_value)
                    ' The state is accepted right after loading, as in pus_CheckPositionState and
                    ' pus_PositionQuantityChanged, before its Quantity is changed and saved.
                    cls_state.pus_AcceptChanges()
                    ' Example: 4 carried plus a new line of 6 gives 10. A negative argument lowers
                    ' the total by that amount.
                    cls_state.Quantity += usedQuantity
                    ixledor.global.variables.cls_database_global.pus_save_class(cls_state, "tbl_td_receipt_state", , lst_item_value)

                    ' sourceReceiptType must be the bare name here. pus_TakeoverPosition removes
                    ' any "tbl_td_" prefix before calling this.
                    pus_CheckPositionState(sourceIdPosition, sourceReceiptType)

                    cls_state = Nothing

                Catch ex As Exception
                    Throw ex
                End Try
            End Sub


            ''' <summary>
            ''' Sets the receipt state from all position state rows of the receipt. The result is 1
            ''' if any position is above 0, 2 if every position is 2, and 9 if every position is 9.
            ''' </summary>
            Public Sub pus_CheckReceiptState(ByVal sourceReceipt As String, ByVal sourceIdReceipt As Guid, Optional stateType As String = "receipt", Optional stateTypePosition As String = "receipt_position")
                Try
                    Dim lst_item_value As New List(Of ixledor.database.cls_item_value)
                    lst_item_value.Add(New ixledor.database.cls_item_value With {.item = "id_receipt", .value = sourceIdReceipt})
                    lst_item_value.Add(New ixledor.database.cls_item_value With {.item = "statetype", .value = stateTypePosition})
                    Dim lst_state As New List(Of cls_state)
                    ' Only position rows of the given receipt and statetype are loaded. The
                    ' receipt row itself is not part of this list.
                    Call ixledor.global.variables.cls_database_global.pus_fill_class(lst_state, "tbl_td_receipt_state", , lst_item_value, , , True)

                    Dim changeState As Boolean = False
                    Dim closed As Integer = 0
                    Dim partialfinished As Integer = 0

                    For Each state_item In lst_state
                        If state_item.State > 0 Then
                            changeState = True
                        End If

                        If state_item.State = 2 Then
                            ' Counts rows whose state is exactly 2.
                            partialfinished += 1
                        End If

                        If state_item.State = 9 Then
                            closed += 1
                        End If
                    Next

                    Dim allpositionsfinished As Boolean = False
                    ' An empty list counts as all finished, so a receipt with no position rows
                    ' gets 2. A mix such as {2, 9} is neither all 2 nor all 9 and gives 1.
                    If partialfinished = lst_state.Count Then
                        allpositionsfinished = True
                    End If

                    Dim allpositionsclosed As Boolean = False
                    If allpositionsfinished = False Then
                        ' Checked only when not all rows are 2. An empty list already passed that
                        ' test, so 9 is never chosen for it.
                        If closed = lst_state.Count Then
                            allpositionsclosed = True
                        End If
                    End If

                    ' Later tests win: 0, then 1 if any row is above 0, then 2 if all rows are 2,
                    ' then 9 if all rows are 9. For example, {0, 0} stays 0 and {1, 2} gives 1.
                    Dim state As Integer = 0
                    If changeState = True Then
                        state = 1
                    End If

                    If allpositionsfinished = True Then
                        state = 2
                    End If

                    If allpositionsclosed = True Then
                        state = 9
                    End If

                    ' Writes to the row with ID = receipt id and statetype "receipt".
                    prs_UpdateReceiptState(state, sourceIdReceipt)

                Catch ex As Exception
                    Throw ex

                End Try
            End Sub

            ''' <summary>
            ''' Updates only the state row whose ID and statetype both match. If none matches,
            ''' nothing changes and no error is raised. Opens its own connection, which the Using
            ''' blocks close.
            ''' </summary>
            Private Sub prs_UpdateReceiptState(state As Integer, ByVal sourceIdReceipt As Guid, Optional stateType As String = "receipt")
                Try
                    Using connection As New SqlClient.SqlConnection(ixledor.global.variables.cls_database_global.conn_str)
                        connection.Open()
                        ' ID here is the receipt id, which is also the id of the receipt's own
                        ' state row.
                        Using cmd As New SqlClient.SqlCommand("UPDATE tbl_td_receipt_state SET State = @State WHERE ID = @IdReceipt And statetype = @StateType", connection)
                            With cmd.Parameters
                                .AddWithValue("@State", state)
                                .AddWithValue("@IdReceipt", sourceIdReceipt)
                                .AddWithValue("@StateType", stateType)
                            End With
                            cmd.ExecuteNonQuery()
                        End Using
                    End Using

                Catch ex As Exception
                    Throw ex
                End Try
            End Sub

            ''' <summary>
            ''' Runs the same statement as prs_UpdateReceiptState, but as a Shared method, so no
            ''' receipt object is needed.
            ''' </summary>
            Public Shared Sub UpdateReceiptState(_State As Integer, _IdReceipt As Guid, Optional _StateType As String = "receipt")

                Try
                    Using connection As New SqlClient.SqlConnection(ixledor.global.variables.cls_database_global.conn_str)
                        connection.Open()
                        Using sqlcmd As New SqlClient.SqlCommand("UPDATE tbl_td_receipt_state SET State = @State WHERE ID = @IdReceipt And statetype = @StateType", connection)
                            With sqlcmd.Parameters
                                .AddWithValue("@State", _State)
                                .AddWithValue("@IdReceipt", _IdReceipt)
                                .AddWithValue("@StateType", _StateType)
                            End With
                            sqlcmd.ExecuteNonQuery()
                        End Using

                    End Using
                Catch ex As Exception
                    Throw ex
                End Try
            End Sub

            ''' <summary>
            ''' This overload takes the id of a state row, usually a position's, plus a type number.
            ''' The receipt is found through that row's id_receipt. Its state is then derived from
            ''' the lowest and highest state of all its position rows of the same type.
            ''' </summary>
            Public Shared Sub UpdateReceiptState(_IdReceipt As Guid, _ReceiptType As Integer)

                Try
                    Using connection As New SqlClient.SqlConnection(ixledor.global.variables.cls_database_global.conn_str)
                        connection.Open()

                        Dim dt As New DataTable()
                        Dim receiptstate As Integer
                        Dim StateMax As Integer
                        Dim StateMin As Integer

                        Dim _IdReceipt1 As Guid = Guid.Empty
                        Using sqlcmd As New SqlClient.SqlCommand()
                            sqlcmd.Connection = connection
                            sqlcmd.CommandText = "SELECT id_receipt FROM tbl_td_receipt_state WHERE id = @Id AND receipt_type = @ReceiptType"
                            With sqlcmd
                                .Parameters.AddWithValue("Id", _IdReceipt)
                                .Parameters.AddWithValue("ReceiptType", _ReceiptType)
                                ' ExecuteScalar returns Nothing when no row matches. That converts
                                ' to Guid.Empty and skips the update.
                                _IdReceipt1 = sqlcmd.ExecuteScalar()
                            End With
                        End Using
                        If _IdReceipt1 <> Guid.Empty Then
                            Using sqlcmd As New SqlClient.SqlCommand()
                                sqlcmd.Connection = connection
                                ' GROUP BY with HAVING on one id_receipt gives at most one row,
                                ' holding the lowest and highest position state of that receipt
                                ' and type.
                                sqlcmd.CommandText = "SELECT MIN(state) AS MinState, MAX(state) AS MaxState, id_receipt " & vbCrLf &
                                    "                                    FROM tbl_td_receipt_state WHERE (statetype = 'receipt_position') AND (receipt_type = @ReceiptType) GROUP BY id_receipt HAVING (id_receipt = @IdReceipt)"
                                With sqlcmd
                                    .Parameters.AddWithValue("IdReceipt", _IdReceipt1)
                                    .Parameters.AddWithValue("ReceiptType", _ReceiptType)
                                    ' Loads the single aggregate row, if any, into dt.
                                    dt.Load(sqlcmd.ExecuteReader)
                                End With
                            End Using
                            ' With no position rows for this receipt and type, Rows(0) throws and
                            ' the exception is passed on.
                            StateMin = dt.Rows(0).Item("MinState")
                            StateMax = dt.Rows(0).Item("MaxState")

                            ' Examples: {2, 2} gives 2, {0, 2} gives 1, and {0, 0} gives 0. Here 9
                            ' counts as finished, so {2, 9} gives 2, whereas pus_CheckReceiptState
                            ' gives 1 for the same set.
                            If StateMin >= 2 Then
                                receiptstate = 2
                            ElseIf StateMin < 2 AndAlso StateMax > 0 Then
                                receiptstate = 1
                            Else
                                receiptstate = 0
                            End If

                            ' Matches on ID and receipt_type, not on statetype. Every state row
                            ' with the receipt's id and this type is set.
                            Using sqlcmd As New SqlClient.SqlCommand("UPDATE tbl_td_receipt_state SET State = @State WHERE ID = @IdReceipt And receipt_type = @ReceiptType", connection)
                                With sqlcmd.Parameters
                                    .AddWithValue("@State", receiptstate)
                                    .AddWithValue("@IdReceipt", _IdReceipt1)
                                    .AddWithValue("@ReceiptType", _ReceiptType)
                                End With
                                sqlcmd.ExecuteNonQuery()
                            End Using

                        End If

                    End Using
                Catch ex As Exception
                    Throw ex
                End Try
            End Sub


            ''' <summary>
            ''' Recomputes the state of one source position from its carried quantity and writes it
            ''' back, then recomputes the state of its receipt. sourceReceiptType must be the bare
            ''' receipt name, because "tbl_td_" and "_position" are added here.
            ''' </summary>
            Public Sub pus_CheckPositionState(ByVal sourceIdPosition As Guid, ByVal sourceReceiptType As String, Optional stateType As String = "receipt_position")
                Try
                    Dim sourceReceiptPosition As String = "tbl_td_" & sourceReceiptType & "_position"


                    Dim lst_item_value As New List(Of ixledor.database.cls_item_value)
                    lst_item_value.Add(New ixledor.database.cls_item_value With {.item = "id", .value = sourceIdPosition})
                    lst_item_value.Add(New ixledor.database.cls_item_value With {.item = "statetype", .value = stateType})

                    Dim cls_state As New cls_state
                    ' The position's state row is loaded by id and statetype.
                    ixledor.global.variables.cls_database_global.pus_fill_class(cls_state, "tbl_td_receipt_state", , lst_item_value)

                    cls_state.pus_AcceptChanges()

                    lst_item_value.Clear()
                    lst_item_value.Add(New ixledor.database.cls_item_value With {.item = "id", .value = sourceIdPosition})

                    Dim cls_position As New cls_position
                    ' The source position is read only for its ordered quantity and its
                    ' id_receipt.
                    ixledor.global.variables.cls_database_global.pus_fill_class(cls_position, sourceReceiptPosition, , lst_item_value)

                    Dim newState As Integer = 0

                    ' Example with an ordered quantity of 10: carried 0 gives 0, carried 4 gives
                    ' 1, and carried 10 or more gives 2. A line with quantity 0 and nothing
                    ' carried also gives 2, because 0 >= 0.
                    If cls_state.Quantity > 0 Then
                        newState = 1
                    End If

                    If cls_state.Quantity >= cls_position.quantity Then
                        newState = 2
                    End If

                    ' A stored state of 9 wins over the computed value.
                    If cls_state.State = 9 Then
                        newState = 9
                    End If

                    'n/a = 0
                    'open = 1
                    'closed = 2
                    cls_state.State = newState

                    ' Contract (20) and supplier order (120) positions flagged contract_increase
                    ' are set back to 1, even over 2 or 9. Errors in this lookup are swallowed, so
                    ' the computed state is still saved.
                    Try
                        Dim sqlcmd As New SqlClient.SqlCommand
                        ' The contract_increase flag is read straight from the stored contract
                        ' position, not from any position object in memory.
                        If cls_state.Receipt_type = 20 Then
                            sqlcmd.CommandText = "SELECT contract_increase FROM tbl_td_contract_position WHERE id = @id"
                            sqlcmd.Parameters.AddWithValue("id", sourceIdPosition)

                            If ixledor.global.variables.cls_database_global.puf_get_scalar(Of Boolean)(sqlcmd) = True Then
                                cls_state.State = 1
                            End If
                        ElseIf cls_state.Receipt_type = 120 Then
                            sqlcmd.CommandText = "SELECT contract_increase FROM tbl_td_supplier_order_position WHERE id = @id"
                            sqlcmd.Parameters.AddWithValue("id", sourceIdPosition)

                            If ixledor.global.variables.cls_database_global.puf_get_scalar(Of Boolean)(sqlcmd) = True Then
                                cls_state.State = 1
                            End If
                        End If

                    Catch ex As Exception

                    End Try

                    ' The key list now holds only the id entry, because it was cleared and
                    ' refilled for the position lookup above. The save therefore matches on id
                    ' alone.
                    ixledor.global.variables.cls_database_global.pus_save_class(cls_state, "tbl_td_receipt_state", , lst_item_value)

                    ' The receipt state is refreshed after every position change.
                    pus_CheckReceiptState(sourceReceiptType, cls_position.id_receipt)

                    cls_state = Nothing
                    cls_position = Nothing
                Catch ex As Exception
                    Throw ex
                End Try
            End Sub
            ''' <summary>
            ''' Adjusts the carried quantity on the source position after this position has changed.
            ''' The old quantity is read from the stored position row, so this must run before the
            ''' new quantity is saved; called afterwards, old and new are equal and nothing moves.
            ''' Example: stored 5 and new 3 give -2. With delete set, the new quantity counts as 0,
            ''' so all 5 are given back.
            ''' </summary>
            Public Sub pus_PositionQuantityChanged(currentPosition As cls_position, ByVal sourceReceiptType As String, currentReceiptType As String, delete As Boolean, Optional stateType As String = "receipt_position")
                Try
                    ' A position with no id_takeover (Guid.Empty) was not taken over and has no
                    ' source state to adjust.
                    If currentPosition.id_takeover = Nothing Then Exit Sub

                    Dim newQuantity As Decimal
                    If delete = True Then
                        newQuantity = 0
                    Else
                        newQuantity = currentPosition.quantity
                    End If
                    ' currentReceiptType names this position's own table, not the source table.
                    Dim oldQuantity As Decimal = prf_GetOldQuantity(currentPosition.id, currentReceiptType)
                    Dim usedQuantity As Decimal = 0
                    ' Each branch comes down to new minus old: 5 to 3 gives -2, 3 to 5 gives 2 and
                    ' 5 to 5 gives 0.
                    If newQuantity < oldQuantity Then
                        usedQuantity = newQuantity - oldQuantity
                    ElseIf newQuantity > oldQuantity Then
                        usedQuantity = newQuantity - oldQuantity
                    ElseIf newQuantity = oldQuantity Then
                        usedQuantity = 0
                    End If

                    Dim lst_item_value As New List(Of ixledor.database.cls_item_value)
                    ' The source state row is found through id_takeover, not Takeover_id.
                    lst_item_value.Add(New ixledor.database.cls_item_value With {.item = "id", .value = currentPosition.id_takeover})
                    lst_item_value.Add(New ixledor.database.cls_item_value With {.item = "statetype", .value = stateType})

                    Dim cls_state As New cls_state
                    ixledor.global.variables.cls_database_global.pus_fill_class(cls_state, "tbl_td_receipt_state", , lst_item_value)
                    cls_state.pus_AcceptChanges()

                    ' Example: 4 carried and a change of -6 give -2, which the check below raises
                    ' to 0.
                    cls_state.Quantity += usedQuantity

                    ' The carried total is never stored below 0.
                    If cls_state.Quantity < 0 Then
                        cls_state.Quantity = 0
                    End If

                    ixledor.global.variables.cls_database_global.pus_save_class(cls_state, "tbl_td_receipt_state", , lst_item_value)

                    ' Rechecks the state of the source position, which in turn rechecks its
                    ' receipt.
                    pus_CheckPositionState(currentPosition.id_takeover, sourceReceiptType)

                    cls_state = Nothing

                Catch ex As Exception
                    Throw ex
                End Try
            End Sub

            ''' <summary>
            ''' Reads the stored quantity of a position from "tbl_td_" &amp; name &amp; "_position".
            ''' pus_PositionQuantityChanged passes the current position's own id and receipt name
            ''' here.
            ''' </summary>
            Private Function prf_GetOldQuantity(ByVal sourceIdPosition As Guid, ByVal sourceReceiptType As String) As Decimal
                Try
                    Dim sourceReceiptPosition As String = "tbl_td_" & sourceReceiptType & "_position"
                    Dim lst_item_value As New List(Of ixledor.database.cls_item_value)
                    lst_item_value.Add(New ixledor.database.cls_item_value With {.item = "id", .value = sourceIdPosition})
                    Return (ixledor.global.variables.cls_database_global.puf_get_scalar_object(Of Decimal)("quantity", sourceReceiptPosition, lst_item_value))

                Catch ex As Exception
                    Throw ex
                End Try

            End Function
        End Class

        ''' <summary>
        ''' One receipt line with article data, quantities, prices, discounts, retooling, weights
        ''' and takeover links. The price, quantity, discount, purchase and weight setters call
        ''' pus_calculate with their own accessor name, and pus_calculate writes the derived values
        ''' straight into their fields. puos_save and puos_delete also manage the line's position
        ''' state row.
        ''' </summary>
        Public Class cls_position
            Inherits cls_functions
            Implements IReceipt_Position

            Public default_statetype As String

            Private _id As System.Guid
            ''' <summary>
            ''' The position's state row carries the same id. GetStatus, puos_delete and the
            ''' takeover routines depend on this.
            ''' </summary>
            Public Property id() As System.Guid
                Get
                    Return _id
                End Get
                Set(ByVal value As System.Guid)
                    prs_Property_Changed(_id, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property

            Private _id_receipt As System.Guid
            ''' <summary>
            ''' puos_delete of cls_receipt and puf_GetMaxPosition find the lines of a receipt
            ''' through this value.
            ''' </summary>
            Public Property id_receipt() As System.Guid
                Get
                    Return _id_receipt
                End Get
                Set(ByVal value As System.Guid)
                    prs_Property_Changed(_id_receipt, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property

            Private _id_client As System.Guid
            Public Property id_client() As System.Guid
                Get
                    Return _id_client
                End Get
                Set(ByVal value As System.Guid)
                    prs_Property_Changed(_id_client, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property

            Private _id_branch As System.Guid
            Public Property id_branch() As System.Guid
                Get
                    Return _id_branch
                End Get
                Set(ByVal value As System.Guid)
                    prs_Property_Changed(_id_branch, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property

            Private _id_article As System.Guid
            Public Property id_article() As System.Guid
                Get
                    Return _id_article
                End Get
                Set(ByVal value As System.Guid)
                    prs_Property_Changed(_id_article, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property
            Private _id_stlpos As System.Guid
            Public Property id_stlpos() As System.Guid
                Get
                    Return _id_stlpos
                End Get
                Set(ByVal value As System.Guid)
                    prs_Property_Changed(_id_stlpos, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property

            Private _pos As Integer
            ''' <summary>
            ''' The line number. Title lines and taken-over lines get one above the current
            ''' aggregate from puf_GetMaxPosition.
            ''' </summary>
            Public Property pos() As Integer
                Get
                    Return _pos
                End Get
                Set(ByVal value As Integer)
                    prs_Property_Changed(_pos, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property

            Private _stl_pos As Integer
            Public Property stl_pos() As Integer
                Get
                    Return _stl_pos
                End Get
                Set(ByVal value As Integer)
                    prs_Property_Changed(_stl_pos, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property
            Private _position_type As String
            ''' <summary>
            ''' cls_receipt.pus_calculate adds only lines with exactly "Artikel" to the receipt
            ''' total. pus_InsertReceiptTitle creates lines with "Titel".
            ''' </summary>
            Public Property position_type() As String
                Get
                    Return _position_type
                End Get
                Set(ByVal value As String)
                    prs_Property_Changed(_position_type, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property
            ''' <summary>
            ''' Read from List_State: the first entry whose Statetype equals default_statetype,
            ''' ignoring case, or 0 when none matches. Assigned values are discarded.
            ''' </summary>
            Private _position_state As Integer
            Public Property position_state() As Integer
                Get
                    For Each item As cls_state In List_State
                        ' Both sides are lowered before comparing. A Nothing Statetype in a list
                        ' entry, or a Nothing default_statetype, therefore raises an error here.
                        If item.Statetype.ToLower = default_statetype.ToLower Then
                            Return item.State
                        End If
                    Next
                    Return 0
                End Get
                Set(ByVal value As Integer)

                End Set
            End Property
            Private _article_number As String
            Public Property article_number() As String
                Get
                    Return _article_number
                End Get
                Set(ByVal value As String)
                    prs_Property_Changed(_article_number, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property
            Private _material_number As String
            Public Property material_number() As String
                Get
                    Return _material_number
                End Get
                Set(ByVal value As String)
                    prs_Property_Changed(_material_number, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property
            Private _version As String
            Public Property version() As String
                Get
                    Return _version
                End Get
                Set(ByVal value As String)
                    prs_Property_Changed(_version, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property
            Private _article_extensions As String
            Public Property article_extensions() As String
                Get
                    Return _article_extensions
                End Get
                Set(ByVal value As String)
                    prs_Property_Changed(_article_extensions, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property
            Private _article_description As String
            Public Property article_description() As String
                Get
                    Return _article_description
                End Get
                Set(ByVal value As String)
                    prs_Property_Changed(_article_description, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property
            Private _article_additional_text As String
            Public Property article_additional_text() As String
                Get
                    Return _article_additional_text
                End Get
                Set(value As String)
                    prs_Property_Changed(_article_additional_text, value, "article_additional_text")
                End Set
            End Property
            Private _article_long_text As String
            Public Property article_long_text() As String
                Get
                    Return _article_long_text
                End Get
                Set(value As String)
                    ' This setter assigns the field directly, without prs_Property_Changed.
                    _article_long_text = value
                End Set
            End Property
            Private _quantity As Decimal
            Public Property quantity() As Decimal
                Get
                    Return _quantity
                End Get
                Set(ByVal value As Decimal)
                    ' The field is stored first, so pus_calculate already reads the new _quantity
                    ' when it derives the other values.
                    prs_Property_Changed(_quantity, value, Reflection.MethodBase.GetCurrentMethod.Name)
                    ' The setter passes "set_quantity", which pus_calculate matches to recompute
                    ' every derived line value.
                    pus_calculate(Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property

            Private _retail_price As Decimal
            ''' <summary>
            ''' Passes "set_retail_price", which shares the set_quantity case, so a price change
            ''' recalculates discount, summaries, retooling share and weight.
            ''' </summary>
            Public Property retail_price() As Decimal
                Get
                    Return _retail_price
                End Get
                Set(ByVal value As Decimal)
                    prs_Property_Changed(_retail_price, value, Reflection.MethodBase.GetCurrentMethod.Name)
                    pus_calculate(Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property
            Private _discount_type As String
            Public Property discount_type() As String
                Get
                    Return _discount_type
                End Get
                Set(ByVal value As String)
                    prs_Property_Changed(_discount_type, value, Reflection.MethodBase.GetCurrentMethod.Name)
                    pus_calculate(Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property
            Private _discount_amount As Decimal
            Public Property discount_amount() As Decimal
                Get
                    Return _discount_amount
                End Get
                Set(ByVal value As Decimal)
                    prs_Property_Changed(_discount_amount, value, Reflection.MethodBase.GetCurrentMethod.Name)
                    pus_calculate(Reflection.MethodBase.GetCurrentMethod.Name)

                End Set
            End Property
            Private _discount_percent As Decimal
            ''' <summary>
            ''' This property holds discount in percent! 
            ''' </summary>
            ''' <value></value>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Public Property discount_percent() As Decimal
                Get
                    Return _discount_percent
                End Get
                Set(ByVal value As Decimal)

                    prs_Property_Changed(_discount_percent, value, Reflection.MethodBase.GetCurrentMethod.Name)
                    pus_calculate(Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property
            Private _retail_net_price As Decimal
            Public Property retail_net_price() As Decimal
                Get
                    Return _retail_net_price
                End Get
                Set(ByVal value As Decimal)
                    prs_Property_Changed(_retail_net_price, value, Reflection.MethodBase.GetCurrentMethod.Name)
                    ' pus_calculate has no "set_retail_net_price" case, so setting the net price
                    ' derives nothing.
                    pus_calculate(Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property
            Private _retail_net_price_summary As Decimal
            ''' <summary>
            ''' cls_receipt.pus_calculate sums this value over the "Artikel" lines to get the
            ''' receipt total.
            ''' </summary>
            Public Property retail_net_price_summary() As Decimal
                Get
                    Return _retail_net_price_summary
                End Get
                Set(ByVal value As Decimal)
                    prs_Property_Changed(_retail_net_price_summary, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property
            Private _retail_price_summary As Decimal
            Public Property retail_price_summary() As Decimal
                Get
                    Return _retail_price_summary
                End Get
                Set(ByVal value As Decimal)
                    prs_Property_Changed(_retail_price_summary, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property
            Private _discount_summary As Decimal
            ''' <summary>
            ''' Setting it runs set_discount_summary, which switches the line to "amount" mode.
            ''' </summary>
            Public Property discount_summary() As Decimal
                Get
                    Return _discount_summary
                End Get
                Set(ByVal value As Decimal)
                    prs_Property_Changed(_discount_summary, value, Reflection.MethodBase.GetCurrentMethod.Name)
                    pus_calculate(Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property
            Private _purchase_price As Decimal
            ''' <summary>
            ''' Passes "set_purchase_price", which recomputes only the purchase summary.
            ''' </summary>
            Public Property purchase_price() As Decimal
                Get
                    Return _purchase_price
                End Get
                Set(ByVal value As Decimal)
                    prs_Property_Changed(_purchase_price, value, Reflection.MethodBase.GetCurrentMethod.Name)
                    pus_calculate(Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property
            Private _purchase_price_summary As Decimal
            Public Property purchase_price_summary() As Decimal
                Get
                    Return _purchase_price_summary
                End Get
                Set(ByVal value As Decimal)
                    prs_Property_Changed(_purchase_price_summary, value, Reflection.MethodBase.GetCurrentMethod.Name)
                    pus_calculate(Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property
            Private _delivery_date As Nullable(Of Date)
            Public Property delivery_date() As Nullable(Of Date)
                Get
                    Return _delivery_date
                End Get
                Set(ByVal value As Nullable(Of Date))
                    prs_Property_Changed(_delivery_date, value, "delivery_date")
                End Set
            End Property
            Private _delivery_date_type As Integer
            Public Property delivery_date_type() As Integer
                Get
                    Return _delivery_date_type
                End Get
                Set(ByVal value As Integer)
                    prs_Property_Changed(_delivery_date_type, value, "delivery_date_type")
                End Set
            End Property
            Private _weight As Decimal
            Public Property weight() As Decimal
                Get
                    Return _weight
                End Get
                Set(ByVal value As Decimal)
                    prs_Property_Changed(_weight, value, Reflection.MethodBase.GetCurrentMethod.Name)
                    pus_calculate(Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property
            Private _weight_summary As Decimal
            Public Property weight_summary() As Decimal
                Get
                    Return _weight_summary
                End Get
                Set(ByVal value As Decimal)
                    prs_Property_Changed(_weight_summary, value, Reflection.MethodBase.GetCurrentMethod.Name)
                    pus_calculate(Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property
            Private _type As String

            Private _inquiry_ordernumber_pos As String
            Public Property inquiry_ordernumber_pos() As String
                Get
                    Return _inquiry_ordernumber_pos
                End Get
                Set(ByVal value As String)
                    prs_Property_Changed(_inquiry_ordernumber_pos, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property
            Private _inquiry_orderdate_pos As System.DateTime
            Public Property inquiry_orderdate_pos() As System.DateTime
                Get
                    Return _inquiry_orderdate_pos
                End Get
                Set(ByVal value As System.DateTime)
                    prs_Property_Changed(_inquiry_orderdate_pos, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property
            Private _offer_number As String
            Public Property offer_number() As String
                Get
                    Return _offer_number
                End Get
                Set(ByVal value As String)
                    prs_Property_Changed(_offer_number, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property
            Private _offer_date As Date
            Public Property offer_date() As Date
                Get
                    Return _offer_date
                End Get
                Set(ByVal value As Date)
                    prs_Property_Changed(_offer_date, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property
            Private _contract_number As String
            Public Property contract_number() As String
                Get
                    Return _contract_number
                End Get
                Set(ByVal value As String)
                    prs_Property_Changed(_contract_number, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property
            Private _contract_date As Date
            Public Property contract_date() As Date
                Get
                    Return _contract_date
                End Get
                Set(ByVal value As Date)
                    prs_Property_Changed(_contract_date, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property
            Private _delivery_note_number As String
            Public Property delivery_note_number() As String
                Get
                    Return _delivery_note_number
                End Get
                Set(ByVal value As String)
                    prs_Property_Changed(_delivery_note_number, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property
            Private _delivery_note_date As Date
            Public Property delivery_note_date() As Date
                Get
                    Return _delivery_note_date
                End Get
                Set(ByVal value As Date)
                    prs_Property_Changed(_delivery_note_date, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property
            Private _invoice_number As String
            Public Property invoice_number() As String
                Get
                    Return _invoice_number
                End Get
                Set(ByVal value As String)
                    prs_Property_Changed(_invoice_number, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property
            Private _invoice_date As Date
            Public Property invoice_date() As Date
                Get
                    Return _invoice_date
                End Get
                Set(ByVal value As Date)
                    prs_Property_Changed(_invoice_date, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property
            Private _cancellation_invoice_number As String
            Public Property cancellation_invoice_number() As String
                Get
                    Return _cancellation_invoice_number
                End Get
                Set(ByVal value As String)
                    prs_Property_Changed(_cancellation_invoice_number, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property
            Private _cancellation_invoice_date As Date
            Public Property cancellation_invoice_date() As Date
                Get
                    Return _cancellation_invoice_date
                End Get
                Set(ByVal value As Date)
                    prs_Property_Changed(_cancellation_invoice_date, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property
            Private _id_takeover As System.Guid
            ''' <summary>
            ''' Holds the source position id of a linked line. On lines created directly or copied
            ''' it stays Guid.Empty, and pus_PositionQuantityChanged then changes no state.
            ''' </summary>
            Public Property id_takeover() As System.Guid
                Get
                    Return _id_takeover
                End Get
                Set(ByVal value As System.Guid)
                    prs_Property_Changed(_id_takeover, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property

            Private _rtf_article_additional_text As String
            Public Property rtf_article_additional_text() As String
                Get
                    Return _rtf_article_additional_text
                End Get
                Set(ByVal value As String)
                    If value IsNot Nothing Then
                        prs_Property_Changed(_rtf_article_additional_text, value, "rtf_article_additional_text")
                        _article_additional_text = prf_ConvertRtfToText(value)
                    Else
                        prs_Property_Changed(_rtf_article_additional_text, "", "rtf_article_additional_text")
                        _article_additional_text = Nothing
                    End If
                End Set
            End Property

            Private _rtf_article_long_text As String
            Public Property rtf_article_long_text() As String
                Get
                    Return _rtf_article_long_text
                End Get
                Set(value As String)
                    ' Same handling as the receipt RTF properties: the plain text goes straight to
                    ' _article_long_text, and Nothing stores "" as the RTF.
                    If value IsNot Nothing Then
                        prs_Property_Changed(_rtf_article_long_text, value, "rtf_article_long_text")
                        _article_long_text = prf_ConvertRtfToText(value)
                    Else
                        prs_Property_Changed(_rtf_article_long_text, "", "rtf_article_long_text")
                        _article_long_text = Nothing
                    End If
                End Set
            End Property

            Private _print_additional_text As Boolean
            Public Property print_additional_text() As Boolean
                Get
                    Return _print_additional_text
                End Get
                Set(ByVal value As Boolean)
                    prs_Property_Changed(_print_additional_text, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property

            Private _print_long_text As Boolean
            Public Property print_long_text() As Boolean
                Get
                    Return _print_long_text
                End Get
                Set(ByVal value As Boolean)
                    prs_Property_Changed(_print_long_text, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property

            Private _break_before_position As Boolean
            Public Property break_before_position() As Boolean
                Get
                    Return _break_before_position
                End Get
                Set(ByVal value As Boolean)
                    prs_Property_Changed(_break_before_position, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property

            Private _unit As String
            Public Property unit() As String
                Get
                    Return _unit
                End Get
                Set(ByVal value As String)
                    prs_Property_Changed(_unit, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property
            Private _retooling_price As Decimal
            Public Property retooling_price() As Decimal
                Get
                    Return _retooling_price
                End Get
                Set(ByVal value As Decimal)
                    prs_Property_Changed(_retooling_price, value, Reflection.MethodBase.GetCurrentMethod.Name)
                    ' pus_calculate has no "set_retooling_price" case, so only the unit field
                    ' changes. The per-unit share is recomputed from retooling_price_summary on
                    ' the next quantity or price change.
                    pus_calculate(Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property
            Private _retooling_price_summary As Decimal
            ''' <summary>
            ''' The main retooling value. pus_calculate spreads it over the quantity to get the unit
            ''' share, never the other way round.
            ''' </summary>
            Public Property retooling_price_summary() As Decimal

                Get
                    Return _retooling_price_summary
                End Get
                Set(ByVal value As Decimal)
                    prs_Property_Changed(_retooling_price_summary, value, Reflection.MethodBase.GetCurrentMethod.Name)
                    pus_calculate(Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property
            Private _decimal_places As Integer
            ''' <summary>
            ''' With the default 0, unit values rounded by pf_round without a place count become
            ''' whole numbers: a unit discount of 4.75 becomes 5.
            ''' </summary>
            Public Property decimal_places() As Integer
                Get
                    Return _decimal_places
                End Get
                Set(ByVal value As Integer)
                    prs_Property_Changed(_decimal_places, value, Reflection.MethodBase.GetCurrentMethod.Name)
                End Set
            End Property


            Private _takeover_id As System.Guid
            Public Property Takeover_id() As Guid
                Get
                    Return _takeover_id
                End Get
                Set(ByVal value As Guid)
                    prs_Property_Changed(_takeover_id, value, "Takeover_id")
                End Set
            End Property

            Private _takeover_receipt_number As String
            Public Property Takeover_receipt_number() As String
                Get
                    Return _takeover_receipt_number
                End Get
                Set(ByVal value As String)
                    prs_Property_Changed(_takeover_receipt_number, value, "Takeover_receipt_number")
                End Set
            End Property

            Private _takeover_receipt_date As Nullable(Of Date)
            ''' <summary>
            ''' prs_Save_Takeover_Changes books a line only when this has a value and
            ''' Takeover_receipt_before is not 0.
            ''' </summary>
            Public Property Takeover_receipt_date() As Nullable(Of Date)
                Get
                    Return _takeover_receipt_date
                End Get
                Set(ByVal value As Nullable(Of Date))
                    prs_Property_Changed(_takeover_receipt_date, value, "Takeover_receipt_date")
                End Set
            End Property

            Private _takeover_receipt_before As Integer
            ''' <summary>
            ''' The source type number. pusf_Get_Receipt_Name turns it into the source table name
            ''' when the carried quantity is checked.
            ''' </summary>
            Public Property Takeover_receipt_before() As Integer
                Get
                    Return _takeover_receipt_before
                End Get
                Set(ByVal value As Integer)
                    prs_Property_Changed(_takeover_receipt_before, value, "Takeover_receipt_before")
                End Set
            End Property
            Private _finished As Boolean
            Public Property Finished() As Boolean
                Get
                    Return _finished
                End Get
                Set(ByVal value As Boolean)
                    prs_Property_Changed(_finished, value, "Finished")
                End Set
            End Property
            Private _without_success_guarantee As Boolean
            Public Property without_success_guarantee() As Boolean
                Get
                    Return _without_success_guarantee
                End Get
                Set(value As Boolean)
                    prs_Property_Changed(_without_success_guarantee, value, "without_success_guarantee")
                End Set
            End Property
            Private _remote_maintenance As Boolean
            Public Property Remote_maintenance() As Boolean
                Get
                    Return _remote_maintenance
                End Get
                Set(ByVal value As Boolean)
                    prs_Property_Changed(_remote_maintenance, value, "Remote_maintenance")
                End Set
            End Property

            Private _contract_increase As Boolean
            ''' <summary>
            ''' pus_CheckPositionState reads this flag back from the stored contract or supplier
            ''' order position, not from this object.
            ''' </summary>
            Public Property Contract_increase() As Boolean
                Get
                    Return _contract_increase
                End Get
                Set(ByVal value As Boolean)
                    prs_Property_Changed(_contract_increase, value, "Contract_increase")
                End Set
            End Property
            Private _purchase_article_number As String
            Public Property purchase_article_number() As String
                Get
                    Return _purchase_article_number
                End Get
                Set(value As String)
                    prs_Property_Changed(_purchase_article_number, value, "purchase_article_number")
                End Set
            End Property
            Private _purchase_article_description As String
            Public Property Purchase_article_description() As String
                Get
                    Return _purchase_article_description
                End Get
                Set(value As String)
                    prs_Property_Changed(_purchase_article_description, value, "Purchase_article_description")
                End Set
            End Property

            Private _claim As Boolean
            Public Property Claim() As Boolean
                Get
                    Return _claim
                End Get
                Set(ByVal value As Boolean)
                    prs_Property_Changed(_claim, value, "Claim")
                End Set

            End Property

            Private _claim_type As Integer
            Public Property Claim_type() As Integer
                Get
                    Return _claim_type
                End Get
                Set(ByVal value As Integer)
                    prs_Property_Changed(_claim_type, value, "Claim_type")
                End Set

            End Property

            Private _claim_comment As String
            Public Property Claim_comment() As String
                Get
                    Return _claim_comment
                End Get
                Set(ByVal value As String)
                    prs_Property_Changed(_claim_comment, value, "Claim_comment")
                End Set
            End Property


            ''' <summary>
            ''' position_state reads this list. A new position starts with an empty list, so
            ''' position_state reports 0 until entries are added.
            ''' </summary>
            Public List_State As List(Of cls_state)
            Public List_Serialnumber As List(Of cls_article_serialnumbers)
            Public List_Serialnumber_Delete As List(Of cls_article_serialnumbers)
            ''' <summary>
            ''' The quantity last booked into the source state by prs_Save_Takeover_Changes. A new
            ''' position starts at 0.
            ''' </summary>
            Public old_quantity As Decimal

            Public Sub New()
                MyBase.New()
                List_State = New List(Of cls_state)
                List_Serialnumber = New List(Of cls_article_serialnumbers)
                List_Serialnumber_Delete = New List(Of cls_article_serialnumbers)
                ' "receipt_position" is the statetype of position rows, and position_state looks
                ' it up.
                default_statetype = "receipt_position"
                isChanged = False
            End Sub

            ''' <summary>
            ''' Saves the position row keyed on id, then creates its state row if the position is
            ''' new. pus_state checks isNew, so it runs before pus_AcceptChanges.
            ''' </summary>
            Public Overridable Sub puos_save(ByVal cls_form As cls_forms)
                Try

                    Dim lst_item_value As New List(Of ixledor.database.cls_item_value)
                    lst_item_value.Clear()
                    lst_item_value.Add(New ixledor.database.cls_item_value With {.item = "id", .value = id})
                    ' The table name comes from the form, so the same class saves the lines of
                    ' every receipt type.
                    Call ixledor.global.variables.cls_database_global.pus_save_class(Me, cls_form.tablename_position, , lst_item_value)
                    pus_state(cls_form)
                    Call pus_AcceptChanges()
                Catch ex As Exception
                    Throw ex
                End Try

            End Sub
            ''' <summary>
            ''' Deletes the position row and its state row. The state object only carries the key.
            ''' Its Receipt is tablename_position, the same value pus_state stores.
            ''' </summary>
            Public Overridable Sub puos_delete(cls_form As cls_forms)
                Try

                    ''' create state
                    Dim cls_state_position As New cls_state

                    Dim List_String As New List(Of String)

                    cls_state_position.Id = id
                    cls_state_position.Id_receipt = id_receipt
                    cls_state_position.Quantity = 0
                    cls_state_position.Receipt = cls_form.tablename_position
                    cls_state_position.Receipt_type = cls_form.Receipt_type
                    cls_state_position.State = 0
                    cls_state_position.Statetype = default_statetype

                    List_String.Clear()
                    List_String.Add("id")
                    ' The position row is removed first, then its state row by id, receipt and
                    ' statetype. No quantity is given back to a source here;
                    ' cls_receipt.puos_delete calls pus_PositionQuantityChanged before this.
                    Call ixledor.global.variables.cls_database_global.pus_delete_class(Me, cls_form.tablename_position, List_String)
                    List_String.Clear()
                    List_String.Add("id")
                    List_String.Add("receipt")
                    List_String.Add("statetype")
                    Call ixledor.global.variables.cls_database_global.pus_delete_class(cls_state_position, "tbl_td_receipt_state", List_String)
                Catch ex As Exception
                    Throw ex
                End Try
            End Sub

            ''' <summary>
            ''' Creates the "receipt_position" state row once, for a new position, with state and
            ''' quantity 0.
            ''' </summary>
            Public Sub pus_state(ByVal cls_form As cls_forms)
                Try
                    If isNew = True Then

                        ''' create state
                        Dim cls_state_position As New cls_state

                        cls_state_position.Id = id
                        cls_state_position.Id_receipt = id_receipt
                        cls_state_position.Quantity = 0
                        ' Receipt holds the position table name, the same value that puos_delete
                        ' and GetStatus(cls_form) use as a key.
                        cls_state_position.Receipt = cls_form.tablename_position
                        cls_state_position.Receipt_type = cls_form.Receipt_type
                        cls_state_position.State = 0
                        cls_state_position.Statetype = default_statetype
                        Call ixledor.global.variables.cls_database_global.pus_save_class(cls_state_position, "tbl_td_receipt_state", , , True)
                    End If
                Catch ex As Exception
                    Throw ex
                End Try
            End Sub

            ''' <summary>
            ''' Matches on all five key values that pus_state writes. The Guid overload below
            ''' matches only on id and statetype.
            ''' </summary>
            Public Function GetStatus(ByVal cls_form As cls_forms) As Integer
                Try
                    Dim Values As New List(Of cls_item_value)
                    Values.Add(New cls_item_value With {.item = "Id", .value = id})
                    Values.Add(New cls_item_value With {.item = "Id_receipt", .value = id_receipt})
                    Values.Add(New cls_item_value With {.item = "Receipt", .value = cls_form.tablename_position})
                    Values.Add(New cls_item_value With {.item = "Receipt_type", .value = cls_form.Receipt_type})
                    Values.Add(New cls_item_value With {.item = "Statetype", .value = default_statetype})
                    GetStatus = ixledor.global.variables.cls_database_global.puf_get_scalar_object(Of Integer)("state", "tbl_td_receipt_state", Values)
                Catch ex As Exception
                    Throw ex
                End Try
            End Function

            ''' <summary>
            ''' Matches only id and the literal "receipt_position", so no form is needed.
            ''' </summary>
            Public Function GetStatus(ByVal _IdPosition As Guid) As Integer
                Try
                    Dim Values As New List(Of cls_item_value)
                    Values.Add(New cls_item_value With {.item = "Id", .value = _IdPosition})
                    Values.Add(New cls_item_value With {.item = "statetype", .value = "receipt_position"})
                    GetStatus = ixledor.global.variables.cls_database_global.puf_get_scalar_object(Of Integer)("state", "tbl_td_receipt_state", Values)
                Catch ex As Exception
                    Throw ex
                End Try
            End Function

            ''' <summary>
            ''' Same rounding as cls_receipt.pf_round. A dec_places of -99 uses this position's
            ''' decimal_places.
            ''' </summary>
            Public Function pf_round(ByVal value As Double, Optional ByVal dec_places As Integer = -99) As Double
                If value <> 0 Then
                    Dim szSign As Integer
                    If dec_places = -99 Then
                        szSign = Math.Sign(value)
                        value = Math.Abs(value)
                        value *= Math.Pow(10, _decimal_places)
                        value += 0.5 ' <- convert floor to round, now for all values
                        value = Math.Floor(value) / (Math.Pow(10, _decimal_places))
                        pf_round = szSign * value
                    Else
                        szSign = Math.Sign(value)
                        value = Math.Abs(value)
                        ' Example with dec_places 2: 33.3333 times 100 is 3333.333, plus 0.5 and
                        ' floored gives 3333, so the result is 33.33.
                        value *= Math.Pow(10, dec_places)
                        value += 0.5 ' <- convert floor to round, now for all values
                        value = Math.Floor(value) / (Math.Pow(10, dec_places))
                        pf_round = szSign * value

                    End If
                Else
                    Return value
                End If
            End Function

            ''' <summary>
            ''' The changedVar argument is normally the name of the calling setter, taken from
            ''' Reflection.MethodBase.GetCurrentMethod.Name. For a property setter that name is
            ''' "set_" plus the property name, for example "set_quantity". The Select compares it
            ''' after ToLower, so case does not matter, but a Nothing argument throws. A setter
            ''' whose name has no Case here only stores its own field and derives nothing. Results
            ''' go to the backing fields, not the properties, so no setter runs again and the
            ''' calculation never re-enters itself. pf_round with no place count rounds to this
            ''' position's decimal_places; most line totals are rounded to 2 places.
            ''' </summary>
            Public Overridable Sub pus_calculate(ByVal changedVar As String)
                ' While values are being loaded or copied, no derivation runs, so stored summaries
                ' are not recalculated from half-filled objects.
                If isLoading Then Exit Sub
                Try

                    Select Case changedVar.ToLower
                        ' Setting the retooling total only re-spreads it per unit and refreshes
                        ' the two net prices. Discount values and the retail summary keep their
                        ' current values.
                        Case "set_retooling_price_summary"
                            If _quantity = 0 Then
                                _retooling_price = 0
                            Else
                                _retooling_price = pf_round(_retooling_price_summary / _quantity)
                            End If
                            ' Unit net is the retail price minus the unit discount plus the
                            ' retooling share, the same formula as in set_quantity, written in a
                            ' different order.
                            _retail_net_price = pf_round(_retail_price - _discount_amount + _retooling_price, 2)
                            _retail_net_price_summary = pf_round(Me._retail_price_summary - _discount_summary + _retooling_price_summary, 2)
                        ' Worked example: quantity 4, retail price 50, percent discount 10 and
                        ' retooling summary 12. That gives a discount of 5 per unit and a discount
                        ' summary of 20. The retail summary is 200 and the retooling share is 3
                        ' per unit. Net unit price is 50 + 3 - 5 = 48, and net summary is 200 + 12
                        ' - 20 = 192.
                        Case "set_quantity", "set_retail_price"
                            ' In percent mode the percent is the input and the amount is derived
                            ' from it. In amount mode the amount stays as entered and the percent
                            ' is derived. Any other discount_type, including Nothing, clears both.
                            If _discount_type = "percent" Then
                                ' calculate price of discount
                                _discount_amount = pf_round(_retail_price / 100 * _discount_percent)
                            ElseIf _discount_type = "amount" Then
                                ' calculate price of discount
                                If _retail_price <> 0 And _discount_amount <> 0 Then
                                    ' Example for amount mode: price 50 and discount amount 5 give
                                    ' 100 / 50 * 5 = 10 percent. A zero price or a zero amount
                                    ' gives 0 percent instead of dividing by zero.
                                    _discount_percent = pf_round(100 / _retail_price * _discount_amount)
                                Else
                                    ' In amount mode the entered amount stays as it is; only the
                                    ' percent is refreshed.
                                    _discount_percent = 0
                                End If
                                ' no calculation, Discount_amout = Amount

                            Else
                                _discount_percent = 0
                                _discount_amount = 0
                            End If

                            ' Calculate discount amount
                            _discount_summary = pf_round(_discount_amount * _quantity)

                            ' Rounded to 2 places, while the discount summary above uses
                            ' decimal_places. With decimal_places 0, a unit discount of 1.5 over 3
                            ' units gives a discount summary of 5 (4.5 rounded).
                            _retail_price_summary = pf_round(_retail_price * _quantity, 2)


                            ' Retooling is kept as a total for the whole line and spread over the
                            ' quantity. With quantity 0 the unit share is set to 0 rather than
                            ' dividing by zero.
                            If _quantity = 0 Then
                                _retooling_price = 0
                            Else
                                _retooling_price = pf_round(_retooling_price_summary / _quantity)
                            End If

                            ' Both net values include retooling. Unit net is price + retooling
                            ' share - unit discount. Line net is retail summary + retooling
                            ' summary - discount summary.
                            _retail_net_price = pf_round(_retail_price + _retooling_price - _discount_amount, 2)

                            _retail_net_price_summary = pf_round(_retail_price_summary + _retooling_price_summary - _discount_summary, 2)

                            ' The purchase summary is rounded with decimal_places, not to 2
                            ' places.
                            _purchase_price_summary = pf_round(_purchase_price * _quantity)

                            ' The weight summary is rounded to 2 places here, but the set_weight
                            ' case stores it unrounded.
                            _weight_summary = pf_round(_weight * _quantity, 2)
                        ' Changing the discount type drops every discount. The net unit price
                        ' becomes the retail price plus the retooling share and the line total
                        ' becomes price times quantity plus the retooling summary. Example: price
                        ' 50 and quantity 4 without retooling give net 50 and net summary 200.
                        Case "set_discount_type"
                            _discount_percent = 0
                            _discount_amount = 0
                            _discount_summary = 0
                            _retail_net_price = pf_round(Me._retail_price + _retooling_price, 2)

                            ' Rounded with decimal_places here, while the set_quantity case rounds
                            ' this summary to 2 places.
                            _retail_price_summary = pf_round(_retail_price * _quantity)
                            _retail_net_price_summary = pf_round(_retail_price_summary - _discount_summary + _retooling_price_summary, 2)
                        ' After a percent change in percent mode the amount is derived from it. In
                        ' any other mode the percent is recomputed from the existing amount, so
                        ' the entered percent does not stay. The net values include the retooling
                        ' share, as in the set_quantity case.
                        Case "set_discount_percent"
                            If _discount_type = "percent" Then
                                ' calculate price of discount
                                If _retail_price <> 0 And _discount_percent <> 0 Then
                                    ' Example: price 80 and 15 percent give a discount amount of
                                    ' 12.
                                    _discount_amount = pf_round(_retail_price / 100 * _discount_percent)
                                Else
                                    _discount_amount = 0
                                End If
                            Else
                                ' The entered percent is replaced by one derived from the current
                                ' amount: price 80 and amount 8 give 10, whatever was typed.
                                If _retail_price <> 0 And _discount_amount <> 0 Then
                                    _discount_percent = pf_round(100 / _retail_price * _discount_amount)
                                Else
                                    _discount_percent = 0
                                End If
                                ' no calculation, Discount_amout = Amount

                            End If
                            _retail_net_price = pf_round(_retail_price - _discount_amount + _retooling_price, 2)
                            _discount_summary = pf_round(_discount_amount * _quantity)
                            _retail_price_summary = pf_round(_retail_price * _quantity)
                            _retail_net_price_summary = pf_round(_retail_price_summary - _discount_summary + _retooling_price_summary, 2)

                        ' This mirrors set_discount_percent. In amount mode the percent follows
                        ' the amount; otherwise the amount is recomputed from the existing
                        ' percent. The unit net price here is rounded to decimal_places, not to 2.
                        Case "set_discount_amount"

                            If _discount_type = "amount" Then
                                If _retail_price <> 0 And _discount_amount <> 0 Then
                                    _discount_percent = pf_round(100 / _retail_price * _discount_amount)
                                Else
                                    _discount_percent = 0
                                End If
                                ' no calculation, Discount_amout = Amount
                            Else
                                ' calculate price of discount
                                If _retail_price <> 0 And _discount_percent <> 0 Then
                                    ' Example outside amount mode: price 80 and a stored 15
                                    ' percent give an amount of 12, replacing the amount that was
                                    ' entered.
                                    _discount_amount = pf_round(_retail_price / 100 * _discount_percent)

                                Else
                                    _discount_amount = 0
                                End If


                            End If
                            _retail_net_price = pf_round(_retail_price - _discount_amount + _retooling_price)
                            ' Calculate discount amount
                            _discount_summary = pf_round(_discount_amount * _quantity)

                            _retail_price_summary = pf_round(_retail_price * _quantity)

                            _retail_net_price_summary = pf_round(_retail_price_summary - _discount_summary + _retooling_price_summary, 2)


                        ' Setting the discount summary switches the line to amount mode and
                        ' derives the unit discount from the total. Example: summary 20, quantity
                        ' 4 and price 50 give 5 per unit and 10 percent. With a zero price or zero
                        ' quantity every discount value and both retail summaries are cleared, and
                        ' the net price falls back to the retail price.
                        Case "set_discount_summary"
                            _discount_type = "amount"
                            If _retail_price <> 0 And _quantity <> 0 Then
                                ' Uses the retail summary already stored. It is not recomputed
                                ' from price and quantity in this case.
                                _retail_net_price_summary = pf_round(_retail_price_summary - _discount_summary + _retooling_price_summary, 2)

                                _discount_amount = pf_round(_discount_summary / _quantity)

                                _discount_percent = pf_round(100 / _retail_price * _discount_amount)

                                _retail_net_price = pf_round(_retail_price - _discount_amount + _retooling_price, 2)
                            Else
                                _discount_summary = 0
                                _discount_percent = 0
                                _discount_amount = 0
                                _retail_net_price = _retail_price
                                _retail_price_summary = 0
                                _retail_net_price_summary = 0
                            End If

                        ' Only the purchase summary follows. Retail and discount values are left
                        ' as they are.
                        Case "set_purchase_price"
                            _purchase_price_summary = pf_round(_purchase_price * _quantity)

                        Case "set_purchase_price_summary"
                            ' The unit purchase price is derived only when both the total and the
                            ' quantity are non-zero. Otherwise the previous unit price stays as it
                            ' was.
                            If _purchase_price_summary <> 0 And _quantity <> 0 Then
                                ' Example: summary 30 and quantity 4 give 7.5, which pf_round
                                ' turns into 8 when decimal_places is 0.
                                _purchase_price = pf_round(_purchase_price_summary / _quantity)

                            End If

                        Case "set_weight"
                            ' Here the product is stored without rounding.
                            _weight_summary = (_weight * _quantity)


                        Case "set_weight_summary"
                            ' The unit weight is derived only when both the total and the quantity
                            ' are non-zero. Otherwise the previous unit weight stays.
                            If _weight_summary <> 0 And _quantity <> 0 Then
                                ' Example: summary 10 and quantity 4 give 2.5, which stays 2.5
                                ' when decimal_places is 1 or more.
                                _weight = pf_round(_weight_summary / _quantity)
                            End If
                    End Select

                Catch ex As Exception
                    Throw ex
                End Try
            End Sub

            Public Sub load_position(id As Guid) Implements IReceipt_Position.load_position
            End Sub

            Public Sub new_position() Implements IReceipt_Position.new_position
            End Sub

            Public Sub save_position(ask As Boolean) Implements IReceipt_Position.save_position
            End Sub

            Public Sub delete_position(id As Guid) Implements IReceipt_Position.delete_position
            End Sub


        End Class

    End Class

End Namespace
