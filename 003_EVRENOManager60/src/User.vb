' Builds the directory User report set: it maps tab captions to report IDs, maps report IDs to
' column lists and per-report tables, and assembles the SQL SELECT text that reads each report. A
' caller first sets HostName and DomainName, and for quick reports also IsFromQuickReport and
' QuickReportID, and then asks Query or DefaultQuery for a report ID. Query joins the outputs of
' Fields, BuildFromClause and BuildOrderByClause. Fields reads its column list from GetAllFields
' and may reorder it for a quick report. GetTabNames and GetInsightReportName hand out
' "caption;reportID" pairs, and every caption is turned into an ID by ReportIdFromCaption.
Option Strict Off
Option Explicit On
Imports System.IO
Imports System.Data.OleDb
Imports Microsoft.VisualBasic.Compatibility
Imports System.Text.RegularExpressions
Imports EVRENOManager60.ADHelper
Imports EVRENOManager60.Support.Common
Imports EVRENOManager60.BaseClasses
Imports EVRENOManager60.Support
Imports System.DirectoryServices
Imports System.ComponentModel
Imports EvrenoReporting

<System.Runtime.InteropServices.ProgId("User_NET.User")> _
Partial Public Class User
    Inherits EVRENOManager60.BaseClasses.SchemaAttributeManager
#Region "Class Level Vars -------------------"

    ' Reports
    Private Const GeneralReportId As String = "UserReport1"

    ''' <summary>
    ''' Each report ID below is the key shared by ReportIdFromCaption, GetAllFields, GetTableName
    ''' and BuildFromClause, so a new report needs a matching case in each of them.
    ''' </summary>
    Private Const AddressReportId As String = "UserReport2"

    Private Const AccountReportId As String = "UserReport3"

    Private Const ProfileReportId As String = "UserReport4"

    Private Const TelephonesReportId As String = "UserReport5"

    Private Const OrganizationReportId As String = "UserReport6"

    Private Const MemberOfReportId As String = "UserReport7"

    Private Const ObjectReportId As String = "UserReport8"

    Private Const SecurityReportId As String = "UserReport9"

    Private Const AuditingReportId As String = "UserReport10"

    Private Const AdditionalAccountInfoReportId As String = "UserReport11"

    Private Const DeletedObjectsReportId As String = "UserReport12"

    ''' <summary>
    ''' This ID has a caption ("Insight Summary") and a table in GetTableName, but no case in
    ''' GetAllFields or BuildFromClause, so Query returns an empty string for it.
    ''' </summary>
    Private Const InsightReportId As String = "UserInsightReport"

    ''' <summary>
    ''' The caption for this ID contains a dash, which is why ReportIdFromCaption exempts "Dial-in"
    ''' from its dash-stripping step.
    ''' </summary>
    Private Const DialInReportId As String = "UserReport13"
    Private Const EffectivePsoReportId As String = "UserReport14"
    Private Const AdditionalAttributesReportId As String = "UserReport15"

    ' Filters
    Private Const LogSourceName As String = "User"

    ''' <summary>
    ''' LogSourceName is the only filter class name either filter getter returns, whatever report ID
    ''' is passed.
    ''' </summary>
    Private Const UsersContainerName As String = "users"

    ' Application file name
    Private Const EvrenoFileName As String = "EVRENOUser.ark"

    Private Const ReportVersion As Short = 1

    ''' <summary>
    ''' Set through AppPath, which also copies the value into EvrenoConstants.gstrAppPath.
    ''' </summary>
    Private _appBasePath As String
    Private _connectAsUser As String
    Private _domainName As String
    Private _connectAsPassword As String
    ''' <summary>
    ''' Together with _domainName, this is the filter value that BuildFromClause writes into every
    ''' WHERE clause, so set HostName before building any query.
    ''' </summary>
    Private _hostName As String
    ''' <summary>
    ''' Read and written only through ReportTypeSetting in this class.
    ''' </summary>
    Private _reportType As ReportTypeEnum

    Private _isSchemaLoaded As Boolean
    Const ObjectClassName As String = "User"
    Private _showHiddenFields As Boolean
    Private _showSystemFields As Boolean
    Private _targetHostName As String
    ''' <summary>
    ''' When true, Query takes its column order from _quickReportId rather than from the plain
    ''' GetAllFields order.
    ''' </summary>
    Private _isFromQuickReport As Boolean
    Private _quickReportId As String
    Private _appInstallFolder As String
#End Region
#Region "Public Properties ------------------------------"
    ''' <summary>
    ''' Stores the install folder as given; nothing in this class reads it.
    ''' </summary>
    Public Property AppInstallFolderPath() As String
        Get
            AppInstallFolderPath = _appInstallFolder
        End Get
        Set(ByVal Value As String)
            _appInstallFolder = Value
        End Set
    End Property
    ''' <summary>
    ''' Stored as given; BuildFromClause filters on _hostName, not on this value.
    ''' </summary>
    Public Property TargetHostName() As String
        Get
            TargetHostName = _targetHostName
        End Get
        Set(ByVal Value As String)
            _targetHostName = Value
        End Set
    End Property
    Public Property AppPath() As String
        Get
            AppPath = _appBasePath
        End Get
        Set(ByVal Value As String)
            _appBasePath = Value
            ' The value is also copied into EvrenoConstants.gstrAppPath. Writing _appBasePath
            ' directly would skip that copy and leave the two out of step.
            EvrenoConstants.gstrAppPath = Value
        End Set
    End Property
    ''' <summary>
    ''' Write-only; the value is only used as the [HostName] filter that BuildFromClause adds for
    ''' every known report.
    ''' </summary>
    Public WriteOnly Property HostName() As String
        Set(ByVal Value As String)
            _hostName = Value
        End Set
    End Property
    ''' <summary>
    ''' Write-only connection credential, kept as given.
    ''' </summary>
    Public WriteOnly Property ConnectAsPassword() As String
        Set(ByVal Value As String)
            _connectAsPassword = Value
        End Set
    End Property
    ''' <summary>
    ''' Write-only; used as the [DomainName] filter in BuildFromClause, except when the report type
    ''' is SAVED_INSIGHT_REPORT.
    ''' </summary>
    Public WriteOnly Property DomainName() As String
        Set(ByVal Value As String)
            _domainName = Value
        End Set
    End Property
    Public WriteOnly Property ConnectAsUser() As String
        Set(ByVal Value As String)
            _connectAsUser = Value
        End Set
    End Property

#End Region
#Region "Private Property  ------------------------------"
    ''' <summary>
    ''' Turns a tab caption into its report ID and returns an empty string when no case matches. The
    ''' match is exact and case-sensitive, so "general" yields an empty string.
    ''' </summary>
    Private ReadOnly Property ReportIdFromCaption(ByVal strCaption As String) As String
        ' To return report name based on Insight list selection
        Get
            Dim strTemp As String = String.Empty ' should return null string

            Dim strSelectedOption As String = Trim(strCaption)
            ' InStr returns the position of the dash, and any nonzero position counts as True.
            ' "Dial-in" is excluded because cutting at its own dash would leave "in", which
            ' matches nothing.
            If LCase(strSelectedOption) <> LCase("Dial-in") AndAlso InStr(strSelectedOption, "-") Then
                ' Extracting name only after '-' if exists
                strSelectedOption = Mid$(strSelectedOption, InStr(strSelectedOption, "-") + 1)
            End If
            Select Case strSelectedOption
                Case "General"
                    strTemp = GeneralReportId
                Case "Address"
                    strTemp = AddressReportId
                Case "Account"
                    strTemp = AccountReportId
                Case "Profile"
                    strTemp = ProfileReportId
                Case "Telephones"
                    strTemp = TelephonesReportId
                Case "Organization"
                    strTemp = OrganizationReportId
                Case "Member Of"
                    strTemp = MemberOfReportId
                Case "Object"
                    strTemp = ObjectReportId
                Case "Security"
                    strTemp = SecurityReportId
                Case "Auditing"
                    strTemp = AuditingReportId
                Case "Additional Account Info"
                    strTemp = AdditionalAccountInfoReportId
                Case "Deleted Objects"
                    strTemp = DeletedObjectsReportId
                Case "Insight Summary"
                    strTemp = InsightReportId
                Case "Dial-in"
                    strTemp = DialInReportId
                Case "Effective PSO"
                    strTemp = EffectivePsoReportId
                Case "Additional Attributes"
                    strTemp = AdditionalAttributesReportId
            End Select
            ReportIdFromCaption = strTemp
        End Get
    End Property

#End Region
#Region "User Report implementation"
#Region "Public Methods Definition"
    ''' <summary>
    ''' The report ID is ignored; the result is always a one-element array holding LogSourceName
    ''' ("User").
    ''' </summary>
    Public ReadOnly Property GetFilterClassName(ByVal strReportID As String) As String()
        Get
            ' Returns a string array containing a list of all Criteria classes available for User
            Dim strName(0) As String
            strName(0) = LogSourceName
            GetFilterClassName = CType(VB6.CopyArray(strName), String())
        End Get
    End Property
    ''' <summary>
    ''' Builds "caption;reportID" entries for the tab list. NONINSIGHTREPORTS and ALLREPORTS give 15
    ''' entries including Deleted Objects, while INSIGHTREPORTS gives 14 with Deleted Objects left
    ''' out. These three options are the only ones that fill the array.
    ''' </summary>
    Public ReadOnly Property GetTabNames(Optional ByVal ListOption As Short = ReportListOption.NONINSIGHTREPORTS) As String()
        Get
            ' Returns a string array containing a list of all Tabs available for User
            Dim strName() As String = Nothing
            Dim intIndex As Short
            Select Case ListOption
                Case ReportListOption.NONINSIGHTREPORTS, ReportListOption.ALLREPORTS
                    ReDim strName(14)
                    strName(0) = "General"
                    strName(1) = "Address"
                    strName(2) = "Account"
                    strName(3) = "Profile"
                    strName(4) = "Telephones"
                    strName(5) = "Organization"
                    strName(6) = "Member Of"
                    strName(7) = "Dial-in"
                    strName(8) = "Object"
                    strName(9) = "Security"
                    strName(10) = "Auditing"
                    strName(11) = "Additional Account Info"
                    strName(12) = "Effective PSO"
                    strName(13) = "Deleted Objects"
                    strName(14) = "Additional Attributes"

                ' The Insight list matches the list above except that "Deleted Objects" is
                ' dropped, so "Additional Attributes" moves up to index 13.
                Case ReportListOption.INSIGHTREPORTS
                    ReDim strName(13)

                    strName(0) = "General"
                    strName(1) = "Address"
                    strName(2) = "Account"
                    strName(3) = "Profile"
                    strName(4) = "Telephones"
                    strName(5) = "Organization"
                    strName(6) = "Member Of"
                    strName(7) = "Dial-in"
                    strName(8) = "Object"
                    strName(9) = "Security"
                    strName(10) = "Auditing"
                    strName(11) = "Additional Account Info"
                    strName(12) = "Effective PSO"
                    strName(13) = "Additional Attributes"
            End Select
            Dim strTemp As String
            ' Each caption is passed through ReportIdFromCaption. For example, index 0 becomes
            ' "General;UserReport1" and "Dial-in" becomes "Dial-in;UserReport13". The captions
            ' here must match the Select cases in ReportIdFromCaption exactly, or the entry ends
            ' with a bare ";".
            For intIndex = 0 To UBound(strName)
                strTemp = ReportIdFromCaption(Trim(strName(intIndex)))
                strName(intIndex) = strName(intIndex) & ";" & strTemp
            Next intIndex
            GetTabNames = CType(VB6.CopyArray(strName), String())
        End Get
    End Property

    ' Returns the filter class name based on the report ID
    Public ReadOnly Property GetPermissionsReportFilterClassName(ByVal strReportID As String) As String
        Get
            ' Returns "User" for every report ID.
            Dim strClassName As String = LogSourceName

            GetPermissionsReportFilterClassName = strClassName
        End Get
    End Property
    ''' <summary>
    ''' Returns the display column names for a report as an Object array, in the order used for the
    ''' SELECT clause. An unmatched ID, including the Insight ID, leaves the result Nothing. The
    ''' report type argument does not change the result.
    ''' </summary>
    Public ReadOnly Property GetAllFields(ByVal strReportID As String, Optional ByVal iReportType As Short = ReportTypeEnum.NONINSIGHT_REPORT) As Object
        Get
            ' Returns an array containing the field list to be selected from the data store

            Select Case strReportID

                ' Every list starts with Object Name, Object GUID and Object SID. Every list
                ' except Deleted Objects then adds the fully qualified domain name.
                Case GeneralReportId
                    GetAllFields = New Object() {"Object Name", "Object GUID", "Object SID", "Fully qualified domain name of object", "First Name", "Initials", "Last Name", "Display Name", "Description", "Employee ID", "Employee Number", "Office", "Telephone Number", "Phone Numbers (Others)", "E-mail", "Web Page", "Web Page Address (Others)"}

                Case AddressReportId
                    GetAllFields = New Object() {"Object Name", "Object GUID", "Object SID", "Fully qualified domain name of object", "Display Name", "Street", "PO Box", "City", "State/Province", "Zip/Postal Code", "Country/Region"}
                Case AccountReportId
                    GetAllFields = New Object() {"Object Name", "Object GUID", "Object SID", "Fully qualified domain name of object", "Display Name", "User logon name", "User logon name (pre-Windows 2000)", "Log On To", "Account is locked out", "User must change password at next logon", "User cannot change password", "Password never expires", "Store password using reversible encryption", "Account is disabled", "Smart card is required for interactive logon", "Account is trusted for delegation", "Account is sensitive and cannot be delegated", "Use DES encryption types for this account", "Do not require Kerberos preauthentication", "Account expires", "Account expiration date"}

                Case ProfileReportId
                    GetAllFields = New Object() {"Object Name", "Object GUID", "Object SID", "Fully qualified domain name of object", "Display Name", "Profile Path", "Logon Script", "Local Path", "Connect to"}

                Case TelephonesReportId
                    GetAllFields = New Object() {"Object Name", "Object GUID", "Object SID", "Fully qualified domain name of object", "Display Name", "Home", "Home Phone (Others)", "Pager", "Pager Number (Others)", "Mobile", "Mobile Number (Others)", "Fax", "Fax Number (Others)", "IP Phone", "IP Phone Number (Others)", "Notes"}

                Case OrganizationReportId
                    GetAllFields = New Object() {"Object Name", "Object GUID", "Object SID", "Fully qualified domain name of object", "Display Name", "Title", "Department", "Company", "Manager", "Direct Reports"}

                Case MemberOfReportId
                    GetAllFields = New Object() {"Object Name", "Object GUID", "Object SID", "Fully qualified domain name of object", "Member Of", "Membership Group GUID", "Membership Group SID", "Membership Group FQDN", "Primary group name"}
                Case ObjectReportId
                    GetAllFields = New Object() {"Object Name", "Object GUID", "Object SID", "Fully qualified domain name of object", "Object class", "Created", "Modified", "Original USN", "Current USN"}
                Case SecurityReportId
                    GetAllFields = New Object() {"Object Name", "Object GUID", "Object SID", "Fully qualified domain name of object", "Owner", "Name", "Type", "Permissions", "Inherited", "Apply To"}

                ' Uses the same column list as the Security report; only the table differs.
                Case AuditingReportId
                    GetAllFields = New Object() {"Object Name", "Object GUID", "Object SID", "Fully qualified domain name of object", "Owner", "Name", "Type", "Permissions", "Inherited", "Apply To"}

                Case AdditionalAccountInfoReportId
                    GetAllFields = New Object() {"Object Name", "Object GUID", "Object SID", "Fully qualified domain name of object", "Last Logon", "Password last set date", "Password expiration date", "Last Bad Logon"}
                Case DeletedObjectsReportId
                    GetAllFields = New Object() {"Object Name", "Object GUID", "Object SID", "Created", "Deleted", "Last known parent"}
                Case DialInReportId
                    GetAllFields = New Object() {"Object Name", "Object GUID", "Object SID", "Fully qualified domain name of object", "Remote Access Permission", "Callback Option"}

                Case EffectivePsoReportId
                    GetAllFields = New Object() {"Object Name", "Object GUID", "Object SID", "Fully qualified domain name of object", "Resultant PSO", "PSO Precedence", "PSO Description"}
                Case AdditionalAttributesReportId
                    GetAllFields = New Object() {"Object Name", "Object GUID", "Object SID", "Fully qualified domain name of object", "Employee ID", "Employee Number", "Employee Type", "Department Number", "Division", "Car License", "House Identifier", "Room Number", "Assistant", "Secretary"}
            End Select
        End Get
    End Property

    ' Function to call for any handling required on the SELECT clause
    Public ReadOnly Property Fields(ByVal strReportID As String, Optional ByVal strQuickReportID As String = "") As String
        Get
            'Formats each field name in brackets for the SELECT clause of the
            'requested report. Multiple field names will be separated by commas.
            'ACCEPTS: Requested report ID as a simple text string

            Dim strResult As String = ""
            ' Short is the loop type here, which limits a field list to the Short range; the
            ' longest list currently holds 21 names.
            Dim Index As Short
            Dim result As Short
            ' The list is typed as Object, so UBound and indexing below are late-bound and depend
            ' on Option Strict Off. GetAllFields always receives NONINSIGHT_REPORT here.
            Dim rptFields As Object = GetAllFields(strReportID, ReportTypeEnum.NONINSIGHT_REPORT)
            ' A quick report ID can reorder the columns before they are bracketed, which changes
            ' the column order of the SELECT clause.
            If Not String.IsNullOrEmpty(strQuickReportID) Then
                RearrangeQuickReportFields(rptFields, strQuickReportID)
            End If
            ' An unknown report ID gives Nothing, so Fields returns an empty string. Query treats
            ' that empty string as "no query".
            If Not IsNothing(rptFields) Then
                result = UBound(rptFields)
                For Index = 0 To result
                    strResult &= "[" & rptFields(Index) & "]"
                    ' A comma goes after every element except the last. For example, the Deleted
                    ' Objects report gives "[Object Name],[Object GUID],[Object
                    ' SID],[Created],[Deleted],[Last known parent]".
                    If Index < UBound(rptFields) Then
                        strResult &= ","
                    End If
                Next Index
            End If
            Fields = strResult
        End Get
    End Property
    ''' <summary>
    ''' Each listed quick report ID pairs one Account-report flag column with the "Log On To" column
    ''' and hands the pair to ReportDatabaseUtilities.RearrangeFields. The array is passed ByRef, so
    ''' whatever array the helper leaves becomes the caller's column list. IDs not listed leave the
    ''' order unchanged.
    ''' </summary>
    Private Sub RearrangeQuickReportFields(ByRef arrFields As Object(), ByVal strQuickReportID As String)
        ' Skips the call for a Nothing or empty list, which is what an unknown report ID produces.
        If Not arrFields Is Nothing AndAlso arrFields.Length > 0 Then
            Select Case strQuickReportID
                ' These column names exist only in the Account report's list, so these quick
                ' report IDs have an effect only when paired with AccountReportId.
                Case "QUReport001", "QUReport002"
                    ReportDatabaseUtilities.RearrangeFields(arrFields, "Account is disabled", "Log On To") 'rearrange so log on to where account is disabled is
                Case "QUReport004"
                    ReportDatabaseUtilities.RearrangeFields(arrFields, "Password never expires", "Log On To") 'rearrange so log on to where password never expires is
                Case "QUReport005"
                    ReportDatabaseUtilities.RearrangeFields(arrFields, "User must change password at next logon", "Log On To")

                Case "QUReport006"
                    ReportDatabaseUtilities.RearrangeFields(arrFields, "Account is locked out", "Log On To") 'rearrange so log on to where account is locked out
                Case "QUReport007", "QUReport008"
                    ReportDatabaseUtilities.RearrangeFields(arrFields, "Account expires", "Log On To") 'rearrange so log on to where account expires
                Case "QUReport009"
                    ReportDatabaseUtilities.RearrangeFields(arrFields, "Store password using reversible encryption", "Log On To")
                Case "QUReport010"
                    ReportDatabaseUtilities.RearrangeFields(arrFields, "Smart card is required for interactive logon", "Log On To")

                Case "QUReport011"
                    ReportDatabaseUtilities.RearrangeFields(arrFields, "Account is trusted for delegation", "Log On To")

                Case "QUReport012"
                    ReportDatabaseUtilities.RearrangeFields(arrFields, "Account is sensitive and cannot be delegated", "Log On To")

                Case "QUReport013"
                    ReportDatabaseUtilities.RearrangeFields(arrFields, "Use DES encryption types for this account", "Log On To")

                Case "QUReport014"
                    ReportDatabaseUtilities.RearrangeFields(arrFields, "Do not require Kerberos preauthentication", "Log On To")

            End Select
        End If
    End Sub

    ''' <summary>
    ''' Builds "Select" plus the plain column list plus the FROM/WHERE text, without the
    ''' quick-report reordering, the ORDER BY clause or the emptiness check that Query applies. An
    ''' unknown ID therefore yields just "Select ".
    ''' </summary>
    Public ReadOnly Property DefaultQuery(ByVal strReportID As String, Optional ByVal iReportType As Short = ReportTypeEnum.NONINSIGHT_REPORT) As String
        Get
            ' Returns a string containing the default query for initial population of the
            ' datagrid. This is a query against all fields in the datastore.

            Dim LocalQuery As String = String.Empty

            LocalQuery = "Select " & Fields((strReportID), "") & BuildFromClause(strReportID, iReportType)
            DefaultQuery = LocalQuery
        End Get
    End Property

    ''' <summary>
    ''' Maps a report ID to a one-element table-name array. It includes tblUserInsight for the
    ''' Insight ID. An unmatched ID returns one element that holds Nothing.
    ''' </summary>
    Public ReadOnly Property GetTableName(ByVal strReportID As String) As String()
        Get
            Dim strName(0) As String
            Select Case strReportID
                Case GeneralReportId
                    strName(0) = "tblUserGeneral"
                Case AddressReportId
                    strName(0) = "tblUserAddress"
                Case AccountReportId
                    strName(0) = "tblUserAccount"
                Case ProfileReportId
                    strName(0) = "tblUserProfile"
                Case TelephonesReportId
                    strName(0) = "tblUserTelephones"
                Case OrganizationReportId
                    strName(0) = "tblUserOrganization"
                Case MemberOfReportId
                    strName(0) = "tblUserMemberOf"
                Case ObjectReportId
                    strName(0) = "tblUserObject"
                Case SecurityReportId
                    strName(0) = "tblUserSecurity"
                Case AuditingReportId
                    strName(0) = "tblUserAuditing"
                Case AdditionalAccountInfoReportId
                    strName(0) = "tblUserAdditionalAcctInfo"
                Case DeletedObjectsReportId
                    strName(0) = "tblUserDeletedObjects"
                Case InsightReportId
                    strName(0) = "tblUserInsight"
                Case DialInReportId
                    strName(0) = "tblUserDialIn"
                Case EffectivePsoReportId
                    strName(0) = "tblUserEffectivePSO"
                Case AdditionalAttributesReportId
                    strName(0) = "tblAdditionalAttributes"

            End Select
            GetTableName = CType(VB6.CopyArray(strName), String())
        End Get
    End Property

#End Region
#Region "Private Methods Definition"

    ' Returns the non-fully qualified part of the query string
    Private Function BuildFromClause(ByVal strReportID As String, Optional ByVal iReportType As Short = ReportTypeEnum.NONINSIGHT_REPORT) As String
        'OUTPUT: Returns the passed report ID's FROM and WHERE clause as a simple character
        '        string.

        Dim sTempBaseSQL As String = ""
        ' Each case begins with a space because the text is appended directly after the bracketed
        ' column list. Every known report filters on [HostName] using _hostName.
        Select Case strReportID
            Case GeneralReportId
                sTempBaseSQL = " From tblUserGeneral where [HostName] = " & ReportDatabaseUtilities.Quotes(_hostName)
            Case AddressReportId
                sTempBaseSQL = " From tblUserAddress where [HostName] = " & ReportDatabaseUtilities.Quotes(_hostName)
            Case AccountReportId
                sTempBaseSQL = " From tblUserAccount where [HostName] = " & ReportDatabaseUtilities.Quotes(_hostName)
            Case ProfileReportId
                sTempBaseSQL = " From tblUserProfile where [HostName] = " & ReportDatabaseUtilities.Quotes(_hostName)
            Case TelephonesReportId
                sTempBaseSQL = " From tblUserTelephones where [HostName] = " & ReportDatabaseUtilities.Quotes(_hostName)
            Case OrganizationReportId
                sTempBaseSQL = " From tblUserOrganization where [HostName] = " & ReportDatabaseUtilities.Quotes(_hostName)
            Case MemberOfReportId
                sTempBaseSQL = " From tblUserMemberOf where [HostName] = " & ReportDatabaseUtilities.Quotes(_hostName)
            Case ObjectReportId
                sTempBaseSQL = " From tblUserObject where [HostName] = " & ReportDatabaseUtilities.Quotes(_hostName)
            Case SecurityReportId
                sTempBaseSQL = " From tblUserSecurity where [HostName] = " & ReportDatabaseUtilities.Quotes(_hostName)
            Case AuditingReportId
                sTempBaseSQL = " From tblUserAuditing where [HostName] = " & ReportDatabaseUtilities.Quotes(_hostName)
            Case AdditionalAccountInfoReportId
                ' From this report on, the table names are bracketed, which the database accepts
                ' the same way as the unbracketed names above.
                sTempBaseSQL = " From [tblUserAdditionalAcctInfo] where [HostName] = " & ReportDatabaseUtilities.Quotes(_hostName)
            Case DeletedObjectsReportId
                sTempBaseSQL = " From [tblUserDeletedObjects] where [HostName] = " & ReportDatabaseUtilities.Quotes(_hostName)
            Case DialInReportId
                sTempBaseSQL = " From [tblUserDialIn] where [HostName] = " & ReportDatabaseUtilities.Quotes(_hostName)
            Case EffectivePsoReportId
                sTempBaseSQL = " From [tblUserEffectivePSO] where [HostName] = " & ReportDatabaseUtilities.Quotes(_hostName)
            Case AdditionalAttributesReportId
                sTempBaseSQL = " From [tblAdditionalAttributes] where [HostName] = " & ReportDatabaseUtilities.Quotes(_hostName)
        End Select
        ' The emptiness check keeps an unknown ID from producing a lone " AND ..." fragment. Saved
        ' Insight reports skip the domain filter, so they are filtered by host only. For example,
        ' General with host H and domain D becomes " From tblUserGeneral where [HostName] =
        ' <quoted H> AND [DomainName] = <quoted D>".
        If Not ReportDatabaseUtilities.ISEmpty(sTempBaseSQL) AndAlso Not iReportType = ReportTypeEnum.SAVED_INSIGHT_REPORT Then
            sTempBaseSQL = sTempBaseSQL & " AND [DomainName] = " & ReportDatabaseUtilities.Quotes(_domainName)
        End If

        BuildFromClause = sTempBaseSQL
    End Function

    ''' <summary>
    ''' Only the Security and Auditing reports are sorted, first by object name and then by the Name
    ''' column that both of their field lists contain. Other reports get an empty string and keep
    ''' the database's row order. The leading space is needed because the clause is appended to the
    ''' WHERE text.
    ''' </summary>
    Private Function BuildOrderByClause(ByVal strReportID As String) As String
        Dim strOrderByField As String = String.Empty
        Select Case strReportID
            Case SecurityReportId, AuditingReportId
                strOrderByField = " ORDER BY [OBJECT NAME], [NAME]"
        End Select
        BuildOrderByClause = strOrderByField
    End Function
#End Region
#Region "User Fully Qualified Property"
    ''' <summary>
    ''' Builds the full SQL text for a report from the quick-report-aware column list, the
    ''' FROM/WHERE clause and the ORDER BY clause. IsFromQuickReport and QuickReportID must be set
    ''' before this is read.
    ''' </summary>
    Public ReadOnly Property Query(ByVal strReportID As String, Optional ByVal iReportType As Short = ReportTypeEnum.NONINSIGHT_REPORT) As String
        Get
            Dim strSQL As String = String.Empty
            Dim strFields As String
            Dim strFromWhereClause As String
            Dim strOrderByClause As String
            ' _quickReportId is used only when the flag is true; setting QuickReportID alone
            ' changes nothing.
            If _isFromQuickReport Then
                'First check if its a quick report, if it is, get the fields and formats from the quick report format
                strFields = Fields(strReportID, _quickReportId)
            Else
                strFields = Fields(strReportID)
            End If
            strFromWhereClause = BuildFromClause(strReportID, iReportType)
            strOrderByClause = BuildOrderByClause(strReportID)
            ' Both parts are plain strings that are already computed, so the non-short-circuit And
            ' has no side effects. If either part is empty, such as for the Insight ID or an
            ' unknown ID, Query returns an empty string instead of partial SQL.
            If Not ReportDatabaseUtilities.ISEmpty(strFields) And (Not ReportDatabaseUtilities.ISEmpty(strFromWhereClause)) Then
                strSQL = "Select " & strFields & strFromWhereClause & strOrderByClause
            End If
            Query = strSQL

        End Get
    End Property
#End Region
#Region "Insight related functions"
    ''' <summary>
    ''' Returns "Insight Summary;UserInsightReport", in the same caption;ID format that GetTabNames
    ''' produces, so callers can split both lists the same way.
    ''' </summary>
    Public ReadOnly Property GetInsightReportName() As String
        Get
            Dim strInsightReportName As String
            Dim strReportCaption As String = "Insight Summary"

            Dim strReportID As String
            strReportID = Me.ReportIdFromCaption(strReportCaption)
            strInsightReportName = strReportCaption & ";" & strReportID

            GetInsightReportName = strInsightReportName

        End Get
    End Property
    ''' <summary>
    ''' Private wrapper around _showHiddenFields; nothing in this class reads it.
    ''' </summary>
    Private Property ShowHiddenFieldsSetting() As Boolean
        Get

            Return _showHiddenFields
        End Get
        Set(ByVal Value As Boolean)
            _showHiddenFields = Value
        End Set
    End Property
    ''' <summary>
    ''' Private wrapper around _showSystemFields, kept apart from the hidden-field setting.
    ''' </summary>
    Private Property ShowSystemFieldsSetting() As Boolean
        Get

            Return _showSystemFields
        End Get
        Set(ByVal Value As Boolean)
            _showSystemFields = Value
        End Set
    End Property

    ''' <summary>
    ''' Holds the report type as a ReportTypeEnum. Query and BuildFromClause take the type as an
    ''' argument rather than reading this value.
    ''' </summary>
    Private Property ReportTypeSetting() As ReportTypeEnum
        Get
            Return _reportType
        End Get
        Set(value As ReportTypeEnum)
            _reportType = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Must be set before Query is read so that Fields applies the quick-report column order.
    ''' </summary>
    Public Property IsFromQuickReport As Boolean
        Get
            Return _isFromQuickReport
        End Get
        Set(value As Boolean)
            _isFromQuickReport = value
        End Set
    End Property
    ''' <summary>
    ''' Matched against the QUReport cases in RearrangeQuickReportFields; an ID not listed there
    ''' leaves the column order unchanged.
    ''' </summary>
    Public Property QuickReportID As String
        Get
            Return _quickReportId
        End Get
        Set(value As String)
            _quickReportId = value
        End Set
    End Property
#Region "+"
    ''' <summary>
    ''' Private flag backed by _isSchemaLoaded; nothing shown here sets or reads it.
    ''' </summary>
    Private Property IsSchemaLoadedFlag() As Boolean
        Get
            Return _isSchemaLoaded
        End Get
        Set(value As Boolean)
            _isSchemaLoaded = value
        End Set
    End Property
#End Region

#End Region

End Class
