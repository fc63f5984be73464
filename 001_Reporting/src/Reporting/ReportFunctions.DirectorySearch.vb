' Helpers for a reporting UI that reads Active Directory through System.DirectoryServices and
' turns WinForms selections into LDAP inputs. Checked boxes are reduced to lists of tag strings,
' GetFilterForObjects maps display names to object class names, and ConstructCombinedFilter
' expands a '|'-separated list of those same class names into one OR'ed LDAP filter that
' SearchTheDirectory can run. GUIDs move between byte arrays, Guid values and escaped filter text:
' GetFilterForGUID builds the escaped form that GetSchemaNameForGUID searches on. Most helpers
' catch exceptions, log them through WriteToLog, and hand back Nothing, String.Empty or False
' instead of throwing.
Imports System.DirectoryServices
Imports EVRENOManager60.Support
Namespace Reporting
Partial      Module ReportFunctions

#Region "check box checked"

#Region "function to validate checktreenode treeview"
    ''' <summary>
    ''' Only the direct children of treenode are inspected, not grandchildren, so a check on a
    ''' deeper node does not count. A node with no children yields False, and an exception is logged
    ''' and falls through to the Boolean default, also False.
    ''' </summary>
    Public Function ValidateTreeNodeMinimumCheck(ByVal treenode As TreeNode) As Boolean
        Try
            ' Count compared with Nothing is Count compared with 0 for an Integer, so this branch
            ' runs only when at least one child exists.
            If treenode.Nodes.Count <> Nothing Then
                Dim chkChildNode As TreeNode
                For Each chkChildNode In treenode.Nodes
                    Dim blnChildNodeChecked As Boolean = chkChildNode.Checked()
                    If blnChildNodeChecked = True Then
                        ' Returns on the first checked child, so the remaining children are not
                        ' visited.
                        Return True
                    End If
                Next
                Return False
            Else
                Return False
            End If
        Catch ex As Exception
            WriteToLog("mFunctions", "ValidateTreeNodeMinimumCheck", ex.Message, 0, "", "")

        End Try
    End Function
#End Region

#Region "funtion to return enabled checkboxes For Organization Tab"
    ''' <summary>
    ''' Collects the Tag of each checked box, in argument order 1 to 6, into a list of strings.
    ''' CheckBox1 and CheckBox2 must be supplied; boxes 3 to 6 may be omitted and are skipped when
    ''' Nothing. An empty list comes back when nothing is checked.
    ''' </summary>
    Public Function GetCheckedObjects(ByRef CheckBox1 As CheckBox, ByRef CheckBox2 As CheckBox, Optional ByRef CheckBox3 As CheckBox = Nothing, Optional ByRef CheckBox4 As CheckBox = Nothing, Optional ByRef CheckBox5 As CheckBox = Nothing, Optional ByRef CheckBox6 As CheckBox = Nothing) As List(Of String)
        Dim lstCheckedObjects As New List(Of String)
        If CheckBox1.Checked = True Then
            lstCheckedObjects.Add(CheckBox1.Tag)
        End If
        If CheckBox2.Checked = True Then
            lstCheckedObjects.Add(CheckBox2.Tag)
        End If
        If CheckBox3 IsNot Nothing Then
            If CheckBox3.Checked = True Then
                lstCheckedObjects.Add(CheckBox3.Tag)
            End If
        End If
        If CheckBox4 IsNot Nothing Then
            If CheckBox4.Checked = True Then
                lstCheckedObjects.Add(CheckBox4.Tag)
            End If
        End If
        If CheckBox5 IsNot Nothing Then
            If CheckBox5.Checked = True Then
                lstCheckedObjects.Add(CheckBox5.Tag)
            End If
        End If
        If CheckBox6 IsNot Nothing Then
            If CheckBox6.Checked = True Then
                lstCheckedObjects.Add(CheckBox6.Tag)
            End If
        End If
        Return lstCheckedObjects
    End Function
#End Region
#Region "function to return FilterFor objects(organization tab)"
    ''' <summary>
    ''' Maps display names to the object class names understood by ConstructCombinedFilter, keyed by
    ''' the display name. For example, {"Users", "Computers"} gives {"Users" -&gt; "user",
    ''' "Computers" -&gt; "computer"}. Names outside the five recognised ones are ignored.
    ''' </summary>
    Public Function GetFilterForObjects(ByVal ObjectsCollection As List(Of String)) As Dictionary(Of String, String)
        Try
            Dim dicOUObjectsGetter As Dictionary(Of String, String) = Nothing
            ' An empty list leaves the dictionary uncreated, so the caller gets Nothing rather
            ' than an empty dictionary.
            If ObjectsCollection.Count <> Nothing Then
                dicOUObjectsGetter = New Dictionary(Of String, String)
                ' A display name that appears twice makes Dictionary.Add throw; the catch below
                ' logs it and the whole result becomes Nothing.
                For Each item As String In ObjectsCollection
                    If item = "Users" Then
                        dicOUObjectsGetter.Add(item, "user")
                    End If
                    If item = "Groups" Then
                        dicOUObjectsGetter.Add(item, "group")
                    End If
                    If item = "Contacts" Then
                        dicOUObjectsGetter.Add(item, "contact")
                    End If
                    If item = "Organizational Units" Then
                        dicOUObjectsGetter.Add(item, "organizationalUnit")
                    End If
                    If item = "Computers" Then
                        dicOUObjectsGetter.Add(item, "computer")
                    End If
                Next
            End If
            Return dicOUObjectsGetter
        Catch ex As Exception
            WriteToLog("mFunctions", "GetFilterForObjects", ex.Message, 0, "", "")
            Return Nothing

        End Try
    End Function
#End Region

#Region "function to get path for DN"
    Public Function GetPathForDN(ByVal ServerName As String, ByVal DN As String) As String
        Try
            Dim dnPath As String = Nothing
            ' VB treats Nothing as an empty string in string comparison, so both a null and an
            ' empty ServerName or DN lead to String.Empty.
            If ServerName <> Nothing Then
                If DN <> Nothing Then
                    dnPath = "LDAP://" + ServerName + "/" + DN
                    Return dnPath
                End If
                Return String.Empty
            Else
                Return String.Empty
            End If
        Catch ex As Exception
            WriteToLog("mFunctions", "GetPathForDN", ex.Message, 0, "", "")
            Return String.Empty
        End Try
    End Function
#End Region

#Region "funtion to delete listviewitems"
    ''' <summary>
    ''' The sender and removeEvent parameters are not read; only listviewer's selected items are
    ''' removed from it.
    ''' </summary>
    Public Sub ListViewRemoveItems(ByVal sender As System.Object, ByVal removeEvent As System.EventArgs, ByRef listviewer As ListView)
        Try
            Dim lvSelItem As ListViewItem
            For Each lvSelItem In listviewer.SelectedItems
                lvSelItem.Remove()
            Next
        Catch ex As Exception
            WriteToLog("mFunctions", "GetPathForDN", ex.Message, 0, "", "")
        End Try
    End Sub
#End Region

#Region "Function to convert the first letter of the string to capital"
    ''' <summary>
    ''' Rewrites strWord in place to trimmed lower case with a capital first letter, for example "
    ''' hELLO " becomes "Hello", and returns True. Null or empty input leaves strWord untouched and
    ''' returns False. Whitespace-only input trims to an empty string, indexing it throws, the error
    ''' is logged and the result is False with strWord unchanged.
    ''' </summary>
    Public Function ConvertFirstLetterToCapital(ByRef strWord As String) As Boolean
        Dim tempchar As Char
        Dim strTemp As String
        Try
            strTemp = strWord
            If Not String.IsNullOrEmpty(strTemp) Then
                strTemp = strTemp.Trim()
                strTemp = strTemp.ToLower
                ' Safe to index here only because the trimmed text is non-empty; the
                ' whitespace-only case reaches the catch.
                tempchar = strTemp(0)
                tempchar = Char.ToUpper(tempchar)
                strTemp = strTemp.Remove(0, 1)
                strWord = tempchar + strTemp
                Return True
            End If
        Catch ex As Exception
            WriteToLog("mFunctions", "ConvertFirstLetterToCapital", ex.Message, 0, "", "")
        End Try
        Return False
    End Function
#End Region

#Region "function to get schema naming context"
    ''' <summary>
    ''' Expects an entry bound to rootDSE, the object that carries the schemaNamingContext
    ''' attribute. A Nothing entry returns Nothing. If the read throws, the error is logged and the
    ''' function falls through, returning Nothing.
    ''' </summary>
    Public Function GetSchemaNamingContext(ByVal RootEntry As DirectoryEntry) As String
        Try
            Dim SchemaNamingContextPath As String = Nothing
            If RootEntry IsNot Nothing Then
                SchemaNamingContextPath = RootEntry.Properties("schemaNamingContext").Value
            End If
            Return SchemaNamingContextPath
        Catch ex As Exception
            WriteToLog("mFunctions", "GetSchemaNamingContext", ex.Message, 0, "", "")
        End Try
    End Function
#End Region

#Region "function to get configuration naming context"
    ''' <summary>
    ''' Reads the first value of configurationNamingContext from a rootDSE entry. Item(0) throws
    ''' when the attribute is absent; the catch logs it and returns String.Empty.
    ''' </summary>
    Public Function GetConfigurationNamingContext(ByRef RootEntry As DirectoryEntry) As String
        Try

            Dim ConfigurationNamingContextPath As String = Nothing
            ConfigurationNamingContextPath = RootEntry.Properties("configurationNamingContext").Item(0)
            Return ConfigurationNamingContextPath
        Catch ex As Exception
            WriteToLog("mFunctions", "GetSchemaNamingContext", ex.Message, 0, "", "")
            Return String.Empty
        End Try
    End Function
#End Region

#Region "Entry connection Function"
    ''' <summary>
    ''' Creates a DirectoryEntry for strPath with the given credentials and Secure authentication
    ''' and hands it back through entryObject. Constructing the entry does not contact the server,
    ''' so without CredentialCheck the result is True whatever the credentials are.
    ''' </summary>
    Public Function EntryConnection(ByVal strPath As String, ByVal strUserName As String, ByVal strPassword As String, ByVal strAuthenticationType As String, ByRef entryObject As Object, Optional ByRef CredentialCheck As Boolean = False) As Boolean

        '~~> Dim a DirectoryEntry.
        entryObject = New DirectoryEntry(strPath, strUserName, strPassword, AuthenticationTypes.Secure)

        ' Reading NativeObject forces the bind, so bad credentials or an unreachable server
        ' surface here. The message is shown to the user and False is returned, while entryObject
        ' still holds the unbound entry.
        If CredentialCheck Then
            Try
                '~~> Bind to the native AdsObject to force authentication.
                Dim Obj As Object = entryObject.NativeObject
            Catch ex As Exception
                MessageBox.Show(ex.Message)
                Return False
            End Try
        End If
        Return True
    End Function
#End Region

#Region "function for serching the directory for similar positions"
    ''' <summary>
    ''' Runs a paged search under Dentry and returns the result collection, which the caller must
    ''' dispose. The result is Nothing both when nothing matches and when an error is logged, so
    ''' callers test for Nothing rather than for Count = 0.
    ''' </summary>
    Public Function SearchTheDirectory(ByVal Dentry As DirectoryEntry, ByVal DFilter As String, ByVal pageSize As Integer, ByVal TimeLimit As TimeSpan, Optional ByVal arrPropertiesTOLoad() As String = Nothing, Optional ByVal PropertiesTOCache() As String = Nothing) As SearchResultCollection
        Try
            ' RefreshCache binds the entry and loads either only the named properties or the full
            ' set, so a bad path or bad credentials fail here before any search is built.
            If PropertiesTOCache IsNot Nothing Then
                Dentry.RefreshCache(PropertiesTOCache)
            Else
                Dentry.RefreshCache()
            End If

            Dim DSearcher As New DirectorySearcher(Dentry)
            Using DSearcher
                If Not arrPropertiesTOLoad Is Nothing Then
                    DSearcher.PropertiesToLoad.AddRange(arrPropertiesTOLoad)
                End If
                ' PageSize enables paged retrieval so large result sets are not capped by the
                ' server's size limit, and ServerPageTimeLimit bounds the time the server spends
                ' on each page.
                DSearcher.PageSize = pageSize
                DSearcher.ServerPageTimeLimit = TimeLimit

                'Specify Filter
                If DFilter IsNot Nothing Then
                    ' With no filter set, DirectorySearcher keeps its default of (objectClass=*),
                    ' matching every object in scope.
                    DSearcher.Filter = DFilter
                End If

                'Get all the objects
                Dim DsearcherFindResult As SearchResultCollection = DSearcher.FindAll()

                ' Count is compared with 0 here. An empty collection is disposed at once, so it
                ' never reaches the caller.
                If Not DsearcherFindResult.Count = Nothing Then
                    Return DsearcherFindResult
                Else
                    DsearcherFindResult.Dispose()
                End If
            End Using
            Return Nothing

        Catch ex As Exception
            WriteToLog("mFunctions", "DirectorySearcher", ex.Message, 0, "", "")
            Return Nothing
        End Try

    End Function
#End Region

#Region "funtion to get guiid for byte obejct array"
    ''' <summary>
    ''' The array must be exactly 16 bytes for the Guid constructor; other non-zero lengths throw
    ''' ArgumentException to the caller, since there is no Try here. An empty array is logged and
    ''' gives Nothing. The text is the hyphenated form in upper case, for example
    ''' "00112233-4455-6677-8899-AABBCCDDEEFF".
    ''' </summary>
    Public Function GetGUIDForByteArray(ByVal bArrObj As Byte()) As String
        If bArrObj.Length <> Nothing Then
            ' The bytes are read in the layout that Guid.ToByteArray writes, so for an array b,
            ' GetFilterForGUID(New Guid(b)) escapes the bytes of b in their original order.
            Dim Userguid As System.Guid = New Guid(DirectCast(bArrObj, Byte()))
            Dim UserGUIDString As String = Userguid.ToString().ToUpper
            Return UserGUIDString
        Else
            WriteToLog("mFunctions", " GetGUIDForByteArray", "barrobj returned empty", 0, "", "")
            Return Nothing
        End If
    End Function
#End Region

#Region "funtion to get extended rights name For GUID"
    ''' <summary>
    ''' Looks up the object whose rightsGUID equals the given string under ExtedndeRightsEntry and
    ''' returns its cn. The GUID text goes into the filter verbatim, so it must match the stored
    ''' string form. A missing input, no match or a logged error all give Nothing.
    ''' </summary>
    Public Function GetExtendedRightNameForGUID(ByVal GUID As String, ByVal ExtedndeRightsEntry As DirectoryEntry) As String
        Try
            If GUID IsNot Nothing AndAlso ExtedndeRightsEntry IsNot Nothing Then
                Dim strRightName As String = Nothing
                Dim searcherForExtendedRights As DirectorySearcher = New DirectorySearcher(ExtedndeRightsEntry)
                Using searcherForExtendedRights
                Dim filterstring As String = "rightsGUID=" + GUID
                searcherForExtendedRights.Filter = filterstring
                searcherForExtendedRights.PropertiesToLoad.Add("cn")
                Dim FindRight As SearchResult
                ' FindOne returns only the first match, so if several objects share the
                ' rightsGUID, only one name is reported.
                FindRight = searcherForExtendedRights.FindOne()
                If FindRight IsNot Nothing Then
                    strRightName = FindRight.Properties("cn")(0).ToString()
                    Return strRightName
                Else
                    Return Nothing
                End If
                End Using

            End If
        Catch ex As Exception
            WriteToLog("mFunctions", " GetExtendedRightNameForGUID", ex.Message, 0, "", "")
        End Try
        Return Nothing
    End Function
#End Region

#Region "function to remove results from OU except selected objects"
    ''' <summary>
    ''' Turns a '|'-separated list of class names, as produced by GetFilterForObjects, into one OR
    ''' filter. For example, "user|group" becomes
    ''' "(|(&amp;(objectCategory=person)(objectClass=user))(objectCategory=group))". Unknown tokens
    ''' add nothing, and a repeated token adds its clause again.
    ''' </summary>
    Public Function ConstructCombinedFilter(ByVal CombinedFilter As String) As String
        Try
            Dim strGetObjectsFilter As String
            Dim CombinedFilterArr As String()
            Dim FilterCollections As List(Of String)
            CombinedFilter.Trim()
            ' Splitting "user||group" gives an empty middle element, which the IsNullOrEmpty test
            ' drops.
            CombinedFilterArr = CombinedFilter.Split("|")
            FilterCollections = New List(Of String)
            For Each strFilter As String In CombinedFilterArr
                If Not String.IsNullOrEmpty(strFilter) Then
                    FilterCollections.Add(strFilter)
                End If
            Next
            Dim CombinedFilter1 As String = "(|"
            For Each item As String In FilterCollections
                If item = "user" Then
                    ' Users and contacts are both objectCategory=person, so objectClass is what
                    ' tells them apart.
                    CombinedFilter1 = CombinedFilter1 + "(&(objectCategory=person)(objectClass=user))"
                End If
                If item = "contact" Then
                    CombinedFilter1 = CombinedFilter1 + "(&(objectCategory=person)(objectClass=contact))"
                End If
                If item = "computer" Then
                    CombinedFilter1 = CombinedFilter1 + "(objectCategory=computer)"
                End If
                If item = "group" Then
                    CombinedFilter1 = CombinedFilter1 + "(objectCategory=group)"
                End If
                If item = "organizationalUnit" Then
                    CombinedFilter1 = CombinedFilter1 + "(objectClass=organizationalUnit)"
                End If
            Next
            ' If no token was recognised, the buffer is still just "(|". A bare "(|)" is not
            ' produced; the failure is logged and String.Empty is returned instead.
            If CombinedFilter1 <> "(|" Then
                CombinedFilter1 = CombinedFilter1 + ")"
            Else
                WriteToLog("mFunctions", "ConstructCombinedFilter", "wrong filter passed", 0, "", "")
                CombinedFilter1 = String.Empty
            End If
            Return CombinedFilter1
        Catch ex As Exception
            WriteToLog("mFunctions", "ConstructCombinedFilter", ex.Message, 0, "", "")
            Return String.Empty
        End Try

    End Function
#End Region

#Region "function to make the search in the scheman panel and Get schema name for GUID"
    ''' <summary>
    ''' Finds the schema object whose schemaIDGUID equals objGUID under strSchemaPath and writes its
    ''' ldapDisplayName into strObject. The Boolean result is False on every path, so callers learn
    ''' of a match only through strObject, which keeps its old value when nothing is found or an
    ''' error is logged.
    ''' </summary>
    Public Function GetSchemaNameForGUID(ByRef strObject As String, ByRef objGUID As Guid, ByRef strSchemaPath As String, ByVal strUserName As String, ByVal strPassWord As String) As Boolean
        Try
            Dim SchemaEntry1 As DirectoryEntry
            Dim SchemaResultCollection As SearchResultCollection
            Dim SchemaSearcher1 As DirectorySearcher
            Dim ObjectGUID1 As String
            Dim SchemaFIndResultObject As SearchResult

            SchemaEntry1 = New DirectoryEntry(strSchemaPath, strUserName, strPassWord, AuthenticationTypes.Secure)
            SchemaSearcher1 = New DirectorySearcher(SchemaEntry1)
            SchemaEntry1.Dispose()
            SchemaResultCollection = Nothing

            ' schemaIDGUID is a binary attribute, so the GUID is matched through the
            ' backslash-escaped byte form built by GetFilterForGUID rather than its hyphenated
            ' text.
            ObjectGUID1 = GetFilterForGUID(objGUID)

            Using SchemaSearcher1
                SchemaSearcher1.PropertiesToLoad.Add("ldapDisplayName")
                SchemaSearcher1.Filter = String.Format("schemaIDGUID={0}", ObjectGUID1)
                SchemaFIndResultObject = SchemaSearcher1.FindOne()

                If SchemaFIndResultObject IsNot Nothing Then
                    strObject = SchemaFIndResultObject.Properties("ldapDisplayName")(0)
                End If
            End Using
            Return False

        Catch ex As Exception
            WriteToLog("mFunctions", "GetSchemaNameForGUID", ex.Message, 0, "", "")
        End Try


    End Function
#End Region

#Region "Function to find out the SchemaNamingContext of the specified "
    Public Function GetSchemaNamingContext(ByRef strServerName As String, ByRef strPassWord As String, ByRef strUserName As String) As String
        Try

            Dim tempEntry As DirectoryEntry
            tempEntry = New DirectoryEntry("LDAP://" + strServerName + "/rootDSE", strUserName, strPassWord)
            Using tempEntry
            Dim strDnsRootDomain As String = Nothing
            strDnsRootDomain = tempEntry.Properties("schemaNamingContext").Item(0)
            Return strDnsRootDomain
            End Using
        Catch ex As Exception
            WriteToLog("mFunctions", "GetSchemaNamingContext", ex.Message, 0, "", "")
        End Try
        Return String.Empty
    End Function
#End Region

#Region "Function to find out the configurationNamingContext of the specified "
    ''' <summary>
    ''' Same binding as the schema overload above, with password before user name, but this reads
    ''' configurationNamingContext. On error it logs and falls through, returning Nothing rather
    ''' than String.Empty.
    ''' </summary>
    Public Function GetConfigurationNamingContext(ByRef strServerName As String, ByRef strPassWord As String, ByRef strUserName As String) As String
        Try

            Dim tempEntry As DirectoryEntry
            tempEntry = New DirectoryEntry("LDAP://" + strServerName + "/rootDSE", strUserName, strPassWord)
            Using tempEntry
            Dim strDnsRootDomain As String = Nothing
            strDnsRootDomain = tempEntry.Properties("configurationNamingContext").Item(0)
            Return strDnsRootDomain
            End Using
        Catch ex As Exception
            WriteToLog("mFunctions", "GetConfigurationNamingContext", ex.Message, 0, "", "")

        End Try
    End Function
#End Region

#Region "Function for making the guid in the form of \01\wer and then make the serch with the filter"
    ''' <summary>
    ''' Encodes each byte of the GUID as a backslash and two hex digits, in ToByteArray order, which
    ''' stores the first three groups little-endian. For example,
    ''' 00112233-4455-6677-8899-aabbccddeeff gives
    ''' "\33\22\11\00\55\44\77\66\88\99\AA\BB\CC\DD\EE\FF", 48 characters. Guid.Empty returns
    ''' String.Empty.
    ''' </summary>
    Public Function GetFilterForGUID(ByVal objGUID As Guid) As String
        Try
            If objGUID <> Guid.Empty Then
                Dim bGUID() As Byte = objGUID.ToByteArray()

                Dim tempBuilder As New System.Text.StringBuilder

                For intCounter As Integer = 0 To bGUID.Length - 1
                    tempBuilder.AppendFormat("\{0}", bGUID(intCounter).ToString("X2"))
                Next

                Return tempBuilder.ToString
            End If
        Catch ex As Exception
            WriteToLog("mFunctions", "GetFilterForGUID", ex.Message, 0, "", "")

        End Try
        Return String.Empty
    End Function
#End Region

#Region "Function to return the string without ' character"
    ''' <summary>
    ''' Doubles every single quote, so "O'Neil" becomes "O''Neil". Null and empty strings are
    ''' returned unchanged.
    ''' </summary>
    Public Function ValidateForSQL(ByVal strData As String) As String
        If Not String.IsNullOrEmpty(strData) Then
            If strData.Contains("'") Then
                strData = strData.Replace("'", "''")
            End If
        End If
        Return strData
    End Function
#End Region

#Region "function to load the treeview"
    ''' <summary>
    ''' Fills a permissions tree chosen by its Name from rows that OpenTableColumn puts into
    ''' dicPermissionCollection. Each added node's Tag gets a new PermissonAssemblerInfo copied from
    ''' the row, so nodes never share a Tag object. A tree with any other Name gets no rows and is
    ''' left as it was.
    ''' </summary>
    Public Function TreeviewPermissionsLoad(ByRef trePermissions As TreeView, ByRef strDataBaseName As String)
        Try
            Dim dicPermissionCollection As New Dictionary(Of String, PermissonAssemblerInfo)
            Dim PermissionsCollection1 As PermissonAssemblerInfo = Nothing
            Select Case trePermissions.Name
                Case "treExtended"
                    trePermissions.Nodes.Clear()

                    OpenTableColumn(dicPermissionCollection, "[Permission Name]", False, strDataBaseName, "tblExtended-Rights")
                Case "treAdvanced"
                    ' These two fixed roots must sit at index 0 and 1, because the
                    ' Property-Specific and Creation/Deletion-Specific cases below add their
                    ' children to Nodes(0) and Nodes(1).
                    trePermissions.Nodes.Clear()
                    trePermissions.Nodes.Add("Property-Specific")
                    trePermissions.Nodes.Add("Creation/Deletion-Specific")

                    OpenTableColumn(dicPermissionCollection, "[Permission Name]", False, strDataBaseName, "tblAdvanced")
                Case "treBasicPermissions"
                    ' Unlike the other two trees, this one is not cleared first, so loading it
                    ' again appends another copy of the nodes.
                    OpenTableColumn(dicPermissionCollection, "[ValidAccesses]", True, strDataBaseName, "tblBasicPermissions")
            End Select

            If dicPermissionCollection.Count <> Nothing Then
                For Each KeyVP As KeyValuePair(Of String, PermissonAssemblerInfo) In dicPermissionCollection

                    Dim StrPermissionInfoResult As String = KeyVP.Value.PermissionType
                    Select Case StrPermissionInfoResult
                        Case "Extended-Rights"

                            PermissionsCollection1 = New PermissonAssemblerInfo
                            trePermissions.Nodes.Add(KeyVP.Value.Permission)

                            ' Nodes.Add appends, so the count minus one is the index of the node
                            ' just added, which is where the Tag is placed.
                            Dim trePNodeInd As Integer = trePermissions.Nodes.Count
                            PermissionsCollection1.GUID = KeyVP.Value.GUID
                            PermissionsCollection1.Permissionactivity = 101

                            PermissionsCollection1.AppliesTo = KeyVP.Value.AppliesTo
                            PermissionsCollection1.Permission = KeyVP.Value.Permission
                            PermissionsCollection1.PermissionType = "Extended-Rights"
                            trePermissions.Nodes(trePNodeInd - 1).Tag = PermissionsCollection1

                        ' Each property row becomes two child nodes under the first root. For
                        ' example, Permission "Description" gives "Read Description" with activity
                        ' 1 and "Write Description" with activity 2, both carrying the same GUID
                        ' and AppliesTo.
                        Case "Property-Specific"

                            PermissionsCollection1 = New PermissonAssemblerInfo
                            trePermissions.Nodes(0).Nodes.Add("Read " + KeyVP.Value.Permission)

                            Dim trePNodeInd As Integer = trePermissions.Nodes(0).Nodes.Count
                            PermissionsCollection1.GUID = KeyVP.Value.GUID
                            PermissionsCollection1.PermissionType = "Property-Specific"
                            PermissionsCollection1.Permissionactivity = 1
                            PermissionsCollection1.AppliesTo = KeyVP.Value.AppliesTo
                            PermissionsCollection1.Permission = "Read " + KeyVP.Value.Permission
                            trePermissions.Nodes(0).Nodes(trePNodeInd - 1).Tag = PermissionsCollection1

                            PermissionsCollection1 = New PermissonAssemblerInfo
                            trePermissions.Nodes(0).Nodes.Add("Write " + KeyVP.Value.Permission)

                            trePNodeInd = trePermissions.Nodes(0).Nodes.Count
                            PermissionsCollection1.GUID = KeyVP.Value.GUID
                            PermissionsCollection1.PermissionType = "Property-Specific"
                            PermissionsCollection1.Permissionactivity = 2
                            PermissionsCollection1.AppliesTo = KeyVP.Value.AppliesTo
                            PermissionsCollection1.Permission = "Write " + KeyVP.Value.Permission
                            trePermissions.Nodes(0).Nodes(trePNodeInd - 1).Tag = PermissionsCollection1

                        ' Each row becomes "Create X objects" with activity 3 and "Delete X
                        ' objects" with activity 4 under the second root, where X is the row's
                        ' Permission.
                        Case "Creation/Deletion-Specific"

                            PermissionsCollection1 = New PermissonAssemblerInfo
                            trePermissions.Nodes(1).Nodes.Add("Create " + KeyVP.Value.Permission + " objects")

                            Dim trePNodeInd As Integer = trePermissions.Nodes(1).Nodes.Count
                            PermissionsCollection1.GUID = KeyVP.Value.GUID
                            PermissionsCollection1.Permissionactivity = 3
                            PermissionsCollection1.AppliesTo = KeyVP.Value.AppliesTo
                            PermissionsCollection1.Permission = "Create " + KeyVP.Value.Permission + " objects"
                            trePermissions.Nodes(1).Nodes(trePNodeInd - 1).Tag = PermissionsCollection1

                            PermissionsCollection1 = New PermissonAssemblerInfo
                            trePermissions.Nodes(1).Nodes.Add("Delete " + KeyVP.Value.Permission + " objects")

                            trePNodeInd = trePermissions.Nodes(1).Nodes.Count
                            PermissionsCollection1.GUID = KeyVP.Value.GUID
                            PermissionsCollection1.Permissionactivity = 4
                            PermissionsCollection1.AppliesTo = KeyVP.Value.AppliesTo
                            PermissionsCollection1.Permission = "Delete " + KeyVP.Value.Permission + " objects"
                            trePermissions.Nodes(1).Nodes(trePNodeInd - 1).Tag = PermissionsCollection1

                        Case "General Permissions"

                            PermissionsCollection1 = New PermissonAssemblerInfo
                            ' Rows whose ValidAccesses is 48 are split into a top-level Read node
                            ' and a Write node, with activities 1 and 2. All other rows get one
                            ' top-level node with activity 101 and the permission name unchanged.
                            If Not KeyVP.Value.ValidAccesses = 48 Then
                                trePermissions.Nodes.Add(KeyVP.Value.Permission)

                                Dim trePNodeInd As Integer = trePermissions.Nodes.Count
                                PermissionsCollection1.GUID = KeyVP.Value.GUID
                                PermissionsCollection1.Permissionactivity = 101
                                PermissionsCollection1.AppliesTo = KeyVP.Value.AppliesTo
                                PermissionsCollection1.Permission = KeyVP.Value.Permission
                                PermissionsCollection1.PermissionType = "General Permissions"
                                PermissionsCollection1.ValidAccesses = KeyVP.Value.ValidAccesses
                                trePermissions.Nodes(trePNodeInd - 1).Tag = PermissionsCollection1
                            Else
                                trePermissions.Nodes.Add("Read " + KeyVP.Value.Permission)

                                Dim trePNodeInd As Integer = trePermissions.Nodes.Count
                                PermissionsCollection1.GUID = KeyVP.Value.GUID
                                PermissionsCollection1.PermissionType = "General Permissions"
                                PermissionsCollection1.Permissionactivity = 1
                                PermissionsCollection1.AppliesTo = KeyVP.Value.AppliesTo
                                PermissionsCollection1.ValidAccesses = KeyVP.Value.ValidAccesses
                                PermissionsCollection1.Permission = "Read " + KeyVP.Value.Permission
                                trePermissions.Nodes(trePNodeInd - 1).Tag = PermissionsCollection1

                                PermissionsCollection1 = New PermissonAssemblerInfo
                                trePermissions.Nodes.Add("Write " + KeyVP.Value.Permission)

                                trePNodeInd = trePermissions.Nodes.Count
                                PermissionsCollection1.GUID = KeyVP.Value.GUID
                                PermissionsCollection1.PermissionType = "General Permissions"
                                PermissionsCollection1.Permissionactivity = 2
                                PermissionsCollection1.AppliesTo = KeyVP.Value.AppliesTo
                                PermissionsCollection1.ValidAccesses = KeyVP.Value.ValidAccesses
                                PermissionsCollection1.Permission = "Write " + KeyVP.Value.Permission
                                trePermissions.Nodes(trePNodeInd - 1).Tag = PermissionsCollection1
                            End If
                    End Select
                Next
                PermissionsCollection1 = Nothing
            End If
        Catch ex As Exception
            WriteToLog("mFunctions", "TreeviewPermissionsLoad", ex.Message, 0, "", "")
        End Try
    End Function
#End Region

#End Region


End Module
End Namespace
