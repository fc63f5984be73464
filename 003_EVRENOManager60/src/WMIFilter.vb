' Describes the WMI filter reports to a reporting host and drives their data collection into an
' Access database. A report ID, taken from the part after ';' in a GetTabNames entry, selects the
' field list, table, filter and sort order. Query combines Fields, From and OrderBy into one SQL
' statement. Report type 3 adds a [Domain Name] column and drops the [DomainName] filter. Callers
' set the connection properties before Collect. Collect creates the database through CheckDB if it
' is missing, reads the stored status, may clear old rows through RefreshData, and hands the work
' to a MelteRio.WMIFilter collector.
Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports Microsoft.VisualBasic.Compatibility
Imports System.DirectoryServices
Imports System.Windows.Forms
Imports EvrenoReporting
<System.Runtime.InteropServices.ProgId("WMIFilter_NET.WMIFilter")> _
Public Class WMIFilter
#Region "Declarations"
    ''' <summary>
    ''' Report IDs, one per tab. Each ID is a key in the Select Case of getReportTab, GetFieldNames,
    ''' From, GetTableName and GetReportName, so adding a tab needs a case in each of them.
    ''' </summary>
    Private Const strWMIFilterGenReportID As String = "WMIFilterReport1"
    Private Const strWMIFilterQueriesReportID As String = "WMIFilterReport2"
    Private Const strWMIFilterSecurityReportID As String = "WMIFilterReport3"
    Private Const strWMIFilterAuditingReportID As String = "WMIFilterReport4"
    Private Const strWMIFilterDeletedReportID As String = "WMIFilterReport5"

    ''' <summary>
    ''' Returned by both filter-class properties, written as the source name in error log entries,
    ''' and used as the [ClassName] key when enumeration cache rows are cleared.
    ''' </summary>
    Private Const strWMIFilterClassName As String = "WMIFilter"

    Private Const strWMIFilterComClassName As String = "WMIFilter"
    Private Const strWMIFilterDisplayName As String = "WMI Filter"
    Private Const strDBName As String = "EVRENOWmifilters.ark"

    'Local Variables to hold property value
    Private mAppPath As String
    ''' <summary>
    ''' Connection settings stored by the write-only properties. Collect passes each one to the
    ''' collector, and From uses host and domain as its [HostName] and [DomainName] filters.
    ''' </summary>
    Private mConnectAsUser As String
    Private mDomainName As String
    Private mConnectAsPassword As String
    Private mHostName As String
    ''' <summary>
    ''' Empty until Collect stores its database argument through SetDBName or GetDbName looks a name
    ''' up. After that it is never replaced.
    ''' </summary>
    Private m_DBName As String = String.Empty
    ''' <summary>
    ''' Read and written only through m_ReportType1. GetDbName passes it when it asks for a database
    ''' name.
    ''' </summary>
    Private m_ReportType As EVRENOManager60.Support.Common.ReportTypeEnum
    Private m_blnCancelled As Boolean
    Private m_targethostname As String
    Private m_InstallFolderPath As String
    Private m_IsFromQuickReport As Boolean
    Private m_QuickReportID As String

#End Region

    ''' <summary>
    ''' Marks the report type as unknown, so the first Collect call adopts the type it is given.
    ''' </summary>
    Public Sub New()
        Me.m_ReportType1 = EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeUnknown
    End Sub

#Region "Object Properties"

    ''' <summary>
    ''' This value and the next three are only stored here and handed unchanged to the collector in
    ''' Collect.
    ''' </summary>
    Public Property AppInstallFolderPath() As String
        Get
            AppInstallFolderPath = m_InstallFolderPath
        End Get
        Set(ByVal value As String)
            m_InstallFolderPath = value
        End Set
    End Property

    Public Property IsFromQuickReport() As Boolean
        Get
            IsFromQuickReport = m_IsFromQuickReport
        End Get
        Set(ByVal value As Boolean)
            m_IsFromQuickReport = value
        End Set
    End Property

    Public Property QuickReportID() As String
        Get
            QuickReportID = m_QuickReportID
        End Get
        Set(ByVal value As String)
            m_QuickReportID = value
        End Set
    End Property


    Public Property TargetHostName() As String
        Get
            TargetHostName = m_targethostname
        End Get
        Set(ByVal value As String)
            m_targethostname = value
        End Set
    End Property
    ''' <summary>
    ''' Default property. The report ID is ignored, and every ID, known or not, maps to the single
    ''' WMIFilter class name.
    ''' </summary>
    Default Public ReadOnly Property GetFilterClassName(ByVal strReportID As String) As String
        Get

            Dim strFilterClassName As String
            strFilterClassName = strWMIFilterClassName
            GetFilterClassName = strFilterClassName
        End Get
    End Property

    Public Property AppPath() As String
        Get
            ' Used to get module level variable value
            AppPath = mAppPath

        End Get
        Set(ByVal Value As String)
            ' Used to set module level variable value
            mAppPath = Value
            ' Also updates the shared EvrenoConstants.gstrAppPath, so anything reading that global
            ' sees the last path set on any instance. GetDBFullPath builds every database path
            ' from AppPath; if AppPath is empty, each path becomes "\" followed by the file name.
            EvrenoConstants.gstrAppPath = Value
        End Set
    End Property
    ''' <summary>
    ''' These values are never read back from outside; only From, GetDbName and Collect use them.
    ''' </summary>
    WriteOnly Property HostName() As String
        Set(ByVal Value As String)
            mHostName = Value
        End Set
    End Property
    WriteOnly Property ConnectAsPassword() As String
        Set(ByVal Value As String)
            mConnectAsPassword = Value
        End Set
    End Property
    WriteOnly Property DomainName() As String
        Set(ByVal Value As String)
            mDomainName = Value
        End Set
    End Property
    WriteOnly Property ConnectAsUser() As String
        Set(ByVal Value As String)
            mConnectAsUser = Value
        End Set
    End Property
#End Region

#Region "Quick Reports"

#Region "reporttab"

    ''' <summary>
    ''' Trims the tab caption and maps it to its report ID. An unknown caption returns an empty
    ''' string, which matches no case in the members below.
    ''' </summary>
    Private Function getReportTab(ByVal strtemp As String) As String

        Dim tempstr As String
        Dim strGetReportTab As String
        strGetReportTab = String.Empty
        tempstr = Trim(strtemp)
        Select Case tempstr

            Case "General"
                strGetReportTab = strWMIFilterGenReportID
            Case "Queries"
                strGetReportTab = strWMIFilterQueriesReportID
            Case "Security"
                strGetReportTab = strWMIFilterSecurityReportID
            Case "Auditing"
                strGetReportTab = strWMIFilterAuditingReportID
            Case "Deleted Objects"
                strGetReportTab = strWMIFilterDeletedReportID

        End Select


        Return (strGetReportTab)

    End Function
#End Region

#Region " GetTabNames "

    ' ** to return the array of  TabName For each group of reports 
    ' ** e.g. for all user related reports array will conatain names
    ' ** like 'BasicAttribute,AccountInfo,Organization' etc
    Public ReadOnly Property GetTabNames(Optional ByVal ListOption As Short = 0) As String()
        Get
            Dim strarrNames() As String
            Dim intcount As Short

            ' Options 0 and 3 list all five tabs, while option 2 leaves out Deleted Objects. No
            ' other option fills the array.
            Select Case ListOption
                Case 0, 3
                    ReDim strarrNames(4)
                    strarrNames(0) = "General"
                    strarrNames(1) = "Queries"
                    strarrNames(2) = "Security"
                    strarrNames(3) = "Auditing"
                    strarrNames(4) = "Deleted Objects"
                Case 2
                    ReDim strarrNames(3)
                    strarrNames(0) = "General"
                    strarrNames(1) = "Queries"
                    strarrNames(2) = "Security"
                    strarrNames(3) = "Auditing"
            End Select


            Dim i As Int32 = 0

            ' Appends each tab's report ID after a ';'. For example, "Queries" becomes
            ' "Queries;WMIFilterReport2", and "Deleted Objects" becomes "Deleted
            ' Objects;WMIFilterReport5".
            For intcount = i To UBound(strarrNames)
                Dim strReportId As String = getReportTab(Trim(strarrNames(intcount)))
                strarrNames(intcount) = strarrNames(intcount) & ";" & strReportId
            Next intcount
            Return CType(VB6.CopyArray(strarrNames), String())
        End Get
    End Property

#End Region

#Region "GetPermissionsReportFilterClassName"

    ReadOnly Property GetPermissionsReportFilterClassName(ByVal strReportID As String) As String
        Get
            Dim strFilterClassName As String
            strFilterClassName = strWMIFilterClassName
            GetPermissionsReportFilterClassName = strFilterClassName
        End Get
    End Property

#End Region
#Region "GetAllFields"
    ReadOnly Property GetAllFields(ByVal strReportID As String, Optional ByVal iReportType As Short = -1) As Object
        Get
            ' *****************************************************************************************************
            ' * To return the Names of fields to be displayed for the report
            ' * This  procedure joins the fields in the FieldNames array
            ' * & returns the names of fields to display in the report
            ' *****************************************************************************************************
            Dim varReturn As Object
            Dim i As Short
            Dim arrCurFields As Object
            Dim arrAllFields As Object
            varReturn = Nothing
            arrAllFields = GetFieldNames(strReportID)
            ' Report type 3 puts a Domain Name column ahead of the report's own fields; for the
            ' same type, From and RefreshData drop their domain filter. Mid strips the brackets:
            ' "[Domain Name]" has 13 characters, and taking 11 from position 2 leaves "Domain
            ' Name". An unknown report ID gives Nothing here, so nothing is prefixed.
            If iReportType = 3 Then
                If Not IsNothing(arrAllFields) Then
                    ReDim arrCurFields(UBound(arrAllFields) + 1)
                    arrCurFields(0) = Mid("[Domain Name]", 2, Len("[Domain Name]") - 2)
                    For i = 0 To UBound(arrAllFields)
                        arrCurFields(i + 1) = arrAllFields(i)
                    Next i
                    varReturn = arrCurFields
                End If
            Else
                ' Any other type, including the default -1, returns the report's own list
                ' unchanged, or Nothing for an unknown ID.
                varReturn = arrAllFields
            End If
            GetAllFields = varReturn
        End Get
    End Property
#End Region

#Region "Fields"

    ''' <summary>
    ''' Wraps each field in brackets and joins them with commas and no spaces. For example, the
    ''' Queries report gives "[Object Name],[Unique ID],[Fully qualified domain name of
    ''' object],[Namespace],[Query]". With type 3 it starts with "[Domain Name],". An unknown ID
    ''' gives an empty string.
    ''' </summary>
    ReadOnly Property Fields(ByVal strReportID As String, Optional ByVal iReportType As Short = -1) As String
        Get
            Dim i As Short
            Dim UB As Short

            Dim varallfields As Object

            Dim strFields As String = ""
            varallfields = GetAllFields(strReportID, iReportType)
            If Not IsNothing(varallfields) Then
                UB = UBound(varallfields)
                For i = 0 To UB
                    strFields = strFields & "[" & varallfields(i) & "]"
                    If i < UBound(varallfields) Then
                        strFields = strFields & ","
                    End If
                Next i
            End If
            Fields = strFields
        End Get
    End Property

#End Region

#Region "From"

    ''' <summary>
    ''' Builds the FROM and WHERE part with a leading space, so Query can append it straight after
    ''' the field list. Every report is filtered by the stored host name, and every type except 3
    ''' also by the stored domain. An unknown ID returns an empty string, with no WHERE clause.
    ''' </summary>
    ReadOnly Property From(ByVal strReportID As String, Optional ByVal iReportType As Short = -1) As String
        Get
            ' ******************************************************************************
            ' * Returns the data source (physical table) for each report
            ' ******************************************************************************
            Dim strFrom As String = ""
            Dim strTemp As String = strReportID
            Select Case strTemp
                Case strWMIFilterGenReportID
                    strFrom = " From [tblWMIFilterGeneral] where [HostName] = " & ReportDatabaseUtilities.Quotes(mHostName)
                Case strWMIFilterQueriesReportID
                    strFrom = " From [tblWMIFilterQueries] where [HostName] = " & ReportDatabaseUtilities.Quotes(mHostName)
                Case strWMIFilterSecurityReportID
                    strFrom = " From [tblWMIFilterSecurity] where [HostName] = " & ReportDatabaseUtilities.Quotes(mHostName)
                Case strWMIFilterAuditingReportID
                    strFrom = " From [tblWMIFilterAuditing] where [HostName] = " & ReportDatabaseUtilities.Quotes(mHostName)
                Case strWMIFilterDeletedReportID
                    strFrom = " From [tblWMIFilterDeletedObjects] where [HostName] = " & ReportDatabaseUtilities.Quotes(mHostName)
            End Select
            If Not String.IsNullOrEmpty(strFrom) Then
                If iReportType <> 3 Then
                    strFrom = strFrom & " AND [DomainName] = " & ReportDatabaseUtilities.Quotes(mDomainName)
                End If
            End If
            From = strFrom
        End Get
    End Property

#End Region

#Region "OrderBy"

    ''' <summary>
    ''' Only the Security and Auditing reports are sorted, by [OBJECT NAME] then [NAME]. For type 3
    ''' the domain comes first, giving " ORDER BY [Domain Name], [OBJECT NAME], [NAME]". The other
    ''' reports return an empty string even for type 3, because strSort is used only when strOrderBy
    ''' is set.
    ''' </summary>
    ReadOnly Property OrderBy(ByVal strReportID As String, Optional ByVal iReportType As Short = -1) As String
        Get
            Dim strSort As String = ""
            OrderBy = String.Empty
            Dim strOrderBy As String = String.Empty
            If iReportType = 3 Then
                strSort = "[Domain Name], "
            End If
            Dim strTemp As String = strReportID
            Select Case strTemp
                Case strWMIFilterSecurityReportID
                    strOrderBy = "[OBJECT NAME], [NAME]"
                Case strWMIFilterAuditingReportID
                    strOrderBy = "[OBJECT NAME], [NAME]"
            End Select
            If Not String.IsNullOrEmpty(strOrderBy) Then
                OrderBy = " ORDER BY " & strSort & strOrderBy
            End If
        End Get
    End Property

#End Region

#Region "Query"
    ReadOnly Property Query(ByVal strReportID As String, Optional ByVal iReportType As Short = -1) As String
        Get
            ' ******************************************************************************
            ' * Returns the query to be run to display the report
            ' ******************************************************************************
            Dim strQuery As String = String.Empty
            Dim strFields, strFrom, strOrderBy As String
            strFields = Fields(strReportID, iReportType)
            strFrom = From(strReportID, iReportType)
            ' The report type is passed on, so type 3 orders by [Domain Name] first.
            strOrderBy = OrderBy(strReportID, iReportType)
            ' A statement is produced only when both the field list and the FROM part exist, so an
            ' unknown ID yields an empty query rather than a partial one. The ORDER BY part is
            ' optional and may be empty.
            If Not String.IsNullOrEmpty(strFields) And Not String.IsNullOrEmpty(strFrom) Then
                strQuery = "Select " & strFields & strFrom & strOrderBy
            End If
            Query = strQuery
        End Get
    End Property
#End Region

#Region "DefaultQuery"

    ReadOnly Property DefaultQuery(ByVal strReportID As String, Optional ByVal iReportType As Short = -1) As String
        Get
            ' ******************************************************************************
            ' * Returns the query to be run to display the report if no query exists
            ' ******************************************************************************
            Dim strQuery As String = String.Empty

            ' Unlike Query, this skips the emptiness check and adds no ORDER BY. For an unknown ID
            ' it returns just "Select ".
            strQuery = "Select " & Fields(strReportID, iReportType) & From(strReportID, iReportType)
            DefaultQuery = strQuery
        End Get
    End Property

#End Region

#Region "GetTableName"
    ''' <summary>
    ''' Returns a one-element array holding the report's table, which matches a table created by
    ''' CheckDB. For an unknown ID the single element stays Nothing, but the array itself is still
    ''' returned.
    ''' </summary>
    ReadOnly Property [GetTableName](ByVal strReportID As String) As String()
        Get
            Dim arrTableNames(0) As String
            Dim strTemp As String = strReportID
            Select Case strTemp
                Case strWMIFilterGenReportID
                    arrTableNames(0) = "tblWMIFilterGeneral"
                Case strWMIFilterQueriesReportID
                    arrTableNames(0) = "tblWMIFilterQueries"
                Case strWMIFilterSecurityReportID
                    arrTableNames(0) = "tblWMIFilterSecurity"
                Case strWMIFilterAuditingReportID
                    arrTableNames(0) = "tblWMIFilterAuditing"
                Case strWMIFilterDeletedReportID
                    arrTableNames(0) = "tblWMIFilterDeletedObjects"
            End Select
            [GetTableName] = CType(VB6.CopyArray(arrTableNames), String())

        End Get
    End Property
#End Region

#Region "RefreshData"
    ''' <summary>
    ''' Private wrapper over m_ReportType. The constructor, Collect and GetDbName all go through it
    ''' rather than the field, except for the test in Collect.
    ''' </summary>
    Private Property m_ReportType1() As EVRENOManager60.Support.Common.ReportTypeEnum
        Get
            m_ReportType1 = m_ReportType
        End Get
        Set(ByVal Value As EVRENOManager60.Support.Common.ReportTypeEnum)
            m_ReportType = Value
        End Set
    End Property
    Private Property m_blnCancelled1() As Boolean
        Get
            m_blnCancelled1 = m_blnCancelled
        End Get
        Set(ByVal Value As Boolean)
            m_blnCancelled = Value
        End Set
    End Property

    ''' <summary>
    ''' Clears the stored rows for one report so that Collect can gather them again. It deletes from
    ''' the report's table, from tblStatus, and from the tblADEnum cache. The ByRef arguments are
    ''' only read. Collect calls it with the full database path and the class-name constant as
    ''' varFilterClassName.
    ''' </summary>
    Public Function RefreshData(ByRef strReportID As String, ByRef iReportType As Short, ByRef strDatabaseName As String, ByRef strTargetDomain As String, ByRef strTargetHost As String, ByRef varFilterClassName As Object) As Boolean
        ' ******************************************************************************
        ' * Deletes all the records related to the specific report in its relevant table before refreshing the data
        ' ******************************************************************************
        On Error GoTo ErrHandler1
        Dim i As Short
        Dim blnBoolean As Boolean
        Dim strWhr As String
        Dim strTableNames() As String = Nothing
        ' If either the report ID or the database name is empty, nothing is deleted and False is
        ' returned.
        If Not String.IsNullOrEmpty(strReportID) And Not String.IsNullOrEmpty(strDatabaseName) Then
            strTableNames = GetTableName(strReportID)
            ' Rows are matched by host, and for every type except 3 also by domain. With host H
            ' and domain D this gives "[HostName] = " and the quoted H, then " AND [DomainName] =
            ' " and the quoted D. For type 3 only the host part remains.
            strWhr = "[HostName] = " & ReportDatabaseUtilities.Quotes(strTargetHost)
            If iReportType <> 3 Then
                strWhr = strWhr & " AND [DomainName] = " & ReportDatabaseUtilities.Quotes(strTargetDomain)
            End If
            For i = 0 To UBound(strTableNames)
                ReportDatabaseUtilities.Zap(strTableNames(i), strDatabaseName, strWhr)
            Next i
            ' The status row is always matched on domain, host and report ID, whatever the report
            ' type, so Collect's next GetReportStatus call no longer finds the old status.
            ReportDatabaseUtilities.Zap("tblStatus", strDatabaseName, "[DomainName]=" & ReportDatabaseUtilities.Quotes(strTargetDomain) & " And [HostName]=" & ReportDatabaseUtilities.Quotes(strTargetHost) & " And [ReportID]=" & ReportDatabaseUtilities.Quotes(strReportID))
            ' Cached enumeration rows live in EVRENOEnum.ark, a separate file from the report
            ' database. They are cleared per host and class, so they are enumerated again.
            ReportDatabaseUtilities.Zap("tblADEnum", GetDBFullPath("EVRENOEnum.ark"), "[HostName] =" & ReportDatabaseUtilities.Quotes(strTargetHost) & " and [ClassName] = " & ReportDatabaseUtilities.Quotes(varFilterClassName))
            blnBoolean = True
        End If
ErrHandler:
        If Not IsNothing(strTableNames) Then
            Erase strTableNames
        End If
        RefreshData = blnBoolean
        Exit Function
' Any failure in the deletes is logged under the class name and "RefreshData", and the cleanup
' then returns False.
ErrHandler1:
        Call ReportDatabaseUtilities.WriteToLog(Err.Number, Err.Description, strWMIFilterClassName, "RefreshData")
        blnBoolean = False
        Resume ErrHandler
    End Function
#End Region

#Region "GetFieldNames"
    ''' <summary>
    ''' The names match columns that CheckDB creates in each report's table, and Fields wraps them
    ''' in brackets for the SQL. Security and Auditing share one list, and Deleted Objects uses
    ''' Object GUID in place of Unique ID.
    ''' </summary>
    Private Function GetFieldNames(ByVal strReportID As String) As Object
        ' *****************************************************************************************************
        ' * To return the Names of field for the report
        ' *****************************************************************************************************
        Dim arrFields As Object
        Dim strTemp As String
        arrFields = Nothing
        strTemp = strReportID
        Select Case strTemp
            Case strWMIFilterGenReportID
                arrFields = New Object() {"Object Name", "Unique ID", "Fully qualified domain name of object", "Description", "Author", "Created", "Modified", "Linked GPO", "Linked GPO FQDN"}
            Case strWMIFilterQueriesReportID
                arrFields = New Object() {"Object Name", "Unique ID", "Fully qualified domain name of object", "Namespace", "Query"}
            Case strWMIFilterSecurityReportID
                arrFields = New Object() {"Object Name", "Unique ID", "Fully qualified domain name of object", "Owner", "Name", "Type", "Permissions", "Inherited", "Apply To"}
            Case strWMIFilterAuditingReportID
                arrFields = New Object() {"Object Name", "Unique ID", "Fully qualified domain name of object", "Owner", "Name", "Type", "Permissions", "Inherited", "Apply To"}
            Case strWMIFilterDeletedReportID
                arrFields = New Object() {"Object Name", "Object GUID", "Created", "Deleted", "Last known parent"}
        End Select
        Return arrFields
    End Function

#End Region

#Region "GetReportName"
    ''' <summary>
    ''' Known IDs get a fixed title, and any other ID falls back to "WMI Filters-" followed by the
    ''' ID itself.
    ''' </summary>
    Private Function GetReportName(ByRef strReportID As String) As String
        ' ******************************************************************************
        ' * To return the Name of the report
        ' ******************************************************************************
        Dim strReportName As String

        Select Case strReportID
            Case strWMIFilterGenReportID
                strReportName = "WMI Filters-General"
            Case strWMIFilterQueriesReportID
                strReportName = "WMI Filters-Queries"
            Case strWMIFilterSecurityReportID
                strReportName = "WMI Filters-Security"
            Case strWMIFilterAuditingReportID
                strReportName = "WMI Filters-Auditing"
            Case strWMIFilterDeletedReportID
                strReportName = "WMI Filters-Deleted Objects"
            Case Else
                strReportName = "WMI Filters-" & strReportID
        End Select

        GetReportName = strReportName
    End Function

#End Region

#Region "Collect"

    ''' <summary>
    ''' Runs one report's collection. The steps are: record the database name and report type,
    ''' ensure the database exists, read the stored status, decide whether to skip, clear or
    ''' continue, then run the collector and read the status again. It returns True only when the
    ''' collector was called without raising an error. strCollectionStatus returns the latest
    ''' status, so callers read the outcome from that value.
    ''' </summary>
    Public Function Collect(ByRef strCollectionStatus As String, ByVal strReportID As String, ByVal iReportType As Short, ByVal strDatabaseName As String, ByVal lngWndHandle As Integer, ByVal blnRefreshData As Boolean, ByVal IsScheduleMode As Boolean) As Boolean
        ' *****************************************************************************************************
        ' * Collect procedure is to initiate the WQL Queries on the targert hosts
        ' *****************************************************************************************************
        On Error GoTo ErrHandler1
        ' Only a call made while m_DBName is empty records a name. Later calls with other names
        ' leave it unchanged, yet they still work on the database they are given, because the rest
        ' of Collect uses strDatabaseName.
        If String.IsNullOrEmpty(m_DBName) Then
            SetDBName(strDatabaseName)
        End If
        ' Only the first report type is kept, because the constructor set it to unknown. The
        ' queries and refresh below still use this call's iReportType.
        If m_ReportType = EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeUnknown Then
            Me.m_ReportType1 = iReportType
        End If
        ' Creates the database with its tables if the file is missing. If that fails, Collect
        ' returns False and strCollectionStatus stays as the caller passed it.
        If Not CheckDB(GetDBFullPath(strDatabaseName)) Then
            Exit Function
        End If

        Dim blnBoolean As Boolean
        Dim strFilterClassName As String
        Dim blnCancellationFlag As Boolean
        Dim arrTableNames() As String = Nothing
        Dim objWMIFilter As MelteRio.WMIFilter
        blnBoolean = False
        Collect = False
        blnCancellationFlag = False
        Dim intretVal As System.Windows.Forms.DialogResult
        strFilterClassName = GetFilterClassName(strReportID)
        arrTableNames = GetTableName(strReportID)

        ' The status is looked up by report ID, domain and host, the same keys RefreshData uses to
        ' delete it.
        strCollectionStatus = ReportDatabaseUtilities.GetReportStatus(strReportID, GetDBFullPath(strDatabaseName), mDomainName, mHostName)

        ' A cancelled run is resumed only with consent. With a window handle the user is asked: No
        ' returns False, and Yes sets the flag that forces a refresh. With a zero handle no prompt
        ' is possible, so the call returns False.
        If blnRefreshData = False Then
            If strCollectionStatus = "Canceled" Then
                If Not lngWndHandle = 0 Then
                    intretVal = MessageBox.Show("The previous data collection was canceled." & vbCrLf & "Do you want to refresh data?", "EVRENO", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                    If intretVal = System.Windows.Forms.DialogResult.No Then
                        Exit Function
                    Else
                        blnCancellationFlag = True
                    End If
                Else
                    Exit Function
                End If
            End If
        End If
        If blnRefreshData = True Or blnCancellationFlag = True Then
            ' Clears the old rows before collecting. RefreshData's result is ignored, and
            ' collection continues either way.
            RefreshData(strReportID, iReportType, GetDBFullPath(strDatabaseName), mDomainName, mHostName, strWMIFilterClassName)
        Else
            ' Without a refresh, a report already marked Done or Error is not collected again.
            ' Collect returns False, and the caller gets that status back.
            If strCollectionStatus = "Done" Then
                Exit Function
            ElseIf strCollectionStatus = "Error" Then
                Exit Function
            End If
        End If

        If strCollectionStatus <> "Done" Or blnRefreshData = True Then
            ' Removes earlier error rows for this report whose source is the target host, this
            ' computer, or the domain, so the table afterwards shows only this run's errors.
            ReportDatabaseUtilities.Zap("tblError", GetDBFullPath(strDatabaseName), "([Src]=" & ReportDatabaseUtilities.Quotes(mHostName) & " or [Src] = " & ReportDatabaseUtilities.Quotes(Environ("COMPUTERNAME")) & " or [Src] = " & ReportDatabaseUtilities.Quotes(mDomainName) & ") and [ReportName] =" & ReportDatabaseUtilities.Quotes(strReportID))
            ' A new collector is made for each run and released at the end. It receives every
            ' connection setting stored on this object.
            objWMIFilter = New MelteRio.WMIFilter
            objWMIFilter.ErrorLogFile = GetDBFullPath("EVRENOErrorLog.Log")
            objWMIFilter.HostName = mHostName
            objWMIFilter.TargetHostName = m_targethostname
            objWMIFilter.DomainName = mDomainName
            objWMIFilter.ConnectAsUser = mConnectAsUser
            objWMIFilter.ConnectAsPassword = mConnectAsPassword
            objWMIFilter.AppPath = mAppPath
            objWMIFilter.IsFromQuickReport = m_IsFromQuickReport
            objWMIFilter.QuickReportID = m_QuickReportID
            objWMIFilter.AppInstallFolderPath = m_InstallFolderPath
            ' Passes the enumeration cache path, the report database path and the report's only
            ' table. The window handle and the refresh and schedule flags go through unchanged.
            objWMIFilter.CollectData(strReportID, iReportType, strFilterClassName, GetDBFullPath("EVRENOEnum.ark"), GetDBFullPath(strDatabaseName), arrTableNames(0), lngWndHandle, blnRefreshData, IsScheduleMode)
            ' Reads the status again, so the ByRef argument reports what the collector recorded.
            strCollectionStatus = ReportDatabaseUtilities.GetReportStatus(strReportID, GetDBFullPath(strDatabaseName), mDomainName, mHostName)
            blnBoolean = True
        End If
' Reached after a collection run and, through Resume, after an error. The early Exit Function
' calls above skip it and return with Collect still False.
error_Renamed:
        Collect = blnBoolean
        objWMIFilter = Nothing
        If Not IsNothing(arrTableNames) Then
            Erase arrTableNames
        End If
        Exit Function
ErrHandler1:
        Call ReportDatabaseUtilities.WriteToLog(Err.Number, Err.Description, strWMIFilterClassName, "Collect")
        blnBoolean = False
        Resume error_Renamed
    End Function
#End Region

#End Region

#Region "Database Name "

    ''' <summary>
    ''' Returns True at once when the file already exists, without checking its tables. Otherwise it
    ''' creates the file and every report table plus the default tables. Any failure after the file
    ''' is created returns False.
    ''' </summary>
    Public Function CheckDB(ByVal strDBName As String) As Boolean
        ' ****************************************************************************************
        '* Description: To check whether the database is present or not.  
        '               If not present creates the Access file with the given name    
        ' ****************************************************************************************
        On Error GoTo ErrHandler1
        Dim blnBoolean As Boolean
        Dim dbEvreno As Object = Nothing
        CheckDB = True
        ' Dir returns the file name when a match exists, including read-only, hidden or system
        ' files, and returns an empty string otherwise. A non-zero length converts to True and
        ' exits with CheckDB still True.
        If Len(Trim(Dir(strDBName, FileAttribute.ReadOnly Or FileAttribute.Hidden Or FileAttribute.System))) Then Exit Function
        blnBoolean = False
        CheckDB = False
        ' If the file cannot be created, the function returns False straight away, with no
        ' connection to close and no file to delete.
        If Not ReportDatabaseUtilities.CreateMDB(strDBName) Then Exit Function
        If ReportDatabaseUtilities.OpenConnection(dbEvreno, strDBName) = False Then
            GoTo ErrHandler
        End If
        ' Each table has [DomainName] for the WHERE filter, [Domain Name] for type 3 output and
        ' sorting, and [HostName] and [TargetHostName], followed by the columns GetFieldNames
        ' lists for that report. These names must stay in step with the field lists.
        dbEvreno.execute("Create table [tblWMIFilterGeneral] ([DomainName] Text(25), [Domain Name] Text(25), [HostName] Text(255), [TargetHostName] Text(255), [Object Name] Text(255), [Unique ID] Text(255), [Fully qualified domain name of object] Text(255), [Description] Text(255), [Author] Text(255), [Created] Date, [Modified] Date, [Linked GPO] Text(255), [Linked GPO FQDN] Text(255))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)

        dbEvreno.execute("Create table [tblWMIFilterQueries] ([DomainName] Text(25), [Domain Name] Text(25), [HostName] Text(255), [TargetHostName] Text(255), [Object Name] Text(255), [Unique ID] Text(255), [Fully qualified domain name of object] Text(255), [Namespace] Text(255), [Query] Memo)", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)

        dbEvreno.execute("Create table [tblWMIFilterSecurity] ([DomainName] Text(25), [Domain Name] Text(25), [HostName] Text(255), [TargetHostName] Text(255), [Object Name] Text(255), [Unique ID] Text(255), [Fully qualified domain name of object] Text(255), [Owner] Text(255), [Name] Text(255), [Type] Text(25), [Permissions] Text(255), [Inherited] Text(6), [Apply To] Text(50))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)

        dbEvreno.execute("Create table [tblWMIFilterAuditing] ([DomainName] Text(25), [Domain Name] Text(25), [HostName] Text(255), [TargetHostName] Text(255), [Object Name] Text(255), [Unique ID] Text(255), [Fully qualified domain name of object] Text(255), [Owner] Text(255), [Name] Text(255), [Type] Text(25), [Permissions] Text(255), [Inherited] Text(6), [Apply To] Text(50))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)

        dbEvreno.execute("Create table [tblWMIFilterDeletedObjects] ([DomainName] Text(25), [Domain Name] Text(25), [HostName] Text(255), [TargetHostName] Text(255), [Object Name] Text(255), [Object GUID] Text(255), [Created] Date, [Deleted] Date, [Last known parent] Memo)", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)

        ' Adds the tables shared by all reports after the five report tables.
        ReportDatabaseUtilities.CreateDefaultTables(dbEvreno)
        blnBoolean = True
ErrHandler:
        ' The connection is closed on both the success and the error path. Any failure after the
        ' file is created returns False, and the incomplete file is deleted.
        If Not dbEvreno Is Nothing Then
            ReportDatabaseUtilities.CloseConnection(dbEvreno)
        End If
        If Not blnBoolean Then ReportDatabaseUtilities.DeleteFile(strDBName)
        CheckDB = blnBoolean
        Exit Function
ErrHandler1:
        blnBoolean = False
        Resume ErrHandler
    End Function

    ''' <summary>
    ''' If no name is stored yet, GetReportDatabaseName is asked for one using the host, the report
    ''' type and the class name. The value found in strDomainName after that call is kept in
    ''' m_DBName. Path.Combine then joins the name to mAppPath.
    ''' </summary>
    Public Function GetDbName() As String
        ' ******************************************************************************
        ' * Returns Name of the database
        ' ******************************************************************************

        Dim strDomainName As String
        strDomainName = ""

        If String.IsNullOrEmpty(Trim(m_DBName)) Then
            'Get Report DB name.
            ReportDatabaseUtilities.GetReportDatabaseName(mHostName, Me.m_ReportType1, strWMIFilterClassName, String.Empty, strDomainName)
            m_DBName = strDomainName
        End If
        GetDbName = Path.Combine(mAppPath, m_DBName)
    End Function

    ''' <summary>
    ''' Joins AppPath and the file name, adding a backslash only when AppPath lacks one. For
    ''' example, "C:\Data" and "x.ark" give "C:\Data\x.ark", and "C:\Data\" gives the same result.
    ''' The ByRef argument is not changed.
    ''' </summary>
    Private Function GetDBFullPath(ByRef strDBName As String) As String
        ' ****************************************************************************************
        ' * Returns the name of the database in which the information is stored
        ' ****************************************************************************************
        GetDBFullPath = AppPath & IIf(Right(AppPath, 1) <> "\", "\", "") & strDBName
    End Function

    ''' <summary>
    ''' Stores the name as given, and Collect calls it only while m_DBName is empty.
    ''' </summary>
    Private Sub SetDBName(ByRef strDBName As String)
        m_DBName = strDBName
    End Sub

#End Region


End Class
