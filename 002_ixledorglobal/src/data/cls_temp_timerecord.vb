Namespace data
Partial Public Class timetracking
    ''' <summary>
    ''' used to find records which user wants to add
    ''' </summary>
    Public Class cls_temp_timerecord
        Public Property Id As Guid
        Public Property ID_Device As Guid
        Public Property Number As String
        Public Property Cardnumber As String
        Public Property State As String
        ''' <summary>
        ''' Date and time stay unparsed strings here.
        ''' </summary>
        Public Property Date_str As String
        Public Property Time_str As String
    End Class
End Class
End Namespace
