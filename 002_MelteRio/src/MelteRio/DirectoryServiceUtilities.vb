Imports System.DirectoryServices
Imports System.DirectoryServices.ActiveDirectory
Imports EVRENOManager60.Support
Imports System.Runtime.InteropServices
Imports ActiveDirectory
Namespace MelteRio
Public Class DirectoryServiceUtilities

    ''' <summary>
    ''' Passed to every log entry as the source of the message.
    ''' </summary>
    Const _ClassName As String = "EVRENODatacom.DirectoryServiceUtilities"

#Region "Public Functions"

    ''' <summary>
    ''' Function to get built in and well known security principals
    ''' </summary>
    ''' <param name="DCName">DC name on which this method to be executed</param>
    ''' <param name="UserName">Under this user name, this method will be executed</param>
    ''' <param name="PassWord">Password for the user name</param>
    ''' <param name="ObjectRepresentationType">Starting point for searching objects</param>
    ''' <returns>List of built in objects</returns>
    ''' <remarks></remarks>
    Public Shared Function GetBuiltinSecurityPrincipals(ByVal DCName As String, ByVal UserName As String, ByVal PassWord As String, ByVal ObjectRepresentationType As Common.DirectoryObjectRepresentation) As List(Of String)

        ' Each source is read independently, so a failure in one still lets the other's entries
        ' through.
        Dim _colObjects As New List(Of String)
        Dim _colBuiltInGroups As List(Of String) = GetBuiltinSecurityGroups(DCName, UserName, PassWord, ObjectRepresentationType)
        Dim _colWellKnownSecurityPrincipals As List(Of String) = GetWellKnownSecurityPrincipals(DCName, UserName, PassWord, ObjectRepresentationType)

        If (_colBuiltInGroups IsNot Nothing) Then
            _colObjects.AddRange(_colBuiltInGroups)
        End If

        If (_colWellKnownSecurityPrincipals IsNot Nothing) Then
            _colObjects.AddRange(_colWellKnownSecurityPrincipals)
        End If

        ' Returns Nothing, not an empty list, when neither source yields an entry.
        If (_colObjects.Count > 0) Then
            Return _colObjects
        End If

    End Function

    ''' <summary>
    ''' Function to get all the built is security groups
    ''' </summary>
    ''' <param name="DCName">DC name on which this method to be executed</param>
    ''' <param name="UserName">Under this user name, this method will be executed</param>
    ''' <param name="PassWord">Password for the user name</param>
    ''' <param name="ObjectRepresentationType">Starting point for searching objects</param>
    ''' <returns>List of built in security groups</returns>
    ''' <remarks></remarks>
    Public Shared Function GetBuiltinSecurityGroups(ByVal DCName As String, ByVal UserName As String, ByVal PassWord As String, ByVal ObjectRepresentationType As Common.DirectoryObjectRepresentation) As List(Of String)

        ' The OID is the LDAP bitwise-AND matching rule, so a group matches only when every bit of
        ' the given value is also set in groupType. 2147483649 is 0x80000001, so both the top bit
        ' and the lowest bit must be set.
        Dim DomainSearchFilter As String = "(&(objectCategory=group)(groupType:1.2.840.113556.1.4.803:=2147483649))"
        Dim PropertyName As String = GetPropertyName(ObjectRepresentationType)
        Dim strRootDN As String = Nothing
        Dim objRoot As Object = Nothing
        Dim _objentry As DirectoryEntry = Nothing
        Dim adsSearchResults As SearchResultCollection = Nothing
        Dim _searchResult As SearchResult = Nothing
        Dim _colBuiltInGroups As List(Of String) = Nothing

        Try
            If DirectoryFunctions.GetDefaultNamingContext(DCName, UserName, PassWord, strRootDN, objRoot) Then
                If DirectoryUtilities.OpenDirectoryEntryObject(strRootDN, UserName, PassWord, AuthenticationTypes.Secure, _objentry) Then

                    adsSearchResults = CType(DirectoryUtilities.SearchTheDirectory(_objentry, DomainSearchFilter, 1000, TimeSpan.FromSeconds(2), New String() {PropertyName}, Nothing, SearchScope.Subtree, False), SearchResultCollection)
                    ' Nothing is returned when the naming context or bind fails. A list, possibly
                    ' empty, is returned once the search produces results.
                    If (adsSearchResults IsNot Nothing) Then
                        _colBuiltInGroups = New List(Of String)
                        For Each _searchResult In adsSearchResults
                            Dim _ProperValue = ConvertSearchResultToUserDefinedForm(_searchResult, PropertyName, ObjectRepresentationType)
                            Dim _ConvertedValue As String = TryCast(_ProperValue, String)

                            ' Entries whose value cannot be read or converted are logged and left
                            ' out instead of adding Nothing to the list.
                            If (_ConvertedValue IsNot Nothing) Then
                                _colBuiltInGroups.Add(_ConvertedValue)
                            Else
                                DirectoryUtilities.WriteToLog(0, "Property name- " & PropertyName & " casting to string failed ", _ClassName, "GetBuiltinSecurityPrincipals")
                            End If
                        Next
                    End If
                End If
            End If

            Return _colBuiltInGroups

        Catch ex As Exception
            DirectoryUtilities.WriteToLog(Err.Number, ex.Message, _ClassName, "GetBuiltinSecurityPrincipals")
        End Try
        Return Nothing

    End Function

    ''' <summary>
    ''' A method to get the security principals
    ''' </summary>
    ''' <param name="DCName">DC name on which this method to be executed</param>
    ''' <param name="UserName">Under this user name, this method will be executed</param>
    ''' <param name="PassWord">Password for the user name</param>
    ''' <param name="ObjectRepresentationType">Property name used for searching user or group</param>
    ''' <returns></returns>
    ''' <remarks>It searches in the configuration naming context.</remarks>
    Public Shared Function GetWellKnownSecurityPrincipals(ByVal DCName As String, ByVal UserName As String, ByVal PassWord As String, ByVal ObjectRepresentationType As Common.DirectoryObjectRepresentation) As List(Of String)

        Dim _directoryPath As String
        Dim DomainSearchFilter As String = "(objectClass=foreignSecurityPrincipal)"
        Dim PropertyName As String = GetPropertyName(ObjectRepresentationType)

        Dim objRoot As Object = Nothing
        Dim _objentry As DirectoryEntry = Nothing
        Dim _obj As Object = Nothing
        Dim adsSearchResults As SearchResultCollection = Nothing
        Dim _searchResult As SearchResult = Nothing
        Dim _colBuiltInGroups As List(Of String) = Nothing

        Try


            Dim _ConfigurationContext = DirectoryUtilities.GetConfigurationNamingContext(DCName, UserName, PassWord)
            If (Not String.IsNullOrEmpty(_ConfigurationContext)) Then
                ' Well-known principals live under this container in the configuration naming
                ' context, not in the domain partition, which is why the search is rooted here.
                _directoryPath = "LDAP://" & DCName & "/" & "CN=WellKnown Security Principals," & _ConfigurationContext
            End If

            If DirectoryUtilities.OpenDirectoryEntryObject(_directoryPath, UserName, PassWord, AuthenticationTypes.Secure, _objentry) Then
                ' Reading NativeObject forces the bind, so a wrong path or bad credentials fail
                ' here and end in the catch, returning Nothing.
                _obj = _objentry.NativeObject
                adsSearchResults = CType(DirectoryUtilities.SearchTheDirectory(_objentry, DomainSearchFilter, 1000, TimeSpan.FromSeconds(2), New String() {PropertyName}, Nothing, SearchScope.Subtree, False), SearchResultCollection)

                If (adsSearchResults IsNot Nothing) Then
                    _colBuiltInGroups = New List(Of String)
                    For Each _searchResult In adsSearchResults
                        Dim _OriginalProperValue = ConvertSearchResultToUserDefinedForm(_searchResult, PropertyName, ObjectRepresentationType)
                        Dim _ConvertedValue As String = TryCast(_OriginalProperValue, String)

                        If (_ConvertedValue IsNot Nothing) Then
                            _colBuiltInGroups.Add(_ConvertedValue)
                        Else
                            DirectoryUtilities.WriteToLog(0, "Property name- " & PropertyName & " casting to string failed ", _ClassName, "GetWellKnownSecurityPrincipals")
                        End If
                    Next
                End If
            End If

            Return _colBuiltInGroups

        Catch ex As Exception
            DirectoryUtilities.WriteToLog(Err.Number, ex.Message, _ClassName, "GetBuiltinSecurityPrincipals")
        End Try
        Return Nothing


    End Function

    ''' <summary>
    ''' Unknown representations fall back to "name". The returned name is also the key
    ''' ConvertSearchResultToUserDefinedForm reads, so the two must agree.
    ''' </summary>
    Private Shared Function GetPropertyName(ByVal ObjectRepresentationType As Common.DirectoryObjectRepresentation) As String

        Select Case ObjectRepresentationType

            Case Common.DirectoryObjectRepresentation.Name
                Return "name"
            Case Common.DirectoryObjectRepresentation.DistinguishedName
                Return "distinguishedName"
            Case Common.DirectoryObjectRepresentation.Sid
                Return "objectSID"
            Case Common.DirectoryObjectRepresentation.GUID
                Return "ObjectGUID"
            Case Else
                Return "name"

        End Select

    End Function

    ''' <summary>
    ''' Only the first value of the property is used. A result lacking the property throws on the
    ''' index, which is logged and gives Nothing, so callers leave that entry out.
    ''' </summary>
    Private Shared Function ConvertSearchResultToUserDefinedForm(ByVal _searchResult As SearchResult, ByVal PropertyName As String, ByVal ObjectRepresentationType As Common.DirectoryObjectRepresentation) As Object

        Try
            Dim _propertyValue = _searchResult.Properties(PropertyName)(0)

            Select Case ObjectRepresentationType
                Case Common.DirectoryObjectRepresentation.Name, Common.DirectoryObjectRepresentation.DistinguishedName
                    Return _propertyValue.ToString()
                ' objectSID and ObjectGUID are stored as byte arrays and are converted to their
                ' string forms here. Name and DistinguishedName only need ToString.
                Case Common.DirectoryObjectRepresentation.Sid
                    If _propertyValue IsNot Nothing Then
                        Return ActiveDirectoryObjectParser.GetSIDForByteArray(_propertyValue).ToString()
                    End If
                Case Common.DirectoryObjectRepresentation.GUID
                    If _propertyValue IsNot Nothing Then
                        Return ActiveDirectoryObjectParser.GetGUIDForByteArray(_propertyValue).ToString()
                    End If
            End Select
        Catch ex As Exception
            DirectoryUtilities.WriteToLog(Err.Number, ex.Message, _ClassName, "ConvertSearchResultToUserDefinedForm")
        End Try
        Return Nothing


    End Function

    Public Shared Function ConvertSIDToDesiredProperty(ByVal strSID As String, ByVal strDCName As String, ByVal strUserName As String, ByVal strPassWord As String, ByVal arrPropertyNames() As String, ByRef objPropertyReturnedResult As Object) As Boolean
        Dim _objEntry As DirectoryEntry = Nothing
        ' The <SID=...> form binds straight to the object holding that SID without a search, so
        ' strSID must be in textual SID form.
        Dim _DirectoryPath As String = "LDAP://" & strDCName & "/" & "<SID=" & strSID & ">"
        Try


            If DirectoryUtilities.OpenDirectoryEntryObject(_DirectoryPath, strUserName, strPassWord, AuthenticationTypes.Secure, _objEntry) Then

                If GetPropertyResultsForDirectoryEntry(_objEntry, arrPropertyNames, objPropertyReturnedResult) Then
                    Return True
                End If
            End If

        Catch ex As DirectoryServicesCOMException
            ' A failed bind or read for this SID is logged together with the SID. Every path that
            ' does not return True ends with False.
            DirectoryUtilities.WriteToLog(Err.Number, "SID - " & strSID & ex.Message, _ClassName, "ConvertSIDToDesiredProperty")
            Return False
        Catch ex As Exception
            DirectoryUtilities.WriteToLog(Err.Number, ex.Message, _ClassName, "ConvertSIDToDesiredProperty")
        Finally
            If _objEntry IsNot Nothing Then
                _objEntry.Dispose()
                _objEntry.Close()
            End If
            _objEntry = Nothing
        End Try

    End Function

    ''' <summary>
    '''  Function to Get Property results for DirectoryEntry object
    ''' </summary>
    ''' <param name="objDentry">DirectoryEntry object</param>
    ''' <param name="arrPropertyNames">AD Object property names</param>
    ''' <param name="objPropertyReturnedResult">Property results will be return in object type</param>
    ''' <param name="IsOnlyIndexReturn"></param>
    ''' <returns>Boolean</returns>
    ''' <remarks>Calling function will be always best practice to refresh the cache before calling this function.It can be a performance overhead</remarks>
    Public Shared Function GetPropertyResultsForDirectoryEntry(ByVal objDentry As DirectoryEntry, ByVal arrPropertyNames() As String, ByRef objPropertyReturnedResult As Object, Optional ByVal IsOnlyIndexReturn As Boolean = False) As Boolean

        Try
            Dim _propertyCollection As List(Of String)
            Dim _Index As Integer
            Dim objValue As Object
            Dim collGetPropertyResults As Dictionary(Of String, Object)

            ' Null arguments return False without assigning the output.
            If arrPropertyNames Is Nothing Then Exit Function
            If objDentry Is Nothing Then Exit Function

            ' An empty name array falls into the single-name branch, where indexing element 0
            ' throws. The exception is logged and the function returns False with the output left
            ' untouched.
            _propertyCollection = New List(Of String)(arrPropertyNames)
            collGetPropertyResults = New Dictionary(Of String, Object)


            ' The shape of the output depends on how many names are given. More than one gives a
            ' Dictionary keyed by property name, with Nothing for absent properties. Exactly one
            ' gives the raw value, or a one-entry Dictionary when IsOnlyIndexReturn is set.
            If _propertyCollection.Count > 1 Then
                For _Index = 0 To _propertyCollection.Count - 1

                    ''Refreshing cache for constructed properties
                    If EVRENOManager60.Support.Common.ACTIVE_DIRECTORY_CONSTRUCTED_ATTRIBUTES.Contains(_propertyCollection(_Index)) Then
                        objDentry.RefreshCache(New String() {_propertyCollection(_Index)})
                    End If

                    If objDentry.Properties.Contains(_propertyCollection(_Index)) Then
                        ' Value is a single object for one value and an object array for a
                        ' multi-valued property.
                        objValue = objDentry.Properties(_propertyCollection(_Index)).Value
                        ' Add throws on a repeated property name, so duplicate names make the
                        ' whole call log and return False.
                        collGetPropertyResults.Add(_propertyCollection(_Index), objValue)
                    Else
                        collGetPropertyResults.Add(_propertyCollection(_Index), Nothing)

                    End If

                Next
                objPropertyReturnedResult = collGetPropertyResults
                Return True


            Else
                Dim objPropertyValue As Object = Nothing

                ''Refreshing cache for constructed properties accessed
                If EVRENOManager60.Support.Common.ACTIVE_DIRECTORY_CONSTRUCTED_ATTRIBUTES.Contains(_propertyCollection(0)) Then
                    objDentry.RefreshCache(New String() {_propertyCollection(0)})
                End If


                If objDentry.Properties.Contains(_propertyCollection(0)) Then
                    objPropertyValue = objDentry.Properties(_propertyCollection(0)).Value

                End If

                If Not IsOnlyIndexReturn Then
                    objPropertyReturnedResult = objPropertyValue
                Else
                    collGetPropertyResults.Add(_propertyCollection(0), objPropertyValue)
                    objPropertyReturnedResult = collGetPropertyResults
                End If

                Return True
            End If

        Catch ex As Exception
            DirectoryUtilities.WriteToLog(Err.Number, ex.Message, _ClassName, "GetPropertyResultsForDirectoryEntry")
        End Try


    End Function

    ''' <summary>
    ''' Function to get latest date based on comparison from several DCs for largeInteger types
    ''' </summary>
    ''' <param name="arrDCList">List of DCs to search</param>
    ''' <param name="DatePropertyName">Property name whose values to be compared for largeInteger type </param>
    ''' <param name="DistinguishedName">DN which needs to be searched</param>
    ''' <param name="UserName">Under the given user name,this function will be executed</param>
    ''' <param name="PassWord">Password for the user</param>
    ''' <param name="DateValue">Latest date for the DN across DCs</param>
    ''' <returns>True if its succeeds;False if its fails</returns>
    ''' <remarks>The property,for which the values are compared, should be of type largeInteger;otherwise ths assumption will become false</remarks>
    Public Shared Function GetLatestDateFromDCsForLargeIntegerType(ByVal arrDCList As String(), ByVal DatePropertyName As String, ByVal DistinguishedName As String, ByVal UserName As String, ByVal PassWord As String, ByRef DateValue As Object) As Boolean

        Dim _collMatchedObjects As New List(Of String)
        Dim _colDates As List(Of DateTime)
        Dim strDirectoryPath As String
        Dim collDCList As List(Of String)
        Dim objADEntry As DirectoryEntry

        ' The argument checks sit outside the Try, so these exceptions reach the caller instead of
        ' being logged and turned into False.
        If arrDCList Is Nothing Then
            Throw New ArgumentNullException("DC list")

        End If

        If String.IsNullOrEmpty(DistinguishedName) Then
            Throw New ArgumentNullException("DistinguishedName")
        End If

        Try


            _colDates = New List(Of DateTime)
            collDCList = New List(Of String)(arrDCList)
            For Each strDCName As String In collDCList
                strDirectoryPath = "LDAP://" & strDCName & "/" & DirectoryUtilities.GetValidDNSegment(DistinguishedName)

                objADEntry = Nothing

                ' Controllers whose entry cannot be opened are skipped, so the result covers only
                ' the controllers that were reached.
                If DirectoryUtilities.OpenDirectoryEntryObject(strDirectoryPath, UserName, PassWord, AuthenticationTypes.Secure, objADEntry) Then

                    Dim objCollDateMatchKey As Object = objADEntry.Properties(DatePropertyName).Value
                    ' Mono gives the Integer8 value as its number in text, where ADSI gives an IADsLargeInteger.
                    If TypeOf objCollDateMatchKey Is String Then objCollDateMatchKey = New AdsLargeInteger(CLng(objCollDateMatchKey))
                    Dim ConvertedDate As Date

                    If objCollDateMatchKey IsNot Nothing Then
                        objCollDateMatchKey = ActiveDirectoryObjectParser.Parse(objCollDateMatchKey, System.DirectoryServices.ActiveDirectory.ActiveDirectorySyntax.Int64, True, Nothing)
                        ' Only results that come back as a DateTime are collected; anything else
                        ' from a controller is dropped without a log entry.
                        If objCollDateMatchKey IsNot Nothing AndAlso objCollDateMatchKey.GetType() Is GetType(System.DateTime) Then
                            ConvertedDate = objCollDateMatchKey
                            _colDates.Add(ConvertedDate)
                        End If

                    Else

                        ' A missing value on any one reachable controller aborts the whole
                        ' comparison. The UnauthorizedAccessException is rethrown by the catch
                        ' below rather than turned into False, so callers must handle it. When
                        ' UserName is empty, the message names the current session identity.
                        Dim _Message As String = DatePropertyName & "- Access denied for the account " & DirectoryUtilities.Quotes(IIf(String.IsNullOrEmpty(UserName), My.User.Name, UserName)) & " on " & DistinguishedName & " or directory property cannot be found in the cache"
                        DirectoryUtilities.WriteToLog(0, _Message, _ClassName, "GetLatestDateFromDCsForLargeIntegerType")
                        Throw New UnauthorizedAccessException(_Message)

                    End If
                End If

                If objADEntry IsNot Nothing Then objADEntry.Dispose()

            Next strDCName
            ' The latest value wins; for example, 10:00 on one controller and 10:05 on another
            ' give 10:05. With no dates collected, the function returns False and DateValue is
            ' left as passed in.
            If _colDates.Count > 0 Then
                Dim objmaxiumdate As Object
                objmaxiumdate = _colDates.Max(Function(dtValue) dtValue)
                DateValue = objmaxiumdate
                Return True

            End If

        Catch objUA As UnauthorizedAccessException
            Throw
        Catch GeneralException As DirectoryServicesCOMException
            DateValue = Nothing
            DirectoryUtilities.WriteToLog(Err.Number, GeneralException.Message, _ClassName, "DirectoryServicesCOMException-GetLatestDateFromDCsForLargeIntegerType")
            Return False
        Catch ex As Exception
            DateValue = Nothing
            DirectoryUtilities.WriteToLog(Err.Number, ex.Message, _ClassName, "GetLatestDateFromDCsForLargeIntegerType")
            Return False
        End Try
    End Function

    ''' <summary>
    '''  Function to get domain controllers for a particular domain
    ''' </summary>
    ''' <param name="DomainName">Domain name</param>
    ''' <param name="UserName">Under this username, this task can be performed</param>
    ''' <param name="PassWord">Password for the user</param>
    ''' <param name="ReportDBPath">Database path reportDB where the results will be written</param>
    ''' <param name="ReportID">Each report run,a unique Identifier report Id will be generated.This report ID will be appended at the end of the table which will make sure that uniqueness is maintained in the DB.Necessary for DB operations</param>
    ''' <param name="arrDCList">List of DCs for this domain</param>
    ''' <returns>Boolean</returns>
    ''' <remarks></remarks>
    Public Shared Function GetDomainControllersForDomain(ByVal DomainName As String, ByVal UserName As String, ByVal PassWord As String, ByVal ReportDBPath As String, ByVal ReportID As String, ByRef arrDCList() As String) As Boolean

        Try
            Dim _DBConnection As Object = Nothing
            Dim Errormessages As Object
            Dim GetValidDCListFromDBForDomain As Integer


            ' An existing table keeps rows for other domains. Only this domain's rows are deleted,
            ' so repeated runs do not duplicate its controllers.
            If Not Common.TableExists(ReportDBPath, "tblDCList") = True Then

                Try
                    If DirectoryUtilities.OpenConnection(_DBConnection, ReportDBPath) Then
                        _DBConnection.Execute("Create table [tblDCList] ([Domain Name] Text(25), [DC Name] Text(35), [DC Type] Text(5))")
                        DirectoryUtilities.CloseConnection(_DBConnection)
                    End If
                Catch ex As Exception
                    ' A failure to create the table ends the call with False before any controller
                    ' is looked up.
                    DirectoryUtilities.CloseConnection(_DBConnection)
                    Return False
                End Try


            Else
                DirectoryUtilities.DeleteTableRows("tblDCList", ReportDBPath, "[Domain Name] = " & DirectoryUtilities.Quotes(DomainName))
            End If

            DirectoryUtilities.GetAllDomainControllersInDomain(DomainName, ReportDBPath, ReportID)
            Errormessages = Nothing
            GetValidDCListFromDBForDomain = DirectoryUtilities.GetValidDCListFromDBForDomain(ReportDBPath, DomainName, UserName, PassWord, arrDCList, Errormessages)

            ' A count of zero means no usable controller was found. Only the first collected error
            ' message is logged, and arrDCList is cleared.
            If GetValidDCListFromDBForDomain = 0 Then
                Dim _strMessage As String = String.Empty
                If Errormessages IsNot Nothing Then
                    _strMessage = "Error occured while enumerating DC." & Errormessages(0)
                End If
                DirectoryUtilities.WriteToLog(0, _strMessage, _ClassName, "GetDomainControllersForDomain")
                arrDCList = Nothing
                Return False
            Else
                Return True
            End If


        Catch ex As Exception
            ' Any other exception is logged and the function returns False.
            DirectoryUtilities.WriteToLog(0, ex.Message, _ClassName, "GetDomainControllersForDomain")
        End Try

    End Function

    ''' <summary>
    ''' Function to get the given properties of the object with the given DN
    ''' </summary>
    ''' <param name="strDCName">DC name on which the function is executed</param>
    ''' <param name="strUserName">User credentials with which function is to be executed</param>
    ''' <param name="strPassWord">Password for the user name provided</param>
    ''' <param name="strDN">DN of the object</param>
    ''' <param name="arrPropertyNames">AD Object property names</param>
    ''' <param name="IsPropertiesNeedsToBeCached">Determines whether the properties are loaded into the cache first</param>
    ''' <param name="objResult">Property results; the DN itself if an error occurs</param>
    ''' <param name="IsIndexOnlyReturn"></param>
    ''' <returns>Boolean</returns>
    ''' <remarks></remarks>
    Public Shared Function GetOtherPropertiesForDN(ByVal strDCName As String, ByVal strUserName As String, ByVal strPassWord As String, ByVal strDN As String, ByVal arrPropertyNames() As String, ByVal IsPropertiesNeedsToBeCached As Boolean, ByRef objResult As Object, Optional ByVal IsIndexOnlyReturn As Boolean = False) As Boolean

        ' An empty DN returns False and leaves objResult unchanged.
        If Not String.IsNullOrEmpty(strDN) Then
            ' The object is first searched for in the default naming context, so a DN that does
            ' not exist there returns False without binding to it. The DN is escaped because
            ' characters such as parentheses in a name would otherwise end the filter early.
            If Not EnsureObjectAvailabilityInDNC(strDCName, strUserName, strPassWord, "(&(objectClass=*)(distinguishedName=" & EscapeLdapFilterValue(strDN) & "))") Then
                Return False
            Else
                Dim _objEntry As DirectoryEntry
                Dim _DirectoryPath As String = "LDAP://" & strDCName & "/" & DirectoryUtilities.GetValidDNSegment(strDN)
                _objEntry = Nothing
                Try
                    If DirectoryUtilities.OpenDirectoryEntryObject(_DirectoryPath, strUserName, strPassWord, AuthenticationTypes.Secure, _objEntry) Then
                        ' Loading the requested names first also fetches any constructed
                        ' attributes among them for the call below.
                        If IsPropertiesNeedsToBeCached Then
                            _objEntry.RefreshCache(arrPropertyNames)
                        End If

                        If GetPropertyResultsForDirectoryEntry(_objEntry, arrPropertyNames, objResult, IsIndexOnlyReturn) Then
                            Return True
                        End If
                    End If

                Catch ex As DirectoryServicesCOMException
                    ' On failure objResult is set to the DN itself, so callers still have a value
                    ' to show, but the function returns False.
                    DirectoryUtilities.WriteToLog(Err.Number, "For the DN - " & strDN & ex.Message, _ClassName, "GetOtherPropertiesForDN-DirectoryServicesCOMException")
                    objResult = strDN
                Catch ex As Exception
                    DirectoryUtilities.WriteToLog(Err.Number, ex.Message, _ClassName, "GetOtherPropertiesForDN")
                    objResult = strDN
                Finally
                    If _objEntry IsNot Nothing Then _objEntry.Dispose()
                End Try
            End If
        End If

    End Function

#End Region

#Region "Helper functions"


    ''' <summary>
    ''' Function to check availability of property in DNC
    ''' </summary>
    ''' <param name="strDCName">DC name on which the function is executed</param>
    ''' <param name="strUserName">User credentials with which function is to be executed</param>
    ''' <param name="strPassWord">Password for the user name provided</param>
    ''' <param name="strFilter">Search filter</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function EnsureObjectAvailabilityInDNC(ByVal strDCName As String, ByVal strUserName As String, ByVal strPassWord As String, ByVal strFilter As String) As Boolean
        Dim objEntry As DirectoryEntry = Nothing
        Dim strRootDN As String = String.Empty
        Dim objRoot As Object = Nothing
        Try


            If DirectoryFunctions.GetDefaultNamingContext(strDCName, strUserName, strPassWord, strRootDN, objRoot) Then
                If DirectoryUtilities.OpenDirectoryEntryObject(strRootDN, strUserName, strPassWord, AuthenticationTypes.Secure, objEntry) Then
                    ' Unlike the other searches, this one is cast to a single SearchResult and
                    ' allows two minutes. The object counts as present when any result comes back.
                    ' Any failure, including a failed bind, yields False.
                    Dim objSearchResult = CType(DirectoryUtilities.SearchTheDirectory(objEntry, strFilter, 1000, TimeSpan.FromMinutes(2), Nothing, Nothing, SearchScope.Subtree, True), SearchResult)
                    Return (objSearchResult IsNot Nothing)

                End If
            End If

        Catch ex As Exception
            DirectoryUtilities.WriteToLog(Err.Number, ex.Message, _ClassName, "EnsureObjectAvailabilityInDNC")
        Finally
            If objEntry IsNot Nothing Then
                objEntry.Dispose()
            End If
        End Try

    End Function

    ''' <summary>
    ''' Function to escape a value for use inside an LDAP search filter
    ''' </summary>
    ''' <param name="Value">Value to be escaped</param>
    ''' <returns>Escaped value</returns>
    ''' <remarks></remarks>
    Private Shared Function EscapeLdapFilterValue(ByVal Value As String) As String
        ' Null and empty values are returned unchanged.
        If String.IsNullOrEmpty(Value) Then Return Value
        ' Backslash must be replaced first, otherwise the backslashes added by the later
        ' replacements would be escaped again. For example, "a(b" becomes "a\28b", but with the
        ' backslash step last it would become "a\5c28b" and no longer match the name.
        Return Value.Replace("\", "\5c").Replace("*", "\2a").Replace("(", "\28").Replace(")", "\29").Replace(ControlChars.NullChar, "\00")
    End Function

    ''' <summary>
    ''' Function to Get formated FQDN string from the DN
    ''' </summary>
    ''' <param name="strAdsPath">Ads path</param>
    ''' <param name="strUserName">Under this user name, this method will be executed</param>
    ''' <param name="strPassWord">Password for the user name</param>
    ''' <param name="IsDNPrioritisedOverCanonicalName">Optional parameter; determines whether DN is preferred over cannonicalName</param>
    ''' <returns>FQDN</returns>
    ''' <remarks></remarks>
    Public Shared Function GetFQDN(ByVal strAdsPath As String, ByVal strUserName As String, ByVal strPassWord As String, Optional ByVal IsDNPrioritisedOverCanonicalName As Boolean = False) As String

        Try
            Dim objentry As DirectoryEntry = Nothing

            ' A failed open returns Nothing, the same as a failure in the overload below.
            If DirectoryUtilities.OpenDirectoryEntryObject(strAdsPath, strUserName, strPassWord, AuthenticationTypes.Secure, objentry) Then
                Return GetFQDN(objentry, IsDNPrioritisedOverCanonicalName)
            End If
        Catch ex As Exception
            DirectoryUtilities.WriteToLog(Err.Number, ex.Message, _ClassName, "GetFQDN")
        End Try

        Return Nothing


    End Function

    ''' <summary>
    ''' Function to Get formated FQDN string from the DN
    ''' </summary>
    ''' <param name="Entry">DirectoryEntry object</param>
    ''' <param name="IsDNPrioritisedOverCanonicalName">Optional parameter; determines whether DN is preferred over cannonicalName</param>
    ''' <returns>FQDN</returns>
    ''' <remarks></remarks>
    Public Shared Function GetFQDN(ByVal Entry As DirectoryEntry, Optional ByVal IsDNPrioritisedOverCanonicalName As Boolean = False) As String
        ' A null entry or any read failure returns Nothing.
        If Entry IsNot Nothing Then
            Dim strCanonicalName As String
            Dim strDistinguishedName As String
            Dim strActualName As String
            Try
                ' canonicalName is constructed, so it must be requested explicitly before it can
                ' be read.
                Entry.RefreshCache(New String() {"canonicalName"})
                strCanonicalName = Entry.Properties.Item("canonicalName").Value
                strDistinguishedName = Entry.Properties.Item("distinguishedName").Value
                ' By default the canonical name is preferred, falling back to the DN when it is
                ' empty; the flag reverses this. For example,
                ' "CN=Server1,OU=Hosts,DC=corp,DC=local" against "corp.local/Hosts/Server1".
                If IsDNPrioritisedOverCanonicalName Then

                    If Not String.IsNullOrEmpty(strDistinguishedName) Then
                        strActualName = strDistinguishedName
                    Else
                        strActualName = strCanonicalName
                    End If

                Else


                    If Not String.IsNullOrEmpty(strCanonicalName) Then
                        strActualName = strCanonicalName
                    Else
                        strActualName = strDistinguishedName
                    End If
                End If

                Return strActualName
            Catch e As DirectoryServicesCOMException

                DirectoryUtilities.WriteToLog(Err.Number, "DirectoryServicesCOMException - " & e.Message, _ClassName, "GetFQDN")

            Catch ex As Exception
                DirectoryUtilities.WriteToLog(Err.Number, ex.Message, _ClassName, "GetFQDN")

            End Try
        End If
    End Function

    ''' <summary>
    ''' Function to get all the DCs for the given DC (ideally any DC with the forest)
    ''' </summary>
    ''' <param name="DCName">DC name on which this method to be executed</param>
    ''' <param name="UserName">Under this user name, this method will be executed</param>
    ''' <param name="PassWord">Password for the user name</param>
    ''' <param name="arrDCList">List of DCs</param>
    ''' <param name="DcEnumerationLocation"></param>
    ''' <param name="IsCheckActiveState">Determine whether the DCs enumerated to be checked for available state</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetDCsForAuthenticatedDC(ByVal DCName As String, ByVal UserName As String, ByVal PassWord As String, ByRef arrDCList() As String, Optional ByVal DcEnumerationLocation As Common.DCEnumerationLocation = Common.DCEnumerationLocation.PartitionsContainer, Optional ByVal IsCheckActiveState As Boolean = False) As Boolean
        Dim strRootDN As String
        Dim strSearchFilter As String
        Dim arrProp() As String
        Dim _CurrentDCName As String
        Dim _objNamingContext As Object = Nothing
        Dim objentry As DirectoryEntry = Nothing
        Try


            ' The LDAP location searches the configuration naming context, which the whole forest
            ' shares, so controllers of every domain are returned. The other location searches
            ' only the default naming context of the domain DCName belongs to.
            If DcEnumerationLocation = Common.DCEnumerationLocation.PartitionsContainer Then

                strRootDN = DirectoryUtilities.GetConfigurationNamingContext(DCName, UserName, PassWord)
                strSearchFilter = "(objectClass=nTDSDSA)"

            Else
                DirectoryFunctions.GetNamingContextDistinguishedName(DCName, UserName, PassWord, "defaultNamingContext", strRootDN, _objNamingContext)
                ' This uses the same bitwise-AND rule. 532480 is 0x82000, so a computer matches
                ' only when both of those bits are set in useraccountcontrol.
                strSearchFilter = "(&(objectclass=computer)(useraccountcontrol:1.2.840.113556.1.4.803:=532480))"
            End If


            Dim strDirectoryPath As String = "LDAP://" & DCName & "/" & strRootDN
            If DirectoryUtilities.OpenDirectoryEntryObject(strDirectoryPath, UserName, PassWord, AuthenticationTypes.Secure, objentry) Then

                arrProp = New String() {"cn"}
                Dim adsSearchResults As SearchResultCollection
                Dim collDCList As List(Of String)

                adsSearchResults = CType(DirectoryUtilities.SearchTheDirectory(objentry, strSearchFilter, 1000, TimeSpan.FromSeconds(2), arrProp, Nothing, SearchScope.Subtree, False), SearchResultCollection)
                ' The entry is released and cleared before the results are read, so the Finally
                ' block does not dispose it a second time.
                objentry.Dispose()
                objentry = Nothing
                Using adsSearchResults
                    collDCList = New List(Of String)
                    If (adsSearchResults IsNot Nothing) Then
                        Dim _result As SearchResult
                        For Each _result In adsSearchResults
                            If DcEnumerationLocation = Common.DCEnumerationLocation.PartitionsContainer Then

                                ' An nTDSDSA object sits beneath its server object, so the
                                ' controller name is taken from the cn of the parent rather than
                                ' of the result itself. Each result costs an extra bind here.
                                _CurrentDCName = _result.GetDirectoryEntry.Parent.Properties("cn").Value
                            Else
                                _CurrentDCName = _result.Properties("cn")(0)
                            End If

                            collDCList.Add(_CurrentDCName)
                        Next
                    End If
                End Using
                ' collDCList is always created above, so without IsCheckActiveState an empty
                ' search still returns True with an empty array. With the check, no responding
                ' controller gives Nothing and False.
                If (collDCList IsNot Nothing) Then
                    If (IsCheckActiveState) Then
                        arrDCList = GetActiveDcsToDomain(collDCList, DCName, UserName, PassWord)
                    Else
                        arrDCList = collDCList.ToArray()
                    End If

                    If arrDCList IsNot Nothing Then
                        Return True
                    End If
                End If
            End If
        Catch ex As Exception
            DirectoryUtilities.WriteToLog(Err.Number, ex.Message, _ClassName, "GetDCsForAuthenticatedDC")
        Finally
            If objentry IsNot Nothing Then
                objentry.Dispose()
            End If
        End Try

    End Function

    '''-------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Function to get Active domain controllers within the domain
    ''' 
    ''' </summary>
    ''' <param name="AvailableDomainControllers">All available domain controllers of domain</param>
    ''' <param name="AuthenticatedDCName">Authenticated domain controller to domain for user specified cradentials</param>
    ''' <param name="Username">User name required to perform the running operation</param>
    ''' <param name="Password">Password for the given UserName</param>
    ''' <returns>List of active domain controllers of domain, Otherwise NULL</returns>
    '''-------------------------------------------------------------------------------------------------
    Public Shared Function GetActiveDcsToDomain(ByVal AvailableDomainControllers As List(Of String), ByVal AuthenticatedDCName As String, ByVal Username As String, ByVal Password As String) As String()
        Try
            Dim defaultNamingContext As String
            Dim _objNamingContext As Object
            Dim _strADSPath As String
            Dim objDirectoryEntry As DirectoryEntry
            Dim objDirectoryServicesCOMException As DirectoryServicesCOMException
            Dim _strDCExceptionMesage As String
            Dim objCOMException As COMException
            Dim _strComExceptionMesage As String


            If AvailableDomainControllers IsNot Nothing AndAlso AvailableDomainControllers.Count > 0 Then
                If DirectoryFunctions.GetNamingContextDistinguishedName(AuthenticatedDCName, Username, Password, "defaultNamingContext", defaultNamingContext, _objNamingContext) Then
                    Dim _ADActiveDCList As New List(Of String)
                    For Each _DCName In AvailableDomainControllers
                        ' Every controller is probed against the default naming context read from
                        ' the authenticated controller, so the list is expected to hold
                        ' controllers of that same domain.
                        _strADSPath = "LDAP://" & _DCName & "/" & defaultNamingContext
                        objDirectoryEntry = Nothing
                        If DirectoryUtilities.OpenDirectoryEntryObject(_strADSPath, Username, Password, AuthenticationTypes.Secure, objDirectoryEntry) Then
                            Try
                                ' A DirectoryEntry binds lazily, so opening it does not prove the
                                ' server answers. RefreshCache forces the bind (Mono has no
                                ' NativeObject) and throws if the controller is unreachable or
                                ' refuses the credentials, so only controllers that get past this
                                ' line are added.
                                objDirectoryEntry.RefreshCache()
                                _ADActiveDCList.Add(_DCName)
                            Catch ex As DirectoryServicesCOMException
                                objDirectoryServicesCOMException = ex
                                _strDCExceptionMesage = "DirectoryServicesCOMException for the server name " & _DCName & Space(1) & objDirectoryServicesCOMException.Message
                                DirectoryUtilities.WriteToLog(Err.Number, _strDCExceptionMesage, _ClassName, "GetActiveDcsToDomain")

                            Catch ex As COMException
                                objCOMException = ex
                                _strComExceptionMesage = "COMException for the server name " & _DCName & Space(1) & objCOMException.Message
                                DirectoryUtilities.WriteToLog(Err.Number, _strComExceptionMesage, _ClassName, "GetActiveDcsToDomain")

                            Catch ex As Exception
                                DirectoryUtilities.WriteToLog(Err.Number, ex.Message & "for " & _DCName, _ClassName, "GetActiveDcsToDomain")
                            End Try
                        End If
                        If objDirectoryEntry IsNot Nothing Then objDirectoryEntry.Dispose()
                    Next
                    ' Returns Nothing, not an empty array, when the input is empty, the naming
                    ' context cannot be read, or no controller answers.
                    If _ADActiveDCList.Count > 0 Then
                        Return _ADActiveDCList.ToArray()
                    End If
                End If
            End If
        Catch ex As Exception
            DirectoryUtilities.WriteToLog(Err.Number, ex.Message, _ClassName, "GetActiveDcsToDomain")
        End Try
    End Function

#End Region

End Class
End Namespace
