Imports System.Data.SqlClient

''' <summary>
''' The data layer as the data classes call it: objects and lists are filled from and saved to
''' tables whose columns carry the names of their properties.
''' </summary>
Public Interface IDatabase
    ''' <summary>
    ''' Selects the aggregate that puf_select_aggregate applies to the column; that function uses
    ''' MAX when none is given.
    ''' </summary>
    Enum aggregate_type
        Count
        count_star
        MIN
        MAX
        SUM
    End Enum

    ''' <summary>
    ''' Program builds Database_Mssql from the connection string stored under the "ixledor" setting.
    ''' </summary>
    Property conn_str As String

    ''' <summary>
    ''' The ByRef target lets an implementation replace the object or the list it was given, not
    ''' only change its properties.
    ''' </summary>
    Sub pus_fill_class(Of T)(ByRef obj As T, cmd As SqlCommand, Optional clear As Boolean = False)
    Sub pus_fill_class(Of T)(ByRef lst As List(Of T), cmd As SqlCommand, Optional clear As Boolean = False)
    ''' <summary>
    ''' lst_param holds filter conditions whose operator comes from cls_item_value.puf_sql_operator
    ''' (GreaterEqual gives "&gt;="), and order holds the sort columns; an item with Function set is
    ''' an SQL expression used as written.
    ''' </summary>
    Sub pus_fill_class(Of T)(ByRef obj As T, table As String, Optional ignore As List(Of String) = Nothing, Optional lst_param As List(Of cls_item_value) = Nothing,
                             Optional order As List(Of cls_item_value) = Nothing, Optional reserved As Object = Nothing, Optional clear As Boolean = False)
    Sub pus_fill_class(Of T)(ByRef lst As List(Of T), table As String, Optional ignore As List(Of String) = Nothing, Optional lst_param As List(Of cls_item_value) = Nothing,
                             Optional order As List(Of cls_item_value) = Nothing, Optional reserved As Object = Nothing, Optional clear As Boolean = False)
    Sub pus_fill_list(Of T)(ByRef lst As List(Of T), table As String, Optional ignore As List(Of String) = Nothing, Optional lst_param As List(Of cls_item_value) = Nothing,
                            Optional order As List(Of cls_item_value) = Nothing, Optional reserved As Object = Nothing, Optional clear As Boolean = False)
    Function puf_fill_class(Of T)(ByRef lst As List(Of T), table As String, Optional ignore As List(Of String) = Nothing, Optional lst_param As List(Of cls_item_value) = Nothing,
                                  Optional order As List(Of cls_item_value) = Nothing, Optional reserved As Object = Nothing, Optional clear As Boolean = False) As Boolean
    ''' <summary>
    ''' Unlike pus_fill_class, lst_param comes before ignore here, so a call that passes these by
    ''' position cannot be switched to the other method unchanged.
    ''' </summary>
    Sub LoadClass(Of T)(ByRef obj As T, table As String, Optional lst_param As List(Of cls_item_value) = Nothing, Optional ignore As List(Of String) = Nothing,
                        Optional order As List(Of cls_item_value) = Nothing, Optional reserved As Object = Nothing, Optional clear As Boolean = False)

    ''' <summary>
    ''' The data classes carry isNew, isChanged and isSaved from cls_functions, and the data layer
    ''' reads and sets these flags.
    ''' </summary>
    Sub pus_save_class(Of T)(ByRef obj As T, table As String, Optional ignore As List(Of String) = Nothing, Optional lst_param As List(Of cls_item_value) = Nothing,
                             Optional force_insert As Boolean = False, Optional reserved As Object = Nothing, Optional insert_missing As Boolean = False)
    Sub pus_save_class(Of T)(ByRef lst As List(Of T), table As String, Optional ignore As List(Of String) = Nothing, Optional keys As List(Of String) = Nothing,
                             Optional reserved As Object = Nothing, Optional force_insert As Boolean = False)
    ''' <summary>
    ''' As with LoadClass, lst_param comes before ignore, which is the reverse of pus_save_class.
    ''' </summary>
    Sub SaveClass(Of T)(ByRef obj As T, table As String, Optional lst_param As List(Of cls_item_value) = Nothing, Optional ignore As List(Of String) = Nothing,
                        Optional force_insert As Boolean = False, Optional insert_missing As Boolean = False)

    Sub pus_delete_class(obj As Object, table As String, keys As List(Of String), Optional reserved As Object = Nothing)
    Sub pus_delete_class(Of T)(obj As Object, table As String, keys As List(Of String), Optional reserved As Object = Nothing)
    ''' <summary>
    ''' Rows are chosen by conditions here rather than by an object's key properties.
    ''' </summary>
    Function puf_delete_class(table As String, lst_param As List(Of cls_item_value), Optional reserved As Object = Nothing) As Boolean

    Function puf_get_scalar(Of T)(cmd As SqlCommand) As T
    Function puf_get_scalar(Of T)(sql As String, Optional lst_param As List(Of cls_item_value) = Nothing) As T
    Function puf_get_scalar_object(Of T)(column As String, table As String, lst_param As List(Of cls_item_value), Optional reserved As Object = Nothing) As T
    Function puf_select_aggregate(Of T)(column As String, table As String, lst_param As List(Of cls_item_value), Optional aggregate As aggregate_type = aggregate_type.MAX) As T
    Function pus_Select_Count(table As String, lst_param As List(Of cls_item_value), Optional reserved As Object = Nothing) As Integer
    Function puf_fill_datatable(cmd As SqlCommand) As DataTable
    Function puf_fill_datatable(fields As List(Of String), table As String, lst_param As List(Of cls_item_value), Optional order As List(Of cls_item_value) = Nothing, Optional reserved As Object = Nothing) As DataTable

    ''' <summary>
    ''' Per object, cls_functions counts a record as changed when it is new or edited, so a freshly
    ''' created object stays changed until pus_AcceptChanges clears isNew.
    ''' </summary>
    Sub pus_Accept_Changes(lst As IEnumerable)
    Function puf_Get_ChangeState(lst As IEnumerable) As Boolean
    ''' <summary>
    ''' Program checks for tbl_sys_holiday before creating both schemas.
    ''' </summary>
    Function puf_check_table_exists(name As String) As Boolean
    ''' <summary>
    ''' Program passes one statement per call: it splits each script at a semicolon that ends a line
    ''' and skips pieces that are only comments.
    ''' </summary>
    Function puf_create_table(ddl As String) As Boolean
End Interface
