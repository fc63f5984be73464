' Holds everything a report e-mail needs: product names, report name, export and log paths, the
' eval flag and record count, SMTP server, sender and optional headers. ShowEmailDialog copies
' these into an EmailReportForm, shows it modally and, unless it is cancelled, keeps the server
' and sender the user ended with for later calls. SendMailInScheduleMode needs no UI. It renders
' the table into a time-stamped subfolder of ExportPath, picks the attachment, sends it through
' DirectoryServicesHelper.SendEmail and deletes that subfolder. Headers must be added before
' either call. Errors are written to the error log rather than thrown, and the two send paths then
' return Failure.
Imports System.IO
Imports App.AddressCheck
Namespace Pelvera.DirectoryServices
Public Class Mailer

#Region "Variable Declaration"
    ''' <summary>
    ''' Source tag passed with every log entry this class writes.
    ''' </summary>
    Private Const errorSource As String = " Pelvera.DirectoryServices.Mailer"
    ''' <summary>
    ''' The eval flag and record count are not used here; they are only passed on to the form and to
    ''' the report rendering.
    ''' </summary>
    Private IsevalPeriod As Boolean
    Private EValRecordCount As Integer
    Private ErrorLogFileName As String
    Private ExportPath As String
    Private ReportName As String
    Private ProductLongName As String
    Private ProductShortName As String
    Private ProductShortVersion As String
    Private _SMTPServerName As String
    Private _fromAddress As String
    ''' <summary>
    ''' Created on the first accepted AddReportHeader call; if no header was added, the form and the
    ''' report rendering receive Nothing.
    ''' </summary>
    Private dic As Dictionary(Of String, String)

#End Region

#Region "Constructor"
    ''' <summary>
    ''' Server and sender stay Nothing here, so SendMailInScheduleMode returns Failure until they
    ''' are set through the properties.
    ''' </summary>
    Public Sub New(ByVal ProductLongName As String, ByVal ProductShortName As String, ByVal ProductShortVersion As String, _
                    ByVal ReportName As String, ByVal ExportPath As String, ByVal ErrorLogFileName As String, ByVal ISeValVersion As Boolean, _
                    ByVal evalRecordCount As Integer)
        Me.ProductLongName = ProductLongName
        Me.ProductShortName = ProductShortName
        Me.ProductShortVersion = ProductShortVersion
        Me.ReportName = ReportName
        Me.ExportPath = ExportPath
        Me.ErrorLogFileName = ErrorLogFileName
        Me.IsevalPeriod = ISeValVersion
        Me.EValRecordCount = evalRecordCount
    End Sub

    ''' <summary>
    ''' SMTPServerName is ByRef but only read, so the caller's variable is left unchanged; the
    ''' sender stays Nothing.
    ''' </summary>
    Public Sub New(ByVal ProductLongName As String, ByVal ProductShortName As String, ByVal ProductShortVersion As String, _
                    ByVal ReportName As String, ByVal ExportPath As String, ByVal ErrorLogFileName As String, ByVal ISeValVersion As Boolean, _
                    ByVal evalRecordCount As Integer, ByRef SMTPServerName As String)
        Me.ProductLongName = ProductLongName
        Me.ProductShortName = ProductShortName
        Me.ProductShortVersion = ProductShortVersion
        Me.ReportName = ReportName
        Me.ExportPath = ExportPath
        Me.ErrorLogFileName = ErrorLogFileName
        Me.IsevalPeriod = ISeValVersion
        Me.EValRecordCount = evalRecordCount
        Me._SMTPServerName = SMTPServerName
    End Sub

    Public Sub New(ByVal ProductLongName As String, ByVal ProductShortName As String, ByVal ProductShortVersion As String, _
                   ByVal ReportName As String, ByVal ExportPath As String, ByVal ErrorLogFileName As String, ByVal ISeValVersion As Boolean, _
                   ByVal evalRecordCount As Integer, ByRef SMTPServerName As String, ByRef FromAddress As String)
        Me.ProductLongName = ProductLongName
        Me.ProductShortName = ProductShortName
        Me.ProductShortVersion = ProductShortVersion
        Me.ReportName = ReportName
        Me.ExportPath = ExportPath
        Me.ErrorLogFileName = ErrorLogFileName
        Me.IsevalPeriod = ISeValVersion
        Me.EValRecordCount = evalRecordCount
        Me._SMTPServerName = SMTPServerName
        Me._fromAddress = FromAddress
    End Sub
#End Region

#Region "Properties"
    ''' <summary>
    ''' ShowEmailDialog overwrites this with the form's value whenever the dialog is not cancelled.
    ''' </summary>
    Public Property SMTPServerName() As String
        Get
            Return Me._SMTPServerName
        End Get
        Set(ByVal value As String)
            Me._SMTPServerName = value
        End Set
    End Property

    Public Property FromAddress() As String
        Get
            Return Me._fromAddress
        End Get
        Set(ByVal value As String)
            Me._fromAddress = value
        End Set
    End Property

    ''' <summary>
    ''' The server of the report's connection, which the E-mail window's address book and name
    ''' checks search. It is shared with them, so it holds for every later dialog as well.
    ''' </summary>
    Public Property DirectoryServerName() As String
        Get
            Return DirectoryServicesHelper.gServerName
        End Get
        Set(ByVal value As String)
            DirectoryServicesHelper.gServerName = value
        End Set
    End Property
#End Region

#Region "Function"
    ''' <summary>
    ''' An empty or Nothing name or value is skipped without logging. A repeated name makes
    ''' Dictionary.Add throw, which is logged, and the first value is kept.
    ''' </summary>
    Public Sub AddReportHeader(ByVal HeaderName As String, ByVal HeaderValue As String)
        Try
            If Not String.IsNullOrEmpty(HeaderName) AndAlso Not String.IsNullOrEmpty(HeaderValue) Then
                If dic Is Nothing Then
                    dic = New Dictionary(Of String, String)
                End If
                dic.Add(HeaderName, HeaderValue)
            End If


        Catch ex As Exception
            DirectoryServicesHelper.WriteToLogFile(errorSource, "AddReportHeader", ex.Message, ErrorLogFileName, 0)
        End Try
    End Sub

    ''' <summary>
    ''' A Nothing table is logged and gives Failure without any UI; otherwise the result is Cancel
    ''' or Success.
    ''' </summary>
    Public Function ShowEmailDialog(ByVal SourceDataTable As DataTable) As EMailStaus
        Dim Status As EMailStaus = EMailStaus.None
        Try
            If SourceDataTable IsNot Nothing Then
                Dim obj As New EmailReportForm
                With obj
                    .IsevalPeriod = IsevalPeriod
                    .EValRecordCount = EValRecordCount
                    .ErrorLogFileName = ErrorLogFileName
                    .ExportPath = ExportPath
                    .ReportName = ReportName
                    .ProductLongName = ProductLongName
                    .ProductShortName = ProductShortName
                    .ProductShortVersion = ProductShortVersion
                    .SMTPServerName = Me._SMTPServerName
                    .FromAddress = Me._fromAddress
                    ' The form gets the same dictionary instance, not a copy.
                    .ReportHeaders = dic
                    .ReportDataTable = SourceDataTable
                    ' Any result other than Cancel counts as Success, and the form's server and
                    ' sender are copied back.
                    If .ShowDialog() = Windows.Forms.DialogResult.Cancel Then
                        Status = EMailStaus.Cancel
                    Else
                        Me._SMTPServerName = .SMTPServerName
                        Me._fromAddress = .FromAddress
                        Status = EMailStaus.Success
                    End If
                    obj.Dispose()
                    obj = Nothing
                End With
            Else
                DirectoryServicesHelper.WriteToLogFile(errorSource, "ShowCheckNameDialog", "Report Datatable cannot be nothing", ErrorLogFileName, 0)
                Status = EMailStaus.Failure
            End If
        Catch ex As Exception
            DirectoryServicesHelper.WriteToLogFile(errorSource, "ShowCheckNameDialog", ex.Message, ErrorLogFileName, 0)
            Status = EMailStaus.Failure
        End Try
        Return Status
    End Function

    ''' <summary>
    ''' Returns Failure when the report name, SMTP server or an address is empty, sending fails,
    ''' or an exception is caught.
    ''' </summary>
    Public Function SendMailInScheduleMode(ByVal SourceDataTable As DataTable, ByVal ToAddress As String, ByVal MailSubject As String, _
                                            ByVal MailBodyText As String, ByVal AttachmentFormat As String, ByVal IsZipNeed As Boolean) As EMailStaus
        Dim AttachmentFilePath As String
        Dim errorDescription As String = String.Empty
        Dim Status As EMailStaus = EMailStaus.None
        Try
            If Not String.IsNullOrEmpty(Me._SMTPServerName) Then
                If Not String.IsNullOrEmpty(Me._fromAddress) And Not String.IsNullOrEmpty(ToAddress) Then
                    ' Folder name in MM-dd-yyyy-HH-mm-ss form, built from separate reads of Now;
                    ' it names the per-run subfolder under ExportPath.
                    Dim directoryName As String = Now.ToString("MM") & "-" & Now.ToString("dd") & "-" & Now.ToString("yyyy") & "-" & Now.ToString("HH") & "-" & Now.ToString("mm") & "-" & Now.ToString("ss")
                    ' This returns before anything is rendered or created on disk.
                    If String.IsNullOrEmpty(ReportName) Then
                        DirectoryServicesHelper.WriteToLogFile(errorSource, "SendMailInScheduleMode", "Report Name cannot be empty.", ErrorLogFileName, 0)
                        Return EMailStaus.Failure
                    End If
                    ' These replacements change the field itself, so later sends and dialogs see
                    ' the altered name, e.g. "Users: A/B" becomes "Users- A-B".
                    ReportName = ReportName.Replace(":", "-")
                    ReportName = ReportName.Replace("/", "-")
                    ReportName = ReportName.Replace("=", "-")
                    ReportName = ReportName.Replace("=", "-")
                    DirectoryServicesHelper.ShowReportViewerInNonInteractiveMode(SourceDataTable, Path.Combine(ExportPath, directoryName), AttachmentFormat, ProductLongName, ProductShortVersion, ProductShortName, ErrorLogFileName, _
                                    ExportPath, ReportName, IsevalPeriod, EValRecordCount, dic)
                    ' The expected attachment is ExportPath\folder\ReportName.format, e.g.
                    ' ...\Users.pdf with Users.zip beside it.
                    AttachmentFilePath = ExportPath & "\" & directoryName & "\" & ReportName & "." & AttachmentFormat
                    Dim attachedZipFileName As String = ExportPath & "\" & directoryName & "\" & ReportName & ".zip"
                    If Not Directory.Exists(ExportPath) Then
                        Directory.CreateDirectory(ExportPath)
                    End If
                    ' If the expected file is missing, the first file with the format's extension
                    ' anywhere under the run folder is used instead. Its zip name swaps the
                    ' extension, e.g. "Sub\Report 1.pdf" with format "pdf" becomes "Sub\Report
                    ' 1.zip". If nothing matches, the expected path is kept; if the folder itself
                    ' is missing, GetFiles throws and the call ends as Failure.
                    If Not File.Exists(AttachmentFilePath) Then
                        Dim files() As String = Directory.GetFiles(ExportPath & "\" & directoryName, "*." & AttachmentFormat, SearchOption.AllDirectories)
                        For Each fileName As String In files
                            AttachmentFilePath = fileName
                            attachedZipFileName = AttachmentFilePath.Remove(AttachmentFilePath.LastIndexOf(".") + 1, AttachmentFormat.Length) & "zip"
                            Exit For
                        Next
                    End If
                    ' errorDescription is logged below only if it is non-empty after the call.
                    If DirectoryServicesHelper.SendEmail(Me._fromAddress, ToAddress, MailSubject, MailBodyText, AttachmentFormat, SMTPServerName, AttachmentFilePath, IsZipNeed, attachedZipFileName,
                            ProductShortName, ProductLongName, ProductShortVersion, ErrorLogFileName, errorDescription, _fromAddress) Then
                        Me._SMTPServerName = SMTPServerName
                        Me._fromAddress = Me._fromAddress
                    Else
                        If Not String.IsNullOrEmpty(errorDescription) Then
                            DirectoryServicesHelper.WriteToLogFile(errorSource, "SendMailInScheduleMode", errorDescription, ErrorLogFileName, 0)
                        End If
                        Status = EMailStaus.Failure
                    End If
                    ' The run folder is removed recursively after both success and failure, so
                    ' neither the attachment nor the zip remains. An exception before this point
                    ' skips the removal.
                    If Directory.Exists(ExportPath & "\" & directoryName) Then
                        Directory.Delete(ExportPath & "\" & directoryName, True)
                    End If
                Else
                    DirectoryServicesHelper.WriteToLogFile(errorSource, "SendMailInScheduleMode", "From/To address cannot be empty.", ErrorLogFileName, 0)
                    Status = EMailStaus.Failure
                End If
            Else
                DirectoryServicesHelper.WriteToLogFile(errorSource, "SendMailInScheduleMode", "SMTP server name cannot be empty.", ErrorLogFileName, 0)
                Status = EMailStaus.Failure
            End If
            ' Status is still None only when the send succeeded, so that case becomes Success
            ' here.
            If Status = EMailStaus.None Then Status = EMailStaus.Success
        Catch ex As Exception
            DirectoryServicesHelper.WriteToLogFile(errorSource, "SendMailInScheduleMode", ex.Message, ErrorLogFileName, 0)
            Status = EMailStaus.Failure
        End Try
        Return Status
    End Function

#End Region

End Class
End Namespace
