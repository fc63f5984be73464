' Collects GPO security filtering: for each GPO listed in the enumeration table for the current
' target host and class, it writes one report row per trustee that holds the apply permission on
' that GPO. The output table in the GPO database is opened for inserts only. The GPO list comes
' from the AD enumeration database, and each GPO is bound through GpoProvider before its ACL is
' read. Errors are handled inline under On Error Resume Next, with Err cleared before each call
' whose outcome is checked. Helpers report failures through the oADParams array, which is logged
' and then reset.
Option Strict Off
Option Explicit On

Namespace MelteRio
Partial Public Class GroupPolicyObject

#Region " Global data "
#End Region

#Region "Obtain GPO security filtering/WMI permissions information"

    ''' <summary>
    ''' Needs _tableName, _targetHost, _className, _domainName, _hostName, _password and _reportId
    ''' to be set before the call. The three ByRef strings are only read here. If the GPMC constants
    ''' cannot be obtained, it returns without opening any connection.
    ''' </summary>
    Private Sub CollectSecurityFiltering(ByRef sEnumDBName As String, ByRef sGPODBName As String, ByRef sUserName As String)

        Dim eConn As Object, aConn As Object, sObjName As String, rs As Object, rsEnum As Object
        Dim sSQL As String, sCurrentObjName As String, oGPM As Object
        Dim sObjPath As String
        Dim sDisplayName As String, iTrustType As Integer
        Dim sTrusteeDomain As String, sTrusteeName As String, sTrusteeSid As String
        Dim sTrustName As String, sTrustFullName As String, sTranslateTo As String
        Dim oGPMConstants As Object, aGPMSecurityInfo As Object, aGPMTrustee As Object
        Dim sAccName As String, oADParams As Object
        Dim iGetErrNo As Integer, sGetErrDesc As String

        ' From here on, any failing statement falls through to the next line. Each check below
        ' therefore reads Err.Number right after the call it guards, and values are reset before
        ' they are read so a failed read never leaves stale data.
        On Error Resume Next

        'Describe the report in the processing dialog
        objProcessingDlg.SetReportDescription("Collecting '" & GetReportName(_reportId) & "' report for '" & _domainName & "'")
        ' The cancel button is enabled before the loop starts, and the loop checks _cancelled
        ' before each GPO.
        objProcessingDlg.EnableCancelButton(True)
        'Get GPMC constants
        If Not ActiveDirectory.AdHelper.GetGpmcConstantsObject("Group Policy Object", oGPMConstants, oADParams) Then
            ' A failed helper can return oADParams holding an error number at index 0 and a
            ' description at index 1. These are logged before leaving.
            If (Not IsNothing(oADParams)) Then
                ActiveDirectory.AdHelper.WriteToLog(CInt(oADParams(0)), CStr(oADParams(1)), "GroupPolicyObject", "GetGPOSecurityFiltering-ConstantsObject")
                oADParams = Nothing
            End If
            Exit Sub
        End If
        'Open connection to GPO database
        If ActiveDirectory.AdHelper.OpenConnection(aConn, sGPODBName) Then
            'Open GPO database security filtering table
            sSQL = "SELECT * FROM " & _tableName & " WHERE 1=2"
            ' The WHERE 1=2 filter returns no rows. The recordset is opened only to get the
            ' table's columns for AddNew, and the optimistic lock allows those inserts.
            If ActiveDirectory.AdHelper.OpenRecordSet(rs, sSQL, aConn, ActiveDirectory.AdsConstants.CursorType.adOpenForwardOnly, ActiveDirectory.AdsConstants.LockType.adLockOptimistic, ActiveDirectory.AdsConstants.CursorLocation.adUseServer) Then
                'Open connection to AD database
                If ActiveDirectory.AdHelper.OpenConnection(eConn, sEnumDBName) Then
                    'Return the enumerated GPOs
                    If ActiveDirectory.AdHelper.OpenRecordSet(rsEnum, "SELECT * FROM [tblADEnum] WHERE [HostName] = " & ActiveDirectory.AdHelper.Quotes(_targetHost) & " And [ClassName] = " & ActiveDirectory.AdHelper.Quotes(_className) & " AND [Enumerator ID] = " & 2, eConn, ActiveDirectory.AdsConstants.CursorType.adOpenForwardOnly, ActiveDirectory.AdsConstants.LockType.adLockReadOnly, ActiveDirectory.AdsConstants.CursorLocation.adUseServer) Then
                        'Process the GPOs
                        Do While Not _cancelled And Not rsEnum.EOF
                            'Allow other events
                            If ActiveDirectory.AdsConstants.GetInputState() <> 0 Then System.Windows.Forms.Application.DoEvents()
                            ' The distinguished name serves both as the bind key for GpoProvider
                            ' and as the "Unique ID" written with every row for this GPO.
                            sCurrentObjName = CStr(rsEnum("DistinguishedName").Value)
                            'Get a handle to the GPMC
                            Err.Clear()
                            oGPM = GpoProvider.GetGPO(sCurrentObjName)
                            ' A raised error is recorded as a bind failure for this GPO, and the
                            ' loop moves on. A call that returns Nothing without an error is
                            ' skipped silently.
                            If Err.Number = 0 Then
                                'If the object was found, continue processing the object
                                If Not oGPM Is Nothing Then
                                    ' The variable is reset first so that, if reading DisplayName
                                    ' fails, it stays empty rather than keeping the previous GPO's
                                    ' name.
                                    sDisplayName = String.Empty
                                    sDisplayName = oGPM.DisplayName
                                    'Update the current status text for the status control
                                    objProcessingDlg.SetReportItemDescription("Processing: " & sDisplayName)
                                    sObjName = String.Empty
                                    sObjPath = String.Empty
                                    ' The LDAP path from the GPM object is turned into a canonical
                                    ' name. That name fills "Fully qualified domain name of
                                    ' object" on each row.
                                    sObjPath = oGPM.Path
                                    'Get the objects canonical name
                                    Call ActiveDirectory.AdHelper.GetCanonicalName(sObjPath, _targetHost, sUserName, _password, sObjName, oADParams)
                                    ' oADParams is cleared after logging, so the next helper
                                    ' call's check only sees that call's error.
                                    If Not IsNothing(oADParams) Then
                                        ActiveDirectory.AdHelper.WriteToLog(CInt(oADParams(0)), CStr(oADParams(1)), "GroupPolicyObject", "GetGPOGeneralProperties-CanonicalName")
                                        oADParams = Nothing
                                    End If
                                    'Get the object's ACEs collection
                                    Err.Clear()
                                    aGPMSecurityInfo = oGPM.GetSecurityInfo
                                    ' If the ACL cannot be read, an error entry is recorded
                                    ' against this GPO and no rows are written for it.
                                    If Err.Number = 0 Then
                                        'Process GPO ACL entries
                                        For Each aGPMTrustee In aGPMSecurityInfo
                                            ' All per-trustee values are reset for each ACE, so
                                            ' one entry's data cannot leak into the next row.
                                            Err.Clear()
                                            sTrustFullName = String.Empty
                                            sTrusteeSid = String.Empty
                                            sTrustName = String.Empty
                                            sTrusteeDomain = String.Empty
                                            sAccName = String.Empty
                                            sTrusteeName = String.Empty
                                            iTrustType = 0
                                            sTranslateTo = String.Empty
                                            'Collect only those who have the apply permission on the GPO
                                            If aGPMTrustee.Permission = oGPMConstants.PermGPOApply Then
                                                Err.Clear()
                                                sTrustName = aGPMTrustee.Trustee.TrusteeName
                                                Err.Clear()
                                                sTrusteeDomain = aGPMTrustee.Trustee.TrusteeDomain
                                                ' The account name is prefixed with its domain when
                                                ' one exists. For example, domain D1 and name U1
                                                ' give "D1\U1", and with no domain the name is "U1".
                                                If Not ActiveDirectory.AdHelper.ISEmpty(sTrusteeDomain) Then
                                                    sTrustFullName = sTrusteeDomain & "\" & sTrustName
                                                Else
                                                    sTrustFullName = sTrustName
                                                End If
                                                Err.Clear()
                                                'Get the trustee type
                                                iTrustType = aGPMTrustee.Trustee.TrusteeType
                                                'Convert the trustee type
                                                Select Case iTrustType
                                                    Case 1 : sTranslateTo = "User"
                                                    Case 2 : sTranslateTo = "Group"
                                                    Case 3 : sTranslateTo = "Domain"
                                                    Case 4 : sTranslateTo = "Alias"
                                                    Case 5 : sTranslateTo = "Well-known group"
                                                    Case 6 : sTranslateTo = "Deleted account"
                                                    Case 7 : sTranslateTo = "Invalid"
                                                    Case 8 : sTranslateTo = "Unknown"
                                                    Case 9 : sTranslateTo = "Computer"
                                                End Select
                                                Err.Clear()
                                                sTrusteeSid = aGPMTrustee.Trustee.TrusteeSid
                                                Err.Clear()
                                                ' The trustee's directory path is converted to a
                                                ' canonical name below, and that result is stored as
                                                ' "Account FQDN".
                                                sTrusteeName = aGPMTrustee.Trustee.TrusteeDSPath
                                                'Get the trustee's canonical name
                                                Call ActiveDirectory.AdHelper.GetCanonicalName(sTrusteeName, _targetHost, sUserName, _password, sAccName, oADParams)
                                                If Not IsNothing(oADParams) Then
                                                    ActiveDirectory.AdHelper.WriteToLog(CInt(oADParams(0)), CStr(oADParams(1)), "GroupPolicyObject", "GetGPOSecurityFiltering-CanonicalName")
                                                    oADParams = Nothing
                                                End If
                                            End If
                                            ' A row is written when either the account name or the
                                            ' SID is present, so a trustee whose name read failed
                                            ' is still recorded by SID.
                                            If Not ActiveDirectory.AdHelper.ISEmpty(sTrustFullName) Or Not ActiveDirectory.AdHelper.ISEmpty(sTrusteeSid) Then
                                                Err.Clear()
                                                ' DomainName and "Domain Name" both receive
                                                ' _domainName. Each row carries the host and target
                                                ' host so results from different runs can be told
                                                ' apart.
                                                rs.AddNew()
                                                rs("DomainName") = _domainName
                                                rs("HostName") = _hostName
                                                rs("TargetHostName") = _targetHost
                                                rs("Domain Name") = _domainName
                                                rs("Object Name") = sDisplayName
                                                rs("Unique ID") = sCurrentObjName
                                                rs("Fully qualified domain name of object") = sObjName
                                                rs("Account Name") = sTrustFullName
                                                rs("Account Type") = sTranslateTo
                                                rs("Account SID") = sTrusteeSid
                                                rs("Account FQDN") = sAccName
                                                rs.Update()
                                                'If a SQL error is encountered, write to log and cancel the updates
                                                If Err.Number <> 0 Then
                                                    ActiveDirectory.AdHelper.WriteToLog(Err.Number, Err.Description, "GroupPolicyObject", GetReportName(_reportId))
                                                    rs.CancelUpdate()
                                                End If
                                            End If
                                        Next
                                    Else
                                        iGetErrNo = Err.Number
                                        sGetErrDesc = ActiveDirectory.AdHelper.GetErrorMessage(iGetErrNo, "Group Policy Object")
                                        ActiveDirectory.AdHelper.SetErrorInfo(ErrorContext, _hostName, _targetHost, _reportId, "Security information for GPO: " & sCurrentObjName, iGetErrNo, sGetErrDesc, "GroupPolicyObject", GetReportName(_reportId))
                                    End If
                                End If
                            Else
                                ' Runs when GetGPO raised an error. The failure is recorded
                                ' through SetErrorInfo under a "Bind to GPO" label with the GPO's
                                ' distinguished name.
                                iGetErrNo = Err.Number
                                sGetErrDesc = ActiveDirectory.AdHelper.GetErrorMessage(iGetErrNo, "Group Policy Object")
                                ActiveDirectory.AdHelper.SetErrorInfo(ErrorContext, _hostName, _targetHost, _reportId, "Bind to GPO: " & sCurrentObjName, iGetErrNo, sGetErrDesc, "GroupPolicyObject", GetReportName(_reportId))
                            End If
                            'Unassign variable
                            oGPM = Nothing
                            'Get the next object from the collection
                            rsEnum.MoveNext()
                        Loop
                    End If
                End If
            End If
        End If
' The loop, every failed open and a cancel all end here. Recordsets are closed before their
' connections, output first and then enumeration.
ExitHere:
        Call ActiveDirectory.AdHelper.CloseRecordset(rs)
        Call ActiveDirectory.AdHelper.CloseRecordset(rsEnum)
        Call ActiveDirectory.AdHelper.CloseConnection(aConn)
        Call ActiveDirectory.AdHelper.CloseConnection(eConn)
        ' COM references are dropped after the connections close, and this block runs on every
        ' path out of the loop.
        aGPMSecurityInfo = Nothing
        oGPM = Nothing
        aGPMTrustee = Nothing
        oGPMConstants = Nothing
        If Not IsNothing(oADParams) Then oADParams = Nothing
        Exit Sub
        ActiveDirectory.AdHelper.WriteToLog(Err.Number, Err.Description, "GroupPolicyObject", "GetGPOSecurityFiltering")
        Resume ExitHere

    End Sub

#End Region

End Class
End Namespace
