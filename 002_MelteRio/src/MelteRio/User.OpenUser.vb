' Binds to a Windows user account through the ADSI WinNT provider, optionally with admin
' credentials, returning False with the error number and description in errorInfo instead of
' throwing.
Imports System.DirectoryServices.AccountManagement

Namespace MelteRio
Partial Public Class User

    Private Function TryOpenUser(ByRef domain As String, ByRef userName As String, ByRef adminUser As String, ByRef userObject As Object, ByRef errorInfo As Object) As Boolean

        On Error GoTo ErrorHandler

        Err.Clear()

        ' Only the error handler turns this to False.
        TryOpenUser = True

        Dim errNumber As Integer
        Dim path, errDescription As String
        Dim provider As Object

        Dim parts(0 To 4) As String

        parts(0) = "WinNT://"
        parts(1) = domain
        parts(2) = "/"
        parts(3) = userName
        parts(4) = ",user"

        path = Join(parts, "")

        If String.IsNullOrEmpty(adminUser) = True Then
            userObject = GetObject(path)
        Else
            provider = GetObject("WinNT:")
            ' Flag 1 requests secure authentication; the password comes from the instance field.
            userObject = provider.OpenDSObject(path, adminUser, _password, 1)
        End If

ExitPoint:
        provider = Nothing

        Exit Function

ErrorHandler:

        errNumber = Err.Number
        errDescription = Err.Description
        TryOpenUser = False

        errorInfo = New Object(0 To 1) {}
        errorInfo(0) = errNumber
        errorInfo(1) = errDescription

        Resume ExitPoint

    End Function

End Class
End Namespace
