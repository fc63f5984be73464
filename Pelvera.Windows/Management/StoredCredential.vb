Imports System.Runtime.InteropServices
Imports System.Security
Imports System.Text
Imports WindowsCredentialManager

Namespace Pelvera.Windows.Management
    ''' <summary>Credential types of the Windows Credential Manager (CRED_TYPE_*).</summary>
    Public Enum StoredCredentialType
        Generic = 1
        ''' <summary>
        ''' Windows below has the same value 2, so the two names compare equal and a credential read
        ''' back as type 2 matches either.
        ''' </summary>
        DomainPassword = 2
        ''' <summary>What Credential Manager lists as a Windows credential: a domain password.</summary>
        Windows = 2
    End Enum

    ''' <summary>How long a credential is kept (CRED_PERSIST_*).</summary>
    Public Enum StoredCredentialPersistence
        ''' <summary>
        ''' These values are cast straight to the store's Persist field, so they must stay equal to
        ''' the CRED_PERSIST numbers.
        ''' </summary>
        Session = 1
        LocalMachine = 2
        Enterprise = 3
    End Enum

    ''' <summary>
    ''' A credential of the Windows Credential Manager, found by its target name and type. The
    ''' password is kept as a SecureString and stored as the credential's blob.
    ''' </summary>
    Public Class StoredCredential
        Implements IDisposable

        ''' <summary>
        ''' Target name and type together identify the stored record; they are read-only, so an
        ''' instance always addresses the same credential.
        ''' </summary>
        Private ReadOnly m_TargetName As String
        Private ReadOnly m_Type As StoredCredentialType
        Private m_UserName As String = String.Empty
        Private m_Password As SecureString
        ''' <summary>
        ''' The two-argument constructor leaves this default, so Save on such an instance persists
        ''' to the local machine unless Load ran first.
        ''' </summary>
        Private m_Persistence As StoredCredentialPersistence = StoredCredentialPersistence.LocalMachine
        Private m_Description As String = String.Empty

        Public Sub New(ByVal targetName As String, ByVal type As StoredCredentialType)
            m_TargetName = targetName
            m_Type = type
        End Sub

        Public Sub New(ByVal targetName As String, ByVal type As StoredCredentialType, ByVal userName As String, ByVal password As SecureString, ByVal persistence As StoredCredentialPersistence, ByVal description As String)
            Me.New(targetName, type)
            m_UserName = userName
            ' The instance keeps its own copy, so the caller may dispose its SecureString; Dispose
            ' frees the copy.
            m_Password = password.Copy()
            m_Persistence = persistence
            m_Description = description
        End Sub

        ''' <summary>
        ''' Used by StoredCredentialCache to build an instance from an enumerated record without a
        ''' second read from the store.
        ''' </summary>
        Friend Sub New(ByVal credential As Credential)
            Me.New(credential.TargetName, CType(credential.Type, StoredCredentialType))
            Fill(credential)
        End Sub

        Public ReadOnly Property TargetName() As String
            Get
                Return m_TargetName
            End Get
        End Property

        Public ReadOnly Property Type() As StoredCredentialType
            Get
                Return m_Type
            End Get
        End Property

        Public ReadOnly Property UserName() As String
            Get
                Return m_UserName
            End Get
        End Property

        Public ReadOnly Property Password() As SecureString
            Get
                Return m_Password
            End Get
        End Property

        Public ReadOnly Property Description() As String
            Get
                Return m_Description
            End Get
        End Property

        Public Shared Function Exists(ByVal targetName As String, ByVal type As StoredCredentialType) As Boolean
            Return CredentialStore.CredRead(targetName, type) IsNot Nothing
        End Function

        Public Shared Sub Delete(ByVal targetName As String, ByVal type As StoredCredentialType)
            ' Any False result from CredDelete becomes this exception.
            If Not CredentialStore.CredDelete(targetName, type) Then
                Throw New InvalidOperationException(String.Format("The stored credential '{0}' was not found.", targetName))
            End If
        End Sub

        ''' <summary>Reads the user name, password and description from the store.</summary>
        Public Sub Load()
            Dim credential As Credential = CredentialStore.CredRead(m_TargetName, m_Type)
            If credential Is Nothing Then
                Throw New InvalidOperationException(String.Format("The stored credential '{0}' was not found.", m_TargetName))
            End If
            ' Replaces user name, description, persistence and password in place; target and type
            ' stay as they were.
            Fill(credential)
        End Sub

        ''' <summary>Writes the credential, replacing one with the same target and type.</summary>
        Public Sub Save()
            ' With no password an empty blob is written, and Fill later reads it back as an empty
            ' password.
            Dim blob As Byte() = New Byte() {}
            If m_Password IsNot Nothing Then
                Dim bstr As IntPtr = Marshal.SecureStringToBSTR(m_Password)
                Try
                    ' UTF-16 gives two bytes per character ("abc" becomes 6 bytes), matching the
                    ' Encoding.Unicode decoding in Fill.
                    blob = Encoding.Unicode.GetBytes(Marshal.PtrToStringBSTR(bstr))
                Finally
                    Marshal.ZeroFreeBSTR(bstr)
                End Try
            End If
            CredentialStore.CredWrite(New Credential With {.TargetName = m_TargetName, .Type = m_Type, .UserName = m_UserName, .CredentialBlob = blob, .Persist = m_Persistence, .Comment = m_Description})
        End Sub

        Private Sub Fill(ByVal credential As Credential)
            m_UserName = credential.UserName
            m_Description = credential.Comment
            m_Persistence = CType(credential.Persist, StoredCredentialPersistence)
            ' The old password is disposed before it is replaced, so calling Load repeatedly does
            ' not leave secure strings undisposed.
            If m_Password IsNot Nothing Then m_Password.Dispose()
            m_Password = New SecureString()
            For Each c As Char In Encoding.Unicode.GetString(credential.CredentialBlob)
                m_Password.AppendChar(c)
            Next
            ' Read-only, so callers of Password cannot change the stored value; the next Fill
            ' builds a new string instead of appending to this one.
            m_Password.MakeReadOnly()
        End Sub

        ''' <summary>
        ''' Only the password is released; after Dispose the instance still works, and Save would
        ''' then write an empty blob.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            If m_Password IsNot Nothing Then
                m_Password.Dispose()
                m_Password = Nothing
            End If
        End Sub
    End Class

    ''' <summary>The stored credentials whose target name matches a filter ("*" for all).</summary>
    Public Class StoredCredentialCache
        Implements IEnumerable(Of StoredCredential), IDisposable

        ''' <summary>
        ''' The cache owns these instances and disposes each one in Dispose.
        ''' </summary>
        Private ReadOnly m_Credentials As New List(Of StoredCredential)

        Public Sub New(ByVal filter As String)
            ' A snapshot taken once, at construction; later changes to the store do not show until
            ' a new cache is built.
            For Each credential As Credential In CredentialStore.CredEnumerate(filter)
                m_Credentials.Add(New StoredCredential(credential))
            Next
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of StoredCredential) Implements IEnumerable(Of StoredCredential).GetEnumerator
            Return m_Credentials.GetEnumerator()
        End Function

        Private Function GetEnumeratorUntyped() As IEnumerator Implements IEnumerable.GetEnumerator
            Return m_Credentials.GetEnumerator()
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            For Each credential As StoredCredential In m_Credentials
                credential.Dispose()
            Next
            ' Cleared after disposal, so enumerating a disposed cache yields nothing.
            m_Credentials.Clear()
        End Sub
    End Class
End Namespace
