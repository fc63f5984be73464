' Builds and queries the report database for computer-account data. CheckDB creates the database
' file and its tables once, only when the file does not already exist. GetDbName works out the
' database path and caches it, and BuildInsightItemQuery calls it for its date-range counts.
' GetInsightReportItemNames lists each insight item as display text and ID. SetInsightItemCategory
' and GetReportIDForBuiltinFilter map item and filter IDs to tab names and report IDs.
' BuildInsightItemQuery turns an insight item ID into a COUNT query over the table found from the
' primary report IDs.
Imports EVRENOManager60.Support
Imports EvrenoReporting
Imports EvrenoReporting.ReportDatabaseUtilities

Partial Public Class ComputerAccount

    ''' <summary>
    ''' Creates database file and tables
    ''' </summary>
    ''' <param name="strDBName">Name of the database file</param>
    ''' <returns>True if successful</returns>
    ''' <remarks></remarks>
    Public Function CheckDB(ByVal strDBName As String) As Boolean
        ' Any failure in CreateMDB, OpenConnection or an Execute jumps to errHandler, which forces
        ' the result to False and resumes at CleanUp, so an opened connection is still closed.
        On Error GoTo errHandler

        Dim bReturn As Boolean
        Dim objConnection As Object

        objConnection = Nothing
        ' True is set first so that the early exit below, taken when the file already exists,
        ' reports success.
        CheckDB = True

        ' Dir is given the Hidden, ReadOnly and System attributes so that a file carrying any of
        ' them is still found. A non-blank name means the file exists, and its tables are then
        ' neither checked nor changed.
        If Len(Trim(Dir(strDBName, FileAttribute.Hidden Or FileAttribute.ReadOnly Or FileAttribute.System))) <> 0 Then
            Exit Function
        End If

        ' bReturn is the real result. It becomes True only after every table has been created, and
        ' the CleanUp block copies it into the return value.
        bReturn = False

        ' Create the database file
        CheckDB = False
        ' CheckDB was set to False just before this, so a failed CreateMDB exits with False
        ' without reaching CleanUp, because no connection exists yet.
        If Not CreateMDB(strDBName) = True Then
            Exit Function
        End If

        ' Open a connection to the database
        If OpenConnection(objConnection, strDBName) = True Then
            'table to hold general information
            objConnection.Execute("Create table [tblComputerGeneral] ([DomainName] Text(25), [HostName] Text(255), [Object Name] Text(255), [Fully qualified domain name of object] Memo,[Distinguished Name] Memo, [Computer name (pre-Windows 2000)] Text(25), [DNS name] Text(255), [Role] Text(50), [Description] Text(255), [Trust computer for delegation] Text(3), [Account is disabled]  Text(6), [Last Logon] Date)", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)

            ' Each table starts with DomainName and HostName. BuildInsightItemQuery filters on
            ' these two columns, and the OS-count items 8 to 12 and 14 to 16 match against this
            ' table's [Operating System] column.
            objConnection.Execute("Create table [tblComputerOS] ([DomainName] Text(25), [HostName] Text(255), [Object Name] Text(255), [Fully qualified domain name of object] Text(255), [Operating System] Text(100), [Version] Text(50), [Service Pack] Text(50))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)

            ' Location and managed-by data get their own tables with the same identifying columns,
            ' so each report tab can be filled and counted separately.
            objConnection.Execute("Create table [tblComputerLocation] ([DomainName] Text(25), [HostName] Text(255), [Object Name] Text(255), [Fully qualified domain name of object] Text(255), [Location] Text(255))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)

            objConnection.Execute("Create table [tblComputerManagedBy] ([DomainName] Text(25), [HostName] Text(255), [Object Name] Text(255), [Fully qualified domain name of object] Text(255), [Managed by] Text(255))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
            'table to hold created and modified
            objConnection.Execute("Create table [tblComputerObject] ([DomainName] Text(25), [HostName] Text(255), [Object Name] Text(255), [Fully qualified domain name of object] Text(255), [Object class] Text(100), [Created] Date, [Modified] Date, [Original USN] Text(100), [Current USN] Text(100))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)

            ' Security and auditing entries share the same column layout, one row per permission
            ' or audit entry of an object.
            objConnection.Execute("Create table [tblComputerSecurity] ([DomainName] Text(25), [HostName] Text(255),  [Object Name] Text(255), [Fully qualified domain name of object] Text(255), [Owner] Text(255), [Name] Text(255), [Type] Text(25), [Permissions] Text(255), [Inherited] Text(6), [Apply To] Text(50))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)

            ' Same layout as tblComputerSecurity. Only the table name tells auditing rows from
            ' permission rows.
            objConnection.Execute("Create table [tblComputerAuditing] ([DomainName] Text(25), [HostName] Text(255),  [Object Name] Text(255), [Fully qualified domain name of object] Text(255), [Owner] Text(255), [Name] Text(255), [Type] Text(25), [Permissions] Text(255), [Inherited] Text(6), [Apply To] Text(50))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)

            ' Group membership is kept one row per group, next to the object's folder and primary
            ' group name.
            objConnection.Execute("Create table [tblComputerMemberOf] ([DomainName] Text(25), [HostName] Text(255), [Object Name] Text(255), [Fully qualified domain name of object] Text(255), [Member of] Text(255), [Active Directory Folder] Text(255), [Primary group name] Text(255))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
            'table to hold last logon
            objConnection.Execute("Create table [tblComputerAdditionalAcctInfo] ([DomainName] Text(25), [HostName] Text(255),  [Object Name] Text(255), [Fully qualified domain name of object] Text(255), [Last Logon] Date, [Last Logoff] Date)", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)

            ' Insight results keep a property value in three typed columns (text, date, integer),
            ' so one table can hold values of different kinds.
            objConnection.Execute("Create table [tblComputerInsight] ([DomainName] Text(25), [HostName] Text(255), [Report ID] Text(55), [Report Name] Text(100), [Property Name] Text(255), [Property ValueText] Text(255), [Property ValueDate] Date, [Property ValueNumeric] Integer)", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)

            ' Create a table to store domain controllers' name.
            objConnection.Execute("Create table [tblDCList] ([Domain Name] Text(25), [DC Name] Text(35), [DC Type] Text(5))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)

            ' Create a new table tblInsightParameters
            objConnection.Execute("Create table [tblInsightParameters] ([DomainName] Text(25), [Report ID] Text(55), [Parameter Name] Text(25), [Parameter Type] Integer, [Parameter Value] Text(100))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)

            ' Deleted objects are identified by Object GUID and carry a [Deleted] date. Insight
            ' item 13 counts over these two columns.
            objConnection.Execute("Create table [tblComputerDeletedObjects] ([DomainName] Text(25), [HostName] Text(255), [Object Name] Text(255), [Object GUID] Text(255), [Object SID] Text(255), [Created] Date, [Deleted] Date, [Last known parent] Memo)", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)

            ' The table name is used exactly as spelled here. Any query against it must match that
            ' spelling.
            objConnection.Execute("Create table [tblComputerAdditionaAttributes] ([DomainName] Text(25), [HostName] Text(255), [Object Name] Text(255), [Fully qualified domain name of object] Memo, [Account is disabled]  Text(6), [Last Logon] Date)", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)

            ' Default Tables should be created after creating tables for reports, as there is a chance of overlapping differential tables 
            CreateDefaultTables(objConnection)
            ' This line is reached only if every Execute above succeeded, since any error goes to
            ' errHandler instead. If OpenConnection returns False, bReturn stays False.
            bReturn = True
        End If

CleanUp:
        ' The connection is closed only when one was opened. A failed OpenConnection may leave
        ' objConnection as Nothing.
        If Not objConnection Is Nothing = True Then
            CloseConnection(objConnection)
        End If
        ' This overrides the earlier True/False assignments, so the function's result always
        ' equals bReturn when CleanUp runs.
        CheckDB = bReturn
        Exit Function

errHandler:
        bReturn = False
        ' Resume clears the pending error and continues at CleanUp, so both the error path and the
        ' normal path close the connection the same way.
        Resume CleanUp
    End Function

    ''' <summary>
    ''' Gets the complete path to database file where data is to be stored
    ''' </summary>
    ''' <returns>Complete path to database file</returns>
    ''' <remarks></remarks>
    Public Function GetDbName() As String
        Dim strDBName As String

        strDBName = ""
        ' The file name is cached in _appPath. Only the first call, while it is blank, asks
        ' GetReportDatabaseName for a name built from the current host, ReportType and
        ' "ComputerAccount". Later calls reuse the cached name.
        If ISEmpty(Trim(_appPath)) = True Then
            Call GetReportDatabaseName(_currentHostName, ReportType, "ComputerAccount", String.Empty, strDBName)
            _appPath = strDBName
        End If

        ' The cached name is joined to the folder in _appPath2. For example, "C:\Reports" and
        ' "host.mdb" give "C:\Reports\host.mdb". If _appPath is already a rooted path,
        ' Path.Combine returns it unchanged.
        GetDbName = System.IO.Path.Combine(_appPath2, _appPath)
        Return GetDbName
    End Function

    ''' <summary>
    ''' Learns the report with which the builtin filters are associated
    ''' </summary>
    ''' <param name="strFilterID">Unique identifier of the built in filter</param>
    ''' <param name="strReportIDForFilter">Report Identifier associated with the filter</param>
    ''' <returns>True if report id can be retrieved successfully</returns>
    ''' <remarks></remarks>
    Public Function GetReportIDForBuiltinFilter(ByVal strFilterID As String, ByRef strReportIDForFilter As String) As Boolean
        ' The output starts empty, so an unknown filter ID returns False with an empty report ID
        ' rather than a stale value.
        strReportIDForFilter = String.Empty
        GetReportIDForBuiltinFilter = True
        Select Case strFilterID
            Case "SecurityFullControl"
                strReportIDForFilter = "ComputerAccountReport7"
            ' Success and failure audit filters both map to the auditing report. For example,
            ' "AuditFailure" gives "ComputerAccountReport8" and True.
            Case "AuditSuccess", "AuditFailure"
                strReportIDForFilter = "ComputerAccountReport8"
            Case "CompTrustedForDelegation", "DisabledComputers", "DCComputers", "MemberComputers"
                ' These four filters use the class's DefaultReportId instead of a fixed ID, so
                ' they follow whatever default report the class uses.
                strReportIDForFilter = DefaultReportId
            ' All the OS-version filters map to one report. For example, "XPComputers" gives
            ' "ComputerAccountReport3" and True.
            Case "NTComputers", "2000ServerComputers", "2003ServerComputers", "2000ProfComputers", "XPComputers"
                strReportIDForFilter = "ComputerAccountReport3"
            Case Else
                GetReportIDForBuiltinFilter = False
        End Select
        Return GetReportIDForBuiltinFilter
    End Function

    ''' <summary>
    ''' Gives each insight item a one-element array holding its tab name. Item1 and unknown IDs
    ''' return False and leave the array as Nothing, because it is cleared on entry.
    ''' </summary>
    Private Function SetInsightItemCategory(ByVal strReportID As String, ByRef arrTabNames As Object) As Boolean
        If Not IsNothing(arrTabNames) Then arrTabNames = Nothing
        SetInsightItemCategory = True
        Select Case strReportID
            Case "ComputerAccountInsightReportItem2", "ComputerAccountInsightReportItem3"
                ReDim arrTabNames(0)
                arrTabNames(0) = "Object"
            ' These are the same IDs that BuildInsightItemQuery answers with an [Operating System]
            ' filter, so their counts appear under the "Operating System" tab.
            Case "ComputerAccountInsightReportItem8", "ComputerAccountInsightReportItem9", "ComputerAccountInsightReportItem10", "ComputerAccountInsightReportItem11", "ComputerAccountInsightReportItem12", "ComputerAccountInsightReportItem14", "ComputerAccountInsightReportItem15", "ComputerAccountInsightReportItem16"
                ReDim arrTabNames(0)
                arrTabNames(0) = "Operating System"
            Case "ComputerAccountInsightReportItem13"
                ReDim arrTabNames(0)
                arrTabNames(0) = "Deleted Objects"
            ' Items 4 to 7 count by the disabled flag, role and delegation columns, so they are
            ' grouped under the "General" tab.
            Case "ComputerAccountInsightReportItem4", "ComputerAccountInsightReportItem5", "ComputerAccountInsightReportItem6", "ComputerAccountInsightReportItem7"
                ReDim arrTabNames(0)
                arrTabNames(0) = "General"
            Case Else
                SetInsightItemCategory = False
        End Select
        Return SetInsightItemCategory
    End Function

    ''' <summary>
    ''' Returns 16 entries, each "display text;report ID". The order is the display order, not the
    ''' ID order: Item13 sits in slot 3, and Item15 comes before Item14 in slots 8 and 9.
    ''' </summary>
    Public Function GetInsightReportItemNames() As String()
        ' The array always has 16 slots (0 to 15). Both branches fill every slot.
        Dim arrReportItemNames(15) As String
        ' Any report type other than the object-based built-in report gets "Number of ..."
        ' wording. The object-based report gets the same IDs in the same slots with shorter names.
        If Not ReportType = Common.ReportTypeEnum.ReportTypeObjectBasedBuiltinReport Then
            arrReportItemNames(0) = "Total number of Computer Accounts;ComputerAccountInsightReportItem1"
            arrReportItemNames(1) = "Number of recently created Computer Accounts;ComputerAccountInsightReportItem2"
            arrReportItemNames(2) = "Number of recently modified Computer Accounts;ComputerAccountInsightReportItem3"
            arrReportItemNames(3) = "Number of recently deleted Computer Accounts;ComputerAccountInsightReportItem13"
            arrReportItemNames(4) = "Number of disabled Computer Accounts;ComputerAccountInsightReportItem4"
            arrReportItemNames(5) = "Number of Domain Controllers;ComputerAccountInsightReportItem5"
            arrReportItemNames(6) = "Number of workstations and servers;ComputerAccountInsightReportItem6"
            arrReportItemNames(7) = "Number of computers trusted for delegation;ComputerAccountInsightReportItem7"
            arrReportItemNames(8) = "Number of computers running Windows Server 2008;ComputerAccountInsightReportItem15"
            arrReportItemNames(9) = "Number of computers running Windows Vista;ComputerAccountInsightReportItem14"
            arrReportItemNames(10) = "Number of computers running Windows Server 2003;ComputerAccountInsightReportItem8"
            arrReportItemNames(11) = "Number of computers running Windows XP Professional;ComputerAccountInsightReportItem9"
            arrReportItemNames(12) = "Number of computers running Windows 2000 Server;ComputerAccountInsightReportItem10"
            arrReportItemNames(13) = "Number of computers running Windows 2000 Professional;ComputerAccountInsightReportItem11"
            arrReportItemNames(14) = "Number of computers running Windows NT;ComputerAccountInsightReportItem12"
            arrReportItemNames(15) = "Number of computers running Windows 7;ComputerAccountInsightReportItem16"
        Else
            arrReportItemNames(0) = "Total number of Computer Accounts;ComputerAccountInsightReportItem1"
            arrReportItemNames(1) = "Recently created Computer Accounts;ComputerAccountInsightReportItem2"
            arrReportItemNames(2) = "Recently modified Computer Accounts;ComputerAccountInsightReportItem3"
            arrReportItemNames(3) = "Recently deleted Computer Accounts;ComputerAccountInsightReportItem13"
            arrReportItemNames(4) = "Disabled Computer Accounts;ComputerAccountInsightReportItem4"
            arrReportItemNames(5) = "Domain Controllers;ComputerAccountInsightReportItem5"
            arrReportItemNames(6) = "Workstations and servers;ComputerAccountInsightReportItem6"
            arrReportItemNames(7) = "Computers trusted for delegation;ComputerAccountInsightReportItem7"
            arrReportItemNames(8) = "Computers running Windows Server 2008;ComputerAccountInsightReportItem15"
            arrReportItemNames(9) = "Computers running Windows Vista;ComputerAccountInsightReportItem14"
            arrReportItemNames(10) = "Computers running Windows Server 2003;ComputerAccountInsightReportItem8"
            arrReportItemNames(11) = "Computers running Windows XP Professional;ComputerAccountInsightReportItem9"
            arrReportItemNames(12) = "Computers running Windows 2000 Server;ComputerAccountInsightReportItem10"
            arrReportItemNames(13) = "Computers running Windows 2000 Professional;ComputerAccountInsightReportItem11"
            arrReportItemNames(14) = "Computers running Windows NT;ComputerAccountInsightReportItem12"
            arrReportItemNames(15) = "Computers running Windows 7;ComputerAccountInsightReportItem16"
        End If
        ' The result is filled in the same order in both branches, so slot N always carries the
        ' same ID whatever the report type.
        GetInsightReportItemNames = arrReportItemNames
    End Function

    ''' <summary>
    ''' Returns a COUNT query for one insight item, or an empty string for an unknown item. Every
    ''' item except Item1 reads arrTableNames(0). arrPrimaryReportIDs must therefore be set, or
    ''' arrTableNames stays Nothing and indexing it fails.
    ''' </summary>
    Private Function BuildInsightItemQuery(ByVal strReportItem As String, ByVal strDomainName As String, ByVal strHostName As String, ByVal strClassName As String, ByRef arrPrimaryReportIDs As Object) As String

        ' strOrderBy and strTableName are never assigned below, so the assembled query always ends
        ' with two spaces after the WHERE clause.
        Dim strSelect, strWhere, strOrderBy, strTableName As String
        Dim arrTableNames() As String

        strSelect = ""
        strWhere = ""
        strOrderBy = ""
        strTableName = ""
        Dim strQuery As String = ""
        arrTableNames = Nothing

        ' CollectTableNames fills arrTableNames from the primary report IDs. Only its first entry
        ' is used, as the table name for every item except Item1.
        If Not IsNothing(arrPrimaryReportIDs) Then CollectTableNames(arrPrimaryReportIDs, arrTableNames)

        Select Case strReportItem
            Case "ComputerAccountInsightReportItem1"
                ' Item1 counts rows in tblADEnum by ClassName and HostName only. It ignores the
                ' domain and does not use arrTableNames.
                strSelect = "SELECT COUNT(*) AS CountofItems FROM [tblADEnum]"
                strWhere = " WHERE [ClassName] = " & Quotes(strClassName) & " AND [HostName] = " & Quotes(strHostName)
            Case "ComputerAccountInsightReportItem2"
                ' The date-range items (2, 3 and 13) get their whole query from
                ' GetSQLObjectCountQueryForDateRangeInsightReport, given the database path, a date
                ' column and an identifying column. strSelect stays empty, so the assembly step
                ' below leaves strQuery alone.
                strQuery = GetSQLObjectCountQueryForDateRangeInsightReport(GetDbName(), arrTableNames(0), strReportItem, strDomainName, strHostName, "[Created]", "[Fully qualified domain name of object]")
            Case "ComputerAccountInsightReportItem3"
                strQuery = GetSQLObjectCountQueryForDateRangeInsightReport(GetDbName(), arrTableNames(0), strReportItem, strDomainName, strHostName, "[Modified]", "[Fully qualified domain name of object]")
            Case "ComputerAccountInsightReportItem4"
                ' The table name is concatenated as returned by CollectTableNames, without added
                ' brackets. The WHERE text has no leading space because the assembly step adds
                ' one.
                strSelect = "SELECT COUNT(*) AS CountOfItems FROM " & arrTableNames(0)
                strWhere = "WHERE [DomainName] = " & Quotes(strDomainName) & " AND [HostName] = " & Quotes(strHostName) & " AND [Account is disabled] = 'True'"
            Case "ComputerAccountInsightReportItem5"
                strSelect = "SELECT COUNT(*) AS CountOfItems FROM " & arrTableNames(0)
                ' The role text must match the stored [Role] value exactly, including case as the
                ' database compares it.
                strWhere = "WHERE [DomainName] = " & Quotes(strDomainName) & " AND [HostName] = " & Quotes(strHostName) & " AND [Role] = 'Domain Controller'"
            Case "ComputerAccountInsightReportItem6"
                strSelect = "SELECT COUNT(*) AS CountOfItems FROM " & arrTableNames(0)
                strWhere = "WHERE [DomainName] = " & Quotes(strDomainName) & " AND [HostName] = " & Quotes(strHostName) & " AND [Role] = 'Workstation or Server'"
            Case "ComputerAccountInsightReportItem7"
                strSelect = "SELECT COUNT(*) AS CountOfItems FROM " & arrTableNames(0)
                strWhere = "WHERE [DomainName] = " & Quotes(strDomainName) & " AND [HostName] = " & Quotes(strHostName) & " AND [Trust computer for delegation] = 'Yes'"
            Case "ComputerAccountInsightReportItem8"
                strSelect = "SELECT COUNT(*) AS CountOfItems FROM " & arrTableNames(0)
                ' Older systems are matched by exact equality, so any suffix in the stored name
                ' makes the row miss this count.
                strWhere = "WHERE [DomainName] = " & Quotes(strDomainName) & " AND [HostName] = " & Quotes(strHostName) & " AND [Operating System] = 'Windows Server 2003'"
            Case "ComputerAccountInsightReportItem9"
                strSelect = "SELECT COUNT(*) AS CountOfItems FROM " & arrTableNames(0)
                strWhere = "WHERE [DomainName] = " & Quotes(strDomainName) & " AND [HostName] = " & Quotes(strHostName) & " AND [Operating System] = 'Windows XP Professional'"
            Case "ComputerAccountInsightReportItem10"
                strSelect = "SELECT COUNT(*) AS CountOfItems FROM " & arrTableNames(0)
                strWhere = "WHERE [DomainName] = " & Quotes(strDomainName) & " AND [HostName] = " & Quotes(strHostName) & " AND [Operating System] = 'Windows 2000 Server'"
            Case "ComputerAccountInsightReportItem11"
                strSelect = "SELECT COUNT(*) AS CountOfItems FROM " & arrTableNames(0)
                strWhere = "WHERE [DomainName] = " & Quotes(strDomainName) & " AND [HostName] = " & Quotes(strHostName) & " AND [Operating System] = 'Windows 2000 Professional'"
            Case "ComputerAccountInsightReportItem12"
                strSelect = "SELECT COUNT(*) AS CountOfItems FROM " & arrTableNames(0)
                strWhere = "WHERE [DomainName] = " & Quotes(strDomainName) & " AND [HostName] = " & Quotes(strHostName) & " AND [Operating System] = 'Windows NT'"
            Case "ComputerAccountInsightReportItem14"
                strSelect = "SELECT COUNT(*) AS CountOfItems FROM " & arrTableNames(0)
                ' Newer systems use LIKE with a trailing wildcard so that edition suffixes still
                ' match. For example, 'Windows Server% 2008%' matches "Windows Server 2008 R2".
                strWhere = "WHERE [DomainName] = " & Quotes(strDomainName) & " AND [HostName] = " & Quotes(strHostName) & " AND [Operating System] LIKE 'Windows Vista%'"
            Case "ComputerAccountInsightReportItem15"
                strSelect = "SELECT COUNT(*) AS CountOfItems FROM " & arrTableNames(0)
                strWhere = "WHERE [DomainName] = " & Quotes(strDomainName) & " AND [HostName] = " & Quotes(strHostName) & " AND [Operating System] LIKE 'Windows Server% 2008%'"
            Case "ComputerAccountInsightReportItem16"
                strSelect = "SELECT COUNT(*) AS CountOfItems FROM " & arrTableNames(0)
                strWhere = "WHERE [DomainName] = " & Quotes(strDomainName) & " AND [HostName] = " & Quotes(strHostName) & " AND [Operating System] LIKE 'Windows 7%'"
            Case "ComputerAccountInsightReportItem13"
                ' Deleted objects are counted by [Deleted] date with [Object GUID] as the
                ' identifying column, because tblComputerDeletedObjects has no qualified-name
                ' column.
                strQuery = GetSQLObjectCountQueryForDateRangeInsightReport(GetDbName(), arrTableNames(0), strReportItem, strDomainName, strHostName, "[Deleted]", "[Object GUID]")
        End Select

        ' Only items that built a SELECT are assembled here. For example, Item4 gives "SELECT
        ' COUNT(*) AS CountOfItems FROM <table> WHERE ... AND [Account is disabled] = 'True'" plus
        ' trailing spaces. An unknown item leaves both strings empty and returns "".
        If Not ISEmpty(strSelect) = True Then
            strQuery = strSelect & Space(1) & strWhere & Space(1) & strOrderBy & Space(1) & strTableName
        End If

        ' The local array is released before returning. It is never handed back to the caller.
        If Not IsNothing(arrTableNames) Then arrTableNames = Nothing

        BuildInsightItemQuery = strQuery

        Return BuildInsightItemQuery
    End Function
End Class
