' Stand-in for System.DirectoryServices.AccountManagement, which Mono lacks. It works over
' System.DirectoryServices (LDAP) and holds only the members that 002 calls: a domain context,
' user, computer and group principals used as query-by-example filters, their advanced filters,
' and the searcher that finds the accounts matching them.
<Assembly: System.Reflection.AssemblyVersion("4.0.0.0")>

Namespace Global.System.DirectoryServices.AccountManagement

    Public Enum ContextType
        Machine = 0
        Domain = 1
        ApplicationDirectory = 2
    End Enum

    Public Enum MatchType
        Equals = 0
        NotEquals = 1
        GreaterThan = 2
        GreaterThanOrEquals = 3
        LessThan = 4
        LessThanOrEquals = 5
    End Enum

    Public Enum GroupScope
        Local = 0
        [Global] = 1
        Universal = 2
    End Enum

    ''' <summary>The domain reached through one of its domain controllers.</summary>
    Public Class PrincipalContext
        Implements IDisposable

        Private ReadOnly m_strServer As String
        Private ReadOnly m_strUserName As String
        Private ReadOnly m_strPassword As String
        Private ReadOnly m_strNamingContext As String

        Public Sub New(ByVal contextType As ContextType, ByVal name As String)
            Me.New(contextType, name, Nothing, Nothing)
        End Sub

        ''' <summary>
        ''' contextType is ignored in this stub: every context treats name as an LDAP server and
        ''' reads its default naming context, unlike the real class, which uses the local account
        ''' store for Machine.
        ''' </summary>
        Public Sub New(ByVal contextType As ContextType, ByVal name As String, ByVal userName As String, ByVal password As String)
            Dim objRootDSE As DirectoryEntry

            m_strServer = name
            m_strUserName = userName
            m_strPassword = password
            ' Mono's System.DirectoryServices reads the RootDSE at the server's own address.
            objRootDSE = OpenEntry("LDAP://" & m_strServer)
            objRootDSE.RefreshCache()
            m_strNamingContext = CStr(objRootDSE.Properties("defaultNamingContext").Value)
        End Sub

        Friend Function OpenEntry(ByVal strPath As String) As DirectoryEntry
            If String.IsNullOrEmpty(m_strUserName) Then
                Return New DirectoryEntry(strPath)
            End If
            Return New DirectoryEntry(strPath, m_strUserName, m_strPassword, AuthenticationTypes.Secure)
        End Function

        Friend Function OpenDomain() As DirectoryEntry
            Return OpenEntry("LDAP://" & m_strServer & "/" & m_strNamingContext)
        End Function

        ''' <summary>
        ''' Does nothing in this stub, unlike the real class, which releases its store connection
        ''' here.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    ''' <summary>
    ''' An account. Set properties make the LDAP filter of a query by example ("*" is a wildcard,
    ''' Nothing asks for an empty attribute); a principal found by the searcher reads its values.
    ''' </summary>
    Public MustInherit Class Principal
        Implements IDisposable

        Friend Shared ReadOnly LoadedAttributes As String() = {"name", "sAMAccountName", "displayName", "description", "objectGUID", "objectSid", _
            "distinguishedName", "userPrincipalName", "userAccountControl", "badPasswordTime", "pwdLastSet", "lockoutTime", "accountExpires", _
            "badPwdCount", "homeDirectory", "homeDrive", "scriptPath", "mail", "employeeID", "sn", "middleName", "givenName", "telephoneNumber", "groupType"}

        Friend ReadOnly Context As PrincipalContext
        Friend ReadOnly Filters As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly m_colSetValues As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Private m_colLoaded As ResultPropertyCollection

        Protected Sub New(ByVal context As PrincipalContext)
            Me.Context = context
        End Sub

        Friend MustOverride ReadOnly Property ClassFilter As String

        Friend MustOverride Function CreateFound(ByVal colLoaded As ResultPropertyCollection) As Principal

        Friend Sub Load(ByVal colLoaded As ResultPropertyCollection)
            m_colLoaded = colLoaded
        End Sub

        Public Property Name As String
            Get
                Return GetText("name")
            End Get
            Set(ByVal value As String)
                SetText("name", value)
            End Set
        End Property

        Public Property SamAccountName As String
            Get
                Return GetText("sAMAccountName")
            End Get
            Set(ByVal value As String)
                SetText("sAMAccountName", value)
            End Set
        End Property

        Public Property DisplayName As String
            Get
                Return GetText("displayName")
            End Get
            Set(ByVal value As String)
                SetText("displayName", value)
            End Set
        End Property

        Public Property Description As String
            Get
                Return GetText("description")
            End Get
            Set(ByVal value As String)
                SetText("description", value)
            End Set
        End Property

        Public Property UserPrincipalName As String
            Get
                Return GetText("userPrincipalName")
            End Get
            Set(ByVal value As String)
                SetText("userPrincipalName", value)
            End Set
        End Property

        Public ReadOnly Property DistinguishedName As String
            Get
                Return GetText("distinguishedName")
            End Get
        End Property

        Public ReadOnly Property Guid As Nullable(Of Guid)
            Get
                Dim objValue As Object = GetValue("objectGUID")
                If objValue Is Nothing Then Return Nothing
                If TypeOf objValue Is Byte() Then Return New Guid(CType(objValue, Byte()))
                Return New Guid(CStr(objValue))
            End Get
        End Property

        Public ReadOnly Property Sid As Security.Principal.SecurityIdentifier
            Get
                Dim objValue As Object = GetValue("objectSid")
                If objValue Is Nothing Then Return Nothing
                If TypeOf objValue Is Byte() Then Return New Security.Principal.SecurityIdentifier(CType(objValue, Byte()), 0)
                Return New Security.Principal.SecurityIdentifier(CStr(objValue))
            End Get
        End Property

        Friend Function GetValue(ByVal strAttribute As String) As Object
            If m_colSetValues.ContainsKey(strAttribute) Then Return m_colSetValues(strAttribute)
            If m_colLoaded Is Nothing OrElse Not m_colLoaded.Contains(strAttribute) OrElse m_colLoaded(strAttribute).Count = 0 Then Return Nothing
            Return m_colLoaded(strAttribute)(0)
        End Function

        Friend Function GetText(ByVal strAttribute As String) As String
            Dim objValue As Object = GetValue(strAttribute)
            If objValue Is Nothing Then Return Nothing
            Return CStr(objValue)
        End Function

        Friend Function GetNumber(ByVal strAttribute As String) As Long
            Dim objValue As Object = GetValue(strAttribute)
            If objValue Is Nothing Then Return 0
            Return CLng(objValue)
        End Function

        Friend Sub SetText(ByVal strAttribute As String, ByVal strValue As String)
            m_colSetValues(strAttribute) = strValue
            If strValue Is Nothing Then
                Filters(strAttribute) = "(!(" & strAttribute & "=*))"
            Else
                Filters(strAttribute) = "(" & strAttribute & "=" & EscapeValue(strValue) & ")"
            End If
        End Sub

        ''' <summary>Escapes a filter value, keeping "*" as the wildcard.</summary>
        Private Shared Function EscapeValue(ByVal strValue As String) As String
            Return strValue.Replace("\", "\5c").Replace("(", "\28").Replace(")", "\29").Replace(ChrW(0), "\00")
        End Function

        ''' <summary>
        ''' Empty in this stub, whereas the real Principal releases its underlying directory entry
        ''' on Dispose.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    ''' <summary>A user or computer account: the flags, times and counts of its logon.</summary>
    Public MustInherit Class AuthenticablePrincipal
        Inherits Principal

        Private Const UF_ACCOUNTDISABLE As Integer = &H2
        Private Const UF_PASSWD_NOTREQD As Integer = &H20
        Private Const UF_ENCRYPTED_TEXT_PASSWORD_ALLOWED As Integer = &H80
        Private Const UF_DONT_EXPIRE_PASSWD As Integer = &H10000
        Private Const UF_SMARTCARD_REQUIRED As Integer = &H40000
        Private Const UF_NOT_DELEGATED As Integer = &H100000
        Private Const NEVER_EXPIRES As Long = 9223372036854775807

        Private ReadOnly m_objAdvancedFilters As AdvancedFilters

        Protected Sub New(ByVal context As PrincipalContext)
            MyBase.New(context)
            m_objAdvancedFilters = New AdvancedFilters(Me)
        End Sub

        Public ReadOnly Property AdvancedSearchFilter As AdvancedFilters
            Get
                Return m_objAdvancedFilters
            End Get
        End Property

        Public Property Enabled As Nullable(Of Boolean)
            Get
                Return Not HasFlag(UF_ACCOUNTDISABLE)
            End Get
            Set(ByVal value As Nullable(Of Boolean))
                SetFlag("Enabled", UF_ACCOUNTDISABLE, Not value.Value)
            End Set
        End Property

        Public Property PasswordNeverExpires As Boolean
            Get
                Return HasFlag(UF_DONT_EXPIRE_PASSWD)
            End Get
            Set(ByVal value As Boolean)
                SetFlag("PasswordNeverExpires", UF_DONT_EXPIRE_PASSWD, value)
            End Set
        End Property

        Public Property PasswordNotRequired As Boolean
            Get
                Return HasFlag(UF_PASSWD_NOTREQD)
            End Get
            Set(ByVal value As Boolean)
                SetFlag("PasswordNotRequired", UF_PASSWD_NOTREQD, value)
            End Set
        End Property

        Public Property AllowReversiblePasswordEncryption As Boolean
            Get
                Return HasFlag(UF_ENCRYPTED_TEXT_PASSWORD_ALLOWED)
            End Get
            Set(ByVal value As Boolean)
                SetFlag("AllowReversiblePasswordEncryption", UF_ENCRYPTED_TEXT_PASSWORD_ALLOWED, value)
            End Set
        End Property

        Public Property SmartcardLogonRequired As Boolean
            Get
                Return HasFlag(UF_SMARTCARD_REQUIRED)
            End Get
            Set(ByVal value As Boolean)
                SetFlag("SmartcardLogonRequired", UF_SMARTCARD_REQUIRED, value)
            End Set
        End Property

        Public Property DelegationPermitted As Boolean
            Get
                Return Not HasFlag(UF_NOT_DELEGATED)
            End Get
            Set(ByVal value As Boolean)
                SetFlag("DelegationPermitted", UF_NOT_DELEGATED, Not value)
            End Set
        End Property

        Public Property HomeDirectory As String
            Get
                Return GetText("homeDirectory")
            End Get
            Set(ByVal value As String)
                SetText("homeDirectory", value)
            End Set
        End Property

        Public Property HomeDrive As String
            Get
                Return GetText("homeDrive")
            End Get
            Set(ByVal value As String)
                SetText("homeDrive", value)
            End Set
        End Property

        Public Property ScriptPath As String
            Get
                Return GetText("scriptPath")
            End Get
            Set(ByVal value As String)
                SetText("scriptPath", value)
            End Set
        End Property

        Public ReadOnly Property BadLogonCount As Integer
            Get
                Return CInt(GetNumber("badPwdCount"))
            End Get
        End Property

        Public ReadOnly Property LastBadPasswordAttempt As Nullable(Of DateTime)
            Get
                Return GetTime("badPasswordTime")
            End Get
        End Property

        Public ReadOnly Property LastPasswordSet As Nullable(Of DateTime)
            Get
                Return GetTime("pwdLastSet")
            End Get
        End Property

        Public ReadOnly Property AccountLockoutTime As Nullable(Of DateTime)
            Get
                Return GetTime("lockoutTime")
            End Get
        End Property

        Public Property AccountExpirationDate As Nullable(Of DateTime)
            Get
                If GetNumber("accountExpires") = NEVER_EXPIRES Then Return Nothing
                Return GetTime("accountExpires")
            End Get
            Set(ByVal value As Nullable(Of DateTime))
                If value.HasValue Then
                    Filters("accountExpires") = "(accountExpires=" & value.Value.ToFileTimeUtc() & ")"
                Else
                    Filters("accountExpires") = "(|(accountExpires=0)(accountExpires=" & NEVER_EXPIRES & "))"
                End If
            End Set
        End Property

        ''' <summary>An AD time (FILETIME, UTC); 0 means never.</summary>
        Private Function GetTime(ByVal strAttribute As String) As Nullable(Of DateTime)
            Dim lngValue As Long = GetNumber(strAttribute)
            If lngValue = 0 Then Return Nothing
            Return DateTime.FromFileTimeUtc(lngValue)
        End Function

        Private Function HasFlag(ByVal intFlag As Integer) As Boolean
            Return (GetNumber("userAccountControl") And intFlag) <> 0
        End Function

        Private Sub SetFlag(ByVal strKey As String, ByVal intFlag As Integer, ByVal blnSet As Boolean)
            Dim strMatch As String = "(userAccountControl:1.2.840.113556.1.4.803:=" & intFlag & ")"
            Filters(strKey) = If(blnSet, strMatch, "(!" & strMatch & ")")
        End Sub
    End Class

    ''' <summary>Filters on the times and counts of an account, with a comparison.</summary>
    Public Class AdvancedFilters
        Private ReadOnly m_objPrincipal As Principal

        Friend Sub New(ByVal principal As Principal)
            m_objPrincipal = principal
        End Sub

        Public Sub BadLogonCount(ByVal badLogonCount As Integer, ByVal match As MatchType)
            AddFilter("badPwdCount", badLogonCount, match)
        End Sub

        Public Sub AccountExpirationDate(ByVal expirationTime As DateTime, ByVal match As MatchType)
            AddFilter("accountExpires", expirationTime.ToFileTimeUtc(), match)
        End Sub

        Public Sub LastBadPasswordAttempt(ByVal lastAttempt As DateTime, ByVal match As MatchType)
            AddFilter("badPasswordTime", lastAttempt.ToFileTimeUtc(), match)
        End Sub

        Public Sub LastPasswordSetTime(ByVal lastSetTime As DateTime, ByVal match As MatchType)
            AddFilter("pwdLastSet", lastSetTime.ToFileTimeUtc(), match)
        End Sub

        Public Sub AccountLockoutTime(ByVal lockoutTime As DateTime, ByVal match As MatchType)
            AddFilter("lockoutTime", lockoutTime.ToFileTimeUtc(), match)
        End Sub

        Private Sub AddFilter(ByVal strAttribute As String, ByVal lngValue As Long, ByVal match As MatchType)
            Dim strEquals As String = "(" & strAttribute & "=" & lngValue & ")"
            Dim strFilter As String

            Select Case match
                Case MatchType.NotEquals
                    strFilter = "(!" & strEquals & ")"
                Case MatchType.GreaterThan
                    strFilter = "(&(" & strAttribute & ">=" & lngValue & ")(!" & strEquals & "))"
                Case MatchType.GreaterThanOrEquals
                    strFilter = "(" & strAttribute & ">=" & lngValue & ")"
                Case MatchType.LessThan
                    strFilter = "(&(" & strAttribute & "<=" & lngValue & ")(!" & strEquals & "))"
                Case MatchType.LessThanOrEquals
                    strFilter = "(" & strAttribute & "<=" & lngValue & ")"
                Case Else
                    strFilter = strEquals
            End Select
            m_objPrincipal.Filters("advanced:" & strAttribute) = strFilter
        End Sub
    End Class

    Public Class UserPrincipal
        Inherits AuthenticablePrincipal

        Public Sub New(ByVal context As PrincipalContext)
            MyBase.New(context)
        End Sub

        Friend Overrides ReadOnly Property ClassFilter As String
            Get
                Return "(objectClass=user)(!(objectClass=computer))"
            End Get
        End Property

        Friend Overrides Function CreateFound(ByVal colLoaded As ResultPropertyCollection) As Principal
            Dim objFound As New UserPrincipal(Context)
            objFound.Load(colLoaded)
            Return objFound
        End Function

        Public Property EmailAddress As String
            Get
                Return GetText("mail")
            End Get
            Set(ByVal value As String)
                SetText("mail", value)
            End Set
        End Property

        Public Property EmployeeId As String
            Get
                Return GetText("employeeID")
            End Get
            Set(ByVal value As String)
                SetText("employeeID", value)
            End Set
        End Property

        Public Property Surname As String
            Get
                Return GetText("sn")
            End Get
            Set(ByVal value As String)
                SetText("sn", value)
            End Set
        End Property

        Public Property MiddleName As String
            Get
                Return GetText("middleName")
            End Get
            Set(ByVal value As String)
                SetText("middleName", value)
            End Set
        End Property

        Public Property GivenName As String
            Get
                Return GetText("givenName")
            End Get
            Set(ByVal value As String)
                SetText("givenName", value)
            End Set
        End Property

        Public Property VoiceTelephoneNumber As String
            Get
                Return GetText("telephoneNumber")
            End Get
            Set(ByVal value As String)
                SetText("telephoneNumber", value)
            End Set
        End Property
    End Class

    Public Class ComputerPrincipal
        Inherits AuthenticablePrincipal

        Public Sub New(ByVal context As PrincipalContext)
            MyBase.New(context)
        End Sub

        Friend Overrides ReadOnly Property ClassFilter As String
            Get
                Return "(objectClass=computer)"
            End Get
        End Property

        Friend Overrides Function CreateFound(ByVal colLoaded As ResultPropertyCollection) As Principal
            Dim objFound As New ComputerPrincipal(Context)
            objFound.Load(colLoaded)
            Return objFound
        End Function
    End Class

    Public Class GroupPrincipal
        Inherits Principal

        Private Const GROUP_TYPE_GLOBAL As Integer = &H2
        Private Const GROUP_TYPE_DOMAIN_LOCAL As Integer = &H4
        Private Const GROUP_TYPE_UNIVERSAL As Integer = &H8
        Private Const GROUP_TYPE_SECURITY_ENABLED As Long = &H80000000L

        Public Sub New(ByVal context As PrincipalContext)
            MyBase.New(context)
        End Sub

        Friend Overrides ReadOnly Property ClassFilter As String
            Get
                Return "(objectClass=group)"
            End Get
        End Property

        Friend Overrides Function CreateFound(ByVal colLoaded As ResultPropertyCollection) As Principal
            Dim objFound As New GroupPrincipal(Context)
            objFound.Load(colLoaded)
            Return objFound
        End Function

        Public Property GroupScope As Nullable(Of GroupScope)
            Get
                Dim lngGroupType As Long = GetNumber("groupType")
                If (lngGroupType And GROUP_TYPE_DOMAIN_LOCAL) <> 0 Then Return AccountManagement.GroupScope.Local
                If (lngGroupType And GROUP_TYPE_GLOBAL) <> 0 Then Return AccountManagement.GroupScope.Global
                If (lngGroupType And GROUP_TYPE_UNIVERSAL) <> 0 Then Return AccountManagement.GroupScope.Universal
                Return Nothing
            End Get
            Set(ByVal value As Nullable(Of GroupScope))
                Dim intFlag As Integer
                Select Case value.Value
                    Case AccountManagement.GroupScope.Local
                        intFlag = GROUP_TYPE_DOMAIN_LOCAL
                    Case AccountManagement.GroupScope.Global
                        intFlag = GROUP_TYPE_GLOBAL
                    Case Else
                        intFlag = GROUP_TYPE_UNIVERSAL
                End Select
                Filters("GroupScope") = "(groupType:1.2.840.113556.1.4.803:=" & intFlag & ")"
            End Set
        End Property

        Public Property IsSecurityGroup As Nullable(Of Boolean)
            Get
                Return (GetNumber("groupType") And GROUP_TYPE_SECURITY_ENABLED) <> 0
            End Get
            Set(ByVal value As Nullable(Of Boolean))
                Dim strMatch As String = "(groupType:1.2.840.113556.1.4.803:=" & GROUP_TYPE_SECURITY_ENABLED & ")"
                Filters("IsSecurityGroup") = If(value.Value, strMatch, "(!" & strMatch & ")")
            End Set
        End Property
    End Class

    ''' <summary>Finds the accounts of the principal's kind that match its set properties.</summary>
    Public Class PrincipalSearcher
        Implements IDisposable

        Private ReadOnly m_objQueryFilter As Principal

        Public Sub New(ByVal queryFilter As Principal)
            m_objQueryFilter = queryFilter
        End Sub

        Public Function FindAll() As PrincipalSearchResult(Of Principal)
            Dim colFound As New List(Of Principal)
            Dim strFilter As String = "(&" & m_objQueryFilter.ClassFilter & String.Concat(m_objQueryFilter.Filters.Values) & ")"

            Using objSearcher As New DirectorySearcher(m_objQueryFilter.Context.OpenDomain(), strFilter, Principal.LoadedAttributes, SearchScope.Subtree)
                objSearcher.PageSize = 500
                For Each objResult As SearchResult In objSearcher.FindAll()
                    colFound.Add(m_objQueryFilter.CreateFound(objResult.Properties))
                Next
            End Using
            Return New PrincipalSearchResult(Of Principal)(colFound)
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class PrincipalSearchResult(Of T)
        Implements IEnumerable(Of T), IDisposable

        Private ReadOnly m_colItems As List(Of T)

        Friend Sub New(ByVal colItems As List(Of T))
            m_colItems = colItems
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
            Return m_colItems.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return m_colItems.GetEnumerator()
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

End Namespace
