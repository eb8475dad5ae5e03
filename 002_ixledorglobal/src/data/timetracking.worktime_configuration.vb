' Finds the daily worktime record that applies to an employee on a given date, and holds each
' employee's worktime configuration. The lookup loads the employee and turns the date into a
' weekday sequence from 1 to 7. It then either queries the shift schedule tables, when the
' employee's configuration marks shift work, or picks the matching entry from the employee's own
' worktime list. cls_worktime_configuration keeps three groups of mutually exclusive flags:
' setting one flag True clears its siblings and records a matching enum value, which the puf_
' functions read back. Views is a plain property holder, and taskmanagement is declared with no
' members.
Imports System.Data.SqlClient
Imports ixledor.database
Imports ixledor.database.Global_Functions
Imports ixledor.global.variables
Namespace data
Partial Public Class timetracking
  Partial Public Class cls_worktime
    Inherits ixledor.database.cls_functions
    Implements IObserver
    Implements IObserver_Subject
    ''' <summary>
    ''' Returns Nothing when no entry in the employee's worktime list has the weekday's Sequence.
    ''' idValueWorth is only used on the shift path.
    ''' </summary>
    Public Shared Function pusf_get_cls_worktime(idEmployee As Guid, currentDate As Date, idValueWorth As Guid) As cls_worktime
      Try
        Dim cls_worktime As cls_worktime = Nothing
        Dim int_DayofWeek As Integer = 0
        Dim cls_employee = New staff.cls_employee
        cls_employee.pus_Fill(idEmployee)
        ' DayOfWeek numbers Sunday as 0, so this explicit mapping makes Monday 1 and Sunday 7. For
        ' example, a Sunday date yields 7, not 0, for the Sequence comparison below.
        Select Case currentDate.DayOfWeek
          Case DayOfWeek.Monday
            int_DayofWeek = 1
          Case DayOfWeek.Tuesday
            int_DayofWeek = 2
          Case DayOfWeek.Wednesday
            int_DayofWeek = 3
          Case DayOfWeek.Thursday
            int_DayofWeek = 4
          Case DayOfWeek.Friday
            int_DayofWeek = 5
          Case DayOfWeek.Saturday
            int_DayofWeek = 6
          Case DayOfWeek.Sunday
            int_DayofWeek = 7
        End Select
        ' Shift workers never reach lst_worktime; their record comes only from the shift schedule
        ' tables.
        If cls_employee.cls_worktime_configuration.Worktime_shift = True Then
          Return prsf_get_cls_worktime_shiftmodel(idEmployee, idValueWorth, int_DayofWeek)
        End If
        ' The first entry with a matching Sequence wins, and any later duplicates are ignored.
        For Each cls_worktime_local As cls_worktime In cls_employee.lst_worktime
          If cls_worktime_local.Sequence = int_DayofWeek Then
            cls_worktime = cls_worktime_local
            Exit For
          End If
        Next
        Return cls_worktime
      Catch ex As Exception
        Throw ex
      End Try
    End Function

    Public Shared Function pusf_get_cls_worktime(cls_employee As staff.cls_employee, _date As Date, cls_valueworth As system_config.cls_values) As cls_worktime
      Try
        If cls_valueworth Is Nothing Then
          Return pusf_get_cls_worktime(cls_employee.id, _date, Nothing)
        Else
          Return pusf_get_cls_worktime(cls_employee.id, _date, cls_valueworth.Id)
        End If
      Catch ex As Exception
        Throw ex
      End Try
    End Function


    ''' <summary>
    ''' Tries the employee's own shift assignment for the value worth first, then the default
    ''' schedule of that worth. It returns Nothing if neither yields a worktime ID, and otherwise
    ''' loads that worktime together with its breaks.
    ''' </summary>
    Private Shared Function prsf_get_cls_worktime_shiftmodel(idEmployee As Guid, idValueWorth As Guid, weekDay As Integer) As cls_worktime
      Dim conn As New SqlConnection(cls_database_global.conn_str)
      Try
        ' Joins the employee's shift type assignment for this value worth to its shift schedule,
        ' and that schedule to its worktime row for the weekday.
        Dim sql_check As String = "SELECT tbl_md_worktime.ID FROM tbl_md_employee_shifttype INNER JOIN tbl_sys_worth_shiftshedule ON tbl_md_employee_shifttype.ID_Model = tbl_sys_worth_shiftshedule.ID " &
                                   "INNER JOIN tbl_md_worktime ON  tbl_sys_worth_shiftshedule.ID = tbl_md_worktime.ID_Owner WHERE tbl_md_worktime.Sequence = @Param1 AND tbl_md_employee_shifttype.ID_Employee = @Param2 AND tbl_md_employee_shifttype.ID_Worth = @Param3"
        ' This fallback uses only @Param1 and @Param3, so the parameters already added for the
        ' first query can stay on the command unchanged.
        Dim sql_default As String = "SELECT tbl_md_worktime.ID FROM tbl_sys_worth_shiftshedule INNER JOIN tbl_md_worktime ON tbl_sys_worth_shiftshedule.ID = tbl_md_worktime.ID_Owner WHERE tbl_md_worktime.Sequence = @Param1 AND tbl_sys_worth_shiftshedule.[default] = 1 AND tbl_sys_worth_shiftshedule.ID_Worth = @Param3"
        Dim id As String = Nothing
        Dim command = New SqlCommand
        Dim List_values As New List(Of cls_item_value)
        Dim cls_worktime = New cls_worktime
        command.CommandText = sql_check
        command.Connection = conn
        With command
          .Parameters.AddWithValue("@Param1", weekDay)
          .Parameters.AddWithValue("@Param2", idEmployee)
          .Parameters.AddWithValue("@Param3", idValueWorth)
        End With
        ' The connection is opened only here, and the Finally block closes it on every exit,
        ' including the early Return Nothing and exceptions.
        If conn.State = ConnectionState.Closed Then conn.Open()
        ' ExecuteScalar returns the first column of the first row, so if several rows match, only
        ' one ID is used. The query runs a second time to read the value it has just checked.
        If pusf_check_DBNULL(command.ExecuteScalar) IsNot Nothing Then
          id = pusf_check_DBNULL(command.ExecuteScalar).ToString
        Else
          id = Nothing
        End If
        ' Falls back only when the employee-specific query produced no ID.
        If id Is Nothing Then
          command.CommandText = sql_default
          If pusf_check_DBNULL(command.ExecuteScalar) IsNot Nothing Then
            id = pusf_check_DBNULL(command.ExecuteScalar).ToString
          Else
            id = Nothing
          End If
          If id Is Nothing Then Return Nothing
        End If

        List_values.Clear()
        ' A single filter item is reused for both loads, so Item(0) below refers to this entry.
        List_values.Add(New cls_item_value With {.item = "ID", .value = Guid.Parse(id)})
        cls_database_global.pus_fill_class(cls_worktime, "tbl_md_worktime", Nothing, List_values, Nothing, Nothing)
        ' Renaming the filter to ID_Owner loads rows of the same table that are owned by the
        ' worktime just read into List_Break. Breaks are therefore stored as worktime rows whose
        ' owner is their worktime.
        List_values.Item(0).item = "ID_Owner"
        cls_database_global.pus_fill_class(cls_worktime.List_Break, "tbl_md_worktime", Nothing, List_values, Nothing, Nothing, True)
        Return cls_worktime
      Catch ex As Exception
        Throw ex
      Finally
        If conn.State = ConnectionState.Open Then
          conn.Close()
        End If
      End Try
    End Function

  End Class
  ''' <summary>
  ''' Stores the flags for week, month or shift time, fixed or variable worktime, fixed or variable
  ''' break time, and planning. Every setter writes through prs_Property_Changed, which receives the
  ''' backing field.
  ''' </summary>
  <Serializable>
  Public Class cls_worktime_configuration
    Inherits cls_functions
    Private _id As Guid
    Private _id_owner As Guid
    Private _worktime_week As Boolean
    Private _worktime_month As Boolean
    Private _worktime_shift As Boolean
    Private _worktime_fixed As Boolean
    Private _worktime_variable As Boolean
    Private _breaktime_fixed As Boolean
    Private _breaktime_variable As Boolean
    Private _planning As Boolean
    ''' <summary>
    ''' Initialised when the instance is created, so a new configuration starts with the creation
    ''' time as its planning date.
    ''' </summary>
    Private _planning_date As Date = Date.Now
    ''' <summary>
    ''' Stored in minutes and kept paired with _worktime_month_summary_output, whichever of the two
    ''' properties is set.
    ''' </summary>
    Private _worktime_month_summary As Integer
    Private _worktime_month_summary_output As String
    Private _worktime_type As Worktime_Type
    Private _worktime_model As Worktime_Model
    Private _breaktime_model As Worktime_Model

    Public Shadows Property Id As Guid
      Get
        Return _id
      End Get
      Set(value As Guid)
        prs_Property_Changed(_id, value)
      End Set
    End Property

    Public Shadows Property Id_owner As Guid
      Get
        Return _id_owner
      End Get
      Set(value As Guid)
        prs_Property_Changed(_id_owner, value)
      End Set
    End Property

    ''' <summary>
    ''' Setting False leaves _worktime_type unchanged, so puf_Worktime_Type can still report a type
    ''' whose flag is now off.
    ''' </summary>
    Public Shadows Property Worktime_week As Boolean
      Get
        Return _worktime_week
      End Get
      Set(value As Boolean)
        prs_Property_Changed(_worktime_week, value)
        If value Then
          prs_Property_Changed(_worktime_month, False)
          prs_Property_Changed(_worktime_shift, False)
          _worktime_type = Worktime_Type.Worktime_Week
        End If
      End Set
    End Property

    Public Shadows Property Worktime_month As Boolean
      Get
        Return _worktime_month
      End Get
      Set(value As Boolean)
        prs_Property_Changed(_worktime_month, value)
        If value Then
          prs_Property_Changed(_worktime_week, False)
          prs_Property_Changed(_worktime_shift, False)
          _worktime_type = Worktime_Type.Worktime_Month
        End If
      End Set
    End Property

    ''' <summary>
    ''' Turning shift on forces planning on, and turning it off clears planning even if planning had
    ''' been set on its own.
    ''' </summary>
    Public Shadows Property Worktime_shift As Boolean
      Get
        Return _worktime_shift
      End Get
      Set(value As Boolean)
        prs_Property_Changed(_worktime_shift, value)
        If value Then
          prs_Property_Changed(_planning, True)
          prs_Property_Changed(_worktime_week, False)
          prs_Property_Changed(_worktime_month, False)
          _worktime_type = Worktime_Type.Worktime_Shift
        Else
          prs_Property_Changed(_planning, False)
        End If
      End Set
    End Property

    ''' <summary>
    ''' Works like the week/month/shift group, but for the pair of fixed and variable worktime
    ''' flags, recorded in _worktime_model.
    ''' </summary>
    Public Shadows Property Worktime_fixed As Boolean
      Get
        Return _worktime_fixed
      End Get
      Set(value As Boolean)
        prs_Property_Changed(_worktime_fixed, value)
        If value Then
          prs_Property_Changed(_worktime_variable, False)
          _worktime_model = Worktime_Model.Worktime_Fixed
        End If
      End Set
    End Property

    Public Shadows Property Worktime_variable As Boolean
      Get
        Return _worktime_variable
      End Get
      Set(value As Boolean)
        prs_Property_Changed(_worktime_variable, value)
        If value Then
          prs_Property_Changed(_worktime_fixed, False)
          _worktime_model = Worktime_Model.Worktime_Variable
        End If
      End Set
    End Property

    Public Shadows Property Breaktime_fixed As Boolean
      Get
        Return _breaktime_fixed
      End Get
      Set(value As Boolean)
        prs_Property_Changed(_breaktime_fixed, value)
        If value Then
          prs_Property_Changed(_breaktime_variable, False)
          _breaktime_model = Worktime_Model.Breaktime_Fixed
        End If
      End Set
    End Property

    Public Shadows Property Breaktime_variable As Boolean
      Get
        Return _breaktime_variable
      End Get
      Set(value As Boolean)
        prs_Property_Changed(_breaktime_variable, value)
        If value Then
          prs_Property_Changed(_breaktime_fixed, False)
          _breaktime_model = Worktime_Model.Breaktime_Variable
        End If
      End Set
    End Property

    Public Shadows Property Planning As Boolean
      Get
        Return _planning
      End Get
      Set(value As Boolean)
        prs_Property_Changed(_planning, value)
      End Set
    End Property

    Public Shadows Property Planning_date As Date
      Get
        Return _planning_date
      End Get
      Set(value As Date)
        prs_Property_Changed(_planning_date, value)
      End Set
    End Property

    ''' <summary>
    ''' The text form is written straight to its field, so only the minutes change goes through
    ''' prs_Property_Changed.
    ''' </summary>
    Public Shadows Property Worktime_month_summary As Integer
      Get
        Return _worktime_month_summary
      End Get
      Set(value As Integer)
        _worktime_month_summary_output = timetracking_functions.pusf_convert_minute_to_timestring(value)

        prs_Property_Changed(_worktime_month_summary, value)
      End Set
    End Property

    Public Shadows Property Worktime_month_summary_output As String
      Get
        Return _worktime_month_summary_output
      End Get
      Set(value As String)
        ' The format is checked before conversion, and the minutes field is updated directly from
        ' the parsed text.
        timetracking_functions.puss_check_timeformat(value)
        _worktime_month_summary = timetracking_functions.pusf_convert_timestring_to_minute(value)
        prs_Property_Changed(_worktime_month_summary_output, value)
      End Set
    End Property


    Public Sub New()

    End Sub
    ''' <summary>
    ''' Fields are set directly, so the setters' side effects on sibling flags do not run here; the
    ''' break-time model is assigned explicitly to match the flag.
    ''' </summary>
    Public Sub New(ByVal idOwner As Guid)
      _id = Guid.NewGuid
      _id_owner = idOwner
      ' _worktime_type and _worktime_model stay at their zero defaults, Worktime_Week and
      ' Worktime_Fixed, which already agree with these flags.
      prs_Property_Changed(_worktime_week, True)
      prs_Property_Changed(_worktime_fixed, True)
      prs_Property_Changed(_breaktime_fixed, True)
      _breaktime_model = Worktime_Model.Breaktime_Fixed
    End Sub
    ''' <summary>
    ''' These return the value last recorded by a setter, or a constructor for the break model. A
    ''' flag set to False does not reset them.
    ''' </summary>
    Public Function puf_Worktime_Type() As Worktime_Type
      Return _worktime_type
    End Function
    Public Function puf_Worktime_Model() As Worktime_Model
      Return _worktime_model
    End Function
    Public Function puf_Breaktime_Model() As Worktime_Model
      Return _breaktime_model
    End Function


    Public Enum Worktime_Type
      Worktime_Week
      Worktime_Month
      Worktime_Shift
    End Enum
    ''' <summary>
    ''' Work and break models share one enum; the break values are 2 and 3, so a zero default never
    ''' denotes a break model.
    ''' </summary>
    Public Enum Worktime_Model
      Worktime_Fixed
      Worktime_Variable
      Breaktime_Fixed
      Breaktime_Variable
    End Enum


    ''' <summary>
    ''' Loads the configuration row whose ID_Owner matches and accepts the loaded state as
    ''' unchanged.
    ''' </summary>
    Public Shadows Sub pus_Fill(ByVal idOwner As Guid)
      Try
        Dim List_values As New List(Of cls_item_value)
        List_values.Add(New cls_item_value With {.item = "ID_Owner", .value = idOwner})
        cls_database_global.pus_fill_class(Me, "tbl_md_worktime_configuration", Nothing, List_values, Nothing, Nothing)
        pus_AcceptChanges()
        ' An empty Id means no row was found. The defaults are then assigned through the property
        ' setters after pus_AcceptChanges, so sibling flags are cleared and the enum values are
        ' recorded, and the instance is flagged isNew.
        If Id = Guid.Empty Then
          Id = Guid.NewGuid
          Id_owner = idOwner
          Worktime_week = True
          Worktime_fixed = True
          Breaktime_fixed = True
          isNew = True
        End If
      Catch ex As Exception
        Throw ex
      End Try
    End Sub

  End Class

  ''' <summary>
  ''' Plain data holder: the setters assign fields directly, with no change tracking and no database
  ''' access of its own.
  ''' </summary>
  Public Class Views
    'Neue Saveviews
    Private _id As Guid
    Private _id_user As Guid
    Private _number As Integer
    Private _name As String
    Private _form As String
    Private _sql As String


    Public Property Id As Guid
      Get
        Return _id
      End Get
      Set(value As Guid)
        _id = value
      End Set
    End Property

    Public Property Id_user As Guid
      Get
        Return _id_user
      End Get
      Set(value As Guid)
        _id_user = value
      End Set
    End Property


    Public Property Number As Integer
      Get
        Return _number
      End Get
      Set(value As Integer)
        _number = value
      End Set
    End Property

    Public Property Name As String
      Get
        Return _name
      End Get
      Set(value As String)
        _name = value
      End Set
    End Property

    Public Property Form As String
      Get
        Return _form
      End Get
      Set(value As String)
        _form = value
      End Set
    End Property

    Public Property Sql As String
      Get
        Return _sql
      End Get
      Set(value As String)
        _sql = value
      End Set
    End Property


  End Class

End Class

''' <summary>
''' Declared with no members inside the namespace.
''' </summary>
Public Class taskmanagement

End Class
End Namespace
