' Stand-in for the outside report viewer Pelvera.ReportViewer.Manager.Main, a renderer that is not
' to be had here. It holds only the members that the program calls (010's DirectoryServicesHelper)
' and renders the report table into a CSV or HTML file; other formats are not supported.
Imports System.IO
Imports System.Text

Namespace Pelvera.ReportViewer.Manager
    Public Class Main
        Private ReadOnly m_productLongName As String
        Private ReadOnly m_productShortVersion As String
        Private ReadOnly m_isEval As Boolean
        Private ReadOnly m_evalCount As Integer
        Private ReadOnly m_headers As New List(Of KeyValuePair(Of String, String))
        Private m_table As DataTable
        Private m_isLoaded As Boolean
        Private m_pageSetup As String = ""

        Public Sub New(ByVal productLongName As String, ByVal productShortVersion As String, ByVal productShortName As String, ByVal exportPath As String, ByVal errorLogFileName As String, ByVal isEval As Boolean, ByVal password As String, ByVal evalCount As Integer, ByVal option1 As Boolean, ByVal option2 As Boolean, ByVal option3 As Boolean, ByVal option4 As Boolean)
            m_productLongName = productLongName
            m_productShortVersion = productShortVersion
            m_isEval = isEval
            m_evalCount = evalCount
        End Sub

        Public Sub AddReportHeader(ByVal headerName As String, ByVal headerValue As String)
            m_headers.Add(New KeyValuePair(Of String, String)(headerName, headerValue))
        End Sub

        ' Page size and margins in inches; the HTML output carries them as an @page rule.
        Public Sub SetExportPageSetupSettings(ByVal isCustom As Boolean, ByVal pageWidth As Decimal, ByVal pageHeight As Decimal, ByVal orientation As String, ByVal leftMargin As Decimal, ByVal rightMargin As Decimal, ByVal topMargin As Decimal, ByVal bottomMargin As Decimal)
            Dim inv = Globalization.CultureInfo.InvariantCulture
            Dim width As Decimal = pageWidth, height As Decimal = pageHeight
            If String.Equals(orientation, "Landscape", StringComparison.OrdinalIgnoreCase) Then
                width = pageHeight : height = pageWidth
            End If
            m_pageSetup = String.Format(inv, "@page {{size:{0}in {1}in; margin:{2}in {3}in {4}in {5}in}}", width, height, topMargin, rightMargin, bottomMargin, leftMargin)
        End Sub

        Public Function CreateReportUsingDataTable(ByVal table As DataTable) As Boolean
            m_table = table
            Return table IsNot Nothing
        End Function

        Public Function LoadReportViewer() As Boolean
            m_isLoaded = m_table IsNot Nothing
            Return m_isLoaded
        End Function

        ' Writes <folder>\<reportName>.<format>.
        Public Sub Export(ByVal folder As String, ByVal reportName As String, ByVal format As String, ByVal overwrite As Boolean, ByVal password As String)
            If Not m_isLoaded Then Throw New InvalidOperationException("The report viewer is not loaded.")
            Dim fileName As String = Path.Combine(folder, reportName & "." & format)
            If File.Exists(fileName) AndAlso Not overwrite Then Throw New IOException("The file already exists: " & fileName)
            Directory.CreateDirectory(folder)
            Dim rows = m_table.Rows.Cast(Of DataRow)()
            If m_isEval Then rows = rows.Take(m_evalCount)
            Select Case format.ToLowerInvariant()
                Case "csv"
                    File.WriteAllText(fileName, RenderCsv(rows))
                Case "html", "htm"
                    File.WriteAllText(fileName, RenderHtml(rows))
                Case Else
                    Throw New NotSupportedException("The report viewer stand-in writes only CSV and HTML, not " & format & ".")
            End Select
        End Sub

        Private Function RenderCsv(ByVal rows As IEnumerable(Of DataRow)) As String
            Dim sb As New StringBuilder()
            sb.AppendLine(CsvField(m_productLongName & " v" & m_productShortVersion))
            For Each header In m_headers
                sb.AppendLine(CsvField(header.Key) & "," & CsvField(header.Value))
            Next
            sb.AppendLine()
            sb.AppendLine(String.Join(",", m_table.Columns.Cast(Of DataColumn)().Select(Function(c) CsvField(c.ColumnName))))
            For Each row In rows
                sb.AppendLine(String.Join(",", row.ItemArray.Select(Function(v) CsvField(Convert.ToString(v)))))
            Next
            Return sb.ToString()
        End Function

        Private Function RenderHtml(ByVal rows As IEnumerable(Of DataRow)) As String
            Dim sb As New StringBuilder()
            sb.AppendLine("<html><head><title>" & Html(m_productLongName) & "</title><style>" & m_pageSetup & "</style></head><body>")
            sb.AppendLine("<h3>" & Html(m_productLongName & " v" & m_productShortVersion) & "</h3>")
            For Each header In m_headers
                sb.AppendLine("<b>" & Html(header.Key) & ":</b> " & Html(header.Value) & "<br/>")
            Next
            sb.AppendLine("<table border='1'><tr>")
            For Each column As DataColumn In m_table.Columns
                sb.AppendLine("<th>" & Html(column.ColumnName) & "</th>")
            Next
            sb.AppendLine("</tr>")
            For Each row In rows
                sb.Append("<tr>")
                For Each value In row.ItemArray
                    sb.Append("<td>" & Html(Convert.ToString(value)) & "</td>")
                Next
                sb.AppendLine("</tr>")
            Next
            sb.AppendLine("</table></body></html>")
            Return sb.ToString()
        End Function

        Private Shared Function CsvField(ByVal value As String) As String
            Return """" & value.Replace("""", """""") & """"
        End Function

        Private Shared Function Html(ByVal value As String) As String
            Return Net.WebUtility.HtmlEncode(value)
        End Function
    End Class
End Namespace
