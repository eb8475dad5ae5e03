' Holds one info point entry of table tbl_infopoint: a type, name and text, the integers Sequence,
' Timer and ScaleImage, two flags and an optional file as bytes. Every setter hands its field, the
' value and the property name to prs_Property_Changed of cls_functions, so edits follow the same
' path as in the other data classes.
Imports ixledor.database

Namespace data
Public Class InfoPoint
	Inherits cls_functions
	'Local variables
	Public Const table As String = "tbl_infopoint"

	Private _Id As Guid
	Private _Type As String
	Private _Name As String
	Private _Text As String
	Private _Sequence As Integer
	Private _Timer As Integer
	Private _Autosize As Boolean
	Private _ScaleImage As Integer
	Private _Active As Boolean
	''' <summary>
	''' Starts as Nothing. The class applies no size or content check to the bytes it is given.
	''' </summary>
	Private _File As Byte()

	''' <summary>
	''' Gives every new instance a fresh Guid through the Id property rather than the field, so even
	''' this first assignment goes through prs_Property_Changed like any later edit.
	''' </summary>
	Public Sub New()
		Id = Guid.NewGuid
	End Sub

	Public Property Id As Guid
		Get
			Return Me._Id
		End Get
		Set(value As Guid)
			MyBase.prs_Property_Changed(Me._Id, value, "Id")
		End Set
	End Property

	Public Property Type As String
		Get
			Return Me._Type
		End Get
		Set(value As String)
			MyBase.prs_Property_Changed(Me._Type, value, "Type")
		End Set
	End Property

	Public Property Name As String
		Get
			Return Me._Name
		End Get
		Set(value As String)
			MyBase.prs_Property_Changed(Me._Name, value, "Name")
		End Set
	End Property

	Public Property Text As String
		Get
			Return Me._Text
		End Get
		Set(value As String)
			MyBase.prs_Property_Changed(Me._Text, value, "Text")
		End Set
	End Property

	Public Property Sequence As Integer
		Get
			Return Me._Sequence
		End Get
		Set(value As Integer)
			MyBase.prs_Property_Changed(Me._Sequence, value, "Sequence")
		End Set
	End Property

	Public Property Timer As Integer
		Get
			Return Me._Timer
		End Get
		Set(value As Integer)
			MyBase.prs_Property_Changed(Me._Timer, value, "Timer")
		End Set
	End Property

	Public Property Autosize As Boolean
		Get
			Return Me._Autosize
		End Get
		Set(value As Boolean)
			MyBase.prs_Property_Changed(Me._Autosize, value, "Autosize")
		End Set
	End Property

	Public Property ScaleImage As Integer
		Get
			Return Me._ScaleImage
		End Get
		Set(value As Integer)
			MyBase.prs_Property_Changed(Me._ScaleImage, value, "ScaleImage")
		End Set
	End Property

	Public Property Active As Boolean
		Get
			Return Me._Active
		End Get
		Set(value As Boolean)
			MyBase.prs_Property_Changed(Me._Active, value, "Active")
		End Set
	End Property

	Public Property File As Byte()
		Get
			Return Me._File
		End Get
		Set(value As Byte())
			MyBase.prs_Property_Changed(Me._File, value, "File")
		End Set
	End Property

End Class

End Namespace
