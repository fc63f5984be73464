Imports System.Management.Automation
Imports System.Management.Automation.Runspaces
Imports System.Security
Imports System.Text

Namespace MelteRio
''' <summary>
''' Collects the Azure AD reports of a tenant through PowerShell (the MSOnline module, and the
''' Exchange Online endpoint for mailbox and audit data) into the tenant store
''' "&lt;AppPath&gt;\&lt;TenantName&gt;.ark", and reads them back for the report windows. The
''' tables and their columns are those of GetAzureReportTables.
''' </summary>
Public Class AzureReportCollection
    ''' <summary>
    ''' Endpoint of the remote runspace that RunScript opens when IsRemote is True. The mailbox,
    ''' logon, permission, recent group, unified group and audit log reports run there.
    ''' </summary>
    Private Const ExchangeUrl As String = "https://outlook.office365.com/powershell-liveid/"

    ''' <summary>
    ''' Folder of the tenant store. GetDataBaseLocation fills it on first use when it is empty, and
    ''' later calls reuse that value.
    ''' </summary>
    Public AppPath As String = Nothing
    ''' <summary>
    ''' XML file whose tblAuditLogSettings table GetAuditLogScript reads to find the saved audit log
    ''' report.
    ''' </summary>
    Public SettingsPath As String = Nothing
    ''' <summary>
    ''' When True, GetReportScript builds an audit log search and does not look at
    ''' SelectedReportTableName to pick the script, though CollectData still writes to that table.
    ''' </summary>
    Public IsCustomReport As Boolean = False
    ''' <summary>
    ''' Names both the table that CollectData clears and fills and the case in GetReportScript that
    ''' picks the pipeline.
    ''' </summary>
    Public SelectedReportTableName As String = Nothing
    Public SelectedReportParentTableName As String = Nothing
    Public TenantName As String = Nothing
    ''' <summary>
    ''' The node passed to GetAzureReportTables, which decides which column set CollectData writes.
    ''' </summary>
    Public ReportNodeName As String = Nothing
    ''' <summary>
    ''' Compared with the "Report Name" column of the saved audit log settings to pick the saved
    ''' report.
    ''' </summary>
    Public ReportNodeValue As String = Nothing
    ''' <summary>
    ''' Account of the PowerShell credential; RunScript looks up its stored password under this
    ''' name.
    ''' </summary>
    Public UserName As String = Nothing
    Public SavedReport As Boolean = False
    Public BlnRefresh As Boolean = False
    ''' <summary>
    ''' "On" and "Between" use the two fields below; any other non-empty value is a named period for
    ''' GetFromDateandToDate; empty means no period filter.
    ''' </summary>
    Public DaySelection As String = Nothing
    ''' <summary>The dates of a scheduled task whose DaySelection is "On" or "Between", as its settings hold them.</summary>
    Public SelectedFromDate As String = Nothing
    ''' <summary>
    ''' Read only when DaySelection is "Between"; for "On" the period is the single day of
    ''' SelectedFromDate.
    ''' </summary>
    Public SelectedToDate As String = Nothing
    ''' <summary>
    ''' Mailbox identities queried by the tblUserPermissions report. An empty list gives a report
    ''' with no rows.
    ''' </summary>
    Public selectedUser As New List(Of String)

    ''' <summary>
    ''' Each of these arrays is shared by reference among several tables of the dictionary, so
    ''' changing an element changes the columns of every table that uses it.
    ''' </summary>
    Private Shared ReadOnly AzureUserColumns As String() = {"Display Name", "User Principal Name", "First Name", "Last Name", "Department", "Title", "Is Licensed", "Block Credential", "User Type", "Password Never Expires", "Created Date", "Password Changed DateTime"}
    Private Shared ReadOnly AzureGroupColumns As String() = {"Display Name", "Email Address", "Group Type", "Description", "Managed By", "Created Date"}
    Private Shared ReadOnly AzureRoleMemberColumns As String() = {"Role Name", "Display Name", "Email Address", "Role Member Type"}

    ''' <summary>
    ''' The report tables of a node and their columns. An audit log report has its own table,
    ''' named after the saved report, so the "Audit Log" node names its columns under "tblAuditLog".
    ''' An unknown node gives an empty list.
    ''' </summary>
    Public Shared Function GetAzureReportTables(ByVal ReportNode As String) As Dictionary(Of String, String())
        ' Keys compare without case, so CollectData finds a table whatever the case of
        ' SelectedReportTableName.
        Dim Tables As New Dictionary(Of String, String())(StringComparer.OrdinalIgnoreCase)
        Select Case ReportNode
            Case "AzureUsers"
                For Each TableName As String In New String() {"tblUser", "tblListofUsers", "tblDisabledAccounts", "tblListofExternalUsers", "tblRecentlyAddedUsers", "tblRecentPasswordChanges", "tblUsers_Whose_Password_Never_Expire"}
                    Tables.Add(TableName, AzureUserColumns)
                Next
                ' Concat builds a new 13-column array: the 12 user columns plus "Deletion
                ' DateTime". The shared user array is left unchanged.
                Tables.Add("tblRecentlyDeletedUSers", AzureUserColumns.Concat(New String() {"Deletion DateTime"}).ToArray())
                Tables.Add("tblListofUserswithAdminRoles", AzureRoleMemberColumns)
                Tables.Add("tblRecentUserLogon", New String() {"Display Name", "Last Logon Time", "Last User Action Time", "Item Count"})
                Tables.Add("tblUserPermissions", New String() {"Identity", "User", "Access Rights", "Is Inherited", "Deny"})
            Case "AzureGroups"
                For Each TableName As String In New String() {"tblGroup", "tblListofGroups", "tblRecentlyCreatedGroups", "tblGroupthathavenomembers", "tblGroup_that_are_not_a_member_of_anyother_group", "tblDistributionGroups", "tblSecurityGroups", "tblOfficeGroups"}
                    Tables.Add(TableName, AzureGroupColumns)
                Next
            Case "AzureContacts"
                Tables.Add("tblContacts", New String() {"Display Name", "Email Address", "First Name", "Last Name", "Company Name", "Department", "Title"})
                ' The list table takes the same array instance as tblContacts, so the two share
                ' one column layout.
                Tables.Add("tblListofContacts", Tables("tblContacts"))
            Case "AzureDomains"
                Tables.Add("tblDomains", New String() {"Name", "Status", "Authentication", "Is Default", "Is Initial", "Capabilities"})
                Tables.Add("tblListofDomains", Tables("tblDomains"))
                Tables.Add("tblDomainSummary", Tables("tblDomains"))
            Case "AzureRoles"
                Tables.Add("tblAzureRoles", New String() {"Name", "Description", "Is Enabled", "Is System"})
                Tables.Add("tblListofRoles", Tables("tblAzureRoles"))
                Tables.Add("tblListofUsersandtheirRoles", AzureRoleMemberColumns)
            Case "TenantInformation"
                Tables.Add("tblTenantInformation", New String() {"Display Name", "Initial Domain", "Technical Notification Emails", "Country Letter Code", "Directory Synchronization Enabled", "Password Synchronization Enabled"})
                Tables.Add("tblCompanyInformations", Tables("tblTenantInformation"))
                Tables.Add("tblPartnerInformation", New String() {"Company Name", "Partner Company Name", "Partner Support Email", "Partner Support Url", "Partner Commerce Url"})
            ' Both spellings of the audit node give the one column set. CollectData falls back to
            ' it when the table is named after a saved report.
            Case "AuditLog", "Audit Log"
                Tables.Add("tblAuditLog", New String() {"Creation Date", "User Ids", "Operations", "Record Type", "Audit Data", "ResultIndex", "ResultCount"})
        End Select
        Return Tables
    End Function

    ''' <summary>
    ''' The tenant store is the application path plus the tenant name with ".ark".
    ''' </summary>
    Public Sub GetDataBaseLocation(ByRef Path As String)
        If String.IsNullOrEmpty(AppPath) Then AppPath = EVRENOManager60.Support.Common.CurrentPath("")
        ' For example, AppPath "C:\App" and TenantName "T1" give "C:\App\T1.ark". A Nothing
        ' TenantName gives "C:\App\.ark".
        Path = AppPath + "\" + TenantName + ".ark"
    End Sub

    Public Function CheckTableContainsRows(ByVal DataBasePath As String, ByVal TableName As String) As Boolean
        Dim dtRows As New DataTable
        ' Count(*) always yields one row for an existing table. The Rows.Count guard only covers
        ' an empty result.
        ReadTable(DataBasePath, "Select Count(*) From [" & TableName & "]", dtRows)
        ' CLng accepts the numeric count whatever its boxed integer type, so the method is True
        ' only when at least one row exists.
        Return dtRows.Rows.Count > 0 AndAlso CLng(dtRows.Rows(0)(0)) > 0
    End Function

    Public Sub GetResultedTable(ByVal TableName As String, ByRef ResultTable As DataTable)
        ' The bracketed name allows table names with spaces, such as those of saved audit log
        ' reports.
        GetTableUsingQuery(TableName, "Select * From [" & TableName & "]", ResultTable)
    End Sub

    Public Sub GetTableUsingQuery(ByVal TableName As String, ByVal Query As String, ByRef ResultTable As DataTable)
        Dim DataBasePath As String = Nothing
        GetDataBaseLocation(DataBasePath)
        ResultTable = New DataTable(TableName)
        ReadTable(DataBasePath, Query, ResultTable)
    End Sub

    ''' <summary>
    ''' The mailboxes of the tenant, as name and address, from Exchange Online.
    ''' </summary>
    Public Sub GetMailbox(ByRef MailboxTable As DataTable)
        MailboxTable = New DataTable("Mailbox")
        MailboxTable.Columns.Add("User")
        MailboxTable.Columns.Add("Email Address")
        ' Runs in the remote runspace. The calculated properties rename DisplayName and
        ' PrimarySmtpAddress to the two column names, so the lookups below find them by column
        ' name.
        For Each Mailbox As PSObject In RunScript("Get-Mailbox -ResultSize Unlimited | Select-Object @{n='User';e={$_.DisplayName}}, @{n='Email Address';e={$_.PrimarySmtpAddress}}", True)
            MailboxTable.Rows.Add(Mailbox.Properties("User").Value, Mailbox.Properties("Email Address").Value)
        Next
    End Sub

    ''' <summary>
    ''' Collects the selected report again and replaces the rows of its table.
    ''' </summary>
    Public Sub CollectData()
        Dim DataBasePath As String = Nothing
        GetDataBaseLocation(DataBasePath)
        Dim Tables As Dictionary(Of String, String()) = GetAzureReportTables(ReportNodeName)
        Dim Columns As String() = Nothing
        ' A table that is not among the node's tables takes the audit log columns when the node
        ' has them, as a saved audit report does. Otherwise the method logs and stops before the
        ' store is touched.
        If Not Tables.TryGetValue(SelectedReportTableName, Columns) AndAlso Not Tables.TryGetValue("tblAuditLog", Columns) Then
            WriteToLog(0, "No Azure report table " & SelectedReportTableName, "AzureReportCollection", "CollectData")
            Exit Sub
        End If
        Dim IsRemote As Boolean = False
        Dim Script As String = GetReportScript(IsRemote)
        ' GetReportScript returns Nothing for an unknown table or a missing saved audit report.
        ' Returning here leaves the rows already stored in place.
        If Script Is Nothing Then Exit Sub
        Dim Selection As New List(Of String)
        For Each Column As String In Columns
            ' Each column becomes a calculated property named exactly as the column, for example
            ' "@{n='Is Licensed';e={$_.IsLicensed}}". This gives every result object the property
            ' names that the insert loop reads.
            Selection.Add("@{n='" & Column & "';e={$_." & GetPropertyName(Column) & "}}")
        Next
        ' RunScript closes its runspace before returning, so all results are held in memory before
        ' the store is opened.
        Dim Results As System.Collections.ObjectModel.Collection(Of PSObject) = RunScript(Script & " | Select-Object " & String.Join(", ", Selection), IsRemote)

        Dim objConnection As Object = Nothing
        Try
            If Not OpenConnection(objConnection, DataBasePath) Then Exit Sub
            ' An existing table is emptied rather than dropped, so its column definitions stay as
            ' they are. A new table gets every column as MEMO, which holds long values such as
            ' audit data.
            If EVRENOManager60.Support.Common.TableExists(DataBasePath, SelectedReportTableName) Then
                objConnection.Execute("DELETE FROM [" & SelectedReportTableName & "]")
            Else
                objConnection.Execute("CREATE TABLE [" & SelectedReportTableName & "] ([" & String.Join("] MEMO, [", Columns) & "] MEMO)")
            End If
            Dim objCommand As Object = CreateObject("ADODB.Command")
            objCommand.ActiveConnection = objConnection
            ' One "?" marker per column, for example "?, ?, ?, ?" for the four role member
            ' columns. Values are then bound by position in the order of Columns.
            objCommand.CommandText = "INSERT INTO [" & SelectedReportTableName & "] ([" & String.Join("], [", Columns) & "]) VALUES (" & String.Join(", ", Enumerable.Repeat("?", Columns.Length)) & ")"
            For Each Result As PSObject In Results
                ' A new array for each row, sized to the column count, so no value carries over
                ' from the previous result.
                Dim Values(Columns.Length - 1) As Object
                For i As Integer = 0 To Columns.Length - 1
                    ' A property with no value becomes DBNull, so the row stores a database null
                    ' for that column.
                    Values(i) = If(Result.Properties(Columns(i)).Value, DBNull.Value)
                Next
                ' The second argument of the ADO Command.Execute passes the parameter values for
                ' one insert per result object.
                objCommand.Execute(, Values)
            Next
        Finally
            CloseConnection(objConnection)
        End Try
    End Sub

    ''' <summary>
    ''' The pipeline that gives the rows of the selected report. IsRemote is set for the reports
    ''' that Exchange Online answers.
    ''' </summary>
    Private Function GetReportScript(ByRef IsRemote As Boolean) As String
        ' With no DaySelection, MinValue and MaxValue let every object through InPeriod.
        Dim FromDate As DateTime = DateTime.MinValue
        Dim ToDate As DateTime = DateTime.MaxValue
        If DaySelection = "On" OrElse DaySelection = "Between" Then
            ' Whole days: "On" is the From Date's day, "Between" ends after the To Date.
            FromDate = CDate(SelectedFromDate).Date
            ' For "On" with a From Date of 14:30 on day D, the period runs from midnight of D to
            ' midnight of D+1. "Between" ends at the midnight after the To Date.
            ToDate = CDate(If(DaySelection = "On", SelectedFromDate, SelectedToDate)).Date.AddDays(1)
        ElseIf Not String.IsNullOrEmpty(DaySelection) Then
            ' An unknown period name gets the last 90 days from GetFromDateandToDate.
            GetFromDateandToDate(DaySelection, FromDate, ToDate)
        End If
        ' The objects whose date property falls in the period.
        Dim InPeriod As Func(Of String, String) = Function(strProperty) "Where-Object {$_." & strProperty & " -ge ([datetime]'" & FromDate.ToString("o") & "') -and $_." & strProperty & " -lt ([datetime]'" & ToDate.ToString("o") & "')}"
        ' Custom reports are always audit log searches and always run remotely, whatever
        ' SelectedReportTableName holds.
        If IsCustomReport Then
            IsRemote = True
            Return GetAuditLogScript()
        End If
        Select Case SelectedReportTableName
            Case "tblUser", "tblListofUsers", "tblRecentPasswordChanges" : Return "Get-MsolUser -All"
            Case "tblDisabledAccounts" : Return "Get-MsolUser -All -EnabledFilter DisabledOnly"
            Case "tblListofExternalUsers" : Return "Get-MsolUser -All | Where-Object {$_.UserType -eq 'Guest'}"
            Case "tblRecentlyAddedUsers" : Return "Get-MsolUser -All | " & InPeriod("WhenCreated")
            Case "tblRecentlyDeletedUSers" : Return "Get-MsolUser -All -ReturnDeletedUsers | " & InPeriod("SoftDeletionTimestamp")
            Case "tblUsers_Whose_Password_Never_Expire" : Return "Get-MsolUser -All | Where-Object {$_.PasswordNeverExpires}"
            Case "tblListofUserswithAdminRoles", "tblListofUsersandtheirRoles"
                ' $r keeps the outer role while members are listed, so a user in two roles gives
                ' two rows. The RoleName property matches "Role Name" after GetPropertyName
                ' removes the space.
                Return "Get-MsolRole | ForEach-Object {$r = $_; Get-MsolRoleMember -All -RoleObjectId $r.ObjectId | Select-Object @{n='RoleName';e={$r.Name}}, DisplayName, EmailAddress, RoleMemberType}"
            Case "tblRecentUserLogon"
                IsRemote = True
                Return "Get-Mailbox -ResultSize Unlimited | Get-MailboxStatistics"
            Case "tblUserPermissions"
                IsRemote = True
                ' Each identity is put in single quotes with inner quotes doubled, so "a'b"
                ' becomes 'a''b'. AccessRights is joined with commas so the MEMO column receives
                ' one string.
                Return "@(" & String.Join(", ", selectedUser.Select(Function(u) "'" & u.Replace("'", "''") & "'")) & ") | ForEach-Object {Get-MailboxPermission -Identity $_} | Select-Object Identity, User, @{n='AccessRights';e={$_.AccessRights -join ','}}, IsInherited, Deny"
            Case "tblGroup", "tblListofGroups" : Return "Get-MsolGroup -All"
            Case "tblRecentlyCreatedGroups"
                IsRemote = True
                ' WindowsEmailAddress is renamed to EmailAddress so that the "Email Address"
                ' column of CollectData finds it.
                Return "Get-Group -ResultSize Unlimited | " & InPeriod("WhenCreated") & " | Select-Object DisplayName, @{n='EmailAddress';e={$_.WindowsEmailAddress}}, GroupType, Description, ManagedBy, WhenCreated"
            ' Get-MsolGroupMember runs once per group. A group with no members yields nothing,
            ' which -not turns into True.
            Case "tblGroupthathavenomembers" : Return "Get-MsolGroup -All | Where-Object {-not (Get-MsolGroupMember -GroupObjectId $_.ObjectId)}"
            Case "tblGroup_that_are_not_a_member_of_anyother_group"
                ' First the object ids of every group that is a member of another group are
                ' gathered, then only the groups whose id is not in that list are kept.
                Return "$groups = Get-MsolGroup -All; $nested = $groups | ForEach-Object {Get-MsolGroupMember -All -GroupObjectId $_.ObjectId | Where-Object {$_.GroupMemberType -eq 'Group'} | ForEach-Object {$_.ObjectId}}; $groups | Where-Object {$nested -notcontains $_.ObjectId}"
            Case "tblDistributionGroups" : Return "Get-MsolGroup -All -GroupType DistributionList"
            Case "tblSecurityGroups" : Return "Get-MsolGroup -All -GroupType Security"
            Case "tblOfficeGroups"
                IsRemote = True
                Return "Get-UnifiedGroup -ResultSize Unlimited | Select-Object DisplayName, @{n='EmailAddress';e={$_.PrimarySmtpAddress}}, GroupType, Description, ManagedBy, WhenCreated"
            Case "tblContacts", "tblListofContacts" : Return "Get-MsolContact -All"
            Case "tblDomains", "tblListofDomains", "tblDomainSummary" : Return "Get-MsolDomain"
            Case "tblAzureRoles", "tblListofRoles" : Return "Get-MsolRole"
            Case "tblTenantInformation", "tblCompanyInformations" : Return "Get-MsolCompanyInformation"
            Case "tblPartnerInformation" : Return "Get-MsolPartnerInformation"
        End Select
        ' Reached for any table name without a case above. CollectData then stops without changing
        ' the store.
        WriteToLog(0, "No Azure report for table " & SelectedReportTableName, "AzureReportCollection", "GetReportScript")
        Return Nothing
    End Function

    ''' <summary>
    ''' Search-UnifiedAuditLog for the saved audit log report named ReportNodeValue (events, users
    ''' and period from tblAuditLogSettings of SettingsPath).
    ''' </summary>
    Private Function GetAuditLogScript() As String
        Dim dtSettings As New DataTable
        ' Fills dtSettings with the tblAuditLogSettings table of the settings XML.
        EVRENOManager60.Support.Common.GetDataFromXML(SettingsPath, dtSettings, "tblAuditLogSettings")
        For Each Row As DataRow In dtSettings.Rows
            ' The first row whose report name equals ReportNodeValue decides the script; any later
            ' duplicates are ignored.
            If Row("Report Name").ToString() = ReportNodeValue Then
                ' The search returns at most 5000 records per call.
                Dim Script As New StringBuilder("Search-UnifiedAuditLog -ResultSize 5000")
                ' The saved dates of On and Between are whole days: the search ends at the midnight
                ' after the To Date. Any other period is worked out again from today's date.
                Dim FromDate As DateTime = CDate(Row("From Date")).Date
                Dim ToDate As DateTime = CDate(Row("To Date")).Date.AddDays(1)
                ' Only filter names starting with "On" or "Between" keep the saved dates. Every
                ' other name is recomputed from today, so a saved "Last Week" moves with the
                ' current date.
                If Not Row("DateRange FilterName").ToString().StartsWith("On") AndAlso Not Row("DateRange FilterName").ToString().StartsWith("Between") Then GetFromDateandToDate(Row("DateRange FilterName").ToString(), FromDate, ToDate)
                Script.Append(" -StartDate ([datetime]'" & FromDate.ToString("o") & "')")
                Script.Append(" -EndDate ([datetime]'" & ToDate.ToString("o") & "')")
                ' Each event is stored as "Text/Tag"; the Tag is the operation name that the log records.
                Script.Append(" -Operations " & Quote(System.Text.RegularExpressions.Regex.Replace(Row("Selected Events").ToString(), "[^?/]*/", "")))
                ' A User FilterName of "True", or an empty user list, leaves out -UserIds, so
                ' events of all users are searched.
                If Row("User FilterName").ToString() <> Boolean.TrueString AndAlso Row("Selected Users").ToString().Length > 0 Then
                    Script.Append(" -UserIds " & Quote(Row("Selected Users").ToString()))
                End If
                ' These property names map back to the audit columns because GetPropertyName
                ' removes spaces, for example "Creation Date" becomes CreationDate.
                Return Script.ToString() & " | Select-Object CreationDate, UserIds, Operations, RecordType, AuditData, ResultIndex, ResultCount"
            End If
        Next
        WriteToLog(0, "No saved audit log report " & ReportNodeValue, "AzureReportCollection", "GetAuditLogScript")
        Return Nothing
    End Function

    ''' <summary>The "??"-separated saved list as a PowerShell list of strings.</summary>
    Private Shared Function Quote(ByVal SavedList As String) As String
        ' Empty pieces are dropped, so "a??b????c" gives 'a','b','c'. Inner single quotes are
        ' doubled as PowerShell needs.
        Return String.Join(",", SavedList.Split(New String() {"??"}, StringSplitOptions.RemoveEmptyEntries).Select(Function(s) "'" & s.Replace("'", "''") & "'"))
    End Function

    ''' <summary>The object property of a report column: the column name without spaces.</summary>
    Private Shared Function GetPropertyName(ByVal Column As String) As String
        ' These columns differ from their property beyond spacing, for example "Partner Support
        ' Email" reads PartnerSupportEmails. All other columns fall through to the space removal
        ' below.
        Select Case Column
            Case "Created Date" : Return "WhenCreated"
            Case "Password Changed DateTime" : Return "LastPasswordChangeTimestamp"
            Case "Deletion DateTime" : Return "SoftDeletionTimestamp"
            Case "Name" : Return "Name"
            Case "Partner Support Email" : Return "PartnerSupportEmails"
        End Select
        ' For example, "Display Name" becomes DisplayName and "Is Licensed" becomes IsLicensed.
        Return Column.Replace(" ", "")
    End Function

    ''' <summary>
    ''' Runs a pipeline with the stored credentials of UserName: after Connect-MsolService in a
    ''' local runspace with the MSOnline module, or in a runspace of the Exchange Online endpoint.
    ''' </summary>
    Private Function RunScript(ByVal Script As String, ByVal IsRemote As Boolean) As System.Collections.ObjectModel.Collection(Of PSObject)
        Dim SecurePassword As New SecureString
        ' The stored password is copied character by character because a SecureString can only be
        ' built that way.
        For Each c As Char In EVRENOManager60.Support.ProfileManagerBase.GetPasswordForProfile(UserName)
            SecurePassword.AppendChar(c)
        Next c
        Dim Credential As New PSCredential(UserName, SecurePassword)
        Dim objRunspace As Runspace
        If IsRemote Then
            ' The Exchange configuration name makes the remote session expose the Exchange cmdlets
            ' used by the remote reports.
            Dim ConnectionInfo As New WSManConnectionInfo(New Uri(ExchangeUrl), "http://schemas.microsoft.com/powershell/Microsoft.Exchange", Credential)
            ConnectionInfo.AuthenticationMechanism = AuthenticationMechanism.Basic
            objRunspace = RunspaceFactory.CreateRunspace(ConnectionInfo)
        Else
            Dim config As InitialSessionState = InitialSessionState.CreateDefault()
            ' Importing MSOnline into the session state makes the Msol cmdlets available in the
            ' local runspace.
            config.ImportPSModule(New String() {"MSOnline"})
            objRunspace = RunspaceFactory.CreateRunspace(config)
        End If
        objRunspace.Open()
        Try
            Dim PowershellCommand As PowerShell = PowerShell.Create()
            PowershellCommand.Runspace = objRunspace
            If Not IsRemote Then
                ' Connect-MsolService runs in its own Invoke so that the session is connected
                ' before the report script runs.
                PowershellCommand.AddCommand("Connect-MsolService").AddParameter("Credential", Credential)
                PowershellCommand.Invoke()
                ' A new PowerShell instance on the same runspace keeps the connection but starts
                ' with an empty command list. Adding the script to the first instance would run
                ' Connect-MsolService again.
                PowershellCommand = PowerShell.Create()
                PowershellCommand.Runspace = objRunspace
            End If
            PowershellCommand.AddScript(Script)
            ' Non-terminating errors stay in the instance's error stream and do not raise here, so
            ' a failing cmdlet can simply give fewer rows.
            Return PowershellCommand.Invoke()
        Finally
            ' The runspace is closed on every path, so each call opens and authenticates a new
            ' session.
            objRunspace.Close()
        End Try
    End Function

    ' Turns a period of the days list into its start and end, for example "Last Week" into the
    ' Sunday before last and the last Sunday, both at midnight.
    Public Shared Sub GetFromDateandToDate(ByVal strPeriod As String, ByRef FromDateTime As DateTime, ByRef ToDateTime As DateTime)
        ' DayOfWeek counts from Sunday as 0, so on a Wednesday (3) this goes back three days to
        ' Sunday at midnight.
        Dim dtWeekStart As DateTime = DateTime.Today.AddDays(-CInt(DateTime.Today.DayOfWeek))
        Dim dtMonthStart As DateTime = New DateTime(DateTime.Today.Year, DateTime.Today.Month, 1)

        ' Periods that don't set their own end run up to the current moment.
        ToDateTime = DateTime.Now
        Select Case strPeriod
            Case "Today"
                FromDateTime = DateTime.Today
            Case "Yesterday"
                FromDateTime = DateTime.Today.AddDays(-1)
                ToDateTime = DateTime.Today
            Case "Last 7 Days"
                ' Counts back from the current time rather than from midnight, so the start keeps
                ' today's time of day.
                FromDateTime = DateTime.Now.AddDays(-7)
            Case "This Week"
                FromDateTime = dtWeekStart
            Case "Last Week"
                FromDateTime = dtWeekStart.AddDays(-7)
                ToDateTime = dtWeekStart
            Case "This Month"
                FromDateTime = dtMonthStart
            Case "Last Month"
                ' AddMonths also crosses the year: in January the start is the first of the
                ' previous December and the end is the first of January.
                FromDateTime = dtMonthStart.AddMonths(-1)
                ToDateTime = dtMonthStart
            Case Else
                ' Any name not listed, including an empty one, gives the last 90 days up to now.
                FromDateTime = DateTime.Now.AddDays(-90)
        End Select
    End Sub

    Private Sub ReadTable(ByVal DataBasePath As String, ByVal Query As String, ByRef ResultTable As DataTable)
        ' The Jet OLE DB provider opens the .ark store as an Access database file.
        Using objConnection As New System.Data.OleDb.OleDbConnection("Provider = Microsoft.jet.oledb.4.0; data source = " & DataBasePath)
            objConnection.Open()
            Dim dsResult As New DataSet
            Dim Adapter As New System.Data.OleDb.OleDbDataAdapter(Query, objConnection)
            Adapter.Fill(dsResult, "Result")
            ' The caller's table is replaced by the filled table named "Result". It stays usable
            ' after the Using block closes the connection.
            ResultTable = dsResult.Tables(0)
        End Using
    End Sub
End Class
End Namespace
