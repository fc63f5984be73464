' Gathers the shared vocabulary that the Active Directory code in this assembly works with. It
' holds LDAP search filters, schema and property-set GUID strings, and bit flags for accounts,
' groups, trusts, ACEs and delegation. It also holds enum codes for Group Policy searches and ADO
' recordsets, plus Win32 declarations for formatting messages and looking up SIDs. Because it is a
' module, every member can be used without qualification wherever the namespace is imported.
' Almost every member is a compile-time constant; gstrAppPath and the four permission fields are
' ordinary shared variables, so any code can overwrite them and every reader then sees the last
' value written.
#Region "References"

Imports EVRENOManager60.Support.Common

#End Region

Namespace ActiveDirectory
''' <summary>
''' Public members of a Friend module are reachable only inside this assembly, and module members
''' are shared, so each field here exists once per running program.
''' </summary>
Friend Module AdsConstants
#Region "Constants"
    ''' <summary>
    ''' Each filter is a complete parenthesised LDAP expression, so it can be used alone or nested
    ''' inside an (&amp;...) or (|...) clause to combine it with other conditions.
    ''' </summary>
    Public Const LDAP_FILTER_OU As String = "(objectCategory=organizationalUnit)"
    Public Const LDAP_FILTER_COMPUTER As String = "(objectCategory=Computer)"
    ''' <summary>
    ''' The user filter needs both terms: objectCategory=person alone also matches contacts, which
    ''' the contact filter separates with objectClass=contact. Computer objects fall outside it
    ''' because their objectCategory is computer, so the user, contact and computer result sets do
    ''' not overlap.
    ''' </summary>
    Public Const LDAP_FILTER_USER As String = "(&(objectCategory=person)(objectClass=user))"
    Public Const LDAP_FILTER_GROUP As String = "(objectCategory=group)"
    Public Const LDAP_FILTER_CONTACT As String = "(&(objectCategory=person)(objectClass=contact))"
    Public Const LDAP_FILTER_PASSWORD_SETTINGS_OBJECT As String = "(objectClass=msDS-PasswordSettings)"
    ''' <summary>
    ''' The OID is the LDAP bitwise-AND matching rule, so an entry matches only when every bit of
    ''' 532480 is set in userAccountControl. 532480 is &amp;H82000, which is
    ''' ADS_UF_SERVER_TRUST_ACCOUNT (&amp;H2000 = 8192) plus ADS_UF_TRUSTED_FOR_DELEGATION
    ''' (&amp;H80000 = 524288) from UserAccountFlags below.
    ''' </summary>
    Public Const LDAP_FILTER_DOMAIN_CONTROLLER As String = "(&(objectclass=computer)(useraccountcontrol:1.2.840.113556.1.4.803:=532480))"
    Public Const LDAP_FILTER_DOMAIN As String = "(objectclass=domain)"
    Public Const LDAP_FILTER_CONTAINER As String = "(objectclass=container)"
    'Constatnt for CLASS_FILTER search
    Public Const CLASS_FILTER_ORGANIZARIONAL_UNIT As String = "organizationalUnit"
    ''' <summary>
    ''' CLASS_FILTER values are bare class names, not filter expressions. The OU name here begins
    ''' with a lowercase letter while OBJECT_CLASS_NAME_ORGANIZATIONAL_UNITS begins with an
    ''' uppercase one, so only a case-insensitive comparison treats them as equal.
    ''' </summary>
    Public Const CLASS_FILTER_SITE As String = "Site"

    ''' <summary>
    ''' These are separate bits for the dwFlags argument of FormatMessage, so combining them with Or
    ''' gives &amp;H1100.
    ''' </summary>
    Public Const FORMAT_MESSAGE_ALLOCATE_BUFFER As Short = &H100
    Public Const FORMAT_MESSAGE_FROM_SYSTEM As Short = &H1000

    ''' <summary>
    ''' &amp;H800 is the system-default language identifier, passed as dwLanguageId to
    ''' FormatMessage.
    ''' </summary>
    Public Const LANG_SYSTEM_DEFAULT As Short = &H800S

    Public Const GPMC_NOTE As String = "However, for generating Security, Auditing and Deleted Objects reports GPMC is not required."

    ''' <summary>
    ''' The enumerator IDs tell the two components apart. 429 equals the VB runtime error number
    ''' raised when a COM object cannot be created, so it can be compared directly with Err.Number.
    ''' </summary>
    Public Const ENUMERATOR_ID_AD_ENUM_COMPONENT As Short = 1
    Public Const ENUMERATOR_ID_GPMC_COMPONENT As Short = 2
    Public Const DC_FLAG_USE_THIS_DC As Short = 0
    Public Const ERROR_COMPONENT_CREATION_FAILED As Short = 429

    ' Standard RID's for well-known security principals
    Public Const DOMAIN_GROUP_RID_USERS As Integer = 513
    ''' <summary>
    ''' A well-known domain group's SID is the domain SID with the RID appended as its last
    ''' sub-authority. Comparing that last value with these numbers therefore identifies a group
    ''' such as Domain Users (513) in any domain.
    ''' </summary>
    Public Const DOMAIN_GROUP_RID_GUESTS As Integer = 514
    Public Const DOMAIN_GROUP_RID_COMPUTERS As Integer = 515
    Public Const DOMAIN_GROUP_RID_CONTROLLERS As Integer = 516
    Public Const DOMAIN_GROUP_RID_CERT_ADMINS As Integer = 517
    Public Const DOMAIN_GROUP_RID_SCHEMA_ADMINS As Integer = 518

    'Security Accounts Manager Constants
    Public Const INVALID_MEMBERINFO_HANDLE_VALUE As Short = -1

    ''' <summary>
    ''' Passed as the ADSI authentication flag, the value 1 asks for an authenticated bind using the
    ''' caller's or supplied credentials rather than a simple bind.
    ''' </summary>
    Public Const ADS_SECURE_AUTHENTICATION As Short = 1

    ''' <summary>
    ''' 40 characters leave room for a 38-character braced GUID string plus its terminating null,
    ''' which is the buffer size StringFromGUID2 needs.
    ''' </summary>
    Public Const MAX_GUIDLEN As Integer = 40

    'Constants related to Databases names and paths
    Public Const DB_NAME_SETTINGS_DATABASE As String = "EVRENOSettings.src"
    ''' <summary>
    ''' The database names carry no directory part, so whatever opens them has to supply the folder.
    ''' </summary>
    Public Const DB_NAME_DOMAINS_LIST_DATABASE As String = "EVRENOMain.lst"
    Public Const DB_NAME_AD_ENUMERATION_DATABASE As String = "EVRENOEnum.ark"
    Public Const DB_NAME_TEMP_SCHEDULE_DATABASE As String = "EVRENOTmpScheduleInfo.ark"

    ''' <summary>
    ''' This is a writable shared field that stays Nothing until some code assigns it, so any read
    ''' before that assignment gets Nothing.
    ''' </summary>
    Public gstrAppPath As String

    'Constants for reports State column
    Public Const REPORT_STATUS_NOT_COLLECTED As String = "Not collected"
    ''' <summary>
    ''' The display texts pair with the stored letters below: Done with D, Canceled with C, and
    ''' Error with E.
    ''' </summary>
    Public Const REPORT_STATUS_COLLECTED As String = "Done"
    Public Const REPORT_STATUS_CANCELED As String = "Canceled"
    Public Const REPORT_STATUS_ERROR As String = "Error"
    ''' <summary>
    ''' Not collected has no stored letter among these codes.
    ''' </summary>
    Public Const DB_REPORT_STATUS_COLLECTED As String = "D"
    Public Const DB_REPORT_STATUS_CANCELED As String = "C"
    Public Const DB_REPORT_STATUS_ERROR As String = "E"

    ' OLEDB Constants
    Public Const adExecuteNoRecords As Short = 128

    ' GUID Constants for AD object classes.
    Public Const GUID_PASSWORDLASTSET_PROPERTY As String = "{BF967A0A-0DE6-11D0-A285-00AA003049E2}"
    ''' <summary>
    ''' These are the schemaIDGUID or rightsGuid values of standard directory classes, attributes
    ''' and extended rights. They are the values that appear as an ACE's ObjectType or
    ''' InheritedObjectType when a permission is limited to one class, attribute or right.
    ''' </summary>
    Public Const GUID_RESET_PASSWORD As String = "{00299570-246D-11D0-A768-00AA006E0529}"
    Public Const GUID_USER_OBJECT As String = "{BF967ABA-0DE6-11D0-A285-00AA003049E2}"
    Public Const GUID_MEMBER_PROPERTY As String = "{BF9679C0-0DE6-11D0-A285-00AA003049E2}"
    Public Const GUID_GPOPTIONS_PROPERTY As String = "{F30E3BBF-9FF0-11D1-B603-0000F80367C1}"
    Public Const GUID_GPLINKS_PROPERTY As String = "{F30E3BBE-9FF0-11D1-B603-0000F80367C1}"
    Public Const GUID_GROUP_OBJECT As String = "{BF967A9C-0DE6-11D0-A285-00AA003049E2}"
    Public Const GUID_INETORGPERSON_OBJECT As String = "{4828CC14-1437-45BC-9B07-AD6F015E5F28}"
    Public Const GUID_ACCOUNT_OBJECT As String = "{2628A46A-A6AD-4AE0-B854-2B12D9FE6F9E}"

    Public Const GUID_ACS_RESOURCE_LIMITS_OBJECT As String = "{2E899B04-2834-11D3-91D4-0000F87A57D4}"
    Public Const GUID_APPLICATION_VERSION_OBJECT As String = "{DDC790AC-AF4D-442A-8F0F-A1D4CAA7DD92}"
    Public Const GUID_CERTIFICATION_AUTHORITY_OBJECT As String = "{3FDFEE50-47F4-11D1-A9C3-0000F80367C1}"
    Public Const GUID_COMPUTER_OBJECT As String = "{BF967A86-0DE6-11D0-A285-00AA003049E2}"
    Public Const GUID_CONNECTION_POINT_OBJECT As String = "{5CB41ECF-0E4C-11D0-A286-00AA003049E2}"
    Public Const GUID_CONTACT_OBJECT As String = "{5CB41ED0-0E4C-11D0-A286-00AA003049E2}"
    Public Const GUID_DOCUMENT_OBJECT As String = "{39BAD96D-C2D6-4BAF-88AB-7E4207600117}"
    Public Const GUID_DOCUMENT_SERIES_OBJECT As String = "{7A2BE07C-302F-4B96-BC90-0795D66885F8}"
    Public Const GUID_DOMAIN_RELATED_OBJECT As String = "{8BFD2D3D-EFDA-4549-852C-F85E137AEDC6}"
    Public Const GUID_DYNAMIC_OBJECT As String = "{66D51249-3355-4C1F-B24E-81F252ACA23B}"
    Public Const GUID_FRIENDLY_COUNTRY_OBJECT As String = "{C498F152-DC6B-474A-9F52-7CDBA3D7D351}"
    Public Const GUID_GROUP_POLICY_CONTAINER_OBJECT As String = "{F30E3BC2-9FF0-11D1-B603-0000F80367C1}"
    Public Const GUID_GROUP_OF_UNIQUE_NAMES_OBJECT As String = "{0310A911-93A3-4E21-A7A3-55D85AB2C48B}"
    Public Const GUID_INTELLIMIRROR_GROUP_OBJECT As String = "{07383086-91DF-11D1-AEBC-0000F80367C1}"
    Public Const GUID_INTELLIMIRROR_SCP_OBJECT As String = "{07383085-91DF-11D1-AEBC-0000F80367C1}"
    Public Const GUID_MS_COM_PARTITION_OBJECT As String = "{C9010E74-4E58-49F7-8A89-5E3E2340FCF8}"
    Public Const GUID_MS_COM_PARTITION_SET_OBJECT As String = "{250464AB-C417-497A-975A-9E0D459A7CA1}"
    Public Const GUID_MS_DS_APP_CONFIGURATION_OBJECT As String = "{90DF3C3E-1854-4455-A5D7-CAD40D56657A}"
    Public Const GUID_MS_DS_APP_DATA_OBJECT As String = "{9E67D761-E327-4D55-BC95-682F875E2F8E}"
    Public Const GUID_MS_DS_AZ_ADMIN_MANAGER_OBJECT As String = "{CFEE1051-5F28-4BAE-A863-5D0CC18A8ED1}"
    Public Const GUID_MS_DS_AZ_APPLICATION_OBJECT As String = "{DDF8DE9B-CBA5-4E12-842E-28D8B66F75EC}"
    Public Const GUID_MS_DS_AZ_OPERATION_OBJECT As String = "{860ABE37-9A9B-4FA4-B3D2-B8ACE5DF9EC5}"
    Public Const GUID_MS_DS_AZ_ROLE_OBJECT As String = "{8213EAC9-9D55-44DC-925C-E9A52B927644}"
    Public Const GUID_MS_DS_AZ_SCOPE_OBJECT As String = "{4FEAE054-CE55-47BB-860E-5B12063A51DE}"
    Public Const GUID_MS_DS_AZ_TASK_OBJECT As String = "{1ED3A473-9B1B-418A-BFA0-3A37B95A5306}"
    Public Const GUID_MS_DS_QUOTA_CONTAINER_OBJECT As String = "{DA83FC4F-076F-4AEA-B4DC-8F4DAB9B5993}"
    Public Const GUID_MS_DS_QUOTA_CONTROL_OBJECT As String = "{DE91FC26-BD02-4B52-AE26-795999E96FC7}"
    Public Const GUID_MS_IEEE80211_POLICY_OBJECT As String = "{7B9A2D92-B7EB-4382-9772-C3E0F9BAAF94}"
    Public Const GUID_MS_PKI_ENTERPRISE_OLD_OBJECT As String = "{37CFD85C-6719-4AD8-8F9E-8678BA627563}"
    Public Const GUID_MS_PKI_KEY_RECOVERY_AGENT_OBJECT As String = "{26CCF238-A08E-4B86-9A82-A8C9AC7EE5CB}"
    Public Const GUID_MS_PKI_PRIVATE_KEY_RECOVERY_AGENT_OBJECT As String = "{1562A632-44B9-4A7E-A2D3-E426C96A3ACC}"
    Public Const GUID_MS_TAPI_RT_CONFERENCE_OBJECT As String = "{CA7B9735-4B2A-4E49-89C3-99025334DC94}"
    Public Const GUID_MS_TAPI_RT_PERSON_OBJECT As String = "{53EA1CB5-B704-4DF9-818F-5CB4EC86CAC1}"
    Public Const GUID_MS_WMI_INT_RANGE_PARAM_OBJECT As String = "{50CA5D7D-5C8B-4EF3-B9DF-5B66D491E526}"
    Public Const GUID_MS_WMI_INT_SET_PARAM_OBJECT As String = "{292F0D9A-CF76-42B0-841F-B650F331DF62}"
    Public Const GUID_MS_WMI_MERGEABLE_POLICY_TEMPLATE_OBJECT As String = "{07502414-FDCA-4851-B04A-13645B11D226}"
    Public Const GUID_MS_WMI_OBJECT_ENCODING_OBJECT As String = "{55DD81C9-C312-41F9-A84D-C6ADBDF1E8E1}"
    Public Const GUID_MS_WMI_POLICY_TEMPLATE_OBJECT As String = "{E2BC80F1-244A-4D59-ACC6-CA5C4F82E6E1}"
    Public Const GUID_MS_WMI_POLICY_TYPE_OBJECT As String = "{595B2613-4109-4E77-9013-A3BB4EF277C7}"
    Public Const GUID_MS_WMI_RANGE_PARAM_OBJECT As String = "{45FB5A57-5018-4D0F-9056-997C8C9122D9}"
    Public Const GUID_MS_WMI_REAL_RANGE_PARAM_OBJECT As String = "{6AFE8FE2-70BC-4CCE-B166-A96F7359C514}"
    Public Const GUID_MS_WMI_RULE_OBJECT As String = "{3C7E6F83-DD0E-481B-A0C2-74CD96EF2A66}"
    Public Const GUID_MS_WMI_SHADOW_OBJECT As String = "{F1E44BDF-8DD3-4235-9C86-F91F31F5B569}"
    Public Const GUID_MS_WMI_SIMPLE_POLICY_TEMPLATE_OBJECT As String = "{6CC8B2B5-12DF-44F6-8307-E74F5CDEE369}"
    Public Const GUID_MS_WMI_SOM_OBJECT As String = "{AB857078-0142-4406-945B-34C9B6B13372}"
    Public Const GUID_MS_WMI_STRING_SET_PARAM_OBJECT As String = "{0BC579A2-1DA7-4CEA-B699-807F3B9D63A4}"
    Public Const GUID_MS_WMI_UINT_RANGE_PARAM_OBJECT As String = "{D9A799B2-CEF3-48B3-B5AD-FB85F8DD3214}"
    Public Const GUID_MS_WMI_UINT_SET_PARAM_OBJECT As String = "{8F4BEB31-4E19-46F5-932E-5FA03C339B1D}"
    Public Const GUID_MS_WMI_UNKNOWN_RANGE_PARAM_OBJECT As String = "{B82AC26B-C6DB-4098-92C6-49C18A3336E1}"
    Public Const GUID_MS_WMI_WMIGPO_OBJECT As String = "{05630000-3927-4EDE-BF27-CA91F275C26F}"
    ' Following are used for MSMQ:
    Public Const GUID_MS_MQ_CONFIGURATION_OBJECT As String = "{9A0DC344-C100-11D1-BBC5-0080C76670C0}"
    Public Const GUID_MS_MQ_GROUP_OBJECT As String = "{46B27AAC-AAFA-4FFB-B773-E5BF621EE87B}"
    Public Const GUID_MS_MQ_QUEUE_OBJECT As String = "{9A0DC343-C100-11D1-BBC5-0080C76670C0}"
    Public Const GUID_ORGANIZATIONAL_UNIT_OBJECT As String = "{BF967AA5-0DE6-11D0-A285-00AA003049E2}"
    Public Const GUID_PRINT_QUEUE_OBJECT As String = "{BF967AA8-0DE6-11D0-A285-00AA003049E2}"
    Public Const GUID_RFC822_LOCAL_PART_OBJECT As String = "{B93E3A78-CBAE-485E-A07B-5EF4AE505686}"
    Public Const GUID_ROOM_OBJECT As String = "{7860E5D2-C8B0-4CBB-BD45-D9455BEB9206}"
    Public Const GUID_SIMPLE_SECURITY_OBJECT As String = "{5FE69B0B-E146-4F15-B0AB-C1E5D488E094}"
    Public Const GUID_SITE_OBJECT As String = "{BF967AB3-0DE6-11D0-A285-00AA003049E2}"
    Public Const GUID_SITE_LINK_OBJECT As String = "{D50C2CDE-8951-11D1-AEBC-0000F80367C1}"
    Public Const GUID_SITE_LINK_BRIDGE_OBJECT As String = "{D50C2CDF-8951-11D1-AEBC-0000F80367C1}"
    Public Const GUID_SITES_CONTAINER_OBJECT As String = "{7A4117DA-CD67-11D0-AFFF-0000F80367C1}"
    Public Const GUID_SUBNET_OBJECT As String = "{B7B13124-B82E-11D0-AFEE-0000F80367C1}"
    Public Const GUID_SUBNET_CONTAINER_OBJECT As String = "{B7B13125-B82E-11D0-AFEE-0000F80367C1}"
    Public Const GUID_TRUSTED_DOMAIN_OBJECT As String = "{BF967AB8-0DE6-11D0-A285-00AA003049E2}"
    Public Const GUID_VOLUME_OBJECT As String = "{BF967ABB-0DE6-11D0-A285-00AA003049E2}"

    ' GUID Constants for Property sets.
    Public Const PROPERTY_SET_GUID_DNS_HOST_NAME_ATTRIBUTES As String = "72E39547-7B18-11D1-ADEF-00C04FD8D5CD"
    ''' <summary>
    ''' Unlike the braced object GUIDs above, the property-set GUIDs have no braces, so any
    ''' comparison with a GUID string must use the format that matches each group.
    ''' </summary>
    Public Const PROPERTY_SET_GUID_DOMAIN_OTHER_PARAMETERS As String = "B8119FD0-04F6-4762-AB7A-4986C76B3F9A"
    Public Const PROPERTY_SET_GUID_DOMAIN_PASSWORD As String = "C7407360-20BF-11D0-A768-00AA006E0529"
    Public Const PROPERTY_SET_GUID_EMAIL_INFORMATION As String = "E45795B2-9455-11D1-AEBD-0000F80367C1"
    Public Const PROPERTY_SET_GUID_GENERAL_INFORMATION As String = "59BA2F42-79A2-11D0-9020-00C04FC2D3CF"
    Public Const PROPERTY_SET_GUID_MEMBERSHIP As String = "BC0AC240-79A9-11D0-9020-00C04FC2D4CF"
    Public Const PROPERTY_SET_GUID_MS_TS_GATEWAYACCESS As String = "CCC2DC7D-A6AD-4A7A-8846-C04E3CC53501"
    Public Const PROPERTY_SET_GUID_PERSONAL_INFORMATION As String = "77B5B886-944A-11D1-AEBD-0000F80367C1"
    Public Const PROPERTY_SET_GUID_PRIVATE_INFORMATION As String = "91E647DE-D96F-4B70-9557-D63FF4F3CCD8"
    Public Const PROPERTY_SET_GUID_PUBLIC_INFORMATION As String = "E48D0154-BCF8-11D1-8702-00C04FB96050"
    Public Const PROPERTY_SET_GUID_RAS_INFORMATION As String = "037088F8-0AE1-11D2-B422-00A0C968F939"
    Public Const PROPERTY_SET_GUID_TERMINAL_SERVER_LICENSE_SERVER As String = "5805BC62-BDC9-4428-A5E2-856A0F4C185E"
    Public Const PROPERTY_SET_GUID_USER_ACCOUNT_RESTRICTIONS As String = "4C164200-20C0-11D0-A768-00AA006E0529"
    Public Const PROPERTY_SET_GUID_USER_LOGON As String = "5F202010-79A5-11D0-9020-00C04FC2D4CF"
    Public Const PROPERTY_SET_GUID_WEB_INFORMATION As String = "E45795B3-9455-11D1-AEBD-0000F80367C1"

    ' Token Constants:
    Public Const ANYSIZE_ARRAY As Short = 1

    'NTSecApi Constants
    Public Const SE_SECURITY_NAME As String = "SeSecurityPrivilege"
    ''' <summary>
    ''' Reading or writing a SACL requires SeSecurityPrivilege to be enabled in the caller's token.
    ''' TOKEN_ADJUST_PRIVILEGES is the token access needed to change it, and SE_PRIVILEGE_ENABLED is
    ''' the attribute that switches it on. ACCESS_SYSTEM_SECURITY (&amp;H1000000) is the matching
    ''' access bit and has the same value as ADS_RIGHT_ACCESS_SYSTEM_SECURITY below.
    ''' </summary>
    Public Const SE_PRIVILEGE_ENABLED As Short = 2
    Public Const TOKEN_ADJUST_PRIVILEGES As Short = &H20S
    Public Const ACCESS_SYSTEM_SECURITY As Integer = &H1000000
    ''' <summary>
    ''' 983551 is &amp;HF01FF. It combines DELETE, READ_CONTROL, WRITE_DAC and WRITE_OWNER
    ''' (&amp;H10000 + &amp;H20000 + &amp;H40000 + &amp;H80000 = &amp;HF0000) with all nine
    ''' directory rights &amp;H1 through &amp;H100 (sum &amp;H1FF), so an ACE mask equal to it
    ''' grants every right in both groups.
    ''' </summary>
    Public Const FULL_CONTROL_PERMISSION As Integer = 983551
    Public Const READ_PERMISSION As Boolean = True
    Public Const WRITE_PERMISSION As Boolean = True

    ' GUID Constants for Validated Writes.
    Public Const GUID_APPLY_GROUP_POLICY As String = "{EDACFD8F-FFB3-11D1-B41D-00A0C968F939}"

    ' Delegate Control Rights Constants

    Public Const DELEGATION_CONTROL_CREATE_DELETE_USER_OBJECTS As Short = 1
    ''' <summary>
    ''' Each delegation flag is a distinct power of two, so a set of delegated tasks is one Or-ed
    ''' mask that is tested with And. For example, 1 Or 4 = 5 means create/delete user objects plus
    ''' reset user passwords.
    ''' </summary>
    Public Const DELEGATION_CONTROL_USER_READ_WRITE_PWDLASTSET As Short = 2
    Public Const DELEGATION_CONTROL_USER_RESET_PASSWORD As Short = 4
    Public Const DELEGATION_CONTROL_USER_READ_ALL_PROPERTIES As Short = 8
    Public Const DELEGATION_CONTROL_CREATE_DELETE_GROUP_OBJECTS As Short = 16
    Public Const DELEGATION_CONTROL_READ_WRITE_MEMBERS As Short = 32
    Public Const DELEGATION_CONTROL_READ_WRITE_GPOPTIONS As Short = 64
    Public Const DELEGATION_CONTROL_READ_WRITE_GPLINK As Short = 128
    Public Const DELEGATION_CONTROL_GENERATE_RESULTANT_SET_OF_POLICY_PLANNING As Short = 256
    Public Const DELEGATION_CONTROL_GENERATE_RESULTANT_SET_OF_POLICY_LOGGING As Short = 512
    Public Const DELEGATION_CONTROL_CREATE_DELETE_INETORGPERSON_OBJECTS As Short = 1024
    Public Const DELEGATION_CONTROL_INETORGPERSON_READ_WRITE_PWDLASTSET As Short = 2048
    Public Const DELEGATION_CONTROL_INETORGPERSON_RESET_PASSWORD As Short = 4096
    Public Const DELEGATION_CONTROL_INETORGPERSON_READ_ALL_PROPERTIES As Short = 8192
    Public Const DELEGATION_CONTROL_CREATE_COMPUTER_OBJECTS As Short = 16384
    ''' <summary>
    ''' From here on the type is Integer because 32768 exceeds Short's maximum of 32767. Combining a
    ''' Short flag with an Integer flag widens the result to Integer.
    ''' </summary>
    Public Const DELEGATION_CONTROL_USER_FULL_CONTROL As Integer = 32768
    Public Const DELEGATION_CONTROL_GROUP_FULL_CONTROL As Integer = 65536
    Public Const DELEGATION_CONTROL_INETORGPERSON_FULL_CONTROL As Integer = 131072
    Public Const DELEGATION_CONTROL_WRITE_INETORGPERSON_PWD_LAST_SET As Integer = 262144
    Public Const DELEGATION_CONTROL_WRITE_USER_PWD_LAST_SET As Integer = 524288
    Public Const DELEGATION_CONTROL_CREATE_DELETE_MSWMI_SOM_OBJECTS As Integer = 1048576
    Public Const DELEGATION_CONTROL_MSWMI_SOM_FULL_CONTROL As Integer = 2097152

    Public Const REPORT_FIELD_LEN As Short = 90

    ''' <summary>
    ''' 100 ns is 1e-7 seconds, the unit of directory large-integer times and intervals. Multiplying
    ''' a tick count by this constant gives seconds: 864000000000 ticks × 1e-7 = 86400, exactly
    ''' SECONDS_IN_DAY.
    ''' </summary>
    Public Const ONE_HUNDRED_NANOSECOND As Double = 10 ^ -7
    ''' <summary>
    ''' SECONDS_IN_DAY is declared Integer because 86400 exceeds Short's 32767, while 3600 and 60
    ''' still fit in Short.
    ''' </summary>
    Public Const SECONDS_IN_DAY As Integer = 60 * 60 * 24
    Public Const SECONDS_IN_HOUR As Short = 60 * 60
    Public Const SECONDS_IN_MINUTE As Short = 60
    Public Const TIMEQ_FOREVER As Integer = 10675199

    'Trust Direction Constants
    Public Const TRUST_DIRECTION_DISABLED As Short = &H0S
    ''' <summary>
    ''' BIDIRECTIONAL (3) is INBOUND Or OUTBOUND, so a test like (direction And
    ''' TRUST_DIRECTION_INBOUND) &lt;&gt; 0 is true for both 1 and 3, while DISABLED (0) sets
    ''' neither bit. The trust types that follow are plain codes, compared with = rather than And.
    ''' </summary>
    Public Const TRUST_DIRECTION_INBOUND As Short = &H1S
    Public Const TRUST_DIRECTION_OUTBOUND As Short = &H2S
    Public Const TRUST_DIRECTION_BIDIRECTIONAL As Short = &H3S
    Public Const TRUST_TYPE_DOWNLEVEL As Short = &H1S
    Public Const TRUST_TYPE_UPLEVEL As Short = &H2S
    Public Const TRUST_TYPE_MIT As Short = &H3S
    Public Const TRUST_TYPE_DCE As Short = &H4S

    'Trust Attribute Constants
    Public Const TRUST_ATTRIBUTE_NON_TRANSITIVE As Short = &H1S
    ''' <summary>
    ''' Trust attributes are independent bits of one trustAttributes value. TREE_PARENT and
    ''' TREE_ROOT are Integer because &amp;H400000 and &amp;H800000 do not fit in Short.
    ''' </summary>
    Public Const TRUST_ATTRIBUTE_UPLEVEL_ONLY As Short = &H2S
    Public Const TRUST_ATTRIBUTE_QUARANTINED_DOMAIN As Short = &H4S
    Public Const TRUST_ATTRIBUTE_FOREST_TRANSITIVE As Short = &H8S
    Public Const TRUST_ATTRIBUTE_CROSS_ORGANIZATION As Short = &H10S
    Public Const TRUST_ATTRIBUTE_WITHIN_FOREST As Short = &H20S
    Public Const TRUST_ATTRIBUTE_TREAT_AS_EXTERNAL As Short = &H40S
    Public Const TRUST_ATTRIBUTE_TRUST_USES_RC4_ENCRYPTION As Short = &H80S
    Public Const TRUST_ATTRIBUTE_TREE_PARENT As Integer = &H400000
    Public Const TRUST_ATTRIBUTE_TREE_ROOT As Integer = &H800000

    'FSMO role constants
    Public Const FSMO_ROLE_RID_MASTER As Short = &H1S
    ''' <summary>
    ''' Role bits combine with Or when one server holds several roles. For example, a PDC emulator
    ''' that is also the RID master has 3, and each role is tested with And.
    ''' </summary>
    Public Const FSMO_ROLE_PDC_EMULATOR As Short = &H2S
    Public Const FSMO_ROLE_INFRASTRUCTURE_MASTER As Short = &H4S
    Public Const FSMO_ROLE_SCHEMA_MASTER As Short = &H8S
    Public Const FSMO_ROLE_DOMAIN_NAMING_MASTER As Short = &H10S

    'DC infos constants
    Public Const NTDSDSA_OPT_IS_GC As Short = 1

    'ADSI constant
    Public Const ERROR_PROPERTY_NOT_FOUND As Integer = &H8000500D

    'Object Class name
    Public Const OBJECT_CLASS_NAME_DOMAINS As String = "Domain"
    ''' <summary>
    ''' Some of these names, such as ComputerAccount and RSoPReport, are not LDAP class names, so
    ''' they cannot be put into an objectClass filter unchanged. Computer and ComputerAccount are
    ''' two different strings.
    ''' </summary>
    Public Const OBJECT_CLASS_NAME_ORGANIZATIONAL_UNITS As String = "OrganizationalUnit"
    Public Const OBJECT_CLASS_NAME_COMPUTER_ACCOUNTS As String = "ComputerAccount"
    Public Const OBJECT_CLASS_NAME_SITES As String = "Site"
    Public Const OBJECT_CLASS_NAME_USERS As String = "User"
    Public Const OBJECT_CLASS_NAME_GROUPS As String = "Group"
    Public Const OBJECT_CLASS_NAME_CONTACTS As String = "Contact"
    Public Const OBJECT_CLASS_NAME_RSOP As String = "RSoPReport"
    Public Const OBJECT_CLASS_NAME_GPOS As String = "GroupPolicyObject"
    Public Const OBJECT_CLASS_NAME_COMPUTERS As String = "Computer"
    Public Const OBJECT_CLASS_NAME_CONTAINERS As String = "Container"
    'PowerSearch type constants
    Public Const POWERSEARCH_TYPE_GENERAL As String = "All objects"
    ''' <summary>
    ''' The PowerSearch type and scope values are English display texts, so any comparison against
    ''' them depends on the exact spelling.
    ''' </summary>
    Public Const POWERSEARCH_TYPE_SPECIFIC_OBJECTS As String = "Specific Objects"
    'Powersearch scope constants
    Public Const POWERSEARCH_SCOPE_GENERAL_SELECTED_CONTAINER As String = "Selected container"
    Public Const POWERSEARCH_SCOPE_GENERAL_ENTIRE_DOMAIN As String = "Entire domain"
#End Region

#Region "API declarations"

    ''' <summary>
    ''' Both declarations bind the same ANSI entry point and differ only in how lpSource is passed,
    ''' so VB picks the overload from the argument type. lpBuffer is filled in place, so the caller
    ''' supplies a pre-sized string whose length goes in nSize. The return value is the number of
    ''' characters written, or zero on failure.
    ''' </summary>
    Public Declare Function FormatMessage Lib "kernel32" Alias "FormatMessageA" (ByVal dwFlags As Integer, ByRef lpSource As String, ByVal dwMessageId As Integer, ByVal dwLanguageId As Integer, ByVal lpBuffer As String, ByVal nSize As Integer, ByRef Arguments As Integer) As Integer
    Public Declare Function FormatMessage Lib "kernel32" Alias "FormatMessageA" (ByVal dwFlags As Integer, ByRef lpSource As Long, ByVal dwMessageId As Integer, ByVal dwLanguageId As Integer, ByVal lpBuffer As String, ByVal nSize As Integer, ByRef Arguments As Integer) As Integer
    ''' <summary>
    ''' The braced GUID text is written into the buffer at lpstrClsId, whose capacity in characters
    ''' is cbMax. The call returns the character count including the terminator, or zero when the
    ''' buffer is too small.
    ''' </summary>
    Public Declare Function StringFromGUID2 Lib "ole32.dll" (ByRef rguid As Object, ByVal lpstrClsId As Integer, ByVal cbMax As Short) As Integer
    ''' <summary>
    ''' GetInputState returns nonzero when mouse or keyboard input is waiting in the calling
    ''' thread's queue.
    ''' </summary>
    Public Declare Function GetInputState Lib "user32" () As Integer
    ''' <summary>
    ''' The two forms differ in passing the SID (by reference to a Long, or as a byte array) and in
    ''' return type. The name and domain buffers are caller-sized strings whose lengths go in the
    ''' count arguments. On a too-small buffer the call fails and writes the required sizes into
    ''' those counts, so callers can resize and call again. The use argument receives a code that
    ''' matches SidType below, from 1 for a user to 9 for a computer.
    ''' </summary>
    Public Declare Function LookupAccountSid Lib "advapi32.dll" Alias "LookupAccountSidA" (ByVal lpSystemName As String, ByRef Sid As Long, ByVal name As String, ByRef cbName As Integer, ByVal ReferencedDomainName As String, ByRef cbReferencedDomainName As Integer, ByRef peUse As Short) As Integer
    Public Declare Function LookupAccountSid Lib "advapi32.dll" Alias "LookupAccountSidA" (ByVal systemName As String, ByVal psid As Byte(), ByVal accountName As String, ByRef cbAccount As Integer, ByVal domainName As String, ByRef cbDomainName As Integer, ByRef use As Integer) As Boolean

#End Region

#Region "Permission fields"

    ''' <summary>
    ''' These are writable fields, not constants, and they start as single directory rights; for
    ''' example, CREATE_ALL_CHILD_OBJECTS_PERMISSION starts at &amp;H1. Any assignment changes the
    ''' value for every reader in the assembly.
    ''' </summary>
    Public CREATE_ALL_CHILD_OBJECTS_PERMISSION As AccessRights = AccessRights.ADS_RIGHT_DS_CREATE_CHILD
    Public DELETE_ALL_CHILD_OBJECTS_PERMISSION As AccessRights = AccessRights.ADS_RIGHT_DS_DELETE_CHILD
    Public Read_All_Properties As AccessRights = AccessRights.ADS_RIGHT_DS_READ_PROP
    Public All_Extended_Rights As AccessRights = AccessRights.ADS_RIGHT_DS_CONTROL_ACCESS

#End Region

#Region "Enums"

    'GPO type - used in filter
    Public Enum GpoSearchObjectType
        ''' <summary>
        ''' Numbering starts at 1, so WMIFilters is 2, SOMs is 3, and 0 is not a member.
        ''' </summary>
        SearchObjectTypeGPOs = 1
        SearchObjectTypeWMIFilters
        SearchObjectTypeSOMs
    End Enum

    'Scan scope
    Public Enum ScanScope
        ''' <summary>
        ''' -1 marks a scope that has not been chosen, which keeps it apart from the two real
        ''' options 0 and 1.
        ''' </summary>
        ScanOptionUnknown = -1
        ScanOptionEntireDomain = 0
        ScanOptionSelectedContainers = 1
    End Enum

    'GPM operator indicator
    Public Enum SearchOperator
        ''' <summary>
        ''' After Equals = 0, VB numbers the rest implicitly: Contains 1, NotContains 2, NotEquals
        ''' 3.
        ''' </summary>
        GPMSearchOperatorUnknown = -1
        GPMSearchOperatorEquals = 0
        GPMSearchOperatorContains
        GPMSearchOperatorNotContains
        GPMSearchOperatorNotEquals
    End Enum

    'GPM permission constant
    Public Enum GpoPermission
        ''' <summary>
        ''' Read (&amp;H10100) contains Apply's &amp;H10000 bit plus &amp;H100, so
        ''' (GPMPermissionGPORead And GPMPermissionGPOApply) equals GPMPermissionGPOApply.
        ''' </summary>
        GPMPermissionGPORead = &H10100
        GPMPermissionGPOApply = &H10000
    End Enum

    'Starter GPO type
    Public Enum StarterGpoType
        StarterGPOTypeSystem = 0
        StarterGPOTypeCustom = 1
    End Enum

    'GPM search property constant
    Public Enum SearchProperty
        ''' <summary>
        ''' After Unknown = -1 the implicit values run from GPOPermissions 0 up to BackupMostRecent
        ''' 9.
        ''' </summary>
        GPMSearchPropUnknown = -1
        GPMSearchPropGPOPermissions
        GPMSearchPropGPOEffectivePermissions
        GPMSearchPropGPODisplayName
        GPMSearchPropGPOWMIFilter
        GPMSearchPropGPOID
        GPMSearchPropGPOComputerExtensions
        GPMSearchPropGPOUserExtensions
        GPMSearchPropSOMLinks
        GPMSearchPropGPODomain
        GPMSearchPropBackupMostRecent 'The most recent backup property. This property is also valid for backup collections. In this case, the collection will return the latest backup for each GPO in the collection.
    End Enum

    'GPM SOM type constant
    Public Enum SomType
        GPMSOMTypeSite = 0
        GPMSOMTypeDomain
        GPMSOMTypeOU
    End Enum

    'Starter GPO permission for GPM
    Public Enum StarterGpoPermission
        ''' <summary>
        ''' Edit and FullControl take &amp;H30501 and &amp;H30502 implicitly. These are consecutive
        ''' codes rather than bits, so they are compared by equality.
        ''' </summary>
        permStarterGPORead = &H30500
        permStarterGPOEdit
        permStarterGPOFullControl
    End Enum

    'GPM Inheritance constant
    Public Enum InheritanceFilter
        ''' <summary>
        ''' Explicit is bracketed because it is a VB keyword. The values are inherited -1, explicit
        ''' 0 and both 1.
        ''' </summary>
        inherited = -1
        [explicit]
        both
    End Enum

    'Container level constant - for Active Directory enumeration
    Public Enum ContainerLevel
        ''' <summary>
        ''' Base 0, OneLevel 1 and SubTree 2 have the same numbers as SearchScope2 below, so a
        ''' conversion between the two enums keeps the meaning.
        ''' </summary>
        ContainerLevelBase = 0
        ContainerLevelOneLevel
        ContainerLevelSubTree
    End Enum

    'Container type constant - for Active Directory enumeration
    Public Enum ContainerType
        ''' <summary>
        ''' Site 0, Domain 1 and OU 2 have the same numbers as SomType above.
        ''' </summary>
        ContainerTypeSite = 0
        ContainerTypeDomain
        ContainerTypeOU
    End Enum

    'ADS_SECURITY_INFO_ENUM
    Public Enum SecurityInformation
        ''' <summary>
        ''' These parts are Or-ed together to choose which pieces of a security descriptor to read
        ''' or write. The SACL part (8) needs the SeSecurityPrivilege handling described with the
        ''' token constants.
        ''' </summary>
        ADS_SECURITY_INFO_OWNER = &H1S
        ADS_SECURITY_INFO_GROUP = &H2S
        ADS_SECURITY_INFO_DACL = &H4S
        ADS_SECURITY_INFO_SACL = &H8S
    End Enum

    'User Access Flags Property
    Public Enum UserAccountFlags As Integer
        ''' <summary>
        ''' userAccountControl is a bit mask tested with And. For example, a normal account is 512
        ''' (&amp;H200), and the same account disabled is 514 (&amp;H200 Or &amp;H2). Values from
        ''' &amp;H10000 up are written without the S suffix because they exceed Short.
        ''' </summary>
        ADS_UF_SCRIPT = &H1S
        ADS_UF_ACCOUNTDISABLE = &H2S
        ADS_UF_HOMEDIR_REQUIRED = &H8S
        ADS_UF_LOCKOUT = &H10S
        ADS_UF_PASSWD_NOTREQD = &H20S
        ADS_UF_PASSWD_CANT_CHANGE = &H40S
        ADS_UF_ENCRYPTED_TEXT_PASSWORD_ALLOWED = &H80S
        ADS_UF_TEMP_DUPLICATE_ACCOUNT = &H100S
        ADS_UF_NORMAL_ACCOUNT = &H200S
        ADS_UF_INTERDOMAIN_TRUST_ACCOUNT = &H800S
        ADS_UF_WORKSTATION_TRUST_ACCOUNT = &H1000S
        ADS_UF_SERVER_TRUST_ACCOUNT = &H2000S
        ADS_UF_DONT_EXPIRE_PASSWD = &H10000
        ADS_UF_MNS_LOGON_ACCOUNT = &H20000
        ADS_UF_SMARTCARD_REQUIRED = &H40000
        ADS_UF_TRUSTED_FOR_DELEGATION = &H80000
        ADS_UF_NOT_DELEGATED = &H100000
        ADS_UF_USE_DES_KEY_ONLY = &H200000
        ADS_UF_DONT_REQUIRE_PREAUTH = &H400000
        ADS_UF_PASSWORD_EXPIRED = &H800000
        ADS_UF_TRUSTED_TO_AUTHENTICATE_FOR_DELEGATION = &H1000000
        ADS_UF_PARTIAL_SECRETS_ACCOUNT = &H4000000
    End Enum

    'Group type property flags
    Public Enum GroupType
        ''' <summary>
        ''' DOMAIN_LOCAL and LOCAL share the value 4, so 4 alone cannot tell which name applies.
        ''' SECURITY_ENABLED is the sign bit, so a security-enabled global group is &amp;H80000002,
        ''' which is -2147483646 as an Integer.
        ''' </summary>
        ADS_GROUP_TYPE_GLOBAL_GROUP = &H2S
        ADS_GROUP_TYPE_DOMAIN_LOCAL_GROUP = &H4S
        ADS_GROUP_TYPE_LOCAL_GROUP = &H4S ' for WinNT objects
        ADS_GROUP_TYPE_UNIVERSAL_GROUP = &H8S
        ADS_GROUP_TYPE_SECURITY_ENABLED = &H80000000
    End Enum

    ' Object access rights enum
    Public Enum AccessRights
        ''' <summary>
        ''' The standard rights occupy &amp;H10000 to &amp;H1000000 and the generic rights the top
        ''' four bits, so GENERIC_READ (&amp;H80000000) is negative as an Integer. The
        ''' directory-specific rights occupy the low nine bits.
        ''' </summary>
        ADS_RIGHT_DELETE = &H10000
        ADS_RIGHT_READ_CONTROL = &H20000
        ADS_RIGHT_WRITE_DAC = &H40000
        ADS_RIGHT_WRITE_OWNER = &H80000
        ADS_RIGHT_SYNCHRONIZE = &H100000
        ADS_RIGHT_ACCESS_SYSTEM_SECURITY = &H1000000
        ADS_RIGHT_GENERIC_READ = &H80000000
        ADS_RIGHT_GENERIC_WRITE = &H40000000
        ADS_RIGHT_GENERIC_EXECUTE = &H20000000
        ADS_RIGHT_GENERIC_ALL = &H10000000
        ADS_RIGHT_DS_CREATE_CHILD = &H1S
        ADS_RIGHT_DS_DELETE_CHILD = &H2S
        ADS_RIGHT_ACTRL_DS_LIST = &H4S
        ADS_RIGHT_DS_SELF = &H8S
        ADS_RIGHT_DS_READ_PROP = &H10S
        ADS_RIGHT_DS_WRITE_PROP = &H20S
        ADS_RIGHT_DS_DELETE_TREE = &H40S
        ADS_RIGHT_DS_LIST_OBJECT = &H80S
        ADS_RIGHT_DS_CONTROL_ACCESS = &H100S
        Self_Write = &H3S
        Validated_Write = &H30S
    End Enum

    ' Acetype
    Public Enum AceType
        ''' <summary>
        ''' Types 5 to 8 are object ACEs, which can carry ObjectType and InheritedObjectType GUIDs
        ''' whose presence is signalled by ObjectAceFlags2.
        ''' </summary>
        ADS_ACETYPE_ACCESS_ALLOWED = &H0S
        ADS_ACETYPE_ACCESS_DENIED = &H1S
        ADS_ACETYPE_SYSTEM_AUDIT = &H2S
        ADS_ACETYPE_ACCESS_ALLOWED_OBJECT = &H5S
        ADS_ACETYPE_ACCESS_DENIED_OBJECT = &H6S
        ADS_ACETYPE_SYSTEM_AUDIT_OBJECT = &H7S
        ADS_ACETYPE_SYSTEM_ALARM_OBJECT = &H8S
    End Enum

    ' AceFlag
    Public Enum AceFlags
        ''' <summary>
        ''' VALID_INHERIT_FLAGS (&amp;H1F) covers the low five bits, including &amp;H1, which has no
        ''' name here. An And with it keeps the inheritance bits and drops the audit bits &amp;H40
        ''' and &amp;H80.
        ''' </summary>
        ADS_ACEFLAG_INHERIT_ACE = &H2S
        ADS_ACEFLAG_NO_PROPAGATE_INHERIT_ACE = &H4S
        ADS_ACEFLAG_INHERIT_ONLY_ACE = &H8S
        ADS_ACEFLAG_INHERITED_ACE = &H10S
        ADS_ACEFLAG_VALID_INHERIT_FLAGS = &H1FS '   0x1f
        ADS_ACEFLAG_SUCCESSFUL_ACCESS = &H40S
        ADS_ACEFLAG_FAILED_ACCESS = &H80S
    End Enum

    ' ObjectFlags
    Public Enum ObjectAceFlags2
        ''' <summary>
        ''' Both bits can be set together (value 3) when an ACE names an object type and an
        ''' inherited object type.
        ''' </summary>
        ADS_FLAG_OBJECT_TYPE_PRESENT = &H1S
        ADS_FLAG_INHERITED_OBJECT_TYPE_PRESENT = &H2S
    End Enum

    ' iadsDSOObject Operation flags
    Public Enum AdsOption
        ''' <summary>
        ''' Each code selects one object option to get or set, so the values are indexes and are
        ''' never combined.
        ''' </summary>
        ADS_OPTION_SERVERNAME = 0
        ADS_OPTION_REFERRALS = 1
        ADS_OPTION_PAGE_SIZE = 2
        ADS_OPTION_SECURITY_MASK = 3
        ADS_OPTION_MUTUAL_AUTH_STATUS = 4
        ADS_OPTION_QUOTA = 5
        ADS_OPTION_PASSWORD_PORTNUMBER = 6
        ADS_OPTION_PASSWORD_METHOD = 7
    End Enum

    ' Search scope Enum
    Public Enum SearchScope2
        ADS_SCOPE_BASE = 0
        ADS_SCOPE_ONELEVEL = 1
        ADS_SCOPE_SUBTREE = 2
    End Enum

    ' Acl Type Enum
    Public Enum AccessControlType2
        ''' <summary>
        ''' Allow 5 and Deny 6 have the same numbers as ADS_ACETYPE_ACCESS_ALLOWED_OBJECT and
        ''' ADS_ACETYPE_ACCESS_DENIED_OBJECT.
        ''' </summary>
        Allow = &H5S
        Deny = &H6S
    End Enum

    'OS Version
    Public Enum OsVersion
        ''' <summary>
        ''' The values rise in declaration order, so a &gt;= comparison tells whether a version is
        ''' at least a given one, and Unknown (0) sorts below all of them.
        ''' </summary>
        OSVersionUnknown = 0
        OSVersionWinNT = 400
        OSVersionWin2000 = 500
        OSVersionWinXP = 501
        OSVersionWin2003 = 502
        OSVersionWin2008 = 600
    End Enum

    'System flag constants
    Public Enum SystemFlags
        ''' <summary>
        ''' &amp;H1 has two names, CR_NTDS_NC and ATTR_NOT_REPLICATED, and the kind of object that
        ''' holds the flags decides which reading applies. DISALLOW_DELETE is the sign bit and
        ''' therefore negative.
        ''' </summary>
        ADS_SYSTEMFLAG_DISALLOW_DELETE = &H80000000
        ADS_SYSTEMFLAG_CONFIG_ALLOW_RENAME = &H40000000
        ADS_SYSTEMFLAG_CONFIG_ALLOW_MOVE = &H20000000
        ADS_SYSTEMFLAG_CONFIG_ALLOW_LIMITED_MOVE = &H10000000
        ADS_SYSTEMFLAG_DOMAIN_DISALLOW_RENAME = &H8000000
        ADS_SYSTEMFLAG_DOMAIN_DISALLOW_MOVE = &H4000000
        ADS_SYSTEMFLAG_CR_NTDS_NC = &H1S
        ADS_SYSTEMFLAG_CR_NTDS_DOMAIN = &H2S
        ADS_SYSTEMFLAG_ATTR_NOT_REPLICATED = &H1S
        ADS_SYSTEMFLAG_ATTR_IS_CONSTRUCTED = &H4S
    End Enum

    'SID type 
    Public Enum SidType
        ''' <summary>
        ''' The values run 1 to 9 implicitly, ending with SidTypeComputer = 9, the same numbering
        ''' that LookupAccountSid writes into its use argument.
        ''' </summary>
        SidTypeUser = 1
        SidTypeGroup
        SidTypeDomain
        SidTypeAlias
        SidTypeWellKnownGroup
        SidTypeDeletedAccount
        SidTypeInvalid
        SidTypeUnknown
        SidTypeComputer
    End Enum

    Public Enum PermissionsReportType
        ''' <summary>
        ''' Unknown is 0, so an unset report kind never matches Security (1) or Auditing (2).
        ''' </summary>
        PermissionsReportTypeUnknown = 0
        PermissionsReportTypeSecurity
        PermissionsReportTypeAuditing
    End Enum

    Public Enum MonikerType2
        ''' <summary>
        ''' LDAP is 0 and GC is 1.
        ''' </summary>
        MonikerTypeLDAP = 0
        MonikerTypeGC
    End Enum

    ' ADODB - LockTypeEnum constant
    Public Enum LockType
        ''' <summary>
        ''' These are ADO's LockTypeEnum numbers, so a member can be passed where a recordset
        ''' expects a lock type.
        ''' </summary>
        adLockReadOnly = &H1S
        adLockPessimistic = &H2S
        adLockOptimistic = &H3S
        adLockBatchOptimistic = &H4S
    End Enum

    ' ADODB - CursorLocationEnum constant
    Public Enum CursorLocation
        ''' <summary>
        ''' These are ADO's CursorLocationEnum numbers; client-side is 3.
        ''' </summary>
        adUseNone = &H1S
        adUseServer = &H2S
        adUseClient = &H3S
    End Enum

    ' ADODB -  CursorTypeEnum constant
    Public Enum CursorType
        ''' <summary>
        ''' These are ADO's CursorTypeEnum numbers, from forward-only 0 to static 3.
        ''' </summary>
        adOpenForwardOnly = &H0S
        adOpenKeyset = &H1S
        adOpenDynamic = &H2S
        adOpenStatic = &H3S
    End Enum

#End Region

#Region "Classes/interfaces"

    ''' <summary>
    ''' The optional ByRef LastLogon defaults to #12:00:00 AM#, which is Date.MinValue. A caller
    ''' that needs the last logon time passes a variable and reads it after the call. Inactivity,
    ''' expiry and disabled checks return Triad rather than Boolean. Error text collected through
    ''' FillErrorBag comes back from GetErrorDetails as string pairs, and IsExceptionOccured reports
    ''' whether any failure was recorded.
    ''' </summary>
    Public Interface IAccountStatus
        Function GetAccountStatus(Optional ByRef LastLogon As Date = #12:00:00 AM#) As Integer
        Function GetAccountStatus(ByVal IsConvertToString As Boolean, Optional ByRef MaskedAccountStatus As Integer = 0) As String
        Function IsAccountUnknown() As Boolean
        Function IsAccountInActive(Optional ByRef LastLogon As Date = #12:00:00 AM#) As Triad
        Function IsAccountExpired() As Triad
        Function IsAccountDisabled() As Triad
        ReadOnly Property IsExceptionOccured As Boolean
        ReadOnly Property IsUnknown As Boolean
        Function GetErrorDetails() As Dictionary(Of String, String)
        Sub FillErrorBag(ByVal ErrorDescription As String, ByVal ErrorInfo As String)
        Property InactiveThresholdDate As DateTime
    End Interface

    Public Interface IDomainControllerList
        ''' <summary>
        ''' Implementers expose the controller names only as a read-only array.
        ''' </summary>
        ReadOnly Property DomainControllersList As String()
    End Interface

#End Region

End Module
End Namespace
