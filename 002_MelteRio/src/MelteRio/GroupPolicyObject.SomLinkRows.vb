' Writes rows to a report table describing how Group Policy objects are linked to one scope
' object: a domain, organizational unit or site. The scope's name, canonical path, type and
' inheritance-blocking flag are read once. Then each of its GPO links gives one row with the
' link's ID, domain, order, enforced and enabled flags, plus the GPO's display name and canonical
' path fetched through GpoProvider. A scope with no links still gets one row with blank link
' columns. Rows are appended through a recordset opened on the shared _adoConnection, and failures
' are logged or recorded through AdHelper rather than ending the run.
Imports System.Windows.Forms

Namespace MelteRio
Partial Public Class GroupPolicyObject


    ''' <summary>
    ''' Precondition is a non-null somObject and an open _adoConnection; otherwise nothing is
    ''' written. gpmConstants supplies the SOMDomain, SOMOU and SOMSite values matched against the
    ''' scope's Type. userName, together with _password and _targetHost, is passed to each
    ''' canonical-name lookup.
    ''' </summary>
    Private Sub ProcessSomGpoLinks(ByRef somObject As Object, ByRef gpmConstants As Object, ByRef enumDbName As String, ByRef reportDbName As String, ByRef userName As String)
        ' Every failing late-bound call falls through to the next statement. That is why each read
        ' is preceded by Err.Clear and by resetting its variable to empty, so a failed read leaves
        ' an empty column instead of a value from the previous link.
        On Error Resume Next

        Dim oGPOLinks As Object
        Dim oGPOLink As Object
        Dim strSOMName As String
        Dim lngSOMType As Integer
        Dim lngCount As Integer
        Dim blnResult As Boolean
        Dim strInheritance As String
        Dim strLinkedGPOEnforced As String
        Dim strLinkedGPOEnabled As String
        Dim GetGPOsQry As String = ""
        Dim oGPO As Object
        Dim rstData As Object
        Dim FQDNSOM As String
        Dim strError As String
        Dim lngError As Integer
        Dim strGPOFQDN As String
        Dim strLinkedGPOOrder As String
        Dim strLinkedGPODomain As String
        Dim strGPOID As String
        Dim strGPOName As String
        Dim strSOMType As String
        Dim strSOMFQDN As String
        Dim aryCanonical As Object = Nothing


        rstData = Nothing


        ' When either object is missing, rstData stays Nothing, so the cleanup at the end skips
        ' closing it.
        If Not somObject Is Nothing And Not _adoConnection Is Nothing Then

            ' The connection state is tested as a number, so any nonzero state counts as open.
            If _adoConnection.state Then

                ' The always-false condition returns no rows: the recordset only supplies the
                ' table's columns for AddNew and never loads existing data.
                GetGPOsQry = "SELECT * FROM " & _tableName & " WHERE 1=2"

                ' If the recordset cannot be opened, control jumps straight to the cleanup and no
                ' rows are written.
                If ActiveDirectory.AdHelper.OpenRecordSet(rstData, GetGPOsQry, _adoConnection, ActiveDirectory.AdsConstants.CursorType.adOpenForwardOnly, ActiveDirectory.AdsConstants.LockType.adLockOptimistic, ActiveDirectory.AdsConstants.CursorLocation.adUseServer) Then

                    Err.Clear()
                    strSOMName = String.Empty
                    strSOMName = somObject.name

                    objProcessingDlg.SetReportItemDescription("Processing: " & strSOMName)

                    Err.Clear()

                    FQDNSOM = String.Empty
                    strSOMFQDN = String.Empty
                    FQDNSOM = somObject.Path()

                    ' The canonical form is returned in strSOMFQDN. On failure aryCanonical holds
                    ' an error number at index 0 and a message at index 1, which are logged. It is
                    ' then reset so the later check for the GPO path does not log the same error
                    ' again.
                    ActiveDirectory.AdHelper.GetCanonicalName(FQDNSOM, _targetHost, userName, _password, strSOMFQDN, aryCanonical)
                    If Not IsNothing(aryCanonical) Then
                        ActiveDirectory.AdHelper.WriteToLog(CInt(aryCanonical(0)), CStr(aryCanonical(1)), "GroupPolicyObject", "ProcessSOMGPOLinks-CanonicalName")
                        aryCanonical = Nothing
                    End If

                    Err.Clear()

                    strSOMType = String.Empty

                    ' Maps the scope type to a label and a numeric Container Type: domain 1,
                    ' organizational unit 2, site 0. A type matching no case leaves the label
                    ' empty and the number at its default 0.
                    Select Case somObject.Type
                        Case gpmConstants.SOMDomain
                            strSOMType = "Domain"
                            lngSOMType = 1

                        Case gpmConstants.SOMOU
                            strSOMType = "Organizational Unit"
                            lngSOMType = 2

                        Case gpmConstants.SOMSite
                            strSOMType = "Site"
                            lngSOMType = 0
                    End Select

                    Err.Clear()

                    strInheritance = String.Empty
                    blnResult = False
                    ' Only a successful call sets Yes or No; if the call fails, the column is
                    ' written empty.
                    blnResult = somObject.GPOInheritanceBlocked()
                    If Err.Number = 0 Then
                        If blnResult = True Then
                            strInheritance = "Yes"
                        Else
                            strInheritance = "No"
                        End If
                    End If

                    Err.Clear()

                    oGPOLinks = Nothing
                    ' If the links cannot be read, the Else branch at the bottom records the
                    ' failure with SetErrorInfo and no row is written for this scope.
                    oGPOLinks = somObject.GetGPOLinks
                    If Err.Number = 0 Then
                        Err.Clear()
                        ' The -1 sentinel survives a failed Count read, so for example a Count
                        ' error leaves -1, which is not greater than 0, and the scope gets the
                        ' single blank-link row.
                        lngCount = -1
                        lngCount = oGPOLinks.Count
                        If lngCount > 0 Then
                            For Each oGPOLink In oGPOLinks
                                ' Lets the message loop run only when input is pending, keeping
                                ' the progress dialog responsive during long link lists.
                                If ActiveDirectory.AdsConstants.GetInputState() <> 0 Then Application.DoEvents()
                                Err.Clear()
                                strGPOID = String.Empty
                                ' The same ID serves as the lookup key for GetGPO and as the
                                ' Linked GPO ID column.
                                strGPOID = oGPOLink.GPOID()
                                strGPOName = String.Empty
                                strGPOFQDN = String.Empty
                                Err.Clear()
                                strLinkedGPODomain = String.Empty
                                strLinkedGPODomain = oGPOLink.GPODomain()
                                Err.Clear()
                                strLinkedGPOOrder = String.Empty
                                strLinkedGPOOrder = oGPOLink.SOMLinkOrder
                                Err.Clear()
                                strLinkedGPOEnforced = String.Empty
                                blnResult = False
                                blnResult = oGPOLink.Enforced()
                                If Err.Number = 0 Then
                                    If blnResult = True Then
                                        strLinkedGPOEnforced = "Yes"
                                    Else
                                        strLinkedGPOEnforced = "No"
                                    End If
                                End If

                                Err.Clear()

                                strLinkedGPOEnabled = String.Empty
                                blnResult = False
                                blnResult = oGPOLink.Enabled()
                                If Err.Number = 0 Then
                                    If blnResult = True Then
                                        strLinkedGPOEnabled = "Yes"
                                    Else
                                        strLinkedGPOEnabled = "No"
                                    End If
                                End If


                                Err.Clear()
                                ' A bind failure is recorded through SetErrorInfo, but the row is
                                ' still written with empty name and FQDN. A Nothing result without
                                ' an error also leaves both empty.
                                oGPO = GpoProvider.GetGPO(strGPOID)

                                If Err.Number = 0 Then
                                    If Not oGPO Is Nothing Then
                                        Err.Clear()
                                        strGPOName = String.Empty
                                        strGPOName = oGPO.DisplayName()
                                        ' A display-name failure is only logged, and processing
                                        ' continues to the path lookup.
                                        If Err.Number <> 0 Then
                                            lngError = Err.Number
                                            strError = ActiveDirectory.AdHelper.GetErrorMessage(lngError, "Group Policy Object")
                                            ActiveDirectory.AdHelper.WriteToLog(lngError, strError, "GroupPolicyObject", "ProcessSOMGPOLinks-GPOName")
                                        End If

                                        ' FQDNSOM is reused as scratch space. The scope's
                                        ' canonical form already sits in strSOMFQDN, so
                                        ' overwriting it here does not change the row's object
                                        ' column.
                                        FQDNSOM = String.Empty
                                        strGPOFQDN = String.Empty
                                        FQDNSOM = oGPO.Path()
                                        ActiveDirectory.AdHelper.GetCanonicalName(FQDNSOM, _targetHost, userName, _password, strGPOFQDN, aryCanonical)
                                        If Not IsNothing(aryCanonical) Then
                                            ActiveDirectory.AdHelper.WriteToLog(CInt(aryCanonical(0)), CStr(aryCanonical(1)), "GroupPolicyObject", "ProcessSOMGPOLinks-GPOFqdn")
                                            aryCanonical = Nothing
                                        End If
                                    End If
                                Else
                                    lngError = Err.Number
                                    strError = ActiveDirectory.AdHelper.GetErrorMessage(lngError, "Group Policy Object")
                                    ActiveDirectory.AdHelper.SetErrorInfo(ErrorContext, _hostName, _targetHost, _reportId, "Bind to GPO: " & strGPOID, lngError, strError, "GroupPolicyObject", GetReportName(_reportId))
                                End If
                                ' Clearing here makes the check after Update reflect only errors
                                ' from writing this row.
                                Err.Clear()
                                rstData.AddNew()
                                ' DomainName and Domain Name are separate columns that both
                                ' receive _domainName.
                                rstData("DomainName") = _domainName
                                rstData("HostName") = _hostName
                                rstData("TargetHostName") = _targetHost
                                rstData("Domain Name") = _domainName
                                rstData("Object Name") = strSOMName
                                rstData("Fully qualified domain name of object") = strSOMFQDN
                                rstData("Object Type") = strSOMType
                                rstData("Block Policy Inheritance") = strInheritance
                                rstData("Linked GPO") = strGPOName
                                rstData("Linked GPO FQDN") = strGPOFQDN
                                rstData("Linked GPO ID") = strGPOID
                                rstData("Linked GPO Domain") = strLinkedGPODomain
                                rstData("Link Order") = strLinkedGPOOrder
                                rstData("Enforced") = strLinkedGPOEnforced
                                rstData("Link Enabled") = strLinkedGPOEnabled
                                rstData("Container Type") = lngSOMType
                                rstData.Update()
                                ' A failed write is logged and the pending row is cancelled, so
                                ' the next AddNew starts from a clean buffer and the loop carries
                                ' on with the next link.
                                If Err.Number <> 0 Then
                                    ActiveDirectory.AdHelper.WriteToLog(Err.Number, Err.Description, "GroupPolicyObject", GetReportName(_reportId))
                                    rstData.CancelUpdate()
                                End If
                                ' Released each pass so one link's GPO object is not held into the
                                ' next iteration or past the loop.
                                oGPO = Nothing
                            Next

                        Else
                            ' Writes one row with blank link columns so that a scope without links
                            ' still appears in the report.
                            Err.Clear()
                            rstData.AddNew()
                            rstData("DomainName") = _domainName
                            rstData("HostName") = _hostName
                            rstData("TargetHostName") = _targetHost
                            rstData("Domain Name") = _domainName
                            rstData("Object Name") = strSOMName
                            rstData("Fully qualified domain name of object") = strSOMFQDN
                            rstData("Object Type") = strSOMType
                            rstData("Block Policy Inheritance") = strInheritance
                            rstData("Linked GPO") = String.Empty
                            rstData("Linked GPO FQDN") = String.Empty
                            rstData("Linked GPO ID") = String.Empty
                            rstData("Linked GPO Domain") = String.Empty
                            rstData("Link Order") = String.Empty
                            rstData("Enforced") = String.Empty
                            rstData("Link Enabled") = String.Empty
                            rstData("Container Type") = lngSOMType
                            rstData.Update()
                            If Err.Number <> 0 Then
                                ActiveDirectory.AdHelper.WriteToLog(Err.Number, Err.Description, "GroupPolicyObject", GetReportName(_reportId))
                                rstData.CancelUpdate()
                            End If

                        End If

                    Else
                        ' Err still holds the GetGPOLinks failure, because nothing cleared it
                        ' after that call.
                        lngError = Err.Number
                        strError = ActiveDirectory.AdHelper.GetErrorMessage(lngError, "Group Policy Object")
                        ActiveDirectory.AdHelper.SetErrorInfo(ErrorContext, _hostName, _targetHost, _reportId, "GPO links for:  " & strSOMName, lngError, strError, "GroupPolicyObject", "ProcessSOMGPOLinks-1")
                    End If

                End If

            End If

        End If

        ' Only a recordset that was actually opened is closed. The COM references are then dropped
        ' whether or not any rows were written.
        If rstData Is Nothing = False Then ActiveDirectory.AdHelper.CloseRecordset(rstData, True)
        oGPOLinks = Nothing
        oGPO = Nothing
        If IsNothing(aryCanonical) = False Then aryCanonical = Nothing

    End Sub

End Class
End Namespace
