' Stand-in for the System.Management.Automation classes of the Azure AD and Exchange Online
' reports (002's collector and 001's FrmTenant). Windows PowerShell is not part of Mono. A runspace
' runs its commands in the PowerShell that install.sh installs (/opt/pwsh-tool/pwsh, or the file
' named by EVRENO_PWSH, else "pwsh"); where none is installed, a command is not found, as in
' PowerShell itself. The modules are looked up first in the folder "azure" beside this assembly,
' where the build copies the MSOnline and Exchange Online stand-ins of stubs/azure. A remote
' (WSMan) runspace stands for the Exchange Online endpoint: its Open signs in with the credential
' it was given, by importing the ExchangeOnline stand-in module with it, and refuses as WinRM does
' ("Access is denied.") where that module refuses; its commands then run in that module. Results
' come back as CSV and become PSObjects whose properties hold the text values. This file is
' compiled into the one project that names these types; the others reach them through it.
Imports System.Collections.ObjectModel
Imports System.Diagnostics
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Security
Imports System.Text

Namespace Global.System.Management.Automation
    Public NotInheritable Class PSCredential
        Public ReadOnly Property UserName As String
        Public ReadOnly Property Password As SecureString

        Public Sub New(ByVal userName As String, ByVal password As SecureString)
            Me.UserName = userName
            Me.Password = password
        End Sub

        Friend Function PlainPassword() As String
            Dim ptr As IntPtr = Marshal.SecureStringToGlobalAllocUnicode(Password)
            Try
                Return Marshal.PtrToStringUni(ptr)
            Finally
                Marshal.ZeroFreeGlobalAllocUnicode(ptr)
            End Try
        End Function
    End Class

    Public Class RuntimeException
        Inherits Exception
        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class CommandNotFoundException
        Inherits RuntimeException
        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class CmdletInvocationException
        Inherits RuntimeException
        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class PSPropertyInfo
        Public ReadOnly Property Name As String
        Public ReadOnly Property Value As Object

        Public Sub New(ByVal name As String, ByVal value As Object)
            Me.Name = name
            Me.Value = value
        End Sub
    End Class

    ''' <summary>The properties of a PSObject, found by name whatever its case, as in PowerShell.</summary>
    Public Class PSMemberInfoCollection(Of T As PSPropertyInfo)
        Private ReadOnly m_Members As New List(Of T)

        Friend Sub Add(ByVal member As T)
            m_Members.Add(member)
        End Sub

        Default Public ReadOnly Property Item(ByVal name As String) As T
            Get
                Return m_Members.Find(Function(p) String.Equals(p.Name, name, StringComparison.OrdinalIgnoreCase))
            End Get
        End Property
    End Class

    Public Class PSObject
        Public ReadOnly Property Properties As New PSMemberInfoCollection(Of PSPropertyInfo)
    End Class

    ''' <summary>One command, or one script, of a pipeline with its parameters.</summary>
    Public Class PSCommand
        Private ReadOnly m_Pipeline As New List(Of String)

        Public Function AddCommand(ByVal command As String) As PSCommand
            m_Pipeline.Add(command)
            Return Me
        End Function

        Public Function AddScript(ByVal script As String) As PSCommand
            m_Pipeline.Add("& {" & script & "}")
            Return Me
        End Function

        Public Function AddParameter(ByVal name As String, ByVal value As Object) As PSCommand
            m_Pipeline(m_Pipeline.Count - 1) &= " -" & name & ":" & ToLiteral(value)
            Return Me
        End Function

        Friend Property Credential As PSCredential

        Friend ReadOnly Property Text As String
            Get
                Return String.Join(" | ", m_Pipeline)
            End Get
        End Property

        Private Function ToLiteral(ByVal value As Object) As String
            If value Is Nothing Then Return "$null"
            If TypeOf value Is PSCredential Then
                Credential = DirectCast(value, PSCredential)
                Return "$cred"
            End If
            If TypeOf value Is Boolean Then Return If(CBool(value), "$true", "$false")
            If TypeOf value Is Date Then Return "([datetime]'" & CDate(value).ToString("o") & "')"
            If TypeOf value Is Integer OrElse TypeOf value Is Long OrElse TypeOf value Is Double Then Return Convert.ToString(value, Globalization.CultureInfo.InvariantCulture)
            ' Any other value, an array included, is passed as its ToString text in quotes,
            ' whereas PowerShell binds the object itself.
            Return "'" & value.ToString().Replace("'", "''") & "'"
        End Function
    End Class

    Public NotInheritable Class PowerShell
        Implements IDisposable

        Public Property Commands As New PSCommand
        Public Property Runspace As Runspaces.Runspace

        Public Shared Function Create() As PowerShell
            Return New PowerShell
        End Function

        Public Function AddCommand(ByVal command As String) As PowerShell
            Commands.AddCommand(command)
            Return Me
        End Function

        Public Function AddScript(ByVal script As String) As PowerShell
            Commands.AddScript(script)
            Return Me
        End Function

        Public Function AddParameter(ByVal name As String, ByVal value As Object) As PowerShell
            Commands.AddParameter(name, value)
            Return Me
        End Function

        Public Function Invoke() As Collection(Of PSObject)
            If Runspace Is Nothing Then Runspace = Runspaces.RunspaceFactory.CreateRunspace(Runspaces.InitialSessionState.CreateDefault())
            Return Runspace.Run(Commands)
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class
End Namespace

Namespace Global.System.Management.Automation.Remoting
    Public Enum ProxyAccessType
        IEConfig = 1
    End Enum

    Public Class PSRemotingTransportException
        Inherits RuntimeException

        Public Property ErrorCode As Integer
        Public Property TransportMessage As String

        Public Sub New(ByVal message As String, ByVal errorCode As Integer)
            MyBase.New(message)
            Me.ErrorCode = errorCode
            Me.TransportMessage = message
        End Sub
    End Class
End Namespace

Namespace Global.System.Management.Automation.Runspaces
    Public Enum AuthenticationMechanism
        Basic = 1
    End Enum

    Public NotInheritable Class WSManConnectionInfo
        Public ReadOnly Property ConnectionUri As Uri
        Friend ReadOnly Property Credential As PSCredential
        Public Property AuthenticationMechanism As AuthenticationMechanism
        Public Property ProxyAccessType As Remoting.ProxyAccessType
        Public Property SkipCACheck As Boolean
        Public Property SkipRevocationCheck As Boolean
        Public Property SkipCNCheck As Boolean
        Public Property MaximumConnectionRedirectionCount As Integer

        ''' <summary>
        ''' shellUri is ignored, and the authentication, proxy, certificate-check and redirection
        ''' settings are stored but never read, whereas PowerShell's WSManConnectionInfo applies
        ''' them to the connection.
        ''' </summary>
        Public Sub New(ByVal uri As Uri, ByVal shellUri As String, ByVal credential As PSCredential)
            ConnectionUri = uri
            Me.Credential = credential
        End Sub
    End Class

    Public NotInheritable Class InitialSessionState
        Friend ReadOnly Modules As New List(Of String)

        Public Shared Function CreateDefault() As InitialSessionState
            Return New InitialSessionState
        End Function

        Public Sub ImportPSModule(ByVal name() As String)
            Modules.AddRange(name)
        End Sub
    End Class

    Public NotInheritable Class RunspaceFactory
        Public Shared Function CreateRunspace(ByVal connectionInfo As WSManConnectionInfo) As Runspace
            Return New Runspace(connectionInfo, Nothing)
        End Function

        Public Shared Function CreateRunspace(ByVal initialSessionState As InitialSessionState) As Runspace
            Return New Runspace(Nothing, initialSessionState)
        End Function
    End Class

    Public NotInheritable Class Runspace
        Implements IDisposable

        Private ReadOnly m_Remote As WSManConnectionInfo
        Private ReadOnly m_Session As InitialSessionState
        ' Commands that ran without output (such as Connect-MsolService) run again before each
        ' later pipeline, as the session state they set would stay in one PowerShell process.
        Private ReadOnly m_SessionCommands As New List(Of PSCommand)

        Friend Sub New(ByVal remote As WSManConnectionInfo, ByVal session As InitialSessionState)
            m_Remote = remote
            m_Session = session
        End Sub

        Public Sub Open()
            ' Opening a local runspace does nothing here. A remote one is opened by running an
            ' empty script, which starts a whole pwsh process.
            If m_Remote Is Nothing Then Return
            Try
                Run(New PSCommand().AddScript(""))
            Catch ex As CmdletInvocationException
                ' WinRM: the endpoint refused the sign-in (HTTP 401).
                Throw New Remoting.PSRemotingTransportException("Connecting to remote server " & m_Remote.ConnectionUri.Host & " failed with the following error message : Access is denied.  ", 5)
            End Try
        End Sub

        Public Sub Close()
            m_SessionCommands.Clear()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub

        Friend Function Run(ByVal commands As PSCommand) As Collection(Of PSObject)
            Dim script As New StringBuilder
            script.AppendLine("$ErrorActionPreference = 'Stop'")
            Dim credential As PSCredential = If(m_Remote Is Nothing, commands.Credential, m_Remote.Credential)
            For Each earlier As PSCommand In m_SessionCommands
                If credential Is Nothing Then credential = earlier.Credential
            Next
            If credential IsNot Nothing Then
                script.AppendLine("$cred = New-Object System.Management.Automation.PSCredential($env:EVRENO_PS_USER, (ConvertTo-SecureString $env:EVRENO_PS_PASSWORD -AsPlainText -Force))")
            End If
            If m_Remote IsNot Nothing Then
                script.AppendLine("Import-Module ExchangeOnline -ArgumentList $cred")
            End If
            If m_Session IsNot Nothing Then
                For Each moduleName As String In m_Session.Modules
                    script.AppendLine("Import-Module '" & moduleName.Replace("'", "''") & "' -ErrorAction SilentlyContinue")
                Next
            End If
            For Each earlier As PSCommand In m_SessionCommands
                script.AppendLine("$null = " & earlier.Text)
            Next
            script.AppendLine(commands.Text & " | ConvertTo-Csv -NoTypeInformation")

            Dim pwsh As String = If(Environment.GetEnvironmentVariable("EVRENO_PWSH"), If(File.Exists("/opt/pwsh-tool/pwsh"), "/opt/pwsh-tool/pwsh", "pwsh"))
            Dim info As New ProcessStartInfo(pwsh, "-NoProfile -NonInteractive -Command -")
            ' TERM=dumb keeps pwsh from writing terminal escape codes before its output.
            info.EnvironmentVariables("TERM") = "dumb"
            info.EnvironmentVariables("PSModulePath") = Path.Combine(Path.GetDirectoryName(GetType(PSObject).Assembly.Location), "azure") & Path.PathSeparator & Environment.GetEnvironmentVariable("PSModulePath")
            info.UseShellExecute = False
            info.RedirectStandardInput = True
            info.RedirectStandardOutput = True
            info.RedirectStandardError = True
            If credential IsNot Nothing Then
                info.EnvironmentVariables("EVRENO_PS_USER") = credential.UserName
                info.EnvironmentVariables("EVRENO_PS_PASSWORD") = credential.PlainPassword()
            End If
            Dim output As String
            Dim errors As String
            Dim exitCode As Integer
            Try
                Using p As Process = Process.Start(info)
                    p.StandardInput.Write(script.ToString())
                    p.StandardInput.Close()
                    Dim errorTask = p.StandardError.ReadToEndAsync()
                    output = p.StandardOutput.ReadToEnd()
                    p.WaitForExit()
                    errors = errorTask.Result
                    exitCode = p.ExitCode
                End Using
            Catch ex As ComponentModel.Win32Exception
                ' No PowerShell on this machine, so no command of the pipeline can be found.
                Throw New CommandNotFoundException("The term '" & commands.Text.Split(" "c)(0) & "' is not recognized as the name of a cmdlet, function, script file, or operable program.")
            End Try
            ' Any text on standard error throws here, even when the exit code is 0. PowerShell's
            ' Invoke instead collects non-terminating errors in Streams.Error.
            If exitCode <> 0 OrElse errors.Trim().Length > 0 Then
                If errors.Contains("is not recognized") Then Throw New CommandNotFoundException(errors.Trim())
                Throw New CmdletInvocationException(errors.Trim())
            End If

            Dim results As New Collection(Of PSObject)
            Using parser As New Microsoft.VisualBasic.FileIO.TextFieldParser(New StringReader(output))
                parser.SetDelimiters(",")
                parser.HasFieldsEnclosedInQuotes = True
                Dim header() As String = Nothing
                While Not parser.EndOfData
                    Dim fields() As String = parser.ReadFields()
                    If header Is Nothing Then
                        header = fields
                    Else
                        Dim item As New PSObject
                        For i As Integer = 0 To Math.Min(header.Length, fields.Length) - 1
                            ' Every property value is the CSV text, so numbers, booleans and dates
                            ' come back as strings, unlike PowerShell, which returns the objects
                            ' themselves.
                            item.Properties.Add(New PSPropertyInfo(header(i), fields(i)))
                        Next
                        results.Add(item)
                    End If
                End While
            End Using
            ' Only pipelines that gave no rows are replayed later. State set by a command that
            ' also printed output is lost, whereas a PowerShell runspace keeps all of its state.
            If results.Count = 0 Then m_SessionCommands.Add(commands)
            Return results
        End Function
    End Class
End Namespace
