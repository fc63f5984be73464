' Saves report export settings as one row of tblExportSettings in a local schedule-info database,
' using late-bound ADO objects and the class's shared connection and recordset helpers. A
' single-task save only inserts when no row exists for that task name, and fills several columns
' with fixed defaults rather than values from the settings. Any other save empties the table and
' writes every field from the settings, then clears their dirty flag. Any runtime error is logged
' and control resumes at a cleanup block that closes the recordset and connection.
Imports MelteRio
Imports System.IO
Imports Microsoft.VisualBasic.Compatibility
Imports System.Security.Principal

Namespace Reporting


Partial Friend Class PowerExportForm
    Inherits Form

    Private Sub SaveExportSettingsInDB(ByVal ExportInfo As ReportExportSettings, ByVal TaskName As String, ByVal IsSingleTask As Boolean)
        ' Any runtime error jumps to ErrHandle, which logs it and resumes at CleanUp, so the
        ' caller never sees an exception.
        On Error GoTo ErrHandle

        ' Declared as Object because the ADO objects are created by ProgID, so member calls are
        ' resolved at run time.
        Dim SQLServer As Object
        Dim rs As Object

        SQLServer = CreateObject("ADODB.Connection")
        If OpenConnection(SQLServer, EVRENOManager60.Support.Common.CurrentPath("EVRENOTmpScheduleInfo.ark")) = True Then
            rs = CreateObject("ADODB.Recordset")
            ' The condition 1=2 matches no row, so the recordset opens empty and is used only to
            ' append a new row.
            If OpenRecordSet(rs, "Select * from tblExportSettings where 1=2", SQLServer, CursorType.adOpenDynamic, LockType.adLockPessimistic, CursorLocation.adUseServer, True) = True Then
                If IsSingleTask Then
                    Dim sSQL As String
                    sSQL = "Select [Task Name] from tblExportSettings where [Task Name] = " & Quotes(TaskName)
                    ' An existing row for this task is left untouched and nothing is written,
                    ' making this path insert-only.
                    If HasData(sSQL, EVRENOManager60.Support.Common.CurrentPath("EVRENOTmpScheduleInfo.ark")) = False Then
                        rs.AddNew()
                        Dim Export As ReportExportSettings = ExportInfo
                        rs("Task Name") = TaskName
                        ' Booleans are stored as 1 or 0 here, while the other branch stores -1 or
                        ' 0 for Export and Print.
                        rs("Export").Value = IIf(Export.ExportReport = True, 1, 0)
                        ' Path, format, printer and time-stamp folder come from fixed defaults and
                        ' the form's _printerName, not from ExportInfo.
                        rs("Export Path") = EVRENOManager60.Support.Common.CurrentPath("Export")
                        rs("Export Format") = "HTML"

                        rs("Print").Value = IIf(Export.PrintReport = True, 1, 0)
                        rs("Printer") = _printerName
                        rs("Create time stamp folder") = "Yes"

                        rs("E-mail") = IIf(Export.EmailReport = True, 1, 0)
                        rs("E-mail Format") = Export.EMailAttachFormat
                        rs("To Address") = Export.EMailToAddress
                        rs("From Address") = Export.EMailFromAddress

                        rs("Mail Subject") = Export.EMailSubjectText
                        rs("Mail Body Text") = Export.EMailBodyText
                        rs("SMTP Server") = Export.SMTPServerName
                        rs("Is Zip Format") = Export.EMailCanCompress


                        ' Page layout columns are written only when a paper size is set; otherwise
                        ' they keep the new row's defaults.
                        If Not (Export.PagesSetupInfo.PaperSize Is Nothing) Then
                            rs("IsLandscape Mode") = Export.PagesSetupInfo.IsLandscape
                            rs("Page Left Margin") = Export.PagesSetupInfo.Margins.Left
                            rs("Page Top Margin") = Export.PagesSetupInfo.Margins.Top
                            rs("Page Bottom Margin") = Export.PagesSetupInfo.Margins.Bottom
                            rs("Page Right Margin") = Export.PagesSetupInfo.Margins.Right
                            rs("Page Raw Kind") = Export.PagesSetupInfo.PaperSize.RawKind
                            rs("Page Height") = Export.PagesSetupInfo.PaperSize.Height
                            rs("Page Width") = Export.PagesSetupInfo.PaperSize.Width
                            rs("Paper Source Name") = Export.PagesSetupInfo.PaperSize.Width
                        Else


                        End If
                        Export = Nothing
                        ' Update commits the added row; IsDirty is not cleared on this path.
                        rs.Update()
                    End If
                Else
                    ' Every existing row is deleted first, so after a successful Update the table
                    ' holds only this task's row.
                    SQLServer.Execute("delete from tblExportSettings")
                    rs.AddNew()
                    Dim Export As ReportExportSettings = ExportInfo
                    rs("Task Name") = TaskName
                    ' True is stored as -1, which is Visual Basic's numeric value for True, and
                    ' False as 0.
                    If ExportInfo.ExportReport = True Then
                        rs("Export").Value = -1
                    Else
                        rs("Export").Value = 0
                    End If
                    If ExportInfo.PrintReport = True Then
                        rs("Print").Value = -1
                    Else
                        rs("Print").Value = 0
                    End If
                    rs("Export Path") = Export.ExportPath
                    rs("Export Format") = Export.ExportFormat
                    rs("Printer") = Export.PrinterName
                    ' The time-stamp folder choice is stored as the text "Yes" or "No" rather than
                    ' as a number.
                    If ExportInfo.ExportToTimeStampFolder = True Then
                        rs("Create time stamp folder") = "Yes"
                    Else
                        rs("Create time stamp folder") = "No"
                    End If

                    rs("E-mail") = IIf(Export.EmailReport = True, 1, 0)
                    rs("E-mail Format") = Export.EMailAttachFormat

                    rs("To Address") = Export.EMailToAddress
                    rs("From Address") = Export.EMailFromAddress
                    rs("Mail Subject") = Export.EMailSubjectText
                    rs("Mail Body Text") = Export.EMailBodyText

                    rs("SMTP Server") = Export.SMTPServerName
                    rs("Is Zip Format") = IIf(Export.EMailCanCompress = True, 1, 0)
                    If Not (Export.PagesSetupInfo.PaperSize Is Nothing) Then
                        rs("IsLandscape Mode") = IIf(Export.PagesSetupInfo.IsLandscape = True, 1, 0)
                        rs("Page Left Margin") = Export.PagesSetupInfo.Margins.Left
                        rs("Page Top Margin") = Export.PagesSetupInfo.Margins.Top
                        rs("Page Bottom Margin") = Export.PagesSetupInfo.Margins.Bottom
                        rs("Page Right Margin") = Export.PagesSetupInfo.Margins.Right
                        rs("Page Raw Kind") = Export.PagesSetupInfo.PaperSize.RawKind
                        rs("Page Height") = Export.PagesSetupInfo.PaperSize.Height
                        rs("Page Width") = Export.PagesSetupInfo.PaperSize.Width
                        rs("Paper Source Name") = Export.PagesSetupInfo.PaperSize.Width
                    Else
                    End If

                    Export = Nothing

                    rs.Update()
                    ' Reached only if Update did not raise, so the settings are marked clean only
                    ' after the row is committed.
                    ExportInfo.IsDirty = False
                End If
                CloseRecordset(rs, True)

            End If
            CloseConnection(SQLServer)
        End If

CleanUp:
        ' CleanUp runs on both normal completion and error recovery, closing whichever ADO objects
        ' are still set.
        If rs Is Nothing = False Then
            CloseRecordset(rs, True)
        End If
        If SQLServer Is Nothing = False Then
            CloseConnection(SQLServer)
        End If

Exit Sub
ErrHandle:
        ' Records the error number and description under the form and method names; execution then
        ' continues at CleanUp.
        WriteToLog(Err.Number, Err.Description, "frmPowerExport", "SaveExportSettingsInDB", "")
        Resume CleanUp
    End Sub

End Class
End Namespace
