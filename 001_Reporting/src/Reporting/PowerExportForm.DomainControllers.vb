' These helpers read a scheduled task's saved host settings and fill the domain and
' domain-controller combo boxes on the form. Each helper opens its own connection through
' ReportFunctions, runs one query on one table filtered by a quoted name, and closes the recordset
' and connection before it returns. TryGetHostInfoForTask hands back the task's saved fields
' through ByRef arguments. PopulateDomainList and PopulateHostList select the saved domain or host
' in a combo whose items are already loaded, and add it when it is missing. LoadDomainControllers
' rebuilds a combo from the controllers stored for one domain. The Object parameters are
' late-bound, which needs Option Strict Off.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Imports System.Data.SqlClient
Imports System.Management.Automation
Imports System.Management.Automation.Runspaces

Namespace Reporting
Partial Friend Class PowerExportForm
    Inherits Form


    ''' <summary>
    ''' Returns True only when a row exists for the task. Any runtime error shows a message box, is
    ''' logged, returns False, and still releases the database objects through the cleanup label.
    ''' </summary>
    Private Function TryGetHostInfoForTask(ByVal strTaskName As String, ByRef strDomName As String, ByRef strHostName As String, _
                                                ByRef intHostOption As Short, ByRef strUsername As String) As Boolean

        Dim recConfig As Object
        Dim DBConfig As Object

        On Error GoTo Err_Handler
        ' The name and option defaults are set before the database is touched. A caller that gets
        ' False back therefore sees empty names and an option of -1 rather than stale values.
        TryGetHostInfoForTask = False
        strDomName = ""
        strHostName = ""
        intHostOption = -1

        If ReportFunctions.OpenConnection(DBConfig, EVRENOManager60.Support.Common.CurrentPath("EVRENOTmpScheduleInfo.ark")) = True Then
            If ReportFunctions.OpenRecordSet(recConfig, "Select * from tblScheduledHosts where [Task Name] = " & ReportFunctions.Quotes(strTaskName), DBConfig, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockOptimistic, ReportConstants.CursorLocation.adUseServer, True) = True Then

                ' Only the first matching row is read. If several rows share a task name, the rest
                ' are ignored.
                If recConfig.EOF = False Then
                    strDomName = recConfig("Domain Name").Value
                    strHostName = recConfig("Host Name").Value
                    intHostOption = recConfig("Host Input Option").Value
                    strUsername = recConfig("User Name").value
                    TryGetHostInfoForTask = True
                End If
                ReportFunctions.CloseRecordset(recConfig, True)
            End If
            ReportFunctions.CloseConnection(DBConfig)
        End If
' This label is reached after the normal path and also through Resume from the handler. Any
' recordset or connection that is still assigned gets closed here.
cleanup:
        If Not recConfig Is Nothing Then
            ReportFunctions.CloseRecordset(recConfig, True)
        End If
        If Not DBConfig Is Nothing Then
            ReportFunctions.CloseConnection(DBConfig)
        End If
        Exit Function
Err_Handler:
        MsgBox(Err.Description)
        StartupHelpers.WriteToLog(Err.Number, Err.Description, "frmPowerExport", "GetSelectedHostInfoForTask", "")
        TryGetHostInfoForTask = False
        ' Resume clears the error state before control moves to the release code. Without it, the
        ' code after the label would still run inside the error handler.
        Resume cleanup
    End Function

    ''' <summary>
    ''' There is no error handler in this sub, so a failure opening or reading the database is
    ''' raised to the caller. When the task has no row, the combo is left unchanged.
    ''' </summary>
    Private Sub PopulateDomainList(ByVal strTaskName As String, ByRef vDomainCombo As Object)

        Dim recConfig As Object
        Dim DBConfig As Object
        Dim lngCtr As Short
        Dim blnMatch As Boolean
        Dim Index As Short
        Dim strDomainName As String

        If ReportFunctions.OpenConnection(DBConfig, EVRENOManager60.Support.Common.CurrentPath("EVRENOTmpScheduleInfo.ark")) = True Then

            If ReportFunctions.OpenRecordSet(recConfig, "Select * from tblScheduledHosts where [Task Name] = " & ReportFunctions.Quotes(strTaskName),
                                   DBConfig, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockReadOnly, ReportConstants.CursorLocation.adUseServer, True) = True Then

                If recConfig.EOF = False Then
                    strDomainName = recConfig("Domain Name").Value
                    blnMatch = False
                    ' The comparison lowercases both sides, so a saved "CORP.LOCAL" selects a
                    ' listed "corp.local". The loop stops at the first match.
                    For lngCtr = 0 To (vDomainCombo.Items.Count - 1)
                        If LCase(strDomainName) = LCase(vDomainCombo.Items.Item(lngCtr)) Then
                            vDomainCombo.SelectedItem = vDomainCombo.Items.Item(lngCtr)
                            blnMatch = True
                            Exit For
                        End If
                    Next

                    ' When the saved domain is not listed, a prompt item with data -1 is appended,
                    ' followed by the saved name with item data 0. The saved name is then
                    ' selected, so the task's stored value is shown even if it is missing from the
                    ' list.
                    If Not blnMatch Then
                        vDomainCombo.Items.Add(New VB6.ListBoxItem("=======SELECT A DOMAIN=======", -1))
                        Index = vDomainCombo.Items.Add(strDomainName)
                        VB6.Support.SetItemData(vDomainCombo, Index, 0)
                        vDomainCombo.selectedItem = vDomainCombo.items.Item(Index)
                    End If

                End If
                ReportFunctions.CloseRecordset(recConfig, True)
            End If
            ReportFunctions.CloseConnection(DBConfig)
        End If
    End Sub

    ''' <summary>
    ''' Works like PopulateDomainList but reads the "Host Name" column and uses the
    ''' domain-controller prompt text.
    ''' </summary>
    Private Sub PopulateHostList(ByVal strTaskName As String, ByRef vDCombo As Object)
        Dim recConfig As Object
        Dim DBConfig As Object
        Dim lngCtr As Short
        Dim blnMatch As Boolean
        Dim Index As Short
        Dim strHost As String

        If ReportFunctions.OpenConnection(DBConfig, EVRENOManager60.Support.Common.CurrentPath("EVRENOTmpScheduleInfo.ark")) = True Then

            If ReportFunctions.OpenRecordSet(recConfig, "Select * from tblScheduledHosts where [Task Name] = " & ReportFunctions.Quotes(strTaskName),
                                   DBConfig, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockReadOnly, ReportConstants.CursorLocation.adUseServer, True) = True Then

                If recConfig.EOF = False Then
                    strHost = recConfig("Host Name").Value
                    blnMatch = False
                    For lngCtr = 0 To (vDCombo.Items.Count - 1)
                        If LCase(strHost) = LCase(vDCombo.Items.Item(lngCtr)) Then
                            vDCombo.SelectedItem = vDCombo.items.item(lngCtr)
                            blnMatch = True
                            Exit For
                        End If
                    Next

                    If Not blnMatch Then
                        ' The prompt is tagged -1 and the saved host is tagged 0, the same split
                        ' that LoadDomainControllers uses between placeholder and real entries.
                        vDCombo.Items.Add(New VB6.ListBoxItem("=SELECT A DOMAIN CONTROLLER=", -1))
                        Index = vDCombo.Items.Add(strHost)
                        VB6.Support.SetItemData(vDCombo, Index, 0)
                        vDCombo.selectedItem = vDCombo.Items.Item(Index)
                    End If
                End If
                ReportFunctions.CloseRecordset(recConfig, True)
            End If
            ReportFunctions.CloseConnection(DBConfig)
        End If

    End Sub

    ''' <summary>
    ''' Clears the combo and fills it from tblDCList in a different database file than the schedule
    ''' table. A prompt is added first when any controller rows exist. Otherwise only
    ''' NoDomainControllerText is added, tagged -1.
    ''' </summary>
    Private Sub LoadDomainControllers(ByRef cboHostCombo As Object, ByVal strDomName As String)
        Dim recHosts As Object
        Dim DBHosts As Object
        Dim mblnAddFound As Boolean
        Dim index As Short

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        cboHostCombo.Items.Clear()

        mblnAddFound = False

        If ReportFunctions.OpenConnection(DBHosts, EVRENOManager60.Support.Common.CurrentPath("EVRENOMain.lst")) = True Then
            If ReportFunctions.OpenRecordSet(recHosts, "Select * from tblDCList where [Domain Name] = " & ReportFunctions.Quotes(strDomName),
                                   DBHosts, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockReadOnly, ReportConstants.CursorLocation.adUseServer, True) Then
                If recHosts.EOF = False Then
                    cboHostCombo.Items.Add(New VB6.ListBoxItem("=SELECT A DOMAIN CONTROLLER=", -1))
                    mblnAddFound = True
                Else
                    mblnAddFound = False
                    index = cboHostCombo.Items.Add(NoDomainControllerText)
                    VB6.Support.SetItemData(cboHostCombo, index, -1)
                End If

                ' Every controller name is tagged 0, so item data separates real entries from the
                ' placeholder at index 0.
                Do While Not recHosts.EOF
                    index = cboHostCombo.Items.Add(recHosts("DC Name").Value)
                    VB6.Support.SetItemData(cboHostCombo, index, 0)
                    recHosts.MoveNext()
                Loop
                ReportFunctions.CloseRecordset(recHosts, True)
            End If
            ReportFunctions.CloseConnection(DBHosts)
        End If

        ' Index 0 always holds either the prompt or the no-controller text, so the user starts on
        ' a non-selection.
        If cboHostCombo.Items.Count <> 0 Then
            cboHostCombo.SelectedItem = cboHostCombo.Items.Item(0)
        End If
        ' The combo is enabled only when at least one controller row was found. For a domain with
        ' no rows, the list has one item but mblnAddFound is False, so the combo is disabled and
        ' shown in the Control colour. If the connection fails, the list is empty and the combo is
        ' also disabled.
        cboHostCombo.Enabled = cboHostCombo.Items.count <> 0 And mblnAddFound
        cboHostCombo.BackColor = IIf(cboHostCombo.Enabled, System.Drawing.SystemColors.Window, System.Drawing.SystemColors.Control)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub

End Class
End Namespace
