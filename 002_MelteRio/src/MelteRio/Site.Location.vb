' Copies Active Directory site entries listed in a Jet enumeration database into a report table in
' a second Jet database, writing one row per site. For each enumerated row that matches the target
' host and class, it binds to the directory object and reads cn, canonicalName and Location. It
' then appends those values together with the domain and host names. Errors are handled inline by
' checking and clearing Err after each step, so a failing attribute or row does not stop the scan.
' The loop ends when the user cancels, when a critical bind error occurs, or when rows run out.
Option Strict Off
Option Explicit On

Namespace MelteRio
Partial Public Class Site

    ''' <summary>
    ''' Rows are written to the table named by _tableName, and progress goes through
    ''' objProcessingDlg, which must already exist when this is called.
    ''' </summary>
    Private Sub CollectSiteLocations(ByRef enumDbPath As String, ByRef reportDbPath As String, ByRef userName As String)

        ' Because of Resume Next, a failed call falls through to the next statement. The code
        ' therefore reads Err.Number right after the calls whose failure matters and clears Err
        ' before the next step.
        On Error Resume Next
        ' Conn reads the enumeration database and Conn1 writes the report database.
        Dim Conn, Conn1 As Object 'ADODB.Connection
        Dim rs, rs1 As Object 'ADODB.Recordset
        Dim siteObject As Object = Nothing
        Dim errorInfo As Object = Nothing

        Dim sqlQuery As String
        Dim objectName, canonicalName, ldapPath, location As String

        Conn = Nothing
        rs1 = Nothing
        Conn1 = Nothing
        rs = Nothing

        Conn = CreateObject("ADODB.Connection")
        Conn1 = CreateObject("ADODB.Connection")
        objProcessingDlg.SetReportDescription("Collecting '" & GetReportName(_reportName) & "' report for '" & _domainName & "'")
        objProcessingDlg.EnableCancelButton(True)
        Conn1.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & reportDbPath)
        If Conn1.state Then
            rs = CreateObject("ADODB.Recordset")
            ' The where 1=2 filter returns no rows, so this opens an empty, updatable recordset
            ' used only for AddNew on the report table.
            sqlQuery = "Select * from " & _tableName & " where 1=2"
            rs.Open(sqlQuery, Conn1, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockPessimistic)
            If rs.state Then
                Conn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & enumDbPath)
                If Conn.state Then
                    rs1 = CreateObject("ADODB.Recordset")
                    rs1.Open("Select * from tblADEnum where [HostName] = " & ActiveDirectory.AdHelper.Quotes(_targetHost) & " And [ClassName] = " & ActiveDirectory.AdHelper.Quotes(_className), Conn, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockReadOnly)
                    If rs1.state Then

                        Do While (Not _cancelRequested) And Not rs1.EOF
                            ' Window messages are processed only when input is pending, which
                            ' keeps the cancel button responsive without doing so on every row.
                            If CBool(ActiveDirectory.AdsConstants.GetInputState) Then System.Windows.Forms.Application.DoEvents()
                            ldapPath = rs1.Fields("adspath").Value

                            Err.Clear()
                            If ActiveDirectory.AdHelper.ADsOpenObject(ldapPath, userName, _password, siteObject, errorInfo) Then
                                objProcessingDlg.SetReportItemDescription("Processing: " & rs1.Fields("Name").Value)
                                Err.Clear()
                                ' Loads all three attributes into the property cache in one call,
                                ' before the Get calls below read them.
                                siteObject.GetInfoEx(New Object() {"cn", "canonicalName", "Location"}, 0)
                                Err.Clear()

                                ' Each value is reset first, so if Get fails and its assignment is
                                ' skipped, the field is written as empty instead of keeping the
                                ' previous site's value.
                                objectName = String.Empty
                                objectName = siteObject.Get("cn")
                                Err.Clear()

                                canonicalName = String.Empty

                                canonicalName = siteObject.Get("canonicalName")
                                ' When canonicalName cannot be read, the distinguishedName stored
                                ' in the enumeration row is written in its place.
                                If Err.Number <> 0 Then
                                    canonicalName = rs1.Fields("distinguishedName").Value
                                End If
                                Err.Clear()

                                location = String.Empty
                                location = siteObject.Get("Location")
                                Err.Clear()

                                rs.AddNew()

                                rs.Fields("DomainName").Value = _domainName
                                rs.Fields("HostName").Value = _hostName
                                rs.Fields("TargetHostName").Value = _targetHost

                                rs.Fields("Domain Name").Value = _domainName
                                rs.Fields("Object Name").Value = objectName
                                rs.Fields("Fully qualified domain name of object").Value = canonicalName
                                rs.Fields("Location").Value = location

                                rs.Update()

                                ' A failed Update is logged and the pending new row is cancelled,
                                ' so the next AddNew starts from a clean state.
                                If Err.Number <> 0 Then
                                    ActiveDirectory.AdHelper.WriteToLog(Err.Number, Err.Description, "Site", GetReportName(_reportName))
                                    rs.CancelUpdate()
                                End If

                                Err.Clear()
                            Else

                                ' errorInfo(0) and errorInfo(1) hold the code and text that the
                                ' failed bind returned.
                                ActiveDirectory.AdHelper.SetErrorInfo(_errorSource, _hostName, _targetHost, _reportName, "Bind to: " & ldapPath, errorInfo(0), errorInfo(1), "Site", GetReportName(_reportName))

                                ' A critical code ends the whole scan, while other bind failures
                                ' only skip to the next enumerated row.
                                If ActiveDirectory.AdHelper.IsCriticalErrorCode(errorInfo(0)) Then Exit Do

                                If Not IsNothing(errorInfo) Then errorInfo = Nothing

                            End If

                            rs1.MoveNext()
                        Loop
                    End If
                End If

                rs.Close()
                If rs1.state Then rs1.Close()
            End If
            Conn1.Close()
            If Conn.state Then Conn.Close()
        End If

        ' These repeat the closes so that anything opened before a later open failed is still
        ' closed. Each state is nonzero only while that object is open.
        If Conn.state Then Conn.Close()
        If rs1.state Then rs1.Close()
        If Conn1.state Then Conn1.Close()
        If rs.state Then rs.Close()

        If Not IsNothing(errorInfo) Then errorInfo = Nothing

        siteObject = Nothing

        Conn = Nothing
        rs1 = Nothing
        Conn1 = Nothing
        rs = Nothing

        Exit Sub
Err_Trap:
        MsgBox(Err.Description, , "GetSiteLocationProp - Error")
        Resume Next
    End Sub


End Class ' end of Site class
End Namespace
