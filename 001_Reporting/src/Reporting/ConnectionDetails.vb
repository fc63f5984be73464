' Plain record of one user's login and connection state: domain controller, domain, credentials,
' and flags for connected, profile saved and server not reachable.
Namespace Reporting
Friend Class ConnectionDetails
    'Holds the user login information
    Public DCName As String
    Public DomainName As String
    Public UserName As String
    Public PassWord As String
    Public IsConnected As Boolean
    Public IsProfileSaved As Boolean
    Public IsServerInAccessible As Boolean
    Public IDCInputOption As DomainSelectionInfo.DcNameInputOption
    Public ConnectAs As Boolean
End Class
End Namespace
