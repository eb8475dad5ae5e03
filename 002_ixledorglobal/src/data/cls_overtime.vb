' Holds two data classes for time tracking. cls_overtime carries one overtime booking row as
' properties whose setters pass every change to prs_Property_Changed, stamp the current user and
' time when the booking type, value or comment really change, and notify a single registered
' observer whenever Payout is set. Shiftshedule builds the shift plan view: pus_Fill gathers the
' employees to show from two SQL queries, then fills each employee's daily entries and looks up
' the entries for the start date and for shift group change dates. The shared
' pusf_fill_datatable_shiftshedule overloads build a PIVOT query with one column per day, and they
' bind parameters under the same names that the matching SQL builder writes into the text.
Namespace data
    Partial Public Class timetracking
        Partial Public Class cls_overtime
            Inherits database.cls_functions
            Implements IObserver_Subject

#Region "Properties"
            'table column
            Private _Bookingtype As Integer 'Bookingtype
            ''' <summary>
            ''' Each property mirrors a table column: the getter returns the backing field, and the
            ''' setter never writes the field itself but hands it to prs_Property_Changed together
            ''' with the new value and the column name.
            ''' </summary>
            Public Property Bookingtype() As Integer 'Bookingtype
                Get
                    Return _Bookingtype
                End Get
                Set(ByVal Value As Integer) 'Bookingtype
                    ' The editor stamp is taken only when the value really differs, so assigning
                    ' the same booking type again leaves ID_Editor and Editdate as they were.
                    ' ID_Editor is set through its property and so also goes through
                    ' prs_Property_Changed, while Editdate is written straight to its field.
                    If _Bookingtype <> Value Then

                        ID_Editor = system_config.pcls_credentials.id_user
                        _Editdate = Date.Now
                    End If
                    ' Runs after the stamp, whether or not the value differs.
                    prs_Property_Changed(Me._Bookingtype, Value, "Bookingtype")

                End Set
            End Property
            'table column
            Private _Bookingworth As Decimal 'Bookingworth
            Public Property Bookingworth() As Decimal 'Bookingworth
                Get
                    Return _Bookingworth
                End Get
                Set(ByVal Value As Decimal) 'Bookingworth
                    ' Same stamping rule as Bookingtype: changing the value from 1.5 to 2.0
                    ' records the current user and time, but assigning 1.5 again while it already
                    ' holds 1.5 does not.
                    If _Bookingworth <> Value Then

                        ID_Editor = system_config.pcls_credentials.id_user
                        _Editdate = Date.Now
                    End If
                    prs_Property_Changed(Me._Bookingworth, Value, "Bookingworth")

                End Set
            End Property
            'table column
            Private _Payout As Boolean 'Payout
            Public Property Payout() As Boolean 'Payout
                Get
                    Return _Payout
                End Get
                Set(ByVal Value As Boolean) 'Payout
                    ' Unlike the other business columns, Payout never stamps the editor, and it
                    ' notifies the observer on every assignment, even when the value is unchanged.
                    ' The notification comes only after prs_Property_Changed has been given the
                    ' new value.
                    prs_Property_Changed(Me._Payout, Value, "Payout")
                    NotifyObserver()
                End Set
            End Property
            'table column
            Private _Comment As String 'Comment
            Public Property Comment() As String 'Comment
                Get
                    Return _Comment
                End Get
                Set(ByVal Value As String) 'Comment
                    ' In Visual Basic, <> on strings treats Nothing and an empty string as equal,
                    ' so switching between those two does not stamp the editor.
                    If _Comment <> Value Then

                        ID_Editor = system_config.pcls_credentials.id_user
                        _Editdate = Date.Now
                    End If
                    prs_Property_Changed(Me._Comment, Value, "Comment")

                End Set
            End Property
            'table column
            Private _ID_Creator As System.Guid 'ID_Creator
            Public Property ID_Creator() As System.Guid 'ID_Creator
                Get
                    Return _ID_Creator
                End Get
                Set(ByVal Value As System.Guid) 'ID_Creator
                    prs_Property_Changed(Me._ID_Creator, Value, "ID_Creator")
                End Set
            End Property
            'table column
            Private _Creationdate As System.Nullable(Of Date) 'Creationdate
            Public Property Creationdate() As System.Nullable(Of Date) 'Creationdate
                Get
                    ' When a date is present, the getter returns a new Nullable that wraps the
                    ' same date. When no date is present, it returns the empty field, so callers
                    ' see HasValue False rather than a default date. The other date getters below
                    ' follow the same pattern.
                    If _Creationdate.HasValue Then
                        Return New System.Nullable(Of Date)(CType(_Creationdate.Value, Date))
                    Else
                        Return _Creationdate
                    End If
                End Get
                Set(ByVal Value As System.Nullable(Of Date)) 'Creationdate
                    prs_Property_Changed(Me._Creationdate, Value, "Creationdate")
                End Set
            End Property
            'table column
            Private _ID_Editor As System.Guid 'ID_Editor
            Public Property ID_Editor() As System.Guid 'ID_Editor
                Get
                    Return _ID_Editor
                End Get
                Set(ByVal Value As System.Guid) 'ID_Editor
                    prs_Property_Changed(Me._ID_Editor, Value, "ID_Editor")
                End Set
            End Property
            'table column
            Private _Editdate As System.Nullable(Of Date) 'Editdate
            ''' <summary>
            ''' The Bookingtype, Bookingworth and Comment setters write _Editdate directly and so
            ''' skip this setter. Only an assignment made through this property reaches
            ''' prs_Property_Changed.
            ''' </summary>
            Public Property Editdate() As System.Nullable(Of Date) 'Editdate
                Get
                    If _Editdate.HasValue Then
                        Return New System.Nullable(Of Date)(CType(_Editdate.Value, Date))
                    Else
                        Return _Editdate
                    End If
                End Get
                Set(ByVal Value As System.Nullable(Of Date)) 'Editdate
                    prs_Property_Changed(Me._Editdate, Value, "Editdate")
                End Set
            End Property
            'table column
            Private _ID_Payout_User As System.Guid 'ID_Payout_User
            Public Property ID_Payout_User() As System.Guid 'ID_Payout_User
                Get
                    Return _ID_Payout_User
                End Get
                Set(ByVal Value As System.Guid) 'ID_Payout_User
                    prs_Property_Changed(Me._ID_Payout_User, Value, "ID_Payout_User")
                End Set
            End Property
            'table column
            Private _Payoutdate As System.Nullable(Of Date) 'Payoutdate
            Public Property Payoutdate() As System.Nullable(Of Date) 'Payoutdate
                Get
                    If _Payoutdate.HasValue Then
                        Return New System.Nullable(Of Date)(CType(_Payoutdate.Value, Date))
                    Else
                        Return _Payoutdate
                    End If
                End Get
                Set(ByVal Value As System.Nullable(Of Date)) 'Payoutdate
                    prs_Property_Changed(Me._Payoutdate, Value, "Payoutdate")
                End Set
            End Property
            'table column
            Private _Paidout As Boolean 'Paidout
            Public Property Paidout() As Boolean 'Paidout
                Get
                    Return _Paidout
                End Get
                Set(ByVal Value As Boolean) 'Paidout
                    prs_Property_Changed(Me._Paidout, Value, "Paidout")
                End Set
            End Property
            'table column
            Private _ID_Locking_User As System.Guid 'ID_Locking_User
            Public Property ID_Locking_User() As System.Guid 'ID_Locking_User
                Get
                    Return _ID_Locking_User
                End Get
                Set(ByVal Value As System.Guid) 'ID_Locking_User
                    prs_Property_Changed(Me._ID_Locking_User, Value, "ID_Locking_User")
                End Set
            End Property
            'table column
            Private _Lockingdate As System.Nullable(Of Date) 'Lockingdate
            Public Property Lockingdate() As System.Nullable(Of Date) 'Lockingdate
                Get
                    If _Lockingdate.HasValue Then
                        Return New System.Nullable(Of Date)(CType(_Lockingdate.Value, Date))
                    Else
                        Return _Lockingdate
                    End If
                End Get
                Set(ByVal Value As System.Nullable(Of Date)) 'Lockingdate
                    prs_Property_Changed(Me._Lockingdate, Value, "Lockingdate")
                End Set
            End Property
            'table column
            Private _Locked As Boolean 'Locked
            Public Property Locked() As Boolean 'Locked
                Get
                    Return _Locked
                End Get
                Set(ByVal Value As Boolean) 'Locked
                    prs_Property_Changed(Me._Locked, Value, "Locked")
                End Set
            End Property
            'table column
            Private _ID_Overtime As System.Guid 'ID_Overtime
            Public Property ID_Overtime() As System.Guid 'ID_Overtime
                Get
                    Return _ID_Overtime
                End Get
                Set(ByVal Value As System.Guid) 'ID_Overtime
                    prs_Property_Changed(Me._ID_Overtime, Value, "ID_Overtime")
                End Set
            End Property

#End Region

#Region "observer"

            ''' <summary>
            ''' There is only one observer slot, so registering a second observer replaces the
            ''' first.
            ''' </summary>
            Private cls_observer As IObserver

            Public Sub AddObserver(ByVal observer As IObserver) Implements IObserver_Subject.AddObserver
                cls_observer = observer
            End Sub

            ''' <summary>
            ''' Clears the slot whatever observer is passed in, even one that was never registered.
            ''' </summary>
            Public Sub RemoveObserver(observer As IObserver) Implements IObserver_Subject.RemoveObserver
                cls_observer = Nothing
            End Sub

            Public Sub NotifyObserver() Implements IObserver_Subject.NotifyObserver
                ' When no observer is registered, notifying does nothing, so Payout can be set
                ' safely before AddObserver is called.
                If Not cls_observer Is Nothing Then cls_observer.updateObserver()

            End Sub

#End Region
        End Class

        Partial Public Class Shiftshedule
            Inherits database.cls_functions

#Region "Declare Instance-Variables"
            'Für die Anzeige wird eine Liste mit allen Schichtplänen eines Mitarbeiter geführt,
            'pro Mitarbeiter wird die Liste mit den täglichen Buchungen gefüllt

            Public List_Shiftshedule_Employee As New List(Of Shiftshedule_Employee)



#End Region

            ''' <summary>
            ''' Replaces List_Shiftshedule_Employee with a freshly built list for the range, so
            ''' entries from an earlier call are dropped. The optional idEmployee narrows both the
            ''' SQL selection and the per-employee work below.
            ''' </summary>
            Public Sub pus_Fill(ByVal dateFrom As Date, ByVal dateTo As Date, Optional ByVal idEmployee As System.Guid = Nothing)

                Try

                    'Für jeden Mitarbeiter wird anhand des Zeitraumes die Liste mit den jeweiligen Schichtplänen geführt
                    List_Shiftshedule_Employee = prf_GetShiftsheduleEmployeeList(dateFrom, dateTo, idEmployee)

                    For Each employee In List_Shiftshedule_Employee
                        ' An omitted Guid argument equals Nothing, which is Guid.Empty, so with no
                        ' filter every employee in the list passes this test.
                        If idEmployee = Nothing OrElse idEmployee = employee.id Then
                            'Für jeden Mitarbeiter wird die Liste mit den täglichen Buchungen gefüllt
                            Shiftshedule_Worth.puss_fill_lst_shiftshedule_worth(employee.id, dateFrom, dateTo, employee.List_Shiftshedule_Worth)

                            ' These are the shift group assignments of the employee. Only
                            ' assignments whose change date lies inside dateFrom to dateTo, both
                            ' ends included, are used below.
                            Dim lst_employee_shiftshedulegroups = staff.cls_employee_shiftshedulegroup.pusf_fill_lst_shiftshedulegroup(employee.id)

                            If lst_employee_shiftshedulegroups IsNot Nothing Then
                                If lst_employee_shiftshedulegroups.Count > 0 Then

                                    For Each esg In lst_employee_shiftshedulegroups


                                        ' The result is discarded; the lookup runs for its effect,
                                        ' including loading timebookings for that day if they are
                                        ' missing. Example: for a range from the 1st to the 31st,
                                        ' with changes on the 10th and on a day in the previous
                                        ' month, only the 10th is looked up.
                                        If esg.Change_date >= dateFrom AndAlso esg.Change_date <= dateTo Then
                                            puf_Search_Shiftshedule_Worth(employee.id, esg.Change_date)
                                        End If

                                    Next

                                End If
                            End If

                            ' Active employees also get the start day looked up. Inactive
                            ' employees are skipped here, although puf_Search_Shiftshedule_Worth
                            ' would still serve them for days before their exit date.
                            If employee.Inactive = False Then
                                puf_Search_Shiftshedule_Worth(employee.id, dateFrom)
                            End If
                        End If
                    Next
                Catch ex As Exception
                    Throw ex
                End Try

            End Sub

            ''' <summary>
            ''' Merges two sources into one list without duplicates. The first source is employees
            ''' who already have shift rows between dateFrom and dateTo. The second is active
            ''' employees with planning switched on whose planning date is on or before dateTo. Each
            ''' new employee is filled by its own pus_Fill before it is added, and the list is
            ''' sorted by Name at the end.
            ''' </summary>
            Private Function prf_GetShiftsheduleEmployeeList(ByVal dateFrom As Date,
                                                            ByVal dateTo As Date,
                                                            Optional ByVal vIdEmployee As System.Guid = Nothing) As List(Of Shiftshedule_Employee)
                Try
                    Dim lstemployee As New List(Of Shiftshedule_Employee)
                    Using oCommand As New SqlClient.SqlCommand()
                        With oCommand
                            ' Both date bounds are inclusive, and rows are compared on the Date
                            ' column as stored.
                            .CommandText = "SELECT DISTINCT(ID_Employee) AS ID FROM tbl_td_shiftshedule WHERE Date >= @Param1 AND Date <= @Param2"
                            .Parameters.AddWithValue("@Param1", dateFrom)
                            .Parameters.AddWithValue("@Param2", dateTo)
                            ' An empty Guid means no filter. Otherwise the condition and its
                            ' parameter are appended, so only that employee comes back.
                            If vIdEmployee <> Nothing Then
                                .CommandText += " AND ID_Employee = @IdEmployee"
                                .Parameters.AddWithValue("IdEmployee", vIdEmployee)
                            End If
                        End With
                        Using oDatatable = variables.cls_database_global.puf_fill_datatable(oCommand)
                            If Not oDatatable Is Nothing Then
                                For Each orow As DataRow In oDatatable.Rows
                                    Dim IsEmployee As Boolean = False
                                    ' The ID is parsed from its string form, so a row whose ID is
                                    ' DBNull or not a Guid makes Guid.Parse throw, and the
                                    ' exception is rethrown to the caller.
                                    Dim vIdEmp As Guid = Guid.Parse(orow.Item("ID").ToString)
                                    ' Linear scan over the employees collected so far, so each
                                    ' employee is added at most once. The work grows with the
                                    ' square of the number of employees.
                                    For Each Employee In lstemployee
                                        If Employee.id = vIdEmp Then
                                            IsEmployee = True
                                            Exit For
                                        End If
                                    Next
                                    If IsEmployee = False Then
                                        Dim oEmployee As New Shiftshedule_Employee
                                        'Erstellen einer Liste der Schichtpläne
                                        oEmployee.pus_Fill(vIdEmp)
                                        lstemployee.Add(oEmployee)
                                    End If
                                Next
                            End If
                        End Using

                        ' The same command object is reused. @Param1, @Param2 and, when filtering,
                        ' @IdEmployee stay attached from the first query, which is why this text
                        ' only references @Param2 and @IdEmployee and no parameters are added
                        ' again.
                        With oCommand

                            ' An employee counts as active when Inactive is 0 or NULL. The
                            ' planning date only has an upper bound, dateTo, so an employee
                            ' planned long before the range is still included.
                            .CommandText = "SELECT DISTINCT(tbl_md_employee.ID) AS IDEmployee FROM tbl_md_employee, tbl_md_worktime_configuration WHERE tbl_md_employee.ID = tbl_md_worktime_configuration.ID_Owner AND tbl_md_worktime_configuration.Planning = 1 AND tbl_md_worktime_configuration.Planning_Date <= @Param2 AND (tbl_md_employee.Inactive = 0 OR tbl_md_employee.Inactive IS NULL)"
                            If vIdEmployee <> Nothing Then
                                .CommandText += " AND tbl_md_employee.id = @IdEmployee"
                            End If


                        End With
                        Using oDatatable = variables.cls_database_global.puf_fill_datatable(oCommand)
                            If Not oDatatable Is Nothing Then
                                For Each orow As DataRow In oDatatable.Rows
                                    Dim IsEmployee As Boolean = False
                                    Dim vIdEmp As Guid = Guid.Parse(orow.Item("IDEmployee").ToString)

                                    ' An employee returned by both queries, such as a planned
                                    ' employee who already has shift rows in the range, is kept
                                    ' once, as the entry created from the first query.
                                    For Each Employee In lstemployee
                                        If Employee.id = vIdEmp Then
                                            IsEmployee = True
                                            Exit For
                                        End If
                                    Next
                                    If IsEmployee = False Then
                                        Dim oEmployee As New Shiftshedule_Employee
                                        'Erstellen einer Liste der Schichtpläne
                                        oEmployee.pus_Fill(vIdEmp)
                                        lstemployee.Add(oEmployee)
                                    End If
                                Next
                            End If
                        End Using


                    End Using
                    ' The comparison returns 0 when either Name is Nothing, so such an employee
                    ' counts as equal to every other and its position after sorting is not fixed.
                    ' String.CompareTo orders by the current culture.
                    lstemployee.Sort(Function(x, y) If(x.Name IsNot Nothing AndAlso y.Name IsNot Nothing, x.Name.CompareTo(y.Name), 0))
                    Return lstemployee
                Catch ex As Exception
                    Throw ex
                End Try
            End Function

#Region "regio shiftsheduleworth"

            ''' <summary>
            ''' Fills each given entry in place from its tbl_td_shiftshedule row, matched on
            ''' employee and date. It then loads that day's timebookings and calls pus_AcceptChanges
            ''' only after both loads. The list reference itself is never reassigned.
            ''' </summary>
            Public Sub pus_fill_shiftworth(ByRef List_ShiftsheduleWorth As List(Of Shiftshedule_Worth))

                Try

                    ' The key list is built once, and its two values are overwritten for each
                    ' entry. The item names must therefore stay the column names id_employee and
                    ' date.
                    Dim oValuelist As New List(Of database.cls_item_value)
                    oValuelist.Add(New database.cls_item_value With {.item = "id_employee"})
                    oValuelist.Add(New database.cls_item_value With {.item = "date"})

                    For Each shifts In List_ShiftsheduleWorth
                        oValuelist(0).value = shifts.Id_employee
                        oValuelist(1).value = shifts.Date
                        variables.cls_database_global.pus_fill_class(shifts, "tbl_td_shiftshedule", Nothing, oValuelist, Nothing, Nothing)
                        shifts.cls_timebookings = shifts.puf_GetTimebooking(shifts.Id_employee, shifts.Date)
                        shifts.pus_AcceptChanges()
                    Next

                Catch ex As Exception
                    Throw ex
                End Try

            End Sub

            ''' <summary>
            ''' Returns Nothing when the employee is not in List_Shiftshedule_Employee, or is
            ''' inactive with an exit date on or before selectedDate. Otherwise it asks the employee
            ''' for the entry of that day without its time part, passing True, and loads
            ''' timebookings if the entry has none yet.
            ''' </summary>
            Public Function puf_Search_Shiftshedule_Worth(ByVal idEmployee As Guid, ByVal selectedDate As Date) As Shiftshedule_Worth

                Try
                    Dim oShiftshedule_Employee As Shiftshedule_Employee = puf_Search_Shiftshedule_Employee(idEmployee)
                    If oShiftshedule_Employee Is Nothing Then Return Nothing

                    Dim oValue As Shiftshedule_Worth = Nothing
                    ' An inactive employee is still served for days strictly before Exit_date.
                    ' With an exit on the 15th, the 14th returns an entry and the 15th returns
                    ' Nothing.
                    If (oShiftshedule_Employee.Inactive = True AndAlso oShiftshedule_Employee.Exit_date > selectedDate) OrElse oShiftshedule_Employee.Inactive = False Then
                        ' Formatting selectedDate as a short date string and parsing it back drops
                        ' the time of day, so lookups work on whole days. Both steps use the
                        ' current culture.
                        oValue = oShiftshedule_Employee.puf_Search_ShiftsheduleWorth(CDate(selectedDate.ToShortDateString()), True)
                    Else
                        Return Nothing
                    End If

                    ' Timebookings are loaded only once per entry, and later lookups of the same
                    ' day reuse them.
                    If oValue.cls_timebookings Is Nothing Then oValue.cls_timebookings = oValue.puf_GetTimebooking(idEmployee, CDate(selectedDate.ToShortDateString()))

                    Return oValue

                Catch ex As Exception
                    Throw ex
                End Try

            End Function

            ''' <summary>
            ''' Returns the first entry with a matching id, or Nothing. The result depends on
            ''' pus_Fill having filled the list first.
            ''' </summary>
            Public Function puf_Search_Shiftshedule_Employee(ByVal idEmployee As Guid) As Shiftshedule_Employee

                Try

                    For Each oshiftshedule_Employee In List_Shiftshedule_Employee
                        If oshiftshedule_Employee.id = idEmployee Then Return oshiftshedule_Employee
                    Next

                    Return Nothing

                Catch ex As Exception
                    Throw ex
                End Try

            End Function

            Public Shared Function pusf_fill_datatable_shiftshedule(ByVal date_from As Date,
                                                                    ByVal date_to As Date,
                                                                    ByVal id_location As Guid,
                                                                    ByVal show_shiftshedule_group As Boolean,
                                                                    ByVal id_employee As Guid,
                                                                    ByVal id_shiftshedulegroup As Guid) As DataTable
                Try

                    Using oCommand As New SqlClient.SqlCommand

                        ' The Guid type of the last argument selects the single-group builder
                        ' overload.
                        oCommand.CommandText = prsf_get_pivot_shiftshedule_sqlstring(date_from, date_to, id_location, show_shiftshedule_group, id_employee, id_shiftshedulegroup)
                        With oCommand.Parameters
                            .AddWithValue("@Param1", date_from)
                            .AddWithValue("@Param2", date_to)
                            .AddWithValue("@Param3", staff.cls_employee.Employee_Type.Employee)
                            .AddWithValue("@Param4", id_location)
                            .AddWithValue("@Param5", id_employee)
                            .AddWithValue("@Param6", id_shiftshedulegroup)
                        End With

                        Return variables.cls_database_global.puf_fill_datatable(oCommand)

                    End Using

                Catch ex As Exception
                    Throw ex
                End Try

            End Function

            Public Shared Function pusf_fill_datatable_shiftshedule(ByVal date_from As Date,
                                                                    ByVal date_to As Date,
                                                                    ByVal id_location As Guid,
                                                                    ByVal show_shiftshedule_group As Boolean,
                                                                    ByVal id_employee As Guid,
                                                                    Optional ByVal LstShiftshedulegroup As List(Of system_config.cls_values) = Nothing,
                                                                    Optional ByVal _InfoPoint As Boolean = False) As DataTable
                Try

                    Using oCommand As New SqlClient.SqlCommand

                        If Not _InfoPoint Then
                            oCommand.CommandText = prsf_get_pivot_shiftshedule_sqlstring(date_from, date_to, id_location, show_shiftshedule_group, id_employee, LstShiftshedulegroup)
                        Else
                            oCommand.CommandText = prsf_get_pivot_shiftshedule_sqlstring_for_infopoint(date_from, date_to, LstShiftshedulegroup)
                        End If
                        With oCommand.Parameters
                            .AddWithValue("@Param1", date_from)
                            .AddWithValue("@Param2", date_to)
                            .AddWithValue("@Param3", staff.cls_employee.Employee_Type.Employee)
                            .AddWithValue("@Param4", id_location)
                            .AddWithValue("@Param5", id_employee)
                            If LstShiftshedulegroup IsNot Nothing Then
                                ' Example: a list of three groups binds @GParam0, @GParam1 and
                                ' @GParam2 to the Id of the first, second and third group.
                                For i As Integer = 0 To LstShiftshedulegroup.Count - 1
                                    .AddWithValue("@GParam" + i.ToString, LstShiftshedulegroup(i).Id)
                                Next
                            End If


                        End With

                        Return variables.cls_database_global.puf_fill_datatable(oCommand)

                    End Using

                Catch ex As Exception
                    Throw ex
                End Try

            End Function


            ''' <summary>
            ''' Builds an SQL Server PIVOT query with one row per employee and one column per day
            ''' from dateFrom to dateTo. Each cell holds the smallest value_guid for that employee
            ''' and day. The inner query turns the date into Datum with CONVERT style 104
            ''' (dd.mm.yyyy), and the column names built below must match those strings exactly.
            ''' </summary>
            Private Shared Function prsf_get_pivot_shiftshedule_sqlstring(ByVal dateFrom As Date,
                                                                     ByVal dateTo As Date,
                                                                     ByVal idLocation As Guid,
                                                                     Optional ByVal show_shiftshedule_group As Boolean = False,
                                                                     Optional ByVal idEmployee As Guid = Nothing,
                                                                     Optional ByVal idShiftshedulegroup As Guid = Nothing) As String
                Try

                    Dim oSqlString As String = "SELECT 
                        * 
                    FROM 
                        (SELECT 
                            CONVERT(NVARCHAR, [Date], 104) AS Datum, tbl_td_shiftshedule.ID_Employee, tbl_md_employee.name + ', ' + tbl_md_employee.firstname + ' (' + CONVERT(NVARCHAR, tbl_md_employee.number) + ')' AS Name, tbl_td_shiftshedule.value_guid AS Value "
                    ' Gruppe sits in the inner select, so PIVOT also groups by it: an employee
                    ' whose days carry different group values gets one row per value. The left
                    ' join that supplies it is added under the same flag.
                    If show_shiftshedule_group Then oSqlString += ",tbl_sys_values.number_worth AS Gruppe "
                    oSqlString += "FROM
                         tbl_md_employee
                     INNER JOIN 
                         tbl_td_shiftshedule
                     ON
                         tbl_md_employee.id = tbl_td_shiftshedule.id_employee"

                    If show_shiftshedule_group Then
                        oSqlString += " LEFT JOIN tbl_sys_values ON tbl_sys_values.id = tbl_td_shiftshedule.ID_Shiftshedulegroup "
                    End If

                    ' The assignment join is needed by the ID_Group condition further down. If an
                    ' employee has several assignment rows, source rows repeat, and MIN folds the
                    ' repeats into one cell.
                    If idShiftshedulegroup <> Guid.Empty Then
                        oSqlString += " LEFT JOIN tbl_md_employee_shiftshedulegroup ON tbl_md_employee.id = tbl_md_employee_shiftshedulegroup.id_employee "
                    End If

                    oSqlString += " WHERE 
                         tbl_td_shiftshedule.Date >= @Param1 AND 
                         tbl_td_shiftshedule.Date <= @Param2"

                    ' Each filter is appended only for a non-empty Guid, which matches the
                    ' parameters the caller always binds.
                    If idLocation <> Guid.Empty Then oSqlString += " AND tbl_md_employee.ID_Location = @Param4 "
                    If idEmployee <> Guid.Empty Then oSqlString += " AND tbl_md_employee.ID = @Param5 "
                    If idShiftshedulegroup <> Guid.Empty Then oSqlString += " AND tbl_md_employee_shiftshedulegroup.ID_Group = @Param6 "

                    oSqlString += ") 
                   AS Art
                   PIVOT (MIN(Value) FOR [Datum] IN ("

                    ' The column list holds the first day, then one bracketed name for each
                    ' following day. TotalDays is converted to Integer: with dateFrom at midnight
                    ' on the 1st and dateTo at midnight on the 3rd, iAnz is 2, the loop runs
                    ' twice, and the columns are the 1st, 2nd and 3rd. If dateTo is earlier than
                    ' dateFrom, the loop does not run and only dateFrom is listed.
                    Dim oDateSqlString As String = Nothing
                    ' ToShortDateString follows the current culture. The names line up with the
                    ' style 104 Datum values only when that culture writes dates as dd.mm.yyyy;
                    ' otherwise the pivot finds no matching values and the day columns stay empty.
                    oDateSqlString = "[" + dateFrom.ToShortDateString().ToString() + "],"

                    Dim sum As TimeSpan = dateTo.Subtract(dateFrom)
                    Dim iAnz As Integer = sum.TotalDays
                    Dim oDate As Date = dateFrom

                    For i As Integer = 0 To iAnz - 1
                        oDate = oDate.AddDays(1)
                        oDateSqlString += " [" + oDate.ToShortDateString().ToString() + "],"
                    Next

                    ' Removes the comma left after the last column name.
                    oDateSqlString = oDateSqlString.Trim(",")
                    oSqlString += oDateSqlString & ")) AS ERG ORDER BY Name"

                    Return oSqlString

                Catch ex As Exception
                    Throw ex
                End Try
            End Function

            Private Shared Function prsf_get_pivot_shiftshedule_sqlstring(ByVal dateFrom As Date,
                                                                     ByVal dateTo As Date,
                                                                     ByVal idLocation As Guid,
                                                                     Optional ByVal show_shiftshedule_group As Boolean = False,
                                                                     Optional ByVal idEmployee As Guid = Nothing,
                                                                     Optional ByVal LstShiftshedulegroup As List(Of system_config.cls_values) = Nothing) As String
                Try

                    Dim oSqlString As String = "SELECT 
                        * 
                    FROM 
                        (SELECT 
                            CONVERT(NVARCHAR, [Date], 104) AS Datum, tbl_td_shiftshedule.ID_Employee, tbl_md_employee.name + ', ' + tbl_md_employee.firstname + ' (' + CONVERT(NVARCHAR, tbl_md_employee.number) + ')' AS Name, tbl_td_shiftshedule.value_guid AS Value "
                    If show_shiftshedule_group Then oSqlString += ",tbl_sys_values.number_worth AS Gruppe "
                    oSqlString += "FROM
                         tbl_md_employee
                     INNER JOIN 
                         tbl_td_shiftshedule
                     ON
                         tbl_md_employee.id = tbl_td_shiftshedule.id_employee"

                    If show_shiftshedule_group Then
                        oSqlString += " LEFT JOIN tbl_sys_values ON tbl_sys_values.id = tbl_td_shiftshedule.ID_Shiftshedulegroup "
                    End If

                    If LstShiftshedulegroup IsNot Nothing Then
                        oSqlString += " LEFT JOIN tbl_md_employee_shiftshedulegroup ON tbl_md_employee.id = tbl_md_employee_shiftshedulegroup.id_employee "
                        ' Because this is an inner join, once a group list is given, employees
                        ' with no matching row in qry_md_employee_active_shiftshedulegroup drop
                        ' out entirely.
                        oSqlString += " INNER JOIN
                         qry_md_employee_active_shiftshedulegroup ON tbl_md_employee_shiftshedulegroup.id_employee = qry_md_employee_active_shiftshedulegroup.id_employee AND 
                         tbl_md_employee_shiftshedulegroup.change_date = qry_md_employee_active_shiftshedulegroup.change_date "
                    End If

                    oSqlString += " WHERE 
                         tbl_td_shiftshedule.Date >= @Param1 AND 
                         tbl_td_shiftshedule.Date <= @Param2"

                    If idLocation <> Guid.Empty Then oSqlString += " AND tbl_md_employee.ID_Location = @Param4 "
                    If idEmployee <> Guid.Empty Then oSqlString += " AND tbl_md_employee.ID = @Param5 "
                    If LstShiftshedulegroup IsNot Nothing Then
                        oSqlString += " AND ("
                        ' Example: with two groups, this appends AND
                        ' (tbl_md_employee_shiftshedulegroup.ID_Group = @GParam0 OR
                        ' tbl_md_employee_shiftshedulegroup.ID_Group = @GParam1).
                        For i As Integer = 0 To LstShiftshedulegroup.Count - 1
                            If i = 0 Then
                                oSqlString += "tbl_md_employee_shiftshedulegroup.ID_Group = @GParam" + i.ToString
                            Else
                                oSqlString += " OR tbl_md_employee_shiftshedulegroup.ID_Group = @GParam" + i.ToString
                            End If
                        Next
                        oSqlString += ") "
                    End If

                    oSqlString += ") 
                   AS Art
                   PIVOT (MIN(Value) FOR [Datum] IN ("

                    Dim oDateSqlString As String = Nothing
                    oDateSqlString = "[" + dateFrom.ToShortDateString().ToString() + "],"

                    ' The day columns are built exactly as in the single-group builder, so the
                    ' same culture rule and range arithmetic apply.
                    Dim sum As TimeSpan = dateTo.Subtract(dateFrom)
                    Dim iAnz As Integer = sum.TotalDays
                    Dim oDate As Date = dateFrom

                    For i As Integer = 0 To iAnz - 1
                        oDate = oDate.AddDays(1)
                        oDateSqlString += " [" + oDate.ToShortDateString().ToString() + "],"
                    Next

                    oDateSqlString = oDateSqlString.Trim(",")
                    oSqlString += oDateSqlString & ")) AS ERG ORDER BY Name"

                    Return oSqlString

                Catch ex As Exception
                    Throw ex
                End Try
            End Function

            ''' <summary>
            ''' Always selects Gruppe through a left join on the shift row's own group, so the pivot
            ''' has one row per employee and group value. The only filters are the date range and,
            ''' optionally, the group list.
            ''' </summary>
            Private Shared Function prsf_get_pivot_shiftshedule_sqlstring_for_infopoint(ByVal dateFrom As Date,
                                                                     ByVal dateTo As Date,
                                                                     ByVal LstShiftshedulegroup As List(Of system_config.cls_values)) As String
                Try

                    Dim oSqlString As String = "SELECT 
                        * 
                    FROM 
                        (
                        SELECT        CONVERT(NVARCHAR, dbo.tbl_td_shiftshedule.Date, 104) AS Datum, dbo.tbl_td_shiftshedule.ID_Employee, dbo.tbl_md_employee.name + ', ' + dbo.tbl_md_employee.firstname + ' (' + CONVERT(NVARCHAR, 
                         dbo.tbl_md_employee.number) + ')' AS Name, dbo.tbl_td_shiftshedule.Value_Guid AS Value, dbo.tbl_sys_values.number_worth AS Gruppe
FROM            dbo.tbl_md_employee INNER JOIN
                         dbo.tbl_td_shiftshedule ON dbo.tbl_md_employee.id = dbo.tbl_td_shiftshedule.ID_Employee LEFT OUTER JOIN
                         dbo.tbl_sys_values ON dbo.tbl_sys_values.id = dbo.tbl_td_shiftshedule.id_shiftshedulegroup
WHERE    
                         tbl_td_shiftshedule.Date >= @Param1 AND 
                         tbl_td_shiftshedule.Date <= @Param2"


                    ' Filters on the group stored on each shift row rather than on the employee's
                    ' assignment, so each day counts toward the group it was planned under.
                    If LstShiftshedulegroup IsNot Nothing Then
                        oSqlString += " AND ("
                        For i As Integer = 0 To LstShiftshedulegroup.Count - 1
                            If i = 0 Then
                                oSqlString += "tbl_td_shiftshedule.id_shiftshedulegroup = @GParam" + i.ToString
                            Else
                                oSqlString += " OR tbl_td_shiftshedule.id_shiftshedulegroup = @GParam" + i.ToString
                            End If
                        Next
                        oSqlString += ") "
                    End If

                    oSqlString += ") 
                   AS Art
                   PIVOT (MIN(Value) FOR [Datum] IN ("

                    Dim oDateSqlString As String = Nothing
                    oDateSqlString = "[" + dateFrom.ToShortDateString().ToString() + "],"

                    ' Same inclusive day range as the other builders, with dateFrom always present
                    ' as the first column.
                    Dim sum As TimeSpan = dateTo.Subtract(dateFrom)
                    Dim iAnz As Integer = sum.TotalDays
                    Dim oDate As Date = dateFrom

                    For i As Integer = 0 To iAnz - 1
                        oDate = oDate.AddDays(1)
                        oDateSqlString += " [" + oDate.ToShortDateString().ToString() + "],"
                    Next

                    oDateSqlString = oDateSqlString.Trim(",")
                    oSqlString += oDateSqlString & ")) AS ERG ORDER BY Name"

                    Return oSqlString

                Catch ex As Exception
                    Throw ex
                End Try
            End Function

#End Region

        End Class

    End Class
End Namespace
