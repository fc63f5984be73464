' Stand-in for the Windows ODBC "Microsoft Text Driver (*.txt; *.csv)", which can't be had here,
' behind the System.Data.Odbc classes that 009 calls. Like the driver, it reads a delimited file of
' the Dbq folder as a table: the first line names the columns (HDR=Yes), every further line is a
' row (a blank line gives a row of NULLs), and a column whose values are all whole numbers or all
' numbers is typed so. A type in a project's own source wins over the framework's, so this file is
' compiled into the project that names these types.
Imports System.IO
Imports System.Text.RegularExpressions

Namespace Global.System.Data.Odbc
    Public Class OdbcConnection
        Implements IDisposable

        Public Property ConnectionString As String = ""

        Friend Folder As String

        Public Sub New()
        End Sub

        Public Sub New(ByVal connectionString As String)
            Me.ConnectionString = connectionString
        End Sub

        Public Sub Open()
            Dim m As Match = Regex.Match(ConnectionString, "(?:^|;)\s*Dbq=([^;]*)", RegexOptions.IgnoreCase)
            Dim strFolder As String = If(m.Success, m.Groups(1).Value.Trim().Replace("\"c, Path.DirectorySeparatorChar), "")
            If Not Directory.Exists(strFolder) Then Throw New OdbcStandInException("[Microsoft][ODBC Text Driver] '" & strFolder & "' is not a valid path.")
            Folder = strFolder
        End Sub

        Public Sub Close()
            Folder = Nothing
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub
    End Class

    Public Class OdbcDataAdapter
        Implements IDisposable

        Private ReadOnly m_SelectCommandText As String
        Private ReadOnly m_Connection As OdbcConnection

        Public Sub New()
        End Sub

        Public Sub New(ByVal selectCommandText As String, ByVal selectConnection As OdbcConnection)
            m_SelectCommandText = selectCommandText
            m_Connection = selectConnection
        End Sub

        ' Only "SELECT * FROM [file]" is understood.
        Public Function Fill(ByVal dataTable As DataTable) As Integer
            Dim m As Match = Regex.Match(m_SelectCommandText, "^\s*SELECT\s+\*\s+FROM\s+\[?([^\]]+?)\]?\s*$", RegexOptions.IgnoreCase)
            If Not m.Success Then Throw New OdbcStandInException("[Microsoft][ODBC Text Driver] Syntax error in query: " & m_SelectCommandText)
            If m_Connection Is Nothing OrElse m_Connection.Folder Is Nothing Then Throw New InvalidOperationException("The connection is closed.")
            Dim strFile As String = Path.Combine(m_Connection.Folder, m.Groups(1).Value)
            If Not File.Exists(strFile) Then Throw New OdbcStandInException("[Microsoft][ODBC Text Driver] The Microsoft Jet database engine could not find the object '" & m.Groups(1).Value & "'.")

            Dim lines As New List(Of String())
            For Each strLine As String In File.ReadAllLines(strFile)
                If strLine = "" Then
                    lines.Add(New String() {})
                Else
                    Using parser As New Microsoft.VisualBasic.FileIO.TextFieldParser(New StringReader(strLine))
                        parser.SetDelimiters(",")
                        parser.HasFieldsEnclosedInQuotes = True
                        parser.TrimWhiteSpace = False
                        lines.Add(parser.ReadFields())
                    End Using
                End If
            Next
            If lines.Count = 0 Then Return 0

            Dim columnCount As Integer = lines.Max(Function(l) l.Length)
            For iCol As Integer = 0 To columnCount - 1
                Dim name As String = If(iCol < lines(0).Length, lines(0)(iCol).Trim(), "")
                If name = "" OrElse dataTable.Columns.Contains(name) Then name = "F" & (iCol + 1)
                Dim values = lines.Skip(1).Where(Function(l) iCol < l.Length AndAlso l(iCol) <> "").Select(Function(l) l(iCol)).ToList()
                Dim columnType As Type = GetType(String)
                If values.Count > 0 AndAlso values.All(Function(v) Integer.TryParse(v, Globalization.NumberStyles.Integer, Globalization.CultureInfo.InvariantCulture, Nothing)) Then
                    columnType = GetType(Integer)
                ElseIf values.Count > 0 AndAlso values.All(Function(v) Double.TryParse(v, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, Nothing)) Then
                    columnType = GetType(Double)
                End If
                dataTable.Columns.Add(name, columnType)
            Next
            For Each fields In lines.Skip(1)
                Dim row As DataRow = dataTable.NewRow()
                For iCol As Integer = 0 To fields.Length - 1
                    If fields(iCol) <> "" Then row(iCol) = Convert.ChangeType(fields(iCol), dataTable.Columns(iCol).DataType, Globalization.CultureInfo.InvariantCulture)
                Next
                dataTable.Rows.Add(row)
            Next
            Return lines.Count - 1
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    ' The error the driver raises.
    Public Class OdbcStandInException
        Inherits Exception

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class
End Namespace
