' Builds SQL text for computer-account insight report items and prepares the data around them:
' table names, display names, statuses, parameter definitions and default parameter values.
' BuildInsightQuery first resolves table names through CollectTableNames, then picks select,
' filter and sort pieces by report ID and joins them. LoadInsightReportItems splits "caption;id"
' names into InsightReportItem objects, and UpdateReportSources passes each item with its domain
' and host to SetPrimaryReportInfo. RequiresDateParameters declares From/To date parameters for
' the date-filtered items, which FillReportParameterValues fills with defaults and stores. Option
' Strict Off allows the late-bound indexing and member calls on Object values used throughout.
Option Strict Off
Option Explicit On
Imports EvrenoReporting
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Public Class ComputerAccount

    Private Function BuildInsightQuery( _
        ByVal reportId As String, _
        ByVal domain As String, _
        ByVal host As String, _
        ByRef primaryReportIds As Object _
    ) As String

        Dim query As String
        Dim whereClause As String
        Dim fieldList As String
        Dim groupClause As String
        Dim orderClause As String
        Dim tableNames As String()
        Dim selectClause As String

        selectClause = ""
        whereClause = ""
        groupClause = ""
        orderClause = ""
        query = ""

        Dim fieldSource As String
        Dim dateCondition As String
        Dim dbName As String
        Dim dateColumn As String

        tableNames = Nothing

        ' When primaryReportIds is Nothing, tableNames stays Nothing and any matching case fails on
        ' tableNames(0).
        If Not IsNothing(primaryReportIds) Then
            ' CollectTableNames replaces tableNames. Only tableNames(0) is used below, which is
            ' the table of the first source that has one, not necessarily the table of
            ' primaryReportIds(0).
            CollectTableNames(primaryReportIds, tableNames)
        End If


        Select Case reportId

            Case "ComputerAccountInsightReportItem2"

                ' The column list comes from the first primary source while the table comes from
                ' tableNames(0). The two refer to the same source only when that first source has
                ' a table.
                fieldSource = primaryReportIds(0)

                fieldList = Fields(fieldSource, "")
                selectClause = "SELECT " & fieldList & " FROM " & tableNames(0)

                dbName = GetDbName()
                dateColumn = "[Created]"
                ' The date condition is built from the database name, report ID, domain and the
                ' column being filtered. An empty result means the query has no date limit rather
                ' than an empty match.
                dateCondition = ReportDatabaseUtilities.GetSQLDateRangeCondition(dbName, reportId, domain, dateColumn)

                whereClause = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(domain) & _
                " AND [HostName] = " & ReportDatabaseUtilities.Quotes(host)
                If Not ReportDatabaseUtilities.ISEmpty(dateCondition) Then
                    ' The parentheses keep any OR inside the date condition grouped, so it cannot
                    ' escape the domain and host tests joined by AND.
                    whereClause = whereClause & " AND (" & dateCondition & ")"
                End If

                ' Newest creations come first. Items 3 and 13 follow the same pattern on
                ' [Modified] and [Deleted].
                orderClause = "ORDER BY [Created] DESC"

            Case "ComputerAccountInsightReportItem3"

                fieldSource = primaryReportIds(0)

                fieldList = Fields(fieldSource, "")
                selectClause = "SELECT " & fieldList & " FROM " & tableNames(0)

                dbName = GetDbName()
                dateColumn = "[Modified]"
                dateCondition = ReportDatabaseUtilities.GetSQLDateRangeCondition(dbName, reportId, domain, dateColumn)

                whereClause = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(domain) & _
                " AND [HostName] = " & ReportDatabaseUtilities.Quotes(host)
                If Not ReportDatabaseUtilities.ISEmpty(dateCondition) Then
                    whereClause = whereClause & " AND (" & dateCondition & ")"
                End If

                orderClause = "ORDER BY [Modified] DESC"

            Case "ComputerAccountInsightReportItem4"

                fieldSource = primaryReportIds(0)

                fieldList = Fields(fieldSource, "")
                selectClause = "SELECT " & fieldList & " FROM " & tableNames(0)

                ' Items 4 to 7 have no date filter and set no ORDER BY, so orderClause stays ""
                ' and the row order is left to the database.
                whereClause = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(domain) & _
                " AND [HostName] = " & ReportDatabaseUtilities.Quotes(host) & " AND [Account is disabled] = 'True'"

            Case "ComputerAccountInsightReportItem5"

                fieldSource = primaryReportIds(0)

                fieldList = Fields(fieldSource, "")
                selectClause = "SELECT " & fieldList & " FROM " & tableNames(0)

                whereClause = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(domain) & _
                " AND [HostName] = " & ReportDatabaseUtilities.Quotes(host) & " AND [Role] = 'Domain Controller'"

            Case "ComputerAccountInsightReportItem6"

                fieldSource = primaryReportIds(0)

                fieldList = Fields(fieldSource, "")
                selectClause = "SELECT " & fieldList & " FROM " & tableNames(0)

                whereClause = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(domain) & _
                " AND [HostName] = " & ReportDatabaseUtilities.Quotes(host) & " AND [Role] = 'Workstation or Server'"

            Case "ComputerAccountInsightReportItem7"

                fieldSource = primaryReportIds(0)

                fieldList = Fields(fieldSource, "")
                selectClause = "SELECT " & fieldList & " FROM " & tableNames(0)

                whereClause = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(domain) & _
                " AND [HostName] = " & ReportDatabaseUtilities.Quotes(host) & " AND [Trust computer for delegation] = 'Yes'"

            Case "ComputerAccountInsightReportItem8"

                ' From here on, each operating-system item uses this fixed five-column list
                ' instead of Fields, so it does not read primaryReportIds(0). It still needs
                ' tableNames(0), though.
                fieldList = "[Operating System], " & _
                "[Object Name], " & _
                "[Fully qualified domain name of object], " & _
                "[Version], " & _
                "[Service Pack]"

                selectClause = "SELECT " & fieldList & " FROM " & tableNames(0)

                whereClause = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(domain) & _
                " AND [HostName] = " & ReportDatabaseUtilities.Quotes(host) & _
                " AND [Operating System] = 'Windows Server 2003'"

                orderClause = "ORDER BY [Object Name]"

            Case "ComputerAccountInsightReportItem9"

                fieldList = "[Operating System], " & _
                "[Object Name], " & _
                "[Fully qualified domain name of object], " & _
                "[Version], " & _
                "[Service Pack]"

                selectClause = "SELECT " & fieldList & " FROM " & tableNames(0)

                whereClause = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(domain) & _
                " AND [HostName] = " & ReportDatabaseUtilities.Quotes(host) & _
                " AND [Operating System] = 'Windows XP Professional'"

                orderClause = "ORDER BY [Object Name]"

            Case "ComputerAccountInsightReportItem10"

                fieldList = "[Operating System], " & _
                "[Object Name], " & _
                "[Fully qualified domain name of object], " & _
                "[Version], " & _
                "[Service Pack]"

                selectClause = "SELECT " & fieldList & " FROM " & tableNames(0)

                whereClause = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(domain) & _
                " AND [HostName] = " & ReportDatabaseUtilities.Quotes(host) & _
                " AND [Operating System] = 'Windows 2000 Server'"

                orderClause = "ORDER BY [Object Name]"

            Case "ComputerAccountInsightReportItem11"

                fieldList = "[Operating System], " & _
                "[Object Name], " & _
                "[Fully qualified domain name of object], " & _
                "[Version], " & _
                "[Service Pack]"

                selectClause = "SELECT " & fieldList & " FROM " & tableNames(0)

                whereClause = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(domain) & _
                " AND [HostName] = " & ReportDatabaseUtilities.Quotes(host) & _
                " AND [Operating System] = 'Windows 2000 Professional'"

                orderClause = "ORDER BY [Object Name]"

            Case "ComputerAccountInsightReportItem12"

                fieldList = "[Operating System], " & _
                "[Object Name], " & _
                "[Fully qualified domain name of object], " & _
                "[Version], " & _
                "[Service Pack]"

                selectClause = "SELECT " & fieldList & " FROM " & tableNames(0)

                whereClause = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(domain) & _
                " AND [HostName] = " & ReportDatabaseUtilities.Quotes(host) & _
                " AND [Operating System] = 'Windows NT'"

                orderClause = "ORDER BY [Object Name]"

            Case "ComputerAccountInsightReportItem14"

                fieldList = "[Operating System], " & _
                "[Object Name], " & _
                "[Fully qualified domain name of object], " & _
                "[Version], " & _
                "[Service Pack]"

                selectClause = "SELECT " & fieldList & " FROM " & tableNames(0)

                ' LIKE with a trailing % matches any value that begins with "Windows Vista",
                ' whatever edition or suffix follows.
                whereClause = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(domain) & _
                " AND [HostName] = " & ReportDatabaseUtilities.Quotes(host) & _
                " AND [Operating System] LIKE 'Windows Vista%'"

                orderClause = "ORDER BY [Object Name]"

            Case "ComputerAccountInsightReportItem15"

                fieldList = "[Operating System], " & _
                "[Object Name], " & _
                "[Fully qualified domain name of object], " & _
                "[Version], " & _
                "[Service Pack]"

                selectClause = "SELECT " & fieldList & " FROM " & tableNames(0)

                ' Both wildcards are needed. "Windows Server 2008 R2" matches because the first %
                ' takes nothing and the second takes " R2". Text between "Server" and " 2008" is
                ' also allowed.
                whereClause = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(domain) & _
                " AND [HostName] = " & ReportDatabaseUtilities.Quotes(host) & _
                " AND [Operating System] LIKE 'Windows Server% 2008%'"

                orderClause = "ORDER BY [Object Name]"

            ' Item 13 sits after item 15, but the order of cases has no effect because every case
            ' label is a distinct string.
            Case "ComputerAccountInsightReportItem13"

                fieldSource = primaryReportIds(0)

                fieldList = Fields(fieldSource, "")
                selectClause = "SELECT " & fieldList & " FROM " & tableNames(0)

                dbName = GetDbName()
                dateColumn = "[Deleted]"
                dateCondition = ReportDatabaseUtilities.GetSQLDateRangeCondition(dbName, reportId, domain, dateColumn)

                whereClause = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(domain) & _
                " AND [HostName] = " & ReportDatabaseUtilities.Quotes(host)
                If Not ReportDatabaseUtilities.ISEmpty(dateCondition) Then
                    whereClause = whereClause & " AND (" & dateCondition & ")"
                End If

                orderClause = "ORDER BY [Deleted] DESC"

            Case "ComputerAccountInsightReportItem16"

                fieldList = "[Operating System], " & _
                "[Object Name], " & _
                "[Fully qualified domain name of object], " & _
                "[Version], " & _
                "[Service Pack]"

                selectClause = "SELECT " & fieldList & " FROM " & tableNames(0)

                whereClause = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(domain) & _
                " AND [HostName] = " & ReportDatabaseUtilities.Quotes(host) & _
                " AND [Operating System] LIKE 'Windows 7%'"

                orderClause = "ORDER BY [Object Name]"

        End Select

        If Not ReportDatabaseUtilities.ISEmpty(selectClause) Then
            ' groupClause is never set, so it is always "". For item 4 this gives "SELECT <fields>
            ' FROM <table> WHERE [DomainName] = ... AND [Account is disabled] = 'True'" followed
            ' by two trailing spaces, one from each empty clause.
            query = selectClause & Space(1) & whereClause & Space(1) & groupClause & Space(1) & orderClause
        End If

        ' Set the function return value

        BuildInsightQuery = query

    End Function

    ''' <summary>
    ''' Fills targetItems with one value per key in sourceItems, each taken from
    ''' ReportIdByTabName. Both arrays share the same bounds.
    ''' </summary>
    Private Sub CopyIndexedValues( _
        ByRef sourceItems As Object, _
        ByRef targetItems As Object _
    )

        Dim index As Short
        Dim itemKey As String
        Dim itemValue As String

        ' Clearing the output first means a Nothing source produces Nothing, instead of leaving a
        ' previous array in place.
        If Not IsNothing(targetItems) Then
            targetItems = Nothing
        End If

        If Not IsNothing(sourceItems) Then
            ' The output is sized to the same upper bound as the source, so slot i always holds
            ' the mapping of source element i.
            targetItems = New Object(UBound(sourceItems)) {}
            For index = 0 To UBound(sourceItems)
                itemKey = sourceItems(index)
                itemValue = ReportIdByTabName(sourceItems(index))
                targetItems(index) = itemValue
            Next
        End If

    End Sub

    ''' <summary>
    ''' Same shape as CopyIndexedValues, but each key is mapped through GetReportDisplayName. The
    ''' result is a parallel array of display names, one per key, or Nothing when sourceItems is
    ''' Nothing.
    ''' </summary>
    Private Sub CopyTransformedValues( _
        ByRef sourceItems As Object, _
        ByRef targetItems As Object _
    )

        Dim index As Short
        Dim itemKey As String
        Dim itemValue As String

        If Not IsNothing(targetItems) Then
            targetItems = Nothing
        End If

        If Not IsNothing(sourceItems) Then
            targetItems = New Object(UBound(sourceItems)) {}
            For index = 0 To UBound(sourceItems)
                itemKey = sourceItems(index)
                itemValue = GetReportDisplayName(itemKey)
                targetItems(index) = itemValue
            Next
        End If

    End Sub

    ''' <summary>
    ''' Produces one status per report ID, in the same order, using the same source database, domain
    ''' and host for each lookup. The loop index is Short, so arrays with an upper bound above 32767
    ''' overflow it.
    ''' </summary>
    Private Sub FillReportStatuses( _
        ByRef reportIds As Object, _
        ByRef sourceDbName As String, _
        ByRef domain As String, _
        ByRef host As String, _
        ByRef statuses As Object _
    )

        Dim index As Short
        Dim reportId As String
        Dim status As String

        If Not IsNothing(statuses) Then
            statuses = Nothing
        End If

        If Not IsNothing(reportIds) Then
            ' Any earlier array in statuses is discarded, and a new one with one slot per report
            ' ID takes its place.
            statuses = New Object(UBound(reportIds)) {}
            For index = 0 To UBound(reportIds)
                reportId = reportIds(index)
                status = ReportDatabaseUtilities.GetReportStatus(reportId, sourceDbName, domain, host)
                statuses(index) = status
            Next
        End If

    End Sub

    ''' <summary>
    ''' Gathers the first table name of each primary report source into tableNames. If no source
    ''' yields a table, tableNames stays Nothing.
    ''' </summary>
    Private Sub CollectTableNames( _
        ByRef primaryReportIds As Object, _
        ByRef tableNames As String() _
    )

        Dim index As Short
        Dim sourceName As String
        Dim sourceTables As String()

        If Not IsNothing(tableNames) Then
            tableNames = Nothing
        End If

        If Not IsNothing(primaryReportIds) Then
            ' Starting at -1 makes the first kept table land in slot 0. Each later one grows the
            ' array by exactly one while keeping earlier entries.
            Dim lastIndex As Short = -1
            For index = 0 To UBound(primaryReportIds)
                sourceName = primaryReportIds(index)
                sourceTables = GetTableName(sourceName)
                If Not IsNothing(sourceTables) Then
                    lastIndex = lastIndex + 1
                    ' A source with no table is skipped rather than stored as a blank. tableNames
                    ' can therefore be shorter than primaryReportIds, and its indexes need not line
                    ' up with source indexes.
                    ReDim Preserve tableNames(lastIndex)
                    ' Only the first table of a source is kept, even when GetTableName returns
                    ' several.
                    tableNames(lastIndex) = sourceTables(0)
                    sourceTables = Nothing
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Creates one InsightReportItem per entry in GetInsightReportItemNames and gives every item
    ''' the same tableName. The caller's reportItems is replaced outright.
    ''' </summary>
    Private Sub LoadInsightReportItems( _
        ByRef reportItems As Object, _
        ByVal tableName As String _
    )

        Dim index As Short
        Dim separatorPos As Short
        Dim itemNames As String()
        Dim reportId As String
        Dim reportCaption As String

        ' CopyArray hands back a separate copy, so the indexing below works on a String array of
        ' its own.
        itemNames = VB6.CopyArray(GetInsightReportItemNames())
        reportItems = New Object(UBound(itemNames)) {}

        For index = 0 To UBound(itemNames)
            reportItems(index) = New InsightReportItem()
            ' Each name has the form "caption;id". Only the first ';' splits it, so an ID may
            ' itself contain ';'. With no ';', InStr returns 0 and Mid gets a length of -1, which
            ' throws.
            separatorPos = InStr(itemNames(index), ";")
            ' For "Number of recently created Computer Accounts;ComputerAccountInsightReportItem2",
            ' separatorPos is 45, giving caption "Number of recently created Computer Accounts" and
            ' id "ComputerAccountInsightReportItem2".
            reportCaption = Mid(itemNames(index), 1, separatorPos - 1)
            ' Mid without a length returns everything after the separator.
            reportId = Mid(itemNames(index), separatorPos + 1)
            ' The new item is passed in and is filled with its caption, ID and the shared table
            ' name.
            SetReportProperties(reportCaption, reportId, tableName, reportItems(index))
        Next

    End Sub

    ''' <summary>
    ''' Returns True and fills two-slot name and type arrays for items 2, 3 and 13, the items whose
    ''' queries add a date range. For any other ID it returns False and leaves paramNames and
    ''' paramTypes as they were.
    ''' </summary>
    Private Function RequiresDateParameters( _
        ByVal reportId As String, _
        ByRef paramNames As Object, _
        ByRef paramTypes As Object _
    ) As Boolean

        Dim hasParams As Boolean

        hasParams = True

        Select Case reportId

            Case "ComputerAccountInsightReportItem2", _
                 "ComputerAccountInsightReportItem3", _
            "ComputerAccountInsightReportItem13"

                paramNames = New Object(1) {}
                paramNames(0) = "From"
                paramNames(1) = "To"

                paramTypes = New Object(1) {}
                ' The types array lines up with the names by index, so "From" and "To" are both
                ' date parameters.
                paramTypes(0) = EvrenoConstants.ParameterType.ParameterTypeDate
                paramTypes(1) = EvrenoConstants.ParameterType.ParameterTypeDate

            Case Else

                hasParams = False

        End Select


        ' Set the function return value

        RequiresDateParameters = hasParams

    End Function

    ''' <summary>
    ''' Walks the parameterized entries of reportParams and works out a default for each named
    ''' parameter. It then stores every value under the caption, the parent report ID and the
    ''' entry's own report ID.
    ''' </summary>
    Private Sub FillReportParameterValues(ByVal reportId As String, ByRef reportParams As Object, ByVal reportCaption As String)

        Dim paramValue As Object
        Dim index As Short
        Dim paramIndex As Short
        Dim calcDate As Date
        Dim reportItemId As String
        Dim paramNames As Object
        Dim paramTypes As Object

        paramValue = Nothing
        If Not IsNothing(reportParams) Then
            For index = 0 To UBound(reportParams)
                If reportParams(index).IsParameterized() Then
                    paramNames = reportParams(index).ParameterName
                    paramTypes = reportParams(index).ParameterType
                    ' Both arrays must be present, because names and types are read by the same
                    ' index below.
                    If Not IsNothing(paramNames) And Not IsNothing(paramTypes) Then
                        reportItemId = reportParams(index).ReportID
                        ' The names array sets the loop bound, so the types array is expected to
                        ' be at least as long.
                        For paramIndex = 0 To UBound(paramNames)
                            Select Case paramNames(paramIndex)
                                Case "From"
                                    ' The date is Now shifted by -7 in the interval that
                                    ' DEFAULT_TIME_STAMP_DATE_OFFSET_TYPE selects, and the result
                                    ' comes back through calcDate.
                                    Call ReportDatabaseUtilities.GetCalculatedDate(CType(EvrenoConstants.DEFAULT_TIME_STAMP_DATE_OFFSET_TYPE, EvrenoConstants.DateInterval), -7, Now, calcDate)
                                    ' Dates are stored as ANSI-format strings rather than Date
                                    ' values.
                                    paramValue = ReportDatabaseUtilities.ConvertDateToANSIDateString(calcDate)
                                Case "To"
                                    calcDate = Now
                                    paramValue = ReportDatabaseUtilities.ConvertDateToANSIDateString(calcDate)
                            End Select

                            ' The value is saved once for each parameter name, so a "From"/"To"
                            ' pair makes two store calls for an entry.
                            Call ReportDatabaseUtilities.StoreInsightReportItemParamValueInDB(reportCaption, reportId, reportItemId, paramNames(paramIndex), paramTypes(paramIndex), paramValue)
                        Next
                    End If
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Runs SetPrimaryReportInfo on each item, passing that item's own ReportID and SourceDBName
    ''' along with the shared domain and host. Nothing happens when reportItems is Nothing.
    ''' </summary>
    Private Sub UpdateReportSources(ByRef reportItems As Object, ByVal domain As String, ByVal host As String)

        Dim index As Short
        Dim reportId As String
        Dim sourceDbName As String

        If Not IsNothing(reportItems) Then
            For index = 0 To UBound(reportItems)
                reportId = reportItems(index).ReportID
                sourceDbName = reportItems(index).SourceDBName
                Call SetPrimaryReportInfo(reportId, domain, host, sourceDbName, reportItems(index))
            Next
        End If

    End Sub

End Class
