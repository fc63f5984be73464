' Reads the contact entries listed in a directory enumeration cache, binds to each one in the
' directory, and appends its general attributes as rows of a report table in a Jet database.
' ExportDirectoryContacts first opens the report table through an empty query. It then opens the
' cache rows for the target host and class and walks them one at a time until the end, until the
' cancel flag is set, or until a critical bind error occurs. Each contact gives one row, or
' several when it has multi-valued other-phone or other-URL values, which are paired by index.
' Class fields such as _domainName, _hostName, _targetHostName, _tableName and _isCancelled supply
' the query filters, the repeated row values and cancellation.
Option Strict Off
Option Explicit On
Imports ActiveDirectory

Namespace MelteRio
Partial Public Class Contact

    ' ********************************************************************************
    '  Purpose: Retrieves Contact data from the directory and inserts it into
    '           an MS jet database (Access).
    ' ********************************************************************************
    ' ********************************************************************************
    ' Routine:  ExportDirectoryContacts
    '
    ' Description:
    '   Retrieve the list of general properties for a Contact and save to jet data base.
    '
    ' Parameters:   strADOCacheMDB  - disconnected recordset file name (directory enumeration cache)
    '               strReportMDB    - jet database where contact general props table located
    '               strReportUser   - user name used to bind to the directory objects
    ' ********************************************************************************
    Private Sub ExportDirectoryContacts(ByRef strADOCacheMDB As String, ByRef strReportMDB As String, ByRef strReportUser As String)
        ' Every failing statement is skipped and execution moves to the next one, so the routine
        ' detects failures by clearing Err before a step and testing Err.Number after it.
        On Error Resume Next
        ' Per-contact attribute values, reused on every pass of the loop, so each one is reset
        ' before it is read again.
        Dim normalDN As String = String.Empty, canoicalDN As String = String.Empty, strCn As String = String.Empty, _
            strGivenName As String = String.Empty, strInitials As String = String.Empty, _
            strSurName As String = String.Empty, strDisplayName As String = String.Empty, _
            strDescription As String = String.Empty, strOffice As String = String.Empty, _
            strTelephoneNumber As String = String.Empty, strOtherPhone As String = String.Empty, _
            strMailAddress As String = String.Empty, strWebPage As String = String.Empty, _
            strOtherWebPage As String = String.Empty
        Dim strSQL As String
        Dim adoADCon As Object, adoADRS As Object, adoCacheCon As Object, _
              adoCacheRS As Object
        ' adsADObj receives the bound directory object; adsError is filled when the bind fails,
        ' and its element 0 is treated as an error code.
        Dim adsADObj As Object = Nothing, adsError As Object = Nothing
        Dim bHasOtherPhones As Boolean, bHasOtherWebPages As Boolean
        ' Arrays returned by GetEx for the two multi-valued attributes; they are only meaningful
        ' while the matching bHas flag is True.
        Dim aOtherPhones As Object, aOtherWebPages As Object
        ' intLoopTop holds the highest index to emit for the paired lists, with -1 meaning neither
        ' list is present.
        Dim intLoopTop As Short, intLoopIDX As Short


        ' Start every object reference as Nothing so the close and release steps at the end act on
        ' defined values.
        adoADCon = Nothing
        adoADRS = Nothing
        adoCacheCon = Nothing
        adoCacheRS = Nothing

        '**************************************************************
        ' Open ADO connections to Directory cache and to report database
        '**************************************************************
        adoADCon = CreateObject("ADODB.Connection") ' directory enumeration cache
        ' adoADCon is later opened on strADOCacheMDB and adoCacheCon on strReportMDB, so the
        ' report rows go through adoCacheCon.
        adoCacheCon = CreateObject("ADODB.Connection") ' jet database

        ' Shows which report and domain are being collected before any rows are read.
        objProcessingDlg.SetReportDescription(("Collecting '" & GetReportTitle((_reportName)) & "' report for '" & _domainName & "'"))

        ' Cancel is enabled before the loop, and the loop tests _isCancelled on each pass.
        objProcessingDlg.EnableCancelButton(True)

        ' - if we can connect to report database
        ' - open recordset to hold the contact rows
        ' - bind to each contact and read its properties (if we are unable to bind to
        '   an ADSI Object then record the error)
        ' - when we are done we will save the values (AddNew & Update) to the report table

        '**************************************************************
        ' open report database and report table
        '**************************************************************
        adoCacheCon.Open(("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & strReportMDB))
        ' If Open failed, the error was skipped and state stays zero (closed), so the whole export
        ' is bypassed and only the cleanup runs.
        If adoCacheCon.state Then

            adoCacheRS = CreateObject("ADODB.Recordset")
            ' The condition 1=2 never matches, so the recordset opens empty but carries the
            ' table's columns, ready for AddNew.
            strSQL = "Select * from " & _tableName & " where 1=2"
            ' Cursor type 0 is forward-only and lock type 2 is pessimistic, which lets this
            ' recordset accept new rows.
            adoCacheRS.Open(strSQL, adoCacheCon, 0, 2)

            If adoCacheRS.state Then

                '**************************************************************
                ' Open AD cache database
                '**************************************************************
                adoADCon.Open(("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & strADOCacheMDB))
                If adoADCon.state Then

                    adoADRS = CreateObject("ADODB.Recordset")
                    ' Selects only the cached entries for the target host and for this report's
                    ' class name, with both values passed through Quotes; lock type 1 makes the
                    ' recordset read-only.
                    adoADRS.Open("Select * from tblADEnum where [HostName] = " & DirectoryUtilities.Quotes(_targetHostName) & " And [ClassName] = " & DirectoryUtilities.Quotes(_className), adoADCon, 0, 1)

                    If adoADRS.state Then

                        ' The loop ends at the last cached row, when cancellation is requested, or
                        ' through Exit Do after a critical bind error.
                        Do While (Not _isCancelled And Not adoADRS.EOF)

                            '**************************************************************
                            ' Allow UI to be responsive (minimize, resize, ...)
                            '**************************************************************
                            If DirectoryConstants.GetInputState() Then
                                ' Messages are pumped only when input is waiting, which keeps the
                                ' dialog responsive without calling DoEvents on every row.
                                System.Windows.Forms.Application.DoEvents()
                            End If

                            '**************************************************************
                            ' bind to the ActiveDirectory Contacts object
                            '**************************************************************
                            normalDN = adoADRS("adspath").Value
                            ' Clears any error left from the previous row so that the bind result
                            ' is judged on its own.
                            Err.Clear()
                            ' On success the directory object comes back in adsADObj; on failure
                            ' the details come back in adsError and the contact is skipped.
                            If DirectoryUtilities.ADsOpenObject(normalDN, strReportUser, _password, adsADObj, adsError) Then
                                objProcessingDlg.SetReportItemDescription(("Processing: " & adoADRS("Name").Value))
                                Err.Clear()

                                ' Loads all the needed attributes into the ADSI property cache in
                                ' one call, so the Get and GetEx calls below read cached values;
                                ' the second argument is the reserved zero.
                                adsADObj.GetInfoEx(New Object() {"cn", "canonicalName", "givenName", "initials", "sn", "displayName", "description", "physicalDeliveryOfficeName", "telephoneNumber", "otherTelephone", "mail", "wWWHomePage", "url"}, 0)

                                ' Any error from the batch load is dropped here, so a missing
                                ' attribute shows up only in its own Get below.
                                Err.Clear()

                                '************************************************************************
                                ' Get CN attribute
                                '************************************************************************
                                strCn = String.Empty
                                ' If cn is absent, Get raises an error and the assignment is
                                ' skipped, so strCn keeps the String.Empty set just before it;
                                ' every field below relies on the same reset-then-read pattern so
                                ' that no value carries over from the previous contact.
                                strCn = Trim(adsADObj.Get("cn"))
                                If DirectoryUtilities.ISEmpty(strCn) Then
                                    Err.Clear()
                                    ' Falls back to the object's ADSI Name when cn is empty or
                                    ' unreadable.
                                    strCn = adsADObj.Name
                                End If

                                '************************************************************************
                                ' Get canonicalName attribute
                                '************************************************************************
                                Err.Clear()
                                canoicalDN = String.Empty
                                canoicalDN = adsADObj.Get("canonicalName")
                                ' When canonicalName cannot be read, the distinguishedName column
                                ' of the cached row is stored in the same report column instead.
                                If Err.Number <> 0 Then
                                    canoicalDN = adoADRS("distinguishedName").Value
                                End If

                                '************************************************************************
                                ' Get the First Name attribute
                                '************************************************************************
                                strGivenName = String.Empty
                                ' A missing givenName leaves the empty value, and no Err test
                                ' follows, so the failure has no other effect.
                                strGivenName = Trim(adsADObj.Get("givenName"))

                                '************************************************************************
                                ' Get the Initials attribute
                                '************************************************************************
                                Err.Clear()
                                strInitials = String.Empty
                                ' Initials, surname, display name, description, office, telephone,
                                ' mail and web page all follow the same pattern: clear Err, reset,
                                ' then read and trim.
                                strInitials = Trim(adsADObj.Get("initials"))

                                '************************************************************************
                                ' Get the Last Name attribute
                                '************************************************************************
                                Err.Clear()
                                strSurName = String.Empty
                                strSurName = Trim(adsADObj.Get("sn"))

                                '************************************************************************
                                ' Get the Display Name attribute
                                '************************************************************************
                                Err.Clear()
                                strDisplayName = String.Empty
                                strDisplayName = Trim(adsADObj.Get("displayName"))

                                '************************************************************************
                                ' Get the Description attribute
                                '************************************************************************
                                Err.Clear()
                                strDescription = String.Empty
                                strDescription = Trim(adsADObj.Get("description"))

                                '************************************************************************
                                ' Get the Office (physicalDeliveryOfficeName) attribute
                                '************************************************************************
                                Err.Clear()
                                strOffice = String.Empty
                                strOffice = Trim(adsADObj.Get("physicalDeliveryOfficeName"))

                                '************************************************************************
                                ' Get the TelephoneNumber attribute
                                '************************************************************************
                                Err.Clear()
                                strTelephoneNumber = String.Empty
                                strTelephoneNumber = Trim(adsADObj.Get("telephoneNumber"))

                                '************************************************************************
                                ' Get the OtherPhone attribute
                                '************************************************************************
                                Err.Clear()
                                strOtherPhone = String.Empty
                                ' The flag is assumed True and turned off only if GetEx fails,
                                ' which happens when the contact has no otherTelephone values.
                                bHasOtherPhones = True
                                ' GetEx returns an array even for a single value, so UBound gives
                                ' the highest index, for example 0 for one phone.
                                aOtherPhones = adsADObj.GetEx("otherTelephone")
                                If Err.Number <> 0 Then
                                    bHasOtherPhones = False
                                End If

                                '************************************************************************
                                ' Get the E-mail attribute
                                '************************************************************************
                                Err.Clear()
                                strMailAddress = String.Empty
                                strMailAddress = Trim(adsADObj.Get("mail"))

                                '************************************************************************
                                ' Get the WebPage attribute
                                '************************************************************************
                                Err.Clear()
                                strWebPage = String.Empty
                                strWebPage = Trim(adsADObj.Get("wWWHomePage"))

                                '************************************************************************
                                ' Get the OtherWebPage attribute
                                '************************************************************************
                                Err.Clear()
                                strOtherWebPage = String.Empty
                                bHasOtherWebPages = True
                                ' url is read the same way as otherTelephone, into its own array
                                ' and flag.
                                aOtherWebPages = adsADObj.GetEx("url")
                                If Err.Number <> 0 Then
                                    bHasOtherWebPages = False
                                End If

                                ' Picks the larger upper bound of the lists that exist. For
                                ' example, three other phones (UBound 2) and one url (UBound 0)
                                ' give intLoopTop 2, so three rows are written, and rows 1 and 2
                                ' have an empty other web page.
                                intLoopTop = 1
                                If Not bHasOtherPhones And Not bHasOtherWebPages Then
                                    ' With neither list present, -1 sends the contact to the
                                    ' single-row branch below.
                                    intLoopTop = -1
                                ElseIf bHasOtherPhones And bHasOtherWebPages Then
                                    If UBound(aOtherPhones) >= UBound(aOtherWebPages) Then
                                        intLoopTop = UBound(aOtherPhones)
                                    Else
                                        intLoopTop = UBound(aOtherWebPages)
                                    End If
                                ElseIf bHasOtherPhones And Not bHasOtherWebPages Then
                                    intLoopTop = UBound(aOtherPhones)
                                ElseIf Not bHasOtherPhones And bHasOtherWebPages Then
                                    intLoopTop = UBound(aOtherWebPages)
                                End If

                                If intLoopTop <> -1 Then
                                    ' Inclusive range, so intLoopTop 0 still writes one row.
                                    For intLoopIDX = 0 To intLoopTop
                                        ' Once the index passes the end of a shorter list, that
                                        ' column is written empty for the remaining rows.
                                        If intLoopIDX > UBound(aOtherPhones) Then
                                            strOtherPhone = ""
                                        Else
                                            strOtherPhone = aOtherPhones(intLoopIDX)
                                        End If
                                        If intLoopIDX > UBound(aOtherWebPages) Then
                                            strOtherWebPage = ""
                                        Else
                                            strOtherWebPage = aOtherWebPages(intLoopIDX)
                                        End If

                                        Err.Clear()

                                        '**************************************************************
                                        ' Now we can save this info to the report table
                                        ' Save the values
                                        '**************************************************************
                                        adoCacheRS.AddNew()
                                        adoCacheRS("DomainName") = _domainName
                                        adoCacheRS("HostName") = _hostName
                                        adoCacheRS("TargetHostName") = _targetHostName
                                        adoCacheRS("Object Name") = strCn
                                        adoCacheRS("Fully qualified domain name of object") = canoicalDN

                                        '**************************************************************
                                        ' Save the values to the report
                                        '**************************************************************
                                        adoCacheRS("First Name").Value = strGivenName
                                        adoCacheRS("Initials").Value = strInitials
                                        adoCacheRS("Last Name").Value = strSurName
                                        adoCacheRS("Display Name").Value = strDisplayName
                                        adoCacheRS("Description").Value = strDescription
                                        adoCacheRS("Office").Value = strOffice
                                        adoCacheRS("Telephone Number").Value = strTelephoneNumber
                                        adoCacheRS("Phone Numbers (Others)").Value = strOtherPhone
                                        adoCacheRS("E-mail").Value = strMailAddress
                                        adoCacheRS("Web Page").Value = strWebPage
                                        adoCacheRS("Web Page Address (Others)").Value = strOtherWebPage
                                        ' Update the Contact member record.
                                        adoCacheRS.Update()

                                        ' Any failure in the assignments or in Update is logged,
                                        ' and the pending row is discarded with CancelUpdate so
                                        ' the next AddNew starts clean.
                                        If Err.Number <> 0 Then
                                            DirectoryUtilities.WriteToLog(Err.Number, Err.Description, "Contact", GetReportTitle((_reportName)))
                                            adoCacheRS.CancelUpdate()
                                        End If
                                        ' Keeps a failure on this row from being seen by the next
                                        ' iteration.
                                        Err.Clear()
                                    Next
                                Else
                                    ' Same row layout for a contact with no other phones or URLs;
                                    ' both of those columns carry the String.Empty set before the
                                    ' GetEx calls.
                                    Err.Clear()
                                    adoCacheRS.AddNew()
                                    adoCacheRS("DomainName") = _domainName
                                    adoCacheRS("HostName") = _hostName
                                    adoCacheRS("TargetHostName") = _targetHostName
                                    adoCacheRS("Object Name") = strCn
                                    adoCacheRS("Fully qualified domain name of object") = canoicalDN

                                    '**************************************************************
                                    ' Save the values to the report
                                    '**************************************************************
                                    adoCacheRS("First Name").Value = strGivenName
                                    adoCacheRS("Initials").Value = strInitials
                                    adoCacheRS("Last Name").Value = strSurName
                                    adoCacheRS("Display Name").Value = strDisplayName
                                    adoCacheRS("Description").Value = strDescription
                                    adoCacheRS("Office").Value = strOffice
                                    adoCacheRS("Telephone Number").Value = strTelephoneNumber
                                    adoCacheRS("Phone Numbers (Others)").Value = strOtherPhone
                                    adoCacheRS("E-mail").Value = strMailAddress
                                    adoCacheRS("Web Page").Value = strWebPage
                                    adoCacheRS("Web Page Address (Others)").Value = strOtherWebPage
                                    ' Update the Contact member record.
                                    adoCacheRS.Update()

                                    If Err.Number <> 0 Then
                                        DirectoryUtilities.WriteToLog(Err.Number, Err.Description, "Contact", GetReportTitle((_reportName)))
                                        adoCacheRS.CancelUpdate()
                                    End If
                                    Err.Clear()
                                End If
                                ' Drops the arrays before the next contact, whose GetEx calls
                                ' refill them.
                                If Not IsNothing(aOtherPhones) Then
                                    aOtherPhones = Nothing
                                End If
                                If Not IsNothing(aOtherWebPages) Then
                                    aOtherWebPages = Nothing
                                End If
                            Else
                                ' Records the failed bind with the object's path and the error
                                ' values from adsError; _hostName is passed for two of the
                                ' arguments.
                                Call DirectoryUtilities.SetErrorInfo(_errorSource, _hostName, _hostName, _reportName, ("Bind to: " & normalDN), adsError(0), adsError(1), "Contact", GetReportTitle((_reportName)))
                                ' A critical error code stops the whole export, while any other
                                ' bind error skips only this contact.
                                If DirectoryUtilities.IsCriticalErrorCode(adsError(0)) Then
                                    Exit Do
                                End If
                                ' Releases the error array so the next failed bind fills a fresh
                                ' one.
                                If Not IsNothing(adsError) Then
                                    adsError = Nothing
                                End If
                            End If

                            ' Advances the cache cursor on every path through the loop body except
                            ' the critical-error exit; without it the same row would be processed
                            ' endlessly.
                            adoADRS.MoveNext()
                        Loop
                    End If
                End If
            End If
        End If

        ' Closes only the objects whose state shows them open, so a failure earlier in the nesting
        ' still ends here.
        If (adoADCon.state) Then adoADCon.Close()
        If (adoADRS.state) Then adoADRS.Close()
        If (adoCacheCon.state) Then adoCacheCon.Close()
        If (adoCacheRS.state) Then adoCacheRS.Close()

        ' Clear Out Error Handler.
        If Not IsNothing(adsError) Then
            ' Drops any error array left from the last failed bind.
            adsError = Nothing
        End If

' Reached by falling through from the close steps above.
CleanUpAndExit:
        '**************************************************************
        ' Release captured references
        '**************************************************************
        adsADObj = Nothing
        ' Releases the COM references held for the connections and recordsets.
        adoADCon = Nothing
        adoADRS = Nothing
        adoCacheCon = Nothing
        adoCacheRS = Nothing
        ' Returns before the handler block so the normal path never shows the error box.
        Exit Sub

        ' Generic Error Handler. 
ErrHandler:
        ' Shows the error text in a message box, then resumes at the statement after the one that
        ' failed.
        MsgBox(Err.Description, MsgBoxStyle.OkOnly, "GetContactGeneralProp - Error")
        Resume Next

    End Sub

End Class
End Namespace
