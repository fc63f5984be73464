# Part of the stand-ins for Azure AD (MSOnline) and Exchange Online: loads the tenant of
# tenant.psd1 and checks a sign-in against its accounts. Dot-sourced by both modules.
$script:Tenant = Import-PowerShellDataFile (Join-Path $PSScriptRoot 'tenant.psd1')

function Assert-TenantAccount([pscredential]$Credential, [string]$Refusal) {
    $match = $script:Tenant.Accounts | Where-Object { $Credential -and $_.UserName -eq $Credential.UserName -and $_.Password -ceq $Credential.GetNetworkCredential().Password }
    if (-not $match) { throw $Refusal }
}

function Get-TenantDate($DaysAgo) { (Get-Date).AddDays(-$DaysAgo) }

function Get-TenantUser([string]$Id) { $script:Tenant.Users | Where-Object { $_.Id -eq $Id } }
