' Reads an inventory of directory objects for one host and class from an Access database, binds to
' each object with the stored credentials, and writes one report row per audit-ACL entry into a
' second Access database. AuditPasswordSettings drives the whole pass: an enumeration recordset
' supplies ADs paths, ProcessAce fills a trustee list from each SACL entry, and the report
' recordset receives rows as that list is drained. A SID dictionary is shared across every object
' for the whole run. Errors never throw because of On Error Resume Next, so each risky step is
' preceded by Err.Clear and followed by an Err.Number check.
Imports ActiveDirectory

Namespace MelteRio
Partial Public Class PasswordSettingsObject

#Region " Private Constants"

#End Region

#Region " Private Members "

#End Region

#Region " Methods "

    ''' <summary>
    ''' The three ByRef arguments are only read here; strUserName is paired with the _password field
    ''' for every bind.
    ''' </summary>
    Private Sub AuditPasswordSettings(ByRef strEnumDbName As String, ByRef strReportDbName As String, ByRef strUserName As String)
        On Error Resume Next
        Dim objEnumConnection As Object
        Dim objADsObj As Object = Nothing
        Dim objEnumRecordset As Object = Nothing
        Dim objSecurityDescriptorObj As Object
        Dim strObjectOwner As String
        Dim objAceObj As Object
        Dim objSystemACL As Object
        Dim objReportConnection As Object
        Dim strObjectFullyQualifiedDomainName As String
        Dim strObjectName As String
        Dim strADsPath As String
        Dim objReportRecordset As Object
        Dim objRetInfo As Object = Nothing
        ' Acts as a queue: ProcessAce appends entries and the inner While loop consumes them from
        ' the front until it is empty.
        Dim arrDACLTrustee As List(Of AccessControlEntry)
        ' Created once and cleared only at the end, so SID lookups gathered for one object stay
        ' available for every later object in the run.
        Dim dicSIDInfo As Dictionary(Of String, UserRightsEntry)
        Dim bIsACLPresent As Boolean

        objEnumConnection = Nothing
        objSystemACL = Nothing
        objAceObj = Nothing
        objSecurityDescriptorObj = Nothing
        objReportConnection = Nothing
        objReportRecordset = Nothing

        objEnumConnection = CreateObject("ADODB.Connection")

        ' This connection opens the report database (strReportDbName). The inventory comes from
        ' strEnumDbName instead.
        objReportConnection = CreateObject("ADODB.Connection")
        arrDACLTrustee = New List(Of AccessControlEntry)
        dicSIDInfo = New Dictionary(Of String, UserRightsEntry)

        objProcessingDlg.SetReportDescription("Collecting '" & GetReportTitle(_reportName) & "' report for '" & _domainName & "'")
        objProcessingDlg.EnableCancelButton(True)

        objReportConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & strReportDbName)
        If (CBool(objReportConnection.state)) Then
            objReportRecordset = CreateObject("ADODB.Recordset")
            ' The condition 1=2 matches no rows, so this opens an empty, updatable recordset that
            ' is used only for AddNew. The variable that later holds the object's name is borrowed
            ' here for the SQL text.
            strObjectFullyQualifiedDomainName = ("Select * from " & _tableName & " where 1=2")
            objReportRecordset.Open(strObjectFullyQualifiedDomainName, objReportConnection, DirectoryConstants.CursorType.adOpenDynamic, DirectoryConstants.LockType.adLockOptimistic)
            If (CBool(objReportRecordset.state)) Then
                objEnumConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & strEnumDbName)
                If CBool(objEnumConnection.state) Then
                    objEnumRecordset = CreateObject("ADODB.Recordset")
                    ' Forward-only and read-only is enough because the rows are read once, in
                    ' order, and never changed.
                    objEnumRecordset.Open("Select * from tblADEnum where [HostName] = " & DirectoryUtilities.Quotes(_hostName) & " And [ClassName] = " & DirectoryUtilities.Quotes(_className), objEnumConnection, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockReadOnly)
                    If CBool(objEnumRecordset.state) Then
                        ' The pass ends at the end of the inventory or as soon as _stopRequested
                        ' is set, whichever comes first.
                        While Not _stopRequested And Not objEnumRecordset.EOF
                            ' Pending input is pumped only when Windows reports some, which keeps
                            ' the processing dialog responsive without calling DoEvents on every
                            ' row.
                            If DirectoryConstants.GetInputState() <> 0 Then
                                System.Windows.Forms.Application.DoEvents()
                            End If

                            strADsPath = objEnumRecordset("adspath").Value
                            Err.Clear()
                            ' When the bind fails, objRetInfo carries an error code at index 0 and
                            ' a description at index 1, which the Else branch reports.
                            If DirectoryUtilities.ADsOpenObject(strADsPath, strUserName, _password, objADsObj, objRetInfo) Then
                                objProcessingDlg.SetReportItemDescription("Processing: " & objEnumRecordset("Name").Value)
                                Err.Clear()

                                ' The mask includes SACL because the code below reads SystemAcl.
                                ' Without that flag, the descriptor returned would not carry the
                                ' audit list.
                                objADsObj.SetOption(DirectoryConstants.AdsOption.ADS_OPTION_SECURITY_MASK, DirectoryConstants.SecurityInformation.ADS_SECURITY_INFO_DACL Or DirectoryConstants.SecurityInformation.ADS_SECURITY_INFO_GROUP Or DirectoryConstants.SecurityInformation.ADS_SECURITY_INFO_OWNER Or DirectoryConstants.SecurityInformation.ADS_SECURITY_INFO_SACL)

                                Err.Clear()
                                ' This loads the three attributes into the property cache in one
                                ' round trip before the Get calls read them.
                                objADsObj.GetInfoEx(New Object() {"cn", "canonicalName", "ntSecurityDescriptor"}, 0)
                                objSecurityDescriptorObj = objADsObj.Get("ntSecurityDescriptor")

                                ' Err was cleared just before GetInfoEx, so a failure in either
                                ' that call or the descriptor Get skips the object without writing
                                ' a log entry.
                                If Err.Number = 0 Then
                                    Err.Clear()
                                    strObjectFullyQualifiedDomainName = String.Empty
                                    ' If canonicalName cannot be read, the distinguishedName
                                    ' stored in the inventory row is used as the qualified name.
                                    strObjectFullyQualifiedDomainName = objADsObj.Get("canonicalName")
                                    If (Err.Number <> 0) Then
                                        strObjectFullyQualifiedDomainName = objEnumRecordset("distinguishedName").Value
                                    End If
                                    strObjectOwner = objSecurityDescriptorObj.Owner
                                    objSystemACL = objSecurityDescriptorObj.SystemAcl

                                    bIsACLPresent = DirectoryUtilities.IsCreateOrDeleteRightPresentInACL(objSystemACL, dicSIDInfo)

                                    ' Each audit entry goes to ProcessAce, and the list it fills
                                    ' is written out and emptied before the next entry. For
                                    ' example, two entries added for one ACE produce two rows, and
                                    ' the count is back to 0 afterwards.
                                    For Each objAceObj In objSystemACL
                                        Call ProcessAce(objAceObj, arrDACLTrustee, dicSIDInfo)

                                        strObjectName = String.Empty
                                        ' The name is read again on every ACE. When cn is blank,
                                        ' the ADSI name property is used instead.
                                        strObjectName = Trim(objADsObj.Get("cn"))

                                        If DirectoryUtilities.ISEmpty(strObjectName) Then
                                            Err.Clear()
                                            strObjectName = objADsObj.name
                                        End If

                                        While arrDACLTrustee.Count > 0
                                            Err.Clear()
                                            objReportRecordset.AddNew()
                                            objReportRecordset("Object Name") = strObjectName
                                            objReportRecordset("Fully qualified domain name of object") = strObjectFullyQualifiedDomainName
                                            ' Object Type is filled only when _objectType is 4;
                                            ' otherwise that column keeps the database default.
                                            If _objectType = 4 Then
                                                objReportRecordset("Object Type") = "Password Settings Object"
                                            End If
                                            objReportRecordset("DomainName") = _domainName
                                            objReportRecordset("HostName") = _hostName
                                            objReportRecordset("Owner") = strObjectOwner
                                            objReportRecordset("Name") = arrDACLTrustee.Item(0).AccountName
                                            objReportRecordset("Type") = arrDACLTrustee.Item(0).ACEType
                                            objReportRecordset("Permissions") = arrDACLTrustee.Item(0).Permission

                                            objReportRecordset("Inherited") = arrDACLTrustee.Item(0).InheritedAce
                                            objReportRecordset("Apply To") = arrDACLTrustee.Item(0).ObjectNameToWhichACEApplies
                                            objReportRecordset.Update()
                                            ' A failed Update is logged, and CancelUpdate discards
                                            ' the pending row so the next AddNew starts clean.
                                            ' RemoveAt still runs, so a bad entry cannot make the
                                            ' loop repeat forever.
                                            If (Err.Number <> 0) Then
                                                Call DirectoryUtilities.WriteToLog(Err.Number, Err.Description, "PasswordSettingsObject", GetReportTitle(_reportName))
                                                objReportRecordset.CancelUpdate()
                                            End If
                                            Err.Clear()
                                            arrDACLTrustee.RemoveAt(0)
                                        End While
                                    Next objAceObj
                                End If
                            Else
                                ' Bind failures are recorded against the host. A critical code
                                ' ends the whole enumeration, while any other code moves on to the
                                ' next inventory row with objRetInfo reset.
                                Call DirectoryUtilities.SetErrorInfo(_errorSource, _hostName, _hostName, _reportName, "Bind to: " & strADsPath, objRetInfo(0), CStr(objRetInfo(1)), "PasswordSettingsObject", GetReportTitle(_reportName))
                                If DirectoryUtilities.IsCriticalErrorCode(objRetInfo(0)) Then
                                    Exit While
                                End If
                                If Not IsNothing(objRetInfo) Then
                                    objRetInfo = Nothing
                                End If
                            End If

                            'Advance to the next record
                            objEnumRecordset.MoveNext()
                        End While
                    End If
                End If

                ' The report recordset is closed here only when it opened; a report connection
                ' that failed to open skips this block and relies on the cleanup below.
                objReportRecordset.Close()
                If objEnumRecordset.state Then
                    objEnumRecordset.Close()
                End If
            End If

            objReportConnection.Close()
            If objEnumConnection.state Then
                objEnumConnection.Close()
            End If
        End If

        'Cleanup
        dicSIDInfo.Clear()
        ' The cleanup repeats the close calls to cover every path that stopped partway. Under On
        ' Error Resume Next, any property call on an object that was never created or is already
        ' closed raises an error that is ignored.
        If objEnumConnection.state Then
            objEnumConnection.Close()
        End If
        If objEnumRecordset.state Then
            objEnumRecordset.Close()
        End If

        If objReportConnection.state Then
            objReportConnection.Close()
        End If

        If objReportRecordset.state Then
            objReportRecordset.Close()
        End If

        If (Not IsNothing(objRetInfo)) Then
            objRetInfo = Nothing
        End If

        ' Releasing the references lets the COM connections, recordsets and the bound directory
        ' object be freed once the method returns.
        arrDACLTrustee = Nothing
        objADsObj = Nothing
        objEnumConnection = Nothing
        objEnumRecordset = Nothing
        objReportConnection = Nothing
        objReportRecordset = Nothing

    End Sub
#End Region

End Class

End Namespace
