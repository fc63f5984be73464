' Builds one HTML report file in stages, reopening the file for each stage. StartReportProcessing
' creates or overwrites the file with the head, styles, product banner and a label/value table
' drawn from ReportHeaders, then leaves the data table and its first row open. Each Append method
' reopens the file in append mode, writes the column headers once, then writes one table row per
' record. EndReportProcessing closes the table and the document, adding a notice when no rows were
' written. The instance fields IsReportInitialized, DataAvailable, IsCommentsColumnAdded,
' EvalCounter and EvalLimiter carry state between these calls. The calls therefore have to run as
' Start, then any number of Appends, then End, and errors are logged through mGlob.WriteToLog
' rather than rethrown.
Imports System.Data
Imports System.IO
Imports System.Text
Imports System.Data.SqlClient
Imports System.Windows.Forms


Public Class CustomHTMLExport

    Public Property ReportName() As String
    Public Property Productname() As String
    Public Property ProductVersion() As String
    Public Property InputFileName() As String
    ''' <summary>
    ''' StartReportProcessing renders each entry as a label/value row. Values are angle-bracket
    ''' escaped there, but keys are written as given.
    ''' </summary>
    Public Property ReportHeaders As New Dictionary(Of String, String)
    ''' <summary>
    ''' Defaults to True, so rows are capped at mGlob.EVAL_RECORD_COUNT unless a caller sets it to
    ''' False before appending.
    ''' </summary>
    Public Property IsEval As Boolean = True

    ''' <summary>
    ''' Set by the first row written in any Append call. EndReportProcessing reads it to decide
    ''' whether to write the "No data is available" notice.
    ''' </summary>
    Private Property DataAvailable() As Boolean
    ''' <summary>
    ''' Makes sure only the first Append call writes the Th header cells and closes the header row
    ''' that StartReportProcessing left open. Later calls add body rows only.
    ''' </summary>
    Private Property IsReportInitialized() As Boolean
    Private Property IsRecordSetAdded() As Boolean
    ''' <summary>
    ''' Remembers that a "Highlight Comments" header was written. Later data-reader calls then keep
    ''' emitting a matching extra cell in each row.
    ''' </summary>
    Private Property IsCommentsColumnAdded() As Boolean
    ''' <summary>
    ''' Counts rows across all Append calls on this instance, so the evaluation cap applies to the
    ''' whole report and not to each call separately.
    ''' </summary>
    Private Property EvalCounter() As Long = 0
    Private Property EvalLimiter() As Boolean = False
    ''' <summary>
    ''' Reopened by every public method. Each method closes it on its success path.
    ''' </summary>
    Private Property HTMLWriter As StreamWriter
    Private sCheckStr As String = "Pelvera.ReportServices - CustomHTMLExport"
    ''' <summary>
    ''' Dictionary.Add throws on a duplicate or null key. That throw is caught and logged, so the
    ''' first value for a key is kept and the call does not fail.
    ''' </summary>
    Public Sub AddReportHeader(ByVal HeaderName As String, ByVal HeaderValue As String)
        Try
            ReportHeaders.Add(HeaderName, HeaderValue)
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, sCheckStr, "AddReportHeader")
        End Try
    End Sub
    ''' <summary>
    ''' Streams an OleDb reader into table rows. Headers supplies both the header text and the
    ''' reader column names looked up for each cell. With highlighting on, a non-null
    ''' ItemstoHighlightwithColor selects colour-by-key mode. Otherwise the three item, permission
    ''' and account lists are checked and matching rows are shown in red.
    ''' </summary>
    Public Sub AppendDatareaderforMDB(ByVal dataReader As OleDb.OleDbDataReader, ByVal Headers As List(Of String), Optional ByVal IsHighlightNeeded As Boolean = False, Optional ByVal ItemstoHighlightwithColor As Dictionary(Of String, String) = Nothing, Optional ByVal Columnkey As String = "", Optional ByVal ItemstoHiglight As List(Of String) = Nothing, Optional ByVal PermissionstoHighlight As List(Of String) = Nothing, Optional ByVal AccounttoHighlight As List(Of String) = Nothing)
        Dim sTempStr As New StringBuilder
        Dim ishighlight As Boolean = False
        Dim highlightcolor As String
        Dim highlightcount As Boolean
        Dim lRecCounter As Long
        Dim IsHighlightCommentsNeeded As Boolean
        Dim highlightFlagItem As Boolean = False
        Dim highlightFlagPermission As Boolean = False
        Dim highlightFlagAccount As Boolean = False
        Dim HighlightComments As String = Nothing
        Dim listofKeys As New List(Of String)
        highlightcolor = "red"
        highlightcount = False
        Dim IsUserKey As Boolean = False
        Dim modifycount As Integer = 0
        Try
            ' Opens in append mode so that rows land after the markup written by
            ' StartReportProcessing.
            HTMLWriter = New StreamWriter(Me.InputFileName, True)
            With HTMLWriter
                If Not IsReportInitialized Then
                    IsReportInitialized = True
                    For Each HeaderTxt As String In Headers
                        If Headers.Count >= 1 Then
                            HTMLWriter.WriteLine("     <Th>" & HeaderTxt & "</Th>")
                        End If
                    Next
                    ' The comments column is added only in list mode, meaning highlighting is on
                    ' and no colour dictionary is given. It can only appear on the call that
                    ' writes the headers.
                    If IsHighlightNeeded = True And ItemstoHighlightwithColor Is Nothing Then
                        HTMLWriter.WriteLine("  <Th>Highlight Comments </Th>")
                        IsHighlightCommentsNeeded = True
                        IsCommentsColumnAdded = True
                    End If
                    HTMLWriter.WriteLine("    </Tr>")
                End If
                ' Copies the flag from the field so that a call after the first still writes the
                ' comments cell whenever an earlier call added that header. This keeps cell counts
                ' aligned with the header row.
                IsHighlightCommentsNeeded = IsCommentsColumnAdded
                ' Copies the dictionary keys into a list once per call. Each key is then tested
                ' against every column of every row.
                If IsHighlightNeeded = True And Not IsNothing(ItemstoHighlightwithColor) Then
                    For Each key In ItemstoHighlightwithColor.Keys
                        listofKeys.Add(key)
                    Next
                End If
                While dataReader.Read
                    If Not DataAvailable Then
                        DataAvailable = True
                    End If
                    .WriteLine("    <Tr Class='Tr'>")
                    ' First pass over the row: finds whether any column triggers highlighting. The
                    ' first matching column and key decide the style for the whole row, because
                    ' both loops exit on that match.
                    For Each ColumnName As String In Headers
                        ishighlight = False
                        highlightcount = False
                        If IsHighlightNeeded = True AndAlso Not IsNothing(ItemstoHighlightwithColor) Then
                            For Each keyValue As String In listofKeys
                                If mGlob.IsListContaningValue(dataReader.Item(ColumnName).ToString(), keyValue, ColumnName, Columnkey, IsUserKey) Then
                                    highlightcount = True
                                    ' Matches on the "Modified" key count up in modifycount, which
                                    ' lives for this whole call. Because a row exits after its
                                    ' first match, there is at most one increment per row. Matches
                                    ' 1 and 2 use the dictionary colour, match 3 uses Black, and
                                    ' match 4 uses Black and resets the count. Match 5 therefore
                                    ' starts the cycle again with the dictionary colour.
                                    If String.Equals("Modified", keyValue, StringComparison.InvariantCultureIgnoreCase) Then
                                        modifycount = modifycount + 1
                                        If modifycount = 3 Then
                                            highlightcolor = "Black"
                                            Exit For
                                        ElseIf modifycount = 4 Then
                                            highlightcolor = "Black"
                                            modifycount = 0
                                            Exit For
                                        End If
                                        highlightcolor = ItemstoHighlightwithColor.Item(keyValue)
                                        Exit For
                                    Else
                                        highlightcolor = ItemstoHighlightwithColor.Item(keyValue)
                                        Exit For
                                    End If
                                End If
                            Next
                            ' Leaves the column scan once a key has matched, so highlightcolor
                            ' keeps the colour of that first match.
                            If highlightcount Then Exit For
                        Else
                            ' Or, unlike OrElse, evaluates all three mGlob checks for the column,
                            ' so each check runs even when an earlier one has already matched. A
                            ' hit sets ishighlight and stops the column scan.
                            If IsHighlightNeeded = True _
                                AndAlso _
                                (mGlob.IsListContaningItem(dataReader.Item(ColumnName).ToString(), ItemstoHiglight, ColumnName, highlightFlagItem) _
                                Or mGlob.IsListContaningPermissioons(dataReader.Item(ColumnName).ToString(), PermissionstoHighlight, ColumnName, highlightFlagPermission) _
                                Or mGlob.IsListContaningselectedAccounts(dataReader.Item(ColumnName).ToString(), AccounttoHighlight, ColumnName, highlightFlagAccount)) Then ishighlight = True : Exit For

                        End If

                    Next
                    ' Second pass writes the cells. The highlight decision from the first pass
                    ' applies to every cell in the row, not only to the column that matched.
                    For Each Coln As String In Headers
                        If Headers.Count >= 1 Then
                            If IsDBNull(dataReader.Item(Coln).ToString()) Then
                                sTempStr.Append(Replace(Replace(Replace("", "<", "&lt;"), ">", "&gt;"), vbCrLf, "<Br/>"))
                                If sTempStr.ToString() = "" Then sTempStr.Append("&nbsp;")
                                .WriteLine("     <Td >" & sTempStr.ToString() & "</Td>")
                            Else
                                ' Escapes angle brackets and turns CRLF into line breaks. For
                                ' example, "a<b" + CRLF + "c" becomes "a&lt;b<Br/>c".
                                sTempStr.Append(Replace(Replace(Replace(dataReader.Item(Coln).ToString(), "<", "&lt;"), ">", "&gt;"), vbCrLf, "<Br/>"))
                                ' An empty value becomes &nbsp; so the cell still renders with its
                                ' height and border.
                                If sTempStr.ToString() = "" Then sTempStr.Append("&nbsp;")
                                ' List-mode highlighting always uses red. Colour-dictionary mode
                                ' uses the colour chosen in the first pass.
                                If ishighlight = True Then
                                    .WriteLine("     <Td> <font color=red>" & sTempStr.ToString() & "</font></Td>")
                                ElseIf highlightcount = True Then
                                    .WriteLine("     <Td> <font color=" & highlightcolor & ">" & sTempStr.ToString() & "</font></Td>")
                                Else
                                    .WriteLine("     <Td>" & sTempStr.ToString() & "</Td>")
                                End If

                            End If
                        End If
                        ' Clears the builder after each cell so values do not run together.
                        sTempStr.Length = 0
                    Next
                    ' The extra cell mirrors the comments header. In a highlighted row it holds
                    ' the text from mGlob.GetHighlightcomments, which is written only when that
                    ' text is non-empty. Other rows get a blank cell.
                    If IsHighlightCommentsNeeded = True Then
                        If ishighlight = True Then
                            HighlightComments = mGlob.GetHighlightcomments(highlightFlagItem, highlightFlagPermission, highlightFlagAccount)
                            If Not String.IsNullOrEmpty(HighlightComments) Then
                                .WriteLine("     <Td> <font color=red>" & HighlightComments.ToString() & "</font></Td>")
                            End If
                        Else
                            .WriteLine("     <Td> </Td>")
                        End If
                    End If
                    .WriteLine("    </Tr>")
                    lRecCounter += 1L
                    ' The cap counts rows across calls. For example, with a cap of 50 and 48 rows
                    ' already written by earlier calls, this call writes two rows and then sets
                    ' EvalLimiter and stops reading.
                    If IsEval Then
                        EvalCounter += 1L
                        If EvalCounter >= mGlob.EVAL_RECORD_COUNT Then EvalLimiter = True : Exit While
                    End If
                    sTempStr.Length = 0
                End While
            End With
            ' Flush and Close are needed so the next stage can reopen the same file for appending.
            HTMLWriter.Flush()
            HTMLWriter.Close()
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, sCheckStr, "AppendDataReaderforMDB")
            ' Closes the writer on failure so the file is released for later calls. Rows buffered
            ' before the error are still written out by Close.
            If HTMLWriter IsNot Nothing Then HTMLWriter.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Same logic as AppendDatareaderforMDB but for a SqlDataReader. Here the comments flag is
    ''' synced from the field before the Try block rather than after the header step.
    ''' </summary>
    Public Sub AppendDatareaderforSQL(ByVal dataReader As SqlDataReader, ByVal Headers As List(Of String), Optional ByVal IsHighlightNeeded As Boolean = False, Optional ByVal ItemstoHighlightwithColor As Dictionary(Of String, String) = Nothing, Optional ByVal Columnkey As String = "", Optional ByVal ItemstoHiglight As List(Of String) = Nothing, Optional ByVal PermissionstoHighlight As List(Of String) = Nothing, Optional ByVal AccounttoHighlight As List(Of String) = Nothing)
        Dim sTempStr As New StringBuilder
        Dim ishighlight As Boolean = False
        Dim highlightcolor As String
        Dim highlightcount As Boolean
        Dim lRecCounter As Long
        Dim IsHighlightCommentsNeeded As Boolean
        Dim highlightFlagItem As Boolean = False
        Dim highlightFlagPermission As Boolean = False
        Dim highlightFlagAccount As Boolean = False
        Dim HighlightComments As String = Nothing
        Dim listofKeys As New List(Of String)
        highlightcolor = "red"
        highlightcount = False
        Dim IsUserKey As Boolean = False
        Dim modifycount As Integer = 0
        ' When this call writes the headers and adds the comments column, the local flag is set
        ' again below, so both orders end with the column in use.
        IsHighlightCommentsNeeded = IsCommentsColumnAdded
        Try
            HTMLWriter = New StreamWriter(Me.InputFileName, True)
            With HTMLWriter
                If Not IsReportInitialized Then
                    IsReportInitialized = True
                    For Each HeaderTxt As String In Headers
                        If Headers.Count >= 1 Then
                            HTMLWriter.WriteLine("     <Th>" & HeaderTxt & "</Th>")
                        End If
                    Next
                    If IsHighlightNeeded = True And ItemstoHighlightwithColor Is Nothing Then
                        HTMLWriter.WriteLine("  <Th>Highlight Comments </Th>")
                        IsHighlightCommentsNeeded = True
                        IsCommentsColumnAdded = True
                    End If
                    HTMLWriter.WriteLine("    </Tr>")


                End If
                ' Builds the key list once per call for colour-dictionary mode, as in the OleDb
                ' version.
                If IsHighlightNeeded = True And Not IsNothing(ItemstoHighlightwithColor) Then
                    For Each key In ItemstoHighlightwithColor.Keys
                        listofKeys.Add(key)
                    Next

                End If
                While dataReader.Read
                    If Not DataAvailable Then
                        DataAvailable = True
                    End If
                    .WriteLine("    <Tr Class='Tr'>")
                    For Each ColumnName As String In Headers
                        ishighlight = False
                        highlightcount = False
                        If IsHighlightNeeded = True AndAlso Not IsNothing(ItemstoHighlightwithColor) Then
                            For Each keyValue As String In listofKeys
                                If mGlob.IsListContaningValue(dataReader.Item(ColumnName).ToString(), keyValue, ColumnName, Columnkey, IsUserKey) Then
                                    highlightcount = True
                                    ' Same four-step cycle as the OleDb version: colour, colour,
                                    ' Black, Black, then back to the dictionary colour on the
                                    ' fifth "Modified" match in this call.
                                    If String.Equals("Modified", keyValue, StringComparison.InvariantCultureIgnoreCase) Then
                                        modifycount = modifycount + 1
                                        If modifycount = 3 Then
                                            highlightcolor = "Black"
                                            Exit For
                                        ElseIf modifycount = 4 Then
                                            highlightcolor = "Black"
                                            modifycount = 0
                                            Exit For
                                        End If
                                        highlightcolor = ItemstoHighlightwithColor.Item(keyValue)
                                        Exit For
                                    Else
                                        highlightcolor = ItemstoHighlightwithColor.Item(keyValue)
                                        Exit For
                                    End If
                                End If
                            Next
                            If highlightcount Then Exit For
                        Else
                            If IsHighlightNeeded = True _
                                AndAlso (mGlob.IsListContaningItem(dataReader.Item(ColumnName).ToString(), ItemstoHiglight, ColumnName, highlightFlagItem) _
                                Or mGlob.IsListContaningPermissioons(dataReader.Item(ColumnName).ToString(), PermissionstoHighlight, ColumnName, highlightFlagPermission) _
                                Or mGlob.IsListContaningselectedAccounts(dataReader.Item(ColumnName).ToString(), AccounttoHighlight, ColumnName, highlightFlagAccount)) Then ishighlight = True : Exit For
                        End If

                    Next
                    ' Writes the row's cells using the decision from the scan above. Each value
                    ' has <, > and CRLF turned into entities or line breaks.
                    For Each Coln As String In Headers
                        If Headers.Count >= 1 Then
                            If IsDBNull(dataReader.Item(Coln).ToString()) Then
                                sTempStr.Append(Replace(Replace(Replace("", "<", "&lt;"), ">", "&gt;"), vbCrLf, "<Br/>"))
                                If sTempStr.ToString() = "" Then sTempStr.Append("&nbsp;")
                                .WriteLine("     <Td >" & sTempStr.ToString() & "</Td>")
                            Else
                                sTempStr.Append(Replace(Replace(Replace(dataReader.Item(Coln).ToString(), "<", "&lt;"), ">", "&gt;"), vbCrLf, "<Br/>"))
                                If sTempStr.ToString() = "" Then sTempStr.Append("&nbsp;")
                                If ishighlight = True Then
                                    .WriteLine("     <Td> <font color=red>" & sTempStr.ToString() & "</font></Td>")
                                ElseIf highlightcount = True Then
                                    .WriteLine("     <Td> <font color=" & highlightcolor & ">" & sTempStr.ToString() & "</font></Td>")
                                Else
                                    .WriteLine("     <Td>" & sTempStr.ToString() & "</Td>")
                                End If

                            End If
                        End If
                        sTempStr.Length = 0
                    Next

                    ' Keeps the row's cell count in step with the optional "Highlight Comments"
                    ' header.
                    If IsHighlightCommentsNeeded = True Then
                        If ishighlight = True Then
                            HighlightComments = mGlob.GetHighlightcomments(highlightFlagItem, highlightFlagPermission, highlightFlagAccount)
                            If Not String.IsNullOrEmpty(HighlightComments) Then
                                .WriteLine("     <Td> <font color=red>" & HighlightComments.ToString() & "</font></Td>")
                            End If
                        Else
                            .WriteLine("     <Td> </Td>")
                        End If
                    End If
                    .WriteLine("    </Tr>")

                    lRecCounter += 1L
                    If IsEval Then
                        EvalCounter += 1L
                        ' Stops reading once the shared evaluation count reaches
                        ' mGlob.EVAL_RECORD_COUNT. The limit flag is set for later calls to see.
                        If EvalCounter >= mGlob.EVAL_RECORD_COUNT Then EvalLimiter = True : Exit While
                    End If
                    sTempStr.Length = 0

                End While
            End With
            HTMLWriter.Flush()
            HTMLWriter.Close()
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, sCheckStr, "AppendDataReaderforSql")
            If HTMLWriter IsNot Nothing Then HTMLWriter.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Finishes the document by appending closing tags. Run it after the last Append, because
    ''' nothing is written to the file after it.
    ''' </summary>
    Public Sub EndReportProcessing()
        Try
            HTMLWriter = New StreamWriter(Me.InputFileName, True)
            With HTMLWriter
                ' No Append call wrote a row, so the empty data table is closed and a red notice
                ' is placed under it before the usual closing markup.
                If Not DataAvailable Then
                    .WriteLine("   </Table>")
                    .WriteLine("   <Br/>")
                    .WriteLine("   <Font Color='Red'>No data is available</Font><Br><Br>")
                End If
                .WriteLine("   </Table>")
                .WriteLine("   <Br/>")
                ' Footer line. It is written whether or not any data was found.
                .WriteLine("   <Br/><Font style='width:100%;background-color:#ffeee0;text-align:center'>End of report</Font>")
                .WriteLine(" </Body>")
                .WriteLine("</Html>")

            End With
            HTMLWriter.Flush()
            HTMLWriter.Close()
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, sCheckStr, "EndReportProcessing")
        End Try
    End Sub
    ''' <summary>
    ''' Opens with append set to False, so an existing file at InputFileName is truncated and the
    ''' report always starts fresh. Call this before any Append.
    ''' </summary>
    Public Sub StartReportProcessing()
        Try
            HTMLWriter = New StreamWriter(Me.InputFileName, False)
            With HTMLWriter
                .WriteLine("<Html>")
                .WriteLine(" <Head>")
                .WriteLine("  <Title>" & Me.ReportName & "</Title>")
                .WriteLine(" </Head>")
                .WriteLine("  <Style>")
                .WriteLine("  <!--")
                .WriteLine("  HR     {Height:1Px;Width:100%;}")
                .WriteLine("  Table  {Width:100%;Border-Collapse:Collapse;Border:1px Outset}")
                .WriteLine("  TH     {background-color:#d4d0c8;Border:1Px Outset}")
                .WriteLine("  TR     {Text-Align:Left;Vertical-Align:Top;Font-Size:14;Font-Weight:regular}")
                .WriteLine("  TD     {Border-Right:1Px Solid;;Vertical-Align:Top;Font-Size:16;}")
                .WriteLine("  .TableNone {Width:100%;Border:0Px}")
                .WriteLine("  .TableInfo {Width:0%;Border:0Px}")
                .WriteLine("  .TdNone {Border:0Px}")
                .WriteLine("  .Tr0    {BackGround-Color:#FFFFFF}")
                .WriteLine("  .Tr1    {BackGround-Color:#EEEEEE}")
                .WriteLine("  -->")
                .WriteLine("  </Style>")
                .WriteLine(" <Body>")

                .WriteLine("  <Table Class='TableNone'Border='1'>")
                .WriteLine("    <Tr>")
                ' Banner row: the product name and version on the left, and the generation time on
                ' the right.
                .WriteLine("    <Td Class='TdNone'><Font Size='4'><B>" & Me.Productname & " v" & Me.ProductVersion & "</B></Font></Td>")
                ' Date.Now is concatenated as a string, so it uses the current culture's date and
                ' time format.
                .WriteLine("    <Td Class='TdNone' Align='Right'>" & Date.Now() & "</Td>")
                .WriteLine("    </Tr>")
                .WriteLine("    <Tr><Td Class='TdNone' Colspan='3'><Hr/></Td></Tr>")
                .WriteLine("    <Tr>")
                .WriteLine("    <Td Class='TdNone' ColSpan='3'>")
                .WriteLine("    <Table Border='1' Class='TableInfo'>")
                .WriteLine("    </Tr>")

                Dim ln As Integer = 0
                ' Writes one label/value row per ReportHeaders entry. When there are more than
                ' three entries, a horizontal rule and a new info table start before the 6th and
                ' 8th entries (ln 5 and 7). For example, eight entries produce groups of 5, 2 and
                ' 1.
                For Each sTempStr As String In Me.ReportHeaders.Keys
                    If Me.ReportHeaders.Keys.Count > 3 Then
                        If (ln = 5 Or ln = 7) Then
                            .WriteLine("  <Table Class='TableNone'>")
                            .WriteLine("   <Tr><Td Class='TdNone' Colspan='2'><Hr/></Td></Tr>")
                            .WriteLine("  </Table>")
                            .WriteLine("    <Tr>")
                            .WriteLine("    <Td Class='TdNone' ColSpan='3'>")
                            .WriteLine("    <Table Border='1' Class='TableInfo'>")
                            .WriteLine("    </Tr>")
                        End If
                    End If
                    Dim sTempStr2 As String = String.Empty
                    ' TryGetValue is given a key taken from the same dictionary, so it fills
                    ' sTempStr2 with that key's value.
                    Me.ReportHeaders.TryGetValue(sTempStr, sTempStr2)
                    .WriteLine("    <Tr>")
                    .WriteLine("    <Td Class='TdNone' VAlign='Top'><B>" & sTempStr & ":&nbsp;</B></Td>")
                    ' Only the value is escaped. Markup in a key name would pass into the page
                    ' unchanged.
                    .WriteLine("    <Td Class='TdNone'>" & sTempStr2.Replace("<", "&lt;").Replace(">", "&gt;") & "</Td>")
                    .WriteLine("    </Tr>")
                    ln = ln + 1

                Next
                .WriteLine("    </Table>")
                .WriteLine("    </Td>")
                .WriteLine("    </Table>")
                .WriteLine("   <Br>")


                ' Opens the data table and its header row and leaves them open. The first Append
                ' call fills in the Th cells and writes the closing </Tr>.
                .WriteLine("   <Table>")
                .WriteLine("    <Tr>")


            End With
            ' Close flushes the buffered markup to disk before the next stage reopens the file.
            HTMLWriter.Close()
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, sCheckStr, "StartReportProcessing")
        End Try
    End Sub
    ''' <summary>
    ''' Appends the rows of a DataGridView, using each column's HeaderText as the header when this
    ''' is the first Append call. There is no highlighting and no comments cell.
    ''' </summary>
    Public Sub AppendDataFromGridView(ByRef objRecords As System.Windows.Forms.DataGridView)
        Dim lRecCounter As Long
        Dim sTempStr As New System.Text.StringBuilder
        Dim HeaderColumn As System.Windows.Forms.DataGridViewColumn
        Dim DataColumn As System.Windows.Forms.DataGridViewRow
        Dim iCounter As Integer
        Try
            HTMLWriter = New System.IO.StreamWriter(Me.InputFileName, True)
            With HTMLWriter
                If Not IsReportInitialized Then
                    IsReportInitialized = True
                    ' Iterates the grid's columns in collection order, so header order matches the
                    ' cell index order used below.
                    For Each HeaderColumn In objRecords.Columns
                        If objRecords.Columns.Count >= 1 Then
                            HTMLWriter.WriteLine("     <Th>" & HeaderColumn.HeaderText & "</Th>")
                        End If
                    Next HeaderColumn
                    HTMLWriter.WriteLine("    </Tr>")
                End If
                ' Checks EvalLimiter before each row. Once any earlier call or row has reached the
                ' cap, the remaining rows are skipped without output.
                For Each DataColumn In objRecords.Rows
                    If Not EvalLimiter Then
                        If Not DataAvailable Then
                            DataAvailable = True
                        End If
                        .WriteLine("    <Tr Class='Tr'>")
                        ' Cells are read by index, from 0 to the column count minus 1, to line up
                        ' with the header cells written in column order.
                        For iCounter = 0 To objRecords.Columns.Count - 1
                            If objRecords.Columns.Count >= 1 Then
                                ' A DBNull or Nothing cell value is written as &nbsp; so empty
                                ' cells keep their shape.
                                If IsDBNull(DataColumn.Cells(iCounter).Value) OrElse DataColumn.Cells(iCounter).Value Is Nothing Then
                                    sTempStr.Append(Replace(Replace(Replace("", "<", "&lt;"), ">", "&gt;"), vbCrLf, "<Br/>"))
                                    If sTempStr.ToString() = "" Then sTempStr.Append("&nbsp;")
                                    .WriteLine("     <Td>" & sTempStr.ToString() & "</Td>")
                                Else
                                    ' Cell text has angle brackets escaped and CRLF turned into
                                    ' <Br/>, the same as in the data-reader methods.
                                    sTempStr.Append(Replace(Replace(Replace(DataColumn.Cells(iCounter).Value.ToString, "<", "&lt;"), ">", "&gt;"), vbCrLf, "<Br/>"))
                                    If sTempStr.ToString() = "" Then sTempStr.Append("&nbsp;")
                                    .WriteLine("     <Td>" & sTempStr.ToString() & "</Td>")
                                End If

                            End If
                            sTempStr.Length = 0
                        Next iCounter
                        .WriteLine("    </Tr>")
                        lRecCounter += 1L
                        If IsEval Then
                            EvalCounter += 1L
                            ' Exit For ends the row loop as soon as the cap is hit, so no further
                            ' rows are visited in this call.
                            If EvalCounter >= mGlob.EVAL_RECORD_COUNT Then EvalLimiter = True : Exit For
                        End If
                        sTempStr.Length = 0
                    End If
                Next DataColumn
            End With
            HTMLWriter.Flush()
            HTMLWriter.Close()
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, sCheckStr, "AppendDataFromGridView")
        End Try
    End Sub

    ''' <summary>
    ''' Appends the rows of a DataTable in the same way as the grid version. Header text comes from
    ''' each DataColumn.ColumnName, and cells are read by ordinal.
    ''' </summary>
    Public Sub AppendDataFromDataTable(ByRef objRecords As System.Data.DataTable)
        Dim lRecCounter As Long
        Dim sTempStr As New System.Text.StringBuilder
        Dim HeaderColumn As System.Data.DataColumn
        Dim DataColumn As System.Data.DataRow
        Dim iCounter As Integer
        Try
            HTMLWriter = New System.IO.StreamWriter(Me.InputFileName, True)
            With HTMLWriter
                If Not IsReportInitialized Then
                    IsReportInitialized = True
                    For Each HeaderColumn In objRecords.Columns
                        If objRecords.Columns.Count >= 1 Then
                            HTMLWriter.WriteLine("     <Th>" & HeaderColumn.ColumnName & "</Th>")
                        End If
                    Next HeaderColumn
                    HTMLWriter.WriteLine("    </Tr>")
                End If
                ' Each DataRow is written only while EvalLimiter is False. This flag is shared
                ' with every other Append method on this instance.
                For Each DataColumn In objRecords.Rows
                    If Not EvalLimiter Then
                        If Not DataAvailable Then
                            DataAvailable = True
                        End If
                        .WriteLine("    <Tr Class='Tr'>")
                        For iCounter = 0 To objRecords.Columns.Count - 1
                            If objRecords.Columns.Count >= 1 Then
                                ' DBNull fields become &nbsp;. Other values go through ToString,
                                ' then angle-bracket and CRLF escaping.
                                If IsDBNull(DataColumn(iCounter)) Then
                                    sTempStr.Append(Replace(Replace(Replace("", "<", "&lt;"), ">", "&gt;"), vbCrLf, "<Br/>"))
                                    If sTempStr.ToString() = "" Then sTempStr.Append("&nbsp;")
                                    .WriteLine("     <Td>" & sTempStr.ToString() & "</Td>")
                                Else
                                    sTempStr.Append(Replace(Replace(Replace(DataColumn(iCounter).ToString, "<", "&lt;"), ">", "&gt;"), vbCrLf, "<Br/>"))
                                    If sTempStr.ToString() = "" Then sTempStr.Append("&nbsp;")
                                    .WriteLine("     <Td>" & sTempStr.ToString() & "</Td>")
                                End If

                            End If
                            sTempStr.Length = 0
                        Next iCounter
                        .WriteLine("    </Tr>")
                        lRecCounter += 1L
                        If IsEval Then
                            EvalCounter += 1L
                            ' The count includes rows written by earlier Append calls, so this
                            ' table may be cut short or skipped entirely.
                            If EvalCounter >= mGlob.EVAL_RECORD_COUNT Then EvalLimiter = True : Exit For
                        End If
                        sTempStr.Length = 0
                    End If
                Next DataColumn
            End With
            HTMLWriter.Flush()
            HTMLWriter.Close()
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, sCheckStr, "AppendDataFromGridView")
        End Try
    End Sub

End Class
