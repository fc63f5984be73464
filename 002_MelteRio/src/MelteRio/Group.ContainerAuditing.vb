' Audits the system (auditing) ACLs of directory groups and writes one report row for each entry
' those ACLs produce. A second path hands group collection to an external COM component instead.
' CollectGroupAudit walks each configured container and enumerates its groups by distinguished
' name. It binds to each group, loads the group's security descriptor, and turns every SACL entry
' into rows through DescribeAce and a list that is drained after each entry. Both methods use the
' class's connection fields and the processing dialog, which shows progress and offers a cancel
' button. Errors are handled through Err checks rather than exceptions, so each tested step is
' preceded by Err.Clear.
Imports ActiveDirectory

Namespace MelteRio
Partial Public Class Group

    ''' <summary>
    ''' Writes rows into _tableName through an empty recordset opened on pReportDbName. A container
    ''' whose enumeration fails is logged and passed over. A group that fails to bind, or whose
    ''' descriptor cannot be loaded, adds no rows.
    ''' </summary>
    Private Sub CollectGroupAudit(ByRef pEnumDbName As String, ByRef pReportDbName As String, ByRef pUserName As String)

        ' With Resume Next, a failing statement is skipped silently, so every later Err.Number
        ' test is only meaningful because Err.Clear runs just before the step being tested.
        On Error Resume Next

        Dim ACEObj As Object
        Dim ObjSecurityDescriptor As Object
        Dim ADsObject As Object
        Dim adoADsPathsConnection As Object
        Dim adoADSPathsRecordset As Object
        Dim adoRecordset As Object
        Dim adoConnection As Object
        Dim strSearchFilter As String
        Dim strLDAPPath As String
        Dim intScope As Short
        Dim intContainer As Short
        Dim strADsPath As String
        Dim ObjDistinguishedName As String
        Dim strCanonicalName As String
        Dim strObjectName As String
        Dim strSQLQuery As String
        Dim strObjectGUID As String
        Dim strObjectSID As String
        Dim bCreateOrDeleteRightPresent As Boolean
        Dim ObjectGUID() As Byte
        Dim ObjectSID() As Byte
        Dim objSystemAcl As Object
        Dim varErrorInfo As Object
        Dim ObjectNameTrusteeHashTab As Dictionary(Of String, UserRightsEntry)
        Dim ObjectGroupOwner As String
        Dim ObjEffectivePermissions As List(Of AccessControlEntry)


        varErrorInfo = Nothing
        adoConnection = Nothing
        adoRecordset = Nothing


        strSearchFilter = "(objectCategory=group)"
        ' The list is filled by DescribeAce and emptied after each ACE. The dictionary is shared
        ' by every group in every container until it is cleared at the end.
        ObjEffectivePermissions = New List(Of AccessControlEntry)
        ObjectNameTrusteeHashTab = New Dictionary(Of String, UserRightsEntry)

        objProcessingDlg.SetReportDescription("Collecting '" & GetReportName(_reportName) & "' report for '" & _domainName & "'")
        objProcessingDlg.EnableCancelButton(True)

        If DirectoryUtilities.OpenConnection(adoConnection, pReportDbName) Then

            ' The always-false condition returns no rows, giving a recordset with the table's
            ' columns that is used only for AddNew.
            strSQLQuery = "Select * from " & _tableName & " where 1=2"

            ' A dynamic, optimistically locked, server-side cursor is opened so that AddNew and
            ' Update can write to the table.
            If DirectoryUtilities.OpenRecordSet(adoRecordset, strSQLQuery, adoConnection, DirectoryConstants.CursorType.adOpenDynamic, DirectoryConstants.LockType.adLockOptimistic, DirectoryConstants.CursorLocation.adUseServer) Then

                If Not IsNothing(_containerDnList) Then

                    ' _accessLevels is read with the same index, so it needs an entry for every
                    ' container in _containerDnList.
                    For intContainer = 0 To CShort(UBound(_containerDnList, 1))

                        strLDAPPath = "LDAP://" & _targetHost & "/" & DirectoryUtilities.GetValidDNSegment(_containerDnList(intContainer))
                        intScope = CShort(_accessLevels(intContainer))

                        ' A container listed with access level 0 is still searched at scope 1. Any
                        ' nonzero level, for example 2, passes through unchanged.
                        If intScope = 0 Then
                            intScope = 1 'make default value to retrieve one level only the base domains.
                        End If

                        'IMPORTANT : WE DON'T CONTROL FOR FALSE BECAUSE ALWAYS SEARCHING AT LEAST ONE LEVEL.
                        DirectoryUtilities.EnumerateDirectoryPersistAdoRecordset(strLDAPPath, _userName2, _password, strSearchFilter, CType(intScope, DirectoryConstants.SearchScope2), "distinguishedName", adoADsPathsConnection, adoADSPathsRecordset, varErrorInfo)

                        ' varErrorInfo(0) holds an error code and varErrorInfo(1) its text.
                        ' Clearing it here stops a stale enumeration error from being reported
                        ' again on a later bind failure.
                        If Not IsNothing(varErrorInfo) Then
                            If Not IsNothing(varErrorInfo) Then
                                DirectoryUtilities.WriteToLog(varErrorInfo(0), varErrorInfo(1), "Group", "GetComputerAuditingPermissions: EnumerateDirectory")
                                varErrorInfo = Nothing
                            End If

                        End If

                        ' An enumeration that failed can leave the recordset Nothing or closed
                        ' (State 0). Either case skips the container.
                        If adoADSPathsRecordset IsNot Nothing Then

                            If adoADSPathsRecordset.state Then

                                ' Cancel is checked once per group, so it takes effect between
                                ' groups. Remaining containers are still enumerated, but their Do
                                ' loops stop at once.
                                Do While (Not _cancelRequested) And (Not adoADSPathsRecordset.EOF)

                                    ' Messages are pumped only when input is pending, which keeps
                                    ' the dialog and its cancel button responsive during long
                                    ' scans.
                                    If DirectoryConstants.GetInputState() <> 0 Then
                                        System.Windows.Forms.Application.DoEvents()
                                    End If

                                    ObjDistinguishedName = CStr(adoADSPathsRecordset("distinguishedName").Value)

                                    strADsPath = "LDAP://" & _targetHost & "/" & DirectoryUtilities.GetValidDNSegment(ObjDistinguishedName)

                                    ' A leftover error from the previous group must not be read as
                                    ' this bind's outcome.
                                    Err.Clear()

                                    If DirectoryUtilities.ADsOpenObject(strADsPath, _userName2, _password, ADsObject, varErrorInfo) Then

                                        objProcessingDlg.SetReportItemDescription("Processing: " & ADsObject.name)

                                        'STORED AS SIDs therefore excludes FQN and Name auditing records...

                                        Err.Clear()
                                        ' The mask selects which parts of ntSecurityDescriptor the
                                        ' next load returns. Without the SACL flag, SystemAcl
                                        ' would not be retrieved. Errors here are cleared and not
                                        ' tested.
                                        ADsObject.SetOption(DirectoryConstants.AdsOption.ADS_OPTION_SECURITY_MASK, DirectoryConstants.SecurityInformation.ADS_SECURITY_INFO_OWNER Or DirectoryConstants.SecurityInformation.ADS_SECURITY_INFO_GROUP Or DirectoryConstants.SecurityInformation.ADS_SECURITY_INFO_DACL Or DirectoryConstants.SecurityInformation.ADS_SECURITY_INFO_SACL)

                                        Err.Clear()
                                        ' Loads all five attributes into the property cache in one
                                        ' call, so the Get calls below read from that cache.
                                        ADsObject.GetInfoEx(New Object() {"cn", "objectGUID", "objectSID", "canonicalName", "ntSecurityDescriptor"}, 0)
                                        ObjSecurityDescriptor = ADsObject.Get("ntSecurityDescriptor") 'OBJECT BY VALUE RETURNED BY ADsObject.Get method therefore no problems of lifetime 

                                        ' This tests only GetInfoEx and the descriptor Get. If
                                        ' either failed, the group is skipped and writes no rows.
                                        If Err.Number = 0 Then

                                            Err.Clear()
                                            strObjectGUID = String.Empty

                                            ' If the conversion fails, the GUID string stays as
                                            ' reset above and the rows are still written.
                                            ObjectGUID = CType(ADsObject.Get("objectGUID"), Byte())

                                            If Err.Number = 0 Then
                                                DirectoryUtilities.GetStringGUID(ObjectGUID, strObjectGUID)

                                                If Not IsNothing(ObjectGUID) Then
                                                    ObjectGUID = Nothing
                                                End If

                                            End If


                                            Err.Clear()
                                            strObjectSID = String.Empty

                                            ObjectSID = CType(ADsObject.Get("objectSID"), Byte())

                                            If Err.Number = 0 Then
                                                DirectoryUtilities.GetStringSID(ObjectSID, strObjectSID)

                                                If Not IsNothing(ObjectSID) Then
                                                    ObjectSID = Nothing
                                                End If

                                            End If

                                            Err.Clear()
                                            strCanonicalName = String.Empty

                                            ' If canonicalName is unavailable, the enumerated
                                            ' distinguished name is stored in the same column
                                            ' instead.
                                            strCanonicalName = CStr(ADsObject.Get("canonicalName"))

                                            If Err.Number <> 0 Then

                                                strCanonicalName = CStr(adoADSPathsRecordset("distinguishedName").Value)

                                            End If

                                            ObjectGroupOwner = String.Empty
                                            ' No Err test follows, so an unreadable owner leaves
                                            ' the value as reset just above.
                                            ObjectGroupOwner = CStr(ObjSecurityDescriptor.Owner)

                                            objSystemAcl = ObjSecurityDescriptor.SystemAcl
                                            bCreateOrDeleteRightPresent = DirectoryUtilities.IsCreateOrDeleteRightPresentInACL(objSystemAcl, ObjectNameTrusteeHashTab)

                                            ' Only SACL entries are reported. The DACL is
                                            ' requested in the mask but never read here.
                                            For Each ACEObj In objSystemAcl

                                                DescribeAce(ACEObj, ObjEffectivePermissions, ObjectNameTrusteeHashTab)

                                                Err.Clear()
                                                strObjectName = String.Empty
                                                ' The name is re-read for each ACE. When
                                                ' DirectoryUtilities.ISEmpty reports cn as empty,
                                                ' the ADSI name property is used instead.
                                                strObjectName = Trim(ADsObject.Get("cn"))

                                                If DirectoryUtilities.ISEmpty(strObjectName) Then

                                                    Err.Clear()
                                                    strObjectName = ADsObject.name

                                                End If

                                                ' Every entry DescribeAce left in the list becomes
                                                ' one row carrying the same object columns. For
                                                ' example, two entries give two rows, after which
                                                ' the list is empty for the next ACE.
                                                While ObjEffectivePermissions.Count > 0

                                                    Err.Clear()

                                                    adoRecordset.AddNew()

                                                    adoRecordset("Object Name") = strObjectName
                                                    adoRecordset("Object GUID") = strObjectGUID
                                                    adoRecordset("Object SID") = strObjectSID
                                                    adoRecordset("Fully qualified domain name of object") = strCanonicalName
                                                    adoRecordset("Object Type") = "Group"
                                                    adoRecordset("DomainName") = _domainName
                                                    adoRecordset("HostName") = _hostName
                                                    adoRecordset("TargetHostName") = _targetHost
                                                    adoRecordset("Owner") = ObjectGroupOwner 'added 26-04-2012
                                                    adoRecordset("Name") = ObjEffectivePermissions(0).AccountName
                                                    adoRecordset("Type") = ObjEffectivePermissions(0).ACEType
                                                    adoRecordset("Permissions") = ObjEffectivePermissions(0).Permission
                                                    adoRecordset("Inherited") = ObjEffectivePermissions(0).InheritedAce
                                                    adoRecordset("Apply To") = ObjEffectivePermissions(0).ObjectNameToWhichACEApplies
                                                    adoRecordset.Update()

                                                    ' Err was cleared at the start of the iteration, so
                                                    ' this test covers any field assignment as well as
                                                    ' Update. CancelUpdate discards the pending row so
                                                    ' that the next AddNew starts clean.
                                                    If Err.Number <> 0 Then

                                                        DirectoryUtilities.WriteToLog(Err.Number, Err.Description, "Group", GetReportName(_reportName))
                                                        adoRecordset.CancelUpdate()

                                                    End If

                                                    Err.Clear()
                                                    ' Clearing first keeps a row error from carrying
                                                    ' over. Removing index 0 shrinks the count, which is
                                                    ' what ends the While loop.
                                                    ObjEffectivePermissions.RemoveAt(0) 'REMOVES FIRST ELEMENT AND SHIFTS THE REST ONE POSITION UP.

                                                End While

                                            Next ACEObj

                                        End If

                                    Else 'BIND IS FAILED

                                        ' ADsOpenObject filled varErrorInfo with the code and text
                                        ' that are passed on here.
                                        DirectoryUtilities.SetErrorInfo(_errorSource, _hostName, _targetHost, _reportName, "Bind to: " & strADsPath, varErrorInfo(0), varErrorInfo(1), "Group", GetReportName(_reportName))

                                        ' A critical code abandons the rest of this container's
                                        ' groups. The For loop still moves on to the next
                                        ' container.
                                        If DirectoryUtilities.IsCriticalErrorCode(varErrorInfo(0)) Then

                                            Exit Do

                                        End If

                                        'THIS IS INFORMATIONAL NO INFORMATION RETRIEVED
                                        If Not IsNothing(varErrorInfo) Then
                                            varErrorInfo = Nothing
                                        End If

                                    End If

                                    ' MoveNext runs after both a successful group and a
                                    ' non-critical bind failure. Without it, the same record would
                                    ' be processed forever.
                                    adoADSPathsRecordset.MoveNext()

                                Loop  'EOF - adoADSPATHSRecordset

                                ' Releases the enumeration handles before the next container
                                ' reuses the same variables.
                                If adoADSPathsRecordset IsNot Nothing Then

                                    DirectoryUtilities.CloseRecordset(adoADSPathsRecordset, True)

                                End If

                                If adoADsPathsConnection IsNot Nothing Then
                                    DirectoryUtilities.CloseConnection(adoADsPathsConnection)
                                End If

                            End If

                        End If

                    Next intContainer

                End If

            End If

        End If

        ' Entries gathered across all containers are kept only until here.
        ObjectNameTrusteeHashTab.Clear()
        'RELEASE 
        If Not IsNothing(varErrorInfo) Then
            varErrorInfo = Nothing
        End If

        ' Closes every handle whichever branches ran above, including when the connection or
        ' recordset never opened.
        DirectoryUtilities.CloseRecordset(adoADSPathsRecordset, True)

        DirectoryUtilities.CloseConnection(adoADsPathsConnection)

        DirectoryUtilities.CloseRecordset(adoRecordset, True)

        DirectoryUtilities.CloseConnection(adoConnection)

        If Not IsNothing(ObjectGUID) Then
            ObjectGUID = Nothing
        End If

        If Not IsNothing(ObjectSID) Then
            ObjectSID = Nothing
        End If

        ObjEffectivePermissions = Nothing
        ADsObject = Nothing

    End Sub

    ''' <summary>
    ''' Does no directory work itself. It passes the processing dialog's window handles to a COM
    ''' component, which collects the group report and drives the dialog's labels and cancel button
    ''' directly.
    ''' </summary>
    Private Sub RetrieveGroupInfo(ByVal strReportDbName As String, ByVal strUserName As String)
        On Error GoTo TreatControlError

        Dim CancelDlgHandle As Integer
        Dim CancelButtonHandle As Integer
        Dim ReportNameTextIndicatorControl As Integer
        Dim ReportItemTextIndicatorControl As Integer

        Dim ADInfoObj As Object

        ' These raw window handles are how the external component reaches the dialog's labels and
        ' cancel button.
        CancelDlgHandle = objProcessingDlg.GetCancelDialogHWND()
        CancelButtonHandle = objProcessingDlg.GetCancelButtonHWND()
        ReportNameTextIndicatorControl = objProcessingDlg.GetReportNameIndicatorHWND()
        ReportItemTextIndicatorControl = objProcessingDlg.GetReportItemIndicatorHWND()

        ' Late-bound creation by ProgID. If the class is not registered, control jumps to
        ' TreatControlError.
        ADInfoObj = CreateObject("EVRENO60Support.ADInfo")

        ADInfoObj.ErrorLogFileName = _errorLogFile

        ' The connection fields and DatabaseFilePath pass the target and output location. The four
        ' handles passed after them let the component report progress and detect cancel.
        ADInfoObj.GetADGroupInfo(_hostName, _domainName, _userName, _password, _reportName, _className, _
        DatabaseFilePath, CancelDlgHandle, ReportNameTextIndicatorControl, ReportItemTextIndicatorControl, CancelButtonHandle)



' Reached both on normal completion and through Resume, so the COM object is released on either
' path.
TerminateTasks:
        ADInfoObj = Nothing
        Exit Sub

TreatControlError:

        DirectoryUtilities.WriteToLog(Err.Number, Err.Description, "Group", "GetGroupDeletedObjects")
        ' Resume clears the error state and continues at the shared release code.
        Resume TerminateTasks

    End Sub

End Class
End Namespace
