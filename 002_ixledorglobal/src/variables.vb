' Holds process-wide state as Shared members, so every caller reads and writes the same values
' without creating an instance. The mutable part is one Infragistics AppStylistRuntime and nine
' database handles. The database fields start as Nothing and must be assigned before any code
' queries through them. The remaining members are string constants that give physical table names,
' so callers can refer to a constant instead of spelling a table name themselves.
Imports Infragistics.Win.AppStyling.Runtime

Public Class variables

    ''' <summary>
    ''' Created by the Shared initializer the first time the class is touched, so one styling
    ''' runtime exists per application domain, and every caller that reads this field styles through
    ''' the same instance.
    ''' </summary>
    Public Shared app_style As AppStylistRuntime = New AppStylistRuntime()

    'Databases
    Public Shared cls_database_global As database.IDatabase
    Public Shared cls_database_erp As database.IDatabase
    Public Shared cls_database_crm As database.IDatabase
    Public Shared cls_database_analyse As database.IDatabase
    Public Shared cls_database_dms As database.IDatabase
    Public Shared cls_database_service As database.IDatabase
    Public Shared cls_database_sys As database.IDatabase
    Public Shared cls_database_pps As database.IDatabase
    Public Shared cls_database_exchange As database.IDatabase

    ''' <summary>
    ''' Const values are compiled into each referencing assembly, so changing any table name below
    ''' takes effect only after every project that uses it is rebuilt.
    ''' </summary>
    Public Const tbl_td_offer As String = "tbl_td_offer"
    Public Const tbl_td_offer_position As String = "tbl_td_offer_position"

    Public Const tbl_td_contract As String = "tbl_td_contract"
    Public Const tbl_td_contract_position As String = "tbl_td_contract_position"

    Public Const tbl_td_delivery_note As String = "tbl_td_delivery_note"
    Public Const tbl_td_delivery_note_position As String = "tbl_td_delivery_note_position"

    Public Const tbl_td_invoice As String = "tbl_td_invoice"
    Public Const tbl_td_invoice_position As String = "tbl_td_invoice_position"

    Public Const tbl_td_cancellation_invoice As String = "tbl_td_cancellation_invoice"
    Public Const tbl_td_cancellation_invoice_position As String = "tbl_td_cancellation_invoice_position"

    Public Const tbl_md_country As String = "tbl_md_country"
    Public Const tbl_md_article As String = "tbl_md_article"
    ''' <summary>
    ''' The constant name drops the underscore that the table name keeps ("serial_number"), unlike
    ''' tbl_td_position_serialnumber further down, where both are spelled the same.
    ''' </summary>
    Public Const tbl_md_article_serialnumber As String = "tbl_md_article_serial_number"
    Public Const tbl_md_article_group As String = "tbl_md_article_group"
    Public Const tbl_md_address As String = "tbl_md_address"
    Public Const tbl_md_address_contact As String = "tbl_md_address_contact"
    Public Const tbl_md_default_text As String = "tbl_md_default_text"
    Public Const tbl_sys_sql_ignorelist As String = "tbl_sys_sql_ignorelist"

    Public Const tbl_md_customer As String = "tbl_md_customer"
    Public Const tbl_md_supplier As String = "tbl_md_supplier"
    Public Const tbl_md_terms_of_payment As String = "tbl_md_terms_of_payment"
    Public Const tbl_md_terms_of_delivery As String = "tbl_md_terms_of_delivery"
    Public Const tbl_sys_user As String = "tbl_sys_user"

    Public Const tbl_td_receipt_state As String = "tbl_td_receipt_state"
    Public Const tbl_md_receipt_state As String = "tbl_md_receipt_state"

    Public Const tbl_md_address_article As String = "tbl_md_address_article"

    ''' <summary>
    ''' Both tbl_sys_worth and tbl_sys_values resolve to the same table, so code using either name
    ''' reads and writes the same rows.
    ''' </summary>
    Public Const tbl_sys_worth As String = "tbl_sys_values"
    Public Const tbl_sys_values As String = "tbl_sys_values"

    ''' <summary>
    ''' The constant name says regular_holiday, but the table it points to is named tbl_sys_holiday.
    ''' </summary>
    Public Const tbl_sys_regular_holiday As String = "tbl_sys_holiday"

    Public Const tbl_td_position_serialnumber As String = "tbl_td_position_serialnumber"

    Public Const tbl_sys_receipt As String = "tbl_sys_receipt"
    Public Const tbl_sys_receipt_configuration As String = "tbl_sys_receipt_configuration"
    Public Const tbl_sys_masterdata_numbers As String = "tbl_sys_masterdata_numbers"
    Public Const tbl_sys_masterdata As String = "tbl_sys_masterdata"
    Public Const tbl_sys_masterdata_configuration As String = "tbl_sys_masterdata_configuration"

    Public Const tbl_sys_system_message As String = "tbl_sys_system_message"

    Public Const tbl_sys_infocenter As String = "tbl_sys_infocenter"
    Public Const tbl_sys_infocenter_user As String = "tbl_sys_infocenter_user"

    Public Const tbl_sys_client As String = "tbl_sys_client"

    Public Const tbl_sys_location As String = "tbl_sys_location"
    Public Const tbl_sys_department As String = "tbl_sys_department"
    Public Const tbl_sys_shiftshedule_configuration As String = "tbl_sys_shiftshedule_configuration"

    Public Const tbl_td_open_item_administration As String = "tbl_td_open_item_administration"

    'Personal
    Public Const tbl_td_last_timerecord_pickup As String = "tbl_td_last_timerecord_pickup"

    Public Const tbl_md_employee As String = "tbl_md_employee"
    Public Const tbl_md_employee_yearworth As String = "tbl_md_employee_yearworth"


    Public Const tbl_sys_views As String = "tbl_sys_views"
    Public Const tbl_sys_ll_reporting As String = "tbl_sys_ll_reporting"

    Public Const tbl_sys_device As String = "tbl_sys_device"

    Public Const tbl_sys_worth_shiftshedule As String = "tbl_sys_worth_shiftshedule"

    Public Const tbl_md_employee_timecard As String = "tbl_md_employee_timecard"

    Public Const tbl_md_worktime As String = "tbl_md_worktime"
    Public Const tbl_md_worktime_configuration As String = "tbl_md_worktime_configuration"
    Public Const tbl_md_group As String = "tbl_md_group"
    Public Const tbl_td_shiftshedule As String = "tbl_td_shiftshedule"
    Public Const tbl_td_timerecords As String = "tbl_td_timerecords"
    Public Const tbl_td_time_bookings As String = "tbl_td_time_bookings"
    Public Const tbl_md_employee_shifttype As String = "tbl_md_employee_shifttype"
    Public Const tbl_sys_shiftshedule_selection As String = "tbl_sys_shiftshedule_selection"
    Public Const tbl_tmp_timerecording As String = "tbl_tmp_timerecording"

    ''' <summary>
    ''' The constant name and the table name it maps to share no wording, so searches for the table
    ''' name will not find uses of tbl_td_personalstamm.
    ''' </summary>
    Public Const tbl_td_personalstamm As String = "tbl_bd_schichtplan"

    ''' <summary>
    ''' These two table names keep upper- and mixed-case letters, unlike the lowercase names
    ''' elsewhere. Whether that casing matters depends on the collation of the database that
    ''' receives it.
    ''' </summary>
    Public Const tbl_md_lzk_week As String = "tbl_SD_LZK_Woche"
    Public Const tbl_md_lzk_month As String = "tbl_SD_LZK_Monat"

    Public Const tbl_md_employee_power_factor As String = "tbl_md_employee_power_factor"

    Public Const tbl_md_employee_sign As String = "tbl_md_employee_sign"

    Public Const tbl_td_overtime As String = "tbl_td_overtime"

    Public Const tbl_td_work As String = "tbl_td_work"
    Public Const tbl_td_work_link As String = "tbl_td_work_link"
    Public Const tbl_td_work_involved_companies As String = "tbl_td_work_involved_companies"
    Public Const tbl_md_workspace As String = "tbl_md_workspace"

    Public Const tbl_td_external_companies As String = "tbl_td_external_companies"

    Public Const tbl_md_employee_shiftshedulegroup As String = "tbl_md_employee_shiftshedulegroup"

    Public Const tbl_td_timerecord_copy As String = "tbl_td_timerecord_copy"

    Public Const tbl_sys_automatic_shiftshedule As String = "tbl_sys_automatic_shiftshedule"
    Public Const tbl_sys_automatic_shiftshedule_item As String = "tbl_sys_automatic_shiftshedule_item"
    Public Const tbl_sys_automatic_shiftshedule_employee As String = "tbl_sys_automatic_shiftshedule_employee"

    Public Const tbl_sys_form_locking As String = "tbl_sys_form_locking"

    Public Const tbl_sys_timecalculation_configuration As String = "tbl_sys_timecalculation_configuration"

    ''' <summary>
    ''' All names from the 'Personal block on are still Shared members of this same class, so they
    ''' need the same database handles as the tables above.
    ''' </summary>
    Public Const tbl_sys_toolbarsmanager_configuration As String = "tbl_sys_toolbarsmanager_configuration"
End Class
