' Stand-in for the LDAP provider of ADSI (Active Directory Service Interfaces), which is Windows COM:
' GetObject("LDAP://server/dn"), GetObject("LDAP:").OpenDSObject(...) and the IADs members that the
' program calls on the bound object (Get, GetEx, GetInfo, GetInfoEx, SetOption, Name, Class,
' ADsPath, Parent, GUID, Filter, IADsUser's PasswordLastChanged, the enumeration of a container's
' children and the attributes read as properties); its GC provider ("GC://", "GC:") binds the same
' directory. It reads the directory through System.DirectoryServices and hands values back in ADSI's
' types: Integer8 attributes as IADsLargeInteger, Integer-syntax attributes as numbers, generalized
' times as dates, objectGUID and objectSid as bytes.
' Of the WinNT provider it binds domain users ("WinNT://server/name,user"), for their userFlags.
' VB's GetObject binds a moniker through COM, which Mono lacks, so this file is compiled into each
' project that binds LDAP paths; its GetObject, a member of the project's root namespace, wins over
' Microsoft.VisualBasic's. Any other moniker goes on to Microsoft.VisualBasic's GetObject.
Imports System.DirectoryServices
Imports System.Runtime.InteropServices
Imports System.Security.Principal
Imports System.Text.RegularExpressions

Friend Module AdsiBinding
    Friend Function GetObject(Optional ByVal PathName As String = Nothing, Optional ByVal [Class] As String = Nothing) As Object
        If [Class] Is Nothing AndAlso PathName IsNot Nothing Then
            If String.Equals(PathName, "LDAP:", StringComparison.OrdinalIgnoreCase) OrElse String.Equals(PathName, "GC:", StringComparison.OrdinalIgnoreCase) Then Return New AdsLdapNamespace()
            If AdsObject.IsLdapPath(PathName) Then Return New AdsObject(PathName, Nothing, Nothing)
            If String.Equals(PathName, "WinNT:", StringComparison.OrdinalIgnoreCase) Then Return New AdsWinNTNamespace()
            If AdsWinNTUser.IsUserPath(PathName) Then Return New AdsWinNTUser(PathName, Nothing, Nothing)
        End If
        Return Microsoft.VisualBasic.Interaction.GetObject(PathName, [Class])
    End Function
End Module

''' <summary>The "LDAP:" (and "GC:") namespace object, which binds with other credentials.</summary>
Friend Class AdsLdapNamespace
    Public Function OpenDSObject(ByVal lpszDNName As String, ByVal lpszUserName As String, ByVal lpszPassword As String, ByVal lnReserved As Integer) As Object
        Return New AdsObject(lpszDNName, lpszUserName, lpszPassword)
    End Function
End Class

''' <summary>The "WinNT:" namespace object, which binds with other credentials.</summary>
Friend Class AdsWinNTNamespace
    Public Function OpenDSObject(ByVal lpszDNName As String, ByVal lpszUserName As String, ByVal lpszPassword As String, ByVal lnReserved As Integer) As Object
        Return New AdsWinNTUser(lpszDNName, lpszUserName, lpszPassword)
    End Function
End Class

''' <summary>
''' A domain user bound through the WinNT provider, "WinNT://server/samAccountName,user": the account
''' is looked up by its sAMAccountName in the server's default naming context. Its userFlags are the
''' account's userAccountControl with the bits that the WinNT provider works out itself: locked out
''' (0x10) while lockoutTime is within the domain's lockoutDuration, and password expired (0x800000)
''' when pwdLastSet is 0 or older than the domain's maxPwdAge, unless the password never expires.
''' </summary>
Friend Class AdsWinNTUser
    Private Const NERR_UserNotFound As Integer = &H800708AD
    Private Const E_ADS_PROPERTY_NOT_FOUND As Integer = &H8000500D
    Private Const UF_LOCKOUT As Integer = &H10
    Private Const UF_DONT_EXPIRE_PASSWD As Integer = &H10000
    Private Const UF_PASSWORD_EXPIRED As Integer = &H800000

    Private ReadOnly _user As AdsObject
    Private ReadOnly _domain As AdsObject

    Friend Shared Function IsUserPath(ByVal path As String) As Boolean
        Return Regex.IsMatch(path, "^WinNT://[^/]+/[^/,]+,user$", RegexOptions.IgnoreCase)
    End Function

    Friend Sub New(ByVal path As String, ByVal user As String, ByVal password As String)
        Dim m As Match = Regex.Match(path, "^WinNT://([^/]+)/([^/,]+),user$", RegexOptions.IgnoreCase)
        Dim strServer As String = m.Groups(1).Value
        Dim strDomainDN As String = CStr(New AdsObject("LDAP://" & strServer & "/RootDSE", user, password).Get("defaultNamingContext"))
        Dim objSearchRoot As DirectoryEntry = If(String.IsNullOrEmpty(user), New DirectoryEntry("LDAP://" & strServer & "/" & strDomainDN), New DirectoryEntry("LDAP://" & strServer & "/" & strDomainDN, user, password, AuthenticationTypes.Secure))
        Dim strName As String = Regex.Replace(m.Groups(2).Value, "[*()\\]", Function(c) "\" & AscW(c.Value(0)).ToString("x2"))
        Dim objResult As SearchResult
        Using objSearcher As New DirectorySearcher(objSearchRoot, "(&(objectClass=user)(sAMAccountName=" & strName & "))", New String() {"distinguishedName"})
            objResult = objSearcher.FindOne()
        End Using
        If objResult Is Nothing Then Throw New COMException("The user name could not be found.", NERR_UserNotFound)
        _user = New AdsObject("LDAP://" & strServer & "/" & CStr(objResult.Properties("distinguishedName")(0)), user, password)
        _domain = New AdsObject("LDAP://" & strServer & "/" & strDomainDN, user, password)
    End Sub

    Public Sub GetInfoEx(ByVal vProperties As Object, ByVal lnReserved As Integer)
        _user.GetInfo()
    End Sub

    Public Function [Get](ByVal bstrName As String) As Object
        If Not String.Equals(bstrName, "userFlags", StringComparison.OrdinalIgnoreCase) Then
            Throw New COMException("The directory property cannot be found in the cache.", E_ADS_PROPERTY_NOT_FOUND)
        End If
        Dim intFlags As Integer = CInt(_user.Get("userAccountControl"))
        Dim lngNow As Long = DateTime.UtcNow.ToFileTimeUtc()
        Dim lngLockoutTime As Long = Integer8Of(_user, "lockoutTime")
        If lngLockoutTime <> 0 AndAlso lngLockoutTime + Math.Abs(Integer8Of(_domain, "lockoutDuration")) > lngNow Then
            intFlags = intFlags Or UF_LOCKOUT
        End If
        If (intFlags And UF_DONT_EXPIRE_PASSWD) = 0 Then
            Dim lngPwdLastSet As Long = Integer8Of(_user, "pwdLastSet")
            Dim lngMaxPwdAge As Long = Math.Abs(Integer8Of(_domain, "maxPwdAge"))
            If lngPwdLastSet = 0 OrElse (lngMaxPwdAge <> 0 AndAlso lngPwdLastSet + lngMaxPwdAge < lngNow) Then
                intFlags = intFlags Or UF_PASSWORD_EXPIRED
            End If
        End If
        Return intFlags
    End Function

    ''' <summary>An Integer8 attribute as a number; an unset one counts as 0.</summary>
    Private Shared Function Integer8Of(ByVal objEntry As AdsObject, ByVal strName As String) As Long
        Dim objValue As ActiveDs.IADsLargeInteger
        Try
            objValue = CType(objEntry.Get(strName), ActiveDs.IADsLargeInteger)
        Catch ex As COMException
            Return 0
        End Try
        Return AdsLargeInteger.ToLong(objValue)
    End Function
End Class

''' <summary>An Integer8 value (IADsLargeInteger).</summary>
Friend Class AdsLargeInteger
    Implements ActiveDs.IADsLargeInteger

    Public Property HighPart As Integer Implements ActiveDs.IADsLargeInteger.HighPart
    Public Property LowPart As Integer Implements ActiveDs.IADsLargeInteger.LowPart

    Friend Sub New(ByVal value As Long)
        Dim lngLow As Long = value And &HFFFFFFFFL
        HighPart = CInt(value >> 32)
        LowPart = CInt(If(lngLow > Integer.MaxValue, lngLow - &H100000000L, lngLow))
    End Sub

    ''' <summary>The number that an IADsLargeInteger's two halves make.</summary>
    Friend Shared Function ToLong(ByVal value As ActiveDs.IADsLargeInteger) As Long
        Return (CLng(value.HighPart) << 32) Or (CLng(value.LowPart) And &HFFFFFFFFL)
    End Function
End Class

''' <summary>An object of the directory bound through its ADsPath (IADs, IADsContainer).</summary>
Friend Class AdsObject
    Implements IEnumerable

    Private Const E_ADS_PROPERTY_NOT_FOUND As Integer = &H8000500D
    Private Const ERROR_DS_NO_SUCH_OBJECT As Integer = &H80072030
    Private Const ERROR_DS_SERVER_DOWN As Integer = &H8007203A
    Private Const ERROR_LOGON_FAILURE As Integer = &H8007052E
    Private Const E_FAIL As Integer = &H80004005

    ''' <summary>The Integer8 attributes that ADSI hands back as IADsLargeInteger.</summary>
    Private Shared ReadOnly LargeIntegerAttributes As New HashSet(Of String)(New String() {
        "accountexpires", "badpasswordtime", "creationtime", "forcelogoff", "lastlogoff", "lastlogon",
        "lastlogontimestamp", "lockoutduration", "lockoutobservationwindow", "lockouttime", "maxpwdage",
        "minpwdage", "modifiedcount", "pwdlastset", "usnchanged", "usncreated", "msds-maximumpasswordage",
        "msds-minimumpasswordage", "msds-lockoutduration", "msds-lockoutobservationwindow"}, StringComparer.OrdinalIgnoreCase)

    ''' <summary>Per server, the attributes of Integer syntax in its schema, which ADSI hands back as numbers.</summary>
    Private Shared ReadOnly IntegerAttributes As New Dictionary(Of String, HashSet(Of String))(StringComparer.OrdinalIgnoreCase)

    Private ReadOnly _path As String
    Private ReadOnly _server As String
    Private ReadOnly _user As String
    Private ReadOnly _password As String
    Private ReadOnly _entry As DirectoryEntry
    Private _options As New Dictionary(Of Integer, Object)

    Public Property Filter As Object

    Friend Shared Function IsLdapPath(ByVal path As String) As Boolean
        Return Regex.IsMatch(path, "^(LDAP|GC)://[^/]+", RegexOptions.IgnoreCase)
    End Function

    Friend Sub New(ByVal path As String, ByVal user As String, ByVal password As String)
        Dim m As Match = Regex.Match(path, "^(?:LDAP|GC)://([^/]+)(?:/(.*))?$", RegexOptions.IgnoreCase)
        _path = path
        _server = m.Groups(1).Value
        _user = user
        _password = password
        ' Mono knows neither the GC provider nor the RootDSE path: the server's own LDAP address
        ' reads its RootDSE.
        Dim strDN As String = m.Groups(2).Value
        Dim strEntryPath As String = "LDAP://" & _server & If(String.Equals(strDN, "RootDSE", StringComparison.OrdinalIgnoreCase) OrElse strDN = "", "", "/" & strDN)
        If String.IsNullOrEmpty(user) Then
            _entry = New DirectoryEntry(strEntryPath)
        Else
            _entry = New DirectoryEntry(strEntryPath, user, password, AuthenticationTypes.Secure)
        End If
        ' ADSI binds at once, so a missing object or an unreachable server fails here.
        Refresh()
    End Sub

    Private Sub Refresh()
        Try
            _entry.RefreshCache()
        Catch ex As Exception
            Throw New COMException(ex.Message, ErrorCodeOf(ex))
        End Try
    End Sub

    Private Shared Function ErrorCodeOf(ByVal ex As Exception) As Integer
        Dim strMessage As String = ex.Message.ToLowerInvariant()
        If strMessage.Contains("no such object") Then Return ERROR_DS_NO_SUCH_OBJECT
        If strMessage.Contains("invalid credentials") Then Return ERROR_LOGON_FAILURE
        If strMessage.Contains("connect") OrElse TypeOf ex Is Net.Sockets.SocketException Then Return ERROR_DS_SERVER_DOWN
        Return E_FAIL
    End Function

    Public ReadOnly Property ADsPath As String
        Get
            Return _path
        End Get
    End Property

    Public ReadOnly Property Name As String
        Get
            Return _entry.Name
        End Get
    End Property

    Public ReadOnly Property [Class] As String
        Get
            Return _entry.SchemaClassName
        End Get
    End Property

    Public ReadOnly Property Parent As String
        Get
            Dim strParentDN As String = String.Join(",", CStr(_entry.Properties("distinguishedName").Value).Split(","c).Skip(1))
            Return "LDAP://" & _server & "/" & strParentDN
        End Get
    End Property

    ''' <summary>The objectGUID as 32 hex digits, in the order of its bytes.</summary>
    Public ReadOnly Property GUID As String
        Get
            Return String.Concat(CType([Get]("objectGUID"), Byte()).Select(Function(b) b.ToString("x2")))
        End Get
    End Property

    ''' <summary>IADsUser's PasswordLastChanged: pwdLastSet in local time; unset, it raises as Get does.</summary>
    Public ReadOnly Property PasswordLastChanged As Date
        Get
            Return Date.FromFileTime(AdsLargeInteger.ToLong(CType([Get]("pwdLastSet"), AdsLargeInteger)))
        End Get
    End Property

    Public Function [Get](ByVal bstrName As String) As Object
        If String.Equals(bstrName, "ntSecurityDescriptor", StringComparison.OrdinalIgnoreCase) Then
            Return New AdsSecurityDescriptor(_server, CStr(_entry.Properties("distinguishedName").Value), _user, _password)
        End If
        Dim values As Object() = ValuesOf(bstrName)
        If values.Length = 1 Then Return values(0)
        Return values
    End Function

    Public Function GetEx(ByVal bstrName As String) As Object
        Return ValuesOf(bstrName)
    End Function

    Public Sub GetInfo()
        Refresh()
    End Sub

    Public Sub GetInfoEx(ByVal vProperties As Object, ByVal lnReserved As Integer)
        Refresh()
    End Sub

    Public Sub SetOption(ByVal lnControlCode As Integer, ByVal vProp As Object)
        _options(lnControlCode) = vProp
    End Sub

    ''' <summary>The members of a group, bound one by one.</summary>
    Public Function Members() As IEnumerable
        Return _entry.Properties("member").Cast(Of Object)().Select(Function(dn) New AdsObject("LDAP://" & _server & "/" & CStr(dn), _user, _password)).ToList()
    End Function

    ''' <summary>The children of a container, of the classes in Filter when it is set.</summary>
    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Dim classes As New List(Of String)
        If TypeOf Filter Is Array Then
            For Each c As Object In CType(Filter, Array)
                classes.Add(CStr(c).ToLowerInvariant())
            Next
        End If
        Dim children As New List(Of Object)
        For Each child As DirectoryEntry In _entry.Children
            If classes.Count = 0 OrElse classes.Contains(child.SchemaClassName.ToLowerInvariant()) Then
                children.Add(New AdsObject("LDAP://" & _server & "/" & CStr(child.Properties("distinguishedName").Value), _user, _password))
            End If
        Next
        Return children.GetEnumerator()
    End Function

    ''' <summary>The attributes that the program reads as properties of the object, as ADSI gives them.</summary>
    Public ReadOnly Property OU As Object
        Get
            Return [Get]("ou")
        End Get
    End Property

    Public ReadOnly Property gPLink As Object
        Get
            Return [Get]("gPLink")
        End Get
    End Property

    Public ReadOnly Property gPOptions As Object
        Get
            Return [Get]("gPOptions")
        End Get
    End Property

    Public ReadOnly Property primaryGroupID As Object
        Get
            Return [Get]("primaryGroupID")
        End Get
    End Property

    ''' <summary>Whether the server's schema gives the attribute the Integer syntax, read once from its subschema entry.</summary>
    Private Function IsIntegerAttribute(ByVal strName As String) As Boolean
        Dim names As HashSet(Of String) = Nothing
        SyncLock IntegerAttributes
            If Not IntegerAttributes.TryGetValue(_server, names) Then
                names = New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
                Dim strSubschemaDN As String
                Using objSearcher As New DirectorySearcher(EntryOf(_server, "", _user, _password), "(objectClass=*)", New String() {"subschemaSubentry"}, SearchScope.Base)
                    strSubschemaDN = CStr(objSearcher.FindOne().Properties("subschemaSubentry")(0))
                End Using
                Using objSearcher As New DirectorySearcher(EntryOf(_server, strSubschemaDN, _user, _password), "(objectClass=subschema)", New String() {"attributeTypes"}, SearchScope.Base)
                    For Each strType As String In objSearcher.FindOne().Properties("attributeTypes")
                        If Regex.IsMatch(strType, "SYNTAX\s+'?1\.3\.6\.1\.4\.1\.1466\.115\.121\.1\.27\b") Then
                            For Each m As Match In Regex.Matches(Regex.Match(strType, "NAME\s+(\([^)]*\)|'[^']*')").Value, "'([^']+)'")
                                names.Add(m.Groups(1).Value)
                            Next
                        End If
                    Next
                End Using
                IntegerAttributes(_server) = names
            End If
        End SyncLock
        Return names.Contains(strName)
    End Function

    ''' <summary>The entry of a DN on the server ("" for its root DSE), bound as the user where one is given.</summary>
    Friend Shared Function EntryOf(ByVal strServer As String, ByVal strDN As String, ByVal strUser As String, ByVal strPassword As String) As DirectoryEntry
        Dim strEntryPath As String = "LDAP://" & strServer & If(strDN = "", "", "/" & strDN)
        If String.IsNullOrEmpty(strUser) Then Return New DirectoryEntry(strEntryPath)
        Return New DirectoryEntry(strEntryPath, strUser, strPassword, AuthenticationTypes.Secure)
    End Function

    ''' <summary>The values of an attribute in ADSI's types; a missing attribute raises as ADSI does.</summary>
    Private Function ValuesOf(ByVal strName As String) As Object()
        Dim colValues As PropertyValueCollection = _entry.Properties(strName)
        If colValues.Count = 0 Then
            Throw New COMException("The directory property cannot be found in the cache.", E_ADS_PROPERTY_NOT_FOUND)
        End If
        Return colValues.Cast(Of Object)().Select(Function(v) ToAdsValue(strName, v)).ToArray()
    End Function

    Private Function ToAdsValue(ByVal strName As String, ByVal value As Object) As Object
        Dim strValue As String = TryCast(value, String)
        If strValue Is Nothing Then Return value
        Dim lngValue As Long
        Dim objGuid As System.Guid
        If LargeIntegerAttributes.Contains(strName) AndAlso Long.TryParse(strValue, lngValue) Then
            Return New AdsLargeInteger(lngValue)
        ElseIf String.Equals(strName, "objectGUID", StringComparison.OrdinalIgnoreCase) AndAlso System.Guid.TryParse(strValue, objGuid) Then
            Return objGuid.ToByteArray()
        ElseIf strValue.StartsWith("S-1-") AndAlso (strName.EndsWith("sid", StringComparison.OrdinalIgnoreCase) OrElse strName.Equals("sIDHistory", StringComparison.OrdinalIgnoreCase)) Then
            Dim objSid As New SecurityIdentifier(strValue)
            Dim bytSid(objSid.BinaryLength - 1) As Byte
            objSid.GetBinaryForm(bytSid, 0)
            Return bytSid
        ElseIf Regex.IsMatch(strValue, "^\d{14}(\.\d+)?Z$") Then
            Return DateTime.ParseExact(strValue.Substring(0, 14), "yyyyMMddHHmmss", Globalization.CultureInfo.InvariantCulture)
        ElseIf Regex.IsMatch(strValue, "^-?\d{1,10}$") AndAlso IsIntegerAttribute(strName) AndAlso Long.TryParse(strValue, lngValue) AndAlso lngValue >= Integer.MinValue AndAlso lngValue <= Integer.MaxValue Then
            Return CInt(lngValue)
        ElseIf strValue = "TRUE" OrElse strValue = "FALSE" Then
            Return strValue = "TRUE"
        End If
        Return strValue
    End Function
End Class
