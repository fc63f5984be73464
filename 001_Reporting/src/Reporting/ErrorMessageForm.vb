' Shows a grid of errors collected for a report, or a table supplied by the caller, and can save
' the grid to a CSV file. On Load the grid is cleared and styled. When IsForDisplay is set, the
' grid is bound to DisplayTable with DisplayText as the caption; otherwise the first Activated
' event picks a loader by gobjReportInfo.ReportType. Each loader calls LoadErrorInfo one or more
' times, against the enumeration file and/or the report's database, and the blnDONot flag decides
' whether a call replaces or appends to rows from earlier calls. Callers must set IsForDisplay,
' DisplayText, DisplayTable or gobjReportInfo before the form loads, because Load and Activated
' read them.
Imports Microsoft.VisualBasic.Compatibility
Imports EVRENOManager60.Support.Common

Namespace Reporting
Friend Class ErrorMessageForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Guards the Activated handler so the error rows are queried once, not each time the form
    ''' regains focus; Load resets it.
    ''' </summary>
    Private blnActivated As Boolean

    ''' <summary>
    ''' Supplies the report type, IDs, host, domain, database name and error counts that decide
    ''' which error rows are queried; read only when IsForDisplay is False.
    ''' </summary>
    Public gobjReportInfo As ReportInfo

    Private Const UnableToCollectText As String = "Unable to collect the following information:"

    ''' <summary>
    ''' Set by LoadErrorInfo once a query returns rows; LoadIISLogAnayzerStatus passes it as the
    ''' keep-rows flag so later IDs append instead of clearing.
    ''' </summary>
    Private blnRowsLoaded As Boolean

    ''' <summary>
    ''' When True the form shows DisplayTable and DisplayText, hides Save and queries no database.
    ''' </summary>
    Public IsForDisplay As Boolean = False

    Public DisplayText As String

    Public DisplayTable As DataTable
    Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub
    ''' <summary>
    ''' Writes a header block and then every grid row, each cell quoted through DoubleQuotes and
    ''' followed by a comma, to a file under CurrentPath named with the current date and time. On
    ''' any error a message is shown, the error is logged, and control resumes at EventExitSub,
    ''' which closes the form on both paths.
    ''' </summary>
    Private Sub cmdSave_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSave.Click
        On Error GoTo err_Renamed
        Dim intRowCount As Integer
        Dim intColCount As Integer
        Dim strFileName As String
        Dim intFileNum As Integer
        ' Colons in the time text become dots because Windows file names cannot contain colons, so
        ' a time shown as 14:05:09 gives 14.05.09 in the name.
        strFileName = CurrentPath("Saved Log (" & VB6.Format(Today, "yyyy-mm-dd") & " " & (Replace(TimeOfDay, ":", ".")) & ").csv")
        intFileNum = FreeFile()
        ' Len of Dir's result is nonzero only when the file exists, so an earlier file with the
        ' same name is deleted before writing.
        If Len(Dir(strFileName)) Then
            Kill(strFileName)
        End If
        FileOpen(intFileNum, strFileName, OpenMode.Output)
        PrintLine(intFileNum, "ARK for Active Directory (EVRENO) v9.0")
        PrintLine(intFileNum, "-----------------------------------------------------------------------------------------------------------")
        PrintLine(intFileNum, "Copyright (c) 2006 - 2017 Pelvera Software Systems Private Limited. All Rights Reserved.")
        PrintLine(intFileNum, "-----------------------------------------------------------------------------------------------------------")
        ' The machine name comes from the COMPUTERNAME environment variable; the header date is
        ' month-day-year while the file name uses year-month-day.
        PrintLine(intFileNum, "Current Server   : " & (Environ("COMPUTERNAME")))
        PrintLine(intFileNum, "-----------------------------------------------------------------------------------------------------------")
        PrintLine(intFileNum, "Date             : " & (VB6.Format(Today, "mm-dd-yyyy")))
        PrintLine(intFileNum, "Time             : " & (VB6.Format(TimeOfDay, "hh:mm:ss")))
        PrintLine(intFileNum, "-----------------------------------------------------------------------------------------------------------")
        With grdError
            For intRowCount = 0 To .RowCount - 1
                For intColCount = 0 To .ColumnCount - 1
                    ' Only data rows are written, not column headers, and every line ends with a
                    ' trailing comma.
                    Print(intFileNum, ReportFunctions.DoubleQuotes(.Rows(intRowCount).Cells(intColCount).Value.ToString) & ",")
                Next intColCount
                PrintLine(intFileNum, "")
            Next intRowCount
        End With
EventExitSub:
        ' intFileNum is assigned by FreeFile before any file work, so this check closes the file
        ' on both the normal and the error path.
        If intFileNum > 0 Then
            FileClose(intFileNum)
        End If
        Me.Close()
        Exit Sub
err_Renamed:
        MsgBox("The following error occurred saving the report status:" & vbNewLine & Err.Description, MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "EVRENO")
        StartupHelpers.WriteToLog(Err.Number, Err.Description, "frmErrMsg", "cmdSave_Click", "")
        Resume EventExitSub
    End Sub
    ''' <summary>
    ''' After the chosen loader fills the grid, the caption changes from the loading text set in
    ''' Load to UnableToCollectText.
    ''' </summary>
    Private Sub frmErrorMsg_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Activated
        If blnActivated Then Exit Sub
        blnActivated = True
        Me.Refresh()
        If Not IsForDisplay Then
            ' The report types of this version log their errors as the first case's do, under the
            ' report's ID in the enumeration and report databases.
            Select Case gobjReportInfo.ReportType
                Case ReportTypeEnum.AccountAttributeReport, ReportTypeEnum.AccountStatusReport, ReportTypeEnum.GroupMemberReport, ReportTypeEnum.GroupInventoryReport, ReportTypeEnum.InactiveAccountLogonReport, ReportTypeEnum.NewAccountReport, ReportTypeEnum.ExchangeMailboxReport, ReportTypeEnum.AccountAttributeSummaryReport
                    LoadComplexReportStatus()
                Case ReportTypeEnum.FileAuditingReport, ReportTypeEnum.DomainControllerAuditingReport
                    LoadIISLogAnayzerStatus()
                Case ReportTypeEnum.ExchangeMsgTrackingReport
                    LoadMessageTrackingLogReportStatus()
                Case Else
                    LoadComplexReportStatus()
            End Select
            lblDescription.Text = UnableToCollectText
            If cmdClose.Enabled Then cmdClose.Focus()
        End If
    End Sub
    ''' <summary>
    ''' Rows from the report databases are loaded later, in Activated, so the form is already
    ''' showing its loading caption while the queries run.
    ''' </summary>
    Private Sub frmErrorMsg_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        blnRowsLoaded = False
        blnActivated = False
        Me.Text = "EVRENO"

        lblDescription.Text = "Loading report status..."
        ClearTableDisplay()
        FillReportStatus()
    End Sub
    ''' <summary>
    ''' Opens the database named by strrptDBName and reads tblError rows whose Src is the source
    ''' host, this computer or, when given, the domain, and whose ReportName is the ID, sorted by
    ''' Src. If rows exist and blnDONot is False, the grid is emptied first, so a False call
    ''' replaces earlier rows and a True call appends. If nothing matches, the grid is left as it
    ''' was. The exit path closes the recordset and connection and releases the window lock.
    ''' </summary>
    Private Sub LoadErrorInfo(ByVal strSourceHostName As String, ByVal strErrorReportID As String, ByVal strrptDBName As String, ByVal blnDONot As Boolean, Optional ByVal strDomianName As String = "")
        On Error GoTo err_Renamed
        Dim objDB As Object = Nothing
        Dim objSrc As Object = Nothing
        If ReportFunctions.OpenConnection(objDB, strrptDBName) Then
            Dim strNewLen As Single
            Dim strSQL As String
            ' The parenthesis opened here groups the Src alternatives so that the ReportName test
            ' applies to all of them; every value passes through Quotes before being joined in.
            strSQL = "Select * from [tblError] where " & "([Src] = " & ReportFunctions.Quotes(strSourceHostName) & " or [Src] = " & ReportFunctions.Quotes(Environ("COMPUTERNAME"))
            If Not String.IsNullOrEmpty(strDomianName) Then
                strSQL = strSQL + " or [Src] = " + ReportFunctions.Quotes(strDomianName)
            End If
            strSQL = strSQL + " ) and [ReportName] = " & ReportFunctions.Quotes(strErrorReportID) & " order by [Src]"
            If ReportFunctions.OpenRecordSet(objSrc, strSQL, objDB, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockReadOnly, ReportConstants.CursorLocation.adUseServer, True) Then
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                If Not objSrc.EOF Then
                    Me.Cursor = System.Windows.Forms.Cursors.Default
                    blnRowsLoaded = True
                    ' Passing the form handle suspends repainting while rows are added;
                    ' EventExitSub passes 0 to release the lock on every path.
                    ReportConstants.LockWindowUpdate(Me.Handle.ToInt32)
                    System.Windows.Forms.Application.DoEvents()
                    If Not blnDONot Then
                        grdError.DataSource = Nothing
                        grdError.RowCount = 0
                    End If
                    Do While Not objSrc.EOF
                        strNewLen = 0
                        ' lbltext serves as a measuring label: for each cell it takes the column's
                        ' width and the cell's text, and its height is read back to size the row.
                        lbltext.Height = VB6.TwipsToPixelsY(15)
                        ' Rows are added by raising RowCount, so the new row is always at index
                        ' RowCount - 1.
                        grdError.RowCount = grdError.RowCount + 1
                        grdError.Rows(grdError.RowCount - 1).Cells(0).Value = objSrc("TargetHost").value
                        lbltext.Width = grdError.Columns(0).Width
                        lbltext.Text = objSrc("TargetHost").value
                        ' strNewLen is reset to 0 for each row, so the first cell sets it and each
                        ' later cell can only raise it. With label heights of 240, 240 and 480,
                        ' the row gets 480 twips in pixels + 17.
                        strNewLen = IIf(strNewLen = 0, VB6.PixelsToTwipsY(lbltext.Height), IIf(strNewLen < VB6.PixelsToTwipsY(lbltext.Height), VB6.PixelsToTwipsY(lbltext.Height), strNewLen))
                        grdError.Rows(grdError.RowCount - 1).Cells(1).Value = objSrc("ErrorItemName").value
                        lbltext.Width = grdError.Columns(1).Width
                        lbltext.Text = objSrc("ErrorItemName").value
                        strNewLen = IIf(strNewLen = 0, VB6.PixelsToTwipsY(lbltext.Height), IIf(strNewLen < VB6.PixelsToTwipsY(lbltext.Height), VB6.PixelsToTwipsY(lbltext.Height), strNewLen))
                        grdError.Rows(grdError.RowCount - 1).Cells(2).Value = objSrc("ErrorMessage").value
                        lbltext.Width = grdError.Columns(2).Width
                        lbltext.Text = objSrc("ErrorMessage").value
                        strNewLen = IIf(strNewLen = 0, VB6.PixelsToTwipsY(lbltext.Height), IIf(strNewLen < VB6.PixelsToTwipsY(lbltext.Height), VB6.PixelsToTwipsY(lbltext.Height), strNewLen))
                        grdError.Rows(grdError.RowCount - 1).Height = CInt(VB6.TwipsToPixelsY(strNewLen)) + 13 + 4
                        objSrc.MoveNext()
                    Loop
                End If
            End If
        End If
        Application.DoEvents()
EventExitSub:
        If Not objSrc Is Nothing Then ReportFunctions.CloseRecordset(objSrc, True)
        If Not objDB Is Nothing Then ReportFunctions.CloseConnection(objDB)
        ReportConstants.LockWindowUpdate(0)
        Exit Sub
err_Renamed:

        MessageBox.Show("The following error occurred loading the report status:" & vbNewLine & Err.Description, "EVRENO", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        StartupHelpers.WriteToLog(Err.Number, Err.Description, "frmErrorMsg", "LoadErrorInfo", "")
        Resume EventExitSub
    End Sub
    ''' <summary>
    ''' Clears the grid and makes it read-only and full-row select, with wrapped text, rows
    ''' auto-sized to all cells, and the grid filling the form. In report mode it creates three
    ''' columns of a quarter, a quarter and half minus 3 of the grid width; a width of 800 gives
    ''' 200, 200 and 397. In display mode the columns come from binding DisplayTable.
    ''' </summary>
    Private Sub ClearTableDisplay()
        With grdError
            ReportFunctions.ClearDataGridViewContents(grdError)

            .AllowUserToAddRows = False
            .AllowUserToDeleteRows = False
            .AllowUserToResizeColumns = True
            .AllowUserToResizeRows = False
            .MultiSelect = False
            .ReadOnly = True
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCells
            .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
            .DefaultCellStyle.WrapMode = DataGridViewTriState.True
            .Anchor = (AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right)
            .Dock = DockStyle.Fill
            If Not IsForDisplay Then
                grdError.ColumnCount = 3
                .Columns(0).HeaderText = "Domain/Server"
                .Columns(1).HeaderText = "Information"
                .Columns(2).HeaderText = "Remarks"
                grdError.Columns(0).Width = CInt(grdError.Width / 4)
                grdError.Columns(1).Width = CInt(grdError.Width / 4)
                grdError.Columns(2).Width = CInt((grdError.Width / 2) - 3)
            End If
        End With
    End Sub

    ''' <summary>
    ''' The error counts act as booleans, so any nonzero count triggers a query. Enumeration errors
    ''' load first and replace the grid. Report-database errors then append if enumeration errors
    ''' were requested, and replace the grid otherwise.
    ''' </summary>
    Private Sub LoadComplexReportStatus()
        If gobjReportInfo.ADEnumerationErrorsCount Then
            'get the errors for the primary report generation
            LoadErrorInfo(gobjReportInfo.HostName, gobjReportInfo.ReportID, CurrentPath("EVRENOEnum.ark"), False)
        End If
        If gobjReportInfo.ReportErrorsCount Then
            If gobjReportInfo.ADEnumerationErrorsCount Then
                LoadErrorInfo(gobjReportInfo.HostName, gobjReportInfo.ReportID, gobjReportInfo.ReportDatabaseName, True, gobjReportInfo.DomainName)
            Else
                LoadErrorInfo(gobjReportInfo.HostName, gobjReportInfo.ReportID, gobjReportInfo.ReportDatabaseName, False, gobjReportInfo.DomainName)
            End If
        End If
    End Sub

    ''' <summary>
    ''' PrimaryReportID is used as an array, and each of its IDs is queried first in the enumeration
    ''' file and then in the report database. Because each call receives blnRowsLoaded, the first
    ''' call that finds rows clears the grid and every later call appends.
    ''' </summary>
    Private Sub LoadIISLogAnayzerStatus()
        Dim blnDONotDeleteTheExistingRows As Boolean
        Dim vararyTemp As Object
        Dim strReportID As String
        vararyTemp = gobjReportInfo.PrimaryReportID
        Dim iIndex As Short
        If gobjReportInfo.ADEnumerationErrorsCount Then
            'get the errors for the primary report generation
            For iIndex = LBound(vararyTemp) To UBound(vararyTemp)
                blnDONotDeleteTheExistingRows = blnRowsLoaded
                strReportID = vararyTemp(iIndex)
                LoadErrorInfo(gobjReportInfo.HostName, strReportID, CurrentPath("EVRENOEnum.ark"), blnDONotDeleteTheExistingRows)
            Next
        End If
        If gobjReportInfo.ReportErrorsCount Then
            For iIndex = LBound(vararyTemp) To UBound(vararyTemp)
                blnDONotDeleteTheExistingRows = blnRowsLoaded
                strReportID = vararyTemp(iIndex)
                LoadErrorInfo(gobjReportInfo.HostName, strReportID, gobjReportInfo.ReportDatabaseName, blnDONotDeleteTheExistingRows, gobjReportInfo.DomainName)
            Next
            strReportID = gobjReportInfo.ReportID
            blnDONotDeleteTheExistingRows = blnRowsLoaded
            ' This final call for the report's own ID passes no domain name and keeps any rows
            ' already loaded.
            LoadErrorInfo(gobjReportInfo.HostName, strReportID, gobjReportInfo.ReportDatabaseName, blnDONotDeleteTheExistingRows)
        End If
    End Sub

    Private Sub LoadExchangeMailFlowStatus()

        If gobjReportInfo.ADEnumerationErrorsCount Then
            'get the errors for the primary report generation
            LoadErrorInfo(gobjReportInfo.HostName, gobjReportInfo.ReportID, CurrentPath("EVRENOEnum.ark"), False)
        End If
        If gobjReportInfo.ReportErrorsCount Then
            If gobjReportInfo.ADEnumerationErrorsCount Then
                LoadErrorInfo(gobjReportInfo.HostName, gobjReportInfo.ReportID, gobjReportInfo.ReportDatabaseName, True, gobjReportInfo.DomainName)
            Else
                LoadErrorInfo(gobjReportInfo.HostName, gobjReportInfo.ReportID, gobjReportInfo.ReportDatabaseName, False, gobjReportInfo.DomainName)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Enumeration errors are read under ReportID, but report-database errors are read under the
    ''' first PrimaryReportID element, appending when enumeration errors were requested.
    ''' </summary>
    Private Sub LoadMessageTrackingLogReportStatus()
        If gobjReportInfo.ADEnumerationErrorsCount Then
            'get the errors for the primary report generation
            LoadErrorInfo(gobjReportInfo.HostName, gobjReportInfo.ReportID, CurrentPath("EVRENOEnum.ark"), False)
        End If
        If gobjReportInfo.ReportErrorsCount Then
            If gobjReportInfo.ADEnumerationErrorsCount Then
                LoadErrorInfo(gobjReportInfo.HostName, gobjReportInfo.PrimaryReportID(0).ToString, gobjReportInfo.ReportDatabaseName, True, gobjReportInfo.DomainName)
            Else
                LoadErrorInfo(gobjReportInfo.HostName, gobjReportInfo.PrimaryReportID(0).ToString, gobjReportInfo.ReportDatabaseName, False, gobjReportInfo.DomainName)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Acts only in display mode: it hides Save and the measuring label, shows DisplayText, and,
    ''' when a table is given, binds it with columns filling the width and attaches the CellPainting
    ''' handler.
    ''' </summary>
    Private Sub FillReportStatus()
        If IsForDisplay Then
            cmdSave.Visible = False
            lbltext.Visible = False
            lblDescription.Text = DisplayText
            If Not DisplayTable Is Nothing Then
                With grdError
                    .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
                    .DataSource = DisplayTable
                End With
                AddHandler Me.grdError.CellPainting, AddressOf grdError_CellPainting
            End If
        End If
    End Sub

    ''' <summary>
    ''' Attached only when DisplayTable is bound; every cell paint is passed to MergeSelectedRow
    ''' with 0 as its column argument.
    ''' </summary>
    Private Sub grdError_CellPainting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs)

        ReportFunctions.MergeSelectedRow(DirectCast(sender, DataGridView), 0, e)

    End Sub

End Class
End Namespace
