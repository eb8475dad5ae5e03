Imports System.Globalization
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' What the ERP does at start before any job: the de-DE culture (the code builds and parses dates
''' as dd.MM.yyyy).
''' </summary>
Public Module Setup
    Public Sub UseGermanCulture()
        Dim culture = CultureInfo.GetCultureInfo("de-DE")
        CultureInfo.DefaultThreadCurrentCulture = culture
        CultureInfo.DefaultThreadCurrentUICulture = culture
        Thread.CurrentThread.CurrentCulture = culture
        Thread.CurrentThread.CurrentUICulture = culture
    End Sub
End Module
