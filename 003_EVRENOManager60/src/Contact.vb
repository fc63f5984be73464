' Describes nine contact reports, builds their SQL, and runs collection into a local report
' database, with the report ID strings as the shared key. Callers set the connection properties
' (host, domain, credentials, AppPath) before calling Collect. Collect records the schedule mode,
' database name and report type. It then makes sure the database exists through CheckDB and reads
' the stored report status to decide whether to collect. On a refresh it first deletes the old
' rows, then copies its settings into a new MelteRio.Contact, which fills the tables. Query joins
' Fields, IFrom and iOrderBy into one SELECT that later reads those tables filtered by the same
' host and domain.
Option Strict Off
Option Explicit On
Imports EvrenoReporting
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

''' <summary>
''' Report-side wrapper for contact reports. It holds the connection settings, builds queries
''' against the local contact database and hands the actual collection to MelteRio.Contact.
''' The report IDs ContactReport1 to ContactReport9 key every Select below, so a new report needs a
''' case in each of them.
''' </summary>
<System.Runtime.InteropServices.ProgId("Contact_NET.Contact")> Public Class Contact
	
	
	'constants for individual reports
	Private Const conRptContactGeneral As String = "ContactReport1"
	Private Const conRptContactAddress As String = "ContactReport2"
	Private Const conRptContactTelephones As String = "ContactReport3"
	Private Const conRptContactOrganization As String = "ContactReport4"
	Private Const conRptContactMemberOf As String = "ContactReport5"
    Private Const conRptContactObject As String = "ContactReport6"
    Private Const conRptContactSecurity As String = "ContactReport7"
    Private Const conRptContactAuditing As String = "ContactReport8"
    Private Const conRptContactDeletedObjects As String = "ContactReport9"

    Private Const g_ccstrReportName As String = "Contact"
	Private Const g_ccstrDBName As String = "EVRENOContact.ark"
	
	'variables to store parameters after initialization
	Private mstrAppPath As String
	Private mstrConnectAsUser As String
	Private mstrDomainName As String
	Private mstrConnectAsPassword As String
	Private mstrHostName As String
	''' <summary>
	''' Starts empty from New. Collect stores the first non-empty database name it is given and
	''' keeps it, because SetCompanyShortName is only called while this is blank. GetDbName fills it
	''' through GetReportDatabaseName when it is still blank.
	''' </summary>
	Private mstrDBName As String
	''' <summary>
	''' Starts as ReportTypeUnknown. Collect overwrites it only from that state, so the first report
	''' type passed in stays for the life of the object. GetDbName reads it.
	''' </summary>
	Private miReportType As Support.Common.ReportTypeEnum
	''' <summary>
	''' Once a Collect call sets this to True it never goes back to False, because Collect only
	''' assigns it while it is False.
	''' </summary>
	Private mblnIsScheduleMode As Boolean
	''' <summary>
	''' Class name used as the ClassName key when tblADEnum rows are deleted. It is also the filter
	''' class name, the class passed to CollectData and GetReportDatabaseName, and the source name
	''' in the RefreshData log.
	''' </summary>
	Private Const g_mstrClassName As String = "Contact"
	''' <summary>
	''' Forwarded to MelteRio.Contact only. Every query and delete in this class filters on
	''' mstrHostName, not on this value.
	''' </summary>
	Private m_strTargetHost As String
    Private mstrAppInstallFolderPath As String
	
    ''' <summary>
    ''' Stored and forwarded unchanged to MelteRio.Contact in Collect. Nothing else in this class
    ''' reads it.
    ''' </summary>
    Public Property AppInstallFolderPath() As String
        Get
            AppInstallFolderPath = mstrAppInstallFolderPath
        End Get
        Set(ByVal Value As String)
            mstrAppInstallFolderPath = Value
        End Set
    End Property

    Public Property TargetHostName() As String
		Get
			TargetHostName = m_strTargetHost
		End Get
		Set(ByVal Value As String)
			m_strTargetHost = Value
		End Set
	End Property


	''' <summary>
	''' Base folder for every database path built by GetMDBFileName. An empty value gives rooted
	''' names such as \EVRENOEnum.ark.
	''' </summary>
	Public Property AppPath() As String
		'returns the AppPath
		Get
			AppPath = mstrAppPath
		End Get
		'sets the AppPath
		Set(ByVal Value As String)
			' The setter also writes the shared EvrenoConstants.gstrAppPath, so setting it here
			' changes the path seen by any other code that reads that global.
			mstrAppPath = Value
			'Assign AppPath to EvrenoConstants.gstrAppPath.
            EvrenoConstants.gstrAppPath = Value
		End Set
	End Property

	
	''' <summary>
	''' Write-only. The value becomes the [HostName] filter in every query, every Zap constraint and
	''' every status lookup.
	''' </summary>
	Public WriteOnly Property HostName() As String
		
		Set(ByVal Value As String)
			'sets the host name
			mstrHostName = Value
		End Set
	End Property


	''' <summary>
	''' Kept only so that Collect can hand it to MelteRio.Contact together with ConnectAsUser.
	''' </summary>
	Public WriteOnly Property ConnectAsPassword() As String
		
		Set(ByVal Value As String)
			'sets the password of the user whose credentials are used to connect to host
			mstrConnectAsPassword = Value
		End Set
	End Property


	''' <summary>
	''' Adds the [DomainName] filter to queries unless the report type is MultiDomainReport.
	''' Collect's deletes and status lookups always filter on it.
	''' </summary>
	Public WriteOnly Property DomainName() As String
		
		Set(ByVal Value As String)
			'sets the domain name
			mstrDomainName = Value
		End Set
	End Property


	Public WriteOnly Property ConnectAsUser() As String
		
		Set(ByVal Value As String)
			'sets the user name whose credentials are used to connect to host
			mstrConnectAsUser = Value
		End Set
	End Property

    Private m_QuickReportID As String
    Private mblnIsFromQuickReport As Boolean

    ''' <summary>
    ''' When True, Query takes the quick-report branch. Collect also copies this flag and
    ''' QuickReportID into MelteRio.Contact.
    ''' </summary>
    Public Property IsFromQuickReport() As Boolean
        Get
            IsFromQuickReport = mblnIsFromQuickReport
        End Get
        Set(ByVal Value As Boolean)
            mblnIsFromQuickReport = Value
        End Set
    End Property


    Public Property QuickReportID() As String
        Get
            QuickReportID = m_QuickReportID
        End Get
        Set(ByVal Value As String)
            m_QuickReportID = Value
        End Set
    End Property

    ''' <summary>
    ''' Maps a tab caption or sheet name back to its report ID. Text up to and including the first
    ''' hyphen is dropped, so "Contacts-Member Of" becomes "Member Of" and then ContactReport5. A
    ''' caption that matches no case returns an empty string.
    ''' </summary>
    Private ReadOnly Property ReportIdByTabName(ByVal strTabName As String) As String
		Get
			
			
			Dim strTrimmedTabName As String
			
			ReportIdByTabName = String.Empty
			strTrimmedTabName = Trim(strTabName)
			
			' InStr returns 0 when there is no hyphen, which counts as False here. A plain caption
			' such as "Security" is therefore matched as it stands.
			If InStr(strTrimmedTabName, "-") Then
				strTrimmedTabName = Mid(strTrimmedTabName, (InStr(strTrimmedTabName, "-") + 1))
			End If
			Select Case strTrimmedTabName
					
				Case "General"
					
					ReportIdByTabName = conRptContactGeneral
					
				Case "Address"
					ReportIdByTabName = conRptContactAddress
					
				Case "Telephones"
					ReportIdByTabName = conRptContactTelephones
					
				Case "Organization"
					ReportIdByTabName = conRptContactOrganization
					
				Case "Member Of"
					ReportIdByTabName = conRptContactMemberOf
					
				Case "Object"
					ReportIdByTabName = conRptContactObject
					
				Case "Security"
					ReportIdByTabName = conRptContactSecurity
					
				Case "Auditing"
					ReportIdByTabName = conRptContactAuditing
					
				Case "Deleted Objects"
					ReportIdByTabName = conRptContactDeletedObjects
			End Select
			
		End Get
	End Property


	
	
	
	'returns tabnames for tabbed report
	Public ReadOnly Property GetTabNames(Optional ByVal ListOption As Short = TabOption.AllTabs) As String()
		Get
		
			Dim iIndex As Short
			Dim strTabNames() As String
			Dim strTabIndices As String
			
			' AllTabs and CollectOnlyTabs list nine captions. FailedTabs lists the same order
			' minus the last one, "Deleted Objects", so it has eight.
			Select Case ListOption
				Case TabOption.AllTabs, TabOption.CollectOnlyTabs
					ReDim strTabNames(8)
					strTabNames(0) = "General"
					strTabNames(1) = "Address"
					strTabNames(2) = "Telephones"
					strTabNames(3) = "Organization"
					strTabNames(4) = "Member Of"
					strTabNames(5) = "Object"
					strTabNames(6) = "Security"
					strTabNames(7) = "Auditing"
					strTabNames(8) = "Deleted Objects"
					
				Case TabOption.FailedTabs
					ReDim strTabNames(7)
					strTabNames(0) = "General"
					strTabNames(1) = "Address"
					strTabNames(2) = "Telephones"
					strTabNames(3) = "Organization"
					strTabNames(4) = "Member Of"
					strTabNames(5) = "Object"
					strTabNames(6) = "Security"
					strTabNames(7) = "Auditing"
					
			End Select
			strTabIndices = vbNullString
			' Each entry is rewritten as "caption;reportID", for example "Address;ContactReport2".
			' The caption part is what ReportIdByTabName receives back later.
			For iIndex = 0 To UBound(strTabNames)
				strTabIndices = ReportIdByTabName(Trim(strTabNames(iIndex)))
				strTabNames(iIndex) = strTabNames(iIndex) & ";" & strTabIndices
			Next 
			' CopyArray hands the caller a separate array, so changing the result does not touch
			' this local.
			GetTabNames = VB6.CopyArray(strTabNames)
			
		End Get
	End Property
	
	
	'provides name of class for creating the report
	'class is provided for presenting one or more filters
	Public ReadOnly Property GetPermissionsReportFilterClassName(ByVal strReportID As String) As String
		Get
			
			
			'provides the permissions report filter class name
			Dim strClassName As String
			
			strClassName = g_mstrClassName
			
			
			GetPermissionsReportFilterClassName = strClassName
			
		End Get
	End Property
	
	
	''' <summary>
	''' Column captions for each report, in output order. They must match the column names CheckDB
	''' creates, because Fields puts them into SQL as bracketed identifiers. Security and Auditing
	''' share one list. An unknown ID returns an empty string instead of an array, which Fields
	''' detects with IsArray.
	''' </summary>
	Public ReadOnly Property GetAllFields(ByVal strReportID As String, Optional ByVal iReportType As Short = ReportType.UnknownReport) As Object
		Get
			
			Select Case strReportID
				
				Case conRptContactGeneral
					GetAllFields = New Object() {"Object Name", "Fully qualified domain name of object", "First Name", "Initials", "Last Name", "Display Name", "Description", "Office", "Telephone Number", "Phone Numbers (Others)", "E-mail", "Web Page", "Web Page Address (Others)"}
					
				Case conRptContactAddress
					GetAllFields = New Object() {"Object Name", "Fully qualified domain name of object", "Display Name", "Street", "PO Box", "City", "State/Province", "Zip/Postal Code", "Country/Region"}
					
				Case conRptContactTelephones
					GetAllFields = New Object() {"Object Name", "Fully qualified domain name of object", "Display Name", "Home", "Home Phone (Others)", "Pager", "Pager Number (Others)", "Mobile", "Mobile Number (Others)", "Fax", "Fax Number (Others)", "IP Phone", "IP Phone Number (Others)", "Notes"}
					
				Case conRptContactOrganization
					GetAllFields = New Object() {"Object Name", "Fully qualified domain name of object", "Display Name", "Title", "Department", "Company", "Manager", "Direct Reports"}
					
				Case conRptContactMemberOf
					GetAllFields = New Object() {"Object Name", "Fully qualified domain name of object", "Member Of"}
					
				Case conRptContactObject
					GetAllFields = New Object() {"Object Name", "Fully qualified domain name of object", "Object class", "Created", "Modified", "Original USN", "Current USN"}
					
				Case conRptContactSecurity
					GetAllFields = New Object() {"Object Name", "Fully qualified domain name of object", "Owner", "Name", "Type", "Permissions", "Inherited", "Apply To"}
					
				Case conRptContactAuditing
					GetAllFields = New Object() {"Object Name", "Fully qualified domain name of object", "Owner", "Name", "Type", "Permissions", "Inherited", "Apply To"}
					
				Case conRptContactDeletedObjects
					GetAllFields = New Object() {"Object Name", "Object GUID", "Created", "Deleted", "Last known parent"}
					
				Case Else
					GetAllFields = ""
					
			End Select
		End Get
	End Property
	
	
	''' <summary>
	''' Builds the SELECT column list by wrapping each caption in brackets and putting commas
	''' between them. For example, ContactReport5 gives "[Object Name],[Fully qualified domain name
	''' of object],[Member Of]". An unknown ID gives an empty string.
	''' </summary>
	Public ReadOnly Property Fields(ByVal strReportID As String, Optional ByVal strQuickReportID As String = "") As String
		Get
			
			Dim iIndex As Short
			Dim strFields As String
			Dim iUBound As Short
			Dim vntall As Object
			
			strFields = ""
			vntall = GetAllFields(strReportID)
			If IsArray(vntall) Then
				iUBound = UBound(vntall)
				For iIndex = 0 To iUBound
					strFields = strFields & "[" & vntall(iIndex) & "]"
					' The comma is skipped after the last element so the list does not end with a
					' separator.
					If iIndex < UBound(vntall) Then
						strFields = strFields & ","
					End If
				Next 
			End If
			Fields = strFields
			
		End Get
	End Property
	
	
	''' <summary>
	''' Returns the FROM clause with a host filter for the report's table. The domain filter is
	''' added only when a table matched. Unknown IDs give an empty string, which Query uses to
	''' return no SQL.
	''' </summary>
	Private ReadOnly Property IFrom(ByVal strReportID As String, Optional ByVal iReportType As Short = ReportType.UnknownReport) As String
		Get
			
			
			Dim strFrom As String
			
			strFrom = ""
			Select Case strReportID
				
		
				Case conRptContactGeneral
					strFrom = " From tblContactGeneral where [HostName] = " & ReportDatabaseUtilities.Quotes(mstrHostName)


				Case conRptContactAddress
					strFrom = " From tblContactAddress where [HostName] = " & ReportDatabaseUtilities.Quotes(mstrHostName)


				Case conRptContactTelephones
					strFrom = " From tblContactTelephones where [HostName] = " & ReportDatabaseUtilities.Quotes(mstrHostName)


				Case conRptContactOrganization
					strFrom = " From tblContactOrganization where [HostName] = " & ReportDatabaseUtilities.Quotes(mstrHostName)

				Case conRptContactMemberOf
					strFrom = " From tblContactMemberOf where [HostName] = " & ReportDatabaseUtilities.Quotes(mstrHostName)


				Case conRptContactObject
					strFrom = " From tblContactObject where [HostName] = " & ReportDatabaseUtilities.Quotes(mstrHostName)
		

				Case conRptContactSecurity
					strFrom = " From tblContactSecurity where [HostName] = " & ReportDatabaseUtilities.Quotes(mstrHostName)
		

				Case conRptContactAuditing
					strFrom = " From tblContactAuditing where [HostName] = " & ReportDatabaseUtilities.Quotes(mstrHostName)


				Case conRptContactDeletedObjects
					strFrom = " From [tblContactDeletedObjects] where [HostName] = " & ReportDatabaseUtilities.Quotes(mstrHostName)


			End Select


			If Not ReportDatabaseUtilities.ISEmpty(strFrom) Then
				' Multi-domain reports keep rows from every domain of the host. All other report
				' types, including the default UnknownReport, are limited to mstrDomainName.
				If iReportType <> ReportType.MultiDomainReport Then
					strFrom = strFrom & " AND [DomainName] = " & ReportDatabaseUtilities.Quotes(mstrDomainName)
				End If
			End If
			
			ifrom = strFrom
		End Get
	End Property
	
	
	''' <summary>
	''' Only the Security and Auditing reports get a sort, by object name and then by the Name
	''' column. Every other report returns an empty string and is left unsorted.
	''' </summary>
	Private ReadOnly Property iOrderBy(ByVal strReportID As String) As String
		Get
            Dim strOrderBy As String
            strOrderBy = String.Empty

            Select Case strReportID
                Case conRptContactSecurity, conRptContactAuditing
                    strOrderBy = " ORDER BY [OBJECT NAME], [NAME]"
            End Select

            iOrderBy = strOrderBy

        End Get
	End Property
	

	''' <summary>
	''' Joins Fields, IFrom and iOrderBy. For ContactReport8 with MultiDomainReport this gives
	''' "Select [Object Name],...,[Apply To] From tblContactAuditing where [HostName] = &lt;quoted
	''' host&gt; ORDER BY [OBJECT NAME], [NAME]".
	''' </summary>
	Public ReadOnly Property Query(ByVal strReportID As String, Optional ByVal iReportType As Short = ReportType.UnknownReport) As String
		Get


            Dim strFields As String
            Dim strFrom As String
            Dim strSQL As String
            Dim strOrderBy As String

            strSQL = String.Empty
            If IsFromQuickReport Then
                strFields = Fields(strReportID, QuickReportID)
            Else
                strFields = Fields(strReportID)
            End If
            strFrom = IFrom(strReportID, iReportType)
            strOrderBy = iOrderBy(strReportID)
            ' If either part is empty, as with an unknown report ID, Query returns an empty string
            ' instead of partial SQL.
            If Not ReportDatabaseUtilities.ISEmpty(strFields) And Not ReportDatabaseUtilities.ISEmpty(strFrom) Then
                strSQL = "Select " & strFields & strFrom & strOrderBy
            End If
            Query = strSQL

        End Get
	End Property
	
	
	''' <summary>
	''' Unlike Query, this adds no ORDER BY and does not check for empty parts. An unknown report ID
	''' therefore yields just "Select ".
	''' </summary>
	Public ReadOnly Property DefaultQuery(ByVal strReportID As String, Optional ByVal iReportType As Short = ReportType.UnknownReport) As String
		Get
			Dim strSQL As String
			strSQL = String.Empty
			
			strSQL = "Select " & Fields(strReportID) & IFrom(strReportID, iReportType)
			DefaultQuery = strSQL
			
		End Get
	End Property
	

	''' <summary>
	''' Returns a one-element array naming the report's table. Collect and RefreshData delete rows
	''' from each entry. "ContactStatsReport" also maps here, although it has no field list or FROM
	''' clause in this class.
	''' </summary>
	Public ReadOnly Property GetTableName(ByVal strReportID As String) As String()
		Get
			
			Dim strTableNames(0) As String
			
			Select Case strReportID
				
				Case conRptContactGeneral
					strTableNames(0) = "tblContactGeneral"
					
				Case conRptContactAddress
					strTableNames(0) = "tblContactAddress"
					
				Case conRptContactTelephones
					strTableNames(0) = "tblContactTelephones"
					
				Case conRptContactOrganization
					strTableNames(0) = "tblContactOrganization"
					
				Case conRptContactMemberOf
					strTableNames(0) = "tblContactMemberOf"
					
				Case conRptContactObject
					strTableNames(0) = "tblContactObject"
					
				Case conRptContactSecurity
					strTableNames(0) = "tblContactSecurity"
					
				Case conRptContactAuditing
					strTableNames(0) = "tblContactAuditing"
					
				Case conRptContactDeletedObjects
					strTableNames(0) = "tblContactDeletedObjects"
					
				Case "ContactStatsReport"
					strTableNames(0) = "tblContactStats"
					
			End Select
			
			GetTableName = VB6.CopyArray(strTableNames)
			
		End Get
	End Property
	

    ''' <summary>
    ''' Shared report type. Collect sets it and GetDbName reads it.
    ''' </summary>
    Private Property gReportType() As Support.Common.ReportTypeEnum
        Get
            gReportType = miReportType
        End Get
        Set(ByVal value As Support.Common.ReportTypeEnum)
            miReportType = value
        End Set
    End Property


    Private Property gBIsScheduleMode() As Boolean
		Get


			gBIsScheduleMode = mblnIsScheduleMode
		End Get
		Set(ByVal Value As Boolean)


			mblnIsScheduleMode = Value
		End Set
	End Property
	

	''' <summary>
	''' Unlisted report IDs still get the "Contacts-" prefix. Because ReportIdByTabName strips everything up to
	''' the first hyphen, the listed sheet names map back to their report IDs.
	''' </summary>
	Private Function IGetExcelSheetName(ByRef strReportID As String) As String
		Dim strSheetName As String


		Select Case strReportID
			
			Case conRptContactGeneral
				strSheetName = "Contacts-General"
				
			Case conRptContactAddress
				strSheetName = "Contacts-Address"
				
			Case conRptContactTelephones
				strSheetName = "Contacts-Telephones"
				
			Case conRptContactOrganization
				strSheetName = "Contacts-Organization"
				
			Case conRptContactMemberOf
				strSheetName = "Contacts-Member Of"
				
			Case conRptContactObject
				strSheetName = "Contacts-Object"
				
			Case conRptContactSecurity
				strSheetName = "Contacts-Security"
				
			Case conRptContactAuditing
				strSheetName = "Contacts-Auditing"
				
			Case conRptContactDeletedObjects
				strSheetName = "Contacts-Deleted Objects"
				
			' "Contacts-Stats" reduces to "Stats" in ReportIdByTabName, which has no case for it
			' and returns an empty string.
			Case "ContactStatsReport"
				strSheetName = "Contacts-Stats"
				
			Case Else
				strSheetName = "Contacts-" & strReportID
		End Select
		IGetExcelSheetName = strSheetName
	End Function
	
	
	'collects the required data in the database
	'if collection is successful, returns true else false
	Public Function Collect(ByRef strCollectionStatus As String, ByVal strReportID As String, ByVal iReportType As Short, ByVal strDatabaseName As String, ByVal lngWndHandle As Integer, ByVal blnRefreshData As Boolean, ByVal IsScheduleMode As Boolean) As Boolean
		
		On Error GoTo ErrorHandler
		
		Dim blnCollectionSuccessful As Boolean
		Dim blnChangeCollectionStatus As Boolean
		Dim blnTempCollectData As Boolean
        Dim lngAnswer As DialogResult
		Dim objContact As MelteRio.Contact
		Dim objError As Object
        Dim arrTablesToZap As String()
        Dim iTableCount As Short

        ' A False argument never clears a schedule mode that an earlier call already set.
        If gBIsScheduleMode = False Then
            gBIsScheduleMode = IsScheduleMode
        End If

        ' Only the first database name seen is kept. Later calls still build paths from their own
        ' strDatabaseName argument.
        If ReportDatabaseUtilities.ISEmpty(mstrDBName) Then
            SetCompanyShortName(strDatabaseName)
        End If

        ' iReportType is stored only when no type is known yet. The current call's iReportType is
        ' still the value passed to CollectData.
        If gReportType = Support.Common.ReportTypeEnum.ReportTypeUnknown Then
            gReportType = iReportType
        End If

        'check whether given database is valid
        If CheckDB(GetMDBFileName(strDatabaseName)) = False Then
            ' CheckDB returns False only when a missing database could not be created or opened.
            ' In that case Collect returns its default of False without collecting.
            Exit Function
        End If

        blnChangeCollectionStatus = False
        blnTempCollectData = False
        blnCollectionSuccessful = False

        ' The stored status for this report, domain and host decides what happens next. The ByRef
        ' argument also passes it back to the caller.
        strCollectionStatus = ReportDatabaseUtilities.GetReportStatus(strReportID, GetMDBFileName(strDatabaseName), mstrDomainName, mstrHostName)
        'If the data is to be refreshed, then do not refresh the collection status
        'If user has clicked 'Refresh' button, then ask him if data has to be refreshed
        If Not (blnRefreshData) Then
            ' A canceled earlier run prompts only when a window handle is given. A zero handle,
            ' meaning no UI, returns False and leaves the data untouched.
            If strCollectionStatus = "Canceled" Then
                'If called from Administration wizard do not show this dialogue box
                If lngWndHandle <> 0 Then
                    'The previous data collection was canceled
                    lngAnswer = System.Windows.Forms.MessageBox.Show("The previous data collection was canceled." & vbNewLine & "Do you want to refresh data?", "EVRENO", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                    If lngAnswer = DialogResult.No Then
                        Exit Function
                    Else
                        ' Answering Yes makes this run behave like a refresh, so the delete block
                        ' below runs.
                        blnTempCollectData = True
                    End If
                Else
                    Exit Function
                End If
            End If

        End If

        ' The returned array is reused for the row deletes and, through element 0, passed to
        ' CollectData as the target table.
        arrTablesToZap = Me.GetTableName(strReportID)

        ' A refresh removes this domain and host's rows from the report tables, along with its
        ' status row, so collection starts from empty. The deleted-objects report leaves this
        ' class's tblADEnum rows in EVRENOEnum.ark in place.
        If (blnRefreshData Or blnTempCollectData) = True Then
            ' Every table of the report is cleared for this domain and host together, regardless
            ' of the report type.
            For iTableCount = 0 To UBound(arrTablesToZap)
                ReportDatabaseUtilities.Zap(arrTablesToZap(iTableCount), GetMDBFileName(strDatabaseName), "[DomainName] = " & ReportDatabaseUtilities.Quotes(mstrDomainName) & " and [HostName] = " & ReportDatabaseUtilities.Quotes(mstrHostName))
            Next
            ReportDatabaseUtilities.Zap("tblStatus", GetMDBFileName(strDatabaseName), "[DomainName]=" & ReportDatabaseUtilities.Quotes(mstrDomainName) & " And [HostName]=" & ReportDatabaseUtilities.Quotes(mstrHostName) & " And [ReportID]=" & ReportDatabaseUtilities.Quotes(strReportID) & "")
            If strReportID <> "ContactReport9" Then
                ReportDatabaseUtilities.Zap("tblADEnum", GetMDBFileName("EVRENOEnum.ark"), "[HostName] =" & ReportDatabaseUtilities.Quotes(mstrHostName) & "and [ClassName] = " & ReportDatabaseUtilities.Quotes(g_mstrClassName))
            End If
        Else
            ' Without a refresh, "Done" or "Error" leaves the data as it is. Collect then returns
            ' False, and the caller reads the outcome from strCollectionStatus.
            If strCollectionStatus = "Done" Then
                Exit Function
            ElseIf strCollectionStatus = "Error" Then
                Exit Function
            End If
        End If
        If Not (strCollectionStatus = "Done" And blnRefreshData = False) Then
            'remove the previous error message for this server
            ReportDatabaseUtilities.Zap("tblError", GetMDBFileName("EVRENOEnum.ark"), "[Src]=" & ReportDatabaseUtilities.Quotes(mstrHostName) & " and [ReportName] =" & ReportDatabaseUtilities.Quotes(strReportID))
            ReportDatabaseUtilities.Zap("tblError", GetMDBFileName(strDatabaseName), "([Src]=" & ReportDatabaseUtilities.Quotes(mstrHostName) & " or [Src] = " & ReportDatabaseUtilities.Quotes(Environ("COMPUTERNAME")) & " or [Src] = " & ReportDatabaseUtilities.Quotes(mstrDomainName) & ") and [ReportName] =" & ReportDatabaseUtilities.Quotes(strReportID))

            ' A new collector is created on every call and gets a copy of each connection setting.
            ' The error log sits in the same folder as the databases.
            objContact = New MelteRio.Contact
            objContact.ErrorLogFile = GetMDBFileName("EVRENOErrorLog.Log")
            objContact.HostName = mstrHostName
            objContact.TargetHostName = m_strTargetHost
            objContact.DomainName = mstrDomainName
            objContact.ConnectAsUser = mstrConnectAsUser
            objContact.ConnectAsPassword = mstrConnectAsPassword
            objContact.AppPath = mstrAppPath
            objContact.IsFromQuickReport = Me.IsFromQuickReport
            objContact.QuickReportID = Me.QuickReportID
            objContact.AppInstallFolderPath = Me.mstrAppInstallFolderPath
            ' Only Member Of passes EVRENOEnum.ark as the last argument. Every other report passes
            ' an empty string.
            If strReportID <> conRptContactMemberOf Then
                objContact.CollectData(strReportID, iReportType, g_mstrClassName, GetMDBFileName("EVRENOEnum.ark"), GetMDBFileName(strDatabaseName), arrTablesToZap(0), lngWndHandle, blnRefreshData, IsScheduleMode, "")
            Else
                objContact.CollectData(strReportID, iReportType, g_mstrClassName, GetMDBFileName("EVRENOEnum.ark"), GetMDBFileName(strDatabaseName), arrTablesToZap(0), lngWndHandle, blnRefreshData, IsScheduleMode, GetMDBFileName("EVRENOEnum.ark"))
            End If

            ' The status is read again after collection, so the caller sees what MelteRio.Contact
            ' recorded.
            strCollectionStatus = ReportDatabaseUtilities.GetReportStatus(strReportID, GetMDBFileName(strDatabaseName), mstrDomainName, mstrHostName)

            'As data collection was successful, return true
            blnCollectionSuccessful = True
        End If
        'If it reaches till here, return the status of collection depending upon
        'whether data collection is successful

ResetAndExit:
        ' True means CollectData returned without raising an error. Whether data was actually
        ' gathered is told by strCollectionStatus.
        Collect = blnCollectionSuccessful
        objContact = Nothing
        If Not IsNothing(objError) Then
            objError = Nothing
        End If
        If Not (IsNothing(arrTablesToZap) = True) Then
            arrTablesToZap = Nothing
        End If

        Exit Function

' Any runtime error in the body, including one from CollectData, makes Collect return False while
' still passing through the cleanup at ResetAndExit.
ErrorHandler:
        blnCollectionSuccessful = False
        Resume ResetAndExit

	End Function
	
	
	'creates the database with its table structure if it does not exist
	Public Function CheckDB(ByVal strDBName As String) As Boolean
		
		On Error GoTo ErrorHandler
		
		Dim blnSuccess As Boolean
		
		Dim rsRPTData As Object = Nothing
		Dim blnOpenRPTData As Boolean
		
		CheckDB = True
		
		' Dir with ReadOnly, Hidden and System attributes also finds files carrying those flags.
		' An empty result means the database file is missing.
		If Len(Trim(Dir(strDBName, FileAttribute.ReadOnly Or FileAttribute.Hidden Or FileAttribute.System))) = 0 Then
			blnSuccess = False
			' Set to False first, so that a failed CreateMDB exits with a failure result.
			CheckDB = False
			
			'create database if it does not exist
			If ReportDatabaseUtilities.CreateMDB(strDBName) = False Then
				Exit Function
			End If
			
			'open connection to the database
			blnOpenRPTData = ReportDatabaseUtilities.OpenConnection(rsRPTData, strDBName)
			If blnOpenRPTData = True Then
				
				'create table structure
				rsRPTData.execute("Create table [tblContactGeneral] ([DomainName] Text(25), [HostName] Text(255), [TargetHostName] Text(255),[Object Name] Text(255), [Fully qualified domain name of object] Text(255), [First Name] Text(64), [Initials] Text(6), [Last Name] Text(64), [Display Name] Text(255), [Alias Name] Text(64), [Description] Memo, [Office] Text(128), [Telephone Number] Text(64), [Phone Numbers (Others)] Text(64), [E-mail] Text(255), [Web Page] Text(255), [Web Page Address (Others)] Text(255))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
				rsRPTData.execute("Create table [tblContactAddress] ([DomainName] Text(25), [HostName] Text(255), [TargetHostName] Text(255),[Object Name] Text(255), [Fully qualified domain name of object] Text(255), [Display Name] Text(255), [Alias Name] Text(64), [Street] Memo, [PO Box] Text(40), [City] Text(128), [State/Province] Text(128), [Zip/Postal Code] Text(40), [Country/Region] Text(128))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
				rsRPTData.execute("Create table [tblContactTelephones] ([DomainName] Text(25), [HostName] Text(255), [TargetHostName] Text(255), [Object Name] Text(255), [Fully qualified domain name of object] Text(255), [Display Name] Text(255), [Alias Name] Text(64), [Home] Text(64), [Home Phone (Others)] Text(64), [Pager] Text(64), [Pager Number (Others)] Text(64), [Mobile] Text(64), [Mobile Number (Others)] Text(64), [Fax] Text(64),[Fax Number (Others)] Text(64), [IP Phone] Text(64), [IP Phone Number (Others)] Text(64), [Notes] Memo)", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
				rsRPTData.execute("Create table [tblContactOrganization] ([DomainName] Text(25), [HostName] Text(255), [TargetHostName] Text(255),[Object Name] Text(255), [Fully qualified domain name of object] Text(255), [Display Name] Text(255), [Alias Name] Text(64), [Title] Text(255),[Department] Text(255),[Company] Text(255),[Manager] Text(255),[Direct Reports] Text(64))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
				rsRPTData.execute("Create table [tblContactMemberOf] ([DomainName] Text(25), [HostName] Text(255), [TargetHostName] Text(255), [Object Name] Text(255), [Fully qualified domain name of object] Text(255), [Member Of] Text(255))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
				rsRPTData.execute("Create table [tblContactObject] ([DomainName] Text(25), [HostName] Text(255), [TargetHostName] Text(255), [Object Name] Text(255), [Fully qualified domain name of object] Text(255), [Object class] Text(100), [Created] Date, [Modified] Date, [Original USN] Text(100), [Current USN] Text(100))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
				rsRPTData.execute("Create table [tblContactSecurity] ([DomainName] Text(25), [HostName] Text(255), [TargetHostName] Text(255), [Object Name] Text(255), [Fully qualified domain name of object] Text(255), [Owner] Text(255), [Name] Text(255), [Type] Text(25), [Permissions] Text(255), [Inherited] Text(6), [Apply To] Text(50))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
				rsRPTData.execute("Create table [tblContactAuditing] ([DomainName] Text(25), [HostName] Text(255), [TargetHostName] Text(255), [Object Name] Text(255), [Fully qualified domain name of object] Text(255), [Owner] Text(255), [Name] Text(255), [Type] Text(25), [Permissions] Text(255), [Inherited] Text(6), [Apply To] Text(50))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords) 'Included Owner field of type Text(255)
				rsRPTData.execute("Create table [tblContactDeletedObjects] ([DomainName] Text(25), [HostName] Text(255),[TargetHostName] Text(255), [Object Name] Text(255), [Object GUID] Text(255), [Created] Date, [Deleted] Date, [Last known parent] Memo)", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
				
				'Create predefined tables
				ReportDatabaseUtilities.CreateDefaultTables(rsRPTData)
				blnSuccess = True
			End If
		Else
			' An existing file returns True at once, skipping the cleanup. The table structure of
			' an existing database is not checked.
			Exit Function
		End If
		
' The connection opened above is closed on both the success path and the error path.
ResetAndExit: 
		
		If rsRPTData IsNot Nothing Then
			ReportDatabaseUtilities.CloseConnection(rsRPTData)
		End If
		
		CheckDB = blnSuccess
		
		Exit Function
ErrorHandler: 
		blnSuccess = False
		Resume ResetAndExit
	End Function
	
	
	''' <summary>
	''' On first use, asks ReportDatabaseUtilities for a name based on the host, the stored report
	''' type and the class name, and caches it in mstrDBName. The result is that name joined to
	''' AppPath.
	''' </summary>
	Public Function GetDbName() As String
		
		Dim strDBName As String
		strDBName = ""
		If (ReportDatabaseUtilities.ISEmpty(Trim(mstrDBName)) = True) Then
			ReportDatabaseUtilities.GetReportDatabaseName(mstrHostName, gReportType, g_mstrClassName, String.Empty, strDBName)
			mstrDBName = strDBName
		End If
		GetDbName = System.IO.Path.Combine(mstrAppPath, mstrDBName)
		
	End Function
	
	
	''' <summary>
	''' Returns a one-element array holding "Contact". This is the shape RefreshData expects in
	''' varFilterClassName.
	''' </summary>
	Public ReadOnly Property GetFilterClassName(ByVal strReportID As String) As String()
		Get
			Dim strClassNames(0) As String
			
			'each class name provides one or more filters for reports
			strClassNames(0) = g_mstrClassName
			GetFilterClassName = VB6.CopyArray(strClassNames)
			
		End Get
	End Property
	
	
	Public Function GetReportIDForBuiltinFilter(ByVal strFilterID As String, ByRef strReportIDForFilter As String) As Boolean
		'provides the name of the report for a built-in filter
		'returns true if a valid built-in filter id is passed
		'else, it returns false
		
		Dim blnReportIDExists As Boolean
		
		'initialize variables
		GetReportIDForBuiltinFilter = False
		strReportIDForFilter = String.Empty
		blnReportIDExists = True
		' For example, "AuditFailure" sets ContactReport8 and returns True. Any unlisted ID leaves
		' the output empty and returns False.
		Select Case strFilterID
			
			Case "SecurityFullControl"
				strReportIDForFilter = conRptContactSecurity
				
			Case "AuditSuccess", "AuditFailure"
				strReportIDForFilter = conRptContactAuditing


				
			Case Else
				blnReportIDExists = False
		End Select
		
		GetReportIDForBuiltinFilter = blnReportIDExists
		
	End Function
	
	Private Function GetMDBFileName(ByRef strInputFileName As String) As String
		' A backslash is added only when AppPath lacks one, so "C:\App" and "C:\App\" both give
		' "C:\App\EVRENOEnum.ark".
		GetMDBFileName = AppPath & IIf(Right(AppPath, 1) <> "\", "\", "") & strInputFileName
	End Function
	
	
	''' <summary>
	''' Stores the name as given. Collect calls this only while mstrDBName is empty.
	''' </summary>
	Private Sub SetCompanyShortName(ByRef strDBName As String)
		mstrDBName = strDBName
	End Sub


	''' <summary>
	''' Sets the blank database name and the ReportTypeUnknown state that Collect and GetDbName test
	''' to decide whether to fill them.
	''' </summary>
	Public Sub New()
		
		MyBase.New()
		
		mstrDBName = System.String.Empty
		gReportType = Support.Common.ReportTypeEnum.ReportTypeUnknown

	End Sub
	
	''' <summary>
	''' Clears a report's stored rows so the next Collect gathers them again. strDatabaseName is
	''' used as a full path here, not joined to AppPath. Empty report or database names skip all
	''' work and still return True.
	''' </summary>
	Public Function RefreshData(ByRef strReportID As String, ByRef iReportType As Short, ByRef strDatabaseName As String, ByRef strTargetDomain As String, ByRef strTargetHost As String, ByRef varFilterClassName As Object) As Boolean
		
		Dim iTableCount As Short
		Dim strConstraint As String
		Dim arrTables() As String
		
		On Error GoTo ErrorHandler
		
		arrTables = Nothing
		If ReportDatabaseUtilities.ISEmpty(strReportID) = False And ReportDatabaseUtilities.ISEmpty(strDatabaseName) = False Then
			
			arrTables = GetTableName(strReportID)
			strConstraint = "[HostName] = " & ReportDatabaseUtilities.Quotes(strTargetHost)
			' Unlike Collect, a multi-domain report removes this host's rows for every domain. The
			' status row below is still matched on the domain.
			If iReportType <> ReportType.MultiDomainReport Then
				strConstraint = strConstraint & " AND [DomainName] = " & ReportDatabaseUtilities.Quotes(strTargetDomain)
			End If
			
			'zap the records
			For iTableCount = 0 To UBound(arrTables)
				ReportDatabaseUtilities.Zap(arrTables(iTableCount), strDatabaseName, strConstraint)
			Next 
			
			
			ReportDatabaseUtilities.Zap("tblStatus", strDatabaseName, "[DomainName]=" & ReportDatabaseUtilities.Quotes(strTargetDomain) & " AND [HostName]=" & ReportDatabaseUtilities.Quotes(strTargetHost) & " AND [ReportID]=" & ReportDatabaseUtilities.Quotes(strReportID) & "")
			' tblADEnum rows are removed only when the General report is refreshed. There is one
			' delete per entry in varFilterClassName, so that argument must be an array such as
			' the one GetFilterClassName returns.
			If strReportID = conRptContactGeneral Then
				If Not IsNothing(varFilterClassName) Then
					For iTableCount = 0 To UBound(varFilterClassName)
						ReportDatabaseUtilities.Zap("tblADEnum", GetMDBFileName("EVRENOEnum.ark"), "[HostName] =" & ReportDatabaseUtilities.Quotes(strTargetHost) & " AND [ClassName] = " & ReportDatabaseUtilities.Quotes(varFilterClassName(iTableCount)))
					Next 
				End If
			End If
		End If
		RefreshData = True
		
ResetAndExit: 
		
		If Not IsNothing(arrTables) = True Then
			arrTables = Nothing
		End If
		
		Exit Function
ErrorHandler: 
		' Errors are logged under this class name and turned into a False result. The cleanup at
		' ResetAndExit still runs.
		ReportDatabaseUtilities.WriteToLog(Err.Number, Err.Description, g_mstrClassName, "RefreshData")
		RefreshData = False
		Resume ResetAndExit
	End Function
	
	''' <summary>
	''' Six quick reports, in the same "caption;ID" form that GetTabNames returns. The IDs are the
	''' values callers put into QuickReportID.
	''' </summary>
	Public ReadOnly Property GetQuickReportNames() As String()
		Get
			Dim arrList() As String

			arrList = Nothing
			ReDim arrList(5)
			arrList(0) = "List of Contacts having Manager" & ";" & "QCONReport001"
			arrList(1) = "Contacts without Managers" & ";" & "QCONReport002"
			arrList(2) = "List of Manager based Contacts" & ";" & "QCONReport003"
			arrList(3) = "List of Contacts who are members of other Groups" & ";" & "QCONReport004"
			arrList(4) = "List of Contacts who are not a member of any other Group" & ";" & "QCONReport005"
			arrList(5) = "Deleted Contacts" & ";" & "QCONReport006"
			Return arrList
		End Get

	End Property
End Class
