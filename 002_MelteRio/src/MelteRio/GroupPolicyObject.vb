' Collects the data behind a set of Group Policy Object reports and writes it into report
' databases, with a progress dialog controller driving the work. A caller first sets the
' connection properties (target host, host name, domain, user, password, application path). It
' then calls CollectData or CollectPermissionsReportData, which store the report parameters in
' fields, build the connect-as account and show the dialog with this object as its data collector.
' PrepareReport makes sure the directory enumeration table holds the rows the report needs,
' dispatches by report ID or permissions report type to a collector routine, and records the
' collection status. All steps share the private fields, so one of the Collect methods must run
' before PrepareReport.
Namespace MelteRio
<System.Runtime.InteropServices.ProgId("GroupPolicyObject_NET.GroupPolicyObject")>
Partial Public Class GroupPolicyObject
#Region "Private constants"
  'Internal class name
  Private Const _gpoProgId As String = "GroupPolicyObject"

  'Class to enumerate
  Private Const _gpoDisplayName As String = "Group Policy Object"

  Private Const _gpoTypeName As String = "GroupPolicyObject"

  Private Const _gpmcMissingMessage As String = "Group Policy Object creation failed." & _
    "Group Policy Object reports require GPMC to be installed in the local computer where EVRENO is running."

  'Report IDs
  Private Const GeneralReportId As String = "GroupPolicyObjectReport1"
  Private Const LinksReportId As String = "GroupPolicyObjectReport2"
  Private Const SecurityFilteringReportId As String = "GroupPolicyObjectReport3"
  Private Const SecurityReportId As String = "GroupPolicyObjectReport4"
  Private Const AuditingReportId As String = "GroupPolicyObjectReport5"
  ''' <summary>
  ''' The deleted-objects report needs no enumeration step; PrepareReport treats it as ready and its
  ''' collector gets only the report database name.
  ''' </summary>
  Private Const DeletedObjectsReportId As String = "GroupPolicyObjectReport6"
  Private Const SomLinksReportId As String = "GroupPolicyObjectReport7"
  Private Const CommentReportId As String = "GroupPolicyObjectReport8"
#End Region

#Region "Private variables"
  '===============================================================================
  '= Specific variables to enumeration
  '===============================================================================
  'Variables for selection
  Private _adoConnection As Object
  ''' <summary>
  ''' Only EnumerateDirectory changes this flag, and only while it handles the "Site" class: True
  ''' when that class produced rows, False when it did not.
  ''' </summary>
  Private _enumerationPending As Boolean
  Private _appPath As String
  Private _connectAsUser As String
  Private _domainName As String
  Private _dnsDomainName As String
  Private _password As String
  Private _hostName As String
  Private ErrorLogPath As String
  Private _className As String
  Private _enumeratedClassNames As Object
  Private _reportId As String
  Private _adEnumerationDbName As String
  Private _reportDbName As String
  Private _parentWindowHandle As Integer
  Private _connectAsAccount As String
  ''' <summary>
  ''' Both flags are reset to False at the start of each collection. PrepareReport reads them to
  ''' choose the status letter it records.
  ''' </summary>
  Private _cancelled As Boolean
  Private _collectionFailed As Boolean
  ''' <summary>
  ''' Filled by the GPM domain bind in PrepareReport and cleared to Nothing at the end of every
  ''' PrepareReport call.
  ''' </summary>
  Private GpoProvider As Object
  ''' <summary>
  ''' Read only when _objectType is 4: 1 runs the security collector and 2 runs the auditing
  ''' collector.
  ''' </summary>
  Private _permissionsReportType As Short
  Private _scanOption As Short
  Private _containerDNList As Object
  Private _includeChildContainers As Object
  Private _containerEnumLevel As Object
  ''' <summary>
  ''' Holds the report database name after CollectData and the error-status database argument after
  ''' CollectPermissionsReportData. It is the first argument of every SetErrorInfo, status and
  ''' header call.
  ''' </summary>
  Private ErrorContext As String
  Private WithEvents objProcessingDlg As ActiveDirectory.ReportProgressController
  Private _objectType As Short
  Private _tableName As String
  ''' <summary>
  ''' The server used for the DNS lookup, the GPM bind and most enumeration rows. _hostName is used
  ''' instead for network sessions and for the "Site" class.
  ''' </summary>
  Private _targetHost As String
#End Region

#Region "Public variables"
  Public WriteOnly Property TargetHostName() As String
    Set(ByVal value As String)
      _targetHost = value
    End Set
  End Property
  ''' <summary>
  ''' Lets a caller supply its own progress controller. CollectData reuses it, while
  ''' CollectPermissionsReportData always replaces it with a new one.
  ''' </summary>
  Public WriteOnly Property ProcessingDialogObject() As Object
    Set(ByVal Value As Object)
      objProcessingDlg = Value
    End Set
  End Property
  Public Property AppPath() As String
    Get
      AppPath = _appPath
    End Get
    Set(ByVal Value As String)
      _appPath = Value
      ' Also copied into the shared ActiveDirectory constant so the helper library resolves paths
      ' from the same folder.
      ActiveDirectory.AdsConstants.gstrAppPath = Value
    End Set
  End Property
  Public WriteOnly Property ErrorLogFile() As String
    Set(ByVal Value As String)
      ErrorLogPath = Value
    End Set
  End Property
  Public WriteOnly Property HostName() As String
    Set(ByVal Value As String)
      _hostName = Value
    End Set
  End Property
  ''' <summary>
  ''' Passed untrimmed to the directory and GPM calls with _connectAsAccount, and trimmed to
  ''' EstablishSession.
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
  Public WriteOnly Property ConnectAsUser() As String
    Set(ByVal Value As String)
      ' The user name is kept in _connectAsUser and becomes the user part of the connect-as
      ' account.
      _connectAsUser = Value
    End Set
  End Property
#End Region

#Region "Data Collection"
  ''' <summary>
  ''' Copies the report request into fields, builds the connect-as account and opens the progress
  ''' dialog with this object as the data collector. Only the first class name becomes _className;
  ''' the whole array is kept for EnumerateDirectory.
  ''' </summary>
  Public Sub CollectData( _
  ByRef strReportID As String, _
  ByRef iReportType As Short, _
  ByRef varClassName As Object, _
  ByRef strADEnumerationDBName As String, _
  ByRef strReportDBName As String, _
  ByRef strReportTableName As String, _
  ByRef lngWndHandle As Integer, _
  ByVal blnRefreshData As Boolean, _
  ByVal IsScheduleMode As Boolean _
)
    Dim varPdcReport As Object

    On Error Resume Next
    _enumeratedClassNames = varClassName
    _className = varClassName(0)
    _reportId = strReportID
    _adEnumerationDbName = strADEnumerationDBName
    _reportDbName = strReportDBName
    _parentWindowHandle = lngWndHandle
    _cancelled = False
    _collectionFailed = False
    ErrorContext = _reportDbName
    _objectType = iReportType
    _tableName = strReportTableName
    ' Example: user "auditor" with domain "CORP" gives "CORP\auditor", and user "OTHER\auditor" is
    ' kept as given. A blank user or domain leaves _connectAsAccount unchanged.
    If (Len(Trim(_connectAsUser)) <> 0 And Len(Trim(_domainName)) <> 0) Then
      If (Not _connectAsUser.Contains("\")) Then
        _connectAsAccount = _domainName & "\" & _connectAsUser
      Else
        _connectAsAccount = _connectAsUser
      End If
    End If
    ' Reuses a controller and progress dialog already assigned through ProcessingDialogObject, and
    ' creates either one only when it is missing.
    If objProcessingDlg Is Nothing Then
      objProcessingDlg = New ActiveDirectory.ReportProgressController
    End If
    If objProcessingDlg.ProgressDialog Is Nothing Then
      Dim dlg As New ActiveDirectory.ProgressDialog
      objProcessingDlg.ProgressDialog = dlg
    End If
    objProcessingDlg.DataCollectorObject = Me
    objProcessingDlg.ShowCancelButton(True)
    ' The cancel button is shown but starts disabled. PrepareReport also disables it before it
    ' starts collecting.
    objProcessingDlg.CancelButtonEnabled = False
    objProcessingDlg.ShowDialog(IsScheduleMode)
Exit_CollectData:
    varPdcReport = Nothing
    Exit Sub
Err_CollectData:
    MsgBox(Err.Description, vbOKOnly, "DataCOM CollecData - Error")
    Resume Exit_CollectData
  End Sub
  ''' <summary>
  ''' Does the same as CollectData for permissions reports, and also stores the scan option,
  ''' permissions report type and container selection. It always builds a fresh controller and
  ''' dialog.
  ''' </summary>
  Public Sub CollectPermissionsReportData( _
    ByVal strReportID As String, _
    ByVal iReportType As Short, _
    ByVal iPermissionsReportType As Short, _
    ByRef varClassName As Object, _
    ByVal strADEnumerationDBName As String, _
    ByVal strReportDBName As String, _
    ByVal strReportTableName As String, _
    ByVal strReportErrorStatusInfoDbName As Object, _
    ByVal iScanOption As Short, _
    ByVal varContainerDNList As Object, _
    ByVal varIncludeChildContainers As Object, _
    ByVal varContainerEnumLevel As Object, _
    ByVal lngWndHandle As Integer, _
    ByVal blnRefreshData As Boolean, _
    ByVal IsScheduleMode As Boolean _
  )

    On Error Resume Next
    _enumeratedClassNames = varClassName
    _className = varClassName(0)
    _reportId = strReportID
    _adEnumerationDbName = strADEnumerationDBName
    _reportDbName = strReportDBName
    _parentWindowHandle = lngWndHandle
    _cancelled = False
    _collectionFailed = False
    ErrorContext = strReportErrorStatusInfoDbName
    _scanOption = iScanOption
    _objectType = iReportType
    _permissionsReportType = iPermissionsReportType
    _tableName = strReportTableName
    If (Len(Trim(_connectAsUser)) <> 0 And Len(Trim(_domainName)) <> 0) Then
      If (Not _connectAsUser.Contains("\")) Then
        _connectAsAccount = _domainName & "\" & _connectAsUser
      Else
        _connectAsAccount = _connectAsUser
      End If
    End If
    _containerDNList = varContainerDNList
    _includeChildContainers = varIncludeChildContainers
    _containerEnumLevel = varContainerEnumLevel
    objProcessingDlg = New ActiveDirectory.ReportProgressController
    Dim dlg As New ActiveDirectory.ProgressDialog
    objProcessingDlg.ProgressDialog = dlg
    objProcessingDlg.DataCollectorObject = Me
    objProcessingDlg.ShowCancelButton(True)
    objProcessingDlg.CancelButtonEnabled = False
    objProcessingDlg.ShowDialog(IsScheduleMode)
Exit_CollectData:
    Exit Sub
Err_CollectData:
    MsgBox(Err.Description, vbOKOnly, "DataCOM CollecData - Error")
    Resume Exit_CollectData
  End Sub
  ''' <summary>
  ''' Runs the collection in three phases: make sure the enumeration data exists, run the collector
  ''' chosen by report, then close the dialog and record the status. Failures in the first phase
  ''' skip the collector, but the status is still written.
  ''' </summary>
  Public Sub PrepareReport()
    Dim blnSuccess As Boolean
    Dim objGpoSearchCriteria As Object = Nothing
    Dim objGroupPolicyObjects As Object = Nothing
    Dim strCollectionStatus As String
    Dim blnSessionEstablished As Boolean = False
    Dim iTotalRecs As Integer
    Dim strReportName As String = Nothing
    Dim varErrorInfo As Object = Nothing
    objProcessingDlg.EnableCancelButton(False)
    objProcessingDlg.SetReportDescription("Preparing to collect report...")
    strReportName = GetReportName(_reportId)
    ' Object type 4 is the permissions path. It only runs EnumerateDirectory and then switches on
    ' _permissionsReportType instead of the report ID.
    If (_objectType <> 4) Then
      ' Security and auditing reports rely on the generic directory enumeration rather than the
      ' GPM bind; the deleted-objects report skips both.
      If ((_reportId = SecurityReportId) Or (_reportId = AuditingReportId) Or (_reportId = DeletedObjectsReportId)) Then
        If (_reportId <> DeletedObjectsReportId) Then
          blnSuccess = EnumerateDirectory()
        Else
          blnSuccess = True
        End If
      Else
        objProcessingDlg.SetReportItemDescription("Connecting to domain...")
        ' This resolves the DNS domain name into _dnsDomainName for the GPM bind; _domainName stays
        ' the configured name used for sessions and status.
        blnSuccess = (ActiveDirectory.AdHelper.GetDnsDomainName(_targetHost, _connectAsAccount, _password, _dnsDomainName, varErrorInfo))
        If (blnSuccess) Then
          ' Binds through the DNS name resolved just before. If the bind fails, the error is
          ' recorded under "Bind to domain" and no collector runs.
          blnSuccess = (ActiveDirectory.AdHelper.GetGpmDomainObject(_dnsDomainName, _targetHost, 0, _gpoDisplayName, GpoProvider, varErrorInfo))
          If (blnSuccess) Then
            If (_reportId <> SomLinksReportId) Then
              ' Counts cached rows for this target host and first class name. The GPO list is
              ' fetched and stored only when the count is 0, so an earlier enumeration is reused.
              iTotalRecs = ActiveDirectory.AdHelper.GetRecordCount("tblADEnum", _adEnumerationDbName, "[HostName] = " & _
                   ActiveDirectory.AdHelper.Quotes(_targetHost) & " AND [ClassName] = " & ActiveDirectory.AdHelper.Quotes(_className))
              If (iTotalRecs = 0) Then
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                objProcessingDlg.SetReportItemDescription("Enumerating directory structure. Please wait...")
                If (ActiveDirectory.AdHelper.PrepareSearchCriteria(_reportId, objGpoSearchCriteria, varErrorInfo, _
                Nothing, Nothing, Nothing)) Then
                  ' Any error info returned is recorded even when the enumeration itself succeeds,
                  ' because varErrorInfo is checked separately from blnSuccess.
                  blnSuccess = (EnumerateGroupPolicyObjects(_dnsDomainName, _targetHost, _className, GpoProvider, objGpoSearchCriteria, objGroupPolicyObjects, varErrorInfo, _
                   ActiveDirectory.AdsConstants.GpoSearchObjectType.SearchObjectTypeGPOs))
                  If (Not IsNothing(varErrorInfo)) Then
                    ActiveDirectory.AdHelper.SetErrorInfo(ErrorContext, _hostName, _targetHost, _reportId, "GPO list", varErrorInfo(0), _
                     varErrorInfo(1), _gpoProgId, GetReportName(_reportId))
                  End If
                  If (blnSuccess) Then
                    StoreGpoListInDatabase(_targetHost, _className, _adEnumerationDbName, objGroupPolicyObjects)
                    objGroupPolicyObjects = Nothing
                  End If
                ElseIf (Not IsNothing(varErrorInfo)) Then
                  ' When the search criteria cannot be prepared, the error is only logged.
                  ' blnSuccess keeps the True from the bind, so the collector still runs on
                  ' whatever rows exist.
                  ActiveDirectory.AdHelper.WriteToLog(varErrorInfo(0), varErrorInfo(1), _gpoProgId, "PrepareReport")
                  varErrorInfo = Nothing
                End If
              End If
            ElseIf (_reportId = SomLinksReportId) Then
              ' The SOM links report goes through EnumerateDirectory, which skips the
              ' "GroupPolicyObject" class for this report ID.
              blnSuccess = EnumerateDirectory()
            End If
          Else
            ActiveDirectory.AdHelper.SetErrorInfo(ErrorContext, _hostName, _targetHost, _reportId, "Bind to domain: " & _
            _dnsDomainName, varErrorInfo(0), varErrorInfo(1), _gpoProgId, GetReportName(_reportId))
          End If
        Else
          ActiveDirectory.AdHelper.SetErrorInfo(ErrorContext, _hostName, _targetHost, _reportId, "Domain DNS name", varErrorInfo(0), varErrorInfo(1), _
          _gpoProgId, GetReportName(_reportId))
        End If
      End If
    ElseIf (_objectType = 4) Then
      blnSuccess = (EnumerateDirectory())
    End If
    If (blnSuccess) Then
      System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
      If (_objectType <> 4) Then
        Select Case _reportId
          Case GeneralReportId
            GetGPOGeneralProperties(_adEnumerationDbName, _reportDbName, _connectAsAccount)
          Case LinksReportId
            GetGpoLinks(_adEnumerationDbName, _reportDbName, _connectAsAccount)
          Case SomLinksReportId
            CollectGpoLinks(_adEnumerationDbName, _reportDbName, _connectAsAccount)
          Case SecurityFilteringReportId
            ' The same session pattern is used for every security-type collector. A network
            ' session to _hostName is opened with the qualified user, the collector runs whether
            ' or not it opened, and the session is removed only if it was established. An empty
            ' user name is not Nothing, so a session is still attempted with it.
            If (Not IsNothing(_connectAsUser)) Then
              blnSessionEstablished = (ActiveDirectory.AdHelper.EstablishSession(_hostName, Trim(DirectoryUtilities.QualifiedUserName(_domainName, _connectAsUser)), _
              Trim(_password)))
            End If
            CollectSecurityFiltering(_adEnumerationDbName, _reportDbName, _connectAsAccount)
            If (Not IsNothing(_connectAsUser)) Then
              If (blnSessionEstablished) Then
                Call ActiveDirectory.AdHelper.RemoveSession(_hostName)
              End If
            End If
          Case SecurityReportId
            If (Not IsNothing(_connectAsUser)) Then
              blnSessionEstablished = (ActiveDirectory.AdHelper.EstablishSession(_hostName, Trim(DirectoryUtilities.QualifiedUserName(_domainName, _connectAsUser)), _
              Trim(_password)))
            End If
            GetGpoSecurity(_adEnumerationDbName, _reportDbName, _connectAsAccount)
            If (Not IsNothing(_connectAsUser)) Then
              If (blnSessionEstablished) Then
                Call ActiveDirectory.AdHelper.RemoveSession(_hostName)
              End If
            End If
          Case AuditingReportId
            If (Not IsNothing(_connectAsUser)) Then
              blnSessionEstablished = (ActiveDirectory.AdHelper.EstablishSession(_hostName, Trim(DirectoryUtilities.QualifiedUserName(_domainName, _connectAsUser)), _
              Trim(_password)))
            End If
            GetGpoAuditing(_adEnumerationDbName, _reportDbName, _connectAsAccount)
            If (Not IsNothing(_connectAsUser)) Then
              If (blnSessionEstablished) Then
                Call ActiveDirectory.AdHelper.RemoveSession(_hostName)
              End If
            End If
          Case CommentReportId
            GetGpoComment(_adEnumerationDbName, _reportDbName, _connectAsAccount)
          Case DeletedObjectsReportId
            GetGpoDeletedObjects(_reportDbName, _connectAsAccount)
        End Select
      Else
        ' Values other than 1 and 2 run no collector, but the status and header below are still
        ' written.
        Select Case _permissionsReportType
          Case 1
            If (Not IsNothing(_connectAsUser)) Then
              blnSessionEstablished = (ActiveDirectory.AdHelper.EstablishSession(_hostName, Trim(DirectoryUtilities.QualifiedUserName(_domainName, _connectAsUser)), _
              Trim(_password)))
            End If
            GetGpoSecurity(_adEnumerationDbName, _reportDbName, _connectAsAccount)
            If (Not IsNothing(_connectAsUser)) Then
              If (blnSessionEstablished) Then
                Call ActiveDirectory.AdHelper.RemoveSession(_hostName)
              End If
            End If
          Case 2
            If (Not IsNothing(_connectAsUser)) Then
              blnSessionEstablished = (ActiveDirectory.AdHelper.EstablishSession(_hostName, Trim(DirectoryUtilities.QualifiedUserName(_domainName, _connectAsUser)), _
              Trim(_password)))
            End If
            GetGpoAuditing(_adEnumerationDbName, _reportDbName, _connectAsAccount)
            If (Not IsNothing(_connectAsUser)) Then
              If (blnSessionEstablished) Then
                Call ActiveDirectory.AdHelper.RemoveSession(_hostName)
              End If
            End If
        End Select
      End If
    End If
    ' Releases the COM references and the provider so the next PrepareReport call binds again.
    objGpoSearchCriteria = Nothing
    If Not IsNothing(varErrorInfo) Then varErrorInfo = Nothing
    objGroupPolicyObjects = Nothing
    GpoProvider = Nothing
    ' The dialog is closed before the status is written, so status writing shows no progress.
    objProcessingDlg.CloseDialog()
    If (Not _cancelled) Then
      _collectionFailed = True
    End If
    strCollectionStatus = "D"
    If (Not _collectionFailed) Then
      strCollectionStatus = "C"
    End If
    ' Recorded under the configured _domainName, not the resolved DNS name.
    ActiveDirectory.AdHelper.SetReportCollectionStatus(_domainName, _targetHost, _reportId, strReportName, _
    ErrorContext, strCollectionStatus)
    ' Permissions reports also save header info keyed by the same ErrorContext.
    If (_objectType = 4) Then
      ActiveDirectory.AdHelper.SavePermissionsReportHeaderInfo(ErrorContext, _domainName, _targetHost, _reportId, _
      _reportDbName)
    End If
    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
  End Sub
#End Region

#Region "Internal functions"
  ''' <summary>
  ''' Makes sure tblADEnum holds rows with Enumerator ID 1 for each class name in
  ''' _enumeratedClassNames. For a class with no rows it runs the enumeration component and counts
  ''' again. It returns False if any class still has no rows, and True when the class array is
  ''' Nothing.
  ''' </summary>
  Private Function EnumerateDirectory() As Boolean
    On Error GoTo Err_HandlingError
    Dim blnHandlingSDs As Boolean = True
    Dim blnHandlingError As Boolean
    Dim serverName As String = Nothing
    Dim i As Short
    ' The handle of the dialog's hidden text box is passed to EnumObjects as its window handle.
    Dim hWndOld As Integer = objProcessingDlg.GetHiddenTextBoxHWND
    Dim iADEnumRec As Integer
    Dim objADInfo As Object
    If Not IsNothing(_enumeratedClassNames) Then
      For i = 0 To UBound(_enumeratedClassNames)
        ' blnHandlingError first means "process this class" and is then reused as "this class is
        ' Site". Example: classes ("GroupPolicyObject", "Site") with the SOM links report skip the
        ' first entry and enumerate "Site" against _hostName.
        If (Not (_enumeratedClassNames(i) = "GroupPolicyObject" And (_reportId = SomLinksReportId))) Then
          blnHandlingError = True
        Else
          blnHandlingError = False
        End If
        If (blnHandlingError) Then
          ' The class name is compared case-insensitively. Only "Site" uses the local host name;
          ' every other class uses _targetHost.
          If LCase(_enumeratedClassNames(i)) <> LCase("Site") Then
            serverName = _targetHost
            blnHandlingError = False
          Else
            serverName = _hostName
            blnHandlingError = True
          End If
          iADEnumRec = ActiveDirectory.AdHelper.GetRecordCount("tblADEnum", _adEnumerationDbName, "[HostName] = " & ActiveDirectory.AdHelper.Quotes(serverName) & _
          " AND [ClassName] = " & ActiveDirectory.AdHelper.Quotes(_enumeratedClassNames(i)) & " AND [Enumerator ID] = " & 1)
          If (iADEnumRec = 0) Then
            objProcessingDlg.SetReportItemDescription("Enumerating directory structure. Please wait...")
            ' A new enumeration component is created for each class that has no rows and is
            ' released right after EnumObjects.
            objADInfo = CreateObject("EVRENO60Support.ADInfo")
            objADInfo.ErrorLogFileName = ErrorLogPath
            Call objADInfo.EnumObjects( _
              serverName, _
              _connectAsAccount, _
              _password, _
              _adEnumerationDbName, _
              _reportId, _
              _enumeratedClassNames(i), _
              "LDAP://" & serverName & "/RootDSE", _
              hWndOld _
            )
            objADInfo = Nothing
          End If
          ' Counts again only when enumeration ran, because EnumObjects writes its rows to the
          ' database rather than returning them.
          If (iADEnumRec = 0) Then
            iADEnumRec = ActiveDirectory.AdHelper.GetRecordCount("tblADEnum", _adEnumerationDbName, "[HostName] = " & ActiveDirectory.AdHelper.Quotes(serverName) & " AND [ClassName] = " & ActiveDirectory.AdHelper.Quotes(_enumeratedClassNames(i)) & _
            " AND [Enumerator ID] = " & 1)
            If (iADEnumRec = 0) Then
              blnHandlingSDs = False
              If (blnHandlingError) Then
                _enumerationPending = False
              End If
            ElseIf (blnHandlingError) Then
              _enumerationPending = True
            End If
          End If
        End If
      Next i
    End If
    ' Clears the item text set during enumeration before returning.
    objProcessingDlg.SetReportItemDescription(String.Empty)
    EnumerateDirectory = blnHandlingSDs
    objADInfo = Nothing
    Exit Function
' Any runtime error in the loop jumps here, and the function returns False.
Err_HandlingError:
    blnHandlingSDs = False
  End Function
#End Region

End Class
End Namespace
