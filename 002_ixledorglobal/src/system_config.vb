Imports ixledor.database
Imports System.Data.SqlClient
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinTabControl
Imports Infragistics.Win.UltraWinEditors
Imports Infragistics.Win.UltraWinToolbars
Imports System.IO
Imports Infragistics.Win
Imports combit.Reporting

Public Class system_config
    Public Shared PublicMsgStream As System.IO.Stream
    Public Shared pus_default_backcolor As Color = Color.FromName("GradientInactiveCaption")

    Public Class IdList
        Inherits cls_functions
        Public Property Id As Guid
        Public Property Name As String
    End Class

    Public Class active_session
        Inherits cls_functions

        Public Property location_mode As Boolean
        Public Property id_location As Guid
        Public Property id_client As Guid
        Public Property id_user As Guid
    End Class

    ''' <summary>
    ''' Process-wide session shared by every caller. Changing it affects all open forms at once.
    ''' </summary>
    Public Shared pcls_active_session As New active_session
    '####################################################################################################################################
    '### language
    '####################################################################################################################################

    Public Class language
        Inherits cls_functions
        Public Property form As String
        Public Property control As String
        Public Property name As String
        Public Property text As String
        Public Property name2 As String
        Public Property text2 As String
        Public Property band2 As Integer
        Public Property at As String
        Public Property sorting As Integer
    End Class
    Public Shared plst_language As New List(Of language)

    '####################################################################################################################################
    '### cls_license
    '####################################################################################################################################

    Public Class cls_license
        Inherits cls_functions

        Private _licensee As String
        ''' <summary>
        ''' LizenzInhaber
        ''' </summary>
        Public Property licensee As String
            Get
                Return _licensee
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_licensee, value)
            End Set
        End Property

        Private _version As String
        Public Property version As String
            Get
                Return _version
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_version, value)
            End Set
        End Property

        Private _license_key As String
        Public Property license_key As String
            Get
                Return _license_key
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_license_key, value)
            End Set
        End Property
    End Class
    Public Shared pcls_license As New cls_license

    ''' <summary>
    ''' Creates a new List &amp; Label instance with its licensing info on every call. Returns
    ''' Nothing if construction throws, so callers must check the result before use.
    ''' </summary>
    Public Shared Function ListLabel() As combit.Reporting.ListLabel
        Try
            Dim Lbl As New combit.Reporting.ListLabel With {.LicensingInfo = "<LISTLABEL_LICENSING_INFO>"}
            Return Lbl
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    '####################################################################################################################################
    '### cls_user
    '####################################################################################################################################

    Public Class cls_user
        Inherits cls_functions

        Private _id As Guid
        Public Property id As Guid
            Get
                Return _id
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_id, value)
            End Set
        End Property

        Private _id_client As Guid
        Public Property id_client As Guid
            Get
                Return _id_client
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_id_client, value)
            End Set
        End Property

        Private _id_location As Guid
        Public Property id_location As Guid
            Get
                Return _id_location
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_id_location, value)
            End Set
        End Property

        Private _login_name As String
        Public Property login_name As String
            Get
                Return _login_name
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_login_name, value)
            End Set
        End Property

        Private _password As String
        Public Property password As String
            Get
                Return _password
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_password, value)
            End Set
        End Property

        Private _language As String
        Public Property language As String
            Get
                Return _language
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_language, value)
            End Set
        End Property

        Private _infocenter As Boolean
        Public Property infocenter As Boolean
            Get
                Return _infocenter
            End Get
            Set(ByVal value As Boolean)
                prs_Property_Changed(_infocenter, value)
            End Set
        End Property

        Public Property style As [Byte]()

        ''' <summary>
        ''' Each user instance gets its own options dictionary.
        ''' </summary>
        Public Property options As New Dictionary(Of String, Object)
        Public Property Signatur As String
    End Class

    Public Class cls_user_with_options
        Inherits cls_user

        Private _phone As String
        Public Property phone As String
            Get
                Return _phone
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_phone, value)
            End Set
        End Property

        Private _fax As String
        Public Property fax As String
            Get
                Return _fax
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_fax, value)
            End Set
        End Property

        Private _email As String
        Public Property email As String
            Get
                Return _email
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_email, value)
            End Set
        End Property

        Private _dispo As Boolean = False
        Public Property dispo As Boolean
            Get
                Return _dispo
            End Get
            Set(ByVal value As Boolean)
                prs_Property_Changed(_dispo, value)
            End Set
        End Property

    End Class

    Public Shared plst_user As New List(Of cls_user)
    ''' <summary>
    ''' The current user, shared process-wide. plst_user holds the full list separately.
    ''' </summary>
    Public Shared pcls_user As New cls_user

    '####################################################################################################################################
    '### cls_developer
    '####################################################################################################################################

    Public Class cls_developer
        Public Property use_local_db As Boolean = False
        Public Property developer_domain As String = "VELRINIX-CS"
    End Class

    Public Shared pcls_developer As New system_config.cls_developer

    '####################################################################################################################################
    '### cls_client
    '####################################################################################################################################

    Public Class cls_client
        Inherits cls_functions

        Private _id As Guid
        Public Property id As Guid
            Get
                Return _id
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_id, value)
            End Set
        End Property

        Private _client_name As String
        Public Property client_name As String
            Get
                Return _client_name
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_client_name, value)
            End Set
        End Property

        Private _stores_mode As Boolean
        Public Property stores_mode As Boolean
            Get
                Return _stores_mode
            End Get
            Set(ByVal value As Boolean)
                prs_Property_Changed(_stores_mode, value)
            End Set
        End Property

        Private _report_path As String
        Public Property report_path As String
            Get
                Return _report_path
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_report_path, value)
            End Set
        End Property

        Private _style_path As String
        Public Property style_path As String
            Get
                Return _style_path
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_style_path, value)
            End Set
        End Property

        Private _style_name As String
        Public Property style_name As String
            Get
                Return _style_name
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_style_name, value)
            End Set
        End Property

        ''' <summary>
        ''' Defaults until loaded values replace them: 2 decimal places for currency, 3 for quantity
        ''' and weight.
        ''' </summary>
        Private _display_decimal_places_currency As Integer = 2
        Public Property display_decimal_places_currency As Integer
            Get
                Return _display_decimal_places_currency
            End Get
            Set(ByVal value As Integer)
                prs_Property_Changed(_display_decimal_places_currency, value)
            End Set
        End Property

        Private _display_decimal_places_quantity As Integer = 3
        Public Property display_decimal_places_quantity As Integer
            Get
                Return _display_decimal_places_quantity
            End Get
            Set(ByVal value As Integer)
                prs_Property_Changed(_display_decimal_places_quantity, value)
            End Set
        End Property

        Private _display_decimal_places_weight As Integer = 3
        Public Property display_decimal_places_weight As Integer
            Get
                Return _display_decimal_places_weight
            End Get
            Set(ByVal value As Integer)
                prs_Property_Changed(_display_decimal_places_weight, value)
            End Set
        End Property

        Private _language As String
        Public Property language As String
            Get
                Return _language
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_language, value)
            End Set
        End Property

        Private _error_path As String
        Public Property error_path As String
            Get
                Return _error_path
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_error_path, value)
            End Set
        End Property

        Private _logging_path As String
        Public Property logging_path As String
            Get
                Return _logging_path
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_logging_path, value)
            End Set
        End Property

    End Class

    Public Shared plst_client As New List(Of cls_client)
    ''' <summary>
    ''' The current client, shared process-wide. plst_client holds the full list separately.
    ''' </summary>
    Public Shared pcls_client As New cls_client

    '####################################################################################################################################
    '### cls_client_extensions
    '####################################################################################################################################

    Public Class cls_client_extensions
        Inherits cls_functions

        Private Const prc_table As String = "tbl_sys_client_extensions"

        Private _id_client As Guid
        Public Property id_client As Guid
            Get
                Return _id_client
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_id_client, value)
            End Set
        End Property

        Private _module As String
        Public Property [module] As String
            Get
                Return _module
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_module, value)
            End Set
        End Property

        Private _name As String
        Public Property name As String
            Get
                Return _name
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_name, value)
            End Set
        End Property

        Private _value_integer As Integer
        Public Property value_integer As Integer
            Get
                Return _value_integer
            End Get
            Set(ByVal value As Integer)
                prs_Property_Changed(_value_integer, value)
            End Set
        End Property

        Private _value_string As String
        Public Property value_string As String
            Get
                Return _value_string
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_value_string, value)
            End Set
        End Property

        Private _value_decimal As Decimal
        Public Property value_decimal As Decimal
            Get
                Return _value_decimal
            End Get
            Set(ByVal value As Decimal)
                prs_Property_Changed(_value_decimal, value)
            End Set
        End Property

        Private _value_boolean As Boolean
        Public Property value_boolean As Boolean
            Get
                Return _value_boolean
            End Get
            Set(ByVal value As Boolean)
                prs_Property_Changed(_value_boolean, value)
            End Set
        End Property

        Private _type As String
        Public Property type As String
            Get
                Return _type
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_type, value)
            End Set
        End Property

        Private _unit As String
        Public Property unit As String
            Get
                Return _unit
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_unit, value)
            End Set
        End Property

        Public Sub New()

        End Sub
        ''' <summary>
        ''' Loads at once. The parameterless constructor leaves every field at its default.
        ''' </summary>
        Public Sub New(_module As String, ByRef _name As String)
            fill(_module, _name)
        End Sub

        ''' <summary>
        ''' Reads one setting by client, module and name. The client id comes from pcls_credentials,
        ''' so the credentials must be filled before this constructor runs. Errors are rethrown.
        ''' </summary>
        Private Sub fill(_module As String, ByRef _name As String)
            Try
                Dim _lst_params As New List(Of cls_item_value)
                _lst_params.Add(New cls_item_value With {.item = "id_client", .value = pcls_credentials.id_client})
                _lst_params.Add(New cls_item_value With {.item = "module", .value = _module})
                _lst_params.Add(New cls_item_value With {.item = "name", .value = _name})
                variables.cls_database_global.pus_fill_class(Of cls_client_extensions)(Me, prc_table, , _lst_params)

            Catch ex As Exception
                Throw ex
            End Try
        End Sub

    End Class

    '####################################################################################################################################
    '### cls_program
    '####################################################################################################################################

    Public Class cls_program
        Public Encrypt As ClsEncryption
        Private ClsLicense As New cls_license

        Public Property licensee As String
        Public Property key As Guid
        Public Property version As String
        Public Property style_path As String
        Public Property style As String
        Public Property translator_path As String
        Public Property reports_path As String
        Public Property settings_path As String

        ''' <summary>
        ''' The licence fields are set before ClsEncryption is built, because the licence instance
        ''' is handed over at construction.
        ''' </summary>
        Public Sub New()
            With ClsLicense
                .licensee = "velriNix computer service GmbH"
                .license_key = "<LICENSE_KEY>"
            End With
            Encrypt = New ClsEncryption(ClsLicense)
        End Sub
    End Class

    Public Shared pcls_program As New cls_program

    '####################################################################################################################################
    '### pcls_credentials
    '####################################################################################################################################

    Public Class cls_credentials
        Public Property id_user As Guid
        Public Property id_client As Guid
        Public Property id_location As Guid
        Public Property user_name As String
        Public Property client_name As String
        Public Property location_name As String
        Public Property password As String
        Public Property language As String
        Public Property year As Integer

        Property signature_name As String
        Property title As String
        Property phone As String
        Property fax As String
        Property email As String
        Property gender As String
        Property data_acquisition_device As Boolean
        Public Property addition1 As Object
        Public Property addition2 As Object
        Public Property SysLogging As Boolean = False

    End Class


    ''' <summary>
    ''' One instance for the whole process. cls_client_extensions reads id_client from here, and
    ''' GetFormRights reads id_user.
    ''' </summary>
    Public Shared pcls_credentials As New cls_credentials

    '####################################################################################################################################
    '### cls_design
    '####################################################################################################################################

    Public Class cls_design
        ''' <summary>
        ''' Styles are stored as enum values cast from integers and exposed read-only, so every
        ''' consumer of pcls_design sees the same look.
        ''' </summary>
        Private _tab As Infragistics.Win.UltraWinTabControl.ViewStyle = CType(4, Infragistics.Win.UltraWinTabControl.ViewStyle)
        Private _editor As Infragistics.Win.EmbeddableElementDisplayStyle = CType(10, Infragistics.Win.EmbeddableElementDisplayStyle)
        Private _editor_forecolor As Color = Color.Black
        Private _editor_backcolor As Color = Color.White
        Private _editor_forecolordisabled As Color = Color.Black
        Private _editor_backcolordisabled As Color = Color.LightGray
        Private _editor_requiredfield As Color = Color.LightYellow
        Private _button As Infragistics.Win.UIElementButtonStyle = CType(27, Infragistics.Win.UIElementButtonStyle)

        Public ReadOnly Property tab As Infragistics.Win.UltraWinTabControl.ViewStyle
            Get
                Return _tab
            End Get
        End Property

        Public ReadOnly Property editor As Infragistics.Win.EmbeddableElementDisplayStyle
            Get
                Return _editor
            End Get
        End Property

        Public ReadOnly Property editor_forecolor As Color
            Get
                Return _editor_forecolor
            End Get
        End Property

        Public ReadOnly Property editor_backcolor As Color
            Get
                Return _editor_backcolor
            End Get
        End Property

        Public ReadOnly Property editor_forecolordisabled As Color
            Get
                Return _editor_forecolordisabled
            End Get
        End Property

        Public ReadOnly Property editor_backcolordisabled As Color
            Get
                Return _editor_backcolordisabled
            End Get
        End Property

        Public ReadOnly Property editor_requiredfield As Color
            Get
                Return _editor_requiredfield
            End Get
        End Property

        Public ReadOnly Property button As Infragistics.Win.UIElementButtonStyle
            Get
                Return _button
            End Get
        End Property

        ''' <summary>
        ''' Applies the shared ribbon look, then swaps the ribbon caption for the text of the first
        ''' inscription whose name equals the current caption.
        ''' </summary>
        Public Shared Sub pss_form(toolbar As UltraToolbarsManager, inscriptions As List(Of cls_forms.inscriptions))
            ' With On Error Resume Next a failing line is skipped, the remaining settings are
            ' still applied, and no error reaches the caller.
            On Error Resume Next
            With toolbar
                .Style = CType(9, Infragistics.Win.UltraWinToolbars.ToolbarStyle)
                .Ribbon.FileMenuStyle = CType(2, Infragistics.Win.UltraWinToolbars.FileMenuStyle)
                .MenuSettings.Appearance.BackColor = Color.Red
                .MenuSettings.IsSideStripVisible = Infragistics.Win.DefaultableBoolean.True
                .MenuSettings.PopupStyle = CType(2, Infragistics.Win.UltraWinToolbars.PopupStyle)
                .MenuSettings.SideStripText = "My Company Name"
                For Each item As cls_forms.inscriptions In inscriptions
                    If item.name = .Ribbon.Caption Then
                        toolbar.Ribbon.Caption = item.text
                        ' Stops at the first match. Without it, the caption just set could equal
                        ' another inscription's name and be replaced again.
                        Exit For
                    End If
                Next
            End With
        End Sub

        Public Shared Sub pss_fill(_list As List(Of cls_forms.inscriptions), form As String)
            On Error Resume Next
            Dim dt As DataTable = Nothing
            For Each row As DataRow In dt.Rows
                _list.Add(New cls_forms.inscriptions(CStr(row("form")), CStr(row("control")), CStr(row("name")), CStr(row("text")), CStr(row("language")), 0))
            Next
        End Sub
    End Class

    ''' <summary>
    ''' One shared design instance for the whole process.
    ''' </summary>
    Public Shared pcls_design As New cls_design

    '####################################################################################################################################
    '### cls_sys_reports
    '####################################################################################################################################
    Public MustInherit Class cls_mi_sys_reports(Of t)

        Public MustOverride Property lst_reports As List(Of t)
    End Class

    Public Class cls_sys_reports_list
        Inherits cls_mi_sys_reports(Of cls_sys_reports)

        Public Overrides Property lst_reports As List(Of cls_sys_reports)
    End Class

    Public Class cls_sys_reports
        Inherits cls_functions

        Private Shared _table As String = "tbl_sys_reports"

        Private _id As Guid
        Public Property id As Guid
            Get
                Return _id
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_id, value)
            End Set
        End Property

        Private _id_client As Guid
        Public Property id_client As Guid
            Get
                Return _id_client
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_id_client, value)
            End Set
        End Property

        Private _module_namespace As String
        Public Property module_namespace As String
            Get
                Return _module_namespace
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_module_namespace, value)
            End Set
        End Property

        Private _display_name As String
        Public Property display_name As String
            Get
                Return _display_name
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_display_name, value)
            End Set
        End Property

        Private _file_name As String
        Public Property file_name As String
            Get
                Return _file_name
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_file_name, value)
            End Set
        End Property

        Private _path As String
        Public Property path As String
            Get
                Return _path
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_path, value)
            End Set
        End Property

        Private _value As Integer
        Public Property value As Integer
            Get
                Return _value
            End Get
            Set(ByVal value As Integer)
                prs_Property_Changed(_value, value)
            End Set
        End Property


        Private _year As Boolean
        Public Property year As Boolean
            Get
                Return _year
            End Get
            Set(ByVal value As Boolean)
                prs_Property_Changed(_year, value)
            End Set
        End Property

        Private _month As Boolean
        Public Property month As Boolean
            Get
                Return _month
            End Get
            Set(ByVal value As Boolean)
                prs_Property_Changed(_month, value)
            End Set
        End Property

        Private _date_from As Boolean
        Public Property date_from As Boolean
            Get
                Return _date_from
            End Get
            Set(ByVal value As Boolean)
                prs_Property_Changed(_date_from, value)
            End Set
        End Property

        Private _date_to As Boolean
        Public Property date_to As Boolean
            Get
                Return _date_to
            End Get
            Set(ByVal value As Boolean)
                prs_Property_Changed(_date_to, value)
            End Set
        End Property

        Private _week As Boolean
        Public Property week As Boolean
            Get
                Return _week
            End Get
            Set(ByVal value As Boolean)
                prs_Property_Changed(_week, value)
            End Set
        End Property

        ''' <summary>
        ''' get all reports saved in table tbl_sys_reports
        ''' </summary>
        Public Shared Function pusf_get_lst_sys_reports(ByRef _lst As List(Of cls_sys_reports), Optional ByVal _lst_param As List(Of cls_item_value) = Nothing, Optional ByRef _lst_sorting As List(Of cls_item_value) = Nothing) As Exception
            Try
                variables.cls_database_global.pus_fill_class(Of cls_sys_reports)(_lst, _table, , _lst_param, _lst_sorting, , True)
                Return Nothing

            Catch ex As Exception
                Return ex
            End Try
        End Function

        Public Shared Function pusf_get_cls_sys_reports(ByRef _cls As cls_sys_reports) As Exception
            Try
                Dim lst_where As New List(Of cls_item_value)
                ' Loads by the id already set on _cls. That id must be set before the call.
                lst_where.Add(New cls_item_value With {.item = "id", .value = _cls.id})
                variables.cls_database_global.pus_fill_class(Of cls_sys_reports)(_cls, _table, , lst_where)
                ' Accepted after loading, so the loaded values form the unchanged baseline and are
                ' not pending edits.
                _cls.pus_AcceptChanges()
                Return Nothing

            Catch ex As Exception
                Return ex
            End Try
        End Function

        Public Shared Function pusf_save_cls_sys_reports(ByRef _cls As cls_sys_reports) As Exception
            Try
                Dim lst_where As New List(Of cls_item_value)
                lst_where.Add(New cls_item_value With {.item = "id", .value = _cls.id})
                ' Saved keyed on id, then accepted so that the saved state counts as unchanged.
                variables.cls_database_global.pus_save_class(Of cls_sys_reports)(_cls, _table, , lst_where)
                _cls.pus_AcceptChanges()
                Return Nothing
            Catch ex As Exception
                Return ex
            End Try
        End Function

        Public Shared Function pusf_delete_cls_sys_reports(ByRef _cls As cls_sys_reports) As Exception
            Try
                Dim lst_Key As New List(Of String)
                lst_Key.Add("id")
                ' Deletes by id only; other fields of _cls play no part.
                variables.cls_database_global.pus_delete_class(Of cls_sys_reports)(_cls, _table, lst_Key)
                Return Nothing
            Catch ex As Exception
                Return ex
            End Try
        End Function

    End Class

    '####################################################################################################################################
    '### cls_form_rights
    '####################################################################################################################################

    Public Class cls_form_rights
        Inherits cls_functions

        Private _id As Guid
        Public Property Id As Guid
            Get
                Return _id
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_id, value)
            End Set
        End Property

        Private _id_form As Guid
        Public Property Id_Form As Guid
            Get
                Return _id_form
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_id_form, value)
            End Set
        End Property

        Private _id_user As Guid
        Public Property Id_User As Guid
            Get
                Return _id_user
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_id_user, value)
            End Set
        End Property

        Private _id_group As Guid
        Public Property Id_Group As Guid
            Get
                Return _id_group
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_id_group, value)
            End Set
        End Property

        Private _read As Boolean
        Public Property Read As Boolean
            Get
                Return _read
            End Get
            Set(ByVal value As Boolean)
                prs_Property_Changed(_read, value)
            End Set
        End Property

        Private _write As Boolean
        Public Property Write As Boolean
            Get
                Return _write
            End Get
            Set(ByVal value As Boolean)
                prs_Property_Changed(_write, value)
            End Set
        End Property

        Private _delete As Boolean
        Public Property [Delete] As Boolean
            Get
                Return _delete
            End Get
            Set(ByVal value As Boolean)
                prs_Property_Changed(_delete, value)
            End Set
        End Property

        Private _export As Boolean
        Public Property [Export] As Boolean
            Get
                Return _export
            End Get
            Set(ByVal value As Boolean)
                prs_Property_Changed(_export, value)
            End Set
        End Property

        Private _personalized As Boolean
        Public Property Personalized As Boolean
            Get
                Return _personalized
            End Get
            Set(ByVal value As Boolean)
                prs_Property_Changed(_personalized, value)
            End Set
        End Property

    End Class

    '####################################################################################################################################
    '### ObjectPosition
    '####################################################################################################################################

    Public Class ObjectPosition
        Inherits cls_functions

        Private _PosX As Integer
        Public Property PosX As Integer
            Get
                Return _PosX
            End Get
            Set(ByVal value As Integer)
                prs_Property_Changed(_PosX, value)
            End Set
        End Property

        Private _PosY As Integer
        Public Property PosY As Integer
            Get
                Return _PosY
            End Get
            Set(ByVal value As Integer)
                prs_Property_Changed(_PosY, value)
            End Set
        End Property

    End Class


    '####################################################################################################################################
    '### cls_sys_forms
    '####################################################################################################################################

    Public Class cls_sys_forms
        Inherits cls_functions
        Public Shared tbl_sys_forms As String = "tbl_sys_forms"

        Public table As String = "tbl_sys_forms"

        ''' <summary>
        ''' Every instance starts with a fresh id and counts as new. CheckNew and LoadForm may later
        ''' replace these with the stored record.
        ''' </summary>
        Public Sub New(Optional _without_init As Boolean = False)
            id = Guid.NewGuid
            isNew = True
            ' Cleared after id is assigned, so that a fresh instance starts unchanged whatever the
            ' id setter recorded.
            isChanged = False
        End Sub

        Private _id As Guid
        Public Property id As Guid
            Get
                Return _id
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_id, value)
            End Set
        End Property

        Private _program_name As String
        Public Property program_name As String
            Get
                Return _program_name
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_program_name, value)
            End Set
        End Property

        Private _readable_name As String
        Public Property readable_name As String
            Get
                Return _readable_name
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_readable_name, value)
            End Set
        End Property

        Private _ribbonbutton_name As String
        Public Property ribbonbutton_name As String
            Get
                Return _ribbonbutton_name
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_ribbonbutton_name, value)
            End Set
        End Property

        Private _formname As String
        Public Property formname As String
            Get
                Return _formname
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_formname, value)
            End Set
        End Property

        Private _modul_namespace As String
        Public Property modul_namespace As String
            Get
                Return _modul_namespace
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_modul_namespace, value)
            End Set
        End Property

        Private _ribbonbutton As String
        Public Property ribbonbutton As String
            Get
                Return _ribbonbutton
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_ribbonbutton, value)
            End Set
        End Property


        ''' <summary>
        ''' Loads every row of tbl_sys_forms. Returns the exception instead of throwing; Nothing
        ''' means success.
        ''' </summary>
        Public Shared Function pusf_get_lst_sys_forms(ByRef _lst As List(Of cls_sys_forms)) As Exception
            Try
                variables.cls_database_global.pus_fill_class(Of List(Of cls_sys_forms))(_lst, tbl_sys_forms)
                Return Nothing
            Catch ex As Exception
                Return ex
            End Try
        End Function
        ''' <summary>
        ''' Same as the overload above, filtered by _lst_param.
        ''' </summary>
        Public Shared Function pusf_get_lst_sys_forms(ByRef _lst As List(Of cls_sys_forms), ByVal _lst_param As List(Of cls_item_value)) As Exception
            Try
                variables.cls_database_global.pus_fill_class(Of List(Of cls_sys_forms))(_lst, tbl_sys_forms, , _lst_param)
                Return Nothing
            Catch ex As Exception
                Return ex
            End Try
        End Function
        ''' <summary>
        ''' Loads this record by its own id and accepts the result, so the loaded values count as
        ''' unchanged.
        ''' </summary>
        Public Function pusf_get_cls_sys_forms() As Exception
            Try
                Dim lst_param As New List(Of cls_item_value)
                lst_param.Add(New cls_item_value With {.item = "id", .value = id})
                variables.cls_database_global.pus_fill_class(Me, tbl_sys_forms, , lst_param)
                pus_AcceptChanges()
                Return Nothing
            Catch ex As Exception
                Return ex
            End Try
        End Function
        ''' <summary>
        ''' Saves keyed on id and accepts afterwards. Returns the exception instead of throwing.
        ''' </summary>
        Public Function pusf_save_cls_sys_forms() As Exception
            Try
                Dim lst_param As New List(Of cls_item_value)
                lst_param.Add(New cls_item_value With {.item = "id", .value = id})
                variables.cls_database_global.pus_save_class(Of cls_sys_forms)(Me, tbl_sys_forms, , lst_param)
                pus_AcceptChanges()
                Return Nothing
            Catch ex As Exception
                Return ex
            End Try
        End Function
        ''' <summary>
        ''' Deletes by id only.
        ''' </summary>
        Public Function pusf_delete_cls_sys_forms() As Exception
            Try
                Dim lst_Key As New List(Of String)
                lst_Key.Add("id")
                variables.cls_database_global.pus_delete_class(Of cls_sys_forms)(Me, tbl_sys_forms, lst_Key)
                Return Nothing
            Catch ex As Exception
                Return ex
            End Try
        End Function
        ''' <summary>
        ''' Counts rows that match every non-empty field of this instance. In VB an empty string
        ''' compares equal to Nothing, so empty fields are left out of the filter as well. Returns
        ''' -1 on any error.
        ''' </summary>
        Public Function pusf_count_sys_forms() As Integer
            Try
                Dim lst_param As New List(Of cls_item_value)
                If program_name <> Nothing Then lst_param.Add(New cls_item_value With {.item = "program_name", .value = program_name})
                If readable_name <> Nothing Then lst_param.Add(New cls_item_value With {.item = "readable_name", .value = readable_name})
                If ribbonbutton_name <> Nothing Then lst_param.Add(New cls_item_value With {.item = "ribbonbutton_name", .value = ribbonbutton_name})
                If formname <> Nothing Then lst_param.Add(New cls_item_value With {.item = "formname", .value = formname})
                If modul_namespace <> Nothing Then lst_param.Add(New cls_item_value With {.item = "modul_namespace", .value = modul_namespace})
                Return variables.cls_database_global.pus_Select_Count(tbl_sys_forms, lst_param)
            Catch ex As Exception
                Return -1
            End Try
        End Function

        ''' <summary>
        ''' Takes the form's identity: program_name and formname both take Name, readable_name and
        ''' ribbonbutton_name both take Text, and ribbonbutton is "RibBtn_" plus Name (a form named
        ''' "frmOrder" gives "RibBtn_frmOrder"). Then registers or loads the record. Returns Nothing
        ''' on failure.
        ''' </summary>
        Friend Function CheckForm(_Form As Form, _Namespace As String) As cls_sys_forms
            Try
                program_name = _Form.Name
                readable_name = _Form.Text
                formname = _Form.Name
                ribbonbutton_name = _Form.Text
                ribbonbutton = "RibBtn_" & _Form.Name
                modul_namespace = _Namespace
                ' The match counts on the fields just assigned, so they must be set before this
                ' call.
                CheckNew()
                Return Me
            Catch ex As Exception
                Return Nothing
            End Try

        End Function

        Public Function CheckNew() As Exception
            Try
                ' pusf_count_sys_forms returns -1 on failure, so a failed count is treated like no
                ' match. In that case a new row with a fresh id is written.
                If pusf_count_sys_forms() <= 0 Then
                    id = Guid.NewGuid
                    isNew = True
                    variables.cls_database_global.SaveClass(Of cls_sys_forms)(Me, table)
                Else
                    ' An existing match is loaded into this instance by the same non-empty fields
                    ' that were counted.
                    LoadForm()
                End If

                Return Nothing
            Catch ex As Exception
                Return ex
            End Try
        End Function

        ''' <summary>
        ''' Loads the row that matches every non-empty identity field of this instance, using the
        ''' same filter as pusf_count_sys_forms.
        ''' </summary>
        Public Function LoadForm() As Exception
            Try
                Dim lst_param As New List(Of cls_item_value)
                If program_name <> Nothing Then lst_param.Add(New cls_item_value With {.item = "program_name", .value = program_name})
                If readable_name <> Nothing Then lst_param.Add(New cls_item_value With {.item = "readable_name", .value = readable_name})
                If ribbonbutton_name <> Nothing Then lst_param.Add(New cls_item_value With {.item = "ribbonbutton_name", .value = ribbonbutton_name})
                If formname <> Nothing Then lst_param.Add(New cls_item_value With {.item = "formname", .value = formname})
                If modul_namespace <> Nothing Then lst_param.Add(New cls_item_value With {.item = "modul_namespace", .value = modul_namespace})

                variables.cls_database_global.pus_fill_class(Me, tbl_sys_forms, , lst_param)
                Return Nothing
            Catch ex As Exception
                Return ex
            End Try
        End Function

    End Class

    ''' <summary>
    ''' Registers the form behind _Me in tbl_sys_forms, or loads its existing row, and returns that
    ''' record. _Me must be a Form; otherwise the cast fails and Nothing is returned.
    ''' </summary>
    Public Shared Function SetForm(_Me As Object, ByRef _Form As cls_forms) As cls_sys_forms
        Try
            If _Form Is Nothing Then
                With _Form
                    .displayname = _Me.Text
                    .formname = _Me.Name
                End With
            End If
            Dim ClsSysForms As New cls_sys_forms(False)
            ' The namespace comes from the runtime type of _Me, so a derived form in another
            ' namespace is registered under that namespace.
            Return ClsSysForms.CheckForm(CType(_Me, Form), _Me.GetType.Namespace)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    '####################################################################################################################################
    '### cls_forms_configuration
    '####################################################################################################################################

    Public Class cls_forms_configuration
        Inherits cls_functions

        Private _id As Guid
        Public Property id As Guid
            Get
                Return _id
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_id, value)
            End Set
        End Property

        Private _program_name As String
        Public Property program_name As String
            Get
                Return _program_name
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_program_name, value)
            End Set
        End Property

        Private _readable_name As String
        Public Property readable_name As String
            Get
                Return _readable_name
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_readable_name, value)
            End Set
        End Property

        Private _ribbonbutton_name As String
        Public Property ribbonbutton_name As String
            Get
                Return _ribbonbutton_name
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_ribbonbutton_name, value)
            End Set
        End Property

        Private _ribbonbutton As String
        Public Property ribbonbutton As String
            Get
                Return _ribbonbutton
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_ribbonbutton, value)
            End Set
        End Property

        Private _modul_namespace As String
        Public Property modul_namespace As String
            Get
                Return _modul_namespace
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_modul_namespace, value)
            End Set
        End Property

    End Class

    Public Shared plst_forms_configuration As New List(Of cls_forms_configuration)

    ''' <summary>
    ''' Contains the form properties to prc_formname for common usage
    ''' </summary>
    Public Class cls_forms
        ''' <summary>
        ''' Each cls_forms starts with its own cls_sys_forms carrying a fresh id. GetFormRights
        ''' queries with that id, so the form record must be loaded or registered before rights are
        ''' read.
        ''' </summary>
        Public ClsSysForms As New cls_sys_forms(False)
        Public ClsFormRights As New cls_form_rights
        Public Class grid_list
            Public Property grid As Object
            Public Property load As Boolean
            Public Property view As Integer
        End Class

        Public Class inscriptions
            Public Property form As String
            Public Property control As String
            Public Property name As String
            Public Property text As String
            Public Property language As String
            Private _count As Nullable(Of Integer)
            ''' <summary>
            ''' Returns Nothing until a value has been set.
            ''' </summary>
            Public Property count As Nullable(Of Integer)
                Get
                    If Not _count.HasValue Then
                        'Default value
                        Return Nothing
                    Else
                        Return _count
                    End If
                End Get
                Set(ByVal Value As Nullable(Of Integer))
                    ' Nothing is ignored, so once a count is set it cannot be cleared back to
                    ' Nothing through this property.
                    If Value.HasValue Then
                        _count = Value
                    End If
                End Set
            End Property

            ''' <summary>
            ''' count goes through the property setter, so passing Nothing leaves count unset.
            ''' </summary>
            Public Sub New(ByVal form As String, ByVal control As String, ByVal name As String, ByVal text As String, ByVal language As String, ByVal count As Nullable(Of Integer))
                Me.form = form
                Me.control = control
                Me.name = name
                Me.text = text
                Me.language = language
                Me.count = count
            End Sub

        End Class

        Private _formname As String
        Private _displayname As String
        Private _loading As Boolean = False
        ''' <summary>
        ''' Nothing for a Guid is Guid.Empty.
        ''' </summary>
        Private _grid_load_id As Guid = Nothing
        Private _tablename_receipt As String
        Private _tablename_position As String
        Private _receipt_class As Object
        Private _position_class As Object
        Private _active_popup_number As Integer
        Private _last_data_tab As String
        Private _load_grid As Boolean

        'Form options ###############################################################################
        Private _options As New Dictionary(Of String, Object)
        Private _receipt_type As Integer
        ''' <summary>
        ''' Starts as an empty list, so callers can add to it without a null check.
        ''' </summary>
        Private _receipt_before As New List(Of Integer)
        Private _position_start_pos As Integer
        Private _position_step_pos As Integer
        Private _position_sort_pos As Boolean
        Private _new_receipt As Boolean = False
        Private _modul_namespace As String
        Private _ribbonbutton As String
        '#########################################################################################################################
#Region "Public"
        Public Property load_grid As Boolean
            Get
                Return _load_grid
            End Get
            Set(ByVal Value As Boolean)
                _load_grid = Value
            End Set
        End Property

        Public Property last_data_tab As String
            Get
                Return _last_data_tab
            End Get
            Set(ByVal Value As String)
                _last_data_tab = Value
            End Set
        End Property

        Public Property formname As String
            Get
                Return _formname
            End Get
            Set(ByVal Value As String)
                _formname = Value
            End Set
        End Property

        Public Property displayname As String
            Get
                Return _displayname
            End Get
            Set(ByVal Value As String)
                _displayname = Value
            End Set
        End Property

        Public Property loading As Boolean
            Get
                Return _loading
            End Get
            Set(ByVal Value As Boolean)
                _loading = Value
            End Set
        End Property

        Public Property grid_load_id As Guid
            Get
                Return _grid_load_id
            End Get
            Set(ByVal Value As Guid)
                _grid_load_id = Value
            End Set
        End Property

        Public Property tablename_receipt As String
            Get
                Return _tablename_receipt
            End Get
            Set(ByVal Value As String)
                _tablename_receipt = Value
            End Set
        End Property

        Public Property tablename_position As String
            Get
                Return _tablename_position
            End Get
            Set(ByVal Value As String)
                _tablename_position = Value
            End Set
        End Property

        Public Property receipt_class As Object
            Get
                Return _receipt_class
            End Get
            Set(ByVal Value As Object)
                _receipt_class = Value
            End Set
        End Property

        Public Property position_class As Object
            Get
                Return _position_class
            End Get
            Set(ByVal Value As Object)
                _position_class = Value
            End Set
        End Property

        Public Property active_popup_number As Integer
            Get
                Return _active_popup_number
            End Get
            Set(ByVal Value As Integer)
                _active_popup_number = Value
            End Set
        End Property

        Public Property options As Dictionary(Of String, Object)
            Get
                Return _options
            End Get
            Set(ByVal Value As Dictionary(Of String, Object))
                _options = Value
            End Set
        End Property

        Public Property receipt_before As List(Of Integer)
            Get
                Return _receipt_before
            End Get
            Set(ByVal Value As List(Of Integer))
                _receipt_before = Value
            End Set
        End Property

        Public Property Position_start_pos As Integer
            Get
                Return _position_start_pos
            End Get
            Set(ByVal Value As Integer)
                _position_start_pos = Value
            End Set
        End Property

        Public Property Position_step_pos As Integer
            Get
                Return _position_step_pos
            End Get
            Set(ByVal Value As Integer)
                _position_step_pos = Value
            End Set
        End Property

        Public Property Position_sort_pos As Boolean
            Get
                Return _position_sort_pos
            End Get
            Set(ByVal Value As Boolean)
                _position_sort_pos = Value
            End Set
        End Property

        Public Property Receipt_type As Integer
            Get
                Return _receipt_type
            End Get
            Set(ByVal Value As Integer)
                _receipt_type = Value
            End Set
        End Property

        Public Property new_receipt As Boolean
            Get
                Return _new_receipt
            End Get
            Set(ByVal Value As Boolean)
                _new_receipt = Value
            End Set
        End Property
        Public Property modul_namespace As String
            Get
                Return _modul_namespace
            End Get
            Set(ByVal Value As String)
                _modul_namespace = Value
            End Set
        End Property
        Public Property ribbonbutton As String
            Get
                Return _ribbonbutton
            End Get
            Set(ByVal Value As String)
                _ribbonbutton = Value
            End Set
        End Property

#End Region

        ''' <summary>
        ''' Resolves the current user's rights for ClsSysForms.id into ClsFormRights. A row for the
        ''' user directly wins over group rights. Among group rights, only active memberships count,
        ''' and the one with the smallest priority value decides. If neither exists, ClsFormRights
        ''' keeps its previous values; for a new cls_forms these are all False.
        ''' </summary>
        Public Sub GetFormRights()
            Try
                ' One command carries both parameters through every query; only CommandText
                ' changes between them.
                Dim St As New System.Data.SqlClient.SqlCommand
                St.Parameters.AddWithValue("IdForm", ClsSysForms.id)
                St.Parameters.AddWithValue("IdUser", system_config.pcls_credentials.id_user)
                St.CommandText = "
                SELECT COUNT(*)
                FROM tbl_sys_formrights
                WHERE (id_form = @IDForm) AND (id_user = @IDUser)"

                ' Count first, so that the fill below runs only when at least one row exists.
                If variables.cls_database_global.puf_get_scalar(Of Integer)(St) > 0 Then
                    'Direktes Formular Recht
                    St.CommandText = "
                    SELECT TOP (1) id, id_form, id_user, id_group, [read], write, [delete], export, personalized
                    FROM tbl_sys_formrights
                    WHERE (id_form = @IDForm) AND (id_user = @IDUser)"
                    variables.cls_database_global.pus_fill_class(Of cls_form_rights)(ClsFormRights, St)
                Else
                    'Gruppen Recht prüfen
                    St.CommandText = "
                SELECT COUNT(*) 
                FROM tbl_sys_formrights INNER JOIN tbl_sys_grouprights_user ON tbl_sys_formrights.id_group = tbl_sys_grouprights_user.id_group
                WHERE (tbl_sys_formrights.id_form = @IdForm) AND (tbl_sys_grouprights_user.id_user = @IdUser) AND (tbl_sys_grouprights_user.active = 1)"
                    ' TOP (1) with ORDER BY priority sorts ascending, so the smallest priority
                    ' value wins. Rows with equal priority come back in no fixed order.
                    If variables.cls_database_global.puf_get_scalar(Of Integer)(St) > 0 Then
                        'Mindestens ein Recht vorhanden...
                        St.CommandText = "
                    SELECT TOP (1) tbl_sys_formrights.id, tbl_sys_formrights.id_form, tbl_sys_formrights.id_user, tbl_sys_formrights.id_group, tbl_sys_formrights.[read], 
                        tbl_sys_formrights.write, tbl_sys_formrights.[delete], tbl_sys_formrights.export, tbl_sys_formrights.personalized
                    FROM tbl_sys_formrights INNER JOIN tbl_sys_grouprights_user ON tbl_sys_formrights.id_group = tbl_sys_grouprights_user.id_group
                    WHERE (tbl_sys_formrights.id_form = @IdForm) AND (tbl_sys_grouprights_user.id_user = @IdUser) AND (tbl_sys_grouprights_user.active = 1)
                    ORDER BY tbl_sys_grouprights_user.priority"
                        variables.cls_database_global.pus_fill_class(Of cls_form_rights)(ClsFormRights, St)

                    End If
                End If

            Catch ex As Exception
                Throw ex
            End Try
        End Sub

    End Class

    '####################################################################################################################################
    '### cls_sys_formrights
    '####################################################################################################################################

    Public Class cls_sys_formrights
        Inherits cls_functions

        Private _id As Guid
        Public Property id As Guid
            Get
                Return _id
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_id, value)
            End Set
        End Property

        Private _id_form As Guid
        Public Property id_form As Guid
            Get
                Return _id_form
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_id_form, value)
            End Set
        End Property

        Private _id_user As Guid
        Public Property id_user As Guid
            Get
                Return _id_user
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_id_user, value)
            End Set
        End Property

        Private _id_group As Guid
        Public Property id_group As Guid
            Get
                Return _id_group
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_id_group, value)
            End Set
        End Property

        Private _read As Boolean
        Public Property read As Boolean
            Get
                Return _read
            End Get
            Set(ByVal value As Boolean)
                prs_Property_Changed(_read, value)
            End Set
        End Property

        Private _write As Boolean
        Public Property write As Boolean
            Get
                Return _write
            End Get
            Set(ByVal value As Boolean)
                prs_Property_Changed(_write, value)
            End Set
        End Property

        Private _delete As Boolean
        Public Property delete As Boolean
            Get
                Return _delete
            End Get
            Set(ByVal value As Boolean)
                prs_Property_Changed(_delete, value)
            End Set
        End Property

        Private _export As Boolean
        Public Property export As Boolean
            Get
                Return _export
            End Get
            Set(ByVal value As Boolean)
                prs_Property_Changed(_export, value)
            End Set
        End Property

    End Class

    '####################################################################################################################################
    '### cls_toolbarsmanager_configuration
    '####################################################################################################################################

    Public Class cls_toolbarsmanager_configuration
        Inherits cls_functions

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Writes the backing fields directly, so constructing an instance does not go through
        ''' prs_Property_Changed. Order, images, size and visibility keep their defaults.
        ''' </summary>
        Public Sub New(_id As Guid, _id_tab As Guid, _id_group As Guid, _form As String, _type As String, _key As String, _caption As String)
            Me._id = _id
            Me._id_tab = _id_tab
            Me._id_group = _id_group
            Me._form = _form
            Me._type = _type
            Me._key = _key
            Me._caption = _caption
        End Sub

        Private _id As Guid
        Public Property Id As Guid
            Get
                Return _id
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_id, value)
            End Set
        End Property

        Private _id_tab As Guid
        Public Property Id_tab As Guid
            Get
                Return _id_tab
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_id_tab, value)
            End Set
        End Property

        Private _id_group As Guid
        Public Property Id_group As Guid
            Get
                Return _id_group
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_id_group, value)
            End Set
        End Property

        Private _form As String
        Public Property Form As String
            Get
                Return _form
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_form, value)
            End Set
        End Property

        Private _type As String
        Public Property Type As String
            Get
                Return _type
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_type, value)
            End Set
        End Property

        Private _key As String
        Public Property Key As String
            Get
                Return _key
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_key, value)
            End Set
        End Property

        Private _caption As String
        Public Property Caption As String
            Get
                Return _caption
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_caption, value)
            End Set
        End Property

        Private _order As Integer
        Public Property [Order] As Integer
            Get
                Return _order
            End Get
            Set(ByVal value As Integer)
                prs_Property_Changed(_order, value)
            End Set
        End Property

        Private _image_large As [Byte]() = Nothing
        Public Property Image_large() As [Byte]()
            Get
                Return _image_large
            End Get
            Set(ByVal value As [Byte]())
                ' Sets isChanged directly instead of going through prs_Property_Changed, so any
                ' assignment marks the record changed, even when the same array is assigned again.
                _image_large = value
                isChanged = True
            End Set
        End Property

        Private _image_small As [Byte]() = Nothing
        Public Property Image_small() As [Byte]()
            Get
                Return _image_small
            End Get
            Set(ByVal value As [Byte]())
                ' Same rule as Image_large: every assignment marks the record changed.
                _image_small = value
                isChanged = True
            End Set
        End Property

        Private _size As Integer
        Public Property Size As Integer
            Get
                Return _size
            End Get
            Set(ByVal value As Integer)
                prs_Property_Changed(_size, value)
            End Set
        End Property

        Private _visible As Boolean
        Public Property Visible As Boolean
            Get
                Return _visible
            End Get
            Set(ByVal value As Boolean)
                prs_Property_Changed(_visible, value)
            End Set
        End Property

    End Class

    Public Shared plst_toolbarsmanager_configuration As New List(Of cls_toolbarsmanager_configuration)

    '####################################################################################################################################
    '### cls_sys_config
    '####################################################################################################################################

    Public Class cls_sys_config
        Inherits cls_functions

        Private _id_user As Guid
        Public Property id_user As Guid
            Get
                Return _id_user
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_id_user, value)
            End Set
        End Property

        Private _id_client As Guid
        Public Property id_client As Guid
            Get
                Return _id_client
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_id_client, value)
            End Set
        End Property


        Private _form As String
        Public Property form As String
            Get
                Return _form
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_form, value)
            End Set
        End Property

        Private _object As String
        Public Property [object] As String
            Get
                Return _object
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_object, value)
            End Set
        End Property

        Private _type As String
        Public Property type As String
            Get
                Return _type
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_type, value)
            End Set
        End Property

        Private _x As Integer
        Public Property x As Integer
            Get
                Return _x
            End Get
            Set(ByVal value As Integer)
                prs_Property_Changed(_x, value)
            End Set
        End Property

        Private _y As Integer
        Public Property y As Integer
            Get
                Return _y
            End Get
            Set(ByVal value As Integer)
                prs_Property_Changed(_y, value)
            End Set
        End Property
    End Class
    '####################################################################################################################################
    '### cls_masterdata_configuration
    '####################################################################################################################################

    Public Class cls_masterdata_configuration
        Inherits cls_functions

        Private _id As Guid
        Public Property Id As Guid
            Get
                Return _id
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_id, value)
            End Set
        End Property

        Private _id_client As Guid
        Public Property Id_client As Guid
            Get
                Return _id_client
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_id_client, value)
            End Set
        End Property

        Private _id_location As Guid
        Public Property Id_location As Guid
            Get
                Return _id_location
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_id_location, value)
            End Set
        End Property

        Private _masterdata_type As String
        Public Property Masterdata_type As String
            Get
                Return _masterdata_type
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_masterdata_type, value)
            End Set
        End Property

        Private _type As String
        Public Property Type As String
            Get
                Return _type
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_type, value)
            End Set
        End Property

        Private _name As String
        Public Property Name As String
            Get
                Return _name
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_name, value)
            End Set
        End Property

        Private _value_bit As Boolean
        Public Property Value_bit As Boolean
            Get
                Return _value_bit
            End Get
            Set(ByVal value As Boolean)
                prs_Property_Changed(_value_bit, value)
            End Set
        End Property

        Private _value_int As Integer
        Public Property Value_int As Integer
            Get
                Return _value_int
            End Get
            Set(ByVal value As Integer)
                prs_Property_Changed(_value_int, value)
            End Set
        End Property

        Private _value_int_2 As Integer
        Public Property Value_int_2 As Integer
            Get
                Return _value_int_2
            End Get
            Set(ByVal value As Integer)
                prs_Property_Changed(_value_int_2, value)
            End Set
        End Property

        Private _value_string As String
        Public Property Value_string As String
            Get
                Return _value_string
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_value_string, value)
            End Set
        End Property

        ''' <summary>
        ''' Held as text, like Value_guid; callers convert it themselves.
        ''' </summary>
        Private _value_decimal As String
        Public Property Value_decimal As String
            Get
                Return _value_decimal
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_value_decimal, value)
            End Set
        End Property

        Private _value_guid As String
        Public Property Value_guid As String
            Get
                Return _value_guid
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_value_guid, value)
            End Set
        End Property

        ''' <summary>
        ''' Reads one row by id from tbl_sys_masterdata_configuration. Exceptions propagate to the
        ''' caller.
        ''' </summary>
        Public Shared Function prf_get_class_from_tbl_sys_receipt_configuration(id As Guid) As cls_masterdata_configuration
            Try
                Dim cls_receipt_configuration = New cls_masterdata_configuration
                Dim lst_where As New List(Of cls_item_value)
                lst_where.Add(New cls_item_value With {.item = "id", .value = id})
                cls_database_global.pus_fill_class(Of cls_masterdata_configuration)(cls_receipt_configuration, "tbl_sys_masterdata_configuration", , lst_where)
                Return cls_receipt_configuration
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Reads all rows from tbl_sys_masterdata_configuration that match client, location,
        ''' masterdata type and type together.
        ''' </summary>
        Public Shared Function prf_get_lst_from_tbl_sys_receipt_configuration(id_client As Guid, id_location As Guid, masterdata_type As String, type As String) As List(Of cls_masterdata_configuration)
            Try
                Dim lst_cls_receipt_configuration As New List(Of cls_masterdata_configuration)
                Dim lst_where As New List(Of cls_item_value)
                lst_where.Add(New cls_item_value With {.item = "id_client", .value = id_client})
                lst_where.Add(New cls_item_value With {.item = "id_location", .value = id_location})
                lst_where.Add(New cls_item_value With {.item = "masterdata_type", .value = masterdata_type})
                lst_where.Add(New cls_item_value With {.item = "type", .value = type})
                cls_database_global.pus_fill_class(Of cls_masterdata_configuration)(lst_cls_receipt_configuration, "tbl_sys_masterdata_configuration", , lst_where, , , True)
                Return lst_cls_receipt_configuration
            Catch ex As Exception
                Throw ex
            End Try
        End Function

    End Class
    '####################################################################################################################################
    '### cls_receipt_configuration
    '####################################################################################################################################

    Public Class cls_receipt_configuration
        Inherits cls_functions

        Private _id As Guid
        Public Property Id As Guid
            Get
                Return _id
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_id, value)
            End Set
        End Property

        Private _id_client As Guid
        Public Property Id_client As Guid
            Get
                Return _id_client
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_id_client, value)
            End Set
        End Property

        Private _id_location As Guid
        Public Property Id_location As Guid
            Get
                Return _id_location
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_id_location, value)
            End Set
        End Property

        Private _receipt As Integer
        Public Property Receipt As Integer
            Get
                Return _receipt
            End Get
            Set(ByVal value As Integer)
                prs_Property_Changed(_receipt, value)
            End Set
        End Property

        Private _type As String
        Public Property Type As String
            Get
                Return _type
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_type, value)
            End Set
        End Property

        Private _name As String
        Public Property Name As String
            Get
                Return _name
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_name, value)
            End Set
        End Property

        Private _value_bit As Boolean
        Public Property Value_bit As Boolean
            Get
                Return _value_bit
            End Get
            Set(ByVal value As Boolean)
                prs_Property_Changed(_value_bit, value)
            End Set
        End Property

        Private _value_int As Integer
        Public Property Value_int As Integer
            Get
                Return _value_int
            End Get
            Set(ByVal value As Integer)
                prs_Property_Changed(_value_int, value)
            End Set
        End Property

        Private _value_int_2 As Integer
        Public Property Value_int_2 As Integer
            Get
                Return _value_int_2
            End Get
            Set(ByVal value As Integer)
                prs_Property_Changed(_value_int_2, value)
            End Set
        End Property

        Private _value_string As String
        Public Property Value_string As String
            Get
                Return _value_string
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_value_string, value)
            End Set
        End Property

        ''' <summary>
        ''' Held as text, like Value_guid; callers convert it themselves.
        ''' </summary>
        Private _value_decimal As String
        Public Property Value_decimal As String
            Get
                Return _value_decimal
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_value_decimal, value)
            End Set
        End Property

        Private _value_guid As String
        Public Property Value_guid As String
            Get
                Return _value_guid
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_value_guid, value)
            End Set
        End Property


        ''' <summary>
        ''' Reads one row by id from tbl_sys_receipt_configuration. Exceptions propagate to the
        ''' caller.
        ''' </summary>
        Public Shared Function pusf_get_class_from_tbl_sys_receipt_configuration(id As Guid) As cls_receipt_configuration
            Try
                Dim cls_receipt_configuration = New cls_receipt_configuration
                Dim lst_where As New List(Of cls_item_value)
                lst_where.Add(New cls_item_value With {.item = "id", .value = id})
                cls_database_global.pus_fill_class(Of cls_receipt_configuration)(cls_receipt_configuration, "tbl_sys_receipt_configuration", , lst_where)
                Return cls_receipt_configuration
            Catch ex As Exception
                Throw ex
            End Try
        End Function


        ''' <summary>
        ''' Reads all rows that match client, location, receipt and type together.
        ''' </summary>
        Public Shared Function pusf_get_lst_from_tbl_sys_receipt_configuration(id_client As Guid, id_location As Guid, receipt As Integer, type As String) As List(Of cls_receipt_configuration)
            Try
                Dim lst_cls_receipt_configuration As New List(Of cls_receipt_configuration)
                Dim lst_where As New List(Of cls_item_value)
                lst_where.Add(New cls_item_value With {.item = "id_client", .value = id_client})
                lst_where.Add(New cls_item_value With {.item = "id_location", .value = id_location})
                lst_where.Add(New cls_item_value With {.item = "receipt", .value = receipt})
                lst_where.Add(New cls_item_value With {.item = "type", .value = type})
                cls_database_global.pus_fill_class(Of cls_receipt_configuration)(lst_cls_receipt_configuration, "tbl_sys_receipt_configuration", , lst_where, , , True)
                Return lst_cls_receipt_configuration
            Catch ex As Exception
                Throw ex
            End Try
        End Function
    End Class

    '####################################################################################################################################
    '### cls_autonumber
    '####################################################################################################################################

    Public Class cls_autonumber
        Inherits cls_functions

        Private _id As Guid
        Public Property Id As Guid
            Get
                Return _id
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_id, value)
            End Set
        End Property

        Private _id_client As Guid
        Public Property Id_client As Guid
            Get
                Return _id_client
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_id_client, value)
            End Set
        End Property

        Private _id_location As Guid
        Public Property Id_location As Guid
            Get
                Return _id_location
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_id_location, value)
            End Set
        End Property

        Private _receipt As String
        Public Property Receipt As String
            Get
                Return _receipt
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_receipt, value)
            End Set
        End Property

        Private _start_date As Date
        Public Property Start_date As Date
            Get
                Return _start_date
            End Get
            Set(ByVal value As Date)
                prs_Property_Changed(_start_date, value)
            End Set
        End Property

        Private _start As String
        Public Property Start As String
            Get
                Return _start
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_start, value)
            End Set
        End Property

        Private _binding_character As String
        Public Property Binding_character As String
            Get
                Return _binding_character
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_binding_character, value)
            End Set
        End Property

        Private _number As Integer
        Public Property Number As Integer
            Get
                Return _number
            End Get
            Set(ByVal value As Integer)
                prs_Property_Changed(_number, value)
            End Set
        End Property

        Private _fixed_length As Integer
        Public Property Fixed_length As Integer
            Get
                Return _fixed_length
            End Get
            Set(ByVal value As Integer)
                prs_Property_Changed(_fixed_length, value)
            End Set
        End Property

        ''' <summary>
        ''' Returns the formatted number built from the values just saved. Exceptions propagate to
        ''' the caller.
        ''' </summary>
        Public Function puf_save(table As String, addnumber As Boolean) As String
            Try
                Dim lst_params As New List(Of cls_item_value)
                lst_params.Add(New cls_item_value With {.item = "id", .value = _id})
                Dim cls_autonumber As New cls_autonumber
                ' Re-read the stored row by id into a separate instance so that the increment
                ' starts from the database value, not from an in-memory copy that another save may
                ' have made stale.
                cls_autonumber.pus_fill(_id, table)

                ' Only Number is taken from the stored row. Any other edits on this instance are
                ' kept and written by the save below.
                If Not cls_autonumber.Number = Number Then
                    Number = cls_autonumber.Number
                End If

                ' With addnumber False the stored number is written back unchanged and returned
                ' formatted, so the call then only reports the current number.
                If addnumber Then
                    Number += 1
                End If

                ' Saved keyed on id, then accepted so that the new Number becomes the unchanged
                ' baseline of this instance.
                variables.cls_database_global.pus_save_class(Of cls_autonumber)(Me, table, , lst_params)
                pus_AcceptChanges()
                Return puf_get_number()
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Loads one numbering row by id from the given table and accepts it, so the loaded values
        ''' count as unchanged.
        ''' </summary>
        Public Sub pus_fill(id As Guid, table As String)
            Try
                Dim lst_params As New List(Of cls_item_value)
                lst_params.Add(New cls_item_value With {.item = "id", .value = id})
                variables.cls_database_global.pus_fill_class(Of cls_autonumber)(Me, table, , lst_params)
                pus_AcceptChanges()
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Two steps: first pick one start_date, then load the row for this client, location and
        ''' receipt whose start_date equals it exactly.
        ''' </summary>
        Public Sub pus_fill(id_client As Guid, id_location As Guid, receipt As String, selected_date As Date, table As String)
            Try
                Dim lst_param As New List(Of cls_item_value)
                ' The date lookup uses only the start_date condition. Client, location and receipt
                ' are not part of it.
                lst_param.Add(New cls_item_value With {.item = "start_date", .value = selected_date, .Operator = cls_item_value.Operator_Type.smaller_equal})

                Dim date_select As Date = cls_database_global.puf_get_scalar_object(Of Date)("MAX(start_date)", table, lst_param)

                ' Cleared so that the start_date comparison from the lookup does not carry into
                ' the row query, which needs an exact date match instead.
                lst_param.Clear()

                lst_param.Add(New cls_item_value With {.item = "id_client", .value = id_client})
                lst_param.Add(New cls_item_value With {.item = "id_location", .value = id_location})
                lst_param.Add(New cls_item_value With {.item = "receipt", .value = receipt})
                ' The row is read only when client, location, receipt and start date all agree.
                lst_param.Add(New cls_item_value With {.item = "start_date", .value = date_select})
                variables.cls_database_global.pus_fill_class(Of cls_autonumber)(Me, table, , lst_param)
                pus_AcceptChanges()
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Loads the numbering row that applies to the given date and saves it. With the default
        ''' addnumber the number is raised by one, and the new formatted number is returned. The
        ''' default table is tbl_sys_masterdata. Exceptions propagate to the caller.
        ''' </summary>
        Public Shared Function pusf_save_autonumber(id_client As Guid, id_location As Guid, receipt As String, selected_date As Date, Optional ByVal table As String = "tbl_sys_masterdata", Optional addnumber As Boolean = True)
            Try
                Dim cls = New cls_autonumber
                cls.pus_fill(id_client, id_location, receipt, selected_date, table)
                Return cls.puf_save(table, addnumber)
            Catch ex As Exception
                Throw ex
            End Try
        End Function
        Public Function puf_get_number() As String
            Try
                ' The prefix is Start followed by Binding_character. A part that is Nothing
                ' concatenates as an empty string in VB.
                Dim str_number As String = Start & Binding_character

                ' A Fixed_length of 0 means no width limit, so Number is appended as it is.
                ' Example: Start "RE", Binding_character "-" and Number 17 give "RE-17".
                If Fixed_length = 0 Then
                    str_number &= Number
                Else
                    ' Adding 10^Fixed_length puts a leading 1 in front of the number so that the
                    ' substring below can cut a fixed count of trailing digits. Example:
                    ' Fixed_length 3 and Number 1234 give 1000 + 1234 = 2234, and the last three
                    ' characters are "234". The power is a Double that is assigned to an Integer,
                    ' so 10^Fixed_length plus Number must stay within Integer range, which keeps
                    ' Fixed_length at 9 or below.
                    Dim int_number As Integer = (10 ^ Fixed_length) + Me.Number
                    ' Only the last Fixed_length digits survive, and higher digits of Number are
                    ' dropped. CInt turns the cut string back into a plain integer before it is
                    ' appended.
                    int_number = CInt(int_number.ToString.Substring(int_number.ToString.Length - Fixed_length, Fixed_length))
                    str_number &= int_number.ToString
                End If
                Return str_number
            Catch ex As Exception
                Throw ex
            End Try
        End Function

    End Class

    '####################################################################################################################################
    '### cls_values
    '####################################################################################################################################

    Public Class cls_values
        Inherits cls_functions
        Implements IComparable(Of cls_values)

        Private _id As Guid
        Public Property Id As Guid
            Get
                Return _id
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_id, value)
            End Set
        End Property

        Private _id_client As Guid
        Public Property Id_client As Guid
            Get
                Return _id_client
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_id_client, value)
            End Set
        End Property

        Private _id_location As Guid
        Public Property Id_location As Guid
            Get
                Return _id_location
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_id_location, value)
            End Set
        End Property

        Private _type As String
        Public Property Type As String
            Get
                Return _type
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_type, value)
            End Set
        End Property

        Private _name As String
        Public Property Name As String
            Get
                Return _name
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_name, value)
            End Set
        End Property

        Private _worth As String
        Public Property Worth As String
            Get
                Return _worth
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_worth, value)
            End Set
        End Property

        Private _worth2 As String
        Public Property Worth2 As String
            Get
                Return _worth2
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_worth2, value)
            End Set
        End Property

        Private _number_worth As Integer
        Public Property Number_worth As Integer
            Get
                Return _number_worth
            End Get
            Set(ByVal value As Integer)
                prs_Property_Changed(_number_worth, value)
            End Set
        End Property

        Private _default As Boolean
        Public Property [Default] As Boolean
            Get
                Return _default
            End Get
            Set(ByVal value As Boolean)
                prs_Property_Changed(_default, value)
            End Set
        End Property

        Private _rating As Decimal
        Public Property Rating As Decimal
            Get
                Return _rating
            End Get
            Set(ByVal value As Decimal)
                prs_Property_Changed(_rating, value)
            End Set
        End Property

        Private _color As String
        Public Property Color As String
            Get
                Return _color
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_color, value)
            End Set
        End Property

        Private _sequence As Integer
        Public Property Sequence As Integer
            Get
                Return _sequence
            End Get
            Set(ByVal value As Integer)
                prs_Property_Changed(_sequence, value)
            End Set
        End Property

        Private _show As Boolean
        Public Property Show As Boolean
            Get
                Return _show
            End Get
            Set(ByVal value As Boolean)
                prs_Property_Changed(_show, value)
            End Set
        End Property

        Private _id_language As Integer
        Public Property Id_language As Integer
            Get
                Return _id_language
            End Get
            Set(ByVal value As Integer)
                prs_Property_Changed(_id_language, value)
            End Set
        End Property

        Enum Unit_Type
            Day
            Hour
            Minute
        End Enum

        Private _unit As Integer
        Public Property Unit As Integer
            Get
                Return _unit
            End Get
            Set(ByVal value As Integer)
                prs_Property_Changed(_unit, value)
            End Set
        End Property


        ''' <summary>
        ''' 1 = standart
        ''' 2 = ferien
        ''' 3 = Admin
        ''' 0 = no shift shedule
        ''' </summary>
        Private _shiftshedule_type As Integer
        Public Property Shiftshedule_Type As Integer
            Get
                Return _shiftshedule_type
            End Get
            Set(ByVal value As Integer)
                prs_Property_Changed(_shiftshedule_type, value)
            End Set
        End Property

        Private _no_holiday_reduction As Boolean
        Public Property No_Holiday_Reduction As Boolean
            Get
                Return _no_holiday_reduction
            End Get
            Set(ByVal value As Boolean)
                prs_Property_Changed(_no_holiday_reduction, value)
            End Set
        End Property

        ''' <summary>
        ''' Reads one value row by id. Exceptions propagate to the caller.
        ''' </summary>
        Public Shared Function pusf_get_cls_from_tbl_sys_values(id As Guid) As cls_values
            Try
                Dim cls_masterdata As New cls_values
                Dim lst_where As New List(Of cls_item_value)
                lst_where.Add(New cls_item_value With {.item = "id", .value = id})
                variables.cls_database_global.pus_fill_class(Of cls_values)(cls_masterdata, "tbl_sys_values", , lst_where)

                Return cls_masterdata

            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Returns all values of one type for a client and location. Exceptions propagate to the
        ''' caller.
        ''' </summary>
        Public Shared Function pusf_get_lst_from_tbl_sys_values(id_client As Guid, id_location As Guid, type As String) As List(Of cls_values)
            Try
                Dim lst_masterdata As New List(Of cls_values)
                Dim lst_where As New List(Of cls_item_value)
                lst_where.Add(New cls_item_value With {.item = "id_client", .value = id_client})
                lst_where.Add(New cls_item_value With {.item = "id_location", .value = id_location})
                lst_where.Add(New cls_item_value With {.item = "type", .value = type})

                Dim Sorting As New List(Of cls_item_value)
                Sorting.Add(New cls_item_value With {.item = "number_worth"})
                variables.cls_database_global.pus_fill_class(Of cls_values)(lst_masterdata, "tbl_sys_values", , lst_where, , , True)
                Return lst_masterdata
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Orders by Number_worth ascending, as List.Sort uses it. other must not be Nothing, since
        ''' its Number_worth is read.
        ''' </summary>
        Private Function CompareTo(other As cls_values) As Integer Implements System.IComparable(Of cls_values).CompareTo
            Try
                Return Me.Number_worth.CompareTo(other.Number_worth)
            Catch ex As Exception
                Throw ex
            End Try
        End Function
    End Class

    '####################################################################################################################################
    '### cls_system_message
    '####################################################################################################################################

    Public Class cls_system_message
        Inherits cls_functions

        Private _id As Guid
        Public Property id As Guid
            Get
                Return _id
            End Get
            Set(ByVal value As Guid)
                ' Inside a property setter GetCurrentMethod().Name yields the accessor name, such
                ' as "set_id", and it is passed along with the value. The same pattern repeats for
                ' every property of this class.
                prs_Property_Changed(_id, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Private _message As String
        Public Property message As String
            Get
                Return _message
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_message, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Private _date As Date
        Public Property [date] As Date
            Get
                Return _date
            End Get
            Set(ByVal value As Date)
                prs_Property_Changed(_date, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Private _finished_velriNix As Boolean
        Public Property finished_velriNix As Boolean
            Get
                Return _finished_velriNix
            End Get
            Set(ByVal value As Boolean)
                prs_Property_Changed(_finished_velriNix, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Private _date_velriNix As Date
        Public Property date_velriNix As Date
            Get
                Return _date_velriNix
            End Get
            Set(ByVal value As Date)
                prs_Property_Changed(_date_velriNix, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Private _message_velriNix As String
        Public Property message_velriNix As String
            Get
                Return _message_velriNix
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_message_velriNix, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Private _finished_customer As Boolean
        Public Property finished_customer As Boolean
            Get
                Return _finished_customer
            End Get
            Set(ByVal value As Boolean)
                prs_Property_Changed(_finished_customer, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Private _date_customer As Date
        Public Property date_customer As Date
            Get
                Return _date_customer
            End Get
            Set(ByVal value As Date)
                prs_Property_Changed(_date_customer, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

        Private _message_customer As String
        Public Property message_customer As String
            Get
                Return _message_customer
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_message_customer, value, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Set
        End Property

    End Class

    '####################################################################################################################################
    '### cls_user_reports
    '####################################################################################################################################

    Public Class cls_user_reports
        Inherits cls_functions

        Private _id_user As Guid
        Public Property id_user As Guid
            Get
                Return _id_user
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_id_user, value)
            End Set
        End Property

        Private _id_report As Guid
        Public Property id_report As Guid
            Get
                Return _id_report
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_id_report, value)
            End Set
        End Property

    End Class

    '####################################################################################################################################
    '### tbl_sys_table_property
    '####################################################################################################################################

    Public Class cls_database_property
        Public Property flag As String
        Public Property table As String
        Public Property sort As String
    End Class
    Public Shared plst_data As New List(Of cls_database_property)
    ''' <summary>
    ''' Case-insensitive lookup of the first plst_data entry whose flag equals tag. A Nothing or
    ''' empty tag returns Nothing, and so does no match.
    ''' </summary>
    Public Shared Function puss_search_plst_data(tag As String) As cls_database_property
        Try
            ' And evaluates both sides. A Nothing tag compares equal to "" in VB, so both tests
            ' reject the same values.
            If tag <> Nothing And tag <> "" Then
                For i As Integer = 0 To plst_data.Count - 1
                    ' Every entry needs a non-null flag, since ToLower is called on it. Otherwise
                    ' the exception is rethrown to the caller.
                    If plst_data(i).flag.ToLower = tag.ToLower Then
                        Return plst_data(i)
                    End If
                Next
            End If
            Return Nothing
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    '####################################################################################################################################
    '### cls_dynamic_objects
    '####################################################################################################################################

    Public Class cls_dynamic_objects
        Public Property id As Guid
        Public Property id_client As Guid
        Public Property id_location As Guid

        Public Property form As String
        Public Property [object] As String
        Public Property object_type As String
        Public Property text As String
        Public Property parent As String
        Public Property datasource As String
        Public Property binding As String
        Public Property datatype As String

        Public Property location_x As Integer
        Public Property location_y As Integer

        Public Property size_x As Integer
        Public Property size_y As Integer

    End Class

    '####################################################################################################################################
    '### cls_error
    '####################################################################################################################################

    Public Class cls_error
        Inherits cls_functions

        Public Property caption As String
        Public Property text As String
        Public Property message As Exception
        ''' <summary>
        ''' is_error starts as False until a caller sets it.
        ''' </summary>
        Public Property is_error As Boolean = False
    End Class

    '####################################################################################################################################
    '### Result
    '####################################################################################################################################

    Public Class Result
        ''' <summary>
        ''' successful starts as True, so a caller that never sets it reports success.
        ''' </summary>
        Public Property successful As Boolean = True
        Public Property value As Object
        Public Property ex As Exception
    End Class

    Public Class ResultState
        Public Property successful As Boolean = True
        Public Property dlg_result As DialogResult
        Public Property value As Object
        Public Property ex As Exception

        ''' <summary>
        ''' dlg_result defaults to Yes when no result is given, and successful defaults to True.
        ''' </summary>
        Public Sub New(Optional _dlg_result As DialogResult = Windows.Forms.DialogResult.Yes)
            Me.dlg_result = _dlg_result
        End Sub
    End Class

    Public Class ResultValue(Of T)
        Public Property successful As Boolean = True
        Public Property dlg_result As DialogResult
        Public Property cls As T
        Public Property lst As List(Of T)
        Public Property ex As Exception
    End Class
    '####################################################################################################################################
    '### cls_popup_size_position
    '####################################################################################################################################

    Public Class cls_popup_size_position
        ''' <summary>
        ''' Default popup position of 400 by 200 until a stored value replaces it.
        ''' </summary>
        Public Property x As Integer = 400
        Public Property y As Integer = 200
    End Class

    Public Class cls_authorization_management
        Inherits cls_functions

        Private _id As Guid
        Public Property id As Guid
            Get
                Return _id
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_id, value)
            End Set
        End Property

        Private _type As String
        Public Property type As String
            Get
                Return _type
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_type, value)
            End Set
        End Property

        Private _name As String
        Public Property name As String
            Get
                Return _name
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_name, value)
            End Set
        End Property

        Private _key As String
        Public Property key As String
            Get
                Return _key
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_key, value)
            End Set
        End Property

        Private _parent_type As String
        Public Property parent_type As String
            Get
                Return _parent_type
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_parent_type, value)
            End Set
        End Property

        Private _parent_key As String
        Public Property parent_key As String
            Get
                Return _parent_key
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_parent_key, value)
            End Set
        End Property

        Private _parent_key2 As String
        Public Property parent_key2 As String
            Get
                Return _parent_key2
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_parent_key2, value)
            End Set
        End Property

        Private _sorting As Integer
        Public Property sorting As Integer
            Get
                Return _sorting
            End Get
            Set(ByVal value As Integer)
                prs_Property_Changed(_sorting, value)
            End Set
        End Property

    End Class

    '####################################################################################################################################
    '### cls_usercontrol_options
    '####################################################################################################################################

    Public Class usercontrol_options
        Public Property usercontrol As UserControl
        Public Property control As Control
        Public Property property_type As control_options
        Public Property value As Object
        Enum control_options
            visible
            enabled
        End Enum

        ''' <summary>
        ''' Applies each entry's value as Visible or Enabled on its control. The value must convert
        ''' to Boolean and the control must be set; otherwise the exception propagates and later
        ''' entries are not applied. _lst must not be Nothing, since Count is read.
        ''' </summary>
        Public Shared Sub pus_initialize(_lst As List(Of usercontrol_options))
            Try
                If _lst.Count > 0 Then
                    For Each item As usercontrol_options In _lst
                        If item.property_type = control_options.visible Then
                            item.control.Visible = CType(item.value, Boolean)
                        ElseIf item.property_type = control_options.enabled Then
                            item.control.Enabled = CType(item.value, Boolean)
                        End If
                    Next
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

    End Class

    '####################################################################################################################################
    '### cls_x_fields
    '####################################################################################################################################

    Public Class cls_x_fields
        Inherits cls_functions

        Private _form As String
        Public Property form As String
            Get
                Return _form
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_form, value)
            End Set
        End Property

        Private _control As String
        Public Property control As String
            Get
                Return _control
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_control, value)
            End Set
        End Property

        Private _field As String
        Public Property field As String
            Get
                Return _field
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_field, value)
            End Set
        End Property

        Private _utilize As Boolean
        Public Property utilize As Boolean
            Get
                Return _utilize
            End Get
            Set(ByVal value As Boolean)
                prs_Property_Changed(_utilize, value)
            End Set
        End Property

        ''' <summary>
        ''' Maps field name to utilize for one form and control, optionally limited to a single
        ''' field. On any error, including a repeated field name, the result is Nothing rather than
        ''' an empty dictionary. _form must not be Nothing, since its formname is read.
        ''' </summary>
        Public Shared Function pusf_x_field_list(_form As cls_forms, _control As String, Optional _field As String = Nothing) As Dictionary(Of String, Boolean)
            Dim lst_x_fields As New List(Of cls_x_fields)
            Dim dic_fields As New Dictionary(Of String, Boolean)

            Try
                Dim lst_param = New List(Of cls_item_value)
                lst_param.Add(New cls_item_value With {.item = "form", .value = _form.formname})
                lst_param.Add(New cls_item_value With {.item = "control", .value = _control})
                ' Without _field, every field stored for the form and control is returned.
                If _field IsNot Nothing Then lst_param.Add(New cls_item_value With {.item = "field", .value = _field})

                cls_database_global.pus_fill_class(Of cls_x_fields)(lst_x_fields, "tbl_sys_x_fields", , lst_param, , , True)

                For Each Fld In lst_x_fields
                    ' Add throws on a field name that is already present, and the catch below then
                    ' turns the whole result into Nothing.
                    dic_fields.Add(Fld.field, Fld.utilize)
                Next
                Return dic_fields

            Catch ex As Exception
                Return Nothing
            End Try
        End Function

    End Class

    '####################################################################################################################################
    '### cls_x_takeover
    '####################################################################################################################################

    Public Class cls_x_takeover
        Inherits cls_functions

        Private _id As Guid
        Public Property id As Guid
            Get
                Return _id
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_id, value)
            End Set
        End Property

        Private _form As String
        Public Property form As String
            Get
                Return _form
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_form, value)
            End Set
        End Property

        Private _source_class As String
        Public Property source_class As String
            Get
                Return _source_class
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_source_class, value)
            End Set
        End Property

        Private _source_field As String
        Public Property source_field As String
            Get
                Return _source_field
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_source_field, value)
            End Set
        End Property

        Private _target_class As String
        Public Property target_class As String
            Get
                Return _target_class
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_target_class, value)
            End Set
        End Property

        Private _target_field As String
        Public Property target_field As String
            Get
                Return _target_field
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_target_field, value)
            End Set
        End Property

        Private _target_text As String
        Public Property target_text As String
            Get
                Return _target_text
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_target_text, value)
            End Set
        End Property
        ''' <summary>
        ''' A new entry gets its own id and is marked both new and changed from the start.
        ''' </summary>
        Public Sub New()
            Me.id = Guid.NewGuid
            Me.isNew = True
            Me.isChanged = True
        End Sub

        ''' <summary>
        ''' Without a form, all rows of tbl_sys_x_takeover are returned. On error the result is
        ''' Nothing, not an empty list.
        ''' </summary>
        Public Shared Function pusf_x_takeover_list(Optional _form As cls_forms = Nothing) As List(Of cls_x_takeover)
            Dim lst_x_takeover As New List(Of cls_x_takeover)

            Try

                ' A form narrows the query to its formname. Without one, the unfiltered branch
                ' below runs.
                If _form IsNot Nothing Then
                    Dim lst_param = New List(Of cls_item_value)
                    lst_param.Add(New cls_item_value With {.item = "form", .value = _form.formname})

                    cls_database_global.pus_fill_class(Of cls_x_takeover)(lst_x_takeover, "tbl_sys_x_takeover", , lst_param, , , True)

                Else
                    cls_database_global.pus_fill_class(Of cls_x_takeover)(lst_x_takeover, "tbl_sys_x_takeover", , , , , True)

                End If

                Return lst_x_takeover

            Catch ex As Exception
                Return Nothing
            End Try
        End Function

    End Class
End Class
