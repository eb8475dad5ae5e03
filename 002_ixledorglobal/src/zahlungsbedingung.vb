' Nested Zahlungsbedingung class in Stammdaten with private fields: Guid key, name, two day/Skonto
' pairs, Nettotage and a Bankeinzug flag.
Partial Public Class Stammdaten
    Public Class Zahlungsbedingung
        Private _ID_Zahlungsbedingung As Guid
        Private _Name As String
        Private _Tage1 As Integer
        Private _Skonto1 As Decimal
        Private _Tage2 As Integer
        Private _Skonto2 As Decimal
        Private _Nettotage As Integer
        Private _Bankeinzug As Boolean
    End Class
End Class
