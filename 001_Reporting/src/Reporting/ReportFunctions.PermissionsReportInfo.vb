Namespace Reporting
Partial Module ReportFunctions

    ''' <summary>
    ''' Registers the selected domain's user context with the shared connection manager in
    ''' ReportConstants and records the returned connection object ID on the caller's
    ''' DomainSelectionInfo, which is passed ByRef so the caller sees the new ID. It returns True
    ''' only when a non-empty ID comes back. Any runtime error is logged and the function returns
    ''' False, leaving ConnectionObjectID unchanged.
    ''' </summary>
    Public Function InitializeConnectionObjectForPermissionsReport(ByRef objDomainSelInfo As DomainSelectionInfo) As Boolean
        On Error GoTo ErrHandler

        Dim blnReturn As Boolean
        Dim strConnectionObjectId As String

        '//Add this user's info into the WLI Connection Manager
        strConnectionObjectId = StartupHelpers.AddUserContextInfoOfDomainToConnMGR(ReportConstants.gobjConnectionMGR, objDomainSelInfo.DomainName, objDomainSelInfo.DCName, objDomainSelInfo.UserName, objDomainSelInfo.AuthInfo, objDomainSelInfo.ConnectionOption, objDomainSelInfo.DCInputOption)
        ' An empty or null ID from the connection manager is treated as failure, so
        ' ConnectionObjectID is only overwritten with a usable value.
        If Not String.IsNullOrEmpty(strConnectionObjectId) Then
            '//Save the connectionobjectid in our object
            objDomainSelInfo.ConnectionObjectID = strConnectionObjectId
            blnReturn = True
        Else
            blnReturn = False
        End If

' Both the normal path and the error path end here: Resume ExitHandler clears the error and falls
' through to the single assignment of the return value.
ExitHandler:
        '//Return result
        InitializeConnectionObjectForPermissionsReport = blnReturn

        Exit Function

ErrHandler:
        StartupHelpers.WriteToLog(Err.Number, Err.Description, "mFunctions", "InitializeConnectionObjectForPermissionsReport", "")
        blnReturn = False
        Resume ExitHandler

    End Function


    ''' <summary>
    ''' Maps a display name for an object category to its class name, for example "Organizational
    ''' Units" to "OrganizationalUnit". The comparison is exact and case-sensitive, and any name not
    ''' listed yields an empty string. GetObjectNameFromClassName is the reverse mapping, so a new
    ''' category must be added to both functions to round-trip.
    ''' </summary>
    Public Function GetClassNameFromObjectName(ByVal strObjectName As String) As String
        On Error GoTo ErrHandler

        Dim strClassName As String

        If strObjectName = "Domain" Then
            strClassName = "Domain"
        ElseIf strObjectName = "Organizational Units" Then
            strClassName = "OrganizationalUnit"
        ElseIf strObjectName = "Computer Accounts" Then
            strClassName = "ComputerAccount"
        ElseIf strObjectName = "Sites" Then
            strClassName = "Site"
        ElseIf strObjectName = "Users" Then
            strClassName = "User"
        ElseIf strObjectName = "Groups" Then
            strClassName = "Group"
        ElseIf strObjectName = "Contacts" Then
            strClassName = "Contact"
        ElseIf strObjectName = "RSoP" Then
            strClassName = "RSoPReport"
        ElseIf strObjectName = "Group Policy Objects" Then
            strClassName = "GroupPolicyObject"
        ElseIf strObjectName = "WMI Filters" Then
            strClassName = "WMIFilter"
        ElseIf strObjectName = "Password Settings Objects" Then
            strClassName = "PasswordSettingsObject"
        ElseIf strObjectName = "Starter GPOs" Then
            strClassName = "StarterGPO"
        ElseIf strObjectName = "Foreign Security Principals" Then
            strClassName = "ForeignSecurityPrincipal"
        Else
            strClassName = String.Empty
        End If

ExitHandler:
        GetClassNameFromObjectName = strClassName

        Exit Function

ErrHandler:
        StartupHelpers.WriteToLog(Err.Number, Err.Description, "mFunctions", "GetClassNameFromObjectName", "")
        Resume ExitHandler

    End Function

    ''' <summary>
    ''' Reverses GetClassNameFromObjectName, for example "OrganizationalUnit" back to
    ''' "Organizational Units". Both sides of each Case are lower-cased, so "organizationalunit"
    ''' also matches.
    ''' </summary>
    Public Function GetObjectNameFromClassName(ByVal strClassName As String) As String
        On Error GoTo ErrHandler

        ' Declared as Object and only assigned inside a matching Case, so an unknown class name
        ' returns Nothing rather than an empty string. This differs from the forward mapping's
        ' empty-string result.
        Dim strObjectName As Object

        '//Try and match up the object
        Select Case LCase(strClassName)
            Case LCase("Domain")
                strObjectName = "Domain"
            Case LCase("OrganizationalUnit")
                strObjectName = "Organizational Units"
            Case LCase("ComputerAccount")
                strObjectName = "Computer Accounts"
            Case LCase("Site")
                strObjectName = "Sites"
            Case LCase("User")
                strObjectName = "Users"
            Case LCase("Group")
                strObjectName = "Groups"
            Case LCase("Contact")
                strObjectName = "Contacts"
            Case LCase("RSoPReport")
                strObjectName = "RSoP"
            Case LCase("GroupPolicyObject")
                strObjectName = "Group Policy Objects"
            Case LCase("WMIFilter")
                strObjectName = "WMI Filters"
            Case LCase("PasswordSettingsObject")
                strObjectName = "Password Settings Objects"
            Case LCase("StarterGPO")
                strObjectName = "Starter GPOs"
            Case LCase("ForeignSecurityPrincipal")
                strObjectName = "Foreign Security Principals"
        End Select

ExitHandler:
        GetObjectNameFromClassName = strObjectName

        Exit Function

ErrHandler:
        StartupHelpers.WriteToLog(Err.Number, Err.Description, "mFunctions", "GetObjectNameFromClassName", "")
        Resume ExitHandler

    End Function


    ''' <summary>
    ''' Reads every account name stored for one report into a zero-based array returned through
    ''' varAccountName. It returns True only when at least one row exists. On no rows, failure to
    ''' open, or an error, it returns False and the caller's array is left as it was.
    ''' </summary>
    Public Function GetPermissionsReportAccountList(ByVal strDatabaseName As String, ByVal strReportID As String, ByRef varAccountName As Object) As Boolean
        On Error GoTo ErrHandler

        Dim blnReturn As Boolean
        Dim varConnection As Object
        Dim rsTemp As Object
        Dim strSQLStatement As String
        Dim intIndex As Integer

        blnReturn = False

        If OpenConnection(varConnection, strDatabaseName) Then
            strSQLStatement = "SELECT [Account Name] FROM [tblPermissionRptADUserList] WHERE [Report Name] =" & Quotes(strReportID)
            ' A client-side cursor is requested so that ADO can report RecordCount before the
            ' loop. A forward-only server cursor would not give a usable count for sizing the
            ' array.
            If OpenRecordSet(rsTemp, strSQLStatement, varConnection, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockReadOnly, ReportConstants.CursorLocation.adUseClient, True) Then
                If Not rsTemp.EOF Then
                    ' The array is sized exactly to the row count. For example, 3 rows give ReDim
                    ' (2), and the loop fills indices 0, 1 and 2 in recordset order.
                    ReDim varAccountName(rsTemp.RecordCount - 1)
                    While Not rsTemp.EOF
                        varAccountName(intIndex) = rsTemp("Account Name").Value
                        intIndex = intIndex + 1
                        rsTemp.MoveNext()
                    End While

                    blnReturn = True
                End If
            End If
        End If

' Cleanup runs on success, empty result and error alike, because every path reaches this label
' before returning.
ExitHandler:
        CloseRecordset(rsTemp, True)
        CloseConnection(varConnection)

        GetPermissionsReportAccountList = blnReturn

        Exit Function

ErrHandler:
        StartupHelpers.WriteToLog(Err.Number, Err.Description, "mFunctions", "GetPermissionsReportAccountList", "")
        blnReturn = False
        Resume ExitHandler

    End Function


    ''' <summary>
    ''' Same pattern as GetPermissionsReportAccountList, but reads object category names for the
    ''' report into varObjectList. These names are the kind of display names
    ''' GetClassNameFromObjectName accepts.
    ''' </summary>
    Public Function GetPermissionReportObjectList(ByVal strDatabaseName As String, ByVal strReportID As String, ByRef varObjectList As Object) As Boolean
        On Error GoTo ErrHandler

        Dim blnReturn As Boolean
        Dim varConnection As Object
        Dim rsTemp As Object
        Dim strSQLStatement As String
        Dim intIndex As Byte

        blnReturn = False

        If OpenConnection(varConnection, strDatabaseName) Then
            strSQLStatement = "SELECT [Object Name] FROM [tblPermissionRptObjectList] WHERE [Report Name] =" & Quotes(strReportID)
            If OpenRecordSet(rsTemp, strSQLStatement, varConnection, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockReadOnly, ReportConstants.CursorLocation.adUseClient, True) Then
                If Not rsTemp.EOF Then
                    ' One array slot per row, filled by the loop below in recordset order.
                    ReDim varObjectList(rsTemp.RecordCount - 1)
                    While Not rsTemp.EOF
                        varObjectList(intIndex) = rsTemp("Object Name").value
                        intIndex = intIndex + 1
                        rsTemp.MoveNext()
                    End While

                    blnReturn = True
                End If
            End If
        End If

ExitHandler:
        CloseRecordset(rsTemp, True)
        CloseConnection(varConnection)

        GetPermissionReportObjectList = blnReturn

        Exit Function

ErrHandler:
        StartupHelpers.WriteToLog(Err.Number, Err.Description, "mFunctions", "GetPermissionReportObjectList", "")
        blnReturn = False
        Resume ExitHandler

    End Function

    ''' <summary>
    ''' Returns two parallel arrays of equal length for one report. Element i of varContainerDNList
    ''' is a container's distinguished name, and element i of varIncludeSubContainers is that row's
    ''' "Include subcontainers" value. Callers must index both arrays together.
    ''' </summary>
    Public Function GetPermissionsReportContainerList(ByVal strDatabaseName As String, ByVal strReportID As String, ByRef varContainerDNList As Object, ByRef varIncludeSubContainers As Object) As Boolean
        On Error GoTo ErrHandler

        Dim blnReturn As Boolean
        Dim varConnection As Object
        Dim rsTemp As Object
        Dim strSQLStatement As String
        Dim intIndex As Integer

        blnReturn = False

        If OpenConnection(varConnection, strDatabaseName) Then
            strSQLStatement = "SELECT [Container DN], [Include subcontainers] FROM [tblPermissionRptADContainerList] WHERE [Report Name] =" & Quotes(strReportID)
            If OpenRecordSet(rsTemp, strSQLStatement, varConnection, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockReadOnly, ReportConstants.CursorLocation.adUseClient, True) Then
                If Not rsTemp.EOF Then
                    ' Both arrays are sized from the same RecordCount and filled in the same pass,
                    ' which keeps their indices aligned.
                    ReDim varContainerDNList(rsTemp.RecordCount - 1)
                    ReDim varIncludeSubContainers(rsTemp.RecordCount - 1)
                    While Not rsTemp.EOF
                        varContainerDNList(intIndex) = rsTemp("Container DN").Value
                        varIncludeSubContainers(intIndex) = rsTemp("Include subcontainers").Value
                        intIndex = intIndex + 1
                        rsTemp.MoveNext()
                    End While

                    blnReturn = True
                End If
            End If
        End If

ExitHandler:
        CloseRecordset(rsTemp, True)
        CloseConnection(varConnection)

        GetPermissionsReportContainerList = blnReturn

        Exit Function

ErrHandler:
        StartupHelpers.WriteToLog(Err.Number, Err.Description, "mFunctions", "GetPermissionsReportContainerList", "")
        blnReturn = False
        Resume ExitHandler

    End Function


    ''' <summary>
    ''' Checks whether a report name already has a row in the main report table. Only the presence
    ''' of a first row matters, so no row count is needed.
    ''' </summary>
    Public Function IsPermissionsReportExists(ByVal strDatabaseName As String, ByVal strReportName As String) As Boolean
        On Error GoTo ErrHandler

        Dim blnReturn As Boolean
        Dim varConnection As Object
        Dim rsTemp As Object
        Dim strSQLStatement As String

        blnReturn = False

        If OpenConnection(varConnection, strDatabaseName) Then
            strSQLStatement = "SELECT [Report Name] FROM [tblPermissionRptMain] WHERE [Report Name] = " & Quotes(strReportName)
            ' A server-side cursor is enough here, because only EOF is tested, unlike the list
            ' readers that need RecordCount.
            If OpenRecordSet(rsTemp, strSQLStatement, varConnection, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockReadOnly, ReportConstants.CursorLocation.adUseServer, True) Then
                If Not rsTemp.EOF Then
                    '//Report Already Exists
                    blnReturn = True
                End If
            End If
        End If

ExitHandler:
        CloseRecordset(rsTemp, True)
        CloseConnection(varConnection)

        IsPermissionsReportExists = blnReturn

        Exit Function

ErrHandler:
        StartupHelpers.WriteToLog(Err.Number, Err.Description, "mFunctions", "IsPermissionsReportExists", "")
        blnReturn = False
        Resume ExitHandler

    End Function

    ''' <summary>
    ''' Translates a stored category ID into a permissions report type through the ByRef argument.
    ''' Every branch returns True, so an unrecognised ID still succeeds but yields
    ''' PermissionsReportTypeUnknown. False comes back only when a runtime error reaches the
    ''' handler.
    ''' </summary>
    Public Function GetPermissionsReportTypeFromCategoryId(ByVal strCategoryId As String, ByRef iPermissionsReportType As Short) As Boolean
        On Error GoTo ErrHandler

        Dim blnReturn As Boolean

        blnReturn = False

        If strCategoryId = "PermissionsReport1" Then
            iPermissionsReportType = ReportConstants.PermissionsReportType2.PermissionsReportTypeSecurity
            blnReturn = True
        ElseIf strCategoryId = "PermissionsReport2" Then
            iPermissionsReportType = ReportConstants.PermissionsReportType2.PermissionsReportTypeAuditing
            blnReturn = True
        Else
            ' Unrecognised IDs, including an empty string, fall through to Unknown rather than
            ' failing. Callers must test the type as well as the return value.
            iPermissionsReportType = ReportConstants.PermissionsReportType2.PermissionsReportTypeUnknown
            blnReturn = True
        End If

ExitHandler:
        GetPermissionsReportTypeFromCategoryId = blnReturn

        Exit Function

ErrHandler:
        StartupHelpers.WriteToLog(Err.Number, Err.Description, "mFunctions", "GetPermissionsReportTypeFromCategoryId", "")
        Resume ExitHandler

    End Function


    '//Container Picker
    Public Function ShowContainerPicker(ByVal strRootADsPath As String, ByVal strUserName As String, ByVal strPassword As String, ByVal lnghwndOwner As Integer, ByVal strDialogCaption As String, ByVal strDialogTitle As String, ByRef objContainerSelectionInfo As Object) As Boolean
        ' Opens the container selection dialog through a COM object created at run time.
        ' objContainerSelectionInfo is passed ByRef straight through to the dialog. The function
        ' returns True only when the dialog reports OK; cancelling or closing it any other way
        ' gives False.
        Dim blnReturn As Boolean
        Dim objContainerPicker As Object
        Dim dlgResult As ReportConstants.DialogResultKind

        'Display the dialog
        On Error GoTo ErrHandler
        ' Late binding via CreateObject means a missing or unregistered COM class surfaces as a
        ' runtime error here and goes to ErrHandler.
        objContainerPicker = CreateObject("VSSADObjSel.ContainerPicker")
        dlgResult = objContainerPicker.ShowContainerPicker(strRootADsPath, strUserName, strPassword, lnghwndOwner, strDialogCaption, strDialogTitle, objContainerSelectionInfo)
        If dlgResult = ReportConstants.DialogResultKind.DialogResultOK Then
            '//Success
            blnReturn = True
        Else
            blnReturn = False
        End If

ExitHandler:
        'Release our object
        objContainerPicker = Nothing
        ShowContainerPicker = blnReturn
        Exit Function

ErrHandler:
        Dim lngErrNumber As Integer
        Dim strErrDescription As String
        ' The error number and description are copied into locals before logging, so the message
        ' box below shows the original description.
        lngErrNumber = Err.Number
        strErrDescription = Err.Description
        StartupHelpers.WriteToLog(lngErrNumber, strErrDescription, "mFunctions", "ShowContainerPicker", "")
        blnReturn = False
        ' This is the only error handler in this module that also shows a message box; all the
        ' others just log and return.
        MsgBox("The following error occurred invoking the dialog:" & vbCrLf & strErrDescription, vbExclamation, "EVRENO")
        Resume ExitHandler
    End Function

    ''' <summary>
    ''' Writes a new description onto an existing report row in the permissions report database,
    ''' found by report name. It returns True whenever the connection opens and the UPDATE runs
    ''' without error. An UPDATE that matches no row raises no error, so a missing report still
    ''' yields True.
    ''' </summary>
    Public Function SetPermissinsReportDescription(ByVal strReportName As String, ByVal iPermissionsReportType As Short, ByVal strReportDescription As String) As Boolean
        On Error GoTo ErrHandler

        Dim blnReturn As Boolean
        Dim varConnection As Object

        blnReturn = False
        ' The database file is resolved from a fixed file name under the application's current
        ' path, not passed in as the other functions here do.
        If OpenConnection(varConnection, EVRENOManager60.Support.Common.CurrentPath("EVRENOPermissionsRpt.src")) Then
            ' adExecuteNoRecords tells ADO that no recordset is returned from the UPDATE.
            varConnection.Execute("UPDATE [tblPermissionRptMain] SET [Description]= " & Quotes(strReportDescription) & " WHERE [Report Name] = " & Quotes(strReportName), , ReportConstants.AsyncExecuteOptions.adExecuteNoRecords)
            blnReturn = True
        End If

ExitHandler:
        CloseConnection(varConnection)

        SetPermissinsReportDescription = blnReturn
        Exit Function

ErrHandler:
        StartupHelpers.WriteToLog(Err.Number, Err.Description, "mFunctions", "SetPermissinsReportDescription", "")
        blnReturn = False
        Resume ExitHandler

    End Function


    ''' <summary>
    ''' Binds to the server's RootDSE with the given credentials and reads one naming context
    ''' attribute, such as defaultNamingContext, into strNamingContextDistinguishedName.
    ''' varErrorInfo is written only on error: it becomes a two-element array holding the error
    ''' number and description. It is left untouched on success or when the bind simply returns
    ''' False.
    ''' </summary>
    Public Function GetNamingContextDistinguishedName(ByVal strServerName As String, ByVal strUserName As String, ByVal strPassword As String, ByVal strNamingContextName As String, ByRef strNamingContextDistinguishedName As Object, ByRef varErrorInfo As Object) As Boolean
        On Error GoTo ErrHandler

        Dim blnReturn As Boolean
        Dim objRootDSE As Object
        Dim strADsPath As String
        Dim lngErrNumber As Integer
        Dim strErrDescription As String

        blnReturn = False
        ' Cleared first so that a failed bind or an error never leaves a value from an earlier
        ' call in the ByRef output.
        strNamingContextDistinguishedName = Nothing

        strADsPath = "LDAP://" & strServerName & "/RootDSE"

        If ADsOpenObjectEx(strADsPath, strUserName, strPassword, objRootDSE) Then
            strNamingContextDistinguishedName = objRootDSE.Get(strNamingContextName)
            blnReturn = True
        End If

ExitHandler:
        GetNamingContextDistinguishedName = blnReturn

        Exit Function

ErrHandler:
        lngErrNumber = Err.Number
        strErrDescription = Err.Description
        StartupHelpers.WriteToLog(lngErrNumber, strErrDescription, "mFunctions", "GetNamingContextDistinguishedName", "")
        blnReturn = False
        strNamingContextDistinguishedName = Nothing
        ' Both error number and description are returned to the caller, so the caller can report
        ' the failure without reading the log.
        ReDim varErrorInfo(1)
        varErrorInfo(0) = lngErrNumber
        varErrorInfo(1) = strErrDescription
        Resume ExitHandler

    End Function

    ''' <summary>
    ''' Builds a full LDAP path to the domain's default naming context by asking
    ''' GetNamingContextDistinguishedName for "defaultNamingContext". Any error information recorded
    ''' by that call flows back through the same varErrorInfo argument.
    ''' </summary>
    Public Function GetDefaultNamingContext(ByVal strServerName As String, ByVal strUserName As String, ByVal strPassword As String, ByRef strDefaultNamingContext As String, ByRef varErrorInfo As Object) As Boolean
        On Error GoTo ErrHandler

        Dim blnReturn As Boolean
        Dim strDefaultNamingContextDN As String
        Dim lngErrNumber As Integer
        Dim strErrDescription As String

        ' Both outputs are reset up front, so a False return always leaves strDefaultNamingContext
        ' empty.
        strDefaultNamingContext = String.Empty
        strDefaultNamingContextDN = ""

        If GetNamingContextDistinguishedName(strServerName, strUserName, strPassword, "defaultNamingContext", strDefaultNamingContextDN, varErrorInfo) Then
            strDefaultNamingContext = "LDAP://" & strServerName & "/" & strDefaultNamingContextDN
            blnReturn = True
        End If

ExitHandler:
        GetDefaultNamingContext = blnReturn
        Exit Function

ErrHandler:
        lngErrNumber = Err.Number
        strErrDescription = Err.Description
        StartupHelpers.WriteToLog(lngErrNumber, strErrDescription, "mFunctions", "GetDefaultNamingContext", "")
        blnReturn = False
        strDefaultNamingContext = String.Empty
        ReDim varErrorInfo(1)
        varErrorInfo(0) = lngErrNumber
        varErrorInfo(1) = strErrDescription
        Resume ExitHandler

    End Function

    ''' <summary>
    ''' Inverse of GetPermissionsReportTypeFromCategoryId for the two known types. Unlike that
    ''' function, an unknown type returns False with an empty category ID, so mapping Unknown
    ''' through both functions does not round-trip.
    ''' </summary>
    Public Function GetPermissionsReportCategoryIdFromType(ByVal PermissionsReportType As ReportConstants.PermissionsReportType2, ByRef strCategoryId As String) As Boolean
        On Error GoTo ErrHandler

        Dim blnReturn As Boolean

        Select Case PermissionsReportType
            Case ReportConstants.PermissionsReportType2.PermissionsReportTypeSecurity
                strCategoryId = "PermissionsReport1"
                blnReturn = True
            Case ReportConstants.PermissionsReportType2.PermissionsReportTypeAuditing
                strCategoryId = "PermissionsReport2"
                blnReturn = True
            ' This branch covers PermissionsReportTypeUnknown and any other value, clearing the
            ' ByRef output so no stale ID is left.
            Case Else
                strCategoryId = String.Empty
                blnReturn = False
        End Select

ExitHandler:
        GetPermissionsReportCategoryIdFromType = blnReturn

        Exit Function

ErrHandler:
        StartupHelpers.WriteToLog(Err.Number, Err.Description, "mFunctions", "GetPermissionsReportCategoryIdFromType", "")
        Resume ExitHandler

    End Function


End Module
End Namespace
