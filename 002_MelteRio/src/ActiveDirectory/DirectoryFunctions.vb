Option Strict Off
Option Explicit On

Imports System.DirectoryServices

Namespace ActiveDirectory
Friend Module DirectoryFunctions
    Private Const mstrModuleName As String = "DataCOM-mFunctions"

    Public Function GetNamingContextDistinguishedName(ByVal strServerName As String, ByVal strUserName As String, ByVal strPassword As String, ByVal strNamingContextName As String, ByRef strNamingContextDistinguishedName As Object, ByRef varErrorInfo As Object) As Boolean
        'This purpose of this function is to retrieve the naming context required, passed in 
        '   strNamingContextNAme.  The distinguished name (DN) of Naming Contexts are 
        '   stored as the value of the Naming Context's Attribute in the RootDSE Object

        On Error GoTo PROC_ERR

        Dim objRoot2 As Object = Nothing
        Dim strRootDSE2 As String = ""
        Dim retTmp As Boolean = False
        GetNamingContextDistinguishedName = False
        strNamingContextDistinguishedName = Nothing

        strRootDSE2 = "LDAP://" & strServerName & "/" & "RootDSE"
        If ADsOpenObject(strRootDSE2, strUserName, strPassword, objRoot2, varErrorInfo) = True Then
            ' An error raised by Get jumps to PROC_ERR, so retTmp stays False and the output is
            ' reset to Nothing.
            strNamingContextDistinguishedName = objRoot2.Get(strNamingContextName)
            retTmp = True
        End If

PROC_EXIT:
        ' Both the success and error paths return through here, so the result is always retTmp.
        GetNamingContextDistinguishedName = retTmp
        Exit Function

PROC_ERR:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        WriteToLog(lngErrNum, strErrDesc, mstrModuleName, "GetNamingContextDistinguishedName")
        retTmp = False
        strNamingContextDistinguishedName = Nothing
        ' This replaces whatever varErrorInfo held before: element 0 is the error number and
        ' element 1 is the description.
        varErrorInfo = New Object(1) {}
        varErrorInfo(0) = lngErrNum
        varErrorInfo(1) = strErrDesc
        Resume PROC_EXIT

    End Function

    Public Function GetDefaultNamingContext(ByVal strServerName As String, ByVal strUserName As String, ByVal strPassword As String, ByRef strDefaultNamingContext As String, ByRef varErrorInfo As Object) As Boolean
        'This purpose of this function is to retrieve the default naming context 
        '   as an LDAP path.  The distinguished name (DN) of Naming Contexts are 
        '   stored as the value of the Naming Context's Attribute in the RootDSE Object

        On Error GoTo PROC_ERR

        Dim strContext As String = ""
        Dim retTmp As Boolean = False
        ' Callers get an empty string on any failure, never Nothing.
        strDefaultNamingContext = String.Empty

        If GetNamingContextDistinguishedName(strServerName, strUserName, strPassword, "defaultNamingContext", strContext, varErrorInfo) = True Then
            strDefaultNamingContext = "LDAP://" & strServerName & "/" & strContext
            retTmp = True
        End If

PROC_EXIT:
        GetDefaultNamingContext = retTmp
        Exit Function

PROC_ERR:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        WriteToLog(lngErrNum, strErrDesc, mstrModuleName, "GetDefaultNamingContext")
        retTmp = False
        strDefaultNamingContext = String.Empty
        varErrorInfo = New Object(1) {}
        varErrorInfo(0) = lngErrNum
        varErrorInfo(1) = strErrDesc
        Resume PROC_EXIT

    End Function

End Module
End Namespace
