' Shared constants, enums and a few mutable globals for the EvrenoReporting code. Because the
' Module's members are promoted to the namespace, callers use the names without the module prefix.
' The strings fall into families that are matched against stored or displayed text: category IDs,
' filter operators, object display and class names, bracketed SQL field names, tab captions,
' report statuses, database file names and resource names. Several enums reuse ADO's numeric
' values, and the insight init flags are bits that can be combined. Two public fields
' (DEFAULT_*_OFFSET_TYPE and gstrAppPath) are process-wide state that any caller can change. Two
' empty classes with COM ProgIDs are declared after the namespace block ends.
Option Strict Off
Option Explicit On

Imports EVRENOManager60
Imports System.Runtime.Serialization.Formatters.Soap		'To support SOAP serialization
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.IO		'To support GZip
Imports System.Data.SqlClient	'To support querying SQL Server Table
Imports MelteRio
Imports VB = Microsoft.VisualBasic

Namespace Global.EvrenoReporting
''' <summary>
''' Members of a Module are promoted to the namespace, so code in EvrenoReporting can use these names
''' without the module prefix.
''' </summary>
Module EvrenoConstants

#Region "Constants..."

    '	*******************************************************	
    '					Permissions Report Category IDs
    '	*******************************************************
    Public Const PERMISSIONS_REPORT_CATEGORY_ID_SECURITY As String = "PermissionsReport1"
    ''' <summary>
    ''' The security and auditing IDs differ only in their last digit, so compare against these
    ''' constants rather than prefixes; "PermissionsReport" alone matches both.
    ''' </summary>
    Public Const PERMISSIONS_REPORT_CATEGORY_ID_AUDITING As String = "PermissionsReport2"

    '	*******************************************************
    '					Builtin Report Category IDs
    '	*******************************************************
    Public Const BUILTIN_REPORT_CATEGORY_ID_SECURITY As String = "BRSecurityReport1"
    ''' <summary>
    ''' Same pattern as the permissions IDs: only the trailing 1 or 2 tells security from auditing.
    ''' </summary>
    Public Const BUILTIN_REPORT_CATEGORY_ID_AUDITING As String = "BRSecurityReport2"


    '	*******************************************************
    '					Common Filter Operators
    '	*******************************************************
    Public Const FILTER_OPERATOR_STARTS_WITH As String = "starts with"
    ''' <summary>
    ''' Each positive operator has a negated partner. Matching on these phrases is exact text, so
    ''' changing the wording breaks any stored filter that uses the old phrase.
    ''' </summary>
    Public Const FILTER_OPERATOR_ENDS_WITH As String = "ends with"
    Public Const FILTER_OPERATOR_DOES_NOT_START_WITH As String = "does not start with"
    Public Const FILTER_OPERATOR_DOES_NOT_END_WITH As String = "does not end with"
    Public Const FILTER_OPERATOR_CONTAINS As String = "contains"
    Public Const FILTER_OPERATOR_DOES_NOT_CONTAIN As String = "does not contain"

    '	*******************************************************
    '					Object Display Names
    '	*******************************************************
    Public Const OBJECT_DISPLAY_NAME_DOMAINS As String = "Domain"
    ''' <summary>
    ''' Display names are mostly plural, with spaces, for the UI. The Domains entry is singular and
    ''' equals its class name.
    ''' </summary>
    Public Const OBJECT_DISPLAY_NAME_ORGANIZATIONAL_UNITS As String = "Organizational Units"
    Public Const OBJECT_DISPLAY_NAME_COMPUTER_ACCOUNTS As String = "Computer Accounts"
    Public Const OBJECT_DISPLAY_NAME_SITES As String = "Sites"
    Public Const OBJECT_DISPLAY_NAME_USERS As String = "Users"
    Public Const OBJECT_DISPLAY_NAME_GROUPS As String = "Groups"
    Public Const OBJECT_DISPLAY_NAME_CONTACTS As String = "Contacts"
    Public Const OBJECT_DISPLAY_NAME_RSOP As String = "RSoP"
    Public Const OBJECT_DISPLAY_NAME_GPOS As String = "Group Policy Objects"
    Public Const OBJECT_DISPLAY_NAME_WMI_FILTERS As String = "WMI Filters"
    Public Const OBJECT_DISPLAY_NAME_PSOS As String = "Password Settings Objects"
    Public Const OBJECT_DISPLAY_NAME_STARTER_GPOS As String = "Starter GPOs"
    Public Const OBJECT_DISPLAY_NAME_FOREIGN_SECURITY_PRINCIPALS As String = "Foreign Security Principals"

    '	*******************************************************
    '					Object Class Names
    '	*******************************************************
    Public Const OBJECT_CLASS_NAME_DOMAINS As String = "Domain"
    ''' <summary>
    ''' Class names are single PascalCase words. The RSoP class name adds "Report", so display and
    ''' class names cannot be converted into each other by a rule and must be paired by constant.
    ''' </summary>
    Public Const OBJECT_CLASS_NAME_ORGANIZATIONAL_UNITS As String = "OrganizationalUnit"
    Public Const OBJECT_CLASS_NAME_COMPUTER_ACCOUNTS As String = "ComputerAccount"
    Public Const OBJECT_CLASS_NAME_SITES As String = "Site"
    Public Const OBJECT_CLASS_NAME_USERS As String = "User"
    Public Const OBJECT_CLASS_NAME_GROUPS As String = "Group"
    Public Const OBJECT_CLASS_NAME_CONTACTS As String = "Contact"
    Public Const OBJECT_CLASS_NAME_RSOP As String = "RSoPReport"
    Public Const OBJECT_CLASS_NAME_GPOS As String = "GroupPolicyObject"
    Public Const OBJECT_CLASS_NAME_WMI_FILTERS As String = "WMIFilter"
    Public Const OBJECT_CLASS_NAME_PSOS As String = "PasswordSettingsObject"
    Public Const OBJECT_CLASS_NAME_STARTER_GPOS As String = "StarterGPO"
    Public Const OBJECT_CLASS_NAME_FOREIGN_SECURITY_PRINCIPALS As String = "ForeignSecurityPrincipal"

    '	*******************************************************
    '					Database Field Names
    '	*******************************************************
    Public Const DB_DOMAIN_NAME_FIELD As String = "[DomainName]"
    ''' <summary>
    ''' Every field name carries its own square brackets, so it can be spliced straight into SQL
    ''' even when the column name has spaces, such as the FQDN column.
    ''' </summary>
    Public Const DB_HOST_NAME_FIELD As String = "[HostName]"
    Public Const DB_FQDN_FIELD As String = "[Fully qualified domain name of object]"
    Public Const DB_OBJECT_NAME_FIELD As String = "[Object Name]"
    Public Const DB_ACCOUNT_NAME_FIELD As String = "[Name]"
    ''' <summary>
    ''' Differs from DB_DOMAIN_NAME_FIELD only by the space ("[Domain Name]" vs "[DomainName]"): the
    ''' same value under a report display column name.
    ''' </summary>
    Public Const DB_DOMAIN_NAME_REPORT_DISPLAY_FIELD As String = "[Domain Name]"
    ''' <summary>
    ''' The doubled quote inside """" yields one quote character, so the value is the nine
    ''' characters \ / : * ? " &lt; &gt; |, the characters Windows forbids in file names.
    ''' </summary>
    Public Const FILE_NAME_INVALID_CHARACTERS As String = "\/:*?" & """" & "<>|"

    '	*******************************************************
    '					Insight Init Flags
    '	*******************************************************
    Public Const INSIGHT_INITFLAG_SET_BASIC_INFO As Short = 1
    ''' <summary>
    ''' Bit flags: each value is a distinct power of two, so they combine into one Short and are
    ''' tested with And.
    ''' </summary>
    Public Const INSIGHT_INITFLAG_SET_DEFAULT_PARAMS As Short = 2
    Public Const INSIGHT_INITFLAG_SET_PARAM_INFO As Short = 4
    Public Const INSIGHT_INITFLAG_SET_PRIMARY_REPORT_INFO As Short = 8
    Public Const INSIGHT_INITFLAG_SET_SOURCE_SQL_WITH_PARAM_INFO As Short = 16
    Public Const INSIGHT_INITFLAG_SET_REPORT_ITEM_DISPLAY_SQL As Short = 32
    Public Const INSIGHT_INITFLAG_SET_REPORT_ITEM_DETAIL_SQL_WITH_PARAM_INFO As Short = 64
    ''' <summary>
    ''' 127 is 1+2+4+8+16+32+64, so every one of the seven flags is set.
    ''' </summary>
    Public Const INSIGHT_INIT_ALL As Short = 127
    ''' <summary>
    ''' Built with + instead of Or; this is equivalent only because the three values are distinct
    ''' bits: 4 + 16 + 64 = 84.
    ''' </summary>
    Public Const INSIGHT_INIT_PARAM_INFO As Short = INSIGHT_INITFLAG_SET_PARAM_INFO + INSIGHT_INITFLAG_SET_SOURCE_SQL_WITH_PARAM_INFO + INSIGHT_INITFLAG_SET_REPORT_ITEM_DETAIL_SQL_WITH_PARAM_INFO

    '	*******************************************************
    '					Insight Parameter Names
    '	*******************************************************
    Public Const PARAMETER_NAME_FROM As String = "From"
    Public Const PARAMETER_NAME_TO As String = "To"
    ''' <summary>
    ''' The count parameter is named just "N", so lookups by parameter name must match that single
    ''' letter exactly.
    ''' </summary>
    Public Const PARAMETER_NAME_COUNT As String = "N"
    Public Const PARAMETER_NAME_CONTAINER As String = "Container Name"
    ''' <summary>
    ''' Spelled as one word with a lowercase "s"; lookups compare against this exact text.
    ''' </summary>
    Public Const PARAMETER_NAME_INCLUDE_SUBCONTAINERS As String = "Includesubcontainers"

    '	*******************************************************
    '					Insight Parameter Default Offsets
    '	*******************************************************
    Public DEFAULT_TIME_STAMP_DATE_OFFSET_TYPE As Short = 0
    ''' <summary>
    ''' A negative offset, paired with the offset type above.
    ''' </summary>
    Public Const DEFAULT_TIME_STAMP_DATE_OFFSET As Short = -7
    ''' <summary>
    ''' Also a mutable field. Its type is 1 where the time stamp type is 0, so the two defaults use
    ''' different offset types.
    ''' </summary>
    Public DEFAULT_USER_LOGON_DATE_OFFSET_TYPE As Short = 1
    Public Const DEFAULT_USER_LOGON_DATE_OFFSET As Short = -1

    '	*******************************************************
    '					Insight Report Error 
    '	*******************************************************
    Public Const INSIGHT_REPORT_ERROR_ALERT As String = "Data for some of the Insight report(s) has not been collected yet. Data Collection will now start. This may take several minutes to complete depending on number of objects in the directory. " & vbNewLine & vbNewLine & "Do you wish to proceed?"

    '	*******************************************************
    '					Insight Dashboard Time Interval Types
    '	*******************************************************
    Public Enum DateInterval
        ''' <summary>
        ''' No explicit values, so the members are 0, 1 and 2 in order. This name matches
        ''' Microsoft.VisualBasic.DateInterval; the library enum stays reachable as VB.DateInterval
        ''' through the alias import.
        ''' </summary>
        DateIntervalDay
        DateIntervalMonth
        DateIntervalQuarter
    End Enum

    ''' <summary>
    ''' Value 1 is skipped, so code must not assume the members are consecutive or cast loop
    ''' counters to this enum.
    ''' </summary>
    Public Enum TabOption
        AllTabs = 0
        FailedTabs = 2
        CollectOnlyTabs = 3
    End Enum
    ''' <summary>
    ''' As with TabOption, value 1 has no member.
    ''' </summary>
    Public Enum TabListOption
        ListSummary = 0
        ListPropertyNames = 2
        ListInsightPropertyNames = 3
    End Enum
    ''' <summary>
    ''' Only two values exist: -1 as the unknown sentinel and 3.
    ''' </summary>
    Public Enum ReportType
        UnknownReport = -1
        MultiDomainReport = 3
    End Enum
    Public Enum eGetTabNames
        ALL_TABS = 0
        PERMISSION_ENTRIES_TABS = 2
    End Enum
    ''' <summary>
    ''' Only the error level is defined, at 0.
    ''' </summary>
    Public Enum LogLevels
        lvlError = 0
    End Enum
    ''' <summary>
    ''' Jet engine type of the current file format (Jet 4.0). A database of an older type needs compacting.
    ''' </summary>
    Public Const DB_INFO_EVRENO_COMPACT_DATABASE_REQD As Short = 5

    'Functions that wrap Win32 API
    Declare Function GetInputState Lib "user32" () As Integer

    '	*******************************************************
    '					Insight Report Top Number 
    '	*******************************************************
    Public Const TOP_VALUE As Short = 5
    '	*******************************************************
    '					Property Tab Names
    '	*******************************************************
    'Common tabs
    Public Const TAB_NAME_GENERAL As String = "General"
    ''' <summary>
    ''' Tab names are captions matched as text, so two constants with the same text cannot be told
    ''' apart by name.
    ''' </summary>
    Public Const TAB_NAME_MANAGED_BY As String = "Managed By"
    Public Const TAB_NAME_OBJECT As String = "Object"
    Public Const TAB_NAME_SECURITY As String = "Security"
    Public Const TAB_NAME_AUDITING As String = "Auditing"
    Public Const TAB_NAME_GROUP_POLICY As String = "Group Policy"
    Public Const TAB_NAME_DELEGATED_PERMISSIONS As String = "Delegated Permissions"
    Public Const TAB_NAME_INSIGHT_SUMMARY As String = "Insight Summary"
    Public Const TAB_NAME_INSIGHT_DETAIL As String = "Insight Details"

    'Group tabs
    Public Const TAB_NAME_MEMBERS As String = "Members"
    Public Const TAB_NAME_MEMBER_OF As String = "Member Of"

    'Computer account tabs
    Public Const TAB_NAME_OPERATING_SYSTEM As String = "Operating System"
    Public Const TAB_NAME_LOCATION As String = "Location"

    'User tabs
    Public Const TAB_NAME_ADDRESS As String = "Address"
    Public Const TAB_NAME_TELEPHONES As String = "Telephones"
    Public Const TAB_NAME_ORGANIZATION As String = "Organization"
    Public Const TAB_NAME_PASSWORD As String = "Password"
    Public Const TAB_NAME_ACCOUNT_LOCKOUT As String = "Account Lockout"
    Public Const TAB_NAME_KERBEROS As String = "Kerberos"

    'GPO tabs
    Public Const TAB_NAME_AUDIT As String = "Audit"
    Public Const TAB_NAME_USER_RIGHTS_ASSIGNMENT As String = "User Rights Assignment"
    ''' <summary>
    ''' Written as one word, unlike the spaced captions around it.
    ''' </summary>
    Public Const TAB_NAME_EVENT_LOG As String = "EventLog"
    Public Const TAB_NAME_RESTRICTED_GROUPS As String = "Restricted Groups"
    Public Const TAB_NAME_SYSTEM_SERVICES As String = "System Services"
    Public Const TAB_NAME_REGISTRY As String = "Registry"
    Public Const TAB_NAME_FILE_SYSTEM As String = "File System"
    Public Const TAB_NAME_IP_SECURITY As String = "IP Security"
    Public Const TAB_NAME_RSOP_GPOS As String = "RSoP GPOs"
    Public Const TAB_NAME_RSOP_GPLINKS As String = "RSoP GPLinks"

    'Contact tabs
    Public Const TAB_NAME_ACCOUNT As String = "Account"
    Public Const TAB_NAME_PROFILE As String = "Profile"
    Public Const TAB_NAME_ADDITIONAL_ACCOUNT_INFO As String = "Additional Account Info"

    'Other tabs
    Public Const TAB_NAME_DELETED_OBJECTS As String = "Deleted Objects"
    Public Const TAB_NAME_ADDITIONAL_ATTRIBUTES As String = "Additional Attributes"
    Public Const TAB_NAME_DIAL_IN As String = "Dial-in"
    'Insight Report page tabs
    Public Const TAB_NAME_QUERIES As String = "Queries"

    'PSO tabs
    Public Const TAB_NAME_SECURITY_FILTERING As String = "Security Filtering"
    Public Const TAB_NAME_LINKS As String = "Links"
    Public Const TAB_NAME_SOM_LINKS As String = "SOM Links"
    Public Const TAB_NAME_SECURITY_PERMISSIONS As String = "Security Permissions"
    Public Const TAB_NAME_AUDITING_PERMISSIONS As String = "Auditing Permissions"
    Public Const TAB_NAME_LOCKOUT_SETTINGS As String = "Lockout Settings"
    Public Const TAB_NAME_PASSWORD_SETTINGS As String = "Password Settings"
    Public Const TAB_NAME_EFFECTIVE_PSO As String = "Effective PSO"
    ''' <summary>
    ''' Holds the same text as TAB_NAME_COMMENT, so a comparison against "Comment" cannot
    ''' distinguish the GPO comment tab from the general one.
    ''' </summary>
    Public Const TAB_NAME_GPO_COMMENT As String = "Comment"

    'Comment Tab 
    Public Const TAB_NAME_COMMENT As String = "Comment"

    'Delegation Tab
    Public Const TAB_NAME_DELEGATION As String = "Delegation"

    '	*******************************************************
    '					Report Related Constants
    '	*******************************************************
    Public Const REPORT_FIELD_LEN As Short = 90

    '	*******************************************************
    '					Report Status Related Constants
    '	*******************************************************
    Public Const REPORT_STATUS_NOT_COLLECTED As String = "Not collected"
    Public Const REPORT_STATUS_COLLECTED As String = "Done"
    Public Const REPORT_STATUS_CANCELED As String = "Canceled"
    Public Const REPORT_STATUS_ERROR As String = "Error"
    ''' <summary>
    ''' One-letter codes stored in the database, pairing with "Done", "Canceled" and "Error" above.
    ''' "Not collected" has no stored code among these constants.
    ''' </summary>
    Public Const DB_REPORT_STATUS_COLLECTED As String = "D"
    Public Const DB_REPORT_STATUS_CANCELED As String = "C"
    Public Const DB_REPORT_STATUS_ERROR As String = "E"
#End Region

#Region "User-Defined Types..."

	''' <summary>
	''' -1 marks an unset choice, which keeps 0 free for a real option (entire domain).
	''' </summary>
	Public Enum ScanOption
		ScanOptionUnknown = -1
		ScanOptionEntireDomain = 0
		ScanOptionSelectedContainers = 1
	End Enum


	''' <summary>
	''' Values are powers of two (1 to 16) so they can be Or'ed together. Each explanatory comment
	''' below sits under the member it describes; for example, the fixed yyyy-mm-dd note belongs to
	''' the ANSI string flag.
	''' </summary>
	Public Enum FilterFormatFlags
		FCP_FLAG_DATE_VALUE_FORMAT_DATE = 1
		'Regiona setting dependent (format depends upon the regional settings of the machine
		FCP_FLAG_DATE_VALUE_FORMAT_ANSI_STRING = 2
		'Regiona setting independent (format is always yyyy-mm-dd hh:mm:ss)
		FCP_FLAG_DATE_VALUE_FORMAT_SQL_COMPATIBLE = 4
		'Resulting string shall be SQL compatible (for example, ANSI string will be enclosed between '#...#')
		FCP_FLAG_SKIP_PATTERN_OPERATOR_TRANSLATION = 8
		'Do not translate pattern matching operators at any time
		FCP_FLAG_PATTERN_OPERATOR_FORMAT_SQL = 16
		'Translate pattern matching operators from shell style to SQL format
	End Enum
	''' <summary>
	''' Zero is Unknown, so an uninitialised variable of this type reads as unknown.
	''' </summary>
	Public Enum InsightParamType
		ParamTypeUnknown = 0
		ParamTypeDateRangePeriod = 1
		ParamTypeNumericSingleValued = 2
		ParamTypeStringContainerSelection = 3
	End Enum
	''' <summary>
	''' These numeric values are the same as ADO's lock type constants, so they can be passed where
	''' ADO expects those integers.
	''' </summary>
	Public Enum RecordsetLockType
		adLockReadOnly = 1
		adLockPessimistic = 2
		adLockOptimistic = 3
		adLockBatchOptimistic = 4
	End Enum
	''' <summary>
	''' -1 marks no choice yet, as with ScanOption.
	''' </summary>
	Public Enum DomainControllerOption
		DCNameInputOptionUnknown = -1
		DCNameInputOptionSpecifiedDC = 0
		DCNameInputOptionSelectedDC = 1
	End Enum
	''' <summary>
	''' Implicit numbering gives Numeric 0, Date 1, ContainerSelection 2. This differs from
	''' InsightParamType (Numeric 2, DateRange 1, Container 3), so casting one enum to the other
	''' gives the wrong member; for example, Numeric 0 becomes ParamTypeUnknown.
	''' </summary>
	Public Enum ParameterType
		ParameterTypeNumeric = 0
		ParameterTypeDate
		ParameterTypeContainerSelection
	End Enum
	''' <summary>
	''' Values match ADO's execute option bits and can be Or'ed together, e.g. 16 Or 128 = 144.
	''' </summary>
	Public Enum ExecuteOptions
		adAsyncExecute = 16
		adAsyncFetch = 32
		adAsyncFetchNonBlocking = 64
		adExecuteNoRecords = 128
		adExecuteStream = 1024
	End Enum
	''' <summary>
	''' Matches ADO object states. Apart from Closed these are bits, so a live state can be a sum
	''' such as 1 + 4 = 5 (open and executing); test them with And rather than =.
	''' </summary>
	Public Enum ConnectionState
		adStateClosed = 0
		adStateOpen = 1
		adStateConnecting = 2
		adStateExecuting = 4
		adStateFetching = 8
	End Enum
	'	*******************************************************
	'					Insight Report Type
	'	*******************************************************
	Public Enum InsightReportType
		''' <summary>
		''' Implicitly numbered 0 to 5 in the order listed, so inserting a member shifts every later
		''' value.
		''' </summary>
		InsightRepTypeReportItem
		InsightRepTypeTotalItemsCount
		InsightRepTypeConditionBasedItemsCount
		InsightRepTypeListOfPropertyNameAndValuePair
		InsightRepTypeConditionBasedPropertyNameAndValuePair
		InsightRepTypeListOfOnlyPropertyValue
	End Enum
	''' <summary>
	''' Explicit values 0 to 8 keep the numbers stable even if members are reordered.
	''' </summary>
	Public Enum ReportListScope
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
	''' <summary>
	''' Uses the same numbers as PermissionsReportType (0 unknown, 1 security, 2 auditing), matching
	''' the 1/2 suffixes of the category IDs.
	''' </summary>
	Public Enum BuiltinReportType
		BuiltinSecurityReportTypeUnknown = 0
		BuiltinSecurityReportTypeSecurity = 1
		BuiltinSecurityReportTypeAuditing = 2
	End Enum
	''' <summary>
	''' Same numbers as ADO's cursor types.
	''' </summary>
	Public Enum CursorType
		adOpenForwardOnly = 0
		adOpenKeyset = 1
		adOpenDynamic = 2
		adOpenStatic = 3
	End Enum
	Public Enum PermissionsReportType
		PermissionsReportTypeUnknown = 0
		PermissionsReportTypeSecurity = 1
		PermissionsReportTypeAuditing = 2
	End Enum
	''' <summary>
	''' ADO cursor location values; ADO defines no member for 1 or 0, which is why the enum starts
	''' at 2.
	''' </summary>
	Public Enum CursorLocation
		adUseServer = 2
		adUseClient = 3
	End Enum
	'*****************************************
	'Filter Condition Data Sequence
	'*****************************************
	Public Enum FilterOutputFormat
		''' <summary>
		''' 0 selects string output and 1 selects array output.
		''' </summary>
		FilterConditionOutputFormatString = 0
		FilterConditionOutputFormatArray = 1
	End Enum
	''' <summary>
	''' Bare file names with no directory part; the extensions differ (.src, .lst, .ark) per
	''' database.
	''' </summary>
	Public Const DB_NAME_SETTINGS_DATABASE As String = "EVRENOSettings.src"
	Public Const DB_NAME_DOMAINS_LIST_DATABASE As String = "EVRENOMain.lst"
	Public Const DB_NAME_AD_ENUMERATION_DATABASE As String = "EVRENOEnum.ark"
	Public Const DB_NAME_TEMP_SCHEDULE_DATABASE As String = "EVRENOTmpScheduleInfo.ark"
	Public Const DB_NAME_CUSTOM_REPORTS_DATABASE As String = "EVRENOCustom.src"
	Public Const DB_NAME_CUSTOM_QUERY_DATABASE As String = "EVRENOCustomQuery.src"
	Public Const DB_NAME_PERMISSIONS_REPORTS_DATABASE As String = "EVRENOPermissionsRpt.src"
	Public Const DB_NAME_BUILTIN_REPORTS_DATABASE As String = "ARKADBRRpt.ark"
	''' <summary>
	''' A public mutable field that starts as Nothing; nothing in this module assigns it, so it must
	''' be set before any code reads it.
	''' </summary>
	Public gstrAppPath As String
	'*******************************************
	'					Resource names
	'*******************************************
	Public Const DATABASE_GROUPS_PREFIX As String = "Grps"
	''' <summary>
	''' "Grps" is a prefix, not a full name; the other constants here are complete resource names.
	''' </summary>
	Public Const RESOURCE_NAME_VOLATILE_SCHEDULE_INFO As String = "TempScheduleInfo"
	Public Const RESOURCE_NAME_AD_ENUMERATION As String = "ADEnum"
	Public Const RESOURCE_NAME_EVRENO_SETTINGS As String = "Settings"
	Public Const RESOURCE_NAME_DOMAIN_LIST As String = "DomainList"
	Public Const RESOURCE_NAME_SERVER_LIST As String = "ServerList"
	Public Const RESOURCE_NAME_PERMISSIONS_REPORTS As String = "PermissionsReports"
	Public Const RESOURCE_NAME_BUILTIN_REPORTS As String = "BuiltinReports"
	Public Const RESOURCE_NAME_CUSTOMQUERY As String = "CustomQuery"
	Public Const RESOURCE_NAME_CUSTOM_REPORTS As String = "CustomReports"
#End Region

End Module

End Namespace

''' <summary>
''' An empty class whose ProgId attribute fixes the COM ProgID used if the class is registered for
''' COM interop. It lies outside the EvrenoReporting namespace block.
''' </summary>
<System.Runtime.InteropServices.ProgId("NTDSServer_NET.NTDSServer")>
Public Class NTDSServer
End Class
''' <summary>
''' Same shape as NTDSServer: no members, only a fixed COM ProgID.
''' </summary>
<System.Runtime.InteropServices.ProgId("NTDSSite_NET.NTDSSite")>
Public Class NTDSSite
End Class
