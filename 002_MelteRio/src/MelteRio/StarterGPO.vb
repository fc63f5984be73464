' Collects Active Directory starter GPO data through the Group Policy Management (GPMGMTLib) COM
' objects and writes it to report tables. Callers set the connection properties and then call
' CollectData, which stores the run parameters, builds the qualified user name and shows a
' progress controller wired to this object. PrepareReport needs that controller. It resolves the
' DNS domain name, binds the starter GPO container, stores the GPO list in tblADEnum when no rows
' exist for this host and class, and runs the collector chosen by the report ID. Each collector
' reads the list back and appends rows until the list ends or the cancel event sets m_blnCancel.
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports ActiveDirectory
Imports GPMGMTLib

Namespace MelteRio
    ''' <summary>
    ''' Contains the properties and methods needed for reporting active directory starter GPOs
    ''' </summary>
    <ProgId("StarterGPO_NET.StarterGPO")> _
    Public Class StarterGPO
        ''' <summary>
        ''' PrepareReport passes this as the source tag to SetErrorInfo and WriteToLog. The
        ''' collectors and the helper routines pass CLASS_TEXT_STRING instead, which holds the same
        ''' text.
        ''' </summary>
        Private Const TEXT_ID_STRING As String = "StarterGPO"
        ''' <summary>
        ''' Passed to GetGpmDomainObject when PrepareReport binds the starter GPO container into
        ''' m_objGPMStarterGPO.
        ''' </summary>
        Private Const TEXT_32896_STRING As String = "Starter GPO"
        ''' <summary>
        ''' Source tag for SetErrorInfo and WriteToLog calls made by the collectors,
        ''' EnumerateStarterGPOs and StoreGpoListInDatabase.
        ''' </summary>
        Private Const CLASS_TEXT_STRING As String = "StarterGPO"

        '/// Constants for Error Messages
        Private Const CM_32897_STRING As String = "Starter GPO creation failed." & _
                                                  "Starter GPO reports require GPMC to be installed in the local computer where EVRENO is running."

        '/// Constants for Available Reports
        Private Const STR_DC_AR_STARTER_GPO_REPORT1_ID As String = "StarterGPOReport1"
        ''' <summary>
        ''' The three report IDs do two jobs. In PrepareReport they choose which collector fills the
        ''' report table, and in GetReportTextID they choose the report title. Any other ID gets a
        ''' generic title and no collector runs for it.
        ''' </summary>
        Private Const STR_DC_AR_STARTER_GPO_REPORT2_ID As String = "StarterGPOReport2"
        Private Const STR_DC_AR_STARTER_GPO_REPORT3_ID As String = "StarterGPOReport3"

        ''' <summary>
        ''' Kept alongside DirectoryConstants.gstrAppPath, which the AppPath setter updates at the
        ''' same moment.
        ''' </summary>
        Private m_strAppPath As String
        ''' <summary>
        ''' Raw user name from ConnectAsUser. CollectData combines it with m_strDomainName into
        ''' m_strConnectAsFullUserName, and that combined value is what the domain lookups receive.
        ''' </summary>
        Private m_strConnectAsUser As String
        Private m_strDomainName As String
        ''' <summary>
        ''' Filled through GetDnsDomainName in PrepareReport and then passed as the first argument
        ''' to GetGpmDomainObject. The general-properties collector passes it to the lookup again
        ''' for each GPO.
        ''' </summary>
        Private m_strDnsDomainName As String
        Private m_strConnectAsPassword As String
        ''' <summary>
        ''' Written into the HostName column of every report row and passed to SetErrorInfo. The
        ''' tblADEnum rows and the lookups are keyed by m_strTargetHostName instead.
        ''' </summary>
        Private m_strHostName As String
        Private m_strLogFile As String
        ''' <summary>
        ''' Class name from CollectData. Together with the target host, it keys the tblADEnum rows
        ''' that StoreGpoListInDatabase writes and that the collectors read back.
        ''' </summary>
        Private m_strClassName As String
        ''' <summary>
        ''' Chooses the collector and the report title, and is also stamped into error info and the
        ''' collection status record.
        ''' </summary>
        Private m_strReportID As String
        ''' <summary>
        ''' Database that holds tblADEnum, the intermediate list of starter GPOs that sits between
        ''' enumeration and the collectors.
        ''' </summary>
        Private m_strADEnumerationDBName As String
        ''' <summary>
        ''' Database that holds m_strReportTableName, where the report rows are appended.
        ''' CollectData also copies this name into m_strObjectName.
        ''' </summary>
        Private m_strReportDBName As String
        Private m_strDate As String
        Private m_lngWndHandle As Integer
        ''' <summary>
        ''' Stays Nothing unless both the user and the domain are non-blank after trimming. Every
        ''' domain lookup and every collector call receives this value.
        ''' </summary>
        Private m_strConnectAsFullUserName As String

        ''' <summary>
        ''' Set only by OnReportCollectionCanceled and cleared at the start of CollectData. Each
        ''' collector loop tests it before reading the next tblADEnum row, and PrepareReport reads
        ''' it to decide whether the run completed.
        ''' </summary>
        Private m_blnCancel As Boolean
        ''' <summary>
        ''' Becomes True only when PrepareReport reaches its end without a cancel. It selects the
        ''' status letter passed to SetReportCollectionStatus.
        ''' </summary>
        Private m_blnComplete As Boolean
        ''' <summary>
        ''' Starter GPO container that GetGpmDomainObject binds in PrepareReport.
        ''' EnumerateStarterGPOs searches it and the collectors rebind each GPO through it.
        ''' PrepareReport sets it to Nothing at its end, so every run binds afresh.
        ''' </summary>
        Private m_objGPMStarterGPO As Object
        Private m_iType As Short
        Private m_iCategory As Short

        Private m_objGPMDomain As Object
        Private m_objGPMConstants As Object
        Private m_objGPMSearchCriteria As Object
        ''' <summary>
        ''' Copy of the report database name. It is used as the object name in error info, in the
        ''' collection status and in the permissions header call.
        ''' </summary>
        Private m_strObjectName As String

        ''' <summary>
        ''' A new controller is created in each CollectData call, and WithEvents routes its cancel
        ''' event to OnReportCollectionCanceled. PrepareReport and the collectors call into it
        ''' without a Nothing check, so CollectData must run before them.
        ''' </summary>
        Private WithEvents objProcessingDlg As ReportProgressController

        ''' <summary>
        ''' Report type from CollectData. When the value is 4, PrepareReport skips the collectors
        ''' and saves permissions header info after recording the status.
        ''' </summary>
        Private m_iReportType As Short
        ''' <summary>
        ''' Table in the report database that the collectors append to. Which columns are written
        ''' depends on the report ID.
        ''' </summary>
        Private m_strReportTableName As String

        ''' <summary>
        ''' Host used for the DNS lookup and the GPM binding. It is also the HostName key of the
        ''' tblADEnum rows.
        ''' </summary>
        Private m_strTargetHostName As String

        Private m_strAppInstallFolderPath As String

        ''' <summary>
        ''' Target Host Name property of DataCom object
        ''' </summary>
        Public WriteOnly Property TargetHostName() As String

            Set(ByVal Value As String)

                m_strTargetHostName = Value

            End Set

        End Property

        Public Property AppInstallFolderPath() As String

            Get

                Return m_strAppInstallFolderPath

            End Get

            Set(ByVal Value As String)

                m_strAppInstallFolderPath = Value

            End Set

        End Property

        ''' <summary>
        ''' Application Path Property of DataCom object
        ''' </summary>
        Public Property AppPath() As String

            Get

                Return m_strAppPath

            End Get

            Set(ByVal Value As String)

                m_strAppPath = Value
                ' Also updates the shared DirectoryConstants.gstrAppPath, so setting AppPath on
                ' this object changes that value for every other user of DirectoryConstants.
                DirectoryConstants.gstrAppPath = Value

            End Set

        End Property

        ''' <summary>
        ''' Set Error Log File Path property of DataCom object
        ''' </summary>
        Public WriteOnly Property ErrorLogFile() As String

            Set(ByVal Value As String)

                m_strLogFile = Value

            End Set

        End Property

        ''' <summary>
        ''' Set Host Name property of DataCom object
        ''' </summary>
        Public WriteOnly Property HostName() As String

            Set(ByVal Value As String)

                m_strHostName = Value

            End Set

        End Property

        ''' <summary>
        ''' Set Connect As Password property of DataCom object
        ''' </summary>
        Public WriteOnly Property ConnectAsPassword() As String
            Set(ByVal Value As String)

                ' Passed together with the full user name to each GetDnsDomainName call.
                m_strConnectAsPassword = Value

            End Set

        End Property

        ''' <summary>
        ''' Set Domain Name property of DataCom object
        ''' </summary>
        Public WriteOnly Property DomainName() As String

            Set(ByVal Value As String)

                ' Qualifies ConnectAsUser and fills the DomainName column of every report row. It
                ' also appears in the progress description and goes to SetReportCollectionStatus.
                ' In the general-properties report it becomes the Domain value when the DNS lookup
                ' fails.
                m_strDomainName = Value

            End Set

        End Property

        ''' <summary>
        ''' Set Connect As User property of DataCom object
        ''' </summary>
        Public WriteOnly Property ConnectAsUser() As String

            Set(ByVal Value As String)

                ' May be a bare name or one already qualified with a backslash, and CollectData
                ' handles both. It must be set before CollectData, because the full name is built
                ' there and not rebuilt later.
                m_strConnectAsUser = Value

            End Set

        End Property

        ''' <summary>
        ''' Enumerate starter GPOs
        ''' </summary>
        Public Sub CollectData( _
                    ByRef strReportID As String, _
                    ByRef iReportType As Short, _
                    ByRef strClassName As String, _
                    ByRef strADEnumerationDBName As String, _
                    ByRef strReportDBName As String, _
                    ByRef strReportTableName As String, _
                    ByRef lngWndHandle As Integer, _
                    ByVal blnRefreshData As Boolean, _
                    ByVal IsScheduleMode As Boolean)

            ' Stores the run parameters in fields and resets the cancel and completion flags, so
            ' an instance can be reused for another run. It then builds the full user name and
            ' creates and shows the progress controller with this object attached. The ByRef
            ' parameters are only read. Under Resume Next, a failing statement is skipped and the
            ' next one runs.
            On Error Resume Next

            Dim objDQ As Object

            ' PrepareReport and the collectors read these fields later; they take no run
            ' parameters of their own.
            m_strClassName = strClassName
            m_strReportID = strReportID
            m_strADEnumerationDBName = strADEnumerationDBName
            m_strReportDBName = strReportDBName
            m_lngWndHandle = lngWndHandle
            m_blnCancel = False
            m_blnComplete = False
            ' m_strObjectName takes the report database name, not a directory object name. It
            ' becomes the object name in error and status records.
            m_strObjectName = m_strReportDBName
            m_iReportType = iReportType
            m_strReportTableName = strReportTableName

            '-If the application receives a NULL in the response
            'to the user name and full name then it
            'defaults to "(unknown)". When it encounters this string
            'it returns a GPMC error claiming the domain in question
            'can not be found or is currently unavailable.
            'This problem is resolved by not passing the user name
            'or full name in the NULL case.

            m_strConnectAsFullUserName = Nothing

            If (Len(Trim$(m_strConnectAsUser)) <> 0) And _
            (Len(Trim$(m_strDomainName)) <> 0) Then

                ' A user name that already contains a backslash is taken as qualified. For
                ' example, "auditor" with domain "CORP" becomes "CORP\auditor", while
                ' "CORP\auditor" is kept as is. If the user or the domain is blank,
                ' m_strConnectAsFullUserName stays Nothing for this run.
                If m_strConnectAsUser.Contains("\") = False Then

                    m_strConnectAsFullUserName = String.Concat(m_strDomainName, "\", m_strConnectAsUser)

                Else

                    m_strConnectAsFullUserName = m_strConnectAsUser

                End If

            End If

            ' Assigning a new controller to the WithEvents field detaches the handler from any
            ' previous controller and attaches OnReportCollectionCanceled to this one.
            objProcessingDlg = New ReportProgressController
            Dim objProgressDialog As ProgressDialog = New ProgressDialog

            ' Attach the query class to the dialog class
            ' This allows the query class to fill in the dialog description
            objProcessingDlg.ProgressDialog = objProgressDialog

            ' Attach this class to the dialog class
            objProcessingDlg.DataCollectorObject = Me

            ' Allow cancel
            objProcessingDlg.ShowCancelButton(True)

            ' First disable cancel while we are getting info;
            ' it is re-enabled later
            objProcessingDlg.CancelButtonEnabled = False

            ' ShowDialog receives the schedule-mode flag. The cancel button is shown but disabled
            ' above, and each collector re-enables it with EnableCancelButton(True) just before
            ' its per-GPO loop starts.
            objProcessingDlg.ShowDialog(IsScheduleMode)

ErrorResumeHere:

            objDQ = Nothing

            Exit Sub

ErrorHandler:

            '-Show the error
            MsgBox(Err.Description, , _
                   "DataCOM CollecData - Error")
            ' Ignore errors and exit

            Resume ErrorResumeHere

        End Sub

        ''' <summary>
        ''' Runs the collection from the fields that CollectData stored. It resolves the DNS domain
        ''' name, binds the starter GPO container, fills tblADEnum when it has no rows for this host
        ''' and class, and runs the collector that matches the report ID. It then closes the dialog
        ''' and records a status. Each failing step records error info under its own label ("Domain
        ''' DNS name", "Bind to domain: &lt;name&gt;", "Starter GPO list") and the steps after it
        ''' are skipped.
        ''' </summary>
        Public Sub PrepareReport()

            Dim blnSuccess As Boolean
            Dim iReportCount As Integer
            Dim objSearchCriteria As Object
            Dim colStarterGpos As Object
            Dim strReportTitle As String
            ' Starts as Nothing and is filled by whichever helper fails. The error branches read
            ' element (0) as the error number and element (1) as the message, the same shape that
            ' EnumerateStarterGPOs builds.
            Dim varErrorInfo As Object = Nothing

            '-Disable the cancel button
            objProcessingDlg.EnableCancelButton(False)

            '-Set the report description
            objProcessingDlg.SetReportDescription("Preparing to collect report...")

            ' Fetched once here and reused later for the SetReportCollectionStatus call.
            strReportTitle = GetReportTextID(m_strReportID)

            '-Prepare to collect report
            objProcessingDlg.SetReportItemDescription("Connecting to domain...")

            ' The DNS name goes into m_strDnsDomainName, which GetGpmDomainObject then receives.
            ' If the lookup fails, blnSuccess stays False, the error is recorded under "Domain DNS
            ' name", and no collector runs.
            blnSuccess = DirectoryUtilities.GetDnsDomainName(m_strTargetHostName, _
                                                             m_strConnectAsFullUserName, _
                                                             m_strConnectAsPassword, _
                                                             m_strDnsDomainName, _
                                                             varErrorInfo)

            If blnSuccess = True Then

                ' On success the starter GPO container is returned in m_objGPMStarterGPO.
                ' EnumerateStarterGPOs and all three collectors depend on it.
                blnSuccess = DirectoryUtilities.GetGpmDomainObject(m_strDnsDomainName, _
                                                                   m_strTargetHostName, _
                                                                   0, _
                                                                   TEXT_32896_STRING, _
                                                                   m_objGPMStarterGPO, _
                                                                   varErrorInfo)

                If blnSuccess = True Then

                    ' The count of tblADEnum rows for this target host and class decides whether
                    ' the list must be built. A nonzero count skips enumeration entirely and
                    ' leaves blnSuccess True from the bind. The collector then reads the rows
                    ' already stored, for example rows left by an earlier run with the same host
                    ' and class.
                    iReportCount = DirectoryUtilities.GetRecordCount("tblADEnum", _
                                                                     m_strADEnumerationDBName, _
                                                                     "[HostName] = " & _
                                                                     DirectoryUtilities.Quotes(m_strTargetHostName) & _
                                                                     " AND [ClassName] = " & _
                                                                     DirectoryUtilities.Quotes(m_strClassName))

                    If iReportCount = 0 Then

                        System.Windows.Forms.Cursor.Current = Cursors.Default

                        objProcessingDlg.SetReportItemDescription("Enumerating directory structure. " & _
                                                    "Please wait...")

                        '- Passes the search criteria to the manager layer
                        If DirectoryUtilities.PrepareSearchCriteria(m_strReportID, _
                                                                    objSearchCriteria, _
                                                                    varErrorInfo, Nothing, Nothing, Nothing) = True Then

                            ' Receives the criteria that PrepareSearchCriteria built. A False
                            ' result skips storing the list and leaves blnSuccess False, so the
                            ' collector step below is skipped as well.
                            blnSuccess = EnumerateStarterGPOs(m_objGPMStarterGPO, _
                                                              objSearchCriteria, _
                                                              colStarterGpos, _
                                                              varErrorInfo)

                            ' varErrorInfo is set only when enumeration or search-criteria
                            ' preparation reported an error. It is recorded against the "Starter
                            ' GPO list" step.
                            If Not IsNothing(varErrorInfo) = True Then

                                DirectoryUtilities.SetErrorInfo(m_strObjectName, _
                                             m_strHostName, _
                                             m_strTargetHostName, _
                                             m_strReportID, _
                                             "Starter GPO list", _
                                             varErrorInfo(0), _
                                             varErrorInfo(1), _
                                             TEXT_ID_STRING, _
                                             GetReportTextID(m_strReportID))

                            End If

                            If blnSuccess = True Then

                                ' The stored rows carry this host, this class and Enumerator Id 2,
                                ' which is exactly the filter each collector uses. The list
                                ' written here is therefore what the collector reads next.
                                StoreGpoListInDatabase(m_strTargetHostName, _
                                                        m_strClassName, _
                                                        m_strADEnumerationDBName, _
                                                        colStarterGpos)

                                colStarterGpos = Nothing

                            End If

                        Else

                            ' PrepareSearchCriteria failed. The error is recorded as report error
                            ' info and logged, and blnSuccess is set to False, so the report step
                            ' below does not run against the unfilled tblADEnum.
                            blnSuccess = False

                            If Not IsNothing(varErrorInfo) = True Then

                                DirectoryUtilities.SetErrorInfo(m_strObjectName, _
                                             m_strHostName, _
                                             m_strTargetHostName, _
                                             m_strReportID, _
                                             "Starter GPO list", _
                                             varErrorInfo(0), _
                                             varErrorInfo(1), _
                                             TEXT_ID_STRING, _
                                             GetReportTextID(m_strReportID))

                                DirectoryUtilities.WriteToLog(varErrorInfo(0), varErrorInfo(1), _
                                            TEXT_ID_STRING, "PrepareReport")
                                varErrorInfo = Nothing '-Clear the error

                            End If

                        End If

                    End If

                Else

                    '- Error reporting
                    DirectoryUtilities.SetErrorInfo(m_strObjectName, _
                                    m_strHostName, _
                                    m_strTargetHostName, _
                                    m_strReportID, _
                                    "Bind to domain: " & m_strDnsDomainName, _
                                    varErrorInfo(0), _
                                    varErrorInfo(1), _
                                    TEXT_ID_STRING, _
                                    GetReportTextID(m_strReportID))

                End If

            Else

                ' Reached when the DNS lookup fails. blnSuccess is False, so no collector runs,
                ' but the dialog still closes and a status is still recorded below.
                DirectoryUtilities.SetErrorInfo(m_strObjectName, _
                                      m_strHostName, _
                                      m_strTargetHostName, _
                                      m_strReportID, _
                                      "Domain DNS name", _
                                      varErrorInfo(0), _
                                      varErrorInfo(1), _
                                      TEXT_ID_STRING, _
                                      GetReportTextID(m_strReportID))

            End If


            ' Only a run in which every earlier step succeeded arrives here with True, and that
            ' includes the case where tblADEnum already held rows.
            If blnSuccess = True Then

                System.Windows.Forms.Cursor.Current = Cursors.Default

                ' Report type 4 skips all three collectors. For that type the permissions header
                ' is saved after the status instead.
                If m_iReportType <> 4 Then

                    ' Each collector appends rows to m_strReportTableName. An unknown ID falls
                    ' into Case Else, so no rows are written, but the status is still recorded.
                    Select Case m_strReportID
                        Case STR_DC_AR_STARTER_GPO_REPORT1_ID
                            GetStarterGPOGeneralProperties(m_strADEnumerationDBName, _
                                                           m_strReportDBName, _
                                                           m_strConnectAsFullUserName)
                        Case STR_DC_AR_STARTER_GPO_REPORT2_ID
                            GetStarterGPOComment(m_strADEnumerationDBName, _
                                                 m_strReportDBName, _
                                                 m_strConnectAsFullUserName)
                        Case STR_DC_AR_STARTER_GPO_REPORT3_ID
                            GetStarterGPODelegation(m_strADEnumerationDBName, _
                                                    m_strReportDBName, _
                                                    m_strConnectAsFullUserName)
                        Case Else
                    End Select
                End If

            End If

            '-Cleanup
CleanUpCode:

            objSearchCriteria = Nothing

            If Not IsNothing(varErrorInfo) = True Then
                varErrorInfo = Nothing
            End If

            colStarterGpos = Nothing

            ' Releasing the container here means a later PrepareReport call has to bind again
            ' through GetGpmDomainObject.
            m_objGPMStarterGPO = Nothing

            ' The dialog closes whatever the outcome, and before the status is worked out.
            objProcessingDlg.CloseDialog()

            '-if m_blnCancel is not true then
            '- this collection has completed without user cancel
            If m_blnCancel <> True Then

                '-Flag PrepareReport as complete
                m_blnComplete = True

            End If


            '-Record the report collection status
            Dim strStatus As String

            ' Failures do not count as incomplete. A run whose DNS lookup failed but was not
            ' cancelled records "D". A cancel during a collector loop leaves m_blnComplete False
            ' and records "C".
            strStatus = "D"

            If m_blnComplete = False Then
                strStatus = "C"
            End If

            ' Recorded with m_strDomainName rather than the DNS name, and with the title fetched
            ' at the start of the method.
            DirectoryUtilities.SetReportCollectionStatus(m_strDomainName, _
                                                    m_strTargetHostName, _
                                                    m_strReportID, _
                                                    strReportTitle, _
                                                    m_strObjectName, _
                                                    strStatus)

            ' Report permission right
            If m_iReportType = 4 Then

                ' Runs only for report type 4, after the status record. The report database name
                ' is passed both as the object name and as the target database.
                DirectoryUtilities.SavePermissionsReportHeaderInfo(m_strObjectName, m_strDomainName, m_strTargetHostName, m_strReportID, m_strReportDBName)

            End If

            ' The default cursor is restored on return.
            System.Windows.Forms.Cursor.Current = Cursors.Default
        End Sub

        '/// Get the corresponding report title for each report ID.
        '/// Default: Starter GPOs - report ID
        Private Function GetReportTextID(ByRef strReportID As String) As String

            ' Maps the three known IDs to fixed titles; every other ID gets a generic title. For
            ' example, "StarterGPOReport9" yields "Starter GPOs-StarterGPOReport9".
            Select Case strReportID
                Case STR_DC_AR_STARTER_GPO_REPORT1_ID
                    GetReportTextID = "StarterGPO-General"
                Case STR_DC_AR_STARTER_GPO_REPORT2_ID
                    GetReportTextID = "StarterGPO-Comment"
                Case STR_DC_AR_STARTER_GPO_REPORT3_ID
                    GetReportTextID = "StarterGPO-Delegation"
                Case Else
                    GetReportTextID = "Starter GPOs" & "-" & strReportID
            End Select

        End Function

        ''' <summary>
        ''' Writes one report row for each starter GPO listed in tblADEnum for this host and class.
        ''' The row holds display name, ID, domain, type, creation and modification times, version,
        ''' author and product.
        ''' </summary>
        Private Sub GetStarterGPOGeneralProperties(ByRef strADEnumerationDBName As String, ByRef strReportDBName As String, ByRef strReportTargetDomain As String)

            ' Under Resume Next, a failing property read leaves its target at the value set just
            ' before. That is why each variable is reset to empty, or to the 1601 marker date,
            ' right before it is read.
            On Error Resume Next

            Dim dtCreatedDateTime As Date
            Dim dtModifiedDateTime As Date
            Dim lErrNumber As Integer
            Dim objEnumConnection As Object = Nothing
            Dim objGPMConnectADO As Object
            Dim objOUStarterGPO As Object
            Dim objEnumRecordset As Object = Nothing
            objGPMConnectADO = Nothing
            Dim objGPMAdoRecordSet As Object = Nothing
            Dim strAuthor As String
            Dim strErrDescription As String
            Dim strDomainName As String
            Dim strUniqueId As String
            Dim strDisplayName As String
            Dim strProduct As String
            Dim strSql As String
            Dim strGpoType As String
            Dim strVersion As String
            Dim varErrorInfo As Object = Nothing

            ' The description combines the report title with m_strDomainName.
            objProcessingDlg.SetReportDescription("Collecting '" & _
                                                      GetReportTextID(m_strReportID) & "' report for '" & _
                                                      m_strDomainName & _
                                                      "'")

            '- Enable Cancel Button
            objProcessingDlg.EnableCancelButton(True)

            '-Initialize Disconnected recordset
            '--Connect to database
            If DirectoryUtilities.OpenConnection(objGPMConnectADO, strReportDBName) = True Then
                '-- Open disconnected ado recordset
                strSql = "SELECT * FROM " & m_strReportTableName & " WHERE 1=2"

                ' The condition 1=2 is never true, so this recordset opens with the report table's
                ' columns but no rows. It serves only as the target for AddNew and Update.
                If DirectoryUtilities.OpenRecordSet(objGPMAdoRecordSet, _
                      strSql, _
                      objGPMConnectADO, _
                      DirectoryConstants.CursorType.adOpenForwardOnly, _
                      DirectoryConstants.LockType.adLockOptimistic, _
                      DirectoryConstants.CursorLocation.adUseServer) = True Then

                    '--Connect to Database
                    If DirectoryUtilities.OpenConnection(objEnumConnection, _
                                        strADEnumerationDBName) = True Then

                        '--Open ado recordset
                        If DirectoryUtilities.OpenRecordSet(objEnumRecordset, _
                                         "SELECT * FROM " & _
                                         "[tblADEnum]" & " " & _
                                         "WHERE [HostName] = " & DirectoryUtilities.Quotes(m_strTargetHostName) & " " & _
                                         "And [ClassName] = " & DirectoryUtilities.Quotes(m_strClassName) & " " & _
                                         "AND [Enumerator ID] = " & 2, objEnumConnection, _
                                         DirectoryConstants.CursorType.adOpenForwardOnly, _
                                         DirectoryConstants.LockType.adLockReadOnly, _
                                         DirectoryConstants.CursorLocation.adUseServer) Then

                            '-Add a report for each eligible container

                            Do While Not m_blnCancel And Not objEnumRecordset.EOF

                                'To check the pending windows messages and process them
                                If DirectoryConstants.GetInputState Then Application.DoEvents()

                                'Get UniqueId
                                strUniqueId = objEnumRecordset("DistinguishedName").Value

                                '-Enumerate the GPO properties
                                Err.Clear()

                                ' The DistinguishedName column holds the GPO ID that
                                ' StoreGpoListInDatabase wrote, and that ID is the key
                                ' GetStarterGPO takes. Err is cleared just before, so Err.Number
                                ' below reflects this bind alone.
                                objOUStarterGPO = m_objGPMStarterGPO.GetStarterGPO(strUniqueId)

                                ' A bind error records "Bind to GPO: <ID>" with a mapped message
                                ' and moves on to the next row. A bind that succeeds but returns
                                ' Nothing writes nothing and records nothing.
                                If Err.Number = 0 Then

                                    If objOUStarterGPO Is Nothing = False Then

                                        '-Set new object into table
                                        strDisplayName = String.Empty

                                        strDisplayName = objOUStarterGPO.DisplayName

                                        '-Update the processing dialog
                                        objProcessingDlg.SetReportItemDescription("Processing: " & strDisplayName)

                                        '-Get domain name
                                        strDomainName = String.Empty

                                        ' The lookup runs once per GPO with the same target host
                                        ' and credentials. When it fails, that row's Domain falls
                                        ' back to m_strDomainName.
                                        If DirectoryUtilities.GetDnsDomainName(m_strTargetHostName, _
                                                           m_strConnectAsFullUserName, _
                                                           m_strConnectAsPassword, _
                                                           m_strDnsDomainName, varErrorInfo) = True Then

                                            strDomainName = m_strDnsDomainName
                                        Else

                                            strDomainName = m_strDomainName

                                        End If

                                        strGpoType = String.Empty

                                        ' Any Type value other than StarterGPOTypeCustom is
                                        ' reported as "System".
                                        If objOUStarterGPO.Type = DirectoryConstants.StarterGpoType.StarterGPOTypeCustom Then

                                            strGpoType = "Custom"

                                        Else

                                            strGpoType = "System"

                                        End If

                                        ' The 1601 date is set as a marker before each read. If
                                        ' reading CreationTime raises, Resume Next skips the
                                        ' assignment, the marker remains, and the Created column
                                        ' is not assigned for that row.
                                        dtCreatedDateTime = #1/1/1601#

                                        dtCreatedDateTime = objOUStarterGPO.CreationTime

                                        dtModifiedDateTime = #1/1/1601#

                                        dtModifiedDateTime = objOUStarterGPO.ModifiedTime
                                        strVersion = String.Empty
                                        ' For example, UserVersion 3 and ComputerVersion 5 give
                                        ' "User: 3, Computer: 5".
                                        strVersion = "User: " & objOUStarterGPO.UserVersion & ", " & _
                                        "Computer: " & objOUStarterGPO.ComputerVersion

                                        strAuthor = String.Empty
                                        strAuthor = objOUStarterGPO.Author

                                        strProduct = String.Empty
                                        strProduct = objOUStarterGPO.Product

                                        ' Clearing Err here means the check after Update sees only
                                        ' errors from AddNew, the field assignments and Update for
                                        ' this row.
                                        Err.Clear()
                                        '-Write the processing data to the table

                                        objGPMAdoRecordSet.AddNew()

                                        ' DomainName and HostName come from the configured fields,
                                        ' not from the GPO object.
                                        objGPMAdoRecordSet("DomainName") = m_strDomainName

                                        objGPMAdoRecordSet("HostName") = m_strHostName

                                        objGPMAdoRecordSet("Object Name") = strDisplayName

                                        objGPMAdoRecordSet("Unique ID") = strUniqueId

                                        objGPMAdoRecordSet("Domain") = strDomainName

                                        objGPMAdoRecordSet("Starter GPO type") = strGpoType

                                        ' Created is assigned only when the read replaced the
                                        ' marker; the same test guards Modified below.
                                        If dtCreatedDateTime <> #1/1/1601# Then

                                            objGPMAdoRecordSet("Created") = dtCreatedDateTime

                                        End If

                                        If dtModifiedDateTime <> #1/1/1601# Then

                                            objGPMAdoRecordSet("Modified") = dtModifiedDateTime
                                        End If

                                        objGPMAdoRecordSet("Version") = strVersion
                                        objGPMAdoRecordSet("Author") = strAuthor
                                        objGPMAdoRecordSet("Product") = strProduct

                                        objGPMAdoRecordSet.Update()

                                        ' A write failure is logged under the report title, the
                                        ' pending row is discarded with CancelUpdate, and the loop
                                        ' moves on to the next GPO.
                                        If Err.Number Then
                                            'Must add message to Error Log
                                            DirectoryUtilities.WriteToLog(Err.Number, Err.Description, CLASS_TEXT_STRING, GetReportTextID(m_strReportID))

                                            objGPMAdoRecordSet.CancelUpdate()

                                        End If
                                    End If

                                Else

                                    lErrNumber = Err.Number
                                    ' GetErrorMessage turns the raw error number into the message
                                    ' stored with the error info. The number itself is also
                                    ' stored.
                                    strErrDescription = DirectoryUtilities.GetErrorMessage(lErrNumber, "Starter GPO")
                                    DirectoryUtilities.SetErrorInfo(m_strObjectName, m_strHostName, _
                                                                 m_strTargetHostName, _
                                                                 m_strReportID, _
                                                                 "Bind to GPO: " & strUniqueId, lErrNumber, strErrDescription, CLASS_TEXT_STRING, GetReportTextID(m_strReportID))
                                    If IsNothing(varErrorInfo) = False Then
                                        varErrorInfo = Nothing
                                    End If

                                End If

                                ' Releasing the GPO and advancing the list happen in every branch,
                                ' so one failing row does not stop the loop. A cancel takes effect
                                ' at the next loop test.
                                objOUStarterGPO = Nothing
                                objEnumRecordset.MoveNext()

                            Loop

                        End If

                    End If

                End If

            End If


            ' Cleanup and exit routine
CleanUp:
            '----Close ado recordset and the disconnected recordset

            DirectoryUtilities.CloseRecordset(objGPMAdoRecordSet, True)

            ' Reached by falling through, both after the loop and after any failed open, so every
            ' path passes through these closes.
            DirectoryUtilities.CloseRecordset(objEnumRecordset, True)

            '----Now Close database connection for ado recordset

            DirectoryUtilities.CloseConnection(objGPMConnectADO)

            DirectoryUtilities.CloseConnection(objEnumConnection)

            objOUStarterGPO = Nothing
            If IsNothing(varErrorInfo) = False Then
                varErrorInfo = Nothing
            End If

            Exit Sub

ErrorHandler:
            DirectoryUtilities.WriteToLog(Err.Number, Err.Description, CLASS_TEXT_STRING, "GetStarterGPOGeneralProperties")

            Resume CleanUp

        End Sub


        ''' <summary>
        ''' Walks the same tblADEnum list as the general-properties collector, but each row holds
        ''' only the display name, the ID and the GPO's Description, which is written to the Comment
        ''' column.
        ''' </summary>
        Private Sub GetStarterGPOComment(ByRef strADEnumerationDBName As String, ByRef strReportDBName As String, ByRef strReportTargetDomain As String)

            On Error Resume Next

            Dim lErrNumber As Integer
            Dim objEnumConnection As Object = Nothing
            Dim objGPMConnectADO As Object
            Dim objOUStarterGPO As Object
            Dim objEnumRecordset As Object = Nothing
            objGPMConnectADO = Nothing
            Dim objGPMAdoRecordSet As Object = Nothing
            Dim strComments As String
            Dim strErrDescription As String
            Dim strUniqueId As String
            Dim strDisplayName As String
            Dim strSql As String
            Dim varParam3 As Object = Nothing

            objProcessingDlg.SetReportDescription("Collecting '" & _
                                                      GetReportTextID(m_strReportID) & "' report for '" & _
                                                      m_strDomainName & _
                                                      "'")

            objProcessingDlg.EnableCancelButton(True)

            '-Initialize Disconnected recordset
            '--Connect to database
            If DirectoryUtilities.OpenConnection(objGPMConnectADO, _
                           strReportDBName) = True Then
                '-- Open disconnected ado recordset
                strSql = "SELECT * FROM " & m_strReportTableName & " WHERE 1=2"

                ' Again 1=2: an empty recordset with the report table's columns, used only for
                ' appending.
                If DirectoryUtilities.OpenRecordSet(objGPMAdoRecordSet, _
                                  strSql, objGPMConnectADO, _
                                  DirectoryConstants.CursorType.adOpenForwardOnly, _
                                  DirectoryConstants.LockType.adLockOptimistic, _
                                  DirectoryConstants.CursorLocation.adUseServer) = True Then

                    '--Connect to Database
                    If DirectoryUtilities.OpenConnection(objEnumConnection, _
                                       strADEnumerationDBName) = True Then

                        '--Open ado recordset
                        If DirectoryUtilities.OpenRecordSet(objEnumRecordset, _
                                         "SELECT * FROM " & _
                                         "[tblADEnum]" & " " & _
                                         "WHERE [HostName] = " & DirectoryUtilities.Quotes(m_strTargetHostName) & " " & _
                                         "And [ClassName] = " & DirectoryUtilities.Quotes(m_strClassName) & " " & _
                                         "AND [Enumerator ID] = " & 2, objEnumConnection, _
                                         DirectoryConstants.CursorType.adOpenForwardOnly, _
                                         DirectoryConstants.LockType.adLockReadOnly, _
                                         DirectoryConstants.CursorLocation.adUseServer) Then

                            '-Add a report for each eligible container

                            Do While Not m_blnCancel And Not objEnumRecordset.EOF

                                'To validate the queued windows based messages and process them
                                If DirectoryConstants.GetInputState Then Application.DoEvents()

                                'Get UniqueId
                                strUniqueId = objEnumRecordset("DistinguishedName").Value

                                '-Enumerate the GPO properties
                                Err.Clear()

                                ' Binds by the ID stored in DistinguishedName. A bind error is
                                ' recorded and the row skipped; a Nothing result is skipped
                                ' without a record.
                                objOUStarterGPO = m_objGPMStarterGPO.GetStarterGPO(strUniqueId)

                                If Err.Number = 0 Then

                                    If objOUStarterGPO Is Nothing = False Then

                                        '-Set new object into table
                                        strDisplayName = String.Empty

                                        strDisplayName = objOUStarterGPO.DisplayName

                                        '-Update the processing dialog
                                        objProcessingDlg.SetReportItemDescription("Processing: " & strDisplayName)

                                        strComments = String.Empty
                                        ' The text is reset to empty first, so a failed read
                                        ' writes an empty Comment rather than the previous GPO's
                                        ' text.
                                        strComments = objOUStarterGPO.Description

                                        Err.Clear()
                                        '-Write the processing data to the table

                                        objGPMAdoRecordSet.AddNew()

                                        objGPMAdoRecordSet("DomainName") = m_strDomainName

                                        objGPMAdoRecordSet("HostName") = m_strHostName

                                        objGPMAdoRecordSet("Object Name") = strDisplayName

                                        objGPMAdoRecordSet("Unique ID") = strUniqueId

                                        objGPMAdoRecordSet("Comment") = strComments

                                        objGPMAdoRecordSet.Update()

                                        ' On failure the row is logged under the report title and
                                        ' abandoned through CancelUpdate.
                                        If Err.Number Then

                                            DirectoryUtilities.WriteToLog(Err.Number, Err.Description, CLASS_TEXT_STRING, GetReportTextID(m_strReportID))
                                            objGPMAdoRecordSet.CancelUpdate()

                                        End If

                                    End If

                                Else

                                    lErrNumber = Err.Number
                                    strErrDescription = DirectoryUtilities.GetErrorMessage(lErrNumber, "Starter GPO")
                                    DirectoryUtilities.SetErrorInfo(m_strObjectName, m_strHostName, _
                                      m_strTargetHostName, _
                                      m_strReportID, _
                                      "Bind to GPO: " & strUniqueId, lErrNumber, strErrDescription, CLASS_TEXT_STRING, GetReportTextID(m_strReportID))
                                    If IsNothing(varParam3) = False Then
                                        varParam3 = Nothing
                                    End If

                                End If

                                objOUStarterGPO = Nothing
                                ' Advancing in every branch keeps one failed bind from stopping
                                ' the rest of the list.
                                objEnumRecordset.MoveNext()

                            Loop

                        End If

                    End If

                End If

            End If


            ' Cleanup and exit routine
CleanUp:
            '----Close ado recordset and the disconnected recordset
            DirectoryUtilities.CloseRecordset(objGPMAdoRecordSet, True)
            ' Cleanup follows the same order as the general-properties collector.
            DirectoryUtilities.CloseRecordset(objEnumRecordset, True)
            '----Now Close database connection for ado recordset
            DirectoryUtilities.CloseConnection(objGPMConnectADO)
            DirectoryUtilities.CloseConnection(objEnumConnection)

            objOUStarterGPO = Nothing
            If IsNothing(varParam3) = False Then
                varParam3 = Nothing
            End If

            Exit Sub

ErrorHandler:
            DirectoryUtilities.WriteToLog(Err.Number, Err.Description, CLASS_TEXT_STRING, "GetStarterGPOCOmment")

            Resume CleanUp

        End Sub

        ''' <summary>
        ''' Writes one row per access entry in each starter GPO's security info, with trustee name,
        ''' class, SID, allow or deny, permission, inherited flag and apply-to text. A GPO whose
        ''' security info cannot be read gets an error record and no row.
        ''' </summary>
        Private Sub GetStarterGPODelegation(ByRef strADEnumerationDBName As String, ByRef strReportDBName As String, ByRef strReportTargetDomain As String)

            Dim strApplyTo As String
            Dim strInherited As String
            Dim strAccessType As String
            Dim strName As String
            Dim strAceSid As String
            Dim strTrusteeName As String
            Dim strApplication As String

            ' As in the other collectors, failing reads are skipped, so each row variable is reset
            ' before it is read.
            On Error Resume Next

            Dim iTrustee As Short
            Dim lErrNumber As Integer
            Dim iAce As Integer
            Dim objEnumConnection As Object = Nothing
            Dim objGPMConnectADO As Object
            Dim colSecurityDescriptor As Object
            Dim objOUStarterGPO As Object
            Dim objTrustee As Object
            Dim objEnumRecordset As Object = Nothing
            objGPMConnectADO = Nothing
            Dim objGPMAdoRecordSet As Object = Nothing
            Dim objAce As Object
            Dim strErrDescription As String
            Dim strUniqueId As String
            Dim strDisplayName As String
            Dim strSql As String
            Dim varParam3 As Object = Nothing

            objProcessingDlg.SetReportDescription("Collecting '" & _
                                                      GetReportTextID(m_strReportID) & "' report for '" & _
                                                      m_strDomainName & _
                                                      "'")

            objProcessingDlg.EnableCancelButton(True)

            '-Initialize Disconnected recordset
            '--Connect to database

            If DirectoryUtilities.OpenConnection(objGPMConnectADO, _
                               strReportDBName) = True Then
                '-- Open disconnected ado recordset
                strSql = "SELECT * FROM " & m_strReportTableName & " WHERE 1=2"

                ' The 1=2 condition again yields an empty recordset that is only appended to.
                If DirectoryUtilities.OpenRecordSet(objGPMAdoRecordSet, _
                                      strSql, _
                                      objGPMConnectADO, _
                                      DirectoryConstants.CursorType.adOpenForwardOnly, _
                                      DirectoryConstants.LockType.adLockOptimistic, _
                                      DirectoryConstants.CursorLocation.adUseServer) = True Then

                    '--Connect to Database

                    If DirectoryUtilities.OpenConnection(objEnumConnection, _
                                       strADEnumerationDBName) = True Then

                        '--Open ado recordset
                        If DirectoryUtilities.OpenRecordSet(objEnumRecordset, _
                                         "SELECT * FROM " & _
                                         "[tblADEnum]" & " " & _
                                         "WHERE [HostName] = " & DirectoryUtilities.Quotes(m_strTargetHostName) & " " & _
                                         "And [ClassName] = " & DirectoryUtilities.Quotes(m_strClassName) & " " & _
                                         "AND [Enumerator ID] = " & 2, objEnumConnection, _
                                         DirectoryConstants.CursorType.adOpenForwardOnly, _
                                         DirectoryConstants.LockType.adLockReadOnly, DirectoryConstants.CursorLocation.adUseServer) Then

                            '-Add a report for each eligible container
                            Do While Not m_blnCancel And Not objEnumRecordset.EOF

                                'To validate the windows message queued by mouse clicks or cursor activities
                                If DirectoryConstants.GetInputState Then Application.DoEvents()

                                ' Pending input is pumped just above, so a cancel click can run
                                ' OnReportCollectionCanceled before the next loop test.
                                strUniqueId = objEnumRecordset("DistinguishedName").Value

                                '-Enumerate the GPO properties
                                Err.Clear()

                                ' Bound by the ID stored in DistinguishedName. A bind error is
                                ' recorded under "Bind to GPO: <ID>" and the GPO is skipped.
                                objOUStarterGPO = m_objGPMStarterGPO.GetStarterGPO(strUniqueId)

                                If Err.Number = 0 Then

                                    If objOUStarterGPO Is Nothing = False Then

                                        '-Set new object into table
                                        strDisplayName = String.Empty
                                        strDisplayName = objOUStarterGPO.DisplayName

                                        objProcessingDlg.SetReportItemDescription("Processing: " & strDisplayName)

                                        '-Loop through the security entries of the starter GPO
                                        Err.Clear()
                                        ' Err is cleared right before GetSecurityInfo, so the test
                                        ' below reflects only that call. On error the GPO is
                                        ' recorded under "Security info: <ID>" and gets no rows.
                                        colSecurityDescriptor = objOUStarterGPO.GetSecurityInfo()

                                        If Err.Number <> 0 Then

                                            lErrNumber = Err.Number
                                            strErrDescription = DirectoryUtilities.GetErrorMessage(lErrNumber, "Starter GPO")
                                            DirectoryUtilities.SetErrorInfo(m_strObjectName, m_strHostName, _
                                              m_strTargetHostName, _
                                              m_strReportID, _
                                              "Security info: " & strUniqueId, lErrNumber, strErrDescription, CLASS_TEXT_STRING, GetReportTextID(m_strReportID))

                                        ElseIf colSecurityDescriptor.Count <> 0 Then

                                            ' Each entry yields one row. The row variables are
                                            ' reset for every entry, so a failed read does not
                                            ' carry a value over from the previous entry.
                                            For Each objAce In colSecurityDescriptor

                                                objTrustee = objAce.Trustee

                                                iTrustee = 0

                                                strTrusteeName = String.Empty

                                                ' TrusteeType selects the Class text through the
                                                ' chain below, and a value outside 1 to 9 leaves
                                                ' Class empty. For example, type 2 gives "Group".
                                                iTrustee = objTrustee.TrusteeType

                                                'TrusteeType values
                                                '1=User
                                                '2=Group
                                                '3=Domain
                                                '4=Alias
                                                '5=Well Known Group
                                                '6=Deleted Account
                                                '7=Invalid
                                                '8=Unknown
                                                '9=Computer

                                                If iTrustee = 1 Then
                                                    strTrusteeName = "User"
                                                ElseIf iTrustee = 2 Then
                                                    strTrusteeName = "Group"
                                                ElseIf iTrustee = 3 Then
                                                    strTrusteeName = "Domain"
                                                ElseIf iTrustee = 4 Then
                                                    strTrusteeName = "Alias"
                                                ElseIf iTrustee = 5 Then
                                                    strTrusteeName = "Well Known Group"
                                                ElseIf iTrustee = 6 Then
                                                    strTrusteeName = "Deleted Account"
                                                ElseIf iTrustee = 7 Then
                                                    strTrusteeName = "Invalid"
                                                ElseIf iTrustee = 8 Then
                                                    strTrusteeName = "Unknown"
                                                ElseIf iTrustee = 9 Then
                                                    strTrusteeName = "Computer"
                                                End If

                                                strName = String.Empty

                                                ' For type 8 Name is written empty. For any other
                                                ' type it is domain and name joined by a slash:
                                                ' domain "CORP" and name "Admins" give
                                                ' "CORP/Admins".
                                                If iTrustee <> 8 Then
                                                    strName = objTrustee.TrusteeDomain & "/" & _
                                              objTrustee.TrusteeName
                                                Else
                                                    strName = String.Empty
                                                End If

                                                strAceSid = String.Empty
                                                strAceSid = objTrustee.TrusteeSid

                                                'Determine whether the access is allowed or denied

                                                strApplication = String.Empty

                                                ' Denied sets the Type column: True gives "Deny" and
                                                ' anything else gives "Allow".
                                                If objAce.Denied = True Then
                                                    strApplication = "Deny"
                                                Else
                                                    strApplication = "Allow"
                                                End If

                                                'Return access permissions defined by ACE

                                                iAce = 0
                                                strAccessType = String.Empty
                                                iAce = objAce.Permission

                                                ' Only the three starter GPO permission levels are
                                                ' named. Any other permission value leaves the
                                                ' Permission column empty.
                                                If iAce = GPMPermissionType.permStarterGPORead Then
                                                    strAccessType = "Read"
                                                ElseIf iAce = GPMPermissionType.permStarterGPOEdit Then
                                                    strAccessType = "Edit settings"
                                                ElseIf iAce = GPMPermissionType.permStarterGPOFullControl Then
                                                    strAccessType = "Edit settings, delete, modify security"
                                                End If

                                                strInherited = String.Empty

                                                If objAce.Inherited = True Then
                                                    strInherited = "Yes"
                                                Else
                                                    strInherited = "No"
                                                End If

                                                strApplyTo = String.Empty

                                                ' Inheritable chooses between the two Apply To
                                                ' texts.
                                                If objAce.Inheritable = True Then
                                                    strApplyTo = "This objects and all child objects"
                                                Else
                                                    strApplyTo = "This Objects Only"
                                                End If
                                                ' Err is cleared for each entry, so a failed write
                                                ' is logged and cancelled for that entry alone and
                                                ' later entries are still written.
                                                Err.Clear()

                                                objGPMAdoRecordSet.AddNew()
                                                objGPMAdoRecordSet("DomainName") = m_strDomainName

                                                objGPMAdoRecordSet("HostName") = m_strHostName

                                                objGPMAdoRecordSet("Object Name") = strDisplayName

                                                objGPMAdoRecordSet("Unique ID") = strUniqueId

                                                objGPMAdoRecordSet("Name") = strName

                                                objGPMAdoRecordSet("Class") = strTrusteeName

                                                objGPMAdoRecordSet("Sid") = strAceSid

                                                objGPMAdoRecordSet("Type") = strApplication

                                                objGPMAdoRecordSet("Permission") = strAccessType

                                                objGPMAdoRecordSet("Inherited") = strInherited
                                                objGPMAdoRecordSet("Apply To") = strApplyTo

                                                objGPMAdoRecordSet.Update()

                                                If Err.Number Then
                                                    DirectoryUtilities.WriteToLog(Err.Number, Err.Description, CLASS_TEXT_STRING, GetReportTextID(m_strReportID))
                                                    objGPMAdoRecordSet.CancelUpdate()

                                                End If

                                            Next

                                        Else
                                            ' Zero entries: one row is written, and its trustee
                                            ' fields are written empty.
                                            strName = String.Empty
                                            strTrusteeName = String.Empty
                                            strAceSid = String.Empty
                                            strApplication = String.Empty
                                            strAccessType = String.Empty
                                            strInherited = String.Empty
                                            strApplyTo = String.Empty
                                            Err.Clear()
                                            objGPMAdoRecordSet.AddNew()
                                            objGPMAdoRecordSet("DomainName") = m_strDomainName

                                            objGPMAdoRecordSet("HostName") = m_strHostName

                                            objGPMAdoRecordSet("Object Name") = strDisplayName

                                            objGPMAdoRecordSet("Unique ID") = strUniqueId
                                            objGPMAdoRecordSet("Name") = strName

                                            objGPMAdoRecordSet("Class") = strTrusteeName

                                            objGPMAdoRecordSet("Sid") = strAceSid

                                            objGPMAdoRecordSet("Type") = strApplication

                                            objGPMAdoRecordSet("Permission") = strAccessType

                                            objGPMAdoRecordSet("Inherited") = strInherited

                                            objGPMAdoRecordSet("Apply To") = strApplyTo

                                            '-Write the processing data to the table
                                            objGPMAdoRecordSet.Update()

                                            If Err.Number Then
                                                DirectoryUtilities.WriteToLog(Err.Number, Err.Description, CLASS_TEXT_STRING, GetReportTextID(m_strReportID))
                                                objGPMAdoRecordSet.CancelUpdate()
                                            End If
                                        End If

                                    End If

                                Else

                                    ' A bind failure is recorded with the mapped message, and the
                                    ' loop goes on to the next row.
                                    lErrNumber = Err.Number
                                    strErrDescription = DirectoryUtilities.GetErrorMessage(lErrNumber, "Starter GPO")
                                    DirectoryUtilities.SetErrorInfo(m_strObjectName, m_strHostName, _
                                      m_strTargetHostName, _
                                      m_strReportID, _
                                      "Bind to GPO: " & strUniqueId, lErrNumber, strErrDescription, CLASS_TEXT_STRING, GetReportTextID(m_strReportID))
                                    If IsNothing(varParam3) = False Then
                                        varParam3 = Nothing
                                    End If

                                End If

                                objOUStarterGPO = Nothing
                                objEnumRecordset.MoveNext()

                            Loop

                        End If

                    End If

                End If

            End If


            ' Cleanup and exit routine
CleanUp:
            '----Close ado recordset and the disconnected recordset
            DirectoryUtilities.CloseRecordset(objGPMAdoRecordSet, True)
            DirectoryUtilities.CloseRecordset(objEnumRecordset, True)
            '----Now Close database connection for ado recordset
            DirectoryUtilities.CloseConnection(objGPMConnectADO)
            DirectoryUtilities.CloseConnection(objEnumConnection)

            objOUStarterGPO = Nothing

            If IsNothing(varParam3) = False Then
                varParam3 = Nothing
            End If

            Exit Sub

ErrorHandler:
            DirectoryUtilities.WriteToLog(Err.Number, Err.Description, CLASS_TEXT_STRING, "GetStarterGPODelegation")
            Resume CleanUp

        End Sub

        ''' <summary>
        ''' Raised by the progress controller, and it only sets the flag. Each collector loop sees
        ''' the flag before its next row, and PrepareReport then leaves m_blnComplete False, so
        ''' status "C" is recorded. The loop in StoreGpoListInDatabase does not test it.
        ''' </summary>
        Private Sub OnReportCollectionCanceled() Handles objProcessingDlg.onReportCollectionCanceled

            m_blnCancel = True

        End Sub

        '/// Binds to starter GPO objects
        '/// Returns collection of GPM Starter GPO Object to caller
        Private Function EnumerateStarterGPOs(ByRef objGpmStarterGpoCategory As Object, _
                                            ByRef objGpmSearchCriteria As Object, _
                                            ByRef colStarterGpoCollection As Object, _
                                            ByRef varErrorInfo As Object) As Boolean

            ' Any error from SearchStarterGPOs jumps to ErrorHandler, which logs it and builds
            ' varErrorInfo for the caller.
            On Error GoTo ErrorHandler

            ' Cleared first, so after any failure the caller sees Nothing instead of an earlier
            ' collection.
            colStarterGpoCollection = Nothing

            ' Returns True whenever the category object exists, even without search criteria. In
            ' that case the collection stays Nothing and StoreGpoListInDatabase writes nothing. If
            ' the category object is Nothing, the result is the default False and varErrorInfo is
            ' left unset, so the caller records no error.
            If objGpmStarterGpoCategory Is Nothing = False Then

                EnumerateStarterGPOs = True

                If objGpmSearchCriteria Is Nothing = False Then

                    'Calling SearchStarterGPOs instead of GetStarterGPOs.
                    'GetStarterGPOs returns all starter GPOs, irrespective of search criteria.

                    colStarterGpoCollection = objGpmStarterGpoCategory.SearchStarterGPOs(objGpmSearchCriteria)

                    EnumerateStarterGPOs = True

                End If

            End If

' Reached both after success and through the handler's Resume; Resume also clears the pending
' error.
CleanUpCode:

            Exit Function

ErrorHandler:

            Dim lErrNumber As Integer
            Dim strErrDescription As String

            lErrNumber = Err.Number
            strErrDescription = Err.Description

            DirectoryUtilities.WriteToLog(lErrNumber, strErrDescription, CLASS_TEXT_STRING, "EnumerateStarterGPOs")

            strErrDescription = DirectoryUtilities.GetErrorMessage(lErrNumber, "Starter GPO")
            ' The error is returned as a two-element array: (0) is the error number and (1) is the
            ' message from GetErrorMessage. The raw Err.Description goes only to the log.
            ' PrepareReport reads its own varErrorInfo in this same shape.
            varErrorInfo = New Object(1) {}
            varErrorInfo(0) = lErrNumber
            varErrorInfo(1) = strErrDescription        '-Failed - error returned in varErrorInfo

            EnumerateStarterGPOs = False

            Resume CleanUpCode

        End Function

        '+ - Saves the GPO list so we can collect
        '+ object attributes from Enumeration class objects
        Private Sub StoreGpoListInDatabase(ByVal strHostName As String, _
                                           ByVal strClassName As String, _
                                           ByVal strDbName As String, _
                                           ByRef objGpoCollection As Object)

            ' Appends one tblADEnum row per GPO in the collection, keyed by host and class name.
            ' Nothing is written when the collection is Nothing. An error ends the loop and is
            ' logged, and rows already updated stay in the table.
            On Error GoTo ErrorHandler

            Dim objConnection As Object = Nothing
            Dim varGpo As Object
            Dim objRst As Object = Nothing

            If objGpoCollection Is Nothing = False Then

                If DirectoryUtilities.OpenConnection(objConnection, strDbName) = True Then

                    '-Open recordset
                    If DirectoryUtilities.OpenRecordSet(objRst, "SELECT * FROM [tblADEnum] WHERE 1=2", objConnection, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockOptimistic, DirectoryConstants.CursorLocation.adUseServer) = True Then

                        ' For example, two starter GPOs on host "DC1" give two rows with HostName
                        ' "DC1", the class name and Enumerator Id 2, the value the collectors
                        ' filter on.
                        For Each varGpo In objGpoCollection

                            ' Pumping pending input keeps the progress dialog responsive during a
                            ' long list.
                            If DirectoryConstants.GetInputState Then

                                Application.DoEvents()

                            End If

                            objRst.AddNew()

                            objRst("HostName") = strHostName
                            ' The GPO's ID goes into the DistinguishedName column. The collectors
                            ' read it from there and pass it to GetStarterGPO.
                            objRst("DistinguishedName") = varGpo.ID
                            objRst("Name") = varGpo.DisplayName
                            objRst("ClassName") = strClassName
                            ' CShort(2) matches the [Enumerator ID] = 2 condition in each
                            ' collector's query.
                            objRst("Enumerator Id") = CShort(2)

                            objRst.Update()

                        Next

                    End If

                End If

            End If

' Reached after the loop or through Resume from ErrorHandler, so the connection and the recordset
' are closed on both paths.
ErrorResumeHere:
            DirectoryUtilities.CloseConnection(objConnection)
            DirectoryUtilities.CloseRecordset(objRst, True)

            Exit Sub

ErrorHandler:
            ' A single failing GPO ends the whole store after logging, and control resumes at the
            ' closes above.
            DirectoryUtilities.WriteToLog(Err.Number, Err.Description, CLASS_TEXT_STRING, "StoreGpoListInDatabase")
            Resume ErrorResumeHere

        End Sub

    End Class
End Namespace
