' Runs one or more SQL queries against a list of connection strings and loads the result rows into
' a DataGridView while a progress dialog with a Cancel button is shown. LoadReportData checks and
' stores the inputs, builds the progress controller, hands it this object and waits on ShowDialog.
' PrepareReport runs FillGrid, which calls LoadSearchData once per database. A shared flag,
' cleared by the controller's cancel event, stops both the per-database and the per-row loops.
' Option Strict is off here, so the connection and recordset objects are used late-bound.
Option Explicit On

Namespace Reporting

    ''' <summary>
    '''   GridViewManager - This class provides all the utilities required to maintain a grid view.
    ''' </summary>
    Friend Class ReportGridLoader

        ''' <summary>
        ''' Equals the name of the PrepareReport method and is given to the controller as its
        ''' callback procedure name.
        ''' </summary>
        Private Const Me_ As String = "PrepareReport"

        Private objDestinationGrid As DataGridView '    global grid object var as a target container

        ''' <summary>
        ''' FillGrid loads nothing unless this is an array; each element is used as one connection
        ''' string.
        ''' </summary>
        Private varDatabaseName As Object '             global object var for rtrnng array element from cnnctn string array objM_varDatabaseList

        ''' <summary>
        ''' Either an array indexed in step with varDatabaseName, or one query run against every
        ''' database.
        ''' </summary>
        Private varSqlQuery As Object '                 global object var for command strings array objM_varSqlQueryList

        Private strReportDisplayName As String  '       report name for the grid

        ''' <summary>
        ''' Holds FillGrid's result, which is True only when every query ran and returned rows;
        ''' LoadReportData returns it.
        ''' </summary>
        Private bErrorOccured As Boolean '              a flag to mark if an error appeared

        Private Const M_CLASS As String = "GridViewManager"

        Private WithEvents mobjProcessingDialog As ReportProgressController

        ''' <summary>
        ''' True while loading may continue; PrepareReport sets it and the cancel handler clears it.
        ''' </summary>
        Private mblnIsProcessDialogVisible As Boolean

        Public Sub New() : End Sub

        ''' <summary>
        ''' Relies on LoadReportData having created mobjProcessingDialog; the dialog is closed on
        ''' every exit, including after an error.
        ''' </summary>
        Public Sub PrepareReport()

            On Error GoTo ErrorHandler

            mobjProcessingDialog.SetReportDescription("Generating report " & Quotes(strReportDisplayName) & ". Please wait... ")
            mobjProcessingDialog.EnableCancelButton(True)

            ' Must be set before FillGrid, whose loops stop as soon as this is False.
            mblnIsProcessDialogVisible = True
            bErrorOccured = FillGrid()

ExitProc:
            mobjProcessingDialog.CloseDialog()
            Exit Sub

ErrorHandler:

            Resume ExitProc


        End Sub

        Public Function LoadReportData(ByRef objSourceGrid As DataGridView, _
                                       ByRef varReportDatabaseNameList As Object, _
                                       ByRef varReportSqlQueryList As Object, _
                                       ByVal strReportDisplayName As String) As Boolean

            On Error GoTo ErrorHandler

            LoadReportData = False

            If (objSourceGrid IsNot Nothing) Then
                If (Not IsNothing(varReportDatabaseNameList)) Then
                    If (Not IsNothing(varReportSqlQueryList)) Then
                        ' A missing grid, a missing list or a blank display name returns False
                        ' without showing any dialog.
                        If (Not String.IsNullOrEmpty(Trim(strReportDisplayName))) Then

                            objDestinationGrid = objSourceGrid
                            varDatabaseName = varReportDatabaseNameList
                            varSqlQuery = varReportSqlQueryList
                            Me.strReportDisplayName = strReportDisplayName


                            mobjProcessingDialog = New ReportProgressController
                            mobjProcessingDialog.ProgressDialog = My.Forms.frmFindProgressDialog
                            mobjProcessingDialog.CallBackProcedureName = Me_
                            ' The controller receives this object together with the name held in
                            ' Me_.
                            mobjProcessingDialog.DataCollectorObjectForPermissionReports = Me
                            mobjProcessingDialog.DialogCaption = "Please wait..."
                            mobjProcessingDialog.CurrentProgressLabelVisible = True
                            mobjProcessingDialog.DialogWidth = 336
                            mobjProcessingDialog.DialogHeight = 148

                            ' Blocks until the dialog closes; bErrorOccured is read only after
                            ' that.
                            mobjProcessingDialog.ShowDialog()

                            LoadReportData = bErrorOccured


                        End If
                    End If
                End If
            End If

ExitProc:
            ' Clears the controller's reference back to this object and drops the controller, on
            ' both the normal and the error path.
            If mobjProcessingDialog IsNot Nothing Then
                mobjProcessingDialog.DataCollectorObjectForPermissionReports = Nothing
                mobjProcessingDialog = Nothing
            End If

            Exit Function

ErrorHandler:

            WriteToLog(Err.Number, Err.Description, M_CLASS, "LoadReportData", "")
            LoadReportData = False
            Resume ExitProc


        End Function

        ''' <summary>
        ''' Returns True only when the recordset had at least one row; an empty result, a failed
        ''' open or any error gives False.
        ''' </summary>
        Private Function LoadSearchData(ByRef objSourceGrid As DataGridView, ByRef strSqlString As String, _
                                        ByRef strConnection As String, ByVal blnAppendData As Boolean) As Boolean

            On Error GoTo ErrorHandler

            Dim coTemp      As Object = Nothing
            Dim cnTemp      As Object = Nothing

            LoadSearchData = False

            objSourceGrid.Parent.Refresh()

            If OpenConnection(cnTemp, strConnection) Then


                If OpenRecordSet(coTemp, strSqlString, cnTemp, ReportConstants.CursorType.adOpenForwardOnly, _
                                 ReportConstants.LockType.adLockReadOnly, ReportConstants.CursorLocation.adUseServer, True) Then

                    ' The first database (append False) defines the columns: a result with 3
                    ' fields gives 3 columns headed by the field names, and later databases only
                    ' add rows under them.
                    If blnAppendData = False Then

                        ' Set data source as Nothing as we have to clear grid columns...
                        On Error Resume Next

                        ' Errors raised while clearing the grid are ignored.
                        objSourceGrid.DataSource = Nothing

                        objSourceGrid.Columns.Clear()
                        objSourceGrid.ColumnCount = 0
                        On Error GoTo ErrorHandler

                        objSourceGrid.ColumnCount = coTemp.Fields.Count

                        For intLoopCtr As Integer = 0 To objSourceGrid.ColumnCount - 1
                            objSourceGrid.Columns(intLoopCtr).HeaderText = coTemp.Fields(intLoopCtr).Name
                        Next
                    End If

                    If Not coTemp.EOF Then

                        ' The cancel event clears mblnIsProcessDialogVisible, and the loop then
                        ' stops after the current row. Rows read so far stay in the grid and True
                        ' is still returned.

                        Do While Not coTemp.EOF And mblnIsProcessDialogVisible


                            objSourceGrid.RowCount = objSourceGrid.RowCount + 1

                            ' GetInputState reports pending mouse or keyboard input; pumping
                            ' messages only then is what lets a Cancel click reach the cancel
                            ' handler during this loop.
                            If GetInputState() <> 0 Then Application.DoEvents()

                            ' Every result set needs an "Object Name" field; without it this line
                            ' raises, and the function logs and returns False.
                            mobjProcessingDialog.SetReportItemDescription("Processing: " & coTemp("Object Name").value)


                            ' Cells are filled by field index, so an appended result with more
                            ' fields than the grid has columns raises an error.
                            For mintLoopCounter As Integer = 0 To coTemp.Fields.Count - 1
                                With objSourceGrid.Rows(objSourceGrid.RowCount - 1).Cells(mintLoopCounter)
                                    Dim strTempValue As Object = coTemp.Fields(mintLoopCounter).value
                                    .Value = Nvl(strTempValue, String.Empty)
                                End With
                            Next mintLoopCounter

                            coTemp.MoveNext()
                        Loop
                        LoadSearchData = True
                    End If

                End If
            End If

ExitProc:

            ' The recordset and the connection are closed on every path, including after errors.
            CloseRecordset(coTemp, True)
            CloseConnection(cnTemp)

            On Error Resume Next
            Err.Clear()

            Exit Function

ErrorHandler:
            WriteToLog(Err.Number, Err.Description, M_CLASS, "FillGrid", "")
            LoadSearchData = False
            Resume ExitProc
        End Function

        Private Function FillGrid() As Boolean

            On Error GoTo ErrorHandler

            ' This function will populate the grid with database and query information.

            FillGrid = False

            Dim booEachLoopResult As Boolean = False
            Dim intCounter As Integer
            Dim booQueryExecStatus As Boolean = True
            Dim strQuery As String
            ' A database list that is not an array leaves the grid untouched and returns False.
            If IsArray(varDatabaseName) Then
                If Not IsNothing(varDatabaseName) Then

                    For intCounter = 0 To UBound(varDatabaseName)

                        If GetInputState() <> 0 Then Application.DoEvents()

                        If Not mblnIsProcessDialogVisible Then Exit For

                        ' Example with three databases: index 0 replaces the grid's columns and
                        ' rows, and indexes 1 and 2 append to them.
                        If intCounter = 0 Then
                            booEachLoopResult = False
                        Else
                            booEachLoopResult = True
                        End If

                        strQuery = String.Empty

                        If IsArray(varSqlQuery) Then

                            strQuery = varSqlQuery(intCounter)

                        Else

                            strQuery = varSqlQuery

                        End If

                        SetGridPropertiesForTabType(CType(4, EVRENOManager60.Support.Common.ReportTypeEnum), objDestinationGrid)

                        ' Entries whose query or connection string is Nothing are skipped and do
                        ' not count as failures.
                        If Not IsNothing(strQuery) And Not IsNothing(varDatabaseName(intCounter)) Then

                            ' A failure does not stop the loop: if the second of three databases
                            ' fails, rows from the first and third remain and FillGrid returns
                            ' False.
                            If Not LoadSearchData(objDestinationGrid, strQuery, varDatabaseName(intCounter), booEachLoopResult) Then
                                booQueryExecStatus = False
                            End If

                        End If

                    Next

                    ' Cancelling leaves booQueryExecStatus as it was, so a cancelled run with no
                    ' failures so far still returns True.
                    If booQueryExecStatus = False Then


                    Else
                        FillGrid = True

                    End If
                End If
            End If

ExitProc:

            Exit Function

ErrorHandler:
            WriteToLog(Err.Number, Err.Description, M_CLASS, "LoadData", "")
            FillGrid = False
            Resume ExitProc
        End Function

        ''' <summary>
        ''' Runs when the user cancels; both loading loops see the cleared flag at their next check.
        ''' </summary>
        Private Sub mobjProcessingDialog_onReportCollectionCanceled() Handles mobjProcessingDialog.onReportCollectionCanceled
            mblnIsProcessDialogVisible = False
        End Sub


    End Class

End Namespace
