Namespace ActiveDirectory

Partial Module AdHelper

    Public Sub PingHostStatus(ByVal strTargetHostName As String, ByVal strUserName As String, ByVal strPassword As String, ByRef lngPingStatusCode As Integer)
        Dim bolSessionOpened As Boolean
        On Error GoTo Error_Handler
        'API Instantiate ping object.
        Dim objWMIService As Object ' SWbemServices
        Dim strComputer As String
        Dim objItems As Object
        Dim objItem As Object
        ' "." sends the ping from the local computer.
        strComputer = "."
        objWMIService = GetObject("winmgmts:" _
        & "{impersonationLevel=impersonate}!\\" & strComputer & "\root\cimv2")
        'API Define/produce classes to retrieve collection of instances....WMI
        objItems = objWMIService.ExecQuery("SELECT * FROM Win32_PingStatus WHERE Address = " & Quotes(strTargetHostName))
        'API Ping object sends checks for all set of addresses


        For Each objItem In objItems
            If Not IsDBNull(objItem.StatusCode) Then
                lngPingStatusCode = objItem.StatusCode
            Else
                ' A null status counts as 11003 so the session fallback below still runs.
                lngPingStatusCode = 11003
            End If
        Next
        ' With no instances returned, the caller's incoming value stays; with several, the last
        ' one wins.
        If lngPingStatusCode <> 0 Then
            'API Error message code 11003 "Destination Net Unreachable": the host may still be reachable,
            'API   so the test is to create a new session with the computer being checked.

            bolSessionOpened = EstablishSession(strTargetHostName, strUserName, strPassword)
            If bolSessionOpened = True Then lngPingStatusCode = 0
        End If
        ' The test session is closed again so the check leaves no connection open.
        If bolSessionOpened = True Then
            Call RemoveSession(strTargetHostName)
        End If
Error_Handler_Exit:
        objWMIService = Nothing
        objItems = Nothing
        Exit Sub
Error_Handler:
        ' After an error the status keeps its last value.
        Call WriteToLog(Err.Number, Err.Description, "mGlob-DataCom", "PingHostStatus")
        Resume Error_Handler_Exit
    End Sub

End Module
End Namespace
