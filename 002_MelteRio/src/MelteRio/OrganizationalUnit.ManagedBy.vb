' Reads the enumeration rows for the current host and class from one Jet database, binds to each
' directory object they name, and appends a report row to a second Jet database. Each report row
' holds the unit's ou value, its canonical name and the display name of its managedBy value.
' Errors are handled inline under On Error Resume Next: Err is cleared before risky steps and
' checked after the canonical-name read and after the record update. The loop yields to pending UI
' input between rows and stops on cancellation, end of data or a critical bind error. Every
' connection and recordset is closed and released at the end, whatever path was taken.
Imports System.DirectoryServices
Imports System.DirectoryServices.AccountManagement
Imports System.ComponentModel
Imports System.IO
Imports EVRENOManager60
Imports MelteRio.ActiveDirectory

Namespace MelteRio
Partial Public Class OrganizationalUnit
#Region "OU private variables"
    '------------------------------------------------------------------------
    'i/o variables 

#End Region

#Region "OrganizationalUnit - (OU) Data Collection Function Definitions"


    ''' <summary>
    ''' <para>Summary:
    '''   Gets org unit managed by attribute.
    ''' </para>
    ''' </summary>
    ''' <param name="_DBName">String - Database name</param>
    ''' <param name="_DBPath">String -  Database path</param>
    ''' <param name="_UserName">String - User name</param>
    ''' <remarks>
    ''' </remarks>
    Private Sub ExportManagedByInfo(ByRef _DBName As String, ByRef _DBPath As String, ByRef _UserName As String)
        ' Under Resume Next a failing statement is skipped and execution continues, so each step
        ' below relies on reset values and Err checks rather than exceptions.
        On Error Resume Next

        Dim objRS1 As Object = Nothing
        Dim objRS2 As Object = Nothing

        objRS1 = Nothing
        objRS2 = Nothing

        Dim objDBConnOU As Object
        Dim objDBConnDT As Object

        objDBConnOU = Nothing
        objDBConnDT = Nothing

        Dim strADsPath As String
        Const strADEnumTable As String = "tblADEnum"
        Dim strQuery As String
        Dim strOUName As String
        Dim strCanonName As String
        Dim strOUManagedBy As String
        Dim objADs As Object

        objADs = Nothing

        Dim ErrArr As Object = Nothing

        objDBConnOU = CreateObject("ADODB.Connection")
        objDBConnDT = CreateObject("ADODB.Connection")

        'Update the processing form message
        objProcessingDlg.SetReportDescription("Collecting '" + GetReportTitle(_reportName) + "' report for '" + _domainName + "'")
        objProcessingDlg.EnableCancelButton(True)
        ' open report database
        objDBConnDT.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & _DBPath)
        If objDBConnDT.state Then
            ' start table creation 
            objRS2 = CreateObject("ADODB.Recordset")
            ' The 1=2 condition matches no rows, giving an empty but updatable recordset that
            ' supplies the report table's columns for AddNew.
            strQuery = "Select * from " + _tableName + " where 1=2"
            objRS2.Open(strQuery, objDBConnDT, DirectoryConstants.CursorType.adOpenDynamic, DirectoryConstants.LockType.adLockOptimistic)
            ' add records 
            If objRS2.state Then
                ' open database of adsi data 
                objDBConnOU.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & _DBName)
                If objDBConnOU.state Then
                    objRS1 = CreateObject("ADODB.Recordset")
                    ' Forward-only and read-only because the enumeration rows are walked once; the
                    ' host and class values are passed through AdHelper.Quotes before being placed
                    ' in the SQL text.
                    objRS1.Open("Select * from " + strADEnumTable + " where [HostName] = " + AdHelper.Quotes(_hostName) + " And [ClassName] = " + AdHelper.Quotes(_className), objDBConnOU, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockReadOnly)
                    If objRS1.state Then
                        ' The loop runs until the recordset reaches EOF, _isCancelled becomes
                        ' true, or a critical bind error exits it.
                        Do While Not _isCancelled And Not objRS1.EOF
                            'Check if there are messages
                            If AdsConstants.GetInputState() <> 0 Then
                                ' DoEvents runs only when GetInputState reports pending input, so
                                ' the dialog stays responsive without pumping messages on every
                                ' row.
                                System.Windows.Forms.Application.DoEvents()
                            End If

                            strADsPath = objRS1("adspath").Value
                            'Clear the Error object
                            Err.Clear()
                            ' On success objADs holds the bound object; on failure ErrArr carries
                            ' the error code in element 0 and the description in element 1.
                            If AdHelper.ADsOpenObject(strADsPath, _UserName, _password, objADs, ErrArr) Then

                                'Update the processing form message 
                                objProcessingDlg.SetReportItemDescription("Processing: " & objRS1("Name").Value)

                                'Clear the Error object
                                Err.Clear()
                                'Get "ou" property
                                objADs.GetInfoEx(New Object() {"ou", "canonicalName", "managedBy"}, 0)
                                'Clear the Error object
                                Err.Clear()
                                ' Resetting before each Get means a failed read leaves the field
                                ' empty instead of keeping the previous unit's value.
                                strOUName = String.Empty
                                strOUName = Trim(objADs.Get("ou"))
                                'Clear the Error object
                                Err.Clear()
                                strCanonName = String.Empty
                                strCanonName = objADs.Get("canonicalName")

                                ' If canonicalName could not be read, the distinguishedName stored
                                ' in the enumeration row is used instead, so the column is still
                                ' filled.
                                If Err.Number <> 0 Then

                                    strCanonName = objRS1("distinguishedName").Value
                                End If
                                If Err.Number <> 0 Then

                                    strCanonName = objRS1("distinguishedName").Value
                                End If
                                'Clear the Error object
                                Err.Clear()
                                strOUManagedBy = String.Empty
                                strOUManagedBy = Trim(objADs.Get("managedBy"))

                                ' The raw managedBy value is passed through GetDisplayNameofDN,
                                ' which uses _connectAsUser and _password for its lookup.
                                strOUManagedBy = AdHelper.GetDisplayNameofDN(_hostName, _connectAsUser, _password, strOUManagedBy)

                                'Clear the Error object
                                Err.Clear()
                                'Add recset fields.
                                objRS2.AddNew()
                                objRS2("DomainName") = _domainName
                                objRS2("HostName") = _hostName
                                objRS2("Object Name") = strOUName
                                objRS2("Fully qualified domain name of object") = strCanonName
                                objRS2("Managed by") = strOUManagedBy
                                'Update recset fields.
                                objRS2.Update()
                                ' Err was cleared before AddNew, so any error from AddNew, a field
                                ' assignment or Update is logged here, and the pending row is
                                ' cancelled so it is not left half-filled.
                                If Err.Number <> 0 Then
                                    AdHelper.WriteToLog(Err.Number, Err.Description, "OrganizationalUnit", GetReportTitle(_reportName))
                                    objRS2.CancelUpdate()
                                End If
                                'Clear the Error object
                                Err.Clear()
                            Else
                                ' A bind failure is recorded with the object's path and the code
                                ' and description taken from ErrArr.
                                AdHelper.SetErrorInfo(_componentName, _hostName, _hostName, _reportName, "Bind to: " + strADsPath, ErrArr(0), ErrArr(1), "OrganizationalUnit", GetReportTitle(_reportName))

                                ' Only a code judged critical ends the whole loop; any other bind
                                ' failure skips just this row.
                                If AdHelper.IsCriticalErrorCode(ErrArr(0)) Then
                                    Exit Do 'Exit the loop.
                                End If
                                'Release the Error object.
                                If Not IsNothing(ErrArr) Then
                                    ErrArr = Nothing
                                End If
                            End If

                            ' Reached after both successful and failed binds, so one bad object
                            ' does not stall the loop.
                            objRS1.MoveNext()
                        Loop

                    End If
                End If

                ' The report recordset is closed before the connections that own the recordsets.
                objRS2.Close()
                If objRS1.state Then
                    objRS1.Close()
                End If
            End If
            objDBConnDT.Close()
            If objDBConnOU.state Then
                objDBConnOU.Close()
            End If
        End If

        'Close whatever is still open
        If objDBConnOU.state Then
            objDBConnOU.Close()
        End If
        ' If a recordset was never created because an earlier open failed, reading its state
        ' raises an error that Resume Next passes over, so this second cleanup pass tolerates
        ' every path through the method.
        If objRS1.state Then
            objRS1.Close()
        End If
        If objDBConnDT.state Then
            objDBConnDT.Close()
        End If
        If objRS2.state Then
            objRS2.Close()
        End If

        'Release the Error object.
        If Not IsNothing(ErrArr) Then
            ErrArr = Nothing
        End If

        'Cleanup
        objADs = Nothing
        ' Dropping the references releases the COM connection and recordset objects.
        objDBConnOU = Nothing
        objRS1 = Nothing
        objDBConnDT = Nothing
        objRS2 = Nothing

        Exit Sub

errRoutine:
        MsgBox(Err.Description, MsgBoxStyle.OkOnly, "GetOUManagedByProp - Error")
        Resume Next
    End Sub

#End Region

End Class
End Namespace
