' Asks Active Directory over LDAP whether a computer is a Global Catalog, which site a domain
' controller belongs to, and which domain controllers hold the FSMO roles. Each routine opens
' directory objects through ADsOpenObject with the given user and domain, then climbs the tree
' through Parent links. Failures are logged with WriteToLog. The first two routines also return a
' two-element errinfo array of error number and description. The role routine reads its starting
' paths from the tblADEnum table over a database connection and merges role bits into a collection
' the caller supplies.
Imports ActiveDirectory

Namespace MelteRio
Partial Public Class Domain

#Region "private members"


    ''' <summary>
    ''' Returns a flag that determines whether a computer is a Global Catalog Server
    ''' </summary>
    ''' <param name="cn">name of computer</param>
    ''' <param name="user">user object for impersonations</param>
    ''' <param name="domain">domain object for impersonations</param>
    ''' <param name="isGlobalCatalog">receives True if the computer is a Global Catalog Server</param>
    Private Function IsComputerAGlobalCatalogServer(ByVal cn As String, ByVal user As String, ByVal domain As String, ByRef isGlobalCatalog As Boolean, ByRef errinfo As Object) As Boolean

        On Error GoTo errHandler
        ' Outputs are reset first, so any early exit or error leaves isGlobalCatalog False and the
        ' result False.
        isGlobalCatalog = False
        IsComputerAGlobalCatalogServer = False
        Dim obj As Object
        Dim dsObj As Object
        Dim dsStr As String
        Dim ADoptions As Integer
        Dim dsServer As String

        If Not ISEmpty(cn) Then
            dsStr = "LDAP://" & cn & "/RootDSE"
            If ADsOpenObject(dsStr, user, domain, dsObj, errinfo) Then
                ' On RootDSE, dsServiceName holds the distinguished name of this server's NTDS
                ' Settings object. It is rebuilt into a path bound to the same host.
                dsServer = dsObj.Get("dsServiceName")
                dsStr = "LDAP://" & cn & "/" & dsServer
                If ADsOpenObject(dsStr, user, domain, obj, errinfo) Then
                    ' GetInfoEx loads only the options attribute into the property cache before
                    ' Get reads it.
                    obj.GetInfoEx(New Object() {"options"}, 0)
                    ADoptions = obj.Get("options")

                    ' Bit 1 of options marks a Global Catalog. For example, options 5 gives 5 And
                    ' 1 = 1, so the result is True; options 4 gives 0, so the result is False.
                    If (ADoptions And 1) = 1 Then
                        isGlobalCatalog = True
                    Else
                        isGlobalCatalog = False
                    End If
                    ' True here means the query finished, and the answer is in isGlobalCatalog. A
                    ' True result with isGlobalCatalog False means the server was read and is not
                    ' a Global Catalog.
                    IsComputerAGlobalCatalogServer = True
                End If
            End If
        End If

exitFunction:
        Exit Function
errHandler:

        Dim errnumber As Integer = Err.Number
        Dim errdescription As String = Err.Description
        Call WriteToLog(errnumber, errdescription, "Domain", "IsComputerAGlobalCatalogServer for " & cn)
        IsComputerAGlobalCatalogServer = False
        ' errinfo becomes a two-slot array, number then description.
        ' InitializeFSMORoleInfoCollection reads it in that shape.
        errinfo = New Object(1) {}
        errinfo(0) = errnumber
        errinfo(1) = errdescription
        Resume exitFunction
    End Function

    ''' <summary>
    ''' Gets the site name of a computer
    ''' </summary>
    ''' <param name="cn">name of computer</param>
    ''' <param name="user">user object for impersonations</param>
    ''' <param name="domain">domain object for impersonations</param>
    ''' <param name="siteName">receives the name of the site</param>
    ''' <remarks>gets the siteName the Domain Controller belongs to.</remarks>
    Private Function GetSiteNameOfDomainController(ByVal cn As String, ByVal user As String, ByVal domain As String, ByRef siteName As String, ByRef errinfo As Object) As Boolean
        On Error GoTo errHandler

        Dim dcSiteOBJ As Object = Nothing
        Dim serverNtdsSettingsObj As Object
        Dim ServerObj As Object = Nothing
        Dim SitesObj As Object = Nothing
        Dim ServersObj As Object
        Dim somStr As String
        Dim siteDN As String

        ' siteName is cleared up front so callers never see a stale value when the result is
        ' False.
        siteName = String.Empty

        GetSiteNameOfDomainController = False
        If Not ISEmpty(cn) Then
            somStr = "LDAP://" & cn & "/RootDSE"
            If ADsOpenObject(somStr, user, domain, ServerObj, errinfo) Then
                Dim dsServer As String
                dsServer = ServerObj.Get("dsServiceName")
                somStr = "LDAP://" & cn & "/" & dsServer
                If ADsOpenObject(somStr, user, domain, serverNtdsSettingsObj, errinfo) Then
                    ' The parent of the NTDS Settings object is the server object, even though it
                    ' is stored in SitesObj. Each open must succeed before the next level is
                    ' tried.
                    siteDN = Trim(serverNtdsSettingsObj.Parent)
                    If ADsOpenObject(siteDN, user, domain, SitesObj, errinfo) Then
                        ' The server object's parent is the Servers container.
                        siteDN = Trim(SitesObj.Parent)
                        If ADsOpenObject(siteDN, user, domain, ServersObj, errinfo) Then
                            ' The Servers container's parent is the site itself, whose cn is the
                            ' site name returned below.
                            siteDN = Trim(ServersObj.Parent)
                            If ADsOpenObject(siteDN, user, domain, dcSiteOBJ, errinfo) Then
                                dcSiteOBJ.GetInfoEx(New Object() {"cn"}, 0)
                                siteName = dcSiteOBJ.Get("cn")
                                GetSiteNameOfDomainController = True
                            End If ' siteObj
                        End If ' ServersObj
                    End If ' siteObj
                End If ' serverNtdsSettingsObj
            End If ' Server
        End If 'ISEmpty(cn) 
exitFunction:
        ' References are released on both the success and the error path, because the error
        ' handler resumes here.
        dcSiteOBJ = Nothing
        serverNtdsSettingsObj = Nothing
        SitesObj = Nothing
        ServersObj = Nothing
        Exit Function
errHandler:

        Dim errnumber As Integer = Err.Number
        Dim errdescription As String = Err.Description
        Call WriteToLog(errnumber, errdescription, "Domain", "GetSiteNameOfDomainController for " & cn)
        GetSiteNameOfDomainController = False
        errinfo = New Object(1) {}
        errinfo(0) = errnumber
        errinfo(1) = errdescription
        Resume exitFunction
    End Function


    ''' <summary>
    ''' For each class name in arrClassesToQuery, looks up one stored ADsPath, follows its
    ''' fSMORoleOwner to the holder's server, and records a role bit under that server's DNS name in
    ''' res. Entries already in res are merged into, not replaced.
    ''' </summary>
    Private Function InitializeFSMORoleInfoCollection(ByVal connectHostName As String, ByVal domainName As String, ByVal user As String, ByVal domain As String, _
                                                        ByRef arrClassesToQuery As String(), _
                                                        ByRef res As Collection, _
                                                        ByRef errinfo As Object) As Boolean

        Dim FSMORoleFlags As Integer
        Dim rootdse As Object
        Dim dc As Object
        Dim dcSiteObj As Object = Nothing
        ' With Resume Next, a failing statement does not jump anywhere; execution continues with
        ' the next line. The key lookup further down depends on this to detect a missing key.
        On Error Resume Next

        Dim ProgressCurrentStep As Short
        Dim conADODB As Object = Nothing
        Dim rs As Object = Nothing
        Dim blnClosedSuccessfully As Boolean

        InitializeFSMORoleInfoCollection = False

        ' If the caller passes no collection, nothing is queried and the result stays False.
        If res Is Nothing = False Then ' do nothing if not initialized

            If OpenConnection(conADODB, connectHostName) Then

                Dim strQuery As String

                If IsNothing(arrClassesToQuery) = False Then

                    ' The array position of each class picks its role bit below, so the caller's
                    ' ordering matters.
                    For ProgressCurrentStep = 0 To UBound(arrClassesToQuery)

                        ' EndOfRecords is checked before each class, and once it is set the
                        ' remaining classes are skipped.
                        If EndOfRecords Then Exit For

                        Dim strDCADsPath As String
                        Dim strServerName As String
                        strDCADsPath = String.Empty
                        strServerName = String.Empty

                        strQuery = "SELECT [ADsPath] " & _
                        "from tblADEnum " & _
                        "WHERE [ClassName] = " & Quotes(arrClassesToQuery(ProgressCurrentStep)) & _
                                               "AND [HostName] = " & Quotes(domainName)

                        If DirectoryUtilities.OpenRecordSet(rs, strQuery, conADODB, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockReadOnly, DirectoryConstants.CursorLocation.adUseServer) Then
                            ' Only the first matching row is used. With no row the path stays
                            ' empty and this class is skipped.
                            If Not rs.EOF Then
                                strDCADsPath = Trim(rs("ADsPath").Value)
                            End If
                            blnClosedSuccessfully = True
                            DirectoryUtilities.CloseRecordset(rs, blnClosedSuccessfully)
                        End If

                        If ISEmpty(strDCADsPath) = False Then
                            If DirectoryUtilities.ADsOpenObject(strDCADsPath, user, domain, rootdse, errinfo) Then
                                Dim strDC_DCName As String
                                Dim strStep_DC_DCName As String

                                Dim strFSMORoleInfoObjectKey As String

                                ' fSMORoleOwner holds the distinguished name of the NTDS Settings
                                ' object of the domain controller that owns the role.
                                strServerName = Trim(rootdse.Get("fSMORoleOwner"))

                                strStep_DC_DCName = "LDAP://" & domainName & "/" & GetValidDNSegment(strServerName)

                                If ADsOpenObject(strStep_DC_DCName, user, domain, dc, errinfo) Then

                                    ' The NTDS Settings object's parent is the server object,
                                    ' which carries dnsHostName.
                                    strStep_DC_DCName = Trim(dc.Parent)
                                    If ADsOpenObject(strStep_DC_DCName, user, domain, dcSiteObj, errinfo) Then
                                        strDC_DCName = String.Empty
                                        dcSiteObj.GetInfoEx(New Object() {"dnsHostName"}, 0)
                                        strDC_DCName = Trim(dcSiteObj.Get("dnsHostName"))

                                        ' Positions 0 to 4 map to bits 1, 2, 4, 8 and 16, so each
                                        ' role occupies its own bit.
                                        Select Case ProgressCurrentStep
                                            Case 0
                                                FSMORoleFlags = 1
                                            Case 1
                                                FSMORoleFlags = 2
                                            Case 2
                                                FSMORoleFlags = 4
                                            Case 3
                                                FSMORoleFlags = 8
                                            Case 4
                                                FSMORoleFlags = 16
                                        End Select

                                        'store in collection
                                        Dim item As DataCollectorSettings

                                        strFSMORoleInfoObjectKey = String.Empty

                                        ' The key is lowercased so that differently cased
                                        ' spellings of one host merge into a single entry.
                                        strFSMORoleInfoObjectKey = LCase(strDC_DCName)

                                        If ISEmpty(strFSMORoleInfoObjectKey) = False Then

                                            ' The error is cleared so the lookup's own outcome can
                                            ' be read. Indexing a Collection by a missing key
                                            ' raises an error, which marks the key as new.
                                            Err.Clear()
                                            item = res(strFSMORoleInfoObjectKey)

                                            If Err.Number = 0 Then
                                                ' Roles accumulate by OR. For example, a controller
                                                ' found at positions 0 and 2 ends with 1 Or 4 = 5.
                                                item.FSMORoleFlags = item.FSMORoleFlags Or FSMORoleFlags
                                            Else
                                                item = New DataCollectorSettings

                                                item.DCName = strDC_DCName
                                                item.FSMORoleFlags = item.FSMORoleFlags Or FSMORoleFlags
                                                res.Add(item, strFSMORoleInfoObjectKey)
                                                item = Nothing
                                                ' The lookup error from the missing key is cleared
                                                ' so it does not affect later steps.
                                                Err.Clear()
                                            End If
                                        Else
                                            'nothing can be done here
                                            WriteToLog(CInt("-1"), "strFSMORoleInfoObjectKey is empty", "Domain", "InitializeFSMORoleInfoCollection-4")
                                        End If
                                    Else
                                        ' This logs what the failed open left in errinfo. The
                                        ' numbered suffix tells the log which open failed: -1 the
                                        ' stored path, -2 the role owner, -3 its server.
                                        WriteToLog(errinfo(0), CStr(errinfo(1)), "Domain", "InitializeFSMORoleInfoCollection-3")
                                    End If
                                Else
                                    WriteToLog(errinfo(0), CStr(errinfo(1)), "Domain", "InitializeFSMORoleInfoCollection-2")
                                End If
                            Else
                                WriteToLog(errinfo(0), CStr(errinfo(1)), "Domain", "InitializeFSMORoleInfoCollection-1")
                            End If
                        End If
                    Next
                    ' The result is True whenever res holds any entry, including entries that were
                    ' present before this call.
                    If res.Count <> 0 Then
                        InitializeFSMORoleInfoCollection = True
                    End If
                End If


                CloseConnection(conADODB)

            End If

        End If ' res Is Nothing 

exitFunction:
        ' Anything still open is closed here, so cleanup runs however the body was left.
        If rs Is Nothing = False Then
            blnClosedSuccessfully = True
            Call CloseRecordset(rs, blnClosedSuccessfully)
        End If
        If conADODB Is Nothing = False Then
            Call CloseConnection(conADODB)
        End If

        rootdse = Nothing
        dc = Nothing
        dcSiteObj = Nothing

        Exit Function
errHandler:
        WriteToLog(Err.Number, Err.Description, "Domain", "InitializeFSMORoleInfoCollection")

        InitializeFSMORoleInfoCollection = False
        Resume exitFunction
    End Function

#End Region

End Class
End Namespace
