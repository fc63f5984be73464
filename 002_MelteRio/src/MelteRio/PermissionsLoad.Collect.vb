Imports System.DirectoryServices
Imports System.DirectoryServices.ActiveDirectory

Namespace MelteRio
Partial Public Class PermissionsLoad

    ''' <summary>
    ''' Fills the table of the rights of one category in the power search database, which the rights
    ''' step of the Power Search wizard lists: General Permissions into tblBasicPermissions (the
    ''' extended rights, property sets and validated writes of the forest's Extended-Rights
    ''' container, as an object's security tab lists them), Extended-Rights into tblExtended-Rights,
    ''' and Special(Advanced) Permissions into tblAdvanced (the attributes and classes of the schema).
    ''' A right is kept when it applies to one of ObjectsIncluded; the worker, when given, hears of
    ''' each of those object types in turn. The collection status of strReportID ends as D.
    ''' </summary>
    Public Function Collect(ByRef strSelectedPermissionType As String, ByRef strCollectionStatus As String, ByVal strDatabaseName As String, _
                            ByRef strReportID As String, ByRef lngWndHandle As Integer, ByVal blnRefreshData As Boolean, ByVal IsScheduleMode As Boolean, _
                            Optional ByRef BckWorker As System.ComponentModel.BackgroundWorker = Nothing) As Boolean
        Dim objConnection As Object = Nothing
        Dim objRecordset As Object = Nothing
        Dim objErrorInfo As Object = Nothing
        Dim strConfigurationDN As String = Nothing
        Dim strTableName As String
        Dim objResult As Object = Nothing
        Dim lstRights As New List(Of String())
        Try
            m_BackgroundWorker = BckWorker
            If Not ActiveDirectory.DirectoryFunctions.GetNamingContextDistinguishedName(m_DCName, m_ConnectAsUserName, m_ConnectAsPassword, "configurationNamingContext", strConfigurationDN, objErrorInfo) Then Return False
            ' Each right is read as {name, permission type, valid accesses, GUID, applies to}.
            Select Case strSelectedPermissionType
                Case "General Permissions"
                    strTableName = "tblBasicPermissions"
                    If Not GetBasicPermissions("CN=Extended-Rights," & strConfigurationDN, objResult, "(&(objectClass=controlAccessRight)(|(validAccesses=256)(validAccesses=48)(validAccesses=8)))") Then Return False
                    AddControlAccessRights(objResult, "General Permissions", lstRights)
                Case "Extended-Rights"
                    strTableName = "tblExtended-Rights"
                    If Not SearchContainer("CN=Extended-Rights," & strConfigurationDN, objResult, "Extended-Rights", "256", "(&(objectClass=controlAccessRight)(validAccesses=256))") Then Return False
                    AddControlAccessRights(objResult, "Extended-Rights", lstRights)
                Case "Special(Advanced) Permissions"
                    strTableName = "tblAdvanced"
                    If Not SearchContainer("CN=Schema," & strConfigurationDN, objResult, "Special(Advanced) Permissions", "0", "(|(objectClass=attributeSchema)(objectClass=classSchema))") Then Return False
                    AddSchemaObjects(objResult, lstRights)
                Case Else
                    Return False
            End Select

            If ActiveDirectory.AdHelper.OpenConnection(objConnection, strDatabaseName) Then
                objConnection.Execute("Delete * from [" & strTableName & "]", , ActiveDirectory.AdsConstants.adExecuteNoRecords)
                If ActiveDirectory.AdHelper.OpenRecordSet(objRecordset, "Select * from [" & strTableName & "] where 1=2", objConnection, ActiveDirectory.AdsConstants.CursorType.adOpenForwardOnly, ActiveDirectory.AdsConstants.LockType.adLockOptimistic) Then
                    For Each strObject As String In m_ObjectsIncluded
                        For Each strRight As String() In lstRights.FindAll(Function(r) r(4).Split(","c).Contains(strObject))
                            objRecordset.AddNew()
                            objRecordset("Permission Name") = strRight(0)
                            objRecordset("Permission Type") = strRight(1)
                            If strTableName <> "tblAdvanced" Then objRecordset("ValidAccesses") = CInt(strRight(2))
                            objRecordset("Object GUID") = strRight(3)
                            objRecordset("Applies To") = strRight(4)
                            objRecordset("Created") = Now
                            objRecordset("Modified") = Now
                            objRecordset.Update()
                            lstRights.Remove(strRight)
                        Next
                        If m_BackgroundWorker IsNot Nothing Then m_BackgroundWorker.ReportProgress(0)
                    Next
                    ActiveDirectory.AdHelper.CloseRecordset(objRecordset)
                    ActiveDirectory.AdHelper.SetReportCollectionStatus(m_DomainName, m_DCName, strReportID, strSelectedPermissionType, strDatabaseName, "D")
                    Collect = True
                End If
            End If
        Catch ex As Exception
            ActiveDirectory.AdHelper.WriteToLog(Err.Number, ex.Message, ModuleName, "Collect")
            Collect = False
        Finally
            ActiveDirectory.AdHelper.CloseRecordset(objRecordset)
            ActiveDirectory.AdHelper.CloseConnection(objConnection)
        End Try
    End Function

    ''' <summary>
    ''' The controlAccessRight entries found: the rights GUID in upper case without braces, as the
    ''' access rules give it; a property set applies to the object types that PropertySetAppliesTo
    ''' names, any other right to the classes of its appliesTo.
    ''' </summary>
    Private Sub AddControlAccessRights(ByVal colResults As SearchResultCollection, ByVal strPermissionType As String, ByRef lstRights As List(Of String()))
        Dim lstAppliesTo As List(Of String) = Nothing
        Dim strObjectTypes As String
        For Each objResult As SearchResult In colResults
            Dim strGuid As String = CStr(objResult.Properties("rightsGuid")(0)).ToUpper()
            Dim strValidAccesses As String = CStr(objResult.Properties("validAccesses")(0))
            strObjectTypes = String.Empty
            If strValidAccesses = "48" Then
                strObjectTypes = PropertySetAppliesTo(strGuid)
            ElseIf ExtendedRightAppliesTo(objResult, lstAppliesTo) Then
                GetApplicableObjectTypesForExtendedRights(lstAppliesTo, strObjectTypes)
            End If
            lstRights.Add(New String() {CStr(objResult.Properties("displayName")(0)), strPermissionType, strValidAccesses, strGuid, strObjectTypes})
        Next
    End Sub

    ''' <summary>
    ''' The schema's attributes (Property-Specific) and classes (Creation/Deletion-Specific), under
    ''' their schemaIDGUID; a class applies to the object types that may contain it, an attribute to
    ''' each of ObjectsIncluded.
    ''' </summary>
    Private Sub AddSchemaObjects(ByVal colResults As SearchResultCollection, ByRef lstRights As List(Of String()))
        Dim objContext As New DirectoryContext(DirectoryContextType.DirectoryServer, m_DCName, m_ConnectAsUserName, m_ConnectAsPassword)
        Dim strObjectTypes As String
        For Each objResult As SearchResult In colResults
            Dim strName As String = CStr(objResult.Properties("lDAPDisplayName")(0))
            ' Mono's DirectorySearcher gives the binary schemaIDGUID as text, so its bytes are read over LDAP.
            Dim strGuid As String = New Guid(Global.AdsSecurityDescriptor.ReadBinaryValue(m_DCName, CStr(objResult.Properties("distinguishedName")(0)), "schemaIDGUID", m_ConnectAsUserName, m_ConnectAsPassword)).ToString().ToUpper()
            If objResult.Properties("objectClass").Contains("classSchema") Then
                strObjectTypes = String.Empty
                GetApplicableObjectTypesForSchemaClass(ActiveDirectorySchemaClass.FindByName(objContext, strName), strObjectTypes)
                lstRights.Add(New String() {strName, "Creation/Deletion-Specific", "0", strGuid, strObjectTypes})
            Else
                lstRights.Add(New String() {strName, "Property-Specific", "0", strGuid, String.Join(",", m_ObjectsIncluded)})
            End If
        Next
    End Sub

End Class
End Namespace
