Imports ixledor.database
Imports ixledor.global.data.timetracking

Namespace data
''' <summary>
''' Only a container. Every type below is nested inside it, so code outside reaches them through
''' staff, as in staff.cls_employee or staff.cls_department.
''' </summary>
Public Class staff

    ''' <summary>
    ''' Employee master record from tbl_md_employee, together with the child collections it owns. It
    ''' is both an observer and an observer subject: other observers register through AddObserver
    ''' and are called by NotifyObserver, while its own updateObserver does nothing unless a
    ''' subclass overrides it. The class is marked Serializable, so every field it holds, including
    ''' the child lists, must itself be serializable for serialization to succeed.
    ''' </summary>
    <Serializable()> Public Class cls_employee
        Inherits database.cls_functions
        Implements IObserver, IObserver_Subject


        ''' <summary>
        ''' Key of the employee row. pus_Fill and pus_Save match tbl_md_employee on it, and the
        ''' worktime configuration copies it into Id_owner.
        ''' </summary>
        Private _id As Guid
        Public Property id As Guid
            Get
                Return _id
            End Get
            Set(value As Guid)
                ' The setter never writes _id itself. It hands the field, the new value and the
                ' property's own name to prs_Property_Changed from the base class, as every
                ' tracked property in this document does. Any change tracking therefore lives in
                ' that method, and the name string has to stay in step with the property name.
                Me.prs_Property_Changed(Me._id, value, "id")
            End Set
        End Property


        ''' <summary>
        ''' Foreign keys to client, location and department. The two-argument constructor fills
        ''' client and location; department and the other Guid fields keep Guid.Empty, the default
        ''' for Guid, until they are set.
        ''' </summary>
        Private _id_client As Guid
        Private _id_location As Guid
        Private _id_department As Guid

        ''' <summary>
        ''' The two-argument constructor sets id_user to Guid.Empty explicitly; the job name key is
        ''' left at its default.
        ''' </summary>
        Private _id_job_name As Guid
        Private _id_user As Guid
        Private _number As Integer

        ''' <summary>
        ''' The salutation is stored as an integer code; the two-argument constructor sets it to 0.
        ''' </summary>
        Private _salutation As Integer
        Private _name As String
        Private _firstname As String
        Private _street As String
        Private _postcode As String
        Private _town As String
        Private _telephone As String
        Private _telefax As String
        Private _mobile As String
        Private _email As String

        ''' <summary>
        ''' These dates are Nullable, so an employee can exist without a birthday, trial end or exit
        ''' date. Only Entry_date gets a value in the two-argument constructor, and that value is
        ''' DateTime.Now, including the time of day.
        ''' </summary>
        Private _birthday As Nullable(Of DateTime)
        Private _entry_date As Nullable(Of DateTime)     'Eintrittsdatum

        Private _test_period_to As Nullable(Of DateTime) 'Probezeit bis
        Private _exit_date As Nullable(Of DateTime)      'Austrittsdatum

        Private _exit_reason As String              'Austrittgrund

        Private _inactive As Boolean
        Private _short_sign As String               'Kürzel

        'Privilegien
        Private _authority As String                'Kompetenz

        ''' <summary>
        ''' The daily and weekly regular working times are two independent Decimal values. Nothing
        ''' in this class derives one from the other, so each has to be set on its own.
        ''' </summary>
        Private _regular_worktime_day As Decimal    'Tägliche Regelarbeitszeit
        Private _regular_worktime_week As Decimal   'Wöchentliche Regelarbeitszeit

        ''' <summary>
        ''' Held as a Decimal, so values that are not whole numbers can be stored.
        ''' </summary>
        Private _vacacion_per_year As Decimal

        ''' <summary>
        ''' Internal contact fields, kept separate from _telephone, _mobile and _email above and
        ''' exposed through their own properties.
        ''' </summary>
        Private _telephone_intern As String
        Private _mobile_intern As String
        Private _email_intern As String

        Private _country As String

        Private _comment As String

        ''' <summary>
        ''' This flag is only stored here. Add_Timecard takes its serial number from its argument
        ''' and does not read the flag.
        ''' </summary>
        Private _use_employeenumber_as_timecardnumber As Boolean

        ''' <summary>
        ''' A single group id on the employee row. It is separate from the dated history in
        ''' lst_employee_shiftshedulegroup, which is what puss_set_current_shiftshedulegroup_config
        ''' writes into tbl_td_shiftshedule.
        ''' </summary>
        Private _id_shiftshedule_group As Guid

        Private _employeenumber_intern As String

        ''' <summary>
        ''' Trainee and Assistance start as False on any new object; neither constructor changes
        ''' them.
        ''' </summary>
        Private _trainee As Boolean = False
        Private _assistance As Boolean = False

        ''' <summary>
        ''' Every statistic flag starts as True, and neither constructor touches them. A new
        ''' employee therefore has all of them switched on until a caller sets them or a fill loads
        ''' other values.
        ''' </summary>
        Private _statistic_vacacion_year As Boolean = True
        Private _statistic_vacacion_percent_holidayclaim As Boolean = True
        Private _statistic_vacacion_percent_workday As Boolean = True
        Private _statistic_sick_year As Boolean = True
        Private _statistic_sick_percent As Boolean = True
        Private _statistic_overtime As Boolean = True
        Private _statistic_confrontation As Boolean = True

        Private _domainname As String

        Private _timetracking As Boolean

        Private _statistic_lzk As Boolean = True
        Private _statistic_timebooking_overview As Boolean = True

        ''' <summary>
        ''' Created together with the object, so pus_Fill, pus_Save, puf_getChangestate and the
        ''' worktime load can use it without a null check. It only gets an Id and an owner from the
        ''' two-argument constructor or from pus_New.
        ''' </summary>
        Public cls_worktime_configuration As New timetracking.cls_worktime_configuration

        ''' <summary>
        ''' pus_Fill replaces this list with a new one, and prs_Save_Worktime saves it item by item.
        ''' Unlike the lists below, it has no delete list.
        ''' </summary>
        Public lst_worktime As New List(Of cls_worktime)
        ''' <summary>
        ''' Timecards and their pending-delete partner. Remove_Timecard moves a card from
        ''' lst_timecard to lst_timecard_delete; prs_Save_Timecard then deletes those rows and
        ''' empties the list.
        ''' </summary>
        Public lst_timecard As New List(Of cls_employee_timecard)
        Public lst_timecard_delete As New List(Of cls_employee_timecard)

        ''' <summary>
        ''' The power factor, sign and shift schedule group lists follow the same pattern of a list
        ''' plus a delete list. They take part in puf_getChangestate and AcceptChanges.
        ''' </summary>
        Public lst_power_factor As New List(Of cls_employee_power_factor)
        Public lst_power_factor_delete As New List(Of cls_employee_power_factor)

        Public lst_employee_sign As New List(Of cls_employee_sign)
        Public lst_employee_sign_delete As New List(Of cls_employee_sign)

        Public lst_employee_shiftshedulegroup As New List(Of cls_employee_shiftshedulegroup)
        Public lst_employee_shiftshedulegroup_delete As New List(Of cls_employee_shiftshedulegroup)

        ''' <summary>
        ''' Observers registered through AddObserver. Duplicates are allowed: an observer added
        ''' twice is notified twice, and one RemoveObserver call takes out only the first matching
        ''' entry, because List.Remove removes a single occurrence.
        ''' </summary>
        Private lst_observer As New List(Of IObserver)

        Enum Employee_Type
            Employee
            Group
        End Enum

        Public Property id_user As Guid
            Get
                Return Me._id_user
            End Get
            Set(value As Guid)
                Me.prs_Property_Changed(Me._id_user, value, "id_user")
            End Set
        End Property

        Public Property Number As Integer
            Get
                Return Me._number
            End Get
            Set(value As Integer)
                Me.prs_Property_Changed(Me._number, value, "Number")
            End Set
        End Property


        Public Property Salutation As Integer
            Get
                Return Me._salutation
            End Get
            Set(value As Integer)
                Me.prs_Property_Changed(Me._salutation, value, "Salutation")
            End Set
        End Property
        Public Property Name As String
            Get
                Return Me._name
            End Get
            Set(value As String)
                Me.prs_Property_Changed(Me._name, value, "Name")
            End Set
        End Property
        Public Property Firstname As String
            Get
                Return Me._firstname
            End Get
            Set(value As String)
                Me.prs_Property_Changed(Me._firstname, value, "Firstname")
            End Set
        End Property
        Public Property Street As String
            Get
                Return Me._street
            End Get
            Set(value As String)
                Me.prs_Property_Changed(Me._street, value, "Street")
            End Set
        End Property
        Public Property Postcode As String
            Get
                Return Me._postcode
            End Get
            Set(value As String)
                Me.prs_Property_Changed(Me._postcode, value, "Postcode")
            End Set
        End Property
        Public Property Town As String
            Get
                Return Me._town
            End Get
            Set(value As String)
                Me.prs_Property_Changed(Me._town, value, "Town")
            End Set
        End Property
        Public Property Telephone As String
            Get
                Return Me._telephone
            End Get
            Set(value As String)
                Me.prs_Property_Changed(Me._telephone, value, "Telephone")
            End Set
        End Property
        Public Property Telefax As String
            Get
                Return Me._telefax
            End Get
            Set(value As String)
                Me.prs_Property_Changed(Me._telefax, value, "Telefax")
            End Set
        End Property
        Public Property Mobile As String
            Get
                Return Me._mobile
            End Get
            Set(value As String)
                Me.prs_Property_Changed(Me._mobile, value, "Mobile")
            End Set
        End Property
        Public Property Email As String
            Get
                Return Me._email
            End Get
            Set(value As String)
                Me.prs_Property_Changed(Me._email, value, "Email")
            End Set
        End Property

        Public Property Birthday As Nullable(Of DateTime)
            Get
                Return Me._birthday
            End Get
            Set(value As Nullable(Of DateTime))
                Me.prs_Property_Changed(Me._birthday, value, "Birthday")
            End Set
        End Property
        Public Property Entry_date As Nullable(Of DateTime)
            Get
                Return Me._entry_date
            End Get
            Set(value As Nullable(Of DateTime))
                Me.prs_Property_Changed(Me._entry_date, value, "Entry_date")
            End Set
        End Property
        Public Property Test_Period_to As Nullable(Of DateTime)
            Get
                Return Me._test_period_to
            End Get
            Set(value As Nullable(Of DateTime))
                Me.prs_Property_Changed(Me._test_period_to, value, "Test_Period_to")
            End Set
        End Property
        Public Property Exit_date As Nullable(Of DateTime)
            Get
                ' Both branches return the stored value: a Nullable holding the date when one is
                ' set, otherwise the empty field itself.
                If Me._exit_date.HasValue Then
                    Return New DateTime?(Me._exit_date.Value)
                Else
                    Return Me._exit_date
                End If
            End Get
            Set(value As Nullable(Of DateTime))
                Me.prs_Property_Changed(Me._exit_date, value, "Exit_date")
            End Set
        End Property
        Public Property Inactive As Boolean
            Get
                Return Me._inactive
            End Get
            Set(value As Boolean)
                Me.prs_Property_Changed(Me._inactive, value, "Inactive")
            End Set
        End Property
        Public Property Short_sign As String
            Get
                Return Me._short_sign
            End Get
            Set(value As String)
                Me.prs_Property_Changed(Me._short_sign, value, "Short_sign")
            End Set
        End Property
        Public Property Authority As String
            Get
                Return Me._authority
            End Get
            Set(value As String)
                Me.prs_Property_Changed(Me._authority, value, "Authority")
            End Set
        End Property
        Public Property Id_client As Guid
            Get
                Return Me._id_client
            End Get
            Set(value As Guid)
                Me.prs_Property_Changed(Me._id_client, value, "Id_client")
            End Set
        End Property
        Public Property Id_location As Guid
            Get
                Return Me._id_location
            End Get
            Set(value As Guid)
                Me.prs_Property_Changed(Me._id_location, value, "Id_location")
            End Set
        End Property
        Public Property Id_department As Guid
            Get
                Return Me._id_department
            End Get
            Set(value As Guid)
                Me.prs_Property_Changed(Me._id_department, value, "Id_department")
            End Set
        End Property
        Public Property Regular_worktime_day As Decimal
            Get
                Return Me._regular_worktime_day
            End Get
            Set(value As Decimal)
                Me.prs_Property_Changed(Me._regular_worktime_day, value, "Regular_worktime_day")
            End Set
        End Property
        Public Property Vacacion_per_year As Decimal
            Get
                Return Me._vacacion_per_year
            End Get
            Set(value As Decimal)
                Me.prs_Property_Changed(Me._vacacion_per_year, value, "Vacacion_per_year")
            End Set
        End Property
        Public Property ID_Job_name() As Guid
            Get
                Return _id_job_name
            End Get
            Set(ByVal value As Guid)
                Me.prs_Property_Changed(_id_job_name, value, "ID_Job_name")
            End Set
        End Property


        Public Property Telephone_intern As String 'Telefon Betrieb 
            Get
                Return Me._telephone_intern
            End Get
            Set(value As String)
                Me.prs_Property_Changed(Me._telephone_intern, value, "Telephone_intern")
            End Set
        End Property
        Public Property Mobile_intern As String  'Mobil Betrieb
            Get
                Return Me._mobile_intern
            End Get
            Set(value As String)
                Me.prs_Property_Changed(Me._mobile_intern, value, "Mobile_intern")
            End Set
        End Property
        Public Property Email_intern As String 'Email Betrieb
            Get
                Return Me._email_intern
            End Get
            Set(value As String)
                Me.prs_Property_Changed(Me._email_intern, value, "Email_intern")
            End Set
        End Property

        Public Property Exit_reason As String
            Get
                Return Me._exit_reason
            End Get
            Set(value As String)
                Me.prs_Property_Changed(Me._exit_reason, value, "Exit_reason")
            End Set
        End Property
        Public Property Country As String
            Get
                Return Me._country
            End Get
            Set(value As String)
                Me.prs_Property_Changed(Me._country, value, "Country")
            End Set
        End Property

        Public Property Regular_worktime_week As Decimal
            Get
                Return _regular_worktime_week
            End Get
            Set(value As Decimal)
                Me.prs_Property_Changed(Me._regular_worktime_week, value, "Regular_worktime_week")
            End Set
        End Property


        Public Property Comment() As String
            Get
                Return _comment
            End Get
            Set(ByVal value As String)
                Me.prs_Property_Changed(_comment, value, "Comment")
            End Set
        End Property

        Public Property use_employeenumber_as_timecardnumber() As Boolean
            Get
                Return _use_employeenumber_as_timecardnumber
            End Get
            Set(ByVal value As Boolean)
                Me.prs_Property_Changed(_use_employeenumber_as_timecardnumber, value, "use_employeenumber_as_timecardnumber")
            End Set
        End Property

        Public Property id_shiftshedule_group As Guid
            Get
                Return Me._id_shiftshedule_group
            End Get
            Set(value As Guid)
                Me.prs_Property_Changed(Me._id_shiftshedule_group, value, "id_shiftshedule_group")
            End Set
        End Property

        Public Property Employeenumber_intern() As String
            Get
                Return _employeenumber_intern
            End Get
            Set(ByVal value As String)
                Me.prs_Property_Changed(_employeenumber_intern, value, "Employeenumber_intern")
            End Set
        End Property

        Public Property Trainee As Boolean
            Get
                Return Me._trainee
            End Get
            Set(Value As Boolean)
                Me.prs_Property_Changed(_trainee, Value, "Trainee")
            End Set
        End Property

        Public Property Assistance As Boolean
            Get
                Return Me._assistance
            End Get
            Set(Value As Boolean)
                Me.prs_Property_Changed(_assistance, Value, "Assistance")
            End Set
        End Property

        Public Property Statistic_vacacion_year As Boolean
            Get
                Return Me._statistic_vacacion_year
            End Get
            Set(value As Boolean)
                Me.prs_Property_Changed(Me._statistic_vacacion_year, value, "Statistic_vacacion_year")
            End Set
        End Property

        Public Property Statistic_vacacion_percent_holidayclaim As Boolean
            Get
                Return Me._statistic_vacacion_percent_holidayclaim
            End Get
            Set(value As Boolean)
                Me.prs_Property_Changed(Me._statistic_vacacion_percent_holidayclaim, value, "Statistic_vacacion_percent_holidayclaim")
            End Set
        End Property

        Public Property Statistic_vacacion_percent_workday As Boolean
            Get
                Return Me._statistic_vacacion_percent_workday
            End Get
            Set(value As Boolean)
                Me.prs_Property_Changed(Me._statistic_vacacion_percent_workday, value, "Statistic_vacacion_percent_workday")
            End Set
        End Property

        Public Property Statistic_sick_year As Boolean
            Get
                Return Me._statistic_sick_year
            End Get
            Set(value As Boolean)
                Me.prs_Property_Changed(Me._statistic_sick_year, value, "Statistic_sick_year")
            End Set
        End Property

        Public Property Statistic_sick_percent As Boolean
            Get
                Return Me._statistic_sick_percent
            End Get
            Set(value As Boolean)
                Me.prs_Property_Changed(Me._statistic_sick_percent, value, "Statistic_sick_percent")
            End Set
        End Property

        Public Property Statistic_overtime As Boolean
            Get
                Return Me._statistic_overtime
            End Get
            Set(value As Boolean)
                Me.prs_Property_Changed(Me._statistic_overtime, value, "Statistic_overtime")
            End Set
        End Property

        Public Property Statistic_confrontation As Boolean
            Get
                Return Me._statistic_confrontation
            End Get
            Set(value As Boolean)
                Me.prs_Property_Changed(Me._statistic_confrontation, value, "Statistic_confrontation")
            End Set
        End Property

        Public Property Statistic_lzk As Boolean
            Get
                Return Me._statistic_lzk
            End Get
            Set(value As Boolean)
                Me.prs_Property_Changed(Me._statistic_lzk, value, "Statistic_lzk")
            End Set
        End Property

        Public Property Statistic_timebooking_overview As Boolean
            Get
                Return Me._statistic_timebooking_overview
            End Get
            Set(value As Boolean)
                Me.prs_Property_Changed(Me._statistic_timebooking_overview, value, "Statistic_timebooking_overview")
            End Set
        End Property

        Public Property Domainname As String
            Get
                Return Me._domainname
            End Get
            Set(value As String)
                Me.prs_Property_Changed(Me._domainname, value, "Domainname")
            End Set
        End Property


        Public Property Timetracking As Boolean
            Get
                Return Me._timetracking
            End Get
            Set(Value As Boolean)
                Me.prs_Property_Changed(Me._timetracking, Value, "Timetracking")
            End Set
        End Property

        ''' <summary>
        ''' Sets only isNew. The id stays Guid.Empty and the worktime configuration keeps its
        ''' initial values until pus_New, a fill or a caller gives them an Id and an owner.
        ''' </summary>
        Public Sub New()
            Try
                Me.isNew = True
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Creates a brand-new employee for a client and a location: a fresh id, no user, active,
        ''' entry date now, salutation 0, and a new worktime configuration owned by this employee.
        ''' </summary>
        Public Sub New(ByVal id_client As Guid, id_location As Guid)
            Try
                ' The id must be assigned before the configuration block, because .Id_owner copies
                ' Me.id there. If the order were swapped, the configuration would point at
                ' Guid.Empty.
                Me.id = Guid.NewGuid
                Me.Id_client = id_client
                Me.Id_location = id_location
                Me.id_user = Guid.Empty
                Me.Inactive = False
                Me.Entry_date = DateTime.Now
                Me.Salutation = 0
                Me.isNew = True

                ' The configuration starts with Worktime_week, Worktime_fixed and Breaktime_fixed
                ' all set to True and is marked new. As a result, puf_getChangestate reports the
                ' employee as changed even before any property is edited.
                With Me.cls_worktime_configuration
                    .Id = Guid.NewGuid
                    .Id_owner = Me.id
                    .Worktime_week = True
                    .Worktime_fixed = True
                    .Breaktime_fixed = True
                    .isNew = True
                End With

            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Repeats the configuration setup of the two-argument constructor, for an object built
        ''' with the parameterless one. Me.id has to be set first: Id_owner copies it at this moment
        ''' and is not updated if the id changes later.
        ''' </summary>
        Public Sub pus_New()
            Try
                With Me.cls_worktime_configuration
                    .Id = Guid.NewGuid
                    .Id_owner = Me.id
                    .Worktime_week = True
                    .Worktime_fixed = True
                    .Breaktime_fixed = True
                    .isNew = True
                End With

            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' An empty hook. A subclass overrides it to react when a subject it observes calls
        ''' NotifyObserver.
        ''' </summary>
        Public Overridable Sub updateObserver() Implements IObserver.updateObserver

        End Sub


#Region "Functions/Procedures"

        ''' <summary>
        ''' Loads employees from tbl_md_employee ordered by name. With all_members True every row is
        ''' returned. Otherwise, inactive_members True returns only rows whose inactive column
        ''' equals 1, and False returns rows where it does not equal 1. Each row is then reloaded
        ''' through pus_Fill, so every employee comes back with its configuration, timecards and
        ''' worktimes, which costs extra queries per employee.
        ''' </summary>
        Public Shared Function pusf_Fill_Employee_List(inactive_members As Boolean, all_members As Boolean) As List(Of cls_employee)
            Try


                Dim lst_condition As New List(Of cls_item_value)
                ' Example: (False, False) gives one not-equal condition on inactive against 1, and
                ' (True, False) gives an equal condition. With all_members True, the condition is
                ' built and then cleared, so no filter is applied.
                If inactive_members = True Then
                    lst_condition.Add(New cls_item_value With {.item = "inactive", .value = 1})
                Else
                    lst_condition.Add(New cls_item_value With {.item = "inactive", .value = 1, .Operator = cls_item_value.Operator_Type.NotEqual})
                End If
                If all_members = True Then
                    ' Clearing happens after the condition is built, so all_members always
                    ' overrides inactive_members.
                    lst_condition.Clear()
                End If

                Dim lst_Order As List(Of cls_item_value) = Nothing
                lst_Order = New List(Of cls_item_value)
                ' The order is on the name column only, so employees with the same name come back
                ' in whatever order the database returns.
                lst_Order.Add(New cls_item_value With {.item = "name"})

                Dim returnValue As New List(Of cls_employee)
                variables.cls_database_global.pus_fill_class(returnValue, "tbl_md_employee", Nothing, lst_condition, lst_Order, Nothing, True)


                ' pus_Fill reads the row again by id and replaces lst_timecard and lst_worktime,
                ' so the reloaded values overwrite what the list fill set.
                For Each itmEmployee As cls_employee In returnValue
                    itmEmployee.pus_Fill(itmEmployee.id)
                Next

                Return returnValue

            Catch ex As Exception
                Throw ex
            End Try
        End Function


        ''' <summary>
        ''' Uses the same filter rules as the overload above, but only for employees linked to
        ''' _id_report in tbl_md_employee_reports, and orders by name and then firstname. The query
        ''' text is written out here because of the join; the inactive filter is appended from
        ''' lst_condition.
        ''' </summary>
        Public Shared Function pusf_Fill_Employee_List(inactive_members As Boolean, all_members As Boolean, _id_report As Guid) As List(Of cls_employee)
            Try


                Dim lst_condition As New List(Of cls_item_value)
                If inactive_members = True Then
                    lst_condition.Add(New cls_item_value With {.item = "inactive", .value = 1})
                Else
                    lst_condition.Add(New cls_item_value With {.item = "inactive", .value = 1, .Operator = cls_item_value.Operator_Type.NotEqual})
                End If
                If all_members = True Then
                    lst_condition.Clear()
                End If

                Dim lst_Order As New List(Of cls_item_value)
                lst_Order.Add(New cls_item_value With {.item = "name"})

                Dim returnValue As New List(Of cls_employee)

                Dim cmd_Employee As New SqlClient.SqlCommand

                ' Each condition adds one AND clause whose column and parameter are both named
                ' after itm.item, with the comparison sign from puf_sql_operator. Example: the
                ' single inactive condition adds a clause on tbl_md_employee.inactive compared
                ' with @inactive, while all_members True adds no clause.
                cmd_Employee.CommandText = "SELECT tbl_md_employee.*
                        FROM tbl_md_employee INNER JOIN tbl_md_employee_reports ON tbl_md_employee.id = tbl_md_employee_reports.id_employee
                        WHERE (tbl_md_employee_reports.id_report = @id_report) " & String.Concat(lst_condition.Select(Function(itm) "AND (tbl_md_employee." & itm.item & " " & itm.puf_sql_operator & " @" & itm.item & ") ")) & "
                        ORDER BY tbl_md_employee.name, tbl_md_employee.firstname"
                ' These parameter names must match the @id_report placeholder and the @item
                ' placeholders built above. Renaming a condition item changes both the clause and
                ' its parameter.
                cmd_Employee.Parameters.AddWithValue("id_report", _id_report)
                lst_condition.ForEach(Sub(itm) cmd_Employee.Parameters.AddWithValue(itm.item, itm.value))

                ' This overload of pus_fill_class takes the prepared command. The select list is
                ' tbl_md_employee.*, so only employee columns are read despite the join.
                variables.cls_database_global.pus_fill_class(returnValue, cmd_Employee, False)


                For Each itmEmployee As cls_employee In returnValue
                    itmEmployee.pus_Fill(itmEmployee.id)
                Next

                Return returnValue

            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Loads this employee and the data that depends on it. The order matters: first the row,
        ''' so Me.id is set; then the worktime configuration keyed by Me.id; then the timecards; and
        ''' last the worktimes, whose load reads the configuration's worktime type, worktime model
        ''' and breaktime model. Both lists are replaced with new ones, so any reference to an old
        ''' list held elsewhere no longer reflects this employee.
        ''' </summary>
        Public Sub pus_Fill(id As Guid)
            Try
                Dim lst_condition As New List(Of cls_item_value)
                lst_condition.Add(New cls_item_value With {.item = "id", .value = id})

                ' Matches the employee row on the id column against the passed id.
                variables.cls_database_global.pus_fill_class(Me, "tbl_md_employee", Nothing, lst_condition, Nothing, Nothing)

                ' Called right after the row fill, so the values just loaded become the accepted
                ' state before any child data is loaded.
                Me.pus_AcceptChanges()
                cls_worktime_configuration.pus_Fill(Me.id)

                lst_timecard = cls_employee_timecard.pusf_Fill_List_Timecard(Me.id)

                lst_worktime = cls_worktime.pusf_Fill_List_Worktime(Me.id, Me, Me.cls_worktime_configuration.puf_Worktime_Type, Me.cls_worktime_configuration.puf_Worktime_Model, Me.cls_worktime_configuration.puf_Breaktime_Model, 7)


            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Writes the employee row keyed on ID, then the timecards, the worktime configuration and
        ''' each worktime, and last accepts the employee's own changes. The steps are not wrapped
        ''' together: if one throws, the earlier writes stay in the database and pus_AcceptChanges
        ''' is not reached.
        ''' </summary>
        Public Sub pus_Save()
            Try
                Dim lst_condition As New List(Of cls_item_value)
                lst_condition.Add(New cls_item_value With {.item = "ID", .value = Me.id})
                variables.cls_database_global.pus_save_class(Me, "tbl_md_employee", Nothing, lst_condition, False)

                Me.prs_Save_Timecard()
                Me.prs_Save_Worktime_Configuration()
                Me.prs_Save_Worktime()

                ' Only the employee's own state is accepted here. The timecards were accepted
                ' inside prs_Save_Timecard, and the configuration inside
                ' prs_Save_Worktime_Configuration.
                Me.pus_AcceptChanges()


            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Saves the single configuration row in tbl_md_worktime_configuration, keyed on the
        ''' configuration's own Id, and then accepts the configuration's changes.
        ''' </summary>
        Private Sub prs_Save_Worktime_Configuration()
            Try
                Dim lst_condition As New List(Of cls_item_value)
                lst_condition.Add(New cls_item_value With {.item = "ID", .value = Me.cls_worktime_configuration.Id})
                variables.cls_database_global.pus_save_class(Me.cls_worktime_configuration, "tbl_md_worktime_configuration", Nothing, lst_condition, False)

                Me.cls_worktime_configuration.pus_AcceptChanges()


            Catch ex As Exception
                Throw ex
            End Try
        End Sub


        ''' <summary>
        ''' Rows are matched on the Id column. All cards in lst_timecard are passed in and then
        ''' accepted after the write; the cards in lst_timecard_delete are deleted.
        ''' </summary>
        Private Sub prs_Save_Timecard()
            Try
                Dim lst As New List(Of String)
                lst.Add("Id")

                variables.cls_database_global.pus_save_class(lst_timecard, "tbl_md_employee_timecard", Nothing, lst, Nothing, False)
                ' Accepting runs before the delete. If the delete throws, the saved cards are
                ' already accepted while the delete list is still filled.
                variables.cls_database_global.pus_Accept_Changes(lst_timecard)
                variables.cls_database_global.pus_delete_class(lst_timecard_delete, "tbl_md_employee_timecard", lst, False)
                ' Emptying the list after the delete stops a second save from deleting the same
                ' rows again, and lets puf_getChangestate stop counting them.
                lst_timecard_delete.Clear()

            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Each worktime writes itself through its own pus_Save. The loop stops at the first one
        ''' that throws, and the worktimes after it stay unsaved.
        ''' </summary>
        Private Sub prs_Save_Worktime()
            Try


                For Each itmworktime In Me.lst_worktime
                    itmworktime.pus_Save()
                Next


            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Reports whether anything in the employee's data needs saving. It returns True at the
        ''' first hit, checking in this order: the employee itself, its worktime configuration, the
        ''' tracked child lists, then any non-empty delete list. Example: an employee whose only
        ''' change since loading is one removed timecard reaches lst_timecard_delete, and that
        ''' list's count of 1 gives True.
        ''' </summary>
        Public Overrides Function puf_getChangestate() As Boolean
            Try

                If Me.isChanged = True Or Me.isNew = True Then
                    Return True
                End If

                ' A configuration still marked new, as the two-argument constructor and pus_New
                ' leave it, is enough for the employee to report a change.
                If Me.cls_worktime_configuration.isChanged = True Or Me.cls_worktime_configuration.isNew = True Then
                    Return True
                End If

                ' These checks cover items still in the lists. Removed items have already left
                ' them, which is why the delete lists are counted separately below.
                If variables.cls_database_global.puf_Get_ChangeState(Me.lst_timecard) = True Then
                    Return True
                End If

                If variables.cls_database_global.puf_Get_ChangeState(Me.lst_worktime) = True Then
                    Return True
                End If

                If variables.cls_database_global.puf_Get_ChangeState(Me.lst_employee_sign) = True Then
                    Return True

                End If

                If variables.cls_database_global.puf_Get_ChangeState(Me.lst_power_factor) = True Then
                    Return True

                End If

                If variables.cls_database_global.puf_Get_ChangeState(Me.lst_employee_shiftshedulegroup) = True Then
                    Return True

                End If

                ' A pending delete alone marks the employee as changed, even when every remaining
                ' item is unchanged.
                If Me.lst_timecard_delete.Count > 0 Then
                    Return True
                End If

                If Me.lst_power_factor_delete.Count > 0 Then
                    Return True
                End If

                If Me.lst_employee_sign_delete.Count > 0 Then
                    Return True
                End If

                If Me.lst_employee_shiftshedulegroup_delete.Count > 0 Then
                    Return True

                End If

                Return False

            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Accepts the employee and every child list at once. It also empties all four delete lists
        ''' without deleting anything, so items queued for deletion drop out of the queue and a
        ''' later pus_Save does not remove their rows. The worktime configuration's change state is
        ''' not touched here.
        ''' </summary>
        Public Sub AcceptChanges()
            Try
                Me.pus_AcceptChanges()
                variables.cls_database_global.pus_Accept_Changes(Me.lst_worktime)
                variables.cls_database_global.pus_Accept_Changes(Me.lst_timecard)
                variables.cls_database_global.pus_Accept_Changes(Me.lst_power_factor)
                variables.cls_database_global.pus_Accept_Changes(Me.lst_employee_sign)
                variables.cls_database_global.pus_Accept_Changes(Me.lst_employee_shiftshedulegroup)
                Me.lst_timecard_delete.Clear()
                Me.lst_power_factor_delete.Clear()
                Me.lst_employee_sign_delete.Clear()
                Me.lst_employee_shiftshedulegroup_delete.Clear()


            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Creates a timecard with a fresh ID and the current time as CreationTime, marks it new
        ''' and appends it to lst_timecard; nothing is written until pus_Save. The employee id comes
        ''' from the IDEmployee argument rather than Me.id, so callers pass this employee's id
        ''' themselves. No check is made against serial numbers already in the list.
        ''' </summary>
        Public Function Add_Timecard(ByVal IDEmployee As Guid, ByVal IDUser As Guid, ByVal Cardserialnumber As String) As cls_employee_timecard
            Try
                Dim itm As New cls_employee_timecard
                itm.ID = Guid.NewGuid
                itm.Id_employee = IDEmployee
                itm.Id_user = IDUser
                itm.CreationTime = DateTime.Now
                itm.Cardserialnumber = Cardserialnumber
                itm.isNew = True

                Me.lst_timecard.Add(itm)

                Return itm

            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Moves the first card with the given ID from lst_timecard to lst_timecard_delete. An ID
        ''' that is not in the list changes nothing.
        ''' </summary>
        Public Sub Remove_Timecard(ByVal idTimecard As Guid)
            Try
                Dim itmTimecard As cls_employee_timecard

                For Each itmTimecard In Me.lst_timecard
                    If itmTimecard.ID = idTimecard Then
                        lst_timecard_delete.Add(itmTimecard)
                        ' Exit For must follow the Remove straight away, because continuing a For
                        ' Each over a List after removing from it throws
                        ' InvalidOperationException.
                        Me.lst_timecard.Remove(itmTimecard)
                        Exit For
                    End If
                Next

            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        Public Sub AddObserver(observer As IObserver) Implements IObserver_Subject.AddObserver
            Try
                lst_observer.Add(observer)

            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        Public Sub RemoveObserver(observer As IObserver) Implements IObserver_Subject.RemoveObserver
            Try
                lst_observer.Remove(observer)

            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Calls updateObserver on each registered observer in the order they were added. If an
        ''' observer adds or removes observers inside updateObserver, lst_observer changes during
        ''' the loop and the For Each throws.
        ''' </summary>
        Public Sub NotifyObserver() Implements IObserver_Subject.NotifyObserver
            Try
                Dim itmObserver As IObserver

                For Each itmObserver In lst_observer
                    itmObserver.updateObserver()
                Next


            Catch ex As Exception
                Throw ex
            End Try
        End Sub


#End Region

    End Class
    ''' <summary>
    ''' A per-employee setting stored in tbl_md_employee_properties, addressed by the three-part key
    ''' IdEmployee, Module and Property, with an untyped Value. Each operation comes in two forms:
    ''' the parameterless one builds its condition from the instance's key fields, and the other
    ''' builds it from its arguments.
    ''' </summary>
    Public Class cls_employee_properties
        Inherits database.cls_functions

        ''' <summary>
        ''' The one table name shared by Count, Fill, Delete and Save.
        ''' </summary>
        Public Const Table As String = "tbl_md_employee_properties"

        Private _IdEmployee As Guid
        Private _Module As String
        Private _Property As String
        ''' <summary>
        ''' Declared as Object so any column type can be held; callers convert it themselves.
        ''' </summary>
        Private _Value As Object

        ''' <summary>
        ''' Leaves the key fields at their defaults and does not set isNew. A fill or the caller
        ''' supplies them.
        ''' </summary>
        Sub New()
        End Sub

        ''' <summary>
        ''' Sets the three key parts and marks the record new. Value stays Nothing until it is
        ''' assigned.
        ''' </summary>
        Sub New(vIdEmployee As Guid, vModule As String, vProperty As String)
            Me.IdEmployee = vIdEmployee
            Me.Module = vModule
            Me.Property = vProperty
            Me.isNew = True
        End Sub

        Public Property IdEmployee As Guid
            Get
                Return Me._IdEmployee
            End Get
            Set(value As Guid)
                Me.prs_Property_Changed(Me._IdEmployee, value, "IdEmployee")
            End Set
        End Property

        Public Property [Module] As String
            Get
                Return Me._Module
            End Get
            Set(value As String)
                Me.prs_Property_Changed(Me._Module, value, "Module")
            End Set
        End Property

        Public Property [Property] As String
            Get
                Return Me._Property
            End Get
            Set(value As String)
                Me.prs_Property_Changed(Me._Property, value, "Property")
            End Set
        End Property

        Public Property Value As Object
            Get
                Return Me._Value
            End Get
            Set(value As Object)
                Me.prs_Property_Changed(Me._Value, value, "Value")
            End Set
        End Property

        ''' <summary>
        ''' Counts the rows that match this instance's key. Example: a result of 0 tells the caller,
        ''' before calling Fill, that no row exists for this key.
        ''' </summary>
        Public Function Count() As Integer
            Try
                Dim lst_condi As New List(Of cls_item_value)
                lst_condi.Add(New cls_item_value With {.item = "IdEmployee", .value = Me.IdEmployee})
                lst_condi.Add(New cls_item_value With {.item = "Module", .value = Me.Module})
                lst_condi.Add(New cls_item_value With {.item = "Property", .value = Me.Property})

                Return variables.cls_database_global.pus_Select_Count(Table, lst_condi, Nothing)

            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Same count, built from the arguments; the instance's own key fields are not used.
        ''' </summary>
        Public Function Count(vIdEmployee As Guid, vModule As String, vProperty As String) As Integer
            Try
                Dim lst_condi As New List(Of cls_item_value)
                lst_condi.Add(New cls_item_value With {.item = "IdEmployee", .value = vIdEmployee})
                lst_condi.Add(New cls_item_value With {.item = "Module", .value = vModule})
                lst_condi.Add(New cls_item_value With {.item = "Property", .value = vProperty})

                Return variables.cls_database_global.pus_Select_Count(Table, lst_condi, Nothing)

            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Reads the row that matches the instance's key into this object.
        ''' </summary>
        Public Sub Fill()
            Try
                Dim lst_condi As New List(Of cls_item_value)
                lst_condi.Add(New cls_item_value With {.item = "IdEmployee", .value = Me.IdEmployee})
                lst_condi.Add(New cls_item_value With {.item = "Module", .value = Me.Module})
                lst_condi.Add(New cls_item_value With {.item = "Property", .value = Me.Property})

                variables.cls_database_global.pus_fill_class(Me, Table, (Nothing), lst_condi, Nothing, Nothing)

            Catch ex As Exception
                Throw ex
            End Try
        End Sub
        ''' <summary>
        ''' Fills this instance from the row with the given key. The lookup uses the arguments, not
        ''' the instance's own key fields.
        ''' </summary>
        Public Sub Fill(vIdEmployee As Guid, vModule As String, vProperty As String)
            Try
                Dim lst_condi As New List(Of cls_item_value)
                lst_condi.Add(New cls_item_value With {.item = "IdEmployee", .value = vIdEmployee})
                lst_condi.Add(New cls_item_value With {.item = "Module", .value = vModule})
                lst_condi.Add(New cls_item_value With {.item = "Property", .value = vProperty})

                variables.cls_database_global.pus_fill_class(Me, Table, (Nothing), lst_condi, Nothing, Nothing)

            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Deletes by key through puf_delete_class, which takes a table name and conditions, rather
        ''' than pus_delete_class, which the timecard save uses with a list of objects.
        ''' </summary>
        Public Sub Delete()
            Try
                Dim lst_condi As New List(Of cls_item_value)
                lst_condi.Add(New cls_item_value With {.item = "IdEmployee", .value = Me.IdEmployee})
                lst_condi.Add(New cls_item_value With {.item = "Module", .value = Me.Module})
                lst_condi.Add(New cls_item_value With {.item = "Property", .value = Me.Property})

                variables.cls_database_global.puf_delete_class(Table, lst_condi, False)

            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        Public Sub Delete(vIdEmployee As Guid, vModule As String, vProperty As String)
            Try
                Dim lst_condi As New List(Of cls_item_value)
                lst_condi.Add(New cls_item_value With {.item = "IdEmployee", .value = vIdEmployee})
                lst_condi.Add(New cls_item_value With {.item = "Module", .value = vModule})
                lst_condi.Add(New cls_item_value With {.item = "Property", .value = vProperty})

                variables.cls_database_global.puf_delete_class(Table, lst_condi, False)

            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Writes this instance using a condition built from its own three key fields.
        ''' </summary>
        Public Sub Save()
            Try
                Dim lst_condi As New List(Of cls_item_value)
                lst_condi.Add(New cls_item_value With {.item = "IdEmployee", .value = Me.IdEmployee})
                lst_condi.Add(New cls_item_value With {.item = "Module", .value = Me.Module})
                lst_condi.Add(New cls_item_value With {.item = "Property", .value = Me.Property})

                variables.cls_database_global.pus_save_class(Me, Table, (Nothing), lst_condi, Nothing, False, True)

            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' The condition comes from the arguments, while the values written come from this
        ''' instance.
        ''' </summary>
        Public Sub Save(vIdEmployee As Guid, vModule As String, vProperty As String)
            Try
                Dim lst_condi As New List(Of cls_item_value)
                lst_condi.Add(New cls_item_value With {.item = "IdEmployee", .value = vIdEmployee})
                lst_condi.Add(New cls_item_value With {.item = "Module", .value = vModule})
                lst_condi.Add(New cls_item_value With {.item = "Property", .value = vProperty})

                variables.cls_database_global.pus_save_class(Me, Table, (Nothing), lst_condi, Nothing, False, True)

            Catch ex As Exception
                Throw ex
            End Try
        End Sub

    End Class
    ''' <summary>
    ''' A tracked per-employee value record for one Month and Year, holding Holiday, Rest_holiday
    ''' and Lzk as Decimals. Nothing in this class loads or saves it.
    ''' </summary>
    Public Class cls_employee_yearworth
        Inherits database.cls_functions

        Private _id As Guid
        Public Property Id As Guid
            Get
                Return Me._id
            End Get
            Set(value As Guid)
                Me.prs_Property_Changed(Me._id, value, "Id")
            End Set
        End Property

        Private _id_employee As Guid
        Public Property Id_employee As Guid
            Get
                Return Me._id_employee
            End Get
            Set(value As Guid)
                Me.prs_Property_Changed(Me._id_employee, value, "Id_employee")
            End Set
        End Property

        Private _month As Integer
        Public Property Month As Integer
            Get
                Return Me._month
            End Get
            Set(value As Integer)
                Me.prs_Property_Changed(Me._month, value, "Month")
            End Set
        End Property

        Private _year As Integer
        Public Property Year As Integer
            Get
                Return Me._year
            End Get
            Set(value As Integer)
                Me.prs_Property_Changed(Me._year, value, "Year")
            End Set
        End Property

        Private _holiday As Decimal
        Public Property Holiday As Decimal
            Get
                Return Me._holiday
            End Get
            Set(value As Decimal)
                Me.prs_Property_Changed(Me._holiday, value, "Holiday")
            End Set
        End Property

        Private _rest_holiday As Decimal
        Public Property Rest_holiday As Decimal
            Get
                Return Me._rest_holiday
            End Get
            Set(value As Decimal)
                Me.prs_Property_Changed(Me._rest_holiday, value, "Rest_holiday")
            End Set
        End Property

        Private _lzk As Decimal
        Public Property Lzk As Decimal
            Get
                Return Me._lzk
            End Get
            Set(value As Decimal)
                Me.prs_Property_Changed(Me._lzk, value, "Lzk")
            End Set
        End Property



    End Class

    ''' <summary>
    ''' The same record with one more tracked Decimal, lzk2. Any code that accepts
    ''' cls_employee_yearworth also accepts it.
    ''' </summary>
    Public Class cls_employee_yearworth2
        Inherits cls_employee_yearworth

        Private _lzk2 As Decimal
        Public Property lzk2 As Decimal
            Get
                Return Me._lzk2
            End Get
            Set(value As Decimal)
                Me.prs_Property_Changed(Me._lzk2, value, "lzk2")
            End Set
        End Property
    End Class


    ''' <summary>
    ''' A plain record for one booking value per employee and date, tied to tbl_td_booking by Table.
    ''' It does not inherit cls_functions, so its auto-properties have no change tracking.
    ''' </summary>
    Public Class cls_employee_booking
        Public Const Table As String = "tbl_td_booking"

        Public Property id_employee As Guid
        Public Property [date] As DateTime
        Public Property booking As Decimal
    End Class


    ''' <summary>
    ''' A timecard assigned to an employee, keyed by ID in tbl_md_employee_timecard. Add_Timecard
    ''' fills Id_user from its IDUser argument and Cardserialnumber from its serial number argument.
    ''' </summary>
    <Serializable()> Public Class cls_employee_timecard 'Zeiterfassungskarte, sollte 1:n
        Inherits database.cls_functions

        Private _id As Guid
        Public Property ID As Guid
            Get
                Return Me._id
            End Get
            Set(value As Guid)
                Me.prs_Property_Changed(Me._id, value, "ID")
            End Set
        End Property


        Private _id_user As Guid 'wer hat erfast
        Public Property Id_user As Guid
            Get
                Return Me._id_user
            End Get
            Set(value As Guid)
                Me.prs_Property_Changed(Me._id_user, value, "Id_user")
            End Set
        End Property


        Private _id_employee As Guid
        Public Property Id_employee As Guid
            Get
                Return Me._id_employee
            End Get
            Set(value As Guid)
                Me.prs_Property_Changed(Me._id_employee, value, "Id_employee")
            End Set
        End Property

        Private _creationTime As Nullable(Of DateTime)
        Public Property CreationTime As Nullable(Of DateTime)
            Get
                If Me._creationTime.HasValue Then
                    Return New DateTime?(Me._creationTime.Value)
                Else
                    Return Me._creationTime
                End If

            End Get
            Set(value As Nullable(Of DateTime))
                Me.prs_Property_Changed(Me._creationTime, value, "CreationTime")
            End Set
        End Property


        Private _cardserialnumber As String
        Public Property Cardserialnumber As String
            Get
                Return Me._cardserialnumber
            End Get
            Set(value As String)
                Me.prs_Property_Changed(Me._cardserialnumber, value, "Cardserialnumber")
            End Set
        End Property


        ''' <summary>
        ''' Loads every card of one employee, matched on the ID_Employee column, and accepts each
        ''' one so that loaded cards start out unchanged. If the employee has no cards, the new list
        ''' comes back empty.
        ''' </summary>
        Public Shared Function pusf_Fill_List_Timecard(idEmployee As Guid) As List(Of cls_employee_timecard)
            Try
                Dim returnValue As New List(Of cls_employee_timecard)

                Dim lst_condi As New List(Of cls_item_value)
                lst_condi.Add(New cls_item_value With {.item = "ID_Employee", .value = idEmployee})
                variables.cls_database_global.pus_fill_class(returnValue, "tbl_md_employee_timecard", Nothing, lst_condi, Nothing, Nothing, True)

                For Each itmTimecard As cls_employee_timecard In returnValue
                    itmTimecard.pus_AcceptChanges()
                Next

                Return returnValue

            Catch ex As Exception
                Throw ex
            End Try
        End Function
    End Class

    ''' <summary>
    ''' Dated Power_factor values per employee in tbl_md_employee_power_factor. pusf_get_powerfactor
    ''' treats each row as applying from its From date until the next row's From.
    ''' </summary>
    <Serializable()> Public Class cls_employee_power_factor
        Inherits database.cls_functions

        Private _id As Guid
        Public Property Id As Guid
            Get
                Return Me._id
            End Get
            Set(value As Guid)
                Me.prs_Property_Changed(Me._id, value, "Id")
            End Set
        End Property

        Private _id_tbl_md_employee As Guid
        Public Property Id_tbl_md_employee As Guid
            Get
                Return Me._id_tbl_md_employee
            End Get
            Set(value As Guid)
                Me.prs_Property_Changed(Me._id_tbl_md_employee, value, "Id_tbl_md_employee")
            End Set
        End Property

        Private _from As DateTime
        Public Property From As DateTime
            Get
                Return Me._from
            End Get
            Set(value As DateTime)
                Me.prs_Property_Changed(Me._from, value, "From")
            End Set
        End Property

        Private _power_factor As Integer
        Public Property Power_factor As Integer
            Get
                Return Me._power_factor
            End Get
            Set(value As Integer)
                Me.prs_Property_Changed(Me._power_factor, value, "Power_factor")
            End Set
        End Property

        ''' <summary>
        ''' Returns the power factor row for selectedDate, or Nothing when the employee has none.
        ''' The rows are sorted by From, so the earliest one is the fallback.
        ''' </summary>
        Public Shared Function pusf_get_powerfactor(idEmployee As Guid, selectedDate As DateTime) As cls_employee_power_factor
            Try
                Dim lst_condi As New List(Of cls_item_value)
                lst_condi.Add(New cls_item_value With {.item = "id_tbl_md_employee", .value = idEmployee})

                Dim lst_pf As New List(Of cls_employee_power_factor)
                ' All rows for the employee are read, and the date is chosen in memory below.
                variables.cls_database_global.pus_fill_class(Of cls_employee_power_factor)(lst_pf, "tbl_md_employee_power_factor", Nothing, lst_condi, Nothing, Nothing, True)

                Dim returnValue As cls_employee_power_factor = Nothing
                ' List.Sort is not stable, and the replace test below needs a strictly later From.
                ' With two rows on the same From date, either of them can be the one returned.
                lst_pf.Sort(Function(x, y) x.From.CompareTo(y.From))

                'Get current Powerfactor Definition
                'Hier wird das Datum mit dem From verglichen und halt das passende ausgesucht

                For Each pf As cls_employee_power_factor In lst_pf
                    ' The earliest row becomes the candidate whatever its From date.
                    If returnValue Is Nothing Then
                        returnValue = pf
                    Else
                        ' A later row replaces the candidate only if its From is on or before
                        ' selectedDate and after the candidate's From. Example: rows of day 10 and
                        ' day 20 give the day 10 row for selectedDate day 15 and the day 20 row for
                        ' selectedDate day 20 or later.
                        If DateTime.Compare(pf.From, selectedDate) <= 0 Then
                            If DateTime.Compare(returnValue.From, pf.From) < 0 Then
                                returnValue = pf
                            End If
                        End If
                    End If

                Next
                Return returnValue
            Catch ex As Exception
                Throw ex
            End Try

        End Function

    End Class

    ''' <summary>
    ''' Dated history of an employee's shift schedule group, one row per Change_date in
    ''' tbl_md_employee_shiftshedulegroup. The lookup and the range update below treat each entry as
    ''' valid from its Change_date until the next entry's Change_date.
    ''' </summary>
    <Serializable()> Public Class cls_employee_shiftshedulegroup
        Inherits database.cls_functions

        Private _id As Guid
        Public Property Id As Guid
            Get
                Return Me._id
            End Get
            Set(value As Guid)
                Me.prs_Property_Changed(Me._id, value, "Id")
            End Set
        End Property

        Private _id_employee As Guid
        Public Property Id_employee As Guid
            Get
                Return Me._id_employee
            End Get
            Set(value As Guid)
                Me.prs_Property_Changed(Me._id_employee, value, "Id_employee")
            End Set
        End Property

        Private _id_group As Guid
        Public Property Id_group As Guid
            Get
                Return Me._id_group
            End Get
            Set(value As Guid)
                Me.prs_Property_Changed(Me._id_group, value, "Id_group")
            End Set
        End Property

        Private _change_date As DateTime
        Public Property Change_date As DateTime
            Get
                Return Me._change_date
            End Get
            Set(value As DateTime)
                Me.prs_Property_Changed(Me._change_date, value, "Change_date")
            End Set
        End Property

        ''' <summary>
        ''' Loads one employee's whole history and accepts it as unchanged. No order list is passed,
        ''' so callers sort by Change_date themselves when order matters.
        ''' </summary>
        Public Shared Function pusf_fill_lst_shiftshedulegroup(idEmployee As Guid) As List(Of cls_employee_shiftshedulegroup)
            Try
                Dim returnValue As New List(Of cls_employee_shiftshedulegroup)
                Dim lst_condi As New List(Of cls_item_value)
                lst_condi.Add(New cls_item_value With {.item = "id_employee", .value = idEmployee})
                variables.cls_database_global.pus_fill_class(returnValue, "tbl_md_employee_shiftshedulegroup", Nothing, lst_condi, Nothing, Nothing, True)
                variables.cls_database_global.pus_Accept_Changes(returnValue)

                Return returnValue

            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Returns the Id of the group record chosen by pusf_get_current_shiftshedulegroup for
        ''' currentDate.
        ''' </summary>
        Public Shared Function pusf_get_current_shiftshedulegroup_id(idEmployee As Guid, currentDate As DateTime) As Guid
            Try
                Dim itm As system_config.cls_values = pusf_get_current_shiftshedulegroup(idEmployee, currentDate)
                ' Return Nothing in a function that returns Guid yields Guid.Empty, so Guid.Empty
                ' is the result whenever the lookup gives Nothing.
                If itm Is Nothing Then Return Nothing
                Return itm.Id

            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Returns the group record that applies on currentDate, or Nothing when the employee has
        ''' no history rows. The result is the latest entry dated on or before currentDate, as in
        ''' puss_set_current_shiftshedulegroup_config. When no entry lies on or before currentDate,
        ''' the earliest entry is returned.
        ''' </summary>
        Public Shared Function pusf_get_current_shiftshedulegroup(idEmployee As Guid, currentDate As DateTime) As system_config.cls_values
            Try
                Dim lst_condi As New List(Of cls_item_value)
                lst_condi.Add(New cls_item_value With {.item = "id_employee", .value = idEmployee})

                Dim lst_shiftshedule As New List(Of cls_employee_shiftshedulegroup)
                variables.cls_database_global.pus_fill_class(lst_shiftshedule, "tbl_md_employee_shiftshedulegroup", Nothing, lst_condi, Nothing, Nothing, True)


                ' List.Sort is not stable, and the strict comparison in the loop never replaces
                ' the current pick with an entry of the same Change_date. With duplicate dates,
                ' either entry can win.
                lst_shiftshedule.Sort(Function(x, y) x.Change_date.CompareTo(y.Change_date))

                Dim returnValue As cls_employee_shiftshedulegroup = Nothing

                For Each itm As cls_employee_shiftshedulegroup In lst_shiftshedule
                    If returnValue Is Nothing Then
                        returnValue = itm
                    Else
                        ' Example: with entries on day 10 and day 20, currentDate day 19 gives the
                        ' day 10 entry, and currentDate day 20 gives the day 20 entry. Currentdate
                        ' day 5 gives the day 10 entry as the fallback.
                        If DateTime.Compare(returnValue.Change_date, itm.Change_date) < 0 And DateTime.Compare(itm.Change_date, currentDate) <= 0 Then
                            returnValue = itm
                        End If
                    End If
                Next

                ' Reached only when the sorted list was empty.
                If returnValue Is Nothing Then Return Nothing

                ' The history row stores only Id_group; the group itself is looked up as a system
                ' value record by that id.
                Return system_config.cls_values.pusf_get_cls_from_tbl_sys_values(returnValue.Id_group)

            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Rewrites ID_Shiftshedulegroup on the employee's tbl_td_shiftshedule rows from the sorted
        ''' history. Each entry covers dates from its Change_date up to, but not including, the next
        ''' entry's Change_date, and the last entry covers everything from its date onward. Example:
        ''' entry A on day 10 and entry B on day 20 set A on rows dated day 10 to 19 and B on day 20
        ''' and later, while rows before day 10 keep their value. With no history at all, every row
        ''' of the employee is set to NULL.
        ''' </summary>
        Public Shared Sub puss_set_current_shiftshedulegroup_config(idEmployee As Guid)
            Try
                Dim lst_condi As New List(Of cls_item_value)
                lst_condi.Add(New cls_item_value With {.item = "id_employee", .value = idEmployee})

                Dim lst_shiftshedule As New List(Of cls_employee_shiftshedulegroup)
                variables.cls_database_global.pus_fill_class(lst_shiftshedule, "tbl_md_employee_shiftshedulegroup", Nothing, lst_condi, Nothing, Nothing, True)


                lst_shiftshedule.Sort(Function(x, y) x.Change_date.CompareTo(y.Change_date))

                ' One connection serves all the updates. Each UPDATE runs on its own, so an error
                ' partway through leaves the ranges already written in place.
                Using cn As New SqlClient.SqlConnection(variables.cls_database_global.conn_str)
                    cn.Open()

                    If lst_shiftshedule.Count = 0 Then
                        ' With no history row, the employee's schedule rows lose their group
                        ' entirely rather than keeping an older one.
                        Using command As New SqlClient.SqlCommand("UPDATE tbl_td_shiftshedule SET ID_Shiftshedulegroup = @Param1 WHERE ID_Employee = @Param2", cn)
                            With command.Parameters
                                ' DBNull.Value is how a parameter carries SQL NULL.
                                .AddWithValue("@Param1", DBNull.Value)
                                .AddWithValue("@Param2", idEmployee)
                            End With
                            command.ExecuteNonQuery()
                        End Using
                    Else


                        ' The ranges depend on the sort above. Without it, an entry's upper bound
                        ' could fall before its lower bound, and that UPDATE would match no rows.
                        For i As Integer = 0 To lst_shiftshedule.Count - 1
                            ' True for every entry except the last, which has no following entry
                            ' to bound its range. If two entries share a Change_date, the first
                            ' one's range is empty, so the later entry in sort order wins.
                            If lst_shiftshedule.Count - 1 > i Then
                                Using command As New SqlClient.SqlCommand("UPDATE tbl_td_shiftshedule SET ID_Shiftshedulegroup = @Param1 WHERE ID_Employee = @Param2 And Date < @Param3 And Date >= @Param4", cn)
                                    With command.Parameters
                                        .AddWithValue("@Param1", lst_shiftshedule(i).Id_group)
                                        .AddWithValue("@Param2", idEmployee)
                                        ' The upper bound comes from the next entry and is
                                        ' exclusive; the lower bound comes from this entry and is
                                        ' inclusive. A row dated exactly on a change date
                                        ' therefore gets the newer group.
                                        .AddWithValue("@Param3", lst_shiftshedule(i + 1).Change_date)
                                        .AddWithValue("@Param4", lst_shiftshedule(i).Change_date)
                                    End With
                                    command.ExecuteNonQuery()
                                End Using
                            Else
                                ' The last entry has no upper bound, so every later schedule row
                                ' gets its group.
                                Using command As New SqlClient.SqlCommand("UPDATE tbl_td_shiftshedule SET ID_Shiftshedulegroup = @Param1 WHERE ID_Employee = @Param2 And Date >= @Param3", cn)
                                    With command.Parameters
                                        .AddWithValue("@Param1", lst_shiftshedule(i).Id_group)
                                        .AddWithValue("@Param2", idEmployee)
                                        .AddWithValue("@Param3", lst_shiftshedule(i).Change_date)
                                    End With
                                    command.ExecuteNonQuery()
                                End Using
                            End If
                        Next
                    End If
                End Using


            Catch ex As Exception
                Throw ex
            End Try
        End Sub

    End Class

    ''' <summary>
    ''' A named entry per employee with a Type and a Worth, all held as strings. Converting Worth is
    ''' left to the caller.
    ''' </summary>
    <Serializable()> Public Class cls_employee_sign
        Inherits database.cls_functions

        Private _id As Guid
        Public Property Id As Guid
            Get
                Return Me._id
            End Get
            Set(value As Guid)
                Me.prs_Property_Changed(Me._id, value, "Id")
            End Set
        End Property

        Private _id_employee As Guid
        Public Property Id_employee As Guid
            Get
                Return Me._id_employee
            End Get
            Set(value As Guid)
                Me.prs_Property_Changed(Me._id_employee, value, "Id_employee")
            End Set
        End Property

        Private _name As String
        Public Property Name As String
            Get
                Return Me._name
            End Get
            Set(value As String)
                Me.prs_Property_Changed(Me._name, value, "Name")
            End Set
        End Property

        Private _type As String
        Public Property Type As String
            Get
                Return Me._type
            End Get
            Set(value As String)
                Me.prs_Property_Changed(Me._type, value, "Type")
            End Set
        End Property

        Private _worth As String
        Public Property Worth As String
            Get
                Return Me._worth
            End Get
            Set(value As String)
                Me.prs_Property_Changed(Me._worth, value, "Worth")
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Links an employee to a report: the same id_employee and id_report pair that the
    ''' report-filtered employee query joins on. It has no id of its own, so the pair identifies the
    ''' link.
    ''' </summary>
    Public Class cls_employee_reports
        Inherits database.cls_functions

        Private _id_employee As Guid
        Public Property id_employee As Guid
            Get
                Return _id_employee
            End Get
            Set(value As Guid)
                Me.prs_Property_Changed(Me._id_employee, value, "id_employee")
            End Set
        End Property

        Private _id_report As Guid
        Public Property id_report As Guid
            Get
                Return _id_report
            End Get
            Set(value As Guid)
                Me.prs_Property_Changed(Me._id_report, value, "id_report")
            End Set
        End Property

    End Class

    ''' <summary>
    ''' The Id and Name of a department; cls_employee refers to one through Id_department.
    ''' </summary>
    Public Class cls_department
        Inherits database.cls_functions

        Private _id As Guid
        Public Property Id As Guid
            Get
                Return Me._id
            End Get
            Set(value As Guid)
                Me.prs_Property_Changed(Me._id, value, "Id")
            End Set
        End Property

        Private _name As String
        Public Property Name As String
            Get
                Return Me._name
            End Get
            Set(value As String)
                Me.prs_Property_Changed(Me._name, value, "Name")
            End Set
        End Property
    End Class

    ''' <summary>
    ''' A tracked Decimal lzk value per employee, year and month.
    ''' </summary>
    Public Class cls_employee_lzk
        Inherits database.cls_functions

        Private _id As Guid
        Public Property id As Guid
            Get
                Return Me._id
            End Get
            Set(value As Guid)
                Me.prs_Property_Changed(Me._id, value, "id")
            End Set
        End Property

        Private _id_employee As Guid
        Public Property id_employee As Guid
            Get
                Return Me._id_employee
            End Get
            Set(value As Guid)
                Me.prs_Property_Changed(Me._id_employee, value, "id_employee")
            End Set
        End Property

        Private _year As Integer
        Public Property year As Integer
            Get
                Return Me._year
            End Get
            Set(value As Integer)
                Me.prs_Property_Changed(Me._year, value, "year")
            End Set
        End Property

        Private _month As Integer
        Public Property month As Integer
            Get
                Return Me._month
            End Get
            Set(value As Integer)
                Me.prs_Property_Changed(Me._month, value, "month")
            End Set
        End Property

        Private _lzk As Decimal
        Public Property lzk As Decimal
            Get
                Return Me._lzk
            End Get
            Set(value As Decimal)
                Me.prs_Property_Changed(Me._lzk, value, "lzk")
            End Set
        End Property


    End Class


    ''' <summary>
    ''' Row type for tbl_td_employee_lzk with the fields Creator, CreationDate, Modifier and
    ''' ModificationDate. It inherits cls_functions, but its auto-properties bypass
    ''' prs_Property_Changed, so setting them is not tracked. ModificationDate is nullable, while
    ''' CreationDate is not.
    ''' </summary>
    Public Class cls_employee_lzk2
        Inherits database.cls_functions

        Public Const Table As String = "tbl_td_employee_lzk"

        Public Property Id As Guid
        Public Property IdEmployee As Guid
        Public Property DateTime As DateTime
        Public Property TimeBooking As Decimal
        Public Property BookingType As String
        Public Property Comment As String
        Public Property Creator As String
        Public Property CreationDate As DateTime
        Public Property Modifier As String
        Public Property ModificationDate As Date?
    End Class

End Class
End Namespace
