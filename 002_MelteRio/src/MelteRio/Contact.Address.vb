' Copies postal address details of directory objects of one class into a report table in a Jet
' database. ExportContactAddresses reads the object list for `_targetHostName` and `_className`
' from `tblADEnum` in the enumeration database. It binds to each listed ADsPath with `strUserName`
' and `_password`, reads the address attributes and appends one report row per object. The shared
' fields (`_domainName`, `_hostName`, `_tableName`, `_reportName`, `_errorSource`) and
' `objProcessingDlg` are read throughout and are expected to be set before the call.
' `_isCancelled` is checked before each object, so cancelling stops the export between objects
' rather than mid-row.
Option Strict Off
Option Explicit On
Namespace MelteRio
Partial Public Class Contact
	
    Private _domainName As String
    Private _password As String
    Private _hostName As String
    Private _className As String
    Private _reportName As String
	''' <summary>
	''' Read at the top of every loop pass; once True, no further source rows are processed.
	''' </summary>
	Private _isCancelled As Boolean
	Private _errorSource As String
	Private _tableName As String
	Private _targetHostName As String
	
	''' <summary>
	''' Receives the report title and the per-object progress text, and has its cancel button
	''' enabled when the export starts.
	''' </summary>
	Private WithEvents objProcessingDlg As ActiveDirectory.ReportProgressController
	
	Private Sub ExportContactAddresses(ByRef strEnumDatabase As String, ByRef strReportDatabase As String, ByRef strUserName As String)
        ' Every failing statement falls through to the next one, so the body depends on
        ' `Err.Clear` before risky calls and `Err.Number` checks right after them.
        On Error Resume Next

        Dim cnnSource As Object
        Dim cnnReport As Object
        Dim rsReport As Object
        Dim ADObject As Object = Nothing
        Dim rsSource As Object
        Dim SearchPath As String
        Dim strObjectGivenName As String
        Dim strObjectDisplayName As String
        Dim strObjectAddress As String
        Dim strObjectPOBox As String
        Dim strObjectCity As String
        Dim strObjectState As String
        Dim strObjectPostal As String
        Dim strObjectCountry As String
        Dim objErrorInfo As Object = Nothing

        cnnSource = Nothing
        rsSource = Nothing
        cnnReport = Nothing
        rsReport = Nothing

        cnnSource = CreateObject("ADODB.Connection")
        cnnReport = CreateObject("ADODB.Connection")

        objProcessingDlg.SetReportDescription("Collecting '" & GetReportTitle(_reportName) & "' report for '" & _domainName & "'")
        objProcessingDlg.EnableCancelButton(True)

        cnnReport.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & strReportDatabase)

        If cnnReport.state Then
            rsReport = CreateObject("ADODB.Recordset")

            ' The condition `1=2` returns no rows, giving an empty recordset with the report
            ' table's columns that `AddNew` can write into; the arguments ask for a forward-only
            ' cursor with pessimistic locking.
            SearchPath = "Select * from " & _tableName & " where 1=2"
            rsReport.Open(SearchPath, cnnReport, 0, 2)

            If rsReport.state Then
                cnnSource.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & strEnumDatabase)

                If cnnSource.state Then
                    rsSource = CreateObject("ADODB.Recordset")

                    ' The source is opened forward-only and read-only, since it is only walked
                    ' once with `MoveNext`.
                    rsSource.Open("Select * from tblADEnum where [HostName] = " & ActiveDirectory.AdHelper.Quotes(_targetHostName) & " And [ClassName] = " & ActiveDirectory.AdHelper.Quotes(_className), cnnSource, 0, 1)

                    If rsSource.state Then
                        Do While (Not _isCancelled) And Not rsSource.EOF

                            ' Lets pending window messages run, so the progress dialog repaints
                            ' and a cancel click can be handled during a long export.
                            If ActiveDirectory.AdsConstants.GetInputState() Then _
                                System.Windows.Forms.Application.DoEvents()

                            Dim strADsPath As String = rsSource("adspath").Value

                            Err.Clear()

                            If ActiveDirectory.AdHelper.ADsOpenObject(strADsPath, strUserName, _password, ADObject, objErrorInfo) Then

                                Call objProcessingDlg.SetReportItemDescription("Processing: " & rsSource("Name").Value)

                                Err.Clear()

                                ' Loads the listed attributes into the object's property cache in
                                ' one request; any error is cleared so a missing attribute does
                                ' not affect the reads below.
                                Call ADObject.GetInfoEx(New Object() {"streetAddress", "canonicalName", "postOfficeBox", "l", "st", "postalCode", "co"}, 0)

                                Err.Clear()

                                strObjectGivenName = String.Empty

                                ' If `cn` is empty or unreadable, the object's `name` property is
                                ' used instead.
                                strObjectGivenName = Trim(ADObject.Get("cn"))

                                If ActiveDirectory.AdHelper.ISEmpty(strObjectGivenName) Then

                                    Err.Clear()

                                    strObjectGivenName = ADObject.name

                                End If

                                Err.Clear()

                                Dim strObjectName As String = String.Empty

                                ' When `canonicalName` cannot be read, the `distinguishedName`
                                ' stored in the enumeration row is used.
                                strObjectName = ADObject.Get("canonicalName")

                                If Err.Number Then
                                    strObjectName = rsSource("distinguishedName").Value
                                End If

                                Err.Clear()

                                ' Each field is reset before its `Get`, because a failed
                                ' assignment under `Resume Next` would otherwise leave the
                                ' previous object's value in place.
                                strObjectDisplayName = String.Empty

                                strObjectDisplayName = Trim(ADObject.Get("displayName"))

                                Err.Clear()

                                strObjectAddress = String.Empty

                                strObjectAddress = Trim(ADObject.Get("streetAddress"))

                                Err.Clear()

                                strObjectPOBox = String.Empty

                                strObjectPOBox = Trim(ADObject.Get("postOfficeBox"))

                                Err.Clear()

                                strObjectCity = String.Empty

                                strObjectCity = Trim(ADObject.Get("l"))

                                Err.Clear()

                                strObjectState = String.Empty

                                strObjectState = Trim(ADObject.Get("st"))

                                Err.Clear()

                                strObjectPostal = String.Empty

                                strObjectPostal = Trim(ADObject.Get("postalcode"))

                                Err.Clear()

                                strObjectCountry = String.Empty

                                strObjectCountry = Trim(ADObject.Get("co"))

                                ' Cleared here so that the check after `Update` reflects only
                                ' failures in writing the report row.
                                Err.Clear()

                                rsReport.AddNew()

                                rsReport("DomainName").Value = _domainName
                                rsReport("HostName").Value = _hostName
                                rsReport("Object Name").Value = strObjectGivenName

                                rsReport("Fully qualified domain name of object").Value = strObjectName

                                rsReport("Display Name").Value = strObjectDisplayName
                                rsReport("Street").Value = strObjectAddress
                                rsReport("PO Box").Value = strObjectPOBox
                                rsReport("City").Value = strObjectCity
                                rsReport("State/Province").Value = strObjectState
                                rsReport("Zip/Postal Code").Value = strObjectPostal
                                rsReport("Country/Region").Value = strObjectCountry

                                rsReport.Update()

                                ' A failed write is logged and the pending row is discarded with
                                ' `CancelUpdate`, so no partial record remains.
                                If Err.Number Then
                                    Call ActiveDirectory.AdHelper.WriteToLog(Err.Number, Err.Description, "Contact", GetReportTitle(_reportName))

                                    rsReport.CancelUpdate()
                                End If

                                Err.Clear()
                            Else
                                ' A bind failure is reported with the first two elements of
                                ' `objErrorInfo`. The object is then skipped, unless the code
                                ' counts as critical, in which case the whole loop ends.
                                Call ActiveDirectory.AdHelper.SetErrorInfo(_errorSource, _hostName, _hostName, _reportName, "Bind to: " & strADsPath, objErrorInfo(0), objErrorInfo(1), "Contact", GetReportTitle(_reportName))

                                If ActiveDirectory.AdHelper.IsCriticalErrorCode(objErrorInfo(0)) Then
                                    Exit Do
                                End If

                                If (Not IsNothing(objErrorInfo)) Then
                                    objErrorInfo = Nothing
                                End If
                            End If

                            ' Reached after both a successful object and a skipped one, so every
                            ' source row is visited once.
                            rsSource.MoveNext()
                        Loop
                    End If
                End If
            End If
        End If
        ' Logs any error still set after the loop, such as a failure while opening a database or
        ' recordset.
        If Err.Number Then _
            Call ActiveDirectory.AdHelper.WriteToLog(Err.Number, Err.Description, "Contact", GetReportTitle(_reportName))
        ' Only objects reporting a nonzero state are closed, since an open step may have failed
        ' earlier.
        If CBool(cnnSource.state) Then _
            cnnSource.Close()
        If CBool(rsSource.state) Then _
            rsSource.Close()
        If CBool(cnnReport.state) Then _
            cnnReport.Close()
        If CBool(rsReport.state) Then _
            rsReport.Close()
        If Not (IsNothing(objErrorInfo)) Then _
            objErrorInfo = Nothing
        ' Releases the COM references so the connections and the directory object can be freed.
        ADObject = Nothing
        cnnSource = Nothing
        rsSource = Nothing
        cnnReport = Nothing
        rsReport = Nothing

        Exit Sub
GetADContactAddressProp_Error: 

        MsgBox(Err.Description, vbOKOnly, "GetContactAddressProp - Error")

        Resume Next
    End Sub
End Class
End Namespace
