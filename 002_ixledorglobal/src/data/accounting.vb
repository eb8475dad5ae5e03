' Holds three in-memory accounting records, all nested in the accounting class: cost units,
' dunning letters with the recipient's address and texts, and dunning document types with texts
' and report settings. Each property setter passes its backing field, the new value and the
' property name to prs_Property_Changed from cls_functions. Apart from the rich text setters of
' the document type, no setter assigns a field directly. For the document type, writing a rich
' text version also rewrites its plain text field, so the order in which the two are set decides
' which text survives.
Imports ixledor.database

Namespace data
Public Class accounting
	''' <summary>
	''' Cost unit belonging to one client, identified by id and id_client. Only the two shorter text
	''' fields pass through functions.pusf_value before they are stored.
	''' </summary>
	Public Class cls_cost_unit
		Inherits cls_functions

		Private _id As Guid
		Private _id_client As Guid
		Private _cost_unit As String
		Private _cost_unit_description As String
		Private _cost_unit_long_description As String

		Public Property id As Guid
			Get
				Return Me._id
			End Get
			Set(value As Guid)
				MyBase.prs_Property_Changed(Me._id, value, "id")
			End Set
		End Property

		Public Property id_client As Guid
			Get
				Return Me._id_client
			End Get
			Set(value As Guid)
				MyBase.prs_Property_Changed(Me._id_client, value, "id_client")
			End Set
		End Property

		Public Property cost_unit As String
			Get
				Return Me._cost_unit
			End Get
			Set(value As String)
				' The input goes to functions.pusf_value with 8, False and the property name. The
				' result of that call, not the raw value, is what reaches the change helper.
				MyBase.prs_Property_Changed(Me._cost_unit, functions.pusf_value(value, 8, False, "cost_unit"), "cost_unit")
			End Set
		End Property

		Public Property cost_unit_description As String
			Get
				Return Me._cost_unit_description
			End Get
			Set(value As String)
				' Same treatment as cost_unit but with 100 as the second argument, so the two
				' fields are processed with different settings.
				MyBase.prs_Property_Changed(Me._cost_unit_description, functions.pusf_value(value, 100, False, "cost_unit_description"), "cost_unit_description")
			End Set
		End Property

		Public Property cost_unit_long_description As String
			Get
				Return Me._cost_unit_long_description
			End Get
			Set(value As String)
				' Unlike the two shorter fields, the long description skips pusf_value and is
				' stored exactly as supplied, including Nothing.
				MyBase.prs_Property_Changed(Me._cost_unit_long_description, value, "cost_unit_long_description")
			End Set
		End Property
	End Class

	''' <summary>
	''' Dunning letter data: links to an address and a client, a copy of the recipient's address
	''' lines, the letter salutation, a document type name and the start and end texts. It has no
	''' derived fields and no logic linking one property to another.
	''' </summary>
	Public Class cls_dunning
		Inherits cls_functions

		Private _id As Guid
		Private _id_address As Guid
		Private _id_client As Guid
		Private _salutation As String
		Private _title As String
		Private _firstname As String
		Private _name As String
		Private _name2 As String
		Private _additional As String
		Private _contact_person As String
		Private _street As String
		Private _postcode As String
		Private _town As String
		Private _post_office_box_postcode As String
		Private _post_office_box As String
		Private _country As String
		Private _letter_salutation As String
		''' <summary>
		''' Nullable, so a letter can carry no date at all, which is distinct from any real date.
		''' </summary>
		Private _payments_considered_until As Date?
		Private _document_type As String
		''' <summary>
		''' Plain text only; unlike cls_dunning_document_type there is no rich text partner here, so
		''' nothing in this class derives this field.
		''' </summary>
		Private _start_text As String
		Private _end_text As String

		Public Property id As Guid
			Get
				Return Me._id
			End Get
			Set(value As Guid)
				MyBase.prs_Property_Changed(Me._id, value, "id")
			End Set
		End Property

		Public Property id_address As Guid
			Get
				Return Me._id_address
			End Get
			Set(value As Guid)
				MyBase.prs_Property_Changed(Me._id_address, value, "id_address")
			End Set
		End Property

		Public Property id_client As Guid
			Get
				Return Me._id_client
			End Get
			Set(value As Guid)
				MyBase.prs_Property_Changed(Me._id_client, value, "id_client")
			End Set
		End Property

		Public Property salutation As String
			Get
				Return Me._salutation
			End Get
			Set(value As String)
				MyBase.prs_Property_Changed(Me._salutation, value, "salutation")
			End Set
		End Property

		Public Property title As String
			Get
				Return Me._title
			End Get
			Set(value As String)
				MyBase.prs_Property_Changed(Me._title, value, "title")
			End Set
		End Property

		Public Property firstname As String
			Get
				Return Me._firstname
			End Get
			Set(value As String)
				MyBase.prs_Property_Changed(Me._firstname, value, "firstname")
			End Set
		End Property

		Public Property name As String
			Get
				Return Me._name
			End Get
			Set(value As String)
				MyBase.prs_Property_Changed(Me._name, value, "name")
			End Set
		End Property

		Public Property name2 As String
			Get
				Return Me._name2
			End Get
			Set(value As String)
				MyBase.prs_Property_Changed(Me._name2, value, "name2")
			End Set
		End Property

		Public Property additional As String
			Get
				Return Me._additional
			End Get
			Set(value As String)
				MyBase.prs_Property_Changed(Me._additional, value, "additional")
			End Set
		End Property

		Public Property contact_person As String
			Get
				Return Me._contact_person
			End Get
			Set(value As String)
				MyBase.prs_Property_Changed(Me._contact_person, value, "contact_person")
			End Set
		End Property

		Public Property street As String
			Get
				Return Me._street
			End Get
			Set(value As String)
				MyBase.prs_Property_Changed(Me._street, value, "street")
			End Set
		End Property

		Public Property postcode As String
			Get
				Return Me._postcode
			End Get
			Set(value As String)
				MyBase.prs_Property_Changed(Me._postcode, value, "postcode")
			End Set
		End Property

		Public Property town As String
			Get
				Return Me._town
			End Get
			Set(value As String)
				MyBase.prs_Property_Changed(Me._town, value, "town")
			End Set
		End Property

		Public Property post_office_box_postcode As String
			Get
				Return Me._post_office_box_postcode
			End Get
			Set(value As String)
				MyBase.prs_Property_Changed(Me._post_office_box_postcode, value, "post_office_box_postcode")
			End Set
		End Property

		Public Property post_office_box As String
			Get
				Return Me._post_office_box
			End Get
			Set(value As String)
				MyBase.prs_Property_Changed(Me._post_office_box, value, "post_office_box")
			End Set
		End Property

		Public Property country As String
			Get
				Return Me._country
			End Get
			Set(value As String)
				MyBase.prs_Property_Changed(Me._country, value, "country")
			End Set
		End Property

		Public Property letter_salutation As String
			Get
				Return Me._letter_salutation
			End Get
			Set(value As String)
				MyBase.prs_Property_Changed(Me._letter_salutation, value, "letter_salutation")
			End Set
		End Property

		Public Property payments_considered_until As Date?
			Get
				Return Me._payments_considered_until
			End Get
			Set(value As Date?)
				MyBase.prs_Property_Changed(Me._payments_considered_until, value, "payments_considered_until")
			End Set
		End Property

		Public Property document_type As String
			Get
				Return Me._document_type
			End Get
			Set(value As String)
				MyBase.prs_Property_Changed(Me._document_type, value, "document_type")
			End Set
		End Property

		Public Property start_text As String
			Get
				Return Me._start_text
			End Get
			Set(value As String)
				MyBase.prs_Property_Changed(Me._start_text, value, "start_text")
			End Set
		End Property

		Public Property end_text As String
			Get
				Return Me._end_text
			End Get
			Set(value As String)
				MyBase.prs_Property_Changed(Me._end_text, value, "end_text")
			End Set
		End Property
	End Class

	''' <summary>
	''' Dunning document type for one client, with a sort order, paired rich and plain start and end
	''' texts, a report file name and an optional separate report path.
	''' </summary>
	Public Class cls_dunning_document_type
		Inherits cls_functions

		Private _id As Guid
		Private _id_client As Guid
		Private _document_type As String
		Private _sorting As Integer
		Private _start_text As String
		Private _rtf_start_text As String
		Private _end_text As String
		Private _rtf_end_text As String
		Private _report_filename As String
		''' <summary>
		''' Starts False, so a new record has the divergent path flag off until it is set.
		''' report_path is stored independently of this flag.
		''' </summary>
		Private _divergent_report_path As Boolean = False
		Private _report_path As String

		Public Property id As Guid
			Get
				Return Me._id
			End Get
			Set(value As Guid)
				MyBase.prs_Property_Changed(Me._id, value, "id")
			End Set
		End Property

		Public Property id_client As Guid
			Get
				Return Me._id_client
			End Get
			Set(value As Guid)
				MyBase.prs_Property_Changed(Me._id_client, value, "id_client")
			End Set
		End Property

		Public Property document_type As String
			Get
				Return Me._document_type
			End Get
			Set(value As String)
				MyBase.prs_Property_Changed(Me._document_type, value, "document_type")
			End Set
		End Property

		Public Property sorting As Integer
			Get
				Return Me._sorting
			End Get
			Set(value As Integer)
				MyBase.prs_Property_Changed(Me._sorting, value, "sorting")
			End Set
		End Property

		Public Property start_text As String
			Get
				Return Me._start_text
			End Get
			Set(value As String)
				MyBase.prs_Property_Changed(Me._start_text, value, "start_text")
			End Set
		End Property

		''' <summary>
		''' Setting the rich text also overwrites start_text. A non-Nothing value is converted with
		''' prf_ConvertRtfToText; Nothing is stored as an empty string and clears start_text. For
		''' example, assigning Nothing leaves rtf_start_text returning "" and start_text returning
		''' Nothing.
		''' </summary>
		Public Property rtf_start_text As String
			Get
				Return Me._rtf_start_text
			End Get
			Set(value As String)
				If value IsNot Nothing Then
					MyBase.prs_Property_Changed(Me._rtf_start_text, value, "rtf_start_text")
					' Written straight to the field, bypassing prs_Property_Changed, so no change
					' is reported under the name start_text. Setting start_text afterwards
					' replaces this converted text, while a value set before is lost.
					Me._start_text = MyBase.prf_ConvertRtfToText(value)
				Else
					' The rich text becomes an empty string but the plain text becomes Nothing, so
					' the two fields do not mirror each other in this case.
					MyBase.prs_Property_Changed(Me._rtf_start_text, "", "rtf_start_text")
					Me._start_text = Nothing
				End If

			End Set
		End Property

		Public Property end_text As String
			Get
				Return Me._end_text
			End Get
			Set(value As String)
				MyBase.prs_Property_Changed(Me._end_text, value, "end_text")
			End Set
		End Property

		''' <summary>
		''' Mirrors rtf_start_text for the end text: a value is converted into end_text, while
		''' Nothing gives empty rich text and a Nothing end_text.
		''' </summary>
		Public Property rtf_end_text As String
			Get
				Return Me._rtf_end_text
			End Get
			Set(value As String)
				If value IsNot Nothing Then
					MyBase.prs_Property_Changed(Me._rtf_end_text, value, "rtf_end_text")
					' Also assigned directly, without the change helper. Set end_text only after
					' rtf_end_text if a different plain text should remain.
					Me._end_text = MyBase.prf_ConvertRtfToText(value)
				Else
					MyBase.prs_Property_Changed(Me._rtf_end_text, "", "rtf_end_text")
					Me._end_text = Nothing
				End If
			End Set
		End Property

		Public Property report_filename As String
			Get
				Return Me._report_filename
			End Get
			Set(value As String)
				MyBase.prs_Property_Changed(Me._report_filename, value, "report_filename")
			End Set
		End Property

		Public Property divergent_report_path As Boolean
			Get
				Return Me._divergent_report_path
			End Get
			Set(value As Boolean)
				MyBase.prs_Property_Changed(Me._divergent_report_path, value, "divergent_report_path")
			End Set
		End Property

		Public Property report_path As String
			Get
				Return Me._report_path
			End Get
			Set(value As String)
				MyBase.prs_Property_Changed(Me._report_path, value, "report_path")
			End Set
		End Property
	End Class
End Class

End Namespace
