Namespace Reporting
Partial Module ReportFunctions

#Region "Lists"
    ''' <summary>
    ''' Case-insensitive; gives the index of the first item whose text matches, or -1.
    ''' </summary>
    Public Function IsItemPresentInList(ByRef SourceControl As Object, ByVal strItem As String, ByRef iPositionOfItemInList As Short) As Boolean
        Dim iCount As Short

        ' The index is reset before the search, so a miss always reports -1, whatever value the
        ' caller passed in.
        iPositionOfItemInList = -1
        ' SourceControl is late bound and only needs an Items collection with Count and Item; an
        ' empty list skips the loop and returns False.
        For iCount = 0 To SourceControl.Items.Count - 1
            ' Both sides are uppercased and each item is compared through ToString, so "users"
            ' matches an item shown as "Users".
            If UCase(SourceControl.Items.Item(iCount).ToString()) = UCase(strItem) Then
                iPositionOfItemInList = iCount
                Return True
            End If
        Next
        Return False
    End Function

    Public Function GetMonthNames() As Object
        ' An upper bound of 11 gives twelve slots, filled from MonthName(1) to MonthName(12) in
        ' the current culture, so January sits at index 0.
        Dim aMonthNames(11) As String
        Dim i As Short
        For i = 0 To 11
            aMonthNames(i) = MonthName(i + 1)
        Next
        ' The array comes back typed as Object, so callers must cast it to a String array
        ' themselves.
        Return aMonthNames
    End Function

    ' Sunday first, so index N is the day of chkdayN.
    Public Function GetWeekDayNames() As Object
        Dim aDayNames(6) As String
        Dim i As Short
        For i = 0 To 6
            ' Weekday numbers start at 1, hence i + 1; with Sunday as the first day, 1 gives
            ' Sunday and 7 gives Saturday. False asks for the full name, not the abbreviation.
            aDayNames(i) = WeekdayName(i + 1, False, FirstDayOfWeek.Sunday)
        Next
        Return aDayNames
    End Function
#End Region

#Region "Database helpers"
    ' Runs strSQL on objConnection with the values bound to its "?" placeholders in order.
    Friend Function ExecuteWithParameters(ByVal objConnection As Object, ByVal strSQL As String, ByVal ParamArray arrValues() As Object) As Object
        ' The command is created late bound by ADO ProgID and runs on whatever connection the
        ' caller opened; this function never opens or closes it.
        Dim oCmd As Object = CreateObject("ADODB.Command")
        oCmd.ActiveConnection = objConnection
        oCmd.CommandText = strSQL
        For iIndex As Integer = 0 To arrValues.Length - 1
            ' Parameters are positional, named p0, p1 and so on, so the order of arrValues must
            ' match the order of the "?" marks in strSQL. Every value is bound with the same type
            ' and a size of 255, whatever its .NET type.
            oCmd.Parameters.Append(oCmd.CreateParameter("p" & iIndex, 202, 1, 255, arrValues(iIndex)))
        Next
        ' Whatever Execute returns is handed back; for a SELECT the caller gets an open recordset
        ' and must close it, as IsCustomReportExists does.
        Return oCmd.Execute()
    End Function

    ''' <summary>
    ''' Probes for a column by selecting it with a condition that is never true. Names with spaces
    ''' must come bracketed. False when the column, the table or the file cannot be read.
    ''' </summary>
    Public Function FieldExists(ByVal strDBName As String, ByVal strTable As String, ByVal strField As String) As Boolean
        Dim objConnection As Object = Nothing
        Dim objRecordset As Object = Nothing

        ' The result starts False, so a connection that fails to open gives False.
        FieldExists = False
        If OpenConnection(objConnection, strDBName) Then
            ' The result is only whether the recordset opens; no row is read, since the condition
            ' matches none. strField and strTable are pasted into the SQL text unchanged.
            FieldExists = OpenRecordSet(objRecordset, "SELECT " & strField & " FROM " & strTable & " WHERE 1=2", objConnection, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockReadOnly, ReportConstants.CursorLocation.adUseServer, False)
            ' The recordset is closed whether or not it opened.
            CloseRecordset(objRecordset, True)
            CloseConnection(objConnection)
        End If
    End Function

    ''' <summary>
    ''' Sets strColName to varValue in every row of strTableName, or in the rows of strCondition
    ''' when one is given. Table and column names come bracketed.
    ''' </summary>
    Public Sub UpdateTableWithDefaultFieldValue(ByVal strDBName As String, ByVal strTableName As String, ByVal strColName As String, ByVal varValue As Object, Optional ByVal strCondition As String = "")
        Dim objConnection As Object = Nothing
        Dim strSQL As String

        Try
            If OpenConnection(objConnection, strDBName) Then
                ' The value goes in as a bound parameter, but the table and column names are
                ' pasted into the SQL text.
                strSQL = "UPDATE " & strTableName & " SET " & strColName & " = ?"
                ' A blank or all-space condition counts as none and updates every row. With
                ' "[Obsolete] = 0" the SQL becomes "UPDATE t SET c = ? WHERE [Obsolete] = 0".
                If Not String.IsNullOrEmpty(Trim(strCondition)) Then strSQL = strSQL & " WHERE " & strCondition
                ExecuteWithParameters(objConnection, strSQL, varValue)
                CloseConnection(objConnection)
            End If
        Catch ex As Exception
            StartupHelpers.WriteToLog("mFunctions", "UpdateTableWithDefaultFieldValue", ex.Message, 0, "", "")
            ' The connection is closed here as well, because an exception skips the close in the
            ' Try block.
            CloseConnection(objConnection)
        End Try
    End Sub

    ''' <summary>
    ''' A saved filter can be applied to a report when its query, built for the report's table,
    ''' runs on the report's database.
    ''' </summary>
    Public Function IsSavedFilterValid(ByVal strFilterName As String, ByVal ReportTypeValue As EVRENOManager60.Support.Common.ReportTypeEnum, ByVal strReportDBName As String, ByVal strReportTableName As String, ByVal strDomainName As String, ByVal strConnectionObjectID As String, ByVal strReportID As String) As Boolean
        Dim objFilterMGR As New SavedFilterManager
        Dim objConnection As Object = Nothing
        Dim objRecordset As Object = Nothing
        Dim strFilterSQL As String = String.Empty

        IsSavedFilterValid = False
        ' A blank filter name returns False without looking anything up.
        If String.IsNullOrEmpty(Trim(strFilterName)) Then Exit Function
        ' The application path and the report table name are set on the manager before
        ' GetSQLQueryOfFilter, which builds the query from them.
        objFilterMGR.SetInfo(SavedFilterManager.FilterProperty.FilterPropertyAppPath, EVRENOManager60.Support.Common.CurrentPath(""))
        objFilterMGR.SetInfo(SavedFilterManager.FilterProperty.FilterPropertyReportTableName, strReportTableName)
        ' The filter is looked up by report ID. strDomainName and strConnectionObjectID are not
        ' read anywhere in this function.
        If objFilterMGR.GetSQLQueryOfFilter(strFilterName, strReportID, SavedFilterManager.LookupField2.SavedFilterLookupFieldReportID, ReportTypeValue, strFilterSQL) Then
            If OpenConnection(objConnection, strReportDBName) Then
                ' The filter counts as valid when its SQL opens on the report database; no rows
                ' are read.
                IsSavedFilterValid = OpenRecordSet(objRecordset, strFilterSQL, objConnection, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockReadOnly, ReportConstants.CursorLocation.adUseServer, False)
                CloseRecordset(objRecordset, True)
                CloseConnection(objConnection)
            End If
        End If
        objFilterMGR = Nothing
    End Function
#End Region

#Region "Custom reports"
    ''' <summary>
    ''' intStep is not read. Items and columns are both cleared, so calling this again does not
    ''' stack duplicate columns.
    ''' </summary>
    Public Sub InitializeCustomReportsListView(ByRef objListView As ListView, ByVal intStep As Short)
        objListView.Items.Clear()
        objListView.Columns.Clear()
        objListView.HeaderStyle = ColumnHeaderStyle.Clickable
        objListView.View = View.Details
        objListView.FullRowSelect = True
        objListView.HideSelection = False
        objListView.MultiSelect = False
        ' The same 16-by-16 image list serves both views; the "report" and "warn" image keys used
        ' below are looked up in it.
        objListView.LargeImageList = MainForm.img16by16
        objListView.SmallImageList = MainForm.img16by16
        objListView.Columns.Add("Report Name")
        objListView.Columns.Add("Object")
        objListView.Columns.Add("Description")
        ' The three columns are 187, 120 and 267 pixels wide, 574 in all.
        objListView.Columns(0).Width = 187
        objListView.Columns(1).Width = 120
        objListView.Columns(2).Width = 267
    End Sub

    ''' <summary>
    ''' Fills the list with the non-obsolete custom reports sorted by name. The item key is the
    ''' lowercased "class name\report name"; the second column shows the AD object.
    ''' </summary>
    Public Function LoadCustomReportsFromDBEx(ByVal strDBName As String, ByRef objListView As ListView) As Boolean
        Dim adoConnection As Object = Nothing
        Dim adoRS As Object = Nothing
        Dim itmX As ListViewItem
        Dim strClassName As String
        Dim strReportName As String

        ' The result stays False unless the query opens, and it is True even when no rows come
        ' back. The list is not cleared here, so rows are appended to whatever it already holds.
        LoadCustomReportsFromDBEx = False
        Try
            If OpenConnection(adoConnection, strDBName) Then
                ' Obsolete reports are filtered out in SQL, and sorting is done by the database.
                If OpenRecordSet(adoRS, "SELECT [Custom Report Name], [Object Name], [Description] FROM tblCustomReportMain WHERE [Obsolete] = 0 ORDER BY [Custom Report Name]", adoConnection, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockReadOnly, ReportConstants.CursorLocation.adUseServer, True) Then
                    Do While Not adoRS.EOF
                        strReportName = CStr(adoRS("Custom Report Name").Value)
                        strClassName = CStr(adoRS("Object Name").Value)
                        ' For class "User" and report "Locked Accounts" the key is "user\locked
                        ' accounts"; the text is the report name and the image key is "report".
                        itmX = objListView.Items.Add(LCase(strClassName & "\" & strReportName), strReportName, "report")
                        itmX.SubItems.Add(GetObjectNameFromClassName(strClassName))
                        ' A null description is shown as an empty string.
                        itmX.SubItems.Add(CStr(IIf(IsDBNull(adoRS("Description").Value), String.Empty, adoRS("Description").Value)))
                        adoRS.MoveNext()
                    Loop
                    LoadCustomReportsFromDBEx = True
                    ' The recordset is closed only on the normal path; an exception skips this,
                    ' and the Catch closes just the connection.
                    CloseRecordset(adoRS, True)
                End If
                CloseConnection(adoConnection)
            End If
        Catch ex As Exception
            StartupHelpers.WriteToLog("mFunctions", "LoadCustomReportsFromDBEx", ex.Message, 0, "", "")
            CloseConnection(adoConnection)
        End Try
    End Function

    ''' <summary>
    ''' Shows a single placeholder row keyed "NoReport" in place of the reports.
    ''' </summary>
    Public Sub InvalidateCustomReportsListView(ByRef objListView As ListView, ByVal intStep As Short)
        ' Reusing the initializer clears the old items and columns first, so the placeholder is
        ' the only row.
        InitializeCustomReportsListView(objListView, intStep)
        objListView.Items.Add("NoReport", "No reports configured. Please click New to create a new Custom report.", "warn")
        ' The first column is widened to 487 pixels so the message fits; the other two shrink to
        ' 54 each, and the hidden header leaves a single-line notice.
        objListView.Columns(0).Width = 487
        objListView.Columns(1).Width = 54
        objListView.Columns(2).Width = 54
        objListView.HeaderStyle = ColumnHeaderStyle.None
        ' Index 0 is the placeholder, since the list was just cleared.
        objListView.Items(0).Selected = True
    End Sub

    Public Function IsCustomReportExists(ByVal strDBName As String, ByVal strReportName As String) As Boolean
        Dim adoConnection As Object = Nothing
        ' If the connection fails to open, this stays Nothing and the function returns False.
        Dim adoRS As Object

        IsCustomReportExists = False
        Try
            If OpenConnection(adoConnection, strDBName) Then
                ' The name is bound as a parameter and must match exactly, as the database
                ' compares it.
                adoRS = ExecuteWithParameters(adoConnection, "SELECT [Custom Report Name] FROM tblCustomReportMain WHERE [Custom Report Name] = ?", strReportName)
                ' Any returned row means the report exists; the row itself is not read.
                IsCustomReportExists = Not adoRS.EOF
                adoRS.Close()
                CloseConnection(adoConnection)
            End If
        Catch ex As Exception
            StartupHelpers.WriteToLog("mFunctions", "IsCustomReportExists", ex.Message, 0, "", "")
            CloseConnection(adoConnection)
        End Try
    End Function

    Public Sub SetCustomReportDescription(ByVal strDBName As String, ByVal strReportName As String, ByVal strDescription As String)
        Dim adoConnection As Object = Nothing

        Try
            If OpenConnection(adoConnection, strDBName) Then
                ' The values follow the order of the two "?" marks, description first and name
                ' second; an unknown name changes no row and raises no error.
                ExecuteWithParameters(adoConnection, "UPDATE tblCustomReportMain SET [Description] = ? WHERE [Custom Report Name] = ?", strDescription, strReportName)
                CloseConnection(adoConnection)
            End If
        Catch ex As Exception
            StartupHelpers.WriteToLog("mFunctions", "SetCustomReportDescription", ex.Message, 0, "", "")
            CloseConnection(adoConnection)
        End Try
    End Sub

    ''' <summary>
    ''' Stores the description, the query typed by the user and its scope for an existing custom
    ''' LDAP query.
    ''' </summary>
    Public Sub SetCustomQueryDescription(ByVal strDBName As String, ByVal strReportName As String, ByVal strDescription As String, ByVal strUserQuery As String, ByVal strScope As String, ByVal strOneLevel As String)
        Dim adoConnection As Object = Nothing

        Try
            If OpenConnection(adoConnection, strDBName) Then
                ' The two tables are updated by separate statements with no transaction, so a
                ' failure in the second leaves the first update in place.
                ExecuteWithParameters(adoConnection, "UPDATE tblCustomQueryMain SET [Description] = ? WHERE [Custom Query Name] = ?", strDescription, strReportName)
                ' The five values are bound in the order of the "?" marks, and strReportName is
                ' matched against Custom Query Name.
                ExecuteWithParameters(adoConnection, "UPDATE tblCustomQueryFieldsList SET [Description] = ?, [User Query] = ?, [Scope] = ?, [One level] = ? WHERE [Custom Query Name] = ?", strDescription, strUserQuery, strScope, strOneLevel, strReportName)
                CloseConnection(adoConnection)
            End If
        Catch ex As Exception
            StartupHelpers.WriteToLog("mFunctions", "SetCustomQueryDescription", ex.Message, 0, "", "")
            CloseConnection(adoConnection)
        End Try
    End Sub
#End Region

#Region "Domain controllers"
    ''' <summary>
    ''' Enumerates the domain controllers of the domain into tblDCList of EVRENOMain.lst; errors go
    ''' to its tblError.
    ''' </summary>
    Public Function GetAllDomainControllersInDomain(ByVal strDomainName As String) As Boolean
        Dim objADInfo As Object

        Try
            ' The support object is created late bound by ProgID, so a failure to create it lands
            ' in the Catch and returns False.
            objADInfo = CreateObject("EVRENO60Support.ADInfo")
            ' The log file is set before enumeration so the component knows where to write errors.
            objADInfo.ErrorLogFileName = EVRENOManager60.Support.Common.CurrentPath("EVRENOErrorLog.Log")
            objADInfo.EnumAllDomainControllersInDomain(strDomainName, EVRENOManager60.Support.Common.CurrentPath("EVRENOMain.lst"))
            objADInfo = Nothing
            ' True only means that no exception was raised; it says nothing about how many
            ' controllers were found.
            Return True
        Catch ex As Exception
            StartupHelpers.WriteToLog("mFunctions", "GetAllDomainControllersInDomain", ex.Message, 0, "", "")
            Return False
        End Try
    End Function
#End Region

#Region "Power search permissions"
    ''' <summary>
    ''' Collects the permissions of strPermissionType (for example "Extended-Rights") from the
    ''' domain controller into the power search database strDBNameWithPath. With blnShowForm the
    ''' permission dialog shows the progress. strDBName is not read.
    ''' </summary>
    Public Function LoadAppropriatePermissions(ByVal strDCName As String, ByVal strDomainName As String, ByVal strUserName As String, ByVal strPassWord As String, ByVal strPermissionType As String, ByRef strDBName As String, ByVal strDBNameWithPath As String, ByVal ControlHandle As Object, ByVal blnRefreshData As Boolean, ByVal blnShowForm As Boolean, ByVal blnIsScheduleMode As Boolean) As Boolean
        Dim frmLoad As EVRENO.frmPermissiondlg
        Dim objPermissionsManager As Object
        Dim strCollectionStatus As String = String.Empty
        ' The permission type doubles as the report ID on both paths.
        Dim strReportID As String = strPermissionType
        Dim intHandle As Integer

        LoadAppropriatePermissions = False
        Try
            ' The handle may arrive either as an IntPtr or as anything CInt can convert; it is
            ' used only on the non-dialog path.
            If TypeOf ControlHandle Is IntPtr Then
                intHandle = CType(ControlHandle, IntPtr).ToInt32
            Else
                intHandle = CInt(ControlHandle)
            End If
            ' With the dialog, the result is whether it closed with OK, and blnRefreshData,
            ' blnIsScheduleMode and the handle are not passed on.
            If blnShowForm Then
                frmLoad = New EVRENO.frmPermissiondlg
                frmLoad.mstrUserName = strUserName
                frmLoad.mstrPassword = strPassWord
                frmLoad.mstrDcName = strDCName
                frmLoad.mstrDomainName = strDomainName
                frmLoad.mstrSelectedPermission = strPermissionType
                frmLoad.mstrReportId = strReportID
                ' Only the file name of the database path reaches the dialog; the folder is
                ' dropped.
                frmLoad.mstrDatabaseName = System.IO.Path.GetFileName(strDBNameWithPath)
                frmLoad.mstrDescription = "Loading " & strPermissionType & " permissions from " & strDCName & ". Please wait..."
                LoadAppropriatePermissions = (frmLoad.ShowDialog() = DialogResult.OK)
                frmLoad.Dispose()
            Else
                objPermissionsManager = New EVRENOManager60.PermissionsLoad
                objPermissionsManager.ConnectAsUserName = strUserName
                objPermissionsManager.ConnectAsPassword = strPassWord
                objPermissionsManager.DCName = strDCName
                objPermissionsManager.DomainName = strDomainName
                ' The object list comes from shared module state, so it must be filled before this
                ' call.
                objPermissionsManager.ObjectsIncluded = ReportConstants.gArrObjectsIncluded
                objPermissionsManager.AppPath = EVRENOManager60.Support.Common.CurrentPath("")
                objPermissionsManager.AppInstallFolderPath = EVRENOManager60.Support.Common.CurrentPath("")
                ' The result is Collect's return value. strCollectionStatus is not read afterward.
                LoadAppropriatePermissions = objPermissionsManager.Collect(strPermissionType, strCollectionStatus, strReportID, System.IO.Path.GetFileName(strDBNameWithPath), intHandle, blnRefreshData, blnIsScheduleMode)
                objPermissionsManager = Nothing
            End If
        Catch ex As Exception
            ' An exception is logged and leaves the result False.
            StartupHelpers.WriteToLog("mFunctions", "LoadAppropriatePermissions", ex.Message, 0, "", "")
        End Try
    End Function

    ''' <summary>
    ''' Reads the rows of a permission table of the power search database, sorted by
    ''' strColumnName, into dicPermissions keyed by type and name. ValidAccesses is read only when
    ''' blnWithValidAccesses, as only some tables have it.
    ''' </summary>
    Public Sub OpenTableColumn(ByRef dicPermissions As Dictionary(Of String, EVRENOManager60.Support.PermissonAssemblerInfo), ByVal strColumnName As String, ByVal blnWithValidAccesses As Boolean, ByVal strDataBaseName As String, ByVal strTableName As String)
        Dim adoConnection As Object = Nothing
        Dim adoRS As Object = Nothing
        Dim objPermission As EVRENOManager60.Support.PermissonAssemblerInfo
        Dim strKey As String

        Try
            If OpenConnection(adoConnection, strDataBaseName) Then
                ' The table name is bracketed here but the sort column is not, so a column name
                ' with spaces must come already bracketed.
                If OpenRecordSet(adoRS, "SELECT * FROM [" & strTableName & "] ORDER BY " & strColumnName, adoConnection, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockReadOnly, ReportConstants.CursorLocation.adUseServer, False) Then
                    Do While Not adoRS.EOF
                        objPermission = New EVRENOManager60.Support.PermissonAssemblerInfo
                        ' Permission Name and Permission Type are not checked for null; a null
                        ' makes CStr throw, which ends the load in the Catch and keeps the entries
                        ' added so far.
                        objPermission.Permission = CStr(adoRS("Permission Name").Value)
                        objPermission.PermissionType = CStr(adoRS("Permission Type").Value)
                        objPermission.GUID = CStr(IIf(IsDBNull(adoRS("Object GUID").Value), String.Empty, adoRS("Object GUID").Value))
                        objPermission.AppliesTo = CStr(IIf(IsDBNull(adoRS("Applies To").Value), String.Empty, adoRS("Applies To").Value))
                        ' Null Object GUID and Applies To become empty strings, and a null
                        ' ValidAccesses becomes 0.
                        If blnWithValidAccesses Then objPermission.ValidAccesses = CInt(IIf(IsDBNull(adoRS("ValidAccesses").Value), 0, adoRS("ValidAccesses").Value))
                        ' A row of type "Extended-Rights" named "X" is keyed "Extended-Rights|X".
                        strKey = objPermission.PermissionType & "|" & objPermission.Permission
                        ' The first row for a key wins, and entries already in the caller's
                        ' dictionary are kept, so repeated calls only add new keys.
                        If Not dicPermissions.ContainsKey(strKey) Then dicPermissions.Add(strKey, objPermission)
                        adoRS.MoveNext()
                    Loop
                    CloseRecordset(adoRS, True)
                End If
                CloseConnection(adoConnection)
            End If
        Catch ex As Exception
            StartupHelpers.WriteToLog("mFunctions", "OpenTableColumn", ex.Message, 0, "", "")
            CloseConnection(adoConnection)
        End Try
    End Sub
#End Region

End Module
End Namespace
