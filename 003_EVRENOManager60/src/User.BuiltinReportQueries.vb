' Builds the SQL text for the built-in user reports. The report identifier on the passed report
' item object selects one Select Case branch. Each branch gets its column list, and sometimes a
' stored parameter, from ReportDatabaseUtilities using the parameters database name, then adds its
' own filter to a WHERE clause. Every branch limits rows to the given domain name and host name;
' most add one more test, such as a flag column, a date range, a group-count subquery or a
' container match. The pieces are joined into one SELECT at the end, and an identifier that
' matches no branch produces an empty string.
Imports System.Data.OleDb
Imports System.Data.Common
Imports System.DirectoryServices
Imports System.Runtime.InteropServices
Imports EVRENOManager60.BaseClasses
Imports EvrenoReporting
Partial Public Class User
    Inherits SchemaAttributeManager
#Region "Built In Reports"

    ''' <summary>
    ''' Returns the full query for the report identified by objBRItemObject, or an empty string when
    ''' the identifier is not one of the cases below. strDomain and strHost limit the rows to one
    ''' snapshot source, and strBRParametersDBName is only passed on to the helper calls.
    ''' </summary>
    Public Function GetBuiltinReportSQLQuery(strDomain As String, _
                                             strHost As String, _
                                             strBRParametersDBName As String, _
                                              ByRef objBRItemObject As Object) As String
        Dim intItemParamInt As Short
        Dim strCompareColumnName As String
        Dim strWhereCondition As String = ""
        Dim strOrderBy As String = ""
        Dim objItemParamValue As Object
        Dim strBRItemName As String
        Dim strCompareTableName As Object
        Dim strCompareID As Object
        Dim strItemParamStringValue As String
        Dim strConsolidatedFields As String = ""
        Dim strFromTables As String = ""
        Dim strFromJoinConditions As String = ""
        Dim strSQLQuery As String = ""
        Dim objTempGroupCount As Object = Nothing
        Dim strTempGroupCountCondition As String
        Dim strIncludeSubcontainersValue As String
        Dim strTempTable1 As String
        ' objBRItemObject is typed Object, so these members are resolved at run time and must
        ' exist on the actual object. Table names and IDs are indexed collections, and every
        ' branch reads only element 0.
        strCompareTableName = objBRItemObject.PrimaryReportTableName
        strCompareID = objBRItemObject.PrimaryReportID
        strBRItemName = CStr(objBRItemObject.ReportID)
        ' Each branch sets strFromTables, and most also set strWhereCondition and strOrderBy. The
        ' assembly after End Select depends only on those variables, so a new report only needs a
        ' new Case that fills them.
        Select Case strBRItemName
            Case Is = "BRUserReportItem1"
                strCompareColumnName = strCompareID(0)
                ' strConsolidatedFields is passed in empty and then used as the SELECT list, so
                ' the columns each report shows come from this call and the parameters database,
                ' not from this method.
                Call ReportDatabaseUtilities.GetConsolidatedFieldsForBuiltinReport(strBRItemName, strBRParametersDBName, strConsolidatedFields)
                strFromTables = "SELECT " & strConsolidatedFields & " FROM " & strCompareTableName(0)
                strTempTable1 = "[Created]"
                ' Asks the parameters database for a date-range condition on [Created] for this
                ' report. The result is tested with ISEmpty below, so a report with no stored
                ' range keeps only the domain and host filter.
                strItemParamStringValue = ReportDatabaseUtilities.GetSQLDateRangeConditionforBR(strBRParametersDBName, strBRItemName, strDomain, strTempTable1)
                strWhereCondition = "WHERE [DomainName] = " + ReportDatabaseUtilities.Quotes(strDomain) + " AND [HostName] = " + ReportDatabaseUtilities.Quotes(strHost)
                ' The range condition is wrapped in parentheses so that any OR inside it cannot
                ' escape the preceding AND and widen the domain and host scope.
                If ReportDatabaseUtilities.ISEmpty(strItemParamStringValue) = False Then
                    strWhereCondition = strWhereCondition + " AND (" & strItemParamStringValue & ")"
                End If
                ' Newest creations come first; the Modified, Deleted and Last Logon branches
                ' follow the same pattern with their own column.
                strOrderBy = "ORDER BY [Created] DESC"
            Case Is = "BRUserReportItem2"
                strCompareColumnName = strCompareID(0)
                Call ReportDatabaseUtilities.GetConsolidatedFieldsForBuiltinReport(strBRItemName, strBRParametersDBName, strConsolidatedFields)
                strFromTables = "SELECT " & strConsolidatedFields & " FROM " & strCompareTableName(0)

                strTempTable1 = "[Modified]"
                strItemParamStringValue = ReportDatabaseUtilities.GetSQLDateRangeConditionforBR(strBRParametersDBName, strBRItemName, strDomain, strTempTable1)
                strWhereCondition = "WHERE [DomainName] = " + ReportDatabaseUtilities.Quotes(strDomain) + " AND [HostName] = " + ReportDatabaseUtilities.Quotes(strHost)
                If ReportDatabaseUtilities.ISEmpty(strItemParamStringValue) = False Then
                    strWhereCondition = strWhereCondition + " AND (" & strItemParamStringValue & ")"
                End If
                strOrderBy = "ORDER BY [Modified] DESC"
            Case Is = "BRUserReportItem4"
                strCompareColumnName = strCompareID(0)
                Call ReportDatabaseUtilities.GetConsolidatedFieldsForBuiltinReport(strBRItemName, strBRParametersDBName, strConsolidatedFields)
                strFromTables = "SELECT " & strConsolidatedFields & " FROM " & strCompareTableName(0)
                ' Flag columns are compared with quoted text ('true' or 'True'), not booleans, so
                ' these filters depend on how the snapshot tables store the flag text.
                strWhereCondition = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomain) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHost) & " AND [user must change password at next logon] = 'true'"

            Case Is = "BRUserReportItem5"
                strCompareColumnName = strCompareID(0)
                Call ReportDatabaseUtilities.GetConsolidatedFieldsForBuiltinReport(strBRItemName, strBRParametersDBName, strConsolidatedFields)
                strFromTables = "SELECT " & strConsolidatedFields & " FROM " & strCompareTableName(0)
                strWhereCondition = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomain) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHost) & " AND [user cannot change password] = 'true'"

            Case Is = "BRUserReportItem6"
                strCompareColumnName = strCompareID(0)
                Call ReportDatabaseUtilities.GetConsolidatedFieldsForBuiltinReport(strBRItemName, strBRParametersDBName, strConsolidatedFields)
                strFromTables = "SELECT " & strConsolidatedFields & " FROM " & strCompareTableName(0)
                strWhereCondition = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomain) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHost) & " AND [password never expires] = 'true'"

            ' Two reports share this branch because only the flag value differs: report 8 keeps
            ' disabled accounts and report 25 keeps enabled ones.
            Case Is = "BRUserReportItem8", Is = "BRUserReportItem25"
                strCompareColumnName = strCompareID(0)
                Call ReportDatabaseUtilities.GetConsolidatedFieldsForBuiltinReport(strBRItemName, strBRParametersDBName, strConsolidatedFields)
                strFromTables = "SELECT " & strConsolidatedFields & " FROM " & strCompareTableName(0)
                If strBRItemName = "BRUserReportItem8" Then
                    strWhereCondition = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomain) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHost) & " AND [account is disabled] = 'true'"
                ElseIf strBRItemName = "BRUserReportItem25" Then
                    strWhereCondition = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomain) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHost) & " AND [account is disabled] = 'false'"
                End If

            Case Is = "BRUserReportItem9"
                strCompareColumnName = strCompareID(0)
                Call ReportDatabaseUtilities.GetConsolidatedFieldsForBuiltinReport(strBRItemName, strBRParametersDBName, strConsolidatedFields)
                strFromTables = "SELECT " & strConsolidatedFields & " FROM " & strCompareTableName(0)
                strWhereCondition = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomain) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHost) & " AND [account is locked out] = 'true'"

            Case Is = "BRUserReportItem10"
                strCompareColumnName = strCompareID(0)
                Call ReportDatabaseUtilities.GetConsolidatedFieldsForBuiltinReport(strBRItemName, strBRParametersDBName, strConsolidatedFields)
                strFromTables = "SELECT " & strConsolidatedFields & " FROM " & strCompareTableName(0)
                strWhereCondition = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomain) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHost) & " AND [account expires] = 'true'"

            Case Is = "BRUserReportItem12"
                strCompareColumnName = strCompareID(0)
                Call ReportDatabaseUtilities.GetConsolidatedFieldsForBuiltinReport(strBRItemName, strBRParametersDBName, strConsolidatedFields)
                strFromTables = "SELECT " & strConsolidatedFields & " FROM " & strCompareTableName(0)
                strWhereCondition = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomain) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHost) & " AND [Store password using reversible encryption] = 'True'"

            Case Is = "BRUserReportItem13"
                strCompareColumnName = strCompareID(0)
                Call ReportDatabaseUtilities.GetConsolidatedFieldsForBuiltinReport(strBRItemName, strBRParametersDBName, strConsolidatedFields)
                strFromTables = "SELECT " & strConsolidatedFields & " FROM " & strCompareTableName(0)
                strWhereCondition = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomain) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHost) & " AND [Smart card is required for interactive logon] = 'True'"

            Case Is = "BRUserReportItem14"
                strCompareColumnName = strCompareID(0)
                Call ReportDatabaseUtilities.GetConsolidatedFieldsForBuiltinReport(strBRItemName, strBRParametersDBName, strConsolidatedFields)
                strFromTables = "SELECT " & strConsolidatedFields & " FROM " & strCompareTableName(0)
                strWhereCondition = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomain) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHost) & " AND [Account is trusted for delegation] = 'True'"


            Case Is = "BRUserReportItem15"
                strCompareColumnName = strCompareID(0)
                Call ReportDatabaseUtilities.GetConsolidatedFieldsForBuiltinReport(strBRItemName, strBRParametersDBName, strConsolidatedFields)
                strFromTables = "SELECT " & strConsolidatedFields & " FROM " & strCompareTableName(0)
                strWhereCondition = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomain) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHost) & " AND [Account is sensitive and cannot be delegated] = 'True'"


            Case Is = "BRUserReportItem16"
                strCompareColumnName = strCompareID(0)
                Call ReportDatabaseUtilities.GetConsolidatedFieldsForBuiltinReport(strBRItemName, strBRParametersDBName, strConsolidatedFields)
                strFromTables = "SELECT " & strConsolidatedFields & " FROM " & strCompareTableName(0)
                strWhereCondition = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomain) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHost) & " AND [Use DES encryption types for this account] = 'True'"


            Case Is = "BRUserReportItem17"
                strCompareColumnName = strCompareID(0)
                Call ReportDatabaseUtilities.GetConsolidatedFieldsForBuiltinReport(strBRItemName, strBRParametersDBName, strConsolidatedFields)
                strFromTables = "SELECT " & strConsolidatedFields & " FROM " & strCompareTableName(0)
                strWhereCondition = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomain) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHost) & " AND [Do not require Kerberos preauthentication] = 'True'"

            Case Is = "BRUserReportItem18"
                ' T1 is the alias given to the derived table built below, and the outer join
                ' condition uses the same name.
                strTempGroupCountCondition = "T1"
                strCompareColumnName = strCompareID(0)
                Call ReportDatabaseUtilities.GetConsolidatedFieldsForBuiltinReport(strBRItemName, strBRParametersDBName, strConsolidatedFields)

                ' Reads the stored parameter "N" into objTempGroupCount; it becomes the threshold
                ' in the HAVING clause.
                ReportDatabaseUtilities.GetBRItemParamValueFromDB(strBRParametersDBName, strBRItemName, "N", intItemParamInt, objTempGroupCount)
                ' If no value is stored, the threshold falls back to 1, so by default the report
                ' lists users with two or more group memberships.
                If IsNothing(objTempGroupCount) Then
                    objTempGroupCount = CShort(1)
                End If
                ' Adds the table name to the column list, because T1 also exposes [Fully qualified
                ' domain name of object]; an unqualified name would be ambiguous once the derived
                ' table joins in.
                strConsolidatedFields = ReportDatabaseUtilities.GetFieldsWithTableAliasName(strConsolidatedFields, strCompareTableName(0))

                ' The trailing comma makes this an old-style comma join: the derived table placed
                ' in strWhereCondition becomes the second FROM source.
                strFromTables = "SELECT " & strConsolidatedFields & " FROM " & strCompareTableName(0) & ","
                ' Unlike the other branches, this text starts with the subquery and holds its own
                ' WHERE. With N = 3 the result reads "SELECT tbl.cols FROM tbl, (SELECT fqdn,
                ' COUNT(...) ... HAVING COUNT([Member Of]) > 3)T1 WHERE tbl.fqdn = T1.fqdn AND
                ' tbl.[DomainName] = ... AND tbl.[HostName] = ...". Only users with at least four
                ' non-null memberships in this domain and host are kept, and each keeps all of its
                ' rows.
                strWhereCondition = " (SELECT [Fully qualified domain name of object], COUNT([Member Of]) AS [Number of groups] FROM " _
                                        & strCompareTableName(0) _
                                        & " WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomain) _
                                        & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHost) _
                                        & " AND NOT([Member Of] IS NULL)" _
                                        & " GROUP BY [Fully qualified domain name of object] " _
                                        & " HAVING COUNT([Member Of]) > " & objTempGroupCount & ")" & strTempGroupCountCondition & " WHERE " _
                                        & strCompareTableName(0) _
                                         & ".[Fully qualified domain name of object]" _
                                        & " = " _
                                        & strTempGroupCountCondition _
                                        & ".[Fully qualified domain name of object]" _
                                        & " AND " & strCompareTableName(0) & ".[DomainName] = " & ReportDatabaseUtilities.Quotes(strDomain) _
                                        & " AND " & strCompareTableName(0) & ".[HostName] = " & ReportDatabaseUtilities.Quotes(strHost)

            Case Is = "BRUserReportItem19"
                strCompareColumnName = strCompareID(0)
                Call ReportDatabaseUtilities.GetConsolidatedFieldsForBuiltinReport(strBRItemName, strBRParametersDBName, strConsolidatedFields)
                strFromTables = "SELECT " & strConsolidatedFields & " FROM " & strCompareTableName(0)
                ' The leading space is harmless, because the final assembly already puts spaces
                ' between the parts.
                strWhereCondition = " WHERE [DomainName] = " + ReportDatabaseUtilities.Quotes(strDomain) + " AND [HostName] = " + ReportDatabaseUtilities.Quotes(strHost)

                strTempTable1 = "[Last Logon]"
                strItemParamStringValue = ReportDatabaseUtilities.GetSQLDateRangeConditionforBR(strBRParametersDBName, strBRItemName, strDomain, strTempTable1)

                If ReportDatabaseUtilities.ISEmpty(strItemParamStringValue) = False Then
                    ' The stored range is negated here, so this report lists users whose [Last
                    ' Logon] falls outside the configured range. Report 20 below uses the same
                    ' column without NOT and keeps users inside it.
                    strWhereCondition = strWhereCondition + " AND ( NOT (" & strItemParamStringValue & "))"
                End If


            Case Is = "BRUserReportItem20"
                strCompareColumnName = strCompareID(0)
                Call ReportDatabaseUtilities.GetConsolidatedFieldsForBuiltinReport(strBRItemName, strBRParametersDBName, strConsolidatedFields)
                strFromTables = "SELECT " & strConsolidatedFields & " FROM " & strCompareTableName(0)
                strWhereCondition = " WHERE [DomainName] = " + ReportDatabaseUtilities.Quotes(strDomain) + " AND [HostName] = " + ReportDatabaseUtilities.Quotes(strHost)

                strTempTable1 = "[Last Logon]"
                strItemParamStringValue = ReportDatabaseUtilities.GetSQLDateRangeConditionforBR(strBRParametersDBName, strBRItemName, strDomain, strTempTable1)

                If ReportDatabaseUtilities.ISEmpty(strItemParamStringValue) = False Then
                    ' The same stored-range mechanism is used, but the condition is kept as is,
                    ' and the newest logons are listed first.
                    strWhereCondition = strWhereCondition + " AND (" & strItemParamStringValue & ")"
                End If
                strOrderBy = "ORDER BY [Last Logon] DESC"

            Case Is = "BRUserReportItem11"
                strCompareColumnName = strCompareID(0)
                Call ReportDatabaseUtilities.GetConsolidatedFieldsForBuiltinReport(strBRItemName, strBRParametersDBName, strConsolidatedFields)
                strFromTables = "SELECT " & strConsolidatedFields & " FROM " & strCompareTableName(0)
                strWhereCondition = " WHERE [DomainName] = " + ReportDatabaseUtilities.Quotes(strDomain) + " AND [HostName] = " + ReportDatabaseUtilities.Quotes(strHost)

                ' The range applies to the account expiration date, so the stored range picks
                ' accounts that expire within it.
                strTempTable1 = "[Account expiration date]"
                strItemParamStringValue = ReportDatabaseUtilities.GetSQLDateRangeConditionforBR(strBRParametersDBName, strBRItemName, strDomain, strTempTable1)
                If ReportDatabaseUtilities.ISEmpty(strItemParamStringValue) = False Then
                    strWhereCondition = strWhereCondition + " AND (" & strItemParamStringValue & ")"
                End If
                ' Ascending order puts the earliest expiration first, unlike the creation and
                ' modification reports, which sort newest first.
                strOrderBy = "ORDER BY [Account expiration date] ASC"

            Case Is = "BRUserReportItem3"
                strCompareColumnName = strCompareID(0)
                Call ReportDatabaseUtilities.GetConsolidatedFieldsForBuiltinReport(strBRItemName, strBRParametersDBName, strConsolidatedFields)
                strFromTables = "SELECT " & strConsolidatedFields & " FROM " & strCompareTableName(0)
                strTempTable1 = "[Deleted]"
                ' The date range is read before the WHERE text is built, but it is only appended
                ' after the base condition exists, so the order of these two statements does not
                ' matter.
                strItemParamStringValue = ReportDatabaseUtilities.GetSQLDateRangeConditionforBR(strBRParametersDBName, strBRItemName, strDomain, strTempTable1)
                strWhereCondition = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomain) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHost)

                If ReportDatabaseUtilities.ISEmpty(strItemParamStringValue) = False Then
                    strWhereCondition = strWhereCondition + " AND (" & strItemParamStringValue & ")"
                End If
                strOrderBy = "ORDER BY [Deleted] DESC"

            Case Is = "BRUserReportItem7"
                strCompareColumnName = strCompareID(0)
                Call ReportDatabaseUtilities.GetConsolidatedFieldsForBuiltinReport(strBRItemName, strBRParametersDBName, strConsolidatedFields)
                strFromTables = "SELECT " & strConsolidatedFields & " FROM " & strCompareTableName(0)
                strWhereCondition = " WHERE [DomainName] = " + ReportDatabaseUtilities.Quotes(strDomain) + " AND [HostName] = " + ReportDatabaseUtilities.Quotes(strHost)

                ' Same pattern as the expiration report, applied to [Password expiration date],
                ' and also sorted with the earliest date first.
                strTempTable1 = "[Password expiration date]"
                strItemParamStringValue = ReportDatabaseUtilities.GetSQLDateRangeConditionforBR(strBRParametersDBName, strBRItemName, strDomain, strTempTable1)
                If ReportDatabaseUtilities.ISEmpty(strItemParamStringValue) = False Then
                    strWhereCondition = strWhereCondition + " AND (" & strItemParamStringValue & ")"
                End If
                strOrderBy = "ORDER BY [Password expiration date] ASC"

            Case Is = "BRUserReportItem21"
                Call ReportDatabaseUtilities.GetConsolidatedFieldsForBuiltinReport(strBRItemName, strBRParametersDBName, strConsolidatedFields)
                strFromTables = "SELECT " & strConsolidatedFields & " FROM " & strCompareTableName(0)
                ' The equality test on an empty literal matches only rows whose logon script is
                ' stored as empty text; in SQL a NULL value does not satisfy = ''.
                strWhereCondition = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomain) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHost) & " AND [Logon Script]=''"

            Case Is = "BRUserReportItem22"
                Call ReportDatabaseUtilities.GetConsolidatedFieldsForBuiltinReport(strBRItemName, strBRParametersDBName, strConsolidatedFields)
                strFromTables = "SELECT " & strConsolidatedFields & " FROM " & strCompareTableName(0)
                ' This branch applies only the domain and host scope, so the report's content
                ' comes entirely from the columns chosen for it in the parameters database.
                ' Reports 24, 26 and 28 work the same way.
                strWhereCondition = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomain) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHost)


            Case Is = "BRUserReportItem23"
                Call ReportDatabaseUtilities.GetConsolidatedFieldsForBuiltinReport(strBRItemName, strBRParametersDBName, strConsolidatedFields)
                strFromTables = "SELECT " & strConsolidatedFields & " FROM " & strCompareTableName(0)
                ' This is an exact text match on [Member Of], so a value in any other form, such
                ' as a full distinguished name, is not matched.
                strWhereCondition = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomain) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHost) & " AND [Member Of] = 'Domain Admins'"

            Case Is = "BRUserReportItem24"
                Call ReportDatabaseUtilities.GetConsolidatedFieldsForBuiltinReport(strBRItemName, strBRParametersDBName, strConsolidatedFields)
                strFromTables = "SELECT " & strConsolidatedFields & " FROM " & strCompareTableName(0)
                strWhereCondition = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomain) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHost)


            Case Is = "BRUserReportItem26"
                Call ReportDatabaseUtilities.GetConsolidatedFieldsForBuiltinReport(strBRItemName, strBRParametersDBName, strConsolidatedFields)
                strFromTables = "SELECT " & strConsolidatedFields & " FROM " & strCompareTableName(0)
                strWhereCondition = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomain) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHost)


            Case Is = "BRUserReportItem27"
                ' Starts empty, so a missing "Includesubcontainers" parameter behaves like any
                ' value other than "True" and restricts the report to direct children.
                strIncludeSubcontainersValue = String.Empty
                Call ReportDatabaseUtilities.GetConsolidatedFieldsForBuiltinReport(strBRItemName, strBRParametersDBName, strConsolidatedFields)
                ' Each parameter lookup writes into objItemParamValue. It is reset to Nothing
                ' before the next lookup, so a missing "Container Name" cannot inherit the flag's
                ' value and is detected by IsNothing below.
                ReportDatabaseUtilities.GetBRItemParamValueFromDB(strBRParametersDBName, strBRItemName, "Includesubcontainers", intItemParamInt, objItemParamValue)
                If Not IsNothing(objItemParamValue) Then
                    strIncludeSubcontainersValue = CStr(objItemParamValue)
                End If
                objItemParamValue = Nothing
                ReportDatabaseUtilities.GetBRItemParamValueFromDB(strBRParametersDBName, strBRItemName, "Container Name", intItemParamInt, objItemParamValue)

                strFromTables = "SELECT " & strConsolidatedFields & " FROM " & strCompareTableName(0)

                ' Without a container name the report covers every user for the domain and host,
                ' and the subcontainer flag is ignored.
                If IsNothing(objItemParamValue) Then
                    strWhereCondition = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomain) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHost)
                Else
                    ' The string comparison is exact, so only the text "True" turns on
                    ' subcontainer inclusion.
                    If (strIncludeSubcontainersValue = "True") Then
                        ' A leading % matches any distinguished name that ends with the container
                        ' name. This covers objects directly in the container and objects at any
                        ' depth below it.
                        strWhereCondition = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomain) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHost) & " AND [Distinguished Name] LIKE " & ReportDatabaseUtilities.Quotes("%" & objItemParamValue)
                    Else
                        ' The second pattern removes objects nested deeper. For container
                        ' "OU=Sales,DC=x,DC=com", "CN=Ann,OU=Sales,DC=x,DC=com" has one comma
                        ' before the container and is kept. "CN=Bob,OU=East,OU=Sales,DC=x,DC=com"
                        ' matches "%,%,OU=Sales,..." and is excluded.
                        strWhereCondition = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomain) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHost) & " AND [Distinguished Name] LIKE " & ReportDatabaseUtilities.Quotes("%" & objItemParamValue) & " AND NOT ([Distinguished Name] LIKE " & ReportDatabaseUtilities.Quotes("%,%," & objItemParamValue) & ")"
                    End If
                End If
                ' The container report is sorted by object name instead of a date.
                strOrderBy = "ORDER BY [Object Name]"

            Case Is = "BRUserReportItem28"
                Call ReportDatabaseUtilities.GetConsolidatedFieldsForBuiltinReport(strBRItemName, strBRParametersDBName, strConsolidatedFields)
                strFromTables = "SELECT " & strConsolidatedFields & " FROM " & strCompareTableName(0)
                strWhereCondition = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomain) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHost)


        End Select
        ' strFromTables stays empty only when no Case matched, and then the method returns an
        ' empty string instead of a partial query.
        If ReportDatabaseUtilities.ISEmpty(strFromTables) = False Then
            ' The parts are joined with single spaces, and empty parts simply leave extra spaces.
            ' For report 1 this gives "SELECT cols FROM tbl WHERE [DomainName] = ... AND
            ' [HostName] = ... AND (range)" followed by spaces and "ORDER BY [Created] DESC".
            strSQLQuery = strFromTables & Space(1) & strWhereCondition & Space(1) & strFromJoinConditions & Space(1) & strOrderBy
        End If
        ' The result is returned by assigning to the function name, so the text built above is the
        ' method's only output.
        GetBuiltinReportSQLQuery = strSQLQuery
    End Function

#End Region
End Class
