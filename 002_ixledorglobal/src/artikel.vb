' Nested Artikel class in Stammdaten with private fields for a Guid key, number, two names, two
' descriptions, a unit and two Decimal prices.
Partial Public Class Stammdaten
    Public Class Artikel
        Private _ID_Artikel As Guid
        Private _Nummer As String
        Private _Name1 As String
        Private _Name2 As String
        Private _Beschreibung As String
        Private _Technische_Beschreibung As String
        Private _Einheit As String
        Private _Einkaufspreis As Decimal
        Private _Verkaufspreis As Decimal
    End Class
End Class
