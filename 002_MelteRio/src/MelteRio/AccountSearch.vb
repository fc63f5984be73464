' Searches the directory for computer, user or group accounts that match a list of field filters,
' and appends one row per match to a report table. CollectData opens a progress dialog controller
' with this instance as its data collector. PrepareReport takes a BackgroundWorker for progress,
' opens a PrincipalContext, and builds a query-by-example principal through AssignFilterForSearch
' and AssignAppropriateFilter. EnumerateAccountSearchResult then runs the search and
' EnumerateObjects writes the rows. SelectedAccount must be set first, because both filter
' building and row writing branch on it and must agree with the type of the search results. A
' cancel event sets a flag that the search and the row loop check, and the run's status is
' recorded as "D", "E" or "C" for completed, failed or canceled.
Imports System.DirectoryServices
Imports System.ComponentModel
Imports EVRENOManager60.Support
Imports EVRENOManager60
Imports System.DirectoryServices.AccountManagement
Imports ActiveDirectory
Imports ActiveDirectory.AdHelper
Imports ActiveDirectory.AdsConstants

Namespace MelteRio
Public Class AccountSearch
    ''' <summary>
    ''' Class label passed to WriteToLog and SetErrorInfo with each logged error.
    ''' </summary>
    Private Const THIS_CLASS As String = "EVRENODataCOM.AccountSearch"
    Private m_PrinciplaSearchBy As Support.Common.AccountsSelectionEnum
    ''' <summary>
    ''' Set by the dialog's cancel event. PrepareReport checks it before enumerating, and
    ''' EnumerateObjects checks it before each account, so a cancel takes effect only between
    ''' accounts.
    ''' </summary>
    Private m_IsCollectionCanceled As Boolean
    Private m_FileName As String
    Private m_DataBasePath As String
    Private m_DCName As String
    Private m_DomainName As String
    Private m_UserName As String
    Private m_Password As String
    Private m_ReportName As String
    Private m_ReportID As String
    Private m_TableName As String
    Private m_SelectedAccount As Support.Common.AccountType
    ''' <summary>
    ''' Each array holds a field name at index 0 wrapped in one leading and one trailing character,
    ''' a match selector at index 1 and the value at index 2. AssignAppropriateFilter reads them in
    ''' that layout.
    ''' </summary>
    Private m_SearchFilterList As List(Of String())
    ''' <summary>
    ''' Declared WithEvents so that assigning a controller in CollectData connects its
    ''' onReportCollectionCanceled event to the handler at the end of the class.
    ''' </summary>
    Friend WithEvents ProcessingDialog As SimpleReportProgressController
    ''' <summary>
    ''' Kept in a field so AssignFilterForSearch, EnumerateAccountSearchResult and EnumerateObjects
    ''' report progress through the worker PrepareReport was given, without passing it along.
    ''' </summary>
    Private m_backGroundWorker As BackgroundWorker
    Private ProcessInfo As ProcessDetailInfo
    ''' <summary>
    ''' TotalObjects and ProcessedObjects give the per-account progress percentage. EnumerateObjects
    ''' resets both to zero when its loop ends.
    ''' </summary>
    Private TotalObjects As Long
    Private ProcessedObjects As Long
    Private m_AppPath As String
    Private m_AppFolderPath As String
    ''' <summary>
    ''' Get/Set Program Installtion path
    ''' </summary>
    Public Property AppInstallFolderPath As String
        Set(value As String)
            m_AppFolderPath = value
        End Set
        Get
            Return m_AppFolderPath
        End Get
    End Property
    ''' <summary>
    ''' Get/Set App Path.
    ''' </summary>
    Public Property AppPath() As String
        Set(ByVal Value As String)
            m_AppPath = Value
            ' Also written to gstrAppPath, which is declared outside this class, so the value set
            ' here is visible beyond this instance.
            gstrAppPath = Value
        End Set
        Get
            Return m_AppPath
        End Get
    End Property
    ''' <summary>
    ''' Get/Set Report ID being used.
    ''' </summary>
    Public Property ReportID() As String
        Set(ByVal Value As String)
            m_ReportID = Value
        End Set
        Get
            Return m_ReportID
        End Get
    End Property
    ''' <summary>
    ''' Get/Set Report Table Name in which data has to be inserted.
    ''' </summary>
    Public Property ReportTableName() As String
        Set(ByVal Value As String)
            m_TableName = Value
        End Set
        Get
            Return m_TableName
        End Get
    End Property
    ''' <summary>
    ''' Get/Set Data base path
    ''' </summary>
    Public Property DataBasePath() As String
        Set(ByVal Value As String)
            m_DataBasePath = Value
        End Set
        Get
            Return m_DataBasePath
        End Get
    End Property
    ''' <summary>
    ''' Get/Set Report Name being used.
    ''' </summary>
    Public Property ReportName() As String
        Set(ByVal Value As String)
            m_ReportName = Value
        End Set
        Get
            Return m_ReportName
        End Get
    End Property
    ''' <summary>
    ''' constructor call
    ''' </summary>
    Sub New(ByVal DCName As String, ByVal DomainName As String, ByVal UserName As String, ByVal Password As String)
        ' Only stores the connection details. Nothing is contacted until PrepareReport opens a
        ' PrincipalContext with the DC name and these credentials.
        m_DCName = DCName
        m_DomainName = DomainName
        m_UserName = UserName
        m_Password = Password
    End Sub
    ''' <summary>
    ''' Selected Account Principal Type
    ''' </summary>
    Public Property SelectedAccount() As Support.Common.AccountType
        Set(ByVal Value As Support.Common.AccountType)
            ' Chooses which principal type the filters are applied to, and which branch of
            ' EnumerateObjects casts the results; the two must match.
            m_SelectedAccount = Value
        End Set
        Get
            Return m_SelectedAccount
        End Get
    End Property
    ''' <summary>
    ''' List containing selected fields to search
    ''' </summary>
    Public Property SearchFilterList() As List(Of String())
        Set(ByVal Value As List(Of String()))
            m_SearchFilterList = Value
        End Set
        Get
            Return m_SearchFilterList
        End Get
    End Property
    ''' <summary>
    ''' Calls progress bar dialog for backgroundworker to perform background processing
    ''' and calls PrepareReport function
    ''' </summary>
    ''' <param name="strCollectionStatus">overall collection status</param>
    ''' <returns>TRUE/FALSE</returns>
    Public Function CollectData(ByRef strCollectionStatus As String, ByRef lngWndHandle As Int32, ByVal blnRefreshData As Boolean, ByVal IsScheduleMode As Boolean) As Boolean
        ' Assigning the controller to ProcessingDialog before showing it is what routes its cancel
        ' event to ProcessingDialog_onReportCollectionCanceled.
        Dim objClsProcessing As New SimpleReportProgressController
        Me.ProcessingDialog = objClsProcessing
        objClsProcessing.ProgressDialog = New ProgressDialog2 With {.IncludeProgressBar = True}
        objClsProcessing.DataCollectorObject = Me
        objClsProcessing.ShowCancelButton(False)
        objClsProcessing.CancelButtonEnabled = False
        objClsProcessing.ShowDialog(False)
    End Function
    ''' <summary>
    ''' Performs background processing and exports each and every detail about the accounts
    ''' which are retrieved via search, to the database
    ''' </summary>
    Public Sub PrepareReport(ByRef bckWorker As BackgroundWorker)
        ' Typed Object because AssignFilterForSearch returns a ComputerPrincipal, UserPrincipal or
        ' GroupPrincipal depending on SelectedAccount.
        Dim objToSearch As Object = Nothing
        m_backGroundWorker = bckWorker
        ProcessInfo = New ProcessDetailInfo
        Dim PrincipalContext As PrincipalContext = Nothing
        Dim allFilters As List(Of String()) = Nothing
        Try
            ' Progress 0 is reported before connecting, so the dialog names the domain while the
            ' context is being opened.
            Call GetProcessInfo("Performing search on " & m_DomainName, "", False, ProcessInfo, 0)
            Call UpdateBackGroundWorker(m_backGroundWorker, ProcessInfo, 0)
            ' Opening the context and applying the filters both report failure by returning False,
            ' not by throwing. If either fails, no search runs, but control still falls through to
            ' the completion status below.
            If OpenPrincipalContextObject(m_DCName, m_UserName, m_Password, PrincipalContext) Then
                If AssignFilterForSearch(PrincipalContext, Me.SearchFilterList, objToSearch, "Performing search on " & m_DomainName) Then
                    ' Exit Sub inside the Try still runs the Finally block, so the context is
                    ' disposed. The cancel handler records the status itself.
                    If m_IsCollectionCanceled Then Exit Sub
                    ' Search and database exceptions are logged there and rethrown, so they reach
                    ' the Catch below and mark the run with status E.
                    EnumerateAccountSearchResult(objToSearch)
                End If
            End If
            ' A run that ends without a cancel records status D, even when no account matched or
            ' the search never ran.
            If Not m_IsCollectionCanceled Then
                Call SetReportCollectionStatusForPowerSearch(m_DomainName, m_DCName, Me.DataBasePath, Me.ReportTableName, "D")
            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, ex.Message, THIS_CLASS, "PrepareReport")
            ' Any exception records status E in place of D, including one rethrown from
            ' EnumerateAccountSearchResult.
            Call SetReportCollectionStatusForPowerSearch(m_DomainName, m_DCName, Me.DataBasePath, Me.ReportTableName, "E")
        Finally
            ' Disposed in Finally so that every exit path releases the directory context: normal
            ' completion, the cancel Exit Sub, and exceptions.
            If Not (PrincipalContext Is Nothing) Then
                PrincipalContext.Dispose()
                PrincipalContext = Nothing
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Create account principal according to appropriate selected account type
    ''' and assigns appropriate filters according to selected fields in each search filter
    ''' </summary>
    Public Function AssignFilterForSearch(ByRef objPrincipalCtx As PrincipalContext, ByVal filterCollection As List(Of String()), _
                                          ByRef objToSearch As Object, ByVal strOverAllDescription As String) As Boolean
        ' The principal for the selected type is bound to objPrincipalCtx and serves as a
        ' query-by-example template: each property a filter sets becomes a search criterion.
        Dim objComputerPrincipal As ComputerPrincipal = Nothing
        Dim objUserPrincipal As UserPrincipal = Nothing
        Dim objGroupPrincipal As GroupPrincipal = Nothing
        Call GetProcessInfo(strOverAllDescription, "Preparing to gather information...", False, ProcessInfo, 0)
        Call UpdateBackGroundWorker(m_backGroundWorker, ProcessInfo, 0)
        Try
            ' If SelectedAccount matches none of the three cases, execution leaves the Select
            ' without a Return. The function then returns the default False, objToSearch stays
            ' Nothing, and PrepareReport skips the search.
            Select Case Me.SelectedAccount
                Case Support.Common.AccountType.Computer
                    If objComputerPrincipal Is Nothing Then
                        objComputerPrincipal = New ComputerPrincipal(objPrincipalCtx)
                    End If
                    ' Filters are applied in list order, and the first that fails aborts the
                    ' search with False. For plain property fields, a later filter on the same
                    ' field overwrites an earlier one. An empty list leaves the template with no
                    ' criteria set.
                    For Each singleFilterArray As String() In filterCollection
                        If Not AssignAppropriateFilter(singleFilterArray, objComputerPrincipal) Then Return False
                    Next
                    objToSearch = objComputerPrincipal
                    Return True
                Case Support.Common.AccountType.User
                    If objUserPrincipal Is Nothing Then
                        objUserPrincipal = New UserPrincipal(objPrincipalCtx)
                    End If
                    For Each singleFilterArray As String() In filterCollection
                        If Not AssignAppropriateFilter(singleFilterArray, objUserPrincipal) Then Return False
                    Next
                    objToSearch = objUserPrincipal
                    Return True
                Case Support.Common.AccountType.Group
                    If objGroupPrincipal Is Nothing Then
                        objGroupPrincipal = New GroupPrincipal(objPrincipalCtx)
                    End If
                    For Each singleFilterArray As String() In filterCollection
                        If Not AssignAppropriateFilter(singleFilterArray, objGroupPrincipal) Then Return False
                    Next
                    objToSearch = objGroupPrincipal
                    Return True
            End Select
        Catch ex As Exception
            ' Also catches exceptions that AssignAppropriateFilter raises before its own Try, such
            ' as a field name too short to strip.
            Call WriteToLog(Err.Number, ex.Message, THIS_CLASS, "AssignFilterForSearch")
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Assigns appropriate filters in single filter
    ''' </summary>
    Public Function AssignAppropriateFilter(ByVal filterColl As String(), ByVal objectToSearch As Object) As Boolean
        Dim strValue As String = String.Empty
        ' The two Remove calls strip one character from each end of the field name, so a stored
        ' "[Surname]" becomes "Surname". They sit before the Try, so an empty or one-character
        ' name throws ArgumentOutOfRangeException to the caller, which logs it and returns False.
        Dim strField As String = filterColl(0)
        strField = strField.Remove(0, 1)
        strField = strField.Remove(strField.Length - 1, 1)
        Try
            ' A field name that matches no case is ignored. The function still returns True, so
            ' that filter adds no criterion.
            Select Case strField
                Case "Object Name"
                    ' SetStringFilter combines the selector at index 1 with the value at index 2
                    ' into the text assigned to the property.
                    strValue = SetStringFilter(filterColl(1), filterColl(2))
                    ' objectToSearch is typed Object, so each assignment is late-bound. A field
                    ' the chosen type lacks, such as Surname on a GroupPrincipal, throws at run
                    ' time. The Catch below logs it, and the False result stops the whole search.
                    objectToSearch.Name = strValue
                Case "Account Name"
                    strValue = SetStringFilter(filterColl(1), filterColl(2))
                    objectToSearch.SamAccountName = strValue
                Case "Display Name"
                    strValue = SetStringFilter(filterColl(1), filterColl(2))
                    objectToSearch.DisplayName = strValue
                Case "Description"
                    strValue = SetStringFilter(filterColl(1), filterColl(2))
                    objectToSearch.Description = strValue
                Case "Email Address"
                    strValue = SetStringFilter(filterColl(1), filterColl(2))
                    objectToSearch.EmailAddress = strValue
                Case "Employee Id"
                    strValue = SetStringFilter(filterColl(1), filterColl(2))
                    objectToSearch.EmployeeId = strValue
                Case "Surname"
                    strValue = SetStringFilter(filterColl(1), filterColl(2))
                    objectToSearch.Surname = strValue
                Case "Middle Name"
                    strValue = SetStringFilter(filterColl(1), filterColl(2))
                    objectToSearch.MiddleName = strValue
                Case "First Name"
                    strValue = SetStringFilter(filterColl(1), filterColl(2))
                    objectToSearch.GivenName = strValue
                Case "Telephone Number"
                    strValue = SetStringFilter(filterColl(1), filterColl(2))
                    objectToSearch.VoiceTelephoneNumber = strValue
                Case "User Principal Name"
                    strValue = SetStringFilter(filterColl(1), filterColl(2))
                    objectToSearch.UserPrincipalName = strValue
                Case "Home Directory"
                    strValue = SetStringFilter(filterColl(1), filterColl(2))
                    objectToSearch.HomeDirectory = strValue
                Case "Home Drive"
                    strValue = SetStringFilter(filterColl(1), filterColl(2))
                    objectToSearch.HomeDrive = strValue
                Case "Script Path"
                    strValue = SetStringFilter(filterColl(1), filterColl(2))
                    objectToSearch.ScriptPath = strValue
                Case "Enabled"
                    strValue = SetStringFilter(filterColl(1), filterColl(2))
                    ' Convert.ToBoolean accepts only "True" or "False", in any letter case. Any
                    ' other text returned by SetStringFilter throws FormatException, and no search
                    ' is run.
                    objectToSearch.Enabled = Convert.ToBoolean(strValue)
                Case "Password Never Expires"
                    strValue = SetStringFilter(filterColl(1), filterColl(2))
                    objectToSearch.PasswordNeverExpires = Convert.ToBoolean(strValue)
                Case "Password Not Required"
                    strValue = SetStringFilter(filterColl(1), filterColl(2))
                    objectToSearch.PasswordNotRequired = Convert.ToBoolean(strValue)
                Case "Delegation Permitted"
                    strValue = SetStringFilter(filterColl(1), filterColl(2))
                    objectToSearch.DelegationPermitted = Convert.ToBoolean(strValue)
                Case "Allow Reversible Password Encryption"
                    strValue = SetStringFilter(filterColl(1), filterColl(2))
                    objectToSearch.AllowReversiblePasswordEncryption = Convert.ToBoolean(strValue)
                Case "Is Security Group"
                    strValue = SetStringFilter(filterColl(1), filterColl(2))
                    objectToSearch.IsSecurityGroup = Convert.ToBoolean(strValue)
                Case "Smartcard Logon Required"
                    strValue = SetStringFilter(filterColl(1), filterColl(2))
                    objectToSearch.SmartcardLogonRequired = Convert.ToBoolean(strValue)
                Case "Bad Logon Count"
                    ' Numeric and date fields go through AdvancedSearchFilter, which takes an
                    ' explicit MatchType from index 1 instead of a pattern string. The trimmed
                    ' value must parse as an integer: " 5 " becomes 5, while "five" throws.
                    Dim MatchType As MatchType = SetMatchTypeForDateOrInteger(filterColl(1))
                    strValue = Trim(filterColl(2).ToString)
                    objectToSearch.AdvancedSearchFilter.BadLogonCount(Convert.ToInt32(strValue), MatchType)
                Case "Group Scope"
                    ' Only the value at index 2 is read for Group Scope; the selector at index 1
                    ' has no effect here.
                    Dim GScope As GroupScope = SetGroupScope(filterColl(2))
                    objectToSearch.GroupScope = GScope
                Case "Account Expiration Date"
                    Dim MatchType As MatchType = SetMatchTypeForDateOrInteger(filterColl(1))
                    strValue = Trim(filterColl(2).ToString)
                    ' Only Account Expiration Date treats an empty value as unset. The other date
                    ' fields and Bad Logon Count parse the value unconditionally, so an empty
                    ' value there throws and no search is run.
                    If String.IsNullOrEmpty(strValue) Then
                        objectToSearch.AccountExpirationDate = Nothing
                    Else
                        ' Convert.ToDateTime parses with the current culture, and ToUniversalTime
                        ' treats the result as local time. At UTC+2, midnight on a given day is
                        ' sent as 22:00 UTC on the previous day.
                        objectToSearch.AdvancedSearchFilter.AccountExpirationDate(Convert.ToDateTime(strValue).ToUniversalTime, MatchType)
                    End If
                Case "Last Bad Logon"
                    Dim MatchType As MatchType = SetMatchTypeForDateOrInteger(filterColl(1))
                    strValue = Trim(filterColl(2).ToString)
                    ' Uses the same culture parse and UTC conversion as Account Expiration Date.
                    objectToSearch.AdvancedSearchFilter.LastBadPasswordAttempt(Convert.ToDateTime(strValue).ToUniversalTime, MatchType)
                Case "Last Password Set Time"
                    Dim MatchType As MatchType = SetMatchTypeForDateOrInteger(filterColl(1))
                    strValue = Trim(filterColl(2).ToString)
                    objectToSearch.AdvancedSearchFilter.LastPasswordSetTime(Convert.ToDateTime(strValue).ToUniversalTime, MatchType)
                Case "Account Lockout Time"
                    Dim MatchType As MatchType = SetMatchTypeForDateOrInteger(filterColl(1))
                    strValue = Trim(filterColl(2).ToString)
                    objectToSearch.AdvancedSearchFilter.AccountLockoutTime(Convert.ToDateTime(strValue).ToUniversalTime, MatchType)
            End Select
        Catch ex As Exception
            ' A failure in any single filter, whether a parse error or a missing member, is logged
            ' under this method's name and returned as False.
            Call WriteToLog(Err.Number, ex.Message, THIS_CLASS, "AssignAppropriateFilter")
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Searches the accounts and exports them to the database
    ''' </summary>
    Public Sub EnumerateAccountSearchResult(ByVal objToSearch As Object)
        ' objConnection and assignValues are late-bound connection and recordset objects, filled
        ' by OpenConnection and OpenRecordSet.
        Dim objConnection As Object = Nothing
        Dim searchPrincipals As PrincipalSearchResult(Of Principal) = Nothing
        Dim assignValues As Object = Nothing
        Call GetProcessInfo("Enumerating directory structure...", "Please wait...", False, ProcessInfo, 0)
        Call UpdateBackGroundWorker(m_backGroundWorker, ProcessInfo, 0)
        Try
            ' SearchAccounts runs the query built from the template principal. A Nothing result
            ' skips all database work, and the run is still marked complete.
            searchPrincipals = SearchAccounts(objToSearch)
            If Not searchPrincipals Is Nothing Then
                ' The count is taken before any row is written and becomes the denominator of the
                ' progress percentage.
                TotalObjects = searchPrincipals.Count
                If OpenConnection(objConnection, Me.DataBasePath) Then
                    ' State is read late-bound as a Boolean, so a closed connection, which reports
                    ' zero, counts as False.
                    If objConnection.State Then
                        ' The condition 1=2 never holds, so the recordset opens with the report
                        ' table's columns and no rows, ready for AddNew.
                        Call OpenRecordSet(assignValues, "Select * from " & Me.ReportTableName & " where 1=2", objConnection, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockOptimistic, DirectoryConstants.CursorLocation.adUseServer)
                        EnumerateObjects(assignValues, searchPrincipals)
                    End If
                End If
            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, ex.Message, THIS_CLASS, "EnumerateAccountSearchResult")
            ' Rethrowing hands the failure to PrepareReport, which records status E. The Finally
            ' block still closes everything first.
            Throw
        Finally
            '---------------------------------------
            'Close the connection with the data base
            '---------------------------------------
            Call CloseConnection(assignValues)
            ' The recordset is closed before its connection, and the search result is disposed
            ' last.
            Call CloseConnection(objConnection)
            If Not searchPrincipals Is Nothing Then searchPrincipals.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Performs actual data export operation in the database
    ''' </summary>
    Private Sub EnumerateObjects(ByRef assignValues As Object, ByRef searchCollectionResult As PrincipalSearchResult(Of Principal))
        ' The typed loop variable casts each result to the type chosen by SelectedAccount. The
        ' cast happens in the For Each itself, outside the per-item Try, so a result of another
        ' type throws out of this method and ends the run with status E.
        Select Case Me.SelectedAccount
            Case Support.Common.AccountType.Computer
                For Each singleResult As ComputerPrincipal In searchCollectionResult
                    Try
                        ' Exit For from inside the Try still runs the Finally, so the current
                        ' principal is disposed before the loop ends.
                        If m_IsCollectionCanceled Then Exit For
                        ' Counted before the row is written, so an account whose row fails still
                        ' advances the progress count.
                        ProcessedObjects += 1
                        Call GetProcessInfo("Performing search on " & m_DomainName, "Processing " & singleResult.Name, True, ProcessInfo, TotalObjects)
                        ' AddNew starts a row and Update commits it. A failure between them skips
                        ' Update, and the Catch records the account by name so the loop moves on
                        ' to the next account.
                        assignValues.AddNew()
                        assignValues("Object Name") = singleResult.Name
                        assignValues("Account Name") = singleResult.SamAccountName
                        assignValues("Display Name") = singleResult.DisplayName
                        assignValues("Description") = singleResult.Description
                        assignValues("Object GUID") = singleResult.Guid.ToString
                        assignValues("Object SID") = singleResult.Sid.ToString
                        assignValues("Distinguished Name") = singleResult.DistinguishedName
                        ' IsNothing is True for a date with no value, and that empty value is
                        ' written as is. A set date goes through ToLocalTime, so at UTC+2 a time
                        ' of 22:00 UTC is stored as midnight the next day.
                        If IsNothing(singleResult.LastBadPasswordAttempt) Then
                            assignValues("Last Bad Logon") = singleResult.LastBadPasswordAttempt
                        Else
                            assignValues("Last Bad Logon") = singleResult.LastBadPasswordAttempt.Value.ToLocalTime
                        End If
                        If IsNothing(singleResult.LastPasswordSet) Then
                            assignValues("Last Password Set Time") = singleResult.LastPasswordSet
                        Else
                            assignValues("Last Password Set Time") = singleResult.LastPasswordSet.Value.ToLocalTime()
                        End If
                        If IsNothing(singleResult.AccountLockoutTime) Then
                            assignValues("Account Lockout Time") = singleResult.AccountLockoutTime
                        Else
                            assignValues("Account Lockout Time") = singleResult.AccountLockoutTime.Value.ToLocalTime()
                        End If
                        If IsNothing(singleResult.AccountExpirationDate) Then
                            assignValues("Account Expiration Date") = singleResult.AccountExpirationDate
                        Else
                            assignValues("Account Expiration Date") = singleResult.AccountExpirationDate.Value.ToLocalTime()
                        End If
                        assignValues("Bad Logon Count") = singleResult.BadLogonCount.ToString
                        ' Nullable flags are written through ToString: an unset Enabled becomes an
                        ' empty string, and a set one becomes "True" or "False", the same text
                        ' Convert.ToBoolean accepts in the Enabled filter.
                        assignValues("Enabled") = singleResult.Enabled.ToString
                        assignValues("User Principal Name") = singleResult.UserPrincipalName
                        assignValues.Update()
                        ' Progress is reported only after Update succeeds, so a failed row leaves
                        ' the bar where it was until the next success.
                        Call UpdateBackGroundWorker(m_backGroundWorker, ProcessInfo, Percentage(TotalObjects, ProcessedObjects))
                    Catch ex As Exception
                        ' Records the failed account by name and lets the loop continue with the
                        ' next account.
                        Call SetErrorInfo(Me.DataBasePath, m_DCName, m_DCName, Me.ReportTableName, singleResult.Name, Err.Number, ex.Message, THIS_CLASS, "PrepareReport")
                    Finally
                        singleResult.Dispose()
                    End Try
                Next
            Case Support.Common.AccountType.User
                ' Users get the same columns as computers plus the personal, password, home-folder
                ' and logon-script fields. Only this branch writes those fields.
                For Each objUserPrincipal As UserPrincipal In searchCollectionResult
                    Try
                        If m_IsCollectionCanceled Then Exit For
                        ProcessedObjects += 1
                        Call GetProcessInfo("Performing search on " & m_DomainName, "Processing " & objUserPrincipal.Name, True, ProcessInfo, TotalObjects)
                        assignValues.AddNew()
                        assignValues("Object Name") = objUserPrincipal.Name
                        assignValues("Account Name") = objUserPrincipal.SamAccountName
                        assignValues("Display Name") = objUserPrincipal.DisplayName
                        assignValues("Description") = objUserPrincipal.Description
                        assignValues("Object GUID") = objUserPrincipal.Guid.ToString
                        assignValues("Object SID") = objUserPrincipal.Sid.ToString
                        assignValues("Distinguished Name") = objUserPrincipal.DistinguishedName
                        If IsNothing(objUserPrincipal.LastBadPasswordAttempt) Then
                            assignValues("Last Bad Logon") = objUserPrincipal.LastBadPasswordAttempt
                        Else
                            assignValues("Last Bad Logon") = objUserPrincipal.LastBadPasswordAttempt.Value.ToLocalTime
                        End If
                        If IsNothing(objUserPrincipal.LastPasswordSet) Then
                            assignValues("Last Password Set Time") = objUserPrincipal.LastPasswordSet
                        Else
                            assignValues("Last Password Set Time") = objUserPrincipal.LastPasswordSet.Value.ToLocalTime()
                        End If
                        If IsNothing(objUserPrincipal.AccountLockoutTime) Then
                            assignValues("Account Lockout Time") = objUserPrincipal.AccountLockoutTime
                        Else
                            assignValues("Account Lockout Time") = objUserPrincipal.AccountLockoutTime.Value.ToLocalTime()
                        End If
                        If IsNothing(objUserPrincipal.AccountExpirationDate) Then
                            assignValues("Account Expiration Date") = objUserPrincipal.AccountExpirationDate
                        Else
                            assignValues("Account Expiration Date") = objUserPrincipal.AccountExpirationDate.Value.ToLocalTime()
                        End If
                        assignValues("Bad Logon Count") = objUserPrincipal.BadLogonCount.ToString
                        assignValues("Enabled") = objUserPrincipal.Enabled.ToString
                        assignValues("User Principal Name") = objUserPrincipal.UserPrincipalName
                        assignValues("Email Address") = objUserPrincipal.EmailAddress
                        assignValues("Employee Id") = objUserPrincipal.EmployeeId
                        assignValues("Surname") = objUserPrincipal.Surname
                        assignValues("Middle Name") = objUserPrincipal.MiddleName
                        assignValues("First Name") = objUserPrincipal.GivenName
                        assignValues("Telephone Number") = objUserPrincipal.VoiceTelephoneNumber
                        assignValues("Password Never Expires") = objUserPrincipal.PasswordNeverExpires.ToString
                        assignValues("Password Not Required") = objUserPrincipal.PasswordNotRequired.ToString
                        assignValues("Home Directory") = objUserPrincipal.HomeDirectory
                        assignValues("Home Drive") = objUserPrincipal.HomeDrive
                        assignValues("Script Path") = objUserPrincipal.ScriptPath
                        assignValues("Delegation Permitted") = objUserPrincipal.DelegationPermitted.ToString
                        assignValues("Allow Reversible Password Encryption") = objUserPrincipal.AllowReversiblePasswordEncryption.ToString
                        assignValues("Smartcard Logon Required") = objUserPrincipal.SmartcardLogonRequired.ToString
                        assignValues.Update()
                        Call UpdateBackGroundWorker(m_backGroundWorker, ProcessInfo, Percentage(TotalObjects, ProcessedObjects))
                    Catch ex As Exception
                        Call SetErrorInfo(Me.DataBasePath, m_DCName, m_DCName, Me.ReportTableName, objUserPrincipal.Name, Err.Number, ex.Message, THIS_CLASS, "PrepareReport")
                    Finally
                        objUserPrincipal.Dispose()
                    End Try
                Next
            Case Support.Common.AccountType.Group
                ' Groups get the common identity columns plus scope and security flag. A set
                ' GroupScope is written as its enum member name, for example Global.
                For Each objGroupPrincipal As GroupPrincipal In searchCollectionResult
                    Try
                        If m_IsCollectionCanceled Then Exit For
                        ProcessedObjects += 1
                        Call GetProcessInfo("Performing search on " & m_DomainName, "Processing " & objGroupPrincipal.Name, True, ProcessInfo, TotalObjects)
                        assignValues.AddNew()
                        assignValues("Object Name") = objGroupPrincipal.Name
                        assignValues("Account Name") = objGroupPrincipal.SamAccountName
                        assignValues("Display Name") = objGroupPrincipal.DisplayName
                        assignValues("Description") = objGroupPrincipal.Description
                        assignValues("Object GUID") = objGroupPrincipal.Guid.ToString
                        assignValues("Object SID") = objGroupPrincipal.Sid.ToString
                        assignValues("Distinguished Name") = objGroupPrincipal.DistinguishedName
                        assignValues("Group Scope") = objGroupPrincipal.GroupScope.ToString
                        assignValues("Is Security Group") = objGroupPrincipal.IsSecurityGroup.ToString
                        assignValues.Update()
                        Call UpdateBackGroundWorker(m_backGroundWorker, ProcessInfo, Percentage(TotalObjects, ProcessedObjects))
                    Catch ex As Exception
                        Call SetErrorInfo(Me.DataBasePath, m_DCName, m_DCName, Me.ReportTableName, objGroupPrincipal.Name, Err.Number, ex.Message, THIS_CLASS, "PrepareReport")
                    Finally
                        objGroupPrincipal.Dispose()
                    End Try
                Next
        End Select
        ' Reset after the loop so a later run on the same instance starts its progress count from
        ' zero.
        ProcessedObjects = 0
        TotalObjects = 0
    End Sub

    Private Sub ProcessingDialog_onReportCollectionCanceled() Handles ProcessingDialog.onReportCollectionCanceled
        ' Setting the flag stops PrepareReport before it enumerates, or EnumerateObjects before
        ' its next account. A row already being written when the event arrives is still finished.
        m_IsCollectionCanceled = True
        ' Status C is recorded here because every canceled path in PrepareReport skips the D
        ' status call.
        Call SetReportCollectionStatusForPowerSearch(m_DomainName, m_DCName, Me.DataBasePath, Me.ReportTableName, "C")
    End Sub
End Class
End Namespace
