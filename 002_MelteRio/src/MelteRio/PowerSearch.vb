' Builds a permissions report for directory objects by reading each object's access rules, keeping
' those that pass the Allow/Deny, account-selection and account-state filters, and turning them
' into SingleObjectReport rows named after the user's selected permissions or upper-case GUID
' keys. A separate delegated path ORs bits into a per-account mask for recognised rule patterns,
' and AddData writes task rows from it. GetAccountStatus and GetGroupMemberShip supply account
' status and group membership, cached by SID in two dictionaries. Connection values come from the
' constructor. The option properties must be set before rules are evaluated, because the filters
' read their backing fields directly.
Imports System.DirectoryServices
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports EVRENOManager60
Imports ActiveDirectory

Namespace MelteRio
Partial Public Class PowerSearch
    Implements Support.Common.IPowerSearchAccountsSelection, DirectoryConstants.IDomainControllerList

    ''' <summary>
    ''' Passed as the source name to WriteToLog and SetErrorInfo, so log lines and error rows
    ''' produced by these methods can be traced back to this class.
    ''' </summary>
    Private Const ms_C_CONST_MODULENAME_CONST As String = "EVRENODataCOM.PowerSearch"
    ''' <summary>
    ''' LDAP provider access, Ex: LDAP:////rootDSE
    ''' </summary>
    Private mstrDefaultNamingContext As String = Nothing
    ''' <summary>
    ''' field which stores the outfile data base path
    ''' </summary>
    Private mstrDataBasePath As String
    ''' <summary>
    ''' Whether the report collection was cancelled by the user
    ''' </summary>
    Private mblnIsCancelled As Boolean
    Private mstrHostName As String
    ''' <summary>
    ''' User Account Name which is using for connecting to the Domain
    ''' </summary>
    Private mstrUserAccountName As String
    ''' <summary>
    ''' User account password
    ''' </summary>
    Private mstrUserPassword As String
    ''' <summary>
    ''' DC Name
    ''' </summary>
    Private mstrDCName As String
    ''' <summary>
    ''' Written into the DomainName column of every row that mFillDataToDDB and AddData add, and
    ''' passed to the helper that updates the report's collection status.
    ''' </summary>
    Private mstrDomainName As String
    Private mstrReportName As String
    Private mstrReportID As String
    ''' <summary>
    ''' Table that error rows are recorded against through SetErrorInfo; ReportTableName reads and
    ''' writes the same field.
    ''' </summary>
    Private mstrTableName As String
    ''' <summary>
    ''' Flat list of permission keys, rebuilt by mGetPermissionName whenever SelectedPermissions is
    ''' assigned.
    ''' </summary>
    Private mlstPermission As List(Of String)
    Private mlstPermissionType As List(Of String)
    ''' <summary>
    ''' Held as Object and used through late binding: mGetPermissionName enumerates it and reads
    ''' colPermissionDetails from each element, so whatever is assigned must expose that member.
    ''' </summary>
    Private mobjSelectedPermissions As Object
    Private mobjSearchInfo As Object
    ''' <summary>
    ''' Compared by CheckRuleFilters with AccessControlType.ToString, so its entries must be the
    ''' enumeration names "Allow" and/or "Deny". Whenever the permission check is enabled, a rule
    ''' whose type is not listed is rejected.
    ''' </summary>
    Private mlstSelAceType As List(Of String) = Nothing
    ''' <summary>
    ''' Declared WithEvents so that objProcessingDlg_onReportCollectionCanceled is attached to the
    ''' controller that CollectData creates.
    ''' </summary>
    Friend WithEvents objProcessingDlg As SimpleReportProgressController
    Private BGWarkadd As System.ComponentModel.BackgroundWorker
    Private mProcessInfo As ProcessDetailInfo
    Private mInactiveSince As Int64
    Private mCreatedSince As Int64
    Private mInheritanceFilter As DirectoryConstants.InheritanceFilter
    ''' <summary>
    ''' Whether specifically assigned permissions are included
    ''' </summary>
    Private mblnAssigned As Boolean = False
    ''' <summary>
    ''' Whether inherited permissions are included
    ''' </summary>
    Private mblnInherited As Boolean = False
    ''' <summary>
    ''' Raw value behind PermissionAssignment; values other than -1, 0 and 1 are stored but leave
    ''' both include flags as they were.
    ''' </summary>
    Private mintPermAssignment As Short
    Private mstrAppPath As String
    Private mstrAppInstallFolderPath As String
    ''' <summary>
    ''' Permission level, 1 member level access, 2 child object level access, 0 member level &amp; child object level access
    ''' </summary>
    Private mshrPermissionLevel As Int16
    ''' <summary>
    ''' Late-bound collection that CheckRuleFilters queries with ContainsKey, using the trustee's
    ''' SID string, and only when the selection type is SpecificAccounts.
    ''' </summary>
    Private mobjAccountsInfo As Object
    ''' <summary>
    ''' When True, rows are written without an Other Permissions value and AddData writes only
    ''' standard-right rows. When False, rows are multiplied by the rejected or extended permission
    ''' names.
    ''' </summary>
    Private mblnIsExactMatchForPermissions As Boolean
    Private mstrPermissionType As String
    ''' <summary>
    ''' Raised by the PermissionType setter when the type equals "Common Tasks"; assigning another
    ''' type later does not lower it again.
    ''' </summary>
    Private mblnIsCommonTasks As Boolean
    ''' <summary>
    ''' When True, a Full Control or generic rule is reported as such instead of being broken down
    ''' into its parts. The generic fallback rows from FillSpecialPermissionFromGenericWay are also
    ''' suppressed, since each call to it is guarded by this flag being False.
    ''' </summary>
    Private mblnShowSpecific As Boolean = True
    Private mobjAccountSelectionType As Support.Common.AccountsSelectionEnum
    ''' <summary>
    ''' Bit mask of account states to keep. IsAccountIncluded accepts every account when it is 0;
    ''' otherwise it tests only the low four bits against the account's state mask.
    ''' </summary>
    Private mintAccountsFilter As Integer
    Private mblnIncludeGroupsMembership As Boolean
    Private mblnExcludeBuiltInSecPrincipal As Boolean
    ''' <summary>
    ''' Holds the duration unit exposed as InactiveAccountDenomination; InactiveDateTime chooses
    ''' between day, week, month and year arithmetic from it.
    ''' </summary>
    Private mintInactiveDays As Int32
    Private mintInactiveAccountDuration As Int32
    ''' <summary>
    ''' Left at the Date default until InactiveDateTime first runs. That default is earlier than
    ''' DateTime.FromFileTime(0), which is how the getter tells that no threshold has been computed
    ''' yet.
    ''' </summary>
    Private mobjInactiveDateTime As Date
    ''' <summary>
    ''' Lazy caches filled on the first read of BuiltinSecurityPrincipals, DomainControllersList and
    ''' WellKnownSecurityPrincipals. Once a non-null value is stored, it is not refreshed for the
    ''' life of the object.
    ''' </summary>
    Private mlstBuiltInSecPrincipals As List(Of String)
    Private mstrDCList() As String
    Private mlstWellKnownSecPrincipals As List(Of String)
    ''' <summary>
    ''' Cached account status values
    ''' </summary>
    Private mobjColCachedADsPath As New Dictionary(Of String, Object)
    ''' <summary>
    ''' Second cache keyed by SID, filled by GetAdditionalReports and also holding Memberof.
    ''' GetAccountStatus and GetGroupMemberShip consult it before any other source, so the first row
    ''' written for a SID decides what later rows reuse.
    ''' </summary>
    Private mobjColCachedDelegTask As New Dictionary(Of String, Object)
    ''' <summary>
    ''' Start index into the report list being built. SetOtherPermissions uses it to touch only
    ''' reports added since its last call, and CheckBasicPermissions and GeneralPermissionCheck
    ''' reset it to 0 when they start a new list.
    ''' </summary>
    Private mintCombinedCount As Int32 = 0

    Public Property ShowSpecific() As Boolean
        Get
            Return mblnShowSpecific
        End Get
        Set(ByVal value As Boolean)
            mblnShowSpecific = value
        End Set
    End Property

    Public Property PermissionType() As String
        Get
            Return mstrPermissionType
        End Get
        Set(ByVal value As String)
            mstrPermissionType = value
            ' The comparison is case-sensitive, so a differently cased value such as "common
            ' tasks" leaves mblnIsCommonTasks unchanged.
            If String.Compare(mstrPermissionType, "Common Tasks") = 0 Then
                mblnIsCommonTasks = True
            End If
        End Set
    End Property

    Public Property IsExactMatchForPermissions() As Boolean
        Get
            Return mblnIsExactMatchForPermissions
        End Get
        Set(ByVal value As Boolean)
            mblnIsExactMatchForPermissions = value
        End Set
    End Property

    Public Property AccountsInfo() As Object
        Get
            Return mobjAccountsInfo
        End Get
        Set(ByVal value As Object)
            mobjAccountsInfo = value
        End Set
    End Property

    Public Property AppInstallFolderPath() As String
        Get
            Return mstrAppInstallFolderPath
        End Get
        Set(ByVal value As String)
            mstrAppInstallFolderPath = value
        End Set
    End Property

    ''' <summary>
    ''' Gets the path of the application
    ''' </summary>
    ''' <returns>Returns the path</returns>
    Public Property AppPath() As String
        Get
            Return mstrAppPath
        End Get
        Set(ByVal value As String)
            mstrAppPath = value
            ' Also publishes the path through the shared DirectoryConstants.gstrAppPath, so the
            ' last instance to set it determines what any code reading that global sees.
            DirectoryConstants.gstrAppPath = value
        End Set
    End Property

    ''' <summary>
    ''' The reportid is a system assigned unique id, for each report.
    ''' </summary>
    Public Property ReportID() As String
        Get
            Return mstrReportID
        End Get
        Set(ByVal Value As String)
            mstrReportID = Value
        End Set
    End Property

    Public Property ReportTableName() As String
        Get
            Return mstrTableName
        End Get
        Set(ByVal Value As String)
            mstrTableName = Value
        End Set
    End Property

    ''' <summary>
    ''' The database path property will have the file path in concat with datbasename
    ''' </summary>
    Public Property DataBasePath() As String
        Get
            Return mstrDataBasePath
        End Get
        Set(ByVal Value As String)
            mstrDataBasePath = Value
        End Set
    End Property

    ''' <summary>
    ''' The reportname is a user readable name, visible to user in grid (Reports Name column).
    ''' </summary>
    Public Property ReportName() As String
        Get
            Return mstrReportName
        End Get
        Set(ByVal Value As String)
            mstrReportName = Value
        End Set
    End Property

    ''' <summary>
    ''' Selected permissions by the user through which report will be produced
    ''' </summary>
    Public Property SelectedPermissions() As Object
        Get
            Return mobjSelectedPermissions
        End Get
        Set(ByVal value As Object)
            mobjSelectedPermissions = value
            ' Rebuilds mlstPermission from the new selection straight away. Because
            ' mGetPermissionName enumerates the value, assigning Nothing leaves nothing to
            ' enumerate and raises an exception inside this setter.
            mGetPermissionName(mlstPermission)
        End Set
    End Property

    ''' <summary>
    ''' Value holding the selection of the user on Search Info screen
    ''' </summary>
    Public Property SearchInfo() As Object
        Get
            Return mobjSearchInfo
        End Get
        Set(ByVal value As Object)
            mobjSearchInfo = value
        End Set
    End Property

    ''' <summary>
    ''' Allowed / Denied
    ''' </summary>
    Public Property SelectedAceType() As List(Of String)
        Get
            Return mlstSelAceType
        End Get
        Set(ByVal value As List(Of String))
            mlstSelAceType = value
        End Set
    End Property

    ''' <summary>
    ''' Searches schema path for specified DN
    ''' </summary>
    Private Property ADsPath() As String
        Get
            ' Returns the naming context only when GetSchemaPathForDN reports success.
            ' GetAdditionalReports reads this property for each schema lookup of an inherited
            ' object type, so the helper is called again on every such read.
            If DirectoryUtilities.GetSchemaPathForDN(mstrDefaultNamingContext, _
                                                     mstrDCName, _
                                                     mstrUserAccountName, _
                                                     mstrUserPassword) = True Then
                Return mstrDefaultNamingContext
            End If
        End Get
        Set(ByVal Value As String)
            ' The setter stores the value with no check; only the getter contacts the directory.
            mstrDefaultNamingContext = Value
        End Set
    End Property

    ''' <summary>
    ''' -1: inherited permissions only; 0: specifically assigned permissions only; 1: all permissions
    ''' </summary>
    Public Property PermissionAssignment() As Short
        Get
            Return mintPermAssignment
        End Get
        Set(ByVal value As Short)
            mintPermAssignment = value
            ' Example: assigning -1 gives inherited True and assigned False, so GetRules returns
            ' inherited rules only; assigning 1 returns both kinds, and 0 returns explicitly
            ' assigned rules only.
            If mintPermAssignment = -1 Then
                mblnInherited = True
                mblnAssigned = False
            ElseIf mintPermAssignment = 0 Then
                mblnAssigned = True
                mblnInherited = False
            ElseIf mintPermAssignment = 1 Then
                mblnAssigned = True
                mblnInherited = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets / Sets whether AD accounts needs to be processed
    ''' </summary>
    Public Property AccountSelectionType() As Support.Common.AccountsSelectionEnum Implements Support.Common.IPowerSearchAccountsSelection.AccountSelectionType
        Get
            Return mobjAccountSelectionType
        End Get
        Set(ByVal value As Support.Common.AccountsSelectionEnum)
            mobjAccountSelectionType = value
        End Set
    End Property

    ''' <summary>
    ''' Gets / Sets type of AD account filter
    ''' </summary>
    Public Property AccountsFilter() As Integer Implements Support.Common.IPowerSearchAccountsSelection.AccountsFilter
        Get
            Return mintAccountsFilter
        End Get
        Set(ByVal value As Integer)
            mintAccountsFilter = value
        End Set
    End Property

    ''' <summary>
    ''' Gets / Sets whether group membership for accounts needs to be included
    ''' </summary>
    Public Property IncludeGroupMembership() As Boolean Implements Support.Common.IPowerSearchAccountsSelection.IncludeGroupMembership
        Get
            Return mblnIncludeGroupsMembership
        End Get
        Set(ByVal value As Boolean)
            mblnIncludeGroupsMembership = value
        End Set
    End Property

    ''' <summary>
    ''' Gets / Sets whether built-in security principles needs to be excluded
    ''' </summary>
    Public Property ExcludeBuiltinSecurityPrincipals() As Boolean Implements Support.Common.IPowerSearchAccountsSelection.ExcludeBuiltinSecurityPrincipals
        Get
            Return mblnExcludeBuiltInSecPrincipal
        End Get
        Set(ByVal value As Boolean)
            mblnExcludeBuiltInSecPrincipal = value
        End Set
    End Property

    ''' <summary>
    ''' Gets / Sets denomination of duration, for accounts inactive since
    ''' </summary>
    Public Property InactiveAccountDenomination() As Support.Common.DurationEnum Implements Support.Common.IPowerSearchAccountsSelection.InactiveAccountDenomination
        Get
            Return mintInactiveDays
        End Get
        Set(ByVal value As Support.Common.DurationEnum)
            mintInactiveDays = value
        End Set
    End Property

    ''' <summary>
    ''' Gets / Sets accounts inactive duration
    ''' </summary>
    Public Property InactiveAccountDuration() As Int32 Implements Support.Common.IPowerSearchAccountsSelection.InactiveAccountDuration
        Get
            Return mintInactiveAccountDuration
        End Get
        Set(ByVal value As Int32)
            mintInactiveAccountDuration = value
        End Set
    End Property

    ''' <summary>
    ''' Gets inactivity date
    ''' </summary>
    Private ReadOnly Property InactiveDateTime() As Date
        Get
            ' A threshold on or after the epoch, including the epoch itself stored after an
            ' overflow, is returned as cached. Later reads therefore do not recompute it, even if
            ' InactiveAccountDuration or the unit changes afterwards.
            If mobjInactiveDateTime >= DateTime.FromFileTime(0) Then
                Return mobjInactiveDateTime
            End If

            Try
                ' Example: unit Weeks with duration 2 gives today minus 14 days. A unit outside
                ' the four cases leaves the Date default in place, so the next read computes
                ' again.
                Select Case InactiveAccountDenomination
                    Case Support.Common.DurationEnum.Days
                        mobjInactiveDateTime = Today.AddDays(-InactiveAccountDuration)
                    Case Support.Common.DurationEnum.Weeks
                        mobjInactiveDateTime = Today.AddDays(-(7 * InactiveAccountDuration))
                    Case Support.Common.DurationEnum.Months
                        mobjInactiveDateTime = Today.AddMonths(-InactiveAccountDuration)
                    Case Support.Common.DurationEnum.Years
                        mobjInactiveDateTime = Today.AddYears(-InactiveAccountDuration)
                End Select
            Catch ex As ArgumentOutOfRangeException
                ' A duration that would move the date outside the range of Date throws
                ' ArgumentOutOfRangeException. The epoch is stored instead, which also marks the
                ' value as computed for later reads.
                mobjInactiveDateTime = DateTime.FromFileTime(0)
            End Try
            Return mobjInactiveDateTime
        End Get
    End Property

    ''' <summary>
    ''' Get string list containing built-in security principals
    ''' </summary>
    Public ReadOnly Property BuiltinSecurityPrincipals() As List(Of String)
        Get
            ' Fetched with the constructor's DC and credentials, in both representations. A
            ' Nothing result is not cached, so the helper is called again on the next read.
            If mlstBuiltInSecPrincipals Is Nothing Then
                mlstBuiltInSecPrincipals = DirectoryServiceUtilities.GetBuiltinSecurityPrincipals(mstrDCName, mstrUserAccountName, mstrUserPassword, Support.Common.DirectoryObjectRepresentation.Both)
            End If
            Return mlstBuiltInSecPrincipals
        End Get
    End Property

    ''' <summary>
    ''' Get list of domain controllers for the authenticated DC
    ''' </summary>
    Public ReadOnly Property DomainControllersList() As String() Implements DirectoryConstants.IDomainControllerList.DomainControllersList
        Get
            ' When the helper reports failure, the field is set back to Nothing, so this getter
            ' returns Nothing and the next read tries again. GetAccountStatus hands the result to
            ' each live status checker.
            If mstrDCList Is Nothing AndAlso Not DirectoryServiceUtilities.GetDCsForAuthenticatedDC(mstrDCName, mstrUserAccountName, mstrUserPassword, mstrDCList, Support.Common.DCEnumerationLocation.DefaultNamingContext, True) Then
                mstrDCList = Nothing
            End If
            Return mstrDCList
        End Get
    End Property

    ''' <summary>
    ''' Get string list containing well known security principals
    ''' </summary>
    Public ReadOnly Property WellKnownSecurityPrincipals() As List(Of String)
        Get
            ' Same lazy pattern as BuiltinSecurityPrincipals. GetAccountStatus tests SIDs against
            ' this list, so the list must hold SID strings for that branch to match.
            If mlstWellKnownSecPrincipals Is Nothing Then
                mlstWellKnownSecPrincipals = DirectoryServiceUtilities.GetWellKnownSecurityPrincipals(mstrDCName, mstrUserAccountName, mstrUserPassword, Support.Common.DirectoryObjectRepresentation.Both)
            End If
            Return mlstWellKnownSecPrincipals
        End Get
    End Property

    ''' <summary>
    ''' Only the connection values are set here. Report options, paths and the permission selection
    ''' arrive through properties and must be assigned before rules are evaluated.
    ''' </summary>
    Public Sub New(ByVal DCName As String, _
                   ByVal DomainName As String, _
                   ByVal UserName As String, _
                   ByVal Password As String)
        mstrDCName = DCName
        mstrDomainName = DomainName
        mstrUserAccountName = UserName
        mstrUserPassword = Password
    End Sub

    Public Function CollectData(ByRef strCollectionStatus As String, _
                                ByRef lngWndHandle As Integer, _
                                ByVal blnRefreshData As Boolean, _
                                ByVal IsScheduleMode As Boolean) As Boolean
        ' Each call builds a fresh progress controller and dialog and hands the controller this
        ' object as its data collector. The cancel button is hidden and disabled before the dialog
        ' is shown.
        objProcessingDlg = New SimpleReportProgressController()

        Dim objProgressDialog As New ProgressDialog2()
        objProcessingDlg.ProgressDialog = objProgressDialog
        objProcessingDlg.DataCollectorObject = Me
        objProcessingDlg.ShowCancelButton(False)
        objProcessingDlg.CancelButtonEnabled = False
        objProcessingDlg.ShowDialog(False)
    End Function

    '''*****************************************************************
    ''' <summary>
    ''' Changes the collection Status to "C"
    ''' </summary>
    '''*****************************************************************
    Private Sub SetReportCollectionStatus()
        ' Passes the status code "C" for this report's table to the shared helper; the
        ' cancellation handler calls this method.
        DirectoryUtilities.SetReportCollectionStatusForPowerSearch(mstrDomainName, mstrDCName, DataBasePath, ReportTableName, "C")
    End Sub

    '''*****************************************************************
    ''' <summary>
    ''' Returns Authorization rules 
    ''' </summary>
    ''' <param name="searchResultEntry">Search Result Entry for which rules needs to be fetched</param>
    ''' <returns>Authorization rules</returns>
    '''*****************************************************************
    Private Function GetRules(ByVal searchResultEntry As DirectoryEntry) As AuthorizationRuleCollection
        Dim objRules As AuthorizationRuleCollection
        Dim dsSecurity As ActiveDirectorySecurity = Nothing
        objRules = Nothing
        Try
            ' GetObjectSecurity reads the object's security descriptor. A Nothing result is
            ' treated as lack of access and recorded as an error row naming the connecting
            ' account, or the current Windows user when no account was given.
            dsSecurity = searchResultEntry.GetObjectSecurity()
            If Not dsSecurity Is Nothing Then
                ' Passing NTAccount asks the framework to translate each rule's identity to an
                ' account name. Identities it cannot translate come back as SecurityIdentifier,
                ' which GetAdditionalReports and mGetDelegatedKey handle in separate branches.
                objRules = dsSecurity.GetAccessRules(mblnAssigned, mblnInherited, GetType(NTAccount))
            ElseIf String.IsNullOrEmpty(mstrUserAccountName) Then
                DirectoryUtilities.SetErrorInfo(mstrDataBasePath, mstrDCName, mstrDCName, mstrTableName, "Access denied", 0, My.User.Name & " doesn't have permission to view or edit the current permission settings for " & searchResultEntry.Name, ms_C_CONST_MODULENAME_CONST, "Get Rules")
            Else
                DirectoryUtilities.SetErrorInfo(mstrDataBasePath, mstrDCName, mstrDCName, mstrTableName, "Access denied", 0, mstrUserAccountName & " doesn't have permission to view or edit the current permission settings for " & searchResultEntry.Name, ms_C_CONST_MODULENAME_CONST, "Get Rules")
            End If
            dsSecurity = Nothing
            Return objRules
        Catch objException As Exception
            dsSecurity = Nothing
            ' Any exception is logged and Nothing is returned. Callers therefore get Nothing both
            ' for an access failure, after its error row is written, and for an unexpected error.
            DirectoryUtilities.WriteToLog(Err.Number, objException.Message, ms_C_CONST_MODULENAME_CONST, "GetRules")
            Return Nothing
        End Try
    End Function

    '''*****************************************************************
    ''' <summary>
    ''' Checks for the basic permissions including Full control
    ''' </summary>
    ''' <param name="objPermissionDetails">Additional information</param>
    ''' <param name="objAuthorizationRuleCollection">Authorized rules</param>
    ''' <param name="strHasParent"></param>
    ''' <remarks>This function checks for the each permission type of Directory entry can possess</remarks>
    '''*****************************************************************
    Private Function CheckBasicPermissions(ByVal objPermissionDetails As Object, _
                                           ByVal objAuthorizationRuleCollection As AuthorizationRuleCollection, _
                                           ByVal strHasParent As String) As List(Of SingleObjectReport)
        ' Turns each filtered rule into report rows. A rule with no object GUID is matched against
        ' the named generic permissions (Full Control, Read, Write, create or delete all child
        ' objects). Unless ShowSpecific stops it, the rule is then tested for property,
        ' extended-right and validated-write entries keyed by its upper-case object GUID. Returns
        ' Nothing only when an exception is logged.
        Dim objSingleObjectReport As SingleObjectReport = Nothing
        Dim colObjReport As List(Of SingleObjectReport) = Nothing
        Dim blnIsFCPresent As Boolean = False
        ' Resets the shared index so that a later SetOtherPermissions call starts from the
        ' beginning of this new list.
        mintCombinedCount = 0
        Dim AceRule As ActiveDirectoryAccessRule
        Try
            colObjReport = New List(Of SingleObjectReport)
            ' Rules rejected by CheckRuleFilters, whether for their Allow/Deny type, the account
            ' selection or the account-state filter, add no rows.
            For Each AceRule In objAuthorizationRuleCollection
                If CheckRuleFilters(AceRule) Then
                    ' An empty ObjectType means the rule covers the whole object rather than one
                    ' property, right or child class, so only such rules are matched against the
                    ' named generic permissions below.
                    If AceRule.ObjectType = Guid.Empty Then
                        ' Exact equality: a rule counts as Full Control only when its mask is
                        ' GenericAll itself. With ShowSpecific, Continue For ends processing of
                        ' that rule, so no other rows come from it.
                        If AceRule.ActiveDirectoryRights = ActiveDirectoryRights.GenericAll Then
                            '  FC case
                            blnIsFCPresent = True
                            If objPermissionDetails.colPermissionDetails.ContainsKey("Full Control") Then
                                objSingleObjectReport = GetAdditionalReports(AceRule, "Full Control", False, True)
                                colObjReport.Add(objSingleObjectReport)
                            End If
                            ' Without ShowSpecific, the GenericAll rule falls through to the tests
                            ' below. Because it contains all their bits, it also yields Read,
                            ' Write and the child rows when those names are selected.
                            If mblnShowSpecific Then Continue For
                        End If
                        'For RP Case - Permissions should display if both [ListContents & Read Property] or Full control
                        If (AceRule.ActiveDirectoryRights And (ActiveDirectoryRights.ReadControl Or ActiveDirectoryRights.ListChildren Or ActiveDirectoryRights.ReadProperty)) = (ActiveDirectoryRights.ReadControl Or ActiveDirectoryRights.ListChildren Or ActiveDirectoryRights.ReadProperty) Then
                            ' Add RP case
                            blnIsFCPresent = True
                            ' Read requires ReadControl, ListChildren and ReadProperty together. A
                            ' rule with ReadProperty alone fails that test and adds no Read row,
                            ' though it may still add property-specific rows further down.
                            If objPermissionDetails.colPermissionDetails.ContainsKey("Read") Then
                                objSingleObjectReport = GetAdditionalReports(AceRule, "Read", False, True)
                                colObjReport.Add(objSingleObjectReport)
                            End If
                        End If

                        If (AceRule.ActiveDirectoryRights And (ActiveDirectoryRights.Self Or ActiveDirectoryRights.WriteProperty)) = (ActiveDirectoryRights.Self Or ActiveDirectoryRights.WriteProperty) Then
                            ' Add WP case
                            blnIsFCPresent = True
                            ' Write requires both Self and WriteProperty; either bit alone does
                            ' not produce a Write row.
                            If objPermissionDetails.colPermissionDetails.ContainsKey("Write") Then
                                objSingleObjectReport = GetAdditionalReports(AceRule, "Write", False, True)
                                colObjReport.Add(objSingleObjectReport)
                            End If
                        End If

                        If (AceRule.ActiveDirectoryRights And ActiveDirectoryRights.CreateChild) = ActiveDirectoryRights.CreateChild Then
                            ' Add CC case
                            blnIsFCPresent = True
                            ' Child creation and deletion are single-bit tests, so a rule carrying
                            ' both adds two rows when both names are selected.
                            If objPermissionDetails.colPermissionDetails.ContainsKey("Create All Child Objects") Then
                                objSingleObjectReport = GetAdditionalReports(AceRule, "Create All Child Objects", False, True)
                                colObjReport.Add(objSingleObjectReport)
                            End If
                        End If

                        If (AceRule.ActiveDirectoryRights And ActiveDirectoryRights.DeleteChild) = ActiveDirectoryRights.DeleteChild Then
                            ' Add DC case
                            blnIsFCPresent = True
                            If objPermissionDetails.colPermissionDetails.ContainsKey("Delete All Child Objects") Then
                                objSingleObjectReport = GetAdditionalReports(AceRule, "Delete All Child Objects", False, True)
                                colObjReport.Add(objSingleObjectReport)
                            End If
                        End If

                        ' With ShowSpecific, a generic rule stops here. Otherwise it continues, so
                        ' its ReadProperty, WriteProperty, ExtendedRight and Self bits can be
                        ' reported through the generic fallback.
                        If mblnShowSpecific Then Continue For
                    End If

                    '---- Handle Property Specific ----
                    If (AceRule.ActiveDirectoryRights And ActiveDirectoryRights.ReadProperty) = ActiveDirectoryRights.ReadProperty OrElse _
                        (AceRule.ActiveDirectoryRights And ActiveDirectoryRights.WriteProperty) = ActiveDirectoryRights.WriteProperty Then
                        ' Rules whose object GUID is a selected key get rows from
                        ' GetPropertySpecificPermissions. When none is produced and ShowSpecific
                        ' is False, the generic fallback is tried, but
                        ' FillSpecialPermissionFromGenericWay returns at once for rules carrying
                        ' an object GUID. It therefore adds rows only for generic rules.
                        If Not GetPropertySpecificPermissions(objPermissionDetails, AceRule, objSingleObjectReport, colObjReport) Then
                            If Not mblnShowSpecific Then
                                ' With blnIsInherited True, IsValidAccess compares 48 for equality
                                ' with each candidate's ValidAccesses, so only permissions whose
                                ' ValidAccesses is exactly 48 are offered.
                                FillSpecialPermissionFromGenericWay("Property-Specific", strHasParent, AceRule, objPermissionDetails, colObjReport, 48, True)
                            End If
                        End If
                    End If
                    '-- Extended Rights
                    If (AceRule.ActiveDirectoryRights And ActiveDirectoryRights.ExtendedRight) = ActiveDirectoryRights.ExtendedRight Then
                        ' The rule's upper-case object GUID is looked up among the selected keys,
                        ' and the first name in that entry's Permissions is reported.
                        ' _blnIsSpecific records whether a row was produced, so that the generic
                        ' fallback is not applied as well.
                        Dim _blnIsSpecific As Boolean = False
                        If objPermissionDetails.colPermissionDetails.ContainsKey(AceRule.ObjectType.ToString.ToUpper) Then
                            objSingleObjectReport = GetAdditionalReports(AceRule, objPermissionDetails.colPermissionDetails(AceRule.ObjectType.ToString.ToUpper).Permissions(0), False, False)
                            If objSingleObjectReport IsNot Nothing Then
                                _blnIsSpecific = True
                                colObjReport.Add(objSingleObjectReport)
                            End If
                        End If

                        ' The fallback requires ValidAccesses to equal 256. For a rule with an
                        ' object GUID it adds nothing, because FillSpecialPermissionFromGenericWay
                        ' exits early.
                        If Not mblnShowSpecific And Not _blnIsSpecific Then _
                             FillSpecialPermissionFromGenericWay("Extended-Rights", strHasParent, AceRule, objPermissionDetails, colObjReport, 256, True)
                    End If

                    '-- Validated Writes
                    If (AceRule.ActiveDirectoryRights And ActiveDirectoryRights.Self) = ActiveDirectoryRights.Self Then
                        ' Validated writes follow the same pattern keyed on the Self bit, with 8
                        ' as the ValidAccesses value the fallback requires.
                        Dim _blnIsSpecific As Boolean = False
                        If objPermissionDetails.colPermissionDetails.ContainsKey(AceRule.ObjectType.ToString.ToUpper) Then
                            objSingleObjectReport = GetAdditionalReports(AceRule, objPermissionDetails.colPermissionDetails(AceRule.ObjectType.ToString.ToUpper).Permissions(0), False, False)
                            If objSingleObjectReport IsNot Nothing Then
                                _blnIsSpecific = True
                                colObjReport.Add(objSingleObjectReport)
                            End If
                        End If
                        If Not mblnShowSpecific And Not _blnIsSpecific Then _
                           FillSpecialPermissionFromGenericWay("Validated Writes", strHasParent, AceRule, objPermissionDetails, colObjReport, 8, True)
                    End If

                End If
            Next
            ' The list may be empty when no rule passed the filters; unlike
            ' GeneralPermissionCheck, this method returns the empty list rather than Nothing.
            Return colObjReport
        Catch objException As Exception
            DirectoryUtilities.WriteToLog(Err.Number, objException.Message, ms_C_CONST_MODULENAME_CONST, "CheckBasicPermissions")
            Return Nothing
        End Try
    End Function

    '''*****************************************************************
    ''' <summary>
    ''' For general permissions like Guid.Empty only
    ''' </summary>
    ''' <returns>list of the reports populated for particular account</returns>
    '''*****************************************************************
    Private Function GeneralPermissionCheck(ByVal objPermissionDetails As Object, _
                                            ByVal objAuthorizationRuleCollection As AuthorizationRuleCollection) As List(Of SingleObjectReport)

        ' Considers only rules with no object GUID that pass CheckRuleFilters. Each set bit
        ' becomes a named permission row when that name is selected; otherwise the name is
        ' recorded as rejected. The rejected names then become the OtherPermissions of the rows
        ' the same rule produced.
        Dim blnIsReadAllPropertyValid As Boolean
        Dim blnIsWriteAllPropertyValid As Boolean
        Dim blnIsPermissionAvailable As Boolean = False
        Dim lstRejectedPermission As List(Of String) = Nothing
        Dim lstSingleObjectReport As List(Of SingleObjectReport) = Nothing
        Dim objSingleObjectReport As SingleObjectReport = Nothing
        ' Resets the shared start index used by SetOtherPermissions, so tagging begins at the
        ' first report of this new list.
        mintCombinedCount = 0
        Dim AceRule As ActiveDirectoryAccessRule
        Try
            lstSingleObjectReport = New List(Of SingleObjectReport)

            For Each AceRule In objAuthorizationRuleCollection
                If AceRule.ObjectType = Guid.Empty AndAlso CheckRuleFilters(AceRule) Then
                    ' Initialize a new list object
                    lstRejectedPermission = New List(Of String)
                    ' A GenericAll rule marks itself productive even when "Full Control" is not
                    ' selected, so SetOtherPermissions still runs for whatever rows the breakdown
                    ' below adds.
                    If AceRule.ActiveDirectoryRights = ActiveDirectoryRights.GenericAll Then
                        blnIsPermissionAvailable = True
                        'include the 'Full Control' permission instead of the following permissions
                        If objPermissionDetails.colPermissionDetails.ContainsKey("Full Control") Then
                            objSingleObjectReport = GetAdditionalReports(AceRule, "Full Control", False, True)
                            lstSingleObjectReport.Add(objSingleObjectReport)
                        End If
                    End If

                    ' With ShowSpecific, a GenericAll rule stops at Full Control. In every other
                    ' case the rule's bits are broken down into the individual names below.
                    If AceRule.ActiveDirectoryRights <> ActiveDirectoryRights.GenericAll OrElse Not mblnShowSpecific Then

                        ' GenericRead and GenericWrite are combinations of several bits, so the
                        ' whole combination must be present. When it is, the flags stop the
                        ' single-bit checks further down from adding the same names a second time.
                        If (AceRule.ActiveDirectoryRights And ActiveDirectoryRights.GenericRead) = ActiveDirectoryRights.GenericRead Then
                            blnIsReadAllPropertyValid = True

                            'Read all Properties 
                            If objPermissionDetails.colPermissionDetails.ContainsKey("Read All Properties") Then
                                blnIsPermissionAvailable = True
                                objSingleObjectReport = GetAdditionalReports(AceRule, "Read All Properties", False, True)
                                lstSingleObjectReport.Add(objSingleObjectReport)
                            Else
                                lstRejectedPermission.Add("Read All Properties")
                            End If

                            ' Read Permissions 
                            If objPermissionDetails.colPermissionDetails.ContainsKey("Read Permissions") Then
                                blnIsPermissionAvailable = True
                                objSingleObjectReport = GetAdditionalReports(AceRule, "Read Permissions", False, True)
                                lstSingleObjectReport.Add(objSingleObjectReport)
                            Else
                                lstRejectedPermission.Add("Read Permissions")
                            End If

                            ' List Contents 
                            If objPermissionDetails.colPermissionDetails.ContainsKey("List Contents") Then
                                blnIsPermissionAvailable = True
                                objSingleObjectReport = GetAdditionalReports(AceRule, "List Contents", False, True)
                                lstSingleObjectReport.Add(objSingleObjectReport)
                            Else
                                lstRejectedPermission.Add("List Contents")
                            End If
                        End If

                        If (AceRule.ActiveDirectoryRights And ActiveDirectoryRights.GenericWrite) = ActiveDirectoryRights.GenericWrite Then
                            blnIsWriteAllPropertyValid = True

                            'Write all Properties
                            If objPermissionDetails.colPermissionDetails.ContainsKey("Write all Properties") Then
                                blnIsPermissionAvailable = True
                                objSingleObjectReport = GetAdditionalReports(AceRule, "Write all Properties", False, True)
                                lstSingleObjectReport.Add(objSingleObjectReport)
                            Else
                                lstRejectedPermission.Add("Write all Properties")
                            End If

                            ' All Validated Writes
                            If objPermissionDetails.colPermissionDetails.ContainsKey("All Validated Writes") Then
                                blnIsPermissionAvailable = True
                                objSingleObjectReport = GetAdditionalReports(AceRule, "All Validated Writes", False, True)
                                lstSingleObjectReport.Add(objSingleObjectReport)
                            Else
                                lstRejectedPermission.Add("All Validated Writes")
                            End If
                        End If

                        ' Reached when the full read combination was absent. The ListChildren,
                        ' ReadProperty and ReadControl bits each add their own name, and each
                        ' condition relies on a non-zero And result converting to True.
                        If Not blnIsReadAllPropertyValid Then

                            If (AceRule.ActiveDirectoryRights And ActiveDirectoryRights.ListChildren) Then
                                'List Contents 
                                If objPermissionDetails.colPermissionDetails.ContainsKey("List Contents") Then
                                    blnIsPermissionAvailable = True
                                    objSingleObjectReport = GetAdditionalReports(AceRule, "List Contents", False, True)
                                    lstSingleObjectReport.Add(objSingleObjectReport)
                                Else
                                    lstRejectedPermission.Add("List Contents")
                                End If
                            End If

                            If (AceRule.ActiveDirectoryRights And ActiveDirectoryRights.ReadProperty) Then
                                'Read all Properties 
                                If objPermissionDetails.colPermissionDetails.ContainsKey("Read All Properties") Then
                                    blnIsPermissionAvailable = True
                                    objSingleObjectReport = GetAdditionalReports(AceRule, "Read All Properties", False, True)
                                    lstSingleObjectReport.Add(objSingleObjectReport)
                                Else
                                    lstRejectedPermission.Add("Read All Properties")
                                End If
                            End If
                            If (AceRule.ActiveDirectoryRights And ActiveDirectoryRights.ReadControl) Then
                                'Read Permissions 
                                If objPermissionDetails.colPermissionDetails.ContainsKey("Read Permissions") Then
                                    blnIsPermissionAvailable = True
                                    objSingleObjectReport = GetAdditionalReports(AceRule, "Read Permissions", False, True)
                                    lstSingleObjectReport.Add(objSingleObjectReport)
                                Else
                                    lstRejectedPermission.Add("Read Permissions")
                                End If
                            End If
                        End If

                        ' Same single-bit fallback for the write side, using the WriteProperty and
                        ' Self bits when the full write combination was absent.
                        If Not blnIsWriteAllPropertyValid Then

                            If (AceRule.ActiveDirectoryRights And ActiveDirectoryRights.WriteProperty) Then
                                ' Write all Properties
                                If objPermissionDetails.colPermissionDetails.ContainsKey("Write all Properties") Then
                                    blnIsPermissionAvailable = True
                                    objSingleObjectReport = GetAdditionalReports(AceRule, "Write all Properties", False, True)
                                    lstSingleObjectReport.Add(objSingleObjectReport)
                                Else
                                    lstRejectedPermission.Add("Write all Properties")
                                End If
                            End If

                            If (AceRule.ActiveDirectoryRights And ActiveDirectoryRights.Self) Then
                                ' All Validated Writes
                                If objPermissionDetails.colPermissionDetails.ContainsKey("All Validated Writes") Then
                                    blnIsPermissionAvailable = True
                                    objSingleObjectReport = GetAdditionalReports(AceRule, "All Validated Writes", False, True)
                                    lstSingleObjectReport.Add(objSingleObjectReport)
                                Else
                                    lstRejectedPermission.Add("All Validated Writes")
                                End If
                            End If
                        End If

                        'another Permissions which are not in groups of Generic Access Rights
                        If (AceRule.ActiveDirectoryRights And ActiveDirectoryRights.WriteOwner) = ActiveDirectoryRights.WriteOwner Then
                            ' Modify Owner
                            If objPermissionDetails.colPermissionDetails.ContainsKey("Modify Owner") Then
                                ' WriteOwner, WriteDacl, DeleteTree and Delete lie outside the
                                ' generic groups and are checked one bit at a time. Each
                                ' unselected name among them joins the rejected list.
                                blnIsPermissionAvailable = True
                                objSingleObjectReport = GetAdditionalReports(AceRule, "Modify Owner", False, True)
                                lstSingleObjectReport.Add(objSingleObjectReport)
                            Else
                                lstRejectedPermission.Add("Modify Owner")
                            End If
                        End If

                        If (AceRule.ActiveDirectoryRights And ActiveDirectoryRights.WriteDacl) = ActiveDirectoryRights.WriteDacl Then
                            ' Modify Permissions
                            If objPermissionDetails.colPermissionDetails.ContainsKey("Modify Permissions") Then
                                blnIsPermissionAvailable = True
                                objSingleObjectReport = GetAdditionalReports(AceRule, "Modify Permissions", False, True)
                                lstSingleObjectReport.Add(objSingleObjectReport)
                            Else
                                lstRejectedPermission.Add("Modify Permissions")
                            End If
                        End If

                        If (AceRule.ActiveDirectoryRights And ActiveDirectoryRights.DeleteTree) = ActiveDirectoryRights.DeleteTree Then
                            ' Delete SubTree
                            If objPermissionDetails.colPermissionDetails.ContainsKey("Delete SubTree") Then
                                blnIsPermissionAvailable = True
                                objSingleObjectReport = GetAdditionalReports(AceRule, "Delete SubTree", False, True)
                                lstSingleObjectReport.Add(objSingleObjectReport)
                            Else
                                lstRejectedPermission.Add("Delete SubTree")
                            End If
                        End If

                        If (AceRule.ActiveDirectoryRights And ActiveDirectoryRights.Delete) = ActiveDirectoryRights.Delete Then
                            ' Delete
                            If objPermissionDetails.colPermissionDetails.ContainsKey("Delete") Then
                                blnIsPermissionAvailable = True
                                objSingleObjectReport = GetAdditionalReports(AceRule, "Delete", False, True)
                                lstSingleObjectReport.Add(objSingleObjectReport)
                            Else
                                lstRejectedPermission.Add("Delete")
                            End If
                        End If

                        '---- Handle special permissions ----
                        ' All Extended Rights
                        If (AceRule.ActiveDirectoryRights And ActiveDirectoryRights.ExtendedRight) = ActiveDirectoryRights.ExtendedRight Then
                            ' ExtendedRight on a generic rule covers every extended right, so it
                            ' is reported under the single name "All Extended Rights".
                            If objPermissionDetails.colPermissionDetails.ContainsKey("All Extended Rights") Then
                                blnIsPermissionAvailable = True
                                objSingleObjectReport = GetAdditionalReports(AceRule, "All Extended Rights", False, True)
                                lstSingleObjectReport.Add(objSingleObjectReport)
                            Else
                                lstRejectedPermission.Add("All Extended Rights")
                            End If
                        End If

                        'Child permissions
                        If (AceRule.ActiveDirectoryRights And ActiveDirectoryRights.CreateChild) = ActiveDirectoryRights.CreateChild Then
                            ' Create All Child Objects
                            If objPermissionDetails.colPermissionDetails.ContainsKey("Create All Child Objects") Then
                                ' Child creation and deletion on a generic rule are reported under
                                ' the "All Child Objects" names rather than per class.
                                blnIsPermissionAvailable = True
                                objSingleObjectReport = GetAdditionalReports(AceRule, "Create All Child Objects", False, True)
                                lstSingleObjectReport.Add(objSingleObjectReport)
                            Else
                                lstRejectedPermission.Add("Create All Child Objects")
                            End If
                        End If

                        If (AceRule.ActiveDirectoryRights And ActiveDirectoryRights.DeleteChild) = ActiveDirectoryRights.DeleteChild Then
                            ' Delete All Child Objects
                            If objPermissionDetails.colPermissionDetails.ContainsKey("Delete All Child Objects") Then
                                blnIsPermissionAvailable = True
                                objSingleObjectReport = GetAdditionalReports(AceRule, "Delete All Child Objects", False, True)
                                lstSingleObjectReport.Add(objSingleObjectReport)
                            Else
                                lstRejectedPermission.Add("Delete All Child Objects")
                            End If
                        End If
                    End If

                    '---- Code to process rejected permissions from user selected value ----
                    If blnIsPermissionAvailable Then
                        ' Example: a GenericRead rule where only "List Contents" is selected adds
                        ' one row and rejects "Read All Properties" and "Read Permissions"; those
                        ' two names become that row's OtherPermissions. The flag is then cleared
                        ' for the next rule.
                        SetOtherPermissions(lstSingleObjectReport, lstRejectedPermission)
                        blnIsPermissionAvailable = False
                    End If
                    lstRejectedPermission = Nothing
                End If

                ' The combination flags are cleared for every rule, including rules skipped by the
                ' filters, so each rule is judged on its own mask.
                blnIsReadAllPropertyValid = False
                blnIsWriteAllPropertyValid = False
            Next
            lstRejectedPermission = Nothing
            'This check done for when found no ACEs after applying filters
            If lstSingleObjectReport.Count < 1 Then lstSingleObjectReport = Nothing
            ' Callers receive Nothing, not an empty list, when no rows were produced, and also
            ' when an exception was logged.
            Return lstSingleObjectReport
        Catch objException As Exception
            DirectoryUtilities.WriteToLog(Err.Number, objException.Message, ms_C_CONST_MODULENAME_CONST, "GeneralPermissionCheck")
            lstSingleObjectReport = Nothing
            Return Nothing
        End Try
    End Function

    ''' <summary>This procedure is used to get other half of permissions from group of Generic Access Rights</summary>
    ''' <param name="strTag">Permission group of the access rule</param>
    ''' <param name="strHasParent"></param>
    ''' <param name="objAccessRuleSec">Access rule</param>
    ''' <param name="objPermissionDetails"></param>
    ''' <param name="lstSingleObjectReport"></param>
    ''' <param name="intPermission">Value used to select permission to assign for other property</param>
    ''' <param name="blnIsInherited"></param>
    Private Sub FillSpecialPermissionFromGenericWay(ByVal strTag As String, _
                                                    ByVal strHasParent As String, _
                                                    ByVal objAccessRuleSec As ActiveDirectoryAccessRule, _
                                                    ByVal objPermissionDetails As Object, _
                                                    ByRef lstSingleObjectReport As List(Of SingleObjectReport), _
                                                    ByVal intPermission As Integer, _
                                                    ByVal blnIsInherited As Boolean)
        ' Only generic rules, those with an empty ObjectType, are expanded; rules tied to one
        ' property or right return here with nothing added.
        If objAccessRuleSec.ObjectType <> Guid.Empty Then Exit Sub
        Dim strATV() As String
        Dim shrValue As Int16 = 0
        strATV = New String(1) {}

        ' shrValue records which of the tag group's bits are present. Property-Specific gives 1
        ' for read, 2 for write and 3 for both; Creation/Deletion-Specific gives 3 for create, 4
        ' for delete and 7 for both; extended rights and validated writes give 101.
        Select Case strTag
            Case "Property-Specific" ' For RP & WP
                If (objAccessRuleSec.ActiveDirectoryRights And ActiveDirectoryRights.ReadProperty) = ActiveDirectoryRights.ReadProperty Then shrValue += 1
                If (objAccessRuleSec.ActiveDirectoryRights And ActiveDirectoryRights.WriteProperty) = ActiveDirectoryRights.WriteProperty Then shrValue += 2
            Case "Creation/Deletion-Specific" ' For CC & DC
                If (objAccessRuleSec.ActiveDirectoryRights And ActiveDirectoryRights.CreateChild) = ActiveDirectoryRights.CreateChild Then shrValue += 3
                If (objAccessRuleSec.ActiveDirectoryRights And ActiveDirectoryRights.DeleteChild) = ActiveDirectoryRights.DeleteChild Then shrValue += 4
            Case "Extended-Rights" ' For Extended right
                If (objAccessRuleSec.ActiveDirectoryRights And ActiveDirectoryRights.ExtendedRight) = ActiveDirectoryRights.ExtendedRight Then shrValue = 101
            Case "Validated Writes" ' For Validated Writes
                If (objAccessRuleSec.ActiveDirectoryRights And ActiveDirectoryRights.Self) = ActiveDirectoryRights.Self Then shrValue = 101
        End Select

        ' Zero means the rule has none of the group's bits, so nothing is added.
        If shrValue = 0 Then Exit Sub

        ' GetAtvs folds the sums for both bits into 100: 1+2 = 3 becomes 100 for
        ' Property-Specific, and 3+4 = 7 becomes 100 for Creation/Deletion-Specific.
        ' FillSpecialPermission can then switch on 1, 2, 3, 4, 100 or 101.
        GetAtvs(shrValue, strTag)
        FillSpecialPermission(objAccessRuleSec, strTag, strHasParent, lstSingleObjectReport, objPermissionDetails, shrValue, intPermission, blnIsInherited)
    End Sub

    ''' <summary>Maps the computed rights value of a permission group to its permission activity</summary>
    Private Sub GetAtvs(ByRef shrValue As Int16, ByVal strTag As String)
        ' The sum 3 means different things per tag (both read and write under Property-Specific,
        ' create only under Creation/Deletion-Specific), which is why the mapping is chosen by tag
        ' first. Values not listed for a tag are left unchanged in the ByRef argument.
        Select Case strTag
            Case "Property-Specific"
                Select Case shrValue
                    Case "1"
                        shrValue = 1
                    Case "2"
                        shrValue = 2
                    Case "3"
                        shrValue = 100
                End Select
            Case "Creation/Deletion-Specific"
                Select Case shrValue
                    Case "3"
                        shrValue = 3
                    Case "4"
                        shrValue = 4
                    Case "7"
                        shrValue = 100
                End Select
            Case "Extended-Rights", "Validated Writes"
                shrValue = 101
        End Select
    End Sub

    ''' <summary>The purpose of FillSpecialPermission is to make available any permission which are not specifically assigned on the parent</summary>
    ''' <remarks>This function is used to check and add any available/inherited permission on the parent object by checking in AD.</remarks>
    Private Sub FillSpecialPermission(ByVal objRule As ActiveDirectoryAccessRule, _
                                      ByVal strTag As String, _
                                      ByVal strHasParent As String, _
                                      ByRef lstSingleObjectReport As List(Of SingleObjectReport), _
                                      ByVal objPermissionDetails As Object, _
                                      ByVal shrValue As Int16, _
                                      ByVal intPermission As Integer, _
                                      ByVal blnIsInherited As Boolean)
        ' Adds one row for each selected permission that the rule's generic rights imply. Each row
        ' is a clone of a template built from the rule, with AvailablePermission and ObtainedFrom
        ' filled in for the candidate.
        Dim strATV() As String
        Dim shrActivity As Int16
        Dim objSingleObjectReport As SingleObjectReport = Nothing
        Dim strInheritedObjectType As String
        Dim objSingleObjectReportTemp As SingleObjectReport = Nothing
        strATV = New String(1) {}
        strInheritedObjectType = Nothing
        ' The template is built with no permission name. Through strInheritedObjectType,
        ' GetAdditionalReports also returns the class name of the rule's inherited object type
        ' when the rule carries one.
        Try
            'resolving account name & getting security identifier
            objSingleObjectReport = GetAdditionalReports(objRule, Nothing, False, False, strInheritedObjectType)

            ' Rows are added only when the rule's inherited class equals the parent type, ignoring
            ' case, or when the rule has no inherited object type and so is not restricted to
            ' another class.
            If String.Compare(strInheritedObjectType, strHasParent, True) = 0 OrElse objRule.InheritedObjectType = Guid.Empty Then

                ' colPermissionDetails is enumerated late-bound as key/value pairs; each Value
                ' must expose ValidAccesses, AppliesTo, PermissionActivity and Permissions.
                For Each objType As Object In objPermissionDetails.colPermissionDetails
                    'Check the access rule filters like Permission/s Assigned
                    If IsValidAccess(blnIsInherited, objType.Value.ValidAccesses, intPermission) Then
                        'the permission must be applicable to the parent
                        If objType.Value.AppliesTo.Contains(strHasParent) Then
                            ' PermissionActivity uses the same codes as shrValue: 1 read, 2 write,
                            ' 3 create, 4 delete, 100 both, 101 extended or validated. Each Case
                            ' below therefore keeps only the candidates compatible with the rights
                            ' the rule grants.
                            shrActivity = objType.Value.PermissionActivity
                            ' GetGroupAtv names the generic right the row is obtained from; for a
                            ' GenericAll rule both names are "Full Control".
                            strATV = GetGroupAtv(objRule.ActiveDirectoryRights, strTag, shrValue, shrActivity)

                            Select Case shrValue
                                Case 1 ' Read
                                    ' A read grant covers every candidate except write-only ones
                                    ' (activity 2) and uses Permissions(0), which for an entry
                                    ' covering both is its read name.
                                    If Not shrActivity = 2 Then
                                        FillNewClassVariable(objSingleObjectReport, objSingleObjectReportTemp)
                                        objSingleObjectReportTemp.AvailablePermission = objType.Value.Permissions(0)
                                        objSingleObjectReportTemp.ObtainedFrom = strATV(0)
                                        lstSingleObjectReport.Add(objSingleObjectReportTemp)
                                        objSingleObjectReportTemp = Nothing
                                    End If

                                Case 2 ' Write
                                    ' A write grant skips read-only candidates. A candidate
                                    ' covering both contributes its second name, Permissions(1),
                                    ' and a write-only one its first. For any other activity the
                                    ' clone keeps the template's permission, which was created
                                    ' without a name.
                                    If Not shrActivity = 1 Then
                                        FillNewClassVariable(objSingleObjectReport, objSingleObjectReportTemp)
                                        If shrActivity = 100 Then
                                            objSingleObjectReportTemp.AvailablePermission = objType.Value.Permissions(1)
                                        ElseIf shrActivity = 2 Then
                                            objSingleObjectReportTemp.AvailablePermission = objType.Value.Permissions(0)
                                        End If
                                        objSingleObjectReportTemp.ObtainedFrom = strATV(0)
                                        lstSingleObjectReport.Add(objSingleObjectReportTemp)
                                        objSingleObjectReportTemp = Nothing
                                    End If

                                Case 3 ' CC
                                    ' Create and delete mirror read and write: a create grant
                                    ' skips delete-only candidates, and a delete grant takes
                                    ' Permissions(1) from a candidate covering both.
                                    If Not shrActivity = 4 Then
                                        FillNewClassVariable(objSingleObjectReport, objSingleObjectReportTemp)
                                        objSingleObjectReportTemp.AvailablePermission = objType.Value.Permissions(0)
                                        objSingleObjectReportTemp.ObtainedFrom = strATV(0)
                                        lstSingleObjectReport.Add(objSingleObjectReportTemp)
                                        objSingleObjectReportTemp = Nothing
                                    End If

                                Case 4 ' DC
                                    If Not shrActivity = 3 Then
                                        FillNewClassVariable(objSingleObjectReport, objSingleObjectReportTemp)
                                        If shrActivity = 100 Then
                                            objSingleObjectReportTemp.AvailablePermission = objType.Value.Permissions(1)
                                        ElseIf shrActivity = 4 Then
                                            objSingleObjectReportTemp.AvailablePermission = objType.Value.Permissions(0)
                                        End If
                                        objSingleObjectReportTemp.ObtainedFrom = strATV(0)
                                        lstSingleObjectReport.Add(objSingleObjectReportTemp)
                                        objSingleObjectReportTemp = Nothing
                                    End If

                                Case 100 ' For Both RP & WP/ OR CC & DC
                                    ' Example: a rule with both ReadProperty and WriteProperty,
                                    ' against a candidate of activity 100 whose Permissions are R
                                    ' and W, adds two rows: R obtained from "Read All Properties"
                                    ' and W from "Write all Properties". Any other candidate adds
                                    ' one row with Permissions(0) and the first obtained-from name
                                    ' chosen for its activity.
                                    If shrActivity = 100 Then
                                        FillNewClassVariable(objSingleObjectReport, objSingleObjectReportTemp)
                                        objSingleObjectReportTemp.AvailablePermission = objType.Value.Permissions(0)
                                        objSingleObjectReportTemp.ObtainedFrom = strATV(0)
                                        lstSingleObjectReport.Add(objSingleObjectReportTemp)
                                        objSingleObjectReportTemp = Nothing

                                        FillNewClassVariable(objSingleObjectReport, objSingleObjectReportTemp)
                                        objSingleObjectReportTemp.AvailablePermission = objType.Value.Permissions(1)
                                        objSingleObjectReportTemp.ObtainedFrom = strATV(1)
                                        lstSingleObjectReport.Add(objSingleObjectReportTemp)
                                        objSingleObjectReportTemp = Nothing
                                    Else
                                        FillNewClassVariable(objSingleObjectReport, objSingleObjectReportTemp)
                                        objSingleObjectReportTemp.AvailablePermission = objType.Value.Permissions(0)
                                        objSingleObjectReportTemp.ObtainedFrom = strATV(0)
                                        lstSingleObjectReport.Add(objSingleObjectReportTemp)
                                        objSingleObjectReportTemp = Nothing
                                    End If

                                Case 101 ' For Extended right & Validated Writes
                                    ' Extended-right and validated-write grants match only
                                    ' candidates whose activity is also 101.
                                    If shrActivity = 101 Then
                                        FillNewClassVariable(objSingleObjectReport, objSingleObjectReportTemp)
                                        objSingleObjectReportTemp.AvailablePermission = objType.Value.Permissions(0)
                                        objSingleObjectReportTemp.ObtainedFrom = strATV(0)
                                        lstSingleObjectReport.Add(objSingleObjectReportTemp)
                                        objSingleObjectReportTemp = Nothing
                                    End If
                            End Select
                            strATV = Nothing
                        End If
                    End If
                Next
            End If
            objSingleObjectReport = Nothing
        Catch objException As Exception
            ' Exceptions are logged under the caller's name, FillSpecialPermissionFromGenericWay;
            ' rows added before the failure remain in the list.
            DirectoryUtilities.WriteToLog(Err.Number, objException.Message, ms_C_CONST_MODULENAME_CONST, "FillSpecialPermissionFromGenericWay")
        Finally
            objSingleObjectReport = Nothing
            objSingleObjectReportTemp = Nothing
            strATV = Nothing
            strTag = String.Empty
        End Try
    End Sub

    ''' <summary>This procedure takes an Access Rule and perform checks to include it into specific permission ace or not.</summary>
    ''' <param name="intPermType">Represents the Validated Permission mask</param>
    ''' <param name="intPermValue">Refers to the Access Rule permission value</param>
    Private Function IsValidAccess(ByVal blnIsInherited As Boolean, _
                                   ByVal intPermType As Integer, _
                                   ByVal intPermValue As Integer) As Boolean
        ' With blnIsInherited True, the candidate's ValidAccesses must equal the requested value
        ' exactly, without any bit test: 48 accepts 48 but not 16. With False, every candidate is
        ' accepted. The result defaults to False when the equality fails.
        If blnIsInherited Then
            If intPermType = intPermValue Then IsValidAccess = True
        Else
            IsValidAccess = True
        End If
    End Function

    ''' <summary>
    ''' Returns a two-element array of obtained-from names. Unfilled elements stay Nothing, and
    ''' callers read element 1 only for a candidate covering both operations.
    ''' </summary>
    Private Function GetGroupAtv(ByVal objRights As ActiveDirectoryRights, ByVal strTag As String, ByVal shrValue As Int16, ByVal shrActivity As Int16) As String()
        Dim strATV(1) As String

        ' A GenericAll mask overrides the tag, so every row from such a rule shows Full Control as
        ' its source.
        If objRights = ActiveDirectoryRights.GenericAll Then
            strATV(0) = "Full Control"
            strATV(1) = "Full Control"
        Else
            Select Case strTag
                Case "Property-Specific"
                    Select Case shrValue
                        Case 1
                            strATV(0) = "Read All Properties"
                        Case 2
                            strATV(0) = "Write all Properties"
                        Case 100
                            ' For the combined value 100, the candidate's activity decides whether
                            ' one or both names are filled.
                            If shrActivity = 100 Then
                                ' Means Object has both permissions
                                strATV(0) = "Read All Properties"
                                strATV(1) = "Write all Properties"
                            ElseIf shrActivity = 1 Then
                                strATV(0) = "Read All Properties"
                            ElseIf shrActivity = 2 Then
                                strATV(0) = "Write all Properties"
                            End If
                    End Select

                Case "Creation/Deletion-Specific"
                    Select Case shrValue
                        Case 3
                            strATV(0) = "Create All Child Objects"
                        Case 4
                            strATV(0) = "Delete All Child Objects"
                        Case 100
                            If shrActivity = 100 Then
                                strATV(0) = "Create All Child Objects"
                                strATV(1) = "Delete All Child Objects"
                            ElseIf shrActivity = 3 Then
                                strATV(0) = "Create All Child Objects"
                            ElseIf shrActivity = 4 Then
                                strATV(0) = "Delete All Child Objects"
                            End If
                    End Select

                Case "Extended-Rights"
                    strATV(0) = "All Extended Rights"

                Case "Validated Writes"
                    strATV(0) = "All Validated Writes"

                Case "Special Permissions"
                    If objRights = ActiveDirectoryRights.GenericAll Then
                        strATV(0) = "All Extended Rights"
                    End If

            End Select
        End If

        Return strATV
    End Function

    ''' <summary>
    ''' Copies AccessControlType, ApplyTO, AvailablePermission, IdentityReference, IsInherited,
    ''' ObjectSID, OtherPermissions, AccountMemberOf and AccountsStatus into a new object;
    ''' ObtainedFrom is not copied and is set by the caller.
    ''' </summary>
    Private Sub FillNewClassVariable(ByVal objPrevious As SingleObjectReport, ByRef objNew As SingleObjectReport)
        ' When the template is Nothing, objNew is left untouched, so the caller's variable stays
        ' as it was.
        If objPrevious IsNot Nothing Then
            objNew = New SingleObjectReport()
            With objPrevious
                objNew.AccessControlType = .AccessControlType
                objNew.ApplyTO = .ApplyTO
                objNew.AvailablePermission = .AvailablePermission
                objNew.IdentityReference = .IdentityReference
                objNew.IsInherited = .IsInherited
                objNew.ObjectSID = .ObjectSID
                objNew.OtherPermissions = .OtherPermissions
                objNew.AccountMemberOf = .AccountMemberOf
                objNew.AccountsStatus = .AccountsStatus
            End With
        End If
    End Sub

    ''' <summary>This Function is used to compare the settings which user selected and the settings of an individuals access rules</summary>
    ''' <returns>Returns 'true' in case all choosen filters set by user matched with the access rule values else returns 'false'.</returns>
    Private Function CheckRuleFilters(ByVal objVarAccessRule As ActiveDirectoryAccessRule, _
                                      Optional ByVal blnIsCheckPermission As Boolean = True) As Boolean
        ' Returns True only through the explicit Return statements; Exit Function and any
        ' fall-through yield the Boolean default, False.
        Dim strIdentityRef As String
        Try
            ' Identities are compared as SID strings. An identity that cannot be translated
            ' throws, and the Catch turns that into False, so such a rule is dropped.
            strIdentityRef = ConvertIdentityReference(objVarAccessRule.IdentityReference)
            If blnIsCheckPermission Then
                ' Passing blnIsCheckPermission as False, as the delegated path does, skips the
                ' Allow/Deny check entirely.
                If Not mlstSelAceType.Contains(objVarAccessRule.AccessControlType.ToString) Then Exit Function
            End If

            ' ADAccounts accepts any account that passes IsAccountIncluded, minus built-in principals
            ' when those are excluded. BuiltInAccounts accepts only built-in principals. Both
            ' accepts only accounts present in AccountsInfo. Any other selection returns False.
            If mobjAccountSelectionType = Support.Common.AccountsSelectionEnum.AllAccounts Then
                ' check for included Builtin
                If mblnExcludeBuiltInSecPrincipal AndAlso BuiltinSecurityPrincipals.Contains(strIdentityRef) Then Return False
                ' Under AllAccounts, built-in principals are dropped first when they are excluded,
                ' and then the account-state filter decides.
                If IsAccountIncluded(strIdentityRef) Then
                    Return True
                End If
            ElseIf mobjAccountSelectionType = Support.Common.AccountsSelectionEnum.BuiltinSecurityPrincipals Then
                ' This selection keeps only built-in principals, still subject to the
                ' account-state filter; mblnExcludeBuiltInSecPrincipal is not consulted here.
                If BuiltinSecurityPrincipals.Contains(strIdentityRef) AndAlso IsAccountIncluded(strIdentityRef) Then
                    Return True
                End If
            ElseIf mobjAccountSelectionType = Support.Common.AccountsSelectionEnum.SpecificAccounts Then
                ' SpecificAccounts requires the SID to be a key of AccountsInfo, then applies the
                ' same built-in exclusion and state filter as AllAccounts.
                If AccountsInfo.ContainsKey(strIdentityRef) Then
                    If mblnExcludeBuiltInSecPrincipal AndAlso BuiltinSecurityPrincipals.Contains(strIdentityRef) Then Return False
                    If IsAccountIncluded(strIdentityRef) Then Return True
                End If
            End If

        Catch objException As Exception
            DirectoryUtilities.WriteToLog(Err.Number, objException.Message, ms_C_CONST_MODULENAME_CONST, "CheckRuleFilters")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Checks whether the account matches the account filter
    ''' </summary>
    Private Function IsAccountIncluded(ByVal strTrustee As String) As Boolean
        Dim lngPermAssignment As Integer
        Dim blnIsUnknown As Boolean
        Try
            ' A filter of 0 means no state filtering, so no directory lookup is made at all.
            If mintAccountsFilter = 0 Then
                Return True
            End If

            ' The <SID=...> form binds to the object by its SID on the constructor's DC, using the
            ' string produced by ConvertIdentityReference.
            Dim strADsPath As String = "LDAP://" & mstrDCName & "/<SID=" & strTrustee & ">"
            Dim blnIsResolved As Boolean = False
            Dim strAccountAllStatus As String = String.Empty
            ' GetAccountStatus fills lngPermAssignment with the account's state mask, and may
            ' answer from either cache before it queries the directory.
            strAccountAllStatus = GetAccountStatus(strTrustee, strADsPath, mstrDCName, mstrUserAccountName, mstrUserPassword, blnIsUnknown, lngPermAssignment)
            ' Cached only on first sight, so later GetAccountStatus calls for this SID can answer
            ' from mobjColCachedADsPath without a directory query.
            If Not mobjColCachedADsPath.ContainsKey(strTrustee) Then
                mobjColCachedADsPath.Add(strTrustee, New With {.AccountStatus = strAccountAllStatus, .MaskedAccountStatus = lngPermAssignment, .IsUnknown = blnIsUnknown})
            End If

            'matches the filter values entered by the user.
            If (mintAccountsFilter And lngPermAssignment And 15) <> 0 Then
                ' Example: filter 5 (bits 1 and 4) against state mask 4 gives 4, so the account is
                ' kept; against mask 2 the result is 0 and it is dropped.
                Return True
            Else
                Return False
            End If
        Catch objException As Exception
            DirectoryUtilities.WriteToLog(Err.Number, objException.Message, ms_C_CONST_MODULENAME_CONST, "IsAccountMacthesFilterConditions")
            Return False
        End Try
    End Function

    '''*****************************************************************
    ''' <summary>
    ''' Checks property specific permissions
    ''' </summary>
    '''*****************************************************************
    Private Function PropertyPermissionCheck(ByVal objPermissionDetails As Object, _
                                             ByVal searchResult As AuthorizationRuleCollection, _
                                             ByRef strHasParent As String, _
                                             ByVal strBatch As String) As List(Of SingleObjectReport)
        Dim lstSingleObjectReport As List(Of SingleObjectReport) = Nothing
        Dim AceRule As ActiveDirectoryAccessRule
        Dim objSingleObjectReport As SingleObjectReport = Nothing
        Try
            lstSingleObjectReport = New List(Of SingleObjectReport)
            ' Only rules that pass the filters, carry an object GUID and grant ReadProperty or
            ' WriteProperty reach GetPropertySpecificPermissions, which appends any matching rows
            ' straight to the list.
            For Each AceRule In searchResult
                If CheckRuleFilters(AceRule) Then
                    If AceRule.ObjectType <> Guid.Empty Then
                        If ((AceRule.ActiveDirectoryRights And ActiveDirectoryRights.ReadProperty) = ActiveDirectoryRights.ReadProperty) OrElse ((AceRule.ActiveDirectoryRights And ActiveDirectoryRights.WriteProperty) = ActiveDirectoryRights.WriteProperty) Then
                            ' check only for the case of read property / write property
                            GetPropertySpecificPermissions(objPermissionDetails, AceRule, objSingleObjectReport, lstSingleObjectReport)
                        End If
                    End If
                End If
            Next
            ' An empty result is returned as Nothing, as in GeneralPermissionCheck.
            If lstSingleObjectReport.Count < 1 Then lstSingleObjectReport = Nothing
            Return lstSingleObjectReport
        Catch objException As Exception
            DirectoryUtilities.WriteToLog(Err.Number, objException.Message, ms_C_CONST_MODULENAME_CONST, "PropertyPermissionCheck")
            Return Nothing
        Finally
            objSingleObjectReport = Nothing
        End Try
    End Function

    '''*****************************************************************
    ''' <summary>
    ''' Checks for all property specific permission
    ''' </summary>
    ''' <param name="objPermissionDetails"></param>
    ''' <param name="objRule">Available permission rule for the object</param>
    ''' <param name="objSingleObjectReport">Report object</param>
    ''' <param name="lstSingleObjectReport"></param>
    ''' <returns>Return true if property specific permission found</returns>
    '''*****************************************************************
    Private Function GetPropertySpecificPermissions(ByVal objPermissionDetails As Object, _
                                                    ByVal objRule As ActiveDirectoryAccessRule, _
                                                    ByRef objSingleObjectReport As SingleObjectReport, _
                                                    ByRef lstSingleObjectReport As List(Of SingleObjectReport)) As Boolean
        ' Looks up the rule's object GUID, upper-cased and without braces as Guid.ToString writes
        ' it, among the selected keys; keys stored in another form will not match.
        Dim blnIsPropertyPermissionFound As Boolean = False
        Dim intPermissionActivity As Integer
        If objPermissionDetails.colPermissionDetails.ContainsKey(objRule.ObjectType.ToString.ToUpper) Then
            intPermissionActivity = objPermissionDetails.colPermissionDetails(objRule.ObjectType.ToString.ToUpper).PermissionActivity
            ' The entry's PermissionActivity picks the check: 1 asks GetRP for a read row, 2 asks
            ' GetWP for a write row, and 100 asks for both, with Permissions(0) as the read name
            ' and Permissions(1) as the write name. Other activities add nothing.
            Select Case intPermissionActivity
                Case 1 ' for RP case
                    objSingleObjectReport = GetRP(objRule, objPermissionDetails.colPermissionDetails(objRule.ObjectType.ToString.ToUpper).Permissions(0))
                    If objSingleObjectReport IsNot Nothing Then
                        lstSingleObjectReport.Add(objSingleObjectReport)
                        objSingleObjectReport = Nothing
                        blnIsPropertyPermissionFound = True
                    End If
                Case 2 ' for WP case
                    objSingleObjectReport = GetWP(objRule, objPermissionDetails.colPermissionDetails(objRule.ObjectType.ToString.ToUpper).Permissions(0))
                    If objSingleObjectReport IsNot Nothing Then
                        lstSingleObjectReport.Add(objSingleObjectReport)
                        objSingleObjectReport = Nothing
                        blnIsPropertyPermissionFound = True
                    End If
                ' Example: a rule granting only ReadProperty against an entry covering both adds
                ' only the read row, because GetWP finds no WriteProperty bit and returns Nothing;
                ' the method still returns True.
                Case 100 ' for both RP & WP case
                    objSingleObjectReport = GetRP(objRule, objPermissionDetails.colPermissionDetails(objRule.ObjectType.ToString.ToUpper).Permissions(0))
                    If objSingleObjectReport IsNot Nothing Then
                        lstSingleObjectReport.Add(objSingleObjectReport)
                        objSingleObjectReport = Nothing
                        blnIsPropertyPermissionFound = True
                    End If
                    objSingleObjectReport = GetWP(objRule, objPermissionDetails.colPermissionDetails(objRule.ObjectType.ToString.ToUpper).Permissions(1))
                    If objSingleObjectReport IsNot Nothing Then
                        lstSingleObjectReport.Add(objSingleObjectReport)
                        objSingleObjectReport = Nothing
                        blnIsPropertyPermissionFound = True
                    End If
            End Select
        End If
        Return blnIsPropertyPermissionFound
    End Function

    '''*****************************************************************
    ''' <summary>
    ''' Checks for the child creation / deletion permission
    ''' </summary>
    ''' <returns>Return list of SingleObjectReport</returns>
    '''*****************************************************************
    Private Function CreateDeletePermissionCheck(ByVal objPermissionDetails As Object, _
                                                 ByVal objAuthorizationRuleCollection As AuthorizationRuleCollection, _
                                                 ByRef strHasParent As String, _
                                                 ByVal strBatch As String) As List(Of SingleObjectReport)
        ' Same scheme as GetPropertySpecificPermissions, applied to child creation and deletion.
        ' Activity 3 uses GetCC, 4 uses GetDC and 100 uses both, with Permissions(0) as the create
        ' name and Permissions(1) as the delete name. An empty list is returned as it is, not as
        ' Nothing.
        Dim lstSingleObjectReport As New List(Of SingleObjectReport)
        Dim intPermissionActivity As Integer
        Dim objSingleObjectReport As SingleObjectReport = Nothing
        Dim AceRule As ActiveDirectoryAccessRule
        Try
            For Each AceRule In objAuthorizationRuleCollection
                If CheckRuleFilters(AceRule) Then
                    If AceRule.ObjectType <> Guid.Empty Then
                        If objPermissionDetails.colPermissionDetails.ContainsKey(AceRule.ObjectType.ToString.ToUpper) Then
                            intPermissionActivity = objPermissionDetails.colPermissionDetails(AceRule.ObjectType.ToString.ToUpper).PermissionActivity
                            Select Case intPermissionActivity
                                Case 3 ' for CC case
                                    objSingleObjectReport = GetCC(AceRule, objPermissionDetails.colPermissionDetails(AceRule.ObjectType.ToString.ToUpper).Permissions(0))
                                    If objSingleObjectReport IsNot Nothing Then
                                        lstSingleObjectReport.Add(objSingleObjectReport)
                                        objSingleObjectReport = Nothing
                                    End If
                                Case 4 ' for DC case
                                    objSingleObjectReport = GetDC(AceRule, objPermissionDetails.colPermissionDetails(AceRule.ObjectType.ToString.ToUpper).Permissions(0))
                                    If objSingleObjectReport IsNot Nothing Then
                                        lstSingleObjectReport.Add(objSingleObjectReport)
                                        objSingleObjectReport = Nothing
                                    End If
                                Case 100 ' for both CC & DC case
                                    objSingleObjectReport = GetCC(AceRule, objPermissionDetails.colPermissionDetails(AceRule.ObjectType.ToString.ToUpper).Permissions(0))
                                    If objSingleObjectReport IsNot Nothing Then
                                        lstSingleObjectReport.Add(objSingleObjectReport)
                                        objSingleObjectReport = Nothing
                                    End If
                                    objSingleObjectReport = GetDC(AceRule, objPermissionDetails.colPermissionDetails(AceRule.ObjectType.ToString.ToUpper).Permissions(1))
                                    If objSingleObjectReport IsNot Nothing Then
                                        lstSingleObjectReport.Add(objSingleObjectReport)
                                        objSingleObjectReport = Nothing
                                    End If
                            End Select
                        End If
                    End If
                End If
            Next
            Return lstSingleObjectReport
        Catch objException As Exception
            DirectoryUtilities.WriteToLog(Err.Number, objException.Message, ms_C_CONST_MODULENAME_CONST, "CreateDeletePermissionCheck")
            Return Nothing
        Finally
            objSingleObjectReport = Nothing
        End Try
    End Function

    '''*****************************************************************
    ''' <summary>
    ''' Gets extended rights for the selected permissions
    ''' </summary>
    ''' <returns>List of the objects from those extended rights</returns>
    '''*****************************************************************
    Private Function ExtendedRightCheck(ByVal objPermissionDetails As Object, _
                                        ByVal searchResult As AuthorizationRuleCollection, _
                                        ByRef strHasParent As String, _
                                        ByVal strBatch As String) As List(Of SingleObjectReport)
        ' Rules with an object GUID and the ExtendedRight bit add the first permission name of the
        ' matching selected entry. Generic rules, when ShowSpecific is False, are expanded through
        ' the generic fallback instead.
        Dim lstSingleObjectReport As New List(Of SingleObjectReport)
        Dim objSingleObjectReport As SingleObjectReport = Nothing
        Dim AceRule As ActiveDirectoryAccessRule
        Try
            For Each AceRule In searchResult
                If CheckRuleFilters(AceRule) Then
                    ' The generic fallback passes strBatch as the parent type and blnIsInherited
                    ' False, so IsValidAccess accepts every candidate and the 0 passed as the
                    ' required value is never compared.
                    If AceRule.ObjectType <> Guid.Empty Then
                        If (AceRule.ActiveDirectoryRights And ActiveDirectoryRights.ExtendedRight) = ActiveDirectoryRights.ExtendedRight Then
                            If objPermissionDetails.colPermissionDetails.ContainsKey(AceRule.ObjectType.ToString.ToUpper) Then
                                ' The row uses the selected entry's first permission name and,
                                ' with the default flags of GetAdditionalReports, is marked
                                ' "Specifically assigned".
                                objSingleObjectReport = GetAdditionalReports(AceRule, objPermissionDetails.colPermissionDetails(AceRule.ObjectType.ToString.ToUpper).Permissions(0), False, False)
                                If objSingleObjectReport IsNot Nothing Then
                                    lstSingleObjectReport.Add(objSingleObjectReport)
                                    objSingleObjectReport = Nothing
                                End If
                            End If
                        End If
                    ElseIf Not mblnShowSpecific Then
                        'Include the 'All Extended Right' instead of including all specific extended rights.
                        FillSpecialPermissionFromGenericWay("Extended-Rights", strBatch, AceRule, objPermissionDetails, lstSingleObjectReport, 0, False)
                    End If
                End If
            Next
            If lstSingleObjectReport.Count < 1 Then lstSingleObjectReport = Nothing
            Return lstSingleObjectReport
        Catch objException As Exception
            DirectoryUtilities.WriteToLog(Err.Number, objException.Message, ms_C_CONST_MODULENAME_CONST, "ExtendedRightCheck")
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns a row for strTag only when the rule grants ReadProperty, and Nothing otherwise. The
    ''' row is marked "Specifically assigned" because GetAdditionalReports is called with its
    ''' default flags.
    ''' </summary>
    Private Function GetRP(ByVal objRule As ActiveDirectoryAccessRule, _
                           ByVal strTag As String) As SingleObjectReport
        Dim objSingleObjectReport As SingleObjectReport = Nothing

        Try
            'check for ReadProperty
            If (objRule.ActiveDirectoryRights And ActiveDirectoryRights.ReadProperty) = ActiveDirectoryRights.ReadProperty Then
                objSingleObjectReport = GetAdditionalReports(objRule, strTag)
            End If
            'return the report object
            Return objSingleObjectReport
        Catch objException As Exception
            DirectoryUtilities.WriteToLog(Err.Number, objException.Message, ms_C_CONST_MODULENAME_CONST, "CheckForReadRight")
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Write-property counterpart of GetRP, returning Nothing when the bit is absent or an
    ''' exception is logged.
    ''' </summary>
    Private Function GetWP(ByVal objRule As ActiveDirectoryAccessRule, _
                           ByVal strTag As String) As SingleObjectReport
        Dim objSingleObjectReport As SingleObjectReport = Nothing

        Try
            'check for WriteProperty
            If (objRule.ActiveDirectoryRights And ActiveDirectoryRights.WriteProperty) = ActiveDirectoryRights.WriteProperty Then
                objSingleObjectReport = GetAdditionalReports(objRule, strTag)
            End If
            'return the report object
            Return objSingleObjectReport
        Catch objException As Exception
            DirectoryUtilities.WriteToLog(Err.Number, objException.Message, ms_C_CONST_MODULENAME_CONST, "CheckForWriteRight")
            Return Nothing
        End Try
    End Function

    '''*****************************************************************
    ''' <summary>
    ''' For Creating and populating report for CC(creation only ) case 
    ''' </summary>
    ''' <param name="objRule">Access rule of the particular object</param>
    ''' <param name="strTag">Key</param>
    '''*****************************************************************
    Private Function GetCC(ByVal objRule As ActiveDirectoryAccessRule, _
                           ByVal strTag As String) As SingleObjectReport
        ' Child-creation counterpart of GetRP; every path that does not produce a row, including a
        ' logged exception, ends at the final Return Nothing.
        Dim objSingleObjectReport As SingleObjectReport = Nothing

        Try
            'check for Create
            If (objRule.ActiveDirectoryRights And ActiveDirectoryRights.CreateChild) = ActiveDirectoryRights.CreateChild Then
                objSingleObjectReport = GetAdditionalReports(objRule, strTag)
                If objSingleObjectReport IsNot Nothing Then
                    Return objSingleObjectReport
                End If
            End If
        Catch objException As Exception
            DirectoryUtilities.WriteToLog(Err.Number, objException.Message, ms_C_CONST_MODULENAME_CONST, "CheckForCreateRight")
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Child-deletion counterpart of GetCC, keyed on the DeleteChild bit.
    ''' </summary>
    Private Function GetDC(ByVal objRule As ActiveDirectoryAccessRule, _
                           ByVal strTag As String) As SingleObjectReport
        Dim objSingleObjectReport As SingleObjectReport = Nothing

        Try
            'check for Delete
            If (objRule.ActiveDirectoryRights And ActiveDirectoryRights.DeleteChild) = ActiveDirectoryRights.DeleteChild Then
                objSingleObjectReport = GetAdditionalReports(objRule, strTag)
                If objSingleObjectReport IsNot Nothing Then
                    Return objSingleObjectReport
                End If
            End If
        Catch objException As Exception
            DirectoryUtilities.WriteToLog(Err.Number, objException.Message, ms_C_CONST_MODULENAME_CONST, "CheckForDeleteRight")
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' For Creating and populating report for the selected right
    ''' </summary>
    ''' <param name="objRule">Access rule of the particular object</param>
    ''' <param name="strTag">Right Value</param>
    ''' <returns>the populated SingleObjectReport</returns>
    Private Function GetAdditionalReports(ByVal objRule As ActiveDirectoryAccessRule, _
                                          ByVal strTag As String, _
                                          Optional ByVal blnGetInheritance As Boolean = False, _
                                          Optional ByVal blnGetRespectiveRight As Boolean = False, _
                                          Optional ByRef strInheritedObjectType As String = Nothing) As SingleObjectReport
        ' Builds one report row for a rule: account name and SID, apply-to text, obtained-from
        ' text, inherited flag, account status and, optionally, group membership.
        ' strInheritedObjectType is set only when the rule carries an inherited object type.
        Dim blnInheritedObjectPresent As Boolean
        Dim ActiveAccessRights() As Byte
        Dim objSingleObjectReport As SingleObjectReport
        Dim strAccountName As String
        Dim strApplyTo As String
        Dim strSid As String
        Dim blnIsUnknown As Boolean
        Dim lngPermAssignment As Int32
        Dim strADsPath As String
        Try
            objSingleObjectReport = Nothing
            ReDim ActiveAccessRights(100)
            strSid = Nothing
            strApplyTo = Nothing
            strAccountName = String.Empty
            ' GetRules asks for NTAccount identities, so a SecurityIdentifier here means
            ' translation failed. Its name is then resolved through the DC, while an identity that
            ' already is an account name has its SID looked up instead.
            If Not objRule.IdentityReference Is Nothing Then
                If objRule.IdentityReference.GetType Is GetType(SecurityIdentifier) Then
                    strSid = objRule.IdentityReference.ToString
                    DirectoryUtilities.ConvertSIDToAccountName(CType(objRule.IdentityReference, SecurityIdentifier), mstrDCName, strAccountName)
                Else
                    strAccountName = objRule.IdentityReference.ToString
                    strSid = DirectoryUtilities.GetAccountSid(objRule.IdentityReference.ToString, mstrDCName)
                End If
            End If

            ' This flag means the rule is limited to one object class. Four fixed class GUIDs map
            ' directly to the names shown; any other is resolved through the schema, using ADsPath
            ' and the connecting credentials.
            If (objRule.ObjectFlags And ObjectAceFlags.InheritedObjectAceTypePresent) = ObjectAceFlags.InheritedObjectAceTypePresent Then
                If objRule.InheritedObjectType.ToString.ToUpper = "{BF967ABA-0DE6-11D0-A285-00AA003049E2}" Then
                    strApplyTo = "User"
                ElseIf objRule.InheritedObjectType.ToString.ToUpper = "{BF967AA5-0DE6-11D0-A285-00AA003049E2}" Then
                    strApplyTo = "OrganizationalUnit"
                ElseIf objRule.InheritedObjectType.ToString.ToUpper = "{BF967A86-0DE6-11D0-A285-00AA003049E2}" Then
                    strApplyTo = "Computer"
                ElseIf objRule.InheritedObjectType.ToString.ToUpper = "{BF967A9C-0DE6-11D0-A285-00AA003049E2}" Then
                    strApplyTo = "Group"
                Else
                    ' The schema lookup fills strApplyTo through its ByRef argument, and the name
                    ' is used whatever the stored Boolean says.
                    blnInheritedObjectPresent = DirectoryUtilities.GetSchemaNameForGUID(strApplyTo, objRule.InheritedObjectType, ADsPath, mstrUserAccountName, mstrUserPassword)
                    Support.DataUtilities.ConvertFirstLetterToCapital(strApplyTo)
                End If
                ' The bare class name goes back to the caller, which compares it with the parent
                ' type; ApplyTo gets the suffix, so "User" becomes "User objects".
                strInheritedObjectType = strApplyTo
                strApplyTo = strApplyTo & " objects"
            ElseIf objRule.InheritanceType = ActiveDirectorySecurityInheritance.All Then
                ' Without an inherited class, the text follows InheritanceType. All and
                ' SelfAndChildren give the same wording, and the Children value matches no branch,
                ' leaving ApplyTo as Nothing.
                strApplyTo = "This object and all child objects"
            ElseIf objRule.InheritanceType = ActiveDirectorySecurityInheritance.Descendents Then
                strApplyTo = "Child objects only "
            ElseIf objRule.InheritanceType = ActiveDirectorySecurityInheritance.SelfAndChildren Then
                strApplyTo = "This object and all child objects"
            ElseIf objRule.InheritanceType = ActiveDirectorySecurityInheritance.None Then
                strApplyTo = "This object only"
            End If

            ' The row starts with strTag as its permission; FillSpecialPermission passes Nothing
            ' here and sets the name on each clone it makes.
            objSingleObjectReport = New SingleObjectReport()
            objSingleObjectReport.AccessControlType = objRule.AccessControlType.ToString
            objSingleObjectReport.AvailablePermission = strTag
            objSingleObjectReport.IdentityReference = strAccountName
            objSingleObjectReport.ObjectSID = strSid
            ' With blnGetRespectiveRight, the row names the generic right it came from when the
            ' mask equals GenericAll, GenericRead or GenericWrite exactly and the tag differs. For
            ' example, a GenericRead rule reported as "Read Permissions" is obtained from "Read";
            ' any other mask gives "Specifically assigned".
            If blnGetRespectiveRight Then
                If objRule.ActiveDirectoryRights = ActiveDirectoryRights.GenericAll And Not strTag = "Full Control" Then
                    objSingleObjectReport.ObtainedFrom = "Full Control"
                ElseIf objRule.ActiveDirectoryRights = ActiveDirectoryRights.GenericRead And Not strTag = "Read" Then
                    objSingleObjectReport.ObtainedFrom = "Read"
                ElseIf objRule.ActiveDirectoryRights = ActiveDirectoryRights.GenericWrite And Not strTag = "Write" Then
                    objSingleObjectReport.ObtainedFrom = "Write"
                Else
                    objSingleObjectReport.ObtainedFrom = "Specifically assigned"
                End If
            ElseIf Not blnGetInheritance Then
                objSingleObjectReport.ObtainedFrom = "Specifically assigned"
            End If
            If objRule.IsInherited Then
                objSingleObjectReport.IsInherited = "Yes"
            Else
                objSingleObjectReport.IsInherited = "No"
            End If
            objSingleObjectReport.ApplyTO = strApplyTo
            ' Status and membership need a SID; when none was found, those fields are left unset
            ' on the row.
            If Not String.IsNullOrEmpty(strSid) Then
                strADsPath = "LDAP://" & mstrDCName & "/<SID=" & strSid & ">"
                lngPermAssignment = 0
                ' GetAccountStatus checks mobjColCachedDelegTask first, so after the first row for
                ' a SID, later rows for it reuse the stored status and mask.
                objSingleObjectReport.AccountsStatus = GetAccountStatus(strSid, strADsPath, mstrDCName, mstrUserAccountName, mstrUserPassword, blnIsUnknown, lngPermAssignment)

                ' Membership is skipped for unknown accounts and when it was not requested.
                ' Setting it to Nothing makes the row-writing loops produce one row instead of one
                ' per group.
                If mblnIncludeGroupsMembership And Not blnIsUnknown Then
                    objSingleObjectReport.AccountMemberOf = GetGroupMemberShip(strSid, strADsPath, mstrDCName, mstrUserAccountName, mstrUserPassword)
                Else
                    objSingleObjectReport.AccountMemberOf = Nothing
                End If
                ' Only the first row for a SID is cached. Its Memberof is what GetGroupMemberShip
                ' returns for that SID from then on.
                If Not mobjColCachedDelegTask.ContainsKey(strSid) Then
                    mobjColCachedDelegTask.Add(strSid, New With {.AccountStatus = objSingleObjectReport.AccountsStatus, .MaskedAccountStatus = lngPermAssignment, .Memberof = objSingleObjectReport.AccountMemberOf, .IsUnknown = blnIsUnknown})
                End If
            End If

            Return objSingleObjectReport
        Catch objException As Exception
            DirectoryUtilities.WriteToLog(Err.Number, objException.Message, ms_C_CONST_MODULENAME_CONST, "GetAdditionalReports")
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Gets group membership
    ''' </summary>
    Private Function GetGroupMemberShip(ByVal strSID As String, ByVal strADsPath As String, ByVal strDCName As String, _
                                        ByVal strConnectionAccount As String, _
                                        ByVal strPassword As String) As List(Of String)
        ' Answers from mobjColCachedDelegTask when the SID is there; otherwise it asks the Group
        ' helper. Errors are logged and give Nothing, which the row writers treat like an account
        ' with no groups.
        Try
            Dim lstMemberOf As List(Of String) = Nothing
            If mobjColCachedDelegTask.Count > 0 AndAlso mobjColCachedDelegTask.ContainsKey(strSID) Then
                lstMemberOf = mobjColCachedDelegTask.Item(strSID).Memberof
            Else
                ' A new Group helper is created for each uncached lookup with the caller's DC and
                ' credentials, and group names are requested in the Name representation.
                Dim objGroup As New Group(strDCName, strConnectionAccount, strPassword)
                lstMemberOf = objGroup.GetGroupMemberShip(strADsPath, Support.Common.DirectoryObjectRepresentation.Name)
            End If
            Return lstMemberOf
        Catch objException As Exception
            DirectoryUtilities.WriteToLog(Err.Number, objException.Message, ms_C_CONST_MODULENAME_CONST, "GetGroupMemberShip")
            Return Nothing
        End Try
    End Function

    '''*****************************************************************
    ''' <summary>
    ''' Gets account status for report fields
    ''' </summary>
    ''' <returns>Status of object account</returns>
    '''*****************************************************************
    Private Function GetAccountStatus(ByVal strSID As String, _
                                      ByVal strADsPath As String, _
                                      ByVal strDCName As String, _
                                      ByVal strConnectionAccount As String, _
                                      ByVal strPassword As String, _
                                      ByRef blnIsUnknown As Boolean, _
                                      Optional ByRef lngPermAssignment As Int32 = 0) As String
        ' Resolves status in a fixed order: the delegated-task cache, then the well-known
        ' principal list, then the account-filter cache, and only then a live AccountStatusChecker
        ' query. The ByRef outputs blnIsUnknown and lngPermAssignment are filled from whichever
        ' source answers.
        Dim objFindAccount As AccountStatusChecker = Nothing
        Dim strAccountStatus As String
        Try
            If mobjColCachedDelegTask.Count > 0 AndAlso mobjColCachedDelegTask.ContainsKey(strSID) Then
                blnIsUnknown = mobjColCachedDelegTask.Item(strSID).IsUnknown
                strAccountStatus = mobjColCachedDelegTask.Item(strSID).AccountStatus
                lngPermAssignment = mobjColCachedDelegTask.Item(strSID).MaskedAccountStatus
            ElseIf Not WellKnownSecurityPrincipals Is Nothing AndAlso WellKnownSecurityPrincipals.Contains(strSID) Then
                ' Well-known principals are not looked up in the directory; they get a fixed
                ' status name.
                strAccountStatus = Support.Common.AccountsStatus.WellKnownSecurityPrincipals.ToString
                blnIsUnknown = False
                ' The value 16 lies outside the mask of 15 that IsAccountIncluded tests, so these
                ' principals never pass a non-zero account filter.
                lngPermAssignment = 16
            ElseIf mobjColCachedADsPath.Count > 0 And mobjColCachedADsPath.ContainsKey(strSID) Then
                blnIsUnknown = mobjColCachedADsPath.Item(strSID).IsUnknown
                strAccountStatus = mobjColCachedADsPath.Item(strSID).AccountStatus
                lngPermAssignment = mobjColCachedADsPath.Item(strSID).MaskedAccountStatus
            Else
                ' The live checker is given the DC list and the inactivity threshold, and
                ' lngPermAssignment comes back from it as the state mask that IsAccountIncluded
                ' compares with mintAccountsFilter.
                objFindAccount = New AccountStatusChecker(strADsPath, mstrUserAccountName, mstrUserPassword, False, strSID, strDCName)
                objFindAccount._arrDCList = DomainControllersList
                objFindAccount.InactiveThresholdDate = InactiveDateTime
                strAccountStatus = objFindAccount.GetAccountStatus(True, lngPermAssignment)
                blnIsUnknown = objFindAccount.IsUnknown
                ' Checker errors do not stop the run: each one is copied into the report's error
                ' table, and the status obtained is still returned.
                If objFindAccount.IsExceptionOccured Then
                    Dim lstErrors As Dictionary(Of String, String)
                    lstErrors = objFindAccount.GetErrorDetails()
                    For Each objError As KeyValuePair(Of String, String) In lstErrors
                        DirectoryUtilities.SetErrorInfo(DataBasePath, mstrDCName, mstrDCName, mstrTableName, "AccountsStatus " & objError.Key, 0, objError.Value, ms_C_CONST_MODULENAME_CONST, "GetAdditionalReports")
                    Next objError
                End If
            End If
            ' Only the normal path returns here. After a caught exception the method falls through
            ' and returns an empty string, with the ByRef outputs holding whatever was set before
            ' the failure.
            Return strAccountStatus
        Catch objException As ArgumentNullException
            ' An ArgumentNullException is recorded in the report's error table rather than only in
            ' the log.
            DirectoryUtilities.SetErrorInfo(DataBasePath, mstrDCName, mstrDCName, mstrTableName, "ArgumentNullException-AccountsStatus", 0, objException.Message, ms_C_CONST_MODULENAME_CONST, "GetAdditionalReports")
        Catch objException As Exception
            DirectoryUtilities.WriteToLog(Err.Number, objException.Message, ms_C_CONST_MODULENAME_CONST, "GetAccountStatus")
        Finally
            ' The checker is disposed on every path, including after an exception.
            If objFindAccount IsNot Nothing Then
                objFindAccount.Dispose()
            End If
        End Try
        Return String.Empty
    End Function

    ''' <summary>
    ''' Shows the full path of the temp folder
    ''' </summary>
    Private Sub mShowTempFolderPath()

    End Sub

    ''' <summary>
    ''' Handles the cancellation of the report collection.
    ''' </summary>
    Private Sub objProcessingDlg_onReportCollectionCanceled() Handles objProcessingDlg.onReportCollectionCanceled
        ' Records the cancellation and immediately writes status "C" for the report table through
        ' SetReportCollectionStatus.
        mblnIsCancelled = True
        SetReportCollectionStatus()
    End Sub

    ''' <summary>
    ''' Recognises fixed rule patterns that make up delegated tasks and ORs one bit per pattern into
    ''' the trustee's CumulativeAccessMaskValue in dicDelegatedTask, keyed by account name.
    ''' FillPrivileges later reads some of these bits. One rule may set several bits, and setting a
    ''' bit that is already set has no further effect.
    ''' </summary>
    Private Function mGetDelegatedKey(ByRef strObjectType As String, ByRef rule As ActiveDirectoryAccessRule, ByRef dicDelegatedTask As Dictionary(Of String, AccountAccessEntry)) As Object
        Dim intMask As Int32
        Dim objAccessEntry As AccountAccessEntry
        Dim strTrusteeForKey As String
        Dim strAccesControlType As String
        Dim strTrustee As String
        Try
            strTrustee = String.Empty
            strTrusteeForKey = Nothing
            strAccesControlType = String.Empty

            ' Only Allow rules count toward delegated tasks; Deny rules exit before any lookup.
            If rule.AccessControlType = AccessControlType.Allow Then
                strAccesControlType = "Allow"
            ElseIf rule.AccessControlType = AccessControlType.Deny Then
                strAccesControlType = "Deny"
            End If
            If strAccesControlType = "Deny" Then
                Exit Function
            End If

            ' strTrustee is the dictionary key and ends up as the account name, while
            ' strTrusteeForKey holds the SID used for status lookups. For a SecurityIdentifier
            ' rule, the name is resolved through the DC.
            strTrustee = rule.IdentityReference.ToString

            If rule.IdentityReference.GetType Is GetType(SecurityIdentifier) Then
                strTrusteeForKey = rule.IdentityReference.ToString
                DirectoryUtilities.ConvertSIDToAccountName(CType(rule.IdentityReference, SecurityIdentifier), mstrDCName, strTrustee)
            Else
                strTrusteeForKey = DirectoryUtilities.GetAccountSid(rule.IdentityReference.ToString, mstrDCName)
            End If

            ' Exact GenericAll on one of the listed inherited classes sets that class's Full
            ' Control bit. For any other inherited class intMask stays 0, which leaves an existing
            ' entry unchanged but still creates a new entry through FillExtendedReports.
            If rule.ActiveDirectoryRights = ActiveDirectoryRights.GenericAll Then
                If rule.InheritedObjectType.ToString.ToUpper = "BF967ABA-0DE6-11D0-A285-00AA003049E2" Then ' User Object
                    intMask = 32768
                ElseIf rule.InheritedObjectType.ToString.ToUpper = "BF967A9C-0DE6-11D0-A285-00AA003049E2" Then ' Group Object
                    intMask = 65536
                ElseIf rule.InheritedObjectType.ToString.ToUpper = "4828CC14-1437-45BC-9B07-AD6F015E5F28" Then ' InetOrgPerson Object
                    intMask = 131072
                ElseIf String.Compare(rule.InheritedObjectType.ToString, "ab857078-0142-4406-945b-34c9b6b13372", True) = 0 Then
                    intMask = 2097152
                End If

                ' A missing key makes the dictionary indexer throw KeyNotFoundException. The Catch
                ' treats that as a new trustee, and FillExtendedReports adds it with this bit; the
                ' same pattern repeats for each bit below.
                Try
                    ' For Full Control
                    objAccessEntry = dicDelegatedTask(strTrustee)
                    objAccessEntry.CumulativeAccessMaskValue = objAccessEntry.CumulativeAccessMaskValue Or intMask
                Catch objExp As Exception
                    FillExtendedReports(dicDelegatedTask, strTrustee, intMask, strTrusteeForKey)
                End Try
            End If

            ' ReadProperty must be the whole mask. For example, a rule granting ReadProperty and
            ' WriteProperty sets neither bit 8 nor bit 8192.
            If rule.ActiveDirectoryRights = ActiveDirectoryRights.ReadProperty Then
                If rule.InheritedObjectType.ToString.ToUpper = "BF967ABA-0DE6-11D0-A285-00AA003049E2" Then ' User object 
                    Try
                        objAccessEntry = dicDelegatedTask(strTrustee)
                        objAccessEntry.CumulativeAccessMaskValue = objAccessEntry.CumulativeAccessMaskValue Or 8
                    Catch objExp As Exception
                        FillExtendedReports(dicDelegatedTask, strTrustee, 8, strTrusteeForKey)
                    End Try
                End If
                If rule.InheritedObjectType.ToString.ToUpper = "4828CC14-1437-45BC-9B07-AD6F015E5F28" Then 'For InetOrgPerson Object
                    Try
                        objAccessEntry = dicDelegatedTask(strTrustee)
                        objAccessEntry.CumulativeAccessMaskValue = objAccessEntry.CumulativeAccessMaskValue Or 8192
                    Catch objExp As Exception
                        FillExtendedReports(dicDelegatedTask, strTrustee, 8192, strTrusteeForKey)
                    End Try
                End If
            End If

            ' Read plus write of the labelled member property on group objects sets bit 32; both
            ' bits must be present, and extra rights are allowed.
            If rule.ObjectType.ToString.ToUpper = "BF9679C0-0DE6-11D0-A285-00AA003049E2" Then ' "Member" property
                If rule.InheritedObjectType.ToString.ToUpper = "BF967A9C-0DE6-11D0-A285-00AA003049E2" Then ' Group object
                    'For read and write member
                    If (rule.ActiveDirectoryRights And (ActiveDirectoryRights.ReadProperty Or ActiveDirectoryRights.WriteProperty)) = (ActiveDirectoryRights.ReadProperty Or ActiveDirectoryRights.WriteProperty) Then
                        Try
                            objAccessEntry = dicDelegatedTask(strTrustee)
                            objAccessEntry.CumulativeAccessMaskValue = objAccessEntry.CumulativeAccessMaskValue Or 32
                        Catch ex As Exception
                            FillExtendedReports(dicDelegatedTask, strTrustee, 32, strTrusteeForKey)
                        End Try
                    End If
                End If
            End If

            ' Create and delete child for the labelled class must be exactly the rule's mask: user
            ' objects give bit 1, group objects 16 and inetOrgPerson objects 1024.
            If rule.ObjectType.ToString.ToUpper = "BF967ABA-0DE6-11D0-A285-00AA003049E2" Then 'For User Object
                If rule.ActiveDirectoryRights = (ActiveDirectoryRights.CreateChild Or ActiveDirectoryRights.DeleteChild) Then
                    Try
                        ' for Create Delete All Childs
                        objAccessEntry = dicDelegatedTask(strTrustee)
                        objAccessEntry.CumulativeAccessMaskValue = objAccessEntry.CumulativeAccessMaskValue Or 1
                    Catch ex As Exception
                        FillExtendedReports(dicDelegatedTask, strTrustee, 1, strTrusteeForKey)
                    End Try
                End If
            End If

            If rule.ObjectType.ToString.ToUpper = "BF967A9C-0DE6-11D0-A285-00AA003049E2" Then  'Group object
                If rule.ActiveDirectoryRights = (ActiveDirectoryRights.CreateChild Or ActiveDirectoryRights.DeleteChild) Then
                    Try
                        ' for Create & Delete All Childs
                        objAccessEntry = dicDelegatedTask(strTrustee)
                        objAccessEntry.CumulativeAccessMaskValue = objAccessEntry.CumulativeAccessMaskValue Or 16
                    Catch ex As Exception
                        FillExtendedReports(dicDelegatedTask, strTrustee, 16, strTrusteeForKey)
                    End Try
                End If
            End If

            If rule.ObjectType.ToString.ToUpper = "4828CC14-1437-45BC-9B07-AD6F015E5F28" Then 'InetOrgPerson object
                If rule.ActiveDirectoryRights = (ActiveDirectoryRights.CreateChild Or ActiveDirectoryRights.DeleteChild) Then
                    Try
                        ' For Create Delete All Childs
                        objAccessEntry = dicDelegatedTask(strTrustee)
                        objAccessEntry.CumulativeAccessMaskValue = objAccessEntry.CumulativeAccessMaskValue Or 1024
                    Catch ex As Exception
                        FillExtendedReports(dicDelegatedTask, strTrustee, 1024, strTrusteeForKey)
                    End Try
                End If
            End If

            ' For the labelled pwdLastSet property, read plus write sets 2 or 2048 according to
            ' the inherited class, while a mask of WriteProperty alone sets 524288 or 262144.
            ' FillPrivileges uses the latter bits to choose which privilege list to show.
            If rule.ObjectType.ToString.ToUpper = "BF967A0A-0DE6-11D0-A285-00AA003049E2" Then 'pwdLastSet property
                If (rule.ActiveDirectoryRights And (ActiveDirectoryRights.ReadProperty Or ActiveDirectoryRights.WriteProperty)) = (ActiveDirectoryRights.ReadProperty Or ActiveDirectoryRights.WriteProperty) Then
                    If rule.InheritedObjectType.ToString.ToUpper = "BF967ABA-0DE6-11D0-A285-00AA003049E2" Then 'User Object
                        Try
                            objAccessEntry = dicDelegatedTask(strTrustee)
                            objAccessEntry.CumulativeAccessMaskValue = objAccessEntry.CumulativeAccessMaskValue Or 2
                        Catch ex As Exception
                            FillExtendedReports(dicDelegatedTask, strTrustee, 2, strTrusteeForKey)
                        End Try
                    End If
                    If rule.InheritedObjectType.ToString.ToUpper = "4828CC14-1437-45BC-9B07-AD6F015E5F28" Then ' InetOrgPerson object
                        Try
                            objAccessEntry = dicDelegatedTask(strTrustee)
                            objAccessEntry.CumulativeAccessMaskValue = objAccessEntry.CumulativeAccessMaskValue Or 2048
                        Catch ex As Exception
                            FillExtendedReports(dicDelegatedTask, strTrustee, 2048, strTrusteeForKey)
                        End Try
                    End If
                End If
                If rule.ActiveDirectoryRights = ActiveDirectoryRights.WriteProperty Then
                    If rule.InheritedObjectType.ToString.ToUpper = "BF967ABA-0DE6-11D0-A285-00AA003049E2" Then 'User Object
                        Try
                            objAccessEntry = dicDelegatedTask(strTrustee)
                            objAccessEntry.CumulativeAccessMaskValue = objAccessEntry.CumulativeAccessMaskValue Or 524288
                        Catch ex As Exception
                            FillExtendedReports(dicDelegatedTask, strTrustee, 524288, strTrusteeForKey)
                        End Try
                    End If
                    If rule.InheritedObjectType.ToString.ToUpper = "4828CC14-1437-45BC-9B07-AD6F015E5F28" Then ' InetOrgPerson object
                        Try
                            objAccessEntry = dicDelegatedTask(strTrustee)
                            objAccessEntry.CumulativeAccessMaskValue = objAccessEntry.CumulativeAccessMaskValue Or 262144
                        Catch ex As Exception
                            FillExtendedReports(dicDelegatedTask, strTrustee, 262144, strTrusteeForKey)
                        End Try
                    End If
                End If
            End If

            ' Compared case-insensitively instead of by upper-casing. This pattern requires no
            ' inherited class and both child bits, and sets 1048576.
            If String.Compare(rule.ObjectType.ToString, "ab857078-0142-4406-945b-34c9b6b13372", True) = 0 Then
                If rule.InheritedObjectType = Guid.Empty Then
                    If (rule.ActiveDirectoryRights And (ActiveDirectoryRights.CreateChild Or ActiveDirectoryRights.DeleteChild)) = (ActiveDirectoryRights.CreateChild Or ActiveDirectoryRights.DeleteChild) Then
                        Try
                            objAccessEntry = dicDelegatedTask(strTrustee)
                            objAccessEntry.CumulativeAccessMaskValue = objAccessEntry.CumulativeAccessMaskValue Or 1048576
                        Catch ex As Exception
                            FillExtendedReports(dicDelegatedTask, strTrustee, 1048576, strTrusteeForKey)
                        End Try
                    End If
                End If
            End If

            ' The labelled reset-password right sets 4 for user objects and 4096 for inetOrgPerson
            ' objects, without any check of the rule's mask.
            If rule.ObjectType.ToString.ToUpper = "00299570-246D-11D0-A768-00AA006E0529" Then 'Reset Password
                If rule.InheritedObjectType.ToString.ToUpper = "BF967ABA-0DE6-11D0-A285-00AA003049E2" Then 'User Object
                    Try
                        objAccessEntry = dicDelegatedTask(strTrustee)
                        objAccessEntry.CumulativeAccessMaskValue = objAccessEntry.CumulativeAccessMaskValue Or 4
                    Catch ex As Exception
                        FillExtendedReports(dicDelegatedTask, strTrustee, 4, strTrusteeForKey)
                    End Try
                End If
                If rule.InheritedObjectType.ToString.ToUpper = "4828CC14-1437-45BC-9B07-AD6F015E5F28" Then 'InetOrgPerson Object
                    Try
                        objAccessEntry = dicDelegatedTask(strTrustee)
                        objAccessEntry.CumulativeAccessMaskValue = objAccessEntry.CumulativeAccessMaskValue Or 4096
                    Catch ex As Exception
                        FillExtendedReports(dicDelegatedTask, strTrustee, 4096, strTrusteeForKey)
                    End Try
                End If
            End If

            ' Read plus write on this property GUID sets 64, and on the next GUID sets 128,
            ' whatever the inherited class.
            If rule.ObjectType.ToString.ToUpper = "F30E3BBF-9FF0-11D1-B603-0000F80367C1" Then
                If (rule.ActiveDirectoryRights And (ActiveDirectoryRights.ReadProperty Or ActiveDirectoryRights.WriteProperty)) = (ActiveDirectoryRights.ReadProperty Or ActiveDirectoryRights.WriteProperty) Then
                    Try
                        objAccessEntry = dicDelegatedTask(strTrustee)
                        objAccessEntry.CumulativeAccessMaskValue = objAccessEntry.CumulativeAccessMaskValue Or 64
                    Catch ex As Exception
                        FillExtendedReports(dicDelegatedTask, strTrustee, 64, strTrusteeForKey)
                    End Try
                End If
            End If

            If rule.ObjectType.ToString.ToUpper = "F30E3BBE-9FF0-11D1-B603-0000F80367C1" Then
                If (rule.ActiveDirectoryRights And (ActiveDirectoryRights.ReadProperty Or ActiveDirectoryRights.WriteProperty)) = (ActiveDirectoryRights.ReadProperty Or ActiveDirectoryRights.WriteProperty) Then
                    Try
                        objAccessEntry = dicDelegatedTask(strTrustee)
                        objAccessEntry.CumulativeAccessMaskValue = objAccessEntry.CumulativeAccessMaskValue Or 128
                    Catch ex As Exception
                        FillExtendedReports(dicDelegatedTask, strTrustee, 128, strTrusteeForKey)
                    End Try
                End If
            End If

            ' The two labelled policy-result rights set 256 and 512, whatever the rule's mask.
            If rule.ObjectType.ToString.ToUpper = "B7B1B3DD-AB09-4242-9E30-9980E5D322F7" Then 'Generate Resultant Set of Policy (Planning)
                Try
                    objAccessEntry = dicDelegatedTask(strTrustee)
                    objAccessEntry.CumulativeAccessMaskValue = objAccessEntry.CumulativeAccessMaskValue Or 256
                Catch ex As Exception
                    FillExtendedReports(dicDelegatedTask, strTrustee, 256, strTrusteeForKey)
                End Try
            End If

            If rule.ObjectType.ToString.ToUpper = "B7B1B3DE-AB09-4242-9E30-9980E5D322F7" Then 'Generate Resultant Set of Policy (Logging)
                Try
                    objAccessEntry = dicDelegatedTask(strTrustee)
                    objAccessEntry.CumulativeAccessMaskValue = objAccessEntry.CumulativeAccessMaskValue Or 512
                Catch ex As Exception
                    FillExtendedReports(dicDelegatedTask, strTrustee, 512, strTrusteeForKey)
                End Try
            End If

            ' CreateChild as the exact mask, on the labelled class, sets 16384.
            If rule.ObjectType.ToString.ToUpper = "BF967A86-0DE6-11D0-A285-00AA003049E2" Then
                If rule.ActiveDirectoryRights = ActiveDirectoryRights.CreateChild Then ' Create computer objects
                    Try
                        objAccessEntry = dicDelegatedTask(strTrustee)
                        objAccessEntry.CumulativeAccessMaskValue = objAccessEntry.CumulativeAccessMaskValue Or 16384
                    Catch ex As Exception
                        FillExtendedReports(dicDelegatedTask, strTrustee, 16384, strTrusteeForKey)
                    End Try
                End If
            End If

            If rule.ObjectType.ToString.ToUpper = "F30E3BBF-9FF0-11D1-B603-0000F80367C1" Then
                If (rule.ActiveDirectoryRights And (ActiveDirectoryRights.ReadProperty Or ActiveDirectoryRights.WriteProperty)) = (ActiveDirectoryRights.ReadProperty Or ActiveDirectoryRights.WriteProperty) Then
                    Try
                        objAccessEntry = dicDelegatedTask(strTrustee)
                        objAccessEntry.CumulativeAccessMaskValue = objAccessEntry.CumulativeAccessMaskValue Or 64
                    Catch ex As Exception
                        FillExtendedReports(dicDelegatedTask, strTrustee, 64, strTrusteeForKey)
                    End Try
                End If
            End If

            If rule.ObjectType.ToString.ToUpper = "F30E3BBE-9FF0-11D1-B603-0000F80367C1" Then
                If (rule.ActiveDirectoryRights And (ActiveDirectoryRights.ReadProperty Or ActiveDirectoryRights.WriteProperty)) = (ActiveDirectoryRights.ReadProperty Or ActiveDirectoryRights.WriteProperty) Then
                    Try
                        objAccessEntry = dicDelegatedTask(strTrustee)
                        objAccessEntry.CumulativeAccessMaskValue = objAccessEntry.CumulativeAccessMaskValue Or 128
                    Catch ex As Exception
                        FillExtendedReports(dicDelegatedTask, strTrustee, 128, strTrusteeForKey)
                    End Try
                End If
            End If

        Catch objException As Exception
            DirectoryUtilities.WriteToLog(Err.Number, objException.Message, ms_C_CONST_MODULENAME_CONST, "CheckDelegatedRights")
        End Try
    End Function

    ''' <summary>
    ''' Adds a new trustee entry with the given mask through the shared helper, then fills its
    ''' status and, when requested and known, its group membership using the SID in
    ''' strTrusteeForKey. The entry is read back by strTrustee, so the helper must add it under that
    ''' key.
    ''' </summary>
    Private Sub FillExtendedReports(ByRef dicDelegatedTask As Dictionary(Of String, AccountAccessEntry), _
                                    ByVal strTrustee As String, _
                                    ByRef lngMask As Integer, _
                                    ByVal strTrusteeForKey As String)
        Dim blnIsUnknown As Boolean
        Dim strADsPath As String
        Try
            DirectoryUtilities.AddDelegatedRightInfoToCollection(dicDelegatedTask, strTrustee, lngMask, strTrusteeForKey)

            strADsPath = "LDAP://" & mstrDCName & "/<SID=" & strTrusteeForKey & ">"

            ' Fetch account status
            dicDelegatedTask(strTrustee).AccountsStatus = GetAccountStatus(strTrusteeForKey, strADsPath, mstrDCName, _
                                                                           mstrUserAccountName, mstrUserPassword, blnIsUnknown)

            ' blnIsUnknown comes from the GetAccountStatus call just before, so in this path
            ' unknown accounts never get a membership lookup.
            If mblnIncludeGroupsMembership And Not blnIsUnknown Then
                dicDelegatedTask(strTrustee).AccountMemberOf = GetGroupMemberShip(strTrusteeForKey, strADsPath, _
                                      mstrDCName, mstrUserAccountName, mstrUserPassword)
            End If

        Catch objException As Exception
            DirectoryUtilities.WriteToLog(Err.Number, objException.Message, ms_C_CONST_MODULENAME_CONST, "AddPowerSearchDelegatedRights")
        End Try
    End Sub

    ''' <summary>
    ''' Gets the accesses for the delegated objects
    ''' </summary>
    ''' <param name="strObjectType">type of the object (e.g. User)</param>
    ''' <param name="objCol">object access collection</param>
    ''' <param name="dicDeligatedTask">Dictionary containing all delegated objects</param>
    Private Sub GeneralPermissionDelegatedCheck(ByRef strObjectType As String, _
                                                ByRef objCol As AuthorizationRuleCollection, _
                                                ByRef dicDeligatedTask As Dictionary(Of String, AccountAccessEntry))
        ' Passes False to CheckRuleFilters, so the Allow/Deny selection is not applied here;
        ' mGetDelegatedKey drops Deny rules itself. strObjectType is passed through unchanged.
        Dim rule As ActiveDirectoryAccessRule
        For Each rule In objCol
            If CheckRuleFilters(rule, False) Then
                mGetDelegatedKey(strObjectType, rule, dicDeligatedTask)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Sets the rejected permissions as other permissions of the reports added since the last call
    ''' </summary>
    Private Sub SetOtherPermissions(ByRef lstSingleObjectReport As List(Of SingleObjectReport), ByVal lstRejectedPermission As List(Of String))
        ' Assigns the same rejected-name list to every report from index mintCombinedCount to the
        ' end, skipping Full Control rows, and then moves the start index to the current count.
        ' Example: after reports 0 and 1 were tagged, a rule adding reports 2 and 3 tags only
        ' those two and moves the index to 4.
        Dim intCount As Integer = lstSingleObjectReport.Count
        Dim intIndex As Integer
        For intIndex = mintCombinedCount To intCount - 1
            If lstSingleObjectReport(intIndex).AvailablePermission <> "Full Control" Then
                lstSingleObjectReport(intIndex).OtherPermissions = lstRejectedPermission
            End If
        Next
        mintCombinedCount = intCount
        intCount = 0
    End Sub

    ''' <summary>
    ''' Raised and handled inside this class as a call that returns, through the ByRef LocalCount,
    ''' the number of groups in a membership list.
    ''' </summary>
    Private Delegate Sub AddPermission_EventHandler(ByVal MemberOf As List(Of String), ByRef LocalCount As Integer)
    Private Event ReportAccountGroupMembership As AddPermission_EventHandler

    ''' <summary>
    ''' Nothing counts as 0, so the row loops that follow write exactly one row with an empty Member
    ''' of value.
    ''' </summary>
    Private Sub CountMemberOf(ByVal MemberOf As List(Of String), ByRef LocalCount As Integer) Handles Me.ReportAccountGroupMembership
        If MemberOf IsNot Nothing Then
            LocalCount = MemberOf.Count
        Else
            LocalCount = 0
        End If
    End Sub

    ''' <summary>
    ''' Writes each report of each object as rows on the late-bound objDataCommand, using AddNew,
    ''' assignment by column name and Update. The report lists in vobjDataArray are consumed, each
    ''' report being removed once it is written.
    ''' </summary>
    Private Sub mFillDataToDDB(ByRef vobjDataArray As SingleObjectWholeReports, _
                               ByRef vstrObjectName As String, _
                               ByRef vstrObjectType As String, _
                               ByRef vstrObjectDNSDomainName As String, _
                               ByRef objDataCommand As Object)
        Dim cnt As Int32
        Dim KeyPair As KeyValuePair(Of String, List(Of SingleObjectReport))
        Dim LocalCount As Int32
        Dim lngOtherPermCount As Int16
        Try
            If vobjDataArray IsNot Nothing Then
                ' This loop is for each object
                For Each KeyPair In vobjDataArray.ObjectWholeReport
                    Try
                        ' Each pass takes the head of the list, and RemoveAt(0) then drops it,
                        ' Nothing entries included, so the loop ends when the list is empty.
                        Do While KeyPair.Value.Count <> 0
                            If KeyPair.Value(0) IsNot Nothing Then
                                LocalCount = 0
                                ' LocalCount becomes the number of groups the account belongs to.
                                ' Each Do...Loop While writes one row per group, taking groups
                                ' from the last index down: groups A, B, C give rows with C, B, A,
                                ' and a count of 0 still gives one row.
                                RaiseEvent ReportAccountGroupMembership(KeyPair.Value(0).AccountMemberOf, LocalCount)
                                'Case of not checking the parent/child permission
                                If Not mblnIsExactMatchForPermissions Then
                                    ' Without exact matching, OtherPermissions must be a list.
                                    ' Each rejected name multiplies the rows, so 2 names and 3
                                    ' groups give 6 rows.
                                    cnt = KeyPair.Value(0).OtherPermissions.Count

                                    ' This loop is for Each Row, Some Objects can have multiple roles
                                    If cnt > 0 Then
                                        For lngOtherPermCount = 0 To cnt - 1
                                            ' The group count is taken again for each rejected
                                            ' name, because the inner loop runs it down to 0.
                                            RaiseEvent ReportAccountGroupMembership(KeyPair.Value(0).AccountMemberOf, LocalCount)
                                            Do ' LocalCount is Count of Member Of
                                                objDataCommand.AddNew()
                                                objDataCommand("DomainName") = mstrDomainName
                                                objDataCommand("HostName") = mstrDCName
                                                ' -------------- Populate the columns of the Tables -----------------
                                                objDataCommand("Object Name") = vstrObjectName
                                                objDataCommand("Object Type") = vstrObjectType
                                                objDataCommand("Fully qualified domain name of object") = vstrObjectDNSDomainName
                                                objDataCommand("Account Name") = KeyPair.Value(0).IdentityReference
                                                objDataCommand("SID") = KeyPair.Value(0).ObjectSID
                                                objDataCommand("Permissions") = KeyPair.Value(0).AvailablePermission
                                                objDataCommand("Obtained From") = KeyPair.Value(0).ObtainedFrom
                                                objDataCommand("Other Permissions") = KeyPair.Value(0).OtherPermissions(lngOtherPermCount)
                                                objDataCommand("Inherited") = KeyPair.Value(0).IsInherited
                                                objDataCommand("Type") = KeyPair.Value(0).AccessControlType
                                                objDataCommand("Apply To") = KeyPair.Value(0).ApplyTO
                                                objDataCommand("Account Status") = KeyPair.Value(0).AccountsStatus
                                                If mblnIncludeGroupsMembership Then
                                                    If Not KeyPair.Value(0).AccountMemberOf Is Nothing Then
                                                        If KeyPair.Value(0).AccountMemberOf.Count > 0 Then
                                                            ' Rows stop only when LocalCount reaches 0, and only
                                                            ' this branch decrements it. This relies on
                                                            ' AccountMemberOf being Nothing or empty whenever
                                                            ' group membership is not included.
                                                            objDataCommand("Member of") = KeyPair.Value(0).AccountMemberOf(LocalCount - 1)
                                                            LocalCount = LocalCount - 1
                                                        Else
                                                            LocalCount = 0
                                                            objDataCommand("Member of") = String.Empty
                                                        End If
                                                    Else
                                                        LocalCount = 0
                                                        objDataCommand("Member of") = String.Empty
                                                    End If
                                                End If

                                                objDataCommand.Update()
                                            Loop While LocalCount > 0
                                        Next lngOtherPermCount
                                    Else
                                        Do ' LocalCount is Count of Member Of
                                            objDataCommand.AddNew()
                                            objDataCommand("DomainName") = mstrDomainName
                                            objDataCommand("HostName") = mstrDCName
                                            ' -------------- Populate the columns of the Tables -----------------
                                            objDataCommand("Object Name") = vstrObjectName
                                            objDataCommand("Object Type") = vstrObjectType
                                            objDataCommand("Fully qualified domain name of object") = vstrObjectDNSDomainName
                                            objDataCommand("Account Name") = KeyPair.Value(0).IdentityReference
                                            objDataCommand("SID") = KeyPair.Value(0).ObjectSID
                                            objDataCommand("Permissions") = KeyPair.Value(0).AvailablePermission
                                            objDataCommand("Obtained From") = KeyPair.Value(0).ObtainedFrom
                                            objDataCommand("Other Permissions") = String.Empty
                                            objDataCommand("Inherited") = KeyPair.Value(0).IsInherited
                                            objDataCommand("Type") = KeyPair.Value(0).AccessControlType
                                            objDataCommand("Apply To") = KeyPair.Value(0).ApplyTO
                                            objDataCommand("Account Status") = KeyPair.Value(0).AccountsStatus
                                            If mblnIncludeGroupsMembership Then
                                                If Not KeyPair.Value(0).AccountMemberOf Is Nothing Then
                                                    If KeyPair.Value(0).AccountMemberOf.Count > 0 Then
                                                        objDataCommand("Member of") = KeyPair.Value(0).AccountMemberOf(LocalCount - 1)
                                                        LocalCount = LocalCount - 1
                                                    Else
                                                        LocalCount = 0
                                                        objDataCommand("Member of") = String.Empty
                                                    End If
                                                Else
                                                    LocalCount = 0
                                                    objDataCommand("Member of") = String.Empty
                                                End If
                                            End If

                                            objDataCommand.Update()
                                        Loop While LocalCount > 0
                                    End If
                                Else
                                    ' Case of checking the parent/child permission
                                    Do ' LocalCount contains count of MemberOf
                                        ' Exact matching writes no Other Permissions value, only
                                        ' one row per group for each report.
                                        objDataCommand.AddNew()
                                        objDataCommand("DomainName") = mstrDomainName
                                        objDataCommand("HostName") = mstrDCName
                                        ' -------------- Populate the columns of the Tables -----------------
                                        objDataCommand("Object Name") = vstrObjectName
                                        objDataCommand("Object Type") = vstrObjectType
                                        objDataCommand("Fully qualified domain name of object") = vstrObjectDNSDomainName
                                        objDataCommand("Account Name") = KeyPair.Value(0).IdentityReference
                                        objDataCommand("SID") = KeyPair.Value(0).ObjectSID
                                        objDataCommand("Permissions") = KeyPair.Value(0).AvailablePermission
                                        objDataCommand("Obtained From") = KeyPair.Value(0).ObtainedFrom
                                        objDataCommand("Inherited") = KeyPair.Value(0).IsInherited
                                        objDataCommand("Type") = KeyPair.Value(0).AccessControlType
                                        objDataCommand("Apply To") = KeyPair.Value(0).ApplyTO
                                        objDataCommand("Account Status") = KeyPair.Value(0).AccountsStatus
                                        If mblnIncludeGroupsMembership Then
                                            If Not KeyPair.Value(0).AccountMemberOf Is Nothing Then
                                                If KeyPair.Value(0).AccountMemberOf.Count > 0 Then
                                                    objDataCommand("Member of") = KeyPair.Value(0).AccountMemberOf(LocalCount - 1)
                                                    LocalCount = LocalCount - 1
                                                Else
                                                    LocalCount = 0
                                                    objDataCommand("Member of") = String.Empty
                                                End If
                                            Else
                                                LocalCount = 0
                                                objDataCommand("Member of") = String.Empty
                                            End If
                                        End If

                                        objDataCommand.Update()
                                    Loop While LocalCount > 0
                                End If
                            End If
                            KeyPair.Value.RemoveAt(0)
                        Loop
                    Catch objException As NullReferenceException
                        ' A NullReferenceException abandons the current object after logging; its
                        ' remaining reports stay in the list, and the next object is processed.
                        DirectoryUtilities.WriteToLog(Err.Number, "NullReferenceException - " & objException.Message, ms_C_CONST_MODULENAME_CONST, "FillDataToDDB-Nondelegated")
                    End Try
                Next
            End If
        Catch objException As Exception
            DirectoryUtilities.WriteToLog(Err.Number, objException.Message, ms_C_CONST_MODULENAME_CONST, "FillDataToDDB-Nondelegated")
        End Try

    End Sub

    ''' <summary>
    ''' For each account entry with delegated tasks, the combining call fills the standard and
    ''' extended right dictionaries, and AddData writes that account's rows when the call returns
    ''' True. Both dictionaries are then cleared, so no names carry over to the next account.
    ''' </summary>
    Private Sub mFillDataToDDBDeligated(ByRef objCol As List(Of AccountAccessEntry), _
                                        ByRef strObjectName As String, _
                                        ByRef strObjectType As String, _
                                        ByRef strObjectDNSDomainName As String, _
                                        ByRef objDataCommand As Object)
        Dim dicStandardRights As Dictionary(Of String, List(Of String)) = Nothing
        Dim dicExtendedRights As Dictionary(Of String, List(Of String)) = Nothing
        Dim rule As AccountAccessEntry
        Try
            If Not objCol.Count = 0 Then
                dicStandardRights = New Dictionary(Of String, List(Of String))
                dicExtendedRights = New Dictionary(Of String, List(Of String))

                For Each rule In objCol
                    ' Entries with no delegated tasks are skipped without touching the
                    ' dictionaries.
                    If rule.DelegatedTasks.Count > 0 Then
                        If CombiningObtainedDelegatedTaskAndExtendedRight(rule.DelegatedTasks, rule.CumulativeAccessMaskValue, dicStandardRights, dicExtendedRights) Then
                            AddData(rule, strObjectName, strObjectType, strObjectDNSDomainName, rule.AccountName, rule.AccountSID, dicStandardRights, dicExtendedRights, objDataCommand)
                        End If
                        dicStandardRights.Clear()
                        dicExtendedRights.Clear()
                    End If
                Next
                dicStandardRights = Nothing
                dicExtendedRights = Nothing
            End If
        Catch objException As Exception
            DirectoryUtilities.WriteToLog(Err.Number, objException.Message, ms_C_CONST_MODULENAME_CONST, "FillDataToDDB-Delegated")
        Finally
            dicStandardRights = Nothing
            dicExtendedRights = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Writes delegated-task rows for one account. With exact matching, it writes one row per
    ''' standard permission per group; otherwise each standard permission is paired with every
    ''' extended permission, per group. Standard lists are consumed with RemoveAt(0), while extended
    ''' lists are only read and are reused for each standard permission.
    ''' </summary>
    Private Sub AddData(ByVal rule As AccountAccessEntry, _
                        ByVal strObjectName As String, _
                        ByRef strObjectType As String, _
                        ByRef strObjectDNSDomainName As String, _
                        ByRef strAccountName As String, _
                        ByRef strAccountSid As String, _
                        ByRef dicStandardRights As Dictionary(Of String, List(Of String)), _
                        ByRef dicExtendedRights As Dictionary(Of String, List(Of String)), _
                        ByRef objCom As Object)
        Dim strKey As String = Nothing
        Dim strOtherKey As String = Nothing
        Dim blnIsUnknown As Boolean = False
        Dim lngPermAssignment As Int16 = 0
        Dim LocalCount As Int32
        Dim KeyPairS As KeyValuePair(Of String, List(Of String))
        Dim KeyPairE As KeyValuePair(Of String, List(Of String))
        Dim strOtherPermission As String
        Try
            LocalCount = 0
            If mblnIsExactMatchForPermissions Then
                ' Case of Checking the Parent Permission
                For Each KeyPairS In dicStandardRights
                    RaiseEvent ReportAccountGroupMembership(rule.AccountMemberOf, LocalCount)
                    Do While KeyPairS.Value.Count > 0
                        RaiseEvent ReportAccountGroupMembership(rule.AccountMemberOf, LocalCount)
                        Do  ' LocalCount is Numbers of Membership
                            objCom.AddNew()
                            objCom("DomainName") = mstrDomainName
                            objCom("HostName") = mstrDCName
                            ' -------------- Populate the columns of the Tables -----------------
                            objCom("Object Name") = strObjectName
                            objCom("Object Type") = strObjectType
                            objCom("Fully qualified domain name of object") = strObjectDNSDomainName
                            objCom("Account Name") = strAccountName
                            objCom("SID") = strAccountSid
                            objCom("Permission Task Name") = KeyPairS.Key
                            objCom("Permissions") = KeyPairS.Value(0)
                            objCom("Account Status") = rule.AccountsStatus
                            If mblnIncludeGroupsMembership Then
                                If Not rule.AccountMemberOf Is Nothing Then
                                    If rule.AccountMemberOf.Count > 0 Then
                                        ' Groups are taken from the last index down, as in
                                        ' mFillDataToDDB. The loop ends only at 0, so
                                        ' AccountMemberOf must be Nothing or empty when membership
                                        ' is not included.
                                        objCom("Member of") = rule.AccountMemberOf(LocalCount - 1)
                                        LocalCount = LocalCount - 1
                                    Else
                                        LocalCount = 0
                                        objCom("Member of") = String.Empty
                                    End If
                                Else
                                    LocalCount = 0
                                    objCom("Member of") = String.Empty
                                End If
                            End If
                            objCom.Update()
                        Loop While LocalCount > 0
                        ' Each standard permission is removed once its rows are written, so the
                        ' dictionary's lists are empty when AddData returns.
                        KeyPairS.Value.RemoveAt(0)
                    Loop
                Next KeyPairS
            Else
                ' Case of not checking Parent Permission
                For Each KeyPairS In dicStandardRights ' Standard right
                    Do While KeyPairS.Value.Count > 0
                        ' Example: a standard task with permissions p1 and p2 and an extended task
                        ' with o1, o2 and o3 give 2 × 3 = 6 rows when no groups apply, each row
                        ' carrying both task names.
                        If dicExtendedRights.Count > 0 Then
                            For Each KeyPairE In dicExtendedRights ' Extended right
                                For Each strOtherPermission In KeyPairE.Value ' Other Permission
                                    RaiseEvent ReportAccountGroupMembership(rule.AccountMemberOf, LocalCount)
                                    Do  ' LocalCount is Numbers of membership
                                        objCom.AddNew()
                                        objCom("DomainName") = mstrDomainName
                                        objCom("HostName") = mstrDCName
                                        ' -------------- Populate the columns of the Tables -----------------
                                        objCom("Object Name") = strObjectName
                                        objCom("Object Type") = strObjectType
                                        objCom("Fully qualified domain name of object") = strObjectDNSDomainName
                                        objCom("Account Name") = strAccountName
                                        objCom("SID") = strAccountSid
                                        objCom("Permission Task Name") = KeyPairS.Key
                                        objCom("Permissions") = KeyPairS.Value(0)
                                        objCom("Other Permission Task Name") = KeyPairE.Key
                                        objCom("Other Permissions") = strOtherPermission
                                        objCom("Account Status") = rule.AccountsStatus
                                        If mblnIncludeGroupsMembership Then
                                            If Not rule.AccountMemberOf Is Nothing Then
                                                If rule.AccountMemberOf.Count > 0 Then
                                                    objCom("Member of") = rule.AccountMemberOf(LocalCount - 1)
                                                    LocalCount = LocalCount - 1
                                                Else
                                                    LocalCount = 0
                                                    objCom("Member of") = String.Empty
                                                End If
                                            Else
                                                LocalCount = 0
                                                objCom("Member of") = String.Empty
                                            End If
                                        End If
                                        objCom.Update()
                                    Loop While LocalCount > 0
                                Next strOtherPermission
                            Next KeyPairE
                        Else
                            ' With no extended rights, one row is written per standard permission
                            ' per group, with the other-permission columns set to empty strings.
                            RaiseEvent ReportAccountGroupMembership(rule.AccountMemberOf, LocalCount)
                            Do ' LocalCount is Numbers of membership
                                objCom.AddNew()
                                objCom("DomainName") = mstrDomainName
                                objCom("HostName") = mstrDCName
                                ' -------------- Populate the columns of the Tables -----------------
                                objCom("Object Name") = strObjectName
                                objCom("Object Type") = strObjectType
                                objCom("Fully qualified domain name of object") = strObjectDNSDomainName
                                objCom("Account Name") = strAccountName
                                objCom("SID") = strAccountSid
                                objCom("Permission Task Name") = KeyPairS.Key
                                objCom("Permissions") = KeyPairS.Value(0)
                                objCom("Other Permission Task Name") = String.Empty
                                objCom("Other Permissions") = String.Empty
                                objCom("Account Status") = rule.AccountsStatus
                                If mblnIncludeGroupsMembership Then
                                    If Not rule.AccountMemberOf Is Nothing Then
                                        If rule.AccountMemberOf.Count > 0 Then
                                            objCom("Member of") = rule.AccountMemberOf(LocalCount - 1)
                                            LocalCount = LocalCount - 1
                                        Else
                                            LocalCount = 0
                                            objCom("Member of") = String.Empty
                                        End If
                                    Else
                                        LocalCount = 0
                                        objCom("Member of") = String.Empty
                                    End If
                                End If
                                objCom.Update()
                            Loop While LocalCount > 0
                        End If

                        KeyPairS.Value.RemoveAt(0)
                    Loop
                Next
            End If
        Catch objException As Exception
            DirectoryUtilities.WriteToLog(Err.Number, objException.Message, ms_C_CONST_MODULENAME_CONST, "AddData")
        End Try
    End Sub

    ''' <summary>
    ''' Collects the names of the selected permissions
    ''' </summary>
    ''' <param name="pvarPermissions"></param>
    Private Sub mGetPermissionName(ByRef pvarPermissions As List(Of String))
        ' Collects the keys of every colPermissionDetails in the selection into a new list and
        ' hands it back through the ByRef parameter, replacing the previous list; keys repeated
        ' across entries are kept as duplicates.
        Dim lstPermissions As New List(Of String)
        Dim vobjPermEntry, colPermDetails As Object
        For Each vobjPermEntry In mobjSelectedPermissions
            For Each colPermDetails In vobjPermEntry.colPermissionDetails
                lstPermissions.Add(colPermDetails.Key)
            Next
        Next
        pvarPermissions = lstPermissions
        lstPermissions = Nothing
    End Sub

    Private Function GetBinaryForm(ByVal SecId As SecurityIdentifier, ByRef binSID() As Byte) As Boolean
        ' Writes the SID's bytes into binSID starting at offset 0; the array must be at least the
        ' SID's BinaryLength long, or the call throws.
        SecId.GetBinaryForm(binSID, 0)
    End Function

    '''*****************************************************************
    ''' <summary>
    ''' Returns the string representation of identityReference object
    ''' </summary>
    ''' <param name="objIdentityReference">Value holding identity reference object</param>
    ''' <returns>String representation of identityReference object</returns>
    '''*****************************************************************
    Private Function ConvertIdentityReference(ByVal objIdentityReference As IdentityReference) As String
        Dim strTrustee As String = String.Empty
        ' Translate maps an account name to its SID and returns a SID unchanged. A name that
        ' cannot be mapped throws IdentityNotMappedException, which the Catch in CheckRuleFilters
        ' handles.
        strTrustee = objIdentityReference.Translate(GetType(SecurityIdentifier)).ToString
        ConvertIdentityReference = strTrustee
        strTrustee = String.Empty
    End Function

    '''*****************************************************************
    ''' <summary>
    ''' Adds the privileges that make up the specified delegated task
    ''' </summary>
    '''*****************************************************************
    Private Sub FillPrivileges(ByVal strPermission As String, _
                               ByVal lstPrivilege As List(Of String), _
                               ByVal intValidAccess As Integer)
        ' Task names are matched case-insensitively, and each test is independent, so a name that
        ' matches none of them adds nothing. The privilege names are appended to lstPrivilege,
        ' which belongs to the caller.
        If String.Compare(strPermission, "Create, delete, and manage user accounts", True) = 0 Then
            lstPrivilege.AddRange(New String() {"Create user objects", "Delete user objects", "Full control (Apply To:user objects)"})
        End If
        If String.Compare(strPermission, "Create, delete and manage groups", True) = 0 Then
            lstPrivilege.AddRange(New String() {"Create group objects", "Delete group objects", "Full control (Apply To:group objects)"})
        End If
        If String.Compare(strPermission, "Create, delete, and manage inetOrgPerson accounts", True) = 0 Then
            lstPrivilege.AddRange(New String() {"Create inetOrgPerson objects", "Delete inetOrgPerson objects", "Full control (Apply To:inetOrgPerson objects)"})
        End If
        If String.Compare(strPermission, "Read all user information", True) = 0 Then
            lstPrivilege.Add("Read all properties (Apply To:user objects)")
        End If
        If String.Compare(strPermission, "Read all inetOrgPerson information", True) = 0 Then
            lstPrivilege.Add("Read all properties (Apply To:inetOrgPerson objects)")
        End If
        If String.Compare(strPermission, "Reset user passwords on user accounts (For Windows Server 2000 only)", True) = 0 Then
            lstPrivilege.Add("Reset password (Apply To:user objects)")
        End If

        If String.Compare(strPermission, "Reset inetOrgPerson passwords and force password change at next logon", True) = 0 Then
            ' Bit 262144 is the WriteProperty-only pwdLastSet bit that mGetDelegatedKey sets for
            ' inetOrgPerson. When it is present, the first privilege shown is reading all
            ' properties rather than reading pwdLastSet.
            If (intValidAccess And 262144) = 262144 Then
                lstPrivilege.AddRange(New String() {"Read all properties (Apply To:inetOrgPerson)", "Write pwdLastSet (Apply To:inetOrgPerson)", "Reset password (Apply To:inetOrgPerson)"})
            Else
                lstPrivilege.AddRange(New String() {"Read pwdLastSet (Apply To:inetOrgPerson)", "Write pwdLastSet (Apply To:inetOrgPerson)", "Reset password (Apply To:inetOrgPerson)"})
            End If
        End If

        If String.Compare(strPermission, "Reset user passwords and force password change at next logon", True) = 0 Then
            ' Same choice for user objects using bit 524288; for example, a mask of 524288 Or 4
            ' gives the "Read all properties (Apply To:user)" variant.
            If (intValidAccess And 524288) = 524288 Then
                lstPrivilege.AddRange(New String() {"Read all properties (Apply To:user)", "Write pwdLastSet (Apply To:user)", "Reset password (Apply To:user)"})
            Else
                lstPrivilege.AddRange(New String() {"Read pwdLastSet (Apply To:user)", "Write pwdLastSet (Apply To:user)", "Reset password (Apply To:user)"})
            End If
        End If

        If String.Compare(strPermission, "Manage Group Policy links", True) = 0 Then
            lstPrivilege.AddRange(New String() {"Read gPLink", "Write gPLink", "Read gPOptions", "Write gPOptions"})
        End If

        If String.Compare(strPermission, "Modify the membership of a group", True) = 0 Then
            lstPrivilege.AddRange(New String() {"Read member (Apply To:group)", "Write member (Apply To:group)"})
        End If
        If String.Compare(strPermission, "Join a computer to the domain", True) = 0 Then
            lstPrivilege.Add("Create computer objects")
        End If
        If String.Compare(strPermission, "Generate Resultant Set of Policy (Logging)", True) = 0 Then
            lstPrivilege.Add("Generate Resultant Set of Policy (Logging)")
        End If
        If String.Compare(strPermission, "Generate Resultant Set of Policy (Planning)", True) = 0 Then
            lstPrivilege.Add("Generate Resultant Set of Policy (Planning)")
        End If
        If String.Compare(strPermission, "Create, delete, and manage WMI filters (For Windows Server 2008 and its successive versions only)", True) = 0 Then
            lstPrivilege.AddRange(New String() {"Create msWMI-Som objects", "Delete msWMI-Som objects", "Full control (Apply To:msWMI-Som objects)"})
        End If
    End Sub
End Class
End Namespace
