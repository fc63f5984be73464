' Stores and reads domain credentials as named profiles in the Windows credential store.
' AddProfile encrypts the password with AES using the class's fixed key, salt, iteration count, IV
' and key size, then saves it as a domain-password credential tagged with the profile description.
' IsProfileExists and GetProfiles recognise profiles only by that description.
' GetNetworkCredential reverses the encryption to build a NetworkCredential, and
' GetPasswordForProfile reads the password from that result. Encryption and decryption share the
' same constants, so both sides must keep matching values.
Imports System.Collections.Generic
Imports System.Runtime.InteropServices

Imports Pelvera.Windows.Management
Imports Pelvera.Windows.Application

Imports EvrenoReporting

Namespace Support

    ''' <summary>
    ''' All members are Shared, and the class holds no per-instance state.
    ''' </summary>
    Public Class ProfileManagerBase

        Private Const strModulename As String = "PROFILE MANAGER BASE"
        ''' <summary>
        ''' Together with the next four constants, these are the only encryption parameters.
        ''' Changing any of them leaves previously saved profile passwords undecryptable.
        ''' </summary>
        Private Const strSecureKey As String = "YOUR_PROFILE_KEY"
        Private Const strSalt As String = "YOUR_PROFILE_SALT"
        Private Const intIterations As Integer = 1000
        Private Const strInitVector As String = "YOUR_INIT_VECTOR"
        Private Const intKeySize As Integer = 256
        ''' <summary>
        ''' Marks a stored credential as a profile. It is compared case-insensitively when checking
        ''' for and listing profiles.
        ''' </summary>
        Private Const strProfileDescription As String = "Pelvera Stored Profile"

        ''' <summary>
        ''' Pass Either User Account Name/Diplay name .Pelvera profile will validate the user account
        ''' associated with the profile and returns the NetworkCedential for those user.
        ''' </summary>
        ''' <param name="profileName"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function GetNetworkCredential(ByRef profileName As String) As System.Net.ICredentials
            ' Starts with the process's default credentials. A missing profile, or any load or
            ' decrypt failure, returns them instead of throwing.
            Dim impersonationAccount As System.Net.ICredentials = System.Net.CredentialCache.DefaultCredentials
            Dim credential As StoredCredential = Nothing

            If IsProfileExists(profileName) Then
                Try
                    credential = New StoredCredential(profileName, StoredCredentialType.DomainPassword)
                    credential.Load()
                    Dim password As String

                    ' Read the SecureString into a string
                    Dim bstr As IntPtr = Marshal.SecureStringToBSTR(credential.Password)
                    Try
                        password = Marshal.PtrToStringBSTR(bstr)
                        password = Pelvera.Windows.Application.Text.Cryptographer.AesDecrypt(password, strSecureKey, strSalt, intIterations, strInitVector, intKeySize)
                    Finally
                        Marshal.FreeBSTR(bstr)
                    End Try

                    Dim userName As String = credential.UserName
                    impersonationAccount = New System.Net.NetworkCredential(userName, password)
                Catch ex As Exception
                    ' Do nothing
                    ' No Stored Credential found. Show default form
                Finally
                    ' The credential object is disposed on both the success and failure paths.
                    If credential IsNot Nothing Then
                        credential.Dispose()
                        credential = Nothing
                    End If
                End Try
            End If
            Return impersonationAccount
        End Function


        ''' <summary>
        ''' Handy method to check the  profile is created using Vypin's profile  and other validations.
        ''' </summary>
        ''' <param name="profileName"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function IsProfileExists(ByRef profileName As String) As Boolean
            ' True only when a domain-password credential with this target exists, loads without
            ' error, and carries the profile description. Credentials with any other description
            ' count as absent.
            Dim isMatching As Boolean = False
            If StoredCredential.Exists(profileName, StoredCredentialType.DomainPassword) Then
                Dim credential As StoredCredential = Nothing
                Try
                    credential = New StoredCredential(profileName, StoredCredentialType.DomainPassword)
                    credential.Load()
                    isMatching = String.Equals(credential.Description, strProfileDescription, StringComparison.InvariantCultureIgnoreCase)
                Catch ex As Exception
                    ' Do nothing
                    ' No Stored Credential found. Show default form
                Finally
                    If credential IsNot Nothing Then
                        credential.Dispose()
                        credential = Nothing
                    End If
                End Try
            End If
            Return isMatching
        End Function


        ''' <summary>
        ''' Add New Pelvera Profile
        ''' </summary>
        ''' <param name="userName">User Account Name</param>
        ''' <param name="password">Password for User Account</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function AddProfile(ByRef userName As String, ByRef password As String) As Boolean
            Dim isProfileAdded As Boolean
            Dim credential As StoredCredential = Nothing
            isProfileAdded = False
            Dim securePassword As System.Security.SecureString = Nothing
            Try
                ' An existing credential with this target is deleted and replaced, not updated.
                ' The second existence check means nothing is saved if the delete did not take
                ' effect.
                If StoredCredential.Exists(userName, StoredCredentialType.DomainPassword) Then
                    ' profile is existed, then delete the profile.
                    StoredCredential.Delete(userName, StoredCredentialType.DomainPassword)
                End If
                If Not StoredCredential.Exists(userName, StoredCredentialType.DomainPassword) Then
                    ' Encrypt the password to store inside the profile
                    securePassword = New System.Security.SecureString()
                    ' password is ByRef, so this assignment also replaces the caller's variable
                    ' with the encrypted text.
                    password = Pelvera.Windows.Application.Text.Cryptographer.AesEncrypt(password, strSecureKey, strSalt, intIterations, strInitVector, intKeySize)
                    ' Conver to secure string
                    For Each c As Char In password
                        securePassword.AppendChar(c)
                    Next
                    '' Store stored credential
                    credential = New StoredCredential(userName, StoredCredentialType.DomainPassword, userName, securePassword, StoredCredentialPersistence.LocalMachine, strProfileDescription)
                    credential.Save()
                    isProfileAdded = True
                End If
            Catch ex As Exception
                ' Failures return False without writing a log entry.
                isProfileAdded = False
            Finally
                If credential IsNot Nothing Then
                    credential.Dispose()
                    credential = Nothing
                End If
                If securePassword IsNot Nothing Then
                    securePassword.Dispose()
                    securePassword = Nothing
                End If
            End Try
            Return isProfileAdded
        End Function

        ''' <summary>
        ''' Enumurate all the PELVERA Profiles
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function GetProfiles() As String()
            ' Creates Look up Lists
            Dim listProfiles As List(Of String) = New List(Of String)()
            Try
                ' Opens the cache for all credentials.
                Using cache As StoredCredentialCache = New StoredCredentialCache("*")
                    For Each sc As StoredCredential In cache

                        ' Step through each credential. Add Users with pelvera profile description to a list.
                        If (sc.Type = StoredCredentialType.DomainPassword And String.Equals(sc.Description, strProfileDescription, StringComparison.InvariantCultureIgnoreCase)) Then
                            listProfiles.Add(sc.TargetName)
                        End If
                    Next
                End Using
            Catch ex As Exception
                ReportDatabaseUtilities.WriteToLog(Err().Number, "ProfileManagerBase", "GetProfiles", ex.Message)
            End Try
            ' On failure, the names collected before the exception are still returned, so the
            ' result is always an array, possibly empty, and never Nothing.
            listProfiles.TrimExcess()
            Return listProfiles.ToArray()
        End Function

        Public Shared Function GetPasswordForProfile(ByVal strUserName As String) As String
            Dim strPassword As String = String.Empty
            Dim objCredentials As System.Net.NetworkCredential
            Try
                ' If no profile exists, this yields the default credentials rather than a stored
                ' one.
                Dim objICredentials As System.Net.ICredentials = GetNetworkCredential(strUserName)
                objCredentials = CType(objICredentials, System.Net.NetworkCredential)
                strPassword = objCredentials.Password
            Catch ex As Exception
                ' Any failure, including the cast, is logged, and the empty string is returned.
                ReportDatabaseUtilities.WriteToLog(Err().Number, Err().Description, strModulename, "GetPasswordForProfile")
            End Try
            Return strPassword
        End Function

    End Class

End Namespace
