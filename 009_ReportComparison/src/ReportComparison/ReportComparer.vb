' Compares two report DataTables and stores their differences in a results table, either in SQL
' Server through SqlBulkCopy and EXCEPT queries or in an MDB file through late-bound ADO objects.
' Both entry points first keep only rows that lack an exact twin in the other report, labelled
' Deleted (base only) or Added (compare only). They then re-read those rows through a temporary
' CSV file and create Primary_Table, Target_Table and mGlob.RESULTANT_TABLE with one shared column
' layout. Deleted rows go to Primary_Table and Added rows to Target_Table, where column-by-column
' NOT IN filters move rows with unseen values into the results table; rows left over become
' Modified pairs whose changed columns are named. Exactly two change rows skip the working tables
' and are paired at once. The entry points store the progress and error handlers in shared fields
' that every helper invokes, so an entry point must run before any helper.
Imports System.Data.SqlClient
Imports Pelvera.CompareReports

Namespace ReportComparison
	''' <summary>
	''' Holds only Shared members; a run goes through CompareReportsInSQL or CompareReportsInMDB,
	''' which set the shared fields below that the other methods read.
	''' </summary>
	Friend Class ReportComparer
		Private Const t_strModuleName As String = "Pelvera.CompareReports - "
		''' <summary>
		''' Progress callback stored by each entry point and invoked by the helpers without a null
		''' check. Because it is Shared, a second run started while one is in progress replaces it
		''' for both.
		''' </summary>
		Private Shared actionEvent As Pelvera.CompareReports.ReportComparer.OnCollectionChangeEventHandler
		''' <summary>
		''' Error callback stored by each entry point; every catch block of the helpers raises the
		''' exception message through it before or after logging.
		''' </summary>
		Private Shared exceptionEvent As Pelvera.CompareReports.ReportComparer.OnExceptionOccuredEventHandler
		''' <summary>
		''' Passed to mGlob.OpenSQLConnection by CompareReportsInSQL and then used for every query
		''' and bulk copy of that run; the Finally block closes it.
		''' </summary>
		Private Shared m_SQLCon As SqlConnection
		''' <summary>
		''' Source text given to mGlob.WriteToLog by every catch block in the class.
		''' </summary>
		Private Shared strFuncName As String = "Pelvera.CompareReports - Compare"
		''' <summary>
		''' Working table for base-only (Deleted) rows. The name is placed inside square brackets in
		''' every SQL and MDB statement, and it is Public and writable, so changing it renames the
		''' table for all later runs.
		''' </summary>
		Public Shared PRIMARY_TABLE As String = "Primary_Table"
		''' <summary>
		''' Working table for compare-only (Added) rows, used the same way as PRIMARY_TABLE.
		''' </summary>
		Public Shared TARGET_TABLE As String = "Target_Table"

		''' <summary>
		''' Runs the SQL comparison. Each step reads what the previous step wrote to the server, so
		''' the order must stay as it is. Errors are raised to ExceptionHandler and logged, and the
		''' Finally block closes the connection and disposes the caller's BaseDataTable and
		''' CompareDataTable, so callers must not use them afterwards.
		''' </summary>
		Public Shared Sub CompareReportsInSQL(BaseDataTable As DataTable, CompareDataTable As DataTable, eventHandler As Pelvera.CompareReports.ReportComparer.OnCollectionChangeEventHandler, _
			ExceptionHandler As Pelvera.CompareReports.ReportComparer.OnExceptionOccuredEventHandler)
			Dim dAllChangeTable As New DataTable()

			Dim dSourceTable As New DataTable
			Try
				' If the connection does not open, nothing else runs and the handler fields keep
				' whatever an earlier run stored.
				If mGlob.OpenSQLConnection(mGlob.strSQLDBname, m_SQLCon, "", "") Then ' SQL Connection is opened
					actionEvent = eventHandler
					exceptionEvent = ExceptionHandler
					' Dropping the working tables first makes CreateDefaultSQLTables rebuild them
					' from this run's columns instead of reusing an old layout; the results table
					' is not dropped here.
					CleanupTempSQLTables(m_SQLCon)
					' Example: base rows {A,1},{B,2} and compare rows {A,1},{B,3} give two rows,
					' {B,2,Deleted} then {B,3,Added}, because {A,1} has an exact twin in both
					' reports.
					dAllChangeTable = GetOverAllChangesFromReports(BaseDataTable, CompareDataTable)
					' The compare report is no longer needed once the differences are built and is
					' released at once.
					CompareDataTable.Dispose()
					CompareDataTable = Nothing
					If dAllChangeTable IsNot Nothing AndAlso dAllChangeTable.Rows.Count > 0 Then

						' The CSV round trip rewrites text and lets the driver choose column
						' types, so the base schema is replaced by the round-tripped schema
						' without Change Type. This keeps the created SQL tables in the same
						' column order as the tables bulk-copied later.
						dAllChangeTable = UpdateOverAllChangeTable(dAllChangeTable)
						If dAllChangeTable IsNot Nothing AndAlso dAllChangeTable.Rows.Count > 0 Then
							BaseDataTable.Dispose()
							BaseDataTable = Nothing
							BaseDataTable = dAllChangeTable.Clone
							BaseDataTable.Columns.Remove("Change Type")
							BaseDataTable.AcceptChanges()
						End If
					End If
					Dim isSQLTableCreated As Boolean
					' With no differences the change table still has its columns, so the tables
					' are still created from BaseDataTable; only a Nothing or column-less table
					' ends the run here.
					If dAllChangeTable IsNot Nothing AndAlso dAllChangeTable.Columns.Count > 0 Then
						isSQLTableCreated = CreateDefaultSQLTables(BaseDataTable, m_SQLCon)
					Else : Exit Sub
					End If
					If isSQLTableCreated Then
						' Two change rows are treated as one old and one new row. For
						' {B,2,Deleted} and {B,3,Added} FindModifiedRows returns both rows marked
						' "Modified [Qty]"; if their first columns differ, the two rows are
						' written with their Deleted and Added labels. No column mappings are set,
						' so bulk copy matches columns by position.
						If dAllChangeTable.Rows.Count = 2 Then
							actionEvent.Invoke("Identifying Modified data...")
							dAllChangeTable = DirectCast(FindModifiedRows(dAllChangeTable), DataTable)
							Using BulkCopy As SqlClient.SqlBulkCopy = New SqlClient.SqlBulkCopy(m_SQLCon)
								BulkCopy.DestinationTableName = "[dbo].[" & mGlob.RESULTANT_TABLE & "]"
								BulkCopy.BatchSize = 50
								BulkCopy.WriteToServer(dAllChangeTable)
							End Using
							Exit Sub
						End If
						' After this, Primary_Table holds the base-only rows and Target_Table the
						' compare-only rows; the three searches below read only these two tables.
						CopyOverAllChangesTableToSQL(m_SQLCon, dAllChangeTable)
						' First pass: Primary_Table rows whose values are missing from
						' Target_Table are stored as Deleted. A False return means the error was
						' already reported, so the run stops here.
						If GetAddedAndDeletedRowsInSQL(m_SQLCon, PRIMARY_TABLE, TARGET_TABLE, BaseDataTable, True) = False Then
							Exit Sub
						End If
						' Second pass, with the tables swapped: Target_Table rows missing from
						' Primary_Table are stored as Added.
						If GetAddedAndDeletedRowsInSQL(m_SQLCon, TARGET_TABLE, PRIMARY_TABLE, BaseDataTable, False) = False Then
							Exit Sub
						End If
						' Rows that differ between the working tables but were not stored by the
						' two passes are taken as Modified, ordered by the first column.
						GetModifiedRowsInSQL(m_SQLCon, BaseDataTable.Columns(0).ColumnName)

						' The working tables are dropped once the results table holds every
						' difference; the results table stays for the caller to read.
						CleanupTempSQLTables(m_SQLCon)

					End If
				End If
			Catch ex As Exception
				exceptionEvent.Invoke(ex.Message)
				mGlob.WriteToLog(strFuncName, "CompareReportsInSQL", ex.Message, 0)
			Finally
				' Runs on success, early exit and error alike, so the connection is closed on
				' every path.
				If m_SQLCon IsNot Nothing Then
					mGlob.CloseSQLCOnnection(m_SQLCon)
				End If
				' These Dispose calls act on the caller's objects, since only the local references
				' are set to Nothing.
				If BaseDataTable IsNot Nothing Then
					BaseDataTable.Dispose()
					BaseDataTable = Nothing
				End If
				If CompareDataTable IsNot Nothing Then
					CompareDataTable.Dispose()
					CompareDataTable = Nothing
				End If
				If dAllChangeTable IsNot Nothing Then
					dAllChangeTable.Dispose()
					dAllChangeTable = Nothing
				End If
				If dSourceTable IsNot Nothing Then
					dSourceTable.Dispose()
					dSourceTable = Nothing
				End If
			End Try
		End Sub

		''' <summary>
		''' Doubles each closing bracket so a column name can sit inside [ ] in T-SQL, for example
		''' "Qty]x" becomes "Qty]]x"; the opening bracket needs no escape. A Nothing name is
		''' returned as it is.
		''' </summary>
		Private Shared Function QuoteSqlName(ByVal strName As String) As String
			If strName Is Nothing Then
				Return strName
			End If
			Return strName.Replace("]", "]]")
		End Function

		''' <summary>
		''' Drops the two working tables if they exist and leaves the results table alone. It does
		''' nothing on a closed connection, and errors are only logged, so a failed drop does not
		''' stop the caller.
		''' </summary>
		Public Shared Sub CleanupTempSQLTables(ByVal SqlCon As SqlConnection)
			Dim strSqlQuery As String = ""
			Try
				If SqlCon.State = ConnectionState.Open Then
					' OBJECT_ID with type 'U' looks only for a user table, so DROP TABLE runs only
					' when the table is there and never fails on a missing one.
					strSqlQuery = String.Format("IF OBJECT_ID(N'[{0}]', 'U') IS NOT NULL DROP TABLE [{1}]", PRIMARY_TABLE, PRIMARY_TABLE)
					mGlob.ExecuteQuery(strSqlQuery, SqlCon, "CleanupTempSQLTables")
					strSqlQuery = ""
					' Cleanup TARGET table
					strSqlQuery = String.Format("IF OBJECT_ID(N'[{0}]', 'U') IS NOT NULL DROP TABLE [{1}]", TARGET_TABLE, TARGET_TABLE)
					mGlob.ExecuteQuery(strSqlQuery, SqlCon, "CleanupTempSQLTables")
				End If
			Catch ex As Exception
				mGlob.WriteToLog(strFuncName, "CleanupTempSQLTables", ex.Message, 0)
			End Try
		End Sub

		''' <summary>
		''' Builds one column list from the DataTable and uses it for every table it creates.
		''' Without strTableName it creates Primary_Table, Target_Table and the results table, the
		''' last with an extra Change Type column; with a name it creates only that table, adding
		''' Change Type when ISFinalTable is True. It returns True after creation, False on an
		''' exception, and also False on a closed connection, because that path reaches no Return.
		''' </summary>
		Public Shared Function CreateDefaultSQLTables(Table As DataTable, SQLCon As SqlConnection, Optional strTableName As String = "", Optional ISFinalTable As Boolean = False) As Boolean
			' create a temp table, if already exists clean it up.
			Dim strQuery As String = ""
			Dim strFields As String = ""
			Try
				If SQLCon.State = ConnectionState.Open Then
					For Each Column As DataColumn In Table.Columns
						' The first column is always created as nvarchar(max) whatever its type,
						' so an Int32 key column still becomes text.
						If String.IsNullOrEmpty(strFields) Then
							strFields = String.Concat("[", QuoteSqlName(Column.ColumnName), "]", " nvarchar(max)")
							Continue For
						End If
						' Only these types produce a column, and any other type is left out, so
						' the created table then has fewer columns than the DataTable. Double and
						' Decimal map to float. Tables that already exist are reused as they are,
						' without a check of their layout.
						If Column.DataType.Name = "String" Then
							strFields = String.Concat(strFields, ",[", QuoteSqlName(Column.ColumnName), "]", " nvarchar(max)")
						ElseIf Column.DataType.Name = "Int32" Or Column.DataType.Name = "Int64" Then
							strFields = String.Concat(strFields, ",[", QuoteSqlName(Column.ColumnName), "]", " BigInt")
						ElseIf Column.DataType.Name = "Double" Or Column.DataType.Name = "Decimal" Then
							strFields = String.Concat(strFields, ",[", QuoteSqlName(Column.ColumnName), "]", " float")
						ElseIf Column.DataType.Name = "DateTime" Then
							' DateTime values are stored as text, not as a SQL date type.
							strFields = String.Concat(strFields, ",[", QuoteSqlName(Column.ColumnName), "]", " nvarChar(max)")
						End If
					Next
					If String.IsNullOrEmpty(strTableName) Then ' Table name is not given a name
						If Not mGlob.DoesTableExistsInDatabase(SQLCon, PRIMARY_TABLE) Then
							strQuery = String.Concat("Create Table [" & PRIMARY_TABLE & "] (", strFields, ")")
							mGlob.ExecuteQuery(strQuery, SQLCon, "CreateSQLTables")
						End If
						strQuery = ""
						If Not mGlob.DoesTableExistsInDatabase(SQLCon, TARGET_TABLE) Then
							strQuery = String.Concat("Create Table [" & TARGET_TABLE & "] (", strFields, ")")
							mGlob.ExecuteQuery(strQuery, SQLCon, "CreateSQLTables")
						End If
						strQuery = ""
						If Not mGlob.DoesTableExistsInDatabase(SQLCon, mGlob.RESULTANT_TABLE) Then
							' The results table gets the same columns plus a trailing Change Type,
							' matching the change tables whose last column holds the label.
							strQuery = String.Concat("Create Table [" & mGlob.RESULTANT_TABLE & "] (", strFields, ", [Change Type] nvarChar(max))")
							mGlob.ExecuteQuery(strQuery, SQLCon, "CreateSQLTables")
						End If

					Else ' if given table name
						If ISFinalTable Then
							If Not mGlob.DoesTableExistsInDatabase(SQLCon, strTableName) Then
								strQuery = String.Concat("Create Table [" & strTableName & "] (", strFields, ", [Change Type] nvarChar(max))")
								mGlob.ExecuteQuery(strQuery, SQLCon, "CreateSQLTables")
							End If
						Else
							If Not mGlob.DoesTableExistsInDatabase(SQLCon, strTableName) Then
								strQuery = String.Concat("Create Table [" & strTableName & "] (", strFields, ")")
								mGlob.ExecuteQuery(strQuery, SQLCon, "CreateSQLTables")
							End If
						End If
					End If
					' SQL table creation is done
					Return True
				End If
			Catch ex As Exception
				mGlob.WriteToLog(strFuncName, "CreateSQLTables", ex.Message, 0)
				Return False
			End Try

		End Function
		''' <summary>
		''' Finds the rows of strSourceTable whose values are missing from strTargetTable, labels
		''' them Deleted or Added according to NeededDeletedObjects, and bulk-copies them into the
		''' results table. Both branches run the same SELECT, so the label comes only from the flag.
		''' Any exception is reported and returns False so the caller can stop; the CTemp tables are
		''' dropped on every path.
		''' </summary>
		Public Shared Function GetAddedAndDeletedRowsInSQL(ByVal SQLCon As SqlConnection, strSourceTable As String, strTargetTable As String, dSourceTable As DataTable, NeededDeletedObjects As Boolean) As Boolean
			Dim whereStmnt As String = String.Empty
			Dim strSqlQuery As String = ""
			Dim dDeletedTable As DataTable = Nothing
			Dim strTempSQLQuery As String = ""
			Dim strSelectQuery As String = ""
			Dim idx As Integer
			Dim pk As Integer
			Dim tc As Integer
			Try
				strSelectQuery = ""
				' Drops CTemp0 to CTemp20, 21 tables in all, in one batch. SELECT INTO fails when
				' its target table already exists, so tables left by an earlier run must go first.
				For idx = 0 To 20
					If String.IsNullOrEmpty(strTempSQLQuery) Then
						strTempSQLQuery = String.Format("IF OBJECT_ID(N'[CTemp{0}]', 'U') IS NOT NULL DROP TABLE [CTemp{0}];", idx)
					Else
						strTempSQLQuery = String.Concat(strTempSQLQuery, String.Format("IF OBJECT_ID(N'[CTemp{0}]', 'U') IS NOT NULL DROP TABLE [CTemp{0}] ;", idx))

					End If
				Next
				mGlob.ExecuteQuery(strTempSQLQuery, SQLCon, "")


				strTempSQLQuery = ""
				' One CTemp table per column, numbered by column position, holds the distinct
				' non-null values of that column in the target table; column 2, for example, fills
				' CTemp2. Column names come from dSourceTable, so both working tables must use its
				' names.
				For tc = 0 To dSourceTable.Columns.Count - 1
					If String.IsNullOrEmpty(strTempSQLQuery) Then
						strTempSQLQuery = String.Format("SELECT DISTINCT [{0}] INTO CTemp{1} FROM [{2}] WHERE [{0}] IS NOT NULL ;", QuoteSqlName(dSourceTable.Columns(tc).ColumnName), tc, strTargetTable)
					Else
						strTempSQLQuery = String.Concat(strTempSQLQuery, String.Format("SELECT DISTINCT [{0}] INTO CTemp{1} FROM [{2}] WHERE [{0}] IS NOT NULL ;", QuoteSqlName(dSourceTable.Columns(tc).ColumnName), tc, strTargetTable))
					End If
				Next

				' If the batch succeeds, the filters read the smaller CTemp tables; otherwise they
				' query the target table directly with the same IS NOT NULL filter. NULLs are kept
				' out of every list because NOT IN against a set that contains NULL matches no
				' row.
				If mGlob.ExecuteQuery(strTempSQLQuery, SQLCon, "") Then
					For tc = 0 To dSourceTable.Columns.Count - 1
						' The first column joins with no operator. Description, names starting
						' with Group, and Int32, Int64 or Double columns are joined with AND, and
						' all others with OR. Because AND binds tighter in SQL, columns Id, Name
						' (String) and Qty (Int32) give "Id missing OR (Name missing AND Qty
						' missing)".
						If String.IsNullOrEmpty(strSelectQuery) Then
							strSelectQuery = String.Format("[{0}] NOT IN (Select [{0}] FROM [{1}])", QuoteSqlName(dSourceTable.Columns(tc).ColumnName), "CTemp" & tc)
							Continue For
						End If

						If (String.Compare(dSourceTable.Columns(tc).ColumnName, "Description", True, System.Globalization.CultureInfo.InvariantCulture) = 0) Then
							strSelectQuery = strSelectQuery & Space(1) & "AND" & Space(1) & String.Format("[{0}] NOT IN (Select [{0}] FROM [{1}])", QuoteSqlName(dSourceTable.Columns(tc).ColumnName), "CTemp" & tc)
						ElseIf dSourceTable.Columns(tc).ColumnName.StartsWith("Group") Then
							strSelectQuery = strSelectQuery & Space(1) & "AND" & Space(1) & String.Format("[{0}] NOT IN (Select [{0}] FROM [{1}])", QuoteSqlName(dSourceTable.Columns(tc).ColumnName), "CTemp" & tc)
						ElseIf dSourceTable.Columns(tc).DataType.Name = "Int32" Or dSourceTable.Columns(tc).DataType.Name = "Int64" Or dSourceTable.Columns(tc).DataType.Name = "Double" Then
							strSelectQuery = strSelectQuery & Space(1) & "AND" & Space(1) & String.Format("[{0}] NOT IN (Select [{0}] FROM [{1}])", QuoteSqlName(dSourceTable.Columns(tc).ColumnName), "CTemp" & tc)
						Else
							strSelectQuery = strSelectQuery & Space(1) & "OR" & Space(1) & String.Format("[{0}] NOT IN (Select [{0}] FROM [{1}])", QuoteSqlName(dSourceTable.Columns(tc).ColumnName), "CTemp" & tc)
						End If
					Next
				Else
					' Fallback with the same joining rule, reading the target table itself instead
					' of the CTemp copies.
					For Each Column As DataColumn In dSourceTable.Columns
						If String.IsNullOrEmpty(strSelectQuery) Then
							strSelectQuery = String.Format("[{0}] NOT IN (Select [{0}] FROM [{1}] WHERE [{0}] IS NOT NULL)", QuoteSqlName(Column.ColumnName), strTargetTable)
							Continue For
						End If

						If (String.Compare(Column.ColumnName, "Description", True, System.Globalization.CultureInfo.InvariantCulture) = 0) Then
							strSelectQuery = strSelectQuery & Space(1) & "AND" & Space(1) & String.Format("[{0}] NOT IN (Select [{0}] FROM [{1}] WHERE [{0}] IS NOT NULL)", QuoteSqlName(Column.ColumnName), strTargetTable)
						ElseIf Column.ColumnName.StartsWith("Group") Then
							strSelectQuery = strSelectQuery & Space(1) & "AND" & Space(1) & String.Format("[{0}] NOT IN (Select [{0}] FROM [{1}] WHERE [{0}] IS NOT NULL)", QuoteSqlName(Column.ColumnName), strTargetTable)
						ElseIf Column.DataType.Name = "Int32" Or Column.DataType.Name = "Int64" Or Column.DataType.Name = "Double" Then
							strSelectQuery = strSelectQuery & Space(1) & "AND" & Space(1) & String.Format("[{0}] NOT IN (Select [{0}] FROM [{1}] WHERE [{0}] IS NOT NULL)", QuoteSqlName(Column.ColumnName), strTargetTable)
						Else
							strSelectQuery = strSelectQuery & Space(1) & "OR" & Space(1) & String.Format("[{0}] NOT IN (Select [{0}] FROM [{1}] WHERE [{0}] IS NOT NULL)", QuoteSqlName(Column.ColumnName), strTargetTable)
						End If
					Next
				End If

				' Deleted pass: rows of the source table that match the filter are fetched with
				' every column.
				If NeededDeletedObjects Then
					strSqlQuery = ""
					actionEvent.Invoke("Identifying Deleted data...")
					strSqlQuery = String.Concat("SELECT * FROM [", strSourceTable, "] Where ", strSelectQuery)
					dDeletedTable = mGlob.OpenDataTableWithQuery(strSqlQuery, SQLCon, "GetAddedAndDeletedRowsInSQL")
					If dDeletedTable IsNot Nothing Then
						' added extra column with default value.
						Dim dColumns As New DataColumn("Change Type")
						' Adding a column with a default fills that value into each fetched row,
						' so every row is labelled without a loop; the column goes last to line up
						' with the results table's trailing Change Type.
						dColumns.DataType = Type.GetType("System.String")
						dColumns.DefaultValue = mGlob.ChangeTypeEnum.Deleted.ToString()
						dDeletedTable.Columns.Add(dColumns)
						dDeletedTable.AcceptChanges()
					End If
				Else
					' Added pass: same query, with the default label Added.
					actionEvent.Invoke("Identifying Added data...")
					strSqlQuery = String.Concat("SELECT * FROM [", strSourceTable, "] Where ", strSelectQuery)
					dDeletedTable = mGlob.OpenDataTableWithQuery(strSqlQuery, SQLCon, "GetAddedAndDeletedRowsInSQL")
					If dDeletedTable IsNot Nothing Then
						' added extra column with default value.
						Dim dColumns As New DataColumn("Change Type")
						dColumns.DataType = Type.GetType("System.String")
						dColumns.DefaultValue = mGlob.ChangeTypeEnum.Added.ToString()
						dDeletedTable.Columns.Add(dColumns)
						dDeletedTable.AcceptChanges()
					End If

				End If

				' Up to 500 rows are sent 50 at a time and larger sets 1000 at a time, so 501 rows
				' go in one batch. Columns match by position because no mappings are set.
				If dDeletedTable IsNot Nothing AndAlso dDeletedTable.Rows.Count > 0 Then
					Using BulkCopy As SqlClient.SqlBulkCopy = New SqlClient.SqlBulkCopy(SQLCon)
						BulkCopy.DestinationTableName = "[dbo].[" & mGlob.RESULTANT_TABLE & "]"
						Dim irows As Integer = dDeletedTable.Rows.Count
						If irows >= 1 AndAlso irows <= 500 Then
							BulkCopy.BatchSize = 50
						Else
							BulkCopy.BatchSize = 1000
						End If

						BulkCopy.WriteToServer(dDeletedTable)
					End Using
				End If
				Return True
			Catch ex As Exception
				mGlob.WriteToLog(strFuncName, "GetAddedandDeletedRowsInSQL", ex.Message, 0)
				exceptionEvent.Invoke(ex.Message)
				Return False
			Finally
				' cleanup the temp tables.
				strTempSQLQuery = ""
				' Drops CTemp0 up to the column count minus one, whether the method succeeded or
				' failed.
				For pk = 0 To dSourceTable.Columns.Count - 1
					If String.IsNullOrEmpty(strTempSQLQuery) Then
						strTempSQLQuery = String.Format("IF OBJECT_ID(N'[CTemp{0}]', 'U') IS NOT NULL DROP TABLE [CTemp{0}];", pk)
					Else
						strTempSQLQuery = String.Concat(strTempSQLQuery, String.Format("IF OBJECT_ID(N'[CTemp{0}]', 'U') IS NOT NULL DROP TABLE [CTemp{0}] ;", pk))

					End If
				Next
				mGlob.ExecuteQuery(strTempSQLQuery, SQLCon, "")
				strTempSQLQuery = ""
				strSqlQuery = ""
				whereStmnt = ""
				If dDeletedTable IsNot Nothing Then
					dDeletedTable.Dispose()
					dDeletedTable = Nothing
				End If

			End Try
		End Function

		''' <summary>
		''' Treats a row as modified when it differs between the two working tables but was not
		''' already stored in the results table as Added or Deleted.
		''' </summary>
		Public Shared Sub GetModifiedRowsInSQL(ByVal SQlCon As SqlConnection, ByVal strColumnName As String)
			Dim strExceptQuery As String = ""
			Dim dQueryModifiedTable As DataTable = Nothing
			Dim strFields As String = ""
			Try
				actionEvent.Invoke("Identifying Modified data...")
				' The inner query labels Primary_Table rows missing from Target_Table as Deleted
				' and the reverse as Added. EXCEPT compares whole rows, label included, so
				' subtracting the results table removes the rows the two earlier passes stored
				' with the same values and label.
				strExceptQuery = "SELECT * FROM ((SELECT *, 'Deleted' AS 'Change Type' FROM (SELECT * FROM [" & PRIMARY_TABLE & "] EXCEPT SELECT * FROM [" & TARGET_TABLE & "])x)UNION (SELECT *, 'Added' AS 'Change Type' FROM (SELECT * FROM [" & TARGET_TABLE & "] EXCEPT SELECT * FROM [" & PRIMARY_TABLE & "])y)) M"
				' Ordering by the first column puts rows that share a first-column value next to
				' each other, which the positional pairing in HighLightExactFieldChangeInTable
				' depends on. The query text is also kept in mGlob.strSqlQuery.
				mGlob.strSqlQuery = strExceptQuery & " EXCEPT " & vbCrLf & "SELECT * FROM [" & mGlob.RESULTANT_TABLE & "] ORDER BY [" & QuoteSqlName(strColumnName) & "]"
				dQueryModifiedTable = mGlob.OpenDataTableWithQuery(mGlob.strSqlQuery, SQlCon, "GetModifiedRowsInSQL")
				If dQueryModifiedTable IsNot Nothing AndAlso dQueryModifiedTable.Columns.Count > 0 Then
					' The Deleted/Added label from the query is replaced by a new Change Type
					' column defaulting to Modified, which is the label
					' HighLightExactFieldChangeInTable selects on.
					dQueryModifiedTable.Columns.Remove("Change Type")
					dQueryModifiedTable.AcceptChanges()
					Dim dColumns As New DataColumn("Change Type")
					dColumns.DataType = Type.GetType("System.String")
					dColumns.DefaultValue = mGlob.ChangeTypeEnum.Modified.ToString()
					dQueryModifiedTable.Columns.Add(dColumns)
					dQueryModifiedTable.AcceptChanges()
				End If
				If dQueryModifiedTable IsNot Nothing AndAlso dQueryModifiedTable.Rows.Count > 0 Then
					' The table is replaced by the old/new pairs, each carrying the list of
					' changed columns in Change Type.
					dQueryModifiedTable = DirectCast(HighLightExactFieldChangeInTable(dQueryModifiedTable, False), DataTable)
					Using BulkCopy As SqlClient.SqlBulkCopy = New SqlClient.SqlBulkCopy(SQlCon)
						BulkCopy.DestinationTableName = "[dbo].[" & mGlob.RESULTANT_TABLE & "]"
						Dim irows As Integer = dQueryModifiedTable.Rows.Count
						If irows >= 1 AndAlso irows <= 500 Then
							BulkCopy.BatchSize = 50
						Else
							BulkCopy.BatchSize = 1000
						End If

						BulkCopy.WriteToServer(dQueryModifiedTable)

					End Using
				End If

			Catch ex As Exception

				exceptionEvent.Invoke(ex.Message)
				mGlob.WriteToLog(strFuncName, "GetModifiedRowsInSQL", ex.Message, 0)
			Finally
				If dQueryModifiedTable IsNot Nothing Then
					dQueryModifiedTable.Dispose()
					dQueryModifiedTable = Nothing
				End If
				strExceptQuery = ""
			End Try
		End Sub

		''' <summary>
		''' Splits the change table by label: Deleted rows go to Primary_Table and Added rows to
		''' Target_Table, each without Change Type, since those tables have no such column and bulk
		''' copy matches by position. Nothing happens on a closed connection or an empty change
		''' table.
		''' </summary>
		Public Shared Sub CopyOverAllChangesTableToSQL(ByVal SQlCon As SqlConnection, ByVal OverAllChangeTable As DataTable)
			Dim dNewTable As DataTable = New DataTable()
			Dim rChanges() As DataRow = Nothing
			Dim dCompareReportTable As DataTable = New DataTable()
			Dim strSqlQuery As String = ""
			Dim strFields As String = ""
			Try

				If SQlCon.State = ConnectionState.Open AndAlso OverAllChangeTable IsNot Nothing AndAlso OverAllChangeTable.Rows.Count > 0 Then
					actionEvent.Invoke("Processing 'Base Report. Please wait...")
					' The empty clones remain when a label has no rows, so the row-count checks
					' below skip that copy.
					dNewTable = OverAllChangeTable.Clone()
					dCompareReportTable = OverAllChangeTable.Clone()
					' DataTable.Select filter text; the bracket quoting is needed because the
					' column name contains a space.
					rChanges = OverAllChangeTable.Select("[Change Type]= 'Deleted'")
					If rChanges IsNot Nothing AndAlso rChanges.Count() > 0 Then
						dNewTable = rChanges.CopyToDataTable()
					End If

					If dNewTable IsNot Nothing AndAlso dNewTable.Rows.Count > 0 Then
						dNewTable.Columns.Remove("Change Type")
						dNewTable.AcceptChanges()
						Using BulkCopy As SqlClient.SqlBulkCopy = New SqlClient.SqlBulkCopy(SQlCon)
							BulkCopy.DestinationTableName = "[dbo].[" & PRIMARY_TABLE & "]"
							Dim irows As Integer = dNewTable.Rows.Count
							If irows >= 1 AndAlso irows <= 500 Then
								BulkCopy.BatchSize = 50
							Else
								BulkCopy.BatchSize = 1000
							End If

							BulkCopy.WriteToServer(dNewTable)

						End Using
					End If
					actionEvent.Invoke("Processing 'Compared Report'. Please wait...")
					rChanges = Nothing
					rChanges = OverAllChangeTable.Select("[Change Type]= 'Added'")
					If rChanges IsNot Nothing AndAlso rChanges.Count() > 0 Then
						dCompareReportTable = rChanges.CopyToDataTable()
					End If

					If dCompareReportTable IsNot Nothing AndAlso dCompareReportTable.Rows.Count > 0 Then
						dCompareReportTable.Columns.Remove("Change Type")
						dCompareReportTable.AcceptChanges()
						Using BulkCopy As SqlClient.SqlBulkCopy = New SqlClient.SqlBulkCopy(SQlCon)
							BulkCopy.DestinationTableName = "[dbo].[" & TARGET_TABLE & "]"
							Dim irows As Integer = dCompareReportTable.Rows.Count
							If irows >= 1 AndAlso irows <= 500 Then
								BulkCopy.BatchSize = 50
							Else
								BulkCopy.BatchSize = 1000
							End If

							BulkCopy.WriteToServer(dCompareReportTable)

						End Using
					End If
				End If
			Catch ex As Exception
				exceptionEvent.Invoke(ex.Message)
				mGlob.WriteToLog(strFuncName, "CopyOverAllChangesTableToSQL", ex.Message, 0)
			Finally
				If dNewTable IsNot Nothing Then
					dNewTable.Dispose()
					dNewTable = Nothing
				End If

				If dCompareReportTable IsNot Nothing Then
					dCompareReportTable.Dispose()
					dCompareReportTable = Nothing
				End If
				If rChanges IsNot Nothing Then
					rChanges = Nothing
				End If
			End Try
		End Sub

#Region " COMPARE REPORTS IN MDB"
		''' <summary>
		''' Runs the comparison in the MDB file at mGlob.MDBFilePath through a late-bound ADO
		''' connection. The steps follow the SQL path, except that the results table is dropped at
		''' the start and kept at the end, and the modified search runs in memory. The Finally block
		''' disposes the caller's tables.
		''' </summary>
		Public Shared Sub CompareReportsInMDB(BaseDataTable As DataTable, CompareDataTable As DataTable, eventHandler As Pelvera.CompareReports.ReportComparer.OnCollectionChangeEventHandler, _
			ExceptionHandler As Pelvera.CompareReports.ReportComparer.OnExceptionOccuredEventHandler)
			Dim objCon As Object = Nothing
			Dim dOverAllChangeTable As DataTable = Nothing
			Dim dDeletedTable As DataTable = Nothing
			Dim bcreate As Boolean
			Try
				If mGlob.OpenConnection(objCon, mGlob.MDBFilePath) Then
					actionEvent = eventHandler
					exceptionEvent = ExceptionHandler
					' cleanup the temp tables.
					CleanupMDBTables(objCon, False)
					dOverAllChangeTable = GetOverAllChangesFromReports(BaseDataTable, CompareDataTable)
					CompareDataTable.Dispose()
					CompareDataTable = Nothing
					If dOverAllChangeTable IsNot Nothing AndAlso dOverAllChangeTable.Rows.Count > 0 Then
						dOverAllChangeTable = UpdateOverAllChangeTable(dOverAllChangeTable)
						' Unlike the SQL path, the schema is replaced whenever the round trip
						' returns a table, even one with no rows.
						If dOverAllChangeTable IsNot Nothing Then
							BaseDataTable = Nothing
							BaseDataTable = dOverAllChangeTable.Clone
							BaseDataTable.Columns.Remove("Change Type")
							BaseDataTable.AcceptChanges()
						End If
					End If

					If dOverAllChangeTable IsNot Nothing AndAlso dOverAllChangeTable.Columns.Count > 0 Then
						bcreate = CreateDefaultMDBTables(objCon, BaseDataTable)
					Else : Exit Sub
					End If
					If bcreate Then
						' Two change rows are paired directly, as in the SQL path, and written row
						' by row.
						If dOverAllChangeTable.Rows.Count = 2 Then
							actionEvent.Invoke("Identifying Modified data...")
							dOverAllChangeTable = DirectCast(FindModifiedRows(dOverAllChangeTable), DataTable)
							CopyDataTableContentstoMDB(objCon, dOverAllChangeTable, mGlob.RESULTANT_TABLE)
							Exit Sub
						End If
						' The MDB working tables keep their Change Type column, so the copied rows
						' still carry Deleted or Added.
						CopyOverAllChangesToMDB(objCon, dOverAllChangeTable, BaseDataTable)
						' Both passes insert SELECT * rows from the working tables, so the stored
						' Change Type values (Deleted from Primary_Table, Added from Target_Table)
						' become the result labels; the last argument changes only the progress
						' text.
						If GetAddedAndDeletedRowsFromMDB(objCon, BaseDataTable, PRIMARY_TABLE, TARGET_TABLE, False) = False Then
							Exit Sub
						End If

						If GetAddedAndDeletedRowsFromMDB(objCon, BaseDataTable, TARGET_TABLE, PRIMARY_TABLE, True) = False Then
							Exit Sub
						End If
						' The in-memory change table is compared against what the two passes
						' stored.
						GetModifiedRowsFromMDB(objCon, dOverAllChangeTable)
					End If
				End If
			Catch ex As Exception
				exceptionEvent.Invoke(ex.Message)
				mGlob.WriteToLog(strFuncName, "CompareReportsInMDB", ex.Message, 0)
			Finally
				' True keeps the results table for the caller and drops only the two working
				' tables.
				CleanupMDBTables(objCon, True)
				If objCon IsNot Nothing Then
					objCon.close()
					objCon = Nothing
				End If
				If BaseDataTable IsNot Nothing Then
					BaseDataTable.Dispose()
					BaseDataTable = Nothing
				End If
				If CompareDataTable IsNot Nothing Then
					CompareDataTable.Dispose()
					CompareDataTable = Nothing
				End If
				If dOverAllChangeTable IsNot Nothing Then
					dOverAllChangeTable.Dispose()
					dOverAllChangeTable = Nothing
				End If
			End Try
		End Sub

		''' <summary>
		''' Checks each table through mGlob.DoesTableExistsInMDB on the file path and then drops it
		''' on ObjCon. NeedResultantTable True keeps the results table; False drops it too. Errors
		''' are only logged, and an error ends the remaining drops.
		''' </summary>
		Public Shared Sub CleanupMDBTables(ByVal ObjCon As Object, NeedResultantTable As Boolean)
			Dim strSqlQuery As String = ""
			Dim objCmd As Object = CreateObject("ADODB.Command")
			Try
				If mGlob.DoesTableExistsInMDB(mGlob.MDBFilePath, PRIMARY_TABLE) Then
					objCmd.ActiveConnection = ObjCon
					objCmd.CommandText = "DROP TABLE [" & PRIMARY_TABLE & "]"
					objCmd.Execute()
				End If
				objCmd.CommandText = ""

				If mGlob.DoesTableExistsInMDB(mGlob.MDBFilePath, TARGET_TABLE) Then
					objCmd.ActiveConnection = ObjCon
					objCmd.CommandText = "DROP TABLE [" & TARGET_TABLE & "]"
					objCmd.Execute()
				End If
				If NeedResultantTable = False Then
					If mGlob.DoesTableExistsInMDB(mGlob.MDBFilePath, mGlob.RESULTANT_TABLE) Then
						objCmd.ActiveConnection = ObjCon
						objCmd.CommandText = "DROP TABLE [" & mGlob.RESULTANT_TABLE & "]"
						objCmd.Execute()
					End If
				End If
			Catch ex As Exception
				mGlob.WriteToLog(strFuncName, "CleanupMDBTables", ex.Message, 0)
			Finally
				If objCmd IsNot Nothing Then
					objCmd = Nothing
				End If
			End Try
		End Sub

		''' <summary>
		''' Creates each of the three MDB tables that does not exist yet, all from one column list.
		''' The first column is TEXT(255); String and DateTime become TEXT(255); Int32, Int64,
		''' Double and Decimal become DOUBLE; other types are left out. Each table then gets its own
		''' trailing Change Type column. Returns False on a closed connection or an exception.
		''' </summary>
		Public Shared Function CreateDefaultMDBTables(ByVal ObjCon As Object, dTable As DataTable) As Boolean
			' create a temp table, if already exists clean it up.
			Dim bool_Success As Boolean
			Dim strFields As String = ""
			Dim strQuery As String = ""
			Try
				If ObjCon.State = ConnectionState.Open Then
					For Each Column As DataColumn In dTable.Columns
						If String.IsNullOrEmpty(strFields) Then
							strFields = String.Concat("[", Column.ColumnName, "]", " TEXT(255)")
							Continue For
						End If
						If Column.DataType.Name = "String" Or Column.DataType.Name = "DateTime" Then
							strFields = String.Concat(strFields, ",[", Column.ColumnName, "]", " TEXT(255)")
						ElseIf Column.DataType.Name = "Int32" Or Column.DataType.Name = "Int64" Or Column.DataType.Name = "Double" Or Column.DataType.Name = "Decimal" Then
							strFields = String.Concat(strFields, ",[", Column.ColumnName, "]", " DOUBLE")
						ElseIf Column.ColumnName = "Change Type" Then
							Continue For
						End If
					Next
					strQuery = ""
					' Create Primary_table table
					If Not mGlob.DoesTableExistsInMDB(mGlob.MDBFilePath, PRIMARY_TABLE) Then
						' In the working tables Change Type holds the Deleted or Added label
						' copied from the change table.
						strQuery = String.Concat("Create Table [" & PRIMARY_TABLE & "] (", strFields, ", [Change Type] Text(30) )")
						ObjCon.Execute(strQuery, , mGlob.ExecuteOptionEnum.adExecuteNoRecords)
					End If

					strQuery = ""
					' Create Target_table table
					If Not mGlob.DoesTableExistsInMDB(mGlob.MDBFilePath, TARGET_TABLE) Then
						strQuery = String.Concat("Create Table [" & TARGET_TABLE & "] (", strFields, ", [Change Type] Text(30) )")
						ObjCon.Execute(strQuery, , mGlob.ExecuteOptionEnum.adExecuteNoRecords)
					End If

					strQuery = ""
					' Create resultant table
					If Not mGlob.DoesTableExistsInMDB(mGlob.MDBFilePath, mGlob.RESULTANT_TABLE) Then
						' The results table's Change Type is MEMO, the long-text type, so longer
						' "Modified [..], [..]" lists have room.
						strQuery = String.Concat("Create Table [" & mGlob.RESULTANT_TABLE & "] (", strFields, ", [Change Type] MEMO )")
						ObjCon.Execute(strQuery, , mGlob.ExecuteOptionEnum.adExecuteNoRecords)
					End If
					' MDB table creation is done.
					Return True

				Else
					Return False
				End If

			Catch ex As Exception
				mGlob.WriteToLog(strFuncName, "CreateDefaultMDBTables", ex.Message, 0)
				Return False
			End Try
		End Function

		''' <summary>
		''' Appends every DataTable row not marked deleted to strTableName through an ADO recordset.
		''' Fields are set by column name, so each DataTable column must exist in the target table.
		''' DBNull becomes Nothing.
		''' </summary>
		Public Shared Sub CopyDataTableContentstoMDB(ByVal objCn As Object, ByVal dTable As DataTable, strTableName As String)
			Dim objRs As Object = Nothing
			Dim strSqlQuery As String = String.Empty
			Dim strFields As String = ""
			Dim strLimitedData As String = ""
			Try
				If objCn.State = ConnectionState.Open Then
					objRs = CreateObject("ADODB.Recordset")
					' "where 1=2" opens an empty recordset on the table's columns so rows can be
					' added.
					strSqlQuery = "Select * from [" & strTableName & "] where 1=2"
					objRs.Open(strSqlQuery, objCn, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockPessimistic)

					' The numeric recordset State is used as a truth value, so any non-zero (open)
					' state continues.
					If objRs.State AndAlso dTable IsNot Nothing AndAlso dTable.Rows.Count > 0 Then
						For Each dRowObj As DataRow In dTable.Rows
							If dRowObj.RowState <> DataRowState.Deleted Then
								objRs.AddNew()
								For Each Column As DataColumn In dTable.Columns
									If IsDBNull(dRowObj(Column.ColumnName)) Then
										objRs(Column.ColumnName) = Nothing
									Else
										' The length test is made on the text form of any value,
										' so a 300-character description is stored as its first
										' 255 characters, matching the TEXT(255) columns.
										If CStr(dRowObj(Column.ColumnName)).Length > 255 Then
											strLimitedData = Left(CStr(dRowObj(Column.ColumnName)), 255)
											objRs(Column.ColumnName) = strLimitedData
											strLimitedData = ""
										Else
											objRs(Column.ColumnName) = dRowObj(Column.ColumnName)
										End If
									End If
								Next
								' Update commits the row begun by AddNew before the next one
								' starts.
								objRs.Update()
							End If
						Next
					End If
				End If
			Catch ex As Exception

				exceptionEvent.Invoke(ex.Message)
				mGlob.WriteToLog(strFuncName, "CopyDataTableContentstoMDB", ex.Message, 0)
			Finally
				' Closes the recordset only when it is open.
				If objRs.state Then
					objRs.Close()
				End If
				strSqlQuery = ""
			End Try
		End Sub

		''' <summary>
		''' Writes Deleted rows to Primary_Table and Added rows to Target_Table with Change Type
		''' kept, so the later INSERT ... SELECT * carries each label into the results table.
		''' Nothing happens on a closed connection or an empty change table.
		''' </summary>
		Public Shared Sub CopyOverAllChangesToMDB(ByVal ObjCon As Object, ByVal dAllChangeTable As DataTable, BaseTable As DataTable)
			Dim dNewTable As DataTable = New DataTable()
			Dim rChanges() As DataRow = Nothing
			Dim dCompareReportTable As DataTable = New DataTable()
			Try
				If ObjCon.State = ConnectionState.Open AndAlso dAllChangeTable IsNot Nothing AndAlso dAllChangeTable.Rows.Count > 0 Then
					actionEvent.Invoke("Processing 'Base Report'. Please wait...")

					dNewTable = dAllChangeTable.Clone()
					dCompareReportTable = dAllChangeTable.Clone()
					rChanges = dAllChangeTable.Select("[Change Type]= 'Deleted'")
					If rChanges IsNot Nothing AndAlso rChanges.Count() > 0 Then
						dNewTable = rChanges.CopyToDataTable()
						If dNewTable IsNot Nothing AndAlso dNewTable.Rows.Count > 0 Then
							CopyDataTableContentstoMDB(ObjCon, dNewTable, PRIMARY_TABLE)
						End If
					End If
					actionEvent.Invoke("Processing 'Compared Report'. Please wait...")
					rChanges = Nothing
					rChanges = dAllChangeTable.Select("[Change Type]= 'Added'")
					If rChanges IsNot Nothing AndAlso rChanges.Count() > 0 Then
						dCompareReportTable = rChanges.CopyToDataTable()
					End If

					If dCompareReportTable IsNot Nothing AndAlso dCompareReportTable.Rows.Count > 0 Then
						CopyDataTableContentstoMDB(ObjCon, dCompareReportTable, TARGET_TABLE)
					End If
				End If

			Catch ex As Exception
				exceptionEvent.Invoke(ex.Message)
				mGlob.WriteToLog(strFuncName, "CopyOverAllChangesToMDBTable", ex.Message, 0)
			Finally
				If dNewTable IsNot Nothing Then
					dNewTable.Dispose()
					dNewTable = Nothing
				End If

				If dCompareReportTable IsNot Nothing Then
					dCompareReportTable.Dispose()
					dCompareReportTable = Nothing
				End If
				If rChanges IsNot Nothing Then
					rChanges = Nothing
				End If
			End Try
		End Sub

		''' <summary>
		''' Builds the same NOT IN filter as the SQL path, without CTemp tables, and inserts the
		''' matching strSourceTable rows in one INSERT ... SELECT *, which needs the working and
		''' results tables to have the same column order. On an exception it reports, drops all
		''' three MDB tables and returns False; a closed connection returns False without a report.
		''' </summary>
		Public Shared Function GetAddedAndDeletedRowsFromMDB(ByVal ObjCon As Object, dTable As DataTable, strSourceTable As String, strTargetTable As String, NeededDeletedObjects As Boolean) As Boolean
			Dim whereStmnt As String = String.Empty
			Dim strSqlQuery As String = ""
			Dim objCmd As Object = CreateObject("ADODB.Command")
			Try
				If ObjCon.State Then
					For Each Column As DataColumn In dTable.Columns
						' Change Type is skipped so the label never takes part in the match.
						If String.Compare(Column.ColumnName, "Change Type", True, System.Globalization.CultureInfo.InvariantCulture) = 0 Then
							Continue For
						End If
						If String.IsNullOrEmpty(whereStmnt) Then
							' Joining rule as in the SQL path: the first column needs no operator,
							' the listed kinds join with AND and the rest with OR, with AND
							' binding tighter.
							whereStmnt = String.Format("[{0}] NOT IN (Select [{0}] FROM [{1}] WHERE [{0}] IS NOT NULL)", Column.ColumnName, strTargetTable)
							Continue For
						End If
						If (String.Compare(Column.ColumnName, "Description", True, System.Globalization.CultureInfo.InvariantCulture) = 0) Then
							whereStmnt = whereStmnt & Space(1) & "AND" & Space(1) & String.Format("[{0}] NOT IN (Select [{0}] FROM [{1}] WHERE [{0}] IS NOT NULL)", Column.ColumnName, strTargetTable)
						ElseIf Column.ColumnName.StartsWith("Group") Then
							whereStmnt = whereStmnt & Space(1) & "AND" & Space(1) & String.Format("[{0}] NOT IN (Select [{0}] FROM [{1}] WHERE [{0}] IS NOT NULL)", Column.ColumnName, strTargetTable)
						ElseIf Column.DataType.Name = "Int32" Or Column.DataType.Name = "Int64" Or Column.DataType.Name = "Double" Then
							whereStmnt = whereStmnt & Space(1) & "AND" & Space(1) & String.Format("[{0}] NOT IN (Select [{0}] FROM [{1}] WHERE [{0}] IS NOT NULL)", Column.ColumnName, strTargetTable)
						Else
							whereStmnt = whereStmnt & Space(1) & "OR" & Space(1) & String.Format("[{0}] NOT IN (Select [{0}] FROM [{1}] WHERE [{0}] IS NOT NULL)", Column.ColumnName, strTargetTable)
						End If
					Next

					' Both branches build the same statement; only the progress text differs.
					If NeededDeletedObjects Then
						strSqlQuery = ""
						actionEvent.Invoke("Identifying Deleted data...")
						strSqlQuery = "INSERT INTO [" & mGlob.RESULTANT_TABLE & "] SELECT * FROM [" & strSourceTable & "] Where " & whereStmnt
					Else
						strSqlQuery = ""
						actionEvent.Invoke("Identifying Added data...")
						strSqlQuery = "INSERT INTO [" & mGlob.RESULTANT_TABLE & "] SELECT * FROM [" & strSourceTable & "] Where " & whereStmnt
					End If

					objCmd.ActiveConnection = ObjCon
					objCmd.CommandText = strSqlQuery
					objCmd.Execute()
					Return True
				End If
			Catch ex As Exception
				exceptionEvent.Invoke(ex.Message)
				mGlob.WriteToLog(strFuncName, "GetAddedAndDeletedRowsFromMDB", ex.Message, 0)
				CleanupMDBTables(ObjCon, False)
				Return False
			Finally
				If objCmd IsNot Nothing Then
					objCmd = Nothing
				End If
			End Try
		End Function

		''' <summary>
		''' Reads back what the Added and Deleted passes stored, finds the change rows that are not
		''' among them, marks them Modified, names the changed columns and appends them to the
		''' results table. When the results table is empty, every change row is treated as Modified.
		''' </summary>
		Public Shared Sub GetModifiedRowsFromMDB(ByVal ObjCon As Object, ByVal OverAllChangesTable As DataTable)
			Dim Conn As New OleDb.OleDbConnection()
			Dim dQueryModifiedTable As New DataTable
			Dim row As DataRow = Nothing
			Dim dModifiedDataTable As New DataTable()
			Dim objRs As Object = CreateObject("ADODB.Recordset")
			Dim strColumnSortColumn As String
			Dim i As Integer
			Dim strSql As String
			Dim dColumns As DataColumn
			Dim rChanges() As DataRow
			Dim strCols As String
			Dim column As DataColumn
			Try
				actionEvent.Invoke("Identifying Modified data...")
				' The clones give the read-back table the change table's columns, so fields can be
				' copied by name.
				dModifiedDataTable = OverAllChangesTable.Clone()
				dQueryModifiedTable = OverAllChangesTable.Clone()
				strSql = "SELECT * FROM [" & mGlob.RESULTANT_TABLE & "]"
				objRs.Open(strSql, ObjCon, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockPessimistic)

				If objRs.State = ConnectionState.Open Then
					If Not objRs.EOF Then
						While Not objRs.EOF

							row = dQueryModifiedTable.NewRow()
							For i = 0 To objRs.Fields.Count - 1
								' Each recordset field is copied into the DataTable column of the
								' same name; a field with no such column raises an error.
								row.Item(objRs.Fields.Item(i).Name) = objRs.Fields(i).Value
							Next
							dQueryModifiedTable.Rows.Add(row)
							objRs.MoveNext()
						End While
					End If
					dQueryModifiedTable.AcceptChanges()
				End If

				If dQueryModifiedTable IsNot Nothing AndAlso dQueryModifiedTable.Rows.Count > 0 Then
					' Returns the rows of either table that have no exact twin in the other, all
					' marked Modified. With change rows {A,1,Deleted}, {B,2,Deleted} and
					' {B,3,Added}, of which only {A,1,Deleted} was stored, {B,2} and {B,3} come
					' back.
					dModifiedDataTable = GetDataRelationForModifiedTable(dQueryModifiedTable, OverAllChangesTable)
					If dModifiedDataTable IsNot Nothing AndAlso dModifiedDataTable.Rows.Count > 0 Then

						'''**************  SORTING TABLE BASED ON COLUMNS **************
						strColumnSortColumn = ""
						' The sort list names every column in order, with the first column as the
						' primary key, so rows with the same first value sit together before
						' HighLightExactFieldChangeInTable pairs them.
						For Each dcolumn As DataColumn In OverAllChangesTable.Columns
							If String.IsNullOrEmpty(strColumnSortColumn) Then
								strColumnSortColumn = dcolumn.ColumnName
								Continue For
							Else
								strColumnSortColumn = strColumnSortColumn & "," & dcolumn.ColumnName
							End If
						Next

						dModifiedDataTable = dModifiedDataTable.Select("", strColumnSortColumn).CopyToDataTable
						If dModifiedDataTable IsNot Nothing AndAlso dModifiedDataTable.Rows.Count > 0 Then
							''''**************  FIND EXACT MODIFIED FIELDS AND HIGHLIGHT THE RESULTS ******************
							dModifiedDataTable = DirectCast(HighLightExactFieldChangeInTable(dModifiedDataTable, False), DataTable)
						End If
						CopyDataTableContentstoMDB(ObjCon, dModifiedDataTable, mGlob.RESULTANT_TABLE)
						' Leaves before the branch below, which runs only when nothing was stored.
						Exit Sub
					End If

				Else
					' Runs only when Change Type is the last column, where it is replaced by a
					' column defaulting to Modified that fills every row.
					If OverAllChangesTable.Columns(OverAllChangesTable.Columns.Count - 1).ColumnName = "Change Type" Then
						OverAllChangesTable.Columns.Remove("Change Type")
						dColumns = New DataColumn("Change Type")
						With dColumns
							.DataType = Type.GetType("System.String")
							.DefaultValue = "Modified"
						End With
						OverAllChangesTable.Columns.Add(dColumns)
						OverAllChangesTable.AcceptChanges()

						''**************  SORTING TABLE BASED ON COLUMNS **************
						strCols = ""
						For Each column In OverAllChangesTable.Columns
							If String.IsNullOrEmpty(strCols) Then
								strCols = column.ColumnName
								Continue For
							Else
								strCols = strCols & "," & column.ColumnName
							End If
						Next
						rChanges = OverAllChangesTable.Select("", strCols)
						If rChanges IsNot Nothing AndAlso rChanges.Count() > 0 Then
							OverAllChangesTable = rChanges.CopyToDataTable()
						End If
						rChanges = Nothing
						dColumns = Nothing
					End If
					If OverAllChangesTable IsNot Nothing AndAlso OverAllChangesTable.Rows.Count > 0 Then
						' Pairs the sorted rows, names their changed columns and writes them to
						' the results table.
						OverAllChangesTable = DirectCast(HighLightExactFieldChangeInTable(OverAllChangesTable, False), DataTable)
						CopyDataTableContentstoMDB(ObjCon, OverAllChangesTable, mGlob.RESULTANT_TABLE)
					End If
				End If

			Catch ex As Exception
				exceptionEvent.Invoke(ex.Message)
				mGlob.WriteToLog(strFuncName, "GetModifiedRowsFromMDB", ex.Message, 0)
			Finally
				If dModifiedDataTable IsNot Nothing Then
					dModifiedDataTable.Dispose()
					dModifiedDataTable = Nothing
				End If

				If OverAllChangesTable IsNot Nothing Then
					OverAllChangesTable.Dispose()
					OverAllChangesTable = Nothing
				End If

				If dQueryModifiedTable IsNot Nothing Then
					dQueryModifiedTable.Dispose()
					dQueryModifiedTable = Nothing
				End If

				If objRs.State Then
					objRs.Close()
					objRs = Nothing
				End If
				If Conn IsNot Nothing Then
					Conn.Close()
					Conn.Dispose()
					Conn = Nothing
				End If
				If row IsNot Nothing Then
					row = Nothing
				End If
			End Try
		End Sub

		''' <summary>
		''' Returns the rows of each table that have no row equal in every column in the other, with
		''' the last column set to Modified. The tables need the same column count and matching
		''' column types for the relations to be built. Copies are added to the DataSet because a
		''' DataTable can belong to only one DataSet, and this also leaves the inputs unchanged. An
		''' exception returns Nothing, since the catch has no Return.
		''' </summary>
		Public Shared Function GetDataRelationForModifiedTable(ByVal AddDelCopyTable As DataTable, ByVal OverAllChangesTable As DataTable) As DataTable
			'''*****************  ADDING DATA RELATION BETWEEN TABLES AND GET MODIFIED VALUES   ********
			Dim dResultTable As New DataTable()
			Try
				Using dTempDataset As New DataSet()
					dResultTable = AddDelCopyTable.Clone()
					dTempDataset.Tables.AddRange(New DataTable() {AddDelCopyTable.Copy(), OverAllChangesTable.Copy()})

					Dim rel As DataRelation
					Dim Pcolumn(dTempDataset.Tables(0).Columns.Count - 1) As DataColumn                 'Delete Table
					For i As Integer = 0 To Pcolumn.Length - 1
						Pcolumn(i) = dTempDataset.Tables(0).Columns(i)
					Next

					Dim Ccolumn(dTempDataset.Tables(1).Columns.Count - 1) As DataColumn                     'Current Table
					For j As Integer = 0 To Ccolumn.Length - 1
						Ccolumn(j) = dTempDataset.Tables(1).Columns(j)
					Next

					' The relation uses every column as its key, so GetChildRows finds only rows
					' equal in all columns. Passing False creates no constraints, so duplicate
					' rows are allowed.
					rel = New DataRelation("", Pcolumn, Ccolumn, False)
					dTempDataset.Relations.Add(rel)

					Dim rel1 As DataRelation
					rel1 = New DataRelation("", Ccolumn, Pcolumn, False)
					dTempDataset.Relations.Add(rel1)

					dResultTable.BeginLoadData()
					For Each pris As DataRow In dTempDataset.Tables(0).Rows           '' DELETED DATA
						Dim c() As DataRow = pris.GetChildRows(rel)
						If (c Is Nothing OrElse c.Length = 0) Then
							dResultTable.LoadDataRow(pris.ItemArray, True)
							' The last column is overwritten, so the Added or Deleted label
							' becomes Modified.
							dResultTable.Rows(dResultTable.Rows.Count - 1)(dResultTable.Columns.Count - 1) = "Modified"
						End If
					Next
					For Each pris As DataRow In dTempDataset.Tables(1).Rows          '' INSERTED DATA
						Dim c() As DataRow = pris.GetChildRows(rel1)
						If (c Is Nothing OrElse c.Length = 0) Then
							dResultTable.LoadDataRow(pris.ItemArray, True)
							dResultTable.Rows(dResultTable.Rows.Count - 1)(dResultTable.Columns.Count - 1) = "Modified"
						End If
					Next
					dResultTable.EndLoadData()
					Return dResultTable
				End Using

			Catch ex As Exception
				exceptionEvent.Invoke(ex.Message)
				mGlob.WriteToLog(strFuncName, "GetDataRelationForModifiedTable", ex.Message, 0)
			Finally
			End Try
		End Function
#End Region

#Region " ENUMERATE OVERALL DIFFERENCES "
		''' <summary>
		''' Builds the difference table: base rows with no equal row in the compare report are
		''' labelled Deleted, and compare rows with no equal row in the base are labelled Added.
		''' Deleted rows are loaded first, so all base-only rows come before all compare-only rows.
		''' On an exception the partly filled or empty table is returned.
		''' </summary>
		Public Shared Function GetOverAllChangesFromReports(ByVal BaseDataTable As DataTable, ByVal CompareDataTable As DataTable) As DataTable
			Dim dResultTable As New DataTable()
			Dim dTempDataset As New DataSet()
			Try
				actionEvent.Invoke("Enumerating changes between given reports. Please wait...")
				dTempDataset.Tables.AddRange(New DataTable() {BaseDataTable.Copy(), CompareDataTable.Copy()})

				Dim rel As DataRelation
				Dim Pcolumn(dTempDataset.Tables(0).Columns.Count - 1) As DataColumn                 'Delete Table
				For i As Integer = 0 To Pcolumn.Length - 1
					Pcolumn(i) = dTempDataset.Tables(0).Columns(i)
				Next

				Dim Ccolumn(dTempDataset.Tables(1).Columns.Count - 1) As DataColumn                     'Current Table
				For j As Integer = 0 To Ccolumn.Length - 1
					Ccolumn(j) = dTempDataset.Tables(1).Columns(j)
				Next

				' Using every column as the key means a change in any one value leaves the row
				' without a twin.
				rel = New DataRelation("", Pcolumn, Ccolumn, False)
				dTempDataset.Relations.Add(rel)

				Dim rel1 As DataRelation
				rel1 = New DataRelation("", Ccolumn, Pcolumn, False)
				dTempDataset.Relations.Add(rel1)

				' The result takes the base columns with their types, plus a trailing Change Type.
				For k As Integer = 0 To dTempDataset.Tables(0).Columns.Count - 1
					dResultTable.Columns.Add(dTempDataset.Tables(0).Columns(k).ColumnName, dTempDataset.Tables(0).Columns(k).DataType)
				Next
				dResultTable.Columns.Add("Change Type", Type.GetType("System.String"))
				dResultTable.BeginLoadData()
				For Each pris As DataRow In dTempDataset.Tables(0).Rows           'Finding Deleted Values
					Dim c() As DataRow = pris.GetChildRows(rel)
					If (c Is Nothing OrElse c.Length = 0) Then
						' The load passes True so each loaded row is accepted at once; the new row
						' is the last one, so its last column receives the label.
						dResultTable.LoadDataRow(pris.ItemArray, True)
						dResultTable.Rows(dResultTable.Rows.Count - 1)(dResultTable.Columns.Count - 1) = "Deleted"
					End If
				Next
				For Each pris As DataRow In dTempDataset.Tables(1).Rows           'Finding New Values
					Dim c() As DataRow = pris.GetChildRows(rel1)
					If (c Is Nothing OrElse c.Length = 0) Then
						dResultTable.LoadDataRow(pris.ItemArray, True)
						dResultTable.Rows(dResultTable.Rows.Count - 1)(dResultTable.Columns.Count - 1) = "Added"
					End If
				Next
				dResultTable.EndLoadData()
				Return dResultTable
			Catch ex As Exception
				' The column-count mismatch message is matched and replaced by one that names the
				' two reports.
				If String.Equals("ParentColumns and ChildColumns should be the same length.", ex.Message, StringComparison.InvariantCultureIgnoreCase) Then
					mGlob.WriteToLog(strFuncName, "GetOverAllChangesFromReports", "The number of columns in Base Report and Compared Report should be the same.", 0) ' WRITE EXCEPTION COMMAND
					exceptionEvent.Invoke("The number of columns in Base Report and Compared Report should be the same.") ' RAISE EVENT HANDLER
				Else
					exceptionEvent.Invoke(ex.Message)
					mGlob.WriteToLog(strFuncName, "GetOverAllChangesFromReports", ex.Message, 0) ' WRITE EXCEPTION COMMAND
				End If
				Return dResultTable
			Finally
				If dTempDataset IsNot Nothing Then
					dTempDataset.Dispose()
					dTempDataset = Nothing
				End If
			End Try
		End Function
#End Region

		''' <summary>
		''' Rewrites the change table through a CSV file in mGlob.AppPath and reads it back with the
		''' ODBC text driver, so values come back as the driver reads them and column types follow
		''' its inference, not the original DataTable. Empty input returns an empty table; an
		''' exception returns Nothing, since the catch has no Return.
		''' </summary>
		Private Shared Function UpdateOverAllChangeTable(ByVal dChangeTable As DataTable) As DataTable
			Dim rowValues As EnumerableRowCollection(Of String)
			Dim Adapter As Odbc.OdbcDataAdapter
			Dim dResultTable As DataTable
			Dim strLine As String = ""
			Dim Conn As Odbc.OdbcConnection
			Dim lstLines As New List(Of String)()
			dResultTable = New DataTable()
			rowValues = Nothing
			Conn = Nothing
			Adapter = Nothing
			Try
				If dChangeTable IsNot Nothing AndAlso dChangeTable.Rows.Count > 0 Then
					Dim columnNames() As String = dChangeTable.Columns.Cast(Of DataColumn)().Select(Function(column) column.ColumnName).ToArray()
					' The header line holds the column names, which HDR=Yes makes the driver use
					' as column names when reading the file back.
					Dim strHeader As String = String.Join(",", columnNames)
					lstLines.Add(strHeader)
					rowValues = dChangeTable.AsEnumerable().Select(Function(row) String.Join("|", row.ItemArray))
					For Each dRow As DataRow In dChangeTable.Rows
						Dim fields() As String = dRow.ItemArray.Select(Function(v) v.ToString()).ToArray()
						strLine = ""
						For Each strField As String In fields
							' Line feeds are removed, double quotes become single quotes and "^^"
							' becomes a comma before the comma test, so a^^b is written as "a,b".
							' A value such as 5" pipe, long becomes "5' pipe, long".
							strField = strField.Replace(vbLf, "")
							strField = strField.Replace("""", "'")
							strField = strField.Replace("^^", ",")
							' A field holding a comma is wrapped in double quotes.
							If strField.Contains(",") Then
								If String.IsNullOrEmpty(strLine) Then
									strLine = """" & strField & """"
								Else
									strLine = strLine & ",""" & strField & """"
								End If
							ElseIf String.IsNullOrEmpty(strLine) Then
								strLine = strField
							Else
								strLine = strLine & "," & strField
							End If
						Next
						lstLines.Add(strLine)
						fields = Nothing
						strLine = ""
					Next
					' An old file is removed before WriteAllLines creates it again.
					If IO.File.Exists(mGlob.AppPath & "\TempCR.csv") Then
						IO.File.Delete(mGlob.AppPath & "\TempCR.csv")
					End If
					IO.File.WriteAllLines(mGlob.AppPath & "\TempCR.csv", lstLines)
					' Dbq points at the folder, and the file name is used as the table name in the
					' query below.
					Dim strConnection As String = "Driver={Microsoft Text Driver (*.txt; *.csv)};Dbq=" & mGlob.AppPath & ";Extended Properties=asc,csv,tab,txt;HDR=Yes;FMT=Delimited"""
					Conn = New Odbc.OdbcConnection(strConnection.Trim())
					Conn.Open()
					Dim strQuery As String = "SELECT * from [TempCR.csv]"
					Adapter = New Odbc.OdbcDataAdapter(strQuery, Conn)
					Adapter.Fill(dResultTable)
				End If
				If dResultTable IsNot Nothing Then
					Return dResultTable
				End If
				Return Nothing
			Catch ex As Exception
				exceptionEvent.Invoke(ex.Message)
				mGlob.WriteToLog(strFuncName, "UpdateOverAllChangeTable", ex.Message, 0)
			Finally
				If lstLines IsNot Nothing Then
					lstLines = Nothing
				End If
				If rowValues IsNot Nothing Then
					rowValues = Nothing
				End If
				If Adapter IsNot Nothing Then
					Adapter.Dispose()
					Adapter = Nothing
				End If
				If Conn IsNot Nothing Then
					Conn.Close()
					Conn.Dispose()
					Conn = Nothing
				End If
				' The temporary file is removed on every path, including after an error.
				If IO.File.Exists(mGlob.AppPath & "\TempCR.csv") Then
					IO.File.Delete(mGlob.AppPath & "\TempCR.csv")
				End If
			End Try
		End Function

		''' <summary>
		''' This function finds the exact columns which got modified in the specific resultant row
		''' </summary>
		''' <param name="pchangedtable"></param>
		''' <returns></returns>
		''' <remarks></remarks>
		Private Shared Function HighLightExactFieldChangeInTable(ByVal pchangedtable As DataTable, Optional ByVal pcomparing As Boolean = False) As Object
			'** CLONING THE SCHEMA AND COPY THE ROW DATA
			Dim tNewTable As DataTable = pchangedtable.Clone()
			Dim dDeletedTable As DataTable = tNewTable.Clone()
			Dim dAddedTable As DataTable = tNewTable.Clone()
			Dim modified As String = ""
			Dim idaddeddata As DataRow
			Dim iddelteddata As DataRow
			Dim tempdaddedrow As DataRow
			Dim tempddeletedrow As DataRow
			Dim idx As Integer
			Dim idx2 As Integer
			Dim idx3 As Integer
			Try
				' Only rows labelled Modified are processed, and only their results are returned;
				' when there are none, the input comes back as it is.
				Dim ModifiedRowarray() As DataRow = pchangedtable.Select("[Change Type]= 'Modified'")
				If ModifiedRowarray.Length > 0 Then
					tNewTable = ModifiedRowarray.CopyToDataTable
					'**** SEPARATING THE MODIFIED DATAROWS INTO INDIVIDUAL ADDED/DELETED tABLES
					For idx = 0 To tNewTable.Rows.Count - 1
						' Rows are split by position: even positions are taken as old rows and odd
						' positions as new rows, so the input must hold old/new pairs in that
						' order. Five rows give three old rows and two new rows.
						If (idx Mod 2 = 0) Then
							dDeletedTable.Rows.Add(tNewTable.Rows(idx).ItemArray)
						Else
							dAddedTable.Rows.Add(tNewTable.Rows(idx).ItemArray)
						End If
					Next

					' The table keeps its schema and is refilled below with the pairs that differ.
					tNewTable.Rows.Clear()

					'* IF ADDED AND DELETED ROW COUNT ARE SAME THEN DO SIMPLE BASE TABLE ROWS CHECKING 
					If dDeletedTable.Rows.Count = dAddedTable.Rows.Count Then
						' Each pair is compared column by column as text, including Change Type,
						' which holds Modified on both sides. A pair with no differing column is
						' dropped. Otherwise both rows get the same list: old {B,2,Modified} and
						' new {B,3,Modified} over Key, Qty and Change Type both get "Modified
						' [Qty]".
						For idx2 = 0 To dDeletedTable.Rows.Count - 1
							modified = ""
							tempddeletedrow = tNewTable.NewRow()
							tempdaddedrow = tNewTable.NewRow()
							For idx3 = 0 To dDeletedTable.Columns.Count - 1
								tempddeletedrow.Item(idx3) = dDeletedTable.Rows(idx2)(idx3)
								tempdaddedrow.Item(idx3) = dAddedTable.Rows(idx2)(idx3)
								If dDeletedTable.Rows(idx2)(idx3).ToString() <> dAddedTable.Rows(idx2)(idx3).ToString() Then
									If String.IsNullOrEmpty(modified) Then
										modified = "Modified [" + dDeletedTable.Columns(idx3).ColumnName + "]"
									Else
										modified = modified + ", [" + dDeletedTable.Columns(idx3).ColumnName + "]"
									End If
								End If
							Next
							If Not String.IsNullOrEmpty(modified) Then
								' The last column holds the label, so the list replaces Modified
								' there.
								tempddeletedrow.Item(dAddedTable.Columns.Count - 1) = modified
								tempdaddedrow.Item(dAddedTable.Columns.Count - 1) = modified
								tNewTable.Rows.Add(tempddeletedrow.ItemArray)
								tNewTable.Rows.Add(tempdaddedrow.ItemArray)
							End If
							tempddeletedrow = Nothing
							tempdaddedrow = Nothing
							modified = ""
						Next

					ElseIf dDeletedTable.Rows.Count > dAddedTable.Rows.Count Then
						'*** CHECKING WITH DELETED ROW DATA will work and add extra modified row if does not match the data. It will compare only same number of rows in both added/deleted tables. 
						For idx2 = 0 To dAddedTable.Rows.Count - 1
							modified = ""
							tempdaddedrow = tNewTable.NewRow()
							tempddeletedrow = tNewTable.NewRow()
							For idx3 = 0 To dDeletedTable.Columns.Count - 1
								tempdaddedrow.Item(idx3) = dDeletedTable.Rows(idx2)(idx3)
								tempddeletedrow.Item(idx3) = dAddedTable.Rows(idx2)(idx3)
								If dDeletedTable.Rows(idx2)(idx3).ToString() <> dAddedTable.Rows(idx2)(idx3).ToString() Then
									If String.IsNullOrEmpty(modified) Then
										modified = "Modified [" + dDeletedTable.Columns(idx3).ColumnName + "]"
									Else
										modified = modified + ", [" + dDeletedTable.Columns(idx3).ColumnName + "]"
									End If
								End If
							Next
							If Not String.IsNullOrEmpty(modified) Then
								tempdaddedrow.Item(dAddedTable.Columns.Count - 1) = modified
								tempddeletedrow.Item(dAddedTable.Columns.Count - 1) = modified
								tNewTable.Rows.Add(tempdaddedrow.ItemArray)
								tNewTable.Rows.Add(tempddeletedrow.ItemArray)
							End If
							tempdaddedrow = Nothing
							tempddeletedrow = Nothing
							modified = ""
						Next
						'''*** Adding extra delete row to column data
						iddelteddata = tNewTable.NewRow()
						iddelteddata.ItemArray = dDeletedTable.Rows(dDeletedTable.Rows.Count - 1).ItemArray
						iddelteddata.Item(dDeletedTable.Columns.Count - 1) = "Deleted"
						tNewTable.Rows.Add(iddelteddata.ItemArray)
						iddelteddata = Nothing
					ElseIf dDeletedTable.Rows.Count < dAddedTable.Rows.Count Then
						'*** CHECKING WITH ADDEDDELETED ROW DATA will work and add extra modified row if does not match the data. It will compare only same number of rows in both added/deleted tables. 
						For idx2 = 0 To dDeletedTable.Rows.Count - 1
							modified = ""
							tempddeletedrow = tNewTable.NewRow()
							tempdaddedrow = tNewTable.NewRow()
							For idx3 = 0 To dDeletedTable.Columns.Count - 1
								tempddeletedrow.Item(idx3) = dDeletedTable.Rows(idx2)(idx3)
								tempdaddedrow.Item(idx3) = dAddedTable.Rows(idx2)(idx3)
								If dDeletedTable.Rows(idx2)(idx3).ToString() <> dAddedTable.Rows(idx2)(idx3).ToString() Then
									If String.IsNullOrEmpty(modified) Then
										modified = "Modified [" + dDeletedTable.Columns(idx3).ColumnName + "]"
									Else
										modified = modified + ", [" + dDeletedTable.Columns(idx3).ColumnName + "]"
									End If
								End If
							Next
							If Not String.IsNullOrEmpty(modified) Then
								tempddeletedrow.Item(dAddedTable.Columns.Count - 1) = modified
								tempdaddedrow.Item(dAddedTable.Columns.Count - 1) = modified
								tNewTable.Rows.Add(tempddeletedrow.ItemArray)
								tNewTable.Rows.Add(tempdaddedrow.ItemArray)
							End If
							tempddeletedrow = Nothing
							tempdaddedrow = Nothing
							modified = ""
						Next
						''''*** Adding extra added row to column data
						idaddeddata = tNewTable.NewRow()
						idaddeddata.ItemArray = dAddedTable.Rows(dAddedTable.Rows.Count - 1).ItemArray
						idaddeddata.Item(dDeletedTable.Columns.Count - 1) = "Added"
						tNewTable.Rows.Add(idaddeddata.ItemArray)
						idaddeddata = Nothing
					End If
					Return tNewTable
				Else
					Return pchangedtable
				End If
			Catch ex As Exception
				exceptionEvent.Invoke(ex.Message)
				mGlob.WriteToLog(strFuncName, "HighLightExactFieldChangeInTable", ex.Message, 0)
				Return pchangedtable
			Finally
				If dDeletedTable IsNot Nothing Then
					dDeletedTable.Dispose()
					dDeletedTable = Nothing
				End If

				If dAddedTable IsNot Nothing Then
					dAddedTable.Dispose()
					dAddedTable = Nothing
				End If

				If tNewTable IsNot Nothing Then
					tNewTable.Dispose()
					tNewTable = Nothing
				End If
				If pchangedtable IsNot Nothing Then
					pchangedtable.Dispose()
					pchangedtable = Nothing
				End If
			End Try
		End Function

		''' <summary>
		''' Handles a change set of exactly two rows, kept in input order. If their first columns
		''' match as text, every column except the last is compared and both rows are returned with
		''' the list of differing columns in the last column, so {B,2,Deleted} and {B,3,Added} both
		''' become "Modified [Qty]"; equal values give an empty table. Different first columns
		''' return the input unchanged, and an exception returns Nothing.
		''' </summary>
		Private Shared Function FindModifiedRows(ByVal pchangedtable As DataTable) As Object
			Dim tNewTable As DataTable
			Dim idaddeddata, iddelteddata As DataRow
			tNewTable = pchangedtable.Clone()
			idaddeddata = tNewTable.NewRow
			iddelteddata = tNewTable.NewRow
			Dim modified As String = ""

			Try
				If pchangedtable.Rows(0)(0).ToString() = pchangedtable.Rows(1)(0).ToString() Then
					'''*** CHECKING WITH ADDED DELETED ROW DATA
					For i As Integer = 0 To pchangedtable.Columns.Count - 2
						idaddeddata.Item(i) = pchangedtable.Rows(0)(i)
						iddelteddata.Item(i) = pchangedtable.Rows(1)(i)
						If pchangedtable.Rows(0)(i).ToString() <> pchangedtable.Rows(1)(i).ToString() Then
							If String.IsNullOrEmpty(modified) Then
								modified = "Modified [" + pchangedtable.Columns(i).ColumnName + "]"
							Else
								modified = modified + ", [" + pchangedtable.Columns(i).ColumnName + "]"
							End If
						End If
					Next
					If Not String.IsNullOrEmpty(modified) Then
						idaddeddata.Item(pchangedtable.Columns.Count - 1) = modified
						iddelteddata.Item(pchangedtable.Columns.Count - 1) = modified
						tNewTable.Rows.Add(idaddeddata.ItemArray)
						tNewTable.Rows.Add(iddelteddata.ItemArray)
					End If
					Return tNewTable
				Else
					Return pchangedtable
				End If
			Catch ex As Exception
				exceptionEvent.Invoke(ex.Message)
				mGlob.WriteToLog(strFuncName, "FindModifiedRows", ex.Message, 0)
				Exit Function
			Finally
				idaddeddata = Nothing
				iddelteddata = Nothing
				modified = ""
			End Try

		End Function

	End Class

End Namespace
