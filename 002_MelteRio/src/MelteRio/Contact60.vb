Option Strict Off
Option Explicit On

Imports ActiveDirectory

Namespace MelteRio
<System.Runtime.InteropServices.ProgId("Contact_NET.Contact")>
Partial Public Class Contact
	
#Region "variables"
	
	Private Const ContactDbName As String = "Contact"
	Private Const ContactClassName As String = "Contact"

	Private _appPath As String
	Private _connectAsUser As String
	Private _errorLogFile As String
	Private _adEnumerationDbName As String
	Private _reportDbName As String
	Private _adObjectEnumerationDbName As String
	Private _windowHandle As Integer 'hWnd to window owning the processing dialogbox
	Private _reportCompleted As Boolean
	Private _permissionsReportType As Short
	Private _scanOption As Short
	Private _includeChildContainers As Object
	Private _fromQuickReport As Boolean
	Private _quickReport As String
	Private _appInstallFolder As String
	
#End Region
	
	Public WriteOnly Property TargetHostName() As String
		Set(ByVal Value As String)
			_targetHostName = Value
		End Set
	End Property
	Public Property AppInstallFolderPath() As String
		Get
			AppInstallFolderPath = _appInstallFolder
		End Get
		Set(ByVal Value As String)
			_appInstallFolder = Value
		End Set
	End Property
	
	Public Property AppPath() As String
		Get
			AppPath = _appPath
		End Get
		Set(ByVal Value As String)
			_appPath = Value
			
			'Set the global application path variable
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
	Public WriteOnly Property ConnectAsUser() As String
		Set(ByVal Value As String)
			_connectAsUser = Value
		End Set
	End Property
	
	Public Property IsFromQuickReport() As Boolean
		Get
			IsFromQuickReport = _fromQuickReport
		End Get
		Set(ByVal Value As Boolean)
			_fromQuickReport = Value
		End Set
	End Property
	Public Property QuickReportID() As String
		Get
			QuickReportID = _quickReport
		End Get
		Set(ByVal Value As String)
			_quickReport = Value
		End Set
	End Property
	
	Public Sub CollectData(ByRef strReportID As String, ByRef iReportType As Short, ByRef strClassName As String, ByRef strADEnumerationDBName As String, ByRef strOUReportDBName As String, ByRef strReportTableName As String, ByRef lngWndHandle As Integer, ByVal blnRefreshData As Boolean, ByVal IsScheduleMode As Boolean, Optional ByRef strADObjectEnumerationDBName As String = "")
		
		On Error Resume Next
		
		'Save path and file info
		_className = strClassName
		_reportName = strReportID
		_adEnumerationDbName = strADEnumerationDBName
		_reportDbName = strOUReportDBName
		' This optional database name defaults to "" and is only read for ContactReport5.
		_adObjectEnumerationDbName = strADObjectEnumerationDBName
		_windowHandle = lngWndHandle
		
		'Initialize variables
		_isCancelled = False
		_reportCompleted = False
		
		' store the results db for the use in multiple classes.
		_errorSource = _reportDbName
		_objectType = iReportType 'Deletion of report requires this global variable
		_tableName = strReportTableName
		
		' The bind user name is only rebuilt when both user and domain are nonblank. Otherwise it
		' keeps the value from an earlier call on this instance. Example: domain "CORP", user
		' "svc" gives "CORP\svc". A user already holding a backslash is used unchanged.
		If (Len(Trim(_connectAsUser)) <> 0) And (Len(Trim(_domainName)) <> 0) Then
			If _connectAsUser.Contains("\") = False Then
				_userName = _domainName & "\" & _connectAsUser
			Else
				_userName = _connectAsUser
			End If
		End If
		
		'Create report generation progress modal dialogbox object
		If objProcessingDlg Is Nothing Then
			objProcessingDlg = New ReportProgressController
		End If
		
		'If not already done, set progress dialog interface for the processing dialogbox
		If objProcessingDlg.ProgressDialog Is Nothing Then
			Dim IProgressDialog As New ProgressDialog
			objProcessingDlg.ProgressDialog = IProgressDialog
		End If
		
		objProcessingDlg.DataCollectorObject = Me
		objProcessingDlg.ShowCancelButton(True)
		' The cancel button is shown but disabled. PrepareReport keeps it disabled while
		' preparing.
		objProcessingDlg.CancelButtonEnabled = False
		' The progress dialog is shown here. PrepareReport ends it through CloseDialog once the
		' report has run.
		objProcessingDlg.ShowDialog(IsScheduleMode)
		
ExitProc:
		Exit Sub
		
		'-------------------------------------------
ErrorHandler: 
		MsgBox(Err.Description, MsgBoxStyle.OkOnly, "DataCOM CollecData - Error")
		Resume ExitProc
		
	End Sub
	
	Public Sub CollectPermissionsReportData(ByVal strReportID As String, ByVal iReportType As Short, ByVal iPermissionsReportType As Short, ByRef varClassName As Object, ByVal strADEnumerationDBName As String, ByVal strReportDBName As String, ByVal strReportTableName As String, ByVal strReportErrorStatusInfoDbName As Object, ByVal iScanOption As Short, ByVal varContainerDNList As Object, ByVal varIncludeChildContainers As Object, ByVal varContainerEnumLevel As Object, ByVal lngWndHandle As Integer, ByVal blnRefreshData As Boolean, ByVal IsScheduleMode As Boolean)
		
		'This procedure collects the selected permissions data
		
		On Error Resume Next
		
		'save path and file info
		_className = varClassName
		_reportName = strReportID
		_adEnumerationDbName = strADEnumerationDBName
		_reportDbName = strReportDBName
		_windowHandle = lngWndHandle
		
		'initialize variables
		_isCancelled = False
		_reportCompleted = False
		
		'store the results db for the use in multiple classes.
		_errorSource = strReportErrorStatusInfoDbName
		_scanOption = iScanOption
		_objectType = iReportType 'Deletion of report requires this global variable
		_tableName = strReportTableName
		_permissionsReportType = iPermissionsReportType
		
		
		If (Len(Trim(_connectAsUser)) <> 0) And (Len(Trim(_domainName)) <> 0) Then
			If _connectAsUser.Contains("\") = False Then
				_userName = _domainName & "\" & _connectAsUser
			Else
				_userName = _connectAsUser
			End If
		End If
		
		' save container info
		_containerDnList = varContainerDNList
		' save container info
		_includeChildContainers = varIncludeChildContainers
		' save container info
		_containerEnumLevel = varContainerEnumLevel
		
		If (Len(Trim(_connectAsUser)) <> 0) And (Len(Trim(_domainName)) <> 0) AndAlso _connectAsUser.Contains("\") = False Then
			_userName = _domainName & "\" & _connectAsUser
		End If
		
		'Create report generation progress modal dialogbox object
		objProcessingDlg = New ReportProgressController
		
		
		'Now initialize the progress dialog interface for the processing dialogbox
		Dim IProgressDialog As New ProgressDialog
		objProcessingDlg.ProgressDialog = IProgressDialog
		
		objProcessingDlg.DataCollectorObject = Me
		objProcessingDlg.ShowCancelButton(True)
		objProcessingDlg.CancelButtonEnabled = False
		objProcessingDlg.ShowDialog(IsScheduleMode)
		
ExitProc:
		Exit Sub
		
		'-------------------------------------------
ErrorHandler: 
		MsgBox(Err.Description, MsgBoxStyle.OkOnly, "DataCOM CollecData - Error")
		Resume ExitProc
		
	End Sub
	
	Public Sub PrepareReport()
		
		Dim bolEnumDdataCollected As Boolean
		Dim bolUserEstablishedSession As Boolean
		Dim strReportDescription As String
		
		objProcessingDlg.EnableCancelButton(False)
		objProcessingDlg.SetReportDescription("Preparing to collect report...")
		
		' _objectType 4 is a permissions run. Otherwise the enumeration data is built first,
		' except for the deleted-objects report (ContactReport9) and quick report QCONReport006,
		' which do not read it.
		If _objectType <> 4 Then
			
			If _fromQuickReport = False Then
				If _reportName <> "ContactReport9" Then
					bolEnumDdataCollected = EnumerateDirectory()
				Else
					bolEnumDdataCollected = True
				End If
			Else
				If Me._quickReport <> "QCONReport006" Then
					bolEnumDdataCollected = EnumerateDirectoryTree()
				Else
					bolEnumDdataCollected = True
				End If
			End If
			
		ElseIf _objectType = 4 Then 
			
			' Scan option 0 needs the enumerated directory. Any other option works from the
			' container list passed to CollectPermissionsReportData, so enumeration is skipped.
			If _scanOption = 0 Then
				bolEnumDdataCollected = EnumerateDirectory()
			Else
				bolEnumDdataCollected = True
			End If
			
		End If
		
		' When enumeration fails no report runs, but the dialog is still closed and a collection
		' status is still written below.
		If bolEnumDdataCollected Then
			
			'turn off the hourglass while the report is creating...
			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
			
			If _objectType <> 4 Then
				strReportDescription = GetReportTitle(_reportName)
				'Select the report to run by comparing with the Report ID
				Select Case _reportName
					Case "ContactReport1"
						ExportDirectoryContacts(_adEnumerationDbName, _reportDbName, _userName)
					Case "ContactReport2"
						ExportContactAddresses(_adEnumerationDbName, _reportDbName, _userName)
					Case "ContactReport3"
						GetContactTelephones(_adEnumerationDbName, _reportDbName, _userName)
					Case "ContactReport4"
						ExportContactOrganization(_adEnumerationDbName, _reportDbName, _userName)
					Case "ContactReport5"
						GetContactMemberOfProp(_adEnumerationDbName, _adObjectEnumerationDbName, _reportDbName, _userName)
					Case "ContactReport6"
						GetContactObjectProperties(_adEnumerationDbName, _reportDbName, _userName)
					Case "ContactReport7"
						If Not IsNothing(_connectAsUser) Then bolUserEstablishedSession = DirectoryUtilities.EstablishSession(_hostName, Trim(DirectoryUtilities.QualifiedUserName(_domainName, _connectAsUser)), Trim(_password))
						CollectContactSecurity(_adEnumerationDbName, _reportDbName, _userName)
						If Not IsNothing(_connectAsUser) Then
							If bolUserEstablishedSession = True Then DirectoryUtilities.RemoveSession(_hostName)
						End If
					Case "ContactReport8"
						If Not IsNothing(_connectAsUser) Then bolUserEstablishedSession = DirectoryUtilities.EstablishSession(_hostName, Trim(DirectoryUtilities.QualifiedUserName(_domainName, _connectAsUser)), Trim(_password))
						WriteAclReport(_adEnumerationDbName, _reportDbName, _userName)
						If Not IsNothing(_connectAsUser) Then
							If bolUserEstablishedSession = True Then DirectoryUtilities.RemoveSession(_hostName)
						End If
					Case "ContactReport9"
						GetContactDeletedObjects(_reportDbName, _userName)
				End Select
				
			Else
				Select Case _permissionsReportType
					Case 1
						If Not IsNothing(_connectAsUser) Then bolUserEstablishedSession = DirectoryUtilities.EstablishSession(_hostName, Trim(DirectoryUtilities.QualifiedUserName(_domainName, _connectAsUser)), Trim(_password))
						Select Case _scanOption
							Case 1
								'Container Type Selected
								If Not IsNothing(_containerDnList) And Not IsNothing(_containerEnumLevel) And Not IsNothing(_includeChildContainers) Then
									CollectSecurityPermissions(_adEnumerationDbName, _reportDbName, _userName)
								Else
									DirectoryUtilities.WriteToLog(-1, "Invalid container list was passed.", "Contact", "PrepareReport")
								End If
							Case 0
								CollectContactSecurity(_adEnumerationDbName, _reportDbName, _userName)
						End Select
						If Not IsNothing(_connectAsUser) Then
							If bolUserEstablishedSession = True Then DirectoryUtilities.RemoveSession(_hostName)
						End If
						
					Case 2
						If Not IsNothing(_connectAsUser) Then bolUserEstablishedSession = DirectoryUtilities.EstablishSession(_hostName, Trim(DirectoryUtilities.QualifiedUserName(_domainName, _connectAsUser)), Trim(_password))
						Select Case _scanOption
							Case 1
								'Container Type Selected
								If Not IsNothing(_containerDnList) And Not IsNothing(_containerEnumLevel) And Not IsNothing(_includeChildContainers) Then
									GetContactAuditingPermissions(_adEnumerationDbName, _reportDbName, _userName)
								Else
									DirectoryUtilities.WriteToLog(-1, "Invalid container list was passed.", "Contact", "PrepareReport")
								End If
							Case 0
								WriteAclReport(_adEnumerationDbName, _reportDbName, _userName)
						End Select
						
						If Not IsNothing(_connectAsUser) Then
							If bolUserEstablishedSession = True Then DirectoryUtilities.RemoveSession(_hostName)
						End If
						
				End Select
			End If
		End If
		
		'Close the modal dialogbox.
		'(The modal dialogbox is about to terminate...)
		objProcessingDlg.CloseDialog()
		
		' The status is "D" whenever the run was not cancelled, including when enumeration
		' returned False or no report case matched. It is "C" when cancelled.
		If _isCancelled = False Then _reportCompleted = True
		
		'check status
		Dim ReportStatus As String
		If _reportCompleted = True Then
			ReportStatus = "D"
		Else
			ReportStatus = "C"
		End If
		
		' strReportDescription is only set for non-permission reports. For permission reports
		' (_objectType 4) it is passed unassigned.
		DirectoryUtilities.SetReportCollectionStatus(_domainName, _hostName, _reportName, strReportDescription, _errorSource, ReportStatus)
		
		If _objectType = 4 Then 'permissions
			'Save the header info
			DirectoryUtilities.SavePermissionsReportHeaderInfo(_errorSource, _domainName, _hostName, _reportName, _reportDbName)
		End If
		
		If _fromQuickReport = True Then
			' Quick reports delete their tblADEnum rows for this class after running, so the next
			' run enumerates afresh. The filter is on ClassName only, so rows for every host with
			' this class are removed.
			DirectoryUtilities.DeleteTableRows("tblADEnum", DirectoryUtilities.CurrentPath(_adEnumerationDbName), "[ClassName]=" & DirectoryUtilities.Quotes(_className))
		End If
		
		
		' Restores the wait cursor turned off before the report ran.
		System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
		Exit Sub
	End Sub
	
	'-------------------------------------------
	Private Function EnumerateDirectory() As Boolean
		On Error GoTo valueReturn
		
		Dim RetVal As Boolean = True
		
		' ASSUMTION: all error handling is done in the ADInfo object.
		Dim lngHiddenWndHandle As Integer = objProcessingDlg.GetHiddenTextBoxHWND()
		Dim lCount As Integer
		Dim objADInfo As Object
		
		Dim sTableName As String = "tblADEnum"
		' Rows are keyed by target host and class name. Enumeration runs only when none exist, so
		' rows left by an earlier run are reused and the directory is not enumerated again.
		lCount = DirectoryUtilities.GetRecordCount(sTableName, _adEnumerationDbName, "[HostName] = " & DirectoryUtilities.Quotes(_targetHostName) & " and [ClassName] = " & DirectoryUtilities.Quotes(_className))
		
		' bug fix
		' 771192 - DATACOM Enum Object Hang up. when this code is clicked twice this dialog is locking up...
		' to fix we are collecting the enum data 1 time then using it each time we run the report thereafter...
		
		If lCount = 0 Then
			objProcessingDlg.SetReportItemDescription("Enumerating directory structure. Please wait...")
			
			
			'Create the required ADInfo object instance (objADInfo)
			'---------------------------------------------------------
			
			'Create a new instance of the ADInfo class
			objADInfo = CreateObject("EVRENO60Support.ADInfo")
			
			'Now call the object property or method
			
			'Specify the name of the error log file before calls to
			' any of the methods in the class...since an error may
			' occur that needs to be logged
			objADInfo.ErrorLogFileName = _errorLogFile
			
			'Enumerate the directory objects
			objADInfo.EnumObjects(_targetHostName, _userName, _password, _adEnumerationDbName, _reportName, _className, "LDAP://" & _targetHostName & "/RootDSE", lngHiddenWndHandle)
			
			'release COM object
			objADInfo = Nothing
			'Note that we want the error that occured to display from within the code since an
			' error may occur is the class object is not registered and we need to display that
			' error to the user rather than simply showing a VB runtime error.
			
		End If
		
		' Run Enum classes...
		If lCount = 0 Then
			sTableName = "tblADEnum"
			' Count again after EnumObjects. Still zero means enumeration stored nothing for this
			' host and class, so the report is aborted.
			lCount = DirectoryUtilities.GetRecordCount(sTableName, _adEnumerationDbName, "[HostName] = " & DirectoryUtilities.Quotes(_targetHostName) & " and [ClassName] = " & DirectoryUtilities.Quotes(_className))
			If lCount = 0 Then
				'No data collected so abort this report.
				RetVal = False
				' The function result is never assigned on this path, so it returns the default
				' False and PrepareReport runs no report.
				Exit Function
			End If
		End If
		
		' Run the stored procedures for ADGroupEnum tables
		If _reportName = "ContactReport5" Then
			
			' ContactReport5 also needs the group rows in the object enumeration database, checked
			' with the same per-host cache rule as tblADEnum.
			sTableName = "tblADGroupEnum"
			lCount = DirectoryUtilities.GetRecordCount(sTableName, _adObjectEnumerationDbName, "[HostName] = " & DirectoryUtilities.Quotes(_targetHostName) & " and [ClassName] = " & DirectoryUtilities.Quotes("Group"))
			If lCount = 0 Then
				
				objProcessingDlg.SetReportItemDescription("Enumerating directory structure. Please wait...")
				
				'Create the required ADInfo object instance (objADInfo)
				'---------------------------------------------------------
				
				'Create a new instance of the ADInfo class
				objADInfo = CreateObject("EVRENO60Support.ADInfo")
				
				'Now call the object property or method
				
				'Specify the name of the error log file before calls to
				' any of the methods in the class...since an error may
				' occur that needs to be logged
				objADInfo.ErrorLogFileName = _errorLogFile
				
				'Enumerate the group objects
				objADInfo.EnumGroupObjects(_targetHostName, _userName, _password, _adObjectEnumerationDbName, _reportName, "group", "LDAP://" & _targetHostName & "/RootDSE", lngHiddenWndHandle)
				
				'release COM object
				objADInfo = Nothing
				'Note that we want the error that occured to display from within the code since an
				' error may occur is the class object is not registered and we need to display that
				' error to the user rather than simply showing a VB runtime error.
			End If
			
		End If
		
		' For reports other than ContactReport5, lCount still holds the nonzero tblADEnum count
		' here, so this check only applies to the group rows counted for ContactReport5.
		If lCount = 0 Then
			sTableName = "tblADGroupEnum"
			lCount = DirectoryUtilities.GetRecordCount(sTableName, _adObjectEnumerationDbName, "[HostName] = " & DirectoryUtilities.Quotes(_targetHostName) & " and [ClassName] = " & DirectoryUtilities.Quotes("Group"))
			If lCount = 0 Then
				'No data collected so abort this report.
				RetVal = False
				Exit Function
			End If
		End If
		
		objProcessingDlg.SetReportItemDescription("")
		EnumerateDirectory = RetVal
		objADInfo = Nothing
		Exit Function
		
' Any runtime error in this function lands here. EnumerateDirectory is not assigned on this path,
' so it returns False.
valueReturn:
		RetVal = False
		Exit Function
	End Function
	
	
	''' <summary>
	''' Unknown IDs fall back to "Contacts-" plus the ID. For example, "ContactReport10" gives
	''' "Contacts-ContactReport10".
	''' </summary>
	Private Function GetReportTitle(ByRef strReportID As String) As String
		
		Select Case strReportID
			Case "ContactReport1"
				GetReportTitle = "Contacts-General"
			Case "ContactReport2"
				GetReportTitle = "Contacts-Address"
			Case "ContactReport3"
				GetReportTitle = "Contacts-Telephones"
			Case "ContactReport4"
				GetReportTitle = "Contacts-Organization"
			Case "ContactReport5"
				GetReportTitle = "Contacts-Member Of"
			Case "ContactReport6"
				GetReportTitle = "Contacts-Object"
			Case "ContactReport7"
				GetReportTitle = "Contacts-Security"
			Case "ContactReport8"
				GetReportTitle = "Contacts-Auditing"
			Case "ContactReport9"
				GetReportTitle = "Contacts-Deleted Objects"
				'*** Security Reports
			Case "BRSecurityReport1", "BRSecurityReport2", "BRSecurityReport3", "BRSecurityReport4"
				GetReportTitle = "Contact-Security Reports"
				'*** Auditing Reports
			Case "BRAuditingReport1", "BRAuditingReport2", "BRAuditingReport3", "BRAuditingReport4"
				GetReportTitle = "Contact-Auditing Reports"
			Case Else
				GetReportTitle = "Contacts-" & strReportID
				
		End Select
	End Function
	
End Class
End Namespace
