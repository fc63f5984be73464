' Collects Active Directory computer-account report data for a COM client that creates this class
' by its ProgId. The caller first sets the connection properties, then calls CollectData or
' CollectPermissionsReportData. Those methods copy the report parameters into private fields,
' build a domain-qualified user name and show a progress controller that holds this object as its
' data collector. PrepareReport then reads the same fields. It makes sure the enumeration database
' holds directory objects, dispatches to an export routine by report ID or permissions report
' type, closes the dialog and records the collection status. A Collect call must come before
' PrepareReport, because objProcessingDlg is only created there.
#Region " Imports "

Imports System.Runtime.InteropServices
Imports System.DirectoryServices
Imports System.Windows.Forms
Imports ActiveDirectory

#End Region ' Imports

Namespace MelteRio
<ProgId("ComputerAccount_NET.ComputerAccount")> _
Partial Public Class ComputerAccount
    
#Region " Module constants "
    Const ComputerAccountName As String = "ComputerAccount"
#End Region
    
    Private Const ComputerObjectClass As String = "Computer"
    
#Region " Local vars "
    
    ''' <summary>
    ''' Kept in step with DirectoryConstants.gstrAppPath through the AppPath setter.
    ''' </summary>
    Dim _appPath As String
    Dim _hostName As String
    
    ''' <summary>
    ''' Handed to the enumeration COM object before every EnumObjects or EnumGroupObjects call.
    ''' </summary>
    Dim _errorLogFile As String
    ''' <summary>
    ''' Used only as the [HostName] filter when CollectQuickReportData counts its results; the other
    ''' record counts filter on _hostName.
    ''' </summary>
    Dim _targetHostName As String
    ''' <summary>
    ''' Filters tblADEnum rows by [ClassName]; the quick-report path deletes every row of this
    ''' class.
    ''' </summary>
    Dim _className As String
    Dim _reportName As String
    Dim _adEnumerationDbName As String
    Dim _reportDbName As String
    ''' <summary>
    ''' Database holding tblADGroupEnum, used for group lookups in ComputerAccountReport2. Only
    ''' CollectData sets it.
    ''' </summary>
    Dim _adObjectEnumerationDbName As String
    Dim _windowHandle As Integer
    ''' <summary>
    ''' The value 4 routes PrepareReport to the permissions path; every other value uses report-name
    ''' dispatch.
    ''' </summary>
    Dim _objectType As Short
    Dim _connectAsUser As String
    Dim _password As String
    Dim _domainName As String
    ''' <summary>
    ''' Set only when both _connectAsUser and _domainName are non-blank, so otherwise it keeps
    ''' whatever an earlier call left in it.
    ''' </summary>
    Dim _userName As String
    ''' <summary>
    ''' Together with _isDone, this decides the "D" or "C" status written at the end of
    ''' PrepareReport.
    ''' </summary>
    Dim _cancelRequested As Boolean
    Dim _isDone As Boolean
    ''' <summary>
    ''' Reset by each permissions call: 0 scans the entire domain and 1 limits the scan to the
    ''' passed containers.
    ''' </summary>
    Dim _scanOption As Short
    ''' <summary>
    ''' Selects the permissions report in PrepareReport: 1 for ACL export and 2 for auditing.
    ''' </summary>
    Dim _permissionsReportType As Short
    ''' <summary>
    ''' Holds the report database name after CollectData, or the error-status-info database after
    ''' CollectPermissionsReportData; it is passed to the status and header writers.
    ''' </summary>
    Dim _errorSource As String
    ''' <summary>
    ''' These three Object values are only tested against Nothing before a container-limited
    ''' permissions export runs.
    ''' </summary>
    Dim _containerDnList As Object
    Dim _includeChildContainers As Object
    Dim _containerEnumLevel As Object
    Dim _tableName As String
    ''' <summary>
    ''' A new controller is made on each Collect call, and PrepareReport relies on it through every
    ''' progress update and CloseDialog.
    ''' </summary>
    Private WithEvents objProcessingDlg As ReportProgressController
    ''' <summary>
    ''' When True, PrepareReport fills data through CollectQuickReportData and afterwards deletes
    ''' the enumerated rows for the class.
    ''' </summary>
    Dim _isFromQuickReport As Boolean
    Dim _quickReportId As String
    
#End Region

    ''' <summary>
    ''' Write-only, so the value can be set but never read back by callers.
    ''' </summary>
    Public WriteOnly Property TargetHostName() As String
        Set(value As String)
            _targetHostName = value
        End Set
    End Property
    
    ''' <summary>
    ''' The setter also publishes the path to DirectoryConstants.gstrAppPath, so code reading that
    ''' shared value sees the last path assigned to any instance.
    ''' </summary>
    Public Property AppPath() As String
        Get
            AppPath = _appPath
        End Get
        Set(ByVal Value As String)
            _appPath = Value
            DirectoryConstants.gstrAppPath = Value
        End Set
    End Property
    
    Public WriteOnly Property ErrorLogFile() As String
        Set(ByVal Value As String)
            _errorLogFile = Value
        End Set
    End Property
    
    Public WriteOnly Property HostName() As String
        Set(ByVal Value As String)
            _hostName = Value
        End Set
    End Property
    
    ''' <summary>
    ''' Stored in clear text and later trimmed for EstablishSession and passed untrimmed to
    ''' enumeration.
    ''' </summary>
    Public WriteOnly Property ConnectAsPassword() As String
        Set(ByVal Value As String)
            _password = Value
        End Set
        
    End Property
    Public WriteOnly Property DomainName() As String
        Set(ByVal Value As String)
            _domainName = Value
        End Set
        
    End Property
    ''' <summary>
    ''' Either a bare account name or "DOMAIN\name"; the Collect methods qualify a bare name with
    ''' DomainName.
    ''' </summary>
    Public WriteOnly Property ConnectAsUser() As String
        Set(ByVal Value As String)
            _connectAsUser = Value
        End Set
    End Property
    
    Dim objItemsArry As Object
    
    ''' <summary>
    ''' Stores the passed array in m_arrInsightReports. The function assigns no result, so callers
    ''' receive Nothing.
    ''' </summary>
    Public Function PutInsightReportItemObjects(ByVal objArrayofObjects As Object) As Object
        m_arrInsightReports = objArrayofObjects
    End Function
    
    
    Public Property IsFromQuickReport As Boolean
        Get
            Return _isFromQuickReport
        End Get
        Set(ByVal value As Boolean)
            _isFromQuickReport = value
        End Set
    End Property
    
    ''' <summary>
    ''' May carry a group suffix after a dash, for example "QCustom-Servers". CollectQuickReportData
    ''' splits this and overwrites the field with the part before the dash.
    ''' </summary>
    Public Property QuickReportID As String
        Get
            Return _quickReportId
        End Get
        Set(ByVal value As String)
            _quickReportId = value
        End Set
    End Property
    
    ''' <summary>
    ''' Sets up an ordinary (non-permissions) report run and shows the progress dialog. ByRef
    ''' parameters are only read, never written back.
    ''' </summary>
    Public Overloads Sub CollectData(ByRef strReportID As String, _
                           ByRef iReportType As Short, _
                           ByRef strClassName As String, _
                           ByRef strADEnumerationDBName As String, _
                           ByRef strOUReportDBName As String, _
                           ByRef strReportTableName As String, _
                           ByRef lngWndHandle As Integer, _
                           ByVal blnRefreshData As Boolean, _
                           ByVal IsScheduleMode As Boolean, _
                           Optional ByRef strADObjectEnumerationDBName As String = "")
        
        ' Any failing statement is passed over and execution continues with the next one, so the
        ' dialog may still be shown after a setup step fails.
        On Error Resume Next
        
        'prepare the object for report collection
        _className = strClassName
        _reportName = strReportID
        _adEnumerationDbName = strADEnumerationDBName
        _reportDbName = strOUReportDBName
        _adObjectEnumerationDbName = strADObjectEnumerationDBName
        _windowHandle = lngWndHandle
        ' Flags are reset for each run so a cancel from a previous run does not mark this one as
        ' cancelled.
        _cancelRequested = False
        _isDone = False
        _errorSource = _reportDbName
        _objectType = iReportType
        _tableName = strReportTableName
        ' For example, domain "CORP" and user "admin" give "CORP\admin", while user "CORP\admin"
        ' is kept unchanged; a blank domain or user leaves _userName as it was.
        If Not (Len(Trim(_connectAsUser)) = 0) And Not (Len(Trim(_domainName)) = 0) Then
            If Not _connectAsUser.Contains("\") Then
                Me._userName = _domainName + "\" + _connectAsUser
            Else
                Me._userName = _connectAsUser
            End If
        End If
        ' The controller gets its dialog and its collector object before ShowDialog, so it can
        ' reach this instance while the dialog is up.
        objProcessingDlg = New ReportProgressController
        Dim objDialog As New ProgressDialog
        objProcessingDlg.ProgressDialog = objDialog
        objProcessingDlg.DataCollectorObject = Me
        ' The cancel button is visible but starts disabled; PrepareReport disables it again before
        ' its own work.
        objProcessingDlg.ShowCancelButton(True)
        objProcessingDlg.CancelButtonEnabled = False
        ' IsScheduleMode is passed through unchanged to decide how the dialog is shown.
        objProcessingDlg.ShowDialog(IsScheduleMode)
        GoTo CleanExit
ExceptionHandler:
        MsgBox(Err.Description, MsgBoxStyle.OkOnly, "DataCOM CollecData - Error")
        Resume CleanExit
CleanExit:
        Exit Sub
    End Sub
    
    ''' <summary>
    ''' Sets up a permissions report run (object type expected to be 4), including scan option and
    ''' container selection, then shows the same progress dialog as CollectData.
    ''' </summary>
    Public Overloads Sub CollectPermissionsReportData(strReportID As String, _
                                        iReportType As Short, _
                                        iPermissionsReportType As Short, _
                                        ByRef varClassName As Object, _
                                        strADEnumerationDBName As String, _
                                        strReportDBName As String, _
                                        strReportTableName As String, _
                                        strReportErrorStatusInfoDbName As Object, _
                                        iScanOption As Short, _
                                        varContainerDNList As Object, _
                                        varIncludeChildContainers As Object, _
                                        varContainerEnumLevel As Object, _
                                        lngWndHandle As Integer, _
                                        blnRefreshData As Boolean, _
                                        IsScheduleMode As Boolean)
        On Error Resume Next
        
        'prepare the object for report collection
        _className = CStr(varClassName)
        _reportName = strReportID
        Me._adEnumerationDbName = strADEnumerationDBName
        Me._reportDbName = strReportDBName
        _windowHandle = lngWndHandle
        _cancelRequested = False
        _isDone = False
        ' The error-status database name is converted with CStr, and PrepareReport later uses it
        ' for both the status record and the permissions header.
        _errorSource = CStr(strReportErrorStatusInfoDbName)
        Me._scanOption = iScanOption
        _objectType = iReportType
        Me._permissionsReportType = iPermissionsReportType
        _tableName = strReportTableName
        ' As in CollectData, a user name that already holds a backslash is used as it is.
        If Not (Len(Trim(_connectAsUser)) = 0) And Not (Len(Trim(_domainName)) = 0) Then _userName = DirectoryUtilities.QualifiedUserName(_domainName, _connectAsUser)
        ''setcontainerDNList
        Me._containerDnList = varContainerDNList
        Me._includeChildContainers = varIncludeChildContainers
        Me._containerEnumLevel = varContainerEnumLevel
        If Not (Len(Trim(_connectAsUser)) = 0) And Not (Len(Trim(_domainName)) = 0) Then _userName = DirectoryUtilities.QualifiedUserName(_domainName, _connectAsUser)
        
        ' The controller is set up in the same order as in CollectData: dialog, collector object,
        ' cancel button shown but disabled, then ShowDialog.
        objProcessingDlg = New ReportProgressController
        Dim objDialog As New ProgressDialog
        objProcessingDlg.ProgressDialog = objDialog
        
        objProcessingDlg.DataCollectorObject = Me
        objProcessingDlg.ShowCancelButton(True)
        objProcessingDlg.CancelButtonEnabled = False
        objProcessingDlg.ShowDialog(IsScheduleMode)
        GoTo CleanExit
ExceptionHandler:
        MsgBox(Err.Description, MsgBoxStyle.OkOnly, "DataCOM CollecData - Error")
        Resume CleanExit
CleanExit:
        Exit Sub
    End Sub
    
    ''' <summary>
    ''' Runs the collection chosen by the preceding Collect call. It ensures data exists, dispatches
    ''' the export, closes the dialog and records the outcome. If the data check fails, no export
    ''' runs, but status is still written.
    ''' </summary>
    Public Sub PrepareReport()
        Dim blnReportDataAvailable As Boolean
        Dim bSessionEstablished As Boolean
        Dim strReportType As String = Nothing
        
        ' Cancellation is switched off during preparation.
        objProcessingDlg.EnableCancelButton(False)
        objProcessingDlg.SetReportDescription("Preparing to collect report...")
        ' Ordinary reports: the insight report and ComputerAccountReport9 skip enumeration because
        ' their routines do not depend on tblADEnum being filled here.
        If _objectType <> 4 Then
            If Not _isFromQuickReport Then
                If Not _reportName = "ComputerAccountInsightReport" And _reportName <> "ComputerAccountReport9" Then
                    blnReportDataAvailable = EnsureRecordsCollected()
                Else
                    blnReportDataAvailable = True
                End If
            Else
                ' Quick report QCAReport017 is treated as already having data, so no LDAP
                ' enumeration runs for it.
                If _quickReportId <> "QCAReport017" Then
                    blnReportDataAvailable = CollectQuickReportData()
                Else
                    blnReportDataAvailable = True
                End If
            End If
        Else
            If _objectType = 4 Then
                ' Permissions reports enumerate only for a whole-domain scan; a container-limited
                ' scan goes straight to export.
                If _scanOption = 0 Then
                    blnReportDataAvailable = EnsureRecordsCollected()
                Else
                    blnReportDataAvailable = True
                End If
            End If
        End If
        ' A False result skips every export but still reaches CloseDialog and the status update
        ' below.
        If blnReportDataAvailable Then
            ' The default cursor is shown during collection and again when PrepareReport ends.
            Cursor.Current = Cursors.Default
            
            If _objectType <> 4 Then
                ' strReportType is filled only on this path, so permissions reports record their
                ' status with a Nothing report type.
                strReportType = GetReportTitle(_reportName)
                Select Case _reportName
                    Case "ComputerAccountReport1"
                        
                        Call ExportComputerAccounts(_adEnumerationDbName, _reportDbName, _userName)
                        
                    Case "ComputerAccountReport2"
                        
                        Call GetComputerMemberOfProp(_adEnumerationDbName, _adObjectEnumerationDbName, _reportDbName, _userName)
                        
                    Case "ComputerAccountReport3"
                        
                        Call GetComputerOperatingSystemProps(_adEnumerationDbName, _reportDbName, _userName)
                        
                    Case "ComputerAccountReport4"
                        
                        Call CollectComputerLocations(_adEnumerationDbName, _reportDbName, _userName)
                        
                    Case "ComputerAccountReport5"
                        
                        Call CollectComputerManagedBy(_adEnumerationDbName, _reportDbName, _userName)
                        
                    Case "ComputerAccountReport6"
                        
                        Call SyncComputerObjects(_adEnumerationDbName, _reportDbName, _userName)
                        
                    ' A network session is opened with the qualified user and trimmed password
                    ' before the ACL export, and it is removed afterwards only if this call opened
                    ' it.
                    Case "ComputerAccountReport7"
                        If IsNothing(_connectAsUser) = False Then
                            bSessionEstablished = DirectoryUtilities.EstablishSession(_hostName, Trim(DirectoryUtilities.QualifiedUserName(_domainName, _connectAsUser)), Trim(_password)) 'establish a session
                        End If
                        
                        Call ExportAclReport(_adEnumerationDbName, _reportDbName, _userName)
                        
                        If IsNothing(_connectAsUser) = False Then
                            If bSessionEstablished = True Then
                                DirectoryUtilities.RemoveSession(_hostName)   'remove the session created for this function
                            End If
                        End If
                        
                        
                    ' Same session bracket as ComputerAccountReport7, around the auditing
                    ' collection.
                    Case "ComputerAccountReport8"
                        If IsNothing(_connectAsUser) = False Then
                            bSessionEstablished = DirectoryUtilities.EstablishSession(_hostName, Trim(DirectoryUtilities.QualifiedUserName(_domainName, _connectAsUser)), Trim(_password)) 'establish a session
                        End If
                        
                        Call CollectComputerAuditing(_adEnumerationDbName, _reportDbName, _userName)
                        
                        If IsNothing(_connectAsUser) = False Then
                            If bSessionEstablished = True Then
                                DirectoryUtilities.RemoveSession(_hostName)   'remove the session created for this function
                            End If
                        End If
                        
                    Case "ComputerAccountReport9"
                        
                        Call GetComputerDeletedObjects(_reportDbName, _userName)
                        
                    Case "ComputerAccountReport10"
                        
                        Call GetComputerAdditionalAttributes(_adEnumerationDbName, _reportDbName, _userName)
                        
                    Case "ComputerAccountInsightReport"
                        Call CollectInsight(_adEnumerationDbName, _reportDbName, _userName)
                        
                End Select
            Else
                ' Any permissions report type other than 1 or 2 runs no export but still gets a
                ' status record.
                Select Case _permissionsReportType
                    Case 1
                        
                        If IsNothing(_connectAsUser) = False Then
                            bSessionEstablished = DirectoryUtilities.EstablishSession(_hostName, Trim(DirectoryUtilities.QualifiedUserName(_domainName, _connectAsUser)), Trim(_password))
                        End If
                        
                        
                        If _scanOption = 1 Then 'limited to selected containers in the domain
                            ' All three container values must be non-Nothing; otherwise only a log
                            ' line is written and no data is exported.
                            If Not IsNothing(_containerDnList) And Not IsNothing(_containerEnumLevel) And Not IsNothing(_includeChildContainers) Then
                                ExportComputerPermissions(_adEnumerationDbName, _reportDbName, _userName)
                            Else
                                DirectoryUtilities.WriteToLog(-1, "Invalid container list was passed.", "ComputerAccount", "PrepareReport")
                            End If
                        ElseIf _scanOption = 0 Then 'entire domain
                            ' A whole-domain ACL scan reuses the routine of
                            ' ComputerAccountReport7.
                            ExportAclReport(_adEnumerationDbName, _reportDbName, _userName)
                        End If
                        
                        If IsNothing(_connectAsUser) = False Then
                            If bSessionEstablished = True Then
                                DirectoryUtilities.RemoveSession(_hostName)   'remove the session created for this function
                            End If
                        End If
                        
                    Case 2
                        If IsNothing(_connectAsUser) = False Then
                            bSessionEstablished = DirectoryUtilities.EstablishSession(_hostName, Trim(DirectoryUtilities.QualifiedUserName(_domainName, _connectAsUser)), Trim(_password))
                        End If
                        If _scanOption = 1 Then 'limited to selected containers in the domain
                            If Not IsNothing(_containerDnList) And Not IsNothing(_containerEnumLevel) And Not IsNothing(_includeChildContainers) Then
                                GetComputerAuditingPermissions(_adEnumerationDbName, _reportDbName, _userName)
                            Else
                                DirectoryUtilities.WriteToLog(-1, "Invalid container list was passed.", "ComputerAccount", "PrepareReport")
                            End If
                        ElseIf _scanOption = 0 Then 'entire domain
                            ' A whole-domain auditing scan reuses the routine of
                            ' ComputerAccountReport8.
                            CollectComputerAuditing(_adEnumerationDbName, _reportDbName, _userName)
                        End If
                        If IsNothing(_connectAsUser) = False Then
                            If bSessionEstablished = True Then
                                DirectoryUtilities.RemoveSession(_hostName)   'remove the session created for this function
                            End If
                        End If
                End Select
            End If
        End If
        ' The dialog is closed before status is written, whether or not data was available.
        objProcessingDlg.CloseDialog()
        ' For example, a run with _cancelRequested = True keeps _isDone False and records "C";
        ' otherwise it records "D".
        If Not _cancelRequested = True Then _isDone = True
        Dim strStatus As String = "D"
        If Not _isDone Then strStatus = "C"
        DirectoryUtilities.SetReportCollectionStatus(_domainName, _
                                  _hostName, _
                                  _reportName, strReportType, _
                                  _errorSource, strStatus)
        ' Only permissions runs also write header info, keyed by the error-status database name.
        If _objectType = 4 Then
            DirectoryUtilities.SavePermissionsReportHeaderInfo(_errorSource, _
                                        _domainName, _hostName, _reportName, _
                                        _reportDbName)
        End If
        
        ' Quick-report rows for this class are removed after the export, so the next run
        ' enumerates again.
        If _isFromQuickReport Then
            DirectoryUtilities.DeleteTableRows("tblADEnum", DirectoryUtilities.CurrentPath(_adEnumerationDbName), "[ClassName]=" & DirectoryUtilities.Quotes(_className))
        End If
        Cursor.Current = Cursors.Default
    End Sub
    
    ''' <summary>
    ''' Returns True when tblADEnum already holds or can be filled with rows for this host and
    ''' class, and, for ComputerAccountReport2, when tblADGroupEnum holds group rows too. Every
    ''' early exit leaves the function result at its default False.
    ''' </summary>
    Private Function EnsureRecordsCollected() As Boolean
        Dim blnRetVal As Boolean
        
        ' Any runtime error jumps to CleanExit, so the result is False.
        On Error GoTo CleanExit
        blnRetVal = True
        
        Dim iObjectCount As Int32
        
        Dim hWndHiddenTextBox As Int32
        
        ' The handle of the dialog's hidden text box is passed to the enumerator on every
        ' enumeration call.
        hWndHiddenTextBox = objProcessingDlg.GetHiddenTextBoxHWND
        
        ' Existing rows for this host and class are reused; enumeration only runs when the count
        ' is zero.
        iObjectCount = DirectoryUtilities.GetRecordCount("tblADEnum", _adEnumerationDbName, _
                "[HostName] = " & DirectoryUtilities.Quotes(_hostName) & " and [ClassName] = " & DirectoryUtilities.Quotes(_className))
        If iObjectCount = 0 Then
            objProcessingDlg.SetReportItemDescription("Enumerating directory structure. Please wait...")
            
            With CreateObject("EVRENO60Support.ADInfo")
                .ErrorLogFileName = _errorLogFile
                
                ' The enumerator starts from the host's RootDSE and writes the objects of
                ' _className into the enumeration database.
                .EnumObjects(_hostName, _userName, _password, _adEnumerationDbName, _reportName, _className, "LDAP://" & _hostName & "/RootDSE", hWndHiddenTextBox)
                
            End With
        End If
        
        ' The count is taken again after enumeration; still zero means nothing could be collected,
        ' so the report is not prepared.
        If iObjectCount = 0 Then
            iObjectCount = DirectoryUtilities.GetRecordCount("tblADEnum", _adEnumerationDbName, _
                    "[HostName] = " & DirectoryUtilities.Quotes(_hostName) & " and [ClassName] = " & DirectoryUtilities.Quotes(_className))
            If iObjectCount = 0 Then
                blnRetVal = False
                Exit Function
            End If
        End If
        
        ' ComputerAccountReport2 is going against group info.
        If _reportName = "ComputerAccountReport2" Then
            ' iObjectCount is reused for the group count, so the check after this block only
            ' re-counts groups when this count was zero.
            iObjectCount = DirectoryUtilities.GetRecordCount("tblADGroupEnum", _adObjectEnumerationDbName, _
                    "[HostName] = " & DirectoryUtilities.Quotes(_hostName) & " and [ClassName] = " & DirectoryUtilities.Quotes("Group"))
            If iObjectCount = 0 Then
                objProcessingDlg.SetReportItemDescription("Enumerating directory structure. Please wait...")
                With CreateObject("EVRENO60Support.ADInfo")
                    .ErrorLogFileName = _errorLogFile
                    .EnumGroupObjects(_hostName, _userName, _password, _adObjectEnumerationDbName, _reportName, "group", "LDAP://" & _hostName & "/RootDSE", hWndHiddenTextBox)
                End With
            End If
        End If
        
        ' For reports other than ComputerAccountReport2, iObjectCount is still the non-zero
        ' computer count here, so this block does not run.
        If iObjectCount = 0 Then
            iObjectCount = DirectoryUtilities.GetRecordCount("tblADGroupEnum", _adObjectEnumerationDbName, _
                    "[HostName] = " & DirectoryUtilities.Quotes(_hostName) & " and [ClassName] = " & DirectoryUtilities.Quotes("Group"))
            If iObjectCount = 0 Then
                blnRetVal = False
                Exit Function
            End If
        End If
        ' The item description is cleared only on success; the False exits leave it showing.
        objProcessingDlg.SetReportItemDescription("")
        EnsureRecordsCollected = blnRetVal
        Exit Function
        
CleanExit:
        ' blnRetVal is set, but the function result stays unassigned, so the caller sees False.
        blnRetVal = False
        Exit Function
        
    End Function
    
    ''' <summary>
    ''' Fills tblADEnum for a quick report, either from stored custom queries or from a built-in
    ''' LDAP filter, and returns whether any rows were found. On an exception, it logs the error,
    ''' marks the run as cancelled and returns False.
    ''' </summary>
    Private Function CollectQuickReportData() As Boolean
        Try
            Dim strLDAPFilterString As String = ""
            Dim strTargetOU As String = String.Empty
            Dim intQueryType As String = String.Empty
            Dim strQuickReportGroup As String = String.Empty
            
            objProcessingDlg.SetReportItemDescription("Enumerating directory structure. Please wait...")
            Dim configName() As String
            ' For example, "QCustom-Servers" becomes _quickReportId "QCustom" and group "Servers";
            ' with more dashes, only the first two parts are kept.
            If _quickReportId.Contains("-") Then
                configName = _quickReportId.Split(New Char() {"-"c})
                _quickReportId = configName(0)
                strQuickReportGroup = configName(1)
            End If
            If _quickReportId = "QCustom" Then
                Dim customQueries() As String
                Dim isActive() As String
                
                ' Fetches the target OU and the parallel arrays of queries and active flags for
                ' the group; isActive(i) must exist for each query index.
                DirectoryUtilities.GetCustomQueryDetailsFromDB(strQuickReportGroup, _reportName, strTargetOU, customQueries, isActive, AppInstallFolderPath)
                strLDAPFilterString = strTargetOU
                If Not customQueries Is Nothing Then
                    For i = 0 To customQueries.Length - 1
                        ' Active queries are enumerated with query type 1 and inactive ones with
                        ' type 2; each query adds to tblADEnum without clearing it first.
                        If isActive(i) Then
                            intQueryType = 1
                        Else
                            intQueryType = 2
                        End If
                        DirectoryUtilities.EnumerateDirectoryStructure(customQueries(i), _hostName, _
                                _domainName, _connectAsUser, _password, _
                                _className, strTargetOU, intQueryType, _adEnumerationDbName, _quickReportId)
                    Next
                End If
            Else
                ' Built-in reports first clear the class's rows, then run one subtree search with
                ' the filter; an unknown ID yields an empty filter.
                strLDAPFilterString = GetLDAPFilterString(_quickReportId)
                DirectoryUtilities.DeleteTableRows("tblADEnum", DirectoryUtilities.CurrentPath(_adEnumerationDbName), _
                "[ClassName]=" & DirectoryUtilities.Quotes(_className))
                DirectoryUtilities.EnumerateDirectoryStructure("", _hostName, _
                    _domainName, _connectAsUser, _password, _
                    _className, strLDAPFilterString, SearchScope.Subtree, _adEnumerationDbName, _quickReportId)
            End If
            Dim iObjectCount As Int64
            ' The count is filtered on _targetHostName, so that property must match the host value
            ' the enumeration writes.
            iObjectCount = DirectoryUtilities.GetRecordCount("tblADEnum", _adEnumerationDbName, _
                    "[HostName] = " & DirectoryUtilities.Quotes(_targetHostName) & " and [ClassName] = " & DirectoryUtilities.Quotes(_className))
            If iObjectCount = 0 Then
                Return False
            Else
                Return True
            End If
        Catch exp As Exception
            DirectoryUtilities.WriteToLog(-1, exp.Message, "ComputerAccount", "CollectQuickReportData")
            _cancelRequested = True
            Return False
        End Try
    End Function
    
    ''' <summary>
    ''' Maps a built-in quick-report ID to an LDAP filter string; the ID is not modified despite
    ''' being passed ByRef.
    ''' </summary>
    Public Function GetLDAPFilterString(ByRef strReportID As String) As String
        
        If strReportID = "QCAReport001" Then 'All Disabled Computer Accounts
            ' The matching rule OID 1.2.840.113556.1.4.803 is the Active Directory bitwise-AND
            ' rule, so the entry matches when all bits of the given value are set in
            ' userAccountControl.
            Return "(&(objectclass=computer)(userAccountControl:1.2.840.113556.1.4.803:=2))"
        ElseIf strReportID = "QCAReport002" Then ' All Enabled Computer Accounts
            Return "(&(objectclass=computer)(!(userAccountControl:1.2.840.113556.1.4.803:=2)))"
        ElseIf strReportID = "QCAReport003" Then 'All Computers trusted for delegation
            Return "(&(objectclass=computer)(useraccountcontrol:1.2.840.113556.1.4.803:=532480))"
        ElseIf strReportID = "QCAReport004" Then 'All Workstation Computer Accounts
            Return "(&(objectclass=computer)(useraccountcontrol:1.2.840.113556.1.4.803:=4096))"
        ElseIf strReportID = "QCAReport005" Then 'All Computers trusted for delegation
            Return "(&(objectclass=computer)(useraccountcontrol:1.2.840.113556.1.4.803:=67112960))"
        ElseIf strReportID = "QCAReport006" Then 'All Computers with Constrained Delegation
            Return "(&(objectclass=computer)(useraccountcontrol:1.2.840.113556.1.4.803:=524288))"
        ElseIf strReportID = "QCAReport007" Then 'All Windows 7 Computers\
            ' A trailing asterisk makes a prefix match on operatingSystem; filters without one
            ' need the exact string.
            Return "(&(objectCategory=computer)(operatingSystem=Windows 7*))"
        ElseIf strReportID = "QCAReport008" Then 'All Windows Server 2008 Computers
            Return "(&(objectCategory=computer)(operatingSystem=Windows Server* 2008*))"
        ElseIf strReportID = "QCAReport009" Then 'All Windows Vista Computers
            Return "(&(objectCategory=computer)(operatingSystem=Windows Vista*))"
        ElseIf strReportID = "QCAReport010" Then 'All Windows Server 2003 Computers
            Return "(&(objectCategory=computer)(operatingSystem=Windows Server 2003))"
        ElseIf strReportID = "QCAReport011" Then 'All Windows XP Computers
            Return "(&(objectCategory=computer)(operatingSystem=Windows XP Professional))"
        ElseIf strReportID = "QCAReport012" Then 'All Windows 2000 Server Computers
            Return "(&(objectCategory=computer)(operatingSystem=Windows 2000 Server))"
        ElseIf strReportID = "QCAReport013" Then 'All Windows 2000 Professional Computers
            Return "(&(objectCategory=computer)(operatingSystem=Windows 2000 Professional))"
        ElseIf strReportID = "QCAReport014" Then 'All Windows NT Computers
            Return "(&(objectCategory=computer)(operatingSystem=Windows NT))"
        ElseIf strReportID = "QCAReport015" Then 'All Managed Computers
            Return "(&(objectCategory=computer)(managedBy=*))"
        ElseIf strReportID = "QCAReport016" Then 'All Unmanaged Computers
            Return "(&(objectCategory=computer)(!(managedBy=*)))"
        Else
            ' Any unrecognised ID, including "QCustom", returns an empty filter.
            Return ""
        End If
        
    End Function
    
End Class
End Namespace
