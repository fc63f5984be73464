' Builds a two-column DataTable of keys and values from a dictionary. Both public overloads hand
' off to one private builder, which picks column types from the dictionary's runtime type: a
' Hashtable gets two string columns, and otherwise the generic type arguments supply them. When
' the value type implements IList, each list element becomes its own row under the same key. Any
' exception yields Nothing instead of a partly filled table.
Imports System.Collections
Imports System.Runtime.CompilerServices
Imports System.Data

Namespace Support


    Public Module mIDictionaryExtensions

        <DebuggerStepThrough()> _
        Public Function ToDatatable(sender As IDictionary, Optional ColumnNames As String() = Nothing) As DataTable

            ToDatatable = DictionaryToDataTable(sender, Nothing, ColumnNames)

        End Function

        <DebuggerStepThrough()> _
        Public Function ToDatatable(sender As IDictionary, TableName As String, Optional ColumnNames As String() = Nothing) As DataTable

            ToDatatable = DictionaryToDataTable(sender, TableName, ColumnNames)

        End Function

        Private Function DictionaryToDataTable(sender As IDictionary, TableName As String, ColumnNames As String()) As DataTable

            Dim dt As New DataTable

            With dt

                ' A Nothing or empty table name falls back to "MyDict", since VB treats Nothing as
                ' equal to "".
                .TableName = IIf(TableName = "", "MyDict", TableName)

                Try

                    Dim dict As IDictionary = sender
                    Dim MyType As Type, _
                            ColNames(1) As String, _
                        specific As System.Collections.DictionaryEntry, _
                        generic As System.Collections.DictionaryEntry, type1, type2 As Type, IsListOrICollection As Boolean

                    MyType = sender.GetType

                    ' Caller names replace both defaults, so an array with fewer than two names
                    ' makes the column indexing throw and the result is Nothing.
                    If Not ColumnNames Is Nothing Then ColNames = ColumnNames : Else : ColNames(0) = "Key" : ColNames(1) = "Value"

                    ' Only an exact Hashtable matches here; a subclass goes to the generic branch.
                    If MyType = GetType(Hashtable) Then

                        With .Columns

                            .AddRange({New DataColumn(ColNames(0), Type.GetType("System.String")), _
                                        New DataColumn(ColNames(1), Type.GetType("System.String"))})

                        End With

                        For Each specific In dict

                            .Rows.Add({specific.Key, specific.Value})

                        Next

                    Else

                        Dim obj As Object
                        Dim types() As Type

                        ' A non-generic dictionary type has no generic arguments, so types(0)
                        ' throws and the method returns Nothing.
                        types = sender.GetType.GetGenericArguments
                        type1 = types(0) : type2 = types(1)

                        ' For Dictionary(Of String, List(Of Integer)) the value type implements
                        ' IList, so type2 becomes Int32.
                        IsListOrICollection = Not type2.GetInterface(GetType(IList).Name) Is Nothing

                        If IsListOrICollection Then

                            type2 = type2.UnderlyingSystemType.GetGenericArguments(0)

                        End If

                        With .Columns

                            .AddRange({New DataColumn(ColNames(0), Type.GetType(type1.ToString)), _
                                        New DataColumn(ColNames(1), Type.GetType(type2.ToString))})

                        End With

                        If IsListOrICollection Then

                            For Each generic In dict
                                ' A key whose list is empty adds no rows; a key with three
                                ' elements adds three rows.
                                For Each obj In generic.Value

                                    .Rows.Add({generic.Key, obj})

                                Next
                            Next

                        Else

                            For Each generic In dict

                                .Rows.Add({generic.Key, generic.Value})

                            Next

                        End If

                    End If

                Catch ex As Exception

                    ' The partly built table is disposed before Nothing is returned.
                    If Not dt Is Nothing Then dt.Dispose()

                    dt = Nothing

                End Try

            End With

            DictionaryToDataTable = dt

        End Function

    End Module

End Namespace
