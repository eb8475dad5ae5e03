' Binds WinForms controls to records of type T that are read from and written to one database
' table through an IDatabase connection. In DataClass mode a single object of type T is bound. In
' DataList mode every row that pus_fill_class loads is bound. After the constructor,
' ControlDataBinding collects bindings from control names and SetDatabinding then applies them.
' NewItem, SaveItem and DeleteItem use each record's isChanged and isNew flags to decide when to
' ask the user and which database call to make. The PositionChanged handler shares DataListIndex,
' LastResult and TmpT with these methods, so that leaving a changed row asks the user to save it.
Imports ixledor.database

Public Class ClassT


    ''' <summary>
    ''' T must have a parameterless constructor and expose the flags and the Clear and
    ''' pus_AcceptChanges members of cls_functions that this class calls.
    ''' </summary>
    Public Class DataClass(Of T As {cls_functions, New})
        Public DataTableName As String
        ''' <summary>
        ''' Key column names passed to pus_delete_class; the constructor adds "Id".
        ''' </summary>
        Public IdListDelete As New List(Of String)
        ''' <summary>
        ''' The constructor adds one "Id" entry with no value; SetItem overwrites the first entry's
        ''' value before loading.
        ''' </summary>
        Public IdList As New List(Of cls_item_value)
        ''' <summary>
        ''' Falls back to the shared global database object when the constructor gets no connection.
        ''' </summary>
        Private Conn As IDatabase
#Region "Properties"
        Public WithEvents DataBindingSource As New BindingSource
        Public DatabindingList As New List(Of DataBinding)
#End Region
#Region "Fields"
        Private DataItem As T
        Private DataList As List(Of T)
        ''' <summary>
        ''' Index of the row the user was on before the latest move, or -1, in which case the
        ''' position handler asks nothing.
        ''' </summary>
        Private DataListIndex As Integer = -1
        Private DataType As ListDataType
        ''' <summary>
        ''' Answer from the last save prompt; the position handler prompts only while this is Yes.
        ''' </summary>
        Private LastResult As DialogResult = DialogResult.None
        ''' <summary>
        ''' Holds the object of the row being left; if the user declines to save, the position
        ''' handler puts it back at its old index.
        ''' </summary>
        Private TmpT As New T
#End Region
#Region "Events"
        ''' <summary>
        ''' Raised at the end of each position change that is handled.
        ''' </summary>
        Public Event RefreshDataSource()
#End Region
        ''' <summary>
        ''' Key names passed to Clear on new or deleted records; the constructor replaces this list
        ''' with _PK, even when _PK is Nothing.
        ''' </summary>
        Public PK As New List(Of String)
        ''' <summary>
        ''' Key columns used to update stored list rows; SaveItem fills each value from the record
        ''' property named by its item.
        ''' </summary>
        Public LstPK As New List(Of cls_item_value)
        ''' <summary>
        ''' While True, position changes cause neither a prompt nor the RefreshDataSource event.
        ''' </summary>
        Public ExitClass As Boolean
#Region "Procedure/Function"
        ''' <summary>
        ''' Filter and ignore lists are used only in DataList mode, when rows are loaded.
        ''' </summary>
        Public Sub New(ByVal _DataTableName As String, ByVal _DataType As ListDataType, Optional ByVal _ConnectionString As IDatabase = Nothing, Optional ByVal _PK As List(Of String) = Nothing, Optional ByVal _IgnoreList As List(Of String) = Nothing, Optional ByVal _Filter As List(Of cls_item_value) = Nothing)
            Try
                ExitClass = False

                DataTableName = _DataTableName
                DataType = _DataType
                PK = _PK

                If _ConnectionString Is Nothing Then
                    Conn = ixledor.global.variables.cls_database_global
                Else
                    Conn = _ConnectionString
                End If


                If DataType = ListDataType.DataClass Then
                    DataItem = New T
                    DataBindingSource.DataSource = DataItem
                ElseIf DataType = ListDataType.DataList Then
                    DataList = New List(Of T)

                    If _Filter Is Nothing Then
                        ' Columns named in _IgnoreList are not filled.
                        Conn.pus_fill_class(DataList, DataTableName, _IgnoreList, , , , True)
                    Else
                        Conn.pus_fill_class(DataList, DataTableName, _IgnoreList, _Filter, , , True)
                    End If

                    ' Rows fresh from the database are marked saved and unchanged, so moving off
                    ' them for the first time raises no save prompt.
                    ListAcceptChanges()
                    DataBindingSource.DataSource = DataList
                End If
                IdListDelete.Add("Id")
                IdList.Add(New cls_item_value With {.item = "Id", .value = Nothing})

            Catch ex As Exception
                Throw ex
            End Try
        End Sub
        ''' <summary>
        ''' Walks the whole control tree. Each control name is split at its first underscore only,
        ''' so "DBV_First_Name" binds Value to member "First_Name" and "DBC_Active" binds
        ''' CheckedValue to "Active". A name with no underscore gives one part, matches neither
        ''' prefix and is skipped.
        ''' </summary>
        Public Sub ControlDataBinding(ByRef _Control As System.Windows.Forms.Control)
            Try

                For Each child In _Control.Controls


                    Dim Item As String() = child.Name.ToString.Split(New Char() {"_"c}, 2)
                    If Item(0) = "DBV" Then
                        DatabindingListAdd(child, Item(1))
                    ElseIf Item(0) = "DBC" Then
                        ' 1 is ListPropertyName.CheckedValue.
                        DatabindingListAdd(child, Item(1), 1)
                    End If
                    ' Recursion continues into every child, whether or not it matched, so controls
                    ' inside panels are found.
                    ControlDataBinding(child)
                Next
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
        ''' <summary>
        ''' Creates one WinForms Binding per collected entry, against DataBindingSource. Calling it
        ''' again without _ClearBevor adds a second binding for a property that is already bound,
        ''' which WinForms rejects with an exception.
        ''' </summary>
        Public Sub SetDatabinding(Optional ByVal _ClearBevor As Boolean = False)
            For Each BindingItem In DatabindingList
                Try
                    If _ClearBevor Then BindingItem.Control.DataBindings.clear()

                    If BindingItem.PropertyName = ListPropertyName.Value Then
                        BindingItem.Control.DataBindings.Add(New Binding("Value", DataBindingSource, BindingItem.DataMember, BindingItem.FormattingEnabled, BindingItem.DataSourceUpdateMode))
                    ElseIf BindingItem.PropertyName = ListPropertyName.CheckedValue Then
                        BindingItem.Control.DataBindings.Add(New Binding("CheckedValue", DataBindingSource, BindingItem.DataMember, BindingItem.FormattingEnabled, BindingItem.DataSourceUpdateMode))
                    End If

                Catch ex As Exception
                    Throw ex
                End Try
            Next
        End Sub
        ''' <summary>
        ''' Resets the flags of every row in DataList, so none of them counts as pending.
        ''' </summary>
        Private Sub ListAcceptChanges()
            Try
                For Each item In DataList
                    item.isChanged = False
                    item.isNew = False
                    item.isSaved = True
                Next
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
        Public Sub DatabindingListClear()
            DatabindingList.Clear()
        End Sub
        ''' <summary>
        ''' _PropertyName takes ListPropertyName values: 0 is Value and 1 is CheckedValue.
        ''' </summary>
        Public Sub DatabindingListAdd(ByVal _Control As Object, ByVal _DataMember As String, Optional ByVal _PropertyName As Integer = ListPropertyName.Value, Optional ByVal _FormattingEnabled As Boolean = True, Optional ByVal _DataSourceUpdateMode As Integer = DataSourceUpdateMode.OnPropertyChanged)
            Try
                Dim itm As New DataBinding
                itm.Control = _Control
                itm.DataMember = _DataMember
                itm.PropertyName = _PropertyName
                itm.FormattingEnabled = _FormattingEnabled
                itm.DataSourceUpdateMode = _DataSourceUpdateMode
                DatabindingList.Add(itm)
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
        ''' <summary>
        ''' Writes _Id into the first key entry and loads DataItem from the table by that key. It is
        ''' meant for DataClass mode.
        ''' </summary>
        Public Sub SetItem(ByVal _IdList As List(Of cls_item_value), ByVal _Id As Guid)
            Try
                _IdList(0).value = _Id
                Conn.LoadClass(DataItem, DataTableName, _IdList, , , , False)
                ' Makes the bound controls re-read every value without a change of schema.
                DataBindingSource.ResetBindings(False)
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
        ''' <summary>
        ''' If the current record has changes, the user is first asked to save it; answering Cancel
        ''' stops the new record from being created.
        ''' </summary>
        Public Sub NewItem()
            Dim Result As DialogResult = DialogResult.Yes
            Try
                If Not DataBindingSource Is Nothing AndAlso Not DataBindingSource.Current Is Nothing Then
                    If DataBindingSource.Current.isChanged = True OrElse (DataBindingSource.Current.isNew = True AndAlso DataBindingSource.Current.isChanged = True) Then
                        Result = SaveItem(True)
                    End If
                End If
                If Result <> DialogResult.Cancel Then
                    If DataType = ListDataType.DataClass Then
                        DataItem.Clear(PK)
                        DataBindingSource.DataSource = DataItem
                        DataBindingSource.ResetBindings(False)
                    ElseIf DataType = ListDataType.DataList Then

                        ' AddNew appends a new T and MoveLast selects it; the record is then
                        ' cleared, keeping the PK columns.
                        DataBindingSource.AddNew()
                        DataBindingSource.MoveLast()
                        DataBindingSource.Current.clear(PK)
                    End If
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
        ''' <summary>
        ''' Only records that are already stored (isNew False) are deleted in the database; an
        ''' unsaved new row is just removed from the list. An answer of No or Cancel changes nothing
        ''' and is returned.
        ''' </summary>
        Public Function DeleteItem(ByVal _Ask As Boolean) As DialogResult
            Dim Result As DialogResult = DialogResult.Yes
            Try
                If _Ask Then
                    Result = MessageBox.Show("Möchten Sie den Datensatz wirklich löschen?", "Löschen", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
                End If
                If Result = DialogResult.Yes Then
                    If Not DataBindingSource Is Nothing AndAlso Not DataBindingSource.Current Is Nothing AndAlso DataBindingSource.Current.isNew = False Then
                        Conn.pus_delete_class(Of T)(DataBindingSource.Current, DataTableName, IdListDelete, False)
                    End If
                    If DataType = ListDataType.DataClass Then
                        DataItem.Clear(PK)
                    ElseIf DataType = ListDataType.DataList Then
                        ' Setting -1 before RemoveCurrent stops the position handler from
                        ' prompting to save the row being removed; afterwards the surviving
                        ' position is recorded.
                        DataListIndex = -1
                        DataBindingSource.RemoveCurrent()
                        DataListIndex = DataBindingSource.Position
                    End If
                End If
            Catch ex As Exception
                Throw ex
            End Try
            Return Result
        End Function

        ''' <summary>
        ''' With _Position -1 the method checks the current row; otherwise it checks the row at that
        ''' index, which the position handler uses for the row just left. It returns Yes when
        ''' nothing changed or when _Ask is False.
        ''' </summary>
        Public Function SaveItem(ByVal _Ask As Boolean, Optional ByVal _Position As Integer = -1) As DialogResult
            Dim Result As DialogResult = DialogResult.Yes
            Try
                Dim IsChanged As Boolean = False
                If DataType = ListDataType.DataClass Then
                    If DataItem.isChanged = True OrElse (DataItem.isNew = True AndAlso DataItem.isChanged = True) Then
                        IsChanged = True
                    End If
                ElseIf DataType = ListDataType.DataList Then
                    If _Position = -1 Then
                        If CType(DataBindingSource.Current, T).isChanged = True OrElse (CType(DataBindingSource.Current, T).isNew = True AndAlso CType(DataBindingSource.Current, T).isChanged = True) Then
                            IsChanged = True
                        End If
                    Else
                        If CType(DataBindingSource.Item(_Position), T).isChanged = True OrElse (CType(DataBindingSource.Item(_Position), T).isNew = True AndAlso CType(DataBindingSource.Item(_Position), T).isChanged = True) Then
                            IsChanged = True
                        End If
                    End If
                End If
                If IsChanged Then
                    If _Ask Then
                        Result = MessageBox.Show("Möchten Sie den Datensatz speichern?", "Speichern", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
                    End If
                    If Result = DialogResult.Yes Then
                        If DataType = ListDataType.DataClass Then
                            Conn.SaveClass(DataItem, DataTableName, , , False, False)
                            ' A stored record counts as saved: no prompt for it until it changes
                            ' again, and its next save updates it instead of inserting it again.
                            DataItem.pus_AcceptChanges()
                        ElseIf DataType = ListDataType.DataList Then
                            If _Position = -1 Then
                                If Not CType(DataBindingSource.Current, T).isNew Then
                                    ' Example: if LstPK holds an item "Id", its value becomes the
                                    ' row's Id property, and the update uses that key. With an
                                    ' empty LstPK the loop is skipped and the save receives an
                                    ' empty list.
                                    For x As Integer = 0 To LstPK.Count - 1
                                        LstPK(x).value = CType(DataBindingSource.Current, T).GetType().GetProperty(LstPK(x).item).GetValue(CType(DataBindingSource.Current, T), Nothing)
                                    Next
                                    Conn.SaveClass(CType(DataBindingSource.Current, T), DataTableName, LstPK, , False, False)
                                Else
                                    ' A new row is saved without a key list.
                                    Conn.SaveClass(CType(DataBindingSource.Current, T), DataTableName, , , False, False)
                                End If
                            Else
                                If Not CType(DataBindingSource.Item(_Position), T).isNew Then
                                    For x As Integer = 0 To LstPK.Count - 1
                                        LstPK(x).value = CType(DataBindingSource.Item(_Position), T).GetType().GetProperty(LstPK(x).item).GetValue(CType(DataBindingSource.Item(_Position), T), Nothing)
                                    Next
                                    Conn.SaveClass(CType(DataBindingSource.Item(_Position), T), DataTableName, LstPK, , False, False)
                                Else
                                    Conn.SaveClass(CType(DataBindingSource.Item(_Position), T), DataTableName, , , False, False)
                                End If
                            End If
                            ' Resolves -1 to the current position, so the row that was just saved
                            ' is the one accepted.
                            CType(DataBindingSource.Item(If(_Position = -1, DataBindingSource.Position, _Position)), T).pus_AcceptChanges()
                        End If
                    ElseIf Result = DialogResult.No Then
                        ' Declining discards the pending edit and marks every row unchanged, so
                        ' the same changes are not asked about again.
                        DataBindingSource.CancelEdit()
                        ListAcceptChanges()
                    End If
                End If
            Catch ex As Exception
                Throw ex
            End Try
            Return Result
        End Function
        ''' <summary>
        ''' Example: the user is on row 2 and moves to row 5. DataListIndex is 2, so SaveItem(True,
        ''' 2) asks. On Cancel, the position is set back to 2, which runs this handler again;
        ''' because LastResult is now Cancel it does not prompt, and it records 2 as the current
        ''' index.
        ''' </summary>
        Private Sub DataBindingSource_PositionChanged(sender As Object, e As EventArgs) Handles DataBindingSource.PositionChanged
            Try
                If ExitClass Then
                    Exit Sub
                End If
                If DataListIndex >= 0 Then
                    If DataType = ListDataType.DataList AndAlso LastResult = DialogResult.Yes Then
                        ' Keeps the object at the old index unless TmpT is itself flagged changed.
                        If Not TmpT Is Nothing AndAlso TmpT.isChanged = False Then
                            TmpT = New T
                            TmpT = DataBindingSource.Item(DataListIndex)
                        End If
                        LastResult = SaveItem(True, DataListIndex)
                        If LastResult = DialogResult.Cancel Then
                            DataBindingSource.Position = DataListIndex
                        ElseIf LastResult = DialogResult.No Then
                            DataBindingSource.ResetBindings(False)
                            DataBindingSource.Position = DataListIndex
                            DataBindingSource.Item(DataListIndex) = TmpT
                        End If
                    End If
                End If
                LastResult = DialogResult.None
                ' Records the new position as the row to check on the next move and re-enables the
                ' prompt.
                DataListIndex = DataBindingSource.Position
                LastResult = DialogResult.Yes
                RaiseEvent RefreshDataSource()


            Catch ex As Exception
                ' After a failure the next move does not prompt for the row left.
                DataListIndex = -1
                Throw ex
            End Try
        End Sub
#End Region
#Region "Classes"
        ''' <summary>
        ''' One binding collected before SetDatabinding runs. By default it uses the Value property,
        ''' has formatting on and writes back to the record on every property change.
        ''' </summary>
        Public Class DataBinding
            Private _Control As Object
            Public Property Control As Object
                Get
                    Return _Control
                End Get
                Set(value As Object)
                    _Control = value
                End Set
            End Property
            Private _PropertyName As ListPropertyName = ListPropertyName.Value
            Public Property PropertyName As ListPropertyName
                Get
                    Return _PropertyName
                End Get
                Set(value As ListPropertyName)
                    _PropertyName = value
                End Set
            End Property
            Private _DataMember As String
            Public Property DataMember As String
                Get
                    Return _DataMember
                End Get
                Set(value As String)
                    _DataMember = value
                End Set
            End Property
            Private _FormattingEnabled As Boolean = True
            Public Property FormattingEnabled As Boolean
                Get
                    Return _FormattingEnabled
                End Get
                Set(value As Boolean)
                    _FormattingEnabled = value
                End Set
            End Property
            Private _DataSourceUpdateMode As DataSourceUpdateMode = DataSourceUpdateMode.OnPropertyChanged
            Public Property DataSourceUpdateMode As DataSourceUpdateMode
                Get
                    Return _DataSourceUpdateMode
                End Get
                Set(value As DataSourceUpdateMode)
                    _DataSourceUpdateMode = value
                End Set
            End Property
        End Class
#End Region
#Region "Enum"
        ''' <summary>
        ''' DataClass binds one record held in DataItem; DataList binds all loaded rows held in
        ''' DataList.
        ''' </summary>
        Public Enum ListDataType
            DataClass
            DataList
        End Enum
        ''' <summary>
        ''' The names are used as the control property names in the Binding, so the bound control
        ''' must have a property of that name.
        ''' </summary>
        Public Enum ListPropertyName
            Value
            CheckedValue
        End Enum
#End Region

    End Class

End Class

Public Class XT

End Class
