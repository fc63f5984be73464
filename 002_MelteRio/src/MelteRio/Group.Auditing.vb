#Region "Option Statements"

Option Explicit On

#End Region

Namespace MelteRio
Partial Public Class Group

#Region "Private Data Members"

#End Region

#Region "Functions"

    ''' <summary>
    ''' Reads the objects of one class listed for the target host in tblADEnum of sDatabaseName,
    ''' binds to each one, and turns every entry of its audit list into readable lines through
    ''' DescribeAce. Each line becomes a row in _tableName of the report database at sReportDbPath.
    ''' The loop stops when a cancel is requested, when the rows run out, or when a bind fails with
    ''' a critical error.
    ''' </summary>
    Private Sub CollectEnumeratedGroupAuditing(ByRef sDatabaseName As String, ByRef sReportDbPath As String, ByRef sUserName As String)

        ' Failing calls are skipped rather than thrown, so Err is cleared before each call whose
        ' outcome is checked, and it is read only at chosen points.
        On Error Resume Next
        Dim Ace As Object, colAccessControlList As Object, objSD As Object
        Dim bIsObjectHasCreateORDeleteRight As Boolean
        Dim vSourceFileName() As Byte, arrObjSID() As Byte
        Dim dicPermissions As Dictionary(Of String, ActiveDirectory.AceCache)
        Dim OwnerAces As List(Of ActiveDirectory.AceEntry)
        Dim objTemp As Object, objRSAcl As Object, Obj As Object, objOwner As Object, objRSTblADEnum As Object
        Dim strAdsPath As String, strFqdn As String, strObjGUID As String, strCn As String, strOwner As String, strSQL As String, strObjSID As String
        Dim vDestinationFileName As Object

        objRSAcl = Nothing
        objRSTblADEnum = Nothing
        ' objTemp reads the enumeration database and objRSAcl writes the report database. Both are
        ' created before anything else so the cleanup at the end can test their state on every
        ' path.
        objTemp = CreateObject("ADODB.Connection")
        objRSAcl = CreateObject("ADODB.Connection")
        OwnerAces = New List(Of ActiveDirectory.AceEntry)
        dicPermissions = New Dictionary(Of String, ActiveDirectory.AceCache)

        objProcessingDlg.SetReportDescription("Collecting '" & GetReportName(_reportName) & "' report for '" & _domainName & "'")
        objProcessingDlg.EnableCancelButton(True)
        objRSAcl.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & sReportDbPath)

        If objRSAcl.state Then

            objRSTblADEnum = CreateObject("ADODB.Recordset")
            ' The condition 1=2 matches no row, so this opens an empty, updatable recordset whose
            ' only use is AddNew and Update for inserting rows.
            strSQL = "Select * from " & _tableName & " where 1=2"
            objRSTblADEnum.Open(strSQL, objRSAcl, DirectoryConstants.CursorType.adOpenDynamic, DirectoryConstants.LockType.adLockOptimistic)

            If objRSTblADEnum.state Then

                objTemp.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & sDatabaseName)

                If objTemp.state Then
                    objOwner = CreateObject("ADODB.Recordset")

                    ' A forward-only, read-only cursor is enough here because the matching objects
                    ' are read once, front to back.
                    objOwner.Open("Select * from tblADEnum where [HostName] = " & ActiveDirectory.AdHelper.Quotes(_targetHost) & " And [ClassName] = " & ActiveDirectory.AdHelper.Quotes(_className), objTemp, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockReadOnly)

                    If objOwner.state Then
                        Do While Not _cancelRequested And Not objOwner.EOF
                            ' Pending input is pumped so the cancel button can set
                            ' _cancelRequested, which the loop head checks before each object.
                            If ActiveDirectory.AdsConstants.GetInputState() <> 0 Then System.Windows.Forms.Application.DoEvents()
                            strAdsPath = objOwner("adspath").Value
                            Err.Clear()

                            ' When the bind fails, vDestinationFileName carries the error details,
                            ' and the else branch reads its first two elements.
                            If ActiveDirectory.AdHelper.ADsOpenObject(strAdsPath, sUserName, _password, Obj, vDestinationFileName) Then

                                objProcessingDlg.SetReportItemDescription("Processing: " & objOwner("Name").Value)
                                Err.Clear()
                                ' The mask includes the SACL so that the descriptor fetched by
                                ' GetInfoEx carries the SystemAcl read below. This must run before
                                ' GetInfoEx for the mask to apply.
                                Obj.SetOption(ActiveDirectory.AdsConstants.AdsOption.ADS_OPTION_SECURITY_MASK, ActiveDirectory.AdsConstants.SecurityInformation.ADS_SECURITY_INFO_DACL Or ActiveDirectory.AdsConstants.SecurityInformation.ADS_SECURITY_INFO_GROUP Or ActiveDirectory.AdsConstants.SecurityInformation.ADS_SECURITY_INFO_OWNER Or ActiveDirectory.AdsConstants.SecurityInformation.ADS_SECURITY_INFO_SACL)

                                Err.Clear()
                                Obj.GetInfoEx(New Object() {"cn", "objectGUID", "objectSID", "canonicalName", "ntSecurityDescriptor"}, 0)
                                objSD = Obj.Get("ntSecurityDescriptor")

                                ' A nonzero Err here means the properties or the descriptor could
                                ' not be read. The object is then skipped, but MoveNext still
                                ' runs.
                                If Err.Number = 0 Then
                                    Err.Clear()
                                    strObjGUID = String.Empty
                                    ' The GUID and the SID are each read in their own checked
                                    ' step. A missing one leaves an empty string instead of
                                    ' dropping the object.
                                    vSourceFileName = CType(Obj.Get("objectGUID"), Byte())

                                    If Err.Number = 0 Then
                                        ActiveDirectory.AdHelper.GetStringGUID(vSourceFileName, strObjGUID)
                                        If Not (IsNothing(vSourceFileName)) Then vSourceFileName = Nothing
                                    End If
                                    Err.Clear()
                                    strObjSID = String.Empty
                                    arrObjSID = CType(Obj.Get("objectSID"), Byte())

                                    If Err.Number = 0 Then
                                        ActiveDirectory.AdHelper.GetStringSID(arrObjSID, strObjSID)
                                        If Not (IsNothing(arrObjSID)) Then arrObjSID = Nothing
                                    End If
                                    Err.Clear()
                                    strFqdn = String.Empty
                                    strFqdn = Obj.Get("canonicalName")
                                    ' If canonicalName cannot be read, the distinguishedName
                                    ' column of the enumeration row is used instead.
                                    If Err.Number <> 0 Then strFqdn = objOwner("distinguishedName").Value
                                    strOwner = String.Empty
                                    strOwner = objSD.Owner
                                    ' Only the SystemAcl is walked, so DescribeAce gives each line
                                    ' the audit word Success, Fail or All rather than Allow or
                                    ' Deny.
                                    colAccessControlList = objSD.SystemAcl
                                    ' The same dicPermissions goes to every DescribeAce call,
                                    ' where trustees are looked up in it to decide how child
                                    ' create and delete rights are listed.
                                    bIsObjectHasCreateORDeleteRight = ActiveDirectory.AdHelper.IsCreateOrDeleteRightPresentInACL(colAccessControlList, dicPermissions)

                                    For Each Ace In colAccessControlList
                                        Call DescribeAce(Ace, OwnerAces, dicPermissions)
                                        Err.Clear()
                                        strCn = String.Empty
                                        ' cn is trimmed, and when it is empty the object's name is
                                        ' used instead.
                                        strCn = Trim(Obj.Get("cn"))
                                        If ActiveDirectory.AdHelper.ISEmpty(strCn) Then
                                            Err.Clear()
                                            strCn = Obj.name
                                        End If

                                        ' OwnerAces is drained from the front, one row per line,
                                        ' so it is empty again before the next entry adds its
                                        ' lines.
                                        Do While OwnerAces.Count > 0
                                            Err.Clear()

                                            objRSTblADEnum.AddNew()
                                            objRSTblADEnum("Object Name") = strCn
                                            objRSTblADEnum("Object GUID") = strObjGUID
                                            objRSTblADEnum("Object SID") = strObjSID
                                            objRSTblADEnum("Fully qualified domain name of object") = strFqdn
                                            ' The Object Type column is filled only when
                                            ' _objectType is 4; any other value leaves it unset.
                                            If _objectType = 4 Then
                                                objRSTblADEnum("Object Type") = "Group"
                                            End If
                                            objRSTblADEnum("DomainName") = _domainName
                                            objRSTblADEnum("HostName") = _hostName
                                            objRSTblADEnum("TargetHostName") = _targetHost
                                            objRSTblADEnum("Owner") = strOwner
                                            objRSTblADEnum("Name") = OwnerAces.Item(0).AccountName
                                            objRSTblADEnum("Type") = OwnerAces.Item(0).ACEType
                                            objRSTblADEnum("Permissions") = OwnerAces.Item(0).Permission
                                            objRSTblADEnum("Inherited") = OwnerAces.Item(0).InheritedAce
                                            objRSTblADEnum("Apply To") = OwnerAces.Item(0).ObjectNameToWhichACEApplies
                                            objRSTblADEnum.Update()

                                            ' Err here covers any failed field assignment or the
                                            ' Update itself. The failure is logged and the pending
                                            ' row is cancelled so it does not carry into the next
                                            ' AddNew.
                                            If Err.Number <> 0 Then
                                                ActiveDirectory.AdHelper.WriteToLog(Err.Number, Err.Description, "Group", GetReportName(_reportName))
                                                objRSTblADEnum.CancelUpdate()
                                            End If
                                            Err.Clear()
                                            ' The line is removed even when its row failed. A bad
                                            ' line is dropped rather than retried, which keeps the
                                            ' loop from running forever.
                                            OwnerAces.RemoveAt(0)
                                        Loop
                                    Next

                                End If

                            Else

                                ActiveDirectory.AdHelper.SetErrorInfo(_errorSource, _hostName, _targetHost, _reportName, "Bind to: " & strAdsPath, vDestinationFileName(0), vDestinationFileName(1), "Group", GetReportName(_reportName))

                                ' The return value specifies whether critical errors occurred
                                If ActiveDirectory.AdHelper.IsCriticalErrorCode(vDestinationFileName(0)) Then Exit Do
                                If Not IsNothing(vDestinationFileName) Then vDestinationFileName = Nothing

                            End If
                            ' MoveNext runs on both paths, including after an object was skipped
                            ' or a non-critical bind failure.
                            objOwner.MoveNext()
                        Loop
                    End If
                End If
                objRSTblADEnum.Close()
                If objOwner.state Then objOwner.Close()
            End If
            objRSAcl.Close()
            If objTemp.state Then objTemp.Close()
        End If
        dicPermissions.Clear()
        If Not (IsNothing(vDestinationFileName)) Then vDestinationFileName = Nothing

        ' These guarded closes cover paths where an earlier open failed and the nested closes were
        ' skipped. Resume Next lets calls on objects that were never created pass.
        If objTemp.state Then objTemp.Close()
        If objOwner.state Then objOwner.Close()
        If objRSAcl.state Then objRSAcl.Close()
        If objRSTblADEnum.state Then objRSTblADEnum.Close()
        If Not (IsNothing(vSourceFileName)) Then vSourceFileName = Nothing
        If Not (IsNothing(arrObjSID)) Then arrObjSID = Nothing
        ' All references are released at the end, whichever path the loop took.
        OwnerAces = Nothing
        Obj = Nothing
        objTemp = Nothing
        objOwner = Nothing
        objRSAcl = Nothing
        objRSTblADEnum = Nothing
    End Sub
#End Region
End Class
End Namespace
