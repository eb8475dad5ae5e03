' Defines two plain data holders inside the analysis class. One pairs a text label with a decimal
' result. The other mirrors rows of the bookings table by ID, start and end time, and total
' minutes.
Namespace data
    Public Class analysis
        Public Class diagramm
            Public Property Indication As String
            Public Property Result As Decimal
        End Class
        Public Class Buchungen
            Inherits database.cls_functions
            ''' <summary>
            ''' This names the table whose columns the properties below mirror, as their doc
            ''' comments show for ID.
            ''' </summary>
            Public Const default_table As String = "tbl_Buchungen"

            ''' <summary>
            ''' [tbl_Buchungen].[ID]
            ''' </summary>
            ''' <value>guid</value>
            ''' <returns>guid</returns>
            Public Property ID As Guid

            ''' <value>Datetime</value>
            ''' <returns>Datetime</returns>
            Public Property BeginnDatumZeit As DateTime

            ''' <value>Datetime</value>
            ''' <returns>Datetime</returns>
            Public Property EndeDatumZeit As DateTime

            ''' <value>int (32)</value>
            ''' <returns>int (32)</returns>
            Public Property GesamtMinuten As Integer

        End Class
    End Class
End Namespace
