' Stand-in for Infragistics WinForms (the commercial library cannot be had here).
' This file holds Infragistics.Win.UltraWinToolbars: UltraToolbarsManager with its ribbon (tabs,
' groups), its tools (ButtonTool on ToolBase, with shared and instance properties), its menu
' settings, and the enums the project sets. The ribbon structure is kept in plain collections
' that can be read back; nothing is drawn.

Imports System.ComponentModel

Namespace Infragistics.Win.UltraWinToolbars

#Region "Enums"
  ''' <summary>
  ''' Values as helpers.vb documents them: 0 default, 1 image only, 2 normal, 3 large.
  ''' </summary>
  Public Enum RibbonToolSize
    [Default] = 0
    ImageOnly = 1
    Normal = 2
    Large = 3
  End Enum

  ''' <summary>
  ''' Only cast from an integer by the callers (cls_design.pss_form).
  ''' </summary>
  Public Enum ToolbarStyle
    [Default] = 0
  End Enum

  ''' <summary>
  ''' Only cast from an integer by the callers (cls_design.pss_form).
  ''' </summary>
  Public Enum FileMenuStyle
    [Default] = 0
  End Enum

  ''' <summary>
  ''' Only cast from an integer by the callers (cls_design.pss_form).
  ''' </summary>
  Public Enum PopupStyle
    [Default] = 0
  End Enum
#End Region

#Region "Manager"
  ''' <summary>
  ''' Holds the ribbon, the root tools and the menu settings. A component, as on a form.
  ''' </summary>
  Public Class UltraToolbarsManager
    Inherits Component

    Private ReadOnly _ribbon As Ribbon
    Private ReadOnly _tools As New RootToolsCollection
    Private ReadOnly _menuSettings As New MenuSettings

    Public Sub New()
      _ribbon = New Ribbon(Me)
    End Sub

    Public Property Style As ToolbarStyle = ToolbarStyle.Default

    Public ReadOnly Property Ribbon As Ribbon
      Get
        Return _ribbon
      End Get
    End Property

    Public ReadOnly Property Tools As RootToolsCollection
      Get
        Return _tools
      End Get
    End Property

    Public ReadOnly Property MenuSettings As MenuSettings
      Get
        Return _menuSettings
      End Get
    End Property
  End Class

  Public Class MenuSettings
    Private ReadOnly _appearance As New Appearance

    Public ReadOnly Property Appearance As Appearance
      Get
        Return _appearance
      End Get
    End Property

    Public Property IsSideStripVisible As DefaultableBoolean = DefaultableBoolean.Default
    Public Property PopupStyle As PopupStyle = PopupStyle.Default
    Public Property SideStripText As String
  End Class

  Public Class Ribbon
    Private ReadOnly _tabs As RibbonTabsCollection

    Friend Sub New(ByVal manager As UltraToolbarsManager)
      _tabs = New RibbonTabsCollection(manager)
    End Sub

    Public Property Caption As String
    Public Property FileMenuStyle As FileMenuStyle = FileMenuStyle.Default

    Public ReadOnly Property Tabs As RibbonTabsCollection
      Get
        Return _tabs
      End Get
    End Property
  End Class
#End Region

#Region "Ribbon tabs and groups"
  Public Class RibbonTab
    Private ReadOnly _groups As RibbonGroupsCollection

    Public Sub New(ByVal key As String, ByVal caption As String)
      Me.Key = key
      Me.Caption = caption
      _groups = New RibbonGroupsCollection(Me)
    End Sub

    Public ReadOnly Property Key As String
    Public Property Caption As String
    Public Property Visible As Boolean = True

    ''' <summary>
    ''' The manager whose ribbon holds this tab; Nothing until the tab is added to one.
    ''' </summary>
    Friend Property Manager As UltraToolbarsManager

    Public ReadOnly Property Groups As RibbonGroupsCollection
      Get
        Return _groups
      End Get
    End Property
  End Class

  Public Class RibbonGroup
    Private ReadOnly _tools As ToolsCollection

    Public Sub New(ByVal key As String, ByVal caption As String)
      Me.Key = key
      Me.Caption = caption
      _tools = New ToolsCollection(Me)
    End Sub

    Public ReadOnly Property Key As String
    Public Property Caption As String
    Public Property Visible As Boolean = True
    Public Property PreferredToolSize As RibbonToolSize = RibbonToolSize.Default

    ''' <summary>
    ''' The tab this group was added to; Nothing until then.
    ''' </summary>
    Friend Property Tab As RibbonTab

    Public ReadOnly Property Tools As ToolsCollection
      Get
        Return _tools
      End Get
    End Property
  End Class

  ''' <summary>
  ''' A ribbon's tabs in the order added; Item takes an index or a key.
  ''' </summary>
  Public Class RibbonTabsCollection
    Inherits KeyedItems(Of RibbonTab)
    Private ReadOnly _manager As UltraToolbarsManager

    Friend Sub New(ByVal manager As UltraToolbarsManager)
      MyBase.New(Function(t) t.Key)
      _manager = manager
    End Sub

    Public Function Add(ByVal tab As RibbonTab) As RibbonTab
      tab.Manager = _manager
      items.Add(tab)
      Return tab
    End Function
  End Class

  ''' <summary>
  ''' A tab's groups in the order added; Item takes an index or a key.
  ''' </summary>
  Public Class RibbonGroupsCollection
    Inherits KeyedItems(Of RibbonGroup)
    Private ReadOnly _tab As RibbonTab

    Friend Sub New(ByVal tab As RibbonTab)
      MyBase.New(Function(g) g.Key)
      _tab = tab
    End Sub

    Public Function Add(ByVal group As RibbonGroup) As RibbonGroup
      group.Tab = _tab
      items.Add(group)
      Return group
    End Function
  End Class
#End Region

#Region "Tools"
  Public MustInherit Class ToolBase
    Private ReadOnly _sharedProps As New SharedProps
    Private ReadOnly _instanceProps As New InstanceProps

    Protected Sub New(ByVal key As String)
      Me.Key = key
    End Sub

    Public ReadOnly Property Key As String

    Public ReadOnly Property SharedProps As SharedProps
      Get
        Return _sharedProps
      End Get
    End Property

    Public ReadOnly Property InstanceProps As InstanceProps
      Get
        Return _instanceProps
      End Get
    End Property
  End Class

  Public Class ButtonTool
    Inherits ToolBase

    Public Sub New(ByVal key As String)
      MyBase.New(key)
    End Sub
  End Class

  ''' <summary>
  ''' Settings of a tool wherever it appears.
  ''' </summary>
  Public Class SharedProps
    Private ReadOnly _appearancesLarge As New AppearancesHolder
    Private ReadOnly _appearancesSmall As New AppearancesHolder

    Public Property Caption As String
    Public Property Enabled As Boolean = True
    Public Property Visible As Boolean = True

    Public ReadOnly Property AppearancesLarge As AppearancesHolder
      Get
        Return _appearancesLarge
      End Get
    End Property

    Public ReadOnly Property AppearancesSmall As AppearancesHolder
      Get
        Return _appearancesSmall
      End Get
    End Property
  End Class

  ''' <summary>
  ''' Holds the Appearance (and so the image) of one tool size.
  ''' </summary>
  Public Class AppearancesHolder
    Private ReadOnly _appearance As New Appearance

    Public ReadOnly Property Appearance As Appearance
      Get
        Return _appearance
      End Get
    End Property
  End Class

  ''' <summary>
  ''' Settings of a tool in one place. This stand-in does not copy tools into groups (see
  ''' ToolsCollection.AddTool), so a tool has one set of these.
  ''' </summary>
  Public Class InstanceProps
    Public Property PreferredSizeOnRibbon As RibbonToolSize = RibbonToolSize.Default
  End Class

  ''' <summary>
  ''' The manager's tools in the order added; Item takes an index or a key.
  ''' </summary>
  Public Class RootToolsCollection
    Inherits KeyedItems(Of ToolBase)

    Public Sub New()
      MyBase.New(Function(t) t.Key)
    End Sub

    ''' <summary>
    ''' Throws ArgumentException when a tool with the same key is already there.
    ''' </summary>
    Public Sub Add(ByVal tool As ToolBase)
      If items.Exists(Function(t) String.Equals(t.Key, tool.Key, StringComparison.OrdinalIgnoreCase)) Then
        Throw New ArgumentException("Key already exists: " & tool.Key, NameOf(tool))
      End If
      items.Add(tool)
    End Sub
  End Class

  ''' <summary>
  ''' A group's tools in the order added.
  ''' </summary>
  Public Class ToolsCollection
    Inherits KeyedItems(Of ToolBase)
    Private ReadOnly _group As RibbonGroup

    Friend Sub New(ByVal group As RibbonGroup)
      MyBase.New(Function(t) t.Key)
      _group = group
    End Sub

    ''' <summary>
    ''' Adds the manager's tool with this key: the group must already be on a tab of a manager's
    ''' ribbon and the tool in that manager's Tools, else this throws. The group holds the
    ''' manager's tool object itself, not a copy.
    ''' </summary>
    Public Function AddTool(ByVal key As String) As ToolBase
      If _group.Tab Is Nothing OrElse _group.Tab.Manager Is Nothing Then
        Throw New InvalidOperationException("The group is not on a ribbon tab of a toolbars manager.")
      End If
      Dim tool As ToolBase = _group.Tab.Manager.Tools(key)
      items.Add(tool)
      Return tool
    End Function
  End Class
#End Region

  ''' <summary>
  ''' The items of a keyed collection in the order added; Item takes an index or a key, keys
  ''' matched ignoring case.
  ''' </summary>
  Public MustInherit Class KeyedItems(Of T)
    Protected ReadOnly items As New List(Of T)
    Private ReadOnly _keyOf As Func(Of T, String)

    Protected Sub New(ByVal keyOf As Func(Of T, String))
      _keyOf = keyOf
    End Sub

    Public ReadOnly Property Count As Integer
      Get
        Return items.Count
      End Get
    End Property

    Default Public ReadOnly Property Item(ByVal index As Integer) As T
      Get
        Return items(index)
      End Get
    End Property

    ''' <summary>
    ''' Throws ArgumentException for an unknown key.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal key As String) As T
      Get
        Dim index As Integer = items.FindIndex(Function(i) String.Equals(_keyOf(i), key, StringComparison.OrdinalIgnoreCase))
        If index < 0 Then Throw New ArgumentException("Key not found: " & key, NameOf(key))
        Return items(index)
      End Get
    End Property
  End Class

End Namespace
