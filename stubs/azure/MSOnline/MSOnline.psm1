# Stand-in for the MSOnline module (Azure AD, a directory and sign-in service of another maker):
# only the commands that EVRENO sends, answering from the tenant of ../tenant.psd1 and
# filtering by the parameters given. Connect-MsolService accepts only an account of that file
# with its password; the other commands need it first, as the service does.
. (Join-Path $PSScriptRoot '..\Tenant.ps1')
$script:Connected = $false

function Connect-MsolService([pscredential]$Credential) {
    Assert-TenantAccount $Credential 'Authentication Error: Bad username or password.'
    $script:Connected = $true
}

function Assert-Connected {
    if (-not $script:Connected) { throw 'You must call the Connect-MsolService cmdlet before calling any other cmdlets.' }
}

function Get-MsolUser([switch]$All, [string]$EnabledFilter = 'All', [switch]$ReturnDeletedUsers) {
    Assert-Connected
    foreach ($u in $script:Tenant.Users) {
        if ($u.ContainsKey('DeletedDaysAgo') -ne $ReturnDeletedUsers.IsPresent) { continue }
        if ($EnabledFilter -eq 'EnabledOnly' -and $u.BlockCredential) { continue }
        if ($EnabledFilter -eq 'DisabledOnly' -and -not $u.BlockCredential) { continue }
        [pscustomobject]@{
            ObjectId = $u.Id; DisplayName = $u.DisplayName; UserPrincipalName = $u.UserPrincipalName
            FirstName = $u.FirstName; LastName = $u.LastName; Department = $u.Department; Title = $u.Title
            IsLicensed = $u.IsLicensed; BlockCredential = $u.BlockCredential; UserType = $u.UserType
            PasswordNeverExpires = $u.PasswordNeverExpires; WhenCreated = Get-TenantDate $u.CreatedDaysAgo
            LastPasswordChangeTimestamp = Get-TenantDate $u.PasswordChangedDaysAgo
            SoftDeletionTimestamp = if ($u.ContainsKey('DeletedDaysAgo')) { Get-TenantDate $u.DeletedDaysAgo } else { $null }
        }
    }
}

function Get-MsolRole {
    Assert-Connected
    foreach ($r in $script:Tenant.Roles) {
        [pscustomobject]@{ ObjectId = $r.Id; Name = $r.Name; Description = $r.Description; IsEnabled = $r.IsEnabled; IsSystem = $r.IsSystem }
    }
}

function Get-MsolRoleMember([string]$RoleObjectId, [switch]$All) {
    Assert-Connected
    foreach ($id in ($script:Tenant.Roles | Where-Object { $_.Id -eq $RoleObjectId }).Members) {
        $u = Get-TenantUser $id
        [pscustomobject]@{ ObjectId = $u.Id; DisplayName = $u.DisplayName; EmailAddress = $u.UserPrincipalName; RoleMemberType = 'User' }
    }
}

function Get-MsolGroup([switch]$All, [string]$GroupType) {
    Assert-Connected
    foreach ($g in $script:Tenant.Groups) {
        # An Office 365 group is a distribution list to Azure AD.
        $type = if ($g.GroupType -eq 'Unified') { 'DistributionList' } else { $g.GroupType }
        if ($GroupType -and $type -ne $GroupType) { continue }
        [pscustomobject]@{ ObjectId = $g.Id; DisplayName = $g.DisplayName; EmailAddress = $g.EmailAddress; GroupType = $type; Description = $g.Description; ManagedBy = $g.ManagedBy }
    }
}

function Get-MsolGroupMember([string]$GroupObjectId, [switch]$All) {
    Assert-Connected
    foreach ($id in ($script:Tenant.Groups | Where-Object { $_.Id -eq $GroupObjectId }).Members) {
        $u = Get-TenantUser $id
        $g = $script:Tenant.Groups | Where-Object { $_.Id -eq $id }
        $c = $script:Tenant.Contacts | Where-Object { $_.EmailAddress -eq $id }
        if ($u) { [pscustomobject]@{ ObjectId = $u.Id; DisplayName = $u.DisplayName; EmailAddress = $u.UserPrincipalName; GroupMemberType = 'User' } }
        elseif ($g) { [pscustomobject]@{ ObjectId = $g.Id; DisplayName = $g.DisplayName; EmailAddress = $g.EmailAddress; GroupMemberType = 'Group' } }
        elseif ($c) { [pscustomobject]@{ ObjectId = $c.EmailAddress; DisplayName = $c.DisplayName; EmailAddress = $c.EmailAddress; GroupMemberType = 'Contact' } }
    }
}

function Get-MsolContact([switch]$All) {
    Assert-Connected
    foreach ($c in $script:Tenant.Contacts) { [pscustomobject]$c }
}

function Get-MsolDomain {
    Assert-Connected
    foreach ($d in $script:Tenant.Domains) { [pscustomobject]$d }
}

function Get-MsolCompanyInformation {
    Assert-Connected
    [pscustomobject]$script:Tenant.Company
}

function Get-MsolPartnerInformation {
    Assert-Connected
    [pscustomobject]$script:Tenant.Partner
}

Export-ModuleMember -Function Connect-MsolService, Get-MsolUser, Get-MsolRole, Get-MsolRoleMember, Get-MsolGroup, Get-MsolGroupMember, Get-MsolContact, Get-MsolDomain, Get-MsolCompanyInformation, Get-MsolPartnerInformation
