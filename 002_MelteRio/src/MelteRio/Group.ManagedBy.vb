' Copies selected Active Directory attributes of group objects into a report table in a Jet
' (Access) database. CollectManagedBy opens the output database with a zero-row recordset on the
' report table for appending, then reads the enumeration rows for the current target host and
' class from a second Jet database. For each row it binds to the directory object by its ADsPath,
' reads cn, objectGUID, objectSID, canonicalName and managedBy, converts them to strings and
' appends one row. Failed binds are reported, and a critical error code stops the whole loop. It
' depends on shared fields of the partial class: target host, class name, credentials, table name,
' cancel flag and progress dialog.
Imports MelteRio.a

Namespace MelteRio
Partial Public Class Group

    ''' <summary>
    ''' strEvrenoDatabasePath is the database that receives the report rows, strSourceMDBPath
    ''' supplies tblADEnum, and strNTLogin with _password is used to bind to each object.
    ''' </summary>
    Private Sub CollectManagedBy(ByRef strSourceMDBPath As String, _
                                    ByRef strEvrenoDatabasePath As String, _
                                    ByRef strNTLogin As String)
        ' Every failing statement is skipped and execution carries on, so the code checks
        ' Err.Number right after a risky call and clears it before the next step; otherwise one
        ' failed attribute would make the next one look failed too.
        On Error Resume Next
        Dim cnEnum As Object = Nothing
        Dim dbsMDB As Object = Nothing
        Dim strADsPath As String
        Dim rsGroups As Object = Nothing
        Dim rsEnum As Object = Nothing
        Dim objGroup As Object = Nothing
        Dim strSQLQuery As String
        Dim strCommonName As String
        Dim strObjectGUID As String
        Dim strObjectSID As String
        Dim strCCN As String
        Dim strManagedBy As String
        Dim varErrorInfo As Object = Nothing
        Dim byteGUID() As Byte = Nothing
        Dim byteSID() As Byte = Nothing

        cnEnum = CreateObject("ADODB.Connection")
        dbsMDB = CreateObject("ADODB.Connection")
        objProcessingDlg.SetReportDescription("Collecting '" & GetReportName(_reportName) & "' report for '" & _domainName & "'")
        objProcessingDlg.EnableCancelButton(True)
        dbsMDB.Open("Provider=Microsoft.Jet.OLEDB.4.0;" & _
                    "Data Source= " & strEvrenoDatabasePath)
        ' A nonzero state means the connection opened; each nested If stops further work when an
        ' open fails, while the cleanup after the block still runs.
        If dbsMDB.state Then
            rsGroups = CreateObject("ADODB.Recordset")
            ' "where 1=2" matches no rows, so the recordset only supplies the table layout for
            ' AddNew without loading existing rows.
            strSQLQuery = "Select * from " & _tableName & " where 1=2"
            rsGroups.Open(strSQLQuery, dbsMDB, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockPessimistic)
            If rsGroups.state Then
                cnEnum.Open("Provider=Microsoft.Jet.OLEDB.4.0;" & _
                            "Data Source= " & strSourceMDBPath)
                If cnEnum.state Then
                    rsEnum = CreateObject("ADODB.Recordset")
                    rsEnum.Open("Select * from tblADEnum where [HostName] = " & AdHelper.Quotes(_targetHost) & _
                                   " And [ClassName] = " & AdHelper.Quotes(_className), _
                                    cnEnum, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockReadOnly)
                    If rsEnum.state Then
                        ' Ends on a cancel request or at the end of the enumeration rows.
                        Do While _cancelRequested = False And Not rsEnum.EOF
                            ' DoEvents runs only when input is pending, which keeps the dialog
                            ' responsive so its Cancel button can set _cancelRequested.
                            If AdsConstants.GetInputState <> 0 Then
                                System.Windows.Forms.Application.DoEvents()
                            End If
                            strADsPath = rsEnum("adspath").Value
                            Call Err.Clear()
                            If AdHelper.ADsOpenObject(strADsPath, strNTLogin, _password, objGroup, varErrorInfo) Then
                                objProcessingDlg.SetReportItemDescription("Processing: " & (rsEnum("Name").Value))
                                Call Err.Clear()
                                ' Loads all five attributes into the object's property cache in
                                ' one call, so the Get calls below read from that cache.
                                Call objGroup.GetInfoEx(New Object() {"cn", _
                                                                       "objectGUID", _
                                                                       "objectSID", _
                                                                       "canonicalName", _
                                                                       "managedBy"}, 0)
                                Call Err.Clear()

                                strCommonName = String.Empty
                                ' strCommonName is reset to empty first, so if reading cn fails
                                ' the empty check below falls back to the object's name property.
                                strCommonName = Trim(CType(objGroup.Get("cn"), String))
                                If AdHelper.ISEmpty(strCommonName) Then
                                    Call Err.Clear()
                                    strCommonName = objGroup.name
                                End If
                                Call Err.Clear()

                                strObjectGUID = String.Empty
                                ' The GUID string is produced only when this Get succeeded;
                                ' otherwise the column receives an empty string.
                                byteGUID = CType(objGroup.Get("objectGUID"), Byte())
                                If Err.Number = 0 Then
                                    Call AdHelper.GetStringGUID(byteGUID, strObjectGUID)
                                    If Not IsNothing(byteGUID) Then
                                        byteGUID = Nothing
                                    End If
                                End If
                                Call Err.Clear()

                                strObjectSID = String.Empty
                                byteSID = CType(objGroup.Get("objectSID"), Byte())
                                If Err.Number = 0 Then
                                    Call AdHelper.GetStringSID(byteSID, strObjectSID)
                                    If Not IsNothing(byteSID) Then
                                        byteSID = Nothing
                                    End If
                                End If
                                Call Err.Clear()

                                strCCN = String.Empty
                                ' When canonicalName cannot be read, the distinguishedName stored
                                ' in the enumeration row is used instead.
                                strCCN = CType(objGroup.Get("canonicalName"), String)
                                If Err.Number <> 0 Then
                                    strCCN = rsEnum("distinguishedName").Value
                                End If
                                Call Err.Clear()

                                strManagedBy = String.Empty
                                strManagedBy = Trim(CType(objGroup.Get("managedBy"), String))
                                ' managedBy holds a distinguished name, which is replaced by a
                                ' display name through a lookup that uses _userName rather than
                                ' strNTLogin.
                                strManagedBy = AdHelper.GetDisplayNameofDN(_targetHost, _userName, _password, strManagedBy)
                                Call Err.Clear()

                                ' If Update fails, the error is logged and CancelUpdate discards
                                ' the pending row, so the next AddNew starts from a clean state.
                                Call rsGroups.AddNew()
                                rsGroups("DomainName") = _domainName
                                rsGroups("HostName") = _hostName
                                rsGroups("TargetHostName") = _targetHost
                                rsGroups("Object Name") = strCommonName
                                rsGroups("Object GUID") = strObjectGUID
                                rsGroups("Object SID") = strObjectSID
                                rsGroups("Fully qualified domain name of object") = strCCN
                                rsGroups("Managed By") = strManagedBy
                                Call rsGroups.Update()
                                If Err.Number <> 0 Then
                                    Call AdHelper.WriteToLog(Err.Number, Err.Description, "Group", GetReportName(_reportName))
                                    Call rsGroups.CancelUpdate()
                                End If
                                Call Err.Clear()
                            Else
                                ' The first two elements of varErrorInfo, as filled by the failed
                                ' ADsOpenObject call, are recorded along with the path that could
                                ' not be bound.
                                Call AdHelper.SetErrorInfo(_errorSource, _
                                          _hostName, _
                                          _targetHost, _
                                          _reportName, _
                                          "Bind to: " & strADsPath, _
                                          varErrorInfo(0), _
                                          varErrorInfo(1), _
                                          "Group", _
                                          GetReportName(_reportName))
                                ' A critical code ends the whole enumeration; any other bind
                                ' failure only skips this row.
                                If AdHelper.IsCriticalErrorCode(varErrorInfo(0)) Then
                                    Exit Do
                                End If
                                If Not IsNothing(varErrorInfo) Then
                                    varErrorInfo = Nothing
                                End If
                            End If
                            ' Runs on both the success and failure branches, so every enumeration
                            ' row is visited once.
                            Call rsEnum.MoveNext()
                        Loop
                    End If
                End If
            End If
        End If
        ' Only closes connections and recordsets that are still open; a recordset that was never
        ' created makes its state call fail, and that error is skipped.
        If cnEnum.state Then cnEnum.Close()
        If rsEnum.state Then rsEnum.Close()
        If dbsMDB.state Then dbsMDB.Close()
        If rsGroups.state Then rsGroups.Close()
        If Not IsNothing(varErrorInfo) Then
            varErrorInfo = Nothing
        End If
        If Not IsNothing(byteGUID) Then
            byteGUID = Nothing
        End If
        If Not IsNothing(byteSID) Then
            byteSID = Nothing
        End If
        ' Drops the references to the COM objects so they can be released once the method ends.
        objGroup = Nothing
        cnEnum = Nothing
        rsEnum = Nothing
        dbsMDB = Nothing
        rsGroups = Nothing
        Exit Sub
PROC_ERR:
        MsgBox(Err.Description, MsgBoxStyle.OkOnly, "GetGroupManagedByProp - Error")
        Resume Next
    End Sub


End Class
End Namespace
