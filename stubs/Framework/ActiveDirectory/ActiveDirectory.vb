' Stand-in for the System.DirectoryServices.ActiveDirectory classes that 002 calls, which Mono leaves
' unimplemented (NotImplementedException): DirectoryContext, DomainController.FindAll, and the schema
' classes that list a class's attributes. They work over LDAP through System.DirectoryServices: the
' domain controllers are the domain's computer accounts of type server trust, and the schema is read
' from the server's subschema entry, a class's possible superiors from its classSchema entry. The enums
' (DirectoryContextType, ActiveDirectorySyntax) stay the framework's. A type in a project's own source
' wins over the framework's, so this file is compiled into the one project that names these types (002).
Imports System.Text.RegularExpressions

Namespace Global.System.DirectoryServices.ActiveDirectory

    Public Class DirectoryContext
        Private ReadOnly m_strName As String
        Private ReadOnly m_strUserName As String
        Private ReadOnly m_strPassword As String
        Private ReadOnly m_enmContextType As DirectoryContextType

        ''' <summary>
        ''' No argument checks are made in this stub, unlike the framework's DirectoryContext, which
        ''' throws when the context type is outside the enum.
        ''' </summary>
        Public Sub New(ByVal contextType As DirectoryContextType, ByVal name As String)
            Me.New(contextType, name, Nothing, Nothing)
        End Sub

        Public Sub New(ByVal contextType As DirectoryContextType, ByVal name As String, ByVal username As String, ByVal password As String)
            m_enmContextType = contextType
            m_strName = name
            m_strUserName = username
            m_strPassword = password
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return m_strName
            End Get
        End Property

        Public ReadOnly Property UserName As String
            Get
                Return m_strUserName
            End Get
        End Property

        Public ReadOnly Property ContextType As DirectoryContextType
            Get
                Return m_enmContextType
            End Get
        End Property

        Friend Function OpenEntry(ByVal strServer As String, ByVal strDN As String) As DirectoryEntry
            Dim strPath As String = "LDAP://" & strServer & If(String.IsNullOrEmpty(strDN), "", "/" & strDN)
            If String.IsNullOrEmpty(m_strUserName) Then Return New DirectoryEntry(strPath)
            Return New DirectoryEntry(strPath, m_strUserName, m_strPassword, AuthenticationTypes.Secure)
        End Function

        ''' <summary>The RootDSE of the context's server or domain (Mono reads it at the bare address).</summary>
        Friend Function OpenRootDSE() As DirectoryEntry
            Dim objRootDSE As DirectoryEntry = OpenEntry(m_strName, Nothing)
            objRootDSE.RefreshCache()
            Return objRootDSE
        End Function
    End Class

    Public Class ActiveDirectoryServerDownException
        Inherits Exception

        Private ReadOnly m_intErrorCode As Integer
        Private ReadOnly m_strName As String

        Public Sub New(ByVal message As String, ByVal inner As Exception, ByVal errorCode As Integer, ByVal name As String)
            MyBase.New(message, inner)
            m_intErrorCode = errorCode
            m_strName = name
        End Sub

        Public ReadOnly Property ErrorCode As Integer
            Get
                Return m_intErrorCode
            End Get
        End Property

        Public ReadOnly Property Name As String
            Get
                Return m_strName
            End Get
        End Property
    End Class

    Public Class DomainController
        Implements IDisposable

        Private Const ADS_UF_SERVER_TRUST_ACCOUNT As Integer = 8192

        Private ReadOnly m_objContext As DirectoryContext
        Private ReadOnly m_strName As String
        Private ReadOnly m_strNamingContext As String

        Private Sub New(ByVal context As DirectoryContext, ByVal name As String, ByVal namingContext As String)
            m_objContext = context
            m_strName = name
            m_strNamingContext = namingContext
        End Sub

        ''' <summary>The domain controllers of the context's domain.</summary>
        Public Shared Function FindAll(ByVal context As DirectoryContext) As DomainControllerCollection
            ' The context type is not checked in this stub; the framework's FindAll throws
            ' ArgumentException unless the context is of type Domain.
            Dim colFound As New List(Of DomainController)
            Dim objRootDSE As DirectoryEntry = context.OpenRootDSE()
            Dim strNamingContext As String = CStr(objRootDSE.Properties("defaultNamingContext").Value)
            Dim strName As String

            Using objSearcher As New DirectorySearcher(context.OpenEntry(context.Name, strNamingContext), _
                    "(&(objectCategory=computer)(userAccountControl:1.2.840.113556.1.4.803:=" & ADS_UF_SERVER_TRUST_ACCOUNT & "))", _
                    New String() {"dNSHostName", "cn"}, SearchScope.Subtree)
                For Each objResult As SearchResult In objSearcher.FindAll()
                    If objResult.Properties.Contains("dNSHostName") Then
                        strName = CStr(objResult.Properties("dNSHostName")(0))
                    Else
                        strName = CStr(objResult.Properties("cn")(0))
                    End If
                    colFound.Add(New DomainController(context, strName, strNamingContext))
                Next
            End Using
            Return New DomainControllerCollection(colFound)
        End Function

        Public ReadOnly Property Name As String
            Get
                Return m_strName
            End Get
        End Property

        ''' <summary>A searcher of the domain on this domain controller.</summary>
        Public Function GetDirectorySearcher() As DirectorySearcher
            Return New DirectorySearcher(m_objContext.OpenEntry(m_strName, m_strNamingContext))
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class DomainControllerCollection
        Inherits ReadOnlyCollectionBase

        Friend Sub New(ByVal colItems As List(Of DomainController))
            InnerList.AddRange(colItems)
        End Sub

        Default Public ReadOnly Property Item(ByVal index As Integer) As DomainController
            Get
                Return CType(InnerList(index), DomainController)
            End Get
        End Property
    End Class

    ''' <summary>The schema of the forest, read from the subschema entry of a server.</summary>
    Public Class ActiveDirectorySchema
        Private Shared ReadOnly NameExpression As New Regex("NAME\s+(?:'([^']+)'|\(\s*'([^']+)')")

        Private ReadOnly m_colClasses As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly m_colProperties As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

        Private Sub New(ByVal objSubschema As SearchResult)
            For Each strDescription As String In objSubschema.Properties("objectClasses")
                m_colClasses(DescriptionName(strDescription)) = strDescription
            Next
            For Each strDescription As String In objSubschema.Properties("attributeTypes")
                m_colProperties(DescriptionName(strDescription)) = strDescription
            Next
        End Sub

        Public Shared Function GetSchema(ByVal context As DirectoryContext) As ActiveDirectorySchema
            Dim objRootDSE As SearchResult
            Dim objSubschema As SearchResult

            ' The subschema entry's name is an operational attribute of the RootDSE, read only on request.
            Try
                Using objSearcher As New DirectorySearcher(context.OpenEntry(context.Name, Nothing), "(objectClass=*)", New String() {"subschemaSubentry"}, SearchScope.Base)
                    objRootDSE = objSearcher.FindOne()
                End Using
            Catch ex As Exception When Not TypeOf ex Is UnauthorizedAccessException
                Throw New ActiveDirectoryServerDownException(ex.Message, ex, ex.HResult, context.Name)
            End Try
            Using objSearcher As New DirectorySearcher(context.OpenEntry(context.Name, CStr(objRootDSE.Properties("subschemaSubentry")(0))), _
                                                       "(objectClass=subschema)", New String() {"objectClasses", "attributeTypes"}, SearchScope.Base)
                objSubschema = objSearcher.FindOne()
            End Using
            Return New ActiveDirectorySchema(objSubschema)
        End Function

        Private Shared Function DescriptionName(ByVal strDescription As String) As String
            Dim objMatch As Match = NameExpression.Match(strDescription)
            Return If(objMatch.Groups(1).Success, objMatch.Groups(1).Value, objMatch.Groups(2).Value)
        End Function

        ''' <summary>The attribute names after a keyword ("MUST", "MAY", "SUP") of a description.</summary>
        Friend Shared Function DescriptionList(ByVal strDescription As String, ByVal strKeyword As String) As List(Of String)
            Dim objMatch As Match = Regex.Match(strDescription, "\s" & strKeyword & "\s+(?:\(([^)]*)\)|(\S+))")
            Dim colNames As New List(Of String)

            If objMatch.Success Then
                For Each strName As String In (objMatch.Groups(1).Value & objMatch.Groups(2).Value).Split("$"c)
                    If strName.Trim().Length > 0 Then colNames.Add(strName.Trim().Trim("'"c))
                Next
            End If
            Return colNames
        End Function

        Friend Function FindClassDescription(ByVal strName As String) As String
            If m_colClasses.ContainsKey(strName) Then Return m_colClasses(strName)
            Return Nothing
        End Function

        Friend Function FindPropertyDescription(ByVal strName As String) As String
            If m_colProperties.ContainsKey(strName) Then Return m_colProperties(strName)
            Return Nothing
        End Function
    End Class

    Public Class ActiveDirectorySchemaClass
        Implements IDisposable

        Private ReadOnly m_strName As String
        Private ReadOnly m_enmType As SchemaClassType
        Private ReadOnly m_colMandatory As New ActiveDirectorySchemaPropertyCollection
        Private ReadOnly m_colOptional As New ActiveDirectorySchemaPropertyCollection
        Private m_objContext As DirectoryContext
        Private m_objSchema As ActiveDirectorySchema

        Private Sub New(ByVal strName As String, ByVal strDescription As String)
            m_strName = strName
            If strDescription.Contains(" AUXILIARY") Then
                m_enmType = SchemaClassType.Auxiliary
            ElseIf strDescription.Contains(" ABSTRACT") Then
                m_enmType = SchemaClassType.Abstract
            Else
                m_enmType = SchemaClassType.Structural
            End If
        End Sub

        ''' <summary>The class and the properties it and its superclasses must and may have; Nothing when the schema has no such class.</summary>
        Public Shared Function FindByName(ByVal context As DirectoryContext, ByVal ldapDisplayName As String) As ActiveDirectorySchemaClass
            Dim objSchema As ActiveDirectorySchema = ActiveDirectorySchema.GetSchema(context)
            Dim objClass As ActiveDirectorySchemaClass
            Dim strDescription As String = objSchema.FindClassDescription(ldapDisplayName)

            ' A class missing from the schema gives Nothing in this stub, unlike the framework,
            ' which throws ActiveDirectoryObjectNotFoundException.
            If strDescription Is Nothing Then Return Nothing
            objClass = New ActiveDirectorySchemaClass(ldapDisplayName, strDescription) With {.m_objContext = context, .m_objSchema = objSchema}
            Do While strDescription IsNot Nothing
                objClass.AddProperties(objSchema, objClass.m_colMandatory, ActiveDirectorySchema.DescriptionList(strDescription, "MUST"))
                objClass.AddProperties(objSchema, objClass.m_colOptional, ActiveDirectorySchema.DescriptionList(strDescription, "MAY"))
                Dim colSuperClasses As List(Of String) = ActiveDirectorySchema.DescriptionList(strDescription, "SUP")
                strDescription = If(colSuperClasses.Count = 0, Nothing, objSchema.FindClassDescription(colSuperClasses(0)))
            Loop
            Return objClass
        End Function

        Private Sub AddProperties(ByVal objSchema As ActiveDirectorySchema, ByVal colTarget As ActiveDirectorySchemaPropertyCollection, ByVal colNames As List(Of String))
            For Each strName As String In colNames
                If Not colTarget.Contains(strName) Then colTarget.Add(New ActiveDirectorySchemaProperty(strName, objSchema.FindPropertyDescription(strName)))
            Next
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return m_strName
            End Get
        End Property

        Public ReadOnly Property Type As SchemaClassType
            Get
                Return m_enmType
            End Get
        End Property

        ''' <summary>The classes that may hold an object of this class: the systemPossSuperiors of its classSchema entry in the schema partition.</summary>
        Public ReadOnly Property PossibleSuperiors As ActiveDirectorySchemaClassCollection
            Get
                Dim colSuperiors As New ActiveDirectorySchemaClassCollection
                Using objSearcher As New DirectorySearcher(m_objContext.OpenEntry(m_objContext.Name, CStr(m_objContext.OpenRootDSE().Properties("schemaNamingContext").Value)), _
                                                           "(&(objectClass=classSchema)(lDAPDisplayName=" & m_strName & "))", New String() {"systemPossSuperiors"}, SearchScope.OneLevel)
                    Dim objResult As SearchResult = objSearcher.FindOne()
                    If objResult IsNot Nothing AndAlso objResult.Properties.Contains("systemPossSuperiors") Then
                        For Each strName As String In objResult.Properties("systemPossSuperiors")
                            colSuperiors.Add(New ActiveDirectorySchemaClass(strName, If(m_objSchema.FindClassDescription(strName), String.Empty)))
                        Next
                    End If
                End Using
                Return colSuperiors
            End Get
        End Property

        Public ReadOnly Property MandatoryProperties As ActiveDirectorySchemaPropertyCollection
            Get
                Return m_colMandatory
            End Get
        End Property

        Public ReadOnly Property OptionalProperties As ActiveDirectorySchemaPropertyCollection
            Get
                Return m_colOptional
            End Get
        End Property

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class ActiveDirectorySchemaClassCollection
        Inherits CollectionBase

        Friend Sub Add(ByVal objClass As ActiveDirectorySchemaClass)
            InnerList.Add(objClass)
        End Sub
    End Class

    Public Class ActiveDirectorySchemaPropertyCollection
        Inherits CollectionBase

        Friend Sub Add(ByVal objProperty As ActiveDirectorySchemaProperty)
            InnerList.Add(objProperty)
        End Sub

        Public Function Contains(ByVal ldapDisplayName As String) As Boolean
            For Each objProperty As ActiveDirectorySchemaProperty In InnerList
                If String.Equals(objProperty.Name, ldapDisplayName, StringComparison.OrdinalIgnoreCase) Then Return True
            Next
            Return False
        End Function

        Default Public ReadOnly Property Item(ByVal index As Integer) As ActiveDirectorySchemaProperty
            Get
                Return CType(InnerList(index), ActiveDirectorySchemaProperty)
            End Get
        End Property
    End Class

    Public Class ActiveDirectorySchemaProperty
        Implements IDisposable

        Private ReadOnly m_strName As String
        Private ReadOnly m_strDescription As String

        Friend Sub New(ByVal strName As String, ByVal strDescription As String)
            m_strName = strName
            m_strDescription = If(strDescription, String.Empty)
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return m_strName
            End Get
        End Property

        ''' <summary>The subschema holds no common name apart from the LDAP name.</summary>
        Public ReadOnly Property CommonName As String
            Get
                Return m_strName
            End Get
        End Property

        Public ReadOnly Property IsSingleValued As Boolean
            Get
                Return m_strDescription.Contains(" SINGLE-VALUE")
            End Get
        End Property

        ''' <summary>The subschema doesn't say which attributes the global catalog holds.</summary>
        Public ReadOnly Property IsInGlobalCatalog As Boolean
            Get
                ' This stub always gives False, where the framework reads the attribute's
                ' isMemberOfPartialAttributeSet flag.
                Return False
            End Get
        End Property

        Public ReadOnly Property Syntax As ActiveDirectorySyntax
            Get
                Select Case Regex.Match(m_strDescription, "SYNTAX\s+'?([0-9.]+)").Groups(1).Value
                    Case "1.3.6.1.4.1.1466.115.121.1.12" : Return ActiveDirectorySyntax.DN
                    Case "1.3.6.1.4.1.1466.115.121.1.27" : Return ActiveDirectorySyntax.Int64
                    Case "1.3.6.1.4.1.1466.115.121.1.7" : Return ActiveDirectorySyntax.Bool
                    Case "1.3.6.1.4.1.1466.115.121.1.24" : Return ActiveDirectorySyntax.GeneralizedTime
                    Case "1.3.6.1.4.1.1466.115.121.1.40" : Return ActiveDirectorySyntax.OctetString
                    Case "1.3.6.1.4.1.1466.115.121.1.26" : Return ActiveDirectorySyntax.IA5String
                    Case "1.3.6.1.4.1.1466.115.121.1.38" : Return ActiveDirectorySyntax.Oid
                    Case "1.3.6.1.4.1.1466.115.121.1.36" : Return ActiveDirectorySyntax.NumericString
                    Case "1.3.6.1.4.1.1466.115.121.1.44" : Return ActiveDirectorySyntax.PrintableString
                    ' Any syntax not listed above comes out as DirectoryString in this stub,
                    ' whereas the framework gives each Active Directory syntax its own member.
                    Case Else : Return ActiveDirectorySyntax.DirectoryString
                End Select
            End Get
        End Property

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

End Namespace
