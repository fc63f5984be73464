' Copies directory objects of class _className into a report table in a Jet database. The method
' reads the enumerated adspath rows that match the current host and class. It binds to each one
' with the stored credentials and fetches its naming, class, timestamp and update-sequence
' attributes. It then appends one row per bound object to an empty recordset opened on the report
' table. Progress and cancellation go through objProcessingDlg and _cancelRequested, bind failures
' go to AdHelper.SetErrorInfo, and a critical bind error ends the loop early.
Option Strict Off
Option Explicit On

Imports MelteRio.ActiveDirectory

Namespace MelteRio
Partial Public Class ComputerAccount

    ''' <summary>
    ''' Reads the tblADEnum rows for _hostName and _className from sADCon, binds to each adspath
    ''' using sUserName and _password, and adds one row per bound object to _tableName in
    ''' sMDBFileName.
    ''' </summary>
    Private Sub SyncComputerObjects(ByRef sADCon As String, ByRef sMDBFileName As String, ByRef sUserName As String)

        ' Each failing statement below is skipped. That is why each step clears Err first and
        ' tests Err.Number afterwards to learn whether its own call failed, and why a sentinel set
        ' just before a read survives when that read fails.
        On Error Resume Next

        Dim dtModifiedConverted As Date
        Dim dtCreatedConverted As Date
        Dim lHigh As Object
        Dim lLow As Object
        Dim lHighPart As Integer
        Dim lLowPart As Integer

        Dim dOriginalUSN As Double
        Dim dCurrentUSN As Double

        Dim lBias As Integer
        Dim lTZInBias As Integer

        Dim vType As Object = Nothing

        Dim sTemp As String
        Dim txtSQL As String
        Dim sName As String

        Dim sADsPath As String
        Dim sClassName As String

        Dim oDB As Object
        Dim oRS As Object
        Dim oDomainRS As Object
        Dim oDomainCN As Object
        Dim oCurrentObject As Object = Nothing

        oDB = Nothing
        oDomainCN = Nothing
        oRS = Nothing
        oDomainRS = Nothing

        oDB = CreateObject("ADODB.Connection")
        oDomainCN = CreateObject("ADODB.Connection")

        Call objProcessingDlg.SetReportItemDescription("Retrieving Time Zone information from '" & Environ("COMPUTERNAME") & "'...")

        ' The two bias values are used later to shift whenCreated and whenChanged. If the lookup
        ' fails, the failure is reported, and processing still goes on with whatever values lBias
        ' and lTZInBias hold.
        If AdHelper.GetTimeZoneInformation(lBias, lTZInBias, vType) = False Then
            Call AdHelper.SetErrorInfo(_errorSource, Environ("COMPUTERNAME"), Environ("COMPUTERNAME"), _reportName, "Time Zone information", vType(0), vType(1), "ComputerAccount", GetReportTitle(_reportName))
            If Not IsNothing(vType) Then vType = Nothing
        End If

        Call objProcessingDlg.SetReportDescription("Collecting '" & GetReportTitle(_reportName) & "' report for '" & _domainName & "'")
        Call objProcessingDlg.EnableCancelButton(True)

        oDomainCN.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & sMDBFileName)
        If CBool(oDomainCN.state) Then
            'Create instance of Recordset
            oDomainRS = CreateObject("ADODB.Recordset")
            ' The always-false condition returns no rows. This gives a recordset with the table's
            ' columns that serves only as a target for AddNew; cursor 0 and lock 2 are ADO
            ' forward-only and pessimistic.
            txtSQL = "Select * from " & _tableName & " where 1=2"
            oDomainRS.Open(txtSQL, oDomainCN, 0, 2)
            If CBool(oDomainRS.state) Then
                oDB.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & sADCon)
                If CBool(oDB.state) Then
                    oRS = CreateObject("ADODB.Recordset")
                    ' Forward-only, read-only source of the objects to process; Quotes wraps the
                    ' host and class names for use as SQL literals.
                    oRS.Open("Select * from tblADEnum where [HostName] = " & AdHelper.Quotes(_hostName) & " And [ClassName] = " & AdHelper.Quotes(_className), oDB, 0, 1)
                    If CBool(oRS.state) Then
                        ' The loop stops at the end of the rows or once cancel is requested.
                        ' DoEvents runs only when input is pending, so the cancel button can be
                        ' serviced without pumping messages on every row.
                        Do While ((_cancelRequested = False) And (Not oRS.EOF))
                            If AdsConstants.GetInputState() Then System.Windows.Forms.Application.DoEvents()
                            sADsPath = oRS("adspath").Value

                            Err.Clear()
                            If AdHelper.ADsOpenObject(sADsPath, sUserName, _password, oCurrentObject, vType) Then

                                Call objProcessingDlg.SetReportItemDescription("Processing: " & oRS("Name").Value)

                                Err.Clear()
                                ' Loads all seven attributes into the object's property cache in
                                ' one call before the individual Get calls read them.
                                Call oCurrentObject.GetInfoEx(New Object() {"cn", "canonicalName", "Class", "whenCreated", "whenChanged", "uSNCreated", "uSNChanged"}, 0)

                                Err.Clear()

                                sName = String.Empty
                                sName = oCurrentObject.Get("cn")
                                ' An object without a cn value falls back to its ADSI object name.
                                If AdHelper.ISEmpty(sName) Then
                                    Err.Clear()
                                    sName = oCurrentObject.name
                                End If

                                Err.Clear()

                                sTemp = String.Empty
                                sTemp = oCurrentObject.Get("canonicalName")
                                ' When canonicalName cannot be read, the distinguishedName column
                                ' of the enumeration row is used instead.
                                If Err.Number <> 0 Then sTemp = oRS("distinguishedName").Value

                                Err.Clear()
                                sClassName = String.Empty
                                sClassName = oCurrentObject.Class

                                Err.Clear()
                                ' The date 1/1/1601 marks "no value". If Get or CDate fails, the
                                ' assignment is skipped and the sentinel keeps the Created column
                                ' from being written.
                                dtCreatedConverted = #1/1/1601#
                                dtCreatedConverted = CDate(oCurrentObject.Get("whenCreated"))
                                If dtCreatedConverted <> #1/1/1601# Then
                                    ' Both bias amounts are added as minutes; for example, 10:00
                                    ' with lBias 300 and lTZInBias 0 becomes 15:00.
                                    dtCreatedConverted = DateAdd(DateInterval.Minute, CDbl(lBias), dtCreatedConverted)
                                    dtCreatedConverted = DateAdd(DateInterval.Minute, CDbl(lTZInBias), dtCreatedConverted)
                                End If

                                Err.Clear()
                                dtModifiedConverted = #1/1/1601#
                                dtModifiedConverted = CDate(oCurrentObject.Get("whenChanged"))
                                If dtModifiedConverted <> #1/1/1601# Then
                                    dtModifiedConverted = DateAdd(DateInterval.Minute, CDbl(lBias), dtModifiedConverted)
                                    dtModifiedConverted = DateAdd(DateInterval.Minute, CDbl(lTZInBias), dtModifiedConverted)
                                End If

                                Err.Clear()
                                ' A value of -1 means the USN could not be read, so the Original
                                ' USN column is left unassigned.
                                dOriginalUSN = -1
                                lLow = oCurrentObject.Get("uSNCreated")
                                If Err.Number = 0 Then
                                    ' LowPart is a signed 32-bit value, so its unsigned value is
                                    ' LowPart + 2^32 when it is negative; adding one to HighPart
                                    ' supplies that 2^32. For example, HighPart 0 and LowPart -1
                                    ' give 1 * 2^32 - 1 = 4294967295.
                                    lHighPart = lLow.HighPart
                                    lLowPart = lLow.LowPart

                                    'Routine to handle signed/unsigned Long
                                    If (lLowPart < 0) Then lHighPart = lHighPart + 1
                                    ' The ^ operator yields a Double, so HighPart * 2^32 is
                                    ' computed without overflowing Integer.
                                    dOriginalUSN = Math.Abs(lHighPart * 2 ^ 32 + lLowPart)
                                End If
                                lLow = Nothing

                                Err.Clear()
                                dCurrentUSN = -1
                                ' Same high/low conversion as for uSNCreated, applied to
                                ' uSNChanged.
                                lHigh = oCurrentObject.Get("uSNChanged")
                                If Err.Number = 0 Then
                                    lHighPart = lHigh.HighPart
                                    lLowPart = lHigh.LowPart

                                    'Routine to handle signed/unsigned Long
                                    If (lLowPart < 0) Then lHighPart = lHighPart + 1
                                    dCurrentUSN = Math.Abs(lHighPart * 2 ^ 32 + lLowPart)
                                End If
                                lHigh = Nothing

                                Err.Clear()

                                ' Name, path and class are always assigned, while each date or USN
                                ' column whose value is still a sentinel is left unassigned.
                                Call oDomainRS.AddNew()
                                oDomainRS("DomainName") = _domainName
                                oDomainRS("HostName") = _hostName
                                oDomainRS("Object Name") = sName
                                oDomainRS("Fully qualified domain name of object") = sTemp
                                oDomainRS("Object class") = sClassName
                                If dtCreatedConverted <> #1/1/1601# Then oDomainRS("Created") = dtCreatedConverted
                                If dtModifiedConverted <> #1/1/1601# Then oDomainRS("Modified") = dtModifiedConverted
                                If dOriginalUSN <> -1 Then oDomainRS("Original USN") = dOriginalUSN
                                If dCurrentUSN <> -1 Then oDomainRS("Current USN") = dCurrentUSN

                                ' A failed Update is logged and then cancelled, so the pending row
                                ' is discarded and the next AddNew starts from a clean state.
                                Call oDomainRS.Update()
                                If Err.Number <> 0 Then
                                    Call AdHelper.WriteToLog(Err.Number, Err.Description, "ComputerAccount", GetReportTitle(_reportName))
                                    Call oDomainRS.CancelUpdate()
                                End If
                                Err.Clear()
                            Else
                                Call AdHelper.SetErrorInfo(_errorSource, _hostName, _hostName, _reportName, "Bind to: " & sADsPath, vType(0), vType(1), "ComputerAccount", GetReportTitle(_reportName))
                                ' A critical bind error ends processing of all remaining rows; any
                                ' other bind error only skips this row.
                                If AdHelper.IsCriticalErrorCode(vType(0)) = True Then Exit Do
                                If Not IsNothing(vType) Then vType = Nothing
                            End If

                            ' MoveNext runs after both a successful bind and a failed one, so one
                            ' bad object does not stall the loop.
                            Call oRS.MoveNext()
                        Loop
                    End If
                End If
                Call oDomainRS.Close()
                If CBool(oRS.state) Then Call oRS.Close()
            End If
            Call oDomainCN.Close()
            If CBool(oDB.state) Then Call oDB.Close()
        End If
        ' Repeats the closes for anything still open after the nested branches, so that each path
        ' through them ends with the connections and recordsets released.
        If CBool(oDB.state) Then Call oDB.Close()
        If CBool(oRS.state) Then Call oRS.Close()
        If CBool(oDomainCN.state) Then Call oDomainCN.Close()
        If CBool(oDomainRS.state) Then Call oDomainRS.Close()
        If Not IsNothing(vType) Then vType = Nothing
        ' Drops the references to the ADSI object, the connections and the recordsets once they
        ' are closed.
        oCurrentObject = Nothing
        oDB = Nothing
        oRS = Nothing
        oDomainCN = Nothing
        oDomainRS = Nothing
        Exit Sub
ErrorHandler:
        Call MsgBox(Err.Description, MsgBoxStyle.OkOnly, "GetComputerObjectProp - Error")
        Resume Next

    End Sub

End Class
End Namespace
