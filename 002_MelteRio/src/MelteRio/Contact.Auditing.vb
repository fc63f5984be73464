' Builds a per-contact audit report from directory security descriptors. Contact rows for the
' target host and class are read from an enumeration Jet database, each object is bound with the
' supplied credentials, and its owner and SACL are read. The code appends one row to the report
' table of a second Jet database for each entry that DescribeAccessEntry places in a shared list,
' and the inner loop drains that list. The same cache dictionary is passed to the create/delete
' check and to every DescribeAccessEntry call, and it is cleared at the end. Errors are handled
' through Err rather than exceptions.
Imports System.Windows.Forms
Imports MelteRio.ActiveDirectory

Namespace MelteRio
Partial Public Class Contact

    ''' <summary>
    ''' EnumFileName is the source database, ReportFileName receives the rows, and UserName is
    ''' paired with _password for every bind.
    ''' </summary>
    Private Sub WriteAclReport(ByRef EnumFileName As String, ByRef ReportFileName As String, ByRef UserName As String)
        ' A failing statement does not stop the method, so each risky step is preceded by
        ' Err.Clear and judged by Err.Number afterwards; a stale error would otherwise be read as
        ' a new failure.
        On Error Resume Next

        Dim adoEnumConnection As Object
        Dim adoRS As Object
        Dim sADPath As String
        Dim objContact As Object
        Dim objNTSecurityDescriptor As Object
        Dim colAllACEs As List(Of AceEntry)
        Dim ACE As Object
        Dim stOwner As String
        Dim colSACL As Object
        Dim bIsPresent As Boolean
        Dim dAceCache As Dictionary(Of String, AceCache)
        Dim sCanonicalName As String
        Dim sCN As String
        Dim sSQL As String
        Dim adsPath As Object
        Dim adoOutputConnection As Object
        Dim adoOutputRS As Object

        ' Every COM reference starts as Nothing so that the shared cleanup at the end meets a
        ' defined value whichever branch was taken.
        adoRS = Nothing
        adoEnumConnection = Nothing
        objContact = Nothing
        adsPath = Nothing
        adoOutputConnection = Nothing
        adoOutputRS = Nothing

        adoEnumConnection = CreateObject("ADODB.Connection")
        adoOutputConnection = CreateObject("ADODB.Connection")
        colAllACEs = New List(Of AceEntry)
        dAceCache = New Dictionary(Of String, AceCache)

        With objProcessingDlg
            .SetReportDescription("Collecting '" & GetReportTitle(_reportName) & "' report for '" & _domainName & "'")
            .EnableCancelButton(True)
        End With

        'Connect to the output log file
        adoOutputConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & ReportFileName)
        ' A nonzero state means the connection opened; a zero state skips straight to the final
        ' cleanup.
        If adoOutputConnection.state Then
            adoOutputRS = CreateObject("ADODB.Recordset")
            ' The condition 1=2 never holds, so the recordset opens empty but carries the table's
            ' columns, and it is used only to add rows.
            sSQL = "Select * from " & _tableName & " where 1=2"

            'cursorType=2, lockType=3
            adoOutputRS.Open(sSQL, adoOutputConnection, 2, 3)

            If adoOutputRS.state Then

                'Connect to the enumeration database
                adoEnumConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & EnumFileName)
                If adoEnumConnection.state Then

                    'Open contact recordset
                    adoRS = CreateObject("ADODB.Recordset")

                    'Open recordset using a firehose cursor
                    'cursorType=0, lockType=1
                    adoRS.Open("Select * from tblADEnum where [HostName] = " & AdHelper.Quotes(_targetHostName) & " And [ClassName] = " & AdHelper.Quotes(_className), adoEnumConnection, 0, 1)

                    ' A zero state skips the traversal, but the output recordset and both
                    ' connections are still closed below.
                    If adoRS.state Then

                        'Traverse all the contacts
                        While Not _isCancelled And Not adoRS.EOF

                            ' Pending input is pumped so that the processing dialog and its cancel
                            ' button stay responsive during a long traversal.
                            If AdsConstants.GetInputState() <> 0 Then
                                Application.DoEvents()
                            End If

                            sADPath = adoRS("adspath").Value
                            Err.Clear()

                            ' On failure, ADsOpenObject leaves error details in adsPath, which the
                            ' else branch reads as items 0 and 1.
                            If AdHelper.ADsOpenObject(sADPath, UserName, _password, objContact, adsPath) Then

                                objProcessingDlg.SetReportItemDescription("Processing: " & adoRS("Name").Value)

                                Err.Clear()

                                ' 15 combines the owner, group, DACL and SACL flags; the SACL is
                                ' returned with the descriptor only when it is included in the
                                ' mask.
                                objContact.SetOption(AdsConstants.AdsOption.ADS_OPTION_SECURITY_MASK, CType(15, AdsConstants.SecurityInformation))

                                Err.Clear()
                                ' This loads only these three attributes into the property cache,
                                ' so the following Get calls are served from it.
                                objContact.GetInfoEx(New Object() {"cn", "canonicalName", "ntSecurityDescriptor"}, 0)

                                'Get the security descriptor of the object
                                objNTSecurityDescriptor = objContact.Get("ntSecurityDescriptor")

                                ' The check reflects an error from either GetInfoEx or Get; if the
                                ' descriptor cannot be read, the contact produces no rows.
                                If Err.Number = 0 Then
                                    Err.Clear()
                                    'Read the Canonical name of the contact
                                    sCanonicalName = String.Empty
                                    sCanonicalName = objContact.Get("canonicalName")
                                    If Err.Number <> 0 Then
                                        ' When canonicalName cannot be read, the distinguished
                                        ' name from the enumeration row is used instead.
                                        sCanonicalName = adoRS("distinguishedName").Value
                                    End If

                                    stOwner = objNTSecurityDescriptor.Owner
                                    colSACL = objNTSecurityDescriptor.SystemAcl

                                    bIsPresent = AdHelper.IsCreateOrDeleteRightPresentInACL(colSACL, dAceCache)

                                    For Each ACE In colSACL
                                        ' For this ACE, DescribeAccessEntry adds entries to
                                        ' colAllACEs that the loop below turns into rows.
                                        Call DescribeAccessEntry(ACE, colAllACEs, dAceCache)

                                        sCN = String.Empty
                                        sCN = Trim(objContact.Get("cn"))
                                        ' An empty or missing cn falls back to the object's name
                                        ' property.
                                        If AdHelper.ISEmpty(sCN) Then
                                            Err.Clear()
                                            sCN = objContact.name
                                        End If

                                        ' Item 0 is taken and then removed on each pass, so the
                                        ' list is empty before the next ACE. If no entries were
                                        ' added for an ACE, it yields no rows.
                                        While colAllACEs.Count > 0
                                            Err.Clear()
                                            adoOutputRS.AddNew()

                                            adoOutputRS("Object Name") = sCN
                                            adoOutputRS("Fully qualified domain name of object") = sCanonicalName
                                            ' Only when _objectType is 4 is Object Type filled in;
                                            ' otherwise the column keeps its default.
                                            If _objectType = 4 Then
                                                adoOutputRS("Object Type") = "Contact"
                                            End If
                                            adoOutputRS("DomainName") = _domainName
                                            adoOutputRS("HostName") = _hostName
                                            adoOutputRS("TargetHostName") = _targetHostName
                                            adoOutputRS("Owner") = stOwner
                                            adoOutputRS("Name") = colAllACEs.Item(0).AccountName
                                            adoOutputRS("Type") = colAllACEs.Item(0).ACEType
                                            adoOutputRS("Permissions") = colAllACEs.Item(0).Permission
                                            adoOutputRS("Inherited") = colAllACEs.Item(0).InheritedAce
                                            adoOutputRS("Apply To") = colAllACEs.Item(0).ObjectNameToWhichACEApplies

                                            adoOutputRS.Update()
                                            ' A failed Update is logged, and CancelUpdate discards
                                            ' the pending row so the next AddNew starts clean.
                                            If Err.Number <> 0 Then
                                                Call AdHelper.WriteToLog(Err.Number, Err.Description, "Contact", GetReportTitle(_reportName))
                                                adoOutputRS.CancelUpdate()
                                            End If

                                            Err.Clear()
                                            ' The entry is removed even after a failed update, so
                                            ' the loop always makes progress.
                                            colAllACEs.RemoveAt(0)
                                        End While
                                    Next ACE
                                End If
                            Else
                                Call AdHelper.SetErrorInfo(_errorSource, _hostName, _hostName, _reportName, "Bind to: " & sADPath, adsPath(0), adsPath(1), "Contact", GetReportTitle(_reportName))
                                ' A critical bind error ends the whole traversal, but rows that
                                ' were already written stay in the report.
                                If AdHelper.IsCriticalErrorCode(adsPath(0)) Then
                                    Exit While
                                End If
                                If Not IsNothing(adsPath) Then
                                    adsPath = Nothing
                                End If
                            End If
                            ' The cursor advances after both successful and failed binds, so one
                            ' bad object never stalls the loop.
                            adoRS.MoveNext()
                        End While
                    End If
                End If

                'Destroy objects
                adoOutputRS.Close()
                If adoRS.state Then
                    adoRS.Close()
                End If
            End If
            ' The output connection is closed here only when it was opened; the guards below cover
            ' the remaining paths.
            adoOutputConnection.Close()
            If adoEnumConnection.state Then
                adoEnumConnection.Close()
            End If
        End If

        'Clear the data
        dAceCache.Clear()

        ' These guarded closes catch anything left open, for example after Exit While. Under
        ' Resume Next, each guard still runs even when an object was never opened.
        If adoEnumConnection.state Then
            adoEnumConnection.Close()
        End If
        If adoRS.state Then
            adoRS.Close()
        End If
        If adoOutputConnection.state Then
            adoOutputConnection.Close()
        End If
        If adoOutputRS.state Then
            adoOutputRS.Close()
        End If
        If Not IsNothing(adsPath) Then
            adsPath = Nothing
        End If
        ' Dropping the references releases the COM objects once the report is complete.
        colAllACEs = Nothing
        objContact = Nothing
        adoEnumConnection = Nothing
        adoRS = Nothing
        adoOutputConnection = Nothing
        adoOutputRS = Nothing
    End Sub

End Class
End Namespace
