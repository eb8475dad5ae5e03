''' <summary>
''' Models form templates and their items, which are read from and written to two tables through a
''' shared database helper. cls_form_templates can load one template by id and then its items by
''' matching id_link. It can also list the templates for the active session's client, narrowed to
''' its location when location mode is on. Saving writes the template first and then each item. Both
''' classes inherit general, which holds the table names, the reused parameter list and a change
''' helper that sets isChanged and raises PropertyChanged. The load and save methods report errors
''' as a message string or Nothing instead of throwing.
''' </summary>
Public Class form_templates
    Public Class cls_form_templates_items
        Inherits form_templates.general

        ''' <summary>
        ''' These are backing fields for the value type properties. Their setters go through
        ''' prs_Property_Changed so that a real change marks the object as changed and notifies
        ''' listeners.
        ''' </summary>
        Private _value1_type As data_type
        Private _value2_type As data_type
        Private _value3_type As data_type

        Public Property id As Guid
        Public Property id_link As Guid
        Public Property area As String
        Public Property area_sorting As Integer
        Public Property sorting As Integer
        Public Property field1 As String
        Public Property field2 As String
        Public Property field3 As String
        Public Property value1_type As data_type
            Get
                Return _value1_type
            End Get
            Set(value As data_type)
                ' The backing field is passed ByRef so the helper can assign it. The property name
                ' is given explicitly, so the CallerMemberName default is not used.
                prs_Property_Changed(_value1_type, value, "value1_type")
            End Set
        End Property
        Public Property value2_type As data_type
            Get
                Return _value2_type
            End Get
            Set(value As data_type)
                prs_Property_Changed(_value2_type, value, "value2_type")
            End Set
        End Property
        Public Property value3_type As data_type
            Get
                Return _value3_type
            End Get
            Set(value As data_type)
                prs_Property_Changed(_value3_type, value, "value3_type")
            End Set
        End Property
    End Class
    Public Class cls_form_templates
        Inherits form_templates.general
        Public Const default_view As String = "SELECT * FROM tbl_md_form_templates"


        Public Property id As Guid
        Public Property id_client As Guid
        Public Property id_location As Guid
        Public Property name As String
        Public Property created As Date
        Public Property creator As String
        Public Property comment As String
        Public Property version As String
        Public Property active As Boolean
        Public Property Report As String
        ''' <summary>
        ''' Filled by prs_load and saved item by item by prs_save. It starts empty, so a new
        ''' template saves no items until some are added.
        ''' </summary>
        Public Property lst_form_template_items As New List(Of cls_form_templates_items)

        ''' <summary>
        ''' Returns Nothing on success and the exception message on failure. This instance is filled
        ''' from the templates table filtered by id. The item list is then filled with rows whose
        ''' id_link equals the same id.
        ''' </summary>
        Public Function prs_load(_id As Guid) As String
            Try
                ' A new parameter list is built for each query, so the id filter cannot carry over
                ' into the item query that follows.
                lst_param = New List(Of database.cls_item_value)
                lst_param.Add(New database.cls_item_value With {.item = "id", .value = _id})
                variables.cls_database_global.pus_fill_class(Me, tbl_form_templates, lst_param:=lst_param)

                'laden der items 
                lst_param = New List(Of database.cls_item_value)
                lst_param.Add(New database.cls_item_value With {.item = "id_link", .value = _id})
                variables.cls_database_global.pus_fill_class(lst_form_template_items, tbl_form_templates_items, lst_param:=lst_param)
                Return Nothing
            Catch ex As Exception
                Return ex.Message
            End Try
        End Function
        ''' <summary>
        ''' Returns the active client's templates, also filtered by id_location when location_mode
        ''' is set. On any error it returns Nothing rather than an empty list, so callers must check
        ''' for Nothing.
        ''' </summary>
        Public Function prs_load_list() As List(Of cls_form_templates)
            Try
                'laden der forms aus der datenbank
                Dim lst As New List(Of cls_form_templates)
                lst_param = New List(Of database.cls_item_value) From {
                        New database.cls_item_value With {.item = "id_client", .value = system_config.pcls_active_session.id_client}
                    }
                If system_config.pcls_active_session.location_mode Then
                    lst_param.Add(New database.cls_item_value With {.item = "id_location", .value = system_config.pcls_active_session.id_location})
                End If
                variables.cls_database_global.pus_fill_class(lst, tbl_form_templates, lst_param:=lst_param)
                Return lst
            Catch ex As Exception
                Return Nothing
            End Try
        End Function
        ''' <summary>
        ''' Writes the template before its items, in list order. An exception stops the loop, so
        ''' items after the failing one are not written, and the message is returned. Nothing means
        ''' everything was saved.
        ''' </summary>
        Public Function prs_save() As String
            Try
                variables.cls_database_global.pus_save_class(Me, tbl_form_templates)
                For Each it As cls_form_templates_items In lst_form_template_items
                    variables.cls_database_global.pus_save_class(it, tbl_form_templates_items)
                Next
                Return Nothing
            Catch ex As Exception
                Return ex.Message
            End Try
        End Function

    End Class


    Public Class general
        Inherits database.cls_functions
        Implements System.ComponentModel.INotifyPropertyChanged
        ''' <summary>
        ''' Derived classes replace this list before each fill query and hand it to the database
        ''' helper as the filter.
        ''' </summary>
        Protected lst_param As List(Of database.cls_item_value)
        Protected lst_ignore As List(Of database.cls_item_value)

        ''' <summary>
        ''' Table names shared by both derived classes for loading and saving.
        ''' </summary>
        Protected Const tbl_form_templates As String = "tbl_md_form_templates"
        Protected Const tbl_form_templates_items As String = "tbl_md_form_templates_items"


        Public Class data_type
            Public Const sql_nvarchar As String = "nvarchar(50)"
            Public Const sql_integer As String = "int"
            Public Const sql_bit As String = "bit"
        End Class

        ''' <summary>
        ''' The interface event is implemented under a private name. It is raised inside this class,
        ''' and listeners subscribe to it through the INotifyPropertyChanged interface.
        ''' </summary>
        Private Event INotifyPropertyChanged_PropertyChanged As System.ComponentModel.PropertyChangedEventHandler _
           Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        ''' <summary>
        ''' The field is assigned and listeners are notified only when the new value is a different
        ''' reference. Once isChanged is set here, this method never clears it.
        ''' </summary>
        Public Sub prs_Property_Changed(ByRef _var As data_type, _
                                    ByRef _value As data_type, _
                                    <System.Runtime.CompilerServices.CallerMemberName> _
                                    Optional ByVal propertyName As String = Nothing)
            Try
                ' This is a reference comparison. Two distinct data_type instances count as a
                ' change, while setting the same instance again does nothing.
                If _var IsNot _value Then
                    _var = _value
                    isChanged = True
                    RaiseEvent INotifyPropertyChanged_PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
                End If
                ' CurrentPropertyname is recorded on every call, even when the value did not
                ' change.
                CurrentPropertyname = propertyName
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

    End Class
End Class
