' Gives the class the ProgId that names it when it is registered for COM; the class defines no
' members.
Imports System
Imports System.DirectoryServices
Imports System.DirectoryServices.AccountManagement
Namespace MelteRio
<System.Runtime.InteropServices.ProgId("NTDSServer_NET.NTDSServer")> _
Public Class NTDSServer

End Class
End Namespace
