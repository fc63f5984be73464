Option Explicit On
Option Strict Off

Imports System.Runtime.Serialization.Formatters.Soap
Imports System.IO
Imports Microsoft.VisualBasic.Compatibility

Namespace ActiveDirectory
Partial Module AdHelper

    ''' <summary>
    ''' Builds a GPMC search-criteria object from parallel arrays of property, operator and value
    ''' codes. Each program-side enum value is translated into the numeric constant GPMC expects.
    ''' Returns True on success. Any runtime error jumps to the handler, which fills varErrorInfo,
    ''' logs the error and returns False. When both arrays are omitted, the call still returns an
    ''' empty criteria object.
    ''' </summary>
    Function PrepareSearchCriteria(ByVal strReportID As String, _
                               ByRef objGPMSearchCriteria As GPMGMTLib.GPMSearchCriteria, _
                               ByRef varErrorInfo As Object, _
                               Optional ByRef varSearchProperty As Object = Nothing, _
                               Optional ByRef varSearchOperation As Object = Nothing, _
                               Optional ByRef varSearchValue As Object = Nothing) As Boolean

        ' Every failure below, including creating the GPM object, lands in
        ' PrepareSearchCriteriaError instead of being raised to the caller.
        On Error GoTo PrepareSearchCriteriaError

        'This function returns the error number and the error description
        'in the array parameter: varErrorInfo.
        '   0=Number, 1=Description.

        Dim vTemp As Object
        Dim i As Integer
        Dim lngSearchProperty As Integer
        Dim lngSearchOperation As Integer
        Dim varObjectSearchValue As Object
        Dim objGPMConstants As Object

        Dim intErrorNumber As Integer
        Dim strErrorDescription As String

        ' Creating the GPM object needs GPMC on this machine. When its class is not registered,
        ' the call fails with error 429, which GetErrorMessage turns into the "GPMC required"
        ' text.
        objGPMConstants = CreateObject("GPMgmt.GPM")

        ' vTemp holds the GPMC constants object. The Select Case blocks below read the numeric
        ' property and operator values from it instead of hard-coding them.
        vTemp = objGPMConstants.GetConstants

        objGPMSearchCriteria = objGPMConstants.CreateSearchCriteria

        ' Both arrays are walked by the same index up to the upper bound of varSearchProperty. So
        ' varSearchOperation, and varSearchValue when given, must have at least as many elements.
        ' Omitting either of the first two skips the loop entirely.
        If Not IsNothing(varSearchProperty) And Not IsNothing(varSearchOperation) Then
            For i = 0 To UBound(varSearchProperty)
                ' Reset to -1 on each pass, so a code that matches no Case below is passed to Add
                ' as -1.
                lngSearchProperty = -1
                lngSearchOperation = -1
                'Determine a specified search property.
                Select Case varSearchProperty(i)
                    Case DirectoryConstants.SearchProperty.GPMSearchPropGPOID
                        lngSearchProperty = vTemp.SearchPropertyGPOID
                    Case DirectoryConstants.SearchProperty.GPMSearchPropGPODisplayName
                        lngSearchProperty = vTemp.SearchPropertyGPODisplayName
                    Case DirectoryConstants.SearchProperty.GPMSearchPropGPOWMIFilter
                        lngSearchProperty = vTemp.SearchPropertyGPOWMIFilter
                    Case DirectoryConstants.SearchProperty.GPMSearchPropSOMLinks
                        lngSearchProperty = vTemp.SearchPropertySOMLinks
                End Select
                'Determine a specified search operation.
                Select Case varSearchOperation(i)
                    Case DirectoryConstants.SearchOperator.GPMSearchOperatorEquals
                        lngSearchOperation = vTemp.SearchOpEquals
                    Case DirectoryConstants.SearchOperator.GPMSearchOperatorNotEquals
                        lngSearchOperation = vTemp.SearchOpNotEquals
                    Case DirectoryConstants.SearchOperator.GPMSearchOperatorContains
                        lngSearchOperation = vTemp.SearchOpContains
                    Case DirectoryConstants.SearchOperator.GPMSearchOperatorNotContains
                        lngSearchOperation = vTemp.SearchOpNotContains
                End Select
                'Only the search value is optional.
                If Not IsNothing(varSearchValue) Then
                    If VarType(varSearchValue(i)) = VariantType.Object Then
                        varObjectSearchValue = varSearchValue(i)
                    Else
                        varObjectSearchValue = varSearchValue(i)
                    End If
                End If
                ' Each pass adds exactly one condition to the criteria, in array order.
                objGPMSearchCriteria.Add(lngSearchProperty, lngSearchOperation, varObjectSearchValue)
            Next
        End If

        PrepareSearchCriteria = True

Exit_Function:
        Exit Function

PrepareSearchCriteriaError:

        ' Err.Number is copied here because GetSystemErrorMessage, reached through
        ' GetErrorMessage, runs its own On Error statement, which resets the Err object.
        intErrorNumber = Err.Number

        ' The report ID is passed as the display name, so a 429 message begins with the report ID.
        strErrorDescription = GetErrorMessage(intErrorNumber, strReportID)

        ReDim varErrorInfo(1)

        varErrorInfo(0) = intErrorNumber
        varErrorInfo(1) = strErrorDescription

        WriteToLog(intErrorNumber, strErrorDescription, "mGlob-DataCom", "PrepareSearchCriteria")

        PrepareSearchCriteria = False

        ' Resume Exit_Function clears the error state and leaves through the normal exit, with the
        ' False result already set.
        Resume Exit_Function

    End Function

    ''' <summary>
    ''' Maps a VB error number to user-facing text. 429 gets a GPMC installation message built
    ''' around strModuleDisplayName, and 70 gets a fixed text. Any other number is looked up in the
    ''' Windows message table by GetSystemErrorMessage, which falls back to a hex "unknown error"
    ''' text when no system text is found.
    ''' </summary>
    Function GetErrorMessage(ByVal lngErrorNumber As Integer, ByVal strModuleDisplayName As String) As String

        Dim strErrorMessage As String = String.Empty
        Dim strExtendedErrorMessage As String

        Select Case lngErrorNumber

            Case 429

                'GPMC is required only for the following GPMC reports: Settings, RSOP Computer, RSOP User and RSOP Planning modes.
                'GPMC is not required for the following GPMC reports: Security, Auditing and Deleted Objects.
                strExtendedErrorMessage = strModuleDisplayName & " reports require GPMC to be installed on the local computer where EVRENO is running." & _
                                Space(1) & "However, for generating Security, Auditing and Deleted Objects reports GPMC is not required."

                ' Example: with strModuleDisplayName "Settings", the text begins "Settings reports
                ' require GPMC to be installed...".
                strErrorMessage = strExtendedErrorMessage

            Case 70

                strErrorMessage = "Permission denied."

            Case Else

                ' GetSystemErrorMessage fills strErrorMessage through its ByRef parameter. Its
                ' Boolean result is ignored here.
                Call GetSystemErrorMessage(lngErrorNumber, strErrorMessage)

        End Select

        GetErrorMessage = strErrorMessage

    End Function

    ''' <summary>
    ''' Reads the canonicalName of the object named by a distinguished name, binding over LDAP to
    ''' strHostName with the given credentials. Returns False when the DN is blank or the bind
    ''' fails. Once the bind succeeds it returns True, and strObjectFqdn falls back to the original
    ''' DN if canonicalName cannot be read.
    ''' </summary>
    Function GetCanonicalName(ByVal strobjectDistinguishedName As String, _
                          ByVal strHostName As String, _
                          ByVal strUserName As String, _
                          ByVal strPassword As String, _
                          ByRef strObjectFqdn As String, _
                          ByRef varErrorInfo As Object) As Boolean

        Dim objObject As Object

        ' With Resume Next, a failing statement is skipped and execution continues. Failures are
        ' detected by testing Err.Number after the read.
        On Error Resume Next

        strObjectFqdn = String.Empty

        ' ISEmpty treats Nothing, "" and all-space strings as empty. Such a DN returns False, with
        ' strObjectFqdn left as String.Empty.
        If Not ISEmpty(strobjectDistinguishedName) Then

            If ADsOpenObject("LDAP://" & strHostName & "/" & GetValidDNSegment(strobjectDistinguishedName), _
                    strUserName, strPassword, objObject, varErrorInfo) Then
                'Clear any error set by the ADsOpenObject.
                Call objObject.GetInfoEx(New Object() {"canonicalName"}, 0)
                ' Clearing here makes the test below reflect only the Get call, not the GetInfoEx
                ' cache load or anything earlier.
                Err.Clear()
                strObjectFqdn = String.Empty
                'Get the Fqdn (in canonical name format).
                strObjectFqdn = objObject.Get("canonicalName")
                ' Example: if canonicalName cannot be read for
                ' "CN=mary,CN=Users,DC=domain11,DC=contoso,DC=com", that DN itself is returned as
                ' the FQDN.
                If Err.Number <> 0 Then
                    strObjectFqdn = strobjectDistinguishedName
                End If
                GetCanonicalName = True
            End If

        End If

Exit_Function:
        Exit Function

ErrorHandler:

        WriteToLog(Err.Number, Err.Description, "mGlob-DataCom", "GetCanonicalName")

        GetCanonicalName = False

        Resume Exit_Function

    End Function

    ''' <summary>
    ''' Finds the forest root's DNS name by binding to the host's RootDSE, reading
    ''' RootDomainNamingContext and converting that DN with GetDomainDNSNameFromDN. Returns False,
    ''' with strForestDnsName empty, when the host is blank or the bind fails. A runtime error is
    ''' logged and also returned through varErrorInfo.
    ''' </summary>
    Function GetForestDnsName(ByVal strHostName As String, _
                          ByVal strUserName As String, _
                          ByVal strPassword As String, _
                          ByRef strForestDnsName As String, _
                          ByRef varErrorInfo As Object) As Boolean

        Dim objRootDSE As Object

        On Error GoTo ErrorHandler

        objRootDSE = Nothing

        Dim strDomainDN As String

        Dim lngErrorNumber As Integer

        Dim strErrorDescription As String

        'Returns the root domain DNS name.

        strForestDnsName = String.Empty

        ' A blank host skips the bind and returns the default False.
        If Not ISEmpty(strHostName) Then

            If ADsOpenObject("LDAP://" & strHostName & "/RootDSE", _
                  strUserName, _
                  strPassword, _
                  objRootDSE, _
                  varErrorInfo) Then
                'Get the Domain (which is also the root domain) DNS name.
                strDomainDN = objRootDSE.Get("RootDomainNamingContext")
                'Get the domain DNS name (which is also the root domain DNS name), e.g. domain11.contoso.com.
                GetForestDnsName = GetDomainDNSNameFromDN(strDomainDN, strForestDnsName)
            End If

        End If

Exit_Function:

        ' Released on both the normal and the error path, since the handler resumes here.
        objRootDSE = Nothing

        Exit Function

ErrorHandler:

        lngErrorNumber = Err.Number

        strErrorDescription = Err.Description

        WriteToLog(lngErrorNumber, strErrorDescription, "mGlob-DataCom", "GetForestDnsName")

        ReDim varErrorInfo(1)

        varErrorInfo(0) = lngErrorNumber

        varErrorInfo(1) = strErrorDescription

        GetForestDnsName = False

        Resume Exit_Function

    End Function

    Function GetDomainDNSNameFromDN(ByVal strDomainDistinguishedName As String, _
                                ByRef strDomainDNSName As String) As Boolean
        'EXAMPLE OF CnameF:
        'DN: CN=mary,CN=Users,DC=domain11,DC=contoso,DC=com
        'Domain DN name: DC=domain11,DC=contoso,DC=com
        'Result will be the DNS name: domain11.contoso.com

        'NOTES: This function converts a DN name to a DNS name.

        On Error GoTo ErrorHandler

        strDomainDNSName = String.Empty

        Dim n As Integer

        ' Everything before the first "DC=" is dropped, so the object's own CN= and OU= parts
        ' never reach the result. A DN with no "DC=" returns False and an empty name.
        n = InStr(strDomainDistinguishedName, "DC=")

        Dim strDnsName As String

        If n <> 0 Then

            strDnsName = Mid(strDomainDistinguishedName, n)

            ' Example: "OU=Sales,DC=a,DC=b" has "DC=" at position 10, giving "DC=a,DC=b". This
            ' line turns that into "a,b", and the next line into "a.b".
            strDnsName = Replace(strDnsName, "DC=", "")

            strDnsName = Replace(strDnsName, ",", ".")

            strDomainDNSName = strDnsName

            GetDomainDNSNameFromDN = True

        End If

Exit_Function:
        Exit Function

ErrorHandler:

        GetDomainDNSNameFromDN = False

        Resume Exit_Function

    End Function

    ''' <summary>
    ''' Asks Windows for the system text of lngErrorNumber via FormatMessage with flag &amp;H1000
    ''' (FORMAT_MESSAGE_FROM_SYSTEM), writing into a fixed 512-character buffer. Returns True only
    ''' when characters were written and no DLL error was reported. Otherwise strSystemErrorMsg ends
    ''' up as an "unknown error" text carrying the number in hex.
    ''' </summary>
    Function GetSystemErrorMessage(ByVal lngErrorNumber As Integer, ByRef strSystemErrorMsg As String) As Boolean

        'lngErrorNumber		- specifies the ErrNum property of the Err object 
        '																	containing the error for which to obtain a meaningful 
        '																	error message.
        'strSystemErrorMsg	- specifies the error message description.

        On Error GoTo ErrorHandler

        Dim strMessageBuffer As New VB6.FixedLengthString(512)
        Dim strErrorMessage As String
        Dim n As Integer
        Dim lngLen As Integer
        Dim lngErrNumber As Integer

        strSystemErrorMsg = String.Empty
        GetSystemErrorMessage = False

        lngLen = DirectoryConstants.FormatMessage(&H1000, 0&, lngErrorNumber, _
                0, strMessageBuffer.Value, 512, 0)

        ' LastDllError is read straight after the call, before any other API call can overwrite
        ' it.
        lngErrNumber = Err.LastDllError

        ' A zero length means FormatMessage produced no text for the number. The message then
        ' stays empty, and the fallback at the exit label fills it.
        If lngLen <> 0 Then
            If lngErrNumber = 0 Then
                n = InStr(strMessageBuffer.Value, Chr(0))
                If n Then strSystemErrorMsg = Left$(strMessageBuffer.Value, _
                    n - 1)
                ' Only the first lngLen characters are kept, the count FormatMessage reported
                ' writing. The rest of the 512-character buffer is discarded.
                strSystemErrorMsg = Left(strMessageBuffer.Value, lngLen)
                GetSystemErrorMessage = True
            Else
                Call WriteToLog(lngErrNumber, "FormatMessage: Last error", _
                                "mGlob-DataCom", "GetSystemErrorMessage")
            End If
        End If

Exit_Function:
        ' Both the normal and the error path pass through here. Example: an unresolved number 255
        ' yields "An unknown error occurred: 0xFF".
        If ISEmpty(strSystemErrorMsg) Then strSystemErrorMsg = _
            "An unknown error occurred: 0x" & Hex$(lngErrorNumber)
        Exit Function
ErrorHandler:
        Call WriteToLog(Err.Number, Err.Description, "mGlob-DataCom", _
                        "GetSystemErrorMessage")
        strSystemErrorMsg = String.Empty
        GetSystemErrorMessage = False
        Resume Exit_Function
    End Function

    ''' <summary>
    ''' Reports whether tblError in the given database already holds a row for this host and report
    ''' with one of the listed error numbers. These include the 429 and 70 that GetErrorMessage
    ''' handles. If any of the three arguments is blank, no query runs and False is returned.
    ''' </summary>
    Function HasCriticalErrorOccurred(ByRef strDatabasePathName As String, _
                               ByRef strHostName As String, _
                               ByRef strReportID As String) As Boolean

        Dim blnHasCriticalErrorOccurred As Boolean = False

        If Not ISEmpty(strDatabasePathName) And Not ISEmpty(strHostName) And Not ISEmpty(strReportID) Then

            ' Host and report ID go through Quotes before being placed in the SQL text. The result
            ' is whatever HasData reports for this query.
            Dim strSQL As String = "SELECT [ReportName] FROM [tblError] WHERE [Src] = " & _
                                Quotes(strHostName) & " AND [ReportName] = " & _
                                Quotes(strReportID) & " AND ( [ErrorNumber] = -2147016646 OR " & _
                                "[ErrorNumber] = -2147016689 OR " & _
                                "[ErrorNumber] = -2147016672 OR " & _
                                "[ErrorNumber] = 429 OR " & _
                                 "[ErrorNumber] = 70)"

            blnHasCriticalErrorOccurred = HasData(strSQL, strDatabasePathName)

        End If

        HasCriticalErrorOccurred = blnHasCriticalErrorOccurred

    End Function

    ''' <summary>
    ''' Returns True with "Access denied" in strErrorMsg only for -2147463155. For 0 and any other
    ''' number it returns False and leaves strErrorMsg unchanged, telling the caller to treat the
    ''' number as an ordinary VB error.
    ''' </summary>
    Function GetUserDefinedMessageForErrorNumber(ByVal iErrorNumber As Integer, _
                                             ByRef strErrorMsg As String) As Boolean

        Dim sbError As New System.Text.StringBuilder

        Try

            ' Zero means no error, so the function leaves at once with the default False.
            If iErrorNumber = 0 Then
                Exit Function
            Else

                Select Case iErrorNumber

                    'E_ACCESSDENIED (GPMC specific error -> GPMDomain.SOM, GPMDomain.BackupGPO: Access denied)
                    Case -2147463155

                        sbError.Append("Access denied")
                        strErrorMsg = sbError.ToString
                        GetUserDefinedMessageForErrorNumber = True

                        Exit Function

                    Case Else
                        'Consider it as VB error.
                        GetUserDefinedMessageForErrorNumber = False
                        Exit Function

                End Select

            End If

        Catch ex As Exception

            Call WriteToLog(Err.Number, ex.Message, "mGlob-DataCom", "GetMessageForErrorNumber")

            GetUserDefinedMessageForErrorNumber = False

        Finally

            ' Also runs on every Exit Function inside the Try, since Finally executes however the
            ' block is left.
            sbError = Nothing

        End Try

    End Function

    ''' <summary>
    ''' Appends one row to tblReportInfo in the header database, recording the domain, host, report
    ''' ID and the path of the permissions report database. Returns False when the connection or
    ''' recordset cannot be opened or any step raises. The recordset and connection are closed at
    ''' the exit label on both the normal and the error path.
    ''' </summary>
    Function SavePermissionsReportHeaderInfo(ByVal strReportHeaderDatabaseName As String, _
                                          ByVal strDomainName As String, _
                                          ByVal strHostName As String, _
                                          ByVal strReportID As String, _
                                          ByVal strPermissionRptDBName As String) As Boolean

        Dim objConnection As Object = Nothing
        Dim objRecordset As Object = Nothing

        On Error GoTo ErrorHandler

        ' The WHERE 1=2 query below matches no rows, so the recordset opens empty and serves only
        ' as a target for AddNew.
        If OpenConnection(objConnection, strReportHeaderDatabaseName) Then

            'Opens the header Jet DB.
            If OpenRecordSet(objRecordset, _
                        "SELECT * FROM [tblReportInfo] WHERE 1=2", _
                        objConnection, _
                        DirectoryConstants.CursorType.adOpenForwardOnly, _
                        DirectoryConstants.LockType.adLockOptimistic, _
                        DirectoryConstants.CursorLocation.adUseServer) Then

                'Save the information.
                objRecordset.AddNew()

                objRecordset("Domain Name") = strDomainName
                objRecordset("Host Name") = strHostName
                objRecordset("Report Name") = strReportID
                objRecordset("Report Database Path Name") = strPermissionRptDBName

                ' AddNew only stages the row and Update writes it. An error here sends control to
                ' the handler, with the result False.
                objRecordset.Update()

                SavePermissionsReportHeaderInfo = True

            End If

        End If

Exit_Function:

        ' Both the success path and the handler reach this label, so cleanup runs whichever path
        ' is taken.
        CloseRecordset(objRecordset, True)
        CloseConnection(objConnection)

        Exit Function

ErrorHandler:

        WriteToLog(Err.Number, Err.Description, "mGlob-DataCom", "SavePermissionsReportHeaderInfo")

        SavePermissionsReportHeaderInfo = False

        Resume Exit_Function

    End Function
    ''' <summary>
    ''' Turns a binary SID into "DOMAIN\name" and a readable account type through LookupAccountSid.
    ''' Returns True on success. On a failed lookup or a raised error it returns False and leaves
    ''' both output arguments unchanged.
    ''' </summary>
    Function ConvertSIDToAccountName(ByRef bSID() As Byte, _
                          ByRef strAccountName As Object, _
                          ByRef strAccountType As Object) As Boolean

        Dim strSIDName As String = "" ' Mono cannot pass Nothing through a ByVal String of a Declare
        Dim strDomainName As String = ""
        Dim lngResult As Integer
        Dim sngSIDType As Short

        On Error GoTo ErrorHandler

        ConvertSIDToAccountName = False

        ' The result of this first call, made with empty buffers and zero lengths, is discarded.
        ' The lookup that counts is the second call with 255-character buffers below.
        lngResult = DirectoryConstants.LookupAccountSid("", bSID, strSIDName, Len(strSIDName), strDomainName, Len(strDomainName), sngSIDType)

        strSIDName = Space(255)

        strDomainName = Space(255)

        lngResult = DirectoryConstants.LookupAccountSid("", bSID, strSIDName, Len(strSIDName), strDomainName, Len(strDomainName), sngSIDType)

        If lngResult Then

            ' The API writes a null-terminated name into the space-filled buffer, so the text is
            ' cut at the first Chr(0).
            strDomainName = Left(strDomainName, InStr(strDomainName, Chr(0)) - 1)

            strSIDName = Left(strSIDName, InStr(strSIDName, Chr(0)) - 1)

            strAccountName = strDomainName & "\" & strSIDName

            ' The type text comes from GetAccountTypeFromSIDType; for example, SID type 2 gives
            ' "Group".
            strAccountType = GetAccountTypeFromSIDType(sngSIDType)

            ConvertSIDToAccountName = True

        Else

            ConvertSIDToAccountName = False

        End If

Exit_Function:

        Exit Function

ErrorHandler:

        WriteToLog(Err.Number, Err.Description, "mGlob-DataCom", "ConvertSIDToAccountName")

        ConvertSIDToAccountName = False

    End Function
    ''' <summary>
    ''' Same lookup as ConvertSIDToAccountName, but with buffers sized from the API's own report.
    ''' The first call, with zero lengths, is used to obtain the required sizes in cbuName and
    ''' cbDomainName, and the second fills buffers of that size. Returns True only when the second
    ''' call succeeds; any exception gives False.
    ''' </summary>
    Function MyLookupAccountSid(ByRef i_Sid() As Byte, _
                            ByRef UserName As String, _
                            ByRef Domain As String) As Boolean

        '****************************************************************
        'Purpose:           Returns the API LookupAccountSid
        '                   Looks up account and returns the account
        '                   name and domain for a specified user SID

        Dim Ret1 As Boolean = False
        Dim cbuName As Integer
        Dim cbDomainName As Integer
        Dim ePeUse As Long
        Dim lRet As Long

        Try

            cbuName = 0
            cbDomainName = 0

            'Get the size of the buffers returned.

            lRet = DirectoryConstants.LookupAccountSid("", i_Sid, UserName, cbuName, Domain, cbDomainName, ePeUse)

            ' One character more than the reported size is allocated. Example: a reported size of
            ' 5 gives a 6-space buffer.
            UserName = StrDup(cbuName + 1, " ")

            Domain = StrDup(cbDomainName + 1, " ")

            'Now get the user name and domain name
            lRet = DirectoryConstants.LookupAccountSid("", i_Sid, UserName, cbuName, Domain, cbDomainName, ePeUse)

            If lRet Then

                'If lookupaccountsid() succeeded, lRet <> 0
                Domain = Domain.Substring(0, cbDomainName)

                ' The counts from the second call give the name lengths, so Substring cuts off the
                ' unused buffer space.
                UserName = UserName.Substring(0, cbuName)

            End If

            ' Only the second call decides the result; the first call's return value is not
            ' consulted.
            Ret1 = (lRet <> 0)


        Catch ex As Exception

            Ret1 = False

        End Try

        MyLookupAccountSid = Ret1

    End Function
    ''' <summary>
    ''' Maps a SID type value (1 to 9, listed below) to display text. Any other value leaves
    ''' strAccountType unassigned, so Nothing is returned. Some texts carry a trailing space
    ''' ("Invalid ", "Unknown ") or are lower case ("computer"), which matters to any caller
    ''' comparing them.
    ''' </summary>
    Function GetAccountTypeFromSIDType(ByVal iUse As Short) As String

        'Account types.
        'SidTypeUser = 1 'A user SID.
        'SidTypeGroup = 2 'A group SID.
        'SidTypeDomain = 3 'A domain SID.
        'SidTypeAlias = 4 'An alias SID.
        'SidTypeWellKnownGroup = 5 'A well-known group SID.
        'SidTypeDeletedAccount = 6 'A deleted account SID.
        'SidTypeInvalid = 7 'An invalid SID.
        'SidTypeUnknown = 8 'An unknown SID type.
        'SidTypeComputer = 9 'A computer SID.

        Dim strAccountType As String

        Select Case iUse

            Case 1
                strAccountType = "User"
            Case 2
                strAccountType = "Group"
            Case 3
                strAccountType = "Domain"
            Case 4
                strAccountType = "Alias"
            Case 5
                strAccountType = "Well-known Group"
            Case 6
                strAccountType = "Deleted Account"
            Case 7
                strAccountType = "Invalid "
            Case 8
                strAccountType = "Unknown "
            Case 9
                strAccountType = "computer"

        End Select

        GetAccountTypeFromSIDType = strAccountType

    End Function
    ''' <summary>
    ''' True for Nothing, "" and strings made only of spaces, since Trim of Nothing gives "".
    ''' </summary>
    Function ISEmpty(ByVal strName As String) As Boolean

        If Trim(strName) = "" Then
            ISEmpty = True
        Else
            ISEmpty = False
        End If

    End Function

    ''' <summary>
    ''' Returns an application data folder. This is the value stored under propertyName in the
    ''' installer's InstallState file beside the executable. When the file is missing, unreadable or
    ''' lacks the key, it is the default path joined from CommonApplicationData, "EVRENO" and "8.x".
    ''' </summary>
    Public Function RetrieveDataFromInstallState(ByVal propertyName As String) As String
        Dim returnResult As String

        Dim applicationDataFolder As String = String.Empty

        Const commonSetEVRENOSub As String = "EVRENO"
        Const applicationSetSub As String = "8.x"

        Try
            Dim filePath As String

            returnResult = String.Empty

            ' The default is set before the file is read, so it stands whenever the key is not
            ' found.
            applicationDataFolder = Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), commonSetEVRENOSub, applicationSetSub)

            filePath = Path.Combine(System.Windows.Forms.Application.StartupPath, "EVRENOInstaller.InstallState")

            If File.Exists(filePath) Then
                Dim stream As Stream = Nothing
                Dim soapFormatter2 As SoapFormatter = Nothing

                Dim resumeData As Hashtable
                Dim nestedSavedStates As IDictionary() = Nothing
                Dim essentialData As IDictionary = Nothing
                Dim foundKey As Boolean = False

                Try
                    ' FileShare.None keeps other processes from opening the file while it is
                    ' deserialized.
                    stream = New FileStream(filePath, FileMode.Open, FileAccess.Read, FileShare.None)
                    soapFormatter2 = New SoapFormatter()
                    ' The file is read with SoapFormatter and cast to a Hashtable. A different
                    ' root type raises InvalidCastException, and the Catch turns that into the
                    ' default folder.
                    resumeData = CType(soapFormatter2.Deserialize(stream), Hashtable)

                    ' Extract the custom action data
                    If Not (resumeData Is Nothing) And resumeData.ContainsKey("_reserved_nestedSavedStates") Then
                        ' Custom action data sits in an array of dictionaries under this reserved
                        ' key. They are searched in order, and the first one containing
                        ' propertyName supplies the folder.
                        nestedSavedStates = CType(resumeData("_reserved_nestedSavedStates"), IDictionary())

                        If Not (nestedSavedStates Is Nothing) Then
                            ' Fetch the custom action data we passed from 
                            ' the custom action, using the property key.
                            For Each essentialData In nestedSavedStates
                                If essentialData.Contains(propertyName) Then
                                    applicationDataFolder = essentialData(propertyName).ToString
                                    foundKey = True
                                    Exit For
                                End If
                            Next
                        End If
                    End If

                    If Not foundKey Then
                        returnResult = String.Format("The INSTALLSTATE file '{0}' does not contain '{1}' information.", filePath, propertyName)
                    End If

                Catch excp As Exception
                    returnResult = excp.Message
                    ' Restores the default, so an exception during reading returns the default
                    ' folder instead of a partly resolved value.
                    applicationDataFolder = Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), commonSetEVRENOSub, applicationSetSub)
                Finally
                    If Not (stream Is Nothing) Then
                        ' Inside Finally, so the stream is closed whether deserialization
                        ' succeeded or threw.
                        stream.Flush()
                        stream.Close()
                        stream = Nothing
                    End If

                    soapFormatter2 = Nothing
                    resumeData = Nothing
                End Try
            Else
                returnResult = String.Format("The INSTALLSTATE file '{0}' is not found in the installation folder.", filePath)
                applicationDataFolder = Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), commonSetEVRENOSub, applicationSetSub)
            End If
        Catch ex As Exception
            returnResult = ex.Message
            applicationDataFolder = Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), commonSetEVRENOSub, applicationSetSub)
        End Try

        Return applicationDataFolder
    End Function


End Module
End Namespace
