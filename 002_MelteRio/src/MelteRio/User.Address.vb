' Copies postal-address data for directory objects into a report table in a Jet database, taking
' the list of objects from an enumeration database. The export opens the report table as an empty
' recordset, then the enumeration table filtered by host and class. For each listed object it
' binds through AdHelper, reads a fixed attribute set and appends one row. Errors never stop the
' method; they are cleared step by step, so an unreadable attribute simply leaves its column
' empty.
Namespace MelteRio
Partial Public Class User

    ''' <summary>
    ''' Reads the object list from enumDatabasePath, writes rows to _tableName in
    ''' reportDatabasePath, and binds with userName and _password; the loop ends early on
    ''' _stopRequested or a critical bind error.
    ''' </summary>
    Private Sub ExportDirectoryAddresses(ByRef enumDatabasePath As String, ByRef reportDatabasePath As String, ByRef userName As String)
        ' With every error skipped, the code calls Err.Clear before each risky call and tests
        ' Err.Number right after it, so a failure is blamed on the right step.
        On Error Resume Next

        Dim vObjectGUID As Byte()
        Dim vObjectSID As Byte()
        Dim objConnection, adObject, objResultsetArchive, ParamList, objResultset As Object
        Dim strAdContainer As String
        Dim sCountry As String
        Dim sDisplayName As String
        Dim sCanonicalName As String
        Dim sObjectGUID As String
        Dim sCity As String
        Dim sObjectName As String
        Dim sPostalcode As String
        Dim sPOBox As String
        Dim strParam As String
        Dim sObjectSID As String
        Dim sState As String
        Dim sStreet As String
        Dim curADObject As Object = Nothing
        objConnection = Nothing
        ParamList = Nothing
        objResultsetArchive = Nothing
        objResultset = Nothing

        objConnection = CreateObject("ADODB.Connection")
        'Create database connection object
        objResultsetArchive = CreateObject("ADODB.Connection")
        'Create database connection object

        objProcessingDlg.SetReportDescription("Collecting '" & GetReportCategory(_reportName) & "' report for '" & _domainName & "'")
        'Open connection
        objProcessingDlg.EnableCancelButton(True)
        ' The report database is opened first; if it fails, nothing else is opened and no rows are
        ' written.
        objResultsetArchive.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & reportDatabasePath)
        ' ADO State is nonzero once the object is open, so CBool turns it into an "is open" test.
        If CBool(objResultsetArchive.state) = True Then
            objResultset = CreateObject("ADODB.Recordset")
            'Create recordset object
            strParam = "Select * from " & _tableName & " where 1=2"
            ' The condition 1=2 matches no rows, so the recordset holds only the table's columns
            ' and serves just as a target for AddNew.
            objResultset.Open(strParam, objResultsetArchive, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockPessimistic)
            If CBool(objResultset.state) = True Then
                ' The enumeration database is opened only after the output recordset is ready, so
                ' no object is processed without somewhere to store it.
                objConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & enumDatabasePath)
                If CBool(objConnection.state) = True Then
                    ParamList = CreateObject("ADODB.Recordset")
                    'Create recordset object
                    ParamList.Open("Select * from tblADEnum where [HostName] = " & ActiveDirectory.AdHelper.Quotes(_targetHostName) & " And [ClassName] = " & ActiveDirectory.AdHelper.Quotes(_className), objConnection, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockReadOnly)

                    ' Each row of the filtered enumeration gives one object to export, addressed
                    ' by its adspath column.
                    If CBool(ParamList.state) = True Then
                        Do While Not _stopRequested And Not ParamList.EOF
                            ' When the pending-input check returns nonzero, DoEvents lets the form
                            ' handle events such as the enabled cancel button between objects.
                            If ActiveDirectory.AdsConstants.GetInputState() <> 0 Then
                                System.Windows.Forms.Application.DoEvents()
                            End If
                            'Open collection object
                            strAdContainer = ParamList("adspath").Value
                            Err.Clear()

                            Err.Clear()
                            ' On success adObject is the bound object; on failure curADObject
                            ' carries the error code at index 0 and its text at index 1.
                            If ActiveDirectory.AdHelper.ADsOpenObject(strAdContainer, userName, _password, adObject, curADObject) = True Then
                                objProcessingDlg.SetReportItemDescription("Processing: " & ParamList("Name").Value)
                                Err.Clear()
                                ' GetInfoEx loads all listed attributes into the property cache in
                                ' one request, so the Get calls below read from that cache.
                                adObject.GetInfoEx(New Object() {"cn", "objectGUID", "objectSID", "canonicalName", "displayName", "streetAddress", "postOfficeBox", "l", "st", "postalCode", "co"}, 0)
                                Err.Clear()
                                sObjectName = String.Empty

                                ' If cn is missing, the failed Get leaves sObjectName empty, which
                                ' sends control to the fallback below.
                                sObjectName = Trim(adObject.Get("cn"))
                                'Get displayable object name
                                If ActiveDirectory.AdHelper.ISEmpty(sObjectName) = True Then
                                    Err.Clear()
                                    sObjectName = adObject.name 'If "cn" attribute value is empty use object name used for binding 
                                End If
                                Err.Clear()
                                sObjectGUID = String.Empty

                                ' The GUID and SID come back as byte arrays and are turned into
                                ' text only when the Get succeeded; otherwise the column stays
                                ' empty.
                                vObjectGUID = adObject.Get("objectGUID")
                                If Err.Number = 0 Then
                                    ActiveDirectory.AdHelper.GetStringGUID(vObjectGUID, sObjectGUID)
                                    If Not IsNothing(vObjectGUID) Then vObjectGUID = Nothing
                                End If
                                Err.Clear()
                                sObjectSID = String.Empty

                                vObjectSID = adObject.Get("objectSID")
                                If Err.Number = 0 Then
                                    ActiveDirectory.AdHelper.GetStringSID(vObjectSID, sObjectSID)
                                    If Not IsNothing(vObjectSID) Then vObjectSID = Nothing
                                End If
                                Err.Clear()
                                sCanonicalName = String.Empty

                                sCanonicalName = adObject.Get("canonicalName")
                                ' When canonicalName cannot be read, the distinguishedName stored
                                ' in the enumeration row fills the same column, so that column is
                                ' only left empty if both reads fail.
                                If Err.Number <> 0 Then sCanonicalName = ParamList("distinguishedName").Value
                                Err.Clear()
                                sDisplayName = String.Empty

                                ' Each address field is reset to empty and then read; a missing
                                ' attribute raises an error, leaves the empty value, and is
                                ' cleared before the next read.
                                sDisplayName = Trim(adObject.Get("displayName"))
                                Err.Clear()
                                sStreet = String.Empty

                                sStreet = Trim(adObject.Get("streetAddress"))
                                Err.Clear()
                                sPOBox = String.Empty

                                sPOBox = Trim(adObject.Get("postOfficeBox"))
                                Err.Clear()
                                sCity = String.Empty

                                sCity = Trim(adObject.Get("l"))
                                Err.Clear()
                                sState = String.Empty

                                sState = Trim(adObject.Get("st"))
                                Err.Clear()
                                sPostalcode = String.Empty

                                sPostalcode = Trim(adObject.Get("postalcode"))
                                Err.Clear()
                                sCountry = String.Empty

                                sCountry = Trim(adObject.Get("co"))
                                Err.Clear()
                                ' One new row per bound object; domain and host come from the
                                ' instance fields, the rest from the values read above.
                                objResultset.AddNew()
                                objResultset("DomainName").Value = _domainName
                                objResultset("HostName").Value = _hostName
                                objResultset("Object Name").Value = sObjectName
                                'Get displayable object name
                                objResultset("Object GUID") = sObjectGUID
                                'Object GUID
                                objResultset("Object SID") = sObjectSID
                                'Object SID
                                objResultset("Fully qualified domain name of object") = sCanonicalName
                                'Canonical Name
                                objResultset("Display Name").Value = sDisplayName
                                objResultset("Street").Value = sStreet
                                objResultset("PO Box").Value = sPOBox
                                objResultset("City").Value = sCity
                                objResultset("State/Province").Value = sState
                                objResultset("Zip/Postal Code").Value = sPostalcode
                                objResultset("Country/Region").Value = sCountry
                                objResultset.Update()
                                ' A failed Update is logged and the pending row is cancelled, so
                                ' the next AddNew does not carry the rejected values forward.
                                If Err.Number <> 0 Then
                                    ActiveDirectory.AdHelper.WriteToLog(Err.Number, Err.Description, "User", GetReportCategory(_reportName))
                                    objResultset.CancelUpdate()
                                End If
                                Err.Clear()
                            Else
                                ' A failed bind is recorded with the path that could not be
                                ' opened, using the code and text returned in curADObject.
                                ActiveDirectory.AdHelper.SetErrorInfo(_errorSource, _hostName, _hostName, _reportName, "Bind to: " & strAdContainer, curADObject(0), curADObject(1), "User", GetReportCategory(_reportName))
                                ' Only codes the helper marks as critical stop the whole export;
                                ' other bind failures skip this object and go on to the next row.
                                If ActiveDirectory.AdHelper.IsCriticalErrorCode(curADObject(0)) = True Then
                                    Exit Do
                                End If
                                If Not IsNothing(curADObject) Then curADObject = Nothing
                            End If
                            ' Reached after both a successful export and a non-critical bind
                            ' failure, so every listed object is tried once.
                            ParamList.MoveNext()
                        Loop
                    End If
                End If
            End If
        End If

        'Close connections
        If CBool(objConnection.state) = True Then objConnection.Close()
        ' Each object is closed only if its State shows it open, because an early failure leaves
        ' later objects unopened.
        If CBool(ParamList.state) = True Then ParamList.Close()
        If CBool(objResultsetArchive.state) = True Then objResultsetArchive.Close()
        If CBool(objResultset.state) = True Then objResultset.Close()
        If Not IsNothing(curADObject) Then curADObject = Nothing

        If Not IsNothing(vObjectGUID) Then vObjectGUID = Nothing
        If Not IsNothing(vObjectSID) Then vObjectSID = Nothing
        adObject = Nothing
        objConnection = Nothing
        ParamList = Nothing
        objResultsetArchive = Nothing
        objResultset = Nothing

        ' Leaves before the labelled block, so normal completion never reaches the message box.
        Exit Sub
GetUserAddressProp_Error:
        MsgBox(Err.Description, MsgBoxStyle.OkOnly, "GetUserAddressProp - Error")
        Resume Next
    End Sub
End Class
End Namespace
