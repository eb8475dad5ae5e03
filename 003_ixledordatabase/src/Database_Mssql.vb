Imports System.Data.SqlClient
Imports System.Reflection

''' <summary>
''' IDatabase on Microsoft SQL Server through System.Data.SqlClient. Every statement is built with
''' bracketed names and @parameters; a property and its column share their name.
''' </summary>
Public Class Database_Mssql
    Implements IDatabase

    ''' <summary>
    ''' Shared by every instance and guarded by SyncLock in prf_columns. Keys are "connection
    ''' string|table", compared case-insensitively, so two databases with the same table name are
    ''' cached separately.
    ''' </summary>
    Private Shared ReadOnly columns_of_table As New Dictionary(Of String, HashSet(Of String))(StringComparer.OrdinalIgnoreCase)

    ''' <summary>
    ''' Read by prf_open for every command, and each command gets its own new connection.
    ''' </summary>
    Public Property conn_str As String Implements IDatabase.conn_str

    Public Sub New(conn_str As String, id_database As Guid)
        Me.conn_str = conn_str
    End Sub

#Region "Mapping"
    ''' <summary>
    ''' The public read/write scalar properties of a type, the most derived one of each name, less
    ''' the members of cls_functions and the names in ignore.
    ''' </summary>
    Public Shared Function puf_get_properties(type As Type, ignore As List(Of String)) As List(Of PropertyInfo)
        ' Keyed case-insensitively by name, so a property redeclared with Shadows in a subclass
        ' ends up once in the result and not twice.
        Dim result As New Dictionary(Of String, PropertyInfo)(StringComparer.OrdinalIgnoreCase)
        For Each prop In type.GetProperties(BindingFlags.Public Or BindingFlags.Instance)
            ' A mapped property must be both read, when saving, and written, when loading, so
            ' read-only, write-only and indexed properties are skipped.
            If Not prop.CanRead OrElse Not prop.CanWrite OrElse prop.GetIndexParameters.Length > 0 Then Continue For
            ' Properties declared on cls_functions itself are skipped, as are non-scalar ones such
            ' as lists, so collections are never treated as columns.
            If prop.DeclaringType Is GetType(cls_functions) OrElse Not prf_is_scalar(prop.PropertyType) Then Continue For
            If ignore IsNot Nothing AndAlso ignore.Exists(Function(i) String.Equals(i, prop.Name, StringComparison.OrdinalIgnoreCase)) Then Continue For
            Dim known As PropertyInfo = Nothing
            ' Keeps the most derived declaration whatever the enumeration order. If a derived Id
            ' is already stored and the base Id comes next, it is skipped; if the base came first,
            ' the derived one overwrites it.
            If result.TryGetValue(prop.Name, known) AndAlso known.DeclaringType.IsSubclassOf(prop.DeclaringType) Then Continue For
            result(prop.Name) = prop
        Next
        Return result.Values.ToList
    End Function

    Private Shared Function prf_is_scalar(type As Type) As Boolean
        ' Unwraps Nullable so that Integer? and Guid? count as scalar like their base types.
        type = If(Nullable.GetUnderlyingType(type), type)
        Return type.IsPrimitive OrElse type.IsEnum OrElse type Is GetType(String) OrElse type Is GetType(Decimal) OrElse type Is GetType(Date) OrElse
               type Is GetType(Guid) OrElse type Is GetType(TimeSpan) OrElse type Is GetType(Byte()) OrElse type Is GetType(Object)
    End Function

    ''' <summary>
    ''' A value read from the database as the property's type: DBNull becomes Nothing.
    ''' </summary>
    Private Shared Function prf_convert(value As Object, type As Type) As Object
        Dim target = If(Nullable.GetUnderlyingType(type), type)
        ' NULL for a non-nullable value type gives that type's default, for example 0, False,
        ' Guid.Empty or Date.MinValue. For a reference type or Nullable it gives Nothing, so NULL
        ' into Integer? stays Nothing.
        If value Is Nothing OrElse IsDBNull(value) Then Return If(type.IsValueType AndAlso Nullable.GetUnderlyingType(type) Is Nothing, Activator.CreateInstance(type), Nothing)
        If target.IsInstanceOfType(value) Then Return value
        ' Enums are stored as numbers, mirroring prf_add_parameter. A stored 2 read into
        ' cls_worktime_configuration.Worktime_Type gives Worktime_Shift.
        If target.IsEnum Then Return [Enum].ToObject(target, Convert.ToInt64(value))
        ' Accepts a Guid either as 16 raw bytes or as its text form.
        If target Is GetType(Guid) Then Return If(TypeOf value Is Byte(), New Guid(DirectCast(value, Byte())), Guid.Parse(value.ToString))
        ' A datetime column read into a TimeSpan property keeps only its time of day.
        If target Is GetType(TimeSpan) Then Return If(TypeOf value Is Date, DirectCast(value, Date).TimeOfDay, TimeSpan.Parse(value.ToString))
        If target Is GetType(String) Then Return value.ToString
        ' Uses the invariant culture, so numeric text converts the same way on any machine locale.
        Return Convert.ChangeType(value, target, Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' A property value as a parameter value: Nothing and Date.MinValue become NULL, enums their number.
    ''' </summary>
    Private Shared Function prf_add_parameter(cmd As SqlCommand, name As String, value As Object, Optional type As Type = Nothing) As String
        ' Normalises the name, so "name" and "@name" give the same parameter.
        If Not name.StartsWith("@") Then name = "@" & name
        ' With neither a value nor a type there is nothing to infer, and the parameter is sent as
        ' an untyped NULL.
        If type Is Nothing AndAlso value IsNot Nothing Then type = value.GetType
        If type IsNot Nothing Then type = If(Nullable.GetUnderlyingType(type), type)
        ' Enums go out as their number, which matches how prf_convert reads them back.
        If value IsNot Nothing AndAlso value.GetType.IsEnum Then value = Convert.ToInt64(value)
        ' Date.MinValue, the default of an unset Date and what prf_convert gives for NULL, is
        ' written as NULL so that NULL round-trips.
        If TypeOf value Is Date AndAlso CDate(value) = Date.MinValue Then value = Nothing
        Dim param = cmd.Parameters.AddWithValue(name, If(value, DBNull.Value))
        ' For a NULL, the type AddWithValue infers from DBNull is replaced for binary, Guid, Date
        ' and TimeSpan, so the NULL carries a type that matches those columns.
        If value Is Nothing AndAlso type IsNot Nothing Then
            If type Is GetType(Byte()) Then param.SqlDbType = SqlDbType.VarBinary
            If type Is GetType(Guid) Then param.SqlDbType = SqlDbType.UniqueIdentifier
            If type Is GetType(Date) Then param.SqlDbType = SqlDbType.DateTime
            If type Is GetType(TimeSpan) Then param.SqlDbType = SqlDbType.Time
        End If
        ' Returns the normalised name so callers can splice it straight into the SQL text.
        Return name
    End Function

    Private Shared Function prf_name(name As String) As String
        ' Names that are already bracketed, qualified with a dot, function expressions or * pass
        ' through unchanged. "ID_Owner" becomes "[ID_Owner]", while "tbl.ID" stays as it is.
        If name.Contains("[") OrElse name.Contains(".") OrElse name.Contains("(") OrElse name = "*" Then Return name
        Return "[" & name & "]"
    End Function

    ''' <summary>
    ''' " WHERE …" of a filter list, its values added to cmd as @p0, @p1 …; "" for no filter.
    ''' </summary>
    Private Shared Function prf_where(cmd As SqlCommand, lst_param As List(Of cls_item_value)) As String
        ' No filter yields no WHERE clause at all. This is why puf_delete_class refuses an empty
        ' filter and prs_save only runs UPDATE when it has one.
        If lst_param Is Nothing OrElse lst_param.Count = 0 Then Return ""
        Dim parts As New List(Of String)
        For Each it In lst_param
            ' When Function is set, item is taken as a raw SQL expression and not bracketed.
            Dim column = If(it.Function, it.item, prf_name(it.item))
            If it.value Is Nothing OrElse IsDBNull(it.value) Then
                ' A Nothing or DBNull value becomes IS NOT NULL under "<>" and IS NULL under every
                ' other operator, because "= NULL" would never match.
                parts.Add(column & If(it.puf_sql_operator = "<>", " IS NOT NULL", " IS NULL"))
            Else
                ' Parameter numbers continue from the command's current count, so they never clash
                ' with SET parameters already added. After @v0 and @v1, the first filter value
                ' becomes @p2.
                parts.Add(column & " " & it.puf_sql_operator & " " & prf_add_parameter(cmd, "@p" & cmd.Parameters.Count, it.value))
            End If
        Next
        Return " WHERE " & String.Join(" AND ", parts)
    End Function

    Private Shared Function prf_order(order As List(Of cls_item_value)) As String
        If order Is Nothing OrElse order.Count = 0 Then Return ""
        ' Only the ordering expressions are joined; a direction is possible only by writing it
        ' into an expression flagged Function.
        Return " ORDER BY " & String.Join(", ", order.Select(Function(o) If(o.Function, o.item, prf_name(o.item))))
    End Function

    ''' <summary>
    ''' The columns of a table, read once per connection and table.
    ''' </summary>
    Private Function prf_columns(table As String) As HashSet(Of String)
        Dim key = conn_str & "|" & table
        SyncLock columns_of_table
            Dim known As HashSet(Of String) = Nothing
            ' The lock is held only for the lookup and the store, not for the query. Two threads
            ' missing at once both query, and the later assignment stays.
            If columns_of_table.TryGetValue(key, known) Then Return known
        End SyncLock
        Dim result As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        ' TOP 0 returns the column schema with no rows.
        Using cmd As New SqlCommand("SELECT TOP 0 * FROM " & prf_name(table))
            ' puf_fill_datatable opens and closes its own connection for this schema read.
            For Each col As DataColumn In puf_fill_datatable(cmd).Columns
                result.Add(col.ColumnName)
            Next
        End Using
        SyncLock columns_of_table
            columns_of_table(key) = result
        End SyncLock
        Return result
    End Function
#End Region

#Region "Execution"
    Private Function prf_open(cmd As SqlCommand) As SqlConnection
        ' Opens a new connection that the caller owns; every caller wraps the result in Using so
        ' it is closed afterwards.
        Dim conn As New SqlConnection(conn_str)
        conn.Open()
        cmd.Connection = conn
        For Each param As SqlParameter In cmd.Parameters
            ' Parameters added elsewhere without "@" are renamed here, so names in commands that
            ' callers pass in match their @ placeholders.
            If Not param.ParameterName.StartsWith("@") Then param.ParameterName = "@" & param.ParameterName
        Next
        Return conn
    End Function

    Private Function prf_execute(cmd As SqlCommand) As Integer
        Using conn = prf_open(cmd)
            ' Returns the number of affected rows, which prs_save uses to decide whether to fall
            ' back to INSERT.
            Return cmd.ExecuteNonQuery
        End Using
    End Function

    ''' <summary>
    ''' Reads the rows of cmd into new objects of type type, one per row; given into, only the first
    ''' row, into that object (no row leaves it unchanged).
    ''' </summary>
    Private Function prf_read(cmd As SqlCommand, type As Type, ignore As List(Of String), table As String, Optional into As Object = Nothing) As List(Of Object)
        Dim result As New List(Of Object)
        Dim props = puf_get_properties(type, ignore)
        Using conn = prf_open(cmd), reader = cmd.ExecuteReader
            ' Column positions are matched to properties once, case-insensitively. Columns without
            ' a property, and properties without a column, are ignored.
            Dim map As New List(Of KeyValuePair(Of Integer, PropertyInfo))
            For i = 0 To reader.FieldCount - 1
                Dim name = reader.GetName(i)
                Dim prop = props.Find(Function(p) String.Equals(p.Name, name, StringComparison.OrdinalIgnoreCase))
                If prop IsNot Nothing Then map.Add(New KeyValuePair(Of Integer, PropertyInfo)(i, prop))
            Next
            While reader.Read
                ' Reuses into when one is given, otherwise creates one new object per row.
                Dim obj = If(into, prf_new(type))
                prs_set_row(obj, reader, map, table)
                result.Add(obj)
                ' With into, only the first row is applied. The result then holds into once, or is
                ' empty if there was no row.
                If into IsNot Nothing Then Exit While
            End While
        End Using
        Return result
    End Function

    ''' <summary>
    ''' A new object of type, also where its only constructor has optional parameters (cls_sys_forms).
    ''' </summary>
    Private Shared Function prf_new(type As Type) As Object
        Dim ctor = type.GetConstructors.FirstOrDefault(Function(c) c.GetParameters.Length > 0 AndAlso c.GetParameters.All(Function(p) p.IsOptional))
        ' A parameterless constructor is preferred. Without one, and without an all-optional
        ' constructor, Activator throws.
        If ctor Is Nothing OrElse type.GetConstructor(Type.EmptyTypes) IsNot Nothing Then Return Activator.CreateInstance(type)
        ' Calls the all-optional constructor with each parameter's declared default.
        Return ctor.Invoke(ctor.GetParameters.Select(Function(p) p.DefaultValue).ToArray)
    End Function

    Private Shared Sub prs_set_row(obj As Object, reader As IDataRecord, map As List(Of KeyValuePair(Of Integer, PropertyInfo)), table As String)
        Dim cls = TryCast(obj, cls_functions)
        ' isLoading is raised while values are assigned through the property setters. Setter side
        ' effects still run in column order, for example Worktime_week = True clearing
        ' Worktime_month and Worktime_shift.
        If cls IsNot Nothing Then cls.isLoading = True
        For Each entry In map
            entry.Value.SetValue(obj, prf_convert(reader.GetValue(entry.Key), entry.Value.PropertyType))
        Next
        If cls IsNot Nothing Then
            cls.isLoading = False
            ' After a load the object is marked as an existing, unchanged, saved row, whatever the
            ' setters flagged while values were assigned.
            cls.isNew = False
            cls.isChanged = False
            cls.isSaved = True
            ' Fills by command pass no table, so dataTable is only recorded for table-based fills.
            If table IsNot Nothing Then cls.dataTable = table
        End If
    End Sub

    Private Shared Function prf_select(table As String, ignore As List(Of String), lst_param As List(Of cls_item_value), order As List(Of cls_item_value)) As SqlCommand
        Dim cmd As New SqlCommand
        ' Builds the WHERE clause first, so its parameters are already on cmd when the text is
        ' complete.
        cmd.CommandText = "SELECT * FROM " & prf_name(table) & prf_where(cmd, lst_param) & prf_order(order)
        Return cmd
    End Function
#End Region

#Region "Fill"
    Public Sub pus_fill_class(Of T)(ByRef obj As T, cmd As SqlCommand, Optional clear As Boolean = False) Implements IDatabase.pus_fill_class
        ' A Nothing target is created with T's parameterless constructor. Only the first row is
        ' used, and clear has no effect here.
        If obj Is Nothing Then obj = Activator.CreateInstance(Of T)()
        prf_read(cmd, obj.GetType, Nothing, Nothing, obj)
    End Sub

    Public Sub pus_fill_class(Of T)(ByRef lst As List(Of T), cmd As SqlCommand, Optional clear As Boolean = False) Implements IDatabase.pus_fill_class
        If lst Is Nothing Then lst = New List(Of T)
        If clear Then lst.Clear()
        ' Appends to lst unless clear is set, so repeated fills without clear accumulate rows.
        lst.AddRange(prf_read(cmd, GetType(T), Nothing, Nothing).Cast(Of T))
    End Sub

    Public Sub pus_fill_class(Of T)(ByRef obj As T, table As String, Optional ignore As List(Of String) = Nothing, Optional lst_param As List(Of cls_item_value) = Nothing,
                                    Optional order As List(Of cls_item_value) = Nothing, Optional reserved As Object = Nothing, Optional clear As Boolean = False) Implements IDatabase.pus_fill_class
        If obj Is Nothing Then obj = Activator.CreateInstance(Of T)()
        Using cmd = prf_select(table, ignore, lst_param, order)
            Dim list = TryCast(obj, IList)
            ' When T is itself a generic list, its first generic argument gives the element type
            ' and every row is added. Any other target receives the first row.
            If list IsNot Nothing AndAlso GetType(T).IsGenericType Then
                If clear Then list.Clear()
                For Each item In prf_read(cmd, GetType(T).GetGenericArguments()(0), ignore, table)
                    list.Add(item)
                Next
            Else
                prf_read(cmd, obj.GetType, ignore, table, obj)
            End If
        End Using
    End Sub

    Public Sub pus_fill_class(Of T)(ByRef lst As List(Of T), table As String, Optional ignore As List(Of String) = Nothing, Optional lst_param As List(Of cls_item_value) = Nothing,
                                    Optional order As List(Of cls_item_value) = Nothing, Optional reserved As Object = Nothing, Optional clear As Boolean = False) Implements IDatabase.pus_fill_class
        If lst Is Nothing Then lst = New List(Of T)
        If clear Then lst.Clear()
        Using cmd = prf_select(table, ignore, lst_param, order)
            lst.AddRange(prf_read(cmd, GetType(T), ignore, table).Cast(Of T))
        End Using
    End Sub

    Public Sub pus_fill_list(Of T)(ByRef lst As List(Of T), table As String, Optional ignore As List(Of String) = Nothing, Optional lst_param As List(Of cls_item_value) = Nothing,
                                   Optional order As List(Of cls_item_value) = Nothing, Optional reserved As Object = Nothing, Optional clear As Boolean = False) Implements IDatabase.pus_fill_list
        pus_fill_class(lst, table, ignore, lst_param, order, reserved, clear)
    End Sub

    Public Function puf_fill_class(Of T)(ByRef lst As List(Of T), table As String, Optional ignore As List(Of String) = Nothing, Optional lst_param As List(Of cls_item_value) = Nothing,
                                         Optional order As List(Of cls_item_value) = Nothing, Optional reserved As Object = Nothing, Optional clear As Boolean = False) As Boolean Implements IDatabase.puf_fill_class
        ' Returns True whenever the fill completes; a failure throws instead.
        pus_fill_class(lst, table, ignore, lst_param, order, reserved, clear)
        Return True
    End Function

    ''' <summary>
    ''' Fills obj by the filter, then accepts its changes.
    ''' </summary>
    Public Sub LoadClass(Of T)(ByRef obj As T, table As String, Optional lst_param As List(Of cls_item_value) = Nothing, Optional ignore As List(Of String) = Nothing,
                               Optional order As List(Of cls_item_value) = Nothing, Optional reserved As Object = Nothing, Optional clear As Boolean = False) Implements IDatabase.LoadClass
        pus_fill_class(obj, table, ignore, lst_param, order, reserved, clear)
        Dim cls = TryCast(obj, cls_functions)
        ' Objects that are not cls_functions are filled but get no change acceptance.
        If cls IsNot Nothing Then cls.pus_AcceptChanges()
    End Sub
#End Region

#Region "Save and delete"
    ''' <summary>
    ''' INSERT when forced; otherwise UPDATE by the filter (or the id property), and INSERT where the
    ''' UPDATE found no row: a keyed save of a new object writes the row its key names.
    ''' </summary>
    Public Sub pus_save_class(Of T)(ByRef obj As T, table As String, Optional ignore As List(Of String) = Nothing, Optional lst_param As List(Of cls_item_value) = Nothing,
                                    Optional force_insert As Boolean = False, Optional reserved As Object = Nothing, Optional insert_missing As Boolean = False) Implements IDatabase.pus_save_class
        If lst_param Is Nothing OrElse lst_param.Count = 0 Then
            ' Without a filter, the property named id (any casing) and its current value become
            ' the filter. With no id property either, prs_save goes straight to INSERT.
            Dim id = puf_get_properties(obj.GetType, Nothing).Find(Function(p) String.Equals(p.Name, "id", StringComparison.OrdinalIgnoreCase))
            If id IsNot Nothing Then lst_param = New List(Of cls_item_value) From {New cls_item_value With {.item = id.Name, .value = id.GetValue(obj)}}
        End If
        prs_save(obj, table, ignore, lst_param, force_insert)
    End Sub

    Public Sub pus_save_class(Of T)(ByRef lst As List(Of T), table As String, Optional ignore As List(Of String) = Nothing, Optional keys As List(Of String) = Nothing,
                                    Optional reserved As Object = Nothing, Optional force_insert As Boolean = False) Implements IDatabase.pus_save_class
        For Each item In lst
            ' Each element is saved on its own. keys defaults to "id" through prf_key_filter.
            prs_save(item, table, ignore, prf_key_filter(item, keys), force_insert)
        Next
    End Sub

    Public Sub SaveClass(Of T)(ByRef obj As T, table As String, Optional lst_param As List(Of cls_item_value) = Nothing, Optional ignore As List(Of String) = Nothing,
                               Optional force_insert As Boolean = False, Optional insert_missing As Boolean = False) Implements IDatabase.SaveClass
        ' This method takes lst_param before ignore, unlike pus_save_class, so the arguments are
        ' reordered when forwarded.
        pus_save_class(obj, table, ignore, lst_param, force_insert, Nothing, insert_missing)
    End Sub

    ''' <summary>
    ''' The filter "key = the item's value" for each key name.
    ''' </summary>
    Private Shared Function prf_key_filter(item As Object, keys As List(Of String)) As List(Of cls_item_value)
        Dim result As New List(Of cls_item_value)
        ' With no keys given, the row is identified by its id property.
        If keys Is Nothing Then keys = New List(Of String) From {"id"}
        Dim props = puf_get_properties(item.GetType, Nothing)
        For Each key In keys
            Dim prop = props.Find(Function(p) String.Equals(p.Name, key, StringComparison.OrdinalIgnoreCase))
            ' A key without a matching mapped property throws ArgumentException naming the key and
            ' the type.
            If prop Is Nothing Then Throw New ArgumentException("No property " & key & " in " & item.GetType.Name)
            result.Add(New cls_item_value With {.item = prop.Name, .value = prop.GetValue(item)})
        Next
        Return result
    End Function

    Private Sub prs_save(obj As Object, table As String, ignore As List(Of String), lst_param As List(Of cls_item_value), insert As Boolean)
        Dim columns = prf_columns(table)
        ' Only properties with a same-named column in the table are written, so extra scalar
        ' properties do not break the statement.
        Dim props = puf_get_properties(obj.GetType, ignore).FindAll(Function(p) columns.Contains(p.Name))
        If Not insert AndAlso lst_param IsNot Nothing AndAlso lst_param.Count > 0 Then
            Using cmd As New SqlCommand
                ' SET values are numbered @v0 and up, and prf_where continues the count for the
                ' filter. With two columns the filter value becomes @p2. Every mapped column is
                ' set, the key column included.
                Dim sets = props.Select(Function(p) prf_name(p.Name) & " = " & prf_add_parameter(cmd, "@v" & cmd.Parameters.Count, p.GetValue(obj), p.PropertyType)).ToList
                cmd.CommandText = "UPDATE " & prf_name(table) & " SET " & String.Join(", ", sets) & prf_where(cmd, lst_param)
                ' Any updated row ends the save. When zero rows match, such as a new object
                ' carrying a fresh Guid id, control falls through to INSERT.
                If prf_execute(cmd) > 0 Then Return
            End Using
        End If
        Using cmd As New SqlCommand
            ' INSERT writes every mapped property, the key included, so the row gets the object's
            ' own id.
            Dim values = props.Select(Function(p) prf_add_parameter(cmd, "@v" & cmd.Parameters.Count, p.GetValue(obj), p.PropertyType)).ToList
            cmd.CommandText = "INSERT INTO " & prf_name(table) & " (" & String.Join(", ", props.Select(Function(p) prf_name(p.Name))) & ") VALUES (" & String.Join(", ", values) & ")"
            prf_execute(cmd)
        End Using
    End Sub

    ''' <summary>
    ''' Deletes the row of each key set: of obj, or of every element where obj is a list.
    ''' </summary>
    Public Sub pus_delete_class(obj As Object, table As String, keys As List(Of String), Optional reserved As Object = Nothing) Implements IDatabase.pus_delete_class
        ' A list deletes one row per element; any other object is wrapped in a one-element array.
        For Each item In If(TypeOf obj Is IList, DirectCast(obj, IEnumerable), {obj})
            puf_delete_class(table, prf_key_filter(item, keys))
        Next
    End Sub

    Public Sub pus_delete_class(Of T)(obj As Object, table As String, keys As List(Of String), Optional reserved As Object = Nothing) Implements IDatabase.pus_delete_class
        pus_delete_class(obj, table, keys, reserved)
    End Sub

    ''' <summary>
    ''' Deletes the rows of the filter; an empty filter deletes nothing and returns False.
    ''' </summary>
    Public Function puf_delete_class(table As String, lst_param As List(Of cls_item_value), Optional reserved As Object = Nothing) As Boolean Implements IDatabase.puf_delete_class
        ' Guards against an empty filter, since prf_where would then produce no WHERE and the
        ' DELETE would remove every row.
        If lst_param Is Nothing OrElse lst_param.Count = 0 Then Return False
        Using cmd As New SqlCommand
            cmd.CommandText = "DELETE FROM " & prf_name(table) & prf_where(cmd, lst_param)
            prf_execute(cmd)
        End Using
        ' Returns True once the DELETE has run, even when no row matched.
        Return True
    End Function
#End Region

#Region "Scalars and tables"
    Public Function puf_get_scalar(Of T)(cmd As SqlCommand) As T Implements IDatabase.puf_get_scalar
        Using conn = prf_open(cmd)
            ' ExecuteScalar gives Nothing for no row and DBNull for NULL; prf_convert turns both
            ' into the default of T. A MAX over no rows read as Integer gives 0.
            Return prf_convert(cmd.ExecuteScalar, GetType(T))
        End Using
    End Function

    Public Function puf_get_scalar(Of T)(sql As String, Optional lst_param As List(Of cls_item_value) = Nothing) As T Implements IDatabase.puf_get_scalar
        Using cmd As New SqlCommand(sql)
            If lst_param IsNot Nothing Then
                For Each it In lst_param
                    ' Each item name becomes a parameter, so "name" is sent as "@name", matching
                    ' the placeholder in puf_check_table_exists.
                    prf_add_parameter(cmd, it.item, it.value)
                Next
            End If
            Return puf_get_scalar(Of T)(cmd)
        End Using
    End Function

    Public Function puf_get_scalar_object(Of T)(column As String, table As String, lst_param As List(Of cls_item_value), Optional reserved As Object = Nothing) As T Implements IDatabase.puf_get_scalar_object
        Using cmd As New SqlCommand
            cmd.CommandText = "SELECT TOP 1 " & prf_name(column) & " FROM " & prf_name(table) & prf_where(cmd, lst_param)
            Return puf_get_scalar(Of T)(cmd)
        End Using
    End Function

    Public Function puf_select_aggregate(Of T)(column As String, table As String, lst_param As List(Of cls_item_value), Optional aggregate As IDatabase.aggregate_type = IDatabase.aggregate_type.MAX) As T Implements IDatabase.puf_select_aggregate
        Dim expression As String
        Select Case aggregate
            ' Both count variants use COUNT(*), so the column argument is ignored for them.
            Case IDatabase.aggregate_type.Count, IDatabase.aggregate_type.count_star
                expression = "COUNT(*)"
            Case Else
                ' Other aggregates use the upper-cased enum name as the SQL function; the default
                ' MAX gives "MAX([column])".
                expression = aggregate.ToString.ToUpper & "(" & prf_name(column) & ")"
        End Select
        Using cmd As New SqlCommand
            cmd.CommandText = "SELECT " & expression & " FROM " & prf_name(table) & prf_where(cmd, lst_param)
            Return puf_get_scalar(Of T)(cmd)
        End Using
    End Function

    Public Function pus_Select_Count(table As String, lst_param As List(Of cls_item_value), Optional reserved As Object = Nothing) As Integer Implements IDatabase.pus_Select_Count
        ' "*" is only a placeholder here, because the Count branch ignores the column.
        Return puf_select_aggregate(Of Integer)("*", table, lst_param, IDatabase.aggregate_type.Count)
    End Function

    Public Function puf_fill_datatable(cmd As SqlCommand) As DataTable Implements IDatabase.puf_fill_datatable
        Dim result As New DataTable
        Using conn = prf_open(cmd), adapter As New SqlDataAdapter(cmd)
            ' The connection is already open, so Fill leaves it open and the Using block closes
            ' it.
            adapter.Fill(result)
        End Using
        Return result
    End Function

    Public Function puf_fill_datatable(fields As List(Of String), table As String, lst_param As List(Of cls_item_value), Optional order As List(Of cls_item_value) = Nothing, Optional reserved As Object = Nothing) As DataTable Implements IDatabase.puf_fill_datatable
        Using cmd As New SqlCommand
            ' No fields, or an empty list, selects every column; named fields are bracketed
            ' through prf_name.
            Dim columns = If(fields Is Nothing OrElse fields.Count = 0, "*", String.Join(", ", fields.Select(AddressOf prf_name)))
            cmd.CommandText = "SELECT " & columns & " FROM " & prf_name(table) & prf_where(cmd, lst_param) & prf_order(order)
            Return puf_fill_datatable(cmd)
        End Using
    End Function
#End Region

#Region "Change state and tables"
    Public Sub pus_Accept_Changes(lst As IEnumerable) Implements IDatabase.pus_Accept_Changes
        For Each item In lst
            Dim cls = TryCast(item, cls_functions)
            ' Items that are not cls_functions are skipped.
            If cls IsNot Nothing Then cls.pus_AcceptChanges()
        Next
    End Sub

    Public Function puf_Get_ChangeState(lst As IEnumerable) As Boolean Implements IDatabase.puf_Get_ChangeState
        For Each item In lst
            Dim cls = TryCast(item, cls_functions)
            ' Stops at the first changed item; an empty or entirely unchanged list gives False.
            If cls IsNot Nothing AndAlso cls.puf_getChangestate Then Return True
        Next
        Return False
    End Function

    Public Function puf_check_table_exists(name As String) As Boolean Implements IDatabase.puf_check_table_exists
        ' Matches TABLE_NAME alone, so a table of that name in any schema counts.
        Return puf_get_scalar(Of Integer)("SELECT COUNT(*) FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_NAME = @name",
                                          New List(Of cls_item_value) From {New cls_item_value With {.item = "name", .value = name}}) > 0
    End Function

    Public Function puf_create_table(ddl As String) As Boolean Implements IDatabase.puf_create_table
        Using cmd As New SqlCommand(ddl)
            ' Runs the DDL text as given; a failure throws, so the True below only follows
            ' success.
            prf_execute(cmd)
        End Using
        Return True
    End Function
#End Region
End Class
