' Stand-in for Independentsoft.Office.Spreadsheet (a commercial library that no registry here serves).
' Only what the project names: the imported namespaces and Styles.CellFormat, used as a property type.
Namespace Independentsoft.Office.Spreadsheet.Styles
    Public Class CellFormat
    End Class
End Namespace
