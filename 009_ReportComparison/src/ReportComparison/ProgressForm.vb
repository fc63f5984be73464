' Runs a comparison of two report files behind a progress dialog. Once the form is first activated
' it starts a BackgroundWorker that calls CompareReports. CompareReports turns the source and
' target files from gReportSettings into DataTables, using a CSV, XLSX or HTML converter chosen by
' file extension. It then checks that both column lists match, aligns the column types and hands
' both tables to ReportComparer. Progress text and comparer errors go out through the shared
' events, and the converters show message boxes through Me.Invoke because they run on the worker
' thread. The shared CompareString field carries the current candidate line into the
' header-matching predicates.
Imports System.IO
Imports System.Data.Odbc
Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet

Namespace ReportComparison
    Friend Class ProgressForm

        Public Const ERRLOG_PREFIX_NAME As String = "Pelvera.CompareReports - "

        ''' <summary>
        ''' Module name passed to every WriteToLog call from this form, so its log entries carry the
        ''' common prefix.
        ''' </summary>
        Public Shared MODULE_NAME As String = ERRLOG_PREFIX_NAME & "frmProgressupdater"

        ''' <summary>
        ''' Shared scratch value. The header scans set it before calling HeadersToRemove.Exists,
        ''' because the predicates CompareStringContains and CompareStringStartsWith receive only
        ''' the header and read the candidate text from here. Being Shared, it holds one value for
        ''' all instances.
        ''' </summary>
        Public Shared CompareString As String = ""

        ''' <summary>
        ''' Backing field written by the CanCancel property.
        ''' </summary>
        Public mCanCancel As Boolean

        Public mCanAlert As Boolean

        ''' <summary>
        ''' Guards against a second start: Activated fires every time the form regains focus, and
        ''' RunWorkerAsync throws InvalidOperationException if called while the worker is busy. Load
        ''' resets it to False.
        ''' </summary>
        Public blnFormActivated As Boolean

        Public Event OnCancelClicked As CancelClickedHandler

        ''' <summary>
        ''' Raised by m_OnCollectChange with status text such as the "Converting ..." messages. As a
        ''' Shared event, a handler receives messages from every instance.
        ''' </summary>
        Public Shared Event OnCollectChangeEventHandler1 As CollectionChangeHandler
        ''' <summary>
        ''' Raised by m_OnExceptionOccure when the comparer reports an error through the callback it
        ''' was given.
        ''' </summary>
        Public Shared Event OnExceptionOccuredEventHandler1 As ExceptionHandler

        Public gProcessingInfo As Pelvera.CompareReports.clsDataComparisonProgress
        ''' <summary>
        ''' Supplies the source and target paths, AllHeaderList and IsSQlSupported. It must be
        ''' assigned before the form is activated; otherwise the With block in CompareReports
        ''' throws, and that exception is caught and only logged.
        ''' </summary>
        Public gReportSettings As ConversionSettings
        ''' <summary>
        ''' Filled by CompareReports and possibly replaced by UpdateDataTypeinTables. Both tables
        ''' are disposed and reset to Nothing in the Finally of CompareReports, so they are Nothing
        ''' once the worker finishes.
        ''' </summary>
        Public BasedataTable As DataTable = Nothing
        Public ComparedataTable As DataTable = Nothing

        Public WriteOnly Property CanCancel() As Boolean
            Set(ByVal Value As Boolean)
                mCanCancel = Value
            End Set
        End Property

        ''' <summary>
        ''' CancelAsync only sets CancellationPending, and CompareReports never reads it. The
        ''' comparison therefore runs to its end, and DoWork then marks the result as cancelled. The
        ''' dialog closes right away with a Cancel result.
        ''' </summary>
        Private Sub lblCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

            If Worker.IsBusy Then
                Worker.CancelAsync()
            End If
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.Close()
        End Sub

        ''' <summary>
        ''' Starts the background comparison on the first activation only. Refresh and DoEvents let
        ''' the dialog paint before the work begins.
        ''' </summary>
        Private Sub frmProgressupdater_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
            If blnFormActivated Then Exit Sub
            Dim Msgtile As String = "" : blnFormActivated = True
            Me.Refresh() : Me.Cursor = Cursors.Default
            Application.DoEvents()
            Worker.RunWorkerAsync()
        End Sub

        ''' <summary>
        ''' Resetting the flag here lets the first Activated event after each load start the worker.
        ''' </summary>
        Private Sub frmProgressupdater_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
            blnFormActivated = False
        End Sub

        ''' <summary>
        ''' Runs on a thread-pool thread. Everything CompareReports reaches that touches UI must
        ''' therefore go through Me.Invoke, as the converters do for their message boxes.
        ''' </summary>
        Private Sub BackgroundWorker1_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles Worker.DoWork

            Dim bgWorker As BackgroundWorker = DirectCast(sender, BackgroundWorker)

            'Create the Dataset and Managed to the Property
            CompareReports()
            ' Checked only after CompareReports returns, so a cancel request changes the reported
            ' outcome but does not shorten the work.
            If (bgWorker.CancellationPending = True) Then
                e.Cancel = True
            End If

        End Sub

        ''' <summary>
        ''' Shows a cancel or error message and then closes the form in every case. CompareReports
        ''' catches its own exceptions inside its Try, so e.Error is set only for exceptions thrown
        ''' outside that block.
        ''' </summary>
        Private Sub BackgroundWorker1_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles Worker.RunWorkerCompleted

            If e.Cancelled = True Then
                Me.Invoke(Function() MessageBox.Show("Operation was canceled", Pelvera.CompareReports.mGlob.ProductShortName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation))
            ElseIf e.Error IsNot Nothing Then
                Dim strMsg As String = String.Format("An error occurred: {0}", e.Error.Message)
                Me.Invoke(Function() MessageBox.Show(strMsg, Pelvera.CompareReports.mGlob.ProductShortName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation))
            End If

            Me.Close()

        End Sub

        Private Sub BackgroundWorker1_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles Worker.ProgressChanged
            ' UserState must be non-null, or ToString throws here.
            Me.ProcessDescriptionLabel.Text = e.UserState.ToString()
        End Sub

        ''' <summary>
        ''' Static bridge passed as a delegate to ReportComparer and called directly by the
        ''' converters; it turns each status message into the shared OnCollectChangeEventHandler1
        ''' event.
        ''' </summary>
        Private Shared Sub m_OnCollectChange(ByVal messageTitle As String)
            RaiseEvent OnCollectChangeEventHandler1(messageTitle)
        End Sub

        ''' <summary>
        ''' Static bridge passed to ReportComparer as its exception callback; it raises
        ''' OnExceptionOccuredEventHandler1 with the message.
        ''' </summary>
        Private Shared Sub m_OnExceptionOccure(ByVal messageTitle As String)
            RaiseEvent OnExceptionOccuredEventHandler1(messageTitle)
        End Sub

        ''' <summary>
        ''' Builds both tables, validates their headers, aligns their types and runs the comparison.
        ''' Each early Exit Sub still passes through the Finally, which disposes both tables. A
        ''' failed conversion leaves its column array Nothing, so the comparison is skipped without
        ''' a further message, because the converter has already reported the problem.
        ''' </summary>
        Public Sub CompareReports()
            ' saColumns and saColumns2 are filled ByRef by the converters with each report's
            ' column names; they stay Nothing when a conversion fails.
            Dim ReportHeaders As List(Of String) = New List(Of String), saColumns() As String = Nothing, saColumns2() As String = Nothing : Dim blnColumnMatch As Boolean = False
            Dim ReportExt As String = "", ReportExt2 As String = "", strCols As String = ""
            Try

                With gReportSettings

                    'Updating the Headers List
                    ReportHeaders.Add(String.Format(Pelvera.CompareReports.mGlob.ProductFullName))
                    ' The header list starts with the product full name, so the title line is
                    ' treated as a header. Each header is then added both with and without a
                    ' trailing colon: "Date" adds "Date" and "Date:", while "Date:" adds only
                    ' "Date:". A line is then recognised as a header whichever form the report
                    ' uses.
                    For Each strHeader As String In gReportSettings.AllHeaderList
                        If Not strHeader.EndsWith(":") Then
                            ReportHeaders.Add(strHeader)
                            ReportHeaders.Add(strHeader & ":")
                        Else
                            ReportHeaders.Add(strHeader)
                        End If
                    Next strHeader

                    'Getting the Source Extension
                    ReportExt = Path.GetExtension(.SourceFilePath).ToUpper.Trim
                    ReportExt2 = Path.GetExtension(.TargetFilePath).ToUpper.Trim

                    BasedataTable = New DataTable()

                    'Getting the Source Datatable
                    If ReportExt = ".CSV" Then
                        BasedataTable = ConvertCSVtoDataTable(.SourceFilePath, ReportHeaders, saColumns, "Base")
                    ElseIf ReportExt = ".XLSX" Then
                        BasedataTable = ConvertSpreadSheetToDataTable(.SourceFilePath, ReportHeaders, saColumns, "Base")
                    ElseIf ReportExt = ".HTML" Then
                        BasedataTable = ConvertHtmlFilestoDataTable(.SourceFilePath, saColumns, "Base")
                    End If

                    ComparedataTable = New DataTable()

                    'Getting the Target Datatable
                    If ReportExt2 = ".CSV" Then
                        ComparedataTable = ConvertCSVtoDataTable(.TargetFilePath, ReportHeaders, saColumns2, "Compare")
                    ElseIf ReportExt2 = ".XLSX" Then
                        ComparedataTable = ConvertSpreadSheetToDataTable(.TargetFilePath, ReportHeaders, saColumns2, "Compare")
                    ElseIf ReportExt2 = ".HTML" Then
                        ComparedataTable = ConvertHtmlFilestoDataTable(.TargetFilePath, saColumns2, "Compare")
                    End If

                    ' Both column arrays must exist for the comparison to go ahead; blnColumnMatch
                    ' is set only after both checks below pass.
                    If saColumns IsNot Nothing AndAlso saColumns2 IsNot Nothing Then
                        'Validating the Column Count both in Base and Compare Report Headers
                        If saColumns.Count <> saColumns2.Count Then
                            Me.Invoke(Function() MessageBox.Show("The number of columns in Base Report and Compared Report should be the same.", Pelvera.CompareReports.mGlob.ProductShortName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation))
                            Pelvera.CompareReports.mGlob.WriteToLog(MODULE_NAME, "CompareReports", "The number of columns in Base Report and Compared Report should be the same.", 0)
                            Exit Sub
                        Else
                            'Validating the column names (Headers) in Base and Compare Report Headers
                            If Not saColumns.SequenceEqual(saColumns2) Then
                                Me.Invoke(Function() MessageBox.Show("The column names (headers) of Base Report and Compared Report should be the same.", Pelvera.CompareReports.mGlob.ProductShortName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation))

                                Pelvera.CompareReports.mGlob.WriteToLog(MODULE_NAME, "CompareReports", "The column names (headers) of Base Report and Compared Report should be the same.", 0)
                                Exit Sub
                            End If
                        End If

                        blnColumnMatch = True

                    End If

                    If blnColumnMatch Then
                        'Checking the Base and Target Table Exists or not
                        If BasedataTable IsNot Nothing AndAlso ComparedataTable IsNot Nothing Then
                            'Making the same datatype in both table
                            UpdateDataTypeinTables(BasedataTable, ComparedataTable)

                            'Comparing the Source and the Target
                            If .IsSQlSupported Then
                                ReportComparer.CompareReportsInSQL(BasedataTable, ComparedataTable, AddressOf m_OnCollectChange, AddressOf m_OnExceptionOccure)
                            Else
                                ReportComparer.CompareReportsInMDB(BasedataTable, ComparedataTable, AddressOf m_OnCollectChange, AddressOf m_OnExceptionOccure)
                            End If

                        End If
                    End If
                End With

            Catch ex As Exception
                Pelvera.CompareReports.mGlob.WriteToLog(MODULE_NAME, "Compare Reports", ex.Message, 0)
            Finally

                'Disposing the datatable
                If BasedataTable IsNot Nothing Then
                    BasedataTable.Dispose() : BasedataTable = Nothing
                End If

                'Disposing the datatable
                If ComparedataTable IsNot Nothing Then
                    ComparedataTable.Dispose() : ComparedataTable = Nothing
                End If

                If saColumns IsNot Nothing Then saColumns = Nothing
                If saColumns2 IsNot Nothing Then saColumns2 = Nothing
                If ReportHeaders IsNot Nothing Then ReportHeaders = Nothing
            End Try
        End Sub

        'Function for converting the CSV to Datatable
        Public Function ConvertCSVtoDataTable(ByVal Filepath As String, ByVal HeadersToRemove As List(Of String), Optional ByRef ColumnsList() As String = Nothing, Optional ByVal strReportType As String = "") As DataTable
            Dim strCSVPath As String = "", csvContent As String = "", lastRowValue As String = ""
            Dim intHeaderRowsCount As Integer = 0, blnRowIsEmpty As Boolean = True, convertedDatatable As DataTable = Nothing
            Dim objadpt As OdbcDataAdapter = New OdbcDataAdapter(), bsedatatable As DataTable = New DataTable
            Dim objConn As OdbcConnection = New OdbcConnection
            Dim ConnString As Object, Reportstr As String = ""
            Try
                Dim reportName = Path.GetFileName(Filepath) : Call m_OnCollectChange(String.Format("Converting '{0}' for comparison. Please wait...", reportName))
                If System.IO.File.Exists(Filepath) Then

                    'This code is added newly for the CSV keeping the Comma value in the String
                    Using objFs As FileStream = New FileStream(Filepath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)

                        'Create a text Reader so we can read through the file
                        Using objstr As StreamReader = New StreamReader(objFs)
                            objstr.DiscardBufferedData()
                            'Reading the file contents
                            Reportstr = "" : Reportstr = objstr.ReadToEnd
                            ' Applies only when the content starts with a quote. The steps turn
                            ' separators into plain commas and commas inside values into "^^".
                            ' Example: "a,b","c" becomes "a,b"|"c", then "a^^b"|"c", then
                            ' "a^^b,"c", then "a^^b,c", and finally a^^b,c. Values reach the table
                            ' with "^^" where they had commas. Content without a leading quote is
                            ' written out unchanged.
                            If Reportstr.StartsWith("""") Then
                                Reportstr = Reportstr.Replace(""",", """|")
                                Reportstr = Reportstr.Replace(",", "^^")
                                Reportstr = Reportstr.Replace("""|", ",")
                                Reportstr = Reportstr.Replace(",""", ",")
                                Reportstr = Reportstr.Replace("""", "")

                                objstr.DiscardBufferedData()
                                objstr.Close()
                            End If

                        End Using

                        'object dispose
                        objFs.Dispose()
                    End Using
                    ' A fixed file name in the application folder. It is deleted before writing
                    ' and again in the Finally, so only one conversion can use it at a time;
                    ' CompareReports converts the base and compare files one after the other.
                    strCSVPath = "" : strCSVPath = Pelvera.CompareReports.mGlob.AppPath & "\Temp1.CSV"

                    'Deleting the file if it exists
                    If File.Exists(strCSVPath) Then
                        File.Delete(strCSVPath)
                    End If

                    Using sw As New StreamWriter(strCSVPath)
                        sw.Write(Reportstr)
                        sw.Flush() : sw.Close() : Reportstr = ""
                    End Using

                    'Getting the Destination table from csv file
                    ConnString = "Driver={Microsoft Text Driver (*.txt; *.csv)};Dbq=" & Pelvera.CompareReports.mGlob.AppPath & ";Extended Properties=asc,csv,tab,txt;HDR=Yes;FMT=Delimited"""

                    objConn = New OdbcConnection(ConnString.Trim) : objConn.Open()
                    Dim strQuery = "SELECT * from [Temp1.CSV]"
                    objadpt = New OdbcDataAdapter(strQuery, objConn) : objadpt.Fill(bsedatatable)
                    If bsedatatable Is Nothing Then Exit Function

                    'Getting the count of the headers to remove from the report
                    If GetHeadersCountToRemove(Filepath, HeadersToRemove, csvContent, intHeaderRowsCount, lastRowValue, strReportType) Then
                        'Getting the rows after the report headers

                        If String.IsNullOrEmpty(lastRowValue) Then
                            ' Skipping intHeaderRowsCount rows leaves only data rows; the column
                            ' names come from csvContent rather than from the driver. If no rows
                            ' remain, CopyToDataTable throws InvalidOperationException, which the
                            ' Catch reports and turns into a Nothing result.
                            convertedDatatable = bsedatatable.AsEnumerable().Skip(intHeaderRowsCount).CopyToDataTable

                            'Getting the Collumn names
                            'Converting the CSV to string and assign the collumn
                            Using sr As New FileIO.TextFieldParser(New StringReader(csvContent))
                                sr.SetDelimiters(",")
                                sr.HasFieldsEnclosedInQuotes = True
                                'Storing the first line of theCSV file in Array
                                ColumnsList = sr.ReadFields()
                            End Using

                        End If

                        If convertedDatatable IsNot Nothing AndAlso ColumnsList IsNot Nothing Then
                            ' Names are applied by position. When the counts differ, the table is
                            ' taken to have one extra last column, as a trailing comma produces.
                            ' For example, with 3 names and 4 columns, columns 0 to 2 are renamed
                            ' and column 3 is removed. Two or more extra columns make
                            ' ColumnsList(CollIndex) throw, and a duplicate name throws
                            ' DuplicateNameException; both are caught.
                            If ColumnsList.Count = convertedDatatable.Columns.Count Then
                                For CollIndex = 0 To convertedDatatable.Columns.Count - 1
                                    convertedDatatable.Columns(CollIndex).ColumnName = ColumnsList(CollIndex)
                                Next
                            Else
                                ' The loop bound is computed once, and the removal happens on the
                                ' final index, so no earlier column shifts during the loop.
                                For CollIndex = 0 To convertedDatatable.Columns.Count - 1
                                    If CollIndex <> convertedDatatable.Columns.Count - 1 Then
                                        convertedDatatable.Columns(CollIndex).ColumnName = ColumnsList(CollIndex)
                                    Else
                                        convertedDatatable.Columns.Remove(convertedDatatable.Columns(CollIndex).ColumnName)
                                        convertedDatatable.AcceptChanges()
                                    End If
                                Next
                            End If

                            ' The table has at least one row here, because CopyToDataTable throws
                            ' on an empty sequence.
                            Dim myRow As DataRow = convertedDatatable.Rows(convertedDatatable.Rows.Count() - 1)

                            'Removing the last row if it is empty
                            For Each field In myRow.ItemArray
                                Dim obj As System.Object = CType(field, System.Object)
                                ' Compares against the DBNull.Value singleton by reference. An
                                ' empty string counts as content, so only a row whose fields are
                                ' all DBNull is dropped.
                                If obj IsNot CType(DBNull.Value, System.Object) Then
                                    blnRowIsEmpty = False
                                    Exit For
                                Else
                                    blnRowIsEmpty = True
                                End If
                            Next

                            If blnRowIsEmpty = True Then
                                ' AcceptChanges after Delete removes the row from the table
                                ' instead of leaving it marked Deleted.
                                convertedDatatable.Rows(convertedDatatable.Rows.Count() - 1).Delete()
                                convertedDatatable.AcceptChanges()
                            End If

                        End If
                    Else
                        convertedDatatable = Nothing : Exit Function
                    End If
                Else
                    ' The file can be missing by now even though CompareReports passed its path;
                    ' the message box is shown on the UI thread through Invoke.
                    Me.Invoke(Function() MessageBox.Show(String.Format("{0} Report does not exist in the specified location.", strReportType), Pelvera.CompareReports.mGlob.ProductShortName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation))
                    convertedDatatable = Nothing : Exit Function
                End If

            Catch ex As Exception
                Dim strErrorMsg As String = String.Format("Error occurred while processing '{0}' report for comparison. {1}", Path.GetFileName(Filepath), ex.Message)
                Me.Invoke(Function() MessageBox.Show(strErrorMsg, Pelvera.CompareReports.mGlob.ProductShortName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation))
                Pelvera.CompareReports.mGlob.WriteToLog(MODULE_NAME, "ConvertCSVtoDataTable", String.Format("Error occurred while processing '{0}' report for Comparison. {1}", Path.GetFileName(Filepath), ex.Message), 0)
                strErrorMsg = ""
            Finally
                ' The temporary CSV is deleted here even after an exception. Setting
                ' HeadersToRemove to Nothing only clears this ByVal parameter; the caller's list
                ' is not affected.
                If bsedatatable IsNot Nothing Then
                    bsedatatable.Dispose() : bsedatatable = Nothing
                End If

                If objadpt IsNot Nothing Then
                    objadpt.Dispose() : objadpt = Nothing
                End If

                'Deleting the file if it exists
                If File.Exists(strCSVPath) Then
                    File.Delete(strCSVPath)
                End If

                If objConn IsNot Nothing Then
                    objConn.Close() : objConn.Dispose() : objConn = Nothing
                End If

                If HeadersToRemove IsNot Nothing Then
                    HeadersToRemove = Nothing
                End If

                csvContent = Nothing

            End Try

            Return convertedDatatable

        End Function

        ''' <summary>
        ''' Predicate for List.Exists. It is True when CompareString contains the header, quoted or
        ''' bare; the bare test alone already covers the quoted case. For example, a CompareString
        ''' of "Report Date:" with quotes matches the header Report Date:. When neither test holds
        ''' the function falls through and returns the default False.
        ''' </summary>
        Private Shared Function CompareStringContains(ByVal header As String) As Boolean
            If CompareString.Contains((ControlChars.Quote & header & ControlChars.Quote)) OrElse CompareString.Contains(header) Then
                Return True
            End If
        End Function

        'Function for getting the count of the headers
        Private Function GetHeadersCountToRemove(ByVal Filepath As String, ByVal HeadersToRemove As List(Of String), ByRef FirstRowValue As String, ByRef HeadersRowCount As Integer, ByRef lastRowValue As String, Optional ByVal strReportType As String = "") As Boolean
            Dim lstFileLines As List(Of String) = Nothing
            Dim lstFileBackup As List(Of String) = Nothing
            Dim arrRows As String() = Nothing
            Dim result As Boolean = True, arrSplitRowVal As String() = Nothing
            Dim strErrorText As String = ""
            Try

                ' Outputs are reset first, so a False return leaves a zero count and an empty
                ' first row.
                HeadersRowCount = 0 : lastRowValue = "" : FirstRowValue = ""
                If File.Exists(Filepath) Then

                    lstFileBackup = New List(Of String)()
                    'Reading the content
                    Using fs As New FileStream(Filepath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                        Using sr As New StreamReader(fs)
                            While Not sr.EndOfStream
                                lstFileBackup.Add(sr.ReadLine())
                            End While
                        End Using
                    End Using

                    ' Lines are removed from this copy while the loop walks lstFileBackup, so the
                    ' list being iterated is never changed.
                    lstFileLines = New List(Of String)()
                    lstFileLines.AddRange(lstFileBackup)

                    'Checking for the Valid Report
                    If Not String.IsNullOrEmpty(lstFileBackup.Item(0)) Then
                        arrSplitRowVal = lstFileBackup(0).Split(New Char() {","c}).ToArray()
                        Dim strReportTitle As String = arrSplitRowVal(0)
                        If Not strReportTitle.Contains(Pelvera.CompareReports.mGlob.ProductFullName) Then
                            result = False
                            strErrorText = String.Format("Invalid {0} Report.{1}{1}Only the reports generated using {2} can be selected for comparison.", strReportType, vbNewLine, Pelvera.CompareReports.mGlob.ProductShortName)
                            Me.Invoke(Function() MessageBox.Show(strErrorText, Pelvera.CompareReports.mGlob.ProductShortName, MessageBoxButtons.OK, MessageBoxIcon.Error))
                            Pelvera.CompareReports.mGlob.WriteToLog(MODULE_NAME, "GetHeadersCountToRemove", String.Format("Invalid {0} Report. Only the reports generated using {1} can be selected for comparison.", strReportType, Pelvera.CompareReports.mGlob.ProductShortName), 0)
                            strErrorText = ""
                            Return False
                        Else
                            result = True
                        End If
                    End If

                    If result = True Then
                        'Loop through the lines from the top and remove them until a line is no longer a header
                        For Each lnCount In lstFileBackup
                            CompareString = ""
                            If Not String.IsNullOrEmpty(lnCount) Then
                                If Not lnCount.Contains(",") Then Exit For

                                arrRows = lnCount.Split(New Char() {","c}).Distinct().ToArray()

                                'Getting the Headers Row value
                                If Not arrRows Is Nothing AndAlso arrRows.Length > 0 Then
                                    CompareString = arrRows(0)

                                    'Check whether the line starts with one of the headers
                                    If Not String.IsNullOrEmpty(CompareString) Then
                                        If CompareString.Contains("Description") AndAlso arrRows(1).Contains("Value") Then
                                            Exit For
                                        ElseIf HeadersToRemove.Exists(AddressOf CompareStringContains) Then
                                            'remove the line from the list of lines
                                            lstFileLines.Remove(lnCount)
                                        Else
                                            Exit For
                                        End If
                                    Else
                                        lstFileLines.Remove(lnCount)
                                    End If

                                End If
                            Else
                                lstFileLines.Remove(lnCount)
                            End If
                        Next
                    End If

                    'Getting the count of the removed header lines
                    HeadersRowCount = lstFileBackup.Count - lstFileLines.Count
                    FirstRowValue = lstFileLines.Item(0)
                    Return True
                Else
                    lastRowValue = String.Format("{0} Report does not exist in the specified location.", strReportType)
                    Return False
                End If
            Catch ex As Exception
                Pelvera.CompareReports.mGlob.WriteToLog(MODULE_NAME, "GetHeadersCountToRemove", ex.Message, 0)
                lastRowValue = ex.Message
                Return False
            Finally
                strErrorText = ""
                If lstFileBackup IsNot Nothing Then
                    lstFileBackup = Nothing
                End If

                If lstFileLines IsNot Nothing Then
                    lstFileLines = Nothing
                End If

            End Try
        End Function


        'Spreadsheet to Datatable Conversion
        Public Function ConvertSpreadSheetToDataTable(ByVal Filepath As String, ByVal HeadersToRemove As List(Of String), ByRef ColumnList() As String, Optional ByVal strReportType As String = "") As DataTable
            Dim result As Boolean = True, lstColumns As List(Of String) = Nothing : Dim dtTable As DataTable = New DataTable
            Dim lastrow As Integer = 0, strErrorText As String = ""
            Try
                Call m_OnCollectChange(String.Format("Converting '{0}' for comparison. Please wait...", Path.GetFileName(Filepath)))
                Using objSpreadsheadDoc As SpreadsheetDocument = SpreadsheetDocument.Open(Filepath, False)
                    ' get workbook reference
                    Dim objWorkbookPart As WorkbookPart = objSpreadsheadDoc.WorkbookPart
                    ' readonly collection of all sheets in the workbook
                    Dim lstSheets As IEnumerable(Of Sheet) = objSpreadsheadDoc.WorkbookPart.Workbook.GetFirstChild(Of Sheets)().Elements(Of Sheet)()

                    ' first sheet....get the references
                    Dim relationshipId As String = lstSheets.First().Id.Value
                    Dim objWorksheetPart As WorksheetPart = CType(objSpreadsheadDoc.WorkbookPart.GetPartById(relationshipId), WorksheetPart)
                    Dim objWorkSheet As Worksheet = objWorksheetPart.Worksheet
                    Dim objSheetData As SheetData = objWorkSheet.Elements(Of SheetData)().First()

                    ' collection of all rows in sheet
                    Dim objRows As IEnumerable(Of Row) = objSheetData.Descendants(Of Row)()
                    ' An empty sheet leaves ColumnList Nothing, so CompareReports skips the
                    ' comparison without a further message.
                    If objRows.Count() = 0 Then Return Nothing

                    'Accessing the first cell of the first row
                    Dim firstCell As Cell
                    firstCell = CType(objRows.ElementAt(0).FirstChild, Cell)

                    'Checking the report title in the first row, or in the second row if the first cell is empty
                    Dim CheckingValue As String : Dim CheckingCell As Cell
                    ' The title is read from row 0, or from row 1 when the first cell has no
                    ' value. A sheet with only one row then throws at ElementAt(1), and the Catch
                    ' reports it.
                    If firstCell.CellValue IsNot Nothing Then
                        CheckingValue = GetCellValue(objSpreadsheadDoc, firstCell)
                        If Not CheckingValue.Contains(Pelvera.CompareReports.mGlob.ProductFullName) Then
                            result = False
                            strErrorText = String.Format("Invalid {0} Report.{1}{1}Only the reports generated using {2} can be selected for comparison.", strReportType, vbNewLine, Pelvera.CompareReports.mGlob.ProductShortName)
                            Me.Invoke(Function() MessageBox.Show(strErrorText, Pelvera.CompareReports.mGlob.ProductShortName, MessageBoxButtons.OK, MessageBoxIcon.Error))
                            Pelvera.CompareReports.mGlob.WriteToLog(MODULE_NAME, "ConvertSpreadSheetToDataTable", String.Format("Invalid {0} Report. Only the reports generated using {1} can be selected for comparison.", strReportType, Pelvera.CompareReports.mGlob.ProductShortName), 0)
                            Return Nothing
                        Else
                            result = True
                        End If
                    Else
                        CheckingCell = CType(objRows.ElementAt(1).FirstChild, Cell)
                        CheckingValue = GetCellValue(objSpreadsheadDoc, CheckingCell)
                        If Not CheckingValue.Contains(Pelvera.CompareReports.mGlob.ProductFullName) Then
                            result = False
                            strErrorText = String.Format("Invalid {0} Report.{1}{1}Only the reports generated using {2} can be selected for comparison.", strReportType, vbNewLine, Pelvera.CompareReports.mGlob.ProductShortName)
                            Me.Invoke(Function() MessageBox.Show(strErrorText, Pelvera.CompareReports.mGlob.ProductShortName, MessageBoxButtons.OK, MessageBoxIcon.Error))
                            Pelvera.CompareReports.mGlob.WriteToLog(MODULE_NAME, "ConvertSpreadSheetToDataTable", String.Format("Invalid {0} Report. Only the reports generated using {1} can be selected for comparison.", strReportType, Pelvera.CompareReports.mGlob.ProductShortName), 0)
                            Return Nothing
                        Else
                            result = True
                        End If
                    End If

                    If result = True Then

                        'Getting the last row for thecomparison
                        For RowsCount = 0 To objRows.Count - 1
                            Dim myCell As Cell
                            myCell = CType(objRows.ElementAt(RowsCount).FirstChild, Cell)

                            If myCell IsNot Nothing Then
                                CompareString = GetCellValue(objSpreadsheadDoc, myCell)
                                If Not String.IsNullOrEmpty(CompareString) Then
                                    Dim NextHeader = myCell.NextSibling()
                                    ' This test reads the cell's raw InnerText, whereas the header
                                    ' test below uses the value resolved by GetCellValue.
                                    If String.Equals(myCell.InnerText, "Description") Then
                                        If NextHeader Is Nothing Then
                                            Exit For
                                        ElseIf Equals(NextHeader.InnerText, "Value") Then
                                            Exit For
                                        End If
                                    ElseIf Not HeadersToRemove.Exists(AddressOf CompareStringStartsWith) Then
                                        Exit For
                                    End If
                                End If
                            End If
                            lastrow += 1
                        Next

                        lstColumns = New List(Of String)
                        'Converting the Spreadsheet to Datatable
                        For Each headerCell As Cell In objRows.ElementAt(lastrow)
                            Dim valString As String = GetCellValue(objSpreadsheadDoc, headerCell)
                            dtTable.Columns.Add(valString)
                            lstColumns.Add(valString)
                        Next

                        ' Every row after the column-name row is treated as data, including blank
                        ' or footer rows.
                        For rows = CInt(lastrow + 1) To objRows.Count - 1
                            Dim newRow As DataRow = dtTable.NewRow()
                            Dim coloumns As Integer = 0
                            ' A cell goes to the column of its reference ("C5" to the third),
                            ' as the file leaves out blank cells; a cell without a reference
                            ' follows the one before it. A cell beyond the columns throws.
                            For Each dataCell As Cell In objRows.ElementAt(rows).Descendants(Of Cell)()
                                If dataCell.CellReference IsNot Nothing Then
                                    coloumns = 0
                                    For Each chrColumn As Char In Regex.Match(dataCell.CellReference.Value, "^[A-Za-z]+").Value.ToUpper()
                                        ' Letters are read as a base-26 number with A as 1. "C5"
                                        ' gives 3, and "AB12" gives 1*26+2 = 28; the step below
                                        ' turns these into zero-based indexes 2 and 27.
                                        coloumns = coloumns * 26 + Asc(chrColumn) - Asc("A"c) + 1
                                    Next
                                    coloumns -= 1
                                End If
                                newRow(coloumns) = GetCellValue(objSpreadsheadDoc, dataCell)
                                coloumns += 1
                            Next
                            dtTable.Rows.Add(newRow)
                        Next
                    End If
                End Using

                'Getting the Collumn names
                If lstColumns IsNot Nothing Then
                    ColumnList = lstColumns.ToArray()
                End If

                ' The table is returned even when it has no data rows. A Nothing return comes only
                ' from the early exits or the Catch path.
                Return dtTable

            Catch ex As Exception
                Dim strErrorMsg As String = String.Format(String.Format("Error occurred while processing '{0}' report for comparison. {1}", Path.GetFileName(Filepath), ex.Message))
                Me.Invoke(Function() MessageBox.Show(strErrorMsg, Pelvera.CompareReports.mGlob.ProductShortName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation))
                Pelvera.CompareReports.mGlob.WriteToLog(MODULE_NAME, "ConvertSpreadSheetToDataTable", String.Format("Error occurred while processing '{0}' report for comparison. {1}", Path.GetFileName(Filepath), ex.Message), 0)
                strErrorMsg = ""

            Finally

                strErrorText = ""
                If HeadersToRemove IsNot Nothing Then
                    HeadersToRemove = Nothing
                End If

                If lstColumns IsNot Nothing Then
                    lstColumns = Nothing
                End If
            End Try
        End Function

        ''' <summary>
        ''' Resolves a cell to text. A shared-string cell stores an index into the workbook's shared
        ''' string table, and the string at that index is returned. Every other cell returns its
        ''' CellValue text unchanged, so numbers and date serials come back as their stored text. A
        ''' cell with no CellValue, such as an inline-string cell, gives an empty string.
        ''' </summary>
        Private Shared Function GetCellValue(ByVal objSpreadsheadDoc As SpreadsheetDocument, ByVal sourceCell As Cell) As String
            Dim stringTablepart As SharedStringTablePart = objSpreadsheadDoc.WorkbookPart.SharedStringTablePart
            If sourceCell.CellValue Is Nothing Then
                Return String.Empty
            End If
            Dim value As String = sourceCell.CellValue.InnerText
            If sourceCell.DataType IsNot Nothing AndAlso sourceCell.DataType.Value = CellValues.SharedString Then
                Return stringTablepart.SharedStringTable.ChildElements(Integer.Parse(value)).InnerText
            End If

            Return value
        End Function

        ''' <summary>
        ''' Predicate for List.Exists, a culture-sensitive and case-sensitive prefix test. For
        ''' example, "Report Date: x" starts with "Report Date:". Otherwise it falls through and
        ''' returns False.
        ''' </summary>
        Private Shared Function CompareStringStartsWith(ByVal header As String) As Boolean
            If CompareString.StartsWith(header) Then
                Return True
            End If
        End Function


        'Function for converting the HTML file to Datatable
        Private Function ConvertHtmlFilestoDataTable(ByVal Filepath As String, ByRef Columnslist As String(), Optional ByVal strReportType As String = "") As DataTable
            ' The patterns are non-greedy and use Singleline so that "." crosses line breaks. A
            ' nested table therefore ends its outer match at the first closing </table>.
            Dim Reportdatatable As DataTable = Nothing, Result As Boolean = False, TableBody As String = "<table[^>]*>(.*?)</table>"
            Dim HeaderPattern As String = "<Th[^>]*>(.*?)</Th>", TableRowPattern As String = "<tr[^>]*>(.*?)</tr>", HeaderValue As String = ""
            Dim TableCellPattern As String = "<td[^>]*>(.*?)</td>", myRow As DataRow = Nothing, hasHeaders As Boolean = False
            Dim Cellcount As Integer = 0, RowIndex As Integer = 0, StrFile As String = ""
            Dim columnNameList As List(Of String) = Nothing

            Dim strErrorText As String = ""

            Try
                Call m_OnCollectChange(String.Format("Converting '{0}' for comparison. Please wait...", Path.GetFileName(Filepath)))
                If System.IO.File.Exists(Filepath) Then

                    'Reading the content
                    Using FU As FileStream = New FileStream(Filepath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                        FU.Flush()
                        Using objSr As StreamReader = New StreamReader(FU, False)
                            objSr.DiscardBufferedData()
                            StrFile = "" : StrFile = objSr.ReadToEnd
                            If Not String.IsNullOrEmpty(StrFile) Then
                                ' Removing &nbsp; leaves blank cells as empty strings.
                                StrFile = StrFile.Replace("&nbsp;", "")
                            End If
                            objSr.DiscardBufferedData() : objSr.Close()
                        End Using
                        FU.Close()
                    End Using

                    Dim BodyMatch As MatchCollection = Regex.Matches(StrFile, TableBody, RegexOptions.IgnoreCase Or RegexOptions.Multiline Or RegexOptions.Singleline)
                    StrFile = String.Empty

                    'Getting the Tables using regex object
                    If BodyMatch.Count >= 1 Then
                        'Getting the table 1 value
                        If BodyMatch(0).Value.Contains("<Tr") Then
                            Dim RowMatch As MatchCollection = Regex.Matches(BodyMatch(0).Value, TableRowPattern, RegexOptions.IgnoreCase Or RegexOptions.Multiline Or RegexOptions.Singleline)
                            If RowMatch IsNot Nothing Then
                                If RowMatch.Count > 0 Then
                                    Dim CellsMatch As MatchCollection = Regex.Matches(RowMatch(0).Value, TableCellPattern, RegexOptions.IgnoreCase Or RegexOptions.Multiline Or RegexOptions.Singleline)
                                    ' A first row with no <td> cells makes CellsMatch(0) throw,
                                    ' and the Catch reports it.
                                    HeaderValue = CellsMatch(0).Groups(1).Value
                                    If Not HeaderValue.Contains(Pelvera.CompareReports.mGlob.ProductFullName) Then
                                        Result = False
                                        strErrorText = String.Format("Invalid {0} Report.{1}{1}Only the reports generated using {2} can be selected for comparison.", strReportType, vbNewLine, Pelvera.CompareReports.mGlob.ProductShortName)
                                        Me.Invoke(Function() MessageBox.Show(strErrorText, Pelvera.CompareReports.mGlob.ProductShortName, MessageBoxButtons.OK, MessageBoxIcon.Error))
                                        Pelvera.CompareReports.mGlob.WriteToLog(MODULE_NAME, "ConvertHtmlFilestoDataTable", String.Format("Invalid {0} Report. Only the reports generated using {1} can be selected for comparison.", strReportType, Pelvera.CompareReports.mGlob.ProductShortName), 0)
                                        Return Nothing
                                    Else
                                        Result = True
                                    End If
                                End If
                            End If
                        End If

                        RowIndex = 0 : hasHeaders = False

                        ' A report with only one table makes BodyMatch(1) throw
                        ' ArgumentOutOfRangeException, which the Catch reports.
                        If Result Then
                            'Initializing the Datatable

                            Reportdatatable = New DataTable()

                            'Getting the columnnames from first row
                            If BodyMatch(1).Value.Contains("<Th") Then

                                hasHeaders = True

                                'Getting the columnNames collection using regex pattern
                                Dim HeaderColl As MatchCollection = Regex.Matches(BodyMatch(1).Value, HeaderPattern, RegexOptions.IgnoreCase Or RegexOptions.Multiline Or RegexOptions.Singleline)

                                For Each columnMatch As Match In HeaderColl
                                    Reportdatatable.Columns.Add(columnMatch.Groups(1).ToString)
                                Next
                            Else
                                'Generating the Columnnames
                                For CollumnsCount As Integer = 1 To Regex.Matches(Regex.Matches(Regex.Matches(BodyMatch(1).Value, TableBody, RegexOptions.IgnoreCase Or RegexOptions.Multiline Or RegexOptions.Singleline)(0).ToString, TableRowPattern, RegexOptions.IgnoreCase Or RegexOptions.Multiline Or RegexOptions.Singleline)(0).ToString, TableCellPattern, RegexOptions.IgnoreCase Or RegexOptions.Multiline Or RegexOptions.Singleline).Count
                                    Reportdatatable.Columns.Add("Column " & CollumnsCount)
                                Next

                            End If
                            'Getting the Row matches
                            Dim RowMatch As MatchCollection = Regex.Matches(BodyMatch(1).Value, TableRowPattern, RegexOptions.IgnoreCase Or RegexOptions.Multiline Or RegexOptions.Singleline)

                            For Each RowCount As Match In RowMatch
                                ' When headers were read, the first <tr> holds only <th> cells and
                                ' is skipped.
                                If Not (RowIndex = 0 And hasHeaders) Then

                                    'Initialize the new row
                                    myRow = Reportdatatable.NewRow : Cellcount = 0

                                    'Getting the each cellmatch
                                    Dim CellsMatch As MatchCollection = Regex.Matches(RowCount.Value, TableCellPattern, RegexOptions.IgnoreCase Or RegexOptions.Multiline Or RegexOptions.Singleline)
                                    ' Cells fill columns left to right. A row with more <td> cells
                                    ' than columns makes myRow(Cellcount) throw, and the Catch
                                    ' reports it.
                                    For Each cellMatch As Match In CellsMatch

                                        'Assigning the Datarow Item value
                                        Dim strData As Object = cellMatch.Groups(1).Value

                                        If Not String.IsNullOrEmpty(strData) Then
                                            ' Only the exact text "<Br/>" is removed; any other
                                            ' markup inside a cell stays in the value.
                                            strData = strData.Replace("<Br/>", "")
                                        End If

                                        myRow(Cellcount) = strData
                                        Cellcount = Cellcount + 1
                                    Next
                                    Reportdatatable.Rows.Add(myRow)
                                End If

                                RowIndex = RowIndex + 1
                            Next RowCount
                        End If

                    End If

                End If

                'Collumn names added
                If Reportdatatable IsNot Nothing Then
                    ' Column names are taken from the finished table, so generated names such as
                    ' "Column 1" are what CompareReports compares against the other report.
                    If Reportdatatable.Columns.Count > 0 Then
                        columnNameList = New List(Of String)()
                        For Each myColumn As DataColumn In Reportdatatable.Columns
                            columnNameList.Add(myColumn.ColumnName.ToString())
                        Next
                    End If
                End If

                If columnNameList IsNot Nothing Then
                    Columnslist = columnNameList.ToArray()
                End If

                'returning the datatable
                Return Reportdatatable

            Catch ex As Exception
                Dim strErrorMsg As String = String.Format(String.Format("Error occurred while processing '{0}' report for comparison. {1}", Path.GetFileName(Filepath), ex.Message))
                Me.Invoke(Function() MessageBox.Show(strErrorMsg, Pelvera.CompareReports.mGlob.ProductShortName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation))
                Pelvera.CompareReports.mGlob.WriteToLog(MODULE_NAME, "ConvertHTMLToDatatable", String.Format("Error occurred while processing '{0}' report for comparison. {1}", Path.GetFileName(Filepath), ex.Message), 0)
                strErrorMsg = ""
            Finally
                StrFile = String.Empty : strErrorText = ""

                If myRow IsNot Nothing Then
                    myRow = Nothing
                End If

                If columnNameList IsNot Nothing Then
                    columnNameList = Nothing
                End If
            End Try
        End Function

        'Reorder the table columns
        Public Shared Sub ReorderTable(ByRef TargetTable As DataTable, ByVal ParamArray [columns]() As String)

            If [columns].Length <> TargetTable.Columns.Count Then
                Throw New ArgumentException("Target Column Count must be equal to Source Table Column Count")
            Else
                For ColumnsCount As Integer = 0 To [columns].Length - 1
                    TargetTable.Columns([columns](ColumnsCount)).SetOrdinal(ColumnsCount)
                Next
            End If
        End Sub

        'Updating the datatype of the datatables if the datatype is not the same
        Private Shared Sub UpdateDataTypeinTables(ByRef BasdataTable As DataTable, ByRef ComparedataTable As DataTable)

            Dim ImportBasTable As New DataTable, ImportTargetTable As New DataTable
            Dim DatatypeDiff As Boolean

            Try
                'Clone the original table
                ImportBasTable = BasdataTable.Clone()
                ImportTargetTable = ComparedataTable.Clone()

                For ColumnsCount = 0 To BasdataTable.Columns.Count - 1
                    'If the datatype of the collumns does not match then we set the both tables coullumns datatype as string
                    If BasdataTable.Columns(ColumnsCount).DataType Is ComparedataTable.Columns(ColumnsCount).DataType Then
                        ImportBasTable.Columns(ColumnsCount).DataType = BasdataTable.Columns(ColumnsCount).DataType
                        ImportTargetTable.Columns(ColumnsCount).DataType = ComparedataTable.Columns(ColumnsCount).DataType
                    Else
                        DatatypeDiff = True
                        'Setting up the both tables datatype as string
                        ImportBasTable.Columns(ColumnsCount).DataType = Type.GetType("System.String")
                        ImportTargetTable.Columns(ColumnsCount).DataType = Type.GetType("System.String")
                    End If
                Next

                'Importing the values to the both table with updated datatype for the compare
                If DatatypeDiff Then
                    For Each objRow As DataRow In BasdataTable.Rows
                        ImportBasTable.ImportRow(objRow)
                    Next objRow

                    ImportBasTable.AcceptChanges()

                    For Each objRow As DataRow In ComparedataTable.Rows
                        ImportTargetTable.ImportRow(objRow)
                    Next objRow

                    ImportTargetTable.AcceptChanges()


                    ' Copy gives independent tables, so the clones can be disposed in the Finally
                    ' without affecting what the caller now holds.
                    BasdataTable = New DataTable("Base_Table")
                    BasdataTable = ImportBasTable.Copy : BasdataTable.AcceptChanges()

                    ComparedataTable = New DataTable("Target_Table")
                    ComparedataTable = ImportTargetTable.Copy : ComparedataTable.AcceptChanges()
                End If
            Catch ex As Exception
                ' A failure is only logged. The caller then continues with whatever tables the
                ' ByRef parameters hold at that point.
                Pelvera.CompareReports.mGlob.WriteToLog(MODULE_NAME, "UpdateDataTypeinTables", ex.Message, 0)
            Finally
                If ImportBasTable IsNot Nothing Then
                    ImportBasTable.Dispose() : ImportBasTable = Nothing
                End If
                If ImportTargetTable IsNot Nothing Then
                    ImportTargetTable.Dispose() : ImportTargetTable = Nothing
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Signature shared by OnCollectChangeEventHandler1, m_OnCollectChange and the progress
        ''' callback handed to ReportComparer.
        ''' </summary>
        Public Delegate Sub CollectionChangeHandler(ByVal messageTitle As String)

        Public Delegate Sub CancelClickedHandler()

        ''' <summary>
        ''' Signature shared by OnExceptionOccuredEventHandler1 and the exception callback handed to
        ''' ReportComparer.
        ''' </summary>
        Public Delegate Sub ExceptionHandler(ByVal messageTitle As String)

    End Class
End Namespace
