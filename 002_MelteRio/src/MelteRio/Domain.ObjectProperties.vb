' Reads the domain naming-context object from Active Directory and appends its properties as one
' row to a report table in a Jet database. The time zone bias is read first, then the database and
' an empty recordset on the report table are opened. The code binds to RootDSE on the target host,
' rebinds to the default naming context, and reads the object's name, class, dates and update
' sequence numbers. Dates are shifted by the bias values, and the two 64-bit USNs are rebuilt from
' their halves before the row is written. Bind and time zone failures go to SetErrorInfo, and a
' failed write is logged and cancelled.
Option Strict Off
Option Explicit On

Namespace MelteRio
Partial Public Class Domain
	
	
	Private Sub LoadDomainProperties(ByRef strEnumDBName As String, ByRef strReportDBFileName As String, ByRef strUserName As String)
		
		' Every failing statement is skipped, so each attribute read below is preceded by
		' Err.Clear, which lets Err.Number reflect only that read.
		On Error Resume Next
		
		' get Domain Object properites
		
		
		Dim dblOriginalUSN As Double
		Dim dblCurrentUSN As Double
		Dim dtCreated As Date
		Dim dtModified As Date
		Dim objLDAP As Object
		Dim rootDSE As String
		Dim objRootDSE As Object
		
		
		Dim errArray As Object = Nothing
		
		
		Dim objConnection As Object
		Dim objRS As Object
		Dim strQuery As String
		Const adUseClient As Integer = 3
		Const adOpenDynamic As Integer = 2
		Dim longValue As Object
		Dim highPart As Integer
		Dim lowPart As Integer
		
		Dim strObjectName As String
		Dim strObjectFQDN As String
		Dim strClass As String
		
		
		objConnection = Nothing
		objRS = Nothing
		objConnection = CreateObject("ADODB.Connection")
		
		objProcessingDlg.SetReportItemDescription("Retrieving Time Zone information from '" & Environ("COMPUTERNAME") & "'...")
		' get Time Zone information
		Dim lBias As Integer
		Dim lDaylightBias As Integer
		
		
		' A failed time zone lookup is reported but does not stop collection.
		If ActiveDirectory.AdHelper.GetTimeZoneInformation(lBias, lDaylightBias, errArray) = False Then
			
			ActiveDirectory.AdHelper.SetErrorInfo(_errorSource, Environ("COMPUTERNAME"), Environ("COMPUTERNAME"), _reportName, "Time Zone information", errArray(0), errArray(1), "Domain", GetReportName(_reportName))
			
			If IsNothing(errArray) = False Then
				
				errArray = Nothing
			End If
		End If
		
		objProcessingDlg.SetReportDescription("Collecting '" & GetReportName(_reportName) & "' report for '" & _domainName & "'")
		objProcessingDlg.EnableCancelButton(True)
		
		objConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & strReportDBFileName)
		
		If objConnection.state Then
			objRS = CreateObject("ADODB.Recordset")
			
			' The condition matches no rows, so the recordset opens empty and serves only to add a
			' record shaped like the table.
			strQuery = "Select * from " & _tableName & " where 1=2"
			
			objRS.Open(strQuery, objConnection, adOpenDynamic, adUseClient)
			
			If objRS.state Then
				objLDAP = GetObject("LDAP:")
				rootDSE = "LDAP://" & _targetHostName & "/RootDSE"
				' When GetInputState is true, pending UI messages are processed between the slow
				' binds, which keeps the dialog and its cancel button responsive.
				If ActiveDirectory.AdsConstants.GetInputState Then
					System.Windows.Forms.Application.DoEvents()
				End If
				Err.Clear()
				If ActiveDirectory.AdHelper.ADsOpenObject(rootDSE, strUserName, _password, objRootDSE, errArray) Then
					
					rootDSE = Replace(rootDSE, "RootDSE", "")
					rootDSE = rootDSE & objRootDSE.Get("defaultNamingContext")
					
					If ActiveDirectory.AdsConstants.GetInputState Then
						System.Windows.Forms.Application.DoEvents()
					End If
					Err.Clear()
					If ActiveDirectory.AdHelper.ADsOpenObject(rootDSE, strUserName, _password, objRootDSE, errArray) Then
						
						If ActiveDirectory.AdsConstants.GetInputState Then
							System.Windows.Forms.Application.DoEvents()
						End If
						Err.Clear()
						
						' Loads the listed attributes into the property cache so the Get calls
						' below read from it.
						objRootDSE.GetInfoEx(New Object() {"dc", "canonicalName", "Class", "whenCreated", "whenChanged", "uSNCreated", "uSNChanged"}, 0)
						Err.Clear()
						strObjectName = String.Empty
						strObjectName = objRootDSE.Get("dc")
						Err.Clear()
						strObjectFQDN = String.Empty
						strObjectFQDN = objRootDSE.Get("canonicalName")
						Err.Clear()
						strClass = String.Empty
						strClass = objRootDSE.Class
						Err.Clear()
						' 1/1/1601 is a sentinel: if the Get fails, the assignment is skipped and
						' the sentinel blocks both the bias shift and the column write further
						' down.
						dtCreated = #1/1/1601#
						dtCreated = objRootDSE.Get("whenCreated")
						If dtCreated <> #1/1/1601# Then
							' Adds both biases in minutes; for example, lBias 300 and
							' lDaylightBias -60 move the stored time 240 minutes later.
							dtCreated = DateAdd(DateInterval.Minute, lBias, dtCreated)
							dtCreated = DateAdd(DateInterval.Minute, lDaylightBias, dtCreated)
						End If
						Err.Clear()
						dtModified = #1/1/1601#
						dtModified = objRootDSE.Get("whenChanged")
						If dtModified <> #1/1/1601# Then
							dtModified = DateAdd(DateInterval.Minute, lBias, dtModified)
							dtModified = DateAdd(DateInterval.Minute, lDaylightBias, dtModified)
						End If
						Err.Clear()
						' -1 marks a USN that could not be read, so its column is left unset.
						dblOriginalUSN = -1
						longValue = objRootDSE.Get("uSNCreated")
						If Err.Number = 0 Then
							highPart = longValue.HighPart
							lowPart = longValue.LowPart
							'Compensate for incorrect handling of negative numbers by IADsLargeInteger
							If lowPart < 0 Then highPart = highPart + 1
							dblOriginalUSN = Math.Abs(highPart * 2 ^ 32 + lowPart)
						End If
						longValue = Nothing
						Err.Clear()
						dblCurrentUSN = -1
						longValue = objRootDSE.uSNChanged
						If Err.Number = 0 Then
							highPart = longValue.HighPart
							lowPart = longValue.LowPart
							'Compensate for incorrect handling of negative numbers by IADsLargeInteger
							If lowPart < 0 Then highPart = highPart + 1
							dblCurrentUSN = Math.Abs(highPart * 2 ^ 32 + lowPart)
						End If
						longValue = Nothing
						Err.Clear()
						' Columns whose values still hold a sentinel are left unset in the new
						' row.
						objRS.AddNew()
						objRS("DomainName") = _domainName
						objRS("HostName") = _hostName
						objRS("TargetHostName") = _targetHostName
						objRS("Object Name") = strObjectName
						objRS("Fully qualified domain name of object") = strObjectFQDN
						objRS("Object class") = strClass
						If dtCreated <> #1/1/1601# Then objRS("Created") = dtCreated
						If dtModified <> #1/1/1601# Then objRS("Modified") = dtModified
						If dblOriginalUSN <> -1 Then objRS("Original USN") = dblOriginalUSN
						If dblCurrentUSN <> -1 Then objRS("Current USN") = dblCurrentUSN
						objRS.Update()
						' If Update fails, the error is logged and CancelUpdate discards the
						' pending row so it is not written half-filled.
						If Err.Number Then
							ActiveDirectory.AdHelper.WriteToLog(Err.Number, Err.Description, "Domain", GetReportName(_reportName))
							objRS.CancelUpdate()
						End If
						Err.Clear()
					Else
						' errArray(0) and errArray(1) carry the error details returned by the
						' failed ADsOpenObject call.
						ActiveDirectory.AdHelper.SetErrorInfo(_errorSource, _hostName, _targetHostName, _reportName, "Bind to: " & rootDSE, errArray(0), errArray(1), "Domain", GetReportName(_reportName))
						
						If IsNothing(errArray) = False Then
							
							errArray = Nothing
						End If
					End If
				Else
					ActiveDirectory.AdHelper.SetErrorInfo(_errorSource, _hostName, _targetHostName, _reportName, "Bind to: " & rootDSE, errArray(0), errArray(1), "Domain", GetReportName(_reportName))
					
					If IsNothing(errArray) = False Then
						
						errArray = Nothing
					End If
				End If
				objRS.Close()
			End If
			objConnection.Close()
		End If
		
		' Closes anything still open after an early exit from the branches above; on a Nothing
		' recordset the state check fails and is skipped.
		If objConnection.state Then
			objConnection.Close()
		End If
		If objRS.state Then
			objRS.Close()
		End If
		
		If IsNothing(errArray) = False Then
			
			errArray = Nothing
		End If
		
		objLDAP = Nothing
		objRootDSE = Nothing
		objConnection = Nothing
		objRS = Nothing
		
		Exit Sub
		
GetDomainObjectProp_Catch: 
		
		MsgBox(Err.Description, MsgBoxStyle.OkOnly, "GetDomainObjectProp - Error")
		Resume Next
		
	End Sub
End Class
End Namespace
