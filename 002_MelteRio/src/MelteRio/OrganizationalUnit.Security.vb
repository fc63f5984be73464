' Audits the permissions on directory organizational units and writes them to a report database.
' ExportPermissions reads the enumerated objects for the current host and class from an
' enumeration database, binds to each directory path, and loads that object's security descriptor.
' Each entry in the discretionary access list is turned into audit entries by
' AppendAceSecurityInfo and written as one report row per entry. The method relies on class state
' set elsewhere, such as the report and table names, the credentials, the cancel flag and the
' progress dialog.
Imports ActiveDirectory

Namespace MelteRio
Partial Public Class OrganizationalUnit

#Region " Properties "

#End Region

    Private Sub ExportPermissions(ByRef pEnumDbPath As String, ByRef pReportDbPath As String, ByRef pUserName As String)

        ' Errors never stop the method, so each risky call is preceded by Err.Clear. This makes
        ' Err.Number reflect only the call that follows it.
        On Error Resume Next

        Dim objACE As Object

        Dim objOU As Object
        Dim objSD As Object

        Dim strADsPath As String
        Dim strObjectName As String
        Dim strCanonicalName As String
        Dim strObjectOwner As String

        Dim objEnumConnection As Object
        Dim objEnumRecordset As Object
        Dim objADOADODBQueryCommand As Object
        Dim objReportConnection As Object
        Dim objReportRecordset As Object
        Dim strQuery As String
        Dim arrADsOpenObjectErrorInfo As Object = Nothing
        Dim colAuditResults As System.Collections.Generic.List(Of AccessControlEntry)

        Dim bIsRequiredRightPresent As Boolean

        Dim dctArkEnumFlags As System.Collections.Generic.Dictionary(Of String, UserRightsEntry)

        objEnumConnection = Nothing
        objEnumRecordset = Nothing
        objReportConnection = Nothing
        objReportRecordset = Nothing

        objEnumConnection = CreateObject("ADODB.Connection")
        objReportConnection = CreateObject("ADODB.Connection")

        colAuditResults = New System.Collections.Generic.List(Of AccessControlEntry)

        dctArkEnumFlags = New System.Collections.Generic.Dictionary(Of String, UserRightsEntry)

        ' Sets up the progress dialog and enables cancel before the loop, so the user can stop a
        ' long export.
        objProcessingDlg.SetReportDescription("Collecting '" & GetReportTitle(_reportName) & "' report for '" & _domainName & "'")
        objProcessingDlg.EnableCancelButton(True)

        objReportConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & pReportDbPath)

        If objReportConnection.state Then

            objReportRecordset = CreateObject("ADODB.Recordset")

            ' The condition 1=2 returns no rows, which opens the report table only for its
            ' columns. Rows are then added with AddNew under optimistic locking.
            strQuery = "Select * from " & _tableName & " where 1=2"

            objReportRecordset.Open(strQuery, objReportConnection, DirectoryConstants.CursorType.adOpenDynamic, DirectoryConstants.LockType.adLockOptimistic)

            If objReportRecordset.state Then

                objEnumConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & pEnumDbPath)

                If objEnumConnection.state Then

                    objEnumRecordset = CreateObject("ADODB.Recordset")

                    objADOADODBQueryCommand = CreateObject("ADODB.Command")
                    objADOADODBQueryCommand.ActiveConnection = objEnumConnection
                    ' Filters the enumeration to rows for this host and class. The values are
                    ' passed as parameters of type 202 (adVarWChar), direction 1 (input), size
                    ' 255, and Nothing becomes an empty string.
                    objADOADODBQueryCommand.CommandText = "Select * from tblADEnum" & " where [HostName] = ? And [ClassName] = ?"
                    objADOADODBQueryCommand.Parameters.Append(objADOADODBQueryCommand.CreateParameter("HostName", 202, 1, 255, If(_hostName, String.Empty)))
                    objADOADODBQueryCommand.Parameters.Append(objADOADODBQueryCommand.CreateParameter("ClassName", 202, 1, 255, If(_className, String.Empty)))

                    objEnumRecordset.Open(objADOADODBQueryCommand, Type.Missing, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockReadOnly)

                    If objEnumRecordset.state Then

                        ' The loop stops at the end of the enumeration, when _isCancelled is set,
                        ' or on a critical bind error.
                        Do While Not _isCancelled And Not objEnumRecordset.EOF

                            ' Pumps window messages only when input is waiting, so the dialog and
                            ' its cancel button can respond during the loop.
                            If DirectoryConstants.GetInputState() <> 0 Then System.Windows.Forms.Application.DoEvents()

                            strADsPath = objEnumRecordset("adspath").Value

                            Err.Clear()

                            If DirectoryUtilities.ADsOpenObject(strADsPath, pUserName, _password, objOU, arrADsOpenObjectErrorInfo) = True Then

                                objProcessingDlg.SetReportItemDescription("Processing: " & objEnumRecordset("Name").Value)

                                Err.Clear()
                                ' Loads these three attributes into the object's property cache in
                                ' one call, ahead of the Get calls below.
                                objOU.GetInfoEx(New Object() {"ou", "canonicalName", "ntSecurityDescriptor"}, 0)

                                Err.Clear()
                                objSD = objOU.Get("ntSecurityDescriptor")

                                ' An object whose security descriptor cannot be read is skipped
                                ' with no report row and no log entry.
                                If Err.Number = 0 Then

                                    Err.Clear()
                                    ' Resetting before each read stops a failed read from reusing
                                    ' the value left by the previous object. If the canonical name
                                    ' fails, the row's distinguishedName is used instead.
                                    strCanonicalName = String.Empty
                                    strCanonicalName = objOU.Get("canonicalName")
                                    If Err.Number <> 0 Then
                                        strCanonicalName = objEnumRecordset("distinguishedName").Value
                                    End If

                                    Err.Clear()
                                    strObjectOwner = String.Empty
                                    strObjectOwner = objSD.Owner

                                    Dim objACL As Object
                                    objACL = objSD.DiscretionaryAcl

                                    ' The shared flag dictionary is passed here and to
                                    ' AppendAceSecurityInfo for every entry below.
                                    bIsRequiredRightPresent = DirectoryUtilities.IsCreateOrDeleteRightPresentInACL(objACL, dctArkEnumFlags)

                                    For Each objACE In objACL

                                        ' The While loop below writes out and removes whatever
                                        ' entries this call leaves in colAuditResults. This keeps
                                        ' the list empty between ACEs.
                                        AppendAceSecurityInfo(objACE, colAuditResults, dctArkEnumFlags)

                                        Err.Clear()
                                        strObjectName = String.Empty
                                        strObjectName = objOU.OU

                                        While colAuditResults.Count > 0

                                            Err.Clear()
                                            ' Every row repeats the object-level columns: name,
                                            ' canonical name, domain, host and owner. The
                                            ' per-entry columns come from the head of the list.
                                            objReportRecordset.AddNew()

                                            objReportRecordset("Object Name") = strObjectName
                                            objReportRecordset("Fully qualified domain name of object") = strCanonicalName

                                            ' The Object Type column is filled only when
                                            ' _objectType is 4. Otherwise it is left unset.
                                            If _objectType = 4 Then
                                                objReportRecordset("Object Type") = "Organizational Unit"
                                            End If

                                            objReportRecordset("DomainName") = _domainName
                                            objReportRecordset("HostName") = _hostName
                                            objReportRecordset("Owner") = strObjectOwner

                                            objReportRecordset("Name") = colAuditResults(0).AccountName
                                            objReportRecordset("Type") = colAuditResults(0).ACEType
                                            objReportRecordset("Permissions") = colAuditResults(0).Permission
                                            objReportRecordset("Inherited") = colAuditResults(0).InheritedAce
                                            objReportRecordset("Apply To") = colAuditResults(0).ObjectNameToWhichACEApplies

                                            objReportRecordset.Update()

                                            ' If any assignment or the Update failed, the error is
                                            ' logged and the pending row is cancelled, so the next
                                            ' AddNew starts clean.
                                            If Err.Number <> 0 Then
                                                DirectoryUtilities.WriteToLog(Err.Number, Err.Description, "OrganizationalUnit", GetReportTitle(_reportName))
                                                objReportRecordset.CancelUpdate()
                                            End If

                                            Err.Clear()

                                            ' The head entry is removed whether or not its row was
                                            ' saved, so a failed row is not retried. The loop ends
                                            ' once the list is empty.
                                            colAuditResults.RemoveAt(0)

                                        End While

                                    Next

                                End If

                            Else 'BindOBject
                                ' Records the failed bind using the error details that
                                ' ADsOpenObject returned in arrADsOpenObjectErrorInfo.
                                DirectoryUtilities.SetErrorInfo(_componentName, _hostName, _hostName, _reportName, "Bind to: " & strADsPath, arrADsOpenObjectErrorInfo(0), arrADsOpenObjectErrorInfo(1), "OrganizationalUnit", GetReportTitle(_reportName))

                                ' A critical error code ends the whole enumeration, not just this
                                ' object, and control goes to the close calls below.
                                If DirectoryUtilities.IsCriticalErrorCode(arrADsOpenObjectErrorInfo(0)) = True Then Exit Do

                                ' Clears the error details so the next bind starts with none.
                                If IsNothing(arrADsOpenObjectErrorInfo) = False Then arrADsOpenObjectErrorInfo = Nothing

                            End If 'BindOBject

                            objEnumRecordset.MoveNext()

                        Loop

                    End If

                End If

                ' On the normal path, the recordsets are closed before their connections.
                objReportRecordset.Close()

                If objEnumRecordset.state Then objEnumRecordset.Close()

            End If

            objReportConnection.Close()

            If objEnumConnection.state Then objEnumConnection.Close()

        End If

        ' This final cleanup also runs when an open failed above and the nested close calls were
        ' skipped. A call on an object that was never created raises an error, which On Error
        ' Resume Next ignores.
        dctArkEnumFlags.Clear()

        If objEnumConnection.state Then objEnumConnection.Close()
        If objEnumRecordset.state Then objEnumRecordset.Close()
        If objReportConnection.state Then objReportConnection.Close()
        If objReportRecordset.state Then objReportRecordset.Close()

        If IsNothing(arrADsOpenObjectErrorInfo) = False Then arrADsOpenObjectErrorInfo = Nothing

        ' Releasing the COM references lets the ADO and ADSI objects be freed.
        colAuditResults = Nothing
        objOU = Nothing
        objEnumConnection = Nothing
        objEnumRecordset = Nothing
        objReportConnection = Nothing
        objReportRecordset = Nothing

    End Sub

End Class
End Namespace
