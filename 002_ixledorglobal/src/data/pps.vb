' Holds in-memory records for production-planning master data (machinery groups, machines,
' operation groups and machine-to-group links) plus a contract view, each bound to one table or
' query through its default_table constant. In the first four classes every setter hands the
' backing field, the new value and the property name to the inherited prs_Property_Changed. The
' Boolean constructor sets the isNew and isChanged flags, and puf_save only writes when one of
' them is True. Loading, saving and deleting all go through the shared cls_database_global
' helpers, with an item/value list carrying the key column and value. Fill and delete errors
' appear as message boxes, while puf_save swallows them.
Namespace data
''' <summary>
''' Acts only as a container for the nested record classes and declares no members of its own.
''' </summary>
Public Class pps
    ''' <summary>
    ''' Machinery group record; the class-level pattern here (flag-setting constructor, id-keyed
    ''' fill, confirm-or-not delete, tri-state save) repeats in the following classes with small
    ''' differences.
    ''' </summary>
    Public Class machinery_group
        Inherits database.cls_functions

        ''' <summary>
        ''' Every fill, save and delete call in this class passes this table name, so a renamed
        ''' table only needs changing here.
        ''' </summary>
        Public Const default_table = "tbl_md_machinery_group"
        Private _id As Guid
        Private _id_client As Guid
        Private _id_location As Guid
        ''' <summary>
        ''' Nullable, so a group with no operation group holds Nothing rather than Guid.Empty,
        ''' unlike id_client and id_location, which are plain Guids.
        ''' </summary>
        Private _id_operation_group As Guid?
        Private _name As String
        Private _comment As String


        Public Property id As Guid
            Get
                Return _id
            End Get
            Set(value As Guid)
                ' The setter never assigns _id itself, so the field only takes the new value if
                ' prs_Property_Changed writes it back; the same holds for every setter in the four
                ' editable classes.
                prs_Property_Changed(_id, value, NameOf(id))
            End Set
        End Property
        Public Property id_client As Guid
            Get
                Return _id_client
            End Get
            Set(value As Guid)
                prs_Property_Changed(_id_client, value, NameOf(id_client))
            End Set
        End Property
        Public Property id_location As Guid
            Get
                Return _id_location
            End Get
            Set(value As Guid)
                prs_Property_Changed(_id_location, value, NameOf(id_location))
            End Set
        End Property
        Public Property id_operation_group As Guid?
            Get
                Return _id_operation_group
            End Get
            Set(value As Guid?)
                prs_Property_Changed(_id_operation_group, value, NameOf(id_operation_group))
            End Set
        End Property
        Public Property name As String
            Get
                Return _name
            End Get
            Set(value As String)
                prs_Property_Changed(_name, value, NameOf(name))
            End Set
        End Property
        Public Property comment As String
            Get
                Return _comment
            End Get
            Set(value As String)
                prs_Property_Changed(_comment, value, NameOf(comment))
            End Set
        End Property

        ''' <summary>
        ''' Leaves every field at its type default and does not touch isNew or isChanged, so those
        ''' flags keep whatever the base class starts them at.
        ''' </summary>
        Public Sub New()

        End Sub
        ''' <summary>
        ''' Always gives the record a fresh Guid, even when _new is False. If such a record is later
        ''' filled, pus_fill overwrites it only if the database helper sets the id property.
        ''' </summary>
        Public Sub New(ByVal _new As Boolean)
            id = Guid.NewGuid
            id_client = Guid.Empty
            id_location = Guid.Empty

            ' The flags are assigned after the property setters have run, so whatever those
            ' setters did to isChanged is overridden here: New(True) is dirty and unsaved,
            ' New(False) is clean.
            If _new Then
                isNew = True
                isChanged = True
            Else
                isNew = False
                isChanged = False
            End If
        End Sub
        ''' <summary>
        ''' MemberwiseClone makes a shallow copy that keeps the same id and the same flag values,
        ''' and Shadows hides rather than overrides any base Clone, so a call through a base-typed
        ''' reference does not reach this method.
        ''' </summary>
        Public Shadows Function Clone() As machinery_group
            Return MemberwiseClone()
        End Function

        ''' <summary>
        ''' Passes Me so the helper writes the loaded columns into this instance. On any exception
        ''' the message text is shown and swallowed, and the caller gets no return value or flag to
        ''' detect failure.
        ''' </summary>
        Public Sub pus_fill(ByVal _id As Guid)
            Try
                Dim lst_param As New List(Of database.cls_item_value)
                ' The item name must match the key column of default_table, because it is the only
                ' filter passed to pus_fill_class.
                lst_param.Add(New database.cls_item_value With {.item = "id", .value = _id})
                [global].variables.cls_database_global.pus_fill_class(Me, default_table, Nothing, lst_param, Nothing, Nothing)

            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try
        End Sub
        ''' <summary>
        ''' Shared, so it is called without an instance. It passes no filter list, so nothing here
        ''' narrows the rows beyond what pus_fill_class applies itself; _lst_clear defaults to True
        ''' and is forwarded unchanged.
        ''' </summary>
        Public Shared Sub pus_fill_list(ByRef _lst As List(Of machinery_group), Optional _lst_clear As Boolean = True)
            Try
                [global].variables.cls_database_global.pus_fill_class(_lst, machinery_group.default_table, Nothing, Nothing, Nothing, Nothing, _lst_clear)

            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try
        End Sub
        ''' <summary>
        ''' With _demand False no dialog appears and dr_result stays Yes, so the record is deleted
        ''' silently. With _demand True, only the Yes button deletes; No and Cancel both do nothing.
        ''' </summary>
        Public Sub pus_delete(_demand As Boolean, Optional ByVal _id As Guid = Nothing)
            Try
                Dim dr_result = DialogResult.Yes
                If _demand Then dr_result = MessageBox.Show("Möchten Sie den Datensatz löschen?", "Löschen", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
                If dr_result = DialogResult.Yes Then
                    Dim lst_param As New List(Of database.cls_item_value)
                    ' For a Guid, Nothing means Guid.Empty, so an omitted _id and an explicit
                    ' Guid.Empty both fall back to Me.id; the empty Guid itself can never be
                    ' targeted through _id.
                    If _id = Nothing Then
                        lst_param.Add(New database.cls_item_value With {.item = "id", .value = Me.id})
                    Else
                        lst_param.Add(New database.cls_item_value With {.item = "id", .value = _id})
                    End If
                    ' The return value of puf_delete_class is discarded, and neither isNew nor
                    ' isChanged is updated on this object after the delete.
                    [global].variables.cls_database_global.puf_delete_class(default_table, lst_param, False)
                End If

            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try
        End Sub
        ''' <summary>
        ''' The return value lets callers decide whether to continue. Yes means saved or nothing to
        ''' save, No means the user declined, Cancel means the dialog was cancelled or closed, and
        ''' None means an exception occurred.
        ''' </summary>
        Public Function puf_save(Optional _confirm As Boolean = True) As DialogResult
            Dim result = DialogResult.None

            Try
                ' An untouched record loaded with New(False) skips both the dialog and the
                ' database and reports Yes, so a caller leaving a form proceeds without a prompt.
                If isChanged OrElse isNew Then
                    If _confirm Then
                        Dim dr_result = MessageBox.Show("Möchten Sie den Datensatz speichern?", "Speichern", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
                        If dr_result = DialogResult.Yes Then
                            ' The result is set only after pus_save_class returns. If it throws,
                            ' the empty Catch leaves result at None and the user sees no message.
                            [global].variables.cls_database_global.pus_save_class(Me, default_table, Nothing, Nothing, Nothing, False, True)
                            result = DialogResult.Yes
                        ElseIf dr_result = DialogResult.No Then
                            result = DialogResult.No
                        Else
                            ' Any answer other than Yes or No, including closing the dialog, lands
                            ' here.
                            result = DialogResult.Cancel
                        End If
                    Else
                        ' With _confirm False the save runs without a prompt, which suits bulk
                        ' saves from code.
                        [global].variables.cls_database_global.pus_save_class(Me, default_table, Nothing, Nothing, Nothing, False, True)
                        result = DialogResult.Yes
                    End If
                Else
                    ' Neither branch clears isNew or isChanged in this method, so any reset after
                    ' a successful save depends on pus_save_class.
                    result = DialogResult.Yes
                End If

            Catch ex As Exception
            End Try
            Return result
        End Function

    End Class
    ''' <summary>
    ''' Machine record; it follows the machinery_group pattern, but its pus_delete always asks the
    ''' user before deleting.
    ''' </summary>
    Public Class machine
        Inherits database.cls_functions

        Public Const default_table = "tbl_md_machine"
        Private _id As Guid
        Private _id_client As Guid
        Private _id_location As Guid
        Private _name As String
        Private _number As String
        ''' <summary>
        ''' Non-nullable, so a machine with no construction year reads as 0, while the nullable
        ''' purchase_date reads as Nothing when unset.
        ''' </summary>
        Private _construction_year As Integer
        Private _purchase_date As Date?
        Private _guarantee As Integer
        Private _inventory_number As String
        Private _serial_number As String
        Private _dimension As String
        Private _manufacturer As String
        Private _comment As String
        ''' <summary>
        ''' The status setter does not update status_change_date or status_change_editor; nothing in
        ''' this class keeps those three in step.
        ''' </summary>
        Private _status As Integer
        Private _status_change_date As Date?
        Private _status_change_editor As String
        ''' <summary>
        ''' Nullable link to a machinery_group id; Nothing means the machine belongs to no group.
        ''' </summary>
        Private _id_machinery_group As Guid?

        Public Property id As Guid
            Get
                Return _id
            End Get
            Set(value As Guid)
                prs_Property_Changed(_id, value, NameOf(id))
            End Set
        End Property
        Public Property id_client As Guid
            Get
                Return _id_client
            End Get
            Set(value As Guid)
                prs_Property_Changed(_id_client, value, NameOf(id_client))
            End Set
        End Property
        Public Property id_location As Guid
            Get
                Return _id_location
            End Get
            Set(value As Guid)
                prs_Property_Changed(_id_location, value, NameOf(id_location))
            End Set
        End Property
        Public Property name As String
            Get
                Return _name
            End Get
            Set(value As String)
                prs_Property_Changed(_name, value, NameOf(name))
            End Set
        End Property
        Public Property number As String
            Get
                Return _number
            End Get
            Set(value As String)
                prs_Property_Changed(_number, value, NameOf(number))
            End Set
        End Property
        Public Property construction_year As Integer
            Get
                Return _construction_year
            End Get
            Set(value As Integer)
                prs_Property_Changed(_construction_year, value, NameOf(construction_year))
            End Set
        End Property
        Public Property purchase_date As Date?
            Get
                Return _purchase_date
            End Get
            Set(value As Date?)
                prs_Property_Changed(_purchase_date, value, NameOf(purchase_date))
            End Set
        End Property
        Public Property guarantee As Integer
            Get
                Return _guarantee
            End Get
            Set(value As Integer)
                prs_Property_Changed(_guarantee, value, NameOf(guarantee))
            End Set
        End Property
        Public Property inventory_number As String
            Get
                Return _inventory_number
            End Get
            Set(value As String)
                prs_Property_Changed(_inventory_number, value, NameOf(inventory_number))
            End Set
        End Property
        Public Property serial_number As String
            Get
                Return _serial_number
            End Get
            Set(value As String)
                prs_Property_Changed(_serial_number, value, NameOf(serial_number))
            End Set
        End Property
        Public Property dimension As String
            Get
                Return _dimension
            End Get
            Set(value As String)
                prs_Property_Changed(_dimension, value, NameOf(dimension))
            End Set
        End Property
        Public Property manufacturer As String
            Get
                Return _manufacturer
            End Get
            Set(value As String)
                prs_Property_Changed(_manufacturer, value, NameOf(manufacturer))
            End Set
        End Property
        Public Property comment As String
            Get
                Return _comment
            End Get
            Set(value As String)
                prs_Property_Changed(_comment, value, NameOf(comment))
            End Set
        End Property
        Public Property status As Integer
            Get
                Return _status
            End Get
            Set(value As Integer)
                prs_Property_Changed(_status, value, NameOf(status))
            End Set
        End Property
        Public Property status_change_date As Date?
            Get
                Return _status_change_date
            End Get
            Set(value As Date?)
                prs_Property_Changed(_status_change_date, value, NameOf(status_change_date))
            End Set
        End Property
        Public Property status_change_editor As String
            Get
                Return _status_change_editor
            End Get
            Set(value As String)
                prs_Property_Changed(_status_change_editor, value, NameOf(status_change_editor))
            End Set
        End Property
        Public Property id_machinery_group As Guid?
            Get
                Return _id_machinery_group
            End Get
            Set(value As Guid?)
                prs_Property_Changed(_id_machinery_group, value, NameOf(id_machinery_group))
            End Set
        End Property

        Public Sub New()

        End Sub
        ''' <summary>
        ''' Sets status to 0 through the setter even though 0 is already the Integer default, so the
        ''' assignment passes through prs_Property_Changed before the flags are fixed below.
        ''' </summary>
        Public Sub New(ByVal _new As Boolean)
            id = Guid.NewGuid
            id_client = Guid.Empty
            id_location = Guid.Empty
            status = 0

            If _new Then
                isNew = True
                isChanged = True
            Else
                isNew = False
                isChanged = False
            End If
        End Sub
        Public Shadows Function Clone() As machine
            Return MemberwiseClone()
        End Function

        ''' <summary>
        ''' Same id-keyed load as machinery_group.pus_fill, against the machine table.
        ''' </summary>
        Public Sub pus_fill(ByVal _id As Guid)
            Try
                Dim lst_param As New List(Of database.cls_item_value)
                lst_param.Add(New database.cls_item_value With {.item = "id", .value = _id})
                [global].variables.cls_database_global.pus_fill_class(Me, default_table, Nothing, lst_param, Nothing, Nothing)

            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try
        End Sub
        ''' <summary>
        ''' Loads machine rows without a filter list; the optional _lst_clear is forwarded as is.
        ''' </summary>
        Public Shared Sub pus_fill_list(ByRef _lst As List(Of machine), Optional _lst_clear As Boolean = True)
            Try
                [global].variables.cls_database_global.pus_fill_class(_lst, default_table, Nothing, Nothing, Nothing, Nothing, _lst_clear)

            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try
        End Sub
        ''' <summary>
        ''' No _demand parameter, so this delete always shows the confirmation dialog and cannot run
        ''' silently from code.
        ''' </summary>
        Public Sub pus_delete(Optional ByVal _id As Guid = Nothing)
            Try
                If MessageBox.Show("Möchten Sie den Datensatz löschen?", "Löschen", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question) = DialogResult.Yes Then
                    Dim lst_param As New List(Of database.cls_item_value)
                    ' An omitted _id equals Guid.Empty and falls back to this record's own id.
                    If _id = Nothing Then
                        lst_param.Add(New database.cls_item_value With {.item = "id", .value = Me.id})
                    Else
                        lst_param.Add(New database.cls_item_value With {.item = "id", .value = _id})
                    End If
                    [global].variables.cls_database_global.puf_delete_class(default_table, lst_param, False)
                End If

            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try
        End Sub
        ''' <summary>
        ''' Same tri-state save contract as machinery_group.puf_save: Yes, No, Cancel, or None after
        ''' a swallowed exception.
        ''' </summary>
        Public Function puf_save(Optional _confirm As Boolean = True) As DialogResult
            Dim result = DialogResult.None

            Try
                If isChanged OrElse isNew Then
                    If _confirm Then
                        Dim dr_result = MessageBox.Show("Möchten Sie den Datensatz speichern?", "Speichern", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
                        If dr_result = DialogResult.Yes Then
                            [global].variables.cls_database_global.pus_save_class(Me, default_table, Nothing, Nothing, Nothing, False, True)
                            result = DialogResult.Yes
                        ElseIf dr_result = DialogResult.No Then
                            result = DialogResult.No
                        Else
                            result = DialogResult.Cancel
                        End If
                    Else
                        [global].variables.cls_database_global.pus_save_class(Me, default_table, Nothing, Nothing, Nothing, False, True)
                        result = DialogResult.Yes
                    End If
                Else
                    result = DialogResult.Yes
                End If

            Catch ex As Exception
            End Try
            Return result
        End Function

    End Class
    ''' <summary>
    ''' Operation group record; its pus_delete, like machine's, always prompts.
    ''' </summary>
    Public Class operation_group
        Inherits database.cls_functions

        Public Const default_table = "tbl_md_operation_group"
        Private _id As Guid
        Private _id_client As Guid
        Private _id_location As Guid
        Private _name As String
        ''' <summary>
        ''' sequence and lead_time are plain Integers with no range check here; their defaults are 0
        ''' after either constructor.
        ''' </summary>
        Private _sequence As Integer
        Private _lead_time As Integer
        ''' <summary>
        ''' Both Boolean flags default to False in both constructors, since neither constructor
        ''' assigns them.
        ''' </summary>
        Private _foreign_operation As Boolean
        Private _capacity_planning As Boolean

        Public Property id As Guid
            Get
                Return _id
            End Get
            Set(value As Guid)
                prs_Property_Changed(_id, value, NameOf(id))
            End Set
        End Property
        Public Property id_client As Guid
            Get
                Return _id_client
            End Get
            Set(value As Guid)
                prs_Property_Changed(_id_client, value, NameOf(id_client))
            End Set
        End Property
        Public Property id_location As Guid
            Get
                Return _id_location
            End Get
            Set(value As Guid)
                prs_Property_Changed(_id_location, value, NameOf(id_location))
            End Set
        End Property
        Public Property name As String
            Get
                Return _name
            End Get
            Set(value As String)
                prs_Property_Changed(_name, value, NameOf(name))
            End Set
        End Property
        Public Property sequence As Integer
            Get
                Return _sequence
            End Get
            Set(value As Integer)
                prs_Property_Changed(_sequence, value, NameOf(sequence))
            End Set
        End Property
        Public Property lead_time As Integer
            Get
                Return _lead_time
            End Get
            Set(value As Integer)
                prs_Property_Changed(_lead_time, value, NameOf(lead_time))
            End Set
        End Property
        Public Property foreign_operation As Boolean
            Get
                Return _foreign_operation
            End Get
            Set(value As Boolean)
                prs_Property_Changed(_foreign_operation, value, NameOf(foreign_operation))
            End Set
        End Property
        Public Property capacity_planning As Boolean
            Get
                Return _capacity_planning
            End Get
            Set(value As Boolean)
                prs_Property_Changed(_capacity_planning, value, NameOf(capacity_planning))
            End Set
        End Property

        Public Sub New()

        End Sub
        ''' <summary>
        ''' Only id, id_client and id_location are assigned before the flags, so a new group starts
        ''' with no name and zero sequence and lead time.
        ''' </summary>
        Public Sub New(ByVal _new As Boolean)
            id = Guid.NewGuid
            id_client = Guid.Empty
            id_location = Guid.Empty

            If _new Then
                isNew = True
                isChanged = True
            Else
                isNew = False
                isChanged = False
            End If
        End Sub
        Public Shadows Function Clone() As operation_group
            Return MemberwiseClone()
        End Function

        ''' <summary>
        ''' Loads one operation group by id into this instance; failures are only shown as message
        ''' boxes.
        ''' </summary>
        Public Sub pus_fill(ByVal _id As Guid)
            Try
                Dim lst_param As New List(Of database.cls_item_value)
                lst_param.Add(New database.cls_item_value With {.item = "id", .value = _id})
                [global].variables.cls_database_global.pus_fill_class(Me, default_table, Nothing, lst_param, Nothing, Nothing)

            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try
        End Sub
        ''' <summary>
        ''' Unfiltered list load through the shared helper, as in the other record classes.
        ''' </summary>
        Public Shared Sub pus_fill_list(ByRef _lst As List(Of operation_group), Optional _lst_clear As Boolean = True)
            Try
                [global].variables.cls_database_global.pus_fill_class(_lst, default_table, Nothing, Nothing, Nothing, Nothing, _lst_clear)

            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try
        End Sub
        ''' <summary>
        ''' Always asks before deleting; an omitted _id deletes this record's own id.
        ''' </summary>
        Public Sub pus_delete(Optional ByVal _id As Guid = Nothing)
            Try
                If MessageBox.Show("Möchten Sie den Datensatz löschen?", "Löschen", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question) = DialogResult.Yes Then
                    Dim lst_param As New List(Of database.cls_item_value)
                    If _id = Nothing Then
                        lst_param.Add(New database.cls_item_value With {.item = "id", .value = Me.id})
                    Else
                        lst_param.Add(New database.cls_item_value With {.item = "id", .value = _id})
                    End If
                    [global].variables.cls_database_global.puf_delete_class(default_table, lst_param, False)
                End If

            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try
        End Sub
        ''' <summary>
        ''' Writes only when isChanged or isNew is True. A confirmed save returns Yes, a declined
        ''' one No, and an exception during saving leaves None.
        ''' </summary>
        Public Function puf_save(Optional _confirm As Boolean = True) As DialogResult
            Dim result = DialogResult.None

            Try
                If isChanged OrElse isNew Then
                    If _confirm Then
                        Dim dr_result = MessageBox.Show("Möchten Sie den Datensatz speichern?", "Speichern", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
                        If dr_result = DialogResult.Yes Then
                            [global].variables.cls_database_global.pus_save_class(Me, default_table, Nothing, Nothing, Nothing, False, True)
                            result = DialogResult.Yes
                        ElseIf dr_result = DialogResult.No Then
                            result = DialogResult.No
                        Else
                            result = DialogResult.Cancel
                        End If
                    Else
                        [global].variables.cls_database_global.pus_save_class(Me, default_table, Nothing, Nothing, Nothing, False, True)
                        result = DialogResult.Yes
                    End If
                Else
                    result = DialogResult.Yes
                End If

            Catch ex As Exception
            End Try
            Return result
        End Function

    End Class
    ''' <summary>
    ''' Link record between a machine and a machinery group, carrying a power factor; like
    ''' machinery_group, it offers a silent delete.
    ''' </summary>
    Public Class machine_operation_group
        Inherits database.cls_functions

        Public Const default_table = "tbl_md_machine_operation_group"
        Private _id As Guid
        ''' <summary>
        ''' Both references are nullable, and nothing in this class checks that either one, or both,
        ''' is set before saving.
        ''' </summary>
        Private _id_machinery_group As Guid?
        Private _id_machine As Guid?
        ''' <summary>
        ''' Defaults differ by constructor: New(True) or New(False) yields 100, while New() leaves
        ''' the Integer default of 0.
        ''' </summary>
        Private _power_factor As Integer

        Public Property id As Guid
            Get
                Return _id
            End Get
            Set(value As Guid)
                prs_Property_Changed(_id, value, NameOf(id))
            End Set
        End Property
        Public Property id_machinery_group As Guid?
            Get
                Return _id_machinery_group
            End Get
            Set(value As Guid?)
                prs_Property_Changed(_id_machinery_group, value, NameOf(id_machinery_group))
            End Set
        End Property
        Public Property id_machine As Guid?
            Get
                Return _id_machine
            End Get
            Set(value As Guid?)
                prs_Property_Changed(_id_machine, value, NameOf(id_machine))
            End Set
        End Property
        Public Property power_factor As Integer
            Get
                Return _power_factor
            End Get
            Set(value As Integer)
                prs_Property_Changed(_power_factor, value, NameOf(power_factor))
            End Set
        End Property

        Public Sub New()

        End Sub
        ''' <summary>
        ''' Assigns no id_machinery_group or id_machine, so both stay Nothing until the caller sets
        ''' them.
        ''' </summary>
        Public Sub New(ByVal _new As Boolean)
            id = Guid.NewGuid
            power_factor = 100

            If _new Then
                isNew = True
                isChanged = True
            Else
                isNew = False
                isChanged = False
            End If
        End Sub
        ''' <summary>
        ''' The shallow copy keeps the same id, so the clone and the original carry the same key
        ''' value.
        ''' </summary>
        Public Shadows Function Clone() As machine_operation_group
            Return MemberwiseClone()
        End Function

        ''' <summary>
        ''' Loads one link row by its own id, not by machine or group id.
        ''' </summary>
        Public Sub pus_fill(ByVal _id As Guid)
            Try
                Dim lst_param As New List(Of database.cls_item_value)
                lst_param.Add(New database.cls_item_value With {.item = "id", .value = _id})
                [global].variables.cls_database_global.pus_fill_class(Me, default_table, Nothing, lst_param, Nothing, Nothing)

            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try
        End Sub
        ''' <summary>
        ''' Unfiltered load of all link rows the helper returns, cleared first unless _lst_clear is
        ''' False.
        ''' </summary>
        Public Shared Sub pus_fill_list(ByRef _lst As List(Of machine_operation_group), Optional _lst_clear As Boolean = True)
            Try
                [global].variables.cls_database_global.pus_fill_class(_lst, default_table, Nothing, Nothing, Nothing, Nothing, _lst_clear)

            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try
        End Sub
        ''' <summary>
        ''' Same switch as machinery_group.pus_delete: _demand False deletes without asking, _demand
        ''' True deletes only on Yes.
        ''' </summary>
        Public Sub pus_delete(_demand As Boolean, Optional ByVal _id As Guid = Nothing)
            Try
                Dim dr_result = DialogResult.Yes
                If _demand Then dr_result = MessageBox.Show("Möchten Sie den Datensatz löschen?", "Löschen", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
                If dr_result = DialogResult.Yes Then
                    Dim lst_param As New List(Of database.cls_item_value)
                    If _id = Nothing Then
                        lst_param.Add(New database.cls_item_value With {.item = "id", .value = Me.id})
                    Else
                        lst_param.Add(New database.cls_item_value With {.item = "id", .value = _id})
                    End If
                    [global].variables.cls_database_global.puf_delete_class(default_table, lst_param, False)
                End If

            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try
        End Sub
        ''' <summary>
        ''' Same save contract as the other editable classes; an unchanged link returns Yes without
        ''' touching the database.
        ''' </summary>
        Public Function puf_save(Optional _confirm As Boolean = True) As DialogResult
            Dim result = DialogResult.None

            Try
                If isChanged OrElse isNew Then
                    If _confirm Then
                        Dim dr_result = MessageBox.Show("Möchten Sie den Datensatz speichern?", "Speichern", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
                        If dr_result = DialogResult.Yes Then
                            [global].variables.cls_database_global.pus_save_class(Me, default_table, Nothing, Nothing, Nothing, False, True)
                            result = DialogResult.Yes
                        ElseIf dr_result = DialogResult.No Then
                            result = DialogResult.No
                        Else
                            result = DialogResult.Cancel
                        End If
                    Else
                        [global].variables.cls_database_global.pus_save_class(Me, default_table, Nothing, Nothing, Nothing, False, True)
                        result = DialogResult.Yes
                    End If
                Else
                    result = DialogResult.Yes
                End If

            Catch ex As Exception
            End Try
            Return result
        End Function

    End Class
    ''' <summary>
    ''' Contract view record bound to a query rather than a table; it has only fill methods and
    ''' offers no save or delete.
    ''' </summary>
    Public Class contract
        Inherits database.cls_functions

        ''' <summary>
        ''' The only name in this file that starts with qry_ instead of tbl_md_, and this class uses
        ''' it only for reads.
        ''' </summary>
        Public Const default_table = "qry_pps_contract"
        ''' <summary>
        ''' Auto-properties bypass prs_Property_Changed, so changing them goes through no change
        ''' routine, unlike the other four classes.
        ''' </summary>
        Public Property receipt_number As String
        ''' <summary>
        ''' receipt_date is a non-nullable Date, so an unset value is the Date default, while
        ''' order_date and start_date are Nothing when unset.
        ''' </summary>
        Public Property receipt_date As Date
        Public Property order_number As String
        Public Property order_date As Date?
        Public Property customer_number As String
        Public Property name As String
        Public Property name2 As String
        Public Property street As String
        Public Property postcode As String
        Public Property town As String
        Public Property country As String
        Public Property status As Integer
        Public Property quantity As Decimal
        Public Property start_date As Date?
        Public Property capacity_planning As Boolean
        ''' <summary>
        ''' The key is id_contract, not id, which is why pus_fill below filters on that column.
        ''' </summary>
        Public Property id_contract As Guid
        Public Property id_address As Guid

        ''' <summary>
        ''' The only constructor; with no Boolean overload, this class never sets isNew or isChanged
        ''' itself.
        ''' </summary>
        Public Sub New()

        End Sub


        ''' <summary>
        ''' Shallow copy of all the auto-property values, under the same Shadows rule as the other
        ''' Clone methods.
        ''' </summary>
        Public Shadows Function Clone() As contract
            Return MemberwiseClone()
        End Function

        ''' <summary>
        ''' Filters on id_contract, so the argument must be a contract id; passing an address id
        ''' would match nothing by key.
        ''' </summary>
        Public Sub pus_fill(ByVal _id_contract As Guid)
            Try
                Dim lst_param As New List(Of database.cls_item_value)
                lst_param.Add(New database.cls_item_value With {.item = "id_contract", .value = _id_contract})
                [global].variables.cls_database_global.pus_fill_class(Me, default_table, Nothing, lst_param, Nothing, Nothing)

            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try
        End Sub
        ''' <summary>
        ''' The only list loader with a filter. A list holding one cls_item_value with item
        ''' "id_address" is passed on the same way pus_fill passes its id_contract pair, while
        ''' leaving it Nothing passes no filter, as in the other classes.
        ''' </summary>
        Public Shared Sub pus_fill_list(ByRef _lst As List(Of contract), Optional _lst_param As List(Of database.cls_item_value) = Nothing, Optional _lst_clear As Boolean = True)
            Try
                [global].variables.cls_database_global.pus_fill_class(_lst, default_table, Nothing, _lst_param, Nothing, Nothing, _lst_clear)

            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try
        End Sub

    End Class

End Class
End Namespace
