Imports System.IO
Imports Xunit

' Tests of the small parts: 006 (report filter criteria), 007 (CSV and HTML export of a report
' database), 009 (comparison of two exports) and 010 (e-mail of reports). They run alone, as the
' comparison's progress window must get the focus.
<CollectionDefinition("SmallParts", DisableParallelization:=True)>
Public Class SmallPartsCollection
End Class

''' <summary>
''' Each test passes a fresh NewFolder folder as the working and log location. The CSV, HTML and
''' error.log files it reads back are therefore only the ones that test wrote.
''' </summary>
<Collection("SmallParts")>
Public Class SmallPartsTests

    ''' <summary>
    ''' The 32-digit GUID in the name keeps repeated runs and separate tests apart under the shared
    ''' temp path.
    ''' </summary>
    Private Shared Function NewFolder() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), "evr-small-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    ' A report database as 003 makes it (Jet through ADOX/ADODB), with one row per user.
    Private Shared Function NewReportDatabase(ByVal folder As String, ParamArray names() As String) As String
        ' The GUID prefix lets ExportUsers run twice in one folder, as the comparison tests do for
        ' Monday and Tuesday. Without it, the second ADOX Create would meet the first database
        ' file.
        Dim fileName As String = Path.Combine(folder, Guid.NewGuid().ToString("N") & "-evreno-users.ark")
        Dim connectString As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & fileName
        CreateObject("ADOX.Catalog").Create(connectString)
        Dim connection As Object = CreateObject("ADODB.Connection")
        ' The catalog only creates the empty Jet file. The table is added on a separate ADODB
        ' connection, whose names match the columns that the export query in ExportUsers selects
        ' and sorts by.
        connection.Open(connectString)
        connection.Execute("CREATE TABLE [tblUserGeneral] ([Object Name] TEXT(255), [Department] TEXT(255))")
        ' Every name gets Department Sales. Insertion order does not matter, because the export
        ' query orders by Object Name. An empty list leaves the table with no rows.
        For Each name As String In names
            connection.Execute("INSERT INTO [tblUserGeneral] ([Object Name], [Department]) VALUES ('" & name & "', 'Sales')")
        Next
        ' The connection is closed before the path is returned, so the exporter opens the database
        ' on its own connection.
        connection.Close()
        Return fileName
    End Function

    ' The scheduled export of EVRENOSchedule (004): Main starts the file, ScheduleReportExportMDB
    ' appends the rows of the query and EndCustomExportprocess ends it.
    Private Shared Sub ExportUsers(ByVal folder As String, ByVal format As String, ByVal isEval As Boolean, ByVal evalCount As Integer, Optional ByVal reportName As String = "All Users", Optional ByVal users() As String = Nothing)
        ' If(users, ...) falls back to alice, bob and carol when no list is given. The comparison
        ' tests pass their own lists, for example alice and bob for Monday.
        Dim database As String = NewReportDatabase(folder, If(users, {"alice", "bob", "carol"}))
        ' These header pairs are written at the top of the export file, where the CSV test looks
        ' for the Source value.
        Dim headers As New Dictionary(Of String, String) From {{"Report Name", "All Users"}, {"Source", "corp.test(dc1)"}}
        Dim writer As Object = Nothing
        ' The output file takes reportName plus the format's extension in this folder, which is
        ' why the tests read All Users.csv or Monday.csv. isEval and evalCount set the row limit
        ' that the HTML test checks.
        Dim exporter As New Pelvera.ReportServices.Main("Report Kit", "EVRENO", "8.5", folder, Path.Combine(folder, "error.log"), isEval, reportName, Date.Now.ToString(), format, writer, headers, evalCount)
        ' The ORDER BY fixes the row order alice, bob, carol that the CSV and HTML assertions rely
        ' on.
        exporter.ScheduleReportExportMDB(writer, database, "SELECT [Object Name], [Department] FROM [tblUserGeneral] ORDER BY [Object Name]", False, Nothing, "", Nothing, Nothing, Nothing)
        exporter.EndCustomExportprocess(writer)
    End Sub

    <Fact>
    Public Sub SavedFilterCriteriaComeBackAsOneSqlCondition()
        Dim folder As String = NewFolder()
        Dim criteria As New EvreVik.RptFilterCriteria()
        ' Initialize with the folder and log path comes before any save or load, and returns True
        ' when it succeeds.
        Assert.True(criteria.Initialize(folder, Path.Combine(folder, "error.log")))
        Assert.True(criteria.SaveFilterCriteria("Sales users", "101", 1, New Object() {"[Department] = 'Sales'", "AND [Name] starts with 'A'"}))
        Dim loaded As Object = Nothing
        Assert.True(criteria.GetFilterCriteria("Sales users", EvreVik.RptFilterCriteria.FilterConditionOutputFormatEnum.FilterConditionOutputFormatString, 20, loaded))
        ' Worked case: the two stored lines are joined into one condition. The second line's
        ' "starts with 'A'" is rewritten as a LIKE with a trailing %, and the whole string is
        ' wrapped in a single pair of parentheses, spacing exactly as GetFilterCriteria produces
        ' it.
        Assert.Equal("([Department] = 'Sales' AND  [Name] like 'A%' )", loaded)
    End Sub

    <Fact>
    Public Sub UnknownFilterCriteriaAreReportedAsNotFound()
        Dim folder As String = NewFolder()
        Dim criteria As New EvreVik.RptFilterCriteria()
        criteria.Initialize(folder, Path.Combine(folder, "error.log"))
        Dim loaded As Object = Nothing
        ' A name that was never saved makes GetFilterCriteria throw instead of returning False.
        ' ThrowsAny accepts any exception type, so only the message is pinned.
        Dim raised = Assert.ThrowsAny(Of Exception)(Sub() criteria.GetFilterCriteria("Nobody", EvreVik.RptFilterCriteria.FilterConditionOutputFormatEnum.FilterConditionOutputFormatString, 20, loaded))
        Assert.Equal("The filter criteria 'Nobody' was not found.", raised.Message)
    End Sub

    <Fact>
    Public Sub FilterCriteriaKeepTheBraceAndStoreTheDateAsAnsi()
        Dim parsed As String = Nothing
        ' The unmatched opening parenthesis is kept as it is, and the date between # signs comes
        ' back year, month, day with its dashes removed.
        Assert.True(New EvreVik.RptFilterCriteria().ParseFilterCondition("([Created] >= #2010-06-01#", parsed, 10))
        Assert.Equal("([Created] >= #20100601#", parsed)
    End Sub

    ''' <summary>
    ''' The filter criteria dialog (006, Friend) opened on two stored conditions, as InvokeDialog
    ''' opens it: once activated its toolbar follows the first one, and Delete on the toolbar
    ''' removes the selected condition and leaves the other.
    ''' </summary>
    <Fact>
    Public Sub FilterDialogOnStoredConditionsDeletesTheSelectedOneFromItsToolbar()
        Dim folder As String = NewFolder()
        ' The form type is Friend in its assembly, so it is looked up by name there and created
        ' with Activator's nonPublic flag. All of its members are then reached late bound through
        ' CallByName.
        Using frm As Form = CType(Activator.CreateInstance(GetType(EvreVik.RptFilterCriteria).Assembly.GetType("Database.ReportCriteriaForm"), True), Form)
            ' This disposition fills the condition list from the last array, so lstConditions
            ' holds the Sales and IT conditions in that order.
            CallByName(frm, "Initialize", CallType.Method, "", EvreVik.RptFilterCriteria.ReportFilterCriteriaCreationDispositionEnum.rfcDispositionCreateNewFromArray, "Users", New Object() {"Department"}, New Object() {1}, Path.Combine(folder, "error.log"), folder, New Object() {"[Department] = 'Sales'", "AND [Department] = 'IT'"})
            ' The toolbar state is set only once the form is activated, so the Enabled check below
            ' depends on this call.
            WindowJobsTests.ShowActivated(frm)
            Dim tbrFilter As ToolStrip = CallByName(frm, "tbrFilter", CallType.Get)
            Dim lstConditions As ListBox = CallByName(frm, "lstConditions", CallType.Get)
            Assert.True(tbrFilter.Items("delete").Enabled)
            ' Index 1 selects the IT condition, so only the Sales condition should remain after
            ' Delete.
            lstConditions.SelectedIndex = 1
            tbrFilter.Items("delete").PerformClick()
            Assert.Equal({"[Department] = 'Sales'"}, lstConditions.Items.Cast(Of Object)().Select(Function(o) CStr(o)))
        End Using
    End Sub

    <Fact>
    Public Sub ScheduledCsvExportWritesTheHeadersAndTheRows()
        Dim folder As String = NewFolder()
        ' isEval is False and the limit of 10 exceeds the three rows, so every row is written.
        ExportUsers(folder, "CSV", False, 10)

        Dim lines() As String = File.ReadAllLines(Path.Combine(folder, "All Users.csv"))
        Assert.StartsWith("""Report Kit v8.5""", lines(0))
        Assert.Contains(lines, Function(line) line.Contains("corp.test(dc1)"))
        ' The last four lines are the column header and the three rows, each field quoted and
        ' comma separated. Taking them from the end avoids pinning how many title and header lines
        ' come before them.
        Assert.Equal({"""Object Name"",""Department""", """alice"",""Sales""", """bob"",""Sales""", """carol"",""Sales"""}, lines.Skip(lines.Length - 4))
    End Sub

    <Fact>
    Public Sub HtmlExportOfAnEvaluationCopyStopsAtItsRowLimit()
        Dim folder As String = NewFolder()
        ' With isEval True and a limit of 2, the sorted rows alice and bob are written and carol
        ' is cut off. The file is still closed with its end tag.
        ExportUsers(folder, "HTML", True, 2)

        Dim text As String = File.ReadAllText(Path.Combine(folder, "All Users.html"))
        Assert.Contains("<Td>bob</Td>", text)
        Assert.DoesNotContain("carol", text)
        Assert.EndsWith("</Html>", text.TrimEnd())
    End Sub

    ' 009 compares two exports in a work database; its progress window starts the work when it is
    ' activated, which needs a window manager on the display.
    <Fact>
    Public Sub ComparisonOfTwoCsvExportsFindsTheAddedAndTheDeletedRow()
        Dim folder As String = NewFolder()
        ExportUsers(folder, "CSV", False, 10, "Monday", {"alice", "bob"})
        ' Worked case: alice is in both exports, bob only in Monday and carol only in Tuesday. The
        ' comparison should therefore yield carol as Added and bob as Deleted.
        ExportUsers(folder, "CSV", False, 10, "Tuesday", {"alice", "carol"})
        Dim settings As Object = Nothing
        ' settings starts as Nothing and the same variable goes on to CompareReportsUsingMDB.
        ' Monday is given first as the base, Tuesday second.
        Dim comparer As New Pelvera.CompareReports.ReportComparer("Report Kit", "EVRENO", "8.5", folder, Path.Combine(folder, "error.log"), Path.Combine(folder, "Monday.csv"), Path.Combine(folder, "Tuesday.csv"), New List(Of String) From {"Report Name", "Source"}, settings)
        ' The work database is named in this call, and CollectResultDataFromMDB reads the result
        ' rows back from it afterwards, so the two calls must run in this order.
        comparer.CompareReportsUsingMDB(settings, "EVRENOCompareReports.ark")
        Dim result As DataTable = comparer.CollectResultDataFromMDB()

        Assert.Equal({"Added|carol|Sales", "Deleted|bob|Sales"}, result.Rows.Cast(Of DataRow)().Select(Function(row) String.Join("|", row.ItemArray)))
    End Sub

    ' An empty Description in the compared report must not hide the rows deleted from the base.
    <Fact>
    Public Sub ComparisonFindsTheDeletedRowsWhenTheOtherReportHasAnEmptyCell()
        Dim folder As String = NewFolder()
        For Each report In {New String() {"Monday", """alice"",""A""", """bob"",""B""", """dave"",""D"""}, New String() {"Tuesday", """alice"",""A""", """carol"",""""", """erin"",""E"""}}
            ' Each CSV is written by hand in the exporter's layout: a title line with the time, a
            ' blank line, the Report Name header, a blank line, the column header, then the rows.
            ' In Tuesday, carol's quoted field is empty.
            File.WriteAllLines(Path.Combine(folder, report(0) & ".csv"), {"""Report Kit v8.5"",""" & Date.Now.ToString() & """", "", """Report Name"",""" & report(0) & """", "", """Object Name"",""Description"""}.Concat(report.Skip(1)))
        Next
        Dim settings As Object = Nothing
        Dim comparer As New Pelvera.CompareReports.ReportComparer("Report Kit", "EVRENO", "8.5", folder, Path.Combine(folder, "error.log"), Path.Combine(folder, "Monday.csv"), Path.Combine(folder, "Tuesday.csv"), New List(Of String) From {"Report Name"}, settings)
        comparer.CompareReportsUsingMDB(settings, "EVRENOCompareReports.ark")
        Dim rows = comparer.CollectResultDataFromMDB().Rows.Cast(Of DataRow)().Select(Function(row) String.Join("|", row.ItemArray)).ToList()

        ' bob appears only in Monday, so he must still come back as Deleted even though Tuesday
        ' has an empty cell.
        Assert.Contains("Deleted|bob|B", rows)
    End Sub

    ' An XLSX report as a spreadsheet program saves it: each cell with its reference, a blank cell left out.
    Private Shared Sub WriteXlsx(ByVal fileName As String, ParamArray rows As String()())
        Using doc = DocumentFormat.OpenXml.Packaging.SpreadsheetDocument.Create(fileName, DocumentFormat.OpenXml.SpreadsheetDocumentType.Workbook)
            Dim sheetData As New DocumentFormat.OpenXml.Spreadsheet.SheetData()
            For r As Integer = 0 To rows.Length - 1
                ' RowIndex is 1-based, so array row r becomes sheet row r + 1.
                Dim row As New DocumentFormat.OpenXml.Spreadsheet.Row With {.RowIndex = CUInt(r + 1)}
                For c As Integer = 0 To rows(r).Length - 1
                    ' The column letter is 65 + c, so c = 0 gives A and c = 2 gives C, enough for
                    ' three columns. An empty string writes no cell, and its neighbours keep their
                    ' explicit references.
                    If rows(r)(c) <> "" Then row.Append(New DocumentFormat.OpenXml.Spreadsheet.Cell With {.CellReference = ChrW(65 + c) & (r + 1), .DataType = DocumentFormat.OpenXml.Spreadsheet.CellValues.String, .CellValue = New DocumentFormat.OpenXml.Spreadsheet.CellValue(rows(r)(c))})
                Next
                sheetData.Append(row)
            Next
            Dim workbook = doc.AddWorkbookPart()
            workbook.Workbook = New DocumentFormat.OpenXml.Spreadsheet.Workbook(New DocumentFormat.OpenXml.Spreadsheet.Sheets())
            Dim sheet = workbook.AddNewPart(Of DocumentFormat.OpenXml.Packaging.WorksheetPart)()
            sheet.Worksheet = New DocumentFormat.OpenXml.Spreadsheet.Worksheet(sheetData)
            ' GetIdOfPart ties this sheet entry to the worksheet part added above. Without the
            ' entry in Sheets, the workbook lists no sheet.
            workbook.Workbook.Sheets.Append(New DocumentFormat.OpenXml.Spreadsheet.Sheet With {.Id = workbook.GetIdOfPart(sheet), .SheetId = 1UI, .Name = "Report"})
        End Using
    End Sub

    ' A blank Description that the XLSX file leaves out keeps the Department in its own column.
    <Fact>
    Public Sub ComparisonOfTwoXlsxReportsKeepsTheValuesAfterABlankCellInTheirColumns()
        Dim folder As String = NewFolder()
        ' Monday's bob row is sheet row 5, so WriteXlsx writes cells A5 and C5 and leaves B5 out.
        WriteXlsx(Path.Combine(folder, "Monday.xlsx"), {"Report Kit v8.5"}, {"Report Name", "Monday"}, {"Object Name", "Description", "Department"}, {"alice", "A", "Sales"}, {"bob", "", "Sales"})
        WriteXlsx(Path.Combine(folder, "Tuesday.xlsx"), {"Report Kit v8.5"}, {"Report Name", "Tuesday"}, {"Object Name", "Description", "Department"}, {"alice", "A", "Sales"})
        Dim settings As Object = Nothing
        Dim comparer As New Pelvera.CompareReports.ReportComparer("Report Kit", "EVRENO", "8.5", folder, Path.Combine(folder, "error.log"), Path.Combine(folder, "Monday.xlsx"), Path.Combine(folder, "Tuesday.xlsx"), New List(Of String) From {"Report Name"}, settings)
        comparer.CompareReportsUsingMDB(settings, "EVRENOCompareReports.ark")
        Dim result As DataTable = comparer.CollectResultDataFromMDB()

        ' Worked result: bob is only in Monday. His missing Description comes out as an empty
        ' field, and Sales stays third, showing that C5 is read as the Department column.
        Assert.Equal({"Deleted|bob||Sales"}, result.Rows.Cast(Of DataRow)().Select(Function(row) String.Join("|", row.ItemArray)))
    End Sub

    <Fact>
    Public Sub ScheduledMailWithoutAReportNameFails()
        Dim folder As String = NewFolder()
        ' The report name, the fourth argument, is empty while a server address is given. The
        ' failure therefore comes from the name check, whose message goes to error.log.
        Dim mailer As New Pelvera.DirectoryServices.Mailer("Report Kit", "EVRENO", "8.5", "", folder, Path.Combine(folder, "error.log"), False, 10, "127.0.0.1", "admin@corp.test")
        Dim table As New DataTable()
        table.Columns.Add("Object Name")
        ' The send returns a status rather than throwing. The table has one column and no rows.
        Dim status = mailer.SendMailInScheduleMode(table, "boss@corp.test", "Users", "Report", "csv", False)
        Assert.Equal(Pelvera.DirectoryServices.EMailStaus.Failure, status)
        Assert.Contains("Report Name cannot be empty.", File.ReadAllText(Path.Combine(folder, "error.log")))
    End Sub

    <Fact>
    Public Sub ScheduledMailWithoutAnSmtpServerFails()
        Dim folder As String = NewFolder()
        ' Here the report name is set and the server argument is empty, so only the server check
        ' can fail. The log text is not checked.
        Dim mailer As New Pelvera.DirectoryServices.Mailer("Report Kit", "EVRENO", "8.5", "Users", folder, Path.Combine(folder, "error.log"), False, 10, "", "admin@corp.test")
        Assert.Equal(Pelvera.DirectoryServices.EMailStaus.Failure, mailer.SendMailInScheduleMode(New DataTable(), "boss@corp.test", "Users", "Report", "csv", False))
    End Sub
End Class
