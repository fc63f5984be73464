' Builds a permissions report for password settings objects. It reads the enumerated directory
' entries for one host and class from an Access database, binds to each entry through ADSI and
' reads its security descriptor. It then writes one report row per rights entry derived from the
' entry's DACL into a second Access table. The one routine opens the report table first, then the
' enumeration table. For each ACE it lets ProcessAce fill a shared list, which it drains into the
' report. Failures are detected by clearing and checking Err, because On Error Resume Next lets
' every failed call continue.
Imports ActiveDirectory

Namespace MelteRio
Partial Public Class PasswordSettingsObject

    Private Sub CollectSecurityReport(ByRef argEnumDbPath As String, ByRef argReportDbPath As String, ByRef argUserName As String)
        ' Because execution continues past errors, a failed Get leaves the target variable as it
        ' was, so targets are set to String.Empty before reading.
        On Error Resume Next
        Dim cnEnum As Object = Nothing 'ADODB.Connection
        Dim cnReport As Object = Nothing 'ADODB.Connection
        Dim rsReport As Object = Nothing 'ADODB.Recordset
        Dim objPso As Object
        Dim securitydescriptor As Object
        Dim strSQL As String
        Dim objOwner As String
        Dim objectDN As String
        Dim strObjectName As String
        Dim rsRecordset As Object = Nothing 'ADODB.Recordset
        Dim DACL As Object
        Dim ACE As Object
        Dim hasPermissionToCreateOrDeleteObject As Boolean
        Dim objErrorInfo As Object = Nothing
        ' ProcessAce fills this list, and it is emptied front to back for each ACE, so it holds
        ' only the entries of the ACE just processed.
        Dim collectionOfRights As List(Of AccessControlEntry)
        ' Shared by IsCreateOrDeleteRightPresentInACL and ProcessAce across all objects, and
        ' cleared only once every object has been read.
        Dim dctExtendedRights As Dictionary(Of String, UserRightsEntry)

        cnEnum = CreateObject("ADODB.Connection")

        cnReport = CreateObject("ADODB.Connection")

        collectionOfRights = New List(Of AccessControlEntry)
        dctExtendedRights = New Dictionary(Of String, UserRightsEntry)

        objProcessingDlg.SetReportDescription("Collecting '" & GetReportTitle(_reportName) & "' report for '" & _domainName & "'")
        objProcessingDlg.EnableCancelButton(True)

        cnReport.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & argReportDbPath)
        ' An ADO state of nonzero means the connection is open, so nothing runs if the report
        ' database cannot be opened.
        If cnReport.state Then 'storage file is opened
            rsReport = CreateObject("ADODB.Recordset")
            ' The always-false filter returns no rows, giving an updatable recordset with the
            ' table's columns that AddNew can append to.
            strSQL = "Select * from " & _tableName & " where 1=2"
            rsReport.Open(strSQL, cnReport, DirectoryConstants.CursorType.adOpenDynamic, DirectoryConstants.LockType.adLockOptimistic)
            If rsReport.state Then
                cnEnum.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & argEnumDbPath)
                If cnEnum.state Then
                    rsRecordset = CreateObject("ADODB.Recordset")
                    rsRecordset.Open("Select * from tblADEnum where [HostName] = " _
                                     & DirectoryUtilities.Quotes(_hostName) _
                                     & " And [ClassName] = " _
                                     & DirectoryUtilities.Quotes(_className), cnEnum, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockReadOnly)

                    If rsRecordset.state Then
                        ' The stop flag is checked before each entry, so a cancel takes effect
                        ' between objects and not midway through one.
                        While Not _stopRequested And Not rsRecordset.EOF
                            ' Pending window messages are pumped only when input is waiting, which
                            ' keeps the processing dialog responsive without slowing every row.
                            If DirectoryConstants.GetInputState() <> 0 Then Global.System.Windows.Forms.Application.DoEvents()

                            Dim value As String = rsRecordset("adspath").Value

                            Err.Clear()

                            If DirectoryUtilities.ADsOpenObject(value, argUserName, _password, objPso, objErrorInfo) Then
                                'get SD property of the object
                                objProcessingDlg.SetReportItemDescription("Processing: " & rsRecordset("Name").Value)
                                Err.Clear()
                                ' Loads the three attributes into the property cache in one
                                ' request before they are read with Get.
                                objPso.GetInfoEx(New Object() {"cn", "canonicalName", "ntSecurityDescriptor"}, 0)
                                Err.Clear()
                                securitydescriptor = objPso.[Get]("ntSecurityDescriptor")
                                ' Objects whose security descriptor cannot be read add no rows,
                                ' and the loop moves on.
                                If Err.Number = 0 Then
                                    Err.Clear()
                                    objectDN = String.Empty
                                    objectDN = objPso.[Get]("canonicalName")
                                    If Err.Number <> 0 Then
                                        ' When the canonical name cannot be read, the
                                        ' distinguished name stored in the enumeration row is used
                                        ' instead.
                                        objectDN = rsRecordset("distinguishedName").Value
                                    End If
                                    objOwner = String.Empty
                                    objOwner = securitydescriptor.Owner
                                    DACL = securitydescriptor.DiscretionaryAcl
                                    hasPermissionToCreateOrDeleteObject = DirectoryUtilities.IsCreateOrDeleteRightPresentInACL(DACL, dctExtendedRights)

                                    For Each ACE In DACL
                                        ProcessAce(ACE, collectionOfRights, dctExtendedRights)

                                        strObjectName = String.Empty
                                        ' The cn is trimmed, and if it is blank the object's ADSI
                                        ' name is used in its place.
                                        strObjectName = Trim(objPso.[Get]("cn"))
                                        If DirectoryUtilities.ISEmpty(strObjectName) Then
                                            Err.Clear()
                                            strObjectName = objPso.name
                                        End If
                                        ' Each list entry becomes one row and is removed even when
                                        ' its insert fails, so the loop always ends. For example,
                                        ' two entries from one ACE give two rows and leave the
                                        ' list empty for the next ACE.
                                        While collectionOfRights.Count > 0
                                            Err.Clear()
                                            rsReport.AddNew()
                                            rsReport("Object Name") = strObjectName
                                            rsReport("Fully qualified domain name of object") = objectDN
                                            ' Object Type is filled only when _objectType is 4,
                                            ' and is left unset otherwise.
                                            If _objectType = 4 Then rsReport("Object Type") = "Password Settings Object"
                                            rsReport("DomainName") = _domainName
                                            rsReport("HostName") = _hostName
                                            rsReport("Owner") = objOwner
                                            rsReport("Name") = collectionOfRights.Item(0).AccountName
                                            rsReport("Type") = collectionOfRights.Item(0).ACEType
                                            rsReport("Permissions") = collectionOfRights.Item(0).Permission
                                            rsReport("Inherited") = collectionOfRights.Item(0).InheritedAce
                                            rsReport("Apply To") = collectionOfRights.Item(0).ObjectNameToWhichACEApplies

                                            rsReport.Update()
                                            ' A failed Update is logged and the pending row is
                                            ' cancelled, so the next AddNew starts from a clean
                                            ' edit buffer.
                                            If Err.Number <> 0 Then
                                                DirectoryUtilities.WriteToLog(Err.Number, Err.Description, "PasswordSettingsObject", GetReportTitle(_reportName))
                                                rsReport.CancelUpdate()
                                            End If
                                            Err.Clear()
                                            collectionOfRights.RemoveAt(0)
                                        End While
                                    Next
                                End If
                            Else
                                ' Element 0 of the bind error info is treated as the error code,
                                ' and element 1 is passed along with it.
                                DirectoryUtilities.SetErrorInfo(_errorSource, _hostName, _hostName, _reportName, "Bind to: " & value, objErrorInfo(0), objErrorInfo(1), "PasswordSettingsObject", GetReportTitle(_reportName))
                                ' A critical bind error ends the whole scan, while other failures
                                ' skip only this entry.
                                If DirectoryUtilities.IsCriticalErrorCode(objErrorInfo(0)) Then Exit While
                                If Not IsNothing(objErrorInfo) Then objErrorInfo = Nothing
                            End If

                            ' Advances in both the success and failure branches, so no entry is
                            ' revisited.
                            rsRecordset.MoveNext()
                        End While
                    End If
                End If
                rsReport.Close()
                If rsRecordset.state Then rsRecordset.Close()
            End If
            cnReport.Close()
            If cnEnum.state Then cnEnum.Close()
        End If
        dctExtendedRights.Clear()
        ' Closes again anything still open after a partial failure, because the nested closes
        ' above run only on paths where every open succeeded.
        If cnEnum.state Then cnEnum.Close()
        If rsRecordset.state Then rsRecordset.Close()
        If cnReport.state Then cnReport.Close()
        If rsReport.state Then rsReport.Close()

        If Not IsNothing(objErrorInfo) Then objErrorInfo = Nothing
        ' Drops the COM and list references so the ADO and ADSI objects can be released.
        collectionOfRights = Nothing
        objPso = Nothing
        cnEnum = Nothing
        rsRecordset = Nothing
        cnReport = Nothing
        rsReport = Nothing
    End Sub
End Class
End Namespace
