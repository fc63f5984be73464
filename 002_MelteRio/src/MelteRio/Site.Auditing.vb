' Builds an audit report of directory objects by reading the objects enumerated for the target
' host and class from one Jet database. It binds to each object over ADSI with the supplied user
' name and the class's password, then reads its owner and system ACL, and appends report rows to
' another Jet database. The method depends on class state such as _tableName, _targetHost,
' _className, _objectType, _cancelRequested and the processing dialog. Failures are detected
' through Err rather than exceptions, so each tested step clears Err first.
Option Strict Off
Option Explicit On

Imports MelteRio.ActiveDirectory
Imports MelteRio.ActiveDirectory.AdHelper
Imports System.Windows.Forms

Namespace MelteRio
Partial Public Class Site

    ''' <summary>
    ''' strEnumDbPath is the database the objects are read from, and strReportDbPath is the database
    ''' the rows are written to. strUserName is used with _password for each bind.
    ''' </summary>
    Private Sub CollectAuditReport(ByRef strEnumDbPath As String, ByRef strReportDbPath As String, ByRef strUserName As String)
        ' With this in effect a failing call does not stop the method. Execution moves to the next
        ' line, so the Err.Number checks below are the only way a failure changes the flow.
        On Error Resume Next

        Dim objReportRecordSet As Object
        Dim objReportCon As Object
        Dim objEnumRecordSet As Object
        Dim objEnumCon As Object
        ' This cache is shared by IsCreateOrDeleteRightPresentInACL and CollectAceDetails across
        ' all objects in the run. It is emptied only after the loop.
        Dim objArrayOfACEs As Collections.Generic.Dictionary(Of String, AceCache)
        ' This queue is filled by CollectAceDetails for one ACE and drained into report rows
        ' before the next ACE.
        Dim objACEList As List(Of AceEntry)

        Dim strObjPath As String
        Dim objSystemAcl As Object

        Dim CurrentObjectCanonicalName As String
        Dim objAce As Object
        Dim varErrorInfo As Object
        Dim strObjectName As String
        Dim strSQL As String

        Dim strOwner As String
        Dim objSecurityDescriptor As Object

        Dim bPermissionPresent As Boolean
        Dim objLDAPObjectHandle As Object

        objEnumCon = CreateObject("ADODB.Connection")
        objReportCon = CreateObject("ADODB.Connection")

        objEnumRecordSet = Nothing

        objACEList = New List(Of AceEntry)

        objArrayOfACEs = New Collections.Generic.Dictionary(Of String, AceCache)

        objProcessingDlg.SetReportDescription("Collecting '" & GetReportName(_reportName) & "' report for '" & _domainName & "'")
        objProcessingDlg.EnableCancelButton(True)

        'Open report data
        objReportCon.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & strReportDbPath)

        ' An ADO state value other than zero means the connection opened. On failure every later
        ' step is skipped and only the final cleanup runs.
        If (objReportCon.state) Then

            objReportRecordSet = CreateObject("ADODB.Recordset")

            ' The condition 1=2 matches no rows. The recordset opens empty but carries the table's
            ' columns, which AddNew needs.
            strSQL = "Select * from " & _tableName & " where 1=2"

            'Open data recordset for Append
            objReportRecordSet.Open(strSQL, objReportCon, DirectoryConstants.CursorType.adOpenDynamic, DirectoryConstants.LockType.adLockOptimistic)

            If (objReportRecordSet.state) Then

                'Open enumeration data
                objEnumCon.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & strEnumDbPath)

                If (objEnumCon.state) Then

                    objEnumRecordSet = CreateObject("ADODB.Recordset")
                    ' The rows are read once, in order, so a forward-only, read-only cursor is
                    ' enough. Host and class values are wrapped by Quotes before they are joined
                    ' into the SQL.
                    objEnumRecordSet.Open("Select * from " & "tblADEnum" & " where [" & "HostName" & "] = " & Quotes(_targetHost) & " And [ClassName] = " & Quotes(_className), objEnumCon, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockReadOnly)

                    If (objEnumRecordSet.state) Then

                        ' Cancellation is checked once per enumerated object. Rows already updated
                        ' before a cancel stay in the report.
                        Do While Not _cancelRequested And Not objEnumRecordSet.EOF

                            ' Messages are pumped only when input is waiting, so the dialog and
                            ' its cancel button stay responsive without slowing every row.
                            If (AdsConstants.GetInputState() <> 0) Then Application.DoEvents()

                            strObjPath = objEnumRecordSet("adspath").Value
                            Err.Clear()

                            'Bind to the enumerated object
                            If (ADsOpenObject(strObjPath, strUserName, _password, objLDAPObjectHandle, varErrorInfo)) Then

                                objProcessingDlg.SetReportItemDescription("Processing: " & objEnumRecordSet("Name").Value)

                                Err.Clear()

                                ' The mask includes SACL so that the security descriptor fetched
                                ' next carries the system ACL as well as owner, group and DACL.
                                objLDAPObjectHandle.SetOption(AdsConstants.AdsOption.ADS_OPTION_SECURITY_MASK, AdsConstants.SecurityInformation.ADS_SECURITY_INFO_OWNER Or AdsConstants.SecurityInformation.ADS_SECURITY_INFO_GROUP Or AdsConstants.SecurityInformation.ADS_SECURITY_INFO_DACL Or AdsConstants.SecurityInformation.ADS_SECURITY_INFO_SACL)

                                Err.Clear()
                                ' These three attributes are loaded into the object's property
                                ' cache, and the Get calls below read from that cache.
                                objLDAPObjectHandle.GetInfoEx(New Object() {"cn", "canonicalName", "ntSecurityDescriptor"}, 0)

                                'Retrieve the security descriptor
                                objSecurityDescriptor = objLDAPObjectHandle.Get("ntSecurityDescriptor")

                                ' Err was cleared before GetInfoEx, so a failure in GetInfoEx or
                                ' in reading the descriptor skips this object with no rows
                                ' written.
                                If (Err.Number = 0) Then

                                    Err.Clear()

                                    ' The reset keeps a failed Get from leaving a stale value. If
                                    ' canonicalName cannot be read, the distinguishedName stored
                                    ' in the enumeration database is used instead.
                                    CurrentObjectCanonicalName = String.Empty
                                    CurrentObjectCanonicalName = objLDAPObjectHandle.Get("canonicalName")

                                    If (Err.Number <> 0) Then
                                        CurrentObjectCanonicalName = objEnumRecordSet("distinguishedName").Value
                                    End If

                                    ' The reset keeps a failed Owner read from carrying over the
                                    ' previous object's owner, so the row gets an empty owner
                                    ' instead.
                                    strOwner = String.Empty
                                    strOwner = objSecurityDescriptor.Owner

                                    'Retrieve SACL
                                    objSystemAcl = objSecurityDescriptor.SystemAcl

                                    'Determine if Create or Delete right present in a SACL Record
                                    bPermissionPresent = IsCreateOrDeleteRightPresentInACL(objSystemAcl, objArrayOfACEs)

                                    ' Each ACE in the system ACL can produce rows. An object whose
                                    ' SACL has no entries adds nothing to the report.
                                    For Each objAce In objSystemAcl

                                        CollectAceDetails(objAce, objACEList, objArrayOfACEs)

                                        ' The name is re-read for every ACE. A blank cn falls back
                                        ' to the ADSI object's name property.
                                        strObjectName = String.Empty
                                        strObjectName = Trim(objLDAPObjectHandle.Get("cn"))

                                        If (ISEmpty(strObjectName)) Then
                                            Err.Clear()
                                            strObjectName = objLDAPObjectHandle.name
                                        End If

                                        ' Entries are taken from the head of the list one at a
                                        ' time, and each becomes exactly one report row.
                                        While (objACEList.Count > 0)
                                            Err.Clear()

                                            objReportRecordSet.AddNew()

                                            objReportRecordSet("Object Name") = strObjectName
                                            objReportRecordSet("Fully qualified domain name of object") = CurrentObjectCanonicalName

                                            ' Type 4 labels the row as a Site. Other types fill
                                            ' TargetHostName and the second domain column instead.
                                            If (_objectType = 4) Then
                                                objReportRecordSet("Object Type") = "Site"
                                            End If

                                            objReportRecordSet("DomainName") = _domainName
                                            objReportRecordSet("HostName") = _hostName

                                            If (_objectType <> 4) Then
                                                objReportRecordSet("TargetHostName") = _targetHost
                                                objReportRecordSet("Domain Name") = _domainName
                                            End If

                                            objReportRecordSet("Owner") = strOwner
                                            objReportRecordSet("Name") = objACEList.Item(0).AccountName
                                            objReportRecordSet("Type") = objACEList.Item(0).ACEType
                                            objReportRecordSet("Permissions") = objACEList.Item(0).Permission
                                            objReportRecordSet("Inherited") = objACEList.Item(0).InheritedAce
                                            objReportRecordSet("Apply To") = objACEList.Item(0).ObjectNameToWhichACEApplies

                                            objReportRecordSet.Update()

                                            ' A failed Update is logged, and CancelUpdate discards
                                            ' the pending row so the next AddNew starts clean.
                                            If (Err.Number <> 0) Then
                                                WriteToLog(Err.Number, Err.Description, "Site", GetReportName(_reportName))
                                                objReportRecordSet.CancelUpdate()
                                            End If

                                            Err.Clear()

                                            ' The entry is removed whether or not its row was
                                            ' saved, so a row that cannot be written never stalls
                                            ' the loop.
                                            objACEList.RemoveAt(0)

                                        End While

                                    Next
                                End If

                            Else

                                ' Elements 0 and 1 of varErrorInfo, as filled by ADsOpenObject,
                                ' are recorded with the path that failed to bind.
                                SetErrorInfo(_errorSource, _hostName, _targetHost, _reportName, "Bind to: " & strObjPath, varErrorInfo(0), varErrorInfo(1), "Site", GetReportName(_reportName))

                                ' A critical error code ends the whole enumeration. Any other bind
                                ' error only skips this object.
                                If (IsCriticalErrorCode(varErrorInfo(0))) Then
                                    Exit Do
                                Else
                                    If (Not (IsNothing(varErrorInfo))) Then
                                        varErrorInfo = Nothing
                                    End If
                                End If

                            End If

                            ' The cursor advances after every object, whether the bind succeeded
                            ' or failed.
                            objEnumRecordSet.MoveNext()

                        Loop

                    End If

                End If

                objReportRecordSet.Close()
                If (objEnumRecordSet.state) Then objEnumRecordSet.Close()

            End If

            objReportCon.Close()
            If (objEnumCon.state) Then objEnumCon.Close()

        End If

        objArrayOfACEs.Clear()

        ' This second pass closes anything the nested checks above did not reach, such as the
        ' enumeration objects when an earlier open failed. Under Resume Next a check on an object
        ' that was never created just raises and moves on.
        If objEnumCon.state Then objEnumCon.Close()
        If objEnumRecordSet.state Then objEnumRecordSet.Close()
        If objReportCon.state Then objReportCon.Close()
        If objReportRecordSet.state Then objReportRecordSet.Close()

        If (Not (IsNothing(varErrorInfo))) Then
            varErrorInfo = Nothing
        End If

        ' Dropping these references releases the ADO and ADSI objects once the run ends.
        objACEList = Nothing
        objLDAPObjectHandle = Nothing
        objEnumCon = Nothing
        objEnumRecordSet = Nothing
        objReportCon = Nothing
        objReportRecordSet = Nothing

    End Sub

End Class
End Namespace
