' Builds a report of contact group memberships by reading enumerated contact rows from one Jet
' database, binding to each directory object with the supplied credentials, and appending rows to
' a report table in a second Jet database. The loop reads rows from the tblADEnum query, binds
' through AdHelper.ADsOpenObject, loads cn, canonicalName and memberOf into the object's cache,
' then writes one report row per membership. Instance state such as _isCancelled, _password,
' _tableName and objProcessingDlg is shared with the rest of the class. Errors never stop the
' method: each step clears Err and then checks Err.Number for its own result.
Imports System.Windows.Forms

Namespace MelteRio
Partial Public Class Contact

    ''' <summary>
    ''' Writes one report row into _tableName of the database at szAccessFilePath for each group
    ''' membership of each contact listed for the target host and class in tblADEnum of the database
    ''' at szEnumDBPath.
    ''' </summary>
    Private Sub GetContactMemberOfProp(ByRef szEnumDBPath As String, ByRef szGroupEnumDBPath As String, ByRef szAccessFilePath As String, ByRef szUserName As String)
        ' From here on every failing statement is skipped and execution continues, so later code
        ' clears Err before each call it checks and tests Err.Number immediately after it.
        On Error Resume Next

        Dim oDbConn As Object
        Dim oTempConn As Object
        Dim ODynForm As Object = Nothing
        Dim rsThisSearch As Object
        Dim oTempRS As Object
        Dim oSearchCmd As Object
        Dim szCurrentADsPath As String
        Dim szDisplayValue As String
        Dim szGroupName As String
        Dim szSQL As String
        Dim arrError As Object
        Dim arrFieldValues As Object = Nothing

        arrError = Nothing
        oDbConn = Nothing
        rsThisSearch = Nothing
        oTempConn = Nothing
        oTempRS = Nothing

        oDbConn = CreateObject("ADODB.Connection")
        oTempConn = CreateObject("ADODB.Connection")

        objProcessingDlg.SetReportDescription("Collecting '" & GetReportTitle(_reportName) & "' report for '" & _domainName & "'")
        objProcessingDlg.EnableCancelButton(True)

        oTempConn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & szAccessFilePath)

        If (oTempConn.state) Then
            oTempRS = CreateObject("ADODB.Recordset")
            ' The condition 1=2 matches no rows, so this opens an empty forward-only recordset
            ' (cursor 0) with pessimistic locking (2) that carries the table's columns and is used
            ' only to AddNew report rows.
            szSQL = "Select * from " & _tableName & " where 1=2"
            oTempRS.Open(szSQL, oTempConn, 0, 2)
            If (oTempRS.state) Then
                oDbConn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & szEnumDBPath)
                If (oDbConn.state) Then
                    rsThisSearch = CreateObject("ADODB.Recordset")
                    oSearchCmd = CreateObject("ADODB.Command")
                    oSearchCmd.ActiveConnection = oDbConn
                    oSearchCmd.CommandText = "Select * from tblADEnum where [HostName] = ? And [ClassName] = ?"
                    ' 202 is adVarWChar and 1 is adParamInput; the parameters bind by position, so
                    ' the append order must match the two ? placeholders.
                    oSearchCmd.Parameters.Append(oSearchCmd.CreateParameter("HostName", 202, 1, 255, _targetHostName))
                    oSearchCmd.Parameters.Append(oSearchCmd.CreateParameter("ClassName", 202, 1, 255, _className))
                    ' The command already carries the connection, so Missing.Value fills that
                    ' argument; the search is forward-only (0) and read-only (1).
                    rsThisSearch.Open(oSearchCmd, System.Reflection.Missing.Value, 0, 1)
                    If (rsThisSearch.state) Then
                        Do While Not _isCancelled And Not rsThisSearch.EOF
                            ' DoEvents runs only when input is pending, which lets the cancel
                            ' button set _isCancelled without pumping messages on every row.
                            If ActiveDirectory.AdsConstants.GetInputState() Then
                                System.Windows.Forms.Application.DoEvents()
                            End If
                            szCurrentADsPath = rsThisSearch("adspath").Value
                            ' Clearing here keeps an error from the previous row from being read
                            ' as a bind failure for this one.
                            Err.Clear()
                            If ActiveDirectory.AdHelper.ADsOpenObject(szCurrentADsPath, szUserName, _password, ODynForm, arrError) Then
                                objProcessingDlg.SetReportItemDescription("Processing: " & rsThisSearch("Name").Value)
                                Err.Clear()

                                ' One GetInfoEx call loads all three attributes into the property
                                ' cache before the Get and GetEx calls below.
                                ODynForm.GetInfoEx(New Object() {"cn", "canonicalName", "memberOf"}, 0)

                                Err.Clear()

                                ' If Get("cn") raises, the assignment on the next line is skipped,
                                ' so this reset is what leaves the name empty and triggers the
                                ' name-property fallback.
                                szGroupName = String.Empty

                                szGroupName = Trim(ODynForm.Get("cn"))

                                If ActiveDirectory.AdHelper.ISEmpty(szGroupName) Then
                                    ' if an error occurred when retrieving cn,
                                    ' then get the name property
                                    Err.Clear()
                                    szGroupName = ODynForm.name
                                End If

                                Err.Clear()

                                Dim FQDN As String
                                FQDN = String.Empty

                                ' A failed read leaves Err set, and the distinguishedName column
                                ' of the enumeration row is used instead.
                                FQDN = ODynForm.Get("canonicalName")

                                If Err.Number <> 0 Then
                                    FQDN = rsThisSearch("distinguishedName").Value
                                End If

                                Err.Clear()

                                szDisplayValue = String.Empty

                                ' If reading memberOf fails, the Else branch still writes one row
                                ' with an empty Member Of, so each contact that binds yields at
                                ' least one row.
                                arrFieldValues = ODynForm.GetEx("memberOf")

                                Dim thismembers As Object
                                If Err.Number = 0 Then
                                    For Each thismembers In arrFieldValues

                                        Err.Clear()

                                        szDisplayValue = String.Empty

                                        szDisplayValue = CStr(thismembers)
                                        ' Each membership value is turned into a display name
                                        ' through the helper, using _hostName and the same
                                        ' credentials as the bind.
                                        szDisplayValue = CStr(ActiveDirectory.AdHelper.GetDisplayNameofDN(_hostName, szUserName, _password, szDisplayValue))

                                        Err.Clear()

                                        ' A contact in three groups produces three rows that share
                                        ' Object Name and FQDN and differ only in Member Of.
                                        oTempRS.AddNew()
                                        oTempRS("DomainName") = _domainName
                                        oTempRS("HostName") = _hostName
                                        oTempRS("TargetHostName") = _targetHostName
                                        oTempRS("Object Name") = szGroupName
                                        oTempRS("Fully qualified domain name of object") = FQDN
                                        oTempRS("Member Of") = szDisplayValue
                                        oTempRS.Update()

                                        ' A failed Update is logged and the pending AddNew is
                                        ' cancelled so it cannot carry over into the next row.
                                        If Err.Number Then
                                            ActiveDirectory.AdHelper.WriteToLog(Err.Number, Err.Description, "Contact", GetReportTitle(_reportName))
                                            oTempRS.CancelUpdate()
                                        End If
                                        Err.Clear()
                                    Next
                                Else
                                    Err.Clear()
                                    oTempRS.AddNew()
                                    oTempRS("DomainName") = _domainName
                                    oTempRS("HostName") = _hostName
                                    oTempRS("TargetHostName") = _targetHostName
                                    oTempRS("Object Name") = szGroupName
                                    oTempRS("Fully qualified domain name of object") = FQDN
                                    oTempRS("Member Of") = szDisplayValue
                                    oTempRS.Update()

                                    If Err.Number Then
                                        ActiveDirectory.AdHelper.WriteToLog(Err.Number, Err.Description, "Contact", GetReportTitle(_reportName))
                                        oTempRS.CancelUpdate()
                                    End If
                                    Err.Clear()
                                End If

                                ' Reset per contact so that this contact's membership array does
                                ' not remain in the variable for the next one.
                                If Not IsNothing(arrFieldValues) Then
                                    arrFieldValues = Nothing
                                End If
                            Else
                                ' The parentheses pass the first two elements of arrError by value
                                ' to the error record.
                                ActiveDirectory.AdHelper.SetErrorInfo(_errorSource, _hostName, _hostName, _reportName, "Bind to: " & szCurrentADsPath, (arrError(0)), (arrError(1)), "Contact", GetReportTitle(_reportName))
                                ' A critical code ends the whole loop; any other failure skips
                                ' only this contact.
                                If ActiveDirectory.AdHelper.IsCriticalErrorCode(arrError(0)) Then
                                    Exit Do
                                End If
                                If Not IsNothing(arrError) Then
                                    arrError = Nothing
                                End If
                            End If

                            ' Reached whether or not the bind succeeded, so a failed contact never
                            ' stalls the loop.
                            rsThisSearch.MoveNext()
                        Loop
                    End If
                End If

                ' The recordsets are closed before their connections are closed below.
                oTempRS.Close()

                If rsThisSearch.state Then
                    rsThisSearch.Close()
                End If

            End If

            oTempConn.Close()

            If oDbConn.state Then
                oDbConn.Close()
            End If
        End If

        ' This second pass covers paths where the nested blocks above were skipped; each Close is
        ' guarded by state so already closed objects are left alone.
        If oDbConn.state Then oDbConn.Close()
        If rsThisSearch.state Then rsThisSearch.Close()
        If oTempConn.state Then oTempConn.Close()
        If oTempRS.state Then oTempRS.Close()

        If Not IsNothing(arrFieldValues) Then
            arrFieldValues = Nothing
        End If

        If Not IsNothing(arrError) Then
            arrError = Nothing
        End If

        ' Dropping the references lets the COM objects be released.
        ODynForm = Nothing
        oDbConn = Nothing
        rsThisSearch = Nothing
        oTempConn = Nothing
        oTempRS = Nothing

        ' Exit Sub keeps normal flow out of the handler block below.
        Exit Sub
Err_GetContactMemberOfProp:
        ' Shows the error text in a message box and then resumes at the statement after the one
        ' that failed.
        MsgBox(Err.Description, , "GetContactMemberOfProp - Error")
        Resume Next
    End Sub
End Class
End Namespace
