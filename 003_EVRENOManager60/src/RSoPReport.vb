' Supplies the RSoP report set and drives its data collection into a local report database. For
' each of thirteen report IDs it gives tab labels, column lists, SELECT statements and the backing
' table name. A caller sets the connection properties (host, target host, domain, credentials,
' path) and then calls Collect. Collect makes sure the database exists through CheckDB, reads the
' stored status for the report, clears old rows when a refresh is wanted, and hands the work to a
' MelteRio.RSopReport collector that writes into the report's table. Domain name plus host name is
' the shared key: WhereClause, every Zap call and the status lookup all filter on that pair, so
' both must be set before Query or Collect is used. The report-ID switches in Fields,
' GetAllFields, WhereClause, GetTableName and GetCabName must stay in step with each other and
' with the tables CheckDB creates.
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports EVRENOManager60.Support.Common
Imports System.Runtime.Serialization.Formatters
Imports System.Runtime.Serialization.Formatters.Soap
Imports EvrenoReporting


''' <summary>
''' The ProgId attribute gives COM clients a registered name to create this class by, so renaming it
''' breaks late-bound callers.
''' </summary>
<ProgId("RSoPReport_NET.RSoPReport")> Public Class RSoPReport
    ''' <summary>
    ''' Passed to ReportDatabaseUtilities.GetReportDatabaseName in GetDbName to identify which
    ''' report class is asking for its database.
    ''' </summary>
    Private Const M_STR_CLASS_NAME As String = "RSoPReport"
    
    ''' <summary>
    ''' Domain and host together filter every query, delete and status lookup. The user name and
    ''' password are only stored here and forwarded to the collector in Collect.
    ''' </summary>
    Private m_strPath As String, m_strConnectAS As String, m_strDomain As String, m_strConnectASPwd As String
    Private m_strHostName As String
    Private m_reportType As ReportTypeEnum
    Private m_bToUnInstall As Boolean
    Const CSTR_AdsToolName As String = "ARKADRSoP.ark"
    ''' <summary>
    ''' Forwarded unchanged to the collector in Collect. It is separate from m_strHostName, which is
    ''' the value used as the row key in the database.
    ''' </summary>
    Private m_strTargetHostName As String
    Private m_strAppInstallFolderPath As String

    Public Property AppInstallFolderPath() As String
        Get
            Return m_strAppInstallFolderPath
        End Get
        Set(ByVal value As String)
            m_strAppInstallFolderPath = value
        End Set
    End Property

    Public Property TargetHostName() As String
        Get
            Return m_strTargetHostName
        End Get
        Set(ByVal value As String)
            m_strTargetHostName = value
        End Set
    End Property
    ''' <summary>
    ''' Also used by GetDbName as the folder the database file name is combined with.
    ''' </summary>
    Public Property AppPath() As String
        Get
            Return m_strPath
        End Get
        Set(ByVal Value As String)
            ' Setting this also writes the shared EvrenoConstants.gstrAppPath, so the last
            ' instance to set AppPath decides the global value seen by other code in the process.
            m_strPath = Value
            'Pass the AppPath value to Global variable - enh#11
            EvrenoConstants.gstrAppPath = Value
        End Set
    End Property


    ''' <summary>
    ''' Write-only, so callers cannot read the password back from this object. The value is only
    ''' handed to the collector in Collect.
    ''' </summary>
    Public WriteOnly Property ConnectAsPassword() As String
        Set(ByVal Value As String)
            m_strConnectASPwd = Value
        End Set
    End Property

    Public WriteOnly Property DomainName() As String
        Set(ByVal Value As String)
            m_strDomain = Value
        End Set
    End Property

    Public WriteOnly Property ConnectAsUser() As String
        Set(ByVal Value As String)
            m_strConnectAS = Value
        End Set
    End Property

    ''' <summary>
    ''' This is the host half of the domain/host key. Set it before calling Query, Collect or
    ''' GetDbName, or their filters use an unset value.
    ''' </summary>
    Public WriteOnly Property HostName() As String
        Set(ByVal Value As String)
            m_strHostName = Value
        End Set
    End Property

    ''' <summary>
    ''' Each entry is "label;reportID" with a leading space on the label. The callers split on the
    ''' semicolon to get the report ID used by every other member here.
    ''' </summary>
    Public ReadOnly Property GetTabNames(Optional ByVal ListOption As Short = 0) As String()
        Get
            Dim sTabNames() As String = Nothing
            
            ' Only ListOption 0 is handled. Any other value leaves sTabNames as Nothing, so the
            ' property returns Nothing rather than an empty array.
            Select Case ListOption
                Case Is = 0
                    Dim sTabNamesArr() As String = {" Password;RsopReportReport1", " Account Lockout;RsopReportReport2", " Kerberos;RsopReportReport3", _
                                                    " Audit;RsopReportReport4", " User Rights Assignment;RsopReportReport5", _
                                                    " EventLog;RsopReportReport6", " Restricted Groups;RsopReportReport7", _
                                                    " System Services;RsopReportReport8", " Registry;RsopReportReport9", " File System;RsopReportReport10", _
                                                    " IP Security;RsopReportReport11", " RSoP GPOs;RsopReportReport12", " RSoP GPLinks;RsopReportReport13"}
                    ' Copies the literal list into a fresh array of the same length (13 entries),
                    ' so the caller receives its own array each time.
                    ReDim sTabNames(sTabNamesArr.Length - 1)
                    System.Array.Copy(sTabNamesArr, sTabNames, sTabNamesArr.Length)
            End Select
            GetTabNames = sTabNames
        End Get
    End Property

    ''' <summary>
    ''' Returns the same column names as Fields, but as an Object array of unbracketed names, for
    ''' callers that need them one by one. Report 4 and reports 11 to 13 have layouts different from
    ''' the shared four-column shape.
    ''' </summary>
    Public ReadOnly Property GetAllFields(ByVal strReportID As String) As Object
        Get
            Dim sFields() As Object
            Select Case strReportID
                Case "RsopReportReport1"
                    sFields = New Object() {"Object Name", "Policy", "Setting", "Source GPO"}
                    GetAllFields = sFields
                Case "RsopReportReport2"
                    sFields = New Object() {"Object Name", "Policy", "Setting", "Source GPO"}
                    GetAllFields = sFields
                Case "RsopReportReport3"
                    sFields = New Object() {"Object Name", "Policy", "Setting", "Source GPO"}
                    GetAllFields = sFields
                Case "RsopReportReport4"
                    sFields = New Object() {"Object Name", "Policy", "Log Success", "Log Failure", "Source GPO"}
                    GetAllFields = sFields
                Case "RsopReportReport5"
                    sFields = New Object() {"Object Name", "Policy", "Setting", "Source GPO"}
                    GetAllFields = sFields
                Case "RsopReportReport6"
                    sFields = New Object() {"Object Name", "Policy", "Setting", "Source GPO"}
                    GetAllFields = sFields
                Case "RsopReportReport7"
                    sFields = New Object() {"Object Name", "Group Name", "Members", "Source GPO"}
                    GetAllFields = sFields
                Case "RsopReportReport8"
                    sFields = New Object() {"Object Name", "Service Name", "Startup Mode", "Source GPO"}
                    GetAllFields = sFields
                Case "RsopReportReport9"
                    sFields = New Object() {"Object Name", "Object Path", "Mode", "Source GPO"}
                    GetAllFields = sFields
                Case "RsopReportReport10"
                    sFields = New Object() {"Object Name", "Object Path", "Mode", "Source GPO"}
                    GetAllFields = sFields
                Case "RsopReportReport11"
                    sFields = New Object() {"Object Name", "Policy Name", "Description", "Source GPO", "Precedence"}
                    GetAllFields = sFields
                Case "RsopReportReport12"
                    sFields = New Object() {"Object Name", "GPO Name", "GUID Name", "ID", "Access Denied", "Enabled", _
                                            "File System Path", "Filter Allowed", "WMI Filter ID", "Version"}
                    GetAllFields = sFields
                Case "RsopReportReport13"
                    sFields = New Object() {"Object Name", "GPO Name", "Applied Order", "Enabled", "Link Order", _
                                            "No Override", "SOM Order"}
                    GetAllFields = sFields
                ' An unknown report ID returns an empty string here instead of an array, so
                ' callers must check the returned type before indexing it.
                Case Else
                    Return ""
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Builds the column part of a SELECT. Names are bracketed because most contain spaces.
    ''' DomainName and HostName are left out because they only serve as the filter key in
    ''' WhereClause.
    ''' </summary>
    Public ReadOnly Property Fields(ByVal strReportID As String) As String
        Get
            Select Case strReportID
                Case "RsopReportReport1"
                    Return "[Object Name], [Policy], [Setting], [Source GPO]"
                Case "RsopReportReport2"
                    Return "[Object Name], [Policy], [Setting], [Source GPO]"
                Case "RsopReportReport3"
                    Return "[Object Name], [Policy], [Setting], [Source GPO]"
                Case "RsopReportReport4"
                    Return "[Object Name], [Policy], [Log Success], [Log Failure], [Source GPO]"
                Case "RsopReportReport5"
                    Return "[Object Name], [Policy], [Setting], [Source GPO]"
                Case "RsopReportReport6"
                    Return "[Object Name], [Policy], [Setting], [Source GPO]"
                Case "RsopReportReport7"
                    Return "[Object Name], [Group Name], [Members], [Source GPO]"
                Case "RsopReportReport8"
                    Return "[Object Name], [Service Name], [Startup Mode], [Source GPO]"
                Case "RsopReportReport9"
                    Return "[Object Name], [Object Path], [Mode], [Source GPO]"
                Case "RsopReportReport10"
                    Return "[Object Name], [Object Path], [Mode], [Source GPO]"
                Case "RsopReportReport11"
                    Return "[Object Name], [Policy Name], [Description], [Source GPO], [Precedence]"
                Case "RsopReportReport12"
                    Return "[Object Name], [GPO Name], [GUID Name], [ID], [Access Denied], [Enabled], [File System Path], [Filter Allowed], [WMI Filter ID], [Version]"
                Case "RsopReportReport13"
                    Return "[Object Name], [GPO Name], [Applied Order], [Enabled], [Link Order], [No Override], [SOM Order]"
                ' An unknown ID gives an empty column list, so Query then yields just "Select "
                ' followed by an empty clause.
                Case Else
                    Return ""
            End Select
        End Get
    End Property

    'ENH #13
    Private ReadOnly Property WhereClause(ByVal strReportID As String) As String
        Get
            ' Each clause starts with a space so it can be appended directly after the column
            ' list. It names the same table GetTableName returns and restricts rows to the current
            ' domain and host, each value passed through ReportDatabaseUtilities.Quotes.
            Select Case strReportID
                Case "RsopReportReport1"
                    Return " From tblRsopPassword where [DomainName] = " & ReportDatabaseUtilities.Quotes(m_strDomain) & " and [HostName] = " & ReportDatabaseUtilities.Quotes(m_strHostName)
                Case "RsopReportReport2"
                    Return " From tblRsopAccountLockout where [DomainName] = " & ReportDatabaseUtilities.Quotes(m_strDomain) & " and [HostName] = " & ReportDatabaseUtilities.Quotes(m_strHostName)
                Case "RsopReportReport3"
                    Return " From tblRsopKerberosPolicy where [DomainName] = " & ReportDatabaseUtilities.Quotes(m_strDomain) & " and [HostName] = " & ReportDatabaseUtilities.Quotes(m_strHostName)
                Case "RsopReportReport4"
                    Return " From tblRsopAudit where [DomainName] = " & ReportDatabaseUtilities.Quotes(m_strDomain) & " and [HostName] = " & ReportDatabaseUtilities.Quotes(m_strHostName)
                Case "RsopReportReport5"
                    Return " From tblRsopUserRightsAssignment where [DomainName] = " & ReportDatabaseUtilities.Quotes(m_strDomain) & " and [HostName] = " & ReportDatabaseUtilities.Quotes(m_strHostName)
                Case "RsopReportReport6"
                    Return " From tblRsopEventLog where [DomainName] = " & ReportDatabaseUtilities.Quotes(m_strDomain) & " and [HostName] = " & ReportDatabaseUtilities.Quotes(m_strHostName)
                Case "RsopReportReport7"
                    Return " From tblRsopRestrictedGroups where [DomainName] = " & ReportDatabaseUtilities.Quotes(m_strDomain) & " and [HostName] = " & ReportDatabaseUtilities.Quotes(m_strHostName)
                Case "RsopReportReport8"
                    Return " From tblRsopSystemServices where [DomainName] = " & ReportDatabaseUtilities.Quotes(m_strDomain) & " and [HostName] = " & ReportDatabaseUtilities.Quotes(m_strHostName)
                Case "RsopReportReport9"
                    Return " From tblRsopRegistry where [DomainName] = " & ReportDatabaseUtilities.Quotes(m_strDomain) & " and [HostName] = " & ReportDatabaseUtilities.Quotes(m_strHostName)
                Case "RsopReportReport10"
                    Return " From tblRsopFileSystem where [DomainName] = " & ReportDatabaseUtilities.Quotes(m_strDomain) & " and [HostName] = " & ReportDatabaseUtilities.Quotes(m_strHostName)
                Case "RsopReportReport11"
                    Return " From tblRsopIPSecurity where [DomainName] = " & ReportDatabaseUtilities.Quotes(m_strDomain) & " and [HostName] = " & ReportDatabaseUtilities.Quotes(m_strHostName)
                Case "RsopReportReport12"
                    Return " From tblRsopGroupPolicyObjects where [DomainName] = " & ReportDatabaseUtilities.Quotes(m_strDomain) & " and [HostName] = " & ReportDatabaseUtilities.Quotes(m_strHostName)
                Case "RsopReportReport13"
                    Return " From tblRsopGroupPolicyLinks where [DomainName] = " & ReportDatabaseUtilities.Quotes(m_strDomain) & " and [HostName] = " & ReportDatabaseUtilities.Quotes(m_strHostName)
                Case Else
                    Return ""
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Glues the column list to the FROM/WHERE clause. For "RsopReportReport4" the text is "Select
    ''' [Object Name], [Policy], [Log Success], [Log Failure], [Source GPO] From tblRsopAudit where
    ''' [DomainName] = " followed by the quoted domain, " and [HostName] = " and the quoted host.
    ''' </summary>
    Public ReadOnly Property Query(ByVal strReportID As String) As String
        Get
            ' This initial empty value is overwritten on the next assignment. The result is only
            ' empty-bodied when both Fields and WhereClause return empty strings.
            Query = String.Empty
            Dim strFields As String = Fields(strReportID)

            Query = "Select " & strFields & WhereClause(strReportID)
        End Get
    End Property

    ''' <summary>
    ''' Builds exactly the same string as Query for every report ID.
    ''' </summary>
    Public ReadOnly Property DefaultQuery(ByVal strReportID As String) As String
        Get
            DefaultQuery = String.Empty
            Dim strFields As String = Fields(strReportID)

            DefaultQuery = "Select " & strFields & WhereClause(strReportID)
        End Get
    End Property

    ''' <summary>
    ''' Always returns a one-element array. An unknown report ID leaves that element Nothing.
    ''' Collect iterates the array for deletes but passes only element 0 to the collector.
    ''' </summary>
    Public ReadOnly Property GetTableName(ByVal strReportID As String) As String()

        Get
            ' New String(0) {} allocates one slot, index 0, for the table name.
            Dim strTableName() As String = New String(0) {} ' Resize the array to 0 to 0 to hold the table name
            Select Case strReportID
                Case "RsopReportReport1"
                    strTableName(0) = "tblRsopPassword"
                Case "RsopReportReport2"
                    strTableName(0) = "tblRsopAccountLockout"
                Case "RsopReportReport3"
                    strTableName(0) = "tblRsopKerberosPolicy"
                Case "RsopReportReport4"
                    strTableName(0) = "tblRsopAudit"
                Case "RsopReportReport5"
                    strTableName(0) = "tblRsopUserRightsAssignment"
                Case "RsopReportReport6"
                    strTableName(0) = "tblRsopEventLog"
                Case "RsopReportReport7"
                    strTableName(0) = "tblRsopRestrictedGroups"
                Case "RsopReportReport8"
                    strTableName(0) = "tblRsopSystemServices"
                Case "RsopReportReport9"
                    strTableName(0) = "tblRsopRegistry"
                Case "RsopReportReport10"
                    strTableName(0) = "tblRsopFileSystem"
                Case "RsopReportReport11"
                    strTableName(0) = "tblRsopIPSecurity"
                Case "RsopReportReport12"
                    strTableName(0) = "tblRsopGroupPolicyObjects"
                Case "RsopReportReport13"
                    strTableName(0) = "tblRsopGroupPolicyLinks"
            End Select
            GetTableName = strTableName
        End Get
    End Property

    'Private variables to store the value of ReportType and filtervalue 
    Private Property ReportType() As ReportTypeEnum
        Get
            Return m_reportType
        End Get
        Set(ByVal value As ReportTypeEnum)
            m_reportType = value
        End Set
    End Property
    ''' <summary>
    ''' Stores a flag through m_bToUnInstall; no method shown here reads or writes it.
    ''' </summary>
    Private Property UnInstallState() As Boolean
        Get
            Return m_bToUnInstall
        End Get
        Set(ByVal value As Boolean)
            m_bToUnInstall = value
        End Set
    End Property


    ''' <summary>
    ''' Maps a report ID to a display name with the "RSoPReport-" prefix and the same label as
    ''' GetTabNames. Unknown IDs give String.Empty.
    ''' </summary>
    Private Function GetCabName(ByRef strReportID As String) As String
        Select Case strReportID
            Case "RsopReportReport1"
                Return "RSoPReport-Password"
            Case "RsopReportReport2"
                Return "RSoPReport-Account Lockout"
            Case "RsopReportReport3"
                Return "RSoPReport-Kerberos"
            Case "RsopReportReport4"
                Return "RSoPReport-Audit"
            Case "RsopReportReport5"
                Return "RSoPReport-User Rights Assignment"
            Case "RsopReportReport6"
                Return "RSoPReport-EventLog"
            Case "RsopReportReport7"
                Return "RSoPReport-Restricted Groups"
            Case "RsopReportReport8"
                Return "RSoPReport-System Services"
            Case "RsopReportReport9"
                Return "RSoPReport-Registry"
            Case "RsopReportReport10"
                Return "RSoPReport-File System"
            Case "RsopReportReport11"
                Return "RSoPReport-IP Security"
            Case "RsopReportReport12"
                Return "RSoPReport-RSoP GPOs"
            Case "RsopReportReport13"
                Return "RSoPReport-RSoP GPLinks"
            Case Else
                Return String.Empty
        End Select
    End Function

    'Function to collect the values for RSoP Report
    Public Function Collect(ByRef strCollectionStatus As String, ByVal strReportID As String, _
                       ByVal iReportType As Short, ByVal strDatabaseName As String, _
                       ByVal lngWndHandle As Integer, ByVal blnRefreshData As Boolean, ByVal IsScheduleMode As Boolean) As Boolean

        ' Any runtime error below jumps to Err_Collect, which logs it and returns False. Early
        ' Exit Function paths skip Exit_Collect, so they also return False because Collect is
        ' never assigned on those paths.
        On Error GoTo Err_Collect
        'VID-MS-121312  on each persist, open the database and verify and add the table and add a table if missing.
        If ReportDatabaseUtilities.ISEmpty(m_strDbName) Then
            ' The database name is stored only on the first call. Later calls with a different
            ' strDatabaseName leave m_strDbName alone, although the rest of this method keeps
            ' using the strDatabaseName passed in.
            SetDbName(strDatabaseName)
        End If
        ' The constructor sets ReportType to ReportTypeUnknown, so the first Collect call fixes
        ' the report type and later calls cannot change it.
        If Me.ReportType = ReportTypeEnum.ReportTypeUnknown Then Me.ReportType = CType(iReportType, EVRENOManager60.Support.Common.ReportTypeEnum)

        ' CheckDB returns False only when it tried to create the file and failed. In that case
        ' collection is skipped and Collect returns False.
        If Me.CheckDB(ReportDatabaseUtilities.CurrentPath(strDatabaseName)) = False Then
            Exit Function
        End If
        Dim blnCollect As Boolean = False
        Dim msg As String
        Dim blnDone As Boolean = False
        Dim objRSoPReport As MelteRio.RSopReport
        ' The status is keyed by report ID, database path, domain and host. The code below reacts
        ' to the values "Canceled", "Done" and "Error".
        strCollectionStatus = ReportDatabaseUtilities.GetReportStatus(strReportID, ReportDatabaseUtilities.CurrentPath(strDatabaseName), m_strDomain, m_strHostName)
        ' A canceled earlier run is only restarted with consent. With a nonzero window handle the
        ' user is asked; with a zero handle (no window to prompt from) the method quits. Only
        ' whether the handle is zero matters, since MessageBox.Show is not given it.
        If blnRefreshData = False Then
            If strCollectionStatus = "Canceled" Then
                If lngWndHandle <> 0 Then
                    msg = "The previous data collection was canceled." & vbCrLf & "Do you want to refresh data?"
                    If MessageBox.Show(msg, "EVRENO", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then
                        Exit Function
                    Else
                        ' blnDone marks that the user chose to refresh, so the branch below clears
                        ' old data just as an explicit refresh would.
                        blnDone = True
                    End If
                Else
                    Exit Function
                End If
            End If
        End If
        Dim bytArr() As String = Me.GetTableName(strReportID)
        ' On refresh, rows for this domain and host are deleted from the report table, and the
        ' matching tblStatus row for this report is removed, so GetReportStatus no longer finds
        ' the old status.
        If (blnRefreshData = True Or blnDone = True) Then
            For i As Short = 0 To bytArr.Length - 1
                ReportDatabaseUtilities.Zap(bytArr(i), ReportDatabaseUtilities.CurrentPath(strDatabaseName), "[DomainName] = " & _
                        ReportDatabaseUtilities.Quotes(m_strDomain) & " and [HostName] = " & ReportDatabaseUtilities.Quotes(m_strHostName))
            Next i
            ReportDatabaseUtilities.Zap("tblStatus", ReportDatabaseUtilities.CurrentPath(strDatabaseName), "[DomainName]=" & ReportDatabaseUtilities.Quotes(m_strDomain) & " And [HostName]=" & ReportDatabaseUtilities.Quotes(m_strHostName) & " And [ReportID]=" & ReportDatabaseUtilities.Quotes(strReportID))
        Else
            ' Without a refresh, a finished or failed earlier run is left as is and Collect
            ' returns False. The user must pass blnRefreshData to redo it.
            If strCollectionStatus = "Done" Then Exit Function
            If strCollectionStatus = "Error" Then Exit Function
        End If

        ' Every path that reaches this line satisfies the test: a refresh sets blnRefreshData,
        ' blnDone implies the status was "Canceled", and the other branch already exited on
        ' "Done".
        If strCollectionStatus <> "Done" Or blnRefreshData = True Then
            ' Earlier error rows for this host and report are removed before a new run, so
            ' tblError only holds errors from the latest collection.
            ReportDatabaseUtilities.Zap("tblError", ReportDatabaseUtilities.CurrentPath(strDatabaseName), "[Src]=" & ReportDatabaseUtilities.Quotes(m_strHostName) & " and [ReportName] =" & ReportDatabaseUtilities.Quotes(strReportID))
            objRSoPReport = New MelteRio.RSopReport
            ' The collector's error log and enumeration file are resolved with CurrentPath, the
            ' same helper used for the report database, so all of them resolve in the same way.
            objRSoPReport.ErrorLogFile = ReportDatabaseUtilities.CurrentPath("EVRENOErrorLog.Log")
            objRSoPReport.HostName = m_strHostName
            objRSoPReport.TargetHostName = m_strTargetHostName
            objRSoPReport.DomainName = m_strDomain
            objRSoPReport.ConnectAsUser = m_strConnectAS
            objRSoPReport.ConnectAsPassword = m_strConnectASPwd
            objRSoPReport.AppPath = m_strPath
            ' The collector receives only the first table name from GetTableName and writes its
            ' results there. The window handle, refresh flag and schedule flag are passed on
            ' unchanged.
            objRSoPReport.CollectData(strReportID, iReportType, ReportDatabaseUtilities.CurrentPath("EVRENOEnum.ark"), _
                                           ReportDatabaseUtilities.CurrentPath(strDatabaseName), bytArr(0), lngWndHandle, _
                                           blnRefreshData, IsScheduleMode)
            ' The status is re-read after collection so the ByRef strCollectionStatus reports the
            ' outcome the collector recorded, not the value seen before the run.
            strCollectionStatus = ReportDatabaseUtilities.GetReportStatus(strReportID, ReportDatabaseUtilities.CurrentPath(strDatabaseName), m_strDomain, m_strHostName)
            blnCollect = True
        End If
Exit_Collect:
        Collect = blnCollect

        ' The collector reference and the table-name array are released on both the normal and the
        ' error path, because the error handler resumes here.
        objRSoPReport = Nothing
        If Not IsNothing(bytArr) Then
            Erase bytArr
        End If
        Exit Function
Err_Collect:
        'VID-MS-123912 Add the error procedure to log and handle the error
        ReportDatabaseUtilities.WriteToLog(Err.Number, Err.Description, "RSoP", "Collect")
        blnCollect = False
        Resume Exit_Collect
    End Function


    'function to check the required tables for AD report 
    Public Function CheckDB(ByVal strDBName As String) As Boolean

        ' Returns True if the file already exists or was created with all tables. Returns False if
        ' creation, connecting or any CREATE TABLE fails.
        On Error GoTo Err_CheckDB
        Dim blnCreateMDB As Boolean
        Dim oCn As Object = Nothing
        CheckDB = True
        ' Dir is given the read-only, hidden and system attributes so such files also count as
        ' existing. When the file is present the method returns True at once, without checking
        ' that the RSoP tables are in it.
        If Len(Trim(Dir(strDBName, FileAttribute.ReadOnly Or FileAttribute.Hidden Or FileAttribute.System))) <> 0 Then
            Exit Function
        End If
        blnCreateMDB = False
        ' From here on the result is False unless every step succeeds. A failed CreateMDB returns
        ' immediately with no connection to close.
        CheckDB = False
        If Not ReportDatabaseUtilities.CreateMDB(strDBName) Then
            Exit Function
        End If

        ' If the connection cannot be opened, no tables are made and blnCreateMDB stays False.
        ' Each table has DomainName Text(25) and HostName Text(255) first, followed by the columns
        ' listed in Fields for the matching report ID.
        If ReportDatabaseUtilities.OpenConnection(oCn, strDBName) Then
            'Collected Data Table - Password
            oCn.Execute("Create table [tblRsopPassword] ([DomainName] Text(25), [HostName] Text(255), [Object Name] Text(255), [Policy] Text(255), [Setting] Text(255), [Source GPO] Text(255))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
            'Collected Data Table - Account Lockout
            oCn.Execute("Create table [tblRsopAccountLockout] ([DomainName] Text(25), [HostName] Text(255), [Object Name] Text(255), [Policy] Text(255), [Setting] Text(255), [Source GPO] Text(255))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
            'Collected Data Table - Kerberos Policy
            oCn.Execute("Create table [tblRsopKerberosPolicy] ([DomainName] Text(25), [HostName] Text(255), [Object Name] Text(255), [Policy] Text(255), [Setting] Text(255), [Source GPO] Text(255))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
            'Collected Data Table - Audit
            oCn.Execute("Create table [tblRsopAudit] ([DomainName] Text(25), [HostName] Text(255), [Object Name] Text(255), [Policy] Text(255), [Log Success] Text(15), [Log Failure] Text(15), [Source GPO] Text(255))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
            'Collected Data Table - User Rights Assignment
            oCn.Execute("Create table [tblRsopUserRightsAssignment] ([DomainName] Text(25), [HostName] Text(255), [Object Name] Text(255), [Policy] Text(255), [Setting] Text(255), [Source GPO] Text(255))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
            'Collected Data Table - Event Log
            oCn.Execute("Create table [tblRsopEventLog] ([DomainName] Text(25), [HostName] Text(255), [Object Name] Text(255), [Policy] Text(255), [Setting] Text(255), [Source GPO] Text(255))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
            'Collected Data Table - Restricted Groups
            oCn.Execute("Create table [tblRsopRestrictedGroups] ([DomainName] Text(25), [HostName] Text(255), [Object Name] Text(255), [Group Name] Text(255), [Members] Text(255), [Source GPO] Text(255))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
            'Collected Data Table - System Services
            oCn.Execute("Create table [tblRsopSystemServices] ([DomainName] Text(25), [HostName] Text(255), [Object Name] Text(255), [Service Name] Text(255), [Startup Mode] Text(255), [Source GPO] Text(255))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
            'Collected Data Table - Registry
            oCn.Execute("Create table [tblRsopRegistry] ([DomainName] Text(25), [HostName] Text(255), [Object Name] Text(255), [Object Path] Text(255), [Mode] Text(30), [Source GPO] Text(255))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
            'Collected Data Table - File System
            oCn.Execute("Create table [tblRsopFileSystem] ([DomainName] Text(25), [HostName] Text(255), [Object Name] Text(255), [Object Path] Text(255), [Mode] Text(30), [Source GPO] Text(255))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
            'Collected Data Table - IP Security
            oCn.Execute("Create table [tblRsopIPSecurity] ([DomainName] Text(25), [HostName] Text(255),  [Object Name] Text(255), [Policy Name] Text(255), [Description] Text(255), [Source GPO] Text(255), [Precedence] Text(10))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
            'Collected Data Table - Group Policy Objects
            oCn.Execute("Create table [tblRsopGroupPolicyObjects] ([DomainName] Text(25), [HostName] Text(255), [Object Name] Text(255), [GPO Name] Text(255), [GUID Name] Text(255), [ID] Text(255), [Access Denied] Text(15), [Enabled] Text(15), [File System Path] Text(255), [Filter Allowed] Text(15), [WMI Filter ID] Text(255), [Version] Text(255))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
            'Collected Data Table - Group Policy Links
            oCn.Execute("Create table [tblRsopGroupPolicyLinks] ([DomainName] Text(25), [HostName] Text(255), [Object Name] Text(255), [GPO Name] Text(255), [Applied Order] Text(10), [Enabled] Text(15), [Link Order] Text(10), [No Override] Text(15), [SOM Order] Text(10))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
            ' The shared default tables are added after the RSoP tables on the same open
            ' connection, before it is closed below.
            ReportDatabaseUtilities.CreateDefaultTables(oCn)
            blnCreateMDB = True
        End If
     
Exit_CheckDB:    'VID-MS-63517
        ' The connection is closed on both the success and error paths, because Err_CheckDB
        ' resumes here. oCn stays Nothing if OpenConnection never set it.
        If oCn IsNot Nothing Then
            ReportDatabaseUtilities.CloseConnection(oCn)
        End If
        CheckDB = blnCreateMDB
        Exit Function
Err_CheckDB:
        ' Any failure, such as one CREATE TABLE failing, makes the whole check return False even
        ' if the file and some tables were created.
        blnCreateMDB = False
        Resume Exit_CheckDB
    End Function

    'private variables of GetDbName function
    Private m_strDbName As String = String.Empty

    'property to store and get the value with respect to mdbtype
    Public Function GetDbName() As String
        ' GetReportDatabaseName returns the chosen name through its ByRef last argument. The host
        ' name, report type and class name decide which database belongs to this report.
        Dim strExistingDb As String = ""
        If ReportDatabaseUtilities.ISEmpty(Trim(m_strDbName)) Then
            ReportDatabaseUtilities.GetReportDatabaseName(m_strHostName, ReportType, M_STR_CLASS_NAME, String.Empty, strExistingDb)
            m_strDbName = strExistingDb
        End If
        ' The name is combined with AppPath, so AppPath must be set first. If the name came from
        ' Collect's strDatabaseName and is already a full path, Path.Combine returns that path
        ' unchanged.
        GetDbName = IO.Path.Combine(m_strPath, m_strDbName)
    End Function

    'This function is used to get the ReportID with its builtin filters in another manner used to provide all the values to generate the report which holds the builtin filter
    Public Function GetReportIDForBuiltinFilter(ByVal strFilterID As String, ByRef strReportIDForFilter As String) As Boolean
        ' No built-in filters are defined for this report. Every filter ID falls to Case Else, so
        ' the method returns False with strReportIDForFilter set to empty.
        Dim m_booSuccess As Boolean = True
        strReportIDForFilter = String.Empty
        GetReportIDForBuiltinFilter = m_booSuccess
        Select Case strFilterID
            Case Else
                GetReportIDForBuiltinFilter = False
        End Select
    End Function

    'Function to set the value to the private variable
    Private Sub SetDbName(ByRef strDBName As String)
        m_strDbName = strDBName
    End Sub

    'Function to initialize the class module
    Public Sub New()
        ' Starting as ReportTypeUnknown lets the first Collect call adopt the report type passed
        ' by the caller.
        ReportType = ReportTypeEnum.ReportTypeUnknown
    End Sub
End Class
