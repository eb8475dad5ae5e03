Public Module Global_Functions
    ''' <summary>
    ''' DBNull becomes Nothing; every other value is returned as it is.
    ''' </summary>
    Public Function pusf_check_DBNULL(obj As Object) As Object
        If obj Is Nothing OrElse IsDBNull(obj) Then Return Nothing
        Return obj
    End Function
End Module
