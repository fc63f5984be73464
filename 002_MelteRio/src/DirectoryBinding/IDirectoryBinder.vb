Imports System.DirectoryServices
Imports System.DirectoryServices.ActiveDirectory
Imports EVRENOManager60.modHiddenErrors
Imports EVRENOManager60.modIniFile

Namespace DirectoryBinding
''' <summary>
''' Contract for opening a directory connection. Each Bind overload hands back its entry or context
''' through the last ByRef argument, not a return value.
''' </summary>
Friend Interface IDirectoryBinder


#Region "bind"

    '$$ Bind: Bind as DirectoryEntry(so u can specify the DN!)
    Overloads Sub Bind(ByVal strDCName As String, ByVal strUserName As String, ByVal strPassWord As String, ByRef objDentry As DirectoryEntry)

    '$$ Bind: Bind as Context(so u can select to bind on AD or App-ds)
    Overloads Sub Bind(ByVal strDCName As String, ByVal strUserName As String, ByVal strPassWord As String, ByRef ctxType As DirectoryContextType, ByRef objCtx As DirectoryContext)

#End Region

End Interface
End Namespace
