Option Strict Off
Option Explicit On

Imports System.Data.OleDb

Namespace Reporting
Partial Module ReportFunctions

#Region "D_Functions"

    'Purpose:     This function opens a oledb connection
    'Inputs:      DataSource - full path of the Access database
    'Outputs:     dbConnection - the opened connection
    'Returns:     Boolean
    'Calls:       None

    Public Function OpenOLEDBConnection(ByRef dbConnection As OleDbConnection, ByVal DataSource As String) As Boolean

        ' Returns False on any failure. If Open throws, dbConnection still holds the new, unopened
        ' connection. On success the caller owns the open connection and must close it.
        OpenOLEDBConnection = False

        Try

            ' Uses the Jet 4.0 OLE DB provider, with the database path placed unquoted into the
            ' connection string.
            dbConnection = New OleDbConnection("Provider = Microsoft.jet.oledb.4.0; data source = " & DataSource)
            dbConnection.Open()
            OpenOLEDBConnection = True

        Catch objException As Exception

            OpenOLEDBConnection = False

        End Try


    End Function

    'Purpose:     Paints a cell of the given column so that equal values in consecutive rows look merged
    'Inputs:      None
    'Outputs:     None
    'Returns:     Nothing
    'Calls:       Nothing
    'Assumptions: Nothing

    Public Sub MergeSelectedRow(ByVal DGridView As DataGridView, ByVal ColumnIndex As Integer, ByVal e As DataGridViewCellPaintingEventArgs)

        ' Any exception while painting moves on to the next statement instead of escaping the
        ' paint handler, so a failed lookup skips one drawing step rather than the whole cell.
        On Error Resume Next

        ' Only the chosen column is custom painted; row -1 is the header row and keeps its default
        ' painting.
        If e.ColumnIndex <> ColumnIndex OrElse e.RowIndex = -1 Then
            Return
        End If

        Using gridBrush As Brush = New SolidBrush(DGridView.GridColor), backColorBrush As Brush = New SolidBrush(e.CellStyle.BackColor)

            Using gridLinePen As Pen = New Pen(gridBrush)

                ' Erase the cell.
                e.Graphics.FillRectangle(backColorBrush, e.CellBounds)

                ' Draw the bottom grid border if the next row holds a different value.
                If e.RowIndex < DGridView.Rows.Count - 1 AndAlso
                    DGridView.Rows(e.RowIndex + 1).Cells(ColumnIndex).Value.ToString <> e.Value.ToString Then

                    e.Graphics.DrawLine(gridLinePen, e.CellBounds.Left, e.CellBounds.Bottom - 1, e.CellBounds.Right - 1, e.CellBounds.Bottom - 1)

                End If

                ' The bottom border is also drawn when any column to the left changes at the next
                ' row, so a group boundary on the left cuts through this column too.
                If e.ColumnIndex > 0 Then

                    For i As Integer = ColumnIndex - 1 To 0 Step -1

                        If e.RowIndex < DGridView.Rows.Count - 1 AndAlso e.ColumnIndex > 0 AndAlso _
                            DGridView.Rows(e.RowIndex + 1).Cells(i).Value.ToString <> DGridView.Rows(e.RowIndex).Cells(i).Value.ToString Then

                            e.Graphics.DrawLine(gridLinePen, e.CellBounds.Left, e.CellBounds.Bottom - 1, e.CellBounds.Right - 1, e.CellBounds.Bottom - 1)

                            Exit For

                        End If

                    Next

                End If

                ' Draw the right grid line.
                e.Graphics.DrawLine(gridLinePen, e.CellBounds.Right - 1, e.CellBounds.Top, e.CellBounds.Right - 1, e.CellBounds.Bottom)


                ' Draw the text content of the cell, ignoring alignment.
                If e.Value IsNot Nothing Then

                    ' Text is drawn only on the first row of a run of equal values, so a merged
                    ' block shows its value once, at the top.
                    If e.RowIndex <= 0 OrElse DGridView.Rows(e.RowIndex - 1).Cells(ColumnIndex).Value.ToString <> e.Value.ToString Then

                        'Draw the content (text) of the column specified
                        e.Graphics.DrawString(CStr(e.Value), e.CellStyle.Font, Brushes.Black, e.CellBounds.X + 2, _
                                    e.CellBounds.Y + 5, StringFormat.GenericDefault)

                    End If

                    If e.ColumnIndex > 0 AndAlso e.RowIndex <= DGridView.Rows.Count - 1 Then

                        For i As Integer = ColumnIndex - 1 To 0 Step -1

                            ' A change in any column to the left between the previous row and this
                            ' one also starts a new block, so the text is drawn again even when
                            ' this column's value repeats.
                            If e.RowIndex <= 0 OrElse DGridView.Rows(e.RowIndex - 1).Cells(i).Value.ToString <> DGridView.Rows(e.RowIndex).Cells(i).Value.ToString Then

                                ' Draw the content (text) of the column specified
                                e.Graphics.DrawString(CStr(e.Value), e.CellStyle.Font, Brushes.Black, e.CellBounds.X + 2, _
                                            e.CellBounds.Y + 5, StringFormat.GenericDefault)

                                Exit For

                            End If

                        Next

                    End If

                End If

                ' Marks the cell as painted so the grid skips its default drawing, which would
                ' otherwise restore every border and repeat the text on each row of a run.
                e.Handled = True

            End Using

        End Using

    End Sub

    'Purpose:     Set the alignment, fore color, font and height of the first cell in the last row of a grid
    'Inputs:      None
    'Outputs:     None
    'Returns:     None
    'Calls:       None

    Private Sub ApplyCellStyle(ByRef grid As DataGridView, ByRef cellAlignment As DataGridViewContentAlignment, ByRef booBold As Boolean, ByRef foreColor As Color, ByRef rowHeight As Short, Optional ByRef booUnderline As Boolean = False)

        ' Moves the grid's current cell to column 0 of the last row, which changes the selection;
        ' the grid needs at least one row, or the indexing throws.
        If Not grid Is Nothing Then


            '---- Set the selected row
            grid.CurrentCell = grid.Item(0, (grid.RowCount - 1))

            '-- set the alignment of the first cell in this row
            grid.CurrentCell.Style.Alignment = cellAlignment

            '--- set the font color
            grid.CurrentCell.Style.ForeColor = foreColor

            '-- set the font style
            grid.CurrentCell.Style.Font = New Font(Control.DefaultFont, If(booUnderline, FontStyle.Underline, FontStyle.Regular) Or If(booBold, FontStyle.Bold, FontStyle.Regular))

            '--- set the height
            If rowHeight > 0 Then

                ' A height of 0 or less leaves the row height unchanged.
                grid.Rows(grid.RowCount - 1).Height = rowHeight

            End If

        End If

    End Sub

    'Purpose:     Function that will bind the data for performing insight report operations
    'Inputs:      Name 					I/O Type   		  Description
    '			  Grd           		I		   		  Referencing DataGridView in the UI
    '             varInsightReportItemObjects IO 	      Array of the Insight Report Items
    '             strDBFullPath         I	         Full path of the database from where information is retrieved
    'Outputs:     None
    'Returns:     None
    'Calls:       None
    'Assumptions: varInsightReportItemObjects array items contain the information about the insight reports user created
    'Change List: v 1.2.277 - Support of the condition based report type in the Insight Report module
    '             v 1.2.323 - Default Insight Report integration

    Public Sub ShowInsightReport(ByRef Grd As DataGridView, ByRef varInsightReportItemObjects As Object, _
                                 ByRef strDBFullPath As String)

        Dim booCollectObject As Boolean, booBreakLoop As Boolean
        Dim intPosition As Integer = 0, intCount As Short, intStart As Short
        Dim strReportInfo As String, strData As String = Nothing
        Dim strSpace As String, strCountInfo As String, strQuery As String, strMsg As String

        ' Check database connection
        If String.IsNullOrEmpty(strDBFullPath) Then Exit Sub

        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

        ' Errors while clearing the grid are ignored so that an empty or unbound grid can still be
        ' reset.
        On Error Resume Next
        Grd.DataSource = Nothing
        Grd.Columns.Clear()
        Grd.ColumnCount = 0
        Grd.RowCount = 0

        ' From here on, errors jump to L1, which shows a message and resumes at L0, so the column
        ' sizing, cursor reset and window unlock always run.
        On Error GoTo L1

        Grd.Parent.Refresh()
        ' Freezes repainting of the parent while the grid is rebuilt row by row; it is released at
        ' L0 on both the normal and the error path.
        ReportConstants.LockWindowUpdate(Grd.Parent.Handle.ToInt32)
        Err.Clear()

        Grd.Columns.Add("description", "Description")
        Grd.Columns(0).SortMode = DataGridViewColumnSortMode.NotSortable

        If Not IsNothing(varInsightReportItemObjects) Then

            ' The loop runs from 0 through UBound inclusive, so the item array must be zero-based.
            intStart = UBound(varInsightReportItemObjects, 1)

            For intCount = 0 To intStart

                ' Get report name
                strReportInfo = varInsightReportItemObjects(intCount).ReportName

                ' Get report criteria information
                strData = varInsightReportItemObjects(intCount).ParameterInfo

                If Not String.IsNullOrEmpty(strData) Then

                    ' Add user-defined criteria to report name
                    strReportInfo &= Space(1) & strData

                End If

                ' Count-type reports get no separate name row; their name is shown inline with the
                ' count, as in "Name: 42".
                If (varInsightReportItemObjects(intCount).ReportType <> ReportConstants.InsightRepType.InsightRepTypeTotalItemsCount) _
                    And _
                    (varInsightReportItemObjects(intCount).ReportType <> ReportConstants.InsightRepType.InsightRepTypeConditionBasedItemsCount) Then

                    Grd.RowCount += 1
                    Grd.Rows(Grd.RowCount - 1).Cells(0).Value = strReportInfo

                    '-- set the properties of the first cell in this row
                    ApplyCellStyle(Grd, DataGridViewContentAlignment.TopLeft, False, System.Drawing.SystemColors.WindowText, 27, False)

                    varInsightReportItemObjects(intCount).GridRowNumber = Grd.RowCount - 1

                End If

                strQuery = varInsightReportItemObjects(intCount).ReportDisplaySQLQuery

                If Not String.IsNullOrEmpty(varInsightReportItemObjects(intCount).ReportDisplaySQLQuery) Then

                    strData = varInsightReportItemObjects(intCount).ReportID
                    ' A "~" in the ReportID selects SourceSQLQuery for the count instead of
                    ' ReportDisplaySQLQuery. When ReportDisplaySQLQuery is empty, strQuery keeps
                    ' that empty value.
                    intPosition = InStr(strData, "~")
                    strData = Nothing

                    If intPosition = 0 Then

                        ' Get count query string for the current active report
                        strQuery = varInsightReportItemObjects(intCount).ReportDisplaySQLQuery

                    Else

                        ' Get count query string for the system report
                        strQuery = varInsightReportItemObjects(intCount).SourceSQLQuery

                    End If

                End If

                ' Reset value
                strData = String.Empty
                ' Reset for each item. It is cleared only on a failed count so that the count row
                ' is skipped.
                booCollectObject = True
                booBreakLoop = False

                ' Plain report items have no count, so no query is run and no count row is added
                ' for them.
                If varInsightReportItemObjects(intCount).ReportType <> ReportConstants.InsightRepType.InsightRepTypeReportItem Then

                    strCountInfo = GetCountOfObjectsPropValFromDB(strDBFullPath, strQuery)

                    ' Save count of objects to specified variable
                    varInsightReportItemObjects(intCount).CountOfObjects = strCountInfo

                    ' A count of "-1" means the database access failed, so a status row is shown
                    ' instead of a count row.
                    If strCountInfo = "-1" Then

                        ' Collect the information considering the database access is failed
                        booCollectObject = False

                        If Not AllStatusesDone(varInsightReportItemObjects(intCount).PrimaryReportCollectionStatus) Then

                            strData = "No data available"

                            If varInsightReportItemObjects(intCount).ReportType = ReportConstants.InsightRepType.InsightRepTypeTotalItemsCount Then

                                strData = strReportInfo & ":" & Space(1) & strData

                                ' Use to break the enumeration process for total items report
                                booBreakLoop = True

                            ElseIf varInsightReportItemObjects(intCount).ReportType = ReportConstants.InsightRepType.InsightRepTypeConditionBasedItemsCount Then

                                strData = strReportInfo & ":" & Space(1) & strData

                                ' Use to break the enumeration process for condition based report
                                booBreakLoop = True

                            End If

                        Else

                            If (varInsightReportItemObjects(intCount).ReportType = ReportConstants.InsightRepType.InsightRepTypeTotalItemsCount) Then

                                strData = strReportInfo & ": No objects were enumerated"
                                ' Use to break the enumeration process for total items report
                                booBreakLoop = True

                            Else

                                If (varInsightReportItemObjects(intCount).ReportType = ReportConstants.InsightRepType.InsightRepTypeConditionBasedItemsCount) Then

                                    strData = strReportInfo & ": "
                                    ' Use to break the enumeration process for condition based report
                                    booBreakLoop = True

                                End If

                                strData &= "No data available"

                            End If

                        End If

                        Grd.RowCount += 1
                        Grd.Rows(Grd.RowCount - 1).Cells(0).Value = strData

                        ' Only count-type reports style and track this status row, because they
                        ' have no name row of their own.
                        If booBreakLoop Then

                            '-- set the properties of the first cell in this row
                            ApplyCellStyle(Grd, DataGridViewContentAlignment.TopLeft, False, System.Drawing.SystemColors.WindowText, 27, False)

                            'Added code to keep track of Row numbers.
                            'Clear raised flag
                            booBreakLoop = False
                            varInsightReportItemObjects(intCount).GridRowNumber = Grd.RowCount - 1

                        End If

                    End If

                    If booCollectObject Then

                        ' If the count query string is valid, append the total count to the report name
                        strData = strReportInfo & ":" & Space(1)

                        If (varInsightReportItemObjects(intCount).ReportType <> ReportConstants.InsightRepType.InsightRepTypeTotalItemsCount) And _
                            (varInsightReportItemObjects(intCount).ReportType <> ReportConstants.InsightRepType.InsightRepTypeConditionBasedItemsCount) Then

                            ' Indents the count under its name row by 8 spaces, as in "
                            ' Name: 12". Count-type rows are not indented because they carry the
                            ' name themselves.
                            strSpace = Space(8)

                        Else

                            strSpace = String.Empty

                        End If

                        strData = strSpace & strData & strCountInfo

                        Grd.Rows.Add()

                        Grd.Rows(Grd.RowCount - 1).Cells(0).Value = strData

                        If (varInsightReportItemObjects(intCount).ReportType = ReportConstants.InsightRepType.InsightRepTypeTotalItemsCount) Or _
                           (varInsightReportItemObjects(intCount).ReportType = ReportConstants.InsightRepType.InsightRepTypeConditionBasedItemsCount) Then

                            '-- set the properties of the first cell in this row
                            ApplyCellStyle(Grd, DataGridViewContentAlignment.TopLeft, False, System.Drawing.SystemColors.WindowText, 27, False)

                            'Added code to keep track of Row numbers.
                            varInsightReportItemObjects(intCount).GridRowNumber = Grd.RowCount - 1

                        End If

                    End If

                End If

            Next

        End If

L0:

        SetGridColWidth(Grd)

        On Error Resume Next
        Err.Clear()
        Grd.ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft

        System.Windows.Forms.Cursor.Current = Cursors.Default
        ' Passing 0 releases the lock taken before the grid was rebuilt.
        ReportConstants.LockWindowUpdate(0)

        Exit Sub

L1:
        strMsg = "The following error occurred while displaying information:" & vbCrLf & Err.Description
        MsgBox(strMsg, MsgBoxStyle.OkOnly, "EVRENO InsightReport")
        ' Continues at L0 so the cleanup runs after the error message.
        Resume L0

    End Sub

    'Purpose:     Check whether every collection status is either Done or Canceled
    'Inputs:      statuses - array of collection statuses
    'Returns:     True when all statuses are Done or Canceled

    Private Function AllStatusesDone(ByRef statuses As Object) As Object

        Dim varIsInsightReportCollect As Boolean

        varIsInsightReportCollect = True

        Dim intCountTemp1 As Short
        Dim intCount1 As Short

        ' A Nothing array counts as all done, and the result is True.
        If Not IsNothing(statuses) Then

            intCountTemp1 = UBound(statuses, 1)

            For intCount1 = 0 To intCountTemp1

                ' A status must match "Done" or "Canceled" exactly; any other value, including an
                ' empty one, stops the loop with False.
                If statuses(intCount1) <> "Done" And statuses(intCount1) <> "Canceled" Then

                    varIsInsightReportCollect = False
                    Exit For

                End If

            Next

        End If


        Return varIsInsightReportCollect

    End Function

    'Purpose:     Set the column width of a grid
    'Inputs:      Name 					I/O Type   		  Description
    '			  objGrid	           	I		   		  Grid (datagridview) for which the column width should be set
    '             
    'Outputs:     None
    'Returns:     None
    'Calls:       None
    'Change List: v 1.2.288 - Clear column width specified in the view and use MiddleCenter alignment

    Public Sub SetGridColWidth(ByRef objGrid As DataGridView)

        Dim intNext As Integer

        For intNext = 0 To objGrid.ColumnCount - 1

            objGrid.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            ' Splits the grid width evenly, leaving 3 pixels, for example (603 - 3) / 3 = 200 per
            ' column. The quotient is converted to Integer, and a grid with no columns skips the
            ' loop, so there is no division by zero.
            objGrid.Columns(intNext).Width = (objGrid.Width - 3) / objGrid.ColumnCount

        Next

    End Sub

    'Purpose:     Set the row height to minimum (This is function to set the height for vb6 grid values can be between 15-25)
    ' 			   In vb.net the grids take values between 15 and 25)
    'Inputs:      Name 					I/O Type   		  Description
    '			  objGrid	           		I		   		  Grid for which the row height should be set to minimum
    '
    'Outputs:     None
    'Returns:     None
    'Calls:       None

    Public Sub SetGridRowHeight(ByRef objGrid As Object)

        ' Late-bound because objGrid is typed Object; the object passed in must expose a settable
        ' RowHeightMin property.
        objGrid.RowHeightMin = 22S

    End Sub

    'Purpose:     function to check for the null values and display a default value
    'Inputs:      Name 					I/O Type   		  Description
    '			  varData              I   		      Data Value to be tested for null
    '             strDefaultValue      I                Default Value to be displayed
    'Outputs:     None
    'Returns:     The data value, or the default value when it is null
    'Calls:       None

    Public Function Nvl(ByVal varData As Object, ByRef strDefaultValue As String) As Object

        ' Only DBNull is replaced; Nothing and empty strings are returned unchanged.
        If IsDBNull(varData) Then

            Nvl = strDefaultValue

        Else

            Nvl = varData

        End If

    End Function

#End Region 'End of D_Functions region

End Module
End Namespace
