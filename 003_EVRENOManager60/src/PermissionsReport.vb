' Drives the two object-based permissions reports. It collects permission data into report
' databases and builds the SQL that reads that data back. Collect reads per-report settings from
' EVRENOPermissionsRpt.src in the AppInstallFolderPath folder. It then makes sure the header
' database, EVRENOEnum.ark and each per-object database exist under AppPath, and passes each
' configured object type to a MelteRio collector. Query and DefaultQuery join Fields, GetFromWhere
' and GetOrderBy into a SELECT over [tblPermissions]; Query also adds saved criteria and an
' account-name filter. Host, domain, credentials and both folder paths must be set before either
' path runs, because every file path and WHERE clause is built from them.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.Win32
Imports System
Imports System.IO
Imports System.Math
Imports System.Windows.Forms
Imports EvrenoReporting
Imports EvrenoReporting.ReportDatabaseUtilities
''' <summary>
''' The ProgId attribute lets COM clients create the class by that name. Reports are identified by
''' the two ID constants below, and GetReportIDFromName maps the display names to them.
''' </summary>
<System.Runtime.InteropServices.ProgId("PermissionsReport_NET.PermissionsReport")> Public Class PermissionsReport
    
    ''' <summary>
    ''' These IDs are matched against the [Report Name] column of every settings table read here,
    ''' and GetOrderBy and GetReportIDFromName select on them.
    ''' </summary>
    Const OBJECT_BASED_PERMISSION_REPORT1 As String = "PermissionsReport1"
    Const OBJECT_BASED_PERMISSION_REPORT2 As String = "PermissionsReport2"
    ''' <summary>
    ''' Module name written into every WriteToLog and SetErrorInfo call from this class, so log
    ''' entries can be traced back to it.
    ''' </summary>
    Const PERMISSIONS_REPORTS As String = "PermissionsReports"
    
    'Local variable(s) to hold property value(s)
    Private gstrAppPath As String 'Local copy
    ''' <summary>
    ''' The credentials and names are filled only through the write-only properties below. Collect
    ''' copies them onto each collector, and the host and domain also scope each WHERE clause built
    ''' here.
    ''' </summary>
    Private gstrUserName As String 'Local copy
    Private gstrDomainName As String 'Local copy
    Private gstrPassword As String 'Local copy
    Private gstrHostName As String
    ''' <summary>
    ''' Header database file name, relative to AppPath. The first Collect sets it, or GetDbName
    ''' fills it lazily. Nothing here clears it, so a later Collect with a different header name
    ''' does not replace it.
    ''' </summary>
    Private gstrDatabasePathName As String
    
    ''' <summary>
    ''' Starts as ReportTypeUnknown from Sub New, and the first Collect call replaces it with the
    ''' caller's type.
    ''' </summary>
    Dim iReportType As EVRENOManager60.Support.Common.ReportTypeEnum
    
    'connection to Active Directory.
    Dim blnUseSSL As Boolean
    Dim g_booUseGlobalCatalog As Boolean
    Dim blnReserved As Boolean
    
    ''' <summary>
    ''' Passed to each collector in Collect and to SetErrorInfo when saved criteria fail validation
    ''' in Query.
    ''' </summary>
    Private gstrTargetHostName As String
    ''' <summary>
    ''' Folder that holds the settings sources EVRENOPermissionsRpt.src and EVRENOSettings.src,
    ''' resolved by GetAppFolderAbsolutePath. It is separate from AppPath, where the generated
    ''' databases, EVRENOEnum.ark and the error log live.
    ''' </summary>
    Private gstrAppInstallFolderPath As String
    
    Public Property AppInstallFolderPath() As String
        Get
            Return gstrAppInstallFolderPath
        End Get
        Set(ByVal Value As String)
            gstrAppInstallFolderPath = Value
        End Set
    End Property
    
    ''' <summary>
    ''' Host name of the machine being reported on, as opposed to HostName, which scopes the
    ''' database rows.
    ''' </summary>
    Public Property TargetHostName() As String
        Get
            Return gstrTargetHostName
        End Get
        Set(ByVal value As String)
            gstrTargetHostName = value
        End Set
    End Property
    
    ' This option is set before opening the engine for a specific report
    Public Property AppPath() As String
        Get
            AppPath = gstrAppPath
        End Get
        Set(ByVal Value As String)
            gstrAppPath = Value
            ' The value is also stored in EvrenoConstants.gstrAppPath, so the instance that last
            ' sets AppPath determines that value.
            EvrenoConstants.gstrAppPath = Value
        End Set
    End Property
    
    ''' <summary>
    ''' HostName and DomainName feed the [HostName] and [DomainName] conditions in GetFromWhere and
    ''' the tblStatus checks in Collect, so they must be set before either query property or Collect
    ''' is used.
    ''' </summary>
    Public WriteOnly Property HostName() As String
        Set(ByVal value As String)
            gstrHostName = value
        End Set
    End Property
    Public WriteOnly Property ConnectAsPassword() As String
        Set(ByVal Value As String)
            gstrPassword = Value
        End Set
    End Property
    Public WriteOnly Property DomainName() As String
        Set(ByVal value As String)
            gstrDomainName = value
        End Set
    End Property
    Public WriteOnly Property ConnectAsUser() As String
        Set(ByVal Value As String)
            gstrUserName = Value
        End Set
    End Property
    ''' <summary>
    ''' Default indexed property, so obj(reportID) returns this. It gives the bare query: the field
    ''' list plus the domain and host WHERE clause, with no saved criteria, no account filter and no
    ''' ORDER BY. The result is an empty string when either part is empty, for example when the
    ''' report has no rows in tblPermissionRptFieldDetails.
    ''' </summary>
    Default Public ReadOnly Property DefaultQuery(ByVal strReportID As String) As String
        Get
            Dim strTemp As String = String.Empty
            Dim strReportFields As String
            Dim strFromWhere As String
            
            strReportFields = Me.Fields(strReportID)
            strFromWhere = GetFromWhere(strReportID)
            If Not ReportDatabaseUtilities.ISEmpty(strReportFields) And Not ReportDatabaseUtilities.ISEmpty(strFromWhere) Then
                strTemp = "Select " & strReportFields & strFromWhere
            End If
            DefaultQuery = strTemp
        End Get
    End Property
    'Criteria page display -criteria name , filter condition , criteria value
    Public ReadOnly Property Query(ByVal strReportID As String) As String
        Get
            ' After any error the handler logs it and resumes at L2, so the query is still
            ' assembled from whatever parts were obtained before the failure.
            On Error GoTo LocalError
            Dim strQuery As String
            Dim strReportFields As String
            Dim strFromWhere As String
            Dim strCurrentFilter As String
            Dim strOrderBy As String
            Dim varOutputFilterCriteria As Object = Nothing
            Dim lngIndex As Integer
            Dim varRefShortNameList As Object = Nothing
            Dim varAllFieldsInDB As Object
            Dim strAccountListFilterCondition As String = ""
            Dim varADUserNameList As Object = Nothing
            Dim varADObjectSIDList As Object = Nothing
            
            
            strReportFields = String.Empty
            strCurrentFilter = String.Empty
            ' An empty result is returned when the field list or the FROM/WHERE part comes back
            ' empty.
            Query = String.Empty
            
            strReportFields = Me.Fields(strReportID)
            strFromWhere = GetFromWhere(strReportID)
            strOrderBy = GetOrderBy(strReportID)
            
            
            ' Format option 4 with array output returns the saved criteria for the report as an
            ' array of condition fragments. The loop joins them with single spaces into one
            ' string, which is later appended after AND.
            Call Me.GetFilterCriteria(Me.GetAppFolderAbsolutePath("EVRENOSettings.src"), strReportID, 4, EvrenoConstants.FilterOutputFormat.FilterConditionOutputFormatArray, varOutputFilterCriteria)
            
            If Not IsNothing(varOutputFilterCriteria) Then
                For lngIndex = 0 To UBound(varOutputFilterCriteria)
                    strAccountListFilterCondition = strAccountListFilterCondition & varOutputFilterCriteria(lngIndex) & Space(1)
                Next
            End If
            
            
            varAllFieldsInDB = Me.GetAllFields(strReportID)
            ' The saved criteria are checked against the report's columns. If they fail and the
            ' check returned reference names, an error record is written against the header
            ' database using the first two of those names. The criteria are still appended to the
            ' query below either way.
            If Not IsValidReportCriteria(varOutputFilterCriteria, varAllFieldsInDB, varRefShortNameList, Me.GetAppFolderAbsolutePath(String.Empty), Me.GetInstallFolderAbsolutePath("EVRENOErrorLog.Log")) Then
                If Not IsNothing(varRefShortNameList) Then
                    Dim strReportName As String
                    
                    strReportName = GetDbName(strReportID)
                    If Not ReportDatabaseUtilities.ISEmpty(strReportName) Then
                        Call SetErrorInfo(strReportName, gstrHostName, gstrTargetHostName, strReportID, "Apply report criteria", varRefShortNameList(0), varRefShortNameList(1), PERMISSIONS_REPORTS, "Query")
                    End If
                End If
            End If
            
            ' The account names saved for this report become an OR-chained [Name] filter. The SIDs
            ' are read alongside them, but only the names go into the filter.
            If Me.GetPermissionReportAccountList(Me.GetAppFolderAbsolutePath("EVRENOPermissionsRpt.src"), strReportID, varADUserNameList, varADObjectSIDList) Then
                Call PrepareAccountListFilterCondition(varADUserNameList, strCurrentFilter)
            End If

L2:
            
            ' Example: with fields "[Name],[Owner]", one criterion and one account filter, the
            ' result is SELECT [Name],[Owner] From [tblPermissions] where [DomainName] = quoted
            ' domain and [HostName] = quoted host AND criterion AND (account filter) ORDER BY
            ' [OBJECT NAME], [Object Type].
            If Not ReportDatabaseUtilities.ISEmpty(strReportFields) And Not ReportDatabaseUtilities.ISEmpty(strFromWhere) Then
                'Generate Query
                strQuery = "SELECT " & strReportFields & strFromWhere
                
                If Not IsNothing(varOutputFilterCriteria) Then
                    strQuery = strQuery & " AND " & strAccountListFilterCondition
                End If
                
                If Not ReportDatabaseUtilities.ISEmpty(Trim(strCurrentFilter)) Then
                    strQuery = strQuery & " AND" & " (" & strCurrentFilter & ")"
                End If
                
                strQuery = strQuery & strOrderBy
                Query = strQuery
            End If
            
            
            ' The intermediate arrays are released before the normal exit; the error path skips
            ' this and resumes at L2 instead.
            If Not IsNothing(varRefShortNameList) Then varRefShortNameList = Nothing
            If Not IsNothing(varAllFieldsInDB) Then varAllFieldsInDB = Nothing
            If Not IsNothing(varOutputFilterCriteria) Then varOutputFilterCriteria = Nothing
            If Not IsNothing(varADUserNameList) Then varADUserNameList = Nothing
            If Not IsNothing(varADObjectSIDList) Then varADObjectSIDList = Nothing
            Exit Property
            
LocalError:
            Call WriteToLog(Err.Number, Err.Description, PERMISSIONS_REPORTS, "Query")
            Resume L2
        End Get
    End Property
    ''' <summary>
    ''' Both reports read the single table [tblPermissions], so the report ID is not consulted.
    ''' Collect passes element 0 to each collector as the target table name.
    ''' </summary>
    Public ReadOnly Property GetTableName(ByVal strReportID As String) As String()
        Get
            Dim arrTableNames(0) As String
            
            arrTableNames(0) = "[tblPermissions]"
            
            GetTableName = Microsoft.VisualBasic.Compatibility.VB6.Support.CopyArray(arrTableNames)
        End Get
    End Property
    ''' <summary>
    ''' Maps a tab display name to its report ID. Any text up to and including the first hyphen is
    ''' dropped, then the rest is compared exactly and case-sensitively with the two known names.
    ''' Any other text yields an empty ID.
    ''' </summary>
    Private ReadOnly Property GetReportIDFromName(ByVal strName As String) As String
        Get
            Dim strReportID As String = ""
            
            Dim strTempName As String
            strTempName = Trim(strName)
            ' InStr returns the hyphen position, and a nonzero position counts as True. Example:
            ' "Domain-Security Permissions" has its hyphen at 7 of 27 characters, so Right keeps
            ' the last 20, "Security Permissions", which maps to PermissionsReport1.
            If InStr(strTempName, "-", CompareMethod.Binary) Then
                strTempName = VB.Right(strTempName, Len(strTempName) - InStr(strTempName, "-", CompareMethod.Binary))
            End If
            
            Select Case strTempName
                Case "Security Permissions"
                    strReportID = OBJECT_BASED_PERMISSION_REPORT1
                Case "Auditing Permissions"
                    strReportID = OBJECT_BASED_PERMISSION_REPORT2
            End Select
            
            GetReportIDFromName = strReportID
        End Get
    End Property
    ''' <summary>
    ''' Returns the same "name;reportID" entries as GetTabNames, handed back as a copied array.
    ''' </summary>
    Public ReadOnly Property GetReportCategories(Optional ByVal ListOption As Short = 0) As String()
        Get
            Dim arrFirstColList() As String
            
            arrFirstColList = Me.GetTabNames(ListOption)
            
            GetReportCategories = Microsoft.VisualBasic.Compatibility.VB6.Support.CopyArray(arrFirstColList)
        End Get
    End Property
    
    Public ReadOnly Property GetTabNames(Optional ByVal ListOption As Short = 0) As String()
        Get
            Dim arrFirstColList() As String = Nothing
            Dim index As Short
            Dim strReportID As String
            
            
            ' Only ListOption 0 fills the list, with the two report display names in tab order.
            Select Case ListOption
                
                Case 0
                    ReDim arrFirstColList(1)
                    arrFirstColList(0) = "Security Permissions"
                    arrFirstColList(1) = "Auditing Permissions"
            End Select
            
            ' Each entry becomes "display name;report ID", for example "Security
            ' Permissions;PermissionsReport1". Callers split on the semicolon to recover the ID.
            For index = 0 To UBound(arrFirstColList)
                strReportID = Me.GetReportIDFromName(Trim(arrFirstColList(index)))
                arrFirstColList(index) = arrFirstColList(index) & ";" & strReportID
            Next
            GetTabNames = Microsoft.VisualBasic.Compatibility.VB6.Support.CopyArray(arrFirstColList)
        End Get
    End Property
    ''' <summary>
    ''' Both known reports sort by object name, then by object type. An unknown ID gets an empty
    ''' string, so the query has no ORDER BY.
    ''' </summary>
    Private ReadOnly Property GetOrderBy(ByVal strReportID As String) As String
        Get
            Dim varReturnValue As String
            varReturnValue = String.Empty
            
            Select Case strReportID
                Case OBJECT_BASED_PERMISSION_REPORT1
                    varReturnValue = " ORDER BY [OBJECT NAME], [Object Type]"
                Case OBJECT_BASED_PERMISSION_REPORT2
                    varReturnValue = " ORDER BY [OBJECT NAME], [Object Type]"
            End Select
            GetOrderBy = varReturnValue
        End Get
    End Property
    
    ''' <summary>
    ''' The WHERE clause ignores the report ID and depends only on gstrDomainName and gstrHostName.
    ''' Because it begins with a space, it can be appended directly after the field list.
    ''' </summary>
    Private ReadOnly Property GetFromWhere(ByVal strReportID As String) As String
        Get
            Dim strFromWhere As String
            Dim strTableName As String
            strTableName = "[tblPermissions]"
            strFromWhere = " From " & strTableName & " where [DomainName] = " & Quotes(gstrDomainName) & " and [HostName] = " & Quotes(gstrHostName)
            GetFromWhere = strFromWhere
        End Get
    End Property
    ''' <summary>
    ''' Builds the bracketed, comma-separated column list for a SELECT from GetAllFields. On error
    ''' the handler logs it and returns whatever part of the list was built so far.
    ''' </summary>
    Public ReadOnly Property Fields(ByVal strReportID As String) As String
        Get
            On Error GoTo LocalError
            Dim strReportFields As String = ""
            Dim varAllFields As Object
            
            Dim lngIndex As Short
            Dim lngCount As Short
            varAllFields = Me.GetAllFields(strReportID)
            
            strReportFields = String.Empty
            If Not IsNothing(varAllFields) Then
                lngCount = UBound(varAllFields)
                ' Example: the fields {"Name","Object Name","Owner"} become "[Name],[Object
                ' Name],[Owner]". The comma is added only before the last index, so there is no
                ' trailing comma.
                For lngIndex = 0 To lngCount
                    strReportFields = strReportFields & "[" & varAllFields(lngIndex) & "]"
                    If lngIndex < lngCount Then strReportFields = strReportFields & ","
                Next
            End If
            
L2:
            Fields = strReportFields
            Exit Property
            
LocalError:
            Call WriteToLog(Err.Number, Err.Description, PERMISSIONS_REPORTS, "Fields")
            Resume L2
        End Get
    End Property
    ''' <summary>
    ''' Gives the nine display columns a permissions report shows by default. Every one of them is a
    ''' column of the [tblPermissions] table created in CreateADObjectReportDatabase.
    ''' </summary>
    Public ReadOnly Property GetPermissionsReportDefaultFieldList() As Object
        Get
            Dim varReturnValue As Object
            Dim varTempList() As Object = {"Name", "Object Name", _
                                            "Object Type", "Owner", "Fully qualified domain name of object", _
                                            "Type", "Permissions", "Inherited", _
                                            "Apply To"}
            varReturnValue = varTempList
            GetPermissionsReportDefaultFieldList = varReturnValue
        End Get
        
    End Property
    ''' <summary>
    ''' Reads the report's column names from tblPermissionRptFieldDetails in
    ''' EVRENOPermissionsRpt.src, ordered by [Sno], and returns them as a string array. It returns
    ''' Nothing when the settings path is empty, the connection or record set fails to open, or an
    ''' error occurs.
    ''' </summary>
    Public ReadOnly Property GetAllFields(ByVal strReportID As String) As Object
        Get
            On Error GoTo LocalError
            Dim varReturnValue As Object
            
            Dim strAllFields As String = "" 'Get constructed from recordset
            Dim rsFieldList As Object = Nothing
            Dim cnConnection As Object = Nothing
            Dim strSQL As String
            Dim strHostNameDBField As String
            Dim strDomainNameDBField As String
            Dim strFolderAbsolutePath As String
            
            varReturnValue = Nothing
            
            strFolderAbsolutePath = Me.GetAppFolderAbsolutePath("EVRENOPermissionsRpt.src")
            
            If Not ReportDatabaseUtilities.ISEmpty(strFolderAbsolutePath) Then 'Application installation path is specified.
                
                strSQL = "SELECT [Field Name] FROM tblPermissionRptFieldDetails" & _
                         " WHERE [Report Name] = " & Quotes(strReportID) & Space(1) & "ORDER BY [Sno]"
                
                If OpenConnection(cnConnection, strFolderAbsolutePath) Then
                    If OpenRecordSet(rsFieldList, strSQL, cnConnection, EvrenoConstants.CursorType.adOpenForwardOnly, EvrenoConstants.RecordsetLockType.adLockReadOnly, EvrenoConstants.CursorLocation.adUseClient) Then
                        ' Mid strips the brackets: "[DomainName]" has 12 characters, so Mid from
                        ' position 2 for 10 gives "DomainName". Both columns are left out of the
                        ' list because GetFromWhere fixes their values, so every row would hold
                        ' the same value.
                        strDomainNameDBField = Mid("[DomainName]", 2, Len("[DomainName]") - 2)
                        strHostNameDBField = Mid("[HostName]", 2, Len("[HostName]") - 2)
                        Do While Not rsFieldList.EOF
                            If rsFieldList("Field Name").Value <> strDomainNameDBField And _
                                rsFieldList("Field Name").Value <> strHostNameDBField Then
                                    If ReportDatabaseUtilities.ISEmpty(strAllFields) Then
                                        strAllFields = rsFieldList("Field Name").Value
                                    Else
                                        strAllFields = strAllFields & "," & rsFieldList("Field Name").Value
                                    End If
                            End If
                            rsFieldList.MoveNext()
                        Loop
                        ' Split turns the joined names back into the returned array, keeping the
                        ' [Sno] order.
                        varReturnValue = VB.Split(strAllFields, ",")
                        Call CloseRecordset(rsFieldList, True)
                    End If
                    
                    Call CloseConnection(cnConnection)
                End If
            End If
' L2 is reached on a normal exit as well as after an error. It closes whichever connection objects
' are still set, so a failure in the middle of the read still releases them.
L2:
            If Not rsFieldList Is Nothing Then Call CloseRecordset(rsFieldList, True)
            If Not cnConnection Is Nothing Then Call CloseConnection(cnConnection)
            GetAllFields = varReturnValue
            Exit Property
LocalError:
            
            Call WriteToLog(Err.Number, Err.Description, PERMISSIONS_REPORTS, "GetAllFields")
            Resume L2
        End Get
        
    End Property
    Private Property ReportType() As EVRENOManager60.Support.Common.ReportTypeEnum
        Get
            ReportType = iReportType
        End Get
        Set(ByVal value As EVRENOManager60.Support.Common.ReportTypeEnum)
            iReportType = value
        End Set
    End Property
    ''' <summary>
    ''' Creates the filter helper for one object type through EvaluateClassName and asks it for the
    ''' permissions filter of this report. Returns True when the result is not an array, or is an
    ''' array that is not Nothing. Returns False when no helper matches the name or an error occurs.
    ''' Collect relies on the ByRef output.
    ''' </summary>
    Private Function GetFilterClassName(ByVal strName As String, ByVal strReportID As String, ByRef varFilterRulesInfo As Object) As Boolean
        On Error GoTo LocalError
        Dim objClassForm As Object = Nothing
        GetFilterClassName = False
        
        Call EvaluateClassName(strName, objClassForm)
        
        If objClassForm Is Nothing Then
        Else
            varFilterRulesInfo = objClassForm.GetPermissionsReportFilterClassName(strReportID)
            
            If IsArray(varFilterRulesInfo) Then
                If Not IsNothing(varFilterRulesInfo) Then
                    GetFilterClassName = True
                End If
            Else
                GetFilterClassName = True
            End If
        End If
        
        objClassForm = Nothing
        
        Exit Function
        
LocalError:
        Call WriteToLog(Err.Number, Err.Description, PERMISSIONS_REPORTS, "GetFilterClassName")
        GetFilterClassName = False
    End Function
    ''' <summary>
    ''' Collects permission data for one report. It works out the previous run's status, may delete
    ''' existing data, then runs one collector per configured object type. It returns False when it
    ''' exits early (refresh declined, background mode after a canceled run, or data already
    ''' collected) or on error. Otherwise it returns True, even if no collector ran.
    ''' strCollectionStatus comes back as "Not collected", "Canceled" or "Done".
    ''' </summary>
    Public Function Collect(ByRef strCollectionStatus As String, ByVal strReportID As String, ByVal iReportType As Short, ByVal strReportHdrDatabaseName As String, ByVal lngWndHandle As Integer, ByVal blnRefreshData As Boolean, ByVal IsScheduleMode As Boolean) As Boolean
        On Error GoTo LocalError
        Dim IsSupportMultiModules As Boolean
        Dim shFilterGroup As Short
        Dim shFilterSubGroup As Short
        Dim blnADEnumExist As Boolean
        Dim blnRetVal As Boolean
        Dim blnCriticalErrorOccurred As Boolean
        Dim blnCreateDB As Boolean
        Dim blnRefreshConfirmed As Boolean
        Dim blnDBExist As Boolean
        Dim intCtr As Short
        Dim dlgResult As DialogResult
        Dim varObjCollClass As Object = Nothing
        Dim strColumnName As String
        Dim strMsg As String
        Dim strAuditReportDatabaseName As String
        Dim strADObjectList() As String
        Dim varADOjbAttCriteriaPair As Object
        Dim varContainerDNList As Object
        Dim varContainerLevelList As Object
        Dim varADObjectFilter As Object = Nothing
        Dim varIncludeSubContainerList As Object
        Dim varADObjAttPair As Object = Nothing
        
        varADOjbAttCriteriaPair = Nothing
        varContainerDNList = Nothing
        varIncludeSubContainerList = Nothing
        varContainerLevelList = Nothing
        strAuditReportDatabaseName = String.Empty
        strColumnName = String.Empty
        
        ' This status stays in place when the header database does not exist or its tblStatus
        ' table is empty.
        strCollectionStatus = "Not collected"

        ' Only the first call stores the header database name, and GetDbName later builds its path
        ' from it.
        If ReportDatabaseUtilities.ISEmpty(gstrDatabasePathName) Then
            SetDatabasePathName(strReportHdrDatabaseName)
        End If
        
        ' The parameter iReportType shadows the field, so Me.iReportType reads the field and the
        ' unqualified name on the next line is the parameter. The caller's type is adopted only
        ' while the field is still unknown.
        If Me.iReportType = EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeUnknown Then
            ReportType = iReportType
        End If
        
        blnRefreshConfirmed = False
        blnRetVal = False
        blnCriticalErrorOccurred = False
        Collect = False
        
        ' Dir with these attribute flags also finds read-only, hidden and system files, so a
        ' nonempty result means the header database exists. A tblStatus row with ReportStatus "C"
        ' for this domain and host marks the run as canceled; any other rows mean done.
        If Len(Dir(GetInstallFolderAbsolutePath(strReportHdrDatabaseName), FileAttribute.ReadOnly Or FileAttribute.Hidden Or FileAttribute.System Or FileAttribute.Archive)) <> 0 Then
            If GetRecordCount("[tblStatus]", GetInstallFolderAbsolutePath(strReportHdrDatabaseName), "") <> 0 Then
                If HasData("SELECT [ReportStatus] FROM tblStatus WHERE [DomainName] = " & Quotes(gstrDomainName) & " AND [HostName] = " & Quotes(gstrHostName) & " AND [ReportStatus] = " & Quotes("C"), GetInstallFolderAbsolutePath(strReportHdrDatabaseName)) Then
                    strCollectionStatus = "Canceled"
                Else
                    strCollectionStatus = "Done"
                End If
            End If
        End If

        ' Without an explicit refresh, a canceled previous run either asks the user (UI mode, with
        ' a nonzero window handle) or stops quietly.
        If Not blnRefreshData Then
            If strCollectionStatus = "Canceled" Then
                'Check Continuation from the last run.
                If lngWndHandle <> 0 Then
                    'If UI Mode, Show Message Option to Continue
                    dlgResult = MessageBox.Show("The previous data collection was canceled." & vbCrLf & "Do you want to refresh data?", "EVRENO", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                    If dlgResult = DialogResult.No Then
                        'User does not want to refresh data, Quit data collection
                        Exit Function
                    End If
                    'Set flag to his selection to YES for Refresh data
                    blnRefreshConfirmed = True
                Else
                    'Quit processing the current report in the background mode or when the option is set for no refresh data
                    'in the schedule mode
                    Exit Function
                End If
            End If
        End If
        
        'Get the list of Module/tables related to given report ID
        strADObjectList = GetTableName(strReportID)
        
        ' The object type names configured for the report are loaded first, then mapped to their
        ' per-object database file names in a parallel array, which the refresh branch below uses
        ' to delete files.
        Call GetADObjectNameList(strReportID, varADOjbAttCriteriaPair)
        Call GetReportDatabaseNameList(strReportID, varADOjbAttCriteriaPair, varADObjAttPair)
        
        ' A refresh deletes the per-object databases, the header database and EVRENOEnum.ark. This
        ' must happen before the existence checks in the loop, which recreate them empty.
        If blnRefreshData Or blnRefreshConfirmed Then
            If Not IsNothing(varADObjAttPair) Then
                For intCtr = 0 To UBound(varADObjAttPair)
                    If Not ReportDatabaseUtilities.ISEmpty(Trim(varADObjAttPair(intCtr))) Then
                        'Take module related db name
                        DeleteFile(GetInstallFolderAbsolutePath(CStr(varADObjAttPair(intCtr))))
                    End If
                Next
            End If
            DeleteFile(GetInstallFolderAbsolutePath(strReportHdrDatabaseName))
            DeleteFile(GetInstallFolderAbsolutePath("EVRENOEnum.ark"))
        Else
            ' Without a refresh, a "Done" status ends the call with False, so only a "Not
            ' collected" status goes on to collection.
            If strCollectionStatus = "Done" Then
                Exit Function
            ElseIf strCollectionStatus = "Error" Then
                Exit Function
            End If
        End If
        
        If strCollectionStatus <> "Done" Or blnRefreshData Then
            ' The report template ID becomes the filter group passed to every collector. The scan
            ' option for this domain stays -1 when no row exists for the report and domain.
            Call GetPermissionReportTemplateID(Me.GetAppFolderAbsolutePath("EVRENOPermissionsRpt.src"), strReportID, shFilterGroup)
            Call GetPermissionReportDomainScanOption(Me.GetAppFolderAbsolutePath("EVRENOPermissionsRpt.src"), strReportID, gstrDomainName, shFilterSubGroup)
            
            ' Scan option 1 loads the container DN, level and include-subcontainer lists, which
            ' the collectors receive as parallel arrays.
            If shFilterSubGroup = 1 Then
                Call GetPermissionsReportContainerList(Me.GetAppFolderAbsolutePath("EVRENOPermissionsRpt.src"), strReportID, gstrDomainName, varContainerDNList, varIncludeSubContainerList, varContainerLevelList)
            End If
            
            blnDBExist = False
            blnADEnumExist = False
            ' A scan option of -1 means the report has no settings for this domain, so nothing is
            ' collected, the message in the Else branch is logged, and Collect still returns True.
            If shFilterSubGroup <> -1 Then
                ' If no object names were found, the array is Nothing and UBound raises an error.
                ' Control then goes to LocalError, so Collect returns False.
                For intCtr = 0 To UBound(varADOjbAttCriteriaPair)
                    If Not ReportDatabaseUtilities.ISEmpty(Trim(varADOjbAttCriteriaPair(intCtr))) Then
                        
                        strColumnName = varADOjbAttCriteriaPair(intCtr)
                        
                        
                        ' The name comparison ignores case. GroupPolicyObject and WMIFilter also
                        ' set IsSupportMultiModules, and the flag stays True for every later
                        ' object type in this loop.
                        Select Case LCase(strColumnName)
                            Case LCase("Domain")
                                varObjCollClass = New MelteRio.Domain
                            Case LCase("OrganizationalUnit")
                                varObjCollClass = New MelteRio.OrganizationalUnit
                            Case LCase("ComputerAccount")
                                varObjCollClass = New MelteRio.ComputerAccount
                            Case LCase("Site")
                                varObjCollClass = New MelteRio.Site
                            Case LCase("User")
                                varObjCollClass = New MelteRio.User
                            Case LCase("Group")
                                varObjCollClass = New MelteRio.Group
                            Case LCase("Contact")
                                varObjCollClass = New MelteRio.Contact
                            Case LCase("GroupPolicyObject")
                                IsSupportMultiModules = True
                                varObjCollClass = New MelteRio.GroupPolicyObject
                            Case LCase("WMIFilter")
                                IsSupportMultiModules = True
                                varObjCollClass = New MelteRio.WMIFilter
                            Case LCase("PasswordSettingsObject")
                                varObjCollClass = New MelteRio.PasswordSettingsObject
                            Case LCase("ForeignSecurityPrincipal")
                                varObjCollClass = New MelteRio.ForeignSecurityPrincipal
                        End Select
                    End If
                        
                    ' The collector is set back to Nothing at the end of each handled pass, so
                    ' blank or unrecognised names leave it Nothing and are skipped.
                    If Not varObjCollClass Is Nothing Then
                        Call GetFilterClassName(strColumnName, strReportID, varADObjectFilter)
                        ' The header database is checked only once per Collect. If the file is
                        ' missing, CheckDB creates it with tblReportInfo and the default tables.
                        If Not blnDBExist Then
                            If Len(Dir(GetInstallFolderAbsolutePath(strReportHdrDatabaseName), FileAttribute.ReadOnly Or FileAttribute.Hidden Or FileAttribute.System Or FileAttribute.Archive)) = 0 Then
                                blnDBExist = CheckDB(GetInstallFolderAbsolutePath(strReportHdrDatabaseName))
                            Else
                                blnDBExist = True
                            End If
                        End If
                        ' EVRENOEnum.ark is checked or created only once per Collect. A refresh has
                        ' already deleted it, so it is rebuilt here.
                        If Not blnADEnumExist Then
                            If Len(Dir(GetInstallFolderAbsolutePath("EVRENOEnum.ark"), FileAttribute.ReadOnly Or FileAttribute.Hidden Or FileAttribute.System Or FileAttribute.Archive)) = 0 Then
                                blnADEnumExist = CreateADEnumerationDatabase()
                            Else
                                blnADEnumExist = True
                            End If
                        End If
                        
                        ' Each object type has its own report database, whose name comes from
                        ' GetReportDatabaseName. If the file is missing, it is created with
                        ' [tblPermissions].
                        blnCreateDB = False
                        'To check db is created already or not
                        If GetReportDatabaseName(gstrHostName, EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeObjectBasedPermissionsReport, CStr(varADOjbAttCriteriaPair(intCtr)), strReportID, strAuditReportDatabaseName) Then
                            If Len(Dir(GetInstallFolderAbsolutePath(strAuditReportDatabaseName), FileAttribute.ReadOnly Or FileAttribute.Hidden Or FileAttribute.System Or FileAttribute.Archive)) = 0 Then
                                blnCreateDB = CreateADObjectReportDatabase(GetInstallFolderAbsolutePath(strAuditReportDatabaseName))
                            Else
                                blnCreateDB = True
                            End If
                        End If
                        
                        ' The header database, EVRENOEnum.ark and this object's database must all
                        ' be usable before the collector runs. Otherwise this object type is
                        ' skipped and the loop moves on.
                        If blnDBExist And blnADEnumExist And blnCreateDB Then
                            ' Every collector gets the same host, domain, credential and path
                            ' settings. The call below writes into this object's database and also
                            ' receives the EVRENOEnum.ark path and the header database path.
                            varObjCollClass.HostName = gstrHostName
                            varObjCollClass.TargetHostName = gstrTargetHostName
                            varObjCollClass.DomainName = gstrDomainName
                            varObjCollClass.ConnectAsUser = gstrUserName
                            varObjCollClass.ConnectAsPassword = gstrPassword
                            varObjCollClass.AppPath = gstrAppPath
                            varObjCollClass.ErrorLogFile = Me.GetInstallFolderAbsolutePath("EVRENOErrorLog.Log")
                            varObjCollClass.CollectPermissionsReportData(strReportID, iReportType, shFilterGroup, varADObjectFilter, Me.GetInstallFolderAbsolutePath("EVRENOEnum.ark"), GetInstallFolderAbsolutePath(strAuditReportDatabaseName), strADObjectList(0), GetInstallFolderAbsolutePath(strReportHdrDatabaseName), shFilterSubGroup, varContainerDNList, varIncludeSubContainerList, varContainerLevelList, lngWndHandle, blnRefreshData, IsScheduleMode)
                            'Check for Critical Error Occured
                            blnCriticalErrorOccurred = HasCriticalErrorOccurred(strReportID)
                            'Check if GPO/WMI Filter is supported and then Check for Critical Collection errors
                            If IsSupportMultiModules And Not blnCriticalErrorOccurred Then
                                blnCriticalErrorOccurred = HasCriticalDataCollectionErrorOccurred(strReportHdrDatabaseName, strReportID)
                            End If
                            ' A critical error stops the remaining object types, but the status
                            ' below is still read back from the header database.
                            If blnCriticalErrorOccurred Then Exit For
                        End If
                        
                        varObjCollClass = Nothing
                    End If
                Next
                'To Check updation/Creation of Collection status table in DB
                If GetRecordCount("[tblStatus]", GetInstallFolderAbsolutePath(strReportHdrDatabaseName), "") <> 0 Then
                    If HasData("SELECT [ReportStatus] FROM tblStatus WHERE [DomainName] = " & Quotes(gstrDomainName) & " AND [HostName] = " & Quotes(gstrHostName) & " AND [ReportStatus] = " & Quotes("C"), GetInstallFolderAbsolutePath(strReportHdrDatabaseName)) Then
                        strCollectionStatus = "Canceled"
                    Else
                        strCollectionStatus = "Done"
                    End If
                End If
            Else
                strMsg = "The permissions report " & Quotes(strReportID) & " cannot be generated for " & Quotes(gstrDomainName) & " domain because it is associated with a different domain."
                Call WriteToLog(-1, strMsg, PERMISSIONS_REPORTS, "Collect")
            End If
            
            blnRetVal = True
        End If

' Both the normal and error paths end here. The error path arrives with blnRetVal set to False.
L2:
        Collect = blnRetVal
        varObjCollClass = Nothing
        If Not IsNothing(varADOjbAttCriteriaPair) Then varADOjbAttCriteriaPair = Nothing
        If Not IsNothing(varADObjAttPair) Then varADObjAttPair = Nothing
        If Not IsNothing(varContainerDNList) Then varContainerDNList = Nothing
        If Not IsNothing(varIncludeSubContainerList) Then varIncludeSubContainerList = Nothing
        If Not IsNothing(varContainerLevelList) Then varContainerLevelList = Nothing
        If Not IsNothing(strADObjectList) Then strADObjectList = Nothing
        If Not IsNothing(varADObjectFilter) Then
            If IsArray(varADObjectFilter) Then varADObjectFilter = Nothing
        End If
        Exit Function
        
LocalError:
        blnRetVal = False
        Resume L2
    End Function
    
    ''' <summary>
    ''' Fills varRetPairList with the [Object Name] values saved for the report, in record set
    ''' order, with nulls replaced by empty strings. It returns True only when at least one row
    ''' exists. An empty report ID or no rows leaves the array as it was passed in.
    ''' </summary>
    Private Function GetADObjectNameList(ByVal strReportID As String, ByRef varRetPairList As Object) As Boolean
        On Error GoTo LocalError
        Dim cnConnection As Object
        Dim rsADObjList As Object
        Dim intCtr As Short
        
        cnConnection = Nothing
        rsADObjList = Nothing
        GetADObjectNameList = False
        If Not ReportDatabaseUtilities.ISEmpty(strReportID) Then
            If OpenConnection(cnConnection, GetAppFolderAbsolutePath("EVRENOPermissionsRpt.src")) Then
                If OpenRecordSet(rsADObjList, "SELECT [Object Name] FROM [tblPermissionRptObjectList] WHERE [Report Name] = " & Quotes(strReportID), cnConnection, EvrenoConstants.CursorType.adOpenForwardOnly, EvrenoConstants.RecordsetLockType.adLockReadOnly, EvrenoConstants.CursorLocation.adUseClient) Then
                    If Not rsADObjList.EOF Then
                        ' A client-side cursor makes RecordCount known before reading, so the
                        ' array can be sized to the exact row count.
                        ReDim varRetPairList(rsADObjList.RecordCount - 1)
                        intCtr = 0
                        Do While Not rsADObjList.EOF
                            varRetPairList(intCtr) = Nvl(CStr(rsADObjList("Object Name").Value), "")
                            intCtr = intCtr + 1
                            rsADObjList.MoveNext()
                        Loop
                        GetADObjectNameList = True
                    End If
                    Call CloseRecordset(rsADObjList, True)
                End If
                Call CloseConnection(cnConnection)
            End If
        End If
L2:
        'Release all the object related to query optimization
        If Not rsADObjList Is Nothing Then Call CloseRecordset(rsADObjList, True)
        If Not cnConnection Is Nothing Then Call CloseConnection(cnConnection)
        Exit Function
LocalError:
        Call WriteToLog(Err.Number, Err.Description, PERMISSIONS_REPORTS, "GetADObjectNameList")
        GetADObjectNameList = False
        Resume L2
    End Function
    
    ''' <summary>
    ''' Reads the field list stored for the report in tblPermissionRptFieldList into varRetPairList.
    ''' The output starts as an empty string and stays empty when there is no row or an error
    ''' occurs. Only the first row is read, so a server-side cursor is enough.
    ''' </summary>
    Private Function GetCommaSeparatedFieldList(ByVal strReportID As String, ByRef varRetPairList As String) As Boolean
        On Error GoTo LocalError
        Dim cnConnection As Object
        Dim rsADObjList As Object
        
        cnConnection = Nothing
        rsADObjList = Nothing
        GetCommaSeparatedFieldList = False
        varRetPairList = String.Empty
        If OpenConnection(cnConnection, GetAppFolderAbsolutePath("EVRENOPermissionsRpt.src")) Then
            If OpenRecordSet(rsADObjList, "SELECT [Field list] FROM [tblPermissionRptFieldList] WHERE [Report Name] = " & Quotes(strReportID), cnConnection, EvrenoConstants.CursorType.adOpenForwardOnly, EvrenoConstants.RecordsetLockType.adLockReadOnly, EvrenoConstants.CursorLocation.adUseServer) Then
                If Not rsADObjList.EOF Then
                    varRetPairList = rsADObjList("Fields-list").Value
                    GetCommaSeparatedFieldList = True
                End If
                Call CloseRecordset(rsADObjList, True)
            End If
            Call CloseConnection(cnConnection)
        End If
L2:
        'Release all the object related to query optimization
        If Not rsADObjList Is Nothing Then Call CloseRecordset(rsADObjList, True)
        If Not cnConnection Is Nothing Then Call CloseConnection(cnConnection)
        Exit Function
LocalError:
        Call WriteToLog(Err.Number, Err.Description, PERMISSIONS_REPORTS, "GetCommaSeparatedFieldList")
        GetCommaSeparatedFieldList = False
        Resume L2
    End Function
    
    ''' <summary>
    ''' Called only while gstrDatabasePathName is empty, so it records the first header database
    ''' name supplied to Collect.
    ''' </summary>
    Private Sub SetDatabasePathName(ByRef strReportHdrDatabaseName As String)
        gstrDatabasePathName = strReportHdrDatabaseName
    End Sub
    
    ''' <summary>
    ''' Builds varReportDBNameArr parallel to varObjectNameArr, holding each object type's report
    ''' database name. On the first lookup that fails, it returns False and stops; the remaining
    ''' slots stay Nothing. A Nothing input leaves the output untouched and returns True.
    ''' </summary>
    Private Function GetReportDatabaseNameList(ByVal strReportID As String, ByRef varObjectNameArr As Object, ByRef varReportDBNameArr As Object) As Boolean
        On Error GoTo LocalError
        Dim ctr As Short
        
        GetReportDatabaseNameList = True
        If Not IsNothing(varObjectNameArr) Then
            ReDim varReportDBNameArr(UBound(varObjectNameArr))
            For ctr = 0 To UBound(varObjectNameArr)
                Dim strObjectName As String
                Dim strReportDatabaseName As String
                
                strObjectName = varObjectNameArr(ctr)
                strReportDatabaseName = String.Empty
                varReportDBNameArr(ctr) = Nothing
                If GetReportDatabaseName(gstrHostName, EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeObjectBasedPermissionsReport, strObjectName, strReportID, strReportDatabaseName) Then
                    
                    varReportDBNameArr(ctr) = strReportDatabaseName
                Else
                    GetReportDatabaseNameList = False
                    Exit For
                End If
            Next
        End If
L2:
        Exit Function
        
LocalError:
        Call WriteToLog(Err.Number, Err.Description, PERMISSIONS_REPORTS, "GetReportDatabaseNameList")
        GetReportDatabaseNameList = False
        Resume L2
    End Function
    
    'This function will check for the database file existence. If the file is not present
    'then it will try creating a new database. If it creates one properly then True is returned
    ' else the value False is returned.
    '
    Public Function CheckDB(ByVal strDBName As String) As Boolean
        ' An existing file returns True at once, without being opened or checked for tables.
        On Error GoTo LocalError
        Dim cnTemp As Object
        Dim retVal As Boolean
        
        cnTemp = Nothing
        CheckDB = True
        ' The Dir result's length counts as True when the file exists.
        If Len(Trim(Dir(strDBName, FileAttribute.ReadOnly Or FileAttribute.Hidden Or FileAttribute.System))) Then
            Exit Function
        End If
        retVal = False
        CheckDB = False
        ' If CreateMDB fails, this exits with False straight away, without reaching the cleanup at
        ' L2.
        If Not CreateMDB(strDBName) Then
            Exit Function
        End If
        If OpenConnection(cnTemp, strDBName) Then
            ' The header database gets tblReportInfo and then the default tables; it counts as
            ' built only if the connection opened.
            cnTemp.execute("Create table [tblReportInfo] ([Domain Name] Text(25), [Host Name] Text(255), [Report Name] Text(100), [Report Database Path Name] Memo)", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
            Call CreateDefaultTables(cnTemp)
            retVal = True
        End If
            
L2:
        If Not cnTemp Is Nothing Then
            Call CloseConnection(cnTemp)
        End If
        ' A failed build removes the partly created file, so the next call starts again from
        ' scratch.
        If Not retVal Then ReportDatabaseUtilities.DeleteFile(strDBName)
        CheckDB = retVal
        Exit Function
LocalError:
        Call WriteToLog(Err.Number, Err.Description, PERMISSIONS_REPORTS, "CheckDB")
        retVal = False
        Resume L2
    End Function
    
    
    'This function will check for the database file existence. If the file is not present
    'then it will try creating a new database. If it creates one properly then True is returned
    ' else the value False is returned.
    '
    Public Function CreateADObjectReportDatabase(ByVal strDBName As String) As Boolean
        ' Same flow as CheckDB: an existing file returns True unchecked, and a new file gets
        ' [tblPermissions] plus the default tables. Errors return False without being logged.
        On Error GoTo LocalError
        Dim cnTemp As Object
        Dim retVal As Boolean
        
        cnTemp = Nothing
        CreateADObjectReportDatabase = True
        If Len(Trim(Dir(strDBName, FileAttribute.ReadOnly Or FileAttribute.Hidden Or FileAttribute.System))) Then
            Exit Function
        End If
        retVal = False
        CreateADObjectReportDatabase = False
        If Not CreateMDB(strDBName) Then
            Exit Function
        End If
        If OpenConnection(cnTemp, strDBName) Then
            ' The columns cover the nine default report columns plus DomainName, HostName,
            ' TargetHostName, Object GUID and Object SID. GetAllFields removes DomainName and
            ' HostName from the displayed list.
            cnTemp.execute("Create table [tblPermissions] ([DomainName] Text(25), [HostName] Text(255), [TargetHostName] Text(255),[Object Name] Text(255), [Object GUID] Text(255), [Object SID] Text(255), [Fully qualified domain name of object] Text(255), [Object Type] Text(155), [Owner] Text(255), [Name] Text(255), [Type] Text(25), [Permissions] Text(255), [Inherited] Text(6), [Apply To] Text(50))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
            Call CreateDefaultTables(cnTemp)
            retVal = True
        End If
            
L2:
        If Not cnTemp Is Nothing Then
            Call CloseConnection(cnTemp)
        End If
        CreateADObjectReportDatabase = retVal
        Exit Function
LocalError:
        retVal = False
        Resume L2
    End Function
    
    ''' <summary>
    ''' Returns the absolute path of the header database under AppPath. If no name has been recorded
    ''' yet, one is looked up with an empty object name and cached in gstrDatabasePathName. If it is
    ''' still empty, the function returns Nothing.
    ''' </summary>
    Public Function GetDbName(ByVal strReportID) As String
        Dim strName As String = ""
        
        If ReportDatabaseUtilities.ISEmpty(Trim(gstrDatabasePathName)) Then
            If GetReportDatabaseName(gstrHostName, EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeObjectBasedPermissionsReport, String.Empty, strReportID, strName) Then
                gstrDatabasePathName = strName
            End If
        End If
        
        If Not ReportDatabaseUtilities.ISEmpty(Trim(gstrDatabasePathName)) Then
            GetDbName = GetInstallFolderAbsolutePath(gstrDatabasePathName)
        End If
    End Function
    ''' <summary>
    ''' Resolves a name against AppPath, where the report databases, EVRENOEnum.ark and the error
    ''' log live. Example: AppPath "C:\Data" and "x.mdb" give "C:\Data\x.mdb"; with "C:\Data\" no
    ''' second backslash is added. An empty name returns the folder with a trailing backslash.
    ''' </summary>
    Private Function GetInstallFolderAbsolutePath(ByRef strRelativeFileName As String) As String
        Dim strAbsolutePath As String
        
        strAbsolutePath = Me.AppPath
        
        GetInstallFolderAbsolutePath = strAbsolutePath & IIf(Right(strAbsolutePath, 1) = "\", "", "\") & strRelativeFileName
    End Function
    ''' <summary>
    ''' Same joining rule as GetInstallFolderAbsolutePath, but based on AppInstallFolderPath, where
    ''' the settings sources such as EVRENOPermissionsRpt.src and EVRENOSettings.src are read from.
    ''' </summary>
    Private Function GetAppFolderAbsolutePath(ByRef strRelativeFileName As String) As String
        Dim strAbsolutePath As String
        
        strAbsolutePath = Me.AppInstallFolderPath
        
        GetAppFolderAbsolutePath = strAbsolutePath & IIf(Right(strAbsolutePath, 1) = "\", "", "\") & strRelativeFileName
    End Function
    ''' <summary>
    ''' Two steps: the report's criteria name is looked up in the settings file, then the criteria
    ''' stored under that name are fetched in the requested format. varCriteria is reset to Nothing
    ''' first, so it stays Nothing when the name lookup fails.
    ''' </summary>
    Private Function GetFilterCriteria(ByVal strFilterCriteriaFileName As String, ByVal strReportID As String, ByVal intFormatOption As Short, ByVal enumOutputFormat As EvrenoConstants.FilterOutputFormat, ByRef varCriteria As Object) As Boolean
        On Error GoTo LocalError
        Dim strReportName As String = ""
        Dim blnRetVal As Boolean
        Dim intCorruptedFilterCount As Short
        
        blnRetVal = False
        varCriteria = Nothing
        If GetReportCriteriaInfo(strFilterCriteriaFileName, String.Empty, strReportID, intFormatOption, strReportName) Then
            ' 20 is passed as the corrupted filter count to GetReportFilterCriteria, together with
            ' the settings folder and the error log path.
            intCorruptedFilterCount = 20
            blnRetVal = GetReportFilterCriteria(strReportName, enumOutputFormat, intCorruptedFilterCount, varCriteria, Me.GetAppFolderAbsolutePath(String.Empty), Me.GetInstallFolderAbsolutePath("EVRENOErrorLog.Log"))
        End If
L2:
        GetFilterCriteria = blnRetVal
        Exit Function
        
LocalError:
        Call WriteToLog(Err.Number, Err.Description, PERMISSIONS_REPORTS, " GetReportCriteria")
        Resume L2
    End Function
    
    ''' <summary>
    ''' Looks in the header database's [tblError] for a row of this report with any of four listed
    ''' error numbers. Collect calls it only after GPO or WMI filter collectors and stops the loop
    ''' when it returns True. An empty report ID returns False without a query.
    ''' </summary>
    Public Function HasCriticalDataCollectionErrorOccurred(ByRef strDatabasePathName As String, ByRef strPrimaryReportID As String) As Boolean
        Dim blnRetVal As Boolean
        
        blnRetVal = False
        If Not ReportDatabaseUtilities.ISEmpty(strPrimaryReportID) Then
            blnRetVal = HasData("SELECT [ReportName] FROM [tblError] WHERE [ReportName] = " & Quotes(strPrimaryReportID) & " AND ( [ErrorNumber] = -2147016646 OR [ErrorNumber] = -2147016689 OR [ErrorNumber] = -2147016672 OR [ErrorNumber] = 429)", GetInstallFolderAbsolutePath(strDatabasePathName))
        End If
        HasCriticalDataCollectionErrorOccurred = blnRetVal
    End Function
    
    'This function checks whether the report generation is aborted due to
    'Critical errors h have occurred. If yes, the process terminates at that
    'moment. The other related reports are not processed with these critical
    'error occured.
    Public Function HasCriticalErrorOccurred(ByRef strPrimaryReportID As String) As Boolean
        ' Same check as HasCriticalDataCollectionErrorOccurred, but against [tblError] in
        ' EVRENOEnum.ark, with three of the four error numbers. Collect runs it after every
        ' collector.
        Dim blnRetVal As Boolean
        blnRetVal = False
        If Not ReportDatabaseUtilities.ISEmpty(strPrimaryReportID) Then
            blnRetVal = HasData("SELECT [ReportName] FROM [tblError] WHERE [ReportName] = " & Quotes(strPrimaryReportID) & " AND ( [ErrorNumber] = -2147016646 OR [ErrorNumber] = -2147016689 OR [ErrorNumber] = -2147016672)", GetInstallFolderAbsolutePath("EVRENOEnum.ark"))
        End If
        HasCriticalErrorOccurred = blnRetVal
    End Function
    
    ''' <summary>
    ''' Builds EVRENOEnum.ark through ADObjectInfoBase and returns that call's result. Collect runs
    ''' it only when the file is missing. Errors are logged and give False.
    ''' </summary>
    Private Function CreateADEnumerationDatabase() As Boolean
        On Error GoTo LocalError
        Dim objADObjInfoBase As ADObjectInfoBase
        Dim retVal As Boolean
        
        objADObjInfoBase = New ADObjectInfoBase
        ' Both paths point at the AppPath folder with a trailing backslash, so EVRENOEnum.ark is
        ' created beside the report databases.
        objADObjInfoBase.AppInstallFolderPath = GetInstallFolderAbsolutePath(String.Empty)
        objADObjInfoBase.AppPath = GetInstallFolderAbsolutePath(String.Empty)
        
        retVal = objADObjInfoBase.CheckDB("ADEnum")
L2:
        objADObjInfoBase = Nothing
        CreateADEnumerationDatabase = retVal
        Exit Function
LocalError:
        Call WriteToLog(Err.Number, Err.Description, PERMISSIONS_REPORTS, "CreateADEnumerationDatabase")
        retVal = False
        Resume L2
    End Function
    
    ''' <summary>
    ''' These unqualified types are separate from the MelteRio collectors in Collect. Here
    ''' they only supply the filter information for GetFilterClassName.
    ''' </summary>
    Private Sub EvaluateClassName(ByVal strName As String, ByRef objClassForm As Object)
        ' An empty or unrecognised name leaves objClassForm as Nothing, which GetFilterClassName
        ' treats as failure.
        objClassForm = Nothing
        If Not ReportDatabaseUtilities.ISEmpty(strName) Then
            ' Uses the same case-insensitive names as the collector mapping in Collect; Group is
            ' the only one built with an argument.
            Select Case LCase(strName)
                Case LCase("Domain")
                    objClassForm = New Domain
                Case LCase("OrganizationalUnit")
                    objClassForm = New OrganizationalUnit
                Case LCase("ComputerAccount")
                    objClassForm = New ComputerAccount
                Case LCase("Site")
                    objClassForm = New Site
                Case LCase("User")
                    objClassForm = New User
                Case LCase("Group")
                    objClassForm = New Group(False)
                Case LCase("Contact")
                    objClassForm = New Contact
                Case LCase("GroupPolicyObject")
                    objClassForm = New GroupPolicyObject
                Case LCase("WMIFilter")
                    objClassForm = New WMIFilter
                Case LCase("PasswordSettingsObject")
                    objClassForm = New PasswordSettingsObject
                Case LCase("ForeignSecurityPrincipal")
                    objClassForm = New ForeignSecurityPrincipal
            End Select
        End If
    End Sub
    
    ''' <summary>
    ''' Loads the containers saved for the report and domain into three parallel arrays, so each
    ''' index holds one container's DN, level and include-subcontainers flag. When no rows exist, it
    ''' returns False and leaves the arrays unchanged.
    ''' </summary>
    Private Function GetPermissionsReportContainerList(ByVal strDBName As String, ByVal strReportID As String, ByVal strDomainName As String, ByRef varContainerDNArray As Object, ByRef varIncludeSubContainerArray As Object, ByRef varContainerLevelArray As Object) As Boolean
        On Error GoTo LocalError
        Dim cnConnection As Object
        Dim rsContainerList As Object
        Dim intCtr As Short
        Dim blnRetVal As Boolean
        
        cnConnection = Nothing
        rsContainerList = Nothing
        blnRetVal = False
        If OpenConnection(cnConnection, strDBName) Then
            If OpenRecordSet(rsContainerList, "SELECT [Container DN],[Container Level],[Include Subcontainers] FROM [tblPermissionRptADContainerList]" & _
                                          " WHERE [Report Name] = " & Quotes(strReportID) & " AND [Domain Name] = " & Quotes(strDomainName), cnConnection, EvrenoConstants.CursorType.adOpenForwardOnly, EvrenoConstants.RecordsetLockType.adLockReadOnly, EvrenoConstants.CursorLocation.adUseClient) Then
                If Not rsContainerList.EOF Then
                    ' The client-side cursor supplies RecordCount so all three arrays can be sized
                    ' alike. intCtr starts at 0 as its default value.
                    ReDim varContainerDNArray(rsContainerList.RecordCount - 1)
                    ReDim varIncludeSubContainerArray(rsContainerList.RecordCount - 1)
                    ReDim varContainerLevelArray(rsContainerList.RecordCount - 1)

                    Do While Not rsContainerList.EOF
                        varContainerDNArray(intCtr) = rsContainerList("Container DN").value
                        varContainerLevelArray(intCtr) = rsContainerList("Container Level").value
                        varIncludeSubContainerArray(intCtr) = rsContainerList("Include SubContainers").value
                        intCtr = intCtr + 1
                        rsContainerList.MoveNext()
                    Loop
                    blnRetVal = True
                End If
            End If
        End If
L2:
        Call CloseRecordset(rsContainerList, True)
        Call CloseConnection(cnConnection)
        GetPermissionsReportContainerList = blnRetVal
        Exit Function
LocalError:
        Call WriteToLog(Err.Number, Err.Description, PERMISSIONS_REPORTS, "GetPermissionsReportContainerList")
        blnRetVal = False
        Resume L2
    End Function
    
    ''' <summary>
    ''' Reads the report's scan option for one domain into shFilterSubGroup. Collect treats -1 as
    ''' "not configured for this domain" and 1 as "restrict to the saved container list".
    ''' </summary>
    Private Function GetPermissionReportDomainScanOption(ByVal strDBName As String, ByVal strReportID As String, ByVal strDomainName As String, ByRef shFilterSubGroup As Short) As Boolean
        On Error GoTo LocalError
        Dim blnRetVal As Boolean
        Dim cnConnection As Object
        Dim rsReportID As Object
        
        cnConnection = Nothing
        rsReportID = Nothing
        ' -1 is set before any database access, so a missing row, a failed open or an error all
        ' leave it at -1.
        shFilterSubGroup = -1
        If OpenConnection(cnConnection, strDBName) Then
            If OpenRecordSet(rsReportID, "SELECT [Scan Option] FROM [tblPermissionRptDomainScanOption]" & _
                                          " WHERE [Report Name] = " & Quotes(strReportID) & " AND [Domain Name] = " & Quotes(strDomainName), cnConnection, EvrenoConstants.CursorType.adOpenForwardOnly, EvrenoConstants.RecordsetLockType.adLockReadOnly, EvrenoConstants.CursorLocation.adUseServer) Then
                If Not rsReportID.EOF Then
                    shFilterSubGroup = rsReportID("Scan Option").Value
                    blnRetVal = True
                End If
            End If
        End If
L2:
        Call CloseRecordset(rsReportID, True)
        Call CloseConnection(cnConnection)
        GetPermissionReportDomainScanOption = blnRetVal
        Exit Function
LocalError:
        Call WriteToLog(Err.Number, Err.Description, PERMISSIONS_REPORTS, "GetPermissionReportDomainScanOption")
        Resume L2
    End Function
    ''' <summary>
    ''' Reads the report's template ID from tblPermissionRptMain. It stays 0 when there is no row or
    ''' an error occurs, and Collect passes it to each collector as the filter group.
    ''' </summary>
    Private Function GetPermissionReportTemplateID(ByVal strDBName As String, ByVal strReportID As String, ByRef shTemplateID As Short) As Boolean
        On Error GoTo LocalError
        Dim cnConnection As Object
        Dim rsPermissionTemplateID As Object = Nothing
        Dim blnRetVal As Boolean
        
        cnConnection = Nothing
        rsPermissionTemplateID = Nothing
        shTemplateID = 0
        If OpenConnection(cnConnection, strDBName) Then
            If OpenRecordSet(rsPermissionTemplateID, "SELECT [Report Template ID] FROM [tblPermissionRptMain]" & _
                                          " WHERE [Report Name] = " & Quotes(strReportID), cnConnection, EvrenoConstants.CursorType.adOpenForwardOnly, EvrenoConstants.RecordsetLockType.adLockReadOnly, EvrenoConstants.CursorLocation.adUseServer) Then
                If Not rsPermissionTemplateID.EOF Then
                    shTemplateID = rsPermissionTemplateID("Report Template ID").Value
                    blnRetVal = True
                End If
            End If
        End If
L2:
        Call CloseRecordset(rsPermissionTemplateID, True)
        Call CloseConnection(cnConnection)
        GetPermissionReportTemplateID = blnRetVal
        Exit Function
LocalError:
        Call WriteToLog(Err.Number, Err.Description, PERMISSIONS_REPORTS, "GetPermissionReportTemplateID")
        blnRetVal = False
        Resume L2
    End Function
    
    ''' <summary>
    ''' Fills two parallel arrays with the account names and SIDs saved for the report, turning
    ''' database nulls into empty strings. It returns False and leaves both arrays as given when
    ''' there are no rows or an error occurs.
    ''' </summary>
    Private Function GetPermissionReportAccountList(ByVal strDBName As String, ByVal strReportID As String, ByRef varAccountNameList As Object, ByRef varAccountSIDList As Object) As Boolean
        On Error GoTo LocalError
        Dim blnRetVal As Boolean
        Dim cnConnection As Object
        Dim rsAccountList As Object
        Dim shCount As Short
        
        cnConnection = Nothing
        rsAccountList = Nothing
        If OpenConnection(cnConnection, strDBName) Then
            If OpenRecordSet(rsAccountList, "SELECT [Account Name], [Account Sid] FROM [tblPermissionRptADUserList] WHERE [Report Name] = " & Quotes(strReportID), cnConnection, EvrenoConstants.CursorType.adOpenForwardOnly, EvrenoConstants.RecordsetLockType.adLockReadOnly, EvrenoConstants.CursorLocation.adUseClient) Then
                If Not rsAccountList.EOF Then
                    shCount = 0
                    ' RecordCount is read from the client-side cursor, so both arrays get exactly
                    ' one slot per row.
                    ReDim varAccountNameList(rsAccountList.RecordCount - 1)
                    ReDim varAccountSIDList(rsAccountList.RecordCount - 1)
                    Do While Not rsAccountList.EOF
                        If Not IsDBNull(rsAccountList("Account Name").Value) Then
                            varAccountNameList(shCount) = Nvl(CStr(rsAccountList("Account Name").Value), "")
                        Else
                            varAccountNameList(shCount) = ""
                        End If
                        If Not IsDBNull(rsAccountList("Account Sid").Value) Then
                            varAccountSIDList(shCount) = Nvl(rsAccountList("Account Sid").Value, "")
                        Else
                            varAccountSIDList(shCount) = ""
                        End If
                        shCount = shCount + 1
                        rsAccountList.MoveNext()
                    Loop
                    blnRetVal = True
                End If
            End If
        End If
L2:
        Call CloseRecordset(rsAccountList, True)
        Call CloseConnection(cnConnection)
        GetPermissionReportAccountList = blnRetVal
        Exit Function
LocalError:
        Call WriteToLog(Err.Number, Err.Description, PERMISSIONS_REPORTS, "GetPermissionReportAccountList")
        blnRetVal = False
        Resume L2
    End Function
    ''' <summary>
    ''' Turns each saved account entry of the form condition 'value' into a [Name] condition and
    ''' joins the results with " OR ". Query wraps the result in parentheses before appending it.
    ''' Entries with no single quote, or whose condition comes back empty, are skipped.
    ''' </summary>
    Private Function PrepareAccountListFilterCondition(ByRef varAccountNameList As Object, ByRef strCurrentFilter As String) As Boolean
        On Error GoTo LocalError
        Dim shCounter As Short
        Dim blnRetVal As Boolean
        Dim strColumnName As String
        
        strColumnName = "[Name]"
        
        strCurrentFilter = String.Empty
        If Not IsNothing(varAccountNameList) Then
            For shCounter = 0 To UBound(varAccountNameList)
                If Not IsNothing(varAccountNameList(shCounter)) Then
                    Dim shFirstIndex As Short
                    Dim strFirstPart As String
                    Dim strSecondPart As String
                    Dim strFinalStr As String
                    
                    shFirstIndex = 0
                    ' Example: "starts with 'adm'" has its quote at 13 of 17 characters. The first
                    ' part is Trim of characters 1 to 12, "starts with". The second is Mid from 14
                    ' for 17 - 14 = 3 characters, "adm", so the last character, the closing quote,
                    ' is dropped.
                    shFirstIndex = InStr(1, varAccountNameList(shCounter), "'", CompareMethod.Binary)
                    If shFirstIndex Then
                        strFirstPart = Trim(Mid(varAccountNameList(shCounter), 1, shFirstIndex - 1))
                        strSecondPart = Trim(Mid(varAccountNameList(shCounter), shFirstIndex + 1, Len(varAccountNameList(shCounter)) - (shFirstIndex + 1)))
                        strFinalStr = BuildFilterCondition(strColumnName, strFirstPart, strSecondPart)
                        If Not ReportDatabaseUtilities.ISEmpty(strFinalStr) Then
                            
                            If Not ReportDatabaseUtilities.ISEmpty(strCurrentFilter) Then
                                strCurrentFilter = strCurrentFilter & Space(1) & "OR " & strFinalStr
                            Else
                                strCurrentFilter = strFinalStr
                            End If
                        End If
                    End If
                End If
            Next
        End If
L2:
        PrepareAccountListFilterCondition = blnRetVal
        Exit Function
LocalError:
        Call WriteToLog(Err.Number, Err.Description, PERMISSIONS_REPORTS, "PrepareAccountListFilterCondition")
        blnRetVal = False
        strCurrentFilter = String.Empty
        Resume L2
    End Function
    ''' <summary>
    ''' Joins the non-blank account names, each passed through Quotes, into a comma-separated list.
    ''' A comma is written before every entry after index 0. It returns True whenever the input
    ''' array exists, even if every entry is blank.
    ''' </summary>
    Private Function PrepareCommaDelimitedAccountList(ByRef varAccountNameList As Object, ByRef strCommaDelimitedList As String) As Boolean
        On Error GoTo LocalError
        Dim shCounter As Short
        Dim blnRetVal As Boolean
        Dim strTemp As String
        
        strTemp = ""
        strCommaDelimitedList = String.Empty
        If Not IsNothing(varAccountNameList) Then
            For shCounter = 0 To UBound(varAccountNameList)
                If Not ReportDatabaseUtilities.ISEmpty(Trim(varAccountNameList(shCounter))) Then
                    If shCounter > 0 Then
                        strTemp = strTemp & "," & Quotes(varAccountNameList(shCounter))
                    Else
                        strTemp = strTemp & Quotes(varAccountNameList(shCounter))
                    End If
                End If
            Next
            strCommaDelimitedList = strTemp
            blnRetVal = True
        End If
L2:
        PrepareCommaDelimitedAccountList = blnRetVal
        Exit Function
LocalError:
        Call WriteToLog(Err.Number, Err.Description, PERMISSIONS_REPORTS, "PrepareCommaDelimitedAccountList")
        blnRetVal = False
        Resume L2
    End Function
    ''' <summary>
    ''' Maps a condition phrase onto SQL. A blank value returns an empty string before the Select
    ''' runs.
    ''' </summary>
    Private Function BuildFilterCondition(ByVal strColumn As String, ByVal strCondition As String, ByVal strValue As String) As String
        On Error GoTo LocalError
        BuildFilterCondition = String.Empty
        If Len(Trim(strValue)) = 0 Then Exit Function
        Dim retVal As String
        Dim strTempValue As String
        
        retVal = strValue
        ' Example: "[Name]", "starts with", "adm" gives [Name] like followed by the quoted "adm%".
        ' The "ends with" and "contains" forms put % before the value, or on both sides.
        Select Case strCondition
            Case "starts with"
                strTempValue = strValue & "%"
                retVal = strColumn & " like " & Quotes(strTempValue)
            Case "does not start with"
                strTempValue = strValue & "%"
                retVal = strColumn & " not like " & Quotes(strTempValue)
            Case "ends with"
                retVal = strColumn & " like " & Quotes("%" & strValue)
            Case "does not end with"
                retVal = strColumn & " not like " & Quotes("%" & strValue)
            Case "contains"
                retVal = strColumn & " like " & Quotes("%" & strValue & "%")
            Case "does not contain"
                retVal = strColumn & " not like " & Quotes("%" & strValue & "%")
            ' Any other condition is used as an operator exactly as given, so "=" gives "[Name] ="
            ' with the quoted value appended directly, without a space.
            Case Else
                retVal = strColumn & Space(1) & strCondition & Quotes(strValue)
        End Select
L2:
        BuildFilterCondition = retVal
        Exit Function
        
LocalError:
        Call WriteToLog(Err.Number, Err.Description, PERMISSIONS_REPORTS, "PrepareFiltercon")
        retVal = String.Empty
        Resume L2
    End Function
    ''' <summary>
    ''' Starts with an empty header database name and an unknown report type, so the first Collect
    ''' call sets both.
    ''' </summary>
    Sub New()
        MyBase.New()
        gstrDatabasePathName = String.Empty
        ReportType = EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeUnknown
    End Sub
End Class
