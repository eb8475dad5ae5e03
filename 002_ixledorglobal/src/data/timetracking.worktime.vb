' Models weekly working-time rows and their breaks, works out work and break durations in minutes
' from time strings, and loads and saves both in the tbl_md_worktime table; a helper in
' cls_get_time_class links time records to their booking. One class, cls_worktime, serves as a day
' row and as each of its breaks, and the models it holds tell the two apart; breaks sit in the
' owner's List_Break, keep their own length in Worktime_summary and point to the owner through
' Id_owner. Changes move along an observer chain: a break's work-time setters recalculate the
' break and notify its owner, whose updateObserver re-sums the break minutes and recomputes net
' work time, while the owner's own setters notify the outside observer passed in at load. Breaks
' taken out of List_Break wait in List_Break_Delete until pus_Save deletes them.
Imports global_variables = ixledor.global.variables

Namespace data
Partial Public Class timetracking

    Partial Public Class cls_get_time_class
        ''' <summary>
        ''' Reloads the booking's time records, sorts them and stamps the booking's Id on every
        ''' record whose Id_Timebooking is unset, then writes the list back only if at least one
        ''' record was stamped. lst_timerecords on the booking is replaced by the freshly loaded
        ''' list whether or not anything is written.
        ''' </summary>
        Private Shared Sub prss_set_id_timebooking_to_timerecords(ByRef cls_timebooking As cls_time_booking)
            Try
                cls_timebooking.lst_timerecords = prsf_get_timerecords(cls_timebooking)
                cls_timebooking.pus_sort_list_timerecord()
                If cls_timebooking.lst_timerecords.Count > 0 Then
                    Dim flag_is_changed As Boolean = False
                    For Each record In cls_timebooking.lst_timerecords
                        ' Comparing with Nothing tests for the type's default value, so records
                        ' already linked to a booking keep their link.
                        If record.Id_Timebooking = Nothing Then
                            record.pus_AcceptChanges()
                            record.Id_Timebooking = cls_timebooking.Id
                            flag_is_changed = True
                        End If
                    Next
                    ' The whole list is saved, stamped records and others alike, with "id" as the
                    ' match column, and is then handed to pus_Accept_Changes.
                    If flag_is_changed = True Then
                        Dim lst_Values As New List(Of String)
                        lst_Values.Add("id")
                        global_variables.cls_database_global.pus_save_class(cls_timebooking.lst_timerecords, "tbl_td_timerecords", Nothing, lst_Values, Nothing, False)
                        global_variables.cls_database_global.pus_Accept_Changes(cls_timebooking.lst_timerecords)
                    End If
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

    End Class

    <Serializable()> Partial Public Class cls_worktime
        Inherits ixledor.database.cls_functions
        Implements IObserver
        Implements IObserver_Subject
#Region "Variables"
        Private _id As Guid
        Private _id_owner As Guid
        Private _selection As Boolean
        ''' <summary>
        ''' Sequence numbers 1 to 7 stand for Monday to Sunday; the Sequence setter derives the day
        ''' flags below from it.
        ''' </summary>
        Private _sequence As Integer
        ''' <summary>
        ''' Holds a Worktime_Model value converted to Integer, taken from the constructors and from
        ''' prss_Fill_List_Worktime_X_Days.
        ''' </summary>
        Private _type As Integer

        Private _monday As Boolean
        Private _tuesday As Boolean
        Private _wednesday As Boolean
        Private _thursday As Boolean
        Private _friday As Boolean
        Private _saturday As Boolean
        Private _sunday As Boolean

        Private _bookingtime_from As String
        Private _bookingtime_to As String
        Private _bookingtime_nextday As Boolean

        Private _worktime_from As String
        Private _worktime_to As String
        Private _worktime_nextday As Boolean

        ''' <summary>
        ''' Each minute count is paired with a text form, and setting either one through its
        ''' property rewrites the other, so the pair stays in step. On a break row _worktime_summary
        ''' is the break's own length, which the owner adds up into its _breaktime_summary.
        ''' </summary>
        Private _worktime_summary As Integer
        Private _worktime_summary_output As String
        Private _breaktime_summary As Integer
        Private _breaktime_summary_output As String

        ''' <summary>
        ''' Each break is a cls_worktime whose two models both equal the break model.
        ''' List_Break_Delete collects removed breaks so pus_Save can delete their rows, and
        ''' pus_Save empties it afterwards.
        ''' </summary>
        Public List_Break As New List(Of cls_worktime)
        Public List_Break_Delete As New List(Of cls_worktime)
        ''' <summary>
        ''' The two models decide which calculations pus_calculate runs. On a break both
        ''' _workingtimemodel and _breaktimemodel hold the break model, which is what sends it into
        ''' the Breaktime_Fixed/Breaktime_Fixed branch.
        ''' </summary>
        Private _workingtimetype As cls_worktime_configuration.Worktime_Type
        Private _workingtimemodel As cls_worktime_configuration.Worktime_Model
        Private _breaktimemodel As cls_worktime_configuration.Worktime_Model
#End Region
#Region "Properties"
        Public Property Id As Guid
            Get
                Return _id
            End Get
            Set(value As Guid)
                prs_Property_Changed(_id, value, NameOf(Id))
            End Set
        End Property
        Public Property Id_owner As Guid
            Get
                Return _id_owner
            End Get
            Set(value As Guid)
                prs_Property_Changed(_id_owner, value, NameOf(Id_owner))
            End Set
        End Property
        Public Property Selection As Boolean
            Get
                Return _selection
            End Get
            Set(value As Boolean)
                ' Changing the selection triggers a recalculation, but unlike the work-time
                ' setters it does not notify observers.
                prs_Property_Changed(_selection, value, NameOf(Selection))
                pus_calculate()
            End Set
        End Property
        Public Property Sequence As Integer
            Get
                Return _sequence
            End Get
            Set(value As Integer)
                prs_Property_Changed(_sequence, value, NameOf(Sequence))
                ' The flags are cleared and then one is set, written straight to the backing
                ' fields, so prs_Property_Changed is not called for them. A value outside 1 to 7,
                ' such as 0 or 8, leaves every day flag False.
                _monday = False
                _tuesday = False
                _wednesday = False
                _thursday = False
                _friday = False
                _saturday = False
                _sunday = False
                Select Case value
                    Case 1
                        _monday = True
                    Case 2
                        _tuesday = True
                    Case 3
                        _wednesday = True
                    Case 4
                        _thursday = True
                    Case 5
                        _friday = True
                    Case 6
                        _saturday = True
                    Case 7
                        _sunday = True
                    Case Else
                        Return
                End Select
            End Set
        End Property
        Public Property Type As Integer
            Get
                Return _type
            End Get
            Set(value As Integer)
                prs_Property_Changed(_type, value, NameOf(Type))
            End Set
        End Property

        Public Property Monday As Boolean
            Get
                Return _monday
            End Get
            Set(value As Boolean)
                prs_Property_Changed(_monday, value, NameOf(Monday))
            End Set
        End Property
        Public Property Tuesday As Boolean
            Get
                Return _tuesday
            End Get
            Set(value As Boolean)
                prs_Property_Changed(_tuesday, value, NameOf(Tuesday))
            End Set
        End Property
        Public Property Wednesday As Boolean
            Get
                Return _wednesday
            End Get
            Set(value As Boolean)
                prs_Property_Changed(_wednesday, value, NameOf(Wednesday))
            End Set
        End Property
        Public Property Thursday As Boolean
            Get
                Return _thursday
            End Get
            Set(value As Boolean)
                prs_Property_Changed(_thursday, value, NameOf(Thursday))
            End Set
        End Property
        Public Property Friday As Boolean
            Get
                Return _friday
            End Get
            Set(value As Boolean)
                prs_Property_Changed(_friday, value, NameOf(Friday))
            End Set
        End Property
        Public Property Saturday As Boolean
            Get
                Return _saturday
            End Get
            Set(value As Boolean)
                prs_Property_Changed(_saturday, value, NameOf(Saturday))
            End Set
        End Property
        Public Property Sunday As Boolean
            Get
                Return _sunday
            End Get
            Set(value As Boolean)
                prs_Property_Changed(_sunday, value, NameOf(Sunday))
            End Set
        End Property

        Public Property Bookingtime_from As String
            Get
                Return _bookingtime_from
            End Get
            Set(value As String)
                ' Booking times are only format-checked and stored; unlike the work times they
                ' cause no recalculation and no notification.
                timetracking_functions.puss_check_timeformat(value)
                prs_Property_Changed(_bookingtime_from, value, NameOf(Bookingtime_from))
            End Set
        End Property
        Public Property Bookingtime_to As String
            Get
                Return _bookingtime_to
            End Get
            Set(value As String)
                timetracking_functions.puss_check_timeformat(value)
                prs_Property_Changed(_bookingtime_to, value, NameOf(Bookingtime_to))
            End Set
        End Property
        Public Property Bookingtime_nextday As Boolean
            Get
                Return _bookingtime_nextday
            End Get
            Set(value As Boolean)
                prs_Property_Changed(_bookingtime_nextday, value, NameOf(Bookingtime_nextday))
            End Set
        End Property

        Public Property Worktime_from As String
            Get
                Return _worktime_from
            End Get
            Set(value As String)
                ' Each work-time setter recomputes this row and then notifies its observers. For a
                ' break the observer is its owner row, whose updateObserver re-sums the breaks, so
                ' editing one break's end time updates the owner's Breaktime_summary in the same
                ' call.
                timetracking_functions.puss_check_timeformat(value)
                prs_Property_Changed(_worktime_from, value, NameOf(Worktime_from))
                pus_calculate()
                NotifyObserver()
            End Set
        End Property
        Public Property Worktime_to As String
            Get
                Return _worktime_to
            End Get
            Set(value As String)
                timetracking_functions.puss_check_timeformat(value)
                prs_Property_Changed(_worktime_to, value, NameOf(Worktime_to))
                pus_calculate()
                NotifyObserver()
            End Set
        End Property
        Public Property Worktime_nextday As Boolean
            Get
                Return _worktime_nextday
            End Get
            Set(value As Boolean)
                prs_Property_Changed(_worktime_nextday, value, NameOf(Worktime_nextday))
                pus_calculate()
                NotifyObserver()
            End Set
        End Property
        Public Property Worktime_summary As Integer
            Get
                Return _worktime_summary
            End Get
            Set(value As Integer)
                ' The text form is written directly to its field, so only the minutes pass through
                ' prs_Property_Changed. The three setters below follow the same pattern for the
                ' other direction and for the break pair.
                _worktime_summary_output = timetracking_functions.pusf_convert_minute_to_timestring(value)
                prs_Property_Changed(_worktime_summary, value, NameOf(Worktime_summary))
            End Set
        End Property
        Public Property Worktime_summary_output As String
            Get
                Return _worktime_summary_output
            End Get
            Set(value As String)
                timetracking_functions.puss_check_timeformat(value)
                _worktime_summary = timetracking_functions.pusf_convert_timestring_to_minute(value)
                prs_Property_Changed(_worktime_summary_output, value, NameOf(Worktime_summary_output))
            End Set
        End Property

        Public Property Breaktime_summary As Integer
            Get
                Return _breaktime_summary
            End Get
            Set(value As Integer)
                _breaktime_summary_output = timetracking_functions.pusf_convert_minute_to_timestring(value)
                prs_Property_Changed(_breaktime_summary, value, NameOf(Breaktime_summary))
            End Set
        End Property
        Public Property Breaktime_summary_output As String
            Get
                Return _breaktime_summary_output
            End Get
            Set(value As String)
                timetracking_functions.puss_check_timeformat(value)
                _breaktime_summary = timetracking_functions.pusf_convert_timestring_to_minute(value)
                prs_Property_Changed(_breaktime_summary_output, value, NameOf(Breaktime_summary_output))
            End Set
        End Property
#End Region

        ''' <summary>
        ''' Both models stay at the enum's default value; an object built this way gets its models
        ''' only through the pus_Set methods.
        ''' </summary>
        Sub New()

        End Sub
        ''' <summary>
        ''' Builds a break: the single model becomes both the working model and the break model, and
        ''' also Type. With Breaktime_Fixed this routes the new object's calculation into the last
        ''' branch of pus_calculate.
        ''' </summary>
        Sub New(WorkingTimeType As cls_worktime_configuration.Worktime_Type, BreakTimeModel As cls_worktime_configuration.Worktime_Model)
            _workingtimetype = WorkingTimeType
            _workingtimemodel = BreakTimeModel
            _breaktimemodel = BreakTimeModel
            _type = BreakTimeModel
        End Sub
        ''' <summary>
        ''' Builds a day row with separate working and break models; Type records the working model.
        ''' </summary>
        Sub New(ByVal WorkingTimeType As cls_worktime_configuration.Worktime_Type, ByVal WorkingTimeModel As cls_worktime_configuration.Worktime_Model, ByVal BreakTimeModel As cls_worktime_configuration.Worktime_Model)
            _workingtimetype = WorkingTimeType
            _workingtimemodel = WorkingTimeModel
            _breaktimemodel = BreakTimeModel
            _type = WorkingTimeModel
        End Sub

#Region "Observer Pattern"
        ''' <summary>
        ''' XmlIgnore keeps observers out of XML serialization. Duplicates are not checked, so an
        ''' observer added twice is called twice by NotifyObserver.
        ''' </summary>
        <Xml.Serialization.XmlIgnore()> Public List_Observer As New List(Of IObserver)

        Public Sub AddObserver(Observer As IObserver) Implements IObserver_Subject.AddObserver
            Try
                ' The list is recreated if it is Nothing before adding.
                If List_Observer Is Nothing Then List_Observer = New List(Of IObserver)
                List_Observer.Add(Observer)
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        Public Sub NotifyObserver() Implements IObserver_Subject.NotifyObserver
            Try
                ' Observers are called in the order they were added; Nothing entries are skipped.
                If List_Observer.Count > 0 Then
                    For Each Observer In List_Observer
                        If Observer IsNot Nothing Then Observer.updateObserver()
                    Next
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        Public Sub RemoveObserver(Observer As IObserver) Implements IObserver_Subject.RemoveObserver
            Try
                If List_Observer IsNot Nothing Then
                    ' List.Remove drops only the first matching entry and does nothing when the
                    ' observer is absent.
                    List_Observer.Remove(Observer)
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' A break calls this on its owner after its work times change, and the recalculation picks
        ''' up the break's new minutes. It does not pass the notification on to this row's own
        ''' observers.
        ''' </summary>
        Public Sub updateObserver() Implements IObserver.updateObserver
            Try
                pus_calculate()
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
#End Region

        Public Sub pus_calculate()
            Try
                ' Where both calculations run, the break sum comes first because
                ' prs_calculate_worktime subtracts Breaktime_summary. A Variable working model
                ' only re-sums breaks, and the last branch is a break row computing its own
                ' length. Combinations not listed, such as a break whose two models are both
                ' Breaktime_Variable, leave all values as they are.
                If _workingtimemodel = cls_worktime_configuration.Worktime_Model.Worktime_Fixed And _breaktimemodel = cls_worktime_configuration.Worktime_Model.Breaktime_Fixed Then
                    prs_calculate_breaktime()
                    prs_calculate_worktime()
                ElseIf _workingtimemodel = cls_worktime_configuration.Worktime_Model.Worktime_Fixed And _breaktimemodel = cls_worktime_configuration.Worktime_Model.Breaktime_Variable Then
                    prs_calculate_breaktime()
                    prs_calculate_worktime()
                ElseIf _workingtimemodel = cls_worktime_configuration.Worktime_Model.Worktime_Variable And _breaktimemodel = cls_worktime_configuration.Worktime_Model.Breaktime_Fixed Then
                    prs_calculate_breaktime()
                ElseIf _workingtimemodel = cls_worktime_configuration.Worktime_Model.Worktime_Variable And _breaktimemodel = cls_worktime_configuration.Worktime_Model.Breaktime_Variable Then
                    prs_calculate_breaktime()
                ElseIf _workingtimemodel = cls_worktime_configuration.Worktime_Model.Breaktime_Fixed And _breaktimemodel = cls_worktime_configuration.Worktime_Model.Breaktime_Fixed Then
                    prs_calculate_worktime()
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        Private Sub prs_calculate_worktime()
            Try
                ' Computes the minutes from Worktime_from to Worktime_to minus Breaktime_summary,
                ' floored at 0. It acts only when both times are set and the models are
                ' Fixed/Fixed (a day row) or Breaktime_Fixed/Breaktime_Fixed (a break); for any
                ' other pair, including Fixed/Variable, it returns without a change.
                If (_worktime_from IsNot Nothing And _worktime_to IsNot Nothing) AndAlso ((_workingtimemodel = cls_worktime_configuration.Worktime_Model.Worktime_Fixed And _breaktimemodel = cls_worktime_configuration.Worktime_Model.Breaktime_Fixed) Or (_workingtimemodel = cls_worktime_configuration.Worktime_Model.Breaktime_Fixed And _breaktimemodel = cls_worktime_configuration.Worktime_Model.Breaktime_Fixed)) Then
                    Dim fromTime As TimeSpan = TimeSpan.Parse(_worktime_from)
                    Dim toTime As TimeSpan = TimeSpan.Parse(_worktime_to)
                    ' The two dates only serve as anchors for "same day" and "next day", so only
                    ' their one-day offset affects the result. Times are reduced to hours and
                    ' minutes by "hh\:mm", so seconds are dropped.
                    Dim fromDate As Date = New Date(2016, 1, 1)
                    Dim toDate As Date = New Date(2016, 1, 2)

                    Dim fromDateTime As Date
                    Dim toDateTime As Date
                    Dim differenz As Integer = 0
                    ' The next-day flag always puts the end on the following day, even when it is
                    ' later than the start: 08:00 to 16:00 gives 1920 minutes. Without the flag,
                    ' 08:00 to 17:00 gives 540, and a start after the end counts as overnight:
                    ' 22:00 to 06:00 gives 480. Equal times without the flag match no case and
                    ' give 0.
                    If _worktime_nextday Then
                        fromDateTime = Date.Parse(fromDate & " " & fromTime.ToString("hh\:mm"))
                        toDateTime = Date.Parse(toDate & " " & toTime.ToString("hh\:mm"))
                        differenz = DateDiff(Microsoft.VisualBasic.DateInterval.Minute, fromDateTime, toDateTime)
                    ElseIf fromTime < toTime Then
                        fromDateTime = Date.Parse(fromDate & " " & fromTime.ToString("hh\:mm"))
                        toDateTime = Date.Parse(fromDate & " " & toTime.ToString("hh\:mm"))
                        differenz = DateDiff(Microsoft.VisualBasic.DateInterval.Minute, fromDateTime, toDateTime)
                    ElseIf fromTime > toTime Then
                        fromDateTime = Date.Parse(fromDate & " " & fromTime.ToString("hh\:mm"))
                        toDateTime = Date.Parse(toDate & " " & toTime.ToString("hh\:mm"))
                        differenz = DateDiff(Microsoft.VisualBasic.DateInterval.Minute, fromDateTime, toDateTime)
                    End If
                    If differenz < 0 Then differenz = differenz * -1
                    ' Break minutes are taken off afterwards, e.g. 540 - 45 = 495. A break longer
                    ' than the span gives 0, and assigning through the property also refreshes the
                    ' text form.
                    differenz = differenz - Breaktime_summary
                    If differenz < 0 Then
                        Worktime_summary = 0
                    Else
                        Worktime_summary = differenz
                    End If
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
        ''' <summary>
        ''' Adds up the Worktime_summary of each break, e.g. 30 and 15 give 45; an empty list gives
        ''' 0. Breaks are read as stored and are not recalculated here.
        ''' </summary>
        Private Sub prs_calculate_breaktime()
            Try
                Dim Worktimesumary As Integer = 0
                For Each breaktime In List_Break
                    Worktimesumary = Worktimesumary + breaktime.Worktime_summary
                Next
                Breaktime_summary = Worktimesumary
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Writes the type into each break's field directly and recalculates nothing, since the
        ''' calculations here do not read the type.
        ''' </summary>
        Public Sub pus_SetWorkingTimeType(ByVal WorkingTimeType As cls_worktime_configuration.Worktime_Type)
            Try
                _workingtimetype = WorkingTimeType
                For Each break In List_Break
                    break._workingtimetype = _workingtimetype

                Next
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
        ''' <summary>
        ''' Only this row's model changes; the breaks keep theirs. prs_calculate_worktime runs
        ''' directly, so the break minutes are not re-summed first.
        ''' </summary>
        Public Sub pus_SetWorkingTimeModel(ByVal WorkingTimeModel As cls_worktime_configuration.Worktime_Model)
            Try
                _workingtimemodel = WorkingTimeModel
                prs_calculate_worktime()
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
        Public Sub pus_SetBreakTimeModel(ByVal BreakTimeModel As cls_worktime_configuration.Worktime_Model)
            Try
                _breaktimemodel = BreakTimeModel
                For Each break In List_Break
                    ' Both models are set to the break model so that the break's own calculation
                    ' takes the break-fixed branch. Each break is recalculated, then the owner's
                    ' pus_calculate runs once and does not run at all when there are no breaks.
                    break._workingtimemodel = _breaktimemodel
                    break._breaktimemodel = _breaktimemodel
                    break.pus_calculate()
                Next
                If List_Break.Count > 0 Then pus_calculate()
            Catch ex As Exception
                Throw ex
            End Try
        End Sub


        ''' <summary>
        ''' Copies the template's times and breaks onto every row flagged Tuesday to Friday. Rows
        ''' flagged only Monday, Saturday or Sunday, and rows with no day flag, are left alone.
        ''' </summary>
        Public Shared Sub puss_Copy_From_Monday_To_Friday(Observer As IObserver, ByRef ListWorktime As List(Of cls_worktime), ByRef TemplateClass As cls_worktime)
            Try
                TemplateClass.Selection = True
                For Each workday In ListWorktime
                    If workday.Tuesday = True Or workday.Wednesday = True Or workday.Thursday = True Or workday.Friday = True Then
                        With TemplateClass
                            ' Times are copied before the summaries. Each time setter recalculates
                            ' the row with its old breaks, and the Worktime_summary and
                            ' Breaktime_summary assignments then overwrite those results with the
                            ' template's values.
                            workday.Selection = True
                            workday.Bookingtime_from = .Bookingtime_from
                            workday.Bookingtime_to = .Bookingtime_to
                            workday.Bookingtime_nextday = .Bookingtime_nextday
                            workday.Worktime_from = .Worktime_from
                            workday.Worktime_to = .Worktime_to
                            workday.Worktime_nextday = .Worktime_nextday
                            workday.Worktime_summary = .Worktime_summary
                            workday.Breaktime_summary = .Breaktime_summary
                            workday.AddObserver(Observer)
                            ' The existing breaks go to List_Break_Delete before List_Break is
                            ' cleared, so the next pus_Save deletes their rows.
                            For Each breaktime In workday.List_Break
                                workday.List_Break_Delete.Add(breaktime)
                            Next
                            workday.List_Break.Clear()
                            For Each breaktime In .List_Break
                                ' pus_Add_Break appends the new break at the end, so index Count -
                                ' 1 addresses it. Its models are set before the times are copied
                                ' so that the time setters recalculate it as a break. It then gets
                                ' a fresh Id and workday.Id as its owner.
                                workday.pus_Add_Break()
                                With workday.List_Break(workday.List_Break.Count - 1)
                                    .pus_SetBreakTimeModel(TemplateClass._breaktimemodel)
                                    .pus_SetWorkingTimeModel(TemplateClass._breaktimemodel)
                                    .pus_SetWorkingTimeType(TemplateClass._workingtimetype)
                                    .Id = Guid.NewGuid
                                    .Id_owner = workday.Id
                                    .isNew = True
                                    .Bookingtime_from = breaktime.Bookingtime_from
                                    .Bookingtime_to = breaktime.Bookingtime_to
                                    .Bookingtime_nextday = breaktime.Bookingtime_nextday
                                    .Worktime_from = breaktime.Worktime_from
                                    .Worktime_to = breaktime.Worktime_to
                                    .Worktime_nextday = breaktime.Worktime_nextday
                                    ' Summaries copied last replace whatever the time setters
                                    ' computed for the new break.
                                    .Worktime_summary = breaktime.Worktime_summary
                                    .Breaktime_summary = breaktime.Breaktime_summary
                                End With
                            Next
                            For Each breaktime In workday.List_Break
                                breaktime.AddObserver(workday)
                            Next
                        End With
                    End If
                Next
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
        ''' <summary>
        ''' Creates a zero-length break whose two models are both this row's break model. This row
        ''' is registered as the break's observer before the times are set, so each time setter
        ''' notifies it. "0" parses as a zero TimeSpan, so once both times are set start equals end
        ''' and Worktime_summary is 0.
        ''' </summary>
        Public Sub pus_Add_Break()
            Try
                Dim cls As New cls_worktime(_workingtimetype, _breaktimemodel)
                cls.Id = Guid.NewGuid
                cls.Id_owner = _id
                cls.AddObserver(Me)
                cls.Worktime_from = "0"
                cls.Worktime_to = "0"
                cls.Worktime_nextday = False
                cls.Worktime_summary = 0
                cls.Breaktime_summary = 0
                cls.Bookingtime_from = "0"
                cls.Bookingtime_to = "0"
                cls.Bookingtime_nextday = False
                cls.isNew = True
                ' The break joins List_Break only after its setters ran, so the owner's
                ' recalculations during setup did not include it; with 0 minutes the sum is
                ' unchanged. This row's own observers are then notified.
                List_Break.Add(cls)
                NotifyObserver()
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
        Public Sub pus_Remove_Break(id As Guid)
            Try
                For Each break In List_Break
                    ' Exit For is required: removing from the list and then stepping the For Each
                    ' enumerator further would throw. An unknown id moves nothing, but the row is
                    ' still recalculated and its observers notified.
                    If id = break.Id Then
                        List_Break_Delete.Add(break)
                        List_Break.Remove(break)
                        Exit For
                    End If
                Next
                updateObserver()
                NotifyObserver()
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Loads the rows whose ID_Owner is IDOwner, or builds Rows default rows when there are
        ''' none. Breaks live in the same table, and their ID_Owner is the Id of their day row.
        ''' </summary>
        Public Shared Function pusf_Fill_List_Worktime(IDOwner As Guid, Observer As IObserver, WorktimeType As cls_worktime_configuration.Worktime_Type, WorktimeModel As cls_worktime_configuration.Worktime_Model, BreaktimeModel As cls_worktime_configuration.Worktime_Model, Rows As Integer) As List(Of cls_worktime)
            Try
                Dim lst_Worktime As New List(Of cls_worktime)

                Dim lst_VWr As New List(Of ixledor.database.cls_item_value)
                lst_VWr.Add(New ixledor.database.cls_item_value With {.item = "ID_Owner", .value = IDOwner})
                global_variables.cls_database_global.pus_fill_class(lst_Worktime, "tbl_md_worktime", Nothing, lst_VWr, Nothing, Nothing, True)
                If lst_Worktime.Count > 0 Then
                    'Observer zu jedem Element adden
                    For Each element In lst_Worktime
                        element.AddObserver(Observer)
                    Next
                    'Break Daten nachladen.
                    For Each element In lst_Worktime
                        ' The one filter object is reused, with its value switched to the current
                        ' row's Id so that row's breaks are loaded.
                        lst_VWr(0).value = element.Id
                        global_variables.cls_database_global.pus_fill_class(element.List_Break, "tbl_md_worktime", Nothing, lst_VWr, Nothing, Nothing, True)
                        ' The loaded row and its breaks get the passed type and models, as new rows do.
                        element.pus_SetWorkingTimeType(WorktimeType)
                        element.pus_SetWorkingTimeModel(WorktimeModel)
                        element.pus_SetBreakTimeModel(BreaktimeModel)
                        ' Accepting changes after loading keeps the loaded values from counting as
                        ' pending changes on the next save.
                        element.pus_AcceptChanges()
                        For Each break In element.List_Break
                            ' Each break observes its owner, so later edits to a break re-sum the
                            ' owner.
                            break.AddObserver(element)
                            break.pus_AcceptChanges()
                        Next
                    Next
                Else
                    'Erstelle Neuen lst_Worktime vom Type.
                    prss_Fill_List_Worktime_X_Days(lst_Worktime, Observer, IDOwner, WorktimeType, WorktimeModel, BreaktimeModel, Rows)
                End If
                Return lst_Worktime
            Catch ex As Exception
                Throw ex
            End Try
        End Function
        ''' <summary>
        ''' Clears the list and builds Rows rows numbered 1 to Rows through Sequence, so the first
        ''' seven get one weekday each. Rows beyond seven get no day flag, and Rows of 0 or less
        ''' leaves the list empty. Because the list is ByRef, a list created here for a Nothing
        ''' argument reaches the caller.
        ''' </summary>
        Private Shared Sub prss_Fill_List_Worktime_X_Days(ByRef lst_Worktime As List(Of cls_worktime), Observer As IObserver, IDOwner As Guid, WorktimeType As cls_worktime_configuration.Worktime_Type, WorktimeModel As cls_worktime_configuration.Worktime_Model, BreaktimeModel As cls_worktime_configuration.Worktime_Model, Rows As Integer)
            Try
                If lst_Worktime Is Nothing Then lst_Worktime = New List(Of cls_worktime)
                lst_Worktime.Clear()
                For counter As Integer = 1 To Rows
                    Dim worktime As New cls_worktime(WorktimeType, WorktimeModel, BreaktimeModel)
                    With worktime
                        .Id = Guid.NewGuid
                        .Id_owner = IDOwner
                        .Type = WorktimeModel
                        .isNew = True
                        .Sequence = counter
                        .Bookingtime_from = default_timestring
                        .Bookingtime_to = default_timestring
                        ' While the times are set, the constructor's models already apply, so
                        ' setting Worktime_to can run the calculation. The two summary strings are
                        ' set afterwards and replace whatever it computed.
                        .Worktime_from = default_timestring
                        .Worktime_to = default_timestring
                        .Worktime_summary_output = default_timestring
                        .Breaktime_summary_output = default_timestring
                        .pus_SetWorkingTimeType(WorktimeType)
                        .pus_SetWorkingTimeModel(WorktimeModel)
                        .pus_SetBreakTimeModel(BreaktimeModel)
                        .AddObserver(Observer)
                        .isNew = True
                        If .List_Break Is Nothing Then .List_Break = New List(Of cls_worktime)
                    End With
                    lst_Worktime.Add(worktime)
                Next
            Catch ex As Exception
                Throw ex
            End Try
        End Sub


        ''' <summary>
        ''' Saves this row matched on ID, then its breaks matched on Id, deletes the removed breaks,
        ''' and accepts this row's changes last. An exception at any step skips the steps after it.
        ''' </summary>
        Public Sub pus_Save()
            Try
                Dim Vwr As New List(Of ixledor.database.cls_item_value)
                Vwr.Add(New ixledor.database.cls_item_value With {.item = "ID", .value = Id})
                global_variables.cls_database_global.pus_save_class(Me, "tbl_md_worktime", Nothing, Vwr, False)
                Dim lst_Values As New List(Of String)
                ' Every break is saved and passed to pus_AcceptChanges only when there is at least
                ' one break.
                If List_Break.Count > 0 Then
                    lst_Values.Add("Id")
                    global_variables.cls_database_global.pus_save_class(List_Break, "tbl_md_worktime", Nothing, lst_Values, Nothing, False)
                    For Each workbreak In List_Break
                        workbreak.pus_AcceptChanges()
                    Next
                End If
                ' List_Break_Delete is emptied only after the delete call returns, so if the
                ' delete throws, the removed breaks stay queued for the next save.
                If List_Break_Delete.Count > 0 Then
                    lst_Values.Clear()
                    lst_Values.Add("id")
                    global_variables.cls_database_global.pus_delete_class(List_Break_Delete, "tbl_md_worktime", lst_Values, False)
                    List_Break_Delete.Clear()
                End If
                pus_AcceptChanges()
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

    End Class

End Class

End Namespace
