Imports System.DirectoryServices
Imports System.Runtime.InteropServices
Imports EVRENOManager60
Imports Microsoft.VisualBasic.CallType
Imports ActiveDirectory

Namespace MelteRio
Partial Public Class OrganizationalUnit

#Region " Private member variables "
#End Region

#Region "Internal Procedures"
    Private Sub ExportAclReport(ByRef strConnString As String, ByRef strReportFilePath As String, ByRef strUserName As String)
        ' Every failing statement below falls through to the next one, so the Err.Number checks
        ' are the only way failures are detected. Each check is preceded by Err.Clear so it
        ' reflects only the calls after that point.
        On Error Resume Next

        Dim objAce As Object 'ACE Object
        Dim objSystemACL As Object 'ACL Object
        Dim objOU As Object 'Organizational Object
        Dim objSD As Object 'Security Descriptor
        Dim bRet As Boolean
        Dim objHash As Dictionary(Of String, UserRightsEntry)
        Dim lAceCount As List(Of AccessControlEntry)
        Dim objCn As Object 'ADODB.Connection
        Dim objReportCn As Object 'ADODB.Connection
        Dim objOUList As Object 'ADODB.Recordset
        Dim objReportRs As Object 'ADODB.Recordset
        Dim strOUPath As String
        Dim strObjectName As String
        Dim strOuNameFromGetObject As String
        Dim strOwner As String
        Dim strFilter As String
        Dim oError As Object

        objCn = Nothing
        objOUList = Nothing
        objReportCn = Nothing
        objReportRs = Nothing
        oError = Nothing

        objCn = CreateObject("ADODB.Connection")
        objReportCn = CreateObject("ADODB.Connection")

        ' Create Dictionary for ACL
        lAceCount = New List(Of AccessControlEntry)
        objHash = New Dictionary(Of String, UserRightsEntry)

        ' Set the name of the report that is being collected.
        objProcessingDlg.SetReportDescription("Collecting '" & GetReportTitle(_reportName) & "' report for '" & _domainName & "'")

        ' Enable the cancel button so that the report can be stopped if desired.
        objProcessingDlg.EnableCancelButton(True)

        ' Open the report database
        objReportCn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & strReportFilePath)

        ' A nonzero state means the connection is open. If the open failed, nothing is collected
        ' and the method goes straight to cleanup.
        If objReportCn.state Then
            objReportRs = CreateObject("ADODB.Recordset")

            ' Build the report filter
            strFilter = "Select * from " & _tableName & " where 1=2"

            ' Open an empty recordset on the report table to add the rows to
            objReportRs.Open(strFilter, objReportCn, DirectoryConstants.CursorType.adOpenDynamic, DirectoryConstants.LockType.adLockOptimistic)

            ' The 1=2 filter returns no rows. The dynamic, optimistic-lock recordset (2, 3) is
            ' used only to append new rows through AddNew.
            If objReportRs.state Then
                ' Connect to the enumeration database
                objCn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & strConnString)

                If objCn.state Then
                    objOUList = CreateObject("ADODB.Recordset")

                    ' Query the Organizational Unit(s) collected for this host
                    objOUList.Open("Select * from tblADEnum where [HostName] = " & DirectoryUtilities.Quotes(_hostName) & " And [ClassName] = " & DirectoryUtilities.Quotes(_className), objCn, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockReadOnly)

                    ' The unit list is forward-only and read-only (0, 1), so it is walked exactly
                    ' once with MoveNext.
                    If objOUList.state Then
                        ' While can get the rights on the ACL of the OU(s)
                        While (Not _isCancelled And Not objOUList.EOF)
                            ' DoEvents runs only when input is pending. This lets a click on the
                            ' cancel button set _isCancelled, which ends the loop on the next
                            ' pass.
                            If DirectoryConstants.GetInputState() <> 0 Then
                                ' Process pending messages in the queue
                                System.Windows.Forms.Application.DoEvents()
                            End If

                            strOUPath = objOUList("adspath").Value

                            ' Bind to the OU to get the named properties
                            Call Err.Clear()
                            ' On failure, oError holds the error code at index 0 and the
                            ' description at index 1.
                            If DirectoryUtilities.ADsOpenObject(strOUPath, strUserName, _password, objOU, oError) Then
                                ' Display the name of the current OU object that is being processed.
                                objProcessingDlg.SetReportItemDescription("Processing: " & objOUList("Name").Value)

                                Call Err.Clear()

                                ' Requests for nt security descriptor property.
                                Call objOU.SetOption(DirectoryConstants.AdsOption.ADS_OPTION_SECURITY_MASK, DirectoryConstants.SecurityInformation.ADS_SECURITY_INFO_OWNER Or DirectoryConstants.SecurityInformation.ADS_SECURITY_INFO_GROUP Or DirectoryConstants.SecurityInformation.ADS_SECURITY_INFO_DACL Or DirectoryConstants.SecurityInformation.ADS_SECURITY_INFO_SACL)
                                ' A SetOption failure is discarded. The mask must be set before
                                ' GetInfoEx so the descriptor is read with owner, group, DACL and
                                ' SACL.
                                Call Err.Clear()

                                ' There is no Err.Clear between this call and Get, so the check
                                ' below skips the unit if either call failed.
                                Call objOU.GetInfoEx(New Object() {"ou", "canonicalName", "ntSecurityDescriptor"}, 0)

                                objSD = objOU.Get("ntSecurityDescriptor")

                                ' Make sure security descriptor has been gotten
                                If (Err.Number = 0) Then
                                    Call Err.Clear()
                                    ' The value is reset because a failed Get leaves the variable
                                    ' unassigned. The distinguished name from the enumeration row
                                    ' is used as the fallback.
                                    strObjectName = String.Empty
                                    strObjectName = objOU.Get("canonicalName")

                                    If (Err.Number <> 0) Then
                                        ' Get the entity's Distinguished Name
                                        strObjectName = objOUList("distinguishedName").Value
                                    End If

                                    ' Get the owner information
                                    Call Err.Clear()

                                    ' The value is reset so that a failed Owner read writes an
                                    ' empty owner rather than the previous unit's owner.
                                    strOwner = String.Empty
                                    strOwner = objSD.Owner

                                    ' Get the System ACL from the security descriptor
                                    objSystemACL = objSD.SystemAcl

                                    'check if Create and Delete rights are in this class
                                    bRet = DirectoryUtilities.IsCreateOrDeleteRightPresentInACL(objSystemACL, objHash)

                                    ' objHash is never cleared between units, only after the whole
                                    ' scan.
                                    For Each objAce In objSystemACL
                                        ' Get specific ACE
                                        Call AppendAceSecurityInfo(objAce, lAceCount, objHash)

                                        ' Reset the Error object
                                        Call Err.Clear()

                                        ' The value is reset so that a failed OU read leaves an
                                        ' empty name rather than the previous unit's name.
                                        strOuNameFromGetObject = String.Empty

                                        ' Get the Organizational Unit name from GetObject OU property
                                        strOuNameFromGetObject = objOU.OU

                                        ' Actually write the report
                                        While lAceCount.Count > 0
                                            ' Reset the Error object
                                            Call Err.Clear()

                                            ' Write to the AD permission and inheritance table
                                            objReportRs.AddNew()
                                            objReportRs("Object Name") = strOuNameFromGetObject
                                            objReportRs("Fully qualified domain name of object") = strObjectName

                                            ' For any other object type the column keeps the new
                                            ' row's default.
                                            If _objectType = 4 Then
                                                'Object Type
                                                objReportRs("Object Type") = "Organizational Unit"
                                            End If

                                            objReportRs("DomainName") = _domainName
                                            objReportRs("HostName") = _hostName
                                            objReportRs("Owner") = strOwner
                                            objReportRs("Name") = lAceCount(0).AccountName
                                            objReportRs("Type") = lAceCount(0).ACEType
                                            objReportRs("Permissions") = lAceCount(0).Permission
                                            objReportRs("Inherited") = lAceCount(0).InheritedAce
                                            objReportRs("Apply To") = lAceCount(0).ObjectNameToWhichACEApplies

                                            objReportRs.Update()

                                            ' This check covers every field assignment and the
                                            ' Update. CancelUpdate drops the pending row so the
                                            ' next AddNew starts clean.
                                            If (Err.Number <> 0) Then
                                                Call DirectoryUtilities.WriteToLog(Err.Number, Err.Description, "OrganizationalUnit", GetReportTitle(_reportName))
                                                objReportRs.CancelUpdate()
                                            End If

                                            ' Reset the Error object
                                            Call Err.Clear()
                                            ' The entry is removed even when its write failed, so
                                            ' the list always drains to empty and failed rows are
                                            ' logged, not retried.
                                            Call lAceCount.RemoveAt(0)
                                        End While
                                    Next
                                Else
                                    Call DirectoryUtilities.WriteToLog(Err.Number, Err.Description, "OrganizationalUnit", GetReportTitle(_reportName))
                                End If
                            Else
                                ' Fail to bind to OU object.
                                ' Trace the error in the LogFile
                                Call DirectoryUtilities.SetErrorInfo(_componentName, _hostName, _hostName, _reportName, "Bind to: " & strOUPath, oError(0), oError(1), "OrganizationalUnit", GetReportTitle(_reportName))

                                ' A critical bind error stops the whole scan. Any other bind error
                                ' is logged and the next unit is tried.
                                If DirectoryUtilities.IsCriticalErrorCode(oError(0)) Then
                                    Exit While
                                Else
                                    If Not IsNothing(oError) Then
                                        oError = Nothing
                                    End If
                                End If
                            End If

                            ' Move to the next record in the table
                            Call objOUList.MoveNext()
                        End While
                    End If
                End If

                Call objReportRs.Close()

                If objOUList.state Then
                    Call objOUList.Close()
                End If
            End If

            Call objReportCn.Close()

            If objCn.state Then
                Call objCn.Close()
            End If
        End If

        objHash.Clear()

        ' This repeats the closes above for paths where an earlier Open failed. Checking state
        ' first avoids closing an object twice.
        If objCn.state Then
            Call objCn.Close()
        End If

        If objOUList.state Then
            Call objOUList.Close()
        End If

        If objReportCn.state Then
            Call objReportCn.Close()
        End If

        If objReportRs.state Then
            Call objReportRs.Close()
        End If

        If Not IsNothing(oError) Then
            oError = Nothing
        End If

        lAceCount = Nothing
        objOU = Nothing
        objCn = Nothing
        objOUList = Nothing
        objReportCn = Nothing
        objReportRs = Nothing
    End Sub

#End Region

End Class

End Namespace
