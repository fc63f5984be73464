' Reads the directory entries of one class on one host from an enumeration Access database, binds
' to each one, and appends its name, GUID, SID, canonical name, dial-in permission and callback
' option as a row in a temporary Access table. Errors are handled inline under On Error Resume
' Next: each attribute read is preceded by Err.Clear and followed by a check of Err.Number, so a
' failed read leaves an empty or fallback value and the loop goes on. The loop ends at the end of
' the recordset, when _stopRequested is set, or when a bind fails with a code the helper calls
' critical. Connections and recordsets are closed after the loop, however far setup got.
Option Strict Off
Option Explicit On

Namespace MelteRio
Partial Public Class User
	
	''' <summary>
	''' Both database paths and BindName are only read here, never assigned; BindName with the
	''' _password field forms the credentials for every bind.
	''' </summary>
	Private Sub ExportDialInProperties(ByRef ARKADMDBFullName As String, ByRef TemporaryDBFullName As String, ByRef BindName As String)
		On Error Resume Next
		Dim bAllowDialin As Boolean
		Dim bHasMatch As Boolean
		Dim ObjectGUID() As Byte
		Dim ObjectSID() As Byte
		Dim adShortInt As Object
		Dim adADsPath As Object
		Dim iCount As Integer
		Dim iErrNumber As Integer
		Dim Connection As Object
		Dim TemporaryDBConnection As Object
		Dim RecordSet As Object
		Dim TemporaryDBRecordset As Object
		Dim ADObject As Object
		Dim strADsPath As String
		Dim strCallbackNumber As String
		Dim strCallbackOption As String
		Dim strFQDN As String
		Dim strObjectGUID As String
		Dim strObjectName As String
		Dim strRemoteDialinPermission As String
		Dim strQuery As String
		Dim strObjectSID As String
		Dim varErrorInfo As Object

		RecordSet = Nothing
		ADObject = Nothing
		TemporaryDBRecordset = Nothing
		
		Connection = CreateObject("ADODB.Connection")
		TemporaryDBConnection = CreateObject("ADODB.Connection")
		
		objProcessingDlg.SetReportDescription("Collecting '" & GetReportCategory(_reportName) & "' report for '" & _domainName & "'")
		objProcessingDlg.EnableCancelButton(True)

		TemporaryDBConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & TemporaryDBFullName)

		If CBool(TemporaryDBConnection.state) Then
			TemporaryDBRecordset = CreateObject("ADODB.Recordset")

			' The condition 1=2 matches no rows, so the recordset opens empty and serves only as
			' the target for AddNew.
			strQuery = "Select * from " & _tableName & " where 1=2"
			TemporaryDBRecordset.Open(strQuery, TemporaryDBConnection, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockPessimistic)
			If CBool(TemporaryDBRecordset.state) Then
				' The enumeration database is opened only once the output table is open, so no
				' entries are read when there is nowhere to write them.
				Connection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & ARKADMDBFullName)
				
				If CBool(Connection.state) Then
					RecordSet = CreateObject("ADODB.Recordset")
					RecordSet.Open("Select * from tblADEnum where [HostName] = " & ActiveDirectory.AdHelper.Quotes(_targetHostName) & " And [ClassName] = " & ActiveDirectory.AdHelper.Quotes(_className), Connection, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockReadOnly)
					
					If CBool(RecordSet.state) Then
						' Pending input is pumped with DoEvents so the dialog stays responsive;
						' _stopRequested is checked before each entry.
						Do While Not _stopRequested And Not RecordSet.EOF
							If ActiveDirectory.AdsConstants.GetInputState() <> 0 Then
								System.Windows.Forms.Application.DoEvents()
							End If
							
							strADsPath = RecordSet("adspath").Value
							Err.Clear()
							
							If ActiveDirectory.AdHelper.ADsOpenObject(strADsPath, BindName, _password, ADObject, varErrorInfo) Then
								objProcessingDlg.SetReportItemDescription("Processing: " & RecordSet("Name").Value)

								Err.Clear()
								
								'initialize the ADSI COM object
								ADObject.GetInfoEx(New Object() {"cn", "objectGUID", "objectSID", "canonicalName", "msNPAllowDialin", "msRADIUSServiceType", "msRADIUSCallbackNumber"}, 0)
								
								'get the name of the object
								strObjectName = String.Empty
								Err.Clear()
								strObjectName = Trim(CStr(ADObject.Get("cn")))
								
								' When cn is empty or can't be read, the object's name property is
								' used instead.
								If ActiveDirectory.AdHelper.ISEmpty(strObjectName) Then
									Err.Clear()
									strObjectName = CStr(ADObject.name)
								End If

								'get the object GUID
								Err.Clear()
								strObjectGUID = String.Empty
								' If the GUID read fails, Err.Number is nonzero and strObjectGUID
								' stays empty; the SID below follows the same rule.
								ObjectGUID = CType(ADObject.Get("objectGUID"), Byte())
								If Err.Number = 0 Then
									ActiveDirectory.AdHelper.GetStringGUID(ObjectGUID, strObjectGUID)
									If Not IsNothing(ObjectGUID) Then
										ObjectGUID = Nothing
									End If
								End If
							
								'get the object SID
								Err.Clear()
								strObjectSID = String.Empty
								ObjectSID = CType(ADObject.Get("objectSID"), Byte())
								If Err.Number = 0 Then
									ActiveDirectory.AdHelper.GetStringSID(ObjectSID, strObjectSID)
									If Not IsNothing(ObjectSID) Then
										ObjectSID = Nothing
									End If
								End If
							
								Err.Clear()
								strFQDN = String.Empty
								' If canonicalName can't be read, the distinguishedName column of
								' the enumeration row is stored in this field instead.
								strFQDN = ADObject.Get("canonicalName")
								If Err.Number <> 0 Then
									strFQDN = RecordSet("distinguishedName").Value
								End If
							
								'initialize the flags
								iErrNumber = 0
								bHasMatch = False
								bAllowDialin = False
								
								strRemoteDialinPermission = String.Empty
								Err.Clear()
								
								' A readable value gives "Allow access" or "Deny access"; error
								' &H80005011 gives the not-set text; any other error leaves the
								' column empty.
								bAllowDialin = ADObject.Get("msNPAllowDialin")
								iErrNumber = Err.Number
								
								If iErrNumber = 0 Then
									'if No errors encountered then
									bHasMatch = True
									If bAllowDialin Then
										strRemoteDialinPermission = "Allow access"
									Else
										strRemoteDialinPermission = "Deny access"
									End If
								ElseIf iErrNumber = &H80005011 Then 
									strRemoteDialinPermission = "<Not set> (Control access through Remote Access Policy)"
								End If
								
								iErrNumber = 0
								iCount = 0
								
								strCallbackOption = String.Empty
								strCallbackNumber = String.Empty
								
								Err.Clear()
								
								' The callback option comes from this value: 4 leads to reading
								' msRADIUSCallbackNumber, so a number 12345 gives "Always callback
								' to 12345", and &H80005011 on that read gives the caller-set
								' text. Error &H80005011 on this read gives "No Callback"; any
								' other value or error leaves the option empty.
								iCount = ADObject.Get("msRADIUSServiceType")
								
								iErrNumber = Err.Number
								
								If iErrNumber = 0 Then
									'Here we test for the flag
									If iCount = 4 Then
										iErrNumber = 0
										strCallbackNumber = String.Empty
										Err.Clear()
										
										strCallbackNumber = ADObject.Get("msRADIUSCallbackNumber")
										
										iErrNumber = Err.Number
										
										If iErrNumber = 0 Then
											strCallbackOption = "Always callback to " & strCallbackNumber
										ElseIf iErrNumber = &H80005011 Then 
											strCallbackOption = "Set by Caller (RRAS only)"
										End If
									End If
								ElseIf iErrNumber = &H80005011 Then 
									strCallbackOption = "No Callback"
								End If
								
								Err.Clear()
								
								' If any field assignment or Update raises an error, it is logged
								' and CancelUpdate drops the pending row, so the entry is skipped
								' rather than half written.
								TemporaryDBRecordset.AddNew()
								TemporaryDBRecordset("DomainName") = _domainName
								TemporaryDBRecordset("HostName") = _hostName
								TemporaryDBRecordset("TargetHostName") = _targetHostName
								TemporaryDBRecordset("Object Name") = strObjectName
								TemporaryDBRecordset("Object GUID") = strObjectGUID
								TemporaryDBRecordset("Object SID") = strObjectSID
								TemporaryDBRecordset("Fully qualified domain name of object") = strFQDN
								TemporaryDBRecordset("Remote Access Permission") = strRemoteDialinPermission
								TemporaryDBRecordset("Callback Option") = strCallbackOption
								TemporaryDBRecordset.Update()
								
								If Err.Number <> 0 Then
									Call ActiveDirectory.AdHelper.WriteToLog(Err.Number, Err.Description, "User", GetReportCategory(_reportName))
									
									TemporaryDBRecordset.CancelUpdate() 'undo any edits done inside the AddNew.
								End If
								
								Err.Clear()
							Else
								' The bind error number and text come from varErrorInfo; a
								' critical code ends the whole loop, any other skips just this
								' entry.
								Call ActiveDirectory.AdHelper.SetErrorInfo(_errorSource, _hostName, _hostName, _reportName, "Bind to: " & strADsPath, CInt(varErrorInfo(0)), CStr(varErrorInfo(1)), "User", GetReportCategory(_reportName))
								
								If ActiveDirectory.AdHelper.IsCriticalErrorCode(CInt(varErrorInfo(0))) Then Exit Do
								If Not IsNothing(varErrorInfo) Then
									varErrorInfo = Nothing
								End If
							End If
							
							' Reached after both bound and failed entries, so each row is visited
							' once.
							RecordSet.MoveNext()
						Loop 
					End If
				End If
			End If
		End If
		
		' Each object is closed only if its state shows it open.
		If CBool(Connection.state) Then
			Connection.Close()
		End If
		
		If CBool(RecordSet.state) Then
			RecordSet.Close()
		End If
		
		If CBool(TemporaryDBConnection.state) Then
			TemporaryDBConnection.Close()
		End If
		
		If CBool(TemporaryDBRecordset.state) Then
			TemporaryDBRecordset.Close()
		End If
		
		If Not IsNothing(varErrorInfo) Then
			varErrorInfo = Nothing
		End If
		
		'clean the guid object
		If Not IsNothing(ObjectGUID) Then
			ObjectGUID = Nothing
		End If
		
		'clean the SID object
		If Not IsNothing(ObjectSID) Then
			ObjectSID = Nothing
		End If

		ADObject = Nothing
		adShortInt = Nothing
		adADsPath = Nothing
		
		Connection = Nothing
		RecordSet = Nothing
		TemporaryDBConnection = Nothing
		TemporaryDBRecordset = Nothing
		
		Exit Sub
		MsgBox(Err.Description, MsgBoxStyle.OkOnly, "GetUserDialInProp - Error")
		Resume Next
	End Sub
End Class
End Namespace
