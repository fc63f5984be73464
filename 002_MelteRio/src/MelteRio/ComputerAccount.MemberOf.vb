' Builds the computer "Member Of" report. For each computer of the current host and class listed
' in an enumeration database, it binds to the directory object, reads its name, canonical name,
' group memberships and primary group, and appends rows to the report table. Rows go into an empty
' recordset opened on the report database: one per group the computer belongs to, or a single row
' with an empty Member Of when the membership list cannot be read. A processing dialog shows
' progress and allows cancelling between computers. Bind failures are recorded through AdHelper,
' and a critical one ends the whole run.
#Region " Imports "

Imports System.Windows.Forms
Imports MelteRio.ActiveDirectory

#End Region

Namespace MelteRio

    Partial Public Class ComputerAccount

#Region " Members "

#End Region

        ''' <summary>
        ''' Runs the report for the host, class, domain and table held in the class fields, reading
        ''' computers from EnumDatabase, primary group data from GroupEnumDatabase and writing to
        ''' ReportDatabase.
        ''' </summary>
        Private Sub GetComputerMemberOfProp(ByRef EnumDatabase As String, _
                                    ByRef GroupEnumDatabase As String, _
                                    ByRef ReportDatabase As String, _
                                    ByRef UserName As String)
            ' Every failure falls through to the next statement, so the code clears Err right
            ' before each call whose outcome it tests; otherwise Err.Number would still hold an
            ' older error.
            On Error Resume Next

            Dim objDBConnection As Object = Nothing
            Dim objMainConnection As Object = Nothing
            Dim objMainRecordset As Object = Nothing
            Dim objMainSchemaRecordset As Object = Nothing
            Dim strSQL As String

            Dim strActiveDirectoryPath As String
            Dim strActiveDirectoryFolder As String
            Dim objordered As Object = Nothing
            Dim result1 As String
            Dim resultDn As String
            Dim Member As Object = Nothing
            Dim vMemberOf As Object = Nothing

            objDBConnection = CreateObject("ADODB.Connection")
            objMainConnection = CreateObject("ADODB.Connection")
            objProcessingDlg.SetReportDescription("Collecting '" & GetReportTitle(_reportName) & "' report for '" & _domainName & "'")
            objProcessingDlg.EnableCancelButton(True)
            Err.Clear()
            ' A nonzero state afterwards means the connection opened; a failed Open leaves it
            ' closed and sends control to the error box at the outer Else.
            objMainConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & ReportDatabase)
            If objMainConnection.state Then
                objMainSchemaRecordset = CreateObject("ADODB.Recordset")
                ' The condition is never true, so no rows come back; the recordset only supplies
                ' the table's columns so that AddNew can append report rows.
                strSQL = "Select * from " & _tableName & " where 1=2"
                'adOpenForwardOnly, adLockPessimistic
                objMainSchemaRecordset.Open(strSQL, objMainConnection, 0, 2)

                If objMainSchemaRecordset.state Then
                    Err.Clear()
                    ' The enumeration database is opened only once the report table is ready, so a
                    ' report failure never touches it.
                    objDBConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & EnumDatabase)
                    If objDBConnection.state Then
                        objMainRecordset = CreateObject("ADODB.Recordset")
                        'adOpenForwardOnly, adLockReadOnly
                        objMainRecordset.Open("Select * from tblADEnum where [HostName] = " & AdHelper.Quotes(_hostName) & " And [ClassName] = " & AdHelper.Quotes(_className), objDBConnection, 0, 1)
                        If objMainRecordset.state Then
                            ' Cancel is checked only between computers, so a computer that has
                            ' started always finishes its rows.
                            While Not _cancelRequested And Not objMainRecordset.EOF
                                ' Messages are pumped only when input is waiting, which lets the
                                ' dialog, including the cancel button enabled above, respond
                                ' during long runs without paying for DoEvents on every row.
                                If Not AdsConstants.GetInputState() = 0 Then
                                    Application.DoEvents()
                                End If
                                strActiveDirectoryPath = objMainRecordset("adspath").Value
                                Err.Clear()
                                ' On success Member holds the bound object; on failure objordered
                                ' carries the error code and text used in the Else branch.
                                If AdHelper.ADsOpenObject(strActiveDirectoryPath, UserName, _password, Member, objordered) Then

                                    'Update the status window with the computername
                                    objProcessingDlg.SetReportItemDescription("Processing: " & objMainRecordset("Name").Value)

                                    'Filling the Member Of property
                                    Err.Clear()
                                    ' The four attributes are loaded into the property cache in
                                    ' one call, so the Get and GetEx calls below read them from
                                    ' the cache.
                                    Member.GetInfoEx(New Object() {"cn", "canonicalName", "memberOf", "primaryGroupID"}, 0)

                                    Err.Clear()
                                    Dim Name As String
                                    Name = String.Empty
                                    Name = Member.[Get]("cn")
                                    ' If cn comes back empty, the object's Name is used instead.
                                    If AdHelper.ISEmpty(Name) Then
                                        'try the other approach
                                        Err.Clear()
                                        Name = Member.Name
                                    End If
                                    Dim FQDN As String

                                    Err.Clear()
                                    FQDN = String.Empty
                                    FQDN = Member.[Get]("canonicalName")

                                    ' If canonicalName could not be read, the distinguishedName
                                    ' stored in the enumeration database stands in for it.
                                    If Err.Number <> 0 Then
                                        FQDN = objMainRecordset("distinguishedName").Value
                                    End If

                                    Dim membersOf As String

                                    Err.Clear()
                                    membersOf = String.Empty

                                    ' GetEx raises an error when memberOf has no values, and that
                                    ' error picks the single-row path in the Else branch.
                                    vMemberOf = Member.GetEx("memberOf")
                                    If Err.Number = 0 Then

                                        ' Each group DN gives one report row. A computer in three
                                        ' groups yields three rows that share Name, FQDN and
                                        ' primary group name.
                                        For Each membr In vMemberOf
                                            Err.Clear()
                                            membersOf = String.Empty
                                            membersOf = membr

                                            ' The raw DN is replaced by the display name AdHelper
                                            ' resolves for it, while the folder below is still
                                            ' taken from the raw DN.
                                            membersOf = AdHelper.GetDisplayNameofDN(_hostName, UserName, _password, membersOf)
                                            Err.Clear()
                                            strActiveDirectoryFolder = String.Empty
                                            strActiveDirectoryFolder = AdHelper.GetActiveDirectoryFolder(membr)
                                            Err.Clear()
                                            result1 = String.Empty
                                            ' The primary group name depends only on the computer,
                                            ' so every row of this loop gets the same value.
                                            result1 = AdHelper.LookupPrimaryGroupName(GroupEnumDatabase, Member.primaryGroupID)
                                            Err.Clear()
                                            objMainSchemaRecordset.AddNew()
                                            objMainSchemaRecordset("DomainName") = _domainName
                                            objMainSchemaRecordset("HostName") = _hostName
                                            objMainSchemaRecordset("Object Name") = Name
                                            objMainSchemaRecordset("Fully qualified domain name of object") = FQDN
                                            objMainSchemaRecordset("Member Of") = membersOf
                                            objMainSchemaRecordset("Active Directory Folder") = strActiveDirectoryFolder
                                            objMainSchemaRecordset("Primary Group Name") = result1
                                            objMainSchemaRecordset.Update()

                                            ' If the row could not be saved, the error is logged
                                            ' and the pending new row is cancelled, so the next
                                            ' AddNew starts from a clean state.
                                            If Err.Number <> 0 Then
                                                AdHelper.WriteToLog(Err.Number, Err.Description, "ComputerAccount", GetReportTitle(_reportName))
                                                objMainSchemaRecordset.CancelUpdate()
                                            End If
                                            Err.Clear()
                                        Next
                                    Else
                                        ' With no readable memberOf, one row is still written so
                                        ' the computer appears in the report. Its Member Of stays
                                        ' empty, and its folder comes from the primary group's DN,
                                        ' looked up by name in the group database.
                                        Err.Clear()
                                        result1 = String.Empty
                                        result1 = AdHelper.LookupPrimaryGroupName(GroupEnumDatabase, Member.primaryGroupID)
                                        Err.Clear()
                                        strActiveDirectoryFolder = String.Empty
                                        resultDn = AdHelper.GetDNForGroupFromDB(GroupEnumDatabase, result1)
                                        strActiveDirectoryFolder = AdHelper.GetActiveDirectoryFolder(resultDn)
                                        Err.Clear()
                                        objMainSchemaRecordset.AddNew()
                                        objMainSchemaRecordset("DomainName") = _domainName
                                        objMainSchemaRecordset("HostName") = _hostName
                                        objMainSchemaRecordset("Object Name") = Name
                                        objMainSchemaRecordset("Fully qualified domain name of object") = FQDN
                                        objMainSchemaRecordset("Member Of") = membersOf
                                        objMainSchemaRecordset("Active Directory Folder") = strActiveDirectoryFolder
                                        objMainSchemaRecordset("Primary Group Name") = result1
                                        objMainSchemaRecordset.Update()

                                        If Err.Number <> 0 Then
                                            AdHelper.WriteToLog(Err.Number, Err.Description, "ComputerAccount", GetReportTitle(_reportName))
                                            objMainSchemaRecordset.CancelUpdate()
                                        End If
                                        Err.Clear()

                                    End If

                                    ' The membership array is released before the next computer so
                                    ' it cannot carry over.
                                    If Not IsNothing(vMemberOf) Then
                                        vMemberOf = Nothing
                                    End If


                                Else
                                    ' The bind error is recorded with the path that failed, using
                                    ' the code and text returned in objordered.
                                    AdHelper.SetErrorInfo(_errorSource, _hostName, _hostName, _reportName, "Bind to: " & strActiveDirectoryPath, (objordered(0)), objordered(1), "ComputerAccount", GetReportTitle(_reportName))
                                    ' A critical error code stops the whole loop; any other
                                    ' failure only skips this computer.
                                    If AdHelper.IsCriticalErrorCode(objordered(0)) Then
                                        Exit While
                                    End If
                                    If Not IsNothing(objordered) Then
                                        objordered = Nothing
                                    End If
                                End If
                                ' The move happens after both bind outcomes, so a failed computer
                                ' never stalls the loop.
                                objMainRecordset.MoveNext()
                            End While
                        End If
                    Else
                        ' Reached when the enumeration database could not be opened; the report
                        ' table is still closed below.
                        MsgBox(Err.Description, MsgBoxStyle.OkOnly, "GetComputerMemberOfProp - Error")
                    End If

                    objMainSchemaRecordset.Close()
                    If objMainRecordset.state Then
                        objMainRecordset.Close()
                    End If
                End If
                objMainConnection.Close()
                If objDBConnection.state Then
                    objDBConnection.Close()
                End If
            Else
                MsgBox(Err.Description, MsgBoxStyle.OkOnly, "GetComputerMemberOfProp - Error")
            End If

            ' This final cleanup runs on every path. Each object is closed only if its state shows
            ' it open, because earlier branches may already have closed it or never opened it, and
            ' the error mode set at the top lets these checks pass even for objects that were
            ' never created.
            If objDBConnection.state Then
                objDBConnection.Close()
            End If

            If objMainRecordset.state Then
                objMainRecordset.Close()
            End If

            If objMainConnection.state Then
                objMainConnection.Close()
            End If

            If objMainSchemaRecordset.state Then
                objMainSchemaRecordset.Close()
            End If

            If Not IsNothing(vMemberOf) Then
                vMemberOf = Nothing
            End If

            If Not IsNothing(objordered) Then
                objordered = Nothing
            End If

            ' The COM references are dropped here so the connections and the directory object are
            ' released when the method returns.
            Member = Nothing
            objDBConnection = Nothing
            objMainRecordset = Nothing
            objMainConnection = Nothing
            objMainSchemaRecordset = Nothing
            Exit Sub
            MsgBox(Err.Description, MsgBoxStyle.OkOnly, "GetComputerMemberOfProp - Error")
            Resume Next
        End Sub

    End Class


End Namespace
