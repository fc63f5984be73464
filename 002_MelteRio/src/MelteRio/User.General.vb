' Builds a user report by copying directory users, listed in an enumeration database, into a
' report table and filling each row from attributes read live from the directory. The report
' database is opened first and an empty recordset on _tableName serves as the write target. Then
' tblADEnum rows for the current target host and class are read one at a time, and each object's
' adspath is bound with the given user name and the class's _password. For each bound object,
' single-valued attributes are read once. The multi-valued otherTelephone and url attributes are
' spread across one or more report rows. Class fields supply the domain, host, table and report
' names, the progress dialog and the _stopRequested flag that ends the loop early.
Namespace MelteRio
Partial Public Class User

#Region "Internal Functions"

#Region "Get..."
    ''' <summary>
    ''' Both paths and BindUserName are only read here despite being ByRef. EnumDbPath is the
    ''' database holding tblADEnum, ReportDbPath receives the rows, and BindUserName pairs with the
    ''' _password field for every bind.
    ''' </summary>
    Private Sub ExportDirectoryUsers(ByRef EnumDbPath As String, ByRef ReportDbPath As String, ByRef BindUserName As String)
        ' With Resume Next, any failing statement is skipped and execution continues. For that
        ' reason the code clears Err before each risky call and checks Err().Number immediately
        ' after, so a stale error from an earlier step never decides a later branch.
        On Error Resume Next

        Dim AD, RE As Object
        Dim cADOrs, cRe As Object
        Dim ADsObj As Object
        Dim attributesRetList As Object = Nothing
        Dim bGUID() As Byte
        Dim bSID() As Byte
        Dim ADsObjectPath As String
        Dim sSQL As String
        Dim strFldGN As String
        Dim strFldGUID As String
        Dim strFldSID As String
        Dim strFldFQDN As String
        Dim strFldDN As String
        Dim OuN As String
        Dim InitI As String
        Dim LName As String
        Dim DisplayName As String
        Dim strDSC As String
        Dim strPhone As String
        Dim empID As String
        Dim empNum As String
        Dim OFC As String
        Dim OTP As Object
        Dim OPH As String
        Dim OMB As String
        Dim WWW As Object
        Dim OWW As String
        Dim OWW_Other As String

        AD = Nothing
        cADOrs = Nothing
        RE = Nothing
        cRe = Nothing

        ' Two late-bound ADO connections are used, one for the report database and one for the
        ' enumeration source. Both can be open at once because rows are read from one while being
        ' written to the other.
        AD = CreateObject("ADODB.Connection")
        RE = CreateObject("ADODB.Connection")


        ' The dialog shows the report category and domain being collected, and its cancel button
        ' is enabled for the duration of the run.
        objProcessingDlg.SetReportDescription("Collecting '" & GetReportCategory(_reportName) & "' report for '" & _domainName & "'")
        objProcessingDlg.EnableCancelButton(True)

        '-- Open REPORT Database
        Err().Clear()
        ' A failed open is logged rather than raised. The State check below is what actually
        ' decides whether any work happens.
        RE.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & ReportDbPath)
        If Err().Number <> 0 Then
            ActiveDirectory.AdHelper.WriteToLog(Err().Number, Err().Description, "User", GetReportCategory(_reportName))
        End If

        ' ADO State is nonzero when the connection is open, so CBool turns it into the open/closed
        ' test used throughout this method.
        If CBool(RE.state) = True Then

            '-- Open recordset to Report table
            cRe = CreateObject("ADODB.Recordset")
            ' The condition 1=2 matches no rows, so the recordset carries only the table's column
            ' layout for AddNew. Existing report rows are neither loaded nor changed. Pessimistic
            ' locking makes the recordset updatable.
            sSQL = "Select * from " & _tableName & " where 1=2"
            cRe.Open(sSQL, RE, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockPessimistic)

            If CBool(cRe.state) = True Then

                '-- Open Source database
                Err().Clear()
                ' The source database is opened only after the report target is ready, so nothing
                ' is read unless there is somewhere to write it.
                AD.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & EnumDbPath)
                If Err().Number <> 0 Then
                    ActiveDirectory.AdHelper.WriteToLog(Err().Number, Err().Description, "User", GetReportCategory(_reportName))
                End If

                If CBool(AD.state) = True Then

                    '-- Now just read the database sequentially and write to Report table
                    cADOrs = CreateObject("ADODB.Recordset")

                    ' Only enumeration rows for _targetHostName and _className are read. Quotes
                    ' wraps each value for the SQL text. A forward-only, read-only cursor suffices
                    ' because each row is visited once in order.
                    cADOrs.Open("Select * from tblADEnum where [HostName] = " & ActiveDirectory.AdHelper.Quotes(_targetHostName) & " And [ClassName] = " & ActiveDirectory.AdHelper.Quotes(_className), AD, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockReadOnly)

                    If CBool(cADOrs.state) = True Then

                        ' The loop ends at the last enumeration row, or as soon as _stopRequested
                        ' becomes true. The current object is finished before the flag is checked
                        ' again.
                        Do While ((Not _stopRequested) And (Not cADOrs.EOF))

                            ' Windows messages are pumped only when input is pending. This keeps
                            ' the dialog and its cancel button responsive without calling DoEvents
                            ' on every row.
                            If ActiveDirectory.AdsConstants.GetInputState() <> 0 Then
                                System.Windows.Forms.Application.DoEvents()
                            End If

                            ADsObjectPath = CStr(cADOrs("adspath").Value)

                            Err().Clear()
                            Err().Clear()

                            ' Binding uses the adspath stored in the enumeration row. On failure,
                            ' attributesRetList carries the error code at index 0 and its
                            ' description at index 1, which the else branch reports.
                            If ActiveDirectory.AdHelper.ADsOpenObject(ADsObjectPath, BindUserName, _password, ADsObj, attributesRetList) = True Then

                                objProcessingDlg.SetReportItemDescription("Processing: " & cADOrs("Name").Value)

                                Err().Clear()
                                With ADsObj
                                    ' GetInfoEx loads all listed attributes into the object's
                                    ' property cache in one round trip. The Get and GetEx calls
                                    ' below then read from that cache.
                                    .GetInfoEx(New Object() {"ou", "objectGUID", "objectSID", "cn", "canonicalName", "givenName", "initials", "sn", "displayName", "description", "physicalDeliveryOfficeName", "telephoneNumber", "otherTelephone", "mail", "wWWHomePage", "url", "employeeID", "employeeNumber"}, 0)
                                End With

                                Err().Clear()
                                ' The name comes from cn. If cn is absent or blank, the object's
                                ' own Name property is used instead.
                                strFldGN = String.Empty 'gn
                                With ADsObj
                                    strFldGN = Trim(.Get("cn"))
                                End With

                                If ActiveDirectory.AdHelper.ISEmpty(strFldGN) = True Then
                                    Err().Clear()
                                    strFldGN = ADsObj.name
                                End If


                                'objectGUID
                                Err().Clear()
                                ' objectGUID arrives as a byte array and GetStringGUID turns it
                                ' into text. If Get failed, Err is set, the conversion is skipped,
                                ' and the column is written as an empty string.
                                strFldGUID = String.Empty
                                With ADsObj
                                    bGUID = CType(.Get("objectGUID"), Byte())
                                End With

                                If Err().Number = 0 Then
                                    ActiveDirectory.AdHelper.GetStringGUID(bGUID, strFldGUID)
                                    If Not IsNothing(bGUID) Then bGUID = Nothing
                                End If


                                'ObjectSID
                                Err().Clear()
                                ' objectSID follows the same pattern as the GUID: the bytes are
                                ' converted by GetStringSID only when the read succeeded, and are
                                ' otherwise left empty.
                                strFldSID = String.Empty
                                With ADsObj
                                    bSID = CType(.Get("objectSID"), Byte())
                                End With

                                If Err().Number = 0 Then
                                    ActiveDirectory.AdHelper.GetStringSID(bSID, strFldSID)
                                    If Not IsNothing(bSID) Then bSID = Nothing
                                End If


                                Err().Clear()
                                ' The canonical name is preferred. When the read fails, the
                                ' distinguished name from the enumeration row fills this column,
                                ' so it is never left blank just because canonicalName is missing.
                                strFldFQDN = String.Empty
                                With ADsObj
                                    strFldFQDN = CType(.Get("canonicalName"), String)
                                End With

                                If Err().Number <> 0 Then
                                    strFldFQDN = CStr(cADOrs("distinguishedName").Value)
                                End If


                                ' The distinguished name is always taken from the enumeration row,
                                ' not from the bound object.
                                strFldDN = String.Empty
                                strFldDN = CStr(cADOrs("distinguishedName").Value)

                                '+++++++++++++++++++++++++++++++++++
                                Err().Clear()
                                ' Each single-valued field is reset to empty before its Get. An
                                ' attribute that is not set on this user therefore writes an empty
                                ' string instead of the previous user's value. The same
                                ' reset-then-read pattern repeats for every field down to the
                                ' telephone number.
                                OuN = String.Empty
                                With ADsObj
                                    OuN = Trim(.Get("givenName"))
                                End With

                                Err().Clear()
                                InitI = String.Empty
                                With ADsObj
                                    InitI = Trim(.Get("initials"))
                                End With

                                Err().Clear()
                                LName = String.Empty
                                With ADsObj
                                    LName = Trim(.Get("sn"))
                                End With

                                Err().Clear()
                                DisplayName = String.Empty
                                With ADsObj
                                    DisplayName = Trim(.Get("displayName"))
                                End With

                                Err().Clear()
                                strDSC = String.Empty
                                With ADsObj
                                    strDSC = Trim(.Get("description"))
                                End With

                                Err().Clear()
                                empID = String.Empty
                                With ADsObj
                                    empID = Trim(.Get("employeeID"))
                                End With

                                Err().Clear()
                                empNum = String.Empty
                                With ADsObj
                                    empNum = Trim(.Get("employeeNumber"))
                                End With

                                Err().Clear()
                                OFC = String.Empty
                                With ADsObj
                                    OFC = Trim(.Get("physicalDeliveryOfficeName"))
                                End With

                                Err().Clear()
                                strPhone = String.Empty
                                With ADsObj
                                    strPhone = Trim(.Get("telephoneNumber"))
                                End With

                                '**************************
                                Err().Clear()
                                ' GetEx returns an array even for a single value. An error here
                                ' means the user has no otherTelephone values, which is recorded
                                ' in OPH_exist rather than in the array itself.
                                OPH = String.Empty
                                Dim OPH_exist As Boolean = True
                                With ADsObj
                                    OTP = .GetEx("otherTelephone")
                                End With
                                If Err().Number <> 0 Then
                                    OPH_exist = False
                                End If
                                '**********************
                                Err().Clear()
                                OMB = String.Empty
                                With ADsObj
                                    OMB = Trim(.Get("mail"))
                                End With

                                Err().Clear()
                                OWW = String.Empty
                                With ADsObj
                                    OWW = Trim(.Get("wWWHomePage"))
                                End With

                                '**************************
                                Err().Clear()
                                ' url is read the same way into WWW, and its presence is recorded
                                ' in OWW_Other_Exist.
                                OWW_Other = String.Empty
                                Dim OWW_Other_Exist As Boolean = True
                                With ADsObj
                                    WWW = .GetEx("url")
                                End With
                                If Err().Number <> 0 Then
                                    OWW_Other_Exist = False
                                End If
                                '**********************

                                Err().Clear()
                                ' This value is the highest index to loop over, taken as the
                                ' larger UBound of the two arrays that exist. For example, with
                                ' three other phones (UBound 2) and one url (UBound 0), the loop
                                ' runs 0 to 2 and writes three rows; rows 1 and 2 get an empty
                                ' url. A value of -1 means neither attribute exists and selects
                                ' the single-row branch.
                                Dim largerOtherPhoneArraySize As Short = 1
                                If OPH_exist = False And OWW_Other_Exist = False Then
                                    largerOtherPhoneArraySize = -1
                                ElseIf OPH_exist = True And OWW_Other_Exist = True Then
                                    If UBound(OTP) >= UBound(WWW) Then
                                        largerOtherPhoneArraySize = CShort(UBound(OTP))
                                    Else
                                        largerOtherPhoneArraySize = CShort(UBound(WWW))
                                    End If
                                ElseIf OPH_exist = True And OWW_Other_Exist = False Then
                                    largerOtherPhoneArraySize = CShort(UBound(OTP))
                                ElseIf OPH_exist = False And OWW_Other_Exist = True Then
                                    largerOtherPhoneArraySize = CShort(UBound(WWW))
                                End If

                                If largerOtherPhoneArraySize <> -1 Then
                                    ' Each pass writes one report row that repeats every
                                    ' single-valued field. The pass pairs the Ith other phone with
                                    ' the Ith url, and whichever list is shorter contributes empty
                                    ' strings once its values run out.
                                    For I As Short = 0 To largerOtherPhoneArraySize
                                        'otherTelephone
                                        If I > UBound(OTP) Then
                                            OPH = ""
                                        Else
                                            OPH = CStr(OTP(I))
                                        End If
                                        'url
                                        If I > UBound(WWW) Then
                                            OWW_Other = ""
                                        Else
                                            OWW_Other = CStr(WWW(I))
                                        End If

                                        Err().Clear()
                                        ' AddNew followed by Update commits one row. If anything
                                        ' in between fails, the error is logged and CancelUpdate
                                        ' discards the half-filled row, so the next AddNew starts
                                        ' from a clean edit state.
                                        cRe.AddNew()
                                        cRe("DomainName") = _domainName
                                        cRe("HostName") = _hostName
                                        cRe("TargetHostName") = _targetHostName

                                        cRe("Object Name") = strFldGN
                                        cRe("Object GUID") = strFldGUID
                                        cRe("Object SID") = strFldSID
                                        cRe("Fully qualified domain name of object") = strFldFQDN
                                        cRe("Distinguished Name") = strFldDN
                                        cRe("First Name").Value = OuN
                                        cRe("Initials").Value = InitI
                                        cRe("Last Name").Value = LName
                                        cRe("Display Name").Value = DisplayName
                                        cRe("Description").Value = strDSC
                                        cRe("Employee ID").Value = empID
                                        cRe("Employee Number").Value = empNum
                                        cRe("Office").Value = OFC
                                        cRe("Telephone Number").Value = strPhone
                                        cRe("Phone Numbers (Others)").Value = OPH
                                        cRe("E-mail").Value = OMB
                                        cRe("Web Page").Value = OWW
                                        cRe("Web Page Address (Others)").Value = OWW_Other

                                        cRe.Update()

                                        If Err().Number <> 0 Then
                                            ActiveDirectory.AdHelper.WriteToLog(Err().Number, Err().Description, "User", GetReportCategory(_reportName))
                                            cRe.CancelUpdate()
                                        End If

                                        Err().Clear()

                                    Next
                                Else
                                    ' When the user has neither otherTelephone nor url values,
                                    ' exactly one row is written with both of those columns empty.
                                    ' This way every bound user still appears in the report.
                                    Err().Clear()
                                    cRe.AddNew()
                                    cRe("DomainName") = _domainName
                                    cRe("HostName") = _hostName
                                    cRe("TargetHostName") = _targetHostName

                                    cRe("Object Name") = strFldGN
                                    cRe("Object GUID") = strFldGUID
                                    cRe("Object SID") = strFldSID
                                    cRe("Fully qualified domain name of object") = strFldFQDN
                                    cRe("Distinguished Name") = strFldDN
                                    cRe("First Name").Value = OuN
                                    cRe("Initials").Value = InitI
                                    cRe("Last Name").Value = LName
                                    cRe("Display Name").Value = DisplayName
                                    cRe("Description").Value = strDSC
                                    cRe("Employee ID").Value = empID
                                    cRe("Employee Number").Value = empNum
                                    cRe("Office").Value = OFC
                                    cRe("Telephone Number").Value = strPhone
                                    cRe("Phone Numbers (Others)").Value = OPH
                                    cRe("E-mail").Value = OMB
                                    cRe("Web Page").Value = OWW
                                    cRe("Web Page Address (Others)").Value = OWW_Other

                                    cRe.Update()

                                    ' A failed write is logged and the pending row is cancelled,
                                    ' just as in the multi-row loop.
                                    If Err().Number <> 0 Then
                                        ActiveDirectory.AdHelper.WriteToLog(Err().Number, Err().Description, "User", GetReportCategory(_reportName))
                                        cRe.CancelUpdate()
                                    End If

                                    Err().Clear()
                                End If
                                ' The arrays are released after each user so that one user's
                                ' multi-valued attributes cannot carry over to the next.
                                If Not IsNothing(OTP) Then OTP = Nothing
                                If Not IsNothing(WWW) Then WWW = Nothing

                            Else
                                ' The bind failure is recorded with its error code and
                                ' description. A code judged critical ends the whole loop; any
                                ' other failure skips just this object and moves on.
                                ActiveDirectory.AdHelper.SetErrorInfo(_errorSource, _hostName, _hostName, _reportName, "Bind to: " & ADsObjectPath, attributesRetList(0), attributesRetList(1), "User", GetReportCategory(_reportName))

                                If ActiveDirectory.AdHelper.IsCriticalErrorCode(attributesRetList(0)) = True Then
                                    Exit Do
                                End If
                                If Not IsNothing(attributesRetList) Then attributesRetList = Nothing
                            End If


                            ' MoveNext runs after both successful and failed binds, so one
                            ' unreachable object does not stop the loop from advancing.
                            cADOrs.MoveNext()
                        Loop
                    End If
                End If
            End If
        End If

        ' Each connection and recordset is closed only if its State shows it open. This covers
        ' paths where an open failed or the loop ended early.
        If CBool(AD.state) = True Then AD.Close()
        If CBool(cADOrs.state) = True Then cADOrs.Close()

        If CBool(RE.state) = True Then RE.Close()
        If CBool(cRe.state) = True Then cRe.Close()


        ' References are dropped at the end so the COM objects and arrays are released once the
        ' report run finishes.
        If Not IsNothing(attributesRetList) Then attributesRetList = Nothing
        If Not IsNothing(bGUID) Then bGUID = Nothing
        If Not IsNothing(bSID) Then bSID = Nothing

        ADsObj = Nothing
        AD = Nothing
        cADOrs = Nothing
        RE = Nothing
        cRe = Nothing

        ' Exit Sub returns before the labeled block that follows.
        Exit Sub

GetUserGeneralProp_Error:
        MsgBox(Err().Description, MsgBoxStyle.OkOnly, "GetUserGeneralProp - Error")
        Resume Next
    End Sub
#End Region

#End Region

End Class
End Namespace
