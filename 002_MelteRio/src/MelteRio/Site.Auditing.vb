Option Strict Off
Option Explicit On

Imports MelteRio.ActiveDirectory
Imports MelteRio.ActiveDirectory.AdHelper
Imports System.Windows.Forms

Namespace MelteRio
Partial Public Class Site

    ''' <summary>
    ''' Copies the SACL of every enumerated object of _className on _targetHost into _tableName, one
    ''' report row per audit entry. The user can cancel between objects.
    ''' </summary>
    Private Sub CollectAuditReport(ByRef strEnumDbPath As String, ByRef strReportDbPath As String, ByRef strUserName As String)
        ' From here on, failing statements are skipped rather than raised. Each check below relies
        ' on Err being cleared just before the call it tests.
        On Error Resume Next

        Dim objADAMAdReportRecordSet As Object
        Dim objADAMAdReportCon As Object
        Dim objADAMAdEnumRecordSet As Object
        Dim objADAMAdEnumCon As Object
        Dim objArrayOfACEs As Collections.Generic.Dictionary(Of String, AceCache)
        Dim objACEList As List(Of AceEntry)

        Dim ADAMObjPath As String
        Dim objADAMSystemAcl As Object

        Dim CurrentObjectCanonicalName As String
        Dim strEntry As Object
        Dim objADAMDirectoryEntry As Object
        Dim strObjectName As String
        Dim strSearchADAMPath As String

        Dim strOwner As String
        Dim objSecurityDescriptor As Object

        Dim bPermissionPresent As Boolean
        Dim objLDAPObjectHandle As Object

        objADAMAdEnumCon = CreateObject("ADODB.Connection")
        objADAMAdReportCon = CreateObject("ADODB.Connection")

        objADAMAdEnumRecordSet = Nothing

        objACEList = New List(Of AceEntry)

        objArrayOfACEs = New Collections.Generic.Dictionary(Of String, AceCache)

        objProcessingDlg.SetReportDescription("Collecting '" & GetReportName(_reportName) & "' report for '" & _domainName & "'")
        objProcessingDlg.EnableCancelButton(True)

        'Open report data
        objADAMAdReportCon.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & strReportDbPath)

        If (objADAMAdReportCon.state) Then

            objADAMAdReportRecordSet = CreateObject("ADODB.Recordset")

            ' 1=2 returns no rows. The recordset is opened only to append rows, never to read
            ' existing ones.
            strSearchADAMPath = "Select * from " & _tableName & " where 1=2"

            'Open data recordset for Append
            objADAMAdReportRecordSet.Open(strSearchADAMPath, objADAMAdReportCon, DirectoryConstants.CursorType.adOpenDynamic, DirectoryConstants.LockType.adLockOptimistic)

            If (objADAMAdReportRecordSet.state) Then

                'Open enumeration data
                objADAMAdEnumCon.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & strEnumDbPath)

                If (objADAMAdEnumCon.state) Then

                    objADAMAdEnumRecordSet = CreateObject("ADODB.Recordset")
                    ' Cursor 0 and lock 1 open the enumeration rows forward-only and read-only,
                    ' which is enough for a single pass with MoveNext.
                    objADAMAdEnumRecordSet.Open("Select * from " & "tblADEnum" & " where [" & "HostName" & "] = " & Quotes(_targetHost) & " And [ClassName] = " & Quotes(_className), objADAMAdEnumCon, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockReadOnly)

                    If (objADAMAdEnumRecordSet.state) Then

                        ' Cancel is checked once per enumerated object. Rows already written for
                        ' the current object stay in the report.
                        Do While Not _cancelRequested And Not objADAMAdEnumRecordSet.EOF

                            ' Messages are pumped only when input is waiting, so the cancel button
                            ' can set _cancelRequested without slowing each iteration.
                            If (AdsConstants.GetInputState() <> 0) Then Application.DoEvents()

                            ADAMObjPath = objADAMAdEnumRecordSet("adspath").Value
                            Err.Clear()

                            'Bind to the enumerated object
                            If (ADsOpenObject(ADAMObjPath, strUserName, _password, objLDAPObjectHandle, objADAMDirectoryEntry)) Then

                                objProcessingDlg.SetReportItemDescription("Processing: " & objADAMAdEnumRecordSet("Name").Value)

                                Err.Clear()

                                ' The mask must be set before GetInfoEx so the fetched
                                ' ntSecurityDescriptor includes the SACL as well as owner, group
                                ' and DACL.
                                objLDAPObjectHandle.SetOption(AdsConstants.AdsOption.ADS_OPTION_SECURITY_MASK, AdsConstants.SecurityInformation.ADS_SECURITY_INFO_OWNER Or AdsConstants.SecurityInformation.ADS_SECURITY_INFO_GROUP Or AdsConstants.SecurityInformation.ADS_SECURITY_INFO_DACL Or AdsConstants.SecurityInformation.ADS_SECURITY_INFO_SACL)

                                Err.Clear()
                                objLDAPObjectHandle.GetInfoEx(New Object() {"cn", "canonicalName", "ntSecurityDescriptor"}, 0)

                                'Retrieve the security descriptor
                                objSecurityDescriptor = objLDAPObjectHandle.Get("ntSecurityDescriptor")

                                ' Objects whose descriptor could not be read are skipped and
                                ' produce no rows.
                                If (Err.Number = 0) Then

                                    Err.Clear()

                                    ' Reset first, because a failed Get leaves the variable
                                    ' unchanged. Without the reset, the previous object's value
                                    ' could carry over.
                                    CurrentObjectCanonicalName = String.Empty
                                    CurrentObjectCanonicalName = objLDAPObjectHandle.Get("canonicalName")

                                    ' If canonicalName cannot be read, the distinguishedName from
                                    ' the enumeration row is used instead.
                                    If (Err.Number <> 0) Then
                                        CurrentObjectCanonicalName = objADAMAdEnumRecordSet("distinguishedName").Value
                                    End If

                                    ' Reset so a failed Owner read writes an empty owner, not the
                                    ' previous object's owner.
                                    strOwner = String.Empty
                                    strOwner = objSecurityDescriptor.Owner

                                    'Retrieve SACL
                                    objADAMSystemAcl = objSecurityDescriptor.SystemAcl

                                    'Determine if Create or Delete right present in a SACL Record
                                    bPermissionPresent = IsCreateOrDeleteRightPresentInACL(objADAMSystemAcl, objArrayOfACEs)

                                    ' An object with an empty SACL writes no rows.
                                    ' CollectAceDetails may add several entries per ACE, and all
                                    ' of them are drained below.
                                    For Each strEntry In objADAMSystemAcl

                                        CollectAceDetails(strEntry, objACEList, objArrayOfACEs)

                                        strObjectName = String.Empty
                                        strObjectName = Trim(objLDAPObjectHandle.Get("cn"))

                                        ' Falls back to the ADSI object name when cn is empty.
                                        If (ISEmpty(strObjectName)) Then
                                            Err.Clear()
                                            strObjectName = objLDAPObjectHandle.name
                                        End If

                                        ' Every entry is removed even when its row fails, so the
                                        ' list is empty before the next ACE is collected.
                                        While (objACEList.Count > 0)
                                            Err.Clear()

                                            objADAMAdReportRecordSet.AddNew()

                                            objADAMAdReportRecordSet("Object Name") = strObjectName
                                            objADAMAdReportRecordSet("Fully qualified domain name of object") = CurrentObjectCanonicalName

                                            ' Only object type 4 gets the "Site" label. Every
                                            ' other type gets the target host columns instead.
                                            If (_objectType = 4) Then
                                                objADAMAdReportRecordSet("Object Type") = "Site"
                                            End If

                                            objADAMAdReportRecordSet("DomainName") = _domainName
                                            objADAMAdReportRecordSet("HostName") = _hostName

                                            If (_objectType <> 4) Then
                                                objADAMAdReportRecordSet("TargetHostName") = _targetHost
                                                objADAMAdReportRecordSet("Domain Name") = _domainName
                                            End If

                                            objADAMAdReportRecordSet("Owner") = strOwner
                                            objADAMAdReportRecordSet("Name") = objACEList.Item(0).AccountName
                                            objADAMAdReportRecordSet("Type") = objACEList.Item(0).ACEType
                                            objADAMAdReportRecordSet("Permissions") = objACEList.Item(0).Permission
                                            objADAMAdReportRecordSet("Inherited") = objACEList.Item(0).InheritedAce
                                            objADAMAdReportRecordSet("Apply To") = objACEList.Item(0).ObjectNameToWhichACEApplies

                                            objADAMAdReportRecordSet.Update()

                                            ' A failed row is logged and its pending edit
                                            ' cancelled, so the next AddNew starts clean.
                                            If (Err.Number <> 0) Then
                                                WriteToLog(Err.Number, Err.Description, "Site", GetReportName(_reportName))
                                                objADAMAdReportRecordSet.CancelUpdate()
                                            End If

                                            Err.Clear()

                                            objACEList.RemoveAt(0)

                                        End While

                                    Next
                                End If

                            Else

                                SetErrorInfo(_errorSource, _hostName, _targetHost, _reportName, "Bind to: " & ADAMObjPath, objADAMDirectoryEntry(0), objADAMDirectoryEntry(1), "Site", GetReportName(_reportName))

                                ' A critical bind error ends the whole enumeration. Any other bind
                                ' failure is recorded and the loop moves on to the next row.
                                If (IsCriticalErrorCode(objADAMDirectoryEntry(0))) Then
                                    Exit Do
                                Else
                                    If (Not (IsNothing(objADAMDirectoryEntry))) Then
                                        objADAMDirectoryEntry = Nothing
                                    End If
                                End If

                            End If

                            ' Reached after both a successful bind and a non-critical bind
                            ' failure.
                            objADAMAdEnumRecordSet.MoveNext()

                        Loop

                    End If

                End If

                objADAMAdReportRecordSet.Close()
                If (objADAMAdEnumRecordSet.state) Then objADAMAdEnumRecordSet.Close()

            End If

            objADAMAdReportCon.Close()
            If (objADAMAdEnumCon.state) Then objADAMAdEnumCon.Close()

        End If

        objArrayOfACEs.Clear()

        ' Second close pass for paths where an earlier open failed. A state check on an object
        ' that was never created is skipped by Resume Next.
        If objADAMAdEnumCon.state Then objADAMAdEnumCon.Close()
        If objADAMAdEnumRecordSet.state Then objADAMAdEnumRecordSet.Close()
        If objADAMAdReportCon.state Then objADAMAdReportCon.Close()
        If objADAMAdReportRecordSet.state Then objADAMAdReportRecordSet.Close()

        If (Not (IsNothing(objADAMDirectoryEntry))) Then
            objADAMDirectoryEntry = Nothing
        End If

        objACEList = Nothing
        objLDAPObjectHandle = Nothing
        objADAMAdEnumCon = Nothing
        objADAMAdEnumRecordSet = Nothing
        objADAMAdReportCon = Nothing
        objADAMAdReportRecordSet = Nothing

    End Sub

End Class
End Namespace
