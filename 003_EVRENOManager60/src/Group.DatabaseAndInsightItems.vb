' Creates and names the group report database and builds the SQL behind the group insight counts.
' CheckDB creates the database file and its group tables only when the file is missing. GetDbName
' resolves the file name once, caches it in _databaseName and joins it to _appPath. The count
' queries call GetDbName to read stored parameters and to build date-range queries. Insight items
' are identified throughout by their "GroupInsightReportItemN" names, which
' GetInsightReportItemNames pairs with display captions.
Imports System.IO.Path
Imports Microsoft.VisualBasic.FileSystem
Imports EvrenoReporting
Imports EVRENOManager60.Support.Common

Partial Public Class Group

    ''' <summary>
    ''' Check if the requested database exists, and create it with its tables if not
    ''' </summary>
    ''' <param name="strDBName">Database file name</param>
    ''' <returns>True on success, false on failure</returns>
    Public Function CheckDB(ByVal strDBName As String) As Boolean

        ' Any runtime error jumps to ERR_HANDLER, which sets bResult to False and resumes at
        ' ERR_RESULT, so the connection is still closed and False is returned.
        On Error GoTo ERR_HANDLER
        Dim bResult As Boolean
        ' This is a late-bound Object, so the execute calls below are resolved at run time. It
        ' stays Nothing unless OpenConnection assigns it, and ERR_RESULT checks for that before
        ' closing.
        Dim adoConnection As Object = Nothing
        ' This is set to True first so the early exit on the next line reports success when the
        ' file already exists.
        CheckDB = True

        ' Dir returns the matching file name or an empty string, and the attribute mask lets
        ' hidden, read-only and system files match as well as normal ones. A non-zero length
        ' converts to True, so an existing file returns True at once and its tables are left as
        ' they are.
        If Len(Trim(Dir(strDBName, FileAttribute.Hidden Or FileAttribute.ReadOnly Or FileAttribute.System))) Then Exit Function

        ' From here the result stays False until every statement below has run.
        bResult = False
        CheckDB = False
        ' If the file cannot be created, the function returns False before any connection is
        ' opened.
        If ReportDatabaseUtilities.CreateMDB(strDBName) = False Then Exit Function

        'open connection
        If ReportDatabaseUtilities.OpenConnection(adoConnection, strDBName) Then

            ' Each DDL statement passes adExecuteNoRecords because it returns no rows. Every table
            ' from tblGroupGeneral to tblGroupAuditing starts with the same seven columns (domain,
            ' host, target host, object name, GUID, SID and FQDN), which the insight queries
            ' filter on.
            adoConnection.execute("Create table [tblGroupGeneral] ([DomainName] Text(25), [HostName] Text(255), [TargetHostName] Text(255), [Object Name] Text(255), [Object GUID] Text(255), [Object SID] Text(255), [Fully qualified domain name of object] Text(255),[Distinguished Name] Memo, [Group Name (pre-Windows 2000)] Text(255),[Description] Memo,[E-mail] Text(255),[Group Scope] Text(50),[Group Type] Text(64),[Notes] Memo)", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
            ' tblGroupMembers and tblSecurityGroupMembers hold similar member columns in a
            ' different order: Member Type comes after Member FQDN here and before Member GUID in
            ' the next table. The pre-Windows 2000 column is Text(20) here and Text(255) there.
            adoConnection.execute("Create table [tblGroupMembers] ([DomainName] Text(25), [HostName] Text(255), [TargetHostName] Text(255),[Object Name] Text(255), [Object GUID] Text(255), [Object SID] Text(255), [Fully qualified domain name of object] Text(255), [Members] Text(255), [Member GUID] Text(255), [Member SID] Text(255), [Member FQDN] Text(255), [Member Type] Text(255), [Member logon name] Text(255), [Member logon name (pre-Windows 2000)] Text(20), [Member Initials] Text(6), [Sub-group members] Text(255))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
            ' Besides the member columns, this table records whether the membership is direct and
            ' through which group and hierarchy it comes.
            adoConnection.execute("Create table [tblSecurityGroupMembers] ([DomainName] Text(25), [HostName] Text(255), [TargetHostName] Text(255),[Object Name] Text(255),[Object GUID] Text(255), [Object SID] Text(255), [Fully qualified domain name of object] Text(255), [Members] Text(255), [Member Type] Text(255), [Member GUID] Text(255), [Member SID] Text(255), [Member FQDN] Text(255), [Member logon name] Text(255), [Member name (pre-Windows 2000)] Text(255), [Member Initials] Text(6), [Sub-group members] Text(255),[Is Direct Member] Text(5),[Membership Group Hierarchy] Memo,[Membership Group] Text(255))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
            adoConnection.execute("Create table [tblGroupMemberOf] ([DomainName] Text(25), [HostName] Text(255),[TargetHostName] Text(255), [Object Name] Text(255), [Object GUID] Text(255), [Object SID] Text(255), [Fully qualified domain name of object] Text(255), [Member Of] Text(255), [Membership Group GUID] Text(255), [Membership Group SID] Text(255), [Membership Group FQDN] Text(255))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
            adoConnection.execute("Create table [tblGroupManagedBy] ([DomainName] Text(25), [HostName] Text(255),[TargetHostName] Text(255), [Object Name] Text(255), [Object GUID] Text(255), [Object SID] Text(255), [Fully qualified domain name of object] Text(255), [Managed By] Text(255))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
            adoConnection.execute("Create table [tblGroupObject] ([DomainName] Text(25), [HostName] Text(255),[TargetHostName] Text(255), [Object Name] Text(255), [Object GUID] Text(255), [Object SID] Text(255), [Fully qualified domain name of object] Text(255), [Object class] Text(100), [Created] Date, [Modified] Date, [Original USN] Text(100), [Current USN] Text(100))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
            ' tblGroupSecurity and tblGroupAuditing, on the next line, have identical column sets.
            adoConnection.execute("Create table [tblGroupSecurity] ([DomainName] Text(25), [HostName] Text(255), [TargetHostName] Text(255), [Object Name] Text(255), [Object GUID] Text(255), [Object SID] Text(255), [Fully qualified domain name of object] Text(255), [Owner] Text(255), [Name] Text(255), [Type] Text(25), [Permissions] Text(255), [Inherited] Text(6), [Apply To] Text(50))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
            adoConnection.execute("Create table [tblGroupAuditing] ([DomainName] Text(25), [HostName] Text(255), [TargetHostName] Text(255), [Object Name] Text(255), [Object GUID] Text(255), [Object SID] Text(255), [Fully qualified domain name of object] Text(255), [Owner] Text(255), [Name] Text(255), [Type] Text(25), [Permissions] Text(255), [Inherited] Text(6), [Apply To] Text(50))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
            ' Each property of a report is stored as its own row, with text, date and numeric
            ' value columns; BuildInsightPropertyQuery reads only the name and text value.
            adoConnection.execute("Create table [tblGroupInsight] ([DomainName] Text(25), [HostName] Text(255),[TargetHostName] Text(255), [Report ID] Text(55), [Report Name] Text(100), [Property Name] Text(255), [Property ValueText] Text(255), [Property ValueDate] Date, [Property ValueNumeric] Integer)", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
            ' This table has no HostName column, so its parameters are kept per domain and report
            ' ID only.
            adoConnection.execute("Create table [tblInsightParameters] ([DomainName] Text(25), [Report ID] Text(55), [Parameter Name] Text(25), [Parameter Type] Integer, [Parameter Value] Text(100))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
            ' This table has no FQDN column, so the date-range count for item 14 uses [Deleted] as
            ' the date and [Object GUID] as the key.
            adoConnection.execute("Create table [tblGroupDeletedObjects] ([DomainName] Text(25), [HostName] Text(255),[TargetHostName] Text(255), [Object Name] Text(255), [Object GUID] Text(255), [Object SID] Text(255), [Created] Date, [Deleted] Date, [Last known parent] Memo)", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
            ' This runs on the same open connection before bResult is set, so an error here also
            ' makes CheckDB return False.
            ReportDatabaseUtilities.CreateDefaultTables(adoConnection)
            ' Reached only when every statement above ran without error, since any error jumps to
            ' ERR_HANDLER first.
            bResult = True

        End If
ERR_RESULT:
        ' Both the success and error paths pass through here, so the connection is closed
        ' whichever way the method ends.
        If adoConnection IsNot Nothing Then ReportDatabaseUtilities.CloseConnection(adoConnection)
        ' This replaces the True set at entry; only the existing-file exit keeps that value.
        CheckDB = bResult
        Exit Function
ERR_HANDLER:
        bResult = False
        ' Resume clears the error state and continues at the cleanup label instead of leaving the
        ' function with an open connection.
        Resume ERR_RESULT
    End Function

    ''' <summary>
    ''' Return the database file name for Group object
    ''' </summary>
    ''' <returns>Returns database path on success, string empty in failure</returns>
    Public Function GetDbName() As String
        ' The name is resolved lazily. While _databaseName is empty or blank,
        ' GetReportDatabaseName is asked again using the host, the report type and the log source,
        ' and a non-empty answer is cached for later calls.
        Dim strDbName As String = ""

        If ReportDatabaseUtilities.ISEmpty(Trim(_databaseName)) Then
            ReportDatabaseUtilities.GetReportDatabaseName(_hostName, ReportType, LogSourceName, String.Empty, strDbName)
            _databaseName = strDbName
        End If
        ' Path.Combine joins the folder and the file name, so "Reports" and "g.mdb" give
        ' "Reports\g.mdb". A rooted _databaseName is returned unchanged, and an empty name yields
        ' _appPath alone.
        GetDbName = Combine(_appPath, _databaseName)

    End Function

    ''' <summary>
    ''' Maps a built-in filter ID to the report ID whose data it filters. For example,
    ''' "AuditFailure" sets "GroupReport7" and returns True, while an unknown ID leaves an empty
    ''' string and returns False.
    ''' </summary>
    Public Function GetReportIDForBuiltinFilter(ByVal strFilterID As String, _
                                               ByRef strReportIDForFilter As String) As Boolean
        Dim bSuccess As Boolean

        ' The output is cleared first, so a failed lookup never hands back an earlier report ID.
        strReportIDForFilter = String.Empty
        bSuccess = True

        Select Case strFilterID
            Case "SecurityFullControl"
                strReportIDForFilter = "GroupReport6"
            Case "AuditSuccess", "AuditFailure"
                strReportIDForFilter = "GroupReport7"
            Case "NoMembers"
                strReportIDForFilter = "GroupReport2"
            Case Else
                bSuccess = False
        End Select

        Return bSuccess

    End Function

    ''' <summary>
    ''' Fills strTabNames with the tabs an insight item reads. Returns False and leaves
    ''' strTabNames as Nothing for unknown names, and also for GroupInsightReportItem1, whose count
    ''' query needs no tab.
    ''' </summary>
    Private Function SetInsightItemColumns(ByVal strItemName As String, _
                                                ByRef strTabNames As Object) As Boolean

        If IsNothing(strTabNames) = False Then
            ' Clear the array first so an unmatched name cannot hand back tabs from an earlier
            ' call.
            strTabNames = Nothing
        End If
        ' Every matched case leaves True; only Case Else changes the result.
        Dim bResult As Boolean = True

        Select Case strItemName
            Case "GroupInsightReportItem2", "GroupInsightReportItem3"
                'GroupInsightReportItem2    - (Number of recently created Groups)
                'GroupInsightReportItem3    - (Number of recently modified Groups)
                ReDim strTabNames(0)
                strTabNames(0) = "Object"
            Case "GroupInsightReportItem4"
                'GroupInsightReportItem4    - (Number of Groups that have no members)
                ReDim strTabNames(1)
                strTabNames(0) = "Members"
                strTabNames(1) = "Object"
            Case "GroupInsightReportItem5", "GroupInsightReportItem6"
                'GroupInsightReportItem5    - (Number of Groups that have more than N members)
                'GroupInsightReportItem6    - (Number of Groups that have less than N members)
                ReDim strTabNames(0)
                strTabNames(0) = "Members"
            Case "GroupInsightReportItem7"
                'GroupInsightReportItem7    - (Number of Groups that are not a member of any other group)
                ReDim strTabNames(1)
                strTabNames(0) = "Member Of"
                strTabNames(1) = "General"
            Case "GroupInsightReportItem8"
                'GroupInsightReportItem8    - (Number of Groups that are member of more than N groups)
                ReDim strTabNames(0)
                strTabNames(0) = "Member Of"
            Case "GroupInsightReportItem9", "GroupInsightReportItem10", _
               "GroupInsightReportItem11", "GroupInsightReportItem12", "GroupInsightReportItem13"
                'GroupInsightReportItem9    - (Number of Universal groups)
                'GroupInsightReportItem10   - (Number of Global groups)
                'GroupInsightReportItem11   - (Number of Domain local groups)
                'GroupInsightReportItem12   - (Number of Distribution groups)
                'GroupInsightReportItem13   - (Number of Security groups)
                ReDim strTabNames(0)
                strTabNames(0) = "General"
            ' Item 14 reads the deleted-objects tab, matching its date-range count on [Deleted].
            Case "GroupInsightReportItem14"
                ReDim strTabNames(0)
                strTabNames(0) = "Deleted Objects"
            Case Else
                bResult = False
        End Select

        Return bResult

    End Function
    ''' <summary>
    ''' Return insight report item names
    ''' </summary>
    ''' <returns>Insight report item name list</returns>
    ''' <remarks>Each array member contains Item caption and item name separated with a ; character</remarks>
    Public Function GetInsightReportItemNames() As String()
        ' The array has 14 slots, indexes 0 to 13, one per insight item. The order is the display
        ' order, not the numeric order: item 14 is fourth, next to the other recent-change items.
        Dim strItems(13) As String

        'check if builtin object bases report
        If ReportType <> ReportTypeEnum.ReportTypeObjectBasedBuiltinReport Then
            ' Non-built-in reports show counts, so their captions begin "Number of"; the built-in
            ' object-based branch below drops that prefix from every caption except item 1's.
            strItems(0) = "Total number of Groups;GroupInsightReportItem1"

            strItems(1) = "Number of recently created Groups;GroupInsightReportItem2"

            strItems(2) = "Number of recently modified Groups;GroupInsightReportItem3"

            strItems(3) = "Number of recently deleted Groups;GroupInsightReportItem14"

            strItems(4) = "Number of Groups that have no members;GroupInsightReportItem4"

            strItems(5) = "Number of Groups that have more than N members;GroupInsightReportItem5"

            strItems(6) = "Number of Groups that have less than N members;GroupInsightReportItem6"

            strItems(7) = "Number of Groups that are not a member of any other group;GroupInsightReportItem7"

            strItems(8) = "Number of Groups that are member of more than N groups;GroupInsightReportItem8"

            strItems(9) = "Number of Universal groups;GroupInsightReportItem9"

            strItems(10) = "Number of Global groups;GroupInsightReportItem10"

            strItems(11) = "Number of Domain local groups;GroupInsightReportItem11"

            strItems(12) = "Number of Distribution groups;GroupInsightReportItem12"

            strItems(13) = "Number of Security groups;GroupInsightReportItem13"
        Else
            strItems(0) = "Total number of Groups;GroupInsightReportItem1"

            strItems(1) = "Recently created Groups;GroupInsightReportItem2"

            strItems(2) = "Recently modified Groups;GroupInsightReportItem3"

            strItems(3) = "Recently deleted Groups;GroupInsightReportItem14"

            strItems(4) = "Groups that have no members;GroupInsightReportItem4"

            strItems(5) = "Groups that have more than N members;GroupInsightReportItem5"

            strItems(6) = "Groups that have less than N members;GroupInsightReportItem6"

            strItems(7) = "Groups that are not a member of any other group;GroupInsightReportItem7"

            strItems(8) = "Groups that are member of more than N groups;GroupInsightReportItem8"

            strItems(9) = "Universal groups;GroupInsightReportItem9"

            strItems(10) = "Global groups;GroupInsightReportItem10"

            strItems(11) = "Domain local groups;GroupInsightReportItem11"

            strItems(12) = "Distribution groups;GroupInsightReportItem12"

            strItems(13) = "Security groups;GroupInsightReportItem13"
        End If
        ' Each entry splits at the semicolon into a caption and an item name. For example, "Global
        ' groups;GroupInsightReportItem10" gives the caption "Global groups" and the name
        ' "GroupInsightReportItem10".
        GetInsightReportItemNames = CType(Microsoft.VisualBasic.Compatibility.VB6.Support.CopyArray(strItems), String())

    End Function

    ''' <summary>
    ''' Builds the SQL that counts one insight item for a domain and host. Items 2, 3 and 14 take a
    ''' finished query from GetSQLObjectCountQueryForDateRangeInsightReport. The other items are
    ''' assembled here from strSelect and strWhere. An unknown item name returns an empty string.
    ''' </summary>
    Private Function BuildInsightCountQuery(ByVal strReportItemName As String, _
                                                    ByVal strDomainName As String, _
                                                    ByVal strHostName As String, _
                                                    ByVal strClassName As String, _
                                                    ByRef varPrimaryReportIDs As Object) As String

        Dim strWhere As String = ""
        Dim strJOIN As String = ""
        Dim strOrderBy As String = ""
        Dim strReturn As String = ""
        Dim strSelect As String = ""
        Dim strTableName() As String = Nothing
        Dim nRelativeMonth As Short
        Dim vParamValue As Object = Nothing

        ' CollectTableNames fills strTableName from the report IDs. Every item except item 1 reads
        ' strTableName(0), so those items need varPrimaryReportIDs to be set.
        If IsNothing(varPrimaryReportIDs) = False Then
            CollectTableNames(varPrimaryReportIDs, strTableName)
        End If
        Select Case strReportItemName

            Case "GroupInsightReportItem1"

                ' Item 1 is the only item that reads tblADEnum instead of a report table, counting
                ' its rows by class name and host.
                strSelect = "SELECT COUNT(*) AS CountofItems FROM [tblADEnum]"
                ' The filter is by host only, with no domain condition.
                strWhere = " WHERE [ClassName] = " & ReportDatabaseUtilities.Quotes(strClassName) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHostName)

            Case "GroupInsightReportItem2"
                ' Items 2 and 3 differ only in the date column passed, [Created] or [Modified];
                ' the FQDN column is the object key for both.
                strReturn = ReportDatabaseUtilities.GetSQLObjectCountQueryForDateRangeInsightReport(GetDbName, strTableName(0), strReportItemName, strDomainName, _
                                                      strHostName, "[Created]", "[Fully qualified domain name of object]")

            Case "GroupInsightReportItem3"

                strReturn = ReportDatabaseUtilities.GetSQLObjectCountQueryForDateRangeInsightReport(GetDbName, strTableName(0), strReportItemName, strDomainName, _
                                                      strHostName, "[Modified]", "[Fully qualified domain name of object]")


            Case "GroupInsightReportItem4"

                ' Each matching row is counted, so a group adds one to the total for each row it
                ' has with an empty or Null [Members].
                strSelect = "SELECT COUNT(*) AS CountofItems " & "FROM " & strTableName(0)

                strWhere = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomainName) & " AND [HostName] = " & _
                                ReportDatabaseUtilities.Quotes(strHostName) & " AND ([Members] = '' OR [Members] IS NULL)"

            Case "GroupInsightReportItem5"
                ' This reads the stored "N" for this item and domain into vParamValue, which is
                ' then written straight into the HAVING clause below.
                ReportDatabaseUtilities.GetInsightReportItemParamValueFromDB(GetDbName(), strReportItemName, strDomainName, "N", _
                                                       nRelativeMonth, vParamValue)

                ' The inner SELECT groups non-empty member rows by FQDN and keeps groups above N;
                ' the outer COUNT counts those groups. The closing parenthesis at the end of
                ' strWhere ends the subquery. For example, with N = 5, a group with 3 members and
                ' one with 7 give a count of 1.
                strSelect = "SELECT COUNT(*) AS CountOfItems " & "FROM (SELECT [Fully qualified domain name of object]" & " FROM " & strTableName(0)

                strWhere = " WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomainName) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHostName) & _
                                        " AND [Members] <> '' GROUP BY [Fully qualified domain name of object] " & _
                                        "HAVING COUNT([Members]) > " & vParamValue & ")"

            Case "GroupInsightReportItem6"
                ReportDatabaseUtilities.GetInsightReportItemParamValueFromDB(GetDbName(), strReportItemName, strDomainName, "N", _
                                                       nRelativeMonth, vParamValue)

                strSelect = "SELECT COUNT(*) AS CountOfItems" & " FROM (SELECT [Fully qualified domain name of object]" & " FROM  " & strTableName(0)

                ' Rows with an empty [Members] are filtered out before grouping, so a group with
                ' no members never reaches the "< N" test and is not counted here.
                strWhere = " WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomainName) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHostName) & _
                            " AND [Members] <> '' GROUP BY [Fully qualified domain name of object] " & _
                            "HAVING COUNT([Members]) < " & vParamValue & ")"

            Case "GroupInsightReportItem7"

                strSelect = "SELECT COUNT(*) AS CountofItems " & "FROM " & strTableName(0)

                ' Empty or Null [Member Of] rows stand for groups that belong to no other group;
                ' as with item 4, rows are counted, not distinct groups.
                strWhere = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomainName) & " AND [HostName] = " & _
                                ReportDatabaseUtilities.Quotes(strHostName) & " AND ([Member Of] = '' OR [Member Of] IS NULL)"

            Case "GroupInsightReportItem8"
                ReportDatabaseUtilities.GetInsightReportItemParamValueFromDB(GetDbName(), strReportItemName, strDomainName, "N", _
                                                       nRelativeMonth, vParamValue)

                ' For item 8, strSelect ends with FROM, and strWhere holds the whole derived-table
                ' subquery instead of a WHERE clause. The subquery keeps groups whose non-empty
                ' [Member Of] count exceeds N.
                strSelect = "SELECT COUNT(*) AS CountofItems FROM "

                strWhere = "(SELECT [Fully qualified domain name of object], COUNT([Member Of]) FROM " & strTableName(0) & " WHERE [DomainName] = " & _
                                ReportDatabaseUtilities.Quotes(strDomainName) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHostName) & " AND [Member Of] <> '' " & _
                                "GROUP BY [Fully qualified domain name of object] HAVING COUNT([Member Of]) > " & vParamValue & ")"

            ' Items 9 to 13 match exact literal values in [Group Scope] or [Group Type], such as
            ' 'Domain local' or 'Security Group', so the counts depend on those exact strings
            ' being stored in the general table.
            Case "GroupInsightReportItem9"

                strSelect = "SELECT COUNT(*) AS CountofItems " & "FROM " & strTableName(0)

                strWhere = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomainName) & " AND [HostName] = " & _
                                ReportDatabaseUtilities.Quotes(strHostName) & " AND [Group Scope] = 'Universal'"

            Case "GroupInsightReportItem10"

                strSelect = "SELECT COUNT(*) AS CountofItems " & "FROM " & strTableName(0)

                strWhere = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomainName) & " AND [HostName] = " & _
                                ReportDatabaseUtilities.Quotes(strHostName) & " AND [Group Scope] = 'Global'"

            Case "GroupInsightReportItem11"

                strSelect = "SELECT COUNT(*) AS CountofItems " & "FROM " & strTableName(0)

                strWhere = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomainName) & " AND [HostName] = " & _
                                ReportDatabaseUtilities.Quotes(strHostName) & " AND [Group Scope] = 'Domain local'"

            Case "GroupInsightReportItem12"

                strSelect = "SELECT COUNT(*) AS CountofItems " & "FROM " & strTableName(0)

                strWhere = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomainName) & " AND [HostName] = " & _
                                ReportDatabaseUtilities.Quotes(strHostName) & " AND [Group Type] = 'Distribution Group'"

            Case "GroupInsightReportItem13"

                strSelect = "SELECT COUNT(*) AS CountofItems " & "FROM " & strTableName(0)

                strWhere = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomainName) & " AND [HostName] = " & _
                                ReportDatabaseUtilities.Quotes(strHostName) & " AND [Group Type] = 'Security Group'"

            Case "GroupInsightReportItem14"
                ' [Object GUID] is the key here because the deleted-objects table has no FQDN
                ' column.
                strReturn = ReportDatabaseUtilities.GetSQLObjectCountQueryForDateRangeInsightReport(GetDbName, strTableName(0), strReportItemName, strDomainName, _
                                                     strHostName, "[Deleted]", "[Object GUID]")
        End Select
        ' For items 2, 3 and 14, strSelect stays empty, so the query returned by the utility is
        ' kept. strJOIN and strOrderBy are never set here, so an assembled query ends with
        ' trailing spaces, which the SQL ignores.
        If ReportDatabaseUtilities.ISEmpty(strSelect) = False Then
            'after subquery, table joins can be added
            strReturn = strSelect & Space(1) & strWhere & Space(1) & strJOIN & Space(1) & strOrderBy
        End If

        If IsNothing(strTableName) = False Then
            strTableName = Nothing
        End If


        BuildInsightCountQuery = strReturn

    End Function

    ''' <summary>
    ''' Builds the query that reads the stored property rows of one insight item from the table the
    ''' caller names. Every name from item 1 to 14 is accepted, and any other name returns an empty
    ''' string.
    ''' </summary>
    Private Function BuildInsightPropertyQuery(ByVal strReportItemName As String, _
                                                   ByVal strDomainName As String, _
                                                   ByVal strHostName As String, _
                                                   ByVal strTableName As String) As String

        Dim strSelect As String = ""
        Dim strWhere As String
        Dim strJOIN As String = ""
        Dim strReturn As String = ""

        Select Case strReportItemName
            Case "GroupInsightReportItem1", "GroupInsightReportItem2", "GroupInsightReportItem3", "GroupInsightReportItem4", _
                "GroupInsightReportItem5", "GroupInsightReportItem6", "GroupInsightReportItem7", "GroupInsightReportItem8", _
                "GroupInsightReportItem9", "GroupInsightReportItem10", "GroupInsightReportItem11", "GroupInsightReportItem12", _
                "GroupInsightReportItem13", "GroupInsightReportItem14"
                strSelect = "SELECT [Property Name], [Property ValueText]" & " FROM " & strTableName

        End Select

        If ReportDatabaseUtilities.ISEmpty(strSelect) = False Then
            ' The [Report ID] filter uses the item name itself, so only rows saved under that
            ' exact ID, such as "GroupInsightReportItem5", are returned.
            strWhere = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomainName) & " AND [HostName] = " & _
                ReportDatabaseUtilities.Quotes(strHostName) & " AND [Report ID] = " & ReportDatabaseUtilities.Quotes(strReportItemName)

            'aftersubquery, table joins can be added
            strReturn = strSelect & Space(1) & strWhere & Space(1) & strJOIN

        End If

        BuildInsightPropertyQuery = strReturn

    End Function

End Class
