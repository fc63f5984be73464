' Runs Active Directory searches and supplies the helpers around them. These helpers build LDAP
' filters and paths, convert between GUIDs, SIDs and account names, turn access masks into
' delegated-task text and report progress to a BackgroundWorker. Most functions catch their own
' exceptions, log them through WriteToLog under "mGlob-DataCom", and return Nothing, an empty
' string or False instead of throwing. GetFilterForGUID feeds the octet-escaped filter used by
' GetSchemaNameForGUID, and GetValidDNSegment escapes the DN that GetPathForDN puts into an
' ADsPath. The values produced by GetFilterForObjects are the lowercase tokens that
' ConstructCombinedFilter recognises once joined with "|". Both Win32 account lookups call the API
' twice, first to size buffers and then to fill them.
Imports System.Security.AccessControl
Imports EVRENOManager60
Imports EVRENOManager60.Support
Imports System.DirectoryServices
Imports System.DirectoryServices.AccountManagement
Imports System.Text
Imports System.DirectoryServices.ActiveDirectory
Imports System.Runtime.InteropServices
Imports System.Runtime.Serialization.Formatters.Binary

Namespace ActiveDirectory
Partial Module AdHelper

    ''' <summary>
    ''' Declared with no return type, so it returns Object: a single SearchResult when
    ''' IsSingleObjectSearch is True, otherwise a SearchResultCollection, and Nothing after any
    ''' handled error. SearchScope is ByRef but only read. The returned collection is IDisposable
    ''' and is not disposed here, so the caller owns it.
    ''' </summary>
    Public Function SearchTheDirectory _
    (ByVal Ddomainentry As DirectoryEntry, _
    ByVal strFilter As String, _
    ByVal pageSize As Integer, _
    ByVal TimeLimit As TimeSpan, _
    Optional ByVal arrPropertiesTOLoad As String() = Nothing, _
    Optional ByVal PropertiesTOCache As String() = Nothing, _
    Optional ByRef SearchScope As System.DirectoryServices.SearchScope = System.DirectoryServices.SearchScope.Subtree, _
    Optional ByVal IsSingleObjectSearch As Boolean = False _
)

        ' Locals hold whichever result kind is returned; only one of them is set on any path.
        Dim mDsearchresultcollection As SearchResultCollection = Nothing : Dim objResult As SearchResult = Nothing
        Dim mDcontainerSearcher As DirectorySearcher = Nothing
        Try
            mDcontainerSearcher = New DirectorySearcher(Ddomainentry)
            ' The Using block disposes the searcher on every exit, including the Return statements
            ' inside the With block.
            Using mDcontainerSearcher
                With mDcontainerSearcher
                    ' With no list given, PropertiesToLoad stays empty and DirectorySearcher then
                    ' loads all of each entry's default properties.
                    If Not arrPropertiesTOLoad Is Nothing Then
                        .PropertiesToLoad.AddRange(arrPropertiesTOLoad)
                    End If
                    ' A nonzero page size makes the server return results in pages, so result sets
                    ' larger than the server's size limit can still be read in full.
                    .PageSize = pageSize
                    .ServerPageTimeLimit = TimeLimit
                    .SearchScope = SearchScope
                    ' A Nothing filter leaves the searcher's default filter "(objectClass=*)" in
                    ' place, which matches every entry in scope.
                    If strFilter IsNot Nothing Then
                        .Filter = strFilter
                    End If
                    Try
                        If IsSingleObjectSearch Then
                            'we need a single object in result collection
                            objResult = .FindOne()
                            Return objResult
                        Else
                            ' FindAll does not run the query until the collection is enumerated,
                            ' so server errors may surface in the caller rather than in the
                            ' catches below.
                            mDsearchresultcollection = .FindAll()
                            Return mDsearchresultcollection
                        End If

                    Catch exInvalidOperation As InvalidOperationException
                        ' The message and inner message are joined with no separator between them;
                        ' Err.Number holds the VB error number the runtime sets from the caught
                        ' exception.
                        Dim strError As String = "InvalidOperationException - " & exInvalidOperation.Message & _
                        "InnerException - " & _
                                If(exInvalidOperation.InnerException Is Nothing _
                                , String.Empty, exInvalidOperation.InnerException.Message)
                        ' After logging, control leaves the inner Try and reaches the final Return
                        ' Nothing.
                        WriteToLog(Err.Number, strError, "mGlob-DataCom", "SearchTheDirectory")
                    Catch exe As NotSupportedException
                        Dim strError As String = "NotSupportedException - " & exe.Message & _
                        "InnerException - " & _
                                If(exe.InnerException Is Nothing _
                                , String.Empty, exe.InnerException.Message)
                        WriteToLog(Err.Number, strError, "mGlob-DataCom", "SearchTheDirectory")
                    Catch exComM As System.Runtime.InteropServices.COMException
                        ' ErrorCode carries the HRESULT reported by the directory provider.
                        Dim strError As String = "COMException - " & exComM.Message & _
                        "ErrorCode - " & exComM.ErrorCode
                        WriteToLog(Err.Number, strError, "mGlob-DataCom", "SearchTheDirectory")
                    End Try

                End With
            End Using

            ' Reached only after one of the three inner catches has logged an error.
            Return Nothing
        Catch ex As Exception
            ' Other exceptions end here, including any raised by the DirectorySearcher constructor
            ' or the property setters.
            WriteToLog(Err.Number, ex.Message, "mGlob-DataCom", "SearchTheDirectory")
            mDsearchresultcollection = Nothing : objResult = Nothing
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Returns the GUID as 16 backslash-escaped hex pairs, which is the form an LDAP filter needs
    ''' to compare an octet-string attribute. Guid.Empty, or any exception, yields an empty string.
    ''' </summary>
    Public Function GetFilterForGUID(ByVal objGUID As Guid) As String
        'This function constructs OCT string for searching GUID
        Try
            If Not objGUID = Guid.Empty Then
                ' ToByteArray gives the binary layout that the Guid(Byte()) constructor reads
                ' back, so the bytes follow storage order rather than the order of the hyphenated
                ' text.
                Dim arrByte() As Byte = objGUID.ToByteArray()
                Dim strFilter As New StringBuilder
                For intloop = 0 To arrByte.Length - 1
                    ' X2 pads to two uppercase digits, so a byte of 10 becomes "\0A" and the full
                    ' result is 48 characters long.
                    strFilter.AppendFormat("\{0}", arrByte(intloop).ToString("X2"))
                Next
                Return strFilter.ToString()
            End If
        Catch ex As Exception
        End Try
        Return String.Empty
    End Function
    'Function to get 128bit byte array to GUID string value
    Public Function GetGUIDForByteArray(ByVal bytArray() As Byte, Optional ByVal IsToUpper As Boolean = False) As String
        ' Guid(Byte()) needs exactly 16 bytes; any other nonzero length raises ArgumentException,
        ' which is logged and turned into an empty string. Callers must pass a non-Nothing array,
        ' because Length is read before the Try can help.
        Try
            If Not bytArray.Length = 0 Then
                Dim gBin As New Guid(bytArray)
                ' ToString uses the default hyphenated lowercase "D" format; IsToUpper only
                ' changes the letter case.
                Dim strBin = gBin.ToString()
                If IsToUpper = True Then strBin = strBin.ToUpper()
                Return strBin
            Else
                Return String.Empty
            End If
        Catch ex As ArgumentException
            WriteToLog(Err.Number, "Not an byte array " & ex.Message, "mGlob-DataCom", "GetGUIDForByteArray")
            Return String.Empty
        End Try
    End Function
    ''' <summary>
    ''' Searches beneath the given entry for an object whose rightsGUID equals the GUID text and
    ''' returns its cn. It returns Nothing when either argument is Nothing, when nothing matches, or
    ''' when an error is logged.
    ''' </summary>
    Public Function GetExtendedRightNameForGUID(ByVal GUID As String, ByVal ExtedndeRightsEntry As DirectoryEntry) As String
        Try
            If Not GUID Is Nothing AndAlso Not ExtedndeRightsEntry Is Nothing Then
                Dim strExtendedRight As String = Nothing
                Dim mDsearcherExtRightGUID As New DirectorySearcher(ExtedndeRightsEntry)
                ' The GUID string is placed in the filter unescaped and without parentheses, so it
                ' must already be in the text form the attribute is compared against.
                Dim strfilter As String = "rightsGUID=" & GUID
                mDsearcherExtRightGUID.Filter = strfilter
                mDsearcherExtRightGUID.PropertiesToLoad.Add("cn")

                Dim objExtendedRightresult As SearchResult = mDsearcherExtRightGUID.FindOne()
                If Not objExtendedRightresult Is Nothing Then
                    ' Only the first cn value is used; if cn is absent, indexing throws and the
                    ' outer catch logs it and returns Nothing.
                    strExtendedRight = objExtendedRightresult.Properties("cn")(0).ToString()
                    Return strExtendedRight
                Else
                    Return Nothing
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "mGlob-DataCom", "GetExtendedRightNameForGUID")
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Maps display names to the lowercase LDAP class tokens, keeping the display name as the key
    ''' and skipping unknown names. For example, {"User","Printer","Group"} gives
    ''' {"User":"user","Group":"group"}. An empty list returns Nothing, as does a duplicate name,
    ''' because Dictionary.Add throws and the catch swallows the exception.
    ''' </summary>
    Public Function GetFilterForObjects _
    (ByVal ObjectsCollection As List(Of String)) As Dictionary(Of String, String)
        Try
            Dim ObjectType As Dictionary(Of String, String) = Nothing
            If Not ObjectsCollection.Count = 0 Then
                ObjectType = New Dictionary(Of String, String)
                For Each strObject As String In ObjectsCollection

                    If strObject = "User" Then
                        ObjectType.Add(strObject, "user")
                    End If

                    If strObject = "Group" Then
                        ObjectType.Add(strObject, "group")
                    End If
                    If strObject = "Contact" Then
                        ObjectType.Add(strObject, "contact")
                    End If

                    If strObject = "OrganizationalUnit" Then
                        ObjectType.Add(strObject, "organizationalUnit")
                    End If

                    If strObject = "Computer" Then
                        ObjectType.Add(strObject, "computer")
                    End If

                    If strObject = "Domain" Then
                        ObjectType.Add(strObject, "domain")
                    End If
                    If strObject = "Container" Then
                        ObjectType.Add(strObject, "container")
                    End If
                    If strObject = "DomainController" Then
                        ObjectType.Add(strObject, "domainController")
                    End If

                Next

            End If
            ' Still Nothing here when the list was empty.
            Return ObjectType
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    Public Function GetPathForDN(ByVal ServerName As String, ByVal strDN As String) _
    As String
        Try
            Dim strpath As String = Nothing
            If Not String.IsNullOrEmpty(ServerName) Then
                If Not String.IsNullOrEmpty(strDN) Then
                    ' The slash must be escaped because an ADsPath uses "/" to separate the server
                    ' part from the DN.
                    strpath = "LDAP://" & ServerName & "/" & GetValidDNSegment(strDN)
                    Return strpath
                End If
            Else
                Return String.Empty
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "mGlob-DataCom", "GetPathForDN")
            Return String.Empty
        End Try
        Return String.Empty

    End Function
    ''' <summary>
    ''' Normalises the capitalisation of five known class names, ignoring case, so "computer"
    ''' becomes "Computer". Other names are passed to ConvertFirstLetterToCapital. A Nothing or
    ''' empty input falls off the end and returns Nothing.
    ''' </summary>
    Public Function GetStandardizedObjectClassNamesAsDefinedPreviously(ByVal strObjectClass As String) _
   As String
        If Not String.IsNullOrEmpty(strObjectClass) Then
            Dim strlstrObjectClass As String
            If String.Compare(strObjectClass, "OrganizationalUnit", True) = 0 Then
                strlstrObjectClass = "OrganizationalUnit"
            ElseIf String.Compare(strObjectClass, "Computer", True) = 0 Then
                strlstrObjectClass = "Computer"

            ElseIf String.Compare(strObjectClass, "Contact", True) = 0 Then
                strlstrObjectClass = "Contact"

            ElseIf String.Compare(strObjectClass, "User", True) = 0 Then
                strlstrObjectClass = "User"

            ElseIf String.Compare(strObjectClass, "Group", True) = 0 Then
                strlstrObjectClass = "Group"
            Else
                strlstrObjectClass = strObjectClass
                DataUtilities.ConvertFirstLetterToCapital(strlstrObjectClass)
            End If
            Return strlstrObjectClass
        End If

    End Function

    'function implemented based on the M$ helpfile
    'under LookupAccountSid. paragraph.
    Public Function ConvertSIDToAccountName _
    (ByVal SID As Security.Principal.SecurityIdentifier, _
    ByVal ServerName As String, _
    ByRef strAccountName As String) As Boolean
        ' These string buffers are passed to LookupAccountSid despite their int prefix.
        Dim intispNamebuff As String = ""
        Dim intdomainNamebuff As String = ""

        Dim intTypeUsed As Int16
        Dim intRetval As Integer
        ' The array holds 101 bytes, which is more than the 68-byte maximum size of a binary SID,
        ' so GetBinaryForm always has room.
        Dim SidBytes(0 To 100) As Byte

        Try
            ' Any exception returns False and leaves strAccountName unchanged.
            ConvertSIDToAccountName = False

            SID.GetBinaryForm(SidBytes, 0)

            ' This first call uses zero-length buffers; its result is overwritten by the second
            ' call, which uses fixed 255-character buffers rather than any reported sizes.
            intRetval = DirectoryConstants.LookupAccountSid(ServerName, _
                        SidBytes, _
                        intispNamebuff, _
                        Len(intispNamebuff), _
                        intdomainNamebuff, _
                        Len(intdomainNamebuff), _
                        intTypeUsed)

            intispNamebuff = StrDup(255, " ")
            intdomainNamebuff = StrDup(255, " ")

            intRetval = DirectoryConstants.LookupAccountSid(ServerName, _
                        SidBytes, _
                        intispNamebuff, _
                        Len(intispNamebuff), _
                        intdomainNamebuff, _
                        Len(intdomainNamebuff), _
                        intTypeUsed)

            ' A nonzero return counts as success.
            If intRetval Then
                ' Each buffer is cut at its first null character. If no null character is present,
                ' InStr returns 0, Left receives -1 and throws, and the catch returns False.
                intdomainNamebuff = Left(intdomainNamebuff, InStr(intdomainNamebuff, vbNullChar) - 1)
                intispNamebuff = Left(intispNamebuff, InStr(intispNamebuff, vbNullChar) - 1)
                If Not String.IsNullOrEmpty(intdomainNamebuff) Then
                    ' Produces "DOMAIN\name", or just the name when the API returns no domain.
                    strAccountName = intdomainNamebuff & "\" & intispNamebuff
                Else
                    strAccountName = intispNamebuff
                End If
                ConvertSIDToAccountName = True
            Else
                ' On lookup failure the caller still receives display text built from the SID
                ' string, together with False.
                strAccountName = "Account Unknown(" & SID.Value & ")"
                ConvertSIDToAccountName = False
            End If
        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Splits on "|", drops empty tokens, and ORs one sub-filter for each recognised token. For
    ''' example, "user|group" becomes
    ''' "(|(&amp;(objectCategory=person)(objectClass=user))(objectCategory=group))". Unrecognised
    ''' tokens add nothing. Trim applies only to the whole string, so spaces around inner tokens
    ''' stop them from matching. A Nothing input is caught and gives an empty string.
    ''' </summary>
    Public Function ConstructCombinedFilter(ByVal CombinedFilter As String) As String
        Try
            CombinedFilter = CombinedFilter.Trim()
            Dim strObjectClasses As String() = CombinedFilter.Split(New Char() {"|"c})
            Dim Objects As New List(Of String)()
            For Each str As String In strObjectClasses
                If Not String.IsNullOrEmpty(str) Then
                    Objects.Add(str)
                End If
            Next
            Dim strFinalFilter As String = "(|"
            For Each strObject As String In Objects
                If strObject = "user" Then
                    ' The person category keeps computer objects, whose class also derives from
                    ' user, out of this branch.
                    strFinalFilter += "(&(objectCategory=person)(objectClass=user))"
                End If
                If strObject = "contact" Then
                    strFinalFilter += "(&(objectCategory=person)(objectClass=contact))"
                End If
                If strObject = "computer" Then
                    strFinalFilter += "(objectCategory=Computer)"
                End If
                If strObject = "group" Then
                    strFinalFilter += "(objectCategory=group)"
                End If
                If strObject = "organizationalUnit" Then
                    strFinalFilter += "(objectCategory=organizationalUnit)"
                End If
                If strObject = "domainController" Then
                    ' The OID is the LDAP bitwise-AND matching rule, so this matches computer
                    ' entries whose userAccountControl has every bit of 532480 set.
                    strFinalFilter += "(&(objectclass=computer)(useraccountcontrol:1.2.840.113556.1.4.803:=532480))"
                End If
                If strObject = "domain" Then
                    strFinalFilter += "(objectclass=domain)"
                End If
                If strObject = "container" Then
                    strFinalFilter += "(objectclass=container)"
                End If
            Next

            ' If no token was recognised, the filter is still the bare "(|" opener, and an empty
            ' string is returned instead of an invalid filter.
            If strFinalFilter <> "(|" Then
                strFinalFilter += ")"
            Else
                strFinalFilter = String.Empty
            End If
            Return strFinalFilter
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Binds to the schema path with Secure authentication and looks up the class or attribute
    ''' whose schemaIDGUID matches, returning its ldapDisplayName through strObject. No match
    ''' returns False with strObject unchanged; an exception returns False with strObject emptied.
    ''' </summary>
    Public Function GetSchemaNameForGUID(ByRef strObject As String, ByRef objGUID As Guid, ByRef strSchemaPath As String, ByVal strUserName As String, ByVal strPassWord As String) As Boolean
        Try
            Dim mDomainEntry As System.DirectoryServices.DirectoryEntry
            OpenDirectoryEntryObject(strSchemaPath, strUserName, strPassWord, System.DirectoryServices.AuthenticationTypes.Secure, mDomainEntry)
            Dim mDirectorySearcher As DirectorySearcher = New DirectorySearcher(mDomainEntry)


            Dim mDSearchResultCollection As SearchResultCollection = Nothing
            ' The GUID must be octet-escaped because schemaIDGUID is compared as binary data.
            Dim strGUIDForSearch As String = GetFilterForGUID(objGUID)

            Using mDirectorySearcher
                With mDirectorySearcher
                    .PropertiesToLoad.Add("ldapDisplayName")
                    .Filter = String.Format("schemaIDGUID={0}", strGUIDForSearch)

                    Dim MDSearchResult As SearchResult = .FindOne()
                    ' The entry is disposed right after FindOne, because the loaded properties are
                    ' already held by the SearchResult.
                    mDomainEntry.Dispose()
                    If Not MDSearchResult Is Nothing Then
                        ' The property value is an Object, converted to String when it is
                        ' assigned.
                        strObject = MDSearchResult.Properties("ldapDisplayName")(0)
                        Return True
                    End If
                End With
            End Using
            Return False

        Catch ex As Exception
            strObject = String.Empty
            Return False
        End Try
    End Function


    Public Sub UpdateBackGroundWorker(ByRef bw As System.ComponentModel.BackgroundWorker, _
    ByRef mProcessDetail As MelteRio.ProcessDetailInfo, _
    Optional ByRef Percentage As Integer = 0)

        ' Passes the percentage and the detail object as UserState to the ProgressChanged handler.
        ' ReportProgress throws InvalidOperationException unless the worker has
        ' WorkerReportsProgress set to True.
        bw.ReportProgress(Percentage, mProcessDetail)

    End Sub
    Public Function Percentage(ByRef BigCount As Integer, ByRef SmallCount As Integer) As Integer

        Dim intPercent As Integer
        Try
            ' The "/" operator divides as Double and the conversion to Integer rounds, so 1 of 3
            ' gives 33 and 2 of 3 gives 67. When BigCount is 0 the result is Infinity or NaN, the
            ' conversion throws OverflowException, and the catch returns 0.
            intPercent = (SmallCount / BigCount) * 100
        Catch
            intPercent = 0
        End Try

        Return intPercent
    End Function
    'most of the time the overall count will be null so it is made optional
    Public Sub GetProcessInfo _
    (ByRef strOverallDescription As String, _
    ByRef strCurrentDescription As String, _
    ByRef blnCancelButtonEnabled As Boolean, _
    ByRef processInfo As MelteRio.ProcessDetailInfo, _
    Optional ByVal lngOverallCount As Long = Nothing _
    )

        ' The values are copied into the shared detail object that UpdateBackGroundWorker later
        ' hands to the worker.
        processInfo.CurrentProcessInfo = strCurrentDescription
        processInfo.OverAllProcessInfo = strOverallDescription
        processInfo.IsCancelButtonEnabled = blnCancelButtonEnabled
        ' When the count is omitted, its Nothing default arrives as 0.
        processInfo.OverAllCount = lngOverallCount

    End Sub

    ''' <summary>
    ''' Appends one text line to DelegatedTasks for each bit pattern fully present in
    ''' CumulativeAccessMaskValue. Each test requires every bit of its constant, and all tests
    ''' except the 6/4 pair are independent, so one mask can add several lines. The collection is
    ''' not cleared first, so a repeated call appends the lines again.
    ''' </summary>
    Public Sub InterpretDelegatedAccessMask(ByRef objDelegatedRight As AccountAccessEntry)
        Dim strDelegatedTasks As String

        'This code will evaluate the cumulative access mask for a user, group or contact and populate the "DelegatedTask" collection 
        If (objDelegatedRight.CumulativeAccessMaskValue And 32769) = 32769 Then
            ' 32769 is 32768 + 1, so both bits must be set.
            strDelegatedTasks = "Create, delete, and manage user accounts"
            objDelegatedRight.DelegatedTasks.Add(strDelegatedTasks)
        End If

        ' 65552 is 65536 + 16, so both bits are required.
        If (objDelegatedRight.CumulativeAccessMaskValue And 65552) = 65552 Then
            strDelegatedTasks = "Create, delete and manage groups"
            objDelegatedRight.DelegatedTasks.Add(strDelegatedTasks)
        End If

        ' 132096 is 131072 + 1024.
        If (objDelegatedRight.CumulativeAccessMaskValue And 132096) = 132096 Then
            strDelegatedTasks = "Create, delete, and manage inetOrgPerson accounts"
            objDelegatedRight.DelegatedTasks.Add(strDelegatedTasks)
        End If

        If (objDelegatedRight.CumulativeAccessMaskValue And 6) = 6 Then
            ' 6 is 4 + 2; when both bits are set, only this text is added and the ElseIf below is
            ' skipped.
            strDelegatedTasks = "Reset user passwords and force password change at next logon"
            objDelegatedRight.DelegatedTasks.Add(strDelegatedTasks)
        ElseIf (objDelegatedRight.CumulativeAccessMaskValue And 4) = 4 Then
            ' Reached only when bit 4 is set without bit 2. For example, a mask of 12 lands here
            ' and also passes the test for 8 below.
            strDelegatedTasks = "Reset user passwords on user accounts (For Windows Server 2000 only)"
            objDelegatedRight.DelegatedTasks.Add(strDelegatedTasks)
        End If

        If (objDelegatedRight.CumulativeAccessMaskValue And 32) = 32 Then
            strDelegatedTasks = "Modify the membership of a group"
            objDelegatedRight.DelegatedTasks.Add(strDelegatedTasks)
        End If

        If (objDelegatedRight.CumulativeAccessMaskValue And 8) = 8 Then
            strDelegatedTasks = "Read all user information"
            objDelegatedRight.DelegatedTasks.Add(strDelegatedTasks)
        End If
        If (objDelegatedRight.CumulativeAccessMaskValue And 192) = 192 Then
            ' 192 is 128 + 64, so a mask with only 64 adds nothing here.
            strDelegatedTasks = "Manage Group Policy links"
            objDelegatedRight.DelegatedTasks.Add(strDelegatedTasks)
        End If

        If (objDelegatedRight.CumulativeAccessMaskValue And 256) = 256 Then
            strDelegatedTasks = "Generate Resultant Set of Policy (Planning)"
            objDelegatedRight.DelegatedTasks.Add(strDelegatedTasks)
        End If

        If (objDelegatedRight.CumulativeAccessMaskValue And 512) = 512 Then
            strDelegatedTasks = "Generate Resultant Set of Policy (Logging)"
            objDelegatedRight.DelegatedTasks.Add(strDelegatedTasks)
        End If

        'this block is executed if cheking for inetorgperson object users
        If (objDelegatedRight.CumulativeAccessMaskValue And 6144) = 6144 Then
            ' 6144 is 4096 + 2048.
            strDelegatedTasks = "Reset inetOrgPerson passwords and force password change at next logon"
            objDelegatedRight.DelegatedTasks.Add(strDelegatedTasks)
        End If
        If (objDelegatedRight.CumulativeAccessMaskValue And 8192) = 8192 Then
            strDelegatedTasks = "Read all inetOrgPerson information"
            objDelegatedRight.DelegatedTasks.Add(strDelegatedTasks)
        End If

        If (objDelegatedRight.CumulativeAccessMaskValue And 274432) = 274432 Then
            ' 274432 is 262144 + 8192 + 4096. Any mask passing this also passes the 8192 test, and
            ' if bit 2048 is also set, the same reset text is added a second time.
            strDelegatedTasks = "Reset inetOrgPerson passwords and force password change at next logon"
            objDelegatedRight.DelegatedTasks.Add(strDelegatedTasks)
        End If

        If (objDelegatedRight.CumulativeAccessMaskValue And 524296) = 524296 Then
            ' 524296 is 524288 + 8, so a mask matching here has already matched the test for 8.
            strDelegatedTasks = "Reset user passwords and force password change at next logon"
            objDelegatedRight.DelegatedTasks.Add(strDelegatedTasks)
        End If
        'For Win2k8 server
        If (objDelegatedRight.CumulativeAccessMaskValue And 3145728) = 3145728 Then
            ' 3145728 is 2097152 + 1048576; both bits are needed.
            strDelegatedTasks = "Create, delete, and manage WMI filters" & _
                                " (For Windows Server 2008 and its successive versions only)"
            objDelegatedRight.DelegatedTasks.Add(strDelegatedTasks)
        End If

        If (objDelegatedRight.CumulativeAccessMaskValue And 16384) = 16384 Then
            strDelegatedTasks = "Join a computer to the domain"
            objDelegatedRight.DelegatedTasks.Add(strDelegatedTasks)
        End If

    End Sub

    'The following piece of code worked in both XP and Windows 2000
    'Platforms. Hence it may be considered stable
    'tested in windows XP 64 bit
    Public Function GetAccountSid(ByVal username As String, ByVal systemname As String) As String
        ' Returns the account's SID in string form, such as "S-1-5-...", or an empty string if the
        ' lookup fails.
        Dim sid As IntPtr = Nothing
        Dim sidsize, domainsize As Integer
        Dim peUse As Integer
        Dim stringSid As IntPtr = Nothing
        Dim ret As Boolean
        Dim strConvSid As String = String.Empty
        Dim sb As New StringBuilder
        Dim strSid As String = ""
        Try

            ' This sizing call passes no SID buffer. LookupAccountName then fails while writing
            ' the required SID and domain sizes into sidsize and domainsize.
            ret = LookupAccountName(systemname, username, IntPtr.Zero, sidsize, _
                                     Nothing, domainsize, peUse)
            ' The second call fills this unmanaged buffer, and it must be freed on every path that
            ' allocates it.
            sid = Marshal.AllocHGlobal(sidsize)
            sb.EnsureCapacity(domainsize)

            ret = LookupAccountName(systemname, username, sid, sidsize, _
                                     Space(domainsize), domainsize, peUse)

            If ret Then
                ' ConvertSidToStringSid allocates the string on the native side, so it is copied
                ' into managed memory before it is freed.
                If ConvertSidToStringSid(sid, stringSid) Then
                    Dim strConvSid1 As String = Marshal.PtrToStringAuto(stringSid)
                    strSid = strConvSid1
                    Marshal.FreeHGlobal(stringSid)
                End If
            End If
            Marshal.FreeHGlobal(sid)
            ' If the first attempt produced nothing, the whole size-then-fill sequence is repeated
            ' once; the result stays empty if that attempt also fails.
            If strSid = "" Then
                If strSid = "" Then
                    ret = LookupAccountName(systemname, username, IntPtr.Zero, sidsize, _
                                          Nothing, domainsize, peUse)
                    sid = Marshal.AllocHGlobal(sidsize)
                    sb.EnsureCapacity(domainsize)

                    ret = LookupAccountName(systemname, username, sid, sidsize, _
                                             Space(domainsize), domainsize, peUse)

                    If ret Then
                        If ConvertSidToStringSid(sid, stringSid) Then
                            Dim strConvSid1 As String = Marshal.PtrToStringAuto(stringSid)
                            strSid = strConvSid1
                            Marshal.FreeHGlobal(stringSid)
                        End If
                    End If
                    Marshal.FreeHGlobal(sid)
                End If
            End If
        Catch ex As Exception
            ' Whatever strSid held when the error occurred is still returned.
            WriteToLog(Err.Number, Err.Description, "mGlob-DataCom", "GetAccountSid")
        End Try
        Return strSid
    End Function

    ''' <summary>
    ''' Escapes each "/" as "\/" so the DN can be placed after the server part of an ADsPath.
    ''' Nothing or "" is returned unchanged. The function is not idempotent: an existing "\/"
    ''' becomes "\\/", so apply it only once.
    ''' </summary>
    Public Function GetValidDNSegment(ByVal strDN As String) As String

        Dim strValidDNSegment As String = String.Empty

        If Not String.IsNullOrEmpty(strDN) Then
            If strDN.Contains("/") Then
                strValidDNSegment = strDN.Replace("/", "\/")
            Else
                strValidDNSegment = strDN
            End If
            ' Assigning to the function name sets the return value, which is returned when the
            ' function reaches End Function.
            GetValidDNSegment = strValidDNSegment
            strValidDNSegment = String.Empty
        Else
            Return strDN
        End If

    End Function
    Public Function GetPrimaryGroupIDForGroupSID(ByVal strGroupSID As String) As String

        Dim strpriGrouID As String = String.Empty
        If Not String.IsNullOrEmpty(strGroupSID) Then

            Try
                ' The constructor only validates the input: a malformed SID throws
                ' ArgumentException, which becomes an empty string.
                Dim objSid As New Security.Principal.SecurityIdentifier(strGroupSID)
                Dim indexLastDash As Integer = strGroupSID.LastIndexOf("-")
                If indexLastDash <> -1 Then

                    ' Returns the last sub-authority, the relative identifier, so
                    ' "S-1-5-21-1-2-3-513" gives "513".
                    strpriGrouID = strGroupSID.Substring(indexLastDash + 1)
                End If
            Catch ex As ArgumentException
                Return String.Empty
            End Try
        Else
            ' An empty or Nothing SID is logged and gives an empty string.
            WriteToLog(0, "empty sid string", "mGlob-DataCom", " GetPrimaryGroupIDForGroupSID")
        End If
        Return strpriGrouID

    End Function
    Public Function GetSubGroupMemberRepresentation(ByVal Member As String, ByVal MemberUPN As String) As String

        Dim strMemberUPN As String = String.Empty
        If Not String.IsNullOrEmpty(MemberUPN) Then
            'MemberUPN comes within parentheses; we are taking out the UPN (out of parentheses())
            strMemberUPN = DataUtilities.GetBoundedWord(MemberUPN, New String() {"(", ")"})

        End If
        ' The space is always added, so an empty MemberUPN gives "Member " with a trailing space.
        Return Member & Space(1) & strMemberUPN

    End Function
    ''' <summary>
    ''' Opens a DirectoryServer context for the named DC and proves it works by fetching the schema
    ''' through it. If the server is down, it retries once with the DC's dnsHostName. It returns the
    ''' working context, or Nothing.
    ''' </summary>
    Public Function SelectSuitableConnectionFormat _
    (ByVal strDCName As String, ByVal strUserName As String, ByVal strPassword As String _
    ) As DirectoryContext

        Dim mcontextSchema As DirectoryContext = Nothing
        Dim objActiveDirectorySchema As Object
        Dim DCName As String = String.Empty
        objActiveDirectorySchema = Nothing
        Dim mCOntextType As DirectoryContextType = DirectoryContextType.DirectoryServer
        'Gets the System.DirectoryServices.ActiveDirectory.ActiveDirectorySchema Object for the Active Directory Schema in the Current Forest under the Current Security Context.
        OpenContext(mCOntextType, strDCName, strUserName, strPassword, mcontextSchema)
        Try
            If Not mcontextSchema Is Nothing Then
                ' GetSchema forces contact with the server, so failures surface here rather than
                ' in later calls that use the returned context.
                objActiveDirectorySchema = ActiveDirectorySchema.GetSchema(mcontextSchema)
                Return mcontextSchema
            End If
        Catch ex As ActiveDirectoryServerDownException
            WriteToLog _
        (Err.Number, ex.Message & "-using the dc name" & strDCName, _
        "mGlob-DataCom", "selectsuitableconnectionformat")
            mcontextSchema = Nothing : objActiveDirectorySchema = Nothing

            ' Exceptions raised during this retry, including from OpenContext or GetSchema, are
            ' not handled by the sibling catches and propagate to the caller.
            DCName = GetDomainControllerProperties _
            (strDCName, strUserName, strPassword, "dnsHostName")
            If Not DCName Is Nothing Then
                mCOntextType = DirectoryContextType.DirectoryServer
                OpenContext(mCOntextType, DCName, strUserName, strPassword, mcontextSchema)

                objActiveDirectorySchema = ActiveDirectorySchema.GetSchema(mcontextSchema)
            End If
            Return mcontextSchema
        Catch ex1 As UnauthorizedAccessException
            ' A new exception is thrown, so the original message and stack trace do not reach the
            ' caller.
            Throw New UnauthorizedAccessException
        Catch ex As Exception
            WriteToLog _
            (Err.Number, ex.Message & "-using the dc name" & strDCName, "mGlob-DataCom", "selectsuitableconnectionformat")
            mcontextSchema = Nothing
            ' This path and a Nothing context from OpenContext both leave the caller with Nothing.
            Return Nothing
        Finally
            objActiveDirectorySchema = Nothing
        End Try


    End Function
    Public Sub GetObjectAttributeEditor _
    (ByVal strDCName As String, _
    ByVal strUserName As String, _
    ByVal strPassword As String, _
    ByVal strObjectName As String, _
    ByVal strADEnumerationDBName As String, _
    ByRef strReportDBName As String, _
    ByRef strAccountName As String)
    End Sub
End Module
End Namespace
