' Serves the domain reports by mapping each report ID to a tab label, field list, storage table,
' filter classes and SQL text. It also prepares the local database that holds the collected rows
' and runs collection through a separate collector object. Callers set AppPath, HostName,
' DomainName and the credentials first, because Collect, RefreshData, From and GetDataFileDB all
' read those fields. Collect checks or creates the database with CheckDB, reads the stored status,
' clears old rows through RefreshData when a refresh is wanted, and then hands the report's table
' and filter classes to the collector. Query, Fields, From and OrderBy build the SELECT that reads
' those rows back. A second group builds builtin report items; their primary reports map back to
' these report IDs, and GetBuiltinReportSQLQuery builds their SQL.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Imports System.Windows.Forms
Imports EVRENOManager60.Support
Imports System.IO
Imports EvrenoReporting

''' <summary>
''' Exposes the class to COM clients under the ProgId given in the attribute, so late-bound code can
''' create it by that name.
''' </summary>
<System.Runtime.InteropServices.ProgId("Domain_NET.Domain")> _
Public Class Domain
    
#Region "Domain Class Variables and Constants"

    ''' <summary>
    ''' Report IDs for the nine domain reports. Every Select Case in the class keys on these exact
    ''' strings. A new report therefore needs a case in GetTabNames, GetFieldsForReportID, From,
    ''' GetTableName, GetExcelWorksheetName and GetReportIDFromTabName, and a matching table in
    ''' CheckDB.
    ''' </summary>
    Private Const conReportDomainGeneral As String = "DomainReport1"
    Private Const conReportDomainManagedBy As String = "DomainReport2"
    Private Const conReportDomainObject As String = "DomainReport3"
    Private Const conReportDomainSecurity As String = "DomainReport4"
    Private Const conReportDomainAuditing As String = "DomainReport5"
    Private Const conReportDomainGroupPolicy As String = "DomainReport6"
    Private Const conReportDomainDelegatedPermissions As String = "DomainReport7"
    Private Const conReportDomainTrusts As String = "DomainReport8"
    Private Const conReportDomainDomainControllers As String = "DomainReport9"

    Private Const CONST_REPORT_TYPE As Short = 4

    ''' <summary>
    ''' Class names that GetFilterClassName hands to the collector as filter classes. RefreshData
    ''' also uses them to delete cached enumeration rows one class at a time.
    ''' </summary>
    Private Const MODULE_CLASS_NAME_TRUST As String = "TrustedDomain"
    Private Const MODULE_CLASS_NAME_NTDSSERVER As String = "NTDSServer"
    Private Const MODULE_CLASS_NAME_RIDMASTER As String = "RIDMasterFSMO"
    Private Const MODULE_CLASS_NAME_PDCEMULATOR As String = "PDCEmulatorFSMO"
    Private Const MODULE_CLASS_NAME_INFRASTRUCTUREMASTER As String = "InfrastructureMasterFSMO"
    Private Const MODULE_CLASS_NAME_SCHEMAMASTER As String = "SchemaMasterFSMO"
    Private Const MODULE_CLASS_NAME_DOMAINNAMINGMASTER As String = "DomainNamingMasterFSMO"
    Private Const MODULE_CLASSNAME_PARTITIONSCONTAINER As String = "PartitionsContainer"
    Private Const DB_NAME_DOMAIN As String = "EVRENODomain.ark"

    ''' <summary>
    ''' Connection settings that Collect copies into the collector. HostName and DomainName also
    ''' scope the WHERE clauses built in From and RefreshData.
    ''' </summary>
    Private m_strAppPath As String
    Private m_strConnectAsUser As String
    Private m_strDomainName As String
    Private m_strConnectAsPassword As String
    Private m_strHostName As String
    ''' <summary>
    ''' Name of the report database. It stays empty until Collect or GetDbName fills it, and both
    ''' fill it only while it is still blank, so the first name set stays for the object's lifetime.
    ''' </summary>
    Private m_strDBName As String
    ''' <summary>
    ''' Set to ReportTypeUnknown in the constructor and read by GetDbName through the private
    ''' ReportType property.
    ''' </summary>
    Private m_eReportType As Support.Common.ReportTypeEnum

    ''' <summary>
    ''' Used as the source name in every log entry, and as the module key when naming the database
    ''' and storing builtin default fields.
    ''' </summary>
    Private Const MODULE_NAME = "Domain"
    Private m_strTargetHostName As String
    Private m_strAppInstallFolderPath As String

    ''' <summary>
    ''' Backing field for QuickReportID, which Collect forwards to the collector.
    ''' </summary>
    Private m_strQCReportID As String
    
#End Region

#Region "Domain Class Properties"

#Region "Property AppInstallFolderPath (used for storing Appinstall folder path)"

    ''' <summary>
    ''' Only stored here and passed on to the collector in Collect.
    ''' </summary>
    Public Property AppInstallFolderPath() As String
        Get
            AppInstallFolderPath = m_strAppInstallFolderPath
        End Get
        Set(ByVal Value As String)
            m_strAppInstallFolderPath = Value
        End Set
    End Property

#End Region

#Region "Property TargetHostName(used in Collecting Data"

    ''' <summary>
    ''' Passed to the collector in Collect. Report rows are not filtered on it; they are scoped by
    ''' HostName instead.
    ''' </summary>
    Public Property TargetHostName() As String
        Get
            TargetHostName = m_strTargetHostName
        End Get
        Set(ByVal Value As String)
            m_strTargetHostName = Value
        End Set
    End Property

#End Region

#Region "Property IsFromQuickReport used for storing Whether report is generated from quick report"

    ''' <summary>
    ''' Used to store whether report is generated from quick report.
    ''' </summary>
    Public Property IsFromQuickReport() As Boolean
        Get
            IsFromQuickReport = m_bIsFromQuickReport
        End Get
        Set(ByVal Value As Boolean)
            m_bIsFromQuickReport = Value
        End Set
    End Property
    ''' <summary>
    ''' Backing field for IsFromQuickReport, which Collect forwards to the collector together with
    ''' QuickReportID.
    ''' </summary>
    Private m_bIsFromQuickReport As Boolean
#End Region
#Region "Property QuickReportID used for storing QuickReportID"

    ''' <summary>
    ''' Used to store QuickReportID.
    ''' </summary>
    Public Property QuickReportID() As String
        Get
            QuickReportID = m_strQCReportID
        End Get
        Set(ByVal Value As String)
            m_strQCReportID = Value
        End Set
    End Property

#End Region

#Region "Property AppPath"

    ''' <summary>
    ''' GetDataFileDB and GetDbName build every database path from this value, so it must be set
    ''' before Collect or any query work.
    ''' </summary>
    Public Property AppPath() As String
        Get
            AppPath = m_strAppPath
        End Get
        Set(ByVal Value As String)
            m_strAppPath = Value
            ' Also writes the path into the shared gstrAppPath field, so other code that reads
            ' that global sees the same folder.
            EvrenoConstants.gstrAppPath = Value
        End Set
    End Property

#End Region

#Region "Property ConnectAsPassword"

    ''' <summary>
    ''' Write-only, so the password can be handed in but not read back. Collect passes it to the
    ''' collector together with ConnectAsUser.
    ''' </summary>
    Public WriteOnly Property ConnectAsPassword() As String
        Set(ByVal Value As String)
            m_strConnectAsPassword = Value
        End Set
    End Property

#End Region

#Region "Property TargetDomain"

    ''' <summary>
    ''' Supplies the [DomainName] criterion in From, in RefreshData's status cleanup and in the
    ''' GetReportStatus calls inside Collect.
    ''' </summary>
    Public WriteOnly Property DomainName() As String
        Set(ByVal Value As String)
            m_strDomainName = Value
        End Set
    End Property

#End Region

#Region "Property ConnectAsUser"

    Public WriteOnly Property ConnectAsUser() As String
        Set(ByVal Value As String)
            m_strConnectAsUser = Value
        End Set
    End Property

#End Region

#Region "Property HostName"

    ''' <summary>
    ''' Scopes every query and deletion by [HostName], so set it before Collect, Query or GetDbName.
    ''' </summary>
    Public WriteOnly Property HostName() As String
        Set(ByVal Value As String)
            m_strHostName = Value
        End Set
    End Property

#End Region

#End Region  'Class Properties

#Region "Property GetTabNames"

    ''' <summary>
    ''' Each entry joins a display label and a report ID with a semicolon, for example "
    ''' Trusts;DomainReport8", so callers split on ";" to get both. The order is tab order, not
    ''' report numbering: Domain Controllers and Trusts come second and third. ListOption values
    ''' other than 0, 2 and 3 leave the array as Nothing. GetReportIDFromTabName trims the leading
    ''' space when it maps a label back to an ID.
    ''' </summary>
    Public ReadOnly Property GetTabNames(Optional ByVal ListOption As Short = 0) As String()
        Get
            Dim strReturnNamesArray() As String = Nothing

            'sort by tab order

            'keep tab and ID together.  Use ";" as delimiter
            Select Case ListOption
                Case 0, 2, 3
                    ReDim strReturnNamesArray(8)
                    strReturnNamesArray(0) = " General" & ";" & conReportDomainGeneral
                    strReturnNamesArray(1) = " Domain Controllers" & ";" & conReportDomainDomainControllers
                    strReturnNamesArray(2) = " Trusts" & ";" & conReportDomainTrusts
                    strReturnNamesArray(3) = " Managed By" & ";" & conReportDomainManagedBy
                    strReturnNamesArray(4) = " Object" & ";" & conReportDomainObject
                    strReturnNamesArray(5) = " Security" & ";" & conReportDomainSecurity
                    strReturnNamesArray(6) = " Auditing" & ";" & conReportDomainAuditing
                    strReturnNamesArray(7) = " Group Policy" & ";" & conReportDomainGroupPolicy
                    strReturnNamesArray(8) = " Delegated Permissions" & ";" & conReportDomainDelegatedPermissions
            End Select

            ' Returns a copy made by VB6.CopyArray rather than the local array itself.
            GetTabNames = CType(VB6.CopyArray(strReturnNamesArray), String())
        End Get
    End Property
    ''' <summary>
    ''' Returns an empty string for every report ID.
    ''' </summary>
    Public ReadOnly Property GetPermissionsReportFilterClassName(ByVal strReportID As String) As String
        Get
            Dim FilterClassName As String = String.Empty
            GetPermissionsReportFilterClassName = FilterClassName
        End Get
    End Property

#End Region

#Region "Property GetAllFields => get fields with display names and store in param array"

    ''' <summary>
    ''' iReportType is accepted but not used, so the result depends only on the report ID; an
    ''' unknown ID gives Nothing.
    ''' </summary>
    Public ReadOnly Property GetAllFields(ByVal strReportID As String, Optional ByVal iReportType As Short = -1) As Object
        Get
            Dim objReturnArray As Object = Nothing

            '   returns all the fields of the Primary table
            objReturnArray = GetFieldsForReportID(strReportID)

            GetAllFields = objReturnArray
        End Get
    End Property

#End Region

#Region "Property Fields"

    'Read-only property that will return all fields destined to appear in the report

    Public ReadOnly Property Fields(ByVal strReportID As String, Optional ByVal iReportType As Short = -1) As String
        Get

            ' Wraps each display name in brackets and joins them with commas, so names that
            ' contain spaces are valid column references. For DomainReport2 the result is "[Object
            ' Name],[Fully qualified domain name of object],[Managed by]". An unknown ID gives an
            ' empty string, which makes Query return no query.
            Dim strFields As String
            Dim iField As Short = 0
            Dim iMaxFieldCount As Short = 0
            Dim objAllFields As Object

            strFields = ""
            objAllFields = GetAllFields(strReportID, iReportType)

            If Not IsNothing(objAllFields) Then
                ' For DomainReport2 the upper bound is 2, so the loop emits three fields.
                iMaxFieldCount = UBound(objAllFields)
                For iField = 0 To iMaxFieldCount
                    strFields = strFields & "[" & objAllFields(iField) & "]"

                    ' Adds a comma only between items, so the last field has none.
                    If iField < UBound(objAllFields) Then
                        strFields = strFields & ","
                    End If
                Next
            End If

            Fields = strFields

        End Get
    End Property

#End Region

#Region "Property From"

    Public ReadOnly Property From(ByVal strReportID As String, Optional ByVal iReportType As Short = -1) As String
        Get
            ' Builds the FROM and WHERE part for the report's table, always scoped to the current
            ' HostName. For DomainReport2 with HostName DC01 it begins " From tblDomainManagedBy
            ' where [HostName] = " followed by DC01 as quoted by ReportDatabaseUtilities.Quotes.
            ' The leading space lets the result be appended straight after the field list.
            Dim strFrom As String = ""

            Select Case strReportID
                Case conReportDomainGeneral
                    strFrom = " From tblDomainGeneral where [HostName] = " & ReportDatabaseUtilities.Quotes(m_strHostName)
                Case conReportDomainManagedBy
                    strFrom = " From tblDomainManagedBy where [HostName] = " & ReportDatabaseUtilities.Quotes(m_strHostName)
                Case conReportDomainObject
                    strFrom = " From tblDomainObject" & " where [HostName] = " & ReportDatabaseUtilities.Quotes(m_strHostName)
                Case conReportDomainSecurity
                    strFrom = " From tblDomainSecurity" & " where [HostName] = " & ReportDatabaseUtilities.Quotes(m_strHostName)
                Case conReportDomainAuditing
                    strFrom = " From tblDomainAuditing" & " where [HostName] = " & ReportDatabaseUtilities.Quotes(m_strHostName)
                Case conReportDomainGroupPolicy
                    strFrom = " From tblDomainGroupPolicy" & " where [HostName] = " & ReportDatabaseUtilities.Quotes(m_strHostName)
                Case conReportDomainDelegatedPermissions
                    strFrom = " From tblDomainDelegatedPerm" & " where [HostName] = " & ReportDatabaseUtilities.Quotes(m_strHostName)
                Case conReportDomainTrusts
                    strFrom = " From [tblDomainTrust]" & " where [HostName] = " & ReportDatabaseUtilities.Quotes(m_strHostName)
                Case conReportDomainDomainControllers
                    strFrom = " From [tblDomainDomainControllers]" & " where [HostName] = " & ReportDatabaseUtilities.Quotes(m_strHostName)

                Case Else
            End Select

            ' An unknown ID leaves strFrom empty, and no domain clause is added to it. For any
            ' report type other than ReportTypeDomain, rows are narrowed further to the current
            ' DomainName, the same rule RefreshData uses when deleting.
            If Not ReportDatabaseUtilities.ISEmpty(strFrom) Then
                If iReportType <> Support.Common.ReportTypeEnum.ReportTypeDomain Then
                    strFrom = strFrom & " AND [DomainName] = " & ReportDatabaseUtilities.Quotes(m_strDomainName)
                End If
            End If

            From = strFrom

        End Get
    End Property

#End Region

#Region "Property OrderBy"

    ''' <summary>
    ''' Only the Security, Auditing and Delegated Permissions reports are sorted, by object name and
    ''' then by name. Every other ID returns an empty string, so Query appends nothing.
    ''' </summary>
    Public ReadOnly Property OrderBy(ByVal strReportID As String) As String
        Get

            Dim strOrderBy As String = String.Empty

            Select Case strReportID
                Case conReportDomainSecurity
                    strOrderBy = " ORDER BY [OBJECT NAME], [NAME]"

                Case conReportDomainAuditing
                    strOrderBy = " ORDER BY [OBJECT NAME], [NAME]"

                Case conReportDomainDelegatedPermissions
                    strOrderBy = " ORDER BY [OBJECT NAME], [NAME]"
                Case Else
                    'no ORDER BY
            End Select
            OrderBy = strOrderBy
        End Get
    End Property

#End Region

#Region "Property Query"

    Public ReadOnly Property Query(ByVal strReportID As String, Optional ByVal iReportType As Short = -1) As String
        Get

            Dim strQuery As String = String.Empty
            ' Fields is called with -1 whatever iReportType is; the field list does not depend on
            ' the report type.
            Dim strFields As String = Fields(strReportID, -1)

            Dim strFROM As String = From(strReportID, iReportType)
            Dim strORDERBY As String = OrderBy(strReportID)

            ' Both parts must be non-empty, so an unknown ID yields an empty query instead of a
            ' bare "Select ". For DomainReport4 the result is "Select [Object Name],...,[Apply To]
            ' From tblDomainSecurity where [HostName] = ..." followed by " ORDER BY [OBJECT NAME],
            ' [NAME]".
            If (Not (ReportDatabaseUtilities.ISEmpty(strFields)) And Not (ReportDatabaseUtilities.ISEmpty(strFROM))) Then
                strQuery = "Select " & strFields & strFROM & strORDERBY
            End If
            Query = strQuery

        End Get
    End Property

#End Region

#Region "Property DefaultQuery"
    Public ReadOnly Property DefaultQuery(ByVal strReportID As String, Optional ByVal iReportType As Short = -1) As String
        Get

            Dim strQuery As String = String.Empty

            ' Unlike Query, this adds no ORDER BY and makes no emptiness check, so an unknown ID
            ' returns just "Select ".
            strQuery = "Select " & Fields(strReportID, iReportType) & From(strReportID, iReportType)
            DefaultQuery = strQuery

        End Get
    End Property
#End Region

#Region "Property GetTable/View Name"

    'Read-only property that will return the names of the tables or views holding
    'the report data

    Public ReadOnly Property GetTableName(ByVal strReportID As String) As String()
        Get

            ' Always a one-element array, and an unknown ID leaves element 0 as Nothing. Collect
            ' writes into element 0, and RefreshData deletes from every element.
            Dim strTableArray(0) As String

            Select Case strReportID
                Case conReportDomainGeneral
                    strTableArray(0) = "tblDomainGeneral"
                Case conReportDomainManagedBy
                    strTableArray(0) = "tblDomainManagedBy"
                Case conReportDomainObject
                    strTableArray(0) = "tblDomainObject"
                Case conReportDomainSecurity
                    strTableArray(0) = "tblDomainSecurity"
                Case conReportDomainAuditing
                    strTableArray(0) = "tblDomainAuditing"
                Case conReportDomainGroupPolicy
                    strTableArray(0) = "tblDomainGroupPolicy"
                Case conReportDomainDelegatedPermissions
                    strTableArray(0) = "tblDomainDelegatedPerm"
                Case conReportDomainTrusts
                    strTableArray(0) = "tblDomainTrust"
                Case conReportDomainDomainControllers
                    strTableArray(0) = "tblDomainDomainControllers"
                Case Else
                    'no table yet
            End Select

            GetTableName = CType(VB6.CopyArray(strTableArray), String())

        End Get
    End Property

#End Region

#Region "Public Property GetFilterClassName"

    ''' <summary>
    ''' Returns the names of filter container classes for the selected report.
    ''' </summary>
    ''' <value></value>
    ''' <param name="strReportID">[in] Report ID</param>
    ''' <returns></returns>
    Public ReadOnly Property GetFilterClassName(ByVal strReportID As String) As String()
        Get

            ' Only the Trusts, Domain Controllers and General reports have filter classes. Any
            ' other ID returns Nothing, and RefreshData checks for Nothing before it deletes
            ' cached enumeration rows.
            Dim strFilterClassArray() As String = Nothing

            Select Case strReportID
                Case conReportDomainTrusts
                    ReDim strFilterClassArray(0)
                    strFilterClassArray(0) = MODULE_CLASS_NAME_TRUST

                Case conReportDomainDomainControllers
                    ' The upper bound is FSMOFilterArrayIndexDomainNamingMaster + 1 = 5, so the
                    ' array has six slots. Slot 0 holds NTDSServer, and each FSMO role sits at its
                    ' enum value plus one: RID master in slot 1 through domain naming master in
                    ' slot 5. Changing an enum value moves its class to a different slot.
                    ReDim strFilterClassArray(FsmoFilterIndex.FSMOFilterArrayIndexDomainNamingMaster + 1)
                    strFilterClassArray(0) = MODULE_CLASS_NAME_NTDSSERVER
                    strFilterClassArray(FsmoFilterIndex.FSMOFilterArrayIndexRIDMaster + 1) = MODULE_CLASS_NAME_RIDMASTER
                    strFilterClassArray(FsmoFilterIndex.FSMOFilterArrayIndexPDCEmulator + 1) = MODULE_CLASS_NAME_PDCEMULATOR
                    strFilterClassArray(FsmoFilterIndex.FSMOFilterArrayIndexInfrastructureMaster + 1) = MODULE_CLASS_NAME_INFRASTRUCTUREMASTER
                    strFilterClassArray(FsmoFilterIndex.FSMOFilterArrayIndexSchemaMaster + 1) = MODULE_CLASS_NAME_SCHEMAMASTER
                    strFilterClassArray(FsmoFilterIndex.FSMOFilterArrayIndexDomainNamingMaster + 1) = MODULE_CLASS_NAME_DOMAINNAMINGMASTER

                Case conReportDomainGeneral
                    ReDim strFilterClassArray(0)
                    strFilterClassArray(0) = MODULE_CLASSNAME_PARTITIONSCONTAINER

            End Select

            GetFilterClassName = CType(VB6.CopyArray(strFilterClassArray), String())
        End Get
    End Property

#End Region

#Region "Property ReportType"

    ''' <summary>
    ''' Private; GetDbName reads it when asking for a database name.
    ''' </summary>
    Private Property ReportType() As Support.Common.ReportTypeEnum
        Get
            ReportType = m_eReportType
        End Get
        Set(ByVal Value As Support.Common.ReportTypeEnum)
            m_eReportType = Value
        End Set
    End Property

#End Region

#Region "Property RefreshSelected"

    'Default to false when first selecting a report.
    'If collecting data for combination of domain/group/user reports,
    'Set before calling report to True for initial report, and False to the rest
    'of the reports in the same collection.  The user is asked if they want to
    'refresh data for subsequent reports when the data had already been
    'collected.

    Private Property RefreshSelected() As Boolean
        Get
            RefreshSelected = m_bRefreshSelected
        End Get
        Set(ByVal Value As Boolean)
            m_bRefreshSelected = Value
        End Set
    End Property

    Private m_bRefreshSelected As Boolean 'Also called: Refresh Data

#End Region

#Region "Function RefreshData"

    ''' <summary>
    ''' Clears previously collected rows for one report so the next collection starts empty. It
    ''' deletes matching rows from the report's table, then the report's status row, and then, for
    ''' reports with filter classes, the cached enumeration rows kept in a separate file. It returns
    ''' True only when it runs to the end. An empty report ID or database name skips all deletion
    ''' and returns False. strDatabaseName must be a full path, which is why Collect passes it
    ''' through GetDataFileDB.
    ''' </summary>
    Public Function RefreshData(ByRef strReportID As String, _
                ByRef iReportType As Short, _
                ByRef strDatabaseName As String, _
                ByRef strTargetDomain As String, _
                ByRef strTargetHost As String, _
                ByRef varFilterClassName As Object) As Boolean

        On Error GoTo Err_Handler

        If Not ReportDatabaseUtilities.ISEmpty(strReportID) And Not ReportDatabaseUtilities.ISEmpty(strDatabaseName) Then
            Dim strTableNames() As String = GetTableName(strReportID)
            Dim strtargetdomainname As String

            ' Uses the same scoping as From: host always, and domain only when the report type is
            ' not ReportTypeDomain. A domain-type refresh therefore removes the rows of every
            ' domain collected from this host.
            strtargetdomainname = "[HostName] = " & ReportDatabaseUtilities.Quotes(strTargetHost)
            If iReportType <> Support.Common.ReportTypeEnum.ReportTypeDomain Then
                strtargetdomainname = strtargetdomainname & " AND [DomainName] = " & ReportDatabaseUtilities.Quotes(strTargetDomain)
            End If
            ' Loops over every table name, although GetTableName returns a single one.
            For i As Short = 0 To UBound(strTableNames)
                ReportDatabaseUtilities.Zap(strTableNames(i), strDatabaseName, strtargetdomainname)
            Next
            ' The status row is matched on domain, host and report ID whatever the report type.
            ' Afterwards GetReportStatus in Collect finds no status for the report, so collection
            ' runs again.
            ReportDatabaseUtilities.Zap("tblStatus", strDatabaseName, "[DomainName]=" & ReportDatabaseUtilities.Quotes(strTargetDomain) & " AND [HostName]=" & ReportDatabaseUtilities.Quotes(strTargetHost) & " AND [ReportID]=" & ReportDatabaseUtilities.Quotes(strReportID))
            ' Only these three reports have filter classes (see GetFilterClassName). Their cached
            ' enumeration rows in EVRENOEnum.ark are deleted per host and class, so the next
            ' collection enumerates again instead of reusing the cache.
            If strReportID = conReportDomainTrusts Or strReportID = conReportDomainDomainControllers Or strReportID = conReportDomainGeneral Then
                If Not IsNothing(varFilterClassName) Then
                    For i As Short = 0 To UBound(varFilterClassName)
                        ReportDatabaseUtilities.Zap("tblADEnum", GetDataFileDB("EVRENOEnum.ark"), "[HostName] =" & ReportDatabaseUtilities.Quotes(strTargetHost) & " AND [ClassName] = " & ReportDatabaseUtilities.Quotes(varFilterClassName(i)))
                    Next
                End If
            End If
            RefreshData = True
        End If
        Exit Function

Err_Handler:
        ' Any failed deletion is logged and returns False; deletions completed before the error
        ' stay done.
        ReportDatabaseUtilities.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "RefreshData")
        RefreshData = False
        Resume Exit_Handler

Exit_Handler:
        Exit Function
    End Function

#End Region

#Region "Private Function GetFieldsForReportID"

    ''' <summary>
    ''' The field lists double as column names, so each entry must match a column created in CheckDB
    ''' exactly. Object Name and the fully qualified name lead every list. Unknown IDs return
    ''' Nothing, which leaves Fields empty.
    ''' </summary>
    Private Function GetFieldsForReportID(ByVal strReportID As String) As Object
        Dim objReturnArray As Object = Nothing

        Select Case strReportID
            Case conReportDomainGeneral
                objReturnArray = New Object() {"Object Name", "Fully qualified domain name of object", "Domain name (pre-Windows 2000)", "DNS name", "Description", "Domain functional level", "Forest functional level"}
            Case conReportDomainManagedBy
                objReturnArray = New Object() {"Object Name", "Fully qualified domain name of object", "Managed by"}
            Case conReportDomainObject
                objReturnArray = New Object() {"Object Name", "Fully qualified domain name of object", "Object class", "Created", "Modified", "Original USN", "Current USN"}
            Case conReportDomainSecurity
                objReturnArray = New Object() {"Object Name", "Fully qualified domain name of object", "Owner", "Name", "Type", "Permissions", "Inherited", "Apply To"}
            Case conReportDomainAuditing
                objReturnArray = New Object() {"Object Name", "Fully qualified domain name of object", "Owner", "Name", "Type", "Permissions", "Inherited", "Apply To"}
            Case conReportDomainGroupPolicy
                objReturnArray = New Object() {"Object Name", "Fully qualified domain name of object", "Block Policy Inheritance", "Group Policy Object Links", "No Override", "Disabled"}
            Case conReportDomainDelegatedPermissions
                objReturnArray = New Object() {"Object Name", "Fully qualified domain name of object", "Name", "Delegated Task"}
            Case conReportDomainTrusts
                objReturnArray = New Object() {"Object Name", "Fully qualified domain name of object", "Trusted/Trusting Domain(s)", "Trusted", "Trusting", "Trust Direction", "Trust Type", "Trust Attributes", "Created", "Modified"}
            Case conReportDomainDomainControllers
                objReturnArray = New Object() {"Object Name", "Fully qualified domain name of object", "Domain controller", "Global Catalog", "Read-Only Domain Controller", "Site Name", "Operating System", "Service Pack", "FSMO role(s)", "IP Address"}
            Case Else
        End Select
        GetFieldsForReportID = objReturnArray
    End Function

#End Region

#Region "Private Function GetExcelWorksheetName"

    ''' <summary>
    ''' Produces the full name that GetPrimaryReportFullNames stores for a report. Each name is
    ''' "Domain-" plus the tab label, so GetReportIDFromTabName can turn it back into the ID by
    ''' dropping the text up to the first hyphen. Unknown IDs fall back to "Domain-" plus the ID
    ''' itself.
    ''' </summary>
    Private Function GetExcelWorksheetName(ByRef strReportID As String) As String
        Select Case strReportID
            Case conReportDomainGeneral
                GetExcelWorksheetName = "Domain-General"
            Case conReportDomainManagedBy
                GetExcelWorksheetName = "Domain-Managed By"
            Case conReportDomainObject
                GetExcelWorksheetName = "Domain-Object"
            Case conReportDomainSecurity
                GetExcelWorksheetName = "Domain-Security"
            Case conReportDomainAuditing
                GetExcelWorksheetName = "Domain-Auditing"
            Case conReportDomainGroupPolicy
                GetExcelWorksheetName = "Domain-Group Policy"
            Case conReportDomainDelegatedPermissions
                GetExcelWorksheetName = "Domain-Delegated Permissions"
            Case conReportDomainTrusts
                GetExcelWorksheetName = "Domain-Trusts"
            Case conReportDomainDomainControllers
                GetExcelWorksheetName = "Domain-Domain Controllers"
            Case Else
                GetExcelWorksheetName = "Domain-" & strReportID
        End Select
    End Function

#End Region

#Region "Function Collect"

    ''' <summary>
    ''' Makes sure the report's data is in the database, collecting it only when needed. The
    ''' decision rests on the stored status, on blnRefreshData and, for a canceled run, on a Yes/No
    ''' prompt. True means a collection was run, not that it succeeded. strCollectionStatus is
    ''' re-read after collection and returned to the caller by reference. Any error is logged and
    ''' returns False.
    ''' </summary>
    Public Function Collect(ByRef strCollectionStatus As String, _
                            ByVal strReportID As String, _
                            ByVal iReportType As Short, _
                            ByVal strDatabaseName As String, _
                            ByVal lngWndHandle As Integer, _
                            ByVal blnRefreshData As Boolean, _
                            ByVal IsScheduleMode As Boolean) As Boolean

        Dim bRetVal As Boolean
        Dim blnRefresh As Boolean
        Dim blnDataCollected As Boolean

        On Error GoTo Err_Handler

        'Note: strCollectionStatus will always be False when calling a SINGLE report,
        'but may be True or False when starting a COLLECTION of reports.

        'Set the database name as a property
        'so it will be visible from the MakeQuery routine and by the other methods.
        If ReportDatabaseUtilities.ISEmpty(m_strDBName) Then
            ' Only the first call fixes the name; later calls with a different name leave
            ' m_strDBName unchanged. The file paths below still use the strDatabaseName passed in.
            SetDBName(strDatabaseName)
        End If

        'Check the database
        If Not CheckDB(GetDataFileDB(strDatabaseName)) Then
            Exit Function
        End If

        blnRefresh = False

        bRetVal = False
        ' Reset on each call so a Yes answer from an earlier call never carries over.
        RefreshSelected = False
        Collect = False 'Assume failure.

        Dim varFilterClassName As String()
        varFilterClassName = GetFilterClassName(strReportID)

        Dim strTableNames() As String = GetTableName(strReportID)

        'Check on the status of the data collection:
        'In progress - canceled - done - error - blank (never collected yet)
        strCollectionStatus = ReportDatabaseUtilities.GetReportStatus(strReportID, GetDataFileDB(strDatabaseName), m_strDomainName, m_strHostName)

        ' A canceled run is retried only with the user's consent. With a non-zero window handle
        ' the user is asked, and Yes turns on RefreshSelected. With handle 0 the call returns
        ' False without collecting.
        If Not blnRefreshData Then
            If strCollectionStatus = "Canceled" Then
                If lngWndHandle <> 0 Then
                    'The user is asking to view a Report for which the
                    'previous attempt at data collection was CANCELED.
                    'Allow the user to decide if they wish to try to collect
                    'the data or not.
                    Dim ANS As DialogResult = MessageBox.Show("The previous data collection was canceled." & vbCrLf & "Do you want to refresh data?", "EVRENO", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                    If ANS = DialogResult.No Then
                        Exit Function
                    Else
                        RefreshSelected = True
                    End If
                Else
                    Exit Function
                End If
            End If
        End If

        ' Clearing first means the collector writes into emptied tables instead of adding to old
        ' rows. Without a refresh, a status of Done or Error returns False and keeps the existing
        ' data. Any other status, including blank, falls through and collects.
        If blnRefreshData Or RefreshSelected Then
            'Refresh data by clearing out the database prior to collecting
            RefreshData(strReportID, iReportType, GetDataFileDB(strDatabaseName), m_strDomainName, m_strHostName, varFilterClassName)
        Else
            'no need to collect the same data again if it was previously collected,
            'the user wanted to keep the old data and the old status is ok.
            If strCollectionStatus = "Done" Then
                Exit Function
            ElseIf strCollectionStatus = "Error" Then
                Exit Function

            End If
        End If

        ' Every path that reaches this line without blnRefreshData has a status other than Done.
        ' For example, status Canceled with a Yes answer arrives here after RefreshData has
        ' already run.
        If (strCollectionStatus <> "Done") Or blnRefreshData Then

            ' Deletes earlier error rows for this report that were logged under the host, this
            ' machine's COMPUTERNAME or the domain, before the new collection starts.
            ReportDatabaseUtilities.Zap("tblError", GetDataFileDB(strDatabaseName), "([Src]=" & ReportDatabaseUtilities.Quotes(m_strHostName) & " or [Src] = " & ReportDatabaseUtilities.Quotes(Environ("COMPUTERNAME")) & " or [Src] = " & ReportDatabaseUtilities.Quotes(m_strDomainName) & ") and [ReportName] =" & ReportDatabaseUtilities.Quotes(strReportID))


            ' The collector sees only what is set on it here, so every connection setting must be
            ' copied before CollectData.
            Dim objDomain As New MelteRio.Domain
            objDomain.ErrorLogFile = GetDataFileDB("EVRENOErrorLog.Log")
            objDomain.HostName = m_strHostName
            objDomain.TargetHostName = m_strTargetHostName
            objDomain.DomainName = m_strDomainName
            objDomain.ConnectAsUser = m_strConnectAsUser
            objDomain.ConnectAsPassword = m_strConnectAsPassword
            objDomain.AppPath = m_strAppPath
            'Whether report is generated from quick report.
            objDomain.IsFromQuickReport = m_bIsFromQuickReport
            'Stores Quick ReportID.
            objDomain.QuickReportID = m_strQCReportID
            objDomain.AppInstallFolderPath = m_strAppInstallFolderPath
            ' Rows are written to strTableNames(0), the report's single table. The enumeration
            ' file path is passed separately from the report database, and it is the same file
            ' that RefreshData cleans.
            objDomain.CollectData(strReportID, iReportType, _
                        varFilterClassName, _
                        GetDataFileDB("EVRENOEnum.ark"), _
                        GetDataFileDB(strDatabaseName), strTableNames(0), _
                        lngWndHandle, blnRefreshData, IsScheduleMode)
            ' Released right after the call; a fresh collector is created on each collection.
            objDomain = Nothing

            'Refresh the report's collection status
            strCollectionStatus = ReportDatabaseUtilities.GetReportStatus(strReportID, GetDataFileDB(strDatabaseName), m_strDomainName, m_strHostName)
            ' Set without checking the re-read status, so True means only that a collection was
            ' attempted.
            blnDataCollected = True
        End If

Exit_Handler:
        ' Err_Handler also resumes here, so the success and error paths both set the return value
        ' at this one point.
        Collect = blnDataCollected
        If Not IsNothing(varFilterClassName) Then
            varFilterClassName = Nothing
        End If
        If Not IsNothing(strTableNames) Then
            strTableNames = Nothing
        End If
        Exit Function
Err_Handler:
        ReportDatabaseUtilities.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "Collect")
        blnDataCollected = False
        Resume Exit_Handler

    End Function

#End Region

#Region "Function CheckDB("
    ''' <summary>
    ''' Ensures the database file exists and has every domain report table. An existing file, even
    ''' one marked read-only, hidden or system, is accepted as is and returns True without being
    ''' opened, so its tables are taken as present. A missing file is created, compacted when the
    ''' version check asks for it, and given the nine report tables plus the shared default tables.
    ''' Any error returns False.
    ''' </summary>
    Public Function CheckDB(ByVal strDBName As String) As Boolean
        On Error GoTo Err_Handler
        Dim bRetVal As Boolean
        Dim objAdoConnection As Object
        bRetVal = True


        ' Dir returns the file name when the file exists, so a non-empty trimmed result means
        ' found. The attribute mask makes hidden and system files count too.
        If Len(Trim(Dir(strDBName, FileAttribute.ReadOnly Or FileAttribute.Hidden Or FileAttribute.System))) Then
            CheckDB = bRetVal
            Exit Function
        End If

        bRetVal = False

        objAdoConnection = Nothing
        If Not ReportDatabaseUtilities.CreateMDB(strDBName) Then
            CheckDB = bRetVal
            Exit Function
        End If

        ' Each table holds DomainName, HostName and TargetHostName for scoping, then one column
        ' per display name from GetFieldsForReportID, spelled exactly as in those lists.
        ' tblDomainDelegatedPerm also has an Owner column that its field list leaves out, so that
        ' value is stored but not selected.
        If ReportDatabaseUtilities.OpenConnection(objAdoConnection, strDBName) Then

            If ReportDatabaseUtilities.CheckCurrentDBVersion(objAdoConnection, DB_INFO_EVRENO_COMPACT_DATABASE_REQD) Then
                ' Compacts the path in m_strDBName when that path is rooted, and otherwise the
                ' path passed in.
                If IsNothing(m_strDBName) OrElse Not Path.IsPathRooted(m_strDBName) Then
                    ReportDatabaseUtilities.CompactAccessDB(strDBName)
                Else
                    ReportDatabaseUtilities.CompactAccessDB(m_strDBName)
                End If
            End If

            'Create tables for the Domain report

            objAdoConnection.execute("Create table [tblDomainGeneral] ([DomainName] Text(25), [HostName] Text(255), " _
                            & " [TargetHostName] Text(255), [Object Name] Text(255), " _
                            & "[Fully qualified domain name of object] Text(255), " _
                            & "[Domain name (pre-Windows 2000)] Text(20), [DNS name] Text(255), [Description] Text(255), " _
                            & "[Domain functional level] Text(50), [Forest functional level] Text(50))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)

            objAdoConnection.execute("Create table [tblDomainManagedBy] ([DomainName] Text(25), [HostName] Text(255), " _
                            & "[TargetHostName] Text(255), [Object Name] Text(255), " _
                            & "[Fully qualified domain name of object] Text(255), " _
                            & "[Managed by] Text(255))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)

            objAdoConnection.execute("Create table [tblDomainObject] ([DomainName] Text(25), [HostName] Text(255), " _
                            & "[TargetHostName] Text(255), [Object Name] Text(255), " _
                            & "[Fully qualified domain name of object] Text(255), " _
                            & "[Object class] Text(100), [Created] Date, [Modified] Date, " _
                            & "[Original USN] Text(100), [Current USN] Text(100))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)

            objAdoConnection.execute("Create table [tblDomainGroupPolicy] ([DomainName] Text(25), [HostName] Text(255), " _
                            & "[TargetHostName] Text(255), [Object Name] Text(255), " _
                            & "[Fully qualified domain name of object] Text(255), " _
                            & "[Block Policy Inheritance] Text(6), [Group Policy Object Links] Text(255), " _
                            & "[No Override] Text(6), [Disabled] Text(6))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)

            objAdoConnection.execute("Create table [tblDomainSecurity] ([DomainName] Text(25), [HostName] Text(255), " _
                            & " [TargetHostName] Text(255), [Object Name] Text(255), " _
                            & "[Fully qualified domain name of object] Text(255), " _
                            & "[Owner] Text(255), [Name] Text(255), [Type] Text(25), " _
                            & "[Permissions] Text(255), [Inherited] Text(6), " _
                            & "[Apply To] Text(50))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)

            objAdoConnection.execute("Create table [tblDomainAuditing] ([DomainName] Text(25), [HostName] Text(255), " _
                            & " [TargetHostName] Text(255), [Object Name] Text(255), " _
                            & "[Fully qualified domain name of object] Text(255), " _
                            & "[Owner] Text(255), [Name] Text(255), [Type] Text(25), " _
                            & "[Permissions] Text(255), [Inherited] Text(6), " _
                            & "[Apply To] Text(50))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)

            objAdoConnection.execute("Create table [tblDomainDelegatedPerm] ([DomainName] Text(25), [HostName] Text(255), " _
                            & "[TargetHostName] Text(255), [Object Name] Text(255), " _
                            & "[Fully qualified domain name of object] Text(255), " _
                            & "[Owner] Text(255), [Name] Text(255), [Delegated Task] Text(120))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)


            objAdoConnection.execute("Create table [tblDomainTrust] ([DomainName] Text(25), [HostName] Text(255), " _
                            & "[TargetHostName] Text(255), [Object Name] Text(255), " _
                            & "[Fully qualified domain name of object] Text(255), " _
                            & "[Trusted/Trusting Domain(s)] Text(255), " _
                            & "[Trusted] Text(20), [Trusting] Text(20), [Trust Direction] Text(50), " _
                            & "[Trust Type] Text(50), [Trust Attributes] Text(255), " _
                            & "[Created] Date, [Modified] Date)", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)

            objAdoConnection.execute("Create table [tblDomainDomainControllers] ([DomainName] Text(25), " _
                            & "[HostName] Text(255), [TargetHostName] Text(255), [Object Name] Text(255), " _
                            & "[Fully qualified domain name of object] Text(255), " _
                            & "[Domain controller] Text(255), [Operating System] Text(150), " _
                            & "[Service Pack] Text(50), [Global Catalog] Text(6), " _
                            & "[Read-Only Domain Controller] Text(6), " _
                            & "[FSMO role(s)] Text(50), [Site Name] Text(255), " _
                            & "[IP Address] Text(30))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
            'Create the Default Tables [tblStatus], [tblADEnum], [tblError]
            ReportDatabaseUtilities.CreateDefaultTables(objAdoConnection)

            ' Reached only after every CREATE TABLE has succeeded; a failure on any of them goes
            ' to Err_Handler and returns False.
            bRetVal = True

        End If

Exit_Handler:
    ' The connection was set to Nothing before CreateMDB, so only a connection that was actually
    ' opened is closed here.
    If Not objAdoConnection Is Nothing Then
        ReportDatabaseUtilities.CloseConnection(objAdoConnection)
    End If
        CheckDB = bRetVal
    Exit Function

Err_Handler:
    bRetVal = False
    Resume Exit_Handler

End Function

#End Region

#Region "Function GetDbName"

    ''' <summary>
    ''' Returns the report database path under AppPath. When no name is cached yet, it asks
    ''' ReportDatabaseUtilities.GetReportDatabaseName for one based on HostName and ReportType and
    ''' keeps the answer. Path.Combine returns m_strDBName unchanged when it is already rooted, so a
    ''' full path set through Collect is kept as is.
    ''' </summary>
    Public Function GetDbName() As String

        If ReportDatabaseUtilities.ISEmpty(Trim(m_strDBName)) Then
            Dim strDBName As String = ""
            ReportDatabaseUtilities.GetReportDatabaseName(m_strHostName, ReportType, MODULE_NAME, String.Empty, strDBName)
            m_strDBName = strDBName
        End If
        GetDbName = Path.Combine(m_strAppPath, m_strDBName)
    End Function

#End Region

#Region "Function GetReportIDForBuiltinFilter"
    ''' --------------------------------------------------------------------------------------------------------
    ''' <summary>
    '''     Translates the specified BuiltinFilterID to a DomainReportID.
    ''' </summary>
    ''' <param name="strFilterID">[in] BuiltinFilterID</param>
    ''' <param name="strReportIDForFilter">[out] DomainReportID</param>
    ''' <returns>
    '''     True - if the ReportID is found
    '''     False - if the ReportID isn't found   
    ''' </returns>
    ''' --------------------------------------------------------------------------------------------------------
    Public Function GetReportIDForBuiltinFilter(ByVal strFilterID As String, _
                                                ByRef strReportIDForFilter As String) As Boolean
        ' Cleared first, so a False result always comes with an empty ID.
        strReportIDForFilter = String.Empty
        Dim bRetVal As Boolean = True
        Select Case strFilterID
            ''Security Full Control
            Case "SecurityFullControl"
                strReportIDForFilter = conReportDomainSecurity

            ''Audit Sucess or Audit Failure
            Case "AuditSuccess", "AuditFailure"
                strReportIDForFilter = conReportDomainAuditing

            ''Join Computer to Domain Rights
            Case "JoinComputer"
                strReportIDForFilter = conReportDomainDelegatedPermissions

            Case Else
                bRetVal = False
        End Select
        GetReportIDForBuiltinFilter = bRetVal
    End Function
#End Region

#Region "Private Function GetDataFileDB"

    ''' <summary>
    ''' Every database file the class touches is resolved through here, so AppPath must be set
    ''' first. With an empty AppPath the result is a single backslash followed by the file name,
    ''' because the last character is not a backslash.
    ''' </summary>
    Private Function GetDataFileDB(ByVal strDBFile As String) As String
        ' Adds a backslash only when AppPath lacks one. For example, "D:\Data" and "D:\Data\" both
        ' give "D:\Data\EVRENOEnum.ark".
        GetDataFileDB = m_strAppPath & IIf(Right$(m_strAppPath, 1) = "\", "", "\") & strDBFile
    End Function

#End Region

#Region "Private Function SetDBName"

    ''' <summary>
    ''' Called only from Collect, and only while no name is cached yet.
    ''' </summary>
    Private Sub SetDBName(ByRef DBName As String)
        m_strDBName = DBName
    End Sub

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Starts with a blank database name, so Collect and GetDbName will fill it, and with an
    ''' unknown report type.
    ''' </summary>
    Public Sub New()
        MyBase.new()

        m_strDBName = String.Empty  'blank Value
        m_eReportType = Support.Common.ReportTypeEnum.ReportTypeUnknown 'no value assigned to ReportType yet

    End Sub

#End Region

#Region "Property GetBuiltinReportNames"

    ''' --------------------------------------------------------------------------------------------------------
    ''' <summary>
    '''     Returns the names of Builtin reports for the selected report type.
    '''     The keys and values are separated by the character ; to be used
    '''     while populating the list box.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' --------------------------------------------------------------------------------------------------------
    Public ReadOnly Property GetBuiltinReportNames() As String()
        Get
            ' Uses the same label;ID layout as GetTabNames. The three BRDomainReportItem IDs here
            ' are the ones the builtin-report methods below recognise. The array is returned
            ' without VB6.CopyArray, but each read builds a new one.
            Dim strBRReportNameArray() As String = Nothing
            'keep tab and ID together.  Use ";" as delimiter

            ReDim strBRReportNameArray(2)
            strBRReportNameArray(0) = "List of all the Domains in a Forest and DCs in those Domains" & ";" & "BRDomainReportItem1"
            strBRReportNameArray(1) = "Whether the Domains in a forest are in Mixed Mode or Native Mode" & ";" & "BRDomainReportItem2"
            strBRReportNameArray(2) = "List of all the Domains in a Forest and their trust relationship details" & ";" & "BRDomainReportItem3"

            GetBuiltinReportNames = strBRReportNameArray
        End Get
    End Property

#End Region

#Region "Property GetReportDescription"

    ''' --------------------------------------------------------------------------------------------------------
    ''' <summary>
    '''     Returns the Description of the Builtin report selected.
    ''' </summary>
    ''' <value></value>
    ''' <param name="strReportID">[in] Builtin Report ID</param>
    ''' <returns>The Description</returns>
    ''' --------------------------------------------------------------------------------------------------------
    Public ReadOnly Property GetReportDescription(ByVal strReportID As String) As String
        Get
            ' Unknown IDs return an empty string.
            Dim strReportDescription As String = String.Empty

            Select Case strReportID
                Case "BRDomainReportItem1"
                    strReportDescription = "Displays the list of all the Domains in a forest."
                Case "BRDomainReportItem2"
                    strReportDescription = "Determines Whether the Domains in a forest are in Mixed Mode or Native Mode."
                Case "BRDomainReportItem3"
                    strReportDescription = "Displays the list of the Domains in a forest and their trust relationship details."
            End Select
            GetReportDescription = strReportDescription
        End Get
    End Property
#End Region

#Region "Builtin report item"

    ''' <summary>
    ''' Builds a filled builtin report item for strReportID into objBRItemObject, and the order of
    ''' calls matters. The object must exist before anything is set on it. Primary report IDs must
    ''' be filled before StoreDefaultFieldsForBRItemObject reads them. That step in turn sets the
    ''' table names that GetBuiltinReportSQLQuery uses later. Each step logs its exceptions instead
    ''' of throwing, so a caller may receive a partly filled item.
    ''' </summary>
    Public Sub GetBRItemObjectForSelectedBRReport(ByVal strReportID As String, ByRef objBRItemObject As Object)
        Try
            InitializeBuiltinReportObject(strReportID, objBRItemObject)
            StoreDefaultParamsForBRItemObject(objBRItemObject)
            InitParametersForBRItemObject(objBRItemObject)
            InitPrimaryReportInfoForBRItemObject(objBRItemObject)
            StoreDefaultFieldsForBRItemObject(objBRItemObject)
        Catch ex As Exception
            ReportDatabaseUtilities.WriteToLog(0, ex.Message, MODULE_NAME, "GetBRItemObjectForSelectedBRReport")
        End Try
    End Sub

    ''' <summary>
    ''' Replaces whatever objBRItemObject held with a new item. An unknown ID still creates one,
    ''' with an empty title.
    ''' </summary>
    Private Sub InitializeBuiltinReportObject(ByVal strReportID As String, ByRef objBRItemObject As Object)
        Try
            Dim strReportName As String = GetBuiltinReportTitle(strReportID)
            objBRItemObject = New BuiltinReportItem
            InitInsightReportItem(strReportName, strReportID, objBRItemObject)
        Catch ex As Exception
            ReportDatabaseUtilities.WriteToLog(0, ex.Message, MODULE_NAME, "InitializeBuiltinReportObject")
        End Try
    End Sub

    ''' <summary>
    ''' Item 1's title leaves out the domain-controller part that its list label in
    ''' GetBuiltinReportNames has; unknown IDs get an empty title.
    ''' </summary>
    Private ReadOnly Property GetBuiltinReportTitle(ByVal strReportID As String) As String
        Get
            Select Case strReportID
                Case "BRDomainReportItem1"
                    GetBuiltinReportTitle = "List of all the Domains in a Forest"
                Case "BRDomainReportItem2"
                    GetBuiltinReportTitle = "Whether the Domains in a forest are in Mixed Mode or Native Mode"
                Case "BRDomainReportItem3"
                    GetBuiltinReportTitle = "List of all the Domains in a Forest and their trust relationship details"
                Case Else
                    GetBuiltinReportTitle = ""
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Fills the item's identity and flags. The three known IDs are all non-parameterised,
    ''' non-container items with ReportType 2; an unknown ID leaves both flags False and ReportType
    ''' 0. PrimaryReportID is blanked here and filled later by InitPrimaryReportInfoForBRItemObject.
    ''' iParameterType is never assigned, so ReportItemParameterType is 0.
    ''' </summary>
    Private Sub InitInsightReportItem(ByVal strReportName As String, ByVal strReportID As String, ByRef objBRItemObject As Object)
        Dim bIsContainerSelection As Boolean
        Dim bIsParameterized As Boolean
        Dim iParameterType As Integer
        Dim iReportType As Integer
        Dim objParameterName As Object
        Dim objParameterType As Object
        Try
            objParameterName = Nothing
            objParameterType = Nothing
            If objBRItemObject IsNot Nothing Then
                Select Case strReportID
                    Case "BRDomainReportItem1", "BRDomainReportItem2", "BRDomainReportItem3"
                        bIsParameterized = False
                        bIsContainerSelection = False
                        iReportType = 2
                End Select
                GetBuiltinReportItemParameterInfo(strReportID, objParameterName, objParameterType)
                objBRItemObject.ReportID = strReportID
                objBRItemObject.ReportName = strReportName
                objBRItemObject.PrimaryReportID = String.Empty
                objBRItemObject.ReportType = iReportType
                objBRItemObject.IsParameterized = bIsParameterized
                objBRItemObject.ReportItemParameterType = iParameterType
                objBRItemObject.IsContainerSelectionBRItem = bIsContainerSelection
                objBRItemObject.ParameterName = objParameterName
                objBRItemObject.ParameterType = objParameterType
            End If
        Catch ex As Exception
            ReportDatabaseUtilities.WriteToLog(0, ex.Message, MODULE_NAME, "InitInsightReportItem")
        End Try
    End Sub

    ''' <summary>
    ''' For any non-empty ID both outputs end as Nothing; for an empty ID they keep whatever the
    ''' caller passed in.
    ''' </summary>
    Private Sub GetBuiltinReportItemParameterInfo(ByVal strReportID As String, ByRef objParameterName As Object, ByRef objParameterType As Object)
        Try
            If Not ReportDatabaseUtilities.ISEmpty(strReportID) Then
                objParameterName = Nothing
                objParameterType = Nothing
            End If
        Catch ex As Exception
            ReportDatabaseUtilities.WriteToLog(0, ex.Message, MODULE_NAME, "GetBuiltinReportItemParameterInfo")
        End Try
    End Sub

    Private Sub StoreDefaultParamsForBRItemObject(ByRef objBRItemObject As Object)
        Dim strDefaultParams As String = String.Empty
        Try
            If objBRItemObject IsNot Nothing AndAlso CBool(objBRItemObject.IsParameterized) Then
            End If
        Catch ex As Exception
            ReportDatabaseUtilities.WriteToLog(0, ex.Message, MODULE_NAME, "StoreDefaultParamsForBRItemObject")
        End Try
    End Sub

    ''' <summary>
    ''' Chains name to ID to full name. For example, BRDomainReportItem3 gives the primary name
    ''' "Trusts", the ID DomainReport8 and the full name "Domain-Trusts". For an unknown ID nothing
    ''' is set, so PrimaryReportID stays empty as InitInsightReportItem left it. Late-bound access
    ''' on a Nothing item throws, and the exception is logged.
    ''' </summary>
    Private Sub InitPrimaryReportInfoForBRItemObject(ByRef objBRItemObject As Object)
        Dim objPrimaryReportFullNames As Object
        Dim objPrimaryReportIDs As Object
        Dim objPrimaryReportNames As Object = Nothing
        objPrimaryReportIDs = Nothing
        objPrimaryReportFullNames = Nothing
        Try
            If GetPrimaryReportNameForBRItem(objBRItemObject.ReportID, objPrimaryReportNames) Then
                GetPrimaryReportIDsForNames(objPrimaryReportNames, objPrimaryReportIDs)
                objBRItemObject.PrimaryReportID = objPrimaryReportIDs
                GetPrimaryReportFullNames(objPrimaryReportIDs, objPrimaryReportFullNames)
                objBRItemObject.PrimaryReportFullName = objPrimaryReportFullNames
            End If
        Catch ex As Exception
            ReportDatabaseUtilities.WriteToLog(0, ex.Message, MODULE_NAME, "InitPrimaryReportInfoForBRItemObject")
        Finally
            objPrimaryReportNames = Nothing
            objPrimaryReportIDs = Nothing
            objPrimaryReportFullNames = Nothing
        End Try
    End Sub

    Private Sub GetPrimaryReportIDsForNames(ByRef objReportNames As Object, ByRef objReportIDs As Object)
        If Not IsNothing(objReportIDs) Then
            objReportIDs = Nothing
        End If
        If Not IsNothing(objReportNames) Then
            ' objReportIDs is declared Object, so ReDim makes it an Object array with the same
            ' bounds as the names array.
            ReDim objReportIDs(UBound(objReportNames))
            Dim iIndex As Short
            Dim strReportID As String
            Dim strReportName As String
            For iIndex = 0 To UBound(objReportNames)
                strReportName = objReportNames(iIndex)
                ' Names that GetReportIDFromTabName does not recognise map to an empty string.
                strReportID = GetReportIDFromTabName(objReportNames(iIndex))
                objReportIDs(iIndex) = strReportID
            Next
        End If
    End Sub

    ''' <summary>
    ''' Builds an array parallel to the IDs, with each ID replaced by its full name from
    ''' GetExcelWorksheetName.
    ''' </summary>
    Private Sub GetPrimaryReportFullNames(ByRef objReportIDs As Object, ByRef objReportFullNames As Object)
        If Not IsNothing(objReportFullNames) Then
            objReportFullNames = Nothing
        End If
        If Not IsNothing(objReportIDs) Then
            ReDim objReportFullNames(UBound(objReportIDs))
            Dim iIndex As Short
            Dim strFullName As String
            Dim strReportID As String
            For iIndex = 0 To UBound(objReportIDs)
                strReportID = objReportIDs(iIndex)
                strFullName = GetExcelWorksheetName(strReportID)
                objReportFullNames(iIndex) = strFullName
            Next
        End If
    End Sub

    ''' <summary>
    ''' Accepts a padded tab label such as " Managed By" as well as a full name such as
    ''' "Domain-Managed By". Trimming removes the space, and everything up to the first hyphen is
    ''' dropped. For example, "Domain-Domain Controllers" becomes "Domain Controllers" and maps to
    ''' DomainReport9. Unmatched names give an empty string.
    ''' </summary>
    Private ReadOnly Property GetReportIDFromTabName(ByVal strTabName As String) As String
        Get
            Dim strReportID As String = String.Empty
            Dim strName As String = Trim(strTabName)
            If InStr(strName, "-") <> 0 Then
                strName = Mid(strName, InStr(strName, "-") + 1)
            End If
            Select Case strName
                Case "General"
                    strReportID = conReportDomainGeneral
                Case "Managed By"
                    strReportID = conReportDomainManagedBy
                Case "Object"
                    strReportID = conReportDomainObject
                Case "Security"
                    strReportID = conReportDomainSecurity
                Case "Auditing"
                    strReportID = conReportDomainAuditing
                Case "Group Policy"
                    strReportID = conReportDomainGroupPolicy
                Case "Delegated Permissions"
                    strReportID = conReportDomainDelegatedPermissions
                Case "Trusts"
                    strReportID = conReportDomainTrusts
                Case "Domain Controllers"
                    strReportID = conReportDomainDomainControllers
            End Select
            GetReportIDFromTabName = strReportID
        End Get
    End Property

    ''' <summary>
    ''' Each builtin item has exactly one primary report, named by its tab label. For unknown IDs it
    ''' returns False and leaves objReportNames as Nothing.
    ''' </summary>
    Private Function GetPrimaryReportNameForBRItem(ByVal strReportID As String, ByRef objReportNames As Object) As Boolean
        Dim bRetVal As Boolean = True
        If Not IsNothing(objReportNames) Then
            objReportNames = Nothing
        End If
        Try
            Select Case strReportID
                Case "BRDomainReportItem1"
                    ReDim objReportNames(0)
                    objReportNames(0) = "Domain Controllers"
                Case "BRDomainReportItem2"
                    ReDim objReportNames(0)
                    objReportNames(0) = "General"
                Case "BRDomainReportItem3"
                    ReDim objReportNames(0)
                    objReportNames(0) = "Trusts"
                Case Else
                    bRetVal = False
            End Select
            GetPrimaryReportNameForBRItem = bRetVal
        Catch ex As Exception
            ReportDatabaseUtilities.WriteToLog(0, ex.Message, MODULE_NAME, "GetPrimaryReportNameForBRItem")
        End Try
    End Function

    ''' <summary>
    ''' Reads PrimaryReportID, so InitPrimaryReportInfoForBRItemObject must run first. It stores the
    ''' full field arrays as DefaultFields, the narrower builtin list as DefaultSelectFields and the
    ''' table names as PrimaryReportTableName. It then writes the bracketed, comma-joined fields to
    ''' a separate database under this module's name. For BRDomainReportItem3 the string lists all
    ''' ten Trusts columns, from "[Object Name]" to "[Modified]".
    ''' </summary>
    Private Sub StoreDefaultFieldsForBRItemObject(ByRef objBRItemObject As Object)
        Dim iField As Integer
        Dim iReport As Integer
        Dim iMaxField As Integer
        Dim objDefaultFields As Object = Nothing
        Dim objTableNames As Object = Nothing
        Dim strDefaultFields As String = String.Empty
        Try
            Dim strReportID As String
            Dim objFields As Object
            GetDefaultFieldsForIDs(objBRItemObject.PrimaryReportID, objDefaultFields)
            objBRItemObject.DefaultFields = objDefaultFields
            objBRItemObject.DefaultSelectFields = GetDefaultSelectFields(objBRItemObject.ReportID)
            GetTableNamesForIDs(objBRItemObject.PrimaryReportID, objTableNames)
            objBRItemObject.PrimaryReportTableName = objTableNames
            strReportID = objBRItemObject.ReportID
            ' Each known item has one primary report, so the outer loop runs once and the string
            ' holds a single report's fields.
            For iReport = 0 To UBound(objDefaultFields)
                objFields = objDefaultFields(iReport)
                If Not IsNothing(objFields) Then
                    iMaxField = UBound(objFields)
                    For iField = 0 To iMaxField
                        strDefaultFields = strDefaultFields & "[" & objFields(iField) & "]"
                        If iField < iMaxField Then
                            strDefaultFields = strDefaultFields & ","
                        End If
                    Next
                End If
            Next
            ' The target file is resolved under AppPath like every other database, and the fields
            ' are keyed by the builtin item ID.
            ReportDatabaseUtilities.StoreBRItemDefaultFieldsInDB(GetDataFileDB("ARKADBRRpt.ark"), strReportID, MODULE_NAME, strDefaultFields)
        Catch ex As Exception
            ReportDatabaseUtilities.WriteToLog(0, ex.Message, MODULE_NAME, "StoreDefaultFieldsForBRItemObject")
        Finally
            objDefaultFields = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Takes one table per ID, from element 0 of GetTableName. A Nothing ID array makes UBound
    ''' throw, and that exception is caught and logged.
    ''' </summary>
    Private Sub GetTableNamesForIDs(ByVal objReportIDs As Object, ByRef objTableNames As Object)
        If Not ReportDatabaseUtilities.ISEmpty(objTableNames) Then
            objTableNames = Nothing
        End If
        Dim iIndex As Integer
        Try
            ReDim objTableNames(UBound(objReportIDs))
            For iIndex = 0 To UBound(objReportIDs)
                objTableNames(iIndex) = GetTableName(objReportIDs(iIndex))(0)
            Next
        Catch ex As Exception
            ReportDatabaseUtilities.WriteToLog(0, ex.Message, MODULE_NAME, "GetTableNamesForIDs")
        End Try
    End Sub

    ''' <summary>
    ''' Each element is the whole field array of one report, so the result is an array of arrays
    ''' indexed like the ID array.
    ''' </summary>
    Private Sub GetDefaultFieldsForIDs(ByVal objReportIDs As Object, ByRef objDefaultFields As Object)
        If Not ReportDatabaseUtilities.ISEmpty(objDefaultFields) Then
            objDefaultFields = Nothing
        End If
        Dim iIndex As Integer
        Try
            ReDim objDefaultFields(UBound(objReportIDs))
            For iIndex = 0 To UBound(objReportIDs)
                objDefaultFields(iIndex) = GetAllFields(objReportIDs(iIndex), -1)
            Next
        Catch ex As Exception
            ReportDatabaseUtilities.WriteToLog(0, ex.Message, MODULE_NAME, "GetDefaultFieldsForIDs")
        End Try
    End Sub

    ''' <summary>
    ''' Returns False for every ID: the three known ones explicitly, and any other through the
    ''' Boolean default.
    ''' </summary>
    Public Function IsParameterisedBRItem(ByVal strReportID As String) As Boolean
        Dim bRetVal As Boolean
        Try
            Select Case strReportID
                Case "BRDomainReportItem1", "BRDomainReportItem2", "BRDomainReportItem3"
                    bRetVal = False
            End Select
            IsParameterisedBRItem = bRetVal
        Catch ex As Exception
            ReportDatabaseUtilities.WriteToLog(0, ex.Message, MODULE_NAME, "IsParameterisedBRItem")
        End Try
    End Function

    ''' <summary>
    ''' Returns False for every ID.
    ''' </summary>
    Public Function IsContainerSelectionBRItem(ByVal strReportID As String) As Boolean
        Try
            Dim bRetVal As Boolean = False
            IsContainerSelectionBRItem = bRetVal
        Catch ex As Exception
            ReportDatabaseUtilities.WriteToLog(0, ex.Message, MODULE_NAME, "IsContainerSelectionBRItem")
        End Try
    End Function

    Private Sub InitParametersForBRItemObject(ByRef objBRItem As BuiltinReportItem)
        Dim objParameters As Object = Nothing
        If Not IsNothing(objBRItem) AndAlso objBRItem.IsParameterized Then
        End If
    End Sub

    ''' <summary>
    ''' The subset of each primary report's fields that is shown by default. Items 1 and 2 use the
    ''' full Domain Controllers and General lists, while item 3 drops Created and Modified from the
    ''' Trusts list. Unknown IDs return an empty string rather than an array.
    ''' </summary>
    Private ReadOnly Property GetDefaultSelectFields(ByVal objReportID As Object) As Object
        Get
            Select Case objReportID
                Case "BRDomainReportItem1"
                    GetDefaultSelectFields = New Object() {"Object Name", "Fully qualified domain name of object", "Domain controller", "Global Catalog", "Read-Only Domain Controller", "Site Name", "Operating System", "Service Pack", "FSMO role(s)", "IP Address"}
                Case "BRDomainReportItem2"
                    GetDefaultSelectFields = New Object() {"Object Name", "Fully qualified domain name of object", "Domain name (pre-Windows 2000)", "DNS name", "Description", "Domain functional level", "Forest functional level"}
                Case "BRDomainReportItem3"
                    GetDefaultSelectFields = New Object() {"Object Name", "Fully qualified domain name of object", "Trusted/Trusting Domain(s)", "Trusted", "Trusting", "Trust Direction", "Trust Type", "Trust Attributes"}
                Case Else
                    GetDefaultSelectFields = ""
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Builds the SELECT for an item prepared by GetBRItemObjectForSelectedBRReport, reading from
    ''' its first primary table. ReportDatabaseUtilities.GetConsolidatedFieldsForBuiltinReport
    ''' supplies the field list, using strBRParametersDBName. Unlike From, rows are always scoped to
    ''' both domain and host. For item 3 the text is "SELECT &lt;fields&gt; FROM tblDomainTrust
    ''' WHERE [DomainName] = ... AND [HostName] = ...". Unknown IDs return an empty string.
    ''' </summary>
    Public Function GetBuiltinReportSQLQuery(ByVal strDomain As String, ByVal strHost As String, ByVal strBRParametersDBName As String, ByRef objBRItemObject As Object) As String
        Dim strSelect As String = ""
        Dim strWhere As String = ""
        Dim strGroupBy As String = ""
        Dim strOrderBy As String = ""
        Dim strQuery As String = ""
        Dim strFields As String = ""
        Dim objParameters As Object = Nothing
        ' Read late-bound from the item. PrimaryReportTableName must already be set, or the
        ' indexing below fails.
        Dim objTableNames As Object = objBRItemObject.PrimaryReportTableName
        Dim objPrimaryReportIDs As Object = objBRItemObject.PrimaryReportID
        Dim strReportID As String = objBRItemObject.ReportID

        Select Case strReportID
            Case "BRDomainReportItem1"
                ReportDatabaseUtilities.GetConsolidatedFieldsForBuiltinReport(strReportID, strBRParametersDBName, strFields)
                strSelect = "SELECT " & strFields & " FROM " & objTableNames(0)
                strWhere = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomain) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHost)
            Case "BRDomainReportItem2"
                ReportDatabaseUtilities.GetConsolidatedFieldsForBuiltinReport(strReportID, strBRParametersDBName, strFields)
                strSelect = "SELECT " & strFields & " FROM " & objTableNames(0)
                strWhere = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomain) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHost)
            Case "BRDomainReportItem3"
                ReportDatabaseUtilities.GetConsolidatedFieldsForBuiltinReport(strReportID, strBRParametersDBName, strFields)
                strSelect = "SELECT " & strFields & " FROM " & objTableNames(0)
                strWhere = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomain) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHost)
        End Select

        If Not ReportDatabaseUtilities.ISEmpty(strSelect) Then
            ' The pieces are joined with single spaces, so the empty GROUP BY and ORDER BY parts
            ' leave trailing spaces after the WHERE clause.
            strQuery = strSelect & Space(1) & strWhere & Space(1) & strGroupBy & Space(1) & strOrderBy
        End If
        GetBuiltinReportSQLQuery = strQuery
    End Function

    ''' <summary>
    ''' Slot positions for the FSMO role classes in GetFilterClassName; each is offset by one there
    ''' because slot 0 holds NTDSServer.
    ''' </summary>
    Private Enum FsmoFilterIndex As Integer
        FSMOFilterArrayIndexRIDMaster = 0
        FSMOFilterArrayIndexPDCEmulator = 1
        FSMOFilterArrayIndexInfrastructureMaster = 2
        FSMOFilterArrayIndexSchemaMaster = 3
        FSMOFilterArrayIndexDomainNamingMaster = 4
    End Enum

#End Region

End Class
