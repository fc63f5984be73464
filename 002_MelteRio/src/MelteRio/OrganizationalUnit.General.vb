Namespace MelteRio
Partial Public Class OrganizationalUnit

    ''' <summary>
    ''' Copies one row per organizational unit listed in tblADEnum for this host and class into the
    ''' report table. strConnection is the report database, dbConn holds the scan results, and
    ''' strUserName with _password is used to bind to each unit.
    ''' </summary>
    Private Sub ExportOuGeneralProperties(ByRef dbConn As String, ByRef strConnection As String, ByRef strUserName As String)

        ' Errors never stop this routine. Each Err.Clear below resets Err so a later Err.Number
        ' check sees only the steps after it.
        On Error Resume Next

        Dim dbConnTMP, dbConnSource As Object
        Dim objDomain As Object = Nothing
        dbConnTMP = Nothing
        Dim objAdoRecordmyDCSource As Object = Nothing
        dbConnSource = Nothing
        Dim objAdoRecordNewProperty As Object = Nothing
        Dim strADSPath, City, Country, NamingContext, strCanonicalName, strName, PostalCode, strRSSQL, State, StreetAddress As String
        Dim objError As Object = Nothing

        dbConnTMP = CreateObject("ADODB.Connection")
        dbConnSource = CreateObject("ADODB.Connection")

        objProcessingDlg.SetReportDescription("Collecting '" & GetReportTitle(_reportName) & "' report for '" & _domainName & "'")
        objProcessingDlg.EnableCancelButton(True)

        dbConnSource.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & strConnection)

        If dbConnSource.state Then

            objAdoRecordNewProperty = CreateObject("ADODB.Recordset") 'record set for new objects in domain of DB
            ' The condition is never true, so no existing rows are read. The empty recordset only
            ' supplies the table's columns for AddNew.
            strRSSQL = "Select * from " & _tableName & " where 1=2"
            ' Forward-only cursor with pessimistic locking, which allows AddNew and Update.
            objAdoRecordNewProperty.Open(strRSSQL, dbConnSource, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockPessimistic)

            If objAdoRecordNewProperty.state Then

                dbConnTMP.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & dbConn)

                If dbConnTMP.state Then

                    objAdoRecordmyDCSource = CreateObject("ADODB.Recordset")
                    ' Forward-only and read-only, because the scan rows are only walked once.
                    objAdoRecordmyDCSource.Open("Select * from tblADEnum where [HostName] = " & ActiveDirectory.AdHelper.Quotes(_hostName) & " And [ClassName] = " & ActiveDirectory.AdHelper.Quotes(_className), dbConnTMP, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockReadOnly)

                    If objAdoRecordmyDCSource.state Then

                        Do While (_isCancelled = False And Not objAdoRecordmyDCSource.EOF)

                            ' Yields to the UI only when input is waiting. This keeps the loop
                            ' fast while still letting the Cancel button set _isCancelled.
                            If ActiveDirectory.AdsConstants.GetInputState() <> 0 Then
                                System.Windows.Forms.Application.DoEvents()
                            End If

                            strADSPath = objAdoRecordmyDCSource("adspath").Value

                            If ActiveDirectory.AdHelper.ADsOpenObject(strADSPath, strUserName, _password, objDomain, objError) Then

                                objProcessingDlg.SetReportItemDescription("Processing: " & objAdoRecordmyDCSource("Name").Value)
                                'get object from Domain object

                                Err.Clear()
                                ' Loads all the needed attributes into the property cache in one
                                ' call before the Get calls read them.
                                objDomain.GetInfoEx(New Object() {"ou", "canonicalName", "description", "street", "l", "st", "postalCode", "co"}, 0)
                                Err.Clear()
                                ' Each value is reset before its Get. A failed Get leaves the
                                ' variable unchanged, so without the reset the previous unit's
                                ' value would be written again.
                                strName = ""
                                strName = Trim(objDomain.Get("ou")) 'get name of object

                                Err.Clear()
                                strCanonicalName = ""
                                strCanonicalName = Trim(objDomain.Get("canonicalName"))
                                ' If canonicalName can't be read, the distinguishedName stored by
                                ' the scan is used instead.
                                If Err.Number <> 0 Then
                                    strCanonicalName = objAdoRecordmyDCSource("distinguishedName").Value
                                End If
                                Err.Clear()

                                NamingContext = ""
                                NamingContext = Trim(objDomain.Get("Description"))

                                Err.Clear()
                                StreetAddress = ""
                                StreetAddress = Trim(objDomain.Get("street"))

                                Err.Clear()
                                City = ""
                                City = Trim(objDomain.Get("l"))

                                Err.Clear()
                                State = ""
                                State = Trim(objDomain.Get("st"))

                                Err.Clear()
                                PostalCode = ""
                                PostalCode = Trim(objDomain.Get("postalCode"))

                                Err.Clear()
                                Country = ""
                                Country = Trim(objDomain.Get("co"))

                                Err.Clear()

                                objAdoRecordNewProperty.AddNew()

                                objAdoRecordNewProperty("DomainName") = _domainName
                                objAdoRecordNewProperty("HostName") = _hostName
                                objAdoRecordNewProperty("Object Name") = strName
                                objAdoRecordNewProperty("Fully qualified domain name of object") = strCanonicalName
                                objAdoRecordNewProperty("Description") = NamingContext
                                objAdoRecordNewProperty("Street") = StreetAddress
                                objAdoRecordNewProperty("City") = City
                                objAdoRecordNewProperty("State/province") = State
                                objAdoRecordNewProperty("Zip/Postal Code") = PostalCode
                                objAdoRecordNewProperty("Country/region") = Country

                                objAdoRecordNewProperty.Update()

                                ' Err now covers AddNew, the field assignments and Update. A
                                ' failed row is logged and its pending insert is cancelled, so the
                                ' next AddNew starts clean.
                                If Err.Number <> 0 Then
                                    Call ActiveDirectory.AdHelper.WriteToLog(Err.Number, Err.Description, "OrganizationalUnit", GetReportTitle(_reportName))
                                    objAdoRecordNewProperty.CancelUpdate()
                                End If

                                Err.Clear()
                            Else

                                Call ActiveDirectory.AdHelper.SetErrorInfo(_componentName, _hostName, _hostName, _reportName, "Bind to: " & strADSPath, objError(0), objError(1), "OrganizationalUnit", GetReportTitle(_reportName))
                                ' A critical bind error ends the whole export. Any other bind
                                ' error skips only this unit.
                                If ActiveDirectory.AdHelper.IsCriticalErrorCode(objError(0)) Then
                                    Exit Do
                                Else
                                    If IsNothing(objError) = False Then
                                        objError = Nothing
                                    End If
                                End If

                            End If

                            ' Runs after both a successful and a failed bind, so one bad unit
                            ' doesn't stall the loop.
                            objAdoRecordmyDCSource.MoveNext()
                        Loop

                    End If

                End If

                objAdoRecordNewProperty.Close()

                If objAdoRecordmyDCSource.state Then
                    objAdoRecordmyDCSource.Close()
                End If
            End If

            dbConnSource.Close()

            If dbConnTMP.state Then
                dbConnTMP.Close()
            End If
        End If

        ' Each close is guarded by state, so every object is closed whichever open the run
        ' reached.
        If dbConnTMP.state Then
            dbConnTMP.Close()
        End If

        If objAdoRecordmyDCSource.state Then
            objAdoRecordmyDCSource.Close()
        End If

        If dbConnSource.state Then
            dbConnSource.Close()
        End If

        If objAdoRecordNewProperty.state Then
            objAdoRecordNewProperty.Close()
        End If

        If IsNothing(objError) = False Then
            objError = Nothing
        End If

        objDomain = Nothing

        dbConnTMP = Nothing
        objAdoRecordmyDCSource = Nothing
        dbConnSource = Nothing
        objAdoRecordNewProperty = Nothing

        Exit Sub
        'error handler
        MsgBox(Err.Description, vbOKOnly, "GetOUGeneralProp - Error")
        Resume Next

    End Sub

End Class
End Namespace
