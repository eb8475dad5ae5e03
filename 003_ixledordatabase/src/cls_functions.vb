Imports System.ComponentModel
Imports System.Runtime.CompilerServices

''' <summary>
''' Base of every data class: change tracking for the setters and WinForms binding, and the state
''' flags that the data layer reads and sets. Its own members are never mapped to columns.
''' </summary>
<Serializable>
Public Class cls_functions
    Implements INotifyPropertyChanged

    <NonSerialized>
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ' Fields, not properties: SystemLogging.LogChanges compares every property of a record with
    ' the stored row, and binding lists and grids show properties as columns.
    Public isNew As Boolean = True
    Public isChanged As Boolean
    Public isSaved As Boolean
    ''' <summary>
    ''' Name of the property that the latest setter call reported.
    ''' </summary>
    Public CurrentPropertyname As String
    ''' <summary>
    ''' Table the object was last filled from.
    ''' </summary>
    Public dataTable As String
    ''' <summary>
    ''' True while a stored row's values are set, so setters that derive values leave them as stored.
    ''' </summary>
    Public isLoading As Boolean

    ''' <summary>
    ''' On a real change the field takes the value, the object counts as changed and PropertyChanged
    ''' is raised. Names given as "set_X" (from GetCurrentMethod) are reported as X.
    ''' </summary>
    Public Sub prs_Property_Changed(Of T)(ByRef field As T, value As T, <CallerMemberName> Optional name As String = Nothing)
        If name IsNot Nothing AndAlso name.StartsWith("set_") Then name = name.Substring(4)
        If Not Equals(field, value) Then
            field = value
            isChanged = True
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(name))
        End If
        CurrentPropertyname = name
    End Sub

    Public Overridable Sub pus_AcceptChanges()
        isChanged = False
        isNew = False
        isSaved = True
    End Sub

    Public Overridable Function puf_getChangestate() As Boolean
        Return isNew OrElse isChanged
    End Function

    ''' <summary>
    ''' Sets every mapped property back to its type's default, except the names in keep, and marks
    ''' the object as new and unchanged.
    ''' </summary>
    Public Sub Clear(keep As List(Of String))
        For Each prop In Database_Mssql.puf_get_properties(Me.GetType, Nothing)
            If keep IsNot Nothing AndAlso keep.Exists(Function(k) String.Equals(k, prop.Name, StringComparison.OrdinalIgnoreCase)) Then Continue For
            prop.SetValue(Me, If(prop.PropertyType.IsValueType, Activator.CreateInstance(prop.PropertyType), Nothing))
        Next
        isNew = True
        isChanged = False
        isSaved = False
    End Sub

    ''' <summary>
    ''' The plain text of an RTF document; a text that is not RTF is returned as it is.
    ''' </summary>
    Public Function prf_ConvertRtfToText(rtf As String) As String
        If String.IsNullOrEmpty(rtf) OrElse Not rtf.TrimStart.StartsWith("{\rtf") Then Return rtf
        Using box As New System.Windows.Forms.RichTextBox
            box.Rtf = rtf
            Return box.Text
        End Using
    End Function
End Class
