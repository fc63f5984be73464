' Exports, for one directory class on one target host, each enumerated object's identity and
' resultant password settings object (PSO) into a report table. Four opens are nested: the report
' database, an empty recordset on _tableName, the enumeration database, then a query on tblADEnum.
' The loop runs only when all four succeed. Each row is bound through ADSI, and its
' msDS-ResultantPSO value is used to bind the PSO itself and read its name, precedence and
' description before one row is added. Errors are detected by clearing Err and testing Err.Number
' after each step.
Imports System.Windows.Forms.Application
Imports MelteRio.ActiveDirectory

Namespace MelteRio
Partial Public Class User

#Region " Member variables "

    'form variables
    'Table specific variables

#End Region

#Region " Class specific methods/functions"

    ' Enumerate records
    Private Sub ExportEffectivePso(ByRef enumConnectionString As String, ByRef reportConnectionString As String, ByRef bindAccount As String)

        ' With this in force, a failing Get or database call moves on to the next statement
        ' instead of aborting the export. That is why the code clears Err before each read and
        ' checks Err.Number after it.
        On Error Resume Next

        Dim vADsPath As Object
        Dim vtntObjectGUID As Byte()
        Dim vtntObjectSID As Byte()
        Dim conLocalConnection As Object
        Dim rsLocalRecordset As Object
        Dim strSQL As String
        Dim rsADOQuery As Object
        Dim conADOConnection As Object
        Dim strADsPath As String
        Dim strName As String
        Dim strGUID As String
        Dim strSID As String
        Dim strCanName As String
        Dim strPSO As String
        Dim strPSOName As String
        Dim intPSOPrec As Integer
        Dim strPSODesc As String
        Dim objPSO As Object
        Dim strPSOPath As String
        Dim vntError As Object

        ' Starting from Nothing lets the cleanup block at the end run the same way whether or not
        ' the opens succeed.
        conLocalConnection = Nothing
        rsLocalRecordset = Nothing

        Call objProcessingDlg.SetReportDescription("Collecting '" & _
                                                    GetReportCategory(_reportName) & _
                                                    "' report for '" & _
                                                    _domainName & _
                                                    "'")

        Call objProcessingDlg.EnableCancelButton(True)

        'open connection and retrieve recordset
        If AdHelper.OpenConnection(conLocalConnection, reportConnectionString) Then

            ' The condition 1=2 is never true, so the recordset has the table's columns and no
            ' rows. It serves only as the target for AddNew, which is why it uses a dynamic,
            ' optimistic, server-side cursor.
            strSQL = "Select * from " & _tableName & " where 1=2"

            If AdHelper.OpenRecordSet(rsLocalRecordset, _
                            strSQL, _
                            conLocalConnection, _
                            AdsConstants.CursorType.adOpenDynamic, _
                            AdsConstants.LockType.adLockOptimistic, _
                            AdsConstants.CursorLocation.adUseServer) Then

                If AdHelper.OpenConnection(conADOConnection, enumConnectionString) Then

                    ' Only enumerated rows for the current target host and class are read. Both
                    ' values pass through AdHelper.Quotes before being placed in the SQL.
                    strSQL = "Select * from tblADEnum where " & _
                        "[HostName] = " & AdHelper.Quotes(_targetHostName) & " And " & _
                        "[ClassName] = " & AdHelper.Quotes(_className)

                    ' The rows are walked once, front to back, so a forward-only, read-only cursor
                    ' is enough.
                    If AdHelper.OpenRecordSet(rsADOQuery, _
                                    strSQL, _
                                    conADOConnection, _
                                    AdsConstants.CursorType.adOpenForwardOnly, _
                                    AdsConstants.LockType.adLockReadOnly, _
                                    AdsConstants.CursorLocation.adUseServer) Then

                        ' _stopRequested is checked before each row, so a stop takes effect
                        ' between objects and never midway through writing one.
                        While (Not _stopRequested) And (Not rsADOQuery.EOF)

                            ' Pending messages are pumped only when input is waiting, which keeps
                            ' the progress dialog responsive without calling DoEvents on every
                            ' row.
                            If AdsConstants.GetInputState() <> 0 Then
                                DoEvents()
                            End If

                            strADsPath = _
                                rsADOQuery("adspath").Value

                            ' Clears any error left over from the previous iteration before this
                            ' object is bound.
                            Call Err.Clear()

                            'Open the COM object
                            If AdHelper.ADsOpenObject(strADsPath, _
                                    bindAccount, _
                                    _password, _
                                    vADsPath, _
                                    vntError) Then

                                Call objProcessingDlg.SetReportItemDescription("Processing: " & rsADOQuery("Name").Value)

                                ' GetInfoEx loads just these five attributes into the object's
                                ' property cache for the Get calls below. If it fails, the error
                                ' is swallowed and each Get reports its own failure.
                                Call Err.Clear()

                                ' only want to retrieve certain attributes
                                vADsPath.GetInfoEx(New Object() _
                                            {"cn", _
                                            "objectGUID", _
                                            "objectSID", _
                                            "canonicalName", _
                                            "msDS-ResultantPSO"}, _
                                            0)

                                ' Get the name
                                Call Err.Clear()
                                ' A failed assignment under Resume Next keeps the old value.
                                ' Resetting first means this object never inherits the previous
                                ' object's name.
                                strName = String.Empty
                                strName = _
                                    Trim(vADsPath.Get("cn"))

                                'This should not be empty anyway
                                If AdHelper.ISEmpty(strName) Then
                                    'In case Get("cn") didnt actually return a valid name
                                    Call Err.Clear()
                                    ' Falls back to the object's Name property when cn came back
                                    ' blank or unreadable.
                                    strName = vADsPath.name
                                End If

                                'Collect GUID.  Note that many other classes populate the GUID from
                                'rsADOQuery above rather than here but this is not available for
                                'all classes.
                                Call Err.Clear()
                                strGUID = String.Empty
                                ' Err.Number stays 0 only if objectGUID could be read. In that
                                ' case GetStringGUID fills strGUID by reference; otherwise strGUID
                                ' stays empty.
                                vtntObjectGUID = vADsPath.Get("objectGUID")

                                If Err.Number = 0 Then
                                    Call AdHelper.GetStringGUID(vtntObjectGUID, _
                                                        strGUID)

                                    If Not IsNothing(vtntObjectGUID) Then
                                        vtntObjectGUID = Nothing
                                    End If
                                End If

                                ' Get the SID.
                                Call Err.Clear()
                                strSID = String.Empty
                                ' Same pattern as the GUID: strSID is filled only when objectSID
                                ' was read without error.
                                vtntObjectSID = vADsPath.Get("objectSID")

                                If Err.Number = 0 Then
                                    AdHelper.GetStringSID(vtntObjectSID, _
                                                        strSID)

                                    If Not IsNothing(vtntObjectSID) Then
                                        vtntObjectSID = Nothing
                                    End If
                                End If

                                ' Get the canonical name.
                                Call Err.Clear()
                                strCanName = String.Empty
                                strCanName = vADsPath.Get("canonicalName")

                                ' When canonicalName is unavailable, the column receives the
                                ' distinguishedName taken from the enumeration row instead.
                                If Err.Number <> 0 Then
                                    'If we couldnt get the canonical name then use the distinguished name
                                    strCanName = rsADOQuery("distinguishedName").Value
                                End If

                                ' Get the PSO
                                Call Err.Clear()
                                strPSO = String.Empty
                                ' This holds the distinguished name of the PSO that applies to the
                                ' object. If it cannot be read, the PSO columns keep the blank and
                                ' zero defaults set just below.
                                strPSO = vADsPath.Get("msDS-ResultantPSO")

                                ' These are reset for every object so a row never shows the
                                ' previous object's PSO details.
                                strPSOName = String.Empty
                                intPSOPrec = 0
                                strPSODesc = String.Empty

                                If Err.Number = 0 Then

                                    strPSOPath = "LDAP://" & _
                                                _targetHostName & _
                                                "/" & _
                                                strPSO

                                    ' The PSO is bound with the Account member and the same
                                    ' password, not with the bindAccount argument used for the
                                    ' object itself.
                                    If AdHelper.ADsOpenObject(strPSOPath, _
                                                Account, _
                                                _password, _
                                                objPSO, _
                                                vntError) Then

                                        Call objPSO.GetInfoEx(New Object() _
                                            {"cn", _
                                            "Description", _
                                            "msds-PasswordSettingsPrecedence"}, _
                                            0)

                                        ' Each PSO attribute is cleared and read separately, so
                                        ' one missing value leaves only its own field at the
                                        ' default.
                                        Call Err.Clear()
                                        strPSOName = String.Empty
                                        strPSOName = objPSO.Get("cn")

                                        Call Err.Clear()
                                        intPSOPrec = 0
                                        intPSOPrec = objPSO.Get("msds-PasswordSettingsPrecedence")

                                        Call Err.Clear()
                                        strPSODesc = String.Empty
                                        strPSODesc = objPSO.Get("Description")

                                    Else

                                        ' Records the failed PSO bind with its path, using the two
                                        ' elements of vntError that ADsOpenObject filled in.
                                        Call AdHelper.SetErrorInfo(_errorSource, _
                                                        _hostName, _
                                                        _hostName, _
                                                        _reportName, _
                                                        "Bind to: " & strPSOPath, _
                                                        vntError(0), _
                                                        vntError(1), _
                                                        "User", _
                                                        GetReportCategory(_reportName))

                                        ' On a critical code, the loop is left at once: no row is
                                        ' written for this object and the remaining rows are
                                        ' skipped. The cleanup below still runs.
                                        If AdHelper.IsCriticalErrorCode(vntError(0)) Then
                                            'exit on critical error codes.
                                            'If this was simply a no such object then we would continue.
                                            Exit While
                                        End If
                                        ' After a non-critical failure, execution continues and
                                        ' the object is still written, with empty PSO columns.
                                        If Not IsNothing(vntError) Then
                                            vntError = Nothing
                                        End If
                                    End If
                                End If

                                ' Clearing here makes the check after Update reflect only the
                                ' insert steps.
                                Call Err.Clear()

                                ' Update database
                                rsLocalRecordset.AddNew()

                                rsLocalRecordset("DomainName") = _domainName
                                rsLocalRecordset("HostName") = _hostName
                                rsLocalRecordset("TargetHostName") = _targetHostName
                                rsLocalRecordset("Object Name") = strName
                                rsLocalRecordset("Object GUID") = strGUID
                                rsLocalRecordset("Object SID") = strSID
                                rsLocalRecordset("Fully qualified domain name of object") = strCanName

                                rsLocalRecordset("Resultant PSO") = strPSOName
                                ' Zero means no precedence was read, so the column is left
                                ' unassigned rather than set to 0.
                                If intPSOPrec <> 0 Then
                                    rsLocalRecordset("PSO Precedence") = intPSOPrec
                                End If
                                rsLocalRecordset("PSO Description") = strPSODesc

                                rsLocalRecordset.Update()

                                ' Any error from AddNew, a field assignment or Update is logged.
                                ' CancelUpdate then discards the pending row so the next AddNew
                                ' starts clean.
                                If Err.Number <> 0 Then
                                    Call AdHelper.WriteToLog(Err.Number, Err.Description, "User", GetReportCategory(_reportName))
                                    Call rsLocalRecordset.CancelUpdate()
                                End If

                            Else

                                ' When the object itself cannot be bound, the error is recorded
                                ' and no row is written for it.
                                Call AdHelper.SetErrorInfo(_errorSource, _
                                                _hostName, _
                                                _hostName, _
                                                _reportName, _
                                                "Bind to: " & strADsPath, _
                                                vntError(0), _
                                                vntError(1), _
                                                "User", _
                                                GetReportCategory(_reportName))

                                If AdHelper.IsCriticalErrorCode(vntError(0)) Then
                                    'exit on critical error codes.
                                    'If this was simply a no such object then we would continue.
                                    Exit While
                                End If
                                If Not IsNothing(vntError) Then
                                    vntError = Nothing
                                End If
                            End If

                            ' Reached after both a successful bind and a non-critical bind
                            ' failure. Only a critical exit skips it.
                            Call rsADOQuery.MoveNext()

                        End While
                    End If
                End If
            End If
        End If

        ' Runs on every path, including when an open failed or the loop exited early. Resources
        ' are closed in the reverse order of opening.
        Call AdHelper.CloseRecordset(rsADOQuery, True)
        Call AdHelper.CloseConnection(conADOConnection)
        Call AdHelper.CloseRecordset(rsLocalRecordset, True)
        Call AdHelper.CloseConnection(conLocalConnection)

        ' Drops the COM and array references so nothing from the last object is held after the
        ' method returns.
        If Not IsNothing(vntError) Then
            vntError = Nothing
        End If

        If Not IsNothing(vtntObjectGUID) Then
            vtntObjectGUID = Nothing
        End If

        If Not IsNothing(vtntObjectSID) Then
            vtntObjectSID = Nothing
        End If

        vADsPath = Nothing
        objPSO = Nothing

    End Sub

#End Region

End Class

End Namespace
