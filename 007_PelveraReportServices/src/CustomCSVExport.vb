' Writes a CSV report in stages that share one output path and some per-instance state.
' StartReportProcessing overwrites the file with a product, version and timestamp line plus the
' report header pairs. Each Append method then reopens the file in append mode, writes a column
' header row if the report has not been initialized yet, and writes one quoted line per source
' row. EndReportProcessing appends a "No data is available" line when no row was ever read.
' IsReportInitialized, DataAvailable, EvalCounter and EvalLimiter carry over between calls, so the
' expected order is Start, then any number of Append calls, then End.
Imports System.Data
Imports System
Imports System.Collections.Generic
Imports System.Linq
Imports System.Text
Imports System.Windows
Imports System.Windows.Forms
Imports System.IO

Public Class CustomCSVExport
    ''' <summary>
    ''' Source label passed to WriteToLog from every catch block so that logged failures name this
    ''' class.
    ''' </summary>
    Private strsource As String = "Pelvera.ReportServices - CustomCSVExport"
#Region "Public Properties"


    Private _ReportName As String
    ''' <summary> Name of the report to be processed</summary>
    Public Property ReportName() As String
        Get
            Return _ReportName
        End Get
        Set(ByVal value As String)
            _ReportName = value
        End Set
    End Property

    Private _Productname As String
    ''' <summary> Name of the product consuming the validator object  </summary>
    Public Property Productname() As String
        Get
            Return _Productname
        End Get
        Set(ByVal value As String)
            _Productname = value
        End Set
    End Property

    Private _ProductVersion As String
    ''' <summary> Product version of the product consuming the validator object  </summary> 
    Public Property ProductVersion() As String
        Get
            Return _ProductVersion
        End Get
        Set(ByVal value As String)
            _ProductVersion = value
        End Set
    End Property

    ''' <summary>
    ''' Path every method opens for writing. StartReportProcessing truncates or creates it, and all
    ''' other methods append to it.
    ''' </summary>
    Private _InputFileName As String
    ''' <summary> Full path of the file to be processed </summary>
    Public Property InputFileName() As String
        Get
            Return _InputFileName
        End Get
        Set(ByVal value As String)
            _InputFileName = value
        End Set
    End Property

    ''' <summary>
    ''' Holds the header pairs that StartReportProcessing writes as key,value lines. Entries added
    ''' through AddReportHeader are stored already wrapped in double quotes, but a dictionary
    ''' assigned through the setter is written exactly as given.
    ''' </summary>
    Private _ReportHeaders As New Dictionary(Of String, String)
    ''' <summary> Comma separated list of report headers to be added </summary>
    Public Property ReportHeaders() As Dictionary(Of String, String)
        Get
            Return _ReportHeaders
        End Get
        Set(ByVal value As Dictionary(Of String, String))
            _ReportHeaders = value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to True, so unless a caller sets it to False, the number of rows written is capped
    ''' at EVAL_RECORD_COUNT across all Append calls on this instance.
    ''' </summary>
    Private _IsEval As Boolean = True
    ''' <summary> To ensure if the evaluation version is selected then print only the restriced number of record only.</summary>
    Public Property IsEval() As Boolean
        Get
            Return _IsEval
        End Get
        Set(ByVal value As Boolean)
            _IsEval = value
        End Set
    End Property


    ''' <summary>
    ''' Set to True as soon as any Append method reaches a row. EndReportProcessing reads it to
    ''' decide whether to write the no-data line.
    ''' </summary>
    Private _DataAvailable As Boolean
    ''' <summary> To ensure if the context has data or not if no data insert information text on data for respective SpreadSheet files.</summary>
    Private Property DataAvailable() As Boolean
        Get
            Return _DataAvailable
        End Get
        Set(ByVal value As Boolean)
            _DataAvailable = value
        End Set
    End Property


    ''' <summary>
    ''' Guards the column header row. The first Append call on the instance sets it, and nothing in
    ''' this class sets it back to False, so later Append calls write rows under the first call's
    ''' headers.
    ''' </summary>
    Private _IsReportInitialized As Boolean
    ''' <summary> To ensure if the validator object is initialized to add headers to the output content</summary>
    Private Property IsReportInitialized() As Boolean
        Get
            Return _IsReportInitialized
        End Get
        Set(ByVal value As Boolean)
            _IsReportInitialized = value
        End Set
    End Property


    Private _IsRecordSetAdded As Boolean
    ''' <summary> To ensure if the get back if the recordset is added or not to ensure EndReportProcessing validator object completes</summary>
    Private Property IsRecordSetAdded() As Boolean
        Get
            Return _IsRecordSetAdded
        End Get
        Set(ByVal value As Boolean)
            _IsRecordSetAdded = value
        End Set
    End Property


    ''' <summary>
    ''' Each method creates a fresh StreamWriter here and closes it before returning, so the file is
    ''' not held open between calls.
    ''' </summary>
    Private _CSVWriter As StreamWriter
    ''' <summary> Instance of CSV writer object</summary>
    Private Property CSVWriter() As StreamWriter
        Get
            Return _CSVWriter
        End Get
        Set(ByVal value As StreamWriter)
            _CSVWriter = value
        End Set
    End Property


    ''' <summary>
    ''' Counts rows written while IsEval is True. It is shared by all Append calls on the instance,
    ''' so the cap applies to the whole report rather than to each call.
    ''' </summary>
    Private _EvalCounter As Long = 0
    ''' <summary> Local context to evaluate the number records printed.</summary>
    Private Property EvalCounter() As Long
        Get
            Return _EvalCounter
        End Get
        Set(ByVal value As Long)
            _EvalCounter = value
        End Set
    End Property


    ''' <summary>
    ''' Becomes True once EvalCounter reaches EVAL_RECORD_COUNT. The grid and table methods then
    ''' skip every remaining row.
    ''' </summary>
    Private _EvalLimiter As Boolean = False
    ''' <summary> Local context to ensure if the evaluation record count is reached or not.</summary>
    Private Property EvalLimiter() As Boolean
        Get
            Return _EvalLimiter
        End Get
        Set(ByVal value As Boolean)
            _EvalLimiter = value
        End Set
    End Property
#End Region

    Public Sub AddReportHeader(ByVal HeaderName As String, ByVal HeaderValue As String)
        Try
            ' Both parts are quoted before they are stored. For example, Server and db1 later
            ' appear as "Server","db1" in the file. A duplicate HeaderName makes Add throw, and
            ' that exception is logged rather than raised.
            ReportHeaders.Add(DblQuotes(HeaderName), DblQuotes(HeaderValue))
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, strsource, "AddReportHeader")
        End Try
    End Sub

    Public Function Quotes(ByVal data As Object) As String
        ' Wraps the value in single quotes and doubles any single quote inside it, so O'Brien
        ' becomes 'O''Brien'. Passing Nothing throws on ToString.
        Dim result As String = "'" + Replace(data.ToString(), "'", "''") + "'"
        Return result
    End Function

    ''' <summary>
    ''' Wraps the value in double quotes, e.g. abc becomes "abc". Double quotes inside the value are
    ''' doubled.
    ''' </summary>
    Public Function DblQuotes(ByVal data As Object) As String
        ' Doubling the inner quotes keeps the field parseable as CSV, so 5"x is written as "5""x".
        ' Callers pass strings produced by ToString or Convert.ToString, because calling ToString
        ' on Nothing here would throw.
        Dim result As String = """" & Replace(data.ToString, """", """""") & """"
        Return result
    End Function


    ''' <summary>
    ''' Reads the rows of a SQL Server reader. Each name in Headers serves both as a header label
    ''' and as the column looked up through dataReader.Item. A name the reader lacks throws, which
    ''' ends the call through the catch block, and the lines already written stay in the file.
    ''' </summary>
    Public Sub AppendDatareaderforSQL(ByVal dataReader As SqlClient.SqlDataReader, ByVal Headers As List(Of String), Optional ByVal IsHighlightNeeded As Boolean = False, Optional ByVal ItemstoHighlightwithColor As Dictionary(Of String, String) = Nothing, _
    Optional ByVal Columnkey As String = "", Optional ByVal ItemstoHiglight As List(Of String) = Nothing, Optional ByVal PermissionstoHighlight As List(Of String) = Nothing, Optional ByVal AccounttoHighlight As List(Of String) = Nothing)

        Dim lineBuilder As New StringBuilder()

        ' File Stream row counter for every n records appended 
        Dim recordsAppended As Long

        ' True once the marker prefix has been put on a cell of the current row, so only the first
        ' cell of a highlighted row is prefixed.
        Dim ishighlightitemsNeeded As Boolean = False
        ' True when any column of the current row matched one of the three highlight lists.
        Dim ishighlightrowcolorneeded As Boolean = False
        Dim ishighlightwithPermission As Boolean = False
        Dim iscolorNeeded As Boolean = False
        ' The three flags here and above are handed to the mGlob checks and then to
        ' GetHighlightcomments to choose the comment text. They are declared once, outside the row
        ' loop.
        Dim ishighlightaccountupdated As Boolean = False
        Dim Highlightscomment As String = String.Empty

        Try
            ' Create an instance of StreamWriter to write text to a file.
            CSVWriter = New StreamWriter(InputFileName, True)
            With CSVWriter
                If Not IsReportInitialized Then
                    IsReportInitialized = True
                    ' Set Column Names in CSV File as the header lines
                    Dim headerBuilder As New StringBuilder()

                    For Each head As String In Headers
                        headerBuilder.Append(DblQuotes(head)).Append(",")
                    Next

                    ' The extra header column appears only when highlighting is on and
                    ' ItemstoHiglight is not Nothing. Data rows get a comment field only when they
                    ' are highlighted and the comment is non-empty, so unhighlighted rows carry
                    ' one field fewer.
                    If IsHighlightNeeded = True AndAlso ItemstoHiglight IsNot Nothing Then
                        headerBuilder.Append(DblQuotes("Highlight Comments")).Append(",")
                    End If

                    ' Removes the trailing comma left by the loop. If Headers is empty, the header
                    ' row becomes an empty line.
                    If headerBuilder.ToString.EndsWith(",") Then
                        headerBuilder.Remove(headerBuilder.Length - 1, 1)
                    End If
                    CSVWriter.WriteLine(headerBuilder.ToString())
                End If

                ' Reads until the reader is exhausted or the evaluation cap ends the loop early.
                While dataReader.Read()
                    If Not DataAvailable Then
                        DataAvailable = True
                    End If

                    ' Data Appending part starts here 
                    For Each itemName In Headers
                        ' Both flags are reset for each column tested. The loop exits at the first
                        ' matching column with the row flag set. When no column matches, the flag
                        ' stays False after the last reset.
                        ishighlightrowcolorneeded = False
                        ishighlightitemsNeeded = False
                        ' IsHighlightNeeded short-circuits with AndAlso, so no list is checked
                        ' when highlighting is off. The three checks are joined with Or rather
                        ' than OrElse, so all three run for each tested column, even when an
                        ' earlier check already matched.
                        If IsHighlightNeeded AndAlso (mGlob.IsListContaningItem(dataReader.Item(itemName).ToString(), ItemstoHiglight, itemName, ishighlightaccountupdated) Or mGlob.IsListContaningPermissioons(dataReader.Item(itemName).ToString, PermissionstoHighlight, itemName, ishighlightwithPermission) Or mGlob.IsListContaningselectedAccounts(dataReader.Item(itemName).ToString, AccounttoHighlight, itemName, iscolorNeeded)) Then
                            ishighlightrowcolorneeded = True
                            Exit For

                        End If
                    Next

                    ' Create a new row
                    For Each headerName In Headers
                        If Headers.Count >= 1 Then
                            Dim cellValue As String = String.Empty
                            ' Replaces CRLF pairs with spaces so each record stays on one physical
                            ' line. A lone LF or CR is left as it is.
                            If dataReader.Item(headerName).ToString().Contains(vbCrLf) Then
                                cellValue = dataReader.Item(headerName).ToString().Replace(vbCrLf, " ")
                                ' In the CRLF branch, the first cell of a highlighted row gets the
                                ' prefix "***Highlighted ", or is replaced by "***ERROR " when
                                ' ishighlightaccountupdated is set. For example, a cell holding a,
                                ' CRLF, b becomes ***Highlighted a b.
                                If ishighlightrowcolorneeded AndAlso ishighlightitemsNeeded = False Then
                                    If ishighlightaccountupdated = False Then
                                        cellValue = "***Highlighted " + cellValue
                                    Else
                                        cellValue = "***ERROR "
                                    End If
                                    ishighlightitemsNeeded = True
                                End If
                                lineBuilder.Append(DblQuotes(cellValue)).Append(",")
                            Else
                                cellValue = dataReader.Item(headerName).ToString()
                                If ishighlightrowcolorneeded AndAlso ishighlightitemsNeeded = False Then
                                    ' In the plain branch, the prefix is "***SELECTED ", so a
                                    ' first cell of Alice in a matched row is written as
                                    ' ***SELECTED Alice.
                                    cellValue = "***SELECTED " + cellValue
                                    ishighlightitemsNeeded = True
                                End If
                                lineBuilder.Append(DblQuotes(cellValue)).Append(",")
                            End If
                        End If
                    Next

                    ' Add Highlight Comments Column
                    If ishighlightrowcolorneeded Then
                        ' The comment text comes from the three flags left by the last matching
                        ' check.
                        Highlightscomment = mGlob.GetHighlightcomments(ishighlightaccountupdated, ishighlightwithPermission, iscolorNeeded)
                        If Not String.IsNullOrEmpty(Highlightscomment) Then
                            lineBuilder.Append(DblQuotes(Highlightscomment)).Append(",")
                        End If
                    End If

                    If lineBuilder.ToString.EndsWith(",") Then
                        lineBuilder.Remove(lineBuilder.Length - 1, 1)
                    End If
                    .WriteLine(lineBuilder.ToString())
                    ' The counter is checked after the row is written, so the row that reaches the
                    ' cap is still in the file. With a cap of 10, exactly 10 rows are written
                    ' before the loop exits.
                    If IsEval Then
                        EvalCounter = EvalCounter + 1
                        If EvalCounter >= EVAL_RECORD_COUNT Then
                            EvalLimiter = True
                            Exit While
                        End If
                    End If
                    ' block counter increment
                    recordsAppended = recordsAppended + 1


                    ' Truncate all the contents of the line builder 
                    lineBuilder.Length = 0

                    ' Data appending ends here
                End While

            End With
            ' Flush then Close pushes the buffered lines to disk and releases the file, so the
            ' next method can reopen it.
            CSVWriter.Flush()
            CSVWriter.Close()


        Catch ex As Exception
            ' Err.Number and Err.Description are filled from the caught exception. The error is
            ' logged and not rethrown, so the caller gets no signal that the export stopped.
            WriteToLog(Err.Number, Err.Description, strsource, "AppendDataReaderforSQL")
            ' Closing here releases the file handle after a failure, so later calls such as
            ' EndReportProcessing can still open the file.
            If CSVWriter IsNot Nothing Then CSVWriter.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Same steps as AppendDatareaderforSQL, but reading from an OLE DB reader. The two bodies
    ''' match line for line, so a change to one belongs in both.
    ''' </summary>
    Public Sub AppendDatareaderforMDB(ByVal dataReader As OleDb.OleDbDataReader, ByVal Headers As List(Of String), Optional ByVal IsHighlightNeeded As Boolean = False, Optional ByVal ItemstoHighlightwithColor As Dictionary(Of String, String) = Nothing, _
    Optional ByVal Columnkey As String = "", Optional ByVal ItemstoHiglight As List(Of String) = Nothing, Optional ByVal PermissionstoHighlight As List(Of String) = Nothing, Optional ByVal AccounttoHighlight As List(Of String) = Nothing)

        Dim lineBuilder As New StringBuilder()

        ' File Stream row counter for every n records appended 
        Dim recordsAppended As Long

        Dim ishighlightitemsNeeded As Boolean = False
        Dim ishighlightrowcolorneeded As Boolean = False
        Dim ishighlightwithPermission As Boolean = False
        Dim iscolorNeeded As Boolean = False
        Dim ishighlightaccountupdated As Boolean = False
        Dim Highlightscomment As String = String.Empty

        Try
            ' Create an instance of StreamWriter to write text to a file.
            CSVWriter = New StreamWriter(InputFileName, True)
            With CSVWriter
                If Not IsReportInitialized Then
                    IsReportInitialized = True
                    ' Set Column Names in CSV File as the header lines
                    Dim headerBuilder As New StringBuilder()

                    For Each head As String In Headers
                        headerBuilder.Append(DblQuotes(head)).Append(",")
                    Next

                    ' The extra column rule is the same as in the SQL version: the header appears
                    ' only when highlighting is on and ItemstoHiglight is not Nothing.
                    If IsHighlightNeeded = True AndAlso ItemstoHiglight IsNot Nothing Then
                        headerBuilder.Append(DblQuotes("Highlight Comments")).Append(",")
                    End If

                    If headerBuilder.ToString.EndsWith(",") Then
                        headerBuilder.Remove(headerBuilder.Length - 1, 1)
                    End If
                    CSVWriter.WriteLine(headerBuilder.ToString())
                End If

                While dataReader.Read()
                    If Not DataAvailable Then
                        DataAvailable = True
                    End If

                    ' Data Appending part starts here 
                    For Each itemName In Headers
                        ishighlightrowcolorneeded = False
                        ishighlightitemsNeeded = False
                        ' The three lists are checked with a non-short-circuit Or, and the loop
                        ' exits at the first column that matches.
                        If IsHighlightNeeded AndAlso (mGlob.IsListContaningItem(dataReader.Item(itemName).ToString(), ItemstoHiglight, itemName, ishighlightaccountupdated) Or mGlob.IsListContaningPermissioons(dataReader.Item(itemName).ToString, PermissionstoHighlight, itemName, ishighlightwithPermission) Or mGlob.IsListContaningselectedAccounts(dataReader.Item(itemName).ToString, AccounttoHighlight, itemName, iscolorNeeded)) Then
                            ishighlightrowcolorneeded = True
                            Exit For

                        End If
                    Next

                    ' Create a new row
                    For Each headerName In Headers
                        If Headers.Count >= 1 Then
                            Dim cellValue As String = String.Empty
                            ' CRLF pairs become spaces, and the first cell of a highlighted row
                            ' gets the prefix exactly as in the SQL version.
                            If dataReader.Item(headerName).ToString().Contains(vbCrLf) Then
                                cellValue = dataReader.Item(headerName).ToString().Replace(vbCrLf, " ")
                                If ishighlightrowcolorneeded AndAlso ishighlightitemsNeeded = False Then
                                    If ishighlightaccountupdated = False Then
                                        cellValue = "***Highlighted " + cellValue
                                    Else
                                        cellValue = "***ERROR "
                                    End If
                                    ishighlightitemsNeeded = True
                                End If
                                lineBuilder.Append(DblQuotes(cellValue)).Append(",")
                            Else
                                cellValue = dataReader.Item(headerName).ToString()
                                If ishighlightrowcolorneeded AndAlso ishighlightitemsNeeded = False Then
                                    cellValue = "***SELECTED " + cellValue
                                    ishighlightitemsNeeded = True
                                End If
                                lineBuilder.Append(DblQuotes(cellValue)).Append(",")
                            End If
                        End If
                    Next

                    ' Add Highlight Comments Column
                    If ishighlightrowcolorneeded Then
                        Highlightscomment = mGlob.GetHighlightcomments(ishighlightaccountupdated, ishighlightwithPermission, iscolorNeeded)
                        If Not String.IsNullOrEmpty(Highlightscomment) Then
                            lineBuilder.Append(DblQuotes(Highlightscomment)).Append(",")
                        End If
                    End If

                    If lineBuilder.ToString.EndsWith(",") Then
                        lineBuilder.Remove(lineBuilder.Length - 1, 1)
                    End If
                    .WriteLine(lineBuilder.ToString())
                    ' The row is written before the cap is checked, so the final allowed row is
                    ' included.
                    If IsEval Then
                        EvalCounter = EvalCounter + 1
                        If EvalCounter >= EVAL_RECORD_COUNT Then
                            EvalLimiter = True
                            Exit While
                        End If
                    End If
                    ' block counter increment
                    recordsAppended = recordsAppended + 1


                    ' Truncate all the contents of the line builder 
                    lineBuilder.Length = 0

                    ' Data appending ends here
                End While

            End With
            CSVWriter.Flush()
            CSVWriter.Close()


        Catch ex As Exception
            ' The failure is logged and swallowed, and the writer is closed below.
            WriteToLog(Err.Number, Err.Description, strsource, "AppendDataReaderforMDB")
            If CSVWriter IsNot Nothing Then CSVWriter.Close()
        End Try
    End Sub

 
    ''' <summary>
    ''' Reopens the file in append mode and writes a single notice line only if no Append call ever
    ''' read a row. The file is opened and closed even when nothing is written.
    ''' </summary>
    Public Sub EndReportProcessing()
        Try
            CSVWriter = New StreamWriter(InputFileName, True)

            With CSVWriter

                ' DataAvailable stays False both when Append was never called and when every
                ' source was empty.
                If Not DataAvailable Then
                    .WriteLine("No data is available")

                End If

            End With
            CSVWriter.Flush()
            CSVWriter.Close()


        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, strsource, "EndReportProcessing")
        End Try
    End Sub

    ''' <summary>
    ''' Must run before any Append call. Opening with False truncates an existing file or creates a
    ''' new one, which the later calls then append to.
    ''' </summary>
    Public Sub StartReportProcessing()
        Try
            ' Create an instance of StreamWriter to write text to a file.
            CSVWriter = New StreamWriter(InputFileName, False)
            With CSVWriter
                ' Add some TextLines in CSV File as the header lines
                .WriteLine(DblQuotes(Me.Productname & " v" & Me.ProductVersion) & "," & DblQuotes(Date.Now))

                .WriteLine()

                Dim RptHeaderKey As String
                Dim RptHeaderValue As String

                For Each RptHeaderKey In ReportHeaders.Keys

                    ' Printing  Report header name

                    RptHeaderValue = String.Empty
                    ' Fetches the value for the key. The key and value are written without extra
                    ' quoting, since AddReportHeader already quoted them.
                    ReportHeaders.TryGetValue(RptHeaderKey, RptHeaderValue)
                    .WriteLine(RptHeaderKey & "," & RptHeaderValue)

                Next

                ' Blank line between header and table listing
                .WriteLine()

            End With

            ' Close flushes any buffered text before the file is released.
            CSVWriter.Close()


        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, strsource, "StartReportProcessing")
        End Try
    End Sub

    ''' <summary>
    ''' Exports a DataGridView. Header text comes from every column in grd.Columns, and the cells
    ''' are read by column index from each row in grd.Rows.
    ''' </summary>
    Public Sub AppendDataFromGridView(ByRef grd As Windows.Forms.DataGridView)
        ' Instance of a new StringBuilder object
        Dim lineBuilder As New StringBuilder()

        ' File Stream row counter for every n records appended 
        Dim recordsAppended As Long

        Try
            ' Create an instance of StreamWriter to write text to a file.
            CSVWriter = New StreamWriter(InputFileName, True)

            With CSVWriter


                If Not IsReportInitialized Then
                    IsReportInitialized = True

                    ' Set Column Names in CSV File as the header lines
                    Dim headerBuilder As New StringBuilder()
                    Dim col As DataGridViewColumn

                    ' Uses HeaderText, which is the caption shown in the grid, not the column's
                    ' Name.
                    For Each col In grd.Columns
                        headerBuilder.Append(DblQuotes(col.HeaderText)).Append(",")
                    Next
                    If headerBuilder.ToString.EndsWith(",") Then
                        headerBuilder.Remove(headerBuilder.Length - 1, 1)
                    End If
                    CSVWriter.WriteLine(headerBuilder.ToString())
                End If

                Dim rw As DataGridViewRow
                Dim i As Integer
                Dim cellValue As String

                For Each rw In grd.Rows

                    ' Once an earlier row or an earlier call has reached the cap, the loop keeps
                    ' going but writes nothing further.
                    If Not EvalLimiter Then
                        If Not DataAvailable Then
                            DataAvailable = True
                        End If

                        ' Create a new row
                        For i = 0 To grd.Columns.Count - 1
                            ' Fill the Line builder with row
                            If grd.Columns.Count >= 1 Then
                                ' A cell whose Value is Nothing is written as an empty field.
                                If Convert.ToString(rw.Cells(i).Value).Contains(vbCrLf) Then
                                    cellValue = String.Empty
                                    ' CRLF pairs become single spaces before quoting, matching the
                                    ' reader methods, but no highlight prefix is applied here.
                                    cellValue = Convert.ToString(rw.Cells(i).Value).Replace(vbCrLf, " ")
                                    lineBuilder.Append(DblQuotes(cellValue)).Append(",")
                                Else
                                    lineBuilder.Append(DblQuotes(Convert.ToString(rw.Cells(i).Value))).Append(",")
                                End If
                            End If
                        Next


                        ' Data Appending part starts here 
                        If lineBuilder.ToString.EndsWith(",") Then
                            lineBuilder.Remove(lineBuilder.Length - 1, 1)
                        End If
                        ' Writes the row with its trailing comma trimmed. An empty grid row
                        ' becomes a line of empty quoted fields.
                        .WriteLine(lineBuilder.ToString())

                        If IsEval Then
                            EvalCounter = EvalCounter + 1
                            ' Exit For leaves the row loop here, because the column loop has
                            ' already finished.
                            If EvalCounter >= EVAL_RECORD_COUNT Then
                                EvalLimiter = True
                                Exit For
                            End If
                        End If

                        ' block counter increment
                        recordsAppended += 1


                        ' Truncate all the contents of the line builder 
                        lineBuilder.Length = 0
                        ' Data appending ends here

                    End If
                Next

            End With
            ' Flush then Close makes the appended rows visible before the next call reopens the
            ' file.
            CSVWriter.Flush()

            ' Close it
            CSVWriter.Close()

        Catch ex As Exception
            ' The failure is logged and not rethrown, and the writer is closed so the file is
            ' released.
            WriteToLog(Err.Number, Err.Description, strsource, "AppendDataFromGridView")
            If CSVWriter IsNot Nothing Then CSVWriter.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Exports a DataTable. Header names come from ColumnName, and each value is read by column
    ''' index, where a DBNull value becomes an empty quoted field.
    ''' </summary>
    Public Sub AppendDataFromDatatable(ByRef grd As DataTable)
        ' Instance of a new StringBuilder object
        Dim lineBuilder As New StringBuilder()

        ' File Stream row counter for every n records appended 
        Dim recordsAppended As Long

        Try
            ' Create an instance of StreamWriter to write text to a file.
            CSVWriter = New StreamWriter(InputFileName, True)

            With CSVWriter


                If Not IsReportInitialized Then
                    IsReportInitialized = True

                    ' Set Column Names in CSV File as the header lines
                    Dim headerBuilder As New StringBuilder()
                    Dim col As DataColumn

                    For Each col In grd.Columns
                        headerBuilder.Append(DblQuotes(col.ColumnName)).Append(",")
                    Next
                    If headerBuilder.ToString.EndsWith(",") Then
                        headerBuilder.Remove(headerBuilder.Length - 1, 1)
                    End If
                    CSVWriter.WriteLine(headerBuilder.ToString())
                End If

                Dim rw As DataRow
                Dim i As Integer
                Dim cellValue As String

                ' Iterates every row in the table. Reading a deleted row with rw(i) throws, which
                ' ends the export at that row through the catch block.
                For Each rw In grd.Rows

                    ' Once EvalLimiter is set, by this call or an earlier one, the remaining rows
                    ' are skipped.
                    If Not EvalLimiter Then
                        If Not DataAvailable Then
                            DataAvailable = True
                        End If

                        ' Create a new row
                        For i = 0 To grd.Columns.Count - 1
                            ' Fill the Line builder with row
                            If grd.Columns.Count >= 1 Then
                                ' CRLF pairs become spaces so each table row stays on one line of
                                ' the file.
                                If rw(i).ToString().Contains(vbCrLf) Then
                                    cellValue = String.Empty
                                    cellValue = rw(i).ToString().Replace(vbCrLf, " ")
                                    lineBuilder.Append(DblQuotes(cellValue)).Append(",")
                                Else
                                    lineBuilder.Append(DblQuotes(rw(i).ToString())).Append(",")
                                End If
                            End If
                        Next

                        ' Data Appending part starts here 
                        If lineBuilder.ToString.EndsWith(",") Then
                            lineBuilder.Remove(lineBuilder.Length - 1, 1)
                        End If
                        .WriteLine(lineBuilder.ToString())

                        If IsEval Then
                            EvalCounter = EvalCounter + 1
                            ' The cap is checked after the row is written, and Exit For ends the
                            ' row loop, not the column loop.
                            If EvalCounter >= EVAL_RECORD_COUNT Then
                                EvalLimiter = True
                                Exit For
                            End If
                        End If

                        ' block counter increment
                        recordsAppended += 1


                        ' Truncate all the contents of the line builder 
                        lineBuilder.Length = 0
                        ' Data appending ends here

                    End If
                Next

            End With
            ' Flush then Close writes the rows to disk and frees the file for the next method.
            CSVWriter.Flush()

            ' Close it
            CSVWriter.Close()

        Catch ex As Exception
            ' The failure is logged and not rethrown. The writer is not closed in this catch
            ' block.
            WriteToLog(Err.Number, Err.Description, strsource, "AppendDataFromGridView")
        End Try
    End Sub


End Class
