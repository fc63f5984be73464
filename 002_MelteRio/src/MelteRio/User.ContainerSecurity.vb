' Exports, for every user object (objectCategory person, objectClass user) found under each
' configured target container, database rows describing the access control entries on that user's
' security descriptor. Each target DN and its scope drive a directory enumeration that yields a
' recordset of distinguished names. Each name is then bound on its own, and its GUID, SID,
' canonical name, owner and DACL are read. Rows are appended through an empty recordset opened on
' the report table. Errors are handled inline through On Error Resume Next, with Err.Clear before
' each read so that Err.Number reflects only that read.
Option Strict Off
Option Explicit On
Imports ActiveDirectory


Namespace MelteRio


Partial Public Class User


    ''' <summary>
    ''' Writes nothing back to the caller. Every result lands as rows in the _tableName table of the
    ''' Jet database at pFilePath, and failures go to WriteToLog or SetErrorInfo.
    ''' </summary>
    Private Sub ExportUserPermissions(ByRef pEnumDbPath As String, ByRef pFilePath As String, ByRef pUserName As String)

        ' Any failing statement is skipped and execution continues on the next line, so the method
        ' detects failures only by checking Err.Number right after a call.
        On Error Resume Next


        Dim objConn As Object
        Dim objRS As Object
        Dim objMainRS As Object = Nothing
        Dim objTempRS As Object = Nothing

        objConn = Nothing
        objRS = Nothing

        Dim strFilter As String
        Dim strSearch As String
        Dim aclACEInfos As List(Of AccessControlEntry) 'Allocating memory or class instantiation is not performed at this time.
        ' Passed to both IsCreateOrDeleteRightPresentInACL and AppendAceSecurityInfo for every
        ' user, so its contents accumulate across all objects and targets until the Clear at the
        ' end.
        Dim AllProtSecurityGroupsOnObjectsContainer As Dictionary(Of String, UserRightsEntry)
        Dim counter As Short
        Dim searchScope As Short
        Dim val15 As Object
        Dim row As Object
        Dim adsObject As Object = Nothing 'Holds the reference to the ADs object
        Dim strDN As String
        Dim arrGUID() As Byte
        Dim arrSID() As Byte
        Dim strOwner As String
        Dim acl As Object
        Dim HasRequiredPrivileges As Boolean
        Dim bstrGUID As String
        Dim bstrSID As String
        Dim strCanonical As String
        Dim strName As String
        Dim errObjectRecords As Object = Nothing
        Dim pLDAPStartDN As String

        'Create the filter
        strFilter = "(&(objectCategory=person)(objectClass=user))"
        'In each case the attribute to be filtered on is important and goes in first,
        'followed by the value of the attribute.

        aclACEInfos = New List(Of AccessControlEntry)
        AllProtSecurityGroupsOnObjectsContainer = New Dictionary(Of String, UserRightsEntry)

        ' Sets the dialog header once, before any target is searched, and enables Cancel so the
        ' user can set _stopRequested during the loop.
        Call objProcessingDlg.SetReportDescription("Collecting '" & GetReportCategory(_reportName) & "' report for '" & _domainName & "'")

        Call objProcessingDlg.EnableCancelButton(True)

        'Open the connection
        objConn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & pFilePath)

        'Open the recordset based on the connection previoulsy opened

        If (OpenConnection(objConn, pFilePath)) Then

            ' The condition 1=2 matches no rows, so the recordset opens empty but carries the
            ' table's columns, and it is used only for AddNew and Update.
            strSearch = "Select * from " & _tableName & " where 1=2"

            If (OpenRecordSet(objRS, strSearch, objConn, CursorType.adOpenDynamic, LockType.adLockOptimistic, CursorLocation.adUseServer)) Then

                If Not (IsNothing(TargetNames)) Then


                    ' TargetNames and ScopeLevels are read with the same index, so ScopeLevels
                    ' needs at least as many entries as TargetNames.
                    For counter = 0 To UBound(TargetNames)

                        pLDAPStartDN = "LDAP://" & _hostName & "/" & GetValidDNSegment(CStr(TargetNames(counter)))

                        searchScope = CShort(ScopeLevels(counter))
                        ' A stored scope of 0 is promoted to one-level. For example,
                        ' ScopeLevels(i) = 0 searches with 1, while 2 is passed through unchanged.
                        If searchScope = 0 Then
                            searchScope = 1  ' 1 = LDAP_SCOPE_ONELEVEL. Search one level below the objDN object
                        End If

                        ' Fills objMainRS with a distinguishedName column for each matching user.
                        ' On failure, errObjectRecords holds the error code at index 0 and the
                        ' description at index 1.
                        EnumerateDirectoryPersistAdoRecordset(pLDAPStartDN, UserName, _password, strFilter, searchScope, "distinguishedName", objTempRS, objMainRS, errObjectRecords)

                        If Not (IsNothing(errObjectRecords)) Then
                            If Not (IsNothing(errObjectRecords)) Then
                                Call WriteToLog(errObjectRecords(0), errObjectRecords(1), "User", "GetUserSecurityPermissions: EnumerateDirectory")
                                errObjectRecords = Nothing
                            End If
                        End If
                        If Not (objMainRS Is Nothing) Then

                            ' A nonzero state means the recordset is open. A target whose
                            ' enumeration failed is skipped here without any rows.
                            If (objMainRS.state) Then
                                Do While (_stopRequested = False) And (Not objMainRS.EOF)
                                    ' Messages are pumped only when input is queued, which lets a
                                    ' Cancel click set _stopRequested without slowing every
                                    ' iteration.
                                    If GetInputState() <> 0 Then System.Windows.Forms.Application.DoEvents()

                                    'end UI freeze
                                    strDN = objMainRS("distinguishedName").Value

                                    pLDAPStartDN = "LDAP://" & _hostName & "/" & GetValidDNSegment(strDN)

                                    ' Cleared so that an error left over from the previous object
                                    ' cannot be taken for a failure of this bind.
                                    Err.Clear()

                                    ' Binds with pUserName, while the enumeration above used the
                                    ' UserName member. Both are paired with the same _password.
                                    If ADsOpenObject(pLDAPStartDN, pUserName, _password, adsObject, errObjectRecords) Then

                                        Call objProcessingDlg.SetReportItemDescription("Processing: " & adsObject.name)

                                        Err.Clear()

                                        ' Loads these attributes into the property cache in one
                                        ' request, so the Get calls below read cached values.
                                        ' ntSecurityDescriptor is named explicitly because it is
                                        ' requested here rather than taken from a default load.
                                        adsObject.GetInfoEx(New Object() {"cn", "objectGUID", "objectSID", "canonicalName", "ntSecurityDescriptor"}, 0)

                                        Err.Clear()

                                        val15 = adsObject.Get("ntSecurityDescriptor")

                                        ' When the security descriptor cannot be read, this user
                                        ' contributes no rows at all, although the bind succeeded.
                                        If (Err.Number = 0) Then

                                            Err.Clear()
                                            bstrGUID = String.Empty

                                            ' GUID and SID stay as empty strings when their reads
                                            ' fail. The rows are still written with blank values
                                            ' in those columns.
                                            arrGUID = adsObject.Get("objectGUID")
                                            If (Err.Number = 0) Then
                                                Call GetStringGUID(arrGUID, bstrGUID)
                                                If Not (IsNothing(arrGUID)) Then
                                                    arrGUID = Nothing
                                                End If
                                            Else
                                                ''No handling required.
                                            End If

                                            Err.Clear()
                                            bstrSID = String.Empty
                                            arrSID = adsObject.Get("objectSID")
                                            If (Err.Number = 0) Then
                                                Call GetStringSID(arrSID, bstrSID)
                                                If Not (IsNothing(arrSID)) Then
                                                    arrSID = Nothing
                                                End If
                                            Else
                                                ''No handling required.
                                            End If

                                            Err.Clear()
                                            strCanonical = String.Empty
                                            strCanonical = adsObject.Get("canonicalName")

                                            If (Err.Number <> 0) Then
                                                ''It can very well be that we get an error 0x80072030 (There is no such object on the server.) from the above call
                                                ''to retrieve canonicalName. This happens with certain objects (like system=>program data etc) that FindFirst cannot retrieve.
                                                strCanonical = objMainRS("distinguishedName").Value
                                            End If

                                            ' The owner string comes from the security descriptor,
                                            ' not from a directory attribute, so it is present
                                            ' whenever the descriptor was read.
                                            strOwner = String.Empty
                                            strOwner = val15.Owner

                                            row = val15.DiscretionaryAcl
                                            ' The check result is stored, but rows are written
                                            ' regardless. Its effect here is whatever the call
                                            ' adds to the shared dictionary.
                                            HasRequiredPrivileges = IsCreateOrDeleteRightPresentInACL(row, AllProtSecurityGroupsOnObjectsContainer)

                                            For Each acl In row
                                                Call AppendAceSecurityInfo(acl, aclACEInfos, AllProtSecurityGroupsOnObjectsContainer)

                                                'if we do not get a CN from CName, then pick common name of the bound object.
                                                strName = String.Empty

                                                ' Re-read for each ACE. When cn is empty, the bound
                                                ' object's name property is used instead.
                                                strName = Trim(adsObject.Get("cn"))

                                                If (ISEmpty(strName)) Then
                                                    Err.Clear()
                                                    strName = adsObject.name
                                                End If

                                                ' Drains the list front to back, turning each entry
                                                ' into one row and then removing it. The list is
                                                ' therefore empty before the next ACE is appended,
                                                ' and entries never carry over between users.
                                                Do While aclACEInfos.Count > 0

                                                    Err.Clear()

                                                    ' Each row repeats every object-level column next to
                                                    ' one entry's account, type, permissions,
                                                    ' inheritance and scope.
                                                    Call objRS.AddNew()

                                                    objRS("Object Name") = strName
                                                    objRS("Object GUID") = bstrGUID
                                                    objRS("Object SID") = bstrSID
                                                    objRS("Fully qualified domain name of object") = strCanonical
                                                    objRS("Object Type") = "User"
                                                    objRS("DomainName") = _domainName
                                                    objRS("HostName") = _hostName
                                                    objRS("TargetHostName") = _targetHostName
                                                    objRS("Owner") = strOwner
                                                    objRS("Name") = aclACEInfos.Item(0).AccountName
                                                    objRS("Type") = aclACEInfos.Item(0).ACEType
                                                    objRS("Permissions") = aclACEInfos.Item(0).Permission
                                                    objRS("Inherited") = aclACEInfos.Item(0).InheritedAce
                                                    objRS("Apply To") = aclACEInfos.Item(0).ObjectNameToWhichACEApplies

                                                    Call objRS.Update()

                                                    ' A failed Update is logged, and CancelUpdate
                                                    ' discards the pending row so the next AddNew starts
                                                    ' clean. The entry is still removed below, so a
                                                    ' failing row cannot make the loop repeat forever.
                                                    If (Err.Number <> 0) Then
                                                        Call WriteToLog(Err.Number, Err.Description, "User", GetReportCategory(_reportName))
                                                        Call objRS.CancelUpdate()
                                                    End If

                                                    Err.Clear()

                                                    aclACEInfos.RemoveAt(0)

                                                Loop

                                            Next 'for each

                                        End If

                                    Else
                                        ' Records the bind failure against this DN using the code
                                        ' and description returned by ADsOpenObject.
                                        Call SetErrorInfo(_errorSource, Me._hostName, Me._hostName, _reportName, "Bind to: " & pLDAPStartDN, CInt(errObjectRecords(0)), errObjectRecords(1), "User", GetReportCategory(_reportName))

                                        ' A critical code abandons the remaining users of this
                                        ' target only. The For loop still moves on to the next
                                        ' target name.
                                        If IsCriticalErrorCode(errObjectRecords(0)) Then
                                            Exit Do
                                        End If
                                        If Not (IsNothing(errObjectRecords)) Then
                                            errObjectRecords = Nothing
                                        End If
                                    End If

                                    ' Reached after both a successful and a failed bind, so a
                                    ' single bad object does not stop the enumeration.
                                    objMainRS.MoveNext()

                                Loop

                                ' Closed per target so that the next enumeration call starts with
                                ' no open recordset from the previous one.
                                If Not (objMainRS Is Nothing) Then
                                    Call CloseRecordset(objMainRS, True)
                                End If
                                If Not (objTempRS Is Nothing) Then
                                    Call CloseConnection(objTempRS)
                                End If
                            End If

                        End If
                    Next

                End If

            End If

        End If

        'Clean up

        Call AllProtSecurityGroupsOnObjectsContainer.Clear()

        ' Repeated here to cover paths that never reached the per-target close, such as a failed
        ' connection or recordset open.
        Call CloseRecordset(objMainRS, True)
        Call CloseConnection(objTempRS)

        Call CloseRecordset(objRS, True)
        Call CloseConnection(objConn)

        If Not (IsNothing(errObjectRecords)) Then
            errObjectRecords = Nothing
        End If

        If Not (IsNothing(arrGUID)) Then
            arrGUID = Nothing
        End If

        If Not (IsNothing(arrSID)) Then
            arrSID = Nothing
        End If

        ' The list and the bound object are released after every connection is closed. The last
        ' user's bound object stays referenced until this point.
        aclACEInfos = Nothing

        adsObject = Nothing

    End Sub


End Class

End Namespace
