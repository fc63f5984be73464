' Gathers the reporting layer's shared vocabulary in one Friend module: enumerations for report,
' window, parameter, sort and scheduling kinds, and string constants for display names, tab names,
' bracketed database field names, file names and messages. It also holds process-wide mutable
' globals, such as evaluation and licence state and the connection and report-info manager
' objects. Module members are shared and need no qualification, so every caller in the assembly
' reads and writes the same globals, and each holds whatever was last assigned to it. The routines
' here work on late-bound controls: MergeGridColumns splits a "Display-Tab" name and uses
' IsFieldPresentInGrid to mark matching grid columns for merging, the Is...Field functions
' classify bracketed field names, and SetAsBoldText and SetAsNormalText append formatted text to a
' rich text control. The Compatibility import is what lets the VB6.FontChangeBold calls resolve.
Imports Microsoft.VisualBasic.Compatibility

Namespace Reporting
Friend Module ReportConstants

    ''' <summary>
    ''' Error is -1, so it is non-zero like OK; callers must compare with DialogResultOK rather than
    ''' treat any non-zero value as success.
    ''' </summary>
    Public Enum DialogResultKind
        DialogResultError = -1
        DialogResultCancel = 0
        DialogResultOK = 1
    End Enum
    ''' <summary>
    ''' Only the base (0) and subtree (2) levels are named; the numbers follow ADSI search-scope
    ''' numbering, where the one-level scope would be 1.
    ''' </summary>
    Public Enum ContainerLevel
        ContainerLevelBase = 0
        ContainerLevelSubTree = 2
    End Enum

    ''' <summary>
    ''' Unknown is -1, not 0, so a newly declared ScanOption variable holds 0 and reads as
    ''' EntireDomain rather than Unknown.
    ''' </summary>
    Public Enum ScanOption
        ScanOptionUnknown = -1
        ScanOptionEntireDomain = 0
        ScanOptionSelectedContainers = 1
    End Enum
    ''' <summary>
    ''' Numbered 0, 1, 2 like PermissionsReportType2 further down, so the two map value for value,
    ''' with 0 as the unknown default.
    ''' </summary>
    Public Enum BuiltinSecurityReportType
        BuiltinSecurityReportTypeUnknown = 0
        BuiltinSecurityReportTypeSecurity = 1
        BuiltinSecurityReportTypeAuditing = 2
    End Enum

    Public Enum BuiltinReportType
        BuiltinReportTypeUnknown = 0
        BuiltinReportTypeObject = 1
        BuiltinReportTypeSecurity = 2
    End Enum

    Public Enum FieldMoveDirection
        MoveFieldUP = 0
        MoveFieldDown = 1
    End Enum

    ''' <summary>
    ''' This numbering differs from ParamType below, where Numeric is 2, Date is 1 and container
    ''' selection is 3. Converting between the two enums therefore needs an explicit mapping, not a
    ''' cast; for example, ParameterTypeNumeric (0) cast to ParamType gives ParamTypeUnknown.
    ''' </summary>
    Public Enum ParameterKind
        ParameterTypeNumeric = 0
        ParameterTypeDate = 1
        ParameterTypeContainerSelection = 2
    End Enum

    ''' <summary>
    ''' Values 1 through 7 match ReportWindowKind value for value (Insight 1, Custom 2, Forest 3,
    ''' Permissions 4, Builtin 5, AD Summary 6, Quick 7). ListAll (0) is paired with
    ''' StandardReportWindow, and ListForObjectCustomQuery (8) has no window counterpart.
    ''' </summary>
    Public Enum ReportListFilter
        ListAll = 0
        ListForInsightReports = 1
        ListForObjectBasedCustomReports = 2
        ListForObjectBasedForestReports = 3
        ListForObjectBasedPermissionsReports = 4
        ListForObjectBasedBuiltinReports = 5
        ListForObjectADSummary = 6
        ListForObjectQuickReports = 7
        ListForObjectCustomQuery = 8
    End Enum

    Public Enum CustomReportSource
        CustomReportUnknown = 0
        CustomReportAppDefined = 1
        CustomReportUserDefined = 2
    End Enum

    Public Enum ReportWindowKind
        StandardReportWindow = 0
        InsightReportWindow = 1
        CustomReportWindow = 2
        ForestReportWindow = 3
        PermissionsReportWindow = 4
        BuiltinReport = 5
        ADSummaryWindow = 6
        QuickReportsWindow = 7
    End Enum
    Public Enum InsightRepType
        InsightRepTypeReportItem = 0
        InsightRepTypeTotalItemsCount = 1
        InsightRepTypeConditionBasedItemsCount = 2
        InsightRepTypeListOfPropertyNameAndValuePair = 3
        InsightRepTypeConditionBasedPropertyNameAndValuePair = 4
        InsightRepTypeListOfOnlyPropertyValue = 5
    End Enum

    Public Enum ParamType
        ParamTypeUnknown = 0
        ParamTypeDateRangePeriod = 1
        ParamTypeNumericSingleValued = 2
        ParamTypeStringContainerSelection = 3
    End Enum
    ''' <summary>
    ''' Unknown is -1, so an unassigned TabKind holds 0 and reads as TabTypeStandard.
    ''' </summary>
    Public Enum TabKind
        TabTypeUnknown = -1
        TabTypeStandard = 0
        TabTypeInsight = 1
    End Enum

    ''' <summary>
    ''' Expired is 0, so gFennodexEvalType, which is never given an initial value here, reads as the
    ''' expired kind until some code assigns it.
    ''' </summary>
    Public Enum FennodexEvalType
        FennodexEvalTypeExpired = 0
        FennodexEvalTypeEval = 1
        FennodexEvalTypeFull = 2
        FennodexEvalTypeFullFeature = 3
        FennodexEvalTypeCorporate = 4
        FennodexEvalTypeConsulting = 5
    End Enum

    Public Const ALL_FIELDS = "Any Field"
    ''' <summary>
    ''' Each character of the string is one disallowed character. The doubled quote is VB escaping
    ''' for a single double quote, so the set holds 15 characters.
    ''' </summary>
    Public Const INVALID_ACCOUNT_NAME_CHARS As String = "/""[]:|<>+=;,?*@"
    Public Const PERMISSIONS_REPORT_CATEGORY_ID_SECURITY = "PermissionsReport1"
    Public Const PERMISSIONS_REPORT_CATEGORY_ID_AUDITING = "PermissionsReport2"
    Public Const FILTER_OPERATOR_STARTS_WITH = "starts with"
    Public Const FILTER_OPERATOR_ENDS_WITH = "ends with"
    Public Const FILTER_OPERATOR_DOES_NOT_START_WITH = "does not start with"
    Public Const FILTER_OPERATOR_DOES_NOT_END_WITH = "does not end with"
    Public Const FILTER_OPERATOR_CONTAINS = "contains"
    Public Const FILTER_OPERATOR_DOES_NOT_CONTAIN = "does not contain"

    Public Const COLUMN_INDEX_OBJECT_CATEGORY = 1S
    Public Const COLUMN_INDEX_REPORT_DESC = 2S

    Public Const CUSTOM_REPORT_IDENTIFIER_ADDL_KEY = "\custom\"
    Public Const FOREST_REPORT_IDENTIFIER_ADDL_KEY = "\forest\"
    Public Const PERMISSIONS_REPORT_IDENTIFIER_ADDL_KEY = "\objperms\"
    Public Const BUILTIN_REPORT_IDENTIFIER_ADDL_KEY = "\builtin\"
    Public Const NO_CUSTOM_REPORT_AVAILABLE = "No reports configured, Please click New to create a Custom report."
    Public Const NO_POWER_SEARCH_REPORT_AVAILABLE = "No reports configured, Please click New to create a Power search report."
    Public Const NO_PERMISSIONS_REPORT_AVAILABLE = "No reports configured. Please click New to create a new Permission report."
    Public Const ERROR_LOADING_FIELDS = "Fields-list unavailable."
    Public Const ERROR_LOADING_DESCRIPTION = "Description unavailable."

    Public Const REPORT_DISPLAY_NAME_OBJECT_REPORT = "Object Report"
    Public Const REPORT_DISPLAY_NAME_INSIGHT_REPORT = "Insight Report"
    Public Const REPORT_DISPLAY_NAME_CUSTOM_REPORT = "Custom Report"
    Public Const REPORT_DISPLAY_NAME_FOREST_REPORT = "Forest Report"
    Public Const REPORT_DISPLAY_NAME_PERMISSIONS_REPORT = "Permissions Report"
    Public Const REPORT_DISPLAY_NAME_BUILTIN_REPORT = "Built-in Report"
    Public Const REPORT_DISPLAY_NAME_ADSUMMARY_REPORT = "AD Summary Report"
    Public Const REPORT_DISPLAY_NAME_QUICK_REPORT = "Quick Report"
    Public Const REPORT_DISPLAY_NAME_CUSTOM_LDAP_QUERIES = "Custom LDAP Queries"
    Public Const REPORT_DISPLAY_NAME_TERMINAL_SERVICES_REPORT = "Terminal Services Report"
    Public Const TERMINAL_SERVICES_REPORT_ID = "tsreports"


    Public Const Azure_User = "Azure User Report"
    Public Const Azure_Groups = "Azure Group Report"
    Public Const Azure_Contacts = "Azure Contact Report"
    Public Const Azure_Domains = "Azure Domain Report"
    Public Const Azure_Roles = "Azure  Roles Report"
    Public Const Azure_Tenant_Information = "Azure Tenant Information"
    Public Const Azure_Audit_log = "Azure Audit Log"

    Public Const ALL_FIELDS_ITEM = 0S
    Public Const TOOLTIP_COLOR As Integer = -2147483624
    Public Const QUICK_FILTER_TIP = "Example 1: *Servers Example 2: AD?User*"
    Public Const FIND_TIP = "Example 1: Domain* Example 2: Admin"
    ''' <summary>
    ''' The nine characters Windows forbids in file names, again with the doubled quote standing for
    ''' one quote character.
    ''' </summary>
    Public Const FILE_NAME_INVALID_CHARACTERS = "\/:*?""<>|"

    ''' <summary>
    ''' Class names identify object kinds; MergeGridColumns matches tab prefixes against the
    ''' OBJECT_DISPLAY_NAME_ values instead. The two sets only coincide for Domain.
    ''' </summary>
    Public Const OBJECT_CLASS_NAME_DOMAINS As String = "Domain"
    Public Const OBJECT_CLASS_NAME_ORGANIZATIONAL_UNITS As String = "OrganizationalUnit"
    Public Const OBJECT_CLASS_NAME_COMPUTER_ACCOUNTS As String = "ComputerAccount"
    Public Const OBJECT_CLASS_NAME_SITES As String = "Site"
    Public Const OBJECT_CLASS_NAME_USERS = "User"
    Public Const OBJECT_CLASS_NAME_GROUPS = "Group"
    Public Const OBJECT_CLASS_NAME_CONTACTS As String = "Contact"
    Public Const OBJECT_CLASS_NAME_RSOP = "RSoPReport"
    Public Const OBJECT_CLASS_NAME_GPOS = "GroupPolicyObject"
    Public Const OBJECT_CLASS_NAME_WMI_FILTERS = "WMIFilter"
    Public Const OBJECT_CLASS_NAME_PSOS = "PasswordSettingsObject"
    Public Const OBJECT_CLASS_NAME_STARTER_GPOS = "StarterGPO"
    Public Const OBJECT_CLASS_NAME_FOREIGN_SECURITY_PRINCIPALS = "ForeignSecurityPrincipal"
    Public Const OBJECT_CLASS_NAME_COMPUTER = "Computer"
    Public Const OBJECT_CLASS_NAME_SCHEMA = "schema"
    Public Const OBJECT_CLASS_NAME_DOMAIN_CONTROLLERS = "DomainController"
    Public Const OBJECT_CLAS_NAME_PERMISSIONS_REPORTS = "PermissionsReport"
    Public Const OBJECT_CLASS_NAME_TERMINAL_SERVICES_REPORTS = "TerminalService"
    Public Const OBJECT_CLAS_NAME_BUILTIN_SECURITY_REPORTS = "BuiltinSecurityReports"

    ''' <summary>
    ''' MergeGridColumns compares the text before the first hyphen of a tab name with these values,
    ''' so a display name that contained a hyphen could never match there.
    ''' </summary>
    Public Const OBJECT_DISPLAY_NAME_DOMAINS = "Domain"
    Public Const OBJECT_DISPLAY_NAME_ORGANIZATIONAL_UNITS = "Organizational Units"
    Public Const OBJECT_DISPLAY_NAME_COMPUTER_ACCOUNTS = "Computer Accounts"
    Public Const OBJECT_DISPLAY_NAME_SITES = "Sites"
    Public Const OBJECT_DISPLAY_NAME_USERS = "Users"
    Public Const OBJECT_DISPLAY_NAME_GROUPS = "Groups"
    Public Const OBJECT_DISPLAY_NAME_CONTACTS = "Contacts"
    Public Const OBJECT_DISPLAY_NAME_RSOP = "RSoP"
    Public Const OBJECT_DISPLAY_NAME_GPOS = "Group Policy Objects"
    Public Const OBJECT_DISPLAY_NAME_WMI_FILTERS = "WMI Filters"
    Public Const OBJECT_DISPLAY_NAME_PSOS = "Password Settings Objects"
    Public Const OBJECT_DISPLAY_NAME_STARTER_GPOS = "Starter GPOs"
    Public Const OBJECT_DISPLAY_NAME_FOREIGN_SECURITY_PRINCIPALS = "Foreign Security Principals"
    Public Const OBJECT_DISPLAY_NAME_COMPUTERS = "Computers"

    ''' <summary>
    ''' MergeGridColumns compares these against the part of a tab name after its first hyphen, for
    ''' example "Members" in "Groups-Members".
    ''' </summary>
    Public Const TAB_NAME_SECURITY = "Security"
    Public Const TAB_NAME_AUDITING = "Auditing"
    Public Const TAB_NAME_INSIGHT_SUMMARY = "Insight Summary"
    Public Const TAB_NAME_INSIGHT_DETAIL = "Insight Details"
    Public Const TAB_NAME_DOMAIN_CONTROLLERS = "Domain Controllers"
    Public Const TAB_NAME_MEMBERS = "Members"
    Public Const TAB_NAME_MEMBER_OF = "Member Of"
    Public Const TAB_NAME_LINKS = "Links"
    Public Const TAB_NAME_SECURITY_FILTERING = "Security Filtering"
    Public Const TAB_NAME_QUERIES = "Queries"

    ''' <summary>
    ''' Process flags are single bits (1, 2, 4) and can be combined with Or; for example, collect
    ''' plus display is 3, and all three together are 7.
    ''' </summary>
    Public Const INSIGHT_PROCESSFLAG_COLLECT_REPORT As Short = 1
    Public Const INSIGHT_PROCESSFLAG_DISPLAY_REPORT As Short = 2
    Public Const INSIGHT_PROCESSFLAG_UPDATE_UI_CONTROLS As Short = 4
    ''' <summary>
    ''' Typed Boolean rather than Short. True converts to the integer -1, which has every bit set,
    ''' so And-ing it with any flag above returns that flag; for example, -1 And 4 = 4.
    ''' </summary>
    Public Const INSIGHT_PROCESSFLAG_ALL As Boolean = True
    Public Const INVALID_FILTER_HANDLE_VALUE As Short = -1
    Public Const INSIGHT_ITEM_GRID_ROW_HEIGHT As Short = 27
    Public Const INSIGHT_REPORT_ERROR_ALERT = "Some errors were encountered while collecting data for certain report item(s). The specific error information can be viewed in the respective Object report tab."
    Public Const INSIGHT_REPORT_ITEM_DETAILS_ERROR = "There are no details for the selected report item."
    Public Const INSIGHT_REPORT_ITEM_OPTIONS_ERROR = "There are no options for the selected report item."
    'Grid constants
    Public Const REPORT_GRID_ROW_HEIGHT = 22S
    ''' <summary>
    ''' Parameter names as they appear to the user. The count parameter is the single letter "N".
    ''' </summary>
    Public Const PARAMETER_NAME_FROM = "From"
    Public Const PARAMETER_NAME_TO = "To"
    Public Const PARAMETER_NAME_COUNT = "N"
    Public Const PARAMETER_NAME_CONTAINER = "Container Name"
    Public Const PARAMETER_NAME_INCLUDE_SUBCONTAINERS = "Includesubcontainers"

    Public Const DATE_FIELD = 7S

    Public Const NO_FILTER = "--No Filter Applied--"

    'DB Fields
    Public Const DB_DOMAIN_NAME_FIELD = "[DomainName]"
    ''' <summary>
    ''' Field names keep their square brackets. This is the form IsFieldPresentInGrid compares after
    ''' bracketing a grid header, and the form IsDateField, IsNumericField and
    ''' IsEqualsORNotEqualField test against.
    ''' </summary>
    Public Const DB_HOST_NAME_FIELD = "[HostName]"
    Public Const DB_OBJECT_NAME_FIELD = "[Object Name]"
    Public Const DB_FQDN_FIELD = "[Fully qualified domain name of object]"
    Public Const DB_OWNER_FIELD = "[Owner]"
    Public Const DB_MEMBERS_COUNT_FIELD = "[Number of members]"
    Public Const DB_GROUPS_COUNT_FIELD = "[Number of groups]"
    Public Const DB_OBJECT_GUID_FIELD = "[Object GUID]"
    Public Const DB_OBJECT_SID_FIELD = "[Object SID]"
    Public Const DB_DOMAIN_CONTROLLER_NAME_FIELD = "[Domain controller]"
    Public Const DB_GLOBAL_CATALOG_FIELD = "[Global Catalog]"
    Public Const DB_OPERATING_SYSTEM_FIELD = "[Operating System]"
    Public Const DB_OPERATING_SYSTEM_VERSION_FIELD = "[Version]"
    Public Const DB_OPERATING_SYSTEM_SERVICE_PACK_FIELD = "[Service Pack]"
    Public Const DB_DC_SITE_NAME_FIELD = "[Site Name]"
    Public Const DB_MEMBERS_FIELD = "[Members]"
    Public Const DB_MEMBER_GUID_FIELD = "[Member GUID]"
    Public Const DB_MEMBER_SID_FIELD = "[Member SID]"
    Public Const DB_MEMBER_FQDN_FIELD = "[Member FQDN]"
    Public Const DB_UNIQUE_ID_FIELD = "[Unique ID]"
    Public Const DB_OBJECT_TYPE_FIELD = "[Object Type]"
    Public Const DB_PRECEDENCE_FIELD = "[Precedence]"
    Public Const DB_MINIMUM_PASSWORD_LENGTH_FIELD = "[Minimum Password Length (characters)]"
    Public Const DB_PASSWORD_HISTORY_LENGTH_FIELD = "[Password History Length (Passwords remembered)]"
    Public Const DB_ACCOUNT_LOCKOUT_THRESHOLD_FIELD = "[Account Lockout Threshold (Invalid logon attempts)]"
    Public Const DB_PSO_PRECEDENCE_FIELD = "[PSO Precedence]"
    Public Const DB_RODC_FIELD = "[Read-Only Domain Controller]"
    Public Const DB_READABLE_NAME = "[Readable Name]"
    Public Const DB_USN_CREATED = "[Original USN]"
    Public Const DB_USN_MODIFIED = "[Current USN]"
    Public Const DB_EMPLOYEE_ID = "[Employee ID]"
    Public Const DB_EMPLOYEE_NUMBER = "[Employee Number]"
    Public Const DB_TELEPHONE_NUMBER = "[Telephone Number]"
    Public Const DB_PHONE_NUMBERS_OTHERS = "[Phone Numbers(others)]"
    Public Const DB_ZIPORPOSTAL_CODE = "[Zip/Postalcode]"
    Public Const DB_DOMAIN_FUNCTIONAL_LEVEL = "[Domain functional level]"
    Public Const DB_FOREST_FUNCTIONAL_LEVEL = "[Forest functional level]"
    Public Const DB_ACCOUNT_EXPIRES = "[Account expires]"
    Public Const DB_GROUP_SCOPE = "[Group Scope]"
    Public Const DB_GROUP_TYPE = "[Group Type]"
    Public Const DB_DISABLED_COMPUTER = "[Account is disabled]"
    Public Const DB_TRUST_FOR_DELEGATION = "[Trust computer for delegation]"
    ''' <summary>
    ''' These nine date fields are exactly the set for which IsDateField returns True.
    ''' </summary>
    Public Const DB_DATE_FIELD_CREATED = "[Created]"
    Public Const DB_DATE_FIELD_MODIFIED = "[Modified]"
    Public Const DB_DATE_FIELD_DELETED = "[Deleted]"
    Public Const DB_DATE_FIELD_LAST_LOGON = "[Last Logon]"
    Public Const DB_DATE_FIELD_LAST_LOGOFF = "[Last Logoff]"
    Public Const DB_DATE_FIELD_PWD_LAST_SET_DATE = "[Password last set date]"
    Public Const DB_DATE_FIELD_PWD_EXPIRY_DATE = "[Password expiration date]"
    Public Const DB_DATE_FIELD_ACCOUNT_EXPIRATION_DATE = "[Account expiration date]"
    Public Const DB_DATE_FIELD_LAST_BAD_LOGON = "[Last Bad Logon]"

    Public Const REPORT_FIELD_LEN As Short = 90
    ''' <summary>
    ''' 524288 is 512 × 1024.
    ''' </summary>
    Public Const MAX_LOG_FILE_SIZE As Integer = 524288
    'Schedule Report Engine executable file name
    Public Const SCHEDULE_EXE_NAME As String = "EVRENOSchedule.Exe"
    'Help File
    Public Const HELPFILE_NAMESPACE As String = "EVRENO.CHM"
    '===================================================================

    Public gstrTotalNumberOfUnits As String
    Public strUnitDisplayName As String
    Public gstrCustomerName As String
    Public gstrLicenseDescription As String
    Public gstrLicenseDisplayName As String
    Public gstrLicenseType As String
    Public giCheckEval As Short
    Public gFennodexEvalType As FennodexEvalType
    Public gstrEvalMsg As String
    Public gblnIsCorporate As Boolean

    ''' <summary>
    ''' Starts with a space so that it reads correctly when appended directly after another
    ''' sentence.
    ''' </summary>
    Public Const gstrEvalRequest As String = " Please purchase the product to activate all features. Thank you for evaluating EVRENO."
    Public gstrEvalExportMsg As String

    Public giMaxEvalDays As Short
    Public gblnIsEvalVersion As Boolean
    ''' <summary>
    ''' Nothing until some code assigns a table; readers must check it before use.
    ''' </summary>
    Public gdtStartUpTable As DataTable
    Public Const CONTACT = "Email: support@product.example   Web: www.product.example"


    Public Const SW_SHOWNORMAL = 1S

    Public giNthEvalDay As Short
    Public gblnEvalExpired As Boolean

    ''' <summary>
    ''' At most one evaluation domain. The list itself is typed Object, so any array or collection
    ''' can be stored and every member access on it is late bound.
    ''' </summary>
    Public Const MAX_EVALUATION_DOMAINS As Short = 1S
    Public gvarAppEvaluationDomainList As Object
    Public giAppEvaluationDomainCount As Short

    ''' <summary>
    ''' Both managers are Nothing until assigned. Once set, every part of the assembly shares the
    ''' same instances through these fields.
    ''' </summary>
    Public gobjConnectionMGR As ConnectionManager
    Public gobjReportInfoMGR As ReportInfoManager

    '-------------------------------------------------------------
    Public Const DB_NAME_SETTINGS_DATABASE = "EVRENOSettings.src"
    Public Const DB_NAME_DOMAINS_LIST_DATABASE = "EVRENOMain.lst"
    Public Const DB_NAME_AD_ENUMERATION_DATABASE = "EVRENOEnum.ark"
    Public Const DB_NAME_TEMP_SCHEDULE_DATABASE = "EVRENOTmpScheduleInfo.ark"
    Public Const DB_NAME_SAVED_FILTERS_DATABASE = "SavedFilters.src"
    Public Const DB_NAME_CUSTOM_REPORTS_DATABASE = "EVRENOCustom.src"
    Public Const DB_NAME_BUILTIN_REPORTS_DATABASE = "ARKADBRRpt.ark"
    Public Const ERROR_LOG_BACKUP_FILE_NAME = "EVRENO Backup ErrorLog.Log"


    ' The schedule types of a scheduled task, as TaskSchedule.ScheduleType and the task scheduler
    ' number them.
    Public Enum ScheduledTaskType
        Daily = 0
        Weekly = 1
        Monthly = 2
        MonthWeekDay = 3
        Once = 4
        OnStartUp = 5
        OnLogOn = 6
        WhenIdle = 7
    End Enum
    'Task data handling enumeration
    Public Enum TaskDataMoveTarget
        MoveTaskDataToSettingsDatabase = 0  'When a task is deleted
        MoveTaskDataToTempDatabase = 1      'When a task is modified
    End Enum

    ''' <summary>
    ''' Success is 1 and Failure is 0, so CBool of the result gives True exactly for Success.
    ''' </summary>
    Public Enum OperationResult
        Success = 1
        Failure = 0
    End Enum
    '-------------------------------------------------------------

    Public giActiveWindowsCount As Short

    ''' <summary>
    ''' Each display status is paired with a one-letter stored code: Done with D, Canceled with C
    ''' and Error with E. "Not collected" has no stored code.
    ''' </summary>
    Public Const REPORT_STATUS_NOT_COLLECTED = "Not collected"
    Public Const REPORT_STATUS_COLLECTED = "Done"
    Public Const REPORT_STATUS_CANCELED = "Canceled"
    Public Const REPORT_STATUS_ERROR = "Error"
    Public Const DB_REPORT_STATUS_COLLECTED = "D"
    Public Const DB_REPORT_STATUS_CANCELED = "C"
    Public Const DB_REPORT_STATUS_ERROR = "E"

    Public Const EVRENO_VOLATILE_FILTER_NAME = "__@EVRENOVolatileFilter@__"

    Public Const CUSTOM_VIEW_APPLIED = "Add/Remove columns (Applied)"
    Public Const CUSTOM_VIEW_NOT_APPLIED = "Add/Remove columns"

    ''' <summary>
    ''' Built with vbCrLf, which is itself a constant, so the message is still a compile-time
    ''' constant and shows on two lines.
    ''' </summary>
    Public Const DESC_SELECT_OBJECT = "There are no items to show in this view." & vbCrLf & "Select a domain and select any of the child objects under the selected domain."
    Public Const DESC_NO_DATA = "[No Data Available]"
    Public Const DESC_SELECT_TAB = "Click on a tab to view the report."
    Public Const DESC_GENERATING_REPORT = "Generating report..."
    Public Const DESC_OPERATION_CANCELED = "The operation was canceled by the user."
    Public Const DESC_NO_TASKS = "There are no scheduled tasks available. Select a desired report type under Power Export drop-down in the toolbar to create a new scheduled task to schedule reports of the selected type."
    Public Const DESC_NO_EVAL_DOMAIN_SELECTED = "No domain selected for evaluation."
    Public Const DESC_SELECT_DETAILS_BUTTON = "To view details, double-click or right-click on an item and select 'View Details'."

    'Constants for the Multiple Evaluation Domain List View
    Public Const USER_PASSWORD_GRID_COL_NUMBER = 3S
    Public Const CONNECTION_STATUS_GRID_COL_NUMBER = 4S
    Public Const CONNECT_OPTION_GRID_COL_NUMBER = 2S
    Public Const CURRENT_USER_CONTEXT = "Current User"
    Public Const SPECIFIED_USER_CONTEXT = "Specified User"

    Public Enum UserContextMode
        ARKConnMgrUserContextForAllDomains = 0
        ARKConnMgrUserContextForSpecifiedDomain = 1
    End Enum

    Public gblnProcessing As Boolean
    Public gdtTreeLastRefreshed As Date

    ''' <summary>
    ''' Built from class-name constants, not display names, in the order Users, OUs, Groups,
    ''' Contacts, Computer. It is an array field, so any caller can replace elements at run time.
    ''' </summary>
    Public gArrObjectsIncluded() As String = {OBJECT_CLASS_NAME_USERS, OBJECT_CLASS_NAME_ORGANIZATIONAL_UNITS, OBJECT_CLASS_NAME_GROUPS, OBJECT_CLASS_NAME_CONTACTS, OBJECT_CLASS_NAME_COMPUTER}


    ''' <summary>
    ''' Marks grid columns for merging according to the tab shown. The tab name is split at its
    ''' first hyphen into a display-name prefix and a tab suffix. Prefix-specific rules run first,
    ''' then rules for identity columns that apply to every tab. Each candidate column is looked up
    ''' by header through IsFieldPresentInGrid and skipped when absent (-1), so a grid that lacks a
    ''' column is left unchanged. The grid is late bound and must expose get_Cols, get_TextMatrix
    ''' and set_MergeCol.
    ''' </summary>
    Public Sub MergeGridColumns(ByRef objGrid As Object, strTabName As String)

        ' Starting both parts as "" means a tab name without a hyphen matches none of the prefix
        ' or suffix names, so only the column-0 and generic merges apply.
        Dim strPrevious As String = ""
        Dim strNext As String = ""
        Dim iPrev As Short
        ' Example: "Users-Members" has its hyphen at position 6, so strPrevious = Mid(1, 5) =
        ' "Users" and strNext = Mid from 7 = "Members". Only the first hyphen splits, so "A-B-C"
        ' gives "A" and "B-C".
        If InStr(strTabName, "-") > 0 Then
            strPrevious = Mid(strTabName, 1, InStr(strTabName, "-") - 1)
            strNext = Mid(strTabName, InStr(strTabName, "-") + 1)
        End If

        ' Column 0 is merged unconditionally, even when the grid has a single column.
        objGrid.set_MergeCol(0, True)
        ' Every other rule needs at least two columns; with fewer, only column 0 has been touched.
        If objGrid.get_Cols() >= 2 Then

            ' Domain tabs get merges only on their Domain Controllers sub-tab, where the
            ' controller, catalog, read-only, operating system, version, service pack and site
            ' columns are merged.
            If strPrevious = OBJECT_DISPLAY_NAME_DOMAINS Then

                If strNext = TAB_NAME_DOMAIN_CONTROLLERS Then
                    iPrev = IsFieldPresentInGrid(objGrid, DB_DOMAIN_CONTROLLER_NAME_FIELD)
                    If iPrev <> -1 Then
                        objGrid.set_MergeCol(iPrev, True)
                    End If

                    iPrev = IsFieldPresentInGrid(objGrid, DB_GLOBAL_CATALOG_FIELD)
                    If iPrev <> -1 Then
                        objGrid.set_MergeCol(iPrev, True)
                    End If

                    iPrev = IsFieldPresentInGrid(objGrid, DB_RODC_FIELD)
                    If iPrev <> -1 Then
                        objGrid.set_MergeCol(iPrev, True)
                    End If

                    iPrev = IsFieldPresentInGrid(objGrid, DB_OPERATING_SYSTEM_FIELD)
                    If iPrev <> -1 Then
                        objGrid.set_MergeCol(iPrev, True)
                    End If

                    iPrev = IsFieldPresentInGrid(objGrid, DB_OPERATING_SYSTEM_VERSION_FIELD)
                    If iPrev <> -1 Then
                        objGrid.set_MergeCol(iPrev, True)
                    End If

                    iPrev = IsFieldPresentInGrid(objGrid, DB_OPERATING_SYSTEM_SERVICE_PACK_FIELD)
                    If iPrev <> -1 Then
                        objGrid.set_MergeCol(iPrev, True)
                    End If

                    iPrev = IsFieldPresentInGrid(objGrid, DB_DC_SITE_NAME_FIELD)
                    If iPrev <> -1 Then
                        objGrid.set_MergeCol(iPrev, True)
                    End If

                End If

            End If

            ' GPO and WMI filter tabs merge their unique ID column on every sub-tab.
            If strPrevious = OBJECT_DISPLAY_NAME_GPOS Or strPrevious = OBJECT_DISPLAY_NAME_WMI_FILTERS Then
                iPrev = IsFieldPresentInGrid(objGrid, DB_UNIQUE_ID_FIELD)
                If iPrev <> -1 Then
                    objGrid.set_MergeCol(iPrev, True)
                End If
            End If

            ' Password settings object tabs merge precedence only on the Links sub-tab.
            If strPrevious = OBJECT_DISPLAY_NAME_PSOS Then
                If strNext = TAB_NAME_LINKS Then
                    iPrev = IsFieldPresentInGrid(objGrid, DB_PRECEDENCE_FIELD)
                    If iPrev <> -1 Then
                        objGrid.set_MergeCol(iPrev, True)
                    End If

                End If

            End If

            ' User and group tabs merge the object GUID and SID columns. On the Members sub-tab
            ' they also merge the member GUID, SID, FQDN and Members columns.
            If strPrevious = OBJECT_DISPLAY_NAME_USERS Or strPrevious = OBJECT_DISPLAY_NAME_GROUPS Then

                iPrev = IsFieldPresentInGrid(objGrid, DB_OBJECT_GUID_FIELD)
                If iPrev <> -1 Then
                    objGrid.set_MergeCol(iPrev, True)
                End If

                iPrev = IsFieldPresentInGrid(objGrid, DB_OBJECT_SID_FIELD)
                If iPrev <> -1 Then
                    objGrid.set_MergeCol(iPrev, True)
                End If

                If strNext = TAB_NAME_MEMBERS Then
                    iPrev = IsFieldPresentInGrid(objGrid, DB_MEMBER_GUID_FIELD)
                    If iPrev <> -1 Then
                        objGrid.set_MergeCol(iPrev, True)
                    End If

                    iPrev = IsFieldPresentInGrid(objGrid, DB_MEMBER_SID_FIELD)
                    If iPrev <> -1 Then
                        objGrid.set_MergeCol(iPrev, True)
                    End If

                    iPrev = IsFieldPresentInGrid(objGrid, DB_MEMBER_FQDN_FIELD)
                    If iPrev <> -1 Then
                        objGrid.set_MergeCol(iPrev, True)
                    End If

                    iPrev = IsFieldPresentInGrid(objGrid, DB_MEMBERS_FIELD)
                    If iPrev <> -1 Then
                        objGrid.set_MergeCol(iPrev, True)
                    End If
                End If

            End If

            ' From here on the rules apply whatever the tab, provided the grid has at least two
            ' columns: object GUID, SID, type, FQDN and name are merged wherever they appear.
            iPrev = IsFieldPresentInGrid(objGrid, DB_OBJECT_GUID_FIELD)
            If iPrev <> -1 Then
                objGrid.set_MergeCol(iPrev, True)
            End If

            iPrev = IsFieldPresentInGrid(objGrid, DB_OBJECT_SID_FIELD)
            If iPrev <> -1 Then
                objGrid.set_MergeCol(iPrev, True)
            End If

            iPrev = IsFieldPresentInGrid(objGrid, DB_OBJECT_TYPE_FIELD)
            If iPrev <> -1 Then
                objGrid.set_MergeCol(iPrev, True)
            End If

            If iPrev <> -1 Then
                objGrid.set_MergeCol(iPrev, True)
            End If

            iPrev = IsFieldPresentInGrid(objGrid, DB_FQDN_FIELD)
            If iPrev <> -1 Then
                objGrid.set_MergeCol(iPrev, True)
            End If

            iPrev = IsFieldPresentInGrid(objGrid, DB_OBJECT_NAME_FIELD)
            If iPrev <> -1 Then
                objGrid.set_MergeCol(iPrev, True)
            End If
            ' The owner column is merged only on Security or Auditing sub-tabs.
            If strNext = TAB_NAME_SECURITY Or strNext = TAB_NAME_AUDITING Then
                iPrev = IsFieldPresentInGrid(objGrid, DB_OWNER_FIELD)
                If iPrev <> -1 Then
                    objGrid.set_MergeCol(iPrev, True)
                End If
            End If

            ' The groups count column is only considered when no members count column exists, so a
            ' grid holding both merges only the members count.
            iPrev = IsFieldPresentInGrid(objGrid, DB_MEMBERS_COUNT_FIELD)
            If iPrev <> -1 Then
                objGrid.set_MergeCol(iPrev, True)
            Else
                iPrev = IsFieldPresentInGrid(objGrid, DB_GROUPS_COUNT_FIELD)
                If iPrev <> -1 Then
                    objGrid.set_MergeCol(iPrev, True)
                End If
            End If

        End If

    End Sub


    ''' <summary>
    ''' Returns the index of the first column of the flex grid whose header (the text in row 0),
    ''' wrapped in square brackets, equals strFieldName, or -1 when none matches or the grid has no
    ''' columns. The DB_ field constants already carry the brackets, so a header "Object GUID"
    ''' matches DB_OBJECT_GUID_FIELD "[Object GUID]".
    ''' </summary>
    Public Function IsFieldPresentInGrid(ByRef objGrid As Object, strFieldName As String) As Short

        Dim iCol As Short
        IsFieldPresentInGrid = -1
        For iCol = 0 To objGrid.get_Cols() - 1
            If ("[" & objGrid.get_TextMatrix(0, iCol) & "]") = strFieldName Then
                IsFieldPresentInGrid = iCol
                Exit For
            End If
        Next

    End Function

    ''' <summary>
    ''' Exact string match against the nine bracketed date field names. For example, "[Created]"
    ''' gives True, while "Created" without brackets gives False.
    ''' </summary>
    Public Function IsDateField(strFieldName As String) As Boolean
        Select Case strFieldName
            Case DB_DATE_FIELD_CREATED, DB_DATE_FIELD_MODIFIED, DB_DATE_FIELD_DELETED, DB_DATE_FIELD_LAST_LOGON, DB_DATE_FIELD_LAST_LOGOFF, DB_DATE_FIELD_PWD_LAST_SET_DATE, DB_DATE_FIELD_PWD_EXPIRY_DATE, DB_DATE_FIELD_ACCOUNT_EXPIRATION_DATE, DB_DATE_FIELD_LAST_BAD_LOGON
                IsDateField = True
            Case Else
                IsDateField = False
        End Select
    End Function

    ''' <summary>
    ''' True for twelve bracketed field names, including telephone, other phone numbers, zip/postal
    ''' code, employee ID and number, and the two USN fields. The choice rests on the field name
    ''' alone, not on what the values contain.
    ''' </summary>
    Public Function IsNumericField(strFieldName As String) As Boolean
        Select Case strFieldName
            Case DB_PRECEDENCE_FIELD, DB_MINIMUM_PASSWORD_LENGTH_FIELD, DB_PASSWORD_HISTORY_LENGTH_FIELD, DB_ACCOUNT_LOCKOUT_THRESHOLD_FIELD, DB_PSO_PRECEDENCE_FIELD, DB_USN_CREATED, DB_USN_MODIFIED, DB_EMPLOYEE_ID, DB_EMPLOYEE_NUMBER, DB_TELEPHONE_NUMBER, DB_PHONE_NUMBERS_OTHERS, DB_ZIPORPOSTAL_CODE
                IsNumericField = True
            Case Else
                IsNumericField = False
        End Select
    End Function

    ''' <summary>
    ''' True only for the domain functional level, forest functional level, group scope and group
    ''' type fields; any other name, bracketed or not, gives False.
    ''' </summary>
    Public Function IsEqualsORNotEqualField(strFieldName As String) As Boolean
        Select Case strFieldName
            Case DB_DOMAIN_FUNCTIONAL_LEVEL, DB_FOREST_FUNCTIONAL_LEVEL, DB_GROUP_SCOPE, DB_GROUP_TYPE
                IsEqualsORNotEqualField = True
            Case Else
                IsEqualsORNotEqualField = False
        End Select
    End Function
    ''' <summary>
    ''' Appends strText to the end of a late-bound rich text control in bold and in TextColor, then
    ''' leaves the insertion point at the new end with plain ControlText formatting, so later
    ''' appends or typing are not bold. TextColor is passed ByRef but only read.
    ''' </summary>
    Public Sub SetAsBoldText(ByRef TextBox As Object, strText As String, ByRef TextColor As System.Drawing.Color)

        'Go to end of Textbox input
        TextBox.SelectionStart = Len(TextBox.Text)

        'Now set this text to bold and of given color
        TextBox.SelectionColor = TextColor

        ' FontChangeBold returns a copy of the current font with Bold changed. Colour and font
        ' must be set before the text is inserted, because inserted text takes the selection
        ' formatting in force at that moment.
        TextBox.SelectionFont = VB6.FontChangeBold(TextBox.SelectionFont, True)
        ' The selection is empty and sits at the end, so assigning SelectedText appends strText
        ' rather than replacing existing text.
        TextBox.SelectedText = strText

        'now again set the text to Normal font and In Black color
        TextBox.SelectionStart = Len(TextBox.Text)
        ' The insertion point is moved past the new text before switching bold off, so the reset
        ' applies to what comes next and leaves the bold text unchanged.
        TextBox.SelectionFont = VB6.FontChangeBold(TextBox.SelectionFont, False)
        TextBox.SelectionColor = System.Drawing.SystemColors.ControlText

    End Sub

    ''' <summary>
    ''' Same append as SetAsBoldText, but with the formatting reset to non-bold ControlText before
    ''' inserting. The last line moves the insertion point past the appended text.
    ''' </summary>
    Public Sub SetAsNormalText(ByRef TextBox As Object, strText As String)
        TextBox.SelectionStart = Len(TextBox.Text)
        TextBox.SelectionFont = VB6.FontChangeBold(TextBox.SelectionFont, False)
        TextBox.SelectionColor = System.Drawing.SystemColors.ControlText
        TextBox.SelectedText = strText
        TextBox.SelectionStart = Len(TextBox.Text)
    End Sub

    ''' <summary>
    ''' MAX_PATH is the Win32 path buffer length. A caller of SHGetPathFromIDList pads its string to
    ''' this many characters; the call returns non-zero on success, and the path ends at the first
    ''' null character.
    ''' </summary>
    Public Const MAX_PATH = 260S
    Public Const BIF_RETURNONLYFSDIRS = 1S
    ''' <summary>
    ''' Frees memory allocated by the COM task allocator, such as an item ID list returned by a
    ''' shell folder browse, once its path has been read.
    ''' </summary>
    Public Declare Sub CoTaskMemFree Lib "ole32.dll" (ByVal hMem As Integer)
    Public Declare Function SHGetPathFromIDList Lib "shell32" (ByVal pidList As Integer, ByVal lpBuffer As String) As Integer
    '===================
    Public Structure BrowseFolderInfo
        Dim hWndOwner As Integer
        Dim pIDLRoot As Integer
        Dim pszDisplayName As Integer
        Dim lpszTitle As Integer
        Dim ulFlags As Integer
        Dim lpfnCallback As Integer
        Dim lParam As Integer
        Dim iImage As Integer
    End Structure
    Public Structure GridPoint
        Dim X As Integer
        Dim Y As Integer
    End Structure

    Public Const INVALID_FILE_NAME_CHARS As String = "\ / : * ? "" < > |"

    '=================== SCHEDULE REPORTING EXCLUSIVE =====================
    Public Declare Function GetInputState Lib "user32" () As Integer
    ''' <summary>
    ''' Passing a window handle suspends drawing of that window; passing 0 releases the lock. Each
    ''' lock needs a matching release.
    ''' </summary>
    Public Declare Function LockWindowUpdate Lib "user32" (ByVal hwndLock As Integer) As Integer
    Public Declare Function ReleaseCapture Lib "user32" () As Integer



    ''' <summary>
    ''' ANSI buffer call: the caller passes a pre-sized string and its length, and the return value
    ''' is the number of characters written.
    ''' </summary>
    Public Declare Function GetSystemWindowsDirectory Lib "kernel32" Alias "GetSystemWindowsDirectoryA" (ByVal lpBuffer As String, ByVal nSize As Integer) As Integer
    ''' <summary>
    ''' Returns 0 when the variable does not exist. When the buffer is too small it returns the size
    ''' needed instead, so a result larger than nSize means the call must be repeated with a larger
    ''' buffer.
    ''' </summary>
    Public Declare Function GetEnvironmentVariable Lib "kernel32" Alias "GetEnvironmentVariableA" (ByVal lpName As String, ByVal lpBuffer As String, ByVal nSize As Integer) As Integer
    Public Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByRef lParam As Long) As Integer
    ''' <summary>
    ''' Used with GWL_STYLE (-16) to read a window's style bits. A window is disabled when (style
    ''' And WS_DISABLED) is non-zero.
    ''' </summary>
    Public Declare Function GetWindowLong Lib "user32" Alias "GetWindowLongA" (ByVal hwnd As Integer, ByVal nIndex As Integer) As Integer
    Public Declare Function EnableWindow Lib "user32" (ByVal hwnd As Integer, ByVal fEnable As Integer) As Integer
    Public Const TV_FIRST As Short = &H1100
    ''' <summary>
    ''' TV_FIRST + 25 is &amp;H1119 (4377), the tree-view message that returns the handle of the
    ''' control's tooltip window.
    ''' </summary>
    Public Const TVM_GETTOOLTIPS As Integer = TV_FIRST + 25
    Public Const GWL_STYLE As Short = (-16)
    Public Const WS_DISABLED As Integer = &H8000000

    ''' <summary>
    ''' Fields rather than Const because Color values cannot be constants. Being public, any code
    ''' can reassign them, and the change applies everywhere they are read.
    ''' </summary>
    Public CELL_HIGHLIGHT_BACK_COLOR As System.Drawing.Color = System.Drawing.Color.Yellow
    Public CELL_DEFAULT_BACK_COLOR As System.Drawing.Color = System.Drawing.SystemColors.Window
    ' ******************************************************************************************
    ' *                               SHARED CONSTANTS                                         *
    ' ******************************************************************************************
    Public Const RESOURCE_NAME_VOLATILE_SCHEDULE_INFO As String = "TempScheduleInfo"
    Public Const RESOURCE_NAME_AD_ENUMERATION = "ADEnum"
    Public Const RESOURCE_NAME_EVRENO_SETTINGS = "Settings"
    Public Const RESOURCE_NAME_DOMAIN_LIST = "DomainList"
    Public Const RESOURCE_NAME_SERVER_LIST = "ServerList"
    Public Const RESOURCE_NAME_EVALUATION_SETTINGS = "EvalSettings"
    Public Const RESOURCE_NAME_PERMISSIONS_REPORTS = "PermissionsReports"
    Public Const APP_START_UP_SHOWTIPS = "ShowTips"
    Public Const APP_START_UP_SHOW_ACTION_PANE = "ShowActionPane"
    Public Const APP_START_UP_AUTO_HIDE_MODE = "AutoHideMode"
    Public Const APP_START_UP_ACTION_PANE_ALERT = "ActionPaneAlertMSG"
    Public Const APP_START_UP_SAVE_CUSTOM = "SaveCustomViewSettings"
    Public Const APP_START_UP_SHOW_EDITIONS = "ShowEditionsInfo"

    Public Const RESOURCE_NAME_CUSTOMQUERY = "CustomQuery"

    'Sort Order Enumeration
    Public Enum SortOrder
        ''' <summary>
        ''' Unknown is -1, so an unassigned SortOrder holds 0 and reads as ascending.
        ''' </summary>
        SortOrderUnknown = -1
        SortOrderAscending = 0
        SortOrderDescending = 1
    End Enum

    'AD Object Retrieval Mode enumeration >> .NET API based or ADSI Based
    Public Enum ReportDataSource
        ARKModeNETAPIReports = 0
        ARKModeADReports = 1
    End Enum

    ' ******************************************************************************************
    ' *                                        SECURITY REPORT  CONSTATNTS                         *
    ' ******************************************************************************************

    'Permission report Types
    Public Enum PermissionsReportType2
        ''' <summary>
        ''' Same 0, 1, 2 numbering as BuiltinSecurityReportType.
        ''' </summary>
        PermissionsReportTypeUnknown = 0
        PermissionsReportTypeSecurity = 1
        PermissionsReportTypeAuditing = 2
    End Enum

    ''' <summary>
    ''' Starts at 1, so a variable of this type that was never assigned holds 0, which matches no
    ''' member.
    ''' </summary>
    Friend Enum PermissionsDisplayMode
        ShowAll = 1
        ShowPermissionsOnlyForBSP = 2
    End Enum

    Public Enum MonikerType2
        MonikerTypeLDAP = 0
        MonikerTypeGC = 1
    End Enum

    Public Enum DialogButton
        DialogButtonClose = 0
        DialogButtonStart = 1
    End Enum

    ''' <summary>
    ''' Numbered from 1, so 0 matches no member and indicates a disposition that was never set.
    ''' </summary>
    Public Enum RfcDisposition
        rfcDispositionCreateNew = 1
        rfcDispositionEditExisting = 2
        rfcDispositionCreateNewFromArray = 3
    End Enum
    Public Enum RfcDialogResult
        rfcDialogResultCancel = 0
        rfcDialogResultOK = 1
    End Enum

    ''' <summary>
    ''' The two values are separate bits and can be combined; both together give 3.
    ''' </summary>
    Public Enum ObjectSelectionFlags
        ObjectSelectionTypeFlagContainerMembers = 1
        ObjectSelectionTypeFlagSystemObjects = 2
    End Enum
    Public Enum ExportOrViewAction
        ShowExportDialog = 0
        ShowReportViewWindow = 1
    End Enum

    Public Enum FilterMode
        FilterModeNone = 0
        FilterModeNew = 1
        FilterModeEdit = 2
    End Enum


    ''' <summary>
    ''' Numbered like ADO's CursorLocationEnum: 2 for server-side and 3 for client-side cursors.
    ''' </summary>
    Public Enum CursorLocation
        adUseServer = 2
        adUseClient = 3
    End Enum

    Public Enum GridResizeMode
        GridResizeFixedRowOnly = 0
        GridResizeAllRows = 1
        GridResizeSpecifiedColumn = 2
        GridResizeAllColumns = 3
    End Enum

    '"Data Sort"
    Public Enum GridSortMode
        ''' <summary>
        ''' After gridSortNone, each sort kind comes as an ascending/descending pair on consecutive
        ''' values, with ascending odd and descending even; for example, numeric ascending is 3 and
        ''' numeric descending is 4.
        ''' </summary>
        gridSortNone = 0
        gridSortStringNoCaseAscending = 1
        gridSortStringNoCaseDescending = 2
        gridSortNumericAscending = 3
        gridSortNumericDescending = 4
        gridSortGenericAscending = 5
        gridSortGenericDescending = 6
    End Enum


    'Insight Report Constants
    Public Enum InsightViewType
        InsightRepViewTypeUnknown = -1
        InsightRepViewTypeInsightReport = 0
        InsightRepViewTypeInsightItemDetail = 1
    End Enum

    'AD Object Enumeration record set state
    Public Enum ConnectionState2
        ''' <summary>
        ''' States are bit flags in the ADO numbering and combine with Or; for example, an open
        ''' connection that is executing reads as 1 Or 4 = 5, so a test for open must use And rather
        ''' than equality.
        ''' </summary>
        adStateClosed = &H0
        adStateOpen = &H1
        adStateConnecting = &H2
        adStateExecuting = &H4
        adStateFetching = &H8
    End Enum

    ''' <summary>
    ''' Uses ADO's LockTypeEnum numbering, 1 to 4.
    ''' </summary>
    Public Enum LockType
        adLockReadOnly = &H1
        adLockPessimistic = &H2
        adLockOptimistic = &H3
        adLockBatchOptimistic = &H4
    End Enum

    ''' <summary>
    ''' Uses ADO's CursorTypeEnum numbering, from forward-only (0) to static (3).
    ''' </summary>
    Public Enum CursorType
        adOpenForwardOnly = 0
        adOpenKeyset = &H1
        adOpenDynamic = &H2
        adOpenStatic = &H3
    End Enum

    ''' <summary>
    ''' Option bits in ADO's numbering that combine with Or; for example, asynchronous execute plus
    ''' asynchronous fetch is &amp;H10 Or &amp;H20 = &amp;H30.
    ''' </summary>
    Public Enum AsyncExecuteOptions
        adAsyncExecute = &H10
        adAsyncFetch = &H20
        adAsyncFetchNonBlocking = &H40
        adExecuteNoRecords = &H80
        adExecuteStream = &H400
    End Enum

    Public Enum TreeviewReportType
        TreeviewReportTypeADObjectReports = 0
        TreeviewReportTypeADSummaryReports = 1
        TreeviewReportTypeInsightReports = 2
        TreeviewReportTypeQuickReports = 3
        TreeviewReportTypeCustomQuickReports = 4
    End Enum

    ''' <summary>
    ''' A wizard page supplies three steps: set up its controls, fill them, and validate. ValidateUI
    ''' returns whether the page's input is acceptable. The interface itself imposes no call order.
    ''' </summary>
    Public Interface IWizardPage
        Sub InitializeUI()

        Sub FillUI()

        Function ValidateUI() As Boolean
    End Interface

    ''' <summary>
    ''' Integer-only is 0, so an unassigned TextBoxInputMode variable restricts input to integers
    ''' rather than meaning None.
    ''' </summary>
    Friend Enum TextBoxInputMode
        TextBoxAllowsOnlyInteger = 0
        None = 1
    End Enum

End Module
End Namespace
