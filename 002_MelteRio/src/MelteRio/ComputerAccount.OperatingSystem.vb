' Reads the computer entries listed for the current host and class in an enumeration Jet database,
' binds to each one in the directory, and appends one report row per computer to a table in a
' second Jet database. Each row holds the object's name, canonical name, operating system, version
' and service pack. Rows come from tblADEnum, and each bind goes through
' DirectoryUtilities.ADsOpenObject with the supplied user name and _password. objProcessingDlg
' shows progress and offers a Cancel button, and the loop ends when _cancelRequested becomes True,
' the rows run out, or a bind error is classed as critical.
Imports System.Windows.Forms
Imports ActiveDirectory

Namespace MelteRio
Partial Public Class ComputerAccount

    '***********************************************************************
    ' Procedure : GetComputerOperatingSystemProps
    ' Purpose   : Αναφορά των Λειτουργικών Συστημάτων
    '***********************************************************************
    '
    Private Sub GetComputerOperatingSystemProps(ByRef strEnumMDBFile As String, ByRef strMDBFile As String, ByRef strUserName As String)
        ' Every failing statement is skipped rather than raised, so the code below clears Err
        ' before each call whose failure it needs to detect, and tests state before closing.
        On Error Resume Next
        '
        Dim rs0 As Object
        Dim Obj As Object
        Dim objADs As Object = Nothing
        Dim rs1 As Object
        Dim adoRS As Object

        Dim strLDAP As String
        Dim strFQDN As String
        Dim strName As String
        Dim strOS As String
        Dim strSP As String
        Dim strVer As String
        Dim strSQL As String
        Dim ADsError As Object = Nothing

        '******************************************
        rs0 = Nothing
        rs1 = Nothing
        Obj = Nothing
        adoRS = Nothing
        '******************************************
        rs0 = CreateObject("ADODB.Connection")
        Obj = CreateObject("ADODB.Connection")

        '******************************************
        objProcessingDlg.SetReportDescription("Collecting '" & GetReportTitle(_reportName) & "' report for '" & _domainName & "'")
        objProcessingDlg.EnableCancelButton(True)

        ' Obj is the report database that receives the rows, and rs0 (opened later) is the
        ' enumeration database that supplies them.
        Obj.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & strMDBFile)
        If Obj.state Then
            adoRS = CreateObject("ADODB.Recordset")

            ' The condition 1=2 matches no rows, so the recordset starts empty and serves only as
            ' a typed target for AddNew.
            strSQL = "Select * from " & _tableName & " where 1=2"
            ' CursorType 0 is forward-only and LockType 2 is pessimistic, which lets rows be added
            ' through this recordset.
            adoRS.Open(strSQL, Obj, 0, 2)

            If adoRS.state Then
                rs0.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & strEnumMDBFile)
                If rs0.state Then
                    rs1 = CreateObject("ADODB.Recordset")

                    ' Read-only, forward-only scan of the entries recorded for this host and
                    ' class, each of which supplies adspath, Name and distinguishedName.
                    rs1.Open("Select * from tblADEnum where [HostName] = " & DirectoryUtilities.Quotes(_hostName) & " And [ClassName] = " & DirectoryUtilities.Quotes(_className), rs0, 0, 1)

                    If rs1.state Then
                        ' The cancel flag is checked once per row, so a request takes effect after
                        ' the current computer is finished.
                        Do While _cancelRequested = False And Not rs1.EOF
                            ' Pumping messages only when input is pending keeps the dialog and its
                            ' Cancel button responsive without paying for DoEvents on every row.
                            If DirectoryConstants.GetInputState() <> 0 Then Application.DoEvents()
                            '
                            strLDAP = rs1("adspath").Value

                            Err.Clear()
                            If DirectoryUtilities.ADsOpenObject(strLDAP, strUserName, _password, objADs, ADsError) Then
                                objProcessingDlg.SetReportItemDescription("Processing: " & rs1("Name").Value)
                                '
                                Err.Clear()
                                ' Loads the five attributes into the object's property cache in
                                ' one request, so the Get calls below read from that cache.
                                objADs.GetInfoEx(New Object() {"cn", "canonicalName", "OperatingSystem", "OperatingSystemVersion", "operatingSystemServicePack"}, 0)

                                '///////////////////////////////////////////////////////////////////////////////////////////////////////////////
                                Err.Clear()
                                ' Setting the variable to empty before each Get matters: if Get
                                ' fails, the assignment is skipped, and the field is written as an
                                ' empty string instead of the previous computer's value.
                                strName = String.Empty
                                strName = objADs.Get("cn")
                                ' If cn is empty or unreadable, the object's name property is used
                                ' instead.
                                If DirectoryUtilities.ISEmpty(strName) Then
                                    '
                                    Err.Clear()
                                    strName = objADs.name
                                End If

                                '///////////////////////////////////////////////////////////////////////////////////////////////////////////////
                                Err.Clear()
                                strFQDN = String.Empty
                                strFQDN = objADs.Get("canonicalName")
                                ' canonicalName falls back to the distinguishedName stored in the
                                ' enumeration row. For example, a failed Get leaves Err.Number
                                ' non-zero, so the column value is used.
                                If Err.Number <> 0 Then
                                    strFQDN = rs1("distinguishedName").Value
                                End If
                                '
                                '///////////////////////////////////////////////////////////////////////////////////////////////////////////////
                                Err.Clear()
                                strOS = String.Empty
                                strOS = objADs.Get("OperatingSystem")

                                '///////////////////////////////////////////////////////////////////////////////////////////////////////////////
                                Err.Clear()
                                strVer = String.Empty
                                strVer = objADs.Get("OperatingSystemVersion")

                                '///////////////////////////////////////////////////////////////////////////////////////////////////////////////
                                Err.Clear()
                                strSP = String.Empty
                                strSP = objADs.Get("operatingSystemServicePack")
                                '
                                '///////////////////////////////////////////////////////////////////////////////////////////////////////////////
                                Err.Clear()

                                ' Err was cleared just above, so any error left after Update came
                                ' from adding or writing this row.
                                adoRS.AddNew()
                                adoRS("DomainName") = _domainName
                                adoRS("HostName") = _hostName
                                adoRS("Object Name") = strName
                                adoRS("Fully qualified domain name of object") = strFQDN
                                adoRS("Operating System") = strOS
                                adoRS("Version") = strVer
                                adoRS("Service Pack") = strSP
                                adoRS.Update()
                                '
                                If Err.Number <> 0 Then
                                    ' On a write error, the row is logged and abandoned with
                                    ' CancelUpdate, so a half-filled record is not left pending
                                    ' before the next AddNew.
                                    DirectoryUtilities.WriteToLog(Err.Number, Err.Description, "ComputerAccount", GetReportTitle(_reportName))
                                    adoRS.CancelUpdate()
                                End If
                                Err.Clear()
                            Else
                                'ADsError Handler
                                DirectoryUtilities.SetErrorInfo(_errorSource, _hostName, _hostName, _reportName, "Bind to: " & strLDAP, ADsError(0), ADsError(1), "ComputerAccount", GetReportTitle(_reportName))
                                ' A critical bind error stops the whole scan. Any other bind error
                                ' is recorded through SetErrorInfo, and the loop moves to the next
                                ' row.
                                If DirectoryUtilities.IsCriticalErrorCode(ADsError(0)) Then
                                    Exit Do
                                Else
                                    ' Clearing ADsError stops the next bind attempt from seeing
                                    ' the previous failure's details.
                                    If Not IsNothing(ADsError) Then
                                        ADsError = Nothing
                                    End If
                                End If
                            End If
                            '
                            rs1.MoveNext()
                        Loop
                    End If
                End If
                ' The connections are closed inside the branches where they were opened. The
                ' checks below close anything still open when an earlier step was skipped.
                adoRS.Close()
                If rs1.state Then
                    rs1.Close()
                End If
            End If
            Obj.Close()
            If rs0.state Then
                rs0.Close()
            End If
        End If

        If rs0.state Then
            rs0.Close()
        End If
        If rs1.state Then
            rs1.Close()
        End If
        If Obj.state Then
            Obj.Close()
        End If
        If adoRS.state Then
            adoRS.Close()
        End If

        If Not IsNothing(ADsError) Then
            ADsError = Nothing
        End If
        '******************************************
        objADs = Nothing
        rs0 = Nothing
        rs1 = Nothing
        Obj = Nothing
        adoRS = Nothing
        '******************************************
        Exit Sub
        MsgBox(Err.Description, MsgBoxStyle.OkOnly, "GetComputerOperatingSystemProp - Error")
        Resume Next
    End Sub

End Class
End Namespace
