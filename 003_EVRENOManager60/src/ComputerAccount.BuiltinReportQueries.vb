' Builds the column captions and SQL SELECT statements for the built-in computer-account reports,
' and lists the quick report names. GetBuiltinReportSQLQuery reads the report ID and primary table
' from a late-bound report item object. It gets the field list and any stored parameters from the
' parameters database through ReportDatabaseUtilities, then joins SELECT, WHERE and ORDER BY
' pieces into one string. Every WHERE clause it builds is limited to the given domain and host,
' and each report adds its own filter: a fixed column value, an operating-system match, a stored
' date range or a container path. GetReportColumnHeaders returns display captions keyed by the
' same report IDs.
Imports System
Imports Microsoft.VisualBasic
Imports System.Data.OleDb
Imports System.Collections.Generic
Imports System.DirectoryServices

Imports MelteRio
Imports EvrenoReporting

Partial Public Class ComputerAccount

#Region "Built-in Reports Methods"
    'Purpose : Returns column headers for the report.
    'Inputs  : Object
    'Outputs : Object
    Private Function GetReportColumnHeaders(ByVal e_strReportName As Object) As Object
        ' The result is typed Object because it is either an Object() of captions or, for an
        ' unknown ID, a String.
        Dim oRetRptColName As Object = Nothing
        ' Select Case on an Object compares it with each string constant, so the caller must pass
        ' the report ID text exactly as written here, for example "BRComputerAccountReportItem4".
        Select Case e_strReportName
            Case "BRComputerAccountReportItem1"
                oRetRptColName = New Object() {"Object Name", "Fully qualified domain name of object", "Object class", "Created"}

            Case "BRComputerAccountReportItem2"
                oRetRptColName = New Object() {"Object Name", "Fully qualified domain name of object", "Object class", "Modified"}

            Case "BRComputerAccountReportItem3"
                oRetRptColName = New Object() {"Object GUID", "Object SID", "Created", "Deleted", "Last known parent"}

            Case "BRComputerAccountReportItem4"
                oRetRptColName = New Object() {"Object Name", "Fully qualified domain name of object", "Computer name (pre-Windows 2000)", "Account is disabled"}

            Case "BRComputerAccountReportItem5"
                oRetRptColName = New Object() {"Object Name", "Fully qualified domain name of object", "Computer name (pre-Windows 2000)", "Role"}

            Case "BRComputerAccountReportItem6"
                ' Items 5 and 6 share captions because they read the same columns and differ only
                ' in the Role value that GetBuiltinReportSQLQuery filters on.
                oRetRptColName = New Object() {"Object Name", "Fully qualified domain name of object", "Computer name (pre-Windows 2000)", "Role"}

            Case "BRComputerAccountReportItem7"
                oRetRptColName = New Object() {"Object Name", "Fully qualified domain name of object", "Computer name (pre-Windows 2000)", "Trust computer for delegation"}

            ' Items 8 through 14 are all operating-system reports, so one five-column caption
            ' array serves them all.
            Case "BRComputerAccountReportItem8", "BRComputerAccountReportItem9", "BRComputerAccountReportItem10", "BRComputerAccountReportItem11", "BRComputerAccountReportItem12", "BRComputerAccountReportItem13", "BRComputerAccountReportItem14"
                oRetRptColName = New Object() {"Object Name", "Fully qualified domain name of object", "Operating System", "Version", "Service Pack"}

            Case "BRComputerAccountReportItem15"
                oRetRptColName = New Object() {"Object Name", "Fully qualified domain name of object", "Computer name (pre-Windows 2000)", "DNS name", "Role", "Description", "Account is disabled"}

            Case Else
                ' An ID not listed gets an empty String rather than an array.
                oRetRptColName = String.Empty

        End Select
        Return oRetRptColName
    End Function
    'Purpose : Returns the SQL query used to generate the report.
    'Inputs  : String, String, String, object
    'Outputs : String
    Function GetBuiltinReportSQLQuery(strDomain As String, strHost As String, strBRParametersDBName As String, ByRef objBRItemObject As Object) As String

        ' Each Case follows the same steps. It gets the field list for the report, builds the
        ' SELECT from the first primary table, then sets the WHERE and ORDER BY text. The pieces
        ' are joined only at the end.
        Dim strSQLQuery As String = String.Empty
        Dim strSQLWhere As String = String.Empty
        Dim strSQLGroupBy As String = String.Empty
        Dim strSQLOrderBy As String = String.Empty
        Dim strReportName As String = String.Empty
        Dim strFieldNames As String = String.Empty
        Dim strSQLDateRangeCon As String = String.Empty
        Dim strDataType As String = String.Empty

        Dim intParamType As Int16

        ' Names the stored parameter that report 15 reads to decide whether objects in nested
        ' containers are included.
        Const IncludeSubContainerParam = "Includesubcontainers"
        Dim oParamVal As Object = Nothing

        'Get the primary report info from the BRComputerAccountReportItem object..
        Dim oPrimReportTable As Object = objBRItemObject.PrimaryReportTableName
        Dim oPrimReportID As Object = objBRItemObject.PrimaryReportID
        strReportName = objBRItemObject.ReportID

        Dim strSQLColumnList As String
        ' A report ID with no Case here leaves strSQLQuery empty, which makes the function return
        ' an empty string.
        Select Case strReportName

            Case "BRComputerAccountReportItem1"
                ' This call must come before the SELECT is built, because strFieldNames starts
                ' empty and is only read afterwards.
                ReportDatabaseUtilities.GetConsolidatedFieldsForBuiltinReport(strReportName, strBRParametersDBName, strFieldNames)
                strSQLQuery = "SELECT " & strFieldNames & " FROM " & oPrimReportTable(0)
                ' Tells the date-range helper which column the stored range for this report
                ' applies to.
                strSQLColumnList = "[Created]"
                strSQLDateRangeCon = ReportDatabaseUtilities.GetSQLDateRangeConditionforBR(strBRParametersDBName, strReportName, strDomain, strSQLColumnList)
                'Add domain and host name in the where class
                strSQLWhere = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomain) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHost)
                ' An empty condition means no date filter. A non-empty one is wrapped in
                ' parentheses so that any OR inside it stays inside the domain and host AND chain.
                If Not ReportDatabaseUtilities.ISEmpty(strSQLDateRangeCon) Then
                    strSQLWhere = strSQLWhere & " AND (" & strSQLDateRangeCon & ")"
                End If
                ' Newest objects first.
                strSQLOrderBy = "ORDER BY [Created] DESC"

            Case "BRComputerAccountReportItem2"
                ReportDatabaseUtilities.GetConsolidatedFieldsForBuiltinReport(strReportName, strBRParametersDBName, strFieldNames)
                strSQLQuery = "SELECT " & strFieldNames & " FROM " & oPrimReportTable(0)
                strSQLColumnList = "[Modified]"
                strSQLDateRangeCon = ReportDatabaseUtilities.GetSQLDateRangeConditionforBR(strBRParametersDBName, strReportName, strDomain, strSQLColumnList)
                'Add domain and host name in the where class
                strSQLWhere = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomain) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHost)
                If Not ReportDatabaseUtilities.ISEmpty(strSQLDateRangeCon) Then
                    strSQLWhere = strSQLWhere & " AND (" & strSQLDateRangeCon & ")"
                End If
                strSQLOrderBy = "ORDER BY [Modified] DESC"

            Case "BRComputerAccountReportItem4"

                'Primary report ID
                strDataType = CStr(oPrimReportID(0))
                ReportDatabaseUtilities.GetConsolidatedFieldsForBuiltinReport(strReportName, strBRParametersDBName, strFieldNames)
                strSQLQuery = "SELECT " & strFieldNames & " FROM " & oPrimReportTable(0)
                'Add domain and host name in the where class
                strSQLWhere = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomain) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHost) & " AND [Account is disabled] = 'True'"

            Case "BRComputerAccountReportItem5"
                'Primary report ID
                strDataType = CStr(oPrimReportID(0))
                ReportDatabaseUtilities.GetConsolidatedFieldsForBuiltinReport(strReportName, strBRParametersDBName, strFieldNames)
                strSQLQuery = "SELECT " & strFieldNames & " FROM " & oPrimReportTable(0)
                'Add domain and host name in the where class
                strSQLWhere = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomain) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHost) & " AND [Role] = 'Domain Controller'"

            Case "BRComputerAccountReportItem6"
                'Primary report ID
                strDataType = CStr(oPrimReportID(0))
                ReportDatabaseUtilities.GetConsolidatedFieldsForBuiltinReport(strReportName, strBRParametersDBName, strFieldNames)
                strSQLQuery = "SELECT " & strFieldNames & " FROM " & oPrimReportTable(0)
                'Add domain and host name in the where class
                strSQLWhere = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomain) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHost) & " AND [Role] = 'Workstation or Server'"

            Case "BRComputerAccountReportItem7"
                'Primary report ID
                strDataType = CStr(oPrimReportID(0))
                ReportDatabaseUtilities.GetConsolidatedFieldsForBuiltinReport(strReportName, strBRParametersDBName, strFieldNames)
                strSQLQuery = "SELECT " & strFieldNames & " FROM " & oPrimReportTable(0)
                'Add domain and host name in the where class
                strSQLWhere = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomain) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHost) & " AND [Trust computer for delegation] = 'Yes'"

            ' These OS reports use exact equality, so only rows whose Operating System text
            ' matches the literal exactly are returned, unlike items 8 and 9, which use LIKE
            ' patterns.
            Case "BRComputerAccountReportItem10" 'Server 2003
                ReportDatabaseUtilities.GetConsolidatedFieldsForBuiltinReport(strReportName, strBRParametersDBName, strFieldNames)
                strSQLQuery = "SELECT " & strFieldNames & " FROM " & oPrimReportTable(0)
                'Add domain and host name in the where class
                strSQLWhere = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomain) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHost) & " AND [Operating System] = 'Windows Server 2003'"
                ' Operating-system reports sort alphabetically by object name rather than by date.
                strSQLOrderBy = "ORDER BY [Object Name]"

            Case "BRComputerAccountReportItem11" 'XP
                ReportDatabaseUtilities.GetConsolidatedFieldsForBuiltinReport(strReportName, strBRParametersDBName, strFieldNames)
                strSQLQuery = "SELECT " & strFieldNames & " FROM " & oPrimReportTable(0)
                'Add domain and host name in the where class
                strSQLWhere = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomain) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHost) & " AND [Operating System] = 'Windows XP Professional'"
                strSQLOrderBy = "ORDER BY [Object Name]"
            Case "BRComputerAccountReportItem12" '2000
                ReportDatabaseUtilities.GetConsolidatedFieldsForBuiltinReport(strReportName, strBRParametersDBName, strFieldNames)
                strSQLQuery = "SELECT " & strFieldNames & " FROM " & oPrimReportTable(0)
                'Add domain and host name in the where class
                strSQLWhere = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomain) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHost) & " AND [Operating System] = 'Windows 2000 Server'"
                strSQLOrderBy = "ORDER BY [Object Name]"
            Case "BRComputerAccountReportItem13" '2000
                ReportDatabaseUtilities.GetConsolidatedFieldsForBuiltinReport(strReportName, strBRParametersDBName, strFieldNames)
                strSQLQuery = "SELECT " & strFieldNames & " FROM " & oPrimReportTable(0)
                'Add domain and host name in the where class
                strSQLWhere = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomain) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHost) & " AND [Operating System] = 'Windows 2000 Professional'"
                strSQLOrderBy = "ORDER BY [Object Name]"
            Case "BRComputerAccountReportItem14" 'NT
                ReportDatabaseUtilities.GetConsolidatedFieldsForBuiltinReport(strReportName, strBRParametersDBName, strFieldNames)
                strSQLQuery = "SELECT " & strFieldNames & " FROM " & oPrimReportTable(0)
                'Add domain and host name in the where class
                strSQLWhere = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomain) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHost) & " AND [Operating System] = 'Windows NT'"
                strSQLOrderBy = "ORDER BY [Object Name]"

            Case "BRComputerAccountReportItem15"
                Dim strIncludeSubContainers As String = String.Empty

                ReportDatabaseUtilities.GetConsolidatedFieldsForBuiltinReport(strReportName, strBRParametersDBName, strFieldNames)
                ' If the flag parameter comes back Nothing, strIncludeSubContainers stays empty,
                ' which later counts as not "True".
                ReportDatabaseUtilities.GetBRItemParamValueFromDB(strBRParametersDBName, strReportName, IncludeSubContainerParam, intParamType, oParamVal)

                If Not IsNothing(oParamVal) Then
                    strIncludeSubContainers = CStr(oParamVal)
                End If
                ' Cleared before the second lookup so that a value left over from the flag lookup
                ' cannot be taken as the container name if the lookup does not set it.
                oParamVal = Nothing
                ReportDatabaseUtilities.GetBRItemParamValueFromDB(strBRParametersDBName, strReportName, "Container Name", intParamType, oParamVal)

                strSQLQuery = "SELECT " & strFieldNames & " FROM " & oPrimReportTable(0)
                ' With no stored container, the report covers every computer for the domain and
                ' host.
                If IsNothing(oParamVal) Then
                    strSQLWhere = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomain) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHost)
                Else
                    ' Doubling each single quote keeps the container text inside the SQL string
                    ' literal.
                    Dim strContainer As String = Replace(oParamVal.ToString(), "'", "''")
                    ' The comparison is with the exact text "True", so any other value, including
                    ' an empty one, limits the report to direct children.
                    If strIncludeSubContainers = "True" Then
                        ' The leading % matches any prefix. With container
                        ' OU=Sales,DC=example,DC=local, both CN=PC1,OU=Sales,DC=example,DC=local
                        ' and CN=PC2,OU=Sub,OU=Sales,DC=example,DC=local match.
                        strSQLWhere = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomain) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHost) & " AND [Distinguished Name] LIKE '%" & strContainer & "'"
                    Else
                        ' The NOT pattern drops names with two or more commas before the
                        ' container. CN=PC1, plus the container has one comma before it and is
                        ' kept. CN=PC2,OU=Sub, plus the container has two commas and is dropped,
                        ' leaving direct children.
                        strSQLWhere = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomain) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHost) & " AND [Distinguished Name] LIKE '%" & strContainer & "' AND NOT ([Distinguished Name] LIKE '%,%," & strContainer & "')"
                    End If

                End If
                ' Container listings sort by object name whichever branch built the WHERE clause.
                strSQLOrderBy = "ORDER BY [Object Name]"

            Case "BRComputerAccountReportItem9" ' Vista computers
                ReportDatabaseUtilities.GetConsolidatedFieldsForBuiltinReport(strReportName, strBRParametersDBName, strFieldNames)
                strSQLQuery = "SELECT " & strFieldNames & " FROM " & oPrimReportTable(0)
                'Add domain and host name in the where class
                strSQLWhere = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomain) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHost) & " AND [Operating System] LIKE 'Windows Vista%'"
                strSQLOrderBy = "ORDER BY [Object Name]"
            Case "BRComputerAccountReportItem8" ' 2008
                ReportDatabaseUtilities.GetConsolidatedFieldsForBuiltinReport(strReportName, strBRParametersDBName, strFieldNames)
                strSQLQuery = "SELECT " & strFieldNames & " FROM " & oPrimReportTable(0)
                'Add domain and host name in the where class
                strSQLWhere = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomain) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHost) & " AND [Operating System] LIKE 'Windows Server% 2008%'"
                strSQLOrderBy = "ORDER BY [Object Name]"

            Case "BRComputerAccountReportItem3"
                ReportDatabaseUtilities.GetConsolidatedFieldsForBuiltinReport(strReportName, strBRParametersDBName, strFieldNames)
                strSQLQuery = "SELECT " & strFieldNames & " FROM " & oPrimReportTable(0)
                ' Report 3 applies the stored date range to the Deleted column, while reports 1
                ' and 2 use Created and Modified.
                strSQLColumnList = "[Deleted]"
                strSQLDateRangeCon = ReportDatabaseUtilities.GetSQLDateRangeConditionforBR(strBRParametersDBName, strReportName, strDomain, strSQLColumnList)
                'Add domain and host name in the where class
                strSQLWhere = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomain) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHost)
                If Not ReportDatabaseUtilities.ISEmpty(strSQLDateRangeCon) Then
                    strSQLWhere = strSQLWhere & " AND (" & strSQLDateRangeCon & ")"
                End If
                ' Most recently deleted objects first.
                strSQLOrderBy = "ORDER BY [Deleted] DESC"

        End Select

        ' The pieces are joined with single spaces even when one is empty. For example, an empty
        ' group-by gives "SELECT f FROM t WHERE ..." followed by two spaces and then "ORDER BY
        ' [Object Name]".
        If Not ReportDatabaseUtilities.ISEmpty(strSQLQuery) Then
            GetBuiltinReportSQLQuery = strSQLQuery & Space(1) & strSQLWhere & Space(1) & strSQLGroupBy & Space(1) & strSQLOrderBy
        Else
            ' Reached only when no Case set strSQLQuery.
            GetBuiltinReportSQLQuery = String.Empty
        End If

    End Function
    'Purpose : Returns the Quick Report names available for Computer object
    'Inputs  : The host, domain and credentials that the callers pass; the list does not depend on them
    'Outputs : String
    Public ReadOnly Property GetQuickReportNames(Optional ByVal strHostName As String = "", Optional ByVal strDomainName As String = "", Optional ByVal strUserName As String = "", Optional ByVal strPassword As String = "") As String()
        Get
            ' Returns the Quick report names for computer object
            Dim allowedRptNames As String() = Nothing
            ' Each entry is a display name and a quick report ID joined by a semicolon. These
            ' QCAReport IDs are a separate set from the BRComputerAccountReportItem IDs used
            ' above.
            allowedRptNames = {"Disabled Computer Accounts" & ";" & "QCAReport001", _
                               "Active Computer Accounts" & ";" & "QCAReport002", _
                               "List of Domain Controllers" & ";" & "QCAReport003", _
                               "List of Workstations and servers" & ";" & "QCAReport004", _
                               "List of Read-Only Domain Controllers" & ";" & "QCAReport005", _
                               "Computers trusted for delegation" & ";" & "QCAReport006", _
                               "Computers running Windows 7" & ";" & "QCAReport007", _
                               "Computers running Windows Server 2008" & ";" & "QCAReport008", _
                               "Computers running Windows Vista" & ";" & "QCAReport009", _
                               "Computers running Windows Server 2003" & ";" & "QCAReport010", _
                               "Computers running Windows XP Professional" & ";" & "QCAReport011", _
                               "Computers running Windows 2000 Server" & ";" & "QCAReport012", _
                               "Computers running Windows 2000 Professional" & ";" & "QCAReport013", _
                               "Computers running Windows NT" & ";" & "QCAReport014", _
                               "List of Managed Computers" & ";" & "QCAReport015", _
                               "List of Unmanaged computers" & ";" & "QCAReport016", _
                               "Deleted Computers" & ";" & "QCAReport017"}

            ' The array literal is built anew on every Get, so a caller that changes the returned
            ' array does not change what later calls return.
            Return allowedRptNames
        End Get
    End Property

#End Region

End Class
