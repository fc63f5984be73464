Partial Module ScheduleHelpers

   ''' <summary>
   ''' Reads the rows of strQuery from each report database of lstMDBFiles, in order, into one
   ''' table for the Mailer. A database that cannot be opened adds no rows.
   ''' </summary>
   Public Function GetReportDataTable(ByVal strQuery As String, ByVal lstMDBFiles As List(Of String)) As DataTable

      Dim objTable As New DataTable("ResultTable")
      Dim dbConn As OleDb.OleDbConnection = Nothing

      For Each strMDBFullPath As String In lstMDBFiles
         If OpenOLEDBConnection(dbConn, strMDBFullPath) Then
            Using oledbDa As New OleDb.OleDbDataAdapter(strQuery, dbConn)
               Dim oleDS As New DataSet()
               oledbDa.Fill(oleDS, "ResultTable")
               objTable.Merge(oleDS.Tables("ResultTable"))
            End Using
            dbConn.Close()
         End If
      Next
      Return objTable

   End Function

End Module
