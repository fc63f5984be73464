' Builds the computer "Managed By" report by reading the enumeration rows for the current host and
' class, binding each listed directory object, and writing its name, canonical name and manager's
' display name as one new row of the output table. Data flows from the enumeration recordset
' through an ADSI bind into an empty, schema-only recordset on the output database. The method
' relies on class state set elsewhere: host, class, table, report and domain names, the password,
' the processing dialog and the cancel flag. Errors never stop the method; each step is guarded by
' clearing and testing Err, and failed binds or writes are logged.
Imports ActiveDirectory

Namespace MelteRio
Partial Public Class ComputerAccount
    'private members of this class
    ''' <summary>
    ''' Reads the tblADEnum rows matching _hostName and _className from strDBPathHostEnum, binds
    ''' each entry's ADsPath and appends one row per bound object to _tableName in strDBPathOutput.
    ''' Note objHostEnumConn opens the output database and objADSIConn opens the enumeration
    ''' database.
    ''' </summary>
    Private Sub CollectComputerManagedBy(ByRef strDBPathHostEnum As String, ByRef strDBPathOutput As String, ByRef strUserName As String)
        ' Because every failing call moves on to the next line, Err.Clear runs before each step
        ' whose Err.Number is later tested, so a stale error from an earlier step is not read as a
        ' new one.
        On Error Resume Next
        Dim strADsPath As String
        Dim objHostEnumConn As Object
        Dim objADSIConn As Object
        Dim objHostEnumRset As Object
        Dim objADSIRset As Object
        Dim objEnumCmd As Object
        Dim objSrc As Object
        Dim objErr As Object
        objADSIConn = Nothing
        objHostEnumConn = Nothing
        objHostEnumRset = Nothing
        objADSIRset = Nothing
        objEnumCmd = Nothing
        'create required objects
        objADSIConn = CreateObject("ADODB.Connection")
        objHostEnumConn = CreateObject("ADODB.Connection")
        objProcessingDlg.SetReportDescription("Collecting '" & GetReportTitle(_reportName) & "' report for '" & _domainName & "'")
        objProcessingDlg.EnableCancelButton(True)
        'create connection to mdb
        objHostEnumConn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & strDBPathOutput)
        If objHostEnumConn.state Then
            objADSIRset = CreateObject("ADODB.Recordset")
            Dim sSQL As String
            ' The condition 1=2 matches no rows, so the recordset opens empty with only the
            ' table's columns, ready for AddNew; cursor type 0 is forward-only and lock type 2 is
            ' pessimistic.
            sSQL = "Select * from " & _tableName & " where 1=2"
            objADSIRset.Open(sSQL, objHostEnumConn, 0, 2)

            'create connection to the host enumeration database
            If objADSIRset.state Then
                objADSIConn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & strDBPathHostEnum)
                If objADSIConn.state Then
                    'got a connection value so open result set
                    objHostEnumRset = CreateObject("ADODB.Recordset")
                    objEnumCmd = CreateObject("ADODB.Command")
                    objEnumCmd.ActiveConnection = objADSIConn
                    objEnumCmd.CommandText = "Select * from tblADEnum where [HostName] = ? And [ClassName] = ?"
                    ' The parameters bind by position to the two ? placeholders, so HostName must
                    ' be appended before ClassName; 202 is a Unicode string type, 1 marks an input
                    ' parameter, and 255 is its maximum length.
                    objEnumCmd.Parameters.Append(objEnumCmd.CreateParameter("HostName", 202, 1, 255, _hostName))
                    objEnumCmd.Parameters.Append(objEnumCmd.CreateParameter("ClassName", 202, 1, 255, _className))
                    ' Opened forward-only (0) and read-only (1), since the rows are only walked
                    ' once with MoveNext.
                    objHostEnumRset.Open(objEnumCmd, Type.Missing, 0, 1)
                    If objHostEnumRset.state Then
                        ' The loop ends on cancel, at end of rows, or early when a bind returns a
                        ' critical error code.
                        Do While Not _cancelRequested And Not objHostEnumRset.EOF
                            'Using DoEvents is not recommended, we use it in few places where only
                            'way to make user interface for long-running processing is to call DoEvents.
                            'Test for Keyhit 
                            If DirectoryConstants.GetInputState() <> 0 Then
                                Application.DoEvents()
                            End If
                            strADsPath = objHostEnumRset("adspath").Value
                            Err.Clear()
                            ' On failure objErr is read as a pair, with the error code at index 0
                            ' and its description at index 1.
                            If DirectoryUtilities.ADsOpenObject(strADsPath, strUserName, _password, objSrc, objErr) Then
                                objProcessingDlg.SetReportItemDescription("Processing: " & objHostEnumRset("Name").Value)
                                Dim sCN As String
                                Dim sCanonicalName As String
                                Dim sManagedBy As String
                                Err.Clear()
                                ' The property cache is loaded in one request, but its error is
                                ' ignored because each attribute is read and checked on its own
                                ' below.
                                objSrc.GetInfoEx(New Object() {"cn", "canonicalName", "managedBy"}, 0)
                                Err.Clear()
                                ' Resetting first matters: if Get fails, the assignment is skipped
                                ' and the value from the previous object would otherwise carry
                                ' over.
                                sCN = String.Empty
                                sCN = objSrc.Get("cn")
                                'If GetInfoEx failed to get something 'cause someome deny access to this property
                                '(Ex, Authenitacated Users deny read all properites)
                                'try getting the property and ignore error
                                If DirectoryUtilities.ISEmpty(sCN) Then
                                    Err.Clear()
                                    sCN = objSrc.name
                                End If
                                Err.Clear()
                                sCanonicalName = String.Empty
                                sCanonicalName = objSrc.Get("canonicalName")
                                ' If canonicalName cannot be read, the enumeration row's
                                ' distinguishedName is stored in that column instead.
                                If Err.Number Then
                                    sCanonicalName = objHostEnumRset("distinguishedName").Value
                                End If
                                Err.Clear()
                                sManagedBy = String.Empty
                                ' managedBy holds a distinguished name, which is turned into a
                                ' display name; when the attribute is absent, the empty string is
                                ' passed on.
                                sManagedBy = Trim(objSrc.Get("managedBy"))
                                sManagedBy = DirectoryUtilities.GetDisplayNameofDN(_hostName, _connectAsUser, _password, sManagedBy)
                                Err.Clear()
                                objADSIRset.AddNew()
                                objADSIRset("DomainName") = _domainName
                                objADSIRset("HostName") = _hostName
                                objADSIRset("Object Name") = sCN
                                objADSIRset("Fully qualified domain name of object") = sCanonicalName
                                objADSIRset("Managed By") = sManagedBy

                                objADSIRset.Update()
                                ' A failed write is logged, and the pending AddNew is cancelled so
                                ' the next object starts from a clean row buffer.
                                If Err.Number Then
                                    DirectoryUtilities.WriteToLog(Err.Number, Err.Description, "ComputerAccount", GetReportTitle(_reportName))
                                    objADSIRset.CancelUpdate()
                                End If
                                Err.Clear()
                            Else
                                DirectoryUtilities.SetErrorInfo(_errorSource, _hostName, _hostName, _reportName, "Bind to: " & strADsPath, CInt(objErr(0)), objErr(1), "ComputerAccount", GetReportTitle(_reportName))
                                ' A critical code ends the whole run; any other bind failure only
                                ' skips this row.
                                If DirectoryUtilities.IsCriticalErrorCode(CInt(objErr(0))) Then
                                    Exit Do
                                End If
                                If Not IsNothing(objErr) Then
                                    objErr = Nothing
                                End If
                            End If
                            ' Reached after both a successful and a failed bind, so one bad object
                            ' never stalls the loop.
                            objHostEnumRset.MoveNext()
                        Loop
                    End If
                End If
                objADSIRset.Close()
                If objHostEnumRset.state Then
                    objHostEnumRset.Close()
                End If
            End If
            objHostEnumConn.Close()
            If objADSIConn.state Then
                objADSIConn.Close()
            End If
        End If
        ' This second round of closes covers paths where an earlier Open failed and the nested
        ' closes were skipped; checking state avoids closing an object twice.
        If objADSIConn.state Then
            objADSIConn.Close()
        End If
        If objHostEnumRset.state Then
            objHostEnumRset.Close()
        End If
        If objHostEnumConn.state Then
            objHostEnumConn.Close()
        End If
        If objADSIRset.state Then
            objADSIRset.Close()
        End If
        If Not IsNothing(objErr) Then
            objErr = Nothing
        End If
        ' Releasing every reference frees the COM objects, including the last bound directory
        ' object.
        objSrc = Nothing
        objADSIConn = Nothing
        objHostEnumConn = Nothing
        objHostEnumRset = Nothing
        objADSIRset = Nothing
        objEnumCmd = Nothing
        Exit Sub

GetComputerManagedByProp_Error:
        MsgBox(Err.Description, , "GetComputerManagedByProp - Error")
        Resume Next
    End Sub

End Class
End Namespace
