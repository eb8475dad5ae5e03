Imports ixledor.database
Imports ixledor.global.variables
Imports ixledor.global.data.staff

Namespace data
Partial Public Class timetracking
    ''' <summary>
    ''' One row in tbl_sys_timetracking_protocol per booking exception, later forwarded as notices.
    ''' </summary>
    Public Class cls_timetracking_protocol
        Inherits cls_functions

        ''' <summary>
        ''' Each instance gets its own new Id, so a new row needs no key set by the caller.
        ''' </summary>
        Private _id As Guid = Guid.NewGuid  'id of class
        ''' <summary>
        ''' Every setter in this class hands its backing field, the new value and the property name
        ''' to the inherited prs_Property_Changed instead of assigning the field itself, so whatever
        ''' should happen on a change is decided there.
        ''' </summary>
        Public Property Id As Guid
            Get
                Return _id
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_id, value, "Id")
            End Set
        End Property

        Private _id_employee As Guid
        Public Property Id_employee As Guid
            Get
                Return _id_employee
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_id_employee, value, "Id_employee")
            End Set
        End Property

        ''' <summary>
        ''' The only writer shown here fills this from the booking's Id_shiftshedule, so a lookup by
        ''' a booking's own Id would not find these rows.
        ''' </summary>
        Private _id_cls_timebooking As Guid
        Public Property Id_cls_timebooking As Guid
            Get
                Return _id_cls_timebooking
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_id_cls_timebooking, value, "Id_cls_timebooking")
            End Set
        End Property

        ''' <summary>
        ''' Kept as text; the writer converts the employee's Number with ToString before storing it.
        ''' </summary>
        Private _employee_number As String
        Public Property Employee_number As String
            Get
                Return _employee_number
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_employee_number, value, "Employee_number")
            End Set
        End Property

        ''' <summary>
        ''' Holds first name, a space and last name, and the polling loop puts it in front of
        ''' Message in each notice text.
        ''' </summary>
        Private _employee_name As String
        Public Property Employee_name As String
            Get
                Return _employee_name
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_employee_name, value, "Employee_name")
            End Set
        End Property

        ''' <summary>
        ''' Together with Id_employee and Fail_number this date is the key that
        ''' prss_write_timetracking_protocol counts before inserting, using the lowercase names of
        ''' these properties as filter items.
        ''' </summary>
        Private _timebooking_date As Date
        Public Property Timebooking_date As Date
            Get
                Return _timebooking_date
            End Get
            Set(ByVal value As Date)
                prs_Property_Changed(_timebooking_date, value, "Timebooking_date")
            End Set
        End Property

        ''' <summary>
        ''' Starts at 0 and is copied from the booking's Fail_number, so it is part of the duplicate
        ''' key as well.
        ''' </summary>
        Private _fail_number As Integer = 0
        Public Property Fail_number As Integer
            Get
                Return _fail_number
            End Get
            Set(ByVal value As Integer)
                prs_Property_Changed(_fail_number, value, "Fail_number")
            End Set
        End Property

        Private _message As String
        Public Property Message As String
            Get
                Return _message
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_message, value, "Message")
            End Set
        End Property

        ''' <summary>
        ''' True marks rows that still have to be forwarded to the infocenter.
        ''' </summary>
        Private _send_to_infocenter As Boolean = False
        ''' <summary>
        ''' Rows are created with the caller's send value and set back to False by
        ''' puss_send_messages_to_infocenter as soon as a pass loads them.
        ''' </summary>
        Public Property Send_to_infocenter As Boolean
            Get
                Return _send_to_infocenter
            End Get
            Set(ByVal value As Boolean)
                prs_Property_Changed(_send_to_infocenter, value, "Send_to_infocenter")
            End Set
        End Property

        ''' <summary>
        ''' Taken from the local clock when the object is constructed, so it records when the
        ''' protocol object was built rather than when it was saved.
        ''' </summary>
        Private _creation_date As Date = Date.Now
        Public Property Creation_date As Date
            Get
                Return _creation_date
            End Get
            Set(ByVal value As Date)
                prs_Property_Changed(_creation_date, value, "Creation_date")
            End Set
        End Property

        ''' <summary>
        ''' Writes only when no row exists yet for this employee, date and fail number. A second
        ''' message for the same combination is dropped.
        ''' </summary>
        Public Shared Sub prss_write_timetracking_protocol(timebooking As cls_time_booking,
                                                    message As String,
                                                    send As Boolean)
            Try
                ' A null booking is ignored without error; nothing is counted or written.
                If timebooking IsNot Nothing Then
                    Dim lst_filters As New List(Of cls_item_value)
                    lst_filters.Add(New cls_item_value With {.item = "id_employee", .value = timebooking.Id_employee})
                    lst_filters.Add(New cls_item_value With {.item = "timebooking_date", .value = timebooking.Date})
                    lst_filters.Add(New cls_item_value With {.item = "fail_number", .value = timebooking.Fail_number})
                    ' Counts matching rows with count(*) over the three filters and reads the
                    ' result as an Integer.
                    Dim int_number_of_entries As Integer = cls_database_global.puf_select_aggregate(Of Integer)("*", "tbl_sys_timetracking_protocol", lst_filters, IDatabase.aggregate_type.count_star)
                    ' Example: if the employee already has a row for that date with fail number 2,
                    ' the count is 1 and a new message for fail number 2 is dropped, even if its
                    ' text differs.
                    If int_number_of_entries = 0 Then
                        Dim cls_employee As New cls_employee
                        ' The same list is reused for the employee lookup, so it must be cleared
                        ' first or the three protocol filters would also be applied to
                        ' tbl_md_employee.
                        lst_filters.Clear()
                        lst_filters.Add(New cls_item_value With {.item = "id", .value = timebooking.Id_employee})
                        ' Number and name are copied into the protocol, so the notices later need
                        ' no employee lookup.
                        cls_database_global.pus_fill_class(cls_employee, "tbl_md_employee", Nothing, lst_filters, Nothing, Nothing)

                        Dim obj_protocol As New cls_timetracking_protocol
                        With obj_protocol
                            ' isNew is True for this freshly built object, while the polling loop
                            ' sets it to False on rows it loaded before saving them by id.
                            .isNew = True
                            .Id_employee = timebooking.Id_employee
                            ' The schedule id is stored as the timebooking reference.
                            .Id_cls_timebooking = timebooking.Id_shiftshedule
                            ' If no employee row matches the id, cls_employee keeps whatever
                            ' values its constructor gives, and those end up in the number and
                            ' name.
                            .Employee_number = cls_employee.Number.ToString
                            .Employee_name = cls_employee.Firstname & " " & cls_employee.Name
                            .Timebooking_date = timebooking.Date
                            .Fail_number = timebooking.Fail_number
                            .Message = message
                            ' This flag decides whether the polling loop ever forwards the row;
                            ' rows written with False are stored but never turned into notices by
                            ' it.
                            .Send_to_infocenter = send
                        End With
                        ' No update fields are passed here, unlike the save in the polling loop,
                        ' which matches existing rows on id.
                        cls_database_global.pus_save_class(Of cls_timetracking_protocol)(obj_protocol,
                                                                                         "tbl_sys_timetracking_protocol",
                                                                                         Nothing,
                                                                                         Nothing,
                                                                                         False)
                    End If
                End If


            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Endless polling loop. It only returns by an exception, so it blocks the thread that
        ''' calls it.
        ''' </summary>
        Public Shared Sub puss_send_messages_to_infocenter()
            ' These are declared once but rebuilt on every pass, so no protocols or users carry
            ' over from one minute to the next.
            Dim obj_lst_filters As List(Of cls_item_value)
            Dim obj_list_protocols As List(Of cls_timetracking_protocol)
            Dim lst_update_fields As List(Of String)
            Dim _list_users As List(Of Infocenter_User)
            Try
                Do
                    obj_lst_filters = New List(Of cls_item_value)
                    ' Only rows whose flag is still True are loaded, which is what keeps a
                    ' protocol from being forwarded twice.
                    obj_lst_filters.Add(New cls_item_value With {.item = "send_to_infocenter", .value = True})
                    obj_list_protocols = New List(Of cls_timetracking_protocol)

                    cls_database_global.pus_fill_class(obj_list_protocols,
                                                   "tbl_sys_timetracking_protocol",
                                                   Nothing,
                                                   obj_lst_filters,
                                                   Nothing,
                                                   Nothing,
                                                   True)

                    ' The flags are cleared and saved before any notice is created. If creating a
                    ' notice fails, those protocols are not picked up again.
                    For Each item As cls_timetracking_protocol In obj_list_protocols
                        With item
                            ' Clearing the flag in memory is what lets the following save mark
                            ' these rows as handled in the table.
                            .Send_to_infocenter = False
                            .isNew = False
                        End With
                    Next
                    lst_update_fields = New List(Of String)
                    ' The update is matched on id.
                    lst_update_fields.Add("id")
                    cls_database_global.pus_save_class(obj_list_protocols,
                                                       "tbl_sys_timetracking_protocol",  'table name
                                                       Nothing,
                                                       lst_update_fields,
                                                       Nothing,
                                                       False)

                    '1. get list of active user
                    _list_users = Infocenter_User.pusf_fill_list()
                    '2. Create infocenter message for authorized user
                    If _list_users IsNot Nothing Then
                        ' One connection object is created per pass and shared by every notice
                        ' save in that pass; notices are written through it rather than through
                        ' cls_database_global.
                        Dim db As New Database_Mssql(cls_database_global.conn_str, Nothing)
                        For Each protocol As cls_timetracking_protocol In obj_list_protocols
                            ' One notice per protocol for each user with the timetracking right.
                            ' Example: 3 protocols and 2 authorised users give 6 rows.
                            For Each _user As Infocenter_User In _list_users
                                ' Users without the timetracking right are skipped, so if no user
                                ' has it the protocols are still cleared but no notice is written.
                                If _user.timetracking Then
                                    Dim obj_infocenter As New infocenter
                                    With obj_infocenter
                                        ' Each notice gets a fresh Guid, which is also the only
                                        ' value in its save filter.
                                        .id = Guid.NewGuid
                                        .id_user = _user.Id_user
                                        ' Example: an employee name "Ann Lee" and message "late
                                        ' booking" give the notice text "Ann Lee - late booking".
                                        .message = protocol.Employee_name & " - " & protocol.Message
                                        ' The fixed creator text marks every notice produced by
                                        ' this loop.
                                        .creator = "TIMETRACKING"
                                        .isNew = True
                                    End With

                                    Dim lst_infocenter_filters As New List(Of cls_item_value)
                                    ' The filter holds only the id just generated for this notice.
                                    lst_infocenter_filters.Add(New cls_item_value With {.item = "id", .value = obj_infocenter.id})
                                    db.pus_save_class(Of infocenter)(obj_infocenter,
                                                                "tbl_sys_infocenter",
                                                                Nothing,
                                                                lst_infocenter_filters,
                                                                False)
                                End If
                            Next
                        Next
                    End If
                    ' 60000 ms, so one pass per minute.
                    System.Threading.Thread.Sleep(60000)   'make a loop with all 1 minutes
                Loop
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
    End Class
End Class
End Namespace
