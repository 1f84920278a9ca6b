Namespace AutoprovConsts
    ''' <summary>
    ''' The database tables. HelpersAutoprov.DB.GetTableName gives each member's table name.
    ''' </summary>
    Public Enum dbTables
        ''' <summary>
        ''' The enum needs no explicit values because GetTableName uses only the member's name,
        ''' never its number. Renaming a member changes the table that every routine naming it
        ''' reads, writes or checks.
        ''' </summary>
        ninja_account_credentials
        ninja_accounts
        ninja_agents
        ninja_app_settings
        ninja_autobackup
        ninja_configuration
        ninja_contact_groups
        ninja_contacts
        ninja_db_logs
        ninja_files
        ninja_forms
        ninja_groups
        ninja_keys_license_codes
        ninja_keys_license_codes_logs
        ninja_keys_license_codes_params
        ninja_keys_license_codes_phoneids
        ninja_keys_license_codes_phoneids_deletes
        ninja_keys_license_error_logs
        ninja_keys_license_pricing
        ninja_keys_request_customers
        ninja_keys_request_license
        ninja_keys_request_license_calculation
        ninja_keys_request_license_calculation_cancellations
        ninja_keys_request_license_calculation_hardcopy
        ninja_keys_request_license_calculation_updates
        ninja_keys_request_license_history
        ninja_logs
        ninja_message_editor
        ninja_messages
        ninja_params
        ninja_poll_counter
        ninja_poll_incoming
        ninja_poll_messages
        ninja_poll_reload
        ninja_poll_requests
        ninja_schemes
        ''' <summary>
        ''' This member and the one below are the names the xwcg_modules and xwcg_params check
        ''' routines pass for their tables, so those tables carry the ninja_ prefix.
        ''' </summary>
        ninja_xwcg_modules
        ninja_xwcg_params
    End Enum
End Namespace
