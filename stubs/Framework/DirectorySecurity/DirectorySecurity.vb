' Stand-in for the security descriptor of a directory object as System.DirectoryServices gives it
' (DirectoryEntry.ObjectSecurity, ActiveDirectorySecurity.GetAccessRules, ActiveDirectoryAccessRule),
' which Mono leaves unimplemented (NotImplementedException). The descriptor is the object's stored
' nTSecurityDescriptor, a self-relative SECURITY_DESCRIPTOR in binary, which Mono's
' RawSecurityDescriptor parses. Mono's DirectoryEntry hands binary values back as text, so the bytes
' are read through Novell.Directory.Ldap, the LDAP library under Mono's System.DirectoryServices, by the
' ADSI stand-in's AdsiSecurity.vb, which 002 compiles too.
' The enums (ActiveDirectoryRights, ActiveDirectorySecurityInheritance) stay the framework's. A type
' in a project's own source wins over the framework's, so this file is compiled into the one project
' that reads access rules (002).
Imports System.Runtime.CompilerServices
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports System.Text.RegularExpressions

Namespace Global.System.DirectoryServices

    Public Module DirectoryEntrySecurity
        ''' <summary>DirectoryEntry.ObjectSecurity: the entry's descriptor, or Nothing when it has none.</summary>
        <Extension()>
        Public Function GetObjectSecurity(ByVal entry As DirectoryEntry) As ActiveDirectorySecurity
            Dim m As Match = Regex.Match(entry.Path, "^LDAP://([^/]+)/(.+)$", RegexOptions.IgnoreCase)
            ' Password is write-only in the framework's reference; Mono's DirectoryEntry reads it back.
            Dim bytValue As Byte() = Global.AdsSecurityDescriptor.ReadBinaryValue(m.Groups(1).Value, m.Groups(2).Value, "nTSecurityDescriptor", entry.Username, CObj(entry).Password)
            If bytValue Is Nothing Then Return Nothing
            Return New ActiveDirectorySecurity(New RawSecurityDescriptor(bytValue, 0))
        End Function
    End Module

    Public Class ActiveDirectorySecurity
        Private ReadOnly m_objDescriptor As RawSecurityDescriptor

        Friend Sub New(ByVal objDescriptor As RawSecurityDescriptor)
            m_objDescriptor = objDescriptor
        End Sub

        ''' <summary>
        ''' The ACEs of the DACL in their order, explicit and/or inherited. Each account is named in
        ''' targetType where this machine can name it; the others stay SIDs, as on Windows.
        ''' </summary>
        Public Function GetAccessRules(ByVal includeExplicit As Boolean, ByVal includeInherited As Boolean, ByVal targetType As Type) As AuthorizationRuleCollection
            Dim colRules As New AuthorizationRuleCollection()
            If m_objDescriptor.DiscretionaryAcl Is Nothing Then Return colRules
            For Each objAce As GenericAce In m_objDescriptor.DiscretionaryAcl
                Dim objKnownAce As KnownAce = TryCast(objAce, KnownAce)
                If objKnownAce Is Nothing OrElse Not (If(objAce.IsInherited, includeInherited, includeExplicit)) Then Continue For
                Dim objIdentity As IdentityReference = objKnownAce.SecurityIdentifier
                Try
                    objIdentity = objIdentity.Translate(targetType)
                Catch ex As IdentityNotMappedException
                End Try
                Dim objObjectAce As ObjectAce = TryCast(objAce, ObjectAce)
                Dim blnDeny As Boolean = objAce.AceType = AceType.AccessDenied OrElse objAce.AceType = AceType.AccessDeniedObject
                colRules.AddRule(New ActiveDirectoryAccessRule(objIdentity, objKnownAce.AccessMask, objAce.IsInherited, objAce.InheritanceFlags, objAce.PropagationFlags,
                                                              If(objObjectAce Is Nothing, Guid.Empty, objObjectAce.ObjectAceType),
                                                              If(objObjectAce Is Nothing, Guid.Empty, objObjectAce.InheritedObjectAceType),
                                                              If(blnDeny, AccessControlType.Deny, AccessControlType.Allow)))
            Next
            Return colRules
        End Function
    End Class

    Public Class ActiveDirectoryAccessRule
        Inherits ObjectAccessRule

        Friend Sub New(ByVal identity As IdentityReference, ByVal accessMask As Integer, ByVal isInherited As Boolean, ByVal inheritanceFlags As InheritanceFlags,
                       ByVal propagationFlags As PropagationFlags, ByVal objectType As Guid, ByVal inheritedObjectType As Guid, ByVal type As AccessControlType)
            MyBase.New(identity, accessMask, isInherited, inheritanceFlags, propagationFlags, objectType, inheritedObjectType, type)
        End Sub

        Public ReadOnly Property ActiveDirectoryRights As ActiveDirectoryRights
            Get
                Return CType(AccessMask, ActiveDirectoryRights)
            End Get
        End Property

        ''' <summary>The ACE's inheritance flags as the framework names them.</summary>
        Public ReadOnly Property InheritanceType As ActiveDirectorySecurityInheritance
            Get
                If (InheritanceFlags And InheritanceFlags.ContainerInherit) = 0 Then Return ActiveDirectorySecurityInheritance.None
                Select Case PropagationFlags And (PropagationFlags.InheritOnly Or PropagationFlags.NoPropagateInherit)
                    Case PropagationFlags.InheritOnly
                        Return ActiveDirectorySecurityInheritance.Descendents
                    Case PropagationFlags.NoPropagateInherit
                        Return ActiveDirectorySecurityInheritance.SelfAndChildren
                    Case PropagationFlags.InheritOnly Or PropagationFlags.NoPropagateInherit
                        Return ActiveDirectorySecurityInheritance.Children
                End Select
                Return ActiveDirectorySecurityInheritance.All
            End Get
        End Property
    End Class

End Namespace
