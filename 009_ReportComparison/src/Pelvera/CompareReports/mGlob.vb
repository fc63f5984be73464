' Shared settings and data-access helpers for the report comparison code. Module-level properties
' hold the SQL Server name, credentials, authentication mode, product details and the error log
' path. OpenSQLConnection builds a connection from those settings and hands back an open
' SqlConnection by reference. ExecuteQuery, OpenDataReaderWithQuery, OpenDataTableWithQuery and
' DoesTableExistsInDatabase act only on a connection already in the Open state. The Jet helpers
' work with .mdb files through late-bound ADOX and ADODB objects or an OleDbConnection. Every
' helper reports failures through WriteToLog, so ErrLogFilePath and the product properties must be
' set before the first error can occur.
Option Explicit On

Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.IO

Namespace Pelvera.CompareReports
Public Module mGlob

#Region "Variable Declaration"

    ''' <summary>
    ''' Written into the module column of every log line these helpers produce.
    ''' </summary>
    Public MODULE_NAME As String = "Pelvera.CompareReports - mGlob"

    ' Standard prefix for adding to the name of the error log file
    Public Const ERRLOG_PREFIX_NAME As String = "Pelvera.CompareReports - "

    Public Property ErrLogFilePath As String
    Public Property ProductFullName As String
    Public Property ProductShortName As String

    ''' <summary>
    ''' Copied from ProductShortName once, when the module is initialized. Later assignments to
    ''' ProductShortName do not change this field.
    ''' </summary>
    Public APPDATA_FOLDER As String = ProductShortName

    Public Property productVersion As String

    Public Property AppPath As String

    Public RESULTANT_TABLE As String = "Resultant_Table"


    'SQL Server Related Variables 
    Public Property strSQLDBname As String
    Public Property strSQLServerName As String
    Public Property strSQLServerUserPassword As String
    Public Property strSQLServerUserName As String
    ''' <summary>
    ''' WindowsAuthentication is the enum's zero value, so it is the mode in effect until this
    ''' property is assigned.
    ''' </summary>
    Public Property CurrentAuthMode As EnumAuthenticationMode


    Public Property MDBFilePath As String
    Public Property strSqlQuery As String

#End Region

#Region "Enum declaration"

    'enum used for Authentication mode
    Enum EnumAuthenticationMode
        ''' <summary>
        ''' The two members are the only modes OpenSQLConnection builds a connection string for.
        ''' </summary>
        WindowsAuthentication
        SQLAuthentication
    End Enum

    'enum used for change type
    Enum ChangeTypeEnum
        Added
        Modified
        Deleted
    End Enum

#Region "Enum Declarations for ADO"

    ''' <summary>
    ''' The numeric values in these three enums match the ADO library constants of the same names.
    ''' </summary>
    Enum CursorTypeEnum
        adOpenForwardOnly = &H0
        adOpenKeyset = &H1
        adOpenDynamic = &H2
        adOpenStatic = &H3
    End Enum

    Enum LockTypeEnum
        adLockReadOnly = &H1
        adLockPessimistic = &H2
        adLockOptimistic = &H3
        adLockBatchOptimistic = &H4
    End Enum

    Enum ExecuteOptionEnum
        adAsyncExecute = &H10
        adAsyncFetch = &H20
        adAsyncFetchNonBlocking = &H40
        adExecuteNoRecords = &H80
        adExecuteStream = &H400
    End Enum
#End Region

#End Region

#Region "Common Sub & Funcitons"
    ''' <summary>
    ''' Returns True only when SQLCn.Open succeeds. If strSQLServerName is empty it returns False
    ''' without logging or setting ErrorMessage. Open failures set ErrorMessage, write to the log
    ''' and show a message box. Any other exception is logged without a message box.
    ''' </summary>
    Public Function OpenSQLConnection(ByVal databaseName As String, ByRef SQLCn As SqlConnection, Optional ByVal callingFunction As String = "", Optional ByRef ErrorMessage As String = "") As Boolean
        OpenSQLConnection = False

        ' Any connection passed in is disposed and replaced, so a caller's existing connection is
        ' not reused.
        If SQLCn IsNot Nothing Then SQLCn.Dispose()

        Try
            If Not String.IsNullOrEmpty(strSQLServerName) Then
                Dim strConnection As String = String.Empty
                If CurrentAuthMode = EnumAuthenticationMode.SQLAuthentication Then
                    ' Example: server SRV1 and database Sales give "Data Source=SRV1;Initial
                    ' catalog=Sales;MultipleActiveResultSets= TRUE;uid=…;pwd=…".
                    ' MultipleActiveResultSets lets one connection keep a data reader open while
                    ' other commands run on it.
                    strConnection = "Data Source=" & strSQLServerName & ";Initial catalog=" & databaseName & ";MultipleActiveResultSets= TRUE;uid=" & strSQLServerUserName & ";pwd=" & strSQLServerUserPassword
                ElseIf CurrentAuthMode = EnumAuthenticationMode.WindowsAuthentication Then
                    strConnection = "Data Source=" & strSQLServerName & ";Initial catalog=" & databaseName & ";MultipleActiveResultSets= TRUE;Integrated Security=True"
                End If

                ' Stays empty only if CurrentAuthMode holds a value outside the two enum members.
                ' In that case no connection is created and the function returns False.
                If Not String.IsNullOrEmpty(strConnection) Then
                    SQLCn = New SqlConnection(strConnection)
                    Try
                        SQLCn.Open()
                        OpenSQLConnection = True
                    Catch ex As InvalidOperationException
                        ErrorMessage = "Failed to establish SQL connection." & ControlChars.NewLine & " Error - " & ex.Message
                        WriteToLog(MODULE_NAME, "OpenSQLConnection - InvalidOperationExceptionCalling Function-" & callingFunction, ex.Message)
                        MsgBox(String.Format(ErrorMessage))
                    Catch ex As SqlException
                        ErrorMessage = "Failed to establish SQL connection." & ControlChars.NewLine & " Error - " & ex.Message
                        WriteToLog(MODULE_NAME, "OpenSQLConnection - SqlExceptionCalling Function-" & callingFunction, ex.Message)
                        MsgBox(String.Format(ErrorMessage))
                    End Try
                End If
            End If
        Catch ex As Exception
            ErrorMessage = "Failed to establish SQL connection. Error - " & ex.Message
            WriteToLog(MODULE_NAME, "OpenSQLConnectionCalling Function-" & callingFunction, ex.Message)
            OpenSQLConnection = False
        End Try
    End Function

    ''' <summary>
    ''' Close SQL connection
    ''' </summary>
    ''' <param name="objSQLcon"></param>
    ''' <remarks></remarks>
    Public Sub CloseSQLCOnnection(ByRef objSQLcon As SqlConnection)

        ' A connection that exists but is not Open is left as it is, and the caller's reference is
        ' not cleared.
        If objSQLcon IsNot Nothing AndAlso objSQLcon.State = ConnectionState.Open Then
            objSQLcon.Close()
            objSQLcon.Dispose()
            objSQLcon = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Execute SQL Query command.
    ''' </summary>
    ''' <param name="SQLQuery"></param>
    ''' <returns>boolean</returns>
    ''' <remarks></remarks>
    Public Function ExecuteQuery(ByVal SQLQuery As String, ByRef sqlcon As SqlConnection, Optional ByVal callingFunction As String = "") As Boolean
        ' Returns True once ExecuteNonQuery finishes without an exception. It returns False when
        ' the connection is Nothing or not Open, or when execution fails; a failure is logged
        ' together with the query text.
        Dim blnExecuted As Boolean = False
        Try
            Using sqlCommand As New SqlCommand
                If Not sqlcon Is Nothing Then
                    If sqlcon.State = ConnectionState.Open Then
                        sqlCommand.CommandText = SQLQuery

                        sqlCommand.Connection = sqlcon
                        ' A CommandTimeout of 0 lets the statement run without any time limit.
                        sqlCommand.CommandTimeout = 0
                        sqlCommand.ExecuteNonQuery()
                        blnExecuted = True
                        sqlCommand.CommandText = ""
                    End If
                End If
                If sqlCommand IsNot Nothing Then
                    sqlCommand.Dispose()
                End If
            End Using
        Catch ex As Exception
            WriteToLog(MODULE_NAME, "ExecuteQuery()", ex.Message & "-" & SQLQuery & "Calling Function-" & callingFunction)
        End Try
        Return blnExecuted
    End Function

    ''' <summary>
    ''' Generate data reader for SQL Query
    ''' </summary>
    ''' <param name="query"></param>
    ''' <returns>data reader</returns>
    ''' <remarks></remarks>
    Public Function OpenDataReaderWithQuery(ByVal query As String, ByRef objSQLCon As SqlConnection, Optional callingFunction As String = "") As SqlDataReader
        ' Returns Nothing when the connection is missing or not Open, or when the query fails. The
        ' returned reader stays open on the connection, so the caller has to close it.
        Dim sqlcmd As SqlCommand
        Dim drReader As SqlDataReader = Nothing
        Try
            If Not objSQLCon Is Nothing Then
                If objSQLCon.State = ConnectionState.Open Then
                    sqlcmd = New SqlCommand(query, objSQLCon)
                    sqlcmd.CommandTimeout = 0
                    drReader = sqlcmd.ExecuteReader()
                    sqlcmd.Dispose()
                End If
            End If

        Catch ex As Exception
            WriteToLog(MODULE_NAME, "OpenDataReaderWithQuery()", ex.Message & " - " & query)
            drReader = Nothing
        Finally
            OpenDataReaderWithQuery = drReader
        End Try

    End Function

    ''' <summary>
    ''' Get output of SQL Query in data table
    ''' </summary>
    ''' <param name="query"></param>
    ''' <returns>data table</returns>
    ''' <remarks></remarks>
    Public Function OpenDataTableWithQuery(ByVal query As String, ByRef sqlcon As SqlConnection, Optional callingFunction As String = "") As DataTable

        ' The table starts empty, so an unopened connection yields an empty table. A failed query
        ' yields Nothing.
        Dim sqlDataTable As New DataTable

        Dim SqlDadap As SqlDataAdapter = Nothing
        Try

            If Not sqlcon Is Nothing Then
                If sqlcon.State = ConnectionState.Open Then
                    SqlDadap = New SqlDataAdapter(query, sqlcon)
                    SqlDadap.SelectCommand.CommandTimeout = 0
                    SqlDadap.Fill(sqlDataTable)
                End If
            End If

        Catch ex As Exception
            WriteToLog(MODULE_NAME, "OpenDataTableWithQuery() -" & callingFunction, ex.Message & " - " & query)
            sqlDataTable = Nothing
        Finally
            If sqlDataTable IsNot Nothing Then sqlDataTable.Dispose()
            If SqlDadap IsNot Nothing Then SqlDadap.Dispose()
        End Try

        Return sqlDataTable
    End Function

    ''' <summary>
    ''' Checks whether table exists or not
    ''' </summary>
    ''' <param name="tableName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function DoesTableExistsInDatabase(ByRef connection As SqlConnection, ByVal tableName As String) As Boolean
        ' Looks for the table by name in SYS.TABLES, so only user tables of the connection's
        ' current database are found. Returns False when the connection is not Open, when no row
        ' matches, or when an error is logged.
        Dim sqlquery As SqlCommand = Nothing
        DoesTableExistsInDatabase = False
        Dim TblName As Object = Nothing

        Try
            If connection IsNot Nothing Then
                If connection.State = ConnectionState.Open Then

                    ' Quotes doubles any apostrophes in the name so it can be embedded as a string
                    ' literal.
                    sqlquery = New SqlCommand("SELECT name FROM SYS.TABLES WHERE [name]=" & Quotes(tableName), connection)
                    ' ExecuteScalar returns the first column of the first row, or Nothing when no
                    ' row matches.
                    TblName = sqlquery.ExecuteScalar
                    sqlquery.Dispose()
                    DoesTableExistsInDatabase = False

                    If Not String.IsNullOrEmpty(TblName) Then
                        ' The comparison ignores case, so a row found under a case-insensitive
                        ' collation, such as "Orders" for "orders", returns True.
                        If String.Compare(tableName, CStr(TblName), StringComparison.OrdinalIgnoreCase) = 0 Then DoesTableExistsInDatabase = True
                    End If
                End If
            End If

        Catch ex As Exception
            WriteToLog(MODULE_NAME, "DoesTableExistsInDatabase()", ex.Message)
        Finally
            If sqlquery IsNot Nothing Then sqlquery.Dispose()
        End Try
    End Function


    ''' <summary>
    ''' Creates a new, empty Jet database file at strPath through a late-bound ADOX catalog. Returns
    ''' False if creation throws, for example when the file already exists.
    ''' </summary>
    Public Function CreateMDB(ByVal strPath As String) As Boolean
        Dim objCatalog As Object = Nothing
        Try
            CreateMDB = True
            objCatalog = CreateObject("ADOX.Catalog")
            objCatalog.Create("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strPath)
            objCatalog = Nothing
        Catch ex As Exception
            WriteToLog(MODULE_NAME, "CreateMDB", Err.Description)
            CreateMDB = False
        End Try
    End Function


    ''' <summary>
    ''' Checks whether table exists or not in MDB file
    ''' </summary>
    ''' <param name="Database"></param>
    ''' <param name="TableName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function DoesTableExistsInMDB(ByVal Database As String, ByVal TableName As String) As Boolean

        ' Opens the .mdb file, walks its table list and returns True at the first case-insensitive
        ' name match. It returns False when nothing matches or an error is logged.
        Dim cat As Object = Nothing
        Dim cnn As Object = Nothing
        Try
            Dim tbl As Object

            Dim strProvider As String = "Provider=Microsoft.Jet.OLEDB.4.0;data source=" & Database

            cat = CreateObject("ADOX.Catalog")
            cnn = CreateObject("ADODB.Connection")
            cnn.Open(strProvider)

            cat.ActiveConnection = cnn

            For Each tbl In cat.Tables

                ' LCase on both sides makes "Orders" match "ORDERS".
                If LCase(tbl.Name) = LCase(TableName) Then
                    DoesTableExistsInMDB = True
                    Exit For
                End If

            Next

            cnn.Close()

        Catch ex As Exception
            WriteToLog(MODULE_NAME, "DoesTableExistsInMDB", ex.Message)
            DoesTableExistsInMDB = False
        End Try
    End Function


    ''' <summary>
    ''' open data connection
    ''' </summary>
    ''' <param name="objConnection"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function OpenConnection(ByRef objConnection As Object, ByVal strDatabaseName As String) As Boolean
        ' Reuses the ADODB connection object passed in, creating one only when it is Nothing. It
        ' sets the Jet provider before opening, so strDatabaseName can be a plain file path.
        Try
            OpenConnection = False

            If objConnection Is Nothing Then
                objConnection = CreateObject("ADODB.Connection")
            End If

            If Not objConnection Is Nothing Then
                With objConnection
                    .Provider = "Microsoft.Jet.OLEDB.4.0"
                    .Open(strDatabaseName)
                End With
                OpenConnection = True
            End If
        Catch ex As Exception
            OpenConnection = False
            WriteToLog(MODULE_NAME, "OpenConnection", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' close data connection
    ''' </summary>
    ''' <param name="objConnection"></param>
    ''' <remarks></remarks>
    Public Sub CloseConnection(ByRef objConnection As Object)

        ' If closing fails, the error is logged and Resume Next continues with the following
        ' statement, so the reference is still set to Nothing.
        On Error GoTo L0

        If objConnection Is Nothing Then Exit Sub

        ' 1 is the ADO adStateOpen value; a connection in any other state is not closed, only
        ' released.
        If objConnection.State = 1 Then objConnection.Close()

        objConnection = Nothing
        Exit Sub

L0:
        WriteToLog(MODULE_NAME, "CloseConnection", Err.Description)
        Resume Next

    End Sub

    ''' <summary>
    ''' Open data connection
    ''' </summary>
    ''' <param name="dbConnection"></param>
    ''' <param name="DataSource"></param>
    ''' <remarks></remarks>
    Public Function OpenOLEDBConnection(ByRef dbConnection As OleDbConnection, ByVal DataSource As String) As Boolean
        ' Always creates a new OleDbConnection and assigns it to dbConnection, whatever that
        ' argument held before. Returns True only if Open succeeds.
        OpenOLEDBConnection = False

        Try
            dbConnection = New OleDb.OleDbConnection("Provider = Microsoft.jet.oledb.4.0; data source = " & DataSource)
            dbConnection.Open()
            OpenOLEDBConnection = True

        Catch ex As Exception
            OpenOLEDBConnection = False
            WriteToLog(MODULE_NAME, "OpenOLEDBConnection", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Log errors.
    ''' </summary>
    ''' <param name="strModuleName"></param>
    ''' <param name="strFunctionName"></param>
    ''' <param name="strErrorMessage"></param>
    ''' <param name="ErrorNumber"></param>
    ''' <remarks></remarks>
    Public Sub WriteToLog(ByVal strModuleName As String, ByVal strFunctionName As String, ByVal strErrorMessage As String, Optional ByVal ErrorNumber As Long = 0)
        ' A missing log file is first created with its header. Each entry is then appended and the
        ' file is closed again.
        Try
            If Not File.Exists(ErrLogFilePath) Then
                InitializeErrorLog(ErrLogFilePath)
            End If

            Using swErrorLog As StreamWriter = File.AppendText(ErrLogFilePath)

                ' A zero ErrorNumber leaves the number column empty. Two tabs keep the message in
                ' the same column either way, e.g. "…ExecuteQuery()<tab><tab>message" against
                ' "…<tab>53<tab>message".
                If ErrorNumber = 0 Then
                    swErrorLog.WriteLine(Format(Now, "MM/dd/yyyy HH:mm:ss") & Space(3) & strModuleName & vbTab & strFunctionName & vbTab & vbTab & strErrorMessage)
                Else
                    swErrorLog.WriteLine(Format(Now, "MM/dd/yyyy HH:mm:ss") & Space(3) & strModuleName & vbTab & strFunctionName & vbTab & ErrorNumber & vbTab & strErrorMessage)
                End If

                swErrorLog.Flush()
                swErrorLog.Close()
            End Using
        Catch ex As Exception
            ' A logging failure is rethrown, so it escapes from the Catch blocks of the helpers
            ' that called WriteToLog.
            Throw New Exception(ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Write log file.
    ''' </summary>
    ''' <param name="ErrorLogFileName"></param>
    ''' <remarks></remarks>
    Public Sub InitializeErrorLog(ByVal ErrorLogFileName As String)
        ' With Resume Next, any failing step is skipped silently, so a header that cannot be
        ' written leaves no trace and raises no error.
        On Error Resume Next
        Dim theBuffer As String
        Dim strHeader As String
        Dim swLogFile As StreamWriter

        theBuffer = ""
        strHeader = ""

        ' The header line is the full name, the short name in parentheses, then "v" and
        ' productVersion.
        strHeader = ProductFullName & " (" & ProductShortName & ") v" & productVersion

        ' Opening without append mode overwrites any existing file at this path.
        swLogFile = New StreamWriter(ErrorLogFileName)
        swLogFile.WriteLine(Space(24) & strHeader)
        swLogFile.WriteLine("-----------------------------------------------------------------------------------------------------------")
        swLogFile.WriteLine("Copyright © 2014 Northwind Tools Ltd. All rights reserved.")
        swLogFile.WriteLine("-----------------------------------------------------------------------------------------------------------")
        swLogFile.WriteLine("System Information:")
        swLogFile.WriteLine("Server Name: " & Environment.MachineName)
        swLogFile.WriteLine("OS & Service Pack: " & Environment.OSVersion.ToString())
        swLogFile.WriteLine("-----------------------------------------------------------------------------------------------------------")
        swLogFile.Close()

    End Sub

    ''' <summary></summary>
    ''' <param name="varData"></param>
    ''' <returns>String (with quotes)</returns>
    ''' <remarks>Used in building SQL statements, adds quotes / apostrophes to the string</remarks>
    Public Function Quotes(ByVal varData As String) As String
        ' Wraps the value in apostrophes and doubles any inside it. For example, it's becomes
        ' 'it''s', so the embedded apostrophe cannot end the SQL literal early.
        Quotes = "'" & Replace(varData, "'", "''") & "'"
    End Function

#End Region

End Module
End Namespace
