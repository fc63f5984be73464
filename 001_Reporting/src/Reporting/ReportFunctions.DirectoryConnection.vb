' Helpers for a reporting UI that talk to directory and management services. The report function
' counts stored rows in a database table. The ADSI functions bind to a domain controller's
' RootDSE, read defaultNamingContext and then bind to the domain root, using either the current
' Windows logon or explicit credentials. TestConnection and GetDNSNameEx read their host and
' credentials from a ReportPropertyStore, and TestConnection writes its result back into it.
' WMIOpenObject hands a connected WMI service to GetOperatingSystemProperties.
Namespace Reporting
Partial Module ReportFunctions

    ''' <summary>
    ''' Counts distinct ReportName values equal to strReportID in strTableName. The filter pins the
    ''' name to one value, so a successful query yields 0 or 1. Any error, or a failed
    ''' OpenConnection, returns 0.
    ''' </summary>
    Public Function GetADEnumErrorCountForestReport(ByRef strTableName As String, ByRef strDatabase As String, ByRef strReportID As String) As Long
        On Error GoTo Err_Handler
        Dim objConnection As Object = Nothing
        Dim objRecordset As Object = Nothing
        ' strWhere always begins with fixed text, so its length is never zero and the IIf below
        ' always adds the Where clause.
        Dim strWhere As String = " [ReportName] = " & Quotes(strReportID)
        GetADEnumErrorCountForestReport = 0

        If OpenConnection(objConnection, strDatabase) Then

            objRecordset = objConnection.Execute("Select count(*) as Field1 from (select Distinct[ReportName] from " & _
            strTableName & IIf(Len(strWhere) > 0, " Where " & strWhere, "") & ")")

            If Not objRecordset Is Nothing Then
                If objRecordset.State Then
                    If Not objRecordset.EOF Then
                        GetADEnumErrorCountForestReport = objRecordset("Field1").Value
                    End If
                    CloseRecordset(objRecordset, True)
                End If
            End If

            CloseConnection(objConnection)

        End If

ExitHandler:

        If Not objConnection Is Nothing Then
            CloseConnection(objConnection)
        End If
        If Not objConnection Is Nothing Then
            CloseRecordset(objRecordset, True)
        End If
        Exit Function

Err_Handler:
        GetADEnumErrorCountForestReport = 0
        Resume ExitHandler

    End Function

    ''' <summary>
    ''' Gives each toolbar item that has no Image of its own the image-list entry whose key equals
    ''' the item's Name. The image list therefore needs keys that match the item names. Items with
    ''' an empty Name are left unchanged.
    ''' </summary>
    Public Sub SetToolBarButtonsImage(ByRef objToolBar As System.Windows.Forms.ToolStrip, ByRef objImageList As System.Windows.Forms.ImageList)
        ' Resume Next means a failure on one item skips that step silently, and the loop carries
        ' on with the next item.
        On Error Resume Next

        Dim intCounter As Short

        objToolBar.ImageList = objImageList

        With objToolBar.Items
            For intCounter = 0 To .Count - 1
                If .Item(intCounter).Image Is Nothing Then
                    If .Item(intCounter).Name <> "" Then
                        .Item(intCounter).ImageKey = .Item(intCounter).Name
                    End If
                Else
                End If
            Next intCounter
        End With

    End Sub

    ''' <summary>
    ''' Tests a bind to the domain through the LDAP or GC moniker and returns True on success. Other
    ''' moniker types leave the function before the result is set, so they return False. The bound
    ''' objects are released in Finally, so only success or failure is reported.
    ''' </summary>
    Public Function ADsOpenObject(ByVal strDomainName As String, ByVal strHostName As String, _
    ByVal strUserName As String, ByVal strPassword As String, ByVal MonikerType As ReportConstants.MonikerType2, _
        ByVal blnShowMessage As Boolean, Optional ByVal blnReturnErrorInfo As Boolean = False, _
           Optional ByRef varErrorInfo As Object = Nothing) As Boolean

        Dim objADSOpenDSObject As Object
        Dim objRootDSE As Object
        Dim objBindedObject As Object
        Dim lngErrorNumber As Integer
        Dim strErrorDescription As String

        Dim strADsPath As String = ""

        Try

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            ' The default result is False until it is set to True below, so an unsupported moniker
            ' type exits reporting failure.
            If MonikerType <> ReportConstants.MonikerType2.MonikerTypeGC And _
               MonikerType <> ReportConstants.MonikerType2.MonikerTypeLDAP Then
                Exit Function
            End If

            ADsOpenObject = True
            If MonikerType = ReportConstants.MonikerType2.MonikerTypeLDAP Then
                strADsPath = "LDAP://" & strHostName & "/RootDSE"
            ElseIf MonikerType = ReportConstants.MonikerType2.MonikerTypeGC Then
                strADsPath = "GC://" & strHostName & "/RootDSE"
            End If

            ' With no user name, GetObject binds under the current Windows security context. With
            ' a user name, the LDAP: namespace object's OpenDSObject binds with the given
            ' credentials.
            If String.IsNullOrEmpty(strUserName) Then
                Dim bstrUserName As String = Environ("USERDOMAIN") & "\" & Environ("USERNAME")
                objRootDSE = GetObject(strADsPath)
                Dim strADsPathTemp As String = Replace(strADsPath, "RootDSE", "")
                strADsPath = strADsPathTemp & objRootDSE.Get("defaultNamingContext")
                objBindedObject = GetObject(strADsPath)
            Else
                objADSOpenDSObject = GetObject("LDAP:")
                Dim bstrUserName As String = strUserName
                objRootDSE = objADSOpenDSObject.OpenDSObject(strADsPath, strUserName, strPassword, 1)
                Dim strADsPathTemp As String = Replace(strADsPath, "RootDSE", "")
                strADsPath = strADsPathTemp & objRootDSE.Get("defaultNamingContext")
                objBindedObject = objADSOpenDSObject.OpenDSObject(strADsPath, strUserName, strPassword, 1)
            End If

        Catch ex As Exception
            ADsOpenObject = False
            lngErrorNumber = Err.Number
            strErrorDescription = ex.Message
            If blnReturnErrorInfo Then
                ' When the caller asks for it, varErrorInfo is replaced with a two-element array
                ' holding the error number at index 0 and the message at index 1.
                varErrorInfo = New Object(1) {}
                varErrorInfo(0) = lngErrorNumber
                varErrorInfo(1) = strErrorDescription
            End If
            If blnShowMessage Then MsgBox("The following error occurred connecting to " & strDomainName & " Domain:" & vbCrLf & _
            strErrorDescription, MsgBoxStyle.Exclamation, "EVRENO")
        Finally
            objADSOpenDSObject = Nothing
            objRootDSE = Nothing
            objBindedObject = Nothing

            ' Runs on both success and failure, so the wait cursor set above is always restored.
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        End Try

    End Function

    ''' <summary>
    ''' Binds strAdsPath and returns the object through objBindedObjectReference. On failure it logs
    ''' the error with the path and returns False, and the reference is not assigned in that case.
    ''' </summary>
    Public Function ADsOpenObjectEx(ByVal strAdsPath As String, ByVal strUserName As String, _
                                    ByVal strPassword As String, ByRef objBindedObjectReference As Object) As Boolean

        Dim objADSOpenDSObject As Object

        Try

            ADsOpenObjectEx = True

            If String.IsNullOrEmpty(strUserName) Then
                objBindedObjectReference = GetObject(strAdsPath)
            Else
                objADSOpenDSObject = GetObject("LDAP:")
                objBindedObjectReference = objADSOpenDSObject.OpenDSObject(strAdsPath, strUserName, strPassword, 1)
            End If

        Catch ex As Exception
            ADsOpenObjectEx = False
            StartupHelpers.WriteToLog(Err.Number, Err.Description, "mFunctions", "ADsOpenObjectEx", strAdsPath)
        Finally
            objADSOpenDSObject = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Tests the stored DC as the current user, with empty credentials and no message box. It
    ''' records the outcome as the connection status. It then marks the connect option as
    ''' current-user in every case, whatever credentials were stored before.
    ''' </summary>
    Public Function TestConnection(ByRef objConnectAsInfo As ReportPropertyStore) As Boolean
        Dim strName As String
        Dim strLogin As String
        Dim strUserName As String
        Dim strPassword As String
        Dim intMonikerType As Integer
        Dim blnShowMessage As Boolean
        Dim blnReturnErrorInfo As Boolean
        Dim objErrorInfo As Object

        With objConnectAsInfo
            strName = .GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDomainName)
            strLogin = .GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDCName)
            strUserName = String.Empty
            strPassword = String.Empty
            intMonikerType = 0
            blnShowMessage = False
            blnReturnErrorInfo = False
            objErrorInfo = Nothing

            TestConnection = ADsOpenObject(strName, strLogin, strUserName, strPassword, intMonikerType, blnShowMessage, blnReturnErrorInfo, objErrorInfo)
            .SetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyConnectionStatus, TestConnection)

            .SetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyConnectOption, ConnectionManager.ConnectionOption.ConMGRConnectionOptionCurrentUser)
        End With
    End Function

    ''' <summary>
    ''' Returns the DNS-style domain name of the stored DC, or an empty string if either bind fails
    ''' or any error occurs. Stored credentials are used only when the connect option is
    ''' specified-user and blnUseCurrentUserContext is False.
    ''' </summary>
    Public Function GetDNSNameEx(ByRef objConnectAsInfo As ReportPropertyStore, Optional ByVal blnUseCurrentUserContext As Boolean = False) As String
        On Error GoTo ErrHandler
        Dim strUserName As String = ""
        Dim strPassword As String = ""
        Dim strADsPath As String
        Dim strCurrentConnectedDC As String
        Dim objBindedObject As Object = Nothing
        Dim objRootDSE As Object = Nothing
        Dim strDomainName As String = ""
        With objConnectAsInfo
            strCurrentConnectedDC = .GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDCName)
            ' Jumping here leaves the user name and password empty, so ADsOpenObjectEx binds as
            ' the current user.
            If blnUseCurrentUserContext Then GoTo ConnectByCurrentUser
            If .GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyConnectOption) = ConnectionManager.ConnectionOption.ConMGRConnectionOptionSpecifiedUser Then
                strUserName = .GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyUserName)
                strPassword = .GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyPassword)
            End If
ConnectByCurrentUser:
            strADsPath = "LDAP://" & strCurrentConnectedDC & "/RootDSE"
            If Not ADsOpenObjectEx(strADsPath, strUserName, strPassword, objRootDSE) Then
                GoTo ExitSubRoutine
            End If

            strADsPath = Replace(strADsPath, "/RootDSE", String.Empty) & "/" & objRootDSE.Get("defaultNamingContext")
            If Not ADsOpenObjectEx(strADsPath, strUserName, strPassword, objBindedObject) Then
                GoTo ExitSubRoutine
            End If

            ' canonicalName is a constructed attribute, so it is loaded into the cache explicitly
            ' with GetInfoEx before Get reads it.
            objBindedObject.GetInfoEx(New Object() {"canonicalName"}, 0)
            strDomainName = objBindedObject.Get("canonicalName")
            ' A domain root's canonical name ends with "/", so dropping the last character turns
            ' "corp.example.com/" into "corp.example.com".
            strDomainName = Left(strDomainName, Len(strDomainName) - 1)
        End With
ExitSubRoutine:
        GetDNSNameEx = strDomainName
        objBindedObject = Nothing
        objRootDSE = Nothing
        Exit Function
ErrHandler:
        StartupHelpers.WriteToLog(Err.Number, Err.Description, "mFunctions", "GetDNSNameEx", strCurrentConnectedDC)
        strDomainName = String.Empty
        Resume ExitSubRoutine
    End Function

    ''' <summary>
    ''' Passes the stored DC name and credentials, together with the report database name, to the
    ''' ADInfo support object. That object fills varDNSNames through its by-reference argument. Any
    ''' error is shown in a message box instead of being raised to the caller.
    ''' </summary>
    Public Sub GetDNSName(ByVal strReportDatabaseName As String, ByRef objConnectAsInfo As ReportPropertyStore, _
    ByRef varDNSNames As Object)
        On Error GoTo ErrHandler

        Dim strUserName As String
        Dim strPassword As String
        Dim strDCName As String
        Dim objInfo As Object

        With objConnectAsInfo
            strUserName = .GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyUserName)
            strPassword = .GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyPassword)
            strDCName = .GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDCName)
            objInfo = CreateObject("EVRENO60Support.ADInfo")
            objInfo.ErrorLogFileName = EVRENOManager60.Support.Common.CurrentPath("EVRENOErrorLog.Log")

            objInfo.GetDNSName(strReportDatabaseName, strDCName, strUserName, strPassword, varDNSNames)
        End With

ExitHandler:
        objInfo = Nothing
        Exit Sub
ErrHandler:
        MsgBox(Err.Description, MsgBoxStyle.Exclamation, "EVRENO")
        Resume ExitHandler
    End Sub

    Public Function DoubleQuotes(Data) As String
        ' Wraps the value in double quotes and doubles any embedded quote, so ab"c becomes
        ' "ab""c".
        DoubleQuotes = Chr(34) & Replace(CStr(Data), Chr(34), Chr(34) & Chr(34)) & Chr(34)
    End Function

    ''' <summary>
    ''' Connects to a WMI namespace on strHostName and returns the service through
    ''' objBindedObjectReference. The result is False if any error remains after the connection
    ''' attempts.
    ''' </summary>
    Public Function WMIOpenObject(ByVal strHostName As String, _
    ByVal strWMINameSpace As String, ByVal strUserName As String, _
    ByVal strPassword As String, ByRef objBindedObjectReference As Object) As Boolean
        On Error Resume Next
        Dim objLocator As Object

        WMIOpenObject = True
        objLocator = CreateObject("WbemScripting.SWbemLocator")
        If Not objLocator Is Nothing Then
            Err.Clear()
            objBindedObjectReference = objLocator.ConnectServer(strHostName, _
            strWMINameSpace, strUserName, strPassword)
            ' On this specific error code, the connection is retried against the local machine
            ' with no host and no credentials.
            If Err.Number = -2147217308 Then
                Err.Clear()
                objBindedObjectReference = objLocator.ConnectServer(, strWMINameSpace, vbNullString, vbNullString)
            End If
            If Err.Number <> 0 Then
                WMIOpenObject = False
            End If
            If Not objBindedObjectReference Is Nothing Then
                ' Sets the impersonation level on whatever service object was obtained, including
                ' one from the local retry.
                objBindedObjectReference.Security_.ImpersonationLevel = 3
            End If
        End If
        WMIOpenObject = WMIOpenObject
    End Function

    ''' <summary>
    ''' Reads the OS caption and version, language code and service pack through local WMI. It
    ''' returns True once the query loop finishes and False if the WMI connection or the query
    ''' fails.
    ''' </summary>
    Public Function GetOperatingSystemProperties(ByRef strOSName As String, ByRef strOSServicePack As String, _
    ByRef strOSLanguage As String) As Boolean
        On Error GoTo Err_Handler
        Dim objItems As Object
        Dim objItem As Object
        Dim objWMIService As Object = Nothing

        If WMIOpenObject(vbNullString, "\root\cimv2", vbNullString, vbNullString, objWMIService) Then
            objItems = objWMIService.ExecQuery("Select * from Win32_OperatingSystem")
            ' Win32_OperatingSystem normally returns one instance. If there are several, the
            ' values from the last one win.
            For Each objItem In objItems
                strOSName = objItem.Caption & Space(1) & objItem.Version
                strOSLanguage = objItem.OSLanguage
                ' Builds a service pack text such as "1.0" from major version 1 and minor version
                ' 0.
                strOSServicePack = objItem.ServicePackMajorVersion & "." & _
                objItem.ServicePackMinorVersion
            Next objItem
            GetOperatingSystemProperties = True
        End If
ExitHandler:
        objWMIService = Nothing
        Exit Function
Err_Handler:
        GetOperatingSystemProperties = False
        Resume ExitHandler

    End Function

End Module
End Namespace
