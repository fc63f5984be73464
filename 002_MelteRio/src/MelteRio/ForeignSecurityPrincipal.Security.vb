' Writes one report row per access control entry for every directory object listed in an
' enumeration database for the current host and class. Rows are read from tblADEnum, and each
' object's path is bound with the given user name and the _password field. Its owner and DACL are
' read, each ACE is expanded by BuildAceDescriptions into entries in lstACL, and those entries are
' appended to _tableName in the report database. A failed bind is logged and ends the enumeration
' only when its error code is critical. The processing dialog shows progress, and _cancelRequested
' is checked before each object.
Imports MelteRio.ActiveDirectory

Namespace MelteRio

Partial Public Class ForeignSecurityPrincipal

    Private Sub GetFSPSecurity(ByRef pstrEnumMDBPath As String, ByRef pstrMDBPath As String, ByRef pstrUserName As String)
        ' Failing statements fall through to the next line, so correctness rests on Err.Clear
        ' before a risky call and an Err.Number check right after it; without this a missing field
        ' or failed bind would abort the whole report.
        On Error Resume Next

        Dim objACE As Object
        Dim vntADsDACL As Object
        Dim vntADsSecDes As Object
        Dim blnAddAllowCreate As Boolean
        ' Shared across all objects and ACEs: it is passed to both
        ' IsCreateOrDeleteRightPresentInACL and BuildAceDescriptions, and it is cleared only after
        ' the loop.
        Dim dctGroupPerms As Dictionary(Of String, AceCache)
        ' Work queue that BuildAceDescriptions fills and the inner loop drains, one report row per
        ' entry.
        Dim lstACL As List(Of AceEntry)
        Dim objBasedDomainConn As Object = Nothing
        Dim objConnection As Object
        Dim vntADsObj As Object
        Dim objBasedDomainRecordSet As Object = Nothing
        Dim objRecordSet As Object
        Dim strADsPath As String
        Dim strBasedDomainADsPath As String
        Dim strObjectName As String
        Dim strOwner As String
        Dim strSQL As String
        Dim objErrInfo As Object = Nothing

        objConnection = Nothing
        objRecordSet = Nothing
        objBasedDomainConn = CreateObject("ADODB.Connection")
        objConnection = CreateObject("ADODB.Connection")
        lstACL = New List(Of AceEntry)
        dctGroupPerms = New Dictionary(Of String, AceCache)

        'Report Process Started
        objProcessingDlg.SetReportDescription("Collecting '" & GetReportTitle(_reportName) & "' report for '" & _domainName & "'")
        objProcessingDlg.EnableCancelButton(True)

        objConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & pstrMDBPath)
        If objConnection.state Then
            objRecordSet = CreateObject("ADODB.Recordset")
            ' The condition 1=2 matches no rows, so this opens an empty recordset used only for
            ' appending, with a dynamic cursor (2) and optimistic locking (3).
            strSQL = "Select * from " & _tableName & " where 1=2"
            objRecordSet.Open(strSQL, objConnection, 2, 3)

            If objRecordSet.state Then

                objBasedDomainConn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & pstrEnumMDBPath)
                If objBasedDomainConn.state Then

                    objBasedDomainRecordSet = CreateObject("ADODB.Recordset")
                    ' Forward-only (0), read-only (1) cursor, enough for a single pass with
                    ' MoveNext.
                    objBasedDomainRecordSet.Open("Select * from tblADEnum where [HostName] = " & AdHelper.Quotes(_hostName) & " And [ClassName] = " & AdHelper.Quotes(_className), objBasedDomainConn, 0, 1)
                    If objBasedDomainRecordSet.state Then

                        Do While Not _cancelRequested And Not objBasedDomainRecordSet.EOF

                            ' Pumping pending messages keeps the dialog responsive while the loop
                            ' runs; its cancel button is enabled above.
                            If (AdsConstants.GetInputState() <> 0) Then
                                Call Application.DoEvents()
                            End If

                            strADsPath = objBasedDomainRecordSet("adspath").Value

                            Err.Clear()
                            'Connect to the Object
                            If AdHelper.ADsOpenObject(strADsPath, pstrUserName, _password, vntADsObj, objErrInfo) Then

                                objProcessingDlg.SetReportItemDescription("Processing: " & objBasedDomainRecordSet("Name").Value)

                                Err.Clear()
                                ' Explicitly loads these three attributes into the property cache
                                ' before the Get calls below.
                                Call vntADsObj.GetInfoEx(New Object() {"cn", "canonicalName", "ntSecurityDescriptor"}, 0)
                                ' Clearing here means only a failure to read the descriptor on the
                                ' next line decides whether the object is skipped.
                                Err.Clear()
                                vntADsSecDes = vntADsObj.Get("ntSecurityDescriptor")

                                ' An object whose descriptor cannot be read produces no rows and
                                ' is passed over without logging.
                                If Err.Number = 0 Then
                                    Err.Clear()
                                    ' Resetting first means a failed read leaves an empty value
                                    ' rather than the previous object's path; if the enum row
                                    ' lacks distinguishedName, canonicalName is used instead.
                                    strBasedDomainADsPath = String.Empty
                                    strBasedDomainADsPath = objBasedDomainRecordSet("distinguishedName").Value
                                    If Err.Number <> 0 Then
                                        strBasedDomainADsPath = vntADsObj.Get("canonicalName")
                                    End If

                                    strOwner = String.Empty
                                    strOwner = vntADsSecDes.Owner
                                    vntADsDACL = vntADsSecDes.DiscretionaryAcl
                                    blnAddAllowCreate = AdHelper.IsCreateOrDeleteRightPresentInACL(vntADsDACL, dctGroupPerms)

                                    For Each objACE In vntADsDACL

                                        Call BuildAceDescriptions(objACE, lstACL, dctGroupPerms)

                                        strObjectName = String.Empty
                                        ' When cn is blank, the object's name property is used
                                        ' instead.
                                        strObjectName = Trim(vntADsObj.Get("cn"))
                                        If AdHelper.ISEmpty(strObjectName) Then
                                            Err.Clear()
                                            strObjectName = vntADsObj.name
                                        End If

                                        ' Entries are drained from the front, so rows appear in
                                        ' the order BuildAceDescriptions produced them; an ACE
                                        ' yielding two entries gives two rows for the same object.
                                        Do While lstACL.Count > 0

                                            Err.Clear()
                                            Call objRecordSet.AddNew()

                                            objRecordSet("Object Name") = strObjectName
                                            objRecordSet("Fully qualified domain name of object") = strBasedDomainADsPath

                                            ' Object Type is filled only for kind 4; for other
                                            ' kinds the column keeps whatever default the table
                                            ' gives it.
                                            If _objectKind = 4 Then
                                                objRecordSet("Object Type") = "Foreign Security Principals"
                                            End If
                                            objRecordSet("DomainName") = _domainName
                                            objRecordSet("HostName") = _hostName
                                            objRecordSet("Owner") = strOwner

                                            objRecordSet("Name") = lstACL.Item(0).AccountName
                                            objRecordSet("Type") = lstACL.Item(0).ACEType
                                            objRecordSet("Permissions") = lstACL.Item(0).Permission
                                            objRecordSet("Inherited") = lstACL.Item(0).InheritedAce
                                            objRecordSet("Apply To") = lstACL.Item(0).ObjectNameToWhichACEApplies

                                            Call objRecordSet.Update()

                                            ' CancelUpdate discards the pending row so the next
                                            ' AddNew does not build on a half-written one.
                                            If Err.Number <> 0 Then
                                                AdHelper.WriteToLog(Err.Number, Err.Description, "ForeignSecurityPrincipal", GetReportTitle(_reportName))
                                                Call objRecordSet.CancelUpdate()
                                            End If

                                            Err.Clear()
                                            ' Removal happens even after a failed update, which is
                                            ' what guarantees the loop ends.
                                            lstACL.RemoveAt(0)
                                        Loop
                                    Next
                                End If

                            Else
                                Call AdHelper.SetErrorInfo(_errorSource, _hostName, _hostName, _reportName, "Bind to: " & strADsPath, objErrInfo(0), objErrInfo(1), "ForeignSecurityPrincipal", GetReportTitle(_reportName))

                                ' A critical code stops processing all remaining objects; any
                                ' other bind error moves on to the next row.
                                If AdHelper.IsCriticalErrorCode(objErrInfo(0)) Then
                                    Exit Do
                                End If

                                ' Cleared so a later bind failure reports its own details.
                                If Not IsNothing(objErrInfo) Then
                                    objErrInfo = Nothing
                                End If
                            End If

                            ' Reached on every path except the critical-error exit.
                            objBasedDomainRecordSet.MoveNext()

                        Loop
                    End If
                End If

                objRecordSet.Close()

                If (objBasedDomainRecordSet.state) Then
                    objBasedDomainRecordSet.Close()
                End If

            End If

            objConnection.Close()

            If objBasedDomainConn.state Then
                objBasedDomainConn.Close()
            End If

        End If

        ' This cleanup runs whether or not each open succeeded; closing an already closed or
        ' never-created object raises an error that On Error Resume Next swallows.
        dctGroupPerms.Clear()

        If objBasedDomainConn.state Then objBasedDomainConn.Close()
        If objBasedDomainRecordSet.state Then objBasedDomainRecordSet.Close()
        If objConnection.state Then objConnection.Close()
        If objRecordSet.state Then objRecordSet.Close()

        If Not IsNothing(objErrInfo) Then
            objErrInfo = Nothing
        End If

        ' Dropping the references releases the ADO and ADSI objects once the report is done.
        lstACL = Nothing
        vntADsObj = Nothing
        objBasedDomainConn = Nothing
        objBasedDomainRecordSet = Nothing
        objConnection = Nothing
        objRecordSet = Nothing

    End Sub

End Class

End Namespace
