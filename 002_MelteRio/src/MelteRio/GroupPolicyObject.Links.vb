' Builds a report of where each Group Policy Object is linked, writing rows into a report table.
' GetGpoLinks first obtains the GPMC helper objects, the forest DNS name and a sites container,
' then opens the report database and the master database. It walks the master enumeration rows for
' this host and class, binds each GPO through GpoProvider, and searches for the domains and OUs
' that link it and for the sites that link it. It writes one row per link found, or a single row
' with empty link columns when both searches return empty collections. Errors are handled inline:
' Err is cleared before each risky step, and objGpmcConstants doubles as an error carrier (element
' 0 number, element 1 description) that is logged and then reset to Nothing.
Imports ActiveDirectory
Imports GPMGMTLib

Namespace MelteRio

Partial Public Class GroupPolicyObject

#Region "Variables"

	' Const portion of strings used in COM errors
	' for 'Group Policy Object' class
	Private Const RefClass As String = "Group Policy Object"

#End Region

#Region "Private Functions"

	''' <summary>
	''' The master database path selects which GPOs to process, the report file path receives the
	''' rows, and the user name, with the class's stored password, is used for the forest lookup and
	''' for canonical-name conversion. The method also reads class state such as the target host,
	''' table name, report id and cancel flag.
	''' </summary>
	Private Sub GetGpoLinks(ByRef p_masterMDBPath As String, ByRef p_reportFilePath As String, ByRef p_userName As String)

		' Holds the GPMC object whose SOM type constants (domain, OU, site) classify each link
		' further down.
		Dim objGpmc As Object = Nothing
		Dim objGpmGpo As Object = Nothing
		Dim objGpoLink As Object = Nothing
		Dim objGpoLink2 As Object = Nothing
		' Filled by the helper calls either with constants or, on failure, with an error number
		' and description. That is why it is logged and then set back to Nothing after every
		' failing helper, so the next check does not log a stale error.
		Dim objGpmcConstants As Object = Nothing
		Dim objSearchCriteria As GPMSearchCriteria = Nothing
		' Domain and OU scopes of management that link the current GPO, as returned by
		' EnumerateGroupPolicyObjects.
		Dim objSitesFound1 As Object = Nothing
		' Sites that link the current GPO, as returned by SearchSites on the forest-wide sites
		' container.
		Dim objSitesFound2 As Object = Nothing
		Dim objGpmSitesContainer As Object = Nothing
		Dim objGpmSite As Object = Nothing

		Dim objADOConnection As Object = Nothing
		Dim objADORecordset As Object = Nothing
		Dim objADOConnection2 As Object = Nothing
		Dim objADORecordset2 As Object = Nothing

		Dim lErrNumber As Integer
		Dim strErrDescr As String
		Dim strSQL As String

		Dim xGPOID As String
		Dim xObjectName As String
		Dim xFQDN As String
		Dim ForestDNSName As String = Nothing
		Dim xLinkFQDN As String
		Dim xLinkName As String
		Dim xLinkType As String
		Dim xBlockString As String
		Dim xEnforcedString As String = Nothing
		Dim xEnabledString As String = Nothing
		Dim bFlag As Boolean
		Dim x As Integer, y As Integer

		' One-element arrays hold a single search criterion for PrepareSearchCriteria: SOM links
		' contain the current GPO.
		Dim vSearchPropertyId(0) As Object
		Dim vSearchOperator(0) As Object
		Dim vSearchValue(0) As Object

		' Counts only 1 and 2, selecting which of the two link collections is being written.
		Dim i As Short
		Dim objGpoLinkedItem As Object = Nothing
		Dim strTemp As String

		'*** Turn on error trapping
		On Error Resume Next

		'*** Specify Processing Dialog
		objProcessingDlg.SetReportDescription("Collecting '" & GetReportName(_reportId) & "' report for '" & _domainName & "'")
		' Cancel sets the flag that the GPO loop tests before each GPO.
		objProcessingDlg.EnableCancelButton(True)
		objProcessingDlg.SetReportItemDescription("Initializing...")

		' If the GPMC objects cannot be created, the method returns before any database is opened.
		' Logging happens only when the helper supplied error details.
		If Not DirectoryUtilities.GetGpmcConstantsObject(RefClass, objGpmc, objGpmcConstants) Then
			If Not IsNothing(objGpmcConstants) Then
				DirectoryUtilities.WriteToLog(objGpmcConstants(0), objGpmcConstants(1), "GroupPolicyObject", "GetGPOLinks-ConstantsObject")
				objGpmcConstants = Nothing
			End If
			Exit Sub
		End If

		' Get forest name to enumerate all group policy links in the forest
		objProcessingDlg.SetReportItemDescription("Detecting forest...")
		If Not DirectoryUtilities.GetForestDnsName(_targetHost, p_userName, _password, ForestDNSName, objGpmcConstants) Then
			If Not IsNothing(objGpmcConstants) Then
				DirectoryUtilities.WriteToLog(objGpmcConstants(0), objGpmcConstants(1), "GroupPolicyObject", "GetGPOLinks-ForestDnsName")
				objGpmcConstants = Nothing
			End If
			Exit Sub
		End If

		objProcessingDlg.SetReportItemDescription("Initializing...")
		' The sites container is created once, from the forest DNS name, and reused for every
		' GPO's site search.
		If Not DirectoryUtilities.GetGpmcSitesContainerObject(ForestDNSName, _dnsDomainName, _targetHost, 0, RefClass, objGpmSitesContainer, objGpmcConstants) Then
			DirectoryUtilities.WriteToLog(objGpmcConstants(0), objGpmcConstants(1), "GroupPolicyObject", "GetGPOLinks-SitesContainerObject")
			objGpmcConstants = Nothing
			Exit Sub
		End If

		'*** Open connection to store data
		If DirectoryUtilities.OpenConnection(objADOConnection, p_reportFilePath) Then

			' The condition 1=2 matches no rows, so this opens an empty but updatable recordset
			' with the report table's columns, used only for AddNew.
			strSQL = "SELECT * FROM " & _tableName & " WHERE 1=2"

			'*** Open recordset object for inserting data
			If DirectoryUtilities.OpenRecordSet(objADORecordset, strSQL, objADOConnection, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockOptimistic, DirectoryConstants.CursorLocation.adUseServer) Then

				'*** Open connection with master DB table to get the location and SQL statement to get the data
				If DirectoryUtilities.OpenConnection(objADOConnection2, p_masterMDBPath) Then

					' Selects the rows for this host and class with Enumerator ID 2. Each row's
					' DistinguishedName is passed to GetGPO as the GPO identifier.
					strSQL = "SELECT * FROM [tblADEnum] WHERE [HostName] = " & DirectoryUtilities.Quotes(_targetHost) & " And [ClassName] = " & DirectoryUtilities.Quotes(_className) & " AND [Enumerator ID] = " & CStr(2)

					'*** Open recordset object to extract the data from
					If DirectoryUtilities.OpenRecordSet(objADORecordset2, strSQL, objADOConnection2, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockReadOnly, DirectoryConstants.CursorLocation.adUseServer) Then

						' Cancellation is checked once per GPO, so a GPO already in progress
						' finishes writing its rows.
						Do While Not _cancelled And Not objADORecordset2.EOF

							' A non-zero input state means user input is pending. DoEvents keeps
							' the dialog responsive and lets the Cancel click set the flag.
							If DirectoryConstants.GetInputState() <> 0 Then
								System.Windows.Forms.Application.DoEvents()
							End If

							xGPOID = objADORecordset2("DistinguishedName").Value

							'*** Enable inline error handling
							Err.Clear()

							'*** Bind to the GPO
							objGpmGpo = GpoProvider.GetGPO(xGPOID)

							' A bind error is reported for the GPO and no row is written for it. A
							' GPO that returns Nothing without an error is skipped silently.
							If Err.Number = 0 Then

								If Not objGpmGpo Is Nothing Then

									' The reset matters because under Resume Next a failed read
									' leaves the variable unchanged. Without it, the previous
									' GPO's name would be written.
									xObjectName = String.Empty
									xObjectName = objGpmGpo.DisplayName


									'*** Update dialog
									objProcessingDlg.SetReportItemDescription("Processing: " & xObjectName)

									xFQDN = String.Empty


									'___________________________________________________________________________________
									' Get master FQDN
									'___________________________________________________________________________________
									strTemp = String.Empty
									' The GPO's directory path is converted to a canonical name.
									' If that fails, the error is logged and xFQDN stays empty,
									' and the GPO is still processed.
									strTemp = objGpmGpo.Path
									DirectoryUtilities.GetCanonicalName(strTemp, _targetHost, p_userName, _password, xFQDN, objGpmcConstants)
									If Not IsNothing(objGpmcConstants) Then
										DirectoryUtilities.WriteToLog(objGpmcConstants(0), objGpmcConstants(1), "GroupPolicyObject", "GetGPOGeneralProperties-CanonicalName")
										objGpmcConstants = Nothing
									End If

									vSearchPropertyId(0) = DirectoryConstants.SearchProperty.GPMSearchPropSOMLinks
									vSearchOperator(0) = DirectoryConstants.SearchOperator.GPMSearchOperatorContains
									vSearchValue(0) = objGpmGpo

									' If the criteria cannot be built, only a log entry is made
									' and this GPO gets no rows.
									If DirectoryUtilities.PrepareSearchCriteria(_reportId, objSearchCriteria, objGpmcConstants, vSearchPropertyId, vSearchOperator, vSearchValue) Then

										' Searches domain and OU scopes of management with the
										' criteria. The same criteria object is then reused for
										' the site search.
										If EnumerateGroupPolicyObjects(_dnsDomainName, _targetHost, _className, GpoProvider, objSearchCriteria, objSitesFound1, objGpmcConstants, DirectoryConstants.GpoSearchObjectType.SearchObjectTypeSOMs) Then

											If DirectoryConstants.GetInputState() <> 0 Then
												System.Windows.Forms.Application.DoEvents()
											End If

											'*** Enable inline error handling
											Err.Clear()

											'*** Find Sites by linked GPO
											objSitesFound2 = Nothing
											' A failed site search is recorded against this GPO,
											' but processing continues with objSitesFound2 left as
											' Nothing.
											objSitesFound2 = objGpmSitesContainer.SearchSites(objSearchCriteria)

											If Err.Number <> 0 Then
												lErrNumber = Err.Number
												strErrDescr = DirectoryUtilities.GetErrorMessage(lErrNumber, RefClass)
												DirectoryUtilities.WriteToLog(lErrNumber, strErrDescr, "GroupPolicyObject", "GetGPOLinks-SearchSites")
												DirectoryUtilities.SetErrorInfo(ErrorContext, _hostName, _targetHost, _reportId, "Site links for GPO: " & xObjectName, lErrNumber, strErrDescr, "GroupPolicyObject", GetReportName(_reportId))
											End If


											' -1 marks a collection that is missing or whose Count
											' failed, so it never counts as empty. Example: x = 0
											' with y = -1 (the site search failed) takes the Else
											' branch, the first collection has no items and the
											' second is Nothing, so no row at all is written for
											' this GPO.
											x = -1
											y = -1

											Err.Clear()

											If Not objSitesFound1 Is Nothing Then
												x = objSitesFound1.Count
											End If

											Err.Clear()

											If Not objSitesFound2 Is Nothing Then
												y = objSitesFound2.Count
											End If

											If x = 0 And y = 0 Then

												Err.Clear()
												' Placeholder row recording an unlinked GPO, with
												' every link column empty.
												objADORecordset.AddNew()

												objADORecordset("DomainName") = _domainName
												objADORecordset("HostName") = _hostName
												objADORecordset("TargetHostName") = _targetHost
												objADORecordset("Domain Name") = _domainName
												objADORecordset("Object Name") = xObjectName
												objADORecordset("Unique ID") = xGPOID
												objADORecordset("Fully qualified domain name of object") = xFQDN
												objADORecordset("Linked Object") = String.Empty
												objADORecordset("Linked Object FQDN") = String.Empty
												objADORecordset("Linked Object Type") = String.Empty
												objADORecordset("Block Policy Inheritance") = String.Empty
												objADORecordset("Enforced") = String.Empty
												objADORecordset("Link Enabled") = String.Empty

												objADORecordset.Update()

												' The error may come from any field assignment or
												' from Update. CancelUpdate discards the pending row
												' so the next AddNew starts clean.
												If Err.Number <> 0 Then
													DirectoryUtilities.WriteToLog(Err.Number, Err.Description, "GroupPolicyObject", GetReportName(_reportId))
													objADORecordset.CancelUpdate()
												End If

											Else

												' Pass 1 writes the domain and OU links, pass 2
												' writes the site links.
												For i = 1 To 2
													'i = number of possible ReportType options
													'   (1) Domain/OU Links
													'   (2) Site Links

													'*** Revision to set the appropriate collection of links to account
													'*** for when a GPO is linked to 1 or more locations AND
													'*** for when a GPO is deleted from 1 or more locations.
													'** Set the collection of links to enumerate - object level or GPO level 
													If i = 1 Then
														objGpoLinkedItem = objSitesFound1
													Else
														objGpoLinkedItem = objSitesFound2
													End If

													If Not objGpoLinkedItem Is Nothing Then

														' Each item is a scope of management (domain, OU or
														' site) that links the GPO, and each one yields one
														' report row.
														For Each objGpoLink In objGpoLinkedItem

															'*** Enable inline error handling
															Err.Clear()

															xLinkName = String.Empty
															'*** Extract name of the link
															xLinkName = objGpoLink.name

															'*** Enable inline error handling
															Err.Clear()

															xLinkFQDN = String.Empty
															strTemp = String.Empty
															strTemp = objGpoLink.Path
															DirectoryUtilities.GetCanonicalName(strTemp, _targetHost, p_userName, _password, xLinkFQDN, objGpmcConstants)
															If Not IsNothing(objGpmcConstants) Then
																DirectoryUtilities.WriteToLog(objGpmcConstants(0), objGpmcConstants(1), "GroupPolicyObject", "GetGPOLinks-CanonicalName")
																objGpmcConstants = Nothing
															End If

															' Drops a trailing slash from the canonical name,
															' turning "a/b/" into "a/b".
															If Right(xLinkFQDN, 1) = "/" Then
																xLinkFQDN = Mid(xLinkFQDN, 1, Len(xLinkFQDN) - 1)
															End If

															'*** Enable inline error handling
															Err.Clear()

															' Left empty when the property cannot be read,
															' otherwise set to Yes or No. Enforced and Link
															' Enabled follow the same pattern.
															xBlockString = String.Empty
															bFlag = False
															bFlag = objGpoLink.GPOInheritanceBlocked

															If Err.Number = 0 Then
																If bFlag Then
																	xBlockString = "Yes"
																Else
																	xBlockString = "No"
																End If
															End If


															'*** Enable inline error handling
															Err.Clear()

															xLinkType = String.Empty

															' A type matching none of the three SOM constants
															' leaves the column empty.
															Select Case objGpoLink.Type
																Case objGpmc.SOMDomain
																	xLinkType = "Domain"

																Case objGpmc.SOMOU
																	xLinkType = "Organizational Unit"

																Case objGpmc.SOMSite
																	xLinkType = "Site"

															End Select

															xEnforcedString = String.Empty
															xEnabledString = String.Empty
															' Enforced and Enabled belong to the specific link,
															' not to the scope of management. FindGpoLinkByGpoId
															' therefore picks, among this scope's links, the one
															' for the current GPO. On failure both columns stay
															' empty and the error is reported for the GPO.
															If FindGpoLinkByGpoId(objGpoLink, xGPOID, objGpoLink2, objGpmcConstants) Then

																'*** Enable inline error handling
																Err.Clear()

																xEnforcedString = String.Empty
																bFlag = False
																bFlag = objGpoLink2.Enforced

																If Err.Number = 0 Then
																	If bFlag Then
																		xEnforcedString = "Yes"
																	Else
																		xEnforcedString = "No"
																	End If
																End If

																'*** Enable inline error handling
																Err.Clear()

																xEnabledString = String.Empty
																bFlag = False
																bFlag = objGpoLink2.Enabled

																If Err.Number = 0 Then
																	If bFlag Then
																		xEnabledString = "Yes"
																	Else
																		xEnabledString = "No"
																	End If
																End If

															Else
																If Not IsNothing(objGpmcConstants) Then
																	'*** WriteToLog
																	DirectoryUtilities.WriteToLog(objGpmcConstants(0), objGpmcConstants(1), "GroupPolicyObject", "GetGPOLinks-GpoLinkByGpoID")
																	DirectoryUtilities.SetErrorInfo(ErrorContext, _hostName, _targetHost, _reportId, "Link for GPO: " & xGPOID, objGpmcConstants(0), objGpmcConstants(1), "GroupPolicyObject", GetReportName(_reportId))
																	objGpmcConstants = Nothing
																End If
															End If

															'*** Enable inline error handling
															Err.Clear()
															' Written even when some link properties could not
															' be read; those columns hold empty strings.
															objADORecordset.AddNew()

															objADORecordset("DomainName") = _domainName
															objADORecordset("HostName") = _hostName
															objADORecordset("TargetHostName") = _targetHost
															objADORecordset("Domain Name") = _domainName
															objADORecordset("Object Name") = xObjectName
															objADORecordset("Unique ID") = xGPOID
															objADORecordset("Fully qualified domain name of object") = xFQDN
															objADORecordset("Linked Object") = xLinkName
															objADORecordset("Linked Object FQDN") = xLinkFQDN
															objADORecordset("Linked Object Type") = xLinkType
															objADORecordset("Block Policy Inheritance") = xBlockString
															objADORecordset("Enforced") = xEnforcedString
															objADORecordset("Link Enabled") = xEnabledString

															objADORecordset.Update()

															If Err.Number <> 0 Then
																DirectoryUtilities.WriteToLog(Err.Number, Err.Description, "GroupPolicyObject", GetReportName(_reportId))
																objADORecordset.CancelUpdate()
															End If
														Next objGpoLink
													End If

												Next i

											End If
										Else
											If Not IsNothing(objGpmcConstants) Then
												'*** WriteToLog
												DirectoryUtilities.WriteToLog(objGpmcConstants(0), objGpmcConstants(1), "GroupPolicyObject", "GetGPOLinks-EnumGPLinks")
												DirectoryUtilities.SetErrorInfo(ErrorContext, _hostName, _targetHost, _reportId, "GPO links", objGpmcConstants(0), objGpmcConstants(1), "GroupPolicyObject", GetReportName(_reportId))
												objGpmcConstants = Nothing
											End If
										End If
									Else
										If Not IsNothing(objGpmcConstants) Then
											'*** WriteToLog
											DirectoryUtilities.WriteToLog(objGpmcConstants(0), objGpmcConstants(1), "GroupPolicyObject", "GetGPOLinks-SearchCriteria")
											objGpmcConstants = Nothing
										End If

									End If

								End If

							Else
								'*** WriteToLog Error
								lErrNumber = Err.Number
								strErrDescr = DirectoryUtilities.GetErrorMessage(lErrNumber, RefClass)

								'*** set event id and description for simple report
								DirectoryUtilities.SetErrorInfo(ErrorContext, _hostName, _targetHost, _reportId, "Bind to GPO: " & xGPOID, lErrNumber, strErrDescr, "GroupPolicyObject", GetReportName(_reportId))

							End If

							objGpmGpo = Nothing

							objADORecordset2.MoveNext()

						Loop

					End If

				End If

			End If

		End If

' Normal completion arrives here. The early exits above happen before any connection is opened, so
' nothing they skip needs closing.
ExitHere:

		' --> CLOSE OBJECTS
		DirectoryUtilities.CloseRecordset(objADORecordset, CBool(True))
		DirectoryUtilities.CloseRecordset(objADORecordset2, CBool(True))
		DirectoryUtilities.CloseConnection(objADOConnection)
		DirectoryUtilities.CloseConnection(objADOConnection2)
		objGpoLinkedItem = Nothing
		objGpmGpo = Nothing
		objSearchCriteria = Nothing
		objSitesFound1 = Nothing
		objSitesFound2 = Nothing
		objGpmc = Nothing
		objGpmSitesContainer = Nothing
		objGpmc = Nothing
		objGpmSitesContainer = Nothing
		objGpmSite = Nothing

		If Not IsNothing(objGpmcConstants) Then
			objGpmcConstants = Nothing
		End If

		vSearchPropertyId = Nothing
		vSearchOperator = Nothing
		vSearchValue = Nothing

		Exit Sub

		'*** Handle Errors
ErrorHandler:
		' Logs the current error under the method name and resumes at ExitHere, so the recordsets,
		' connections and COM objects are still released.
		DirectoryUtilities.WriteToLog(Err.Number, Err.Description, "GroupPolicyObject", "GetGPOLinks")
		Resume ExitHere

	End Sub

#End Region

End Class

End Namespace
