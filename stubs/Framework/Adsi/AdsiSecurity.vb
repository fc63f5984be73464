' Stand-in for ADSI's security descriptor objects (IADsSecurityDescriptor, IADsAccessControlList,
' IADsAccessControlEntry), which are Windows COM: what the LDAP provider stand-in (Adsi.vb) hands back
' for Get("ntSecurityDescriptor"). It reads the object's stored nTSecurityDescriptor, a binary
' self-relative descriptor, and parses it with System.Security.AccessControl. Mono's
' System.DirectoryServices hands each value over as UTF-8 text, which spoils binary ones, so the bytes
' are read through Novell.Directory.Ldap, the LDAP library under Mono's System.DirectoryServices.
' Trustees read as ADSI gives them: a well-known SID by its Windows name (LookupAccountSid, the
' advapi32 stand-in), an account of the directory as NETBIOS\sAMAccountName (the NetBIOS name from the
' crossRef of the domain that holds the account), any other SID in its text form.
' Compiled into each project that compiles Adsi.vb.
Imports System.DirectoryServices
Imports System.Runtime.InteropServices
Imports System.Security.AccessControl
Imports System.Security.Principal

''' <summary>An object's security descriptor (IADsSecurityDescriptor).</summary>
Friend Class AdsSecurityDescriptor
    Private Const E_ADS_PROPERTY_NOT_FOUND As Integer = &H8000500D

    Private ReadOnly _descriptor As RawSecurityDescriptor
    Private ReadOnly _names As AdsTrusteeNames

    ''' <summary>The descriptor of the object dn, read from server with the given credentials.</summary>
    Friend Sub New(ByVal server As String, ByVal dn As String, ByVal user As String, ByVal password As String)
        Dim bytValue As Byte() = ReadBinaryValue(server, dn, "nTSecurityDescriptor", user, password)
        If bytValue Is Nothing Then
            Throw New COMException("The directory property cannot be found in the cache.", E_ADS_PROPERTY_NOT_FOUND)
        End If
        _descriptor = New RawSecurityDescriptor(bytValue, 0)
        _names = New AdsTrusteeNames(server, user, password)
    End Sub

    Public ReadOnly Property Owner As String
        Get
            Return _names.TrusteeName(_descriptor.Owner)
        End Get
    End Property

    Public ReadOnly Property DiscretionaryAcl As Object
        Get
            Return If(_descriptor.DiscretionaryAcl Is Nothing, Nothing, New AdsAccessControlList(_descriptor.DiscretionaryAcl, _names))
        End Get
    End Property

    Public ReadOnly Property SystemAcl As Object
        Get
            Return If(_descriptor.SystemAcl Is Nothing, Nothing, New AdsAccessControlList(_descriptor.SystemAcl, _names))
        End Get
    End Property

    ''' <summary>The open connections, by server, user and password.</summary>
    Private Shared ReadOnly _connections As New Dictionary(Of String, Object)

    ''' <summary>
    ''' The bytes of a binary attribute of the object, or Nothing when it has none. Novell's
    ''' LdapConnection is bound late: it is Mono's own library, not one that the project references.
    ''' A connection stays open for the next read with the same credentials: Novell's Disconnect
    ''' aborts the connection's reader thread, which Mono now and then doesn't survive.
    ''' </summary>
    Friend Shared Function ReadBinaryValue(ByVal server As String, ByVal dn As String, ByVal attribute As String, ByVal user As String, ByVal password As String) As Byte()
        Dim objConnection As Object = Nothing
        SyncLock _connections
            Dim strKey As String = server & "|" & user & "|" & password
            If Not _connections.TryGetValue(strKey, objConnection) Then
                Dim asmLdap As Reflection.Assembly = Reflection.Assembly.Load("Novell.Directory.Ldap, Version=4.0.0.0, Culture=neutral, PublicKeyToken=0738eb9f132ed756")
                objConnection = Activator.CreateInstance(asmLdap.GetType("Novell.Directory.Ldap.LdapConnection", True))
                Dim strHost() As String = server.Split(":"c)
                objConnection.Connect(strHost(0), If(strHost.Length > 1, CInt(strHost(1)), 389))
                Try
                    If Not String.IsNullOrEmpty(user) Then objConnection.Bind(user, password)
                Catch
                    objConnection.Disconnect()
                    Throw
                End Try
                _connections.Add(strKey, objConnection)
            End If
            Dim objAttribute As Object = objConnection.Read(dn, New String() {attribute}).getAttribute(attribute)
            If objAttribute Is Nothing Then Return Nothing
            Dim sbytValue As SByte() = objAttribute.ByteValue
            Dim bytValue(sbytValue.Length - 1) As Byte
            Buffer.BlockCopy(sbytValue, 0, bytValue, 0, sbytValue.Length)
            Return bytValue
        End SyncLock
    End Function
End Class

''' <summary>An access control list (IADsAccessControlList): its entries, in order.</summary>
Friend Class AdsAccessControlList
    Implements IEnumerable

    Private ReadOnly _entries As New List(Of AdsAccessControlEntry)

    Friend Sub New(ByVal acl As RawAcl, ByVal names As AdsTrusteeNames)
        For Each objAce As GenericAce In acl
            Dim objKnownAce As KnownAce = TryCast(objAce, KnownAce)
            If objKnownAce IsNot Nothing Then _entries.Add(New AdsAccessControlEntry(objKnownAce, names))
        Next
    End Sub

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return _entries.GetEnumerator()
    End Function
End Class

''' <summary>
''' An access control entry (IADsAccessControlEntry). ObjectType and InheritedObjectType are GUIDs
''' as ADSI writes them, "{...}" in capitals, and Nothing where the entry has none (Flags tells).
''' </summary>
Friend Class AdsAccessControlEntry
    Public ReadOnly Property AceType As Integer
    Public ReadOnly Property AceFlags As Integer
    Public ReadOnly Property AccessMask As Integer
    Public ReadOnly Property Flags As Integer
    Public ReadOnly Property ObjectType As String
    Public ReadOnly Property InheritedObjectType As String
    Public ReadOnly Property Trustee As String

    Friend Sub New(ByVal ace As KnownAce, ByVal names As AdsTrusteeNames)
        AceType = CInt(ace.AceType)
        AceFlags = CInt(ace.AceFlags)
        AccessMask = ace.AccessMask
        Trustee = names.TrusteeName(ace.SecurityIdentifier)
        Dim objObjectAce As ObjectAce = TryCast(ace, ObjectAce)
        If objObjectAce IsNot Nothing Then
            Flags = CInt(objObjectAce.ObjectAceFlags)
            If (objObjectAce.ObjectAceFlags And ObjectAceFlags.ObjectAceTypePresent) <> 0 Then
                ObjectType = "{" & objObjectAce.ObjectAceType.ToString().ToUpperInvariant() & "}"
            End If
            If (objObjectAce.ObjectAceFlags And ObjectAceFlags.InheritedObjectAceTypePresent) <> 0 Then
                InheritedObjectType = "{" & objObjectAce.InheritedObjectAceType.ToString().ToUpperInvariant() & "}"
            End If
        End If
    End Sub
End Class

''' <summary>The names of the SIDs of one server, as ADSI gives trustees; each SID is looked up once.</summary>
Friend Class AdsTrusteeNames
    Private Declare Ansi Function LookupAccountSid Lib "advapi32.dll" Alias "LookupAccountSidA" (ByVal lpSystemName As String, ByVal Sid() As Byte, ByVal Name As System.Text.StringBuilder, ByRef cchName As Integer, ByVal ReferencedDomainName As System.Text.StringBuilder, ByRef cchReferencedDomainName As Integer, ByRef peUse As Integer) As Integer

    Private Shared ReadOnly KnownNames As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

    Private ReadOnly _server As String
    Private ReadOnly _user As String
    Private ReadOnly _password As String

    Friend Sub New(ByVal server As String, ByVal user As String, ByVal password As String)
        _server = server
        _user = user
        _password = password
    End Sub

    Friend Function TrusteeName(ByVal sid As SecurityIdentifier) As String
        If sid Is Nothing Then Return String.Empty
        Dim strKey As String = _server & "|" & sid.Value
        Dim strName As String = Nothing
        SyncLock KnownNames
            If KnownNames.TryGetValue(strKey, strName) Then Return strName
        End SyncLock
        strName = If(WellKnownName(sid), If(DirectoryName(sid), sid.Value))
        SyncLock KnownNames
            KnownNames(strKey) = strName
        End SyncLock
        Return strName
    End Function

    ''' <summary>The name that Windows gives a well-known SID on any machine, or Nothing.</summary>
    Private Shared Function WellKnownName(ByVal sid As SecurityIdentifier) As String
        Dim bytSid(sid.BinaryLength - 1) As Byte
        sid.GetBinaryForm(bytSid, 0)
        Dim sbName As New System.Text.StringBuilder(256), sbDomain As New System.Text.StringBuilder(256)
        Dim intName As Integer = sbName.Capacity, intDomain As Integer = sbDomain.Capacity, intUse As Integer
        If LookupAccountSid("", bytSid, sbName, intName, sbDomain, intDomain, intUse) = 0 Then Return Nothing
        Return If(sbDomain.Length = 0, sbName.ToString(), sbDomain.ToString() & "\" & sbName.ToString())
    End Function

    ''' <summary>NETBIOS\sAMAccountName of the directory's account with this objectSid, or Nothing.</summary>
    Private Function DirectoryName(ByVal sid As SecurityIdentifier) As String
        Dim objRootDse As DirectoryEntry = Entry("")
        Dim strDomainDN As String = CStr(objRootDse.Properties("defaultNamingContext").Value)
        Dim strConfigDN As String = CStr(objRootDse.Properties("configurationNamingContext").Value)
        Dim objAccount As SearchResult
        Using objSearcher As New DirectorySearcher(Entry(strDomainDN), "(objectSid=" & sid.Value & ")", New String() {"distinguishedName", "sAMAccountName"})
            objAccount = objSearcher.FindOne()
        End Using
        If objAccount Is Nothing OrElse objAccount.Properties("sAMAccountName").Count = 0 Then Return Nothing
        Dim strAccountDN As String = CStr(objAccount.Properties("distinguishedName")(0))
        Using objSearcher As New DirectorySearcher(Entry("CN=Partitions," & strConfigDN), "(&(objectClass=crossRef)(nETBIOSName=*))", New String() {"nCName", "nETBIOSName"})
            For Each objCrossRef As SearchResult In objSearcher.FindAll()
                If strAccountDN.EndsWith("," & CStr(objCrossRef.Properties("nCName")(0)), StringComparison.OrdinalIgnoreCase) Then
                    Return CStr(objCrossRef.Properties("nETBIOSName")(0)) & "\" & CStr(objAccount.Properties("sAMAccountName")(0))
                End If
            Next
        End Using
        Return Nothing
    End Function

    Private Function Entry(ByVal dn As String) As DirectoryEntry
        Return AdsObject.EntryOf(_server, dn, _user, _password)
    End Function
End Class
