' Stand-in for combit List & Label (a commercial report engine, a renderer, not rebuilt here).
' Only what the project calls: ListLabel with New() and LicensingInfo; the namespace combit.ListLabel28.
Namespace combit.Reporting
    Public Class ListLabel
        Public Property LicensingInfo As String
    End Class
End Namespace

Namespace combit.ListLabel28
    Friend Module ListLabel28
    End Module
End Namespace
