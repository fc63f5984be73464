' Marks this organizational unit's work as cancelled by setting a flag whenever the processing
' dialog raises its report-collection-canceled event.
Imports System.DirectoryServices.ActiveDirectory
Imports System.Xml.Serialization
Imports System.DirectoryServices
Imports MelteRio.CryptHelper
Imports MelteRio.Helper
Imports System.DirectoryServices.AccountManagement
Imports System.Security.Principal
Imports EVRENOManager60

Namespace MelteRio
Partial Public Class OrganizationalUnit

    ''' <summary>
    ''' This handler only sets the flag and stops nothing directly.
    ''' </summary>
    Private Sub RequestStop() _
Handles objProcessingDlg.onReportCollectionCanceled
        _isCancelled = True
    End Sub

End Class
End Namespace
