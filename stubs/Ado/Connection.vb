' Stand-in for classic ADO's ADODB.Connection (Windows COM), reached through CreateObject.
' It opens the Jet file as an SQLite database (see JetEngine.vb). Only the members the program calls.
Imports System.Data.Common
Imports System.Runtime.InteropServices

Namespace ADODB
    <ProgId("ADODB.Connection")>
    Public Class Connection
        Private m_Database As DbConnection
        Private ReadOnly m_Errors As New List(Of [Error])
        Private ReadOnly m_Properties As New Properties()
        Private m_DirectoryOpen As Boolean

        Public Property Provider As String = "MSDASQL"
        Public Property ConnectionString As String = ""

        Public ReadOnly Property State As Integer
            Get
                Return If(m_Database Is Nothing AndAlso Not m_DirectoryOpen, 0, 1)
            End Get
        End Property

        Public ReadOnly Property Properties As Properties
            Get
                Return m_Properties
            End Get
        End Property

        Public ReadOnly Property Errors As List(Of [Error])
            Get
                Return m_Errors
            End Get
        End Property

        Friend ReadOnly Property Database As DbConnection
            Get
                If m_Database Is Nothing Then Throw New COMException("Operation is not allowed when the object is closed.", Ado.JetEngine.adErrObjectClosed)
                Return m_Database
            End Get
        End Property

        Public Sub Open(Optional ByVal ConnectionString As String = "", Optional ByVal UserID As String = "", Optional ByVal Password As String = "", Optional ByVal Options As Integer = -1)
            If Len(ConnectionString) > 0 Then Me.ConnectionString = ConnectionString
            Dim strProvider As String = Provider
            For Each strPart As String In Split(Me.ConnectionString, ";")
                If LCase(Trim(Split(strPart, "=")(0))) = "provider" AndAlso InStr(strPart, "=") > 0 Then strProvider = Trim(Mid(strPart, InStr(strPart, "=") + 1))
            Next
            ' The ADSI provider queries the directory; it has no file to open.
            If LCase(strProvider) = "adsdsoobject" Then
                Provider = strProvider
                m_DirectoryOpen = True
                Exit Sub
            End If
            ' Any provider other than Jet 4.0 or ADsDSOObject is reported as not found, even one
            ' that ADO would load on Windows.
            If Not LCase(strProvider).StartsWith("microsoft.jet.oledb") Then
                Throw New COMException("Provider cannot be found. It may not be properly installed.", Ado.JetEngine.adErrProviderNotFound)
            End If
            Provider = strProvider
            m_Errors.Clear()
            m_Database = Ado.JetEngine.OpenDatabase(Me.ConnectionString)
        End Sub

        Public Sub Close()
            If m_DirectoryOpen Then
                m_DirectoryOpen = False
                Exit Sub
            End If
            Database.Close()
            m_Database = Nothing
        End Sub

        ' Runs the statement. A SELECT gives an open, forward-only recordset; anything else a closed
        ' one, or Nothing with adExecuteNoRecords.
        Public Function Execute(ByVal CommandText As String, Optional ByRef RecordsAffected As Object = Nothing, Optional ByVal Options As Integer = -1) As Recordset
            Return Execute(CommandText, Nothing, RecordsAffected, Options)
        End Function

        Friend Function Execute(ByVal CommandText As String, ByVal Parameters As IList(Of Object), ByRef RecordsAffected As Object, ByVal Options As Integer, Optional ByVal CommandProperties As Properties = Nothing) As Recordset
            If m_DirectoryOpen Then
                RecordsAffected = -1
                Return Ado.DirectoryQuery.Execute(CommandText, m_Properties, CommandProperties)
            End If
            Dim lstSql As List(Of String) = Ado.JetEngine.TranslateSql(CommandText)
            m_Errors.Clear()
            If lstSql.Count = 1 AndAlso Text.RegularExpressions.Regex.IsMatch(lstSql(0), "^\s*\(?\s*SELECT\b", Text.RegularExpressions.RegexOptions.IgnoreCase) Then
                Dim rs As New Recordset()
                rs.OpenQuery(lstSql(0), Parameters, Me)
                RecordsAffected = -1
                Return rs
            End If
            Dim iAffected As Integer = 0
            Try
                For Each strSql As String In lstSql
                    Using cmd As DbCommand = Ado.JetEngine.CreateCommand(Database, strSql)
                        Recordset.AddParameters(cmd, Parameters)
                        iAffected += Ado.JetEngine.ExecuteNonQuery(cmd)
                    End Using
                Next
            Catch ex As COMException
                m_Errors.Add(New [Error] With {.Number = ex.ErrorCode, .Description = ex.Message})
                Throw
            End Try
            RecordsAffected = iAffected
            If Options <> -1 AndAlso (Options And 128) = 128 Then Return Nothing
            Return New Recordset()
        End Function
    End Class

    ' The provider properties that the program sets by name, such as "User ID" or "Page Size".
    Public Class Properties
        Private ReadOnly m_Values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

        Default Public Property Item(ByVal Index As String) As Object
            Get
                ' An unknown name gives Nothing here, and setting one simply adds it. ADO's
                ' Properties collection instead raises an item-not-found error for a name that the
                ' provider does not define.
                Dim objValue As Object = Nothing
                m_Values.TryGetValue(Index, objValue)
                Return objValue
            End Get
            Set(ByVal value As Object)
                m_Values(Index) = value
            End Set
        End Property
    End Class

    ' One error of the connection's Errors collection.
    Public Class [Error]
        Public Property Number As Integer
        Public Property Description As String
    End Class
End Namespace
