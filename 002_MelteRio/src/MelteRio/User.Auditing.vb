' Exports the audit entries (SACL) of directory objects into a report database. Object ADsPaths
' are read from tblADEnum in the enumeration database, filtered by target host and class, and each
' object is bound with the supplied credentials. Its security descriptor is read, and one row per
' permission entry goes into _tableName in the report database. Error handling is On Error Resume
' Next, so each step's success is judged by Err.Number, which is cleared before each checked call.
' The loop ends on _stopRequested, on a critical bind error or at the end of the enumeration, and
' the closing block releases whatever is still open.
Imports ActiveDirectory

Namespace MelteRio
Partial Public Class User

    ''' <summary>
    ''' Both paths must name Jet databases, and the report database must hold _tableName with every
    ''' column written below; none of the three ByRef arguments is assigned here.
    ''' </summary>
    Private Sub ExportAclReport(ByRef strEnumDbPath As String, ByRef strReportDbPath As String, ByRef strUserName As String)
        ' A failing call does not stop the method, so the Err.Number checks are the only error
        ' signal and the cleanup at the end runs even when a connection fails to open.
        On Error Resume Next

        Dim objAce As Object
        Dim objSystemAcl As Object
        Dim SecurityDescr As Object
        Dim bIsCreateDeleteRightPresent As Boolean
        Dim bytObjectGUID() As Byte = Nothing
        Dim bytObjectSID() As Byte = Nothing
        ' Shared by every object and ACE processed in this call, filled through the helper calls
        ' and emptied only once, after the loop.
        Dim dictGATs As Dictionary(Of String, UserRightsEntry)
        ' Works as a queue: the entries produced for one ACE are all written and removed before
        ' the next ACE is processed.
        Dim collPermissions As List(Of AccessControlEntry)
        Dim cEnumDB As Object = Nothing
        Dim cDB As Object
        Dim rsEnumData As Object = Nothing
        Dim rsData As Object
        Dim objTargetObject As Object = Nothing
        Dim strAdsPath As String
        Dim strObjectDN As String
        Dim strObjectGUID As String
        Dim strAccountName As String
        Dim strOwner As String
        Dim strQuery As String
        Dim strObjectSID As String
        Dim objErr As Object = Nothing

        cDB = Nothing
        rsData = Nothing

        cEnumDB = CreateObject("ADODB.Connection")
        cDB = CreateObject("ADODB.Connection")

        collPermissions = New List(Of AccessControlEntry)
        dictGATs = New Dictionary(Of String, UserRightsEntry)

        objProcessingDlg.SetReportDescription("Collecting '" & GetReportCategory(_reportName) & "' report for '" & _domainName & "'")
        objProcessingDlg.EnableCancelButton(True)
        cDB.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & strReportDbPath)

        If cDB.state Then
            rsData = CreateObject("ADODB.Recordset")
            ' The condition 1=2 matches no row, so the recordset opens empty but carries the
            ' table's columns, and the dynamic cursor with optimistic locking lets rows be added
            ' through it.
            strQuery = "Select * from " & _tableName & " where 1=2"
            rsData.Open(strQuery, cDB, DirectoryConstants.CursorType.adOpenDynamic, DirectoryConstants.LockType.adLockOptimistic)
            If rsData.state Then
                cEnumDB.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & strEnumDbPath)

                If cEnumDB.state Then
                    rsEnumData = CreateObject("ADODB.Recordset")
                    ' Forward-only and read-only because each enumerated row is read once, in
                    ' order.
                    rsEnumData.Open("Select * from tblADEnum where [HostName] = " &
                                      DirectoryUtilities.Quotes(_targetHostName) & " And [ClassName] = " &
                                      DirectoryUtilities.Quotes(_className), cEnumDB, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockReadOnly)
                    If rsEnumData.state Then
                        Do While Not _stopRequested And Not rsEnumData.EOF
                            ' Pumps window messages only when input is pending, which keeps the
                            ' progress dialog responsive without yielding on every row.
                            If DirectoryConstants.GetInputState() <> 0 Then System.Windows.Forms.Application.DoEvents()
                            strAdsPath = rsEnumData("adspath").Value

                            Err.Clear()

                            ' On success objTargetObject is bound; on failure objErr is used below
                            ' with its first element as the error code and its second as the
                            ' description.
                            If DirectoryUtilities.ADsOpenObject(strAdsPath,
                                            strUserName, _password, objTargetObject, objErr) Then
                                objProcessingDlg.SetReportItemDescription("Processing: " & rsEnumData("Name").Value)

                                Err.Clear()

                                ' Requests owner, group, DACL and SACL parts so that the
                                ' descriptor fetched next carries the SystemAcl read below.
                                objTargetObject.SetOption(DirectoryConstants.AdsOption.ADS_OPTION_SECURITY_MASK, DirectoryConstants.SecurityInformation.ADS_SECURITY_INFO_OWNER Or DirectoryConstants.SecurityInformation.ADS_SECURITY_INFO_GROUP Or DirectoryConstants.SecurityInformation.ADS_SECURITY_INFO_DACL Or DirectoryConstants.SecurityInformation.ADS_SECURITY_INFO_SACL)
                                Err.Clear()
                                ' Loads all needed attributes into the property cache in one round
                                ' trip, so the Get calls that follow read cached values.
                                objTargetObject.GetInfoEx(New Object() {"cn", "objectGUID", "objectSID", "canonicalName", "ntSecurityDescriptor"}, 0)

                                SecurityDescr = objTargetObject.Get("ntSecurityDescriptor")

                                ' Only the descriptor read gates the object; if it failed, the
                                ' object adds no rows and the loop moves on.
                                If Err.Number = 0 Then
                                    'Get the Object's canonical name, GUID and SID
                                    Err.Clear()
                                    strObjectGUID = String.Empty
                                    bytObjectGUID = objTargetObject.Get("objectGUID")

                                    ' If the GUID read fails, strObjectGUID stays empty and rows
                                    ' are still written with an empty GUID; the SID below behaves
                                    ' the same way.
                                    If Err.Number = 0 Then
                                        DirectoryUtilities.GetStringGUID(bytObjectGUID, strObjectGUID)
                                        If Not IsNothing(bytObjectGUID) Then bytObjectGUID = Nothing
                                    End If

                                    Err.Clear()
                                    strObjectSID = String.Empty
                                    bytObjectSID = objTargetObject.Get("objectSID")

                                    If Err.Number = 0 Then
                                        DirectoryUtilities.GetStringSID(bytObjectSID, strObjectSID)
                                        If Not IsNothing(bytObjectSID) Then bytObjectSID = Nothing
                                    End If

                                    Err.Clear()
                                    strObjectDN = String.Empty
                                    strObjectDN = objTargetObject.Get("canonicalName")
                                    ' When canonicalName cannot be read, the distinguishedName
                                    ' column of the enumeration row is stored instead.
                                    If Err.Number <> 0 Then strObjectDN = rsEnumData("distinguishedName").Value

                                    strOwner = String.Empty
                                    strOwner = SecurityDescr.Owner

                                    objSystemAcl = SecurityDescr.SystemAcl
                                    ' Receives the same dictGATs that AppendAceSecurityInfo uses,
                                    ' so both helpers work against one shared dictionary.
                                    bIsCreateDeleteRightPresent = DirectoryUtilities.IsCreateOrDeleteRightPresentInACL(objSystemAcl, dictGATs)

                                    ' An object whose SACL has no entries produces no rows.
                                    For Each objAce In objSystemAcl
                                        AppendAceSecurityInfo(objAce, collPermissions, dictGATs)

                                        strAccountName = String.Empty
                                        ' Re-read for each ACE; if cn comes back empty, the
                                        ' object's name property is used instead.
                                        strAccountName = Trim(objTargetObject.Get("cn"))

                                        If DirectoryUtilities.ISEmpty(strAccountName) Then
                                            Err.Clear()
                                            strAccountName = objTargetObject.name
                                        End If

                                        ' For example, if an ACE yields two entries, two rows are
                                        ' added and then the list is empty again before the next
                                        ' ACE.
                                        While collPermissions.Count > 0
                                            Err.Clear()
                                            rsData.AddNew()

                                            rsData("Object Name") = strAccountName
                                            rsData("Object GUID") = strObjectGUID
                                            rsData("Object SID") = strObjectSID

                                            rsData("Fully qualified domain name of object") = strObjectDN
                                            ' The Object Type column is written only when
                                            ' _objectKind equals 4; otherwise the row keeps
                                            ' whatever the table supplies.
                                            If _objectKind = 4 Then rsData("Object Type") = "User"

                                            rsData("DomainName") = _domainName
                                            rsData("HostName") = _hostName
                                            rsData("TargetHostName") = _targetHostName
                                            rsData("Owner") = strOwner
                                            rsData("Name") = collPermissions(0).AccountName
                                            rsData("Type") = collPermissions(0).ACEType
                                            rsData("Permissions") = collPermissions(0).Permission
                                            rsData("Inherited") = collPermissions(0).InheritedAce
                                            rsData("Apply To") = collPermissions(0).ObjectNameToWhichACEApplies

                                            rsData.Update()

                                            ' A failed update is logged and the pending new row is
                                            ' cancelled, so the next AddNew does not start on a
                                            ' half-filled record.
                                            If Err.Number <> 0 Then
                                                DirectoryUtilities.WriteToLog(Err.Number, Err.Description, "User", GetReportCategory(_reportName))
                                                rsData.CancelUpdate()
                                            End If

                                            Err.Clear()
                                            ' The front entry is removed even after a failed
                                            ' write, which guarantees the While loop ends.
                                            collPermissions.RemoveAt(0)

                                        End While
                                    Next

                                End If
                            Else
                                DirectoryUtilities.SetErrorInfo(_errorSource, _hostName, _hostName, _reportName,
                                            "Bind to: " & strAdsPath, objErr(0), objErr(1), "User",
                                            GetReportCategory(_reportName))

                                ' A critical bind error stops the whole enumeration; any other
                                ' bind failure only skips this object.
                                If DirectoryUtilities.IsCriticalErrorCode(objErr(0)) Then Exit Do

                                If Not IsNothing(objErr) Then objErr = Nothing
                            End If

                            ' Reached after both successful and failed binds, so every enumerated
                            ' row is visited once.
                            rsEnumData.MoveNext()
                        Loop

                    End If

                End If

                rsData.Close()
                If rsEnumData.state Then rsEnumData.Close()

            End If

            cDB.Close()
            If cEnumDB.state Then cEnumDB.Close()

        End If

        ' This closing block checks state again because an early exit above can leave connections
        ' or recordsets open that the inner branches did not close.
        dictGATs.Clear()

        If cEnumDB.state Then cEnumDB.Close()
        If rsEnumData.state Then rsEnumData.Close()
        If cDB.state Then cDB.Close()
        If rsData.state Then rsData.Close()

        If Not IsNothing(objErr) Then objErr = Nothing
        If Not IsNothing(bytObjectGUID) Then bytObjectGUID = Nothing
        If Not IsNothing(bytObjectSID) Then bytObjectSID = Nothing

        ' Dropping the references releases the COM connection and recordset objects along with the
        ' lists.
        collPermissions = Nothing
        objTargetObject = Nothing
        cEnumDB = Nothing
        rsEnumData = Nothing
        cDB = Nothing
        rsData = Nothing

    End Sub

End Class
End Namespace
