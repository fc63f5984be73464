Imports System.IO

''' <summary>
''' Settings and helpers shared by the report writers. Main sets the error log file and the
''' evaluation row limit before a writer is used.
''' </summary>
Module mGlob

    ''' <summary> Rows an evaluation copy writes into one report.</summary>
    Public EVAL_RECORD_COUNT As Long = 10

    ''' <summary> Full path of the error log. Nothing is logged while it is empty.</summary>
    Public ErrorLogFileName As String = ""

    ''' <summary>
    ''' Appends one line to the error log. It is called from Catch blocks, so a failure to write is
    ''' swallowed.
    ''' </summary>
    Public Sub WriteToLog(ByVal ErrorNumber As Long, ByVal ErrorDescription As String, ByVal Source As String, ByVal FunctionName As String)
        Try
            If String.IsNullOrEmpty(ErrorLogFileName) Then Exit Sub
            Using swErrorLog As StreamWriter = File.AppendText(ErrorLogFileName)
                If ErrorNumber = 0 Then
                    swErrorLog.WriteLine(Now.ToString() & Space(3) & Source & "-" & FunctionName & vbTab & ErrorDescription)
                Else
                    swErrorLog.WriteLine(Now.ToString() & Space(3) & Source & "-" & FunctionName & vbTab & ErrorNumber & vbTab & ErrorDescription)
                End If
            End Using
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary> True when the value is one of the items to highlight; Found is then set.</summary>
    Public Function IsListContaningItem(ByVal Value As String, ByVal Items As List(Of String), ByVal ColumnName As String, ByRef Found As Boolean) As Boolean
        Return IsListContaning(Value, Items, Found)
    End Function

    ''' <summary> True when the value is one of the permissions to highlight; Found is then set.</summary>
    Public Function IsListContaningPermissioons(ByVal Value As String, ByVal Permissions As List(Of String), ByVal ColumnName As String, ByRef Found As Boolean) As Boolean
        Return IsListContaning(Value, Permissions, Found)
    End Function

    ''' <summary> True when the value is one of the selected accounts; Found is then set.</summary>
    Public Function IsListContaningselectedAccounts(ByVal Value As String, ByVal Accounts As List(Of String), ByVal ColumnName As String, ByRef Found As Boolean) As Boolean
        Return IsListContaning(Value, Accounts, Found)
    End Function

    ''' <summary>
    ''' True when ColumnName is the key column and its value begins with KeyValue, e.g. "Added",
    ''' or "Modified [Description]" for "Modified", in the "Change Type" column of a compare
    ''' report. IsKeyColumn tells whether ColumnName is the key column.
    ''' </summary>
    Public Function IsListContaningValue(ByVal Value As String, ByVal KeyValue As String, ByVal ColumnName As String, ByVal Columnkey As String, ByRef IsKeyColumn As Boolean) As Boolean
        IsKeyColumn = String.Equals(ColumnName, Columnkey, StringComparison.InvariantCultureIgnoreCase)
        Return IsKeyColumn AndAlso Value.StartsWith(KeyValue, StringComparison.InvariantCultureIgnoreCase)
    End Function

    ''' <summary> The comment of a highlighted row, naming the lists it was found in.</summary>
    Public Function GetHighlightcomments(ByVal ItemFound As Boolean, ByVal PermissionFound As Boolean, ByVal AccountFound As Boolean) As String
        Dim Comments As New List(Of String)
        If ItemFound Then Comments.Add("Highlighted item")
        If PermissionFound Then Comments.Add("Highlighted permission")
        If AccountFound Then Comments.Add("Selected account")
        Return String.Join(", ", Comments)
    End Function

    Private Function IsListContaning(ByVal Value As String, ByVal Items As List(Of String), ByRef Found As Boolean) As Boolean
        If Items Is Nothing OrElse Not Items.Contains(Value, StringComparer.InvariantCultureIgnoreCase) Then Return False
        Found = True
        Return True
    End Function

End Module
