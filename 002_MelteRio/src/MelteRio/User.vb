' Collects data for user reports as a COM-visible component and also lists reachable domain
' controllers. Callers first set the connection properties (host, domain, account, password and
' paths). They then call CollectData or CollectPermissionsReportData, which store the report
' parameters in fields and show a progress dialog with this instance as its data collector.
' PrepareReport reads those fields and the controller those methods created. It makes sure the
' enumeration data exists, runs one export routine picked by report name or permissions type, and
' then records the collection status. The domain controller helpers go through the tblADEnum
' table: one fills it with NTDSSERVER objects, and the other reads it back into a list of host
' names that answered a ping and passed validation.
Option Strict Off
Option Explicit On

Imports System.DirectoryServices.AccountManagement
Imports System.Security.Principal
Imports EVRENOManager60
Imports Microsoft.Win32
Imports System.IO
Imports ActiveDirectory

Namespace MelteRio
<System.Runtime.InteropServices.ProgId("User_NET.User")>
Partial Public Class User
	
	Private Const ComClassName As String = "User"
    ''' <summary>
    ''' ComTypeName is the source name handed to WriteToLog and SetErrorInfo by the methods here.
    ''' </summary>
    Private Const ComTypeName As String = "User"
    ''' <summary>
    ''' An _objectKind equal to this code sends PrepareReport down the permissions path, chosen by
    ''' scan option and permissions report type, instead of the dispatch by report name. It also
    ''' makes PrepareReport save permissions header info afterwards.
    ''' </summary>
    Private Const PermissionsReportTypeCode As Short = 4

    Private _appPath As String
    Private _domainName As String
    ''' <summary>
    ''' Receives the ErrorLogFile property value and is handed to the ADInfo component as its
    ''' ErrorLogFileName.
    ''' </summary>
    Private ErrorLogFile2 As String
    Private _hostName As String
    Private _className As String
    Private GroupDatabasePath As String
    Private DatabasePath As String
	Private ReportDatabasePath As String
    Private _password As String
	''' <summary>
	''' Account holds the raw ConnectAsUser value; UserName is the domain-qualified form that the
	''' collect methods build from it.
	''' </summary>
	Private Account As String
    Private _reportName As String
    Private _windowHandle As Integer
	''' <summary>
	''' Reset to False by both collect methods; PrepareReport sets it and then maps it to the status
	''' letter it records.
	''' </summary>
	Private _isCollectionDeferred As Boolean
	
	Private mvarReportItemsObjects As Object
	Private _permissionsReportType As Short
    Private _scanOption As Short
	
	''' <summary>
	''' These three come from the container arguments of CollectPermissionsReportData. PrepareReport
	''' runs the selected-container exports only when none of the three is Nothing.
	''' </summary>
	Private TargetNames As Object
	Private _includeChildContainers As Object
	Private ScopeLevels As Object

    ''' <summary>
    ''' Declared WithEvents so this class can handle the controllers' events. objProcessingDlg is
    ''' created by the collect methods and must exist before PrepareReport or
    ''' EnumerateDomainControllers use it.
    ''' </summary>
    Private WithEvents objProcessingDlg As ReportProgressController
    Private WithEvents objProceesingDlgForThreadCall As SimpleReportProgressController
	
	Private _objectKind As Short
	Private _tableName As String
	
	Private _targetHostName As String
    Private _stopRequested As Boolean
    Private _errorSource As String
    Private _isFromQuickReport As Boolean
    Private _quickReportId As String
    ''' <summary>
    ''' Account name passed to every export routine. If Account or _domainName is blank it keeps
    ''' whatever value an earlier collection left.
    ''' </summary>
    Private UserName As String

	''' <summary>
	''' Used both as the class filter given to ADInfo and as the ClassName filter when counting the
	''' resulting tblADEnum rows.
	''' </summary>
	Private Const DomainControllerClassName As String = "NTDSSERVER"

	Private _appInstallFolderPath As String
	''' <summary>
	''' Asks the late-bound ADInfo component to enumerate NTDSSERVER objects from the host's RootDSE
	''' into tblADEnum at DatabasePath. It returns True only if matching rows exist afterwards; any
	''' runtime error is logged and gives False.
	''' </summary>
	Private Function EnumerateDomainControllers() As Boolean
		
		On Error GoTo PROC_ERR
		
		Dim objADInfo As Object
		Dim lngrecCount As Integer
		Dim lngParentHWND As Integer
		
		EnumerateDomainControllers = True
		' The handle of the progress dialog's hidden text box is given to EnumObjects as its
		' parent window handle.
		lngParentHWND = objProcessingDlg.GetHiddenTextBoxHWND
		objProcessingDlg.SetReportItemDescription("Enumerating domain controllers in '" & _domainName & "'...")
		
		'Call the method to enumerate the objects in the selected domain
		objADInfo = CreateObject("EVRENO60Support.ADInfo")
		' Set before EnumObjects so the component logs to the same file as this class.
		objADInfo.ErrorLogFileName = ErrorLogFile2
		
        Call objADInfo.EnumObjects(_hostName, UserName, _password, DatabasePath, _reportName, DomainControllerClassName,
            "LDAP://" & _hostName & "/RootDSE", lngParentHWND)
		objADInfo = Nothing
		
		' Success is judged by what is in the table, not by the call result: zero rows for this
		' host and class makes the function return False.
		lngrecCount = GetRecordCount("tblADEnum", DatabasePath, "[HostName] = " & Quotes(_hostName) & " and [ClassName] = " & Quotes(DomainControllerClassName))
		If lngrecCount = 0 Then
			EnumerateDomainControllers = False
		End If
		
		objProcessingDlg.SetReportItemDescription("")
		
PROC_EXIT: 
		' Releases the component again on the error path, where it may still be held.
		objADInfo = Nothing
		Exit Function
		
PROC_ERR: 
        Call WriteToLog(Err.Number, Err.Description, ComTypeName, "EnumerateDomainControllers")
		EnumerateDomainControllers = False
		Resume PROC_EXIT
		
	End Function
	
    ''' <summary>
    ''' Returns how many domain controllers passed the checks and puts their DNS names into
    ''' strDCList. For example, two validated controllers give the list "dc1|dc2|", which is trimmed
    ''' to "dc1|dc2" and split into a two-element array, with 2 returned.
    ''' </summary>
    Public Function GetValidDCListFromDB(ByVal strADEnumerationDBName As String, ByVal strHostName As String,
        ByVal strReportID As String, ByVal strFilterClassName As String, ByVal strUserName As String,
        ByVal strPassword As String, ByRef strDCList() As String, ByRef varErrorInfo As Object) As Short
		
		On Error GoTo PROC_ERR
		
		Dim oRs As Object
		Dim adoConnection As Object
		
		Dim objDomainController As Object
		Dim objParent As Object
		Dim strComputer As String
        Dim strDNSHostName As String
        Dim strValidDCList As String = String.Empty
		
		Dim blnResult As Boolean
		Dim lngResult As Integer
		Dim dwLastError As Object
		Dim shDCCount As Short
		
        shDCCount = 0

        If OpenConnection(adoConnection, strADEnumerationDBName) Then

            ' Reads, once and forward-only, the rows enumerated for the given host and class. Each
            ' row's AdsPath is bound with the supplied credentials.
            If OpenRecordSet(oRs, "Select * from tblADEnum where [HostName] = " & Quotes(strHostName) & " And [ClassName] = " & Quotes(strFilterClassName), adoConnection, CursorType.adOpenForwardOnly, LockType.adLockReadOnly, CursorLocation.adUseClient) Then

                Do While Not oRs.EOF

                    strComputer = oRs("AdsPath").Value

                    If ADsOpenObject(strComputer, strUserName, strPassword, objDomainController, varErrorInfo) Then

                        ' The Parent path of the enumerated object is bound next; its dnsHostName
                        ' attribute is the name that gets pinged and validated.
                        strComputer = objDomainController.Parent

                        If ADsOpenObject(strComputer, strUserName, strPassword, objParent, varErrorInfo) Then

                            strDNSHostName = objParent.Get("dnsHostName")

                            blnResult = IsHostAvailable(strDNSHostName, lngResult, dwLastError)

                            ' Only a ping status of zero or below counts as reachable. A positive
                            ' status is logged with the host name, and that controller is skipped
                            ' without an error entry.
                            If lngResult <= 0 Then

                                If ValidateDomainController(strDNSHostName, strUserName, strPassword, varErrorInfo) Then
                                    strValidDCList = strValidDCList & strDNSHostName & "|"
                                    shDCCount = shDCCount + 1
                                End If

                                ' Cleared after each validation so that error data from one
                                ' controller is not carried into a later row.
                                If Not IsNothing(varErrorInfo) Then
                                    varErrorInfo = Nothing
                                End If

                                ' Pumps the message queue only when input is pending, so the UI
                                ' stays responsive during long scans without calling DoEvents on
                                ' every row.
                                If GetInputState() <> 0 Then
                                    System.Windows.Forms.Application.DoEvents()
                                End If

                            Else
                                Call WriteToLog(lngResult, "Ping status code", ComTypeName, "Ping " & strDNSHostName)
                            End If
                        Else
                            ' A failed bind records an error entry against _errorSource, using
                            ' elements 0 and 1 of the varErrorInfo that ADsOpenObject filled, and
                            ' then moves on to the next row.
                            Call SetErrorInfo(_errorSource, strHostName, strHostName, strReportID,
                                "Bind to: " & strComputer, varErrorInfo(0), varErrorInfo(1), ComTypeName, GetReportCategory(strReportID))
                        End If
                    Else
                        Call SetErrorInfo(_errorSource, strHostName, strHostName, strReportID,
                            "Bind to: " & strComputer, varErrorInfo(0), varErrorInfo(1), ComTypeName, GetReportCategory(strReportID))
                    End If
                    oRs.MoveNext()
                Loop
                Call CloseRecordset(oRs, True)
            End If
            Call CloseConnection(adoConnection)
        End If

        ' If no controller validated, strDCList stays as the caller passed it and the count is 0.
        If Not ISEmpty(strValidDCList) Then
            strValidDCList = Left(strValidDCList, Len(strValidDCList) - 1)
            strDCList = Split(strValidDCList, "|", , CompareMethod.Binary)
        End If
		
' Reached on both the normal and the error path. Resume Next lets each cleanup step run even if an
' earlier one fails, and the count reached so far is returned.
PROC_EXIT: 
		On Error Resume Next
		If Not IsNothing(oRs) Then Call CloseRecordset(oRs, True)
		If Not IsNothing(adoConnection) Then Call CloseConnection(adoConnection)
		adoConnection = Nothing
		GetValidDCListFromDB = shDCCount
		' Because varErrorInfo is ByRef, the caller receives it back as Nothing.
		If Not IsNothing(varErrorInfo) Then
			varErrorInfo = Nothing
		End If
		If Not IsNothing(dwLastError) Then
			dwLastError = Nothing
		End If
		objParent = Nothing
		objDomainController = Nothing
		Exit Function
		
PROC_ERR: 
        Call WriteToLog(Err.Number, Err.Description, "mGlob-DataCom", "GetValidDCListFromDB")
		Resume PROC_EXIT
		
	End Function
	
	'Write-only: set the active domain DNS for the domain enumeration
	Public WriteOnly Property TargetHostName() As String
        Set(ByVal NewValue As String)

			_targetHostName = NewValue
			
		End Set
    End Property

    'Gets Set the path from where the evreno app was launched
    Public Property AppInstallFolderPath() As String
        Get
            Return _appInstallFolderPath
        End Get
        Set(ByVal value As String)
            _appInstallFolderPath = value
        End Set
    End Property
    'Gets Set the path from where the evreno app was launched
    Public Property AppPath() As String
        Get
            Return _appPath
        End Get
        Set(ByVal NewValue As String)
            _appPath = NewValue
            ' Also copies the path into the shared gstrAppPath variable, so code outside this
            ' instance sees the same application path.
            gstrAppPath = NewValue
        End Set
	End Property
	
	Public WriteOnly Property ErrorLogFile() As String
        Set(ByVal NewValue As String)
			ErrorLogFile2 = NewValue
		End Set
	End Property
	
	Public WriteOnly Property HostName() As String
        Set(ByVal NewValue As String)
			_hostName = NewValue
		End Set
	End Property
	
	Public WriteOnly Property ConnectAsPassword() As String
        Set(ByVal NewValue As String)
			_password = NewValue
		End Set
	End Property
	
	Public WriteOnly Property DomainName() As String
        Set(ByVal NewValue As String)
			_domainName = NewValue
		End Set
	End Property

    Public Property IsFromQuickReport() As Boolean
        Get
            Return _isFromQuickReport
        End Get
        Set(ByVal NewValue As Boolean)
            _isFromQuickReport = NewValue
        End Set
    End Property

    Public Property QuickReportID() As String
        Get
            Return _quickReportId
        End Get
        Set(ByVal NewValue As String)
            _quickReportId = NewValue
        End Set
    End Property

    Public WriteOnly Property ConnectAsUser() As String
        Set(ByVal NewValue As String)
            ' The collect methods combine this with DomainName to build UserName; a value that
            ' already contains a backslash is used as it is.
            Account = NewValue
        End Set
    End Property
	
    ''' <summary>
    ''' Stores the array in _reportDefinitions; no return value is assigned, so the function returns
    ''' Nothing.
    ''' </summary>
    Public Function PutInsightReportItemObjects(ByVal objArrayofObjects As Object) As Object

        _reportDefinitions = objArrayofObjects
    End Function
	
    ''' <summary>
    ''' Records the report settings in fields, builds UserName, then shows the progress dialog with
    ''' this instance as its data collector. IsScheduleMode is passed through to ShowDialog.
    ''' </summary>
    Public Sub CollectData(ByRef strReportID As String, ByRef iReportType As Short, ByRef strClassName As String, ByRef strADEnumerationDBName As String, ByRef strOUReportDBName As String, ByRef strReportTableName As String, ByRef lngWndHandle As Integer, ByVal blnRefreshData As Boolean, ByVal IsScheduleMode As Boolean, Optional ByRef strADObjectEnumerationDBName As String = "")

		' With Resume Next, a failing statement is skipped and the remaining steps still run.
		On Error Resume Next
		
		_className = strClassName
		_reportName = strReportID
		DatabasePath = strADEnumerationDBName
		ReportDatabasePath = strOUReportDBName
		GroupDatabasePath = strADObjectEnumerationDBName
		_windowHandle = lngWndHandle
		_stopRequested = False
		_isCollectionDeferred = False
		
		' For these reports the report database path is also the destination that SetErrorInfo and
		' SetReportCollectionStatus receive.
		_errorSource = ReportDatabasePath
        _objectKind = iReportType
        _tableName = strReportTableName
		
		' Example: Account "svc" with DomainName "CORP" gives "CORP\svc", while Account "CORP\svc"
		' is used unchanged.
		If Len(Trim(Account)) <> 0 And Len(Trim(_domainName)) <> 0 Then
			If Not Account.Contains("\") Then
				UserName = _domainName & "\" & Account
			Else
				UserName = Account
			End If
		End If
		
        ' A new controller and form are made on each call. DataCollectorObject lets the controller
        ' reach back into this instance, and the cancel button is shown but starts disabled.
        objProcessingDlg = New ReportProgressController
        Dim objProcessingForm As New ProgressDialog
        objProcessingDlg.ProgressDialog = objProcessingForm
        objProcessingDlg.DataCollectorObject = Me
        objProcessingDlg.ShowCancelButton(True)
        objProcessingDlg.CancelButtonEnabled = False
        objProcessingDlg.ShowDialog(IsScheduleMode)

PROC_EXIT: 
		Exit Sub
		
PROC_ERR: 
        MsgBox(Err.Description, MsgBoxStyle.OkOnly, "DataCOM CollecData - Error")
		Resume PROC_EXIT
		
	End Sub
	
    ''' <summary>
    ''' Unlike CollectData, this stores no report fields. It opens the simpler controller with
    ''' ProgressDialog2, the cancel button hidden, and ShowDialog given False.
    ''' </summary>
    Public Sub CollectAttributeEditorAttributes(ByRef strReportID As String, ByRef iReportType As Short, ByRef strClassName As String, ByRef strADEnumerationDBName As String, ByRef strOUReportDBName As String, ByRef strReportTableName As String, ByRef lngWndHandle As Integer, ByVal blnRefreshData As Boolean, ByVal IsScheduleMode As Boolean, Optional ByRef strADObjectEnumerationDBName As String = "")

        objProceesingDlgForThreadCall = New SimpleReportProgressController

        Dim objProcessingFormForThreadCall As New ProgressDialog2
        objProceesingDlgForThreadCall.ProgressDialog = objProcessingFormForThreadCall
        objProceesingDlgForThreadCall.DataCollectorObject = Me
        objProceesingDlgForThreadCall.ShowCancelButton(False)
        objProceesingDlgForThreadCall.CancelButtonEnabled = False
        objProceesingDlgForThreadCall.ShowDialog(False)

    End Sub
	
	''' <summary>
	''' Follows the same steps as CollectData but also stores the scan option, the permissions
	''' report type and the container lists. Its error destination comes from its own argument
	''' instead of the report database path.
	''' </summary>
	Public Sub CollectPermissionsReportData(ByVal strReportID As String, ByVal iReportType As Short, ByVal iPermissionsReportType As Short, ByRef varClassName As Object, ByVal strADEnumerationDBName As String, ByVal strReportDBName As String, ByVal strReportTableName As String, ByVal strReportErrorStatusInfoDbName As Object, ByVal iScanOption As Short, ByVal varContainerDNList As Object, ByVal varIncludeChildContainers As Object, ByVal varContainerEnumLevel As Object, ByVal lngWndHandle As Integer, ByVal blnRefreshData As Boolean, ByVal IsScheduleMode As Boolean)

		On Error Resume Next
		
		_className = varClassName
		_reportName = strReportID
		DatabasePath = strADEnumerationDBName
		ReportDatabasePath = strReportDBName
		_windowHandle = lngWndHandle
		_stopRequested = False
		_isCollectionDeferred = False
		
		' Assigns an Object argument to a String field; under Option Strict Off the conversion
		' happens at run time.
		_errorSource = strReportErrorStatusInfoDbName
        _scanOption = iScanOption
        _objectKind = iReportType
		_permissionsReportType = iPermissionsReportType
		_tableName = strReportTableName
		
		If Len(Trim(Account)) <> 0 And Len(Trim(_domainName)) <> 0 Then
			If Not Account.Contains("\") Then
				UserName = _domainName & "\" & Account
			Else
				UserName = Account
			End If
		End If
		
		TargetNames = varContainerDNList
		_includeChildContainers = varIncludeChildContainers
		ScopeLevels = varContainerEnumLevel
		
		If Len(Trim(Account)) <> 0 And Len(Trim(_domainName)) <> 0 Then
			If Not Account.Contains("\") Then
				UserName = _domainName & "\" & Account
			Else
				UserName = Account
			End If
		End If
		
        objProcessingDlg = New ReportProgressController
        Dim objProcessingForm As New ProgressDialog
        objProcessingDlg.ProgressDialog = objProcessingForm
        objProcessingDlg.DataCollectorObject = Me
        objProcessingDlg.ShowCancelButton(True)
        objProcessingDlg.CancelButtonEnabled = False
        objProcessingDlg.ShowDialog(IsScheduleMode)

PROC_EXIT: 
		Exit Sub
		
PROC_ERR: 
        MsgBox(Err.Description, MsgBoxStyle.OkOnly, "DataCOM CollecData - Error")
		Resume PROC_EXIT
		
	End Sub
	
	''' <summary>
	''' Does the actual collection. It makes sure source data exists, runs the matching export,
	''' closes the dialog, records the status, saves permissions header info and clears temporary
	''' rows. It relies on objProcessingDlg and the fields set by a collect method.
	''' </summary>
	Public Sub PrepareReport()
		
		Dim blnData As Boolean
		Dim blnCreatedSession As Boolean
		Dim strDataCollectionStatus As String
        Dim strReportDescription As String
		
		objProcessingDlg.EnableCancelButton(False)
		objProcessingDlg.SetReportDescription("Preparing to collect report...")
		
		' UserInsightReport, UserReport12 and quick report QUReport003 skip enumeration. Other
		' quick reports use RunReportEnumeration and other regular reports use
		' EnsureDirectoryEnumerated. For permissions reports only scan option 0 enumerates.
		If _objectKind <> PermissionsReportTypeCode Then
			If Not _isFromQuickReport Then
				If _reportName <> "UserInsightReport" And _reportName <> "UserReport12" Then
                    blnData = EnsureDirectoryEnumerated()
                Else
                    blnData = True
                End If
            Else
                If _quickReportId <> "QUReport003" Then
                    blnData = RunReportEnumeration()
                Else
                    blnData = True
                End If
            End If
        ElseIf _objectKind = PermissionsReportTypeCode Then
            If _scanOption = 0 Then 'All users
                blnData = EnsureDirectoryEnumerated()
            Else 'All or selected containers
                blnData = True
            End If
        End If

        ' A False result skips every export, but the dialog is still closed and the status still
        ' recorded below.
        If blnData Then

            'ActiveDirectory - Record the data in its native state in the database.
            Cursor.Current = Cursors.WaitCursor

            If _objectKind <> PermissionsReportTypeCode Then

                ' The description is assigned only here; on the permissions path, or when blnData
                ' is False, SetReportCollectionStatus receives it unassigned.
                strReportDescription = GetReportCategory(_reportName)

                ' Each report name maps to one export routine; UserReport16 or any unlisted name
                ' runs none.
                Select Case _reportName

                    Case "UserReport1"
                        Call ExportDirectoryUsers(DatabasePath, ReportDatabasePath, UserName)

                    Case "UserReport2"
                        Call ExportDirectoryAddresses(DatabasePath, ReportDatabasePath, UserName)

                    Case "UserReport3"
                        Call ReadUserAccounts(DatabasePath, ReportDatabasePath, UserName)

                    Case "UserReport4"
                        Call CollectUserProfiles(DatabasePath, ReportDatabasePath, UserName)

                    Case "UserReport5"
                        Call ExportUserTelephones(DatabasePath, ReportDatabasePath, UserName)

                    Case "UserReport6"
                        Call ExportUserOrganization(DatabasePath, ReportDatabasePath, UserName)

                    Case "UserReport7"
                        Call ExportUserMemberships(DatabasePath, GroupDatabasePath, ReportDatabasePath, UserName)

                    Case "UserReport8"
                        Call ExportObjects(DatabasePath, ReportDatabasePath, UserName)

                    Case "UserReport9"
                        ' Before exporting, a session to _hostName is opened with the
                        ' domain-qualified account. Afterwards it is removed only if this call
                        ' created it, so a session that already existed is left in place.
                        If Not IsNothing(Account) Then
                            blnCreatedSession = EstablishSession(_hostName, Trim(DirectoryUtilities.QualifiedUserName(_domainName, Account)),
                                Trim(_password))
                        End If
                        Call ExportPermissions(DatabasePath, ReportDatabasePath, UserName)
                        If Not IsNothing(Account) Then
                            If blnCreatedSession = True Then
                                '10599 - Remove stored session.
                                Call RemoveSession(_hostName)
                            End If
                        End If

                    Case "UserReport10"
                        If Not IsNothing(Account) Then
                            blnCreatedSession = EstablishSession(_hostName, Trim(DirectoryUtilities.QualifiedUserName(_domainName, Account)),
                                Trim(_password))
                        End If
                        Call ExportAclReport(DatabasePath, ReportDatabasePath, UserName)
                        If Not IsNothing(Account) Then
                            If blnCreatedSession = True Then
                                '10599 - Remove stored session.
                                Call RemoveSession(_hostName)
                            End If
                        End If
                    Case "UserReport11"
                        Call GetUserAdditionalAcctProp(DatabasePath, ReportDatabasePath, UserName)
                    Case "UserReport12"
                        Call LoadUserInfo(ReportDatabasePath, UserName)
                    Case "UserInsightReport"
                        Call CollectUserInsight(DatabasePath, ReportDatabasePath, UserName)
                    Case "UserReport13"
                        Call ExportDialInProperties(DatabasePath, ReportDatabasePath, UserName)
                    Case "UserReport14"
                        Call ExportEffectivePso(DatabasePath, ReportDatabasePath, UserName)
                    Case "UserReport15"
                        Call ExportUserAttributes(DatabasePath, ReportDatabasePath, UserName)
                    Case "UserReport16"
                End Select

            Else
                ' Type 1 exports user permissions and type 2 collects auditing; any other type
                ' collects nothing. Scan option 1 needs all three container lists, scan option 0
                ' uses the whole-directory exporter, and other scan options run no export.
                Select Case _permissionsReportType

                    Case 1
                        If Not IsNothing(Account) Then
                            blnCreatedSession = EstablishSession(_hostName, Trim(DirectoryUtilities.QualifiedUserName(_domainName, Account)), Trim(_password))
                        End If
                        If _scanOption = 1 Then
                            If Not (IsNothing(TargetNames) = True) And Not (IsNothing(ScopeLevels) = True) And Not (IsNothing(_includeChildContainers) = True) Then
                                Call ExportUserPermissions(DatabasePath, ReportDatabasePath, UserName)
                            Else
                                Call WriteToLog(-1, "Invalid container list was passed.", ComTypeName, "PrepareReport")
                            End If
                        ElseIf _scanOption = 0 Then
                            Call ExportPermissions(DatabasePath, ReportDatabasePath, UserName)
                        End If
                        If Not IsNothing(Account) Then
                            If blnCreatedSession = True Then
                                Call RemoveSession(_hostName)
                            End If
                        End If

                    Case 2
                        If Not IsNothing(Account) Then
                            blnCreatedSession = EstablishSession(_hostName, Trim(DirectoryUtilities.QualifiedUserName(_domainName, Account)), Trim(_password))
                        End If
                        If _scanOption = 1 Then
                            If Not (IsNothing(TargetNames) = True) And Not (IsNothing(ScopeLevels) = True) And Not (IsNothing(_includeChildContainers) = True) Then
                                Call CollectUserAuditing(DatabasePath, ReportDatabasePath, UserName)
                            Else
                                Call WriteToLog(-1, "Invalid container list was passed.", ComTypeName, "PrepareReport")
                            End If
                        ElseIf _scanOption = 0 Then
                            Call ExportAclReport(DatabasePath, ReportDatabasePath, UserName)
                        End If
                        If Not IsNothing(Account) Then
                            If blnCreatedSession = True Then
                                Call RemoveSession(_hostName)
                            End If
                        End If
                End Select
            End If

        End If

		'Perform any cleanup such as closing the status dialog.
		Call objProcessingDlg.CloseDialog()
		
		'Record that the report was collected successfully if there were no errors.
		If _stopRequested = False Then
			' Trace: if _stopRequested is False this flag becomes True and the status is "D". If a
			' stop was requested, the flag keeps the False set by the collect method and the
			' status is "C".
			_isCollectionDeferred = True
		End If
		
		'Record the success or failure of the data collection.
		strDataCollectionStatus = "D"
		If _isCollectionDeferred = False Then
			strDataCollectionStatus = "C"
		End If
		
		Call SetReportCollectionStatus(_domainName, _hostName, _reportName, strReportDescription, _errorSource, strDataCollectionStatus)
		
		If _objectKind = PermissionsReportTypeCode Then
            ' Permissions reports also get header info written to the _errorSource destination,
            ' whether or not an export ran.
            Call SavePermissionsReportHeaderInfo(_errorSource, _domainName, _hostName, _reportName, ReportDatabasePath)
        End If

        ' For quick reports, the tblADEnum rows for _className are deleted even when blnData was
        ' False.
        If _isFromQuickReport = True Then
            'Delete the temp table.
            Call DeleteTableRows("tblADEnum", CurrentPath(DatabasePath), "[ClassName]=" & Quotes(_className))
        End If

        ' The default cursor is restored when this method returns.
        Cursor.Current = Cursors.Default
		
	End Sub
	
End Class
End Namespace
