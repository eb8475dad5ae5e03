' Data classes for time tracking: a per-employee, per-day shift-schedule row, schedule work-type
' entries, a stored per-user schedule view selection, and a daily time booking. Each class
' inherits cls_functions. Every property setter hands its backing field, the new value and the
' property name to prs_Property_Changed instead of assigning the field itself.
' Shiftshedule_Worth.pus_Save writes the schedule row by id, then the attached booking by employee
' and date, then that booking's time records by ID, and only then accepts changes. Setters in
' cls_time_booking keep minute and decimal figures, and TimeSpan and text times, in step, gated by
' Manual_calculation.
Imports ixledor.database

Namespace data
Partial Public Class timetracking


    Partial Public Class Shiftshedule_Worth
        Inherits cls_functions

        ''' <summary>
        ''' Saves this schedule row and, when cls_timebookings is set, that booking and its
        ''' lst_timerecords, then marks both as unchanged. With _CheckFinished True, the booking's
        ''' Finished flag is recomputed from its record count before it is written. The default
        ''' False leaves Finished as it already is.
        ''' </summary>
        Public Overloads Sub pus_Save(Optional _CheckFinished As Boolean = False)
            Try
                ' One filter list serves both saves: first for the row by id, then, after Clear,
                ' for the booking by employee and date.
                Dim lstfilter As New List(Of cls_item_value)

                ' The schedule row is matched on its own Id and written to the table named by
                ' cls_shiftshedule.con_Table. The empty third argument takes pus_save_class's
                ' default.
                lstfilter.Add(New cls_item_value With {.item = "id", .value = Me.Id})
                cls_database_global.pus_save_class(Of Shiftshedule_Worth)(Me, cls_shiftshedule.con_Table,, lstfilter)

                ' Clear is required because the list still holds the id entry. Without it the
                ' booking filter would have three entries with id first, and lstfilter(0) and
                ' lstfilter(1) below would address the wrong items.
                lstfilter.Clear()
                ' Both entries are added without a value. They are filled only inside the If
                ' below, from this row's Id_employee and Date. So the booking is located by
                ' employee and day, not by the booking's own Id.
                lstfilter.Add(New cls_item_value With {.item = "id_employee"})
                lstfilter.Add(New cls_item_value With {.item = "date"})
                ' Key column list for the time-record list save. Records are matched by their ID
                ' column.
                Dim lstKey As New List(Of String)
                lstKey.Add("ID")

                ' The names of cls_time_booking's two text time properties, passed as the third
                ' argument of the booking save.
                Dim lstItemsDate As New List(Of String)
                lstItemsDate.Add("Start_Output")
                lstItemsDate.Add("End_Output")

                ' Without an attached booking, only the schedule row is written and accepted, and
                ' the key list and date list are not passed anywhere.
                If Not cls_timebookings Is Nothing Then
                    lstfilter(0).value = Me.Id_employee
                    lstfilter(1).value = Me.Date

                    If _CheckFinished = True Then
                        ' More than six time records leaves the booking unfinished. For example, 7
                        ' records set Finished to False, while 6, 1 or 0 records set it to True.
                        If cls_timebookings.lst_timerecords.Count > 6 Then cls_timebookings.Finished = False Else cls_timebookings.Finished = True
                    End If

                    ' The booking goes to cls_time_booking.con_Table under the employee-and-date
                    ' filter, with the two output property names passed alongside.
                    cls_database_global.pus_save_class(Of cls_time_booking)(cls_timebookings, cls_time_booking.con_Table, lstItemsDate, lstfilter)
                    ' The whole record list is handed over in one call to tbl_td_timerecords. It
                    ' passes Nothing in the third and fifth positions, the ID key list, and False
                    ' as the last argument.
                    cls_database_global.pus_save_class(cls_timebookings.lst_timerecords, "tbl_td_timerecords", Nothing, lstKey, Nothing, False)
                    ' The booking is accepted only after both of its saves have returned. If
                    ' either call throws, control goes to the Catch and the booking's change state
                    ' is left as it was.
                    cls_timebookings.pus_AcceptChanges()
                End If
                ' The row is accepted last. An exception in any booking step therefore leaves the
                ' row's change state untouched, even though the row itself was already written at
                ' the top.
                Me.pus_AcceptChanges()
            Catch ex As Exception
                ' Rethrows the caught exception object, so the caller receives any failure from
                ' the saves unchanged in type.
                Throw ex
            End Try
        End Sub

    End Class


    ''' <summary>
    ''' Schedule row for one employee on one date, with a Long value, a string Value_GUID and
    ''' per-category amounts. Each amount is held both as Decimal and as whole minutes. Unlike
    ''' cls_time_booking, setting a minute property here never touches its Decimal partner, so
    ''' callers set both explicitly.
    ''' </summary>
    Public Class cls_shiftshedule
        Inherits cls_functions

        ''' <summary>
        ''' Table name for schedule rows. Shiftshedule_Worth.pus_Save also uses it to write its row.
        ''' </summary>
        Public Const con_Table As String = "tbl_td_shiftshedule"

        Private _id As System.Guid
        Private _id_employee As System.Guid
        Private _id_worktime As Guid
        Private _id_shiftshedulegroup As Guid
        Private _date As System.DateTime
        Private _value As Long
        Private _work As Decimal
        Private _holiday As Decimal
        Private _school As Decimal
        Private _education As Decimal
        Private _sick As Decimal
        Private _Shorttime As Decimal
        Private _other As Decimal
        Private _work_minute As Integer
        Private _holiday_minute As Integer
        Private _school_minute As Integer
        Private _education_minute As Integer
        Private _sick_minute As Integer
        Private _Shorttime_Minute As Integer
        Private _other_minute As Integer


        Private _value_guid As String
        Private _overtime_minute As Integer
        Private _overtime As Decimal
        Private _nowork As Decimal
        Private _nowork_minute As Integer
        Private _no_holiday_reduction As Boolean
        Private _sick_certificate_of_disability_available As Boolean
        ''' <summary>
        ''' Nullable, so a missing certificate date is Nothing rather than a default DateTime.
        ''' </summary>
        Private _sick_certificate_of_disability_date As Nullable(Of DateTime)

        ''' <summary>
        ''' Assigns through the Id property, so the first id also goes through prs_Property_Changed.
        ''' A fresh instance never starts with Guid.Empty.
        ''' </summary>
        Public Sub New()
            Id = Guid.NewGuid()
        End Sub

        ''' <summary>
        ''' Every property here follows the same shape: the getter returns the backing field, and
        ''' the setter passes field, value and a NameOf name to prs_Property_Changed. NameOf keeps
        ''' the reported name in step with the property name on rename.
        ''' </summary>
        Public Property Id As Guid
            Get
                Return Me._id
            End Get
            Set(value As Guid)
                Me.prs_Property_Changed(Me._id, value, NameOf(Me.Id))
            End Set
        End Property
        ''' <summary>
        ''' Together with Date, this is the pair that Shiftshedule_Worth.pus_Save copies into the
        ''' booking filter.
        ''' </summary>
        Public Property Id_employee As Guid
            Get
                Return Me._id_employee
            End Get
            Set(value As Guid)
                Me.prs_Property_Changed(Me._id_employee, value, NameOf(Me.Id_employee))
            End Set
        End Property
        Public Property Id_worktime As Guid
            Get
                Return Me._id_worktime
            End Get
            Set(value As Guid)
                Me.prs_Property_Changed(Me._id_worktime, value, NameOf(Me.Id_worktime))
            End Set
        End Property
        Public Property Id_Shiftshedulegroup As Guid
            Get
                Return Me._id_shiftshedulegroup
            End Get
            Set(value As Guid)
                Me.prs_Property_Changed(Me._id_shiftshedulegroup, value, NameOf(Me.Id_Shiftshedulegroup))
            End Set
        End Property
        ''' <summary>
        ''' Bracketed because Date is a VB keyword. NameOf(Me.Date) still yields the plain name
        ''' Date.
        ''' </summary>
        Public Property [Date] As DateTime
            Get
                Return Me._date
            End Get
            Set(value As DateTime)
                Me.prs_Property_Changed(Me._date, value, NameOf(Me.Date))
            End Set
        End Property

        ''' <summary>
        ''' The only property in this class with an equality guard in front of prs_Property_Changed.
        ''' </summary>
        Public Property Value_GUID As String
            Get
                Return Me._value_guid
            End Get
            Set(value As String)
                ' VB's = on strings treats Nothing and an empty string as equal, so switching
                ' between those two is dropped here as no change.
                If value = Me._value_guid Then
                Else
                    Me.prs_Property_Changed(Me._value_guid, value, NameOf(Me.Value_GUID))
                End If

            End Set
        End Property
        Public Property Value As Long
            Get
                Return Me._value
            End Get
            Set(value As Long)
                Me.prs_Property_Changed(Me._value, value, NameOf(Me.Value))
            End Set
        End Property

        ''' <summary>
        ''' Decimal amount per category (Work through Overtime). Each is stored independently of the
        ''' matching _minute property further down.
        ''' </summary>
        Public Property Work As Decimal
            Get
                Return Me._work
            End Get
            Set(value As Decimal)
                Me.prs_Property_Changed(Me._work, value, NameOf(Me.Work))
            End Set
        End Property
        Public Property Holiday As Decimal
            Get
                Return Me._holiday
            End Get
            Set(value As Decimal)
                Me.prs_Property_Changed(Me._holiday, value, NameOf(Me.Holiday))
            End Set
        End Property
        Public Property School As Decimal
            Get
                Return Me._school
            End Get
            Set(value As Decimal)
                Me.prs_Property_Changed(Me._school, value, NameOf(Me.School))
            End Set
        End Property
        Public Property Education As Decimal
            Get
                Return Me._education
            End Get
            Set(value As Decimal)
                Me.prs_Property_Changed(Me._education, value, NameOf(Me.Education))
            End Set
        End Property
        Public Property Sick As Decimal
            Get
                Return Me._sick
            End Get
            Set(value As Decimal)
                Me.prs_Property_Changed(Me._sick, value, NameOf(Me.Sick))
            End Set
        End Property
        Public Property Shorttime As Decimal
            Get
                Return Me._Shorttime
            End Get
            Set(value As Decimal)
                Me.prs_Property_Changed(Me._Shorttime, value, NameOf(Me.Shorttime))
            End Set
        End Property
        Public Property Other As Decimal
            Get
                Return Me._other
            End Get
            Set(value As Decimal)
                Me.prs_Property_Changed(Me._other, value, NameOf(Me.Other))
            End Set
        End Property
        Public Property Overtime As Decimal
            Get
                Return Me._overtime
            End Get
            Set(value As Decimal)
                Me.prs_Property_Changed(Me._overtime, value, NameOf(Me.Overtime))
            End Set
        End Property

        ''' <summary>
        ''' Minute counterparts of the decimal amounts. Setting one records only its own change and
        ''' does not recompute any Decimal.
        ''' </summary>
        Public Property Work_minute As Integer
            Get
                Return Me._work_minute
            End Get
            Set(value As Integer)
                Me.prs_Property_Changed(Me._work_minute, value, NameOf(Me.Work_minute))
            End Set
        End Property
        Public Property Holiday_minute As Integer
            Get
                Return Me._holiday_minute
            End Get
            Set(value As Integer)
                Me.prs_Property_Changed(Me._holiday_minute, value, NameOf(Me.Holiday_minute))
            End Set
        End Property
        Public Property School_minute As Integer
            Get
                Return Me._school_minute
            End Get
            Set(value As Integer)
                Me.prs_Property_Changed(Me._school_minute, value, NameOf(Me.School_minute))
            End Set
        End Property
        Public Property Education_minute As Integer
            Get
                Return Me._education_minute
            End Get
            Set(value As Integer)
                Me.prs_Property_Changed(Me._education_minute, value, NameOf(Me.Education_minute))
            End Set
        End Property
        Public Property Sick_minute As Integer
            Get
                Return Me._sick_minute
            End Get
            Set(value As Integer)
                Me.prs_Property_Changed(Me._sick_minute, value, NameOf(Me.Sick_minute))
            End Set
        End Property
        Public Property Shorttime_Minute As Integer
            Get
                Return Me._Shorttime_Minute
            End Get
            Set(value As Integer)
                Me.prs_Property_Changed(Me._Shorttime_Minute, value, NameOf(Me.Shorttime_Minute))
            End Set
        End Property
        Public Property Other_minute As Integer
            Get
                Return Me._other_minute
            End Get
            Set(value As Integer)
                Me.prs_Property_Changed(Me._other_minute, value, NameOf(Me.Other_minute))
            End Set
        End Property
        Public Property Overtime_Minute As Integer
            Get
                Return Me._overtime_minute
            End Get
            Set(value As Integer)
                Me.prs_Property_Changed(Me._overtime_minute, value, NameOf(Me.Overtime_Minute))
            End Set
        End Property
        ''' <summary>
        ''' NoWork and NoWork_minute form one more independent decimal-and-minute pair, with no
        ''' conversion between them in this class.
        ''' </summary>
        Public Property NoWork As Decimal
            Get
                Return Me._nowork
            End Get
            Set(value As Decimal)
                Me.prs_Property_Changed(Me._nowork, value, NameOf(Me.NoWork))
            End Set
        End Property
        Public Property NoWork_minute As Integer
            Get
                Return Me._nowork_minute
            End Get
            Set(value As Integer)
                Me.prs_Property_Changed(Me._nowork_minute, value, NameOf(Me.NoWork_minute))
            End Set
        End Property

        Public Property No_Holiday_Reduction As Boolean

            Get
                Return Me._no_holiday_reduction
            End Get
            Set(value As Boolean)
                Me.prs_Property_Changed(Me._no_holiday_reduction, value, NameOf(Me.No_Holiday_Reduction))
            End Set
        End Property
        ''' <summary>
        ''' The availability flag and the certificate date below are separate values. Nothing here
        ''' requires a date when the flag is True or clears it when False.
        ''' </summary>
        Public Property Sick_certificate_of_disability_available As Boolean
            Get
                Return Me._sick_certificate_of_disability_available
            End Get
            Set(value As Boolean)
                Me.prs_Property_Changed(Me._sick_certificate_of_disability_available, value, NameOf(Me.Sick_certificate_of_disability_available))
            End Set
        End Property

        Public Property Sick_certificate_of_disability_date As Nullable(Of DateTime)
            Get
                Return Me._sick_certificate_of_disability_date
            End Get
            Set(value As Nullable(Of DateTime))
                Me.prs_Property_Changed(Me._sick_certificate_of_disability_date, value, NameOf(Me.Sick_certificate_of_disability_date))
            End Set
        End Property
    End Class
    ''' <summary>
    ''' Work-type entry tied to a schedule row through Id_shiftshedule and to a work type through
    ''' Id_shiftshedule_work_type. It carries display texts, a color string and integer Type and
    ''' Rating values.
    ''' </summary>
    Public Class cls_Shiftshedule_Work_Type
        Inherits cls_functions
        ''' <summary>
        ''' Table name for work-type entries on schedule rows.
        ''' </summary>
        Public Const con_Table As String = "tbl_td_shiftshedule_work_type"

        Private _id As Guid
        Private _id_shiftshedule As Guid
        Private _id_shiftshedule_work_type As Guid
        Private _name As String
        Private _shortcut As String
        Private _color As String
        Private _type As Integer
        Private _rating As Integer

        ''' <summary>
        ''' Gives every new entry its own id through the tracked Id setter, as cls_shiftshedule
        ''' does.
        ''' </summary>
        Public Sub New()
            Id = Guid.NewGuid()
        End Sub

        Public Property Id As Guid
            Get
                Return Me._id
            End Get
            Set(value As Guid)
                Me.prs_Property_Changed(Me._id, value, NameOf(Me.Id))
            End Set
        End Property
        Public Property Id_shiftshedule As Guid
            Get
                Return Me._id_shiftshedule
            End Get
            Set(value As Guid)
                Me.prs_Property_Changed(Me._id_shiftshedule, value, NameOf(Me.Id_shiftshedule))
            End Set
        End Property
        ''' <summary>
        ''' Separate from Id, which identifies this entry itself; this value points at the work
        ''' type.
        ''' </summary>
        Public Property Id_shiftshedule_work_type As Guid
            Get
                Return Me._id_shiftshedule_work_type
            End Get
            Set(value As Guid)
                Me.prs_Property_Changed(Me._id_shiftshedule_work_type, value, NameOf(Me.Id_shiftshedule_work_type))
            End Set
        End Property
        Public Property Name As String
            Get
                Return Me._name
            End Get
            Set(value As String)
                Me.prs_Property_Changed(Me._name, value, NameOf(Me.Name))
            End Set
        End Property
        Public Property Shortcut As String
            Get
                Return Me._shortcut
            End Get
            Set(value As String)
                Me.prs_Property_Changed(Me._shortcut, value, NameOf(Me.Shortcut))
            End Set
        End Property
        ''' <summary>
        ''' Color is kept as plain text. No parsing or validation happens in this setter.
        ''' </summary>
        Public Property Color As String
            Get
                Return Me._color
            End Get
            Set(value As String)
                Me.prs_Property_Changed(Me._color, value, NameOf(Me.Color))
            End Set
        End Property
        ''' <summary>
        ''' Type and Rating are plain integers; their allowed ranges are not enforced here.
        ''' </summary>
        Public Property Type As Integer
            Get
                Return Me._type
            End Get
            Set(value As Integer)
                Me.prs_Property_Changed(Me._type, value, NameOf(Me.Type))
            End Set
        End Property
        Public Property Rating As Integer
            Get
                Return Me._rating
            End Get
            Set(value As Integer)
                Me.prs_Property_Changed(Me._rating, value, NameOf(Me.Rating))
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Stored schedule-view selection for one user in tbl_sys_shiftshedule_selection. There is no
    ''' constructor, so Id stays Guid.Empty until pus_Fill or a caller sets it. pus_Fill relies on
    ''' that to detect that no stored selection was filled in.
    ''' </summary>
    Public Class Shiftshedule_Selected_UserView
        Inherits cls_functions

        Private _id As Guid
        Private _id_user As Guid
        Private _selection_1 As Integer
        Private _selection_2 As Integer
        Private _year As Integer
        ''' <summary>
        ''' Date and DateTime are the same type in VB, so both date fields hold a full date and
        ''' time.
        ''' </summary>
        Private _date_from As Date
        Private _date_to As DateTime
        Private _type As Integer


        Private _id_location As Guid
        Private _show_shiftshedulegroup As Boolean
        Private _show_holiday_overtime As Boolean
        Private _statistic_type As Integer
        Private _id_shiftshedulegroup As Guid
        Private _id_employee As Guid

        Private _show_sickdays As Boolean
        Private _show_holidaycount_selection As Boolean
        Private _show_overtime As Boolean
        Private _show_calendarweek As Boolean
        Private _show_holidayclaim As Boolean
        Private _show_used_holiday As Boolean
        Private _show_used_holiday_to_now As Boolean
        Private _show_restholiday_year As Boolean
        Private _show_restholiday_from_to As Boolean
        Private _show_holiday_from_to As Boolean


        ''' <summary>
        ''' Guid.Empty here means no stored selection has been loaded yet. See pus_Fill.
        ''' </summary>
        Public Property Id As Guid
            Get
                Return Me._id
            End Get
            Set(value As Guid)
                Me.prs_Property_Changed(Me._id, value, NameOf(Me.Id))
            End Set
        End Property
        Public Property Id_user As Guid
            Get
                Return Me._id_user
            End Get
            Set(value As Guid)
                Me.prs_Property_Changed(Me._id_user, value, NameOf(Me.Id_user))
            End Set
        End Property
        ''' <summary>
        ''' Set to 1 by pus_Fill when no stored selection exists. Otherwise taken from the stored
        ''' row.
        ''' </summary>
        Public Property Selection_1 As Integer
            Get
                Return Me._selection_1
            End Get
            Set(value As Integer)
                Me.prs_Property_Changed(Me._selection_1, value, NameOf(Me.Selection_1))
            End Set
        End Property
        Public Property Selection_2 As Integer
            Get
                Return Me._selection_2
            End Get
            Set(value As Integer)
                Me.prs_Property_Changed(Me._selection_2, value, NameOf(Me.Selection_2))
            End Set
        End Property
        ''' <summary>
        ''' Defaulted to the current year by pus_Fill for a new selection.
        ''' </summary>
        Public Property Year As Integer
            Get
                Return Me._year
            End Get
            Set(value As Integer)
                Me.prs_Property_Changed(Me._year, value, NameOf(Me.Year))
            End Set
        End Property
        Public Property Date_from As Date
            Get
                Return Me._date_from
            End Get
            Set(value As Date)
                Me.prs_Property_Changed(Me._date_from, value, NameOf(Me.Date_from))
            End Set
        End Property
        Public Property Date_to As Date
            Get
                Return Me._date_to
            End Get
            Set(value As Date)
                Me.prs_Property_Changed(Me._date_to, value, NameOf(Me.Date_to))
            End Set
        End Property
        Public Property Type As Integer
            Get
                Return Me._type
            End Get
            Set(value As Integer)
                Me.prs_Property_Changed(Me._type, value, NameOf(Me.Type))
            End Set
        End Property
        ''' <summary>
        ''' Location, schedule-group and employee ids are plain Guids. Guid.Empty is their value
        ''' until filled.
        ''' </summary>
        Public Property Id_location As Guid
            Get
                Return Me._id_location
            End Get
            Set(value As Guid)
                Me.prs_Property_Changed(Me._id_location, value, NameOf(Me.Id_location))
            End Set
        End Property
        ''' <summary>
        ''' The Show_ flags below are independent Booleans. They default to False for a newly
        ''' created selection, because pus_Fill sets none of them.
        ''' </summary>
        Public Property Show_shiftshedulegroup As Boolean
            Get
                Return Me._show_shiftshedulegroup
            End Get
            Set(value As Boolean)
                Me.prs_Property_Changed(Me._show_shiftshedulegroup, value, NameOf(Me.Show_shiftshedulegroup))
            End Set
        End Property
        Public Property Show_holiday_overtime As Boolean
            Get
                Return Me._show_holiday_overtime
            End Get
            Set(value As Boolean)
                Me.prs_Property_Changed(Me._show_holiday_overtime, value, NameOf(Me.Show_holiday_overtime))
            End Set
        End Property
        ''' <summary>
        ''' Integer selector with no range check in this setter.
        ''' </summary>
        Public Property Statistic_type As Integer
            Get
                Return Me._statistic_type
            End Get
            Set(value As Integer)
                Me.prs_Property_Changed(Me._statistic_type, value, NameOf(Me.Statistic_type))
            End Set
        End Property
        Public Property Id_shiftshedulegroup As Guid
            Get
                Return Me._id_shiftshedulegroup
            End Get
            Set(value As Guid)
                Me.prs_Property_Changed(Me._id_shiftshedulegroup, value, NameOf(Me.Id_shiftshedulegroup))
            End Set
        End Property
        Public Property Id_employee As Guid
            Get
                Return Me._id_employee
            End Get
            Set(value As Guid)
                Me.prs_Property_Changed(Me._id_employee, value, NameOf(Me.Id_employee))
            End Set
        End Property
        Public Property Show_sickdays As Boolean
            Get
                Return Me._show_sickdays
            End Get
            Set(value As Boolean)
                Me.prs_Property_Changed(Me._show_sickdays, value, NameOf(Me.Show_sickdays))
            End Set
        End Property
        Public Property Show_holidaycount_selection As Boolean
            Get
                Return Me._show_holidaycount_selection
            End Get
            Set(value As Boolean)
                Me.prs_Property_Changed(Me._show_holidaycount_selection, value, NameOf(Me.Show_holidaycount_selection))
            End Set
        End Property
        Public Property Show_overtime As Boolean
            Get
                Return Me._show_overtime
            End Get
            Set(value As Boolean)
                Me.prs_Property_Changed(Me._show_overtime, value, NameOf(Me.Show_overtime))
            End Set
        End Property
        Public Property Show_calendarweek As Boolean
            Get
                Return Me._show_calendarweek
            End Get
            Set(value As Boolean)
                Me.prs_Property_Changed(Me._show_calendarweek, value, NameOf(Me.Show_calendarweek))
            End Set
        End Property
        Public Property Show_holidayclaim As Boolean
            Get
                Return Me._show_holidayclaim
            End Get
            Set(value As Boolean)
                Me.prs_Property_Changed(Me._show_holidayclaim, value, NameOf(Me.Show_holidayclaim))
            End Set
        End Property
        Public Property Show_used_holiday As Boolean
            Get
                Return Me._show_used_holiday
            End Get
            Set(value As Boolean)
                Me.prs_Property_Changed(Me._show_used_holiday, value, NameOf(Me.Show_used_holiday))
            End Set
        End Property
        Public Property Show_used_holiday_to_now As Boolean
            Get
                Return Me._show_used_holiday_to_now
            End Get
            Set(value As Boolean)
                Me.prs_Property_Changed(Me._show_used_holiday_to_now, value, NameOf(Me.Show_used_holiday_to_now))
            End Set
        End Property
        Public Property Show_restholiday_year As Boolean
            Get
                Return Me._show_restholiday_year
            End Get
            Set(value As Boolean)
                Me.prs_Property_Changed(Me._show_restholiday_year, value, NameOf(Me.Show_restholiday_year))
            End Set
        End Property
        Public Property Show_restholiday_from_to As Boolean
            Get
                Return Me._show_restholiday_from_to
            End Get
            Set(value As Boolean)
                Me.prs_Property_Changed(Me._show_restholiday_from_to, value, NameOf(Me.Show_restholiday_from_to))
            End Set
        End Property
        Public Property Show_holiday_from_to As Boolean
            Get
                Return Me._show_holiday_from_to
            End Get
            Set(value As Boolean)
                Me.prs_Property_Changed(Me._show_holiday_from_to, value, NameOf(Me.Show_holiday_from_to))
            End Set
        End Property

        ''' <summary>
        ''' Loads the selection for idUser. If none is filled in, it turns this instance into a new
        ''' selection with defaults, ready for pus_Save.
        ''' </summary>
        Public Sub pus_Fill(idUser As Guid)
            Try

                Dim lstFilter As New List(Of cls_item_value)

                ' Matched by user, not by Id. One stored selection per user is looked up through
                ' this filter.
                lstFilter.Add(New cls_item_value With {.item = "id_user", .value = idUser})
                cls_database_global.pus_fill_class(Of Shiftshedule_Selected_UserView)(Me, "tbl_sys_shiftshedule_selection",, lstFilter)
                ' Accepting right after the fill means the defaults set below count as pending
                ' changes, together with the isNew flag.
                Me.pus_AcceptChanges()
                ' Id still empty after the fill means nothing was loaded into this instance. For
                ' example, a user with no row gets a new Guid, Selection_1 = 1, both dates = now
                ' and Year = the current year.
                If Me.Id = Guid.Empty Then
                    Me.Id = Guid.NewGuid
                    Me.Id_user = idUser
                    ' isNew comes from cls_functions and marks this instance as not yet stored.
                    Me.isNew = True
                    Me.Selection_1 = 1
                    ' Date.Now includes the time of day. Date_from and Date_to each take their own
                    ' Date.Now read, not a date-only value.
                    Me.Date_from = Date.Now
                    Me.Date_to = Date.Now
                    Me.Year = Date.Now.Year
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Writes the selection matched by its Id to the same table that pus_Fill reads, then marks
        ''' it unchanged.
        ''' </summary>
        Public Overloads Sub pus_Save()
            Try

                Dim lstFilter As New List(Of cls_item_value)

                lstFilter.Add(New cls_item_value With {.item = "id", .value = Me.Id})
                cls_database_global.pus_save_class(Of Shiftshedule_Selected_UserView)(Me, "tbl_sys_shiftshedule_selection",, lstFilter)
                ' Reached only when the save returned. On an exception the pending changes remain
                ' marked.
                Me.pus_AcceptChanges()
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

    End Class

    <Serializable()>
    Partial Public Class cls_time_booking
        Inherits cls_functions
        ''' <summary>
        ''' Table name for daily bookings. Shiftshedule_Worth.pus_Save writes bookings here,
        ''' filtered by employee and date. The class keeps paired values in step inside its setters:
        ''' minutes with decimals, and TimeSpans with text times.
        ''' </summary>
        Public Const con_Table As String = "tbl_td_time_bookings"

        Private _id As Guid
        Private _id_employee As Guid
        Private _date As DateTime
        Private _id_shiftshedule As Guid

        ''' <summary>
        ''' Text times. Their setters run timetracking_functions.puss_check_timeformat on the value
        ''' before recording it.
        ''' </summary>
        Private _worktime_from As String
        Private _worktime_to As String
        Private _worktime_nextday As Boolean
        Private _worktime_summary As Integer

        ''' <summary>
        ''' Written directly by the Worktime_summary setter as well as through its own property.
        ''' </summary>
        Private _Worktime_Summary_Decimal As Decimal
        Private _Target_Time_Minute As Integer
        Private _Target_Time_Decimal As Decimal

        Private _bookingtime_from As String
        Private _bookingtime_to As String
        Private _bookingtime_nextday As Boolean
        Private _breaktime_summary As Integer

        Private _work As Decimal
        Private _holiday As Decimal
        Private _school As Decimal
        Private _education As Decimal
        Private _sick As Decimal
        Private _Shorttime As Decimal
        Private _other As Decimal
        ''' <summary>
        ''' Minute fields. Their setters also refresh the matching decimal field unless
        ''' _manual_calculation is True.
        ''' </summary>
        Private _work_minute As Integer
        Private _holiday_minute As Integer
        Private _school_minute As Integer
        Private _education_minute As Integer
        Private _sick_minute As Integer
        Private _shorttime_Minute As Integer
        Private _other_minute As Integer
        ''' <summary>
        ''' _start and _end mirror _start_output and _end_output. Each pair is cross-written by the
        ''' other side's setter without going through the other property.
        ''' </summary>
        Private _start As TimeSpan
        Private _end As TimeSpan
        Private _pause As Integer
        Private _break As Integer
        Private _working_time As Integer
        ''' <summary>
        ''' Set by Shiftshedule_Worth.pus_Save from the record count when it is called with
        ''' _CheckFinished True.
        ''' </summary>
        Private _finished As Boolean
        Private _automatic_booking As Boolean


        Private _start_output As String
        Private _end_output As String
        Private _overtime As Decimal
        Private _overtime_minute As Integer
        Private _nowork As Decimal
        Private _nowork_minute As Integer
        Private _fail As Boolean
        Private _fail_number As Integer
        Private _add_overtime As Boolean
        Private _add_payout As Boolean
        Private _work_overtime_minute As Integer
        Private _work_overtime_decimal As Decimal
        ''' <summary>
        ''' Read by the minute setters at the moment they run. It decides whether a decimal is
        ''' derived from minutes or left as set by hand.
        ''' </summary>
        Private _manual_calculation As Boolean

        Public Event timebooking_changed As timebooking_changedEventHandler

        Public Property Id As Guid
            Get
                Return Me._id
            End Get
            Set(value As Guid)
                Me.prs_Property_Changed(Me._id, value, NameOf(Me.Id))
            End Set
        End Property
        Public Property Id_employee As Guid
            Get
                Return Me._id_employee
            End Get
            Set(value As Guid)
                Me.prs_Property_Changed(Me._id_employee, value, NameOf(Me.Id_employee))
            End Set
        End Property
        Public Property [Date] As DateTime
            Get
                Return Me._date
            End Get
            Set(value As DateTime)
                Me.prs_Property_Changed(Me._date, value, NameOf(Me.Date))
            End Set
        End Property
        Public Property Id_shiftshedule As Guid
            Get
                Return Me._id_shiftshedule
            End Get
            Set(value As Guid)
                Me.prs_Property_Changed(Me._id_shiftshedule, value, NameOf(Me.Id_shiftshedule))
            End Set
        End Property

        ''' <summary>
        ''' The format check runs before prs_Property_Changed. An exception from it leaves the
        ''' stored text untouched.
        ''' </summary>
        Public Property Worktime_from As String
            Get
                Return Me._worktime_from
            End Get
            Set(value As String)
                timetracking_functions.puss_check_timeformat(value)
                Me.prs_Property_Changed(Me._worktime_from, value, NameOf(Me.Worktime_from))
            End Set
        End Property
        Public Property Worktime_to As String
            Get
                Return Me._worktime_to
            End Get
            Set(value As String)
                timetracking_functions.puss_check_timeformat(value)
                Me.prs_Property_Changed(Me._worktime_to, value, NameOf(Me.Worktime_to))
            End Set
        End Property
        Public Property Worktime_nextday As Boolean
            Get
                Return Me._worktime_nextday
            End Get
            Set(value As Boolean)
                Me.prs_Property_Changed(Me._worktime_nextday, value, NameOf(Me.Worktime_nextday))
            End Set
        End Property

        ''' <summary>
        ''' Every write also refreshes _Worktime_Summary_Decimal directly, whatever
        ''' Manual_calculation holds. That refresh bypasses the Worktime_Summary_Decimal setter, so
        ''' no change is recorded for the decimal.
        ''' </summary>
        Public Property Worktime_summary As Integer
            Get
                Return Me._worktime_summary
            End Get
            Set(value As Integer)
                Me.prs_Property_Changed(Me._worktime_summary, value, NameOf(Me.Worktime_summary))
                ' Assigns the field, not the property, so prs_Property_Changed never sees this
                ' derived value.
                Me._Worktime_Summary_Decimal = timetracking_functions.pusf_convert_minute_to_decimal(value)
            End Set
        End Property
        ''' <summary>
        ''' Same rule as the worktime texts: format check first, then the change is recorded.
        ''' </summary>
        Public Property Bookingtime_from As String
            Get
                Return Me._bookingtime_from
            End Get
            Set(value As String)
                timetracking_functions.puss_check_timeformat(value)
                Me.prs_Property_Changed(Me._bookingtime_from, value, NameOf(Me.Bookingtime_from))
            End Set
        End Property
        Public Property Bookingtime_to As String
            Get
                Return Me._bookingtime_to
            End Get
            Set(value As String)
                timetracking_functions.puss_check_timeformat(value)
                Me.prs_Property_Changed(Me._bookingtime_to, value, NameOf(Me.Bookingtime_to))
            End Set
        End Property
        Public Property Bookingtime_nextday As Boolean
            Get
                Return Me._bookingtime_nextday
            End Get
            Set(value As Boolean)
                Me.prs_Property_Changed(Me._bookingtime_nextday, value, NameOf(Me.Bookingtime_nextday))
            End Set
        End Property
        ''' <summary>
        ''' Plain integer. No setter here links it to Pause or Break.
        ''' </summary>
        Public Property Breaktime_summary As Integer
            Get
                Return Me._breaktime_summary
            End Get
            Set(value As Integer)
                Me.prs_Property_Changed(Me._breaktime_summary, value, NameOf(Me.Breaktime_summary))
            End Set
        End Property


        ''' <summary>
        ''' Decimal amounts can be set directly. With Manual_calculation False, each is overwritten
        ''' the next time its minute property is set.
        ''' </summary>
        Public Property Work As Decimal
            Get
                Return Me._work
            End Get
            Set(value As Decimal)
                Me.prs_Property_Changed(Me._work, value, NameOf(Me.Work))
            End Set
        End Property
        Public Property Holiday As Decimal
            Get
                Return Me._holiday
            End Get
            Set(value As Decimal)
                Me.prs_Property_Changed(Me._holiday, value, NameOf(Me.Holiday))
            End Set
        End Property
        Public Property School As Decimal
            Get
                Return Me._school
            End Get
            Set(value As Decimal)
                Me.prs_Property_Changed(Me._school, value, NameOf(Me.School))
            End Set
        End Property
        Public Property Education As Decimal
            Get
                Return Me._education
            End Get
            Set(value As Decimal)
                Me.prs_Property_Changed(Me._education, value, NameOf(Me.Education))
            End Set
        End Property
        Public Property Shorttime As Decimal
            Get
                Return Me._Shorttime
            End Get
            Set(value As Decimal)
                Me.prs_Property_Changed(Me._Shorttime, value, NameOf(Me.Shorttime))
            End Set
        End Property
        Public Property Sick As Decimal
            Get
                Return Me._sick
            End Get
            Set(value As Decimal)
                Me.prs_Property_Changed(Me._sick, value, NameOf(Me.Sick))
            End Set
        End Property
        Public Property Other As Decimal
            Get
                Return Me._other
            End Get
            Set(value As Decimal)
                Me.prs_Property_Changed(Me._other, value, NameOf(Me.Other))
            End Set
        End Property

        ''' <summary>
        ''' Records the minute change, then, unless manual calculation is on, writes the converted
        ''' decimal straight into _work without a change record.
        ''' </summary>
        Public Property Work_minute As Integer
            Get
                Return Me._work_minute
            End Get
            Set(value As Integer)
                Me.prs_Property_Changed(Me._work_minute, value, NameOf(Me.Work_minute))
                ' With Manual_calculation True, the decimal keeps whatever was set through Work.
                ' The minute value alone changes. The same gate guards each minute setter below.
                If Me._manual_calculation = False Then
                    Me._work = timetracking_functions.pusf_convert_minute_to_decimal(value)
                End If
            End Set
        End Property
        Public Property Holiday_minute As Integer
            Get
                Return Me._holiday_minute
            End Get
            Set(value As Integer)
                Me.prs_Property_Changed(Me._holiday_minute, value, NameOf(Me.Holiday_minute))
                If Me._manual_calculation = False Then
                    Me._holiday = timetracking_functions.pusf_convert_minute_to_decimal(value)
                End If
            End Set
        End Property
        ''' <summary>
        ''' Same pattern as Work_minute: the minute value is tracked and the decimal field is
        ''' refreshed only when calculation is automatic.
        ''' </summary>
        Public Property School_minute As Integer
            Get
                Return Me._school_minute
            End Get
            Set(value As Integer)
                Me.prs_Property_Changed(Me._school_minute, value, NameOf(Me.School_minute))
                If Me._manual_calculation = False Then
                    Me._school = timetracking_functions.pusf_convert_minute_to_decimal(value)
                End If
            End Set
        End Property
        Public Property Education_minute As Integer
            Get
                Return Me._education_minute
            End Get
            Set(value As Integer)
                Me.prs_Property_Changed(Me._education_minute, value, NameOf(Me.Education_minute))
                If Me._manual_calculation = False Then
                    Me._education = timetracking_functions.pusf_convert_minute_to_decimal(value)
                End If
            End Set
        End Property
        Public Property Sick_minute As Integer
            Get
                Return Me._sick_minute
            End Get
            Set(value As Integer)
                Me.prs_Property_Changed(Me._sick_minute, value, NameOf(Me.Sick_minute))
                If Me._manual_calculation = False Then
                    Me._sick = timetracking_functions.pusf_convert_minute_to_decimal(value)
                End If
            End Set
        End Property
        Public Property Shorttime_Minute As Integer
            Get
                Return Me._shorttime_Minute
            End Get
            Set(value As Integer)
                Me.prs_Property_Changed(Me._shorttime_Minute, value, NameOf(Me.Shorttime_Minute))
                If Me._manual_calculation = False Then
                    Me._Shorttime = timetracking_functions.pusf_convert_minute_to_decimal(value)
                End If
            End Set
        End Property
        Public Property Other_minute As Integer
            Get
                Return Me._other_minute
            End Get
            Set(value As Integer)
                Me.prs_Property_Changed(Me._other_minute, value, NameOf(Me.Other_minute))
                If Me._manual_calculation = False Then
                    Me._other = timetracking_functions.pusf_convert_minute_to_decimal(value)
                End If
            End Set
        End Property


        ''' <summary>
        ''' Keeps _start_output in step with the TimeSpan. _start_output holds the minute count of
        ''' _start, converted by timetracking_functions.
        ''' </summary>
        Public Property Start As TimeSpan
            Get
                Return Me._start
            End Get
            Set(value As TimeSpan)
                ' A changed value is recorded and the text is rebuilt from _start as it stands
                ' after prs_Property_Changed.
                If Not Me._start = value Then
                    Me.prs_Property_Changed(Me._start, value, NameOf(Me.Start))
                    ' CInt rounds half to even. For example, 07:30:30 gives 450.5 and becomes 450,
                    ' while 07:31:30 gives 451.5 and becomes 452. A span over a day, such as
                    ' 1.02:00, passes 1560.
                    Me._start_output = timetracking_functions.pusf_convert_minute_to_timestring(CInt(Me._start.TotalMinutes))
                Else
                    ' An unchanged zero still refreshes the text. On a new booking where _start is
                    ' already zero and _start_output is Nothing, setting Start to zero fills the
                    ' text from 0 minutes. No change is recorded in this branch.
                    If value = New TimeSpan Then
                        Me._start_output = timetracking_functions.pusf_convert_minute_to_timestring(0)

                    End If
                End If
            End Set
        End Property
        ''' <summary>
        ''' Mirrors Start for the end time, keeping _end_output in step.
        ''' </summary>
        Public Property [End] As TimeSpan
            Get
                Return Me._end
            End Get
            Set(value As TimeSpan)
                If Not Me._end = value Then
                    Me.prs_Property_Changed(Me._end, value, NameOf(Me.End))
                    Me._end_output = timetracking_functions.pusf_convert_minute_to_timestring(CInt(Me._end.TotalMinutes))
                Else
                    ' Unlike Start, an unchanged zero here is also passed through
                    ' prs_Property_Changed before the text is rebuilt from 0.
                    If value = New TimeSpan Then
                        Me.prs_Property_Changed(Me._end, value, NameOf(Me.End))
                        Me._end_output = timetracking_functions.pusf_convert_minute_to_timestring(0)

                    End If

                End If
            End Set
        End Property

        ''' <summary>
        ''' Text side of Start. A new text is parsed into _start directly, so no change is recorded
        ''' for Start itself. The Start_Output change is then recorded.
        ''' </summary>
        Public Property Start_Output As String
            Get
                Return Me._start_output
            End Get
            Set(value As String)
                timetracking_functions.puss_check_timeformat(value)
                ' Compared with the current text. Setting the same text again skips the reparse
                ' and leaves _start as it is.
                If Not value = Me._start_output Then
                    Me._start = timetracking_functions.pusf_convert_timestring_to_timespan(value)
                End If
                Me.prs_Property_Changed(Me._start_output, value, NameOf(Me.Start_Output))
            End Set
        End Property
        ''' <summary>
        ''' Text side of End, with the same check, compare and parse order as Start_Output.
        ''' </summary>
        Public Property End_Output As String
            Get
                Return Me._end_output
            End Get
            Set(value As String)
                timetracking_functions.puss_check_timeformat(value)
                If Not value = Me._end_output Then
                    Me._end = timetracking_functions.pusf_convert_timestring_to_timespan(value)
                End If
                Me.prs_Property_Changed(Me._end_output, value, NameOf(Me.End_Output))
            End Set
        End Property

        ''' <summary>
        ''' Pause and Break are plain integers. None of the setters shown derives one from the other
        ''' or from the times.
        ''' </summary>
        Public Property Pause As Integer
            Get
                Return Me._pause
            End Get
            Set(value As Integer)
                Me.prs_Property_Changed(Me._pause, value, NameOf(Me.Pause))
            End Set
        End Property
        Public Property Break As Integer
            Get
                Return Me._break
            End Get
            Set(value As Integer)
                Me.prs_Property_Changed(Me._break, value, NameOf(Me.Break))
            End Set
        End Property
        ''' <summary>
        ''' One write sets three values. Working_time and Work_minute both receive the value as
        ''' recorded changes, and _work gets its decimal. For example, 480 gives Working_time 480
        ''' and Work_minute 480.
        ''' </summary>
        Public Property Working_time As Integer
            Get
                Return Me._working_time
            End Get
            Set(value As Integer)
                Me.prs_Property_Changed(Me._working_time, value, NameOf(Me.Working_time))
                Me.prs_Property_Changed(Me._work_minute, value, NameOf(Me.Work_minute))
                ' This conversion ignores Manual_calculation, unlike the Work_minute setter, so
                ' _work is rewritten even in manual mode.
                Me._work = timetracking_functions.pusf_convert_minute_to_decimal(value)
            End Set
        End Property
        Public Property Finished As Boolean
            Get
                Return Me._finished
            End Get
            Set(value As Boolean)
                Me.prs_Property_Changed(Me._finished, value, NameOf(Me.Finished))

            End Set
        End Property
        Public Property Automatic_booking As Boolean
            Get
                Return Me._automatic_booking
            End Get
            Set(value As Boolean)
                Me.prs_Property_Changed(Me._automatic_booking, value, NameOf(Me.Automatic_booking))
            End Set
        End Property

        Public Property Overtime As Decimal
            Get
                Return Me._overtime
            End Get
            Set(value As Decimal)
                Me.prs_Property_Changed(Me._overtime, value, NameOf(Me.Overtime))
            End Set
        End Property
        ''' <summary>
        ''' Tracks the minute change and, in automatic mode, refreshes _overtime directly without a
        ''' change record.
        ''' </summary>
        Public Property Overtime_minute As Integer
            Get
                Return Me._overtime_minute
            End Get
            Set(value As Integer)
                Me.prs_Property_Changed(Me._overtime_minute, value, NameOf(Me.Overtime_minute))
                If Me._manual_calculation = False Then
                    Me._overtime = timetracking_functions.pusf_convert_minute_to_decimal(value)
                End If
            End Set
        End Property

        Public Property Nowork As Decimal
            Get
                Return Me._nowork
            End Get
            Set(value As Decimal)
                Me.prs_Property_Changed(Me._nowork, value, NameOf(Me.Nowork))
            End Set
        End Property
        ''' <summary>
        ''' Same gated minute-to-decimal refresh for _nowork.
        ''' </summary>
        Public Property Nowork_minute As Integer
            Get
                Return Me._nowork_minute
            End Get
            Set(value As Integer)
                Me.prs_Property_Changed(Me._nowork_minute, value, NameOf(Me.Nowork_minute))
                If Me._manual_calculation = False Then
                    Me._nowork = timetracking_functions.pusf_convert_minute_to_decimal(value)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Fail and Fail_number are stored as given. No setter shown ties the number to the flag.
        ''' </summary>
        Public Property Fail As Boolean
            Get
                Return Me._fail
            End Get

            Set(value As Boolean)
                Me.prs_Property_Changed(Me._fail, value, NameOf(Me.Fail))
            End Set
        End Property

        Public Property Fail_number As Integer
            Get
                Return Me._fail_number
            End Get
            Set(value As Integer)
                Me.prs_Property_Changed(Me._fail_number, value, NameOf(Me.Fail_number))
            End Set
        End Property

        ''' <summary>
        ''' Plain flags, recorded through prs_Property_Changed with no side effects.
        ''' </summary>
        Public Property Add_overtime As Boolean
            Get
                Return Me._add_overtime
            End Get
            Set(value As Boolean)
                Me.prs_Property_Changed(Me._add_overtime, value, NameOf(Me.Add_overtime))
            End Set
        End Property
        Public Property Add_payout As Boolean
            Get
                Return Me._add_payout
            End Get
            Set(value As Boolean)
                Me.prs_Property_Changed(Me._add_payout, value, NameOf(Me.Add_payout))
            End Set
        End Property
        ''' <summary>
        ''' Unlike the other minute setters, this one goes through the Work_overtime_decimal
        ''' property, so the derived decimal is also recorded as a change. It converts the value
        ''' read back from the property after prs_Property_Changed.
        ''' </summary>
        Public Property Work_overtime_minute As Integer
            Get
                Return Me._work_overtime_minute
            End Get
            Set(value As Integer)
                Me.prs_Property_Changed(Me._work_overtime_minute, value, NameOf(Me.Work_overtime_minute))
                If Me._manual_calculation = False Then
                    Me.Work_overtime_decimal = timetracking_functions.pusf_convert_minute_to_decimal(Me.Work_overtime_minute)
                End If
            End Set
        End Property
        Public Property Work_overtime_decimal As Decimal
            Get
                Return Me._work_overtime_decimal
            End Get
            Set(value As Decimal)
                Me.prs_Property_Changed(Me._work_overtime_decimal, value, NameOf(Me.Work_overtime_decimal))
            End Set
        End Property



        ''' <summary>
        ''' Changing this flag does not recompute or restore any decimal. It only affects minute
        ''' setters that run afterwards.
        ''' </summary>
        Public Property Manual_calculation As Boolean
            Get
                Return Me._manual_calculation
            End Get
            Set(value As Boolean)
                Me.prs_Property_Changed(Me._manual_calculation, value, NameOf(Me.Manual_calculation))
            End Set
        End Property


        ''' <summary>
        ''' Also written directly by the Worktime_summary setter, which bypasses this property's
        ''' change record.
        ''' </summary>
        Public Property Worktime_Summary_Decimal As Decimal
            Get
                Return Me._Worktime_Summary_Decimal
            End Get
            Set(value As Decimal)
                Me.prs_Property_Changed(Me._Worktime_Summary_Decimal, value, NameOf(Me.Worktime_Summary_Decimal))
            End Set
        End Property
        ''' <summary>
        ''' Records the target minutes and, in automatic mode, writes the converted value straight
        ''' into _Target_Time_Decimal.
        ''' </summary>
        Public Property Target_Time_Minute As Integer
            Get
                Return Me._Target_Time_Minute
            End Get
            Set(value As Integer)
                Me.prs_Property_Changed(Me._Target_Time_Minute, value, NameOf(Me.Target_Time_Minute))
                If Me._manual_calculation = False Then
                    Me._Target_Time_Decimal = timetracking_functions.pusf_convert_minute_to_decimal(value)
                End If
            End Set
        End Property

    End Class

End Class
End Namespace
