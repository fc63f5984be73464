Option Strict Off
Option Explicit On
Imports MelteRio.ActiveDirectory
Imports VB = Microsoft.VisualBasic
Imports System.DirectoryServices
Namespace MelteRio
Partial Public Class OrganizationalUnit
#Region "Private variables"
	'Declaration of private variables
#End Region

    Private Sub ExportGroupPolicyLinks(ByRef enumDbPath As String, ByRef reportDbPath As String, ByRef userName As String)
        ' With On Error Resume Next every failing call just moves on, so each step clears Err
        ' first and checks Err.Number right after the call it guards.
        On Error Resume Next
        Dim bd As Object
        Dim l As Short
        Dim cn As Object = Nothing
        Dim TopOU As Object = Nothing
        cn = Nothing
        bd = Nothing
        Dim rs As Object = Nothing
        Dim syncRs As Object = Nothing
        Dim namingContext As String
        Dim OUName As String
        Dim DomName As String
        Dim gpoName As String
        Dim flags As String
        Dim optDisabledGPOLink As String
        Dim optNoOverrideGPOLink As String
        Dim optGPOLinks As String
        Dim optBlockPolicyInheritance As String
        Dim x As Object
        Dim arrGpLinks As Object = Nothing
        Dim aExtended As Object = Nothing
        ' Despite its name, rs is a Connection to the enumDbPath database. cn is the Connection to the
        ' reportDbPath report database.
        rs = CreateObject("ADODB.Connection")
        cn = CreateObject("ADODB.Connection")
        objProcessingDlg.SetReportDescription("Collecting '" & GetReportTitle(_reportName) & "' report for '" & _domainName & "'")
        objProcessingDlg.EnableCancelButton(True)
        cn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & reportDbPath)
        If cn.state Then
            syncRs = CreateObject("ADODB.Recordset")
            ' "where 1=2" returns no rows. It only opens the report table's columns for AddNew,
            ' using a dynamic cursor (2) with optimistic locking (3).
            Dim SQL = "Select * from " & _tableName & " where 1=2"
            syncRs.Open(SQL, cn, DirectoryConstants.CursorType.adOpenDynamic, DirectoryConstants.LockType.adLockOptimistic)
            If syncRs.state Then
                rs.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & enumDbPath)
                If rs.state Then
                    TopOU = CreateObject("ADODB.Recordset")
                    ' Forward-only (0), read-only (1) cursor over this host's rows of the chosen
                    ' class.
                    TopOU.Open("Select * from tblADEnum where [HostName] = " & AdHelper.Quotes(_hostName) & " And [ClassName] = " & AdHelper.Quotes(_className), rs, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockReadOnly)
                    If TopOU.state Then
                        Do While Not _isCancelled And Not TopOU.EOF
                            ' Pending input is pumped so the dialog stays responsive and Cancel
                            ' can set _isCancelled.
                            If AdsConstants.GetInputState() <> 0 Then System.Windows.Forms.Application.DoEvents()
                            namingContext = TopOU("adspath").Value
                            Err.Clear()
                            If AdHelper.ADsOpenObject(namingContext, userName, _password, bd, aExtended) Then
                                objProcessingDlg.SetReportItemDescription("Processing: " & TopOU("Name").Value)
                                Err.Clear()
                                ' Loads ou and canonicalName into the property cache before they
                                ' are read below.
                                bd.GetInfoEx(New Object() {"ou", "canonicalName"}, 0)
                                Err.Clear()
                                OUName = String.Empty
                                OUName = bd.OU
                                Err.Clear()
                                DomName = String.Empty
                                DomName = bd.Get("canonicalName")
                                ' If canonicalName can't be read, the distinguished name stored in
                                ' the enumeration table is used.
                                If Err.Number Then DomName = TopOU("distinguishedName").Value
                                Err.Clear()
                                optBlockPolicyInheritance = String.Empty
                                x = Nothing
                                x = bd.gplink
                                If Not IsNothing(x) Then arrGpLinks = Split(CStr(x), "]")
                                Dim gpOptions As Short = 0
                                gpOptions = bd.gPOptions
                                ' Only a gPOptions value of exactly 1 is reported as blocked
                                ' inheritance.
                                If gpOptions = 1 Then
                                    optBlockPolicyInheritance = "True"
                                Else
                                    optBlockPolicyInheritance = "False"
                                End If
                                ' A unit with no gPLink still gets one row, with the three link
                                ' columns left empty.
                                If IsNothing(x) Then
                                    Err.Clear()
                                    syncRs.AddNew()
                                    syncRs("DomainName") = _domainName
                                    syncRs("HostName") = _hostName
                                    syncRs("Object Name") = OUName
                                    syncRs("Fully qualified domain name of object") = DomName
                                    syncRs("No Override") = Nothing
                                    syncRs("Disabled") = Nothing
                                    syncRs("Group Policy Object Links") = Nothing
                                    syncRs("Block Policy Inheritance") = optBlockPolicyInheritance
                                    syncRs.Update()
                                    If Err.Number Then
                                        AdHelper.WriteToLog(Err.Number, Err.Description, "OrganizationalUnit", GetReportTitle(_reportName))
                                        ' A row that failed Update is cancelled so the pending
                                        ' edit is not carried into the next AddNew.
                                        syncRs.CancelUpdate()
                                    End If
                                    Err.Clear()
                                Else
                                    ' Going from UBound down to LBound + 1 and reading item l - 1
                                    ' visits the gPLink entries last to first and skips the empty
                                    ' element after the final "]". For "[A;0][B;2]" the split
                                    ' gives three elements, and the loop reads "[B;2" and then
                                    ' "[A;0".
                                    For l = UBound(arrGpLinks) To LBound(arrGpLinks) + 1 Step -1
                                        Err.Clear()
                                        gpoName = String.Empty
                                        optNoOverrideGPOLink = String.Empty
                                        optDisabledGPOLink = String.Empty
                                        optGPOLinks = String.Empty
                                        Dim arrItem As Object = Split(CStr(arrGpLinks(l - 1)), ";")
                                        gpoName = Mid(CStr(arrItem(0)), 9)
                                        flags = "LDAP://" & _hostName & "/" & Mid(CStr(arrItem(0)), 9)
                                        If AdHelper.GetGPOName(flags, gpoName, userName, _password, optGPOLinks, aExtended) Then
                                            ' The link option after ";" sets the flags: 1 means
                                            ' disabled, 2 means no override, and 3 means both. Any
                                            ' other value leaves both columns as empty strings.
                                            Select Case arrItem(1)
                                                Case 0
                                                    optNoOverrideGPOLink = "False"
                                                    optDisabledGPOLink = "False"
                                                Case 1
                                                    optNoOverrideGPOLink = "False"
                                                    optDisabledGPOLink = "True"
                                                Case 2
                                                    optNoOverrideGPOLink = "True"
                                                    optDisabledGPOLink = "False"
                                                Case 3
                                                    optNoOverrideGPOLink = "True"
                                                    optDisabledGPOLink = "True"
                                            End Select
                                            Err.Clear()
                                            syncRs.AddNew()
                                            syncRs("DomainName") = _domainName
                                            syncRs("HostName") = _hostName
                                            syncRs("Object Name") = OUName
                                            syncRs("Fully qualified domain name of object") = DomName
                                            syncRs("Block Policy Inheritance") = optBlockPolicyInheritance
                                            syncRs("Group Policy Object Links") = optGPOLinks
                                            syncRs("No Override") = optNoOverrideGPOLink
                                            syncRs("Disabled") = optDisabledGPOLink
                                            syncRs.Update()
                                            If Err.Number Then
                                                AdHelper.WriteToLog(Err.Number, Err.Description, "OrganizationalUnit", GetReportTitle(_reportName))
                                                syncRs.CancelUpdate()
                                            End If
                                            Err.Clear()
                                            arrItem = Nothing
                                        Else
                                            AdHelper.SetErrorInfo(_componentName, _hostName, _hostName, _reportName, "Bind to: " & namingContext, aExtended(0), aExtended(1), "OrganizationalUnit", GetReportTitle(_reportName))
                                            If Not IsNothing(aExtended) Then aExtended = Nothing
                                        End If
                                    Next
                                End If
                            Else
                                AdHelper.SetErrorInfo(_componentName, _hostName, _hostName, _reportName, "Bind to: " & namingContext, aExtended(0), aExtended(1), "OrganizationalUnit", GetReportTitle(_reportName))
                                ' A critical bind error stops the whole scan. Any other error is
                                ' logged and the scan goes on to the next unit.
                                If AdHelper.IsCriticalErrorCode(aExtended(0)) Then Exit Do
                                If Not IsNothing(aExtended) Then aExtended = Nothing
                            End If
                            TopOU.MoveNext()
                        Loop
                    End If
                End If
                syncRs.Close()
                If TopOU.state Then TopOU.Close()
            End If
            cn.Close()
            If rs.state Then rs.Close()
        End If
        ' Closes again whatever the nested exits above left open.
        If rs.state Then rs.Close()
        If TopOU.state Then TopOU.Close()
        If cn.state Then cn.Close()
        If syncRs.state Then syncRs.Close()
        If Not IsNothing(aExtended) Then aExtended = Nothing
        bd = Nothing
        cn = Nothing
        TopOU = Nothing
        rs = Nothing
        syncRs = Nothing
    End Sub

End Class
End Namespace
