' Holds production-planning data that pairs machinery groups with shift schedule groups and a
' factor. MachineryAndShiftsheduleGroup loads all pairings from its table, plus two Id/name pick
' lists. Machinery groups come from their own table, and shift schedule groups come from the
' general values table filtered by type. Each pairing is a ClsMachineryAndShiftsheduleGroup that
' reports property changes to its base class. It loads, saves and deletes itself either by its Id
' or by criteria the caller supplies. Loads and saves finish by calling pus_AcceptChanges.
Imports ixledor.global.variables
Imports ixledor.database

Public Class PPS
    Inherits ERP

    ''' <summary>
    ''' Row shape for both pick lists; the optional empty entry uses Guid.Empty as its Id.
    ''' </summary>
    Public Class ListIdName
        Public Property Id As Guid
        Public Property Name As String
    End Class

    Public Class MachineryAndShiftsheduleGroup
        Public Const Table = "tbl_md_machinery_and_shiftshedule_group"
        Public Const TableMachineryGroup = "tbl_md_machinery_group"
        ''' <summary>
        ''' Shift schedule groups have no table of their own; they are rows of this shared values
        ''' table whose type is shiftshedule_group.
        ''' </summary>
        Public Const TableShiftsheduleGroup = "tbl_sys_values"


        Private _MachineryAndShiftsheduleGroup As ClsMachineryAndShiftsheduleGroup
        ''' <summary>
        ''' Holds a single pairing for the caller; nothing in this class sets it.
        ''' </summary>
        Property ar As ClsMachineryAndShiftsheduleGroup
            Get
                Return _MachineryAndShiftsheduleGroup
            End Get
            Set(value As ClsMachineryAndShiftsheduleGroup)
                _MachineryAndShiftsheduleGroup = value
            End Set
        End Property

        Private _ListOfMachineryAndShiftsheduleGroup As List(Of ClsMachineryAndShiftsheduleGroup)
        Property ListOfMachineryAndShiftsheduleGroup As List(Of ClsMachineryAndShiftsheduleGroup)
            Get
                Return _ListOfMachineryAndShiftsheduleGroup
            End Get
            Set(value As List(Of ClsMachineryAndShiftsheduleGroup))
                _ListOfMachineryAndShiftsheduleGroup = value
            End Set
        End Property

        Private _ListOfMachineryGroup As List(Of ListIdName)
        Property ListOfMachineryGroup As List(Of ListIdName)
            Get
                Return _ListOfMachineryGroup
            End Get
            Set(value As List(Of ListIdName))
                _ListOfMachineryGroup = value
            End Set
        End Property

        Private _ListOfShiftsheduleGroup As List(Of ListIdName)
        Property ListOfShiftsheduleGroup As List(Of ListIdName)
            Get
                Return _ListOfShiftsheduleGroup
            End Get
            Set(value As List(Of ListIdName))
                _ListOfShiftsheduleGroup = value
            End Set
        End Property

        Public Sub LoadList()
            Try
                ' pus_fill_list always gets a new empty list, so rows from an earlier load never
                ' carry over.
                ListOfMachineryAndShiftsheduleGroup = New List(Of ClsMachineryAndShiftsheduleGroup)
                cls_database_global.pus_fill_list(ListOfMachineryAndShiftsheduleGroup,
                                                  Table, Nothing, Nothing, Nothing, Nothing, True)

                'accept changes
                For Each Item_ In ListOfMachineryAndShiftsheduleGroup
                    ' Changes are accepted item by item right after filling.
                    Item_.pus_AcceptChanges()
                Next
            Catch ex As Exception
                ' A failed load leaves the list Nothing, not empty, and the error is passed on
                ' to the caller.
                ListOfMachineryAndShiftsheduleGroup = Nothing
                Throw
            End Try
        End Sub

        Public Sub LoadListOfMachineryGroup(WithEmptyItem As Boolean)
            Try
                ListOfMachineryGroup = New List(Of ListIdName)
                cls_database_global.pus_fill_list(ListOfMachineryGroup, TableMachineryGroup, Nothing, Nothing, Nothing, Nothing, True)

                ' The <ohne> entry is appended after the loaded rows, so it is last. Its
                ' Guid.Empty Id lets a choice of no group be told apart from a real group.
                If WithEmptyItem Then ListOfMachineryGroup.Add(New ListIdName With {.Id = Guid.Empty, .Name = "<ohne>"})

            Catch
                ListOfMachineryGroup = Nothing
                Throw
            End Try
        End Sub

        Public Sub LoadListOfShiftsheduleGroup(WithEmptyItem As Boolean)
            Try
                ListOfShiftsheduleGroup = New List(Of ListIdName)
                Dim ListOfClsItemValue As New List(Of cls_item_value)
                ' The type filter keeps other kinds of values in the shared table out of this
                ' list.
                ListOfClsItemValue.Add(New cls_item_value With {.item = "type", .value = "shiftshedule_group"})
                cls_database_global.pus_fill_list(ListOfShiftsheduleGroup, TableShiftsheduleGroup, Nothing, ListOfClsItemValue, Nothing, Nothing, True)

                ' This adds the same trailing <ohne> entry as the machinery group list.
                If WithEmptyItem Then ListOfShiftsheduleGroup.Add(New ListIdName With {.Id = Guid.Empty, .Name = "<ohne>"})

            Catch
                ListOfShiftsheduleGroup = Nothing
                Throw
            End Try
        End Sub

        Public Class ClsMachineryAndShiftsheduleGroup
            Inherits cls_functions

            ''' <summary>
            ''' A new instance already has a fresh Id, so LoadClass without criteria only finds a
            ''' row after the caller has set Id to a stored one.
            ''' </summary>
            Property Id As Guid = Guid.NewGuid

            Private _Id_ShiftsheduleGroup As Guid
            Property Id_ShiftsheduleGroup As Guid
                Get
                    Return _Id_ShiftsheduleGroup
                End Get
                Set(value As Guid)
                    ' Setters never assign the field themselves; they hand the field, the new
                    ' value and the property name to prs_Property_Changed in the base class.
                    MyBase.prs_Property_Changed(_Id_ShiftsheduleGroup, value, "Id_ShiftsheduleGroup")
                End Set
            End Property

            Private _Id_MachineryGroup As Guid
            Property Id_MachineryGroup As Guid
                Get
                    Return _Id_MachineryGroup
                End Get
                Set(value As Guid)
                    MyBase.prs_Property_Changed(_Id_MachineryGroup, value, "Id_MachineryGroup")
                End Set
            End Property

            Private _Factor As Integer
            Property Factor As Integer
                Get
                    Return _Factor
                End Get
                Set(value As Integer)
                    MyBase.prs_Property_Changed(_Factor, value, "Factor")
                End Set
            End Property

            Public Sub LoadClass(Optional ListOfClsItemValues As List(Of cls_item_value) = Nothing)
                Try
                    Dim LoadClassId As List(Of cls_item_value) = New List(Of cls_item_value)
                    ' Caller criteria replace the Id criterion entirely, so the Id is ignored when
                    ' a list is given. The same rule holds in SaveClass and DeleteClass.
                    If ListOfClsItemValues Is Nothing Then
                        LoadClassId.Add(New cls_item_value With {.item = "Id", .value = Me.Id})
                    Else
                        LoadClassId = ListOfClsItemValues
                    End If

                    variables.cls_database_global.LoadClass(Me, MachineryAndShiftsheduleGroup.Table, LoadClassId, Nothing, Nothing, Nothing, False)
                    ' Changes are accepted right after the load, as SaveClass does after saving.
                    Me.pus_AcceptChanges()

                Catch ex As Exception
                    Throw ex
                End Try
            End Sub

            Public Sub SaveClass(Optional ListOfClsItemValues As List(Of cls_item_value) = Nothing)
                Try
                    ' Only a record that is not new gets key criteria; a new one is saved with
                    ' none, and isNew itself is not changed here.
                    If Not Me.isNew Then
                        Dim LoadClassId As List(Of cls_item_value) = New List(Of cls_item_value)
                        If ListOfClsItemValues Is Nothing Then
                            LoadClassId.Add(New cls_item_value With {.item = "Id", .value = Me.Id})
                        Else
                            LoadClassId = ListOfClsItemValues
                        End If
                        variables.cls_database_global.SaveClass(Me, MachineryAndShiftsheduleGroup.Table, LoadClassId, Nothing, False, False)
                    Else
                        variables.cls_database_global.SaveClass(Me, MachineryAndShiftsheduleGroup.Table, Nothing, Nothing, False, False)
                    End If
                    Me.pus_AcceptChanges()
                Catch ex As Exception
                    Throw ex
                End Try
            End Sub

            Public Sub DeleteClass(Optional ListOfClsItemValues As List(Of cls_item_value) = Nothing)
                Try
                    ' A record not marked isSaved is left alone, with no delete call and no error.
                    If Me.isSaved Then
                        Dim LoadClassId As List(Of cls_item_value) = New List(Of cls_item_value)
                        If ListOfClsItemValues Is Nothing Then
                            LoadClassId.Add(New cls_item_value With {.item = "Id", .value = Me.Id})
                        Else
                            LoadClassId = ListOfClsItemValues
                        End If
                        cls_database_global.puf_delete_class(MachineryAndShiftsheduleGroup.Table, LoadClassId, False)
                    End If
                Catch ex As Exception
                    Throw ex
                End Try
            End Sub

        End Class

    End Class

End Class
