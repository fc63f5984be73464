' Reads Active Directory objects over ADSI and prepares Group Policy Management (GPMC) COM objects
' for the rest of the AdHelper module. The ADSI helpers build LDAP or GC ADsPaths from a host name
' and a naming context. They open objects through ADsOpenObject, read attributes from its property
' cache, and run paged ADO searches through the ADsDSOObject provider. The GPMC helpers each
' create a fresh GPMgmt.GPM object, obtain one interface from it and release it on exit. Failures
' are reported as a False result plus a two-element varErrorInfo array (error number, text), and
' most paths also write to the log.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.DirectoryServices.AccountManagement
Imports System.DirectoryServices
Imports System.Windows.Forms
Imports GPMGMTLib

Namespace ActiveDirectory
    Partial Module AdHelper

        ''' <summary>
        ''' Returns True as soon as the object at host/DN has been opened and its attributes read,
        ''' even if individual attribute reads fail. Individual reads can fail because everything
        ''' below runs under On Error Resume Next. It returns False only when the DN is empty or the
        ''' open fails. The GUID and SID strings come from GetGUIDAndSIDAsStringOfDN rather than
        ''' from this object's own attribute reads. The optional logon-name outputs are filled only
        ''' for user objects.
        ''' </summary>
        Public Function GetObjectAttributesEx(strobjectDistinguishedName As String, strHostName As String, strUserName As String, strPassword As String, ByRef strObjectName As String, ByRef strObjectClass As String, ByRef strObjectGuid As String, ByRef strObjectSid As String, ByRef strObjectFqdn As String,
                                              ByRef lngGroupToken As Integer, ByRef varErrorInfo As Object, Optional ByRef strLogonName As String = "", Optional ByRef strPre2000LogonName As String = "", Optional ByRef strInitials As String = "") As Boolean
            ' Purpose:      Get common object attributes for a given directory object (user, group, computer, contact, OU) with Distinguished Name = strobjectDistinguishedName
            '               *** strobjectDistinguishedName should not contain double quotes (") or illegal characters (e.g. "\LF"), even when extracted with "EnumerateDirectoryPersist"
            '                   These double quotes must be deleted first or removed using an illegal character deletion Tool
            '                   Examples for strings with illegal characters:
            '                   "LDAP://My-domain.net/CN=Services,CN=Configuration,DC=child1DC=My-domain,DC=net"
            '                   "LDAP://My-domain.net/OU=myOU,DC=my-domain,DC=net"
            ' Inputs:       strobjectDistinguishedName, strHostName, strUserName, strPassword
            ' Outputs:      strName, strClass, strObjectGuid, strObjectSid, varErrorInfo
            ' Dependencies: Enumerate_Directory_Persist
            ' Result:       Get common object attrbutes By ADSI using Recordset
            Dim objADODBConnection As Object
            Dim abytSid() As Byte
            Dim lngIsUserGroup As Integer
            Dim strNtUserName As String
            Dim strNtDomainName As String
            Dim blnSidConverted As Boolean

            ' Under Resume Next, a failing Get leaves its target unchanged and execution
            ' continues. That is why each output is set to empty before it is read, and why Err is
            ' cleared before any Err.Number test. Control never reaches Proc_Err, because no GoTo
            ' points there.
            On Error Resume Next

            strNtDomainName = String.Empty
            strNtUserName = String.Empty
            ' Starts at zero so that non-group objects, or a failed primaryGroupToken read, report
            ' 0.
            lngGroupToken = 0

            If Not ISEmpty(strobjectDistinguishedName) Then

                Dim strADsPath = "LDAP://" & strHostName & "/" & GetValidDNSegment(strobjectDistinguishedName)

                Dim objADsADObject As Object

                ' OpenObject
                If ADsOpenObject(strADsPath, strUserName, strPassword, objADsADObject, varErrorInfo) Then

                    ' owner
                    objADsADObject.GetInfoEx(New Object() {"cn", "canonicalName", "primaryGroupToken", "ObjectSID", "initials", "userPrincipalName", "sAMAccountName"}, 0)
                    ' Discards any error from the batch load so that the canonicalName check below
                    ' sees only its own Get.
                    Err.Clear()

                    ' Clearing first matters here: if Get("cn") fails, the output stays empty
                    ' instead of keeping the caller's value, and the name fallback below is taken.
                    strObjectName = String.Empty
                    strObjectName = Trim$(objADsADObject.Get("cn"))                         ' Common name
                    ' An empty common name falls back to the ADSI Name property of the object.
                    If ISEmpty(strObjectName) Then
                        Err.Clear()
                        strObjectName = objADsADObject.name
                    End If

                    Err.Clear()
                    strObjectClass = String.Empty
                    strObjectClass = objADsADObject.Class                                   ' Typ: user, contact, computer, group

                    ' The class comparison is case-insensitive; only groups have primaryGroupToken
                    ' read.
                    If LCase$(strObjectClass) = "group" Then
                        lngGroupToken = objADsADObject.Get("primaryGroupToken")
                    End If

                    Err.Clear()
                    strObjectFqdn = String.Empty
                    strObjectFqdn = objADsADObject.Get("canonicalName")
                    ' When canonicalName cannot be read, the DN passed in is returned as the FQDN
                    ' instead.
                    If Err.Number Then
                        strObjectFqdn = strobjectDistinguishedName
                    End If

                    ' A GUID/SID failure does not fail this function. The error is logged and
                    ' varErrorInfo is reset to Nothing, so the caller does not see it.
                    If Not GetGUIDAndSIDAsStringOfDN(strHostName, strUserName, strPassword, strobjectDistinguishedName, strObjectGuid, strObjectSid, varErrorInfo) Then
                        If Not IsNothing(varErrorInfo) Then
                            WriteToLog(varErrorInfo(0), varErrorInfo(1), "mGlob-DataCom", "GetObjectAttributesEx")
                            varErrorInfo = Nothing
                        End If
                    End If


                    ' UPN, pre-Windows 2000 name and initials are read only for class "user". For
                    ' other classes, the optional outputs keep whatever the caller passed in.
                    If LCase$(strObjectClass) = "user" Then
                        Err.Clear()
                        strLogonName = String.Empty
                        strLogonName = Trim$(objADsADObject.Get("userPrincipalName"))
                        Err.Clear()
                        strPre2000LogonName = String.Empty
                        strPre2000LogonName = Trim$(objADsADObject.Get("sAMAccountName"))
                        Err.Clear()
                        strInitials = String.Empty
                        strInitials = Trim$(objADsADObject.Get("initials"))
                    End If

                    ' Handles objects whose common name is just the SID text, as it is for foreign
                    ' security principals. The raw objectSID bytes are resolved to an account
                    ' name, and the strObjectName output is overwritten.
                    If LCase$(strObjectName) = LCase$(strObjectSid) Then

                        ' Namen auslesen
                        abytSid = objADsADObject.Get("ObjectSID")
                        blnSidConverted = ConvertSIDToAccountName(abytSid, strNtDomainName, strNtUserName)

                        If blnSidConverted Then
                            strObjectName = strNtDomainName
                            strNtUserName = strNtUserName
                        Else

                            ' When the SID cannot be converted, msds-PrincipalName is loaded
                            ' explicitly and used as the name; under Resume Next a failure here
                            ' leaves the name unchanged.
                            objADsADObject.GetInfoEx(New Object() {"msds-PrincipalName"}, 0)
                            strObjectName = Trim$(objADsADObject.Get("msds-PrincipalName"))

                        End If

                    End If

                    ' Reached whenever ADsOpenObject succeeded, whatever happened in the attribute
                    ' reads above.
                    GetObjectAttributesEx = True

                End If
            End If

Proc_Exit:
            Exit Function

Proc_Err:
            WriteToLog(Err.Number, Err.Description, "mGlob-DataCom", "GetObjectAttributesEx")
            GetObjectAttributesEx = False
            Resume Proc_Exit

        End Function


        Public Function PrepareAdsPath(strHostName As String, strUserName As String, strPassword As String, strNamingContextName As String, strContainerPath As String, MonikerType As DirectoryConstants.MonikerType2, ByRef varErrorInfo As Object) As String
            ' Purpose:      Puts together an ADsPath from for an ADSI LDAP connection. If strContainerPath is empty the NamingContext is returned
            ' Inputs:       strHostName, strNamingcontextName, strContainerPath(without NamingContext part), MonikerType(enumMonikerType)
            ' Outputs:
            ' Dependencies: ADsOpenObject
            ' Result:       ADsPath of object
            Dim objRootDSE As Object = Nothing
            Dim strNamingContext As String
            Dim strPath As String
            Dim strADsPath, strErr, strLDAPMoniker As String
            Dim lngErr As Integer

            On Error GoTo Proc_Err

            If MonikerType = DirectoryConstants.MonikerType2.MonikerTypeLDAP Then
                strLDAPMoniker = "LDAP://"
            ElseIf MonikerType = DirectoryConstants.MonikerType2.MonikerTypeGC Then
                strLDAPMoniker = "GC://"
            Else
                strLDAPMoniker = "LDAP://"
            End If

            ' Create ADsPath via Root DSE
            strADsPath = strLDAPMoniker & strHostName & "/RootDSE"
            ' The RootDSE is always bound with the LDAP or GC moniker of the same host that the
            ' returned path will use.
            If ADsOpenObject(strADsPath, strUserName, strPassword, objRootDSE, varErrorInfo) Then

                ' Get value of input argument, which matches requested Default Naming Context name
                strNamingContext = objRootDSE.Get(strNamingContextName)

                ' A container path of only spaces counts as empty, so the bare naming context is
                ' returned.
                If ISEmpty(Trim$(strContainerPath)) Then
                    ' Path with default NamingContext
                    strPath = strLDAPMoniker & strHostName & "/" & strNamingContext
                Else
                    ' Path from  object IS in subcontainer
                    strPath = strLDAPMoniker & strHostName & "/" & strContainerPath & "," & strNamingContext
                End If

            End If

Proc_Exit:
            PrepareAdsPath = strPath
            Exit Function

Proc_Err:
            lngErr = Err.Number
            strErr = Err.Description

            WriteToLog(lngErr, strErr, "mGlob-DataCom", "PrepareAdsPath")
            Resume Proc_Exit

        End Function

        ''' <summary>
        ''' Replaces the caller's connection and recordset with new ones holding the search result;
        ''' the caller owns both afterwards. The next call closes them itself before reuse. The
        ''' query uses the ADSI SQL-less dialect "&lt;ADsPath&gt;;filter;attributes;scope". An
        ''' exception fills varErrorInfo with number and description, logs it and returns False. A
        ''' query that produces no recordset also returns False, but without error info.
        ''' </summary>
        Public Function EnumerateDirectoryPersistAdoRecordset(strADsPath As String, strUserName As String,
                                             strPassword As String, strLdapFilter As String, SearchScope As DirectoryConstants.SearchScope2, strAttributes As String,
                                    ByRef objAdoConnection As Object, ByRef objAdoRecordset As Object, ByRef varErrorInfo As Object) As Boolean
            ' Purpose:          Read the entries in a given directory by using Ldap filter with directory persistence
            ' Input:            strADsPath, as "LDAP://domain.com/cn=ManufactSchema"
            ' Output:           ArrayName
            ' Dependencies:     AdoConnect, AdoExecuteCommand, DisconnectADO
            Dim strErr As String
            Dim lngErr As Integer
            Dim objADOCommand As Object
            Dim strQuery As String
            Dim strSearchScopeText As String
            Dim blnSuccess As Boolean

            Try

                ' Any connection or recordset left over from an earlier call is closed before the
                ' ByRef variables are overwritten.
                If objAdoConnection IsNot Nothing Then CloseConnection(objAdoConnection)
                If objAdoRecordset IsNot Nothing Then CloseRecordset(objAdoRecordset, True)

                EnumerateDirectoryPersistAdoRecordset = False

                objAdoConnection = CreateObject("ADODB.Connection")
                objAdoConnection.Provider = "ADsDSOObject"
                ' Credentials are set only for a non-blank user name; otherwise the provider binds
                ' with the current security context.
                If Not ISEmpty(Trim(strUserName)) Then
                    objAdoConnection.Properties("User ID") = strUserName
                    objAdoConnection.Properties("Password") = strPassword
                    objAdoConnection.Properties("Encrypt Password") = True
                End If
                objAdoConnection.Properties("ADSI Flag") = 1S
                objAdoConnection.Open("Active Directory Provider")

                ' Setup ADO command parameters
                objADOCommand = CreateObject("ADODB.Command")
                objADOCommand.ActiveConnection = objAdoConnection
                ' A page size turns on paged searching, so result sets larger than the server's
                ' size limit are still returned in full.
                objADOCommand.Properties("Page Size") = 1000

                ' Query syntax: (;filter;attributes;scope)
                strQuery = "<" & strADsPath & ">"
                ' Define search scope of search query
                Select Case SearchScope
                    Case DirectoryConstants.SearchScope2.ADS_SCOPE_SUBTREE
                        strSearchScopeText = "subtree"
                    Case DirectoryConstants.SearchScope2.ADS_SCOPE_ONELEVEL
                        strSearchScopeText = "onelevel"
                    Case DirectoryConstants.SearchScope2.ADS_SCOPE_BASE
                        strSearchScopeText = "base"
                    ' Unknown scope values search the whole subtree.
                    Case Else
                        strSearchScopeText = "subtree"
                End Select

                ' Pumps window messages only when input is waiting, so the UI stays responsive
                ' around the blocking Execute without paying for DoEvents every time.
                If DirectoryConstants.GetInputState() <> 0 Then Application.DoEvents()

                ' Exec ADO query
                objADOCommand.CommandText = strQuery & ";" & strLdapFilter & ";" & strAttributes & ";" & strSearchScopeText
                objAdoRecordset = objADOCommand.Execute

                If DirectoryConstants.GetInputState() <> 0 Then Application.DoEvents()

                If Not objAdoRecordset Is Nothing Then
                    EnumerateDirectoryPersistAdoRecordset = True
                End If

                Exit Try


            Catch ex As Exception
                ' Inside a VB Catch block the Err object is set from the caught exception, so its
                ' number and description describe that exception.
                lngErr = Err.Number
                strErr = Err.Description

                varErrorInfo = New Object(1) {}
                varErrorInfo(0) = lngErr
                varErrorInfo(1) = strErr
                WriteToLog(lngErr, strErr, "mGlob-DataCom", "EnumerateDirectoryPersistAdoRecordset")
                EnumerateDirectoryPersistAdoRecordset = False

            Finally

                ' The result is copied in Finally so that the Exit Try path and the Catch path
                ' return the same way. The command object is released in either case, while the
                ' connection and recordset stay with the caller.
                blnSuccess = EnumerateDirectoryPersistAdoRecordset
                objADOCommand = Nothing
                objADOCommand = Nothing

            End Try

            Return blnSuccess

        End Function


        ''' <summary>
        ''' Returns an IGPMDomain bound to the given DNS domain; strHostName and lngDcFlag are
        ''' passed to GPM.GetDomain to choose the domain controller. An empty domain name returns
        ''' False without creating GPM and without filling varErrorInfo. On error, varErrorInfo(1)
        ''' carries the text from GetErrorMessage for strModuleDisplayName, not the raw Err
        ''' description.
        ''' </summary>
        Public Function GetGpmDomainObject(strDNSDomainName As String, strHostName As String, lngDcFlag As Integer, strModuleDisplayName As String,
                                       ByRef objGPMDomain As Object, ByRef varErrorInfo As Object) As Boolean
            ' Purpose:    Get GPM Domain Object
            ' Input:      lngDcFlag: Defined in  Tools, used in Group Policy Management, see GPMCDcFlagConstants
            '             GPMgmt.lib: https://msdn.microsoft.com/de-de/library/windows/desktop/bb510403(v=vs.85).aspx
            ' Result:     varDomain, False if error occurs, varErrorInfo

            Dim objGPM As Object
            Dim lngErr As Integer
            Dim strErr, strMessage As String

            On Error GoTo Proc_Err

            If Not ISEmpty(strDNSDomainName) Then

                objGPM = CreateObject("GPMgmt.GPM")

                ' Get an IGPMDomain with a specific a domain controller ("server.contoso.com").
                objGPMDomain = objGPM.GetDomain(strDNSDomainName, strHostName, lngDcFlag)

                GetGpmDomainObject = True

            End If

Proc_Exit:
            objGPM = Nothing
            Exit Function

Proc_Err:
            lngErr = Err.Number
            strErr = Err.Description

            WriteToLog(lngErr, strErr, "mGlob-DataCom", "GetGpmDomainObject")
            ' The user-facing text comes from GetErrorMessage, while the raw description is what
            ' goes to the log.
            strMessage = GetErrorMessage(lngErr, strModuleDisplayName)
            varErrorInfo = New Object(1) {}
            varErrorInfo(0) = lngErr
            varErrorInfo(1) = strMessage
            GetGpmDomainObject = False
            Resume Proc_Exit

        End Function

        ''' <summary>
        ''' Creates a GPM object only to obtain its IGPMConstants interface; the GPM object is
        ''' released on exit while the constants object stays with the caller. Errors use the same
        ''' logged, two-element varErrorInfo pattern as GetGpmDomainObject.
        ''' </summary>
        Public Function GetGpmcConstantsObject(strModuleDisplayName As String, ByRef objGpmConstants As Object, ByRef varErrorInfo As Object) As Boolean
            ' Purpose:    Get IGPMConstants object
            ' Result:     objGpmConstants, False if error occurs, varErrorInfo

            Dim objGpm As Object
            Dim lngErr As Integer
            Dim strErr, strMessage As String

            On Error GoTo Proc_Err


            ' Get an IGPMConstants interface.
            objGpm = CreateObject("GPMgmt.GPM")
            objGpmConstants = objGpm.GetConstants

            GetGpmcConstantsObject = True

Proc_Exit:
            objGpm = Nothing
            Exit Function

Proc_Err:
            lngErr = Err.Number
            strErr = Err.Description

            WriteToLog(lngErr, strErr, "mGlob-DataCom", "GetGpmcConstantsObject")
            strMessage = GetErrorMessage(lngErr, strModuleDisplayName)
            varErrorInfo = New Object(1) {}
            varErrorInfo(0) = lngErr
            varErrorInfo(1) = strMessage
            GetGpmcConstantsObject = False
            Resume Proc_Exit

        End Function

        ''' <summary>
        ''' Returns the forest's IGPMSitesContainer, with the domain, domain controller and DC flags
        ''' passed straight to GPM.GetSitesContainer. Errors are logged and returned as number plus
        ''' GetErrorMessage text.
        ''' </summary>
        Public Function GetGpmcSitesContainerObject(strForestDnsName As String, strDomainDNSName As String, strDomainControllerName As String,
                                                    lngDCFlags As Integer, strModuleDisplayName As String,
                                                    ByRef objGpmSitesContainer As Object, ByRef varErrorInfo As Object) As Boolean
            ' Purpose:    Get IGPMSitesContainer object
            ' Result:     objGpmSitesContainer, False if error occurs, varErrorInfo

            Dim objGpm As Object
            Dim lngErr As Integer
            Dim strErr, strMessage As String

            On Error GoTo Proc_Err


            ' Get the GPM object.
            objGpm = CreateObject("GPMgmt.GPM")

            ' Get the IGPMSitesContainer object for the forest.
            objGpmSitesContainer = objGpm.GetSitesContainer(strForestDnsName, strDomainDNSName, strDomainControllerName, lngDCFlags)

            GetGpmcSitesContainerObject = True

Proc_Exit:
            objGpm = Nothing
            Exit Function

Proc_Err:
            lngErr = Err.Number
            strErr = Err.Description

            WriteToLog(lngErr, strErr, "mGlob-DataCom", "GetGpmcSitesContainerObject")
            strMessage = GetErrorMessage(lngErr, strModuleDisplayName)
            varErrorInfo = New Object(1) {}
            varErrorInfo(0) = lngErr
            varErrorInfo(1) = strMessage
            GetGpmcSitesContainerObject = False
            Resume Proc_Exit

        End Function

        ''' <summary>
        ''' Works out the DNS domain name by binding RootDSE, reading defaultNamingContext, binding
        ''' that domain object and reading its canonicalName. Unlike the other helpers, errors are
        ''' not logged. varErrorInfo carries the raw Err description.
        ''' </summary>
        Public Function GetDnsDomainName(strHostName As String, strUserName As String, strPassword As String,
                                         ByRef strDNSDomainName As String, ByRef varErrorInfo As Object) As Boolean
            ' Purpose:      Get DNS domain-name
            ' Inputs:       ServerAdsPath
            ' Outputs:      DNSDomainname
            ' Result:       DNSDomainName and False if error occured
            Dim lngErr As Integer
            Dim strErr As String
            Dim strDomAdsPath As String
            Dim strTempDNSDomainName As String
            Dim objRootDSE As Object = Nothing
            Dim objADODomain As Object = Nothing

            On Error GoTo Proc_Err

            ' Cleared first so that every False path leaves an empty name rather than the caller's
            ' value.
            strDNSDomainName = String.Empty

            ' ***** DNSDomainname from RootDSE
            strDomAdsPath = "LDAP://" & strHostName & "/RootDSE"
            If ADsOpenObject(strDomAdsPath, strUserName, strPassword, objRootDSE, varErrorInfo) Then

                strDomAdsPath = "LDAP://" & strHostName & "/" & objRootDSE.Get("defaultNamingContext")
                If ADsOpenObject(strDomAdsPath, strUserName, strPassword, objADODomain, varErrorInfo) Then

                    objADODomain.GetInfoEx(New Object() {"canonicalName"}, 0)
                    strTempDNSDomainName = CStr(objADODomain.Get("canonicalName"))
                    ' A domain's canonicalName ends with "/", for example "corp.local/", so
                    ' dropping the last character gives "corp.local". An empty canonicalName makes
                    ' Left get length -1, which raises an error and ends up in Proc_Err.
                    strDNSDomainName = Left(strTempDNSDomainName, Len(strTempDNSDomainName) - 1)
                    GetDnsDomainName = True

                End If
            End If


Proc_Exit:
            objRootDSE = Nothing
            objADODomain = Nothing
            Exit Function


Proc_Err:
            lngErr = Err.Number
            strErr = Err.Description

            ' Both binds release their objects in Proc_Exit whether or not this handler ran.
            varErrorInfo = New Object(1) {}
            varErrorInfo(0) = lngErr
            varErrorInfo(1) = strErr

            GetDnsDomainName = False

            Resume Proc_Exit

        End Function

    End Module
End Namespace
