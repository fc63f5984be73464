' Holds the options for a permission search as plain mutable objects, with PowerSearchSettings at
' the root. PowerSearchSettings owns one SearchInfo, a list of CategorizedPermissionClass groups
' (each mapping keys to PermissonInfo), a dictionary of PermissonAssemblerInfo, and a dictionary
' of ContainerInfo for accounts. Two getters derive their result from AccountSelectionType:
' AccountsInfo hides the accounts unless the type is Specific, and AccountsStatusFilters resets to
' None for built-in security principals, so the selection type should be set before either is
' read. Collections start empty, but every setter accepts a replacement, including Nothing. The
' shared EnumToString turns the selection type and status flags into display text.
Imports System
Imports System.Collections.Generic
Imports EVRENOManager60.Support.Common
Namespace EVRENO
''' <summary>
''' One selected directory entry, identified by distinguished name, domain and object name, plus
''' whether its sub-containers are included; SearchInfo and PowerSearchSettings.AccountsInfo both
''' hold these.
''' </summary>
Public Class ContainerInfo
    Private strDistinguishedName As String
    Public Property DistinguishedName() As String
        Get
            Return strDistinguishedName
        End Get
        Set(ByVal value As String)
            strDistinguishedName = value
        End Set
    End Property

    ''' <summary>
    ''' Starts True, so a new ContainerInfo includes sub-containers unless a caller clears it.
    ''' </summary>
    Private blnIncludeSubContainer As Boolean = True
    Private strDomain As String
    Public Property DomainName() As String
        Get
            Return strDomain
        End Get
        Set(ByVal value As String)
            strDomain = value
        End Set
    End Property

    Public Property IncludeSubContainers() As Boolean
        Get
            Return blnIncludeSubContainer
        End Get
        Set(ByVal value As Boolean)
            blnIncludeSubContainer = value
        End Set
    End Property

    Private strObjectName As String
    Public Property ObjectName() As String
        Get
            Return strObjectName
        End Get
        Set(ByVal value As String)
            strObjectName = value
        End Set
    End Property

End Class

''' <summary>
''' Groups permission details under one PermissionType string; both members are public fields, so
''' callers can reassign them directly.
''' </summary>
Public Class CategorizedPermissionClass
    Public PermissionType As String
    ''' <summary>
    ''' Each instance gets its own empty dictionary; adding a key that already exists with
    ''' Dictionary.Add throws ArgumentException, while the indexer overwrites the entry.
    ''' </summary>
    Public colPermissionDetails As Dictionary(Of String, PermissonInfo) = New Dictionary(Of String, PermissonInfo)
    Sub New()
    End Sub
End Class

''' <summary>
''' Holds one permission entry as PowerSearchSettings.PermissionInfo stores it, with the activity
''' value kept numerically but exposed as text.
''' </summary>
Public Class PermissonAssemblerInfo
     Public Property PermissionType() As String

    Public Property Permission() As String

    Public Property GUID() As String

    ''' <summary>
    ''' Stored as Integer although the property is a String, so every write is parsed and every read
    ''' is formatted.
    ''' </summary>
    Private _Permissionactivity As Integer
    Public Property Permissionactivity() As String
        Get
            Return CStr(_Permissionactivity)
        End Get
        Set(ByVal value As String)
            ' CInt parses the text and rounds fractions: "7" stores 7 and reads back as "7", "3.6"
            ' stores 4, and non-numeric text such as "abc" throws InvalidCastException, leaving
            ' the old value.
            _Permissionactivity = CInt(value)
        End Set
    End Property

    Public Property AppliesTo() As String

    Public Property ValidAccesses() As Integer
End Class

''' <summary>
''' Permission details held in CategorizedPermissionClass.colPermissionDetails; unlike
''' PermissonAssemblerInfo, the activity is a plain Integer here.
''' </summary>
Public Class PermissonInfo
    ''' <summary>
    ''' Created empty so callers can add to Permissions without a null check, unless a setter has
    ''' replaced the list with Nothing.
    ''' </summary>
    Private _Permissions As List(Of String) = New List(Of String)
    Public Property Permissions() As List(Of String)
        Get
            Return _Permissions
        End Get
        Set(ByVal value As List(Of String))
            _Permissions = value
        End Set
    End Property

    Private _Permissionactivity As Integer
    Public Property PermissionActivity() As Integer
        Get
            Return _Permissionactivity
        End Get
        Set(ByVal value As Integer)
            _Permissionactivity = value
        End Set
    End Property

    Private _AppliesTo As String
    Public Property AppliesTo() As String
        Get
            Return _AppliesTo
        End Get
        Set(ByVal value As String)
            _AppliesTo = value
        End Set
    End Property

    Private _ValidAccesses As Integer
    Public Property ValidAccesses() As Integer
        Get
            Return _ValidAccesses
        End Get
        Set(ByVal value As Integer)
            _ValidAccesses = value
        End Set
    End Property

End Class

''' <summary>
''' Root object for one search: connection details, the permission, account and container
''' selections, and the flags a caller sets while building the search.
''' </summary>
Public Class PowerSearchSettings
    Private _UserName As String
    Public Property strUserName() As String
        Get
            Return _UserName
        End Get
        Set(ByVal value As String)
            _UserName = value
        End Set
    End Property

    Private _Password As String
    Public Property strPassWord() As String
        Get
            Return _Password
        End Get
        Set(ByVal value As String)
            _Password = value
        End Set
    End Property

    Private _CurrentConnectionID As String
    Public Property CurrentConnectionID() As String
        Get
            Return _CurrentConnectionID
        End Get
        Set(ByVal value As String)
            _CurrentConnectionID = value
        End Set
    End Property

    Private _DomainName As String
    Public Property strDomainName() As String
        Get
            Return _DomainName
        End Get
        Set(ByVal value As String)
            _DomainName = value
        End Set
    End Property


    Private _DCName As String
    Public Property strDCName() As String
        Get
            Return _DCName
        End Get
        Set(ByVal value As String)
            _DCName = value
        End Set
    End Property

    Private _DCInputOption As Int16
    Public Property DCInputOption() As Int16
        Get
            Return _DCInputOption
        End Get
        Set(ByVal value As Int16)
            _DCInputOption = value
        End Set
    End Property

    ''' <summary>
    ''' Created empty per instance; the getter returns the live list, so changes made through it are
    ''' stored directly.
    ''' </summary>
    Private _SelectPermissionInfo As List(Of CategorizedPermissionClass) = New List(Of CategorizedPermissionClass)
    Public Property SelectedPermissionsInfo() As List(Of CategorizedPermissionClass)
        Get
            Return _SelectPermissionInfo
        End Get
        Set(ByVal value As List(Of CategorizedPermissionClass))
            _SelectPermissionInfo = value
        End Set
    End Property

    Private _SelectAceType As List(Of String) = New List(Of String)
    Public Property SelectedAceTypeInfo() As List(Of String)
        Get
            Return _SelectAceType
        End Get
        Set(ByVal value As List(Of String))
            _SelectAceType = value
        End Set
    End Property

    ''' <summary>
    ''' Created eagerly, so SearchInfoItems is never Nothing unless a caller assigns Nothing.
    ''' </summary>
    Private _SearchInfoItems As New SearchInfo
    Public Property SearchInfoItems() As SearchInfo
        Get
            Return _SearchInfoItems
        End Get
        Set(ByVal value As SearchInfo)
            _SearchInfoItems = value
        End Set
    End Property

    ''' <summary>
    ''' Live dictionary returned by reference, so the same key rules as Dictionary apply to entries
    ''' added through the getter.
    ''' </summary>
    Private _SearchPermissionInfo As Dictionary(Of String, PermissonAssemblerInfo) = New Dictionary(Of String, PermissonAssemblerInfo)
    Public Property PermissionInfo() As Dictionary(Of String, PermissonAssemblerInfo)
        Get
            Return _SearchPermissionInfo
        End Get
        Set(ByVal value As Dictionary(Of String, PermissonAssemblerInfo))
            _SearchPermissionInfo = value
        End Set
    End Property

    Private _SelectPemType As String
    Public Property SelectedPermissionType() As String
        Get
            Return _SelectPemType
        End Get
        Set(ByVal value As String)
            _SelectPemType = value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to an empty string rather than Nothing, so an unnamed search can be read and
    ''' compared without a null check.
    ''' </summary>
    Private _SearchName As String = String.Empty
    Public Property SearchName() As String
        Get
            Return _SearchName
        End Get
        Set(ByVal value As String)
            _SearchName = value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to an empty string for the same reason as SearchName.
    ''' </summary>
    Private _SearchDescription As String = String.Empty
    Public Property SearchDescription() As String
        Get
            Return _SearchDescription
        End Get
        Set(ByVal value As String)
            _SearchDescription = value
        End Set
    End Property

    Private _IsSave As Boolean = False
    Public Property IsSave() As Boolean
        Get
            Return _IsSave
        End Get
        Set(ByVal value As Boolean)
            _IsSave = value
        End Set
    End Property

    Private _PrevConnexist As Boolean
    Public Property IsPreviousConnectionConnect() As Boolean
        Get
            Return _PrevConnexist
        End Get
        Set(ByVal value As Boolean)
            _PrevConnexist = value
        End Set
    End Property

    ''' <summary>
    ''' Separate field from _PrevConnexist; the two properties are set independently, and nothing
    ''' here keeps them in step.
    ''' </summary>
    Private _IsPrevConnexist As Boolean
    Public Property IsPreviousConnectionPresent() As Boolean
        Get
            Return _IsPrevConnexist
        End Get
        Set(ByVal value As Boolean)
            _IsPrevConnexist = value
        End Set
    End Property

    Private _isExactMatchForPermissions As Boolean
    Public Property IsExactMatchForPermissions() As Boolean
        Get
            Return _isExactMatchForPermissions
        End Get
        Set(ByVal value As Boolean)
            _isExactMatchForPermissions = value
        End Set
    End Property

    Private _AccountSelectionType As EVRENOManager60.Support.Common.AccountsSelectionEnum
    Public Property AccountSelectionType() As EVRENOManager60.Support.Common.AccountsSelectionEnum
        Get
            Return _AccountSelectionType
        End Get
        Set(ByVal value As EVRENOManager60.Support.Common.AccountsSelectionEnum)
            _AccountSelectionType = value
        End Set
    End Property

    Private _IncludeDelegationTasks As Boolean
    Public Property IsDelegationTasksSelected() As Boolean
        Get
            Return _IncludeDelegationTasks
        End Get
        Set(ByVal value As Boolean)
            _IncludeDelegationTasks = value
        End Set
    End Property

    Private _IsEditMode As Boolean
    Public Property IsEditMode() As Boolean
        Get
            Return _IsEditMode
        End Get
        Set(ByVal value As Boolean)
            _IsEditMode = value
        End Set
    End Property

    Private _IsDomainChanged As Boolean
    Public Property IsDomainChanged() As Boolean
        Get
            Return _IsDomainChanged
        End Get
        Set(ByVal value As Boolean)
            _IsDomainChanged = value
        End Set
    End Property

    Private _ShowSpecific As Boolean
    Public Property ShowSpecific() As Boolean
        Get
            Return _ShowSpecific
        End Get
        Set(ByVal value As Boolean)
            _ShowSpecific = value
        End Set
    End Property

    Private _AccountsInfo As Dictionary(Of String, ContainerInfo) = New Dictionary(Of String, ContainerInfo)
    Public Property AccountsInfo() As Dictionary(Of String, ContainerInfo)
        Get
            ' Reading this property while the selection type is anything other than Specific
            ' returns Nothing. The stored dictionary is kept, so if the type later changes back to
            ' Specific, the getter returns the earlier accounts. Callers must handle Nothing
            ' here, and must set AccountSelectionType before reading.
            If (Me._AccountSelectionType <> AccountsSelectionEnum.Specific) Then
                Return Nothing
            End If
            Return _AccountsInfo
        End Get
        Set(ByVal value As Dictionary(Of String, ContainerInfo))
            ' Stores the value whatever the current selection type, so a dictionary assigned while
            ' the type is AllAccounts becomes visible once the type is set to Specific.
            _AccountsInfo = value
        End Set
    End Property

    Private _CloseReason As Integer
    Public Property CloseReason() As Integer
        Get
            Return _CloseReason
        End Get
        Set(ByVal value As Integer)
            _CloseReason = value
        End Set
    End Property

    Private _PermissionAssignmentType As Int16
    Public Property PermissionAssignmentType() As Int16
        Get
            Return _PermissionAssignmentType
        End Get
        Set(ByVal value As Int16)
            _PermissionAssignmentType = value
        End Set
    End Property

    Private _IncludeSID As Boolean
    Public Property IncludeSID() As Boolean
        Get
            Return _IncludeSID
        End Get
        Set(ByVal value As Boolean)
            _IncludeSID = value
        End Set
    End Property

    Private _ReportName As String
    Public Property ReportName() As String
        Get
            Return _ReportName
        End Get
        Set(ByVal value As String)
            _ReportName = value
        End Set
    End Property

    ''' <summary>
    ''' Backed by the enum-typed _Wizardmode declared just above EnumToString, so the Int16 passes
    ''' through a WizardModeEnums field both ways.
    ''' </summary>
    Public Property WizardMode() As Int16
        Get
            Return _Wizardmode
        End Get
        Set(ByVal value As Int16)
            _Wizardmode = value
        End Set
    End Property

    Private _IncludeGroupMemberShip As Boolean
    Public Property IncludeGroupMemberShip() As Boolean
        Get
            Return _IncludeGroupMemberShip
        End Get
        Set(ByVal value As Boolean)
            _IncludeGroupMemberShip = value
        End Set
    End Property

    Private _ExcludeBuiltinSecurityPrincipals As Boolean
    Public Property ExcludeBuiltinSecurityPrincipals() As Boolean
        Get
            Return _ExcludeBuiltinSecurityPrincipals
        End Get

        Set(ByVal value As Boolean)
            _ExcludeBuiltinSecurityPrincipals = value
        End Set
    End Property


    Private _AccountsStatusFilters As EVRENOManager60.Support.Common.AccountsStatus
    Public Property AccountsStatusFilters() As EVRENOManager60.Support.Common.AccountsStatus
        Get
            ' Unlike AccountsInfo, this overwrites the stored field, so the reset lasts: after
            ' setting Inactive, switching to BuiltInSecurityPrincipals and reading gives None, and
            ' switching back to AllAccounts still gives None. If the property is never read while
            ' the type is built-in, the earlier filters survive.
            If (Me._AccountSelectionType = AccountsSelectionEnum.BuiltInSecurityPrincipals) Then
                _AccountsStatusFilters = AccountsStatus.None
            End If
            Return _AccountsStatusFilters
        End Get
        Set(ByVal value As AccountsStatus)
            _AccountsStatusFilters = value
        End Set
    End Property

    Private _InactiveDuration As Integer
    Public Property InactiveDuration() As Integer
        Get
            Return _InactiveDuration
        End Get
        Set(ByVal value As Integer)
            _InactiveDuration = value
        End Set
    End Property

    Private _InactiveDenomination As DurationEnum
    Public Property InactiveDenomination() As EVRENOManager60.Support.Common.DurationEnum
        Get
            Return _InactiveDenomination
        End Get
        Set(ByVal value As EVRENOManager60.Support.Common.DurationEnum)
            _InactiveDenomination = value
        End Set
    End Property

    Private _Wizardmode As WizardModeEnums
    ''' <summary>
    ''' Maps an integer to display text for one of two fixed titles, matched exactly by Select Case;
    ''' any other title, and any value with no matching case, falls through to Nothing.
    ''' </summary>
    Public Shared Function EnumToString(ByVal EnumTitle As String, ByVal iEnum As Integer) As String
        Select Case EnumTitle

            Case "Accounts selection type"
                ' iEnum is an Integer compared against AccountsSelectionEnum members; a value
                ' matching none of the three cases leaves this block and returns Nothing.
                Select Case iEnum
                    Case AccountsSelectionEnum.AllAccounts
                        Return "All accounts"
                    Case AccountsSelectionEnum.BuiltInSecurityPrincipals
                        Return "Buit-in security principals"
                    Case AccountsSelectionEnum.Specific
                        Return "Specific accounts"
                End Select

            Case "Accounts filters"
                ' Zero means no status flag is set and is reported as "None" before any bit is
                ' tested.
                If (iEnum = 0) Then
                    Return "None"
                Else
                    ' Collects the names of the set flags in a fixed order (Inactive, Active,
                    ' Disabled, Locked), whatever their numeric order, so a value with Inactive
                    ' and Locked set yields those two names in that order.
                    Dim lstAccFilters As New List(Of String)()
                    ' The And mask keeps only this member's bits, so the test passes only when all
                    ' of them are set in iEnum.
                    If (iEnum And AccountsStatus.Inactive) = AccountsStatus.Inactive Then
                        ' Uses the enum member's ToString, so the displayed text follows the
                        ' member names rather than fixed strings.
                        lstAccFilters.Add(EVRENOManager60.Support.Common.AccountsStatus.Inactive.ToString())
                    End If
                    If (iEnum And AccountsStatus.Active) = AccountsStatus.Active Then
                        lstAccFilters.Add(EVRENOManager60.Support.Common.AccountsStatus.Active.ToString())
                    End If
                    If (iEnum And AccountsStatus.Disabled) = AccountsStatus.Disabled Then
                        lstAccFilters.Add(EVRENOManager60.Support.Common.AccountsStatus.Disabled.ToString())
                    End If
                    If (iEnum And AccountsStatus.Locked) = AccountsStatus.Locked Then
                        lstAccFilters.Add(EVRENOManager60.Support.Common.AccountsStatus.Locked.ToString())
                    End If
                    ' A nonzero value with none of the four flags set leaves the list empty and
                    ' falls through to return Nothing, not an empty string.
                    If (lstAccFilters.Count > 0) Then
                        Return EVRENOManager60.Support.DataUtilities.ConvertToCSV(lstAccFilters, False)
                    End If
                End If

        End Select
        Return Nothing
    End Function
End Class
End Namespace
