Imports ixledor.database

Namespace data
''' <summary>
''' Container for the master-data classes. Most of them report changes through prs_Property_Changed,
''' inherited from cls_functions.
''' </summary>
Public Class masterdata

    ''' <summary>
    ''' Number range record. Its properties store values directly, without prs_Property_Changed.
    ''' Number and Fixed_length are strings and are only converted to numbers in the two shared
    ''' functions below.
    ''' </summary>
    Class cls_receipt_numbers
        Inherits cls_functions

        ''' <summary>
        ''' Key of the range row that was read. pusf_add_one_to_current_receiptnumber writes the
        ''' advanced counter back under this value, so it must come from the same query result.
        ''' </summary>
        Private _id As Guid
        ''' <summary>
        ''' Client and location of the range. The queries always filter on the client, and filter on
        ''' the location only when a non-empty location is passed.
        ''' </summary>
        Private _id_client As Guid
        Private _id_location As Guid
        ''' <summary>
        ''' Receipt type of the range. The queries match the column receipt against the type
        ''' argument, not against this field.
        ''' </summary>
        Private _type As String
        ''' <summary>
        ''' Start date of the range. Of all ranges of a client and type, the one with the latest
        ''' start date that is not after the receipt date is chosen.
        ''' </summary>
        Private _start_date As Date
        ''' <summary>
        ''' Prefix that is placed first in the built number.
        ''' </summary>
        Private _start As String
        ''' <summary>
        ''' Placed between the prefix and the digits in the built number.
        ''' </summary>
        Private _binding_character As String
        ''' <summary>
        ''' The counter as text. It is read as a number with CDbl or CInt when the number is built,
        ''' and is incremented by one through late-bound arithmetic when the range is advanced.
        ''' </summary>
        Private _number As String
        ''' <summary>
        ''' Digit count of the numeric part, held as text. A value above zero pads the counter with
        ''' leading zeros to exactly that many digits, and zero leaves it unpadded.
        ''' </summary>
        Private _fixed_lenght As String

        ''' <summary>
        ''' Plain record properties. None of them validates or converts its value, so whatever
        ''' pus_fill_class or a caller assigns is kept as given.
        ''' </summary>
        Property Id() As Guid
            Get
                Return _id
            End Get
            Set(ByVal value As Guid)
                _id = value
            End Set
        End Property

        Property Id_client() As Guid
            Get
                Return _id_client
            End Get
            Set(ByVal value As Guid)
                _id_client = value
            End Set
        End Property

        Property Id_location() As Guid
            Get
                Return _id_location
            End Get
            Set(ByVal value As Guid)
                _id_location = value
            End Set
        End Property

        Property Type() As String
            Get
                Return _type
            End Get
            Set(ByVal value As String)
                _type = value
            End Set
        End Property

        Property Start_date() As Date
            Get
                Return _start_date
            End Get
            Set(ByVal value As Date)
                _start_date = value
            End Set
        End Property

        Property Start() As String
            Get
                Return _start
            End Get
            Set(ByVal value As String)
                _start = value
            End Set
        End Property

        Property Binding_character() As String
            Get
                Return _binding_character
            End Get
            Set(ByVal value As String)
                _binding_character = value
            End Set
        End Property

        Property Number() As String
            Get
                Return _number
            End Get
            Set(ByVal value As String)
                _number = value
            End Set
        End Property

        Property Fixed_length() As String
            Get
                Return _fixed_lenght
            End Get
            Set(ByVal value As String)
                _fixed_lenght = value
            End Set
        End Property

        ''' <summary>
        ''' Builds the receipt number that is current for a receipt type, date, client and optional
        ''' location. It only reads: the stored counter is not changed here. Exceptions from the
        ''' query or the number conversion reach the caller.
        ''' </summary>
        Public Shared Function pusf_get_current_receiptnumber(ByVal type As String, ByVal type_date As Date,
                                                              ByVal id_client As Guid,
                                                              ByVal id_location As Guid) As String
            ' Reading does not advance the counter, so repeated calls with the same arguments give
            ' the same text until pusf_add_one_to_current_receiptnumber has run for that range.
            Try
                ' A new, empty record that is passed to pus_fill_class together with the query.
                ' Every value used below is read from it afterwards.
                Dim cRN As New cls_receipt_numbers
                ' TOP(1) together with the ORDER BY appended below returns only the newest
                ' matching range. Each appended condition relies on the text before it ending in
                ' "WHERE " or "AND ".
                Dim cmd As String = "SELECT TOP(1) * FROM tbl_sys_masterdata_numbers WHERE "
                ' A location filter is added only when a location is given. With Guid.Empty,
                ' ranges of every location of the client compete, and the one with the latest
                ' start date wins.
                If Not id_location = Guid.Empty Then
                    ' Ends with AND, so the client condition, which is always present, can follow
                    ' directly.
                    cmd &= "id_location = @Param2 AND "
                End If

                ' Picks the range in force on type_date: the newest start_date that is not after
                ' it. A range starting exactly on type_date already applies.
                cmd &= "id_client = @Param1 AND receipt = @Param3 AND start_date <= @Param4 " &
                       "ORDER BY start_date DESC"
                ' The values travel as parameters rather than inside the query text, so type and
                ' ids cannot change the SQL itself. No connection is set here; the command is
                ' handed to pus_fill_class with its parameters.
                Dim SQL As New SqlClient.SqlCommand(cmd)
                With SQL.Parameters
                    ' The placeholder names here must match those in cmd. Both functions use the
                    ' same four names for the same values.
                    .AddWithValue("@Param1", id_client)
                    ' @Param2 is always added, even when the query text above has no location
                    ' clause.
                    .AddWithValue("@Param2", id_location)
                    ' type is compared with the column receipt.
                    .AddWithValue("@Param3", type)
                    ' type_date is the upper bound for start_date, which decides which range is in
                    ' force.
                    .AddWithValue("@Param4", type_date)
                End With

                ' After this call, cRN holds the selected range. Its Start, Binding_character,
                ' Number and Fixed_length are the only values the text below is built from.
                ixledor.[global].variables.cls_database_global.pus_fill_class(Of cls_receipt_numbers)(cRN, SQL, Nothing)

                ' Holds the numeric part before it is turned into text.
                Dim num As Integer = 0
                ' Fixed_length and Number are held as strings and converted here. With
                ' Fixed_length "4" and Number "17", num is 10^4 + 17 = 10017, of which the last
                ' four digits "0017" are used. With Fixed_length "0", Number "17" is used as it
                ' stands, giving 17. num is an Integer, so from a length of 10 upward 10^length
                ' is beyond its range and CInt throws OverflowException.
                If CDbl(cRN.Fixed_length) > 0 Then
                    ' 10 ^ length is a 1 followed by length zeros. Adding the counter gives a
                    ' number whose last length digits are the zero-padded counter, and the Return
                    ' below cuts off that leading 1.
                    num = CInt(10 ^ CDbl(cRN.Fixed_length) + CDbl(cRN.Number))
                Else
                    ' Without padding, the counter is converted straight to Integer, so Number
                    ' must hold a value that CInt accepts.
                    num = CInt(cRN.Number)
                End If

                ' The result is prefix, binding character and number, with no separator of its
                ' own. Start "RE", Binding_character "-" and num 17 give "RE-17". VB's & treats a
                ' Nothing operand as an empty string, so an unset prefix or binding character
                ' simply drops out.
                Return cRN.Start & cRN.Binding_character & If(CDbl(cRN.Fixed_length) > 0, num.ToString.Substring(num.ToString.Length - CInt(cRN.Fixed_length)), num.ToString)

            Catch ex As Exception
                ' Passes the caught exception on; nothing is logged or undone here.
                Throw (ex)
            End Try
        End Function

        ''' <summary>
        ''' Advances the counter of the range that is current for the same arguments by one, and
        ''' writes it back to tbl_sys_masterdata_numbers. It returns True whenever no exception
        ''' occurs and never returns False.
        ''' </summary>
        Public Shared Function pusf_add_one_to_current_receiptnumber(ByVal type As String, ByVal type_date As Date,
                                                                     ByVal id_client As Guid,
                                                                     ByVal id_location As Guid) As Boolean
            ' The range is looked up again from the arguments instead of being taken from the get
            ' function. The same four arguments must therefore be passed to both functions.
            Try
                ' Filled from the database below, then incremented and saved. It is not returned
                ' to the caller.
                Dim cRN As New cls_receipt_numbers
                ' This selection must stay identical to the one in pusf_get_current_receiptnumber.
                ' Otherwise the number that was read and the number that is advanced can belong to
                ' different ranges.
                Dim cmd As String = "SELECT TOP(1) * FROM tbl_sys_masterdata_numbers WHERE "
                ' The same test as in the get function, written with <> instead of Not ... =.
                If id_location <> Guid.Empty Then
                    cmd &= "id_location = @Param2 AND "
                End If

                cmd &= "id_client = @Param1 AND receipt = @Param3 AND start_date <= @Param4 " &
                       "ORDER BY start_date DESC"

                ' Parameters are bound exactly as in pusf_get_current_receiptnumber, including
                ' @Param2 when the query text has no location clause.
                Dim SQL As New SqlClient.SqlCommand(cmd)
                With SQL.Parameters
                    .AddWithValue("@Param1", id_client)
                    .AddWithValue("@Param2", id_location)
                    .AddWithValue("@Param3", type)
                    .AddWithValue("@Param4", type_date)
                End With

                ' The record filled here is both the source of the old counter and the object that
                ' is saved below.
                ixledor.[global].variables.cls_database_global.pus_fill_class(Of cls_receipt_numbers)(cRN, SQL, Nothing)
                With cRN
                    ' Number is a String, so += 1 goes through VB's late conversion. "17" becomes
                    ' "18", and "0017" also becomes "18", because leading zeros are lost in the
                    ' numeric round trip.
                    .Number += 1
                End With

                ' Key list for the save: one entry pairing column ID with the id of the range just
                ' read.
                Dim _item_value As New List(Of cls_item_value)
                ' The row is written back under the ID read by the query above, so only that
                ' range's counter moves.
                _item_value.Add(New cls_item_value With {.item = "ID", .value = cRN.Id})
                ' cRN is saved to tbl_sys_masterdata_numbers. The table name here and the one in
                ' the query above must agree.
                ixledor.[global].variables.cls_database_global.pus_save_class(Of cls_receipt_numbers)(cRN, "tbl_sys_masterdata_numbers", Nothing, _item_value, False)

                ' Reached only when the lookup and the save both returned without an exception.
                Return True
            Catch ex As Exception
                ' Rethrows, so the caller sees a failure as an exception and never as a False
                ' result.
                Throw (ex)
            End Try
        End Function
    End Class

    ''' <summary>
    ''' Country record with ISO codes, currency, currency sign and an EU flag. It holds values only
    ''' and has no database or calculation code of its own.
    ''' </summary>
    Class cls_country
        Inherits cls_functions

        Property country() As String
            Get
                Return _country
            End Get
            Set(ByVal value As String)
                ' Inside a setter, MethodBase.GetCurrentMethod().Name is the accessor's name, so
                ' "set_country" is passed here, not "country". Every setter in this class passes
                ' its name this way.
                prs_Property_Changed(_country, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        ''' <summary>
        ''' iso, iso2 and iso3 are independent text fields. Setting one does not fill the others.
        ''' </summary>
        Property iso() As String
            Get
                Return _iso
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_iso, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property
        Property iso2() As String
            Get
                Return _iso2
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_iso2, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property
        Property iso3() As String
            Get
                Return _iso3
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_iso3, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property
        Property currency() As String
            Get
                Return _currency
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_currency, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property
        Property currency_sign() As String
            Get
                Return _currency_sign
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_currency_sign, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property
        ''' <summary>
        ''' A new instance starts with eu set to False until it is assigned.
        ''' </summary>
        Property eu() As Boolean
            Get
                Return _eu
            End Get
            Set(ByVal value As Boolean)
                prs_Property_Changed(_eu, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        ''' <summary>
        ''' The backing fields are declared after the properties, and this order has no effect.
        ''' </summary>
        Private _country As String
        Private _iso As String
        Private _iso2 As String
        Private _iso3 As String
        Private _currency As String
        Private _currency_sign As String
        Private _eu As Boolean

    End Class

    ''' <summary>
    ''' Article master record: numbers, texts with RTF versions, prices, dimensions, costing values
    ''' and type flags. Apart from puf_article it only stores values, and no setter derives one
    ''' field from another.
    ''' </summary>
    Class cls_article
        Inherits cls_functions
        ''' <summary>
        ''' Keys of the article and of the client and location it belongs to.
        ''' </summary>
        Private _id As Guid
        Private _id_client As Guid
        Private _id_location As Guid
        ''' <summary>
        ''' The group is held both as id_article_group and as the text article_group. Setting one
        ''' does not update the other.
        ''' </summary>
        Private _id_article_group As Guid
        Private _article_group As String
        Private _article_number As String
        Private _article_title As String
        Private _article_description As String
        ''' <summary>
        ''' The plain and RTF versions of the additional and long text are separate fields with
        ''' separate setters. This differs from cls_address_article, where the RTF setter also
        ''' writes the plain text.
        ''' </summary>
        Private _article_additional_text As String
        Private _rtf_article_additional_text As String
        Private _article_long_text As String
        Private _rtf_article_long_text As String
        ''' <summary>
        ''' Prices are Decimal, so sums and differences of them keep exact decimal digits.
        ''' </summary>
        Private _retail_price As Decimal
        Private _purchase_price As Decimal
        Private _currency As String
        Private _unit As String
        ''' <summary>
        ''' Dimensions and weight are plain numbers, and their units are kept as text in
        ''' dimension_unit and weight_unit.
        ''' </summary>
        Private _height As Decimal
        Private _width As Decimal
        Private _depth As Decimal
        Private _dimension_unit As String
        Private _weight As Decimal
        Private _weight_unit As String
        Private _typ As String
        Private _remark As String
        Private _warning As String
        ''' <summary>
        ''' The retooling and costing fields below are stored independently. This class computes
        ''' none of them, so costs_price and total_costs_price hold whatever was set.
        ''' </summary>
        Private _retooling_price As Decimal
        Private _version As String
        Private _operations_price As Decimal
        Private _material_number As String
        Private _material_price As Decimal
        Private _processing_price As Decimal
        Private _surcharge_reduction_percent As Decimal
        Private _surcharge_reduction_price As Decimal
        Private _manufacturing_price As Decimal
        Private _other_costs_text As String
        Private _other_costs_price As Decimal
        Private _costs_price As Decimal
        Private _surcharge_reduction_percent2 As Decimal
        Private _surcharge_reduction_price2 As Decimal
        Private _total_costs_price As Decimal
        Private _retooling_set_price As Decimal
        Private _retooling_surcharge_reduction_percent As Decimal
        Private _retooling_surcharge_reduction_price As Decimal
        Private _retooling_costs_price As Decimal
        Private _internal_remark As String
        ''' <summary>
        ''' Type flags that start False on a new instance. More than one may be True at the same
        ''' time.
        ''' </summary>
        Private _serialnumber_article As Boolean
        Private _sale_article As Boolean
        Private _purchase_article As Boolean
        Private _transport_article As Boolean

        ''' <summary>
        ''' Every setter in this class reports through prs_Property_Changed; all but
        ''' transport_article pass the accessor name.
        ''' </summary>
        Property id() As Guid
            Get
                Return _id
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_id, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property id_client() As Guid
            Get
                Return _id_client
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_id_client, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property id_location() As Guid
            Get
                Return _id_location
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_id_location, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property id_article_group() As Guid
            Get
                Return _id_article_group
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_id_article_group, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property article_group() As String
            Get
                Return _article_group
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_article_group, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property article_number() As String
            Get
                Return _article_number
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_article_number, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property article_title() As String
            Get
                Return _article_title
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_article_title, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property article_description() As String
            Get
                Return _article_description
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_article_description, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property article_additional_text() As String
            Get
                Return _article_additional_text
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_article_additional_text, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property rtf_article_additional_text() As String
            Get
                Return _rtf_article_additional_text
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_rtf_article_additional_text, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property article_long_text() As String
            Get
                Return _article_long_text
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_article_long_text, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property rtf_article_long_text() As String
            Get
                Return _rtf_article_long_text
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_rtf_article_long_text, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property retail_price() As Decimal
            Get
                Return _retail_price
            End Get
            Set(ByVal value As Decimal)
                prs_Property_Changed(_retail_price, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property purchase_price() As Decimal
            Get
                Return _purchase_price
            End Get
            Set(ByVal value As Decimal)
                prs_Property_Changed(_purchase_price, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property currency() As String
            Get
                Return _currency
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_currency, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property unit() As String
            Get
                Return _unit
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_unit, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property height() As Decimal
            Get
                Return _height
            End Get
            Set(ByVal value As Decimal)
                prs_Property_Changed(_height, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property width() As Decimal
            Get
                Return _width
            End Get
            Set(ByVal value As Decimal)
                prs_Property_Changed(_width, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property depth() As Decimal
            Get
                Return _depth
            End Get
            Set(ByVal value As Decimal)
                prs_Property_Changed(_depth, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property dimension_unit() As String
            Get
                Return _dimension_unit
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_dimension_unit, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property weight() As Decimal
            Get
                Return _weight
            End Get
            Set(ByVal value As Decimal)
                prs_Property_Changed(_weight, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property weight_unit() As String
            Get
                Return _weight_unit
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_weight_unit, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property typ() As String
            Get
                Return _typ
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_typ, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property remark() As String
            Get
                Return _remark
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_remark, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property warning() As String
            Get
                Return _warning
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_warning, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property retooling_price() As Decimal
            Get
                Return _retooling_price
            End Get
            Set(ByVal value As Decimal)
                prs_Property_Changed(_retooling_price, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property version() As String
            Get
                Return _version
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_version, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        ''' <summary>
        ''' From here on the properties are ordered differently from the fields. This has no effect
        ''' on behaviour.
        ''' </summary>
        Property manufacturing_price() As Decimal
            Get
                Return _manufacturing_price
            End Get
            Set(ByVal value As Decimal)
                prs_Property_Changed(_manufacturing_price, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property material_price() As Decimal
            Get
                Return _material_price
            End Get
            Set(ByVal value As Decimal)
                prs_Property_Changed(_material_price, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property processing_price() As Decimal
            Get
                Return _processing_price
            End Get
            Set(ByVal value As Decimal)
                prs_Property_Changed(_processing_price, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property surcharge_reduction_percent() As Decimal
            Get
                Return _surcharge_reduction_percent
            End Get
            Set(ByVal value As Decimal)
                prs_Property_Changed(_surcharge_reduction_percent, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property surcharge_reduction_price() As Decimal
            Get
                Return _surcharge_reduction_price
            End Get
            Set(ByVal value As Decimal)
                prs_Property_Changed(_surcharge_reduction_price, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property material_number() As String
            Get
                Return _material_number
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_material_number, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property operations_price() As Decimal
            Get
                Return _operations_price
            End Get
            Set(ByVal value As Decimal)
                prs_Property_Changed(_operations_price, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property other_costs_text() As String
            Get
                Return _other_costs_text
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_other_costs_text, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property other_costs_price() As Decimal
            Get
                Return _other_costs_price
            End Get
            Set(ByVal value As Decimal)
                prs_Property_Changed(_other_costs_price, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property costs_price() As Decimal
            Get
                Return _costs_price
            End Get
            Set(ByVal value As Decimal)
                prs_Property_Changed(_costs_price, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property surcharge_reduction_percent2() As Decimal
            Get
                Return _surcharge_reduction_percent2
            End Get
            Set(ByVal value As Decimal)
                prs_Property_Changed(_surcharge_reduction_percent2, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property surcharge_reduction_price2() As Decimal
            Get
                Return _surcharge_reduction_price2
            End Get
            Set(ByVal value As Decimal)
                prs_Property_Changed(_surcharge_reduction_price2, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property total_costs_price() As Decimal
            Get
                Return _total_costs_price
            End Get
            Set(ByVal value As Decimal)
                prs_Property_Changed(_total_costs_price, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property retooling_set_price() As Decimal
            Get
                Return _retooling_set_price
            End Get
            Set(ByVal value As Decimal)
                prs_Property_Changed(_retooling_set_price, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property retooling_surcharge_reduction_percent() As Decimal
            Get
                Return _retooling_surcharge_reduction_percent
            End Get
            Set(ByVal value As Decimal)
                prs_Property_Changed(_retooling_surcharge_reduction_percent, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property retooling_surcharge_reduction_price() As Decimal
            Get
                Return _retooling_surcharge_reduction_price
            End Get
            Set(ByVal value As Decimal)
                prs_Property_Changed(_retooling_surcharge_reduction_price, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property retooling_costs_price() As Decimal
            Get
                Return _retooling_costs_price
            End Get
            Set(ByVal value As Decimal)
                prs_Property_Changed(_retooling_costs_price, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property internal_remark() As String
            Get
                Return _internal_remark
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_internal_remark, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        ''' <summary>
        ''' serialnumber_article, sale_article, purchase_article and transport_article are
        ''' independent flags.
        ''' </summary>
        Property serialnumber_article() As Boolean
            Get
                Return _serialnumber_article
            End Get
            Set(ByVal value As Boolean)
                prs_Property_Changed(_serialnumber_article, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property sale_article() As Boolean
            Get
                Return _sale_article
            End Get
            Set(ByVal value As Boolean)
                prs_Property_Changed(_sale_article, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property purchase_article() As Boolean
            Get
                Return _purchase_article
            End Get
            Set(ByVal value As Boolean)
                prs_Property_Changed(_purchase_article, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property transport_article() As Boolean
            Get
                Return _transport_article
            End Get
            Set(ByVal value As Boolean)
                ' Unlike the other setters of this class, a literal name is passed here.
                ' prs_Property_Changed therefore receives "transport_article", while its
                ' neighbours pass accessor names such as "set_sale_article".
                prs_Property_Changed(_transport_article, value, "transport_article")
            End Set
        End Property

        ''' <summary>
        ''' Public entry to ps_article. The text is built from the current backing fields on every
        ''' call.
        ''' </summary>
        Function puf_article() As String
            ' ps_article catches its own exceptions, so this call returns a string, possibly "",
            ' and does not throw.
            Return ps_article()
        End Function

        ''' <summary>
        ''' Builds a display text from number, title, description and additional text, skipping
        ''' unset parts. Number "A-100" and title "Bolt" give "A-100 Bolt" plus a line break. The
        ''' long text is never included, and any exception yields "".
        ''' </summary>
        Private Function ps_article() As String
            ' Any exception raised during the concatenation ends in the Catch below.
            Try

                ' Starts empty, so an article without a number or texts yields "".
                Dim _m As String = ""
                ' A non-empty value is added with a trailing space, ready for the title.
                If _article_number IsNot Nothing AndAlso _article_number <> "" Then
                    _m = _article_number & " "
                End If
                ' Title, description and additional text each end with vbNewLine. With all four
                ' parts set, number and title share the first line, and description and additional
                ' text follow on their own lines, each with a line break.
                If _article_title IsNot Nothing AndAlso _article_title <> "" Then
                    _m &= _article_title & vbNewLine
                End If
                ' When no title is set, the description starts on the same line as the number, for
                ' example "A-100 " followed by the description.
                If _article_description IsNot Nothing AndAlso _article_description <> "" Then
                    _m &= _article_description & vbNewLine
                End If
                ' With only this part set, the result is that text plus one line break.
                If _article_additional_text IsNot Nothing AndAlso _article_additional_text <> "" Then
                    _m &= _article_additional_text & vbNewLine
                End If

                Return _m
            Catch ex As Exception
                ' A failure yields "" rather than a partly built text.
                Return ""
            End Try
        End Function
    End Class

    ''' <summary>
    ''' Article group record with id, client, location, name and description. It stores values only
    ''' and reports each change under the accessor name.
    ''' </summary>
    Class cls_article_group
        Inherits cls_functions

        Private _id As Guid
        Private _id_client As Guid
        Private _id_location As Guid
        ''' <summary>
        ''' Matches the article_group text that cls_article keeps next to its id_article_group.
        ''' </summary>
        Private _article_group As String
        Private _article_group_description As String
        Property id() As Guid
            Get
                Return _id
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_id, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property id_client() As Guid
            Get
                Return _id_client
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_id_client, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property id_location() As Guid
            Get
                Return _id_location
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_id_location, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property article_group() As String
            Get
                Return _article_group
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_article_group, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property article_group_description() As String
            Get
                Return _article_group_description
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_article_group_description, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Work routine record with an id and one text, exposed as ap. Its constructors decide the
    ''' isNew and isChanged flags, which this class does not declare itself.
    ''' </summary>
    Class work_routine
        Inherits cls_functions

        ''' <summary>
        ''' Written only through the id property here, so every assignment goes through
        ''' prs_Property_Changed.
        ''' </summary>
        Private _id As Guid

        ''' <summary>
        ''' Parameterless construction leaves both flags False and does not assign an id.
        ''' </summary>
        Sub New()
            isNew = False
            isChanged = False
        End Sub
        ''' <summary>
        ''' New(True) gives a record that counts as new and changed. New(False) gives a record with
        ''' a fresh id and both flags False.
        ''' </summary>
        Sub New(ByVal _new As Boolean)
            ' id is set before the flags, so the flag values below are the final ones, whatever
            ' the id setter did to them.
            id = Guid.NewGuid
            ' A single-line If: the Else part starts with an empty statement, so False sets both
            ' flags False and True sets both True.
            If _new = True Then isNew = True : isChanged = True Else : isNew = False : isChanged = False
        End Sub

        ''' <summary>
        ''' Only ap reads or writes this field.
        ''' </summary>
        Private _work_routine As String

        ''' <summary>
        ''' The id setter passes the literal "id" rather than the accessor name used in the earlier
        ''' classes.
        ''' </summary>
        Property id() As Guid
            Get
                Return _id
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_id, value, "id")
            End Set
        End Property

        Property ap() As String
            Get
                Return _work_routine
            End Get
            Set(ByVal value As String)
                ' The change is reported under "work_routine", not under the property's own name.
                prs_Property_Changed(_work_routine, value, "work_routine")
            End Set
        End Property

    End Class

    ''' <summary>
    ''' The only class in this file marked Serializable.
    ''' </summary>
    <Serializable()> Class work_routine_group
        Inherits cls_functions

        ''' <summary>
        ''' The second constructor sets it through the id property, so that assignment is reported
        ''' like any other change.
        ''' </summary>
        Private _id As Guid

        ''' <summary>
        ''' Leaves id as Guid.Empty and both flags False.
        ''' </summary>
        Sub New()
            isNew = False
            isChanged = False
        End Sub
        Sub New(ByVal _new As Boolean)
            ' Same order as in work_routine: the id first, then the flags, so the flags win.
            id = Guid.NewGuid
            If _new = True Then isNew = True : isChanged = True Else : isNew = False : isChanged = False
        End Sub

        ''' <summary>
        ''' Only aq reads or writes this field.
        ''' </summary>
        Private _work_routine_group As String

        ''' <summary>
        ''' Integer sort key, 0 until set.
        ''' </summary>
        Private _sorting As Integer

        Property id() As Guid
            Get
                Return _id
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_id, value, "id")
            End Set
        End Property

        Property aq() As String
            Get
                Return _work_routine_group
            End Get
            Set(ByVal value As String)
                ' The change is reported under "work_routine_group", not under the property's own
                ' name.
                prs_Property_Changed(_work_routine_group, value, "work_routine_group")
            End Set
        End Property

        ''' <summary>
        ''' Reported under its own name, "sorting".
        ''' </summary>
        Property sorting() As Integer
            Get
                Return _sorting
            End Get
            Set(ByVal value As Integer)
                prs_Property_Changed(_sorting, value, "sorting")
            End Set
        End Property

    End Class
    ''' <summary>
    ''' Operation group record with its own load, save and delete against TableName, always keyed by
    ''' Id_OperationGroup.
    ''' </summary>
    Class OperationGroup

        Inherits cls_functions

        ''' <summary>
        ''' Shared by LoadClass, SaveClass, DeleteClass and lst_OperationGroup, so changing it moves
        ''' all four to another table.
        ''' </summary>
        Public Const TableName As String = "tbl_md_OperationGroup"

        ''' <summary>
        ''' Key of the row. Load, save and delete all select by this value alone.
        ''' </summary>
        Private _Id_OperationGroup As Guid
        Private _Id_Client As Guid
        Private _Id_Location As Guid
        Private _Number As String
        Private _Name As String
        Private _Comment As String
        Private _Sorting As Integer
        ''' <summary>
        ''' The Integer fields start at 0 and the flags below start at False on a new instance.
        ''' </summary>
        Private _LeadTime As Integer
        Private _ExternalService As Boolean
        Private _CapacityPlanning As Boolean
        Private _Rework As Boolean
        Private _FreeOperation As Boolean

        ''' <summary>
        ''' Setters here pass the property names as literals, so the reported name equals the
        ''' property name.
        ''' </summary>
        Property Id_OperationGroup() As Guid
            Get
                Return _Id_OperationGroup
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_Id_OperationGroup, value, "Id_OperationGroup")
            End Set
        End Property

        Property Id_Client() As Guid
            Get
                Return _Id_Client
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_Id_Client, value, "Id_Client")
            End Set
        End Property

        Property Id_Location() As Guid
            Get
                Return _Id_Location
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_Id_Location, value, "Id_Location")
            End Set
        End Property

        Property Number() As String
            Get
                Return _Number
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_Number, value, "Number")
            End Set
        End Property

        Property Name() As String
            Get
                Return _Name
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_Name, value, "Name")
            End Set
        End Property

        Property Comment() As String
            Get
                Return _Comment
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_Comment, value, "Comment")
            End Set
        End Property

        Property Sorting() As Integer
            Get
                Return _Sorting
            End Get
            Set(ByVal value As Integer)
                prs_Property_Changed(_Sorting, value, "Sorting")
            End Set
        End Property

        Property LeadTime() As Integer
            Get
                Return _LeadTime
            End Get
            Set(ByVal value As Integer)
                prs_Property_Changed(_LeadTime, value, "LeadTime")
            End Set
        End Property

        Property ExternalService() As Boolean
            Get
                Return _ExternalService
            End Get
            Set(ByVal value As Boolean)
                prs_Property_Changed(_ExternalService, value, "ExternalService")
            End Set
        End Property

        Property CapacityPlanning() As Boolean
            Get
                Return _CapacityPlanning
            End Get
            Set(ByVal value As Boolean)
                prs_Property_Changed(_CapacityPlanning, value, "CapacityPlanning")
            End Set
        End Property

        Property Rework() As Boolean
            Get
                Return _Rework
            End Get
            Set(ByVal value As Boolean)
                prs_Property_Changed(_Rework, value, "Rework")
            End Set
        End Property

        Property FreeOperation() As Boolean
            Get
                Return _FreeOperation
            End Get
            Set(ByVal value As Boolean)
                prs_Property_Changed(_FreeOperation, value, "FreeOperation")
            End Set
        End Property

        Sub New()
            ' A new Guid is assigned straight to the field, so construction reports no change for
            ' it. LoadClass and DeleteClass replace it when given an id.
            _Id_OperationGroup = Guid.NewGuid
        End Sub

        ''' <summary>
        ''' Pass an id to load that row into this object. Called without one, it loads the row
        ''' matching the id already held.
        ''' </summary>
        Public Sub LoadClass(Optional ByVal _Id As Guid = Nothing)
            Try
                ' A Guid compared with Nothing is compared with Guid.Empty. Leaving out _Id
                ' therefore keeps the current Id_OperationGroup, which after New is a fresh Guid
                ' that no stored row will have.
                If Not _Id = Nothing Then Id_OperationGroup = _Id
                ' A one-entry key list: column Id_OperationGroup paired with the value to load.
                Dim _ItemValue As New List(Of cls_item_value)
                _ItemValue.Add(New cls_item_value With {.item = "Id_OperationGroup", .value = Id_OperationGroup})
                ' Fills Me in place from TableName, using the key list.
                variables.cls_database_global.pus_fill_class(Of OperationGroup)(Me, TableName, Nothing, _ItemValue, Nothing, Nothing)
                ' Runs after the fill, so it acts on the values just loaded.
                Me.pus_AcceptChanges()
            Catch ex As Exception
                ' Rethrows. When the fill fails, pus_AcceptChanges is not reached.
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Writes this object keyed by Id_OperationGroup. No pus_AcceptChanges call follows the
        ''' save.
        ''' </summary>
        Public Sub SaveClass(Optional ByVal _Id As Guid = Nothing)
            Try
                ' An id passed here replaces the current one through the tracked setter before the
                ' key list is built, so the save targets that id.
                If Not _Id = Nothing Then Id_OperationGroup = _Id
                Dim _ItemValue As New List(Of cls_item_value)
                _ItemValue.Add(New cls_item_value With {.item = "Id_OperationGroup", .value = Id_OperationGroup})
                ' Writes Me to TableName under the key list built above.
                variables.cls_database_global.pus_save_class(Me, TableName, Nothing, _ItemValue, Nothing, False, False)
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Deletes by id without reading or writing any other field of this object.
        ''' </summary>
        Public Sub DeleteClass(Optional ByVal _Id As Guid = Nothing)
            Try
                ' Deletes only the row matching Id_OperationGroup. The object itself keeps its
                ' values.
                If Not _Id = Nothing Then Id_OperationGroup = _Id
                Dim _ItemValue As New List(Of cls_item_value)
                _ItemValue.Add(New cls_item_value With {.item = "Id_OperationGroup", .value = Id_OperationGroup})
                ' Only the table name and the key list are passed, so none of this object's other
                ' values reach the delete.
                variables.cls_database_global.puf_delete_class(TableName, _ItemValue, False)
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Shared: creates a list and has pus_fill_class fill it from TableName.
        ''' </summary>
        Public Shared Function lst_OperationGroup() As List(Of OperationGroup)
            Try
                Dim _lst As New List(Of OperationGroup)
                ' No key list is passed, unlike LoadClass, so the selection is not narrowed by id,
                ' client or location in this call.
                variables.cls_database_global.pus_fill_class(Of OperationGroup)(_lst, TableName, Nothing, Nothing, Nothing, Nothing, True)
                Return _lst
            Catch ex As Exception
                ' Rethrows, so a failed fill returns no list to the caller.
                Throw ex
            End Try
        End Function

    End Class

    ''' <summary>
    ''' Serial number entry linked to an article through Id_article, with supplier and manufacturer
    ''' texts. Each setter reports under its own property name, given as a literal.
    ''' </summary>
    Class cls_article_serialnumbers
        Inherits cls_functions

        Private _id As Guid
        ''' <summary>
        ''' Holds the article key. Nothing in this class checks that it refers to an existing
        ''' article.
        ''' </summary>
        Private _id_article As Guid
        Private _serialnumber As String
        Private _supplier As String
        Private _manufacturer As String

        Property Id() As Guid
            Get
                Return _id
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_id, value, "Id")
            End Set
        End Property

        Property Id_article() As Guid
            Get
                Return _id_article
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_id_article, value, "Id_article")
            End Set
        End Property

        Property Serialnumber() As String
            Get
                Return _serialnumber
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_serialnumber, value, "Serialnumber")
            End Set
        End Property

        Property Supplier() As String
            Get
                Return _supplier
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_supplier, value, "Supplier")
            End Set
        End Property

        Property Manufacturer() As String
            Get
                Return _manufacturer
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_manufacturer, value, "Manufacturer")
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Address record holding general data plus separate customer, supplier and carrier blocks.
    ''' Each block has its own delivery and invoice address fields, payment terms and bank data.
    ''' </summary>
    Class cls_address
        Inherits cls_functions

        ''' <summary>
        ''' Not initialised here, so it is Nothing until a caller assigns a list.
        ''' </summary>
        Public lst_address_addition As List(Of cls_address_addition)

        ''' <summary>
        ''' Keys of this address and of the client, branch and location it belongs to.
        ''' </summary>
        Private _id As Guid
        Private _id_client As Guid
        Private _id_branch As Guid
        Private _id_location As Guid
        ''' <summary>
        ''' Besides its own id, the record keeps id_address and five links to other addresses:
        ''' delivery and invoice for customer and supplier, and invoice only for carrier.
        ''' </summary>
        Private _id_address As Guid
        Private _id_customer_delivery_address As Guid
        Private _id_customer_invoice_address As Guid
        Private _id_supplier_delivery_address As Guid
        Private _id_supplier_invoice_address As Guid
        Private _id_carrier_invoice_address As Guid
        ''' <summary>
        ''' Integer type code. Its values are not interpreted in this class.
        ''' </summary>
        Private _type As Integer
        Private _invoice_address As Boolean
        Private _delivery_address As Boolean
        ''' <summary>
        ''' The record carries its own number and one number per role, plus an "our" number for each
        ''' role, all as text.
        ''' </summary>
        Private _address_number As String
        Private _customer_number As String
        Private _supplier_number As String
        Private _carrier_number As String
        Private _our_customer_supplier_number As String
        Private _our_supplier_customer_number As String
        Private _our_carrier_customer_number As String
        ''' <summary>
        ''' Role flags, which may be set in any combination. Each role has its own block of address,
        ''' payment and bank fields below, and those fields stay stored whether or not the flag is
        ''' set.
        ''' </summary>
        Private _customer As Boolean
        Private _supplier As Boolean
        Private _carrier As Boolean
        ''' <summary>
        ''' Employee, sales representative and dispatcher are each held as an id and a display text.
        ''' Setting one does not update the other.
        ''' </summary>
        Private _id_employee As Guid
        Private _employee As String
        Private _id_sales_representative As Guid
        Private _sales_representative As String
        ''' <summary>
        ''' The general address fields. The role blocks below repeat them under a prefix.
        ''' </summary>
        Private _salutation As String
        Private _title As String
        Private _firstname As String
        Private _name As String
        Private _name2 As String
        Private _additional As String
        Private _contact_person As String
        Private _street As String
        Private _postcode As String
        Private _town As String
        Private _post_office_box_postcode As String
        Private _post_office_box As String
        Private _country As String
        Private _letter_salutation As String
        Private _telephone As String
        Private _telephone2 As String
        Private _mobile As String
        Private _mobile2 As String
        Private _fax As String
        Private _web As String
        Private _email As String
        Private _email2 As String
        Private _memo As String
        Private _warning_text As String
        ''' <summary>
        ''' Decimal percentage. The customer invoice block has its own customer_invoice_vat_percent.
        ''' </summary>
        Private _vat_percent As Decimal

        Private _language As String
        Private _currency As String
        ''' <summary>
        ''' Integer, 0 until set.
        ''' </summary>
        Private _decimal_places As Integer

        ''' <summary>
        ''' Customer delivery block: seventeen fields from salutation to email. The customer invoice
        ''' block that follows matches them one for one.
        ''' </summary>
        Private _customer_delivery_salutation As String
        Private _customer_delivery_title As String
        Private _customer_delivery_firstname As String
        Private _customer_delivery_name As String
        Private _customer_delivery_name2 As String
        Private _customer_delivery_additional As String
        Private _customer_delivery_contact_person As String
        Private _customer_delivery_street As String
        Private _customer_delivery_postcode As String
        Private _customer_delivery_town As String
        Private _customer_delivery_post_office_box_postcode As String
        Private _customer_delivery_post_office_box As String
        Private _customer_delivery_country As String
        Private _customer_delivery_letter_salutation As String
        Private _customer_delivery_telephone As String
        Private _customer_delivery_fax As String
        Private _customer_delivery_email As String

        Private _customer_invoice_salutation As String
        Private _customer_invoice_title As String
        Private _customer_invoice_firstname As String
        Private _customer_invoice_name As String
        Private _customer_invoice_name2 As String
        Private _customer_invoice_additional As String
        Private _customer_invoice_contact_person As String
        Private _customer_invoice_street As String
        Private _customer_invoice_postcode As String
        Private _customer_invoice_town As String
        Private _customer_invoice_post_office_box_postcode As String
        Private _customer_invoice_post_office_box As String
        Private _customer_invoice_country As String
        Private _customer_invoice_letter_salutation As String
        Private _customer_invoice_telephone As String
        Private _customer_invoice_fax As String
        Private _customer_invoice_email As String

        ''' <summary>
        ''' Each role has its own warning text in addition to the general warning_text.
        ''' </summary>
        Private _customer_warning_text As String

        ''' <summary>
        ''' Payment terms per role: a text, two pairs of day count and discount, net days and a
        ''' debit flag. They repeat the fields of cls_terms_of_payment but are copies held on the
        ''' address, and nothing here links them to such a record.
        ''' </summary>
        Private _customer_terms_of_payment As String
        Private _customer_cash_day_1 As Integer
        Private _customer_cash_discount_1 As Decimal
        Private _customer_cash_day_2 As Integer
        Private _customer_cash_discount_2 As Decimal
        Private _customer_net_day As Integer
        Private _customer_debit As Boolean
        Private _customer_terms_of_delivery As String
        Private _customer_accounting_number As String
        Private _customer_booking_account As String
        Private _customer_tax_id As String
        Private _customer_tax_number As String

        ''' <summary>
        ''' Invoice-side tax id and tax number, kept separately from customer_tax_id and
        ''' customer_tax_number.
        ''' </summary>
        Private _customer_invoice_tax_id As String
        Private _customer_invoice_tax_number As String
        Private _customer_bad_payer As Boolean

        Private _customer_invoice_vat_percent As Decimal

        ''' <summary>
        ''' The supplier blocks repeat the customer layout field for field, with the prefix
        ''' supplier_.
        ''' </summary>
        Private _supplier_delivery_salutation As String
        Private _supplier_delivery_title As String
        Private _supplier_delivery_firstname As String
        Private _supplier_delivery_name As String
        Private _supplier_delivery_name2 As String
        Private _supplier_delivery_additional As String
        Private _supplier_delivery_contact_person As String
        Private _supplier_delivery_street As String
        Private _supplier_delivery_postcode As String
        Private _supplier_delivery_town As String
        Private _supplier_delivery_post_office_box_postcode As String
        Private _supplier_delivery_post_office_box As String
        Private _supplier_delivery_country As String
        Private _supplier_delivery_letter_salutation As String
        Private _supplier_delivery_telephone As String
        Private _supplier_delivery_fax As String
        Private _supplier_delivery_email As String

        Private _supplier_invoice_salutation As String
        Private _supplier_invoice_title As String
        Private _supplier_invoice_firstname As String
        Private _supplier_invoice_name As String
        Private _supplier_invoice_name2 As String
        Private _supplier_invoice_additional As String
        Private _supplier_invoice_contact_person As String
        Private _supplier_invoice_street As String
        Private _supplier_invoice_postcode As String
        Private _supplier_invoice_town As String
        Private _supplier_invoice_post_office_box_postcode As String
        Private _supplier_invoice_post_office_box As String
        Private _supplier_invoice_country As String
        Private _supplier_invoice_letter_salutation As String
        Private _supplier_invoice_telephone As String
        Private _supplier_invoice_fax As String
        Private _supplier_invoice_email As String

        Private _supplier_warning_text As String

        Private _supplier_terms_of_payment As String
        Private _supplier_cash_day_1 As Integer
        Private _supplier_cash_discount_1 As Decimal
        Private _supplier_cash_day_2 As Integer
        Private _supplier_cash_discount_2 As Decimal
        Private _supplier_net_day As Integer
        Private _supplier_debit As Boolean
        Private _supplier_terms_of_delivery As String

        ''' <summary>
        ''' Each role has its own pair of accounting number and booking account.
        ''' </summary>
        Private _supplier_accounting_number As String
        Private _supplier_booking_account As String

        ''' <summary>
        ''' The carrier has an invoice block only, with no delivery block.
        ''' </summary>
        Private _carrier_invoice_salutation As String
        Private _carrier_invoice_title As String
        Private _carrier_invoice_firstname As String
        Private _carrier_invoice_name As String
        Private _carrier_invoice_name2 As String
        Private _carrier_invoice_additional As String
        Private _carrier_invoice_contact_person As String
        Private _carrier_invoice_street As String
        Private _carrier_invoice_postcode As String
        Private _carrier_invoice_town As String
        Private _carrier_invoice_post_office_box_postcode As String
        Private _carrier_invoice_post_office_box As String
        Private _carrier_invoice_country As String
        Private _carrier_invoice_letter_salutation As String
        Private _carrier_invoice_telephone As String
        Private _carrier_invoice_fax As String
        Private _carrier_invoice_email As String

        Private _carrier_warning_text As String

        Private _carrier_terms_of_payment As String
        Private _carrier_cash_day_1 As Integer
        Private _carrier_cash_discount_1 As Decimal
        Private _carrier_cash_day_2 As Integer
        Private _carrier_cash_discount_2 As Decimal
        Private _carrier_net_day As Integer
        Private _carrier_debit As Boolean
        Private _carrier_terms_of_delivery As String

        Private _carrier_accounting_number As String
        Private _carrier_booking_account As String

        ''' <summary>
        ''' Backing field of the property business_hours.
        ''' </summary>
        Private _business_hour As String

        ''' <summary>
        ''' Integer status code, reported under "status".
        ''' </summary>
        Private _status As Integer

        ''' <summary>
        ''' Fields with the x_ prefix, each exposed through its own property.
        ''' </summary>
        Private _x_unloading As String
        Private _x_warning_text As String
        Private _x_delivery_unloading As String
        Private _x_delivery_warning_text As String
        Private _x_exploitation_contract As Boolean
        ''' <summary>
        ''' Holds the default Date value until it is set.
        ''' </summary>
        Private _x_exploitation_contract_date As Date
        ''' <summary>
        ''' Integer ids, unlike the Guid keys above.
        ''' </summary>
        Private _x_id As Integer
        Private _x_id_tbl_SD_Adressen As Integer
        Private _x_carrier_language As String
        Private _x_attachment_seven_waste_identification_5_type As String
        Private _x_carrier_toll As Decimal
        Private _x_not_show_delivery_location As Boolean
        Private _x_charging_time As String
        Private _x_customer_annex_seven As Boolean
        Private _x_supplier_annex_seven As Boolean
        Private _x_carrier_annex_seven As Boolean

        Private _x_customer_delivery_unloading As String
        Private _x_customer_invoice_unloading As String
        Private _x_customer_delivery_warning_text As String
        Private _x_customer_invoice_warning_text As String

        Private _x_supplier_delivery_unloading As String
        Private _x_supplier_invoice_unloading As String
        Private _x_supplier_delivery_warning_text As String
        Private _x_supplier_invoice_warning_text As String

        Private _x_carrier_invoice_unloading As String
        Private _x_carrier_delivery_warning_text As String

        ''' <summary>
        ''' Holds the default Date value until it is set, like _x_exploitation_contract_date.
        ''' </summary>
        Private _birthday As Date
        Private _hobby As String
        Private _telephone3 As String
        Private _x_invoice_weight_delivery_weight As Boolean
        Private _x_supplier_invoice_weight_delivery_weight As Boolean

        ''' <summary>
        ''' One credit procedure flag per role.
        ''' </summary>
        Private _customer_credit_procedure As Boolean
        Private _supplier_credit_procedure As Boolean
        Private _carrier_credit_procedure As Boolean

        ''' <summary>
        ''' IBAN and BIC per role, held as plain text. No format check is made here.
        ''' </summary>
        Private _customer_iban As String
        Private _customer_bic As String
        Private _supplier_iban As String
        Private _supplier_bic As String
        Private _carrier_iban As String
        Private _carrier_bic As String
        ''' <summary>
        ''' Dispatcher id and name, reported under "id_dispatcher" and "dispatcher".
        ''' </summary>
        Private _id_dispatcher As Guid
        Private _dispatcher As String
        Property X_unloading As String
            Get
                Return _x_unloading
            End Get
            Set(ByVal value As String)
                ' The setters from here to x_charging_time pass the accessor name, for example
                ' "set_X_unloading". The x_..._annex_seven setters and those after them pass
                ' literal property names.
                prs_Property_Changed(_x_unloading, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property
        Property X_warning_text As String
            Get
                Return _x_warning_text
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_x_warning_text, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property
        Property X_delivery_unloading As String
            Get
                Return _x_delivery_unloading
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_x_delivery_unloading, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property
        Property X_delivery_warning_text As String
            Get
                Return _x_delivery_warning_text
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_x_delivery_warning_text, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property
        Property X_exploitation_contract As Boolean
            Get
                Return _x_exploitation_contract
            End Get
            Set(ByVal value As Boolean)
                prs_Property_Changed(_x_exploitation_contract, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property
        Property X_exploitation_contract_date As Date
            Get
                Return _x_exploitation_contract_date
            End Get
            Set(ByVal value As Date)
                prs_Property_Changed(_x_exploitation_contract_date, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        ''' <summary>
        ''' Declared Public explicitly. A property without a modifier is Public as well, so this
        ''' changes nothing.
        ''' </summary>
        Public Property X_id() As Integer
            Get
                Return _x_id
            End Get
            Set(ByVal value As Integer)
                prs_Property_Changed(_x_id, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Public Property X_id_tbl_SD_Adressen() As Integer
            Get
                Return _x_id_tbl_SD_Adressen
            End Get
            Set(ByVal value As Integer)
                prs_Property_Changed(_x_id_tbl_SD_Adressen, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property X_carrier_language As String
            Get
                Return _x_carrier_language
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_x_carrier_language, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property
        Property X_attachment_seven_waste_identification_5_type As String
            Get
                Return _x_attachment_seven_waste_identification_5_type
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_x_attachment_seven_waste_identification_5_type, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property X_carrier_toll() As Decimal
            Get
                Return _x_carrier_toll
            End Get
            Set(ByVal value As Decimal)
                prs_Property_Changed(_x_carrier_toll, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property x_not_show_delivery_location As Boolean
            Get
                Return _x_not_show_delivery_location
            End Get
            Set(ByVal value As Boolean)
                prs_Property_Changed(_x_not_show_delivery_location, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property x_charging_time As String
            Get
                Return _x_charging_time
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_x_charging_time, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property x_customer_annex_seven As Boolean
            Get
                Return _x_customer_annex_seven
            End Get
            Set(ByVal value As Boolean)
                prs_Property_Changed(_x_customer_annex_seven, value, "x_customer_annex_seven")
            End Set
        End Property

        Property x_supplier_annex_seven As Boolean
            Get
                Return _x_supplier_annex_seven
            End Get
            Set(ByVal value As Boolean)
                prs_Property_Changed(_x_supplier_annex_seven, value, "x_supplier_annex_seven")
            End Set
        End Property

        Property x_carrier_annex_seven As Boolean
            Get
                Return _x_carrier_annex_seven
            End Get
            Set(ByVal value As Boolean)
                prs_Property_Changed(_x_carrier_annex_seven, value, "x_carrier_annex_seven")
            End Set
        End Property

        Property x_customer_delivery_unloading As String
            Get
                Return _x_customer_delivery_unloading
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_x_customer_delivery_unloading, value, "x_customer_delivery_unloading")
            End Set
        End Property

        Property x_customer_invoice_unloading As String
            Get
                Return _x_customer_invoice_unloading
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_x_customer_invoice_unloading, value, "x_customer_invoice_unloading")
            End Set
        End Property

        Property x_customer_delivery_warning_text As String
            Get
                Return _x_customer_delivery_warning_text
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_x_customer_delivery_warning_text, value, "x_customer_delivery_warning_text")
            End Set
        End Property

        Property x_customer_invoice_warning_text As String
            Get
                Return _x_customer_invoice_warning_text
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_x_customer_invoice_warning_text, value, "x_customer_invoice_warning_text")
            End Set
        End Property

        Property x_supplier_delivery_unloading As String
            Get
                Return _x_supplier_delivery_unloading
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_x_supplier_delivery_unloading, value, "x_supplier_delivery_unloading")
            End Set
        End Property

        Property x_supplier_invoice_unloading As String
            Get
                Return _x_supplier_invoice_unloading
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_x_supplier_invoice_unloading, value, "x_supplier_invoice_unloading")
            End Set
        End Property

        Property x_supplier_delivery_warning_text As String
            Get
                Return _x_supplier_delivery_warning_text
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_x_supplier_delivery_warning_text, value, "x_supplier_delivery_warning_text")
            End Set
        End Property

        Property x_supplier_invoice_warning_text As String
            Get
                Return _x_supplier_invoice_warning_text
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_x_supplier_invoice_warning_text, value, "x_supplier_invoice_warning_text")
            End Set
        End Property

        Property x_carrier_invoice_unloading As String
            Get
                Return _x_carrier_invoice_unloading
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_x_carrier_invoice_unloading, value, "x_carrier_invoice_unloading")
            End Set
        End Property

        Property x_carrier_delivery_warning_text As String
            Get
                Return _x_carrier_delivery_warning_text
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_x_carrier_delivery_warning_text, value, "x_carrier_delivery_warning_text")
            End Set
        End Property

        ''' <summary>
        ''' From here to carrier_booking_account, setters pass accessor names such as "set_id",
        ''' except for the id_..._address links.
        ''' </summary>
        Property id() As Guid
            Get
                Return _id
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_id, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property id_client() As Guid
            Get
                Return _id_client
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_id_client, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property id_branch() As Guid
            Get
                Return _id_branch
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_id_branch, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property id_location() As Guid
            Get
                Return _id_location
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_id_location, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property id_address() As Guid
            Get
                Return _id_address
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_id_address, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property id_customer_delivery_address() As Guid
            Get
                Return _id_customer_delivery_address
            End Get
            Set(ByVal value As Guid)
                ' The id_..._address setters pass literal names, while the surrounding setters
                ' pass accessor names from GetCurrentMethod.
                prs_Property_Changed(_id_customer_delivery_address, value, "id_customer_delivery_address")
            End Set
        End Property

        Property id_customer_invoice_address() As Guid
            Get
                Return _id_customer_invoice_address
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_id_customer_invoice_address, value, "id_customer_invoice_address")
            End Set
        End Property

        Property id_supplier_delivery_address() As Guid
            Get
                Return _id_supplier_delivery_address
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_id_supplier_delivery_address, value, "id_supplier_delivery_address")
            End Set
        End Property

        Property id_supplier_invoice_address() As Guid
            Get
                Return _id_supplier_invoice_address
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_id_supplier_invoice_address, value, "id_supplier_invoice_address")
            End Set
        End Property

        Property id_carrier_invoice_address() As Guid
            Get
                Return _id_carrier_invoice_address
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_id_carrier_invoice_address, value, "id_carrier_invoice_address")
            End Set
        End Property

        Property type() As Integer
            Get
                Return _type
            End Get
            Set(ByVal value As Integer)
                prs_Property_Changed(_type, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property invoice_address() As Boolean
            Get
                Return _invoice_address
            End Get
            Set(ByVal value As Boolean)
                prs_Property_Changed(_invoice_address, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property delivery_address() As Boolean
            Get
                Return _delivery_address
            End Get
            Set(ByVal value As Boolean)
                prs_Property_Changed(_delivery_address, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property address_number() As String
            Get
                Return _address_number
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_address_number, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property customer_number() As String
            Get
                Return _customer_number
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_customer_number, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property supplier_number() As String
            Get
                Return _supplier_number
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_supplier_number, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property carrier_number() As String
            Get
                Return _carrier_number
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_carrier_number, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property our_customer_supplier_number() As String
            Get
                Return _our_customer_supplier_number
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_our_customer_supplier_number, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property our_supplier_customer_number() As String
            Get
                Return _our_supplier_customer_number
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_our_supplier_customer_number, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property our_carrier_customer_number() As String
            Get
                Return _our_carrier_customer_number
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_our_carrier_customer_number, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property customer() As Boolean
            Get
                Return _customer
            End Get
            Set(ByVal value As Boolean)
                prs_Property_Changed(_customer, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property supplier() As Boolean
            Get
                Return _supplier
            End Get
            Set(ByVal value As Boolean)
                prs_Property_Changed(_supplier, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property carrier() As Boolean
            Get
                Return _carrier
            End Get
            Set(ByVal value As Boolean)
                prs_Property_Changed(_carrier, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property id_employee() As Guid
            Get
                Return _id_employee
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_id_employee, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property employee() As String
            Get
                Return _employee
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_employee, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property id_sales_representative() As Guid
            Get
                Return _id_sales_representative
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_id_sales_representative, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property sales_representative() As String
            Get
                Return _sales_representative
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_sales_representative, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property salutation() As String
            Get
                Return _salutation
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_salutation, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property title() As String
            Get
                Return _title
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_title, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property firstname() As String
            Get
                Return _firstname
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_firstname, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property name() As String
            Get
                Return _name
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_name, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property name2() As String
            Get
                Return _name2
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_name2, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property additional() As String
            Get
                Return _additional
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_additional, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property contact_person() As String
            Get
                Return _contact_person
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_contact_person, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property street() As String
            Get
                Return _street
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_street, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property postcode() As String
            Get
                Return _postcode
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_postcode, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property town() As String
            Get
                Return _town
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_town, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property post_office_box_postcode() As String
            Get
                Return _post_office_box_postcode
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_post_office_box_postcode, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property post_office_box() As String
            Get
                Return _post_office_box
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_post_office_box, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property country() As String
            Get
                Return _country
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_country, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property letter_salutation() As String
            Get
                Return _letter_salutation
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_letter_salutation, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property telephone() As String
            Get
                Return _telephone
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_telephone, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property telephone2() As String
            Get
                Return _telephone2
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_telephone2, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property mobile() As String
            Get
                Return _mobile
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_mobile, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property mobile2() As String
            Get
                Return _mobile2
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_mobile2, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property fax() As String
            Get
                Return _fax
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_fax, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property web() As String
            Get
                Return _web
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_web, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property email() As String
            Get
                Return _email
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_email, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property email2() As String
            Get
                Return _email2
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_email2, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property memo() As String
            Get
                Return _memo
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_memo, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property warning_text() As String
            Get
                Return _warning_text
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_warning_text, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property vat_percent() As Decimal
            Get
                Return _vat_percent
            End Get
            Set(ByVal value As Decimal)
                prs_Property_Changed(_vat_percent, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property language() As String
            Get
                Return _language
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_language, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property currency() As String
            Get
                Return _currency
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_currency, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property decimal_places() As Integer
            Get
                Return _decimal_places
            End Get
            Set(ByVal value As Integer)
                prs_Property_Changed(_decimal_places, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        ''' <summary>
        ''' Customer delivery properties, in the same order as their fields.
        ''' </summary>
        Property customer_delivery_salutation() As String
            Get
                Return _customer_delivery_salutation
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_customer_delivery_salutation, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property customer_delivery_title() As String
            Get
                Return _customer_delivery_title
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_customer_delivery_title, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property customer_delivery_firstname() As String
            Get
                Return _customer_delivery_firstname
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_customer_delivery_firstname, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property customer_delivery_name() As String
            Get
                Return _customer_delivery_name
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_customer_delivery_name, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property customer_delivery_name2() As String
            Get
                Return _customer_delivery_name2
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_customer_delivery_name2, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property customer_delivery_additional() As String
            Get
                Return _customer_delivery_additional
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_customer_delivery_additional, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property customer_delivery_contact_person() As String
            Get
                Return _customer_delivery_contact_person
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_customer_delivery_contact_person, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property customer_delivery_street() As String
            Get
                Return _customer_delivery_street
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_customer_delivery_street, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property customer_delivery_postcode() As String
            Get
                Return _customer_delivery_postcode
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_customer_delivery_postcode, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property customer_delivery_town() As String
            Get
                Return _customer_delivery_town
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_customer_delivery_town, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property customer_delivery_post_office_box_postcode() As String
            Get
                Return _customer_delivery_post_office_box_postcode
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_customer_delivery_post_office_box_postcode, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property customer_delivery_post_office_box() As String
            Get
                Return _customer_delivery_post_office_box
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_customer_delivery_post_office_box, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property customer_delivery_country() As String
            Get
                Return _customer_delivery_country
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_customer_delivery_country, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property customer_delivery_letter_salutation() As String
            Get
                Return _customer_delivery_letter_salutation
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_customer_delivery_letter_salutation, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property customer_delivery_telephone() As String
            Get
                Return _customer_delivery_telephone
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_customer_delivery_telephone, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property customer_delivery_fax() As String
            Get
                Return _customer_delivery_fax
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_customer_delivery_fax, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property customer_delivery_email() As String
            Get
                Return _customer_delivery_email
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_customer_delivery_email, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        ''' <summary>
        ''' The customer invoice properties mirror the delivery ones name for name.
        ''' </summary>
        Property customer_invoice_salutation() As String
            Get
                Return _customer_invoice_salutation
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_customer_invoice_salutation, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property customer_invoice_title() As String
            Get
                Return _customer_invoice_title
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_customer_invoice_title, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property customer_invoice_firstname() As String
            Get
                Return _customer_invoice_firstname
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_customer_invoice_firstname, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property customer_invoice_name() As String
            Get
                Return _customer_invoice_name
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_customer_invoice_name, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property customer_invoice_name2() As String
            Get
                Return _customer_invoice_name2
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_customer_invoice_name2, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property customer_invoice_additional() As String
            Get
                Return _customer_invoice_additional
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_customer_invoice_additional, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property customer_invoice_contact_person() As String
            Get
                Return _customer_invoice_contact_person
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_customer_invoice_contact_person, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property customer_invoice_street() As String
            Get
                Return _customer_invoice_street
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_customer_invoice_street, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property customer_invoice_postcode() As String
            Get
                Return _customer_invoice_postcode
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_customer_invoice_postcode, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property customer_invoice_town() As String
            Get
                Return _customer_invoice_town
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_customer_invoice_town, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property customer_invoice_post_office_box_postcode() As String
            Get
                Return _customer_invoice_post_office_box_postcode
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_customer_invoice_post_office_box_postcode, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property customer_invoice_post_office_box() As String
            Get
                Return _customer_invoice_post_office_box
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_customer_invoice_post_office_box, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property customer_invoice_country() As String
            Get
                Return _customer_invoice_country
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_customer_invoice_country, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property customer_invoice_letter_salutation() As String
            Get
                Return _customer_invoice_letter_salutation
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_customer_invoice_letter_salutation, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property customer_invoice_telephone() As String
            Get
                Return _customer_invoice_telephone
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_customer_invoice_telephone, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property customer_invoice_fax() As String
            Get
                Return _customer_invoice_fax
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_customer_invoice_fax, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property customer_invoice_email() As String
            Get
                Return _customer_invoice_email
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_customer_invoice_email, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property customer_warning_text() As String
            Get
                Return _customer_warning_text
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_customer_warning_text, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        ''' <summary>
        ''' The cash day and net day properties are Integer, and the discount properties are
        ''' Decimal.
        ''' </summary>
        Property customer_terms_of_payment() As String
            Get
                Return _customer_terms_of_payment
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_customer_terms_of_payment, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property customer_cash_day_1() As Integer
            Get
                Return _customer_cash_day_1
            End Get
            Set(ByVal value As Integer)
                prs_Property_Changed(_customer_cash_day_1, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property customer_cash_discount_1() As Decimal
            Get
                Return _customer_cash_discount_1
            End Get
            Set(ByVal value As Decimal)
                prs_Property_Changed(_customer_cash_discount_1, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property customer_cash_day_2() As Integer
            Get
                Return _customer_cash_day_2
            End Get
            Set(ByVal value As Integer)
                prs_Property_Changed(_customer_cash_day_2, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property customer_cash_discount_2() As Decimal
            Get
                Return _customer_cash_discount_2
            End Get
            Set(ByVal value As Decimal)
                prs_Property_Changed(_customer_cash_discount_2, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property customer_net_day() As Integer
            Get
                Return _customer_net_day
            End Get
            Set(ByVal value As Integer)
                prs_Property_Changed(_customer_net_day, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property customer_debit() As Boolean
            Get
                Return _customer_debit
            End Get
            Set(ByVal value As Boolean)
                prs_Property_Changed(_customer_debit, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property customer_terms_of_delivery() As String
            Get
                Return _customer_terms_of_delivery
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_customer_terms_of_delivery, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property customer_accounting_number() As String
            Get
                Return _customer_accounting_number
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_customer_accounting_number, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property customer_booking_account() As String
            Get
                Return _customer_booking_account
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_customer_booking_account, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property customer_tax_id() As String
            Get
                Return _customer_tax_id
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_customer_tax_id, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property customer_tax_number() As String
            Get
                Return _customer_tax_number
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_customer_tax_number, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property customer_invoice_tax_id() As String
            Get
                Return _customer_invoice_tax_id
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_customer_invoice_tax_id, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property customer_invoice_tax_number() As String
            Get
                Return _customer_invoice_tax_number
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_customer_invoice_tax_number, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        ''' <summary>
        ''' Boolean, False until set.
        ''' </summary>
        Property customer_bad_payer() As Boolean
            Get
                Return _customer_bad_payer
            End Get
            Set(ByVal value As Boolean)
                prs_Property_Changed(_customer_bad_payer, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property customer_invoice_vat_percent() As Decimal
            Get
                Return _customer_invoice_vat_percent
            End Get
            Set(ByVal value As Decimal)
                prs_Property_Changed(_customer_invoice_vat_percent, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        ''' <summary>
        ''' Supplier delivery properties, matching the customer delivery ones under the prefix
        ''' supplier_.
        ''' </summary>
        Property supplier_delivery_salutation() As String
            Get
                Return _supplier_delivery_salutation
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_supplier_delivery_salutation, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property supplier_delivery_title() As String
            Get
                Return _supplier_delivery_title
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_supplier_delivery_title, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property supplier_delivery_firstname() As String
            Get
                Return _supplier_delivery_firstname
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_supplier_delivery_firstname, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property supplier_delivery_name() As String
            Get
                Return _supplier_delivery_name
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_supplier_delivery_name, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property supplier_delivery_name2() As String
            Get
                Return _supplier_delivery_name2
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_supplier_delivery_name2, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property supplier_delivery_additional() As String
            Get
                Return _supplier_delivery_additional
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_supplier_delivery_additional, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property supplier_delivery_contact_person() As String
            Get
                Return _supplier_delivery_contact_person
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_supplier_delivery_contact_person, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property supplier_delivery_street() As String
            Get
                Return _supplier_delivery_street
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_supplier_delivery_street, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property supplier_delivery_postcode() As String
            Get
                Return _supplier_delivery_postcode
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_supplier_delivery_postcode, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property supplier_delivery_town() As String
            Get
                Return _supplier_delivery_town
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_supplier_delivery_town, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property supplier_delivery_post_office_box_postcode() As String
            Get
                Return _supplier_delivery_post_office_box_postcode
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_supplier_delivery_post_office_box_postcode, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property supplier_delivery_post_office_box() As String
            Get
                Return _supplier_delivery_post_office_box
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_supplier_delivery_post_office_box, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property supplier_delivery_country() As String
            Get
                Return _supplier_delivery_country
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_supplier_delivery_country, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property supplier_delivery_letter_salutation() As String
            Get
                Return _supplier_delivery_letter_salutation
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_supplier_delivery_letter_salutation, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property supplier_delivery_telephone() As String
            Get
                Return _supplier_delivery_telephone
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_supplier_delivery_telephone, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property supplier_delivery_fax() As String
            Get
                Return _supplier_delivery_fax
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_supplier_delivery_fax, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property supplier_delivery_email() As String
            Get
                Return _supplier_delivery_email
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_supplier_delivery_email, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property supplier_invoice_salutation() As String
            Get
                Return _supplier_invoice_salutation
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_supplier_invoice_salutation, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property supplier_invoice_title() As String
            Get
                Return _supplier_invoice_title
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_supplier_invoice_title, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property supplier_invoice_firstname() As String
            Get
                Return _supplier_invoice_firstname
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_supplier_invoice_firstname, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property supplier_invoice_name() As String
            Get
                Return _supplier_invoice_name
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_supplier_invoice_name, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property supplier_invoice_name2() As String
            Get
                Return _supplier_invoice_name2
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_supplier_invoice_name2, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property supplier_invoice_additional() As String
            Get
                Return _supplier_invoice_additional
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_supplier_invoice_additional, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property supplier_invoice_contact_person() As String
            Get
                Return _supplier_invoice_contact_person
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_supplier_invoice_contact_person, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property supplier_invoice_street() As String
            Get
                Return _supplier_invoice_street
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_supplier_invoice_street, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property supplier_invoice_postcode() As String
            Get
                Return _supplier_invoice_postcode
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_supplier_invoice_postcode, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property supplier_invoice_town() As String
            Get
                Return _supplier_invoice_town
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_supplier_invoice_town, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property supplier_invoice_post_office_box_postcode() As String
            Get
                Return _supplier_invoice_post_office_box_postcode
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_supplier_invoice_post_office_box_postcode, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property supplier_invoice_post_office_box() As String
            Get
                Return _supplier_invoice_post_office_box
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_supplier_invoice_post_office_box, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property supplier_invoice_country() As String
            Get
                Return _supplier_invoice_country
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_supplier_invoice_country, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property supplier_invoice_letter_salutation() As String
            Get
                Return _supplier_invoice_letter_salutation
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_supplier_invoice_letter_salutation, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property supplier_invoice_telephone() As String
            Get
                Return _supplier_invoice_telephone
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_supplier_invoice_telephone, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property supplier_invoice_fax() As String
            Get
                Return _supplier_invoice_fax
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_supplier_invoice_fax, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property supplier_invoice_email() As String
            Get
                Return _supplier_invoice_email
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_supplier_invoice_email, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property supplier_warning_text() As String
            Get
                Return _supplier_warning_text
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_supplier_warning_text, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property supplier_terms_of_payment() As String
            Get
                Return _supplier_terms_of_payment
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_supplier_terms_of_payment, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property supplier_cash_day_1() As Integer
            Get
                Return _supplier_cash_day_1
            End Get
            Set(ByVal value As Integer)
                prs_Property_Changed(_supplier_cash_day_1, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property supplier_cash_discount_1() As Decimal
            Get
                Return _supplier_cash_discount_1
            End Get
            Set(ByVal value As Decimal)
                prs_Property_Changed(_supplier_cash_discount_1, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property supplier_cash_day_2() As Integer
            Get
                Return _supplier_cash_day_2
            End Get
            Set(ByVal value As Integer)
                prs_Property_Changed(_supplier_cash_day_2, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property supplier_cash_discount_2() As Decimal
            Get
                Return _supplier_cash_discount_2
            End Get
            Set(ByVal value As Decimal)
                prs_Property_Changed(_supplier_cash_discount_2, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property supplier_net_day() As Integer
            Get
                Return _supplier_net_day
            End Get
            Set(ByVal value As Integer)
                prs_Property_Changed(_supplier_net_day, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property supplier_debit() As Boolean
            Get
                Return _supplier_debit
            End Get
            Set(ByVal value As Boolean)
                prs_Property_Changed(_supplier_debit, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property supplier_terms_of_delivery() As String
            Get
                Return _supplier_terms_of_delivery
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_supplier_terms_of_delivery, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property supplier_accounting_number() As String
            Get
                Return _supplier_accounting_number
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_supplier_accounting_number, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property supplier_booking_account() As String
            Get
                Return _supplier_booking_account
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_supplier_booking_account, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        ''' <summary>
        ''' Carrier invoice properties. There is no carrier delivery counterpart.
        ''' </summary>
        Property carrier_invoice_salutation() As String
            Get
                Return _carrier_invoice_salutation
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_carrier_invoice_salutation, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property carrier_invoice_title() As String
            Get
                Return _carrier_invoice_title
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_carrier_invoice_title, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property carrier_invoice_firstname() As String
            Get
                Return _carrier_invoice_firstname
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_carrier_invoice_firstname, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property carrier_invoice_name() As String
            Get
                Return _carrier_invoice_name
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_carrier_invoice_name, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property carrier_invoice_name2() As String
            Get
                Return _carrier_invoice_name2
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_carrier_invoice_name2, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property carrier_invoice_additional() As String
            Get
                Return _carrier_invoice_additional
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_carrier_invoice_additional, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property carrier_invoice_contact_person() As String
            Get
                Return _carrier_invoice_contact_person
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_carrier_invoice_contact_person, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property carrier_invoice_street() As String
            Get
                Return _carrier_invoice_street
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_carrier_invoice_street, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property carrier_invoice_postcode() As String
            Get
                Return _carrier_invoice_postcode
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_carrier_invoice_postcode, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property carrier_invoice_town() As String
            Get
                Return _carrier_invoice_town
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_carrier_invoice_town, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property carrier_invoice_post_office_box_postcode() As String
            Get
                Return _carrier_invoice_post_office_box_postcode
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_carrier_invoice_post_office_box_postcode, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property carrier_invoice_post_office_box() As String
            Get
                Return _carrier_invoice_post_office_box
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_carrier_invoice_post_office_box, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property carrier_invoice_country() As String
            Get
                Return _carrier_invoice_country
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_carrier_invoice_country, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property carrier_invoice_letter_salutation() As String
            Get
                Return _carrier_invoice_letter_salutation
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_carrier_invoice_letter_salutation, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property carrier_invoice_telephone() As String
            Get
                Return _carrier_invoice_telephone
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_carrier_invoice_telephone, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property carrier_invoice_fax() As String
            Get
                Return _carrier_invoice_fax
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_carrier_invoice_fax, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property carrier_invoice_email() As String
            Get
                Return _carrier_invoice_email
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_carrier_invoice_email, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property carrier_warning_text() As String
            Get
                Return _carrier_warning_text
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_carrier_warning_text, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property carrier_terms_of_payment() As String
            Get
                Return _carrier_terms_of_payment
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_carrier_terms_of_payment, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property carrier_cash_day_1() As Integer
            Get
                Return _carrier_cash_day_1
            End Get
            Set(ByVal value As Integer)
                prs_Property_Changed(_carrier_cash_day_1, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property carrier_cash_discount_1() As Decimal
            Get
                Return _carrier_cash_discount_1
            End Get
            Set(ByVal value As Decimal)
                prs_Property_Changed(_carrier_cash_discount_1, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property carrier_cash_day_2() As Integer
            Get
                Return _carrier_cash_day_2
            End Get
            Set(ByVal value As Integer)
                prs_Property_Changed(_carrier_cash_day_2, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property carrier_cash_discount_2() As Decimal
            Get
                Return _carrier_cash_discount_2
            End Get
            Set(ByVal value As Decimal)
                prs_Property_Changed(_carrier_cash_discount_2, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property carrier_net_day() As Integer
            Get
                Return _carrier_net_day
            End Get
            Set(ByVal value As Integer)
                prs_Property_Changed(_carrier_net_day, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property carrier_debit() As Boolean
            Get
                Return _carrier_debit
            End Get
            Set(ByVal value As Boolean)
                prs_Property_Changed(_carrier_debit, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property carrier_terms_of_delivery() As String
            Get
                Return _carrier_terms_of_delivery
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_carrier_terms_of_delivery, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property carrier_accounting_number() As String
            Get
                Return _carrier_accounting_number
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_carrier_accounting_number, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property carrier_booking_account() As String
            Get
                Return _carrier_booking_account
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_carrier_booking_account, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        ''' <summary>
        ''' The property is named business_hours while the field is _business_hour, and changes are
        ''' reported under "business_hours".
        ''' </summary>
        Property business_hours() As String
            Get
                Return _business_hour
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_business_hour, value, "business_hours")
            End Set
        End Property

        ''' <summary>
        ''' From status on, setters pass literal names again.
        ''' </summary>
        Property status() As Integer
            Get
                Return _status
            End Get
            Set(ByVal value As Integer)
                prs_Property_Changed(_status, value, "status")
            End Set
        End Property

        Property X_invoice_weight_delivery_weight As Boolean
            Get
                Return _x_invoice_weight_delivery_weight
            End Get
            Set(ByVal value As Boolean)
                prs_Property_Changed(_x_invoice_weight_delivery_weight, value, "X_invoice_weight_delivery_weight")
            End Set
        End Property

        Property X_supplier_invoice_weight_delivery_weight As Boolean
            Get
                Return _x_supplier_invoice_weight_delivery_weight
            End Get
            Set(ByVal value As Boolean)
                prs_Property_Changed(_x_supplier_invoice_weight_delivery_weight, value, "X_supplier_invoice_weight_delivery_weight")
            End Set
        End Property

        ''' <summary>
        ''' The three credit procedure flags report under capitalised names that equal their
        ''' property names.
        ''' </summary>
        Property Customer_credit_procedure As Boolean
            Get
                Return _customer_credit_procedure
            End Get
            Set(ByVal value As Boolean)
                prs_Property_Changed(_customer_credit_procedure, value, "Customer_credit_procedure")
            End Set
        End Property

        Property Supplier_credit_procedure As Boolean
            Get
                Return _supplier_credit_procedure
            End Get
            Set(ByVal value As Boolean)
                prs_Property_Changed(_supplier_credit_procedure, value, "Supplier_credit_procedure")
            End Set
        End Property

        Property Carrier_credit_procedure As Boolean
            Get
                Return _carrier_credit_procedure
            End Get
            Set(ByVal value As Boolean)
                prs_Property_Changed(_carrier_credit_procedure, value, "Carrier_credit_procedure")
            End Set
        End Property

        Property Birthday As Date
            Get
                Return _birthday
            End Get
            Set(ByVal value As Date)
                prs_Property_Changed(_birthday, value, "Birthday")
            End Set
        End Property

        Property Hobby As String
            Get
                Return _hobby
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_hobby, value, "Hobby")
            End Set
        End Property

        Property Telephone3 As String
            Get
                Return _telephone3
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_telephone3, value, "Telephone3")
            End Set
        End Property

        ''' <summary>
        ''' Bank data per role, each reported under its capitalised property name.
        ''' </summary>
        Property Customer_iban() As String
            Get
                Return _customer_iban
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_customer_iban, value, "Customer_iban")
            End Set
        End Property

        Property Customer_bic() As String
            Get
                Return _customer_bic
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_customer_bic, value, "Customer_bic")
            End Set
        End Property

        Property Supplier_iban() As String
            Get
                Return _supplier_iban
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_supplier_iban, value, "Supplier_iban")
            End Set
        End Property

        Property Supplier_bic() As String
            Get
                Return _supplier_bic
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_supplier_bic, value, "Supplier_bic")
            End Set
        End Property

        Property Carrier_iban() As String
            Get
                Return _carrier_iban
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_carrier_iban, value, "Carrier_iban")
            End Set
        End Property

        Property Carrier_bic() As String
            Get
                Return _carrier_bic
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_carrier_bic, value, "Carrier_bic")
            End Set
        End Property

        Property id_dispatcher() As Guid
            Get
                Return _id_dispatcher
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_id_dispatcher, value, "id_dispatcher")
            End Set
        End Property

        Property dispatcher As String
            Get
                Return _dispatcher
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_dispatcher, value, "dispatcher")
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Contact person of an address, linked through id_tbl_SD_address. All setters report under
    ''' accessor names from GetCurrentMethod.
    ''' </summary>
    Class cls_address_contact
        Inherits cls_functions

        Private _id As Guid
        Private _id_client As Guid
        Private _id_branch As Guid
        Private _id_tbl_SD_address As Guid

        ''' <summary>
        ''' An Integer code here, while cls_address keeps salutation as text.
        ''' </summary>
        Private _salutation As Integer
        Private _firstname As String
        Private _lastname As String
        Private _title As String
        Private _street As String
        Private _country As String
        Private _postcode As String
        Private _town As String
        Private _telephone As String
        Private _telephone2 As String
        Private _fax As String
        Private _email As String
        Private _email2 As String
        Private _mobile As String
        Private _mobile2 As String
        Private _web As String
        ''' <summary>
        ''' Backing field of the bracketed property [function].
        ''' </summary>
        Private _function As String
        Private _department As String

        Property id() As Guid
            Get
                Return _id
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_id, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property id_client() As Guid
            Get
                Return _id_client
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_id_client, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property id_branch() As Guid
            Get
                Return _id_branch
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_id_branch, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property id_tbl_SD_address() As Guid
            Get
                Return _id_tbl_SD_address
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_id_tbl_SD_address, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property salutation() As Integer
            Get
                Return _salutation
            End Get
            Set(ByVal value As Integer)
                prs_Property_Changed(_salutation, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property firstname() As String
            Get
                Return _firstname
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_firstname, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property lastname() As String
            Get
                Return _lastname
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_lastname, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property title() As String
            Get
                Return _title
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_title, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property street() As String
            Get
                Return _street
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_street, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property country() As String
            Get
                Return _country
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_country, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property postcode() As String
            Get
                Return _postcode
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_postcode, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property town() As String
            Get
                Return _town
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_town, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property telephone() As String
            Get
                Return _telephone
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_telephone, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property telephone2() As String
            Get
                Return _telephone2
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_telephone2, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property fax() As String
            Get
                Return _fax
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_fax, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property email() As String
            Get
                Return _email
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_email, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property email2() As String
            Get
                Return _email2
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_email2, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property mobile() As String
            Get
                Return _mobile
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_mobile, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property mobile2() As String
            Get
                Return _mobile2
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_mobile2, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property web() As String
            Get
                Return _web
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_web, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        ''' <summary>
        ''' The brackets allow the keyword Function as a property name. The accessor name, and so
        ''' the reported name, is "set_function".
        ''' </summary>
        Property [function]() As String
            Get
                Return _function
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_function, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property department() As String
            Get
                Return _department
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_department, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Article data specific to one address. Prices and discounts are kept consistent by
    ''' prs_calculate, and plain texts are derived from their RTF versions.
    ''' </summary>
    Class cls_address_article
        Inherits cls_functions

        Private _id As Guid
        ''' <summary>
        ''' Links to the address and the article this row belongs to.
        ''' </summary>
        Private _id_tbl_md_address As Guid
        Private _id_tbl_md_article As Guid
        ''' <summary>
        ''' Inputs of prs_calculate are the retail price, the discount type, the percent and the
        ''' amount. The net price is its output.
        ''' </summary>
        Private _retail_price As Decimal
        ''' <summary>
        ''' Compared with "Prozent" and "Betrag" in prs_calculate. Nothing matches neither.
        ''' </summary>
        Private _discount_type As String
        Private _discount_percent As Decimal
        Private _discount_amount As Decimal
        Private _retail_net_price As Decimal
        ''' <summary>
        ''' Article number and texts are held per address. They are not read from cls_article in
        ''' this class.
        ''' </summary>
        Private _article_number As String
        Private _version As String
        Private _article_extensions As String
        Private _article_description As String
        Private _article_additional_text As String
        Private _article_long_text As String
        Private _rtf_article_additional_text As String
        Private _rtf_article_long_text As String
        Property id() As Guid
            Get
                Return _id
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_id, value, "id")
            End Set
        End Property

        Property Id_tbl_md_address() As Guid
            Get
                Return _id_tbl_md_address
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_id_tbl_md_address, value, "Id_tbl_md_address")
            End Set
        End Property

        Property Id_tbl_md_article() As Guid
            Get
                Return _id_tbl_md_article
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_id_tbl_md_article, value, "Id_tbl_md_article")
            End Set
        End Property

        Property Retail_price() As Decimal
            Get
                Return _retail_price
            End Get
            Set(ByVal value As Decimal)
                prs_Property_Changed(_retail_price, value, "Retail_price")
                ' Every price and discount setter recalculates after storing its own value.
                ' Setting the inputs in any order therefore ends with consistent derived fields,
                ' given the current Discount_type.
                prs_calculate()
            End Set
        End Property

        ''' <summary>
        ''' Switching the type recalculates at once. "Betrag" recomputes the percent from the stored
        ''' amount, and "Prozent" recomputes the amount from the stored percent.
        ''' </summary>
        Property Discount_type() As String
            Get
                Return _discount_type
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_discount_type, value, "Discount_type")
                prs_calculate()
            End Set
        End Property

        ''' <summary>
        ''' In "Betrag" mode, the percent set here is recomputed from the amount right away. With
        ''' Retail_price 200 and an amount of 30, setting 50 ends as 15.
        ''' </summary>
        Property Discount_percent() As Decimal
            Get
                Return _discount_percent
            End Get
            Set(ByVal value As Decimal)
                prs_Property_Changed(_discount_percent, value, "Discount_percent")
                prs_calculate()
            End Set
        End Property

        ''' <summary>
        ''' In "Prozent" mode, the amount set here is recomputed from the percent right away. With
        ''' Retail_price 200 and 10 percent, setting 50 ends as 20, with a net price of 180.
        ''' </summary>
        Property Discount_amount() As Decimal
            Get
                Return _discount_amount
            End Get
            Set(ByVal value As Decimal)
                prs_Property_Changed(_discount_amount, value, "Discount_amount")
                prs_calculate()
            End Set
        End Property

        Property Retail_net_price() As Decimal
            Get
                Return _retail_net_price
            End Get
            Set(ByVal value As Decimal)
                prs_Property_Changed(_retail_net_price, value, "Retail_net_price")
                ' While Retail_price is not 0, this recalculation replaces the net price just set
                ' with retail minus discount amount. A directly set net price survives only while
                ' Retail_price is 0.
                prs_calculate()
            End Set
        End Property

        Property Article_number() As String
            Get
                Return _article_number
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_article_number, value, "Article_number")
            End Set
        End Property

        Property Version() As String
            Get
                Return _version
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_version, value, "Version")
            End Set
        End Property

        Property Article_extensions() As String
            Get
                Return _article_extensions
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_article_extensions, value, "Article_extensions")
            End Set
        End Property

        Property Article_description() As String
            Get
                Return _article_description
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_article_description, value, "Article_description")
            End Set
        End Property

        ''' <summary>
        ''' Setting this directly leaves Rtf_article_additional_text unchanged, so the two can
        ''' differ until the RTF is set again.
        ''' </summary>
        Property Article_additional_text() As String
            Get
                Return _article_additional_text
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_article_additional_text, value, "Article_additional_text")
            End Set
        End Property

        ''' <summary>
        ''' Setting this directly leaves Rtf_article_long_text unchanged, so the two can differ
        ''' until the RTF is set again.
        ''' </summary>
        Property article_long_text() As String
            Get
                Return _article_long_text
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_article_long_text, value, "article_long_text")
            End Set
        End Property

        Property Rtf_article_additional_text() As String
            Get
                Return _rtf_article_additional_text
            End Get
            Set(value As String)
                ' Only the RTF is set through prs_Property_Changed. The plain text is derived from
                ' it and written to the backing field, so no separate change is reported for
                ' Article_additional_text.
                If Not value Is Nothing Then
                    prs_Property_Changed(_rtf_article_additional_text, value, "Rtf_article_additional_text")
                    ' The RTF is stored before the conversion runs. If prf_ConvertRtfToText
                    ' throws, the new RTF is kept and the plain text keeps its old value.
                    _article_additional_text = prf_ConvertRtfToText(value)
                Else
                    ' Nothing is stored as "" for the RTF, while the plain text becomes Nothing.
                    ' After this, the two fields are no longer both empty strings.
                    prs_Property_Changed(_rtf_article_additional_text, "", "Rtf_article_additional_text")
                    _article_additional_text = Nothing
                End If
            End Set
        End Property

        Property Rtf_article_long_text() As String
            Get
                Return _rtf_article_long_text
            End Get
            Set(value As String)
                ' Same pattern as Rtf_article_additional_text: the RTF drives article_long_text,
                ' which is written without its own change report.
                If Not value Is Nothing Then
                    prs_Property_Changed(_rtf_article_long_text, value, "Rtf_article_long_text")
                    ' The conversion runs after the RTF is stored, so a throwing conversion leaves
                    ' the new RTF next to the old plain text.
                    _article_long_text = prf_ConvertRtfToText(value)
                Else
                    prs_Property_Changed(_rtf_article_long_text, "", "Rtf_article_long_text")
                    _article_long_text = Nothing
                End If
            End Set
        End Property

        ''' <summary>
        ''' Derives the discount and the net price from the retail price. With Retail_price 200,
        ''' "Prozent" and 10 percent, the amount is 20 and the net price 180. With "Betrag" and an
        ''' amount of 30, the percent is 15 and the net price 170.
        ''' </summary>
        Private Sub prs_calculate()
            Try
                ' When Retail_price is 0 nothing is recalculated. This also keeps the "Betrag"
                ' branch from dividing by zero.
                If Not _retail_price = 0 Then
                    ' Discount_type is compared exactly against these two strings. Any other value
                    ' leaves both discount fields as they are and still sets the net price to
                    ' retail minus amount.
                    If _discount_type = "Prozent" Then
                        ' The results go into the backing fields, not the properties. This keeps
                        ' their setters from calling prs_calculate again, and no change is
                        ' reported for these derived values.
                        _discount_amount = (_retail_price / 100) * _discount_percent
                    ElseIf _discount_type = "Betrag" Then
                        ' With Retail_price 80 and an amount of 20, this gives 20 / 80 * 100 = 25
                        ' percent.
                        _discount_percent = (_discount_amount / _retail_price) * 100
                    End If
                    ' Runs after either branch, so the net price follows the amount stored at this
                    ' point.
                    _retail_net_price = _retail_price - _discount_amount
                End If
            Catch ex As Exception
                ' Rethrows into the setter that called prs_calculate, after that setter has
                ' already stored its own value.
                Throw ex
            End Try
        End Sub

    End Class

    ''' <summary>
    ''' Additional typed value for an address, linked by id_tbl_md_address and saved to Table.
    ''' cls_address keeps such entries in lst_address_addition.
    ''' </summary>
    Class cls_address_addition
        Inherits cls_functions

        Public Const Table As String = "tbl_md_address_addition"

        ''' <summary>
        ''' Auto-implemented properties. Assignments bypass prs_Property_Changed, so they are not
        ''' reported as changes.
        ''' </summary>
        Public Property id As Guid
        Public Property id_tbl_md_address As Guid
        Public Property address_type As String
        Public Property data_type As String
        ''' <summary>
        ''' Held as text, whatever data_type says.
        ''' </summary>
        Public Property value As String

        Public Sub New()
            ' Each instance gets its own id at construction, so a new addition never starts with
            ' Guid.Empty.
            id = Guid.NewGuid
        End Sub

        ''' <summary>
        ''' Friend, so it can be called only from within the same assembly.
        ''' </summary>
        Friend Sub Save()
            Try
                ' Saves through cls_database_erp, while the other classes in this file use
                ' cls_database_global. No key list is passed.
                variables.cls_database_erp.SaveClass(Of cls_address_addition)(Me, Table, Nothing, Nothing, False, False)
            Catch ex As Exception
                ' Rethrows to the caller.
                Throw ex
            End Try
        End Sub


    End Class

    ''' <summary>
    ''' Payment terms record. It can give itself a new id with zeroed amounts, and it asks the user
    ''' before saving itself.
    ''' </summary>
    Class cls_terms_of_payment
        Inherits cls_functions

        Private _id As Guid
        Private _id_client As Guid
        Private _id_location As Guid
        Private _terms_of_payment As String
        Private _cash_day_1 As Integer
        Private _cash_discount_1 As Decimal
        Private _cash_day_2 As Integer
        Private _cash_discount_2 As Decimal
        ''' <summary>
        ''' Stored as _net_days here, while the per-role copies in cls_address use net_day.
        ''' </summary>
        Private _net_days As Integer
        Private _debit As Boolean

        Property id() As Guid
            Get
                Return _id
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_id, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property id_client() As Guid
            Get
                Return _id_client
            End Get
            Set(ByVal value As Guid)
                ' id_client and id_location are stored directly, without prs_Property_Changed, so
                ' changing them is not reported like the other fields.
                _id_client = value
            End Set
        End Property

        Property id_location() As Guid
            Get
                Return _id_location
            End Get
            Set(ByVal value As Guid)
                _id_location = value
            End Set
        End Property

        Property terms_of_payment() As String
            Get
                Return _terms_of_payment
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_terms_of_payment, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property cash_day_1() As Integer
            Get
                Return _cash_day_1
            End Get
            Set(ByVal value As Integer)
                prs_Property_Changed(_cash_day_1, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property cash_discount_1() As Decimal
            Get
                Return _cash_discount_1
            End Get
            Set(ByVal value As Decimal)
                prs_Property_Changed(_cash_discount_1, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property cash_day_2() As Integer
            Get
                Return _cash_day_2
            End Get
            Set(ByVal value As Integer)
                prs_Property_Changed(_cash_day_2, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property cash_discount_2() As Decimal
            Get
                Return _cash_discount_2
            End Get
            Set(ByVal value As Decimal)
                prs_Property_Changed(_cash_discount_2, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property net_days() As Integer
            Get
                Return _net_days
            End Get
            Set(ByVal value As Integer)
                prs_Property_Changed(_net_days, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property debit() As Boolean
            Get
                Return _debit
            End Get
            Set(ByVal value As Boolean)
                prs_Property_Changed(_debit, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Sub New()
            ' Both assignments go through tracked setters. isNew and isChanged are set afterwards,
            ' so a fresh instance ends as new but unchanged.
            id = Guid.NewGuid
            ' A fresh instance never starts with an empty terms_of_payment text.
            terms_of_payment = "da steht noch nix"
            isNew = True
            isChanged = False
        End Sub

        ''' <summary>
        ''' Gives the object a new id and zeroes the day, discount and net-day fields. isNew and
        ''' isChanged are not touched here.
        ''' </summary>
        Function puf_cls_new() As Boolean
            Try
                ' The new id goes through the tracked setter, while the day and discount fields
                ' are reset through their backing fields, without change reports. terms_of_payment
                ' and debit keep their values.
                id = System.Guid.NewGuid
                _cash_day_1 = 0
                _cash_day_2 = 0
                _cash_discount_1 = 0
                _cash_discount_2 = 0
                _net_days = 0
                Return True
            Catch ex As Exception
                ' False is returned only if an exception occurs. The normal path always returns
                ' True.
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Asks the user whether to save only when the object is new or changed. Otherwise it
        ''' returns DialogResult.None without asking.
        ''' </summary>
        Function pus_fill_cls() As DialogResult
            Dim _m As DialogResult = DialogResult.None
            If Me.isChanged = True OrElse Me.isNew = True Then
                ' MessageBox.Show is modal and blocks until the user answers, so this method needs
                ' a thread that may show a dialog.
                _m = MessageBox.Show("Möchten Sie speichern?", "Speichern", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
                ' Only Yes saves, to tbl_md_terms_of_payment. No and Cancel save nothing and are
                ' handed back, so the caller can tell them apart.
                If _m = DialogResult.Yes Then
                    ' No key list is passed to the save, unlike the receipt numbers, which key by
                    ' ID. This method does not reset isNew or isChanged, so a later call asks
                    ' again unless something else resets them.
                    variables.cls_database_global.pus_save_class(Of cls_terms_of_payment)(Me, "tbl_md_terms_of_payment", Nothing, Nothing, False)
                End If
            End If
            Return _m
        End Function
    End Class

    ''' <summary>
    ''' Terms of delivery record with id, client, location and text. Unlike cls_terms_of_payment,
    ''' all four setters report through prs_Property_Changed.
    ''' </summary>
    Class cls_terms_of_delivery
        Inherits cls_functions

        Private _id As Guid
        Private _id_client As Guid
        Private _id_location As Guid
        Private _terms_of_delivery As String

        Property id() As Guid
            Get
                Return _id
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_id, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property id_client() As Guid
            Get
                Return _id_client
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_id_client, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property id_location() As Guid
            Get
                Return _id_location
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_id_location, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Property terms_of_delivery() As String
            Get
                Return _terms_of_delivery
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_terms_of_delivery, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Default text record. Its text follows rtf_text the same way as in cls_address_article, and
    ''' bracketed property names allow VB keywords.
    ''' </summary>
    Class cls_default_text
        Inherits cls_functions

        Private _id As Guid
        Private _id_client As Guid
        Private _id_location As Guid
        ''' <summary>
        ''' Backing field of [object].
        ''' </summary>
        Private _object As String
        Private _text As String
        Private _rtf_text As String
        ''' <summary>
        ''' art and type are two separate text fields.
        ''' </summary>
        Private _art As String
        Private _default As Boolean
        Private _type As String
        ''' <summary>
        ''' Integer backing field of [optional].
        ''' </summary>
        Private _optional As Integer
        Property id() As Guid
            Get
                Return _id
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_id, value, "id")
            End Set
        End Property

        Property id_client() As Guid
            Get
                Return _id_client
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_id_client, value, "id_client")
            End Set
        End Property

        Property id_location() As Guid
            Get
                Return _id_location
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_id_location, value, "id_location")
            End Set
        End Property

        ''' <summary>
        ''' Object is a keyword, hence the brackets. The change is reported as "object".
        ''' </summary>
        Property [object]() As String
            Get
                Return _object
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_object, value, "object")
            End Set
        End Property

        ''' <summary>
        ''' Setting text directly leaves rtf_text unchanged, so the two can differ until rtf_text is
        ''' set again.
        ''' </summary>
        Property text() As String
            Get
                Return _text
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_text, value, "text")
            End Set
        End Property
        Property rtf_text() As String
            Get
                Return _rtf_text
            End Get
            Set(ByVal value As String)
                ' The plain text always follows the RTF. Setting rtf_text overwrites text, and a
                ' Nothing RTF leaves rtf_text as "" and text as Nothing.
                If Not value Is Nothing Then
                    prs_Property_Changed(_rtf_text, value, "rtf_text")
                    _text = prf_ConvertRtfToText(value)
                Else
                    prs_Property_Changed(_rtf_text, "", "rtf_text")
                    _text = Nothing
                End If
            End Set
        End Property

        Property art() As String
            Get
                Return _art
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_art, value, "art")
            End Set
        End Property

        ''' <summary>
        ''' Default is a keyword, hence the brackets.
        ''' </summary>
        Property [default]() As Boolean
            Get
                Return _default
            End Get
            Set(ByVal value As Boolean)
                prs_Property_Changed(_default, value, "default")
            End Set
        End Property

        Property type() As String
            Get
                Return _type
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_type, value, "type")
            End Set
        End Property

        ''' <summary>
        ''' Optional is a keyword, hence the brackets.
        ''' </summary>
        Property [optional]() As Integer
            Get
                Return _optional
            End Get
            Set(ByVal value As Integer)
                prs_Property_Changed(_optional, value, "optional")
            End Set
        End Property

    End Class

    ''' <summary>
    ''' User record with an id and a name only.
    ''' </summary>
    Class cls_user
        Inherits cls_functions

        Private _id As Guid
        Private _name As String

        Property id() As Guid
            Get
                Return _id
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_id, value, "id")
            End Set
        End Property

        Property name() As String
            Get
                Return _name
            End Get
            Set(ByVal value As String)
                ' The change is reported under "Text", not "name".
                prs_Property_Changed(_name, value, "Text")
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Plain record: no setter here calls prs_Property_Changed.
    ''' </summary>
    Class cls_user_optional
        Inherits cls_functions

        ''' <summary>
        ''' Backing fields. UserId links the entry to a user.
        ''' </summary>
        Private _Id As Guid
        Private _UserId As Guid
        Private _Optional As String
        Private _Description As String
        ''' <summary>
        ''' Backing field of Acitve.
        ''' </summary>
        Private _Acitve As Boolean

        Property Id As Guid
            Get
                Return _Id
            End Get
            Set(value As Guid)
                _Id = value
            End Set
        End Property

        ''' <summary>
        ''' Explicitly Public. Id, which has no modifier, is Public as well.
        ''' </summary>
        Public Property UserId As Guid
            Get
                Return _UserId
            End Get
            Set(value As Guid)
                _UserId = value
            End Set
        End Property

        Property [Optional] As String
            Get
                Return _Optional
            End Get
            Set(value As String)
                _Optional = value
            End Set
        End Property

        Property Description As String
            Get
                Return _Description
            End Get
            Set(value As String)
                _Description = value
            End Set
        End Property

        Property Acitve As Boolean
            Get
                Return _Acitve
            End Get
            Set(value As Boolean)
                _Acitve = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Per-user setting keyed by Id, with its own save and load against Table. Its setters store
    ''' values directly, without change reporting.
    ''' </summary>
    Public Class user_settings
        Inherits cls_functions

        ''' <summary>
        ''' Used by both SaveClass and LoadClass.
        ''' </summary>
        Public Const Table As String = "tbl_sys_user_settings"

        Private _Id As Guid
        ''' <summary>
        ''' Links the setting to a user.
        ''' </summary>
        Private _IdUser As Guid
        ''' <summary>
        ''' Backing field of [Object]. Object is a keyword, hence the brackets on the property.
        ''' </summary>
        Private _Object As String
        Private _Setting As Object

        Property Id As Guid
            Get
                Return _Id
            End Get
            Set(value As Guid)
                _Id = value
            End Set
        End Property

        Public Property IdUser As Guid
            Get
                Return _IdUser
            End Get
            Set(value As Guid)
                _IdUser = value
            End Set
        End Property

        Property [Object] As String
            Get
                Return _Object
            End Get
            Set(value As String)
                _Object = value
            End Set
        End Property


        ''' <summary>
        ''' Setting is typed As Object, so any value can be held. What can be stored depends on
        ''' pus_save_class.
        ''' </summary>
        Property Setting As Object
            Get
                Return _Setting
            End Get
            Set(value As Object)
                _Setting = value
            End Set
        End Property

        ''' <summary>
        ''' Errors are shown in a message box and not rethrown. The caller cannot tell whether the
        ''' save took place.
        ''' </summary>
        Sub SaveClass()
            Try
                ' No key list is passed to the save, while LoadClass selects by Id.
                variables.cls_database_global.pus_save_class(Me, Table, Nothing, Nothing, Nothing, False, False)
            Catch ex As Exception
                ' Only the message text is shown, and the exception is not passed on.
                MessageBox.Show(ex.Message)
            End Try
        End Sub

        Sub LoadClass()
            Try
                ' Loads by Id only, so Id must be set before the call. A load error is shown and
                ' swallowed like a save error.
                Dim _items As New List(Of cls_item_value) From {
                    New cls_item_value With {.item = "Id", .value = Id}
                }
                ' Fills Me in place from Table, using the Id key list.
                variables.cls_database_global.pus_fill_class(Of user_settings)(Me, Table, Nothing, _items, Nothing, Nothing)
            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try
        End Sub
    End Class


    ''' <summary>
    ''' Number range record with change-tracked, typed fields: receipt type, start date, prefix,
    ''' binding character, counter and fixed length.
    ''' </summary>
    Class cls_number_ranges
        Inherits cls_functions

        ''' <summary>
        ''' Keys of the range and of its client and location.
        ''' </summary>
        Private _id As Guid
        Private _id_client As Guid
        Private _id_location As Guid
        ''' <summary>
        ''' Text field, reported under "receipt".
        ''' </summary>
        Private _receipt As String
        ''' <summary>
        ''' Nullable, so a range can exist without a start date. Unlike cls_receipt_numbers, number
        ''' and fixed_length are typed as Integer here.
        ''' </summary>
        Private _start_date As Nullable(Of Date)
        Private _start As String
        Private _binding_character As String
        ''' <summary>
        ''' Integer counter, 0 until set.
        ''' </summary>
        Private _number As Integer
        ''' <summary>
        ''' Integer digit count, 0 until set.
        ''' </summary>
        Private _fixed_length As Integer

        ''' <summary>
        ''' Every setter here passes its own property name as a literal.
        ''' </summary>
        Property id() As Guid
            Get
                Return _id
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_id, value, "id")
            End Set
        End Property

        Property id_client() As Guid
            Get
                Return _id_client
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_id_client, value, "id_client")
            End Set
        End Property

        Property id_location() As Guid
            Get
                Return _id_location
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_id_location, value, "id_location")
            End Set
        End Property

        Property receipt() As String
            Get
                Return _receipt
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_receipt, value, "receipt")
            End Set
        End Property

        ''' <summary>
        ''' Assigning Nothing clears the start date.
        ''' </summary>
        Property start_date() As Nullable(Of Date)
            Get
                Return _start_date
            End Get
            Set(ByVal value As Nullable(Of Date))
                prs_Property_Changed(_start_date, value, "start_date")
            End Set
        End Property

        Property start() As String
            Get
                Return _start
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_start, value, "start")
            End Set
        End Property

        Property binding_character() As String
            Get
                Return _binding_character
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_binding_character, value, "binding_character")
            End Set
        End Property

        Property number() As Integer
            Get
                Return _number
            End Get
            Set(ByVal value As Integer)
                prs_Property_Changed(_number, value, "number")
            End Set
        End Property

        Property fixed_length() As Integer
            Get
                Return _fixed_length
            End Get
            Set(ByVal value As Integer)
                prs_Property_Changed(_fixed_length, value, "fixed_length")
            End Set
        End Property

    End Class

End Class
End Namespace
