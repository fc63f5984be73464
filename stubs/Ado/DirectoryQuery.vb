' Stand-in for the ADSI OLE DB provider ("ADsDSOObject", Windows COM) behind ADODB: a query in the
' LDAP dialect "<LDAP://server/DN>;(filter);attr1,attr2;subtree" runs as a paged search through
' System.DirectoryServices, and its results come back as a read-only recordset, one field per
' attribute (see Connection.vb).
Imports System.DirectoryServices
Imports System.Runtime.InteropServices

Namespace Ado
    Friend Module DirectoryQuery
        Friend Function Execute(ByVal CommandText As String, ByVal ConnectionProperties As ADODB.Properties, ByVal CommandProperties As ADODB.Properties) As ADODB.Recordset
            Dim arrParts As String() = Split(CommandText, ";")
            ' Only the LDAP dialect is read. A command in the SQL dialect, which the ADSI provider
            ' also accepts, is rejected here with an errors-in-command failure.
            If arrParts.Length < 3 OrElse Not arrParts(0).Trim().StartsWith("<") Then
                Throw New COMException("One or more errors occurred during processing of command.", JetEngine.DB_E_ERRORSINCOMMAND)
            End If
            Dim strPath As String = arrParts(0).Trim().TrimStart("<"c).TrimEnd(">"c)
            Dim entRoot As New DirectoryEntry(strPath)
            If Len(ConnectionProperties("User ID")) > 0 Then
                entRoot.Username = CStr(ConnectionProperties("User ID"))
                entRoot.Password = CStr(ConnectionProperties("Password"))
            End If
            If ConnectionProperties("ADSI Flag") IsNot Nothing Then entRoot.AuthenticationType = CType(CInt(ConnectionProperties("ADSI Flag")), AuthenticationTypes)

            Dim lstNames As New List(Of String)
            For Each strName As String In Split(arrParts(2), ",")
                If Len(Trim(strName)) > 0 Then lstNames.Add(Trim(strName))
            Next
            Using searcher As New DirectorySearcher(entRoot)
                searcher.Filter = arrParts(1).Trim()
                For Each strName As String In lstNames
                    searcher.PropertiesToLoad.Add(strName)
                Next
                Select Case If(arrParts.Length > 3, LCase(Trim(arrParts(3))), "subtree")
                    Case "base" : searcher.SearchScope = SearchScope.Base
                    Case "onelevel" : searcher.SearchScope = SearchScope.OneLevel
                    Case Else : searcher.SearchScope = SearchScope.Subtree
                End Select
                If CommandProperties IsNot Nothing AndAlso CommandProperties("Page Size") IsNot Nothing Then searcher.PageSize = CInt(CommandProperties("Page Size"))

                Dim lstRows As New List(Of Object())
                Using results As SearchResultCollection = searcher.FindAll()
                    For Each result As SearchResult In results
                        Dim arrRow(lstNames.Count - 1) As Object
                        For i As Integer = 0 To lstNames.Count - 1
                            arrRow(i) = AttributeValue(result, lstNames(i))
                        Next
                        lstRows.Add(arrRow)
                    Next
                End Using
                Dim rs As New ADODB.Recordset()
                rs.OpenRows(lstNames, lstRows)
                Return rs
            End Using
        End Function

        ' One value as a scalar, several as an array, none as Null.
        Private Function AttributeValue(ByVal result As SearchResult, ByVal strName As String) As Object
            If LCase(strName) = "adspath" Then Return result.Path
            If Not result.Properties.Contains(strName) Then Return DBNull.Value
            Dim colValues As ResultPropertyValueCollection = result.Properties(strName)
            If colValues.Count = 0 Then Return DBNull.Value
            ' A single value comes back as a scalar even for an attribute that the directory
            ' schema declares multi-valued. The ADSI provider hands such an attribute back as an
            ' array whatever its count.
            If colValues.Count = 1 Then Return colValues(0)
            Dim arrValues(colValues.Count - 1) As Object
            colValues.CopyTo(arrValues, 0)
            Return arrValues
        End Function
    End Module
End Namespace
