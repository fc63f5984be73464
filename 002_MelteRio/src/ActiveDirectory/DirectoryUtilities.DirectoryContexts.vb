Option Strict Off
Option Explicit On

Imports System.DirectoryServices.AccountManagement
Imports System.DirectoryServices
Imports System.DirectoryServices.ActiveDirectory

Namespace ActiveDirectory
Partial Friend Module AdHelper

#Region " Public Method GetDomainDNSName "

    ''' <summary>
    ''' Late-bound under Option Strict Off: binds to rootDSE with ADsOpenObject, reads
    ''' defaultNamingContext, binds to that domain root, loads canonicalName and drops its final
    ''' character. For example, a canonicalName of "corp.example.com/" yields "corp.example.com". If
    ''' either bind fails or an exception is caught, the function value is never assigned, so the
    ''' caller receives Nothing.
    ''' </summary>
    Public Function GetDomainDNSName(ByVal strHostName As String, _
                                      ByVal strUserName As String, _
                                      ByVal strPassword As String) As String

        Dim strADsPath As String
        ' Filled by ADsOpenObject. Index 0 holds the error number and index 1 the description, as
        ' the two logging calls read them.
        Dim adoError As Object

        Dim objRootEntry As Object = Nothing
        Dim objDirectoryEntry As Object = Nothing
        Dim strTemp As String = ""

        Try
            strADsPath = "LDAP://" & strHostName & "/RootDSE"
            If ADsOpenObject(strADsPath, strUserName, strPassword, objRootEntry, adoError) Then

                strADsPath = Replace(strADsPath, "/RootDSE", String.Empty) & _
                              "/" & objRootEntry.Get("defaultNamingContext")
                If ADsOpenObject(strADsPath, strUserName, strPassword, objDirectoryEntry, adoError) Then

                    ' canonicalName is a constructed attribute that is not in the default property
                    ' cache, so GetInfoEx has to load it before Get can read it.
                    objDirectoryEntry.GetInfoEx(New Object() {"canonicalName"}, 0)
                    strTemp = objDirectoryEntry.Get("canonicalName")
                    ' An empty value would make the length argument -1, which Left rejects. The
                    ' Catch then logs that and leaves the result unassigned.
                    strTemp = Left(strTemp, Len(strTemp) - 1)

                    GetDomainDNSName = strTemp

                Else
                    WriteToLog(CInt(adoError(0)), CStr(adoError(1)), "mGlob-DataCom", "GetDomianDNSName")
                End If

            Else
                WriteToLog(CInt(adoError(0)), CStr(adoError(1)), "mGlob-DataCom", "GetDomianDNSName")
            End If
        Catch ex As Exception
            ' Inside a Catch block, VB fills the Err object from the caught exception, so
            ' Err.Number and Err.Description describe ex.
            WriteToLog(Err.Number, Err.Description, "mGlob-DataCom", "GetDomianDNSName")
            Exit Function
        Finally
            objRootEntry = Nothing
            objDirectoryEntry = Nothing
        End Try
    End Function

#End Region

#Region " Public Method GetDomainControllerProperties "

    ''' <summary>
    ''' Reads one rootDSE attribute of the named domain controller as a string, for example
    ''' strPropertyName "dnsHostName". It returns Nothing when strDCName is empty, when the
    ''' attribute is absent, or when any exception occurs. A multi-valued attribute exposes an array
    ''' through Value, which CStr cannot convert, so that case also ends in the Catch.
    ''' </summary>
    Public Function GetDomainControllerProperties(ByVal strDCName As String, _
                                                  ByVal strUserName As String, _
                                                  ByVal strPassWord As String, _
                                                  ByVal strPropertyName As String) As String


        Dim strDomainControllerProperties As String = Nothing
        Dim objDirectoryEntry As DirectoryEntry = Nothing
        Dim strADsPath As String = String.Empty

        Try
            If Not String.IsNullOrEmpty(strDCName) Then

                strADsPath = "LDAP://" & strDCName & "/rootDSE"

                ' The Boolean result is ignored. The Nothing check below is the actual guard.
                ' Creating the DirectoryEntry does not contact the server, so a failed bind first
                ' appears at the Properties access and is handled by the Catch.
                OpenDirectoryEntryObject(strADsPath, _
                                         strUserName, _
                                         strPassWord, _
                                         AuthenticationTypes.Secure, _
                                         objDirectoryEntry)

                If Not objDirectoryEntry Is Nothing Then
                    If objDirectoryEntry.Properties.Contains(strPropertyName) Then
                        strDomainControllerProperties = CStr(objDirectoryEntry.Properties(strPropertyName).Value)
                    Else
                        WriteToLog(Err.Number, "Property name doesn't exists. " & _
                                   "Propertyname =" & strPropertyName & _
                                   "DC Name = " & strDCName, _
                                   "mGlob-DataCom", "GetDomainControllerProperties")

                    End If

                End If
            End If
            Return strDomainControllerProperties
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "mGlob-DataCom", "GetDomainControllerProperties")
            Return Nothing
        Finally
            ' Finally runs after the Return expression has been evaluated, so the value has
            ' already been read before the entry is disposed.
            If Not objDirectoryEntry Is Nothing Then
                objDirectoryEntry.Dispose()
            End If
            strADsPath = String.Empty
        End Try
    End Function

#End Region

#Region " WRITE DB FUNCTIONS "

    Public Function EnumerateDirectoryStructure( _
                        ByVal strRootADsPath As String, _
                        ByVal strHostName As String, _
                        ByVal strDomainName As String, _
                        ByVal strUserName As String, _
                        ByVal strPassword As String, _
                        ByVal strObjectClassName As String, _
                        ByVal strLDAPFilter As String, _
                        ByVal scope As SearchScope, _
                        ByVal strEnumerationDBName As String, _
                        ByVal strReportID As String) As Boolean

        ' Any failure outside a row write is recorded through SetErrorInfo, and Resume Next continues at the following
        ' statement. A failed bind, search or row therefore does not end the run, and the function
        ' still reaches Return True.
        On Error GoTo errHandler

        Dim strSql As String
        Dim strName As String
        Dim strDistinguishedName As String
        Dim strADsPath As String
        Dim objConnection As Object = Nothing
        Dim objRecordset As Object = Nothing
        Dim objRootEntry As DirectoryEntry = Nothing
        Dim objDirectorySearcher As DirectorySearcher = Nothing
        Dim objResultCollection As SearchResultCollection
        Dim objResult As SearchResult
        Dim strDefaultNameContext As String = String.Empty

        ' If the chosen naming context comes back empty, strADsPath keeps the rootDSE path, and
        ' the later search starts there.
        If String.IsNullOrEmpty(strRootADsPath) Then
            strADsPath = "LDAP://" & strHostName & "/rootDSE"

            'Get defaultNamingContext
            If OpenDirectoryEntryObject(strADsPath, _
                                        strUserName, _
                                        strPassword, _
                                        AuthenticationTypes.Secure, _
                                        objRootEntry) Then

                If strObjectClassName = "Site" OrElse _
                   strObjectClassName = "DomainNamingMasterFSMO" Then
                    strDefaultNameContext = objRootEntry.Properties.Item("configurationNamingContext")(0).ToString()
                ElseIf strObjectClassName = "SchemaMasterFSMO" Then
                    strDefaultNameContext = objRootEntry.Properties.Item("schemaNamingContext")(0).ToString()
                Else
                    strDefaultNameContext = objRootEntry.Properties.Item("defaultNamingContext")(0).ToString()
                End If

                If Not String.IsNullOrEmpty(strDefaultNameContext) Then

                    strADsPath = "LDAP://" & strHostName & "/" & strDefaultNameContext

                    ' The rootDSE entry is closed here because objRootEntry is reused below for
                    ' the search root.
                    objRootEntry.Close()
                    objRootEntry.Dispose()
                End If

            End If
        Else
            ' The test is case-sensitive and matches "LDAP:" anywhere in the string. Only paths
            ' without it get the host prefix.
            If Not strRootADsPath.Contains("LDAP:") Then
                strADsPath = ("LDAP://" & strHostName & "/" & strRootADsPath)
            Else
                strADsPath = strRootADsPath
            End If
        End If

        If OpenConnection(objConnection, strEnumerationDBName) Then
            ' The condition 1=2 matches no rows. The recordset only supplies the table's columns
            ' and an updatable cursor for AddNew.
            strSql = "SELECT * FROM tblADEnum WHERE 1=2"
            ' A server-side, forward-only cursor with optimistic locking is enough to append rows
            ' one at a time with AddNew and Update.
            If OpenRecordSet(objRecordset, _
                             strSql, _
                             objConnection, _
                             DirectoryConstants.CursorType.adOpenForwardOnly, _
                             DirectoryConstants.LockType.adLockOptimistic, _
                             DirectoryConstants.CursorLocation.adUseServer) Then

                If OpenDirectoryEntryObject(strADsPath, _
                                            strUserName, _
                                            strPassword, _
                                            AuthenticationTypes.Secure, _
                                            objRootEntry) Then

                    ' Only the four attributes read in the loop below are requested from the
                    ' server.
                    If EVRENOManager60.Support.Common.OpenDirectorySearcher(objRootEntry, _
                                             scope, _
                                             New String() {"distinguishedName", "name", "cn", "ADsPath"}, _
                                             strLDAPFilter, _
                                             objDirectorySearcher) Then

                        ' Err is cleared first so the check after FindAll reflects the search
                        ' alone and not an earlier statement.
                        Err.Clear()
                        objResultCollection = objDirectorySearcher.FindAll()

                        If Err.Number = 0 Then
                            If Not objResultCollection Is Nothing Then

                                For Each objResult In objResultCollection
                                    ' A Nothing entry ends the loop. Any results after it are not
                                    ' written.
                                    If objResult Is Nothing Then Exit For
                                    Err.Clear()
                                    strName = String.Empty
                                    ' cn is preferred over name. If neither attribute is present,
                                    ' the row is written with an empty name.
                                    If objResult.Properties.Contains("cn") Then
                                        strName = Convert.ToString(objResult.Properties("cn")(0))
                                    ElseIf objResult.Properties.Contains("name") Then
                                        strName = Convert.ToString(objResult.Properties("name")(0))
                                    End If

                                    ' If reading cn left an error set, the name attribute is read
                                    ' in its place.
                                    If Err.Number <> 0 Then
                                        strName = Convert.ToString(objResult.Properties("name")(0))
                                    End If

                                    strDistinguishedName = String.Empty
                                    If objResult.Properties.Contains("distinguishedName") Then
                                        strDistinguishedName = Convert.ToString(objResult.Properties("distinguishedName")(0))
                                    End If

                                    ' strADsPath now holds each result's own path. Any error text
                                    ' the handler writes after this point names the current result
                                    ' rather than the search root.
                                    strADsPath = String.Empty
                                    If objResult.Properties.Contains("ADsPath") Then
                                        strADsPath = Convert.ToString(objResult.Properties("ADsPath")(0))
                                    End If

                                    Err.Clear()
                                    ' Switching to Resume Next keeps a failed row write out of
                                    ' errHandler. The row error is logged with the LDAP filter as
                                    ' context, and the loop moves on to the next result.
                                    On Error Resume Next

                                    objRecordset.AddNew()
                                    objRecordset("HostName") = strHostName
                                    objRecordset("DistinguishedName") = strDistinguishedName
                                    objRecordset("Name") = strName
                                    objRecordset("ADsPath") = strADsPath
                                    objRecordset("ClassName") = strObjectClassName
                                    ' Every row gets the constant 1 in this column, whatever the
                                    ' class or host.
                                    objRecordset("Enumerator ID") = 1
                                    objRecordset.Update()
                                    If Err.Number <> 0 Then
                                        WriteToLog(Err.Number, _
                                                   Err.Description, _
                                                   "mGlob-DataCom", _
                                                   strLDAPFilter)
                                        ' CancelUpdate discards the partly filled pending row so
                                        ' the next AddNew starts from a clean record.
                                        objRecordset.CancelUpdate()
                                    End If
                                    ' Restores the general handler for the rest of the loop and
                                    ' the cleanup below.
                                    On Error GoTo errHandler
                                Next
                            End If
                        Else
                            ' Reached when FindAll leaves an error number set. The failure is
                            ' recorded against strReportID with the search root in the message.
                            SetErrorInfo(strEnumerationDBName, _
                                         strHostName, _
                                         strHostName, _
                                         strReportID, _
                                         "Connect to: " & strADsPath, _
                                         Err.Number, _
                                         Err.Description, _
                                         "mGlob-DataCom", _
                                         "EnumerateDirectoryStructure  ")
                        End If
                        ' Dispose the result collection before its searcher. OpenDirectorySearcher
                        ' returned True, so the searcher is assumed to be set.
                        If Not objResultCollection Is Nothing Then objResultCollection.Dispose()
                        objDirectorySearcher.Dispose()
                    End If
                    objRootEntry.Dispose()
                Else
                    ' Reached only when OpenDirectoryEntryObject returns False, which happens for
                    ' an empty path or when the DirectoryEntry constructor throws.
                    SetErrorInfo(strEnumerationDBName, _
                                 strHostName, _
                                 strHostName, _
                                 strReportID, _
                                 "Connect to: " & strADsPath, _
                                 Err.Number, _
                                 Err.Description, _
                                 "mGlob-DataCom", _
                                 "EnumerateDirectoryStructure  ")
                End If
                CloseRecordset(objRecordset, True)
            End If
            CloseConnection(objConnection)
        End If

        Return True

errHandler:
        ' Every error routed here is recorded against the report, and Resume Next continues at the
        ' statement after the failing one.
        SetErrorInfo(strEnumerationDBName, strHostName, strHostName, strReportID, _
                                                "Connect to: " & strADsPath, _
                                                Err.Number, _
                                                Err.Description, _
                                                "mGlob-DataCom", _
                                                "EnumerateDirectoryStructure  ")
        Resume Next
    End Function

    ''' <summary>
    ''' Looks up a named custom query in tblCustomQueryFieldsList inside EVRENOSettings.src under
    ''' Apppath and returns its parts through the ByRef parameters. Scope and One level are
    ''' pipe-delimited and parallel. For example, "OU=A,DC=x|OU=B,DC=x" and "True|False" give
    ''' two-element arrays that pair by index. When several rows match, the last one wins. When none
    ''' match, the outputs keep their incoming values, and strReportID is never changed.
    ''' </summary>
    Public Sub GetCustomQueryDetailsFromDB(ByRef strQueryName As String, _
                                           ByRef strReportID As String, _
                                           ByRef strLDAPFilter As String, _
                                           ByRef strDN() As String, _
                                           ByRef blnIsOneLevel() As String, _
                                           ByVal Apppath As String)

        Dim strDBConString As String = ""
        Dim strSQL As String = ""
        Dim objConnection As Object = Nothing
        Dim objRs As Object = Nothing
        Dim strCDB2Connect As String = ""


        Try
            ' Caution: Remember to rename the Conn var if you change the settings database path
            strCDB2Connect = System.IO.Path.Combine(Apppath, "EVRENOSettings.src")
            ' And evaluates both sides. VB's Trim returns "" for Nothing, so a Nothing query name
            ' skips the lookup just as a blank one does.
            If (Not String.IsNullOrEmpty(Trim(strQueryName)) And Not String.IsNullOrEmpty(strCDB2Connect)) Then

                If OpenConnection(objConnection, strCDB2Connect) Then
                    strSQL = "SELECT [LDAP Query], [Scope],[One level],[Description]" & _
                              " FROM [tblCustomQueryFieldsList] WHERE [Custom Query Name] = " & Quotes(strQueryName)

                    If OpenRecordSet(objRs, strSQL, _
                                     objConnection, _
                                     DirectoryConstants.CursorType.adOpenForwardOnly, _
                                     DirectoryConstants.LockType.adLockReadOnly, _
                                     DirectoryConstants.CursorLocation.adUseServer) Then

                        While Not objRs.EOF
                            Err.Clear()
                            strLDAPFilter = objRs("LDAP Query").value

                            ' A null Scope or One level field makes the late-bound Split call
                            ' fail, and the Catch logs it.
                            strDN = objRs("Scope").value.Split("|")
                            blnIsOneLevel = objRs("One level").value.Split("|")
                            objRs.MoveNext()
                        End While

                        CloseRecordset(objRs, True)
                    End If
                    CloseConnection(objConnection)
                End If
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, _
                       ex.Message, _
                       "mGlob-DataCom", _
                       "GetCustomQueryDetailsFromDB")
            ' Cleanup here only covers the exception path. The normal path closes both objects
            ' inside the Try.
            If Not objRs Is Nothing Then CloseRecordset(objRs, True)
            If Not objConnection Is Nothing Then CloseConnection(objConnection)
        End Try
    End Sub
 
#End Region

#Region " Public DirectoryServices functions "


    ''' <summary>
    ''' Creates a DirectoryEntry and returns True. Construction does not contact the server, so True
    ''' means only that the object exists, and bind errors appear on first property access. An empty
    ''' or Nothing ADsPath skips the Try body and returns the Boolean default, False. A blank or
    ''' Nothing user name binds with the current security context and ignores the password and
    ''' AuthenticationMode.
    ''' </summary>
    Public Function OpenDirectoryEntryObject(ByVal ADsPath As String, _
                                             ByVal strUserName As String, _
                                             ByVal strPassword As String, _
                                             ByVal AuthenticationMode As AuthenticationTypes, _
                                             ByRef objDirectoryEntry As DirectoryEntry) As Boolean
        Try
            If Not String.IsNullOrEmpty(ADsPath) Then

                If strUserName = "" Then
                    objDirectoryEntry = New DirectoryEntry(ADsPath)
                Else
                    objDirectoryEntry = New DirectoryEntry(ADsPath, strUserName, _
                                                            strPassword, AuthenticationMode)
                End If
                Return True
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, "OpenDirectoryEntryObject " & _
                                   " Binding to the object path '" & ADsPath & "' using credential '" & _
                                   strUserName & "'", _
                                   Err.Description, _
                                   "mGlob-DataComOpenDirectoryEntryObject")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Creates a domain PrincipalContext for dcName. It uses explicit credentials only when
    ''' strUserName is not blank, since VB treats Nothing as equal to "". Any constructor exception
    ''' is logged and reported as False.
    ''' </summary>
    Public Function OpenPrincipalContextObject(ByVal dcName As String, _
                                               ByVal strUserName As String, _
                                               ByVal strPassword As String, _
                                               ByRef objContext As PrincipalContext) As Boolean

        Try
            If strUserName = "" Then
                objContext = New PrincipalContext(ContextType.Domain, dcName)
            Else
                objContext = New PrincipalContext(ContextType.Domain, dcName, _
                                                            strUserName, strPassword)
            End If
            Return True

        Catch ex As Exception
            WriteToLog(Err.Number, "OpenPrincipalContextObject " & _
                                   " Binding to the object path '" & dcName & "' using credential '" & _
                                   strUserName & "'", _
                                   Err.Description, _
                                   "mGlob-DataComOpenPrincipalContextObject")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Turns a form operator into a wildcard pattern for query-by-example matching. For example,
    ''' "starts with" with "Smi" gives "Smi*", "contains" gives "*Smi*", and "not null" gives "*".
    ''' "is null" returns Nothing. An unrecognised operator leaves the result unassigned, so it also
    ''' returns Nothing. Operator matching is case-sensitive, and valueEntered is only read by the
    ''' four cases that use it.
    ''' </summary>
    Public Function SetStringFilter(ByVal oprSelected As String, _
                                    ByVal valueEntered As String) As String

        Dim strdcPattern As String = String.Empty

        Select Case oprSelected
            Case "=" : strdcPattern = valueEntered.ToString : SetStringFilter = strdcPattern
            Case "starts with" : strdcPattern = valueEntered.ToString & "*" : SetStringFilter = strdcPattern
            Case "ends with" : strdcPattern = "*" + valueEntered.ToString : SetStringFilter = strdcPattern
            Case "contains" : strdcPattern = "*" + valueEntered.ToString & "*" : SetStringFilter = strdcPattern
            Case "is null" : strdcPattern = Nothing : SetStringFilter = strdcPattern
            Case "not null" : strdcPattern = "*" : SetStringFilter = strdcPattern
        End Select

    End Function

    ''' <summary>
    ''' Maps a comparison symbol such as "&gt;=" to the MatchType used by date and integer filters.
    ''' Any other string returns the enum's zero value.
    ''' </summary>
    Public Function SetMatchTypeForDateOrInteger(ByVal oprSelected As String) As MatchType

        Select Case oprSelected
            Case "=" : Return MatchType.Equals
            Case "<>" : Return MatchType.NotEquals
            Case ">" : Return MatchType.GreaterThan
            Case ">=" : Return MatchType.GreaterThanOrEquals
            Case "<" : Return MatchType.LessThan
            Case "<=" : Return MatchType.LessThanOrEquals
        End Select

    End Function

    ''' <summary>
    ''' Matches "local", "global" or "universal" without regard to case, because the input is
    ''' lowercased first. Any other text returns the enum's zero value, and a Nothing input throws.
    ''' </summary>
    Public Function SetGroupScope(ByVal valueEntered As String) As GroupScope

        Select Case valueEntered.ToLower
            Case "local" : Return GroupScope.Local
            Case "global" : Return GroupScope.Global
            Case "universal" : Return GroupScope.Universal
        End Select

    End Function

    ''' <summary>
    ''' Uses principalObj as a query-by-example filter, so it must be a Principal whose properties
    ''' hold the criteria. A failed cast or search is logged, and the caller receives Nothing.
    ''' </summary>
    Public Function SearchAccounts(ByVal principalObj As Object) As PrincipalSearchResult(Of Principal)

        Dim myPrincipalSearchResult As PrincipalSearchResult(Of Principal)

        Try

            Dim userSearcher As New PrincipalSearcher(CType(principalObj, Principal))
            myPrincipalSearchResult = userSearcher.FindAll()

            Return myPrincipalSearchResult

        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "mGlob-DataCom", "SearchAccounts")
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Credentials are passed only when a password is supplied. A user name with an empty password
    ''' is ignored, and the context uses the current security context. The parameters are ByRef, but
    ''' only ctx is assigned.
    ''' </summary>
    Public Function OpenContext(ByRef ctxType As DirectoryContextType, _
                                ByRef strDCName As String, _
                                ByRef strConnectAsUserName As String, _
                                ByRef strConnectAsPassword As String, _
                                ByRef ctx As Object _
                                ) As Boolean
        Try
            If Not String.IsNullOrEmpty(strConnectAsPassword) Then
                ctx = New DirectoryContext(ctxType, strDCName, _
                                         strConnectAsUserName, _
                                         strConnectAsPassword)
            Else
                ctx = New DirectoryContext(ctxType, _
                                           strDCName)
            End If
            Return True


        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "mGlob-DataCom", "OpenContext")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads schemaNamingContext from an entry expected to be a rootDSE. A Nothing entry gives
    ''' Nothing. After an exception the function value is never assigned, so it also returns
    ''' Nothing.
    ''' </summary>
    Public Function GetSchemaNamingContext(ByVal RootEntry As DirectoryEntry) As String

        Try
            Dim strSchemaContext As String = Nothing

            If Not RootEntry Is Nothing Then
                strSchemaContext = RootEntry.Properties("schemaNamingContext").Value
            End If

            Return strSchemaContext

        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "mGlob-DataCom", "GetSchemaNamingContext")
        End Try
    End Function

    ''' <summary>
    ''' Binds to the DC's rootDSE and delegates to the DirectoryEntry overload. It returns True
    ''' whenever no exception escapes, even if the context came back empty, so callers must check
    ''' strSchemaNamingContext itself.
    ''' </summary>
    Public Function GetSchemaNamingContext(ByRef strDCName As String, _
                             ByRef strUserName As String, _
                             ByRef strPassWord As String, _
                             ByRef strSchemaNamingContext As String) As Boolean

        Dim rootEntry As Object

        Try
            Dim strLDAPPath As String = "LDAP://" & strDCName & "/rootDSE"

            OpenDirectoryEntryObject(strLDAPPath, _
                                     strUserName, _
                                     strPassWord, _
                                     AuthenticationTypes.Secure, _
                                     rootEntry)

            strSchemaNamingContext = GetSchemaNamingContext(CType(rootEntry, DirectoryEntry))
            If Not rootEntry Is Nothing Then rootEntry.Dispose()

            Return True

        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, _
                       "Getting SchemaNamingContext using " & rootEntry.Path & _
                       "UserName=" & strUserName, "GetSchemaNamingContext")
            ' The Catch clears the output, and because no Return follows, the function returns the
            ' Boolean default, False.
            strSchemaNamingContext = String.Empty
            rootEntry.Dispose()
        End Try
    End Function

    Public Function GetSchemaPathForDN(ByRef strSchemaPath As String, _
                                       ByRef strDCName As String, _
                                       ByRef strUserName As String, _
                                       ByRef strPassword As String) As Boolean

        Dim strSchemaNamingContext As String

        GetSchemaNamingContext(strDCName, _
                               strUserName, _
                               strPassword, _
                               strSchemaNamingContext)
        If Not String.IsNullOrEmpty(strSchemaNamingContext) Then
            strSchemaPath = "LDAP://" & strDCName & "/" & strSchemaNamingContext
            Return True
        End If

        strSchemaPath = String.Empty
        Return False
    End Function

#End Region

#Region " Configuration Naming Context Path "

    ''' <summary>
    ''' Reads the first configurationNamingContext value. A missing attribute, a Nothing entry or a
    ''' failed bind throws, and the function then returns an empty string rather than Nothing.
    ''' </summary>
    Public Function GetConfigurationNamingContext(ByRef RootEntry As DirectoryEntry) As String


        Try
            Dim strConfigurationNamingContext As String = Nothing

            strConfigurationNamingContext = CStr(RootEntry.Properties("configurationNamingContext").Item(0))

            Return strConfigurationNamingContext
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' OpenDirectoryEntryObject fails here only if the constructor throws, because the path is
    ''' never empty. A bad DC name or bad credentials surface in the overload above, which returns
    ''' an empty string.
    ''' </summary>
    Public Function GetConfigurationNamingContext(ByVal strDCName As String, _
                                                  ByVal strUserName As String, _
                                                  ByVal strPassWord As String) As String


        Dim objDirectoryEntry As DirectoryEntry = Nothing

        If Not OpenDirectoryEntryObject("LDAP://" & strDCName & "/rootDSE", _
                                        strUserName, _
                                        strPassWord, _
                                        AuthenticationTypes.Secure, _
                                        objDirectoryEntry) Then
            Return String.Empty
        Else
            Dim strContext As String = GetConfigurationNamingContext(objDirectoryEntry)
            ' The entry is disposed only after the context string has been copied out of it.
            objDirectoryEntry.Dispose()
            Return strContext
        End If

    End Function

#End Region

End Module

End Namespace
