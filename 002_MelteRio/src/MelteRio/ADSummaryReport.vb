' Collects Active Directory summary counts for one chosen report and writes them as rows into a
' table of a reporting database. A caller first sets the connection properties and then calls
' CollectData, which stores the report choice, builds a domain-qualified logon and shows a
' progress dialog through ReportProgressController. PrepareReport then dispatches on the stored
' object class (and, for groups, on the report ID) to one ADSER collector, closes the dialog and
' records a collection status. Each collector opens the database and an empty recordset, resolves
' the default naming context, runs DirectorySearcher queries and adds one row per count or per
' directory object. Cancellation travels from the dialog's event into mActionCancel, which every
' collector loop polls after pumping pending messages. Errors are handled inline with On Error
' Resume Next, with Err cleared before each step whose failure is checked.
Option Explicit On

Imports System.DirectoryServices
Imports ActiveDirectory

Namespace MelteRio
    Public Class ADSummaryReport

#Region "Constants"

        ''' <summary>
        ''' Module name passed with every log entry and every recorded error, so each entry can be
        ''' traced to this collector.
        ''' </summary>
        Private Const MODULE_NAME As String = "ADSummaryReport"
        Const conDomainSummaryReport = "DomainSummary"
        Const conOUSummaryReport = "OUSummary"
        Const conComputerSummaryReport = "ComputerSummary"
        ''' <summary>
        ''' Report IDs of the two group reports; PrepareReport and GetReportName compare
        ''' mCurrentReportID with these to choose between the general and the members summary,
        ''' because both share the object class "Group".
        ''' </summary>
        Const conGroupGeneralSummaryReport = "GroupGeneralSummary"
        Const conGroupMembersSummaryReport = "GroupMembersSummary"

#End Region

#Region "Local Variables"

        ''' <summary>
        ''' Backing store for AppPath; the setter also copies the value to a shared global.
        ''' </summary>
        Dim mAppPath As String
        ''' <summary>
        ''' Account name exactly as given; the DirectoryEntry and ADsOpenObject binds use it bare,
        ''' while the naming-context lookup uses the domain-qualified form kept in mConnectToDomain.
        ''' </summary>
        Dim mConnectAsUser As String
        Dim mDomainName As String
        ''' <summary>
        ''' Password sent with whichever account form each bind uses; it is never combined with or
        ''' changed by anything here.
        ''' </summary>
        Dim mConnectAsPassword As String
        Dim mHostName As String
        Dim mNewLogFile As String
        ''' <summary>
        ''' Domain-qualified logon built by CollectData: domain "CORP" with user "admin" gives
        ''' "CORP\admin", while a name already given as "CORP\admin" is kept unchanged. The
        ''' GetDefaultNamingContext calls read this field.
        ''' </summary>
        Dim mConnectToDomain As String
        ''' <summary>
        ''' Report ID and object class chosen in CollectData; PrepareReport and every GetReportName
        ''' call in the collectors read these two fields.
        ''' </summary>
        Dim mCurrentReportID As String
        Dim mObjectClassName As String
        ''' <summary>
        ''' Passed to OpenConnection by PrepareReport; mReportsDBName below receives the same value
        ''' in CollectData and goes to the status and error writers.
        ''' </summary>
        Dim mReportDBName As String
        Dim mWndHandle As Integer
        ''' <summary>
        ''' Set only by the dialog's cancel event and reset in CollectData; collector loops check it
        ''' before each search, object or member and stop when it is True, and PrepareReport derives
        ''' the status from it.
        ''' </summary>
        Dim mActionCancel As Boolean
        ''' <summary>
        ''' Reset in CollectData; PrepareReport sets it to True when no cancel was seen, so it ends
        ''' True for a run that finished and False for a cancelled one.
        ''' </summary>
        Dim mUserCancel As Boolean
        Dim mReportsDBName As String
        ''' <summary>
        ''' Table that each collector's empty query selects from and to which every row is added.
        ''' </summary>
        Dim mReportsTableName As String
        ''' <summary>
        ''' Declared WithEvents so the Handles clause at the end of the class receives its cancel
        ''' event; CollectData creates it on first use and reuses it on later runs of the same
        ''' instance.
        ''' </summary>
        Private WithEvents objProcessingDlg As ReportProgressController
#End Region

#Region "Properties"
        ''' <summary>
        ''' Write-only settings read by the collectors; they must be set before CollectData, since
        ''' CollectData builds mConnectToDomain from DomainName and ConnectAsUser at the moment it
        ''' runs.
        ''' </summary>
        Public WriteOnly Property ErrorLogFile() As String
            Set(ByVal NewLogFile As String)
                mNewLogFile = NewLogFile
            End Set
        End Property
        Public WriteOnly Property HostName() As String
            Set(ByVal NewHostName As String)
                mHostName = NewHostName
            End Set
        End Property
        Public WriteOnly Property ConnectAsPassword() As String
            Set(ByVal NewConnectAsPassword As String)
                mConnectAsPassword = NewConnectAsPassword
            End Set
        End Property
        Public WriteOnly Property DomainName() As String
            Set(ByVal NewDomainName As String)
                mDomainName = NewDomainName
            End Set
        End Property

        ''' <summary>
        ''' An empty value makes every bind use a path-only DirectoryEntry, which runs under the
        ''' process's own security context.
        ''' </summary>
        Public WriteOnly Property ConnectAsUser() As String
            Set(ByVal NewConnectAsUser As String)
                mConnectAsUser = NewConnectAsUser
            End Set
        End Property

        Public Property AppPath() As String
            Get
                Return mAppPath
            End Get
            Set(ByVal Value As String)
                mAppPath = Value
                ' Also published to DirectoryConstants.gstrAppPath, so other code reading that
                ' global sees the same path.
                DirectoryConstants.gstrAppPath = Value
            End Set
        End Property
#End Region

#Region "Methods"
        Public Sub CollectData(ByRef strReportID As String, ByRef strObjectClassName As String, ByRef strReportDBName As String, ByRef strReportTableName As String, ByRef lngWndHandle As Integer, ByVal blnRefreshData As Boolean, ByVal IsScheduleMode As Boolean)
            On Error Resume Next

            ' Copies the arguments into fields, because PrepareReport and the collectors take no
            ' parameters for them and read these fields instead.
            mCurrentReportID = strReportID
            mObjectClassName = strObjectClassName
            mReportDBName = strReportDBName
            mWndHandle = lngWndHandle
            ' Both cancel flags are cleared for each run, so a cancel from an earlier run on the
            ' same instance cannot stop this one or change its status.
            mActionCancel = False
            mUserCancel = False
            mReportsDBName = mReportDBName
            mReportsTableName = strReportTableName

            ' Both user and domain must be non-blank after trimming; otherwise mConnectToDomain
            ' keeps the value from an earlier run, or Nothing on the first one.
            If Len(Trim(mConnectAsUser)) <> 0 And Len(Trim(mDomainName)) <> 0 Then
                ' A name that already contains a backslash is treated as domain-qualified and used
                ' unchanged.
                If Not mConnectAsUser.Contains("\") Then
                    mConnectToDomain = String.Concat(mDomainName, "\", mConnectAsUser)
                Else
                    mConnectToDomain = mConnectAsUser
                End If
            End If

            ' Controller and dialog are created only when missing, so a second run on the same
            ' instance reuses both.
            If (objProcessingDlg Is Nothing) Then
                objProcessingDlg = New ReportProgressController
            End If

            If (objProcessingDlg.ProgressDialog Is Nothing) Then
                objProcessingDlg.ProgressDialog = New ProgressDialog()
            End If

            ' Gives the controller a reference to this collector.
            objProcessingDlg.DataCollectorObject = Me
            objProcessingDlg.ShowCancelButton(True)
            ' The cancel button is shown but disabled at first; PrepareReport keeps it disabled
            ' while preparing and each collector enables it once its database and bind steps
            ' begin.
            objProcessingDlg.CancelButtonEnabled = False
            ' IsScheduleMode is passed to the dialog unchanged.
            objProcessingDlg.ShowDialog(IsScheduleMode)

CollectData_Exit:
            Exit Sub
CollectData_Err:
            MsgBox(Err.Description, MsgBoxStyle.OkOnly, "DataCOM CollecData - Error")
            Resume CollectData_Exit
        End Sub
        ''' <summary>
        ''' Relies on every field CollectData sets, including objProcessingDlg, so CollectData must
        ''' run first. An unknown class, or the class "Group" with a report ID matching neither
        ''' group constant, runs no collector, yet the dialog is still closed and a status still
        ''' written.
        ''' </summary>
        Public Sub PrepareReport()
            Dim strCollectionStatus As String
            On Error Resume Next

            Dim strReportName As String

            objProcessingDlg.EnableCancelButton(False)
            objProcessingDlg.SetReportDescription("Preparing to collect report...")

            ' Default cursor while collecting; the wait cursor is set again once the status is
            ' written.
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            ' Display name resolved once for the status record; the collectors call GetReportName
            ' again for their own progress and error texts.
            strReportName = GetReportName(mObjectClassName, mCurrentReportID)

            Select Case mObjectClassName
                Case "Domain"
                    Call ADSERDomain(mReportDBName, mConnectToDomain)
                Case "OrganizationalUnit"
                    Call ADSEROUs(mReportDBName, mConnectToDomain)
                Case "Group"
                    If mCurrentReportID = conGroupGeneralSummaryReport Then
                        Call ADSERGroupGeneralSummary(mReportDBName, mConnectToDomain)
                    ElseIf mCurrentReportID = conGroupMembersSummaryReport Then
                        Call ADSERGroupMembersSummary(mReportDBName, mConnectToDomain)
                    End If
                Case "ComputerAccount"
                    Call ADSERComputerSummary(mReportDBName, mConnectToDomain)

            End Select

            ' Closed before the status is computed, whether the collector finished, was cancelled
            ' or did not run.
            objProcessingDlg.CloseDialog()

            ' Trace: no cancel leaves mActionCancel False, so mUserCancel becomes True and the
            ' status stays "D"; a cancel sets mActionCancel True, mUserCancel keeps the False from
            ' CollectData and the status becomes "C".
            If mActionCancel = False Then
                mUserCancel = True
            End If

            strCollectionStatus = "D"
            If mUserCancel = False Then
                strCollectionStatus = "C"
            End If

            ' Writes the status under the domain, host, report ID and display name into the
            ' reports database named in CollectData.
            Call DirectoryUtilities.SetReportCollectionStatus(mDomainName, mHostName, mCurrentReportID, strReportName, mReportsDBName, strCollectionStatus)
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        End Sub
        ''' <summary>
        ''' Gets the Report name for the corresponding input ReportID and Object classname 
        ''' </summary>
        ''' <returns>Returns a report name</returns>
        Public Function GetReportName(ByRef strObjectClassName As String, ByRef strReportID As String) As String
            ' Stays Nothing for an unmatched class or group report ID, since no branch assigns it
            ' then; callers concatenate the result into progress and error texts.
            Dim strReportName As String

            Select Case strObjectClassName
                Case "Domain"
                    strReportName = "Domain Summary"
                Case "OrganizationalUnit"
                    strReportName = "Organizational Units Summary"
                Case "Group"
                    If strReportID = conGroupGeneralSummaryReport Then
                        strReportName = "Groups-General Summary"
                    ElseIf strReportID = conGroupMembersSummaryReport Then
                        strReportName = "Groups-Members Summary"
                    End If
                Case "ComputerAccount"
                    strReportName = "Computers Summary"
            End Select

            Return strReportName
        End Function
        ''' <summary>
        ''' To run Domain Summary Report from Active Directory
        ''' </summary>
        Private Sub ADSERDomain(ByVal strReportDBName As String, ByVal strConnectToDomain As String)
            ' Writes one row per entry in arrDescriptions whose search succeeds, with DomainName,
            ' HostName, a description and a count, for example "Total number of Users" with 250.
            Dim strQuery As String
            ' Despite its prefix, holds the number of objects the current filter matched.
            Dim strValue As Long
            Dim objConnection As Object
            Dim objRecordset As Object
            ' Filled by GetDefaultNamingContext when it fails; its first two elements go to
            ' SetErrorInfo in the argument positions that SearchFailed fills with Err.Number and
            ' Err.Description.
            Dim strCriticalErrInfo As Object
            Dim strDefaultNamingContext As String
            Dim strSearch As String
            Dim strObjectType As String
            Dim objDirRoot As DirectoryEntry
            Dim objDirSrchRoot As System.DirectoryServices.DirectorySearcher
            Dim objSearchResults As SearchResultCollection
            Dim objSearchResult As SearchResult
            Dim arrDescriptions As String()
            Dim strDescription As String
            ' Under Resume Next a failing statement is skipped and leaves Err set, which is why
            ' Err is cleared right before each step whose failure is checked.
            On Error Resume Next
            objProcessingDlg.SetReportDescription("Collecting '" + GetReportName(mObjectClassName, mCurrentReportID) + "' report for '" + mDomainName + "'")

            objProcessingDlg.EnableCancelButton(True)

            ' When the connection or recordset does not open, nothing is counted or written, but
            ' CloseRecordset and CloseConnection at the end still run.
            If (DirectoryUtilities.OpenConnection(objConnection, strReportDBName)) Then
                ' The condition 1=2 matches no row, so the recordset opens empty and serves only
                ' to append rows with the table's columns.
                strQuery = "SELECT * FROM " & mReportsTableName & " WHERE 1=2"

                ' A forward-only server-side cursor with optimistic locking is enough here, since
                ' rows are only appended and never read back.
                If (DirectoryUtilities.OpenRecordSet(objRecordset, strQuery, objConnection, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockOptimistic, DirectoryConstants.CursorLocation.adUseServer)) Then
                    ' Resolves the naming context that roots every search; on failure the else
                    ' branch records a "Bind to:" error and no counts are written.
                    If DirectoryFunctions.GetDefaultNamingContext(mHostName, mConnectToDomain, mConnectAsPassword, strDefaultNamingContext, strCriticalErrInfo) Then
                        ' Each entry is an LDAP filter and a label joined by a semicolon; the
                        ' label drives the progress text, the search error text and the row
                        ' description.
                        arrDescriptions = New String() {"(Objectcategory=foreignsecurityprincipal);Foreign Security Principals", _
                                                        "(Objectcategory=OrganizationalUnit);Organizational Units", _
                                                        "(Objectcategory=Computer);Computers", _
                                                        "(&(Objectcategory=person)(objectclass=user));Users", _
                                                        "(Objectcategory=group);Groups", _
                                                        "(&(Objectcategory=person)(objectclass=contact));Contacts"}
                        strObjectType = String.Empty
                        ' Explicit credentials only when an account was given; the bare name is
                        ' used here, not the domain-qualified mConnectToDomain.
                        If Not String.IsNullOrEmpty(Me.mConnectAsUser) Then
                            objDirRoot = New DirectoryEntry(strDefaultNamingContext, Me.mConnectAsUser, Me.mConnectAsPassword)
                        Else
                            objDirRoot = New DirectoryEntry(strDefaultNamingContext)
                        End If
                        objDirSrchRoot = New DirectorySearcher(objDirRoot)
                        ' Loading only cn and name keeps each result small, as nothing but the
                        ' number of results is used.
                        objDirSrchRoot.PropertiesToLoad.AddRange(New String() {"cn", "name"})
                        ' A non-zero PageSize makes the searcher request paged results, so counts
                        ' are not cut off at the server's per-query limit.
                        objDirSrchRoot.PageSize = 1000
                        For Each strSearch In arrDescriptions
                            strValue = 0
                            ' Checked before each search; a cancel raised during one search takes
                            ' effect at the next entry, and rows already written stay in the
                            ' table.
                            If mActionCancel Then
                                Exit For
                            Else
                                ' Pumps messages only when input is pending, which lets the
                                ' dialog's cancel event run and set mActionCancel.
                                If (DirectoryConstants.GetInputState() <> 0) Then
                                    System.Windows.Forms.Application.DoEvents()
                                End If

                                ' For "(Objectcategory=group);Groups" this yields the label
                                ' "Groups" and the next line leaves the filter
                                ' "(Objectcategory=group)".
                                strObjectType = strSearch.Substring(strSearch.IndexOf(";") + 1)
                                strSearch = strSearch.Remove(strSearch.IndexOf(";"))
                                objProcessingDlg.SetReportItemDescription("Enumerating  " & strObjectType + " in " + mDomainName + "...")

                                ' The same searcher is reused for every entry; only its filter
                                ' changes between searches.
                                objDirSrchRoot.Filter = strSearch

                                Err.Clear()
                                objSearchResults = objDirSrchRoot.FindAll()

                                ' A failed search (a refused bind, an unreachable server) is
                                ' recorded as an error of the report and writes no count.
                                If SearchFailed(strObjectType, strDefaultNamingContext) Then Continue For

                                ' The count comes from walking every result; with paging, reading
                                ' the results is what fetches each further page from the server.
                                For Each objSearchResult In objSearchResults
                                    strValue += 1
                                Next

                                ' The directory may run the search only as its results are read,
                                ' so a search that fails while they are counted is recorded the
                                ' same way and writes no count.
                                If SearchFailed(strObjectType, strDefaultNamingContext) Then
                                    objSearchResults.Dispose()
                                    Continue For
                                End If

                                ' Starts clean, so the check after Update sees only errors raised
                                ' while adding and saving this row.
                                Err.Clear()

                                objRecordset.AddNew()

                                ' Each label in arrDescriptions needs a branch here, because
                                ' strDescription is not reset between entries and would otherwise
                                ' keep the previous row's text.
                                If strObjectType = "Users" Then
                                    strDescription = "Total number of Users"
                                ElseIf strObjectType = "Groups" Then
                                    strDescription = "Total number of Groups"
                                ElseIf strObjectType = "Computers" Then
                                    strDescription = "Total number of Computers"
                                ElseIf strObjectType = "Organizational Units" Then
                                    strDescription = "Total number of Organizational Units"
                                ElseIf strObjectType = "Contacts" Then
                                    strDescription = "Total number of Contacts"
                                ElseIf strObjectType = "Foreign Security Principals" Then
                                    strDescription = "Total number of Foreign Security Principals"
                                End If

                                objRecordset("DomainName") = mDomainName
                                objRecordset("HostName") = mHostName
                                objRecordset("Description") = strDescription
                                objRecordset("Value") = strValue
                                objRecordset.Update()

                                ' An error raised while adding or saving the row is logged and the
                                ' pending row discarded; the loop then goes on with the next
                                ' entry.
                                If (Err.Number <> 0) Then
                                    Call DirectoryUtilities.WriteToLog(Err.Number, Err.Description, MODULE_NAME, GetReportName(mObjectClassName, mCurrentReportID))
                                    objRecordset.CancelUpdate()
                                End If

                                strValue = 0
                                ' Each result collection is disposed once counted; the searcher
                                ' and root entry are disposed after the loop.
                                objSearchResults.Dispose()
                            End If
                        Next
                        objDirSrchRoot.Dispose()
                        objDirRoot.Dispose()
                    Else
                        ' Records the bind failure against the report, with the target naming
                        ' context in the text and the error details the lookup returned.
                        Call DirectoryUtilities.SetErrorInfo(mReportsDBName, mHostName, mHostName, mCurrentReportID, "Bind to: " & strDefaultNamingContext, strCriticalErrInfo(0), strCriticalErrInfo(1), MODULE_NAME, GetReportName(mObjectClassName, mCurrentReportID))

                        If (DirectoryUtilities.IsCriticalErrorCode(strCriticalErrInfo(0))) Then
                        End If

                        If Not IsNothing(strCriticalErrInfo) Then strCriticalErrInfo = Nothing
                    End If
                End If
            End If

            ' Runs whether or not the opens above succeeded, so the recordset and connection are
            ' released on every path.
            Call DirectoryUtilities.CloseRecordset(objRecordset, True)
            Call DirectoryUtilities.CloseConnection(objConnection)

            If Not IsNothing(strCriticalErrInfo) Then strCriticalErrInfo = Nothing
        End Sub
        ''' <summary>
        ''' To run Report OU Summary from Active Directory
        ''' </summary>
        Private Sub ADSEROUs(ByVal strReportDBName As String, ByVal strConnectToDomain As String)
            Dim strOUName As String
            Dim strQuery As String
            Dim objConnection As Object
            Dim objRecordset As Object
            Dim strCriticalErrInfo As Object
            Dim strDefaultNamingContext As String
            Dim objDirRoot As DirectoryEntry
            Dim strSearch As String
            Dim strADsPath As String
            Dim objIADsContainer As DirectoryEntry
            Dim objDirSrchContainer As System.DirectoryServices.DirectorySearcher
            Dim objSearchResults As SearchResultCollection
            Dim objSearchResult As SearchResult
            Dim objDirSrchMembers As System.DirectoryServices.DirectorySearcher
            Dim objMemberResults As SearchResultCollection
            Dim objMemberResult As SearchResult
            Dim intTotalOUs As Integer
            Dim strFullyQualifiedDomainNameOfObject As String
            Dim strOUDn As String
            Dim strFilters As String()
            Dim strFilter As String
            Dim intFilterCounter As Integer
            Dim strObjectClass As String
            Dim lngUserMembersCount As Long
            Dim lngGroupMembersCount As Long
            Dim lngOUMembersCount As Long
            Dim lngComputerMembersCount As Long
            Dim lngContactMembersCount As Long
            Dim lngAllMembersCount As Long
            On Error Resume Next
            objProcessingDlg.SetReportDescription("Collecting '" + GetReportName(mObjectClassName, mCurrentReportID) + "' report for '" + mDomainName + "'")

            objProcessingDlg.EnableCancelButton(True)

            If (DirectoryUtilities.OpenConnection(objConnection, strReportDBName)) Then
                strQuery = "SELECT * FROM " & mReportsTableName & " WHERE 1=2"

                If (DirectoryUtilities.OpenRecordSet(objRecordset, strQuery, objConnection, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockOptimistic, DirectoryConstants.CursorLocation.adUseServer)) Then
                    If DirectoryFunctions.GetDefaultNamingContext(mHostName, mConnectToDomain, mConnectAsPassword, strDefaultNamingContext, strCriticalErrInfo) Then
                        ' The root searcher keeps the default subtree scope, so every OU under the
                        ' naming context, at any depth, gets its own row.
                        strSearch = "(objectCategory=OrganizationalUnit)"
                        strObjectClass = String.Empty
                        If Not String.IsNullOrEmpty(Me.mConnectAsUser) Then
                            objDirRoot = New DirectoryEntry(strDefaultNamingContext, Me.mConnectAsUser, Me.mConnectAsPassword)
                        Else
                            objDirRoot = New DirectoryEntry(strDefaultNamingContext)
                        End If
                        objDirSrchContainer = New System.DirectoryServices.DirectorySearcher(objDirRoot)
                        ' ADsPath is loaded so each OU can be bound as the root of its own member
                        ' searches.
                        objDirSrchContainer.PropertiesToLoad.AddRange(New String() {"Name", "canonicalname", "distinguishedName", "ADsPath"})
                        objDirSrchContainer.PageSize = 1000
                        If (DirectoryConstants.GetInputState() <> 0) Then
                            System.Windows.Forms.Application.DoEvents()
                        End If

                        objProcessingDlg.SetReportItemDescription("Enumerating Organizational Units and its Members details in " & mDomainName + " ...")

                        objDirSrchContainer.Filter = strSearch
                        Err.Clear()
                        objSearchResults = objDirSrchContainer.FindAll()

                        ' A failed search (a refused bind, an unreachable server) is recorded as
                        ' an error of the report and writes no row.
                        If SearchFailed("Organizational Units", strDefaultNamingContext) Then GoTo OUsSearched

                        ' Number of OUs found.
                        intTotalOUs = objSearchResults.Count

                        strOUName = ""
                        strOUDn = ""
                        strFullyQualifiedDomainNameOfObject = ""
                        intFilterCounter = 0
                        Err.Clear()

                        ' One row per OU; cancelling stops before the next OU, and rows already
                        ' written stay.
                        For Each objSearchResult In objSearchResults
                            intFilterCounter = 0
                            If mActionCancel Then
                                Exit For
                            Else
                                If (DirectoryConstants.GetInputState() <> 0) Then
                                    System.Windows.Forms.Application.DoEvents()
                                End If
                                ' Falls back to cn when name is empty.
                                strOUName = objSearchResult.Properties("Name")(0).ToString()
                                If String.IsNullOrEmpty(strOUName) Then
                                    strOUName = objSearchResult.Properties("cn")(0).ToString()
                                End If
                                ' Canonical name when present, otherwise the distinguished name
                                ' fills the fully qualified name column.
                                If objSearchResult.Properties.Contains("canonicalname") Then
                                    strFullyQualifiedDomainNameOfObject = objSearchResult.Properties("canonicalname")(0).ToString()
                                Else
                                    strFullyQualifiedDomainNameOfObject = objSearchResult.Properties("distinguishedName")(0).ToString()
                                End If
                                If objSearchResult.Properties.Contains("distinguishedName") Then
                                    strOUDn = objSearchResult.Properties("distinguishedName")(0).ToString()
                                End If
                                ' Member counts are computed only for an OU whose result carries
                                ' an ADsPath.
                                If objSearchResult.Properties.Contains("ADsPath") Then
                                    lngContactMembersCount = 0
                                    lngComputerMembersCount = 0
                                    lngGroupMembersCount = 0
                                    lngOUMembersCount = 0
                                    lngUserMembersCount = 0
                                    lngAllMembersCount = 0
                                    strADsPath = objSearchResult.Properties("ADsPath")(0).ToString()
                                    objIADsContainer = New DirectoryEntry()
                                    If Not String.IsNullOrEmpty(Me.mConnectAsUser) Then
                                        objIADsContainer = New DirectoryEntry(strADsPath, Me.mConnectAsUser, Me.mConnectAsPassword)
                                    Else
                                        objIADsContainer = New DirectoryEntry(strADsPath)
                                    End If
                                    ' The ";All" entry has an empty filter and must stay first:
                                    ' Filter is assigned only when non-empty, so on a new searcher
                                    ' it keeps its default and matches every child, whereas placed
                                    ' later it would reuse the previous entry's filter.
                                    strFilters = New String() {";All", "(Objectcategory=OrganizationalUnit);Organizational Units", _
                                                      "(Objectcategory=Computer);Computers", "(&(Objectcategory=person)(objectclass=user));Users", _
                                                      "(Objectcategory=group);Groups", "(&(Objectcategory=person)(objectclass=contact));Contacts"}


                                    ' A new searcher for each OU, rooted at that OU's own entry.
                                    objDirSrchMembers = New System.DirectoryServices.DirectorySearcher(objIADsContainer)
                                    objDirSrchMembers.PropertiesToLoad.AddRange(New String() {"cn", "name"})
                                    objDirSrchMembers.PageSize = 1000
                                    ' OneLevel counts only direct children, so objects in a nested
                                    ' OU count for that OU alone: OU A holding 3 users and OU B,
                                    ' where B holds 2 users, gives A Users 3 and OU members 1, and
                                    ' B Users 2.
                                    objDirSrchMembers.SearchScope = SearchScope.OneLevel
                                    For Each strFilter In strFilters
                                        intFilterCounter = 0
                                        strObjectClass = String.Empty
                                        ' Same split at the first semicolon as in the domain
                                        ' summary; for ";All" the label is "All" and the filter
                                        ' empty.
                                        strObjectClass = strFilter.Substring(strFilter.IndexOf(";") + 1)
                                        strFilter = strFilter.Remove(strFilter.IndexOf(";"))
                                        objProcessingDlg.SetReportItemDescription("Enumerating " & strObjectClass + " objects in " + strOUName + "...")
                                        If Not String.IsNullOrEmpty(strFilter) Then
                                            objDirSrchMembers.Filter = strFilter
                                        End If
                                        objMemberResults = objDirSrchMembers.FindAll()
                                        For Each objMemberResult In objMemberResults
                                            intFilterCounter += 1
                                        Next
                                        ' The count goes to the column named by the label; "All"
                                        ' includes children of any class, so it can exceed the sum
                                        ' of the listed classes.
                                        If strObjectClass = "Users" Then
                                            lngUserMembersCount = intFilterCounter
                                        ElseIf strObjectClass = "Groups" Then
                                            lngGroupMembersCount = intFilterCounter
                                        ElseIf strObjectClass = "Computers" Then
                                            lngComputerMembersCount = intFilterCounter
                                        ElseIf strObjectClass = "Organizational Units" Then
                                            lngOUMembersCount = intFilterCounter
                                        ElseIf strObjectClass = "Contacts" Then
                                            lngContactMembersCount = intFilterCounter
                                        ElseIf strObjectClass = "All" Then
                                            lngAllMembersCount = intFilterCounter
                                        End If
                                        objMemberResults.Dispose()
                                    Next
                                    objIADsContainer.Dispose()
                                End If
                                ' The row is added whether or not member counts were computed for
                                ' this OU.
                                objRecordset.AddNew()

                                objRecordset("DomainName") = mDomainName
                                objRecordset("HostName") = mHostName
                                objRecordset("Object Name") = strOUName
                                objRecordset("Fully qualified domain name of object") = strFullyQualifiedDomainNameOfObject
                                objRecordset("Distinguished Name") = strOUDn
                                objRecordset("Total number of members") = lngAllMembersCount
                                objRecordset("Number of User members") = lngUserMembersCount
                                objRecordset("Number of Group members") = lngGroupMembersCount
                                objRecordset("Number of OU members") = lngOUMembersCount
                                objRecordset("Number of Computer members") = lngComputerMembersCount
                                objRecordset("Number of Contact members") = lngContactMembersCount

                                objRecordset.Update()

                                ' This check sees any error left since Err was last cleared,
                                ' including errors from this OU's member searches.
                                If (Err.Number <> 0) Then
                                    Call DirectoryUtilities.WriteToLog(Err.Number, Err.Description, MODULE_NAME, GetReportName(mObjectClassName, mCurrentReportID))
                                    objRecordset.CancelUpdate()
                                End If
                            End If
                        Next
' Reached after the loop or from the failed-search jump; either way the result collection,
' searcher and root entry are disposed.
OUsSearched:
                        intTotalOUs = 0
                        objSearchResults.Dispose()
                        objDirSrchContainer.Dispose()
                        objDirRoot.Dispose()
                    Else
                        Call DirectoryUtilities.SetErrorInfo(mReportsDBName, mHostName, mHostName, mCurrentReportID, "Bind to: " & strDefaultNamingContext, strCriticalErrInfo(0), strCriticalErrInfo(1), MODULE_NAME, GetReportName(mObjectClassName, mCurrentReportID))

                        If (DirectoryUtilities.IsCriticalErrorCode(strCriticalErrInfo(0))) Then
                        End If

                        If Not IsNothing(strCriticalErrInfo) Then strCriticalErrInfo = Nothing
                    End If
                End If
            End If

            Call DirectoryUtilities.CloseRecordset(objRecordset, True)
            Call DirectoryUtilities.CloseConnection(objConnection)

            If Not IsNothing(strCriticalErrInfo) Then strCriticalErrInfo = Nothing
        End Sub
        ''' <summary>
        ''' To run Group Summary Members Report from Active Directory
        ''' </summary>
        Private Sub ADSERGroupMembersSummary(ByVal strReportDBName As String, ByVal strConnectToDomain As String)
            Dim strGroupMember As String
            Dim strQuery As String
            ' Total of members for the current group, counted from the member list and from
            ' primary-group accounts together.
            Dim lngTotalMemberCount As Integer
            Dim lngUserMembersCount As Long
            Dim lngGroupMembersCount As Long
            Dim lngOUMembersCount As Long
            Dim lngCompMembersCount As Long
            Dim lngContMembersCount As Long
            Dim objConnection As Object
            Dim objRecordset As Object
            Dim strCriticalErrInfo As Object
            Dim strDefaultNamingContext As String
            Dim objDirRoot As DirectoryEntry
            Dim strSearch As String
            Dim strGroupName As String
            ' Late-bound object returned by ADsOpenObject; its Class property gives the member's
            ' class.
            Dim objIADsMember As Object
            Dim objDirSrchGroup As System.DirectoryServices.DirectorySearcher
            Dim objSearchResults As SearchResultCollection
            Dim objSearchResult As SearchResult
            Dim strGroupDistinguishedName As String
            Dim strCommaSeparatedDN As String
            Dim strObjectClass As String
            On Error Resume Next

            strCommaSeparatedDN = ""
            strGroupName = ""
            strGroupDistinguishedName = ""

            lngTotalMemberCount = 0

            objProcessingDlg.SetReportDescription("Collecting '" + GetReportName(mObjectClassName, mCurrentReportID) + "' report for '" + mDomainName + "'")

            objProcessingDlg.EnableCancelButton(True)

            If (DirectoryUtilities.OpenConnection(objConnection, strReportDBName)) Then
                strQuery = "SELECT * FROM " & mReportsTableName & " WHERE 1=2"


                If (DirectoryUtilities.OpenRecordSet(objRecordset, strQuery, objConnection, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockOptimistic, DirectoryConstants.CursorLocation.adUseServer)) Then

                    If DirectoryFunctions.GetDefaultNamingContext(mHostName, mConnectToDomain, mConnectAsPassword, strDefaultNamingContext, strCriticalErrInfo) Then
                        strSearch = "(objectCategory=group)"
                        strObjectClass = String.Empty
                        If Not String.IsNullOrEmpty(Me.mConnectAsUser) Then
                            objDirRoot = New DirectoryEntry(strDefaultNamingContext, Me.mConnectAsUser, Me.mConnectAsPassword)
                        Else
                            objDirRoot = New DirectoryEntry(strDefaultNamingContext)
                        End If

                        objDirSrchGroup = New System.DirectoryServices.DirectorySearcher(objDirRoot)
                        ' member lists each member's distinguished name; primaryGroupToken gives
                        ' the value that accounts hold in primaryGroupID for this group.
                        objDirSrchGroup.PropertiesToLoad.AddRange(New String() {"cn", "name", "member", "primaryGroupToken", "canonicalname", "distinguishedName"})
                        objDirRoot.RefreshCache(New String() {"primaryGroupToken"})
                        objDirSrchGroup.PageSize = 1000
                        If (DirectoryConstants.GetInputState() <> 0) Then
                            System.Windows.Forms.Application.DoEvents()
                        End If

                        objProcessingDlg.SetReportItemDescription("Enumerating Group Members details...")

                        objDirSrchGroup.Filter = strSearch
                        Err.Clear()
                        objSearchResults = objDirSrchGroup.FindAll()
                        ' A failed search (a refused bind, an unreachable server) is recorded as
                        ' an error of the report and writes no row.
                        If SearchFailed("Groups", strDefaultNamingContext) Then GoTo GroupsSearched
                        Err.Clear()
                        ' One row per group; all counters restart at zero at the top of each
                        ' iteration.
                        For Each objSearchResult In objSearchResults
                            lngTotalMemberCount = 0
                            lngUserMembersCount = 0
                            lngGroupMembersCount = 0
                            lngOUMembersCount = 0
                            lngCompMembersCount = 0
                            lngContMembersCount = 0
                            If mActionCancel Then
                                Exit For
                            Else
                                If (DirectoryConstants.GetInputState() <> 0) Then
                                    System.Windows.Forms.Application.DoEvents()
                                End If
                                ' Falls back to cn when name is empty.
                                strGroupName = objSearchResult.Properties("name")(0).ToString()
                                If String.IsNullOrEmpty(strGroupName) Then
                                    strGroupName = objSearchResult.Properties("cn")(0).ToString()
                                End If

                                objProcessingDlg.SetReportItemDescription("Enumerating '" & strGroupName + "' members details...")

                                ' Canonical name when present, otherwise the distinguished name
                                ' fills the fully qualified name column.
                                If objSearchResult.Properties.Contains("canonicalname") Then
                                    strCommaSeparatedDN = objSearchResult.Properties("canonicalname")(0).ToString()
                                Else
                                    strCommaSeparatedDN = objSearchResult.Properties("distinguishedName")(0).ToString()
                                End If
                                If objSearchResult.Properties.Contains("distinguishedName") Then
                                    strGroupDistinguishedName = objSearchResult.Properties("distinguishedName")(0).ToString()
                                End If
                                ' The member values come from the search result itself; the group
                                ' entry is not bound again to read them.
                                If objSearchResult.Properties.Contains("member") Then
                                    For Each strGroupMember In objSearchResult.Properties("member")
                                        ' The total counts every listed member, including ones
                                        ' whose bind fails or whose class is none of the four, so
                                        ' it can exceed the sum of the class columns.
                                        lngTotalMemberCount += 1
                                        ' Cleared for each member, so the check after Update sees
                                        ' only errors raised since the last member was processed.
                                        Err.Clear()

                                        ' Exit For leaves only the member loop; the row with
                                        ' partial counts is still written, and the outer loop
                                        ' stops at its own check on the next group.
                                        If mActionCancel Then
                                            Exit For
                                        Else
                                            If (DirectoryConstants.GetInputState() <> 0) Then
                                                System.Windows.Forms.Application.DoEvents()
                                            End If

                                            If (DirectoryUtilities.ADsOpenObject("LDAP://" & mHostName & "/" & strGroupMember, mConnectAsUser, mConnectAsPassword, objIADsMember, Nothing)) Then
                                                strObjectClass = objIADsMember.[Class]

                                                ' Case-insensitive comparisons; any other class adds
                                                ' only to the total.
                                                If (String.Compare(strObjectClass, "user", True) = 0) Then
                                                    lngUserMembersCount += 1
                                                ElseIf (String.Compare(strObjectClass, "computer", True) = 0) Then
                                                    lngCompMembersCount += 1
                                                ElseIf (String.Compare(strObjectClass, "group", True) = 0) Then
                                                    lngGroupMembersCount += 1
                                                ElseIf (String.Compare(strObjectClass, "contact", True) = 0) Then
                                                    lngContMembersCount += 1
                                                End If
                                                objIADsMember.Dispose()
                                            End If
                                        End If
                                    Next
                                    ' Adds accounts whose primaryGroupID equals this group's
                                    ' token, which the member attribute does not list; both
                                    ' branches make the same call, so groups with no member value
                                    ' still get these counts. The token text is converted with
                                    ' CInt.
                                    Call GetGroupObjectsInfo(objDirRoot, CInt(objSearchResult.Properties("primaryGroupToken")(0).ToString()), _
                                                             lngTotalMemberCount, lngUserMembersCount, lngGroupMembersCount, lngCompMembersCount, lngContMembersCount)
                                Else
                                    Call GetGroupObjectsInfo(objDirRoot, CInt(objSearchResult.Properties("primaryGroupToken")(0).ToString()), lngTotalMemberCount, lngUserMembersCount, lngGroupMembersCount, lngCompMembersCount, lngContMembersCount)
                                End If

                                objRecordset.AddNew()

                                objRecordset("DomainName") = mDomainName
                                objRecordset("HostName") = mHostName
                                objRecordset("Object Name") = strGroupName
                                objRecordset("Fully qualified domain name of object") = strCommaSeparatedDN
                                objRecordset("Distinguished Name") = strGroupDistinguishedName
                                ' Totals reflect the member list plus primary-group accounts, as
                                ' summed above.
                                objRecordset("Total number of members") = lngTotalMemberCount
                                objRecordset("Number of User members") = lngUserMembersCount
                                objRecordset("Number of Group members") = lngGroupMembersCount
                                objRecordset("Number of Computer members") = lngCompMembersCount
                                objRecordset("Number of Contact members") = lngContMembersCount

                                objRecordset.Update()

                                If (Err.Number <> 0) Then
                                    Call DirectoryUtilities.WriteToLog(Err.Number, Err.Description, MODULE_NAME, GetReportName(mObjectClassName, mCurrentReportID))
                                    objRecordset.CancelUpdate()
                                End If
                            End If
                        Next
' Reached after the loop or from the failed-search jump; either way the result collection,
' searcher and root entry are disposed.
GroupsSearched:
                        objSearchResults.Dispose()
                        objDirSrchGroup.Dispose()
                        objDirRoot.Dispose()
                    Else
                        Call DirectoryUtilities.SetErrorInfo(mReportsDBName, mHostName, mHostName, mCurrentReportID, "Bind to: " & strDefaultNamingContext, strCriticalErrInfo(0), strCriticalErrInfo(1), MODULE_NAME, GetReportName(mObjectClassName, mCurrentReportID))
                        If (DirectoryUtilities.IsCriticalErrorCode(strCriticalErrInfo(0))) Then
                        End If
                        If Not IsNothing(strCriticalErrInfo) Then strCriticalErrInfo = Nothing
                    End If
                End If
            End If
            Call DirectoryUtilities.CloseRecordset(objRecordset, True)
            Call DirectoryUtilities.CloseConnection(objConnection)
            If Not IsNothing(strCriticalErrInfo) Then strCriticalErrInfo = Nothing
        End Sub

        ''' <summary>
        ''' Records the error left by a failed search as an error of the report, for example "Search
        ''' for Groups: DC=corp,DC=test"; True when there was one.
        ''' </summary>
        Private Function SearchFailed(ByVal strSearchFor As String, ByVal strDefaultNamingContext As String) As Boolean
            ' Reads the Err state left by the FindAll or enumeration just before; callers clear
            ' Err ahead of FindAll so an older error is not taken for a search failure. Returning
            ' False leaves Err untouched.
            If (Err.Number = 0) Then Return False
            Call DirectoryUtilities.SetErrorInfo(mReportsDBName, mHostName, mHostName, mCurrentReportID, "Search for " & strSearchFor & ": " & strDefaultNamingContext, Err.Number, Err.Description, MODULE_NAME, GetReportName(mObjectClassName, mCurrentReportID))
            Return True
        End Function

        ''' <summary>
        ''' Enumerating different types of members available in the inputted group 
        ''' </summary>
        Private Sub GetGroupObjectsInfo(ByRef objDirRoot As DirectoryEntry, ByVal lngPrimaryGroupToken As Integer, ByRef lngTotalMemeberCount As Long, ByRef lngUserMembersCount As Long, ByRef lngGroupMembersCount As Long, ByRef lngCompMembersCount As Long, ByRef lngContMembersCount As Long)
            Dim strFilter As String
            Dim objDirSrchGroupToken As System.DirectoryServices.DirectorySearcher
            Dim objSearchResults As SearchResultCollection
            Dim objSearchResult As SearchResult
            Dim strSchemaClassName As String
            Dim objGetDirRoot As System.DirectoryServices.DirectoryEntry
            On Error Resume Next
            ' A token of 1105 gives the filter "(primaryGroupID=1105)".
            strFilter = "(primaryGroupID=" & lngPrimaryGroupToken & ")"
            ' Searches from the caller's root with the default subtree scope, so matching accounts
            ' anywhere under the naming context are found.
            objDirSrchGroupToken = New System.DirectoryServices.DirectorySearcher(objDirRoot)
            objDirSrchGroupToken.PropertiesToLoad.AddRange(New String() {"cn", "distinguishedname"})
            objDirSrchGroupToken.PageSize = 1000
            objDirSrchGroupToken.Filter = strFilter
            objSearchResults = objDirSrchGroupToken.FindAll()
            ' Each match is bound again by distinguished name at the configured host, to read its
            ' schema class.
            For Each objSearchResult In objSearchResults
                objGetDirRoot = New DirectoryEntry()
                If Not String.IsNullOrEmpty(Me.mConnectAsUser) Then
                    objGetDirRoot = New DirectoryEntry("LDAP://" + mHostName + "/" + objSearchResult.Properties("distinguishedname")(0).ToString(), Me.mConnectAsUser, Me.mConnectAsPassword)
                Else
                    objGetDirRoot = New DirectoryEntry("LDAP://" + mHostName + "/" + objSearchResult.Properties("distinguishedname")(0).ToString())
                End If

                strSchemaClassName = objGetDirRoot.SchemaClassName
                ' Lower-cased comparisons; any other class adds only to the total.
                If (strSchemaClassName.ToLower = "user") Then
                    lngUserMembersCount += 1
                ElseIf (strSchemaClassName.ToLower = "computer") Then
                    lngCompMembersCount += 1
                ElseIf (strSchemaClassName.ToLower = "group") Then
                    lngGroupMembersCount += 1
                ElseIf (strSchemaClassName.ToLower = "contact") Then
                    lngContMembersCount += 1
                End If
                ' Adds to the caller's running counts through ByRef: a group with total 4 and
                ' users 3 from its member list, plus two matching computers, ends with total 6 and
                ' 2 more computers.
                lngTotalMemeberCount += 1
                objGetDirRoot.Dispose()
            Next
            objSearchResults.Dispose()
            objDirSrchGroupToken.Dispose()
        End Sub

        ''' <summary>
        ''' Writes one row per groupType filter below whose search succeeds, with the number of
        ''' groups it matches. The Groups row is the total of all groups.
        ''' </summary>
        Private Sub ADSERGroupGeneralSummary(ByVal strReportDBName As String, ByVal strConnectToDomain As String)
            Dim strValue As Long
            Dim strQuery As String
            Dim objConnection As Object
            Dim objRecordset As Object
            Dim strCriticalErrInfo As Object
            Dim strDefaultNamingContext As String
            Dim strSearch As String
            Dim strObjectType As String
            Dim objDirRoot As DirectoryEntry
            Dim objDirSrchRoot As System.DirectoryServices.DirectorySearcher
            Dim objSearchResults As SearchResultCollection
            Dim objSearchResult As SearchResult
            Dim arrDescriptions As String()
            Dim strDescription As String
            On Error Resume Next
            objProcessingDlg.SetReportDescription("Collecting '" + GetReportName(mObjectClassName, mCurrentReportID) + "' report for '" + mDomainName + "'")

            objProcessingDlg.EnableCancelButton(True)

            If (DirectoryUtilities.OpenConnection(objConnection, strReportDBName)) Then
                strQuery = "SELECT * FROM " & mReportsTableName & " WHERE 1=2"

                If (DirectoryUtilities.OpenRecordSet(objRecordset, strQuery, objConnection, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockOptimistic, DirectoryConstants.CursorLocation.adUseServer)) Then
                    If DirectoryFunctions.GetDefaultNamingContext(mHostName, mConnectToDomain, mConnectAsPassword, strDefaultNamingContext, strCriticalErrInfo) Then
                        ' Each groupType filter uses the bitwise-AND matching rule, matching
                        ' groups whose groupType has the given bit set; the label names the bit.
                        ' Distribution negates the security filter, so 120 groups with 80 security
                        ' give 40 distribution, if nothing changes between searches.
                        arrDescriptions = New String() {"(objectCategory=group);Groups", _
                                                        "(&(objectCategory=group)(groupType:1.2.840.113556.1.4.803:=2147483648));Security Groups", _
                                                        "(&(objectCategory=group)(!(groupType:1.2.840.113556.1.4.803:=2147483648)));Distribution Groups", _
                                                        "(&(objectCategory=group)(groupType:1.2.840.113556.1.4.803:=4));Domain local Groups", _
                                                        "(&(objectCategory=group)(groupType:1.2.840.113556.1.4.803:=8));Universal Groups", _
                                                        "(&(objectCategory=group)(groupType:1.2.840.113556.1.4.803:=2));Global Groups"}
                        ' Holds the label split from the current entry.
                        strObjectType = String.Empty
                        If Not String.IsNullOrEmpty(Me.mConnectAsUser) Then
                            objDirRoot = New DirectoryEntry(strDefaultNamingContext, Me.mConnectAsUser, Me.mConnectAsPassword)
                        Else
                            objDirRoot = New DirectoryEntry(strDefaultNamingContext)
                        End If

                        objDirSrchRoot = New DirectorySearcher(objDirRoot)
                        objDirSrchRoot.PropertiesToLoad.AddRange(New String() {"cn", "name"})
                        objDirSrchRoot.PageSize = 1000
                        ' Same split, count and write steps as the domain summary; a cancel stops
                        ' before the next filter, and rows already written stay.
                        For Each strSearch In arrDescriptions
                            strValue = 0
                            If mActionCancel Then
                                Exit For
                            Else
                                If (DirectoryConstants.GetInputState() <> 0) Then
                                    System.Windows.Forms.Application.DoEvents()
                                End If

                                strObjectType = strSearch.Substring(strSearch.IndexOf(";") + 1)
                                strSearch = strSearch.Remove(strSearch.IndexOf(";"))
                                objProcessingDlg.SetReportItemDescription("Enumerating  " & strObjectType + " in " + mDomainName + "...")

                                objDirSrchRoot.Filter = strSearch
                                Err.Clear()
                                objSearchResults = objDirSrchRoot.FindAll()
                                ' Catches a failure of FindAll itself; the next check catches one
                                ' raised while the results are read.
                                If SearchFailed(strObjectType, strDefaultNamingContext) Then Continue For

                                For Each objSearchResult In objSearchResults
                                    strValue += 1
                                Next
                                If SearchFailed(strObjectType, strDefaultNamingContext) Then
                                    objSearchResults.Dispose()
                                    Continue For
                                End If

                                ' Starts clean, so the check after Update sees only errors from
                                ' adding and saving this row.
                                Err.Clear()

                                objRecordset.AddNew()

                                ' Each label in arrDescriptions needs a branch here, because
                                ' strDescription is not reset between entries.
                                If strObjectType = "Groups" Then
                                    strDescription = "Total number of Groups"
                                ElseIf strObjectType = "Security Groups" Then
                                    strDescription = "Total number of Security Groups"
                                ElseIf strObjectType = "Distribution Groups" Then
                                    strDescription = "Total number of Distribution Groups"
                                ElseIf strObjectType = "Domain local Groups" Then
                                    strDescription = "Total number of Domain local Groups"
                                ElseIf strObjectType = "Universal Groups" Then
                                    strDescription = "Total number of Universal Groups"
                                ElseIf strObjectType = "Global Groups" Then
                                    strDescription = "Total number of Global Groups"
                                End If

                                objRecordset("DomainName") = mDomainName
                                objRecordset("HostName") = mHostName
                                objRecordset("Description") = strDescription
                                objRecordset("Value") = strValue
                                objRecordset.Update()

                                If (Err.Number <> 0) Then
                                    Call DirectoryUtilities.WriteToLog(Err.Number, Err.Description, MODULE_NAME, GetReportName(mObjectClassName, mCurrentReportID))
                                    objRecordset.CancelUpdate()
                                End If

                                ' Counter and results are released before the next filter.
                                strValue = 0
                                objSearchResults.Dispose()
                            End If
                        Next
                        objDirSrchRoot.Dispose()
                        objDirRoot.Dispose()
                    Else
                        Call DirectoryUtilities.SetErrorInfo(mReportsDBName, mHostName, mHostName, mCurrentReportID, "Bind to: " & strDefaultNamingContext, strCriticalErrInfo(0), strCriticalErrInfo(1), MODULE_NAME, GetReportName(mObjectClassName, mCurrentReportID))
                        If (DirectoryUtilities.IsCriticalErrorCode(strCriticalErrInfo(0))) Then
                        End If
                        If Not IsNothing(strCriticalErrInfo) Then strCriticalErrInfo = Nothing
                    End If
                End If
            End If

            Call DirectoryUtilities.CloseRecordset(objRecordset, True)
            Call DirectoryUtilities.CloseConnection(objConnection)
            If Not IsNothing(strCriticalErrInfo) Then strCriticalErrInfo = Nothing
        End Sub

        ''' <summary>
        ''' Writes one row for all computers and one row for each listed operating system, each
        ''' where its search succeeds.
        ''' </summary>
        Private Sub ADSERComputerSummary(ByVal strReportDBName As String, ByVal strConnectToDomain As String)
            Dim strQuery As String
            Dim objConnection As Object
            Dim objRecordset As Object
            Dim strCriticalErrInfo As Object
            Dim strDefaultNamingContext As String
            Dim objDirRoot As DirectoryEntry
            Dim strSearch As String
            Dim strDescription As String
            Dim objDirSrchRoot As System.DirectoryServices.DirectorySearcher
            Dim objSearchResults As SearchResultCollection
            Dim objSearchResult As SearchResult
            Dim arrDescriptions As String()
            Dim strObjectClass As String
            Dim lngCompMembersCount As Long
            On Error Resume Next
            objProcessingDlg.SetReportDescription("Collecting '" + GetReportName(mObjectClassName, mCurrentReportID) + "' report for '" + mDomainName + "'")

            objProcessingDlg.EnableCancelButton(True)

            If (DirectoryUtilities.OpenConnection(objConnection, strReportDBName)) Then
                strQuery = "SELECT * FROM " & mReportsTableName & " WHERE 1=2"

                If (DirectoryUtilities.OpenRecordSet(objRecordset, strQuery, objConnection, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockOptimistic, DirectoryConstants.CursorLocation.adUseServer)) Then
                    If DirectoryFunctions.GetDefaultNamingContext(mHostName, mConnectToDomain, mConnectAsPassword, strDefaultNamingContext, strCriticalErrInfo) Then
                        ' The first entry counts by objectClass, the rest by objectCategory and
                        ' operatingSystem. Entries without "*" match only that exact
                        ' operatingSystem text; "Windows Server* 2008*" matches values starting
                        ' "Windows Server" with " 2008" later. Unlisted systems count only in the
                        ' total, so the OS rows need not sum to it.
                        arrDescriptions = New String() {"(objectclass=computer);Computers", _
                                                        "(&(objectCategory=computer)(operatingSystem=Windows Server 2003));Windows Server 2003", _
                                                        "(&(objectCategory=computer)(operatingSystem=Windows XP Professional));Windows XP Professional", _
                                                        "(&(objectCategory=computer)(operatingSystem=Windows 2000 Server));Windows 2000 Server", _
                                                        "(&(objectCategory=computer)(operatingSystem=Windows 2000 Professional));Windows 2000 Professional", _
                                                        "(&(objectCategory=computer)(operatingSystem=Windows Vista*));Windows Vista", _
                                                        "(&(objectCategory=computer)(operatingSystem=Windows Server* 2008*));Windows Server 2008", _
                                                        "(&(objectCategory=computer)(operatingSystem=Windows NT));Windows NT", _
                                                        "(&(objectCategory=computer)(operatingSystem=Windows 7*));Windows 7"}
                        strObjectClass = String.Empty
                        If Not String.IsNullOrEmpty(Me.mConnectAsUser) Then
                            objDirRoot = New DirectoryEntry(strDefaultNamingContext, Me.mConnectAsUser, Me.mConnectAsPassword)
                        Else
                            objDirRoot = New DirectoryEntry(strDefaultNamingContext)
                        End If

                        objDirSrchRoot = New DirectorySearcher(objDirRoot)
                        ' operatingSystem is loaded, though only the number of results is used.
                        objDirSrchRoot.PropertiesToLoad.AddRange(New String() {"cn", "name", "operatingSystem"})
                        objDirSrchRoot.PageSize = 1000
                        For Each strSearch In arrDescriptions
                            lngCompMembersCount = 0
                            ' Checked before each filter; rows already written stay when a cancel
                            ' stops the loop.
                            If mActionCancel Then
                                Exit For
                            Else
                                If (DirectoryConstants.GetInputState() <> 0) Then
                                    System.Windows.Forms.Application.DoEvents()
                                End If

                                strObjectClass = strSearch.Substring(strSearch.IndexOf(";") + 1)
                                strSearch = strSearch.Remove(strSearch.IndexOf(";"))
                                ' The progress text is the same for every entry; only errors and
                                ' rows carry the label.
                                objProcessingDlg.SetReportItemDescription("Enumerating Computers in " + mDomainName + "...")

                                objDirSrchRoot.Filter = strSearch
                                Err.Clear()
                                objSearchResults = objDirSrchRoot.FindAll()
                                ' Catches a failure of FindAll itself; the check after counting
                                ' catches one raised while the results are read.
                                If SearchFailed(strObjectClass, strDefaultNamingContext) Then Continue For

                                For Each objSearchResult In objSearchResults
                                    lngCompMembersCount = lngCompMembersCount + 1
                                Next
                                If SearchFailed(strObjectClass, strDefaultNamingContext) Then
                                    objSearchResults.Dispose()
                                    Continue For
                                End If

                                ' Starts clean, so the check after Update sees only errors from
                                ' adding and saving this row.
                                Err.Clear()

                                objRecordset.AddNew()

                                ' Each label in arrDescriptions needs a branch here, because
                                ' strDescription is not reset between entries.
                                If strObjectClass = "Computers" Then
                                    strDescription = "Total number of Computers"
                                ElseIf strObjectClass = "Windows XP Professional" Then
                                    strDescription = "Total number of Computers running Windows XP Professional"
                                ElseIf strObjectClass = "Windows Server 2003" Then
                                    strDescription = "Total number of Computers running Windows Server 2003"
                                ElseIf strObjectClass = "Windows 2000 Server" Then
                                    strDescription = "Total number of Computers running Windows 2000 Server"
                                ElseIf strObjectClass = "Windows 2000 Professional" Then
                                    strDescription = "Total number of Computers running Windows 2000 Professional"
                                ElseIf strObjectClass = "Windows Vista" Then
                                    strDescription = "Total number of Computers running Windows Vista"
                                ElseIf strObjectClass = "Windows Server 2008" Then
                                    strDescription = "Total number of Computers running Windows Server 2008"
                                ElseIf strObjectClass = "Windows NT" Then
                                    strDescription = "Total number of Computers running Windows NT"
                                ElseIf strObjectClass = "Windows 7" Then
                                    strDescription = "Total number of Computers running Windows 7"
                                End If

                                objRecordset("DomainName") = mDomainName
                                objRecordset("HostName") = mHostName
                                objRecordset("Description") = strDescription
                                ' The Value column receives the number of computers the current
                                ' filter matched.
                                objRecordset("Value") = lngCompMembersCount
                                objRecordset.Update()

                                If (Err.Number <> 0) Then
                                    Call DirectoryUtilities.WriteToLog(Err.Number, Err.Description, MODULE_NAME, GetReportName(mObjectClassName, mCurrentReportID))
                                    objRecordset.CancelUpdate()
                                End If

                                lngCompMembersCount = 0
                                objSearchResults.Dispose()
                            End If
                        Next
                        objDirSrchRoot.Dispose()
                        objDirRoot.Dispose()
                    Else
                        Call DirectoryUtilities.SetErrorInfo(mReportsDBName, mHostName, mHostName, mCurrentReportID, "Bind to: " & strDefaultNamingContext, strCriticalErrInfo(0), strCriticalErrInfo(1), MODULE_NAME, GetReportName(mObjectClassName, mCurrentReportID))
                        If (DirectoryUtilities.IsCriticalErrorCode(strCriticalErrInfo(0))) Then
                        End If
                        If Not IsNothing(strCriticalErrInfo) Then strCriticalErrInfo = Nothing
                    End If
                End If
            End If
            Call DirectoryUtilities.CloseRecordset(objRecordset, True)
            Call DirectoryUtilities.CloseConnection(objConnection)
            If Not IsNothing(strCriticalErrInfo) Then strCriticalErrInfo = Nothing
        End Sub

        ''' <summary>
        ''' Empty constructor; all setup happens through the properties and CollectData.
        ''' </summary>
        Public Sub New()
        End Sub

        Private Sub objProcessingDlg_onReportCollectionCanceled() Handles objProcessingDlg.onReportCollectionCanceled
            ' Only sets the flag; collector loops see it once DoEvents has let this event run, and
            ' PrepareReport turns it into status "C".
            mActionCancel = True
        End Sub
#End Region
    End Class
End Namespace
