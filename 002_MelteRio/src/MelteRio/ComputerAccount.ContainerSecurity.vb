' Builds a per-computer permission report: for each configured container it searches the directory
' for computer objects, binds to each one, reads its security descriptor, and appends one output
' row per entry that CollectAceSecurityInfo produces from the object's access list. Control passes
' through three nested loops: containers, then search results, then access entries. The loops
' share the fields _containerDnList, _containerEnumLevel, _hostName, _domainName and
' _cancelRequested. The report database and its table must open first, or nothing is collected.
' Errors do not raise; they are read from Err or from the errorInfo pair after each call.
Imports System.ComponentModel
Imports System.Security.Principal
Imports Microsoft.Win32
Imports ActiveDirectory


Namespace MelteRio
Partial Public Class ComputerAccount

#Region "Variables (Properties)"
    'used internally
#End Region

    Private Sub ExportComputerPermissions(ByRef enumDbName As String, ByRef reportDbName As String, ByRef accountName As String)
        ' Because failing statements fall through silently, the code calls Err.Clear just before
        ' each risky call, so the Err.Number check that follows reflects only that call.
        On Error Resume Next


        Dim acl, ace, securityDescriptor As Object : Dim hasCreateOrDeleteRight As Boolean : Dim userRights As Dictionary(Of String, UserRightsEntry) : Dim aceEntries As List(Of AccessControlEntry)
        Dim searchScope, index As Short : Dim searchConnection, dbConnection As Object : Dim adsObject As Object : Dim searchRecordset, outputRecordset As Object
        Dim ldapPath, distinguishedName, canonicalName, ldapFilter, commonName, ownerName, sql As String : Dim errorInfo As Object

        adsObject = Nothing : searchConnection = Nothing : searchRecordset = Nothing : dbConnection = Nothing : outputRecordset = Nothing : errorInfo = Nothing
        ldapFilter = "(objectCategory=Computer)"
        aceEntries = New List(Of AccessControlEntry)
        userRights = New Dictionary(Of String, UserRightsEntry)

        Me.objProcessingDlg.SetReportDescription("Collecting '" + Me.GetReportTitle(_reportName) + "' report for '" + _domainName + "'")
        objProcessingDlg.EnableCancelButton(True)
        If DirectoryUtilities.OpenConnection(dbConnection, reportDbName) = True Then
            ' The always-false condition returns no rows, only the table's columns, so this
            ' recordset is used purely to append new rows.
            sql = "Select * from " + _tableName + " where 1=2"
            If DirectoryUtilities.OpenRecordSet(outputRecordset, sql, dbConnection, DirectoryConstants.CursorType.adOpenDynamic, DirectoryConstants.LockType.adLockOptimistic, DirectoryConstants.CursorLocation.adUseServer) = True Then
                If IsNothing(_containerDnList) = False Then
                    For index = 0 To UBound(_containerDnList)
                        ldapPath = "LDAP://" + _hostName + "/" + DirectoryUtilities.GetValidDNSegment(_containerDnList(index))
                        ' _containerEnumLevel is read with the same index as _containerDnList, so
                        ' both must hold the same number of items.
                        searchScope = _containerEnumLevel(index)
                        ' A stored level of 0 is searched with scope 1 instead, so a zero entry in
                        ' _containerEnumLevel does not give a base-only search.
                        If searchScope = 0 Then searchScope = 1
                        ' Only distinguishedName is requested. The objects are rebound one by one
                        ' below to read their security data. Failures come back in errorInfo, with
                        ' the number at index 0 and the description at index 1.
                        DirectoryUtilities.EnumerateDirectoryPersistAdoRecordset(ldapPath, _userName, _password, ldapFilter, CType(searchScope, DirectoryConstants.SearchScope2), "distinguishedName", searchConnection, searchRecordset, errorInfo)

                        ' A failed search is logged and cleared, and the container is not skipped
                        ' outright; searchRecordset is still checked below in case it holds
                        ' results.
                        If IsNothing(errorInfo) = False Then

                            If IsNothing(errorInfo) = False Then
                                DirectoryUtilities.WriteToLog(errorInfo(0), errorInfo(1), "ComputerAccount", "GetComputerSecurityPermissions: EnumerateDirectory")
                                errorInfo = Nothing
                            End If
                        End If

                        If (Not searchRecordset Is Nothing) Then
                            If (searchRecordset.state) Then
                                ' The cancel flag is tested before every result row, so a cancel
                                ' takes effect between objects rather than in the middle of
                                ' writing one.
                                Do While Not _cancelRequested And Not searchRecordset.EOF
                                    ' Window messages are pumped only when input is waiting, which
                                    ' keeps the processing dialog responsive during long
                                    ' enumerations.
                                    If DirectoryConstants.GetInputState() <> 0 Then System.Windows.Forms.Application.DoEvents()
                                    distinguishedName = searchRecordset("distinguishedName").Value
                                    ldapPath = "LDAP://" + _hostName + "/" + DirectoryUtilities.GetValidDNSegment(distinguishedName)
                                    Err.Clear()
                                    If DirectoryUtilities.ADsOpenObject(ldapPath, accountName, _password, adsObject, errorInfo) = True Then
                                        Me.objProcessingDlg.SetReportItemDescription("Processing: " & adsObject.name)
                                        Err.Clear()
                                        ' Loads cn, canonicalName and the security descriptor into
                                        ' the object's property cache in one request, before the
                                        ' individual Get calls.
                                        adsObject.GetInfoEx(New Object() {"cn", "canonicalName", "ntSecurityDescriptor"}, &H0)
                                        Err.Clear()
                                        securityDescriptor = adsObject.Get("ntSecurityDescriptor")
                                        ' Rows are written for an object only when its security
                                        ' descriptor could be read; otherwise the object is
                                        ' skipped silently.
                                        If Err.Number = 0 Then
                                            Err.Clear()
                                            ' The variable is reset before each read, so a failed
                                            ' read cannot leave the previous object's value in
                                            ' this object's rows. The same applies to ownerName
                                            ' and commonName.
                                            canonicalName = ""
                                            canonicalName = adsObject.Get("canonicalName")
                                            ' If the canonical name cannot be read, the
                                            ' distinguished name fills the same report column.
                                            If Err.Number <> 0 Then canonicalName = searchRecordset("distinguishedName").Value
                                            ownerName = ""
                                            ownerName = securityDescriptor.Owner
                                            acl = securityDescriptor.DiscretionaryAcl
                                            hasCreateOrDeleteRight = DirectoryUtilities.IsCreateOrDeleteRightPresentInACL(acl, userRights)
                                            For Each ace In acl

                                                CollectAceSecurityInfo(ace, aceEntries, userRights)
                                                Err.Clear()
                                                commonName = ""
                                                commonName = adsObject.Get("cn")
                                                ' An empty cn falls back to the object's ADSI name.
                                                If DirectoryUtilities.ISEmpty(commonName) = True Then
                                                    Err.Clear()
                                                    commonName = adsObject.name
                                                End If
                                                ' Entries are written from the front of the list and
                                                ' removed one at a time until it is empty. The list
                                                ' therefore starts empty for every access entry, and
                                                ' nothing carries over to the next entry or object.
                                                Do While aceEntries.Count > 0
                                                    Err.Clear()
                                                    outputRecordset.AddNew()
                                                    outputRecordset("Object Name") = commonName
                                                    outputRecordset("Fully qualified domain name of object") = canonicalName
                                                    outputRecordset("Object Type") = "Computer"
                                                    outputRecordset("DomainName") = _domainName
                                                    outputRecordset("HostName") = _hostName
                                                    outputRecordset("Owner") = ownerName
                                                    outputRecordset("Name") = aceEntries(0).AccountName
                                                    outputRecordset("Type") = aceEntries(0).ACEType
                                                    outputRecordset("Permissions") = aceEntries(0).Permission
                                                    outputRecordset("Inherited") = aceEntries(0).InheritedAce
                                                    outputRecordset("Inherited") = aceEntries(0).InheritedAce
                                                    outputRecordset("Apply To") = aceEntries(0).ObjectNameToWhichACEApplies
                                                    outputRecordset.Update()

                                                    ' Any error from the field assignments or Update is
                                                    ' logged, and the pending row is cancelled so that
                                                    ' it is not left half-filled in edit mode.
                                                    If (Err.Number <> 0) Then
                                                        DirectoryUtilities.WriteToLog(Err.Number, Err.Description, "ComputerAccount", Me.GetReportTitle(_reportName))
                                                        outputRecordset.CancelUpdate()
                                                    End If
                                                    Err.Clear()
                                                    aceEntries.RemoveAt(0)
                                                Loop
                                            Next
                                        End If
                                    Else
                                        ' A failed bind is recorded against the host and report,
                                        ' and errorInfo still holds the bind error for the checks
                                        ' that follow.
                                        DirectoryUtilities.SetErrorInfo(_errorSource, _hostName, _hostName, _reportName, "Bind to: " + ldapPath, errorInfo(0), errorInfo(1), "ComputerAccount", Me.GetReportTitle(_reportName))
                                        ' A critical error ends only the result loop for the
                                        ' current container. Execution then continues at the close
                                        ' calls below and moves on to the next container.
                                        If DirectoryUtilities.IsCriticalErrorCode(errorInfo(0)) = True Then
                                            Exit Do
                                        Else
                                            If IsNothing(errorInfo) = False Then
                                                errorInfo = Nothing
                                            End If
                                        End If
                                    End If
                                    ' Runs after both successful and failed non-critical binds, so
                                    ' one unreadable object does not stop the enumeration.
                                    searchRecordset.MoveNext()
                                Loop

                                ' The search is closed for each container, so the next container's
                                ' enumeration starts with fresh variables.
                                If (Not searchRecordset Is Nothing) Then Call DirectoryUtilities.CloseRecordset(searchRecordset, True)
                                If (Not searchConnection Is Nothing) Then Call DirectoryUtilities.CloseConnection(searchConnection)
                            End If
                        End If
                    Next
                End If
            End If
        End If
        ' This cleanup runs on every path, including when the report database or its output
        ' recordset failed to open.
        userRights.Clear()
        Call DirectoryUtilities.CloseRecordset(searchRecordset, True)
        Call DirectoryUtilities.CloseConnection(searchConnection)
        Call DirectoryUtilities.CloseRecordset(outputRecordset, True)
        Call DirectoryUtilities.CloseConnection(dbConnection)
        If IsNothing(errorInfo) = False Then errorInfo = Nothing
        aceEntries = Nothing : adsObject = Nothing
    End Sub

End Class
End Namespace
