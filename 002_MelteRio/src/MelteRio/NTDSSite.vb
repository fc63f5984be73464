' Assigns the class a ProgId for COM registration; like its sibling, it declares no members.
Imports System
Imports System.DirectoryServices
Imports System.DirectoryServices.AccountManagement
Namespace MelteRio
<System.Runtime.InteropServices.ProgId("NTDSSite_NET.NTDSSite")> _
Public Class NTDSSite

End Class
End Namespace
