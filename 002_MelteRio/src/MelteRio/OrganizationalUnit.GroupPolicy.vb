' Reads the organizational units listed for the current host and class in an enumeration database,
' binds to each one through ADSI, and writes report rows describing its group policy links into a
' report table. The single method opens two Jet connections. It writes new rows through an empty,
' updatable recordset on the report table and reads through a forward-only recordset on tblADEnum.
' Each unit's gPLink and gPOptions values decide which rows are written. The loop stops at the end
' of the enumeration, when _isCancelled is set, or when a bind error is judged critical.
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
        ' Every failing late-bound call simply continues, so the code clears Err just before a
        ' step and checks Err.Number just after it to tell whether that step alone failed.
        On Error Resume Next
        Dim objOU As Object
        Dim l As Short
        Dim cn As Object = Nothing
        Dim rsEnum As Object = Nothing
        cn = Nothing
        objOU = Nothing
        Dim cnEnum As Object = Nothing
        Dim rsReport As Object = Nothing
        Dim adsPath As String
        Dim OUName As String
        Dim canonicalName As String
        Dim gpoName As String
        Dim gpoPath As String
        Dim optDisabledGPOLink As String
        Dim optNoOverrideGPOLink As String
        Dim optGPOLinks As String
        Dim optBlockPolicyInheritance As String
        Dim varGpLink As Object
        Dim arrGpLinks As Object = Nothing
        Dim errorInfo As Object = Nothing
        ' cnEnum is the Connection to the enumDbPath database. cn is the Connection to the
        ' reportDbPath report database.
        cnEnum = CreateObject("ADODB.Connection")
        cn = CreateObject("ADODB.Connection")
        objProcessingDlg.SetReportDescription("Collecting '" & GetReportTitle(_reportName) & "' report for '" & _domainName & "'")
        objProcessingDlg.EnableCancelButton(True)
        cn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & reportDbPath)
        If cn.state Then
            rsReport = CreateObject("ADODB.Recordset")
            ' The condition 1=2 matches no rows, so the recordset carries only the table's columns
            ' and serves purely as a target for AddNew.
            Dim SQL = "Select * from " & _tableName & " where 1=2"
            rsReport.Open(SQL, cn, DirectoryConstants.CursorType.adOpenDynamic, DirectoryConstants.LockType.adLockOptimistic)
            If rsReport.state Then
                cnEnum.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & enumDbPath)
                If cnEnum.state Then
                    rsEnum = CreateObject("ADODB.Recordset")
                    ' Only rows for this host and class are read, each one once, so a
                    ' forward-only, read-only cursor is enough.
                    rsEnum.Open("Select * from tblADEnum where [HostName] = " & AdHelper.Quotes(_hostName) & " And [ClassName] = " & AdHelper.Quotes(_className), cnEnum, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockReadOnly)
                    If rsEnum.state Then
                        Do While Not _isCancelled And Not rsEnum.EOF
                            ' Pumps window messages only when input is pending, which keeps the
                            ' processing dialog and its cancel button responsive during a long
                            ' scan.
                            If AdsConstants.GetInputState() <> 0 Then System.Windows.Forms.Application.DoEvents()
                            adsPath = rsEnum("adspath").Value
                            Err.Clear()
                            ' On failure errorInfo is filled, and the Else branch below reads
                            ' errorInfo(0) and errorInfo(1) from it.
                            If AdHelper.ADsOpenObject(adsPath, userName, _password, objOU, errorInfo) Then
                                objProcessingDlg.SetReportItemDescription("Processing: " & rsEnum("Name").Value)
                                Err.Clear()
                                ' Loads ou and canonicalName into the property cache before they
                                ' are read below.
                                objOU.GetInfoEx(New Object() {"ou", "canonicalName"}, 0)
                                Err.Clear()
                                OUName = String.Empty
                                OUName = objOU.OU
                                Err.Clear()
                                canonicalName = String.Empty
                                canonicalName = objOU.Get("canonicalName")
                                ' If canonicalName cannot be read, the distinguishedName stored in
                                ' the enumeration row is reported instead.
                                If Err.Number Then canonicalName = rsEnum("distinguishedName").Value
                                Err.Clear()
                                optBlockPolicyInheritance = String.Empty
                                varGpLink = Nothing
                                varGpLink = objOU.gplink
                                If Not IsNothing(varGpLink) Then arrGpLinks = Split(CStr(varGpLink), "]")
                                Dim gpOptions As Short = 0
                                ' If reading gPOptions fails, the skipped assignment leaves it at
                                ' 0. Only the value 1 reports Block Policy Inheritance as True.
                                gpOptions = objOU.gPOptions
                                If gpOptions = 1 Then
                                    optBlockPolicyInheritance = "True"
                                Else
                                    optBlockPolicyInheritance = "False"
                                End If
                                ' An organizational unit with no gPLink still gets exactly one
                                ' row, with its link columns left null.
                                If IsNothing(varGpLink) Then
                                    Err.Clear()
                                    rsReport.AddNew()
                                    rsReport("DomainName") = _domainName
                                    rsReport("HostName") = _hostName
                                    rsReport("Object Name") = OUName
                                    rsReport("Fully qualified domain name of object") = canonicalName
                                    rsReport("No Override") = Nothing
                                    rsReport("Disabled") = Nothing
                                    rsReport("Group Policy Object Links") = Nothing
                                    rsReport("Block Policy Inheritance") = optBlockPolicyInheritance
                                    rsReport.Update()
                                    ' A failed Update is logged and cancelled, so the pending row
                                    ' does not linger into the next AddNew.
                                    If Err.Number Then
                                        AdHelper.WriteToLog(Err.Number, Err.Description, "OrganizationalUnit", GetReportTitle(_reportName))
                                        rsReport.CancelUpdate()
                                    End If
                                    Err.Clear()
                                Else
                                    ' l runs from UBound down to LBound+1 and the loop reads
                                    ' element l-1, which skips the trailing empty element and
                                    ' writes links in reverse order. With three elements, l=2
                                    ' reads index 1 and l=1 reads index 0.
                                    For l = UBound(arrGpLinks) To LBound(arrGpLinks) + 1 Step -1
                                        Err.Clear()
                                        gpoName = String.Empty
                                        optNoOverrideGPOLink = String.Empty
                                        optDisabledGPOLink = String.Empty
                                        optGPOLinks = String.Empty
                                        ' Each entry splits on ";" into the bracketed path in
                                        ' arrItem(0) and the numeric link option in arrItem(1).
                                        Dim arrItem As Object = Split(CStr(arrGpLinks(l - 1)), ";")
                                        gpoName = Mid(CStr(arrItem(0)), 9)
                                        gpoPath = "LDAP://" & _hostName & "/" & Mid(CStr(arrItem(0)), 9)
                                        ' On success, optGPOLinks holds the value written to the
                                        ' Group Policy Object Links column.
                                        If AdHelper.GetGPOName(gpoPath, gpoName, userName, _password, optGPOLinks, errorInfo) Then
                                            ' Option 1 marks the link Disabled, 2 marks it No
                                            ' Override, and 3 sets both. Any other value leaves
                                            ' both columns as empty strings.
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
                                            rsReport.AddNew()
                                            rsReport("DomainName") = _domainName
                                            rsReport("HostName") = _hostName
                                            rsReport("Object Name") = OUName
                                            rsReport("Fully qualified domain name of object") = canonicalName
                                            rsReport("Block Policy Inheritance") = optBlockPolicyInheritance
                                            rsReport("Group Policy Object Links") = optGPOLinks
                                            rsReport("No Override") = optNoOverrideGPOLink
                                            rsReport("Disabled") = optDisabledGPOLink
                                            rsReport.Update()
                                            If Err.Number Then
                                                AdHelper.WriteToLog(Err.Number, Err.Description, "OrganizationalUnit", GetReportTitle(_reportName))
                                                rsReport.CancelUpdate()
                                            End If
                                            Err.Clear()
                                            arrItem = Nothing
                                        Else
                                            ' A failed link lookup is reported against the
                                            ' organizational unit's adsPath, and processing moves
                                            ' on to the next link.
                                            AdHelper.SetErrorInfo(_componentName, _hostName, _hostName, _reportName, "Bind to: " & adsPath, errorInfo(0), errorInfo(1), "OrganizationalUnit", GetReportTitle(_reportName))
                                            If Not IsNothing(errorInfo) Then errorInfo = Nothing
                                        End If
                                    Next
                                End If
                            Else
                                AdHelper.SetErrorInfo(_componentName, _hostName, _hostName, _reportName, "Bind to: " & adsPath, errorInfo(0), errorInfo(1), "OrganizationalUnit", GetReportTitle(_reportName))
                                ' A critical bind error ends the whole scan, and the remaining
                                ' organizational units are not visited.
                                If AdHelper.IsCriticalErrorCode(errorInfo(0)) Then Exit Do
                                If Not IsNothing(errorInfo) Then errorInfo = Nothing
                            End If
                            rsEnum.MoveNext()
                        Loop
                    End If
                End If
                ' Normal close path. The checks that follow repeat the closes for paths where an
                ' inner block never ran.
                rsReport.Close()
                If rsEnum.state Then rsEnum.Close()
            End If
            cn.Close()
            If cnEnum.state Then cnEnum.Close()
        End If
        ' These checks can touch objects that were never created, for example rsEnum when the
        ' enumeration database failed to open. Any resulting error is passed over by On Error
        ' Resume Next.
        If cnEnum.state Then cnEnum.Close()
        If rsEnum.state Then rsEnum.Close()
        If cn.state Then cn.Close()
        If rsReport.state Then rsReport.Close()
        If Not IsNothing(errorInfo) Then errorInfo = Nothing
        ' Drops the COM references so the connections and recordsets can be released.
        objOU = Nothing
        cn = Nothing
        rsEnum = Nothing
        cnEnum = Nothing
        rsReport = Nothing
    End Sub

End Class
End Namespace
