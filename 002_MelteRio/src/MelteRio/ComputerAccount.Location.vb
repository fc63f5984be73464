' Copies the location attribute of directory objects into an Access report table through
' late-bound ADO and ADSI objects. Rows for the current host and class are read from the
' enumeration database, each row's adspath is bound with the given user name and the class's
' password, and cn, canonicalName and Location are written as one new report row. The method
' relies on class state (_tableName, _hostName, _className, _domainName, _password,
' _cancelRequested, objProcessingDlg). Errors never stop the method, so each step clears Err and
' checks it afterwards.
Option Strict Off
Option Explicit On

Imports EVRENOManager
Imports Microsoft.VisualBasic.Compatibility
Imports System.Management
Imports Microsoft.Win32
Imports System.DirectoryServices
Imports System.DirectoryServices.AccountManagement
Imports System.IO

Namespace MelteRio
Partial Public Class ComputerAccount

#Region " Class Private Variables "

#End Region

#Region " Private subs and functions "

    Private Sub CollectComputerLocations(ByRef p_strEnumDBName As String, ByRef p_strADOfilename As String, ByRef p_strUserName As String)
        '###############################################################################
        'subprogram     : CollectComputerLocations
        'arguments      : p_strEnumDBName as String - enumeration database file (MDB format).
        '                 p_strADOfilename as String - Name of the report file (MDB format).
        '                 p_strUserName as String - user name used to bind.
        'description    : output of computer location property to the report
        '###############################################################################

        On Error Resume Next
        ' With errors resuming at the next statement, a failed assignment leaves the variable
        ' unchanged, which is why strings are reset to empty before each read.
        Dim objConnection As Object		'ADO Connection object
        Dim objReportsCnn As Object		'ADO Report Connection
        Dim objRecordSet As Object		'ADO Recordset object
        Dim objReportRS As Object		'ADO Report
        Dim strTableName As String		'Query of the report table
        Dim strFQDN As String			'Fully qualified name of the object
        Dim strName As String			'Name of the object

        Dim objDirObject As Object = Nothing
        Dim objDirError As Object
        Dim strLocationName As String

        objDirError = Nothing
        objConnection = Nothing
        objRecordSet = Nothing
        objReportsCnn = Nothing
        objReportRS = Nothing

        objConnection = CreateObject("ADODB.Connection")
        objReportsCnn = CreateObject("ADODB.Connection")

        objProcessingDlg.SetReportDescription("Collecting '" & GetReportTitle(_reportName) & "' report for '" & _domainName & "'")
        objProcessingDlg.EnableCancelButton(True)

        ' Only if the report database opens are the report recordset and the enumeration database
        ' opened; a failure is logged at the outer Else.
        objReportsCnn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & p_strADOfilename)
        If (objReportsCnn.state) Then

            objReportRS = CreateObject("ADODB.Recordset")
            ' The condition 1=2 returns no rows, giving an empty recordset that carries the
            ' table's columns for AddNew; cursor 0 is forward-only and lock 2 is pessimistic so
            ' rows can be added.
            strTableName = "Select * from " & _tableName & " where 1=2"
            objReportRS.Open(strTableName, objReportsCnn, 0, 2)

            If (objReportRS.state) Then
                objConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & p_strEnumDBName)
                If (objConnection.state) Then

                    objRecordSet = CreateObject("ADODB.Recordset")
                    ' Opened forward-only (0) and read-only (1), since rows are only read once in
                    ' order.
                    objRecordSet.Open("Select * from tblADEnum where [HostName] = " & ActiveDirectory.AdHelper.Quotes(_hostName) & " And [ClassName] = " & ActiveDirectory.AdHelper.Quotes(_className), objConnection, 0, 1)

                    If (objRecordSet.state) Then
                        Dim strPath As String

                        ' The cancel flag is checked once per row, so a cancel takes effect
                        ' between objects, not in the middle of one.
                        Do While (Not _cancelRequested) And (Not objRecordSet.EOF)

                            ' Messages are pumped only when input is pending, keeping the progress
                            ' dialog responsive without slowing every iteration.
                            If ActiveDirectory.AdsConstants.GetInputState() Then
                                System.Windows.Forms.Application.DoEvents()
                            End If

                            strPath = objRecordSet("adspath").Value


                            Err.Clear()
                            ' On failure objDirError is filled, with element 0 holding the error
                            ' code and element 1 its description, as used in the Else branch.
                            If ActiveDirectory.AdHelper.ADsOpenObject(strPath, p_strUserName, _password, objDirObject, objDirError) Then


                                objProcessingDlg.SetReportItemDescription("Processing: " & objRecordSet("Name").Value)

                                Err.Clear()
                                ' Loads the three attributes into the object's property cache in
                                ' one call; the error is cleared so a missing attribute does not
                                ' affect the reads below.
                                objDirObject.GetInfoEx(New Object() {"cn", "canonicalName", "Location"}, 0)
                                Err.Clear()


                                strName = String.Empty

                                strName = objDirObject.Get("cn")
                                ' If cn is empty, the object's name is used instead.
                                If ActiveDirectory.AdHelper.ISEmpty(strName) Then
                                    Err.Clear()
                                    strName = objDirObject.name
                                End If

                                Err.Clear()

                                strFQDN = String.Empty
                                strFQDN = objDirObject.Get("canonicalName")
                                ' If canonicalName cannot be read, the distinguishedName from the
                                ' enumeration row is written instead.
                                If Err.Number <> 0 Then
                                    strFQDN = objRecordSet("distinguishedName").Value
                                End If

                                Err.Clear()
                                strLocationName = String.Empty

                                ' An unset Location leaves strLocationName empty, so the row is
                                ' still written with an empty location.
                                strLocationName = objDirObject.Get("Location")

                                Err.Clear()

                                objReportRS.AddNew()
                                objReportRS("DomainName") = _domainName
                                objReportRS("HostName") = _hostName
                                objReportRS("Object Name") = strName
                                objReportRS("Fully qualified domain name of object") = strFQDN
                                objReportRS("Location") = strLocationName

                                objReportRS.Update()
                                ' A failed Update is logged and the pending row is cancelled, so
                                ' the next AddNew does not inherit it.
                                If Err.Number = 0 Then
                                Else

                                    ActiveDirectory.AdHelper.WriteToLog(Err.Number, Err.Description, "ComputerAccount", GetReportTitle(_reportName))
                                    objReportRS.CancelUpdate()
                                End If

                                Err.Clear()

                            Else
                                ActiveDirectory.AdHelper.SetErrorInfo(_errorSource, _hostName, _hostName, _reportName, "Bind to: " & strPath, CInt(objDirError(0)), objDirError(1), "ComputerAccount", GetReportTitle(_reportName))
                                ' A critical bind error ends the whole loop; other bind errors
                                ' only skip this object.
                                If (ActiveDirectory.AdHelper.IsCriticalErrorCode(objDirError(0))) Then
                                    Exit Do
                                End If

                                If Not IsNothing(objDirError) Then
                                    objDirError = Nothing
                                End If
                            End If

                            ' Runs after both the success and the bind-failure branches, so every
                            ' row advances.
                            objRecordSet.MoveNext()
                        Loop
                    End If
                Else
                    ActiveDirectory.AdHelper.WriteToLog(Err.Number, Err.Description, "ComputerAccount", GetReportTitle(_reportName))
                End If
                objReportRS.Close()
                If objRecordSet.state Then objRecordSet.Close()
            End If
            objReportsCnn.Close()
            If objConnection.state Then objConnection.Close()
        Else
            ActiveDirectory.AdHelper.WriteToLog(Err.Number, Err.Description, "ComputerAccount", GetReportTitle(_reportName))
        End If

        ' This second round closes anything still open, such as the report recordset when the
        ' enumeration database failed to open.
        If objConnection.state Then objConnection.Close()
        If objRecordSet.state Then objRecordSet.Close()
        If objReportsCnn.state Then objReportsCnn.Close()
        If objReportRS.state Then objReportRS.Close()

        If Not IsNothing(objDirError) Then
            objDirError = Nothing
        End If

        ' References are dropped so the COM objects can be released.
        objDirObject = Nothing
        objConnection = Nothing
        objRecordSet = Nothing
        objReportsCnn = Nothing
        objReportRS = Nothing


        Exit Sub

ErrorHandler:
        MsgBox(Err.Description, , "GetComputerLocationProp - Error")
        Resume Next
    End Sub

#End Region
End Class
End Namespace
