''' <summary>
''' The product's own Active Directory enumerator, created by the parts through
''' CreateObject("EVRENO60Support.ADInfo"). It reads the directory through System.DirectoryServices
''' and writes what it finds into the program's Jet files through ADODB, where the callers read it
''' back (tblADEnum, tblADGroupEnum, tblDCList, tblDomains, tbl*DeletedObjects and tblError).
''' Window handles given by the callers belong to the progress dialog of the same process: the
''' enumerator writes its progress into them and listens to the dialog's cancel button.
''' </summary>
Namespace EVRENO60Support

    ''' <summary>
    ''' Reads Active Directory through System.DirectoryServices and stores the results as rows of
    ''' Jet database tables, which it opens through late-bound ADODB. Most public operations follow
    ''' the same path. They reset LastEventCode, bind a RootDSE with OpenRootDSE to get the
    ''' provider, server and naming contexts, open an empty recordset on the target table with
    ''' OpenTable, run a DirectorySearcher, add one row per result through PutField, and close the
    ''' table with CloseTable. Failures go to SetErrorInfo, which sets LastEventCode, appends to the
    ''' log file and adds a tblError row. Credentials saved by EstablishSession sit in a shared
    ''' dictionary keyed by host, which GetOSVersion reads until RemoveSession removes the entry.
    ''' </summary>
    <ComVisible(True), ProgId("EVRENO60Support.ADInfo")>
    Public Class ADInfo

        ''' <summary>
        ''' Prefixes the function name in every log line that WriteToLog writes, as
        ''' "&lt;module&gt;-&lt;function&gt;".
        ''' </summary>
        Private Const MODULE_NAME As String = "EVRENO60Support.ADInfo"
        ''' <summary>
        ''' Stored in the "Enumerator ID" field of each row that EnumerateClass writes.
        ''' </summary>
        Private Const ENUMERATOR_ID As Integer = 1
        ''' <summary>
        ''' A nonzero PageSize makes FindAll fetch results in pages of this many, so a search can
        ''' return more matches than the server's per-query limit. Only EnumerateClass,
        ''' CollectDeletedObjects and EnumAllDomainControllersInDomain set it.
        ''' </summary>
        Private Const PAGE_SIZE As Integer = 500
        ''' <summary>
        ''' The userAccountControl bit that EnumAllDomainControllersInDomain tests to find domain
        ''' controller computer accounts.
        ''' </summary>
        Private Const ADS_UF_SERVER_TRUST_ACCOUNT As Integer = 8192
        ''' <summary>
        ''' RemoveSession returns this when the host has no entry in m_colSessions.
        ''' </summary>
        Private Const ERROR_NOT_CONNECTED As Integer = 2250

        ' Sessions opened by EstablishSession, by host, until RemoveSession.
        Private Shared m_colSessions As New Dictionary(Of String, String())(StringComparer.OrdinalIgnoreCase)

        ''' <summary>
        ''' While this is empty or blank, WriteToLog returns at once and no log file is written.
        ''' </summary>
        Private m_strErrorLogFileName As String = String.Empty
        Private m_lngClientWindowHandle As Integer
        ''' <summary>
        ''' Set to 0 at the start of each operation, then set to the error number by SetErrorInfo,
        ''' Win32ErrorOf or GetOSVersion's handler. It therefore describes only the most recent
        ''' call.
        ''' </summary>
        Private m_lngLastEventCode As Integer
        ''' <summary>
        ''' Set by OnCancelClick and cleared at the start of CollectDeletedObjects, whose loop
        ''' checks it before each result.
        ''' </summary>
        Private m_blnCancelRequested As Boolean

        Public Property ErrorLogFileName() As String
            Get
                ErrorLogFileName = m_strErrorLogFileName
            End Get
            Set(ByVal Value As String)
                m_strErrorLogFileName = Value
            End Set
        End Property

        Public Property ClientWindowHandle() As Integer
            Get
                ClientWindowHandle = m_lngClientWindowHandle
            End Get
            Set(ByVal Value As Integer)
                m_lngClientWindowHandle = Value
            End Set
        End Property

        ''' <summary>The error number of the last call, 0 when it succeeded.</summary>
        Public ReadOnly Property LastEventCode() As Integer
            Get
                LastEventCode = m_lngLastEventCode
            End Get
        End Property

#Region "Enumeration into tblADEnum / tblADGroupEnum"

        ''' <summary>
        ''' Writes one tblADEnum row per object of the class (HostName, DistinguishedName, Name,
        ''' ADsPath, ClassName, Enumerator ID 1) into strDBName. Returns the number of rows.
        ''' </summary>
        Public Function EnumObjects(ByVal strHostName As String, ByVal strUserName As String, ByVal strPassword As String, _
                                    ByVal strDBName As String, ByVal strReportName As String, ByVal strClassName As String, _
                                    ByVal strRootDSEPath As String, ByVal lngParentHWND As Integer) As Integer
            ' Passes the same class name twice, once to choose the search and once as the value
            ' stored in ClassName.
            EnumObjects = EnumerateClass("tblADEnum", strHostName, strUserName, strPassword, strDBName, strReportName, _
                                         strClassName, strClassName, strRootDSEPath, lngParentHWND)
        End Function

        ''' <summary>
        ''' Writes one tblADGroupEnum row per group (HostName, DistinguishedName, Name,
        ''' PrimaryGroupToken, ADsPath, ClassName "Group") into strDBName.
        ''' </summary>
        Public Function EnumGroupObjects(ByVal strHostName As String, ByVal strUserName As String, ByVal strPassword As String, _
                                         ByVal strDBName As String, ByVal strReportName As String, ByVal strClassName As String, _
                                         ByVal strRootDSEPath As String, ByVal lngParentHWND As Integer) As Integer
            ' The search is still chosen by strClassName, but ClassName is always stored as
            ' "Group", whatever was passed.
            EnumGroupObjects = EnumerateClass("tblADGroupEnum", strHostName, strUserName, strPassword, strDBName, strReportName, _
                                              strClassName, "Group", strRootDSEPath, lngParentHWND)
        End Function

        ''' <summary>
        ''' Shared body of EnumObjects and EnumGroupObjects. Each result is added and saved with
        ''' Update at once, so an error partway through keeps the rows already written. The returned
        ''' count is the number of rows saved before the stop.
        ''' </summary>
        Private Function EnumerateClass(ByVal strTableName As String, ByVal strHostName As String, ByVal strUserName As String, _
                                        ByVal strPassword As String, ByVal strDBName As String, ByVal strReportName As String, _
                                        ByVal strClassName As String, ByVal strStoredClassName As String, _
                                        ByVal strRootDSEPath As String, ByVal lngParentHWND As Integer) As Integer
            ' Any failure jumps to ErrHandler, which records the error and resumes at ExitHandler.
            ' The table is then closed and the partial count returned.
            On Error GoTo ErrHandler

            Dim objRootDSE As DirectoryEntry
            Dim objSearcher As DirectorySearcher
            Dim objResult As SearchResult
            Dim objConnection As Object = Nothing
            Dim objRecordset As Object = Nothing
            Dim strProvider As String = String.Empty
            Dim strServer As String = String.Empty
            Dim strBase As String = String.Empty
            Dim strFilter As String = String.Empty
            Dim enmScope As SearchScope
            Dim strDN As String
            Dim lngCount As Integer

            m_lngLastEventCode = 0
            objRootDSE = OpenRootDSE(strRootDSEPath, strUserName, strPassword, strProvider, strServer)
            GetClassSearch(strClassName, objRootDSE, StrComp(Left(strRootDSEPath, 5), "GC://", CompareMethod.Text) = 0, strBase, strFilter, enmScope)

            ' The table is opened before the search so that each result can be added as it streams
            ' in.
            objRecordset = OpenTable(objConnection, strDBName, strTableName)

            objSearcher = New DirectorySearcher(OpenEntry(strProvider & "://" & strServer & "/" & strBase, strUserName, strPassword), strFilter, _
                                                New String() {"distinguishedName", "name", "primaryGroupToken"}, enmScope)
            objSearcher.PageSize = PAGE_SIZE
            For Each objResult In objSearcher.FindAll()
                ' The DN is read once because it fills both DistinguishedName and the rebuilt
                ' ADsPath.
                strDN = PropertyText(objResult.Properties, "distinguishedName")
                objRecordset.AddNew()
                PutField(objRecordset, "HostName", strHostName)
                PutField(objRecordset, "DistinguishedName", strDN)
                PutField(objRecordset, "Name", PropertyText(objResult.Properties, "name"))
                PutField(objRecordset, "ADsPath", strProvider & "://" & strServer & "/" & strDN)
                PutField(objRecordset, "ClassName", strStoredClassName)
                PutField(objRecordset, "Enumerator ID", ENUMERATOR_ID)
                ' The token is written only when the result carries it. Otherwise the field keeps
                ' the table's default, or stays unset when the table has no such column.
                If objResult.Properties.Contains("primaryGroupToken") Then
                    PutField(objRecordset, "PrimaryGroupToken", CInt(objResult.Properties("primaryGroupToken")(0)))
                End If
                objRecordset.Update()
                lngCount = lngCount + 1
                ' The hidden text box of the progress dialog pumps the messages when its text changes.
                SetWindowText(lngParentHWND, CStr(lngCount))
            Next objResult

' Reached both after the loop ends and after an error, so the recordset and connection are always
' released here.
ExitHandler:
            CloseTable(objRecordset, objConnection)
            EnumerateClass = lngCount
            Exit Function

ErrHandler:
            ' Both public entry points log under the name "EnumObjects", with the class name as
            ' the error item.
            SetErrorInfo(strDBName, strHostName, strReportName, strClassName, Err.Number, Err.Description, "EnumObjects")
            ' Resume clears the error and continues at the cleanup, so the caller sees no
            ' exception and must check LastEventCode or tblError.
            Resume ExitHandler
        End Function

        ''' <summary>
        ''' The search base, filter and scope of each class name that the parts store in tblADEnum.
        ''' Any other name is searched as an objectClass of the domain. Through the Global Catalog
        ''' (the forest reports' GC:// root) the domains are the forest's cross-references.
        ''' </summary>
        Private Sub GetClassSearch(ByVal strClassName As String, ByVal objRootDSE As DirectoryEntry, ByVal blnGlobalCatalog As Boolean, ByRef strBase As String, _
                                   ByRef strFilter As String, ByRef enmScope As SearchScope)
            ' Both naming contexts are read up front. PropertyText gives "" for either when the
            ' RootDSE lacks it.
            Dim strDomainNC As String = PropertyText(objRootDSE.Properties, "defaultNamingContext")
            Dim strConfigNC As String = PropertyText(objRootDSE.Properties, "configurationNamingContext")

            ' Defaults for most classes: a subtree search from the domain head. Some cases below
            ' replace the base or the scope.
            strBase = strDomainNC
            enmScope = SearchScope.Subtree
            ' LCase makes the match ignore case, so "User", "user" and "USER" all take the first
            ' case.
            Select Case LCase(strClassName)
                Case "user"
                    ' Computer objects also carry objectClass user, so objectCategory=person is
                    ' what keeps them out of the user search.
                    strFilter = "(&(objectCategory=person)(objectClass=user))"
                Case "group"
                    strFilter = "(objectCategory=group)"
                Case "computer", "computeraccount"
                    strFilter = "(objectCategory=computer)"
                Case "contact"
                    strFilter = "(&(objectCategory=person)(objectClass=contact))"
                Case "organizationalunit"
                    strFilter = "(objectCategory=organizationalUnit)"
                Case "domain"
                    ' Through the Global Catalog, each domain of the forest appears as one
                    ' crossRef directly under the Partitions container, hence the one-level scope.
                    If blnGlobalCatalog Then
                        strBase = "CN=Partitions," & strConfigNC
                        strFilter = "(objectClass=crossRef)"
                        enmScope = SearchScope.OneLevel
                    Else
                        strFilter = "(objectClass=domainDNS)"
                    End If
                ' The PDC emulator role is read from the domain object itself, so this search
                ' finds domain heads just like "domain" outside the Global Catalog.
                Case "pdcemulatorfsmo"
                    strFilter = "(objectClass=domainDNS)"
                Case "ridmasterfsmo"
                    strFilter = "(objectClass=rIDManager)"
                Case "infrastructuremasterfsmo"
                    ' A Base-scope search returns only the Infrastructure object itself, never its
                    ' children.
                    strBase = "CN=Infrastructure," & strDomainNC
                    strFilter = "(objectClass=infrastructureUpdate)"
                    enmScope = SearchScope.Base
                Case "trusteddomain"
                    strFilter = "(objectClass=trustedDomain)"
                Case "grouppolicyobject"
                    strFilter = "(objectClass=groupPolicyContainer)"
                Case "wmifilter"
                    strFilter = "(objectClass=msWMI-Som)"
                Case "passwordsettingsobject"
                    strFilter = "(objectClass=msDS-PasswordSettings)"
                Case "foreignsecurityprincipal"
                    strFilter = "(objectClass=foreignSecurityPrincipal)"
                Case "site"
                    strBase = strConfigNC
                    strFilter = "(objectClass=site)"
                Case "ntdsserver"
                    strBase = strConfigNC
                    strFilter = "(objectClass=nTDSDSA)"
                ' The domain naming master role is held on the Partitions container, so both names
                ' search for that container.
                Case "partitionscontainer", "domainnamingmasterfsmo"
                    strBase = strConfigNC
                    strFilter = "(objectClass=crossRefContainer)"
                ' The schema master role sits on the head of the schema naming context, which is
                ' searched alone with Base scope.
                Case "schemamasterfsmo"
                    strBase = PropertyText(objRootDSE.Properties, "schemaNamingContext")
                    strFilter = "(objectClass=dMD)"
                    enmScope = SearchScope.Base
                ' An unknown name goes into the filter as given. For example, "printQueue"
                ' searches "(objectClass=printQueue)".
                Case Else
                    strFilter = "(objectClass=" & strClassName & ")"
            End Select
        End Sub

#End Region

#Region "Deleted objects (GetAD*Info)"

        ''' <summary>
        ''' Each GetAD*Info entry point forwards to CollectDeletedObjects. The dialog handle is
        ''' accepted but not passed on; only the report name, report item and cancel button handles
        ''' are used.
        ''' </summary>
        Public Sub GetADUserInfo(ByVal strHostName As String, ByVal strDomainName As String, ByVal strUserName As String, ByVal strPassword As String, _
                                 ByVal strReportName As String, ByVal strClassName As String, ByVal strReportDBName As String, _
                                 ByVal lngCancelDialogHWND As Integer, ByVal lngReportNameHWND As Integer, ByVal lngReportItemHWND As Integer, ByVal lngCancelButtonHWND As Integer)
            ' The caller's class name picks both the target table and the filter in
            ' GetDeletedObjectsTable.
            CollectDeletedObjects(strHostName, strDomainName, strUserName, strPassword, strReportName, strClassName, strReportDBName, lngReportNameHWND, lngReportItemHWND, lngCancelButtonHWND)
        End Sub

        Public Sub GetADGroupInfo(ByVal strHostName As String, ByVal strDomainName As String, ByVal strUserName As String, ByVal strPassword As String, _
                                  ByVal strReportName As String, ByVal strClassName As String, ByVal strReportDBName As String, _
                                  ByVal lngCancelDialogHWND As Integer, ByVal lngReportNameHWND As Integer, ByVal lngReportItemHWND As Integer, ByVal lngCancelButtonHWND As Integer)
            ' Same path as GetADUserInfo; with the class name "group" the rows go to
            ' tblGroupDeletedObjects.
            CollectDeletedObjects(strHostName, strDomainName, strUserName, strPassword, strReportName, strClassName, strReportDBName, lngReportNameHWND, lngReportItemHWND, lngCancelButtonHWND)
        End Sub

        Public Sub GetADComputerInfo(ByVal strHostName As String, ByVal strDomainName As String, ByVal strUserName As String, ByVal strPassword As String, _
                                     ByVal strReportName As String, ByVal strClassName As String, ByVal strReportDBName As String, _
                                     ByVal lngCancelDialogHWND As Integer, ByVal lngReportNameHWND As Integer, ByVal lngReportItemHWND As Integer, ByVal lngCancelButtonHWND As Integer)
            ' "computer" and "computeraccount" both map to tblComputerDeletedObjects.
            CollectDeletedObjects(strHostName, strDomainName, strUserName, strPassword, strReportName, strClassName, strReportDBName, lngReportNameHWND, lngReportItemHWND, lngCancelButtonHWND)
        End Sub

        Public Sub GetADContactInfo(ByVal strHostName As String, ByVal strDomainName As String, ByVal strUserName As String, ByVal strPassword As String, _
                                    ByVal strReportName As String, ByVal strClassName As String, ByVal strReportDBName As String, _
                                    ByVal lngCancelDialogHWND As Integer, ByVal lngReportNameHWND As Integer, ByVal lngReportItemHWND As Integer, ByVal lngCancelButtonHWND As Integer)
            ' "contact" maps to tblContactDeletedObjects.
            CollectDeletedObjects(strHostName, strDomainName, strUserName, strPassword, strReportName, strClassName, strReportDBName, lngReportNameHWND, lngReportItemHWND, lngCancelButtonHWND)
        End Sub

        Public Sub GetADOrganizationalUnitInfo(ByVal strHostName As String, ByVal strDomainName As String, ByVal strUserName As String, ByVal strPassword As String, _
                                               ByVal strReportName As String, ByVal strClassName As String, ByVal strReportDBName As String, _
                                               ByVal lngCancelDialogHWND As Integer, ByVal lngReportNameHWND As Integer, ByVal lngReportItemHWND As Integer, ByVal lngCancelButtonHWND As Integer)
            ' The OU collector passes no class for its Deleted Objects report; the method names it.
            CollectDeletedObjects(strHostName, strDomainName, strUserName, strPassword, strReportName, "organizationalUnit", strReportDBName, lngReportNameHWND, lngReportItemHWND, lngCancelButtonHWND)
        End Sub

        Public Sub GetADGroupPolicyObjectInfo(ByVal strHostName As String, ByVal strDomainName As String, ByVal strUserName As String, ByVal strPassword As String, _
                                              ByVal strReportName As String, ByVal strClassName As String, ByVal strReportDBName As String, _
                                              ByVal lngCancelDialogHWND As Integer, ByVal lngReportNameHWND As Integer, ByVal lngReportItemHWND As Integer, ByVal lngCancelButtonHWND As Integer)
            ' "groupPolicyObject" maps to tblGPODeletedObjects.
            CollectDeletedObjects(strHostName, strDomainName, strUserName, strPassword, strReportName, strClassName, strReportDBName, lngReportNameHWND, lngReportItemHWND, lngCancelButtonHWND)
        End Sub

        Public Sub GetADWMIFilterInfo(ByVal strHostName As String, ByVal strDomainName As String, ByVal strUserName As String, ByVal strPassword As String, _
                                      ByVal strReportName As String, ByVal strClassName As String, ByVal strReportDBName As String, _
                                      ByVal lngCancelDialogHWND As Integer, ByVal lngReportNameHWND As Integer, ByVal lngReportItemHWND As Integer, ByVal lngCancelButtonHWND As Integer)
            ' "wmiFilter" maps to tblWMIFilterDeletedObjects.
            CollectDeletedObjects(strHostName, strDomainName, strUserName, strPassword, strReportName, strClassName, strReportDBName, lngReportNameHWND, lngReportItemHWND, lngCancelButtonHWND)
        End Sub

        Public Sub GetADPasswordSettingsObjectInfo(ByVal strHostName As String, ByVal strDomainName As String, ByVal strUserName As String, ByVal strPassword As String, _
                                                   ByVal strReportName As String, ByVal strClassName As String, ByVal strReportDBName As String, _
                                                   ByVal lngCancelDialogHWND As Integer, ByVal lngReportNameHWND As Integer, ByVal lngReportItemHWND As Integer, ByVal lngCancelButtonHWND As Integer)
            ' "passwordSettingsObject" maps to tblPSODeletedObjects.
            CollectDeletedObjects(strHostName, strDomainName, strUserName, strPassword, strReportName, strClassName, strReportDBName, lngReportNameHWND, lngReportItemHWND, lngCancelButtonHWND)
        End Sub

        ''' <summary>
        ''' Writes the deleted objects of the report's class, found in the domain's Deleted Objects
        ''' container, into the report's tbl*DeletedObjects table.
        ''' </summary>
        Private Sub CollectDeletedObjects(ByVal strHostName As String, ByVal strDomainName As String, ByVal strUserName As String, _
                                          ByVal strPassword As String, ByVal strReportName As String, ByVal strClassName As String, _
                                          ByVal strReportDBName As String, ByVal lngReportNameHWND As Integer, _
                                          ByVal lngReportItemHWND As Integer, ByVal lngCancelButtonHWND As Integer)
            ' Errors jump to ErrHandler. The cancel handler is then removed and the table closed
            ' at ExitHandler, keeping the rows already saved.
            On Error GoTo ErrHandler

            Dim objRootDSE As DirectoryEntry
            Dim objSearcher As DirectorySearcher
            Dim objResult As SearchResult
            Dim objCancelButton As Control
            Dim objConnection As Object = Nothing
            Dim objRecordset As Object = Nothing
            Dim strProvider As String = String.Empty
            Dim strServer As String = String.Empty
            Dim strTableName As String = String.Empty
            Dim strFilter As String = String.Empty
            Dim strName As String

            m_lngLastEventCode = 0
            ' Cleared here so that a click left over from an earlier call does not stop this one.
            m_blnCancelRequested = False
            ' FromHandle gives Nothing for a handle that is not a Windows Forms control of this
            ' process, including 0. In that case no cancel handler is attached.
            objCancelButton = Control.FromHandle(New IntPtr(lngCancelButtonHWND))
            ' Removed again at ExitHandler, so the button does not keep a handler from a finished
            ' call, and repeated calls do not stack handlers.
            If Not objCancelButton Is Nothing Then AddHandler objCancelButton.Click, AddressOf OnCancelClick

            ' Table name and filter are fixed before anything is opened, so the error path below
            ' also has the class name.
            GetDeletedObjectsTable(strClassName, strTableName, strFilter)
            SetWindowText(lngReportNameHWND, "Collecting deleted objects in '" & strDomainName & "'...")

            ' Deleted objects are always read over LDAP from the host itself, with the caller's
            ' credentials.
            objRootDSE = OpenRootDSE("LDAP://" & strHostName & "/RootDSE", strUserName, strPassword, strProvider, strServer)
            objRecordset = OpenTable(objConnection, strReportDBName, strTableName)

            ' Search base is "CN=Deleted Objects," plus the domain naming context. With the group
            ' filter the search becomes "(&(isDeleted=TRUE)(objectClass=group))", one level deep.
            objSearcher = New DirectorySearcher(OpenEntry(strProvider & "://" & strServer & "/CN=Deleted Objects," & _
                                                PropertyText(objRootDSE.Properties, "defaultNamingContext"), strUserName, strPassword), _
                                                "(&(isDeleted=TRUE)" & strFilter & ")", _
                                                New String() {"name", "objectGUID", "objectSid", "whenCreated", "whenChanged", "lastKnownParent"}, _
                                                SearchScope.OneLevel)
            objSearcher.PageSize = PAGE_SIZE
            ' Tombstone is set through a helper that ignores errors, so a searcher without that
            ' option still runs the search.
            ShowDeletedObjects(objSearcher)
            For Each objResult In objSearcher.FindAll()
                ' Cancel is checked before each result. Rows already saved stay in the table.
                If m_blnCancelRequested Then Exit For
                ' A deleted object's name is "<name>\nDEL:<guid>".
                strName = Split(PropertyText(objResult.Properties, "name"), vbLf)(0)
                ' Each object's name goes to the report item control as progress.
                SetWindowText(lngReportItemHWND, "Processing: " & strName)
                objRecordset.AddNew()
                PutField(objRecordset, "DomainName", strDomainName)
                ' Both spellings are written because PutField skips any field the table lacks, and
                ' the parts' tables name this column differently.
                PutField(objRecordset, "Domain Name", strDomainName)
                PutField(objRecordset, "HostName", strHostName)
                ' The host is written as both source and target host.
                PutField(objRecordset, "TargetHostName", strHostName)
                PutField(objRecordset, "Object Name", strName)
                ' IdentifierText turns the binary GUID and SID into their usual text forms.
                PutField(objRecordset, "Object GUID", IdentifierText(objResult.Properties, "objectGUID"))
                PutField(objRecordset, "Object SID", IdentifierText(objResult.Properties, "objectSid"))
                PutField(objRecordset, "Created", DateValueOf(objResult.Properties, "whenCreated"))
                ' whenChanged is stored as the deletion time.
                PutField(objRecordset, "Deleted", DateValueOf(objResult.Properties, "whenChanged"))
                PutField(objRecordset, "Last known parent", PropertyText(objResult.Properties, "lastKnownParent"))
                objRecordset.Update()
            Next objResult

ExitHandler:
            ' Runs on both the normal and the error path, pairing the AddHandler above.
            If Not objCancelButton Is Nothing Then RemoveHandler objCancelButton.Click, AddressOf OnCancelClick
            CloseTable(objRecordset, objConnection)
            Exit Sub

ErrHandler:
            ' The function name is built from the class name as passed; for example, "user" logs
            ' as "GetuserDeletedObjects".
            SetErrorInfo(strReportDBName, strHostName, strReportName, "Deleted objects", Err.Number, Err.Description, "Get" & strClassName & "DeletedObjects")
            Resume ExitHandler
        End Sub

        ''' <summary>
        ''' Maps a class name, ignoring case, to its tbl*DeletedObjects table and an
        ''' objectClass-only filter. Deleted objects keep objectClass, which is why these filters
        ''' avoid objectCategory.
        ''' </summary>
        Private Sub GetDeletedObjectsTable(ByVal strClassName As String, ByRef strTableName As String, ByRef strFilter As String)
            Select Case LCase(strClassName)
                Case "user"
                    strTableName = "tblUserDeletedObjects"
                    ' Computer is derived from user, so computers are excluded explicitly to keep
                    ' them out of the user table.
                    strFilter = "(objectClass=user)(!(objectClass=computer))"
                Case "group"
                    strTableName = "tblGroupDeletedObjects"
                    strFilter = "(objectClass=group)"
                Case "computer", "computeraccount"
                    strTableName = "tblComputerDeletedObjects"
                    strFilter = "(objectClass=computer)"
                Case "contact"
                    strTableName = "tblContactDeletedObjects"
                    strFilter = "(objectClass=contact)"
                Case "organizationalunit"
                    strTableName = "tblOUDeletedObjects"
                    strFilter = "(objectClass=organizationalUnit)"
                Case "grouppolicyobject"
                    strTableName = "tblGPODeletedObjects"
                    strFilter = "(objectClass=groupPolicyContainer)"
                Case "wmifilter"
                    strTableName = "tblWMIFilterDeletedObjects"
                    strFilter = "(objectClass=msWMI-Som)"
                Case "passwordsettingsobject"
                    strTableName = "tblPSODeletedObjects"
                    strFilter = "(objectClass=msDS-PasswordSettings)"
                Case "foreignsecurityprincipal"
                    strTableName = "tblFSPDeletedObjects"
                    strFilter = "(objectClass=foreignSecurityPrincipal)"
                ' An unknown class gets a table named after it. For example, "printQueue" gives
                ' tblprintQueueDeletedObjects.
                Case Else
                    strTableName = "tbl" & strClassName & "DeletedObjects"
                    strFilter = "(objectClass=" & strClassName & ")"
            End Select
        End Sub

        ''' <summary>
        ''' The On Error Resume Next below covers only this procedure, so the caller's own error
        ''' handling is unchanged.
        ''' </summary>
        Private Sub ShowDeletedObjects(ByVal objSearcher As DirectorySearcher)
            ' Mono's searcher has no Tombstone option; there the Deleted Objects container is read
            ' as it is.
            On Error Resume Next
            SetTombstone(objSearcher)
        End Sub

        ''' <summary>
        ''' The assignment is kept in its own method. A failure to bind or set Tombstone then
        ''' surfaces as an error of this call, which ShowDeletedObjects ignores.
        ''' </summary>
        Private Sub SetTombstone(ByVal objSearcher As DirectorySearcher)
            objSearcher.Tombstone = True
        End Sub

        Private Sub OnCancelClick(ByVal sender As Object, ByVal e As EventArgs)
            ' Read by the loop in CollectDeletedObjects at its next result; nothing is stopped at
            ' once.
            m_blnCancelRequested = True
        End Sub

#End Region

#Region "Domains and domain controllers"

        ''' <summary>
        ''' Writes the domain controllers of the domain into tblDCList of strReportDBName ([Domain Name],
        ''' [DC Name], [DC Type] "PDC" or "BDC"). The domain is reached by its name, as the
        ''' domain controller locator reaches it. Errors go to tblError and LastEventCode.
        ''' </summary>
        Public Sub EnumAllDomainControllersInDomain(ByVal strDomainName As String, ByVal strReportDBName As String, Optional ByVal strReportID As String = "")
            ' Errors go to ErrHandler, which logs under the report ID and resumes at the cleanup.
            On Error GoTo ErrHandler

            Dim objRootDSE As DirectoryEntry
            Dim objSearcher As DirectorySearcher
            Dim objResult As SearchResult
            Dim objConnection As Object = Nothing
            Dim objRecordset As Object = Nothing
            Dim strProvider As String = String.Empty
            Dim strServer As String = String.Empty
            Dim strPDCServer As String
            Dim strDCName As String

            m_lngLastEventCode = 0
            ' Empty credentials make OpenEntry use the constructor without a user name, so the
            ' domain is bound with the process's own identity.
            objRootDSE = OpenRootDSE("LDAP://" & strDomainName & "/RootDSE", String.Empty, String.Empty, strProvider, strServer)
            ' The PDC's computer DN is found first, so each result in the loop can be compared
            ' against it.
            strPDCServer = GetPDCComputerDN(objRootDSE, strProvider, strServer)

            objRecordset = OpenTable(objConnection, strReportDBName, "tblDCList")

            ' The filter uses the bitwise-AND matching rule, so any computer whose
            ' userAccountControl has bit 8192 set matches. For example, 532480 = 524288 + 8192
            ' matches.
            objSearcher = New DirectorySearcher(OpenEntry(strProvider & "://" & strServer & "/" & PropertyText(objRootDSE.Properties, "defaultNamingContext"), String.Empty, String.Empty), _
                                                "(&(objectCategory=computer)(userAccountControl:1.2.840.113556.1.4.803:=" & ADS_UF_SERVER_TRUST_ACCOUNT & "))", _
                                                New String() {"distinguishedName", "dNSHostName", "cn"}, SearchScope.Subtree)
            objSearcher.PageSize = PAGE_SIZE
            For Each objResult In objSearcher.FindAll()
                strDCName = PropertyText(objResult.Properties, "dNSHostName")
                ' The DNS host name is preferred, with cn as the fallback when dNSHostName is
                ' empty.
                If Len(strDCName) = 0 Then strDCName = PropertyText(objResult.Properties, "cn")
                objRecordset.AddNew()
                PutField(objRecordset, "Domain Name", strDomainName)
                PutField(objRecordset, "DC Name", strDCName)
                ' The DN comparison ignores case. The computer object named by serverReference
                ' gets "PDC"; every other domain controller gets "BDC".
                If StrComp(PropertyText(objResult.Properties, "distinguishedName"), strPDCServer, CompareMethod.Text) = 0 Then
                    PutField(objRecordset, "DC Type", "PDC")
                Else
                    PutField(objRecordset, "DC Type", "BDC")
                End If
                objRecordset.Update()
            Next objResult

ExitHandler:
            CloseTable(objRecordset, objConnection)
            Exit Sub

ErrHandler:
            ' The optional report ID is stored as the report name of the tblError row.
            SetErrorInfo(strReportDBName, strDomainName, strReportID, "Domain controllers", Err.Number, Err.Description, "EnumAllDomainControllersInDomain")
            Resume ExitHandler
        End Sub

        ''' <summary>The computer object of the domain controller that holds the PDC emulator role.</summary>
        Private Function GetPDCComputerDN(ByVal objRootDSE As DirectoryEntry, ByVal strProvider As String, ByVal strServer As String) As String
            Dim objDomain As DirectoryEntry
            Dim strNTDSSettings As String
            Dim objServer As DirectoryEntry

            ' The domain head is bound without credentials, as in the caller.
            objDomain = OpenEntry(strProvider & "://" & strServer & "/" & PropertyText(objRootDSE.Properties, "defaultNamingContext"), String.Empty, String.Empty)
            ' The domain's fSMORoleOwner is the NTDS Settings DN of the role holder, such as
            ' "CN=NTDS Settings,CN=DC01,CN=Servers,...". Mid from just after the first comma gives
            ' "CN=DC01,CN=Servers,...".
            strNTDSSettings = PropertyText(objDomain.Properties, "fSMORoleOwner")
            ' The server object is the parent of the role owner's NTDS Settings object.
            objServer = OpenEntry(strProvider & "://" & strServer & "/" & Mid(strNTDSSettings, InStr(strNTDSSettings, ",") + 1), String.Empty, String.Empty)
            ' serverReference of the server object is the DN of the domain controller's computer
            ' object, which the caller compares against each result.
            GetPDCComputerDN = PropertyText(objServer.Properties, "serverReference")
        End Function

        ''' <summary>Writes the domains of the forest into tblDomains of strMainDBName; returns their number.</summary>
        Public Function GetAllDomains(ByVal strMainDBName As String) As Integer
            ' An empty domain name makes WriteDomainList keep every domain.
            GetAllDomains = WriteDomainList(strMainDBName, String.Empty, "GetAllDomains")
        End Function

        ''' <summary>As GetAllDomains, for the one domain named when a name is given.</summary>
        Public Function GetADDomainList(ByVal strMainDBName As String, Optional ByVal strDomainName As String = "") As Integer
            ' Passes the name through; the comparison in WriteDomainList ignores case.
            GetADDomainList = WriteDomainList(strMainDBName, strDomainName, "GetADDomainList")
        End Function

        ''' <summary>
        ''' The domains are the cross-references of the forest of the domain this computer belongs to.
        ''' A computer outside any domain finds none.
        ''' </summary>
        Private Function WriteDomainList(ByVal strMainDBName As String, ByVal strDomainName As String, ByVal strFunctionName As String) As Integer
            ' Errors jump to ErrHandler. The count returned is the number of rows saved before the
            ' error.
            On Error GoTo ErrHandler

            Dim strLocalDomain As String
            Dim objRootDSE As DirectoryEntry
            Dim objSearcher As DirectorySearcher
            Dim objResult As SearchResult
            Dim objConnection As Object = Nothing
            Dim objRecordset As Object = Nothing
            Dim strProvider As String = String.Empty
            Dim strServer As String = String.Empty
            Dim strNetbiosName As String
            Dim lngCount As Integer

            m_lngLastEventCode = 0
            ' The forest is found from the DNS domain of this computer's network configuration,
            ' not from any argument.
            strLocalDomain = System.Net.NetworkInformation.IPGlobalProperties.GetIPGlobalProperties().DomainName
            ' With no domain, control goes straight to ExitHandler. Nothing is open there, so
            ' CloseTable has nothing to do and 0 is returned.
            If Len(Trim(strLocalDomain)) = 0 Or strLocalDomain = "(none)" Then GoTo ExitHandler

            objRootDSE = OpenRootDSE("LDAP://" & strLocalDomain & "/RootDSE", String.Empty, String.Empty, strProvider, strServer)
            objRecordset = OpenTable(objConnection, strMainDBName, "tblDomains")

            ' Only crossRefs with a NetBIOS name are kept. The search sets no page size.
            objSearcher = New DirectorySearcher(OpenEntry(strProvider & "://" & strServer & "/CN=Partitions," & PropertyText(objRootDSE.Properties, "configurationNamingContext"), String.Empty, String.Empty), _
                                                "(&(objectClass=crossRef)(nETBIOSName=*))", New String() {"nETBIOSName"}, SearchScope.OneLevel)
            For Each objResult In objSearcher.FindAll()
                strNetbiosName = PropertyText(objResult.Properties, "nETBIOSName")
                ' An empty name keeps every entry. Otherwise only the case-insensitive match is
                ' written, so "corp" matches "CORP".
                If Len(strDomainName) = 0 Or StrComp(strNetbiosName, strDomainName, CompareMethod.Text) = 0 Then
                    objRecordset.AddNew()
                    PutField(objRecordset, "Domain Name", strNetbiosName)
                    objRecordset.Update()
                    lngCount = lngCount + 1
                End If
            Next objResult

ExitHandler:
            CloseTable(objRecordset, objConnection)
            WriteDomainList = lngCount
            Exit Function

ErrHandler:
            ' The local domain name is logged as the host.
            SetErrorInfo(strMainDBName, strLocalDomain, String.Empty, "Domain list", Err.Number, Err.Description, strFunctionName)
            Resume ExitHandler
        End Function

        ''' <summary>
        ''' The NetBIOS names of a domain controller and of its domain. Returns 0, or the error number
        ''' after writing the error to tblError of strDBName.
        ''' </summary>
        Public Function GetNETBIOSName(ByVal strDBName As String, ByVal strComputerName As String, ByVal strUserName As String, ByVal strPassword As String, _
                                       ByRef strNETBIOSComputerName As String, ByRef strNETBIOSDomainName As String) As Integer
            ' On error the handler returns the error number. The ByRef outputs keep whatever was
            ' assigned before the failure.
            On Error GoTo ErrHandler

            Dim objRootDSE As DirectoryEntry
            Dim objServer As DirectoryEntry
            Dim objResult As SearchResult
            Dim strProvider As String = String.Empty
            Dim strServer As String = String.Empty

            m_lngLastEventCode = 0
            objRootDSE = OpenRootDSE("LDAP://" & strComputerName & "/RootDSE", strUserName, strPassword, strProvider, strServer)

            ' The RootDSE's serverName is the DN of the domain controller's server object. Its cn,
            ' uppercased, is returned as the computer's NetBIOS name.
            objServer = OpenEntry(strProvider & "://" & strServer & "/" & PropertyText(objRootDSE.Properties, "serverName"), strUserName, strPassword)
            strNETBIOSComputerName = UCase(PropertyText(objServer.Properties, "cn"))
            objResult = FindDomainCrossRef(objRootDSE, strProvider, strServer, strUserName, strPassword, "nETBIOSName")
            ' Cleared first, so a missing crossRef returns an empty domain name rather than the
            ' caller's old value.
            strNETBIOSDomainName = String.Empty
            If Not objResult Is Nothing Then strNETBIOSDomainName = PropertyText(objResult.Properties, "nETBIOSName")
            ' Success returns 0 and leaves before ErrHandler.
            GetNETBIOSName = 0
            Exit Function

ErrHandler:
            GetNETBIOSName = Err.Number
            SetErrorInfo(strDBName, strComputerName, String.Empty, "NetBIOS name", Err.Number, Err.Description, "GetNETBIOSName")
        End Function

        ''' <summary>
        ''' The DNS names of a domain controller and of its domain, as an array (host name, domain
        ''' name) in varDNSNames.
        ''' </summary>
        Public Sub GetDNSName(ByVal strReportDBName As String, ByVal strDCName As String, ByVal strUserName As String, ByVal strPassword As String, ByRef varDNSNames As Object)
            ' On error nothing is assigned to varDNSNames, so the caller's value stays as it was.
            On Error GoTo ErrHandler

            Dim objRootDSE As DirectoryEntry
            Dim objResult As SearchResult
            Dim strProvider As String = String.Empty
            Dim strServer As String = String.Empty
            ' A two-element array: index 0 holds the host name and index 1 the domain name.
            Dim strDNSNames(1) As String

            m_lngLastEventCode = 0
            objRootDSE = OpenRootDSE("LDAP://" & strDCName & "/RootDSE", strUserName, strPassword, strProvider, strServer)
            ' dnsHostName is taken straight from the RootDSE, with no extra bind.
            strDNSNames(0) = PropertyText(objRootDSE.Properties, "dnsHostName")

            objResult = FindDomainCrossRef(objRootDSE, strProvider, strServer, strUserName, strPassword, "dnsRoot")
            ' If no crossRef is found, element 1 stays Nothing.
            If Not objResult Is Nothing Then strDNSNames(1) = PropertyText(objResult.Properties, "dnsRoot")
            ' The array is handed back through the late-bound ByRef parameter only after both
            ' lookups succeed.
            varDNSNames = strDNSNames
            Exit Sub

ErrHandler:
            SetErrorInfo(strReportDBName, strDCName, String.Empty, "DNS name", Err.Number, Err.Description, "GetDNSName")
        End Sub

        ''' <summary>The cross-reference of the RootDSE's domain with the one attribute asked for, or Nothing.</summary>
        Private Function FindDomainCrossRef(ByVal objRootDSE As DirectoryEntry, ByVal strProvider As String, ByVal strServer As String, _
                                            ByVal strUserName As String, ByVal strPassword As String, ByVal strAttribute As String) As SearchResult
            Dim objSearcher As DirectorySearcher

            ' Searches the Partitions container one level deep for the crossRef whose nCName is
            ' the RootDSE's domain naming context, loading only the requested attribute.
            objSearcher = New DirectorySearcher(OpenEntry(strProvider & "://" & strServer & "/CN=Partitions," & PropertyText(objRootDSE.Properties, "configurationNamingContext"), strUserName, strPassword), _
                                                "(&(objectClass=crossRef)(nCName=" & PropertyText(objRootDSE.Properties, "defaultNamingContext") & "))", _
                                                New String() {strAttribute}, SearchScope.OneLevel)
            ' FindOne gives Nothing when no crossRef matches. Callers check for that before
            ' reading the result.
            FindDomainCrossRef = objSearcher.FindOne()
        End Function

#End Region

#Region "Sessions and operating system"

        ''' <summary>
        ''' Opens an authenticated session to the host for the calls that follow, until RemoveSession.
        ''' Returns 0, or the Win32 error of the failed logon.
        ''' </summary>
        Public Function EstablishSession(ByVal strHostName As String, ByVal strUserName As String, ByVal strPassword As String) As Integer
            Dim objEntry As DirectoryEntry

            Try
                ' Any LDAP path to the host is enough here; only the bind matters.
                objEntry = OpenEntry("LDAP://" & strHostName, strUserName, strPassword)
                ' DirectoryEntry binds lazily. RefreshCache forces the bind, so bad credentials
                ' fail inside the Try.
                objEntry.RefreshCache()
                ' The credentials are kept only after a successful bind, keyed by host with case
                ' ignored. A second call for the same host replaces the entry.
                m_colSessions(strHostName) = New String() {strUserName, strPassword}
                m_lngLastEventCode = 0
            Catch ex As Exception
                ' The exception becomes its Win32 error where possible, and is logged but not
                ' written to tblError.
                m_lngLastEventCode = Win32ErrorOf(ex)
                WriteToLog(m_lngLastEventCode, ex.Message, "EstablishSession")
            End Try
            EstablishSession = m_lngLastEventCode
        End Function

        ''' <summary>Closes the session of EstablishSession. Returns 0, or ERROR_NOT_CONNECTED.</summary>
        Public Function RemoveSession(ByVal strHostName As String) As Integer
            ' Remove returns False when the host has no entry, which gives ERROR_NOT_CONNECTED.
            If m_colSessions.Remove(CStr(strHostName)) Then
                m_lngLastEventCode = 0
            Else
                m_lngLastEventCode = ERROR_NOT_CONNECTED
            End If
            RemoveSession = m_lngLastEventCode
        End Function

        ''' <summary>
        ''' The operating system version of the host as major * 100 + minor (500 for Windows 2000,
        ''' 1000 for Windows 10 and Server 2016 and later), read from its computer object; 0 when unknown.
        ''' </summary>
        Public Function GetOSVersion(ByVal strHostName As String) As Integer
            On Error GoTo ErrHandler

            Dim objRootDSE As DirectoryEntry
            Dim objSearcher As DirectorySearcher
            Dim objResult As SearchResult
            Dim strProvider As String = String.Empty
            Dim strServer As String = String.Empty
            ' Without a session the strings stay empty, so OpenEntry binds without credentials.
            Dim strCredentials() As String = New String() {String.Empty, String.Empty}
            Dim strDNSHostName As String
            Dim strVersion() As String

            GetOSVersion = 0
            m_lngLastEventCode = 0
            ' The lookup ignores case but needs the same host text. A session opened for "DC01"
            ' serves "dc01", but not that host's full DNS name.
            If m_colSessions.ContainsKey(strHostName) Then strCredentials = m_colSessions(strHostName)
            objRootDSE = OpenRootDSE("LDAP://" & strHostName & "/RootDSE", strCredentials(0), strCredentials(1), strProvider, strServer)
            ' A host given by address is the domain controller that answers there.
            strDNSHostName = strHostName
            ' The part before the first colon is tested, so an address with a port suffix still
            ' counts as an address. The DC's own dnsHostName then replaces it for the search.
            If System.Net.IPAddress.TryParse(Split(strHostName, ":")(0), Nothing) Then strDNSHostName = PropertyText(objRootDSE.Properties, "dnsHostName")

            ' Matches either the full DNS host name or the first label as cn. For example,
            ' "dc01.corp.example" also matches cn=dc01.
            objSearcher = New DirectorySearcher(OpenEntry(strProvider & "://" & strServer & "/" & PropertyText(objRootDSE.Properties, "defaultNamingContext"), strCredentials(0), strCredentials(1)), _
                                                "(&(objectCategory=computer)(|(dNSHostName=" & strDNSHostName & ")(cn=" & Split(strDNSHostName, ".")(0) & ")))", _
                                                New String() {"operatingSystemVersion"}, SearchScope.Subtree)
            objResult = objSearcher.FindOne()
            If Not objResult Is Nothing Then
                ' "10.0 (17763)" gives 1000.
                strVersion = Split(Split(PropertyText(objResult.Properties, "operatingSystemVersion"), " ")(0), ".")
                ' Val of each part: "6.3 (9600)" gives 6 * 100 + 3 = 603. A value without a dot
                ' leaves 0.
                If UBound(strVersion) >= 1 Then GetOSVersion = CInt(Val(strVersion(0)) * 100 + Val(strVersion(1)))
            End If
            Exit Function

ErrHandler:
            ' Errors are logged and kept in LastEventCode but not written to tblError, and the
            ' result is 0.
            m_lngLastEventCode = Err.Number
            WriteToLog(Err.Number, Err.Description, "GetOSVersion")
            GetOSVersion = 0
        End Function

#End Region

#Region "Directory helpers"

        ''' <summary>
        ''' Binds the RootDSE of the server in strRootDSEPath ("LDAP://dc01/RootDSE") and returns the
        ''' provider and server to use for the paths built from it.
        ''' </summary>
        Private Function OpenRootDSE(ByVal strRootDSEPath As String, ByVal strUserName As String, ByVal strPassword As String, _
                                     ByRef strProvider As String, ByRef strServer As String) As DirectoryEntry
            Dim intPos As Integer

            ' The path must contain "://". The provider is the part before it, uppercased.
            intPos = InStr(strRootDSEPath, "://")
            strProvider = UCase(Left(strRootDSEPath, intPos - 1))
            strServer = Mid(strRootDSEPath, intPos + 3)
            strServer = Left(strServer, InStr(strServer & "/", "/") - 1)
            Try
                OpenRootDSE = OpenEntry(strProvider & "://" & strServer & "/RootDSE", strUserName, strPassword)
                ' RefreshCache forces the bind, so an unsupported path fails here and the fallback
                ' is tried.
                OpenRootDSE.RefreshCache()
            Catch
                ' Mono's System.DirectoryServices knows neither the RootDSE path nor the GC provider:
                ' there the server's own LDAP address reads its RootDSE.
                strProvider = "LDAP"
                ' The provider is switched to LDAP through ByRef, so every path the caller builds
                ' afterwards also uses LDAP.
                OpenRootDSE = OpenEntry("LDAP://" & strServer, strUserName, strPassword)
                OpenRootDSE.RefreshCache()
            End Try
        End Function

        Private Function OpenEntry(ByVal strPath As String, ByVal strUserName As String, ByVal strPassword As String) As DirectoryEntry
            ' A blank or empty user name binds with the process's own identity; otherwise the
            ' given credentials are used with Secure authentication.
            If Len(Trim(strUserName)) = 0 Then
                OpenEntry = New DirectoryEntry(strPath)
            Else
                OpenEntry = New DirectoryEntry(strPath, strUserName, strPassword, AuthenticationTypes.Secure)
            End If
        End Function

        ''' <summary>
        ''' Late-bound so that it works on both search-result properties and DirectoryEntry
        ''' properties. It returns the first value as text, or "" when the attribute is absent or
        ''' has no values.
        ''' </summary>
        Private Function PropertyText(ByVal colProperties As Object, ByVal strName As String) As String
            PropertyText = String.Empty
            If colProperties.Contains(strName) Then
                If colProperties(strName).Count > 0 Then PropertyText = CStr(colProperties(strName)(0))
            End If
        End Function

        ''' <summary>objectGUID ("{...}") or objectSid ("S-1-...") as text, from their bytes; "" when absent.</summary>
        Private Function IdentifierText(ByVal colProperties As ResultPropertyCollection, ByVal strName As String) As String
            IdentifierText = String.Empty
            If colProperties.Contains(strName) Then
                ' A value that is already text or some other non-byte type is returned as it is.
                If Not TypeOf colProperties(strName)(0) Is Byte() Then
                    IdentifierText = CStr(colProperties(strName)(0))
                ElseIf strName = "objectGUID" Then
                    ' Format "B" puts the GUID in braces, and ToUpper makes its hex digits
                    ' uppercase.
                    IdentifierText = New Guid(CType(colProperties(strName)(0), Byte())).ToString("B").ToUpper
                Else
                    ' Any byte attribute other than objectGUID is read as a binary SID starting at
                    ' offset 0.
                    IdentifierText = New System.Security.Principal.SecurityIdentifier(CType(colProperties(strName)(0), Byte()), 0).Value
                End If
            End If
        End Function

        ''' <summary>A date attribute as a Date (AD's generalized time "20240115093000.0Z"), or Null.</summary>
        Private Function DateValueOf(ByVal colProperties As ResultPropertyCollection, ByVal strName As String) As Object
            Dim strValue As String

            ' Null is the default, so an absent attribute leaves the Jet field empty.
            DateValueOf = DBNull.Value
            If colProperties.Contains(strName) Then
                If TypeOf colProperties(strName)(0) Is Date Then
                    DateValueOf = colProperties(strName)(0)
                Else
                    strValue = CStr(colProperties(strName)(0))
                    ' The first 14 characters hold yyyyMMddHHmmss. The fraction and "Z" are
                    ' dropped, the time is read as UTC and then converted to local time.
                    DateValueOf = Date.ParseExact(Left(strValue, 14), "yyyyMMddHHmmss", Globalization.CultureInfo.InvariantCulture, _
                                                  Globalization.DateTimeStyles.AssumeUniversal).ToLocalTime
                End If
            End If
        End Function

        Private Function Win32ErrorOf(ByVal ex As Exception) As Integer
            ' GetHRForException gives the HRESULT of the exception.
            Dim lngHResult As Integer = Marshal.GetHRForException(ex)

            ' HRESULT_FROM_WIN32 codes carry the Win32 error in their low word.
            If (lngHResult And &HFFFF0000) = &H80070000 Then
                ' Keeps the low 16 bits: &H8007052E gives &H52E, which is 1326.
                Win32ErrorOf = lngHResult And &HFFFF
            Else
                ' Other HRESULTs are returned whole, so the result can be negative.
                Win32ErrorOf = lngHResult
            End If
        End Function

        ''' <summary>Puts a text into a control of the caller's progress dialog.</summary>
        Private Sub SetWindowText(ByVal lngHWND As Integer, ByVal strText As String)
            Dim objControl As Control

            ' A zero handle means the caller gave no control for this text.
            If lngHWND = 0 Then Exit Sub
            objControl = Control.FromHandle(New IntPtr(lngHWND))
            ' Handles that are not Windows Forms controls of this process are skipped without
            ' error.
            If Not objControl Is Nothing Then objControl.Text = strText
        End Sub

#End Region

#Region "Jet files and error log"

        ''' <summary>Opens the Jet file, and on it an empty recordset of the table to add rows to.</summary>
        Private Function OpenTable(ByRef objConnection As Object, ByVal strDatabaseName As String, ByVal strTableName As String) As Object
            Dim objRecordset As Object

            ' The connection goes back through ByRef, so CloseTable can release it even if opening
            ' the recordset fails.
            objConnection = CreateObject("ADODB.Connection")
            objConnection.Provider = "Microsoft.Jet.OLEDB.4.0"
            objConnection.Open(strDatabaseName)
            objRecordset = CreateObject("ADODB.Recordset")
            ' "WHERE 1=2" returns no rows, only the table's fields, so AddNew can run without
            ' reading existing data. The values 1 and 3 are ADO's keyset cursor and optimistic
            ' lock.
            objRecordset.Open("SELECT * FROM [" & strTableName & "] WHERE 1=2", objConnection, 1, 3)
            OpenTable = objRecordset
        End Function

        Private Sub CloseTable(ByRef objRecordset As Object, ByRef objConnection As Object)
            ' Errors are ignored so that cleanup never raises, even on an error path whose objects
            ' are half open.
            On Error Resume Next
            If Not objRecordset Is Nothing Then
                ' State 1 is ADO's open state; only open objects are closed.
                If objRecordset.State = 1 Then objRecordset.Close()
            End If
            If Not objConnection Is Nothing Then
                If objConnection.State = 1 Then objConnection.Close()
            End If
            ' Both references are cleared through ByRef, so a second CloseTable on the same
            ' variables does nothing.
            objRecordset = Nothing
            objConnection = Nothing
        End Sub

        ''' <summary>Sets a field of the new row when the table has it; the tables of the parts differ.</summary>
        Private Sub PutField(ByVal objRecordset As Object, ByVal strFieldName As String, ByVal varValue As Object)
            Dim objField As Object

            ' Each call scans the fields in order and sets the first whose name matches, ignoring
            ' case. A name the table lacks is skipped silently.
            For Each objField In objRecordset.Fields
                If StrComp(objField.Name, strFieldName, CompareMethod.Text) = 0 Then
                    objField.Value = varValue
                    Exit For
                End If
            Next objField
        End Sub

        ''' <summary>
        ''' Keeps the error as LastEventCode and writes it to the log file and to tblError of the Jet
        ''' file, with the host as both its source and its target host.
        ''' </summary>
        Private Sub SetErrorInfo(ByVal strDBName As String, ByVal strHostName As String, ByVal strReportName As String, _
                                 ByVal strErrorItemName As String, ByVal lngErrorNumber As Integer, ByVal strErrorMessage As String, ByVal strFunctionName As String)
            ' Every failing step is skipped, so a missing tblError or Jet file still leaves
            ' LastEventCode set and the log line written.
            On Error Resume Next

            Dim objConnection As Object = Nothing
            Dim objRecordset As Object = Nothing

            m_lngLastEventCode = lngErrorNumber
            WriteToLog(lngErrorNumber, strErrorItemName & ": " & strErrorMessage, strFunctionName)
            ' A separate connection is opened for each error row, independent of any table the
            ' caller had open.
            objRecordset = OpenTable(objConnection, strDBName, "tblError")
            objRecordset.AddNew()
            PutField(objRecordset, "Src", strHostName)
            PutField(objRecordset, "TargetHost", strHostName)
            PutField(objRecordset, "ReportName", strReportName)
            PutField(objRecordset, "ErrorNumber", lngErrorNumber)
            PutField(objRecordset, "ErrorItemName", strErrorItemName)
            PutField(objRecordset, "ErrorMessage", strErrorMessage)
            objRecordset.Update()
            CloseTable(objRecordset, objConnection)
        End Sub

        Private Sub WriteToLog(ByVal lngErrorNumber As Integer, ByVal strErrorMessage As String, ByVal strFunctionName As String)
            On Error Resume Next

            Dim intFile As Integer

            ' Logging is off until ErrorLogFileName is set to a non-blank path.
            If Len(Trim(m_strErrorLogFileName)) = 0 Then Exit Sub
            intFile = FreeFile()
            FileOpen(intFile, m_strErrorLogFileName, OpenMode.Append)
            ' One appended line per error: local time, three spaces, module and function, three
            ' spaces, the error number, a tab and the message.
            PrintLine(intFile, Format(Now, "MM-dd-yyyy HH:mm:ss") & Space(3) & MODULE_NAME & "-" & strFunctionName & Space(3) & lngErrorNumber & vbTab & strErrorMessage)
            FileClose(intFile)
        End Sub

#End Region

    End Class

End Namespace
