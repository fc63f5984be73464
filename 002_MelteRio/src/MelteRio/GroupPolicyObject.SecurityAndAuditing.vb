' Builds report rows from the security descriptors of directory objects listed in an enumeration
' table, one row per entry derived from each access control entry. Both methods follow the same
' path. They open an output recordset on `_tableName` and a read-only recordset of `tblADEnum`
' rows for `_targetHost` and `_className`. They then bind to each row's `AdsPath` with the
' caller's user name and `_password`, read the descriptor, and write one row per entry.
' `GetGpoSecurity` walks the discretionary ACL. `GetGpoAuditing` first widens the security mask,
' then walks the system ACL. Both share the progress dialog, the `_cancelled` flag and the error
' helpers in `DirectoryUtilities`.
Option Strict Off
Option Explicit On

Imports ActiveDirectory

Namespace MelteRio
Partial Public Class GroupPolicyObject


    'Local variable(s) to hold property value(s)

    Private Sub GetGpoSecurity(ByRef p_strADEnumConnectionString As String, ByRef p_strEVRENOConnectionString As String, ByRef p_strUserName As String)
        ' With Resume Next, any failing statement falls through to the next one. Each checked step
        ' therefore clears `Err` before the call and tests `Err.Number` right after it, and
        ' unchecked failures pass silently.
        On Error Resume Next

        Dim objContainer As Object
        Dim objSecuritySettings As Object
        Dim objDACL As Object
        Dim currentAce As Object
        Dim bIsCreateDeleteChildPresent As Boolean
        ' The dictionary is passed to both the ACL check and `BuildAceEntries`. `aceList` is a
        ' per-ACE work queue that is emptied before the next ACE is read.
        Dim dictionaryOfSecuritySettings As New System.Collections.Generic.Dictionary(Of String, UserRightsEntry)
        Dim aceList As New System.Collections.Generic.List(Of AccessControlEntry)
        Dim objADEnum As Object = Nothing
        Dim objConn1 As Object = Nothing
        Dim objConn2 As Object = Nothing
        Dim objEVRENORs As Object = Nothing
        Dim sAdsPath As String
        Dim sFQDN As String
        Dim sCN As String
        Dim sDisplayName As String
        Dim sSQL As String
        ' On a failed bind, `ADsOpenObject` fills this, and its first two items are passed to the
        ' error helpers.
        Dim arrAdsOpenErrors As Object = Nothing

        objProcessingDlg.SetReportDescription("Collecting '" & GetReportName(_reportId) & "' report for '" & _domainName & "'")
        objProcessingDlg.EnableCancelButton(True)

        ' The output side is opened before the source side. A failure at any level skips the rest
        ' and goes straight to the cleanup block, which closes whatever did open.
        If DirectoryUtilities.OpenConnection(objConn2, p_strEVRENOConnectionString) Then
            ' The condition 1=2 matches no rows, so this returns an empty but updatable recordset
            ' with the table's columns, used only for `AddNew`.
            sSQL = "SELECT * FROM " & _tableName & " WHERE 1=2"
            If DirectoryUtilities.OpenRecordSet(objEVRENORs, sSQL, objConn2, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockOptimistic, DirectoryConstants.CursorLocation.adUseServer) Then
                If DirectoryUtilities.OpenConnection(objConn1, p_strADEnumConnectionString) Then
                    ' Only enumeration rows for this target host and class with enumerator 1 are
                    ' read, forward-only and read-only.
                    If DirectoryUtilities.OpenRecordSet(objADEnum, "SELECT * FROM [tblADEnum] WHERE [HostName] = " & DirectoryUtilities.Quotes(_targetHost) & " And [ClassName] = " & DirectoryUtilities.Quotes(_className) & " AND [Enumerator ID] = " & 1, objConn1, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockReadOnly, DirectoryConstants.CursorLocation.adUseServer) Then
                        ' Cancellation is checked once per enumeration row, so the object being
                        ' processed finishes writing its rows before the loop stops.
                        While Not _cancelled And Not objADEnum.EOF
                            ' Messages are pumped only when input is pending, so the enabled
                            ' cancel button and the dialog stay responsive without paying for
                            ' `DoEvents` on every row.
                            If DirectoryConstants.GetInputState() <> 0 Then
                                System.Windows.Forms.Application.DoEvents()
                            End If
                            sAdsPath = objADEnum("AdsPath").Value
                            Err.Clear()
                            ' Only a successful bind reads the object. A failure goes to the
                            ' `Else` branch, which records the error and may end the loop.
                            If DirectoryUtilities.ADsOpenObject(sAdsPath, p_strUserName, _password, objContainer, arrAdsOpenErrors) Then
                                ' Loads only these four attributes into the property cache before
                                ' the `Get` calls below.
                                objContainer.GetInfoEx(New Object() {"cn", "canonicalName", "displayName", "ntSecurityDescriptor"}, 0)
                                Err.Clear()
                                ' Resetting first matters under Resume Next: a failed `Get` leaves
                                ' the variable untouched, and without this the previous object's
                                ' name would carry over.
                                sDisplayName = String.Empty
                                sDisplayName = Trim(objContainer.Get("displayName"))
                                objProcessingDlg.SetReportItemDescription("Processing: " & sDisplayName)
                                Err.Clear()
                                objSecuritySettings = objContainer.Get("ntSecurityDescriptor")
                                ' If the descriptor cannot be read, no rows are written for this
                                ' object and the loop moves to the next row.
                                If Err.Number = 0 Then
                                    Err.Clear()
                                    sFQDN = String.Empty
                                    ' When `canonicalName` cannot be read, the enumeration row's
                                    ' `distinguishedName` column is used instead.
                                    sFQDN = objContainer.Get("canonicalName")
                                    If Err.Number <> 0 Then
                                        sFQDN = objADEnum("distinguishedName").Value
                                    End If
                                    Err.Clear()
                                    sCN = String.Empty
                                    sCN = Trim(objContainer.Get("cn"))
                                    Dim sOwnerName As String = String.Empty
                                    ' The owner read once here is repeated on every row written
                                    ' for this object.
                                    sOwnerName = objSecuritySettings.Owner
                                    objDACL = objSecuritySettings.DiscretionaryAcl
                                    ' Receives the same dictionary that `BuildAceEntries` gets for
                                    ' each ACE below.
                                    bIsCreateDeleteChildPresent = DirectoryUtilities.IsCreateOrDeleteRightPresentInACL(objDACL, dictionaryOfSecuritySettings)
                                    ' Each ACE can expand to zero or more entries. If
                                    ' `BuildAceEntries` adds two entries for one ACE, the inner
                                    ' loop writes two rows, then the next ACE is read with an
                                    ' empty list.
                                    For Each currentAce In objDACL
                                        BuildAceEntries(currentAce, aceList, dictionaryOfSecuritySettings)

                                        ' Drains the queue from the front: item 0 is written, then
                                        ' removed, until none remain.
                                        While aceList.Count > 0

                                            Err.Clear()
                                            objEVRENORs.AddNew()
                                            objEVRENORs("DomainName") = _domainName
                                            objEVRENORs("HostName") = _hostName
                                            ' Objects of type 4 get the fixed "Group Policy
                                            ' Object" label below. All other types instead get the
                                            ' target host, a second domain column and the trimmed
                                            ' `cn` as unique ID.
                                            If _objectType <> 4 Then
                                                objEVRENORs("TargetHostName") = _targetHost
                                                objEVRENORs("Domain Name") = _domainName
                                                objEVRENORs("Unique ID") = sCN
                                            End If
                                            objEVRENORs("Object Name") = sDisplayName
                                            objEVRENORs("Fully qualified domain name of object") = sFQDN
                                            If _objectType = 4 Then
                                                objEVRENORs("Object Type") = "Group Policy Object"
                                            End If
                                            objEVRENORs("Owner") = sOwnerName
                                            objEVRENORs("Name") = aceList.Item(0).AccountName
                                            objEVRENORs("Type") = aceList.Item(0).ACEType
                                            objEVRENORs("Permissions") = aceList.Item(0).Permission
                                            objEVRENORs("Inherited") = aceList.Item(0).InheritedAce
                                            objEVRENORs("Apply To") = aceList.Item(0).ObjectNameToWhichACEApplies
                                            objEVRENORs.Update()
                                            ' A failed write is logged with the report name and
                                            ' cancelled so the pending new row is discarded and
                                            ' the next `AddNew` starts clean.
                                            If Err.Number <> 0 Then
                                                'Log error
                                                DirectoryUtilities.WriteToLog(Err.Number, Err.Description, "GroupPolicyObject", GetReportName(_reportId))
                                                objEVRENORs.CancelUpdate()
                                            End If
                                            ' Removal runs whether or not the write succeeded, so
                                            ' a row that fails still leaves the queue and the loop
                                            ' cannot spin on it.
                                            aceList.RemoveAt(0)
                                        End While
                                    Next
                                End If
                            Else
                                'Error has occured while getting into the folder
                                DirectoryUtilities.SetErrorInfo(ErrorContext, _hostName, _targetHost, _reportId, "Bind to GPO: " & sAdsPath, arrAdsOpenErrors(0), arrAdsOpenErrors(1), "GroupPolicyObject", GetReportName(_reportId))
                                ' A critical bind error stops the whole enumeration but still
                                ' reaches the cleanup block. Other bind errors only skip this
                                ' object.
                                If DirectoryUtilities.IsCriticalErrorCode(arrAdsOpenErrors(0)) Then
                                    Exit While
                                End If
                                If Not IsNothing(arrAdsOpenErrors) Then
                                    arrAdsOpenErrors = Nothing
                                End If
                            End If
                            ' Advances in every case, including after a skipped or failed object.
                            objADEnum.MoveNext()
                        End While
                    End If
                End If
            End If
        End If

GetGPOSecurityExit:
        ' Cleanup runs on every path out of the nested opens. Recordsets are closed before their
        ' connections.
        DirectoryUtilities.CloseRecordset(objEVRENORs, True)
        DirectoryUtilities.CloseRecordset(objADEnum, True)
        DirectoryUtilities.CloseConnection(objConn2)
        DirectoryUtilities.CloseConnection(objConn1)
        objContainer = Nothing
        If Not IsNothing(arrAdsOpenErrors) Then
            arrAdsOpenErrors = Nothing
        End If
        ' Emptied so entries gathered for this run are not left in the dictionary.
        dictionaryOfSecuritySettings.Clear()
        Exit Sub

' Logs the current error under the method name and continues at the cleanup block above.
GetGPOSecurityError:
        DirectoryUtilities.WriteToLog(Err.Number, Err.Description, "GroupPolicyObject", "GetGPOSecurity")
        Resume GetGPOSecurityExit
    End Sub

    ''' <summary>
    ''' Same flow as `GetGpoSecurity`, but it reads the system ACL, so each row describes an audit
    ''' entry instead of a permission.
    ''' </summary>
    Private Sub GetGpoAuditing(ByRef p_strADEnumConnectionString As String, ByRef p_strEVRENOConnectionString As String, ByRef p_strUserName As String)
        On Error Resume Next

        Dim objContainer As Object
        Dim objSecuritySettings As Object
        Dim objSACL As Object
        Dim currentAce As Object
        Dim bIsCreateDeleteChildPresent As Boolean
        Dim dictionaryOfSecuritySettings As New System.Collections.Generic.Dictionary(Of String, UserRightsEntry)
        Dim aceList As New System.Collections.Generic.List(Of AccessControlEntry)
        Dim objADEnum As Object = Nothing
        Dim objConn1 As Object = Nothing
        Dim objConn2 As Object = Nothing
        Dim objEVRENORs As Object = Nothing
        Dim sAdsPath As String
        Dim sFQDN As String
        Dim sCN As String
        Dim sDisplayName As String
        Dim sSQL As String
        Dim arrAdsOpenErrors As Object = Nothing

        objProcessingDlg.SetReportDescription("Collecting '" & GetReportName(_reportId) & "' report for '" & _domainName & "'")
        objProcessingDlg.EnableCancelButton(True)

        If DirectoryUtilities.OpenConnection(objConn2, p_strEVRENOConnectionString) Then
            sSQL = "SELECT * FROM " & _tableName & " WHERE 1=2"
            If DirectoryUtilities.OpenRecordSet(objEVRENORs, sSQL, objConn2, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockOptimistic, DirectoryConstants.CursorLocation.adUseServer) Then
                If DirectoryUtilities.OpenConnection(objConn1, p_strADEnumConnectionString) Then
                    If DirectoryUtilities.OpenRecordSet(objADEnum, "SELECT * FROM [tblADEnum] WHERE [HostName] = " & DirectoryUtilities.Quotes(_targetHost) & " And [ClassName] = " & DirectoryUtilities.Quotes(_className) & " AND [Enumerator ID] = " & 1, objConn1, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockReadOnly, DirectoryConstants.CursorLocation.adUseServer) Then
                        While Not _cancelled And Not objADEnum.EOF
                            If DirectoryConstants.GetInputState() <> 0 Then
                                System.Windows.Forms.Application.DoEvents()
                            End If
                            sAdsPath = objADEnum("AdsPath").Value
                            Err.Clear()
                            If DirectoryUtilities.ADsOpenObject(sAdsPath, p_strUserName, _password, objContainer, arrAdsOpenErrors) Then
                                Err.Clear()

                                'Set the control option to read SACL
                                objContainer.SetOption(DirectoryConstants.AdsOption.ADS_OPTION_SECURITY_MASK, DirectoryConstants.SecurityInformation.ADS_SECURITY_INFO_DACL Or DirectoryConstants.SecurityInformation.ADS_SECURITY_INFO_OWNER Or DirectoryConstants.SecurityInformation.ADS_SECURITY_INFO_GROUP Or DirectoryConstants.SecurityInformation.ADS_SECURITY_INFO_SACL)

                                ' The mask is set before `GetInfoEx`, because it governs which
                                ' parts of `ntSecurityDescriptor` the load retrieves. Clearing
                                ' here means a failed `SetOption` does not stop the object. Only a
                                ' failed descriptor read below does.
                                Err.Clear()
                                objContainer.GetInfoEx(New Object() {"cn", "canonicalName", "displayName", "ntSecurityDescriptor"}, 0)
                                Err.Clear()
                                sDisplayName = String.Empty
                                sDisplayName = Trim(objContainer.Get("displayName"))
                                objProcessingDlg.SetReportItemDescription("Processing: " & sDisplayName)
                                Err.Clear()
                                objSecuritySettings = objContainer.Get("ntSecurityDescriptor")
                                ' A failed descriptor read skips the object, so no audit rows are
                                ' written for it.
                                If Err.Number = 0 Then
                                    'Process the AuditList of the Auditing
                                    Err.Clear()
                                    sFQDN = String.Empty
                                    sFQDN = objContainer.Get("canonicalName")
                                    If Err.Number <> 0 Then
                                        sFQDN = objADEnum("distinguishedName").Value
                                    End If
                                    Err.Clear()
                                    sCN = String.Empty
                                    sCN = Trim(objContainer.Get("cn"))
                                    Dim sOwnerName As String = String.Empty
                                    sOwnerName = objSecuritySettings.Owner
                                    ' The system ACL is only in the descriptor because the SACL
                                    ' bit was included in the mask above.
                                    objSACL = objSecuritySettings.SystemAcl
                                    bIsCreateDeleteChildPresent = DirectoryUtilities.IsCreateOrDeleteRightPresentInACL(objSACL, dictionaryOfSecuritySettings)
                                    ' Each audit ACE goes through the same `BuildAceEntries`
                                    ' expansion and row layout as the permission report.
                                    For Each currentAce In objSACL
                                        BuildAceEntries(currentAce, aceList, dictionaryOfSecuritySettings)

                                        ' Queue drain as in the security report: row from item 0,
                                        ' then removal, until empty.
                                        While aceList.Count > 0
                                            Err.Clear()
                                            objEVRENORs.AddNew()
                                            objEVRENORs("DomainName") = _domainName
                                            objEVRENORs("HostName") = _hostName
                                            If _objectType <> 4 Then
                                                objEVRENORs("TargetHostName") = _targetHost
                                                objEVRENORs("Domain Name") = _domainName
                                                objEVRENORs("Unique ID") = sCN
                                            End If
                                            objEVRENORs("Object Name") = sDisplayName
                                            objEVRENORs("Fully qualified domain name of object") = sFQDN
                                            If _objectType = 4 Then
                                                objEVRENORs("Object Type") = "Group Policy Object"
                                            End If
                                            objEVRENORs("Owner") = sOwnerName
                                            objEVRENORs("Name") = aceList.Item(0).AccountName
                                            objEVRENORs("Type") = aceList.Item(0).ACEType
                                            objEVRENORs("Permissions") = aceList.Item(0).Permission
                                            objEVRENORs("Inherited") = aceList.Item(0).InheritedAce
                                            objEVRENORs("Apply To") = aceList.Item(0).ObjectNameToWhichACEApplies
                                            objEVRENORs.Update()
                                            ' A failed write is logged and cancelled, so the
                                            ' pending new row is dropped before the next entry.
                                            If Err.Number <> 0 Then
                                                'Log error
                                                DirectoryUtilities.WriteToLog(Err.Number, Err.Description, "GroupPolicyObject", GetReportName(_reportId))
                                                objEVRENORs.CancelUpdate()
                                            End If
                                            aceList.RemoveAt(0)
                                        End While
                                    Next
                                End If
                            Else
                                'Error has occured while getting into the folder
                                DirectoryUtilities.SetErrorInfo(ErrorContext, _hostName, _targetHost, _reportId, "Bind to GPO: " & sAdsPath, arrAdsOpenErrors(0), arrAdsOpenErrors(1), "GroupPolicyObject", GetReportName(_reportId))
                                ' A critical bind error ends the enumeration. Other bind failures
                                ' only skip this object.
                                If DirectoryUtilities.IsCriticalErrorCode(arrAdsOpenErrors(0)) Then
                                    Exit While
                                End If
                                If Not IsNothing(arrAdsOpenErrors) Then
                                    arrAdsOpenErrors = Nothing
                                End If
                            End If
                            ' Moves to the next enumeration row whether or not this object
                            ' produced rows.
                            objADEnum.MoveNext()
                        End While
                    End If
                End If
            End If
        End If

' Every path ends here, closing both recordsets before their connections and releasing the bound
' object.
GetGPOAuditingExit:
        DirectoryUtilities.CloseRecordset(objEVRENORs, True)
        DirectoryUtilities.CloseRecordset(objADEnum, True)
        DirectoryUtilities.CloseConnection(objConn2)
        DirectoryUtilities.CloseConnection(objConn1)
        objContainer = Nothing
        If Not IsNothing(arrAdsOpenErrors) Then
            arrAdsOpenErrors = Nothing
        End If
        dictionaryOfSecuritySettings.Clear()
        Exit Sub

GetGPOAuditingError:
        DirectoryUtilities.WriteToLog(Err.Number, Err.Description, "GroupPolicyObject", "GetGPOAuditing")
        Resume GetGPOAuditingExit
    End Sub

End Class
End Namespace
