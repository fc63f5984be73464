' Compares two report files (CSV, XLSX or HTML) using either SQL Server or an Access MDB file as
' the working store, and reads back the table that holds the differences. The constructor copies
' application details into shared variables and gives the caller a new ConversionSettings through
' its ByRef argument. Each compare method opens its store, drops any leftover result table, checks
' that both files exist and have an accepted extension, and then shows a modal progress dialog
' that receives the settings and this comparer. Each collect method reopens the store from the
' database name or MDB path that the matching compare call saved in shared variables, so a compare
' call has to run first.
Imports System.IO

Imports ReportComparison
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet

Namespace Pelvera.CompareReports
Public Class ReportComparer


    ''' <summary>
    ''' Callback signature that carries one string, the title of a message.
    ''' </summary>
    Public Delegate Sub OnCollectionChangeEventHandler(ByVal messageTitle As String)
    ''' <summary>
    ''' Callback signature that carries one string, the text of an error message.
    ''' </summary>
    Public Delegate Sub OnExceptionOccuredEventHandler(ByVal messageText As String)

    ''' <summary>
    ''' Both compare methods declare a local ProgressForm with this same name, which hides this
    ''' field inside those methods.
    ''' </summary>
    Private objFindDifference As ConversionSettings = Nothing
    ''' <summary>
    ''' Passed as the first argument of every WriteToLog call in this class, so each log entry names
    ''' the same module.
    ''' </summary>
    Private strModuleName As String = "Pelvera.CompareReports - Main"

#Region " Property Section "

    ''' <summary>
    ''' Declared WithEvents so this class can handle events raised by the dialog; each compare call
    ''' builds a new instance and clears it again in its Finally block.
    ''' </summary>
    Private WithEvents objProcessingDlg As clsDataComparisonProgress

#End Region
    ''' <summary>
    ''' The settings argument is ByRef, so the ConversionSettings built here replaces whatever the
    ''' caller passed in. Any exception is logged and not rethrown, which leaves the caller's
    ''' settings untouched if the failure happens before the assignment.
    ''' </summary>
    Public Sub New(ByVal ApplicationName As String, ByVal ApplicationShortName As String, _
            ByVal ApplicationVersion As String, ByVal ApplicationDirectoryPath As String, _
            ByVal ErrorLogFilePath As String, ByVal SourceFilePath As String, _
            ByVal TargetFilePath As String, ByVal AllReportHeaders As List(Of String), ByRef objReportsettings As Object)
        Try
            ' These are shared variables rather than fields, so the values stay in place for later
            ' log writes and for the MDB path built in CompareReportsUsingMDB.
            ErrLogFilePath = ErrorLogFilePath
            ProductFullName = ApplicationName
            ProductShortName = ApplicationShortName
            productVersion = ApplicationVersion
            AppPath = ApplicationDirectoryPath
            With objReportsettings
                ' The old settings object is replaced, not changed, so none of the caller's
                ' earlier values carry over; only the two file paths and the header list are set
                ' here.
                objReportsettings = New ConversionSettings
                objReportsettings.SourceFilePath = SourceFilePath
                objReportsettings.TargetFilePath = TargetFilePath
                objReportsettings.AllHeaderList = AllReportHeaders
            End With
            ' Shows the wait cursor while construction finishes.
            Cursor.Current = Cursors.WaitCursor
        Catch e As Exception
            WriteToLog(strModuleName, "main", e.Message, 0)
        End Try
    End Sub
    ''' <summary>
    ''' This Method collects the data from database and compare these two and throw the result data according to settings.
    ''' </summary>
    ''' <param name="ObjReportSettings">The Report settings to specify the compare result settings</param>
    ''' <param name="SqlServername">the SQL Database Servername</param>
    ''' <param name="SqlDatabasename">The SQL Database Name</param>
    ''' <param name="AuthenticationMode">The SQL Connection Authentication Mode(Windows,SQL or ANY)</param>
    ''' <param name="UserName">The SQL User Name</param>
    ''' <param name="Password">The SQL Password</param>
    ''' <remarks></remarks>
    Public Sub CompareReportsUsingSQL(ByVal ObjReportSettings As Object, ByVal SqlServername As String, _
                                   ByVal SqlDatabasename As String, ByVal AuthenticationMode As EnumAuthenticationMode, _
                                   ByVal UserName As String, ByVal Password As String)
        Dim objSQLConn As New SqlClient.SqlConnection
        Dim strDBName As String = ""
        Dim strFileName As String = ""
        Dim strQuery() As String
        ' These values go into shared variables because CollectResultDataFromSQL reads the
        ' database name back from them rather than taking parameters.
        strSQLServerName = SqlServername
        strSQLDBname = SqlDatabasename
        strSQLServerUserName = UserName
        strSQLServerUserPassword = Password
        CurrentAuthMode = AuthenticationMode

        Dim dtHeaders As System.Data.DataTable = Nothing 'null
        Dim objFindDifference As ProgressForm = Nothing
        Try
            Cursor.Current = Cursors.WaitCursor
            ' When the connection cannot be opened the method does nothing further: no message is
            ' shown and no dialog appears.
            If OpenSQLConnection(SqlDatabasename, objSQLConn) Then
                ' Dropping the result table first keeps rows from an earlier run out of this
                ' comparison.
                If (DoesTableExistsInDatabase(objSQLConn, RESULTANT_TABLE) = True) Then
                    ReDim strQuery(0)
                    strQuery(0) = "DROP TABLE [" & RESULTANT_TABLE & "]"
                    ' Joining the one-element array with an empty separator gives just the DROP
                    ' statement.
                    ExecuteQuery(Join(strQuery, ""), objSQLConn, "CompareReportsUsingSQL")
                End If

                ' ObjReportSettings is typed Object, so this and the later property reads are
                ' late-bound and fail at run time if the object lacks these members.
                ObjReportSettings.IsSQlSupported = True
                ' Each Exit Sub in these checks still runs the Finally block, so the SQL
                ' connection is closed on every early return.
                If File.Exists(ObjReportSettings.SourceFilePath) = False Then
                    MessageBox.Show("Base Report does not exist in the specified location.", ProductShortName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    WriteToLog(strModuleName, "CompareReportsUsingSQL", _
                               "Base Report does not exist in the specified location.", 0)
                    Exit Sub
                Else
                    ' The extension is upper-cased before the check, so "base.xlsx" gives ".XLSX"
                    ' and passes; ".XLS" or ".HTM" is rejected.
                    strDBName = Path.GetExtension(ObjReportSettings.SourceFilePath).ToUpper().Trim()
                    If strDBName <> ".CSV" AndAlso strDBName <> ".XLSX" AndAlso strDBName <> ".HTML" Then
                        MessageBox.Show("Invalid Base Report Format." & vbCrLf & vbCrLf & _
                                        "The file format should be HTML, CSV, XLSX.", ProductShortName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        WriteToLog(strModuleName, "CompareReportsUsingSQL", _
                                           "Invalid Base Report Format - '" & strDBName & "'. The file format should be HTML, CSV, XLSX.", 0)
                        Exit Sub
                    End If
                End If
                If File.Exists(ObjReportSettings.TargetFilePath) = False Then
                    MessageBox.Show("Compared Report does not exist in the specified location.", ProductShortName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    WriteToLog(strModuleName, "CompareReportsUsingSQL", _
                               "Compared Report does not exist in the specified location.", 0)
                    Exit Sub
                Else
                    ' The target file goes through the same existence and extension checks as the
                    ' source file.
                    strFileName = Path.GetExtension(ObjReportSettings.TargetFilePath).ToUpper().Trim()
                    If strFileName <> ".CSV" AndAlso strFileName <> ".XLSX" AndAlso strFileName <> ".HTML" Then
                        MessageBox.Show("Invalid Compared Report Format." & vbCrLf & vbCrLf & _
                                        "The file format should be HTML, CSV, XLSX.", ProductShortName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        WriteToLog(strModuleName, "CompareReportsUsingSQL", _
                                           "Invalid Compared Report Format. The file format should be HTML, CSV, XLSX.", 0)
                        Exit Sub
                    End If
                End If

                ' The progress wrapper gets the form, the settings and this comparer; the cancel
                ' button is shown but starts out disabled.
                objProcessingDlg = New clsDataComparisonProgress
                objFindDifference = New ProgressForm
                objFindDifference.mCanAlert = False
                objFindDifference.gReportSettings = ObjReportSettings
                objProcessingDlg.ProgressDialog = objFindDifference
                objProcessingDlg.DataCollectorObject = Me
                objProcessingDlg.ShowCancelButton(True)
                objProcessingDlg.CancelButtonEnabled = False
                ' ShowDialog blocks until the dialog closes, and only after that does CloseDialog
                ' run.
                objProcessingDlg.ShowDialog()
                objProcessingDlg.CloseDialog()

            End If

        Catch e As Exception
            WriteToLog(strModuleName, "CompareReportsUsingSQL", e.Message, 0)
        Finally
            If objProcessingDlg IsNot Nothing Then
                objProcessingDlg = Nothing
            End If
            If objFindDifference Is Nothing = False Then
                objFindDifference.Dispose()
                objFindDifference = Nothing
            End If
            ' This check tests the settings argument, but the line inside clears the progress
            ' wrapper.
            If ObjReportSettings Is Nothing = False Then
                objProcessingDlg = Nothing
            End If
            ' The connection is closed and disposed even when validation ended the method early.
            If objSQLConn Is Nothing = False Then
                objSQLConn.Close()
                objSQLConn.Dispose()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' This Method collects the data from database and compare these two and throw the result data according to settings.
    ''' </summary>
    ''' <param name="ObjReportSettings">The Report settings to specify the compare result settings</param>
    ''' <param name="MDBDatabaseName">The Access Database Name</param>
    ''' <remarks></remarks>
    Public Sub CompareReportsUsingMDB(ByVal ObjReportSettings As Object, ByVal MDBDatabaseName As String)
        Dim mcnt As Object = Nothing
        Dim objCMD As Object = CreateObject("ADODB.Command")
        Dim objFindDifference As ProgressForm = Nothing
        Dim strDBName As String = ""
        Dim strFileName As String = ""
        Try
            ' The MDB path is stored in a shared variable because CollectResultDataFromMDB reopens
            ' the same file through it.
            MDBFilePath = AppPath & "\" & MDBDatabaseName
            ' Dir is called with the read-only, system and hidden attribute flags so that it also
            ' finds files carrying those attributes; an empty result means the file is missing, so
            ' an MDB file is created first.
            If Len(Trim(Dir(MDBFilePath, vbReadOnly + vbSystem + vbHidden))) = 0 Then
                Call CreateMDB(MDBFilePath)
            End If
            'Connection Opening
            If OpenConnection(mcnt, MDBFilePath) Then
                ' Sets the flag to False so that later code reading the settings knows the MDB
                ' path is used rather than SQL Server.
                ObjReportSettings.IsSQlSupported = False
                'To Delete ResultTable
                If DoesTableExistsInMDB(MDBFilePath, RESULTANT_TABLE) Then
                    'Drop query for the table
                    With objCMD
                        .ActiveConnection = mcnt
                        .CommandText = "DROP TABLE [" & RESULTANT_TABLE & "]"
                        .Execute
                    End With
                End If

                'Handling the exceptions for base and target file
                If File.Exists(ObjReportSettings.SourceFilePath) = False Then
                    MessageBox.Show("Base Report does not exist in the specified location.", ProductShortName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    WriteToLog(strModuleName, "CompareReportsUsingMDB", _
                               "Base Report does not exist in the specified location.", 0)
                    Exit Sub
                Else
                    strDBName = Path.GetExtension(ObjReportSettings.SourceFilePath).ToUpper().Trim()
                    If strDBName <> ".CSV" AndAlso strDBName <> ".XLSX" AndAlso strDBName <> ".HTML" Then
                        MessageBox.Show("Invalid Base Report Format." & vbCrLf & vbCrLf & _
                                        "The file format should be HTML, CSV, XLSX.", ProductShortName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        WriteToLog(strModuleName, "CompareReportsUsingMDB", _
                                           "Invalid Base Report Format - '" & strDBName & "'. The file format should be HTML, CSV, XLSX.", 0)
                        Exit Sub
                    End If
                End If
                If File.Exists(ObjReportSettings.TargetFilePath) = False Then
                    MessageBox.Show("Compared Report does not exist in the specified location.", ProductShortName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    WriteToLog(strModuleName, "CompareReportsUsingMDB", _
                               "Compared Report does not exist in the specified location.", 0)
                    Exit Sub
                Else
                    strFileName = Path.GetExtension(ObjReportSettings.TargetFilePath).ToUpper().Trim()
                    If strFileName <> ".CSV" AndAlso strFileName <> ".XLSX" AndAlso strFileName <> ".HTML" Then
                        MessageBox.Show("Invalid Compared Report Format." & vbCrLf & vbCrLf & _
                                        "The file format should be HTML, CSV, XLSX.", ProductShortName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        WriteToLog(strModuleName, "CompareReportsUsingMDB", _
                                           "Invalid Compared Report Format - '" & strFileName & "'. The file format should be HTML, CSV, XLSX.", 0)
                        Exit Sub
                    End If
                End If
                ' This is the same dialog setup as the SQL path; only the flag set earlier tells
                ' the two stores apart.
                objProcessingDlg = New clsDataComparisonProgress
                objFindDifference = New ProgressForm
                objFindDifference.mCanAlert = False

                objFindDifference.gReportSettings = ObjReportSettings
                objProcessingDlg.ProgressDialog = objFindDifference
                objProcessingDlg.DataCollectorObject = Me
                objProcessingDlg.ShowCancelButton(True)
                objProcessingDlg.CancelButtonEnabled = False

                'It collects the data and compared the changes
                objProcessingDlg.ShowDialog()
                objProcessingDlg.CloseDialog()
            End If

        Catch e As Exception
            WriteToLog(strModuleName, "CompareReportsUsingMDB", e.Message, 0)
        Finally
            ' The ADO connection is closed through the shared helper whenever it was created,
            ' including after an early exit.
            If mcnt Is Nothing = False Then
                CloseConnection(mcnt)
            End If
            If objProcessingDlg IsNot Nothing Then
                objProcessingDlg = Nothing
            End If
            If objFindDifference Is Nothing = False Then
                objFindDifference.Dispose()
                objFindDifference = Nothing
            End If
            ' The ADODB command is released only by setting the variable to Nothing; nothing is
            ' disposed or closed here.
            If objCMD Is Nothing = False Then
                objCMD = Nothing
            End If
        End Try
    End Sub
    ''' <summary>
    ''' This Method collects the changed data details from ResultTable.
    ''' </summary>
    ''' <remarks></remarks>
    Public Function CollectResultDataFromSQL() As System.Data.DataTable
        Dim strQry As String = ""
        Dim dtResult As System.Data.DataTable = Nothing 'null
        Dim objSQLConn As SqlClient.SqlConnection = Nothing 'null
        Try
            ' Uses the database name saved by CompareReportsUsingSQL, so calling this before any
            ' SQL compare opens whatever name is currently held in that variable.
            If OpenSQLConnection(strSQLDBname, objSQLConn) Then
                ' A missing result table, a failed connection or a null query result each return
                ' Nothing instead of an empty table.
                If (DoesTableExistsInDatabase(objSQLConn, RESULTANT_TABLE) = True) Then
                    strQry = "SELECT * FROM [" & RESULTANT_TABLE & "]"
                    dtResult = OpenDataTableWithQuery(strQry, objSQLConn, "CollectResultDataFromSQL")


                    If dtResult IsNot Nothing Then
                        ' Moves the last column to the front. For columns C1, C2, C3 the order
                        ' becomes C3, C1, C2, and the other columns keep their order.
                        dtResult.Columns(dtResult.Columns.Count - 1).SetOrdinal(0)
                        Return dtResult
                    Else
                        Return Nothing
                    End If
                Else
                    Return Nothing
                End If
            Else
                Return Nothing
            End If
        Catch e As Exception
            ' Exceptions are logged and Nothing is returned, so callers have to test for Nothing
            ' and cannot tell a failure from a missing table.
            WriteToLog(strModuleName, "CollectResultDataFromSQL", e.Message, 0)
            Return Nothing
        Finally
            If objSQLConn Is Nothing = False Then
                objSQLConn.Close()
                objSQLConn.Dispose()
            End If
        End Try
    End Function
    ''' <summary>
    ''' This Method is to collect the changed data details from ResultTable.
    ''' </summary>
    ''' <remarks></remarks>
    Public Function CollectResultDataFromMDB() As System.Data.DataTable
        Dim dtResult As System.Data.DataTable = Nothing
        Dim da As System.Data.OleDb.OleDbDataAdapter = Nothing
        Dim cnt As System.Data.OleDb.OleDbConnection
        Dim ds As System.Data.DataSet = Nothing
        Dim strQry As String = ""
        cnt = Nothing
        Try
            If OpenOLEDBConnection(cnt, MDBFilePath) Then
                If DoesTableExistsInMDB(MDBFilePath, RESULTANT_TABLE) Then
                    ' Unlike the SQL query, this one sorts the rows by the [Change Type] column,
                    ' so rows of the same change type come out together.
                    strQry = "SELECT * FROM [" & RESULTANT_TABLE & "] ORDER BY [Change Type]"
                    da = New System.Data.OleDb.OleDbDataAdapter(strQry, cnt)
                    ds = New System.Data.DataSet
                    ' The filled table is named "ResultTable" inside the DataSet. The lookup
                    ' below, spelled "Resulttable", still finds it, because a table-name lookup
                    ' falls back to a case-insensitive match when there is no exact one.
                    da.Fill(ds, "ResultTable")
                    Err.Clear()
                    If (ds.Tables("ResultTable").Rows.Count >= 0) Then
                        dtResult = ds.Tables("Resulttable")
                        ' The last column, which holds the change details, moves to index 0. With
                        ' columns A, B, Detail the order becomes Detail, A, B.
                        dtResult.Columns(dtResult.Columns.Count - 1).SetOrdinal(0) 'to move the columnthat contains the changed data details infirst column of datatable

                        Return dtResult
                    Else
                        Return Nothing
                    End If

                Else
                    Return Nothing
                End If
            Else
                Return Nothing
            End If
        Catch e As Exception
            ' After logging, no value is returned here, so the function ends with its default
            ' value of Nothing.
            WriteToLog(strModuleName, "CollectResultFromMDB", e.Message, 0)
        Finally
            'Cleaning the memory
            If cnt Is Nothing = False Then
                cnt.Close()
                cnt = Nothing
            End If
            If da Is Nothing = False Then
                da.Dispose()
                da = Nothing
            End If
        End Try
    End Function

End Class
End Namespace
