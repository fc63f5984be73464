' Queries hosts through WMI (time zone, operating system, ping status, IP addresses) and Active
' Directory through ADSI (GUID and SID of an object, maximum password age), and converts raw GUID
' and SID bytes into strings. Each function returns a Boolean and passes its results back through
' ByRef parameters. Error details return as a two-element array holding the error number and
' description, and most functions also log through WriteToLog. GetGUIDAndSIDAsStringOfDN reads the
' raw objectGUID and objectSID values and passes them to GetStringGUID and GetStringSID. Otherwise
' the functions share no state and can be called in any order.
Imports System.Collections.ArrayList
Imports System.Convert
Imports System.Data.SqlClient
Imports System.Data.Odbc
Imports System.Data.OleDb
Imports System.DirectoryServices
Imports System.DirectoryServices.ActiveDirectory
Imports System.SByte
Imports System.Guid
Imports System.Math
Imports System.Net
Imports System.Management

Namespace ActiveDirectory


Partial Module AdHelper
    ''' <summary>
    ''' Reads the local machine's time zone bias and daylight bias from Win32_TimeZone. It returns
    ''' True once the query has run, even if WMI returns no rows. On a WMI error it returns False
    ''' and fills varErrorInfo without logging.
    ''' </summary>
    Public Function GetTimeZoneInformation(ByRef lngTimeZoneBias As Integer, ByRef lngTimeZoneDaylightBias As Integer, ByRef varErrorInfo As Object) As Boolean

        On Error GoTo ERROR_HANDLER

        Const PROCEDURE_NAME As String = "GetTimeZoneInformation"
        Dim bRetVal As Boolean

        Dim objWMIService As Object
        Dim objItems As Object
        Dim objItem As Object

        Dim lngErrNumber As Integer
        Dim strErrDescription As String

        objWMIService = Nothing
        ' Both outputs are cleared first, so a failed or empty query leaves them at zero rather
        ' than at the caller's old values.
        lngTimeZoneBias = 0
        lngTimeZoneDaylightBias = 0

        ' Empty host name and credentials make the WMI connection go to the local machine.
        If WMIOpenObjectEx("", "root\cimv2", "", "", objWMIService, varErrorInfo) = True Then
            objItems = objWMIService.ExecQuery("Select * From Win32_TimeZone")

            ' If WMI returned several rows, the last one overwrites the earlier values.
            For Each objItem In objItems
                lngTimeZoneBias = objItem.Bias
                ' The daylight bias is copied only when DaylightDay is positive; otherwise it
                ' stays at the zero set above.
                If objItem.DaylightDay > 0 Then
                    lngTimeZoneDaylightBias = objItem.DaylightBias
                End If
            Next

            bRetVal = True
        End If

PROC_EXIT:
        GetTimeZoneInformation = bRetVal
        objWMIService = Nothing
        Exit Function

ERROR_HANDLER:
        lngErrNumber = Err.Number
        strErrDescription = Err.Description

        ' Error information is always a two-element object array: index 0 is the error number and
        ' index 1 is the description.
        varErrorInfo = New Object() {0, 0}
        varErrorInfo(0) = lngErrNumber
        varErrorInfo(1) = strErrDescription
        bRetVal = False

        Resume PROC_EXIT
    End Function

    ''' <summary>
    ''' Returns True when at least one element of the array is False, meaning that slot has no error
    ''' flag set. A Nothing array or an empty array (UBound of -1, so the loop never runs) gives
    ''' False.
    ''' </summary>
    Public Function IsAnyDCAvailable(ByRef blnDCErrorStatus() As Boolean) As Boolean

        Dim blnRetVal As Boolean
        Dim i As Short
        Dim blnAnyOKStatusFound As Boolean

        blnRetVal = False

        If IsNothing(blnDCErrorStatus) = True Then Exit Function

        blnAnyOKStatusFound = False

        ' The loop stops at the first False element, because one available entry is enough.
        For i = 0 To UBound(blnDCErrorStatus)
            If blnDCErrorStatus(i) = False Then
                blnAnyOKStatusFound = True
                Exit For
            End If
        Next i

        blnRetVal = blnAnyOKStatusFound

        IsAnyDCAvailable = blnRetVal

    End Function

    ''' <summary>
    ''' Converts a binary GUID into its string form. It returns True only if the conversion produced
    ''' a non-empty string. On Nothing input it returns False with an empty string, and a conversion
    ''' error is logged and treated the same way.
    ''' </summary>
    Public Function GetStringGUID(ByRef bySrcGUID() As Byte, ByRef strConvertedGUID As String) As Boolean

        On Error GoTo ERROR_HANDLER

        Dim blnRetVal As Boolean
        Dim objTempGUID() As Byte
        Dim tmpGUID As Guid

        strConvertedGUID = ""
        blnRetVal = False

        If IsNothing(bySrcGUID) = False Then

            ' The Guid constructor needs exactly 16 bytes; any other length raises an error that
            ' goes to ERROR_HANDLER. Like all Guid byte constructors, it reads the first three
            ' fields little-endian.
            tmpGUID = New Guid(bySrcGUID)
            ' Guid.ToString gives the lowercase hyphenated form without braces.
            strConvertedGUID = tmpGUID.ToString

            If ISEmpty(strConvertedGUID) = False Then
                blnRetVal = True
            Else
                blnRetVal = False
            End If

        End If

PROC_EXIT:

        If IsNothing(objTempGUID) = False Then objTempGUID = Nothing

        GetStringGUID = blnRetVal

        Exit Function

ERROR_HANDLER:

        WriteToLog(Err.Number, Err.Description, "mGlob-DataCom", "GetStringGUID")
        strConvertedGUID = ""
        blnRetVal = False

        Resume PROC_EXIT

    End Function

    ''' <summary>
    ''' Converts a binary security identifier into its "S-1-..." string form. It returns True only
    ''' for a non-empty result. Nothing input returns False, and any conversion error is logged and
    ''' returns False with an empty string.
    ''' </summary>
    Public Function GetStringSID(ByVal varSID As Object, ByRef strStringSID As String) As Boolean

        On Error GoTo ERROR_HANDLER

        Dim blnRetVal As Boolean
        Dim objSecIdent As System.Security.Principal.SecurityIdentifier
        Dim objSecIdentBytes() As Byte
        Dim lngNumSkipBytes As Integer

        strStringSID = ""
        blnRetVal = False

        If IsNothing(varSID) = False Then
            ' If the value is not a Byte array, this cast raises an error and control goes to
            ' ERROR_HANDLER.
            objSecIdentBytes = CType(varSID, Byte())

            lngNumSkipBytes = 0
            ' The SID is parsed from offset 0 of the array.
            objSecIdent = New System.Security.Principal.SecurityIdentifier(objSecIdentBytes, lngNumSkipBytes)
            strStringSID = objSecIdent.ToString

            If ISEmpty(strStringSID) = False Then
                blnRetVal = True
            Else
                blnRetVal = False
            End If

        End If

PROC_EXIT:

        If IsNothing(varSID) = False Then varSID = Nothing

        GetStringSID = blnRetVal

        Exit Function

ERROR_HANDLER:

        WriteToLog(Err.Number, Err.Description, "mGlob-DataCom", "GetStringSID")
        blnRetVal = False
        strStringSID = ""

        Resume PROC_EXIT

    End Function

    ''' <summary>
    ''' Binds to an object by its distinguished name and returns its objectGUID and objectSID as
    ''' strings. It returns True whenever the bind succeeds, even if either attribute could not be
    ''' read or converted; in that case that output stays empty. An empty DN returns False at once.
    ''' </summary>
    Public Function GetGUIDAndSIDAsStringOfDN(ByVal strServerNameWithPortNo As String, ByVal strUserName As String, ByVal strPassword As String, ByVal strDNValue As String, _
                                              ByRef strConvertedGUID As String, ByRef strConvertedSID As String, ByRef varErrorInfo As Object) As Boolean

        ' With Resume Next, a failing statement is skipped and execution continues, so each
        ' attribute read clears Err first and checks Err.Number afterwards.
        On Error Resume Next
        ' Purpose :     - If the strDNValue does not begin with "LDAP://", "LDAP://<ServerNamewithPortNo>/<DNValue>" will be built
        '               and bound to
        ' ---------------------------------------------------------------------------------------
        Const PROCEDURE_NAME As String = "GetGUIDAndSIDAsStringOfDN"

        Dim blnRetVal As Boolean
        Dim strDNADs As String
        Dim objActDir As Object
        Dim varTmpGUID() As Byte
        Dim varTmpSID() As Byte

        blnRetVal = False
        strConvertedGUID = ""
        strConvertedSID = ""

        If ISEmpty(strDNValue) = True Then Exit Function
        Err.Clear()

        If Left(strDNValue, 7) <> "LDAP://" Then
            strDNADs = "LDAP://" & strServerNameWithPortNo & "/" & GetValidDNSegment(strDNValue)
        Else
            strDNADs = strDNValue
        End If

        If ADsOpenObject(strDNADs, strUserName, strPassword, objActDir, varErrorInfo) = True Then
            ' GetInfoEx loads both attributes into the ADSI property cache in one call, before the
            ' separate Get calls read them.
            objActDir.GetInfoEx(New Object() {"objectGUID", "objectSID"}, 0)
            Err.Clear()
            Dim strTmpGUID As String = ""
            varTmpGUID = objActDir.[Get]("objectGUID")
            ' The GUID is converted only if the Get succeeded. A conversion failure is handled
            ' inside GetStringGUID and simply leaves strTmpGUID empty.
            If Err.Number = 0 Then
                GetStringGUID(varTmpGUID, strTmpGUID)
                If IsNothing(varTmpGUID) = False Then varTmpGUID = Nothing
            End If

            Err.Clear()
            Dim strTmpSID As String = ""
            varTmpSID = objActDir.[Get]("objectSID")
            If Err.Number = 0 Then
                GetStringSID(varTmpSID, strTmpSID)
                If IsNothing(varTmpSID) = False Then varTmpSID = Nothing
            End If

            'errors in the functions are handled in the sub. There is no need
            'to handle the success/failure of the functions in the functions results

            strConvertedGUID = strTmpGUID
            strConvertedSID = strTmpSID
            ' Success here means only that the bind worked; callers must test the output strings
            ' for emptiness.
            blnRetVal = True

        End If

PROC_EXIT:
        If IsNothing(varTmpGUID) = False Then varTmpGUID = Nothing
        If IsNothing(varTmpSID) = False Then varTmpSID = Nothing
        If IsNothing(objActDir) = False Then objActDir = Nothing
        GetGUIDAndSIDAsStringOfDN = blnRetVal

        Exit Function

    End Function

    ''' <summary>
    ''' Binds to RootDSE on the host, reads defaultNamingContext, binds to that domain object and
    ''' splits its maxPwdAge large integer into days, hours, minutes and seconds. Outputs start at
    ''' zero. A blank host name returns False straight away, and errors are logged and return False.
    ''' </summary>
    Public Function GetDomainPasswordAge(ByVal strHostName As String, ByVal strUserName As String, ByVal strPassword As String, _
                                    ByRef lngPasswordAgeDays As Integer, ByRef lngPasswordAgeHours As Integer, ByRef lngPasswordAgeMinutes As Integer, _
                                    ByRef lngPasswordAgeSeconds As Integer, _
                                    ByRef varErrorInfo As Object) As Boolean

        ' Purpose :     Returns the password age for a rootDSE with validity 'maxPwdAge'
        '               ( Corresponds to 'Maximum Password Age' in GUI Default Domain Security Settings and
        '                 in User/Computer Account Strategy linked Domain Security Policy )
        '               e.g. for entry in ADSI Edit RootDSE 'maxPwDAge' I saw the values:
        '               HighPart   = -1
        '               LowPart    = 0
        '               -HighPart*4.294967296e+009+LowPart = 0xFFFFFFE48B7FB000 = 68718048000000

        ' Return :      Error Return Value is boolean

        On Error GoTo ERROR_HANDLER

        Const PROCEDURE_NAME As String = "GetDomainPasswordAge"

        Dim strBase As String
        Dim objRootDSE As Object               ' Get the rootDSE object from the provider
        Dim objDomain As Object
        Dim lngMaxPWageHighPart As Integer
        Dim lngMaxPWageLowPart As Integer
        Dim varMaxPWage As Object
        Dim dblPasswordAge As Double
        Dim dblTempPasswordAge As Double
        Dim blnRetVal As Boolean
        Dim blnIsError As Boolean
        objRootDSE = Nothing
        objDomain = Nothing
        blnRetVal = False
        blnIsError = False

        lngPasswordAgeDays = 0
        lngPasswordAgeHours = 0
        lngPasswordAgeMinutes = 0
        lngPasswordAgeSeconds = 0

        ' Trim makes a host name of only spaces count as empty.
        If ISEmpty(Trim(strHostName)) = True Then Exit Function

        strBase = "LDAP://" & strHostName & "/RootDSE"

        If ADsOpenObject(strBase, strUserName, strPassword, objRootDSE, varErrorInfo) = True Then

            ' The second bind uses the same host and credentials, with the naming context read
            ' from RootDSE as the path.
            strBase = "LDAP://" & strHostName & "/" & CStr(objRootDSE.Get("defaultNamingContext"))

            If ADsOpenObject(strBase, strUserName, strPassword, objDomain, varErrorInfo) = True Then

                objDomain.GetInfoEx(New Object() {"maxPwdAge"}, 0)
                varMaxPWage = objDomain.[Get]("maxPwdAge")

                ' The large integer comes as two signed 32-bit halves.
                lngMaxPWageHighPart = varMaxPWage.HighPart
                lngMaxPWageLowPart = varMaxPWage.LowPart

                'validity of maxPwdAge and lockoutDuration (equal values) 
                'see strings in TechNet article
                'http://technet2.microsoft.com/WindowsServer/en/library/c0b92860-63a9-48f3-a140-a1104a1c23f71033.mspx?mfr=true
                '(no special formatting is needed for 'Account lockout duration')

                If lngMaxPWageLowPart < 0 Then
                    ' LowPart is signed, so a negative value means the unsigned low word is
                    ' LowPart + 2^32. Adding 1 to HighPart puts back that 2^32 when the parts are
                    ' recombined: for example, HighPart -2 and LowPart -1 give -1*2^32 + -1 =
                    ' -4294967297, the same as -2*2^32 + 4294967295.
                    lngMaxPWageHighPart = lngMaxPWageHighPart + 1
                End If

                ' A zero LowPart with a negative HighPart skips the conversion. The function then
                ' returns True with all four outputs still at zero.
                If lngMaxPWageLowPart = 0 AndAlso (lngMaxPWageHighPart And &H80000000) <> 0 Then
                    blnIsError = True
                    blnRetVal = True
                End If

                'divide by the below calculated value (e+7) to convert to Seconds and then convert to Days, Hours, Minutes and Seconds

                If blnIsError = False Then
                    ' The halves are recombined as a Double, so the multiplication cannot overflow
                    ' Integer. Abs turns the stored negative interval positive. For example,
                    ' HighPart -8449 and LowPart 178683904 give 36288000000000, which is 3628800
                    ' seconds after the 1e-7 scaling.
                    dblPasswordAge = Abs(lngMaxPWageHighPart * 4294967296.0# + lngMaxPWageLowPart)

                    'e+7 --> convert to seconds
                    dblTempPasswordAge = dblPasswordAge * 0.0000001

                    ' Int rounds down, so 3628800 seconds gives 42 days with a remainder of 0.
                    ' Each later step works only on the remainder left by the previous larger
                    ' unit.
                    lngPasswordAgeDays = Int(dblTempPasswordAge / 86400)
                    dblTempPasswordAge = dblTempPasswordAge Mod 86400

                    lngPasswordAgeHours = Int(dblTempPasswordAge / 3600)
                    dblTempPasswordAge = dblTempPasswordAge Mod 3600

                    lngPasswordAgeMinutes = Int(dblTempPasswordAge / 60)
                    dblTempPasswordAge = dblTempPasswordAge Mod 60

                    ' Assigning the leftover Double to an Integer rounds it rather than truncating
                    ' it, so a fractional second can round up.
                    lngPasswordAgeSeconds = dblTempPasswordAge

                    blnRetVal = True

                End If

            End If

        End If

PROC_EXIT:
        objDomain = Nothing
        objRootDSE = Nothing
        GetDomainPasswordAge = blnRetVal
        Exit Function

ERROR_HANDLER:
        WriteToLog(Err.Number, Err.Description, "mGlob-DataCom", "GetDomainPasswordAge")
        blnRetVal = False

        Resume PROC_EXIT
    End Function

    ''' <summary>
    ''' Reads the caption, version and CSD version of Win32_OperatingSystem on a remote host with
    ''' the given credentials. It returns True once the query has run; a blank host name returns
    ''' False. The outputs are not reset first, so if no row is returned they keep the caller's
    ''' values. WMI errors fill varErrorInfo, are logged, and return False.
    ''' </summary>
    Public Function GetOperatingSystemProperties(ByVal strHostName As String, ByVal strUserName As String, ByVal strPassword As String, _
                                    ByRef strOSName As String, ByRef strOSVersion As String, ByRef strOSServicePack As String, _
                                    ByRef varErrorInfo As Object) As Boolean

        ' Purpose :     Returns the name, version and service pack of the operating system of a host (WMI)

        ' Return :      Error Return Parameter (varErrorInfo) gets filled only in case of WMI errors
        '               Error Return Value is boolean

        On Error GoTo ERROR_HANDLER

        Dim bRetVal As Boolean

        Dim objWMIService As Object
        Dim objItems As Object
        Dim objItem As Object

        Dim lngErrNumber As Integer
        Dim strErrDescription As String

        bRetVal = False
        objWMIService = Nothing
        objItem = Nothing

        If ISEmpty(strHostName) = True Then Exit Function

        If WMIOpenObjectEx(strHostName, "\root\cimv2", strUserName, strPassword, objWMIService, varErrorInfo) = True Then

            objItems = objWMIService.ExecQuery("Select * from Win32_OperatingSystem")

            For Each objItem In objItems
                strOSName = objItem.Caption
                strOSVersion = objItem.Version
                ' A DBNull CSDVersion leaves strOSServicePack unchanged instead of assigning
                ' DBNull to a string.
                If objItem.CSDVersion.GetType IsNot GetType(DBNull) Then
                    strOSServicePack = objItem.CSDVersion
                End If
            Next

            bRetVal = True
        End If

PROC_EXIT:
        GetOperatingSystemProperties = bRetVal
        objWMIService = Nothing

        Exit Function

ERROR_HANDLER:
        lngErrNumber = Err.Number
        strErrDescription = Err.Description
        varErrorInfo = New Object() {0, 0}
        varErrorInfo(0) = lngErrNumber
        varErrorInfo(1) = strErrDescription

        WriteToLog(lngErrNumber, strErrDescription, "mGlob-DataCom", "GetOperatingSystemProperties")

        bRetVal = False

        Resume PROC_EXIT

    End Function

    ''' <summary>
    ''' Counts how often strSearch appears in strSource with a case-sensitive comparison. It returns
    ''' 0 when nothing matches or when an error occurs, which is logged.
    ''' </summary>
    Public Function Occurs(ByVal strSource As String, ByVal strSearch As String) As Short

        On Error GoTo ERROR_HANDLER

        Dim lngRetVal As Short
        Dim lngRetPos As Short

        lngRetVal = 0
        lngRetPos = 0
        Do
            ' Each search starts one character after the previous match, so overlapping matches
            ' count: "aa" in "aaa" is found at positions 1 and 2, giving 2. Because the counters
            ' are Short, positions or counts above 32767 raise an overflow and the function
            ' returns 0.
            lngRetPos = InStr(lngRetPos + 1, strSource, strSearch, CompareMethod.Binary)
            If lngRetPos <> 0 Then lngRetVal = lngRetVal + 1
        Loop While lngRetPos <> 0

PROC_EXIT:
        Occurs = lngRetVal
        Exit Function

ERROR_HANDLER:
        WriteToLog(Err.Number, Err.Description, "mGlob-DataCom", "Occurs")
        lngRetVal = 0

        Resume PROC_EXIT
    End Function

    ''' <summary>
    ''' Pings a host through the local Win32_PingStatus class and passes back the status code of the
    ''' reply. A True result means only that the query ran, not that the host answered; callers must
    ''' check lngStatusCode.
    ''' </summary>
    Public Function IsHostAvailable(ByVal strTargetHostName As String, ByRef lngStatusCode As Integer, ByRef varErrorInfo As Object) As Boolean

        On Error GoTo ERROR_HANDLER

        Const PROCEDURE_NAME As String = "IsHostAvailable"
        Dim bRetVal As Boolean
        Dim lngErrNumber As Integer
        Dim strErrDescription As String

        Dim objWMIService As Object
        Dim objItems As Object
        Dim objItem As Object

        objWMIService = Nothing
        objItem = Nothing

        ' -1 remains if WMI returns no row, so the caller can tell that case apart from any real
        ' status code.
        lngStatusCode = -1

        If WMIOpenObjectEx("", "root\cimv2", "", "", objWMIService, varErrorInfo) = True Then
            ' The address is inserted into the WQL text as the result of
            ' Quotes(strTargetHostName).
            objItems = objWMIService.ExecQuery("SELECT * FROM Win32_PingStatus WHERE Address = " & Quotes(strTargetHostName))

            For Each objItem In objItems
                If IsDBNull(objItem.StatusCode) = False Then
                    lngStatusCode = objItem.StatusCode
                Else
                    ' A DBNull status is replaced by the fixed code 11003.
                    lngStatusCode = 11003
                End If
            Next

            bRetVal = True
        End If

PROC_EXIT:
        IsHostAvailable = bRetVal
        objWMIService = Nothing
        objItems = Nothing
        Exit Function

ERROR_HANDLER:
        lngErrNumber = Err.Number
        strErrDescription = Err.Description

        WriteToLog(lngErrNumber, strErrDescription, "mGlob-DataCom", "IsHostAvailable")
        varErrorInfo = New Object() {0, 0}
        varErrorInfo(0) = lngErrNumber
        varErrorInfo(1) = strErrDescription

        bRetVal = False

        Resume PROC_EXIT

    End Function

    ''' <summary>
    ''' Does the same ping as IsHostAvailable but through System.Management, always against the
    ''' local root\CIMV2 namespace. The status code starts at -1. It returns True once the query has
    ''' run; varErrorInfo is filled only when an error occurs.
    ''' </summary>
    Public Function IsHostAvailableEx(ByVal strTargetHostName As String, ByRef lngStatusCode As Integer, ByRef varErrorInfo As Object) As Boolean

        On Error GoTo ERROR_HANDLER

        Dim bRetVal As Boolean
        Dim lngErrNumber As Integer
        Dim strErrDescription As String

        Dim strQuery As String
        Dim objWMIService As ManagementObjectSearcher
        Dim Item As ManagementObject
        Dim Item1 As ManagementObject

        lngStatusCode = -1

        strQuery = "SELECT * FROM Win32_PingStatus WHERE Address = " & Quotes(strTargetHostName)

        'change Host to strTargetHostName when using Remote-WMI (connection problems to WMI must be checked in the user module)
        objWMIService = New ManagementObjectSearcher("root\CIMV2", strQuery)

        ' Get runs the WQL query; the last row returned decides the status code.
        For Each Item In objWMIService.Get()
            If Item.Item("StatusCode") IsNot Nothing Then
                lngStatusCode = Item.Item("StatusCode")
                ' A status of 11003 triggers one repeat of the identical ping query, and that
                ' second result replaces the first. There is no further retry.
                If lngStatusCode = 11003 Then

                    strQuery = "SELECT * FROM Win32_PingStatus WHERE Address = " & Quotes(strTargetHostName)

                    'change Host to strTargetHostName when using Remote-WMI (connection problems to WMI must be checked in the user module)
                    objWMIService = New ManagementObjectSearcher("root\CIMV2", strQuery)

                    For Each Item1 In objWMIService.Get()
                        If Item1.Item("StatusCode") IsNot Nothing Then
                            lngStatusCode = Item1.Item("StatusCode")
                        End If
                    Next

                End If

            Else
                ' A missing StatusCode property is reported as 11003, the same value that triggers
                ' the retry above.
                lngStatusCode = 11003

            End If
        Next Item

        bRetVal = True

PROC_EXIT:
        IsHostAvailableEx = bRetVal
        objWMIService = Nothing
        Exit Function

ERROR_HANDLER:
        lngErrNumber = Err.Number
        strErrDescription = Err.Description

        WriteToLog(lngErrNumber, strErrDescription, "mGlob-DataCom", "IsHostAvailableEx")
        varErrorInfo = New Object() {0, 0}
        varErrorInfo(0) = lngErrNumber
        varErrorInfo(1) = strErrDescription

        bRetVal = False

        Resume PROC_EXIT

    End Function

    ''' <summary>
    ''' Collects every address from all IP-enabled adapters of a host into one array, growing it by
    ''' one slot per address. Success needs at least one address. For example, two adapters with 2
    ''' and 1 addresses fill indices 0 to 2 and set iNumIPAddresses to 2.
    ''' </summary>
    Public Function GetIPAddressOfComputer(ByVal strTargetHostName As String, ByVal strUserName As String, ByVal strPassword As String, ByRef strIPAddresses() As String, ByRef iNumIPAddresses As Short, ByRef varErrorInfo As Object) As Boolean

        ' Purpose :     Returns the IP addresses of the IP enabled network adapters of a host (WMI)

        ' Parameters :  <strIPAddresses> - includes the IP addresses
        '               <iNumIPAddresses> - includes the index of the last IP address
        '               <varErrorInfo> - includes the standard WMI Error Information

        'Error Return Parameter (varErrorInfo) gets filled only in case of WMI errors
        'Error Return Value is boolean

        On Error GoTo ERROR_HANDLER

        Dim bRetVal As Boolean
        Dim iIPAddresses As Short

        Dim objWMIService As Object
        Dim objItems As Object
        Dim objItem As Object

        Dim i As Short

        Dim lngErrNumber As Integer
        Dim strErrDescription As String

        ' -1 means no address, because the count passed back is the last index, not the number of
        ' entries.
        iIPAddresses = -1
        iNumIPAddresses = -1

        bRetVal = False
        objWMIService = Nothing

        If ISEmpty(strTargetHostName) = True Then Exit Function

        If WMIOpenObjectEx(strTargetHostName, "root\cimv2", strUserName, strPassword, objWMIService, varErrorInfo) = True Then
            objItems = objWMIService.ExecQuery("SELECT * FROM Win32_NetworkAdapterConfiguration WHERE IPEnabled = True")

            If Not objItems Is Nothing Then
                For Each objItem In objItems
                    If IsDBNull(objItem.IPAddress) = False Then
                        ' IPAddress is an array per adapter, so each of its entries is appended in
                        ' turn.
                        For i = LBound(objItem.IPAddress) To UBound(objItem.IPAddress)
                            iIPAddresses = iIPAddresses + 1
                            ' The first address creates the array with ReDim, which discards
                            ' anything the caller passed in; each later one uses ReDim Preserve to
                            ' keep earlier entries.
                            If iIPAddresses = 0 Then
                                ReDim strIPAddresses(iIPAddresses)
                            Else
                                ReDim Preserve strIPAddresses(iIPAddresses)
                            End If
                            strIPAddresses(iIPAddresses) = objItem.IPAddress(i)
                        Next i
                    End If
                Next
            End If

            ' A successful WMI query that found no addresses still returns False.
            If iIPAddresses >= 0 Then
                bRetVal = True
            End If

        End If

PROC_EXIT:
        ' This runs after errors too, so iNumIPAddresses always matches the number of addresses
        ' already copied into the array.
        iNumIPAddresses = iIPAddresses
        GetIPAddressOfComputer = bRetVal
        objWMIService = Nothing
        objItems = Nothing
        Exit Function

ERROR_HANDLER:
        lngErrNumber = Err.Number
        strErrDescription = Err.Description
        WriteToLog(lngErrNumber, strErrDescription, "mGlob-DataCom", "GetIPAddressOfComputer")
        varErrorInfo = New Object() {0, 0}
        varErrorInfo(0) = lngErrNumber
        varErrorInfo(1) = strErrDescription

        bRetVal = False

        Resume PROC_EXIT

    End Function
End Module


End Namespace
