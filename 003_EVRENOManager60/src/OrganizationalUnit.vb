' Supplies the column lists, table names, SQL, database schema, Insight summary items and built-in
' report items for organizational-unit reports, and drives their data collection. Collect makes
' sure the database exists through CheckDB, reads the report's stored status, clears old rows on
' refresh, then hands the connection settings to a collector object whose CollectData fills the
' tables. For the Insight summary, Collect first builds the item objects through
' FillInsightReportItemsTable, then calls itself for each needed primary report through
' CollectPrimaryReportForInsightReportItems. HostName, DomainName, AppPath and the connection
' properties must be set first, because every filter and file path is built from them.
Imports VB = Microsoft.VisualBasic
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports EvrenoReporting

''' <summary>
''' The ProgId attribute gives the string COM clients use to create this class once the assembly is
''' registered for COM, so those clients reach the same properties and methods as .NET callers.
''' </summary>
<ProgId("OrganizationalUnit_NET.OrganizationalUnit")> Public Class OrganizationalUnit
#Region "Declare Constants"
    'Tab names
    Private Const REPORTNAME_ORGANIZATIONALUNITS_GENERAL As String = "organizationalUnitReport1" 'General
    ''' <summary>
    ''' Each report ID below is the key used across the class. GetReportID maps tab names to it, and
    ''' the Select Case blocks for fields, tables, FROM clauses and status names branch on it. The
    ''' same string is written as the report ID or report name when status and error rows are
    ''' cleared or read, so changing a value stops the code from matching rows stored under the old
    ''' one.
    ''' </summary>
    Private Const REPORTNAME_ORGANIZATIONALUNITS_MANAGED_BY As String = "organizationalUnitReport2" 'Managed By
    Private Const REPORTNAME_ORGANIZATIONALUNITS_OBJECT As String = "organizationalUnitReport3" 'Object
    Private Const REPORTNAME_ORGANIZATIONALUNITS_SECURITY As String = "organizationalUnitReport4" 'Security
    Private Const REPORTNAME_ORGANIZATIONALUNITS_AUDITING As String = "organizationalUnitReport5" 'Auditing
    Private Const REPORTNAME_ORGANIZATIONALUNITS_GROUP_POLICY As String = "organizationalUnitReport6" 'Group Policy
    Private Const REPORTNAME_ORGANIZATIONALUNITS_DELEGATED_PERMISSIONS As String = "organizationalUnitReport7"  'Delegated Permissions
    Private Const REPORTNAME_ORGANIZATIONALUNITS_MEMBERS As String = "organizationalUnitReport8" 'Members
    Private Const REPORTNAME_ORGANIZATIONALUNITS_DELETED_OBJECTS As String = "organizationalUnitReport9" 'Deleted Objects
    ''' <summary>
    ''' The Insight summary ID has no field list or FROM clause, so Query returns an empty string
    ''' for it; GetTableName maps it to tblOUInsight.
    ''' </summary>
    Private Const REPORTNAME_INSIGHTSUMMARY As String = "organizationalUnitInsightReport" 'Insight Summary

    'Table names
    Private Const TABLENAME_ORGANIZATIONALUNITS As String = "organizationalUnit"

    'Insight Report constants
    Private Const DEFAULT_TOTAL_USERS_IN_OU As Short = 30
    ''' <summary>
    ''' These are the default N values: 30 for the "more than N members" items (Insight item 5 and
    ''' built-in item 5) and 5 for the "less than N members" items (item 6 in both). They are used
    ''' when default parameters are stored and when no stored N is found at query time.
    ''' </summary>
    Private Const DEFAULT_USER_COUNT_FOR_EMPTY_OU As Short = 5

#End Region 'Constants

#Region "Declare Variables"
    Private Const CONST_DEFAULT_PROJECT_DB_NAME As String = "ARKADOU.ark"

    Private m_strAppPath As String 'Application path
    Private m_strConnectAsUser As String 'ConnectAs user name
    Private m_strDomainName As String 'Domain name
    ''' <summary>
    ''' The connection credentials are kept only to be copied onto the collector object in Collect;
    ''' the write-only properties give no way to read them back out.
    ''' </summary>
    Private m_strConnectAsPassword As String 'ConnectAs pwd
    Private m_strHostName As String 'Host name
    ''' <summary>
    ''' Holds a bare database file name, not a path; GetDbName joins it to AppPath. It stays empty
    ''' until Collect calls SetProjectDBName or GetDbName asks for a derived name, and once set it
    ''' is not replaced by either of them.
    ''' </summary>
    Private m_strProjectDBName As String 'Report DB name
    ''' <summary>
    ''' Read directly in Collect and through the m_eReportType property elsewhere; both refer to
    ''' this one field. It decides the wording of Insight item names and whether prompts are skipped
    ''' for object-based built-in reports.
    ''' </summary>
    Private m_ReportType As Support.Common.ReportTypeEnum 'Report type.
    Private m_bolDomainFilterPresent As Boolean
    Private Const CLASS_NAME_STR As String = "OrganizationalUnit"

    ''' <summary>
    ''' Backing fields for the two Insight coordination flags exposed as
    ''' m_blnIsInsightReportCollectionCalled and m_blnIsPrimaryEnumIDCollectionCompleted; the rest
    ''' of the class reads and writes them only through those properties.
    ''' </summary>
    Private m_blnIsTotalUserCountPresent As Boolean
    Private m_blnIsPreviousEnumIDDeleted As Boolean
    ''' <summary>
    ''' Passed to the collector as its TargetHostName alongside HostName; the query filters built in
    ''' this class use HostName only.
    ''' </summary>
    Private m_strTargetHostName As String
    Private m_InstallFolderPath As String

    ''' <summary>
    ''' The quick-report settings are not used by this class itself; Collect copies both onto the
    ''' collector before each run.
    ''' </summary>
    Private m_blnIsReportDataCollectionCalledFromQuickReport As Boolean
    Private m_strQuickReportID As String

#End Region 'Variables

#Region "Properties"
    ''' <summary>
    ''' Copied onto the collector in Collect and onto ADObjectInfoBase before it checks the built-in
    ''' reports database.
    ''' </summary>
    Public Property AppInstallFolderPath() As String
        Get
            Return m_InstallFolderPath
        End Get
        Set(ByVal Value As String)
            m_InstallFolderPath = Value
        End Set
    End Property

    Public Property TargetHostName() As String
        Get
            Return m_strTargetHostName
        End Get
        Set(ByVal strTargetHostName As String)
            m_strTargetHostName = strTargetHostName
        End Set
    End Property

    Public Property AppPath() As String
        Get
            Return m_strAppPath
        End Get
        Set(ByVal Value As String)
            ' Also sets the shared EvrenoConstants.gstrAppPath, so the last path set on any
            ' instance is the one that shared value holds.
            m_strAppPath = Value
            'Set the AppPath at a central place so all modules can use this value.
            EvrenoConstants.gstrAppPath = Value
        End Set
    End Property
    ''' <summary>
    ''' Write-only. Every FROM clause, Zap filter, status lookup and Insight query filters on this
    ''' value, and GetDbName uses it when it first derives a database name.
    ''' </summary>
    Public WriteOnly Property HostName() As String
        Set(ByVal Value As String)
            m_strHostName = Value
        End Set
    End Property
    Public WriteOnly Property ConnectAsPassword() As String
        Set(ByVal Value As String)
            m_strConnectAsPassword = Value
        End Set
    End Property
    ''' <summary>
    ''' Write-only. Paired with HostName in every [DomainName] filter, and also used as one of the
    ''' error sources when Collect clears old error rows.
    ''' </summary>
    Public WriteOnly Property DomainName() As String
        Set(ByVal Value As String)
            m_strDomainName = Value
        End Set
    End Property
    Public WriteOnly Property ConnectAsUser() As String
        Set(ByVal Value As String)
            m_strConnectAsUser = Value
        End Set
    End Property

    ''' <summary>
    ''' Set to False by the constructor; Collect passes this flag and QuickReportID to the collector
    ''' unchanged.
    ''' </summary>
    Public Property IsFromQuickReport() As Boolean
        Get
            Return m_blnIsReportDataCollectionCalledFromQuickReport
        End Get
        Set(ByVal blnIsReportDataCollectionCalledFromQuickReport As Boolean)
            m_blnIsReportDataCollectionCalledFromQuickReport = blnIsReportDataCollectionCalledFromQuickReport
        End Set
    End Property

    Public Property QuickReportID() As String
        Get
            Return m_strQuickReportID
        End Get
        Set(ByVal strQuickReportID As String)
            m_strQuickReportID = strQuickReportID
        End Set
    End Property
#End Region 'Properties

#Region "Constructor"
    ''' <summary>
    ''' Starting with an Unknown report type lets the first Collect call adopt the caller's type,
    ''' and the empty database name lets Collect or GetDbName supply one later.
    ''' </summary>
    Public Sub New()
        m_strProjectDBName = String.Empty
        ' Assigns through the private m_eReportType property, which writes m_ReportType.
        m_eReportType = Support.Common.ReportTypeEnum.ReportTypeUnknown
        IsFromQuickReport = False
    End Sub
#End Region

#Region "Get Report ID"
    'Returns the report ID for the tab name specified
    Private ReadOnly Property GetReportID(ByVal strReportName As String) As String
        Get
            ' Any name not listed returns an empty string, and callers such as GetTabNames append
            ' that value without checking it.
            Dim strReportID As String = String.Empty
            Dim strName As String = Trim(strReportName)
            ' Only the text after the first hyphen is matched, so a full name from
            ' GetReportNameForData maps back to its ID: "organizational Units-Managed By" becomes
            ' "Managed By" and returns organizationalUnitReport2. A name with no hyphen, such as
            ' "Members", is matched as it stands; the text after the hyphen is not trimmed again.
            If InStr(strName, "-") <> 0 Then
                strName = Mid(strName, InStr(strName, "-") + 1)
            End If
            Select Case strName
                Case "General"
                    strReportID = REPORTNAME_ORGANIZATIONALUNITS_GENERAL
                Case "Managed By"
                    strReportID = REPORTNAME_ORGANIZATIONALUNITS_MANAGED_BY
                Case "Object"
                    strReportID = REPORTNAME_ORGANIZATIONALUNITS_OBJECT
                Case "Security"
                    strReportID = REPORTNAME_ORGANIZATIONALUNITS_SECURITY
                Case "Auditing"
                    strReportID = REPORTNAME_ORGANIZATIONALUNITS_AUDITING
                Case "Group Policy"
                    strReportID = REPORTNAME_ORGANIZATIONALUNITS_GROUP_POLICY
                Case "Delegated Permissions"
                    strReportID = REPORTNAME_ORGANIZATIONALUNITS_DELEGATED_PERMISSIONS
                Case "Members"
                    strReportID = REPORTNAME_ORGANIZATIONALUNITS_MEMBERS
                Case "Deleted Objects"
                    strReportID = REPORTNAME_ORGANIZATIONALUNITS_DELETED_OBJECTS
                Case "Insight Summary"
                    strReportID = REPORTNAME_INSIGHTSUMMARY
            End Select
            Return strReportID
        End Get
    End Property
#End Region

#Region "Get list box items"
    ''' <summary>
    ''' Builds the list shown to the user as "name;reportID" pairs, e.g.
    ''' "General;organizationalUnitReport1". ReportList gives nine tabs ending with Deleted Objects,
    ''' DialogItems gives the first eight, and any other option value returns Nothing. The Insight
    ''' summary is not in either list; GetInsightReportName supplies its entry in the same format.
    ''' </summary>
    Public ReadOnly Property GetTabNames(Optional ByVal ListOption As Short = Support.Common.TabDisplayList.ReportList) As String()
        Get
            Dim objStringArray() As String = Nothing
            Dim j As Short
            Select Case ListOption
                Case Support.Common.TabDisplayList.ReportList
                    ' Deleted Objects, the ninth entry here, is the only tab missing from the
                    ' dialog list below.
                    ReDim objStringArray(8)
                    objStringArray(0) = "General"
                    objStringArray(1) = "Managed By"
                    objStringArray(2) = "Object"
                    objStringArray(3) = "Security"
                    objStringArray(4) = "Auditing"
                    objStringArray(5) = "Group Policy"
                    objStringArray(6) = "Delegated Permissions"
                    objStringArray(7) = "Members"
                    objStringArray(8) = "Deleted Objects"
                Case Support.Common.TabDisplayList.DialogItems
                    ReDim objStringArray(7)
                    objStringArray(0) = "General"
                    objStringArray(1) = "Managed By"
                    objStringArray(2) = "Object"
                    objStringArray(3) = "Security"
                    objStringArray(4) = "Auditing"
                    objStringArray(5) = "Group Policy"
                    objStringArray(6) = "Delegated Permissions"
                    objStringArray(7) = "Members"
            End Select
            If Not (objStringArray Is Nothing) Then
                For j = 0 To UBound(objStringArray)
                    Dim strTemp As String = Me.GetReportID(Trim(objStringArray(j)))
                    objStringArray(j) = objStringArray(j) & ";" & strTemp
                Next
            End If
            GetTabNames = CType(VB.Compatibility.VB6.CopyArray(objStringArray), String())
        End Get
    End Property
#End Region 'Get list box items

#Region "Fields"
    ''' <summary>
    ''' Every report except Deleted Objects maps to the one class name organizationalUnit; Deleted
    ''' Objects and unknown IDs leave the array Nothing. Collect hands the result to the collector,
    ''' and its enumeration cleanup loops over it only for reports other than the Insight summary
    ''' and Deleted Objects.
    ''' </summary>
    Private ReadOnly Property GetReportFilterClassName(ByVal strReportID As String) As String()
        Get
            Dim strArray() As String = Nothing
            Select Case strReportID
                Case REPORTNAME_ORGANIZATIONALUNITS_GENERAL, REPORTNAME_ORGANIZATIONALUNITS_MANAGED_BY, _
                     REPORTNAME_ORGANIZATIONALUNITS_OBJECT, REPORTNAME_ORGANIZATIONALUNITS_SECURITY, _
                     REPORTNAME_ORGANIZATIONALUNITS_AUDITING, REPORTNAME_ORGANIZATIONALUNITS_GROUP_POLICY, _
                     REPORTNAME_ORGANIZATIONALUNITS_DELEGATED_PERMISSIONS, REPORTNAME_ORGANIZATIONALUNITS_MEMBERS, _
                     REPORTNAME_INSIGHTSUMMARY
                    ReDim strArray(0)
                    strArray(0) = TABLENAME_ORGANIZATIONALUNITS
            End Select
            GetReportFilterClassName = CType(VB.Compatibility.VB6.CopyArray(strArray), String())
        End Get
    End Property

    ''' <summary>
    ''' Unlike GetReportFilterClassName this ignores the report ID and always returns a one-element
    ''' array holding organizationalUnit.
    ''' </summary>
    Public ReadOnly Property GetPermissionsReportFilterClassName(ByVal strReportID As String) As String()
        Get
            Dim strArray(0) As String
            strArray(0) = TABLENAME_ORGANIZATIONALUNITS
            GetPermissionsReportFilterClassName = CType(VB.Compatibility.VB6.CopyArray(strArray), String())
        End Get
    End Property
    ''' <summary>
    ''' Returns a report's display column names as an Object array. CheckDB creates columns under
    ''' these same names, so Fields can bracket them straight into SQL without any mapping. Security
    ''' and Auditing share one list. Unknown IDs and the Insight summary return an empty string
    ''' rather than an array, which is why Fields tests IsArray before looping.
    ''' </summary>
    Public ReadOnly Property GetAllFields(ByVal strReportID As String) As Object
        Get
            Select Case strReportID
                Case REPORTNAME_ORGANIZATIONALUNITS_GENERAL
                    Dim objFields(7) As Object
                    objFields(0) = "Object Name"
                    objFields(1) = "Fully qualified domain name of object"
                    objFields(2) = "Description"
                    objFields(3) = "Street"
                    objFields(4) = "City"
                    objFields(5) = "State/province"
                    objFields(6) = "Zip/Postal Code"
                    objFields(7) = "Country/region"
                    GetAllFields = objFields
                Case REPORTNAME_ORGANIZATIONALUNITS_MANAGED_BY
                    Dim objFields(2) As Object
                    objFields(0) = "Object Name"
                    objFields(1) = "Fully qualified domain name of object"
                    objFields(2) = "Managed by"
                    GetAllFields = objFields
                Case REPORTNAME_ORGANIZATIONALUNITS_OBJECT
                    Dim objFields(6) As Object
                    objFields(0) = "Object Name"
                    objFields(1) = "Fully qualified domain name of object"
                    objFields(2) = "Object class"
                    objFields(3) = "Created"
                    objFields(4) = "Modified"
                    objFields(5) = "Original USN"
                    objFields(6) = "Current USN"
                    GetAllFields = objFields
                Case REPORTNAME_ORGANIZATIONALUNITS_SECURITY
                    Dim objFields(7) As Object
                    objFields(0) = "Object Name"
                    objFields(1) = "Fully qualified domain name of object"
                    objFields(2) = "Owner"
                    objFields(3) = "Name"
                    objFields(4) = "Type"
                    objFields(5) = "Permissions"
                    objFields(6) = "Inherited"
                    objFields(7) = "Apply To"
                    GetAllFields = objFields
                Case REPORTNAME_ORGANIZATIONALUNITS_AUDITING
                    Dim objFields(7) As Object
                    objFields(0) = "Object Name"
                    objFields(1) = "Fully qualified domain name of object"
                    objFields(2) = "Owner"
                    objFields(3) = "Name"
                    objFields(4) = "Type"
                    objFields(5) = "Permissions"
                    objFields(6) = "Inherited"
                    objFields(7) = "Apply To"
                    GetAllFields = objFields
                Case REPORTNAME_ORGANIZATIONALUNITS_GROUP_POLICY
                    Dim objFields(5) As Object
                    objFields(0) = "Object Name"
                    objFields(1) = "Fully qualified domain name of object"
                    objFields(2) = "Block Policy Inheritance"
                    objFields(3) = "Group Policy Object Links"
                    objFields(4) = "No Override"
                    objFields(5) = "Disabled"
                    GetAllFields = objFields
                Case REPORTNAME_ORGANIZATIONALUNITS_DELEGATED_PERMISSIONS
                    Dim objFields(3) As Object
                    objFields(0) = "Object Name"
                    objFields(1) = "Fully qualified domain name of object"
                    objFields(2) = "Name"
                    objFields(3) = "Delegated Task"
                    GetAllFields = objFields
                Case REPORTNAME_ORGANIZATIONALUNITS_MEMBERS
                    Dim objFields(4) As Object
                    objFields(0) = "Object Name"
                    objFields(1) = "Fully qualified domain name of object"
                    objFields(2) = "Member Type"
                    objFields(3) = "Member Name"
                    objFields(4) = "Member Description"
                    GetAllFields = objFields
                Case REPORTNAME_ORGANIZATIONALUNITS_DELETED_OBJECTS
                    Dim objFields(4) As Object
                    objFields(0) = "Object Name"
                    objFields(1) = "Object GUID"
                    objFields(2) = "Created"
                    objFields(3) = "Deleted"
                    objFields(4) = "Last known parent"
                    GetAllFields = objFields
                Case Else
                    GetAllFields = ""
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Turns GetAllFields into a bracketed, comma-separated SELECT list; Managed By gives "[Object
    ''' Name],[Fully qualified domain name of object],[Managed by]". The brackets are needed because
    ''' the names contain spaces and a slash. Anything that is not an array yields an empty string,
    ''' which Query treats as having no query.
    ''' </summary>
    Public ReadOnly Property Fields(ByVal strReportID As String) As String
        Get
            Dim strFields As String = ""
            Dim arrFields As Object = GetAllFields(strReportID)
            If IsArray(arrFields) Then
                Dim Count As Short
                Dim iIndex As Short = UBound(arrFields)
                For Count = 0 To iIndex
                    strFields = strFields & "[" & arrFields(Count) & "]"
                    If Count < iIndex Then strFields = strFields & ","
                Next
            End If
            Fields = strFields
        End Get
    End Property

    ''' <summary>
    ''' Builds the FROM clause with a leading space, plus the domain and host filter, so it can be
    ''' appended right after Fields. Values pass through ReportDatabaseUtilities.Quotes. Unknown IDs
    ''' and the Insight summary give an empty string.
    ''' </summary>
    Private ReadOnly Property DetailTableFromFieldString(ByVal strReportID As String) As String
        Get
            Dim strTableFromString As String
            Select Case strReportID
                Case REPORTNAME_ORGANIZATIONALUNITS_GENERAL
                    ' Every branch applies the same domain and host filter, so a database file
                    ' shared by several domains or hosts returns only the current pair's rows.
                    strTableFromString = " From tblOUGeneral where [DomainName] = " & ReportDatabaseUtilities.Quotes(m_strDomainName) & " and [HostName] = " & ReportDatabaseUtilities.Quotes(m_strHostName)
                Case REPORTNAME_ORGANIZATIONALUNITS_MANAGED_BY
                    strTableFromString = " From tblOUManagedBy where [DomainName] = " & ReportDatabaseUtilities.Quotes(m_strDomainName) & " and [HostName] = " & ReportDatabaseUtilities.Quotes(m_strHostName)
                Case REPORTNAME_ORGANIZATIONALUNITS_OBJECT
                    strTableFromString = " From tblOUObject where [DomainName] = " & ReportDatabaseUtilities.Quotes(m_strDomainName) & " and [HostName] = " & ReportDatabaseUtilities.Quotes(m_strHostName)
                Case REPORTNAME_ORGANIZATIONALUNITS_SECURITY
                    strTableFromString = " From tblOUSecurity where [DomainName] = " & ReportDatabaseUtilities.Quotes(m_strDomainName) & " and [HostName] = " & ReportDatabaseUtilities.Quotes(m_strHostName)
                Case REPORTNAME_ORGANIZATIONALUNITS_AUDITING
                    strTableFromString = " From tblOUAuditing where [DomainName] = " & ReportDatabaseUtilities.Quotes(m_strDomainName) & " and [HostName] = " & ReportDatabaseUtilities.Quotes(m_strHostName)
                Case REPORTNAME_ORGANIZATIONALUNITS_GROUP_POLICY
                    strTableFromString = " From tblOUGroupPolicy where [DomainName] = " & ReportDatabaseUtilities.Quotes(m_strDomainName) & " and [HostName] = " & ReportDatabaseUtilities.Quotes(m_strHostName)
                Case REPORTNAME_ORGANIZATIONALUNITS_DELEGATED_PERMISSIONS
                    strTableFromString = " From tblOUDelegatedPerm where [DomainName] = " & ReportDatabaseUtilities.Quotes(m_strDomainName) & " and [HostName] = " & ReportDatabaseUtilities.Quotes(m_strHostName)
                Case REPORTNAME_ORGANIZATIONALUNITS_MEMBERS
                    strTableFromString = " From tblOUMembers where [DomainName] = " & ReportDatabaseUtilities.Quotes(m_strDomainName) & " and [HostName] = " & ReportDatabaseUtilities.Quotes(m_strHostName)
                Case REPORTNAME_ORGANIZATIONALUNITS_DELETED_OBJECTS
                    strTableFromString = " From [tblOUDeletedObjects] where [DomainName] = " & ReportDatabaseUtilities.Quotes(m_strDomainName) & " and [HostName] = " & ReportDatabaseUtilities.Quotes(m_strHostName)
                Case Else
                    strTableFromString = ""
            End Select
            DetailTableFromFieldString = strTableFromString
        End Get
    End Property

    ''' <summary>
    ''' Only Security, Auditing and Delegated Permissions are sorted, by object name and then by
    ''' account name; every other report gets an empty string and so no ORDER BY.
    ''' </summary>
    Private ReadOnly Property OrderByString(ByVal strReportID As String) As String
        Get
            Dim strOrderBy As String = String.Empty
            Select Case strReportID
                Case REPORTNAME_ORGANIZATIONALUNITS_SECURITY, REPORTNAME_ORGANIZATIONALUNITS_AUDITING
                    strOrderBy = " ORDER BY [OBJECT NAME], [NAME]"
                Case REPORTNAME_ORGANIZATIONALUNITS_DELEGATED_PERMISSIONS
                    strOrderBy = " ORDER BY [OBJECT NAME], [NAME]"
            End Select
            OrderByString = strOrderBy
        End Get
    End Property

    ''' <summary>
    ''' Joins the three parts into one statement, e.g. for Security "Select [Object Name],...,[Apply
    ''' To] From tblOUSecurity where [DomainName] = ... and [HostName] = ... ORDER BY [OBJECT NAME],
    ''' [NAME]". The Insight summary skips all three builders, so its field list stays empty and the
    ''' result is an empty string; an unknown ID also gives an empty string because Fields returns
    ''' one.
    ''' </summary>
    Public ReadOnly Property Query(ByVal strReportID As String) As String
        Get
            Dim strField As String = ""
            Dim strFrom As String = ""
            Dim strOrderBy As String = ""

            Query = String.Empty
            If strReportID = REPORTNAME_INSIGHTSUMMARY Then
                'Report type = Insight summary and no fields
            Else
                strField = Me.Fields(strReportID)
                strFrom = Me.DetailTableFromFieldString(strReportID)
                strOrderBy = Me.OrderByString(strReportID)
            End If

            If ReportDatabaseUtilities.ISEmpty(strField) = False And ReportDatabaseUtilities.ISEmpty(strFrom) = False Then
                Query = "Select " & strField & strFrom & strOrderBy
            End If
        End Get
    End Property

#End Region 'Fields

#Region "Default Query - No Filter"
    ''' <summary>
    ''' Same SELECT and FROM as Query but with no ORDER BY and no emptiness check, so for an ID with
    ''' no fields or table the result is just "Select ".
    ''' </summary>
    Public ReadOnly Property DefaultQuery(ByVal strReportID As String) As String
        Get
            DefaultQuery = String.Empty
            DefaultQuery = "Select " & Fields(strReportID) & DetailTableFromFieldString(strReportID)
        End Get
    End Property
#End Region

#Region "GetTableName - To Create Default Output Table"
    ''' <summary>
    ''' Always returns a one-element array whose entry is the table CheckDB creates for that report,
    ''' or Nothing for an unknown ID. Collect passes entry 0 to the collector as the output table,
    ''' and the Insight and built-in code turn primary report IDs into table names through this
    ''' property.
    ''' </summary>
    Public ReadOnly Property GetTableName(ByVal strReportID As String) As String()
        Get
            Dim strTableNames(0) As String
            Select Case strReportID
                Case REPORTNAME_ORGANIZATIONALUNITS_GENERAL
                    strTableNames(0) = "tblOUGeneral"
                Case REPORTNAME_ORGANIZATIONALUNITS_MANAGED_BY
                    strTableNames(0) = "tblOUManagedBy"
                Case REPORTNAME_ORGANIZATIONALUNITS_OBJECT
                    strTableNames(0) = "tblOUObject"
                Case REPORTNAME_ORGANIZATIONALUNITS_SECURITY
                    strTableNames(0) = "tblOUSecurity"
                Case REPORTNAME_ORGANIZATIONALUNITS_AUDITING
                    strTableNames(0) = "tblOUAuditing"
                Case REPORTNAME_ORGANIZATIONALUNITS_GROUP_POLICY
                    strTableNames(0) = "tblOUGroupPolicy"
                Case REPORTNAME_ORGANIZATIONALUNITS_DELEGATED_PERMISSIONS
                    strTableNames(0) = "tblOUDelegatedPerm"
                Case REPORTNAME_ORGANIZATIONALUNITS_MEMBERS
                    strTableNames(0) = "tblOUMembers"
                Case REPORTNAME_ORGANIZATIONALUNITS_DELETED_OBJECTS
                    strTableNames(0) = "tblOUDeletedObjects"
                Case REPORTNAME_INSIGHTSUMMARY
                    strTableNames(0) = "tblOUInsight"
            End Select
            GetTableName = CType(VB.Compatibility.VB6.CopyArray(strTableNames), String())
        End Get
    End Property
#End Region 'GetTableName - To Create Default Output Table

#Region "Collect Data"
#Region "Get Insight Report Name"
    ''' <summary>
    ''' Gives the Insight summary's entry in the same "name;ID" form as GetTabNames: "Insight
    ''' Summary;organizationalUnitInsightReport".
    ''' </summary>
    Public ReadOnly Property GetInsightReportName() As String
        Get
            Dim strItem As String
            strItem = "Insight Summary"
            Dim strReportID As String = GetReportID(strItem)
            strItem = strItem & ";" & strReportID
            GetInsightReportName = strItem
        End Get
    End Property
#End Region

#Region "Declare module level variables"

    ''Variable used to store a boolean flag indicating if Insight Report
    ''data collection is being called
    Private Property m_blnIsInsightReportCollectionCalled() As Boolean
        Get
            ' Set True just before the outer Insight Collect runs its nested primary-report
            ' collections and back to False after them, so each nested Collect can tell that it is
            ' part of an Insight run.
            Return m_blnIsTotalUserCountPresent
        End Get
        Set(ByVal Value As Boolean)
            m_blnIsTotalUserCountPresent = Value
        End Set
    End Property

    ''Variable used to store a boolean flag indicating if primary enum ID collection has been completed
    Private Property m_blnIsPrimaryEnumIDCollectionCompleted() As Boolean
        Get
            ' Within an Insight run, the first nested refresh clears the enumerated-object rows
            ' and sets this True, so later nested refreshes skip that step and keep the objects
            ' already enumerated. Collect resets it to False before and after each run.
            Return m_blnIsPreviousEnumIDDeleted
        End Get
        Set(ByVal Value As Boolean)
            m_blnIsPreviousEnumIDDeleted = Value
        End Set
    End Property

    ''Variable used to store Insight Report Type
    Private Property m_eReportType() As Support.Common.ReportTypeEnum
        Get
            ' Wraps m_ReportType; Collect sets it once, while it is still Unknown.
            Return m_ReportType
        End Get
        Set(ByVal Value As Support.Common.ReportTypeEnum)
            m_ReportType = Value
        End Set
    End Property

    ''Variable used to store a boolean flag which will be used while 
    ''collecting primary data for Insight Report
    Private Property m_blnAllowUserToStopCollection() As Boolean
        Get
            Return m_bolDomainFilterPresent
        End Get
        Set(ByVal Value As Boolean)
            m_bolDomainFilterPresent = Value
        End Set
    End Property

#End Region

#Region "GetReportNameForData - Get Report name for status msg"
    ''' <summary>
    ''' Turns a report ID into the status-message name "organizational Units-&lt;tab&gt;", e.g.
    ''' organizationalUnitReport8 gives "organizational Units-Members". Because GetReportID keeps
    ''' only the text after the first hyphen, each of these names maps back to its ID. An unknown ID
    ''' is appended as is after the prefix.
    ''' </summary>
    Private Function GetReportNameForData(ByRef strClass As String) As String
        Select Case strClass
            Case REPORTNAME_ORGANIZATIONALUNITS_GENERAL
                GetReportNameForData = "organizational Units-General"
            Case REPORTNAME_ORGANIZATIONALUNITS_MANAGED_BY
                GetReportNameForData = "organizational Units-Managed By"
            Case REPORTNAME_ORGANIZATIONALUNITS_OBJECT
                GetReportNameForData = "organizational Units-Object"
            Case REPORTNAME_ORGANIZATIONALUNITS_SECURITY
                GetReportNameForData = "organizational Units-Security"
            Case REPORTNAME_ORGANIZATIONALUNITS_AUDITING
                GetReportNameForData = "organizational Units-Auditing"
            Case REPORTNAME_ORGANIZATIONALUNITS_GROUP_POLICY
                GetReportNameForData = "organizational Units-Group Policy"
            Case REPORTNAME_ORGANIZATIONALUNITS_DELEGATED_PERMISSIONS
                GetReportNameForData = "organizational Units-Delegated Permissions"
            Case REPORTNAME_ORGANIZATIONALUNITS_MEMBERS
                GetReportNameForData = "organizational Units-Members"
            Case REPORTNAME_ORGANIZATIONALUNITS_DELETED_OBJECTS
                GetReportNameForData = "organizational Units-Deleted Objects"
            Case REPORTNAME_INSIGHTSUMMARY
                GetReportNameForData = "organizational Units-Insight"
            Case Else
                GetReportNameForData = "organizational Units" & "-" & strClass
        End Select
    End Function
#End Region 'GetReportNameForData - Get Report name for status msg

#Region "Collect Users : Do the Enum."
    ''' <summary>
    ''' Runs data collection for one report and returns True only when the collector was reached and
    ''' finished without a runtime error; False also covers a report already done, a declined prompt
    ''' and a database that could not be created. Once the database check passes,
    ''' strCollectionStatus carries the status stored in the project database, re-read after
    ''' collection. A zero lngWndHandle means no prompts are shown. The optional Insight arguments
    ''' are used only for the Insight summary ID.
    ''' </summary>
    Public Function Collect(ByRef strCollectionStatus As String, ByVal strReportID As String, _
            ByVal iReportType As Short, ByVal strDatabaseName As String, ByVal lngWndHandle As Integer, _
            ByVal blnRefreshData As Boolean, ByVal IsScheduleMode As Boolean, _
            Optional ByRef varInsightReportItemObjects As Object = Nothing, _
            Optional ByRef blnIsAnyInsightItemPrimaryReportDataCollected As Boolean = False) As Boolean
        On Error GoTo ErrHandler
        Dim bolAllTablesDeletedBeforeDataCollection As Boolean
        Dim intUserResponse As DialogResult
        Dim bolCollectionStatus As Boolean
        Dim strClass() As String
        Dim i As Short
        Dim strTables() As String
        Dim objOU As MelteRio.OrganizationalUnit

        ' The first database name given sticks: later calls with other names do not change
        ' m_strProjectDBName, although this method still builds its own paths from
        ' strDatabaseName.
        If ReportDatabaseUtilities.ISEmpty(m_strProjectDBName) Then
            SetProjectDBName(strDatabaseName)
        End If

        'Set the report type
        If Me.m_ReportType = Support.Common.ReportTypeEnum.ReportTypeUnknown Then
            ' Only the first call's type is kept, so nested calls that pass BK_REPORT do not
            ' replace the type set by the outer call.
            m_eReportType = CType(iReportType, Support.Common.ReportTypeEnum)
        End If

        ' CheckDB returns True for an existing file and otherwise tries to create it; on failure
        ' Collect exits with False before any status is read.
        If CheckDB(GetProjectDBName(strDatabaseName)) = False Then Exit Function

        bolAllTablesDeletedBeforeDataCollection = False
        bolCollectionStatus = False
        Collect = False

        ' The status strings compared in this method are "Canceled", "Done" and "Error"; the
        ' Insight path below also sets "Not collected".
        strCollectionStatus = ReportDatabaseUtilities.GetReportStatus(strReportID, GetProjectDBName(strDatabaseName), m_strDomainName, m_strHostName)
        ' Without a refresh request, a detail report whose last run was canceled either asks the
        ' user, when there is a window, or is skipped. The Insight summary is always rebuilt: its
        ' tables are marked for clearing and its status forced to "Not collected" so the
        ' collection block below runs.
        If blnRefreshData = False Then
            If strReportID <> REPORTNAME_INSIGHTSUMMARY Then
                ' Answering Yes here marks the tables for clearing, the same path a refresh takes;
                ' answering No returns False without touching any data.
                If strCollectionStatus = "Canceled" Then
                    If lngWndHandle <> 0 Then
                        intUserResponse = MessageBox.Show("The previous data collection was canceled." & vbCrLf & _
                                                          "Do you want to refresh data?", "EVRENO", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                        If intUserResponse = DialogResult.No Then Exit Function
                        bolAllTablesDeletedBeforeDataCollection = True
                    Else
                        Exit Function
                    End If
                End If
            Else
                bolAllTablesDeletedBeforeDataCollection = True
                strCollectionStatus = "Not collected"
            End If
        End If

        ' strClass is Nothing for Deleted Objects; strTables always has exactly one entry.
        strClass = GetReportFilterClassName(strReportID)
        strTables = GetTableName(strReportID)

        'First check if all tables should be deleted or a table needs to be deleted.
        If blnRefreshData = True Or bolAllTablesDeletedBeforeDataCollection = True Then
            'Need to delete all tables associated with this report before starting the data collection.
            For i = 0 To UBound(strTables)
                ' The filter deletes only rows for the current domain and host, so data from other
                ' domains or hosts in the same database file survives a refresh. strTables has one
                ' entry, so the loop runs once.
                ReportDatabaseUtilities.Zap(strTables(i), GetProjectDBName(strDatabaseName), "[DomainName] = " _
                            & ReportDatabaseUtilities.Quotes(m_strDomainName) & " and [HostName] = " & ReportDatabaseUtilities.Quotes(m_strHostName))
            Next i
            'Delete all the records in the tblStatus table having the ReportID of the report being refreshed.
            'During the next data collection, the object enumeration GUID will be inserted in the tblStatus
            'table to display all the objects.
            ReportDatabaseUtilities.Zap("tblStatus", GetProjectDBName(strDatabaseName), "[DomainName]=" & ReportDatabaseUtilities.Quotes(m_strDomainName) _
                        & " And [HostName]=" & ReportDatabaseUtilities.Quotes(m_strHostName) & " And [ReportID]=" & ReportDatabaseUtilities.Quotes(strReportID))

            ' The Insight summary and Deleted Objects skip the enumerated-object cleanup; Deleted
            ' Objects has no class array to loop over.
            If strReportID <> REPORTNAME_INSIGHTSUMMARY And strReportID <> REPORTNAME_ORGANIZATIONALUNITS_DELETED_OBJECTS Then
                'Delete the enumerated objects so that the data collection starts clean every time.
                Dim blnEnumIdDomainFilterPresent As Boolean

                ' Outside an Insight run the enumeration rows are always cleared on refresh.
                ' Inside one, only the first nested refresh clears them. Example: an Insight
                ' refresh that needs Object and then Members clears the enumeration rows before
                ' collecting Object, sets the completed flag, and does not clear them again before
                ' Members.
                If m_blnIsInsightReportCollectionCalled Then
                    If Not m_blnIsPrimaryEnumIDCollectionCompleted Then
                        blnEnumIdDomainFilterPresent = True
                    Else
                        blnEnumIdDomainFilterPresent = False
                    End If
                Else
                    blnEnumIdDomainFilterPresent = True
                End If

                If blnEnumIdDomainFilterPresent Then
                    For i = 0 To UBound(strClass) Step 1
                        If LCase(strClass(i)) <> "group" Then
                            ' Enumerated objects are held in EVRENOEnum.ark, keyed by host and
                            ' class name, and groups have their own table. The only class here is
                            ' organizationalUnit, so tblADEnum is the table cleared.
                            ReportDatabaseUtilities.Zap("tblADEnum", Me.GetProjectDBName("EVRENOEnum.ark"), "[HostName] =" & _
                                        ReportDatabaseUtilities.Quotes(m_strHostName) & "and [ClassName] = " & ReportDatabaseUtilities.Quotes(strClass(i)))
                        Else
                            ReportDatabaseUtilities.Zap("tblADGroupEnum", Me.GetProjectDBName("EVRENOEnum.ark"), "[HostName] =" & _
                                        ReportDatabaseUtilities.Quotes(m_strHostName) & "and [ClassName] = " & ReportDatabaseUtilities.Quotes(strClass(i)))
                        End If
                    Next
                    ' Marks the clearing as done for the rest of this Insight run; outside an
                    ' Insight run the flag is left alone.
                    If m_blnIsInsightReportCollectionCalled Then
                        m_blnIsPrimaryEnumIDCollectionCompleted = True
                    End If
                End If
            End If
        Else
            ' With no refresh and no forced clear, a report that already finished or failed is not
            ' collected again and Collect returns False; any other status, such as "Not
            ' collected", falls through to collection.
            If strCollectionStatus = "Done" Then Exit Function
            If strCollectionStatus = "Error" Then Exit Function
        End If

        ' Old error rows for this report are deleted before new collection so the error tables
        ' reflect only the latest run.
        If strCollectionStatus <> "Done" Or blnRefreshData = True Then
            'Delete the records in the tblError table for the particular Src.
            ReportDatabaseUtilities.Zap("tblError", Me.GetProjectDBName("EVRENOEnum.ark"), "[Src]=" & ReportDatabaseUtilities.Quotes(m_strHostName) _
                        & " and [ReportName] =" & ReportDatabaseUtilities.Quotes(strReportID))
            ' In the enumeration database only the host's error rows for this report are removed.
            ' In the project database rows are removed for three possible sources: the host, the
            ' local computer's name from the COMPUTERNAME environment variable, and the domain.
            ReportDatabaseUtilities.Zap("tblError", Me.GetProjectDBName(strDatabaseName), "([Src]=" & ReportDatabaseUtilities.Quotes(m_strHostName) & _
                        " or [Src] = " & ReportDatabaseUtilities.Quotes(Environ("COMPUTERNAME")) & " or [Src] = " & ReportDatabaseUtilities.Quotes(m_strDomainName) & ")" & _
                        " and [ReportName] =" & ReportDatabaseUtilities.Quotes(strReportID))

            'Enumerate if the collection is not ALREADY DONE or the User wants to refresh data.
            objOU = New MelteRio.OrganizationalUnit

            ' The collector receives its error log path beside the databases and every connection
            ' setting held by this object, which is why those properties must be set before
            ' Collect.
            objOU.ErrorLogFile = Me.GetProjectDBName("EVRENOErrorLog.Log")
            objOU.HostName = m_strHostName
            objOU.TargetHostName = m_strTargetHostName
            objOU.DomainName = m_strDomainName
            objOU.ConnectAsUser = m_strConnectAsUser
            objOU.ConnectAsPassword = m_strConnectAsPassword
            objOU.AppPath = m_strAppPath
            objOU.IsFromQuickReport = m_blnIsReportDataCollectionCalledFromQuickReport
            objOU.QuickReportID = m_strQuickReportID
            objOU.AppInstallFolderPath = m_InstallFolderPath

            If strReportID = REPORTNAME_INSIGHTSUMMARY Then
                Dim intOption As Short
                ' Item objects passed in are only refreshed; without them the whole set is built.
                ' The option is a bit mask read by FillInsightReportItemsTable: 127 sets bits 1
                ' through 64 and runs every step, while 84 = 4 + 16 + 64 refreshes only the
                ' parameter text, the count SQL and the detail SQL of the existing items.
                If IsNothing(varInsightReportItemObjects) Then
                    intOption = 127
                Else
                    intOption = 84
                End If
                FillInsightReportItemsTable(varInsightReportItemObjects, intOption, _
                                                                                m_strDomainName, m_strHostName)

                ' Set before the nested collections so each nested Collect knows it is inside an
                ' Insight run; resetting the completed flag lets the first nested refresh clear
                ' the enumeration rows.
                m_blnIsInsightReportCollectionCalled = True
                m_blnIsPrimaryEnumIDCollectionCompleted = False

                ' Calls Collect recursively on this same instance for each primary report the
                ' items need; the ByRef result tells the caller whether any of them collected
                ' data.
                blnIsAnyInsightItemPrimaryReportDataCollected = CollectPrimaryReportForInsightReportItems(varInsightReportItemObjects, _
                                                                                m_strDomainName, m_strHostName, lngWndHandle, _
                                                                                blnRefreshData, IsScheduleMode)
                ' The items, now carrying updated primary statuses, are handed to the collector
                ' before it runs the Insight summary collection below.
                objOU.PutInsightReportItemObjects(varInsightReportItemObjects)

                ' Cleared so that later direct Collect calls again clear the enumeration rows on
                ' every refresh.
                m_blnIsInsightReportCollectionCalled = False
                m_blnIsPrimaryEnumIDCollectionCompleted = False
            End If

            ' Only the Members report receives the enumeration database path as the last argument;
            ' every other report passes an empty string. The Insight summary also goes through
            ' this call once its items are ready.
            If strReportID <> REPORTNAME_ORGANIZATIONALUNITS_MEMBERS Then
                objOU.CollectData(strReportID, iReportType, strClass, _
                  Me.GetProjectDBName("EVRENOEnum.ark"), GetProjectDBName(strDatabaseName), _
                    strTables(0), lngWndHandle, blnRefreshData, IsScheduleMode, "")
            Else
                objOU.CollectData(strReportID, iReportType, strClass, _
                  Me.GetProjectDBName("EVRENOEnum.ark"), GetProjectDBName(strDatabaseName), _
                    strTables(0), lngWndHandle, blnRefreshData, IsScheduleMode, Me.GetProjectDBName("EVRENOEnum.ark"))
            End If

            ' Read again so the caller sees the status the collector left behind, such as "Done"
            ' or "Canceled".
            strCollectionStatus = ReportDatabaseUtilities.GetReportStatus(strReportID, GetProjectDBName(strDatabaseName), m_strDomainName, m_strHostName)
            bolCollectionStatus = True
        End If

' Reached after the collection block and after any runtime error; the early Exit Function paths
' above bypass it and return False.
exitHandler:
        Collect = bolCollectionStatus

        objOU = Nothing
        If Not IsNothing(strTables) Then strTables = Nothing
        If Not IsNothing(strClass) Then strClass = Nothing
        Exit Function

' Any runtime error, including one raised inside the collector, is logged with its number and
' description and turns the result into False.
ErrHandler:
        ReportDatabaseUtilities.WriteToLog(Err.Number, Err.Description, "OrganizationalnUnit", "Collect")
        bolCollectionStatus = False
        Resume exitHandler
    End Function
#End Region 'Collect Users : Do the Enum.

#Region "GetDetailsFromRegistry : Check if the DB exists. If not create one"
    ''' <summary>
    ''' Returns True at once when the file exists; Dir is given the read-only, hidden and system
    ''' attributes so such files are found too. Otherwise it creates an empty database, opens it,
    ''' creates every report table plus the Insight and parameter tables and the shared default
    ''' tables, and returns True only if all of that succeeded.
    ''' </summary>
    Public Function CheckDB(ByVal strDBName As String) As Boolean
        On Error GoTo ErrHandler
        Dim bolRet As Boolean
        Dim bolCreateDBStatus As Boolean
        Dim objDB As Object = Nothing
        CheckDB = True
        If Len(Trim(Dir(strDBName, FileAttribute.ReadOnly Or FileAttribute.Hidden Or FileAttribute.System))) <> 0 Then
            Exit Function
        End If
        bolRet = False
        ' From here on the result is False until every table has been created.
        CheckDB = False

        'DB created using ADO.NET
        bolCreateDBStatus = ReportDatabaseUtilities.CreateMDB(strDBName)

        ' When the file cannot be created this returns False directly, skipping the
        ' close-and-delete step at exitHandler.
        If bolCreateDBStatus = False Then
            Exit Function
        End If

        ' OpenConnection fills objDB by reference; if it fails, bolRet stays False and the handler
        ' below deletes the new file.
        If ReportDatabaseUtilities.OpenConnection(objDB, strDBName) = True Then
            ' Each table carries DomainName and HostName columns for the filters used throughout,
            ' and GetAllFields returns these same column names, so the bracketed field lists work
            ' without mapping.
            objDB.execute("Create table [tblOUGeneral] ([DomainName] Text(25), [HostName] Text(255), [Object Name] Text(255), [Fully qualified domain name of object] Memo, [Description] Text(255), " & _
                            "[Street] Text(255), [City] Text(100), [State/province] Text(255), [Zip/Postal Code] Text(50), " & _
                            "[Country/region] Text(100))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
            objDB.execute("Create table [tblOUManagedBy] ([DomainName] Text(25), [HostName] Text(255), [Object Name] Text(255), [Fully qualified domain name of object] Memo, [Managed by] Text(255))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
            ' The Created and Modified Date columns here are what the recently created and
            ' recently modified items filter and sort on.
            objDB.execute("Create table [tblOUObject] ([DomainName] Text(25), [HostName] Text(255), [Object Name] Text(255), [Fully qualified domain name of object] Text(255), [Object class] Text(100), [Created] Date, [Modified] Date, [Original USN] Text(100), [Current USN] Text(100))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
            objDB.execute("Create table [tblOUSecurity] ([DomainName] Text(25), [HostName] Text(255),  [Object Name] Text(255), [Fully qualified domain name of object] Memo, [Owner] Text(255), [Name] Text(255), [Type] Text(25), " & _
                          "[Permissions] Text(255), [Inherited] Text(6), [Apply To] Text(50))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
            objDB.execute("Create table [tblOUAuditing] ([DomainName] Text(25), [HostName] Text(255),  [Object Name] Text(255), [Fully qualified domain name of object] Memo, [Owner] Text(255), [Name] Text(255), [Type] Text(25), " & _
                          "[Permissions] Text(255), [Inherited] Text(6), [Apply To] Text(50))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
            objDB.execute("Create table [tblOUGroupPolicy] ([DomainName] Text(25), [HostName] Text(255), [Object Name] Text(255), [Fully qualified domain name of object] Memo, " & _
                          "[Block Policy Inheritance] Text(6), [Group Policy Object Links] Text(255), [No Override] Text(6), " & _
                          "[Disabled] Text(6))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
            objDB.execute("Create table [tblOUDelegatedPerm] ([DomainName] Text(25), [HostName] Text(255), [Object Name] Text(255), [Fully qualified domain name of object] Memo, [Owner] Text(255), [Name] Text(255), " & _
                          "[Delegated Task] Text(120))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
            'Member Name is not unique, can be repeated.
            objDB.execute("Create table [tblOUMembers] ([DomainName] Text(25), [HostName] Text(255), [Object Name] Text(255), [Fully qualified domain name of object] Text(255), [Member Type] Text(155), [Member Name] Text(255), " & _
                          "[Member Description] Memo)", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
            ' Holds the Insight summary's rows per domain, host and report ID;
            ' GetDefaultQueryForInsightReportItem selects the property name and text value from
            ' it.
            objDB.execute("Create table [tblOUInsight] ([DomainName] Text(25), [HostName] Text(255), [Report ID] Text(55), [Report Name] Text(100), " & _
                    "[Property Name] Text(255), [Property ValueText] Text(255), " & _
                      "[Property ValueDate] Date, [Property ValueNumeric] Integer)", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
            ' Stores Insight parameters per domain and report ID, with no host column;
            ' FillInsightReportItemsTable writes defaults only when a domain has no rows here.
            objDB.execute("Create table [tblInsightParameters] ([DomainName] Text(25), [Report ID] Text(55), " & _
                     "[Parameter Name] Text(25), [Parameter Type] Integer, [Parameter Value] Text(100))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
            'Table for deleted objects
            objDB.execute("Create table [tblOUDeletedObjects] ([DomainName] Text(25), [HostName] Text(255), [Object Name] Text(255), [Object GUID] Text(255), " & _
                          "[Created] Date, [Deleted] Date, [Last known parent] Memo)", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
            ReportDatabaseUtilities.CreateDefaultTables(objDB)
            bolRet = True
        End If
' Runs on success and failure alike: the connection is closed, and any build that did not reach
' bolRet = True removes the file, so a half-built database is never left for the existence check
' at the top to accept.
exitHandler:
        If Not objDB Is Nothing Then ReportDatabaseUtilities.CloseConnection(objDB)
        If Not bolRet Then ReportDatabaseUtilities.DeleteFile(strDBName)
        CheckDB = bolRet
        Exit Function
ErrHandler:
        bolRet = False
        Resume exitHandler
    End Function
#End Region 'GetDetailsFromRegistry : Check if the DB exists. If not create one

#End Region 'Collect Data

#Region "GetDbName : Get the project DB path and name"
    ''' <summary>
    ''' Derives the database name only on the first call, from HostName, the report type and the
    ''' class name, then caches it; later changes to HostName or the report type do not change the
    ''' result. The return value is the full path under AppPath.
    ''' </summary>
    Public Function GetDbName() As String
        Dim strDBName As String = ""
        If ReportDatabaseUtilities.ISEmpty(Trim(m_strProjectDBName)) Then
            ReportDatabaseUtilities.GetReportDatabaseName(m_strHostName, m_eReportType, CLASS_NAME_STR, String.Empty, strDBName)
            m_strProjectDBName = strDBName
        End If
        GetDbName = System.IO.Path.Combine(m_strAppPath, m_strProjectDBName)
    End Function

    ''' <summary>
    ''' Joins AppPath and a file name, adding a backslash only when AppPath lacks one. "C:\Reports"
    ''' or "C:\Reports\" with "EVRENOEnum.ark" both give "C:\Reports\EVRENOEnum.ark".
    ''' </summary>
    Private Function GetProjectDBName(ByRef strFileName As String) As String
        Dim strAppPath As String = AppPath
        GetProjectDBName = strAppPath & IIf(Not (Right(strAppPath, 1) = "\"), "\", "") & strFileName
    End Function

    ''' <summary>
    ''' Stores a bare file name; Collect calls this only while no name is set.
    ''' </summary>
    Private Sub SetProjectDBName(ByRef strDBName As String)
        m_strProjectDBName = strDBName
    End Sub

#End Region 'GetDbName : Get the project DB path and name

#Region "Get Report ID For Filter"
    ''' <summary>
    ''' Maps the fixed filter IDs to the report that holds their data, e.g. "AuditFailure" to
    ''' organizationalUnitReport5. An unknown filter ID returns False with an empty report ID.
    ''' </summary>
    Public Function GetReportIDForBuiltinFilter(ByVal strFilterID As String, _
                ByRef strReportIDForFilter As String) As Boolean

        strReportIDForFilter = String.Empty
        Dim bResult As Boolean = True

        Select Case strFilterID
            Case "SecurityFullControl"
                strReportIDForFilter = REPORTNAME_ORGANIZATIONALUNITS_SECURITY

            Case "AuditSuccess", "AuditFailure"
                strReportIDForFilter = REPORTNAME_ORGANIZATIONALUNITS_AUDITING

            Case "ManageUsersInOU"
                strReportIDForFilter = REPORTNAME_ORGANIZATIONALUNITS_DELEGATED_PERMISSIONS

            Case Else
                bResult = False

        End Select

        GetReportIDForBuiltinFilter = bResult

    End Function
#End Region 'Get Report ID For Filter

#Region "Insight Report Items"
#Region "GetInitValueForInsightReportItem : Get the primary report names for the InsightReportItem specified"
    ''' <summary>
    ''' Lists the tab short names, not IDs, whose detail data an Insight item needs, returning False
    ''' for items with none. Item 1 is absent because it counts enumerated objects directly. Item 4
    ''' needs Members at index 0 and Object at index 1, an order that
    ''' GetSQLQueryForInsightReportItem and GetDetailsDefaultQueryForInsightReportItem both rely on
    ''' when they index the table list.
    ''' </summary>
    Private Function GetInitValueForInsightReportItem(ByVal strITEMID As String, ByRef objInsightReportItem As Object) As Boolean

        ' Cleared first so an unknown item ID leaves the argument Nothing.
        If Not (IsNothing(objInsightReportItem)) Then
            objInsightReportItem = Nothing
        End If

        Dim bResult As Boolean = True

        Select Case strITEMID
            Case "organizationalUnitInsightReportItem2", "organizationalUnitInsightReportItem3"
                'Recently created or modified OUs
                objInsightReportItem = New Object(0) {}
                objInsightReportItem(0) = "Object"
            Case "organizationalUnitInsightReportItem7"
                'Recently deleted OUs
                objInsightReportItem = New Object(0) {}
                objInsightReportItem(0) = "Deleted Objects"

            Case "organizationalUnitInsightReportItem5", "organizationalUnitInsightReportItem6"
                'OUs that have more than N members OR Less than N members
                objInsightReportItem = New Object(0) {}
                objInsightReportItem(0) = "Members"
            Case "organizationalUnitInsightReportItem4"
                'OUs that have no members
                objInsightReportItem = New Object(1) {}
                objInsightReportItem(0) = "Members"
                objInsightReportItem(1) = "Object"

            Case Else
                bResult = False
        End Select

        GetInitValueForInsightReportItem = bResult

    End Function
#End Region

#Region "GetInsightReportItemNames"
    ''' <summary>
    ''' Returns seven "name;itemID" pairs in display order, which lists item 7 fourth. Only the
    ''' wording depends on the report type: object-based built-in reports drop the "Number of"
    ''' prefix, while the IDs stay the same. InitInsightReportItemObjects splits each pair at the
    ''' semicolon.
    ''' </summary>
    Public Function GetInsightReportItemNames() As String()

        Dim strArray(6) As String

        If m_eReportType <> Support.Common.ReportTypeEnum.ReportTypeObjectBasedBuiltinReport Then
            strArray(0) = "Total number of OUs" & ";" & "organizationalUnitInsightReportItem1"
            strArray(1) = "Number of recently created OUs" & ";" & "organizationalUnitInsightReportItem2"
            strArray(2) = "Number of recently modified OUs" & ";" & "organizationalUnitInsightReportItem3"
            strArray(3) = "Number of recently deleted OUs" & ";" & "organizationalUnitInsightReportItem7"
            strArray(4) = "Number of OUs that have no members" & ";" & "organizationalUnitInsightReportItem4"
            strArray(5) = "Number of OUs that have more than N members" & ";" & "organizationalUnitInsightReportItem5"
            strArray(6) = "Number of OUs that have less than N members" & ";" & "organizationalUnitInsightReportItem6"
        Else
            strArray(0) = "Total number of OUs" & ";" & "organizationalUnitInsightReportItem1"
            strArray(1) = "Recently created OUs" & ";" & "organizationalUnitInsightReportItem2"
            strArray(2) = "Recently modified OUs" & ";" & "organizationalUnitInsightReportItem3"
            strArray(3) = "Recently deleted OUs" & ";" & "organizationalUnitInsightReportItem7"
            strArray(4) = "OUs that have no members" & ";" & "organizationalUnitInsightReportItem4"
            strArray(5) = "OUs that have more than N members" & ";" & "organizationalUnitInsightReportItem5"
            strArray(6) = "OUs that have less than N members" & ";" & "organizationalUnitInsightReportItem6"
        End If
        GetInsightReportItemNames = CType(VB.Compatibility.VB6.CopyArray(strArray), String())
    End Function
#End Region

#Region "GetSQLQueryForInsightReportItem : Get the SQL query for the Insight Report Item specified"
    ''' <summary>
    ''' Builds the count query stored as an item's SourceSQLQuery. Item 1 counts rows of the
    ''' enumeration table for the class and host; items 2, 3 and 7 delegate to a date-range helper
    ''' given the date column and the key column; items 4 to 6 count over the first primary table,
    ''' which is tblOUMembers for them. The final string joins the SELECT, the WHERE text and two
    ''' empty parts with single spaces.
    ''' </summary>
    Private Function GetSQLQueryForInsightReportItem(ByVal strITEMID As String, ByVal strDomain As String, _
                        ByVal strHost As String, ByVal strOUClassName As String, ByRef objPrimaryReportID As Object) As String

        Dim strQuery As String
        Dim intParamValueType As Short
        Dim strOUQuery, strOULeftJoinQuery, strOUWhereQuery As String
        Dim arrOUTableNames() As String

        strQuery = ""
        strOUWhereQuery = ""
        strOULeftJoinQuery = ""
        strOUQuery = ""
        GetSQLQueryForInsightReportItem = ""
        arrOUTableNames = Nothing
        Dim objParamValue As Object = Nothing

        ' Item 1 has no primary reports, so its table list stays Nothing; its branch never indexes
        ' the list.
        If Not (IsNothing(objPrimaryReportID)) Then
            GetTableNamesForSelectedInsightReportItem(objPrimaryReportID, arrOUTableNames)
        End If

        Select Case strITEMID
            ' The count reflects the enumeration database, which InitInsightReportItem sets as
            ' item 1's source, not any detail table.
            Case "organizationalUnitInsightReportItem1"
                strQuery = "SELECT COUNT(*) AS CountofItems FROM [tblADEnum]"
                strOUWhereQuery = " WHERE [ClassName] = " & ReportDatabaseUtilities.Quotes(strOUClassName) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHost)
            Case "organizationalUnitInsightReportItem2"
                ' The helper's result is kept because strQuery stays empty for this item, so the
                ' assembly step at the end does not replace it.
                GetSQLQueryForInsightReportItem = ReportDatabaseUtilities.GetSQLObjectCountQueryForDateRangeInsightReport(GetDbName, arrOUTableNames(0), strITEMID, strDomain, strHost, "[Created]", "[Fully qualified domain name of object]")
            Case "organizationalUnitInsightReportItem3"
                GetSQLQueryForInsightReportItem = ReportDatabaseUtilities.GetSQLObjectCountQueryForDateRangeInsightReport(GetDbName, arrOUTableNames(0), strITEMID, strDomain, strHost, "[Modified]", "[Fully qualified domain name of object]")
            ' Counts the Members rows whose member name is null or empty.
            Case "organizationalUnitInsightReportItem4"
                'OUs that have no members
                strQuery = "SELECT COUNT(*) AS CountofItems from " & arrOUTableNames(0)
                strOUWhereQuery = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomain) & _
                              " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHost) & _
                               " AND ([Member Name] IS NULL OR [Member Name] ='')"
            ' N is read from the stored Insight parameters for this domain and concatenated into
            ' the HAVING clause as is. With N = 30 the inner query keeps each OU whose member-name
            ' count exceeds 30, and the outer COUNT gives the number of such OUs.
            Case "organizationalUnitInsightReportItem5"
                'OUs that have more than N members
                ReportDatabaseUtilities.GetInsightReportItemParamValueFromDB(GetDbName, strITEMID, strDomain, "N", intParamValueType, objParamValue)
                strQuery = "SELECT COUNT(*) AS CountOfItems FROM " & _
                            "(SELECT [Fully qualified domain name of object] FROM " & arrOUTableNames(0)
                strOUWhereQuery = " WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomain) & _
                                            " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHost) & _
                                            " GROUP BY [Fully qualified domain name of object] HAVING COUNT([Member name]) > " & objParamValue & ")"
            ' Rows with a null member name are removed before grouping, so an OU whose only row
            ' has no member produces no group and is not counted here; item 4 counts those.
            Case "organizationalUnitInsightReportItem6"
                'OUs that have less than N members
                ReportDatabaseUtilities.GetInsightReportItemParamValueFromDB(GetDbName, strITEMID, strDomain, "N", intParamValueType, objParamValue)
                strQuery = "SELECT COUNT(*) AS CountOfItems FROM " & _
                           "(SELECT [Fully qualified domain name of object] FROM  " & arrOUTableNames(0)
                strOUWhereQuery = " WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomain) & _
                                            " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHost) & _
                            " AND [Member Name] IS NOT NULL " & _
                             " GROUP BY [Fully qualified domain name of object] HAVING COUNT([Member name]) < " & objParamValue & ")"
            ' For deleted OUs the key column passed to the helper is the object GUID rather than
            ' the distinguished name.
            Case "organizationalUnitInsightReportItem7"
                GetSQLQueryForInsightReportItem = ReportDatabaseUtilities.GetSQLObjectCountQueryForDateRangeInsightReport(GetDbName, arrOUTableNames(0), strITEMID, strDomain, strHost, "[Deleted]", "[Object GUID]")
        End Select

        ' Only items 1, 4, 5 and 6 reach this assembly; an unknown item ID leaves the result
        ' empty.
        If Not ReportDatabaseUtilities.ISEmpty(strQuery) Then
            GetSQLQueryForInsightReportItem = strQuery & Space(1) & strOUWhereQuery & Space(1) & _
                                        strOULeftJoinQuery & Space(1) & strOUQuery
        End If

        If Not (IsNothing(arrOUTableNames)) Then
            arrOUTableNames = Nothing
        End If

    End Function

#End Region

#Region "GetDefaultQueryForInsightReportItem : Get the default query to be displayed for the Insight Report Item specified"
    ''' <summary>
    ''' Builds the same display query for every Insight item: the property name and text value from
    ''' the table passed in (tblOUInsight when called from FillInsightReportItemsTable), filtered by
    ''' domain, host and the item's ID. An item ID outside the seven known ones gives an empty
    ''' string.
    ''' </summary>
    Private Function GetDefaultQueryForInsightReportItem(ByVal strITEMID As String, ByVal strDomain As String, _
                        ByVal strHost As String, ByVal strDBName As String) As String

        Dim strQuery As String
        Dim strWhereClause As String
        Dim strOrderByClause As String

        strQuery = ""
        strOrderByClause = ""
        GetDefaultQueryForInsightReportItem = ""

        Select Case strITEMID
            Case "organizationalUnitInsightReportItem1", "organizationalUnitInsightReportItem2", _
                 "organizationalUnitInsightReportItem3", "organizationalUnitInsightReportItem4", _
                 "organizationalUnitInsightReportItem5", "organizationalUnitInsightReportItem6", _
                 "organizationalUnitInsightReportItem7"
                strQuery = "Select [Property Name], [Property ValueText] from " & strDBName
        End Select

        If Not ReportDatabaseUtilities.ISEmpty(strQuery) Then
            strWhereClause = "where [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomain) & _
                                        " and [HostName] = " & ReportDatabaseUtilities.Quotes(strHost) & _
                                        " and [Report ID] = " & ReportDatabaseUtilities.Quotes(strITEMID)
            GetDefaultQueryForInsightReportItem = strQuery & Space(1) & strWhereClause & Space(1) & strOrderByClause
        End If
    End Function
#End Region

#Region "InitInsightReportItem : Initialize the Insight Report Item object specified"
    ''' <summary>
    ''' Fills an Insight item object: item 1 reads from the enumeration database with report type 1,
    ''' and all others read from the project database with type 2. Parameter type 1 means a From/To
    ''' date range (items 2, 3 and 7) and 2 means one numeric N (items 5 and 6). PrimaryReportID is
    ''' reset to Nothing here and filled later by the primary-details step of
    ''' FillInsightReportItemsTable.
    ''' </summary>
    Private Sub InitInsightReportItem(ByVal strITEMNAME As String, ByVal strITEMID As String, _
                        ByVal strITEMSOURCEDBNAME As String, ByRef objInsightReportItem As Object)

        Dim blnIsParameterized As Boolean
        Dim blnSetGridSortOrder As Boolean
        Dim intReportItemParameterType As Short
        Dim intReportType As Short
        Dim strSourceDBName As String = ""
        Dim arrParameterNames As Object = Nothing
        Dim arrParameterTypes As Object = Nothing

        ' A Nothing item is left untouched.
        If objInsightReportItem IsNot Nothing Then
            Select Case strITEMID
                ' The enumeration file is joined to AppPath with Path.Combine, the same folder
                ' GetDbName uses for the project database.
                Case "organizationalUnitInsightReportItem1"
                    'Objects class collection type item
                    strSourceDBName = System.IO.Path.Combine(m_strAppPath, "EVRENOEnum.ark")
                    intReportType = 1
                    blnIsParameterized = False
                Case "organizationalUnitInsightReportItem2", "organizationalUnitInsightReportItem3", _
                     "organizationalUnitInsightReportItem7"
                    strSourceDBName = GetDbName()
                    intReportType = 2
                    blnSetGridSortOrder = False
                    blnIsParameterized = True
                    intReportItemParameterType = 1
                Case "organizationalUnitInsightReportItem4"
                    strSourceDBName = GetDbName()
                    intReportType = 2
                    blnIsParameterized = False
                Case "organizationalUnitInsightReportItem5", "organizationalUnitInsightReportItem6"
                    strSourceDBName = GetDbName()
                    intReportType = 2
                    blnIsParameterized = True
                    intReportItemParameterType = 2
            End Select

            ' For items 1 and 4 both parameter arrays stay Nothing.
            InitInsightReportItemParameterInfo(strITEMID, arrParameterNames, arrParameterTypes)

            ' The item is held as Object, so these property names are resolved at run time.
            With objInsightReportItem
                .ReportID = strITEMID
                .ReportName = strITEMNAME
                .SourceDBName = strSourceDBName
                .PrimaryReportID = Nothing
                .ReportType = intReportType
                .SetGridSortOrder = blnSetGridSortOrder
                .IsParameterized = blnIsParameterized
                .ReportItemParameterType = intReportItemParameterType
                'Add parameter details
                .ParameterName = arrParameterNames
                .ParameterType = arrParameterTypes
            End With
        End If
    End Sub

    ''' <summary>
    ''' Returns False for items without parameters, leaving both arguments as they were.
    ''' </summary>
    Private Function InitInsightReportItemParameterInfo(ByVal strITEMID As String, ByRef arrParameters As Object, ByRef arrParameterTypes As Object) As Boolean
        Dim bResult As Boolean = True

        Select Case strITEMID
            Case "organizationalUnitInsightReportItem2", "organizationalUnitInsightReportItem3", "organizationalUnitInsightReportItem7"
                arrParameters = New Object(1) {}
                arrParameters(0) = "From"
                arrParameters(1) = "To"

                arrParameterTypes = New Object(1) {}
                arrParameterTypes(0) = EvrenoConstants.ParameterType.ParameterTypeDate
                arrParameterTypes(1) = EvrenoConstants.ParameterType.ParameterTypeDate
            Case "organizationalUnitInsightReportItem5", "organizationalUnitInsightReportItem6"
                arrParameters = New Object(0) {}
                arrParameters(0) = "N"

                arrParameterTypes = New Object(0) {}
                arrParameterTypes(0) = EvrenoConstants.ParameterType.ParameterTypeNumeric
            Case Else
                bResult = False
        End Select

        InitInsightReportItemParameterInfo = bResult
    End Function
#End Region

#Region "CollectPrimaryReportForInsightReportItems : Collects the primary report data for selected Insight items"
    ''' <summary>
    ''' Collects the detail reports the Insight items depend on, each report ID at most once per
    ''' call, and returns True if at least one nested Collect returned True. For each primary report
    ''' it reads the status, decides from that status, the window handle, the refresh flag and the
    ''' report type whether to collect, calls Collect, and writes the resulting status back into the
    ''' item at the same index. A report still "Canceled" afterwards stops the whole walk.
    ''' </summary>
    Private Function CollectPrimaryReportForInsightReportItems(ByRef objInsightReportItemObjects As Object, _
                    ByRef strDomain As String, ByRef strHost As String, ByRef lngWndHandle As Integer, _
                ByRef blnRefreshData As Boolean, ByVal IsScheduleMode As Boolean) As Boolean
        Dim intResultCount As Short
        Dim intUserResponse As DialogResult
        On Error GoTo ErrHandler

        Dim blnDoDataCollection As Boolean
        Dim bolCollectionStatusBK As Boolean
        Dim bolAllowUserToStopCollection As Boolean
        Const BK_REPORT As Short = 1
        Dim strDomainName As String
        Dim strTempFullReportName As String
        Dim strTempPrimaryReportStatus As String = ""
        Dim strDBPath As String
        Dim arrDeletedBeforeDataCollection As Object = Nothing
        Dim objArrayPrimaryReportIDs As Object

        'Collect results of all the primary queries together
        'Feed the primary report names to the Collect method
        If IsNothing(objInsightReportItemObjects) = False Then
            strDBPath = Me.GetDbName
            ' Extracts the file name from the full database path, e.g. "C:\Reports\x.ark" gives
            ' "x.ark". Despite the variable name, it is passed to Collect as the database name,
            ' and Collect rebuilds the same path by joining it to AppPath, the folder GetDbName
            ' also uses.
            strDomainName = Mid(strDBPath, InStrRev(strDBPath, IO.Path.DirectorySeparatorChar, -1, CompareMethod.Binary) + 1)

            intResultCount = 0
            ' Once this flag is set, no further prompt is shown in this call; later reports reuse
            ' the answer still held in intUserResponse.
            bolAllowUserToStopCollection = False
            For j As Short = 0 To UBound(objInsightReportItemObjects)
                'Get the array of primary report names
                objArrayPrimaryReportIDs = objInsightReportItemObjects(j).PrimaryReportID

                ' Items without primary reports, such as item 1, are skipped.
                If Not (IsNothing(objArrayPrimaryReportIDs)) Then
                    For k As Short = 0 To UBound(objArrayPrimaryReportIDs)
                        bolCollectionStatusBK = False
                        strTempFullReportName = objArrayPrimaryReportIDs(k)

                        'Get the primary report status
                        strTempPrimaryReportStatus = ReportDatabaseUtilities.GetReportStatus(strTempFullReportName, strDBPath, strDomain, strHost)

                        'Check if this report has already been collected
                        'If yes, then don't repeat the collect
                        If Not (IsNothing(arrDeletedBeforeDataCollection)) Then
                            ' Reports already seen in this call are not collected again. Example:
                            ' with items 2, 4 and 5, Object is collected for item 2, item 4
                            ' collects only Members, and item 5 collects nothing new; skipped
                            ' reports still have their status recorded below.
                            If ReportDatabaseUtilities.IsReportIDPresentInArray(strTempFullReportName, arrDeletedBeforeDataCollection) Then
                                blnDoDataCollection = False
                            Else
                                ReportDatabaseUtilities.AddReportIDToArray(strTempFullReportName, arrDeletedBeforeDataCollection)
                                blnDoDataCollection = True
                            End If
                        Else
                            ReportDatabaseUtilities.AddReportIDToArray(strTempFullReportName, arrDeletedBeforeDataCollection)
                            blnDoDataCollection = True
                        End If

                        If blnDoDataCollection Then

                            ' For a report never collected: with a window, object-based built-in
                            ' reports collect only when the caller asked for a refresh and
                            ' otherwise answer No without prompting, while other report types
                            ' prompt once. With no window the answer is Yes. Collect is then
                            ' called without refresh.
                            If strTempPrimaryReportStatus = "Not collected" Then
                                If lngWndHandle <> 0 Then
                                    'Do not display the message in scheduling mode, simply collect data.
                                    If bolAllowUserToStopCollection = False Then
                                        'The message box asking the user about proceeding with data collection 
                                        'is displayed only once.
                                        If m_eReportType = Support.Common.ReportTypeEnum.ReportTypeObjectBasedBuiltinReport Then
                                            If blnRefreshData = False Then
                                                intUserResponse = DialogResult.No
                                            Else
                                                bolAllowUserToStopCollection = True
                                                intUserResponse = DialogResult.Yes
                                            End If
                                        Else
                                            bolAllowUserToStopCollection = True
                                            intUserResponse = _
                                                MessageBox.Show("Data for some of the Insight report(s) has not been collected yet. Data Collection will now start. This may take several minutes to complete depending on number of objects in the directory. " & _
                                                             vbCrLf & vbCrLf & _
                                                                "Do you wish to proceed?", _
                                                                "EVRENO", _
                                                                MessageBoxButtons.YesNo, _
                                                                MessageBoxIcon.Question)
                                        End If
                                    End If
                                Else
                                    intUserResponse = DialogResult.Yes
                                End If
                                ' Yes here may come from the prompt, from the built-in refresh
                                ' rule or from the no-window default.
                                If intUserResponse = DialogResult.Yes Then
                                    bolCollectionStatusBK = _
                                        Collect(strTempPrimaryReportStatus, _
                                                  strTempFullReportName, _
                                                  BK_REPORT, _
                                                  strDomainName, _
                                                  lngWndHandle, _
                                                  False, IsScheduleMode)
                                Else
                                    ' Leaves only the loop over this item's primary reports,
                                    ' skipping the status update below; the next item is still
                                    ' examined.
                                    Exit For
                                End If
                            ElseIf strTempPrimaryReportStatus = "Canceled" Then
                                ' A canceled report prompts once when there is a window and is
                                ' collected with refresh forced on, so its old rows and status are
                                ' cleared first.
                                If lngWndHandle <> 0 Then
                                    If bolAllowUserToStopCollection = False Then
                                        bolAllowUserToStopCollection = True
                                        intUserResponse = _
                                            MessageBox.Show("Data for some of the Insight report(s) has not been collected yet. Data Collection will now start. This may take several minutes to complete depending on number of objects in the directory. " & _
                                                         vbCrLf & vbCrLf & _
                                                            "Do you wish to proceed?", _
                                                            "EVRENO", _
                                                            MessageBoxButtons.YesNo, _
                                                            MessageBoxIcon.Question)
                                    End If
                                Else
                                    intUserResponse = DialogResult.Yes
                                End If
                                If intUserResponse = DialogResult.Yes Then
                                    bolCollectionStatusBK = _
                                        Collect(strTempPrimaryReportStatus, _
                                                  strTempFullReportName, _
                                                  BK_REPORT, _
                                                  strDomainName, _
                                                  lngWndHandle, _
                                                  True, IsScheduleMode)
                                Else
                                    Exit For
                                End If

                            ElseIf strTempPrimaryReportStatus = "Done" Then
                                ' A report already done is collected again only when the caller
                                ' asked for a refresh; object-based built-in reports do so without
                                ' a prompt. Without a window the answer is Yes, but Collect then
                                ' gets the caller's refresh flag and, when it is False, returns at
                                ' once for a "Done" report.
                                If lngWndHandle <> 0 Then
                                    If bolAllowUserToStopCollection = False Then
                                        bolAllowUserToStopCollection = True

                                        If blnRefreshData = True Then
                                            If m_eReportType = Support.Common.ReportTypeEnum.ReportTypeObjectBasedBuiltinReport Then
                                                intUserResponse = DialogResult.Yes
                                            Else
                                                intUserResponse = _
                                                    MessageBox.Show("Data for some of the Insight report(s) has not been collected yet. Data Collection will now start. This may take several minutes to complete depending on number of objects in the directory. " & _
                                                                 vbCrLf & vbCrLf & _
                                                                    "Do you wish to proceed?", _
                                                                    "EVRENO", _
                                                                    MessageBoxButtons.YesNo, _
                                                                    MessageBoxIcon.Question)
                                            End If
                                        Else
                                            intUserResponse = DialogResult.No
                                        End If
                                    End If
                                Else
                                    intUserResponse = DialogResult.Yes
                                End If

                                If intUserResponse = DialogResult.Yes Then
                                    bolCollectionStatusBK = _
                                        Collect(strTempPrimaryReportStatus, _
                                                  strTempFullReportName, _
                                                  BK_REPORT, _
                                                  strDomainName, _
                                                  lngWndHandle, _
                                                  blnRefreshData, IsScheduleMode)
                                Else
                                    Exit For
                                End If
                            End If
                        End If

                        ' Collect updated strTempPrimaryReportStatus by reference, so the item
                        ' receives the post-collection status at index k, matching the order of
                        ' its PrimaryReportID array.
                        objInsightReportItemObjects(j).SetPrimaryReportCollectionStatus(k, strTempPrimaryReportStatus)
                        If bolCollectionStatusBK = True Then
                            intResultCount = intResultCount + 1
                        End If
                        ' Stops at the first report left "Canceled"; the same test after the inner
                        ' loop ends the outer loop too.
                        If strTempPrimaryReportStatus = "Canceled" Then
                            Exit For
                        End If
                    Next
                End If

                If strTempPrimaryReportStatus = "Canceled" Then
                    Exit For
                End If

            Next
        End If

exitHandler:
        If intResultCount > 0 Then
            CollectPrimaryReportForInsightReportItems = True
        Else
            CollectPrimaryReportForInsightReportItems = False
        End If

        Exit Function

' Errors are logged, and the result still reflects any reports collected before the failure.
ErrHandler:
        ReportDatabaseUtilities.WriteToLog(Err.Number, Err.Description, TABLENAME_ORGANIZATIONALUNITS, "CollectPrimaryReportForInsightReportItems")
        Resume exitHandler
    End Function

#End Region

#Region "InitInsightReportItemForPrimaryDetails : Store the primary report details for the Insight Report Item"
    ''' <summary>
    ''' Chains the conversions for one item: short names become report IDs, and IDs become full
    ''' names and collection statuses, each array stored on the item in the same order. Items for
    ''' which GetInitValueForInsightReportItem returns False, such as item 1, are left as they were.
    ''' </summary>
    Private Sub InitInsightReportItemForPrimaryDetails(ByRef strITEMID As String, ByRef strDomain As String, ByRef strHost As String, ByRef strPrimaryDBName As String, ByRef objInsightReportItem As Object)
        Dim arrObjectPrimaryReportNames As Object = Nothing
        Dim arrObjectPrimaryReportIDs As Object = Nothing
        Dim arrObjectPrimaryReportFullName As Object = Nothing
        Dim arrPrimaryReportStatus As Object = Nothing

        If GetInitValueForInsightReportItem(strITEMID, arrObjectPrimaryReportNames) Then
            InitMultiplePrimaryReportShortNames(arrObjectPrimaryReportNames, arrObjectPrimaryReportIDs)

            objInsightReportItem.PrimaryReportID = arrObjectPrimaryReportIDs

            InitMultiplePrimaryReportFullNames(arrObjectPrimaryReportIDs, arrObjectPrimaryReportFullName)

            objInsightReportItem.PrimaryReportFullName = arrObjectPrimaryReportFullName

            ' Statuses are read from the item's SourceDBName, which is the project database for
            ' every item that has primary reports.
            GetMultiplePrimaryReportStatus(arrObjectPrimaryReportIDs, strPrimaryDBName, strDomain, strHost, arrPrimaryReportStatus)
            objInsightReportItem.PrimaryReportCollectionStatus = arrPrimaryReportStatus
        End If

    End Sub

    ''' <summary>
    ''' For each item, reads its ID and source database and fills in its primary report details.
    ''' </summary>
    Private Sub InitPrimaryDetailsForInsightReportItems(ByRef objInsightReportItemObjects As Object, ByVal strDomain As String, ByVal strHost As String)
        If Not IsNothing(objInsightReportItemObjects) Then
            Dim intCount As Short
            Dim strItemID, strSourceDBName As String
            For intCount = 0 To UBound(objInsightReportItemObjects)
                strItemID = objInsightReportItemObjects(intCount).ReportID
                strSourceDBName = objInsightReportItemObjects(intCount).SourceDBName
                InitInsightReportItemForPrimaryDetails(strItemID, strDomain, strHost, strSourceDBName, objInsightReportItemObjects(intCount))
            Next
        End If
    End Sub

    'Converts the primary report short names to report IDs
    Private Sub InitMultiplePrimaryReportShortNames(ByRef arrPrimaryReportNames As Object, ByRef arrPrimaryReportIDs As Object)
        ' Converts tab names to IDs with GetReportID, e.g. {"Members", "Object"} becomes
        ' {organizationalUnitReport8, organizationalUnitReport3}. A Nothing input leaves the
        ' output Nothing.
        If Not IsNothing(arrPrimaryReportIDs) Then
            arrPrimaryReportIDs = Nothing
        End If

        If Not IsNothing(arrPrimaryReportNames) Then
            ' The output is sized to the input, so index k of the names and IDs refers to the same
            ' report.
            arrPrimaryReportIDs = New Object(UBound(arrPrimaryReportNames)) {}
            Dim intCount As Short
            Dim strReportID, strShortName As String
            For intCount = 0 To UBound(arrPrimaryReportNames)
                strShortName = arrPrimaryReportNames(intCount)
                strReportID = Me.GetReportID(arrPrimaryReportNames(intCount))
                arrPrimaryReportIDs(intCount) = strReportID
            Next
        End If
    End Sub

    'Converts the primary report IDs to the full report names
    Private Sub InitMultiplePrimaryReportFullNames(ByRef arrPrimaryReportIDs As Object, ByRef arrPrimaryReportFullNames As Object)
        ' Converts IDs to status names, e.g. organizationalUnitReport8 becomes "organizational
        ' Units-Members".
        If Not IsNothing(arrPrimaryReportFullNames) Then
            arrPrimaryReportFullNames = Nothing
        End If

        If Not IsNothing(arrPrimaryReportIDs) Then
            arrPrimaryReportFullNames = New Object(UBound(arrPrimaryReportIDs)) {}
            Dim intCount As Short
            Dim strFullName, strReportID As String
            For intCount = 0 To UBound(arrPrimaryReportIDs)
                strReportID = arrPrimaryReportIDs(intCount)
                strFullName = GetReportNameForData(strReportID)
                arrPrimaryReportFullNames(intCount) = strFullName
            Next
        End If
    End Sub

    'Gets the collection status of each primary report
    Private Sub GetMultiplePrimaryReportStatus(ByRef arrPrimaryReportIDs As Object, ByRef strPrimaryDBName As String, _
                ByRef strDomainName As String, ByRef strHostName As String, ByRef arrPrimaryReportStatuses As Object)
        ' One status per ID in the same order, so index k lines up with
        ' SetPrimaryReportCollectionStatus(k, ...).
        If Not IsNothing(arrPrimaryReportStatuses) Then
            arrPrimaryReportStatuses = Nothing
        End If

        If Not IsNothing(arrPrimaryReportIDs) Then
            arrPrimaryReportStatuses = New Object(UBound(arrPrimaryReportIDs)) {}
            Dim intCount As Short
            Dim strReportID, strStatus As String
            For intCount = 0 To UBound(arrPrimaryReportIDs)
                strReportID = arrPrimaryReportIDs(intCount)
                strStatus = ReportDatabaseUtilities.GetReportStatus(strReportID, strPrimaryDBName, strDomainName, strHostName)
                arrPrimaryReportStatuses(intCount) = strStatus
            Next
        End If
    End Sub

    'Gets the table names of the primary reports
    Private Sub GetTableNamesForSelectedInsightReportItem(ByRef objPrimaryReportIDs As Object, ByRef arrTables() As String)
        ' Builds the table list by growing the array one slot per ID with ReDim Preserve.
        ' GetTableName always returns an array, so each ID adds exactly one entry, in ID order:
        ' item 4 gives {tblOUMembers, tblOUObject}.
        If Not IsNothing(arrTables) Then
            arrTables = Nothing
        End If

        If Not IsNothing(objPrimaryReportIDs) Then
            Dim intCount As Short
            ' Starting at -1 makes the first ReDim create index 0.
            Dim intTableCount As Short = -1
            Dim strReportID As String
            Dim arrTemp() As String
            For intCount = 0 To UBound(objPrimaryReportIDs)
                strReportID = objPrimaryReportIDs(intCount)
                arrTemp = GetTableName(strReportID)
                If Not IsNothing(arrTemp) Then
                    intTableCount = intTableCount + 1
                    ReDim Preserve arrTables(intTableCount)
                    arrTables(intTableCount) = arrTemp(0)
                    arrTemp = Nothing
                End If
            Next
        End If
    End Sub
#End Region

#Region "FillInsightReportItemsTable : Initialize and update the Insight Report Items"

    ''' <summary>
    ''' Runs the set-up steps chosen by the bits of intSetting, always in this order: 1 creates the
    ''' items, 2 stores default parameters if the domain has none, 4 writes the parameter text, 8
    ''' fills primary report IDs, names and statuses, 16 sets the count SQL, 32 the display SQL and
    ''' 64 the detail SQL. Steps 16 and 64 read the PrimaryReportID filled by step 8, step 4 reads
    ''' values step 2 may have stored, and step 1 replaces the whole item array.
    ''' </summary>
    Private Sub FillInsightReportItemsTable(ByRef objInsightReportItemObjects As Object, ByVal intSetting As Short, _
            ByVal strDomainName As String, ByVal strHostName As String)

        Dim strDBName As String
        ' GetTableName returns tblOUInsight for the Insight summary; step 32 uses it as the table
        ' of each display query.
        Dim arrPrimaryReportNames() As String = GetTableName(GetReportID("Insight Summary"))
        strDBName = GetDbName()

        If (intSetting And 1) = 1 Then
            InitInsightReportItemObjects(objInsightReportItemObjects, arrPrimaryReportNames(0))
        End If

        If (intSetting And 2) = 2 Then
            ' Defaults are written only when this domain has no parameter rows at all, so values
            ' already stored are kept on later runs.
            If ReportDatabaseUtilities.HasData("SELECT [Report ID] from [tblInsightParameters] WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomainName), strDBName) = False Then
                StoreDefaultParamsForInsightReportItems(strDomainName, objInsightReportItemObjects, strDBName)
            End If
        End If

        If (intSetting And 4) = 4 Then
            UpdateParameterInfoForInsightReportItems(objInsightReportItemObjects, strDBName, strDomainName)
        End If

        If (intSetting And 8) = 8 Then
            InitPrimaryDetailsForInsightReportItems(objInsightReportItemObjects, strDomainName, strHostName)
        End If

        If (intSetting And 16) = 16 Then
            UpdateInsightParameterSQL(objInsightReportItemObjects, strDomainName, strHostName, TABLENAME_ORGANIZATIONALUNITS)
        End If

        If (intSetting And 32) = 32 Then
            UpdateInsightReportItemDefaultSQL(objInsightReportItemObjects, strDomainName, strHostName, arrPrimaryReportNames(0))
        End If

        If (intSetting And 64) = 64 Then
            UpdateDetailInsightReportItemDefaultSQL(objInsightReportItemObjects, strDomainName, strHostName)
        End If

        If Not (IsNothing(arrPrimaryReportNames)) Then
            arrPrimaryReportNames = Nothing
        End If

    End Sub

#End Region

#Region "StoreDefaultParamsForInsightReportItems : Store default parameters for the Insight Report Items"
    ''' <summary>
    ''' For each parameterized item, stores one value per parameter: From is now shifted by -7 in
    ''' the default offset unit, To is now, both as ANSI date strings, and N is 30 for item 5 and 5
    ''' for item 6. Values are written for the given domain and item ID.
    ''' </summary>
    Private Sub StoreDefaultParamsForInsightReportItems(ByVal strDomainName As String, ByRef objInsightReportItemObjects As Object, _
                ByVal strDBName As String)
        Dim dtParamDate As Date
        Dim intCount, intParamCount As Short
        Dim strItemID As String
        Dim arrParameterNames, arrParameterTypes As Object
        Dim objParamValue As Object = Nothing

        If Not IsNothing(objInsightReportItemObjects) Then
            For intCount = 0 To UBound(objInsightReportItemObjects)
                If objInsightReportItemObjects(intCount).IsParameterized Then
                    arrParameterNames = objInsightReportItemObjects(intCount).ParameterName
                    arrParameterTypes = objInsightReportItemObjects(intCount).ParameterType
                    If Not IsNothing(arrParameterNames) And Not IsNothing(arrParameterTypes) Then
                        strItemID = objInsightReportItemObjects(intCount).ReportID
                        For intParamCount = 0 To UBound(arrParameterNames)
                            If arrParameterNames(intParamCount) = "From" Then
                                ReportDatabaseUtilities.GetCalculatedDate(EvrenoConstants.DEFAULT_TIME_STAMP_DATE_OFFSET_TYPE, -7, Now, dtParamDate)
                                objParamValue = ReportDatabaseUtilities.ConvertDateToANSIDateString(dtParamDate)
                            ElseIf arrParameterNames(intParamCount) = "To" Then
                                dtParamDate = Now
                                objParamValue = ReportDatabaseUtilities.ConvertDateToANSIDateString(dtParamDate)
                            Else
                                Select Case strItemID
                                    Case "organizationalUnitInsightReportItem5"
                                        objParamValue = DEFAULT_TOTAL_USERS_IN_OU
                                    Case "organizationalUnitInsightReportItem6"
                                        objParamValue = DEFAULT_USER_COUNT_FOR_EMPTY_OU
                                End Select
                            End If
                            ReportDatabaseUtilities.StoreInsightReportItemParamValueInDB(strDBName, strDomainName, strItemID, _
                                arrParameterNames(intParamCount), arrParameterTypes(intParamCount), objParamValue)
                        Next
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Builds each parameterized item's ParameterInfo from the stored values, e.g. "(From
    ''' &lt;date&gt; To &lt;date&gt;)" or "(N = 30)". Dates are shown with CStr, so the text follows
    ''' the current culture. No text is set when From or N is missing; when only To is missing, the
    ''' text holds just the From part.
    ''' </summary>
    Private Sub UpdateParameterInfoForInsightReportItems(ByRef objInsightReportItemObjects As Object, ByVal strDBName As String, _
                ByVal strDomainName As String)
        Dim dtParamDate As Date
        Dim intCount, intParamValueType, intParamType As Short
        Dim strItemID, strParameterInfo As String
        Dim objParamValue As Object = Nothing

        If Not IsNothing(objInsightReportItemObjects) Then
            For intCount = 0 To UBound(objInsightReportItemObjects)
                If objInsightReportItemObjects(intCount).IsParameterized Then
                    strItemID = objInsightReportItemObjects(intCount).ReportID
                    intParamType = objInsightReportItemObjects(intCount).ReportItemParameterType
                    If intParamType = 1 Then
                        ReportDatabaseUtilities.GetInsightReportItemParamValueFromDB(strDBName, strItemID, strDomainName, "From", intParamValueType, objParamValue)
                        If Not IsNothing(objParamValue) Then
                            dtParamDate = ReportDatabaseUtilities.ConvertANSIDateStringToDate(CStr(objParamValue))
                            strParameterInfo = "From" & Space(1) & CStr(dtParamDate)
                            ReportDatabaseUtilities.GetInsightReportItemParamValueFromDB(strDBName, strItemID, strDomainName, "To", intParamValueType, objParamValue)
                            If Not IsNothing(objParamValue) Then
                                dtParamDate = ReportDatabaseUtilities.ConvertANSIDateStringToDate(CStr(objParamValue))
                                strParameterInfo = strParameterInfo & Space(1) & "To" & Space(1) & CStr(dtParamDate)
                            End If
                            If Not String.IsNullOrEmpty(strParameterInfo) Then
                                objInsightReportItemObjects(intCount).ParameterInfo = "(" & strParameterInfo & ")"
                            End If
                        End If
                    ElseIf intParamType = 2 Then
                        ReportDatabaseUtilities.GetInsightReportItemParamValueFromDB(strDBName, strItemID, strDomainName, "N", intParamValueType, objParamValue)
                        If Not IsNothing(objParamValue) Then
                            strParameterInfo = "N = " & objParamValue
                            objInsightReportItemObjects(intCount).ParameterInfo = "(" & strParameterInfo & ")"
                        End If
                    End If
                End If
            Next
        End If
    End Sub
#End Region

#Region "Update the SQL queries of the Insight Report Items"
    ''' <summary>
    ''' Stores each item's count query as SourceSQLQuery; item 1 gets one too, since its query does
    ''' not need the table list.
    ''' </summary>
    Private Sub UpdateInsightParameterSQL(ByRef arrInsightReportItemObjects As Object, ByVal strDomainName As String, ByVal strHostName As Object, _
                                                    ByVal strOUClassName As String)
        If Not IsNothing(arrInsightReportItemObjects) Then
            Dim intCounter As Short
            Dim strReportID, strInsightReportItemSQLToAdd As String
            Dim objPrimaryReportID As Object
            For intCounter = 0 To UBound(arrInsightReportItemObjects)
                strReportID = arrInsightReportItemObjects(intCounter).ReportID
                objPrimaryReportID = arrInsightReportItemObjects(intCounter).PrimaryReportID

                strInsightReportItemSQLToAdd = GetSQLQueryForInsightReportItem(strReportID, strDomainName, strHostName, _
                                strOUClassName, objPrimaryReportID)
                arrInsightReportItemObjects(intCounter).SourceSQLQuery = strInsightReportItemSQLToAdd
            Next
        End If
    End Sub

    ''' <summary>
    ''' Stores each item's display query as ReportDisplaySQLQuery, using the table name passed in.
    ''' </summary>
    Private Sub UpdateInsightReportItemDefaultSQL(ByRef arrInsightReportItemObjects As Object, ByVal strDomainName As String, ByVal strHostName As String, _
                    ByVal strTableName As String)
        If Not IsNothing(arrInsightReportItemObjects) Then
            Dim intCounter As Short
            Dim strItemID, strDefaultSQL As String
            For intCounter = 0 To UBound(arrInsightReportItemObjects)
                strItemID = arrInsightReportItemObjects(intCounter).ReportID
                strDefaultSQL = GetDefaultQueryForInsightReportItem(strItemID, strDomainName, strHostName, strTableName)
                arrInsightReportItemObjects(intCounter).ReportDisplaySQLQuery = strDefaultSQL
            Next
        End If
    End Sub

    ''' <summary>
    ''' Stores each item's detail query as DetailReportDisplaySQLQuery; item 1, which has no detail
    ''' query, gets an empty string.
    ''' </summary>
    Private Sub UpdateDetailInsightReportItemDefaultSQL(ByRef arrInsightReportItemObjects As Object, ByVal strDomainName As String, ByVal _
                strHostName As String)
        If Not IsNothing(arrInsightReportItemObjects) Then
            Dim intCounter As Short
            Dim strItemID, strDetailedDefaultSQL As String
            Dim objPrimaryReportID As Object
            For intCounter = 0 To UBound(arrInsightReportItemObjects)
                strItemID = arrInsightReportItemObjects(intCounter).ReportID
                objPrimaryReportID = arrInsightReportItemObjects(intCounter).PrimaryReportID
                strDetailedDefaultSQL = GetDetailsDefaultQueryForInsightReportItem(strItemID, strDomainName, strHostName, objPrimaryReportID)
                arrInsightReportItemObjects(intCounter).DetailReportDisplaySQLQuery = strDetailedDefaultSQL
            Next
        End If
    End Sub

    ''' <summary>
    ''' Replaces the caller's array with one new InsightReportItem per pair from
    ''' GetInsightReportItemNames. The wording of the names depends on the report type, which
    ''' Collect has set by the time this runs.
    ''' </summary>
    Private Sub InitInsightReportItemObjects(ByRef objInsightReportItemObjects As Object, ByVal strPrimaryDBName As String)
        Dim i, intPos As Short
        Dim arrInsightReportItemNames() As String = CType(VB.Compatibility.VB6.CopyArray(GetInsightReportItemNames()), String())

        objInsightReportItemObjects = New Object(UBound(arrInsightReportItemNames)) {}

        Dim strItemID, strItemShortName As String

        For i = 0 To UBound(arrInsightReportItemNames)

            objInsightReportItemObjects(i) = New InsightReportItem

            ' InStr gives the 1-based position of the first semicolon; the name is the text before
            ' it and the ID the text after. For "Total number of
            ' OUs;organizationalUnitInsightReportItem1" the semicolon is at 20, giving a
            ' 19-character name.
            intPos = InStr(arrInsightReportItemNames(i), ";")

            'Retrieve the item name
            strItemShortName = Mid(arrInsightReportItemNames(i), 1, intPos - 1)

            'Retrieve the item id
            strItemID = Mid(arrInsightReportItemNames(i), intPos + 1)

            InitInsightReportItem(strItemShortName, strItemID, strPrimaryDBName, objInsightReportItemObjects(i))

        Next i

    End Sub

#End Region

#Region "Detailed SQL query stuff"
    ''' <summary>
    ''' Builds the query behind an Insight item's detail view. Items 2, 3 and 7 list their primary
    ''' report's fields filtered by the stored date range, newest first; item 4 lists Object fields
    ''' for OUs that have an empty Members row; items 5 and 6 join the Members table to a grouped
    ''' subquery aliased T1 that counts members per OU. Item 1 and unknown IDs give an empty string.
    ''' </summary>
    Private Function GetDetailsDefaultQueryForInsightReportItem(ByVal strITEMID As String, ByVal strDomain As String, ByVal strHost As String, ByRef objPrimaryReportID As Object) As String

        Dim intParamValueType As Short
        Dim strFields As String
        Dim strTABLENAME As String
        Dim strCompleteClassName As String
        Dim strDateCondition As String
        Dim strTabName As String
        Dim strQuery As String = ""
        Dim strWhereClause As String = ""
        Dim strOULeftJoinQuery As String = ""
        Dim strOrderByClause As String = ""
        Dim strArrayBoundItems() As String = Nothing
        Dim objMaxNum As Object = Nothing

        GetDetailsDefaultQueryForInsightReportItem = ""

        ' The table list follows the order of PrimaryReportID, so indexes 0 and 1 below pick the
        ' same reports as objPrimaryReportID(0) and (1).
        If Not IsNothing(objPrimaryReportID) Then
            GetTableNamesForSelectedInsightReportItem(objPrimaryReportID, strArrayBoundItems)
        End If

        Select Case strITEMID
            Case "organizationalUnitInsightReportItem2"
                strCompleteClassName = CStr(objPrimaryReportID(0))

                strFields = Me.Fields(strCompleteClassName)
                strTABLENAME = strArrayBoundItems(0)
                strQuery = "SELECT " & strFields & " FROM " & strTABLENAME

                ' Reads this domain's stored From and To values; when none are stored the
                ' condition is empty and all rows for the domain and host are listed.
                strDateCondition = ReportDatabaseUtilities.GetSQLDateRangeCondition(GetDbName(), strITEMID, strDomain, "[Created]")
                strWhereClause = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomain) & _
                                    " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHost)
                If Not ReportDatabaseUtilities.ISEmpty(strDateCondition) Then
                    strWhereClause = strWhereClause & " AND (" & strDateCondition & ")"
                End If

                strOrderByClause = "ORDER BY [Created] DESC"

            Case "organizationalUnitInsightReportItem3"
                strCompleteClassName = CStr(objPrimaryReportID(0))

                strFields = Me.Fields(strCompleteClassName)
                strTABLENAME = strArrayBoundItems(0)
                strQuery = "SELECT " & strFields & " FROM " & strTABLENAME

                strDateCondition = ReportDatabaseUtilities.GetSQLDateRangeCondition(GetDbName(), strITEMID, strDomain, "[Modified]")
                strWhereClause = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomain) & _
                                    " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHost)
                If Not ReportDatabaseUtilities.ISEmpty(strDateCondition) Then
                    strWhereClause = strWhereClause & " AND (" & strDateCondition & ")"
                End If

                strOrderByClause = "ORDER BY [Modified] DESC"

            Case "organizationalUnitInsightReportItem4"
                ' Item 4 lists fields of the Object report (index 1) for OUs that have a null
                ' or empty member name in the Members table (index 0).
                strCompleteClassName = CStr(objPrimaryReportID(1))

                strFields = Me.Fields(strCompleteClassName)
                strTABLENAME = strArrayBoundItems(1)
                strQuery = "SELECT " & strFields & " FROM " & strTABLENAME

                'OUs that have no members
                strWhereClause = "WHERE [DomainName] = " & _
                                                    ReportDatabaseUtilities.Quotes(strDomain) & _
                                                    " AND [HostName] = " & _
                                                    ReportDatabaseUtilities.Quotes(strHost) & _
                                                    " AND [Fully qualified domain name of object] IN ("
                strWhereClause = strWhereClause & _
                                                    "SELECT [Fully qualified domain name of object] " & _
                                                    "FROM " & _
                                                    strArrayBoundItems(0) & _
                                                    " WHERE [DomainName] = " & _
                                                    ReportDatabaseUtilities.Quotes(strDomain) & _
                                                    " AND [HostName] = " & _
                                                    ReportDatabaseUtilities.Quotes(strHost) & _
                                                    " AND ([Member Name] IS NULL OR [Member Name] =''))"

            Case "organizationalUnitInsightReportItem5"
                strTabName = "T1"

                strCompleteClassName = CStr(objPrimaryReportID(0))

                strFields = Me.Fields(strCompleteClassName)
                ' The stored N is used when present; otherwise 30 is the default, the same value
                ' stored for this item by default.
                ReportDatabaseUtilities.GetInsightReportItemParamValueFromDB(GetDbName(), strITEMID, strDomain, "N", intParamValueType, objMaxNum)
                If IsNothing(objMaxNum) = True Then
                    objMaxNum = DEFAULT_TOTAL_USERS_IN_OU
                End If
                ' Qualifies each field with the Members table name so it stays unambiguous next to
                ' T1's column of the same name, then inserts T1's "Number of members" column at
                ' position 2.
                strFields = ReportDatabaseUtilities.GetFieldsWithTableAliasName(strFields, strArrayBoundItems(0))
                strFields = ReportDatabaseUtilities.InsertFieldAt("Number of members", strTabName, 2, strFields)
                ' The result reads "SELECT ... FROM tblOUMembers, (SELECT [Fully qualified domain
                ' name of object], COUNT([Member Name]) ... HAVING COUNT([Member name]) > 30) T1
                ' WHERE tblOUMembers.[Fully qualified domain name of object] = T1.[Fully qualified
                ' domain name of object] AND ...", so every Members row of a qualifying OU appears
                ' alongside that OU's count.
                strQuery = "SELECT " & strFields & " FROM " & _
                    strArrayBoundItems(0) & ","
                'OUs that have more than N members
                strWhereClause = " (SELECT [Fully qualified domain name of object], COUNT([Member Name]) AS [Number of members] FROM " & _
                     strArrayBoundItems(0) & _
                     " WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomain) & _
                     " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHost) & _
                     " AND [Member Name] IS NOT NULL " & _
                     " Group By [Fully qualified domain name of object]" & _
                    " HAVING COUNT([Member name]) > " & objMaxNum & ") " & _
                     strTabName & _
                    " WHERE " & strArrayBoundItems(0) & ".[Fully qualified domain name of object]" & " = " & strTabName & ".[Fully qualified domain name of object]" & " AND " & strArrayBoundItems(0) & ".[DomainName] = " & ReportDatabaseUtilities.Quotes(strDomain) & " AND " & strArrayBoundItems(0) & ".[HostName] = " & ReportDatabaseUtilities.Quotes(strHost)

            ' Same shape as item 5, with "<" in the HAVING clause and 5 as the default N.
            Case "organizationalUnitInsightReportItem6"
                strTabName = "T1"
                strCompleteClassName = CStr(objPrimaryReportID(0))

                strFields = Me.Fields(strCompleteClassName)
                ReportDatabaseUtilities.GetInsightReportItemParamValueFromDB(GetDbName(), strITEMID, strDomain, "N", intParamValueType, objMaxNum)
                If IsNothing(objMaxNum) = True Then
                    objMaxNum = DEFAULT_USER_COUNT_FOR_EMPTY_OU
                End If

                strFields = ReportDatabaseUtilities.GetFieldsWithTableAliasName(strFields, strArrayBoundItems(0))
                strFields = ReportDatabaseUtilities.InsertFieldAt("Number of members", strTabName, 2, strFields)
                strQuery = "SELECT " & strFields & " FROM " & _
                        strArrayBoundItems(0) & ","

                'OUs that have "less than" N members
                strWhereClause = " (SELECT [Fully qualified domain name of object], COUNT([Member Name]) AS [Number of members] FROM " & _
                         strArrayBoundItems(0) & _
                         " WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomain) & _
                         " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHost) & _
                         " AND [Member Name] IS NOT NULL " & _
                        " Group By [Fully qualified domain name of object]" & _
                        " HAVING COUNT([Member name]) < " & objMaxNum & ") " & _
                         strTabName & _
                        " WHERE " & strArrayBoundItems(0) & ".[Fully qualified domain name of object]" & " = " & strTabName & ".[Fully qualified domain name of object]" & " AND " & strArrayBoundItems(0) & ".[DomainName] = " & ReportDatabaseUtilities.Quotes(strDomain) & " AND " & strArrayBoundItems(0) & ".[HostName] = " & ReportDatabaseUtilities.Quotes(strHost)

            ' Lists deleted OUs from the Deleted Objects table, filtered by the stored range on
            ' [Deleted].
            Case "organizationalUnitInsightReportItem7"
                strCompleteClassName = CStr(objPrimaryReportID(0))

                strFields = Me.Fields(strCompleteClassName)
                strTABLENAME = strArrayBoundItems(0)
                strQuery = "SELECT " & strFields & " FROM " & strTABLENAME

                strDateCondition = ReportDatabaseUtilities.GetSQLDateRangeCondition(GetDbName(), strITEMID, strDomain, "[Deleted]")
                strWhereClause = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomain) & _
                      " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHost)
                If Not ReportDatabaseUtilities.ISEmpty(strDateCondition) Then
                    strWhereClause = strWhereClause & " AND (" & strDateCondition & ")"
                End If

                strOrderByClause = "ORDER BY [Deleted] DESC"

        End Select

        If Not ReportDatabaseUtilities.ISEmpty(strQuery) Then
            GetDetailsDefaultQueryForInsightReportItem = strQuery & Space(1) & strWhereClause & Space(1) & strOULeftJoinQuery & Space(1) & strOrderByClause
        End If
    End Function
#End Region
#End Region 'Insight Report Items

#Region "Get the category code from category"
    ''' <summary>
    ''' Lists the ten built-in reports as "name;ID" pairs in display order, which puts item 10
    ''' fourth.
    ''' </summary>
    Public ReadOnly Property GetBuiltinReportNames() As String()
        Get
            Dim strBuiltinQueries() As String = Nothing

            strBuiltinQueries = New String(9) {}
            strBuiltinQueries(0) = "Recently created OUs" & ";" & "BRorganizationalUnitReportItem1"
            strBuiltinQueries(1) = "Recently modified OUs" & ";" & "BRorganizationalUnitReportItem2"
            strBuiltinQueries(2) = "Recently deleted OUs" & ";" & "BRorganizationalUnitReportItem3"
            strBuiltinQueries(3) = "OUs with members and their details" & ";" & "BRorganizationalUnitReportItem10"
            strBuiltinQueries(4) = "OUs that have no members" & ";" & "BRorganizationalUnitReportItem4"
            strBuiltinQueries(5) = "OUs that have more than N members" & ";" & "BRorganizationalUnitReportItem5"
            strBuiltinQueries(6) = "OUs that have less than N members" & ";" & "BRorganizationalUnitReportItem6"
            strBuiltinQueries(7) = "OUs that have another OU" & ";" & "BRorganizationalUnitReportItem7"
            strBuiltinQueries(8) = "OUs with only User members" & ";" & "BRorganizationalUnitReportItem8"
            strBuiltinQueries(9) = "OUs with only Computer members" & ";" & "BRorganizationalUnitReportItem9"

            GetBuiltinReportNames = strBuiltinQueries
        End Get
    End Property

#Region "GetReportDescription: Get the report description for the report specified"
    ''' <summary>
    ''' Returns an empty string for an unknown ID.
    ''' </summary>
    Public ReadOnly Property GetReportDescription(ByVal strReportID As String) As String
        Get
            Select Case strReportID
                Case "BRorganizationalUnitReportItem1"
                    GetReportDescription = "Displays the OUs that were created in a specified time period."
                Case "BRorganizationalUnitReportItem2"
                    GetReportDescription = "Displays the list of OUs that were modified in a specified time period."
                Case "BRorganizationalUnitReportItem3"
                    GetReportDescription = "Displays the list of OUs that were deleted in a specified time period."
                Case "BRorganizationalUnitReportItem4"
                    GetReportDescription = "Displays the list of OUs that are empty."
                Case "BRorganizationalUnitReportItem5"
                    GetReportDescription = "Displays the list of OUs that have more than the specified number of members."
                Case "BRorganizationalUnitReportItem6"
                    GetReportDescription = "Displays the list of OUs that have number of members less than the specified number."
                Case "BRorganizationalUnitReportItem7"
                    GetReportDescription = "Displays the list of OUs that have another OU."
                Case "BRorganizationalUnitReportItem8"
                    GetReportDescription = "Displays the list of OUs and their User members."
                Case "BRorganizationalUnitReportItem9"
                    GetReportDescription = "Displays the list of OUs and their Computer members."
                Case "BRorganizationalUnitReportItem10"
                    GetReportDescription = "Displays the list of OUs with all members and their details."
                Case Else
                    GetReportDescription = ""
            End Select
        End Get
    End Property
#End Region

#Region "GetBRItemObjectForSelectedBRReport : Get BR Item object for the Builtin Report specified"
    ''' <summary>
    ''' Sets up a built-in report item in dependency order: create it, store default parameters,
    ''' read them back into ParameterInfo, fill primary report IDs and names, then fields and table
    ''' names, which need those IDs. Defaults are rewritten on every call before they are read back.
    ''' An exception is logged and leaves the item as far as it got.
    ''' </summary>
    Public Sub GetBRItemObjectForSelectedBRReport(ByVal strReportID As String, ByRef objBRItemObject As Object)
        Try
            InitializeBuiltinReportObject(strReportID, objBRItemObject)
            StoreDefaultParamsForBRItemObject(objBRItemObject)

            StoreBRParamsForBRItemObject(objBRItemObject)

            InitPrimaryReportInfoForBRItemObject(objBRItemObject)
            StoreDefaultFieldsForBRItemObject(objBRItemObject)

        Catch ex As Exception
            ReportDatabaseUtilities.WriteToLog(0, ex.Message, CLASS_NAME_STR, "GetBRItemObjectForSelectedBRReport")
        End Try
    End Sub
#End Region

#Region "InitializeBuiltinReportObject : Initialize the Builtin Report object specified"
    ''' <summary>
    ''' A new item replaces whatever the caller passed in.
    ''' </summary>
    Private Sub InitializeBuiltinReportObject(ByVal strReportID As String, ByRef objBRItemObject As Object)

        Try
            Dim strReportName As String

            strReportName = GetBRItemName(strReportID)

            objBRItemObject = New BuiltinReportItem

            'Set the report type to Object based for a BR type of report
            InitBuiltinReportItem(strReportName, strReportID, objBRItemObject)

        Catch ex As Exception
            ReportDatabaseUtilities.WriteToLog(0, ex.Message, CLASS_NAME_STR, "InitializeBuiltinReportObject")
        End Try

    End Sub
#End Region

#Region "GetBRItemName : Get the BR Item name for the Report ID specified"
    ''' <summary>
    ''' An unknown ID returns Nothing.
    ''' </summary>
    Private ReadOnly Property GetBRItemName(ByVal strReportID As String) As String
        Get
            Select Case strReportID
                Case "BRorganizationalUnitReportItem1"
                    GetBRItemName = "Recently created OUs"
                Case "BRorganizationalUnitReportItem2"
                    GetBRItemName = "Recently modified OUs"
                Case "BRorganizationalUnitReportItem3"
                    GetBRItemName = "Recently deleted OUs"
                Case "BRorganizationalUnitReportItem4"
                    GetBRItemName = "OUs that have no members"
                Case "BRorganizationalUnitReportItem5"
                    GetBRItemName = "OUs that have more than N members"
                Case "BRorganizationalUnitReportItem6"
                    GetBRItemName = "OUs that have less than N members"
                Case "BRorganizationalUnitReportItem7"
                    GetBRItemName = "OUs that have another OU"
                Case "BRorganizationalUnitReportItem8"
                    GetBRItemName = "OUs with only User members"
                Case "BRorganizationalUnitReportItem9"
                    GetBRItemName = "OUs with only Computer members"
                Case "BRorganizationalUnitReportItem10"
                    GetBRItemName = "OUs with members and their details"
            End Select
        End Get
    End Property
#End Region

#Region "InitBuiltinReportItem : Initialize the Builtin Report Item object specified"
    ''' <summary>
    ''' Every known built-in item gets report type 2 and container selection off; parameter types 1
    ''' and 2 mean a date range and a numeric N, as for Insight items. PrimaryReportID is set to an
    ''' empty string here and replaced later by InitPrimaryReportInfoForBRItemObject. An unknown ID
    ''' leaves the flags at their defaults.
    ''' </summary>
    Private Sub InitBuiltinReportItem(ByVal strITEMNAME As String, ByVal strReportID As String, ByRef objBuiltinReportItem As Object)

        Dim intReportItemParameterType As Integer
        Dim intReportType As Integer
        Dim blnIsContainerSelectionBRItem As Boolean
        Dim blnIsParameterizedBRItem As Boolean

        Try
            Dim arrBRParameters As Object
            Dim arrBRParameterTypes As Object
            Const STR_PRIMARY_REPORTID As String = ""

            arrBRParameters = Nothing
            arrBRParameterTypes = Nothing
            If Not IsNothing(objBuiltinReportItem) Then
                Select Case strReportID
                    Case "BRorganizationalUnitReportItem1", "BRorganizationalUnitReportItem2", "BRorganizationalUnitReportItem3"
                        blnIsParameterizedBRItem = True
                        blnIsContainerSelectionBRItem = False
                        intReportItemParameterType = 1
                        intReportType = 2

                    Case "BRorganizationalUnitReportItem5", "BRorganizationalUnitReportItem6"
                        blnIsParameterizedBRItem = True
                        blnIsContainerSelectionBRItem = False
                        intReportItemParameterType = 2
                        intReportType = 2

                    Case "BRorganizationalUnitReportItem4", "BRorganizationalUnitReportItem7", "BRorganizationalUnitReportItem8", _
                         "BRorganizationalUnitReportItem9", "BRorganizationalUnitReportItem10"
                        blnIsParameterizedBRItem = False
                        blnIsContainerSelectionBRItem = False
                        intReportType = 2
                End Select

                InitBuiltinReportItemParameterInfo(strReportID, arrBRParameters, arrBRParameterTypes)

                With objBuiltinReportItem
                    .ReportID = strReportID
                    .ReportName = strITEMNAME
                    .PrimaryReportID = STR_PRIMARY_REPORTID
                    .ReportType = intReportType
                    .IsParameterized = blnIsParameterizedBRItem
                    .ReportItemParameterType = intReportItemParameterType
                    .IsContainerSelectionBRItem = blnIsContainerSelectionBRItem
                    'Add parameter details
                    .ParameterName = arrBRParameters
                    .ParameterType = arrBRParameterTypes
                End With
            End If

        Catch ex As Exception
            ReportDatabaseUtilities.WriteToLog(0, ex.Message, CLASS_NAME_STR, "InitBuiltinReportItem")
        End Try
    End Sub
#End Region

#Region "InitBuiltinReportItemParameterInfo - Initialize parameter information for the Builtin Report Items"
    ''' <summary>
    ''' Items without parameters get Nothing for both arrays; an empty report ID leaves the arrays
    ''' untouched.
    ''' </summary>
    Private Sub InitBuiltinReportItemParameterInfo(ByVal strReportID As String, ByRef arrParameters As Object, ByRef arrParameterTypes As Object)

        Try
            If Not ReportDatabaseUtilities.ISEmpty(strReportID) Then
                Select Case strReportID
                    Case "BRorganizationalUnitReportItem1", "BRorganizationalUnitReportItem2", "BRorganizationalUnitReportItem3"

                        'Storing the parameter information
                        arrParameters = New Object(1) {}
                        arrParameters(0) = "From"
                        arrParameters(1) = "To"

                        arrParameterTypes = New Object(1) {}
                        arrParameterTypes(0) = EvrenoConstants.ParameterType.ParameterTypeDate
                        arrParameterTypes(1) = EvrenoConstants.ParameterType.ParameterTypeDate

                    Case "BRorganizationalUnitReportItem5", "BRorganizationalUnitReportItem6"
                        arrParameters = New Object(0) {}
                        arrParameters(0) = "N"

                        arrParameterTypes = New Object(0) {}
                        arrParameterTypes(0) = EvrenoConstants.ParameterType.ParameterTypeNumeric
                    Case Else
                        arrParameters = Nothing
                        arrParameterTypes = Nothing
                End Select
            End If
        Catch ex As Exception
            ReportDatabaseUtilities.WriteToLog(0, ex.Message, CLASS_NAME_STR, "GetBuiltinReportItemParameterInfo")
        End Try

    End Sub
#End Region

#Region "StoreDefaultParamsForBRItemObject : Store any parameters for the Builtin Report Item"
    ''' <summary>
    ''' Builds and stores default parameter values for a built-in item. For the date items the
    ''' offset is -7, so From becomes now shifted by -7 in the default offset unit and To becomes
    ''' now. For the N items the value is 30 for item 5 and 5 for item 6.
    ''' </summary>
    Private Sub StoreDefaultParamsForBRItemObject(ByRef objBRItemObject As Object)

        Dim dtParamDate As Date
        Dim sDefaultToDate As Date
        Dim sDefaultFromDate As Date
        Dim eOffSetType As EvrenoConstants.DateInterval
        Dim dOffSetValue As Double

        Try
            Dim intCount As Integer
            Dim intReportItemParameterType As Integer
            Dim strColumnHeader As Object
            Dim strParameterType As Object
            Dim intParameterValue As Object = Nothing
            Dim strReportID As String
            Dim objADObjectInfo As ADObjectInfoBase

            If Not IsNothing(objBRItemObject) Then
                If objBRItemObject.IsParameterized Then
                    strColumnHeader = objBRItemObject.ParameterName
                    strParameterType = objBRItemObject.ParameterType

                    intReportItemParameterType = objBRItemObject.ReportItemParameterType
                    strReportID = objBRItemObject.ReportID
                    If Not IsNothing(strColumnHeader) And Not IsNothing(strParameterType) Then
                        ' Type 1 covers the date items and type 2 the N items; the values chosen
                        ' here feed the loop below.
                        Select Case intReportItemParameterType
                            Case 1
                                Select Case strReportID
                                    Case "BRorganizationalUnitReportItem1", "BRorganizationalUnitReportItem2", _
                                        "BRorganizationalUnitReportItem3"
                                        eOffSetType = EvrenoConstants.DEFAULT_TIME_STAMP_DATE_OFFSET_TYPE
                                        dOffSetValue = -7
                                        sDefaultFromDate = Now
                                        sDefaultToDate = Now
                                End Select

                            Case 2
                                Select Case strReportID
                                    Case "BRorganizationalUnitReportItem5"
                                        intParameterValue = DEFAULT_TOTAL_USERS_IN_OU
                                    Case "BRorganizationalUnitReportItem6"
                                        intParameterValue = DEFAULT_USER_COUNT_FOR_EMPTY_OU
                                End Select
                        End Select
                        ' For N neither date branch matches, so the value chosen above is stored
                        ' unchanged.
                        For intCount = 0 To UBound(strColumnHeader)
                            If strColumnHeader(intCount) = "From" Then
                                If dOffSetValue < 0 Then
                                    ReportDatabaseUtilities.GetCalculatedDate(eOffSetType, dOffSetValue, sDefaultFromDate, dtParamDate)
                                Else
                                    dtParamDate = sDefaultFromDate
                                End If

                                intParameterValue = ReportDatabaseUtilities.ConvertDateToANSIDateString(dtParamDate)
                            ElseIf strColumnHeader(intCount) = "To" Then
                                If dOffSetValue < 0 Then
                                    dtParamDate = sDefaultToDate
                                Else
                                    ReportDatabaseUtilities.GetCalculatedDate(eOffSetType, dOffSetValue, sDefaultFromDate, dtParamDate)
                                End If
                                intParameterValue = ReportDatabaseUtilities.ConvertDateToANSIDateString(dtParamDate)
                            End If

                            ' Before each store, the built-in reports database is created if
                            ' missing through ADObjectInfoBase.CheckDB, using this object's paths.
                            objADObjectInfo = New ADObjectInfoBase
                            objADObjectInfo.AppPath = AppPath
                            objADObjectInfo.AppInstallFolderPath = AppInstallFolderPath
                            objADObjectInfo.CheckDB("BuiltinReports")
                            objADObjectInfo = Nothing

                            ' Values are keyed by item ID and this class's name in the built-in
                            ' report parameter file under AppPath.
                            ReportDatabaseUtilities.StoreBuiltinReportItemParamValueInDB(GetProjectDBName("ARKADBRRpt.ark"), strReportID, CLASS_NAME_STR, _
                                strColumnHeader(intCount), strParameterType(intCount), intParameterValue)
                        Next intCount
                    End If
                End If
            End If

        Catch ex As Exception
            ReportDatabaseUtilities.WriteToLog(0, ex.Message, CLASS_NAME_STR, "StoreDefaultParamsForBRItemObject")
        End Try

    End Sub
#End Region

#Region "InitPrimaryReportInfoForBRItemObject : Initializing primary report info for BR Item object"
    ''' <summary>
    ''' Like InitInsightReportItemForPrimaryDetails but without statuses: tab names become report
    ''' IDs and full names stored on the item. The temporary arrays are released in Finally.
    ''' </summary>
    Private Sub InitPrimaryReportInfoForBRItemObject(ByRef objBRItemObject As Object)

        Dim arrObjectPrimaryReportFullName, arrObjectPrimaryReportIDs, arrObjectPrimaryReportNames As Object
        arrObjectPrimaryReportNames = Nothing
        arrObjectPrimaryReportIDs = Nothing
        arrObjectPrimaryReportFullName = Nothing

        Try
            If GetPrimaryReportNameForBRItem(objBRItemObject.ReportID, arrObjectPrimaryReportNames) Then
                InitMultiplePrimaryReportShortNames(arrObjectPrimaryReportNames, arrObjectPrimaryReportIDs)

                objBRItemObject.PrimaryReportID = arrObjectPrimaryReportIDs

                InitMultiplePrimaryReportFullNames(arrObjectPrimaryReportIDs, arrObjectPrimaryReportFullName)

                objBRItemObject.PrimaryReportFullName = arrObjectPrimaryReportFullName
            End If

        Catch ex As Exception
            ReportDatabaseUtilities.WriteToLog(0, ex.Message, CLASS_NAME_STR, "InitPrimaryReportInfoForBRItemObject")
        Finally
            arrObjectPrimaryReportNames = Nothing
            arrObjectPrimaryReportIDs = Nothing
            arrObjectPrimaryReportFullName = Nothing
        End Try
    End Sub
#End Region

#Region "GetPrimaryReportNameForBRItem : Get the primary report name for the BR item"
    'Returns the names of the primary reports for a BR Item ID passed in
    Private Function GetPrimaryReportNameForBRItem(ByVal strITEMID As String, ByRef arrInsightPrimaryReportNames As Object) As Boolean

        ' Items 1 and 2 use the Object report, item 3 Deleted Objects, and items 4 to 10 the
        ' Members report; an unknown ID returns False with the argument Nothing. Unlike Insight
        ' item 4, built-in item 4 needs Members only.
        Dim bResult As Boolean = True

        If Not IsNothing(arrInsightPrimaryReportNames) Then
            arrInsightPrimaryReportNames = Nothing
        End If

        Try
            Select Case strITEMID
                Case "BRorganizationalUnitReportItem1", "BRorganizationalUnitReportItem2"
                    'OU Objects item
                    arrInsightPrimaryReportNames = New Object(0) {}
                    arrInsightPrimaryReportNames(0) = "Object"

                Case "BRorganizationalUnitReportItem5", "BRorganizationalUnitReportItem6", "BRorganizationalUnitReportItem7", _
                        "BRorganizationalUnitReportItem8", "BRorganizationalUnitReportItem9", "BRorganizationalUnitReportItem10"
                    arrInsightPrimaryReportNames = New Object(0) {}
                    arrInsightPrimaryReportNames(0) = "Members"

                Case "BRorganizationalUnitReportItem4"
                    arrInsightPrimaryReportNames = New Object(0) {}
                    arrInsightPrimaryReportNames(0) = "Members"

                Case "BRorganizationalUnitReportItem3"
                    arrInsightPrimaryReportNames = New Object(0) {}
                    arrInsightPrimaryReportNames(0) = "Deleted Objects"
                Case Else
                    bResult = False
            End Select

            GetPrimaryReportNameForBRItem = bResult

        Catch ex As Exception
            ReportDatabaseUtilities.WriteToLog(0, ex.Message, CLASS_NAME_STR, "GetPrimaryReportNameForBRItem")
        End Try
    End Function
#End Region

#Region "StoreDefaultFieldsForBRItemObject : Store default fields for BR Item object"
    ''' <summary>
    ''' Stores on the item the field lists of its primary reports (one array per report), the fields
    ''' selected by default and the table names, then flattens the field lists into a bracketed
    ''' string saved in the parameter file. Every built-in item has one primary report, so the
    ''' string matches Fields, e.g. "[Object Name],...,[Member Description]" for Members. It must
    ''' run after PrimaryReportID is set.
    ''' </summary>
    Private Sub StoreDefaultFieldsForBRItemObject(ByRef objBRItemObject As Object)

        Dim intColCounter As Integer
        Dim intRowCounter As Integer
        Dim intMaxColCount As Integer
        Dim objTempFieldNames As Object = Nothing
        Dim objTempTableNames As Object = Nothing
        Dim strBuiltinReportQuery As String = String.Empty

        Try
            Dim strItemID As String
            Dim objFieldRow As Object

            GetAllFieldsForBRItemPrimaryReports(objBRItemObject.PrimaryReportID, objTempFieldNames)

            objBRItemObject.DefaultFields = objTempFieldNames

            objBRItemObject.DefaultSelectFields = GetDefaultSelectItemList(objBRItemObject.ReportID)

            GetTableNamesForBRItemPrimaryReports(objBRItemObject.PrimaryReportID, objTempTableNames)
            objBRItemObject.PrimaryReportTableName = objTempTableNames

            strItemID = objBRItemObject.ReportID

            ' Joins the fields of each row with commas inside brackets, in the same form Fields
            ' produces.
            For intRowCounter = 0 To UBound(objTempFieldNames)
                objFieldRow = objTempFieldNames(intRowCounter)
                If Not IsNothing(objFieldRow) Then
                    intMaxColCount = UBound(objFieldRow)
                    For intColCounter = 0 To intMaxColCount
                        strBuiltinReportQuery = strBuiltinReportQuery & "[" & objFieldRow(intColCounter) & "]"
                        If intColCounter < intMaxColCount Then
                            strBuiltinReportQuery = strBuiltinReportQuery & ","
                        End If
                    Next intColCounter
                End If
            Next intRowCounter

            ' Saved under the item ID and this class's name in the built-in report parameter file.
            ReportDatabaseUtilities.StoreBRItemDefaultFieldsInDB(GetProjectDBName("ARKADBRRpt.ark"), strItemID, _
                                                    CLASS_NAME_STR, strBuiltinReportQuery)

        Catch ex As Exception
            ReportDatabaseUtilities.WriteToLog(0, ex.Message, CLASS_NAME_STR, "StoreDefaultFieldsForBRItemObject")
        Finally
            objTempFieldNames = Nothing
        End Try
    End Sub
#End Region

#Region "GetTableNamesForBRItemPrimaryReports : Get tablenames for the PrimaryReports for a BR Item object"
    ''' <summary>
    ''' Maps each primary report ID to its one table. Errors are logged, leaving arrTables filled
    ''' only up to the failing element.
    ''' </summary>
    Private Sub GetTableNamesForBRItemPrimaryReports(ByVal objBRItemPrimaryReportId As Object, ByRef arrTables As Object)
        'arrTables should be NOTHING
        If Not ReportDatabaseUtilities.ISEmpty(arrTables) Then
            arrTables = Nothing
        End If
        Try
            Dim intCount As Integer

            arrTables = New Object(UBound(objBRItemPrimaryReportId)) {}
            For intCount = 0 To UBound(objBRItemPrimaryReportId)
                arrTables(intCount) = GetTableName(objBRItemPrimaryReportId(intCount))(0)
            Next

        Catch ex As Exception
            ReportDatabaseUtilities.WriteToLog(0, ex.Message, CLASS_NAME_STR, "GetTableNamesForBRItemPrimaryReports")
        End Try
    End Sub
#End Region

#Region "GetAllFieldsForBRItemPrimaryReports : Get fields for the Primary Reports for a BR Item object"
    ''' <summary>
    ''' Returns one field array per primary report ID, e.g. {organizationalUnitReport8} gives a
    ''' one-row array holding the Members columns.
    ''' </summary>
    Private Sub GetAllFieldsForBRItemPrimaryReports(ByVal objBRItemPrimaryReportId As Object, ByRef arrFields As Object)
        'arrFields should be NOTHING
        If Not ReportDatabaseUtilities.ISEmpty(arrFields) Then
            arrFields = Nothing
        End If
        Try
            Dim intCount As Integer

            arrFields = New Object(UBound(objBRItemPrimaryReportId)) {}
            For intCount = 0 To UBound(objBRItemPrimaryReportId)
                arrFields(intCount) = GetAllFields(objBRItemPrimaryReportId(intCount))
            Next

        Catch ex As Exception
            ReportDatabaseUtilities.WriteToLog(0, ex.Message, CLASS_NAME_STR, "GetAllFieldsForBRItemPrimaryReports")
        End Try
    End Sub
#End Region

#Region "IsParameterisedBRItem : Check to see if the BR item specified has parameters"
    ''' <summary>
    ''' Unknown IDs return False through the initial assignment.
    ''' </summary>
    Public Function IsParameterisedBRItem(ByVal strReportID As String) As Boolean

        Try
            IsParameterisedBRItem = False
            Select Case strReportID
                Case "BRorganizationalUnitReportItem1", "BRorganizationalUnitReportItem2", "BRorganizationalUnitReportItem3"
                    Return True

                Case "BRorganizationalUnitReportItem5", "BRorganizationalUnitReportItem6"
                    Return True

                Case "BRorganizationalUnitReportItem4", "BRorganizationalUnitReportItem7", "BRorganizationalUnitReportItem8", _
                            "BRorganizationalUnitReportItem9", "BRorganizationalUnitReportItem10"
                    Return False
            End Select
        Catch ex As Exception
            ReportDatabaseUtilities.WriteToLog(0, ex.Message, CLASS_NAME_STR, "IsParameterisedBRItem")
        End Try
    End Function
#End Region

#Region "IsContainerSelectionBRItem : Check to see if the Container selection option should be enabled for the BR item"
    ''' <summary>
    ''' Returns False for every ID.
    ''' </summary>
    Public Function IsContainerSelectionBRItem(ByVal strReportID As String) As Boolean

        Try
            Const bolIsContainerSelectionBRItem As Boolean = False
            Return bolIsContainerSelectionBRItem

        Catch ex As Exception
            ReportDatabaseUtilities.WriteToLog(0, ex.Message, CLASS_NAME_STR, "IsContainerSelectionBRItem")
        End Try

    End Function
#End Region

#Region "StoreBRParamsForBRItemObject : Store Parameters for the BR Item object specified"
    ''' <summary>
    ''' Reads the stored values back into ParameterInfo as "(From &lt;date&gt; To &lt;date&gt;)" or
    ''' "(N = &lt;value&gt;)", as UpdateParameterInfoForInsightReportItems does for Insight items,
    ''' but from the built-in report parameter file and without a domain.
    ''' </summary>
    Private Sub StoreBRParamsForBRItemObject(ByRef objBRItemObject As BuiltinReportItem)
        Dim objReportDate As Date
        Dim intParamValueType As Short
        Dim intParameterType As Short
        Dim strItemID As String
        Dim strParameterName As String
        Dim objParamValue As Object = Nothing

        If Not IsNothing(objBRItemObject) Then
            If objBRItemObject.IsParameterized = True Then
                strItemID = objBRItemObject.ReportID
                intParameterType = objBRItemObject.ReportItemParameterType

                If intParameterType = 1 Then
                    ReportDatabaseUtilities.GetBRItemParamValueFromDB(GetProjectDBName("ARKADBRRpt.ark"), strItemID, "From", intParamValueType, objParamValue)

                    If Not IsNothing(objParamValue) Then
                        objReportDate = ReportDatabaseUtilities.ConvertANSIDateStringToDate(CStr(objParamValue))

                        strParameterName = "From" & Space(1) & CStr(objReportDate)

                        ReportDatabaseUtilities.GetBRItemParamValueFromDB(GetProjectDBName("ARKADBRRpt.ark"), strItemID, "To", intParamValueType, objParamValue)
                        If Not IsNothing(objParamValue) Then
                            objReportDate = ReportDatabaseUtilities.ConvertANSIDateStringToDate(CStr(objParamValue))

                            strParameterName = strParameterName & Space(1) & _
                                "To" & Space(1) & CStr(objReportDate)
                        End If

                        If ReportDatabaseUtilities.ISEmpty(strParameterName) = False Then
                            objBRItemObject.ParameterInfo = "(" & strParameterName & ")"
                        End If
                    End If

                ElseIf intParameterType = 2 Then
                    ReportDatabaseUtilities.GetBRItemParamValueFromDB(GetProjectDBName("ARKADBRRpt.ark"), strItemID, "N", intParamValueType, objParamValue)
                    If Not IsNothing(objParamValue) Then
                        strParameterName = "N = " & objParamValue
                        objBRItemObject.ParameterInfo = "(" & strParameterName & ")"
                    End If

                End If
            End If
        End If
    End Sub
#End Region

#Region "GetDefaultSelectItemList : Get the default select fields for the BR Item specified"
    ''' <summary>
    ''' The columns preselected for each built-in item; each one also appears in its primary
    ''' report's field list. An unknown ID returns Nothing.
    ''' </summary>
    Private ReadOnly Property GetDefaultSelectItemList(ByVal strReportID As Object) As Object
        Get
            Dim objFields() As Object
            Select Case strReportID
                Case "BRorganizationalUnitReportItem1"
                    objFields = New Object(3) {}
                    objFields(0) = "Object Name"
                    objFields(1) = "Fully qualified domain name of object"
                    objFields(2) = "Object class"
                    objFields(3) = "Created"
                    GetDefaultSelectItemList = objFields
                Case "BRorganizationalUnitReportItem2"
                    objFields = New Object(3) {}
                    objFields(0) = "Object Name"
                    objFields(1) = "Fully qualified domain name of object"
                    objFields(2) = "Object class"
                    objFields(3) = "Modified"
                    GetDefaultSelectItemList = objFields
                Case "BRorganizationalUnitReportItem3"
                    objFields = New Object(4) {}
                    objFields(0) = "Object Name"
                    objFields(1) = "Object GUID"
                    objFields(2) = "Created"
                    objFields(3) = "Deleted"
                    objFields(4) = "Last known parent"
                    GetDefaultSelectItemList = objFields
                Case "BRorganizationalUnitReportItem4", "BRorganizationalUnitReportItem5", "BRorganizationalUnitReportItem6", _
                     "BRorganizationalUnitReportItem7", "BRorganizationalUnitReportItem8", "BRorganizationalUnitReportItem9", _
                     "BRorganizationalUnitReportItem10"
                    objFields = New Object(3) {}
                    objFields(0) = "Object Name"
                    objFields(1) = "Fully qualified domain name of object"
                    objFields(2) = "Member Type"
                    objFields(3) = "Member Name"
                    GetDefaultSelectItemList = objFields
            End Select
        End Get
    End Property
#End Region

#Region "GetBuiltinReportSQLQuery : Get sql statements for the Builtin report specified"
    ''' <summary>
    ''' Builds a built-in report's SQL from an item set up by GetBRItemObjectForSelectedBRReport:
    ''' the table is PrimaryReportTableName(0), the fields are the list stored for the item in
    ''' strBRParametersDBName, and date ranges and N come from that database. The result joins the
    ''' SELECT, WHERE and ORDER BY text with single spaces, or is an empty string for an unknown ID.
    ''' </summary>
    Public Function GetBuiltinReportSQLQuery(ByVal strDomain As String, ByVal strHost As String, _
        ByVal strBRParametersDBName As String, ByRef objBRItemObject As Object) As String

        Dim strQuery As String
        Dim strFromClause As String
        Dim strWhereClause As String
        Dim strOULeftJoinQuery As String
        Dim strOrderByClause As String
        Dim strFields As String
        Dim strItemID As String
        Dim strDateCondition As String
        Dim objPrimaryReportID As Object
        Dim objTempID As Object
        Dim objMaxNum As Object = Nothing

        strFromClause = ""
        strWhereClause = ""
        strOULeftJoinQuery = ""
        strOrderByClause = ""
        strQuery = ""
        strFields = ""

        ' Despite its name this holds table names, not report IDs.
        objPrimaryReportID = objBRItemObject.PrimaryReportTableName
        objTempID = objBRItemObject.PrimaryReportID

        strItemID = objBRItemObject.ReportID

        Select Case strItemID
            Case "BRorganizationalUnitReportItem1"
                ' Reads the item's field list from the parameter database named by
                ' strBRParametersDBName rather than from GetAllFields.
                ReportDatabaseUtilities.GetConsolidatedFieldsForBuiltinReport(strItemID, strBRParametersDBName, strFields)

                strFromClause = "SELECT " & strFields & " FROM " _
                                & objPrimaryReportID(0)

                ' The condition comes from the stored From and To values; when it is empty the
                ' WHERE keeps only the domain and host filter.
                strDateCondition = ReportDatabaseUtilities.GetSQLDateRangeConditionforBR(strBRParametersDBName, strItemID, strDomain, "[Created]")

                strWhereClause = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomain) & _
                                        " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHost)

                If Not ReportDatabaseUtilities.ISEmpty(strDateCondition) Then
                    strWhereClause = strWhereClause & _
                        " AND " & "(" & strDateCondition & ")"
                End If

                strOrderByClause = "ORDER BY [Created] DESC"

            Case "BRorganizationalUnitReportItem2"
                ReportDatabaseUtilities.GetConsolidatedFieldsForBuiltinReport(strItemID, strBRParametersDBName, strFields)
                strFromClause = "SELECT " & strFields & " FROM " _
                                & objPrimaryReportID(0)

                strDateCondition = ReportDatabaseUtilities.GetSQLDateRangeConditionforBR(strBRParametersDBName, strItemID, strDomain, "[Modified]")

                strWhereClause = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomain) & _
                                        " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHost)

                If Not ReportDatabaseUtilities.ISEmpty(strDateCondition) Then
                    strWhereClause = strWhereClause & _
                        " AND " & "(" & strDateCondition & ")"
                End If

                strOrderByClause = "ORDER BY [Modified] DESC"

            Case "BRorganizationalUnitReportItem4"
                ReportDatabaseUtilities.GetConsolidatedFieldsForBuiltinReport(strItemID, strBRParametersDBName, strFields)
                strFromClause = "SELECT " & strFields & " FROM " _
                                & objPrimaryReportID(0)

                'OUs that have no members
                strWhereClause = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomain) & _
                                 " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHost) & _
                                 " AND ([Member Name] IS NULL OR [Member Name] ='')"

            Case "BRorganizationalUnitReportItem5"
                Dim strTabName As String
                strTabName = "T1"

                ReportDatabaseUtilities.GetConsolidatedFieldsForBuiltinReport(strItemID, strBRParametersDBName, strFields)

                Dim intParamValueType As Short
                ReportDatabaseUtilities.GetBRItemParamValueFromDB(strBRParametersDBName, strItemID, "N", intParamValueType, objMaxNum)
                If IsNothing(objMaxNum) = True Then
                    objMaxNum = DEFAULT_TOTAL_USERS_IN_OU
                End If
                ' Fields are qualified with the table name for the join with T1; unlike the
                ' Insight detail query, no member count column is added.
                strFields = ReportDatabaseUtilities.GetFieldsWithTableAliasName(strFields, objPrimaryReportID(0))

                ' The comma after the table name begins the join that the subquery in
                ' strWhereClause completes, so the two strings only form valid SQL together.
                strFromClause = "SELECT " & strFields & " FROM " & _
                        objPrimaryReportID(0) & ","

                'OUs that have more than N members
                strWhereClause = " (SELECT [Fully qualified domain name of object], COUNT([Member Name]) AS [Number of members] FROM " & _
                        objPrimaryReportID(0) & _
                            " WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomain) & _
                            " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHost) & _
                            " AND [Member Name] IS NOT NULL " & _
                           " Group By [Fully qualified domain name of object]" & _
                           " HAVING COUNT([Member name]) > " & objMaxNum & ") " & _
                            strTabName & _
                           " WHERE " & objPrimaryReportID(0) & ".[Fully qualified domain name of object]" & " = " & strTabName & ".[Fully qualified domain name of object]" & " AND " & objPrimaryReportID(0) & ".[DomainName] = " & ReportDatabaseUtilities.Quotes(strDomain) & " AND " & objPrimaryReportID(0) & ".[HostName] = " & ReportDatabaseUtilities.Quotes(strHost)

            Case "BRorganizationalUnitReportItem6"
                Dim strTabName As String
                strTabName = "T1"
                ReportDatabaseUtilities.GetConsolidatedFieldsForBuiltinReport(strItemID, strBRParametersDBName, strFields)
                Dim intParamValueType As Short
                ReportDatabaseUtilities.GetBRItemParamValueFromDB(strBRParametersDBName, strItemID, "N", intParamValueType, objMaxNum)
                If IsNothing(objMaxNum) = True Then
                    objMaxNum = DEFAULT_USER_COUNT_FOR_EMPTY_OU
                End If

                strFields = ReportDatabaseUtilities.GetFieldsWithTableAliasName(strFields, objPrimaryReportID(0))

                strFromClause = "SELECT " & strFields & " FROM " & _
                        objPrimaryReportID(0) & ","

                'OUs that have "less than" N members
                strWhereClause = " (SELECT [Fully qualified domain name of object], COUNT([Member Name]) AS [Number of members] FROM " & _
                        objPrimaryReportID(0) & _
                        " WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomain) & _
                        " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHost) & _
                        " AND [Member Name] IS NOT NULL " & _
                       " Group By [Fully qualified domain name of object]" & _
                       " HAVING COUNT([Member name]) < " & objMaxNum & ") " & _
                        strTabName & _
                        " WHERE " & objPrimaryReportID(0) & ".[Fully qualified domain name of object]" & " = " & strTabName & ".[Fully qualified domain name of object]" & " AND " & objPrimaryReportID(0) & ".[DomainName] = " & ReportDatabaseUtilities.Quotes(strDomain) & " AND " & objPrimaryReportID(0) & ".[HostName] = " & ReportDatabaseUtilities.Quotes(strHost)

            ' Lists deleted OUs from the Deleted Objects table within the stored range, newest
            ' deletion first.
            Case "BRorganizationalUnitReportItem3"

                ReportDatabaseUtilities.GetConsolidatedFieldsForBuiltinReport(strItemID, strBRParametersDBName, strFields)
                strFromClause = "SELECT " & strFields & " FROM " _
                                & objPrimaryReportID(0)

                strDateCondition = ReportDatabaseUtilities.GetSQLDateRangeConditionforBR(strBRParametersDBName, strItemID, strDomain, "[Deleted]")

                strWhereClause = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomain) & _
                                        " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHost)

                If Not ReportDatabaseUtilities.ISEmpty(strDateCondition) Then
                    strWhereClause = strWhereClause & _
                        " AND " & "(" & strDateCondition & ")"
                End If

                strOrderByClause = "ORDER BY [Deleted] DESC"
            ' Items 7 to 9 filter on exact [Member Type] text, so they match only rows whose
            ' stored type equals 'organizational unit', 'user' or 'computer'.
            Case "BRorganizationalUnitReportItem7"
                'Show all the OUs that have another OU member in it

                ReportDatabaseUtilities.GetConsolidatedFieldsForBuiltinReport(strItemID, strBRParametersDBName, strFields)
                strFromClause = "SELECT " & strFields & " FROM " _
                                & objPrimaryReportID(0)

                strWhereClause = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomain) & _
                                    " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHost) & _
                                    " AND [Member Type] ='organizational unit'"

            Case "BRorganizationalUnitReportItem8"

                ReportDatabaseUtilities.GetConsolidatedFieldsForBuiltinReport(strItemID, strBRParametersDBName, strFields)
                strFromClause = "SELECT " & strFields & " FROM " _
                                & objPrimaryReportID(0)

                strWhereClause = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomain) & _
                                    " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHost) & _
                                    " AND [Member Type] = 'user'"

            Case "BRorganizationalUnitReportItem9"

                ReportDatabaseUtilities.GetConsolidatedFieldsForBuiltinReport(strItemID, strBRParametersDBName, strFields)
                strFromClause = "SELECT " & strFields & " FROM " _
                                & objPrimaryReportID(0)

                strWhereClause = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomain) & _
                                    " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHost) & _
                                     " AND [Member Type] = 'computer' "

            Case "BRorganizationalUnitReportItem10"

                ReportDatabaseUtilities.GetConsolidatedFieldsForBuiltinReport(strItemID, strBRParametersDBName, strFields)
                strFromClause = "SELECT " & strFields & " FROM " _
                                & objPrimaryReportID(0)

                strWhereClause = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomain) & _
                                     " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHost)
        End Select

        If Not ReportDatabaseUtilities.ISEmpty(strFromClause) Then
            strQuery = strFromClause & Space(1) & strWhereClause & Space(1) & strOULeftJoinQuery & Space(1) & strOrderByClause
        End If
        GetBuiltinReportSQLQuery = strQuery

    End Function
#End Region
#End Region

#Region "OUDetailsFilters Quick report : Empty OUs and OUs with another OU"
    ''' <summary>
    ''' Returns the two quick reports as "name;ID" pairs, in the same format as the other name
    ''' lists.
    ''' </summary>
    Public ReadOnly Property GetQuickReportNames() As String()
        Get
            Dim strBuiltinQueries() As String = Nothing

            strBuiltinQueries = New String(1) {}
            strBuiltinQueries(0) = "Empty OUs" & ";" & "QOUReport001"
            strBuiltinQueries(1) = "OUs that have another OU(s)" & ";" & "QOUReport002"
            GetQuickReportNames = strBuiltinQueries

        End Get
    End Property

#End Region

End Class
