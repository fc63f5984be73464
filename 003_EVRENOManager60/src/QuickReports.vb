' Builds and runs directory quick reports and custom queries. Each quick report ID is mapped onto
' a primary report class, which receives the stored host, domain, credentials and paths, and query
' building and data collection are handed to that class. Custom queries are looked up in the
' settings database EVRENOSettings.src, found under AppInstallFolderPath, which holds each query's
' object type, tab reports, tab tables and field list. Collect runs each tab report into the
' report database and then joins the tab tables into one table named after the query. Status is
' read from tblStatus and critical errors from tblError to decide whether to stop or report a
' cancel. The host, domain, credential and path properties must be set before any query or Collect
' call, because every delegation and every SQL filter built here reads them.
#Region "Namespaces And Options"
Option Explicit On

Imports System.DirectoryServices
Imports System.Reflection
Imports MelteRio.FilterDetails
Imports EVRENOManager60.Support.Common
Imports EvrenoReporting
Imports Pelvera.Windows.Application
Imports Pelvera.Windows.Management
#End Region

Public Class QuickReports

#Region "Private Const"

    ''' <summary>
    ''' Category text written with log entries from the query-building members; several methods
    ''' below pass their own literal category instead.
    ''' </summary>
    Private Const QuickReport As String = "Quick Report"
#End Region

    'Specifies User Name.
    Private mstrUserName As String
    'Specifies Domain Name.
    Private mstrDomainName As String
    'Specifies connect as password.
    Private mstrConnectAsPassword As String
    'Specifies HostName.
    Private mstrHostName As String
    'set to IP of the selected client machine for data collection or dir mgt tasks
    Private _targetHostName As String
    'Specifies AppInstallFolderPath for Customer Mode
    Private mstrAppInstallFolderPath As String
    'Specifies App path
    Private mstrAppPath As String
    'Specifies Cutom Report's DB Path
    Private mstrCustomReportDBPath As String
    'Specifies the report type of the task
    Private menuTaskExecutionLogEnumDetails As ReportTypeEnum
    'Variable that stores the QuickReportID for Handy Copy Support
    Private mstrQuickReportID As String

    ''' <summary>
    ''' The user name is never read back in this class; it is only copied into each delegated report
    ''' object as ConnectAsUser.
    ''' </summary>
    Public WriteOnly Property ConnectAsUser() As String
        Set(ByVal Value As String)
            mstrUserName = Value
        End Set
    End Property

    ''' <summary>
    ''' DomainName feeds every [DomainName] filter built here, both in the SQL text and in the
    ''' consolidation filter, so it must be set before any query or Collect call.
    ''' </summary>
    Public WriteOnly Property DomainName() As String
        Set(ByVal Value As String)
            mstrDomainName = Value
        End Set
    End Property

    ''' <summary>
    ''' The password is only ever passed on to delegated report objects as ConnectAsPassword;
    ''' nothing here reads it for its own use.
    ''' </summary>
    Public WriteOnly Property ConnectAsPassword() As String
        Set(ByVal Value As String)
            mstrConnectAsPassword = Value
        End Set
    End Property

    ''' <summary>
    ''' HostName feeds every [HostName] filter and the report database lookup in GetDbName, so it
    ''' must be set before those calls.
    ''' </summary>
    Public WriteOnly Property HostName() As String
        Set(ByVal Value As String)
            mstrHostName = Value
        End Set
    End Property

    'This property is used to store the App path
    Public Property AppPath() As String
        Get
            AppPath = mstrAppPath
        End Get
        Set(ByVal Value As String)
            ' Setting AppPath also updates the global gstrAppPath, so code that reads the global
            ' sees the value last set on any instance.
            mstrAppPath = Value
            'Put the Application pth into global Variable
            gstrAppPath = Value
        End Set
    End Property

    'This property is set to the DNS/IP of the destination machine
    'A destination machine is target machine for data collection or file operations
    Public Property TargetHostName() As String
        Get
            TargetHostName = _targetHostName
        End Get
        Set(ByVal value As String)
            ' Copied into every delegated report object as TargetHostName and passed to
            ' SetErrorInfo when criteria errors are logged.
            _targetHostName = value
        End Set
    End Property

    'Added for Handy Copy Support
    Public Property AppInstallFolderPath() As String
        Get
            AppInstallFolderPath = mstrAppInstallFolderPath
        End Get
        Set(ByVal Value As String)
            ' GetSysDbPath builds every settings database path from this value, so all
            ' custom-query lookups depend on it being set first.
            mstrAppInstallFolderPath = Value
        End Set
    End Property

    'Added for Handy Copy Support
    Public Property QuickReportID() As String
        Get
            QuickReportID = mstrQuickReportID
        End Get
        Set(ByVal Value As String)
            mstrQuickReportID = Value
        End Set
    End Property

    'Sets the Custom Report DB Path
    Private Sub SetCustomReportDBPath(ByRef strPath As String)
        ' Called only from Collect, and only while the cached path is still empty, so the first
        ' database name seen wins.
        mstrCustomReportDBPath = strPath
    End Sub


    ''' <summary>
    ''' Makes sure the report database file exists. If Dir finds the file, with hidden, read-only
    ''' and system files included, the function returns True without opening it. Otherwise it
    ''' creates a new MDB, adds tblCustom with DomainName, HostName and the eight object columns
    ''' listed by GetAllFields, adds the default tables, and returns True. It returns False if
    ''' creation or connecting fails, or if anything throws.
    ''' </summary>
    Public Function CheckDB(ByVal strDBName As String) As Boolean
        CheckDB = False
        Dim rs As Object = Nothing

        Try
            ' Set to True first so that an existing file yields True without ever being opened.
            CheckDB = True
            ' An empty trimmed Dir result means no file matched the path, so the database must be
            ' built.
            If Len(Trim(Dir(strDBName, vbHidden + vbReadOnly + vbSystem))) = 0 Then
                CheckDB = False
                If Not CreateMDB(strDBName) Then Exit Function
                ' rs receives the opened connection, not a recordset. The CREATE TABLE statement
                ' and CreateDefaultTables both run on it.
                If OpenConnection(rs, strDBName) Then
                    rs.execute("Create table [tblCustom] ([DomainName] Text(25), [HostName] Text(255),[Object Name] Text(255), [Object GUID] Text(255), [Object SID] Text(255), [Fully qualified domain name of object] Text(255), [E-mail] Text(255), [Description] Memo, [Created] Date, [Modified] Date)", , ExecuteOptions.adExecuteNoRecords)
                    Call CreateDefaultTables(rs)
                    ' Returning inside Try still runs Finally, so the connection is closed on
                    ' success as well as on failure.
                    Return True
                End If
            End If
        Catch ex As System.Exception
            Return False
        Finally
            If Not rs Is Nothing Then
                Call CloseConnection(rs)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Column list of tblCustom in table order. Each name starts with one space. The result is a
    ''' copy made by CopyArray, so a caller that edits it does not change what later calls return.
    ''' </summary>
    Public ReadOnly Property GetAllFields() As String()
        Get
            Dim strFields() As String = Nothing
            ReDim strFields(7)
            'Notes: Fields should be in the order 'Object Guid','Object SID', 
            'Then Fully qualified domain name of object,object name,Description
            ' email,created,Modified
            strFields(0) = " Object Name"
            strFields(1) = " Object GUID"
            strFields(2) = " Object SID"
            strFields(3) = " Fully qualified domain name of object"
            strFields(4) = " E-mail"
            strFields(5) = " Description"
            strFields(6) = " Created"
            strFields(7) = " Modified"
            GetAllFields = CType(Microsoft.VisualBasic.Compatibility.VB6.Support.CopyArray(strFields), String())
        End Get
    End Property

    ''' <summary>
    ''' Default indexer. With a report ID it returns "Select " plus the bracketed list from Fields
    ''' plus the FROM/WHERE tail from GetDefaultQuery, or an empty string if either part is empty.
    ''' With a null or empty ID the tail targets tblCustom, and the result is built without the
    ''' emptiness check.
    ''' </summary>
    Default Public ReadOnly Property DefaultQuery(ByVal strReportID As String) As String
        Get
            If String.IsNullOrEmpty(strReportID) Then
                DefaultQuery = String.Empty
                DefaultQuery = "Select " & Fields(strReportID) & GetDefaultQuery(strReportID)
            Else
                DefaultQuery = String.Empty
                Dim strFields, strReportSql As String
                strFields = Fields(strReportID)
                strReportSql = GetDefaultQuery(strReportID)
                If Not IsEmpty(strFields) And Not IsEmpty(strReportSql) Then
                    DefaultQuery = "Select " & strFields & strReportSql
                End If
            End If
        End Get
    End Property

    ''' <summary>
    ''' Builds the default SELECT for a custom query and appends its saved filter criteria after "
    ''' AND ", so the host and domain WHERE clause is extended, not replaced. Criteria that fail
    ''' validation are recorded through SetErrorInfo in the report database, but the query is still
    ''' built with them. Any runtime error is logged and execution resumes at BUILD_QUERY, so
    ''' whatever parts were gathered before the error are still used.
    ''' </summary>
    ReadOnly Property CustomQuery(ByVal strReportID As String) As String
        Get
            On Error GoTo PROC_ERR
            'Note that if User deletes certain columns the System in the
            'Custom Properties form 'GetSQLFromCustomProperties' function must be in
            'sync with this procedure
            Dim strReportAllAvailableFields, strFields, strQuery, strDbName As String
            Dim i As Integer
            Dim ArrayCriteria As Object
            Dim strFilter As String = ""
            Dim strDefaultWhere As String = ""
            Dim vArrCriteriaError As Object
            Dim vArrAllFields As Object

            CustomQuery = String.Empty
            strFields = Fields(strReportID)
            strQuery = GetDefaultQuery(strReportID)

            'Fill the ArrayCriteria with criteria for filtering in Quick Reports
            ArrayCriteria = Nothing
            ' Criteria are read in array form. ArrayCriteria stays Nothing when none are stored,
            ' which keeps the " AND " clause out of the query below.
            Call GetReportCriteria(GetSysDbPath("EVRENOSettings.src"), strReportID, 7, FilterOutputFormat.FilterConditionOutputFormatArray, ArrayCriteria)

            If IsNothing(ArrayCriteria) = False Then
                ' Each criterion is followed by one space, so two elements c1 and c2 become "c1 c2
                ' " in the final text.
                For i = 0 To UBound(ArrayCriteria)
                    strFilter = strFilter & ArrayCriteria(i) & Space(1)
                Next
            End If


            ' The field list of the custom query is passed to the validity check below along with
            ' the criteria.
            vArrAllFields = GetAllFields(strReportID)

            'To get the OpenCriteria
            If Not IsValidReportCriteria(ArrayCriteria, vArrAllFields, vArrCriteriaError, GetSysDbPath(String.Empty), CurrentPath("EVRENOErrorLog.Log")) Then
                If Not IsNothing(vArrCriteriaError) Then
                    strDbName = GetDbName(strReportID)

                    ' Criteria errors are written only when a report database name can be
                    ' resolved; otherwise they are dropped silently.
                    If Not IsEmpty(strDbName) Then
                        Call SetErrorInfo(strDbName, mstrHostName, _targetHostName, strReportID, "Apply report criteria", vArrCriteriaError(0), vArrCriteriaError(1), QuickReport, "Query")
                    End If
                End If
            End If

BUILD_QUERY:
            'Check for existing query
            If Not String.IsNullOrEmpty(strFields) And Not String.IsNullOrEmpty(strQuery) Then
                strReportAllAvailableFields = "SELECT " & strFields & strQuery
                If Not IsNothing(ArrayCriteria) Then
                    strReportAllAvailableFields = strReportAllAvailableFields & " AND " & strFilter
                End If
                strReportAllAvailableFields = strReportAllAvailableFields & strDefaultWhere
                CustomQuery = strReportAllAvailableFields
            End If
            If Not IsNothing(vArrCriteriaError) Then
                vArrCriteriaError = Nothing
            End If
            If Not IsNothing(vArrAllFields) Then
                vArrAllFields = Nothing
            End If
            If Not IsNothing(ArrayCriteria) Then
                ArrayCriteria = Nothing
            End If
            Exit Property
' Errors are logged under the Query caption. Control then jumps back into the build step instead
' of leaving the property.
PROC_ERR:
            Call WriteToLog(Err.Number, Err.Description, QuickReport, "Query")
            Resume BUILD_QUERY
        End Get
    End Property

    ''' <summary>
    ''' Resolves the report database path and caches it. The first call made while the cache is
    ''' empty asks GetReportDatabaseName for the quick-report database of the current host and
    ''' stores the answer. Later calls return the cached path whatever report ID they pass, and
    ''' Collect may already have seeded the cache. When no path is found, the function returns
    ''' Nothing.
    ''' </summary>
    Public Function GetDbName(ByVal strReportID As Object) As String
        Dim strDBname As String = ""
        'Store the Default DB path in a variable
        If IsEmpty(Trim(mstrCustomReportDBPath)) Then
            If GetReportDatabaseName(mstrHostName, ReportTypeEnum.ReportTypeObjectQuickReports, String.Empty, strReportID, strDBname) Then
                mstrCustomReportDBPath = strDBname
            End If
        End If


        If Not IsEmpty(Trim(mstrCustomReportDBPath)) Then
            ' The cached value is a name or relative path, so CurrentPath turns it into the full
            ' file path on every call.
            GetDbName = CurrentPath(mstrCustomReportDBPath)
        End If
    End Function

    ''' <summary>
    ''' Returns the FROM/WHERE tail of a query, starting with a space so it can follow the field
    ''' list directly. An empty ID targets tblCustom; any other ID targets the table of that name.
    ''' For example, ID "Q1" gives " From [Q1] where [DomainName] = ... and [HostName] = ...", with
    ''' each value formatted by Quotes.
    ''' </summary>
    Private ReadOnly Property GetDefaultQuery(ByVal strReportID As String) As String
        Get
            If String.IsNullOrEmpty(strReportID) Then
                GetDefaultQuery = " From tblCustom where [HostName] = " & Quotes(mstrHostName)
                If Not String.IsNullOrEmpty(GetDefaultQuery) Then
                    GetDefaultQuery = GetDefaultQuery & " AND [DomainName] = " & Quotes(mstrDomainName)
                End If
            Else
                GetDefaultQuery = " From [" & strReportID & "] where [DomainName] = " & Quotes(mstrDomainName) & " and [HostName] = " & Quotes(mstrHostName)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Brackets each name from GetAllFields(strReportID) and joins them with commas. For example,
    ''' Object Name and E-mail give "[Object Name],[E-mail]". The result is an empty string when
    ''' GetAllFields yields Nothing. On error the list built so far is logged and returned.
    ''' </summary>
    ReadOnly Property Fields(ByVal strReportID As String) As String
        Get
            On Error GoTo PROC_ERR
            Dim i, UBoundFields As Short
            Dim DefaultFieldList As String = ""
            Dim vArrAllFields As Object
            vArrAllFields = GetAllFields(strReportID)
            DefaultFieldList = String.Empty

            If Not IsNothing(vArrAllFields) Then
                UBoundFields = UBound(vArrAllFields)
                ' A comma is added only before the last element, so no trailing comma is ever
                ' produced.
                For i = 0 To UBoundFields
                    DefaultFieldList = DefaultFieldList & "[" & vArrAllFields(i) & "]"
                    If i < UBoundFields Then DefaultFieldList = DefaultFieldList & ","
                Next
            End If
EXIT_PROC:
            Fields = DefaultFieldList
            Exit Property
PROC_ERR:
            Call WriteToLog(Err.Number, Err.Description, QuickReport, "Fields")
            Resume EXIT_PROC
        End Get
    End Property

    ''' <summary>
    ''' Reads a custom query's field names from tblCustomQueryDetails in [Sno] order, leaves out
    ''' DomainName and HostName, and returns them as an array split on commas. An ID containing a
    ''' dash is replaced by its second dash-separated part, so "X-Name" looks up "Name". The result
    ''' is Nothing when the settings path is empty, when the connection or recordset cannot be
    ''' opened, or when an error occurs.
    ''' </summary>
    ReadOnly Property GetAllFields(ByVal strReportID As String) As Object
        Get
            'It contains the order of fields in the table
            Dim AllFields As String
            On Error GoTo PROC_ERR
            Dim rs As Object = Nothing
            Dim objConnection As Object = Nothing
            Dim strSysDbPath, DomainNameString, HostnameString, strSql As String
            Dim strReportName() As String
            Dim vArrQuickReportID As Object
            GetAllFields = Nothing

            If strReportID.Contains("-") Then
                strReportName = strReportID.Split("-")
                strReportID = strReportName(1)
            End If

            vArrQuickReportID = Nothing
            strSysDbPath = GetSysDbPath("EVRENOSettings.src")

            If Not IsEmpty(strSysDbPath) Then
                'Build Query
                strSql = "SELECT [Field Name] FROM tblCustomQueryDetails WHERE [Custom Query Name] = " & Quotes(strReportID) & Space(1) & "ORDER BY [Sno]"

                If OpenConnection(objConnection, strSysDbPath) Then
                    If OpenRecordSet(rs, strSql, objConnection, CursorType.adOpenForwardOnly, RecordsetLockType.adLockReadOnly, CursorLocation.adUseClient) Then
                        ' Mid strips the brackets. "[DomainName]" has 12 characters, so Mid from
                        ' position 2 for 10 characters yields "DomainName", and "[HostName]"
                        ' likewise yields "HostName". These are compared with the raw names stored
                        ' in the settings table.
                        DomainNameString = Mid("[DomainName]", 2, Len("[DomainName]") - 2)
                        HostnameString = Mid("[HostName]", 2, Len("[HostName]") - 2)
                        Do While Not rs.EOF
                            'Delete [DomainName] and [HostName] from the string
                            If rs("Field Name").Value <> DomainNameString And rs("Field Name").Value <> HostnameString Then
                                ' The first kept name starts the list and later ones follow a
                                ' comma, so the Split below gives one element per kept field.
                                If IsEmpty(AllFields) Then
                                    AllFields = rs("Field Name").Value
                                Else
                                    AllFields = AllFields & "," & rs("Field Name").Value
                                End If
                            End If
                            rs.MoveNext()
                        Loop
                        vArrQuickReportID = Split(AllFields, ",")
                        CloseRecordset(rs, True)
                    End If
                    CloseConnection(objConnection)
                End If
            End If

' Reached both on success and, through Resume, after an error, so an open recordset or connection
' is released either way.
EXIT_PROC:
            If Not rs Is Nothing Then
                CloseRecordset(rs, True)
            End If

            If Not objConnection Is Nothing Then
                CloseConnection(objConnection)
            End If


            GetAllFields = vArrQuickReportID
            Exit Property
PROC_ERR:
            Call WriteToLog(Err.Number, Err.Description, QuickReport, "GetAllFields")
            Resume EXIT_PROC
        End Get
    End Property

    'Added to read the Report criteria
    Private Function GetReportCriteria(ByVal strFileName As String, ByVal strReportID As String, ByVal sourceType As Short, ByVal filterConditionOutputFormat As FilterOutputFormat, ByRef varArrCriteria As Object) As Boolean
        On Error GoTo PROC_ERR
        Dim strReportCriteria As String = ""
        GetReportCriteria = False
        varArrCriteria = Nothing

        If GetReportCriteriaInfo(strFileName, String.Empty, strReportID, sourceType, strReportCriteria) Then

            'LIMIT PROPERTY VALUE TO 20 CHARACTERS SO CRITERIA MATCHES UP ON TO THREE       
            'FIELDS USED IN COMPARISONS
            GetReportCriteria = GetReportFilterCriteria(strReportCriteria, filterConditionOutputFormat, 20, varArrCriteria, CurrentPath(String.Empty), CurrentPath("EVRENOErrorLog.Log"))

        End If
EXIT_PROC:
        Exit Function
PROC_ERR:
        Call WriteToLog(Err.Number, Err.Description, QuickReport, " GetReportCriteria")
        Resume EXIT_PROC
    End Function

    ''' <summary>
    ''' Maps the quick report ID to its primary report and creates the class named by
    ''' strObjectClassName. It copies this instance's host, domain, credentials and AppPath into
    ''' that class, marks it as used from a quick report, and asks it for the primary report's table
    ''' names. The result is Nothing when GetPrimaryReportID has no mapping for the ID.
    ''' </summary>
    ReadOnly Property GetTableName(ByVal strReportID As String, ByVal strObjectClassName As String) As String()
        Get
            Dim objQuickReport As Object
            Dim strPrimaryReportID As String
            strPrimaryReportID = ""
            Dim vArrReportFields As String() = Nothing
            GetPrimaryReportID(strReportID, strPrimaryReportID)

            If Not String.IsNullOrEmpty(strPrimaryReportID) Then
                objQuickReport = CreateAppropriteClassObject(strObjectClassName)
                objQuickReport.HostName = mstrHostName
                objQuickReport.TargetHostName = _targetHostName
                objQuickReport.DomainName = mstrDomainName
                objQuickReport.ConnectAsUser = mstrUserName
                objQuickReport.ConnectAsPassword = mstrConnectAsPassword
                objQuickReport.AppPath = mstrAppPath
                objQuickReport.IsFromQuickReport = True
                ' The class receives the quick report ID itself, while the method call below
                ' receives the mapped primary ID.
                objQuickReport.QuickReportID = strReportID

                vArrReportFields = CType(objQuickReport.GetTableName(strPrimaryReportID), String())
            End If


            GetTableName = vArrReportFields
        End Get
    End Property

    ''' <summary>
    ''' Same delegation as GetTableName, but returns the primary report's Query text, or an empty
    ''' string for an unmapped ID. AppInstallFolderPath is not passed on here, unlike in Collect.
    ''' </summary>
    ReadOnly Property Query(ByVal strReportID As String, ByVal strObjectClassName As String) As String
        Get
            Dim objQuickReport As Object
            Dim strQuery, strPrimaryReportID As String
            strPrimaryReportID = ""
            strQuery = ""
            GetPrimaryReportID(strReportID, strPrimaryReportID)

            If Not String.IsNullOrEmpty(strPrimaryReportID) Then
                objQuickReport = CreateAppropriteClassObject(strObjectClassName)
                objQuickReport.HostName = mstrHostName
                objQuickReport.TargetHostName = _targetHostName
                objQuickReport.DomainName = mstrDomainName
                objQuickReport.ConnectAsUser = mstrUserName
                objQuickReport.ConnectAsPassword = mstrConnectAsPassword
                objQuickReport.AppPath = mstrAppPath
                objQuickReport.IsFromQuickReport = True
                objQuickReport.QuickReportID = strReportID
                strQuery = objQuickReport.Query(strPrimaryReportID)
            End If


            Query = strQuery
        End Get
    End Property

    ''' <summary>
    ''' Two-argument default indexer. It hands off to the primary report's DefaultQuery in the same
    ''' way as Query, and returns an empty string when the ID has no primary report.
    ''' </summary>
    Default Public ReadOnly Property DefaultQuery(ByVal strReportID As String, ByVal strObjectClassName As String) As String
        Get
            'Note: Hostname property must be set to the ip address of the host
            'whose data is to be collected/collected
            DefaultQuery = String.Empty
            Dim objQuickReport As Object
            Dim strQuery, strPrimaryReportID As String
            strPrimaryReportID = ""
            strQuery = ""
            GetPrimaryReportID(strReportID, strPrimaryReportID)

            If Not String.IsNullOrEmpty(strPrimaryReportID) Then
                objQuickReport = CreateAppropriteClassObject(strObjectClassName)
                objQuickReport.HostName = mstrHostName
                objQuickReport.TargetHostName = _targetHostName
                objQuickReport.DomainName = mstrDomainName
                objQuickReport.ConnectAsUser = mstrUserName
                objQuickReport.ConnectAsPassword = mstrConnectAsPassword
                objQuickReport.AppPath = mstrAppPath
                objQuickReport.IsFromQuickReport = True
                objQuickReport.QuickReportID = strReportID
                strQuery = objQuickReport.DefaultQuery(strPrimaryReportID)
            End If


            DefaultQuery = strQuery
        End Get
    End Property

    ''' <summary>
    ''' Returns the primary report class's field list for the mapped ID, or an empty string when the
    ''' ID has no mapping.
    ''' </summary>
    ReadOnly Property Fields(ByVal strReportID As String, ByVal strObjectClassName As String) As String
        Get
            Fields = String.Empty
            Dim objQuickReport As Object
            Dim strQuery, strPrimaryReportID As String
            strPrimaryReportID = ""
            strQuery = ""
            GetPrimaryReportID(strReportID, strPrimaryReportID)

            If Not String.IsNullOrEmpty(strPrimaryReportID) Then
                objQuickReport = CreateAppropriteClassObject(strObjectClassName)
                objQuickReport.HostName = mstrHostName
                objQuickReport.TargetHostName = _targetHostName
                objQuickReport.DomainName = mstrDomainName
                objQuickReport.ConnectAsUser = mstrUserName
                objQuickReport.ConnectAsPassword = mstrConnectAsPassword
                objQuickReport.AppPath = mstrAppPath
                objQuickReport.IsFromQuickReport = True
                objQuickReport.QuickReportID = strReportID
                strQuery = objQuickReport.Fields(strPrimaryReportID)
            End If


            Fields = strQuery
        End Get
    End Property

    ''' <summary>
    ''' Returns whatever the primary report class's GetAllFields gives for the mapped ID, or Nothing
    ''' when the ID has no mapping.
    ''' </summary>
    ReadOnly Property GetAllFields(ByVal strReportID As String, ByVal strObjectClassName As String) As Object
        Get
            GetAllFields = Nothing
            Dim objQuickReport As Object
            Dim strPrimaryReportID As String
            strPrimaryReportID = ""
            Dim vArrQuickReportID As Object = Nothing
            GetPrimaryReportID(strReportID, strPrimaryReportID)

            If Not String.IsNullOrEmpty(strPrimaryReportID) Then
                objQuickReport = CreateAppropriteClassObject(strObjectClassName)
                objQuickReport.HostName = mstrHostName
                objQuickReport.TargetHostName = _targetHostName
                objQuickReport.DomainName = mstrDomainName
                objQuickReport.ConnectAsUser = mstrUserName
                objQuickReport.ConnectAsPassword = mstrConnectAsPassword
                objQuickReport.AppPath = mstrAppPath
                objQuickReport.IsFromQuickReport = True
                objQuickReport.QuickReportID = strReportID
                vArrQuickReportID = objQuickReport.GetAllFields(strPrimaryReportID)
            End If


            GetAllFields = vArrQuickReportID
        End Get
    End Property

    ''' <summary>
    ''' Collects data for a quick report or a custom query into strDatabaseName and reports the
    ''' outcome through the ByRef strCollectionStatus. Ordinary quick reports are handed to their
    ''' primary report class. "Custom Queries" run each tab report, stop at the first critical
    ''' error, failure or cancel, and then join the tab tables. A canceled earlier run blocks
    ''' collection unless blnRefreshData is True or the user agrees to a prompt. Exceptions are
    ''' logged and return False.
    ''' </summary>
    Public Function Collect(ByRef strCollectionStatus As String, ByRef strObjectClassName As String, ByRef strReportID As String, ByVal strDatabaseName As String, ByRef lngWndHandle As Integer, ByVal blnRefreshData As Boolean, ByVal IsScheduleMode As Boolean) As Boolean
        Dim strPrimaryReportID As String = ""
        Dim objQuickReport As Object = Nothing
        Dim strTablename() As String = Nothing
        Dim i As Int16
        Dim blnIsOKToCollect As Boolean
        Dim ret As System.Windows.Forms.DialogResult
        Dim vArrAllPrimaryReportIDs() As String = Nothing
        Dim strReportName() As String
        Dim strReportStatus As String
        Dim HasCriticalErrorOccurred As Boolean
        Dim blnCheckDataCollectionErrors As Boolean
        Dim IsAlreadyCollected As Boolean

        Try
            ' The first database name passed in seeds the cached path used by GetDbName; later
            ' calls with other names keep that first one.
            If String.IsNullOrEmpty(mstrCustomReportDBPath) Then
                Call SetCustomReportDBPath(strDatabaseName)
            End If


            menuTaskExecutionLogEnumDetails = ReportTypeEnum.ReportTypeObjectQuickReports

            'If strObjectClassName is not Custom Queries then check for the database
            If strObjectClassName <> "Custom Queries" Then
                'Creates the appropriate class name.
                objQuickReport = CreateAppropriteClassObject(strObjectClassName)
                ' For ordinary reports the database is set up first by the delegated class's own
                ' CheckDB. If that fails, Collect returns False before any status is read.
                If Not objQuickReport.CheckDB(CurrentPath(strDatabaseName)) Then Exit Function
            End If

            blnIsOKToCollect = False
            Collect = False

            IsAlreadyCollected = False
            'Added to check the status for the first time
            If Len(Dir(CurrentPath(strDatabaseName), vbReadOnly Or vbHidden Or vbSystem Or vbArchive)) <> 0 Then
                If GetRecordCount("tblStatus", CurrentPath(strDatabaseName), "") Then
                    If HasData("SELECT [ReportStatus] FROM tblStatus WHERE [DomainName] = " & Quotes(mstrDomainName) & " AND [HostName] = " & Quotes(mstrHostName) & " AND [ReportStatus] = " & Quotes("C"), CurrentPath(strDatabaseName)) Then
                        strCollectionStatus = "Canceled"
                    Else
                        strCollectionStatus = "Done"
                    End If
                End If
            End If


            ' A canceled earlier run needs consent before data is refreshed. With a nonzero window
            ' handle the user is asked, and Yes sets blnIsOKToCollect. No, or a zero handle,
            ' returns False without collecting.
            If blnRefreshData = False AndAlso strCollectionStatus = "Canceled" Then
                If lngWndHandle <> 0 Then
                    ret = MessageBox.Show("The previous data collection was canceled." & vbCrLf & "Do you want to refresh data?", "EVRENO", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                    If ret = System.Windows.Forms.DialogResult.No Then
                        Exit Function
                    Else
                        blnIsOKToCollect = True
                    End If
                Else
                    Exit Function
                End If
            End If


            If strObjectClassName = "Custom Queries" Then
                ' For custom queries the old database file is deleted on refresh or consent, so
                ' the CheckDB call below rebuilds it from empty.
                If ((blnRefreshData = True) Or (blnIsOKToCollect = True)) Then
                    'Delete the database if required
                    If Len(Dir(CurrentPath(strDatabaseName), vbReadOnly Or vbHidden Or vbSystem Or vbArchive)) <> 0 Then
                        DeleteFile(CurrentPath(strDatabaseName))
                    End If
                End If
            End If

            If strObjectClassName <> "Custom Queries" Then
                If Not objQuickReport Is Nothing Then
                    objQuickReport.HostName = mstrHostName
                    objQuickReport.TargetHostName = _targetHostName
                    objQuickReport.DomainName = mstrDomainName
                    objQuickReport.ConnectAsUser = mstrUserName
                    objQuickReport.ConnectAsPassword = mstrConnectAsPassword
                    objQuickReport.AppPath = mstrAppPath
                    objQuickReport.IsFromQuickReport = True

                    objQuickReport.QuickReportID = strReportID
                    objQuickReport.AppInstallFolderPath = mstrAppInstallFolderPath
                    ' Converts the quick report ID, for example "QUReport003" to "UserReport12".
                    ' An unmapped ID leaves Collect False, but the status lookup below still runs,
                    ' using the empty ID.
                    Call GetPrimaryReportID(strReportID, strPrimaryReportID)

                    If Not String.IsNullOrEmpty(strPrimaryReportID) Then
                        Collect = objQuickReport.Collect(strCollectionStatus, strPrimaryReportID, ReportTypeEnum.ReportTypeObjectReport, strDatabaseName, lngWndHandle, blnRefreshData, IsScheduleMode)
                    End If

                    ' The status is read back from the database after delegating, rather than
                    ' taken from the status the delegated call returned. A report whose data was
                    ' collected before is still shown as collected; a failed collection is not.
                    strCollectionStatus = GetReportStatus(strPrimaryReportID, CurrentPath(strDatabaseName), mstrDomainName, mstrHostName)
                    If strCollectionStatus = "Done" Then Collect = True

                End If
            Else
                strPrimaryReportID = String.Empty
                vArrAllPrimaryReportIDs = Nothing

                ' Custom query IDs carry the query name after a dash, and element 1 is used as
                ' that name throughout this branch. An ID without a dash therefore raises an
                ' error, which the Catch logs and turns into False.
                strReportName = strReportID.Split("-")
                Call GetObjectNameOfCustomReport(strReportName(1), strPrimaryReportID)

                If Not IsEmpty(strPrimaryReportID) Then

                    'Create the primary report object instance once for efficiency
                    Select Case LCase(strPrimaryReportID)
                        Case LCase("Domain")
                            objQuickReport = New Domain
                        Case LCase("OrganizationalUnit")
                            objQuickReport = New OrganizationalUnit
                        Case LCase("ComputerAccount")
                            objQuickReport = New ComputerAccount
                        Case LCase("Site")
                            objQuickReport = New Site
                        Case LCase("User")
                            objQuickReport = New User
                        Case LCase("Group")
                            objQuickReport = New Group(False)
                        Case LCase("Contact")
                            objQuickReport = New Contact
                        Case LCase("GroupPolicyObject")
                            objQuickReport = New GroupPolicyObject
                        Case LCase("WMIFilter")
                            objQuickReport = New WMIFilter
                        Case LCase("PasswordSettingsObject")
                            objQuickReport = New PasswordSettingsObject
                        Case LCase("StarterGPO")
                            objQuickReport = New StarterGPO
                        Case LCase("ForeignSecurityPrincipal")
                            objQuickReport = New ForeignSecurityPrincipal
                    End Select

                    If Not objQuickReport Is Nothing Then
                        'Share the host and domain properties with primary report object instance
                        objQuickReport.HostName = mstrHostName
                        objQuickReport.TargetHostName = _targetHostName
                        objQuickReport.DomainName = mstrDomainName
                        objQuickReport.ConnectAsUser = mstrUserName
                        objQuickReport.ConnectAsPassword = mstrConnectAsPassword
                        objQuickReport.AppPath = mstrAppPath
                        objQuickReport.IsFromQuickReport = True

                        objQuickReport.QuickReportID = strReportID
                        objQuickReport.AppInstallFolderPath = mstrAppInstallFolderPath

                        'Check for Custom report database path
                        If objQuickReport.CheckDB(CurrentPath(strDatabaseName)) Then
                            If GetPrimaryReportIDsForCustomQuery(strReportName(1), vArrAllPrimaryReportIDs) Then
                                For i = LBound(vArrAllPrimaryReportIDs) To UBound(vArrAllPrimaryReportIDs)
                                    'Sets status of each report
                                    strReportStatus = GetReportStatus(vArrAllPrimaryReportIDs(i), CurrentPath(strDatabaseName), mstrDomainName, mstrHostName)
                                    ' Collect is overwritten on each pass, so after the loop it
                                    ' holds the result of the last tab that ran.
                                    Collect = objQuickReport.Collect(strReportStatus, vArrAllPrimaryReportIDs(i), ReportTypeEnum.ReportTypeObjectQuickReports, strDatabaseName, lngWndHandle, blnRefreshData, IsScheduleMode)


                                    HasCriticalErrorOccurred = Me.HasCriticalErrorOccurred(vArrAllPrimaryReportIDs(i))
                                    If blnCheckDataCollectionErrors And HasCriticalErrorOccurred = False Then
                                        HasCriticalErrorOccurred = Me.HasCriticalDataCollectionErrorOccurred(strDatabaseName, vArrAllPrimaryReportIDs(i))
                                    End If
                                    ' The loop stops at the first tab that failed, was canceled or
                                    ' logged a critical error. Tabs collected before that are
                                    ' still consolidated below.
                                    If HasCriticalErrorOccurred = True Or Collect = False Or strReportStatus = "Canceled" Then
                                        Exit For
                                    End If
                                Next i

                                'Consolidates data from various tables and creates the custom report data table
                                Call ConsolidateDataAndCreateCustomReportTable(strReportName(1))

                                'Get values for status of the Custom Report
                                If GetRecordCount("tblStatus", CurrentPath(strDatabaseName), "") Then

                                    'Query status of the report
                                    If HasData("SELECT [ReportStatus] FROM tblStatus WHERE [DomainName] = " & Quotes(mstrDomainName) & " AND [HostName] = " & Quotes(mstrHostName) & " AND [ReportStatus] = " & Quotes("C"), CurrentPath(strDatabaseName)) Then
                                        strCollectionStatus = "Canceled"
                                    Else
                                        strCollectionStatus = "Done"
                                    End If
                                End If
                            End If
                        End If
                    Else
                        ' Fallback for object types without a dedicated class. This class's
                        ' CheckDB creates tblCustom, and MelteRio.QuickReports collects straight
                        ' into it, given EVRENOEnum.ark and the error log path. Collect is then
                        ' set True once this path finishes without an exception.
                        If Not CheckDB(CurrentPath(strDatabaseName)) Then Exit Function
                        ReDim strTablename(0)
                        strTablename(0) = "tblcustom"
                        objQuickReport = New MelteRio.QuickReports
                        objQuickReport.ErrorLogFile = CurrentPath("EVRENOErrorLog.Log")

                        'Specify the Domain/Host
                        objQuickReport.HostName = mstrHostName
                        objQuickReport.DomainName = mstrDomainName
                        objQuickReport.ConnectAsUser = mstrUserName
                        objQuickReport.ConnectAsPassword = mstrConnectAsPassword
                        objQuickReport.AppPath = mstrAppPath
                        objQuickReport.QuickReportID = strReportID
                        objQuickReport.AppInstallFolderPath = mstrAppInstallFolderPath
                        objQuickReport.CollectData(strReportID, strObjectClassName, CurrentPath("EVRENOEnum.ark"), CurrentPath(strDatabaseName), strTablename(0), lngWndHandle, blnRefreshData, IsScheduleMode)

                        Call ConsolidateDataAndCreateCustomReportTable(strReportName(1))
                        'Query status of the report
                        strCollectionStatus = GetReportStatus(strReportID, CurrentPath(strDatabaseName), mstrDomainName, mstrHostName)


                        Collect = True
                    End If
                End If
            End If
        Catch ex As System.Exception
            Call WriteToLog(Err.Number, Err.Description, "User", "Collect")
            Collect = False
        Finally
            ' Runs on every exit and releases the reference to whichever report object was
            ' created.
            objQuickReport = Nothing
            If Not IsNothing(strTablename) Then
                strTablename = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' A report counts as critically failed when tblError in EVRENOEnum.ark holds one of the three
    ''' error numbers listed, for that report name.
    ''' </summary>
    Public Function HasCriticalErrorOccurred(ByRef strPrimaryReportID As String) As Boolean
        'Checks the reportcode against errorNumber to determine if certain errors are critical and as such the
        'app is not permitted to retry report
        'NOTE: This is a SINGLE SOURCE FILE LOCATION CONTAINING THIS FUNCTION, i.e. this function exists in one module only!

        '-2147016646, -2147016689, -2147016672
        Dim sSql As String
        HasCriticalErrorOccurred = False
        ' An empty ID skips the query and returns False.
        If Not IsEmpty(strPrimaryReportID) Then
            sSql = "SELECT [ReportName] FROM [tblError] WHERE [ReportName] = " & Quotes(strPrimaryReportID) & " AND ( [ErrorNumber] = -2147016646 OR [ErrorNumber] = -2147016689 OR [ErrorNumber] = -2147016672)"
            HasCriticalErrorOccurred = HasData(sSql, CurrentPath("EVRENOEnum.ark"))
        End If
    End Function

    ''' <summary>
    ''' This is the same check as HasCriticalErrorOccurred, with error 429 added. It is run against
    ''' the given report database instead of EVRENOEnum.ark.
    ''' </summary>
    Public Function HasCriticalDataCollectionErrorOccurred(ByRef strDatabasePathName As String, ByRef strPrimaryReportID As String) As Boolean
        'Checks the reportcode against errorNumber to determine if certain errors are critical and as such the
        'app is not permitted to retry report
        'NOTE: This is a SINGLE SOURCE FILE LOCATION CONTAINING THIS FUNCTION, i.e. this function exists in one module only!

        '-2147016646, -2147016689, -2147016672, 429
        Dim sSql As String
        HasCriticalDataCollectionErrorOccurred = False
        If Not IsEmpty(strPrimaryReportID) Then
            sSql = "SELECT [ReportName] FROM [tblError] WHERE [ReportName] = " & Quotes(strPrimaryReportID) & " AND ( [ErrorNumber] = -2147016646 OR [ErrorNumber] = -2147016689 OR [ErrorNumber] = -2147016672 OR [ErrorNumber] = 429)"
            HasCriticalDataCollectionErrorOccurred = HasData(sSql, CurrentPath(strDatabasePathName))
        End If
    End Function


    ''' <summary>
    ''' Fixed table from quick report ID to the primary report ID handed to the report class.
    ''' Several quick reports share one primary report; for example, "QCAReport001" through
    ''' "QCAReport006" all map to "ComputerAccountReport1". Any ID not listed, custom query IDs
    ''' included, yields an empty string, which every caller treats as nothing to delegate.
    ''' </summary>
    Public Sub GetPrimaryReportID(ByVal strReportID As String, ByRef strPrimaryReportID As String)
        Select Case strReportID
            Case "QCONReport001", "QCONReport002", "QCONReport003"
                strPrimaryReportID = "ContactReport4"

            Case "QCONReport004", "QCONReport005"
                strPrimaryReportID = "ContactReport5"

            Case "QCONReport006"
                strPrimaryReportID = "ContactReport9"

                ''Computer Account
            Case "QCAReport001", "QCAReport002", "QCAReport003", "QCAReport004", "QCAReport005", "QCAReport006"
                strPrimaryReportID = "ComputerAccountReport1"

            Case "QCAReport007", "QCAReport008", "QCAReport009", "QCAReport010", "QCAReport011", "QCAReport012", "QCAReport013", "QCAReport014"

                strPrimaryReportID = "ComputerAccountReport3"

            Case "QCAReport015", "QCAReport016"
                strPrimaryReportID = "ComputerAccountReport5"

            Case "QCAReport017"
                strPrimaryReportID = "ComputerAccountReport9"

                ''Groups
            Case "QGReport001", "QGReport002", "QGReport003", "QGReport004", "QGReport005", "QGReport006", "QGReport014"
                strPrimaryReportID = "GroupReport1"

            Case "QGReport007"
                strPrimaryReportID = "GroupReport8"

            Case "QGReport009", "QGReport010", "QGReport011", "QGReport015", "QGReport016", "QGReport017"
                strPrimaryReportID = "GroupReport2"

            Case "QGReport008"
                strPrimaryReportID = "GroupReport3"

            Case "QGReport012", "QGReport013"
                strPrimaryReportID = "GroupReport4"

                ''Users        
            Case "QUReport001", "QUReport002", "QUReport004", "QUReport005", "QUReport006", "QUReport007", "QUReport008", "QUReport009", "QUReport010", "QUReport011", "QUReport012", "QUReport013", "QUReport014"
                strPrimaryReportID = "UserReport3"

            Case "QUReport003"
                strPrimaryReportID = "UserReport12"

            Case "QUReport015", "QUReport016", "QUReport017"
                strPrimaryReportID = "UserReport7"

            Case "QUReport018", "QUReport019", "QUReport020"
                strPrimaryReportID = "UserReport6"

            Case "QUReport021", "QUReport022"
                strPrimaryReportID = "UserReport13"

            Case "QUReport023", "QUReport024"
                strPrimaryReportID = "UserReport4"

            Case Else
                strPrimaryReportID = ""
        End Select
    End Sub

    ''' <summary>
    ''' Reads the object type of a custom query from tblCustomQueryMain, considering only rows whose
    ''' Obsolete column is 0. strObjectName is empty and the result is False when the ID is empty,
    ''' no row matches, or an error occurs. Only the first matching row is read.
    ''' </summary>
    Private Function GetObjectNameOfCustomReport(ByVal strReportID As String, ByRef strObjectName As String) As Boolean
        On Error GoTo PROC_ERR
        Dim rs As Object = Nothing
        Dim objConnection As Object = Nothing
        GetObjectNameOfCustomReport = False
        strObjectName = String.Empty

        If Not IsEmpty(strReportID) Then


            If OpenConnection(objConnection, GetSysDbPath("EVRENOSettings.src")) Then
                If OpenRecordSet(rs, "SELECT [Object Name] FROM tblCustomQueryMain WHERE [Custom Query Name] = " & Quotes(strReportID) & " AND [Obsolete] = 0", objConnection, CursorType.adOpenForwardOnly, RecordsetLockType.adLockReadOnly, CursorLocation.adUseServer) Then
                    If Not rs.EOF Then
                        strObjectName = rs("Object Name").Value
                        GetObjectNameOfCustomReport = True
                    End If
                    CloseRecordset(rs, True)
                End If
                CloseConnection(objConnection)
            End If
        End If


EXIT_PROC:
        If Not rs Is Nothing Then
            CloseRecordset(rs, True)
        End If

        If Not objConnection Is Nothing Then
            CloseConnection(objConnection)
        End If

        Exit Function
PROC_ERR:
        ' Errors are logged, the result is forced to False, and control resumes at the cleanup
        ' block so the connection is closed.
        Call WriteToLog(Err.Number, Err.Description, "QuickReport", "GetObjectNameOfCustomReport")
        GetObjectNameOfCustomReport = False
        Resume EXIT_PROC
    End Function

    ''' <summary>
    ''' Adds a backslash only when the folder path does not already end in one. For example,
    ''' "Folder" and "EVRENOSettings.src" give "Folder\EVRENOSettings.src". AppInstallFolderPath must
    ''' be set before any settings lookup; otherwise the path becomes "\EVRENOSettings.src".
    ''' </summary>
    Private Function GetSysDbPath(ByRef strFileName As String) As String
        Dim strDir As String
        strDir = Me.AppInstallFolderPath
        GetSysDbPath = strDir & IIf(Right(strDir, 1) = "\", "", "\") & strFileName
    End Function

    ''' <summary>
    ''' Lists the distinct tab IDs of a custom query. A client-side cursor is used so that
    ''' RecordCount is known before reading, which lets the array be sized exactly. strReportIDs is
    ''' reset to Nothing at the start, and the function returns True only when at least one ID was
    ''' read.
    ''' </summary>
    Public Function GetPrimaryReportIDsForCustomQuery(ByVal strReportID As String, ByRef strReportIDs() As String) As Boolean
        On Error GoTo PROC_ERR
        Dim rs As Object = Nothing
        Dim objConnection As Object = Nothing
        Dim rStart As Int16
        If Not IsNothing(strReportIDs) Then strReportIDs = Nothing
        GetPrimaryReportIDsForCustomQuery = False


        If OpenConnection(objConnection, GetSysDbPath("EVRENOSettings.src")) Then

            If OpenRecordSet(rs, "SELECT DISTINCT([Tab ID]) FROM tblCustomQueryDetails WHERE [Custom Query Name] = " & Quotes(strReportID), objConnection, CursorType.adOpenForwardOnly, RecordsetLockType.adLockReadOnly, CursorLocation.adUseClient) Then

                If Not rs.EOF Then

                    ' Example: three distinct tab IDs give an array with bounds 0 to 2, filled as
                    ' rStart steps through 0, 1 and 2.
                    ReDim strReportIDs(rs.RecordCount - 1)
                    rStart = -1

                    Do While Not rs.EOF
                        rStart = rStart + 1
                        strReportIDs(rStart) = rs("Tab ID").Value
                        rs.MoveNext()
                    Loop

                    If rStart >= 0 Then GetPrimaryReportIDsForCustomQuery = True
                End If
                CloseRecordset(rs, True)
            End If
            CloseConnection(objConnection)
        End If
EXIT_PROC:
        'If RecordSet then close it
        If Not rs Is Nothing Then
            CloseRecordset(rs, True)
        End If

        If Not objConnection Is Nothing Then
            CloseConnection(objConnection)
        End If

        Exit Function
PROC_ERR:
        Call WriteToLog(Err.Number, Err.Description, "Quick Report", "GetPrimaryReportIDsForCustomReport")
        GetPrimaryReportIDsForCustomQuery = False
        Resume EXIT_PROC
    End Function

    ''' <summary>
    ''' Builds and runs one SELECT DISTINCT ... INTO [query name] over all tab tables of a custom
    ''' query. The tables are joined on DomainName, HostName and, except for StarterGPO, the fully
    ''' qualified object name, and only rows for the current domain and host are kept. The function
    ''' returns True only when every lookup succeeds and ExecuteSQLCommand reports success; any
    ''' missing piece or error returns False.
    ''' </summary>
    Private Function ConsolidateDataAndCreateCustomReportTable(ByVal strCustomReportID As String) As Boolean
        Dim strDBName As String
        On Error GoTo PROC_ERR
        Dim lngCtr As Int16
        Dim strConsolidatedFields As String = ""
        Dim strPrimaryReportIDCustomObject As String
        Dim strReportName As String = Nothing
        Dim strBuildQuery As String
        Dim strPrimaryReportTables As String = ""
        Dim strConsolidatedFieldsArray() As String = Nothing
        Dim ReportTypeArray() As String
        Dim vArrPrimaryReportTables() As String = Nothing
        Dim strConsolidatedFilterFields As String


        strPrimaryReportIDCustomObject = ""
        Call GetObjectNameOfCustomReport(strCustomReportID, strPrimaryReportIDCustomObject)

        ' String.Compare with ignoreCase True, so "startergpo" matches as well. StarterGPO tables
        ' are joined on two keys only.
        If String.Compare(strPrimaryReportIDCustomObject, "StarterGPO", True) = 0 Then
            Array.Resize(strConsolidatedFieldsArray, 2)
            strConsolidatedFieldsArray(0) = "[DomainName]"
            strConsolidatedFieldsArray(1) = "[HostName]"
        Else
            Array.Resize(strConsolidatedFieldsArray, 3)
            strConsolidatedFieldsArray(0) = "[DomainName]"
            strConsolidatedFieldsArray(1) = "[HostName]"
            strConsolidatedFieldsArray(2) = "[Fully qualified domain name of object]"
        End If

        'GetConsolidatedFields returns the fields in the following format
        '"DomainName, HostName, ObjectName"
        ReDim ReportTypeArray(2)
        ' The filter values line up by index with the key columns. Domain and host are filtered,
        ' and the empty third value makes GetConsolidatedFilterFields skip a filter on the object
        ' name.
        ReportTypeArray(0) = mstrDomainName
        ReportTypeArray(1) = mstrHostName
        ReportTypeArray(2) = String.Empty

        If GetConsolidatedFieldsForCustomReport(strCustomReportID, strConsolidatedFields) Then

            If GetPrimaryReportTablesOfCustomReport(strCustomReportID, vArrPrimaryReportTables) Then

                strConsolidatedFilterFields = Me.GetConsolidatedFilterFields(vArrPrimaryReportTables, strConsolidatedFieldsArray, ReportTypeArray)


                If Not IsEmpty(strConsolidatedFilterFields) Then
                    strReportName = strCustomReportID
                    ' Example: field list F, query name Q and tables A and B give "SELECT DISTINCT
                    ' F INTO [Q] FROM A, B WHERE ..." once the table list and filter are appended.
                    strBuildQuery = "SELECT DISTINCT " & strConsolidatedFields & Space(1) & "INTO" & Space(1) & "[" & strReportName & "]" & Space(1) & "FROM"
                    For lngCtr = LBound(vArrPrimaryReportTables) To UBound(vArrPrimaryReportTables)
                        ' Tables are separated by ", ", which forms a cross join that the WHERE
                        ' conditions then narrow.
                        If lngCtr < UBound(vArrPrimaryReportTables) Then
                            strPrimaryReportTables = strPrimaryReportTables & vArrPrimaryReportTables(lngCtr) & ", "
                        Else
                            strPrimaryReportTables = strPrimaryReportTables & vArrPrimaryReportTables(lngCtr)
                        End If
                    Next lngCtr

                    strBuildQuery = strBuildQuery & Space(1) & strPrimaryReportTables & Space(1) & strConsolidatedFilterFields

                    If GetReportDatabaseName(mstrHostName, ReportTypeEnum.ReportTypeObjectQuickReports, String.Empty, strCustomReportID, strDBName) Then
                        ' The tab tables lie in the AppPath folder (gstrAppPath); Common.CurrentPath names the data folder.
                        ConsolidateDataAndCreateCustomReportTable = ExecuteSQLCommand(ReportDatabaseUtilities.CurrentPath(strDBName), strBuildQuery, True)
                    End If
                End If
            End If
        End If
' Reached on both the success and error paths, and clears the local arrays before leaving.
EXIT_PROC:
        'Set the variables to Nothing 
        If Not IsNothing(strConsolidatedFieldsArray) Then
            Array.Clear(strConsolidatedFieldsArray, 0, strConsolidatedFieldsArray.Length)
        End If

        If Not IsNothing(ReportTypeArray) Then
            Array.Clear(ReportTypeArray, 0, ReportTypeArray.Length)
        End If

        If Not IsNothing(vArrPrimaryReportTables) Then
            vArrPrimaryReportTables = Nothing
        End If

        Exit Function
PROC_ERR:
        Call WriteToLog(Err.Number, Err.Description, "Quick Report", "ConsolidateDataAndCreateCustomReportTable")
        ConsolidateDataAndCreateCustomReportTable = False
        Resume EXIT_PROC

    End Function

    ''' <summary>
    ''' Reads the stored field list of the custom query from tblCustomQueryFieldsList, first row
    ''' only. The text is used unchanged as the select list of the consolidating query. The result
    ''' is False when no row exists or an error occurs.
    ''' </summary>
    Private Function GetConsolidatedFieldsForCustomReport(ByVal strCustomReportID As String, ByRef strConsolidatedFields As String) As Boolean
        On Error GoTo PROC_ERR
        Dim rs As Object = Nothing
        Dim objConnection As Object = Nothing
        GetConsolidatedFieldsForCustomReport = False
        strConsolidatedFields = String.Empty


        If OpenConnection(objConnection, GetSysDbPath("EVRENOSettings.src")) Then

            If OpenRecordSet(rs, "SELECT [Fields-list] FROM tblCustomQueryFieldsList WHERE [Custom Query Name] = " & Quotes(strCustomReportID), objConnection, CursorType.adOpenForwardOnly, RecordsetLockType.adLockReadOnly, CursorLocation.adUseServer) Then
                If Not rs.EOF Then
                    strConsolidatedFields = rs("Fields-list").Value
                    GetConsolidatedFieldsForCustomReport = True
                End If
                CloseRecordset(rs, True)
            End If
            CloseConnection(objConnection)
        End If


EXIT_PROC:
        If Not rs Is Nothing Then
            CloseRecordset(rs, True)
        End If

        If Not objConnection Is Nothing Then
            CloseConnection(objConnection)
        End If

        Exit Function
PROC_ERR:
        Call WriteToLog(Err.Number, Err.Description, "Quick Report", "GetConsolidatedFieldsForCustomReport")
        GetConsolidatedFieldsForCustomReport = False
        Resume EXIT_PROC
    End Function


    ''' <summary>
    ''' Works like GetPrimaryReportIDsForCustomQuery but returns the distinct tab table names, which
    ''' become the FROM list. The first name returned becomes the anchor table of every join
    ''' condition in GetConsolidatedFilterFields.
    ''' </summary>
    Private Function GetPrimaryReportTablesOfCustomReport(ByVal strReportID As String, ByRef strTableName() As String) As Boolean
        On Error GoTo PROC_ERR
        Dim rs As Object = Nothing
        Dim objConnection As Object = Nothing
        Dim lngCtr As Int16
        GetPrimaryReportTablesOfCustomReport = False
        If Not IsNothing(strTableName) Then strTableName = Nothing


        If OpenConnection(objConnection, GetSysDbPath("EVRENOSettings.src")) Then

            If OpenRecordSet(rs, "SELECT DISTINCT([Tab Table Name]) FROM tblCustomQueryDetails WHERE [Custom Query Name] = " & Quotes(strReportID), objConnection, CursorType.adOpenForwardOnly, RecordsetLockType.adLockReadOnly, CursorLocation.adUseClient) Then
                If Not rs.EOF Then

                    ' The client-side cursor opened above makes RecordCount valid here, so the
                    ' array exactly fits the rows read.
                    ReDim strTableName(rs.RecordCount - 1)
                    lngCtr = -1
                    Do While Not rs.EOF
                        lngCtr = lngCtr + 1
                        strTableName(lngCtr) = rs("Tab Table Name").Value
                        rs.MoveNext()
                    Loop

                    GetPrimaryReportTablesOfCustomReport = True
                End If
                CloseRecordset(rs, True)
            End If
            CloseConnection(objConnection)
        End If


EXIT_PROC:
        If Not rs Is Nothing Then
            CloseRecordset(rs, True)
        End If

        If Not objConnection Is Nothing Then
            CloseConnection(objConnection)
        End If

        Exit Function
PROC_ERR:
        Call WriteToLog(Err.Number, Err.Description, "Quick Report", "GetPrimaryReportTablesOfCustomReport")
        GetPrimaryReportTablesOfCustomReport = False
        Resume EXIT_PROC
    End Function

    'Builds the filter criteria to consolidate the fields of the report tabs
    Private Function GetConsolidatedFilterFields(ByRef ArrayPrimaryReportTables() As String, ByRef ArrayConsolidatedFields() As String, ByRef strFilterValues() As String) As String
        'Construct the Filter criteria query
        '*****This function will work only when the Headers - DomainName and HostName
        '*****and the values are in the same sequence in the arrays.

        Dim lngArrCtr, lngArrCtr1 As Int16
        Dim strConsolidatedFilterFields As String = ""
        GetConsolidatedFilterFields = String.Empty

        ' Returns an empty string when any of the three arrays is Nothing. The key columns and
        ' filter values must share the same order, because they are matched by index.
        If Not IsNothing(ArrayPrimaryReportTables) And _
           Not IsNothing(ArrayConsolidatedFields) And _
           Not IsNothing(strFilterValues) Then
            'This is the first part
            For lngArrCtr = 0 To UBound(ArrayConsolidatedFields)
                ' The first key is always filtered, even when its value is blank; later keys are
                ' filtered only when their trimmed value is not empty.
                If lngArrCtr = 0 Then
                    strConsolidatedFilterFields = "WHERE " & ArrayPrimaryReportTables(0) & "." & ArrayConsolidatedFields(lngArrCtr) & " = " & Quotes(strFilterValues(lngArrCtr))
                ElseIf Not IsEmpty(Trim(strFilterValues(lngArrCtr))) Then
                    strConsolidatedFilterFields = strConsolidatedFilterFields & " AND " & ArrayPrimaryReportTables(0) & "." & ArrayConsolidatedFields(lngArrCtr) & " = " & Quotes(strFilterValues(lngArrCtr))
                End If
            Next lngArrCtr

            ' Example: tables A and B, keys [DomainName], [HostName] and the object-name column,
            ' and values "d", "h" and "". The result is WHERE A.[DomainName] = Quotes("d") AND
            ' A.[HostName] = Quotes("h"), followed by the equalities of A and B on all three keys,
            ' each joined with AND. With one table only the filter part is produced.
            If UBound(ArrayPrimaryReportTables) > 0 Then

                'changed from 3 to Ubound(ArrayConsoliuatedFiels)
                For lngArrCtr1 = 1 To UBound(ArrayPrimaryReportTables)
                    For lngArrCtr = 0 To UBound(ArrayConsolidatedFields)
                        ' Every key column is equated for every extra table, including keys whose
                        ' filter value was blank.
                        strConsolidatedFilterFields = strConsolidatedFilterFields & " AND " & ArrayPrimaryReportTables(0) & "." & ArrayConsolidatedFields(lngArrCtr) & " = " & ArrayPrimaryReportTables(lngArrCtr1) & "." & ArrayConsolidatedFields(lngArrCtr)
                    Next lngArrCtr
                Next lngArrCtr1
            End If

            GetConsolidatedFilterFields = strConsolidatedFilterFields

        End If
    End Function

End Class
