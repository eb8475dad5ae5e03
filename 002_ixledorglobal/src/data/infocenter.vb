' Represents one message in a user's info center, with shared routines that write messages to
' tbl_sys_infocenter and mark them read or shown. Each routine opens its own Database_Mssql from
' the connection string it receives. Sending builds new records flagged isNew and saves them. The
' two status routines load an existing row by id, accept that loaded state, change a flag and save
' back using the same id condition.
Imports ixledor.database

Namespace data
Public Class infocenter
	Inherits cls_functions

	'Local variables
	Private _id As Guid
	Private _id_user As Guid
	''' <summary>
	''' Stamped with the local time when the object is constructed, so the sending routine never
	''' sets the creation time itself.
	''' </summary>
	Private _created_datetime As Date = DateTime.Now
	Private _creator As String
	Private _read As Boolean
	Private _read_datetime As Date?
	Private _shown As Boolean
	Private _message As String

	Public Property id As Guid
		Get
			Return Me._id
		End Get
		Set(value As Guid)
			MyBase.prs_Property_Changed(Me._id, value, "id")
		End Set
	End Property

	Public Property id_user As Guid
		Get
			Return Me._id_user
		End Get
		Set(value As Guid)
			MyBase.prs_Property_Changed(Me._id_user, value, "id_user")
		End Set
	End Property

	Public Property created_datetime As Date
		Get
			Return Me._created_datetime
		End Get
		Set(value As Date)
			MyBase.prs_Property_Changed(Me._created_datetime, value, "created_datetime")
		End Set
	End Property

	Public Property creator As String
		Get
			Return Me._creator
		End Get
		Set(value As String)
			MyBase.prs_Property_Changed(Me._creator, value, "creator")
		End Set
	End Property

	Public Property read As Boolean
		Get
			Return Me._read
		End Get
		Set(value As Boolean)
			MyBase.prs_Property_Changed(Me._read, value, "read")
		End Set
	End Property

	Public Property read_datetime As Date?
		Get
			Return Me._read_datetime
		End Get
		Set(value As Date?)
			MyBase.prs_Property_Changed(Me._read_datetime, value, "read_datetime")
		End Set
	End Property

	Public Property shown As Boolean
		Get
			Return Me._shown
		End Get
		Set(value As Boolean)
			MyBase.prs_Property_Changed(Me._shown, value, "shown")
		End Set
	End Property

	Public Property message As String
		Get
			Return Me._message
		End Get
		Set(value As String)
			MyBase.prs_Property_Changed(Me._message, value, "message")
		End Set
	End Property

	''' <summary>
	''' An id_user of Guid.Empty sends a copy to every user returned by
	''' timetracking.Infocenter_User.pusf_fill_list. Any other id sends one message to that user
	''' only.
	''' </summary>
	Public Shared Sub puss_send_message_to_infocenter(ByVal id_user As Guid, ByVal message As String, ByVal creator As String, ByVal conn_str As String)

		Try
			Dim db As New Database_Mssql(conn_str, Guid.Empty)

			If id_user = Guid.Empty Then
				Dim list As New List(Of timetracking.Infocenter_User)
				list = timetracking.Infocenter_User.pusf_fill_list()
				' Each listed user gets a separate row with its own new Guid. Three listed users
				' give three saves with three different ids but the same message and creator.
				For Each item In list
					Dim infocenter_x As New infocenter
					infocenter_x.id = Guid.NewGuid
					infocenter_x.id_user = item.Id_user
					infocenter_x.message = message
					infocenter_x.creator = creator
					infocenter_x.isNew = True
					db.pus_save_class(infocenter_x, "tbl_sys_infocenter")
				Next
			Else
				Dim infocenter_x As New infocenter
				infocenter_x.id = Guid.NewGuid
				infocenter_x.id_user = id_user
				infocenter_x.message = message
				infocenter_x.creator = creator
				infocenter_x.isNew = True
				db.pus_save_class(infocenter_x, "tbl_sys_infocenter")
			End If

		Catch ex As Exception

			Throw ex

		Finally
		End Try

	End Sub

	''' <summary>
	''' Loads the row with the matching id, sets read and the read time to now, and saves it back
	''' filtered by the same id.
	''' </summary>
	Public Shared Sub puss_set_read(ByVal id As Guid, ByVal conn_str As String)

		Try
			Dim db As New Database_Mssql(conn_str, Guid.Empty)

			Dim whereclause As New List(Of ixledor.database.cls_item_value)
			whereclause.Add(New cls_item_value With {.item = "id", .value = id})

			Dim infocenter_x As New infocenter
			db.pus_fill_class(Of infocenter)(infocenter_x,
			 "tbl_sys_infocenter",
			 , whereclause)
			' Runs between the load and the edits, so the loaded row is the accepted baseline and
			' only read and read_datetime are set on top of it.
			infocenter_x.pus_AcceptChanges()

			' Comparing a Guid with Nothing tests against Guid.Empty, so the flags are set only
			' when the load produced a non-empty id. The save runs either way.
			If infocenter_x.id <> Nothing Then
				infocenter_x.read = True
				infocenter_x.read_datetime = DateTime.Now
			End If
			db.pus_save_class(infocenter_x, "tbl_sys_infocenter",, whereclause)

		Catch ex As Exception

			Throw ex

		Finally
		End Try

	End Sub

	''' <summary>
	''' Same load, accept and save sequence as puss_set_read, but it sets only shown and records no
	''' time.
	''' </summary>
	Public Shared Sub puss_set_shown(ByVal id As Guid, ByVal conn_str As String)

		Try
			Dim db As New Database_Mssql(conn_str, Guid.Empty)

			Dim whereclause As New List(Of ixledor.database.cls_item_value)
			whereclause.Add(New cls_item_value With {.item = "id", .value = id})

			Dim infocenter_x As New infocenter
			db.pus_fill_class(Of infocenter)(infocenter_x,
			 "tbl_sys_infocenter",
			 , whereclause)
			infocenter_x.pus_AcceptChanges()

			If infocenter_x.id <> Nothing Then
				infocenter_x.shown = True
			End If
			db.pus_save_class(infocenter_x, "tbl_sys_infocenter",, whereclause)

		Catch ex As Exception

			Throw ex

		Finally
		End Try

	End Sub
End Class
End Namespace
