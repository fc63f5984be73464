' Collects Group Policy Object report data for a domain in two ways. One routine reads the
' distinguished names of policy objects enumerated for the target host and class from the host
' database's tblADEnum table. It binds each one through GpoProvider and appends its display name,
' canonical domain, domain and description as a new row in the report table named by _tableName,
' logging per-object failures and moving on. The other hands the whole job to an external COM
' component, passing it the connection settings and the progress dialog's window handles. Both
' update objProcessingDlg, and the first stops early once _cancelled is set.
Imports System.Windows.Forms

Namespace MelteRio
Partial Public Class GroupPolicyObject


    ''' <summary>
    ''' The four database objects are opened in nested order, and a failed open skips straight to
    ''' the shared cleanup at PROC_EXIT.
    ''' </summary>
    Private Sub GetGpoComment(ByRef pHostConnectionPath As String, ByRef pConnectionPath As String, ByRef pUserName As String)


        Dim objHostADConnection As Object = Nothing
        Dim objReportConnection As Object
        Dim recHostADEnum As Object = Nothing
        Dim rsReportData As Object = Nothing
        Dim strMessage As String
        Dim nErrorCode As Integer
        Dim strDistinguishedName As String
        Dim gpfResult As Object
        Dim strDomainName As String
        Dim strGPODomainName As String
        Dim strDescription As String
        Dim strObjectDomainName As String
        Dim strSQL As String

        Dim CanonicalName As Object
        CanonicalName = Nothing

        Dim on_strObjectName As String

        ' Under Resume Next a failed call does not stop the loop, so Err is cleared before each
        ' step whose outcome is later checked.
        On Error Resume Next

        objReportConnection = Nothing

        objProcessingDlg.SetReportDescription("Collecting '" & GetReportName(_reportId) & "' report for '" & _domainName & "'")
        objProcessingDlg.EnableCancelButton(True)

        If AdHelper.OpenConnection(objReportConnection, pConnectionPath) = True Then

            ' The condition 1=2 matches no rows, so this opens an empty, updatable recordset that
            ' only supplies the table's columns for AddNew.
            strSQL = "SELECT * FROM " & _tableName & " WHERE 1=2"
            If AdHelper.OpenRecordSet(rsReportData, strSQL, objReportConnection, AdsConstants.CursorType.adOpenForwardOnly, AdsConstants.LockType.adLockOptimistic, AdsConstants.CursorLocation.adUseServer) = True Then

                If AdHelper.OpenConnection(objHostADConnection, pHostConnectionPath) = True Then

                    ' Rows are limited to the current target host, class name and enumerator ID 2,
                    ' and the ID literal is concatenated without quoting.
                    If AdHelper.OpenRecordSet(recHostADEnum, "SELECT * FROM [tblADEnum]" _
                           & " WHERE [HostName] = " & AdHelper.Quotes(_targetHost) _
                           & " And [ClassName] = " & AdHelper.Quotes(_className) _
                           & " AND [Enumerator ID] = " & 2, objHostADConnection, AdsConstants.CursorType.adOpenForwardOnly, AdsConstants.LockType.adLockReadOnly, AdsConstants.CursorLocation.adUseServer) = True Then

                        ' The cancel flag is tested once per row, so cancelling takes effect only
                        ' after the current object has been written.
                        Do While Not _cancelled And Not recHostADEnum.EOF

                            ' Pumps the message queue only when input is pending, so the dialog's
                            ' cancel button can respond without slowing every iteration.
                            If AdsConstants.GetInputState() <> 0 Then Application.DoEvents()

                            strDistinguishedName = recHostADEnum("DistinguishedName").Value
                            ' Clearing here means Err.Number below reflects only GetGPO, not an
                            ' error left over from the previous row.
                            Err.Clear()
                            gpfResult = GpoProvider.GetGPO(strDistinguishedName)

                            If Err.Number = 0 Then

                                If Not (gpfResult Is Nothing) Then

                                    ' Each field is reset to an empty string before its read. If a
                                    ' property read fails under Resume Next, the row gets an empty
                                    ' value instead of the previous object's.
                                    on_strObjectName = ""
                                    on_strObjectName = gpfResult.DisplayName
                                    objProcessingDlg.SetReportItemDescription("Processing: " & on_strObjectName)

                                    strObjectDomainName = ""

                                    strDomainName = ""
                                    strDomainName = gpfResult.Path

                                    AdHelper.GetCanonicalName(strDomainName, _targetHost, pUserName, _password, strObjectDomainName, CanonicalName)
                                    If Not (IsNothing(CanonicalName) = True) Then

                                        ' A non-Nothing CanonicalName is logged by its first two
                                        ' elements and then reset, so the same check does not fire
                                        ' again for the next object.
                                        AdHelper.WriteToLog(CanonicalName(0), CanonicalName(1), "GroupPolicyObject", "GetGPOGeneralProperties-CanonicalName")

                                        CanonicalName = Nothing

                                    End If

                                    strGPODomainName = ""
                                    strGPODomainName = gpfResult.DomainName

                                    ' Errors from the property reads are discarded, so the check
                                    ' after Update sees only failures from writing the row.
                                    Err.Clear()

                                    strDescription = ""
                                    strDescription = gpfResult.Description
                                    Err.Clear()

                                    rsReportData.AddNew()
                                    rsReportData("DomainName") = _domainName
                                    rsReportData("HostName") = _hostName
                                    rsReportData("TargetHostName") = _targetHost
                                    rsReportData("Domain Name") = _domainName
                                    rsReportData("Object Name") = on_strObjectName
                                    rsReportData("Unique ID") = strDistinguishedName
                                    rsReportData("Fully qualified domain name of object") = strObjectDomainName
                                    rsReportData("Domain") = strGPODomainName
                                    rsReportData("Comment") = strDescription
                                    rsReportData.Update()

                                    ' On a failed write the pending row is cancelled and the loop
                                    ' goes on to the next object.
                                    If Err.Number <> 0 Then

                                        AdHelper.WriteToLog(Err.Number, Err.Description, "GroupPolicyObject", GetReportName(_reportId))
                                        rsReportData.CancelUpdate()

                                    End If

                                End If

                            Else

                                ' Bind failures are recorded through SetErrorInfo with the
                                ' distinguished name, and no row is added for that object.
                                nErrorCode = Err.Number
                                strMessage = AdHelper.GetErrorMessage(nErrorCode, "Group Policy Object")
                                AdHelper.SetErrorInfo(ErrorContext, _hostName, _targetHost, _reportId, "Bind to GPO: " & strDistinguishedName, nErrorCode, strMessage, "GroupPolicyObject", GetReportName(_reportId))

                                If Not (IsNothing(CanonicalName) = True) Then

                                    CanonicalName = Nothing

                                End If

                            End If

                            gpfResult = Nothing
                            ' MoveNext runs on both the success and failure paths, so a bad object
                            ' never stalls the loop.
                            recHostADEnum.MoveNext()

                        Loop

                    End If

                End If

            End If

        End If

' Reached after the loop ends or when any open fails, and the recordsets are closed before the
' connections they use.
PROC_EXIT:
        AdHelper.CloseRecordset(rsReportData, True)
        AdHelper.CloseRecordset(recHostADEnum, True)

        AdHelper.CloseConnection(objReportConnection)
        AdHelper.CloseConnection(objHostADConnection)

        gpfResult = Nothing

        If Not (IsNothing(CanonicalName) = True) Then

            CanonicalName = Nothing

        End If

        Exit Sub

        AdHelper.WriteToLog(Err.Number, Err.Description, "GroupPolicyObject", "GetGPOComment")
        Resume PROC_EXIT

    End Sub
    Private Sub GetGpoDeletedObjects(ByVal pReportDBName As String, ByVal pUserName As String)


        Dim lngCancelDialogHWND As Integer
        Dim lngCancelButtonHWND As Integer
        Dim lngReportNameIndicatorHWND As Integer
        Dim lngReportItemIndicatorHWND As Integer
        Dim objADInfo As Object

        ' Any failure, including creation of the component, is logged and then resumes at
        ' PROC_EXIT, so the object reference is released.
        On Error GoTo PROC_ERR
        ' The four handles are passed to the component along with host, domain, credentials,
        ' report ID, class and report database, so it works against the same progress dialog.
        lngCancelDialogHWND = objProcessingDlg.GetCancelDialogHWND()
        lngCancelButtonHWND = objProcessingDlg.GetCancelButtonHWND()
        lngReportNameIndicatorHWND = objProcessingDlg.GetReportNameIndicatorHWND()
        lngReportItemIndicatorHWND = objProcessingDlg.GetReportItemIndicatorHWND()

        objADInfo = CreateObject("EVRENO60Support.ADInfo")
        objADInfo.ErrorLogFileName = ErrorLogPath
        objADInfo.GetADGroupPolicyObjectInfo(_hostName, _domainName, _connectAsUser, _password, _reportId, _className, _reportDbName, lngCancelDialogHWND, lngReportNameIndicatorHWND, lngReportItemIndicatorHWND, lngCancelButtonHWND)

PROC_EXIT:
        objADInfo = Nothing
        Exit Sub

PROC_ERR:
        AdHelper.WriteToLog(Err.Number, Err.Description, "GroupPolicyObject", "GetGPODeletedObjects")
        Resume PROC_EXIT

    End Sub
End Class
End Namespace
