' Stand-in for the Microsoft Jet 4.0 engine that ADO, ADOX and OleDb reach, which can't be had here.
' Each Jet file (.mdb, .ark, .src, .lst, .dat) is kept as an SQLite database at the very same path,
' through Mono.Data.Sqlite and Debian's libsqlite3. The Jet SQL that the program sends is translated
' only as far as the program needs it.
Imports System.Data.Common
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace Ado
    Public Module JetEngine
        ' HRESULTs that Jet and ADO raise, as the program reads them from Err.Number.
        Friend Const E_FAIL As Integer = &H80004005
        Friend Const DB_E_NOTABLE As Integer = &H80040E37
        Friend Const DB_E_ERRORSINCOMMAND As Integer = &H80040E14
        Friend Const DB_E_PARAMNOTOPTIONAL As Integer = &H80040E10
        Friend Const DB_E_DUPLICATEDATASOURCE As Integer = &H80040E17
        Friend Const adErrItemNotFound As Integer = &H800A0CC1
        Friend Const adErrNoCurrentRecord As Integer = &H800A0BCD
        Friend Const adErrObjectClosed As Integer = &H800A0E78
        Friend Const adErrFeatureNotAvailable As Integer = &H800A0CB3
        Friend Const adErrIllegalOperation As Integer = &H800A0C93
        Friend Const adErrInvalidConnection As Integer = &H800A0E7D
        Friend Const adErrProviderNotFound As Integer = &H800A0E7A

        ' Jet's own functions that the program's SQL calls, known to every connection opened after.
        Private s_FunctionsRegistered As Boolean

        Private Sub RegisterFunctions()
            If s_FunctionsRegistered Then Exit Sub
            SqliteFunction.RegisterFunction(GetType(JetFormatFunction))
            s_FunctionsRegistered = True
        End Sub

        ' Opens the SQLite database that stands for a Jet file, given a path or an OLE DB
        ' connection string. Like Jet, it fails when the file does not exist.
        Public Function OpenDatabase(ByVal connectionString As String) As DbConnection
            Dim strPath As String = NativePath(DataSource(connectionString))
            If Not IO.File.Exists(strPath) Then
                Throw New Runtime.InteropServices.COMException("Could not find file '" & strPath & "'.", E_FAIL)
            End If
            RegisterFunctions()
            Dim cn As New SqliteConnection("Data Source=" & strPath & ";Version=3;Synchronous=Off;Default Timeout=30")
            cn.Open()
            Return cn
        End Function

        ' Makes a new, empty database file, as ADOX.Catalog.Create does. An existing file is an error.
        Friend Sub CreateDatabase(ByVal connectionString As String)
            Dim strPath As String = NativePath(DataSource(connectionString))
            If IO.File.Exists(strPath) Then
                Throw New Runtime.InteropServices.COMException("Database already exists.", DB_E_DUPLICATEDATASOURCE)
            End If
            Using cn As New SqliteConnection("Data Source=" & strPath & ";Version=3;New=True")
                cn.Open()
                Using cmd As DbCommand = cn.CreateCommand()
                    cmd.CommandText = "PRAGMA user_version = 1"
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        End Sub

        ' The "Data Source" of an OLE DB connection string, or the string itself when it is a path.
        Friend Function DataSource(ByVal connectionString As String) As String
            If InStr(connectionString, "=") = 0 Then Return Trim(connectionString)
            For Each strPart As String In Split(connectionString, ";")
                Dim iPos As Integer = InStr(strPart, "=")
                If iPos > 0 AndAlso LCase(Trim(Left(strPart, iPos - 1))) = "data source" Then
                    Return Trim(Mid(strPart, iPos + 1)).Trim(""""c)
                End If
            Next
            Return ""
        End Function

        ' SQLite opens files itself, out of reach of MONO_IOMAP, so Windows separators are mapped here,
        ' and so is the case of the file name, which Windows ignores ("host-Qcustom-x.ark" opens the
        ' file made as "host-QCustom-x.ark").
        Friend Function NativePath(ByVal strPath As String) As String
            If IO.Path.DirectorySeparatorChar = "/"c Then strPath = strPath.Replace("\"c, "/"c)
            Dim strDir As String = IO.Path.GetDirectoryName(strPath)
            If Not String.IsNullOrEmpty(strDir) AndAlso IO.Directory.Exists(strDir) Then
                Dim strNames As String() = IO.Directory.GetFiles(strDir).Select(Function(f) IO.Path.GetFileName(f)).ToArray()
                If Not strNames.Contains(IO.Path.GetFileName(strPath)) Then
                    For Each strName As String In strNames
                        If String.Equals(strName, IO.Path.GetFileName(strPath), StringComparison.OrdinalIgnoreCase) Then Return IO.Path.Combine(strDir, strName)
                    Next
                End If
            End If
            Return strPath
        End Function

        ' Runs a SELECT and fills the table with its columns and rows, as a data adapter does.
        Public Function Fill(ByVal cn As DbConnection, ByVal sql As String, ByVal table As DataTable) As Integer
            Using cmd As DbCommand = CreateCommand(cn, sql)
                Using rdr As DbDataReader = Execute(cmd)
                    Dim iFirst As Integer = table.Columns.Count
                    For i As Integer = 0 To rdr.FieldCount - 1
                        Dim strName As String = rdr.GetName(i)
                        Dim iSuffix As Integer = 1
                        While table.Columns.Contains(strName)
                            strName = rdr.GetName(i) & iSuffix
                            iSuffix += 1
                        End While
                        table.Columns.Add(strName, rdr.GetFieldType(i))
                    Next
                    Dim iCount As Integer = 0
                    While rdr.Read()
                        Dim row As DataRow = table.NewRow()
                        For i As Integer = 0 To rdr.FieldCount - 1
                            row(iFirst + i) = ReadValue(rdr, i)
                        Next
                        table.Rows.Add(row)
                        iCount += 1
                    End While
                    Return iCount
                End Using
            End Using
        End Function

        ' The user tables of the database, with the TABLE_NAME and TABLE_TYPE columns of OLE DB's
        ' Tables schema rowset.
        Public Function GetTables(ByVal cn As DbConnection) As DataTable
            Dim dtTables As New DataTable("Tables")
            dtTables.Columns.Add("TABLE_NAME", GetType(String))
            dtTables.Columns.Add("TABLE_TYPE", GetType(String))
            For Each strName As String In TableNames(cn)
                dtTables.Rows.Add(strName, "TABLE")
            Next
            Return dtTables
        End Function

        Friend Function TableNames(ByVal cn As DbConnection) As List(Of String)
            Dim lstNames As New List(Of String)
            Using cmd As DbCommand = cn.CreateCommand()
                cmd.CommandText = "SELECT name FROM sqlite_master WHERE type = 'table' AND name NOT LIKE 'sqlite[_]%' ESCAPE '\' ORDER BY name"
                Using rdr As DbDataReader = cmd.ExecuteReader()
                    While rdr.Read()
                        lstNames.Add(rdr.GetString(0))
                    End While
                End Using
            End Using
            Return lstNames
        End Function

        ' The declared Jet type of each column of a table, by lower-case column name.
        Friend Function ColumnTypes(ByVal cn As DbConnection, ByVal strTable As String) As Dictionary(Of String, String)
            Dim dicTypes As New Dictionary(Of String, String)
            Using cmd As DbCommand = cn.CreateCommand()
                cmd.CommandText = "PRAGMA table_info(""" & strTable.Replace("""", """""") & """)"
                Using rdr As DbDataReader = cmd.ExecuteReader()
                    While rdr.Read()
                        dicTypes(LCase(CStr(rdr("name")))) = LCase(CStr(rdr("type")))
                    End While
                End Using
            End Using
            Return dicTypes
        End Function

        Friend Function CreateCommand(ByVal cn As DbConnection, ByVal sql As String) As DbCommand
            Dim cmd As DbCommand = cn.CreateCommand()
            cmd.CommandText = sql
            Return cmd
        End Function

        Friend Function Execute(ByVal cmd As DbCommand) As DbDataReader
            Try
                Return cmd.ExecuteReader()
            Catch ex As SqliteException
                Throw JetError(ex)
            End Try
        End Function

        Friend Function ExecuteNonQuery(ByVal cmd As DbCommand) As Integer
            Try
                Return cmd.ExecuteNonQuery()
            Catch ex As SqliteException
                Throw JetError(ex)
            End Try
        End Function

        ' A value as ADO hands it back: Jet's Integer is 16 bits and its Long 32 bits.
        Friend Function ReadValue(ByVal rdr As DbDataReader, ByVal i As Integer) As Object
            Dim objValue As Object
            Try
                objValue = rdr.GetValue(i)
            Catch ex As FormatException
                ' A date that SQL text wrote in another form than SQLite's: read as Jet would.
                objValue = rdr.GetString(i)
                If IsDate(objValue) Then objValue = CDate(objValue)
            End Try
            If TypeOf objValue Is Long Then
                Select Case LCase(rdr.GetDataTypeName(i))
                    Case "integer", "short", "smallint"
                        If CLng(objValue) >= Short.MinValue AndAlso CLng(objValue) <= Short.MaxValue Then Return CShort(objValue)
                    Case "long", "int", ""
                        If CLng(objValue) >= Integer.MinValue AndAlso CLng(objValue) <= Integer.MaxValue Then Return CInt(objValue)
                End Select
            End If
            Return objValue
        End Function

        ' A value as it is stored for a column of the given Jet type.
        Friend Function StoreValue(ByVal objValue As Object, ByVal strType As String) As Object
            If objValue Is Nothing OrElse IsDBNull(objValue) Then Return DBNull.Value
            Select Case True
                Case strType = "date" OrElse strType = "datetime"
                    Return DateText(CDate(objValue))
                Case strType = "yesno" OrElse strType = "logical" OrElse strType = "bit"
                    Return If(CBool(objValue), 1, 0)
                Case (TypeOf objValue Is Boolean OrElse TypeOf objValue Is Date) AndAlso (strType.StartsWith("text") OrElse strType = "memo" OrElse strType = "string")
                    Return CStr(objValue)
                Case TypeOf objValue Is Date
                    Return DateText(CDate(objValue))
            End Select
            Return objValue
        End Function

        Friend Function DateText(ByVal dtValue As Date) As String
            Return dtValue.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
        End Function

        ' An SQLite failure as the Jet error that the program checks for.
        Friend Function JetError(ByVal ex As Exception) As Exception
            Dim strMessage As String = ex.Message
            Dim iNumber As Integer = E_FAIL
            If strMessage.Contains("no such column") Then
                iNumber = DB_E_PARAMNOTOPTIONAL
                strMessage = "No value given for one or more required parameters. (" & strMessage & ")"
            ElseIf strMessage.Contains("no such table") Then
                iNumber = DB_E_NOTABLE
            ElseIf strMessage.Contains("already exists") OrElse strMessage.Contains("syntax error") Then
                iNumber = DB_E_ERRORSINCOMMAND
            End If
            Return New Runtime.InteropServices.COMException(strMessage, iNumber)
        End Function

        ' Translates one Jet SQL statement into the SQLite statements that do the same.
        Public Function TranslateSql(ByVal sql As String) As List(Of String)
            Dim strSql As String = ReplaceDates(sql).Trim().TrimEnd(";"c).Trim()
            Dim lstResult As New List(Of String)
            Dim m As Match

            ' DELETE * FROM t
            strSql = Regex.Replace(strSql, "^DELETE\s+(\[[^\]]*\]\.)?\*\s+FROM\b", "DELETE FROM", RegexOptions.IgnoreCase)

            ' SELECT ... INTO t FROM ...
            m = Regex.Match(strSql, "^SELECT\s+(.*?)\s+INTO\s+(\[[^\]]*\]|\w+)\s+(FROM\b.*)$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            If m.Success Then
                lstResult.Add("CREATE TABLE " & m.Groups(2).Value & " AS SELECT " & m.Groups(1).Value & " " & m.Groups(3).Value)
                Return lstResult
            End If

            ' CREATE TABLE: Jet compares text without regard to case.
            If Regex.IsMatch(strSql, "^CREATE\s+TABLE\b", RegexOptions.IgnoreCase) Then
                lstResult.Add(ColumnTypesToSqlite(strSql))
                Return lstResult
            End If

            ' ALTER TABLE t ALTER COLUMN c type: SQLite does not bound text lengths, so this is done.
            ' ALTER TABLE t ADD a type, b type: one statement for each column.
            m = Regex.Match(strSql, "^ALTER\s+TABLE\s+(\[[^\]]*\]|\w+)\s+(ALTER|ADD)\s+(?:COLUMN\s+)?(.*)$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            If m.Success Then
                If UCase(m.Groups(2).Value) = "ADD" Then
                    For Each strColumn As String In SplitTopLevel(m.Groups(3).Value)
                        lstResult.Add("ALTER TABLE " & m.Groups(1).Value & " ADD COLUMN " & ColumnTypesToSqlite(strColumn.Trim()))
                    Next
                End If
                Return lstResult
            End If

            lstResult.Add(strSql)
            Return lstResult
        End Function

        ' #date# literals become SQLite's text dates. Quoted strings and [names] are left alone.
        Private Function ReplaceDates(ByVal sql As String) As String
            Dim sb As New StringBuilder()
            Dim i As Integer = 0
            While i < sql.Length
                Dim c As Char = sql(i)
                Dim iEnd As Integer
                Select Case c
                    Case "'"c, """"c
                        iEnd = i + 1
                        While iEnd < sql.Length
                            If sql(iEnd) = c Then
                                If iEnd + 1 < sql.Length AndAlso sql(iEnd + 1) = c Then
                                    iEnd += 1
                                Else
                                    Exit While
                                End If
                            End If
                            iEnd += 1
                        End While
                        sb.Append(sql, i, Math.Min(iEnd, sql.Length - 1) - i + 1)
                        i = iEnd + 1
                    Case "["c
                        iEnd = sql.IndexOf("]"c, i)
                        If iEnd < 0 Then iEnd = sql.Length - 1
                        sb.Append(sql, i, iEnd - i + 1)
                        i = iEnd + 1
                    Case "#"c
                        iEnd = sql.IndexOf("#"c, i + 1)
                        Dim dtValue As Date
                        If iEnd > 0 AndAlso (Date.TryParse(sql.Substring(i + 1, iEnd - i - 1), CultureInfo.InvariantCulture, DateTimeStyles.AllowWhiteSpaces, dtValue) OrElse
                                             Date.TryParse(sql.Substring(i + 1, iEnd - i - 1), dtValue)) Then
                            sb.Append("'").Append(DateText(dtValue)).Append("'")
                            i = iEnd + 1
                        Else
                            sb.Append(c)
                            i += 1
                        End If
                    Case Else
                        sb.Append(c)
                        i += 1
                End Select
            End While
            Return sb.ToString()
        End Function

        ' Text and Memo columns get NOCASE, and types that SQLite can't read are written out; a
        ' bracketed column name stays as it is, whatever words it holds.
        Private Function ColumnTypesToSqlite(ByVal sql As String) As String
            sql = Regex.Replace(sql, "(\]|\s)(Text|Memo|String)(\s*\(\s*\d+\s*\))?(?=\s*(,|\)|$|PRIMARY|NOT|NULL))", "$1$2$3 COLLATE NOCASE", RegexOptions.IgnoreCase)
            sql = Regex.Replace(sql, "(\w+)\s*\(\s*max\s*\)", "$1", RegexOptions.IgnoreCase)
            sql = Regex.Replace(sql, "\[[^\]]*\]|(?<=\]|\s)(Counter|AutoIncrement)\b", Function(m) If(m.Groups(1).Success, "INTEGER PRIMARY KEY AUTOINCREMENT", m.Value), RegexOptions.IgnoreCase)
            Return sql
        End Function

        ' Splits "a Text(5), b YesNo" at the commas that are outside parentheses and brackets.
        Private Function SplitTopLevel(ByVal strList As String) As List(Of String)
            Dim lstParts As New List(Of String)
            Dim iDepth As Integer = 0
            Dim blnInName As Boolean = False
            Dim iStart As Integer = 0
            For i As Integer = 0 To strList.Length - 1
                Select Case strList(i)
                    Case "["c : blnInName = True
                    Case "]"c : blnInName = False
                    Case "("c : If Not blnInName Then iDepth += 1
                    Case ")"c : If Not blnInName Then iDepth -= 1
                    Case ","c
                        If Not blnInName AndAlso iDepth = 0 Then
                            lstParts.Add(strList.Substring(iStart, i - iStart))
                            iStart = i + 1
                        End If
                End Select
            Next
            lstParts.Add(strList.Substring(iStart))
            Return lstParts
        End Function
    End Module

    ' Jet's FORMAT(value, format) in SQL, for the date formats the program sends ('yyyymmdd',
    ' 'yyyyMMdd', 'yyyymmddhhMM'). As in VBA, letters are read without regard to case, and m after h
    ' stands for minutes.
    <SqliteFunction(Name:="FORMAT", Arguments:=2, FuncType:=FunctionType.Scalar)>
    Public Class JetFormatFunction
        Inherits SqliteFunction

        Public Overrides Function Invoke(ByVal args As Object()) As Object
            If args(0) Is Nothing OrElse IsDBNull(args(0)) Then Return DBNull.Value
            Dim strFormat As String = CStr(args(1))
            Dim dtValue As Date
            If Not TypeOf args(0) Is String OrElse Not Date.TryParse(CStr(args(0)), CultureInfo.InvariantCulture, DateTimeStyles.None, dtValue) Then
                Return Strings.Format(args(0), strFormat)
            End If
            Dim sb As New StringBuilder()
            Dim chPrevious As Char = " "c
            Dim i As Integer = 0
            While i < strFormat.Length
                Dim ch As Char = Char.ToLowerInvariant(strFormat(i))
                Dim iRun As Integer = 1
                While i + iRun < strFormat.Length AndAlso Char.ToLowerInvariant(strFormat(i + iRun)) = ch
                    iRun += 1
                End While
                Select Case ch
                    Case "y"c : sb.Append(dtValue.ToString(If(iRun >= 4, "yyyy", "yy"), CultureInfo.InvariantCulture))
                    Case "m"c : sb.Append(If(chPrevious = "h"c, dtValue.Minute, dtValue.Month).ToString(If(iRun >= 2, "00", "0")))
                    Case "d"c : sb.Append(dtValue.Day.ToString(If(iRun >= 2, "00", "0")))
                    Case "h"c : sb.Append(dtValue.Hour.ToString(If(iRun >= 2, "00", "0")))
                    Case "n"c : sb.Append(dtValue.Minute.ToString(If(iRun >= 2, "00", "0")))
                    Case "s"c : sb.Append(dtValue.Second.ToString(If(iRun >= 2, "00", "0")))
                    Case Else : sb.Append(strFormat, i, iRun)
                End Select
                chPrevious = ch
                i += iRun
            End While
            Return sb.ToString()
        End Function
    End Class
End Namespace
