' Converts between string lists and comma-separated text. Items can optionally be wrapped in
' bounding characters on the way out and stripped on the way back, and a helper capitalizes the
' first letter of a word.
Imports EvrenoReporting

Namespace Support
Public Class DataUtilities
    Private Const ERROR_DESCRIPTOR As String = "EVRENO.Support.DataUtilities"
    Public Shared Function ConvertToCSV(ByVal List As List(Of String), Optional ByVal IsWordToBound As Boolean = False) As String
        Try
            Dim strValue As New Text.StringBuilder


            If Not List Is Nothing AndAlso List.Count > 0 Then
                For Each item As String In List


                    ' With IsWordToBound each item is wrapped in square brackets, so "a","b"
                    ' becomes "[a],[b]"; an empty item adds nothing but its comma.
                    strValue.Append(If(IsWordToBound, GetBoundedWord(item), item))
                    strValue.Append(",")


                Next
                If Not strValue.Length = 0 Then
                    ' Drops the trailing comma appended after the last item.
                    strValue = strValue.Remove(strValue.Length - 1, 1)
                    Return strValue.ToString
                End If
            Else
                Return String.Empty
            End If
        Catch ex As Exception
            ReportDatabaseUtilities.WriteToLog(Err.Number, ex.Message, ERROR_DESCRIPTOR, "ConvertToCSV")
            Return String.Empty
        End Try
        Return String.Empty
    End Function

    Public Shared Function ConvertCSVToList(ByVal CSV As String, Optional ByVal arrBoundedRemovalChars() As Char = Nothing) As List(Of String)
        Dim arrItems As String() = Nothing

        ' Empty input returns Nothing rather than an empty list.
        If CSV.Length < 1 Then
            Return Nothing
        End If

        If CSV.Contains(",") Then
            ' Empty entries are dropped, so "a,,b" yields two items.
            arrItems = CSV.Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries)
        Else
            ReDim arrItems(0)
            arrItems(0) = CSV
        End If

        If (Not arrBoundedRemovalChars Is Nothing) Then
            Dim lstDetachedItems As New List(Of String)(arrItems)
            ' ReDim without Preserve clears the array, so the items are first copied into
            ' lstDetachedItems and read back from there.
            ReDim arrItems(arrItems.Length - 1)

            For i As Integer = 0 To lstDetachedItems.Count - 1
                arrItems(i) = RemoveBoundedWord(lstDetachedItems(i), arrBoundedRemovalChars)
            Next

        End If

        If Not arrItems Is Nothing Then
            Return New List(Of String)(arrItems)
        Else
            Return Nothing
        End If

    End Function

    Private Shared Function RemoveBoundedWord(ByVal strWord As String, ByVal arrBoundChars() As Char) As String
        ' Returns the first non-empty piece between bound characters: "[a]" gives "a" and "x[y]"
        ' gives "x".
        Dim arrAttemptToSplit() As String = strWord.Split(arrBoundChars, StringSplitOptions.RemoveEmptyEntries)
        Dim strNetValue As String = arrAttemptToSplit(0)

        Return strNetValue
    End Function

    Public Shared Sub ConvertFirstLetterToCapital(ByRef strWord As String)

        Dim strResetAttrib As String = strWord

        If Not String.IsNullOrEmpty(strResetAttrib) Then
            Dim chr As Char

            ' Trims and lowercases the word before raising its first character, so " hELLO "
            ' becomes "Hello"; Nothing or empty input is left unchanged.
            strResetAttrib = strResetAttrib.Trim()
            strResetAttrib = strResetAttrib.ToLower
            chr = strResetAttrib.Chars(0)
            chr = Char.ToUpper(chr)
            strResetAttrib = strResetAttrib.Remove(0, 1)
            strWord = chr & strResetAttrib
        End If

    End Sub

    Public Shared Function GetBoundedWord(ByVal strWordToBound As String, Optional ByVal arrBounds() As String = Nothing) As String
        If Not String.IsNullOrEmpty(strWordToBound) Then
            If arrBounds Is Nothing Then
                Return "[" & strWordToBound & "]"
            Else

                ' Custom bounds use only elements 0 and 1, as prefix and suffix; a Nothing or
                ' empty word returns String.Empty.
                Return arrBounds(0) & strWordToBound & arrBounds(1)
            End If
        End If

        Return String.Empty
    End Function
End Class
End Namespace
