' Loads the results of one or more queries into a DataGridView. LoadReportData checks its
' arguments, stores them in fields and calls PrepareReport, which runs LoadData and keeps the
' outcome in m_boolReportSuccess for LoadReportData to return. LoadData walks the database name
' list and calls FillGrid once for each entry that has a query. The first query that runs rebuilds
' the grid's columns, and each later one only appends rows beneath the earlier ones. Errors are
' logged through WriteToLog and turned into a False result.
Option Strict Off
Option Explicit On

Friend Class GridViewManager

    Private Const C_MODULE As String = "PrepareReport"
    Private m_objDataGridView As Object
    Private m_varReportDatabaseNameList As Object
    Private m_varReportSqlQueryList As Object
    Private m_strReportDisplayName As String
    ''' <summary>
    ''' Only PrepareReport writes this, and LoadReportData reads it right after that call.
    ''' </summary>
    Private m_boolReportSuccess As Boolean


    Private Const C_CLASS As String = "GridViewManager"

    '-----------------------------------------------------------------
    'INITIALIZE REPORT
    '-----------------------------------------------------------------
    Public Sub PrepareReport()

        ' Any error raised here jumps to the handler, which resumes at the exit, so PrepareReport
        ' never raises and the field keeps its earlier value.
        On Error GoTo Error_Handler

        m_boolReportSuccess = LoadData()

Exit_Function:
        Exit Sub

Error_Handler:
        Resume Exit_Function

    End Sub

    '-----------------------------------------------------------------
    'LOAD REPORT DATA
    '-----------------------------------------------------------------
    Public Function LoadReportData(ByRef objSourceGrid As DataGridView, ByRef varReportDatabaseNameList As Object, ByRef varReportSqlQueryList As Object, ByVal strReportDisplayName As String) As Boolean

        Try

            ' Starts as False, so any failed argument check returns False without touching the
            ' grid.
            LoadReportData = False

            If Not objSourceGrid Is Nothing Then
                If Not IsNothing(varReportDatabaseNameList) AndAlso Not IsNothing(varReportSqlQueryList) Then
                    If Not ISEmpty(Trim(strReportDisplayName)) Then

                        ' LoadData reads only these fields, so they must be set before
                        ' PrepareReport runs.
                        m_objDataGridView = objSourceGrid
                        m_varReportDatabaseNameList = varReportDatabaseNameList
                        m_varReportSqlQueryList = varReportSqlQueryList
                        m_strReportDisplayName = strReportDisplayName

                        'prepare report
                        PrepareReport()

                        'retrieve the success status
                        LoadReportData = m_boolReportSuccess
                    End If

                End If
            End If

        Catch objException As Exception

            WriteToLog(Err.Number, objException.Message, C_CLASS, "LoadReportData", "")
            LoadReportData = False
        End Try

    End Function

    '-----------------------------------------------------------------
    'FILL GRID
    '-----------------------------------------------------------------
    Private Function FillGrid(ByRef objDataGrid As DataGridView, ByRef varRecordSource As String, ByRef strConnectionString As String, ByVal blnIsSubreport As Boolean) As Boolean

        Dim intCol As Integer
        Dim objConnection As Object
        Dim objRecordset As Object


        objRecordset = Nothing
        objConnection = Nothing

        Try

            FillGrid = False

            objDataGrid.Parent.Refresh()

            If OpenConnection(objConnection, strConnectionString) Then

                ' A forward-only, read-only cursor suits the single pass that MoveNext makes
                ' below.
                If OpenRecordSet(objRecordset, varRecordSource, objConnection, CursorType.adOpenForwardOnly, LockType.adLockReadOnly, CursorLocation.adUseServer) Then

                    ' For a subreport, clearing and header building are skipped, so its rows land
                    ' under the first query's columns.
                    If Not blnIsSubreport Then
                        'empty the grid
                        objDataGrid.DataSource = Nothing
                        ' Rows and columns are cleared before the column count is set to the
                        ' number of recordset fields.
                        objDataGrid.RowCount = 0
                        objDataGrid.ColumnCount = 0

                        'headers
                        objDataGrid.ColumnCount = objRecordset.Fields.Count

                        For intCol = 0 To objDataGrid.ColumnCount - 1
                            With objDataGrid.Columns(intCol)
                                .HeaderText = objRecordset.Fields(intCol).Name
                            End With
                        Next
                    End If

                    'rows
                    If Not objRecordset.EOF Then
                        Do While Not objRecordset.EOF
                            'add a new row
                            objDataGrid.RowCount = objDataGrid.RowCount + 1

                            'fill row values
                            If GetInputState() Then Application.DoEvents()
                            ' Cells are matched by position, so each later query must return its
                            ' fields in the same order as the first.
                            For intCol = 0 To objRecordset.Fields.Count - 1
                                With objDataGrid.Rows(objDataGrid.RowCount - 1).Cells(intCol)
                                    ' Null field values become empty strings through Nvl.
                                    .Value = Nvl(objRecordset.Fields(intCol).value, "")
                                End With
                            Next intCol

                            objRecordset.MoveNext()

                        Loop
                        ' True is set only when the recordset had rows. An empty result returns
                        ' False, and LoadData counts that as a failure.
                        FillGrid = True
                    End If

                End If

            End If

        Catch objException As Exception

            WriteToLog(Err.Number, objException.Message, C_CLASS, "FillGrid", "")
            FillGrid = False

        Finally

            ' Runs on every path, so the recordset and connection are closed even after an
            ' exception or an empty result.
            CloseRecordset(objRecordset, True)
            CloseConnection(objConnection)
            Err.Clear()

        End Try

    End Function

    '-----------------------------------------------------------------
    'LOAD DATA
    '-----------------------------------------------------------------
    Private Function LoadData() As Boolean

        Dim intIndex As Integer
        Dim strReportSqlQuery As String
        Dim boolIsSubReport As Boolean
        Dim boolFunctionError As Boolean
        Dim boolColumnsBuilt As Boolean

        Try
            LoadData = False

            ' A list that is not an array is not processed, and LoadData returns False.
            If IsArray(m_varReportDatabaseNameList) Then
                If Not IsNothing(m_varReportDatabaseNameList) Then

                    'fill datagrid
                    For intIndex = 0 To UBound(m_varReportDatabaseNameList)

                        ' Pending input is pumped so the UI stays responsive, which means event
                        ' handlers can run during the load.
                        If GetInputState() Then Application.DoEvents()

                        ' An entry that ran nothing does not count. With an empty query at index 0
                        ' and valid entries at 1 and 2, entry 1 builds the headers and entry 2
                        ' appends.
                        If Not boolColumnsBuilt Then
                            boolIsSubReport = False
                        Else
                            boolIsSubReport = True
                        End If

                        strReportSqlQuery = String.Empty

                        ' The query list can run parallel to the database list, or it can be a
                        ' single query reused for every database.
                        If IsArray(m_varReportSqlQueryList) Then
                            strReportSqlQuery = m_varReportSqlQueryList(intIndex)
                        Else
                            strReportSqlQuery = m_varReportSqlQueryList
                        End If

                        ' Uses And rather than AndAlso, so both conditions are always evaluated.
                        If Not ISEmpty(strReportSqlQuery) And Not IsNothing(m_varReportDatabaseNameList(intIndex)) Then
                            ' A failure here does not stop the loop. The remaining entries still
                            ' run, and the final result is False.
                            If Not FillGrid(m_objDataGridView, strReportSqlQuery, m_varReportDatabaseNameList(intIndex), boolIsSubReport) Then
                                boolFunctionError = True
                            End If
                            boolColumnsBuilt = True
                        End If
                    Next intIndex


                    'return value
                    If Not boolFunctionError Then LoadData = True
                End If
            End If


        Catch objException As Exception

            WriteToLog(Err.Number, objException.Message, C_CLASS, "LoadData", "")
            LoadData = False

        Finally

        End Try

    End Function


End Class
