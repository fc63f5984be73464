' Builds a report row for each directory object listed in the enumeration database for the current
' host and class. Each row holds the object's name, GUID, SID, readable account name, location and
' description. Rows come from tblADEnum in one Jet database, each listed object is bound through
' its adspath, and results are appended to _tableName in a second Jet database. Class state
' (_hostName, _className, _domainName, _password, _cancelRequested, objProcessingDlg) drives the
' query, the progress text and cancellation. No error stops the method: failures are skipped,
' logged or written as empty fields, and a critical bind error ends the loop.
Namespace MelteRio
Partial Public Class ForeignSecurityPrincipal

    Public Sub GetFSPGeneral(ByRef strADEnumerationDBName As String, ByRef strReportDBName As String, ByRef strAccountName As String)
        ' Every later step relies on this: a failing call just moves on, so Err is cleared before
        ' each step whose Err.Number is tested or whose failure must not affect the next check.
        On Error Resume Next
        Dim cnReportDB As Object
        Dim cnADEnumerationDB As Object
        Dim rsSearchAD As Object
        Dim rsReportDB As Object
        Dim strADsPath As String
        Dim objADsObject As Object
        Dim strSQL As String
        Dim strObjectGUID As String
        Dim objObjGUID() As Byte
        Dim objSID() As Byte
        Dim strSAMAccountName As String
        Dim FSPSID As String
        Dim RetErrorInfo As Object
        Dim strObjectSID As String
        Dim strSID As String
        Dim strObjectName As String
        Dim strDistinguishedName As String
        Dim strObjectType As String
        Dim strReadableName As String

        cnADEnumerationDB = CreateObject("ADODB.Connection")
        cnReportDB = CreateObject("ADODB.Connection")

        objProcessingDlg.SetReportDescription("Collecting '" & GetReportTitle(_reportName) & "' report for '" & _domainName & "'")
        objProcessingDlg.EnableCancelButton(True)

        cnReportDB.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & strReportDBName)

        If cnReportDB.state Then
            rsReportDB = CreateObject("ADODB.Recordset")
            ' The condition 1=2 matches no rows, so this opens an empty recordset that still
            ' carries the table's columns, which AddNew needs; 0 and 2 are ADO forward-only cursor
            ' and pessimistic locking.
            strSQL = "Select * from " & _tableName & " where 1=2"
            rsReportDB.Open(strSQL, cnReportDB, 0, 2)
            If rsReportDB.state Then
                cnADEnumerationDB.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & strADEnumerationDBName)
                If cnADEnumerationDB.state Then
                    rsSearchAD = CreateObject("ADODB.Recordset")
                    ' Read-only (lock type 1) scan of only the enumerated rows whose host and
                    ' class match this report; the values are quoted through Quotes before being
                    ' placed in the SQL.
                    rsSearchAD.Open("Select * from tblADEnum where [HostName] = " & ActiveDirectory.AdHelper.Quotes(_hostName) & " And [ClassName] = " & ActiveDirectory.AdHelper.Quotes(_className), cnADEnumerationDB, 0, 1)
                    If rsSearchAD.state Then
                        ' The loop ends at end of data, on a cancel request, or through Exit Do on
                        ' a critical bind error.
                        Do While Not _cancelRequested And Not rsSearchAD.EOF
                            ' Messages are pumped only when input is pending, which keeps the
                            ' dialog responsive and lets the cancel button set _cancelRequested
                            ' without slowing every row.
                            If ActiveDirectory.AdsConstants.GetInputState() <> 0 Then System.Windows.Forms.Application.DoEvents()
                            strADsPath = rsSearchAD("adspath").Value
                            Err.Clear()
                            ' Binds with the supplied account and the class's _password; on
                            ' failure RetErrorInfo holds the error code and text used in the Else
                            ' branch.
                            If ActiveDirectory.AdHelper.ADsOpenObject(strADsPath, strAccountName, _password, objADsObject, RetErrorInfo) Then
                                objProcessingDlg.SetReportItemDescription("Processing: " & rsSearchAD("Name").Value)
                                Err.Clear()
                                ' Loads the listed attributes into the object's property cache in
                                ' one call before the separate Get calls below.
                                objADsObject.GetInfoEx(New Object() {"cn", "objectGUID", "objectSID", "canonicalName", "description", "msds-PrincipalName"}, 0)

                                Err.Clear()
                                ' Each field is reset before its Get because a failed assignment
                                ' under Resume Next would otherwise keep the previous object's
                                ' value.
                                strObjectName = String.Empty
                                strObjectName = Trim(objADsObject.Get("cn"))
                                ' An empty cn falls back to the object's name property.
                                If ActiveDirectory.AdHelper.ISEmpty(strObjectName) Then
                                    Err.Clear()
                                    strObjectName = objADsObject.name
                                End If

                                Err.Clear()
                                strObjectGUID = String.Empty
                                objObjGUID = objADsObject.Get("objectGUID")
                                ' The GUID bytes are converted only when Get succeeded, so a
                                ' missing objectGUID leaves the field empty.
                                If Err.Number = 0 Then
                                    ActiveDirectory.AdHelper.GetStringGUID(objObjGUID, strObjectGUID)
                                    If Not (IsNothing(objObjGUID)) Then
                                        objObjGUID = Nothing
                                    End If
                                End If
                                Err.Clear()
                                strObjectSID = String.Empty
                                objSID = objADsObject.Get("objectSID")
                                If (Err.Number = 0) Then
                                    ActiveDirectory.AdHelper.GetStringSID(objSID, strObjectSID)
                                    If Not (IsNothing(objSID)) Then
                                        objSID = Nothing
                                    End If
                                End If

                                Err.Clear()

                                FSPSID = String.Empty
                                strSAMAccountName = String.Empty
                                strReadableName = String.Empty

                                ' The SID is read again for the account lookup, because the
                                ' earlier copy was released after conversion.
                                objSID = objADsObject.Get("objectSID")

                                ' When the SID resolves to an account, the resolved name becomes
                                ' the readable name; otherwise msds-PrincipalName is used,
                                ' trimmed.
                                If ActiveDirectory.AdHelper.ConvertSIDToAccountName(objSID, FSPSID, strSAMAccountName) Then
                                    strReadableName = FSPSID
                                    strSID = strSAMAccountName
                                Else
                                    strReadableName = Trim(objADsObject.Get("msds-PrincipalName"))
                                End If

                                Err.Clear()
                                strDistinguishedName = String.Empty
                                strDistinguishedName = rsSearchAD("distinguishedName").Value


                                ' Only when reading distinguishedName from the enumeration row
                                ' raised an error is the canonicalName attribute used instead.
                                If (Err.Number <> 0) Then
                                    strDistinguishedName = objADsObject.Get("canonicalName")
                                End If
                                Err.Clear()

                                strObjectType = ""
                                strObjectType = Trim(objADsObject.Get("description"))

                                Err.Clear()

                                rsReportDB.AddNew()
                                rsReportDB("DomainName") = _domainName
                                rsReportDB("HostName") = _hostName
                                rsReportDB("Object Name") = strObjectName
                                rsReportDB("Readable Name") = strReadableName
                                rsReportDB("Object GUID") = strObjectGUID
                                rsReportDB("Object SID") = strObjectSID
                                rsReportDB("Fully qualified domain name of object") = strDistinguishedName
                                rsReportDB("Description") = strObjectType
                                rsReportDB.Update()
                                ' A failed write is logged and the pending new row is cancelled,
                                ' so the next AddNew starts from a clean record and the scan
                                ' continues.
                                If Err.Number <> 0 Then
                                    Call ActiveDirectory.AdHelper.WriteToLog(Err.Number, Err.Description, _
                                                    "ForeignSecurityPrincipal", GetReportTitle(_reportName))
                                    rsReportDB.CancelUpdate()
                                End If
                                Err.Clear()
                            Else
                                Call ActiveDirectory.AdHelper.SetErrorInfo(_errorSource, _hostName, _hostName, _
                                                            _reportName, _
                                                            "Bind to: " & strADsPath, _
                                                            RetErrorInfo(0), RetErrorInfo(1), _
                                                            "ForeignSecurityPrincipal", GetReportTitle(_reportName))
                                ' Non-critical bind errors are recorded and the scan moves to the
                                ' next row; a critical code stops processing of the remaining
                                ' rows.
                                If (ActiveDirectory.AdHelper.IsCriticalErrorCode(RetErrorInfo(0))) Then Exit Do
                                If Not IsNothing(RetErrorInfo) Then RetErrorInfo = Nothing
                            End If
                            rsSearchAD.MoveNext()
                        Loop
                    End If
                End If
            End If
        End If

        ' Runs on every path, including when a connection never opened; under Resume Next, calls
        ' on objects that were never created fail without effect.
        If cnADEnumerationDB.state Then cnADEnumerationDB.Close()
        If rsSearchAD.state Then rsSearchAD.Close()
        If cnReportDB.state Then cnReportDB.Close()
        If rsReportDB.state Then rsReportDB.Close()

        If Not IsNothing(RetErrorInfo) Then RetErrorInfo = Nothing
        If Not IsNothing(objObjGUID) Then objObjGUID = Nothing
        If Not IsNothing(objSID) Then objSID = Nothing

        objADsObject = Nothing
        cnADEnumerationDB = Nothing
        rsSearchAD = Nothing
        cnReportDB = Nothing
        rsReportDB = Nothing
        Return
ErrHandler:
        MsgBox(Err.Description, MsgBoxStyle.OkOnly, "GetGroupGeneralProp - Error")
        Resume Next
    End Sub

End Class
End Namespace
