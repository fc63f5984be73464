' Builds the SQL text for builtin group reports and lists the quick group reports that the class
' offers. GetBuiltinReportSQLQuery reads the report ID and the primary table name from a
' late-bound report item and chooses a case by that ID. Each case builds a SELECT list from stored
' field settings and a WHERE clause limited to the given domain and host, and some cases add an
' ORDER BY. Parameters such as a date range, a count threshold or a container are read from the
' database named by strBRParametersDBName. The query pieces are joined only at the end, and an ID
' with no matching case yields an empty string. GetQuickReportNames returns "name;ID" pairs,
' reduced to a single entry while _isCollectionPending is set.
Imports EvrenoReporting

Partial Public Class Group

#Region " Builtin report queries"
    ''' <summary>
    ''' Builds the SQL query for a builtin group report
    ''' </summary>
    ''' <param name="strDomain"></param>
    ''' <param name="strHost"></param>
    ''' <param name="strBRParametersDBName"></param>
    ''' <param name="objBRItemObject"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function GetBuiltinReportSQLQuery(ByVal strDomain As String, ByVal strHost As String, ByVal strBRParametersDBName As String, ByRef objBRItemObject As Object) As String

        'Generate SQL Query here
        Dim strBuiltinReportName As String
        Dim strTableAlias As String, strWHERE As String, strValues As String, strOrderCols As String
        Dim intParamType As Int16
        Dim varDateConds As String, varParam As Object, strfnt As String
        strfnt = ""
        strWHERE = ""
        strOrderCols = ""
        Dim strSQLQuery As String = ""
        Dim strTemp As String = ""
        strValues = ""
        varParam = Nothing

        ' objBRItemObject is typed Object, so these members are resolved at run time.
        ' PrimaryReportTableName is indexed, and every case uses only its first element as the
        ' table to query.
        Dim tablename As Object = objBRItemObject.PrimaryReportTableName
        Dim tableid As Object = objBRItemObject.PrimaryReportID

        strBuiltinReportName = objBRItemObject.ReportID

        ' Cases are matched by exact ID text, so their order does not matter. An ID that no case
        ' lists leaves strSQLQuery empty, and the function then returns an empty string.
        Select Case strBuiltinReportName
            Case "BRGroupReportItem1"  'Groups created in last n days

                ' Fills strValues with the column list stored for this report, which becomes the
                ' SELECT list.
                ReportDatabaseUtilities.GetConsolidatedFieldsForBuiltinReport(strBuiltinReportName, strBRParametersDBName, strValues)
                strSQLQuery = "SELECT " & strValues & " FROM "
                strSQLQuery = strSQLQuery & tablename(0)

                ' Builds a date condition on [Created] from the stored range parameters. When it
                ' comes back empty, no date filter is added and every group for the domain and
                ' host is returned.
                varDateConds = ReportDatabaseUtilities.GetSQLDateRangeConditionforBR(strBRParametersDBName, strBuiltinReportName, strDomain, "[Created]")
                strWHERE = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomain) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHost)

                If Not ReportDatabaseUtilities.ISEmpty(varDateConds) Then
                    strWHERE = strWHERE & " AND (" & varDateConds & ")"
                End If
                ' Newest first, so the most recently created groups lead the report.
                strOrderCols = "ORDER BY [Created] DESC"

            Case "BRGroupReportItem2"  'Groups modified in last n days

                ReportDatabaseUtilities.GetConsolidatedFieldsForBuiltinReport(strBuiltinReportName, strBRParametersDBName, strValues)
                strSQLQuery = "SELECT " & strValues & " FROM "
                strSQLQuery = strSQLQuery & tablename(0)

                ' Same pattern as the created report, but the date range and the sort use
                ' [Modified].
                varDateConds = ReportDatabaseUtilities.GetSQLDateRangeConditionforBR(strBRParametersDBName, strBuiltinReportName, strDomain, "[Modified]")
                strWHERE = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomain) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHost)

                If Not ReportDatabaseUtilities.ISEmpty(varDateConds) Then
                    strWHERE = strWHERE & " AND (" & varDateConds & ")"
                End If
                strOrderCols = "ORDER BY [Modified] DESC"


            Case "BRGroupReportItem4"  'Groups without members
                ReportDatabaseUtilities.GetConsolidatedFieldsForBuiltinReport(strBuiltinReportName, strBRParametersDBName, strValues)
                strSQLQuery = "SELECT " & strValues & " FROM "
                strSQLQuery = strSQLQuery & tablename(0)
                ' A group counts as having no members when [Members] is either NULL or an empty
                ' string.
                strWHERE = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomain) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHost) & " AND ([Members] IS Null OR [Members] ='')"

            Case "BRGroupReportItem5"  'Groups with more than n members
                strTableAlias = "T1"
                ReportDatabaseUtilities.GetConsolidatedFieldsForBuiltinReport(strBuiltinReportName, strBRParametersDBName, strValues)

                ' Reads parameter "N" into varParam. When nothing is stored, the default threshold
                ' of 30 below is used.
                ReportDatabaseUtilities.GetBRItemParamValueFromDB(strBRParametersDBName, strBuiltinReportName, "N", intParamType, varParam)
                If IsNothing(varParam) Then
                    varParam = CShort(30)
                End If
                ' The FROM clause lists both the table and the derived table T1, and both have
                ' [Fully qualified domain name of object]. The field list is therefore qualified
                ' with the table name so that each column refers to the outer table without
                ' ambiguity.
                strValues = ReportDatabaseUtilities.GetFieldsWithTableAliasName(strValues, tablename(0))


                strSQLQuery = "SELECT " & strValues & " FROM "
                ' The trailing comma lets strWHERE begin with the derived table, which makes the
                ' FROM clause an implicit join that the WHERE condition then restricts.
                strSQLQuery = strSQLQuery & tablename(0) & ","

                'Subquery counting the members of each group
                strWHERE = " (SELECT [Fully qualified domain name of object], COUNT([Members]) AS [Number of members] FROM " & tablename(0) & " WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomain) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHost) & " AND NOT ([Members] IS NULL)" & " Group By [Fully qualified domain name of object]" & " HAVING COUNT([Members]) > " & varParam & ")" & strTableAlias & " WHERE " & tablename(0) & ".[Fully qualified domain name of object]" & " = " & strTableAlias & ".[Fully qualified domain name of object]" & " AND " & tablename(0) & ".[DomainName] = " & ReportDatabaseUtilities.Quotes(strDomain) & " AND " & tablename(0) & ".[HostName] = " & ReportDatabaseUtilities.Quotes(strHost)

            Case "BRGroupReportItem6"  'Groups with less than n members
                strTableAlias = "T1"
                ReportDatabaseUtilities.GetConsolidatedFieldsForBuiltinReport(strBuiltinReportName, strBRParametersDBName, strValues)

                ReportDatabaseUtilities.GetBRItemParamValueFromDB(strBRParametersDBName, strBuiltinReportName, "N", intParamType, varParam)
                If IsNothing(varParam) Then
                    ' The default threshold is 5, so a missing parameter lists groups with 1 to 4
                    ' counted members.
                    varParam = CShort(5)
                End If
                strValues = ReportDatabaseUtilities.GetFieldsWithTableAliasName(strValues, tablename(0))


                strSQLQuery = "SELECT " & strValues & " FROM "
                strSQLQuery = strSQLQuery & tablename(0) & ","

                'Subquery counting the members of each group
                strWHERE = " (SELECT [Fully qualified domain name of object], COUNT([Members]) AS [Number of members] FROM " & tablename(0) & " WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomain) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHost) & " AND [Members] <> ''" & " Group By [Fully qualified domain name of object]" & " HAVING COUNT([Members]) < " & varParam & ")" & strTableAlias & " WHERE " & tablename(0) & ".[Fully qualified domain name of object]" & " = " & strTableAlias & ".[Fully qualified domain name of object]" & " AND " & tablename(0) & ".[DomainName] = " & ReportDatabaseUtilities.Quotes(strDomain) & " AND " & tablename(0) & ".[HostName] = " & ReportDatabaseUtilities.Quotes(strHost)

            Case "BRGroupReportItem7"  'Groups that are not a member of any other group
                ReportDatabaseUtilities.GetConsolidatedFieldsForBuiltinReport(strBuiltinReportName, strBRParametersDBName, strValues)
                strSQLQuery = "SELECT " & strValues & " FROM "
                strSQLQuery = strSQLQuery & tablename(0)
                ' Top-level groups are those whose [Member Of] is NULL or empty.
                strWHERE = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomain) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHost) & " AND ([Member Of] IS NULL OR [Member Of]='')"

            Case "BRGroupReportItem8"  'Groups that are member of more than n Groups
                strTableAlias = "T1"
                ReportDatabaseUtilities.GetConsolidatedFieldsForBuiltinReport(strBuiltinReportName, strBRParametersDBName, strValues)

                ReportDatabaseUtilities.GetBRItemParamValueFromDB(strBRParametersDBName, strBuiltinReportName, "N", intParamType, varParam)
                If IsNothing(varParam) Then
                    ' The default N is 1, so by default a group must have at least two counted
                    ' [Member Of] rows to appear.
                    varParam = CShort(1)
                End If
                strValues = ReportDatabaseUtilities.GetFieldsWithTableAliasName(strValues, tablename(0))


                strSQLQuery = "SELECT " & strValues & " FROM "
                strSQLQuery = strSQLQuery & tablename(0) & ","

                'Subquery counting the group memberships of each group
                strWHERE = " (SELECT [Fully qualified domain name of object], COUNT([Member Of]) AS [Number of groups] FROM " & tablename(0) & " WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomain) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHost) & " GROUP BY [Fully qualified domain name of object]" & " HAVING COUNT([Member Of]) > " & varParam & ")" & strTableAlias & " WHERE " & tablename(0) & ".[Fully qualified domain name of object]" & " = " & strTableAlias & ".[Fully qualified domain name of object]" & " AND " & tablename(0) & ".[DomainName] = " & ReportDatabaseUtilities.Quotes(strDomain) & " AND " & tablename(0) & ".[HostName] = " & ReportDatabaseUtilities.Quotes(strHost)

            Case "BRGroupReportItem9"  'Groups with scope Universal
                ReportDatabaseUtilities.GetConsolidatedFieldsForBuiltinReport(strBuiltinReportName, strBRParametersDBName, strValues)
                strSQLQuery = "SELECT " & strValues & " FROM "
                strSQLQuery = strSQLQuery & tablename(0)
                ' The scope and type cases differ only in the literal compared, and each sorts
                ' alphabetically by [Object Name].
                strWHERE = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomain) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHost) & " AND [Group Scope] = 'Universal'"
                strOrderCols = "ORDER BY [Object Name]"

            Case "BRGroupReportItem10"  'Groups with scope Global
                ReportDatabaseUtilities.GetConsolidatedFieldsForBuiltinReport(strBuiltinReportName, strBRParametersDBName, strValues)
                strSQLQuery = "SELECT " & strValues & " FROM "
                strSQLQuery = strSQLQuery & tablename(0)
                strWHERE = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomain) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHost) & " AND [Group Scope] = 'Global'"
                strOrderCols = "ORDER BY [Object Name]"


            Case "BRGroupReportItem11"  'Groups with scope Domain local
                ReportDatabaseUtilities.GetConsolidatedFieldsForBuiltinReport(strBuiltinReportName, strBRParametersDBName, strValues)
                strSQLQuery = "SELECT " & strValues & " FROM "
                strSQLQuery = strSQLQuery & tablename(0)
                strWHERE = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomain) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHost) & " AND [Group Scope] = 'Domain local'"
                strOrderCols = "ORDER BY [Object Name]"

            Case "BRGroupReportItem12"  'Groups with type Distribution
                ReportDatabaseUtilities.GetConsolidatedFieldsForBuiltinReport(strBuiltinReportName, strBRParametersDBName, strValues)
                strSQLQuery = "SELECT " & strValues & " FROM "
                strSQLQuery = strSQLQuery & tablename(0)
                strWHERE = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomain) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHost) & " AND [Group Type] = 'Distribution Group'"
                strOrderCols = "ORDER BY [Object Name]"


            Case "BRGroupReportItem13"  'Groups with Type Security
                ReportDatabaseUtilities.GetConsolidatedFieldsForBuiltinReport(strBuiltinReportName, strBRParametersDBName, strValues)
                strSQLQuery = "SELECT " & strValues & " FROM "
                strSQLQuery = strSQLQuery & tablename(0)
                strWHERE = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomain) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHost) & " AND [Group Type] = 'Security Group'"
                strOrderCols = "ORDER BY [Object Name]"

            Case "BRGroupReportItem14"  'Groups in a specific container
                Dim strcontainer As String = ""
                ReportDatabaseUtilities.GetConsolidatedFieldsForBuiltinReport(strBuiltinReportName, strBRParametersDBName, strValues)
                ' The include-subcontainers flag is read first and kept as text in strcontainer.
                ReportDatabaseUtilities.GetBRItemParamValueFromDB(strBRParametersDBName, strBuiltinReportName, "Includesubcontainers", intParamType, varParam)
                If (Not IsNothing(varParam)) Then
                    strcontainer = CType(varParam, String)
                End If
                ' varParam is cleared so that the IsNothing check below depends only on the
                ' container name lookup, not on the flag read before it.
                varParam = Nothing
                ReportDatabaseUtilities.GetBRItemParamValueFromDB(strBRParametersDBName, strBuiltinReportName, "Container Name", intParamType, varParam)

                strSQLQuery = "SELECT " & strValues & " FROM "
                strSQLQuery = strSQLQuery & tablename(0)
                ' Without a stored container name, no container filter is applied and every group
                ' for the domain and host is listed.
                If IsNothing(varParam) Then
                    strWHERE = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomain) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHost)
                Else
                    ' Concatenating with "" turns the value into a string, and doubling each
                    ' single quote keeps the name valid inside the SQL literal.
                    Dim strContainerName As String = Replace(varParam & "", "'", "''")
                    ' Only the exact text "True" selects the recursive form. Any other value,
                    ' including an empty one, limits the report to direct children.
                    If strcontainer = "True" Then
                        ' A leading wildcard matches any DN that ends with the container. For
                        ' container OU=Sales,DC=x, both CN=G1,OU=Sales,DC=x and
                        ' CN=G2,OU=East,OU=Sales,DC=x match.
                        strWHERE = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomain) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHost) & " AND [Distinguished Name] LIKE '%" & strContainerName & "'"
                    Else
                        ' The NOT LIKE pattern removes DNs with two or more commas before the
                        ' container. CN=G1,OU=Sales,DC=x has one comma before it and is kept,
                        ' while CN=G2,OU=East,OU=Sales,DC=x has two and is dropped, which leaves
                        ' only direct children.
                        strWHERE = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomain) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHost) & " AND [Distinguished Name] LIKE '%" & strContainerName & "' AND NOT ([Distinguished Name] LIKE '%,%," & strContainerName & "')"
                    End If
                End If

                strOrderCols = "ORDER BY [Object Name]"

            Case "BRGroupReportItem15"  'Groups with members of type User
                ReportDatabaseUtilities.GetConsolidatedFieldsForBuiltinReport(strBuiltinReportName, strBRParametersDBName, strValues)
                strSQLQuery = "SELECT " & strValues & " FROM "
                strSQLQuery = strSQLQuery & tablename(0)
                ' Member type is compared against the lowercase literal 'user'. The computer case
                ' below uses 'computer' in the same way.
                strWHERE = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomain) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHost) & " AND [Member Type] = 'user'"
                strOrderCols = "ORDER BY [Object Name]"

            Case "BRGroupReportItem16"  'Groups with members of Type Computer
                ReportDatabaseUtilities.GetConsolidatedFieldsForBuiltinReport(strBuiltinReportName, strBRParametersDBName, strValues)
                strSQLQuery = "SELECT " & strValues & " FROM "
                strSQLQuery = strSQLQuery & tablename(0)
                strWHERE = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomain) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHost) & " AND [Member Type] = 'computer'"
                strOrderCols = "ORDER BY [Object Name]"


            Case "BRGroupReportItem3"  'Groups deleted in last n days
                ReportDatabaseUtilities.GetConsolidatedFieldsForBuiltinReport(strBuiltinReportName, strBRParametersDBName, strValues)
                strSQLQuery = "SELECT " & strValues & " FROM "
                strSQLQuery = strSQLQuery & tablename(0)
                ' Same date-range pattern as the created and modified cases, applied to [Deleted].
                varDateConds = ReportDatabaseUtilities.GetSQLDateRangeConditionforBR(strBRParametersDBName, strBuiltinReportName, strDomain, "[Deleted]")
                strWHERE = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomain) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHost)

                If Not ReportDatabaseUtilities.ISEmpty(varDateConds) Then
                    strWHERE = strWHERE & " AND (" & varDateConds & ")"
                End If
                strOrderCols = "ORDER BY [Deleted] DESC"

        End Select

        'Clean up operation for NULL values
        If Not ReportDatabaseUtilities.ISEmpty(strSQLQuery) Then
            ' Joins SELECT/FROM, the WHERE text (which in the count cases also carries the derived
            ' table) and the ORDER BY, separated by single spaces. When a piece is empty, only
            ' extra spaces are left behind.
            strTemp = strSQLQuery & Space(1) & strWHERE & Space(1) & strfnt & Space(1) & strOrderCols
        End If

        ' Returns strTemp, which is still empty when no case matched.
        GetBuiltinReportSQLQuery = strTemp

    End Function

#End Region
    ''' <summary>
    ''' Names of the Quick Report
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property GetQuickReportNames() As String()
        Get
            ' The array starts as Nothing and is sized by whichever branch runs below.
            Dim strNames() As String = Nothing

            ' While _isCollectionPending is set, only the security group membership report is
            ' offered.
            If _isCollectionPending Then

                ' ReDim Preserve on a Nothing array simply creates one element, since there is
                ' nothing to keep. Each entry is a display name and a report ID joined by a
                ' semicolon.
                ReDim Preserve strNames(0)
                strNames(0) = "Security group membership (Direct/Indirect);" + "QGReport017"

            Else

                ' An upper bound of 15 gives 16 slots, indices 0 through 15.
                ReDim strNames(15)
                strNames(0) = "Universal groups;" + "QGReport001"
                strNames(1) = "Global groups;" + "QGReport002"
                strNames(2) = "Domain local groups;" + "QGReport003"
                strNames(3) = "Distribution groups;" + "QGReport004"
                strNames(4) = "Security groups;" + "QGReport005"
                ' Index 5 holds an empty string, so the array keeps 16 elements while only 15
                ' carry a name and an ID.
                strNames(5) = ""
                strNames(6) = "Deleted Groups;" + "QGReport007"
                strNames(7) = "Groups that are a member of another Group;" + "QGReport008"
                strNames(8) = "Members of Administrators group;" + "QGReport009"
                strNames(9) = "Members of Domain Admins group;" + "QGReport010"
                strNames(10) = "Members of Enterprise Admins group;" + "QGReport011"
                strNames(11) = "List of Managed Groups;" + "QGReport012"
                strNames(12) = "List of Unmanaged Groups;" + "QGReport013"
                strNames(13) = "Groups that are not a member of any other Group;" + "QGReport014"
                strNames(14) = "Nested Groups that form a loop;" + "QGReport015"
                strNames(15) = "Nested Groups;" + "QGReport016"

            End If

            ' Assigning to the property name sets the value that the Get returns.
            GetQuickReportNames = strNames
        End Get
    End Property

End Class
