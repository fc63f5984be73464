' Builds a domain-trust report: it reads the trust entries listed for one target host in an
' enumeration database, binds to each one over LDAP, turns its direction, type and attribute flags
' into text, and adds one row to tblDomainTrust for each entry that binds. The creation and change
' times are shifted by the local time-zone offsets before they are stored. Errors are handled
' inline under On Error Resume Next, so failures go to AdHelper.SetErrorInfo or
' AdHelper.WriteToLog and the loop moves on to the next entry. Option Strict Off is what allows
' the late-bound calls on the Object variables.
Option Strict Off
Option Explicit On

Imports MelteRio.ActiveDirectory

Namespace MelteRio
Partial Public Class Domain

    ''' <summary>
    ''' The three ByRef strings are only read here: two database names for AdHelper.OpenConnection
    ''' and the user name for each LDAP bind, which is paired with the _password field.
    ''' </summary>
    Private Sub CollectTrustInformation(ByRef strEnumDBName As String, ByRef strReportDBName As String, ByRef strUserName As String)

        ' Every failing statement falls through to the next one, so the code sets a default before
        ' each risky Get and clears Err before each check. The result is that Err.Number reflects
        ' only the call just made, and a failed read leaves the default in place.
        On Error Resume Next
        Dim lngOffsetHr As Integer
        Dim lngOffsetMin As Integer
        ' Holds the error details that AdHelper calls fill in, read as elements 0 and 1. It is
        ' reset to Nothing after each reported failure so stale details are not reused.
        Dim udtTZInfo As Object = Nothing
        Dim rsADEnum As Object = Nothing
        Dim rsReport As Object = Nothing
        Dim cnADOCatalog As Object = Nothing
        Dim cnADOTarget As Object = Nothing
        ' Both dates start at the 1/1/1601 sentinel before each read, so the code can tell a value
        ' that was never read from a real timestamp.
        Dim udtTrustDate As Date
        Dim udtTrustModifiedDate As Date

        Dim strPath As String
        Dim objRoot As Object
        Dim objTrust As Object
        Dim lngTrustDirection As Integer
        Dim lngTrustType As Integer
        Dim lngTrustAttr As Integer
        Dim strTrustedDomains As String
        Dim strTrusted As String
        Dim strTrusting As String
        Dim strTrustDirection As String
        Dim strTrustType As String
        Dim strTrustAttrL1 As String
        Dim strTrustAttrL2 As String
        Dim strCanonicalName As String
        Dim strHostDomainDNSName As String

        ' Time-zone data is fetched once, before any trust is read, because the same offsets are
        ' applied to every trust's dates.
        objProcessingDlg.SetReportItemDescription("Retrieving Time Zone information from '" & _
            Environ("COMPUTERNAME") & "'...")

        ' A failure is logged but does not stop collection. The report still runs, using whatever
        ' values the offsets hold.
        If AdHelper.GetTimeZoneInformation(lngOffsetHr, lngOffsetMin, udtTZInfo) = False Then
            Call AdHelper.SetErrorInfo(_errorSource, Environ("COMPUTERNAME"), Environ("COMPUTERNAME"), _reportName, "Time Zone information", _
                udtTZInfo(0), udtTZInfo(1), "Domain", GetReportName(_reportName))
            ' Clearing the error details here keeps this failure from being reported again by a
            ' later check.
            If IsNothing(udtTZInfo) = False Then udtTZInfo = Nothing
        End If

        ' The Cancel button is enabled only once collection starts, and the loop below stops on
        ' EndOfRecords as well as on end of data.
        objProcessingDlg.SetReportDescription("Collecting '" & GetReportName(_reportName) & "' report for '" & _
            _domainName & "'")
        objProcessingDlg.EnableCancelButton(True)

        'open catalog database connection
        If AdHelper.OpenConnection(cnADOCatalog, strReportDBName) Then
            ' The filter 1=2 matches no rows, so this opens an empty recordset that carries only
            ' the table's columns, ready for AddNew.
            If AdHelper.OpenRecordSet(rsReport, "Select * from tblDomainTrust where 1=2", cnADOCatalog, _
                AdsConstants.CursorType.adOpenForwardOnly, AdsConstants.LockType.adLockOptimistic, AdsConstants.CursorLocation.adUseServer) Then
                'open a connection to the Forest-wide enumeration data
                If AdHelper.OpenConnection(cnADOTarget, strEnumDBName) Then
                    ' Only enumeration rows for this target host and this class are read, and each
                    ' row gives one trust's adspath and Name.
                    If AdHelper.OpenRecordSet(rsADEnum, "Select * from tblADEnum where " & _
                        "[HostName] = " & AdHelper.Quotes(_targetHostName) & " And [ClassName] = " & AdHelper.Quotes(ClassName), cnADOTarget, _
                        AdsConstants.CursorType.adOpenForwardOnly, AdsConstants.LockType.adLockReadOnly, AdsConstants.CursorLocation.adUseServer) Then

                        'bind to the root of the current domain so that you can then get
                        'the naming context for the current hostname
                        strPath = "LDAP://" & _targetHostName & "/RootDSE"
                        ' Messages are pumped only when input is waiting, which keeps the progress
                        ' dialog and its Cancel button responsive during slow LDAP calls without
                        ' the cost of calling DoEvents every time.
                        If AdsConstants.GetInputState() <> 0 Then System.Windows.Forms.Application.DoEvents()
                        Err.Clear()
                        ' RootDSE is bound first because it is the only way here to learn the
                        ' domain's naming context for this host.
                        If AdHelper.ADsOpenObject(strPath, strUserName, _password, objRoot, udtTZInfo) Then
                            If AdsConstants.GetInputState() <> 0 Then System.Windows.Forms.Application.DoEvents()
                            strPath = Replace(strPath, "RootDSE", "")
                            strPath = strPath & objRoot.Get("defaultNamingContext")
                            If AdsConstants.GetInputState() <> 0 Then System.Windows.Forms.Application.DoEvents()

                            'bind to the current object
                            Err.Clear()
                            ' objRoot is reused and now points at the domain object itself, which
                            ' is where dc and canonicalName are read from.
                            If AdHelper.ADsOpenObject(strPath, strUserName, _password, objRoot, udtTZInfo) Then
                                If AdsConstants.GetInputState() <> 0 Then System.Windows.Forms.Application.DoEvents()

                                Err.Clear()
                                ' Loading both attributes into the property cache in one call
                                ' means the two Get calls below do not each go back to the server.
                                objRoot.GetInfoEx(New Object() {"dc", "canonicalName"}, 0)
                                Err.Clear()
                                strHostDomainDNSName = ""
                                ' Each value is set to "" first so that, if the Get fails, the
                                ' report gets an empty cell and not the value from an earlier
                                ' step.
                                strHostDomainDNSName = objRoot.Get("dc")
                                Err.Clear()
                                strCanonicalName = ""
                                strCanonicalName = objRoot.Get("canonicalName")

                                ' The exit condition is checked before each enumeration row, so a
                                ' cancel takes effect between trusts and never partway through
                                ' one.
                                While (Not EndOfRecords) And (Not rsADEnum.EOF)
                                    If (AdsConstants.GetInputState() <> 0) Then System.Windows.Forms.Application.DoEvents()

                                    ' strPath is overwritten with each trust's path, so the
                                    ' bind-failure messages below name the object that failed.
                                    strPath = rsADEnum("adspath").Value

                                    ' A bind failure for one trust skips that trust's row entirely
                                    ' and reports it, and only a critical error code stops the
                                    ' loop.
                                    If AdHelper.ADsOpenObject(strPath, strUserName, _password, objTrust, udtTZInfo) Then
                                        objProcessingDlg.SetReportItemDescription("Processing: " & rsADEnum("Name").Value)

                                        'get what's needed for the report
                                        Err.Clear()
                                        ' Caches the trust attributes read below in a single round
                                        ' trip. The Gets that follow still run even if this call
                                        ' fails.
                                        objTrust.GetInfoEx(New Object() {"trustype", "trustAttributes", _
                                            "trustDirection", "trustPartner", "whenCreated", "whenChanged"}, 0)

                                        Err.Clear()
                                        strTrustedDomains = ""
                                        ' trustPartner names the other domain in the trust and
                                        ' fills the Trusted/Trusting Domain(s) column.
                                        strTrustedDomains = objTrust.Get("trustPartner")
                                        Err.Clear()
                                        'figure out the trust relation
                                        strTrustDirection = ""
                                        strTrusting = ""
                                        strTrusted = ""

                                        ' The -1 preset and the Err.Number check together mean a
                                        ' failed read leaves all three direction strings empty.
                                        lngTrustDirection = -1
                                        lngTrustDirection = objTrust.Get("trustDirection")
                                        If (Err.Number = 0) Then
                                            ' Value 3 sets both flags to Yes. Value 1 marks the
                                            ' partner as trusting only and value 2 as trusted
                                            ' only. Value 0 is shown as Disabled with both flags
                                            ' left empty.
                                            If (lngTrustDirection = 3) Then
                                                strTrustDirection = "Bidirectional"
                                                strTrusted = "Yes"
                                                strTrusting = "Yes"
                                            ElseIf (lngTrustDirection = 1) Then
                                                strTrustDirection = "Inbound"
                                                strTrusted = "No"
                                                strTrusting = "Yes"
                                            ElseIf (lngTrustDirection = 2) Then
                                                strTrustDirection = "Outbound"
                                                strTrusted = "Yes"
                                                strTrusting = "No"
                                            ElseIf (lngTrustDirection = 0) Then
                                                '(trustdirection=0 means the trust is there, but it's disabled)
                                                strTrustDirection = "Disabled"
                                            Else
                                                ' Any other value is shown in hex, for example 5
                                                ' gives "Unknown (0x5)".
                                                strTrustDirection = "Unknown (0x" & Hex(lngTrustDirection) & ")"
                                            End If
                                        End If
                                        Err.Clear()
                                        strTrustType = ""
                                        ' Same pattern as direction: a failed read leaves
                                        ' strTrustType empty, and an unlisted value is shown in
                                        ' hex.
                                        lngTrustType = -1
                                        lngTrustType = objTrust.Get("trustType")
                                        If (Err.Number = 0) Then
                                            If (lngTrustType = 1) Then
                                                strTrustType = "NT 4 (Downlevel)"
                                            ElseIf (lngTrustType = 2) Then
                                                strTrustType = "NT 5 (Uplevel)"
                                            ElseIf (lngTrustType = 3) Then
                                                strTrustType = "MIT Kerberos realm"
                                            ElseIf (lngTrustType = 4) Then
                                                strTrustType = "DCE realm"
                                            Else
                                                strTrustType = "Unknown (0x" & Hex(lngTrustType) & ")"
                                            End If
                                        End If
                                        Err.Clear()
                                        strTrustAttrL1 = ""
                                        strTrustAttrL2 = ""
                                        ' Each recognised bit adds a label that ends in a comma,
                                        ' labels after the first are separated by a space, and the
                                        ' last comma is removed afterwards.
                                        lngTrustAttr = -1
                                        lngTrustAttr = objTrust.Get("trustAttributes")
                                        If (Err.Number = 0) Then
                                            ' Worked example for value 5 (bits 1 and 4): bit 1
                                            ' gives "non-transitive,", bit 4 appends " filter SIDs
                                            ' (quarantined),", and the trim at the end leaves
                                            ' "non-transitive, filter SIDs (quarantined)".
                                            If (lngTrustAttr And 1) = 1 Then
                                                strTrustAttrL1 = "non-transitive,"
                                            End If
                                            If (lngTrustAttr And 2) = 2 Then
                                                strTrustAttrL2 = "uplevel clients only,"
                                                ' The ISEmpty test decides whether a separating
                                                ' space is needed before this label, so the first
                                                ' label added has no leading space.
                                                If (AdHelper.ISEmpty(strTrustAttrL1)) Then
                                                    strTrustAttrL1 = strTrustAttrL1 & strTrustAttrL2
                                                Else
                                                    strTrustAttrL1 = strTrustAttrL1 & Space(1) & strTrustAttrL2
                                                End If
                                            End If
                                            If (lngTrustAttr And 4) = 4 Then
                                                strTrustAttrL2 = "filter SIDs (quarantined),"
                                                If (AdHelper.ISEmpty(strTrustAttrL1)) Then
                                                    strTrustAttrL1 = strTrustAttrL1 & strTrustAttrL2
                                                Else
                                                    strTrustAttrL1 = strTrustAttrL1 & Space(1) & strTrustAttrL2
                                                End If
                                            End If
                                            If (lngTrustAttr And 8) = 8 Then
                                                strTrustAttrL2 = "forest transitive,"
                                                If (AdHelper.ISEmpty(strTrustAttrL1)) Then
                                                    strTrustAttrL1 = strTrustAttrL1 & strTrustAttrL2
                                                Else
                                                    strTrustAttrL1 = strTrustAttrL1 & Space(1) & strTrustAttrL2
                                                End If
                                            End If
                                            If (lngTrustAttr And 16) = 16 Then
                                                strTrustAttrL2 = "cross organization,"
                                                If (AdHelper.ISEmpty(strTrustAttrL1)) Then
                                                    strTrustAttrL1 = strTrustAttrL1 & strTrustAttrL2
                                                Else
                                                    strTrustAttrL1 = strTrustAttrL1 & Space(1) & strTrustAttrL2
                                                End If
                                            End If
                                            If (lngTrustAttr And 32) = 32 Then
                                                strTrustAttrL2 = "internal to forest,"
                                                If (AdHelper.ISEmpty(strTrustAttrL1)) Then
                                                    strTrustAttrL1 = strTrustAttrL1 & strTrustAttrL2
                                                Else
                                                    strTrustAttrL1 = strTrustAttrL1 & Space(1) & strTrustAttrL2
                                                End If
                                            End If
                                            If (lngTrustAttr And 64) = 64 Then
                                                strTrustAttrL2 = "treat as external,"
                                                If (AdHelper.ISEmpty(strTrustAttrL1)) Then
                                                    strTrustAttrL1 = strTrustAttrL1 & strTrustAttrL2
                                                Else
                                                    strTrustAttrL1 = strTrustAttrL1 & Space(1) & strTrustAttrL2
                                                End If
                                            End If
                                            If (lngTrustAttr And 128) = 128 Then
                                                strTrustAttrL2 = "MIT trust with RC4 encryption,"
                                                If (AdHelper.ISEmpty(strTrustAttrL1)) Then
                                                    strTrustAttrL1 = strTrustAttrL1 & strTrustAttrL2
                                                Else
                                                    strTrustAttrL1 = strTrustAttrL1 & Space(1) & strTrustAttrL2
                                                End If
                                            End If
                                            ' The two highest checks test bits 4194304 and
                                            ' 8388608. Bits between 128 and these are not given
                                            ' labels.
                                            If (lngTrustAttr And 4194304) = 4194304 Then
                                                strTrustAttrL2 = "tree parent,"
                                                If (AdHelper.ISEmpty(strTrustAttrL1)) Then
                                                    strTrustAttrL1 = strTrustAttrL1 & strTrustAttrL2
                                                Else
                                                    strTrustAttrL1 = strTrustAttrL1 & Space(1) & strTrustAttrL2
                                                End If
                                            End If
                                            If (lngTrustAttr And 8388608) = 8388608 Then
                                                strTrustAttrL2 = "tree root,"
                                                If (AdHelper.ISEmpty(strTrustAttrL1)) Then
                                                    strTrustAttrL1 = strTrustAttrL1 & strTrustAttrL2
                                                Else
                                                    strTrustAttrL1 = strTrustAttrL1 & Space(1) & strTrustAttrL2
                                                End If
                                            End If

                                            ' Removes only the final character, which is always
                                            ' the trailing comma of the last label added.
                                            If (AdHelper.ISEmpty(strTrustAttrL1) = False) Then
                                                strTrustAttrL1 = Mid(strTrustAttrL1, 1, Len(strTrustAttrL1) - 1)
                                            ElseIf (lngTrustAttr > 0) Then
                                                ' A nonzero value with no labelled bits is shown in
                                                ' hex, for example 256 gives "Unknown (0x100)". A
                                                ' value of zero leaves the column empty.
                                                strTrustAttrL1 = "Unknown (0x" & Hex(lngTrustAttr) & ")"
                                            End If
                                        End If

                                        Err.Clear()
                                        ' If whenCreated cannot be read, the sentinel remains, so
                                        ' the date is not shifted and the Created column is left
                                        ' unset.
                                        udtTrustDate = #1/1/1601#
                                        udtTrustDate = objTrust.Get("whenCreated")
                                        If (udtTrustDate <> #1/1/1601#) Then
                                            ' The two time-zone offsets from
                                            ' GetTimeZoneInformation are applied one after the
                                            ' other, with the minute interval.
                                            udtTrustDate = DateAdd(DateInterval.Minute, lngOffsetHr, udtTrustDate)
                                            udtTrustDate = DateAdd(DateInterval.Minute, lngOffsetMin, udtTrustDate)
                                        End If
                                        Err.Clear()
                                        udtTrustModifiedDate = #1/1/1601#
                                        udtTrustModifiedDate = objTrust.Get("whenChanged")
                                        If (udtTrustModifiedDate <> #1/1/1601#) Then
                                            udtTrustModifiedDate = DateAdd(DateInterval.Minute, lngOffsetHr, udtTrustModifiedDate)
                                            udtTrustModifiedDate = DateAdd(DateInterval.Minute, lngOffsetMin, udtTrustModifiedDate)
                                        End If
                                        Err.Clear()
                                        'add row to report

                                        rsReport.AddNew()
                                        ' The first three columns come from class fields and are
                                        ' the same for every trust row; the rest come from this
                                        ' trust and its domain.
                                        rsReport("DomainName") = _domainName
                                        rsReport("HostName") = _hostName
                                        rsReport("TargetHostName") = _targetHostName
                                        rsReport("Object Name") = strHostDomainDNSName
                                        rsReport("Fully qualified domain name of object") = strCanonicalName
                                        rsReport("Trusted/Trusting Domain(s)") = strTrustedDomains
                                        rsReport("Trusted") = strTrusted
                                        rsReport("Trusting") = strTrusting
                                        rsReport("Trust Direction") = strTrustDirection
                                        rsReport("Trust Type") = strTrustType
                                        rsReport("Trust Attributes") = strTrustAttrL1

                                        ' The date columns are written only for dates that were
                                        ' actually read, so a failed read leaves them unset
                                        ' instead of storing 1601.
                                        If (udtTrustDate <> #1/1/1601#) Then rsReport("Created") = udtTrustDate
                                        If (udtTrustModifiedDate <> #1/1/1601#) Then rsReport("Modified") = udtTrustModifiedDate

                                        ' Any error since the last Err.Clear, including from the
                                        ' column assignments, is logged here as a failed row.
                                        rsReport.Update()
                                        If Err.Number <> 0 Then
                                            Call AdHelper.WriteToLog(Err.Number, Err.Description, "Domain", GetReportName(_reportName))
                                            ' Cancelling drops the pending new row so the next
                                            ' AddNew starts from a clean state and the bad row is
                                            ' not saved.
                                            rsReport.CancelUpdate()
                                        End If
                                        Err.Clear()
                                    Else
                                        ' The message includes the trust's adspath so the failing
                                        ' object can be found. The error details are cleared after
                                        ' logging unless the loop exits.
                                        Call AdHelper.SetErrorInfo(_errorSource, _hostName, _targetHostName, _reportName, "Bind to: " & strPath, _
                                            udtTZInfo(0), udtTZInfo(1), "Domain", GetReportName(_reportName))
                                        ' A critical code, as judged by
                                        ' AdHelper.IsCriticalErrorCode, stops processing of all
                                        ' remaining trusts. Other codes skip only this one.
                                        If AdHelper.IsCriticalErrorCode(udtTZInfo(0)) Then Exit While
                                        If IsNothing(udtTZInfo) = False Then udtTZInfo = Nothing
                                    End If

                                    ' Runs after both a success and a non-critical failure, so
                                    ' every enumeration row is visited at most once.
                                    rsADEnum.MoveNext()
                                End While
                            Else
                                ' The domain object would not bind, so no trust rows are read.
                                ' strPath here is the naming-context path.
                                Call AdHelper.SetErrorInfo(_errorSource, _hostName, _targetHostName, _reportName, "Bind to: " & strPath, _
                                    udtTZInfo(0), udtTZInfo(1), "Domain", GetReportName(_reportName))
                            End If
                        Else
                            ' RootDSE would not bind, so the naming context is unknown and no
                            ' trusts are processed.
                            Call AdHelper.SetErrorInfo(_errorSource, _hostName, _targetHostName, _reportName, "Bind to: " & strPath, _
                                udtTZInfo(0), udtTZInfo(1), "Domain", GetReportName(_reportName))
                        End If
                        ' Each resource is closed in the block that opened it, with the innermost
                        ' closed first.
                        Call AdHelper.CloseRecordset(rsADEnum, True)
                    End If
                    Call AdHelper.CloseConnection(cnADOTarget)
                End If
                Call AdHelper.CloseRecordset(rsReport, True)
            End If
            Call AdHelper.CloseConnection(cnADOCatalog)
        End If

        ' The final pass releases anything still referenced after the nested blocks. Whether the
        ' nested Close calls clear these variables depends on AdHelper, so this pass runs them
        ' again when a reference remains.
        If IsNothing(udtTZInfo) = False Then udtTZInfo = Nothing
        If rsADEnum IsNot Nothing Then Call AdHelper.CloseRecordset(rsADEnum, True)
        If cnADOTarget IsNot Nothing Then Call AdHelper.CloseConnection(cnADOTarget)
        If rsReport IsNot Nothing Then Call AdHelper.CloseRecordset(rsReport, True)
        If cnADOCatalog IsNot Nothing Then Call AdHelper.CloseConnection(cnADOCatalog)
        ' The LDAP objects are released last, after every use of them has finished.
        objTrust = Nothing
        objRoot = Nothing

    End Sub

End Class
End Namespace
