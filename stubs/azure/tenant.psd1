# Stand-in data: one small Azure AD / Exchange Online tenant, read by the MSOnline and
# ExchangeOnline stand-in modules beside this file. Dates are given as days before now
# (DaysAgo), so that the reports of a period ("Today", "Last 7 Days", ...) find them. Today's
# audit records lie a moment before now, as a search of a period ends now.
@{
    Accounts = @(
        @{ UserName = 'admin@contoso.onmicrosoft.com'; Password = 'Tenant#Pass1' }
    )
    Company = @{ DisplayName = 'Contoso'; InitialDomain = 'contoso.onmicrosoft.com'; TechnicalNotificationEmails = 'it@contoso.test'
        CountryLetterCode = 'US'; DirectorySynchronizationEnabled = $false; PasswordSynchronizationEnabled = $false }
    Partner = @{ CompanyName = 'Contoso'; PartnerCompanyName = 'Fabrikam Partners'; PartnerSupportEmails = 'support@fabrikam.test'
        PartnerSupportUrl = 'https://support.fabrikam.test'; PartnerCommerceUrl = 'https://shop.fabrikam.test' }
    Domains = @(
        @{ Name = 'contoso.onmicrosoft.com'; Status = 'Verified'; Authentication = 'Managed'; IsDefault = $false; IsInitial = $true; Capabilities = 'Email, OfficeCommunicationsOnline' }
        @{ Name = 'contoso.test'; Status = 'Verified'; Authentication = 'Managed'; IsDefault = $true; IsInitial = $false; Capabilities = 'Email' }
        @{ Name = 'sales.contoso.test'; Status = 'Unverified'; Authentication = 'Managed'; IsDefault = $false; IsInitial = $false; Capabilities = 'None' }
    )
    Users = @(
        @{ Id = 'u1'; DisplayName = 'Tenant Admin'; UserPrincipalName = 'admin@contoso.onmicrosoft.com'; FirstName = 'Tenant'; LastName = 'Admin'; Department = 'IT'; Title = 'Administrator'
            IsLicensed = $true; BlockCredential = $false; UserType = 'Member'; PasswordNeverExpires = $true; CreatedDaysAgo = 400; PasswordChangedDaysAgo = 100 }
        @{ Id = 'u2'; DisplayName = 'Megan Bowen'; UserPrincipalName = 'megan@contoso.test'; FirstName = 'Megan'; LastName = 'Bowen'; Department = 'Sales'; Title = 'Sales Manager'
            IsLicensed = $true; BlockCredential = $false; UserType = 'Member'; PasswordNeverExpires = $false; CreatedDaysAgo = 200; PasswordChangedDaysAgo = 2 }
        @{ Id = 'u3'; DisplayName = 'Lee Gu'; UserPrincipalName = 'lee@contoso.test'; FirstName = 'Lee'; LastName = 'Gu'; Department = 'Sales'; Title = 'Sales Rep'
            IsLicensed = $true; BlockCredential = $false; UserType = 'Member'; PasswordNeverExpires = $false; CreatedDaysAgo = 3; PasswordChangedDaysAgo = 3 }
        @{ Id = 'u4'; DisplayName = 'Pat Guest'; UserPrincipalName = 'pat_fabrikam.test#EXT#@contoso.onmicrosoft.com'; FirstName = 'Pat'; LastName = 'Guest'; Department = ''; Title = ''
            IsLicensed = $false; BlockCredential = $false; UserType = 'Guest'; PasswordNeverExpires = $false; CreatedDaysAgo = 20; PasswordChangedDaysAgo = 20 }
        @{ Id = 'u5'; DisplayName = 'Dan Disabled'; UserPrincipalName = 'dan@contoso.test'; FirstName = 'Dan'; LastName = 'Disabled'; Department = 'Finance'; Title = 'Clerk'
            IsLicensed = $false; BlockCredential = $true; UserType = 'Member'; PasswordNeverExpires = $false; CreatedDaysAgo = 300; PasswordChangedDaysAgo = 150 }
        @{ Id = 'u6'; DisplayName = 'Eve Deleted'; UserPrincipalName = 'eve@contoso.test'; FirstName = 'Eve'; LastName = 'Deleted'; Department = 'Sales'; Title = 'Sales Rep'
            IsLicensed = $false; BlockCredential = $false; UserType = 'Member'; PasswordNeverExpires = $false; CreatedDaysAgo = 250; PasswordChangedDaysAgo = 60; DeletedDaysAgo = 5 }
        @{ Id = 'u7'; DisplayName = 'Old Deleted'; UserPrincipalName = 'old@contoso.test'; FirstName = 'Old'; LastName = 'Deleted'; Department = 'IT'; Title = 'Technician'
            IsLicensed = $false; BlockCredential = $false; UserType = 'Member'; PasswordNeverExpires = $false; CreatedDaysAgo = 500; PasswordChangedDaysAgo = 400; DeletedDaysAgo = 25 }
    )
    Contacts = @(
        @{ DisplayName = 'Ken Supplier'; EmailAddress = 'ken@supplier.test'; FirstName = 'Ken'; LastName = 'Supplier'; CompanyName = 'Supplier Ltd'; Department = 'Sales'; Title = 'Account Manager' }
        @{ DisplayName = 'Ria Auditor'; EmailAddress = 'ria@audit.test'; FirstName = 'Ria'; LastName = 'Auditor'; CompanyName = 'Audit Co'; Department = 'Audit'; Title = 'Auditor' }
    )
    # GroupType: Security, DistributionList, MailEnabledSecurity, or Unified (an Office 365 group).
    # Members name users (Id), groups (Id) or contacts (EmailAddress).
    Groups = @(
        @{ Id = 'g1'; DisplayName = 'Sales Team'; EmailAddress = 'sales@contoso.test'; GroupType = 'DistributionList'; Description = 'All of Sales'; ManagedBy = 'Megan Bowen'; CreatedDaysAgo = 150; Members = @('u2', 'u3', 'g2') }
        @{ Id = 'g2'; DisplayName = 'Sales Leads'; EmailAddress = 'saleslead@contoso.test'; GroupType = 'Security'; Description = 'Sales leads'; ManagedBy = 'Megan Bowen'; CreatedDaysAgo = 4; Members = @('u2') }
        @{ Id = 'g3'; DisplayName = 'Finance Readers'; EmailAddress = ''; GroupType = 'Security'; Description = 'Empty so far'; ManagedBy = ''; CreatedDaysAgo = 60; Members = @() }
        @{ Id = 'g4'; DisplayName = 'Project Falcon'; EmailAddress = 'falcon@contoso.test'; GroupType = 'Unified'; Description = 'Project team'; ManagedBy = 'Lee Gu'; CreatedDaysAgo = 2; Members = @('u3', 'ken@supplier.test') }
    )
    Roles = @(
        @{ Id = 'r1'; Name = 'Company Administrator'; Description = 'Can manage all aspects of Azure AD.'; IsEnabled = $true; IsSystem = $true; Members = @('u1') }
        @{ Id = 'r2'; Name = 'User Account Administrator'; Description = 'Can manage all aspects of users and groups.'; IsEnabled = $true; IsSystem = $true; Members = @('u2') }
        @{ Id = 'r3'; Name = 'Helpdesk Administrator'; Description = 'Can reset passwords for non-administrators.'; IsEnabled = $true; IsSystem = $true; Members = @() }
    )
    # Mailboxes of users (Id), with their statistics and permissions.
    Mailboxes = @(
        @{ User = 'u1'; LastLogonDaysAgo = 0; LastUserActionDaysAgo = 0; ItemCount = 310
            Permissions = @( @{ User = 'NT AUTHORITY\SELF'; AccessRights = 'FullAccess', 'ReadPermission'; IsInherited = $false; Deny = $false } ) }
        @{ User = 'u2'; LastLogonDaysAgo = 1; LastUserActionDaysAgo = 1; ItemCount = 1250
            Permissions = @( @{ User = 'NT AUTHORITY\SELF'; AccessRights = 'FullAccess', 'ReadPermission'; IsInherited = $false; Deny = $false }
                             @{ User = 'lee@contoso.test'; AccessRights = 'FullAccess'; IsInherited = $false; Deny = $false } ) }
        @{ User = 'u3'; LastLogonDaysAgo = 3; LastUserActionDaysAgo = 4; ItemCount = 87
            Permissions = @( @{ User = 'NT AUTHORITY\SELF'; AccessRights = 'FullAccess', 'ReadPermission'; IsInherited = $false; Deny = $false } ) }
    )
    # Unified audit log records; Operations as the audit log names them.
    AuditRecords = @(
        @{ DaysAgo = 0.001; UserIds = 'admin@contoso.onmicrosoft.com'; Operations = 'Reset user password'; RecordType = 'AzureActiveDirectory'; Target = 'megan@contoso.test' }
        @{ DaysAgo = 0.001; UserIds = 'megan@contoso.test'; Operations = 'UserLoggedIn'; RecordType = 'AzureActiveDirectoryStsLogon'; Target = 'megan@contoso.test' }
        @{ DaysAgo = 3; UserIds = 'admin@contoso.onmicrosoft.com'; Operations = 'Add user'; RecordType = 'AzureActiveDirectory'; Target = 'lee@contoso.test' }
        @{ DaysAgo = 4; UserIds = 'megan@contoso.test'; Operations = 'Add member to group'; RecordType = 'AzureActiveDirectory'; Target = 'Sales Leads' }
        @{ DaysAgo = 5; UserIds = 'admin@contoso.onmicrosoft.com'; Operations = 'Delete user'; RecordType = 'AzureActiveDirectory'; Target = 'eve@contoso.test' }
        @{ DaysAgo = 33; UserIds = 'admin@contoso.onmicrosoft.com'; Operations = 'Update user'; RecordType = 'AzureActiveDirectory'; Target = 'megan@contoso.test' }
        @{ DaysAgo = 40; UserIds = 'admin@contoso.onmicrosoft.com'; Operations = 'Reset user password'; RecordType = 'AzureActiveDirectory'; Target = 'dan@contoso.test' }
    )
}
