' Holds one set of switches per client and location that decide which time-calculation exceptions
' are shown, and loads or stores them as a row of tbl_sys_timecalculation_configuration. pus_Fill
' counts the rows for the client and location pair. When a row exists it fills the object from it,
' and otherwise it writes the current values under those keys. pus_Save writes the object back
' under the _id_client and _id_location it currently holds. Every property setter goes through
' prs_Property_Changed from cls_functions, and both methods end with pus_AcceptChanges.
Imports ixledor.database

Namespace data

    Partial Public Class timetracking
        Partial Public Class cls_timecalculation_configuration
            Inherits cls_functions

            ''' <summary>
            ''' All eight Show_exception properties share one shape: the getter returns the backing
            ''' field, and the setter hands the field, the new value and the property name to
            ''' prs_Property_Changed. There is no guard, so False is stored just like True.
            ''' </summary>
            Property Show_exception_duplicate_booking() As Boolean
                Get
                    Return _show_exception_duplicate_booking
                End Get
                Set(ByVal Value As Boolean)
                    prs_Property_Changed(_show_exception_duplicate_booking, Value, "Show_exception_duplicate_booking")
                End Set
            End Property

            Property Show_exception_automatic_booking_break() As Boolean
                Get
                    Return _show_exception_automatic_booking_break
                End Get
                Set(ByVal Value As Boolean)
                    prs_Property_Changed(_show_exception_automatic_booking_break, Value, "Show_exception_automatic_booking_break")
                End Set
            End Property

            Property Show_exception_no_break_booking() As Boolean
                Get
                    Return _show_exception_no_break_booking
                End Get
                Set(ByVal Value As Boolean)
                    prs_Property_Changed(_show_exception_no_break_booking, Value, "Show_exception_no_break_booking")
                End Set
            End Property

            Property Show_exception_incomplete_booking_work() As Boolean
                Get
                    Return _show_exception_incomplete_booking_work
                End Get
                Set(ByVal Value As Boolean)
                    prs_Property_Changed(_show_exception_incomplete_booking_work, Value, "Show_exception_incomplete_booking_work")
                End Set
            End Property

            Property Show_exception_incomplete_booking_break() As Boolean
                Get
                    Return _show_exception_incomplete_booking_break
                End Get
                Set(ByVal Value As Boolean)
                    prs_Property_Changed(_show_exception_incomplete_booking_break, Value, "Show_exception_incomplete_booking_break")
                End Set
            End Property

            Property Show_exception_too_much_break() As Boolean
                Get
                    Return _show_exception_too_much_break
                End Get
                Set(ByVal Value As Boolean)
                    prs_Property_Changed(_show_exception_too_much_break, Value, "Show_exception_too_much_break")
                End Set
            End Property

            Property Show_exception_not_enough_break() As Boolean
                Get
                    Return _show_exception_not_enough_break
                End Get
                Set(ByVal Value As Boolean)
                    prs_Property_Changed(_show_exception_not_enough_break, Value, "Show_exception_not_enough_break")
                End Set
            End Property

            Property Show_exception_not_present() As Boolean
                Get
                    Return _show_exception_not_present
                End Get
                Set(ByVal Value As Boolean)
                    prs_Property_Changed(_show_exception_not_present, Value, "Show_exception_not_present")
                End Set
            End Property

            ''' <summary>
            ''' The client and location arrive as parameters here. They are the only key used both
            ''' to look the row up and to create it.
            ''' </summary>
            Public Sub pus_Fill(ByVal idClient As Guid, ByVal idLocation As Guid)

                Try
                    Dim whereCondition As New List(Of cls_item_value)
                    whereCondition.Add(New cls_item_value With {.item = "id_client", .value = idClient})
                    whereCondition.Add(New cls_item_value With {.item = "id_location", .value = idLocation})

                    ' Any count above 0 takes the fill branch. A count of 0, for example a
                    ' location opened for the first time, takes the Else branch, which writes the
                    ' object's current flag values as the row.
                    If (variables.cls_database_global.puf_select_aggregate(Of Integer)("*", "tbl_sys_timecalculation_configuration", whereCondition, IDatabase.aggregate_type.Count)) > 0 Then
                        variables.cls_database_global.pus_fill_class(Me, "tbl_sys_timecalculation_configuration", Nothing, whereCondition, Nothing, Nothing)
                    Else
                        ' The keys are written straight into the fields, not through the setters,
                        ' so they are already on the object when pus_save_class writes it.
                        _id_client = idClient
                        _id_location = idLocation
                        variables.cls_database_global.pus_save_class(Me, "tbl_sys_timecalculation_configuration", Nothing, whereCondition, False)
                    End If

                    ' This runs after either branch, so the object leaves pus_Fill in the same
                    ' accepted state whether it was loaded or newly written.
                    Me.pus_AcceptChanges()

                Catch ex As Exception
                    Throw ex
                End Try
            End Sub

            Public Sub pus_Save()

                Try
                    Dim whereCondition As New List(Of cls_item_value)
                    ' pus_Save takes its key from the fields rather than from parameters, so it
                    ' writes to whichever client and location the object last held.
                    whereCondition.Add(New cls_item_value With {.item = "id_client", .value = _id_client})
                    whereCondition.Add(New cls_item_value With {.item = "id_location", .value = _id_location})

                    variables.cls_database_global.pus_save_class(Me, "tbl_sys_timecalculation_configuration", Nothing, whereCondition, False)

                    ' Changes are accepted only after pus_save_class returns, so a failing save
                    ' leaves the change state as it was.
                    Me.pus_AcceptChanges()
                Catch ex As Exception
                    Throw ex
                End Try
            End Sub
        End Class

    End Class

End Namespace
