Imports App.AddressCheck
Namespace Pelvera.DirectoryServices
''' <summary>
''' The e-mail dialog for a report that is stored in report databases rather than held in a
''' DataTable: the rows of ExportQuery from each database are sent as one report.
''' </summary>
Partial Public Class Mailer

    Public Function ShowEmailDialogForMDB(ByRef ExportQuery As String, ByVal MDBFileName As String, ByVal IsCompareReport As Boolean, _
                    Optional ByVal CompareOptions As Dictionary(Of String, String) = Nothing, Optional ByVal CompareColumnName As String = "", _
                    Optional ByVal ToAddress As String = "", Optional ByVal MailSubject As String = "", Optional ByVal MailBodyText As String = "", _
                    Optional ByVal AttachmentFormat As String = "", Optional ByVal IsZipNeed As Boolean = False, Optional ByVal BccAddress As String = "", _
                    Optional ByVal ReportFilter As String = "", Optional ByVal CCList As List(Of String) = Nothing, Optional ByVal LicenseType As String = "") As EMailStaus
        Return ShowEmailDialogForMDB(ExportQuery, New List(Of String)(New String() {MDBFileName}), IsCompareReport, CompareOptions, CompareColumnName, _
                    ToAddress, MailSubject, MailBodyText, AttachmentFormat, IsZipNeed, BccAddress, ReportFilter, CCList, LicenseType)
    End Function

    ''' <summary>
    ''' Reads the rows of ExportQuery from every database of MDBFileList, in order, and shows them in
    ''' the e-mail dialog. A compare report gets a header that names the colour of each value of
    ''' CompareColumnName. ReportFilter, when given, keeps only the rows that match it. A database
    ''' that cannot be read gives Failure.
    ''' </summary>
    Public Function ShowEmailDialogForMDB(ByRef ExportQuery As String, ByVal MDBFileList As List(Of String), ByVal IsCompareReport As Boolean, _
                    Optional ByVal CompareOptions As Dictionary(Of String, String) = Nothing, Optional ByVal CompareColumnName As String = "", _
                    Optional ByVal ToAddress As String = "", Optional ByVal MailSubject As String = "", Optional ByVal MailBodyText As String = "", _
                    Optional ByVal AttachmentFormat As String = "", Optional ByVal IsZipNeed As Boolean = False, Optional ByVal BccAddress As String = "", _
                    Optional ByVal ReportFilter As String = "", Optional ByVal CCList As List(Of String) = Nothing, Optional ByVal LicenseType As String = "") As EMailStaus
        Dim ReportTable As New DataTable(ReportName)
        Dim objConnection As Object = Nothing
        Dim objRecordset As Object = Nothing
        Try
            For Each MDBFileName As String In MDBFileList
                objConnection = CreateObject("ADODB.Connection")
                objConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & MDBFileName)
                objRecordset = objConnection.Execute(ExportQuery)
                For Each objField As Object In objRecordset.Fields
                    If Not ReportTable.Columns.Contains(objField.Name) Then ReportTable.Columns.Add(objField.Name)
                Next
                Do While Not objRecordset.EOF
                    Dim ReportRow As DataRow = ReportTable.NewRow()
                    For Each objField As Object In objRecordset.Fields
                        ReportRow(objField.Name) = If(objField.Value Is Nothing, DBNull.Value, objField.Value)
                    Next
                    ReportTable.Rows.Add(ReportRow)
                    objRecordset.MoveNext()
                Loop
                objRecordset.Close()
                objConnection.Close()
                objConnection = Nothing
            Next
            If Not String.IsNullOrEmpty(ReportFilter) Then
                ReportTable.DefaultView.RowFilter = ReportFilter
                ReportTable = ReportTable.DefaultView.ToTable()
            End If
            If IsCompareReport AndAlso CompareOptions IsNot Nothing Then
                Dim Legend As New List(Of String)
                For Each CompareOption As KeyValuePair(Of String, String) In CompareOptions
                    Legend.Add(CompareOption.Key & ": " & CompareOption.Value)
                Next
                AddReportHeader(CompareColumnName, String.Join(", ", Legend.ToArray()))
            End If
        Catch ex As Exception
            DirectoryServicesHelper.WriteToLogFile(errorSource, "ShowEmailDialogForMDB", ex.Message, ErrorLogFileName, 0)
            If objConnection IsNot Nothing Then objConnection.Close()
            Return EMailStaus.Failure
        End Try
        Return ShowEmailDialog(ReportTable)
    End Function
End Class
End Namespace
