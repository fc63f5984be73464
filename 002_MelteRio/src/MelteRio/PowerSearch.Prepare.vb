Imports System.ComponentModel
Imports System.DirectoryServices
Imports System.Security.AccessControl

Namespace MelteRio
Partial Public Class PowerSearch

    ''' <summary>
    ''' The collection that ProgressDialog2 runs on its worker (CallBackProcedureName). It searches
    ''' the objects of the chosen classes in the search's scope, reads the access rules of each, keeps
    ''' those that match the chosen rights, ACE types and accounts, and writes them as rows of the
    ''' report table. The status row of the table ends as D, or E after an error; a cancel leaves C.
    ''' </summary>
    Public Sub PrepareReport(ByRef bckWorker As BackgroundWorker)
        Dim objConnection As Object = Nothing
        Dim objDataCommand As Object = Nothing
        Dim objErrorInfo As Object = Nothing
        Dim lstObjects As List(Of String)
        Dim lstBases As New List(Of KeyValuePair(Of String, SearchScope))
        Dim strDomainDN As String = Nothing
        Dim objSearchRoot As DirectoryEntry = Nothing
        Dim colResults As SearchResultCollection
        Dim intIndex As Integer
        Try
            BGWarkadd = bckWorker
            ' The list is copied, so the default classes added below never change the list held in
            ' the search info.
            lstObjects = New List(Of String)(CType(mobjSearchInfo.ObjTOSearch, List(Of String)))
            mProcessInfo = New ProcessDetailInfo
            DirectoryUtilities.GetProcessInfo("Collecting data...", "Searching " & mstrDomainName, False, mProcessInfo, 0)
            DirectoryUtilities.UpdateBackGroundWorker(BGWarkadd, mProcessInfo, 0)
            ' The delegation wizard delegates on containers, so a common tasks search without chosen
            ' objects looks at those, as the built-in delegation search does.
            If lstObjects.Count = 0 AndAlso mblnIsCommonTasks Then lstObjects.AddRange(New String() {"OrganizationalUnit", "Domain", "Container"})
            ' The scope text is compared case-insensitively. Each selected container becomes one
            ' search base: IncludeSubContainers picks a subtree search, otherwise only its direct
            ' children. Any other scope searches the whole domain naming context. If that lookup
            ' fails, lstBases stays empty, no object is searched, and the status still ends as D.
            If String.Compare(mobjSearchInfo.SearchScope, "Selected container", True) = 0 Then
                For Each objContainer As Object In mobjSearchInfo.SelectedContainerInfo
                    lstBases.Add(New KeyValuePair(Of String, SearchScope)(objContainer.DistinguishedName, If(objContainer.IncludeSubContainers, SearchScope.Subtree, SearchScope.OneLevel)))
                Next
            ElseIf DirectoryFunctions.GetNamingContextDistinguishedName(mstrDCName, mstrUserAccountName, mstrUserPassword, "defaultNamingContext", strDomainDN, objErrorInfo) Then
                lstBases.Add(New KeyValuePair(Of String, SearchScope)(strDomainDN, SearchScope.Subtree))
            End If

            ' AndAlso stops at the first false test, so with no object classes no connection is
            ' opened and no rows are written. The 1=2 condition opens an empty recordset with the
            ' table's columns, used only to append rows.
            If lstObjects.Count > 0 AndAlso DirectoryUtilities.OpenConnection(objConnection, mstrDataBasePath) AndAlso _
               DirectoryUtilities.OpenRecordSet(objDataCommand, "Select * from [" & mstrTableName & "] where 1=2", objConnection, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockOptimistic) Then
                ' The filters of all chosen classes are joined with "|" into one filter, so each
                ' base needs a single search.
                Dim strFilter As String = DirectoryUtilities.ConstructCombinedFilter(String.Join("|", DirectoryUtilities.GetFilterForObjects(lstObjects).Values))
                For Each objBase As KeyValuePair(Of String, SearchScope) In lstBases
                    ' Cancellation is checked before each base and before each object, so a cancel
                    ' leaves both loops at once.
                    If mblnIsCancelled Then Exit For
                    ' A base that cannot be bound is skipped without a log entry here.
                    If Not DirectoryUtilities.OpenDirectoryEntryObject(DirectoryUtilities.GetPathForDN(mstrDCName, objBase.Key), mstrUserAccountName, mstrUserPassword, AuthenticationTypes.Secure, objSearchRoot) Then Continue For
                    ' Only the four attributes that CollectObject reads are requested, and each
                    ' base uses its own search scope.
                    colResults = DirectoryUtilities.SearchTheDirectory(objSearchRoot, strFilter, 1000, TimeSpan.FromSeconds(60), New String() {"name", "distinguishedName", "canonicalName", "objectClass"}, Nothing, objBase.Value)
                    If colResults Is Nothing Then Continue For
                    intIndex = 0
                    For Each objResult As SearchResult In colResults
                        If mblnIsCancelled Then Exit For
                        ' The index is raised before the progress update, so the last object
                        ' reports intIndex equal to colResults.Count; for example, the 3rd of 12
                        ' results passes 3 and 12.
                        intIndex += 1
                        DirectoryUtilities.GetProcessInfo("Collecting data...", "Processing: " & CStr(objResult.Properties("name")(0)), False, mProcessInfo, colResults.Count)
                        DirectoryUtilities.UpdateBackGroundWorker(BGWarkadd, mProcessInfo, DirectoryUtilities.Percentage(colResults.Count, intIndex))
                        CollectObject(objResult, objDataCommand)
                    Next
                    colResults.Dispose()
                Next
            End If
            ' An exception skips this line and the Catch writes E instead.
            If Not mblnIsCancelled Then
                DirectoryUtilities.SetReportCollectionStatusForPowerSearch(mstrDomainName, mstrDCName, mstrDataBasePath, mstrTableName, "D")
            End If
        Catch ex As Exception
            DirectoryUtilities.WriteToLog(Err.Number, ex.Message, ms_C_CONST_MODULENAME_CONST, "PrepareReport")
            DirectoryUtilities.SetReportCollectionStatusForPowerSearch(mstrDomainName, mstrDCName, mstrDataBasePath, mstrTableName, "E")
        Finally
            ' Finally closes the recordset and connection whether the collection finished, was
            ' cancelled or failed.
            DirectoryUtilities.CloseRecordset(objDataCommand)
            DirectoryUtilities.CloseConnection(objConnection)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the rows of one object: its rules are checked against each chosen rights category
    ''' with the check of the search's permission type, or, for common tasks, added up per account
    ''' into the delegated tasks that they grant.
    ''' </summary>
    Private Sub CollectObject(ByVal objResult As SearchResult, ByVal objDataCommand As Object)
        Dim strName As String = CStr(objResult.Properties("name")(0))
        ' The last objectClass value is the most derived class; for example, top, person,
        ' organizationalPerson, user gives user.
        Dim strClass As String = DirectoryUtilities.GetStandardizedObjectClassNamesAsDefinedPreviously(CStr(objResult.Properties("objectClass")(objResult.Properties("objectClass").Count - 1)))
        Dim strFqdn As String = CStr(objResult.Properties("distinguishedName")(0))
        Dim objRules As AuthorizationRuleCollection
        Dim lstReports As List(Of SingleObjectReport) = Nothing
        ' The canonical name replaces the distinguished name only when the search returned one.
        If objResult.Properties("canonicalName").Count > 0 Then strFqdn = CStr(objResult.Properties("canonicalName")(0))
        objRules = GetRules(objResult.GetDirectoryEntry())
        ' An object whose access rules cannot be read produces no rows.
        If objRules Is Nothing Then Exit Sub

        ' For common tasks the rules are summed per account into delegated tasks, and each entry's
        ' mask is decoded before writing. Exit Sub keeps the per-category checks below from
        ' running.
        If mblnIsCommonTasks Then
            Dim dicDelegatedTask As New Dictionary(Of String, AccountAccessEntry)
            GeneralPermissionDelegatedCheck(strClass, objRules, dicDelegatedTask)
            Dim lstEntries As New List(Of AccountAccessEntry)(dicDelegatedTask.Values)
            For Each objEntry As AccountAccessEntry In lstEntries
                DirectoryUtilities.InterpretDelegatedAccessMask(objEntry)
            Next
            mFillDataToDDBDeligated(lstEntries, strName, strClass, strFqdn, objDataCommand)
            Exit Sub
        End If

        Dim objWholeReports As New SingleObjectWholeReports
        ' One check runs per selected permission category, picked by the search's permission type.
        ' For Special(Advanced) Permissions, the category's own PermissionType chooses the
        ' property or the create/delete check.
        For Each objPermissionDetails As Object In mobjSelectedPermissions
            Select Case mstrPermissionType
                Case "General Permissions"
                    lstReports = CheckBasicPermissions(objPermissionDetails, objRules, strClass)
                Case "Special Permissions"
                    lstReports = GeneralPermissionCheck(objPermissionDetails, objRules)
                Case "Extended-Rights"
                    lstReports = ExtendedRightCheck(objPermissionDetails, objRules, strClass, strClass)
                Case "Special(Advanced) Permissions"
                    If objPermissionDetails.PermissionType = "Property-Specific" Then
                        lstReports = PropertyPermissionCheck(objPermissionDetails, objRules, strClass, strClass)
                    Else
                        lstReports = CreateDeletePermissionCheck(objPermissionDetails, objRules, strClass, strClass)
                    End If
            End Select
            ' The key is the current count as text ("0", "1", …), so keys stay unique and follow
            ' the order of the categories.
            If lstReports IsNot Nothing Then objWholeReports.ObjectWholeReport.Add(CStr(objWholeReports.ObjectWholeReport.Count), lstReports)
            ' The reset keeps a permission type that matches no Case from adding the previous
            ' category's list again.
            lstReports = Nothing
        Next
        ' The reports of all categories are written together, once per object.
        mFillDataToDDB(objWholeReports, strName, strClass, strFqdn, objDataCommand)
    End Sub

End Class
End Namespace
