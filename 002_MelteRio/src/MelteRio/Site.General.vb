' Copies directory objects listed in an enumeration database into a report table in a second Jet
' database. CollectSiteObjects reads the tblADEnum rows that match the target host and class,
' binds to each row's ADsPath with the given credentials, reads cn, canonicalName and description,
' and appends one report row per bound object. It depends on Site state set elsewhere: table name,
' domain, host and target host names, password, report name, the processing dialog and the cancel
' flag. Errors are handled inline: each risky call is followed by an Err check that logs and
' carries on.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic
Imports System
Imports System.DirectoryServices
Imports System.DirectoryServices.AccountManagement
Imports EVRENOManager60
Imports Microsoft.Win32
Imports ActiveDirectory

Namespace MelteRio
Partial Public Class Site

    Private Sub CollectSiteObjects(ByRef enumDbPath As String, ByRef reportDbPath As String, ByRef userName As String)
        ' Any failing statement is skipped instead of raising, so each step clears Err before a
        ' call and tests it right after. Each nested block runs only when the preceding Open left
        ' its object's state nonzero.
        On Error Resume Next

        Dim enumConnection, reportConnection, enumRecordset, reportRecordset As Object
        Dim adsObject As Object = Nothing
        Dim adsPath, description, canonicalName, objectName, sqlQuery As String
        Dim errorInfo As Object = Nothing

        enumConnection = Nothing
        enumRecordset = Nothing

        reportConnection = Nothing
        reportRecordset = Nothing

        enumConnection = CreateObject("ADODB.Connection")
        reportConnection = CreateObject("ADODB.Connection")

        objProcessingDlg.SetReportDescription("Collecting '" & GetReportName(_reportName) & "' report for '" & _domainName & "'")
        objProcessingDlg.EnableCancelButton(True)

        Err.Clear()
        reportConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & reportDbPath)
        If Err.Number Then DirectoryUtilities.WriteToLog(Err.Number, Err.Description, "Site", GetReportName(_reportName))
        Err.Clear()

        If (reportConnection.state) Then
            reportRecordset = CreateObject("ADODB.Recordset")

            ' The condition 1=2 matches no rows, so this opens an empty recordset on the report
            ' table that serves only as a target for AddNew.
            sqlQuery = "Select * from " & _tableName & " where 1=2"
            reportRecordset.Open(sqlQuery, reportConnection, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockPessimistic)
            If Err.Number Then DirectoryUtilities.WriteToLog(Err.Number, Err.Description, "Site", GetReportName(_reportName))
            Err.Clear()

            If (reportRecordset.state) Then
                enumConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & enumDbPath)
                If Err.Number Then DirectoryUtilities.WriteToLog(Err.Number, Err.Description, "Site", GetReportName(_reportName))
                Err.Clear()

                If (enumConnection.state) Then
                    enumRecordset = CreateObject("ADODB.Recordset")
                    ' Only enumeration rows for the current target host and class are read, and
                    ' both values pass through DirectoryUtilities.Quotes before going into the
                    ' SQL.
                    enumRecordset.Open("Select * from tblADEnum where [HostName] = " & DirectoryUtilities.Quotes(_targetHost) & " And [ClassName] = " & DirectoryUtilities.Quotes(_className), enumConnection, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockReadOnly)
                    If Err.Number Then DirectoryUtilities.WriteToLog(Err.Number, Err.Description, "Site", GetReportName(_reportName))
                    Err.Clear()

                    If (enumRecordset.state) Then
                        ' The loop ends at the last row or when _cancelRequested is set. Pending
                        ' input is pumped on each pass so the dialog's cancel button can set that
                        ' flag during a long run.
                        While Not _cancelRequested And Not enumRecordset.EOF
                            If DirectoryConstants.GetInputState() <> 0 Then
                                System.Windows.Forms.Application.DoEvents()
                            End If

                            adsPath = enumRecordset("adspath").Value

                            Err.Clear()

                            If (DirectoryUtilities.ADsOpenObject(adsPath, userName, _password, adsObject, errorInfo)) Then
                                objProcessingDlg.SetReportItemDescription("Processing: " & enumRecordset("Name").Value)

                                Err.Clear()

                                ' Loads the three attributes into the object's property cache in
                                ' one call. The Err.Clear after it keeps a failure here from being
                                ' read as a failure of the Get calls below.
                                adsObject.GetInfoEx(New Object() {"cn", "canonicalName", "description"}, 0)

                                Err.Clear()

                                ' The reset matters because under Resume Next a failing assignment
                                ' leaves the variable unchanged, so the previous object's name
                                ' would otherwise be written into this row.
                                objectName = String.Empty
                                objectName = Trim(adsObject.Get("cn"))
                                Err.Clear()

                                canonicalName = String.Empty
                                canonicalName = adsObject.Get("canonicalName")
                                ' If canonicalName cannot be read, the distinguishedName stored in
                                ' the enumeration row is used instead.
                                If (Err.Number) Then
                                    canonicalName = enumRecordset("distinguishedName").Value
                                End If
                                Err.Clear()

                                description = String.Empty
                                description = Trim(adsObject.Get("Description"))
                                Err.Clear()


                                '//// Add New Report Row
                                reportRecordset.AddNew()

                                reportRecordset("DomainName") = _domainName
                                reportRecordset("HostName") = _hostName
                                reportRecordset("TargetHostName") = _targetHost

                                reportRecordset("Domain Name") = _domainName
                                reportRecordset("Object Name") = objectName

                                reportRecordset("Fully qualified domain name of object") = canonicalName

                                reportRecordset("Description") = description
                                reportRecordset.Update()

                                ' A failure anywhere from AddNew through Update is logged and the
                                ' pending row is discarded, so the next AddNew starts from a clean
                                ' state.
                                If Err.Number Then
                                    DirectoryUtilities.WriteToLog(Err.Number, Err.Description, "Site", GetReportName(_reportName))
                                    reportRecordset.CancelUpdate()
                                End If

                                Err.Clear()

                            Else
                                ' On a bind failure, the code and text in errorInfo are recorded.
                                ' A critical code ends the whole loop; otherwise the next row is
                                ' tried.
                                DirectoryUtilities.SetErrorInfo(_errorSource, _hostName, _targetHost, _reportName, "Bind to: " & adsPath, errorInfo(0), errorInfo(1), "Site", GetReportName(_reportName))
                                If (DirectoryUtilities.IsCriticalErrorCode(errorInfo(0))) Then Exit While
                                If (Not IsNothing(errorInfo)) Then errorInfo = Nothing
                            End If
                            enumRecordset.MoveNext()
                        End While
                    End If
                End If

                reportRecordset.Close()

                If (enumRecordset.state) Then enumRecordset.Close()
            End If

            reportConnection.Close()

            If (enumConnection.state) Then enumConnection.Close()
        End If

        ' This second round of closes covers paths where an inner block was skipped. Calls on
        ' objects that are still Nothing fail silently under Resume Next.
        If (enumConnection.state) Then enumConnection.Close()
        If (enumRecordset.state) Then enumRecordset.Close()

        If (reportConnection.state) Then reportConnection.Close()
        If (reportRecordset.state) Then reportRecordset.Close()

        If (Not IsNothing(errorInfo)) Then errorInfo = Nothing

        adsObject = Nothing
        enumConnection = Nothing

        enumRecordset = Nothing
        reportConnection = Nothing

        reportRecordset = Nothing
        Exit Sub
ERR_HANDLER:
        MsgBox(Err.Description, MsgBoxStyle.OkOnly, "GetSiteGeneralProp - Error")
        Resume Next
    End Sub
End Class
End Namespace
