' Builds the domain controller report: for each directory object listed in tblADEnum for the
' target host and class, it binds to that object's parent over LDAP, probes the controller (ping,
' global catalog, read-only flag, IP addresses, site, operating system) and appends rows to
' tblDomainDomainControllers in the report database. FSMO role ownership is fetched once, before
' the loop, into a keyed collection. Each controller is looked up there by its lower-cased DNS
' name, which decides how many rows it gets and which role names they carry. Errors go through On
' Error Resume Next, so risky calls are preceded by Err.Clear and followed by checks of Err.Number
' or of the ADsError code/description pair filled by the helpers. The progress dialog is updated
' throughout, and UI messages are pumped whenever input is pending.
Option Strict Off
Option Explicit On

Imports ActiveDirectory
Imports System.Windows.Forms

Namespace MelteRio
Partial Public Class Domain

    ''' <summary>
    ''' Reads tblADEnum and the FSMO data from databaseFile and writes report rows into reportFile.
    ''' Directory binds use userName and _password, while the IP address and operating system
    ''' queries use _connectAsUser with the same password. Every failure is logged or recorded
    ''' through SetErrorInfo rather than thrown, so the method always returns normally.
    ''' </summary>
    Private Sub CollectDomainControllerReport(ByVal databaseFile As String, ByVal reportFile As String, ByVal userName As String)

        Dim IsGC As Boolean
        Dim blnGotFSMOValues As Boolean
        Dim NumOfListedRoles As Short
        Dim PingReturnCode As Integer
        Dim conADs As Object
        Dim ADSIDcObject As Object = Nothing
        Dim TempString As String

        ' From here on a failing statement does not throw but continues at the next line. That is
        ' why Err.Clear appears before each call whose Err.Number is inspected afterwards; a stale
        ' error from an earlier line would otherwise look like a new failure.
        On Error Resume Next

        Dim IsROD As Boolean
        Dim Result As Boolean
        Dim DCColl As Collection
        Dim Role As Short
        Dim IPAddressCount As Short
        Dim ArrayIndex As Short
        Dim AllRoles As Integer
        Dim FsmoRoleFlagValue() As Integer
        Dim GCReturnCode As Integer
        Dim cnADO As Object
        Dim adoEVRENOConnection As Object
        Dim ADSIParentDomainObject As Object = Nothing
        Dim ADsOpenRecordSet1 As Object
        Dim adoRecordSet As Object
        Dim DomainFSMOObj As DataCollectorSettings
        Dim ADsConnectionString As String
        Dim DomainController As String
        Dim ConnectAsUser As String
        Dim FsmoRoleMapping() As String
        Dim ObjectName As String, FsmoRole As String, FQDName As String
        Dim ArrayIPAddrees() As String
        Dim GlobalCatalog As String, ROD As String, GCReturnString As String
        Dim OSName As String, OSVersionNumber As String, OSServicePack As String
        Dim SiteName As String
        Dim ADsError As Object = Nothing

        ' Five slots, indexes 0 to 4, one per FSMO role; the same index also selects the display
        ' name at the role Select Case further down.
        ReDim FsmoRoleMapping(4)
        ReDim FsmoRoleFlagValue(4)
        DCColl = New Collection
        ArrayIPAddrees = Nothing
        ROD = String.Empty
        cnADO = Nothing
        ADsOpenRecordSet1 = Nothing
        adoEVRENOConnection = Nothing
        adoRecordSet = Nothing

        objProcessingDlg.SetReportDescription("Collecting '" & GetReportName(_reportName) & "' report for '" & _domainName & "'")
        objProcessingDlg.SetReportItemDescription("Initializing...")

        ' Index i pairs with flag value 2^i, so the flags can be tested as bits of one integer.
        ' For example, a FSMORoleFlags value of 10 (8 + 2) matches indexes 1 and 3, the PDC
        ' emulator and the schema master.
        For Role = 0 To 4
            Select Case Role
                Case 0
                    FsmoRoleMapping(Role) = "RIDMasterFSMO"
                    FsmoRoleFlagValue(Role) = 1
                Case 1
                    FsmoRoleMapping(Role) = PdcEmulatorRoleName
                    FsmoRoleFlagValue(Role) = 2
                Case 2
                    FsmoRoleMapping(Role) = InfrastructureMasterRoleName
                    FsmoRoleFlagValue(Role) = 4
                Case 3
                    FsmoRoleMapping(Role) = SchemaMasterRoleName
                    FsmoRoleFlagValue(Role) = 8
                Case 4
                    FsmoRoleMapping(Role) = "DomainNamingMasterFSMO"
                    FsmoRoleFlagValue(Role) = 16
            End Select
        Next Role

        ' The cancel button is enabled before the slow directory and network work starts; the rest
        ' of the method only checks EndOfRecords, before opening the tables and on each loop pass.
        objProcessingDlg.SetReportItemDescription("Retrieving FSMO role owners...")
        objProcessingDlg.EnableCancelButton(True)

        ' Fills DCColl with DataCollectorSettings items for the role attributes named in
        ' FsmoRoleMapping. A failure here is only logged and the report continues; with an empty
        ' collection, every controller takes the no-FSMO-role branch later.
        If InitializeFSMORoleInfoCollection(databaseFile, _targetHostName, userName, _password, FsmoRoleMapping, DCColl, ADsError) = False Then
            If Not IsNothing(ADsError) Then
                DirectoryUtilities.WriteToLog(ADsError(0), ADsError(1), "Domain", "GetDomainDCProp-" & _targetHostName)
                ADsError = Nothing
            End If
        End If

        If Not (EndOfRecords) Then
            objProcessingDlg.SetReportItemDescription("Working...")
            'open "tblDomainDomainControllers" table
            If DirectoryUtilities.OpenConnection(adoEVRENOConnection, reportFile) Then
                ' The condition 1=2 matches no rows, so this opens an empty updatable recordset
                ' that serves only as the target for AddNew and Update.
                If DirectoryUtilities.OpenRecordSet(adoRecordSet, "Select * from tblDomainDomainControllers where 1=2", adoEVRENOConnection, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockOptimistic, DirectoryConstants.CursorLocation.adUseServer) Then
                    'open "tblADEnum" table
                    If DirectoryUtilities.OpenConnection(cnADO, databaseFile) Then
                        ' Selects the enumerated objects for this target host and class. The
                        ' recordset is forward-only and read-only because it is walked once with
                        ' MoveNext.
                        If DirectoryUtilities.OpenRecordSet(ADsOpenRecordSet1, "Select * from tblADEnum where [HostName] = " & DirectoryUtilities.Quotes(_targetHostName) & " And [ClassName] = " & DirectoryUtilities.Quotes(ClassName), cnADO, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockReadOnly, DirectoryConstants.CursorLocation.adUseServer) Then
                            ' RootDSE is bound first only to learn the domain's
                            ' defaultNamingContext, which names the domain object read next.
                            ADsConnectionString = "LDAP://" & _targetHostName & "/RootDSE"

                            If DirectoryConstants.GetInputState Then Application.DoEvents()
                            Err.Clear()
                            ' The helper reports success as a Boolean and fills ADsError on
                            ' failure; the else branch of each bind reads ADsError(0) and
                            ' ADsError(1) as code and description.
                            If DirectoryUtilities.ADsOpenObject(ADsConnectionString, userName, _password, conADs, ADsError) Then
                                If DirectoryConstants.GetInputState Then Application.DoEvents()
                                ADsConnectionString = Replace(ADsConnectionString, "RootDSE", "")
                                ADsConnectionString = ADsConnectionString & conADs.Get("defaultNamingContext")
                                If DirectoryConstants.GetInputState Then Application.DoEvents()
                                Err.Clear()
                                If DirectoryUtilities.ADsOpenObject(ADsConnectionString, userName, _password, conADs, ADsError) Then
                                    If DirectoryConstants.GetInputState Then Application.DoEvents()
                                    Err.Clear()
                                    ' GetInfoEx loads just these two attributes into the property
                                    ' cache. The Err.Clear calls around it and around each Get
                                    ' mean a missing attribute leaves its variable empty instead
                                    ' of stopping the method.
                                    conADs.GetInfoEx(New Object() {"dc", "canonicalName"}, 0)
                                    Err.Clear()
                                    Dim strDomainCN As String = String.Empty
                                    ' strDomainCN and strCanonicalName are read once and written
                                    ' unchanged into every row for every controller.
                                    strDomainCN = conADs.Get("dc")

                                    Err.Clear()
                                    Dim strCanonicalName As String = String.Empty
                                    strCanonicalName = conADs.Get("canonicalName")

                                    ' Stops at the end of the enumerated rows or as soon as
                                    ' EndOfRecords is set. DoEvents runs only when GetInputState
                                    ' reports pending input, which keeps the dialog responsive
                                    ' without pumping messages on every pass.
                                    Do While Not (EndOfRecords) And Not (ADsOpenRecordSet1.EOF)
                                        If DirectoryConstants.GetInputState Then Application.DoEvents()
                                        objProcessingDlg.SetReportItemDescription("Working...")
                                        ' ADsConnectionString is reused for each bind, so the
                                        ' error branches further down report the path of whichever
                                        ' bind failed last.
                                        ADsConnectionString = ADsOpenRecordSet1("adspath").Value
                                        If DirectoryUtilities.ADsOpenObject(ADsConnectionString, userName, _password, ADSIDcObject, ADsError) Then

                                            ' The enumerated object's parent is bound next; that
                                            ' parent supplies dnshostname and msDS-isRODC for the
                                            ' rest of this pass.
                                            ADsConnectionString = ADSIDcObject.Parent
                                            If DirectoryUtilities.ADsOpenObject(ADsConnectionString, userName, _password, ADSIParentDomainObject, ADsError) Then
                                                Err.Clear()
                                                ADSIParentDomainObject.GetInfoEx(New Object() {"dnshostname", "msDS-isRODC"}, 0)
                                                Err.Clear()
                                                DomainController = String.Empty
                                                ' The trimmed DNS name is used for the ping, GC, IP,
                                                ' site and OS calls. Lower-cased, it is also the key
                                                ' for the FSMO lookup.
                                                DomainController = Trim(ADSIParentDomainObject.Get("dnshostname"))
                                                objProcessingDlg.SetReportItemDescription("Processing: " & DomainController)
                                                FQDName = DomainController

                                                ' The ping runs only while blnGotFSMOValues is
                                                ' False. Once IsHostAvailable itself fails with an
                                                ' error, the flag is set, and later controllers skip
                                                ' the ping and keep whatever PingReturnCode was left
                                                ' from the previous check.
                                                If blnGotFSMOValues = False Then
                                                    Result = DirectoryUtilities.IsHostAvailable(FQDName, PingReturnCode, ADsError)

                                                    If Result = True Then
                                                        ' A positive code means the host did not answer. It
                                                        ' is logged and recorded as an error, and the
                                                        ' PingReturnCode <= 0 tests below then skip every
                                                        ' remote query for this controller.
                                                        If PingReturnCode > 0 Then
                                                            'server is not pingable
                                                            DirectoryUtilities.WriteToLog(PingReturnCode, "Ping status code", "Domain", "Ping " & FQDName)
                                                            DirectoryUtilities.SetErrorInfo(_errorSource, _hostName, FQDName, _reportName, "Bind to: " & FQDName, PingReturnCode, "Unable to connect to DC.", "Domain", GetReportName(_reportName))
                                                        End If
                                                    Else
                                                        If Not IsNothing(ADsError) Then
                                                            DirectoryUtilities.WriteToLog(ADsError(0), ADsError(1), "Domain", "Ping " & FQDName)
                                                            ADsError = Nothing
                                                            blnGotFSMOValues = True
                                                        End If
                                                    End If
                                                End If

                                                ' The per-controller outputs are reset at the top of
                                                ' each pass so values from the previous controller
                                                ' never reach this controller's rows.
                                                GlobalCatalog = String.Empty

                                                GCReturnCode = 0
                                                GCReturnString = String.Empty

                                                If PingReturnCode <= 0 Then
                                                    'attempt to retrieve gc property only if ping was successful
                                                    Err.Clear()
                                                    ' On success IsGC decides "Yes" or "No". On failure
                                                    ' the ADsError code and text are copied into
                                                    ' GCReturnCode and GCReturnString so they can be
                                                    ' tested after ADsError is cleared.
                                                    If IsComputerAGlobalCatalogServer(FQDName, userName, _password, IsGC, ADsError) Then
                                                        If IsGC = True Then
                                                            GlobalCatalog = "Yes"
                                                        Else
                                                            GlobalCatalog = "No"
                                                        End If
                                                    Else
                                                        If Not IsNothing(ADsError) Then
                                                            DirectoryUtilities.WriteToLog(ADsError(0), ADsError(1), "Domain", "GC check for " & FQDName)
                                                            GCReturnCode = ADsError(0)
                                                            GCReturnString = ADsError(1)
                                                            ADsError = Nothing
                                                        End If

                                                        ' Only the one code compared below is turned into
                                                        ' "No". Any other nonzero code leaves the column
                                                        ' empty and is recorded against this controller.
                                                        ' GCReturnCode is also used later to decide whether
                                                        ' the IP, site and OS queries run at all.
                                                        If GCReturnCode <> 0 Then
                                                            'check to insure that read was successful
                                                            If GCReturnCode = -2147463155 Then
                                                                'Check for GC error - this error indicates that GC is not available
                                                                GlobalCatalog = "No"
                                                            Else
                                                                GlobalCatalog = String.Empty
                                                                DirectoryUtilities.SetErrorInfo(_errorSource, _hostName, FQDName, _reportName, "Bind to: " & FQDName, GCReturnCode, GCReturnString, "Domain", GetReportName(_reportName))
                                                            End If
                                                        End If
                                                    End If
                                                    'end of checking gc property

                                                    Err.Clear()
                                                    ' If the Get raises, for example because the
                                                    ' attribute is absent from the cache, ROD stays
                                                    ' empty; otherwise it becomes "Yes" or "No". Without
                                                    ' a successful ping, both GlobalCatalog and ROD stay
                                                    ' empty.
                                                    IsROD = False
                                                    ROD = String.Empty
                                                    IsROD = ADSIParentDomainObject.Get("msDS-isRODC")
                                                    If Err.Number = 0 Then
                                                        If IsROD = True Then
                                                            ROD = "Yes"
                                                        Else
                                                            ROD = "No"
                                                        End If
                                                    End If
                                                End If

                                                'get operating system info for a domain controller
                                                ConnectAsUser = String.Empty
                                                ' These resets matter because the values are written
                                                ' into the rows even when the queries below are
                                                ' skipped.
                                                OSName = String.Empty
                                                OSVersionNumber = String.Empty
                                                OSServicePack = String.Empty
                                                Result = False
                                                SiteName = String.Empty
                                                ' -1 means no IP addresses. The row-building code
                                                ' treats ArrayIndex as the highest valid index into
                                                ' ArrayIPAddrees once GetIPAddressOfComputer has
                                                ' filled it.
                                                ArrayIndex = -1
                                                If Not IsNothing(ArrayIPAddrees) Then ArrayIPAddrees = Nothing
                                                If PingReturnCode <= 0 Then

                                                    ' The IP, site and OS queries run only when the host
                                                    ' answered the ping and the GC check did not end
                                                    ' with a code that IsCriticalErrorCode flags.
                                                    If DirectoryUtilities.IsCriticalErrorCode(GCReturnCode) = False Then
                                                        'get IP addresses of the target DCs
                                                        ConnectAsUser = _connectAsUser
                                                        ' An IP lookup failure is recorded with SetErrorInfo
                                                        ' but does not stop the site and OS queries.
                                                        ' ArrayIndex then stays -1 unless the helper set it.
                                                        Result = DirectoryUtilities.GetIPAddressOfComputer(FQDName, ConnectAsUser, _password, ArrayIPAddrees, ArrayIndex, ADsError)
                                                        If Result = False Then
                                                            If Not IsNothing(ADsError) Then
                                                                DirectoryUtilities.SetErrorInfo(_errorSource, _hostName, _
                                                                             FQDName, _reportName, "IP Address", ADsError(0), ADsError(1), "Domain", GetReportName(_reportName))
                                                                ADsError = Nothing
                                                            End If
                                                        End If
                                                        SiteName = String.Empty
                                                        ' A site lookup failure is only logged, and SiteName
                                                        ' stays empty in the rows.
                                                        If GetSiteNameOfDomainController(FQDName, userName, _password, SiteName, ADsError) = False Then
                                                            If Not IsNothing(ADsError) Then
                                                                DirectoryUtilities.WriteToLog(ADsError(0), ADsError(1), "Domain", "Site Name for " & FQDName)
                                                                ADsError = Nothing
                                                            End If
                                                        End If

                                                        ' Result is overwritten here, so the fallback below
                                                        ' depends only on this OS query, or on the False set
                                                        ' earlier when the remote queries were skipped.
                                                        Result = DirectoryUtilities.GetOperatingSystemProperties(FQDName, ConnectAsUser, _password, OSName, OSVersionNumber, OSServicePack, ADsError)
                                                        If Result = False Then
                                                            If Not IsNothing(ADsError) Then
                                                                DirectoryUtilities.WriteToLog(ADsError(0), ADsError(1), "Domain", "OS Properties for " & FQDName)
                                                                ADsError = Nothing
                                                            End If
                                                        End If

                                                    End If
                                                End If

                                                ' When the remote OS query failed or was skipped,
                                                ' the operating system name, version and service
                                                ' pack are read from the directory object's own
                                                ' attributes instead. Each read is guarded so a
                                                ' missing attribute leaves just that value empty.
                                                If Result = False Then
                                                    Err.Clear()
                                                    ADSIParentDomainObject.GetInfoEx(New Object() {"OperatingSystem", "OperatingSystemVersion", _
                                                                                               "operatingSystemServicePack"}, 0)
                                                    Err.Clear()
                                                    OSName = String.Empty
                                                    OSName = ADSIParentDomainObject.Get("OperatingSystem")
                                                    Err.Clear()
                                                    OSVersionNumber = String.Empty
                                                    OSVersionNumber = ADSIParentDomainObject.Get("OperatingSystemVersion")
                                                    Err.Clear()
                                                    OSServicePack = String.Empty
                                                    OSServicePack = ADSIParentDomainObject.Get("operatingSystemServicePack")

                                                End If

                                                ObjectName = String.Empty
                                                FsmoRole = String.Empty

                                                ' The DNS name is lower-cased so it matches the FSMO
                                                ' collection key whatever case the directory
                                                ' returned.
                                                ObjectName = CStr(LCase((DomainController)))

                                                If Not (DirectoryUtilities.ISEmpty(ObjectName)) Then
                                                    'Try to find the key in the collection
                                                    Err.Clear()
                                                    ' Indexing a Collection with a missing key raises an
                                                    ' error; under Resume Next, Err.Number = 0 is what
                                                    ' tells an FSMO role holder apart from any other
                                                    ' controller.
                                                    DomainFSMOObj = CType(DCColl(ObjectName), DataCollectorSettings)
                                                    If Err.Number = 0 Then
                                                        'the key exists

                                                        AllRoles = DomainFSMOObj.FSMORoleFlags

                                                        ' The loop bound is 4, or ArrayIndex when that is
                                                        ' larger, so a role holder gets at least five rows.
                                                        ' With two IPs (ArrayIndex = 1), for example, it
                                                        ' still gets five rows: IPs in rows 0 and 1, and
                                                        ' rows 2 to 4 have an empty IP.
                                                        If ArrayIndex >= 0 Then
                                                            If _
                                                                UBound(FsmoRoleFlagValue) >= ArrayIndex Then
                                                                NumOfListedRoles = UBound(FsmoRoleFlagValue)
                                                            ElseIf ArrayIndex > UBound(FsmoRoleFlagValue) Then
                                                                NumOfListedRoles = ArrayIndex
                                                            End If
                                                        Else
                                                            NumOfListedRoles = UBound(FsmoRoleFlagValue)
                                                        End If

                                                        ' Each row pairs position Role with the IP at the
                                                        ' same position and with role Role if that bit is
                                                        ' set. For example, with AllRoles = 3 and two IPs,
                                                        ' row 0 gets the first IP and "RID Master", row 1
                                                        ' the second IP and "PDC Emulator", and rows 2 to 4
                                                        ' get neither.
                                                        For Role = 0 To NumOfListedRoles
                                                            'insert each row into "tblDomainDomainControllers" w/ gc property
                                                            TempString = String.Empty

                                                            ' With no IP addresses (ArrayIndex = -1), TempString
                                                            ' stays empty on every row.
                                                            If ArrayIndex >= 0 Then
                                                                If Role > ArrayIndex Then
                                                                    TempString = String.Empty
                                                                Else
                                                                    TempString = ArrayIPAddrees(Role)
                                                                End If
                                                            End If

                                                            'add FSMO role info right away
                                                            If (AllRoles And FsmoRoleFlagValue(Role)) = FsmoRoleFlagValue(Role) Then
                                                                ' Match found.
                                                                Select Case Role
                                                                    ' These display names follow the index order of
                                                                    ' FsmoRoleFlagValue built at the top, so a change to
                                                                    ' one ordering must be matched in the other.
                                                                    Case 0
                                                                        FsmoRole = "RID Master"
                                                                    Case 1
                                                                        FsmoRole = "PDC Emulator"
                                                                    Case 2
                                                                        FsmoRole = "Infrastructure Master"
                                                                    Case 3
                                                                        FsmoRole = "Schema Master"
                                                                    Case 4
                                                                        FsmoRole = "Domain Naming Master"
                                                                    Case Else
                                                                        FsmoRole = String.Empty
                                                                End Select
                                                            Else
                                                                FsmoRole = String.Empty
                                                            End If
                                                            Err.Clear()
                                                            ' Under Resume Next, a failed Update is detected
                                                            ' through Err.Number. The pending row is then
                                                            ' cancelled so the next AddNew starts from a clean
                                                            ' edit buffer.
                                                            adoRecordSet.AddNew()
                                                            adoRecordSet("DomainName") = _domainName
                                                            adoRecordSet("HostName") = _hostName
                                                            adoRecordSet("TargetHostName") = _targetHostName
                                                            adoRecordSet("Object Name") = strDomainCN
                                                            adoRecordSet("Fully qualified domain name of object") = strCanonicalName
                                                            adoRecordSet("Domain controller") = DomainController
                                                            adoRecordSet("Global Catalog") = GlobalCatalog
                                                            adoRecordSet("Read-Only Domain Controller") = ROD
                                                            adoRecordSet("FSMO role(s)") = FsmoRole
                                                            adoRecordSet("Site Name") = SiteName
                                                            adoRecordSet("IP Address") = TempString
                                                            adoRecordSet("Operating System") = OSName & Space(1) & OSVersionNumber
                                                            adoRecordSet("Service Pack") = OSServicePack
                                                            adoRecordSet.Update()
                                                            If Err.Number <> 0 Then
                                                                DirectoryUtilities.WriteToLog(Err.Number, Err.Description, "Domain", GetReportName(_reportName))
                                                                adoRecordSet.CancelUpdate()
                                                            End If
                                                            Err.Clear()

                                                        Next Role
                                                    Else

                                                        ' A controller with no FSMO roles gets one row per
                                                        ' IP address. FsmoRole is still the empty string set
                                                        ' before the lookup.
                                                        If ArrayIndex >= 0 Then

                                                            ' Walks the whole array from LBound to UBound
                                                            ' instead of relying on ArrayIndex.
                                                            For IPAddressCount = LBound(ArrayIPAddrees) To UBound(ArrayIPAddrees)

                                                                Err.Clear()
                                                                adoRecordSet.AddNew()

                                                                adoRecordSet("DomainName") = _domainName
                                                                adoRecordSet("HostName") = _hostName
                                                                adoRecordSet("TargetHostName") = _targetHostName
                                                                adoRecordSet("Object Name") = strDomainCN
                                                                adoRecordSet("Fully qualified domain name of object") = strCanonicalName
                                                                adoRecordSet("Domain controller") = DomainController
                                                                adoRecordSet("Global Catalog") = GlobalCatalog

                                                                adoRecordSet("Read-Only Domain Controller") = ROD
                                                                adoRecordSet("FSMO role(s)") = FsmoRole
                                                                adoRecordSet("Site Name") = SiteName
                                                                adoRecordSet("IP Address") = ArrayIPAddrees(IPAddressCount)
                                                                adoRecordSet("Operating System") = OSName & Space(1) & OSVersionNumber
                                                                adoRecordSet("Service Pack") = OSServicePack
                                                                adoRecordSet.Update()
                                                                If Err.Number <> 0 Then
                                                                    DirectoryUtilities.WriteToLog(Err.Number, Err.Description, "Domain", GetReportName(_reportName))
                                                                    adoRecordSet.CancelUpdate()
                                                                End If
                                                            Next IPAddressCount

                                                        Else
                                                            ' With no IP addresses, a single row is written and
                                                            ' its IP Address field is set to Nothing instead of
                                                            ' an empty string.
                                                            Err.Clear()
                                                            adoRecordSet.AddNew()
                                                            adoRecordSet("DomainName") = _domainName
                                                            adoRecordSet("HostName") = _hostName
                                                            adoRecordSet("TargetHostName") = _targetHostName
                                                            adoRecordSet("Object Name") = strDomainCN
                                                            adoRecordSet("Fully qualified domain name of object") = strCanonicalName
                                                            adoRecordSet("Domain controller") = DomainController
                                                            adoRecordSet("Global Catalog") = GlobalCatalog
                                                            adoRecordSet("Read-Only Domain Controller") = ROD
                                                            adoRecordSet("FSMO role(s)") = FsmoRole
                                                            adoRecordSet("Site Name") = SiteName
                                                            adoRecordSet("IP Address") = Nothing
                                                            adoRecordSet("Operating System") = OSName & Space(1) & OSVersionNumber
                                                            adoRecordSet("Service Pack") = OSServicePack
                                                            adoRecordSet.Update()
                                                            If Err.Number <> 0 Then
                                                                DirectoryUtilities.WriteToLog(Err.Number, Err.Description, "Domain", GetReportName(_reportName))
                                                                adoRecordSet.CancelUpdate()
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            Else
                                                ' Failure to bind the parent is recorded, and the
                                                ' loop moves on to the next enumerated row.
                                                DirectoryUtilities.SetErrorInfo(_errorSource, _hostName, _targetHostName, _reportName, "Bind to: " & ADsConnectionString, ADsError(0), ADsError(1), "Domain", GetReportName(_reportName))
                                            End If
                                        Else
                                            ' When the enumerated object itself cannot be bound,
                                            ' the error is recorded. A code that
                                            ' IsCriticalErrorCode flags ends the whole loop;
                                            ' otherwise ADsError is cleared and processing
                                            ' continues with the next row.
                                            DirectoryUtilities.SetErrorInfo(_errorSource, _hostName, _targetHostName, _reportName, "Bind to: " & ADsConnectionString, ADsError(0), ADsError(1), "Domain", GetReportName(_reportName))
                                            If DirectoryUtilities.IsCriticalErrorCode(ADsError(0)) = True Then Exit Do
                                            If Not IsNothing(ADsError) Then ADsError = Nothing
                                        End If
                                        ' The recordset advances on every pass, whether or not the
                                        ' binds succeeded, so a failing row is never retried.
                                        ADsOpenRecordSet1.MoveNext()
                                    Loop
                                Else
                                    ' The domain object from defaultNamingContext could not be
                                    ' bound. No rows are written for any controller.
                                    DirectoryUtilities.SetErrorInfo(_errorSource, _hostName, _targetHostName, _reportName, "Bind to: " & ADsConnectionString, ADsError(0), ADsError(1), "Domain", GetReportName(_reportName))
                                End If
                            Else
                                ' RootDSE could not be bound, so the naming context is unknown and
                                ' no rows are written.
                                DirectoryUtilities.SetErrorInfo(_errorSource, _hostName, _targetHostName, _reportName, "Bind to: " & ADsConnectionString, ADsError(0), ADsError(1), "Domain", GetReportName(_reportName))
                            End If
                            ' Each connection and recordset is closed at the nesting level where
                            ' it was opened, inner ones first.
                            Call DirectoryUtilities.CloseRecordset(ADsOpenRecordSet1, True)
                        End If
                        Call DirectoryUtilities.CloseConnection(cnADO)
                    End If
                    Call DirectoryUtilities.CloseRecordset(adoRecordSet, True)
                End If
                Call DirectoryUtilities.CloseConnection(adoEVRENOConnection) 'close "tblDomainDomainControllers" table
            End If
        End If

        'clean-up tasks

        If Not (DCColl Is Nothing) Then
            ' A VB Collection is one-based, so removing item 1 until Count is zero empties it
            ' whatever its size.
            Do While DCColl.Count <> 0
                DCColl.Remove(1)
            Loop
        End If
        DCColl = Nothing

        If Not (IsNothing(FsmoRoleMapping)) Then
            ' Clears the role attribute names in the array before the method returns.
            Array.Clear(FsmoRoleMapping, 0, FsmoRoleMapping.Length)
        End If
        If Not (IsNothing(ADsError)) Then ADsError = Nothing
        ' The cleanup closes again any handle still set, so a connection or recordset left open on
        ' an early-exit path is released too.
        If ADsOpenRecordSet1 IsNot Nothing Then
            DirectoryUtilities.CloseRecordset(ADsOpenRecordSet1, True)
        End If
        If cnADO IsNot Nothing Then
            DirectoryUtilities.CloseConnection(cnADO)
        End If
        If adoRecordSet IsNot Nothing Then
            DirectoryUtilities.CloseRecordset(adoRecordSet, True)
        End If
        If adoEVRENOConnection IsNot Nothing Then
            DirectoryUtilities.CloseConnection(adoEVRENOConnection)
        End If
        If Not (IsNothing(ArrayIPAddrees)) Then ArrayIPAddrees = Nothing

        ' Drops the references to the COM directory objects from the last bind so they are
        ' released when the method ends.
        conADs = Nothing
        ADSIParentDomainObject = Nothing
        ADSIDcObject = Nothing
    End Sub


End Class

End Namespace
