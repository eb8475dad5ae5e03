' Part of the Stammdaten container: a nested Adresse class holding an address's Guid key, number,
' salutation, title, name and location fields, all private with no accessors.
Partial Public Class Stammdaten
    Class Adresse

        Private _ID_Adresse As Guid
        Private _Nummer As String
        Private _Anrede As String
        Private _Titel As String
        Private _Name1 As String
        Private _Name2 As String
        Private _Zusatz As String
        Private _Strasse As String
        Private _PLZ As String
        Private _Ort As String
        Private _Bundesland As String
        Private _Land As String

    End Class
End Class
