' Copies extra user attributes from Active Directory into a Jet database report table, writing one
' or more rows per user object. The method reads the list of objects to visit from tblADEnum in
' the AD enumeration database, filtered by target host and class name. It binds to each object's
' ADsPath with the given user name and _password, then reads single-valued and multi-valued
' attributes. Rows are appended to _tableName in the domain database through a recordset that is
' opened empty. Both databases must open before any object is read, and every connection and
' recordset is closed at the end.
Imports System.Windows.Forms

Namespace MelteRio
Partial Public Class User

#Region "User Methods / Functions"

#Region "DO NOT REMOVE - Additional User Data Collection method for customization."

    ''' <summary>
    ''' strMDBName is the domain report database that receives rows, strADODBName is the database
    ''' holding the tblADEnum object list, and strADUserName is the account used for each directory
    ''' bind. Nothing is returned; results exist only as rows written to _tableName, with failures
    ''' logged through AdHelper.
    ''' </summary>
    Private Sub ExportUserAttributes(ByRef strADODBName As String, ByRef strMDBName As String, ByRef strADUserName As String)

        ' With Resume Next, a failing statement is skipped and Err keeps its number, so the code
        ' clears Err before each risky read and checks Err.Number right after it. A failed Get
        ' never assigns its variable, which is why each string is reset to String.Empty first: a
        ' missing attribute then writes an empty value instead of the previous user's value.
        On Error Resume Next

        ' The two Boolean flags and the two string "chk" flags record whether GetEx found a value
        ' for carLicense, departmentNumber, houseIdentifier and roomNumber.
        Dim bolCarLicense As Boolean
        Dim bolDepartmentNumber As Boolean
        ' These string flags receive True and False, which are stored as the text "True" and
        ' "False", and CBool turns them back into Booleans in the bound check further down.
        Dim chkHouseIdentifier As String
        Dim chkRoomNumber As String

        Dim anotherByteArray() As Byte = Nothing
        Dim anotherSIDByteArray() As Byte = Nothing

        Dim i As Int16
        Dim intUpperBounds As Int16

        'CONNECT TO ALL REQUIRED DATABASES

        Dim objADOADConnection As Object = Nothing
        Dim objADOADRecordSet As Object = Nothing
        Dim objADODomainConnection As Object = Nothing
        Dim objADODomainRecordSet As Object = Nothing

        Dim objADPath As Object = Nothing

        Dim strObjectADsPath As String
        Dim strAssistant As String
        Dim strCarLicense As String
        Dim strDepartmentNumber As String
        Dim strDepartment As String
        Dim strFullyQualifiedDomainName As String
        Dim strEmployeeID As String
        Dim strEmployeeNumber As String
        Dim strEmployeeType As String
        Dim strObjectGUID As String
        Dim strHouseIdentifier As String
        Dim strObjectName As String
        Dim strQuery As String
        Dim strRoomNumber As String
        Dim strSecretary As String
        Dim strObjectSID As String

        ' These hold the arrays returned by GetEx for the four multi-valued attributes; their
        ' upper bounds decide how many rows one user produces.
        Dim arrPropertyCareLicenseValue As Object
        Dim arrPropertyDepartmentNumberValue As Object
        Dim arrPropertyHouseIdentifierValue As Object
        Dim arrPropertyRoomNumberValue As Object

        Dim objADErrorInfo As Object = Nothing

        objADOADConnection = Nothing
        objADOADRecordSet = Nothing
        objADODomainConnection = Nothing
        objADODomainRecordSet = Nothing

        objADOADConnection = CreateObject("ADODB.Connection")
        objADODomainConnection = CreateObject("ADODB.Connection")

        ' The dialog text is set and Cancel is enabled before any database work, so the user sees
        ' which report and domain are being collected.
        objProcessingDlg.SetReportDescription("Collecting '" & GetReportCategory(_reportName) & "' report for '" & _domainName & "'")
        objProcessingDlg.EnableCancelButton(True)

        ' The Jet provider opens the .mdb file named by strMDBName; a nonzero state means it is
        ' open, and every later step is nested under this check.
        objADODomainConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & strMDBName)

        If objADODomainConnection.state Then
            objADODomainRecordSet = CreateObject("ADODB.Recordset")

            'OPEN CONNECTION TO CURRENTLY PROCESSED DOMAIN DATABASE

            strQuery = "Select * from " & _tableName & " where 1=2"

            ' A pessimistic lock makes the recordset updatable; a read-only lock would make AddNew
            ' fail.
            objADODomainRecordSet.Open(strQuery, objADODomainConnection, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockPessimistic)

            If objADODomainRecordSet.state Then

                objADOADConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & strADODBName)

                If objADOADConnection.state Then
                    objADOADRecordSet = CreateObject("ADODB.Recordset")

                    'OPEN CONNECTION TO USERS CURRENT DOMAIN IN ORDER TO ACCESS CURRENT DOMAIN AD INFORMATION

                    objADOADRecordSet.Open("Select * from tblADEnum where [HostName] = " & ActiveDirectory.AdHelper.Quotes(_targetHostName) & _
                                            " And [ClassName] = " & ActiveDirectory.AdHelper.Quotes(_className), objADOADConnection, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockReadOnly)

                    If objADOADRecordSet.state Then

                        ' The stop flag is tested once per directory object, so a stop request
                        ' takes effect between users and never partway through a user's rows.
                        Do While Not _stopRequested And Not objADOADRecordSet.EOF

                            ' Window messages are pumped only when input is waiting, which keeps
                            ' the processing dialog responsive without calling DoEvents on every
                            ' record.
                            If ActiveDirectory.AdsConstants.GetInputState Then Application.DoEvents()

                            strObjectADsPath = objADOADRecordSet("adspath").Value

                            Err.Clear()

                            Err.Clear()

                            ' On success objADPath holds the bound object. On failure
                            ' objADErrorInfo is filled instead, and the Else branch reads its
                            ' first two elements.
                            If ActiveDirectory.AdHelper.ADsOpenObject(strObjectADsPath, strADUserName, _password, objADPath, objADErrorInfo) Then
#Region "BIND TO OBJECT"
                                objProcessingDlg.SetReportItemDescription("Processing: " & objADOADRecordSet("Name").Value)

                                Err.Clear()

                                ' GetInfoEx loads all of the listed attributes into the ADSI
                                ' property cache in one call, so the Get and GetEx calls below
                                ' read from the cache.
                                objADPath.GetInfoEx(New Object() {"ou", "objectGUID", "objectSID", "cn", "canonicalName", "employeeID", "employeeNumber", "employeeType", "division", "assistant", "carLicense", "departmentNumber", "houseIdentifier", "roomNumber", "secretary"}, 0)
                                Err.Clear()

                                strObjectName = String.Empty
                                strObjectName = Trim(objADPath.Get("cn"))

                                'CHECK THAT CN IS VALID VALUE, IF NOT USE THE OBJECT NAME
                                If ActiveDirectory.AdHelper.ISEmpty(strObjectName) Then
                                    Err.Clear()
                                    strObjectName = objADPath.name
                                End If

                                Err.Clear()

                                strObjectGUID = String.Empty
                                anotherByteArray = objADPath.Get("objectGUID")

                                ' The GUID bytes are turned into text only when Get succeeded;
                                ' otherwise Object GUID stays empty. The SID below follows the
                                ' same rule.
                                If Err.Number = 0 Then
                                    ActiveDirectory.AdHelper.GetStringGUID(anotherByteArray, strObjectGUID)

                                    If Not IsNothing(anotherByteArray) Then
                                        anotherByteArray = Nothing
                                    End If
                                End If

                                Err.Clear()

                                strObjectSID = String.Empty
                                anotherSIDByteArray = objADPath.Get("objectSID")

                                If Err.Number = 0 Then
                                    ActiveDirectory.AdHelper.GetStringSID(anotherSIDByteArray, strObjectSID)

                                    If Not IsNothing(anotherSIDByteArray) Then
                                        anotherSIDByteArray = Nothing
                                    End If
                                End If

                                Err.Clear()

                                strFullyQualifiedDomainName = String.Empty
                                strFullyQualifiedDomainName = objADPath.Get("canonicalName")

                                ' When canonicalName cannot be read, the distinguishedName stored
                                ' in the tblADEnum row is used, so this column still identifies
                                ' the object.
                                If Err.Number Then
                                    strFullyQualifiedDomainName = objADOADRecordSet("distinguishedName").Value
                                End If

                                Err.Clear()

                                strDepartment = String.Empty
                                ' The division attribute is stored in the Division column through
                                ' strDepartment.
                                strDepartment = Trim(objADPath.Get("division"))

                                Err.Clear()

                                strEmployeeID = String.Empty
                                strEmployeeID = Trim(objADPath.Get("employeeID"))

                                Err.Clear()

                                strEmployeeNumber = String.Empty
                                strEmployeeNumber = Trim(objADPath.Get("employeeNumber"))

                                Err.Clear()

                                strEmployeeType = String.Empty
                                strEmployeeType = Trim(objADPath.Get("employeeType"))

                                Err.Clear()

                                strAssistant = String.Empty
                                strAssistant = Trim(objADPath.Get("assistant"))

                                Err.Clear()

                                strSecretary = String.Empty
                                strSecretary = Trim(objADPath.Get("secretary"))

                                Err.Clear()

                                strCarLicense = String.Empty
                                bolCarLicense = True
                                ' GetEx always returns an array, even for a single value, so each
                                ' multi-valued attribute can be indexed by position in the loop
                                ' below. If the attribute is absent, GetEx raises an error and the
                                ' flag is cleared.
                                arrPropertyCareLicenseValue = objADPath.GetEx("carLicense")

                                If Err.Number Then
                                    bolCarLicense = False

                                End If

                                Err.Clear()

                                strDepartmentNumber = String.Empty
                                bolDepartmentNumber = True
                                arrPropertyDepartmentNumberValue = objADPath.GetEx("departmentNumber")

                                If Err.Number Then
                                    bolDepartmentNumber = False

                                End If

                                Err.Clear()

                                strHouseIdentifier = String.Empty
                                chkHouseIdentifier = True
                                arrPropertyHouseIdentifierValue = objADPath.GetEx("houseIdentifier")

                                If Err.Number Then
                                    chkHouseIdentifier = False

                                End If

                                Err.Clear()

                                strRoomNumber = String.Empty
                                chkRoomNumber = True
                                arrPropertyRoomNumberValue = objADPath.GetEx("roomNumber")

                                If Err.Number Then
                                    chkRoomNumber = False

                                End If

                                ' A value of 1 is only the starting point; the chain below
                                ' replaces it with -1 or the largest upper bound found.
                                intUpperBounds = 1

                                Err.Clear()

                                ' When all four multi-valued attributes are missing, -1 selects
                                ' the single-row branch, which writes the user with those four
                                ' columns empty.
                                If Not bolCarLicense And Not bolDepartmentNumber And Not CBool(chkHouseIdentifier) And Not CBool(chkRoomNumber) Then
                                    intUpperBounds = -1

                                ElseIf UBound(arrPropertyCareLicenseValue, 1) >= UBound(arrPropertyDepartmentNumberValue, 1) And _
                                    UBound(arrPropertyCareLicenseValue, 1) >= UBound(arrPropertyHouseIdentifierValue, 1) And _
                                    UBound(arrPropertyCareLicenseValue, 1) >= UBound(arrPropertyRoomNumberValue, 1) Then
                                    intUpperBounds = UBound(arrPropertyCareLicenseValue, 1)

                                ElseIf UBound(arrPropertyDepartmentNumberValue, 1) >= UBound(arrPropertyCareLicenseValue, 1) And _
                                       UBound(arrPropertyDepartmentNumberValue, 1) >= UBound(arrPropertyHouseIdentifierValue, 1) And _
                                       UBound(arrPropertyDepartmentNumberValue, 1) >= UBound(arrPropertyRoomNumberValue, 1) Then
                                    intUpperBounds = UBound(arrPropertyDepartmentNumberValue, 1)

                                ElseIf UBound(arrPropertyHouseIdentifierValue, 1) >= UBound(arrPropertyCareLicenseValue, 1) And _
                                      UBound(arrPropertyHouseIdentifierValue, 1) > UBound(arrPropertyDepartmentNumberValue, 1) And _
                                      UBound(arrPropertyHouseIdentifierValue, 1) > UBound(arrPropertyRoomNumberValue, 1) Then
                                    intUpperBounds = UBound(arrPropertyHouseIdentifierValue, 1)

                                ElseIf UBound(arrPropertyRoomNumberValue, 1) >= UBound(arrPropertyCareLicenseValue, 1) And _
                                       UBound(arrPropertyRoomNumberValue, 1) > UBound(arrPropertyDepartmentNumberValue, 1) And _
                                       UBound(arrPropertyRoomNumberValue, 1) > UBound(arrPropertyHouseIdentifierValue, 1) Then
                                    intUpperBounds = UBound(arrPropertyRoomNumberValue, 1)
                                End If

                                'POPULATE CAR LICENSE, DEPARTMENT NUMBER, HOUSE IDENTIFIER VARIABLES, BY CONSOLIDATING THE BOUNDS INTO A
                                'SINGLE VARIABLE

                                If intUpperBounds <> -1 Then
                                    ' Each index from 0 to the largest bound becomes its own row,
                                    ' pairing the i-th value of each attribute. In the example
                                    ' above, bounds 1, 2, 0, 0 give three rows: row 2 has an empty
                                    ' car license, and rows 1 and 2 have an empty house identifier
                                    ' and room number.
                                    For i = 0 To intUpperBounds
                                        ' An index past an array's upper bound writes an empty
                                        ' string for that column, so shorter attributes leave
                                        ' blanks in the later rows.
                                        If i > UBound(arrPropertyCareLicenseValue, 1) Then
                                            strCarLicense = ""
                                        Else
                                            strCarLicense = arrPropertyCareLicenseValue(i)
                                        End If

                                        If i > UBound(arrPropertyDepartmentNumberValue, 1) Then
                                            strDepartmentNumber = ""
                                        Else
                                            strDepartmentNumber = arrPropertyDepartmentNumberValue(i)
                                        End If

                                        If i > UBound(arrPropertyHouseIdentifierValue, 1) Then
                                            strHouseIdentifier = ""
                                        Else
                                            strHouseIdentifier = arrPropertyHouseIdentifierValue(i)
                                        End If

                                        If i > UBound(arrPropertyRoomNumberValue, 1) Then
                                            strRoomNumber = ""
                                        Else
                                            strRoomNumber = arrPropertyRoomNumberValue(i)
                                        End If

                                        Err.Clear()

                                        'PROBLEM WITH ADO RECORDSET UNDER .NET - POSSIBLY ACCESSING FROM A DIFFERENT THREAD
                                        'CAUSED SOME DATA ISSUES. SOLVED BY ENSURING ALL RECORDSETS ARE CLOSED AND NULL BEFORE LEAVING PROCEDURE

                                        objADODomainRecordSet.AddNew()
                                        objADODomainRecordSet("DomainName") = _domainName
                                        objADODomainRecordSet("HostName") = _hostName
                                        objADODomainRecordSet("TargetHostName") = _targetHostName
                                        objADODomainRecordSet("Object Name") = strObjectName
                                        objADODomainRecordSet("Object GUID") = strObjectGUID
                                        objADODomainRecordSet("Object SID") = strObjectSID
                                        objADODomainRecordSet("Fully qualified domain name of object") = strFullyQualifiedDomainName
                                        objADODomainRecordSet("Employee ID").Value = strEmployeeID
                                        objADODomainRecordSet("Employee Number").Value = strEmployeeNumber
                                        objADODomainRecordSet("Employee Type").Value = strEmployeeType
                                        objADODomainRecordSet("Department Number").Value = strDepartmentNumber
                                        objADODomainRecordSet("Division").Value = strDepartment
                                        objADODomainRecordSet("Car License").Value = strCarLicense
                                        objADODomainRecordSet("House Identifier").Value = strHouseIdentifier
                                        objADODomainRecordSet("Room Number").Value = strRoomNumber
                                        objADODomainRecordSet("Assistant").Value = strAssistant
                                        objADODomainRecordSet("Secretary").Value = strSecretary

                                        ' If Update fails, the error is logged and CancelUpdate
                                        ' discards the pending new record, so the next AddNew does
                                        ' not start on top of a half-written row.
                                        objADODomainRecordSet.Update()

                                        If Err.Number Then
                                            'CALL TO LOGGING COMPLETE ERROR INFORMATION FOR TROUBLE SHOOTING

                                            ActiveDirectory.AdHelper.WriteToLog(Err.Number, Err.Description, "User", GetReportCategory(_reportName))
                                            objADODomainRecordSet.CancelUpdate()

                                        End If

                                        ' Clearing here keeps an error from one row from being
                                        ' seen by the checks for the next row or the next user.
                                        Err.Clear()
                                    Next

                                Else
                                    Err.Clear()

                                    'PROBLEM WITH ADO RECORDSET UNDER .NET - POSSIBLY ACCESSING FROM A DIFFERENT THREAD
                                    'CAUSED SOME DATA ISSUES. SOLVED BY ENSURING ALL RECORDSETS ARE CLOSED AND NULL BEFORE LEAVING PROCEDURE

                                    objADODomainRecordSet.AddNew()
                                    objADODomainRecordSet("DomainName") = _domainName
                                    objADODomainRecordSet("HostName") = _hostName
                                    objADODomainRecordSet("TargetHostName") = _targetHostName
                                    objADODomainRecordSet("Object Name") = strObjectName
                                    objADODomainRecordSet("Object GUID") = strObjectGUID
                                    objADODomainRecordSet("Object SID") = strObjectSID
                                    objADODomainRecordSet("Fully qualified domain name of object") = strFullyQualifiedDomainName
                                    objADODomainRecordSet("Employee ID").Value = strEmployeeID
                                    objADODomainRecordSet("Employee Number").Value = strEmployeeNumber
                                    objADODomainRecordSet("Employee Type").Value = strEmployeeType
                                    objADODomainRecordSet("Department Number").Value = strDepartmentNumber
                                    objADODomainRecordSet("Division").Value = strDepartment
                                    objADODomainRecordSet("Car License").Value = strCarLicense
                                    objADODomainRecordSet("House Identifier").Value = strHouseIdentifier
                                    objADODomainRecordSet("Room Number").Value = strRoomNumber
                                    objADODomainRecordSet("Assistant").Value = strAssistant
                                    objADODomainRecordSet("Secretary").Value = strSecretary

                                    objADODomainRecordSet.Update()

                                    If Err.Number Then
                                        'CALL TO LOGGING COMPLETE ERROR INFORMATION FOR TROUBLE SHOOTING

                                        ActiveDirectory.AdHelper.WriteToLog(Err.Number, Err.Description, "User", GetReportCategory(_reportName))
                                        objADODomainRecordSet.CancelUpdate()

                                    End If

                                    Err.Clear()
                                End If

                                ' The attribute arrays are released before the next user; for an
                                ' attribute with no value, the fresh GetEx call is what decides
                                ' whether its flag is cleared.
                                If Not IsNothing(arrPropertyCareLicenseValue) Then
                                    arrPropertyCareLicenseValue = Nothing
                                End If

                                If Not IsNothing(arrPropertyDepartmentNumberValue) Then
                                    arrPropertyDepartmentNumberValue = Nothing
                                End If

                                If Not IsNothing(arrPropertyHouseIdentifierValue) Then
                                    arrPropertyHouseIdentifierValue = Nothing
                                End If

                                If Not IsNothing(arrPropertyRoomNumberValue) Then
                                    arrPropertyRoomNumberValue = Nothing
                                End If

#End Region

                            Else 'BIND FAILED - SOMETHING WENT WRONG - LOG IT

#Region "HANDLE BIND ERROR"
                                ' The failed ADsPath goes into the log text so the object that
                                ' could not be bound can be found, and the host name is passed for
                                ' both host arguments.
                                ActiveDirectory.AdHelper.SetErrorInfo(_errorSource, _hostName, _hostName, _reportName, "Bind to: " & strObjectADsPath, objADErrorInfo(0), objADErrorInfo(1), "User", GetReportCategory(_reportName))

                                ' A critical error code ends the loop for all remaining objects,
                                ' and control moves straight to the cleanup below. Any other bind
                                ' error only skips this object.
                                If ActiveDirectory.AdHelper.IsCriticalErrorCode(objADErrorInfo(0)) Then
                                    Exit Do

                                End If

                                ' The error info is cleared so that a later bind does not start
                                ' with stale values in it.
                                If Not IsNothing(objADErrorInfo) Then
                                    objADErrorInfo = Nothing
                                End If

#End Region

                            End If

                            ' The move happens whether or not the bind succeeded, so one failing
                            ' object never stalls the loop on the same record.
                            objADOADRecordSet.MoveNext()
                        Loop

                    End If
                End If
            End If
        End If

        'GENERAL FINAL CLEAN UP

        If objADOADConnection.state Then
            ' Cleanup runs on every path after the nested opens, and the state checks skip objects
            ' that never opened because an earlier open failed.
            objADOADConnection.Close()

        End If

        'CLOSE ALL RECORDSETS AS OPEN RECORDSETS OF A SPECIFIC SOURCE LOCK THE
        'SOURCE AND THEREFORE OTHERS CANNOT BE OPENED
        If objADOADRecordSet.state Then
            ' This relies on the comment above: an open recordset keeps its source locked, so it
            ' must be closed before another report opens the same file.
            objADOADRecordSet.Close()

        End If

        If objADODomainConnection.state Then
            objADODomainConnection.Close()

        End If

        ' The append recordset is closed so that the rows added above are not left held by an open
        ' cursor on the domain database.
        If objADODomainRecordSet.state Then
            objADODomainRecordSet.Close()

        End If

        If Not IsNothing(objADErrorInfo) Then
            objADErrorInfo = Nothing
        End If

        ' The byte arrays and error info are released here as well, because a Critical error exit
        ' from the loop can skip the per-object releases above.
        If Not IsNothing(anotherByteArray) Then
            anotherByteArray = Nothing
        End If

        If Not IsNothing(anotherSIDByteArray) Then
            anotherSIDByteArray = Nothing
        End If

        ' All COM references are set to Nothing after closing, following the thread-related
        ' recordset notes inside the loop.
        objADPath = Nothing

        objADOADConnection = Nothing
        objADOADRecordSet = Nothing
        objADODomainConnection = Nothing
        objADODomainRecordSet = Nothing

        ' Exit Sub keeps normal completion from falling into the labelled block below.
        Exit Sub

CriticalErrorHandler:

        ' This block shows Err.Description in a message box titled with the method's former name,
        ' and Resume Next then continues after the failing statement.
        MsgBox(Err.Description, , "GetUserAdditionalAttributes - Error")

        Resume Next

    End Sub

#End Region

#End Region

End Class
End Namespace
