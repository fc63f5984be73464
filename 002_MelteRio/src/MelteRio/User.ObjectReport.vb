' Copies the properties of directory objects listed for one host and class into a report table.
' ExportObjects reads matching rows of tblADEnum from one Jet database and binds to each row's
' adspath with the given credentials. For each object it reads the name, GUID, SID, canonical
' name, class, creation and change times and update sequence numbers, then appends one row to
' _tableName in a second Jet database. Errors are handled inline: each read clears Err, tries the
' property, and keeps an empty value, a sentinel or another column when the read fails. Progress
' goes to objProcessingDlg, and the loop checks _stopRequested before each object.
Imports System.Math

Namespace MelteRio
Partial Public Class User

#Region "Private Variables"

#End Region

#Region "Property Sub And Functions"

    Private Sub ExportObjects(ByRef strConnectString As String, ByRef strDBPath As String, ByRef strUserName As String)

        ' Every failing statement continues at the next line, so each property read below is
        ' preceded by Err.Clear and followed by a check of Err.Number, and Err then reflects only
        ' that read.
        On Error Resume Next

        ' ADO is late-bound through CreateObject, so its cursor and lock enum values are declared
        ' locally.
        Const adOpenForwardOnly As Integer = 0
        Const adLockReadOnly As Integer = 1
        Const adLockPessimistic As Integer = 2

        Dim lngTimeZone As Integer
        Dim lngOffset As Integer
        Dim tzi As Object
        Dim conTmp As Object
        Dim rsTmp As Object
        Dim rsEnum As Object
        Dim strTmp As String
        Dim cnBase As Object
        Dim mybyteGUID() As Byte
        Dim mybyteSID() As Byte
        Dim objGroup As Object
        Dim objLargeInteger As Object

        conTmp = CreateObject("ADODB.Connection")
        cnBase = CreateObject("ADODB.Connection")

        'Get the time zone information of the local computer
        objProcessingDlg.SetReportItemDescription("Retrieving Time Zone information from '" & Environ("COMPUTERNAME") & "'...")

        ' The helper fills lngOffset and lngTimeZone, which are later added as minutes to each
        ' timestamp. On failure tzi holds the error values passed as tzi(0) and tzi(1), and the
        ' export still continues with whatever offsets were set.
        If Not ActiveDirectory.AdHelper.GetTimeZoneInformation(lngOffset, lngTimeZone, tzi) Then
            ActiveDirectory.AdHelper.SetErrorInfo(_errorSource, Environ("COMPUTERNAME"), Environ("COMPUTERNAME"), _reportName, "Time Zone information", tzi(0), tzi(1), "User", GetReportCategory(_reportName))
            If Not IsNothing(tzi) Then tzi = Nothing
        End If

        objProcessingDlg.SetReportDescription("Collecting '" & GetReportCategory(_reportName) & "' report for '" & _domainName & "'")

        objProcessingDlg.EnableCancelButton(True)

        ' cnBase is the destination database at strDBPath, and the report rows are written there.
        cnBase.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & strDBPath)

        'Check Connection
        If cnBase.state Then

            rsTmp = CreateObject("ADODB.Recordset")

            ' The condition 1=2 matches no rows, so the recordset only supplies the table's
            ' columns for AddNew.
            strTmp = "Select * from " & _tableName & " where 1=2"

            ' A pessimistic lock makes the recordset writable. A read-only lock would make AddNew
            ' and Update fail.
            rsTmp.Open(strTmp, cnBase, adOpenForwardOnly, adLockPessimistic)

            'Check Recordset
            If rsTmp.state Then

                ' conTmp is the source database at strConnectString, which holds tblADEnum.
                conTmp.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & strConnectString)

                If conTmp.state Then

                    Dim strGroupName As String
                    Dim strObjectName As String
                    Dim strCanonicalName As String
                    Dim dteWhenCreated As Date
                    Dim dteWhenChanged As Date
                    Dim dblUSNCreated As Double
                    Dim dblUSNChanged As Double
                    Dim lngHighPart As Integer
                    Dim lngLowPart As Integer
                    Dim strDummy As String
                    Dim strSID As String
                    Dim strDomainName As String

                    'Enum objects
                    rsEnum = CreateObject("ADODB.Recordset")

                    ' Only objects enumerated for _targetHostName and _className are exported, and
                    ' Quotes wraps each filter value for the SQL text.
                    rsEnum.Open("Select * from tblADEnum where [HostName] = " & ActiveDirectory.AdHelper.Quotes(_targetHostName) & " And [ClassName] = " & ActiveDirectory.AdHelper.Quotes(_className), conTmp, adOpenForwardOnly, adLockReadOnly)

                    If rsEnum.state Then

                        'Browse recordset
                        Do While Not _stopRequested And Not rsEnum.EOF

                            ' When input is pending, DoEvents lets the dialog process it during a
                            ' long loop, including the enabled cancel button.
                            If ActiveDirectory.AdsConstants.GetInputState() Then System.Windows.Forms.Application.DoEvents()

                            strGroupName = rsEnum("adspath").Value

                            Err.Clear()

                            ' tzi is reused here to receive the bind error, which the Else branch
                            ' reports.
                            If ActiveDirectory.AdHelper.ADsOpenObject(strGroupName, strUserName, _password, objGroup, tzi) Then

                                objProcessingDlg.SetReportItemDescription("Processing: " & rsEnum("Name").Value)

                                Err.Clear()

                                ' All needed attributes are loaded into the object's property
                                ' cache in one call before the individual Get calls read them.
                                objGroup.GetInfoEx(New Object() {"cn", "objectGUID", "objectSID", "canonicalName", "Class", "whenCreated", "whenChanged", "uSNCreated", "uSNChanged"}, 0)

                                Err.Clear()

                                strObjectName = Trim(objGroup.Get("cn"))

                                ' An object without a usable cn falls back to its name property.
                                If ActiveDirectory.AdHelper.ISEmpty(strObjectName) Then

                                    Err.Clear()

                                    strObjectName = objGroup.name

                                End If

                                Err.Clear()

                                ' strDummy carries the GUID string. It is reset here so a failed
                                ' read leaves it empty instead of holding the previous object's
                                ' GUID.
                                strDummy = String.Empty

                                mybyteGUID = objGroup.Get("objectGUID")

                                If Err.Number = 0 Then
                                    ActiveDirectory.AdHelper.GetStringGUID(mybyteGUID, strDummy)

                                    If Not IsNothing(mybyteGUID) Then mybyteGUID = Nothing

                                End If

                                Err.Clear()

                                strSID = String.Empty

                                mybyteSID = objGroup.Get("objectSID")

                                If Err.Number = 0 Then

                                    ActiveDirectory.AdHelper.GetStringSID(mybyteSID, strSID)

                                    If Not IsNothing(mybyteSID) Then mybyteSID = Nothing

                                End If

                                Err.Clear()

                                strCanonicalName = String.Empty

                                ' If canonicalName cannot be read, the enumerated row's
                                ' distinguishedName is stored in the same column instead.
                                strCanonicalName = objGroup.Get("canonicalName")

                                If Err.Number <> 0 Then

                                    strCanonicalName = rsEnum("distinguishedName").Value

                                End If

                                Err.Clear()

                                strDomainName = objGroup.Class

                                Err.Clear()

                                ' The 1/1/1601 value is a sentinel. If Get fails, the assignment
                                ' is skipped and the sentinel remains, so neither the time offsets
                                ' nor the Created column are applied.
                                dteWhenCreated = #1/1/1601#

                                dteWhenCreated = objGroup.Get("whenCreated")

                                If dteWhenCreated <> #1/1/1601# Then
                                    ' Both minute offsets from GetTimeZoneInformation are added in
                                    ' turn. For example, offsets of -60 and 0 move a value of
                                    ' 10:00 to 09:00.
                                    dteWhenCreated = DateAdd(DateInterval.Minute, lngOffset, dteWhenCreated)
                                    dteWhenCreated = DateAdd(DateInterval.Minute, lngTimeZone, dteWhenCreated)
                                End If

                                Err.Clear()

                                dteWhenChanged = #1/1/1601#

                                dteWhenChanged = objGroup.Get("whenChanged")

                                If dteWhenChanged <> #1/1/1601# Then
                                    dteWhenChanged = DateAdd(DateInterval.Minute, lngOffset, dteWhenChanged)
                                    dteWhenChanged = DateAdd(DateInterval.Minute, lngTimeZone, dteWhenChanged)
                                End If

                                Err.Clear()

                                ' A value of -1 marks "not read", and the Original USN column is
                                ' then left unset.
                                dblUSNCreated = -1

                                objLargeInteger = objGroup.Get("uSNCreated")

                                If Err.Number = 0 Then

                                    lngHighPart = objLargeInteger.HighPart

                                    lngLowPart = objLargeInteger.LowPart

                                    ' LowPart is a signed 32-bit value, so a negative LowPart
                                    ' stands for a value of 2^31 or more. Raising HighPart by one
                                    ' makes the signed sum come out right. For example, HighPart 0
                                    ' and LowPart -1 give 1*2^32 - 1 = 4294967295, and HighPart 2
                                    ' and LowPart 5 give 8589934597.
                                    If (lngLowPart < 0) Then
                                        lngHighPart = lngHighPart + 1
                                    End If

                                    dblUSNCreated = Abs(lngHighPart * 2 ^ 32 + lngLowPart)

                                End If

                                ' The COM reference is released before uSNChanged reuses the same
                                ' variable.
                                objLargeInteger = Nothing

                                Err.Clear()

                                dblUSNChanged = -1

                                objLargeInteger = objGroup.Get("uSNChanged")

                                If Err.Number = 0 Then

                                    lngHighPart = objLargeInteger.HighPart

                                    lngLowPart = objLargeInteger.LowPart

                                    If (lngLowPart < 0) Then
                                        lngHighPart = lngHighPart + 1
                                    End If

                                    dblUSNChanged = Abs(lngHighPart * 2 ^ 32 + lngLowPart)

                                End If

                                objLargeInteger = Nothing

                                Err.Clear()

                                'Insert data
                                rsTmp.AddNew()
                                ' One row is written per bound object. The context columns come
                                ' from class fields, and the rest come from the reads above.
                                rsTmp("DomainName") = _domainName
                                rsTmp("HostName") = _hostName
                                rsTmp("TargetHostName") = _targetHostName
                                rsTmp("Object Name") = strObjectName
                                rsTmp("Object GUID") = strDummy
                                rsTmp("Object SID") = strSID
                                rsTmp("Fully qualified domain name of object") = strCanonicalName
                                rsTmp("Object class") = strDomainName
                                ' Optional columns are assigned only when their read succeeded, so
                                ' sentinel values never reach the table.
                                If dteWhenCreated <> #1/1/1601# Then rsTmp("Created") = dteWhenCreated
                                If dteWhenChanged <> #1/1/1601# Then rsTmp("Modified") = dteWhenChanged
                                If dblUSNCreated <> -1 Then rsTmp("Original USN") = dblUSNCreated
                                If dblUSNChanged <> -1 Then rsTmp("Current USN") = dblUSNChanged
                                rsTmp.Update()

                                ' A failed insert is logged and the pending row is cancelled, so
                                ' the next AddNew does not start on a half-filled record.
                                If Err.Number <> 0 Then
                                    ActiveDirectory.AdHelper.WriteToLog(Err.Number, Err.Description, "User", GetReportCategory(_reportName))
                                    rsTmp.CancelUpdate()
                                End If

                                Err.Clear()

                                ' The strings are reset so the next object cannot inherit them.
                                strObjectName = String.Empty
                                strCanonicalName = String.Empty
                                strDomainName = String.Empty
                            Else
                                ActiveDirectory.AdHelper.SetErrorInfo(_errorSource, _hostName, _hostName, _reportName, "Bind to: " & strGroupName, tzi(0), tzi(1), "User", GetReportCategory(_reportName))
                                ' A critical bind error stops the whole export. Any other error
                                ' skips only this object and clears tzi.
                                If ActiveDirectory.AdHelper.IsCriticalErrorCode(tzi(0)) Then
                                    Exit Do
                                Else
                                    If Not IsNothing(tzi) Then tzi = Nothing
                                End If 'ISCritical
                            End If 'bindto
                            ' The cursor advances after both successful and failed binds, but not
                            ' after a critical error, which leaves the loop first.
                            rsEnum.MoveNext()
                        Loop
                    End If 'Recordset
                End If 'Connection
            End If 'Recordset
        End If 'Connection

        'Clean up
        If conTmp.state Then conTmp.Close()

        ' The recordsets and connections are closed only if they report an open state. All COM
        ' references are then released.
        If rsEnum.state Then rsEnum.Close()

        If cnBase.state Then cnBase.Close()

        If rsTmp.state Then rsTmp.Close()

        If Not IsNothing(tzi) Then tzi = Nothing

        If Not IsNothing(mybyteGUID) Then mybyteGUID = Nothing

        If Not IsNothing(mybyteSID) Then mybyteSID = Nothing

        objGroup = Nothing
        objLargeInteger = Nothing

        conTmp = Nothing
        rsEnum = Nothing
        cnBase = Nothing
        rsTmp = Nothing

        Exit Sub

ErrorHandler:
        MsgBox(Err.Description, MsgBoxStyle.OkOnly, "GetUserObjectProp - Error")
        Resume Next
    End Sub

#End Region

End Class
End Namespace
