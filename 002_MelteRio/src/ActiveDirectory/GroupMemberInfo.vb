' Holds one group-membership record as plain strings. It carries the group's name, GUID, SID and
' FQDN next to one member account's names, SID, GUID, FQDN, type, DN, logon names and initials. It
' also holds a list of sub-group member strings and an enumeration state. Every property reads or
' writes its backing field directly, with no checking or conversion, so a value comes back exactly
' as it was set. Group.SaveGroupMembers reads these properties from each item it enumerates and
' copies them into the columns of one database row.
Option Explicit On
Option Strict On

Namespace ActiveDirectory
Friend Class GroupMemberInfo
    Private aGrpNm as String
    Private aGrpGUID as String
    Private aGrpSID As String
    Private aGrpFQDN as String
    ''' <summary>
    ''' Exposed through AccountName. SaveGroupMembers fills the Members column from
    ''' AccountDisplayName instead, so this value is not written there.
    ''' </summary>
    Private AccountNames as String '(Domain\User)

    Private AccountDisplayNames As String
    Private AccountSIDs As String
    Private AccountGUIDs As String
    Private AccountFQDNs As String
    ''' <summary>
    ''' Held as free text. Nothing here converts it to or from AccountKind, so any string is
    ''' accepted.
    ''' </summary>
    Private AccountTypes As String '(User or group)
    Private AccountDNs As String
    Private AccountLogonNames As String '(formerly sAMAccountName)
    Private AccountPre2000LogonNames As String '(Domain\User)
    Private strAccountInitials As String
    ''' <summary>
    ''' A single string, separate from colSubGroupMembers. SaveGroupMembers writes this one to the
    ''' "Sub-group members" column.
    ''' </summary>
    Private strSubGroupMember As String

    ''' <summary>
    ''' Starts as an empty list, so SubGroupMembers returns a usable list unless a caller assigns
    ''' Nothing to it.
    ''' </summary>
    Private colSubGroupMembers As List(Of String) = New List(Of String)

    '========================================================================
    'Account Type constants
    '========================================================================

    Public Enum AccountKind
        acctTypeUser = 0
        acctTypeGroup = 1
    End Enum


    ''' <summary>
    ''' Only the AccountState property uses this type. acctStateInvalid is -1, so the values are not
    ''' all non-negative.
    ''' </summary>
    Public Enum AccountState2
        acctStateInvalid = -1    'invalid
        acctStateUnknown = 0     'unknown
        acctStateClosed = 1      'closed OK
        acctstateEnumerating = 2 'enumeration in progress
    End Enum

    '========================================================================
    'Account Name Property
    '========================================================================

    Public Property AccountName() As String
        Get
            ' Assigning to the property name sets the Get's return value. Every getter in this
            ' class uses this form.
            AccountName = AccountNames
        End Get
        Set(acctName As String)
            AccountNames = acctName
        End Set
    End Property

    Public Property AccountDisplayName() As String
        Get
            AccountDisplayName = AccountDisplayNames
        End Get
        Set(acctName As String)
            AccountDisplayNames = acctName
        End Set

    End Property
    Public Property SubGroupMember() As String
        Get
            SubGroupMember = strSubGroupMember
        End Get
        Set(ByVal subGrpMember As String)
            strSubGroupMember = subGrpMember
        End Set

    End Property

    '========================================================================
    'Group Name Property
    '========================================================================
    Public Property GroupName() As String
        Get
            GroupName = aGrpNm
        End Get
        Set(ByVal grpName As String)
            aGrpNm = grpName
        End Set
    End Property

    Public Property AccountSid() As String
        Get
            AccountSid = AccountSIDs
        End Get
        Set(ByVal acctSid As String)
            AccountSIDs = acctSid
        End Set
    End Property

    '========================================================================
    'Account GUID Property
    '========================================================================
    Public Property AccountGuid() As String
        Get
            AccountGuid = AccountGUIDs
        End Get
        Set(ByVal acctGuid As String)
            AccountGUIDs = acctGuid
        End Set
    End Property

    '========================================================================
    'Account FQDN Property
    '========================================================================
    Public Property AccountFqdn() As String
        Get
            AccountFqdn = AccountFQDNs
        End Get
        Set(ByVal acctFQDN As String)
            AccountFQDNs = acctFQDN
        End Set
    End Property

    '========================================================================
    'AccountType Property
    '========================================================================
    Public Property AccountType() As String
        Get
            AccountType = AccountTypes
        End Get
        Set(ByVal acctType As String)
            AccountTypes = acctType
        End Set
    End Property

    '========================================================================
    'Group SID Property
    '========================================================================
    Public Property GroupSid() As String
        Get
            GroupSid = aGrpSID
        End Get
        Set(ByVal grpSid As String)
            aGrpSID = grpSid
        End Set
    End Property

    '========================================================================
    'Group GUID Property
    '========================================================================

    Public Property GroupGuid() As String
        Get
            GroupGuid = aGrpGUID
        End Get
        Set(ByVal grpGuid As String)
            aGrpGUID = grpGuid
        End Set
    End Property

    '========================================================================
    'Group FQDN Property
    '========================================================================

    Public Property GroupFqdn() As String
        Get
            GroupFqdn = aGrpFQDN
        End Get
        Set(ByVal grpFQDN As String)
            aGrpFQDN = grpFQDN
        End Set
    End Property

    Public Property AccountLogonName() As String
        Get
            AccountLogonName = AccountLogonNames
        End Get
        Set(ByVal acctName As String)
            AccountLogonNames = acctName
        End Set
    End Property

    Public Property AccountPre2000LogonName() As String
        Get
            AccountPre2000LogonName = AccountPre2000LogonNames
        End Get
        Set(ByVal acctName As String)
            AccountPre2000LogonNames = acctName
        End Set
    End Property

    '========================================================================
    'Account Initials Property
    '========================================================================
    Public Property AccountInitials() As String
        Get
            AccountInitials = strAccountInitials
        End Get
        Set(ByVal acctInitials As String)
            strAccountInitials = acctInitials
        End Set
    End Property

    Public Property AccountDistinguishedName() As String
        Get
            AccountDistinguishedName = AccountDNs
        End Get
        Set(ByVal acctName As String)
            AccountDNs = acctName
        End Set
    End Property

    '========================================================================
    'SubGroupMembers Collection Property
    '========================================================================

    Public Property SubGroupMembers As List(Of String)
        Get
            ' Returns the stored list itself, not a copy. Items a caller adds or removes change
            ' this object's state.
            SubGroupMembers = colSubGroupMembers
        End Get
        Set
            ' Stores the caller's reference, so later changes to that list show through this
            ' property. Nothing also replaces the initial empty list.
            colSubGroupMembers = Value
        End Set
    End Property

    '========================================================================
    'AcountState Property
    '========================================================================
    Private state As AccountState2

    ''' <summary>
    ''' With no assignment the backing field holds 0, which is acctStateUnknown.
    ''' </summary>
    Public Property AccountState As AccountState2
        Get
            AccountState = state
        End Get
        Set(value As AccountState2)
            state = value
        End Set
    End Property

End Class

End Namespace
