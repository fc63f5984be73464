' Builds the group report by reading the directory entries listed for the current target host and
' class in the tblADEnum table of one Jet database. It binds to each entry by its ADsPath with the
' given user name and the stored password, reads the group attributes, and appends one row per
' group to the _tableName table of a second Jet database. Errors are handled inline: each read is
' preceded by Err.Clear, so a missing or failing attribute leaves its default value and the row is
' still written. The loop ends at the last entry, when _cancelRequested becomes true, or when
' binding returns a critical error code, and all connections are then closed.
Option Explicit On

Namespace MelteRio
    Partial Public Class Group

        '------------------------------------------------------------
        Private Sub CollectGroupProperties(ByRef sADEnumDataFile As String,
                                           ByRef sReportDataFile As String,
                                           ByRef sUserName As String)

            ' With Resume Next a failing call just falls through to the next statement, so the
            ' Err.Clear calls below reset the error state and each Err.Number test reflects only
            ' the call just before it.
            On Error Resume Next

            Dim rsLocalRecordset As Object = Nothing
            Dim rsADsRecordset As Object = Nothing
            Dim cnADEnum As Object = Nothing
            Dim cn As Object = Nothing

            Dim sObjectGuidAsByteArr As Byte() = Nothing
            Dim ADsObjectSidAsByteArr As Byte() = Nothing
            Dim objADsObject As Object = Nothing
            Dim lGroupType As Integer

            Dim sADsPath As String
            Dim sDistinguishedName As String
            Dim sDisplayName As String
            Dim sAccountName As String
            Dim sGroupScope As String
            Dim sGroupType As String
            Dim sDescription As String
            Dim sMail As String
            Dim sNotes As String
            Dim PropArrByte As Object = Nothing

            'Create all connection objects
            cnADEnum = CreateObject("ADODB.Connection")
            cn = CreateObject("ADODB.Connection")

            'Set main processing dialog description
            Dim report As String = GetReportName(_reportName)
            objProcessingDlg.SetReportDescription("Collecting '" & report & "' report for '" & _domainName & "'")
            ' The loop below polls _cancelRequested on every record, so enabling Cancel here is
            ' what lets the user stop a long collection.
            objProcessingDlg.EnableCancelButton(True)

            'Open connection to EVRENO database
            cn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & sReportDataFile)
            ' A nonzero state means the connection opened; if Open failed, the error was skipped,
            ' state is 0, and only the cleanup at the end runs.
            If cn.state Then
                'Create new recordset
                rsLocalRecordset = CreateObject("ADODB.Recordset")

                'Open EVRENO recordset
                Dim strSQL As String = "Select * from " & _tableName & " where 1=2"
                ' The condition 1=2 matches no rows, so the recordset opens empty but carries the
                ' table's columns, which is all AddNew needs to append report rows.
                rsLocalRecordset.Open(strSQL, cn, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockPessimistic)

                If rsLocalRecordset.state Then
                    'Open connection to EVRENOEnum database
                    cnADEnum.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & sADEnumDataFile)
                    ' Reading from the enumeration database happens only after the report table is
                    ' ready, so no bind work is done that could not be stored.
                    If cnADEnum.state Then
                        'Create new recordset
                        rsADsRecordset = CreateObject("ADODB.Recordset")

                        ' Only the entries recorded for this target host and class are read, with
                        ' both values wrapped by Quotes before they go into the SQL text.
                        rsADsRecordset.Open("Select * from tblADEnum " &
                                    "where " &
                                    "[HostName] = " & ActiveDirectory.AdHelper.Quotes(_targetHost) & " And " &
                                    "[ClassName] = " & ActiveDirectory.AdHelper.Quotes(_className),
                                     cnADEnum, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockReadOnly)
                        If rsADsRecordset.state Then
                            Do While Not _cancelRequested And Not rsADsRecordset.EOF
                                ' Windows messages are pumped only when input is pending, which
                                ' keeps the dialog responsive and lets a Cancel click set the flag
                                ' the loop tests.
                                If ActiveDirectory.AdsConstants.GetInputState() <> 0 Then Call System.Windows.Forms.Application.DoEvents()
                                sADsPath = CStr(rsADsRecordset("adspath").Value)

                                Err.Clear()

                                ' On success the bound object is returned in objADsObject; on
                                ' failure PropArrByte carries the two error values passed on to
                                ' SetErrorInfo below.
                                If ActiveDirectory.AdHelper.ADsOpenObject(sADsPath, sUserName, _password, objADsObject, PropArrByte) Then
                                    objProcessingDlg.SetReportItemDescription("Processing: " & rsADsRecordset("Name").Value)

                                    Err.Clear()

                                    ' Loads the listed attributes into the object's property cache
                                    ' in one request before the individual Get calls read them.
                                    objADsObject.GetInfoEx(New Object() {"cn", "objectGUID", "objectSID", "canonicalName", "sAMAccountName", "groupType", "description", "mail", "info"}, 0)

                                    Err.Clear()

                                    Dim objectNameValue As String = String.Empty
                                    objectNameValue = Trim(objADsObject.Get("cn"))
                                    ' If cn is missing or blank, the object's name property is
                                    ' used instead, so the row still gets a name.
                                    If ActiveDirectory.AdHelper.ISEmpty(objectNameValue) Then
                                        Err.Clear()
                                        objectNameValue = objADsObject.name
                                    End If

                                    Err.Clear()

                                    Dim objectGuidValue As String = String.Empty
                                    sObjectGuidAsByteArr = objADsObject.Get("objectGUID") 'Object GUID
                                    ' The GUID bytes are converted to text only when Get
                                    ' succeeded; otherwise objectGuidValue stays empty in the row.
                                    If Err.Number = 0 Then
                                        Call ActiveDirectory.AdHelper.GetStringGUID(sObjectGuidAsByteArr, objectGuidValue)
                                        If Not IsNothing(sObjectGuidAsByteArr) Then sObjectGuidAsByteArr = Nothing
                                    End If

                                    Err.Clear()

                                    Dim objectSidValue As String = String.Empty
                                    ADsObjectSidAsByteArr = objADsObject.Get("objectSID") 'Object SID
                                    ' The SID is handled like the GUID: converted only on success,
                                    ' with the byte array released straight after.
                                    If Err.Number = 0 Then
                                        Call ActiveDirectory.AdHelper.GetStringSID(ADsObjectSidAsByteArr, objectSidValue)
                                        If Not IsNothing(ADsObjectSidAsByteArr) Then ADsObjectSidAsByteArr = Nothing
                                    End If

                                    Err.Clear()

                                    Dim canonicalNameValue As String = String.Empty
                                    canonicalNameValue = objADsObject.Get("canonicalName")
                                    ' When canonicalName cannot be read, the distinguished name
                                    ' from the enumeration row fills that column instead.
                                    If Err.Number <> 0 Then canonicalNameValue = rsADsRecordset("distinguishedName").Value

                                    sDistinguishedName = String.Empty
                                    sDistinguishedName = rsADsRecordset("distinguishedName").Value

                                    Err.Clear()

                                    sDisplayName = String.Empty
                                    sDisplayName = Trim(objADsObject.Get("displayName"))

                                    Err.Clear()

                                    sAccountName = ""
                                    sAccountName = Trim(objADsObject.Get("sAMAccountName"))

                                    Err.Clear()

                                    sGroupType = ""
                                    lGroupType = 0
                                    ' If this Get fails, lGroupType keeps 0, so the type stays
                                    ' empty and none of the scope bits below match, leaving the
                                    ' scope empty too.
                                    lGroupType = objADsObject.Get("groupType")

                                    'Determine the type of the group
                                    If Err.Number = 0 Then
                                        ' Only the top bit decides security versus distribution;
                                        ' for example &H80000002 has that bit set, giving
                                        ' "Security Group", and its bit 2 then gives "Global".
                                        If ((lGroupType And &H80000000) = &H80000000) Then
                                            sGroupType = "Security Group"
                                        Else
                                            sGroupType = "Distribution Group"
                                        End If
                                    End If

                                    'Determine the scope of the group
                                    sGroupScope = String.Empty
                                    ' Bits are tested in the order 2, 4, 8 and the first match
                                    ' wins, so a value with both 2 and 8 set is reported as
                                    ' Global.
                                    If ((lGroupType And 2) = 2) Then
                                        sGroupScope = "Global"
                                    ElseIf ((lGroupType And 4) = 4) Then
                                        sGroupScope = "Domain local"
                                    ElseIf ((lGroupType And 8) = 8) Then
                                        sGroupScope = "Universal"
                                    End If

                                    Err.Clear()

                                    sDescription = ""
                                    sDescription = Trim(objADsObject.Get("description"))

                                    Err.Clear()

                                    sMail = String.Empty
                                    sMail = Trim(objADsObject.Get("mail"))

                                    Err.Clear()

                                    sNotes = String.Empty
                                    sNotes = Trim(objADsObject.Get("info"))

                                    ' Clearing here means any error seen after Update comes from
                                    ' the field assignments or the Update itself, not from an
                                    ' attribute read.
                                    Err.Clear()

                                    'Add new record to the local database
                                    rsLocalRecordset.AddNew()
                                    rsLocalRecordset("DomainName") = _domainName
                                    rsLocalRecordset("HostName") = _hostName
                                    rsLocalRecordset("TargetHostName") = _targetHost
                                    rsLocalRecordset("Object Name") = objectNameValue
                                    rsLocalRecordset("Object GUID") = objectGuidValue
                                    rsLocalRecordset("Object SID") = objectSidValue
                                    rsLocalRecordset("Fully qualified domain name of object") = canonicalNameValue
                                    rsLocalRecordset("Distinguished Name") = sDistinguishedName
                                    rsLocalRecordset("Group Name (pre-Windows 2000)") = sAccountName
                                    rsLocalRecordset("Description") = sDescription
                                    rsLocalRecordset("E-mail") = sMail
                                    rsLocalRecordset("Group Scope") = sGroupScope
                                    rsLocalRecordset("Group Type") = sGroupType
                                    rsLocalRecordset("Notes") = sNotes
                                    rsLocalRecordset.Update()

                                    'Check for the error code
                                    If Err.Number <> 0 Then
                                        'Write to log
                                        ActiveDirectory.AdHelper.WriteToLog(Err.Number, Err.Description, "Group", GetReportName(_reportName))
                                        ' The pending new row is discarded after logging, so a row
                                        ' that failed to save is not left half written in the
                                        ' recordset.
                                        rsLocalRecordset.CancelUpdate()
                                    End If

                                    Err.Clear()
                                Else
                                    ' A failed bind is recorded with the host, target, report and
                                    ' the path tried, and the loop moves on to the next entry.
                                    ActiveDirectory.AdHelper.SetErrorInfo(_errorSource, _hostName, _targetHost, _reportName, "Bind to: " & sADsPath, PropArrByte(0), PropArrByte(1), "Group", GetReportName(_reportName))
                                    ' Critical codes stop the whole collection; any other bind
                                    ' failure skips only this entry.
                                    If ActiveDirectory.AdHelper.IsCriticalErrorCode(PropArrByte(0)) Then Exit Do
                                    If Not IsNothing(PropArrByte) Then PropArrByte = Nothing
                                End If

                                ' Advancing happens after both the success and failure branches,
                                ' so every enumerated entry is visited once.
                                rsADsRecordset.MoveNext()
                            Loop
                        End If
                    End If
                End If
            End If

            'Close all recordsets (if they are open)
            If cnADEnum.state Then cnADEnum.Close()
            ' Cleanup runs whether or not the opens succeeded; an error from testing a recordset
            ' that was never created is skipped by Resume Next.
            If rsADsRecordset.state Then rsADsRecordset.Close()
            If cn.state Then cn.Close()
            If rsLocalRecordset.state Then rsLocalRecordset.Close()

            If Not IsNothing(PropArrByte) Then PropArrByte = Nothing
            If Not IsNothing(sObjectGuidAsByteArr) Then sObjectGuidAsByteArr = Nothing
            If Not IsNothing(ADsObjectSidAsByteArr) Then ADsObjectSidAsByteArr = Nothing

            'Release objects
            objADsObject = Nothing
            ' Setting the connection and recordset variables to Nothing drops this method's
            ' references to the ADO objects once they are closed.
            cnADEnum = Nothing
            rsADsRecordset = Nothing
            cn = Nothing
            rsLocalRecordset = Nothing

            Exit Sub

ProcErr:
            ' Shows the error text in a message box and continues with the statement after the one
            ' that failed.
            MsgBox(Err.Description, MsgBoxStyle.OkOnly, "GetGroupGeneralProp - Error")
            Resume Next
        End Sub
    End Class
End Namespace
