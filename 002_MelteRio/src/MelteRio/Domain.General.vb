' Collects the general properties of an Active Directory domain and stores them as one row in an
' Access database table for a report. The code uses ADODB over the Jet OLEDB provider to insert
' the row. It uses ADSI binds to reach three objects in turn: RootDSE, then the domain object it
' names, then the Partitions container for the forest. Failed binds are sent to the shared
' AdHelper error reporting or logging. Progress and cancelling go through the processing dialog,
' with DoEvents keeping it responsive between the slower LDAP calls.
Option Strict Off
Option Explicit On
Imports System.Security.Principal
Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Imports System.DirectoryServices.AccountManagement

Namespace MelteRio
Partial Public Class Domain

#Region "GENERAL PROPERTIES"

    ''' <summary>
    ''' Inserts exactly one row into _tableName for the domain reached through _targetHostName, or
    ''' inserts nothing if the database or a required bind fails. strEnumDBName is used only to look
    ''' up the Partitions container path, and strDCUserName plus _password are the credentials for
    ''' every bind.
    ''' </summary>
    Private Sub GetDomainGeneralProp(ByRef strEnumDBName As String, ByRef strDomainODBCAccessDBPath As String, ByRef strDCUserName As String)
        ' Any failing statement is skipped and execution continues, so each later Err.Clear resets
        ' Err before the next step that reads Err or depends on a fresh error state.
        On Error Resume Next
        Dim strLDAP_RootDSE_Path As String
        Dim strLDAPDefaultNamingContextPath As String
        Dim objConnection As Object
        Dim objCommand As Object
        Dim objRecordset As Object
        Dim objRootDSE As Object
        Dim strADsPath As String
        Dim strPartitionsADsPath As String = Nothing
        Dim strPreWindows2000DomainName As String
        Dim strDomainDescription As String
        ' Out value shared by the ADSI bind helper and FindNetbiosDomainName; on failure index 0
        ' holds an error code and index 1 its text, and it is reset to Nothing after each report
        ' so a later failure is not confused with an earlier one.
        Dim objOverrideArguments As Object = Nothing
        Dim strObjectName As String
        Dim strFQDN As String
        Dim strDomainName As String
        Dim strDNSDomainName As String
        Dim strDomainMode As String
        Dim strDomainModeText As String
        Dim strDomainMixedMode As String
        Dim strForestMode As String
        Dim strForestModeText As String
        Dim strForestModeTemp As String

        ' Starting every COM handle at Nothing lets the cleanup block at the end test them
        ' whatever branch was taken.
        objConnection = Nothing
        objCommand = Nothing
        objRecordset = Nothing
        objRootDSE = Nothing

        'get general properties 
        'Create ADODB.Connection
        objConnection = CreateObject("ADODB.Connection")
        'Specify the data provider
        objConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & strDomainODBCAccessDBPath)
        ' The report and domain names are shown before the slow work begins, and the cancel button
        ' is enabled so the DoEvents calls below can deliver a cancel click.
        objProcessingDlg.SetReportDescription("Collecting '" & GetReportName(_reportName) & "' report for '" & _domainName & "'")
        objProcessingDlg.EnableCancelButton(True)

        'If there is a connection to the database
        If CBool(objConnection.state) Then
            'Create ADODB.Recordset
            objRecordset = CreateObject("ADODB.Recordset")

            ' The condition 1=2 matches no rows, so the open returns just the table's column
            ' layout, ready for AddNew without reading existing data.
            strADsPath = "Select * from " & _tableName & " where 1=2"

            'adOpenDynamic, adLockOptimistic
            objRecordset.Open(strADsPath, objConnection, 2, 3)

            ' Proceeds only if the recordset opened; the Partitions path is looked up first
            ' because both the NetBIOS name lookup and the forest level read need it.
            If CBool(objRecordset.state) Then

                'enumerate Partitions -> CN=Partitions,CN=Configuration,<forest_root_domain>
                'strPartitionsADsPath contains the LDAP path to the Partitions container
                Call TryGetObjectAdsPath(strEnumDBName, _targetHostName, "PartitionsContainer", strPartitionsADsPath)

                'Setting Ldap string
                strLDAP_RootDSE_Path = "LDAP://" & _targetHostName & "/RootDSE"

                ' DoEvents runs only when input is waiting, keeping the dialog responsive without
                ' pumping messages on every step.
                If ActiveDirectory.AdsConstants.GetInputState Then
                    System.Windows.Forms.Application.DoEvents()
                End If

                Err.Clear()
                'here we make connection to the RootDSE object.
                If ActiveDirectory.AdHelper.ADsOpenObject(strLDAP_RootDSE_Path, strDCUserName, _password, objRootDSE, objOverrideArguments) Then

                    If ActiveDirectory.AdsConstants.GetInputState Then
                        System.Windows.Forms.Application.DoEvents()
                    End If

                    'We remove RootDSE from the string, because our next point is Default Naming Context.
                    strLDAP_RootDSE_Path = Replace(strLDAP_RootDSE_Path, "RootDSE", "")

                    'Here we making an object which will be our Default Naming Context, for this purpose we 
                    'will add our Default Naming Context to the string.
                    strLDAPDefaultNamingContextPath = CStr(objRootDSE.Get("defaultNamingContext"))
                    strLDAP_RootDSE_Path = strLDAP_RootDSE_Path & strLDAPDefaultNamingContextPath
                    If ActiveDirectory.AdsConstants.GetInputState Then
                        System.Windows.Forms.Application.DoEvents()
                    End If

                    Err.Clear()
                    'If it is released successfully then we will scan each object for information.
                    If ActiveDirectory.AdHelper.ADsOpenObject(strLDAP_RootDSE_Path, strDCUserName, _password, objRootDSE, objOverrideArguments) Then
                        If ActiveDirectory.AdsConstants.GetInputState Then
                            System.Windows.Forms.Application.DoEvents()
                        End If

                        'here we make choice of values which we want to show based on their names.
                        Err.Clear()
                        ' Loads only these attributes into the ADSI property cache, so the Get
                        ' calls below read cached values; a missing attribute makes its Get fail,
                        ' and its variable keeps the String.Empty set just before it.
                        objRootDSE.GetInfoEx(New Object() {"dc", "canonicalName", "Description", "ntMixedDomain", "msDS-Behavior-Version"}, 0)

                        Err.Clear()
                        strObjectName = String.Empty
                        strObjectName = CStr(objRootDSE.Get("dc"))
                        Err.Clear()

                        strFQDN = String.Empty
                        strFQDN = CStr(objRootDSE.Get("canonicalName"))
                        Err.Clear()


                        strDomainDescription = String.Empty
                        strDomainDescription = Trim(CStr(objRootDSE.Get("Description")))
                        Err.Clear()

                        strPreWindows2000DomainName = String.Empty
                        strDomainName = String.Empty
                        ' The canonical name of a domain ends with a slash, so dropping the last
                        ' character turns corp.local/ into corp.local; if strFQDN is empty the
                        ' negative length raises an error, the assignment is skipped, and
                        ' strDomainName stays empty.
                        strDomainName = Microsoft.VisualBasic.Left(strFQDN, Len(strFQDN) - 1)
                        ' A failed NetBIOS lookup is not fatal: critical codes are recorded as
                        ' report errors, others only go to the log, and the row is still written
                        ' with an empty pre-Windows 2000 name.
                        If Not FindNetbiosDomainName(strPartitionsADsPath, strDCUserName, _password, strDomainName, strPreWindows2000DomainName, objOverrideArguments) Then

                            If Not IsNothing(objOverrideArguments) Then
                                If ActiveDirectory.AdHelper.IsCriticalErrorCode(CInt(objOverrideArguments(0))) Then
                                    Call ActiveDirectory.AdHelper.SetErrorInfo(_errorSource, _hostName, _targetHostName, _reportName, "Pre-Windows 2000 Name", CInt(objOverrideArguments(0)), CStr(objOverrideArguments(1)), "Domain", GetReportName(_reportName))
                                Else
                                    Call ActiveDirectory.AdHelper.WriteToLog(CInt(objOverrideArguments(0)), CStr(objOverrideArguments(1)), "Domain", "GetDomainGeneralProp-Pre-Windows2000Name")
                                End If
                                objOverrideArguments = Nothing
                            End If
                        End If

                        Err.Clear()

                        strDomainMixedMode = String.Empty
                        strDomainModeText = String.Empty

                        strDomainMixedMode = CStr(objRootDSE.Get("ntMixedDomain"))
                        ' ntMixedDomain 0 means native and 1 means mixed; a missing value leaves
                        ' the string empty and gives the unknown mode label.
                        If strDomainMixedMode = "0" Then
                            strDomainModeText = " (Native)"
                        ElseIf strDomainMixedMode = "1" Then
                            strDomainModeText = " (Mixed)"
                        Else
                            strDomainModeText = " (unknown mode)"
                        End If
                        Err.Clear()

                        strDomainMode = String.Empty
                        strForestModeText = String.Empty

                        strDomainMode = CStr(objRootDSE.Get("msDS-Behavior-Version"))

                        ' An empty or 0 version is treated as Windows 2000; a value above 6
                        ' matches no branch and leaves the text empty, which also stops the mode
                        ' suffix being appended below.
                        If strDomainMode = "0" Or ActiveDirectory.AdHelper.ISEmpty(strDomainMode) Then
                            strForestModeText = "Windows 2000"
                        ElseIf strDomainMode = "1" Then
                            strForestModeText = "Windows Server 2003 interim"
                        ElseIf strDomainMode = "2" Then
                            strForestModeText = "Windows Server 2003"
                        ElseIf strDomainMode = "3" Then
                            strForestModeText = "Windows Server 2008"
                        ElseIf strDomainMode = "4" Then
                            strForestModeText = "Windows Server 2008 R2"
                        ElseIf strDomainMode = "5" Then
                            strForestModeText = "Windows Server 2012"
                        ElseIf strDomainMode = "6" Then
                            strForestModeText = "Windows Server 2012 R2"
                        End If

                        Err.Clear()
                        strForestModeTemp = String.Empty
                        strForestMode = String.Empty

                        'get forest mode from Partitions container
                        If Not ActiveDirectory.AdHelper.ISEmpty(strPartitionsADsPath) Then
                            If ActiveDirectory.AdHelper.ADsOpenObject(strPartitionsADsPath, strDCUserName, _password, objCommand, objOverrideArguments) Then

                                'Retrieve the property values configured in the server schema 
                                objCommand.GetInfoEx(New Object() {"msDS-Behavior-Version"}, 0)

                                'here we're making choice of properties which we want to display
                                Err.Clear()
                                strForestModeTemp = CStr(objCommand.Get("msDS-Behavior-Version"))

                                If strForestModeTemp = "0" Or ActiveDirectory.AdHelper.ISEmpty(strForestModeTemp) Then
                                    strForestMode = "Windows 2000"
                                ElseIf strForestModeTemp = "1" Then
                                    strForestMode = "Windows Server 2003 interim"
                                ElseIf strForestModeTemp = "2" Then
                                    strForestMode = "Windows Server 2003"
                                ElseIf strForestModeTemp = "3" Then
                                    strForestMode = "Windows Server 2008"
                                ElseIf strForestModeTemp = "4" Then
                                    strForestMode = "Windows Server 2008 R2"
                                ElseIf strForestModeTemp = "5" Then
                                    strForestMode = "Windows Server 2012"
                                ElseIf strForestModeTemp = "6" Then
                                    strForestMode = "Windows Server 2012 R2"
                                End If
                            Else
                                ' A failed Partitions bind is recorded as a report error, but the
                                ' row is still written without a forest level.
                                Call ActiveDirectory.AdHelper.SetErrorInfo(_errorSource, _hostName, _targetHostName, _reportName, "Bind to: " & strPartitionsADsPath, CInt(objOverrideArguments(0)), CStr(objOverrideArguments(1)), "Domain", GetReportName(_reportName))
                                If Not IsNothing(objOverrideArguments) Then
                                    objOverrideArguments = Nothing
                                End If
                            End If
                        End If
                        ' The DNS name is the canonical name without its trailing slash, the same
                        ' text strDomainName was given for the NetBIOS lookup.
                        strDNSDomainName = Microsoft.VisualBasic.Mid(strFQDN, 1, Len(strFQDN) - 1)
                        Err.Clear()

                        ' Combines level and mode, so version 3 with ntMixedDomain 0 becomes
                        ' Windows Server 2008 (Native); an empty level stays empty instead of
                        ' showing just the mode.
                        If Not ActiveDirectory.AdHelper.ISEmpty(strForestModeText) Then
                            strForestModeText = strForestModeText & strDomainModeText
                        End If

                        'write data to ODBC
                        objRecordset.AddNew()
                        ' These field names must exactly match the target table's columns, or the
                        ' assignment fails and is caught by the error check after Update.
                        objRecordset("DomainName") = _domainName
                        objRecordset("HostName") = _hostName
                        objRecordset("TargetHostName") = _targetHostName
                        objRecordset("Object Name") = strObjectName
                        objRecordset("Fully qualified domain name of object") = strFQDN
                        objRecordset("Domain name (pre-Windows 2000)") = strPreWindows2000DomainName
                        objRecordset("DNS name") = strDNSDomainName
                        objRecordset("Description") = strDomainDescription
                        objRecordset("Domain functional level") = strForestModeText
                        objRecordset("Forest functional level") = strForestMode
                        objRecordset.Update()

                        ' Err was cleared just before AddNew, so a nonzero number here comes only
                        ' from writing the row, and CancelUpdate discards the partly filled record
                        ' instead of leaving it pending.
                        If Err.Number <> 0 Then
                            ActiveDirectory.AdHelper.WriteToLog(Err.Number, Err.Description, "Domain", GetReportName(_reportName)) 'write to log
                            objRecordset.CancelUpdate()
                        End If
                        Err.Clear()
                    Else
                        ' The domain object bind failed; the reported path is the one built from
                        ' defaultNamingContext.
                        Call ActiveDirectory.AdHelper.SetErrorInfo(_errorSource, _hostName, _targetHostName, _reportName, "Bind to: " & strLDAP_RootDSE_Path, CInt(objOverrideArguments(0)), CStr(objOverrideArguments(1)), "Domain", GetReportName(_reportName))
                        If Not IsNothing(objOverrideArguments) Then
                            objOverrideArguments = Nothing
                        End If
                    End If
                Else
                    ' The RootDSE bind failed, so nothing else was read and no row is added.
                    Call ActiveDirectory.AdHelper.SetErrorInfo(_errorSource, _hostName, _targetHostName, _reportName, "Bind to: " & strLDAP_RootDSE_Path, CInt(objOverrideArguments(0)), CStr(objOverrideArguments(1)), "Domain", GetReportName(_reportName))
                    If Not IsNothing(objOverrideArguments) Then
                        objOverrideArguments = Nothing
                    End If
                End If
            End If
        End If

        'clean up
        If CBool(objConnection.state) Then objConnection.Close()
        ' The recordset is closed after its connection, so the state check and Close rely on the
        ' resume-next handling if either call fails.
        If CBool(objRecordset.state) Then objRecordset.Close()
        If Not IsNothing(objOverrideArguments) Then objOverrideArguments = Nothing

        ' Releasing every COM reference lets the ADSI and ADODB objects be freed when the report
        ' moves on to the next domain.
        objRootDSE = Nothing
        objCommand = Nothing
        objConnection = Nothing
        objRecordset = Nothing

        Exit Sub
Err_Handler:
        MsgBox(Err.Description, MsgBoxStyle.OkOnly, "GetDomainGeneralProp - Error")
        Resume Next
    End Sub

#End Region

End Class
End Namespace
