''' <summary>
''' Holds the current user's permission data for forms. FormRights.Fill normalizes a form name and
''' binds it, with the logged-in user id, to a query over forms, form rights, groups and user-group
''' links. It then hands the command and this object to a shared fill routine. The query selects
''' read, write, delete and export columns, matching the Read, Write, Delete and Export properties.
''' GroupRights carries only a group table name and descriptive fields.
''' </summary>
Public Class UserRights

    Public Class GroupRights
        Inherits database.cls_functions

        Public Const table = "tbl_sys_grouprights"
        Public Property Id As Guid
        Public Property Name As String
        Public Property Description As String

    End Class

    Public Class FormRights
        Inherits database.cls_functions

        ''' <summary>
        ''' Only active user-group memberships count, and when a user belongs to several groups the
        ''' matching rows come back ordered by membership priority.
        ''' </summary>
        Public Const table =
"SELECT tbl_sys_formrights.[read], tbl_sys_formrights.write, tbl_sys_formrights.[delete], tbl_sys_formrights.export
FROM            tbl_sys_forms INNER JOIN
                         tbl_sys_formrights ON tbl_sys_forms.id = tbl_sys_formrights.id_form INNER JOIN
                         tbl_sys_grouprights ON tbl_sys_formrights.id_group = tbl_sys_grouprights.id INNER JOIN
                         tbl_sys_grouprights_user ON tbl_sys_grouprights.id = tbl_sys_grouprights_user.id_group
WHERE        (tbl_sys_grouprights_user.active = 1) AND (tbl_sys_forms.program_name = @FormName) AND (tbl_sys_grouprights_user.id_user = @IdUser)
ORDER BY tbl_sys_grouprights_user.priority"

        Public Overloads Sub Fill(FormName As String)
            Try
                ' Prefix and suffix are checked case-insensitively and added only when missing, so
                ' "Orders" becomes "frm_td_Orders_customer" while "FRM_TD_x_Customer" stays
                ' unchanged; a Nothing name throws here.
                If Not FormName.ToLower.StartsWith("frm_td_") Then FormName = "frm_td_" & FormName
                If Not FormName.ToLower.EndsWith("_customer") Then FormName = FormName & "_customer"
                '1. Create Sql Command
                Dim cmd As New SqlClient.SqlCommand
                cmd.CommandText = table
                cmd.Parameters.AddWithValue("IdUser", system_config.pcls_credentials.id_user)
                cmd.Parameters.AddWithValue("FormName", FormName)

                variables.cls_database_global.pus_fill_class(Me, cmd, Nothing)

            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        Public Property Read As Boolean
        Public Property Write As Boolean
        Public Property Delete As Boolean
        Public Property Export As Boolean

    End Class

End Class
