' Loads, edits and stores a shift-schedule type. Shiftshedule_Type_Config wraps one tbl_sys_values
' row of Type "shiftshedule_type" in cls_Value_Worth and holds its models from
' tbl_sys_worth_shiftshedule, found through ID_Worth. Each Shiftshedule_Type_Config_Model owns one
' worktime configuration from tbl_md_worktime_configuration, found through ID_owner, and a list of
' cls_worktime items built from that configuration. Filling and saving cascade from the type to
' its models, and from each model to its configuration and worktime items. puf_getChangeState asks
' the type row and the model list whether anything changed.
Imports ixledor.database

Namespace data

    Partial Public Class timetracking
        Public Class Shiftshedule_Type_Config
            Implements IObserver

            ''' <summary>
            ''' cls_Value_Worth holds the type's own row, and its Id is the value pus_Fill matches
            ''' against ID_Worth to find the models.
            ''' </summary>
            Public cls_Value_Worth As New system_config.cls_values
            Public List_Type_Config_Model As New List(Of Shiftshedule_Type_Config_Model)

            ''' <summary>
            ''' The parameterless constructor only sets Type. Id, client and location are left for
            ''' pus_New or pus_Fill to supply.
            ''' </summary>
            Public Sub New()
                Me.cls_Value_Worth.Type = "shiftshedule_type"
            End Sub

            ''' <summary>
            ''' This constructor gives the type a fresh Id at once, but unlike pus_New it does not
            ''' set isNew or run a fill.
            ''' </summary>
            Public Sub New(ByVal IDClient As Guid, ByVal IDLocation As Guid)
                With Me.cls_Value_Worth
                    .Id = Guid.NewGuid
                    .Id_client = IDClient
                    .Id_location = IDLocation
                    .Type = "shiftshedule_type"
                End With
            End Sub

            ''' <summary>
            ''' pus_New first fills from the new Guid, which clears the model list and calls
            ''' pus_AcceptChanges on cls_Value_Worth. Only then does it write the new values, so
            ''' isNew = True and the defaults set afterwards are not reset by that call.
            ''' </summary>
            Public Sub pus_New()

                Try
                    Dim neuGuid As Guid = Guid.NewGuid
                    cls_Value_Worth.Id = neuGuid
                    Me.pus_Fill(cls_Value_Worth.Id)
                    With cls_Value_Worth
                        ' Id is assigned again after the fill, so the object keeps neuGuid
                        ' whatever pus_fill_class wrote into it.
                        .Id = neuGuid
                        .Id_client = system_config.pcls_credentials.id_client
                        .Id_location = system_config.pcls_credentials.id_location
                        .Rating = 1
                        .Sequence = 0
                        .Unit = 0
                        .Type = "shiftshedule_type"
                        .isNew = True
                    End With

                Catch ex As Exception
                    Throw ex
                End Try
            End Sub

            Public Sub pus_Fill(ByVal idShiftsheduleType As Guid)
                Try
                    Dim whereCondition As New List(Of cls_item_value)
                    whereCondition.Add(New cls_item_value With {.item = "id", .value = idShiftsheduleType})
                    ' The list is cleared before loading, so repeated calls do not add the same
                    ' models twice.
                    Me.List_Type_Config_Model.Clear()
                    variables.cls_database_global.pus_fill_class(cls_Value_Worth, "tbl_sys_values", Nothing, whereCondition, Nothing, Nothing)
                    Me.cls_Value_Worth.pus_AcceptChanges()

                    ' The same WHERE entry is reused with only its column renamed. Its value stays
                    ' idShiftsheduleType, so the models are selected by ID_Worth = the type's id.
                    whereCondition(0).item = "ID_Worth"
                    variables.cls_database_global.pus_fill_class(Me.List_Type_Config_Model, "tbl_sys_worth_shiftshedule", Nothing, whereCondition, Nothing, Nothing, True)

                    ' Each model is accepted first and then fills itself, loading its own row
                    ' again together with its worktime configuration and worktime list.
                    For Each model In Me.List_Type_Config_Model
                        model.pus_AcceptChanges()
                        model.pus_Fill(model.Id)
                    Next
                Catch ex As Exception
                    Throw ex
                End Try
            End Sub

            ''' <summary>
            ''' The type row is saved and accepted before the models. Each model then saves itself
            ''' and its children and accepts its own changes.
            ''' </summary>
            Public Sub pus_Save()
                Try
                    Dim whereCondition As New List(Of cls_item_value)
                    whereCondition.Add(New cls_item_value With {.item = "id", .value = cls_Value_Worth.Id})
                    variables.cls_database_global.pus_save_class(cls_Value_Worth, "tbl_sys_values", Nothing, whereCondition, False)
                    Me.cls_Value_Worth.pus_AcceptChanges()

                    For Each model In Me.List_Type_Config_Model
                        model.pus_Save()
                    Next
                Catch ex As Exception
                    Throw ex
                End Try
            End Sub

            Public Function puf_getChangeState() As Boolean
                Try
                    'Worthchanges : Allgemeine Infos des Types wurden geändert; alles außer vom Typ abhängige Modelleinstellungen 
                    If Me.cls_Value_Worth.puf_getChangestate Then
                        Return True
                    End If

                    'Modelchanges: Werte in der Liste der Modelle haben sich geändert wie Sollarbeitszeit, Pause, Pausensets,..
                    If variables.cls_database_global.puf_Get_ChangeState(Me.List_Type_Config_Model) Then
                        Return True
                    End If

                    Return False

                Catch ex As Exception
                    Throw ex
                End Try
            End Function

            Public Sub updateObserver() Implements IObserver.updateObserver

            End Sub
        End Class

        Partial Public Class Shiftshedule_Type_Config_Model
            Inherits cls_functions
            Implements IObserver

            Private _id As Guid
            Private _id_worth As Guid

            Private _name As String
            Private _description As String
            Private _default As Boolean

            Public Property Id() As Guid
                Get
                    Return _id
                End Get
                Set(ByVal Value As Guid)
                    prs_Property_Changed(_id, Value, "Id")
                End Set
            End Property

            Public Property Id_Worth() As Guid
                Get
                    Return _id_worth
                End Get
                Set(ByVal Value As Guid)
                    prs_Property_Changed(_id_worth, Value, "Id_Worth")
                End Set
            End Property

            Public Property name() As String
                Get
                    Return _name
                End Get
                Set(ByVal Value As String)
                    prs_Property_Changed(_name, Value, "name")
                End Set
            End Property

            Public Property description() As String
                Get
                    Return _description
                End Get
                Set(ByVal Value As String)
                    prs_Property_Changed(_description, Value, "description")
                End Set
            End Property

            Public Property [Default]() As Boolean
                Get
                    Return _default
                End Get
                Set(ByVal Value As Boolean)
                    prs_Property_Changed(_default, Value, "Default")
                End Set
            End Property

            Public cls_worktime_config As New cls_worktime_configuration
            Public List_Worktime As New List(Of cls_worktime)

            ''' <summary>
            ''' pus_New writes _id and _id_worth straight into the fields, bypassing
            ''' prs_Property_Changed, and marks both the model and its configuration with isNew.
            ''' </summary>
            Public Sub pus_New(ByVal idWorth As Guid)

                Try
                    _id = Guid.NewGuid
                    _id_worth = idWorth
                    Me.isNew = True


                    With cls_worktime_config
                        .Id = Guid.NewGuid
                        .Id_owner = _id
                        .isNew = True
                        .Worktime_week = True
                        .Worktime_fixed = True
                        .Breaktime_fixed = True
                    End With

                    ' The enum values passed here match the three flags set just above. The list
                    ' is built for owner _id with Nothing in place of the model object and a count
                    ' of 7.
                    List_Worktime = cls_worktime.pusf_Fill_List_Worktime(_id, Nothing, cls_worktime_configuration.Worktime_Type.Worktime_Week, cls_worktime_configuration.Worktime_Model.Worktime_Fixed, cls_worktime_configuration.Worktime_Model.Breaktime_Fixed, 7)
                Catch ex As Exception
                    Throw ex
                End Try

            End Sub

            Public Sub pus_Save()

                Try

                    Dim whereCondition As New List(Of cls_item_value)
                    whereCondition.Add(New cls_item_value With {.item = "ID", .value = _id})
                    variables.cls_database_global.pus_save_class(Me, "tbl_sys_worth_shiftshedule", Nothing, whereCondition, False)

                    ' The WHERE entry keeps its column "ID" and only gets a new value, so the
                    ' configuration row is saved by its own Id, while pus_Fill finds it by
                    ' ID_owner.
                    whereCondition(0).value = cls_worktime_config.Id
                    variables.cls_database_global.pus_save_class(cls_worktime_config, "tbl_md_worktime_configuration", Nothing, whereCondition, False)

                    For Each worktimeItem In List_Worktime
                        worktimeItem.pus_Save()
                    Next

                    ' Accepting last clears isChanged and isNew on the model, its configuration
                    ' and every worktime item, through the override below.
                    Me.pus_AcceptChanges()
                Catch ex As Exception
                    Throw ex
                End Try
            End Sub

            Public Sub pus_Fill(ByVal idModel As Guid)

                Try
                    Dim whereCondition As New List(Of cls_item_value)
                    whereCondition.Add(New cls_item_value With {.item = "ID", .value = idModel})
                    variables.cls_database_global.pus_fill_class(Me, "tbl_sys_worth_shiftshedule", Nothing, whereCondition, Nothing, Nothing)

                    ' Renaming the entry to ID_owner keeps the value idModel, so the configuration
                    ' is looked up by the model that owns it.
                    whereCondition(0).item = "ID_owner"
                    variables.cls_database_global.pus_fill_class(cls_worktime_config, "tbl_md_worktime_configuration", Nothing, whereCondition, Nothing, Nothing)


                    ' Accepting before the check below means a default configuration created there
                    ' still carries isNew = True afterwards.
                    Me.pus_AcceptChanges()

                    With Me.cls_worktime_config

                        ' If the fill left the configuration without an Id, one is built with the
                        ' same defaults pus_New uses and is owned by idModel.
                        If .Id = Guid.Empty Then
                            .Id = Guid.NewGuid
                            .Id_owner = idModel
                            .Worktime_week = True
                            .Worktime_fixed = True
                            .Breaktime_fixed = True
                            .isNew = True
                        End If


                    End With

                    ' The worktime list is rebuilt from the configuration's type and models,
                    ' whether loaded or defaulted, with this model passed in and a count of 7.
                    Me.List_Worktime = cls_worktime.pusf_Fill_List_Worktime(idModel, Me, cls_worktime_config.puf_Worktime_Type, cls_worktime_config.puf_Worktime_Model, cls_worktime_config.puf_Breaktime_Model, 7)


                Catch ex As Exception
                    Throw ex
                End Try

            End Sub

            ''' <summary>
            ''' The model's flags are cleared directly, and the call then cascades to
            ''' cls_worktime_config and to each List_Worktime item, so one call resets the whole
            ''' model tree.
            ''' </summary>
            Public Overrides Sub pus_AcceptChanges()
                Try
                    Me.isChanged = False
                    Me.isNew = False
                    Me.cls_worktime_config.pus_AcceptChanges()
                    For Each item In Me.List_Worktime
                        item.pus_AcceptChanges()
                    Next
                Catch ex As Exception
                    Throw ex
                End Try
            End Sub


        End Class

    End Class

End Namespace
