Imports System.Runtime.InteropServices
Imports System.DirectoryServices.AccountManagement
Imports System.Security.Principal
Imports System
Imports System.Collections.Generic
Imports System.DirectoryServices
Imports System.Windows.Forms

Namespace MelteRio
''' <summary>
''' ProgId fixes the name COM clients use to create this class, so renaming it breaks existing
''' late-bound callers.
''' </summary>
<ProgId("Server_NET.Server")> Public Class Server

End Class

''' <summary>
''' Inherits AccountsDetails so each report row carries the account identity, SID, memberships and
''' status alongside the access rule fields.
''' </summary>
Public Class SingleObjectReport
    Inherits MelteRio.AccountsDetails

#Region "SingleObjectReport Properties"

    Private m_AvailablePermission As String
    Public Property AvailablePermission() As String
        Get
            Return m_AvailablePermission
        End Get
        Set(ByVal value As String)
            m_AvailablePermission = value
        End Set
    End Property
    'Value to determine the permission granted to the current parent-child object.
    Private m_OtherPermissions As List(Of String) = New List(Of String)
    Public Property OtherPermissions() As List(Of String)
        Get
            Return m_OtherPermissions
        End Get
        Set(ByVal value As List(Of String))
            m_OtherPermissions = value
        End Set
    End Property
    'Retrieve the parent-child object ACL type (allow/deny)
    Private m_AccessControlType As String
    Public Property AccessControlType() As String
        Get
            Return m_AccessControlType
        End Get
        Set(ByVal value As String)
            m_AccessControlType = value
        End Set
    End Property
    'Retrieve if the current parent-child object ACE Inherted is ( Y/N )
    Private m_IsInherited As String
    Public Property IsInherited() As String
        Get
            Return m_IsInherited
        End Get
        Set(ByVal value As String)
            m_IsInherited = value
        End Set
    End Property
    'Retrieve if the current child object ACE apply to (object & child or child).
    Private m_ApplyTO As String
    Public Property ApplyTO() As String
        Get
            Return m_ApplyTO
        End Get
        Set(ByVal value As String)
            m_ApplyTO = value
        End Set
    End Property
    'Retrieve the parent name object.
    Private m_ObtainedFrom As String
    Public Property ObtainedFrom() As String
        Get
            Return m_ObtainedFrom
        End Get
        Set(ByVal value As String)
            m_ObtainedFrom = value
        End Set
    End Property

    ''' <summary>
    ''' MemberwiseClone is shallow, so the copy shares the OtherPermissions and AccountMemberOf
    ''' lists with the original. Adding to either list changes every copy. Build new lists first if
    ''' rows need independent permissions or memberships.
    ''' </summary>
    Public Function Copy() As SingleObjectReport

        Dim objSingleObjectReport As SingleObjectReport = CType(Me.MemberwiseClone(), SingleObjectReport)
        Return objSingleObjectReport
    End Function

#End Region

End Class

Public Class AccountsDetails
    'Value contains the object name/identity reference (SAM/UPN)
    Private m_identityreference As String
    Public Property IdentityReference() As String
        Get
            Return m_identityreference
        End Get
        Set(ByVal value As String)
            m_identityreference = value
        End Set
    End Property
    'Value contains the object SID
    Private m_objectsid As String
    Public Property ObjectSID() As String
        Get
            Return m_objectsid
        End Get
        Set(ByVal value As String)
            m_objectsid = value
        End Set
    End Property
    'Value contains the TokenGroup/MemberOf in case object is group.
    Private m_AccountMemberOf As List(Of String)
    Public Property AccountMemberOf() As List(Of String)
        Get
            Return m_AccountMemberOf
        End Get
        Set(ByVal value As List(Of String))
            m_AccountMemberOf = value
        End Set
    End Property
    'Value contains the status of the account ( Enabled/Disabled)
    Private m_AccountsStatus As String
    Public Property AccountsStatus() As String
        Get
            Return m_AccountsStatus
        End Get
        Set(ByVal value As String)
            m_AccountsStatus = value
        End Set
    End Property

End Class

Public Class SingleObjectWholeReports

    'Dictionary List containing the whole objects report
    Private m_objectwholereport As Dictionary(Of String, List(Of SingleObjectReport)) = New Dictionary(Of String, List(Of SingleObjectReport))
    Public Property ObjectWholeReport() As Dictionary(Of String, List(Of SingleObjectReport))
        Get
            Return m_objectwholereport
        End Get
        Set(ByVal value As Dictionary(Of String, List(Of SingleObjectReport)))
            m_objectwholereport = value
        End Set
    End Property


End Class

End Namespace
