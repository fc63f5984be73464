' Exports organizational attributes of directory objects into a report table.
' ExportUserOrganization reads the paths of objects of _className already listed for
' _targetHostName in tblADEnum in one Jet database. It binds to each object through ADSI with the
' supplied credentials and appends rows to _tableName in a second Jet database. A user with direct
' reports gives one row per report, each repeating the same identity and manager columns; a user
' with none gives a single row. Errors are handled inline under On Error Resume Next, by clearing
' Err before each step and testing it afterwards.
Imports EVRENOManager60
Imports System.Runtime.InteropServices
Imports VB = Microsoft.VisualBasic
Imports System.Windows.Forms

Namespace MelteRio
Partial Public Class User

#Region "    Member Variables "

#End Region

    ''' <summary>
    ''' Both database paths and userName are only read here. The walk over tblADEnum ends at EOF,
    ''' when _stopRequested becomes true, or when a bind fails with a critical error code.
    ''' </summary>
    Private Sub ExportUserOrganization(ByRef enumDatabasePath As String, ByRef reportDatabasePath As String, ByRef userName As String)
' Any failing statement is skipped and execution continues. A failed assignment therefore leaves
' its variable at its previous value, which is why the values are reset between objects and
' Err.Number is tested after the Gets that matter.
On Error Resume Next
		'****************************************************
		'	Collect user organization properties
		'****************************************************

		Dim adoConnection As Object = Nothing 'ADODB.Connection
		Dim adoRecordset As Object = Nothing 'ADODB.Recordset
		Dim adoSchemaConnection As Object = Nothing 'ADODB.Connection
		Dim adoSchemaRecordset As Object = Nothing 'ADODB.Recordset

		Dim ADsPath As String
		Dim errValue As Object = Nothing

		Dim MemberUser As Object
		Dim iCount As Short
		Dim iNumMembers As Short
		Dim objectSid As Byte()
		Dim objectGUID As Byte()
		Dim StrADsPath As String
		Dim DirectReports As Object
		Dim ObjectName As String
		Dim GetDirectReports As Boolean

		Dim ObjectGUIDstr As String
		Dim ObjectSIDstr As String
		Dim DomainFQDN As String
		Dim DisplayName As String
		Dim Title As String
		Dim Department As String
		Dim Company As String
		Dim Manager As String

		adoConnection = VB.CreateObject("ADODB.Connection")
        adoSchemaConnection = VB.CreateObject("ADODB.Connection")
        objProcessingDlg.SetReportDescription("Collecting '" & GetReportCategory(_reportName) & "' report for '" & _domainName & "'")
        objProcessingDlg.EnableCancelButton(True)
        ' The report database receives the output rows; it is opened first so that nothing is
        ' enumerated when it cannot be written to.
        adoSchemaConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & reportDatabasePath)
		If adoSchemaConnection.state Then

			adoSchemaRecordset = VB.CreateObject("ADODB.Recordset")

			Dim sqlSchema As String
            ' The condition 1=2 matches no rows, so this opens an empty recordset over the report
            ' table that serves only as the target for AddNew and Update.
            sqlSchema = "Select * from " & _tableName & " where 1=2"
            ' A pessimistic lock gives an updatable recordset, which AddNew below needs.
            adoSchemaRecordset.Open(sqlSchema, adoSchemaConnection, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockPessimistic)

			If adoSchemaRecordset.state Then

                adoConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & enumDatabasePath)
				If adoConnection.state Then

					'Get all enumerated objects of the class from EVRENO_DB for the server

					adoRecordset = VB.CreateObject("ADODB.Recordset")

                    ' Selects only rows whose HostName and ClassName equal the current host and
                    ' class, with both values quoted by the helper. Read-only forward access is
                    ' enough because the rows are only read once in order.
                    adoRecordset.Open("Select * from tblADEnum where [HostName] = " & ActiveDirectory.AdHelper.Quotes(_targetHostName) & " And [ClassName] = " & ActiveDirectory.AdHelper.Quotes(_className), adoConnection, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockReadOnly)
					If adoRecordset.state Then

						While Not _stopRequested And Not adoRecordset.EOF

							' Pending input is processed only when GetInputState reports some,
							' which keeps the processing dialog responsive during a long loop
							' without pumping messages on every row.
							If ActiveDirectory.AdsConstants.GetInputState() <> 0 Then Application.DoEvents()
							ADsPath = adoRecordset("adspath").Value

							' Clears any error left by the previous object so the bind result is
							' judged on its own.
							VB.Err.Clear()
							VB.Err.Clear()


                            If ActiveDirectory.AdHelper.ADsOpenObject(ADsPath, userName, _password, MemberUser, errValue) Then

                                objProcessingDlg.SetReportItemDescription("Processing: " & adoRecordset("Name").Value)
								VB.Err.Clear()

								' Loads all the listed attributes into the ADSI property cache in
								' one request, so the Get and GetEx calls below read from that
								' cache.
								MemberUser.GetInfoEx(New Object(){"cn", "objectGUID", "objectSID", "canonicalName", "displayName", "title", "department", "company", "manager", "directReports"}, 0)
                                VB.Err.Clear()

                                ObjectName = Trim(CStr(MemberUser.Get("cn")))
                                ' When cn is empty, the object's own Name property is used
                                ' instead.
                                If ActiveDirectory.AdHelper.ISEmpty(ObjectName) Then
                                    VB.Err.Clear()
                                    ObjectName = MemberUser.name
                                End If
								VB.Err.Clear()

								ObjectGUIDstr = String.Empty
                                ' If reading the GUID fails, ObjectGUIDstr keeps the empty value
                                ' set just above and that column is written empty.
                                objectGUID = CType(MemberUser.Get("objectGUID"), Byte())
                                If VB.Err.Number = 0 Then
                                    ActiveDirectory.AdHelper.GetStringGUID(objectGUID, ObjectGUIDstr)
                                    If Not IsNothing(objectGUID) Then
                                        objectGUID = Nothing
                                    End If
                                End If

                                VB.Err.Clear()
                                ObjectSIDstr = String.Empty
                                ' Uses the same pattern as the GUID: the SID string stays empty
                                ' when the attribute cannot be read.
                                objectSid = CType(MemberUser.Get("objectSID"), Byte())
                                If VB.Err.Number = 0 Then
                                    ActiveDirectory.AdHelper.GetStringSID(objectSid, ObjectSIDstr)
                                    If Not IsNothing(objectSid) Then
                                        objectSid = Nothing
                                    End If
                                End If

                                VB.Err.Clear()
                                DomainFQDN = String.Empty
                                DomainFQDN = CStr(MemberUser.Get("canonicalName"))
                                ' When canonicalName cannot be read, the distinguishedName stored
                                ' in the enumeration row is used instead.
                                If VB.Err.Number <> 0 Then DomainFQDN = adoRecordset("distinguishedName").Value
                                VB.Err.Clear()

                                DisplayName = String.Empty
                                DisplayName = Trim(CStr(MemberUser.Get("displayName")))
                                VB.Err.Clear()

                                Title = Trim(CStr(MemberUser.Get("title")))
                                VB.Err.Clear()

                                Department = Trim(CStr(MemberUser.Get("department")))
                                VB.Err.Clear()

                                Company = Trim(CStr(MemberUser.Get("company")))
                                VB.Err.Clear()

                                Manager = Trim(CStr(MemberUser.Get("manager")))

                                ' The manager attribute holds a distinguished name, which the
                                ' helper turns into a display name using _hostName and the same
                                ' credentials.
                                Manager = ActiveDirectory.AdHelper.GetDisplayNameofDN(_hostName, userName, _password, Manager)
                                VB.Err.Clear()

                                'Get direct reports
                                GetDirectReports = True
                                ' GetEx returns the values as an array even when there is only
                                ' one, and it raises an error when the attribute is absent.
                                DirectReports = MemberUser.GetEx("directReports")
                                If VB.Err.Number <> 0 Then
                                    GetDirectReports = False
                                    ' With no direct reports the array is given a single empty
                                    ' entry. GetDirectReports is false, however, so the single-row
                                    ' branch below is taken.
                                    ReDim Preserve DirectReports(0)
                                    DirectReports(0) = ""
                                End If

                                iNumMembers = 1
                                If GetDirectReports Then
                                    ' For example, three reports give UBound 2, and the loop from
                                    ' 0 to 2 writes three rows, each with one report's display
                                    ' name.
                                    iNumMembers = UBound(DirectReports)
                                ElseIf Not GetDirectReports Then
                                    iNumMembers = -1
                                End If

                                If iNumMembers <> -1 Then
                                    For iCount = 0 To iNumMembers

                                        If iCount > UBound(DirectReports) Then
                                            StrADsPath = ""
                                        Else
                                            StrADsPath = DirectReports(iCount)
                                            ' Each report's distinguished name is converted to a
                                            ' display name before it is stored.
                                            StrADsPath = ActiveDirectory.AdHelper.GetDisplayNameofDN(_hostName, userName, _password, StrADsPath)
                                        End If


                                        VB.Err.Clear()

                                        ' Each pass adds a new row, so the user's own columns
                                        ' repeat once per direct report.
                                        adoSchemaRecordset.AddNew()

                                        adoSchemaRecordset("DomainName").Value = _domainName
                                        adoSchemaRecordset("HostName").Value = _hostName
                                        adoSchemaRecordset("Object Name").Value = ObjectName
                                        adoSchemaRecordset("Object GUID") = ObjectGUIDstr
                                        adoSchemaRecordset("Object SID") = ObjectSIDstr
                                        adoSchemaRecordset("Fully qualified domain name of object") = DomainFQDN
                                        adoSchemaRecordset("Display Name").Value = DisplayName
                                        adoSchemaRecordset("Title").Value = Title
                                        adoSchemaRecordset("Department").Value = Department
                                        adoSchemaRecordset("Company").Value = Company
                                        adoSchemaRecordset("Manager").Value = Manager
                                        adoSchemaRecordset("Direct Reports").Value = StrADsPath

                                        adoSchemaRecordset.Update()

                                        If VB.Err.Number <> 0 Then
                                            Call ActiveDirectory.AdHelper.WriteToLog(VB.Err.Number, VB.Err.Description, "User", GetReportCategory(_reportName))
                                            ' A row whose Update failed is logged and then
                                            ' discarded, so the next AddNew starts from a clean
                                            ' state.
                                            adoSchemaRecordset.CancelUpdate()
                                        End If

                                        VB.Err.Clear()
                                    Next
                                Else
                                    VB.Err.Clear()

                                    ' This is the single row for a user without direct reports.
                                    ' StrADsPath has not been set for this object, so Direct
                                    ' Reports carries no report name.
                                    adoSchemaRecordset.AddNew()

                                    adoSchemaRecordset("DomainName").Value = _domainName
                                    adoSchemaRecordset("HostName").Value = _hostName
                                    adoSchemaRecordset("Object Name").Value = ObjectName
                                    adoSchemaRecordset("Object GUID") = ObjectGUIDstr
                                    adoSchemaRecordset("Object SID") = ObjectSIDstr
                                    adoSchemaRecordset("Fully qualified domain name of object") = DomainFQDN
                                    adoSchemaRecordset("Display Name").Value = DisplayName
                                    adoSchemaRecordset("Title").Value = Title
                                    adoSchemaRecordset("Department").Value = Department
                                    adoSchemaRecordset("Company").Value = Company
                                    adoSchemaRecordset("Manager").Value = Manager
                                    adoSchemaRecordset("Direct Reports").Value = StrADsPath

                                    adoSchemaRecordset.Update()

                                    If VB.Err.Number <> 0 Then
                                        Call ActiveDirectory.AdHelper.WriteToLog(VB.Err.Number, VB.Err.Description, "User", GetReportCategory(_reportName))
                                        adoSchemaRecordset.CancelUpdate()
                                    End If

                                    VB.Err.Clear()

                                End If


                                ' Clears the per-object values so that a Get that fails on the
                                ' next object cannot carry this object's data into its rows.
                                ObjectName = String.Empty
                                DisplayName = String.Empty
                                Title = String.Empty
                                Department = String.Empty
                                Company = String.Empty
                                Manager = String.Empty
                                StrADsPath = String.Empty
                                DirectReports = Nothing

							Else
                                ' Logs the failed bind together with the two entries of errValue.
                                Call ActiveDirectory.AdHelper.SetErrorInfo(_errorSource, _hostName, _hostName, _reportName, "Bind to: " & ADsPath, errValue(0), errValue(1), "User", GetReportCategory(_reportName))

								' A critical code ends the whole enumeration rather than moving on
								' to the next object.
								If ActiveDirectory.AdHelper.IsCriticalErrorCode(errValue(0)) Then Exit While

                                If Not IsNothing(errValue) Then errValue = Nothing
							End If

							' The cursor advances after both successful and failed binds, so one
							' bad object does not stop the export.
							adoRecordset.MoveNext()

						End While

					Else
						' Each open failure is logged with whatever Err the failed Open left
						' behind.
						Call ActiveDirectory.AdHelper.WriteToLog(VB.Err.Number, VB.Err.Description, "User", GetReportCategory(_reportName))
					End If
				Else
					Call ActiveDirectory.AdHelper.WriteToLog(VB.Err.Number, VB.Err.Description, "User", GetReportCategory(_reportName))
				End If
			Else
				Call ActiveDirectory.AdHelper.WriteToLog(VB.Err.Number, VB.Err.Description, "User", GetReportCategory(_reportName))
			End If
		Else
			Call ActiveDirectory.AdHelper.WriteToLog(VB.Err.Number, VB.Err.Description, "User", GetReportCategory(_reportName))
		End If

		' Only open objects are closed. If a recordset was never created, its call fails and is
		' skipped under Resume Next.
		If adoConnection.state Then adoConnection.Close()
		If adoRecordset.state Then adoRecordset.Close()
		If adoSchemaConnection.state Then adoSchemaConnection.Close()
		If adoSchemaRecordset.state Then adoSchemaRecordset.Close()

		If Not IsNothing(errValue) Then errValue = Nothing
		If Not IsNothing(objectGUID) Then objectGUID = Nothing
		If Not IsNothing(objectSid) Then objectSid = Nothing
		MemberUser = Nothing
		adoConnection = Nothing
		adoRecordset = Nothing
		adoSchemaConnection = Nothing
		adoSchemaRecordset = Nothing
		Exit Sub
ErrorHandler:
		' The error handler shows the Err description in a message box and then resumes at the
		' next statement.
		MsgBox(VB.Err.Description, MsgBoxStyle.OkOnly, "GetUserTelephonesProp - Error")
		Resume Next
    End Sub
End Class
End Namespace
