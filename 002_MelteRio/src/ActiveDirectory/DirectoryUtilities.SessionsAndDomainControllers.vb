' Provides helpers for directory and management work. It reads a group policy name through a link
' binding, opens and closes host sessions through the EVRENO60Support.ADInfo COM component,
' connects to WMI, and enumerates domain controllers into a report database. It also reads
' file-time attributes and builds a list of reachable domain controllers from stored rows.
' GetValidDCListFromDBForDomain calls ValidateDomainController for each stored row, and
' GetDateTimeValueOfNonReplicateProperty resolves the domain name before calling
' GetAccurateLastLogonValue, which queries every found controller. Failures go to WriteToLog, and
' several functions also return error details as a two-element array of number and description.
' The module-level ErrorLogFlag is shared state that limits repeated logging when no controllers
' are found.
Imports System.Math
Imports System.Runtime.InteropServices.Marshal
Namespace ActiveDirectory
Partial Module AdHelper
    '-----------------------------------------------'
    Public Function GetGPOName(ByVal strADsGPLink As String, ByVal strDNGPLink As String, ByVal strAccountName As String, ByVal strPassword As String, ByRef strGPOName As String, Optional ByRef varErrorInfo As Object = Nothing) As Boolean
        ' Returns False only when the bind fails; a bound link whose distinguishedName differs
        ' from strDNGPLink still returns True, with strGPOName left empty.
        Dim blnResult As Boolean

        blnResult = True
        strGPOName = ""
        Err.Clear()
        Dim objBindedGPLinkToTest As Object = Nothing

        If ADsOpenObject(strADsGPLink, strAccountName, strPassword, objBindedGPLinkToTest, varErrorInfo) Then
            Err.Clear()
            Dim strGPLinkDistinguishedName As String
            ' GetInfoEx loads distinguishedName into the property cache before Get reads it, and
            ' the following Err.Clear drops any error from that load.
            objBindedGPLinkToTest.GetInfoEx(New Object() {"distinguishedName"}, 0)
            Err.Clear()
            strGPLinkDistinguishedName = Trim$(objBindedGPLinkToTest.Get("distinguishedName"))
            ' The match ignores case, and only the bound value is trimmed, so strDNGPLink must
            ' arrive without padding.
            If LCase$(strGPLinkDistinguishedName) = LCase$(strDNGPLink) Then
                strGPOName = objBindedGPLinkToTest.Get("displayName")
            End If
        Else
            blnResult = False
        End If

        objBindedGPLinkToTest = Nothing

        GetGPOName = blnResult
    End Function

    Public Function EstablishSession(ByVal strHostName As String, ByVal strUserName As String, ByVal strPassword As String) As Boolean
        Dim objADInfo As Object
        Dim intRetCode As Integer

        On Error GoTo ErrorHandler

        ' False is set first, so every early exit and the error handler leave the result False.
        EstablishSession = False

        ' An empty or whitespace-only host, user or password returns False before the COM object
        ' is created.
        If Len(Trim$(strHostName)) = 0 Then Exit Function
        If Len(Trim$(strUserName)) = 0 Then Exit Function
        If Len(Trim$(strPassword)) = 0 Then Exit Function

        objADInfo = CreateObject("EVRENO60Support.ADInfo")
        ' The component returns a Win32 error code, where 0 means the session was made; any other
        ' code is logged and yields False.
        intRetCode = objADInfo.EstablishSession(strHostName, strUserName, strPassword)
        If intRetCode <> 0 Then
            WriteToLog(intRetCode, "This WIN32 error code was returned when establishing session to " & strHostName & " .", "mGlob-DataCom", "EstablishSession")
        End If
        objADInfo = Nothing

        If intRetCode = 0 Then EstablishSession = True
        Exit Function

ErrorHandler:
        WriteToLog(Err.Number, Err.Description, "mGlob-DataCom", "EstablishSession")
        ' Setting the code here does not change the result, which is still the False assigned at
        ' the start.
        intRetCode = -1
    End Function

    ' The account name for a session or bind: a user name that already holds a backslash
    ' (DOMAIN\user) is used as it is; any other is put after the domain name.
    Public Function QualifiedUserName(ByVal strDomainName As String, ByVal strUserName As String) As String
        ' For example, ("CORP", "admin") gives "CORP\admin", while ("CORP", "OTHER\admin") is
        ' returned unchanged.
        If InStr(strUserName, "\") > 0 Then Return strUserName
        Return strDomainName & "\" & strUserName
    End Function

    Public Sub RemoveSession(ByVal strHostName As Object)
        Dim objADInfo As Object
        Dim intRetCode As Integer

        On Error GoTo ErrorHandler

        objADInfo = CreateObject("EVRENO60Support.ADInfo")
        ' Returns nothing to the caller; a nonzero Win32 code or a raised error is only logged.
        intRetCode = objADInfo.RemoveSession(strHostName)
        If intRetCode <> 0 Then
            WriteToLog(intRetCode, "This WIN32 error code was returned when removing session of " & strHostName & " .", "mFunctions", "RemoveSession")
        End If
        objADInfo = Nothing

        Exit Sub

ErrorHandler:
        WriteToLog(Err.Number, Err.Description, "mGlob-DataCom", "RemoveSession")
        intRetCode = -1
    End Sub

    Public Function WMIOpenObjectEx(ByVal strHostName As String, ByVal strWMINameSpace As String, ByVal strUserName As String, ByVal strPassword As String, ByRef objBindedObjectReference As Object, ByRef varErrorInfo As Object) As Boolean
        Dim objWMIObjectLocator As Object
        Dim blnResult As Boolean = True
        Dim intErrorCode As Integer
        Dim strErrorDescription As String

        ' Resume Next lets every COM failure fall through to the Err.Number checks below instead
        ' of raising.
        On Error Resume Next

        WMIOpenObjectEx = True

        objWMIObjectLocator = CreateObject("WbemScripting.SWbemLocator")
        If Not objWMIObjectLocator Is Nothing Then
            Err.Clear()
            objBindedObjectReference = objWMIObjectLocator.ConnectServer(strHostName, strWMINameSpace, strUserName, strPassword)
            ' When the first connect fails with this one error code, it retries with the host and
            ' credentials left out, which connects to the local machine under the current account.
            If Err.Number = -2147217308 Then
                Err.Clear()
                objBindedObjectReference = objWMIObjectLocator.ConnectServer(, strWMINameSpace, Nothing, Nothing)
            End If
            ' Any error left after the optional retry fills varErrorInfo with the number at index
            ' 0 and the description at index 1, and the function returns False.
            If Err.Number <> 0 Then
                intErrorCode = Err.Number
                strErrorDescription = Err.Description
                varErrorInfo = New Object(1) {}
                varErrorInfo(0) = intErrorCode
                varErrorInfo(1) = strErrorDescription
                blnResult = False
            End If
            If Not objBindedObjectReference Is Nothing Then
                ' Impersonation is set on the connection's security settings whenever an object
                ' came back, before the caller uses it.
                objBindedObjectReference.Security_.ImpersonationLevel = 3
            End If
        End If

        WMIOpenObjectEx = blnResult
    End Function


    Public Function GetAllDomainControllersInDomain(ByRef strDomainName As String, ByRef strReportDBName As String, Optional ByRef strReportID As String = "") As Boolean
        Dim objADInfo As Object
        Dim blnResult As Boolean

        On Error GoTo ErrorHandler

        objADInfo = CreateObject("EVRENO60Support.ADInfo")
        ' The log file path is given to the component before enumeration so its own errors are
        ' written there.
        objADInfo.ErrorLogFileName = CurrentPath("EVRENOErrorLog.Log")

        ' The report ID is passed only when ISEmpty says it holds a value; otherwise the
        ' two-argument call is used.
        If Not ISEmpty(strReportID) Then
            objADInfo.EnumAllDomainControllersInDomain(strDomainName, strReportDBName, strReportID)
        Else
            objADInfo.EnumAllDomainControllersInDomain(strDomainName, strReportDBName)
        End If
        '
        ' Here we don't need to check the return code
        ' which is stored in  objADInfo.LastEventCode
        ' because all information and error are logging into
        ' Report DB and Event Log if necessary
        '
        blnResult = True
' Both the normal path and the error handler pass through here, so the COM object is always
' released before returning.
ErrorExit:
        objADInfo = Nothing
        GetAllDomainControllersInDomain = blnResult
        Exit Function
ErrorHandler:
        WriteToLog(Err.Number, Err.Description, "mGlob-DataCom", "GetAllDomainControllersInDomain")
        blnResult = False
        Resume ErrorExit
    End Function

    Public Function DeleteTableRows(ByVal strTableName As String, ByVal strDBName As String, Optional ByVal strCondition As String = "") As Boolean
        Dim objConnection As Object
        On Error GoTo ErrorHandler

        objConnection = Nothing
        If OpenConnection(objConnection, strDBName) Then
            ' The Where clause is added only when strCondition is non-empty, so an empty condition
            ' deletes every row in the table.
            objConnection.Execute("Delete from " & strTableName & _
                IIf(Len(strCondition) > 0, " Where " & strCondition, ""), _
                , 128S)
            CloseConnection(objConnection)
            DeleteTableRows = True
        Else
            ' If the connection cannot be opened, the function returns its default False without
            ' logging.
            Exit Function
        End If

        Exit Function

ErrorHandler:
        WriteToLog(Err.Number, Err.Description, "mGlob-DataCom", "Zap")
        ' The connection is closed on the error path too, but only if it was created.
        If Not objConnection Is Nothing Then CloseConnection(objConnection)
        DeleteTableRows = False
        Exit Function
    End Function

    Public Function GetDateTimeValueOfProperty(ByRef objBindedObject As Object, ByVal strPropertyName As String, ByVal lngTimeZoneBias As Integer, ByVal lngDaylightBias As Integer, ByRef dtDateTimeValue As DateTime, _
                                               ByRef varErrorInfo As Object) As Boolean
        Dim blnResult As Boolean
        Dim dblDateTime As Double

        On Error Resume Next

        blnResult = False
        ' The output defaults to 1/1/1601, the FILETIME epoch, and keeps that value when the
        ' object is Nothing, the read fails or the stored value is zero.
        dtDateTimeValue = #1/1/1601#

        If objBindedObject Is Nothing Then
            GetDateTimeValueOfProperty = blnResult
            Exit Function
        End If
        Err.Clear()
        objBindedObject.GetInfoEx(New Object() {strPropertyName}, 0)
        Err.Clear()
        Dim objDateTime As Object = objBindedObject.Get(strPropertyName)

        If Err.Number = 0 Then
            blnResult = True
            ' The attribute comes back as a large-integer COM object whose value is split into two
            ' signed 32-bit halves.
            Dim lngHighPart As Integer = objDateTime.HighPart
            Dim lngLowPart As Integer = objDateTime.LowPart
            ' A negative LowPart stands for LowPart + 2^32 unsigned, so HighPart gains 1 to make
            ' up for it. For example, High=0 and Low=-1 give 1*4294967296 - 1 = 4294967295.
            If lngLowPart < 0 Then lngHighPart = lngHighPart + 1
            dblDateTime = Abs(lngHighPart * CDbl(4294967296.0#) + lngLowPart)

            If Not dblDateTime = 0.0# Then
                ' FromFileTime turns the 100-nanosecond tick count into local time. A zero value
                ' skips this line but still returns True.
                dtDateTimeValue = DateTime.FromFileTime(CLng(dblDateTime))
            End If
        Else
            ' On a failed Get, the error number and description go back in the two-element array
            ' and the result stays False.
            varErrorInfo = New Object(1) {}
            varErrorInfo(0) = Err.Number
            varErrorInfo(1) = Err.Description
        End If
        '
        ' Just to make sure that error state is cleared
        '
        Err.Clear()
        GetDateTimeValueOfProperty = blnResult
    End Function

    Public Function GetDateTimeValueOfNonReplicateProperty(ByVal strHostName As String, ByVal strUserName As String, ByVal strPassword As String, ByVal NonReplicatAttributeName As String, ByVal DirectoryFilterString As String, ByRef dtDateTimeValue As Date) As Boolean
        On Error Resume Next
        ' Returns True whenever the domain DNS name resolves, even if no controller supplies a
        ' value. If the name does not resolve, the function returns False and dtDateTimeValue is
        ' unchanged.
        Dim DstromainDNSNAme As String = GetDomainDNSName(strHostName, strUserName, strPassword)
        If Not String.IsNullOrEmpty(DstromainDNSNAme) Then
            GetAccurateLastLogonValue(NonReplicatAttributeName, DirectoryFilterString, strUserName, strPassword, DstromainDNSNAme, dtDateTimeValue)
            GetDateTimeValueOfNonReplicateProperty = True
        End If
    End Function

    Public Sub GetAccurateLastLogonValue(ByVal NonReplicatAttributeName As String, ByVal DirectoryFilterString As String, ByVal strUserName As String, ByVal strPassword As String, ByVal DstromainDNSNAme As String, ByRef dtDateTimeValue As Date)
        On Error Resume Next
        Dim context As DirectoryServices.ActiveDirectory.DirectoryContext
        ' An empty user name builds the context with the current account; otherwise the given
        ' credentials are used.
        If String.IsNullOrEmpty(strUserName) Then
            context = New DirectoryServices.ActiveDirectory.DirectoryContext(DirectoryServices.ActiveDirectory.DirectoryContextType.Domain, DstromainDNSNAme)
        Else
            context = New DirectoryServices.ActiveDirectory.DirectoryContext(DirectoryServices.ActiveDirectory.DirectoryContextType.Domain, DstromainDNSNAme, strUserName, strPassword)
        End If
        Dim MaxLastLogonDate As Date = Date.MinValue
        Dim MaxLastLogonServer As String = ""

        If Not context Is Nothing Then
            Dim dcs As DirectoryServices.ActiveDirectory.DomainControllerCollection
            dcs = DirectoryServices.ActiveDirectory.DomainController.FindAll(context)
            ' When no controllers are found, this is logged only while ErrorLogFlag is unset, and
            ' the flag is then set so later calls stay quiet.
            If dcs.Count <= 0 Then
                If Not ErrorLogFlag Then
                    WriteToLog(Err.Number, "Unable to resolve DNS name: '" & DstromainDNSNAme & "'", "mGlob-DataCom", "GetAccurateLastLogonValue")
                End If
                ErrorLogFlag = True
            End If
            ' Each controller is queried on its own and the latest value wins. For example, 10:00
            ' on DC1, 12:00 on DC2 and 0 on DC3 yield 12:00.
            For Each dc As DirectoryServices.ActiveDirectory.DomainController In dcs
                ' Using disposes each DomainController object once its query is done.
                Using dc
                    Using searcher As DirectoryServices.DirectorySearcher = dc.GetDirectorySearcher()
                        searcher.Filter = String.Format(DirectoryFilterString)
                        searcher.PropertiesToLoad.Add(NonReplicatAttributeName)
                        ' Only the first match on each controller is read, so the filter should
                        ' pick out a single object.
                        searcher.SizeLimit = 1
                        Dim resultTmp As DirectoryServices.SearchResult = searcher.FindOne()
                        If resultTmp IsNot Nothing Then
                            Dim dateTimeTemp As DateTime = DateTime.MinValue
                            ' A missing or zero attribute leaves dateTimeTemp at MinValue, which
                            ' can never beat the running maximum.
                            If resultTmp.Properties.Contains(NonReplicatAttributeName) AndAlso _
                                resultTmp.Properties(NonReplicatAttributeName)(0) <> 0 Then
                                dateTimeTemp = DateTime.FromFileTime(Convert.ToInt64(resultTmp.Properties(NonReplicatAttributeName)(0)))
                            End If
                            If dateTimeTemp > MaxLastLogonDate Then
                                MaxLastLogonDate = dateTimeTemp
                            End If
                        End If
                    End Using
                End Using
            Next
            dcs = Nothing
            context = Nothing
        Else
            WriteToLog(Err.Number, "Unable to DNS name: '" & DstromainDNSNAme & "'", "mGlob-DataCom", "GetAccurateLastLogonValue")
        End If
        ' The output is written only when at least one controller gave a non-zero value; otherwise
        ' the caller's value stays as it was.
        If MaxLastLogonDate <> DateTime.MinValue Then
            dtDateTimeValue = MaxLastLogonDate
        End If
    End Sub
    Public Function GetValidDCListFromDBForDomain(ByVal strReportDBName As String, _
                                                  ByVal strDomainName As String, _
                                                  ByVal strUserName As String, _
                                                  ByVal strPassword As String, _
                                                  ByRef strDCList() As String, _
                                                  ByRef varErrorInfo As Object) As Short
        Dim strFetchedDCList As String
        Dim objConnection As Object = Nothing
        Dim objRecordSet As Object = Nothing
        Dim intValidDCsFound As Short
        Dim strCurrentDCName As String
        Dim varErr As Object

        On Error GoTo ErrorHandler

        intValidDCsFound = 0

        If OpenConnection(objConnection, strReportDBName) Then
            ' Reads the stored controller rows for this domain forward-only and read-only, with
            ' the name passed through Quotes.
            If OpenRecordSet(objRecordSet, "Select * from tblDCList where [Domain Name] = " & Quotes(strDomainName), objConnection, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockReadOnly, DirectoryConstants.CursorLocation.adUseClient) Then
                While Not objRecordSet.EOF
                    strCurrentDCName = objRecordSet("DC Name").Value
                    ' Each reachable name is appended with a trailing "|" and counted, and the
                    ' count is the function's return value.
                    If ValidateDomainController(strCurrentDCName, strUserName, strPassword, varErrorInfo) Then
                        strFetchedDCList = strFetchedDCList & strCurrentDCName & "|"
                        intValidDCsFound = intValidDCsFound + 1
                    End If
                    ' Error info is reset after every row, so one unreachable controller's details
                    ' do not carry over to the next row.
                    If Not IsNothing(varErrorInfo) Then
                        varErrorInfo = Nothing
                    End If

                    ' DoEvents runs only when input is waiting, which keeps the interface
                    ' responsive during a long validation loop.
                    If DirectoryConstants.GetInputState() <> 0 Then
                        System.Windows.Forms.Application.DoEvents()
                    End If
                    objRecordSet.MoveNext()
                End While
                CloseRecordset(objRecordSet, True)
            End If
            CloseConnection(objConnection)
        End If
ErrorExit:
        ' The trailing separator is dropped before the split. For example, "DC1|DC2|" becomes
        ' {"DC1","DC2"}, and if none are valid, strDCList is left untouched.
        If Not ISEmpty(strFetchedDCList) Then
            strFetchedDCList = Left$(strFetchedDCList, Len(strFetchedDCList) - 1)
            strDCList = Split(strFetchedDCList, "|", , vbBinaryCompare)
        End If

        varErr = Nothing
        GetValidDCListFromDBForDomain = intValidDCsFound
        ' Error info is cleared on both the normal and error paths, so callers get Nothing here
        ' and should use the returned count.
        If Not IsNothing(varErrorInfo) Then
            varErrorInfo = Nothing
        End If

        Exit Function

ErrorHandler:
        WriteToLog(Err.Number, Err.Description, "mGlob-DataCom", "GetValidDCListFromDBForDomain")
        If Not objRecordSet Is Nothing Then CloseRecordset(objRecordSet, True)
        If Not objConnection Is Nothing Then CloseConnection(objConnection)
        ' After an error the count and list built so far are still returned through ErrorExit.
        Resume ErrorExit

    End Function

    Public Function ValidateDomainController(ByRef strDCName As String, ByRef strUserName As String, ByRef strPassword As String, _
                                             ByRef varErrorInfo As Object) As Boolean
        Dim objBindedDCObject As Object = Nothing
        Dim blnResult As Boolean

        On Error GoTo ErrorHandler

        ' A successful bind to the controller's RootDSE with these credentials counts as
        ' reachable, and the bound object is released right away.
        Dim strBindToPath As String = "LDAP://" & strDCName & "/RootDSE"
        If ADsOpenObject(strBindToPath, strUserName, strPassword, objBindedDCObject, varErrorInfo) Then
            '
            ' DC can be contacted
            '
            blnResult = True
        Else
            '
            ' DC can't be contacted
            '
            blnResult = False
        End If
ErrorExit:
        objBindedDCObject = Nothing
        ValidateDomainController = blnResult
        Exit Function

ErrorHandler:
        ' A raised error is logged and returns False, because blnResult keeps its default value.
        WriteToLog(Err.Number, Err.Description, "mGlob-DataCom", "ValidateDomainController")
        Resume ErrorExit
    End Function

End Module
End Namespace
