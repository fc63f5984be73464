' Builds the SQL text for user insight report items and fills the parallel arrays (report IDs,
' titles, statuses, table names and report item objects) that go with them.
' BuildInsightReportQuery first resolves table names through CollectTableNames. It then chooses a
' branch by item name, and each branch joins a field list from Fields, a domain and host filter,
' an optional period condition from ReportDatabaseUtilities and an optional ORDER BY. Each array
' helper clears its output first. When the input is not Nothing, it sizes the output to the
' input's upper bound and fills each index by a lookup on the item at that index.
' LoadInsightReportItems builds its array from the item definitions instead, and passes each name
' and ID to ConfigureReportItem.
Imports MelteRio
Imports EvrenoReporting
Imports Microsoft.VisualBasic.Compatibility

Partial Public Class User
    Inherits EVRENOManager60.BaseClasses.SchemaAttributeManager


    ''' <summary>
    ''' Builds the SQL for one insight report item and returns "" when pstrName matches none of the
    ''' handled items. Only the first report item and the first collected table are used. If
    ''' pvntPrimaryReportIDs is Nothing, strTables stays Nothing and every handled item fails at
    ''' strTables(0).
    ''' </summary>
    Private Function BuildInsightReportQuery(ByVal pstrName As String, ByVal pstrDomainName As String, ByVal pstrHostName As String, ByRef pvntPrimaryReportIDs As Object) As String
        Dim strTables() As String

        Dim strReportItemFields As String
        Dim intReportItemCriterion As Short
        Dim strLeafLevelReportItemCalculated As String
        Dim strConditions As String
        Dim strDateCriterion As String
        Dim strOrderBy As String
        Dim strSubTable As String
        Dim strReportItem As String
        Dim strSelect As String
        Dim strQuery As String
        Dim strReportItemValue As Object
        strSelect = ""
        strConditions = ""
        strSubTable = ""
        strOrderBy = ""
        strQuery = ""
        strTables = Nothing
        strReportItemValue = Nothing
        ' Table names are only resolved when IDs are given. Every branch below reads strTables(0),
        ' so it depends on this call having found at least one table.
        If Not IsNothing(pvntPrimaryReportIDs) Then
            CollectTableNames(pvntPrimaryReportIDs, strTables)
        End If
        If pstrName = "UserInsightReportItem2" Then
            ' The fields come from the ID at index 0, but strTables(0) is the first table found.
            ' If the first ID has no table, the fields and the table come from different IDs.
            strReportItem = pvntPrimaryReportIDs(0)
            strReportItemFields = Fields(strReportItem, "")

            ' The shape is "SELECT <fields> FROM <table>". The WHERE clause is appended after a
            ' single space when the query is assembled at the end.
            strSelect = "SELECT " & strReportItemFields & " FROM " & strTables(0)

            ' The period condition is looked up for this item and domain against the given date
            ' column. When it comes back empty, no period filter is added.
            strDateCriterion = ReportDatabaseUtilities.GetSQLDateRangeCondition(GetDbName(), pstrName, pstrDomainName, "[Created]")
            ' The host filter here uses the class field _hostName, not pstrHostName. Items 3 and
            ' 17 to 21 do the same, while items 4 to 16 use the parameter.
            strConditions = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(pstrDomainName) & " AND " & "[HostName] = " & ReportDatabaseUtilities.Quotes(_hostName)
            'Period Condition
            If Not ReportDatabaseUtilities.ISEmpty(strDateCriterion) Then
                ' The criterion is wrapped in parentheses so that an OR inside it stays bound to
                ' this AND and cannot bypass the domain and host filters.
                strConditions = strConditions & " AND (" & strDateCriterion & ")"
            End If
            'Order BY
            strOrderBy = "ORDER BY [Created] DESC"
        ElseIf pstrName = "UserInsightReportItem3" Then
            strReportItem = pvntPrimaryReportIDs(0)
            strReportItemFields = Fields(strReportItem, "")

            strSelect = "SELECT " & strReportItemFields & " FROM " & strTables(0)

            strDateCriterion = ReportDatabaseUtilities.GetSQLDateRangeCondition(GetDbName(), pstrName, pstrDomainName, "[Modified]")
            strConditions = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(pstrDomainName) & " AND " & "[HostName] = " & ReportDatabaseUtilities.Quotes(_hostName)
            'Period Condition
            If Not ReportDatabaseUtilities.ISEmpty(strDateCriterion) Then
                strConditions = strConditions & " AND (" & strDateCriterion & ")"
            End If
            'Order BY
            strOrderBy = "ORDER BY [Modified] DESC"
        ElseIf pstrName = "UserInsightReportItem4" Then
            strReportItem = pvntPrimaryReportIDs(0)
            strReportItemFields = Fields(strReportItem, "")

            strSelect = "SELECT " & strReportItemFields & " FROM " & strTables(0)

            ' Items 4 to 15 set no period and no ORDER BY. Each only adds one flag column compared
            ' with the quoted text 'true' or 'True', so these columns are matched as text.
            strConditions = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(pstrDomainName) & " AND " & "[HostName] = " & ReportDatabaseUtilities.Quotes(pstrHostName) & " AND " & "[user must change password at next logon] = 'true'"
        ElseIf pstrName = "UserInsightReportItem5" Then
            strReportItem = pvntPrimaryReportIDs(0)
            strReportItemFields = Fields(strReportItem, "")

            strSelect = "SELECT " & strReportItemFields & " FROM " & strTables(0)

            strConditions = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(pstrDomainName) & " AND " & "[HostName] = " & ReportDatabaseUtilities.Quotes(pstrHostName) & " AND " & "[user cannot change password] = 'true'"
        ElseIf pstrName = "UserInsightReportItem6" Then
            strReportItem = pvntPrimaryReportIDs(0)
            strReportItemFields = Fields(strReportItem, "")

            strSelect = "SELECT " & strReportItemFields & " FROM " & strTables(0)

            strConditions = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(pstrDomainName) & " AND " & "[HostName] = " & ReportDatabaseUtilities.Quotes(pstrHostName) & " AND " & "[password never expires] = 'true'"
        ElseIf pstrName = "UserInsightReportItem7" Then
            strReportItem = pvntPrimaryReportIDs(0)
            strReportItemFields = Fields(strReportItem, "")

            strSelect = "SELECT " & strReportItemFields & " FROM " & strTables(0)

            strConditions = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(pstrDomainName) & " AND " & "[HostName] = " & ReportDatabaseUtilities.Quotes(pstrHostName) & " AND " & "[account is disabled] = 'true'"
        ElseIf pstrName = "UserInsightReportItem8" Then
            strReportItem = pvntPrimaryReportIDs(0)
            strReportItemFields = Fields(strReportItem, "")

            strSelect = "SELECT " & strReportItemFields & " FROM " & strTables(0)

            strConditions = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(pstrDomainName) & " AND " & "[HostName] = " & ReportDatabaseUtilities.Quotes(pstrHostName) & " AND " & "[account is locked out] = 'true'"
        ElseIf pstrName = "UserInsightReportItem9" Then
            strReportItem = pvntPrimaryReportIDs(0)
            strReportItemFields = Fields(strReportItem, "")

            strSelect = "SELECT " & strReportItemFields & " FROM " & strTables(0)

            strConditions = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(pstrDomainName) & " AND " & "[HostName] = " & ReportDatabaseUtilities.Quotes(pstrHostName) & " AND " & "[account expires] = 'true'"
        ElseIf pstrName = "UserInsightReportItem10" Then
            strReportItem = pvntPrimaryReportIDs(0)
            strReportItemFields = Fields(strReportItem, "")

            strSelect = "SELECT " & strReportItemFields & " FROM " & strTables(0)

            strConditions = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(pstrDomainName) & " AND " & "[HostName] = " & ReportDatabaseUtilities.Quotes(pstrHostName) & " AND " & "[Store password using reversible encryption] = " & "'True'"
        ElseIf pstrName = "UserInsightReportItem11" Then
            strReportItem = pvntPrimaryReportIDs(0)
            strReportItemFields = Fields(strReportItem, "")

            strSelect = "SELECT " & strReportItemFields & " FROM " & strTables(0)

            strConditions = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(pstrDomainName) & " AND " & "[HostName] = " & ReportDatabaseUtilities.Quotes(pstrHostName) & " AND " & "[Smart card is required for interactive logon] = '" & "True'"
        ElseIf pstrName = "UserInsightReportItem12" Then
            strReportItem = pvntPrimaryReportIDs(0)
            strReportItemFields = Fields(strReportItem, "")

            strSelect = "SELECT " & strReportItemFields & " FROM " & strTables(0)

            strConditions = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(pstrDomainName) & " AND " & "[HostName] = " & ReportDatabaseUtilities.Quotes(pstrHostName) & " AND " & "[Account is trusted for delegation] = '" & "True'"
        ElseIf pstrName = "UserInsightReportItem13" Then
            strReportItem = pvntPrimaryReportIDs(0)
            strReportItemFields = Fields(strReportItem, "")

            strSelect = "SELECT " & strReportItemFields & " FROM " & strTables(0)

            strConditions = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(pstrDomainName) & " AND " & "[HostName] = " & ReportDatabaseUtilities.Quotes(pstrHostName) & " AND " & "[Account is sensitive and cannot be delegated] = '" & "True'"
        ElseIf pstrName = "UserInsightReportItem14" Then
            strReportItem = pvntPrimaryReportIDs(0)
            strReportItemFields = Fields(strReportItem, "")

            strSelect = "SELECT " & strReportItemFields & " FROM " & strTables(0)

            strConditions = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(pstrDomainName) & " AND " & "[HostName] = " & ReportDatabaseUtilities.Quotes(pstrHostName) & " AND " & "[Use DES encryption types for this account] = '" & "True'"
        ElseIf pstrName = "UserInsightReportItem15" Then
            strReportItem = pvntPrimaryReportIDs(0)
            strReportItemFields = Fields(strReportItem, "")

            strSelect = "SELECT " & strReportItemFields & " FROM " & strTables(0)

            strConditions = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(pstrDomainName) & " AND " & "[HostName] = " & ReportDatabaseUtilities.Quotes(pstrHostName) & " AND " & "[Do not require Kerberos preauthentication] = '" & "True'"
        ElseIf pstrName = "UserInsightReportItem16" Then
            ' T1 is the alias given to the derived table of group counts. The same alias prefixes
            ' the calculated field in the select list.
            strLeafLevelReportItemCalculated = "T1"
            strReportItem = pvntPrimaryReportIDs(0)
            strReportItemFields = Fields(strReportItem, "")

            'Get the Report Item Value Condition
            ReportDatabaseUtilities.GetInsightReportItemParamValueFromDB(GetDbName(), pstrName, pstrDomainName, "N", intReportItemCriterion, strReportItemValue)
            ' The threshold and criterion are read from the database for this item and domain with
            ' the "N" argument.
            If IsNothing(strReportItemValue) Then
                ' With the default of 1 the HAVING clause reads "> 1", so only objects with two or
                ' more non-empty Member Of rows are listed.
                strReportItemValue = CShort(1)
            End If

            ' The fields are qualified with the table name because this query joins two sources.
            ' Only then is the calculated "Number of groups" column from T1 inserted at position
            ' 4.
            strReportItemFields = ReportDatabaseUtilities.GetFieldsWithTableAliasName(strReportItemFields, strTables(0))
            strReportItemFields = ReportDatabaseUtilities.InsertFieldAt("Number of groups", strLeafLevelReportItemCalculated, 4, strReportItemFields)

            ' The trailing comma leaves the FROM list open for the derived table in strConditions.
            ' The result reads "SELECT ... FROM <table>, (SELECT ...)T1 WHERE <table>.[Fully
            ' qualified domain name of object] = T1.[...] AND ...", an implicit inner join.
            strSelect = "SELECT " & strReportItemFields & " FROM " & strTables(0) & ","
            ' The subquery counts non-empty Member Of values per object within the given domain
            ' and host. The outer WHERE repeats the domain and host filter on the table rows,
            ' because the join on the object name alone would also match rows of other domains or
            ' hosts.
            strConditions = " (SELECT [Fully qualified domain name of object], COUNT([Member Of]) AS [Number of groups] FROM " & strTables(0) & _
                " WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(pstrDomainName) & " AND " & "[HostName] = " & ReportDatabaseUtilities.Quotes(pstrHostName) & " AND [Member Of] <> ''" & _
                " GROUP BY [Fully qualified domain name of object] " & _
                " HAVING COUNT([Member Of]) > " & strReportItemValue & ")" & strLeafLevelReportItemCalculated & _
                " WHERE " & strTables(0) & ".[Fully qualified domain name of object]" & " = " & strLeafLevelReportItemCalculated & ".[Fully qualified domain name of object]" & " AND " & strTables(0) & ".[DomainName] = " & ReportDatabaseUtilities.Quotes(pstrDomainName) & " AND " & strTables(0) & ".[HostName] = " & ReportDatabaseUtilities.Quotes(pstrHostName)
        ElseIf pstrName = "UserInsightReportItem17" Then
            strReportItem = pvntPrimaryReportIDs(0)
            strReportItemFields = Fields(strReportItem, "")

            strSelect = "SELECT " & strReportItemFields & " FROM " & strTables(0)

            ' Unlike items 2 and 3, the WHERE here starts with a space. The final string only
            ' gains an extra blank from it.
            strConditions = " WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(pstrDomainName) & " AND " & "[HostName] = " & ReportDatabaseUtilities.Quotes(_hostName)

            strDateCriterion = ReportDatabaseUtilities.GetSQLDateRangeCondition(GetDbName(), pstrName, pstrDomainName, "[Last Logon]")
            'Period conditions
            If Not ReportDatabaseUtilities.ISEmpty(strDateCriterion) Then
                ' The period condition is negated, so this item keeps users whose Last Logon falls
                ' outside the configured period. Item 18 keeps those inside it.
                strConditions = strConditions & " AND ( NOT (" & strDateCriterion & "))"
            End If
        ElseIf pstrName = "UserInsightReportItem18" Then
            strReportItem = pvntPrimaryReportIDs(0)
            strReportItemFields = Fields(strReportItem, "")

            strSelect = "SELECT " & strReportItemFields & " FROM " & strTables(0)

            strConditions = " WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(pstrDomainName) & " AND " & "[HostName] = " & ReportDatabaseUtilities.Quotes(_hostName)
            ' The rows are ordered newest Last Logon first.
            strDateCriterion = ReportDatabaseUtilities.GetSQLDateRangeCondition(GetDbName(), pstrName, pstrDomainName, "[Last Logon]")
            'Period conditions
            If Not ReportDatabaseUtilities.ISEmpty(strDateCriterion) Then
                strConditions = strConditions & " AND (" & strDateCriterion & ")"
            End If
            'Order BY
            strOrderBy = "ORDER BY [Last Logon] DESC"
        ElseIf pstrName = "UserInsightReportItem19" Then
            strReportItem = pvntPrimaryReportIDs(0)
            strReportItemFields = Fields(strReportItem, "")

            strSelect = "SELECT " & strReportItemFields & " FROM " & strTables(0)

            strConditions = " WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(pstrDomainName) & " AND " & "[HostName] = " & ReportDatabaseUtilities.Quotes(_hostName)
            ' Expiration dates are sorted ascending so the soonest expiry comes first. The dated
            ' items of creation, change, logon and deletion sort descending instead.
            strDateCriterion = ReportDatabaseUtilities.GetSQLDateRangeCondition(GetDbName(), pstrName, pstrDomainName, "[Account expiration date]")
            'Period conditions
            If Not ReportDatabaseUtilities.ISEmpty(strDateCriterion) Then
                strConditions = strConditions & " AND (" & strDateCriterion & ")"
            End If
            'Order BY
            strOrderBy = "ORDER BY [Account expiration date] ASC"
        ElseIf pstrName = "UserInsightReportItem20" Then
            strReportItem = pvntPrimaryReportIDs(0)
            strReportItemFields = Fields(strReportItem, "")

            strSelect = "SELECT " & strReportItemFields & " FROM " & strTables(0)
            ' The period condition is looked up before the WHERE is built, but it is still
            ' appended only after the domain and host filter.
            strDateCriterion = ReportDatabaseUtilities.GetSQLDateRangeCondition(GetDbName(), pstrName, pstrDomainName, "[Deleted]")

            strConditions = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(pstrDomainName) & " AND " & "[HostName] = " & ReportDatabaseUtilities.Quotes(_hostName)
            'Period Condition
            If Not ReportDatabaseUtilities.ISEmpty(strDateCriterion) Then
                strConditions = strConditions & " AND (" & strDateCriterion & ")"
            End If
            'Order BY
            strOrderBy = "ORDER BY [Deleted] DESC"
        ElseIf pstrName = "UserInsightReportItem21" Then
            strReportItem = pvntPrimaryReportIDs(0)
            strReportItemFields = Fields(strReportItem, "")

            strSelect = "SELECT " & strReportItemFields & " FROM " & strTables(0)

            strConditions = " WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(pstrDomainName) & " AND " & "[HostName] = " & ReportDatabaseUtilities.Quotes(_hostName)
            ' The order matches item 19: soonest password expiration first.
            strDateCriterion = ReportDatabaseUtilities.GetSQLDateRangeCondition(GetDbName(), pstrName, pstrDomainName, "[Password expiration date]")
            'Period Condition
            If Not ReportDatabaseUtilities.ISEmpty(strDateCriterion) Then
                strConditions = strConditions & " AND (" & strDateCriterion & ")"
            End If
            'Order BY
            strOrderBy = "ORDER BY [Password expiration date] ASC"

        End If
        ' strSelect stays empty only when no branch matched the name, which leaves strQuery as "".
        If Not ReportDatabaseUtilities.ISEmpty(strSelect) Then
            ' The parts are joined with single spaces. strSubTable is never set above, so item 4,
            ' for example, yields "SELECT f FROM t WHERE ... = 'true'" followed by trailing blanks
            ' for the empty subtable and ORDER BY.
            strQuery = strSelect & Space(1) & strConditions & Space(1) & strSubTable & Space(1) & strOrderBy

        End If
        BuildInsightReportQuery = strQuery
    End Function

    ''' <summary>
    ''' Replaces rvntReportIDs with an array the same size as pvntReportNames, each entry read
    ''' through ReportIdFromCaption by item name. A Nothing input leaves the output
    ''' Nothing.
    ''' </summary>
    Private Sub TranslateItems(ByRef pvntReportNames As Object, ByRef rvntReportIDs As Object)
        Dim intLoopCounter As Short
        Dim strValue As String
        ' The output is cleared first so that a Nothing input never returns values from an earlier
        ' call.
        If Not IsNothing(rvntReportIDs) Then
            rvntReportIDs = Nothing
        End If

        If Not IsNothing(pvntReportNames) Then
            ' ReDim on the Object parameter replaces it with a new array. Its upper bound matches
            ' the input, so names and IDs share indexes.
            ReDim rvntReportIDs(UBound(pvntReportNames))
            For intLoopCounter = 0 To UBound(pvntReportNames)
                ' Each name is converted to a string before lookup. Whatever ReportIdFromCaption
                ' returns, including an empty result, is stored at the same index.
                strValue = ReportIdFromCaption(CStr(pvntReportNames(intLoopCounter)))
                rvntReportIDs(intLoopCounter) = strValue
            Next
        End If

    End Sub


    ''' <summary>
    ''' Maps each query item to its report title at the same index. A Nothing input leaves
    ''' rvntReportTitles Nothing.
    ''' </summary>
    Private Sub ConvertArrayValues(ByRef pvntReportIDs As Object, ByRef rvntReportTitles As Object)
        Dim intLoopCounter As Short
        Dim strItem As String
        Dim strValue As String
        ' Clearing first means a Nothing input leaves no stale titles behind.
        If Not IsNothing(rvntReportTitles) Then
            rvntReportTitles = Nothing
        End If

        If Not IsNothing(pvntReportIDs) Then

            ' The titles array has the same bounds as the ID array, so index i holds the title of
            ' ID i.
            ReDim rvntReportTitles(UBound(pvntReportIDs))
            For intLoopCounter = 0 To UBound(pvntReportIDs)
                strItem = pvntReportIDs(intLoopCounter)
                ' Each ID is resolved independently, so duplicate IDs simply produce duplicate
                ' titles.
                strValue = GetReportTitle(strItem)
                rvntReportTitles(intLoopCounter) = strValue
            Next
        End If
    End Sub

    ''' <summary>
    ''' Fills rvntStatuses with one status per report ID at the same index, read through
    ''' ReportDatabaseUtilities.GetReportStatus with the same database, domain and host for every
    ''' ID. The output is cleared first, and a Nothing input leaves it Nothing.
    ''' </summary>
    Private Sub FillReportStatuses(ByRef pvntReportIDs As Object, ByRef rstrDatabase As String, ByRef rstrDomainName As String, ByRef rstrHostName As String, ByRef rvntStatuses As Object)
        Dim intLoopCounter As Short
        Dim strItem As String
        Dim strStatus As String
        If Not IsNothing(rvntStatuses) Then
            rvntStatuses = Nothing
        End If

        If Not IsNothing(pvntReportIDs) Then
            ' The upper bound is copied from the input, so both arrays can be walked with one
            ' index.
            ReDim rvntStatuses(UBound(pvntReportIDs))
            For intLoopCounter = 0 To UBound(pvntReportIDs)
                strItem = pvntReportIDs(intLoopCounter)
                ' The database, domain and host are passed unchanged for every item. Only the
                ' report ID varies across the loop.
                strStatus = ReportDatabaseUtilities.GetReportStatus(strItem, rstrDatabase, rstrDomainName, rstrHostName)
                rvntStatuses(intLoopCounter) = strStatus
            Next
        End If
    End Sub

    ''' <summary>
    ''' Gathers the first table name of each item that has one. Items without a table are skipped,
    ''' so positions in rstrTables need not match positions in pvntReportIDs. If no item has a
    ''' table, rstrTables stays Nothing.
    ''' </summary>
    Private Sub CollectTableNames(ByRef pvntReportIDs As Object, ByRef rstrTables() As String)
        Dim intLoopCounter As Short
        Dim intTableCount As Short
        Dim strItem As String
        Dim strTableNames() As String
        ' The output is reset so that tables from an earlier call cannot remain when no item
        ' yields a table.
        If Not IsNothing(rstrTables) Then
            rstrTables = Nothing
        End If

        If Not IsNothing(pvntReportIDs) Then
            ' The count starts at -1 so the first table found goes to index 0 and each later find
            ' grows the array by one.
            intTableCount = -1
            For intLoopCounter = 0 To UBound(pvntReportIDs)
                strItem = pvntReportIDs(intLoopCounter)
                strTableNames = GetTableName(strItem)
                ' Example: for IDs A, B and C where B has no table, the result is {table of A,
                ' table of C}, so index 1 holds C's table.
                If Not IsNothing(strTableNames) Then
                    intTableCount = intTableCount + 1
                    ' ReDim Preserve keeps the names collected so far while adding one slot at the
                    ' end.
                    ReDim Preserve rstrTables(intTableCount)
                    ' Only the first name returned for an item is kept. Any further table names of
                    ' that item are ignored.
                    rstrTables(intTableCount) = strTableNames(0)
                    strTableNames = Nothing
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds rvntReportItems from scratch with one InsightReportItem per definition returned by
    ''' GetInsightReportItemNames. Any earlier contents are discarded.
    ''' </summary>
    Private Sub LoadInsightReportItems(ByRef rvntReportItems As Object, ByVal pstrTableName As String)
        'Load the fields

        Dim lstrInsightReportItemDef() As String
        Dim lintSymbolIndex As Short
        Dim lstrReportName As String
        Dim lstrReportID As String
        Dim lintLoop As Short

        ' The definitions are copied into a local array before they are split, so the loop works
        ' on its own copy.
        lstrInsightReportItemDef = VB6.CopyArray(GetInsightReportItemNames())
        ' The new array has the same upper bound as the definitions, replacing whatever the caller
        ' passed in.
        rvntReportItems = New Object(UBound(lstrInsightReportItemDef)) {}

        For lintLoop = 0 To UBound(lstrInsightReportItemDef)
            ' A fresh item is created at each index before it is configured, so no state carries
            ' over between items or from earlier calls.
            rvntReportItems(lintLoop) = New InsightReportItem
            ' Each definition has the form "name;ID" and is split at the first ';', so the
            ' ID may itself contain ';'. For example, "Name;ID" gives index 5,
            ' name "Name" and ID "ID". A definition without ';' gives index 0, and Mid
            ' is then called with a length of -1, which raises an error.
            lintSymbolIndex = InStr(lstrInsightReportItemDef(lintLoop), ";")
            lstrReportName = Mid(lstrInsightReportItemDef(lintLoop), 1, lintSymbolIndex - 1)
            lstrReportID = Mid(lstrInsightReportItemDef(lintLoop), lintSymbolIndex + 1)
            ' The name, the ID and the shared table name are handed on with the new item, which
            ' ConfigureReportItem fills in.
            ConfigureReportItem(lstrReportName, lstrReportID, pstrTableName, rvntReportItems(lintLoop))
        Next

    End Sub
End Class
