' Stand-in for Infragistics WinForms (the commercial library cannot be had here).
' This file holds Infragistics.Shared.ResourceCustomizer: the string table that the grids' and
' the project's language loaders fill through SetCustomizedString and read back through
' GetCustomizedString.

Namespace Infragistics.[Shared]

  ''' <summary>
  ''' Keeps the customized strings by name. A later SetCustomizedString for the same name replaces
  ''' the earlier text. Names are compared case-sensitively.
  ''' </summary>
  Public Class ResourceCustomizer
    Private ReadOnly _strings As New Dictionary(Of String, String)(StringComparer.Ordinal)

    Public Sub SetCustomizedString(ByVal name As String, ByVal customizedText As String)
      If name Is Nothing Then Throw New ArgumentNullException(NameOf(name))
      SyncLock _strings
        _strings(name) = customizedText
      End SyncLock
    End Sub

    ''' <summary>
    ''' Returns the text set for name, or Nothing when none was set.
    ''' </summary>
    Public Function GetCustomizedString(ByVal name As String) As String
      If name Is Nothing Then Return Nothing
      SyncLock _strings
        Dim text As String = Nothing
        If _strings.TryGetValue(name, text) Then Return text
        Return Nothing
      End SyncLock
    End Function

  End Class

End Namespace
