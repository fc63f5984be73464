' Copies a task's export settings rows from one database file into another, in the direction set
' by the move target. The old file's connection feeds a forward-only, read-only recordset. Each of
' its rows is appended to an empty, updatable recordset on the new file and saved there. Matching
' destination rows are deleted first, so the copy replaces what was there. Any runtime error is
' logged, and control then jumps to a shared cleanup block that closes whatever handles are still
' set.
Option Strict Off
Option Explicit On


Imports Microsoft.VisualBasic.Compatibility
Imports Microsoft.Win32
Imports System.IO
Imports System.Security.Cryptography
Imports DirectoryServices = System.DirectoryServices

Imports System.Reflection

Imports System.Net.Mail
Imports System.Reflection.Assembly
Imports System.IO.Path


Namespace Reporting
Partial Module ReportFunctions

    ''' <summary>
    ''' sTaskName sets which rows are read or deleted, and for each row it also decides whether the
    ''' full column set is copied.
    ''' </summary>
    Private Sub MoveExportSettingsForTask(ByRef eMoveData As ReportConstants.TaskDataMoveTarget, ByRef sOldFilePath As String, ByRef sNewFilePath As String, Optional ByRef sTaskName As String = "")
        On Error GoTo Err_Renamed

        ' cn2 reads from the old file and cn1 writes to the new one. All four handles start as
        ' Nothing so the cleanup block can tell which of them were opened.
        Dim cn1 As Object, cn2 As Object = Nothing
        Dim rsExportSettings As Object, rs1 As Object = Nothing
        cn1 = Nothing
        rsExportSettings = Nothing
        rs1 = Nothing
        If OpenConnection(cn2, sOldFilePath) Then
            If OpenConnection(cn1, sNewFilePath) Then
                Dim strSql As String, strExportSettings As String
                ' When moving into the temp database, only this task's rows are read. The whole
                ' destination table is emptied, so it ends up holding just that task's settings.
                If eMoveData = ReportConstants.TaskDataMoveTarget.MoveTaskDataToTempDatabase Then
                    strExportSettings = "tblExportSettings"
                    strSql = "Select * from " & strExportSettings & " Where [Task Name] = " & Quotes(sTaskName)
                    cn1.Execute("Delete from " & strExportSettings, , ReportConstants.AsyncExecuteOptions.adExecuteNoRecords)
                Else
                    ' When moving back, every source row is read, but only this task's destination
                    ' rows are deleted, so other tasks' settings survive. Both branches delete
                    ' before inserting, so running the copy again does not duplicate rows.
                    strExportSettings = "tblExportSettings"
                    strSql = "Select * from " & strExportSettings
                    cn1.Execute("Delete from " & strExportSettings & " Where [Task Name] =" & Quotes(sTaskName), , ReportConstants.AsyncExecuteOptions.adExecuteNoRecords)
                End If
                If OpenRecordSet(rsExportSettings, strSql, cn2, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockReadOnly, ReportConstants.CursorLocation.adUseServer, True) Then
                    ' The always-false WHERE 1=2 returns no rows. That gives an updatable
                    ' recordset with only the table's columns, ready to append into.
                    If OpenRecordSet(rs1, "SELECT * FROM " & strExportSettings & " WHERE 1=2", cn1, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockOptimistic, ReportConstants.CursorLocation.adUseServer, True) Then
                        Do While Not rsExportSettings.EOF
                            rs1.AddNew()
                            ' With a task name, each row is stamped with that name, and the mail,
                            ' zip and page layout columns are copied as well. With an empty name,
                            ' only the six export and print columns are copied and Task Name is
                            ' left unset.
                            If Not String.IsNullOrEmpty(sTaskName) Then
                                rs1("Task Name").Value = sTaskName
                                rs1("Export").Value = rsExportSettings("Export").Value
                                rs1("Export Path").Value = rsExportSettings("Export Path").Value
                                rs1("Export Format").Value = rsExportSettings("Export Format").Value
                                rs1("Print").Value = rsExportSettings("Print").value
                                rs1("Printer").Value = rsExportSettings("Printer").Value
                                rs1("Create time stamp folder").Value = rsExportSettings("Create time stamp folder").Value
                                rs1("E-mail").Value = rsExportSettings("E-mail").Value
                                rs1("E-mail Format").Value = rsExportSettings("E-mail Format").Value
                                rs1("To Address").Value = rsExportSettings("To Address").Value
                                rs1("From Address").Value = rsExportSettings("From Address").Value
                                rs1("Mail Subject").Value = rsExportSettings("Mail Subject").Value
                                rs1("Mail Body Text").Value = rsExportSettings("Mail Body Text").Value
                                rs1("SMTP Server").Value = rsExportSettings("SMTP Server").Value
                                rs1("Is Zip Format").Value = rsExportSettings("Is Zip Format").Value
                                rs1("IsLandscape Mode").Value = rsExportSettings("IsLandscape Mode").Value
                                rs1("Page Left Margin").Value = rsExportSettings("Page Left Margin").Value
                                rs1("Page Top Margin").Value = rsExportSettings("Page Top Margin").Value
                                rs1("Page Bottom Margin").Value = rsExportSettings("Page Bottom Margin").Value
                                rs1("Page Right Margin").Value = rsExportSettings("Page Right Margin").Value
                                rs1("Page Raw Kind").Value = rsExportSettings("Page Raw Kind").Value
                                rs1("Page Height").Value = rsExportSettings("Page Height").Value
                                rs1("Page Width").Value = rsExportSettings("Page Width").Value
                                rs1("Paper Source Name").Value = rsExportSettings("Paper Source Name").Value
                                rs1.Update()
                            Else
                                rs1("Export").Value = rsExportSettings("Export").Value
                                rs1("Export Path").Value = rsExportSettings("Export Path").Value
                                rs1("Export Format").Value = rsExportSettings("Export Format").Value
                                rs1("Print").Value = rsExportSettings("Print").value
                                rs1("Printer").Value = rsExportSettings("Printer").Value
                                rs1("Create time stamp folder").Value = rsExportSettings("Create time stamp folder").Value
                                rs1.Update()
                            End If

                            ' Without MoveNext the loop would never reach EOF.
                            rsExportSettings.MoveNext()
                        Loop
                        CloseRecordset(rs1, True)
                    End If
                    CloseRecordset(rsExportSettings, True)
                End If
                CloseConnection(cn2)
            End If
            CloseConnection(cn1)
        End If

' Reached both after the normal path and through Resume after an error. Any handle that is still
' set is closed here.
L0:
        If Not rsExportSettings Is Nothing Then CloseRecordset(rsExportSettings, True)
        If Not rs1 Is Nothing Then CloseRecordset(rs1, True)
        If Not cn2 Is Nothing Then CloseConnection(cn2)
        If Not cn1 Is Nothing Then CloseConnection(cn1)
        Exit Sub

' Logs the error number and description, then resumes at L0 so open recordsets and connections
' still get released.
Err_Renamed:
        StartupHelpers.WriteToLog(Err.Number, Err.Description, "mFunctions", "MoveExportInfoOfReportsForTaskEx", "")
        Resume L0
    End Sub

End Module
End Namespace
