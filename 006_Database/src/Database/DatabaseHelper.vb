Option Strict Off
Option Explicit On

Namespace Database
Friend Class DatabaseHelper
	
	Const MODULE_NAME As String = "Utility"
	Private Const adStateOpen As Integer = 1
	Private m_strErrorLogFileName As String ' error log file name
	Private m_strAppPath As String ' Application Path
    Private m_objRptFilterCriteria As EvreVik.RptFilterCriteria
    Public WriteOnly Property RptFilterCriteriaObject() As EvreVik.RptFilterCriteria
        Set(value As EvreVik.RptFilterCriteria)
            m_objRptFilterCriteria = value
        End Set
    End Property

	Public Property ErrorLogFileName() As String
		Get
			ErrorLogFileName = m_strErrorLogFileName
		End Get
		Set(ByVal Value As String)
			m_strErrorLogFileName = Value
		End Set
    End Property


	Public Property AppPath() As String
		Get
			AppPath = m_strAppPath
		End Get
		Set(ByVal Value As String)
			m_strAppPath = Value
		End Set
    End Property


	
	Public Function GetRecordCount(ByVal strTableName As String, ByVal strDatabase As String, Optional ByVal strCondition As String = "") As Integer
		'-------------------------------------------------------------------------------
		'Returns number of records in a table
		'Returns -1 if error ocures
		'-------------------------------------------------------------------------------
		
		Dim objConnection As Object
		Dim objRS As Object
		Dim lRecordCount As Integer
		
		On Error GoTo ErrLine
		
		lRecordCount = 0
		If OpenConnection(objConnection, strDatabase) = True Then
			' The condition goes in after " Where " only when it is non-empty, so an empty
			' condition counts the whole table. Table name and condition are placed into the SQL
			' text exactly as given.
			objRS = objConnection.Execute("Select count(*) as Field1 from " & strTableName & IIf(Len(strCondition) > 0, " Where " & strCondition, ""))
			
			If Not objRS Is Nothing Then
                ' State is nonzero only when the recordset is open.
                If objRS.State Then
                    If Not objRS.EOF Then
                        ' count(*) returns a single row, read through its alias Field1.
                        lRecordCount = objRS("Field1").Value
                    End If
                    CloseRecordset(objRS, True)
                End If
			End If
			CloseConnection(objConnection)
		End If
		
' This point is reached on both the success path and the error path. Resume has already cleared
' the error before this cleanup runs.
ExitHere: 
		GetRecordCount = lRecordCount
		' A second close is harmless, because the first CloseConnection already set the reference
		' to Nothing.
		If Not objConnection Is Nothing Then
			CloseConnection(objConnection)
        End If

        If Not objRS Is Nothing Then
            CloseRecordset(objRS)
        End If

		Exit Function
		
ErrLine: 
		' Errors are logged only when a log file name has been set. Otherwise they are dropped and
		' only the return value signals the failure.
		If Not ReportHelpers.ISEmpty(m_strErrorLogFileName) Then
			Call ReportHelpers.WriteToLogFile(m_strErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "GetRecordCount")
		End If
		' -1 keeps a failure apart from a real count of zero. ExitHere returns it.
		lRecordCount = -1
		Resume ExitHere

	End Function
	
	

	''' <summary>
	''' If Open fails, the created object is still left in objConnection, so callers should close it
	''' even when this returns False.
	''' </summary>
	Public Function OpenConnection(ByRef objConnection As Object, ByVal strDatabaseName As String) As Boolean
		'-------------------------------------------------------------------------------
		'Purpose            : Opens a connection with the given database name
		'Inputs             : Database Name
		'Returns            : Connection
		'Assumption         : Pointer to a connection is uninitialized
		'-------------------------------------------------------------------------------
		' Returns True on success
		'-------------------------------------------------------------------------------
		' The given database will be opened
		'-------------------------------------------------------------------------------
		
		On Error GoTo ErrLine
		
		OpenConnection = False
		
		' objConnection is ByRef. A new connection created here is handed back to the caller, who
		' must close it. A connection passed in is reused, so it must not already be open, because
		' Provider and Open are applied to it.
		If objConnection Is Nothing Then
			objConnection = CreateObject("ADODB.Connection")
		End If

		If Not objConnection Is Nothing Then
			With objConnection
				' Provider must be set before Open. strDatabaseName is then used as the Access
				' file to open.
				.Provider = "Microsoft.Jet.OLEDB.4.0"
				.Open(strDatabaseName)
			End With
            ' Reached only if Open raised no error. Any error goes to ErrLine and returns False.
            OpenConnection = True
        End If

ExitHere: 
        Exit Function

ErrLine: 
        If Not ReportHelpers.ISEmpty(m_strErrorLogFileName) Then
            Call ReportHelpers.WriteToLogFile(m_strErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "OpenConnection")
        End If
        OpenConnection = False
        Resume ExitHere

    End Function

    Public Function OpenRecordSet(ByRef objRecordset As Object, ByVal strQuery As String, ByRef objConnection As Object, Optional ByVal CursorType As ReportConstants.CursorType = ReportConstants.CursorType.adOpenDynamic, Optional ByVal LockType As ReportConstants.LockType = ReportConstants.LockType.adLockPessimistic, Optional ByVal CursorLocation As ReportConstants.CursorLocation = ReportConstants.CursorLocation.adUseServer) As Boolean
        '-------------------------------------------------------------------------------
        'Purpose            : Opens a recordset based on given query and connection
        'Inputs             : Connection Object and query string
        'Returns            : Recordset
        'Assumption         : Connection has alredy been created with valid string
        '                     Fopinters to Command and Recordset are Nothing
        '-------------------------------------------------------------------------------
        ' Returns True on success
        '-------------------------------------------------------------------------------
        ' Command and Recordset areinstantiated and opend
        '-------------------------------------------------------------------------------

        On Error GoTo ErrLine

        OpenRecordSet = True

        '  Create the Recordset object
        If objRecordset Is Nothing Then
            objRecordset = CreateObject("ADODB.Recordset")
        End If

        If Not objRecordset Is Nothing Then
            With objRecordset
                ' Lock type, cursor type and cursor location take effect only when set before
                ' Open.
                .LockType = LockType
                .CursorType = CursorType
                .CursorLocation = CursorLocation
                ' strQuery runs on the caller's connection, which stays owned by the caller.
                .ActiveConnection = objConnection
                .Open(strQuery)
            End With
        End If

ExitHere: 
        Exit Function

ErrLine: 
        If Not ReportHelpers.ISEmpty(m_strErrorLogFileName) Then
            Call ReportHelpers.WriteToLogFile(m_strErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "OpenRecordSet")
        End If
        OpenRecordSet = False
        Resume ExitHere

    End Function

    ''' <summary>
    ''' Pass blnSetNothing = False to keep the closed object. The default releases the reference.
    ''' </summary>
    Public Sub CloseRecordset(ByRef objRecordset As Object, Optional ByRef blnSetNothing As Boolean = True)
        '-------------------------------------------------------------------------------
        'Purpose            : Closes and releases a Recordset object
        'Inputs             : Recordset object
        'Returns            : None
        'Assumption         : Recordset has been valid state
        '-------------------------------------------------------------------------------
        'Object is closed and released
        '-------------------------------------------------------------------------------

        On Error GoTo ErrLine

        
        If Not objRecordset Is Nothing Then
            ' Close is called only on an open recordset, since ADO raises an error when closing
            ' one that is already closed.
            If objRecordset.State = adStateOpen Then
                objRecordset.Close()
                If Err.Number <> 0 Then
                    objRecordset.CancelUpdate()
                End If
            End If
        End If
        
ExitHere: 
        ' This runs after a logged error too, so the reference is released even if Close failed.
        If blnSetNothing = True Then
            objRecordset = Nothing
        End If

        Exit Sub
        
ErrLine: 
        If Not ReportHelpers.ISEmpty(m_strErrorLogFileName) Then
            Call ReportHelpers.WriteToLogFile(m_strErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "CloseRecordset")
        End If
        Resume ExitHere

	End Sub
	
	
	
	Public Sub CloseConnection(ByRef objConnection As Object)
		'-------------------------------------------------------------------------------
		'Purpose            : Closes and releases a Connection
		'Inputs             : Active Connection
		'Returns            : None
		'Assumption         : Pointer to a connection is valid
		'-------------------------------------------------------------------------------
		' Object is closed and released
		'-------------------------------------------------------------------------------
		
		On Error GoTo ErrLine
		
		
		If Not objConnection Is Nothing Then
			If objConnection.State = adStateOpen Then
				objConnection.Close()
			End If
		End If
		
ExitHere: 
		' The reference is always released, even after a failed Close.
		objConnection = Nothing
		
		Exit Sub
		
ErrLine: 
		If Not ReportHelpers.ISEmpty(m_strErrorLogFileName) Then
			Call ReportHelpers.WriteToLogFile(m_strErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "CloseConnection")
		End If
		Resume ExitHere
		
	End Sub
	
	Public Function DeleteRecords(ByVal strTableName As String, ByVal strDatabaseName As String, Optional ByVal strCondition As String = "") As Boolean
		'-------------------------------------------------------------------------------
		'Purpose            : Delteres records from the table based on given condition
		'Inputs             : table name, databasename and condition
		'Returns            : None
		'Assumption         : None
		'-------------------------------------------------------------------------------
		' True on success
		'-------------------------------------------------------------------------------
		' Records are deleted from table
		'-------------------------------------------------------------------------------
		
		Dim lobjConnect As Object
		
		On Error GoTo ErrLine
		
		DeleteRecords = False
		
		If OpenConnection(lobjConnect, strDatabaseName) Then
			' adExecuteNoRecords tells ADO not to build a recordset for the DELETE.
			' An empty condition deletes every row.
			lobjConnect.Execute("Delete from " & strTableName & IIf(Len(strCondition) > 0, " WHERE " & strCondition, ""), , adExecuteNoRecords) 'Execute, and delete records without showing confirmation message
			' True means the statement ran without error, not that any row matched.
			DeleteRecords = True
		End If
		
ExitHere: 
		' This also releases a connection left behind by a failed OpenConnection.
		If Not lobjConnect Is Nothing Then
			CloseConnection(lobjConnect)
		End If
		
		Exit Function
		
ErrLine: 
		If Not ReportHelpers.ISEmpty(m_strErrorLogFileName) Then
			Call ReportHelpers.WriteToLogFile(m_strErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "DeleteRecords")
		End If
		DeleteRecords = False
		Resume ExitHere
		
	End Function
	
End Class
End Namespace
