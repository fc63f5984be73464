Imports System.Data.OleDb
Imports System.IO

''' <summary>
''' Exports a report from a report database into an HTML or CSV file through CustomHTMLExport or
''' CustomCSVExport. The constructor creates the writer and starts the file; the caller passes that
''' writer back to the export calls and closes the file with EndCustomExportprocess. The writer
''' stays Nothing when no file was chosen or the format has no writer, and then nothing is exported.
''' </summary>
Public Class Main
    Private Const CLS_NAME As String = "Pelvera.ReportServices - Main"
    Private ProductLongName As String
    Private ProductVersion As String
    Private IsEval As Boolean
    Private ReportName As String
    Private ReportHeaders As Dictionary(Of String, String)

    ''' <summary>
    ''' Interactive export: asks for the file in a save dialog, which offers DefaultExportFormat
    ''' first. ReportInteractive receives the writer, or stays Nothing when the dialog is cancelled.
    ''' </summary>
    Public Sub New(ByVal ProductLongName As String, ByVal ProductShortName As String, ByVal ProductVersion As String, _
                   ByVal AppPath As String, ByVal ErrorLogFileName As String, ByVal IsEval As Boolean, _
                   ByVal ReportName As String, ByVal ReportTime As String, ByRef ReportInteractive As Object, _
                   ByVal ReportHeaders As Dictionary(Of String, String), ByVal MaxAllowedUnits As Long, _
                   ByVal DefaultExportFormat As String, ByVal IsScheduleMode As Boolean, ByVal EvalRecordCount As Integer, _
                   ByVal LicenseType As String)
        Initialize(ProductLongName, ProductVersion, ErrorLogFileName, IsEval, ReportName, ReportHeaders, EvalRecordCount)
        Try
            Using dlgSave As New SaveFileDialog
                dlgSave.Title = "Export " & ReportName
                dlgSave.Filter = "HTML files (*.html)|*.html|CSV files (*.csv)|*.csv"
                dlgSave.FilterIndex = If(String.Equals(DefaultExportFormat, "CSV", StringComparison.InvariantCultureIgnoreCase), 2, 1)
                dlgSave.InitialDirectory = AppPath
                dlgSave.FileName = ReportName
                If dlgSave.ShowDialog() = DialogResult.OK Then
                    ReportInteractive = CreateExporter(If(dlgSave.FilterIndex = 2, "CSV", "HTML"), dlgSave.FileName)
                End If
            End Using
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, CLS_NAME, "New")
        End Try
    End Sub

    ''' <summary>
    ''' Scheduled export: the file is ExportPath\ReportName with the extension of ExportFormat.
    ''' ExportSettings receives the writer, or stays Nothing for a format without a writer.
    ''' </summary>
    Public Sub New(ByVal ProductLongName As String, ByVal ProductShortName As String, ByVal ProductVersion As String, _
                   ByVal ExportPath As String, ByVal ErrorLogFileName As String, ByVal IsEval As Boolean, _
                   ByVal ReportName As String, ByVal ReportTime As String, ByVal ExportFormat As String, _
                   ByRef ExportSettings As Object, ByVal ReportHeaders As Dictionary(Of String, String), ByVal EvalRecordCount As Integer)
        Initialize(ProductLongName, ProductVersion, ErrorLogFileName, IsEval, ReportName, ReportHeaders, EvalRecordCount)
        Try
            ExportSettings = CreateExporter(ExportFormat, Path.Combine(ExportPath, ReportName & "." & LCase(ExportFormat)))
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, CLS_NAME, "New")
        End Try
    End Sub

    Private Sub Initialize(ByVal ProductLongName As String, ByVal ProductVersion As String, ByVal ErrorLogFileName As String, ByVal IsEval As Boolean, _
                           ByVal ReportName As String, ByVal ReportHeaders As Dictionary(Of String, String), ByVal EvalRecordCount As Integer)
        Me.ProductLongName = ProductLongName
        Me.ProductVersion = ProductVersion
        Me.IsEval = IsEval
        Me.ReportName = ReportName
        Me.ReportHeaders = ReportHeaders
        mGlob.ErrorLogFileName = ErrorLogFileName
        ' 0 keeps the default limit.
        If EvalRecordCount > 0 Then
            mGlob.EVAL_RECORD_COUNT = EvalRecordCount
        End If
    End Sub

    ''' <summary>
    ''' Creates the writer of the format, gives it the report headers and starts the file. Returns
    ''' Nothing for a format other than HTML or CSV.
    ''' </summary>
    Private Function CreateExporter(ByVal ExportFormat As String, ByVal FileName As String) As Object
        Dim objExporter As Object
        Select Case UCase(ExportFormat)
            Case "HTML"
                objExporter = New CustomHTMLExport
            Case "CSV"
                objExporter = New CustomCSVExport
            Case Else
                WriteToLog(0, "Export format " & ExportFormat & " is not supported.", CLS_NAME, "CreateExporter")
                Return Nothing
        End Select
        With objExporter
            .ReportName = ReportName
            .Productname = ProductLongName
            .ProductVersion = ProductVersion
            .InputFileName = FileName
            .IsEval = IsEval
            If ReportHeaders IsNot Nothing Then
                For Each Header As KeyValuePair(Of String, String) In ReportHeaders
                    .AddReportHeader(Header.Key, Header.Value)
                Next
            End If
            .StartReportProcessing()
        End With
        Return objExporter
    End Function

    ''' <summary>
    ''' Appends the rows that strQuery selects from the report database to the writer.
    ''' </summary>
    Public Sub ExportReportsInteractivewithMDB(ByVal ReportInteractive As Object, ByVal MDBFileName As String, ByVal strQuery As String, ByVal IsHighlightNeeded As Boolean, _
                                               Optional ByVal ItemstoHighlightwithColor As Dictionary(Of String, String) = Nothing, Optional ByVal Columnkey As String = "")
        ScheduleReportExportMDB(ReportInteractive, MDBFileName, strQuery, IsHighlightNeeded, ItemstoHighlightwithColor, Columnkey, Nothing, Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Appends the rows that strQuery selects from the report database to the writer, with every
    ''' column of the query. Failures are logged.
    ''' </summary>
    Public Sub ScheduleReportExportMDB(ByVal ExportSettings As Object, ByVal MDBFileName As String, ByVal strQuery As String, ByVal IsHighlightNeeded As Boolean, _
                                       ByVal ItemstoHighlightwithColor As Dictionary(Of String, String), ByVal Columnkey As String, _
                                       ByVal ItemstoHiglight As List(Of String), ByVal PermissionstoHighlight As List(Of String), ByVal AccounttoHighlight As List(Of String))
        Dim objConnection As OleDbConnection = Nothing
        Dim objReader As OleDbDataReader = Nothing
        Try
            If String.IsNullOrEmpty(strQuery) Then
                WriteToLog(0, "Export query is empty for " & MDBFileName, CLS_NAME, "ScheduleReportExportMDB")
                Exit Sub
            End If
            objConnection = New OleDbConnection("Provider = Microsoft.jet.oledb.4.0; data source = " & MDBFileName)
            objConnection.Open()
            objReader = New OleDbCommand(strQuery, objConnection).ExecuteReader()
            Dim Headers As New List(Of String)
            For iCounter As Integer = 0 To objReader.FieldCount - 1
                Headers.Add(objReader.GetName(iCounter))
            Next
            ExportSettings.AppendDatareaderforMDB(objReader, Headers, IsHighlightNeeded, ItemstoHighlightwithColor, Columnkey, ItemstoHiglight, PermissionstoHighlight, AccounttoHighlight)
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, CLS_NAME, "ScheduleReportExportMDB")
        Finally
            If objReader IsNot Nothing Then objReader.Close()
            If objConnection IsNot Nothing Then objConnection.Close()
        End Try
    End Sub

    ''' <summary> Closes the report file of the writer.</summary>
    Public Sub EndCustomExportprocess(ByVal ExportSettings As Object)
        Try
            ExportSettings.EndReportProcessing()
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, CLS_NAME, "EndCustomExportprocess")
        End Try
    End Sub

End Class
