' Defines six foreign-security-principal reports and runs data collection for one of them. Each
' report ID is tied to a tab name, a column list, one table in the report database, and the SQL
' that reads it back. Callers set the host, domain, credential and path properties before calling
' Collect. Collect makes sure the database file exists with CheckDB, reads the report's status,
' and clears old rows when a refresh is wanted. It then hands the work to a
' MelteRio.ForeignSecurityPrincipal collector and reads the status again. The column lists in
' GetAllFields, the table names in WhereCondition and GetTableName, and the CREATE TABLE
' statements in CheckDB must stay aligned.
Option Strict Off
Option Explicit On
Imports MelteRio
Imports System.IO
Imports EvrenoReporting
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

''' <summary>
''' Report definitions and collection entry point for foreign security principals, exposed to COM
''' under this ProgId. Collect works on files under AppPath: the caller's report database,
''' EVRENOEnum.ark and EVRENOErrorLog.Log.
''' </summary>
<System.Runtime.InteropServices.ProgId("ForeignSecurityPrincipal_NET.ForeignSecurityPrincipal")> Public Class ForeignSecurityPrincipal
	' Class to collect foreign security principal information
	'------------------- Module-level constants --------------------------------
	Private Const mcADG_CLASS_NAME As String = "ForeignSecurityPrincipal"
	''' <summary>
	''' Report IDs one to six map, in order, to the General, Member Of, Object, Security, Auditing
	''' and Deleted Objects tabs. Several Select Case blocks below compare against the same text as
	''' literals, so changing a value here also means changing those literals.
	''' </summary>
	Private Const mcREPORT_GENERAL As String = "ForeignSecurityPrincipalReport1"
	Private Const mcREPORT_MEMBER_OF As String = "ForeignSecurityPrincipalReport2"
	Private Const mcREPORT_OBJECT As String = "ForeignSecurityPrincipalReport3"
	Private Const mcREPORT_SECURITY As String = "ForeignSecurityPrincipalReport4"
	Private Const mcREPORT_AUDITING As String = "ForeignSecurityPrincipalReport5"
	Private Const mcREPORT_DELETED_OBJECTS As String = "ForeignSecurityPrincipalReport6"
	''' <summary>
	''' Returned by GetPermissionsReportFilterClassName for every report ID.
	''' </summary>
	Private Const mcFILTER_CLASS_NAME As String = "ForeignSecurityPrincipal"
	Private Const mcCLASS_DISPLAY_NAME As String = "Foreign Security Principals"
	
	'-------------- Module-level variable declarations -------------------------------------
	
	Private mstrAppPath As String
	
    ''' <summary>
    ''' Only stored here and forwarded to the collector in Collect.
    ''' </summary>
    Private m_AppInstallFolderPath As String
	
	''' <summary>
	''' The user, domain and password are write-only and are passed on unchanged to the collector.
	''' The domain is also used to filter rows in every query and delete.
	''' </summary>
	Private mstrUser As String
	Private mstrDomain As String
	Private mstrPassword As String
	
	''' <summary>
	''' Filters every query, delete and status lookup together with the domain, and is handed to the
	''' collector.
	''' </summary>
	Private mstrHost As String 'Host reported Host
	
	''' <summary>
	''' Stays empty until Collect or GetDbName fills it, and is never reset after that, so the first
	''' database name given to this instance is the one it keeps.
	''' </summary>
	Private mstrDBDirName As String
	''' <summary>
	''' Read by GetDbName. Collect sets it only while it is still Unknown, so the report type from
	''' the first call is the one that stays.
	''' </summary>
	Private mstrReportType As Support.Common.ReportTypeEnum
	''' <summary>
	''' Passed to the collector separately from HostName; nothing else in this class reads it.
	''' </summary>
	Private m_TargetHostName As String
	
	'-------------- Class properties -------------------------------------------------
	
    Property AppInstallFolderPath() As String
        Get
            AppInstallFolderPath = m_AppInstallFolderPath
        End Get
        Set(ByVal value As String)
            m_AppInstallFolderPath = value
        End Set
    End Property
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''
	
	Dim m_blnQuickReport As Boolean
	''' <summary>
	''' The quick-report flag and ID are not used here except to copy them onto the collector in
	''' Collect.
	''' </summary>
	Dim m_strQuickReportID As String
	
	Property IsFromQuickReport() As Boolean
		Get
			IsFromQuickReport = m_blnQuickReport
		End Get
		Set(ByVal Value As Boolean)
			m_blnQuickReport = Value
		End Set
	End Property
	
	Property QuickReportID() As String
		Get
			QuickReportID = m_strQuickReportID
		End Get
		Set(ByVal Value As String)
			m_strQuickReportID = Value
		End Set
	End Property
	
	Property TargetHostName() As String
		Get
			TargetHostName = m_TargetHostName
		End Get
		Set(ByVal Value As String)
			m_TargetHostName = Value
		End Set
	End Property
	
	Property AppPath() As String
		Get
			AppPath = mstrAppPath
		End Get
		Set(ByVal Value As String)
			mstrAppPath = Value
			' Also writes EvrenoConstants.gstrAppPath, so the last instance to set its path decides
			' that value for every reader of it.
			EvrenoConstants.gstrAppPath = Value
		End Set
	End Property
	
	WriteOnly Property HostName() As String
		Set(ByVal Value As String)
			mstrHost = Value 'Host id
		End Set
	End Property
	
	WriteOnly Property ConnectAsPassword() As String
		Set(ByVal Value As String)
			mstrPassword = Value
		End Set
	End Property
	
	WriteOnly Property DomainName() As String
		Set(ByVal Value As String)
			mstrDomain = Value
		End Set
	End Property
	
	WriteOnly Property ConnectAsUser() As String
		Set(ByVal Value As String)
			mstrUser = Value
		End Set
	End Property
	
    ''' <summary>
    ''' Maps a tab caption to its report ID. Text up to and including the first hyphen is dropped,
    ''' so both "Member Of" and "ForeignSecurityPrincipal-Member Of" give
    ''' ForeignSecurityPrincipalReport2. A caption that matches no case gives an empty string.
    ''' </summary>
    Private ReadOnly Property ReportIDFromTab(ByVal strTabName As String) As String
        Get
            Dim strName As String = String.Empty
            Dim strMod As String

            strMod = Trim(strTabName)

            ' InStr returns the hyphen's 1-based position, and any nonzero value counts as True.
            If InStr(strMod, "-") Then
                strMod = Mid(strMod, InStr(strMod, "-") + 1)
            End If

            ' The comparison is exact and case-sensitive, so "member of" does not match and falls
            ' through to the empty result.
            Select Case strMod
                Case Is = "General" : strName = mcREPORT_GENERAL
                Case Is = "Member Of" : strName = mcREPORT_MEMBER_OF
                Case Is = "Object" : strName = mcREPORT_OBJECT
                Case Is = "Security" : strName = mcREPORT_SECURITY
                Case Is = "Auditing" : strName = mcREPORT_AUDITING
                Case Is = "Deleted Objects" : strName = mcREPORT_DELETED_OBJECTS
            End Select

            ReportIDFromTab = strName
        End Get
    End Property

    ''' <summary>
    ''' Each entry has the form "caption;reportID", for example
    ''' "General;ForeignSecurityPrincipalReport1". ListOption 0 gives all six tabs, and 2 gives five
    ''' with Deleted Objects left out.
    ''' </summary>
    Public ReadOnly Property GetTabNames(Optional ByVal ListOption As Short = 0) As String()
        Get
            Dim i As Short
            Dim strTabs() As String = Nothing
            Dim strTabReportID As String
            Select Case ListOption
                Case 0
                    ReDim strTabs(5)
                    strTabs(0) = "General"
                    strTabs(1) = "Member Of"
                    strTabs(2) = "Object"
                    strTabs(3) = "Security"
                    strTabs(4) = "Auditing"
                    strTabs(5) = "Deleted Objects"
                Case 2
                    ReDim strTabs(4)
                    strTabs(0) = "General"
                    strTabs(1) = "Member Of"
                    strTabs(2) = "Object"
                    strTabs(3) = "Security"
                    strTabs(4) = "Auditing"
            End Select
            ' Each ID is found by running the caption back through ReportIDFromTab, so the
            ' captions here must match the Case strings there exactly.
            For i = 0 To UBound(strTabs)
                strTabReportID = ReportIDFromTab(Trim(strTabs(i)))
                strTabs(i) = strTabs(i) & ";" & strTabReportID
            Next
            ' Returns a copy, so a caller that changes the array does not affect later calls.
            GetTabNames = VB6.CopyArray(strTabs)
        End Get
    End Property


    ''' <summary>
    ''' The report ID is ignored; every report filters on the same class name.
    ''' </summary>
    Public ReadOnly Property GetPermissionsReportFilterClassName(ByVal strReportID As String) As String
        Get

            Dim retVal As String = mcFILTER_CLASS_NAME
            GetPermissionsReportFilterClassName = retVal
        End Get
    End Property

    ''' <summary>
    ''' Lists the display columns for a report in the order the SELECT uses. The names must match
    ''' the columns CheckDB creates in that report's table. An unknown ID returns an empty string
    ''' instead of an array, and Fields treats that as no columns.
    ''' </summary>
    Public ReadOnly Property GetAllFields(ByVal strReportID As String) As Object
        Get
            Select Case strReportID
                Case Is = mcREPORT_GENERAL
                    Dim varFields(5) As Object
                    varFields(0) = "Object Name"
                    varFields(1) = "Readable Name"
                    varFields(2) = "Object GUID"
                    varFields(3) = "Object SID"
                    varFields(4) = "Fully qualified domain name of object"
                    varFields(5) = "Description"
                    GetAllFields = varFields
                Case Is = mcREPORT_MEMBER_OF
                    Dim varFields(8) As Object
                    varFields(0) = "Object Name"
                    varFields(1) = "Readable Name"
                    varFields(2) = "Object GUID"
                    varFields(3) = "Object SID"
                    varFields(4) = "Fully qualified domain name of object"
                    varFields(5) = "Member Of"
                    varFields(6) = "Membership Group GUID"
                    varFields(7) = "Membership Group SID"
                    varFields(8) = "Membership Group FQDN"
                    GetAllFields = varFields
                Case Is = mcREPORT_OBJECT
                    Dim varFields(8) As Object
                    varFields(0) = "Object Name"
                    varFields(1) = "Readable Name"
                    varFields(2) = "Object GUID"
                    varFields(3) = "Fully qualified domain name of object"
                    varFields(4) = "Object class"
                    varFields(5) = "Created"
                    varFields(6) = "Modified"
                    varFields(7) = "Original USN"
                    varFields(8) = "Current USN"
                    GetAllFields = varFields
                ' This literal is the value of mcREPORT_SECURITY; the next two cases use the
                ' literal values of mcREPORT_AUDITING and mcREPORT_DELETED_OBJECTS in the same
                ' way.
                Case "ForeignSecurityPrincipalReport4"
                    Dim varFields(7) As Object
                    varFields(0) = "Object Name"
                    varFields(1) = "Fully qualified domain name of object"
                    varFields(2) = "Owner"
                    varFields(3) = "Name"
                    varFields(4) = "Type"
                    varFields(5) = "Permissions"
                    varFields(6) = "Inherited"
                    varFields(7) = "Apply To"
                    GetAllFields = varFields
                Case "ForeignSecurityPrincipalReport5"
                    Dim varFields(7) As Object
                    varFields(0) = "Object Name"
                    varFields(1) = "Fully qualified domain name of object"
                    varFields(2) = "Owner"
                    varFields(3) = "Name"
                    varFields(4) = "Type"
                    varFields(5) = "Permissions"
                    varFields(6) = "Inherited"
                    varFields(7) = "Apply To"
                    GetAllFields = varFields
                Case "ForeignSecurityPrincipalReport6"
                    Dim varFields(4) As Object
                    varFields(0) = "Object Name"
                    varFields(1) = "Object GUID"
                    varFields(2) = "Created"
                    varFields(3) = "Deleted"
                    varFields(4) = "Last Known Parent"
                    GetAllFields = varFields
                Case Else
                    GetAllFields = ""
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Builds the column part of a SELECT by bracketing each name and joining them with commas. For
    ''' example, the General report gives "[Object Name],[Readable Name],[Object GUID],[Object
    ''' SID],[Fully qualified domain name of object],[Description]", and an unknown ID gives an
    ''' empty string.
    ''' </summary>
    Public ReadOnly Property Fields(ByVal strReportID As String) As String
        Get
            Dim i As Short, intUpper As Short
            Dim strFields As String
            Dim varFields As Object

            strFields = ""
            varFields = GetAllFields(strReportID)

            ' GetAllFields returns a non-array for unknown IDs, and this check keeps UBound from
            ' being called on it.
            If IsArray(varFields) Then
                intUpper = UBound(varFields)
                For i = 0 To intUpper
                    strFields = strFields & "[" & varFields(i) & "]"
                    If i < UBound(varFields) Then
                        strFields = strFields & ","
                    End If
                Next
            End If

            Fields = strFields
        End Get
    End Property

    ''' <summary>
    ''' Returns the FROM and WHERE text, starting with a space, that limits a report's table to the
    ''' current domain and host. Both values go through ReportDatabaseUtilities.Quotes. An unknown
    ''' ID gives an empty string.
    ''' </summary>
    Private ReadOnly Property WhereCondition(ByVal strReportID As String) As String
        Get
            Dim strQuery As String

            Select Case strReportID
                Case Is = mcREPORT_GENERAL
                    strQuery = " From [tblFSPGeneral] where [DomainName] = " & ReportDatabaseUtilities.Quotes(mstrDomain) & " and [HostName] = " & ReportDatabaseUtilities.Quotes(mstrHost)
                Case Is = mcREPORT_MEMBER_OF
                    strQuery = " From [tblFSPMemberOf] where [DomainName] = " & ReportDatabaseUtilities.Quotes(mstrDomain) & " and [HostName] = " & ReportDatabaseUtilities.Quotes(mstrHost)
                Case Is = mcREPORT_OBJECT
                    strQuery = " From [tblFSPObject] where [DomainName] = " & ReportDatabaseUtilities.Quotes(mstrDomain) & " and [HostName] = " & ReportDatabaseUtilities.Quotes(mstrHost)
                Case Is = "ForeignSecurityPrincipalReport4"
                    strQuery = " From [tblFSPSecurity] where [DomainName] = " & ReportDatabaseUtilities.Quotes(mstrDomain) & " and [HostName] = " & ReportDatabaseUtilities.Quotes(mstrHost)
                Case Is = "ForeignSecurityPrincipalReport5"
                    strQuery = " From [tblFSPAuditing] where [DomainName] = " & ReportDatabaseUtilities.Quotes(mstrDomain) & " and [HostName] = " & ReportDatabaseUtilities.Quotes(mstrHost)
                Case "ForeignSecurityPrincipalReport6"
                    strQuery = " From [tblFSPDeletedObjects] where [DomainName] = " & ReportDatabaseUtilities.Quotes(mstrDomain) & " and [HostName] = " & ReportDatabaseUtilities.Quotes(mstrHost)
                Case Else
                    strQuery = ""
            End Select

            WhereCondition = strQuery
        End Get
    End Property

    Private ReadOnly Property OrderBy(ByVal strReportID As String) As String
        Get
            Dim strOrder As String = String.Empty

            Select Case strReportID
                ' Only the Security and Auditing reports are sorted, because they hold several
                ' permission entries for each object. The other reports return no ORDER BY clause.
                Case "ForeignSecurityPrincipalReport4", "ForeignSecurityPrincipalReport5" : strOrder = " ORDER BY [OBJECT NAME],[NAME]"
            End Select

            OrderBy = strOrder
        End Get
    End Property

    ''' <summary>
    ''' Joins the columns, condition and order. For the Security report this gives "Select [Object
    ''' Name],...,[Apply To] From [tblFSPSecurity] where ... ORDER BY [OBJECT NAME],[NAME]". The
    ''' text is built unless both the fields and the condition are empty, and an unknown ID leaves
    ''' both empty, so it returns an empty string.
    ''' </summary>
    Public ReadOnly Property Query(ByVal strReportID As String) As String
        Get
            Dim strQuery As String = String.Empty
            Dim strFields As String
            Dim strCondition As String, strOrder As String

            strFields = Fields(strReportID)
            strCondition = WhereCondition(strReportID)
            strOrder = OrderBy(strReportID)

            If Not (ReportDatabaseUtilities.ISEmpty(strFields) And ReportDatabaseUtilities.ISEmpty(strCondition)) Then
                strQuery = "Select " & strFields & strCondition & strOrder
            End If

            Query = strQuery
        End Get
    End Property

    ''' <summary>
    ''' Unlike Query, this has no ORDER BY and no emptiness check, so an unknown ID still returns
    ''' "SELECT ".
    ''' </summary>
    Public ReadOnly Property DefaultQuery(ByVal strReportID As String) As String
        Get
            Dim strQuery As String

            strQuery = String.Empty

            strQuery = "SELECT " & Fields(strReportID) & WhereCondition(strReportID)

            DefaultQuery = strQuery
        End Get
    End Property

    ''' <summary>
    ''' Returns a one-element array holding the report's table name. Collect clears every table
    ''' listed here, but passes only the first one to the collector. An unknown ID leaves the
    ''' element unset.
    ''' </summary>
    Public ReadOnly Property GetTableName(ByVal strReportID As String) As String()
        Get
            Dim strTables(0) As String
            Select Case strReportID
                Case Is = mcREPORT_GENERAL
                    strTables(0) = "tblFSPGeneral"
                Case Is = mcREPORT_MEMBER_OF
                    strTables(0) = "tblFSPMemberOf"
                Case Is = mcREPORT_OBJECT
                    strTables(0) = "tblFSPObject"
                Case Is = "ForeignSecurityPrincipalReport4"
                    strTables(0) = "tblFSPSecurity"
                Case Is = "ForeignSecurityPrincipalReport5"
                    strTables(0) = "tblFSPAuditing"
                Case Is = "ForeignSecurityPrincipalReport6"
                    strTables(0) = "tblFSPDeletedObjects"
            End Select

            GetTableName = VB6.CopyArray(strTables)
        End Get
    End Property

	''' <summary>
	''' Private, so the report type can only change through the constructor and the first Collect
	''' call.
	''' </summary>
	Private Property ReportType() As Support.Common.ReportTypeEnum
		Get
			ReportType = mstrReportType
		End Get
		Set(ByVal Value As Support.Common.ReportTypeEnum)
			mstrReportType = Value
		End Set
	End Property

    ''' <summary>
    ''' Builds the module label "ForeignSecurityPrincipal-&lt;tab&gt;", which ReportIDFromTab can
    ''' turn back into the same report ID.
    ''' </summary>
    Private Function GetModuleName(ByRef strReportID As String) As String
        Dim strMod As String

        Select Case strReportID
            Case Is = mcREPORT_GENERAL : strMod = "ForeignSecurityPrincipal" & "-" & "General"
            Case Is = mcREPORT_MEMBER_OF : strMod = "ForeignSecurityPrincipal" & "-" & "Member Of"
            Case Is = mcREPORT_OBJECT : strMod = "ForeignSecurityPrincipal" & "-" & "Object"
            Case Is = "ForeignSecurityPrincipalReport4" : strMod = "ForeignSecurityPrincipal" & "-" & "Security"
            Case Is = "ForeignSecurityPrincipalReport5" : strMod = "ForeignSecurityPrincipal" & "-" & "Auditing"
            Case Is = "ForeignSecurityPrincipalReport6" : strMod = "ForeignSecurityPrincipal" & "-" & "Deleted Objects"
            Case Else
                ' An unknown ID is kept in the label as it was given, after a fixed prefix.
                strMod = "Foreign Security Principalss" & "-" & strReportID
        End Select

        GetModuleName = strMod
    End Function

	
	''' <summary>
	''' Returns True only when a collection pass actually ran and reached the end without a runtime
	''' error. strCollectionStatus is ByRef and comes back holding the report's status from the
	''' database. A nonzero lngWndHandle means a user can be asked questions; zero means none can.
	''' </summary>
	Public Function Collect(ByRef strCollectionStatus As String, ByVal strReportID As String, ByVal iReportType As Short, ByVal strDatabaseName As String, ByVal lngWndHandle As Integer, ByVal blnRefreshData As Boolean, ByVal IsScheduleMode As Boolean) As Boolean
        ' Any runtime error jumps to ErrorHandler, which makes the function return False and still
        ' runs the cleanup.
        On Error GoTo ErrorHandler
        Dim i As Short
        Dim blnRefreshStatus As Boolean
        Dim blnDataRefreshed As Boolean
        Dim objCollector As MelteRio.ForeignSecurityPrincipal
		Dim varErrorArray() As Object
        Dim strDefaultTables() As String
        Dim strErrorDatabaseName As String

		' Only the first database name given to this instance is kept. Later calls still open the
		' file named in their own argument.
		If ReportDatabaseUtilities.ISEmpty(mstrDBDirName) Then
			SetDBName(strDatabaseName)
		End If

        If mstrReportType = Support.Common.ReportTypeEnum.ReportTypeUnknown Then
			ReportType = iReportType
		End If

		' CheckDB returns True for a file that already exists or was just created, and False only
		' if creation failed, so an unusable database stops the call here.
		If Not CheckDB(GetFullPath(strDatabaseName)) Then Exit Function

		'Have to refresh the status because it could have already been
		'set to 'STARTED' by a  previous call to this method that was cancelled
		'Dont refresh the status if the database already existed at the time
		' this method was called - That would overwrite the existing DB       
		blnRefreshStatus = False
		blnDataRefreshed = False
        strErrorDatabaseName = GetFullPath(strDatabaseName)
        ' The status is read from the caller's report database for this report, domain and host.
        strCollectionStatus = ReportDatabaseUtilities.GetReportStatus(strReportID, strErrorDatabaseName, mstrDomain, mstrHost)
		Collect = False
		
		' A cancelled earlier run is not reused silently. With a window the user chooses whether
		' to refresh; without one the call ends and returns False.
		If Not blnRefreshData Then
			If strCollectionStatus = "Canceled" Then
				If lngWndHandle Then
					Select Case MsgBox("The previous data collection was canceled." & vbCrLf & "Do you want to refresh data?", MsgBoxStyle.YesNo + MsgBoxStyle.Question, "EVRENO")
						Case MsgBoxResult.No
							Exit Function
						Case MsgBoxResult.Yes
							blnRefreshStatus = True
					End Select
				Else
					Exit Function
				End If
			End If
		End If
        ' Needed both to clear old rows and to name the main table for the collector.
        strDefaultTables = GetTableName(strReportID)

        ' On refresh, removes this domain and host's rows from the report's tables and this
        ' report's status row. It also clears the host's enumeration entries for this class in
        ' EVRENOEnum.ark, but not for the Deleted Objects report.
        If blnRefreshData Or blnRefreshStatus Then
            For i = 0 To UBound(strDefaultTables)
                ReportDatabaseUtilities.Zap(strDefaultTables(i), GetFullPath(strDatabaseName), "[DomainName] = " & ReportDatabaseUtilities.Quotes(mstrDomain) & " and [HostName] = " & ReportDatabaseUtilities.Quotes(mstrHost))
            Next
            ReportDatabaseUtilities.Zap("tblStatus", GetFullPath(strDatabaseName), "[DomainName]=" & ReportDatabaseUtilities.Quotes(mstrDomain) & " And [HostName]=" & ReportDatabaseUtilities.Quotes(mstrHost) & " And [ReportID]=" & ReportDatabaseUtilities.Quotes(strReportID))
            'Delete Error Records only when report is not Deleted Objects because error is already deleted in general report
            If Not strReportID = "ForeignSecurityPrincipalReport6" Then
                ReportDatabaseUtilities.Zap("tblADEnum", GetFullPath("EVRENOEnum.ark"), "[HostName] =" & ReportDatabaseUtilities.Quotes(mstrHost) & "and [ClassName] = " & ReportDatabaseUtilities.Quotes(mcADG_CLASS_NAME))
            End If
        ElseIf strCollectionStatus = "Done" Then
            Exit Function
        ElseIf strCollectionStatus = "Error" Then
            Exit Function
        End If

        ' Earlier exits mean that by this point either a refresh was requested or the status is
        ' something other than "Done".
        If strCollectionStatus <> "Done" Or blnRefreshData Then
            ' Error rows for this report are removed from EVRENOEnum.ark by host, and from the
            ' report database where the source is the host, the local computer name or the domain.
            strErrorDatabaseName = GetFullPath("EVRENOEnum.ark")
            'Zap tblError
            ReportDatabaseUtilities.Zap("tblError", strErrorDatabaseName, "[Src]=" & ReportDatabaseUtilities.Quotes(mstrHost) & " and [ReportName] =" & ReportDatabaseUtilities.Quotes(strReportID))
                  
            ReportDatabaseUtilities.Zap("tblError", GetFullPath(strDatabaseName), "([Src]=" & ReportDatabaseUtilities.Quotes(mstrHost) & " or [Src] = " & ReportDatabaseUtilities.Quotes(Environ("COMPUTERNAME")) & " or [Src] = " & ReportDatabaseUtilities.Quotes(mstrDomain) & ") and " & "[ReportName] =" & ReportDatabaseUtilities.Quotes(strReportID))

            ' A new collector is made for each run. It is given every connection and quick-report
            ' setting from this instance, plus the log file path under AppPath.
            objCollector = New MelteRio.ForeignSecurityPrincipal
            objCollector.ErrorLogFile = GetFullPath("EVRENOErrorLog.Log")
            objCollector.HostName = mstrHost
            objCollector.TargetHostName = m_TargetHostName
            objCollector.DomainName = mstrDomain
            objCollector.ConnectAsUser = mstrUser
            objCollector.ConnectAsPassword = mstrPassword
            objCollector.AppPath = mstrAppPath
            objCollector.IsFromQuickReport = m_blnQuickReport
            objCollector.QuickReportID = m_strQuickReportID
            objCollector.AppInstallFolderPath = m_AppInstallFolderPath


            ' The collector receives the report ID, type, class name, the enumeration and report
            ' database paths, and the first table name. It does the actual enumeration and writes
            ' the rows.
            objCollector.CollectData(strReportID, iReportType, mcADG_CLASS_NAME, GetFullPath("EVRENOEnum.ark"), GetFullPath(strDatabaseName), strDefaultTables(0), lngWndHandle, CBool(blnRefreshData), CBool(IsScheduleMode), "")

			' The status is read again so the caller sees what the collector recorded, not the
			' value from before the run.
			strCollectionStatus = ReportDatabaseUtilities.GetReportStatus(strReportID, GetFullPath(strDatabaseName), mstrDomain, mstrHost)

			'we spun another enumeration, set this flag
            blnDataRefreshed = True
        End If

' Both normal completion and the error handler arrive here, so the return value and object release
' happen only in this place.
CleanUp:
        'If everything went OK, let the user know
        Collect = blnDataRefreshed

        'Done with this object
        objCollector = Nothing

        If Not IsNothing(varErrorArray) Then
            varErrorArray = Nothing
        End If

        If Not IsNothing(strDefaultTables) Then
            strDefaultTables = Nothing
        End If
        Exit Function
ErrorHandler:
        ' An error anywhere in the collection makes the result False, even if data was partly
        ' written.
        blnDataRefreshed = False
        Resume CleanUp
    End Function
    'Checks to see if a database file exists, and if not, creates a new empty database
	<System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining Or System.Runtime.CompilerServices.MethodImplOptions.NoOptimization)> Public Function CheckDB(ByVal strDBName As String) As Boolean
        ' Returns True straight away if the file exists. Otherwise it creates an empty database
        ' with the six report tables and the shared default tables, and returns True only if all
        ' of that succeeded.
        On Error GoTo ErrorHandler
        Dim blnNewDBCreated As Boolean

        ' Late-bound connection, so the execute calls below are resolved at run time under Option
        ' Strict Off.
        Dim cnDB As Object = Nothing
        'Set default return value

        CheckDB = True

        'See if the database already exists

        '   If MasterDB exists, we are OK
        '   If we just created a MasterDB, report status isn't set and report data doesn't exist
        '   If not, we need to create a blank report data file

        If Len(Trim(Dir(strDBName))) Then
            ' An existing file is accepted as it is. Its tables are not checked, so schema changes
            ' below reach only newly created databases.
            Exit Function
        End If

        blnNewDBCreated = False
        ' Returns False from here on unless the connection and table creation below succeed.
        CheckDB = False
        If Not ReportDatabaseUtilities.CreateMDB(strDBName) Then
            Exit Function
        End If

        If ReportDatabaseUtilities.OpenConnection(cnDB, strDBName) Then
            ' Each report table starts with DomainName and HostName columns, which every query and
            ' delete uses as its filter. The remaining columns must match that report's list in
            ' GetAllFields.
            cnDB.execute("Create table [tblFSPGeneral] ([DomainName] Text(25), [HostName] Text(255), [Object Name] Text(255),[Readable Name] Text(255), [Object GUID] Text(255), [Object SID] Text(255), [Fully qualified domain name of object] Text(255), [Description] Memo)", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
            cnDB.execute("Create table [tblFSPMemberOf] ([DomainName] Text(25), [HostName] Text(255), [Object Name] Text(255),[Readable Name] Text(255), [Object GUID] Text(255), [Object SID] Text(255), [Fully qualified domain name of object] Text(255), [Member Of] Text(255), [Membership Group GUID] Text(255), [Membership Group SID] Text(255), [Membership Group FQDN] Text(255))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
            cnDB.execute("Create table [tblFSPObject] ([DomainName] Text(25), [HostName] Text(255), [Object Name] Text(255), [Readable Name] Text(255), [Object GUID] Text(255), [Fully qualified domain name of object] Text(255), [Object class] Text(100), [Created] Date, [Modified] Date, [Original USN] Text(100), [Current USN] Text(100))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
            cnDB.execute("Create table [tblFSPSecurity] ([DomainName] Text(25), [HostName] Text(255),  [Object Name] Text(255), [Fully qualified domain name of object] Text(255), [Owner] Text(255), [Name] Text(255), [Type] Text(25), [Permissions] Text(255), [Inherited] Text(6), [Apply To] Text(50))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
            cnDB.execute("Create table [tblFSPAuditing] ([DomainName] Text(25), [HostName] Text(255),  [Object Name] Text(255), [Fully qualified domain name of object] Text(255), [Owner] Text(255), [Name] Text(255), [Type] Text(25), [Permissions] Text(255), [Inherited] Text(6), [Apply To] Text(50))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
            cnDB.execute("Create table [tblFSPDeletedObjects] ([DomainName] Text(25), [HostName] Text(255), [Object Name] Text(255), [Object GUID] Text(255), [Created] Date, [Deleted] Date, [Last known parent] Memo)", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)

            ' Adds the tables that are not specific to one report. Collect later deletes rows from
            ' the tblStatus and tblError tables here.
            ReportDatabaseUtilities.CreateDefaultTables(cnDB)
            blnNewDBCreated = True
        End If

CloseAndExit:
        'Close the connection and end
        If Not cnDB Is Nothing Then
            ' The connection is closed on both success and error, because both paths arrive here.
            ReportDatabaseUtilities.CloseConnection(cnDB)
        End If

        CheckDB = blnNewDBCreated
        Exit Function
ErrorHandler:
        blnNewDBCreated = False
        Resume CloseAndExit
    End Function
	
	
	'Retrieves the database name
	Public Function GetDbName() As String
		' Returns AppPath joined with the stored database name. If no name has been set yet, one
		' is obtained from ReportDatabaseUtilities.GetReportDatabaseName using the host, the
		' report type and the class name.
		Dim DbName As String = ""
		'Returns the ARK databaseName. If database name is not set yet,
        'GetReportDatabaseName is called to get the value
		If ReportDatabaseUtilities.ISEmpty(Trim(mstrDBDirName)) Then
            ReportDatabaseUtilities.GetReportDatabaseName(mstrHost, ReportType, mcADG_CLASS_NAME, String.Empty, DbName)
			' Storing the result means later calls, and Collect, keep this name and do not look it
			' up again.
			mstrDBDirName = DbName
		End If
		' Path.Combine is used here, unlike GetFullPath. If the stored name is an absolute path,
		' Combine returns it without AppPath.
		GetDbName = System.IO.Path.Combine(mstrAppPath, mstrDBDirName)
	End Function
	
	'---------------- Private Procedures --------------------------------------------
    Private Function GetFullPath(ByRef strDBName As String) As String
        Dim strMod As String

        strMod = AppPath
        ' Adds a backslash only when AppPath lacks one. "C:\App" and "C:\App\" both give
        ' "C:\App\EVRENOEnum.ark", and an empty AppPath gives "\EVRENOEnum.ark".
        GetFullPath = strMod & IIf(Not (Right(strMod, 1) = "\"), "\", "") & strDBName
    End Function
	
	Private Sub SetDBName(ByRef strDBName As String)
		' The parameter is ByRef but is only read, so the caller's variable is not changed.
		mstrDBDirName = strDBName
	End Sub
	
	'---------------- Object event handlers ---------------------------------------------
	
	Public Sub New()
		' Starting as Unknown is what lets the first Collect call set the report type from its
		' iReportType argument.
		mstrDBDirName = String.Empty
		ReportType = Support.Common.ReportTypeEnum.ReportTypeUnknown
	End Sub
End Class
