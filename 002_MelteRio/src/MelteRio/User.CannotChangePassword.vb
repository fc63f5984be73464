' Reads a directory user's security descriptor to check whether its access list has type-6 entries
' on one object type for both Everyone and NT AUTHORITY\SELF. It also turns the processing
' dialog's cancel event into the _stopRequested flag.
Imports System.Windows.Forms
Imports System.Data.SqlClient
Imports System.Runtime.Serialization.Formatters.Soap
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Management
Imports System.DirectoryServices
Imports System.DirectoryServices.AccountManagement

Namespace MelteRio
Partial Public Class User


    ' variabile


    Private Function HasEveryoneAndSelfAces(ByRef objUser As Object) As Boolean
        ' Errors are skipped statement by statement, so a failing Get or ACL read does not throw
        ' out of this function.
        On Error Resume Next
        Dim Description As Object
        Dim oDiscRes As Object
        Dim Access As Object
        Dim vPermission As Boolean
        Dim vPermission2 As Boolean
        Dim vVerify As Boolean
        vVerify = Nothing
        ' vVerify is Boolean, so the Nothing assigned above is False, and a Nothing user gives
        ' False.
        If Not objUser Is Nothing Then
            Description = objUser.Get("ntSecurityDescriptor")
            oDiscRes = Description.DiscretionaryAcl
            For Each Access In oDiscRes
                'ACETYPE 6
                If UCase(Access.ObjectType) = UCase("{AB721A53-1E2F-11D0-9819-00AA0040529B}") Then
                    If Access.Trustee = "Everyone" And Access.ACEType = 6 Then vPermission = True
                    If Access.Trustee = "NT AUTHORITY\SELF" And Access.ACEType = 6 Then vPermission2 = True
                End If


            Next

            ' Both trustees must be found; an Everyone entry alone still gives False.
            If vPermission2 = True And vPermission = True Then
                vVerify = True
            Else
                vVerify = False
            End If
        End If

        Description = Nothing
        oDiscRes = Nothing
        Access = Nothing
        vPermission2 = Nothing
        vPermission = Nothing

        HasEveryoneAndSelfAces = vVerify
    End Function

    ''' <summary>
    ''' Runs when objProcessingDlg raises onReportCollectionCanceled; it only sets the flag and
    ''' stops nothing itself.
    ''' </summary>
    Private Sub RequestStop() Handles objProcessingDlg.onReportCollectionCanceled

        _stopRequested = True

    End Sub
End Class
End Namespace
