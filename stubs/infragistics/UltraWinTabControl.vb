' Stand-in for Infragistics WinForms (the commercial library cannot be had here).
' This file holds Infragistics.Win.UltraWinTabControl: UltraTabPageControl (a page control whose
' tab can be shown or hidden through Tab.Visible), UltraTab, and the ViewStyle enum that
' system_config.cls_design casts from an integer.

Imports System.Windows.Forms

Namespace Infragistics.Win.UltraWinTabControl

  ''' <summary>
  ''' Only cast from an integer by the callers (cls_design).
  ''' </summary>
  Public Enum ViewStyle
    [Default] = 0
  End Enum

  ''' <summary>
  ''' The page of one tab. Enabled is the control's own; the tab's visibility is on Tab.
  ''' </summary>
  Public Class UltraTabPageControl
    Inherits Control

    Private ReadOnly _tab As New UltraTab

    Public ReadOnly Property Tab As UltraTab
      Get
        Return _tab
      End Get
    End Property
  End Class

  Public Class UltraTab
    Public Property Visible As Boolean = True
  End Class

End Namespace
