' Builds one report table row per directory object by reading the object list from an enumeration
' Jet database, binding to each object through ADSI, and inserting its name, path, class, creation
' and change times and USNs into the report table of a second Access database. The work runs as a
' single method on the partial Site class and relies on instance state set elsewhere: the domain,
' host, target host, class, table and report names, the password, the processing dialog and the
' cancel flag. Time zone offsets are fetched first so every timestamp can be shifted. Then the
' output table is opened before the enumeration rows are read, so each bound object can be written
' as soon as it is read.
Option Strict Off
Option Explicit On

Imports System.DirectoryServices
Imports Microsoft.VisualBasic.Compatibility
Imports System.Windows.Forms
Imports MelteRio.Common

Namespace MelteRio
Partial Public Class Site

#Region "Private variables definitions"

#End Region

#Region "Private Methods Section"

    ''' <summary>
    ''' strEnumDBName is the path of the database holding tblADEnum, strAccessDBName the path of the
    ''' report database, and strUserName the account used to bind to each object together with
    ''' Me._password.
    ''' </summary>
    Private Sub CollectObjects(ByRef strEnumDBName As String, _
                               ByRef strAccessDBName As String, _
                               ByRef strUserName As String)
        ' Errors never stop this method: each step runs regardless, and the code clears Err before
        ' a read and tests Err.Number after it to decide whether the value was obtained.
        On Error Resume Next
        Dim objADOConnection As Object
        Dim objADOAccessConnection As Object
        Dim objADOAccessRecordSet As Object
        Dim objADOAccessInsertRecordSet As Object
        Dim sqlQuery As String
        Dim strName As String
        Dim strCurrentPath As String
        Dim strOU As String
        Dim strADSPAth As String
        Dim whenCreated As Date
        Dim whenChanged As Date
        Dim Val As Double
        Dim VarVal As Object
        Dim VarVal2 As Object
        Dim tmpValue As Double
        Dim Hi As Integer
        Dim Lo As Integer
        Dim BiasKey As Integer
        Dim TimeDiffInMinutes As Integer
        Dim ObjADsObject As Object
        Dim objErrInfo As Object
        objADOConnection = CreateObject("ADODB.Connection")
        objADOAccessConnection = CreateObject("ADODB.Connection")


        objProcessingDlg.SetReportItemDescription("Retrieving Time Zone information from '" & Environ("COMPUTERNAME") & _
                                                  "'...")
        ' A failure here is logged but collection still runs, and the times are then shifted by
        ' whatever BiasKey and TimeDiffInMinutes hold.
        If Not AdHelper.GetTimeZoneInformation(BiasKey, TimeDiffInMinutes, objErrInfo) Then
            Call AdHelper.SetErrorInfo(Me._errorSource, Environ("COMPUTERNAME"), Environ("COMPUTERNAME"), Me._reportName, "Time Zone information", objErrInfo(0), objErrInfo(1), "Site", Me.GetReportName(Me._reportName))
            If Not IsNothing(objErrInfo) Then objErrInfo = Nothing
        End If


        'Update current report description for log file
        Me.objProcessingDlg.SetReportDescription("Collecting '" & Me.GetReportName(Me._reportName) & "' report for '" & _
                                                 Me._domainName & "'")

        ' The cancel button is enabled before the long loop; pressing it sets the flag tested on
        ' each pass.
        Me.objProcessingDlg.EnableCancelButton(True)


        objADOAccessConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & strAccessDBName)

        If objADOAccessConnection.state Then
            objADOAccessInsertRecordSet = CreateObject("ADODB.Recordset")
            ' The condition 1=2 matches no rows, so this opens an empty recordset that only
            ' supplies the table's columns for AddNew.
            sqlQuery = "Select * from " & Me._tableName & " where 1=2"
            objADOAccessInsertRecordSet.Open(sqlQuery, _
                                             objADOAccessConnection, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockPessimistic)
            If objADOAccessInsertRecordSet.state Then
                objADOConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & strEnumDBName)
                If objADOConnection.state Then
                    objADOAccessRecordSet = CreateObject("ADODB.Recordset")
                    ' Only enumeration rows for the current target host and object class are read.
                    objADOAccessRecordSet.Open("Select * from tblADEnum where [HostName] = " & AdHelper.Quotes(Me._targetHost) & _
                                               " And [ClassName] = " & AdHelper.Quotes(Me._className), objADOConnection, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockReadOnly)
                    If objADOAccessRecordSet.state Then
                        ' The loop stops at the end of the rows or on the next pass after a cancel
                        ' request, leaving rows already inserted in place.
                        While Not Me._cancelRequested And Not objADOAccessRecordSet.EOF
                            ' Pending input is pumped while processing so the dialog, including
                            ' its cancel button, stays responsive.
                            If AdsConstants.GetInputState Then Application.DoEvents()
                            strADSPAth = objADOAccessRecordSet("adspath").Value
                            Err.Clear()
                            If AdHelper.ADsOpenObject(strADSPAth, strUserName, Me._password, ObjADsObject, objErrInfo) Then
                                Me.objProcessingDlg.SetReportItemDescription("Processing: " & objADOAccessRecordSet("Name").Value)
                                Err.Clear()
                                ' The listed attributes are loaded into the object's property
                                ' cache in one call, so the Get calls below read cached values.
                                ObjADsObject.GetInfoEx(New Object() {"cn", "canonicalName", "Class", "whenCreated", "whenChanged", "uSNCreated", "uSNChanged"}, 0)
                                Err.Clear()
                                strName = String.Empty
                                strName = Trim(ObjADsObject.Get("cn"))
                                Err.Clear()
                                strCurrentPath = String.Empty
                                strCurrentPath = ObjADsObject.Get("canonicalName")
                                ' If canonicalName could not be read, the distinguishedName from
                                ' the enumeration row is stored instead.
                                If Err.Number Then strCurrentPath = objADOAccessRecordSet("distinguishedName").Value
                                Err.Clear()
                                strOU = String.Empty
                                strOU = ObjADsObject.Class
                                Err.Clear()
                                ' The year 1601 date is a marker: if Get fails, the variable keeps
                                ' it, no shift is applied, and the Created column is left unset.
                                whenCreated = #1/1/1601#
                                whenCreated = ObjADsObject.Get("whenCreated")
                                If whenCreated <> #1/1/1601# Then
                                    ' The time is shifted by both offsets in minutes; for example,
                                    ' BiasKey -60 and TimeDiffInMinutes 0 turn 12:00 into 11:00.
                                    whenCreated = Microsoft.VisualBasic.DateAdd(DateInterval.Minute, BiasKey, whenCreated)
                                    whenCreated = Microsoft.VisualBasic.DateAdd(DateInterval.Minute, TimeDiffInMinutes, whenCreated)
                                End If
                                Err.Clear()
                                whenChanged = #1/1/1601#
                                whenChanged = ObjADsObject.Get("whenChanged")
                                If whenChanged <> #1/1/1601# Then
                                    whenChanged = Microsoft.VisualBasic.DateAdd(DateInterval.Minute, BiasKey, whenChanged)
                                    whenChanged = Microsoft.VisualBasic.DateAdd(DateInterval.Minute, TimeDiffInMinutes, whenChanged)
                                End If
                                Err.Clear()

                                ' Processing USN
                                Val = -1

                                VarVal = ObjADsObject.Get("uSNCreated")
                                If Err.Number = 0 Then
                                    Hi = VarVal.HighPart
                                    Lo = VarVal.LowPart
                                    ' LowPart arrives as a signed 32-bit value, so adding a
                                    ' negative one subtracts 2^32; raising Hi by one restores it,
                                    ' e.g. HighPart 0 and LowPart -1 give (1 * 2^32) + (-1) =
                                    ' 4294967295.
                                    If (Lo < 0) Then Hi = Hi + 1
                                    Val = Math.Abs((Hi * 2 ^ 32) + Lo)
                                End If
                                VarVal = Nothing
                                Err.Clear()

                                tmpValue = -1

                                VarVal2 = ObjADsObject.Get("uSNChanged")
                                If Err.Number = 0 Then
                                    Hi = VarVal2.HighPart
                                    Lo = VarVal2.LowPart
                                    If (Lo < 0) Then Hi = Hi + 1
                                    tmpValue = Math.Abs((Hi * 2 ^ 32) + Lo)
                                End If
                                VarVal = Nothing
                                Err.Clear()

                                ' Each object that binds gets its own new row; the first three
                                ' columns identify the run and the rest hold the report fields.
                                objADOAccessInsertRecordSet.AddNew()
                                objADOAccessInsertRecordSet("DomainName") = Me._domainName
                                objADOAccessInsertRecordSet("HostName") = Me._hostName
                                objADOAccessInsertRecordSet("TargetHostName") = Me._targetHost


                                objADOAccessInsertRecordSet("Domain Name") = Me._domainName
                                objADOAccessInsertRecordSet("Object Name") = strName
                                objADOAccessInsertRecordSet("Fully qualified domain name of object") = strCurrentPath
                                objADOAccessInsertRecordSet("Object class") = strOU
                                If whenCreated <> #1/1/1601# Then objADOAccessInsertRecordSet("Created") = whenCreated
                                If whenChanged <> #1/1/1601# Then objADOAccessInsertRecordSet("Modified") = whenChanged
                                If Val <> -1 Then objADOAccessInsertRecordSet("Original USN") = Val
                                If tmpValue <> -1 Then objADOAccessInsertRecordSet("Current USN") = tmpValue
                                objADOAccessInsertRecordSet.Update()
                                ' If any assignment or the Update failed, the error is logged and
                                ' the pending row is dropped so the next AddNew starts clean.
                                If Err.Number Then
                                    Call AdHelper.WriteToLog(Err.Number, Err.Description, "Site", Me.GetReportName(Me._reportName))
                                    objADOAccessInsertRecordSet.CancelUpdate()
                                End If
                                Err.Clear()
                            Else
                                ' A failed bind is recorded with the code and text from
                                ' objErrInfo; a critical code ends the whole loop, any other code
                                ' just skips this object.
                                Call AdHelper.SetErrorInfo(Me._errorSource, Me._hostName, Me._targetHost, Me._reportName, "Bind to: " & strADSPAth, objErrInfo(0), objErrInfo(1), "Site", Me.GetReportName(Me._reportName))
                                If AdHelper.IsCriticalErrorCode(objErrInfo(0)) Then
                                    Exit While
                                Else
                                    If Not IsNothing(objErrInfo) Then objErrInfo = Nothing

                                End If
                            End If
                            ' The cursor advances after both outcomes, so a skipped object does
                            ' not stall the loop.
                            objADOAccessRecordSet.MoveNext()
                        End While
                    End If
                End If
                objADOAccessInsertRecordSet.Close()
                If objADOAccessRecordSet.state Then objADOAccessRecordSet.Close()
            End If
            objADOAccessConnection.Close()
            If objADOConnection.state Then objADOConnection.Close()
        End If
        ' These state-checked closes also cover the paths where an open failed before the inner
        ' closes were reached.
        If objADOConnection.state Then objADOConnection.Close()
        If objADOAccessRecordSet.state Then objADOAccessRecordSet.Close()
        If objADOAccessConnection.state Then objADOAccessConnection.Close()
        If objADOAccessInsertRecordSet.state Then objADOAccessInsertRecordSet.Close()
        If Not IsNothing(objErrInfo) Then objErrInfo = Nothing

        ' Releasing the COM references lets the ADO and ADSI objects be freed once this method
        ' returns.
        ObjADsObject = Nothing
        objADOConnection = Nothing
        objADOAccessRecordSet = Nothing
        objADOAccessConnection = Nothing
        objADOAccessInsertRecordSet = Nothing
        Exit Sub
        MsgBox(Err.Description, MsgBoxStyle.OkOnly, "GetSiteObjectProp - Error")
        Resume Next
    End Sub


#End Region

End Class
End Namespace
