' Shares constants, enums, interfaces and delegates across the report code, plus Shared helpers
' that locate data folders, log errors, bind to Active Directory and WMI, and query report
' databases. Folder lookups form a chain. WriteToLog gets its default file from CurrentPath, which
' takes its root from RetrieveDataFromConfiguration. That method tests a configuration file whose
' path the private mstrAppdataConfigrationFilePath property builds with CurrentPathofAppData from
' RetrieveDataFromInstallState, then caches. Most helpers report failure as False, Nothing or a
' fallback folder and log instead of throwing; TableExists has no handler of its own.
' attributesCollection stays empty until SetAttributesListForAccountsSearch fills it.
Imports System.Text
Imports System.DirectoryServices
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Runtime.Serialization.Formatters.Soap
Imports EvrenoReporting

Namespace Support
''' <summary>
''' Every member is a constant, an enum, an interface, a delegate or Shared, so callers use
''' Common.Member without creating an instance. The Shared fields below are process-wide and seen by
''' all callers.
''' </summary>
Public Class Common

    ''' <summary>
    ''' Module name written as the first column of log entries by the methods that pass du; the
    ''' other methods pass the same text as a literal.
    ''' </summary>
    Private Const du As String = "EVRENO.Support.Common"
    Public Const COMPANY_SHORT_NAME As String = "Pelvera"
    Public Const PRODUCT_LONG_NAME As String = "Admin Report Kit for Active Directory"
    Public Const PRODUCT_SHORT_NAME As String = "EVRENO"
    Public Const PRODUCT_SHORT_VERSION As String = "8.5"
    Public Const PRODUCT_VERSION_NUMBER As String = "08.5.00"
    ''' <summary>
    ''' Built at compile time from the three constants above. InitializeErrorLog writes it, indented
    ''' by 24 spaces, as the first line of every new log file.
    ''' </summary>
    Public Const DefaultCaption As String = PRODUCT_LONG_NAME + " (" + PRODUCT_SHORT_NAME + ") v" + PRODUCT_SHORT_VERSION
    ''' <summary>
    ''' Written as the third line of the log header, between two dashed rules.
    ''' </summary>
    Public Const COPYRIGHT As String = "Copyright (c) 2006-2014 Pelvera Software Systems Private Limited. All Rights Reserved."
    ''' <summary>
    ''' File name only. WriteToLog joins it to the data folder through CurrentPath whenever the
    ''' caller gives no log file.
    ''' </summary>
    Public Const ERROR_LOG_FILE_NAME As String = "EVRENOErrorLog.Log"
    ''' <summary>
    ''' Subfolder of the install-state data folder; ApplicationSettingsPath puts every settings file
    ''' it resolves inside it.
    ''' </summary>
    Public Const XML_SETTINGS_FOLDER_NAME As String = "Configuration Settings"
    Public Const SERVER_SETTINGS_FILE_NAME As String = "ServerSettings.XML"
    Public Const CONNECTION_MGR_SETTINGS_FILE_NAME As String = "ConnectionMGRSettings.XML"
    Public Const CUSTOMQUERY_SETTINGS_FILE_NAME As String = "CustomQuerySettings.XML"
    Public Const EVRENO_EVAL_RECORD_COUNT As Integer = 10

    Public Const STARTUP_SETTINGS_FILE_NAME As String = "StartupSettings.XML"

    'Permissions Reports
    Public Const PERMISSIONS_REPORT_CATEGORY_NAME_SECURITY As String = "Security Permissions"
    Public Const PERMISSIONS_REPORT_CATEGORY_NAME_AUDITING As String = "Auditing Permissions"

    'Reports
    Public Const BUILTIN_SECURITY_REPPRTS As String = "Security Reports"
    Public Const BUILTIN_AUDITING_REPPRTS As String = "Auditing Reports"
    'Databases
    Public Const DB_NAME_EXTENSION As String = "ark"
    Public Const DB_NAME_DOMAINS_REPORT_DATABASE As String = "domains.ark"
    Public Const DB_NAME_COMPUTER_ACCOUNTS_REPORT_DATABASE As String = "computers.ark"
    Public Const DB_NAME_CONTACTS_REPORT_DATABASE As String = "contacts.ark"
    Public Const DB_NAME_GROUPS_REPORT_DATABASE As String = "groups.ark"
    Public Const DB_NAME_ORGANIZATIONAL_UNITS_REPORT_DATABASE As String = "ous.ark"
    Public Const DB_NAME_RSOP_REPORT_DATABASE As String = "rsop.ark"
    Public Const DB_NAME_SITES_REPORT_DATABASE As String = "sites.ark"
    Public Const DB_NAME_USERS_REPORT_DATABASE As String = "users.ark"
    Public Const DB_NAME_GROUP_POLICY_OBJECTS_REPORT_DATABASE As String = "gpos.ark"
    Public Const DB_NAME_WMI_FILTERS_REPORT_DATABASE As String = "wmifilters.ark"
    ''' <summary>
    ''' This name has a different extension from its neighbours, so it does not end with
    ''' DB_NAME_EXTENSION.
    ''' </summary>
    Public Const DB_NAME_PERMISSIONS_REPORTS_DATABASE As String = "EVRENOPermissionsRpt.src"
    Public Const DB_NAME_PASSWORD_SETTINGS_OBJECTS_REPORT_DATABSE As String = "psos.ark"
    Public Const DB_NAME_STARTER_GPOS_OBJECTS_REPORT_DATABSE As String = "startergpos.ark"
    Public Const DB_NAME_FOREIGN_SECURITY_PRINCIPALS_REPORT_DATABSE As String = "fsps.ark"
    Public Const DB_NAME_QUICK_SECURITY_REPORT_DATABSE As String = "quicksec.ark"
    Public Const DB_NAME_PERMISSIONS_LOAD_DATABASE As String = "permissionsload.ark"
    Public Const DB_NAME_POWERSEARCH_REPORT_DATABASE As String = "powersearch.ark"
    Public Const DB_NAME_TERMINAL_SERVICE_DATABASE As String = "terminalservice.ark"
    Public Const DB_NAME_COMPARE_REPORTS_DATABASE As String = "EVRENOCompareReports.ark"
    Public Const DB_NAME_ACCOUNTSEARCH_REPORT_DATABASE As String = "accountsearch.ark"

    Public Const STANDARD_LICENSE_TYPE As String = "Standard License"
    Public Const ADVANCED_LICENSE_TYPE As String = "Advanced License"
    Public Const CUSTOM_LDAP_QUERIES As String = "<Right click for new query>"

    'Delegation Constants
    Public Const DELEGATION_CONTROL_USER_FULL_CONTROL As Integer = 2 ^ 15
    Public Const DELEGATION_CONTROL_GROUP_FULL_CONTROL As Integer = 2 ^ 16
    Public Const DELEGATION_CONTROL_INETORGPERSON_FULL_CONTROL As Integer = 2 ^ 17
    Public Const DELEGATION_CONTROL_CREATE_DELETE_USER_OBJECTS As Short = 1
    Public Const DELEGATION_CONTROL_USER_READ_WRITE_PWDLASTSET As Short = 2
    Public Const DELEGATION_CONTROL_USER_RESET_PASSWORD As Short = 4
    Public Const DELEGATION_CONTROL_USER_READ_ALL_PROPERTIES As Short = 8
    Public Const DELEGATION_CONTROL_CREATE_DELETE_GROUP_OBJECTS As Short = 16
    Public Const DELEGATION_CONTROL_READ_WRITE_MEMBERS As Short = 32
    Public Const DELEGATION_CONTROL_READ_WRITE_GPOPTIONS As Short = 64
    Public Const DELEGATION_CONTROL_READ_WRITE_GPLINK As Short = 128
    Public Const DELEGATION_CONTROL_GENERATE_RESULTANT_SET_OF_POLICY_PLANNING As Short = 256
    Public Const DELEGATION_CONTROL_GENERATE_RESULTANT_SET_OF_POLICY_LOGGING As Short = 512
    Public Const DELEGATION_CONTROL_INETORGPERSON_READ_WRITE_PWDLASTSET As Short = 2048
    Public Const DELEGATION_CONTROL_INETORGPERSON_RESET_PASSWORD As Short = 4096
    Public Const DELEGATION_CONTROL_INETORGPERSON_READ_ALL_PROPERTIES As Short = 8192
    ''' <summary>
    ''' 1024 fills the gap between 512 and 2048, so the Short flags cover each bit from 1 through
    ''' 16384 exactly once.
    ''' </summary>
    Public Const DELEGATION_CONTROL_CREATE_DELETE_INETORGPERSON_OBJECTS As Short = 1024
    Public Const DELEGATION_CONTROL_CREATE_COMPUTER_OBJECTS As Short = 16384


    ' Constants for LDAP object types
    Public Const LDAP_DISPLAY_NAME_USER As String = "user"
    Public Const LDAP_DISPLAY_NAME_COMPUTER As String = "computer"
    Public Const LDAP_DISPLAY_NAME_CONTACT As String = "contact"
    Public Const LDAP_DISPLAY_NAME_ORGANIZATIONAL_UNIT As String = "organizationalUnit"
    Public Const LDAP_DISPLAY_NAME_GROUP As String = "group"
    Public Const LDAP_DISPLAY_NAME_SITE As String = "site"
    Public Const LDAP_DISPLAY_NAME_DOMAIN As String = "domainDNS"
    ''' <summary>
    ''' Declared without As, so the constant takes the String type of its literal. The DELEGATION_
    ''' text constants further down rely on the same rule.
    ''' </summary>
    Public Const LDAP_DISPLAY_NAME_FOREIGN_SECURITY_PRINCIPALS = "foreignSecurityPrincipal"

    Public Const ERROR_CODE_LOGON_FAILURE As Integer = -2147023570

    Public Const LARGE_INTEGER_NEVER As String = "Never"
    Public Const QUICK_REPORT_NODE_SECURITY As String = "Security"

    Public Const DELEGATION_CREATE_DELETE_AND_MANAGE_USER_ACCOUNTS = "Create, delete, and manage user accounts"
    Public Const DELEGATION_CREATE_DELETE_AND_MANAGE_GROUPS = "Create, delete and manage groups"
    Public Const DELEGATION_RESET_USER_PASSWORDS_AND_FORCE_PASSWORD_CHANGE_AT_NEXT = "Reset user passwords and force password change at next logon"
    Public Const DELEGATION_RESET_USER_PASSWORDS_ON_USER_ACCOUNTS = "Reset user passwords on user accounts (For Windows Server 2000 only)"
    Public Const DELEGATION_READ_ALL_USER_INFORMATION = "Read all user information"
    Public Const DELEGATION_MODIFY_THE_MEMBERSHIP_OF_A_GROUP = "Modify the membership of a group"
    Public Const DELEGATION_JOIN_A_COMPUTER_TO_THE_DOMAIN = "Join a computer to the domain"
    Public Const DELEGATION_MANAGE_GROUP_POLICY_LINKS = "Manage Group Policy links"
    Public Const DELEGATION_GENERATE_RESULTANT_SET_OF_POLICY_PLANNING = "Generate Resultant Set of Policy (Planning)"
    Public Const DELEGATION_GENERATE_RESULTANT_SET_OF_POLICY_LOGGING = "Generate Resultant Set of Policy (Logging)"
    Public Const DELEGATION_CREATE_DELETE_AND_MANAGE_INETORGPERSON_ACCOUNTS = "Create, delete, and manage inetOrgPerson accounts"
    Public Const DELEGATION_RESET_INETORGPERSON_PASSWORDS_AND_FORCE_PASSWORD_CHANGE_AT_NEXT_LOGON = "Reset inetOrgPerson passwords and force password change at next logon"
    Public Const DELEGATION_READ_ALL_INETORGPERSON_INFORMATION = "Read all inetOrgPerson information"
    Public Const DELEGATION_CREATE_DELETE_AND_MANAGE_MSI_WMI_SOM_OBJECTS = "Create, delete, and manage WMI filters (For Windows Server 2008 and its successive versions only)"


    ' Constants for Access Control List Permissions
    Public Const G_FULL_CONTROL As String = "Full Control"
    Public Const G_READ As String = "Read"
    Public Const G_WRITE As String = "Write"
    Public Const G_READ_ALL_PROPERTIES As String = "Read All Properties"
    Public Const G_READ_PERMISSIONS As String = "Read Permissions"
    Public Const G_MODIFY_PERMISSIONS As String = "Modify Permissions"
    Public Const G_MODIFY_OWNER As String = "Modify Owner"

    Public Const G_WRITE_ALL_PROPERTIES As String = "Write all Properties"

    'Extended
    Public Const G_ALL_VALIDATED_WRITES As String = "All Validated Writes"
    Public Const G_ALL_EXTENDED_RIGHTS As String = "All Extended Rights"

    'Creation/Deletion-Specific
    Public Const G_LIST_CONTENTS As String = "List Contents"
    Public Const G_DELETE As String = "Delete"
    Public Const G_DELETE_SUBTREE As String = "Delete SubTree"
    Public Const G_DELETE_ALL_CHILD_OBJECTS As String = "Delete All Child Objects"
    Public Const G_CREATE_ALL_CHILD_OBJECTS As String = "Create All Child Objects"

    '' '' ACL Permissions Report Constants

    'Permission types
    'General Main node : Special Permission
    Public Const PERMISSION_TYPE_GENERAL As String = "Special Permissions"
    Public Const PERMISSION_TYPE_EXTENDED_RIGHTS As String = "Extended-Rights"
    Public Const PERMISSION_TYPE_PROPERTY_SPECIFIC As String = "Property-Specific"
    Public Const PERMISSION_TYPE_CREATION_DELETION_SPECIFIC As String = "Creation/Deletion-Specific"
    Public Const PERMISSION_TYPE_COMMON_TASKS As String = "Common Tasks"
    Public Const PERMISSION_TYPE_ADVANCED As String = "Special(Advanced) Permissions"
    Public Const PERMISSION_TYPE_VALIDATED_WRITES As String = "Validated Writes"
    Public Const PERMISSION_TYPE_BASIC As String = "General Permissions"

    'Durations
    Public Const DURATION_DAYS As String = "day(s)"
    Public Const DURATION_WEEKS As String = "week(s)"
    Public Const DURATION_MONTHS As String = "month(s)"
    Public Const DURATION_YEARS As String = "year(s)"

    'ConfigManger
    Public Const CONFIG_FILE As String = "ARKADCONFIGMANAGER.xml"
    Public Const APPDATA_FOLDER As String = "EVRENO"
    ''' <summary>
    ''' Forms the last folder of the fallback root in RetrieveDataFromInstallState. After
    ''' PRODUCT_SHORT_NAME and one space, it also forms the data folder name in
    ''' RetrieveDataFromConfiguration.
    ''' </summary>
    Public Const APPDATA_FOLDER_VERSION As String = "8.x"

    'Common AD Object names
    Public Const USER_OBJECT As String = "User"
    Public Const GROUP_OBJECT As String = "Group"
    Public Const COMPUTER_OBJECT As String = "Computer"
    Public Const CONTACT_OBJECT As String = "Contact"
    Public Const ORGANIZATIONAL_UNIT_OBJECT As String = "Organizational Unit"

    'Constants for GUID
    Public Const GUID_USER_OBJECT As String = "BF967ABA-0DE6-11D0-A285-00AA003049E2"
    Public Const GUID_GROUP_OBJECT As String = "BF967A9C-0DE6-11D0-A285-00AA003049E2"
    Public Const GUID_COMPUTER_OBJECT As String = "BF967A86-0DE6-11D0-A285-00AA003049E2"
    Public Const GUID_CONTACT_OBJECT As String = "5CB41ED0-0E4C-11D0-A286-00AA003049E2"
    Public Const GUID_ORGANIZATIONAL_UNIT_OBJECT As String = "BF967AA5-0DE6-11D0-A285-00AA003049E2"
    Public Const GUID_PHONE_AND_MAIL_OPTIONS As String = "E45795B2-9455-11D1-AEBD-0000F80367C1"


    'PowerSearch caption constants
    Public Const POWERSEARCH_TEXT_ACCOUNTS_SELECTION As String = "Accounts selection type"
    Public Const POWERSEARCH_TEXT_ACCOUNTS_FILTER As String = "Accounts filters"
    Public Const POWERSEARCH_TYPE_GENERAL As String = "All objects"
    Public Const POWERSEARCH_TYPE_SPECIFIC_OBJECTS As String = "Specific Objects"
    Public Const POWERSEARCH_SCOPE_GENERAL_SELECTED_CONTAINER As String = "Selected container"
    Public Const POWERSEARCH_SCOPE_GENERAL_ENTIRE_DOMAIN As String = "Entire domain"
    Public Const POWERSEARCH_ACCOUNT_SELECTION_ALL_ACCOUNTS As String = "All accounts"
    Public Const POWERSEARCH_ACCOUNT_SELECTION_BUILT_IN_SECURITY_PRINCIPALS As String = "Buit-in security principals"
    Public Const POWERSEARCH_ACCOUNT_SELECTION_SPECIFIC_ACCOUNTS As String = "Specific accounts"

    ' Constants for LDAP filters
    Public Const FILTER_USER_OBJECT As String = "(&(objectCategory=person)(objectClass=user))"
    Public Const FILTER_GROUP_OBJECT As String = "(objectCategory=group)"
    Public Const FILTER_COMPUTER_OBJECT As String = "(objectCategory=computer)"
    Public Const FILTER_CONTACT_OBJECT As String = "(&(objectCategory=person)(objectClass=contact))"
    Public Const FILTER_ORGANIZATIONAL_UNIT_OBJECT As String = "(objectClass=organizationalUnit)"

    Public Const SEARCH_TYPE_SPECIFIC As String = "Specific"
    Public Const SEARCH_TYPE_GENERAL As String = "General"

    Public Const POWER_SEARCH_REPORT_ID As String = "psearch"
    Public Const ACCOUNT_SEARCH_REPORT_ID As String = "asearch"
    Public Const DEFAULT_CALLBACK_PROCEDURE_NAME As String = "PrepareReport"

    ''' <summary>
    ''' Win32 shell call that writes a known folder's path into pszPath. The caller must size the
    ''' StringBuilder beforehand, as RetrieveDataFromConfiguration does with a capacity of 300; the
    ''' Integer result is an HRESULT.
    ''' </summary>
    <DllImport("shell32.dll", EntryPoint:="SHGetFolderPath")>
    Private Shared Function SHGetFolderPath(ByVal hwndOwner As IntPtr, ByVal nFolder As Integer, ByVal hToken As IntPtr, ByVal dwFlags As Integer, ByVal pszPath As StringBuilder) As Integer
    End Function

    ''' <summary>
    ''' Names of attributes the directory computes on request rather than storing. A search must
    ''' list them in PropertiesToLoad, and tokenGroups is only returned for a base-scope read of one
    ''' object.
    ''' </summary>
    Public Shared ACTIVE_DIRECTORY_CONSTRUCTED_ATTRIBUTES As String() = {"canonicalName", "tokenGroups"}

    ''' <summary>
    ''' Public backing field for the cached configuration file path. String.Empty means not yet
    ''' resolved, so assigning String.Empty from anywhere forces the next read of
    ''' mstrAppdataConfigrationFilePath to resolve it again. The field is spelled 'Configuration'
    ''' and the property 'Configration'.
    ''' </summary>
    Public Shared mstrAppdataConfigurationFilePath As String = String.Empty
    ''' <summary>
    ''' Keyed by bracketed column name. Each value is a three-string array: the name again, the
    ''' AttributeTypeEnum value as digits, and a short letter code. It is empty until
    ''' SetAttributesListForAccountsSearch runs.
    ''' </summary>
    Public Shared attributesCollection As New Generic.Dictionary(Of String, String())
    ''' <summary>
    ''' Several names below are aliases with equal values. A Select Case on a value cannot tell
    ''' aliases apart, and Enum.ToString on such a value may return any of its names.
    ''' ReportTypeSecurityBuiltin and ReportTypeAuditingBuiltin, 1 and 2, also equal
    ''' ReportTypeInsightReport and ReportTypeObjectBasedCustomReport.
    ''' </summary>
    Public Enum ReportTypeEnum
        ReportTypeUnknown = -1
        ReportTypeObjectReport = 0
        ReportTypeInsightReport = 1
        ReportTypeObjectBasedCustomReport = 2
        ReportTypeObjectBasedForestReport = 3
        ReportTypeObjectBasedPermissionsReport = 4
        ReportTypeObjectBasedBuiltinReport = 5
        ReportTypeObjectBasedADSummary = 6
        ReportTypeObjectQuickReports = 7
        ReportTypeObjectBasedCustomQuery = 8
        ReportTypePowerSearch = 9
        ReportTypeCustomLDAPQueries = 10
        ReportTypeAccountSearch = 11
        ReportTypeTerminalServicesReport = 12
        NonReport = 13
        AzureUserReport = 14
        AzureGroupReport = 15
        AzureContactReport = 16
        AzureDomainReport = 17
        AzureRolesReport = 18
        AzureTenantInfoReport = 19
        AzureAuditLogReport = 20
        ' Names that other versions of the report classes use. The multi-domain names take the forest
        ' report's value 3, which the sibling classes test as a number; the builtin names take the
        ' values of the report types that name their databases the same way, and
        ' BuiltinReportTypeObject that of the built-in reports, as the Power Export wizard tests it.
        RealTime = ReportTypeObjectReport
        NONINSIGHT_REPORT = ReportTypeObjectReport
        Insight = ReportTypeObjectBasedForestReport
        SAVED_INSIGHT_REPORT = ReportTypeObjectBasedForestReport
        ReportTypeDomain = ReportTypeObjectBasedForestReport
        ' The kinds of a builtin security report, as the main window stores them.
        ReportTypeSecurityBuiltin = 1
        ReportTypeAuditingBuiltin = 2
        BuiltinReportTypeObject = ReportTypeObjectBasedBuiltinReport
        BuiltinReportTypeSecurity = ReportTypeInsightReport
        ADGroupMemberUserReports = ReportTypeObjectBasedForestReport
        BuiltinSecurityReports = ReportTypeObjectBasedBuiltinReport
        CustomReport = ReportTypeObjectBasedCustomReport
        BuiltinReportTypePermission = ReportTypeObjectBasedPermissionsReport
        SummaryReport = ReportTypeObjectBasedADSummary
        QuickReport = ReportTypeObjectQuickReports
        TerminalServiceReports = ReportTypeTerminalServicesReport
        ' Report types of other editions that the main program's files still name. No report of
        ' this edition has them, so the branches that test for them never run.
        AccountAttributeReport = 101
        AccountAttributeSummaryReport = 102
        AccountStatusReport = 103
        AppHealthCheck = 104
        DomainControllerAuditingReport = 105
        DomainTrusts = 106
        ExchangeMailboxReport = 107
        ExchangeMsgTrackingReport = 108
        ExchangeServerReports = 109
        ExchangeStoreSummary = 110
        ExchangeUnifiedMessagingReports = 111
        FileAuditingReport = 112
        GPOMigrationReportType = 113
        GPOSettingsReportType = 114
        GroupInventoryReport = 115
        GroupMemberReport = 116
        GroupMembership = 117
        IIS_GrpByDocs = 118
        InactiveAccountLogonReport = 119
        InfraHealthCheck = 120
        LicenseSummaryReport = 121
        ModuleReportRegistry_CrystalReports = 122
        ModuleReportRegistry_CustomReports = 123
        NewAccountReport = 124
        NewUserReport = 125
        OfficeCommunicatorReports = 126
        SQL_GrpByDocs = 127
        SharePointReport = 128
        UserMembership = 129
        WebAppHealthCheck = 130
        rptAADS_MailEnabledUserDetails = 131
        rptActivityRptforDomain = 132
        rptAuditChangeVolumeAnalysis = 133
        rptAzureCustomReport = 134
        rptDFSInfo = 135
        rptDomain = 136
        rptDomainController = 137
        rptFilteredListOfOUs = 138
        rptForest = 139
        rptPrinterInfo = 140
        rptSite = 141
        rptSubnet = 142
        rpt_AD_CommonInfo = 143
        rptsitelink = 144
        rptsitelinkbridge = 145
    End Enum
    ''' <summary>
    ''' Values start at 3, so the default 0 of a CreateDelete variable matches neither name.
    ''' </summary>
    Public Enum CreateDelete

        Create = 3
        [Delete] = 4

    End Enum

    ''' <summary>
    ''' The default 0 of an unassigned variable is FieldTypeText; FieldTypeUnknown has to be set
    ''' explicitly.
    ''' </summary>
    Public Enum ReportFieldTypeEnum
        FieldTypeUnknown = -1
        FieldTypeText = 0
        FieldTypeBoolean = 1
        FieldTypeNumeric = 2
        FieldTypeDate = 3
        FieldTypeEqualsOrNotEqualsType = 4
        FieldTypeMemo = 5
    End Enum

    Public Enum StatusUpdaterTypeEnum
        ShowProgressBarWithPercentage = 0
        ShowNormalWithPercantage = 1
        ShowMarqueeOnly = 2
    End Enum

    ''' <summary>
    ''' Yes is 0, so a Triad variable that is never assigned reads as Yes, not Undetermined.
    ''' </summary>
    Public Enum Triad
        Yes = 0
        No = 1
        Undetermined = 2
    End Enum

    ''' <summary>
    ''' No member is 0, so an unassigned ReadWrite variable holds a value with no name.
    ''' </summary>
    Public Enum ReadWrite
        Read = 1
        Write = 2

    End Enum

    ''' <summary>
    ''' ParseDirectoryObjectEnum turns each member except Both into an attribute name; None maps to
    ''' the same 'name' attribute as Name.
    ''' </summary>
    Public Enum DirectoryObjectRepresentation


        None = 0
        Name = 1
        GUID = 2
        SID = 3
        DistinguishedName = 4
        Both = 5
    End Enum

    Public Enum AccountType
        [Computer] = 1
        [User] = 2
        Group = 3
    End Enum

    ''' <summary>
    ''' Count unit for a span. IPowerSearchAccountsSelection pairs it with an Integer count, for
    ''' example 3 and Months for three months.
    ''' </summary>
    Public Enum DurationEnum

        None = 0
        Milliseconds = 1
        Seconds = 2
        Minutes = 3
        Hours = 4
        Days = 5
        Weeks = 6
        Months = 7
        Years = 8
    End Enum

    ''' <summary>
    ''' GetDesiredCollection acts only on Array and GenericList. None, and its alias
    ''' conCollectNormalMode, give Nothing.
    ''' </summary>
    Public Enum CollectionTypeEnum

        None = 0
        Array = 1
        GenericList = 2
        conCollectNormalMode = None

    End Enum

    ''' <summary>
    ''' Contract for a source of built-in power-search reports: a dictionary of them, a database
    ''' check, and settings looked up by report ID.
    ''' </summary>
    Public Interface IBuiltInPowerSearchMGR

        ReadOnly Property BuiltinPowerSearchReports() As Generic.Dictionary(Of String, String)
        Function CheckDB() As Boolean
        Function GetReportDetails(ByVal ReportID As String) As PowerSearchSettings
    End Interface

    ''' <summary>
    ''' Holds the server, domain, credentials and database path as separate string properties;
    ''' PassWord is plain text, like the password arguments of the binding helpers here.
    ''' </summary>
    Public Interface IConnectionProperies

        Property UserName() As String
        Property PassWord() As String
        Property DCName() As String
        Property DomainName() As String
        Property DataBasePath() As String
        Property ReportName() As String

    End Interface

    ''' <summary>
    ''' The inactivity span is split into InactiveAccountDuration, a count, and
    ''' InactiveAccountDenomination, its unit.
    ''' </summary>
    Public Interface IPowerSearchAccountsSelection


        Property AccountsFilter() As Integer

        'Accounts selection type
        Property AccountSelectionType() As Common.AccountsSelectionEnum
        Property IncludeGroupMembership() As Boolean
        Property ExcludeBuiltinSecurityPrincipals() As Boolean
        Property InactiveAccountDuration() As Integer
        Property InactiveAccountDenomination() As Common.DurationEnum

    End Interface

    Public Interface IPowerSearchWizardEdit


        Sub FillView()

    End Interface

    Public Interface ISchemaAttributeRelatedReport

        ''' <summary>
        ''' A caller that passes only the seven required arguments gets False for both
        ''' blnRefreshData and blnSchedule.
        ''' </summary>
        Function CollectSchemaAttributes(ByVal strDCName As String, ByVal strDomainName As String, ByVal strUserName As String, ByVal strPassWord As String, ByVal strObjectClassName As String, ByVal strReportID As String, ByVal strDBPath As String, Optional ByVal blnRefreshData As Boolean = False, Optional ByVal blnSchedule As Boolean = False) As Boolean

    End Interface
    ''' <summary>
    ''' Friend, so only code in this assembly can implement or call it. The connection is typed
    ''' Object, so implementers must cast it or late-bind it.
    ''' </summary>
    Friend Interface IStartUpTableCreator

        Sub CreateStartUpTables(ByVal OleDBConnection As Object)

    End Interface

    Public Enum DirectoryBindEnum
        [DirectoryServices] = 0
        [Context] = 1
    End Enum
    Public Enum DCEnumerationLocation
        [DefaultNamingContext] = 0
        [PartitionsContainer] = 1
    End Enum

    ''' <summary>
    ''' An unassigned variable's 0 reads as LicenseTypeStandard; LicenseTypeUnknown is -1 and has to
    ''' be set explicitly.
    ''' </summary>
    Public Enum LicenseTypeEnum


        LicenseTypeUnknown = -1
        LicenseTypeStandard = 0
        LicenseTypeAdvanced = 1
    End Enum

    Public Enum BothCase

        Present = 100
        Absent = 101


    End Enum
    Public Enum TabDisplayList
        ReportList = 0
        DialogItems = 2
    End Enum
    Public Enum ReportListOption
        ALLREPORTS = 0
        INSIGHTREPORTS = 2
        NONINSIGHTREPORTS = 3
    End Enum
    ''' <summary>
    ''' Starts at 1, so 0 matches no selection; IPowerSearchAccountsSelection.AccountSelectionType
    ''' uses this type.
    ''' </summary>
    Public Enum AccountsSelectionEnum


        AllAccounts = 1
        SpecificAccounts = 2
        BuiltinSecurityPrincipals = 3
    End Enum

    ''' <summary>
    ''' Explicit is 0, so an unassigned variable reads as Explicit; Inherited is -1.
    ''' </summary>
    Public Enum PermissionAssignmentEnum

        Inherited = -1
        Explicit = 0
        Both = 1
    End Enum

    ''' <summary>
    ''' ModeNormal is -1, so an unassigned variable's 0 reads as ModeCreate, not ModeNormal.
    ''' </summary>
    Public Enum WizardEditModeEnum

        ModeCreate = 0
        ModeEdit = 1
        ModeNormal = -1

    End Enum

    ''' <summary>
    ''' Powers of two, so several states combine in one value: Disabled Or Expired is 1 Or 4 = 5,
    ''' and 5 And Inactive is 0. None is the empty set. When more than one bit may be set, a test
    ''' must use And rather than equality.
    ''' </summary>
    Public Enum AccountsStatus

        None = 0
        Disabled = 1
        Inactive = 2
        Expired = 4
        Unknown = 8
        Active = 16
        AccessDenied = 32
        WellKnownSecurityPrincipals = 64

    End Enum

    ''' <summary>
    ''' These numbers reach attributesCollection as text, so StringField is stored as '1' and
    ''' BolleanField as '4'. Compare them by converting with CInt or by matching the digit string.
    ''' </summary>
    Public Enum AttributeTypeEnum

        StringField = 1
        NumericField = 2
        DateField = 3
        BolleanField = 4

    End Enum

    Public Enum CloseReason
        ' Seconds window is closeing
        PlannedClosing = -1
        ' User closing
        ClosedByUser = 1
        ' Unusual windows closing
        UnusualClosing = 2
    End Enum

    Public Enum enumSourceControl
        SourceControlTreeView
        SourceControlGrid
    End Enum

    ''' <summary>
    ''' Shares its name with System.Security.AccessControl.AccessControlType, whose Allow is 0 and
    ''' Deny 1. Inside this class the name resolves to this nested enum. Casting the framework's
    ''' Allow here gives 0, which has no name, and casting its Deny gives this enum's Allow.
    ''' </summary>
    Public Enum AccessControlType
        Allow = 1
        Deny = 2
    End Enum


    ''' <summary>
    ''' Callbacks for long tasks. The status delegate takes an overall description, a current
    ''' description and a count of processed items; TotalCount passes a total count.
    ''' </summary>
    Public Delegate Sub OnProcessStatusUpdate(ByVal strOverallDescription As String, ByVal strCurrentDescription As String, ByVal iProcessedItems As Integer)
    Public Delegate Sub OnEnableCancelButton(ByVal blnEnable As Boolean)
    Public Delegate Sub OnProcessCompleted()
    Public Delegate Sub TotalCount(ByVal iTotalCount As Integer)

    ''' <summary>
    ''' Builds a DirectoryEntry without contacting the server, because DirectoryEntry binds lazily
    ''' on first use. True therefore says only that the object was built; bad credentials surface on
    ''' the first property read or search. A Nothing or empty ADsPath skips the Try body, so the
    ''' function returns its default False and leaves objDirectoryEntry unchanged.
    ''' </summary>
    Public Shared Function OpenDirectoryEntryObject(ByVal ADsPath As String, ByVal strUserName As String, ByVal strPassword As String, ByVal AuthenticationMode As System.DirectoryServices.AuthenticationTypes, ByRef objDirectoryEntry As System.DirectoryServices.DirectoryEntry) As Boolean

        Try
            If String.IsNullOrEmpty(ADsPath) = False Then
                ' Nothing compares equal to an empty string in Visual Basic, so a Nothing user
                ' name also binds with the caller's own security context and ignores strPassword
                ' and AuthenticationMode.
                If strUserName = "" Then
                    objDirectoryEntry = New System.DirectoryServices.DirectoryEntry(ADsPath)
                Else
                    objDirectoryEntry = New System.DirectoryServices.DirectoryEntry(ADsPath, strUserName, strPassword, AuthenticationMode)
                End If
                Return True

            End If
        Catch ex As System.Exception
            ' Logs the user name but not the password; Err.Description here holds the message of
            ' the caught exception.
            Common.WriteToLog(Common.du, "OpenDirectoryEntryObject  Binding to the object path '" & ADsPath & "' using credential '" & strUserName & "'", Err.Description)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Returns True once the searcher is configured; no search runs here. A Nothing
    ''' PropertiesToLoad makes AddRange throw, so the method logs and returns False, but
    ''' objDirectorySearcher already holds the partly configured searcher.
    ''' </summary>
    Public Shared Function OpenDirectorySearcher(ByVal objDirectoryEntry As System.DirectoryServices.DirectoryEntry, ByVal SearchScopeMode As System.DirectoryServices.SearchScope, ByVal PropertiesToLoad As String(), ByVal FilterString As String, ByRef objDirectorySearcher As DirectorySearcher) As Boolean

        Try
            objDirectorySearcher = New DirectorySearcher(objDirectoryEntry)

            With objDirectorySearcher
                .SearchScope = SearchScopeMode
                .PropertiesToLoad.AddRange(PropertiesToLoad)
                ' A non-zero PageSize turns on paged searching, so results past the server's size
                ' limit arrive in pages of 1000 instead of being cut off.
                .PageSize = 1000
                .Filter = FilterString
            End With

            Return True
        Catch ex As Exception
            WriteToLog(du, "OpenDirectorySearcher", Err.Description)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Appends one line per call: the time, three spaces, the module, a hyphen, the function and a
    ''' tab. The number and another tab follow only when ErrorNumber is non-zero, and then the
    ''' message. For example module M, function F, number 5 and message X give '&lt;time&gt;
    ''' M-F&lt;tab&gt;5&lt;tab&gt;X'. Every exception is swallowed, so a log that cannot be written
    ''' loses the entry silently.
    ''' </summary>
    Public Shared Sub WriteToLog(ByVal strModuleName As String, ByVal strFunctionName As String, ByVal strErrorMessage As String, Optional ByVal ErrorNumber As Long = 0, Optional ByVal ErrLogFileName As String = "")
        ' The default file lives in the CurrentPath data folder. If that folder comes back as an
        ' empty string, AppendText fails and the Catch drops the entry.
        If String.IsNullOrEmpty(ErrLogFileName) Then ErrLogFileName = CurrentPath(ERROR_LOG_FILE_NAME)
        Dim tsErrLog As StreamWriter

        Try
            ' A header is written only when the file is new; AppendText would otherwise create the
            ' file without one.
            If IO.File.Exists(ErrLogFileName) = False Then InitializeErrorLog(ErrLogFileName)



            tsErrLog = IO.File.AppendText(ErrLogFileName)

            If ErrorNumber = 0 Then
                tsErrLog.WriteLine(Now.ToString & Space(3) & strModuleName & "-" & strFunctionName & vbTab & strErrorMessage)
            Else
                tsErrLog.WriteLine(Now.ToString & Space(3) & strModuleName & "-" & strFunctionName & vbTab & ErrorNumber & vbTab & strErrorMessage)
            End If
            tsErrLog.Flush()
            tsErrLog.Close()
        Catch ex As Exception
            'Do not log this exception because there is a chance of continues looping.
        Finally

        End Try
    End Sub

    Public Shared Sub InitializeErrorLog(ByVal ErrorLogFileName As String)
        On Error Resume Next

        Dim tsErrLog As StreamWriter
        Dim strOS As String = ""
        Dim strServicePack As String = ""
        Dim strLanguage As String = ""

        tsErrLog = New System.IO.StreamWriter(ErrorLogFileName)
        tsErrLog.WriteLine(Space(24) & Common.DefaultCaption)
        tsErrLog.WriteLine("-----------------------------------------------------------------------------------------------------------")
        tsErrLog.WriteLine(COPYRIGHT)
        tsErrLog.WriteLine("-----------------------------------------------------------------------------------------------------------")
        ' Uses the WMI details when the query succeeds; otherwise falls back to
        ' Environment.OSVersion, which folds the OS and service pack into one string.
        If GetOperatingSystemProperties(strOS, strServicePack, strLanguage) Then
            tsErrLog.WriteLine("System Information:")
            tsErrLog.WriteLine("Server Name: " & Environment.MachineName)
            tsErrLog.WriteLine("OS: " & strOS)
            tsErrLog.WriteLine("Service Pack: " & strServicePack)
            ' strLanguage holds the numeric OSLanguage code converted to text, not a language
            ' name.
            tsErrLog.WriteLine("Language: " & strLanguage)
            tsErrLog.WriteLine("-----------------------------------------------------------------------------------------------------------")

        Else
            tsErrLog.WriteLine("System Information:")
            tsErrLog.WriteLine("Server Name: " & Environment.MachineName)
            tsErrLog.WriteLine("OS & Service Pack: " & Environment.OSVersion.ToString())
            tsErrLog.WriteLine("-----------------------------------------------------------------------------------------------------------")
        End If
        tsErrLog.Close()
    End Sub

    ''' <summary>
    ''' Runs a late-bound WMI query. If WMIOpenObject fails, no Return runs, so the function gives
    ''' its default False and the ByRef strings keep their inputs. True is returned even when the
    ''' query yields no rows, again leaving the strings as passed; with several rows, the last one
    ''' wins.
    ''' </summary>
    Public Shared Function GetOperatingSystemProperties(ByRef strOSName As String, ByRef strOSServicePack As String, ByRef strOSLanguage As String) As Boolean
        Dim objOSProperty As Object = Nothing

        Try
            ' An empty host, user and password connect to the local machine with the caller's
            ' credentials.
            If Common.WMIOpenObject(String.Empty, "\root\cimv2", String.Empty, String.Empty, objOSProperty) Then
                Dim objOS As Object
                For Each objOS In objOSProperty.ExecQuery("Select * from Win32_OperatingSystem")
                    strOSName = objOS.Caption & Space(1) & objOS.Version
                    strOSLanguage = objOS.OSLanguage
                    strOSServicePack = objOS.ServicePackMajorVersion & "." & objOS.ServicePackMinorVersion
                Next
                Return True
            End If

        Catch ex As Exception
            Return False
        Finally
            objOSProperty = Nothing
        End Try
    End Function

    ''' <summary>
    ''' On success objBindedObjectReference holds the connected SWbemServices object. Under On Error
    ''' Resume Next, errors are read from Err.Number rather than thrown. A missing locator returns
    ''' False at once, and any error left after ConnectServer is logged, with the user name only,
    ''' and gives False.
    ''' </summary>
    Public Shared Function WMIOpenObject(ByVal strHostName As String, ByVal strWMINameSpace As String, ByVal strUserName As String, ByVal strPassword As String, ByRef objBindedObjectReference As Object) As Boolean


        On Error Resume Next
        Dim blnSuccess As Boolean
        Dim objNewWMIObject As Object

        blnSuccess = True
        WMIOpenObject = blnSuccess
        objNewWMIObject = CreateObject("WbemScripting.SWbemLocator")
        If objNewWMIObject Is Nothing Then
            WMIOpenObject = False
            Exit Function
        End If
        ' Clears any error left by CreateObject, so the test below sees only the result of
        ' ConnectServer.
        Err.Clear()
        objBindedObjectReference = objNewWMIObject.ConnectServer(strHostName, strWMINameSpace, strUserName, strPassword)
        ' For this one error code the call is retried against the local machine with no user name
        ' or password; any other error goes straight to the log.
        If Err.Number = -2147217308 Then
            Err.Clear()
            objBindedObjectReference = objNewWMIObject.ConnectServer(, strWMINameSpace, Nothing, Nothing)
        End If
        If Not Err.Number = 0 Then
            WriteToLog(du, "WMIOpenObject  Failure while trying to bind to the WMI namespace " _
            & strWMINameSpace & " using the Stored Credential " & strUserName + "", Err.Description)
            blnSuccess = False
        End If
        ' The impersonation level is set whenever a reference came back, including after a logged
        ' failure.
        If Not objBindedObjectReference Is Nothing Then
            objBindedObjectReference.Security_.ImpersonationLevel = 3
        End If
        WMIOpenObject = blnSuccess
    End Function

    ''' <summary>
    ''' Joins strFileName to the settings subfolder of the install-state data folder. Settings files
    ''' therefore sit under the ProgramData value from the installer state, while CurrentPath uses
    ''' the configuration-based folder. strFileName is ByRef but never changed. If the folder comes
    ''' back empty, Path.Combine leaves just strFileName.
    ''' </summary>
    Public Shared Function ApplicationSettingsPath(ByRef strFileName As String) As String
        Dim sAppDataPath As String = String.Empty
        sAppDataPath = CurrentPathofAppData(XML_SETTINGS_FOLDER_NAME)
        ApplicationSettingsPath = IO.Path.Combine(sAppDataPath, strFileName)

    End Function

    ''' <summary>
    ''' Returns the value stored under propertyName in the installer state file beside the
    ''' executable. It returns a fallback folder built from CommonApplicationData,
    ''' COMPANY_SHORT_NAME, PRODUCT_SHORT_NAME and APPDATA_FOLDER_VERSION when the file is missing,
    ''' unreadable or lacks the key. SoapFormatter reads the file as a Hashtable; its nested saved
    ''' states are searched in order, and the first dictionary holding the key wins. The value is
    ''' used exactly as stored.
    ''' </summary>
    Public Shared Function RetrieveDataFromInstallState(ByVal propertyName As String) As String
        Dim strPathData As String = String.Empty
        Try
            Dim strExceptionMessage As String = String.Empty
            ' Starts with the fallback, so a file without the key still returns a usable folder.
            strPathData = Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData), COMPANY_SHORT_NAME, PRODUCT_SHORT_NAME, APPDATA_FOLDER_VERSION)

            ' Looked for in the executable's folder, not in the data folders.
            Dim strInstallStateFilePath As String = IO.Path.Combine(System.Windows.Forms.Application.StartupPath, "EVRENOInstaller.InstallState")
            If IO.File.Exists(strInstallStateFilePath) Then

                Dim stream As IO.Stream = Nothing
                Dim instanceFound As Boolean = False
                Dim formatter As SoapFormatter = Nothing
                Dim table As Hashtable = Nothing

                Try
                    ' FileShare.None makes the open fail while another process holds the file; the
                    ' inner Catch turns that failure into the fallback.
                    stream = New IO.FileStream(strInstallStateFilePath, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.None)
                    formatter = New SoapFormatter()
                    table = DirectCast(formatter.Deserialize(stream), Hashtable)

                    If table IsNot Nothing And table.ContainsKey("_reserved_nestedSavedStates") Then
                        ' The cast needs an array of dictionaries; any other stored type throws
                        ' and falls back.
                        Dim savedStates As IDictionary() = DirectCast(table("_reserved_nestedSavedStates"), IDictionary())
                        If savedStates IsNot Nothing Then

                            For Each state As IDictionary In savedStates
                                If state.Contains(propertyName) Then
                                    ' A stored Nothing would make ToString throw, which the inner
                                    ' Catch turns into the fallback folder.
                                    strPathData = state(propertyName).ToString()
                                    instanceFound = True
                                    Exit For
                                End If
                            Next
                        End If
                    End If

                    If Not instanceFound Then
                        strExceptionMessage = String.Format("The INSTALLSTATE file '{0}' does not contain '{1}' information.", strInstallStateFilePath, propertyName)
                    End If

                Catch ex As Exception
                    strExceptionMessage = ex.Message
                    strPathData = Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData), COMPANY_SHORT_NAME, PRODUCT_SHORT_NAME, APPDATA_FOLDER_VERSION)
                    Exit Try
                Finally
                    ' Closes the file whether or not reading succeeded.
                    If stream IsNot Nothing Then
                        stream.Flush()
                        stream.Close()
                        stream = Nothing
                    End If
                    formatter = Nothing
                    table = Nothing
                End Try
            Else
                strExceptionMessage = String.Format("The INSTALLSTATE file '{0}' is not found in the installation folder.", strInstallStateFilePath)
                strPathData = Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData), COMPANY_SHORT_NAME, PRODUCT_SHORT_NAME, APPDATA_FOLDER_VERSION)

            End If
        Catch ex As Exception
            Dim strExceptionMessage As String = ex.Message
            ' The outer Catch covers failures outside the inner Try, such as building the paths,
            ' and uses the same fallback.
            strPathData = Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData), COMPANY_SHORT_NAME, PRODUCT_SHORT_NAME, APPDATA_FOLDER_VERSION)

        End Try

        Return strPathData
    End Function

    ''' <summary>
    ''' Joins strFileName to the data folder from RetrieveDataFromConfiguration. "D:\Data\&lt;short
    ''' name&gt; 8.x" plus ERROR_LOG_FILE_NAME gives "D:\Data\&lt;short name&gt;
    ''' 8.x\EVRENOErrorLog.Log". An empty folder returns "", not the bare file name.
    ''' </summary>
    Public Shared Function CurrentPath(ByRef strFileName As String) As String
        ' Calls RetrieveDataFromConfiguration on every call, so each WriteToLog without a file
        ' name repeats that lookup.
        Dim strPathData As String = RetrieveDataFromConfiguration()

        If String.IsNullOrEmpty(strPathData) Then
            WriteToLog("EVRENO.Support.Common", "CurrentPath", "Configuration state file returning empty path", 0, "")
            Return ""
        Else
            Return Path.Combine(strPathData, strFileName)
        End If
    End Function

    ''' <summary>
    ''' Same join as CurrentPath, but rooted at the installer's ProgramData value. Called with no
    ''' argument, Path.Combine(folder, "") returns the folder itself. ByRef still lets callers pass
    ''' constants such as CONFIG_FILE, which Visual Basic copies into a temporary.
    ''' </summary>
    Public Shared Function CurrentPathofAppData(Optional ByRef strFileName As String = "") As String
        Dim strPathData As String = RetrieveDataFromInstallState("ProgramData")

        If String.IsNullOrEmpty(strPathData) Then
            WriteToLog("EVRENO.Support.Common", "CurrentPath", "Installer state file returning empty path", 0, "")
            Return ""
        Else
            Return Path.Combine(strPathData, strFileName)
        End If
    End Function

    ''' <summary>
    ''' Lazily caches CurrentPathofAppData(CONFIG_FILE) in the public field. If that call returns an
    ''' empty string, nothing is cached and every read repeats the installer-state lookup.
    ''' </summary>
    Private Shared Property mstrAppdataConfigrationFilePath() As String
        Get
            If mstrAppdataConfigurationFilePath = String.Empty Then mstrAppdataConfigurationFilePath = CurrentPathofAppData(CONFIG_FILE)
            Return mstrAppdataConfigurationFilePath
        End Get
        Set(ByVal value As String)
            mstrAppdataConfigurationFilePath = value
        End Set
    End Property

    ''' <summary>
    ''' Chooses the data folder in three ways: from the configuration file's CommonAppDataPath when
    ''' that file exists, from the shell folder below when it does not, and from the user's Personal
    ''' folder if anything throws. Each result ends in PRODUCT_SHORT_NAME, a space and
    ''' APPDATA_FOLDER_VERSION, so the returned string is never empty.
    ''' </summary>
    Public Shared Function RetrieveDataFromConfiguration() As String
        Dim strPathData As String = String.Empty
        Dim strExceptionMEssage As String = String.Empty

        Try
            If File.Exists(mstrAppdataConfigrationFilePath) Then

                ' Deserialize is called before each read of ProductConfig. A Nothing
                ' CommonAppDataPath makes EndsWith throw, which sends the call to the
                ' Personal-folder fallback.
                ProductConfiguration.ConfigurationManager.Deserialize()
                ' The suffix is added only when missing, compared without regard to case.
                ' 'C:\Share' gains the suffix as a new last folder, while a path already ending in
                ' it is used unchanged, so the folder name is never doubled.
                If ProductConfiguration.ConfigurationManager.ProductConfig.CommonAppDataPath.EndsWith(PRODUCT_SHORT_NAME & Space(1) & APPDATA_FOLDER_VERSION, StringComparison.InvariantCultureIgnoreCase) = True Then

                    strPathData = ProductConfiguration.ConfigurationManager.ProductConfig.CommonAppDataPath
                Else

                    strPathData = Path.Combine(ProductConfiguration.ConfigurationManager.ProductConfig.CommonAppDataPath, PRODUCT_SHORT_NAME & Space(1) & APPDATA_FOLDER_VERSION)

                End If
            Else
                Dim intFolder As Integer
                Dim sb As New StringBuilder(300)
                intFolder = 46 'CSIDL_COMMON_DOCUMENTS
                SHGetFolderPath(IntPtr.Zero, intFolder, IntPtr.Zero, 0, sb)
                strPathData = Path.Combine(sb.ToString(), PRODUCT_SHORT_NAME & Space(1) & APPDATA_FOLDER_VERSION)
            End If
        Catch ex As Exception
            strExceptionMEssage = ex.Message
            strPathData = Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.Personal), PRODUCT_SHORT_NAME & Space(1) & APPDATA_FOLDER_VERSION)

        End Try


        Return strPathData
    End Function
    ''' <summary>
    ''' Lists the user tables of an OLE DB database by name. It returns Nothing when the connection
    ''' fails, the schema call throws or no table is found, so callers never receive an empty list.
    ''' </summary>
    Public Shared Function GetTablesFromDataBase(ByVal strDBPath As String) As Generic.List(Of String)
        Dim myOleDBConnection As Data.OleDb.OleDbConnection = Nothing
        Dim listTables As Generic.List(Of String) = Nothing
        Dim schemaTable As Data.DataTable
        Try
            If (ReportDatabaseUtilities.OpenOLEDBConnection(myOleDBConnection, strDBPath)) Then
                ' The fourth restriction is TABLE_TYPE, so 'TABLE' excludes views and system
                ' tables. The connection is closed right after this call, before the rows are
                ' read.
                schemaTable = myOleDBConnection.GetOleDbSchemaTable(System.Data.OleDb.OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, Nothing, "TABLE"})
                ReportDatabaseUtilities.CloseOLEDBConnection(myOleDBConnection)
                If (Not (schemaTable Is Nothing)) Then
                    listTables = New Generic.List(Of String)()
                    For Each row As DataRow In schemaTable.Rows
                        ' TABLE_NAME comes back as Object and is converted to String implicitly.
                        listTables.Add(row("TABLE_NAME"))
                    Next
                End If
            End If
            If (Not (listTables Is Nothing) AndAlso listTables.Count > 0) Then

                Return (listTables)

            End If

        Catch ex As Exception
            WriteToLog("EVRENO.Support.Common", "GetTablesFromDataBase", ex.Message)
            Return Nothing
        Finally
            ' Clearing the local here does not affect the caller, because Return has already
            ' captured the list reference.
            listTables = Nothing
            If (Not (myOleDBConnection Is Nothing)) Then
                ReportDatabaseUtilities.CloseOLEDBConnection(myOleDBConnection)
            End If
        End Try

    End Function

    ''' <summary>
    ''' Opens an ADO connection through ReportDatabaseUtilities and walks the ADOX catalog for an
    ''' entry whose Type is 'TABLE' and whose name matches strTableName, ignoring case; views and
    ''' system tables never match. An empty name returns False without opening anything. The loop
    ''' scans every table without stopping at the first match. With no error handler, COM errors
    ''' from the catalog reach the caller.
    ''' </summary>
    Public Shared Function TableExists(ByVal strDBName As String, ByVal strTableName As String) As Boolean

        Dim objADODBConnection As Object = Nothing
        Dim objADOXCatalog As Object
        Dim objADOXTable As Object
        Dim blnTableExists As Boolean = False

        If Len(strDBName) = 0 Then

        Else
            If ReportDatabaseUtilities.OpenConnection(objADODBConnection, strDBName) Then


                objADOXCatalog = CreateObject("ADOX.Catalog")
                objADOXTable = CreateObject("ADOX.Table")
                objADOXCatalog.ActiveConnection = objADODBConnection
                For Each objADOXTable In objADOXCatalog.Tables
                    If LCase(objADOXTable.Type) = "table" Then
                        If LCase(objADOXTable.Name) = LCase(strTableName) Then
                            blnTableExists = True
                        End If
                    End If
                Next
                ReportDatabaseUtilities.CloseConnection(objADODBConnection)
            End If
            objADOXCatalog = Nothing
            objADOXTable = Nothing
            objADODBConnection = Nothing
        End If
        TableExists = blnTableExists
    End Function

    ''' <summary>
    ''' True when the database file exists.
    ''' </summary>
    Public Shared Function CheckDBName(ByVal strDBName As String) As Boolean
        ' File.Exists returns False for Nothing, an empty string or an invalid path instead of
        ' throwing.
        Return File.Exists(strDBName)
    End Function

    ''' <summary>
    ''' Loads the whole XML file into a DataSet and hands back the table named strTableName only
    ''' when it exists and has rows; dtStartUpTable is then replaced and True returned. A missing
    ''' file, a missing or empty table, or a read error leaves dtStartUpTable unchanged and returns
    ''' False. Read errors are logged under the name GetStartUpSettingsFromXML.
    ''' </summary>
    Public Shared Function GetDataFromXML(ByVal XMLFilePath As String, ByRef dtStartUpTable As System.Data.DataTable, ByVal strTableName As String) As Boolean
        Dim dsXML As DataSet = Nothing
        Dim myTable As DataTable = Nothing
        Try

            If (Not System.IO.File.Exists(XMLFilePath)) Then
                Return (False)
            End If

            dsXML = New DataSet()
            dsXML.ReadXml(XMLFilePath)

            ' DataSet lookup by table name ignores case unless two tables differ only by case.
            myTable = dsXML.Tables(strTableName)
            dsXML.Dispose()
            dsXML = Nothing

            If Not (myTable Is Nothing) AndAlso myTable.Rows.Count > 0 Then
                dtStartUpTable = myTable
                ' myTable is cleared after Dispose so the Finally block does not dispose it a
                ' second time; the caller still receives the same DataTable object.
                myTable.Dispose()
                myTable = Nothing
                Return (True)
            End If

        Catch ex As Exception
            WriteToLog("EVRENO.Support.Common", "GetStartUpSettingsFromXML", ex.Message)
            Return (False)
        Finally

            If Not (dsXML Is Nothing) Then
                dsXML.Dispose()
                dsXML = Nothing
            End If
            If Not (myTable Is Nothing) Then
                myTable.Dispose()
                myTable = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Converts a late-bound collection. Array calls its toArray method, as on a generic List;
    ''' GenericList copies an array of reference types into a List(Of Object). A String array {"a",
    ''' "b"} becomes a two-item list, but an Integer array cannot convert to Object() and ends in
    ''' the Catch with Nothing. Nothing input or None also gives Nothing; failures are logged as
    ''' ConvertToDesiredCollection.
    ''' </summary>
    Public Shared Function GetDesiredCollection(ByVal collection As Object, ByVal collectionType As CollectionTypeEnum) As Object

        Dim desiredCollection As Object = Nothing
        Try
            If Not (collection Is Nothing) Then
                Select Case collectionType
                    Case CollectionTypeEnum.Array
                        desiredCollection = collection.toArray
                    Case CollectionTypeEnum.GenericList
                        Dim tempCollection As Object() = collection
                        desiredCollection = New Generic.List(Of Object)(tempCollection)
                End Select
                Return (desiredCollection)

            End If
        Catch ex As Exception
            WriteToLog("EVRENO.Support.Common", "ConvertToDesiredCollection", ex.Message)
            Return (Nothing)
        End Try
        Return Nothing

    End Function

    ''' <summary>
    ''' Maps a caption or object name, ignoring case, to its LDAP class name: 'USERS' and 'user'
    ''' both give 'user', and 'Sites' gives 'site'. Only the spellings listed in the Cases match.
    ''' Anything else, including Nothing, gives String.Empty.
    ''' </summary>
    Public Shared Function GetLDAPDisplayNameForEVRENOObjectDisplayName(ByVal strEVRENODisplayName As String) As String

        Dim strLDAPDisplayName As String = String.Empty
        Select Case LCase(strEVRENODisplayName)

            Case LCase("Domain")
                Return (LDAP_DISPLAY_NAME_DOMAIN)

            Case LCase("Sites"), LCase("Site")

                Return (LDAP_DISPLAY_NAME_SITE)

            Case LCase("Organizational Units"), LCase("OrganizationalUnit")
                Return (LDAP_DISPLAY_NAME_ORGANIZATIONAL_UNIT)
            Case LCase("Computer Accounts"), LCase("ComputerAccount")
                Return (LDAP_DISPLAY_NAME_COMPUTER)
            Case LCase("Users"), LCase(USER_OBJECT)
                Return (LDAP_DISPLAY_NAME_USER)
            Case LCase("Groups"), LCase(GROUP_OBJECT)
                Return (LDAP_DISPLAY_NAME_GROUP)
            Case LCase("Contacts"), LCase(CONTACT_OBJECT)
                Return (LDAP_DISPLAY_NAME_CONTACT)
            Case LCase("Foreign Security Principals"), LCase("ForeignSecurityPrincipal")
                Return (LDAP_DISPLAY_NAME_FOREIGN_SECURITY_PRINCIPALS)
            Case Else

                Return (String.Empty)

        End Select

    End Function

    ''' <summary>
    ''' Runs a statement that returns no rows through an ADO connection opened by
    ''' ReportDatabaseUtilities. Synchronous mode counts success as no raised error. Asynchronous
    ''' mode polls until the connection leaves the open-and-executing state, then fails if the
    ''' Errors collection holds anything, logging each error with its number. A blank or whitespace
    ''' database name returns False without connecting. blnAsynExecute is ByRef but never changed.
    ''' </summary>
    Public Shared Function ExecuteSQLCommand(ByVal strDBName As String, ByVal strQuery As String, ByRef blnAsynExecute As Boolean) As Boolean
        On Error GoTo ErrorHandler

        Dim objADODBConnection = Nothing
        Dim objError As Object
        Dim blnQuerySuccess As Boolean = False

        If Not ReportDatabaseUtilities.ISEmpty(Trim(strDBName)) Then
            If ReportDatabaseUtilities.OpenConnection(objADODBConnection, strDBName) Then
                If blnAsynExecute = False Then
                    objADODBConnection.execute(strQuery, , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
                    blnQuerySuccess = True

                Else
                    objADODBConnection.execute(strQuery, , EvrenoConstants.ExecuteOptions.adAsyncExecute Or EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
                    ' Calls DoEvents only when GetInputState returns True, so the window keeps
                    ' handling input between polls.
                    Do While objADODBConnection.State = (EvrenoConstants.ConnectionState.adStateOpen Or EvrenoConstants.ConnectionState.adStateExecuting)
                        If EvrenoConstants.GetInputState() Then System.Windows.Forms.Application.DoEvents()
                    Loop
                    If objADODBConnection.Errors.Count > 0 Then
                        For Each objError In objADODBConnection.Errors
                            WriteToLog(du, "ExecuteSQLCommand", objError.Description, objError.Number)
                        Next
                        blnQuerySuccess = False
                    Else
                        blnQuerySuccess = True
                    End If
                End If
            End If
        End If

' Both the normal path and Resume L0 reach this label, so setting the result and closing the
' connection happen in one place.
L0:
        ExecuteSQLCommand = blnQuerySuccess
        If Not objADODBConnection Is Nothing Then
            ReportDatabaseUtilities.CloseConnection(objADODBConnection)
        End If

        Exit Function
ErrorHandler:
        ' A raised error logs its number and description, then logs the failing query text as a
        ' second entry without a number, and the function returns False.
        WriteToLog(du, "ExecuteSQLCommand", Err.Description, Err.Number)
        WriteToLog(du, "ExecuteSQLCommand", strQuery)
        blnQuerySuccess = False
        Resume L0

    End Function

    ''' <summary>
    ''' Returns the standard directory attribute for a representation; for example GUID gives
    ''' 'objectGUID' and SID gives 'objectSid'. None falls back to 'name'. Both, or any undefined
    ''' value, gives Nothing rather than String.Empty.
    ''' </summary>
    Public Shared Function ParseDirectoryObjectEnum(ByVal Representation As DirectoryObjectRepresentation) As String

        Select Case Representation
            Case DirectoryObjectRepresentation.Name
                Return ("name")
            Case DirectoryObjectRepresentation.DistinguishedName
                Return ("distinguishedName")
            Case DirectoryObjectRepresentation.GUID
                Return ("objectGUID")
            Case DirectoryObjectRepresentation.SID
                Return ("objectSid")
            Case DirectoryObjectRepresentation.None
                Return ("name")
            Case Else
                Return Nothing
        End Select

    End Function

    ''' <summary>
    ''' Fills attributesCollection with the account-search columns. Each entry is set through the
    ''' indexer, so calling this again overwrites the same 27 keys instead of failing on duplicates.
    ''' </summary>
    Public Shared Sub SetAttributesListForAccountsSearch()

        ' The enum value becomes its digits in the String array, so StringField is stored as '1';
        ' the third element is one of the codes GE, U, A or G.
        attributesCollection("[Object Name]") = New String() {"[Object Name]", AttributeTypeEnum.StringField, "GE"}
        attributesCollection("[Account Name]") = New String() {"[Account Name]", AttributeTypeEnum.StringField, "GE"}
        attributesCollection("[Display Name]") = New String() {"[Display Name]", AttributeTypeEnum.StringField, "GE"}
        attributesCollection("[Description]") = New String() {"[Description]", AttributeTypeEnum.StringField, "GE"}
        attributesCollection("[Email Address]") = New String() {"[Email Address]", AttributeTypeEnum.StringField, "U"}
        attributesCollection("[Employee Id]") = New String() {"[Employee Id]", AttributeTypeEnum.StringField, "U"}
        attributesCollection("[Surname]") = New String() {"[Surname]", AttributeTypeEnum.StringField, "U"}
        attributesCollection("[Middle Name]") = New String() {"[Middle Name]", AttributeTypeEnum.StringField, "U"}
        attributesCollection("[First Name]") = New String() {"[First Name]", AttributeTypeEnum.StringField, "U"}
        attributesCollection("[Telephone Number]") = New String() {"[Telephone Number]", AttributeTypeEnum.StringField, "U"}
        attributesCollection("[Home Directory]") = New String() {"[Home Directory]", AttributeTypeEnum.StringField, "U"}
        attributesCollection("[Home Drive]") = New String() {"[Home Drive]", AttributeTypeEnum.StringField, "U"}
        attributesCollection("[Script Path]") = New String() {"[Script Path]", AttributeTypeEnum.StringField, "U"}
        attributesCollection("[Password Never Expires]") = New String() {"[Password Never Expires]", AttributeTypeEnum.BolleanField, "U"}
        attributesCollection("[Password Not Required]") = New String() {"[Password Not Required]", AttributeTypeEnum.BolleanField, "U"}
        attributesCollection("[Delegation Permitted]") = New String() {"[Delegation Permitted]", AttributeTypeEnum.BolleanField, "U"}
        attributesCollection("[Allow Reversible Password Encryption]") = New String() {"[Allow Reversible Password Encryption]", AttributeTypeEnum.BolleanField, "U"}
        attributesCollection("[Smartcard Logon Required]") = New String() {"[Smartcard Logon Required]", AttributeTypeEnum.BolleanField, "U"}
        attributesCollection("[User Principal Name]") = New String() {"[User Principal Name]", AttributeTypeEnum.StringField, "A"}
        attributesCollection("[Enabled]") = New String() {"[Enabled]", AttributeTypeEnum.BolleanField, "A"}
        ' Numeric and date columns carry NumericField and DateField, stored as '2' and '3'.
        attributesCollection("[Bad Logon Count]") = New String() {"[Bad Logon Count]", AttributeTypeEnum.NumericField, "A"}
        attributesCollection("[Account Expiration Date]") = New String() {"[Account Expiration Date]", AttributeTypeEnum.DateField, "A"}
        attributesCollection("[Last Bad Logon]") = New String() {"[Last Bad Logon]", AttributeTypeEnum.DateField, "A"}
        attributesCollection("[Last Password Set Time]") = New String() {"[Last Password Set Time]", AttributeTypeEnum.DateField, "A"}
        attributesCollection("[Account Lockout Time]") = New String() {"[Account Lockout Time]", AttributeTypeEnum.DateField, "A"}
        attributesCollection("[Is Security Group]") = New String() {"[Is Security Group]", AttributeTypeEnum.BolleanField, "G"}
        attributesCollection("[Group Scope]") = New String() {"[Group Scope]", AttributeTypeEnum.NumericField, "G"}

    End Sub


End Class


End Namespace
