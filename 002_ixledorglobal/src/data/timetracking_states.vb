Namespace data
Partial Public Class timetracking

    ''' <summary>
    ''' States of a stamp besides 1 (comes) and 0 (goes): none, and the start and end of an absence.
    ''' </summary>
    Public Enum enu_stamp_state
        [Nothing] = -1
        Absence = 2
        AbsenceEnds = 3
    End Enum

    Partial Public Class cls_worktime
        Public Class TimeTrackingRecord
            ''' <summary>
            ''' State of an inactive stamp, the same as enu_stamp_state.Nothing.
            ''' </summary>
            Public Enum TimeTrackingRecordStates
                INACTIVE = enu_stamp_state.Nothing
            End Enum
        End Class
    End Class

End Class
End Namespace
