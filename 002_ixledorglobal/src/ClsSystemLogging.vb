' Records property-level changes of database-backed objects as rows in tblSysLogging. LogChanges
' builds a blank instance of the edited object's runtime type, loads the stored row with the given
' Id into it, and compares every public property of the two. Each differing property yields one
' ClsSystemLogging, whose constructor adds a new Id, the current time and the logged-in user name
' and saves itself at once. Creating that object is therefore the whole logging step. Differences
' show up only while the table still holds the values from before the edit.
Imports ixledor.global.variables
Imports ixledor.database
Imports System.Reflection
Public Class SystemLogging(Of T As {cls_functions, New})
    Inherits cls_functions

    ''' <param name="ClsNew">
    ''' Wird in der aktuellen Form erstellt und geändert!
    ''' </param>
    ''' <param name="_Id">
    ''' Id der Klasse welche geändert wurde!
    ''' </param>
    Public Sub LogChanges(ClsNew As T, _Id As Object)
        Try
            Dim objType As Type = ClsNew.GetType
            ' This uses the runtime type rather than T, and that type needs a public parameterless
            ' constructor or Invoke fails on Nothing.
            Dim ClsOld As T = objType.GetConstructor(Type.EmptyTypes).Invoke(New Object() {})

            'laod old class from db
            Dim LoadClassId As List(Of cls_item_value) = New List(Of cls_item_value)
            LoadClassId.Add(New cls_item_value With {.item = "Id", .value = _Id})
            ' Fills the blank instance from ClsNew's own table by its Id column, which gives the
            ' stored state to compare against.
            variables.cls_database_global.LoadClass(ClsOld, ClsNew.dataTable, LoadClassId, Nothing, Nothing, Nothing, False)

            'check dif and save change
            ' The receipt number and position are read once before the loop, so every row carries
            ' them.
            Dim receipt_number As String = Nothing
            Dim pos As String = Nothing
            For Each Property_ As PropertyInfo In ClsNew.GetType.GetProperties
                If Property_.Name = "receipt_number" Then receipt_number = Property_.GetValue(ClsNew)
                If Property_.Name = "pos" Then pos = Property_.GetValue(ClsNew)
            Next
            For Each Property_ As PropertyInfo In ClsNew.GetType.GetProperties

                ' OldVal holds the edited value and NewVal the stored one, and OldVal goes to the
                ' constructor's ValueNew parameter. For example, stored A and edited B are saved
                ' as NewValue B and OldValue A.
                Dim OldVal As Object = Property_.GetValue(ClsNew)
                Dim NewVal As Object = Property_.GetValue(ClsOld)

                ' This is a late-bound Object comparison, so values of types without a comparison
                ' operator throw, and the Catch passes that on.
                If OldVal <> NewVal Then
                    'change detected
                    Dim NewClassChanged As New ClsSystemLogging(Property_.Name, OldVal, NewVal, objType.Name, ClsNew.dataTable, _Id, receipt_number, pos)
                End If
            Next

        Catch ex As Exception
            Throw ex
        End Try

    End Sub

End Class

Public Class ClsSystemLogging
    Inherits cls_functions

    Public Sub New(ValueProperty As String, ValueNew As Object, ValueOld As Object, ValueClass As String, ValueForm As String, ValueChangedId As Guid, Optional ValueReceipt As String = Nothing, Optional ValuePosition As String = Nothing)
        With Me
            ' Every entry is marked new and gets its own fresh Id, so each call produces a
            ' distinct log record.
            .isNew = True
            .Id = Guid.NewGuid
            .Property = ValueProperty
            .OldValue = ValueOld
            .NewValue = ValueNew
            .DateTime = Now
            ' The editor is taken from the global credentials at the moment of logging, and the
            ' timestamp is local time.
            .Editor = system_config.pcls_credentials.user_name
            .Class = ValueClass
            .Form = ValueForm
            .ChangedId = ValueChangedId
            .Receipt = ValueReceipt
            .Position = ValuePosition

            ' All values are set before this call so the saved row contains them, and no key
            ' criteria are passed.
            cls_database_global.SaveClass(Me, "tblSysLogging", Nothing, Nothing, False, False)
        End With
    End Sub
    Private _Id As Guid
    Property Id As Guid
        Get
            Return _Id
        End Get
        Set(value As Guid)
            _Id = value
        End Set
    End Property

    Private _Property As String
    ''' <summary>
    ''' The brackets let keywords such as Property and Class serve as property names.
    ''' </summary>
    Property [Property]() As String
        Get
            Return _Property
        End Get
        Set(ByVal value As String)
            _Property = value
        End Set
    End Property

    Private _OldValue As Object
    Property OldValue As Object
        Get
            Return _OldValue
        End Get
        Set(ByVal value As Object)
            _OldValue = value
        End Set
    End Property

    Private _NewValue As Object
    Property NewValue As Object
        Get
            Return _NewValue
        End Get
        Set(ByVal value As Object)
            _NewValue = value
        End Set
    End Property

    Private _DateTime As DateTime
    Property [DateTime]() As DateTime
        Get
            Return _DateTime
        End Get
        Set(ByVal value As DateTime)
            _DateTime = value
        End Set
    End Property

    Private _Editor As String
    Property Editor As String
        Get
            Return _Editor
        End Get
        Set(ByVal value As String)
            _Editor = value
        End Set
    End Property

    Private _Class As String
    Property [Class]() As String
        Get
            Return _Class
        End Get
        Set(ByVal value As String)
            _Class = value
        End Set
    End Property

    Private _Form As String
    Property Form As String
        Get
            Return _Form
        End Get
        Set(ByVal value As String)
            _Form = value
        End Set
    End Property

    Private _ChangedId As Guid
    Property ChangedId As Guid
        Get
            Return _ChangedId
        End Get
        Set(ByVal value As Guid)
            _ChangedId = value
        End Set
    End Property

    Private _Receipt As String
    Property Receipt As String
        Get
            Return _Receipt
        End Get
        Set(ByVal value As String)
            _Receipt = value
        End Set
    End Property

    Private _Position As String
    Property Position As String
        Get
            Return _Position
        End Get
        Set(ByVal value As String)
            _Position = value
        End Set
    End Property

End Class
