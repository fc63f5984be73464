Imports ActiveDirectory

Namespace MelteRio
Partial Public Class PasswordSettingsObject

    Private Sub CollectSecurityReport(ByRef argEnumDbPath As String, ByRef argReportDbPath As String, ByRef argUserName As String)
        ' With On Error Resume Next every failing statement is skipped, so Err.Number checks are
        ' the only error detection and Err.Clear must come before each checked call.
        On Error Resume Next
        Dim cnReport As Object = Nothing 'ADODB.Connection
        Dim rsPSOBjects As Object = Nothing 'ADODB.Connection
        Dim rsDataFound As Object = Nothing 'ADODB.Recordset
        Dim objQOD As Object
        Dim securitydescriptor As Object
        Dim strObject As String
        Dim objOwner As String
        Dim objectDN As String
        Dim bstrObjectClass As String
        Dim rsRecordset As Object = Nothing 'ADODB.Recordset
        Dim DACL As Object
        Dim ACE As Object
        Dim hasPermissionToCreateOrDeleteObject As Boolean
        Dim ole As Object = Nothing
        Dim collectionOfRights As List(Of AccessControlEntry)
        Dim OLEPropertyValues As Dictionary(Of String, UserRightsEntry)

        cnReport = CreateObject("ADODB.Connection")

        rsPSOBjects = CreateObject("ADODB.Connection")

        collectionOfRights = New List(Of AccessControlEntry)
        OLEPropertyValues = New Dictionary(Of String, UserRightsEntry)

        objProcessingDlg.SetReportDescription("Collecting '" & GetReportTitle(_reportName) & "' report for '" & _domainName & "'")
        objProcessingDlg.EnableCancelButton(True)

        rsPSOBjects.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & argReportDbPath)
        If rsPSOBjects.state Then 'storage file is opened
            rsDataFound = CreateObject("ADODB.Recordset")
            ' The condition 1=2 matches no rows: this opens an empty recordset carrying the report
            ' table's columns, used only to append rows (dynamic cursor, optimistic locking).
            strObject = "Select * from " & _tableName & " where 1=2"
            rsDataFound.Open(strObject, rsPSOBjects, DirectoryConstants.CursorType.adOpenDynamic, DirectoryConstants.LockType.adLockOptimistic)
            If rsDataFound.state Then
                cnReport.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & argEnumDbPath)
                If cnReport.state Then
                    rsRecordset = CreateObject("ADODB.Recordset")
                    ' Forward-only, read-only scan of the enumerated objects for this host and
                    ' class.
                    rsRecordset.Open("Select * from tblADEnum where [HostName] = " _
                                     & DirectoryUtilities.Quotes(_hostName) _
                                     & " And [ClassName] = " _
                                     & DirectoryUtilities.Quotes(_className), cnReport, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockReadOnly)

                    If rsRecordset.state Then
                        While Not _stopRequested And Not rsRecordset.EOF
                            ' Pumps messages only when input is waiting, so the cancel button can
                            ' set _stopRequested without slowing every iteration.
                            If DirectoryConstants.GetInputState() <> 0 Then Global.System.Windows.Forms.Application.DoEvents()

                            Dim value As String = rsRecordset("adspath").Value

                            Err.Clear()

                            If DirectoryUtilities.ADsOpenObject(value, argUserName, _password, objQOD, ole) Then
                                'get SD property of the object
                                objProcessingDlg.SetReportItemDescription("Processing: " & rsRecordset("Name").Value)
                                Err.Clear()
                                ' Loads these attributes into the property cache so the Get calls
                                ' below read them.
                                objQOD.GetInfoEx(New Object() {"cn", "canonicalName", "ntSecurityDescriptor"}, 0)
                                Err.Clear()
                                securitydescriptor = objQOD.[Get]("ntSecurityDescriptor")
                                ' An object whose security descriptor cannot be read is skipped
                                ' without a row or a log entry.
                                If Err.Number = 0 Then
                                    Err.Clear()
                                    ' Reset so a failed Get cannot leave the previous object's
                                    ' name; falls back to the enumerated distinguishedName.
                                    objectDN = String.Empty
                                    objectDN = objQOD.[Get]("canonicalName")
                                    If Err.Number <> 0 Then
                                        objectDN = rsRecordset("distinguishedName").Value
                                    End If
                                    objOwner = String.Empty
                                    objOwner = securitydescriptor.Owner
                                    DACL = securitydescriptor.DiscretionaryAcl
                                    hasPermissionToCreateOrDeleteObject = DirectoryUtilities.IsCreateOrDeleteRightPresentInACL(DACL, OLEPropertyValues)

                                    For Each ACE In DACL
                                        ProcessAce(ACE, collectionOfRights, OLEPropertyValues)

                                        bstrObjectClass = String.Empty
                                        bstrObjectClass = Trim(objQOD.[Get]("cn"))
                                        ' When cn is blank, the object's relative name is used
                                        ' instead.
                                        If DirectoryUtilities.ISEmpty(bstrObjectClass) Then
                                            Err.Clear()
                                            bstrObjectClass = objQOD.name
                                        End If
                                        ' Drains the list from the front, one report row per
                                        ' entry, so it is empty before the next ACE and rows keep
                                        ' entry order.
                                        While collectionOfRights.Count > 0
                                            Err.Clear()
                                            rsDataFound.AddNew()
                                            rsDataFound("Object Name") = bstrObjectClass
                                            rsDataFound("Fully qualified domain name of object") = objectDN
                                            ' Object Type is filled only for type 4; otherwise the
                                            ' column keeps its default.
                                            If _objectType = 4 Then rsDataFound("Object Type") = "Password Settings Object"
                                            rsDataFound("DomainName") = _domainName
                                            rsDataFound("HostName") = _hostName
                                            rsDataFound("Owner") = objOwner
                                            rsDataFound("Name") = collectionOfRights.Item(0).AccountName
                                            rsDataFound("Type") = collectionOfRights.Item(0).ACEType
                                            rsDataFound("Permissions") = collectionOfRights.Item(0).Permission
                                            rsDataFound("Inherited") = collectionOfRights.Item(0).InheritedAce
                                            rsDataFound("Apply To") = collectionOfRights.Item(0).ObjectNameToWhichACEApplies

                                            rsDataFound.Update()
                                            ' A failed Update is logged and the pending row
                                            ' cancelled, so the next AddNew starts clean; the
                                            ' entry is still removed below, so a bad entry cannot
                                            ' loop forever.
                                            If Err.Number <> 0 Then
                                                DirectoryUtilities.WriteToLog(Err.Number, Err.Description, "PasswordSettingsObject", GetReportTitle(_reportName))
                                                rsDataFound.CancelUpdate()
                                            End If
                                            Err.Clear()
                                            collectionOfRights.RemoveAt(0)
                                        End While
                                    Next
                                End If
                            Else
                                DirectoryUtilities.SetErrorInfo(_errorSource, _hostName, _hostName, _reportName, "Bind to: " & value, ole(0), ole(1), "PasswordSettingsObject", GetReportTitle(_reportName))
                                ' A critical bind error ends the whole scan, while other errors
                                ' move on to the next object.
                                If DirectoryUtilities.IsCriticalErrorCode(ole(0)) Then Exit While
                                If Not IsNothing(ole) Then ole = Nothing
                            End If

                            ' Runs after both branches, so a failed bind still advances.
                            rsRecordset.MoveNext()
                        End While
                    End If
                End If
                rsDataFound.Close()
                If rsRecordset.state Then rsRecordset.Close()
            End If
            rsPSOBjects.Close()
            If cnReport.state Then cnReport.Close()
        End If
        ' Second cleanup covers paths where an inner open failed; state checks avoid closing
        ' objects twice.
        OLEPropertyValues.Clear()
        If cnReport.state Then cnReport.Close()
        If rsRecordset.state Then rsRecordset.Close()
        If rsPSOBjects.state Then rsPSOBjects.Close()
        If rsDataFound.state Then rsDataFound.Close()

        If Not IsNothing(ole) Then ole = Nothing
        collectionOfRights = Nothing
        objQOD = Nothing
        cnReport = Nothing
        rsRecordset = Nothing
        rsPSOBjects = Nothing
        rsDataFound = Nothing
    End Sub
End Class
End Namespace
