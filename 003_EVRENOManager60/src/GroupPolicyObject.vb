' Defines the Group Policy Object reports: per report ID it supplies columns, SQL, table, tab
' labels and filter classes, and drives collection into a local database. Collect fixes the
' database name and report type on first use, has CheckDB create a missing database, checks stored
' status, optionally clears old rows with RefreshData, then hands host, domain and credentials to
' a sub-layer collector. Query combines Fields, From and OrderBy to read rows back; report type 3
' adds a [Domain Name] column and drops the domain filter. Built-in reports are assembled into a
' BuiltinReportItem by ordered private steps and turned into SQL.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports System.IO
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports MelteRio
Imports EvrenoReporting
Imports EvrenoReporting.ReportDatabaseUtilities
Imports EvrenoReporting.EvrenoConstants
Imports EVRENOManager60.Support

''' <summary>
''' The ProgId attribute lets COM clients create this class by that name. Each instance keeps its
''' own connection settings, database name and report type, but the AppPath setter also writes the
''' global gstrAppPath.
''' </summary>
<System.Runtime.InteropServices.ProgId("GroupPolicyObject_NET.GroupPolicyObject")> Public Class GroupPolicyObject

#Region "Variable and constant declaration"

#Region "BAS Module variable"

    ''' <summary>
    ''' Report IDs. These strings are the keys in every Select Case below and are also used as
    ''' [ReportID] in tblStatus and [ReportName] in tblError, so changing a value strands rows
    ''' stored under the old one. The numbering does not follow tab order: in ReportIdByTabName,
    ''' Comment is 8, Deleted Objects is 6 and SOM Links is 7.
    ''' </summary>
    Private Const strGroupPolicyObjectReport1 As String = "GroupPolicyObjectReport1"
    Private Const strGroupPolicyObjectReport2 As String = "GroupPolicyObjectReport2"
    Private Const strGroupPolicyObjectReport3 As String = "GroupPolicyObjectReport3"
    Private Const strGroupPolicyObjectReport4 As String = "GroupPolicyObjectReport4"
    Private Const strGroupPolicyObjectReport5 As String = "GroupPolicyObjectReport5"
    Private Const strGroupPolicyObjectReport6 As String = "GroupPolicyObjectReport6"
    Private Const strGroupPolicyObjectReport7 As String = "GroupPolicyObjectReport7"
    Private Const strGroupPolicyObjectReport8 As String = "GroupPolicyObjectReport8"

#End Region

#Region "Class level variable declaration"

    ''' <summary>
    ''' Used as the source name in every WriteToLog call, as the single enumeration filter class for
    ''' most reports, and as the class key passed to GetReportDatabaseName.
    ''' </summary>
    Private Const CLASS_NAME As String = "GroupPolicyObject"

    ''' <summary>
    ''' Extra filter classes requested only by GroupPolicyObjectReport7. RefreshData matches these
    ''' exact strings against [ClassName] when it clears tblADEnum, so their spelling must stay the
    ''' same as the stored class names.
    ''' </summary>
    Private Const FILTER_ORGANIZTIONAL_UNIT As String = "organizationalUnit"
    Private Const FILTER_SITE As String = "Site"

    'built-in report constants
    Private Const BUILTIN_REPORT_FILTER_CLASS As String = "GroupPolicyObject"
    Private Const BUILTIN_REPORT_CLASS_FILTER_DISPLAY_NAME As String = "Group Policy Object"

    Private Const DEFAULT_DB_NAME As String = "EVRENOGpos.ark"

    'Declare all variables for this class
    Private m_strAppPath As String
    ''' <summary>
    ''' The credentials are write-only here and are read back only when Collect copies them onto the
    ''' sub-layer object.
    ''' </summary>
    Private m_strConnectAsUser As String
    ''' <summary>
    ''' Domain and host shape every WHERE clause: From, RefreshData and the tblStatus and tblError
    ''' deletes filter on them, and GetReportStatus is looked up with them.
    ''' </summary>
    Private m_strDomainName As String
    Private m_strConnectAsPassword As String
    Private m_strHostName As String
    ''' <summary>
    ''' Database file name relative to AppPath. It is empty after construction; Collect fills it
    ''' from its strDatabaseName on the first call, GetDbName fills it from GetReportDatabaseName,
    ''' and whichever runs first wins because both write only when it is empty.
    ''' </summary>
    Private m_strconfigDBName As String
    ''' <summary>
    ''' Starts as ReportTypeUnknown. Collect replaces it with the first iReportType it sees, and
    ''' GetDbName passes it to GetReportDatabaseName.
    ''' </summary>
    Private m_enumReportType As Common.ReportTypeEnum
    Private m_blnIsParameterizedReport As Boolean
    ''' <summary>
    ''' Handed to the sub-layer as its TargetHostName; no query built in this class reads it.
    ''' </summary>
    Private m_strTargetHostName As String
    ''' <summary>
    ''' Only passed on to ADObjectInfoBase when default built-in parameters are stored.
    ''' </summary>
    Private m_strAppInstallFolderPath As String
#End Region

#End Region

#Region "Auto Properties"
    Public Property AppInstallFolderPath() As String
        Get
            Return Me.m_strAppInstallFolderPath
        End Get
        Set(value As String)
            Me.m_strAppInstallFolderPath = value
        End Set
    End Property
    Public Property TargetHostName() As String
        Get
            Return Me.m_strTargetHostName
        End Get
        Set(value As String)
            Me.m_strTargetHostName = value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Default property, so indexing an instance with a report ID returns this array. Reports 1 to
    ''' 5 and 8 enumerate only the GPO class; report 7 also enumerates OUs and sites, giving three
    ''' classes; report 6 and unknown IDs match no case and hand Nothing to CopyArray. Collect
    ''' passes the result to the sub-layer's CollectData and to RefreshData, which clears one
    ''' tblADEnum slice per class.
    ''' </summary>
    Default Public ReadOnly Property GetFilterClassName(ByVal strReportID As String) As String()
        Get
            Dim arrFilterClassName() As String = Nothing

            Select Case strReportID
                Case strGroupPolicyObjectReport1, strGroupPolicyObjectReport2, _
                    strGroupPolicyObjectReport3, strGroupPolicyObjectReport4, _
                    strGroupPolicyObjectReport5, strGroupPolicyObjectReport8
                    ReDim arrFilterClassName(0)
                    arrFilterClassName(0) = CLASS_NAME
                Case strGroupPolicyObjectReport7
                    ReDim arrFilterClassName(2)
                    arrFilterClassName(0) = CLASS_NAME
                    arrFilterClassName(1) = FILTER_ORGANIZTIONAL_UNIT
                    arrFilterClassName(2) = FILTER_SITE
            End Select

            GetFilterClassName = CType(CopyArray(arrFilterClassName), String())
        End Get
    End Property

#Region "Redirect Properties to DB Object Properties"

    ''' <summary>
    ''' AppPath is the folder under which GetAppPath places every database and the error log, so it
    ''' must be set before Collect, CheckDB or any built-in report step runs.
    ''' </summary>
    Public Property AppPath() As String
        Get
            AppPath = m_strAppPath
        End Get
        Set(ByVal value As String)
            m_strAppPath = value
            ' Also sets the global gstrAppPath, so code reading that global sees the path assigned
            ' last by any instance.
            gstrAppPath = value
        End Set
    End Property

    Public WriteOnly Property HostName() As String
        Set(ByVal value As String)
            m_strHostName = value
        End Set
    End Property

    Public WriteOnly Property ConnectAsPassword() As String
        Set(ByVal value As String)
            m_strConnectAsPassword = value
        End Set
    End Property

    Public WriteOnly Property DomainName() As String
        Set(ByVal value As String)
            m_strDomainName = value
        End Set
    End Property

    Public WriteOnly Property ConnectAsUser() As String
        Set(ByVal value As String)
            m_strConnectAsUser = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Only ListOption 0 and 3 (eight tabs, including SOM Links and Deleted Objects) and 2 (six
    ''' tabs, without those two) fill the array. The order here is the display order and is
    ''' independent of the report numbering in the ID constants.
    ''' </summary>
    Public ReadOnly Property GetTabNames(Optional ByVal ListOption As Short = 0) As String()
        Get
            Dim i As Short
            Dim strTabs() As String = Nothing

            Select Case ListOption
                Case 0, 3
                    ReDim strTabs(7)
                    strTabs(0) = "General"
                    strTabs(1) = "Links"
                    strTabs(2) = "SOM Links"
                    strTabs(3) = "Security Filtering"
                    strTabs(4) = "Security"
                    strTabs(5) = "Auditing"
                    strTabs(6) = "Comment"
                    strTabs(7) = "Deleted Objects"
                Case 2
                    ReDim strTabs(5)
                    strTabs(0) = "General"
                    strTabs(1) = "Links"
                    strTabs(2) = "Security Filtering"
                    strTabs(3) = "Security"
                    strTabs(4) = "Auditing"
                    strTabs(5) = "Comment"
            End Select

            ' Appending the tab name to "FieldName" column
            For i = 0 To UBound(strTabs)
                Dim strTabField As String
                ' Each entry becomes "Tab;ReportID", e.g. "Comment;GroupPolicyObjectReport8". A
                ' label ReportIdByTabName does not know gives "Label;" with an empty ID.
                strTabField = ReportIdByTabName(Trim(strTabs(i)))
                strTabs(i) = strTabs(i) & ";" & strTabField
            Next

            GetTabNames = CType(CopyArray(strTabs), String())
        End Get
    End Property

    ''' <summary>
    ''' Ignores strReportID: the permissions filter for every report is the single GroupPolicyObject
    ''' class, the same text as CLASS_NAME.
    ''' </summary>
    Public ReadOnly Property GetPermissionsReportFilterClassName(ByVal strReportID As String) As String()
        Get
            Dim arrFilterClassName(0) As String

            arrFilterClassName(0) = "GroupPolicyObject"

            GetPermissionsReportFilterClassName = CType(CopyArray(arrFilterClassName), String())
        End Get
    End Property

    ''' <summary>
    ''' Returns the column names from GetAttributes as an Object array. For report type 3 it builds
    ''' a copy one slot longer with Domain Name at index 0 and every original column shifted up by
    ''' one; other types get GetAttributes' array itself. An unknown report ID gives Nothing in both
    ''' cases, which Fields turns into an empty string.
    ''' </summary>
    Public ReadOnly Property GetAllFields(ByVal strReportID As String, Optional ByVal iReportType As Short = -1) As Object
        Get
            Dim strFields As Object
            Dim newFields As Object = Nothing
            Dim iTotalElements As Short

            strFields = GetAttributes(strReportID)

            If iReportType <> 3 Then
                newFields = strFields
            Else
                If Not IsNothing(strFields) Then
                    ReDim newFields(UBound(strFields) + 1)
                    ' Mid from position 2 for Len - 2 = 13 - 2 = 11 characters yields "Domain
                    ' Name" without brackets, because Fields adds the brackets itself.
                    newFields(0) = Mid("[Domain Name]", 2, Len("[Domain Name]") - 2)
                    For iTotalElements = 0 To UBound(strFields)
                        newFields(iTotalElements + 1) = strFields(iTotalElements)
                    Next
                End If
            End If
            GetAllFields = newFields
        End Get
    End Property

    ''' <summary>
    ''' Wraps each column from GetAllFields in brackets and joins them with commas, with no trailing
    ''' comma. Example: report 8 with type -1 gives "[Object Name],[Unique ID],[Fully qualified
    ''' domain name of object],[Domain],[Comment]"; type 3 puts "[Domain Name]," in front of that.
    ''' Unknown IDs give an empty string, which makes Query return empty.
    ''' </summary>
    Public ReadOnly Property Fields(ByVal strReportID As String, Optional ByVal iReportType As Short = -1) As String
        Get
            Dim iIndex As Short
            Dim iTotalElements As Short
            Dim strReportFields As String = ""
            Dim newFields As Object

            newFields = GetAllFields(strReportID, iReportType)

            If Not IsNothing(newFields) Then
                iTotalElements = CShort(UBound(newFields))
                For iIndex = 0 To iTotalElements
                    strReportFields = strReportFields & "[" & newFields(iIndex) & "]"

                    'Put comma after every field name except the last one
                    If iIndex < UBound(newFields) Then
                        strReportFields = strReportFields & ","
                    End If
                Next
            End If
            Fields = strReportFields
        End Get
    End Property

    ''' <summary>
    ''' Picks the report's table and always filters on [HostName]; the [DomainName] condition is
    ''' added for every type except 3, so type 3 reads the rows of all domains collected under this
    ''' host. Example: report 2 with type -1 gives " From tblGPOLinks where [HostName] = " &amp;
    ''' Quotes(host) &amp; " AND [DomainName] = " &amp; Quotes(domain). The leading space lets Query
    ''' append it straight after the field list, and an unknown ID stays empty with no domain
    ''' condition.
    ''' </summary>
    Public ReadOnly Property From(ByVal strReportID As String, Optional ByVal iReportType As Short = -1) As String
        Get
            Dim strReportFrom As String = ""
            Select Case strReportID
                Case strGroupPolicyObjectReport1
                    strReportFrom = " From tblGPOGeneral where [HostName] = " & Quotes(m_strHostName)
                Case strGroupPolicyObjectReport2
                    strReportFrom = " From tblGPOLinks where [HostName] = " & Quotes(m_strHostName)
                Case strGroupPolicyObjectReport3
                    strReportFrom = " From tblGPOSecurityFiltering where [HostName] = " & Quotes(m_strHostName)
                Case strGroupPolicyObjectReport4
                    strReportFrom = " From tblGPOSecurity where [HostName] = " & Quotes(m_strHostName)
                Case strGroupPolicyObjectReport5
                    strReportFrom = " From tblGPOAuditing where [HostName] = " & Quotes(m_strHostName)
                Case strGroupPolicyObjectReport6
                    strReportFrom = " From tblGPODeletedObjects where [HostName] = " & Quotes(m_strHostName)
                Case strGroupPolicyObjectReport7
                    strReportFrom = " From tblGPOSomLinks where [HostName] = " & Quotes(m_strHostName)
                Case strGroupPolicyObjectReport8
                    strReportFrom = " From tblGPOComment where [HostName] = " & Quotes(m_strHostName)
            End Select

            If Not ISEmpty(strReportFrom) Then
                If iReportType <> 3 Then
                    strReportFrom = strReportFrom & " AND [DomainName] = " & Quotes(m_strDomainName)
                End If
            End If
            From = strReportFrom
        End Get
    End Property

#Region "OrderBy"
    ''' <summary>
    ''' Only reports 7, 4 and 5 are sorted; every other report returns an empty string even for type
    ''' 3. Type 3 prefixes [Domain Name] so rows sort by domain first. Example: report 7 with type 3
    ''' gives " ORDER BY [Domain Name], [Container Type], [Object Name], [Link Order]". [Container
    ''' Type] exists only in tblGPOSomLinks and is not among the selected columns.
    ''' </summary>
    Public ReadOnly Property OrderBy(ByVal strReportID As String, Optional ByVal iReportType As Short = -1) As String
        Get
            Dim strReportOrderBy As String = ""
            OrderBy = String.Empty
            Dim strSubQuery As String = String.Empty
            If iReportType = 3 Then
                strReportOrderBy = "[Domain Name], "
            End If
            Select Case strReportID
                Case strGroupPolicyObjectReport7
                    strSubQuery = "[Container Type], [Object Name], [Link Order]"
                Case strGroupPolicyObjectReport4, strGroupPolicyObjectReport5
                    strSubQuery = "[OBJECT NAME], [NAME]"
            End Select

            If Not ISEmpty(strSubQuery) Then
                OrderBy = " ORDER BY " & strReportOrderBy & strSubQuery
            End If

        End Get
    End Property
#End Region
    ''' <summary>
    ''' Composes Fields, From and OrderBy for the same ID and type. It returns an empty string
    ''' unless both the field list and the FROM clause are non-empty, so an unknown ID yields ""
    ''' rather than a partial statement. Example: report 4 with type -1 gives "Select [Object
    ''' Name],...,[Apply To] From tblGPOSecurity where [HostName] = ... AND [DomainName] = ... ORDER
    ''' BY [OBJECT NAME], [NAME]".
    ''' </summary>
    Public ReadOnly Property Query(ByVal strReportID As String, Optional ByVal iReportType As Short = -1) As String
        Get
            Dim strQueryFrom As String
            Dim strQueryFields As String
            Dim strOrderBy As String
            Dim strDynamicQuery As String

            Query = String.Empty
            strQueryFields = Fields(strReportID, iReportType)
            strQueryFrom = From(strReportID, iReportType)
            strOrderBy = OrderBy(strReportID, iReportType)

            If Not ISEmpty(strQueryFields) And Not ISEmpty(strQueryFrom) Then
                strDynamicQuery = "Select " & strQueryFields & strQueryFrom & strOrderBy
                Query = strDynamicQuery
            End If
        End Get
    End Property

    ''' <summary>
    ''' Same SELECT and FROM as Query but without ORDER BY and without the emptiness check, so an
    ''' unknown ID returns just "Select ".
    ''' </summary>
    Public ReadOnly Property DefaultQuery(ByVal strReportID As String, Optional ByVal iReportType As Short = -1) As String
        Get
            Dim strDefaultQuery As String

            strDefaultQuery = String.Empty
            strDefaultQuery = "Select " & Fields(strReportID, iReportType) & From(strReportID, iReportType)
            DefaultQuery = strDefaultQuery
        End Get
    End Property


    ''' <summary>
    ''' Each report reads and writes exactly one table, returned as a one-element array; an unknown
    ''' ID leaves element 0 as Nothing. RefreshData loops over the array, Collect passes element 0
    ''' to the sub-layer, and GetTableNameForBRItem takes element 0 for built-in items. These names
    ''' must match the CREATE TABLE statements in CheckDB.
    ''' </summary>
    Public ReadOnly Property GetTableName(ByVal strReportID As String) As String()
        Get
            Dim strTable(0) As String

            Select Case strReportID
                Case strGroupPolicyObjectReport1
                    strTable(0) = "tblGPOGeneral"
                Case strGroupPolicyObjectReport2
                    strTable(0) = "tblGPOLinks"
                Case strGroupPolicyObjectReport3
                    strTable(0) = "tblGPOSecurityFiltering"
                Case strGroupPolicyObjectReport4
                    strTable(0) = "tblGPOSecurity"
                Case strGroupPolicyObjectReport5
                    strTable(0) = "tblGPOAuditing"
                Case strGroupPolicyObjectReport6
                    strTable(0) = "tblGPODeletedObjects"
                Case strGroupPolicyObjectReport7
                    strTable(0) = "tblGPOSomLinks"
                Case strGroupPolicyObjectReport8
                    strTable(0) = "tblGPOComment"
            End Select
            GetTableName = CType(CopyArray(strTable), String())
        End Get
    End Property

    ''' <summary>
    ''' Private wrapper over m_enumReportType; the constructor sets it to ReportTypeUnknown so
    ''' Collect can tell whether a type has been recorded yet.
    ''' </summary>
    Private Property gReportType() As Common.ReportTypeEnum
        Get
            gReportType = m_enumReportType
        End Get
        Set(ByVal Value As Common.ReportTypeEnum)
            m_enumReportType = Value
        End Set
    End Property

    Private Property gIsParamterizedReport() As Boolean
        Get
            gIsParamterizedReport = m_blnIsParameterizedReport
        End Get
        Set(ByVal value As Boolean)
            m_blnIsParameterizedReport = value
        End Set
    End Property

    ''' <summary>
    ''' Clears stored data for one report so it can be collected again; the ByRef arguments are only
    ''' read. Rows go from the report's table for the target host, and for the target domain too
    ''' unless iReportType is 3, when every domain of that host is cleared. The tblStatus row is
    ''' always matched on domain, host and report ID. Returns True only when both the report ID and
    ''' database name are non-empty and every delete ran; empty input returns False untouched, and
    ''' an error is logged and returns False.
    ''' </summary>
    Public Function RefreshData(ByRef strReportID As String, ByRef iReportType As Short, _
        ByRef strDatabaseName As String, ByRef strTargetDomain As String, _
        ByRef strTargetHost As String, ByRef varFilterClassName As Object) As Boolean
        On Error GoTo RefreshData_Err
        Dim iIndex As Short
        Dim strTable() As String = Nothing
        Dim strFilter As String


        If Not ISEmpty(strReportID) And Not ISEmpty(strDatabaseName) Then
            strTable = GetTableName(strReportID)
            ' Example: host H, domain D and type -1 give "[HostName] = " & Quotes(H) & " AND
            ' [DomainName] = " & Quotes(D), and the same filter is applied to every table
            ' GetTableName returned.
            strFilter = "[HostName] = " & Quotes(strTargetHost)
            If iReportType <> 3 Then
                strFilter = strFilter & " AND [DomainName] = " & Quotes(strTargetDomain)
            End If

            For iIndex = 0 To UBound(strTable)
                Zap(strTable(iIndex), strDatabaseName, strFilter)
            Next iIndex

            'Delete from status table
            Zap("tblStatus", strDatabaseName, "[DomainName]=" & Quotes(strTargetDomain) _
                    & " And [HostName]=" & Quotes(strTargetHost) _
                    & " And [ReportID]=" & Quotes(strReportID))

            ' The enumeration cache in EVRENOEnum.ark is cleared per filter class for the host
            ' only, not per domain. For GroupPolicyObjectReport7 that covers GPOs, OUs and sites.
            If Not IsNothing(varFilterClassName) Then
                ' varFilterClassName arrives as Object, so UBound and indexing are late-bound; it
                ' has to be a zero-based array such as the one GetFilterClassName returns.
                For iIndex = 0 To UBound(varFilterClassName)
                    Zap("tblADEnum", GetAppPath("EVRENOEnum.ark"), "[HostName] =" & Quotes(strTargetHost) & _
                                                            " and [ClassName] = " & Quotes(varFilterClassName(iIndex)))
                Next iIndex
            End If
            ' Set only after every delete has run; an error in any of them jumps to the handler
            ' first and leaves the result False.
            RefreshData = True

        End If

' Reached both on success and through Resume from the handler, so the table array is released on
' every path that gets this far.
RefreshData_Exit:

        If Not IsNothing(strTable) Then
            Erase strTable
        End If
        Exit Function

' The result is False here even when some tables were already cleared before the error occurred.
RefreshData_Err:
        WriteToLog(Err.Number, Err.Description, CLASS_NAME, "RefreshData")
        RefreshData = False
        Resume RefreshData_Exit
    End Function

    ''' <summary>
    ''' Column lists per report. Their order is the SELECT order built by Fields, and each name must
    ''' exist as a column in the matching CheckDB table. Reports 4 and 5 share one list because
    ''' tblGPOSecurity and tblGPOAuditing have the same layout. Report 6 identifies objects by
    ''' Object GUID instead of Unique ID, and report 7 has no Unique ID column at all. Unknown IDs
    ''' return Nothing.
    ''' </summary>
    Private ReadOnly Property GetAttributes(ByVal strReportID As String) As Object

        Get
            GetAttributes = Nothing

            Select Case strReportID
                Case strGroupPolicyObjectReport1

                    Dim arrFields(10) As Object

                    arrFields(0) = "Object Name"
                    arrFields(1) = "Unique ID"
                    arrFields(2) = "Fully qualified domain name of object"
                    arrFields(3) = "Domain"
                    arrFields(4) = "User configuration enabled"
                    arrFields(5) = "Computer configuration enabled"
                    arrFields(6) = "Created"
                    arrFields(7) = "Modified"
                    arrFields(8) = "WMI Filter"
                    arrFields(9) = "User configuration version"
                    arrFields(10) = "Computer configuration version"

                    GetAttributes = arrFields

                Case strGroupPolicyObjectReport2

                    Dim arrFields(8) As Object

                    arrFields(0) = "Object Name"
                    arrFields(1) = "Unique ID"
                    arrFields(2) = "Fully qualified domain name of object"
                    arrFields(3) = "Linked Object"
                    arrFields(4) = "Linked Object Type"
                    arrFields(5) = "Block Policy Inheritance"
                    arrFields(6) = "Enforced"
                    arrFields(7) = "Link Enabled"
                    arrFields(8) = "Linked Object FQDN"

                    GetAttributes = arrFields

                Case strGroupPolicyObjectReport3

                    Dim arrFields(6) As Object

                    arrFields(0) = "Object Name"
                    arrFields(1) = "Unique ID"
                    arrFields(2) = "Fully qualified domain name of object"
                    arrFields(3) = "Account Name"
                    arrFields(4) = "Account Type"
                    arrFields(5) = "Account SID"
                    arrFields(6) = "Account FQDN"

                    GetAttributes = arrFields

                Case strGroupPolicyObjectReport4

                    Dim arrFields(8) As Object

                    arrFields(0) = "Object Name"
                    arrFields(1) = "Unique ID"
                    arrFields(2) = "Fully qualified domain name of object"
                    arrFields(3) = "Owner"
                    arrFields(4) = "Name"
                    arrFields(5) = "Type"
                    arrFields(6) = "Permissions"
                    arrFields(7) = "Inherited"
                    arrFields(8) = "Apply To"

                    GetAttributes = arrFields

                Case strGroupPolicyObjectReport5

                    Dim arrFields(8) As Object

                    arrFields(0) = "Object Name"
                    arrFields(1) = "Unique ID"
                    arrFields(2) = "Fully qualified domain name of object"
                    arrFields(3) = "Owner"
                    arrFields(4) = "Name"
                    arrFields(5) = "Type"
                    arrFields(6) = "Permissions"
                    arrFields(7) = "Inherited"
                    arrFields(8) = "Apply To"

                    GetAttributes = arrFields

                Case strGroupPolicyObjectReport8

                    Dim arrFields(4) As Object

                    arrFields(0) = "Object Name"
                    arrFields(1) = "Unique ID"
                    arrFields(2) = "Fully qualified domain name of object"
                    arrFields(3) = "Domain"
                    arrFields(4) = "Comment"

                    GetAttributes = arrFields

                Case strGroupPolicyObjectReport6

                    Dim arrFields(4) As Object

                    arrFields(0) = "Object Name"
                    arrFields(1) = "Object GUID"
                    arrFields(2) = "Created"
                    arrFields(3) = "Deleted"
                    arrFields(4) = "Last known parent"

                    GetAttributes = arrFields

                Case strGroupPolicyObjectReport7

                    Dim arrFields(10) As Object

                    arrFields(0) = "Object Name"
                    arrFields(1) = "Fully qualified domain name of object"
                    arrFields(2) = "Object Type"
                    arrFields(3) = "Block Policy Inheritance"
                    arrFields(4) = "Linked GPO"
                    arrFields(5) = "Linked GPO FQDN"
                    arrFields(6) = "Linked GPO ID"
                    arrFields(7) = "Linked GPO Domain"
                    arrFields(8) = "Link Order"
                    arrFields(9) = "Enforced"
                    arrFields(10) = "Link Enabled"

                    GetAttributes = arrFields

            End Select

        End Get

    End Property

    ''' <summary>
    ''' Maps a trimmed tab label to its report ID and returns an empty string for any other label.
    ''' GetTabNames uses it for the tab list and GetBREditPrimaryReportName for the primary report
    ''' of a built-in item, so both depend on these exact labels.
    ''' </summary>
    Private Function ReportIdByTabName(ByVal strTabName As String) As String

        ReportIdByTabName = String.Empty
        Select Case Trim(strTabName)
            Case "General"
                ReportIdByTabName = strGroupPolicyObjectReport1
            Case "Links"
                ReportIdByTabName = strGroupPolicyObjectReport2
            Case "Security Filtering"
                ReportIdByTabName = strGroupPolicyObjectReport3
            Case "Security"
                ReportIdByTabName = strGroupPolicyObjectReport4
            Case "Auditing"
                ReportIdByTabName = strGroupPolicyObjectReport5
            Case "Comment"
                ReportIdByTabName = strGroupPolicyObjectReport8
            Case "Deleted Objects"
                ReportIdByTabName = strGroupPolicyObjectReport6
            Case "SOM Links"
                ReportIdByTabName = strGroupPolicyObjectReport7
        End Select

    End Function

    ''' <summary>
    ''' Builds the status display name for a report ID; an unrecognised ID falls through to the raw
    ''' ID after the prefix, so "X" gives "Group Policy Objects-X". GetBRItemPrimaryReportFullName
    ''' uses it to name the primary report of a built-in item.
    ''' </summary>
    Private Function GetReportStatusUserFriendlyName(ByRef strReportID As String) As String

        Select Case strReportID

            Case strGroupPolicyObjectReport1
                GetReportStatusUserFriendlyName = "Group Policy Objects-General"

            Case strGroupPolicyObjectReport2
                GetReportStatusUserFriendlyName = "Group Policy Objects-Links"

            Case strGroupPolicyObjectReport3
                GetReportStatusUserFriendlyName = "Group Policy Objects-Security Filtering"

            Case strGroupPolicyObjectReport4
                GetReportStatusUserFriendlyName = "Group Policy Objects-Security"

            Case strGroupPolicyObjectReport5
                GetReportStatusUserFriendlyName = "Group Policy Objects-Auditing"

            Case strGroupPolicyObjectReport8
                GetReportStatusUserFriendlyName = "Group Policy Objects-Comment"

            Case strGroupPolicyObjectReport6
                GetReportStatusUserFriendlyName = "Group Policy Objects-Deleted Objects"

            Case strGroupPolicyObjectReport7
                GetReportStatusUserFriendlyName = "Group Policy Objects-SOM Links"

            Case Else
                GetReportStatusUserFriendlyName = "Group Policy Objects-" & strReportID
        End Select

    End Function

    ''' <summary>
    ''' Runs one collection for strReportID and returns True only when the sub-layer was invoked and
    ''' no error reached the handler; every early exit returns False. The ByRef strCollectionStatus
    ''' carries the status read before collection, or the status after it when collection ran. A
    ''' zero lngWndHandle means no window, so nothing is prompted. Host, domain, credentials and
    ''' AppPath must be set beforehand because they go straight into paths, filters and the
    ''' sub-layer.
    ''' </summary>
    Public Function Collect(ByRef strCollectionStatus As String, _
                ByVal strReportID As String, ByVal iReportType As Short, ByVal strDatabaseName As String, _
                ByVal lngWndHandle As Integer, ByVal blnRefreshData As Boolean, ByVal IsScheduleMode As Boolean) As Boolean

        '--------------------------------------------------------------
        ' Procedure   : Collect
        ' Description : Collects Group Policy Object information.
        '--------------------------------------------------------------
        On Error GoTo Collect_Err

        ' Only the first call's database name is kept. Later calls still check, refresh and
        ' collect into their own strDatabaseName, because those steps use the argument directly;
        ' m_strconfigDBName only feeds GetDbName.
        If ISEmpty(m_strconfigDBName) Then
            SetDBName(strDatabaseName)
        End If

        ' The report type is captured once the same way; later calls still use their own
        ' iReportType for the refresh filter and CollectData.
        If m_enumReportType = Common.ReportTypeEnum.ReportTypeUnknown Then
            gReportType = CType(iReportType, Common.ReportTypeEnum)
        End If

        ' Creates the database file and its tables when the file is missing. On failure the
        ' function leaves before Collect is assigned, so it returns False and skips the cleanup
        ' label.
        If Me.CheckDB(GetAppPath(strDatabaseName)) = False Then
            Exit Function
        End If

        Dim booErrCode As Boolean
        Dim booRetStatus As Boolean = False
        booErrCode = False
        Collect = False
        Dim iStatus As DialogResult
        Dim objSubLayerGPO As MelteRio.GroupPolicyObject

        ' Both arrays are computed before the status check so RefreshData and CollectData receive
        ' the same filter classes and table.
        Dim filters() As String = GetFilterClassName(strReportID)
        Dim Tables() As String = GetTableName(strReportID)

        ' The status is looked up by report, database, domain and host; the branches below compare
        ' it with the literal strings "Canceled", "Done" and "Error".
        strCollectionStatus = GetReportStatus(strReportID, GetAppPath(strDatabaseName), m_strDomainName, m_strHostName)

        'if refresh data, delete error information of report object
        If blnRefreshData = False Then
            ' A canceled earlier run blocks a collection that was not asked to refresh: with a
            ' window the user chooses between refreshing and stopping; without one (lngWndHandle =
            ' 0) the call returns False so an unattended run never shows a prompt.
            If strCollectionStatus = "Canceled" Then
                If lngWndHandle <> 0 Then
                    ' MessageBox.Show blocks until the user answers; lngWndHandle is only tested
                    ' against zero here and is not used as the owner window.
                    iStatus = MessageBox.Show("The previous data collection was canceled." & vbCrLf & "Do you want to refresh data?", "EVRENO", MessageBoxButtons.YesNo, MessageBoxIcon.Question)

                    If iStatus = DialogResult.No Then
                        Exit Function
                    Else
                        ' From here on this is treated like a refresh, so the old partial rows are
                        ' deleted before collecting again.
                        booRetStatus = True
                    End If
                Else
                    Exit Function
                End If
            End If
        End If
        ' A refresh wipes the report's rows, its status row and the enumeration cache entries for
        ' its filter classes before the sub-layer runs.
        If blnRefreshData = True Or booRetStatus = True Then
            ' Clear the Tables of the appropriate report id from the database before
            ' we collect the data and display in the listview
            RefreshData(strReportID, iReportType, GetAppPath(strDatabaseName), m_strDomainName, m_strHostName, filters)
        Else
            ' Without a refresh, a report already marked Done or Error is left as it is; any other
            ' status goes on to collect.
            If strCollectionStatus = "Done" Then
                Exit Function
            ElseIf strCollectionStatus = "Error" Then
                Exit Function
            End If
        End If

        ' Decision example: no refresh and status "Done" already exited above; status "Canceled"
        ' with the user answering Yes gets here because the status read earlier is still
        ' "Canceled"; blnRefreshData True always gets here.
        If strCollectionStatus <> "Done" Or blnRefreshData = True Then
            ' Old error rows for this report are removed whether they were logged under the host,
            ' the local computer name or the domain, so tblError only holds errors from the run
            ' about to start.
            Zap("tblError", GetAppPath(strDatabaseName), "([Src]=" & Quotes(m_strHostName) _
                    & " or [Src] = " & Quotes(Environ("COMPUTERNAME")) & " or [Src] = " & Quotes(m_strDomainName) _
                    & ") and [ReportName] =" & Quotes(strReportID))

            ' A new sub-layer object per collection, configured from this instance's fields; its
            ' error log path is resolved under AppPath like the databases.
            objSubLayerGPO = New MelteRio.GroupPolicyObject
            objSubLayerGPO.ErrorLogFile = GetAppPath("EVRENOErrorLog.Log")
            objSubLayerGPO.HostName = m_strHostName
            objSubLayerGPO.TargetHostName = Me.m_strTargetHostName
            objSubLayerGPO.DomainName = m_strDomainName
            objSubLayerGPO.ConnectAsUser = m_strConnectAsUser
            objSubLayerGPO.ConnectAsPassword = m_strConnectAsPassword
            objSubLayerGPO.AppPath = m_strAppPath

            ' The sub-layer receives the filter classes, both database paths, the single table
            ' name from GetTableName, the window handle and the refresh and schedule flags, and
            ' does the actual collection.
            objSubLayerGPO.CollectData(strReportID, iReportType, filters, GetAppPath("EVRENOEnum.ark"), GetAppPath(strDatabaseName), Tables(0), lngWndHandle, blnRefreshData, IsScheduleMode)

            ' Read again so the ByRef strCollectionStatus shows the state after this run rather
            ' than before it.
            strCollectionStatus = GetReportStatus(strReportID, GetAppPath(strDatabaseName), m_strDomainName, m_strHostName)
            booErrCode = True
        End If

' Reached after collection or through Resume from the handler; the early Exit Function paths never
' come here.
Collect_Exit:

        Collect = booErrCode
        ' Drops the local reference to the sub-layer object; Tables is erased on every path
        ' through this label.
        objSubLayerGPO = Nothing
        If Not IsNothing(Tables) Then
            Erase Tables
        End If

        If strReportID = strGroupPolicyObjectReport7 Then
            If Not IsNothing(filters) Then
                Erase filters
            End If
        End If
        Exit Function

' Any runtime error is logged under this class and method and makes the result False, even when
' the sub-layer had already been called.
Collect_Err:
        WriteToLog(Err.Number, Err.Description, CLASS_NAME, "Collect")
        booErrCode = False
        Resume Collect_Exit

    End Function

    ''' <summary>
    ''' Returns True at once when a file exists at that path with normal, read-only, hidden or
    ''' system attributes; an existing file is not inspected for tables. Otherwise it creates the
    ''' file, then the eight report tables and the default tables on one connection. If a step fails
    ''' after the file was created, the partial file is deleted so the next call does not take it
    ''' for a complete database.
    ''' </summary>
    Public Function CheckDB(ByVal strDBName As String) As Boolean
        On Error GoTo CheckDB_Err
        Dim StatusOfCheckTable As Boolean
        Dim cnn As Object = Nothing

        CheckDB = True

        ' Dir returns an empty string when nothing matches, so a non-zero length means the file is
        ' present.
        If Len(Trim(Dir(strDBName, FileAttribute.Normal Or FileAttribute.ReadOnly Or FileAttribute.Hidden _
                                       Or FileAttribute.System))) <> 0 Then
            Exit Function
        End If

        StatusOfCheckTable = False
        ' From here the result is False until every CREATE TABLE statement has run.
        CheckDB = False

        If CreateMDB(strDBName) = False Then
            Exit Function
        End If

        If OpenConnection(cnn, strDBName) Then

            ' Every table starts with [DomainName], [Domain Name], [HostName] and
            ' [TargetHostName]: From and RefreshData filter on [HostName] and [DomainName], and
            ' report type 3 selects [Domain Name] as its first column. The remaining columns must
            ' carry the names GetAttributes lists for the report. The configuration flags are
            ' Text(6) fields, and the built-in queries match them against 'True' and 'False'.
            cnn.execute("Create table [tblGPOGeneral] (" & _
                     "[DomainName] Text(25), [Domain Name] Text(25), [HostName] Text(255), [TargetHostName] Text(255), " & _
                     "[Object Name] Text(255), [Unique ID] Text(255), " & _
                     "[Fully qualified domain name of object] Text(255), " & _
                     "[Domain] Text(255), [User configuration enabled] Text(6), " & _
                     "[Computer configuration enabled] Text(6), [Created] Date, " & _
                     "[Modified] Date, [WMI Filter] Text(255), " & _
                     "[User configuration version] Text(100), [Computer configuration version] Text(100))", , ExecuteOptions.adExecuteNoRecords)

            ' The link flags are Text(6) fields that the built-in queries compare with 'Yes', and
            ' [Linked Object Type] is compared with 'Organizational Unit', 'Domain' or 'Site', so
            ' built-in items 4 to 6, 9 and 15 only return rows whose stored text is exactly that.
            cnn.execute("Create table [tblGPOLinks] (" & _
                     "[DomainName] Text(25), [Domain Name] Text(25), [HostName] Text(255), [TargetHostName] Text(255), " & _
                     "[Object Name] Text(255), [Unique ID] Text(255), " & _
                     "[Fully qualified domain name of object] Text(255), " & _
                     "[Linked Object] Text(255), [Linked Object Type] Text(30), " & _
                     "[Block Policy Inheritance] Text(6), [Enforced] Text(6), " & _
                     "[Link Enabled] Text(6), [Linked Object FQDN] Text(255))", , ExecuteOptions.adExecuteNoRecords)

            cnn.execute("Create table [tblGPOSecurityFiltering] (" & _
                     "[DomainName] Text(25), [Domain Name] Text(25), [HostName] Text(255), [TargetHostName] Text(255), " & _
                     "[Object Name] Text(255), [Unique ID] Text(255), " & _
                     "[Fully qualified domain name of object] Text(255), " & _
                     "[Account Name] Text(255), [Account Type] Text(50), " & _
                     "[Account SID] Text(255), [Account FQDN] Text(255))", , ExecuteOptions.adExecuteNoRecords)

            cnn.execute("Create table [tblGPOSecurity] (" & _
                     "[DomainName] Text(25), [Domain Name] Text(25), [HostName] Text(255), [TargetHostName] Text(255), " & _
                     "[Object Name] Text(255), [Unique ID] Text(255), " & _
                     "[Fully qualified domain name of object] Text(255), " & _
                     "[Owner] Text(255), [Name] Text(255), [Type] Text(25), " & _
                     "[Permissions] Text(255), [Inherited] Text(6), " & _
                     "[Apply To] Text(50))", , ExecuteOptions.adExecuteNoRecords)

            ' Same layout as tblGPOSecurity, matching the column list that reports 4 and 5 share.
            cnn.execute("Create table [tblGPOAuditing] (" & _
                     "[DomainName] Text(25), [Domain Name] Text(25), [HostName] Text(255), [TargetHostName] Text(255), " & _
                     "[Object Name] Text(255), [Unique ID] Text(255), " & _
                     "[Fully qualified domain name of object] Text(255), " & _
                     "[Owner] Text(255), [Name] Text(255), [Type] Text(25), " & _
                     "[Permissions] Text(255), [Inherited] Text(6), " & _
                     "[Apply To] Text(50))", , ExecuteOptions.adExecuteNoRecords)

            ' [Last known parent] is a Memo column, so its text is not limited to 255 characters
            ' like the Text(255) columns.
            cnn.execute("Create table [tblGPODeletedObjects] (" & _
                     "[DomainName] Text(25), [Domain Name] Text(25), [HostName] Text(255), [TargetHostName] Text(255), " & _
                     "[Object Name] Text(255), [Object GUID] Text(255), " & _
                     "[Created] Date, [Deleted] Date, " & _
                     "[Last known parent] Memo)", , ExecuteOptions.adExecuteNoRecords)

            ' [Container Type] is the only numeric column and is used only for sorting report 7.
            ' [Link Order] is Text(6), so the ORDER BY in OrderBy compares it as text, where "10"
            ' sorts before "2".
            cnn.execute("Create table [tblGPOSomLinks] (" & _
                     "[DomainName] Text(25), [Domain Name] Text(25), [HostName] Text(255), [TargetHostName] Text(255), " & _
                     "[Object Name] Text(255), " & _
                     "[Fully qualified domain name of object] Text(255), " & _
                     "[Object Type] Text(25), [Block Policy Inheritance] Text(6), " & _
                     "[Linked GPO] Text(255), [Linked GPO FQDN] Text(255), " & _
                     "[Linked GPO ID] Text(255), [Linked GPO Domain] Text(255), " & _
                     "[Link Order] Text(6), [Enforced] Text(6), " & _
                     "[Link Enabled] Text(6), [Container Type] Long)", , ExecuteOptions.adExecuteNoRecords)

            ' [Comment] is Memo, unlike the Text(255) columns in the other tables.
            cnn.execute("Create table [tblGPOComment] (" & _
                     "[DomainName] Text(25), [Domain Name] Text(25), [HostName] Text(255), [TargetHostName] Text(255), " & _
                     "[Object Name] Text(255), [Unique ID] Text(255), " & _
                     "[Fully qualified domain name of object] Text(255), " & _
                     "[Domain] Text(255), [Comment] Memo)", , ExecuteOptions.adExecuteNoRecords)

            ' Runs on the same open connection after the eight report tables; StatusOfCheckTable
            ' becomes True only once it returns without error.
            CreateDefaultTables(cnn)
            StatusOfCheckTable = True
        End If

' The connection is closed on every path through here; the file is then deleted unless all tables
' were created, and that outcome is returned.
CheckDB_Exit:
        If cnn IsNot Nothing Then

            CloseConnection(cnn)
        End If
        If Not StatusOfCheckTable Then
            DeleteIncompleteDB(strDBName)
        End If
        CheckDB = StatusOfCheckTable
        Exit Function

' Errors are not logged here; they only mark the database incomplete so the exit path removes the
' file.
CheckDB_Err:
        StatusOfCheckTable = False
        Resume CheckDB_Exit

    End Function

    ''' <summary>
    ''' Errors while deleting are swallowed so CheckDB still returns False instead of raising.
    ''' </summary>
    Private Sub DeleteIncompleteDB(ByVal strDBName As String)
        Try
            If File.Exists(strDBName) Then File.Delete(strDBName)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Resolves the database name lazily: when Collect has not set one, it asks
    ''' GetReportDatabaseName using the host, the recorded report type and this class name, and
    ''' caches the answer. Unlike GetAppPath it joins with Path.Combine, which inserts a separator
    ''' only when needed and returns the second part alone when that part is rooted.
    ''' </summary>
    Public Function GetDbName() As String
        Dim strDbName As String = ""

        If ISEmpty(Trim(m_strconfigDBName)) Then

            GetReportDatabaseName(m_strHostName, gReportType, CLASS_NAME, String.Empty, strDbName)
            m_strconfigDBName = strDbName
        End If
        Return IO.Path.Combine(m_strAppPath, m_strconfigDBName)
    End Function

    ''' <summary>
    ''' Joins AppPath and a file name with exactly one backslash: D:\Data with x.ark gives
    ''' D:\Data\x.ark, and D:\Data\ gives the same. An empty AppPath yields \x.ark. strDatabase is
    ''' ByRef but only read.
    ''' </summary>
    Private Function GetAppPath(ByRef strDatabase As String) As String
        Dim strAppPath As String = Me.AppPath
        GetAppPath = strAppPath & IIf(Right(strAppPath, 1) <> "\", "\", "") & strDatabase
    End Function

    Private Sub SetDBName(ByRef strDBName As String)
        m_strconfigDBName = strDBName
    End Sub

    'Get instance of the current class
    Public Sub New()
        ' An empty name and an unknown type are the markers Collect and GetDbName test before
        ' filling these fields.
        m_strconfigDBName = String.Empty
        gReportType = Common.ReportTypeEnum.ReportTypeUnknown
    End Sub

    ''' <summary>
    ''' Each entry is "display name;built-in report ID", the same separator format GetTabNames uses.
    ''' The IDs must match the cases in GetReportDescription, GetBuiltinReportNameFromID,
    ''' InitInsightReportItem, GetPrimaryReportNameForBRItem, GetReportAttributes and
    ''' GetBuiltinReportSQLQuery.
    ''' </summary>
    Public ReadOnly Property GetBuiltinReportNames() As String()
        Get
            Dim arrBuiltinReportNames() As String = Nothing
            'Populate built-in report names
            ReDim arrBuiltinReportNames(13)
            arrBuiltinReportNames(0) = "Recently Created GPOs;BRGPOReportItem1"
            arrBuiltinReportNames(1) = "Recently Modified GPOs;BRGPOReportItem2"
            arrBuiltinReportNames(2) = "GPOs that are Linked to OUs;BRGPOReportItem4"
            arrBuiltinReportNames(3) = "GPOs that are Linked to Domains;BRGPOReportItem5"
            arrBuiltinReportNames(4) = "GPOs that are Linked to Sites;BRGPOReportItem6"
            arrBuiltinReportNames(5) = "Block Policy Inheritance enabled OUs;BRGPOReportItem7"
            arrBuiltinReportNames(6) = "Block Policy Inheritance enabled Domains;BRGPOReportItem8"
            arrBuiltinReportNames(7) = "Enforced GPOs;BRGPOReportItem9"
            arrBuiltinReportNames(8) = "User Configuration Settings enabled GPOs;BRGPOReportItem10"
            arrBuiltinReportNames(9) = "Computer Configuration Settings enabled GPOs;BRGPOReportItem11"
            arrBuiltinReportNames(10) = "User Configuration Settings disabled GPOs;BRGPOReportItem12"
            arrBuiltinReportNames(11) = "Computer Configuration Settings disabled GPOs;BRGPOReportItem13"
            arrBuiltinReportNames(12) = "List of Disabled GPOs;BRGPOReportItem14"
            arrBuiltinReportNames(13) = "List of Unused GPOs;BRGPOReportItem15"

            'return the array to the caller method
            GetBuiltinReportNames = arrBuiltinReportNames
        End Get
    End Property

    ''' <summary>
    ''' Description text for a built-in report; any ID not listed returns an empty string.
    ''' </summary>
    Public ReadOnly Property GetReportDescription(ByVal strReportID As String) As String
        Get
            Select Case strReportID
                Case "BRGPOReportItem1"
                    GetReportDescription = _
                        "Displays the list of GPOs that were created in a specified time period."
                Case "BRGPOReportItem2"
                    GetReportDescription = _
                        "Displays the list of GPOs that were modified in a specified time period."
                Case "BRGPOReportItem3"
                    GetReportDescription = _
                        "Displays the list of GPOs and OU details."
                Case "BRGPOReportItem4"
                    GetReportDescription = _
                        "Displays the list of GPOs that are Linked to OUs."
                Case "BRGPOReportItem5"
                    GetReportDescription = _
                        "Displays the list of GPOs that are Linked to Domains."
                Case "BRGPOReportItem6"
                    GetReportDescription = _
                        "Displays the list of GPOs that are Linked to Sites."
                Case "BRGPOReportItem7"
                    GetReportDescription = _
                        "Displays the list of OUs with Block Policy Inheritance enabled."
                Case "BRGPOReportItem8"
                    GetReportDescription = _
                        "Displays the list of Domains with Block Policy Inheritance enabled."
                Case "BRGPOReportItem9"
                    GetReportDescription = _
                        "Displays the list of Enforced GPOs."
                Case "BRGPOReportItem10"
                    GetReportDescription = _
                        "Displays the list of GPOs with User Configuration Settings enabled."
                Case "BRGPOReportItem11"
                    GetReportDescription = _
                        "Displays the list of GPOs with Computer Configuration Settings enabled."
                Case "BRGPOReportItem12"
                    GetReportDescription = _
                        "Displays the list of GPOs with User Configuration Setttings disabled."
                Case "BRGPOReportItem13"
                    GetReportDescription = _
                         "Displays the list of GPOs with Computer Configuration Settings disabled."
                Case "BRGPOReportItem14"
                    GetReportDescription = _
                        "Displays the list of GPOs that are disabled"
                Case "BRGPOReportItem15"
                    GetReportDescription = _
                        "Displays the list of GPOs that are unused."
                Case Else
                    GetReportDescription = String.Empty
            End Select
        End Get
    End Property

    'Method to provide BRItem Object for Selected BR Item
    Public Sub GetBRItemObjectForSelectedBRReport(ByVal strReportID As String, ByRef objBRItemObject As Object)
        ' Order matters: initialisation creates the item and sets IsParameterized and the
        ' parameter names the default-parameter step needs; the parameter-info step reads back the
        ' values just stored; the primary report IDs must exist before default fields and table
        ' names are derived from them. objBRItemObject is replaced by a new BuiltinReportItem.
        ' Most steps catch and log their own errors, but an exception in the parameter-info step
        ' reaches this handler and skips the two steps after it.
        Try
            'Initialize BR Object with Report ID, Report Name 
            InitializeBuiltinReportObject(strReportID, objBRItemObject)

            'Store default parameter values
            StoreDefaultParamsForBRItemObject(objBRItemObject)

            'Parameter Info
            GetBuiltinReportItemParameterInfo(objBRItemObject)

            'Primary Report Info ID and Name
            Call InitPrimaryReportInfoForBRItemObject(objBRItemObject)

            'Initialize default fields for the BRItem
            StoreDefaultFieldsForBRItemObject(objBRItemObject)

        Catch ex As Exception
            WriteToLog(0, ex.Message, CLASS_NAME, "GetBRItemObjectForSelectedBRReport")
        End Try
    End Sub

    ''' <summary>
    ''' The new item is assigned to the ByRef argument before it is filled, so the caller receives
    ''' it even when InitInsightReportItem then fails and only logs.
    ''' </summary>
    Private Sub InitializeBuiltinReportObject(ByVal strReportID As String, ByRef objBRItemObject As Object)
        Dim strBRReportName As String

        Try
            strBRReportName = GetBuiltinReportNameFromID(strReportID)
            objBRItemObject = New BuiltinReportItem
            InitInsightReportItem(strBRReportName, strReportID, objBRItemObject)

        Catch ex As Exception
            WriteToLog(0, ex.Message, CLASS_NAME, "InitializeBuiltinReportObject")
        End Try
    End Sub

    ''' <summary>
    ''' Display names by built-in report ID; an unknown ID returns an empty string.
    ''' </summary>
    Public ReadOnly Property GetBuiltinReportNameFromID(ByVal strReportID As String) As String
        Get
            Select Case strReportID
                Case "BRGPOReportItem1"
                    Return "Recently Created GPOs"
                Case "BRGPOReportItem2"
                    Return "Recently Modified GPOs"
                Case "BRGPOReportItem3"

                Case "BRGPOReportItem4"
                    Return "GPOs that are Linked to OUs"
                Case "BRGPOReportItem5"
                    Return "GPOs that are Linked to Domains"
                Case "BRGPOReportItem6"
                    Return "GPOs that are Linked to Sites"
                Case "BRGPOReportItem7"
                    Return "Block Policy Inheritance enabled OUs"
                Case "BRGPOReportItem8"
                    Return "Block Policy Inheritance enabled Domains"
                Case "BRGPOReportItem9"
                    Return "Enforced(GPOs)"
                Case "BRGPOReportItem10"
                    Return "User Configuration Settings enabled GPOs"
                Case "BRGPOReportItem11"
                    Return "Computer Configuration Settings enabled GPOs"
                Case "BRGPOReportItem12"
                    Return "User Configuration Settings disabled GPOs"
                Case "BRGPOReportItem13"
                    Return "Computer Configuration Settings disabled GPOs"
                Case "BRGPOReportItem14"
                    Return "List of Disabled GPOs"
                Case "BRGPOReportItem15"
                    Return "List of Unused GPOs"
                Case Else
                    Return ""
            End Select
        End Get
    End Property
    ''' <summary>
    ''' Fills the new item's identity and parameter metadata. Items 1 and 2 are parameterized with
    ''' parameter type 1, the date range; every other listed item is not. Every listed ID gets
    ''' report type 2, while an unknown ID leaves the three values at their defaults (False, 0, 0).
    ''' Parameter names and types stay Nothing for items without parameters, and PrimaryReportID
    ''' starts empty until InitPrimaryReportInfoForBRItemObject sets it.
    ''' </summary>
    Private Sub InitInsightReportItem(ByVal strBRItemName As String, ByVal strReportID As String, ByRef objBRItemObject As Object)
        Dim booIsParameteriedBRItem As Boolean
        Dim iParamType As Integer
        Dim iReportType As Integer
        Dim varParamName As Object
        Dim varParamType As Object
        Try
            varParamName = Nothing
            varParamType = Nothing
            If Not objBRItemObject Is Nothing Then
                Select Case strReportID
                    Case "BRGPOReportItem1", "BRGPOReportItem2"
                        booIsParameteriedBRItem = True
                        iParamType = 1
                        iReportType = 2
                    Case "BRGPOReportItem3", "BRGPOReportItem4", "BRGPOReportItem5", "BRGPOReportItem6", _
                            "BRGPOReportItem7", "BRGPOReportItem8", "BRGPOReportItem9", "BRGPOReportItem10", _
                            "BRGPOReportItem11", "BRGPOReportItem12", "BRGPOReportItem13", "BRGPOReportItem14", _
                            "BRGPOReportItem15"
                        booIsParameteriedBRItem = False
                        iReportType = 2
                End Select

                'Initialize the varParamName, varParamType 
                GetBuiltinReportItemParameterInfo(strReportID, varParamName, varParamType)

                ' These property writes are late-bound because the item is typed Object; with
                ' Option Strict Off a misspelled property name fails only at run time.
                objBRItemObject.ReportID = strReportID
                objBRItemObject.ReportName = strBRItemName
                objBRItemObject.PrimaryReportID = String.Empty
                objBRItemObject.ReportType = iReportType
                objBRItemObject.IsParameterized = booIsParameteriedBRItem
                objBRItemObject.ReportItemParameterType = iParamType
                objBRItemObject.ParameterName = varParamName
                objBRItemObject.ParameterType = varParamType
            End If
        Catch ex As Exception
            WriteToLog(0, ex.Message, CLASS_NAME, "InitInsightReportItem")
        End Try
    End Sub

    'Init Default Param Info for the BRItem
    Private Sub GetBuiltinReportItemParameterInfo(ByVal strReportID As String, ByRef varParamName As Object, ByRef varParamType As Object)
        ' For items 1 and 2 the ByRef Objects are redimensioned into two-element arrays, "From"
        ' and "To", both ParameterTypeDate; index i of one array pairs with index i of the other.
        ' Any other non-empty ID sets both to Nothing, and an empty ID leaves them unchanged.
        Try
            If Not ISEmpty(strReportID) Then
                Select Case strReportID
                    Case "BRGPOReportItem1", "BRGPOReportItem2"
                        ReDim varParamName(1)
                        varParamName(0) = "From"
                        varParamName(1) = "To"

                        ReDim varParamType(1)
                        varParamType(0) = ParameterType.ParameterTypeDate
                        varParamType(1) = ParameterType.ParameterTypeDate

                    Case Else
                        varParamName = Nothing
                        varParamType = Nothing
                End Select
            End If
        Catch ex As Exception
            WriteToLog(0, ex.Message, CLASS_NAME, "GetBuiltinReportItemParameterInfo")
        End Try
    End Sub

    'Init Params for the BRItem
    Private Sub StoreDefaultParamsForBRItemObject(ByRef objBRItemObject As Object)

        Dim dtExitDate As Date
        Dim dtCurrentDate As Date
        Dim dtEntryDate As Date
        Dim varDateCalcType As EvrenoConstants.DateInterval
        Dim iOffset As Double
        Dim iIndex As Integer
        Dim iParamType As Integer

        Dim varBRItemParamName As Object = Nothing
        Dim varBRItemParamType As Object = Nothing
        Dim varParamFieldVal As Object = Nothing
        Dim strBRReportID As String
        Dim objADObjectInfoBase As ADObjectInfoBase

        Try
            ' Writes a default value for each parameter of a parameterized item into the built-in
            ' report database; items that are not parameterized store nothing. AndAlso keeps
            ' IsParameterized from being read on a Nothing item.
            If Not objBRItemObject Is Nothing AndAlso objBRItemObject.IsParameterized Then

                'Assign object values to the temp variables so that it can passed. 
                'If we pass object values directly to the procedure, it will throw a compilation error. (ByRef => Object values are unbound in VBScript)
                varBRItemParamName = objBRItemObject.ParameterName
                varBRItemParamType = objBRItemObject.ParameterType
                iParamType = objBRItemObject.ReportItemParameterType
                strBRReportID = objBRItemObject.ReportID

                If Not varBRItemParamName Is Nothing And Not varBRItemParamType Is Nothing Then
                    ' Only parameter type 1 for items 1 and 2 sets an offset; for anything else
                    ' iOffset stays 0 and both dates keep the default Date value.
                    Select Case iParamType
                        Case 1
                            Select Case strBRReportID
                                Case "BRGPOReportItem1", "BRGPOReportItem2"
                                    'Default From and To Date    
                                    varDateCalcType = DEFAULT_TIME_STAMP_DATE_OFFSET_TYPE
                                    ' The sign of the offset decides which end is computed:
                                    ' negative makes "From" the calculated date and "To" the
                                    ' current time, non-negative makes "From" the entry date and
                                    ' "To" the calculated one. With -7, From is GetCalculatedDate
                                    ' applied with -7 units of DEFAULT_TIME_STAMP_DATE_OFFSET_TYPE
                                    ' from Now, and To is Now.
                                    iOffset = -7
                                    dtEntryDate = Now
                                    dtCurrentDate = Now
                            End Select
                    End Select

                    'Get Date Value for the parameter Name 
                    For iIndex = 0 To UBound(varBRItemParamName)

                        Select Case varBRItemParamName(iIndex)
                            Case "From"
                                If (iOffset < 0) Then
                                    GetCalculatedDate(varDateCalcType, iOffset, dtEntryDate, dtExitDate)
                                Else
                                    dtExitDate = dtEntryDate
                                End If
                                ' Dates are stored as ANSI date strings and parsed back with
                                ' ConvertANSIDateStringToDate in the parameter-info step, so the
                                ' two conversions must stay paired.
                                varParamFieldVal = ConvertDateToANSIDateString(dtExitDate)

                            Case "To"
                                If (iOffset < 0) Then
                                    dtExitDate = dtCurrentDate
                                Else
                                    GetCalculatedDate(varDateCalcType, iOffset, dtEntryDate, dtExitDate)
                                End If
                                varParamFieldVal = ConvertDateToANSIDateString(dtExitDate)
                        End Select

                        ' Before each value is stored, ADObjectInfoBase.CheckDB is called with
                        ' "BuiltinReports" using this instance's AppPath and install folder, so
                        ' both properties must be set on this instance first.
                        objADObjectInfoBase = New ADObjectInfoBase
                        objADObjectInfoBase.AppPath = Me.AppPath
                        objADObjectInfoBase.AppInstallFolderPath = Me.AppInstallFolderPath
                        objADObjectInfoBase.CheckDB("BuiltinReports")
                        objADObjectInfoBase = Nothing

                        'Add param values to the Built-in report parameter DB 
                        StoreBuiltinReportItemParamValueInDB(GetAppPath("ARKADBRRpt.ark"), strBRReportID, _
                                        BUILTIN_REPORT_FILTER_CLASS, varBRItemParamName(iIndex), varBRItemParamType(iIndex), varParamFieldVal)
                    Next iIndex
                End If
            End If
        Catch ex As Exception
            WriteToLog(0, ex.Message, CLASS_NAME, "StoreDefaultParamsForBRItemObject")
        End Try

    End Sub

    'Init Primary Report Info ID and Name
    Private Sub InitPrimaryReportInfoForBRItemObject(ByRef objBRItemObject As Object)
        Dim varPrimaryReportFullName As Object
        Dim varPrimaryReportID As Object
        Dim varPrimaryReportTabNames As Object = Nothing

        varPrimaryReportID = Nothing
        varPrimaryReportFullName = Nothing

        Try
            ' Translates the item's primary tab labels to report IDs and then to display names.
            ' Example: BRGPOReportItem7 maps to "SOM Links", then GroupPolicyObjectReport7, then
            ' "Group Policy Objects-SOM Links". An unknown item returns False and leaves
            ' PrimaryReportID as InitInsightReportItem set it.
            If GetPrimaryReportNameForBRItem(objBRItemObject.ReportID, varPrimaryReportTabNames) Then
                Call GetBREditPrimaryReportName(varPrimaryReportTabNames, varPrimaryReportID)

                ' PrimaryReportID becomes an array here, one report ID per tab label, replacing
                ' the empty string set during initialisation.
                objBRItemObject.PrimaryReportID = varPrimaryReportID
                Call GetBRItemPrimaryReportFullName(varPrimaryReportID, varPrimaryReportFullName)
                objBRItemObject.PrimaryReportFullName = varPrimaryReportFullName
            End If
        Catch ex As Exception
            WriteToLog(0, ex.Message, CLASS_NAME, "InitPrimaryReportInfoForBRItemObject")
        Finally
            varPrimaryReportTabNames = Nothing
            varPrimaryReportID = Nothing
            varPrimaryReportFullName = Nothing
        End Try
    End Sub

    'Get Primary report name and ID
    Private Function GetPrimaryReportNameForBRItem(ByVal strBRItemReportID As String, ByRef varPrimaryReportTabNames As Object) As Boolean
        ' Fills the ByRef argument with the tab label of the item's primary report: General for
        ' items built on GPO properties, Links for link-based items, SOM Links for items 7 and 8.
        ' Returns True when a case matched and False otherwise; an exception is logged and also
        ' returns False.
        Dim booRetVal As Boolean = True

        ' Any incoming value is discarded first so the result depends only on the item ID.
        If Not IsNothing(varPrimaryReportTabNames) Then
            varPrimaryReportTabNames = Nothing
        End If

        Try
            Select Case strBRItemReportID
                Case "BRGPOReportItem1", "BRGPOReportItem2", "BRGPOReportItem3", "BRGPOReportItem10", "BRGPOReportItem11", _
                        "BRGPOReportItem12", "BRGPOReportItem13", "BRGPOReportItem14"
                    ReDim varPrimaryReportTabNames(0)
                    varPrimaryReportTabNames(0) = "General"
                Case "BRGPOReportItem4", "BRGPOReportItem5", "BRGPOReportItem6", "BRGPOReportItem9", "BRGPOReportItem15"
                    ReDim varPrimaryReportTabNames(0)
                    varPrimaryReportTabNames(0) = "Links"
                Case "BRGPOReportItem7", "BRGPOReportItem8"
                    ReDim varPrimaryReportTabNames(0)
                    varPrimaryReportTabNames(0) = "SOM Links"
                Case Else
                    booRetVal = False
            End Select

            GetPrimaryReportNameForBRItem = booRetVal
        Catch ex As Exception
            WriteToLog(0, ex.Message, CLASS_NAME, "GetPrimaryReportNameForBRItem")
        End Try
    End Function

    'Get Default fields and primary report table name for the BRItem
    Private Sub StoreDefaultFieldsForBRItemObject(ByRef objBRItemObject As Object)
        ' Sets three properties from the item's primary report IDs: DefaultFields as one column
        ' array per primary report (GetAllFields with type -1, so no Domain Name column),
        ' DefaultSelectFields as the subset chosen for this built-in item, and
        ' PrimaryReportTableName. It then flattens the column arrays into one bracketed string and
        ' saves it under the GroupPolicyObject filter class. Example: primary report
        ' GroupPolicyObjectReport8 gives "[Object Name],[Unique ID],[Fully qualified domain name
        ' of object],[Domain],[Comment]".
        Dim iAttrIdx, iIndex, iNoOfEntry As Integer
        Dim varPrimaryReportAttrNames As Object = Nothing
        Dim varPrimaryReportTableNames As Object = Nothing
        Dim strDefaultFields As String = String.Empty

        Try
            Dim strBRItemReportID As String
            Dim varAttrNames As Object

            GetDefaultFieldsForPrimaryReport(objBRItemObject.PrimaryReportID, varPrimaryReportAttrNames)

            'Set Default Fields
            objBRItemObject.DefaultFields = varPrimaryReportAttrNames
            ' GetReportAttributes is keyed by the built-in item ID, not by a primary report ID.
            objBRItemObject.DefaultSelectFields = GetReportAttributes(objBRItemObject.ReportID)

            'Get Primary Report Table Name
            GetTableNameForBRItem(objBRItemObject.PrimaryReportID, varPrimaryReportTableNames)
            'Set Primary Report Table Name
            objBRItemObject.PrimaryReportTableName = varPrimaryReportTableNames

            strBRItemReportID = objBRItemObject.ReportID

            ' varPrimaryReportAttrNames is an array of arrays; a primary report with no columns
            ' leaves Nothing in its slot and is skipped.
            For iIndex = 0 To UBound(varPrimaryReportAttrNames)
                'Get Default Fields
                varAttrNames = varPrimaryReportAttrNames(iIndex)
                If Not IsNothing(varAttrNames) Then
                    iNoOfEntry = UBound(varAttrNames)
                    For iAttrIdx = 0 To iNoOfEntry
                        ' Within one primary report the names are joined as "[a],[b]", with commas
                        ' only between entries.
                        strDefaultFields = strDefaultFields & "[" & varAttrNames(iAttrIdx) & "]"
                        If iAttrIdx < iNoOfEntry Then
                            strDefaultFields = strDefaultFields & ","
                        End If
                    Next iAttrIdx
                End If
            Next iIndex

            'Add Default fields to built-in report DB Table
            StoreBRItemDefaultFieldsInDB(GetAppPath("ARKADBRRpt.ark"), strBRItemReportID, BUILTIN_REPORT_FILTER_CLASS, strDefaultFields)

        Catch ex As Exception
            WriteToLog(0, ex.Message, CLASS_NAME, "StoreDefaultFieldsForBRItemObject")
        Finally
            varPrimaryReportAttrNames = Nothing
        End Try
    End Sub

    'Init Primary Report Table Name
    Private Sub GetTableNameForBRItem(ByVal varPrimaryRptID As Object, ByRef varPrimaryReportTableName As Object)

        Dim iIndex As Integer

        If Not ISEmpty(CType(varPrimaryReportTableName, String)) Then
            varPrimaryReportTableName = Nothing
        End If

        ' Maps each primary report ID to element 0 of GetTableName, so GroupPolicyObjectReport2
        ' gives "tblGPOLinks". Errors are swallowed so the item stays usable with whatever names
        ' were filled.
        Try
            ReDim varPrimaryReportTableName(UBound(varPrimaryRptID))
            For iIndex = 0 To UBound(varPrimaryRptID)
                varPrimaryReportTableName(iIndex) = GetTableName(varPrimaryRptID(iIndex))(0)
            Next iIndex

        Catch ex As Exception
            'Don't throw exception. Users can still go-ahead
        End Try
    End Sub

    'Init Primary Report Attributes Name
    Private Sub GetDefaultFieldsForPrimaryReport(ByVal varPrimaryRptID As Object, ByRef varPrimaryReportAttrNames As Object)

        Dim iIndex As Integer

        If Not ISEmpty(CType(varPrimaryReportAttrNames, String)) Then
            varPrimaryReportAttrNames = Nothing
        End If
        Try
            ' Same shape as GetTableNameForBRItem: one GetAllFields result per primary report ID,
            ' with report type -1 so no Domain Name column is prepended.
            ReDim varPrimaryReportAttrNames(UBound(varPrimaryRptID))
            For iIndex = 0 To UBound(varPrimaryRptID)
                varPrimaryReportAttrNames(iIndex) = GetAllFields(varPrimaryRptID(iIndex), -1)
            Next iIndex
        Catch ex As Exception
            'Don't throw exception. Users can still go-ahead
        End Try
    End Sub

    'This method checks whether this report is a parameterized report or not
    Public Function IsParameterisedBRItem(ByVal strReportID As String) As Boolean
        ' Items 1 and 2 take a date range; listed items without parameters and unknown IDs return
        ' False.
        Dim booIsParameterisedBRItem As Boolean
        Try
            'Note: Only BRGPOReportItem1 and BRGPOReportItem2 are Parameterised.
            Select Case (strReportID)
                Case "BRGPOReportItem1", "BRGPOReportItem2"
                    booIsParameterisedBRItem = True
                Case "BRGPOReportItem3", "BRGPOReportItem4", "BRGPOReportItem5", "BRGPOReportItem6", _
                        "BRGPOReportItem7", "BRGPOReportItem8", "BRGPOReportItem9", "BRGPOReportItem10", _
                        "BRGPOReportItem11", "BRGPOReportItem12", "BRGPOReportItem13", "BRGPOReportItem14", _
                        "BRGPOReportItem15"
                    booIsParameterisedBRItem = False
            End Select
            Return booIsParameterisedBRItem
        Catch ex As Exception
            WriteToLog(0, ex.Message, CLASS_NAME, "IsParameterisedBRItem")
        End Try
    End Function

    'This method checks whether the BRReport Item has container selection 
    Public Function IsContainerSelectionBRItem(ByVal strReportID As String) As Boolean
        Dim booIsContainerSelectionBRItem As Boolean
        Try
            'Note: None of the Group Policy BR Items has container selection
            booIsContainerSelectionBRItem = False
            Return booIsContainerSelectionBRItem
        Catch ex As Exception
            WriteToLog(0, ex.Message, CLASS_NAME, "IsContainerSelectionBRItem")
        End Try
    End Function

    ''' <summary>
    ''' Overload taking the item: it reads back the values StoreDefaultParamsForBRItemObject saved
    ''' and formats them into ParameterInfo. For type 1 the result looks like "(From d1 To d2)",
    ''' each date rendered by CType to String in the current culture, and "To" is only looked up
    ''' when "From" was found. Type 2 reads a single value named "N" and gives "(N = value)". Items
    ''' that are not parameterized are left unchanged.
    ''' </summary>
    Private Sub GetBuiltinReportItemParameterInfo(ByRef objBRItemObject As BuiltinReportItem)
        Dim dtParamDate As DateTime
        Dim iParamValueType As Short
        Dim iParamType As Short
        Dim strReportID As String
        Dim strParamInfo As String
        Dim varParamFieldVal As Object = Nothing

        If Not IsNothing(objBRItemObject) AndAlso objBRItemObject.IsParameterized Then

            strReportID = objBRItemObject.ReportID
            iParamType = objBRItemObject.ReportItemParameterType

            Select Case iParamType
                Case 1            'Default DateRange
                    GetBRItemParamValueFromDB(GetAppPath("ARKADBRRpt.ark"), strReportID, "From", iParamValueType, varParamFieldVal)
                    If Not IsNothing(varParamFieldVal) Then
                        dtParamDate = ConvertANSIDateStringToDate(CType(varParamFieldVal, String))
                        strParamInfo = "From" & Space(1) & CType(dtParamDate, String)

                        GetBRItemParamValueFromDB(GetAppPath("ARKADBRRpt.ark"), strReportID, "To", iParamValueType, varParamFieldVal)
                        If Not IsNothing(varParamFieldVal) Then
                            dtParamDate = ConvertANSIDateStringToDate(CType(varParamFieldVal, String))
                            strParamInfo = strParamInfo & Space(1) & "To" & Space(1) & CType(dtParamDate, String)
                        End If

                        If Not ISEmpty(strParamInfo) Then
                            objBRItemObject.ParameterInfo = "(" & strParamInfo & ")"
                        End If
                    End If
                Case 2
                    ' Type 2 expects exactly one stored value under the parameter name "N"; when
                    ' none is found ParameterInfo is not touched.
                    GetBRItemParamValueFromDB(GetAppPath("ARKADBRRpt.ark"), strReportID, "N", iParamValueType, varParamFieldVal)
                    If Not IsNothing(varParamFieldVal) Then
                        strParamInfo = "N = " & varParamFieldVal
                        objBRItemObject.ParameterInfo = "(" & strParamInfo & ")"
                    End If
            End Select
        End If
    End Sub

    'Convert the primary report tab names to report IDs
    Private Sub GetBREditPrimaryReportName(ByRef varPrimaryReportTabNames As Object, ByRef varPrimaryReportID As Object)
        ' Converts tab labels to report IDs one for one through ReportIdByTabName, keeping indexes
        ' aligned; with no labels the ID argument ends up Nothing.
        If Not IsNothing(varPrimaryReportID) Then
            varPrimaryReportID = Nothing
        End If

        If Not IsNothing(varPrimaryReportTabNames) Then
            ReDim varPrimaryReportID(UBound(varPrimaryReportTabNames))
            Dim iIndex As Short
            Dim strReportID As String
            Dim strTabName As String

            For iIndex = 0 To UBound(varPrimaryReportTabNames)
                strTabName = varPrimaryReportTabNames(iIndex)
                strReportID = ReportIdByTabName(varPrimaryReportTabNames(iIndex))
                varPrimaryReportID(iIndex) = strReportID
            Next iIndex
        End If
    End Sub

    'Get the user friendly names of the primary reports
    Private Sub GetBRItemPrimaryReportFullName(ByRef varPrimaryReportID As Object, ByRef varPrimaryReportFullName As Object)
        ' Builds the display name for each primary report ID at the same index through
        ' GetReportStatusUserFriendlyName; with no IDs the result ends up Nothing.
        If Not IsNothing(varPrimaryReportFullName) Then
            varPrimaryReportFullName = Nothing
        End If

        If Not IsNothing(varPrimaryReportID) Then
            ReDim varPrimaryReportFullName(UBound(varPrimaryReportID))
            Dim iIndex As Short
            Dim strFullName As String
            Dim strReportID As String

            For iIndex = 0 To UBound(varPrimaryReportID)
                strReportID = varPrimaryReportID(iIndex)
                strFullName = GetReportStatusUserFriendlyName(strReportID)
                varPrimaryReportFullName(iIndex) = strFullName
            Next iIndex
        End If
    End Sub

    'Get the default fields for the primary report based on ReportID
    Private Function GetReportAttributes(ByVal varReportID As Object) As Object
        ' Chooses the columns a built-in item selects by default, a subset of its primary report's
        ' columns in GetAttributes. Items 10 to 14 take the General identity columns plus both
        ' configuration flags; link items 4 to 6 take every Links column, item 9 drops the last
        ' two, and item 15 keeps the identity columns plus Link Enabled. An unknown ID gets
        ' String.Empty instead of an array.
        Dim varGetReportAtribute As Object

        Select Case varReportID
            Case "BRGPOReportItem1"
                varGetReportAtribute = New Object() {"Object Name", "Unique ID", "Fully qualified domain name of object", _
                                                        "Domain", "Created"}
            Case "BRGPOReportItem2"
                varGetReportAtribute = New Object() {"Object Name", "Unique ID", "Fully qualified domain name of object", _
                                                       "Domain", "Modified"}
            Case "BRGPOReportItem3"

            Case "BRGPOReportItem4"
                varGetReportAtribute = New Object() {"Object Name", "Unique ID", "Fully qualified domain name of object", _
                                                       "Linked Object", "Linked Object Type", "Block Policy Inheritance", _
                                                       "Enforced", "Link Enabled", "Linked Object FQDN"}
            Case "BRGPOReportItem5"
                varGetReportAtribute = New Object() {"Object Name", "Unique ID", "Fully qualified domain name of object", _
                                                       "Linked Object", "Linked Object Type", "Block Policy Inheritance", _
                                                       "Enforced", "Link Enabled", "Linked Object FQDN"}
            Case "BRGPOReportItem6"
                varGetReportAtribute = New Object() {"Object Name", "Unique ID", "Fully qualified domain name of object", _
                                                       "Linked Object", "Linked Object Type", "Block Policy Inheritance", _
                                                       "Enforced", "Link Enabled", "Linked Object FQDN"}
            Case "BRGPOReportItem7"
                varGetReportAtribute = New Object() {"Object Name", "Fully qualified domain name of object", _
                                                       "Object Type", "Block Policy Inheritance", "Linked GPO", _
                                                       "Linked GPO FQDN", "Linked GPO ID", "Linked GPO Domain", "Link Order", _
                                                       "Enforced", "Link Enabled"}
            Case "BRGPOReportItem8"
                varGetReportAtribute = New Object() {"Object Name", "Fully qualified domain name of object", _
                                                       "Object Type", "Block Policy Inheritance", "Linked GPO", _
                                                       "Linked GPO FQDN", "Linked GPO ID", "Linked GPO Domain", "Link Order", _
                                                       "Enforced", "Link Enabled"}

            Case "BRGPOReportItem9"
                varGetReportAtribute = New Object() {"Object Name", "Unique ID", "Fully qualified domain name of object", _
                                                       "Linked Object", "Linked Object Type", "Block Policy Inheritance", _
                                                       "Enforced"}

            Case "BRGPOReportItem10", "BRGPOReportItem12"
                varGetReportAtribute = New Object() {"Object Name", "Unique ID", "Fully qualified domain name of object", _
                                                       "Domain", "User configuration enabled", "Computer configuration enabled"}
            Case "BRGPOReportItem11", "BRGPOReportItem13"
                varGetReportAtribute = New Object() {"Object Name", "Unique ID", "Fully qualified domain name of object", _
                                                       "Domain", "User configuration enabled", "Computer configuration enabled"}
            Case "BRGPOReportItem14"
                varGetReportAtribute = New Object() {"Object Name", "Unique ID", "Fully qualified domain name of object", _
                                                       "Domain", "User configuration enabled", "Computer configuration enabled"}
            Case "BRGPOReportItem15"
                varGetReportAtribute = New Object() {"Object Name", "Unique ID", "Fully qualified domain name of object", _
                                                       "Link Enabled"}

            Case Else
                varGetReportAtribute = String.Empty
        End Select

        GetReportAttributes = varGetReportAtribute

    End Function

    ''' <summary>
    ''' Builds the SQL for a built-in item from its primary table name and the consolidated field
    ''' list stored in strBRParametersDBName. Every query filters on [DomainName] and [HostName]
    ''' regardless of report type, then adds the item's own condition; items 1 and 2 also add the
    ''' stored date range and sort newest first. The result is Nothing when no SELECT was built.
    ''' </summary>
    Public Function GetBuiltinReportSQLQuery(ByVal strDomain As String, ByVal strHost As String, ByVal strBRParametersDBName As String, ByRef objBRItemObject As Object) As String
        Dim strSQLSelect As String
        Dim strSQLFrom As String
        Dim strSQLWhere As String
        Dim strSQLOrderBy As String
        Dim strPrimarySQLSelect As String
        Dim strPrimaryTableName As String = ""
        Dim varPrimaryTableName As Object
        Dim varPrimaryReportID As Object
        Dim strReportID As String
        Dim strSQLQuery As String = Nothing
        Dim strConsolidatedFields As String = ""
        Dim strPrimaryReportID As String

        Dim strSQLWhereDateRange As String = String.Empty
        Dim strFromDateColumnName As String


        strSQLSelect = ""
        strSQLFrom = String.Empty
        strSQLWhere = String.Empty
        strSQLOrderBy = String.Empty

        'Get Primary Tablename
        varPrimaryTableName = objBRItemObject.PrimaryReportTableName
        ' PrimaryReportTableName and PrimaryReportID are the arrays set by
        ' StoreDefaultFieldsForBRItemObject and InitPrimaryReportInfoForBRItemObject, so
        ' GetBRItemObjectForSelectedBRReport must have run for this item first.
        varPrimaryReportID = objBRItemObject.PrimaryReportID
        strReportID = objBRItemObject.ReportID

        strPrimaryReportID = strReportID

        Select Case strPrimaryReportID
            Case "BRGPOReportItem1"          'Recently Created GPOs
                strPrimaryTableName = varPrimaryReportID(0)

                ' Example: item 1 with consolidated fields F and primary table tblGPOGeneral gives
                ' the SELECT part "SELECT F FROM tblGPOGeneral".
                GetConsolidatedFieldsForBuiltinReport(strReportID, strBRParametersDBName, strConsolidatedFields)
                strPrimarySQLSelect = "SELECT " & strConsolidatedFields
                strSQLSelect = strPrimarySQLSelect & " FROM " & varPrimaryTableName(0)

                strFromDateColumnName = "[Created]"
                ' The date-range condition is built from the parameters stored for this item
                ' against [Created]; when it comes back empty the query has no date limit.
                strSQLWhereDateRange = GetSQLDateRangeConditionforBR(strBRParametersDBName, strReportID, strDomain, strFromDateColumnName)

                strSQLWhere = "WHERE [DomainName] = " & Quotes(strDomain) & " AND [HostName] = " & Quotes(strHost)
                If Not ISEmpty(strSQLWhereDateRange) Then
                    strSQLWhere = strSQLWhere & " AND (" & strSQLWhereDateRange & ")"
                End If
                strSQLOrderBy = "ORDER BY [Created] DESC"

            Case "BRGPOReportItem2"      'Recently Modified GPOs
                strPrimaryTableName = varPrimaryReportID(0)
                GetConsolidatedFieldsForBuiltinReport(strReportID, strBRParametersDBName, strConsolidatedFields)
                strPrimarySQLSelect = "SELECT " & strConsolidatedFields
                strSQLSelect = strPrimarySQLSelect & " FROM " & varPrimaryTableName(0)

                strFromDateColumnName = "[Modified]"

                ' Same as item 1, but the stored range applies to [Modified].
                strSQLWhereDateRange = GetSQLDateRangeConditionforBR(strBRParametersDBName, strReportID, strDomain, strFromDateColumnName)
                strSQLWhere = "WHERE [DomainName] = " & Quotes(strDomain) & " AND [HostName] = " & Quotes(strHost)

                If Not ISEmpty(strSQLWhereDateRange) Then
                    strSQLWhere = strSQLWhere & " AND (" & strSQLWhereDateRange & ")"
                End If
                strSQLOrderBy = "ORDER BY [Modified] DESC"

            Case "BRGPOReportItem3"      'GPOs and OU Details
            Case "BRGPOReportItem4"      'GPOs that are Linked to OUs
                strPrimaryTableName = varPrimaryReportID(0)
                GetConsolidatedFieldsForBuiltinReport(strReportID, strBRParametersDBName, strConsolidatedFields)
                strPrimarySQLSelect = "SELECT " & strConsolidatedFields
                strSQLSelect = strPrimarySQLSelect & " FROM " & varPrimaryTableName(0)
                ' Only enabled links count, and [Linked Object Type] must equal 'Organizational
                ' Unit'; items 5 and 6 differ only in that value, 'Domain' and 'Site'.
                strSQLWhere = "WHERE [DomainName] = " & Quotes(strDomain) & " AND [HostName] = " & Quotes(strHost) & " AND [Link Enabled] = 'Yes' AND [Linked Object Type] = 'Organizational Unit'"

            Case "BRGPOReportItem5"       'GPOs that are Linked to Domains 
                strPrimaryTableName = varPrimaryReportID(0)
                GetConsolidatedFieldsForBuiltinReport(strReportID, strBRParametersDBName, strConsolidatedFields)
                strPrimarySQLSelect = "SELECT " & strConsolidatedFields
                strSQLSelect = strPrimarySQLSelect & " FROM " & varPrimaryTableName(0)
                strSQLWhere = "WHERE [DomainName] = " & Quotes(strDomain) & " AND [HostName] = " & Quotes(strHost) & " AND [Link Enabled] = 'Yes' AND [Linked Object Type] = 'Domain'"

            Case "BRGPOReportItem6"      'GPOS that are Linked to Sites
                strPrimaryTableName = varPrimaryReportID(0)
                GetConsolidatedFieldsForBuiltinReport(strReportID, strBRParametersDBName, strConsolidatedFields)
                strPrimarySQLSelect = "SELECT " & strConsolidatedFields
                strSQLSelect = strPrimarySQLSelect & " FROM " & varPrimaryTableName(0)
                strSQLWhere = "WHERE [DomainName] = " & Quotes(strDomain) & " AND [HostName] = " & Quotes(strHost) & " AND [Link Enabled] = 'Yes' AND [Linked Object Type] = 'Site'"

            Case "BRGPOReportItem7"   'Block Policy Inheritance enabled OUs
                strPrimaryTableName = varPrimaryReportID(0)

                GetConsolidatedFieldsForBuiltinReport(strReportID, strBRParametersDBName, strConsolidatedFields)
                strPrimarySQLSelect = "SELECT " & strConsolidatedFields
                strSQLSelect = strPrimarySQLSelect & " FROM " & varPrimaryTableName(0)
                ' Reads tblGPOSomLinks, the SOM Links primary table, and matches [Object Type];
                ' item 8 below compares with lower-case 'domain'.
                strSQLWhere = "WHERE [DomainName] = " & Quotes(strDomain) & " AND [HostName] = " & Quotes(strHost) & " AND [Block Policy Inheritance] = 'Yes' AND [Object Type] = 'Organizational Unit'"

            Case "BRGPOReportItem8"   'Block Policy Inheritance enabled Domains
                strPrimaryTableName = varPrimaryReportID(0)

                GetConsolidatedFieldsForBuiltinReport(strReportID, strBRParametersDBName, strConsolidatedFields)
                strPrimarySQLSelect = "SELECT " & strConsolidatedFields
                strSQLSelect = strPrimarySQLSelect & " FROM " & varPrimaryTableName(0)
                strSQLWhere = "WHERE [DomainName] = " & Quotes(strDomain) & " AND [HostName] = " & Quotes(strHost) & " AND [Block Policy Inheritance] = 'Yes' AND [Object Type] = 'domain'"

            Case "BRGPOReportItem9"   'Enforced GPOs
                strPrimaryTableName = varPrimaryReportID(0)

                GetConsolidatedFieldsForBuiltinReport(strReportID, strBRParametersDBName, strConsolidatedFields)
                strPrimarySQLSelect = "SELECT " & strConsolidatedFields
                strSQLSelect = strPrimarySQLSelect & " FROM " & varPrimaryTableName(0)

                ' The query has no DISTINCT, so a GPO with several enforced link rows appears once
                ' per such row.
                strSQLWhere = "WHERE [DomainName] = " & Quotes(strDomain) & " AND [HostName] = " & Quotes(strHost) & " AND [Enforced] = 'Yes'"

            Case "BRGPOReportItem10", "BRGPOReportItem12" 'User Configuration Settings enabled GPOs, 'User Configuration Settings disabled GPOs
                strPrimaryTableName = varPrimaryReportID(0)
                GetConsolidatedFieldsForBuiltinReport(strReportID, strBRParametersDBName, strConsolidatedFields)
                strPrimarySQLSelect = "SELECT " & strConsolidatedFields
                strSQLSelect = strPrimarySQLSelect & " FROM " & varPrimaryTableName(0)
                ' Items 10 and 12 share one table and differ only in the tested value, 'True' or
                ' 'False'; items 11 and 13 follow the same pattern for the computer flag.
                If strReportID = "BRGPOReportItem10" Then
                    strSQLWhere = "WHERE [DomainName] = " & Quotes(strDomain) & " AND [HostName] = " & Quotes(strHost) & " AND [User configuration enabled] = 'True'"
                ElseIf strReportID = "BRGPOReportItem12" Then
                    strSQLWhere = "WHERE [DomainName] = " & Quotes(strDomain) & " AND [HostName] = " & Quotes(strHost) & " AND [User configuration enabled] = 'False'"
                End If

            Case "BRGPOReportItem11", "BRGPOReportItem13" 'Computer Configuration Settings enabled GPOs, 'Computer Configuration Settings disabled GPOs
                strPrimaryTableName = varPrimaryReportID(0)
                GetConsolidatedFieldsForBuiltinReport(strReportID, strBRParametersDBName, strConsolidatedFields)
                strPrimarySQLSelect = "SELECT " & strConsolidatedFields
                strSQLSelect = strPrimarySQLSelect & " FROM " & varPrimaryTableName(0)
                If strReportID = "BRGPOReportItem11" Then
                    strSQLWhere = "WHERE [DomainName] = " & Quotes(strDomain) & " AND [HostName] = " & Quotes(strHost) & " AND [Computer configuration enabled] = 'True'"
                ElseIf strReportID = "BRGPOReportItem13" Then
                    strSQLWhere = " WHERE [DomainName] = " & Quotes(strDomain) & " AND [HostName] = " & Quotes(strHost) & " AND [Computer configuration enabled] = 'False'"
                End If
            Case "BRGPOReportItem14"
                strPrimaryTableName = varPrimaryReportID(0)
                GetConsolidatedFieldsForBuiltinReport(strReportID, strBRParametersDBName, strConsolidatedFields)
                strPrimarySQLSelect = "SELECT " & strConsolidatedFields
                strSQLSelect = strPrimarySQLSelect & " FROM " & varPrimaryTableName(0)

                ' Disabled means both the user and the computer configuration flag are 'False'.
                strSQLWhere = "WHERE [DomainName] = " & Quotes(strDomain) & " AND [HostName] = " & Quotes(strHost) & " AND [User configuration enabled] = 'False'" & " AND [Computer configuration enabled] = 'False'"

            Case "BRGPOReportItem15"
                strPrimaryTableName = varPrimaryReportID(0)
                GetConsolidatedFieldsForBuiltinReport(strReportID, strBRParametersDBName, strConsolidatedFields)
                strPrimarySQLSelect = "SELECT " & strConsolidatedFields
                strSQLSelect = strPrimarySQLSelect & " FROM " & varPrimaryTableName(0)

                ' Unused means no enabled link. The table holds one row per link, or one row with
                ' an empty link for a GPO without links, so a GPO is left out when any of its rows
                ' has an enabled link.
                strSQLWhere = "WHERE [DomainName] = " & Quotes(strDomain) & " AND [HostName] = " & Quotes(strHost) & " AND [Unique ID] NOT IN (SELECT [Unique ID] FROM " & varPrimaryTableName(0) & " WHERE [DomainName] = " & Quotes(strDomain) & " AND [HostName] = " & Quotes(strHost) & " AND [Link Enabled] = 'Yes')"

        End Select

        ' The parts are joined with single spaces and strSQLFrom stays empty, so item 9 gives
        ' "SELECT F FROM tblGPOLinks WHERE ... AND [Enforced] = 'Yes'" followed by spaces. An ID
        ' that builds no SELECT, such as an unknown one, leaves strSQLQuery as Nothing.
        If Not ISEmpty(strSQLSelect) Then
            strSQLQuery = strSQLSelect & Space(1) & strSQLWhere & Space(1) & strSQLFrom & Space(1) & strSQLOrderBy
        End If

        Return strSQLQuery

    End Function

End Class
