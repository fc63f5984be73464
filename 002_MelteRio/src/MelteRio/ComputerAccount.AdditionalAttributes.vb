' Builds one report by walking the enumerated directory objects stored for this host and class in
' one Jet database and appending one row per object to the report table in another. Each object is
' bound through its LDAP path with the supplied credentials. Its name, canonical name, disabled
' state and last logon time are then read. The progress dialog shows each object, and the cancel
' flag is checked per row. Bind failures are recorded through DirectoryUtilities, and a critical
' error code ends the walk early. All statements run under On Error Resume Next, so a failed read
' leaves the variable's default and the code continues.
#If AD60 = 1 Then
Imports EVRENOManager60
#Else
imports EVRENOManager
#End If

Imports System
Imports System.DirectoryServices
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports ActiveDirectory

Namespace MelteRio
Partial Public Class ComputerAccount
#Region " Private Variables "
#End Region
    
#Region " Private Methods "
	''' <summary>
	''' The opens are nested: report connection, then report recordset, then enumeration connection
	''' and source recordset. Each later step runs only if the earlier object reports a nonzero
	''' state, meaning it is open.
	''' </summary>
	Private Sub GetComputerAdditionalAttributes(ByRef strEnumDatabasePath As String, ByRef strReportDatabasePath As String, ByRef strUserName As String)
		' Because errors never stop execution, Err.Clear is called before each read whose outcome
		' matters, and Err.Number is inspected afterwards.
		On Error Resume Next
		Dim objRecordSet_Source As Object = Nothing
		Dim objDBConnection As Object = Nothing
		Dim objConnection As Object = Nothing
		Dim objErrorRecordset As Object = Nothing
		Dim strADsPath As String
		Dim strObjectName As String
		Dim strFullQualifiedDomainName As String
		Dim strAccountDistinguishedName As String
		Dim intUserAccountControl As Integer
		Dim strAccountDisabled As String
		Dim objDomain As Object = Nothing
		Dim objError As Object = Nothing
		Dim bRetCode As Boolean
		Dim vEmpty As Object
		Dim dtLastLoggonTimeStamp As DateTime
		Dim strLogMSG As String
		Dim dtLastLogon As DateTime
		Dim lSetDate As Integer
		Dim lSetDate2 As Integer

		objConnection = CreateObject("ADODB.Connection")
		objDBConnection = CreateObject("ADODB.Connection")
		Call objProcessingDlg.SetReportDescription("Collecting '" & GetReportTitle(Me._reportName) & "' report for '" & Me._domainName & "'")
		Call objProcessingDlg.EnableCancelButton(True)
		Call objDBConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & strReportDatabasePath)

		If objDBConnection.state Then
			objErrorRecordset = CreateObject("ADODB.Recordset")
			' The condition 1=2 matches no rows, giving an empty forward-only, pessimistically
			' locked recordset that carries the table's columns for AddNew.
			strLogMSG = "Select * from " & Me._tableName & " where 1=2"
			Call objErrorRecordset.Open(strLogMSG, objDBConnection, 0, 2)

			If objErrorRecordset.state Then
				Call objConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & strEnumDatabasePath)

				If objConnection.state Then
					objRecordSet_Source = CreateObject("ADODB.Recordset")
					' Only enumeration rows for this host and class are read, forward-only and
					' read-only.
					Call objRecordSet_Source.Open("Select * from tblADEnum where [HostName] = " & DirectoryUtilities.Quotes(Me._hostName) & " And [ClassName] = " & DirectoryUtilities.Quotes(Me._className), objConnection, 0, 1)

					If objRecordSet_Source.state Then
						DirectoryUtilities.ErrorLogFlag = False

						Do While (Not Me._cancelRequested And Not objRecordSet_Source.EOF)
							' Messages are pumped only when input is pending, so the dialog and
							' its cancel button stay responsive without yielding on every row.
							If Not DirectoryConstants.GetInputState() = 0 Then
								Application.DoEvents()
							End If

							' Resetting to Nothing gives DateTime.MinValue, so a timestamp from
							' the previous object cannot leak into this row; the MinValue check
							' before writing relies on it.
							dtLastLogon = Nothing
							strADsPath = objRecordSet_Source("adspath").Value
							Call Err.Clear()

							If DirectoryUtilities.ADsOpenObject(strADsPath, strUserName, Me._password, objDomain, objError) = True Then
								Call objProcessingDlg.SetReportItemDescription("Processing: " & objRecordSet_Source("Name").Value)
								'list of attributes to populate from LDAP
								Call Err.Clear()
								' GetInfoEx loads the listed attributes into the ADSI property
								' cache in one call before the individual Get calls.
								Call objDomain.GetInfoEx(New Object(6) {"cn", "name", "canonicalName", "sAMAccountName", "dnshostname", "userAccountControl", "description"}, 0)
								Call Err.Clear()
								strObjectName = String.Empty
								strObjectName = objDomain.Get("cn")

								' The fallbacks run in order: the cn attribute, then the name
								' attribute, then the bound object's name property.
								If String.IsNullOrEmpty(strObjectName) Then
									Call Err.Clear()

									If String.IsNullOrEmpty(strObjectName) Then
										Call Err.Clear()
										strObjectName = objDomain.Get("name")
									End If

									If String.IsNullOrEmpty(strObjectName) Then
										Call Err.Clear()
										strObjectName = objDomain.name
									End If
								End If

								Call Err.Clear()
								strFullQualifiedDomainName = String.Empty
								strFullQualifiedDomainName = objDomain.Get("canonicalName")

								' If canonicalName cannot be read, the distinguished name from the
								' enumeration row is stored instead.
								If Not (Err.Number = 0) Then
									strFullQualifiedDomainName = objRecordSet_Source("distinguishedName").Value
								End If

								strAccountDistinguishedName = String.Empty
								strAccountDistinguishedName = objRecordSet_Source("distinguishedName").Value

								Call Err.Clear()
								intUserAccountControl = 0
								intUserAccountControl = objDomain.Get("userAccountControl")

								strAccountDisabled = String.Empty

								' Bit 2 is the ACCOUNTDISABLE flag, so 4098 (4096 + 2) gives
								' "True" and 4096 gives "False". A failed read leaves 0, which
								' gives "False".
								If (intUserAccountControl And 2) = 2 Then
									strAccountDisabled = "True"
								Else
									strAccountDisabled = "False"
								End If

								Call Err.Clear()
								vEmpty = Nothing

								bRetCode = DirectoryUtilities.GetDateTimeValueOfProperty(objDomain, "lastlogon", lSetDate, lSetDate2, dtLastLoggonTimeStamp, vEmpty)

								If bRetCode = True Then
									' 1601-01-01 is the zero FILETIME that directories report for
									' never logged on. Such a value leaves dtLastLogon at
									' MinValue, so the column is not set.
									If Not dtLastLoggonTimeStamp = #01/01/1601# Then
										If dtLastLoggonTimeStamp > dtLastLogon Then
											dtLastLogon = dtLastLoggonTimeStamp
										End If
									End If
								End If

								' When no value came back in vEmpty, the first two entries of
								' objError are logged as the code and message.
								If vEmpty IsNot Nothing Then
									vEmpty = Nothing
								Else
									Call DirectoryUtilities.WriteToLog(objError((1) - 1), "Last Logon - " & objError((2) - 1), "ComputerAccount", "GetComputerAdditionalAttributes")
								End If

								Call Err.Clear()
								Call objErrorRecordset.AddNew()
								objErrorRecordset("DomainName") = Me._domainName
								objErrorRecordset("HostName") = Me._hostName
								objErrorRecordset("Object Name") = strObjectName
								objErrorRecordset("Fully qualified domain name of object") = strFullQualifiedDomainName
								objErrorRecordset("Account is disabled") = strAccountDisabled

								If Not (dtLastLogon = DateTime.MinValue) Then
									objErrorRecordset("Last Logon") = dtLastLogon
								End If

								Call objErrorRecordset.Update()

								' If any assignment or Update failed, the error is logged and
								' CancelUpdate discards the pending row before the next AddNew.
								If (Err.Number <> 0) Then
									Call DirectoryUtilities.WriteToLog(Err.Number, Err.Description, "ComputerAccount", GetReportTitle(Me._reportName))
									Call objErrorRecordset.CancelUpdate()
								End If

								Call Err.Clear()
							Else
								' The bind failure is recorded with the path; only a code judged
								' critical stops the loop, other failures move on to the next row.
								Call DirectoryUtilities.SetErrorInfo(Me._errorSource, Me._hostName, Me._hostName, Me._reportName, "Bind to: " & strADsPath, objError((1) - 1), objError((2) - 1), "ComputerAccount", GetReportTitle(Me._reportName))

								If DirectoryUtilities.IsCriticalErrorCode(objError((1) - 1)) Then
									Exit Do
								End If

								If Not IsNothing(objError) Then
									objError = Nothing
								End If
							End If

							' MoveNext runs after both the success and failure branches, so every
							' enumeration row is visited once.
							Call objRecordSet_Source.MoveNext()
						Loop
					End If
				End If

				Call objErrorRecordset.Close()

				If objRecordSet_Source.state Then
					Call objRecordSet_Source.Close()
				End If
			End If

			Call objDBConnection.Close()

			If objConnection.state Then
				Call objConnection.Close()
			End If
		End If

		' These closes are guarded by state and repeat the ones above. This covers an early exit
		' from the nesting; calls on objects that were never created fail silently under Resume
		' Next.
		If objConnection.state Then
			Call objConnection.Close()
		End If

		If objRecordSet_Source.state Then
			Call objRecordSet_Source.Close()
		End If

		If objDBConnection.state Then
			Call objDBConnection.Close()
		End If

		If objErrorRecordset.state Then
			Call objErrorRecordset.Close()
		End If

		If Not IsNothing(objError) Then
			objError = Nothing
		End If

		' The log flag is left false again on exit, matching the reset before the loop.
		DirectoryUtilities.ErrorLogFlag = False
		objDomain = Nothing
		objConnection = Nothing
		objRecordSet_Source = Nothing
		objDBConnection = Nothing
		objErrorRecordset = Nothing

		Exit Sub

GetComputerAdditionalAttributesVbErr:
		MsgBox(Err.Description, MsgBoxStyle.OkOnly, "GetComputerAdditionalAttributes - Error")
		Resume Next
    End Sub
#End Region

#Region " Public Methods "

#End Region


End Class
End Namespace
