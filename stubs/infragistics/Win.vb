' Stand-in for Infragistics WinForms (the commercial library cannot be had here).
' This file holds the shared Infragistics.Win types the project uses: DefaultableBoolean, HAlign,
' Appearance, ValueListItemsCollection and ValueListItem, the two style enums that
' system_config.cls_design casts from integers, and AppStyling.Runtime.AppStylistRuntime.

Namespace Infragistics.Win

  Public Enum DefaultableBoolean
    [Default] = 0
    [True] = 1
    [False] = 2
  End Enum

  Public Enum HAlign
    [Default] = 0
    Left = 1
    Right = 2
  End Enum

  ''' <summary>
  ''' Only cast from an integer by the callers (cls_design), so no named values beyond Default.
  ''' </summary>
  Public Enum EmbeddableElementDisplayStyle
    [Default] = 0
  End Enum

  ''' <summary>
  ''' Only cast from an integer by the callers (cls_design), so no named values beyond Default.
  ''' </summary>
  Public Enum UIElementButtonStyle
    [Default] = 0
  End Enum

  ''' <summary>
  ''' Colors, text alignment and image of a grid part, a menu or a tool. Color.Empty means not set.
  ''' </summary>
  Public Class Appearance
    Public Property BackColor As System.Drawing.Color = System.Drawing.Color.Empty
    Public Property ForeColor As System.Drawing.Color = System.Drawing.Color.Empty
    Public Property TextHAlign As HAlign = HAlign.Default
    Public Property Image As System.Drawing.Image
  End Class

  ''' <summary>
  ''' One entry of an editor's list: the value stored and the text shown.
  ''' </summary>
  Public Class ValueListItem
    Private _displayText As String

    Public Sub New(ByVal dataValue As Object, ByVal displayText As String)
      Me.DataValue = dataValue
      _displayText = displayText
    End Sub

    Public Property DataValue As Object

    ''' <summary>
    ''' The text given on Add, or the data value's text when none was given.
    ''' </summary>
    Public Property DisplayText As String
      Get
        If _displayText IsNot Nothing Then Return _displayText
        If DataValue Is Nothing Then Return ""
        Return DataValue.ToString()
      End Get
      Set(ByVal value As String)
        _displayText = value
      End Set
    End Property
  End Class

  ''' <summary>
  ''' The items of an UltraComboEditor, in the order they were added.
  ''' </summary>
  Public Class ValueListItemsCollection
    Private ReadOnly _items As New List(Of ValueListItem)

    Public Function Add(ByVal dataValue As Object) As ValueListItem
      Return Add(dataValue, Nothing)
    End Function

    Public Function Add(ByVal dataValue As Object, ByVal displayText As String) As ValueListItem
      Dim item As New ValueListItem(dataValue, displayText)
      _items.Add(item)
      Return item
    End Function

    Public ReadOnly Property Count As Integer
      Get
        Return _items.Count
      End Get
    End Property

    Default Public ReadOnly Property Item(ByVal index As Integer) As ValueListItem
      Get
        Return _items(index)
      End Get
    End Property
  End Class

End Namespace

Namespace Infragistics.Win.AppStyling.Runtime

  ''' <summary>
  ''' variables.vb only creates one; no styling is applied by this stand-in.
  ''' </summary>
  Public Class AppStylistRuntime
  End Class

End Namespace
