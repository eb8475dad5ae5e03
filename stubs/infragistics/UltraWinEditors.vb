' Stand-in for Infragistics WinForms (the commercial library cannot be had here).
' This file holds Infragistics.Win.UltraWinEditors: the text, numeric, date and combo editors
' and the check editor. They are plain WinForms controls that keep a Value (CheckedValue for the
' check editor) and raise ValueChanged (CheckedValueChanged) when it changes, so that a WinForms
' Binding to "Value" or "CheckedValue" (ClassT.DataClass.SetDatabinding) carries edits to the
' data source and data source changes to the editor.

Imports System.Windows.Forms

Namespace Infragistics.Win.UltraWinEditors

  ''' <summary>
  ''' What the value editors share: ReadOnly and a bindable Value.
  ''' </summary>
  Public MustInherit Class UltraValueEditorBase
    Inherits Control

    Private _value As Object

    Public Sub New()
      AddHandler DataBindings.CollectionChanged, AddressOf EmptyValueParse.OnBindingsChanged
    End Sub

    Public Event ValueChanged As EventHandler

    Public Property [ReadOnly] As Boolean

    ''' <summary>
    ''' Setting a value equal to the current one raises no ValueChanged.
    ''' </summary>
    Public Property Value As Object
      Get
        Return _value
      End Get
      Set(ByVal value As Object)
        If Object.Equals(_value, value) Then Return
        _value = value
        OnValueChanged(EventArgs.Empty)
      End Set
    End Property

    Protected Overridable Sub OnValueChanged(ByVal e As EventArgs)
      RaiseEvent ValueChanged(Me, e)
    End Sub
  End Class

  Public Class UltraTextEditor
    Inherits UltraValueEditorBase
  End Class

  Public Class UltraNumericEditor
    Inherits UltraValueEditorBase
  End Class

  Public Class UltraDateTimeEditor
    Inherits UltraValueEditorBase
  End Class

  ''' <summary>
  ''' A value editor with a list of items. Value is whatever was set; it need not be one of the
  ''' items' data values.
  ''' </summary>
  Public Class UltraComboEditor
    Inherits UltraValueEditorBase

    Private ReadOnly _items As New ValueListItemsCollection

    Public ReadOnly Property Items As ValueListItemsCollection
      Get
        Return _items
      End Get
    End Property

    Public Property MaxDropDownItems As Integer = 8
  End Class

  ''' <summary>
  ''' Bound through "CheckedValue" by ClassT.DataClass for controls named DBC_....
  ''' </summary>
  Public Class UltraCheckEditor
    Inherits Control

    Private _checkedValue As Object

    Public Event CheckedValueChanged As EventHandler

    Public Sub New()
      AddHandler DataBindings.CollectionChanged, AddressOf EmptyValueParse.OnBindingsChanged
    End Sub

    ''' <summary>
    ''' Setting a value equal to the current one raises no CheckedValueChanged.
    ''' </summary>
    Public Property CheckedValue As Object
      Get
        Return _checkedValue
      End Get
      Set(ByVal value As Object)
        If Object.Equals(_checkedValue, value) Then Return
        _checkedValue = value
        OnCheckedValueChanged(EventArgs.Empty)
      End Set
    End Property

    Protected Overridable Sub OnCheckedValueChanged(ByVal e As EventArgs)
      RaiseEvent CheckedValueChanged(Me, e)
    End Sub
  End Class

  ''' <summary>
  ''' Mono's Binding ignores formattingEnabled, shows an empty source value as DBNull and, as the
  ''' editor then raises its change event, writes that DBNull back, which a String property
  ''' refuses. .NET writes Nothing there (the DataSourceNullValue of a reference type); each
  ''' binding of an editor gets a Parse handler that does the same.
  ''' </summary>
  Friend Module EmptyValueParse
    Sub OnBindingsChanged(ByVal sender As Object, ByVal e As System.ComponentModel.CollectionChangeEventArgs)
      Dim item = TryCast(e.Element, Binding)
      If e.Action = System.ComponentModel.CollectionChangeAction.Add AndAlso item IsNot Nothing Then AddHandler item.Parse, AddressOf OnParse
    End Sub

    Private Sub OnParse(ByVal sender As Object, ByVal e As ConvertEventArgs)
      If IsDBNull(e.Value) AndAlso Not e.DesiredType.IsValueType Then e.Value = Nothing
    End Sub
  End Module

End Namespace
