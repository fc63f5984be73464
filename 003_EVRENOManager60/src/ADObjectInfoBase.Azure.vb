Imports EvrenoReporting.ReportDatabaseUtilities

''' <summary>
''' The Azure AD report tables of a tenant store (the tenant's .ark database), as
''' MelteRio.AzureReportCollection.GetAzureReportTables names them for each report node.
''' </summary>
Partial Public Class ADObjectInfoBase

    ''' <summary>
    ''' Creates, in the tenant store at DBPath, each report table of ReportNode that is not there
    ''' yet. Every column is text, as the collected values come back as text. The store itself
    ''' must exist.
    ''' </summary>
    Public Shared Sub CreateDataBase(ByVal TenantName As String, ByVal DBPath As String, ByVal ReportNode As String)
        Dim objConnection As Object = Nothing
        Try
            If OpenConnection(objConnection, DBPath) Then
                For Each Table As KeyValuePair(Of String, String()) In MelteRio.AzureReportCollection.GetAzureReportTables(ReportNode)
                    If Not EVRENOManager60.Support.Common.TableExists(DBPath, Table.Key) Then
                        objConnection.Execute("CREATE TABLE [" & Table.Key & "] ([" & String.Join("] MEMO, [", Table.Value) & "] MEMO)")
                    End If
                Next
            End If
        Catch ex As Exception
            EVRENOManager60.Support.Common.WriteToLog("ADObjectInfoBase", "CreateDataBase", TenantName & ": " & ex.Message)
        Finally
            CloseConnection(objConnection)
        End Try
    End Sub
End Class
