' Builds a report of telephone attributes for directory objects listed in an enumeration database.
' Rows are read one at a time from tblADEnum in the source Jet database, and each row's adspath is
' bound through the AdHelper module. The object's single-valued and multi-valued phone attributes
' are then read and written as one or more rows into the report database. The method relies on
' class fields set elsewhere in the partial class: the table, host, class, domain, password and
' report names, the _isCancelled flag, and objProcessingDlg. Each open is nested inside the
' previous one, so nothing is read or written unless both connections and both recordsets opened.
Namespace MelteRio
Partial Public Class Contact

    ''' <summary>
    ''' Reads every row of tblADEnum in the FileName database that matches _targetHostName and
    ''' _className. It binds to each row's adspath and writes the telephone attributes to _tableName
    ''' in the database opened from ReportFileName, which is used as a Jet data source path. The loop
    ''' stops on cancel, on a critical bind error, or at the end of the rows.
    ''' </summary>
    Private Sub GetContactTelephones(ByRef FileName As String, ByRef ReportFileName As String, ByRef UserName As String)

        ' Errors never stop the method: a failing statement is skipped and execution resumes at
        ' the next one. That is why Err is cleared before every call whose Err.Number is checked,
        ' and why a failed Get leaves its variable at the String.Empty assigned just before it.
        On Error Resume Next

        ' Each of these flags tracks one multi-valued "other" attribute. It is set True before its
        ' GetEx call and turned False when that call raises, so all five being False means the
        ' object has none of these values.
        Dim fDomainPhonesCol As Boolean
        Dim fOtherMobileCol As Boolean
        Dim fOtherPagerCol As Boolean
        Dim fOtherFaxCol As Boolean
        Dim fOtherIpPhoneCol As Boolean
        ' uInd2 ends as the highest index found across the five arrays, or -1 when none was read.
        ' uInd1 walks from 0 to uInd2, producing one report row per index.
        Dim uInd1, uInd2 As Short


        Dim oADObject As Object = Nothing
        Dim oErrors As Object = Nothing

        Dim oRootADObject As Object
        Dim oADRecordset As Object

        Dim oOUsRecordset As Object
        Dim oAuditRecordset As Object

        Dim strData As String
        Dim sOUADSpath, sOtherPhone, sCanonicalName, sName, sDisplayName, sHomePhone, sPager, sOtherPager, sMobile, sOtherMobile, sFax, sOtherFax, sIpPhone, sOtherIpPhone, sNotes As String
        Dim avOtherPhone, avOtherPager, avOtherMobile, avOtherFax, avOtherIpPhone As Object


        oRootADObject = Nothing
        oOUsRecordset = Nothing
        oADRecordset = Nothing
        oAuditRecordset = Nothing

        ' Both objects are ADO connections despite their names. oRootADObject reads the source
        ' enumeration database and oADRecordset writes the report database.
        oRootADObject = CreateObject("ADODB.Connection")
        oADRecordset = CreateObject("ADODB.Connection")

        objProcessingDlg.SetReportDescription("Collecting '" & GetReportTitle(_reportName) & "' report for '" & _domainName & "'")
        objProcessingDlg.EnableCancelButton(True)

        oADRecordset.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & ReportFileName)

        ' A nonzero state means the connection opened. Any failed open falls straight through to
        ' the cleanup at the end.
        If oADRecordset.state Then

            oAuditRecordset = CreateObject("ADODB.Recordset")
            ' The condition 1=2 returns no rows, so the recordset only supplies the report table's
            ' columns for AddNew. Cursor type 0 (forward-only) with lock type 2 (pessimistic)
            ' makes it updatable.
            strData = "Select * from " & _tableName & " where 1=2"
            oAuditRecordset.Open(strData, oADRecordset, 0, 2)

            If oAuditRecordset.state Then

                oRootADObject.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & FileName)

                If oRootADObject.state Then


                    oOUsRecordset = CreateObject("ADODB.Recordset")
                    ' The source rows are opened forward-only and read-only (0, 1), filtered on
                    ' the target host and class. Both values are wrapped by the Quotes helper
                    ' before being concatenated into the SQL.
                    oOUsRecordset.Open("Select * from tblADEnum where [HostName] = " & ActiveDirectory.AdHelper.Quotes(_targetHostName) & " And [ClassName] = " & ActiveDirectory.AdHelper.Quotes(_className), oRootADObject, 0, 1)

                    If oOUsRecordset.State Then

                        While Not _isCancelled And Not oOUsRecordset.EOF

                            ' Pending UI messages are processed only when input is waiting. This
                            ' lets the processing dialog react between rows without yielding on
                            ' every row.
                            If ActiveDirectory.AdsConstants.GetInputState Then System.Windows.Forms.Application.DoEvents()

                            sOUADSpath = oOUsRecordset("adspath").Value

                            Err.Clear()

                            If ActiveDirectory.AdHelper.ADsOpenObject(sOUADSpath, UserName, _password, oADObject, oErrors) Then

                                objProcessingDlg.SetReportItemDescription("Processing: " & oOUsRecordset("Name").Value)

                                Err.Clear()

                                ' The listed attributes are loaded into the object's property
                                ' cache in a single call with flag 0. A failure here is cleared
                                ' below, and each Get or GetEx that follows is handled on its own.
                                oADObject.GetInfoEx(New Object() {"homephone", "canonicalName", "otherHomePhone", "pager", "otherPager", "mobile", "otherMobile", "facsimileTelephoneNumber", "otherFacsimileTelephoneNumber", "ipPhone", "otherIpPhone", "info"}, 0)

                                Err.Clear()
                                sName = String.Empty
                                ' When cn cannot be read or is blank, the object's name property
                                ' is used instead.
                                sName = Trim(oADObject.Get("cn"))
                                If ActiveDirectory.AdHelper.ISEmpty(sName) Then
                                    Err.Clear()
                                    sName = oADObject.name
                                End If

                                Err.Clear()
                                sCanonicalName = String.Empty
                                ' If canonicalName cannot be read, the distinguishedName column of
                                ' the current enumeration row fills that report field.
                                sCanonicalName = oADObject.Get("canonicalName")
                                If Err.Number <> 0 Then
                                    sCanonicalName = oOUsRecordset("distinguishedName").Value
                                End If

                                Err.Clear()
                                sDisplayName = String.Empty
                                sDisplayName = Trim(oADObject.Get("displayName"))

                                Err.Clear()
                                sHomePhone = String.Empty
                                sHomePhone = Trim(oADObject.Get("homephone"))

                                Err.Clear()
                                sOtherPhone = String.Empty
                                fDomainPhonesCol = True
                                ' GetEx returns every value of the attribute as an array. When it
                                ' raises, the assignment is skipped and the variable stays
                                ' Nothing, because it was reset after the previous object.
                                avOtherPhone = oADObject.GetEx("otherHomePhone")
                                If Err.Number <> 0 Then fDomainPhonesCol = False ' 0x8000500D AD_PROPERTY_NOT_PRESENT - исключительная ситуация, при которой свойство не установлено, поэтому в этом случае выбрасывается изключение

                                Err.Clear()
                                sPager = String.Empty
                                sPager = Trim(oADObject.Get("pager"))

                                Err.Clear()
                                sOtherPager = String.Empty
                                fOtherPagerCol = True
                                avOtherPager = oADObject.GetEx("otherPager")
                                If Err.Number <> 0 Then fOtherPagerCol = False

                                Err.Clear()
                                sMobile = String.Empty
                                sMobile = Trim(oADObject.Get("mobile"))

                                Err.Clear()
                                sOtherMobile = String.Empty
                                fOtherMobileCol = True
                                avOtherMobile = oADObject.GetEx("otherMobile")
                                If Err.Number <> 0 Then fOtherMobileCol = False

                                Err.Clear()
                                sFax = String.Empty
                                sFax = Trim(oADObject.Get("facsimileTelephoneNumber"))

                                Err.Clear()
                                sOtherFax = String.Empty
                                fOtherFaxCol = True
                                avOtherFax = oADObject.GetEx("otherFacsimileTelephoneNumber")
                                If Err.Number <> 0 Then fOtherFaxCol = False

                                Err.Clear()
                                sIpPhone = String.Empty
                                sIpPhone = Trim(oADObject.Get("ipPhone"))

                                Err.Clear()
                                sOtherIpPhone = String.Empty
                                fOtherIpPhoneCol = True
                                avOtherIpPhone = oADObject.GetEx("otherIpPhone")
                                If Err.Number <> 0 Then fOtherIpPhoneCol = False

                                Err.Clear()
                                sNotes = String.Empty
                                sNotes = Trim(oADObject.Get("info"))

                                ' The starting value 1 is always replaced below: by -1 when no
                                ' "other" attribute was read, otherwise by the largest upper bound
                                ' among the arrays.
                                uInd2 = 1 ' если ни один из атрибутов (otherhomephone, otherpager, othermobile и otherfacsimileTelephoneNumber) не установлен больше положенному (size=0)
                                If Not fDomainPhonesCol And Not fOtherPagerCol And Not fOtherMobileCol And Not fOtherFaxCol And Not fOtherIpPhoneCol Then
                                    uInd2 = -1
                                Else
                                    ' Missing attributes become empty arrays whose UBound is -1.
                                    ' This lets the comparisons and the per-index checks below
                                    ' treat all five arrays alike.
                                    If IsNothing(avOtherPhone) Then avOtherPhone = New Object() {}
                                    If IsNothing(avOtherPager) Then avOtherPager = New Object() {}
                                    If IsNothing(avOtherMobile) Then avOtherMobile = New Object() {}
                                    If IsNothing(avOtherFax) Then avOtherFax = New Object() {}
                                    If IsNothing(avOtherIpPhone) Then avOtherIpPhone = New Object() {}
                                    ' This chain picks the largest upper bound, and ties go to the
                                    ' earlier branch. Example: otherHomePhone has 3 values (UBound
                                    ' 2), otherMobile has 1 (UBound 0), and the rest are empty
                                    ' (-1). The first branch holds, so uInd2 = 2.
                                    If UBound(avOtherPhone) >= UBound(avOtherPager) And UBound(avOtherPhone) >= UBound(avOtherMobile) And UBound(avOtherPhone) >= UBound(avOtherFax) And UBound(avOtherPhone) >= UBound(avOtherIpPhone) Then
                                        uInd2 = UBound(avOtherPhone)
                                    ElseIf UBound(avOtherPager) >= UBound(avOtherPhone) And UBound(avOtherPager) >= UBound(avOtherMobile) And UBound(avOtherPager) >= UBound(avOtherFax) And UBound(avOtherPager) >= UBound(avOtherIpPhone) Then
                                        uInd2 = UBound(avOtherPager)
                                    ElseIf UBound(avOtherMobile) >= UBound(avOtherPhone) And UBound(avOtherMobile) > UBound(avOtherPager) And UBound(avOtherMobile) >= UBound(avOtherFax) And UBound(avOtherMobile) >= UBound(avOtherIpPhone) Then
                                        uInd2 = UBound(avOtherMobile)
                                    ElseIf UBound(avOtherFax) >= UBound(avOtherPhone) And UBound(avOtherFax) > UBound(avOtherPager) And UBound(avOtherFax) > UBound(avOtherMobile) And UBound(avOtherFax) >= UBound(avOtherIpPhone) Then
                                        uInd2 = UBound(avOtherFax)
                                    ElseIf UBound(avOtherIpPhone) >= UBound(avOtherPhone) And UBound(avOtherIpPhone) > UBound(avOtherPager) And UBound(avOtherIpPhone) > UBound(avOtherMobile) And UBound(avOtherIpPhone) >= UBound(avOtherFax) Then
                                        uInd2 = UBound(avOtherIpPhone)
                                    End If
                                End If

                                If (uInd2 <> -1) Then

                                    ' Continuing that example, three rows are written. Row 0 pairs
                                    ' otherHomePhone(0) with otherMobile(0), while rows 1 and 2
                                    ' carry an empty mobile column. The single-valued fields and
                                    ' notes repeat on every row.
                                    For uInd1 = 0 To uInd2

                                        ' An array shorter than uInd2 + 1 yields an empty string
                                        ' for every index past its end.
                                        If uInd1 > UBound(avOtherPhone) Then sOtherPhone = "" Else sOtherPhone = avOtherPhone(uInd1)
                                        If uInd1 > UBound(avOtherPager) Then sOtherPager = "" Else sOtherPager = avOtherPager(uInd1)
                                        If uInd1 > UBound(avOtherMobile) Then sOtherMobile = "" Else sOtherMobile = avOtherMobile(uInd1)
                                        If uInd1 > UBound(avOtherFax) Then sOtherFax = "" Else sOtherFax = avOtherFax(uInd1)
                                        If uInd1 > UBound(avOtherIpPhone) Then sOtherIpPhone = "" Else sOtherIpPhone = avOtherIpPhone(uInd1)

                                        Err.Clear()

                                        ' A new row is appended to the empty recordset, and all
                                        ' columns are filled before Update.
                                        oAuditRecordset.AddNew()

                                        oAuditRecordset("DomainName").Value = _domainName
                                        oAuditRecordset("HostName").Value = _hostName
                                        oAuditRecordset("Object Name").Value = sName

                                        oAuditRecordset("Fully qualified domain name of object") = sCanonicalName
                                        oAuditRecordset("Display Name").Value = sDisplayName

                                        oAuditRecordset("Home").Value = sHomePhone
                                        oAuditRecordset("Home Phone (Others)").Value = sOtherPhone
                                        oAuditRecordset("Pager").Value = sPager
                                        oAuditRecordset("Pager Number (Others)").Value = sOtherPager
                                        oAuditRecordset("Mobile").Value = sMobile
                                        oAuditRecordset("Mobile Number (Others)").Value = sOtherMobile
                                        oAuditRecordset("Fax").Value = sFax
                                        oAuditRecordset("Fax Number (Others)").Value = sOtherFax
                                        oAuditRecordset("IP Phone").Value = sIpPhone
                                        oAuditRecordset("IP Phone Number (Others)").Value = sOtherIpPhone
                                        oAuditRecordset("Notes").Value = sNotes

                                        oAuditRecordset.Update()

                                        ' A failed Update is logged under "Contact" and the
                                        ' pending row is cancelled, so the next AddNew starts from
                                        ' a clean state. The loop then carries on with the next
                                        ' index.
                                        If Err.Number <> 0 Then ActiveDirectory.AdHelper.WriteToLog(Err.Number, Err.Description, "Contact", GetReportTitle(_reportName)) : oAuditRecordset.CancelUpdate()

                                        Err.Clear()
                                    Next

                                Else

                                    ' With no "other" values, exactly one row is written. Its
                                    ' "(Others)" columns hold the String.Empty values assigned
                                    ' before the GetEx calls.
                                    Err.Clear()

                                    oAuditRecordset.AddNew()

                                    oAuditRecordset("DomainName").Value = _domainName
                                    oAuditRecordset("HostName").Value = _hostName
                                    oAuditRecordset("Object Name").Value = sName

                                    oAuditRecordset("Fully qualified domain name of object") = sCanonicalName
                                    oAuditRecordset("Display Name").Value = sDisplayName

                                    oAuditRecordset("Home").Value = sHomePhone
                                    oAuditRecordset("Home Phone (Others)").Value = sOtherPhone
                                    oAuditRecordset("Pager").Value = sPager
                                    oAuditRecordset("Pager Number (Others)").Value = sOtherPager
                                    oAuditRecordset("Mobile").Value = sMobile
                                    oAuditRecordset("Mobile Number (Others)").Value = sOtherMobile
                                    oAuditRecordset("Fax").Value = sFax
                                    oAuditRecordset("Fax Number (Others)").Value = sOtherFax
                                    oAuditRecordset("IP Phone").Value = sIpPhone
                                    oAuditRecordset("IP Phone Number (Others)").Value = sOtherIpPhone
                                    oAuditRecordset("Notes").Value = sNotes

                                    oAuditRecordset.Update()
                                    If Err.Number <> 0 Then ActiveDirectory.AdHelper.WriteToLog(Err.Number, Err.Description, "Contact", GetReportTitle(_reportName)) : oAuditRecordset.CancelUpdate()
                                    Err.Clear()

                                End If

                                ' The arrays are reset to Nothing so that a failed GetEx on the
                                ' next object leaves Nothing, which becomes an empty array,
                                ' instead of reusing this object's values.
                                If Not IsNothing(avOtherPhone) Then avOtherPhone = Nothing
                                If Not IsNothing(avOtherMobile) Then avOtherMobile = Nothing
                                If Not IsNothing(avOtherPager) Then avOtherPager = Nothing
                                If Not IsNothing(avOtherIpPhone) Then avOtherIpPhone = Nothing
                                If Not IsNothing(avOtherFax) Then avOtherFax = Nothing

                            Else

                                ' A failed bind is recorded with the adspath that was tried.
                                ' oErrors(0) is the error code and oErrors(1) accompanies it in
                                ' the report.
                                ActiveDirectory.AdHelper.SetErrorInfo(_errorSource, _hostName, _hostName, _reportName, "Bind to: " & sOUADSpath, oErrors(0), oErrors(1), "Contact", GetReportTitle(_reportName))
                                ' A critical error code ends the whole loop. Any other bind
                                ' failure skips only this row.
                                If ActiveDirectory.AdHelper.IsCriticalErrorCode(oErrors(0)) Then Exit While
                                If Not IsNothing(oErrors) Then oErrors = Nothing

                            End If

                            ' The cursor advances after both a processed object and a non-critical
                            ' bind failure. Without this step the loop would repeat the same row.
                            oOUsRecordset.MoveNext()

                        End While

                    End If

                End If

            End If

        End If


        ' Whatever is still open is closed here. This point is reached after normal completion,
        ' cancellation, a critical bind error or a failed open, because every branch falls through
        ' to it.
        If oRootADObject.state Then oRootADObject.Close()
        If oOUsRecordset.state Then oOUsRecordset.Close()
        If oADRecordset.state Then oADRecordset.Close()
        If oAuditRecordset.state Then oAuditRecordset.Close()

        If Not IsNothing(oErrors) Then oErrors = Nothing

        ' All COM references are released, so the objects are not held once the method returns.
        oADObject = Nothing

        oRootADObject = Nothing
        oOUsRecordset = Nothing
        oADRecordset = Nothing
        oAuditRecordset = Nothing
        Exit Sub

        MsgBox(Err.Description, MsgBoxStyle.OkOnly, "GetContactTelephonesProp - Error")
        Resume Next

    End Sub


End Class
End Namespace
