' Stand-in for the Windows Credential Manager (advapi32 CredRead, CredWrite, CredDelete,
' CredEnumerate), which Mono lacks. It keeps the credentials of the current user in a plain
' tab-separated file (text fields URI-escaped, the secret blob in Base64),
' CredentialStore/credentials.txt under the user's local application data.
' Only the calls that Pelvera.Windows.Management.StoredCredential makes are here.
Imports System.IO
Imports System.Text

Namespace WindowsCredentialManager
    ''' <summary>One credential, as CREDENTIAL holds it.</summary>
    Public Class Credential
        Public TargetName As String
        Public Type As Integer
        Public UserName As String
        Public CredentialBlob As Byte()
        Public Persist As Integer
        Public Comment As String
    End Class

    Public Module CredentialStore
        Private ReadOnly StoreLock As New Object()

        Public ReadOnly Property StorePath() As String
            Get
                Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "CredentialStore", "credentials.txt")
            End Get
        End Property

        ''' <summary>Returns Nothing when no credential has this target and type.</summary>
        Public Function CredRead(ByVal targetName As String, ByVal type As Integer) As Credential
            SyncLock StoreLock
                Return ReadAll().Find(Function(c) c.Type = type AndAlso String.Equals(c.TargetName, targetName, StringComparison.OrdinalIgnoreCase))
            End SyncLock
        End Function

        ''' <summary>Adds the credential, or replaces the one with the same target and type.</summary>
        Public Sub CredWrite(ByVal credential As Credential)
            SyncLock StoreLock
                Dim all As List(Of Credential) = ReadAll()
                all.RemoveAll(Function(c) c.Type = credential.Type AndAlso String.Equals(c.TargetName, credential.TargetName, StringComparison.OrdinalIgnoreCase))
                all.Add(credential)
                WriteAll(all)
            End SyncLock
        End Sub

        ''' <summary>False when there was no such credential.</summary>
        Public Function CredDelete(ByVal targetName As String, ByVal type As Integer) As Boolean
            SyncLock StoreLock
                Dim all As List(Of Credential) = ReadAll()
                Dim removed As Integer = all.RemoveAll(Function(c) c.Type = type AndAlso String.Equals(c.TargetName, targetName, StringComparison.OrdinalIgnoreCase))
                If removed > 0 Then WriteAll(all)
                Return removed > 0
            End SyncLock
        End Function

        ''' <summary>The credentials whose target matches the filter: "*" is all, "name*" a prefix.</summary>
        Public Function CredEnumerate(ByVal filter As String) As List(Of Credential)
            SyncLock StoreLock
                Return ReadAll().FindAll(Function(c) MatchesFilter(c.TargetName, filter))
            End SyncLock
        End Function

        Private Function MatchesFilter(ByVal targetName As String, ByVal filter As String) As Boolean
            If String.IsNullOrEmpty(filter) OrElse filter = "*" Then Return True
            If filter.EndsWith("*") Then Return targetName.StartsWith(filter.TrimEnd("*"c), StringComparison.OrdinalIgnoreCase)
            Return String.Equals(targetName, filter, StringComparison.OrdinalIgnoreCase)
        End Function

        Private Function ReadAll() As List(Of Credential)
            Dim all As New List(Of Credential)
            If Not File.Exists(StorePath) Then Return all
            For Each line As String In File.ReadAllLines(StorePath, New UTF8Encoding(False))
                Dim f As String() = line.Split(ControlChars.Tab)
                If f.Length < 6 Then Continue For
                all.Add(New Credential With {.Type = CInt(f(0)), .Persist = CInt(f(1)), .TargetName = Decode(f(2)), .UserName = Decode(f(3)), .Comment = Decode(f(4)), .CredentialBlob = Convert.FromBase64String(f(5))})
            Next
            Return all
        End Function

        Private Sub WriteAll(ByVal all As List(Of Credential))
            Directory.CreateDirectory(Path.GetDirectoryName(StorePath))
            Dim lines As New List(Of String)
            For Each c As Credential In all
                lines.Add(String.Join(ControlChars.Tab, New String() {CStr(c.Type), CStr(c.Persist), Encode(c.TargetName), Encode(c.UserName), Encode(c.Comment), Convert.ToBase64String(If(c.CredentialBlob, New Byte() {}))}))
            Next
            File.WriteAllLines(StorePath, lines.ToArray(), New UTF8Encoding(False))
        End Sub

        Private Function Encode(ByVal value As String) As String
            Return Uri.EscapeDataString(If(value, String.Empty))
        End Function

        Private Function Decode(ByVal value As String) As String
            Return Uri.UnescapeDataString(value)
        End Function
    End Module
End Namespace
