' Helpers for a directory-auditing tool. They build file paths, count and probe rows in Jet
' databases through late-bound ADODB, quote SQL literals and bind to ADSI objects with or without
' alternate credentials. They also classify ACE access masks into per-trustee read, write, create
' and delete tallies and turn distinguished names into display names or domain/folder paths. The
' rights helpers share no module state: callers own the dictionaries and lists passed in, and each
' call adds to or updates them. Most routines trap errors with On Error and fall back to a default
' result instead of raising.
Option Explicit On

Imports System.Data.SqlClient
Imports System.Runtime.InteropServices
Imports System.Management
Imports System.Text.RegularExpressions

Namespace ActiveDirectory
Partial Module AdHelper
    Private Const DataComTag As String = "mGlob-DataCom"

    Public ErrorLogFlag As Boolean

    ''' <summary>
    ''' Declare Auto picks the ANSI or Unicode export at run time; the size arguments are ByRef so
    ''' the call can report the buffer lengths it needs when the supplied ones are too small.
    ''' </summary>
    Private Declare Auto Function LookupAccountName Lib "advapi32.dll" (ByVal sysname As String, ByVal accname As String, ByVal sid As IntPtr, ByRef cbSid As Integer, ByVal referencedDomainName As String, ByRef cbReferencedDomainName As Integer, ByRef peUse As Integer) As Boolean

    ''' <summary>
    ''' The string SID comes back as a native pointer in ptrSid rather than as a managed string, so
    ''' the caller has to marshal it and release the buffer.
    ''' </summary>
    Public Declare Auto Function ConvertSidToStringSid Lib "advapi32.dll" (ByVal pSID As IntPtr, _
                   ByRef ptrSid As IntPtr) As Boolean

    ''' <summary>
    ''' Path.Combine returns strFileName unchanged when it is already rooted, so an absolute name
    ''' bypasses the application folder.
    ''' </summary>
    Public Function CurrentPath(ByRef strFileName As String) As String
        Dim strPath As String
        strPath = System.IO.Path.Combine(DirectoryConstants.gstrAppPath, strFileName)
        Return strPath
    End Function

    ''' <summary>
    ''' Returns the number of rows in strTableName, optionally filtered; the condition is appended
    ''' raw after Where, e.g. table "tblUsers" with condition "Age &gt; 3" runs "Select count(*) as
    ''' Field1 from tblUsers Where Age &gt; 3". An empty condition counts the whole table.
    ''' </summary>
    Public Function GetRecordCount(ByRef strTableName As String, ByRef strDatabase As String, Optional ByVal strCondition As String = "") As Integer
        On Error GoTo err_Handler

        Dim objDB As Object
        Dim objTbl As Object
        Dim lngCount As Integer

        objDB = Nothing
        objTbl = Nothing
        lngCount = 0

        ' Nothing is queried unless OpenConnection reports success, in which case the result stays
        ' 0.
        If OpenConnection(objDB, strDatabase) Then
            objTbl = objDB.Execute("Select count(*) as Field1 from " & strTableName & IIf(Len(strCondition) > 0, " Where " & strCondition, ""))

            If Not (objTbl Is Nothing) Then
                ' A non-zero state means the recordset is open; a statement that returns no rowset
                ' leaves it closed and the count at 0.
                If objTbl.state Then
                    If Not objTbl.eof Then
                        lngCount = objTbl.Fields("Field1").Value
                    End If
                    CloseRecordset(objTbl, True)
                End If
            End If

            CloseConnection(objDB)
        End If

' Both the normal path and the error handler arrive here, so the return value is assigned in one
' place.
exit_proc:
        GetRecordCount = lngCount
        If Not objDB Is Nothing Then
            Call CloseConnection(objDB)
        End If
        If Not objTbl Is Nothing Then
            Call CloseRecordset(objTbl, True)
        End If
        Exit Function

err_Handler:
        ' Any failure reports 0, which a caller cannot tell apart from an empty table.
        lngCount = 0
        Resume exit_proc
    End Function

    Public Function Quotes(ByVal varData As Object) As String

        'To make single quoted string if input string has single quotes in it 
        'then it will replace all these single quotes with 2 single quotes and
        'it will add quotes at start and end of input string.
        'eg: O'Reilly  --to--> 'O''Reilly'

        Dim strReqString As String

        ' GetDNForGroupFromDB relies on this to embed a group name as a Jet string literal.
        strReqString = "'" & Replace(CStr(varData), "'", "''") & "'"
        Quotes = strReqString

    End Function

    ''' <summary>
    ''' Copies the five strings into a new AccessControlEntry and appends it; nothing happens when
    ''' the list is Nothing, and identical entries are appended again because a List keeps
    ''' duplicates.
    ''' </summary>
    Public Sub AddSecurityInfoToCollection(ByRef strACEType As String, ByRef strPermission As String, _
                                           ByRef strAccountName As String, _
                                           ByRef strObjectNameToWhichACEAppliesTo As String, _
                                           ByRef strACEInheritFlagValue As String, _
                                           ByRef colSecurityInfo As Generic.List(Of AccessControlEntry))

        Dim objNewSecurityInfo As AccessControlEntry

        If Not colSecurityInfo Is Nothing Then

            'create new security info object 
            objNewSecurityInfo = New AccessControlEntry

            'set info in this security info object
            objNewSecurityInfo.ACEType = strACEType
            objNewSecurityInfo.Permission = strPermission
            objNewSecurityInfo.AccountName = strAccountName
            objNewSecurityInfo.ObjectNameToWhichACEApplies = strObjectNameToWhichACEAppliesTo
            objNewSecurityInfo.InheritedAce = strACEInheritFlagValue

            'add new security info object to the collection
            colSecurityInfo.Add(objNewSecurityInfo)
        End If

    End Sub

    ''' <summary>
    ''' Opens the Jet file directly and returns True when strQuery yields at least one row; no row
    ''' is read. Any error or a connection that fails to open leaves the default False.
    ''' </summary>
    Public Function HasData(ByRef strQuery As String, ByRef strDbFullName As String) As Boolean
        On Error GoTo err_Handler

        Dim objDB As Object
        Dim objTbl As Object

        objDB = Nothing
        objTbl = Nothing

        objDB = CreateObject("ADODB.Connection")
        objDB.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strDbFullName)

        If objDB.state Then
            objTbl = objDB.Execute(strQuery)
            If Not objTbl Is Nothing Then
                If objTbl.state Then
                    ' eof is False exactly when the recordset has a first row.
                    HasData = Not objTbl.eof
                    'close the recordset
                    objTbl.Close()
                End If
            End If
            'close connection
            objDB.Close()
        End If

' The state checks let this cleanup run after the normal path has already closed both objects,
' while still closing anything an error left open.
exit_proc:
        'close open connection and recordset
        If Not objTbl Is Nothing Then
            If objTbl.state Then
                objTbl.Close()
            End If
        End If
        If objDB.state Then objDB.Close()
        'clean up
        objTbl = Nothing
        objDB = Nothing

        Exit Function

err_Handler:
        Resume exit_proc
    End Function

    ''' <summary>
    ''' Returns True and sets objBindedObjectReference on success. With no user name it binds
    ''' through GetObject under the current process identity. Otherwise it uses the LDAP provider's
    ''' OpenDSObject with secure authentication (flag 1).
    ''' </summary>
    Public Function ADsOpenObject(ByVal strADsPath As String, ByVal strUserName As String, _
                                  ByVal strPassword As String, ByRef objBindedObjectReference As Object, ByRef varErrorInfo As Object) As Boolean
        'Purpose: Since with GetObject function there is no way we can supply credentials and needed to supply alternate credentials, so created this procedure to get alternate credentials support.

        On Error GoTo err_Handler

        Dim objADsOpenObject As Object
        Dim lngErrNumber As Integer
        Dim strErrDescription As String
        Dim strCredentials As String
        Const ADS_SECURE_AUTHENTICATION As Integer = 1

        ADsOpenObject = True

        If String.IsNullOrEmpty(strUserName) Then
            strCredentials = Environ("USERDOMAIN") & "\" & Environ("USERNAME")
            objBindedObjectReference = GetObject(strADsPath)
        Else
            objADsOpenObject = GetObject("LDAP:")
            strCredentials = strUserName
            objBindedObjectReference = objADsOpenObject.OpenDSObject(strADsPath, strUserName, strPassword, ADS_SECURE_AUTHENTICATION)
        End If

exit_proc:
        objADsOpenObject = Nothing

        Exit Function

err_Handler:
        lngErrNumber = Err.Number
        strErrDescription = Err.Description
        ADsOpenObject = False
        ' On failure the error is returned as a two-slot array, index 0 the number and index 1 the
        ' description; on success varErrorInfo is left as the caller passed it.
        ReDim varErrorInfo(0 To 1)
        varErrorInfo(0) = lngErrNumber
        varErrorInfo(1) = strErrDescription
        Resume exit_proc

    End Function

    ''' <summary>
    ''' The result stays False unless a branch matches. Only the first test compares the masked
    ''' value exactly; the ElseIf tests treat any non-zero And result as True, so one shared bit
    ''' with a constant is enough.
    ''' </summary>
    Public Function IsReadRight(ByRef IadsACE As Object) As Boolean
        'Purpose: Checks if any of the read permission applicable to object is available in IadsACE

        ' If read permissions are present return true
        If (IadsACE.AccessMask And &H80000000) = &H80000000 Then
            IsReadRight = True
        ElseIf IadsACE.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_ACTRL_DS_LIST Then
            IsReadRight = True
        ElseIf IadsACE.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_READ_PROP Then
            IsReadRight = True
        ElseIf IadsACE.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_READ_CONTROL Then
            IsReadRight = True
        End If
    End Function

    ''' <summary>
    ''' Works like IsReadRight: a single matching bit from the high-bit test or either constant
    ''' makes the result True, otherwise it stays False.
    ''' </summary>
    Public Function IsWriteRight(ByRef IadsACE As Object) As Boolean
        'Purpose: Checks if any of the write permission applicable to object is available in IadsACE

        ' If write permissions are present return true
        If (IadsACE.AccessMask And &H40000000) = &H40000000 Then
            IsWriteRight = True
        ElseIf IadsACE.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_WRITE_PROP Then
            IsWriteRight = True
        ElseIf IadsACE.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_SELF Then
            IsWriteRight = True
        End If
    End Function

    ''' <summary>
    ''' Counts a create-child, delete-child or create-and-delete mask on a trustee's entry.
    ''' </summary>
    Private Sub CountCreateOrDeleteRight(ByVal objRights As UserRightsEntry, ByVal lngAccessMask As Integer)
        ' Compares the whole mask, not bits. Any mask other than exactly create-child or exactly
        ' delete-child counts toward both totals. IsCreateOrDeleteRightPresentInACL only calls
        ' this for those two masks or their combination, so the Else branch handles the combined
        ' mask.
        If lngAccessMask = DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Then
            ' increment create count
            objRights.CreateRightCount = objRights.CreateRightCount + 1
        ElseIf lngAccessMask = DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD Then
            ' incerement delete count
            objRights.DeleteRightCount = objRights.DeleteRightCount + 1
        Else
            ' incerement create count
            objRights.CreateRightCount = objRights.CreateRightCount + 1
            ' incerement delete count
            objRights.DeleteRightCount = objRights.DeleteRightCount + 1
        End If
    End Sub

    ''' <summary>
    ''' Walks every ACE and records results per trustee in colExtendedRights, adding entries for new
    ''' trustees and updating existing ones, including entries left from earlier calls. It returns
    ''' True once any ACE's mask is exactly create-child, delete-child or both. E.g. two ACEs for
    ''' one trustee, create-child then delete-child: the first adds an entry with ExtendedRightCount
    ''' 1 and CreateRightCount 1, and the second raises those to ExtendedRightCount 2 and
    ''' DeleteRightCount 1.
    ''' </summary>
    Public Function IsCreateOrDeleteRightPresentInACL(ByRef IadsACL As Object, _
                                            ByRef colExtendedRights As Generic.Dictionary(Of String, UserRightsEntry)) As Boolean
        'Purpose: Checks if any of the Create/Delete/Create or delete/Read permission is present in the ACL
        ' and modifies colExtendedRights accordingly.

        On Error Resume Next

        Dim IadsACE As Object
        Dim objPermissions As UserRightsEntry
        Dim objExtRightCount As UserRightsEntry
        Dim strUserName As String = String.Empty

        IsCreateOrDeleteRightPresentInACL = False

        For Each IadsACE In IadsACL

            strUserName = IadsACE.Trustee

            ' if create, delete, delete and create present
            If IadsACE.AccessMask <> &HF01FF Then
                If IadsACE.AccessMask = DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Or IadsACE.AccessMask = DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD Or IadsACE.AccessMask = (DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Or DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD) Then
                    ' reset the error
                    Err.Clear()

                    ' Dictionary.Item raises on a missing key; under Resume Next the assignment is
                    ' skipped and Err.Number is set, which serves as the "trustee not seen yet"
                    ' test.
                    objExtRightCount = colExtendedRights.Item(strUserName)

                    If Err.Number <> 0 Then
                        ' reset the error
                        Err.Clear()

                        strUserName = IadsACE.Trustee

                        objPermissions = New UserRightsEntry

                        If Not IsCreateOrDeleteRightPresentInACL Then
                            IsCreateOrDeleteRightPresentInACL = True
                        End If

                        ' set extended rights present flag for the user
                        objPermissions.ExtendedRightPresent = True

                        ' set username in extended right object
                        objPermissions.UserName = IadsACE.Trustee

                        CountCreateOrDeleteRight(objPermissions, IadsACE.AccessMask)

                        ' increment total extended right count
                        objPermissions.ExtendedRightCount = objPermissions.ExtendedRightCount + 1

                        ' Keyed by Trustee, so later ACEs for the same trustee find this entry and
                        ' update it.
                        colExtendedRights.Add(IadsACE.Trustee, objPermissions)
                        objPermissions = Nothing
                    Else
                        If Not IsCreateOrDeleteRightPresentInACL Then
                            IsCreateOrDeleteRightPresentInACL = True
                        End If

                        objExtRightCount.ExtendedRightPresent = True
                        objExtRightCount.UserName = IadsACE.Trustee
                        objExtRightCount.ExtendedRightCount = objExtRightCount.ExtendedRightCount + 1
                        CountCreateOrDeleteRight(objExtRightCount, IadsACE.AccessMask)
                    End If

                    ' reset the error
                    Err.Clear()
                Else
                    ' reset error
                    Err.Clear()

                    ' Same lookup-by-error test for ACEs that carry other masks, which feed only
                    ' the read and write flags.
                    objExtRightCount = colExtendedRights.Item(strUserName)

                    If Err.Number <> 0 Then
                        ' reset the error
                        Err.Clear()

                        strUserName = IadsACE.Trustee

                        objPermissions = New UserRightsEntry

                        objPermissions.UserName = IadsACE.Trustee
                        ' Write is checked only when read is absent, so an entry created with read
                        ' present never has WriteRightPresent set.
                        objPermissions.ReadRightPresent = IsReadRight(IadsACE)
                        If objPermissions.ReadRightPresent = False Then
                            objPermissions.WriteRightPresent = IsWriteRight(IadsACE)
                        End If

                        colExtendedRights.Add(IadsACE.Trustee, objPermissions)
                        objPermissions = Nothing
                    Else
                        ' Once read is True for a trustee, later ACEs no longer affect either flag
                        ' for it.
                        If objExtRightCount.ReadRightPresent = False Then
                            objExtRightCount.ReadRightPresent = IsReadRight(IadsACE)
                        End If
                        If objExtRightCount.ReadRightPresent = False Then
                            If objExtRightCount.WriteRightPresent = False Then
                                objExtRightCount.WriteRightPresent = IsWriteRight(IadsACE)
                            End If
                        End If
                    End If
                End If
            End If
        Next IadsACE

    End Function

    ''' <summary>
    ''' Dictionary.Add raises on a key that is already present. No error trap exists here, so a
    ''' repeated user name reaches the caller. The SID defaults to Nothing.
    ''' </summary>
    Public Sub AddDelegatedRightInfoToCollection(ByRef colDelegatedRights As Generic.Dictionary(Of String, AccountAccessEntry), _
                                                 ByRef strUserName As String, ByRef lngAccessMaskValue As Integer, _
                                                 Optional ByRef strAccountSID As String = Nothing)

        Dim objDelegatedRight As AccountAccessEntry

        objDelegatedRight = New AccountAccessEntry

        objDelegatedRight.AccountName = strUserName
        objDelegatedRight.CumulativeAccessMaskValue = lngAccessMaskValue
        objDelegatedRight.AccountSID = strAccountSID

        colDelegatedRights.Add(strUserName, objDelegatedRight)

        objDelegatedRight = Nothing

    End Sub

    Public Function GetDisplayNameofDN(ByVal strServerNameWithPortNo As String, ByVal strUserName As String, ByVal strPassword As String, ByVal strDNValue As String)
        On Error Resume Next

        Dim strAdminDisplayName As String
        Dim objDNObject As Object = Nothing
        Dim strADspath As String
        Dim varErrorInfo As Object = Nothing

        If Not ISEmpty(strDNValue) Then
            Err.Clear()

            If Left(strDNValue, 7) <> "LDAP://" Then
                strADspath = "LDAP://" & strServerNameWithPortNo & "/" & GetValidDNSegment(strDNValue)
            Else
                strADspath = strDNValue
            End If

            ' ADsOpenObject handles its own errors, so a failed bind shows up here as objDNObject
            ' still being Nothing, and the raw DN is returned.
            Call ADsOpenObject(strADspath, strUserName, strPassword, objDNObject, varErrorInfo)
            If Err.Number = 0 Then
                If Not objDNObject Is Nothing Then
                    'this is the temp group object
                    'if the distinguished name is valid then the display name of the group object is returned from this function
                    strAdminDisplayName = objDNObject.Get("adminDisplayName")
                    If strAdminDisplayName = "" Then
                        strAdminDisplayName = objDNObject.Get("cn")
                    End If
                    If strAdminDisplayName = "" Then
                        strAdminDisplayName = objDNObject.Get("name")
                    End If
                Else
                    strAdminDisplayName = strDNValue
                End If
            Else
                strAdminDisplayName = strDNValue
            End If
            objDNObject = Nothing

            GetDisplayNameofDN = strAdminDisplayName
        End If

    End Function

    ''' <summary>
    ''' Looks up the group by exact Name in tblADGroupEnum and returns the first match's
    ''' distinguishedName, or "" when none matches or any step fails.
    ''' </summary>
    Public Function GetDNForGroupFromDB(ByRef strGroupListDBName As String, _
                                    ByRef strPrimaryGroupName As String) As String
        On Error GoTo err_Handler

        Dim objGrpDB As Object
        Dim objGrpRs As Object
        Dim strDistinguishedName As String

        objGrpDB = Nothing
        objGrpRs = Nothing
        strDistinguishedName = ""

        objGrpDB = CreateObject("ADODB.Connection")
        objGrpDB.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & strGroupListDBName)

        If objGrpDB.state Then
            objGrpRs = CreateObject("ADODB.Recordset")
            ' Cursor type 0 and lock type 1 open a forward-only, read-only recordset, which is
            ' enough to read the first row.
            Call objGrpRs.Open("Select * from tblADGroupEnum where [Name] = " & Quotes(strPrimaryGroupName), objGrpDB, 0, 1)

            If objGrpRs.state Then
                If Not objGrpRs.eof Then
                    strDistinguishedName = objGrpRs.Fields("distinguishedName").value
                End If

                'close the recordset
                objGrpRs.Close()
            End If
            'close objGrpDB
            objGrpDB.Close()
        End If

exit_proc:
        GetDNForGroupFromDB = strDistinguishedName
        'close open connection and recordset
        If objGrpDB.state Then objGrpDB.Close()
        If Not objGrpRs Is Nothing Then
            If objGrpRs.state Then objGrpRs.Close()
        End If
        'clean up
        objGrpDB = Nothing
        objGrpRs = Nothing
        Exit Function

err_Handler:
        Resume exit_proc
    End Function

    ''' <summary>
    ''' Turns a DN into domain.name/container/... form, excluding the object's own first component.
    ''' E.g. "OU=Sales,OU=East,DC=corp,DC=local" gives "corp.local/East".
    ''' </summary>
    Public Function GetActiveDirectoryFolder(ByRef varDistinguishedName As Object) As String

        'Purpose:    Used for AD path migration

        Dim strADPath As String
        Dim i As Integer
        Dim intDCPos As Integer
        Dim intFirstRDNPos As Integer
        Dim strDomainName As String
        Dim strDirectoryPath As String
        Dim strFolderName As String
        Dim strTemp As String
        Dim arrDirectoryPath As String()

        ' A binary compare makes the "DC" search case-sensitive, and it takes the first
        ' occurrence, which should begin the domain part.
        intDCPos = InStr(CStr(varDistinguishedName), "DC", vbBinaryCompare)
        intFirstRDNPos = InStr(CStr(varDistinguishedName), ",", vbBinaryCompare)

        strFolderName = Left(CStr(varDistinguishedName), intFirstRDNPos - 1)
        ' Mid from position 4 drops a three-character prefix such as "OU=" or "CN=".
        strFolderName = Mid(strFolderName, 4)

        strDomainName = Mid(CStr(varDistinguishedName), intDCPos)
        strDomainName = Replace(strDomainName, "DC=", "")
        strDomainName = Replace(strDomainName, ",", ".")

        ' Takes the text between the first comma and the comma before the domain part. In the
        ' example above: start 10, length 18 - 9 - 2 = 7, giving "OU=East". The length is negative
        ' when no component sits between the first one and the DC part, which Mid rejects, so the
        ' DN needs at least one container there.
        strADPath = Mid(CStr(varDistinguishedName), intFirstRDNPos + 1, intDCPos - intFirstRDNPos - 2)

        arrDirectoryPath = Split(strADPath, ",")
        ' DN components run from leaf to root, so the loop walks them backwards to build the path
        ' from root to leaf; the path variable starts as Nothing, which concatenates as "".
        For i = UBound(arrDirectoryPath) To 0 Step -1
            strTemp = Mid(arrDirectoryPath(i), 4)
            strDirectoryPath = strDirectoryPath & "/" & strTemp
        Next

        GetActiveDirectoryFolder = strDomainName & strDirectoryPath
    End Function

End Module
End Namespace
