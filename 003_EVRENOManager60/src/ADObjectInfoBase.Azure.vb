Imports EvrenoReporting.ReportDatabaseUtilities

''' <summary>
''' The Azure AD report tables of a tenant store (the tenant's .ark database): the tables of each
''' report node of the Azure tree, with their columns. MelteRio.AzureReportCollection fills them.
''' </summary>
Partial Public Class ADObjectInfoBase

    Private Shared ReadOnly AzureUserColumns As String() = {"Display Name", "User Principal Name", "First Name", "Last Name", "Department", "Title", "Is Licensed", "Block Credential", "User Type", "Password Never Expires", "Created Date", "Password Changed DateTime"}
    Private Shared ReadOnly AzureGroupColumns As String() = {"Display Name", "Email Address", "Group Type", "Description", "Managed By", "Created Date"}
    Private Shared ReadOnly AzureRoleMemberColumns As String() = {"Role Name", "Display Name", "Email Address", "Role Member Type"}

    ''' <summary>
    ''' The report tables of a node and their columns. An audit log report has its own table,
    ''' named after the saved report, so the "Audit Log" node names its columns under "tblAuditLog".
    ''' An unknown node gives an empty list.
    ''' </summary>
    Public Shared Function GetAzureReportTables(ByVal ReportNode As String) As Dictionary(Of String, String())
        Dim Tables As New Dictionary(Of String, String())(StringComparer.OrdinalIgnoreCase)
        Select Case ReportNode
            Case "AzureUsers"
                For Each TableName As String In New String() {"tblUser", "tblListofUsers", "tblDisabledAccounts", "tblListofExternalUsers", "tblRecentlyAddedUsers", "tblRecentPasswordChanges", "tblUsers_Whose_Password_Never_Expire"}
                    Tables.Add(TableName, AzureUserColumns)
                Next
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
            Case "AuditLog", "Audit Log"
                Tables.Add("tblAuditLog", New String() {"Creation Date", "User Ids", "Operations", "Record Type", "Audit Data", "ResultIndex", "ResultCount"})
        End Select
        Return Tables
    End Function

    ''' <summary>
    ''' Creates, in the tenant store at DBPath, each report table of ReportNode that is not there
    ''' yet. Every column is text, as the collected values come back as text. The store itself
    ''' must exist.
    ''' </summary>
    Public Shared Sub CreateDataBase(ByVal TenantName As String, ByVal DBPath As String, ByVal ReportNode As String)
        Dim objConnection As Object = Nothing
        Try
            If OpenConnection(objConnection, DBPath) Then
                For Each Table As KeyValuePair(Of String, String()) In GetAzureReportTables(ReportNode)
                    If Not EVRENOManager60.Support.Common.TableExists(DBPath, Table.Key) Then
                        objConnection.Execute("CREATE TABLE [" & Table.Key & "] ([" & String.Join("] MEMO, [", Table.Value) & "] MEMO)")
                    End If
                Next
            End If
        Catch ex As Exception
            EVRENOManager60.Support.Common.WriteToLog("ADObjectInfoBase", "CreateDataBase", TenantName & ": " & ex.Message)
        Finally
            CloseConnection(objConnection)
        End Try
    End Sub
End Class
