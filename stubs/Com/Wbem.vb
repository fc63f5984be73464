' Stand-in for the WMI scripting library (ProgId WbemScripting.SWbemLocator), which is Windows only.
' It answers WMI queries about the local machine from what .NET and Mono can see of it:
' Win32_OperatingSystem, Win32_TimeZone, Win32_PingStatus and Win32_NetworkAdapterConfiguration
' in root\cimv2. Like WMI, it refuses credentials on a local connection; it can't reach another
' computer's WMI, so a remote connection fails as an unreachable RPC server does; and this machine
' holds no Resultant Set of Policy, so root\RSOP is an invalid namespace here.
' It holds only the members that the program calls.
Imports System.Net.NetworkInformation
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions

Namespace WbemScripting
    <ProgId("WbemScripting.SWbemLocator")>
    Public Class SWbemLocator
        Private Const WBEM_E_INVALID_NAMESPACE As Integer = &H8004100E
        Private Const WBEM_E_LOCAL_CREDENTIALS As Integer = &H80041064
        Private Const RPC_S_SERVER_UNAVAILABLE As Integer = &H800706BA

        Public Function ConnectServer(Optional ByVal strServer As String = "", Optional ByVal strNamespace As String = "", Optional ByVal strUser As String = "", Optional ByVal strPassword As String = "") As SWbemServices
            If Not IsLocal(strServer) Then
                Throw New COMException("The RPC server is unavailable.", RPC_S_SERVER_UNAVAILABLE)
            End If
            If Not String.IsNullOrEmpty(strUser) AndAlso strUser.Trim("\"c).Length > 0 Then
                Throw New COMException("User credentials cannot be used for local connections", WBEM_E_LOCAL_CREDENTIALS)
            End If
            Dim strName As String = If(strNamespace, "").Trim("\"c)
            If strName <> "" AndAlso Not String.Equals(strName, "root\cimv2", StringComparison.OrdinalIgnoreCase) Then
                Throw New COMException("Invalid namespace", WBEM_E_INVALID_NAMESPACE)
            End If
            Return New SWbemServices()
        End Function

        Private Shared Function IsLocal(ByVal strServer As String) As Boolean
            If String.IsNullOrEmpty(strServer) Then Return True
            Dim strHost As String = strServer.Trim("\"c).ToLowerInvariant()
            Return strHost = "." OrElse strHost = "localhost" OrElse strHost = "127.0.0.1" OrElse strHost = Environment.MachineName.ToLowerInvariant()
        End Function
    End Class

    Public Class SWbemSecurity
        Public Property ImpersonationLevel As Integer = 3
    End Class

    ''' <summary>A connection to root\cimv2 of the local machine.</summary>
    Public Class SWbemServices
        Private Const WBEM_E_INVALID_CLASS As Integer = &H80041010
        Private Const WBEM_E_NOT_FOUND As Integer = &H80041002

        Public ReadOnly Property Security_ As New SWbemSecurity

        ''' <summary>"SELECT * FROM class [WHERE ...]": the instances of that class.</summary>
        Public Function ExecQuery(ByVal strQuery As String) As List(Of Object)
            Dim m As Match = Regex.Match(strQuery, "^\s*select\s+.+?\s+from\s+(\w+)(?:\s+where\s+(.*))?$", RegexOptions.IgnoreCase)
            If Not m.Success Then Throw New COMException("Invalid query", &H80041017)
            Dim strWhere As String = m.Groups(2).Value
            Dim colItems As New List(Of Object)
            Select Case m.Groups(1).Value.ToLowerInvariant()
                Case "win32_operatingsystem"
                    colItems.Add(New Win32_OperatingSystem())
                Case "win32_timezone"
                    colItems.Add(New Win32_TimeZone())
                Case "win32_pingstatus"
                    Dim a As Match = Regex.Match(strWhere, "address\s*=\s*['""]([^'""]*)['""]", RegexOptions.IgnoreCase)
                    colItems.Add(New Win32_PingStatus(a.Groups(1).Value))
                Case "win32_networkadapterconfiguration"
                    For Each nic As NetworkInterface In NetworkInterface.GetAllNetworkInterfaces()
                        Dim objConfig As New Win32_NetworkAdapterConfiguration(nic)
                        If Not Regex.IsMatch(strWhere, "ipenabled\s*=\s*true", RegexOptions.IgnoreCase) OrElse objConfig.IPEnabled Then
                            colItems.Add(objConfig)
                        End If
                    Next
                Case Else
                    Throw New COMException("Invalid class", WBEM_E_INVALID_CLASS)
            End Select
            Return colItems
        End Function

        ''' <summary>One instance by its path, "class.key='value'".</summary>
        Public Function [Get](ByVal strObjectPath As String) As Object
            Dim strClass As String = strObjectPath.Split("."c)(0).ToLowerInvariant()
            Select Case strClass
                Case "win32_operatingsystem"
                    Return New Win32_OperatingSystem()
                Case "win32_service"
                    ' This machine runs no Windows services, so no service name is found.
                    Throw New COMException("Not found", WBEM_E_NOT_FOUND)
                Case Else
                    Throw New COMException("Invalid class", WBEM_E_INVALID_CLASS)
            End Select
        End Function
    End Class

    Public Class Win32_OperatingSystem
        Public ReadOnly Caption As String
        Public ReadOnly Version As String = Environment.OSVersion.Version.ToString()
        ''' <summary>No service pack: WMI gives Null.</summary>
        Public ReadOnly CSDVersion As Object = DBNull.Value
        Public ReadOnly OSLanguage As Integer = Globalization.CultureInfo.InstalledUICulture.LCID
        Public ReadOnly ServicePackMajorVersion As Integer = 0
        Public ReadOnly ServicePackMinorVersion As Integer = 0

        Public Sub New()
            Caption = Environment.OSVersion.VersionString
            Const OsRelease As String = "/etc/os-release"
            If IO.File.Exists(OsRelease) Then
                For Each strLine As String In IO.File.ReadAllLines(OsRelease)
                    If strLine.StartsWith("PRETTY_NAME=") Then Caption = strLine.Substring(12).Trim(""""c)
                Next
            End If
        End Sub
    End Class

    ''' <summary>The local time zone; UTC = local time + Bias, in minutes.</summary>
    Public Class Win32_TimeZone
        Public ReadOnly Bias As Integer = -CInt(TimeZoneInfo.Local.BaseUtcOffset.TotalMinutes)
        Public ReadOnly DaylightBias As Integer = If(TimeZoneInfo.Local.SupportsDaylightSavingTime, -60, 0)
        ''' <summary>Above 0 only where the zone has daylight saving time.</summary>
        Public ReadOnly DaylightDay As Integer = If(TimeZoneInfo.Local.SupportsDaylightSavingTime, 1, 0)
    End Class

    ''' <summary>One echo request: StatusCode 0 answered, 11010 timed out, 11003 unreachable.</summary>
    Public Class Win32_PingStatus
        Public ReadOnly Address As String
        Public ReadOnly StatusCode As Object

        Public Sub New(ByVal strAddress As String)
            Address = strAddress
            Try
                Using objPing As New Ping()
                    Dim objReply As PingReply = objPing.Send(strAddress, 4000)
                    If objReply.Status = IPStatus.Success Then
                        StatusCode = 0
                    ElseIf objReply.Status = IPStatus.TimedOut Then
                        StatusCode = 11010
                    Else
                        StatusCode = 11003
                    End If
                End Using
            Catch ex As Exception
                StatusCode = 11003
            End Try
        End Sub
    End Class

    Public Class Win32_NetworkAdapterConfiguration
        Public ReadOnly IPEnabled As Boolean
        ''' <summary>The adapter's addresses, or Null when it has none.</summary>
        Public ReadOnly IPAddress As Object = DBNull.Value

        Friend Sub New(ByVal nic As NetworkInterface)
            Dim colAddresses As New List(Of String)
            For Each objAddress As UnicastIPAddressInformation In nic.GetIPProperties().UnicastAddresses
                colAddresses.Add(objAddress.Address.ToString())
            Next
            IPEnabled = nic.OperationalStatus = OperationalStatus.Up AndAlso nic.NetworkInterfaceType <> NetworkInterfaceType.Loopback AndAlso colAddresses.Count > 0
            If colAddresses.Count > 0 Then IPAddress = colAddresses.ToArray()
        End Sub
    End Class
End Namespace
