' Stand-in for the System.Data.OleDb classes that the program calls, which Mono leaves unimplemented
' ("OleDb is not implemented"). It reaches the same SQLite files as the ADO stand-in, through the
' Stubs assembly (stubs/Ado/JetEngine.vb). A type in a project's own source wins over the
' framework's, so this file is compiled into each project that names these types.
Imports System.Data.Common

Namespace Global.System.Data.OleDb
    Public Class OleDbConnection
        Implements IDisposable

        Private m_Database As DbConnection

        Public Property ConnectionString As String = ""

        Public Sub New()
        End Sub

        Public Sub New(ByVal connectionString As String)
            Me.ConnectionString = connectionString
        End Sub

        Public ReadOnly Property State As ConnectionState
            Get
                Return If(m_Database Is Nothing, ConnectionState.Closed, ConnectionState.Open)
            End Get
        End Property

        Public Sub Open()
            If m_Database IsNot Nothing Then Throw New InvalidOperationException("The connection is already open.")
            m_Database = Global.Ado.JetEngine.OpenDatabase(ConnectionString)
        End Sub

        Public Sub Close()
            If m_Database Is Nothing Then Exit Sub
            m_Database.Close()
            m_Database = Nothing
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub

        ' Only the Tables rowset is kept: one row per user table, with TABLE_NAME and TABLE_TYPE.
        Public Function GetOleDbSchemaTable(ByVal schema As Guid, ByVal restrictions As Object()) As DataTable
            If schema <> OleDbSchemaGuid.Tables Then Throw New ArgumentException("The schema rowset is not supported.", NameOf(schema))
            Return Global.Ado.JetEngine.GetTables(Database)
        End Function

        Friend ReadOnly Property Database As DbConnection
            Get
                If m_Database Is Nothing Then Throw New InvalidOperationException("The connection is closed.")
                Return m_Database
            End Get
        End Property
    End Class

    Public Class OleDbDataAdapter
        Implements IDisposable

        Private ReadOnly m_SelectCommandText As String
        Private ReadOnly m_Connection As OleDbConnection

        Public Sub New(ByVal selectCommandText As String, ByVal selectConnection As OleDbConnection)
            m_SelectCommandText = selectCommandText
            m_Connection = selectConnection
        End Sub

        Public Sub New()
        End Sub

        ' Fills the table from an ADO recordset (the ADO stand-in's): a column for each field and a
        ' row for each record from the current one to the end.
        Public Function Fill(ByVal dataTable As DataTable, ByVal adodbRecordSet As Object) As Integer
            Dim rs As Global.ADODB.Recordset = DirectCast(adodbRecordSet, Global.ADODB.Recordset)
            For Each fld As Global.ADODB.Field In rs.Fields
                If Not dataTable.Columns.Contains(fld.Name) Then dataTable.Columns.Add(fld.Name, GetType(Object))
            Next
            Dim intRows As Integer = 0
            Do While Not rs.EOF
                Dim dr As DataRow = dataTable.NewRow()
                For Each fld As Global.ADODB.Field In rs.Fields
                    dr(fld.Name) = If(fld.Value, DBNull.Value)
                Next
                dataTable.Rows.Add(dr)
                intRows += 1
                rs.MoveNext()
            Loop
            Return intRows
        End Function

        ' Like a data adapter, it opens a closed connection for the fill and closes it again.
        Public Function Fill(ByVal dataSet As DataSet, ByVal srcTable As String) As Integer
            Dim blnOpened As Boolean = (m_Connection.State = ConnectionState.Closed)
            If blnOpened Then m_Connection.Open()
            Try
                Dim dtTable As DataTable = If(dataSet.Tables.Contains(srcTable), dataSet.Tables(srcTable), dataSet.Tables.Add(srcTable))
                Return Global.Ado.JetEngine.Fill(m_Connection.Database, Global.Ado.JetEngine.TranslateSql(m_SelectCommandText)(0), dtTable)
            Finally
                If blnOpened Then m_Connection.Close()
            End Try
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class OleDbCommand
        Private ReadOnly m_CommandText As String
        Private ReadOnly m_Connection As OleDbConnection

        Public Sub New(ByVal cmdText As String, ByVal connection As OleDbConnection)
            m_CommandText = cmdText
            m_Connection = connection
        End Sub

        Public Function ExecuteReader() As OleDbDataReader
            Dim cmd As DbCommand = m_Connection.Database.CreateCommand()
            cmd.CommandText = Global.Ado.JetEngine.TranslateSql(m_CommandText)(0)
            Return New OleDbDataReader(cmd.ExecuteReader())
        End Function
    End Class

    Public NotInheritable Class OleDbDataReader
        Private ReadOnly m_Reader As DbDataReader

        Friend Sub New(ByVal reader As DbDataReader)
            m_Reader = reader
        End Sub

        Public ReadOnly Property FieldCount As Integer
            Get
                Return m_Reader.FieldCount
            End Get
        End Property

        Public Function GetName(ByVal ordinal As Integer) As String
            Return m_Reader.GetName(ordinal)
        End Function

        Public Function Read() As Boolean
            Return m_Reader.Read()
        End Function

        Default Public ReadOnly Property Item(ByVal name As String) As Object
            Get
                Return m_Reader(name)
            End Get
        End Property

        Public Sub Close()
            m_Reader.Close()
        End Sub
    End Class

    Public NotInheritable Class OleDbSchemaGuid
        Public Shared ReadOnly Tables As New Guid("c8b52229-5cf3-11ce-ade5-00aa0044773d")
    End Class
End Namespace
