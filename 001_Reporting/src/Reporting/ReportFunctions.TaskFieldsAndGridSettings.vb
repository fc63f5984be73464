' Helpers for the reporting module that do four jobs: copy per-task report field rows between two
' databases over late-bound ADO connections, read and write single insight report parameters keyed
' by report ID, domain and parameter name, convert between DateTime and digit-only date strings,
' and set up read-only DataGridView and TreeView controls. The database routines use
' OpenConnection and OpenRecordSet as tests, skipping their work when one returns False, and close
' with CloseRecordset before CloseConnection. SQL text is built by concatenation, with each value
' wrapped by Quotes. SetGridPropertiesForTabType sets per-type selection and column sizing, then
' hands the grid to SetGridProperties for the shared settings.
Imports System.Management
Imports System.DirectoryServices
Imports EVRENOManager60.Support

Namespace Reporting

    Partial Module ReportFunctions

        ''' <summary>
        ''' Copies rows of tblBuiltinReportFields from the source database to the target in one of
        ''' two directions chosen by eTask. Moving to the temp database empties the whole target
        ''' table and copies only the named task's rows. Any other eTask copies every source row and
        ''' first removes only that task's target rows. Rows are inserted one at a time inside the
        ''' read loop, so a failure partway through leaves the rows already inserted in place.
        ''' </summary>
        Private Sub ReplaceTaskReportFields(ByVal eTask As ReportConstants.TaskDataMoveTarget, _
                                              ByVal strSourceDBName As String, _
                                              ByVal strobjDBName As String, _
                                              Optional ByVal strTaskName As String = "")
            ' A failing statement closes whatever is open and passes the error to the caller.
            On Error GoTo Err_Proc
            ' These start as Nothing so the error handler can tell which objects were opened
            ' before a failure.
            Dim connSource As Object = Nothing
            Dim connTarget As Object = Nothing
            Dim rs As Object = Nothing
            Dim strtblselect, strTableName As String
            If OpenConnection(connSource, strSourceDBName) Then
                If OpenConnection(connTarget, strobjDBName) Then
                    If eTask = ReportConstants.TaskDataMoveTarget.MoveTaskDataToTempDatabase Then
                        strTableName = "tblBuiltinReportFields"
                        strtblselect = "Select * from " & strTableName & " Where [Task Name] = " & Quotes(strTaskName)
                        ' The delete runs before the read, so no old rows remain when inserting
                        ' starts. adExecuteNoRecords tells ADO that no rows come back.
                        connTarget.Execute("Delete from " & strTableName, , ReportConstants.AsyncExecuteOptions.adExecuteNoRecords)
                    Else
                        strTableName = "tblBuiltinReportFields"
                        strtblselect = "Select * from " & strTableName
                        ' Only this task's rows are removed here, so target rows of other tasks
                        ' stay.
                        connTarget.Execute("Delete from " & strTableName & " Where [Task Name] =" & Quotes(strTaskName), , ReportConstants.AsyncExecuteOptions.adExecuteNoRecords)
                    End If
                    ' A forward-only, read-only server cursor reads the rows once in order, which
                    ' is all the copy loop needs.
                    If OpenRecordSet(rs, strtblselect, connSource, _
                                     ReportConstants.CursorType.adOpenForwardOnly, _
                                     ReportConstants.LockType.adLockReadOnly, _
                                     ReportConstants.CursorLocation.adUseServer, _
                                     True) Then

                        While Not rs.EOF
                            ' With a task name, each copied row is stamped with it in the target's
                            ' Task Name column. For example, "T1" writes ('T1', object, report,
                            ' fields). With an empty name, that column is left out of the insert.
                            If Not String.IsNullOrEmpty(strTaskName) Then
                                connTarget.Execute("Insert into " & strTableName & " ([Task Name],[Object Name],[Report ID],[Fields Value]) values(" & _
                                Quotes(strTaskName) & "," & _
                                Quotes(rs("Object Name").value) & "," & _
                                Quotes(rs("Report ID").value) & "," & _
                                Quotes(rs("Fields Value").value) & ")")

                            Else
                                connTarget.Execute("Insert into " & strTableName & " ([Object Name],[Report ID],[Fields Value]) values(" & _
                                Quotes(rs("Object Name").value) & "," & _
                                Quotes(rs("Report ID").value) & "," & _
                                Quotes(rs("Fields Value").value) & ")")

                            End If
                            ' Without MoveNext the loop would never reach EOF.
                            rs.MoveNext()
                        End While
                        CloseRecordset(rs, True)
                    End If
                    CloseConnection(connTarget)
                End If
                CloseConnection(connSource)
            End If

            rs = Nothing
            connSource = Nothing
            connTarget = Nothing
            ' Exit Sub keeps the normal path out of the handler below.
            Exit Sub
Err_Proc:
            ' The exception is taken from Err before cleanup, so the original error is the one
            ' that reaches the caller.
            Dim exCopy As Exception = Err.GetException()
            If rs IsNot Nothing Then CloseRecordset(rs, True)
            If connTarget IsNot Nothing Then CloseConnection(connTarget)
            If connSource IsNot Nothing Then CloseConnection(connSource)
            Throw exCopy
        End Sub

        ''' <summary>
        ''' Turns on a TreeView's tooltip window when Windows has it disabled. It asks the tree
        ''' control for its tooltip window, reads that window's style and enables the window if the
        ''' disabled bit is set. Reading Handle creates the control's window if it does not exist
        ''' yet.
        ''' </summary>
        Public Sub EnableTreeviewTooltips(ByRef ATreeview As System.Windows.Forms.TreeView)
            Dim HWND As Integer = ATreeview.Handle.ToInt32
            Dim TVS_NOTOOLTIPS As Integer = 0
            Dim TVM_GETTOOLTIPS As Integer = 4377       ''#/ TVM_GETTOOLTIPS
            Dim hToolTipWND As Integer
            Dim L As Long = 0

            ' Both message arguments are zero because this message reads none. The result is the
            ' tooltip window handle, or zero when the tree has none, in which case nothing further
            ' is done.
            hToolTipWND = ReportConstants.SendMessage(HWND, TVM_GETTOOLTIPS, TVS_NOTOOLTIPS, L)
            If (hToolTipWND <> 0) Then
                ''#/ GWL_STYLE, WS_DISABLED
                If (ReportConstants.GetWindowLong(hToolTipWND, -16) And _
                                 &H8000000) Then
                    ' The And yields either the disabled bit or zero, and a nonzero value counts
                    ' as True. Passing 1 to EnableWindow enables the window.
                    ReportConstants.EnableWindow(hToolTipWND, 1)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Converts ANSI Date as a string to a date value
        ''' </summary>
        ''' <param name="strANSIDate">Date String representation:
        ''' FORMAT:     YYYYMMDDhhmmss</param>
        ''' <param name="blnIncludeTimeInfo">Flag indicating whether date contains time information
        '''   TRUE    = YES
        '''   FALSE   = NO</param>
        ''' <returns>Date value</returns>
        ''' <remarks></remarks>
        Public Function ConvertANSIDateStringToDate( _
        ByVal strANSIDate As String, _
        Optional ByVal blnIncludeTimeInfo As Boolean = True) As DateTime
            ' Each field is added as an offset from this base. For example, a year field of 1602
            ' adds one year, a month field of 03 adds two months and a day field of 05 adds four
            ' days.
            Dim dt As DateTime = #1/1/1601#

            ' Empty or blank input returns the base value unchanged. Fields are read by fixed
            ' position from the untrimmed string, so leading spaces shift every field. The string
            ' needs eight digits, or fourteen when time is included.
            If Len(Trim(strANSIDate)) > 0 Then
                ' Mid returns text, and the subtraction makes VB convert it to a number, so
                ' non-digit characters raise a conversion error. Because the base is the first of
                ' a month, AddMonths never has to clamp the day. Days are added last, so a day
                ' field past the month's length spills into the next month.
                dt = dt.AddYears(CInt(Mid(strANSIDate, 1, 4) - 1601))
                dt = dt.AddMonths(CInt(Mid(strANSIDate, 5, 2) - 1))
                dt = dt.AddDays(Mid(strANSIDate, 7, 2) - 1)
                ' When the flag is False, only the first eight characters are read and the time
                ' stays at midnight.
                If blnIncludeTimeInfo Then
                    dt = dt.AddHours(Mid(strANSIDate, 9, 2))
                    dt = dt.AddMinutes(Mid(strANSIDate, 11, 2))
                    dt = dt.AddSeconds(Mid(strANSIDate, 13, 2))
                End If
            End If

            ConvertANSIDateStringToDate = dt
        End Function

        ''' <summary>
        ''' Converts date value to a string representing date in ANSI FORMAT
        ''' </summary>
        ''' <param name="dtDateValue">Date value</param>
        ''' <param name="blnIncludeTimeInfo">Flag indicating whether date contains time information
        '''   TRUE    = YES
        '''   FALSE   = NO</param>
        ''' <returns>ANSI Date converted into a string
        ''' FORMAT:     YYYYMMDDhhmm</returns>
        ''' <remarks></remarks>
        Public Function ConvertDateToANSIDateString( _
        ByVal dtDateValue As DateTime, _
        Optional ByVal blnIncludeTimeInfo As Boolean = True) _
                        As String
            Dim intYear As Short
            Dim intMonth As Short
            Dim intDay As Short
            Dim intHour As Short
            Dim intMinute As Short
            Dim strANSIDate As String

            intYear = CShort(dtDateValue.Year)
            intMonth = CShort(dtDateValue.Month)
            intDay = CShort(dtDateValue.Day)
            If blnIncludeTimeInfo Then
                intHour = CShort(dtDateValue.Hour)
                intMinute = CShort(dtDateValue.Minute)
            End If

            ' "####" writes the year without padding, so years before 1000 give fewer than four
            ' digits and shift the later fields. "0#" pads to two digits, so a month of 3 becomes
            ' "03". Seconds are never written, so the result has eight characters, or twelve with
            ' time. That matches the layout ConvertANSIDateStringToDate reads only when it is
            ' called without time.
            strANSIDate = intYear.ToString("####") & _
                        intMonth.ToString("0#") & _
                        intDay.ToString("0#")
            If blnIncludeTimeInfo Then
                strANSIDate = strANSIDate & _
                              intHour.ToString("0#") & _
                              intMinute.ToString("0#")
            End If

            ConvertDateToANSIDateString = strANSIDate
        End Function

        ''' <summary>
        ''' Makes a grid display-only: users cannot add, delete, edit or resize rows, there are no
        ''' row headers and only one selection is allowed. Users can still resize columns, and a
        ''' Nothing grid is ignored.
        ''' </summary>
        Public Sub SetGridProperties( _
          ByRef objDataGrid As System.Windows.Forms.DataGridView, _
          ByRef FocusRectSetting As Object, _
          ByRef HighlightSetting As Object, _
          ByRef MergeCellsSetting As Object)

            If objDataGrid Is Nothing Then Exit Sub

            objDataGrid.AllowUserToAddRows = False
            objDataGrid.AllowUserToResizeColumns = True
            objDataGrid.AllowUserToResizeRows = False
            objDataGrid.AllowUserToDeleteRows = False
            objDataGrid.AllowUserToAddRows = False
            objDataGrid.AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.None
            objDataGrid.ReadOnly = True
            objDataGrid.RowHeadersVisible = False
            objDataGrid.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
            objDataGrid.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            objDataGrid.RowsDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            objDataGrid.MultiSelect = False

        End Sub

        ''' <summary>
        ''' Only ten listed report types get cell selection with fixed column widths, and rptDomain
        ''' gets full-row selection with columns filling the grid. Any other type leaves the grid
        ''' untouched, including the shared settings applied by SetGridProperties.
        ''' </summary>
        Public Sub SetGridPropertiesForTabType( _
          ByVal TabType As Common.ReportTypeEnum, _
          ByRef objGrid As Object)

            If objGrid Is Nothing Then Exit Sub
            If TabType = Common.ReportTypeEnum.rptActivityRptforDomain Or _
                TabType = Common.ReportTypeEnum.rptAADS_MailEnabledUserDetails Or _
                TabType = Common.ReportTypeEnum.rptForest Or _
                TabType = Common.ReportTypeEnum.rptDomainController Or _
                TabType = Common.ReportTypeEnum.rptSite Or _
                TabType = Common.ReportTypeEnum.rptsitelink Or _
                TabType = Common.ReportTypeEnum.rptsitelinkbridge Or _
                TabType = Common.ReportTypeEnum.rptSubnet Or _
                TabType = Common.ReportTypeEnum.rpt_AD_CommonInfo Or _
                TabType = Common.ReportTypeEnum.rptAuditChangeVolumeAnalysis Then

                ' The grid is late-bound through Object, so at run time it must be a DataGridView
                ' for these property sets and for the SetGridProperties call to work.
                objGrid.SelectionMode = DataGridViewSelectionMode.CellSelect
                objGrid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None

                SetGridProperties(objGrid, _
                      Nothing, _
                      Nothing, _
                      Nothing)
            ElseIf TabType = Common.ReportTypeEnum.rptDomain Then
                objGrid.SelectionMode = DataGridViewSelectionMode.FullRowSelect
                objGrid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill

                SetGridProperties(objGrid, _
                      Nothing, _
                      Nothing, _
                      Nothing)
            End If

        End Sub

        ''' <summary>
        ''' Highlight the respective/selected row in the Grid 
        ''' Note:   Since the vbHighlight defined color = Blue can't be already applied with all of the DataGrids for ALL tabs
        '''         in the utility and Unable to derive the specific desired color,
        '''         to differentiate the Selected rowS the Rows are enhanced with the Help of specific color.
        ''' </summary>
        ''' <param name="objGrid"></param>
        ''' <param name="lngRow"></param>
        ''' <param name="RowBackColor"></param>
        ''' <param name="RowForeColor"></param>
        ''' <remarks></remarks>
        Public Sub HighlightSelectedRowInGrid( _
                                            ByRef objGrid As Object, _
                                            ByRef lngRow As Integer, _
                                            ByRef RowBackColor As System.Drawing.Color, _
                                            ByRef RowForeColor As System.Drawing.Color)
            ' Colors a whole row by making each cell current in turn and setting its style colors.
            ' Making a cell current scrolls it into view, so the grid moves across the row while
            ' coloring. A row of -1 means no row, and coloring is skipped.
            On Error GoTo Err_Proc
            Dim i As Short

            If lngRow > -1 Then
                If Not objGrid Is Nothing Then
                    objGrid.CurrentCell = objGrid.Item(0, lngRow)

                    ' Each cell gets its own style, which overrides the row and default styles
                    ' until it is changed again.
                    For i = 0 To objGrid.ColumnCount - 1
                        objGrid.CurrentCell = objGrid.Item(i, lngRow)
                        objGrid.CurrentCell.Style.BackColor = RowBackColor
                        objGrid.CurrentCell.Style.ForeColor = RowForeColor
                    Next
                End If
            End If

            ' After the loop the last column is current, and this moves back to the row's first
            ' cell. It runs outside the checks above, so with a row of -1 or no grid the error
            ' goes to the handler.
            objGrid.CurrentCell = objGrid.Item(0, lngRow)

            Exit Sub
Err_Proc:
            ' Errors are logged under the name mFunctions and are not raised. The sub ends after
            ' logging.
            StartupHelpers.WriteToLog(Err.Number, Err.Description, _
                    "mFunctions", "HighlightSelectedRowInGrid", "")
        End Sub

        ''' <summary>
        ''' Changes the Grid Lines back to the original transparent state
        ''' </summary>
        ''' <param name="objGrid"></param>
        ''' <param name="RowBackColor"></param>
        ''' <param name="RowForeColor"></param>
        ''' <remarks></remarks>
        Public Sub SetBackColorAndForeColorForAllRowsInGrid( _
                                             ByRef objGrid As System.Windows.Forms.DataGridView, _
                                             ByRef RowBackColor As System.Drawing.Color, _
                                             ByRef RowForeColor As System.Drawing.Color)
            ' Passes the grid with each color to two helpers in turn. An error in the back-color
            ' step is logged and skips the fore-color step, and nothing is raised to the caller.
            On Error GoTo Err_Proc
            ClearGridDefaultBackColor(objGrid, RowBackColor)
            ClearGridDefaultForeColor(objGrid, RowForeColor)
ExitProc:
            Exit Sub
Err_Proc:
            StartupHelpers.WriteToLog(Err.Number, Err.Description, _
                    "mFunctions", "SetBackColorAndForeColorForAllRowsInGrid", "")
            Resume ExitProc
        End Sub


        ''' <summary>
        ''' Purpose:   Store an insight report Parameters value in DB
        ''' </summary>
        ''' <param name="strDatabaseName"></param>
        ''' <param name="strInsightReportItemID"></param>
        ''' <param name="strDomainName"></param>
        ''' <param name="strParameterName"></param>
        ''' <param name="iParameterType"></param>
        ''' <param name="varParameterValue"></param>
        ''' <remarks></remarks>
        Public Sub StoreInsightReportItemParamValueInDB( _
                                    ByVal strDatabaseName As String, _
                                    ByVal strInsightReportItemID As String, _
                                    ByVal strDomainName As String, _
                                    ByRef strParameterName As Object, _
                                    ByRef iParameterType As Object, _
                                    ByRef varParameterValue As Object)
            ' Writes one parameter row keyed by report ID, domain and parameter name. Zap is first
            ' given the table, the database and a filter on those same three columns, before this
            ' routine opens its own connection.
            Dim connTarget As Object = Nothing
            Dim rsReportParameters As Object = Nothing

            Zap("[tblInsightParameters]", strDatabaseName, _
                "[Report ID] = " & Quotes(strInsightReportItemID) & _
                " AND [DomainName] = " & Quotes(strDomainName) & _
                " AND [Parameter Name] = " & Quotes(strParameterName))

            If OpenConnection(connTarget, strDatabaseName) Then
                ' WHERE 1=2 matches no rows, so the recordset opens empty but with the table's
                ' columns, ready for AddNew without reading existing rows. The optimistic lock
                ' lets Update write.
                If OpenRecordSet(rsReportParameters, _
                            "SELECT * FROM [tblInsightParameters] WHERE 1=2", connTarget, _
                            ReportConstants.CursorType.adOpenForwardOnly, _
                            ReportConstants.LockType.adLockOptimistic, _
                            ReportConstants.CursorLocation.adUseServer, _
                            True) Then
                    ' On failure the recordset and connection are closed, then the error is
                    ' rethrown. If either open fails instead, nothing is written and no error is
                    ' raised.
                    Try
                    rsReportParameters.AddNew()
                    rsReportParameters("Report ID") = strInsightReportItemID
                    rsReportParameters("DomainName") = strDomainName
                    rsReportParameters("Parameter Name") = strParameterName
                    rsReportParameters("Parameter Type") = iParameterType
                    rsReportParameters("Parameter Value") = varParameterValue

                    rsReportParameters.Update()
                    Catch
                        CloseRecordset(rsReportParameters, True)
                        CloseConnection(connTarget)
                        Throw
                    End Try

                    CloseRecordset(rsReportParameters, True)
                End If
                CloseConnection(connTarget)
            End If
        End Sub


        ''' <summary>
        ''' [Branch codelet]    0. Try to retrieve parameter from the DB...
        ''' </summary>
        ''' <param name="strDatabaseName"></param>
        ''' <param name="strInsightReportItemID"></param>
        ''' <param name="strDomainName"></param>
        ''' <param name="strParameterName"></param>
        ''' <param name="iParameterType"></param>
        ''' <param name="varParameterValue"></param>
        ''' <remarks></remarks>
        Public Sub GetInsightReportItemParamValueFromDB( _
                                        ByVal strDatabaseName As String, _
                                        ByVal strInsightReportItemID As String, _
                                        ByVal strDomainName As String, _
                                        ByVal strParameterName As String, _
                                        ByRef iParameterType As Short, _
                                        ByRef varParameterValue As Object)
            Dim connTarget As Object = Nothing
            Dim rsReportParameters As Object = Nothing

            ' Results come back through the ByRef parameters. Clearing the value first means a
            ' missing row yields Nothing, while iParameterType keeps whatever the caller passed
            ' when no row matches or an open fails.
            varParameterValue = Nothing     ''#/ Reset parameter value...

            If OpenConnection(connTarget, strDatabaseName) Then
                If OpenRecordSet(rsReportParameters, _
                                "SELECT [Parameter Type], [Parameter Value] FROM [tblInsightParameters] WHERE [Report ID] = " & Quotes(strInsightReportItemID) & _
                                " AND [DomainName] = " & Quotes(strDomainName) & _
                                " AND [Parameter Name] = " & Quotes(strParameterName), _
                                connTarget, _
                                ReportConstants.CursorType.adOpenForwardOnly, _
                                ReportConstants.LockType.adLockOptimistic, _
                                ReportConstants.CursorLocation.adUseServer, _
                                True) Then
                    ' Only the first matching row is read, so duplicates for the same key are
                    ' ignored.
                    If Not rsReportParameters.EOF Then
                        iParameterType = rsReportParameters("Parameter Type").value
                        varParameterValue = rsReportParameters("Parameter Value").value
                    End If

                    CloseRecordset(rsReportParameters, True)
                End If
                CloseConnection(connTarget)
            End If

        End Sub

        ''' <summary>
        ''' Runs a caller-supplied query and returns the last column of its first row as text. For
        ''' example, a first row of ("x", 12) gives "12", and a null value gives an empty string.
        ''' "-1" comes back for an empty query, a failed open, no rows or an error.
        ''' </summary>
        Function GetCountOfObjectsPropValFromDB(ByVal strDatabaseName As String, _
                                                 ByVal strQuery As String) As String
            On Error GoTo Err_Proc
            Dim connTarget As Object = Nothing
            Dim rsReportParameters As Object = Nothing
            Dim strResult As String
            strResult = "-1"
            If Not String.IsNullOrEmpty(strQuery) Then
                If OpenConnection(connTarget, strDatabaseName) Then

                    rsReportParameters = CreateObject("ADODB.Recordset")
                    rsReportParameters.CursorLocation = 3 'aduseclient
                    If OpenRecordSet(rsReportParameters, _
                                    strQuery, _
                                    connTarget, _
                                    ReportConstants.CursorType.adOpenForwardOnly, _
                                    ReportConstants.LockType.adLockReadOnly, _
                                    ReportConstants.CursorLocation.adUseServer, _
                                    True) Then
                        If Not rsReportParameters.EOF Then
                            ' Fields.Count - 1 picks the last column, whatever the query selects
                            ' before it.
                            strResult = Nvl(rsReportParameters(rsReportParameters.Fields.Count - 1).Value, String.Empty)
                        End If

                        CloseRecordset(rsReportParameters, True)

                    End If
                    CloseConnection(connTarget)
                End If
            End If

' This point is reached both by fall-through and by Resume from the handler, so cleanup and the
' return assignment run on either path.
ExitProc:
            If rsReportParameters IsNot Nothing Then CloseRecordset(rsReportParameters, True)
            If connTarget IsNot Nothing Then CloseConnection(connTarget)
            GetCountOfObjectsPropValFromDB = strResult
            Exit Function

Err_Proc:
            StartupHelpers.WriteToLog(Err.Number, Err.Description, _
                        "mFunctions", "GetCountOfObjectsPropValFromDB", "")
            ' Any value already read is discarded, so every error path returns "-1".
            strResult = "-1"
            Resume ExitProc
        End Function

    End Module
End Namespace
