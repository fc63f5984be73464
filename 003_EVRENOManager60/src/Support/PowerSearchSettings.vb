' Holds the settings of one permission search: credentials and domain controller choice, selected
' permissions and ACE types, and search targets. It also keeps the account selection and status
' filters, plus save and report metadata. Small container classes describe permissions, search
' targets and containers. EnumToString renders two enum kinds as display text and uses
' DataUtilities.ConvertToCSV for flag sets.
Imports System.Windows.Forms
Imports EVRENOManager60.Support
Imports System.Xml.Serialization
Imports EVRENO.Data
Imports System.Collections.ObjectModel
Imports System.Xml.Schema
Imports EVRENOManager60.Extensions
Imports EVRENOManager60.ResultTemplate
Imports EVRENOManager60.Data


Namespace Support
''' <summary>
''' Settings for one permission search. Two getters below do more than return a value,
''' depending on AccountSelectionType.
''' </summary>
Public Class PowerSearchSettings


    Public Property strUserName As String
    Public Property strPassWord As String
    Public Property CurrentConnectionID As String
    Public Property strDomainName As String
    Public Property strDCName As String
    Public Property DCInputOption As Short
    ''' <summary>
    ''' Collection properties start as empty instances, so callers can add to them without creating
    ''' them first.
    ''' </summary>
    Public Property SelectedPermissionsInfo As New List(Of CategorizedPermissionClass)
    Public Property SelectedAceTypeInfo As New List(Of String)
    ''' <summary>
    ''' The backing field starts as an empty SearchInfo; the setter stores whatever value is passed,
    ''' including Nothing.
    ''' </summary>
    Private _SearchInfoItems As New SearchInfo
    Public Property SearchInfoItems As SearchInfo
        Get
            Return _SearchInfoItems
        End Get
        Set(ByVal value As SearchInfo)
            _SearchInfoItems = value
        End Set
    End Property
    Public Property PermissionInfo As New Dictionary(Of String, PermissonAssemblerInfo)
    Public Property SelectedPermissionType As String
    Public Property SearchName As String = String.Empty
    Public Property SearchDescription As String = String.Empty
    Public Property IsSave As Boolean = False
    Public Property IsPreviousConnectionConnect As Boolean
    Public Property IsPreviousConnectionPresent As Boolean
    Public Property IsExactMatchForPermissions As Boolean
    ''' <summary>
    ''' Both account getters read this on every access, so its value at read time decides what they
    ''' return.
    ''' </summary>
    Public Property AccountSelectionType As Common.AccountsSelectionEnum
    Public Property IsDelegationTasksSelected As Boolean
    Public Property IsEditMode As Boolean
    Public Property IsDomainChanged As Boolean
    Public Property ShowSpecific As Boolean
    Private _AccountsInfo As New Dictionary(Of String, ContainerInfo)
    Public Property AccountsInfo As Dictionary(Of String, ContainerInfo)
        Get
            ' Reading this while the selection type is anything other than SpecificAccounts
            ' returns Nothing. The stored dictionary is kept, so switching back to SpecificAccounts
            ' returns the earlier accounts.
            If Me.AccountSelectionType <> Common.AccountsSelectionEnum.SpecificAccounts Then

                Return Nothing
            End If

            Return _AccountsInfo
        End Get
        Set(ByVal value As Dictionary(Of String, ContainerInfo))
            _AccountsInfo = value
        End Set
    End Property
    Public Property CloseReason As Integer
    Public Property PermissionAssignmentType As Short
    Public Property IncludeSID As Boolean
    Public Property ReportName As String
    Private _WizardMode As Common.WizardEditModeEnum
    ''' <summary>
    ''' Stored as the enum but exposed as a Short; CType doesn't check that the value names a
    ''' defined member, so any Short round-trips.
    ''' </summary>
    Public Property WizardMode As Short
        Get
            Return CShort(_WizardMode)
        End Get
        Set(ByVal value As Short)
            _WizardMode = CType(value, Common.WizardEditModeEnum)
        End Set
    End Property
    Public Property IncludeGroupMemberShip As Boolean
    Public Property ExcludeBuiltinSecurityPrincipals As Boolean
    Private _AccountsStatusFilters As Common.AccountsStatus
    Public Property AccountsStatusFilters As Common.AccountsStatus
        Get
            ' Unlike AccountsInfo, this getter overwrites the stored field with None, so filters
            ' set earlier are lost even if the selection type changes back afterwards.
            If Me.AccountSelectionType = Common.AccountsSelectionEnum.BuiltinSecurityPrincipals Then
                _AccountsStatusFilters = Common.AccountsStatus.None
            End If
            Return _AccountsStatusFilters
        End Get
        Set(ByVal value As Common.AccountsStatus)
            _AccountsStatusFilters = value
        End Set
    End Property
    Public Property InactiveDuration As Integer
    Public Property InactiveDenomination As Common.DurationEnum


    ''' <summary>
    ''' Returns display text for a value of the enum named by EnumTitle; an unmatched title or value
    ''' reaches the end of the function and returns Nothing.
    ''' </summary>
    Public Shared Function EnumToString(ByVal EnumTitle As String, ByVal iEnum As Integer) As String
        Select Case EnumTitle
            Case "Accounts selection type"
                Select Case iEnum
                    Case Common.AccountsSelectionEnum.AllAccounts
                        Return "All accounts"
                    Case Common.AccountsSelectionEnum.BuiltinSecurityPrincipals
                        Return "Buit-in security principals"
                    Case Common.AccountsSelectionEnum.SpecificAccounts
                        Return "Specific accounts"
                End Select
            Case "Accounts filters"
                ' Flags are tested in the fixed order Expired, Inactive, Disabled, Unknown, so
                ' Disabled combined with Expired gives "Expired,Disabled". If none of the four
                ' bits is set, the list stays empty and Nothing is returned.
                If iEnum = Common.AccountsStatus.None Then
                    Return "None"
                Else
                    Dim lstStr As New List(Of String)
                    If (iEnum And Common.AccountsStatus.Expired) = Common.AccountsStatus.Expired Then
                        lstStr.Add(Common.AccountsStatus.Expired.ToString)
                    End If
                    If (iEnum And Common.AccountsStatus.Inactive) = Common.AccountsStatus.Inactive Then
                        lstStr.Add(Common.AccountsStatus.Inactive.ToString)
                    End If
                    If (iEnum And Common.AccountsStatus.Disabled) = Common.AccountsStatus.Disabled Then
                        lstStr.Add(Common.AccountsStatus.Disabled.ToString)
                    End If
                    If (iEnum And Common.AccountsStatus.Unknown) = Common.AccountsStatus.Unknown Then
                        lstStr.Add(Common.AccountsStatus.Unknown.ToString)
                    End If
                    If lstStr.Count > 0 Then
                        Return DataUtilities.ConvertToCSV(lstStr)
                    End If
                End If
        End Select

    End Function

End Class


Public Class PermissonInfo
    Public Property Permissions As New List(Of String)
    Public Property PermissionActivity As Integer
    Public Property AppliesTo As String
    Public Property ValidAccesses As Integer
End Class
Public Class CategorizedPermissionClass
    Public PermissionType As String
    Public colPermissionDetails As New Dictionary(Of String, PermissonInfo)
End Class

Public Class SearchInfo
    Public Property SearchType As String
    ''' <summary>
    ''' Each collection starts empty, so search targets can be added right after construction.
    ''' </summary>
    Public Property ObjTOSearch As New List(Of String)
    Public Property SelectedObjInfo As New Collection(Of ContainerInfo)
    Public Property SearchScope As String
    Public Property SelectedContainerInfo As New Collection(Of ContainerInfo)
End Class

Public Class PermissonAssemblerInfo
    Public Property PermissionType As String
    Public Property Permission As String
    Public Property GUID As String
    Private _Permissionactivity As Integer
    ''' <summary>
    ''' Exposed as text but stored as an Integer. The setter runs CInt, so "12" round-trips as "12",
    ''' "2.5" becomes "2" by banker's rounding, and non-numeric text throws InvalidCastException.
    ''' </summary>
    Public Property Permissionactivity As String
        Get
            Return CStr(_Permissionactivity)
        End Get
        Set(ByVal value As String)
            _Permissionactivity = CInt(value)
        End Set
    End Property
    Public Property AppliesTo As String
    Public Property ValidAccesses As Integer
    
End Class

Public Class ContainerInfo
    Public Property DistinguishedName As String

    Public Property DomainName As String

    ''' <summary>
    ''' New containers include their sub-containers unless this is set to False.
    ''' </summary>
    Public Property IncludeSubContainers As Boolean = True

    Public Property ObjectName As String
End Class
End Namespace
