''' <summary>
''' Loads one user's permissions from SQL Server into a tree of groups, modules, rights, form rights
''' and control rights, and applies them to Windows Forms controls and Infragistics ribbon items. A
''' fill method (ps_fill_user or FillUser) sets the user's id and name and queries the user's
''' groups, modules and direct rights. It then descends each branch level by level, opening a new
''' connection for every query. Last, ps_fill_lst_rights_summary flattens every rights list into a
''' private summary. The lookup methods (pf_fill_rights_of_form, pf_Fill_control_rights,
''' pf_get_formrights and ps_Check_Rights) read only that summary, so a fill must run before them.
''' ps_Check_Rights matches stored control names against a form's nested controls and against
''' toolbar keys, then sets Enabled and Visible.
''' </summary>
Public Class rights
    ''' <summary>
    ''' One shared instance for the whole application domain; the fill methods overwrite its
    ''' properties in place, so every caller sees the most recently loaded user.
    ''' </summary>
    Public Shared UserRights As New cls_user()

    ''' <summary>
    ''' Holds one user's identity and permission tree, plus the flattened summary that all form and
    ''' control lookups search.
    ''' </summary>
    Public Class cls_user
        Private _id As Guid
        Private _name As String
        ''' <summary>
        ''' Groups the user belongs to, in the order of the membership priority column; each group
        ''' later receives its own modules and rights.
        ''' </summary>
        Private _lst_cls_group As New List(Of cls_group)
        ''' <summary>
        ''' Modules assigned directly to the user (assignment type "User"), as opposed to modules
        ''' reached through a group.
        ''' </summary>
        Private _lst_cls_modul As New List(Of cls_modul)
        ''' <summary>
        ''' Rights assigned directly to the user (type "User"); in the summary they are appended
        ''' last, so they win over group and module rights wherever a lookup takes the last match.
        ''' </summary>
        Private _lst_cls_rights As New List(Of cls_rights)
        ''' <summary>
        ''' Flattened references to every cls_rights object in the tree, rebuilt by
        ''' ps_fill_lst_rights_summary; it starts empty, so lookups made before any fill find no
        ''' forms.
        ''' </summary>
        Private _lst_rights_summary As New List(Of cls_rights)


        Public Property id As Guid
            Get
                Return _id
            End Get
            Set(value As Guid)
                _id = value
            End Set
        End Property
        Public Property name As String
            Get
                Return _name
            End Get
            Set(value As String)
                _name = value
            End Set
        End Property
        Public Property lst_cls_group As List(Of cls_group)
            Get
                Return _lst_cls_group
            End Get
            Set(value As List(Of cls_group))
                _lst_cls_group = value
            End Set
        End Property
        Public Property lst_cls_modul As List(Of cls_modul)
            Get
                Return _lst_cls_modul
            End Get
            Set(value As List(Of cls_modul))
                _lst_cls_modul = value
            End Set
        End Property
        Public Property lst_cls_rights As List(Of cls_rights)
            Get
                Return _lst_cls_rights
            End Get
            Set(value As List(Of cls_rights))
                _lst_cls_rights = value
            End Set
        End Property
        ''' <summary>
        ''' Private, so outside code can reach the summary only through the lookup methods of this
        ''' class.
        ''' </summary>
        Private Property lst_rights_summary As List(Of cls_rights)
            Get
                Return _lst_rights_summary
            End Get
            Set(value As List(Of cls_rights))
                _lst_rights_summary = value
            End Set
        End Property

        ''' <summary>
        ''' Loads the whole tree for any user id; the user name is read from the database, whereas
        ''' FillUser takes it from the stored credentials.
        ''' </summary>
        Public Sub ps_fill_user(id_user As Guid, conn_str As String)
            Try

                Dim new_user As New cls_user()

                ' Writes to this instance, not to a new object, so data from an earlier fill is
                ' replaced list by list as the steps below run.
                id = id_user
                name = pf_get_user_name(id_user, conn_str)

                ' The string arguments select the assignment type in tables shared by users,
                ' groups and modules: "User" means the id is a user id.
                lst_cls_group = pf_fill_lst_cls_group(id_user, conn_str)
                lst_cls_modul = pf_fill_lst_cls_modul(id_user, "User", conn_str)
                lst_cls_rights = pf_fill_lst_cls_rights(id_user, "User", conn_str)

                ' Module branch: each user module gets its rights (type "Modul", keyed by module
                ' id), each right gets its form rights, and each form right gets its control
                ' rights. With 2 modules, 3 rights each and 2 forms per right, this runs 2 + 6 +
                ' 12 = 20 list queries, plus 12 form-name lookups made inside
                ' pf_fill_lst_cls_rights_form and one name lookup per control.
                If Not lst_cls_modul Is Nothing Then
                    For i As Integer = 0 To lst_cls_modul.Count - 1
                        lst_cls_modul.Item(i).lst_cls_rights = pf_fill_lst_cls_rights(lst_cls_modul.Item(i).id, "Modul", conn_str)
                        If Not lst_cls_modul.Item(i).lst_cls_rights Is Nothing Then
                            For ii As Integer = 0 To lst_cls_modul.Item(i).lst_cls_rights.Count - 1
                                lst_cls_modul.Item(i).lst_cls_rights.Item(ii).lst_cls_rights_form = pf_fill_lst_cls_rights_form(lst_cls_modul.Item(i).lst_cls_rights.Item(ii).id, conn_str)
                                If Not lst_cls_modul.Item(i).lst_cls_rights.Item(ii).lst_cls_rights_form Is Nothing Then
                                    For iii As Integer = 0 To lst_cls_modul.Item(i).lst_cls_rights.Item(ii).lst_cls_rights_form.Count - 1
                                        lst_cls_modul.Item(i).lst_cls_rights.Item(ii).lst_cls_rights_form.Item(iii).lst_cls_rights_form_control = pf_fill_lst_cls_rights_form_control(lst_cls_modul.Item(i).lst_cls_rights.Item(ii).lst_cls_rights_form.Item(iii).id, conn_str)
                                    Next
                                End If

                            Next
                        End If
                    Next
                End If

                ' Group branch: each group's modules are loaded with type "Group" keyed by the
                ' group id; from there the module rights, forms and controls follow the same three
                ' levels as the user's modules.
                If Not lst_cls_group Is Nothing Then

                    For i As Integer = 0 To lst_cls_group.Count - 1
                        lst_cls_group.Item(i).lst_cls_module = pf_fill_lst_cls_modul(lst_cls_group.Item(i).id, "Group", conn_str)

                        If Not lst_cls_group.Item(i).lst_cls_module Is Nothing Then
                            For ii As Integer = 0 To lst_cls_group.Item(i).lst_cls_module.Count - 1
                                lst_cls_group.Item(i).lst_cls_module.Item(ii).lst_cls_rights = pf_fill_lst_cls_rights(lst_cls_group.Item(i).lst_cls_module.Item(ii).id, "Modul", conn_str)
                                If Not lst_cls_group.Item(i).lst_cls_module.Item(ii).lst_cls_rights Is Nothing Then
                                    For iii As Integer = 0 To lst_cls_group.Item(i).lst_cls_module.Item(ii).lst_cls_rights.Count - 1
                                        lst_cls_group.Item(i).lst_cls_module.Item(ii).lst_cls_rights.Item(iii).lst_cls_rights_form = pf_fill_lst_cls_rights_form(lst_cls_group.Item(i).lst_cls_module.Item(ii).lst_cls_rights.Item(iii).id, conn_str)
                                        If Not lst_cls_group.Item(i).lst_cls_module.Item(ii).lst_cls_rights.Item(iii).lst_cls_rights_form Is Nothing Then
                                            For iv As Integer = 0 To lst_cls_group.Item(i).lst_cls_module.Item(ii).lst_cls_rights.Item(iii).lst_cls_rights_form.Count - 1
                                                If Not lst_cls_group.Item(i).lst_cls_module.Item(ii).lst_cls_rights.Item(iii).lst_cls_rights_form Is Nothing Then
                                                    lst_cls_group.Item(i).lst_cls_module.Item(ii).lst_cls_rights.Item(iii).lst_cls_rights_form.Item(iv).lst_cls_rights_form_control = pf_fill_lst_cls_rights_form_control(lst_cls_group.Item(i).lst_cls_module.Item(ii).lst_cls_rights.Item(iii).lst_cls_rights_form.Item(iv).id, conn_str)
                                                End If
                                            Next
                                        End If

                                    Next
                                End If

                            Next
                        End If

                        ' Rights attached to the group itself, separate from those reached through
                        ' the group's modules; in the summary they follow that group's module
                        ' rights.
                        lst_cls_group.Item(i).lst_cls_rights = pf_fill_lst_cls_rights(lst_cls_group.Item(i).id, "Group", conn_str)

                        If Not lst_cls_group.Item(i).lst_cls_rights Is Nothing Then
                            For ii As Integer = 0 To lst_cls_group.Item(i).lst_cls_rights.Count - 1
                                lst_cls_group.Item(i).lst_cls_rights.Item(ii).lst_cls_rights_form = pf_fill_lst_cls_rights_form(lst_cls_group.Item(i).lst_cls_rights.Item(ii).id, conn_str)
                                If Not lst_cls_group.Item(i).lst_cls_rights.Item(ii).lst_cls_rights_form Is Nothing Then
                                    For iii As Integer = 0 To lst_cls_group.Item(i).lst_cls_rights.Item(ii).lst_cls_rights_form.Count - 1
                                        If Not lst_cls_group.Item(i).lst_cls_rights.Item(ii).lst_cls_rights_form Is Nothing Then
                                            lst_cls_group.Item(i).lst_cls_rights.Item(ii).lst_cls_rights_form.Item(iii).lst_cls_rights_form_control = pf_fill_lst_cls_rights_form_control(lst_cls_group.Item(i).lst_cls_rights.Item(ii).lst_cls_rights_form.Item(iii).id, conn_str)
                                        End If
                                    Next
                                End If
                            Next
                        End If
                    Next
                End If

                ' Loads the user's direct rights by this instance's id and attaches forms and
                ' controls to each one; the group and module branches do not touch this list.
                lst_cls_rights = pf_fill_lst_cls_rights(id, "User", conn_str)

                If Not lst_cls_rights Is Nothing Then
                    For ii As Integer = 0 To lst_cls_rights.Count - 1
                        lst_cls_rights.Item(ii).lst_cls_rights_form = pf_fill_lst_cls_rights_form(lst_cls_rights.Item(ii).id, conn_str)
                        If Not lst_cls_rights.Item(ii).lst_cls_rights_form Is Nothing Then
                            For iii As Integer = 0 To lst_cls_rights.Item(ii).lst_cls_rights_form.Count - 1
                                lst_cls_rights.Item(ii).lst_cls_rights_form.Item(iii).lst_cls_rights_form_control = pf_fill_lst_cls_rights_form_control(lst_cls_rights.Item(ii).lst_cls_rights_form.Item(iii).id, conn_str)
                            Next
                        End If
                    Next
                End If


                ' Must come after every list above is filled, because the summary copies
                ' references to the rights lists as they are at this moment.
                ps_fill_lst_rights_summary()

            Catch ex As Exception
                ' Any failure reaches the caller. Properties assigned before the failure keep
                ' their new values, and the summary keeps its previous content because it is not
                ' rebuilt.
                Throw ex
            End Try
        End Sub
        ''' <summary>
        ''' Same loading sequence as ps_fill_user, but for the currently logged-in user taken from
        ''' system_config, with a fallback to the global connection string.
        ''' </summary>
        Public Sub FillUser(Optional conn_str As String = Nothing)
            Try
                ' VB string equality treats Nothing as an empty string, so both an omitted
                ' argument and "" select the global connection string.
                If conn_str = Nothing Then
                    conn_str = variables.cls_database_global.conn_str
                End If

                ' The id and name come from the stored credentials; no query for the login name is
                ' made here.
                id = system_config.pcls_credentials.id_user
                name = system_config.pcls_credentials.user_name

                ' Same order of steps as ps_fill_user: the three top-level lists first, then the
                ' module branch, the group branch, the direct rights and finally the summary.
                lst_cls_group = pf_fill_lst_cls_group(id, conn_str)
                lst_cls_modul = pf_fill_lst_cls_modul(id, "User", conn_str)
                lst_cls_rights = pf_fill_lst_cls_rights(id, "User", conn_str)

                If Not lst_cls_modul Is Nothing Then
                    For i As Integer = 0 To lst_cls_modul.Count - 1
                        lst_cls_modul.Item(i).lst_cls_rights = pf_fill_lst_cls_rights(lst_cls_modul.Item(i).id, "Modul", conn_str)
                        If Not lst_cls_modul.Item(i).lst_cls_rights Is Nothing Then
                            For ii As Integer = 0 To lst_cls_modul.Item(i).lst_cls_rights.Count - 1
                                lst_cls_modul.Item(i).lst_cls_rights.Item(ii).lst_cls_rights_form = pf_fill_lst_cls_rights_form(lst_cls_modul.Item(i).lst_cls_rights.Item(ii).id, conn_str)
                                If Not lst_cls_modul.Item(i).lst_cls_rights.Item(ii).lst_cls_rights_form Is Nothing Then
                                    For iii As Integer = 0 To lst_cls_modul.Item(i).lst_cls_rights.Item(ii).lst_cls_rights_form.Count - 1
                                        lst_cls_modul.Item(i).lst_cls_rights.Item(ii).lst_cls_rights_form.Item(iii).lst_cls_rights_form_control = pf_fill_lst_cls_rights_form_control(lst_cls_modul.Item(i).lst_cls_rights.Item(ii).lst_cls_rights_form.Item(iii).id, conn_str)
                                    Next
                                End If

                            Next
                        End If
                    Next
                End If

                If Not lst_cls_group Is Nothing Then

                    For i As Integer = 0 To lst_cls_group.Count - 1
                        lst_cls_group.Item(i).lst_cls_module = pf_fill_lst_cls_modul(lst_cls_group.Item(i).id, "Group", conn_str)

                        If Not lst_cls_group.Item(i).lst_cls_module Is Nothing Then
                            For ii As Integer = 0 To lst_cls_group.Item(i).lst_cls_module.Count - 1
                                lst_cls_group.Item(i).lst_cls_module.Item(ii).lst_cls_rights = pf_fill_lst_cls_rights(lst_cls_group.Item(i).lst_cls_module.Item(ii).id, "Modul", conn_str)
                                If Not lst_cls_group.Item(i).lst_cls_module.Item(ii).lst_cls_rights Is Nothing Then
                                    For iii As Integer = 0 To lst_cls_group.Item(i).lst_cls_module.Item(ii).lst_cls_rights.Count - 1
                                        lst_cls_group.Item(i).lst_cls_module.Item(ii).lst_cls_rights.Item(iii).lst_cls_rights_form = pf_fill_lst_cls_rights_form(lst_cls_group.Item(i).lst_cls_module.Item(ii).lst_cls_rights.Item(iii).id, conn_str)
                                        If Not lst_cls_group.Item(i).lst_cls_module.Item(ii).lst_cls_rights.Item(iii).lst_cls_rights_form Is Nothing Then
                                            For iv As Integer = 0 To lst_cls_group.Item(i).lst_cls_module.Item(ii).lst_cls_rights.Item(iii).lst_cls_rights_form.Count - 1
                                                If Not lst_cls_group.Item(i).lst_cls_module.Item(ii).lst_cls_rights.Item(iii).lst_cls_rights_form Is Nothing Then
                                                    lst_cls_group.Item(i).lst_cls_module.Item(ii).lst_cls_rights.Item(iii).lst_cls_rights_form.Item(iv).lst_cls_rights_form_control = pf_fill_lst_cls_rights_form_control(lst_cls_group.Item(i).lst_cls_module.Item(ii).lst_cls_rights.Item(iii).lst_cls_rights_form.Item(iv).id, conn_str)
                                                End If
                                            Next
                                        End If

                                    Next
                                End If

                            Next
                        End If

                        ' Group-level rights, loaded after that group's module branch is complete.
                        lst_cls_group.Item(i).lst_cls_rights = pf_fill_lst_cls_rights(lst_cls_group.Item(i).id, "Group", conn_str)

                        If Not lst_cls_group.Item(i).lst_cls_rights Is Nothing Then
                            For ii As Integer = 0 To lst_cls_group.Item(i).lst_cls_rights.Count - 1
                                lst_cls_group.Item(i).lst_cls_rights.Item(ii).lst_cls_rights_form = pf_fill_lst_cls_rights_form(lst_cls_group.Item(i).lst_cls_rights.Item(ii).id, conn_str)
                                If Not lst_cls_group.Item(i).lst_cls_rights.Item(ii).lst_cls_rights_form Is Nothing Then
                                    For iii As Integer = 0 To lst_cls_group.Item(i).lst_cls_rights.Item(ii).lst_cls_rights_form.Count - 1
                                        If Not lst_cls_group.Item(i).lst_cls_rights.Item(ii).lst_cls_rights_form Is Nothing Then
                                            lst_cls_group.Item(i).lst_cls_rights.Item(ii).lst_cls_rights_form.Item(iii).lst_cls_rights_form_control = pf_fill_lst_cls_rights_form_control(lst_cls_group.Item(i).lst_cls_rights.Item(ii).lst_cls_rights_form.Item(iii).id, conn_str)
                                        End If
                                    Next
                                End If
                            Next
                        End If
                    Next
                End If

                ' The direct rights are queried by the id set from the credentials, then each one
                ' is given its form and control rights.
                lst_cls_rights = pf_fill_lst_cls_rights(id, "User", conn_str)

                If Not lst_cls_rights Is Nothing Then
                    For ii As Integer = 0 To lst_cls_rights.Count - 1
                        lst_cls_rights.Item(ii).lst_cls_rights_form = pf_fill_lst_cls_rights_form(lst_cls_rights.Item(ii).id, conn_str)
                        If Not lst_cls_rights.Item(ii).lst_cls_rights_form Is Nothing Then
                            For iii As Integer = 0 To lst_cls_rights.Item(ii).lst_cls_rights_form.Count - 1
                                lst_cls_rights.Item(ii).lst_cls_rights_form.Item(iii).lst_cls_rights_form_control = pf_fill_lst_cls_rights_form_control(lst_cls_rights.Item(ii).lst_cls_rights_form.Item(iii).id, conn_str)
                            Next
                        End If
                    Next
                End If


                ' Rebuilds the summary from the freshly loaded lists; until this runs, lookups
                ' still see the previous user's data.
                ps_fill_lst_rights_summary()

            Catch ex As Exception
                Throw ex
            End Try
        End Sub

#Region "hilfsfunktionen"
        ' Hilfsfunktionen die von der Klasse Benutzerrecht benötigt werden um das Objekt Benutzerrecht zu befüllen
        Private Function pf_fill_lst_cls_group(id_user As Guid, conn_str As String) As List(Of cls_group)
            ' Each helper creates its own connection and closes it in Finally, so the nested
            ' helper calls made while a reader is open never share a connection.
            Dim con As New SqlClient.SqlConnection(conn_str)
            Try
                Dim lst_cls_user_group As New List(Of cls_group)
                Dim cls_user_group As cls_group
                Dim temp_command As SqlClient.SqlCommand
                temp_command = New SqlClient.SqlCommand()
                temp_command.Connection = con
                ' Joins user, membership and group tables and orders by the membership priority,
                ' so list order follows priority; a user with no membership rows yields an empty
                ' list.
                temp_command.CommandText = "SELECT tbl_SYS_Group.* FROM tbl_sys_user INNER JOIN tbl_SYS_UserGroup ON tbl_sys_user.ID =  tbl_SYS_UserGroup.ID_tbl_SYS_User INNER JOIN tbl_SYS_Group ON  tbl_SYS_UserGroup.ID_tbl_SYS_Group = tbl_SYS_Group.ID WHERE tbl_SYS_UserGroup.ID_tbl_SYS_User = @Param ORDER BY tbl_SYS_UserGroup.Priorität"

                temp_command.Parameters.Add("@Param", SqlDbType.UniqueIdentifier).Value = id_user

                ' A new SqlConnection starts closed, so this opens it; the Finally block closes it
                ' again whether the read succeeds or throws.
                If con.State = ConnectionState.Closed Then
                    con.Open()
                End If

                Dim reader As SqlClient.SqlDataReader = temp_command.ExecuteReader
                ' When there are no rows the loop is skipped and an empty list is returned, never
                ' Nothing.
                If reader.HasRows Then
                    While reader.Read()
                        cls_user_group = New cls_group()
                        ' A DBNull id passes through pf_check_dbnull as Nothing, which VB converts
                        ' to Guid.Empty for the Guid property.
                        cls_user_group.id = pf_check_dbnull(reader.Item("id"))
                        cls_user_group.name = pf_check_dbnull(reader.Item("name"))
                        lst_cls_user_group.Add(cls_user_group)
                    End While
                End If
                Return lst_cls_user_group
            Catch ex As Exception
                Throw ex
            Finally
                If con.State = ConnectionState.Open Then
                    con.Close()
                End If
            End Try
        End Function

        ''' <summary>
        ''' Reads modules assigned to either a user or a group: the id column holds a user or group
        ''' id, and typ ("User" or "Group") says which. Results are ordered by assignment priority.
        ''' </summary>
        Private Function pf_fill_lst_cls_modul(id As Guid, typ As String, conn_str As String) As List(Of cls_modul)
            Dim con As New SqlClient.SqlConnection(conn_str)
            Try
                Dim lst_cls_modul As New List(Of cls_modul)
                Dim cls_modul As cls_modul

                Dim temp_command As SqlClient.SqlCommand
                temp_command = New SqlClient.SqlCommand()
                temp_command.Connection = con
                temp_command.CommandText = "SELECT tbl_SYS_Modul.*, tbl_SYS_User_Group_Modul.Typ, tbl_SYS_User_Group_Modul.Typ, tbl_SYS_User_Group_Modul.Priorität FROM tbl_SYS_Modul INNER JOIN tbl_SYS_User_Group_Modul ON tbl_SYS_Modul.ID = tbl_SYS_User_Group_Modul.ID_tbl_SYS_Modul WHERE tbl_SYS_User_Group_Modul.ID_User_Group = @Param1 AND tbl_SYS_User_Group_Modul.Typ = @Param2 ORDER BY Priorität"
                temp_command.Parameters.Add("@Param1", SqlDbType.UniqueIdentifier).Value = id
                temp_command.Parameters.Add("@Param2", SqlDbType.NVarChar).Value = typ

                If con.State = ConnectionState.Closed Then
                    con.Open()
                End If

                Dim reader As SqlClient.SqlDataReader = temp_command.ExecuteReader
                If reader.HasRows Then
                    While reader.Read()
                        cls_modul = New cls_modul
                        cls_modul.id = pf_check_dbnull(reader.Item("ID"))
                        cls_modul.name = pf_check_dbnull(reader.Item("Name"))
                        ' A NULL priority becomes Nothing and converts to 0 in the Integer
                        ' property.
                        cls_modul.priority = pf_check_dbnull(reader.Item("Priorität"))
                        ' Stores the assignment type as read from the join ("User" or "Group"), so
                        ' the module keeps a record of how it was reached.
                        cls_modul.typ = pf_check_dbnull(reader.Item("Typ"))
                        lst_cls_modul.Add(cls_modul)
                    End While
                End If
                Return lst_cls_modul

            Catch ex As Exception
                Throw ex
            Finally
                If con.State = ConnectionState.Open Then
                    con.Close()
                End If
            End Try
        End Function

        ''' <summary>
        ''' Reads rights for a user, group or module: the id column holds any of the three, and typ
        ''' ("User", "Group" or "Modul") selects which. No ORDER BY, so row order is whatever the
        ''' server returns.
        ''' </summary>
        Private Function pf_fill_lst_cls_rights(id As Guid, typ As String, conn_str As String) As List(Of cls_rights)

            Dim con As New SqlClient.SqlConnection(conn_str)
            Try
                Dim lst_cls_rights As New List(Of cls_rights)
                Dim cls_rights As cls_rights
                Dim temp_command As SqlClient.SqlCommand
                temp_command = New SqlClient.SqlCommand()
                temp_command.Connection = con
                temp_command.CommandText = "SELECT * FROM tbl_SYS_Rights WHERE ID_User_Group_Modul = @Param1 AND Typ = @Param2"
                temp_command.Parameters.Add("@Param1", SqlDbType.UniqueIdentifier).Value = id
                temp_command.Parameters.Add("@Param2", SqlDbType.NVarChar).Value = typ

                If con.State = ConnectionState.Closed Then
                    con.Open()
                End If

                Dim reader As SqlClient.SqlDataReader = temp_command.ExecuteReader
                If reader.HasRows Then
                    While reader.Read()
                        cls_rights = New cls_rights()
                        cls_rights.id = pf_check_dbnull(reader.Item("ID"))
                        cls_rights.name = pf_check_dbnull(reader.Item("Name"))
                        cls_rights.typ = pf_check_dbnull(reader.Item("Typ"))
                        lst_cls_rights.Add(cls_rights)
                    End While
                End If

                Return lst_cls_rights

            Catch ex As Exception
                Throw ex
            Finally
                If con.State = ConnectionState.Open Then
                    con.Close()
                End If
            End Try

        End Function

        ''' <summary>
        ''' Reads the per-form flags of one right. Each row also triggers a form-name query, and
        ''' that name is the key all later lookups match on.
        ''' </summary>
        Private Function pf_fill_lst_cls_rights_form(id_rights As Guid, conn_str As String) As List(Of cls_rights_form)

            Dim con As New SqlClient.SqlConnection(conn_str)
            Try
                Dim lst_cls_rights_form As New List(Of cls_rights_form)
                Dim cls_rights_form As cls_rights_form
                Dim temp_command As SqlClient.SqlCommand
                temp_command = New SqlClient.SqlCommand()
                temp_command.Connection = con
                temp_command.CommandText = "SELECT * FROM tbl_SYS_Rights_Form WHERE ID_tbl_SYS_Rights = @Param"
                temp_command.Parameters.Add("@Param", SqlDbType.UniqueIdentifier).Value = id_rights

                If con.State = ConnectionState.Closed Then
                    con.Open()
                End If

                Dim reader As SqlClient.SqlDataReader = temp_command.ExecuteReader
                If reader.HasRows Then
                    While reader.Read()
                        cls_rights_form = New cls_rights_form()
                        cls_rights_form.id = pf_check_dbnull(reader.Item("ID"))
                        cls_rights_form.id_tbl_SYS_form = pf_check_dbnull(reader.Item("ID_tbl_SYS_Form"))
                        ' Runs on a second connection while the reader on this one is still open;
                        ' a form id with no row in the form table gives a Nothing name.
                        cls_rights_form.form_name = pf_get_form_name(cls_rights_form.id_tbl_SYS_form, conn_str)
                        ' NULL flag columns become Nothing and then False, so a missing value
                        ' denies the action.
                        cls_rights_form.edit = pf_check_dbnull(reader.Item("Edit"))
                        cls_rights_form.[new] = pf_check_dbnull(reader.Item("New"))
                        cls_rights_form.delete = pf_check_dbnull(reader.Item("Delete"))
                        cls_rights_form.export = pf_check_dbnull(reader.Item("Export"))
                        cls_rights_form.read = pf_check_dbnull(reader.Item("Read"))

                        lst_cls_rights_form.Add(cls_rights_form)
                    End While
                End If

                Return lst_cls_rights_form

            Catch ex As Exception
                Throw ex
            Finally
                If con.State = ConnectionState.Open Then
                    con.Close()
                End If
            End Try

        End Function

        ''' <summary>
        ''' Reads the Enabled/Visible pair for each control entry of one form right and resolves the
        ''' control's name, which ps_Check_Rights and pf_Fill_control_rights match on.
        ''' </summary>
        Private Function pf_fill_lst_cls_rights_form_control(id_rights_form As Guid, conn_str As String) As List(Of cls_rights_form_control)

            Dim con As New SqlClient.SqlConnection(conn_str)
            Try
                Dim lst_cls_rights_form_control As New List(Of cls_rights_form_control)
                Dim cls_rights_form_control As cls_rights_form_control
                Dim temp_command As SqlClient.SqlCommand
                temp_command = New SqlClient.SqlCommand()
                temp_command.Connection = con
                temp_command.CommandText = "SELECT * FROM tbl_SYS_Rights_Form_Control WHERE ID_tbl_SYS_Rights_Form = @Param"
                temp_command.Parameters.Add("@Param", SqlDbType.UniqueIdentifier).Value = id_rights_form

                If con.State = ConnectionState.Closed Then
                    con.Open()
                End If

                Dim reader As SqlClient.SqlDataReader = temp_command.ExecuteReader
                If reader.HasRows Then
                    While reader.Read()
                        cls_rights_form_control = New cls_rights_form_control()
                        ' Only the control id is stored in this table; the name is resolved per
                        ' row through tbl_SYS_Control, costing one extra query per control.
                        cls_rights_form_control.id_control = pf_check_dbnull(reader.Item("id_control"))
                        cls_rights_form_control.enabled = pf_check_dbnull(reader.Item("Enabled"))
                        cls_rights_form_control.visible = pf_check_dbnull(reader.Item("Visible"))
                        ' Daten werden im Originalen Objekt nicht übertragen sondern in einer zusätzlichen Eigenschaft abgelegt
                        cls_rights_form_control.name = pf_get_control_name(cls_rights_form_control.id_control, conn_str)

                        lst_cls_rights_form_control.Add(cls_rights_form_control)
                    End While
                End If

                Return lst_cls_rights_form_control

            Catch ex As Exception
                Throw ex
            Finally
                If con.State = ConnectionState.Open Then
                    con.Close()
                End If
            End Try

        End Function

        ''' <summary>
        ''' ExecuteScalar returns Nothing when no row matches and DBNull when Name is NULL; both
        ''' come out of pf_check_dbnull as Nothing.
        ''' </summary>
        Private Function pf_get_form_name(id As Guid, conn_str As String) As String
            Dim con As New SqlClient.SqlConnection(conn_str)
            Try
                Dim temp_command As New SqlClient.SqlCommand()
                temp_command.Connection = con
                temp_command.CommandText = "SELECT Name FROM tbl_SYS_Form WHERE ID = @Param"
                temp_command.Parameters.Add("@Param", SqlDbType.UniqueIdentifier).Value = id

                If con.State = ConnectionState.Closed Then
                    con.Open()
                End If

                Dim result As String

                result = pf_check_dbnull(temp_command.ExecuteScalar)

                Return result

            Catch ex As Exception
                Throw ex
            Finally
                If con.State = ConnectionState.Open Then
                    con.Close()
                End If
            End Try
        End Function

        ''' <summary>
        ''' Public, unlike the other name lookups; returns the login name column, or Nothing when
        ''' the id has no row.
        ''' </summary>
        Public Function pf_get_user_name(id As Guid, conn_str As String) As String
            Dim con As New SqlClient.SqlConnection(conn_str)
            Try
                Dim temp_command As New SqlClient.SqlCommand()
                temp_command.Connection = con
                temp_command.CommandText = "SELECT login_name FROM tbl_sys_user WHERE id = @Param"
                temp_command.Parameters.Add("@Param", SqlDbType.UniqueIdentifier).Value = id

                If con.State = ConnectionState.Closed Then
                    con.Open()
                End If

                Dim result As String

                result = pf_check_dbnull(temp_command.ExecuteScalar)

                Return result

            Catch ex As Exception
                Throw ex
            Finally
                If con.State = ConnectionState.Open Then
                    con.Close()
                End If
            End Try
        End Function

        ''' <summary>
        ''' Same pattern as pf_get_form_name, against the control table; the result becomes
        ''' cls_rights_form_control.name.
        ''' </summary>
        Private Function pf_get_control_name(id As Guid, conn_str As String) As String
            Dim con As New SqlClient.SqlConnection(conn_str)
            Try
                Dim temp_command As New SqlClient.SqlCommand()
                temp_command.Connection = con
                temp_command.CommandText = "SELECT Name FROM tbl_SYS_Control WHERE ID = @Param"
                temp_command.Parameters.Add("@Param", SqlDbType.UniqueIdentifier).Value = id

                If con.State = ConnectionState.Closed Then
                    con.Open()
                End If

                Dim result As String

                result = pf_check_dbnull(temp_command.ExecuteScalar)

                Return result

            Catch ex As Exception
                Throw ex
            Finally
                If con.State = ConnectionState.Open Then
                    con.Close()
                End If
            End Try
        End Function

        ''' <summary>
        ''' Order of the summary: rights of the user's modules, then for each group its module
        ''' rights followed by its own rights, then the user's direct rights. Lookups that keep the
        ''' last match therefore let direct user rights override group rights, which override
        ''' user-module rights.
        ''' </summary>
        Public Sub ps_fill_lst_rights_summary()

            Try
                ' A new list each call, so repeated fills never duplicate entries; AddRange copies
                ' references, so edits to a cls_rights object are visible through the summary.
                _lst_rights_summary = New List(Of cls_rights)

                If Not lst_cls_modul Is Nothing Then
                    For i As Integer = 0 To lst_cls_modul.Count - 1
                        _lst_rights_summary.AddRange(lst_cls_modul.Item(i).lst_cls_rights)
                    Next
                End If

                If Not lst_cls_group Is Nothing Then

                    For iv As Integer = 0 To lst_cls_group.Count - 1
                        For i As Integer = 0 To lst_cls_group.Item(iv).lst_cls_module.Count - 1
                            _lst_rights_summary.AddRange(lst_cls_group.Item(iv).lst_cls_module.Item(i).lst_cls_rights)
                        Next

                        _lst_rights_summary.AddRange(lst_cls_group.Item(iv).lst_cls_rights)
                    Next
                    _lst_rights_summary.AddRange(lst_cls_rights)
                End If
            Catch ex As Exception
                Throw ex
            End Try

        End Sub

        ''' <summary>
        ''' Merges the flags for one form name from the summary. Every matching entry overwrites all
        ''' five flags, so the last match wins rather than combining with Or. Example: a group right
        ''' gives read=True and a later direct user right gives read=False, so the result is
        ''' read=False. With no match all flags stay False. The name comparison uses = without
        ''' lowercasing, unlike pf_get_formrights.
        ''' </summary>
        Private Function pf_fill_rights_form(formname As String) As cls_rights_form
            Try
                Dim rights_form As New cls_rights_form
                rights_form.form_name = formname
                If Not _lst_rights_summary Is Nothing Then
                    For i As Integer = 0 To _lst_rights_summary.Count - 1
                        For j As Integer = 0 To _lst_rights_summary.Item(i).lst_cls_rights_form.Count - 1
                            If _lst_rights_summary.Item(i).lst_cls_rights_form.Item(j).form_name = formname Then
                                With _lst_rights_summary(i).lst_cls_rights_form(j)
                                    rights_form.read = .read
                                    rights_form.[new] = .[new]
                                    rights_form.delete = .delete
                                    rights_form.edit = .edit
                                    rights_form.export = .export
                                End With
                            End If
                        Next
                    Next
                    ' Returns an empty control list; pf_fill_rights_of_form fills it afterwards
                    ' from every matching form entry.
                    rights_form.lst_cls_rights_form_control = New List(Of cls_rights_form_control)
                    Return rights_form

                End If
                ' Reached only when the summary reference is Nothing; an empty summary still
                ' returns a form object with all flags False.
                Return Nothing
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Combines the flag result of pf_fill_rights_form with the control entries of every
        ''' matching form right. Unlike the flags, control entries accumulate: a button listed in a
        ''' group right and again in a direct user right appears twice, group entry first, and
        ''' ps_Check_Rights applies them in that order, so the user's entry ends up in effect.
        ''' </summary>
        Public Function pf_fill_rights_of_form(form_name As String) As cls_rights_form
            Try
                Dim rights_form As New cls_rights_form
                Dim lst_cls_rights_form_control As New List(Of cls_rights_form_control)
                Dim lst_rights_summary As List(Of cls_rights)

                ' Local reference to the same summary list, not a copy.
                lst_rights_summary = _lst_rights_summary
                rights_form = pf_fill_rights_form(form_name)

                If Not lst_rights_summary Is Nothing Then

                    For iv As Integer = 0 To lst_rights_summary.Count - 1
                        For i As Integer = 0 To lst_rights_summary.Item(iv).lst_cls_rights_form.Count - 1
                            If lst_rights_summary.Item(iv).lst_cls_rights_form.Item(i).form_name = form_name Then
                                lst_cls_rights_form_control = lst_rights_summary.Item(iv).lst_cls_rights_form.Item(i).lst_cls_rights_form_control
                                ' Appends the matching form's control entries in summary order, so
                                ' controls from several rights are all kept, duplicates included.
                                rights_form.lst_cls_rights_form_control.AddRange(lst_cls_rights_form_control)
                            End If
                        Next
                    Next

                    Return rights_form
                End If
                Return Nothing
            Catch ex As Exception
                Throw ex
            End Try

        End Function

        ''' <summary>
        ''' Finds the effective Enabled/Visible for one control name on one form from the merged
        ''' control list. Because the loop does not stop, the last entry with that name wins; with
        ''' no entry both values stay False.
        ''' </summary>
        Public Function pf_Fill_control_rights(formname As String, ByRef ctrlname As String) As cls_rights_form_control
            Try
                Dim rights_formcontrol As New cls_rights_form_control
                Dim form_rights As cls_rights_form
                form_rights = pf_fill_rights_of_form(formname)

                ' The name is copied to the result even when no matching entry exists, so callers
                ' can tell which control the default False values refer to.
                rights_formcontrol.name = ctrlname

                If Not form_rights.lst_cls_rights_form_control Is Nothing Then
                    For j As Integer = 0 To form_rights.lst_cls_rights_form_control.Count - 1
                        If form_rights.lst_cls_rights_form_control.Item(j).name = ctrlname Then
                            rights_formcontrol.enabled = form_rights.lst_cls_rights_form_control.Item(j).enabled
                            rights_formcontrol.visible = form_rights.lst_cls_rights_form_control.Item(j).visible
                        End If
                    Next
                    Return rights_formcontrol
                End If
                Return Nothing
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Collects only the ButtonTool instances from the manager's tool collection; other tool
        ''' types cannot be matched by ps_Check_Rights.
        ''' </summary>
        Public Function pf_fill_lst_ribbon_tool(tbm As Infragistics.Win.UltraWinToolbars.UltraToolbarsManager)
            Try
                Dim lst_uwt_tool As New List(Of Infragistics.Win.UltraWinToolbars.ButtonTool)

                For i As Integer = 0 To tbm.Tools.Count - 1
                    If TypeOf tbm.Tools.Item(i) Is Infragistics.Win.UltraWinToolbars.ButtonTool Then
                        lst_uwt_tool.Add(DirectCast(tbm.Tools.Item(i), Infragistics.Win.UltraWinToolbars.ButtonTool))
                    End If
                Next
                Return lst_uwt_tool

            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Copies every ribbon tab so ps_Check_Rights can match tab keys against control-right
        ''' names.
        ''' </summary>
        Public Function pf_fill_lst_ribbon_tab(tbm As Infragistics.Win.UltraWinToolbars.UltraToolbarsManager) As List(Of Infragistics.Win.UltraWinToolbars.RibbonTab)
            Try
                Dim lst_ribbon_tab As New List(Of Infragistics.Win.UltraWinToolbars.RibbonTab)
                For i As Integer = 0 To tbm.Ribbon.Tabs.Count - 1
                    lst_ribbon_tab.Add(tbm.Ribbon.Tabs.Item(i))
                Next
                Return lst_ribbon_tab
            Catch ex As Exception
                Throw ex
            End Try
        End Function
        ''' <summary>
        ''' Collects the groups of all tabs, tab by tab, into one flat list.
        ''' </summary>
        Public Function pf_fill_lst_ribbon_group(tbm As Infragistics.Win.UltraWinToolbars.UltraToolbarsManager) As List(Of Infragistics.Win.UltraWinToolbars.RibbonGroup)
            Try
                Dim lst_ribbon_group As New List(Of Infragistics.Win.UltraWinToolbars.RibbonGroup)
                For i As Integer = 0 To tbm.Ribbon.Tabs.Count - 1
                    For j As Integer = 0 To tbm.Ribbon.Tabs.Item(i).Groups.Count - 1
                        lst_ribbon_group.Add(tbm.Ribbon.Tabs.Item(i).Groups.Item(j))
                    Next
                Next
                Return lst_ribbon_group
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Returns every control nested under ctrl, in depth-first order with each parent before
        ''' its children; ctrl itself is not included.
        ''' </summary>
        Public Function pf_fill_form_controls(ctrl As Control) As List(Of Control)
            Try
                Dim _lst_form_controls As New List(Of Control)
                ps_fill_lst_form_controls(ctrl, _lst_form_controls)

                Return _lst_form_controls
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Recurses only into controls that have children, adding to the single list passed in, so
        ''' all levels end up in one flat list.
        ''' </summary>
        Private Sub ps_fill_lst_form_controls(ctrl As Control, ByRef _lst_form_controls As List(Of Control))
            Try
                For Each c As Control In ctrl.Controls
                    _lst_form_controls.Add(c)
                    If c.HasChildren Then
                        ps_fill_lst_form_controls(c, _lst_form_controls)
                    End If
                Next
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Applies the stored control rights of a form to its live controls and, when a toolbar
        ''' manager is given, to its buttons, ribbon tabs and ribbon groups. Both passes use the
        ''' list from pf_fill_rights_of_form, so one entry can affect a form control and a toolbar
        ''' item with the same name.
        ''' </summary>
        Public Sub ps_Check_Rights(formname As String, form As Form, tbm As Infragistics.Win.UltraWinToolbars.UltraToolbarsManager)
            Try
                Dim lst_form_control As New List(Of Control)
                Dim form_Rights As New cls_rights_form()

                ' Requires a prior fill; the merged list holds every matching control entry, in
                ' summary order.
                form_Rights = pf_fill_rights_of_form(formname)

                lst_form_control = pf_fill_form_controls(form)
                Dim lst_uwt_tool As New List(Of Infragistics.Win.UltraWinToolbars.ButtonTool)
                Dim lst_ribbon_tab As New List(Of Infragistics.Win.UltraWinToolbars.RibbonTab)
                Dim lst_ribbon_Group As New List(Of Infragistics.Win.UltraWinToolbars.RibbonGroup)

                ' tbm may be Nothing, which limits the work to form controls; the toolbar lists
                ' then stay empty.
                If Not tbm Is Nothing Then
                    lst_uwt_tool = pf_fill_lst_ribbon_tool(tbm)
                    lst_ribbon_tab = pf_fill_lst_ribbon_tab(tbm)
                    lst_ribbon_Group = pf_fill_lst_ribbon_group(tbm)

                End If

                ' Each entry is applied to every control with the same Name, at any nesting depth,
                ' because the inner loop does not stop at the first match. Later entries for the
                ' same name overwrite earlier ones.
                If Not form_Rights.lst_cls_rights_form_control Is Nothing Then
                    For iii As Integer = 0 To form_Rights.lst_cls_rights_form_control.Count - 1

                        Dim b_found As Boolean = False

                        For Each cls_ctrl As Control In lst_form_control
                            If cls_ctrl.Name = form_Rights.lst_cls_rights_form_control.Item(iii).name Then
                                ' A tab page gets Enabled on the page control, but its visibility
                                ' is set on the page's Tab object instead of the control.
                                If TypeOf cls_ctrl Is Infragistics.Win.UltraWinTabControl.UltraTabPageControl Then
                                    Dim _t As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
                                    _t = DirectCast(cls_ctrl, Infragistics.Win.UltraWinTabControl.UltraTabPageControl)
                                    _t.Enabled = form_Rights.lst_cls_rights_form_control.Item(iii).enabled
                                    _t.Tab.Visible = form_Rights.lst_cls_rights_form_control.Item(iii).visible
                                    b_found = True
                                Else
                                    cls_ctrl.Enabled = form_Rights.lst_cls_rights_form_control.Item(iii).enabled
                                    cls_ctrl.Visible = form_Rights.lst_cls_rights_form_control.Item(iii).visible
                                    b_found = True
                                End If
                            End If
                        Next
                    Next
                End If

                ' Toolbar pass, with a fixed order of precedence: button tools first, then ribbon
                ' tabs, then ribbon groups. Each entry changes at most one item: the first button
                ' whose Key equals the name, otherwise the first matching tab, otherwise the first
                ' matching group. Example: if "Export" is both a button key and a tab key, only
                ' the button changes.
                If Not tbm Is Nothing AndAlso Not form_Rights.lst_cls_rights_form_control Is Nothing Then
                    For iii As Integer = 0 To form_Rights.lst_cls_rights_form_control.Count - 1

                        Dim b_found As Boolean = False
                        If Not lst_uwt_tool Is Nothing Then
                            For Each cls_ctrl As Infragistics.Win.UltraWinToolbars.ButtonTool In lst_uwt_tool
                                If cls_ctrl.Key = form_Rights.lst_cls_rights_form_control.Item(iii).name Then
                                    If TypeOf cls_ctrl Is Infragistics.Win.UltraWinToolbars.ButtonTool Then
                                        ' Buttons are changed through SharedProps, the properties
                                        ' shared by every instance of that tool.
                                        cls_ctrl.SharedProps.Enabled = form_Rights.lst_cls_rights_form_control.Item(iii).enabled
                                        cls_ctrl.SharedProps.Visible = form_Rights.lst_cls_rights_form_control.Item(iii).visible
                                        b_found = True
                                        Exit For
                                    End If
                                End If
                            Next
                        End If

                        If b_found = False Then
                            If Not lst_ribbon_tab Is Nothing Then
                                For Each cls_ribbon_tab As Infragistics.Win.UltraWinToolbars.RibbonTab In lst_ribbon_tab
                                    If cls_ribbon_tab.Key = form_Rights.lst_cls_rights_form_control.Item(iii).name Then
                                        If TypeOf cls_ribbon_tab Is Infragistics.Win.UltraWinToolbars.RibbonTab Then
                                            ' Ribbon tabs receive only the visible value; the
                                            ' stored enabled value is not applied to them.
                                            cls_ribbon_tab.Visible = form_Rights.lst_cls_rights_form_control.Item(iii).visible
                                            b_found = True
                                            Exit For
                                        End If
                                    End If
                                Next
                            End If
                        End If

                        If b_found = False Then
                            If Not lst_ribbon_Group Is Nothing Then
                                For Each cls_ribbon_group As Infragistics.Win.UltraWinToolbars.RibbonGroup In lst_ribbon_Group
                                    If cls_ribbon_group.Key = form_Rights.lst_cls_rights_form_control.Item(iii).name Then
                                        If TypeOf cls_ribbon_group Is Infragistics.Win.UltraWinToolbars.RibbonGroup Then
                                            ' As with tabs, only visibility is applied to a ribbon
                                            ' group.
                                            cls_ribbon_group.Visible = form_Rights.lst_cls_rights_form_control.Item(iii).visible
                                            b_found = True
                                            Exit For
                                        End If
                                    End If
                                Next
                            End If
                        End If


                    Next
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Converts DBNull to Nothing and passes every other value through unchanged. Assigned to a
        ''' typed property, Nothing becomes Guid.Empty, False, 0 or a null string, depending on the
        ''' property type.
        ''' </summary>
        Private Function pf_check_dbnull(obj As Object) As Object
            Try
                If obj Is DBNull.Value Then
                    Return Nothing
                Else
                    Return obj
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Function

#End Region
        ''' <summary>
        ''' Case-insensitive search over the summary that returns the stored cls_rights_form object
        ''' itself, not a merged copy. The last match wins, and Nothing is returned when no form has
        ''' that name. Changes made to the result change the summary entry.
        ''' </summary>
        Public Function pf_get_formrights(formname As String) As cls_rights_form
            Try
                Dim form_rights As cls_rights_form = Nothing

                For Each rights As cls_rights In Me.lst_rights_summary
                    For Each cls_form_rights As cls_rights_form In rights.lst_cls_rights_form
                        If cls_form_rights.form_name.ToLower = formname.ToLower Then
                            form_rights = cls_form_rights
                        End If
                    Next
                Next

                Return form_rights
            Catch ex As Exception
                Throw ex
            End Try
        End Function
    End Class

#Region "Classes"
    ''' <summary>
    ''' A group with the modules reached through it and the rights attached to it directly; both
    ''' lists start empty, so a new instance is safe to iterate.
    ''' </summary>
    Public Class cls_group
        Private _id As Guid
        Private _name As String
        Private _lst_cls_rights As New List(Of cls_rights)
        Private _lst_cls_modul As New List(Of cls_modul)

        Public Property id As Guid
            Get
                Return _id
            End Get
            Set(value As Guid)
                _id = value
            End Set
        End Property
        Public Property name As String
            Get
                Return _name
            End Get
            Set(value As String)
                _name = value
            End Set
        End Property
        Public Property lst_cls_rights As List(Of cls_rights)
            Get
                Return _lst_cls_rights
            End Get
            Set(value As List(Of cls_rights))
                _lst_cls_rights = value
            End Set
        End Property
        ''' <summary>
        ''' The property name ends in "module" while the field is _lst_cls_modul; both fill methods
        ''' and the summary use this property name.
        ''' </summary>
        Public Property lst_cls_module As List(Of cls_modul)
            Get
                Return _lst_cls_modul
            End Get
            Set(value As List(Of cls_modul))
                _lst_cls_modul = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' A module reached through a user or group assignment, with that assignment's priority and
    ''' type, and the rights loaded for it with type "Modul".
    ''' </summary>
    Public Class cls_modul
        Private _id As Guid
        Private _name As String
        Private _typ As String
        Private _priority As Integer
        Private _lst_cls_rights As New List(Of cls_rights)

        Public Property id As Guid
            Get
                Return _id
            End Get
            Set(value As Guid)
                _id = value
            End Set
        End Property
        Public Property name As String
            Get
                Return _name
            End Get
            Set(value As String)
                _name = value
            End Set
        End Property
        Public Property typ As String
            Get
                Return _typ
            End Get
            Set(value As String)
                _typ = value
            End Set
        End Property
        Public Property priority As Integer
            Get
                Return _priority
            End Get
            Set(value As Integer)
                _priority = value
            End Set
        End Property
        Public Property lst_cls_rights As List(Of cls_rights)
            Get
                Return _lst_cls_rights
            End Get
            Set(value As List(Of cls_rights))
                _lst_cls_rights = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' One right row; typ holds the column value ("User", "Group" or "Modul"), and its form rights
    ''' carry the actual per-form flags.
    ''' </summary>
    Public Class cls_rights
        Private _id As Guid
        Private _name As String
        Private _typ As String
        Private _lst_cls_rights_form As New List(Of cls_rights_form)

        Public Property id As Guid
            Get
                Return _id
            End Get
            Set(value As Guid)
                _id = value
            End Set
        End Property
        Public Property name As String
            Get
                Return _name
            End Get
            Set(value As String)
                _name = value
            End Set
        End Property
        Public Property typ As String
            Get
                Return _typ
            End Get
            Set(value As String)
                _typ = value
            End Set
        End Property
        Public Property lst_cls_rights_form As List(Of cls_rights_form)
            Get
                Return _lst_cls_rights_form
            End Get
            Set(value As List(Of cls_rights_form))
                _lst_cls_rights_form = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Per-form permission flags, matched by form_name, which is resolved from the form table
    ''' rather than stored in the rights row. The flags default to False, so a missing row or value
    ''' denies the action.
    ''' </summary>
    Public Class cls_rights_form
        Private _id As Guid
        Private _id_tbl_SYS_form As Guid
        Private _form_name As String
        Private _edit As Boolean
        Private _new As Boolean
        Private _delete As Boolean
        Private _export As Boolean
        Private _read As Boolean
        Private _lst_rights_form_control As New List(Of cls_rights_form_control)

        Public Property id As Guid
            Get
                Return _id
            End Get
            Set(value As Guid)
                _id = value
            End Set
        End Property
        Public Property id_tbl_SYS_form As Guid
            Get
                Return _id_tbl_SYS_form
            End Get
            Set(value As Guid)
                _id_tbl_SYS_form = value
            End Set
        End Property
        Public Property form_name As String
            Get
                Return _form_name
            End Get
            Set(value As String)
                _form_name = value
            End Set
        End Property
        Public Property edit As Boolean
            Get
                Return _edit
            End Get
            Set(value As Boolean)
                _edit = value
            End Set
        End Property
        Public Property [new] As Boolean
            Get
                Return _new
            End Get
            Set(value As Boolean)
                _new = value
            End Set
        End Property
        Public Property delete As Boolean
            Get
                Return _delete
            End Get
            Set(value As Boolean)
                _delete = value
            End Set
        End Property
        Public Property export As Boolean
            Get
                Return _export
            End Get
            Set(value As Boolean)
                _export = value
            End Set
        End Property
        Public Property read As Boolean
            Get
                Return _read
            End Get
            Set(value As Boolean)
                _read = value
            End Set
        End Property
        Public Property lst_cls_rights_form_control As List(Of cls_rights_form_control)
            Get
                Return _lst_rights_form_control
            End Get
            Set(value As List(Of cls_rights_form_control))
                _lst_rights_form_control = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' The permission of one control or toolbar item; name is resolved from the control table and
    ''' compared with Control.Name or a toolbar Key when rights are applied.
    ''' </summary>
    Public Class cls_rights_form_control

        Private _id_control As Guid
        Private _name As String
        Private _enabled As Boolean
        Private _visible As Boolean

        Public Property id_control As Guid
            Get
                Return _id_control
            End Get
            Set(value As Guid)
                _id_control = value
            End Set
        End Property
        Public Property name As String
            Get
                Return _name
            End Get
            Set(value As String)
                _name = value
            End Set
        End Property
        Public Property enabled As Boolean
            Get
                Return _enabled
            End Get
            Set(value As Boolean)
                _enabled = value
            End Set
        End Property
        Public Property visible As Boolean
            Get
                Return _visible
            End Get
            Set(value As Boolean)
                _visible = value
            End Set
        End Property
    End Class
#End Region
End Class
