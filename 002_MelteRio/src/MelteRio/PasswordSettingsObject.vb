' Collects Active Directory report data for password settings objects. A caller sets the
' connection properties, then calls CollectData or CollectPermissionsReportData; both store the
' request in fields and open a progress dialog through ReportProgressController, with this object
' as its data collector. PrepareReport then reads those fields and makes sure the enumeration
' table holds rows for the host and class, enumerating the directory when it does not. It then
' dispatches to the collector for the requested report. Permission reports (report type 4) take a
' separate branch keyed on the permissions report type and the scan option, and every outcome ends
' with the dialog closed and a collection status recorded.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports ActiveDirectory

Namespace MelteRio
<System.Runtime.InteropServices.ProgId("PasswordSettingsObject_NET.PasswordSettingsObject")>
Partial Public Class PasswordSettingsObject
	Private Const ComponentClassName As String = "PasswordSettingsObject"
	Private Const DisplayName As String = "Password Settings Object"
	
	''' <summary>
	''' Report IDs are matched by exact string in PrepareReport and GetReportTitle, so callers must
	''' pass these values verbatim; the links ID has a different prefix from the other seven.
	''' </summary>
	Private Const GeneralReportId As String = "PasswordSettingsObjectReport1"
	Private Const PasswordSettingsReportId As String = "PasswordSettingsObjectReport2"
	Private Const LockoutReportId As String = "PasswordSettingsObjectReport3"
	Private Const LinksReportId As String = "PasswordSettingsReport4"
	Private Const ObjectReportId As String = "PasswordSettingsObjectReport5"
	Private Const SecurityReportId As String = "PasswordSettingsObjectReport6"
	Private Const AuditingReportId As String = "PasswordSettingsObjectReport7"
	Private Const DeletedObjectsReportId As String = "PasswordSettingsObjectReport8"
	
	Private _applicationPath As String
	Private _connectAsUser As String
	Private _domainName As String
	Private _password As String
	Private _hostName As String
	Private _errorLogFile As String
	Private _className As String
	Private _reportName As String
	Private _adEnumerationDbName As String
	Private _reportDbName As String
	Private _reportColumnName As String
	Private _windowHandle As Integer
	Private _bindUserName As String
	''' <summary>
	''' Both flags are reset by each entry point and read at the end of PrepareReport to choose the
	''' status letter recorded for the report.
	''' </summary>
	Private _stopRequested As Boolean
	Private _collectionFailed As Boolean
	''' <summary>
	''' The permissions report type and the scan option are only consulted when _objectType is 4.
	''' </summary>
	Private _permissionsReportType As Short
	Private _scanOption As Short
	
	''' <summary>
	''' The container list, child-container flags and enumeration level are held untyped; here they
	''' are only tested for Nothing before a container scan.
	''' </summary>
	Private _containerDnList As Object
	Private _includeChildContainers As Object
	Private _containerEnumLevel As Object
	''' <summary>
	''' Passed to SetReportCollectionStatus and SavePermissionsReportHeaderInfo. CollectData sets it
	''' to the report database name, and CollectPermissionsReportData sets it to the separate
	''' error-status database name.
	''' </summary>
	Private _errorSource As String
	''' <summary>
	''' Created anew by each entry point. PrepareReport and both enumeration functions write dialog
	''' text through it, so one of the entry points must have run first.
	''' </summary>
	Private WithEvents objProcessingDlg As ReportProgressController
	Private _objectType As Short
	Private _tableName As String
	Private _quickReportId As String
	Private _isQuickReport As Boolean
	''' <summary>
	''' Used only for the final row count in EnumerateQuickReport, where the rest of the class
	''' filters on _hostName.
	''' </summary>
	Private _targetHostName As String
	Private _appInstallFolder As String
	
	Public WriteOnly Property TargetHostName() As String
		Set(ByVal Value As String)
			
			_targetHostName = Value
			
		End Set
	End Property
	
	
	Public Property IsFromQuickReport() As Boolean
		Get
			Return _isQuickReport
		End Get
		Set(ByVal value As Boolean)
			_isQuickReport = value
		End Set
	End Property
	
	
	Public Property QuickReportID() As String
		Get
			Return _quickReportId
		End Get
		Set(ByVal value As String)
			_quickReportId = value
		End Set
	End Property
	
	Public Property AppInstallFolderPath() As String
		Get
			Return _appInstallFolder
		End Get
		Set(ByVal value As String)
			_appInstallFolder = value
		End Set
	End Property
	
	
	Public Property AppPath() As String
		Get
			
			AppPath = _applicationPath
			
		End Get
		Set(ByVal Value As String)
			
			_applicationPath = Value
			' The setter also writes the shared DirectoryConstants.gstrAppPath, so setting it here
			' changes the value any other reader of that global sees.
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
			
			' Kept as given and later handed to the directory enumeration calls and to
			' EstablishSession.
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
	
	Public Sub CollectData(ByRef strReportID As String, ByRef iReportType As Short, ByRef strClassName As String, ByRef strADEnumerationDBName As String, ByRef strReportDBName As String, ByRef strReportTableName As String, ByRef lngWndHandle As Integer, ByVal blnRefreshData As Boolean, ByVal IsScheduleMode As Boolean)
		'***********************************************************************************
		'Data-collection entry point for all reports for class PasswordSettingsObject
		'***********************************************************************************
		On Error Resume Next
		
		' The arguments are only copied into fields and never written back, even though most are
		' declared ByRef.
		_className = strClassName
		_reportName = strReportID
		_adEnumerationDbName = strADEnumerationDBName
		_reportDbName = strReportDBName
		_windowHandle = lngWndHandle
		_stopRequested = False
		_collectionFailed = False
		' For standard reports the status source is the report database itself.
		_errorSource = _reportDbName
		_objectType = iReportType
		_tableName = strReportTableName


        ' Both names must be non-blank after trimming. For example, domain "CORP" with user
        ' "admin" gives "CORP\admin", while a user given as "OTHER\admin" is kept unchanged
        ' because it already contains a backslash.
        If (Len(Trim(_connectAsUser)) <> 0) And (Len(Trim(_domainName)) <> 0) Then
            If _connectAsUser.Contains("\") = False Then
                _bindUserName = _domainName & "\" & _connectAsUser
            Else
                _bindUserName = _connectAsUser
            End If

        End If

        ' Each entry point builds a new controller and dialog and registers this instance as the
        ' data collector, so the controller works against the fields set just above.
        objProcessingDlg = New ReportProgressController
		
		Dim varProgressDialog As Object
		Dim objProgressDialog As New ProgressDialog
		objProcessingDlg.ProgressDialog = objProgressDialog
		
		objProcessingDlg.DataCollectorObject = Me
		objProcessingDlg.ShowCancelButton(True)
		' The cancel button is shown but starts disabled, and PrepareReport disables it again as
		' its first step.
		objProcessingDlg.CancelButtonEnabled = False
		objProcessingDlg.ShowDialog(IsScheduleMode)
		
Err_Renamed: 
		
		varProgressDialog = Nothing
		Exit Sub
Err_Handler: 
		
		MsgBox(Err.Description, MsgBoxStyle.OkOnly, "DataCOM" & " " & "CollecData" & " - " & "Error")
		Resume Err_Renamed
		
	End Sub
	
	Public Sub CollectPermissionsReportData(ByVal strReportID As String, ByVal iReportType As Short, ByVal iPermissionsReportType As Short, ByRef varClassName As Object, ByVal strADEnumerationDBName As String, ByVal strReportDBName As String, ByVal strReportTableName As String, ByVal strReportErrorStatusInfoDbName As Object, ByVal iScanOption As Short, ByVal varContainerDNList As Object, ByVal varIncludeChildContainers As Object, ByVal varContainerEnumLevel As Object, ByVal lngWndHandle As Integer, ByVal blnRefreshData As Boolean, ByVal IsScheduleMode As Boolean)
		'***********************************************************************************
		'Data-collection entry point for all reports for class PasswordSettingsObject
		'***********************************************************************************
		On Error Resume Next
		
		_className = CStr(varClassName)
		_reportName = strReportID
		_adEnumerationDbName = strADEnumerationDBName
		_reportDbName = strReportDBName
		_windowHandle = lngWndHandle
		_stopRequested = False
		_collectionFailed = False
		
		_errorSource = CStr(strReportErrorStatusInfoDbName)
		
		' Scan option 0 means the whole class, which PrepareReport backs with an enumeration; 1
		' means an explicit container list, for which enumeration is skipped.
		_scanOption = iScanOption
		_objectType = iReportType
		_permissionsReportType = iPermissionsReportType
		_tableName = strReportTableName
		
		' As in CollectData, a user name that already contains a backslash is kept as given.
		If (Len(Trim(_connectAsUser)) <> 0) And (Len(Trim(_domainName)) <> 0) Then
			_bindUserName = DirectoryUtilities.QualifiedUserName(_domainName, _connectAsUser)
		End If
		
		' Stored as passed; PrepareReport only checks that all three are set before a container
		' scan.
		_containerDnList = varContainerDNList
		_includeChildContainers = varIncludeChildContainers
		_containerEnumLevel = varContainerEnumLevel
		
		If (Len(Trim(_connectAsUser)) <> 0) And (Len(Trim(_domainName)) <> 0) Then
			_bindUserName = DirectoryUtilities.QualifiedUserName(_domainName, _connectAsUser)
		End If
		
		' Same dialog setup as in CollectData, so PrepareReport behaves the same whichever entry
		' point ran.
		objProcessingDlg = New ReportProgressController
		
		Dim varProgressDialog As ProgressDialog
		varProgressDialog = New ProgressDialog
		objProcessingDlg.ProgressDialog = varProgressDialog
		
		objProcessingDlg.DataCollectorObject = Me
		objProcessingDlg.ShowCancelButton(True)
		objProcessingDlg.CancelButtonEnabled = False
		objProcessingDlg.ShowDialog(IsScheduleMode)
		
Err_Renamed: 
		
		Exit Sub
		Resume Err_Renamed
		
	End Sub
	
	Public Sub PrepareReport()
		'****************************************************************************************************
		'This function collects and prepares data for the passed-in report
		'****************************************************************************************************
		
		Dim blnEnumerationSuccessful As Boolean
		Dim blnSessionEstablished As Boolean
		Dim strTabCaption As String
		Dim strDataRefreshed As String
		
		On Error GoTo Err_Renamed
		
		' Runs against the fields set by the last entry point call; the error handler label below
		' is also the normal exit path.
		objProcessingDlg.EnableCancelButton(False)
		objProcessingDlg.SetReportDescription("Preparing to collect report...")
		
		' Quick reports enumerate through EnumerateQuickReport, except "QUReport003", which needs
		' no enumeration. Standard reports enumerate unless they are the deleted-objects report,
		' and permission reports (type 4) enumerate only for a whole-class scan.
		If _isQuickReport Then
			If _quickReportId <> "QUReport003" Then
				blnEnumerationSuccessful = EnumerateQuickReport()
			Else
				blnEnumerationSuccessful = True
			End If
			
		Else
			If _objectType <> 4 Then
				If _reportName <> DeletedObjectsReportId Then
					blnEnumerationSuccessful = EnsureDirectoryEnumerated()
				Else
					blnEnumerationSuccessful = True
				End If
			ElseIf _objectType = 4 Then 
				If _scanOption = 0 Then
					blnEnumerationSuccessful = EnsureDirectoryEnumerated()
				Else
					blnEnumerationSuccessful = True
				End If
			End If
		End If
		
		'If data enumeration was successful then collect the report data
		If blnEnumerationSuccessful Then
			
			' The cursor is reset to the default while collecting and switched to the wait cursor
			' when the method ends.
			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
			
			If _objectType <> 4 Then
				' The tab caption is only assigned on this branch; for permission reports or a
				' failed enumeration an unset caption is passed to SetReportCollectionStatus.
				strTabCaption = GetReportTitle(_reportName)
				
				Select Case _reportName
					Case GeneralReportId
						GetPSOGeneral(_adEnumerationDbName, _reportDbName, _bindUserName)
					Case PasswordSettingsReportId
						WritePasswordPolicies(_adEnumerationDbName, _reportDbName, _bindUserName)
					Case LockoutReportId
						GetLockoutPolicy(_adEnumerationDbName, _reportDbName, _bindUserName)
					Case LinksReportId
						CollectLinks(_adEnumerationDbName, _reportDbName, _bindUserName)
					Case ObjectReportId
						CollectObjectReport(_adEnumerationDbName, _reportDbName, _bindUserName)
					Case SecurityReportId
						' When a connect-as user is set, a session to the host is opened with the
						' qualified user name and password before collecting, and removed
						' afterwards only if opening it reported success.
						If Not IsNothing(_connectAsUser) Then
							blnSessionEstablished = DirectoryUtilities.EstablishSession(_hostName, Trim(DirectoryUtilities.QualifiedUserName(_domainName, _connectAsUser)), Trim(_password))
						End If
						CollectSecurityReport(_adEnumerationDbName, _reportDbName, _bindUserName)
						If Not IsNothing(_connectAsUser) Then
							If blnSessionEstablished Then
								DirectoryUtilities.RemoveSession(_hostName)
							End If
						End If
					Case AuditingReportId
						If Not IsNothing(_connectAsUser) Then
							blnSessionEstablished = DirectoryUtilities.EstablishSession(_hostName, Trim(DirectoryUtilities.QualifiedUserName(_domainName, _connectAsUser)), Trim(_password))
						End If
						AuditPasswordSettings(_adEnumerationDbName, _reportDbName, _bindUserName)
						If Not IsNothing(_connectAsUser) Then
							If blnSessionEstablished Then
								DirectoryUtilities.RemoveSession(_hostName)
							End If
						End If
					' The deleted-objects report reads only the report database, which is why no
					' enumeration was required for it above.
					Case DeletedObjectsReportId
						LoadPasswordSettingsInfo(_reportDbName, _bindUserName)
				End Select
			Else
				' Permissions type 1 collects security data and type 2 auditing data; any other
				' value collects nothing but still reaches the status step.
				Select Case _permissionsReportType
					Case 1
						If Not IsNothing(_connectAsUser) Then
							blnSessionEstablished = DirectoryUtilities.EstablishSession(_hostName, Trim(DirectoryUtilities.QualifiedUserName(_domainName, _connectAsUser)), Trim(_password))
						End If
						If _scanOption = 1 Then
							' A container scan needs the container list, the enumeration level and
							' the child flags all set; otherwise the missing input is logged with
							' code -1 and nothing is collected.
							If Not IsNothing(_containerDnList) And Not IsNothing(_containerEnumLevel) And Not IsNothing(_includeChildContainers) Then
								CollectContainerSecurity(_adEnumerationDbName, _reportDbName, _bindUserName)
							Else
								DirectoryUtilities.WriteToLog(-1, "Invalid container list was passed.", ComponentClassName, "PrepareReport")
							End If
						ElseIf _scanOption = 0 Then
							CollectSecurityReport(_adEnumerationDbName, _reportDbName, _bindUserName)
						End If
						If Not IsNothing(_connectAsUser) Then
							If blnSessionEstablished Then
								DirectoryUtilities.RemoveSession(_hostName)
							End If
						End If
					Case 2
						If Not IsNothing(_connectAsUser) Then
							blnSessionEstablished = DirectoryUtilities.EstablishSession(_hostName, Trim(DirectoryUtilities.QualifiedUserName(_domainName, _connectAsUser)), Trim(_password))
						End If
						If _scanOption = 1 Then
							If Not IsNothing(_containerDnList) And Not IsNothing(_containerEnumLevel) And Not IsNothing(_includeChildContainers) Then
								CollectAuditPermissions(_adEnumerationDbName, _reportDbName, _bindUserName)
							Else
								DirectoryUtilities.WriteToLog(-1, "Invalid container list was passed.", ComponentClassName, "PrepareReport")
							End If
						ElseIf _scanOption = 0 Then
							AuditPasswordSettings(_adEnumerationDbName, _reportDbName, _bindUserName)
						End If
						If Not IsNothing(_connectAsUser) Then
							If blnSessionEstablished Then
								DirectoryUtilities.RemoveSession(_hostName)
							End If
						End If
				End Select
			End If
			
		End If
' Reached by falling through after every path and by any error, so the dialog is always closed
' and a status is always recorded, even when enumeration failed.
Err_Renamed: 
		
		' Closing the dialog comes first so it is dismissed even when an error jumped straight
		' here.
		objProcessingDlg.CloseDialog()
		
		' Trace: if _stopRequested is still False here, _collectionFailed becomes True and the
		' status letter is "D". "C" is recorded only when _stopRequested was set True during the
		' run and _collectionFailed stayed False.
		If Not _stopRequested Then
			_collectionFailed = True
		End If
		
		strDataRefreshed = "D"
		If Not _collectionFailed Then
			strDataRefreshed = "C"
		End If
		
		Call DirectoryUtilities.SetReportCollectionStatus(_domainName, _hostName, _reportName, strTabCaption, _errorSource, strDataRefreshed)
		
		' Permission reports also save header information keyed by the error source, domain, host,
		' report and report database.
		If _objectType = 4 Then
			Call DirectoryUtilities.SavePermissionsReportHeaderInfo(_errorSource, _domainName, _hostName, _reportName, _reportDbName)
		End If
		
		System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
		
	End Sub
	
	''' <summary>
	''' Returns True once tblADEnum has at least one row for the current host and class, running a
	''' full directory enumeration only when there are none yet. An error jumps to the handler
	''' before the result is assigned, so the function then returns False.
	''' </summary>
	Private Function EnsureDirectoryEnumerated() As Boolean
		'*************************************************************************************
		'Enumerates data required for given report
		'Returns boolean value
		'True - enumeration successful
		'False - enumeration failed
		'*************************************************************************************
		On Error GoTo Err_Handler
		
		Dim blnRetVal As Boolean
		Dim lngWndHwnd As Integer
		Dim lngRecordCount As Integer
		Dim ScanLDAPObjectClass As Object

        'Initialize function variables
        blnRetVal = True

		' The hidden text box handle is handed to the enumeration object, which is given it as its
		' window handle.
		lngWndHwnd = objProcessingDlg.GetHiddenTextBoxHWND()
		
		objProcessingDlg.SetReportItemDescription("Enumerating directory structure. Please wait...")
		
		' Rows are filtered on host and class; for example, host "dc01" and class
		' "msDS-PasswordSettings" give "[HostName] = ... and [ClassName] = ...", with each value
		' wrapped by Quotes.
		lngRecordCount = DirectoryUtilities.GetRecordCount("tblADEnum", _adEnumerationDbName, "[HostName] = " & DirectoryUtilities.Quotes(_hostName) & " and [ClassName] = " & DirectoryUtilities.Quotes(_className))
		
		If lngRecordCount = 0 Then
			'Enumerate directory structure for given class
            ScanLDAPObjectClass = VB.CreateObject("EVRENO60Support.ADInfo")
			With ScanLDAPObjectClass
				.ErrorLogFileName = _errorLogFile
                Call .EnumObjects(_hostName, _bindUserName, _password, _adEnumerationDbName, _reportName, _className, "LDAP://" & _hostName & "/RootDSE", lngWndHwnd)

            End With
			'Destroy the object
			ScanLDAPObjectClass = Nothing
		End If
		
		'Check whether the enumeration was successfully completed...
		If lngRecordCount = 0 Then
			' A second count confirms that the enumeration actually added rows; existing rows skip
			' both the enumeration and this check.
			lngRecordCount = DirectoryUtilities.GetRecordCount("tblADEnum", _adEnumerationDbName, "[HostName] = " & DirectoryUtilities.Quotes(_hostName) & " and [ClassName] = " & DirectoryUtilities.Quotes(_className))
			If lngRecordCount = 0 Then
				blnRetVal = False
				EnsureDirectoryEnumerated = blnRetVal
				Exit Function
			End If
		End If
		
		objProcessingDlg.SetReportItemDescription(String.Empty)
		
		EnsureDirectoryEnumerated = blnRetVal
		
		ScanLDAPObjectClass = Nothing
		
Exit_Function: 
		
		Exit Function
		
Err_Handler: 
		blnRetVal = False
		Resume Exit_Function
		
	End Function
	
	''' <summary>
	''' Runs a quick-report enumeration, which for custom queries searches each stored filter, then
	''' succeeds only if tblADEnum has rows for the target host and class. Any exception makes it
	''' return False.
	''' </summary>
	Private Function EnumerateQuickReport() As Boolean
		'*************************************************************************************
		'Enumerates data required for given report
		'Returns boolean value
		'True - enumeration successful
		'False - enumeration failed
		'*************************************************************************************
		
		Dim lngRecordCount As Long
        Dim strContainerList() As String
        Dim strLDAPFilterList() As String
		Dim strSearchScope As String
		Dim strLDAPFilter As String
		Dim strDomainDNSNameWithPrefix As String
		Dim strScopeOption As String
		Dim strCustomQueryID As String
		Dim intIndex As Integer
        Dim tmps() As String

        Try
            'Initialize function variables
            strLDAPFilter = ""
            strDomainDNSNameWithPrefix = String.Empty
            strSearchScope = String.Empty
            strScopeOption = String.Empty
            strCustomQueryID = String.Empty

            objProcessingDlg.SetReportItemDescription("Enumerating directory structure. Please wait...")

            ' An ID like "QCustom-17" is split into "QCustom" and query ID "17". The field itself
            ' is overwritten, so a repeated call no longer sees the suffix, and parts after a
            ' second dash are ignored.
            If _quickReportId.Contains("-") Then
                tmps = _quickReportId.Split("-"c)
                _quickReportId = tmps(0)
                strCustomQueryID = tmps(1)
            End If
            'This enumeration is performed based on the custom query definition stored in database - selected by user within the user interface

            If _quickReportId = "QCustom" Then
                ' Loads the stored search scope, the LDAP filter list and the container list for
                ' the custom query, reading from the application install folder.
                Call DirectoryUtilities.GetCustomQueryDetailsFromDB(strCustomQueryID, _reportName, strSearchScope, strLDAPFilterList, strContainerList, _appInstallFolder)
                strLDAPFilter = strSearchScope
                ' With no stored filters nothing is enumerated, and the result rests on rows
                ' already present.
                If strLDAPFilterList Is Nothing = False Then
                    'Enumerate for every container path available
                    For intIndex = 0 To strLDAPFilterList.Length - 1
                        ' Each container entry converted to True selects scope 1
                        ' (SearchScope.OneLevel) for that filter; otherwise scope 2
                        ' (SearchScope.Subtree) is used, and the two lists are paired by index.
                        If strContainerList(intIndex) Then
                            strScopeOption = CStr(1)
                        Else
                            strScopeOption = CStr(2)
                        End If
                        Call DirectoryUtilities.EnumerateDirectoryStructure(strLDAPFilterList(intIndex), _hostName, _domainName, _connectAsUser, _password, _className, strSearchScope, CType(strScopeOption, System.DirectoryServices.SearchScope), _adEnumerationDbName, _quickReportId)
                    Next intIndex
                End If

            End If

            ' The success check filters on _targetHostName, not _hostName, so both must name the
            ' same host for the rows just written to be counted.
            lngRecordCount = DirectoryUtilities.GetRecordCount("tblADEnum", _adEnumerationDbName, "[HostName] = " & DirectoryUtilities.Quotes(_targetHostName) & " and [ClassName] = " & DirectoryUtilities.Quotes(_className))

            If lngRecordCount = 0 Then
                EnumerateQuickReport = False
                Exit Function
            End If

            EnumerateQuickReport = True

        Catch objException As Exception
            ' Any exception during lookup or enumeration is swallowed and reported only as a False
            ' result.
            EnumerateQuickReport = False
        End Try
    End Function
	
	
	''' <summary>
	''' Maps a report ID to the caption shown on its tab. Batch security and auditing IDs share one
	''' caption per group.
	''' </summary>
	Private Function GetReportTitle(ByRef strReportID As String) As String
		'*******************************************************************************************
		'This function returns a report display name for a given report ID to be displayed on tabs
		'*******************************************************************************************
		
		Select Case strReportID
			Case GeneralReportId
				GetReportTitle = "PasswordSettingsObject-General"
			Case LockoutReportId
				GetReportTitle = "PasswordSettingsObject-Lockout Settings"
			Case PasswordSettingsReportId
				GetReportTitle = "PasswordSettingsObject-Password Settings"
			Case LinksReportId
				GetReportTitle = "PasswordSettingsObject-Links"
			Case ObjectReportId
				GetReportTitle = "PasswordSettingsObject-Object"
			Case SecurityReportId
				GetReportTitle = "PasswordSettingsObject-Security"
			Case AuditingReportId
				GetReportTitle = "PasswordSettingsObject-Auditing"
			Case DeletedObjectsReportId
				GetReportTitle = "PasswordSettingsObject-Deleted Objects"
			Case "BRSecurityReport1", "BRSecurityReport2", "BRSecurityReport3", "BRSecurityReport4"
				GetReportTitle = "PasswordSettingsObject-Security Reports"
			Case "BRAuditingReport1", "BRAuditingReport2", "BRAuditingReport3", "BRAuditingReport4"
				GetReportTitle = "PasswordSettingsObject-Auditing Reports"
			Case Else
				' Unknown IDs get a plural prefix, e.g. "X9" gives "Password Settings Objects-X9".
				GetReportTitle = "Password Settings Objects-" & strReportID
		End Select
		
	End Function
End Class
End Namespace
