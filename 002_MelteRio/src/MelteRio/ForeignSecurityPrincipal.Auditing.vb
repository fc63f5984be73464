' Collects the security descriptors of the foreign security principal objects listed in a source
' Jet database and writes one report row per access entry description into a table in a
' destination Jet database. WriteAclReport reads the matching rows from tblADEnum and binds to
' each object's ADs path with the current user's credentials. It requests owner, group, DACL and
' SACL data and walks the system ACL. BuildAceDescriptions fills a shared list that the inner loop
' drains into the output recordset, and objFSPConReport is shared with
' IsCreateOrDeleteRightPresentInACL until it is cleared at the end.
Namespace MelteRio
Partial Public Class ForeignSecurityPrincipal

    ''' <summary>
    ''' The parameters are passed ByRef but only read here. strSourceDB and strDestinationDB are
    ''' file paths joined into Jet connection strings, and strCurrentUser is used with _password for
    ''' each bind.
    ''' </summary>
    Private Sub WriteAclReport(ByRef strSourceDB As String, ByRef strDestinationDB As String, _
                                    ByRef strCurrentUser As String)
        ' A failing statement falls through to the next one, so the code clears Err before calls
        ' that matter and tests Err.Number afterwards. A failed Open leaves state false, and the
        ' dependent block is skipped.
        On Error Resume Next

        Dim objDiscAce As Object
        Dim Acl As Object
        Dim objSecurityDescriptor As Object
        Dim boolExtRecords As Boolean
        ' This cache is given to both the create/delete right check and BuildAceDescriptions. It
        ' is cleared once after every object has been processed, so its contents carry over from
        ' one object to the next within a run.
        Dim objFSPConReport As Dictionary(Of String, ActiveDirectory.AceCache)
        ' BuildAceDescriptions appends to this queue for one ACE, and the write loop takes entries
        ' from the front, emptying it before the next ACE.
        Dim NewInformation As List(Of ActiveDirectory.AceEntry)
        Dim fsoSource As Object = Nothing
        Dim fsoOutput As Object
        Dim objFSP As Object = Nothing
        Dim objFSPPath As Object = Nothing
        Dim rsOutput As Object
        Dim strCurrentUserPath As String
        Dim strFSPPath As String
        Dim strTempAttributeList As String
        Dim strOwner As String
        Dim strSelectQuery As String
        Dim objErrorInfo As Object = Nothing

        fsoOutput = Nothing
        rsOutput = Nothing

        fsoSource = CreateObject("ADODB.Connection")
        fsoOutput = CreateObject("ADODB.Connection")

        NewInformation = New List(Of ActiveDirectory.AceEntry)
        objFSPConReport = New Dictionary(Of String, ActiveDirectory.AceCache)

        objProcessingDlg.SetReportDescription("Collecting '" & GetReportTitle(_reportName) _
                                                & "' report for '" & _domainName & "'")

        objProcessingDlg.EnableCancelButton(True)

        '****get foreign security principal container information and ACL information

        fsoOutput.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & strDestinationDB)

        ' state is nonzero only when the connection opened. Because Jet errors are swallowed, this
        ' is the success test.
        If fsoOutput.state Then
            rsOutput = CreateObject("ADODB.Recordset")
            ' The condition 1=2 is false for every row, so the query returns nothing but gives an
            ' updatable recordset with the report table's columns, ready for AddNew. The values 2
            ' and 3 are the ADO dynamic cursor and optimistic lock settings.
            strSelectQuery = "Select * from " & _tableName & " where 1=2"
            rsOutput.Open(strSelectQuery, fsoOutput, 2, 3)

            If rsOutput.state Then

                fsoSource.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & strSourceDB)

                If fsoSource.state Then
                    objFSPPath = CreateObject("ADODB.Recordset")
                    ' This opens a forward-only, read-only cursor (0, 1) over the enumerated
                    ' objects for this host and class, with both values passed through Quotes
                    ' before being joined into the SQL.
                    objFSPPath.Open("Select * from tblADEnum where [HostName] = " & ActiveDirectory.AdHelper.Quotes(_hostName) & _
                                    " And [ClassName] = " & ActiveDirectory.AdHelper.Quotes(_className), fsoSource, 0, 1)

                    If objFSPPath.state Then
                        ' Cancellation is checked once per object, so a cancel takes effect only
                        ' after the current object's rows are written. Pending window messages are
                        ' pumped so the dialog stays responsive.
                        Do While (Not _cancelRequested And Not objFSPPath.EOF)
                            If ActiveDirectory.AdsConstants.GetInputState() <> 0 Then Application.DoEvents()

                            strCurrentUserPath = objFSPPath("adspath").Value

                            ' Clearing Err before the bind stops an error left over from an
                            ' earlier row from counting against this object.
                            Err.Clear()
                            If ActiveDirectory.AdHelper.ADsOpenObject(strCurrentUserPath, strCurrentUser, _password, objFSP, objErrorInfo) Then

                                objProcessingDlg.SetReportItemDescription("Processing: " & objFSPPath("Name").Value)

                                Err.Clear()
                                ' The security mask is set before GetInfoEx so that the fetched
                                ' ntSecurityDescriptor includes the SACL read below.
                                objFSP.SetOption(ActiveDirectory.AdsConstants.AdsOption.ADS_OPTION_SECURITY_MASK, _
                                                (ActiveDirectory.AdsConstants.SecurityInformation.ADS_SECURITY_INFO_OWNER Or _
                                                    ActiveDirectory.AdsConstants.SecurityInformation.ADS_SECURITY_INFO_GROUP Or _
                                                    ActiveDirectory.AdsConstants.SecurityInformation.ADS_SECURITY_INFO_DACL Or _
                                                    ActiveDirectory.AdsConstants.SecurityInformation.ADS_SECURITY_INFO_SACL))

                                Err.Clear()
                                objFSP.GetInfoEx(New Object() {"cn", "canonicalName", "ntSecurityDescriptor"}, 0)
                                objSecurityDescriptor = objFSP.Get("ntSecurityDescriptor")

                                ' A failure in SetOption, GetInfoEx or Get leaves Err set, and the
                                ' object is then skipped without writing rows or logging anything.
                                If (Err.Number = 0) Then
                                    Err.Clear()
                                    strFSPPath = String.Empty

                                    ' If reading the distinguishedName field fails, the object's
                                    ' canonicalName is used instead.
                                    strFSPPath = objFSPPath("distinguishedName").Value
                                    If (Err.Number <> 0) Then
                                        'distinguishedName attribute is not available try getting canonicalName
                                        strFSPPath = objFSP.Get("canonicalName")
                                    End If

                                    strOwner = objSecurityDescriptor.Owner

                                    Acl = objSecurityDescriptor.SystemAcl

                                    boolExtRecords = ActiveDirectory.AdHelper.IsCreateOrDeleteRightPresentInACL(Acl, objFSPConReport)

                                    ' Each system ACL entry is expanded into descriptions. The
                                    ' object's cn is read again for every entry and falls back to
                                    ' the name property when it is empty.
                                    For Each objDiscAce In Acl
                                        BuildAceDescriptions(objDiscAce, NewInformation, objFSPConReport)

                                        strTempAttributeList = String.Empty
                                        strTempAttributeList = Trim(objFSP.Get("cn"))

                                        'If for the Foreign Security Principal container cn attribute value is empty
                                        'then assign name attribute value to cn variable
                                        If ActiveDirectory.AdHelper.ISEmpty(strTempAttributeList) Then
                                            Err.Clear()
                                            strTempAttributeList = objFSP.name
                                        End If

                                        ' Rows are written from the head of the list and removed
                                        ' one by one. For example, three descriptions produce
                                        ' three rows that share the same object name, path, owner,
                                        ' domain and host.
                                        Do While NewInformation.Count > 0
                                            Err.Clear()

                                            rsOutput.AddNew()

                                            rsOutput("Object Name") = strTempAttributeList
                                            rsOutput("Fully qualified domain name of object") = strFSPPath

                                            ' Object Type is set only when _objectKind is 4;
                                            ' otherwise the table's default for that field is
                                            ' left.
                                            If _objectKind = 4 Then
                                                rsOutput("Object Type") = "Foreign Security Principals"
                                            End If

                                            rsOutput("DomainName") = _domainName
                                            rsOutput("HostName") = _hostName
                                            rsOutput("Owner") = strOwner

                                            rsOutput("Name") = NewInformation.Item(0).AccountName
                                            rsOutput("Type") = NewInformation.Item(0).ACEType
                                            rsOutput("Permissions") = NewInformation.Item(0).Permission
                                            rsOutput("Inherited") = NewInformation.Item(0).InheritedAce

                                            rsOutput("Apply To") = NewInformation.Item(0).ObjectNameToWhichACEApplies

                                            rsOutput.Update()
                                            ' A failed Update is logged and the pending row is
                                            ' cancelled, so the recordset can accept the next
                                            ' AddNew. The entry is still removed, so the loop does
                                            ' not retry it.
                                            If (Err.Number <> 0) Then
                                                ActiveDirectory.AdHelper.WriteToLog(Err.Number, Err.Description, "ForeignSecurityPrincipal", GetReportTitle(_reportName))
                                                rsOutput.CancelUpdate()
                                            End If

                                            Err.Clear()
                                            NewInformation.RemoveAt(0)
                                        Loop
                                    Next
                                End If 'IF Err.Number = 0 Then
                            Else
                                'Report error
                                Call ActiveDirectory.AdHelper.SetErrorInfo(_errorSource, _hostName, _hostName, _reportName, _
                                                    "Bind to: " & strCurrentUserPath, objErrorInfo(0), _
                                                    objErrorInfo(1), "ForeignSecurityPrincipal", GetReportTitle(_reportName))

                                ' A critical bind error ends the whole object loop, while any
                                ' other error is reported and processing moves on to the next row.
                                If ActiveDirectory.AdHelper.IsCriticalErrorCode(objErrorInfo(0)) Then
                                    Exit Do
                                Else
                                    If Not IsNothing(objErrorInfo) Then
                                        objErrorInfo = Nothing
                                    End If
                                End If
                            End If

                            ' This line is reached after both successful and failed binds, so each
                            ' enumerated row is visited once.
                            Call objFSPPath.MoveNext()
                        Loop
                    End If
                End If

                ' The output recordset is closed before its connection. The source recordset is
                ' closed only if it was opened.
                Call rsOutput.Close()

                If objFSPPath.state Then
                    objFSPPath.Close()
                End If
            End If

            Call fsoOutput.Close()

            If fsoSource.state Then
                fsoSource.Close()
            End If
        End If

        ' The cleanup below runs whether or not the opens succeeded. Calling .state on objects
        ' still set to Nothing raises errors that On Error Resume Next skips, and objects that are
        ' already closed report a zero state, so nothing is closed twice.
        objFSPConReport.Clear()

        If fsoSource.state Then
            fsoSource.Close()
        End If

        If objFSPPath.state Then
            objFSPPath.Close()
        End If

        If fsoOutput.state Then
            fsoOutput.Close()
        End If

        If rsOutput.state Then
            rsOutput.Close()
        End If

        If Not IsNothing(objErrorInfo) Then
            objErrorInfo = Nothing
        End If

        ' Releasing the COM references lets the ADO and directory objects be freed once the method
        ' returns.
        NewInformation = Nothing
        objFSP = Nothing
        fsoSource = Nothing
        objFSPPath = Nothing
        fsoOutput = Nothing
        rsOutput = Nothing

    End Sub
End Class
End Namespace
