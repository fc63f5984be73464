' Stand-in for classic ADO's ADODB.Recordset, Fields and Field (Windows COM), reached through
' CreateObject. The rows of the query are read from the SQLite database when it opens (see
' JetEngine.vb); AddNew/Update and edits write back to the one table the query reads.
Imports System.Data.Common
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions

Namespace ADODB
    ''' <summary>
    ''' Only MoveNext moves the cursor, so a recordset is read forward once. Unlike ADO's Recordset,
    ''' this stub has no MoveFirst, MovePrevious, MoveLast, Move, Delete, Requery, Supports or
    ''' public EditMode member.
    ''' </summary>
    <ProgId("ADODB.Recordset")>
    Public Class Recordset
        Private Const ROWID_COLUMN As String = "__evreno_rowid__"
        Private m_Connection As Connection
        Private m_Open As Boolean
        Private m_Names As New List(Of String)
        Private m_Rows As New List(Of Object())
        Private m_RowIds As New List(Of Long)
        Private m_Position As Integer
        Private m_PositionBeforeAdd As Integer
        Private m_Table As String
        Private m_Types As New Dictionary(Of String, String)
        Private m_DeclaredTypes As New List(Of String)
        Private m_EditMode As Integer
        Private m_Changed As Boolean()
        Private m_Original As Object()
        Private m_Fields As Fields

        Public Property CursorType As Integer = 0
        Public Property LockType As Integer = 1
        Public Property CursorLocation As Integer = 2
        Private m_Source As String = ""

        Public Sub New()
            m_Fields = New Fields(Me)
        End Sub

        Public Property ActiveConnection As Object
            Get
                Return m_Connection
            End Get
            Set(ByVal value As Object)
                If TypeOf value Is String Then
                    m_Connection = New Connection()
                    m_Connection.Open(CStr(value))
                Else
                    m_Connection = CType(value, Connection)
                End If
            End Set
        End Property

        Public ReadOnly Property State As Integer
            Get
                Return If(m_Open, 1, 0)
            End Get
        End Property

        Public ReadOnly Property Fields As Fields
            Get
                CheckOpen()
                Return m_Fields
            End Get
        End Property

        Default Public Property Item(ByVal Index As Object) As Object
            Get
                Return Fields(Index)
            End Get
            Set(ByVal value As Object)
                Fields(Index).Value = value
            End Set
        End Property

        Public ReadOnly Property EOF As Boolean
            Get
                CheckOpen()
                Return m_Position >= m_Rows.Count
            End Get
        End Property

        Public ReadOnly Property BOF As Boolean
            Get
                CheckOpen()
                Return m_Position < 0 OrElse m_Rows.Count = 0
            End Get
        End Property

        ' As in ADO, a forward-only cursor on the server does not know its count.
        Public ReadOnly Property RecordCount As Integer
            Get
                CheckOpen()
                If CursorType = 0 AndAlso CursorLocation <> 3 Then Return -1
                Return m_Rows.Count
            End Get
        End Property

        Public Sub Open(Optional ByVal Source As Object = Nothing, Optional ByVal ActiveConnection As Object = Nothing, Optional ByVal CursorType As Integer = -1, Optional ByVal LockType As Integer = -1, Optional ByVal Options As Integer = -1)
            If m_Open Then Throw New COMException("Operation is not allowed when the object is open.", Ado.JetEngine.adErrIllegalOperation)
            If ActiveConnection IsNot Nothing AndAlso Not TypeOf ActiveConnection Is Reflection.Missing Then Me.ActiveConnection = ActiveConnection
            If CursorType <> -1 Then Me.CursorType = CursorType
            If LockType <> -1 Then Me.LockType = LockType
            ' A Command as the source brings its own connection, text and parameters.
            If TypeOf Source Is Command Then
                Dim cmd As Command = CType(Source, Command)
                m_Source = cmd.CommandText
                OpenQuery(Ado.JetEngine.TranslateSql(cmd.CommandText)(0), cmd.Parameters.Values(), CType(cmd.ActiveConnection, Connection))
                Exit Sub
            End If
            If Source IsNot Nothing AndAlso Not TypeOf Source Is Reflection.Missing Then m_Source = CStr(Source)
            If m_Connection Is Nothing Then Throw New COMException("The connection cannot be used to perform this operation. It is either closed or invalid in this context.", Ado.JetEngine.adErrInvalidConnection)
            Dim strSql As String = m_Source
            If Options = 2 OrElse Not Regex.IsMatch(strSql.Trim(), "\s") Then
                strSql = "SELECT * FROM [" & strSql.Trim().Trim("["c, "]"c) & "]"
            End If
            OpenQuery(Ado.JetEngine.TranslateSql(strSql)(0), Nothing, m_Connection)
        End Sub

        Friend Sub OpenQuery(ByVal strSql As String, ByVal Parameters As IList(Of Object), ByVal cn As Connection)
            m_Connection = cn
            If CursorLocation = 3 Then CursorType = 3
            m_Table = Nothing
            Dim m As Match = Regex.Match(strSql, "^\s*SELECT\s+(.*?)\s+FROM\s+(\[[^\]]+\]|\w+)(\s+(WHERE|ORDER)\b.*)?$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            If m.Success AndAlso Not Regex.IsMatch(strSql, "\b(DISTINCT|GROUP\s+BY|UNION|JOIN)\b", RegexOptions.IgnoreCase) Then
                m_Table = m.Groups(2).Value.Trim("["c, "]"c)
            End If
            Dim rdr As DbDataReader = Nothing
            Dim blnRowIds As Boolean = False
            If m_Table IsNot Nothing AndAlso LockType <> 1 Then
                Try
                    rdr = Read(cn, Regex.Replace(strSql, "^\s*SELECT\s+", "SELECT rowid AS [" & ROWID_COLUMN & "], ", RegexOptions.IgnoreCase), Parameters)
                    blnRowIds = True
                Catch ex As COMException
                    rdr = Nothing
                End Try
            End If
            If rdr Is Nothing Then rdr = Read(cn, strSql, Parameters)
            Using rdr
                Dim iFirst As Integer = If(blnRowIds, 1, 0)
                m_Names = New List(Of String)
                m_Rows = New List(Of Object())
                m_RowIds = New List(Of Long)
                m_DeclaredTypes = New List(Of String)
                For i As Integer = iFirst To rdr.FieldCount - 1
                    m_Names.Add(rdr.GetName(i))
                    m_DeclaredTypes.Add(LCase(rdr.GetDataTypeName(i)))
                Next
                While rdr.Read()
                    Dim arrRow(m_Names.Count - 1) As Object
                    For i As Integer = iFirst To rdr.FieldCount - 1
                        arrRow(i - iFirst) = Ado.JetEngine.ReadValue(rdr, i)
                    Next
                    m_Rows.Add(arrRow)
                    m_RowIds.Add(If(blnRowIds, CLng(rdr.GetValue(0)), -1L))
                End While
            End Using
            m_Types = If(m_Table Is Nothing, New Dictionary(Of String, String), Ado.JetEngine.ColumnTypes(cn.Database, m_Table))
            m_Position = 0
            m_EditMode = 0
            m_Open = True
        End Sub

        ' Rows that come from elsewhere than the database, such as a directory search: read-only.
        Friend Sub OpenRows(ByVal lstNames As List(Of String), ByVal lstRows As List(Of Object()))
            m_Names = lstNames
            m_DeclaredTypes = New List(Of String)
            m_Rows = lstRows
            m_RowIds = Enumerable.Repeat(-1L, lstRows.Count).ToList()
            m_Table = Nothing
            m_Position = 0
            m_EditMode = 0
            m_Open = True
        End Sub

        Private Shared Function Read(ByVal cn As Connection, ByVal strSql As String, ByVal Parameters As IList(Of Object)) As DbDataReader
            Dim cmd As DbCommand = Ado.JetEngine.CreateCommand(cn.Database, strSql)
            AddParameters(cmd, Parameters)
            Return Ado.JetEngine.Execute(cmd)
        End Function

        Friend Shared Sub AddParameters(ByVal cmd As DbCommand, ByVal Parameters As IList(Of Object))
            If Parameters Is Nothing Then Exit Sub
            For Each objValue As Object In Parameters
                Dim p As DbParameter = cmd.CreateParameter()
                p.Value = Ado.JetEngine.StoreValue(objValue, "")
                cmd.Parameters.Add(p)
            Next
        End Sub

        Public Sub Close()
            CheckOpen()
            If m_EditMode <> 0 Then Throw New COMException("Operation is not allowed in this context.", Ado.JetEngine.adErrIllegalOperation)
            m_Open = False
        End Sub

        Public Sub MoveNext()
            If EOF Then Throw NoCurrentRecord()
            If m_EditMode <> 0 Then Update()
            m_Position += 1
        End Sub

        Public Sub AddNew()
            CheckUpdatable()
            If m_EditMode <> 0 Then Update()
            Dim arrRow(m_Names.Count - 1) As Object
            For i As Integer = 0 To arrRow.Length - 1
                arrRow(i) = DBNull.Value
            Next
            m_PositionBeforeAdd = m_Position
            m_Rows.Add(arrRow)
            m_RowIds.Add(-1L)
            m_Position = m_Rows.Count - 1
            m_Changed = New Boolean(m_Names.Count - 1) {}
            m_EditMode = 2
        End Sub

        ' Writes the new or edited row to its table.
        Public Sub Update()
            CheckOpen()
            If m_EditMode = 0 Then Exit Sub
            If m_Table Is Nothing Then Throw New COMException("Insufficient base table information for updating or refreshing.", Ado.JetEngine.E_FAIL)
            Dim lstNames As New List(Of String)
            Dim lstValues As New List(Of Object)
            For i As Integer = 0 To m_Names.Count - 1
                If m_Changed(i) Then
                    lstNames.Add("[" & m_Names(i) & "]")
                    Dim strType As String = ""
                    m_Types.TryGetValue(LCase(m_Names(i)), strType)
                    lstValues.Add(Ado.JetEngine.StoreValue(m_Rows(m_Position)(i), strType))
                End If
            Next
            Dim strSql As String
            If m_EditMode = 2 Then
                If lstNames.Count = 0 Then
                    strSql = "INSERT INTO [" & m_Table & "] DEFAULT VALUES"
                Else
                    strSql = "INSERT INTO [" & m_Table & "] (" & String.Join(", ", lstNames) & ") VALUES (" & String.Join(", ", Enumerable.Repeat("?", lstNames.Count)) & ")"
                End If
            Else
                If m_RowIds(m_Position) < 0 Then Throw New COMException("Insufficient key column information for updating or refreshing.", Ado.JetEngine.E_FAIL)
                If lstNames.Count = 0 Then
                    m_EditMode = 0
                    Exit Sub
                End If
                strSql = "UPDATE [" & m_Table & "] SET " & String.Join(", ", lstNames.Select(Function(s) s & " = ?")) & " WHERE rowid = ?"
                lstValues.Add(m_RowIds(m_Position))
            End If
            Using cmd As DbCommand = Ado.JetEngine.CreateCommand(m_Connection.Database, strSql)
                AddParameters(cmd, lstValues)
                Ado.JetEngine.ExecuteNonQuery(cmd)
            End Using
            If m_EditMode = 2 Then
                Using cmd As DbCommand = Ado.JetEngine.CreateCommand(m_Connection.Database, "SELECT last_insert_rowid()")
                    m_RowIds(m_Position) = CLng(cmd.ExecuteScalar())
                End Using
            End If
            m_EditMode = 0
        End Sub

        Public Sub CancelUpdate()
            CheckOpen()
            If m_EditMode = 2 Then
                m_Rows.RemoveAt(m_Position)
                m_RowIds.RemoveAt(m_Position)
                m_Position = m_PositionBeforeAdd
            ElseIf m_EditMode = 1 Then
                m_Rows(m_Position) = m_Original
            End If
            m_EditMode = 0
        End Sub

        ' A second recordset over the same rows, positioned on the first.
        Public Function Clone(Optional ByVal LockType As Integer = -1) As Recordset
            ' ADO can clone only a Recordset that supports bookmarks, so a forward-only one fails
            ' there. This stub clones any open recordset whatever its CursorType.
            CheckOpen()
            Dim rs As New Recordset()
            rs.m_Connection = m_Connection
            rs.m_Names = m_Names
            ' In ADO, all clones share one set of records, so a row added or deleted through one
            ' shows in the others. Here the row and row id lists are copied. A row added by AddNew
            ' or dropped by CancelUpdate in one recordset is not seen by the other. The row arrays
            ' themselves are shared, though, so a field value set in place on an existing row
            ' shows in both.
            rs.m_Rows = New List(Of Object())(m_Rows)
            rs.m_RowIds = New List(Of Long)(m_RowIds)
            rs.m_Table = m_Table
            rs.m_Types = m_Types
            rs.m_DeclaredTypes = m_DeclaredTypes
            rs.CursorType = CursorType
            rs.CursorLocation = CursorLocation
            ' ADO's Clone accepts only adLockUnspecified or adLockReadOnly as LockType, so its
            ' clone keeps the original's locking or is read-only. This stub takes any value given,
            ' so a clone can be made updatable when its source is read-only.
            rs.LockType = If(LockType = -1, Me.LockType, LockType)
            rs.m_Source = m_Source
            rs.m_Open = True
            Return rs
        End Function

        Friend ReadOnly Property FieldCount As Integer
            Get
                Return m_Names.Count
            End Get
        End Property

        Friend Function FieldName(ByVal i As Integer) As String
            Return m_Names(i)
        End Function

        Friend Function FieldIndex(ByVal Index As Object) As Integer
            If TypeOf Index Is String Then
                For i As Integer = 0 To m_Names.Count - 1
                    If String.Equals(m_Names(i), CStr(Index), StringComparison.OrdinalIgnoreCase) Then Return i
                Next
            ElseIf Index IsNot Nothing AndAlso IsNumeric(Index) AndAlso CInt(Index) >= 0 AndAlso CInt(Index) < m_Names.Count Then
                Return CInt(Index)
            End If
            Throw New COMException("Item cannot be found in the collection corresponding to the requested name or ordinal.", Ado.JetEngine.adErrItemNotFound)
        End Function

        ' The ADO DataTypeEnum value of a column: from the Jet type that it was declared with, or, for
        ' an expression, a table that SELECT ... INTO made, or a directory search, from its first value.
        Friend Function FieldType(ByVal i As Integer) As Integer
            Dim strType As String = If(i < m_DeclaredTypes.Count, Regex.Replace(m_DeclaredTypes(i), "\s*\(.*$", ""), "")
            If strType = "" OrElse strType = "num" Then
                Dim objValue As Object = m_Rows.Select(Function(arrRow) arrRow(i)).FirstOrDefault(Function(v) Not IsDBNull(v))
                strType = If(objValue Is Nothing, "", LCase(objValue.GetType().Name))
            End If
            Select Case strType
                Case "memo" : Return 203 ' adLongVarWChar
                Case "date", "datetime" : Return 7 ' adDate
                Case "yesno", "logical", "boolean" : Return 11 ' adBoolean
                Case "long", "int", "integer", "int32" : Return 3 ' adInteger
                Case "short", "int16" : Return 2 ' adSmallInt
                Case "int64" : Return 20 ' adBigInt
                Case "real", "double" : Return 5 ' adDouble
                Case "decimal" : Return 6 ' adCurrency
                Case Else : Return 202 ' adVarWChar
            End Select
        End Function

        Friend Function GetValue(ByVal i As Integer) As Object
            If m_Position < 0 OrElse m_Position >= m_Rows.Count Then Throw NoCurrentRecord()
            Return m_Rows(m_Position)(i)
        End Function

        Friend Sub SetValue(ByVal i As Integer, ByVal objValue As Object)
            CheckUpdatable()
            If m_Position < 0 OrElse m_Position >= m_Rows.Count Then Throw NoCurrentRecord()
            If TypeOf objValue Is Field Then objValue = CType(objValue, Field).Value
            If m_EditMode = 0 Then
                m_Original = CType(m_Rows(m_Position).Clone(), Object())
                m_Changed = New Boolean(m_Names.Count - 1) {}
                m_EditMode = 1
            End If
            m_Rows(m_Position)(i) = If(objValue Is Nothing, DBNull.Value, objValue)
            m_Changed(i) = True
        End Sub

        Private Sub CheckOpen()
            If Not m_Open Then Throw New COMException("Operation is not allowed when the object is closed.", Ado.JetEngine.adErrObjectClosed)
        End Sub

        Private Sub CheckUpdatable()
            CheckOpen()
            If LockType = 1 Then Throw New COMException("Current Recordset does not support updating. This may be a limitation of the provider, or of the selected locktype.", Ado.JetEngine.adErrFeatureNotAvailable)
        End Sub

        Private Shared Function NoCurrentRecord() As COMException
            Return New COMException("Either BOF or EOF is True, or the current record has been deleted. Requested operation requires a current record.", Ado.JetEngine.adErrNoCurrentRecord)
        End Function
    End Class

    Public Class Fields
        Implements IEnumerable

        Private ReadOnly m_Recordset As Recordset

        Friend Sub New(ByVal rs As Recordset)
            m_Recordset = rs
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return m_Recordset.FieldCount
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Index As Object) As Field
            Get
                Return New Field(m_Recordset, m_Recordset.FieldIndex(Index))
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Dim lstFields As New List(Of Field)
            For i As Integer = 0 To Count - 1
                lstFields.Add(New Field(m_Recordset, i))
            Next
            Return lstFields.GetEnumerator()
        End Function
    End Class

    ' A column of the current row. Like ADO's Field, whose default member is Value, it converts to
    ' its value where the program uses rs("name") as one.
    Public Class Field
        Implements IConvertible

        Private ReadOnly m_Recordset As Recordset
        Private ReadOnly m_Index As Integer

        Friend Sub New(ByVal rs As Recordset, ByVal i As Integer)
            m_Recordset = rs
            m_Index = i
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return m_Recordset.FieldName(m_Index)
            End Get
        End Property

        Public ReadOnly Property Type As Integer
            Get
                Return m_Recordset.FieldType(m_Index)
            End Get
        End Property

        Public Property Value As Object
            Get
                Return m_Recordset.GetValue(m_Index)
            End Get
            Set(ByVal value As Object)
                m_Recordset.SetValue(m_Index, value)
            End Set
        End Property

        Public Overrides Function ToString() As String
            Return Convert.ToString(Value)
        End Function

        Public Function GetTypeCode() As TypeCode Implements IConvertible.GetTypeCode
            Return Convert.GetTypeCode(Value)
        End Function

        Public Function ToBoolean(provider As IFormatProvider) As Boolean Implements IConvertible.ToBoolean
            Return Convert.ToBoolean(Value, provider)
        End Function

        Public Function ToChar(provider As IFormatProvider) As Char Implements IConvertible.ToChar
            Return Convert.ToChar(Value, provider)
        End Function

        Public Function ToSByte(provider As IFormatProvider) As SByte Implements IConvertible.ToSByte
            Return Convert.ToSByte(Value, provider)
        End Function

        Public Function ToByte(provider As IFormatProvider) As Byte Implements IConvertible.ToByte
            Return Convert.ToByte(Value, provider)
        End Function

        Public Function ToInt16(provider As IFormatProvider) As Short Implements IConvertible.ToInt16
            Return Convert.ToInt16(Value, provider)
        End Function

        Public Function ToUInt16(provider As IFormatProvider) As UShort Implements IConvertible.ToUInt16
            Return Convert.ToUInt16(Value, provider)
        End Function

        Public Function ToInt32(provider As IFormatProvider) As Integer Implements IConvertible.ToInt32
            Return Convert.ToInt32(Value, provider)
        End Function

        Public Function ToUInt32(provider As IFormatProvider) As UInteger Implements IConvertible.ToUInt32
            Return Convert.ToUInt32(Value, provider)
        End Function

        Public Function ToInt64(provider As IFormatProvider) As Long Implements IConvertible.ToInt64
            Return Convert.ToInt64(Value, provider)
        End Function

        Public Function ToUInt64(provider As IFormatProvider) As ULong Implements IConvertible.ToUInt64
            Return Convert.ToUInt64(Value, provider)
        End Function

        Public Function ToSingle(provider As IFormatProvider) As Single Implements IConvertible.ToSingle
            Return Convert.ToSingle(Value, provider)
        End Function

        Public Function ToDouble(provider As IFormatProvider) As Double Implements IConvertible.ToDouble
            Return Convert.ToDouble(Value, provider)
        End Function

        Public Function ToDecimal(provider As IFormatProvider) As Decimal Implements IConvertible.ToDecimal
            Return Convert.ToDecimal(Value, provider)
        End Function

        Public Function ToDateTime(provider As IFormatProvider) As Date Implements IConvertible.ToDateTime
            Return Convert.ToDateTime(Value, provider)
        End Function

        Public Overloads Function ToString(provider As IFormatProvider) As String Implements IConvertible.ToString
            Return Convert.ToString(Value, provider)
        End Function

        Public Function ToType(conversionType As Type, provider As IFormatProvider) As Object Implements IConvertible.ToType
            Return Convert.ChangeType(Value, conversionType, provider)
        End Function
    End Class
End Namespace
