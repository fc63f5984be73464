' Builds one report row for each password settings object listed in the enumeration table for the
' current host and class. For each entry it binds to the object over ADSI using the adspath column
' and reads its password policy attributes. It turns those values into display text and appends
' them to the report table through a recordset opened on an empty query. Every open is nested, so
' a failed open skips all later steps, but the recordsets and connections are still closed at the
' end.
Imports ActiveDirectory

Namespace MelteRio
Partial Public Class PasswordSettingsObject

#Region " Class PasswordSettingsObject - Private Members "

#End Region 'Class PasswordSettingsObject - Private Members

#Region " Class PasswordSettingsObject - Private Functions and Subs "

	''' <summary>
	''' Errors resume at the next statement, so each attribute read is preceded by Err.Clear and
	''' later tests of Err.Number reflect only that read. A missing attribute leaves its field blank
	''' instead of dropping the whole row.
	''' </summary>
	Private Sub WritePasswordPolicies(ByRef enumDatabasePath As String, ByRef reportDatabasePath As String, ByRef userName As String)
		'PURPOSE:		Collects PSO information and inserts it into the report table.

		On Error Resume Next

		Dim booDefaultIsComplexityEnabled As Boolean
		Dim booDefaultIsReversibleEncryptionEnabled As Boolean

		Dim dblPSOMaxPwdAge As Double
		Dim dblPSOMinPwdAge As Double

		Dim objMaxPwdAge As Object
		Dim objMinPwdAge As Object

		Dim intHighPart As Integer
		Dim intLowPart As Integer

		Dim objSourceConnection As Object = Nothing
		Dim objDestConnection As Object
		Dim objADEntry As Object
		Dim objSourceRecordset As Object = Nothing
		Dim objDestRecordset As Object
		Dim strADsPath As String
		Dim strCanonicalName As String
		Dim strPSOMaxPwdAge As String
		Dim strPSOMinPwdAge As String
		Dim strName As String
		Dim strDefaultIsComplexityEnabled As String
		Dim strDefaultIsReversibleEncryptionEnabled As String
		Dim strSQL As String
		Dim objErrorInfo As Object = Nothing

		objDestConnection = Nothing
		objDestRecordset = Nothing

		objProcessingDlg.SetReportDescription("Collecting '" & GetReportTitle(_reportName) & "' report for '" & _domainName & "'")
		objProcessingDlg.EnableCancelButton(True)

		'Open the connection to the database file.
		If OpenConnection(objDestConnection, reportDatabasePath) Then

			'Build the SQL select statement.
			strSQL = "SELECT * FROM " & _tableName & " WHERE 1=2"

			'Open the destination recordset.
			If OpenRecordSet(objDestRecordset, strSQL, objDestConnection, CursorType.adOpenForwardOnly, LockType.adLockOptimistic, CursorLocation.adUseServer) Then

				'Open the connection to the database file.
				If OpenConnection(objSourceConnection, enumDatabasePath) Then

					'Open the ActiveDirectory Enumeration (ADEnum) recordset.
					If OpenRecordSet(objSourceRecordset, "SELECT * FROM [tblADEnum] WHERE [HostName] = " & Quotes(_hostName) & " And [ClassName] = " & Quotes(_className), objSourceConnection, CursorType.adOpenForwardOnly, LockType.adLockReadOnly, CursorLocation.adUseServer) Then

						' The stop flag is checked once per record, so rows already saved remain
						' in the table after a cancel.
						Do While Not _stopRequested And Not objSourceRecordset.EOF

							'Refesh display.
							If GetInputState() <> 0 Then Application.DoEvents()

							'Collect AD data
							strADsPath = objSourceRecordset("adspath").Value

							' Clearing here stops an error from the previous record from affecting
							' the bind result or the branches that follow.
							Err.Clear()

							'Bind to the ADSI object
							If ADsOpenObject(strADsPath, userName, _password, objADEntry, objErrorInfo) Then

								objProcessingDlg.SetReportItemDescription("Processing: " & objSourceRecordset("Name").Value)

								''#################################
								''get the PSO data
								''#################################

								Err.Clear()
								' This loads all listed attributes into the property cache in one
								' call so the Get calls below read from it. Any error from the
								' load is discarded by the next Err.Clear.
								objADEntry.GetInfoEx(New Object() {"cn", "canonicalName", "msds-MinimumpasswordLength", "msds-PasswordHistoryLength", "msds-PasswordComplexityEnabled", "msds-PasswordReversibleEncryptionEnabled", "msDS-MinimumPasswordAge", "msDS-MaximumPasswordAge"}, 0)

								Err.Clear()

								strName = String.Empty
								strName = Trim(objADEntry.Get("cn"))

								' When cn is blank or unreadable, the object's name property is
								' used instead.
								If ISEmpty(strName) = True Then
									Err.Clear()
									strName = objADEntry.name
								End If

								Err.Clear()

								strCanonicalName = String.Empty

								strCanonicalName = objADEntry.Get("canonicalName")
								' When canonicalName cannot be read, the distinguishedName from
								' the enumeration row is used instead.
								If Err.Number <> 0 Then
									strCanonicalName = objSourceRecordset("distinguishedName").Value
								End If

								Err.Clear()

								strPSOMinPwdAge = String.Empty

								'Calculate number of days.
								objMinPwdAge = objADEntry.Get("msds-MinimumPasswordAge")
								If Err.Number = 0 Then
									' The large integer arrives as two signed 32-bit halves. A
									' negative LowPart stands for LowPart + 2^32, so HighPart is
									' increased by one to compensate. For example, HighPart -2 and
									' LowPart -5 give -1*2^32 - 5, and Math.Abs then gives
									' 4294967301.
									intHighPart = objMinPwdAge.HighPart
									intLowPart = objMinPwdAge.LowPart
									If intLowPart < 0 Then intHighPart = intHighPart + 1
									dblPSOMinPwdAge = Math.Abs((CDbl(intHighPart)) * (2 ^ 32) + (CDbl(intLowPart)))

									FormatDuration(dblPSOMinPwdAge, strPSOMinPwdAge)

								End If
								objMinPwdAge = Nothing

								Err.Clear()

								strPSOMaxPwdAge = String.Empty
								' The halves are reset so that a failed maximum-age read cannot
								' reuse the minimum-age values.
								intHighPart = 0
								intLowPart = 0

								'Calculate number of days
								objMaxPwdAge = objADEntry.Get("msds-MaximumPasswordAge")
								If Err.Number = 0 Then
									intHighPart = objMaxPwdAge.HighPart
									intLowPart = objMaxPwdAge.LowPart
									If intLowPart < 0 Then intHighPart = intHighPart + 1
									dblPSOMaxPwdAge = Math.Abs((CDbl(intHighPart)) * (2 ^ 32) + (CDbl(intLowPart)))
									' When FormatDuration returns False, the column shows "Never
									' Expires" instead of the formatted text.
									If Not FormatDuration(dblPSOMaxPwdAge, strPSOMaxPwdAge) Then strPSOMaxPwdAge = "Never Expires"

								End If
								objMaxPwdAge = Nothing

								Err.Clear()

								'Collect AD data
								Dim DefaultMinPwdLength As Integer = -1
								' If the read fails, the assignment is skipped and the value stays
								' -1, so the column is left unset below.
								DefaultMinPwdLength = objADEntry.Get("msds-MinimumPasswordLength")

								Err.Clear()
								Dim DefaultPasswordHistoryLength As Integer = -1

								DefaultPasswordHistoryLength = objADEntry.Get("msds-PasswordHistoryLength")

								Err.Clear()

								' If the read fails, the text stays empty, so the report shows a
								' blank value rather than False.
								booDefaultIsComplexityEnabled = Nothing
								strDefaultIsComplexityEnabled = String.Empty

								booDefaultIsComplexityEnabled = objADEntry.Get("msds-PasswordComplexityEnabled")
								If Err.Number = 0 Then
									If booDefaultIsComplexityEnabled = True Then
										strDefaultIsComplexityEnabled = "True"
									Else
										strDefaultIsComplexityEnabled = "False"
									End If
								End If

								Err.Clear()

								booDefaultIsReversibleEncryptionEnabled = Nothing
								strDefaultIsReversibleEncryptionEnabled = String.Empty

								booDefaultIsReversibleEncryptionEnabled = objADEntry.Get("msds-PasswordReversibleEncryptionEnabled")
								If Err.Number = 0 Then
									If booDefaultIsReversibleEncryptionEnabled = True Then
										strDefaultIsReversibleEncryptionEnabled = "True"
									Else
										strDefaultIsReversibleEncryptionEnabled = "False"
									End If
								End If

								Err.Clear()

								'Set the data.
								objDestRecordset.AddNew()										'Add a new record to the destination recordset.
								objDestRecordset("DomainName") = _domainName
								objDestRecordset("HostName") = _hostName
								objDestRecordset("Object Name") = strName
								objDestRecordset("Fully qualified domain name of object") = strCanonicalName
								objDestRecordset("Minimum Password Age") = strPSOMinPwdAge
								objDestRecordset("Maximum Password Age") = strPSOMaxPwdAge

								If DefaultMinPwdLength <> -1 Then
									objDestRecordset("Minimum Password Length (characters)") = DefaultMinPwdLength
								End If

								If DefaultPasswordHistoryLength <> -1 Then
									objDestRecordset("Password History Length (Passwords remembered)") = DefaultPasswordHistoryLength
								End If

								objDestRecordset("Password Complexity Enabled") = strDefaultIsComplexityEnabled
								objDestRecordset("Password Reversible Encryption Enabled") = strDefaultIsReversibleEncryptionEnabled

								' Because Err was cleared just before AddNew, an error from
								' AddNew, from any field assignment or from Update is logged here.
								' CancelUpdate then discards the partial row.
								objDestRecordset.Update()							'Save the current record.

								If (Err.Number <> 0) Then

									WriteToLog(Err.Number, Err.Description, "PasswordSettingsObject", GetReportTitle(_reportName))
									objDestRecordset.CancelUpdate()

								End If

							Else

								' The bind failure is recorded. The loop ends only when
								' IsCriticalErrorCode accepts the first element of the error info;
								' otherwise the next record is processed.
								SetErrorInfo(_errorSource, _hostName, _hostName, _reportName, "Bind to: " & strADsPath, objErrorInfo(0), objErrorInfo(1), "PasswordSettingsObject", GetReportTitle(_reportName))
								If IsCriticalErrorCode(objErrorInfo(0)) = True Then Exit Do

								If IsNothing(objErrorInfo) = False Then
									objErrorInfo = Nothing
								End If

							End If

							' This runs after both a successful row and a non-critical bind
							' failure, so a failing entry never stalls the loop.
							objSourceRecordset.MoveNext()								'Move to the next record.

						Loop

					End If

				End If

			End If

		End If

		'Close the recordsets.
		CloseRecordset(objSourceRecordset, True)
		' Both recordsets are closed before their connections. The source objects start as
		' Nothing, so these calls also run when an earlier open never happened.
		CloseRecordset(objDestRecordset, True)

		'Close the connections.
		CloseConnection(objSourceConnection)
		CloseConnection(objDestConnection)

		If Not IsNothing(objErrorInfo) Then objErrorInfo = Nothing
		objADEntry = Nothing
		objMinPwdAge = Nothing
		objMaxPwdAge = Nothing

	End Sub

#End Region 'Class PasswordSettingsObject - Private Functions and Subs
End Class
End Namespace
