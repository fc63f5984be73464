' Stand-in for the Group Policy Management COM library (gpmgmt.dll: GPMGMTLib and the ProgId
' GPMgmt.GPM), which is Windows only. It reads the Group Policy objects of a domain over LDAP, as
' GPMC does: the GPOs under CN=Policies,CN=System, the WMI filters under CN=SOM,CN=WMIPolicy,
' CN=System, and the links in the gPLink/gPOptions attributes of the domain head, its OUs and the
' sites. Starter GPOs live in SYSVOL only, which is not to be had here, so none is found.
' It holds only the members that the program calls.
Imports System.DirectoryServices
Imports System.Runtime.InteropServices

Namespace GPMGMTLib
    Public Enum GPMPermissionType
        permGPOApply = &H10000
        permGPORead = &H10100
        permGPOEdit = &H10101
        permGPOEditSecurityAndDelete = &H10102
        permGPOCustom = &H10103
        permStarterGPORead = &H30500
        permStarterGPOEdit = &H30501
        permStarterGPOFullControl = &H30502
        permStarterGPOCustom = &H30503
    End Enum

    ''' <summary>The search criteria of a GPM search: a list of (property, operation, value).</summary>
    Public Class GPMSearchCriteria
        Friend ReadOnly Items As New List(Of Object())

        Public Sub Add(ByVal searchProperty As Integer, ByVal searchOperation As Integer, ByVal value As Object)
            Items.Add(New Object() {searchProperty, searchOperation, value})
        End Sub
    End Class

    ''' <summary>The GPMC constants that the program reads (IGPMConstants).</summary>
    Public Class GPMConstants
        Public ReadOnly Property SearchPropertyGPODisplayName() As Integer
            Get
                Return 2
            End Get
        End Property
        Public ReadOnly Property SearchPropertyGPOWMIFilter() As Integer
            Get
                Return 3
            End Get
        End Property
        Public ReadOnly Property SearchPropertyGPOID() As Integer
            Get
                Return 4
            End Get
        End Property
        Public ReadOnly Property SearchPropertySOMLinks() As Integer
            Get
                Return 7
            End Get
        End Property
        Public ReadOnly Property SearchOpEquals() As Integer
            Get
                Return 0
            End Get
        End Property
        Public ReadOnly Property SearchOpContains() As Integer
            Get
                Return 1
            End Get
        End Property
        Public ReadOnly Property SearchOpNotContains() As Integer
            Get
                Return 2
            End Get
        End Property
        Public ReadOnly Property SearchOpNotEquals() As Integer
            Get
                Return 3
            End Get
        End Property
        Public ReadOnly Property SOMSite() As Integer
            Get
                Return 0
            End Get
        End Property
        Public ReadOnly Property SOMDomain() As Integer
            Get
                Return 1
            End Get
        End Property
        Public ReadOnly Property SOMOU() As Integer
            Get
                Return 2
            End Get
        End Property
    End Class

    ''' <summary>GPMgmt.GPM: the entry object of GPMC.</summary>
    <ProgId("GPMgmt.GPM")>
    Public Class GPM
        Public Function GetDomain(ByVal domainName As String, ByVal domainController As String, ByVal dcFlags As Integer) As GPMDomain
            ' The dcFlags argument is ignored in this stub, and the server is the named domain
            ' controller or else the domain name itself. GPMC uses these flags to choose a domain
            ' controller when none is named.
            Dim server As String = If(String.IsNullOrEmpty(domainController), domainName, domainController)
            Return New GPMDomain(server, DomainDN(domainName))
        End Function

        Public Function GetConstants() As GPMConstants
            Return New GPMConstants()
        End Function

        Public Function CreateSearchCriteria() As GPMSearchCriteria
            Return New GPMSearchCriteria()
        End Function

        Public Function GetSitesContainer(ByVal forestName As String, ByVal domainName As String, ByVal domainController As String, ByVal dcFlags As Integer) As GPMSitesContainer
            ' As in GetDomain, dcFlags is ignored here, and the server is the named controller or
            ' else the domain name. GPMC uses the flags to choose the domain controller.
            Dim server As String = If(String.IsNullOrEmpty(domainController), domainName, domainController)
            Return New GPMSitesContainer(server, "CN=Sites,CN=Configuration," & DomainDN(forestName))
        End Function

        ''' <summary>"corp.test" gives "DC=corp,DC=test".</summary>
        Friend Shared Function DomainDN(ByVal dnsName As String) As String
            Return String.Join(",", dnsName.Split("."c).Select(Function(p) "DC=" & p))
        End Function

        ''' <summary>The domain of a DN, from its DC= parts: "CN=x,DC=corp,DC=test" gives "corp.test".</summary>
        Friend Shared Function DnsName(ByVal dn As String) As String
            Return String.Join(".", dn.Split(","c).Where(Function(p) p.Trim().StartsWith("DC=", StringComparison.OrdinalIgnoreCase)).Select(Function(p) p.Trim().Substring(3)))
        End Function
    End Class

    ''' <summary>The LDAP reads that the GPM objects share.</summary>
    Friend Module GpmDirectory
        Friend Function Search(ByVal server As String, ByVal baseDN As String, ByVal filter As String, ByVal scope As SearchScope) As List(Of SearchResult)
            Dim results As New List(Of SearchResult)
            Using root As New DirectoryEntry("LDAP://" & server & "/" & baseDN)
                Using searcher As New DirectorySearcher(root, filter)
                    searcher.SearchScope = scope
                    Using found As SearchResultCollection = searcher.FindAll()
                        For Each result As SearchResult In found
                            results.Add(result)
                        Next
                    End Using
                End Using
            End Using
            Return results
        End Function

        Friend Function Value(ByVal result As SearchResult, ByVal name As String) As String
            If result.Properties.Contains(name) AndAlso result.Properties(name).Count > 0 Then
                Return CStr(result.Properties(name)(0))
            End If
            Return String.Empty
        End Function

        ''' <summary>Whether a (property, operation, value) item holds for a text value.</summary>
        Friend Function Matches(ByVal text As String, ByVal operation As Integer, ByVal wanted As String) As Boolean
            Select Case operation
                Case 0
                    Return String.Equals(text, wanted, StringComparison.OrdinalIgnoreCase)
                Case 1
                    Return text.IndexOf(wanted, StringComparison.OrdinalIgnoreCase) >= 0
                Case 2
                    Return text.IndexOf(wanted, StringComparison.OrdinalIgnoreCase) < 0
                Case Else
                    Return Not String.Equals(text, wanted, StringComparison.OrdinalIgnoreCase)
            End Select
        End Function

        ''' <summary>The SOMs under a base whose gPLink fits the SOMLinks items of the criteria.</summary>
        Friend Function SearchSOMs(ByVal server As String, ByVal baseDN As String, ByVal filter As String, ByVal criteria As GPMSearchCriteria) As List(Of GPMSOM)
            Dim soms As New List(Of GPMSOM)
            For Each result As SearchResult In Search(server, baseDN, filter, SearchScope.Subtree)
                Dim som As New GPMSOM(server, result)
                Dim keep As Boolean = True
                If criteria IsNot Nothing Then
                    For Each item As Object() In criteria.Items
                        If CInt(item(0)) = 7 Then
                            keep = keep AndAlso Matches(Value(result, "gPLink"), CInt(item(1)), CStr(CallByName(item(2), "Path", CallType.Get)))
                        End If
                    Next
                End If
                If keep Then soms.Add(som)
            Next
            Return soms
        End Function
    End Module

    ''' <summary>A domain (IGPMDomain) read through one domain controller.</summary>
    Public Class GPMDomain
        Private ReadOnly _server As String
        Private ReadOnly _domainDN As String

        Friend Sub New(ByVal server As String, ByVal domainDN As String)
            _server = server
            _domainDN = domainDN
        End Sub

        Public Function SearchGPOs(ByVal criteria As GPMSearchCriteria) As List(Of GPMGPO)
            Dim gpos As New List(Of GPMGPO)
            For Each result As SearchResult In Search(_server, "CN=Policies,CN=System," & _domainDN, "(objectClass=groupPolicyContainer)", SearchScope.OneLevel)
                Dim gpo As New GPMGPO(result, Me)
                Dim keep As Boolean = True
                If criteria IsNot Nothing Then
                    For Each item As Object() In criteria.Items
                        ' Only display name, WMI filter and GPO ID items are tested here. Items on
                        ' any other search property are skipped, so they never narrow the result
                        ' in this stub. GPMC also filters on properties such as permissions and
                        ' extensions.
                        Select Case CInt(item(0))
                            Case 2
                                keep = keep AndAlso Matches(gpo.DisplayName, CInt(item(1)), CStr(item(2)))
                            Case 3
                                keep = keep AndAlso Matches(gpo.WMIFilterPath, CInt(item(1)), CStr(CallByName(item(2), "Path", CallType.Get)))
                            Case 4
                                keep = keep AndAlso Matches(gpo.ID, CInt(item(1)), CStr(item(2)))
                        End Select
                    Next
                End If
                If keep Then gpos.Add(gpo)
            Next
            Return gpos
        End Function

        Public Function GetGPO(ByVal gpoID As String) As GPMGPO
            For Each result As SearchResult In Search(_server, "CN=Policies,CN=System," & _domainDN, "(&(objectClass=groupPolicyContainer)(cn=" & gpoID & "))", SearchScope.OneLevel)
                Return New GPMGPO(result, Me)
            Next
            Throw New COMException("The GPO " & gpoID & " was not found.", &H80070002)
        End Function

        Public Function SearchSOMs(ByVal criteria As GPMSearchCriteria) As List(Of GPMSOM)
            Return GpmDirectory.SearchSOMs(_server, _domainDN, "(|(objectClass=domainDNS)(objectClass=organizationalUnit))", criteria)
        End Function

        Public Function GetSOM(ByVal path As String) As GPMSOM
            For Each result As SearchResult In Search(_server, path, "(objectClass=*)", SearchScope.Base)
                Return New GPMSOM(_server, result)
            Next
            Throw New COMException("The SOM " & path & " was not found.", &H80070002)
        End Function

        Public Function SearchWMIFilters(ByVal criteria As GPMSearchCriteria) As List(Of GPMWMIFilter)
            Dim filters As New List(Of GPMWMIFilter)
            For Each result As SearchResult In Search(_server, "CN=SOM,CN=WMIPolicy,CN=System," & _domainDN, "(objectClass=msWMI-Som)", SearchScope.OneLevel)
                filters.Add(New GPMWMIFilter(result))
            Next
            Return filters
        End Function

        ''' <summary>The WMI filter of a path, as its Path gives it.</summary>
        Public Function GetWMIFilter(ByVal path As String) As GPMWMIFilter
            For Each result As SearchResult In Search(_server, path, "(objectClass=msWMI-Som)", SearchScope.Base)
                Return New GPMWMIFilter(result)
            Next
            Throw New COMException("The WMI filter " & path & " was not found.", &H80070002)
        End Function

        Public Function SearchStarterGPOs(ByVal criteria As GPMSearchCriteria) As List(Of Object)
            Return New List(Of Object)
        End Function

        Public Function GetStarterGPO(ByVal gpoID As String) As Object
            Throw New COMException("The Starter GPO " & gpoID & " was not found.", &H80070002)
        End Function
    End Class

    ''' <summary>A Group Policy object (IGPMGPO).</summary>
    Public Class GPMGPO
        Public ReadOnly ID As String
        Public ReadOnly DisplayName As String
        Public ReadOnly Path As String
        Public ReadOnly DomainName As String
        Public ReadOnly CreationTime As Date
        Public ReadOnly ModificationTime As Date
        Public ReadOnly IsUserEnabled As Boolean
        Public ReadOnly IsComputerEnabled As Boolean
        Public ReadOnly UserDSVersionNumber As Integer
        Public ReadOnly ComputerDSVersionNumber As Integer
        Friend ReadOnly WMIFilterPath As String
        Private ReadOnly _domain As GPMDomain

        Friend Sub New(ByVal result As SearchResult, ByVal domain As GPMDomain)
            ID = Value(result, "cn")
            DisplayName = Value(result, "displayName")
            Path = Value(result, "distinguishedName")
            DomainName = GPM.DnsName(Path)
            ' whenCreated and whenChanged are UTC generalized times; GPMC gives local times.
            CreationTime = Date.ParseExact(Value(result, "whenCreated"), "yyyyMMddHHmmss'.0Z'", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.AssumeUniversal)
            ModificationTime = Date.ParseExact(Value(result, "whenChanged"), "yyyyMMddHHmmss'.0Z'", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.AssumeUniversal)
            ' flags: 1 disables the user part, 2 the computer part. versionNumber holds the user
            ' part's version in its high 16 bits and the computer part's in the low 16.
            Dim flags As Integer = CInt(Val(Value(result, "flags")))
            IsUserEnabled = (flags And 1) = 0
            IsComputerEnabled = (flags And 2) = 0
            Dim version As Integer = CInt(Val(Value(result, "versionNumber")))
            UserDSVersionNumber = version >> 16
            ComputerDSVersionNumber = version And &HFFFF
            ' gPCWQLFilter is "[domain;{filter ID};0]": the filter is CN={filter ID} under
            ' CN=SOM,CN=WMIPolicy,CN=System of that domain.
            Dim wql As String() = Value(result, "gPCWQLFilter").Trim("["c, "]"c).Split(";"c)
            WMIFilterPath = If(wql.Length > 1, "CN=" & wql(1) & ",CN=SOM,CN=WMIPolicy,CN=System," & GPM.DomainDN(wql(0)), String.Empty)
            _domain = domain
        End Sub

        ''' <summary>The GPO's WMI filter, or Nothing where it has none.</summary>
        Public Function GetWMIFilter() As GPMWMIFilter
            If WMIFilterPath = String.Empty Then Return Nothing
            Return _domain.GetWMIFilter(WMIFilterPath)
        End Function
    End Class

    ''' <summary>A scope of management (IGPMSOM): a site, the domain head or an OU.</summary>
    Public Class GPMSOM
        Public ReadOnly Name As String
        Public ReadOnly Path As String
        Public ReadOnly Type As Integer
        Public ReadOnly GPOInheritanceBlocked As Boolean
        Private ReadOnly _gpLink As String

        Friend Sub New(ByVal server As String, ByVal result As SearchResult)
            Dim classes As String = String.Join(",", result.Properties("objectClass").Cast(Of Object)().Select(Function(c) CStr(c).ToLowerInvariant()))
            Name = Value(result, "name")
            Path = Value(result, "distinguishedName")
            If classes.Contains("domaindns") Then
                Type = 1
            ElseIf classes.Contains("organizationalunit") Then
                Type = 2
            Else
                Type = 0
            End If
            GPOInheritanceBlocked = Value(result, "gPOptions") = "1"
            _gpLink = Value(result, "gPLink")
        End Sub

        ''' <summary>
        ''' The links of gPLink, "[LDAP://cn={id},...;flags]" each: flag 1 disables a link, flag 2
        ''' enforces it. The attribute lists the newest link first, and it has the highest order.
        ''' </summary>
        Public Function GetGPOLinks() As List(Of GPMGPOLink)
            Dim links As New List(Of GPMGPOLink)
            Dim parts As String() = _gpLink.Split(New Char() {"["c, "]"c}, StringSplitOptions.RemoveEmptyEntries)
            For i As Integer = 0 To parts.Length - 1
                Dim semicolon As Integer = parts(i).LastIndexOf(";"c)
                If semicolon < 0 Then Continue For
                Dim dn As String = parts(i).Substring(0, semicolon)
                If dn.StartsWith("LDAP://", StringComparison.OrdinalIgnoreCase) Then dn = dn.Substring(7)
                Dim flags As Integer = CInt(Val(parts(i).Substring(semicolon + 1)))
                Dim rdn As String = dn.Split(","c)(0)
                Dim domain As String = GPM.DnsName(dn)
                links.Add(New GPMGPOLink(rdn.Substring(rdn.IndexOf("="c) + 1), domain, (flags And 1) = 0, (flags And 2) = 2, parts.Length - i))
            Next
            Return links
        End Function
    End Class

    ''' <summary>One link of a GPO to a SOM (IGPMGPOLink).</summary>
    Public Class GPMGPOLink
        Public ReadOnly GPOID As String
        Public ReadOnly GPODomain As String
        Public ReadOnly Enabled As Boolean
        Public ReadOnly Enforced As Boolean
        Public ReadOnly SOMLinkOrder As Integer

        Friend Sub New(ByVal id As String, ByVal domain As String, ByVal isEnabled As Boolean, ByVal isEnforced As Boolean, ByVal order As Integer)
            GPOID = id
            GPODomain = domain
            Enabled = isEnabled
            Enforced = isEnforced
            SOMLinkOrder = order
        End Sub
    End Class

    ''' <summary>A WMI filter (IGPMWMIFilter).</summary>
    Public Class GPMWMIFilter
        Public ReadOnly Name As String
        Public ReadOnly Path As String
        Public ReadOnly Description As String
        Private ReadOnly _parm2 As String

        Friend Sub New(ByVal result As SearchResult)
            Name = Value(result, "msWMI-Name")
            Path = Value(result, "distinguishedName")
            Description = Value(result, "msWMI-Parm1")
            _parm2 = Value(result, "msWMI-Parm2")
        End Sub

        ''' <summary>
        ''' The queries of msWMI-Parm2: "count;" then per query "3;len;len;WQL;namespace;query;".
        ''' Each entry of the list is "namespace;query".
        ''' </summary>
        Public Function GetQueryList() As Object()
            Dim fields As String() = _parm2.Split(";"c)
            Dim queries As New List(Of Object)
            Dim i As Integer = 1
            Do While i + 5 < fields.Length
                queries.Add(fields(i + 4) & ";" & fields(i + 5))
                i += 6
            Loop
            Return queries.ToArray()
        End Function
    End Class

    ''' <summary>The sites of a forest (IGPMSitesContainer).</summary>
    Public Class GPMSitesContainer
        Private ReadOnly _server As String
        Private ReadOnly _sitesDN As String

        Friend Sub New(ByVal server As String, ByVal sitesDN As String)
            _server = server
            _sitesDN = sitesDN
        End Sub

        Public Function SearchSites(ByVal criteria As GPMSearchCriteria) As List(Of GPMSOM)
            Try
                Return GpmDirectory.SearchSOMs(_server, _sitesDN, "(objectClass=site)", criteria)
            Catch ex As DirectoryServicesCOMException
                Return New List(Of GPMSOM)
            End Try
        End Function

        Public Function GetSite(ByVal siteName As String) As GPMSOM
            For Each result As SearchResult In Search(_server, "CN=" & siteName & "," & _sitesDN, "(objectClass=site)", SearchScope.Base)
                Return New GPMSOM(_server, result)
            Next
            Throw New COMException("The site " & siteName & " was not found.", &H80070002)
        End Function
    End Class
End Namespace
