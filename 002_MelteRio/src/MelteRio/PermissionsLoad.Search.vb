Imports System.DirectoryServices

Namespace MelteRio
Partial Public Class PermissionsLoad

    ''' <summary>
    ''' Searches the container strDN on the DC with strFilter and hands the results back in
    ''' objResult, for the permission category and permission type named by the caller. Returns
    ''' False when the bind or the search fails; the failure is logged under that category.
    ''' </summary>
    Private Function SearchContainer(ByVal strDN As String, ByRef objResult As Object, ByVal strPermissionCategory As String, ByVal strPermissionType As String, ByVal strFilter As String) As Boolean
        Dim objEntry As DirectoryEntry = Nothing
        Try
            If ActiveDirectory.AdHelper.OpenDirectoryEntryObject("LDAP://" & m_DCName & "/" & strDN, m_ConnectAsUserName, m_ConnectAsPassword, AuthenticationTypes.Secure, objEntry) Then
                objResult = ActiveDirectory.AdHelper.SearchTheDirectory(objEntry, strFilter, 1000, TimeSpan.FromSeconds(30))
                Return objResult IsNot Nothing
            End If
        Catch ex As Exception
            ActiveDirectory.AdHelper.WriteToLog(Err.Number, strPermissionCategory & " (" & strPermissionType & ") - " & ex.Message, ModuleName, "py")
        End Try
        Return False
    End Function

End Class
End Namespace
