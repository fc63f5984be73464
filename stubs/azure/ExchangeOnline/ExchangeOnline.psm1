# Stand-in for the Exchange Online remote session (a mail and sign-in service of another maker):
# imported with the credential of the remote runspace, which it accepts only for an account of
# ../tenant.psd1 with its password. Only the commands that EVRENO sends, answering from that
# tenant and filtering by the parameters given.
param([pscredential]$Credential)
. (Join-Path $PSScriptRoot '..\Tenant.ps1')
Assert-TenantAccount $Credential 'Access is denied.'

function Find-Mailbox([string]$Identity) {
    foreach ($m in $script:Tenant.Mailboxes) {
        $u = Get-TenantUser $m.User
        if (-not $Identity -or $Identity -in $u.DisplayName, $u.UserPrincipalName, $u.UserPrincipalName.Split('@')[0]) { , @($m, $u) }
    }
}

function Get-Mailbox([object]$ResultSize = 1000, [string]$Identity) {
    foreach ($found in Find-Mailbox $Identity) {
        $u = $found[1]
        [pscustomobject]@{ Identity = $u.DisplayName; DisplayName = $u.DisplayName; Alias = $u.UserPrincipalName.Split('@')[0]; PrimarySmtpAddress = $u.UserPrincipalName; UserPrincipalName = $u.UserPrincipalName }
    }
}

function Get-MailboxStatistics {
    param([Parameter(Mandatory, Position = 0, ValueFromPipelineByPropertyName)][string]$Identity)
    process {
        $found = @(Find-Mailbox $Identity)
        if (-not $found) { throw "The operation couldn't be performed because object '$Identity' couldn't be found." }
        $m = $found[0][0]
        [pscustomobject]@{ DisplayName = $found[0][1].DisplayName; LastLogonTime = Get-TenantDate $m.LastLogonDaysAgo; LastUserActionTime = Get-TenantDate $m.LastUserActionDaysAgo; ItemCount = $m.ItemCount }
    }
}

function Get-MailboxPermission([Parameter(Mandatory)][string]$Identity) {
    $found = @(Find-Mailbox $Identity)
    if (-not $found) { throw "The operation couldn't be performed because object '$Identity' couldn't be found." }
    foreach ($p in $found[0][0].Permissions) {
        [pscustomobject]@{ Identity = $found[0][1].DisplayName; User = $p.User; AccessRights = @($p.AccessRights); IsInherited = $p.IsInherited; Deny = $p.Deny }
    }
}

function Get-Group([object]$ResultSize = 1000) {
    foreach ($g in $script:Tenant.Groups) {
        $type = if ($g.GroupType -in 'Security', 'MailEnabledSecurity') { 'Universal, SecurityEnabled' } else { 'Universal' }
        [pscustomobject]@{ DisplayName = $g.DisplayName; WindowsEmailAddress = $g.EmailAddress; GroupType = $type; Description = $g.Description; ManagedBy = $g.ManagedBy; WhenCreated = Get-TenantDate $g.CreatedDaysAgo }
    }
}

function Get-UnifiedGroup([object]$ResultSize = 1000) {
    foreach ($g in $script:Tenant.Groups | Where-Object { $_.GroupType -eq 'Unified' }) {
        [pscustomobject]@{ DisplayName = $g.DisplayName; PrimarySmtpAddress = $g.EmailAddress; GroupType = 'Universal'; Description = $g.Description; ManagedBy = $g.ManagedBy; WhenCreated = Get-TenantDate $g.CreatedDaysAgo }
    }
}

function Search-UnifiedAuditLog([Parameter(Mandatory)][datetime]$StartDate, [Parameter(Mandatory)][datetime]$EndDate, [string[]]$Operations, [string[]]$UserIds, [int]$ResultSize = 100) {
    $records = foreach ($r in $script:Tenant.AuditRecords) {
        $created = Get-TenantDate $r.DaysAgo
        if ($created -lt $StartDate -or $created -gt $EndDate) { continue }
        if ($Operations -and $r.Operations -notin $Operations) { continue }
        if ($UserIds -and $r.UserIds -notin $UserIds) { continue }
        [pscustomobject]@{ CreationDate = $created; UserIds = $r.UserIds; Operations = $r.Operations; RecordType = $r.RecordType
            AuditData = (@{ CreationTime = $created.ToString('s'); Operation = $r.Operations; UserId = $r.UserIds; ObjectId = $r.Target } | ConvertTo-Json -Compress) }
    }
    $records = @($records | Sort-Object CreationDate -Descending | Select-Object -First $ResultSize)
    $i = 0
    foreach ($r in $records) { $i++; $r | Add-Member ResultIndex $i -PassThru | Add-Member ResultCount $records.Count -PassThru }
}

Export-ModuleMember -Function Get-Mailbox, Get-MailboxStatistics, Get-MailboxPermission, Get-Group, Get-UnifiedGroup, Search-UnifiedAuditLog
