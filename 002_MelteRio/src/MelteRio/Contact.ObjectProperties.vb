' Copies directory properties for inventoried objects into a report table, working between two Jet
' databases. The subroutine reads the local time-zone offsets first. It then opens an empty write
' recordset on the report table and walks the inventory rows that match the target host and class.
' For each row it binds to the directory path through AdHelper, reads a fixed attribute set and
' appends one report row. Failed binds are logged, and a critical error code ends the walk. Option
' Strict Off lets the late-bound ADO and ADSI calls on Object variables compile.
Option Strict Off
Option Explicit On

Imports EVRENOManager60
Imports MelteRio.a
Imports System.Data.OleDb
Imports System.DirectoryServices
Imports Microsoft.VisualBasic.Compatibility
Imports Microsoft.Win32

Namespace MelteRio
Partial Public Class Contact

#Region "Private variables"

#End Region

#Region "Class Private methods"

    ''' <summary>
    ''' Reads inventory rows for the target host and class from the strEnumDBName database, binds
    ''' to each object with strUserName and the password, and appends one row per object to
    ''' the report table in strTargetFilePath.
    ''' </summary>
    Private Sub GetContactObjectProperties(ByRef strEnumDBName As String, ByRef strTargetFilePath As String, ByRef strUserName As String)
        ' Errors never jump here, so each step calls Err.Clear first and checks Err.Number
        ' afterwards, which means a check sees only the failure of the step just before it.
        On Error Resume Next

        Dim objTZ As Object
        Dim adoTSSource As Object
        Dim adoTSRec As Object

        Dim objObject As Object
        Dim vLowPart, vHighPart As Integer
        Dim dWhenCreated, dWhenChanged As Date
        Dim dUSNCreated, dUSNCurrent As Double
        Dim objGroupDate As Object
        Dim objGroupJoinDate As Object
        Dim sSQL As String
        Dim sAD_Path As String
        Dim sObjectName As String
        Dim sObjectFQDN As String
        Dim sObjectClass As String
        Dim dReportFormat As Object
        Dim HourDiff As Integer
        Dim MinDiff As Integer

        objTZ = Nothing
        adoTSSource = Nothing
        adoTSRec = Nothing
        objGroupDate = Nothing
        dReportFormat = Nothing

        objObject = Nothing

        ' objTZ is opened later on strEnumDBName and carries the inventory query, while
        ' adoTSSource is opened on the report file.
        objTZ = CreateObject("ADODB.Connection")
        adoTSSource = CreateObject("ADODB.Connection")

        Call objProcessingDlg.SetReportItemDescription("Retrieving Time Zone information from '" & Environ("COMPUTERNAME") & "'...")
        ' MinDiff and HourDiff come back through ByRef arguments and are later added to the
        ' directory timestamps. On failure dReportFormat holds an error code at index 0 and a text
        ' at index 1, and these are logged before it is cleared; the report still runs with
        ' whatever offsets were returned.
        If (AdHelper.GetTimeZoneInformation(MinDiff, HourDiff, dReportFormat) = False) Then
            Call AdHelper.SetErrorInfo(Me._errorSource, Environ("COMPUTERNAME"), Environ("COMPUTERNAME"), Me._reportName, "Time Zone information", dReportFormat(0), CStr(dReportFormat(1)), "Contact", GetReportTitle(_reportName))

            If (IsNothing(dReportFormat) = False) Then dReportFormat = Nothing
        End If

        Call objProcessingDlg.SetReportDescription("Collecting '" & GetReportTitle(_reportName) & "' report for '" & Me._domainName & "'")
        ' Enabling cancel here lets the loop below stop once _isCancelled turns True.
        Call objProcessingDlg.EnableCancelButton(True)
        ''''''''' ADO '''''''''
        adoTSSource.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & strTargetFilePath)

        ' A nonzero ADO State means the connection opened, and each nested block runs only if the
        ' one before it opened.
        If adoTSSource.state Then
            '''''''''' ADO '''''''''
            adoTSRec = CreateObject("ADODB.Recordset")

            ' The condition 1=2 matches no rows, so the recordset carries the table's columns
            ' without loading existing data and serves only for AddNew.
            sSQL = "Select * from " & Me._tableName & " where 1=2"

            '''''''''' ADO '''''''''
            adoTSRec.Open(sSQL, adoTSSource, 0, 2)

            If adoTSRec.state Then
                '''''''''' ADO '''''''''
                objTZ.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & strEnumDBName)

                If objTZ.state Then
                    objGroupDate = CreateObject("ADODB.Recordset")
                    '''''''''' ADO '''''''''
                    objGroupDate.Open("Select * from tblADEnum where [HostName] = " & AdHelper.Quotes(Me._targetHostName) & " And [ClassName] = " & AdHelper.Quotes(Me._className), objTZ, 0, 1)

                    If objGroupDate.state Then
                        '''''''''' ADO '''''''''
                        While (Me._isCancelled = False And objGroupDate.EOF = False)
                            ' Pending input is handled between rows so the dialog stays responsive
                            ' and a cancel click can be seen.
                            If AdsConstants.GetInputState() <> 0 Then Call System.Windows.Forms.Application.DoEvents()

                            sAD_Path = objGroupDate("adspath").Value

                            Call Err.Clear()
                            ' On success objObject is the bound directory object. On failure
                            ' dReportFormat carries the error code and text used in the Else
                            ' branch.
                            If (AdHelper.ADsOpenObject(sAD_Path, strUserName, Me._password, objObject, dReportFormat) = True) Then
                                Call objProcessingDlg.SetReportItemDescription("Processing: " & objGroupDate("Name").Value)

                                Call Err.Clear()
                                ' GetInfoEx loads the listed attributes into the ADSI property
                                ' cache in one request, and the Get calls below read from it.
                                objObject.GetInfoEx(New Object() {"cn", "canonicalName", "Class", "whenCreated", "whenChanged", "uSNCreated", "uSNChanged"}, 0)

                                Call Err.Clear()
                                sObjectName = String.Empty
                                sObjectName = Trim(objObject.Get("cn"))

                                ' When cn is missing or blank, the object's own name is used
                                ' instead.
                                If AdHelper.ISEmpty(sObjectName) = True Then
                                    Call Err.Clear()
                                    sObjectName = objObject.name
                                End If

                                Call Err.Clear()
                                sObjectFQDN = String.Empty
                                sObjectFQDN = objObject.Get("canonicalName")

                                ' If canonicalName cannot be read, the distinguishedName column of
                                ' the inventory row is used as the fallback.
                                If (Err.Number) Then sObjectFQDN = objGroupDate("distinguishedName").Value
                                Call Err.Clear()

                                sObjectClass = String.Empty
                                sObjectClass = objObject.Class
                                Call Err.Clear()

                                dWhenCreated = #1/1/1601#
                                dWhenCreated = objObject.Get("whenCreated")
                                If (dWhenCreated <> #1/1/1601#) Then
                                    dWhenCreated = DateAdd(DateInterval.Minute, CDbl(MinDiff), dWhenCreated)
                                    dWhenCreated = DateAdd(DateInterval.Minute, CDbl(HourDiff), dWhenCreated)
                                End If
                                Call Err.Clear()

                                dWhenChanged = #1/1/1601#
                                dWhenChanged = objObject.Get("whenChanged")
                                If (dWhenChanged <> #1/1/1601#) Then
                                    dWhenChanged = DateAdd(DateInterval.Minute, CDbl(MinDiff), dWhenChanged)
                                    dWhenChanged = DateAdd(DateInterval.Minute, CDbl(HourDiff), dWhenChanged)
                                End If
                                Call Err.Clear()

                                dUSNCreated = -1
                                objGroupJoinDate = objObject.Get("uSNCreated")

                                If (Err.Number = 0) Then
                                    vHighPart = objGroupJoinDate.HighPart
                                    vLowPart = objGroupJoinDate.LowPart
                                    ' LowPart is a signed 32-bit value, so a low word at or above
                                    ' 2^31 reads as negative, and adding one to HighPart offsets
                                    ' that. For example, HighPart 0 and LowPart -1 give
                                    ' 1*4294967296 + (-1) = 4294967295.
                                    If vLowPart < 0 Then vHighPart = vHighPart + 1
                                    ' 2 ^ 32 is a Double, so the product is computed in Double and
                                    ' cannot overflow Integer.
                                    dUSNCreated = Math.Abs(vHighPart * (2 ^ 32) + vLowPart)
                                End If
                                objGroupJoinDate = Nothing
                                Call Err.Clear()

                                dUSNCurrent = -1
                                objGroupJoinDate = objObject.Get("uSNChanged")

                                If (Err.Number = 0) Then
                                    vHighPart = objGroupJoinDate.HighPart
                                    vLowPart = objGroupJoinDate.LowPart
                                    If vLowPart < 0 Then vHighPart = vHighPart + 1
                                    dUSNCurrent = Math.Abs(vHighPart * (2 ^ 32) + vLowPart)
                                End If
                                objGroupJoinDate = Nothing
                                Call Err.Clear()
                                '''''''''' ADO '''''''''
                                adoTSRec.AddNew()
                                '''''''''' ADO '''''''''
                                adoTSRec("DomainName") = Me._domainName
                                adoTSRec("HostName") = Me._hostName
                                adoTSRec("TargetHostName") = Me._targetHostName
                                adoTSRec("Object Name") = sObjectName
                                adoTSRec("Fully qualified domain name of object") = sObjectFQDN
                                adoTSRec("Object class") = sObjectClass
                                If (dWhenCreated = #1/1/1601#) = False Then adoTSRec("Created") = dWhenCreated
                                If (dWhenChanged = #1/1/1601#) = False Then adoTSRec("Modified") = dWhenChanged
                                If (dUSNCreated <> -1) Then adoTSRec("Original USN") = dUSNCreated
                                If (dUSNCurrent <> -1) Then adoTSRec("Current USN") = dUSNCurrent
                                '''''''''' ADO '''''''''
                                Call adoTSRec.Update()

                                ' A failed Update is logged and the pending row is cancelled, so
                                ' the next AddNew does not carry over a half-filled record.
                                If (Err.Number) Then
                                    Call AdHelper.WriteToLog(Err.Number, Err.Description, "Contact", GetReportTitle(_reportName))
                                    '''''''''' ADO '''''''''
                                    Call adoTSRec.CancelUpdate()
                                End If

                                Call Err.Clear()

                                ' These clears keep the next object from reusing a name, path or
                                ' class if its reads fail before reassignment.
                                sObjectName = String.Empty
                                sObjectFQDN = String.Empty
                                sObjectClass = String.Empty
                            Else
                                Call AdHelper.SetErrorInfo(Me._errorSource, Me._hostName, Me._hostName, Me._reportName, "Bind to: " & sAD_Path, dReportFormat(0), CStr(dReportFormat(1)), "Contact", GetReportTitle(_reportName))

                                ' A critical bind error leaves the loop without calling MoveNext
                                ' and goes straight to cleanup. A non-critical error only clears
                                ' dReportFormat and moves on to the next row.
                                If (AdHelper.IsCriticalErrorCode(dReportFormat(0)) = True) Then Exit While

                                If (IsNothing(dReportFormat) = False) Then dReportFormat = Nothing
                            End If
                            '''''''''' ADO '''''''''
                            Call objGroupDate.MoveNext()
                        End While
                    End If
                End If
            End If

        End If

        ' Each object is closed only if its State shows it open, because any of them may have
        ' stayed closed when an earlier open failed.
        If (objTZ.state) Then objTZ.Close()
        If (objGroupDate.state) Then objGroupDate.Close()
        If (adoTSSource.state) Then adoTSSource.Close()
        If (adoTSRec.state) Then adoTSRec.Close()

        ' All COM references are released here so the connections and recordsets are not held
        ' after the subroutine returns.
        If (IsNothing(dReportFormat) = False) Then dReportFormat = Nothing
        objObject = Nothing
        objGroupJoinDate = Nothing
        objTZ = Nothing
        objGroupDate = Nothing
        adoTSSource = Nothing
        adoTSRec = Nothing

        Exit Sub
ErrHandler:
        MsgBox(Err.Description, MsgBoxStyle.OkOnly, "GetContactObjectProp - Error")
        Resume Next
    End Sub

#End Region

End Class
End Namespace
