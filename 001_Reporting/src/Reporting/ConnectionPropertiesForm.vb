Imports EVRENOManager60.Support
Namespace Reporting
''' <summary>
''' Form that shows the connection details of a DomainSelectionInfo in a two-column grid of property
''' names and values; DomainSelectionObject must be set before the form loads, because Load reads
''' that object.
''' </summary>
Friend Class ConnectionPropertiesForm

    Private Const mstrSource As String = "Connection Manager Properties"
    Private Const mcstrProperties As String = "Properties"
    Private Const mcstrValues As String = "Value"
    ''' <summary>
    ''' Connection details set through DomainSelectionObject; LoadProperties reads them and also
    ''' overwrites their ConnectionOption.
    ''' </summary>
    Private mobjConInfo As DomainSelectionInfo
#Region "Form Events"
    Private Sub ConnectionPropertiesForm_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Call LoadProperties()

    End Sub

#End Region

#Region "LoadProperties"
    ''' <summary>
    ''' Fills the grid's rows in a fixed order, then fills row 3 (DNS Name) last because its value
    ''' needs a connection made through GetDNSName; an exception stops filling, is logged, and
    ''' leaves later cells and the caption unset.
    ''' </summary>
    Private Sub LoadProperties()
        Dim strUserName As String = String.Empty
        Dim strDomainName As String = String.Empty
        Dim strModiFiedName As String = String.Empty
        Dim strDNSSuffix As String = String.Empty
        Dim strDNSDomain As String = String.Empty
        Dim strCredential As String = String.Empty
        Dim strPassword As String = String.Empty

        Dim objConInfo As New ConnectionManager()
        'To add columns
        If Not PropertiesGrid.Columns.Contains(mcstrProperties) Then
            PropertiesGrid.Columns.Add(mcstrProperties, mcstrProperties)
        End If
        'To add columns
        If Not PropertiesGrid.Columns.Contains(mcstrValues) Then
            PropertiesGrid.Columns.Add(mcstrValues, mcstrValues)
        End If

        Try
            'Set these props
            With PropertiesGrid
                ' Exactly six rows, so the row indices 0 to 5 used below must stay in step with
                ' this count.
                .RowCount = 6
                .Rows(0).Cells(mcstrProperties).Value = "Server Name"
                .Rows(1).Cells(mcstrProperties).Value = "Domain Name"
                .Rows(2).Cells(mcstrProperties).Value = "User Name"
                .Rows(3).Cells(mcstrProperties).Value = "DNS Name"
                .Rows(4).Cells(mcstrProperties).Value = "Connection Status"
                .Rows(5).Cells(mcstrProperties).Value = "Is credential saved"

                .Rows(0).Cells(mcstrValues).Value = mobjConInfo.DCName
                .Rows(1).Cells(mcstrValues).Value = mobjConInfo.DomainName
                .Rows(2).Cells(mcstrValues).Value = mobjConInfo.UserName
                ' The password itself is never shown; it only decides the "Is credential saved"
                ' text, for example an empty or missing password gives CStr(False), which is
                ' "False".
                strPassword = ProfileManagerBase.GetPasswordForProfile(mobjConInfo.UserName)
                If String.IsNullOrEmpty(strPassword) Then
                    strPassword = CStr(False)
                Else
                    strPassword = CStr(True)
                End If
                .Rows(4).Cells(mcstrValues).Value = mobjConInfo.ConnectionStatus
                .Rows(5).Cells(mcstrValues).Value = strPassword

            End With
            strUserName = mobjConInfo.UserName

            strModiFiedName = Environ("USERDOMAIN") & "\" & Environ("USERNAME")
            If String.Compare(strUserName, strModiFiedName, True) = 0 Then
                mobjConInfo.ConnectionOption = ConnectionManager.ConnectionOption.ConMGRConnectionOptionCurrentUser
            Else
                mobjConInfo.ConnectionOption = ConnectionManager.ConnectionOption.ConMGRConnectionOptionSpecifiedUser
            End If

            ' The option goes in as an Integer and is cast back to
            ' ConnectionManager.ConnectionOption inside GetDNSName.
            strDNSDomain = GetDNSName(mobjConInfo.DCName, mobjConInfo.DomainName, mobjConInfo.UserName, mobjConInfo.AuthInfo, CInt(mobjConInfo.ConnectionOption))

            PropertiesGrid.Rows(3).Cells(mcstrValues).Value = strDNSDomain

            ' The window title is the server name from row 0 followed by " Properties".
            Me.Text = PropertiesGrid.Rows(0).Cells(mcstrValues).Value.ToString() & " Properties"
        Catch exp As Exception
            ' Inside this Catch the legacy Err object describes the caught exception, so its
            ' number and text are logged.
            StartupHelpers.WriteToLog(Err.Number, Err.Description, mstrSource, "Loadproperties", "")
        End Try

    End Sub
#End Region

#Region "To set the Object"
    ''' <summary>
    ''' Write-only; the value is cast to DomainSelectionInfo, so passing any other type throws here.
    ''' </summary>
    Public WriteOnly Property DomainSelectionObject() As Object
        Set(ByVal Value As Object)
            mobjConInfo = CType(Value, DomainSelectionInfo)
        End Set
    End Property
#End Region

#Region "To Get DNS NAme"
    ''' <summary>
    ''' Registers the domain, server and user context with the shared
    ''' ReportConstants.gobjConnectionMGR, then reads the DNS domain name for the manager's last
    ''' connection ID; after a logged failure it returns an empty string.
    ''' </summary>
    Private Function GetDNSName(ByVal ServerName As String, ByVal piszDomainName As String, ByVal piszUserName As String, ByVal piszCredential As String, ByVal pintChoosedOption As Integer) As String
        Dim strConnectionID As String = String.Empty
        Dim strDomainName As String = String.Empty
        Dim lpConnectionID As String = String.Empty
        Dim objProfileMember As ReportPropertyStore = Nothing
        Dim objConnectionInfo As New DomainSelectionInfo()

        Try

            ' The specified-DC option makes the given server name the domain controller used.
            strConnectionID = StartupHelpers.AddUserContextInfoOfDomainToConnMGR(ReportConstants.gobjConnectionMGR, piszDomainName, ServerName, piszUserName, piszCredential, CType(pintChoosedOption, ConnectionManager.ConnectionOption), DomainSelectionInfo.DcNameInputOption.DCNameInputOptionSpecifiedDC)
            'Assign the output value to connection object id property of class connection
            objConnectionInfo.ConnectionObjectID = strConnectionID

            ' The DNS name is looked up by the manager's last connection ID, not by
            ' strConnectionID.
            lpConnectionID = ReportConstants.gobjConnectionMGR.GetLastConnectionID()

            strDomainName = CType(ReportConstants.gobjConnectionMGR.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDNSDomainName, lpConnectionID), String)
        Catch ex As Exception

            StartupHelpers.WriteToLog(Err.Number, Err.Description, mstrSource, "GetDNSName", "")
        End Try
        GetDNSName = strDomainName
    End Function
#End Region

#Region "To Close"
    ''' <summary>
    ''' OK only closes the form; nothing shown in the grid is saved.
    ''' </summary>
    Private Sub CmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdOk.Click
        Me.Close()
    End Sub
#End Region

End Class
End Namespace
