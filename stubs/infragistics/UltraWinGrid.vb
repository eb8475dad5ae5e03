' Stand-in for Infragistics WinForms (the commercial library cannot be had here).
' This file holds Infragistics.Win.UltraWinGrid: the grid and combo controls (UltraGrid,
' UltraCombo on UltraGridBase), their layout (bands, columns, override and view settings), the
' layout's XML form (SaveAsXml, LoadFromXml, ApplyPresetFromXml), the enums the project sets, and
' Resources.Customizer. The controls draw nothing; they keep the layout the project's code reads
' and writes, and build band 0's columns from their DataSource.

Imports System.ComponentModel
Imports System.Globalization
Imports System.IO
Imports System.Windows.Forms
Imports System.Xml
Imports System.Xml.Linq

Namespace Infragistics.Win.UltraWinGrid

#Region "Enums"
  Public Enum CellClickAction
    [Default] = 0
    RowSelect = 1
    CellSelect = 2
  End Enum

  Public Enum AllowAddNew
    [Default] = 0
    No = 1
    Yes = 2
  End Enum

  Public Enum FilterUIType
    [Default] = 0
    FilterRow = 1
  End Enum

  Public Enum AllowRowSummaries
    [Default] = 0
    [True] = 1
    [False] = 2
  End Enum

  Public Enum SummaryDisplayAreas
    [Default] = 0
    None = 1
    BottomFixed = 2
  End Enum

  Public Enum RowSelectorHeaderStyle
    [Default] = 0
    ColumnChooserButton = 1
  End Enum

  Public Enum HeaderClickAction
    [Default] = 0
    SortMulti = 1
  End Enum

  Public Enum ViewStyleBand
    [Default] = 0
    Horizontal = 1
    OutlookGroupBy = 2
  End Enum

  Public Enum ExcludeFromColumnChooser
    [Default]
    [True]
    [False]
  End Enum

  ''' <summary>
  ''' Which parts of a layout SaveAsXml and LoadFromXml handle. The project always passes All, and
  ''' this stand-in always handles the whole layout.
  ''' </summary>
  Public Enum PropertyCategories
    All = -1
  End Enum

  Public Enum SelectType
    [Default] = 0
    [Single] = 1
    Extended = 2
  End Enum

  ''' <summary>
  ''' Only AllowEdit is named by the callers; other values come in as integers.
  ''' </summary>
  Public Enum Activation
    AllowEdit = 0
  End Enum

  ''' <summary>
  ''' Only Default is named by the callers; other values come in from the screens that call
  ''' gpf_UltraGrid_Format.
  ''' </summary>
  Public Enum FilterOperatorDefaultValue
    [Default] = 0
  End Enum
#End Region

#Region "Controls"
  ''' <summary>
  ''' The part shared by UltraGrid and UltraCombo: the layout, the data source that band 0's
  ''' columns are built from, and presets read from a layout file.
  ''' </summary>
  Public MustInherit Class UltraGridBase
    Inherits Control

    Private ReadOnly _displayLayout As New UltraGridLayout
    Private _dataSource As Object

    Public ReadOnly Property DisplayLayout As UltraGridLayout
      Get
        Return _displayLayout
      End Get
    End Property

    ''' <summary>
    ''' A DataTable, DataView, DataSet's default list source, BindingSource or other IListSource or
    ''' ITypedList, or an IList of objects. Setting it rebuilds band 0's columns: one per public
    ''' property of the list items (a DataTable's columns), keyed by its name. A column whose key
    ''' was there before keeps its settings.
    ''' </summary>
    Public Property DataSource As Object
      Get
        Return _dataSource
      End Get
      Set(ByVal value As Object)
        _dataSource = value
        _displayLayout.Bands(0).Columns.Rebuild(ItemProperties(value))
      End Set
    End Property

    ''' <summary>
    ''' Applies the layout XML in fileName (the SaveAsXml form) to this grid: the override and view
    ''' settings, and the settings of each listed column that the grid has. With
    ''' clearExistingSettings the override and view settings go back to their defaults first.
    ''' Returns False, changing nothing, when the file does not exist.
    ''' </summary>
    Public Function ApplyPresetFromXml(ByVal fileName As String, ByVal clearExistingSettings As Boolean) As Boolean
      If String.IsNullOrEmpty(fileName) OrElse Not File.Exists(fileName) Then Return False
      Using stream As FileStream = File.OpenRead(fileName)
        Dim root As XElement = LayoutXml.Parse(stream)
        If clearExistingSettings Then _displayLayout.ResetSettings()
        LayoutXml.Apply(_displayLayout, root, False)
      End Using
      Return True
    End Function

    Private Shared Function ItemProperties(ByVal source As Object) As PropertyDescriptorCollection
      If source Is Nothing Then Return PropertyDescriptorCollection.Empty
      Dim listSource As IListSource = TryCast(source, IListSource)
      If listSource IsNot Nothing Then source = listSource.GetList()
      Dim typedList As ITypedList = TryCast(source, ITypedList)
      If typedList IsNot Nothing Then Return typedList.GetItemProperties(Nothing)
      Return TypeDescriptor.GetProperties(ItemType(source))
    End Function

    ''' <summary>
    ''' The element type of a generic list or array, else the type of the first item, else (a
    ''' single object bound as one row) the source's own type.
    ''' </summary>
    Private Shared Function ItemType(ByVal source As Object) As Type
      If TypeOf source Is String Then Return source.GetType()
      For Each implemented As Type In source.GetType().GetInterfaces()
        If implemented.IsGenericType AndAlso implemented.GetGenericTypeDefinition() Is GetType(IEnumerable(Of )) Then
          Return implemented.GetGenericArguments()(0)
        End If
      Next
      Dim list As IList = TryCast(source, IList)
      If list IsNot Nothing Then
        If list.Count > 0 AndAlso list(0) IsNot Nothing Then Return list(0).GetType()
        Return GetType(Object)
      End If
      Return source.GetType()
    End Function
  End Class

  Public Class UltraGrid
    Inherits UltraGridBase
  End Class

  Public Class UltraCombo
    Inherits UltraGridBase

    Public Property [ReadOnly] As Boolean
  End Class
#End Region

#Region "Layout"
  ''' <summary>
  ''' The customizer whose strings the grids use for their captions and messages; one per process.
  ''' </summary>
  Public NotInheritable Class Resources
    Private Shared ReadOnly _customizer As New Infragistics.Shared.ResourceCustomizer

    Private Sub New()
    End Sub

    Public Shared ReadOnly Property Customizer As Infragistics.Shared.ResourceCustomizer
      Get
        Return _customizer
      End Get
    End Property
  End Class

  Public Class UltraGridLayout
    Private ReadOnly _bands As New BandsCollection
    Private _override As New UltraGridOverride

    Public ReadOnly Property Bands As BandsCollection
      Get
        Return _bands
      End Get
    End Property

    Public ReadOnly Property Override As UltraGridOverride
      Get
        Return _override
      End Get
    End Property

    Public Property ViewStyleBand As ViewStyleBand = ViewStyleBand.Default
    Public Property UseFixedHeaders As Boolean

    ''' <summary>
    ''' Writes the whole layout as UTF-8 XML text without an XML declaration or byte order mark.
    ''' The stream is left open.
    ''' </summary>
    Public Sub SaveAsXml(ByVal stream As Stream, ByVal propertyCategories As PropertyCategories)
      Dim settings As New XmlWriterSettings With {
        .OmitXmlDeclaration = True,
        .Encoding = New System.Text.UTF8Encoding(False),
        .Indent = True,
        .CloseOutput = False}
      Using writer As XmlWriter = XmlWriter.Create(stream, settings)
        LayoutXml.Build(Me).WriteTo(writer)
      End Using
    End Sub

    ''' <summary>
    ''' Reads a layout written by SaveAsXml and applies it: the override and view settings, and
    ''' each listed column's settings. A listed column the grid does not have yet is added, so a
    ''' layout also restores on a grid that is bound later. The stream is left open.
    ''' </summary>
    Public Sub LoadFromXml(ByVal stream As Stream, ByVal propertyCategories As PropertyCategories)
      LayoutXml.Apply(Me, LayoutXml.Parse(stream), True)
    End Sub

    Friend Sub ResetSettings()
      _override = New UltraGridOverride
      ViewStyleBand = ViewStyleBand.Default
      UseFixedHeaders = False
    End Sub
  End Class

  ''' <summary>
  ''' The grid's bands. This stand-in has band 0 only; another index throws.
  ''' </summary>
  Public Class BandsCollection
    Private ReadOnly _bands As New List(Of UltraGridBand) From {New UltraGridBand(0)}

    Default Public ReadOnly Property Item(ByVal index As Integer) As UltraGridBand
      Get
        Return _bands(index)
      End Get
    End Property

    Public ReadOnly Property Count As Integer
      Get
        Return _bands.Count
      End Get
    End Property
  End Class

  Public Class UltraGridBand
    Private ReadOnly _columns As New ColumnsCollection
    Private ReadOnly _columnFilters As New ColumnFiltersCollection

    Friend Sub New(ByVal index As Integer)
      Me.Index = index
    End Sub

    Public ReadOnly Property Index As Integer

    Public ReadOnly Property Columns As ColumnsCollection
      Get
        Return _columns
      End Get
    End Property

    Public ReadOnly Property ColumnFilters As ColumnFiltersCollection
      Get
        Return _columnFilters
      End Get
    End Property
  End Class

  ''' <summary>
  ''' A band's columns in data source order. Keys are matched ignoring case.
  ''' </summary>
  Public Class ColumnsCollection
    Private ReadOnly _columns As New List(Of UltraGridColumn)

    ''' <summary>
    ''' Throws ArgumentException when the band has no column with this key.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal key As String) As UltraGridColumn
      Get
        Dim column As UltraGridColumn = Find(key)
        If column Is Nothing Then Throw New ArgumentException("Key not found: " & key, NameOf(key))
        Return column
      End Get
    End Property

    Default Public ReadOnly Property Item(ByVal index As Integer) As UltraGridColumn
      Get
        Return _columns(index)
      End Get
    End Property

    Public ReadOnly Property Count As Integer
      Get
        Return _columns.Count
      End Get
    End Property

    Public Function GetEnumerator() As ColumnEnumerator
      Return New ColumnEnumerator(_columns.ToArray())
    End Function

    Friend Function Find(ByVal key As String) As UltraGridColumn
      If key Is Nothing Then Return Nothing
      Return _columns.Find(Function(c) String.Equals(c.Key, key, StringComparison.OrdinalIgnoreCase))
    End Function

    Friend Function Add(ByVal key As String) As UltraGridColumn
      Dim column As New UltraGridColumn(key, _columns.Count)
      _columns.Add(column)
      Return column
    End Function

    Friend Sub Rebuild(ByVal properties As PropertyDescriptorCollection)
      Dim previous As New List(Of UltraGridColumn)(_columns)
      _columns.Clear()
      For Each descriptor As PropertyDescriptor In properties
        If Not descriptor.IsBrowsable Then Continue For
        Dim column As UltraGridColumn = previous.Find(Function(c) String.Equals(c.Key, descriptor.Name, StringComparison.OrdinalIgnoreCase))
        If column Is Nothing Then column = New UltraGridColumn(descriptor.Name, _columns.Count)
        column.DataType = If(Nullable.GetUnderlyingType(descriptor.PropertyType), descriptor.PropertyType)
        _columns.Add(column)
      Next
    End Sub
  End Class

  ''' <summary>
  ''' Walks a snapshot of a band's columns.
  ''' </summary>
  Public Class ColumnEnumerator
    Private ReadOnly _columns As UltraGridColumn()
    Private _position As Integer = -1

    Friend Sub New(ByVal columns As UltraGridColumn())
      _columns = columns
    End Sub

    Public Function MoveNext() As Boolean
      If _position < _columns.Length Then _position += 1
      Return _position < _columns.Length
    End Function

    Public ReadOnly Property Current As UltraGridColumn
      Get
        Return _columns(_position)
      End Get
    End Property

    Public Sub Reset()
      _position = -1
    End Sub
  End Class

  ''' <summary>
  ''' No filter conditions are kept by this stand-in (no caller sets one), so clearing them leaves
  ''' nothing behind.
  ''' </summary>
  Public Class ColumnFiltersCollection
    Public Sub ClearAllFilters()
    End Sub
  End Class

  Public Class UltraGridColumn
    Private ReadOnly _header As ColumnHeader
    Private ReadOnly _cellAppearance As New Appearance

    Friend Sub New(ByVal key As String, ByVal position As Integer)
      Me.Key = key
      _header = New ColumnHeader(Me) With {.VisiblePosition = position}
    End Sub

    Public ReadOnly Property Key As String

    Public ReadOnly Property Header As ColumnHeader
      Get
        Return _header
      End Get
    End Property

    Public ReadOnly Property CellAppearance As Appearance
      Get
        Return _cellAppearance
      End Get
    End Property

    ''' <summary>
    ''' The source column's type (for a Nullable property, its underlying type); Nothing for a
    ''' column that only a loaded layout named and whose type it did not give.
    ''' </summary>
    Public Property DataType As Type
    Public Property Hidden As Boolean
    Public Property ExcludeFromColumnChooser As ExcludeFromColumnChooser = ExcludeFromColumnChooser.Default
    Public Property Format As String
    Public Property CellActivation As Activation = Activation.AllowEdit
    Public Property FilterOperatorDefaultValue As FilterOperatorDefaultValue = FilterOperatorDefaultValue.Default
    Public Property Width As Integer = 100
  End Class

  Public Class ColumnHeader
    Private ReadOnly _column As UltraGridColumn
    Private _caption As String

    Friend Sub New(ByVal column As UltraGridColumn)
      _column = column
    End Sub

    ''' <summary>
    ''' The column's key until a caption is set; setting Nothing goes back to the key.
    ''' </summary>
    Public Property Caption As String
      Get
        If _caption Is Nothing Then Return _column.Key
        Return _caption
      End Get
      Set(ByVal value As String)
        _caption = value
      End Set
    End Property

    Public Property VisiblePosition As Integer
  End Class

  Public Class UltraGridOverride
    Private ReadOnly _filterRowAppearance As New Appearance
    Private ReadOnly _activeRowAppearance As New Appearance
    Private ReadOnly _headerAppearance As New Appearance

    Public Property CellClickAction As CellClickAction = CellClickAction.Default
    Public Property AllowAddNew As AllowAddNew = AllowAddNew.Default
    Public Property AllowDelete As DefaultableBoolean = DefaultableBoolean.Default
    Public Property FilterRowPrompt As String
    Public Property FilterRowSpacingAfter As Integer
    Public Property FilterUIType As FilterUIType = FilterUIType.Default
    Public Property AllowRowSummaries As AllowRowSummaries = AllowRowSummaries.Default
    Public Property SummaryDisplayArea As SummaryDisplayAreas = SummaryDisplayAreas.Default
    Public Property RowSelectorHeaderStyle As RowSelectorHeaderStyle = RowSelectorHeaderStyle.Default
    Public Property RowSelectors As DefaultableBoolean = DefaultableBoolean.Default
    Public Property HeaderClickAction As HeaderClickAction = HeaderClickAction.Default
    Public Property SelectTypeRow As SelectType = SelectType.Default
    Public Property FilterOperatorDefaultValue As FilterOperatorDefaultValue = FilterOperatorDefaultValue.Default

    Public ReadOnly Property FilterRowAppearance As Appearance
      Get
        Return _filterRowAppearance
      End Get
    End Property

    Public ReadOnly Property ActiveRowAppearance As Appearance
      Get
        Return _activeRowAppearance
      End Get
    End Property

    Public ReadOnly Property HeaderAppearance As Appearance
      Get
        Return _headerAppearance
      End Get
    End Property
  End Class
#End Region

#Region "Layout XML"
  ''' <summary>
  ''' The layout's XML form, shared by SaveAsXml, LoadFromXml and ApplyPresetFromXml:
  ''' &lt;UltraGridLayout ViewStyleBand UseFixedHeaders&gt;
  '''   &lt;Override CellClickAction ... FilterOperatorDefaultValue&gt; with FilterRowAppearance,
  '''     ActiveRowAppearance and HeaderAppearance children (BackColor, ForeColor, TextHAlign)
  '''   &lt;Band Index&gt; with one &lt;Column Key Caption Hidden ExcludeFromColumnChooser Width
  '''     VisiblePosition Format CellActivation FilterOperatorDefaultValue DataType&gt; per column,
  '''     each with a CellAppearance child.
  ''' Enums are written by name (or number when unnamed), colors as HTML color text ("" for none).
  ''' An attribute or element left out when reading leaves that setting as it is.
  ''' </summary>
  Friend NotInheritable Class LayoutXml
    Private Sub New()
    End Sub

    Public Shared Function Parse(ByVal stream As Stream) As XElement
      Dim root As XElement = XDocument.Load(stream).Root
      If root.Name.LocalName <> "UltraGridLayout" Then Throw New FormatException("Not a grid layout: " & root.Name.LocalName)
      Return root
    End Function

    Public Shared Function Build(ByVal layout As UltraGridLayout) As XElement
      Dim root As New XElement("UltraGridLayout",
        New XAttribute("ViewStyleBand", layout.ViewStyleBand),
        New XAttribute("UseFixedHeaders", layout.UseFixedHeaders),
        BuildOverride(layout.Override))
      For i As Integer = 0 To layout.Bands.Count - 1
        Dim band As UltraGridBand = layout.Bands(i)
        Dim bandElement As New XElement("Band", New XAttribute("Index", band.Index))
        For c As Integer = 0 To band.Columns.Count - 1
          bandElement.Add(BuildColumn(band.Columns(c)))
        Next
        root.Add(bandElement)
      Next
      Return root
    End Function

    Public Shared Sub Apply(ByVal layout As UltraGridLayout, ByVal root As XElement, ByVal addMissingColumns As Boolean)
      layout.ViewStyleBand = ReadEnum(root, "ViewStyleBand", layout.ViewStyleBand)
      layout.UseFixedHeaders = ReadBoolean(root, "UseFixedHeaders", layout.UseFixedHeaders)
      Dim overrideElement As XElement = root.Element("Override")
      If overrideElement IsNot Nothing Then ApplyOverride(layout.Override, overrideElement)
      For Each bandElement As XElement In root.Elements("Band")
        Dim index As Integer = ReadInteger(bandElement, "Index", 0)
        If index < 0 OrElse index >= layout.Bands.Count Then Continue For
        Dim columns As ColumnsCollection = layout.Bands(index).Columns
        For Each columnElement As XElement In bandElement.Elements("Column")
          Dim key As String = CStr(columnElement.Attribute("Key"))
          If key Is Nothing Then Continue For
          Dim column As UltraGridColumn = columns.Find(key)
          If column Is Nothing Then
            If Not addMissingColumns Then Continue For
            column = columns.Add(key)
            Dim typeName As String = CStr(columnElement.Attribute("DataType"))
            If typeName IsNot Nothing Then column.DataType = Type.GetType(typeName, False)
          End If
          ApplyColumn(column, columnElement)
        Next
      Next
    End Sub

    Private Shared Function BuildOverride(ByVal settings As UltraGridOverride) As XElement
      Dim element As New XElement("Override",
        New XAttribute("CellClickAction", settings.CellClickAction),
        New XAttribute("AllowAddNew", settings.AllowAddNew),
        New XAttribute("AllowDelete", settings.AllowDelete),
        New XAttribute("FilterRowSpacingAfter", settings.FilterRowSpacingAfter),
        New XAttribute("FilterUIType", settings.FilterUIType),
        New XAttribute("AllowRowSummaries", settings.AllowRowSummaries),
        New XAttribute("SummaryDisplayArea", settings.SummaryDisplayArea),
        New XAttribute("RowSelectorHeaderStyle", settings.RowSelectorHeaderStyle),
        New XAttribute("RowSelectors", settings.RowSelectors),
        New XAttribute("HeaderClickAction", settings.HeaderClickAction),
        New XAttribute("SelectTypeRow", settings.SelectTypeRow),
        New XAttribute("FilterOperatorDefaultValue", settings.FilterOperatorDefaultValue),
        BuildAppearance("FilterRowAppearance", settings.FilterRowAppearance),
        BuildAppearance("ActiveRowAppearance", settings.ActiveRowAppearance),
        BuildAppearance("HeaderAppearance", settings.HeaderAppearance))
      If settings.FilterRowPrompt IsNot Nothing Then element.Add(New XAttribute("FilterRowPrompt", settings.FilterRowPrompt))
      Return element
    End Function

    Private Shared Sub ApplyOverride(ByVal settings As UltraGridOverride, ByVal element As XElement)
      settings.CellClickAction = ReadEnum(element, "CellClickAction", settings.CellClickAction)
      settings.AllowAddNew = ReadEnum(element, "AllowAddNew", settings.AllowAddNew)
      settings.AllowDelete = ReadEnum(element, "AllowDelete", settings.AllowDelete)
      settings.FilterRowPrompt = ReadString(element, "FilterRowPrompt", settings.FilterRowPrompt)
      settings.FilterRowSpacingAfter = ReadInteger(element, "FilterRowSpacingAfter", settings.FilterRowSpacingAfter)
      settings.FilterUIType = ReadEnum(element, "FilterUIType", settings.FilterUIType)
      settings.AllowRowSummaries = ReadEnum(element, "AllowRowSummaries", settings.AllowRowSummaries)
      settings.SummaryDisplayArea = ReadEnum(element, "SummaryDisplayArea", settings.SummaryDisplayArea)
      settings.RowSelectorHeaderStyle = ReadEnum(element, "RowSelectorHeaderStyle", settings.RowSelectorHeaderStyle)
      settings.RowSelectors = ReadEnum(element, "RowSelectors", settings.RowSelectors)
      settings.HeaderClickAction = ReadEnum(element, "HeaderClickAction", settings.HeaderClickAction)
      settings.SelectTypeRow = ReadEnum(element, "SelectTypeRow", settings.SelectTypeRow)
      settings.FilterOperatorDefaultValue = ReadEnum(element, "FilterOperatorDefaultValue", settings.FilterOperatorDefaultValue)
      ApplyAppearance(settings.FilterRowAppearance, element.Element("FilterRowAppearance"))
      ApplyAppearance(settings.ActiveRowAppearance, element.Element("ActiveRowAppearance"))
      ApplyAppearance(settings.HeaderAppearance, element.Element("HeaderAppearance"))
    End Sub

    Private Shared Function BuildColumn(ByVal column As UltraGridColumn) As XElement
      Dim element As New XElement("Column",
        New XAttribute("Key", column.Key),
        New XAttribute("Caption", column.Header.Caption),
        New XAttribute("Hidden", column.Hidden),
        New XAttribute("ExcludeFromColumnChooser", column.ExcludeFromColumnChooser),
        New XAttribute("Width", column.Width),
        New XAttribute("VisiblePosition", column.Header.VisiblePosition),
        New XAttribute("CellActivation", column.CellActivation),
        New XAttribute("FilterOperatorDefaultValue", column.FilterOperatorDefaultValue),
        BuildAppearance("CellAppearance", column.CellAppearance))
      If column.Format IsNot Nothing Then element.Add(New XAttribute("Format", column.Format))
      If column.DataType IsNot Nothing Then element.Add(New XAttribute("DataType", column.DataType.FullName))
      Return element
    End Function

    Private Shared Sub ApplyColumn(ByVal column As UltraGridColumn, ByVal element As XElement)
      column.Header.Caption = ReadString(element, "Caption", column.Header.Caption)
      column.Hidden = ReadBoolean(element, "Hidden", column.Hidden)
      column.ExcludeFromColumnChooser = ReadEnum(element, "ExcludeFromColumnChooser", column.ExcludeFromColumnChooser)
      column.Width = ReadInteger(element, "Width", column.Width)
      column.Header.VisiblePosition = ReadInteger(element, "VisiblePosition", column.Header.VisiblePosition)
      column.Format = ReadString(element, "Format", column.Format)
      column.CellActivation = ReadEnum(element, "CellActivation", column.CellActivation)
      column.FilterOperatorDefaultValue = ReadEnum(element, "FilterOperatorDefaultValue", column.FilterOperatorDefaultValue)
      ApplyAppearance(column.CellAppearance, element.Element("CellAppearance"))
    End Sub

    Private Shared Function BuildAppearance(ByVal name As String, ByVal appearance As Appearance) As XElement
      Return New XElement(name,
        New XAttribute("BackColor", System.Drawing.ColorTranslator.ToHtml(appearance.BackColor)),
        New XAttribute("ForeColor", System.Drawing.ColorTranslator.ToHtml(appearance.ForeColor)),
        New XAttribute("TextHAlign", appearance.TextHAlign))
    End Function

    Private Shared Sub ApplyAppearance(ByVal appearance As Appearance, ByVal element As XElement)
      If element Is Nothing Then Return
      appearance.BackColor = ReadColor(element, "BackColor", appearance.BackColor)
      appearance.ForeColor = ReadColor(element, "ForeColor", appearance.ForeColor)
      appearance.TextHAlign = ReadEnum(element, "TextHAlign", appearance.TextHAlign)
    End Sub

    Private Shared Function ReadString(ByVal element As XElement, ByVal name As String, ByVal current As String) As String
      Dim attribute As XAttribute = element.Attribute(name)
      If attribute Is Nothing Then Return current
      Return attribute.Value
    End Function

    Private Shared Function ReadBoolean(ByVal element As XElement, ByVal name As String, ByVal current As Boolean) As Boolean
      Dim attribute As XAttribute = element.Attribute(name)
      If attribute Is Nothing Then Return current
      Return Boolean.Parse(attribute.Value)
    End Function

    Private Shared Function ReadInteger(ByVal element As XElement, ByVal name As String, ByVal current As Integer) As Integer
      Dim attribute As XAttribute = element.Attribute(name)
      If attribute Is Nothing Then Return current
      Return Integer.Parse(attribute.Value, CultureInfo.InvariantCulture)
    End Function

    Private Shared Function ReadEnum(Of T As Structure)(ByVal element As XElement, ByVal name As String, ByVal current As T) As T
      Dim attribute As XAttribute = element.Attribute(name)
      If attribute Is Nothing Then Return current
      Return DirectCast([Enum].Parse(GetType(T), attribute.Value), T)
    End Function

    Private Shared Function ReadColor(ByVal element As XElement, ByVal name As String, ByVal current As System.Drawing.Color) As System.Drawing.Color
      Dim attribute As XAttribute = element.Attribute(name)
      If attribute Is Nothing Then Return current
      If attribute.Value = "" Then Return System.Drawing.Color.Empty
      Return System.Drawing.ColorTranslator.FromHtml(attribute.Value)
    End Function
  End Class
#End Region

End Namespace
