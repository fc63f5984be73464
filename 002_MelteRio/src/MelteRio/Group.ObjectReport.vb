' Builds one report row per directory object of one class. It takes each object's ADsPath from
' tblADEnum in one Jet database, binds to the path with the supplied credentials, reads a fixed
' set of attributes and appends a row to _tableName in a second Jet database. Progress text and a
' cancel button go through objProcessingDlg. The loop stops when _cancelRequested is set or a bind
' fails with a critical code. The whole method runs under On Error Resume Next, so each attribute
' read clears Err first and then tests Err or a sentinel to decide whether a value was obtained.
Namespace MelteRio
Partial Public Class Group



    ''' <summary>
    ''' Reads the tblADEnum rows for _targetHost and _className from the strReportSrcCon database,
    ''' binds each adspath with strUserName and _password, and appends one row per object to
    ''' _tableName in the strReportDscCon database.
    ''' </summary>
    Private Sub CollectGroupObjects(ByRef strReportSrcCon As String, ByRef strReportDscCon As String, ByRef strUserName As String)
        ' With Resume Next, a failing statement is skipped and execution carries on, which is why
        ' the steps below reset Err before each read and check it after.
        On Error Resume Next 
        Dim varErrorInfo As Object
        Dim DaylightBias As Integer
        Dim Bias As Integer
        Dim objConnDst As Object
        Dim objConnSrc As Object
        Dim adoGroups As Object
        Dim intLowD As Integer
        Dim intHighD As Integer
        Dim strSQL As String
        Dim rsEnum As Object
        Dim strName As String
        Dim strCategory As String
        Dim strGUID As String
        Dim strSID As String
        Dim strCanonicalName As String
        Dim arrGUID() As Byte
        Dim arrSID() As Byte
        Dim objUsnCreated As Object
        Dim objUsnChanged As Object
        Dim objGroup As Object
        Dim strADsPath As String
        varErrorInfo = Nothing
        objConnSrc = Nothing
        adoGroups = Nothing
        objConnDst = Nothing
        rsEnum = Nothing

        ' Despite their names, objConnSrc is opened on strReportDscCon and receives the report
        ' rows, while objConnDst is opened on strReportSrcCon and supplies the tblADEnum rows.
        objConnDst = CreateObject("ADODB.Connection")
        objConnSrc = CreateObject("ADODB.Connection")


        objProcessingDlg.SetReportItemDescription("Retrieving Time Zone information from '" & Environ("COMPUTERNAME") & "'...")

        ' If the time-zone lookup fails, the error is recorded but collection continues.
        ' DaylightBias and Bias keep whatever the call left in them, and the date columns later
        ' add both as minutes.
        If (Not (ActiveDirectory.AdHelper.GetTimeZoneInformation(DaylightBias, Bias, varErrorInfo))) Then
            Call ActiveDirectory.AdHelper.SetErrorInfo(_errorSource, Environ("COMPUTERNAME"), Environ("COMPUTERNAME"), _reportName, "Time Zone information", varErrorInfo(0), varErrorInfo(1), "Group", GetReportName(_reportName))
            If (Not (IsNothing(varErrorInfo))) Then
                varErrorInfo = Nothing
            End If
        End If

        objProcessingDlg.SetReportDescription("Collecting '" & GetReportName(_reportName) & "' report for '" & _domainName & "'")
        objProcessingDlg.EnableCancelButton(True)

        objConnSrc.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & strReportDscCon)

        ' A nonzero State means the connection opened. If it did not, every collection step is
        ' skipped and only the cleanup at the end runs.
        If (objConnSrc.state) Then

            adoGroups = CreateObject("ADODB.Recordset")
            ' The always-false filter returns no rows. This gives an empty recordset with the
            ' table's columns, used only for AddNew and Update.
            strSQL = "Select * from " & _tableName & " where 1=2"
            adoGroups.Open(strSQL, objConnSrc, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockPessimistic)
            If (adoGroups.state) Then

                objConnDst.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & strReportSrcCon)
                If (objConnDst.state) Then

                    rsEnum = CreateObject("ADODB.Recordset")
                    ' _targetHost and _className pass through AdHelper.Quotes before being
                    ' concatenated into the SQL text.
                    rsEnum.Open("Select * from tblADEnum where [HostName] = " & ActiveDirectory.AdHelper.Quotes(_targetHost) & " And [ClassName] = " & ActiveDirectory.AdHelper.Quotes(_className), objConnDst, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockReadOnly)
                    If (rsEnum.state) Then

                        While ((Not _cancelRequested) And (Not rsEnum.EOF))
                            ' Pumping messages only while input is pending keeps the dialog
                            ' responsive, so its cancel button can set _cancelRequested, which the
                            ' loop tests before each row.
                            If (ActiveDirectory.AdsConstants.GetInputState() <> 0) Then
                                System.Windows.Forms.Application.DoEvents()
                            End If
                            strADsPath = rsEnum("adspath").Value

                            Err.Clear()
                            ' Bind to Object
                            If (ActiveDirectory.AdHelper.ADsOpenObject(strADsPath, strUserName, _password, objGroup, varErrorInfo)) Then
                                objProcessingDlg.SetReportItemDescription("Processing: " & rsEnum("Name").Value)

                                Err.Clear()
                                ' GetInfoEx loads the listed attributes into the property cache in
                                ' one request. If it fails, each Get below still runs and detects
                                ' its own failure.
                                objGroup.GetInfoEx(New Object() {"cn", "objectGUID", "objectSID", "canonicalName", "Class", "whenCreated", "whenChanged", "uSNCreated", "uSNChanged"}, 0)

                                Err.Clear()
                                strName = String.Empty
                                ' If Get fails, the assignment is skipped and the empty string
                                ' remains. A missing cn and a blank cn therefore both fall back to
                                ' the object's name.
                                strName = Trim(objGroup.Get("cn"))
                                If (ActiveDirectory.AdHelper.ISEmpty(strName)) Then
                                    Err.Clear()
                                    strName = objGroup.name
                                End If

                                Err.Clear()
                                strGUID = String.Empty
                                ' The binary GUID is converted only when Get succeeded. Otherwise
                                ' strGUID stays empty and an empty string is written to the row.
                                ' The SID below follows the same pattern.
                                arrGUID = objGroup.Get("objectGUID")
                                If Err.Number = 0 Then
                                    ActiveDirectory.AdHelper.GetStringGUID(arrGUID, strGUID)
                                    If (Not (IsNothing(arrGUID))) Then
                                        arrGUID = Nothing
                                    End If
                                End If

                                Err.Clear()
                                strSID = String.Empty
                                arrSID = objGroup.Get("objectSID")
                                If Err.Number = 0 Then
                                    ActiveDirectory.AdHelper.GetStringSID(arrSID, strSID)
                                    If (Not (IsNothing(arrSID))) Then
                                        arrSID = Nothing
                                    End If
                                End If

                                Err.Clear()
                                strCanonicalName = String.Empty
                                ' When canonicalName cannot be read, the distinguishedName stored
                                ' in the enumeration row is written instead, so the column is
                                ' filled either way.
                                strCanonicalName = objGroup.Get("canonicalName")
                                If Err.Number <> 0 Then
                                    strCanonicalName = rsEnum("distinguishedName").Value
                                End If

                                Err.Clear()
                                strCategory = String.Empty
                                strCategory = objGroup.Class
                                Err.Clear()
                                ' The fixed tick value marks "not read". If Get fails, created
                                ' keeps it, the shift is skipped and Created is left unset.
                                ' Otherwise the value is moved by DaylightBias and then Bias
                                ' minutes; for example, Bias 300 and DaylightBias 0 move it 300
                                ' minutes later.
                                Dim created As New Date(504911232000000000)
                                created = objGroup.Get("whenCreated")
                                If (created <> New Date(504911232000000000)) Then
                                    created = DateAdd(DateInterval.Minute, DaylightBias, created)
                                    created = DateAdd(DateInterval.Minute, Bias, created)
                                End If
                                Err.Clear()
                                ' Modified uses the same sentinel and bias handling as created.
                                Dim modified As New Date(504911232000000000)

                                modified = objGroup.Get("whenChanged")
                                If (modified <> New Date(504911232000000000)) Then
                                    modified = DateAdd(DateInterval.Minute, DaylightBias, modified)
                                    modified = DateAdd(DateInterval.Minute, Bias, modified)
                                End If


                                Err.Clear()
                                ' -1 marks "not read". Math.Abs makes every computed value
                                ' non-negative, so a successful read can never produce -1.
                                Dim originalUsn As Double = -1
                                objUsnCreated = objGroup.Get("uSNCreated")
                                If Err.Number = 0 Then
                                    intHighD = objUsnCreated.HighPart
                                    intLowD = objUsnCreated.LowPart
                                    ' LowPart arrives as a signed 32-bit value. When it is
                                    ' negative, its unsigned value is LowPart + 4294967296, and
                                    ' that extra 4294967296 is folded into the high part. For
                                    ' example, HighPart 0 and LowPart -1 give 1 * 4294967296 +
                                    ' (-1) = 4294967295.
                                    If intLowD < 0 Then
                                        intHighD = intHighD + 1
                                    End If
                                    originalUsn = Math.Abs(intHighD * CDbl(4294967296) + intLowD)

                                End If
                                objUsnCreated = Nothing
                                Err.Clear()
                                Dim currentUsn As Double = -1
                                objUsnChanged = objGroup.Get("uSNChanged")
                                If Err.Number = 0 Then
                                    intHighD = objUsnChanged.HighPart
                                    intLowD = objUsnChanged.LowPart
                                    ' uSNChanged gets the same signed-low-part correction as
                                    ' uSNCreated.
                                    If intLowD < 0 Then
                                        intHighD = intHighD + 1
                                    End If
                                    currentUsn = Math.Abs(intHighD * CDbl(4294967296) + intLowD)
                                End If
                                objUsnChanged = Nothing
                                ' Clearing here means the Err test after Update reflects only
                                ' AddNew, the field assignments and Update itself.
                                Err.Clear()

                                adoGroups.AddNew()
                                adoGroups("DomainName") = _domainName
                                adoGroups("HostName") = _hostName
                                adoGroups("TargetHostName") = _targetHost
                                adoGroups("Object Name") = strName
                                adoGroups("Object GUID") = strGUID
                                adoGroups("Object SID") = strSID
                                adoGroups("Fully qualified domain name of object") = strCanonicalName
                                adoGroups("Object class") = strCategory
                                ' The optional columns are assigned only when a value was read, so
                                ' sentinel values never reach the table.
                                If (created <> New Date(504911232000000000)) Then
                                    adoGroups("Created") = created
                                End If
                                If (modified <> New Date(504911232000000000)) Then
                                    adoGroups("Modified") = modified
                                End If
                                If (originalUsn <> -1) Then
                                    adoGroups("Original USN") = originalUsn
                                End If
                                If (currentUsn <> -1) Then
                                    adoGroups("Current USN") = currentUsn
                                End If
                                adoGroups.Update()
                                ' On failure the error is logged and the pending row is cancelled,
                                ' so the recordset is not left mid-add when the next object calls
                                ' AddNew.
                                If (Err.Number <> 0) Then
                                    Call ActiveDirectory.AdHelper.WriteToLog(Err.Number, Err.Description, "Group", GetReportName(_reportName))
                                    adoGroups.CancelUpdate()
                                End If
                                Err.Clear()

                            Else

                                ' A failed bind is recorded for this path. A critical code ends
                                ' the whole loop, while any other code lets the loop move on to
                                ' the next enumeration row.
                                Call ActiveDirectory.AdHelper.SetErrorInfo(_errorSource, _hostName, _targetHost, _reportName, "Bind to: " & strADsPath, varErrorInfo(0), varErrorInfo(1), "Group", GetReportName(_reportName))
                                If (ActiveDirectory.AdHelper.IsCriticalErrorCode(varErrorInfo(0))) Then
                                    Exit While
                                End If
                                If (Not (IsNothing(varErrorInfo))) Then
                                    varErrorInfo = Nothing
                                End If
                            End If
                            rsEnum.MoveNext()
                        End While
                    End If

                End If

            End If

        End If


        ' Cleanup runs whether or not the opens succeeded. When a recordset was never created,
        ' reading its State fails and Resume Next moves on to the next close.
        If (objConnDst.state) Then
            objConnDst.Close()
        End If
        If (rsEnum.state) Then
            rsEnum.Close()
        End If
        If (objConnSrc.state) Then
            objConnSrc.Close()
        End If
        If (adoGroups.state) Then
            adoGroups.Close()
        End If

        If (Not (IsNothing(varErrorInfo))) Then
            varErrorInfo = Nothing
        End If
        If (Not (IsNothing(arrGUID))) Then
            arrGUID = Nothing
        End If
        If (Not (IsNothing(arrSID))) Then
            arrSID = Nothing
        End If

        ' Clearing every COM reference here drops the last references this method holds, including
        ' the bound directory object left from the final loop pass.
        objGroup = Nothing
        objUsnChanged = Nothing
        objUsnCreated = Nothing
        objConnDst = Nothing
        rsEnum = Nothing
        objConnSrc = Nothing
        adoGroups = Nothing
        Exit Sub

ErrHandler:
        MsgBox(Err.Description, MsgBoxStyle.OkOnly, "GetGroupObjectProp - Error")
        Resume Next

    End Sub


End Class
End Namespace
