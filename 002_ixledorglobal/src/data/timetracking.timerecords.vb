Imports System.Data.SqlClient
Imports ixledor.database
Imports ixledor.global.variables
Imports ixledor.global.data.timetracking.cls_worktime.TimeTrackingRecord

Namespace data
Partial Public Class timetracking
    <Serializable()>
    Partial Public Class TimeRecords
        Inherits cls_functions

        ''' <summary>
        ''' Saved as the key column ID: pus_Fill and pus_Save both find the row in
        ''' tbl_td_timerecords by this value.
        ''' </summary>
        Private _id As Guid
        Public Property Id As Guid
            Get
                Return _id
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_id, value, "Id")
            End Set
        End Property

        ''' <summary>
        ''' prs_set_State reads this field directly to find the employee's earlier record and the
        ''' rows it updates, so it must be set before pus_Save.
        ''' </summary>
        Private _id_employee As Guid
        Public Property Id_employee As Guid
            Get
                Return _id_employee
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_id_employee, value, "Id_employee")
            End Set
        End Property

        Private _id_device As Guid
        Public Property Id_device As Guid
            Get
                Return _id_device
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_id_device, value, "Id_device")
            End Set
        End Property

        Private _id_timebooking As Guid
        Public Property Id_Timebooking As Guid
            Get
                Return _id_timebooking
            End Get
            Set(ByVal value As Guid)
                prs_Property_Changed(_id_timebooking, value, "Id_Timebooking")
            End Set
        End Property

        ''' <summary>
        ''' _date, _time and _datetime hold one moment in three forms. The Date, Time and Datetime
        ''' setters keep them in step by writing the other fields directly.
        ''' </summary>
        Private _date As Date
        Public Property [Date] As Date
            Get
                Return _date
            End Get
            Set(ByVal value As Date)
                ' Changing the date also rebuilds the combined _datetime.
                If value <> _date Then
                    prs_Property_Changed(_date, value, "Date")
                    ' _datetime is written as a field, not through Datetime, so that setter cannot
                    ' run and overwrite _date and _time again. ToShortDateString drops any time
                    ' part left in _date by the Datetime setter, and the text is parsed back in
                    ' the current culture. For example, _time 07:30:00 gives that date at 07:30.
                    _datetime = CDate(_date.ToShortDateString & " " & _time.ToString)
                End If
            End Set
        End Property

        Private _time As TimeSpan
        Public Property Time As TimeSpan
            Get
                Return _time
            End Get
            Set(ByVal value As TimeSpan)
                If value <> _time Then
                    prs_Property_Changed(_time, value, "Time")
                    ' The date part comes from the current _datetime, not from _date. On a fresh
                    ' object it is therefore the date of DateTime.MinValue until Date is set,
                    ' which then rebuilds _datetime from both parts.
                    _datetime = CDate(_datetime.ToShortDateString & " " & _time.ToString)
                End If
            End Set
        End Property

        Private _state As Integer
        Public Property State As Integer
            Get
                Return _state
            End Get
            Set(ByVal value As Integer)
                prs_Property_Changed(_state, value, "State")
            End Set
        End Property

        Private _cardnumber As String
        Public Property Cardnumber As String
            Get
                Return _cardnumber
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_cardnumber, value, "Cardnumber")
            End Set
        End Property

        ''' <summary>
        ''' Writing this field directly skips change tracking and the sync of _date and _time.
        ''' </summary>
        Public _datetime As System.DateTime
        ''' <summary>
        ''' prs_set_State uses this value to find the employee's earlier record and the rows whose
        ''' State it swaps, so it must be final before pus_Save.
        ''' </summary>
        Public Property Datetime As System.DateTime
            Get
                Return _datetime
            End Get
            Set(ByVal value As System.DateTime)
                If value <> _datetime Then
                    prs_Property_Changed(_datetime, value, "Datetime")
                    ' The time is taken from the hours, minutes and seconds of the value. _date keeps
                    ' the full value, including the time part.
                    _time = New TimeSpan(_datetime.Hour, _datetime.Minute, _datetime.Second)
                    _date = _datetime
                End If
            End Set
        End Property

        Private _description As String
        Public Property Description As String
            Get
                Return _description
            End Get
            Set(ByVal value As String)
                prs_Property_Changed(_description, value, "Description")
            End Set
        End Property

        Private _type As Integer
        Public Property Type As Integer
            Get
                Return _type
            End Get
            Set(ByVal value As Integer)
                prs_Property_Changed(_type, value, "Type")
            End Set
        End Property

        Private _booking_datetime As Date
        ''' <summary>
        ''' The import converters build this value from Time and Date. Together with the card
        ''' number, it is the duplicate check that decides whether a converted record is saved.
        ''' </summary>
        Public Property booking_datetime As Date
            Get
                Return _booking_datetime
            End Get
            Set(ByVal value As Date)
                If value <> _booking_datetime Then
                    prs_Property_Changed(_booking_datetime, value, "booking_datetime")
                End If
            End Set
        End Property

        Private _inactive As Boolean
        Public Property Inactive As Boolean
            Get
                Return _inactive
            End Get
            Set(ByVal value As Boolean)
                prs_Property_Changed(_inactive, value, "Inactive")

                ' Setting Inactive to True also sets State to INACTIVE. Setting it to False leaves
                ' State unchanged.
                If value Then
                    ' This goes through the State property, so the change is tracked. The next
                    ' pus_Save then sees a State that differs from the stored one and runs
                    ' prs_set_State.
                    State = TimeTrackingRecordStates.INACTIVE
                End If
            End Set
        End Property

        ''' <summary>
        ''' Loads this instance in place from the tbl_td_timerecords row whose ID equals idRecord.
        ''' </summary>
        Public Sub pus_Fill(idRecord As Guid)
            Try
                Dim lst_filters As New List(Of cls_item_value)
                lst_filters.Add(New cls_item_value With {.item = "ID", .value = idRecord})
                cls_database_global.pus_fill_class(Me,
                                                  "tbl_td_timerecords",
                                                  Nothing,
                                                  lst_filters,
                                                  Nothing,
                                                  Nothing)
                ' Accepting changes right after loading means the loaded values do not count as
                ' changes.
                pus_AcceptChanges()
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Validation and swapping run before the row is written. If prs_set_State throws for a
        ''' repeated State, nothing is saved and the pending changes stay.
        ''' </summary>
        Public Sub pus_Save()
            Try
                ' Or evaluates both sides, so the stored record is read from the database even for
                ' a new record.
                If prs_get_StateChanges() Or isNew Then
                    prs_set_State()
                End If

                Dim lst_filters As New List(Of cls_item_value)
                lst_filters.Add(New cls_item_value With {.item = "ID", .value = Id})
                cls_database_global.pus_save_class(Of TimeRecords)(Me,
                                           "tbl_td_timerecords",
                                           Nothing,
                                           lst_filters,
                                           False)

                ' Accepting after the write makes the saved values the new baseline for change
                ' tracking.
                pus_AcceptChanges()
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Reloads the stored record by Id and compares only State, which costs one database read
        ''' per save.
        ''' </summary>
        Private Function prs_get_StateChanges() As Boolean
            Try
                ' A separate instance is loaded, so this record's unsaved values and its change
                ' tracking stay untouched.
                Dim cls_timerecord As New TimeRecords
                cls_timerecord.pus_Fill(Id)

                ' Any difference counts: stored State 1 and current State 0 returns True. Only
                ' State is compared, so edits to other fields alone never reach prs_set_State
                ' unless isNew is set.
                If cls_timerecord.State <> State Then
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Function


    End Class

End Class
End Namespace
