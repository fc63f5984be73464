' Exports the delegated permissions found on directory objects into a Jet database table, one row
' per trustee and delegated task, and maps report ids to display titles. ExportDelegations reads
' the source rows for the current host and class and binds to each directory path. For each object
' it reads the security descriptor and passes every ACE with a shared trustees dictionary to
' ApplyAceToTrustees. It then calls AddDelegatedTasks for each trustee and writes that trustee's
' tasks. The dictionary is emptied after each object, and errors are handled inline through On
' Error Resume Next and later Err.Number checks.
Option Strict Off
Option Explicit On

Imports ActiveDirectory

Namespace MelteRio
Partial Public Class OrganizationalUnit
	
	''' <summary>
	''' Known ids map to fixed titles, and the grouped BR ids share one title each; any other id
	''' such as "X" falls through to "Organizational Units-X".
	''' </summary>
	Private Function GetReportTitle(ByRef reportId As String) As String
		
		Dim title As String
		
		Select Case reportId
			
			Case "organizationalUnitReport1"
				title = "Organizational Units-General"
			Case "organizationalUnitReport2"
				title = "Organizational Units-Managed By"
			Case "organizationalUnitReport3"
				title = "Organizational Units-Object"
			Case "organizationalUnitReport4"
				title = "Organizational Units-Security"
			Case "organizationalUnitReport5"
				title = "Organizational Units-Auditing"
			Case "organizationalUnitReport6"
				title = "Organizational Units-Group Policy"
			Case "organizationalUnitReport7"
				title = "Organizational Units-Delegated Permissions"
			Case "organizationalUnitReport8"
				title = "Organizational Units-Members"
			Case "organizationalUnitReport9"
				title = "Organizational Units-Deleted Objects"
			Case "organizationalUnitInsightReport"
				title = "Organizational Units-Insight"
			Case "BRSecurityReport1", "BRSecurityReport2", "BRSecurityReport3", "BRSecurityReport4"
				title = "Organizational Units-Security Reports"
			Case "BRAuditingReport1", "BRAuditingReport2", "BRAuditingReport3", "BRAuditingReport4"
				title = "Organizational Units-Auditing Reports"
			Case Else
				title = "Organizational Units-" & reportId
			
		End Select
		
		GetReportTitle = title
		
	End Function
	
	
	


	''' <summary>
	''' Reads and writes the _fromQuickReport field and nothing else.
	''' </summary>
	Public Property IsFromQuickReport() As Boolean
		Get
			IsFromQuickReport = _fromQuickReport
		End Get
		Set(ByVal Value As Boolean)
			_fromQuickReport = Value
		End Set
	End Property
	
	Public Property QuickReportID() As String
		Get
			QuickReportID = _quickReportId
		End Get
		Set(ByVal Value As String)
			_quickReportId = Value
		End Set
	End Property

	''' <summary>
	''' Takes both paths as Jet database files and passes the user name with _password to each bind,
	''' then fills Me._tableName in the destination database.
	''' </summary>
	Private Sub ExportDelegations(ByRef sourceDbPath As String, ByRef destinationDbPath As String, ByRef userName As String)
		
		
		' Failing calls do not throw; the steps below decide what to do by checking Err.Number or
		' an ADO state, which is 0 when an open has failed.
		On Error Resume Next
		Dim ace As Object
		Dim dacl As Object
		Dim adsObject As Object
		Dim securityDescriptor As Object
		Dim sourceConnection As Object = Nothing
		Dim destinationConnection As Object = Nothing
		Dim destinationRecordset As Object = Nothing
		Dim adsPath As String
		Dim ouName As String
		Dim ownerName As String
		Dim canonicalName As String
		Dim sql As String
		
		Dim sourceRecordset As Object = Nothing
		
		
		Dim accessEntry As AccountAccessEntry
		Dim errorInfo As Object = Nothing
		
		sourceConnection = CreateObject("ADODB.Connection")
		destinationConnection = CreateObject("ADODB.Connection")
		Dim trustees As New Dictionary(Of String, AccountAccessEntry)
		
		
		objProcessingDlg.SetReportDescription("Collecting '" & GetReportTitle(_reportName) & "' report for '" & Me._domainName & "'")
		
		objProcessingDlg.EnableCancelButton(True)
		destinationConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & destinationDbPath)
		
		If Not CBool(destinationConnection.state) Then GoTo ReleaseObjects
		
		destinationRecordset = CreateObject("ADODB.Recordset")
		' The condition 1=2 matches no rows, so the recordset is opened only to supply the table's
		' columns for AddNew.
		sql = "Select * from " & Me._tableName & " where 1=2"
		
		destinationRecordset.Open(sql, destinationConnection, DirectoryConstants.CursorType.adOpenDynamic, DirectoryConstants.LockType.adLockOptimistic)
		
		If Not CBool(destinationRecordset.state) Then GoTo CloseDestinationRecordset
		
		
		sourceConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & sourceDbPath)
		
		
		If Not CBool(sourceConnection.state) Then GoTo CloseSourceRecordSet
		
		
		
		sourceRecordset = CreateObject("ADODB.Recordset")
		' Only rows whose HostName and ClassName match this instance are read, forward-only and
		' read-only, since each row is visited once.
		sourceRecordset.Open("Select * from tblADEnum where [HostName] = " & DirectoryUtilities.Quotes(Me._hostName) & " And [ClassName] = " & DirectoryUtilities.Quotes(Me._className), sourceConnection, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockReadOnly)
		
		If Not CBool(sourceRecordset.state) Then GoTo CloseSourceRecordSet
		
		
		
		' Cancellation is checked before each row, and DoEvents runs only when input is pending,
		' so the enabled cancel button can set _isCancelled.
		Do While Not _isCancelled And Not sourceRecordset.EOF
			
			If DirectoryConstants.GetInputState() Then
				System.Windows.Forms.Application.DoEvents()
			End If
			adsPath = sourceRecordset("adspath").Value
			
			If DirectoryUtilities.ADsOpenObject(adsPath, userName, _password, adsObject, errorInfo) Then
			
				objProcessingDlg.SetReportItemDescription("Processing: " & sourceRecordset("Name").Value)
				
				Err.Clear()
				
				' Loads these three attributes into the object's property cache before they are
				' read with Get.
				adsObject.GetInfoEx(New Object() {"ou", "canonicalName", "ntSecurityDescriptor"}, 0)
				
				Err.Clear()
				securityDescriptor = adsObject.Get("ntSecurityDescriptor")
				
				If Err.Number = 0 Then
					
					Err.Clear()
					
					' The empty value stays if Get fails, because the failing assignment is
					' skipped, and the distinguishedName from the source row then replaces it.
					canonicalName = String.Empty
					canonicalName = adsObject.Get("canonicalName")
					If Err.Number Then canonicalName = sourceRecordset("distinguishedName").Value
					
					ownerName = securityDescriptor.Owner
					dacl = securityDescriptor.DiscretionaryAcl
					
					
					For Each ace In dacl
						ApplyAceToTrustees(ace, trustees)
					Next ace
					
					ouName = adsObject.OU
					
					Dim trusteePair As KeyValuePair(Of String, AccountAccessEntry)
					For Each trusteePair In trustees
						
						
						Call AddDelegatedTasks(trusteePair.Value)
						
						accessEntry = trusteePair.Value
						
						' Writes item 0 and then removes it until the list is empty, so three
						' tasks give three rows. A failed Update is logged and cancelled, but the
						' task is still removed so the loop ends.
						Do While accessEntry.DelegatedTasks.Count > 0
							Err.Clear()
							
							destinationRecordset.AddNew()
							destinationRecordset("Object Name") = ouName
							destinationRecordset("Fully qualified domain name of object") = canonicalName
							destinationRecordset("DomainName") = Me._domainName
							destinationRecordset("HostName") = Me._hostName
							destinationRecordset("Owner") = ownerName
							destinationRecordset("Name") = accessEntry.AccountName
							destinationRecordset("Delegated Task") = accessEntry.DelegatedTasks.Item(0)
							
							destinationRecordset.Update()
							
							If Err.Number Then
								DirectoryUtilities.WriteToLog(Err.Number, Err.Description, "OrganizationalUnit", GetReportTitle(_reportName))
								destinationRecordset.CancelUpdate()
							End If
							
							Err.Clear()
							
							accessEntry.DelegatedTasks.RemoveAt(0)
						Loop 
						
						Err.Clear()
						
						accessEntry = Nothing
						
					Next trusteePair
					
					' Without this, trustees gathered from this object would be written again
					' under the next OU's name.
					trustees.Clear()

				End If
				
			Else
				
				' The first two elements of errorInfo are passed on as the error details. A
				' critical code stops the whole export, and any other code moves on to the next
				' row.
				Call DirectoryUtilities.SetErrorInfo(_componentName, _hostName, _hostName, _reportName, "Bind to: " & adsPath, errorInfo(0), errorInfo(1), "OrganizationalUnit", GetReportTitle(_reportName))
				
				If DirectoryUtilities.IsCriticalErrorCode(errorInfo(0)) Then Exit Do
				If Not IsNothing(errorInfo) Then errorInfo = Nothing
			End If
			
			sourceRecordset.MoveNext()
			
		Loop 
		
' These labels are cleanup stages that fall through into one another, so an early GoTo only skips
' the closes for objects opened later.
CloseSourceRecordSet: 
		destinationRecordset.Close()
		If CBool(sourceRecordset.state) Then
			sourceRecordset.Close()
		End If
		
		
CloseDestinationRecordset: 
		destinationConnection.Close()
		
		If CBool(sourceConnection.state) Then
			sourceConnection.Close()
		End If
		
' Each object is closed only while its state is still open, so objects already closed above are
' not closed again.
ReleaseObjects: 
		If CBool(sourceConnection.state) Then
			sourceConnection.Close()
		End If
		
		If CBool(sourceRecordset.state) Then
			sourceRecordset.Close()
		End If
		
		If CBool(destinationConnection.state) Then
			destinationConnection.Close()
		End If
		
		If CBool(destinationRecordset.state) Then
			destinationRecordset.Close()
		End If
		
		If Not IsNothing(errorInfo) Then errorInfo = Nothing
		' Dropping the references releases the COM objects created in this method.
		adsObject = Nothing
		sourceConnection = Nothing
		sourceRecordset = Nothing
		destinationConnection = Nothing
		destinationRecordset = Nothing
		
	End Sub
End Class
End Namespace
