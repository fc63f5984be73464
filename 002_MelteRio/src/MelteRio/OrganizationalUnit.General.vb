' Exports the general properties of organizational units into a report database. Each matching
' scan row in tblADEnum gives a directory path. The unit at that path is bound with the stored
' credentials, eight attributes are read and trimmed, and one row is appended to the report table.
' The report connection and its append recordset are opened first and the scan connection second,
' and both stay open for the whole pass. The loop checks _isCancelled before each unit, so a
' cancel takes effect between units and never part way through a row.
Namespace MelteRio
Partial Public Class OrganizationalUnit

    ''' <summary>
    ''' Copies one row per organizational unit listed in tblADEnum for this host and class into the
    ''' report table. strReportDbPath is the report database, strEnumDbPath holds the scan results, and
    ''' strUserName with _password is used to bind to each unit.
    ''' </summary>
    Private Sub ExportOuGeneralProperties(ByRef strEnumDbPath As String, ByRef strReportDbPath As String, ByRef strUserName As String)

        ' With Resume Next a failing statement is skipped rather than thrown, so each attribute
        ' read below starts with Err.Clear and failures are detected through Err.Number.
        On Error Resume Next

        Dim dbConnEnum, dbConnReport As Object
        Dim objOU As Object = Nothing
        dbConnEnum = Nothing
        Dim objAdoRecordEnum As Object = Nothing
        dbConnReport = Nothing
        Dim objAdoRecordNewProperty As Object = Nothing
        Dim strADSPath, City, Country, strDescription, strCanonicalName, strName, PostalCode, strRSSQL, State, StreetAddress As String
        Dim objError As Object = Nothing

        dbConnEnum = CreateObject("ADODB.Connection")
        dbConnReport = CreateObject("ADODB.Connection")

        objProcessingDlg.SetReportDescription("Collecting '" & GetReportTitle(_reportName) & "' report for '" & _domainName & "'")
        objProcessingDlg.EnableCancelButton(True)

        dbConnReport.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & strReportDbPath)

        ' state is nonzero only when the connection actually opened; otherwise the whole export is
        ' passed over and only the cleanup below runs.
        If dbConnReport.state Then

            objAdoRecordNewProperty = CreateObject("ADODB.Recordset") 'record set for new objects in domain of DB
            ' The always-false condition returns an empty recordset that still carries the table's
            ' columns, giving an updatable cursor for appending rows without reading any existing
            ' data.
            strRSSQL = "Select * from " & _tableName & " where 1=2"
            objAdoRecordNewProperty.Open(strRSSQL, dbConnReport, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockPessimistic)

            If objAdoRecordNewProperty.state Then

                dbConnEnum.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & strEnumDbPath)

                If dbConnEnum.state Then

                    objAdoRecordEnum = CreateObject("ADODB.Recordset")
                    ' Only scan rows for the current host and class are read, in a single
                    ' forward-only, read-only pass.
                    objAdoRecordEnum.Open("Select * from tblADEnum where [HostName] = " & ActiveDirectory.AdHelper.Quotes(_hostName) & " And [ClassName] = " & ActiveDirectory.AdHelper.Quotes(_className), dbConnEnum, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockReadOnly)

                    If objAdoRecordEnum.state Then

                        Do While (_isCancelled = False And Not objAdoRecordEnum.EOF)

                            ' DoEvents is called only when input is pending, which keeps the
                            ' dialog and its cancel button responsive without yielding on every
                            ' row.
                            If ActiveDirectory.AdsConstants.GetInputState() <> 0 Then
                                System.Windows.Forms.Application.DoEvents()
                            End If

                            strADSPath = objAdoRecordEnum("adspath").Value

                            ' When the bind fails, objOU is not used, and objError supplies the
                            ' code at index 0 and the text at index 1 for the else branch.
                            If ActiveDirectory.AdHelper.ADsOpenObject(strADSPath, strUserName, _password, objOU, objError) Then

                                objProcessingDlg.SetReportItemDescription("Processing: " & objAdoRecordEnum("Name").Value)
                                'get object from Domain object

                                Err.Clear()
                                ' GetInfoEx loads these attributes into the property cache in one
                                ' request, so the Get calls below read from that cache.
                                objOU.GetInfoEx(New Object() {"ou", "canonicalName", "description", "street", "l", "st", "postalCode", "co"}, 0)
                                Err.Clear()
                                ' Each field is reset to empty before its Get. If the attribute is
                                ' missing, the failing assignment is skipped and the field stays
                                ' empty, so no value from the previous unit carries over.
                                strName = ""
                                strName = Trim(objOU.Get("ou")) 'get name of object

                                Err.Clear()
                                strCanonicalName = ""
                                strCanonicalName = Trim(objOU.Get("canonicalName"))
                                ' If canonicalName cannot be read, the distinguishedName stored in
                                ' the scan row is written in its place.
                                If Err.Number <> 0 Then
                                    strCanonicalName = objAdoRecordEnum("distinguishedName").Value
                                End If
                                Err.Clear()

                                strDescription = ""
                                strDescription = Trim(objOU.Get("Description"))

                                Err.Clear()
                                StreetAddress = ""
                                StreetAddress = Trim(objOU.Get("street"))

                                Err.Clear()
                                City = ""
                                City = Trim(objOU.Get("l"))

                                Err.Clear()
                                State = ""
                                State = Trim(objOU.Get("st"))

                                Err.Clear()
                                PostalCode = ""
                                PostalCode = Trim(objOU.Get("postalCode"))

                                Err.Clear()
                                Country = ""
                                Country = Trim(objOU.Get("co"))

                                Err.Clear()

                                ' The new row and its field values are committed only at Update.
                                ' Any error raised since the last Err.Clear is logged, and the
                                ' pending row is cancelled so the next AddNew starts from a clean
                                ' state.
                                objAdoRecordNewProperty.AddNew()

                                objAdoRecordNewProperty("DomainName") = _domainName
                                objAdoRecordNewProperty("HostName") = _hostName
                                objAdoRecordNewProperty("Object Name") = strName
                                objAdoRecordNewProperty("Fully qualified domain name of object") = strCanonicalName
                                objAdoRecordNewProperty("Description") = strDescription
                                objAdoRecordNewProperty("Street") = StreetAddress
                                objAdoRecordNewProperty("City") = City
                                objAdoRecordNewProperty("State/province") = State
                                objAdoRecordNewProperty("Zip/Postal Code") = PostalCode
                                objAdoRecordNewProperty("Country/region") = Country

                                objAdoRecordNewProperty.Update()

                                If Err.Number <> 0 Then
                                    Call ActiveDirectory.AdHelper.WriteToLog(Err.Number, Err.Description, "OrganizationalUnit", GetReportTitle(_reportName))
                                    objAdoRecordNewProperty.CancelUpdate()
                                End If

                                Err.Clear()
                            Else

                                ' Bind failures are recorded together with the path. A critical
                                ' error code ends the whole loop, while any other code only skips
                                ' this unit.
                                Call ActiveDirectory.AdHelper.SetErrorInfo(_componentName, _hostName, _hostName, _reportName, "Bind to: " & strADSPath, objError(0), objError(1), "OrganizationalUnit", GetReportTitle(_reportName))
                                If ActiveDirectory.AdHelper.IsCriticalErrorCode(objError(0)) Then
                                    Exit Do
                                Else
                                    If IsNothing(objError) = False Then
                                        objError = Nothing
                                    End If
                                End If

                            End If

                            ' MoveNext runs for bound and unbound units alike, so one bad path
                            ' does not stall the pass.
                            objAdoRecordEnum.MoveNext()
                        Loop

                    End If

                End If

                ' Recordsets are closed before the connections they were opened on.
                objAdoRecordNewProperty.Close()

                If objAdoRecordEnum.state Then
                    objAdoRecordEnum.Close()
                End If
            End If

            dbConnReport.Close()

            If dbConnEnum.state Then
                dbConnEnum.Close()
            End If
        End If

        ' These state-guarded closes cover the paths where an earlier open failed and the nested
        ' block was skipped.
        If dbConnEnum.state Then
            dbConnEnum.Close()
        End If

        If objAdoRecordEnum.state Then
            objAdoRecordEnum.Close()
        End If

        If dbConnReport.state Then
            dbConnReport.Close()
        End If

        If objAdoRecordNewProperty.state Then
            objAdoRecordNewProperty.Close()
        End If

        If IsNothing(objError) = False Then
            objError = Nothing
        End If

        ' Releasing the references frees the directory object and the ADO objects.
        objOU = Nothing

        dbConnEnum = Nothing
        objAdoRecordEnum = Nothing
        dbConnReport = Nothing
        objAdoRecordNewProperty = Nothing

        Exit Sub
        'error handler
        MsgBox(Err.Description, vbOKOnly, "GetOUGeneralProp - Error")
        Resume Next

    End Sub

End Class
End Namespace
