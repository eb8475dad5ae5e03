' Formats Infragistics grids, combos and editors, hides technical columns by header caption, sets
' captions and control message texts from database tables, and stores per-user grid layouts and
' object positions or sizes in SQL Server tables. Layout persistence works in pairs. A save method
' deletes the row for a form, object, value, user and client key and may insert the XML written by
' SaveAsXml. The matching load method reads XML back only when exactly one row matches, with a
' second lookup that drops the caller's user. Many Shared methods take a connection and reuse one
' static connection field and one static command, rebinding them and clearing parameters on each
' call. Most gpf_ functions report errors in a pst_IGT value, the puss_ methods rethrow, and
' several helpers ignore errors entirely.
Imports ixledor.global
Imports Infragistics
Imports Infragistics.Win

Public Class cls_infragistics
#Region "Properties"
  ''' <summary>
  ''' One process-wide cls_config instance that holds the grid_admin flag for callers.
  ''' </summary>
  Public Shared grid_config As New cls_config
  ''' <summary>
  ''' Connection slot that each position, layout and message method sets to the caller's connection
  ''' and closes in its Finally block; it is never created here.
  ''' </summary>
  Private Shared conn As SqlClient.SqlConnection = Nothing
  ''' <summary>
  ''' One command object reused by most Shared methods here, including puss_ultragrid_load and
  ''' puss_ultragrid_save, which bind it to their own connections. Each user sets Connection, clears
  ''' Parameters and sets CommandText before executing, so no parameters or SQL from an earlier call
  ''' reach a new query.
  ''' </summary>
  Private Shared cmd As New SqlClient.SqlCommand

#End Region
#Region "constants"
  ''' <summary>
  ''' Holds a single UltraGrid reference and has no behavior beyond its property.
  ''' </summary>
  Public Class cls_loaded_ultragrids
    Private _loaded_ultragrid As Infragistics.Win.UltraWinGrid.UltraGrid

#Region "properties"
    Public Property loaded_ultragrid() As Infragistics.Win.UltraWinGrid.UltraGrid
      Get
        Return _loaded_ultragrid
      End Get
      Set(ByVal value As Infragistics.Win.UltraWinGrid.UltraGrid)
        _loaded_ultragrid = value
      End Set
    End Property
#End Region

  End Class
  ''' <summary>
  ''' Wraps one UltraGrid together with a view number and a loaded flag. pus_format applies the
  ''' client style preset, the standard overrides, caption-based column hiding and localized grid
  ''' messages to the wrapped grid, in that order.
  ''' </summary>
  Public Class cls_ultrawingrid
    Private _grid As Infragistics.Win.UltraWinGrid.UltraGrid
    Private _view As Integer
    Private _loaded As Boolean
    Public Property grid() As Infragistics.Win.UltraWinGrid.UltraGrid
      Get
        Return _grid
      End Get
      Set(ByVal value As Infragistics.Win.UltraWinGrid.UltraGrid)
        _grid = value
      End Set
    End Property
    Public Property view() As Integer
      Get
        Return _view
      End Get
      Set(ByVal value As Integer)
        _view = value
      End Set
    End Property
    Public Property loaded() As Boolean
      Get
        Return _loaded
      End Get
      Set(ByVal value As Boolean)
        _loaded = value
      End Set
    End Property

    ''' <summary>
    ''' The steps run in a fixed order. The preset comes first because ApplyPresetFromXml replaces
    ''' layout settings and would overwrite anything set before it. prs_Format follows so that the
    ''' option dictionary wins over the preset, then technical columns on band 0 are hidden, and the
    ''' message strings come last. Any exception, including a missing preset file, is rethrown and
    ''' stops the remaining steps.
    ''' </summary>
    Public Sub pus_format(Optional _lst_format_options As Dictionary(Of String, Object) = Nothing)
      Try
        ' The path is built from the client's style_path and style_name with no fallback. A
        ' missing client object or a null part makes this line throw, whereas gpf_UltraGrid_Format
        ' falls back to a file in the application folder.
        grid.ApplyPresetFromXml(IO.Path.Combine(system_config.pcls_client.style_path, system_config.pcls_client.style_name), True)
        prs_Format(_lst_format_options)
        ' Only band 0 is scanned, so columns in child bands all stay visible.
        Dim columnEnum As Global.Infragistics.Win.UltraWinGrid.ColumnEnumerator = grid.DisplayLayout.Bands(0).Columns.GetEnumerator
        Do While columnEnum.MoveNext() = True
          Dim column As Win.UltraWinGrid.UltraGridColumn = columnEnum.Current
          ' The test uses the header caption, not the column key, upper-cased, so it ignores case.
          ' Strings.Left returns the whole string when it is shorter than the requested length, so
          ' short captions cannot throw. The two-letter "ID" prefix test already covers "ID" and
          ' "ID_", so any caption that starts with I-D is hidden: "IDKunde", "Identity" and "id_x"
          ' all match. "XIDRef", "GUID_A", "CLS_Address", "RTF_Note", "Password2" and "X_Temp"
          ' match as well.
          If column.Header.Caption.ToUpper = "ID" Or Strings.Left(column.Header.Caption, 2).ToUpper = "ID" Or Strings.Left(column.Header.Caption, 3).ToUpper = "ID_" _
            Or column.Header.Caption.ToUpper = "GUID" Or Strings.Left(column.Header.Caption, 5).ToUpper = "GUID_" _
          Or column.Header.Caption.ToUpper = "XID" Or Strings.Left(column.Header.Caption, 3).ToUpper = "XID" Or Strings.Left(column.Header.Caption, 4).ToUpper = "XID_" _
            Or column.Header.Caption.ToUpper = "XGUID" Or Strings.Left(column.Header.Caption, 6).ToUpper = "XGUID_" _
          Or Strings.Left(column.Header.Caption, 4).ToUpper = "CLS_" Or Strings.Left(column.Header.Caption, 4).ToUpper = "RTF_" _
          Or Strings.Left(column.Header.Caption, 8).ToUpper = "PASSWORD" _
          Or Strings.Left(column.Header.Caption, 2).ToUpper = "X_" Then
            ' Hidden columns are also removed from the column chooser, so the user cannot bring
            ' them back with the row selector header button.
            column.Hidden = True
            column.ExcludeFromColumnChooser = Win.UltraWinGrid.ExcludeFromColumnChooser.True
          End If
        Loop

        ' Message texts are set last. Failures inside prs_messages are swallowed there and never
        ' reach this method's Catch.
        prs_messages()
      Catch ex As Exception
        Throw ex
      End Try
    End Sub

    ''' <summary>
    ''' First sets the read-only defaults: row select on click, no add or delete, filter row,
    ''' group-by view, fixed summary footer, a column chooser button and multi-column sorting. The
    ''' optional dictionary can then switch single features. It recognizes the keys "edit",
    ''' "filter", "group" and "sum", compared case-sensitively, and ignores any other key. Each key
    ''' changes different properties, so the order of entries does not matter.
    ''' </summary>
    Private Sub prs_Format(_lst_format_options As Dictionary(Of String, Object))
      Try
        With grid.DisplayLayout
          With .Override
            .CellClickAction = Win.UltraWinGrid.CellClickAction.RowSelect
            .AllowAddNew = Win.UltraWinGrid.AllowAddNew.No
            .AllowDelete = DefaultableBoolean.False
            .FilterRowAppearance.BackColor = Color.LightSteelBlue
            .FilterRowPrompt = ""
            .FilterRowSpacingAfter = 10
            .FilterUIType = Win.UltraWinGrid.FilterUIType.FilterRow
            .AllowRowSummaries = Infragistics.Win.UltraWinGrid.AllowRowSummaries.True
            .SummaryDisplayArea = Infragistics.Win.UltraWinGrid.SummaryDisplayAreas.BottomFixed
            .RowSelectorHeaderStyle = Infragistics.Win.UltraWinGrid.RowSelectorHeaderStyle.ColumnChooserButton
            .RowSelectors = DefaultableBoolean.True
            .HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti
          End With
          .ViewStyleBand = Win.UltraWinGrid.ViewStyleBand.OutlookGroupBy
          ' Nothing means the defaults alone apply. Example: {"edit": True, "sum": False} gives
          ' cell selection with an add-new row and removes summaries, while the filter row and
          ' grouping stay on.
          If _lst_format_options IsNot Nothing Then
            For Each kvp In _lst_format_options
              ' "edit" only has an effect when it is true, and the other three keys only when they
              ' are false, because true already matches the defaults. A value that CBool cannot
              ' convert throws into the empty Catch, so the keys after it in the loop are not
              ' applied.
              If kvp.Key = "edit" AndAlso CBool(kvp.Value) Then
                With grid.DisplayLayout.Override
                  .CellClickAction = Win.UltraWinGrid.CellClickAction.CellSelect
                  .AllowAddNew = Win.UltraWinGrid.AllowAddNew.Yes
                End With
              ElseIf kvp.Key = "filter" AndAlso Not CBool(kvp.Value) Then
                ' Switching the filter row off sets FilterUIType back to the control's Default
                ' value instead of FilterRow.
                grid.DisplayLayout.Override.FilterUIType = Win.UltraWinGrid.FilterUIType.Default
              ElseIf kvp.Key = "group" AndAlso Not CBool(kvp.Value) Then
                ' Horizontal replaces the OutlookGroupBy view style, which removes the group-by
                ' box.
                grid.DisplayLayout.ViewStyleBand = Win.UltraWinGrid.ViewStyleBand.Horizontal
              ElseIf kvp.Key = "sum" AndAlso Not CBool(kvp.Value) Then
                With grid.DisplayLayout.Override
                  ' Both properties are reset together, so neither the summary UI nor the fixed
                  ' footer area stays.
                  .AllowRowSummaries = Infragistics.Win.UltraWinGrid.AllowRowSummaries.False
                  .SummaryDisplayArea = Infragistics.Win.UltraWinGrid.SummaryDisplayAreas.None
                End With
              End If
            Next
          End If
        End With
      Catch ex As Exception

      End Try
    End Sub

    ''' <summary>
    ''' Reads the translation rows for the client's language through the shared database helper.
    ''' Each Field/Description pair is written into UltraWinGrid's static resource customizer.
    ''' Because that customizer is static, the strings apply to every UltraWinGrid in the process,
    ''' not only to this wrapper's grid.
    ''' </summary>
    Private Sub prs_messages()
      Dim rc As Infragistics.Shared.ResourceCustomizer
      Try
        rc = Infragistics.Win.UltraWinGrid.Resources.Customizer

        Dim _lst_language As New List(Of cls_language)
        Dim _lst_item_value As New List(Of database.cls_item_value)
        ' The single filter item pairs the column name "Language" with the client's configured
        ' language.
        _lst_item_value.Add(New database.cls_item_value With {.item = "Language", .value = system_config.pcls_client.language})
        variables.cls_database_global.pus_fill_list(_lst_language, "tbl_sys_user_settings_language", Nothing, _lst_item_value, Nothing, Nothing, True)
        For Each language In _lst_language
          Try
            ' A pair that the customizer rejects is skipped, so the other strings are still
            ' applied. Errors outside the loop are ignored too, and the grid keeps its built-in
            ' strings.
            rc.SetCustomizedString(language.Field, language.Description)
          Catch : End Try
        Next
      Catch ex As Exception

      End Try
    End Sub
  End Class
  ''' <summary>
  ''' Row shape for translation lookups: Field is the resource key given to the customizer, and
  ''' Description is the replacement text.
  ''' </summary>
  Public Class cls_language
    Private _field As String
    Private _description As String

#Region "properties"
    Public Property Field() As String
      Get
        Return _field
      End Get
      Set(ByVal value As String)
        _field = value
      End Set
    End Property
    Public Property Description() As String
      Get
        Return _description
      End Get
      Set(ByVal value As String)
        _description = value
      End Set
    End Property
#End Region

  End Class
  Public Class cls_config
    Private _grid_admin As Boolean

#Region "properties"
    Public Property grid_admin() As Boolean
      Get
        Return _grid_admin
      End Get
      Set(ByVal value As Boolean)
        _grid_admin = value
      End Set
    End Property
#End Region

  End Class
  ''' <summary>
  ''' Plain x/y pair returned by the position/size loaders. Depending on the _Art value passed, it
  ''' holds either a position or a size.
  ''' </summary>
  Public Structure Position
    Dim x As Integer
    Dim y As Integer
  End Structure
  Public Enum Selected_value
    Jetzt
  End Enum
  ''' <summary>
  ''' Result record of the gpf_ and gsf_ functions. They start with status True, fehler False and
  ''' wert Nothing. On an exception they set status False and fehler True and put the exception
  ''' message into wert, so callers check these fields instead of catching.
  ''' </summary>
  Public Structure pst_IGT
    Dim status As Boolean
    Dim fehler As Boolean
    Dim wert As Object
  End Structure
#End Region

#Region "General"
  ''' <summary>
  ''' Sets ReadOnly on the direct children of Control whose type is exactly one of the five
  ''' Infragistics editor types. Select Case compares Type objects for equality, so subclasses of
  ''' these editors and the parent control itself are left alone. On Error Resume Next keeps one
  ''' failing control from stopping the others.
  ''' </summary>
  Public Shared Sub SetControlReadOnly(ByVal Control As Control, ByVal [ReadOnly] As Boolean, Optional ByVal ChildControls As Boolean = False)
    On Error Resume Next
    For Each ctl As Control In Control.Controls
      Select Case ctl.GetType
        Case GetType(Infragistics.Win.UltraWinGrid.UltraCombo) : CType(ctl, Infragistics.Win.UltraWinGrid.UltraCombo).ReadOnly = [ReadOnly]
        Case GetType(Infragistics.Win.UltraWinEditors.UltraTextEditor) : CType(ctl, Infragistics.Win.UltraWinEditors.UltraTextEditor).ReadOnly = [ReadOnly]
        Case GetType(Infragistics.Win.UltraWinEditors.UltraComboEditor) : CType(ctl, Infragistics.Win.UltraWinEditors.UltraComboEditor).ReadOnly = [ReadOnly]
        Case GetType(Infragistics.Win.UltraWinEditors.UltraNumericEditor) : CType(ctl, Infragistics.Win.UltraWinEditors.UltraNumericEditor).ReadOnly = [ReadOnly]
        Case GetType(Infragistics.Win.UltraWinEditors.UltraDateTimeEditor) : CType(ctl, Infragistics.Win.UltraWinEditors.UltraDateTimeEditor).ReadOnly = [ReadOnly]
      End Select
      ' Recursion applies to every child whatever its type, so panels and group boxes are searched
      ' too. ChildControls is passed on, so the whole subtree is handled the same way.
      If ChildControls Then SetControlReadOnly(ctl, [ReadOnly], ChildControls)
    Next
  End Sub
  ''' <summary>
  ''' Same traversal as SetControlReadOnly but sets Enabled, with the same exact-type matching and
  ''' the same recursion rule.
  ''' </summary>
  Public Shared Sub SetControlEnabled(ByVal Control As Control, ByVal Enabled As Boolean, Optional ByVal ChildControls As Boolean = False)
    On Error Resume Next
    For Each ctl As Control In Control.Controls
      Select Case ctl.GetType
        Case GetType(Infragistics.Win.UltraWinGrid.UltraCombo) : CType(ctl, Infragistics.Win.UltraWinGrid.UltraCombo).Enabled = Enabled
        Case GetType(Infragistics.Win.UltraWinEditors.UltraTextEditor) : CType(ctl, Infragistics.Win.UltraWinEditors.UltraTextEditor).Enabled = Enabled
        Case GetType(Infragistics.Win.UltraWinEditors.UltraComboEditor) : CType(ctl, Infragistics.Win.UltraWinEditors.UltraComboEditor).Enabled = Enabled
        Case GetType(Infragistics.Win.UltraWinEditors.UltraNumericEditor) : CType(ctl, Infragistics.Win.UltraWinEditors.UltraNumericEditor).Enabled = Enabled
        Case GetType(Infragistics.Win.UltraWinEditors.UltraDateTimeEditor) : CType(ctl, Infragistics.Win.UltraWinEditors.UltraDateTimeEditor).Enabled = Enabled
      End Select
      If ChildControls Then SetControlEnabled(ctl, Enabled, ChildControls)
    Next
  End Sub
  ''' <summary>
  ''' Builds a parameterized query for the stored X and Y of one control on one form, for the
  ''' current user and client. It returns Nothing instead of throwing when anything fails, so
  ''' callers must handle a null result.
  ''' </summary>
  Public Shared Function ObjectPosition(_ClsForm As system_config.cls_forms, _Object As Control) As system_config.ObjectPosition
    Dim _result As New system_config.ObjectPosition
    Try
      ' X and Y are aliased as PosX and PosY. The command carries only the SQL and its parameters
      ' and is passed with _result to the shared fill helper.
      Dim _cmd As New SqlClient.SqlCommand("SELECT X AS PosX, Y AS PosY FROM tbl_sys_user_settings_objects WHERE Form = @Form AND Object = @Object AND Art = @Art AND IDUser = @IDUser AND IDMandant = @IDMandant")
      _cmd.Parameters.AddWithValue("@Form", _ClsForm.formname)
      _cmd.Parameters.AddWithValue("@Object", _Object.Name)
      ' The fixed Art value "Position" matches the rows that gpf_Object_Position_Size_Save writes
      ' when it is called with _Art "Position".
      _cmd.Parameters.AddWithValue("@Art", "Position")
      _cmd.Parameters.AddWithValue("@IDUser", system_config.pcls_credentials.id_user)
      _cmd.Parameters.AddWithValue("@IDMandant", system_config.pcls_credentials.id_client)
      variables.cls_database_global.pus_fill_class(_result, _cmd)

      Return _result
    Catch ex As Exception
      Return Nothing
    End Try
  End Function
#End Region

#Region "Position Object"
  ''' <summary>
  ''' Loads a stored X/Y pair for one form object, kind (_Art), user and client. It counts matching
  ''' rows first and reads X and Y with two more scalar queries only when the count is exactly 1.
  ''' Zero rows, several rows or any exception give a fixed pair: (-1, -1) for "Position" and (300,
  ''' 150) for "Size". Any other _Art leaves both fields at 0. The caller's connection is opened if
  ''' needed and always closed in Finally, even if it arrived open.
  ''' </summary>
  Public Shared Function gpf_Object_Position_Size_Load(_Connection As SqlClient.SqlConnection, _Form As String, _Object As String, _Art As String, _ID_User As Guid, _ID_Mandant As Guid) As Position
    Try
      '''''''''''''''''' Verbindung bereitstellen
      conn = _Connection
      cmd.Connection = conn
      ' Opening only when the connection is not open lets the caller pass it in either state.
      If conn.State <> ConnectionState.Open Then conn.Open()

      '''''''''''''''''' Anzahl der Einträge ermitteln
      cmd.Parameters.Clear()
      ' Counting first means X and Y are only read when the key matches exactly one row.
      cmd.CommandText = "SELECT Count(*) AS Anzahl FROM tbl_sys_user_settings_objects WHERE Form = @Form AND Object = @Object AND Art = @Art AND IDUser = @IDUser AND IDMandant = @IDMandant"
      cmd.Parameters.Add("@Form", SqlDbType.NVarChar).Value = _Form
      cmd.Parameters.Add("@Object", SqlDbType.NVarChar).Value = _Object
      cmd.Parameters.Add("@Art", SqlDbType.NVarChar).Value = _Art
      cmd.Parameters.Add("@IDUser", SqlDbType.UniqueIdentifier).Value = _ID_User
      cmd.Parameters.Add("@IDMandant", SqlDbType.UniqueIdentifier).Value = _ID_Mandant
      ' ExecuteScalar returns an Object, which is implicitly converted on assignment to the
      ' Integer.
      Dim _Anzahl As Integer = cmd.ExecuteScalar
      ' Exactly one row is the state that gpf_Object_Position_Size_Save leaves, because it deletes
      ' before it inserts.
      If _Anzahl = 1 Then
        '''''''''''''''''' Position ermitteln.
        cmd.CommandText = "SELECT X FROM tbl_sys_user_settings_objects WHERE Form = @Form AND Object = @Object AND Art = @Art AND IDUser = @IDUser AND IDMandant = @IDMandant"
        ' The function name serves as the return variable. Its fields are set one at a time, and
        ' the struct is returned at End Function. A NULL in X or Y cannot convert to Integer, so
        ' it throws and the Catch replaces both values with the fallback pair.
        Gpf_Object_Position_Size_Load.x = cmd.ExecuteScalar
        cmd.CommandText = "SELECT Y FROM tbl_sys_user_settings_objects WHERE Form = @Form AND Object = @Object AND Art = @Art AND IDUser = @IDUser AND IDMandant = @IDMandant"
        Gpf_Object_Position_Size_Load.y = cmd.ExecuteScalar
      Else
        If _Art = "Position" Then
          Gpf_Object_Position_Size_Load.x = -1
          Gpf_Object_Position_Size_Load.y = -1
        ElseIf _Art = "Size" Then
          Gpf_Object_Position_Size_Load.x = 300
          Gpf_Object_Position_Size_Load.y = 150
        End If
      End If

      ' Clearing the parameters keeps the shared command from carrying this key into the next
      ' method that uses it.
      cmd.Parameters.Clear()

    Catch ex As Exception
      ' Same fallback as the no-row branch, so a database error looks to the caller exactly like a
      ' missing entry.
      If _Art = "Position" Then
        Gpf_Object_Position_Size_Load.x = -1
        Gpf_Object_Position_Size_Load.y = -1
      ElseIf _Art = "Size" Then
        Gpf_Object_Position_Size_Load.x = 300
        Gpf_Object_Position_Size_Load.y = 150
      End If
    Finally
      ' conn points to the caller's connection object, so that object is closed here too.
      If conn.State <> ConnectionState.Closed Then conn.Close()
    End Try
  End Function
  Public Shared Function gpf_Object_Position_Size_Load(_Connection As SqlClient.SqlConnection, _Form As String, _Object As String, _Art As String, _ID_User As Integer, _ID_Mandant As Integer) As Position
    Try
      '''''''''''''''''' Verbindung bereitstellen
      conn = _Connection
      cmd.Connection = conn
      If conn.State <> ConnectionState.Open Then conn.Open()

      '''''''''''''''''' Anzahl der Einträge ermitteln
      cmd.Parameters.Clear()
      cmd.CommandText = "SELECT Count(*) AS Anzahl FROM tbl_sys_user_settings_objects WHERE Form = @Form AND Object = @Object AND Art = @Art AND IDUser = @IDUser AND IDMandant = @IDMandant"
      cmd.Parameters.Add("@Form", SqlDbType.NVarChar).Value = _Form
      cmd.Parameters.Add("@Object", SqlDbType.NVarChar).Value = _Object
      cmd.Parameters.Add("@Art", SqlDbType.NVarChar).Value = _Art
      cmd.Parameters.Add("@IDUser", SqlDbType.Int).Value = _ID_User
      cmd.Parameters.Add("@IDMandant", SqlDbType.Int).Value = _ID_Mandant
      Dim _Anzahl As Integer = cmd.ExecuteScalar
      If _Anzahl = 1 Then
        '''''''''''''''''' Position ermitteln.
        cmd.CommandText = "SELECT X FROM tbl_sys_user_settings_objects WHERE Form = @Form AND Object = @Object AND Art = @Art AND IDUser = @IDUser AND IDMandant = @IDMandant"
        Gpf_Object_Position_Size_Load.x = cmd.ExecuteScalar
        cmd.CommandText = "SELECT Y FROM tbl_sys_user_settings_objects WHERE Form = @Form AND Object = @Object AND Art = @Art AND IDUser = @IDUser AND IDMandant = @IDMandant"
        Gpf_Object_Position_Size_Load.y = cmd.ExecuteScalar
      Else
        If _Art = "Position" Then
          Gpf_Object_Position_Size_Load.x = -1
          Gpf_Object_Position_Size_Load.y = -1
        ElseIf _Art = "Size" Then
          Gpf_Object_Position_Size_Load.x = 300
          Gpf_Object_Position_Size_Load.y = 150
        End If
      End If

      cmd.Parameters.Clear()

    Catch ex As Exception
      If _Art = "Position" Then
        Gpf_Object_Position_Size_Load.x = -1
        Gpf_Object_Position_Size_Load.y = -1
      ElseIf _Art = "Size" Then
        Gpf_Object_Position_Size_Load.x = 300
        Gpf_Object_Position_Size_Load.y = 150
      End If
    Finally
      If conn.State <> ConnectionState.Closed Then conn.Close()
    End Try
  End Function
  ''' <summary>
  ''' Stores X and Y for one form object and kind. It deletes the existing rows for the same Form,
  ''' Object, Art, user and client, then inserts one new row. Delete-then-insert leaves a single row
  ''' per key, which is what the loader's exactly-one check expects. Errors come back in the pst_IGT
  ''' result.
  ''' </summary>
  Public Shared Function gpf_Object_Position_Size_Save(_Connection As SqlClient.SqlConnection, _Form As String, _Object As String, _Art As String, _ValueX As Integer, _ValueY As Integer, _ID_User As Guid, _ID_Mandant As Guid) As pst_IGT
    gpf_Object_Position_Size_Save.status = True
    gpf_Object_Position_Size_Save.fehler = False
    gpf_Object_Position_Size_Save.wert = Nothing
    Try
      '''''''''''''''''' Verbindung bereitstellen
      conn = _Connection
      cmd.Connection = conn
      If conn.State <> ConnectionState.Open Then conn.Open()

      '''''''''''''''''' Eintrag in die Datenbank schreiben
      '''''''''''''''''''' Alten Eintrag löschen (unabhängig von dem Ergebnis beim laden)
      cmd.Parameters.Clear()
      ' The delete runs whether or not a row exists; when nothing matches it affects zero rows.
      cmd.CommandText = "DELETE FROM tbl_sys_user_settings_objects WHERE Form = @Form AND Object = @Object AND Art = @Art AND IDUser = @IDUser AND IDMandant = @IDMandant"
      cmd.Parameters.Add("@Form", SqlDbType.NVarChar).Value = _Form
      cmd.Parameters.Add("@Object", SqlDbType.NVarChar).Value = _Object
      cmd.Parameters.Add("@Art", SqlDbType.NVarChar).Value = _Art
      cmd.Parameters.Add("@IDUser", SqlDbType.UniqueIdentifier).Value = _ID_User
      cmd.Parameters.Add("@IDMandant", SqlDbType.UniqueIdentifier).Value = _ID_Mandant
      cmd.ExecuteNonQuery()

      '''''''''''''''''''' Neuen Eintrag schreiben
      cmd.CommandText = "INSERT INTO tbl_sys_user_settings_objects (Form, Object, Art, X, Y, IDUser, IDMandant) VALUES (@Form, @Object, @Art, @ValueX, @ValueY, @IDUser, @IDMandant)"
      ' The five key parameters from the DELETE stay in the collection, so the INSERT only adds
      ' the two value parameters.
      cmd.Parameters.Add("@ValueX", SqlDbType.Int).Value = _ValueX
      cmd.Parameters.Add("@ValueY", SqlDbType.Int).Value = _ValueY
      ' If this INSERT fails, the DELETE has already removed the earlier row. A later load then
      ' returns the fallback pair, and the Catch puts the message into wert.
      cmd.ExecuteNonQuery()

      cmd.Parameters.Clear()
    Catch ex As Exception
      gpf_Object_Position_Size_Save.status = False
      gpf_Object_Position_Size_Save.fehler = True
      ' wert receives only the exception's message text, not the exception object.
      gpf_Object_Position_Size_Save.wert = ex.Message
    Finally
      If conn.State <> ConnectionState.Closed Then conn.Close()
    End Try
  End Function
  ''' <summary>
  ''' Integer-key overload of the save above. It has the same delete-then-insert steps, with user
  ''' and client bound as SQL int.
  ''' </summary>
  Public Shared Function gpf_Object_Position_Size_Save(_Connection As SqlClient.SqlConnection, _Form As String, _Object As String, _Art As String, _ValueX As Integer, _ValueY As Integer, _ID_User As Integer, _ID_Mandant As Integer) As pst_IGT
    gpf_Object_Position_Size_Save.status = True
    gpf_Object_Position_Size_Save.fehler = False
    gpf_Object_Position_Size_Save.wert = Nothing
    Try
      '''''''''''''''''' Verbindung bereitstellen
      conn = _Connection
      cmd.Connection = conn
      If conn.State <> ConnectionState.Open Then conn.Open()

      '''''''''''''''''' Eintrag in die Datenbank schreiben
      '''''''''''''''''''' Alten Eintrag löschen (unabhängig von dem Ergebnis beim laden)
      cmd.Parameters.Clear()
      cmd.CommandText = "DELETE FROM tbl_sys_user_settings_objects WHERE Form = @Form AND Object = @Object AND Art = @Art AND IDUser = @IDUser AND IDMandant = @IDMandant"
      cmd.Parameters.Add("@Form", SqlDbType.NVarChar).Value = _Form
      cmd.Parameters.Add("@Object", SqlDbType.NVarChar).Value = _Object
      cmd.Parameters.Add("@Art", SqlDbType.NVarChar).Value = _Art
      cmd.Parameters.Add("@IDUser", SqlDbType.Int).Value = _ID_User
      cmd.Parameters.Add("@IDMandant", SqlDbType.Int).Value = _ID_Mandant
      cmd.ExecuteNonQuery()

      '''''''''''''''''''' Neuen Eintrag schreiben
      cmd.CommandText = "INSERT INTO tbl_sys_user_settings_objects (Form, Object, Art, X, Y, IDUser, IDMandant) VALUES (@Form, @Object, @Art, @ValueX, @ValueY, @IDUser, @IDMandant)"
      cmd.Parameters.Add("@ValueX", SqlDbType.Int).Value = _ValueX
      cmd.Parameters.Add("@ValueY", SqlDbType.Int).Value = _ValueY
      cmd.ExecuteNonQuery()

      cmd.Parameters.Clear()
    Catch ex As Exception
      gpf_Object_Position_Size_Save.status = False
      gpf_Object_Position_Size_Save.fehler = True
      gpf_Object_Position_Size_Save.wert = ex.Message
    Finally
      If conn.State <> ConnectionState.Closed Then conn.Close()
    End Try
  End Function

#End Region

#Region "Language"
  ''' <summary>
  ''' Reads field/description pairs for the control key "UltraWinTree" in the given language, over a
  ''' new connection built from the global connection string. Each pair is written into the
  ''' customizer the caller passes in. Unlike the grid message loaders, one rejected pair ends the
  ''' loop and the exception is rethrown.
  ''' </summary>
  Public Shared Sub puss_ultraganttview_language(ByRef rc As Infragistics.Shared.ResourceCustomizer, Optional _language As String = "Deutsch")
    Try
      Using _conn As New SqlClient.SqlConnection(variables.cls_database_global.conn_str)
        _conn.Open()
        Using _cmd As New SqlClient.SqlCommand("SELECT field, description FROM tbl_sys_controls_language WHERE control = @Param1 AND language = @Param2", _conn)
          _cmd.Parameters.AddWithValue("@Param1", "UltraWinTree")
          _cmd.Parameters.AddWithValue("@Param2", _language)
          Using _reader As SqlClient.SqlDataReader = _cmd.ExecuteReader()
            Do While _reader.Read()
              ' Reader values arrive as Object and are implicitly converted to the customizer's
              ' string parameters.
              rc.SetCustomizedString(_reader("field"), _reader("description"))
            Loop
          End Using
        End Using
      End Using
    Catch ex As Exception
      Throw ex
    End Try
  End Sub
  ''' <summary>
  ''' Loads translation rows for the named control and language. They are applied to the
  ''' UltraWinGrid resource customizer only when _control is exactly "ultrawingrid", compared
  ''' case-sensitively. For any other control name the rows are read and discarded. A Nothing
  ''' control or language skips all work.
  ''' </summary>
  Public Shared Sub puss_controls_language(_conn_str As String, _control As String, _language As String)
    Try
      If _control IsNot Nothing AndAlso _language IsNot Nothing Then
        Dim rc As Infragistics.Shared.ResourceCustomizer = Infragistics.Win.UltraWinGrid.Resources.Customizer
        Using _conn As New SqlClient.SqlConnection(_conn_str)
          _conn.Open()
          Using _cmd As New SqlClient.SqlCommand("SELECT field, description FROM tbl_sys_controls_language WHERE control = @Param1 AND language = @Param2", _conn)
            _cmd.Parameters.AddWithValue("@Param1", _control)
            _cmd.Parameters.AddWithValue("@Param2", _language)
            Using _reader As SqlClient.SqlDataReader = _cmd.ExecuteReader()
              Do While _reader.Read()
                ' This test sits inside the loop, so it runs for every row, but its result never
                ' changes within one call.
                If _control = "ultrawingrid" Then
                  rc.SetCustomizedString(_reader("field"), _reader("description"))
                End If
              Loop
            End Using
          End Using
        End Using
      End If
    Catch ex As Exception
      Throw ex
    End Try
  End Sub
  ''' <summary>
  ''' Sets grid column captions on an open form. For each tbl_sys_inscriptions row of the form and
  ''' language whose control is "ultrawingrid", it finds the control named in "name" anywhere on
  ''' that form. It then takes band "band2" and column "name2" and sets the header caption to
  ''' "text2". _form is both the SQL filter and the name looked up in Application.OpenForms, so the
  ''' form must be open under that name.
  ''' </summary>
  Public Shared Sub puss_control_label_language(_conn_str As String, _form As String, _language As String)
    Try
      Using _conn As New SqlClient.SqlConnection(_conn_str)
        _conn.Open()
        Using _cmd As New SqlClient.SqlCommand("SELECT control, name, band2, name2, text2 FROM tbl_sys_inscriptions WHERE form = @Param1 AND language = @Param2", _conn)
          _cmd.Parameters.AddWithValue("@Param1", _form)
          _cmd.Parameters.AddWithValue("@Param2", _language)
          Using _reader As SqlClient.SqlDataReader = _cmd.ExecuteReader()
            Do While _reader.Read()
              If _reader("control").ToString = "ultrawingrid" Then
                ' Controls.Find with searchAllChildren True also searches nested containers, and
                ' index 0 takes the first match. A missing form, control, band or column throws,
                ' which ends the whole loop and is rethrown. Rows for other control types are
                ' skipped.
                CType(Application.OpenForms(_form).Controls.Find(_reader("name").ToString, True)(0), Infragistics.Win.UltraWinGrid.UltraGrid).DisplayLayout.Bands(CInt(_reader("band2"))).Columns(_reader("name2").ToString).Header.Caption = _reader("text2").ToString
              End If
            Loop
          End Using
        End Using
      End Using
    Catch ex As Exception
      Throw ex
    End Try
  End Sub

  ''' <summary>
  ''' Sets captions on one grid from tbl_sys_inscriptions rows for a language. Generic rows whose
  ''' form and name are 'default' are combined with rows for the given form and grid name. Rows are
  ''' applied in ascending "sorting" order, so when several rows target the same band and column,
  ''' the last one wins.
  ''' </summary>
  Public Shared Sub puss_ultragrid_label_language(_conn_str As String, _grid As Infragistics.Win.UltraWinGrid.UltraGrid, Optional _language As String = "Deutsch", Optional _form As String = Nothing, Optional _name As String = Nothing)
    '  Gridcolumn überschreiben
    '  _grid    : >Verweis auf den zubearbeitenden Grid
    '  _language: Deutsch (Führungsbuchstabe groß)

    Try
      ' Passing Nothing explicitly for the optional parameter also falls back to "Deutsch".
      If _language Is Nothing Then _language = "Deutsch"
      Using _conn As New SqlClient.SqlConnection(_conn_str)
        _conn.Open()
        Dim _where As String = Nothing
        _where = "SELECT control, name, band2, name2, text2 FROM tbl_sys_inscriptions WHERE (language = @language)"
        ' Example: with _form "frmOrders" and _name Nothing, the query becomes WHERE (language =
        ' @language) AND (form = 'default' OR form = @form) AND (name = 'default'). Only rows
        ' named 'default' for either form are read.
        If _form IsNot Nothing Then
          _where &= " AND (form = 'default' OR form = @form)"
        Else
          _where &= " AND (form = 'default')"
        End If
        If _name IsNot Nothing Then
          _where &= " AND (name = 'default' OR name = @name)"
        Else
          _where &= " AND (name = 'default')"
        End If
        _where &= " ORDER BY sorting"
        Using _cmd As New SqlClient.SqlCommand(_where, _conn)
          _cmd.Parameters.AddWithValue("@language", _language)
          ' Each optional parameter is added only when its placeholder was added to the SQL above.
          If _form IsNot Nothing Then _cmd.Parameters.AddWithValue("@form", _form)
          If _name IsNot Nothing Then _cmd.Parameters.AddWithValue("@name", _name)
          Using _reader As SqlClient.SqlDataReader = _cmd.ExecuteReader
            Do While _reader.Read
              Try
                ' A row naming a band index or column the grid does not have throws. The inner
                ' Catch skips only that row, so one outdated entry does not stop the rest.
                _grid.DisplayLayout.Bands(CInt(_reader("band2"))).Columns(_reader("name2").ToString).Header.Caption = _reader("text2").ToString
              Catch ex As Exception
              End Try
            Loop
          End Using
        End Using
      End Using
    Catch ex As Exception
      Throw ex
    End Try
  End Sub
#End Region

#Region "ultragrid"
  ''' <summary>
  ''' Can rename one named column and set its chooser exclusion, then hides technical columns of the
  ''' chosen band by caption pattern. The rename runs first, so the pattern test sees the new
  ''' caption: renaming "ID_Kunde" to "Kunde" keeps the column visible. Because of On Error Resume
  ''' Next, a missing band or column does not raise an error to the caller.
  ''' </summary>
  Public Shared Sub puss_ultragrid_field_hide(_grid As Infragistics.Win.UltraWinGrid.UltraGrid _
                                              , Optional _default_hide As Boolean = True _
                                              , Optional _default_exclude As Boolean = True _
                                              , Optional _field As String = Nothing _
                                              , Optional _field_caption As String = Nothing _
                                              , Optional _field_exclude As Boolean = True _
                                              , Optional _band As Integer = 0 _
                                              , Optional _hide_x_field As Boolean = True)
    On Error Resume Next
    If _field IsNot Nothing Then
      _grid.DisplayLayout.Bands(_band).Columns(_field).Header.Caption = _field_caption
      ' _field_exclude picks whether the named column appears in the chooser; this step does not
      ' hide that column.
      _grid.DisplayLayout.Bands(_band).Columns(_field).ExcludeFromColumnChooser = If(_field_exclude, Win.UltraWinGrid.ExcludeFromColumnChooser.True, Win.UltraWinGrid.ExcludeFromColumnChooser.False)
    End If
    ' With _default_hide False, only the optional rename above has any effect.
    If _default_hide Then
      Dim columnEnum As Global.Infragistics.Win.UltraWinGrid.ColumnEnumerator = _grid.DisplayLayout.Bands(_band).Columns.GetEnumerator
      Do While columnEnum.MoveNext() = True
        Dim column As Win.UltraWinGrid.UltraGridColumn = columnEnum.Current
        ' Uses the same caption patterns as cls_ultrawingrid.pus_format except "X_". That prefix
        ' is tested separately so _hide_x_field can keep such columns visible. Example: "X_Total"
        ' is hidden only when _hide_x_field is True, while "XID_Order" is always hidden.
        If column.Header.Caption.ToUpper = "ID" Or Strings.Left(column.Header.Caption, 2).ToUpper = "ID" Or Strings.Left(column.Header.Caption, 3).ToUpper = "ID_" _
            Or column.Header.Caption.ToUpper = "GUID" Or Strings.Left(column.Header.Caption, 5).ToUpper = "GUID_" Or column.Header.Caption.ToUpper = "XID" Or Strings.Left(column.Header.Caption, 3).ToUpper = "XID" _
            Or Strings.Left(column.Header.Caption, 4).ToUpper = "XID_" Or column.Header.Caption.ToUpper = "XGUID" Or Strings.Left(column.Header.Caption, 6).ToUpper = "XGUID_" _
            Or Strings.Left(column.Header.Caption, 4).ToUpper = "CLS_" Or Strings.Left(column.Header.Caption, 4).ToUpper = "RTF_" Or Strings.Left(column.Header.Caption, 8).ToUpper = "PASSWORD" Then
          column.Hidden = True
          ' _default_exclude decides whether a hidden column can still be shown again through the
          ' column chooser.
          column.ExcludeFromColumnChooser = If(_default_exclude, Win.UltraWinGrid.ExcludeFromColumnChooser.True, Win.UltraWinGrid.ExcludeFromColumnChooser.False)
        ElseIf Strings.Left(column.Header.Caption, 2).ToUpper = "X_" Then
          If _hide_x_field Then
            column.Hidden = True
            column.ExcludeFromColumnChooser = If(_default_exclude, Win.UltraWinGrid.ExcludeFromColumnChooser.True, Win.UltraWinGrid.ExcludeFromColumnChooser.False)
          End If
        End If
      Loop
    End If
  End Sub
  ''' <summary>
  ''' Loads a saved layout into a grid from tbl_sys_user_settings_masks, over its own connection
  ''' built from _conn_str. The key is form, object name, _value, user and client. The user's own
  ''' row is used when exactly one exists. When none exists, it tries a row for the same client
  ''' stored under the fixed IDUser literal in the query. If several rows match at either step,
  ''' nothing is loaded and the grid keeps its current layout. Errors are rethrown.
  ''' </summary>
  Public Shared Sub puss_ultragrid_load(_conn_str As String, _form As String, _grid As Infragistics.Win.UltraWinGrid.UltraGrid, _value As Integer, _user As Guid, _client As Guid, Optional _alternate_gridname As String = Nothing)
    Try
      Using _conn As New SqlClient.SqlConnection(_conn_str)
        _conn.Open()
        Dim _layout_avaiable As Integer = 0
        ' The shared command is bound to this method's connection. The Using disposes that
        ' connection at the end, and cmd keeps referring to it until the next method rebinds it.
        cmd.Connection = _conn
        cmd.Parameters.Clear()
        cmd.CommandText = "SELECT Count(*) AS Number FROM tbl_sys_user_settings_masks WHERE Form = @Form AND Object = @Object AND Value = @Value AND IDUser = @IDUser AND IDMandant = @IDMandant"
        cmd.Parameters.Add("@Form", SqlDbType.NVarChar).Value = _form
        ' The Object key is the grid's Name unless an alternate name is given, so the stored
        ' layout can be keyed independently of the control name.
        If _alternate_gridname = Nothing Then
          cmd.Parameters.Add("@Object", SqlDbType.NVarChar).Value = CType(_grid, Control).Name.ToString
        Else
          cmd.Parameters.Add("@Object", SqlDbType.NVarChar).Value = _alternate_gridname
        End If
        cmd.Parameters.Add("@Value", SqlDbType.Int).Value = _value
        cmd.Parameters.Add("@IDUser", SqlDbType.UniqueIdentifier).Value = _user
        cmd.Parameters.Add("@IDMandant", SqlDbType.UniqueIdentifier).Value = _client
        ' The count is compared with 1 and 0 explicitly, so a count of 2 or more falls through
        ' both branches.
        _layout_avaiable = cmd.ExecuteScalar
        If _layout_avaiable = 1 Then
          cmd.CommandText = "SELECT Description FROM tbl_sys_user_settings_masks WHERE Form = @Form AND Object = @Object AND Value = @Value AND IDUser = @IDUser AND IDMandant = @IDMandant"
          ' The stored XML text is encoded as UTF-8 bytes because LoadFromXml reads from a stream.
          ' puss_ultragrid_save decodes the SaveAsXml output as UTF-8, so both directions use the
          ' same encoding. PropertyCategories.All restores every category that was saved.
          Dim _byteArray As Byte() = System.Text.Encoding.UTF8.GetBytes(cmd.ExecuteScalar)
          Dim _memoryStream As New System.IO.MemoryStream(_byteArray, 0, _byteArray.Length)
          _grid.DisplayLayout.LoadFromXml(_memoryStream, Win.UltraWinGrid.PropertyCategories.All)
        ElseIf _layout_avaiable = 0 Then
          ' The five key parameters stay bound. Only the IDUser condition changes to the literal
          ' in the SQL, so @IDUser is bound but not used by this query.
          cmd.CommandText = "SELECT Count(*) AS Number FROM tbl_sys_user_settings_masks WHERE Form = @Form AND Object = @Object AND Value = @Value AND IDUser = '00000000-0000-0000-0000-000000000000' AND IDMandant = @IDMandant"
          _layout_avaiable = 0
          _layout_avaiable = cmd.ExecuteScalar
          If _layout_avaiable = 1 Then
            cmd.CommandText = "SELECT Description FROM tbl_sys_user_settings_masks WHERE Form = @Form AND Object = @Object AND Value = @Value AND IDUser = '00000000-0000-0000-0000-000000000000' AND IDMandant = @IDMandant"
            Dim _byteArray As Byte() = System.Text.Encoding.UTF8.GetBytes(cmd.ExecuteScalar)
            Dim _memoryStream As New System.IO.MemoryStream(_byteArray, 0, _byteArray.Length)
            _grid.DisplayLayout.LoadFromXml(_memoryStream, Win.UltraWinGrid.PropertyCategories.All)
          End If
        End If
        cmd.Parameters.Clear()
      End Using
    Catch ex As Exception
      Throw ex
    End Try
  End Sub
  ''' <summary>
  ''' Replaces the stored layout for the grid key. It deletes the row for form, object, _value, user
  ''' and client, and when _save_grid is True it inserts the layout serialized by SaveAsXml as XML.
  ''' With _save_grid False the method only deletes, so the next puss_ultragrid_load moves on to its
  ''' second lookup.
  ''' </summary>
  Public Shared Sub puss_ultragrid_save(_conn_str As String, _form As String, _grid As Infragistics.Win.UltraWinGrid.UltraGrid, _value As Integer, _filter As Boolean, _save_grid As Boolean, _user As Guid, _client As Guid, Optional _alternate_gridname As String = Nothing)
    Try
      Using _conn As New SqlClient.SqlConnection(_conn_str)
        cmd.Connection = _conn
        _conn.Open()
        cmd.Parameters.Clear()
        cmd.CommandText = "DELETE FROM tbl_sys_user_settings_masks WHERE Form = @Form AND Object = @Object AND IDUser = @IDUser AND IDMandant = @IDMandant AND Value = @Value"
        If _alternate_gridname = Nothing Then
          cmd.Parameters.Add("@Object", SqlDbType.NVarChar).Value = CType(_grid, Control).Name.ToString
        Else
          cmd.Parameters.Add("@Object", SqlDbType.NVarChar).Value = _alternate_gridname
        End If
        cmd.Parameters.Add("@Form", SqlDbType.NVarChar).Value = _form
        cmd.Parameters.Add("@Value", SqlDbType.Int).Value = _value
        cmd.Parameters.Add("@IDUser", SqlDbType.UniqueIdentifier).Value = _user
        cmd.Parameters.Add("@IDMandant", SqlDbType.UniqueIdentifier).Value = _client
        cmd.ExecuteNonQuery()
        If _save_grid Then
          ' With _filter False, the filters on the live grid's band 0 are cleared before
          ' serializing. The saved layout then holds no filter conditions, and the filters also
          ' disappear from the grid on screen.
          If Not _filter Then _grid.DisplayLayout.Bands(0).ColumnFilters.ClearAllFilters()
          Dim _memoryStream As New System.IO.MemoryStream
          _grid.DisplayLayout.SaveAsXml(_memoryStream, Win.UltraWinGrid.PropertyCategories.All)
          ' The XML bytes are decoded as UTF-8 into a string for the SqlDbType.Xml parameter, and
          ' puss_ultragrid_load encodes it back the same way.
          Dim _layout As String = Text.Encoding.UTF8.GetString(_memoryStream.ToArray())
          _memoryStream.Close()
          cmd.CommandText = "INSERT INTO tbl_sys_user_settings_masks (IDUser, IDMandant, Form, Object, Value, Description) VALUES (@IDUser, @IDMandant, @Form, @Object, @Value, @Layout)"
          ' The five parameters bound for the DELETE are still present and are reused by the
          ' INSERT.
          cmd.Parameters.Add("@Layout", SqlDbType.Xml).Value = _layout
          cmd.ExecuteNonQuery()
        End If

        cmd.Parameters.Clear()
      End Using
    Catch ex As Exception
      Throw ex
    End Try
  End Sub
  ''' <summary>
  ''' Standard setup for search grids: it applies the style preset and default formatting, hides
  ''' technical columns, then sets captions for the user's language. Hiding must run before captions
  ''' are set, because the hide patterns test captions and the new captions may not carry the
  ''' prefixes. The pst_IGT result of the format call is discarded.
  ''' </summary>
  Public Shared Sub SearchGrid(grid As Infragistics.Win.UltraWinGrid.UltraGrid)
    gpf_UltraGrid_Format(grid, _ApplyPresetFromXml:=True)
    puss_ultragrid_field_hide(grid)
    puss_ultragrid_label_language(variables.cls_database_global.conn_str, grid, system_config.pcls_credentials.language)
  End Sub

  ''' <summary>
  ''' Variant of puss_ultragrid_load that uses the caller's connection and the shared command. It
  ''' has the same lookup order: the user's row first, then the row under the fixed IDUser literal.
  ''' Failures are reported in pst_IGT instead of being thrown. Zero or several matches at both
  ''' steps leave the grid unchanged, with status still True.
  ''' </summary>
  Public Shared Function gpf_UltraGrid_Laden(_Connection As SqlClient.SqlConnection, _Form As String, _Gridname As Infragistics.Win.UltraWinGrid.UltraGrid, _Value As Integer, _ID_User As Guid, _ID_Mandant As Guid, Optional ByVal _AbweichenderGridname As String = Nothing) As pst_IGT
    gpf_UltraGrid_Laden.status = True
    gpf_UltraGrid_Laden.fehler = False
    gpf_UltraGrid_Laden.wert = Nothing

    Try
      Dim _layoutvorhanden As Integer = 0
      '''''''''''''''''' Verbindung bereitstellen
      conn = _Connection
      cmd.Connection = conn
      If conn.State <> ConnectionState.Open Then conn.Open()

      '''''''''''''''''' Wenn Userabhängiger Datensatz vorhanden ist, laden, sonst Standarddatensatz laden.
      '''''''''''''''''''' Grid mit eigenem Layout aufbauen
      cmd.Parameters.Clear()
      cmd.CommandText = "SELECT Count(*) AS Number FROM tbl_sys_user_settings_masks WHERE Form = @Form AND Object = @Object AND Value = @Value AND IDUser = @IDUser AND IDMandant = @IDMandant"
      cmd.Parameters.Add("@Form", SqlDbType.NVarChar).Value = _Form
      If _AbweichenderGridname = Nothing Then
        cmd.Parameters.Add("@Object", SqlDbType.NVarChar).Value = CType(_Gridname, Control).Name.ToString
      Else
        cmd.Parameters.Add("@Object", SqlDbType.NVarChar).Value = _AbweichenderGridname
      End If
      cmd.Parameters.Add("@Value", SqlDbType.Int).Value = _Value
      cmd.Parameters.Add("@IDUser", SqlDbType.UniqueIdentifier).Value = _ID_User
      cmd.Parameters.Add("@IDMandant", SqlDbType.UniqueIdentifier).Value = _ID_Mandant
      _layoutvorhanden = cmd.ExecuteScalar
      If _layoutvorhanden = 1 Then
        cmd.CommandText = "SELECT Description FROM tbl_sys_user_settings_masks WHERE Form = @Form AND Object = @Object AND Value = @Value AND IDUser = @IDUser AND IDMandant = @IDMandant"
        Dim _byteArray As Byte() = System.Text.Encoding.UTF8.GetBytes(cmd.ExecuteScalar)
        Dim _memoryStream As New System.IO.MemoryStream(_byteArray, 0, _byteArray.Length)
        _Gridname.DisplayLayout.LoadFromXml(_memoryStream, Win.UltraWinGrid.PropertyCategories.All)
      ElseIf _layoutvorhanden = 0 Then
        '''''''''''''''''' Grid gemäß Userconfig aufbauen.
        cmd.CommandText = "SELECT Count(*) AS Number FROM tbl_sys_user_settings_masks WHERE Form = @Form AND Object = @Object AND Value = @Value AND IDUser = '00000000-0000-0000-0000-000000000000' AND IDMandant = @IDMandant"
        _layoutvorhanden = 0
        _layoutvorhanden = cmd.ExecuteScalar
        If _layoutvorhanden = 1 Then
          cmd.CommandText = "SELECT Description FROM tbl_sys_user_settings_masks WHERE Form = @Form AND Object = @Object AND Value = @Value AND IDUser = '00000000-0000-0000-0000-000000000000' AND IDMandant = @IDMandant"
          Dim _byteArray As Byte() = System.Text.Encoding.UTF8.GetBytes(cmd.ExecuteScalar)
          Dim _memoryStream As New System.IO.MemoryStream(_byteArray, 0, _byteArray.Length)
          _Gridname.DisplayLayout.LoadFromXml(_memoryStream, Win.UltraWinGrid.PropertyCategories.All)
        End If
      End If

      cmd.Parameters.Clear()
    Catch ex As Exception
      gpf_UltraGrid_Laden.status = False
      gpf_UltraGrid_Laden.fehler = True
      gpf_UltraGrid_Laden.wert = ex.Message
    Finally
      If conn.State <> ConnectionState.Closed Then conn.Close()
    End Try
  End Function
  ''' <summary>
  ''' Integer-key overload. It uses a local command instead of the shared one, and its second lookup
  ''' matches rows whose IDUser IS NULL rather than a fixed value.
  ''' </summary>
  Public Shared Function gpf_UltraGrid_Laden(_Connection As SqlClient.SqlConnection, _Form As String, _Gridname As Infragistics.Win.UltraWinGrid.UltraGrid, _Value As Integer, _ID_User As Integer, _ID_Mandant As Integer, Optional ByVal _AbweichenderGridname As String = Nothing) As pst_IGT
    gpf_UltraGrid_Laden.status = True
    gpf_UltraGrid_Laden.fehler = False
    gpf_UltraGrid_Laden.wert = Nothing
    ' This new connection object is replaced by _Connection at the start of the Try. Because _conn
    ' is local, the shared conn field is not touched here.
    Dim _conn As New SqlClient.SqlConnection
    Dim _layoutvorhanden As Integer = 0
    Dim _cmd As New SqlClient.SqlCommand

    Try
      '''''''''''''''''' Verbindung bereitstellen
      _conn = _Connection
      _cmd.Connection = _conn
      If _conn.State <> ConnectionState.Open Then _conn.Open()

      '''''''''''''''''' Wenn Userabhängiger Datensatz vorhanden ist, laden, sonst Standarddatensatz laden.
      '''''''''''''''''''' Grid mit eigenem Layout aufbauen
      _cmd.Parameters.Clear()
      _cmd.CommandText = "SELECT Count(*) AS Number FROM tbl_sys_user_settings_masks WHERE Form = @Form AND Object = @Object AND Value = @Value AND IDUser = @IDUser AND IDMandant = @IDMandant"
      _cmd.Parameters.Add("@Form", SqlDbType.NVarChar).Value = _Form

      If _AbweichenderGridname = Nothing Then
        _cmd.Parameters.Add("@Object", SqlDbType.NVarChar).Value = CType(_Gridname, Control).Name.ToString
      Else
        _cmd.Parameters.Add("@Object", SqlDbType.NVarChar).Value = _AbweichenderGridname
      End If
      _cmd.Parameters.Add("@Value", SqlDbType.Int).Value = _Value
      _cmd.Parameters.Add("@IDUser", SqlDbType.Int).Value = _ID_User
      _cmd.Parameters.Add("@IDMandant", SqlDbType.Int).Value = _ID_Mandant

      _layoutvorhanden = _cmd.ExecuteScalar
      If _layoutvorhanden = 1 Then
        _cmd.CommandText = "SELECT Description FROM tbl_sys_user_settings_masks WHERE Form = @Form AND Object = @Object AND Value = @Value AND IDUser = @IDUser AND IDMandant = @IDMandant"
        Dim _byteArray As Byte() = System.Text.Encoding.UTF8.GetBytes(_cmd.ExecuteScalar)
        Dim _memoryStream As New System.IO.MemoryStream(_byteArray, 0, _byteArray.Length)
        _Gridname.DisplayLayout.LoadFromXml(_memoryStream, Win.UltraWinGrid.PropertyCategories.All)
      ElseIf _layoutvorhanden = 0 Then
        '''''''''''''''''' Grid gemäß Userconfig aufbauen.
        _cmd.CommandText = "SELECT Count(*) AS Number FROM tbl_sys_user_settings_masks WHERE Form = @Form AND Object = @Object AND Value = @Value AND IDUser IS NULL AND IDMandant = @IDMandant"
        _layoutvorhanden = 0
        _layoutvorhanden = _cmd.ExecuteScalar
        If _layoutvorhanden = 1 Then
          _cmd.CommandText = "SELECT Description FROM tbl_sys_user_settings_masks WHERE Form = @Form AND Object = @Object AND Value = @Value AND IDUser IS NULL AND IDMandant = @IDMandant"
          Dim _byteArray As Byte() = System.Text.Encoding.UTF8.GetBytes(_cmd.ExecuteScalar)
          Dim _memoryStream As New System.IO.MemoryStream(_byteArray, 0, _byteArray.Length)
          _Gridname.DisplayLayout.LoadFromXml(_memoryStream, Win.UltraWinGrid.PropertyCategories.All)
        End If
      End If

      _cmd.Parameters.Clear()
    Catch ex As Exception
      gpf_UltraGrid_Laden.status = False
      gpf_UltraGrid_Laden.fehler = True
      gpf_UltraGrid_Laden.wert = ex.Message
    Finally
      If _conn IsNot Nothing AndAlso _conn.State <> ConnectionState.Closed Then _conn.Close()
    End Try
  End Function
  ''' <summary>
  ''' Saves a layout over the caller's connection and reports the result in pst_IGT. The
  ''' delete-then-optional-insert steps and the filter clearing match puss_ultragrid_save. The
  ''' delete also runs when _SaveGrid is False, which removes the user's layout so that the next
  ''' gpf_UltraGrid_Laden moves on to its second lookup.
  ''' </summary>
  Public Shared Function gpf_UltraGrid_Speichern(_Connection As SqlClient.SqlConnection, _Form As String, _Gridname As Infragistics.Win.UltraWinGrid.UltraGrid, _Value As Integer, _Filter As Boolean _
                                      , _SaveGrid As Boolean, _ID_User As Guid, _ID_Mandant As Guid, Optional ByVal _AbweichenderGridname As String = Nothing) As pst_IGT
    gpf_UltraGrid_Speichern.status = True
    gpf_UltraGrid_Speichern.fehler = False
    gpf_UltraGrid_Speichern.wert = Nothing
    Try
      '''''''''''''''''' Verbindung bereitstellen
      conn = _Connection
      cmd.Connection = conn
      If conn.State <> ConnectionState.Open Then conn.Open()

      '''''''''''''''''' Eintrag in die Datenbank schreiben
      '''''''''''''''''''' Alten Eintrag löschen (unabhängig von dem Ergebnis beim laden)
      cmd.Parameters.Clear()
      cmd.CommandText = "DELETE FROM tbl_sys_user_settings_masks WHERE Form = @Form AND Object = @Object AND IDUser = @IDUser AND IDMandant = @IDMandant AND Value = @Value"
      If _AbweichenderGridname = Nothing Then
        cmd.Parameters.Add("@Object", SqlDbType.NVarChar).Value = CType(_Gridname, Control).Name.ToString
      Else
        cmd.Parameters.Add("@Object", SqlDbType.NVarChar).Value = _AbweichenderGridname
      End If
      cmd.Parameters.Add("@Form", SqlDbType.NVarChar).Value = _Form
      cmd.Parameters.Add("@Value", SqlDbType.Int).Value = _Value
      cmd.Parameters.Add("@IDUser", SqlDbType.UniqueIdentifier).Value = _ID_User
      cmd.Parameters.Add("@IDMandant", SqlDbType.UniqueIdentifier).Value = _ID_Mandant
      cmd.ExecuteNonQuery()

      '''''''''''''''''''' Neuen Eintrag schreiben
      If _SaveGrid Then
        ' Clearing band 0 filters here changes the live grid as well as the saved XML.
        If Not _Filter Then _Gridname.DisplayLayout.Bands(0).ColumnFilters.ClearAllFilters()
        Dim _memoryStream As New System.IO.MemoryStream
        _Gridname.DisplayLayout.SaveAsXml(_memoryStream, Win.UltraWinGrid.PropertyCategories.All)
        Dim _layout As String = Text.Encoding.UTF8.GetString(_memoryStream.ToArray())
        _memoryStream.Close()
        cmd.CommandText = "INSERT INTO tbl_sys_user_settings_masks (IDUser, IDMandant, Form, Object, Value, Description) VALUES (@IDUser, @IDMandant, @Form, @Object, @Value, @Layout)"
        cmd.Parameters.Add("@Layout", SqlDbType.Xml).Value = _layout
        cmd.ExecuteNonQuery()
      End If

      cmd.Parameters.Clear()
      ' status was already True from the start; only the Catch sets it to False.
      gpf_UltraGrid_Speichern.status = True
    Catch ex As Exception
      gpf_UltraGrid_Speichern.status = False
      gpf_UltraGrid_Speichern.fehler = True
      gpf_UltraGrid_Speichern.wert = ex.Message
    Finally
      If conn.State <> ConnectionState.Closed Then conn.Close()
    End Try
  End Function
  ''' <summary>
  ''' Integer-key overload of the save above, with user and client bound as SQL int.
  ''' </summary>
  Public Shared Function gpf_UltraGrid_Speichern(_Connection As SqlClient.SqlConnection, _Form As String, _Gridname As Infragistics.Win.UltraWinGrid.UltraGrid, _Value As Integer, _Filter As Boolean _
                                      , _SaveGrid As Boolean, _ID_User As Integer, _ID_Mandant As Integer, Optional ByVal _AbweichenderGridname As String = Nothing) As pst_IGT
    gpf_UltraGrid_Speichern.status = True
    gpf_UltraGrid_Speichern.fehler = False
    gpf_UltraGrid_Speichern.wert = Nothing
    Try
      '''''''''''''''''' Verbindung bereitstellen
      conn = _Connection
      cmd.Connection = conn
      If conn.State <> ConnectionState.Open Then conn.Open()

      '''''''''''''''''' Eintrag in die Datenbank schreiben
      '''''''''''''''''''' Alten Eintrag löschen (unabhängig von dem Ergebnis beim laden)
      cmd.Parameters.Clear()
      cmd.CommandText = "DELETE FROM tbl_sys_user_settings_masks WHERE Form = @Form AND Object = @Object AND IDUser = @IDUser AND IDMandant = @IDMandant AND Value = @Value"
      If _AbweichenderGridname = Nothing Then
        cmd.Parameters.Add("@Object", SqlDbType.NVarChar).Value = CType(_Gridname, Control).Name.ToString
      Else
        cmd.Parameters.Add("@Object", SqlDbType.NVarChar).Value = _AbweichenderGridname
      End If
      cmd.Parameters.Add("@Form", SqlDbType.NVarChar).Value = _Form
      cmd.Parameters.Add("@Value", SqlDbType.Int).Value = _Value
      cmd.Parameters.Add("@IDUser", SqlDbType.Int).Value = _ID_User
      cmd.Parameters.Add("@IDMandant", SqlDbType.Int).Value = _ID_Mandant
      cmd.ExecuteNonQuery()

      '''''''''''''''''''' Neuen Eintrag schreiben
      If _SaveGrid Then
        If Not _Filter Then _Gridname.DisplayLayout.Bands(0).ColumnFilters.ClearAllFilters()
        Dim _memoryStream As New System.IO.MemoryStream
        _Gridname.DisplayLayout.SaveAsXml(_memoryStream, Win.UltraWinGrid.PropertyCategories.All)
        Dim _layout As String = Text.Encoding.UTF8.GetString(_memoryStream.ToArray())
        _memoryStream.Close()
        cmd.CommandText = "INSERT INTO tbl_sys_user_settings_masks (IDUser, IDMandant, Form, Object, Value, Description) VALUES (@IDUser, @IDMandant, @Form, @Object, @Value, @Layout)"
        cmd.Parameters.Add("@Layout", SqlDbType.Xml).Value = _layout
        cmd.ExecuteNonQuery()
      End If

      cmd.Parameters.Clear()
      gpf_UltraGrid_Speichern.status = True
    Catch ex As Exception
      gpf_UltraGrid_Speichern.status = False
      gpf_UltraGrid_Speichern.fehler = True
      gpf_UltraGrid_Speichern.wert = ex.Message
    Finally
      If conn.State <> ConnectionState.Closed Then conn.Close()
    End Try
  End Function
  ''' <summary>
  ''' Sets only the text color of the active row, for all bands through the layout Override. Despite
  ''' its name, _Caption is the color value.
  ''' </summary>
  Public Shared Function gsf_UltraGrid_ForeColor(_Gridname As Infragistics.Win.UltraWinGrid.UltraGrid, _Caption As Color) As pst_IGT
    gsf_UltraGrid_ForeColor.status = True
    gsf_UltraGrid_ForeColor.fehler = False
    gsf_UltraGrid_ForeColor.wert = Nothing
    Try
      _Gridname.DisplayLayout.Override.ActiveRowAppearance.ForeColor = _Caption
    Catch ex As Exception
      gsf_UltraGrid_ForeColor.status = False
      gsf_UltraGrid_ForeColor.fehler = True
      gsf_UltraGrid_ForeColor.wert = ex.Message
    End Try
  End Function
  ''' <summary>
  ''' Applies a .NET format string to one column and right-aligns it. The default "C" is the
  ''' standard currency format, shown with the current culture's symbol and separators. A missing
  ''' band or column goes to the Catch and sets status False.
  ''' </summary>
  Public Shared Function gpf_UltraGrid_Money(_Gridname As Infragistics.Win.UltraWinGrid.UltraGrid, _Feld As String, Optional _Bandnummer As Integer = 0, Optional _Format As String = "C") As pst_IGT
    gpf_UltraGrid_Money.status = True
    gpf_UltraGrid_Money.fehler = False
    gpf_UltraGrid_Money.wert = Nothing
    Try
      _Gridname.DisplayLayout.Bands(_Bandnummer).Columns(_Feld).Format = _Format
      _Gridname.DisplayLayout.Bands(_Bandnummer).Columns(_Feld).CellAppearance.TextHAlign = Win.HAlign.Right
    Catch ex As Exception
      gpf_UltraGrid_Money.status = False
      gpf_UltraGrid_Money.fehler = True
      gpf_UltraGrid_Money.wert = ex.Message
    End Try
  End Function
  ''' <summary>
  ''' Picks a numeric custom format from the number of decimals and a thousands-separator flag.
  ''' Example: _Stellen 2 with _Tausender True gives "#,##0.00", so 1234.5 shows as 1,234.50 with
  ''' the culture's separators. _Tausender False gives "#0.00" and 1234.50. Only 0 to 4 decimals set
  ''' a format; any other value keeps the existing format but still right-aligns the column.
  ''' </summary>
  Public Shared Function gpf_UltraGrid_Zahl(_Gridname As Infragistics.Win.UltraWinGrid.UltraGrid, _Feld As String, Optional _Bandnummer As Integer = 0, Optional _Stellen As Integer = 2, Optional _Tausender As Boolean = True) As pst_IGT
    gpf_UltraGrid_Zahl.status = True
    gpf_UltraGrid_Zahl.fehler = False
    gpf_UltraGrid_Zahl.wert = Nothing
    Try
      ' The two If lines in each branch exclude each other, so one format is written for each
      ' recognized _Stellen.
      If _Stellen = 0 Then
        If _Tausender Then _Gridname.DisplayLayout.Bands(_Bandnummer).Columns(_Feld).Format = "#,##0"
        If Not _Tausender Then _Gridname.DisplayLayout.Bands(_Bandnummer).Columns(_Feld).Format = "#0"
      ElseIf _Stellen = 1 Then
        If _Tausender Then _Gridname.DisplayLayout.Bands(_Bandnummer).Columns(_Feld).Format = "#,##0.0"
        If Not _Tausender Then _Gridname.DisplayLayout.Bands(_Bandnummer).Columns(_Feld).Format = "#0.0"
      ElseIf _Stellen = 2 Then
        If _Tausender Then _Gridname.DisplayLayout.Bands(_Bandnummer).Columns(_Feld).Format = "#,##0.00"
        If Not _Tausender Then _Gridname.DisplayLayout.Bands(_Bandnummer).Columns(_Feld).Format = "#0.00"
      ElseIf _Stellen = 3 Then
        If _Tausender Then _Gridname.DisplayLayout.Bands(_Bandnummer).Columns(_Feld).Format = "#,##0.000"
        If Not _Tausender Then _Gridname.DisplayLayout.Bands(_Bandnummer).Columns(_Feld).Format = "#0.000"
      ElseIf _Stellen = 4 Then
        If _Tausender Then _Gridname.DisplayLayout.Bands(_Bandnummer).Columns(_Feld).Format = "#,##0.0000"
        If Not _Tausender Then _Gridname.DisplayLayout.Bands(_Bandnummer).Columns(_Feld).Format = "#0.0000"
      End If
      _Gridname.DisplayLayout.Bands(_Bandnummer).Columns(_Feld).CellAppearance.TextHAlign = Win.HAlign.Right
    Catch ex As Exception
      gpf_UltraGrid_Zahl.status = False
      gpf_UltraGrid_Zahl.fehler = True
      gpf_UltraGrid_Zahl.wert = ex.Message
    End Try
  End Function

  ''' <summary>
  ''' Applies the general grid layout in one call and records failures in pst_IGT. It applies the
  ''' optional preset first, then the same overrides as cls_ultrawingrid.prs_Format driven by
  ''' separate flags, then activation and alignment for each band 0 column, and last the default
  ''' filter operator. The defaults give a read-only grid with a filter row, grouping, fixed
  ''' summaries, fixed headers and single row selection.
  ''' </summary>
  Public Shared Function gpf_UltraGrid_Format(_Gridname As Infragistics.Win.UltraWinGrid.UltraGrid _
                                              , Optional _Schreiben As Boolean = False _
                                              , Optional _RowSingleSelect As Boolean = True _
                                              , Optional _Group As Boolean = True _
                                              , Optional _Filter As Boolean = True _
                                              , Optional _Sum As Boolean = True _
                                              , Optional _FixedHeader As Boolean = True _
                                              , Optional _CellActivation As Win.UltraWinGrid.Activation = Win.UltraWinGrid.Activation.AllowEdit _
                                              , Optional _FilterOperator As Win.UltraWinGrid.FilterOperatorDefaultValue = Win.UltraWinGrid.FilterOperatorDefaultValue.Default _
                                              , Optional _ApplyPresetFromXml As Boolean = False _
                                              , Optional _ApplyPath As String = Nothing) As pst_IGT
    gpf_UltraGrid_Format.status = True
    gpf_UltraGrid_Format.fehler = False
    gpf_UltraGrid_Format.wert = Nothing
    Try
      ''''''''''''''''' Generelle Einstellungen
      If _ApplyPresetFromXml Then
        If _ApplyPath = Nothing Then
          If system_config.pcls_client Is Nothing OrElse system_config.pcls_client.style_path Is Nothing OrElse system_config.pcls_client.style_name Is Nothing Then
            _Gridname.ApplyPresetFromXml(IO.Path.Combine(System.AppDomain.CurrentDomain.BaseDirectory, "ixledor GridStandard.xml"), True)
          Else
            _Gridname.ApplyPresetFromXml(IO.Path.Combine(system_config.pcls_client.style_path, system_config.pcls_client.style_name), True)
          End If
        Else
          _Gridname.ApplyPresetFromXml(_ApplyPath, True)
        End If
      End If

      ' With _Schreiben False, a click selects the whole row and there is no add-new row. With
      ' True, a click selects the cell and an add-new row is offered. Deleting stays disabled in
      ' both cases.
      If Not _Schreiben Then
        _Gridname.DisplayLayout.Override.CellClickAction = Win.UltraWinGrid.CellClickAction.RowSelect
        _Gridname.DisplayLayout.Override.AllowAddNew = Win.UltraWinGrid.AllowAddNew.No
      Else
        _Gridname.DisplayLayout.Override.CellClickAction = Win.UltraWinGrid.CellClickAction.CellSelect
        _Gridname.DisplayLayout.Override.AllowAddNew = Win.UltraWinGrid.AllowAddNew.Yes
      End If
      _Gridname.DisplayLayout.Override.AllowDelete = DefaultableBoolean.False
      _Gridname.DisplayLayout.Override.FilterRowAppearance.BackColor = Color.LightSteelBlue
      _Gridname.DisplayLayout.Override.FilterRowPrompt = ""
      If _Filter Then
        _Gridname.DisplayLayout.Override.FilterRowSpacingAfter = 10
        _Gridname.DisplayLayout.Override.FilterUIType = Win.UltraWinGrid.FilterUIType.FilterRow
      Else
        _Gridname.DisplayLayout.Override.FilterUIType = Win.UltraWinGrid.FilterUIType.Default
      End If
      If _Group Then
        _Gridname.DisplayLayout.ViewStyleBand = Win.UltraWinGrid.ViewStyleBand.OutlookGroupBy
      Else
        _Gridname.DisplayLayout.ViewStyleBand = Win.UltraWinGrid.ViewStyleBand.Horizontal
      End If
      _Gridname.DisplayLayout.Override.RowSelectorHeaderStyle = Infragistics.Win.UltraWinGrid.RowSelectorHeaderStyle.ColumnChooserButton
      _Gridname.DisplayLayout.Override.RowSelectors = DefaultableBoolean.True
      If _Sum Then
        _Gridname.DisplayLayout.Override.AllowRowSummaries = Infragistics.Win.UltraWinGrid.AllowRowSummaries.True
        _Gridname.DisplayLayout.Override.SummaryDisplayArea = Infragistics.Win.UltraWinGrid.SummaryDisplayAreas.BottomFixed
      Else
        _Gridname.DisplayLayout.Override.AllowRowSummaries = Infragistics.Win.UltraWinGrid.AllowRowSummaries.False
        _Gridname.DisplayLayout.Override.SummaryDisplayArea = Infragistics.Win.UltraWinGrid.SummaryDisplayAreas.None
      End If
      _Gridname.DisplayLayout.Override.HeaderClickAction = Win.UltraWinGrid.HeaderClickAction.SortMulti
      _Gridname.DisplayLayout.UseFixedHeaders = _FixedHeader
      ' Single allows one selected row at a time, while Extended allows several.
      If _RowSingleSelect Then
        _Gridname.DisplayLayout.Override.SelectTypeRow = Infragistics.Win.UltraWinGrid.SelectType.Single
      Else
        _Gridname.DisplayLayout.Override.SelectTypeRow = Infragistics.Win.UltraWinGrid.SelectType.Extended
      End If

      ''''''''''''''' Schreibweise bei verschiedenen Datentypen
      '''''''''''''''''' Aktivierbarkeit der Spalte
      Dim columnEnum As Global.Infragistics.Win.UltraWinGrid.ColumnEnumerator = _Gridname.DisplayLayout.Bands(0).Columns.GetEnumerator
      Do While columnEnum.MoveNext() = True
        Dim column As Win.UltraWinGrid.UltraGridColumn = columnEnum.Current
        ' Every band 0 column gets the same CellActivation, which defaults to AllowEdit.
        column.CellActivation = _CellActivation
        '''''''''''' links, rechts, mitte
        If column.DataType Is Type.GetType("System.String") Then
          column.CellAppearance.TextHAlign = Win.HAlign.Left
        ElseIf column.DataType Is Type.GetType("System.Decimal") Or column.DataType Is Type.GetType("System.Int32") Or column.DataType Is Type.GetType("System.Double") Then
          column.CellAppearance.TextHAlign = Win.HAlign.Right
        End If
      Loop

      ' When a specific operator is given, it is set column by column: string columns get it and
      ' all others are reset to Default. Example: passing Contains makes text columns start their
      ' filter with Contains, while numeric columns keep the default operator. Otherwise only the
      ' band-wide Override value is reset, and per-column values stay as they were.
      If _FilterOperator <> Win.UltraWinGrid.FilterOperatorDefaultValue.Default Then
        Dim _columnenum_operator As Global.Infragistics.Win.UltraWinGrid.ColumnEnumerator = _Gridname.DisplayLayout.Bands(0).Columns.GetEnumerator
        Do While _columnenum_operator.MoveNext() = True
          Dim column As Win.UltraWinGrid.UltraGridColumn = _columnenum_operator.Current
          If column.DataType Is Type.GetType("System.String") Then
            column.FilterOperatorDefaultValue = _FilterOperator
          Else
            column.FilterOperatorDefaultValue = Win.UltraWinGrid.FilterOperatorDefaultValue.Default
          End If
        Loop
      Else
        _Gridname.DisplayLayout.Override.FilterOperatorDefaultValue = Win.UltraWinGrid.FilterOperatorDefaultValue.Default
      End If
    Catch ex As Exception
      gpf_UltraGrid_Format.status = False
      gpf_UltraGrid_Format.fehler = True
      gpf_UltraGrid_Format.wert = ex.Message
    End Try
  End Function
  ''' <summary>
  ''' Always hides the column; _Versteckt only decides whether it is also removed from the column
  ''' chooser. With _Versteckt False, the user can show the column again through the chooser. By
  ''' default it targets the column keyed "ID" in band 0, found by key rather than by caption.
  ''' </summary>
  Public Shared Function gpf_UltraGrid_Versteckt(_Gridname As Infragistics.Win.UltraWinGrid.UltraGrid, Optional _Bandnummer As Integer = 0, Optional _Feld As String = "ID", Optional _Versteckt As Boolean = True) As pst_IGT
    gpf_UltraGrid_Versteckt.status = True
    gpf_UltraGrid_Versteckt.fehler = False
    gpf_UltraGrid_Versteckt.wert = Nothing
    Try
      _Gridname.DisplayLayout.Bands(_Bandnummer).Columns(_Feld).Hidden = True
      If _Versteckt Then _Gridname.DisplayLayout.Bands(_Bandnummer).Columns(_Feld).ExcludeFromColumnChooser = Win.UltraWinGrid.ExcludeFromColumnChooser.True
    Catch ex As Exception
      gpf_UltraGrid_Versteckt.status = False
      gpf_UltraGrid_Versteckt.fehler = True
      gpf_UltraGrid_Versteckt.wert = ex.Message
    End Try
  End Function
  ''' <summary>
  ''' Sets a column's header caption by column key. Hiding methods called afterwards test this new
  ''' caption, not the old one.
  ''' </summary>
  Public Shared Function gpf_UltraGrid_Feld_umbenennen(_Gridname As Infragistics.Win.UltraWinGrid.UltraGrid, _Feld As String, _Name As String, Optional _Bandnummer As Integer = 0) As pst_IGT
    gpf_UltraGrid_Feld_umbenennen.status = True
    gpf_UltraGrid_Feld_umbenennen.fehler = False
    gpf_UltraGrid_Feld_umbenennen.wert = Nothing
    Try
      _Gridname.DisplayLayout.Bands(_Bandnummer).Columns(_Feld).Header.Caption = _Name
    Catch ex As Exception
      gpf_UltraGrid_Feld_umbenennen.status = False
      gpf_UltraGrid_Feld_umbenennen.fehler = True
      gpf_UltraGrid_Feld_umbenennen.wert = ex.Message
    End Try
  End Function
  ''' <summary>
  ''' Sets the header text color for all bands through the layout Override.
  ''' </summary>
  Public Shared Function gpf_UltraGrid_Colors(_Gridname As Infragistics.Win.UltraWinGrid.UltraGrid, _Caption As Color) As pst_IGT
    gpf_UltraGrid_Colors.status = True
    gpf_UltraGrid_Colors.fehler = False
    gpf_UltraGrid_Colors.wert = Nothing
    Try
      _Gridname.DisplayLayout.Override.HeaderAppearance.ForeColor = _Caption
    Catch ex As Exception
      gpf_UltraGrid_Colors.status = False
      gpf_UltraGrid_Colors.fehler = True
      gpf_UltraGrid_Colors.wert = ex.Message
    End Try
  End Function

  ''' <summary>
  ''' Loads grid message texts for _Language from tbl_sys_user_settings_language into a DataSet over
  ''' the caller's connection. Each Field/Description pair is then written into UltraWinGrid's
  ''' static resource customizer, which affects every grid in the process. Rejected pairs are
  ''' skipped one at a time. A failed query sets status False with the message in wert.
  ''' </summary>
  Public Shared Function gpf_UltraGrid_Meldungen(_Connection As SqlClient.SqlConnection, Optional _Language As String = "Deutsch") As pst_IGT
    gpf_UltraGrid_Meldungen.status = True
    gpf_UltraGrid_Meldungen.fehler = False
    gpf_UltraGrid_Meldungen.wert = Nothing
    Dim rc As Infragistics.Shared.ResourceCustomizer

    ' The customizer is fetched before the Try, so a failure here is not turned into a pst_IGT
    ' result.
    rc = Infragistics.Win.UltraWinGrid.Resources.Customizer
    Try
      conn = _Connection
      cmd.Connection = conn
      If conn.State <> ConnectionState.Open Then conn.Open()

      Dim ds As New DataSet
      Dim tbstr As DataTable
      Dim row As DataRow
      Dim Quelle As New SqlClient.SqlDataAdapter("SELECT Field, Description FROM tbl_sys_user_settings_language WHERE Language = @Language", conn)
      Quelle.SelectCommand.Parameters.Add("@Language", SqlDbType.NVarChar).Value = _Language
      ' The connection is already open, so the adapter leaves it open after Fill, and the Finally
      ' closes it.
      Quelle.Fill(ds, "Quelle")
      tbstr = ds.Tables("Quelle")
      row = Nothing

      For Each row In tbstr.Rows
        Try
          rc.SetCustomizedString(row.Item("Field"), row.Item("Description"))
        Catch : End Try
      Next
    Catch ex As Exception
      gpf_UltraGrid_Meldungen.status = False
      gpf_UltraGrid_Meldungen.fehler = True
      gpf_UltraGrid_Meldungen.wert = ex.Message
    Finally
      If conn.State <> ConnectionState.Closed Then conn.Close()
    End Try
  End Function
  ''' <summary>
  ''' Hides band 0 columns matching a narrower caption set than puss_ultragrid_field_hide. It
  ''' matches exact "ID", "GUID", "XID" and "XGUID", and the prefixes "ID_", "GUID_", "XID_",
  ''' "XGUID_", "CLS_" and "PASSWORD". There is no two-letter "ID" test, so "IDKunde" stays visible
  ''' while "ID_Kunde" is hidden. "RTF_" and "X_" columns also stay visible. Matching ignores case,
  ''' and errors are ignored.
  ''' </summary>
  Public Shared Sub puss_UltraGrid_ID_ausblenden(Grid As Infragistics.Win.UltraWinGrid.UltraGrid)
    On Error Resume Next
    Dim columnEnum As Global.Infragistics.Win.UltraWinGrid.ColumnEnumerator = Grid.DisplayLayout.Bands(0).Columns.GetEnumerator
    Do While columnEnum.MoveNext() = True
      Dim column As Win.UltraWinGrid.UltraGridColumn = columnEnum.Current
      If column.Header.Caption.ToUpper = "ID" Or Strings.Left(column.Header.Caption, 3).ToUpper = "ID_" _
            Or column.Header.Caption.ToUpper = "GUID" Or Strings.Left(column.Header.Caption, 5).ToUpper = "GUID_" Or column.Header.Caption.ToUpper = "XID" _
            Or Strings.Left(column.Header.Caption, 4).ToUpper = "XID_" Or column.Header.Caption.ToUpper = "XGUID" Or Strings.Left(column.Header.Caption, 6).ToUpper = "XGUID_" _
            Or Strings.Left(column.Header.Caption, 4).ToUpper = "CLS_" Or Strings.Left(column.Header.Caption, 8).ToUpper = "PASSWORD" Then
        column.Hidden = True
        column.ExcludeFromColumnChooser = Win.UltraWinGrid.ExcludeFromColumnChooser.True
      End If
    Loop
  End Sub
#End Region

#Region "ultracombo"
  ''' <summary>
  ''' Loads a layout into an UltraCombo's drop-down grid, keyed by the combo's Name, with no
  ''' alternate-name option. The lookup matches gpf_UltraGrid_Laden except for the second step,
  ''' which matches rows whose IDUser IS NULL for the client instead of a fixed user value.
  ''' </summary>
  Public Shared Function gpf_UltraCombo_Laden(_Connection As SqlClient.SqlConnection, _Form As String, _Comboname As Infragistics.Win.UltraWinGrid.UltraCombo, _Value As Integer, _ID_User As Guid, _ID_Mandant As Guid) As pst_IGT
    gpf_UltraCombo_Laden.status = True
    gpf_UltraCombo_Laden.fehler = False
    gpf_UltraCombo_Laden.wert = Nothing
    Try
      '''''''''''''''''' Verbindung bereitstellen
      conn = _Connection
      cmd.Connection = conn
      If conn.State <> ConnectionState.Open Then conn.Open()

      '''''''''''''''''' Wenn Userabhängiger Datensatz vorhanden ist, laden, sonst Standarddatensatz laden.
      '''''''''''''''''''' Grid mit eigenem Layout aufbauen
      Dim _Layoutvorhanden As Integer = 0
      cmd.Parameters.Clear()
      cmd.CommandText = "SELECT Count(*) AS Number FROM tbl_sys_user_settings_masks WHERE Form = @Form AND Object = @Object AND Value = @Value AND IDUser = @IDUser AND IDMandant = @IDMandant"
      cmd.Parameters.Add("@Form", SqlDbType.NVarChar).Value = _Form
      cmd.Parameters.Add("@Object", SqlDbType.NVarChar).Value = CType(_Comboname, Control).Name.ToString
      cmd.Parameters.Add("@Value", SqlDbType.Int).Value = _Value
      cmd.Parameters.Add("@IDUser", SqlDbType.UniqueIdentifier).Value = _ID_User
      cmd.Parameters.Add("@IDMandant", SqlDbType.UniqueIdentifier).Value = _ID_Mandant
      _Layoutvorhanden = cmd.ExecuteScalar
      If _Layoutvorhanden = 1 Then
        cmd.CommandText = "SELECT Description FROM tbl_sys_user_settings_masks WHERE Form = @Form AND Object = @Object AND Value = @Value AND IDUser = @IDUser AND IDMandant = @IDMandant"
        Dim _byteArray As Byte() = System.Text.Encoding.UTF8.GetBytes(cmd.ExecuteScalar)
        Dim _memoryStream As New System.IO.MemoryStream(_byteArray, 0, _byteArray.Length)
        ' The stored XML is loaded into the combo's DisplayLayout, which controls its drop-down
        ' grid.
        _Comboname.DisplayLayout.LoadFromXml(_memoryStream, Win.UltraWinGrid.PropertyCategories.All)
      ElseIf _Layoutvorhanden = 0 Then
        '''''''''''''''''' Grid gemäß Userconfig aufbauen.
        cmd.CommandText = "SELECT Count(*) AS Number FROM tbl_sys_user_settings_masks WHERE Form = @Form AND Object = @Object AND Value = @Value AND IDUser IS NULL AND IDMandant = @IDMandant"
        _Layoutvorhanden = 0
        _Layoutvorhanden = cmd.ExecuteScalar
        If _Layoutvorhanden = 1 Then
          cmd.CommandText = "SELECT Description FROM tbl_sys_user_settings_masks WHERE Form = @Form AND Object = @Object AND Value = @Value AND IDUser IS NULL AND IDMandant = @IDMandant"
          Dim _byteArray As Byte() = System.Text.Encoding.UTF8.GetBytes(cmd.ExecuteScalar)
          Dim _memoryStream As New System.IO.MemoryStream(_byteArray, 0, _byteArray.Length)
          _Comboname.DisplayLayout.LoadFromXml(_memoryStream, Win.UltraWinGrid.PropertyCategories.All)
        End If
      End If

      cmd.Parameters.Clear()
      gpf_UltraCombo_Laden.status = True
    Catch ex As Exception
      gpf_UltraCombo_Laden.status = False
      gpf_UltraCombo_Laden.fehler = True
      gpf_UltraCombo_Laden.wert = ex.Message
    Finally
      If conn.State <> ConnectionState.Closed Then conn.Close()
    End Try
  End Function
  ''' <summary>
  ''' Integer-key overload with the same queries, binding user and client as SQL int.
  ''' </summary>
  Public Shared Function gpf_UltraCombo_Laden(_Connection As SqlClient.SqlConnection, _Form As String, _Comboname As Infragistics.Win.UltraWinGrid.UltraCombo, _Value As Integer, _ID_User As Integer, _ID_Mandant As Integer) As pst_IGT
    gpf_UltraCombo_Laden.status = True
    gpf_UltraCombo_Laden.fehler = False
    gpf_UltraCombo_Laden.wert = Nothing
    Try
      '''''''''''''''''' Verbindung bereitstellen
      conn = _Connection
      cmd.Connection = conn
      If conn.State <> ConnectionState.Open Then conn.Open()

      '''''''''''''''''' Wenn Userabhängiger Datensatz vorhanden ist, laden, sonst Standarddatensatz laden.
      '''''''''''''''''''' Grid mit eigenem Layout aufbauen
      Dim _Layoutvorhanden As Integer = 0
      cmd.Parameters.Clear()
      cmd.CommandText = "SELECT Count(*) AS Number FROM tbl_sys_user_settings_masks WHERE Form = @Form AND Object = @Object AND Value = @Value AND IDUser = @IDUser AND IDMandant = @IDMandant"
      cmd.Parameters.Add("@Form", SqlDbType.NVarChar).Value = _Form
      cmd.Parameters.Add("@Object", SqlDbType.NVarChar).Value = CType(_Comboname, Control).Name.ToString
      cmd.Parameters.Add("@Value", SqlDbType.Int).Value = _Value
      cmd.Parameters.Add("@IDUser", SqlDbType.Int).Value = _ID_User
      cmd.Parameters.Add("@IDMandant", SqlDbType.Int).Value = _ID_Mandant
      _Layoutvorhanden = cmd.ExecuteScalar
      If _Layoutvorhanden = 1 Then
        cmd.CommandText = "SELECT Description FROM tbl_sys_user_settings_masks WHERE Form = @Form AND Object = @Object AND Value = @Value AND IDUser = @IDUser AND IDMandant = @IDMandant"
        Dim _byteArray As Byte() = System.Text.Encoding.UTF8.GetBytes(cmd.ExecuteScalar)
        Dim _memoryStream As New System.IO.MemoryStream(_byteArray, 0, _byteArray.Length)
        _Comboname.DisplayLayout.LoadFromXml(_memoryStream, Win.UltraWinGrid.PropertyCategories.All)
      ElseIf _Layoutvorhanden = 0 Then
        '''''''''''''''''' Grid gemäß Userconfig aufbauen.
        cmd.CommandText = "SELECT Count(*) AS Number FROM tbl_sys_user_settings_masks WHERE Form = @Form AND Object = @Object AND Value = @Value AND IDUser IS NULL AND IDMandant = @IDMandant"
        _Layoutvorhanden = 0
        _Layoutvorhanden = cmd.ExecuteScalar
        If _Layoutvorhanden = 1 Then
          cmd.CommandText = "SELECT Description FROM tbl_sys_user_settings_masks WHERE Form = @Form AND Object = @Object AND Value = @Value AND IDUser IS NULL AND IDMandant = @IDMandant"
          Dim _byteArray As Byte() = System.Text.Encoding.UTF8.GetBytes(cmd.ExecuteScalar)
          Dim _memoryStream As New System.IO.MemoryStream(_byteArray, 0, _byteArray.Length)
          _Comboname.DisplayLayout.LoadFromXml(_memoryStream, Win.UltraWinGrid.PropertyCategories.All)
        End If
      End If

      cmd.Parameters.Clear()
      gpf_UltraCombo_Laden.status = True
    Catch ex As Exception
      gpf_UltraCombo_Laden.status = False
      gpf_UltraCombo_Laden.fehler = True
      gpf_UltraCombo_Laden.wert = ex.Message
    Finally
      If conn.State <> ConnectionState.Closed Then conn.Close()
    End Try
  End Function
  ''' <summary>
  ''' Saves a combo layout. It deletes the row for the combo key and, when _SaveGrid is True,
  ''' inserts the serialized layout. With _Filter False, the combo's band 0 filters are cleared
  ''' first. The combo's Name is always the Object key.
  ''' </summary>
  Public Shared Function gpf_UltraCombo_Speichern(_Connection As SqlClient.SqlConnection, _Form As String, _Comboname As Infragistics.Win.UltraWinGrid.UltraCombo, _Value As Integer, _Filter As Boolean _
      , _SaveGrid As Boolean, _ID_User As Guid, _ID_Mandant As Guid) As pst_IGT
    gpf_UltraCombo_Speichern.status = True
    gpf_UltraCombo_Speichern.fehler = False
    gpf_UltraCombo_Speichern.wert = Nothing
    Try
      '''''''''''''''''' Verbindung bereitstellen
      conn = _Connection
      cmd.Connection = conn
      If conn.State <> ConnectionState.Open Then conn.Open()

      '''''''''''''''''' Eintrag in die Datenbank schreiben
      '''''''''''''''''''' Alten Eintrag löschen (unabhängig von dem Ergebnis beim laden)
      cmd.Parameters.Clear()
      cmd.CommandText = "DELETE FROM tbl_sys_user_settings_masks WHERE Form = @Form AND Object = @Object AND IDUser = @IDUser AND IDMandant = @IDMandant AND Value = @Value"
      cmd.Parameters.Add("@Object", SqlDbType.NVarChar).Value = CType(_Comboname, Control).Name.ToString
      cmd.Parameters.Add("@Form", SqlDbType.NVarChar).Value = _Form
      cmd.Parameters.Add("@Value", SqlDbType.Int).Value = _Value
      cmd.Parameters.Add("@IDUser", SqlDbType.UniqueIdentifier).Value = _ID_User
      cmd.Parameters.Add("@IDMandant", SqlDbType.UniqueIdentifier).Value = _ID_Mandant
      cmd.ExecuteNonQuery()
      '''''''''''''''''''' Neuen Eintrag schreiben
      If _SaveGrid Then
        If Not _Filter Then _Comboname.DisplayLayout.Bands(0).ColumnFilters.ClearAllFilters()
        Dim _memoryStream As New System.IO.MemoryStream
        _Comboname.DisplayLayout.SaveAsXml(_memoryStream, Win.UltraWinGrid.PropertyCategories.All)
        Dim _layout As String = Text.Encoding.UTF8.GetString(_memoryStream.ToArray())
        _memoryStream.Close()
        cmd.CommandText = "INSERT INTO tbl_sys_user_settings_masks (IDUser, IDMandant, Form, Object, Value, Description) VALUES (@IDUser, @IDMandant, @Form, @Object, @Value, @Layout)"
        cmd.Parameters.Add("@Layout", SqlDbType.Xml).Value = _layout
        cmd.ExecuteNonQuery()
      End If

      cmd.Parameters.Clear()
    Catch ex As Exception
      gpf_UltraCombo_Speichern.status = False
      gpf_UltraCombo_Speichern.fehler = True
      gpf_UltraCombo_Speichern.wert = ex.Message
    Finally
      If conn.State <> ConnectionState.Closed Then conn.Close()
    End Try
  End Function
  ''' <summary>
  ''' Integer-key overload of the combo save, with user and client bound as SQL int.
  ''' </summary>
  Public Shared Function gpf_UltraCombo_Speichern(_Connection As SqlClient.SqlConnection, _Form As String, _Comboname As Infragistics.Win.UltraWinGrid.UltraCombo, _Value As Integer, _Filter As Boolean _
      , _SaveGrid As Boolean, _ID_User As Integer, _ID_Mandant As Integer) As pst_IGT
    gpf_UltraCombo_Speichern.status = True
    gpf_UltraCombo_Speichern.fehler = False
    gpf_UltraCombo_Speichern.wert = Nothing
    Try
      '''''''''''''''''' Verbindung bereitstellen
      conn = _Connection
      cmd.Connection = conn
      If conn.State <> ConnectionState.Open Then conn.Open()

      '''''''''''''''''' Eintrag in die Datenbank schreiben
      '''''''''''''''''''' Alten Eintrag löschen (unabhängig von dem Ergebnis beim laden)
      cmd.Parameters.Clear()
      cmd.CommandText = "DELETE FROM tbl_sys_user_settings_masks WHERE Form = @Form AND Object = @Object AND IDUser = @IDUser AND IDMandant = @IDMandant AND Value = @Value"
      cmd.Parameters.Add("@Object", SqlDbType.NVarChar).Value = CType(_Comboname, Control).Name.ToString
      cmd.Parameters.Add("@Form", SqlDbType.NVarChar).Value = _Form
      cmd.Parameters.Add("@Value", SqlDbType.Int).Value = _Value
      cmd.Parameters.Add("@IDUser", SqlDbType.Int).Value = _ID_User
      cmd.Parameters.Add("@IDMandant", SqlDbType.Int).Value = _ID_Mandant
      cmd.ExecuteNonQuery()
      '''''''''''''''''''' Neuen Eintrag schreiben
      If _SaveGrid Then
        If Not _Filter Then _Comboname.DisplayLayout.Bands(0).ColumnFilters.ClearAllFilters()
        Dim _memoryStream As New System.IO.MemoryStream
        _Comboname.DisplayLayout.SaveAsXml(_memoryStream, Win.UltraWinGrid.PropertyCategories.All)
        Dim _layout As String = Text.Encoding.UTF8.GetString(_memoryStream.ToArray())
        _memoryStream.Close()
        cmd.CommandText = "INSERT INTO tbl_sys_user_settings_masks (IDUser, IDMandant, Form, Object, Value, Description) VALUES (@IDUser, @IDMandant, @Form, @Object, @Value, @Layout)"
        cmd.Parameters.Add("@Layout", SqlDbType.Xml).Value = _layout
        cmd.ExecuteNonQuery()
      End If

      cmd.Parameters.Clear()
    Catch ex As Exception
      gpf_UltraCombo_Speichern.status = False
      gpf_UltraCombo_Speichern.fehler = True
      gpf_UltraCombo_Speichern.wert = ex.Message
    Finally
      If conn.State <> ConnectionState.Closed Then conn.Close()
    End Try
  End Function
  ''' <summary>
  ''' Hides combo columns whose caption is exactly "ID" or starts with "ID_". The comparison is
  ''' case-sensitive, so "Id" or "id_x" stay visible. The result is set before On Error Resume Next
  ''' and never changed, so status stays True even when the loop fails.
  ''' </summary>
  Public Shared Function gpf_UltraCombo_ID_ausblenden(Combo As Infragistics.Win.UltraWinGrid.UltraCombo) As pst_IGT
    gpf_UltraCombo_ID_ausblenden.status = True
    gpf_UltraCombo_ID_ausblenden.fehler = False
    gpf_UltraCombo_ID_ausblenden.wert = Nothing
    On Error Resume Next
    Dim colEnumeratorCol As Global.Infragistics.Win.UltraWinGrid.ColumnEnumerator = Combo.DisplayLayout.Bands(0).Columns.GetEnumerator()
    Do While colEnumeratorCol.MoveNext()
      Dim col As Win.UltraWinGrid.UltraGridColumn = colEnumeratorCol.Current
      If col.Header.Caption = "ID" Or Strings.Left(col.Header.Caption, 3) = "ID_" Then
        col.Hidden = True
        col.ExcludeFromColumnChooser = Win.UltraWinGrid.ExcludeFromColumnChooser.True
      End If
    Loop
  End Function
#End Region
#Region "ultrawinEditors"
  ''' <summary>
  ''' Adds the twelve months as data values 1 to 12 with German display names, and sets the
  ''' drop-down to show all twelve items. Items are added to whatever the editor already holds;
  ''' nothing is cleared first, so a second call lists each month twice. Errors are ignored.
  ''' </summary>
  Public Shared Sub puss_uce_fill_month(ByRef _uce As Infragistics.Win.UltraWinEditors.UltraComboEditor)
    Try
      Dim _vli As Infragistics.Win.ValueListItemsCollection = _uce.Items

      ' The first argument is the item's data value and the second its display text, so Value
      ' reads 1 to 12 rather than the name.
      _vli.Add(1, "Januar")
      _vli.Add(2, "Februar")
      _vli.Add(3, "März")
      _vli.Add(4, "April")
      _vli.Add(5, "Mai")
      _vli.Add(6, "Juni")
      _vli.Add(7, "Juli")
      _vli.Add(8, "August")
      _vli.Add(9, "September")
      _vli.Add(10, "Oktober")
      _vli.Add(11, "November")
      _vli.Add(12, "Dezember")

      _uce.MaxDropDownItems = 12

    Catch ex As Exception
    End Try
  End Sub
  ''' <summary>
  ''' Same fill, then sets the editor's Value to _selected_month. A value of 0 leaves the editor's
  ''' value unchanged.
  ''' </summary>
  Public Shared Sub puss_uce_fill_month(ByRef _uce As Infragistics.Win.UltraWinEditors.UltraComboEditor, _selected_month As Integer)
    Try
      Dim _vli As Infragistics.Win.ValueListItemsCollection = _uce.Items

      _vli.Add(1, "Januar")
      _vli.Add(2, "Februar")
      _vli.Add(3, "März")
      _vli.Add(4, "April")
      _vli.Add(5, "Mai")
      _vli.Add(6, "Juni")
      _vli.Add(7, "Juli")
      _vli.Add(8, "August")
      _vli.Add(9, "September")
      _vli.Add(10, "Oktober")
      _vli.Add(11, "November")
      _vli.Add(12, "Dezember")

      _uce.MaxDropDownItems = 12

      If _selected_month <> 0 Then
        _uce.Value = _selected_month
      End If
    Catch ex As Exception

    End Try
  End Sub
  ''' <summary>
  ''' Date variant: any date other than Date's default value selects its month number. The default
  ''' value, which is what Nothing means for a Date, selects nothing.
  ''' </summary>
  Public Shared Sub puss_uce_fill_month(ByRef _uce As Infragistics.Win.UltraWinEditors.UltraComboEditor, _selected_month As Date)
    Try
      Dim _vli As Infragistics.Win.ValueListItemsCollection = _uce.Items

      _vli.Add(1, "Januar")
      _vli.Add(2, "Februar")
      _vli.Add(3, "März")
      _vli.Add(4, "April")
      _vli.Add(5, "Mai")
      _vli.Add(6, "Juni")
      _vli.Add(7, "Juli")
      _vli.Add(8, "August")
      _vli.Add(9, "September")
      _vli.Add(10, "Oktober")
      _vli.Add(11, "November")
      _vli.Add(12, "Dezember")

      _uce.MaxDropDownItems = 12

      If _selected_month <> Nothing Then
        _uce.Value = Month(_selected_month)
      End If
    Catch ex As Exception

    End Try
  End Sub
  ''' <summary>
  ''' Calls the Integer overload for each editor in the list, so every editor gets the same twelve
  ''' items and the same selection.
  ''' </summary>
  Public Shared Sub puss_uce_fill_month(ByRef _lst_uce As List(Of Infragistics.Win.UltraWinEditors.UltraComboEditor), Optional _selected_month As Integer = 0)
    Try
      For Each _uce In _lst_uce
        puss_uce_fill_month(_uce, _selected_month)
      Next
    Catch ex As Exception

    End Try
  End Sub
  ''' <summary>
  ''' Fills each editor in the list with the year range. The call puts the selected year second,
  ''' which matches the Integer overload that takes _selected_year before the range bounds. This
  ''' list overload itself takes the range first and the selected year last.
  ''' </summary>
  Public Shared Sub puss_uce_fill_year(ByRef _lst_uce As List(Of Infragistics.Win.UltraWinEditors.UltraComboEditor), Optional _years_before As Integer = 5, Optional _years_after As Integer = 5, Optional _selected_year As Integer = 0)
    Try
      For Each _uce In _lst_uce
        puss_uce_fill_year(_uce, _selected_year, _years_before, _years_after)
      Next
    Catch ex As Exception

    End Try
  End Sub
  ''' <summary>
  ''' Adds consecutive years from the current year minus _years_before up to the current year plus
  ''' _years_after, both ends included. With the defaults and current year Y that gives 11 items,
  ''' Y-5 through Y+5. If the start comes out larger than the end, the loop adds nothing. Items are
  ''' appended, and no value is selected.
  ''' </summary>
  Public Shared Sub puss_uce_fill_year(ByRef _uce As Infragistics.Win.UltraWinEditors.UltraComboEditor, Optional _years_before As Integer = 5, Optional _years_after As Integer = 5)
    Try
      Dim _year_before As Integer = Year(Now) - _years_before
      Dim _year_after As Integer = Year(Now) + _years_after
      For i = _year_before To _year_after
        _uce.Items.Add(i)
      Next
    Catch ex As Exception

    End Try
  End Sub
  ''' <summary>
  ''' Same fill, then sets Value to _selected_year when it is not 0. That value lines up with an
  ''' item when it lies inside the generated range.
  ''' </summary>
  Public Shared Sub puss_uce_fill_year(ByRef _uce As Infragistics.Win.UltraWinEditors.UltraComboEditor, Optional _selected_year As Integer = 0, Optional _years_before As Integer = 5, Optional _years_after As Integer = 5)
    Try
      Dim _year_before As Integer = Year(Now) - _years_before
      Dim _year_after As Integer = Year(Now) + _years_after
      For i = _year_before To _year_after
        _uce.Items.Add(i)
      Next
      If _selected_year <> 0 Then
        _uce.Value = _selected_year
      End If
    Catch ex As Exception

    End Try
  End Sub
  ''' <summary>
  ''' Date variant: a date other than Date's default value selects its year. The default value
  ''' leaves the selection unchanged.
  ''' </summary>
  Public Shared Sub puss_uce_fill_year(ByRef _uce As Infragistics.Win.UltraWinEditors.UltraComboEditor, Optional ByVal _selected_year As Date = Nothing, Optional _years_before As Integer = 5, Optional _years_after As Integer = 5)
    Try
      Dim _year_before As Integer = Year(Now) - _years_before
      Dim _year_after As Integer = Year(Now) + _years_after
      For i = _year_before To _year_after
        _uce.Items.Add(i)
      Next
      If _selected_year <> Nothing Then
        _uce.Value = Year(_selected_year)
      End If
    Catch ex As Exception

    End Try
  End Sub
#End Region

End Class
