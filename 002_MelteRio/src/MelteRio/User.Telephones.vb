Namespace MelteRio
Partial Public Class User

#Region "Private functions"

    ''' <summary>
    ''' Exports the telephone details of every User listed in tblADEnum for _targetHostName and
    ''' _className. pEnumDbName is the enumeration database that is read, and pReportDbName is the
    ''' database holding the report table _tableName that is written. pUserName and _password are
    ''' passed to every bind.
    ''' </summary>
    Private Sub ExportUserTelephones(ByRef pEnumDbName As String, ByRef pReportDbName As String, ByRef pUserName As String)
        ' On Error Resume Next governs the whole method: a failing statement is skipped and
        ' execution continues. Each ADSI read is checked through Err.Number and then cleared, so a
        ' missing attribute never stops the export of an account.
        On Error Resume Next

        'Purpose : Retrieve Telephones properties of User object
        'objClass:
        '          Telephone (Telephones)
        '          Phone_Numbers (0..3)

        'Define variables
        Dim SQLQuery As String

        ' objRs reads the enumeration rows from pEnumDbName, and objRs2 appends report rows to
        ' _tableName in pReportDbName.
        Dim objRs As Object
        Dim objRs2 As Object

        ' IReturn is -1 for the single-row case. Otherwise it is the last row index of the For
        ' loop.
        Dim IReturn As Short
        Dim i As Short

        Dim strADsPath As String

        Dim strHomePhone As String
        Dim strOtherHomePhone As String

        Dim strPager As String
        Dim strOtherPager As String

        Dim strMobile As String
        Dim strOtherMobile As String

        Dim strFcsimileTelephoneNumber As String
        Dim strOtherFcsimileTelephoneNumber As String

        Dim strIPPhone As String
        Dim strOtherIPPhone As String

        Dim strNotes As String

        Dim strDN As String
        Dim strName As String
        Dim strDisplayName As String
        Dim strGUID As String
        Dim strSID As String

        Dim pADsObj As Object

        ' These hold the arrays returned by GetEx for the multi-valued "Others" attributes, or
        ' Nothing after the per-account reset.
        Dim vCurrentGroupVALUEOtherHomePhone As Object
        Dim vCurrentGroupVALUEOtherPager As Object
        Dim vCurrentGroupVALUEOtherMobile As Object
        Dim vCurrentGroupVALUEOtherFacsimileTelephoneNumber As Object
        Dim vCurrentGroupVALUEOtherIpPhone As Object

        ' This receives bind error details from ADsOpenObject: the code at index 0 and the
        ' description at index 1.
        Dim varErrorInfo As Object = Nothing
        Dim ADOConnection_Enum As Object
        Dim ADOConnection_Report As Object


        Dim bIsHomePhoneEx As Boolean
        Dim bIsPagerEx As Boolean
        Dim bIsMobileEx As Boolean
        Dim bIsFcsimileTelephoneNumberEx As Boolean
        Dim bIsIPPhoneEx As Boolean

        Dim byteGUID() As Byte
        Dim byteSID() As Byte

        'Initialization
        ADOConnection_Enum = Nothing
        objRs = Nothing
        ADOConnection_Report = Nothing
        objRs2 = Nothing

        'Open the Database pTmpDBName.MDB
        'This Database is used to store Objects and their properties
        ADOConnection_Enum = CreateObject("ADODB.Connection")
        ' Both connections are created before either is opened, so the state checks at the end
        ' always have an object to test.
        ADOConnection_Report = CreateObject("ADODB.Connection")

        'Initialize progression dialog
        objProcessingDlg.SetReportDescription("Collecting '" & GetReportCategory(_reportName) & "' report for '" & _domainName & "'")
        'Enable cancel button of progression dialog
        objProcessingDlg.EnableCancelButton(True)
        'Open connection to the LDAP Database
        ADOConnection_Report.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & pReportDbName)

        'If the LDAP Database can be opened
        If (ADOConnection_Report.state) Then
            'Create new ADO recordset showing contents of class
            objRs2 = CreateObject("ADODB.Recordset")
            'Does the class contains any object ?

            SQLQuery = "Select * from " & _tableName & " where 1=2"
            ' The "where 1=2" filter opens the report table with no rows, only to append new
            ' records through AddNew. Cursor 0 is forward-only and lock 2 is pessimistic, which
            ' allows writing.
            objRs2.Open(SQLQuery, ADOConnection_Report, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockPessimistic)

            ' The enumeration database is opened only when the report recordset is open. Without a
            ' place to write rows, no account is read.
            If (objRs2.state) Then
                ADOConnection_Enum.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & pEnumDbName)
                'If the NetMessage Database can be opened
                If (ADOConnection_Enum.state) Then
                    'Create new ADO recordset showing contents of class
                    objRs = CreateObject("ADODB.Recordset")
                    'Retrieve every object of tblADEnum class
                    objRs.Open("Select * from tblADEnum where [HostName] = " & ActiveDirectory.AdHelper.Quotes(_targetHostName) & " And [ClassName] = " & ActiveDirectory.AdHelper.Quotes(_className), ADOConnection_Enum, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockReadOnly)
                    'Select the first object of the class
                    If (objRs.state) Then
                        'While not reach the last object of the class
                        While Not _stopRequested And Not objRs.EOF
                            'Check keyboard to see if the user want to interrupt processing
                            If (ActiveDirectory.AdsConstants.GetInputState() <> 0) Then
                                ' DoEvents runs only while input is pending. This lets the cancel
                                ' button of the progress dialog set _stopRequested, which the
                                ' While condition tests before the next account.
                                System.Windows.Forms.Application.DoEvents()
                            End If

                            'Retrieve adspath value in order to retrieve
                            'further information via ADSI functions

                            'Get ADsPath from table
                            strADsPath = objRs("adspath").Value

                            'Clear error buffer
                            Err.Clear()

                            'Clear error buffer
                            Err.Clear()


                            ' A failed bind leaves the error code in element 0 and its text in
                            ' element 1 of varErrorInfo. The Else branch reads both.
                            If (ActiveDirectory.AdHelper.ADsOpenObject(strADsPath, pUserName, _password, pADsObj, varErrorInfo)) Then

                                'Update progression dialog
                                objProcessingDlg.SetReportItemDescription("Processing: " & objRs("Name").Value)

                                'Clear error buffer
                                Err.Clear()

                                'Retrieve properties values in cache ...
                                pADsObj.GetInfoEx(New Object() {"cn", "objectGUID", "objectSID", "canonicalName", "displayName", "homephone", "otherHomePhone", "pager", "otherPager", "mobile", "otherMobile", "facsimileTelephoneNumber", "otherFacsimileTelephoneNumber", "ipPhone", "otherIpPhone", "info"}, 0)

                                'Clear error buffer
                                Err.Clear()


                                '
                                'Retrieve properties values ...
                                '


                                'Retrieve the value of the "cn" attribute
                                strName = String.Empty
                                ' Each value is reset to String.Empty before its Get. When Get
                                ' fails, Resume Next skips the assignment, so without the reset
                                ' the previous account's value would be written for this account.
                                strName = Trim(pADsObj.Get("cn"))
                                'Did the "Name" property is known ?
                                If (ActiveDirectory.AdHelper.ISEmpty(strName)) Then
                                    'Clear error buffer
                                    Err.Clear()
                                    ' When cn is empty or unreadable, the ADSI Name property (the
                                    ' object's relative name) is used as the object name.
                                    strName = pADsObj.name
                                End If

                                'Clear error buffer
                                Err.Clear()

                                strGUID = String.Empty
                                ' The byte array is converted to text only when Get succeeded.
                                ' Otherwise strGUID stays empty in the row.
                                byteGUID = pADsObj.Get("objectGUID")
                                If Err.Number = 0 Then
                                    Call ActiveDirectory.AdHelper.GetStringGUID(byteGUID, strGUID)

                                    If Not (IsNothing(byteGUID)) Then
                                        byteGUID = Nothing
                                    End If
                                End If

                                'Clear error buffer
                                Err.Clear()


                                'Retrieve the value of the "objectSID" property
                                strSID = String.Empty
                                ' As with the GUID, the SID is converted only after a successful
                                ' Get. An unreadable SID leaves an empty column.
                                byteSID = pADsObj.Get("objectSID")
                                If Err.Number = 0 Then
                                    Call ActiveDirectory.AdHelper.GetStringSID(byteSID, strSID)

                                    If Not (IsNothing(byteSID)) Then
                                        byteSID = Nothing
                                    End If
                                End If

                                'Clear error buffer
                                Err.Clear()

                                'Retrieve the value of the "canonicalName" property
                                strDN = String.Empty
                                ' When canonicalName cannot be read, the distinguishedName stored
                                ' in the enumeration row is used instead. This column can
                                ' therefore hold either form.
                                strDN = pADsObj.Get("canonicalName")
                                If Err.Number <> 0 Then
                                    'LDAP query on this forest do not retrieve any existing value for
                                    '"canonicalName" (Ex: Global Catalog port)
                                    strDN = objRs("distinguishedName").Value
                                End If

                                'Clear error buffer
                                Err.Clear()

                                'Retrieve the value of the "display name" property
                                strDisplayName = String.Empty
                                strDisplayName = Trim(pADsObj.Get("displayName"))

                                'Clear error buffer
                                Err.Clear()

                                'Get value of property "Home"   (TELEPHONE_HOME)
                                strHomePhone = String.Empty
                                ' Home, Pager, Mobile, Fax and IP Phone are single-valued and read
                                ' with Get. Their "Others" counterparts are multi-valued and read
                                ' with GetEx.
                                strHomePhone = Trim(pADsObj.Get("homephone"))

                                'Clear error buffer
                                Err.Clear()

                                'Get value of property "Home Phone (Others)"
                                strOtherHomePhone = String.Empty
                                ' The flag is set to True before GetEx and turned to False only
                                ' when GetEx raises an error, meaning the attribute has no value
                                ' on this object.
                                bIsHomePhoneEx = True
                                vCurrentGroupVALUEOtherHomePhone = pADsObj.GetEx("otherHomePhone")

                                If Err.Number <> 0 Then
                                    'Attribute does not exist in AD
                                    bIsHomePhoneEx = False
                                End If

                                'Clear error buffer
                                Err.Clear()

                                'Get value of property "Pager"  (TELEPHONE_PAGER)
                                strPager = String.Empty
                                strPager = Trim(pADsObj.Get("pager"))

                                'Clear error buffer
                                Err.Clear()

                                'Get value of property "Pager Number (Others)"
                                strOtherPager = String.Empty
                                bIsPagerEx = True
                                vCurrentGroupVALUEOtherPager = pADsObj.GetEx("otherPager")

                                If Err.Number <> 0 Then
                                    'Attribute does not exist in AD
                                    bIsPagerEx = False
                                End If

                                'Clear error buffer
                                Err.Clear()


                                'Get value of property "Mobile"
                                strMobile = String.Empty
                                strMobile = Trim(pADsObj.Get("mobile"))

                                'Clear error buffer
                                Err.Clear()


                                'Get value of property "Mobile Number (Others)"
                                strOtherMobile = String.Empty
                                bIsMobileEx = True
                                vCurrentGroupVALUEOtherMobile = pADsObj.GetEx("otherMobile")

                                If Err.Number <> 0 Then
                                    'Attribute does not exist in AD
                                    bIsMobileEx = False
                                End If

                                'Clear error buffer
                                Err.Clear()


                                'Get value of property "Fax"   (TELEPHONE_FAX)

                                strFcsimileTelephoneNumber = String.Empty
                                strFcsimileTelephoneNumber = Trim(pADsObj.Get("facsimileTelephoneNumber"))

                                'Clear error buffer
                                Err.Clear()

                                'Get value of property "Fax Number (Others)"
                                strOtherFcsimileTelephoneNumber = String.Empty
                                bIsFcsimileTelephoneNumberEx = True
                                vCurrentGroupVALUEOtherFacsimileTelephoneNumber = pADsObj.GetEx("otherFacsimileTelephoneNumber")

                                If Err.Number <> 0 Then
                                    'Attribute does not exist in AD
                                    bIsFcsimileTelephoneNumberEx = False
                                End If

                                'Clear error buffer
                                Err.Clear()


                                'Get value of property "IP Phone"
                                strIPPhone = String.Empty
                                strIPPhone = Trim(pADsObj.Get("ipPhone"))

                                'Clear error buffer
                                Err.Clear()

                                'Get value of property "IP Phone Number (Others)"
                                strOtherIPPhone = String.Empty
                                bIsIPPhoneEx = True
                                vCurrentGroupVALUEOtherIpPhone = pADsObj.GetEx("otherIpPhone")

                                If Err.Number <> 0 Then
                                    'Attribute does not exist in AD
                                    bIsIPPhoneEx = False
                                End If

                                'Clear error buffer
                                Err.Clear()

                                'Get Notes value
                                strNotes = String.Empty
                                ' The info attribute fills the "Notes" column. It is trimmed like
                                ' the other single-valued values.
                                strNotes = Trim(pADsObj.Get("info"))

                                ' This default is replaced in both branches below when at least
                                ' one "Others" attribute was found.
                                IReturn = 1

                                'Clear error buffer
                                Err.Clear()

                                ' When none of the five "Others" attributes could be read, IReturn
                                ' becomes -1. The Else branch then writes exactly one row, whose
                                ' "Others" columns stay empty because they were reset above.
                                If Not bIsHomePhoneEx And Not bIsMobileEx And Not bIsPagerEx And Not bIsFcsimileTelephoneNumberEx And Not bIsIPPhoneEx Then
                                    IReturn = -1
                                Else

                                    If IsNothing(vCurrentGroupVALUEOtherHomePhone) Then vCurrentGroupVALUEOtherHomePhone = New Object() {}
                                    If IsNothing(vCurrentGroupVALUEOtherPager) Then vCurrentGroupVALUEOtherPager = New Object() {}
                                    If IsNothing(vCurrentGroupVALUEOtherMobile) Then vCurrentGroupVALUEOtherMobile = New Object() {}
                                    If IsNothing(vCurrentGroupVALUEOtherFacsimileTelephoneNumber) Then vCurrentGroupVALUEOtherFacsimileTelephoneNumber = New Object() {}
                                    If IsNothing(vCurrentGroupVALUEOtherIpPhone) Then vCurrentGroupVALUEOtherIpPhone = New Object() {}

                                    'Initialize Arrays indexes
                                    If (UBound(vCurrentGroupVALUEOtherHomePhone) >= UBound(vCurrentGroupVALUEOtherPager)) And (UBound(vCurrentGroupVALUEOtherHomePhone) >= UBound(vCurrentGroupVALUEOtherMobile)) And (UBound(vCurrentGroupVALUEOtherHomePhone) >= UBound(vCurrentGroupVALUEOtherFacsimileTelephoneNumber)) And (UBound(vCurrentGroupVALUEOtherHomePhone) >= UBound(vCurrentGroupVALUEOtherIpPhone)) Then
                                        ' The loop bound is the upper bound of one of the "Others"
                                        ' arrays, chosen by the comparisons in this chain.
                                        ' Example: otherHomePhone with 3 values (UBound 2) and
                                        ' otherPager with 1 value (UBound 0) give IReturn 2, so
                                        ' three rows are written.
                                        IReturn = UBound(vCurrentGroupVALUEOtherHomePhone)
                                    ElseIf (UBound(vCurrentGroupVALUEOtherPager) >= UBound(vCurrentGroupVALUEOtherHomePhone)) And (UBound(vCurrentGroupVALUEOtherPager) >= UBound(vCurrentGroupVALUEOtherMobile)) And (UBound(vCurrentGroupVALUEOtherPager) >= UBound(vCurrentGroupVALUEOtherFacsimileTelephoneNumber)) And (UBound(vCurrentGroupVALUEOtherPager) >= UBound(vCurrentGroupVALUEOtherIpPhone)) Then
                                        IReturn = UBound(vCurrentGroupVALUEOtherPager)
                                    ElseIf (UBound(vCurrentGroupVALUEOtherMobile) >= UBound(vCurrentGroupVALUEOtherHomePhone)) And (UBound(vCurrentGroupVALUEOtherMobile) > UBound(vCurrentGroupVALUEOtherPager)) And (UBound(vCurrentGroupVALUEOtherMobile) >= UBound(vCurrentGroupVALUEOtherFacsimileTelephoneNumber)) And (UBound(vCurrentGroupVALUEOtherMobile) >= UBound(vCurrentGroupVALUEOtherIpPhone)) Then
                                        IReturn = UBound(vCurrentGroupVALUEOtherMobile)
                                    ElseIf (UBound(vCurrentGroupVALUEOtherFacsimileTelephoneNumber) >= UBound(vCurrentGroupVALUEOtherHomePhone)) And (UBound(vCurrentGroupVALUEOtherFacsimileTelephoneNumber) > UBound(vCurrentGroupVALUEOtherPager)) And (UBound(vCurrentGroupVALUEOtherFacsimileTelephoneNumber) > UBound(vCurrentGroupVALUEOtherMobile)) And (UBound(vCurrentGroupVALUEOtherFacsimileTelephoneNumber) >= UBound(vCurrentGroupVALUEOtherIpPhone)) Then
                                        IReturn = UBound(vCurrentGroupVALUEOtherFacsimileTelephoneNumber)
                                    ElseIf (UBound(vCurrentGroupVALUEOtherIpPhone) >= UBound(vCurrentGroupVALUEOtherHomePhone)) And (UBound(vCurrentGroupVALUEOtherIpPhone) > UBound(vCurrentGroupVALUEOtherPager)) And (UBound(vCurrentGroupVALUEOtherIpPhone) > UBound(vCurrentGroupVALUEOtherMobile)) And (UBound(vCurrentGroupVALUEOtherIpPhone) >= UBound(vCurrentGroupVALUEOtherFacsimileTelephoneNumber)) Then
                                        IReturn = UBound(vCurrentGroupVALUEOtherIpPhone)
                                    End If
                                End If


                                'Inserting the object
                                If (IReturn <> -1) Then
                                    ' One row is written per index from 0 to IReturn, so an
                                    ' account produces IReturn + 1 rows. The single-valued fields
                                    ' (name, GUID, SID, Home, Pager, Mobile, Fax, IP Phone, Notes)
                                    ' are repeated on every row, and only the "Others" columns
                                    ' change.
                                    For i = 0 To IReturn
                                        ' A shorter list past its last index gives an empty string
                                        ' instead of being indexed. In the example above, rows 1
                                        ' and 2 show an empty "Pager Number (Others)".
                                        If (i > UBound(vCurrentGroupVALUEOtherHomePhone)) Then
                                            strOtherHomePhone = ""
                                        Else
                                            strOtherHomePhone = vCurrentGroupVALUEOtherHomePhone(i)
                                        End If
                                        If (i > UBound(vCurrentGroupVALUEOtherPager)) Then
                                            strOtherPager = ""
                                        Else
                                            strOtherPager = vCurrentGroupVALUEOtherPager(i)
                                        End If
                                        If (i > UBound(vCurrentGroupVALUEOtherMobile)) Then
                                            strOtherMobile = ""
                                        Else
                                            strOtherMobile = vCurrentGroupVALUEOtherMobile(i)
                                        End If
                                        If (i > UBound(vCurrentGroupVALUEOtherFacsimileTelephoneNumber)) Then
                                            strOtherFcsimileTelephoneNumber = ""
                                        Else
                                            strOtherFcsimileTelephoneNumber = vCurrentGroupVALUEOtherFacsimileTelephoneNumber(i)
                                        End If
                                        If (i > UBound(vCurrentGroupVALUEOtherIpPhone)) Then
                                            strOtherIPPhone = ""
                                        Else
                                            strOtherIPPhone = vCurrentGroupVALUEOtherIpPhone(i)
                                        End If

                                        'Clear error buffer
                                        Err.Clear()


                                        'Adding a New record in class recordset
                                        objRs2.AddNew()

                                        'Set name of the domain where the objects are based on
                                        objRs2("DomainName").Value = _domainName
                                        'Set Host name of the Workstation where the object resides/located
                                        objRs2("HostName").Value = _hostName
                                        'Set the name of the object
                                        objRs2("Object Name").Value = strName
                                        objRs2("Object GUID") = strGUID
                                        objRs2("Object SID") = strSID
                                        objRs2("Fully qualified domain name of object") = strDN

                                        'Set value for "Display Name" property
                                        objRs2("Display Name").Value = strDisplayName

                                        'Set Value for "Home" property
                                        objRs2("Home").Value = strHomePhone

                                        'Set Value for "Home Phone (Others)" property
                                        objRs2("Home Phone (Others)").Value = strOtherHomePhone

                                        'Set Value for "Pager" property
                                        objRs2("Pager").Value = strPager
                                        'Set Value for "Pager Number (Others)" property
                                        objRs2("Pager Number (Others)").Value = strOtherPager

                                        'Set Value for "Mobile" property
                                        objRs2("Mobile").Value = strMobile
                                        'Set Value for "Mobile Number (Others)" property
                                        objRs2("Mobile Number (Others)").Value = strOtherMobile

                                        'Set Value for "Fax" property
                                        objRs2("Fax").Value = strFcsimileTelephoneNumber
                                        'Set Value for "Fax Number (Others)" property
                                        objRs2("Fax Number (Others)").Value = strOtherFcsimileTelephoneNumber

                                        'Set Value for "IP Phone" property
                                        objRs2("IP Phone").Value = strIPPhone
                                        'Set Value for "IP Phone Number (Others)" property
                                        objRs2("IP Phone Number (Others)").Value = strOtherIPPhone

                                        'Set Value for "Notes" property
                                        objRs2("Notes").Value = strNotes

                                        'Update database
                                        objRs2.Update()

                                        ' A failed Update is logged and the pending AddNew is
                                        ' cancelled. Only this row is lost, and the next AddNew
                                        ' starts from a clean record.
                                        If (Err.Number <> 0) Then
                                            ActiveDirectory.AdHelper.WriteToLog(Err.Number, Err.Description, "User", GetReportCategory(_reportName))
                                            objRs2.CancelUpdate()
                                        End If

                                        'Clear error buffer
                                        Err.Clear()
                                    Next i
                                Else

                                    'Clear error buffer
                                    Err.Clear()


                                    'Adding a New record in class recordset
                                    objRs2.AddNew()


                                    'Set name of the domain where the objects are based on
                                    objRs2("DomainName").Value = _domainName

                                    'Set Host name of the Workstation where the object resides/located
                                    objRs2("HostName").Value = _hostName


                                    'Set the name of the object
                                    objRs2("Object Name").Value = strName

                                    objRs2("Object GUID") = strGUID
                                    objRs2("Object SID") = strSID
                                    objRs2("Fully qualified domain name of object") = strDN

                                    'Set value for "Display Name" property
                                    objRs2("Display Name").Value = strDisplayName

                                    'Set Value for "Home" property
                                    objRs2("Home").Value = strHomePhone

                                    'Set Value for "Home Phone (Others)" property
                                    objRs2("Home Phone (Others)").Value = strOtherHomePhone

                                    'Set Value for "Pager" property
                                    objRs2("Pager").Value = strPager
                                    'Set Value for "Pager Number (Others)" property
                                    objRs2("Pager Number (Others)").Value = strOtherPager


                                    'Set Value for "Mobile" property
                                    objRs2("Mobile").Value = strMobile
                                    'Set Value for "Mobile Number (Others)" property
                                    objRs2("Mobile Number (Others)").Value = strOtherMobile

                                    'Set Value for "Fax" property
                                    objRs2("Fax").Value = strFcsimileTelephoneNumber
                                    'Set Value for "Fax Number (Others)" property
                                    objRs2("Fax Number (Others)").Value = strOtherFcsimileTelephoneNumber

                                    'Set Value for "IP Phone" property
                                    objRs2("IP Phone").Value = strIPPhone
                                    'Set Value for "IP Phone Number (Others)" property
                                    objRs2("IP Phone Number (Others)").Value = strOtherIPPhone

                                    'Set Value for "Notes" property
                                    objRs2("Notes").Value = strNotes

                                    'Update database
                                    objRs2.Update()

                                    ' As in the loop, a failed Update is logged and the pending
                                    ' record is cancelled before the next account.
                                    If (Err.Number <> 0) Then
                                        Call ActiveDirectory.AdHelper.WriteToLog(Err.Number, Err.Description, "User", GetReportCategory(_reportName))
                                        Call objRs2.CancelUpdate()
                                    End If

                                    'Clear error buffer
                                    Err.Clear()

                                End If
                            Else
                                'Report error in ReportError recordset
                                Call ActiveDirectory.AdHelper.SetErrorInfo(_errorSource, _hostName, _hostName, _reportName, "Bind to: " & strADsPath, varErrorInfo(0), CStr(varErrorInfo(1)), "User", GetReportCategory(_reportName))

                                ' A critical bind error ends the whole enumeration, not just this
                                ' account, so the remaining rows of tblADEnum are not processed.
                                If (ActiveDirectory.AdHelper.IsCriticalErrorCode(varErrorInfo(0))) Then
                                    Exit While
                                End If

                                ' The bind error details are released once they have been
                                ' reported, before the next account is bound.
                                If Not (IsNothing(varErrorInfo)) Then
                                    varErrorInfo = Nothing
                                End If
                            End If

                            ' The GetEx results are cleared for every account. A failed GetEx
                            ' leaves the variable untouched under Resume Next, so without this the
                            ' next account could show the previous account's alternate numbers.
                            If Not (IsNothing(vCurrentGroupVALUEOtherHomePhone)) Then
                                vCurrentGroupVALUEOtherHomePhone = Nothing
                            End If

                            If Not (IsNothing(vCurrentGroupVALUEOtherMobile)) Then
                                vCurrentGroupVALUEOtherMobile = Nothing
                            End If

                            If Not (IsNothing(vCurrentGroupVALUEOtherPager)) Then
                                vCurrentGroupVALUEOtherPager = Nothing
                            End If

                            If Not (IsNothing(vCurrentGroupVALUEOtherIpPhone)) Then
                                vCurrentGroupVALUEOtherIpPhone = Nothing
                            End If

                            If Not (IsNothing(vCurrentGroupVALUEOtherFacsimileTelephoneNumber)) Then
                                vCurrentGroupVALUEOtherFacsimileTelephoneNumber = Nothing
                            End If

                            ' MoveNext runs after a successful bind and after a non-critical bind
                            ' failure alike, so one unreachable account only skips itself.
                            objRs.MoveNext()
                        End While
                    End If
                End If
            End If
        End If

        ' Each object is closed only when its state shows it open. Opening can fail at any step
        ' above without ending the method.
        If ADOConnection_Enum.state Then
            'Close connection to Database
            ADOConnection_Enum.Close()
        End If

        If objRs.state Then
            'Close recordset
            objRs.Close()
        End If

        If ADOConnection_Report.state Then
            'Close connection to Database
            ADOConnection_Report.Close()
        End If

        If objRs2.state Then
            'Close recordset
            objRs2.Close()
        End If

        If Not (IsNothing(varErrorInfo)) Then
            varErrorInfo = Nothing
        End If

        If Not (IsNothing(byteGUID)) Then
            byteGUID = Nothing
        End If

        If Not (IsNothing(byteSID)) Then
            byteSID = Nothing
        End If

        'Release object
        pADsObj = Nothing
        ADOConnection_Enum = Nothing
        objRs = Nothing
        ADOConnection_Report = Nothing
        objRs2 = Nothing
        ' Exit Sub stops normal completion before the ErrorHandler block.
        Exit Sub


ErrorHandler:
        MsgBox(Err.Description, MsgBoxStyle.OkOnly, "GetUserTelephonesProp - Error")
        Resume Next

    End Sub

#End Region

End Class
End Namespace
