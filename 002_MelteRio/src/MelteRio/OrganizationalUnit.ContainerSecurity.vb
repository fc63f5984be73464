' Builds a report of organizational unit permissions: each OU found under the configured base
' containers is bound, its owner and access list are read, and one report row is written per
' access entry. Progress and cancel go through the class-level processing dialog, and errors are
' logged through DirectoryUtilities. The report table is reached through an ADO recordset opened
' once for the whole run. A trustee dictionary and a pending-entry list are shared across all OUs
' for the length of the call. Errors are absorbed by On Error Resume Next and checked through Err
' at chosen points.
Imports ActiveDirectory
Imports System.Windows.Forms

Namespace MelteRio
Partial Public Class OrganizationalUnit
#Region "Variables"

    'Class level Processing Dialog

#End Region

    ''' <summary>
    ''' Writes permission rows into _tableName of the strReportDbName database. The directory search
    ''' authenticates with _userName, but each OU is bound with the strUserName argument.
    ''' </summary>
    Private Sub CollectOuPermissions(ByRef strEnumDbName As String, ByRef strReportDbName As String, ByRef strUserName As String)
        ' Every failing statement falls through to the next one, so the Err.Clear calls below must
        ' come right before each step whose Err.Number is checked afterwards.
        On Error Resume Next

        Dim aceItem As Object
        Dim Normalacl As Object
        Dim objSDInfo As Object = Nothing
        Dim objSecurityDescriptor As Object

        Dim blnACLHasCreateDeleteRight As Boolean
        ' Filled while OUs are processed and cleared only once at the end, so its entries build up
        ' across every OU and container in the call.
        Dim dictTrustee As Dictionary(Of String, UserRightsEntry)
        ' Holds entries produced for one ACE until the inner loop writes them out and drains it.
        Dim objAceList As List(Of AccessControlEntry)

        Dim lngErrorNumber As Short
        Dim durOUList As Short

        Dim objSearchConn As Object = Nothing
        Dim objConn As Object
        Dim colSecurityDescriptors As Object = Nothing
        objConn = Nothing
        Dim objRecordSet As Object = Nothing

        Dim strADsPath As String
        Dim strCanonicalName As String
        Dim strLDAPQuery As String
        Dim strOUName As String
        Dim strDistinguishedName As String
        Dim strOwner As String
        Dim strSQL As String

        Dim contObjs As Object = Nothing
        Dim blnClose As Boolean

        strLDAPQuery = "(objectCategory=organizationalUnit)"
        objAceList = New List(Of AccessControlEntry)
        dictTrustee = New Dictionary(Of String, UserRightsEntry)

        Call objProcessingDlg.SetReportDescription("Collecting '" & _reportName & "' report for '" & _domainName & "'")

        Call objProcessingDlg.EnableCancelButton(True)

        'Open recordsets to hold the report
        If DirectoryUtilities.OpenConnection(objConn, strReportDbName) Then
            ' The condition matches no rows, so the recordset opens empty and is used only to add
            ' new rows against the table's columns.
            strSQL = "Select * from " & _tableName & " where 1=2"

            If DirectoryUtilities.OpenRecordSet(objRecordSet, strSQL, objConn, DirectoryConstants.CursorType.adOpenDynamic, DirectoryConstants.LockType.adLockOptimistic, DirectoryConstants.CursorLocation.adUseServer) Then
                'get the list of base ous to get the permission
                If IsNothing(_containerDnList) = False Then
                    ' Each base container is searched on its own; its level comes from
                    ' _containerEnumLevel at the same index.
                    For durOUList = 0 To UBound(_containerDnList)

                        strADsPath = "LDAP://" & _hostName & "/" & DirectoryUtilities.GetValidDNSegment(_containerDnList(durOUList))
                        lngErrorNumber = _containerEnumLevel(durOUList)

                        ' Returns a search connection and a recordset with a distinguishedName
                        ' column, or sets contObjs when it fails.
                        Call DirectoryUtilities.EnumerateDirectoryPersistAdoRecordset(strADsPath, _userName, _password, strLDAPQuery, lngErrorNumber, "distinguishedName", objSearchConn, colSecurityDescriptors, contObjs)

                        If IsNothing(contObjs) = False Then

                            If IsNothing(contObjs) = False Then
                                ' Items 0 and 1 are passed in the same places as Err.Number and
                                ' Err.Description elsewhere, so the search failure is logged and
                                ' the code goes on.
                                Call DirectoryUtilities.WriteToLog(contObjs(0), contObjs(1), "OrganizationalUnit", "GetSecurityPermissions: EnumerateDirectory")
                                contObjs = Nothing
                            End If
                        End If

                        If colSecurityDescriptors IsNot Nothing Then

                            ' A nonzero State means the result recordset is open; otherwise this
                            ' container adds no rows.
                            If colSecurityDescriptors.state Then

                                ' The cancel flag is checked before each OU, so a cancel stops
                                ' between OUs and keeps the rows already written.
                                Do While Not _isCancelled And Not colSecurityDescriptors.EOF
                                    'Allow other processing
                                    If DirectoryConstants.GetInputState() <> 0 Then
                                        Call Application.DoEvents()
                                    End If

                                    strDistinguishedName = colSecurityDescriptors("distinguishedName").Value
                                    strADsPath = "LDAP://" & _hostName & "/" & DirectoryUtilities.GetValidDNSegment(strDistinguishedName)

                                    Call Err.Clear()

                                    If DirectoryUtilities.ADsOpenObject(strADsPath, strUserName, _password, objSDInfo, contObjs) Then

                                        Call objProcessingDlg.SetReportItemDescription("Processing: " & objSDInfo.OU)

                                        Call Err.Clear()

                                        ' Loads the three attributes into the object's property
                                        ' cache in one call before they are read.
                                        Call objSDInfo.GetInfoEx(New Object() {"ou", "canonicalName", "ntSecurityDescriptor"}, 0)

                                        Call Err.Clear()
                                        objSecurityDescriptor = objSDInfo.Get("ntSecurityDescriptor")

                                        ' An OU whose security descriptor can't be read is skipped
                                        ' and adds no rows.
                                        If Err.Number = 0 Then
                                            Call Err.Clear()
                                            strCanonicalName = String.Empty
                                            strCanonicalName = objSDInfo.Get("canonicalName")

                                            ' Falls back to the distinguished name when
                                            ' canonicalName can't be read, so the column is still
                                            ' filled.
                                            If Err.Number <> 0 Then
                                                strCanonicalName = colSecurityDescriptors("distinguishedName").Value
                                            End If

                                            Call Err.Clear()

                                            strOwner = String.Empty

                                            strOwner = objSecurityDescriptor.Owner

                                            Normalacl = objSecurityDescriptor.DiscretionaryAcl

                                            blnACLHasCreateDeleteRight = DirectoryUtilities.IsCreateOrDeleteRightPresentInACL(Normalacl, dictTrustee)

                                            For Each aceItem In Normalacl

                                                'for each ACE, log the permissions
                                                AppendAceSecurityInfo(aceItem, objAceList, dictTrustee)

                                                Call Err.Clear()

                                                strOUName = String.Empty

                                                strOUName = objSDInfo.OU

                                                ' Always takes item 0 and then removes it, so the
                                                ' entries are written in the order they were added
                                                ' and the list is empty before the next ACE. If one
                                                ' ACE adds two entries, two rows are written, first
                                                ' one first.
                                                Do While objAceList.Count > 0

                                                    Call Err.Clear()

                                                    'add values for report to the recordset

                                                    objRecordSet.AddNew()
                                                    objRecordSet("Object Name") = strOUName
                                                    objRecordSet("Fully qualified domain name of object") = strCanonicalName
                                                    objRecordSet("Object Type") = "Organizational Unit"
                                                    objRecordSet("DomainName") = _domainName
                                                    objRecordSet("HostName") = _hostName
                                                    objRecordSet("Owner") = strOwner
                                                    objRecordSet("Name") = objAceList(0).AccountName
                                                    objRecordSet("Type") = objAceList(0).ACEType
                                                    objRecordSet("Permissions") = objAceList(0).Permission
                                                    objRecordSet("Inherited") = objAceList(0).InheritedAce
                                                    objRecordSet("Apply To") = objAceList(0).ObjectNameToWhichACEApplies
                                                    objRecordSet.Update()

                                                    ' A failed field assignment or Update is logged and
                                                    ' the pending new row is cancelled, so a half-filled
                                                    ' row is not kept.
                                                    If Err.Number <> 0 Then
                                                        Call DirectoryUtilities.WriteToLog(Err.Number, Err.Description, "OrganizationalUnit", GetReportTitle(_reportName))
                                                        objRecordSet.CancelUpdate()
                                                    End If
                                                    Call Err.Clear()

                                                    objAceList.RemoveAt(0)
                                                Loop
                                            Next
                                        End If
                                    Else
                                        ' Records the failed bind together with its path and the
                                        ' error number and description returned by the bind call.
                                        Call DirectoryUtilities.SetErrorInfo(_componentName, _hostName, _hostName, _reportName, "Bind to: " & strADsPath, contObjs(0), contObjs(1), "OrganizationalUnit", GetReportTitle(_reportName))

                                        ' A critical error ends this container's OU loop. The code
                                        ' still closes its recordset and moves on to the next base
                                        ' container.
                                        If DirectoryUtilities.IsCriticalErrorCode(contObjs(0)) Then Exit Do

                                        If IsNothing(contObjs) = False Then
                                            contObjs = Nothing
                                        End If

                                    End If

                                    ' Advances on both success and failure, so one bad OU does not
                                    ' stop the rest.
                                    colSecurityDescriptors.MoveNext()

                                Loop

                                ' Closes this container's search results before the next base
                                ' container's search reuses the same variables.
                                If colSecurityDescriptors IsNot Nothing Then
                                    blnClose = True
                                    Call DirectoryUtilities.CloseRecordset(colSecurityDescriptors, blnClose)
                                End If

                                If objSearchConn IsNot Nothing Then
                                    Call DirectoryUtilities.CloseConnection(objSearchConn)
                                End If

                            End If

                        End If
                    Next
                End If

            End If

        End If

        dictTrustee.Clear()

        'close the open connections and recordsets
        blnClose = True
        ' Closes everything again on every exit path. Any error from closing something already
        ' closed is absorbed by On Error Resume Next.
        Call DirectoryUtilities.CloseRecordset(colSecurityDescriptors, blnClose)
        Call DirectoryUtilities.CloseConnection(objSearchConn)
        blnClose = True
        Call DirectoryUtilities.CloseRecordset(objRecordSet, blnClose)
        Call DirectoryUtilities.CloseConnection(objConn)

        If IsNothing(contObjs) = False Then
            contObjs = Nothing
        End If

        objAceList = Nothing

        objSDInfo = Nothing
    End Sub

End Class
End Namespace
