' Produces a per-ACE permissions report for computer accounts by reading this host's and class's
' rows from tblADEnum in the TargetFile Jet database. It binds to each row's ADsPath with the
' given user name and `_password`, then reads the object's security descriptor. Each DACL entry is
' passed to `CollectAceSecurityInfo`, which fills a shared list, and that list is written out as
' rows of `_tableName` in the ReportFile database. Errors are handled inline with `On Error Resume
' Next`, and the loop ends early when `_cancelRequested` is set or a bind fails with a critical
' error code.
Imports MelteRio.ActiveDirectory

Namespace MelteRio
Partial Public Class ComputerAccount

    Private Sub ExportAclReport(ByRef TargetFile As String, ByRef ReportFile As String, ByRef UserName As String)

        ' A failing statement is skipped rather than thrown, so `Err.Number` is the only failure
        ' signal; each `Err.Clear` below resets it so a check sees only the call just before it.
        On Error Resume Next

        Dim objAce As Object
        Dim ObjectArrayToBeUsed As Object
        Dim objSec As Object
        Dim bIsCriticalPermissionPresentBeforeHardening As Boolean
        Dim m_RightsNeedsToBeReplacedDictionary As Dictionary(Of String, AceCache)
        Dim AcesAsCollection As List(Of AceEntry)
        Dim objAD As Object
        Dim m_adoErrCn As Object
        Dim objObject As Object = Nothing
        Dim objRSet As Object
        Dim m_adoRSetErrLog As Object
        Dim strADSPath As String
        Dim strDistinguishedName As String
        Dim strObjName As String
        Dim strOwner As String
        Dim ObjConStr As String
        Dim MyErrInfo As Object = Nothing

        objAD = Nothing
        objRSet = Nothing
        m_adoErrCn = Nothing
        m_adoRSetErrLog = Nothing

        objAD = CreateObject("ADODB.Connection")
        m_adoErrCn = CreateObject("ADODB.Connection")

        AcesAsCollection = New List(Of AceEntry)
        m_RightsNeedsToBeReplacedDictionary = New Dictionary(Of String, AceCache)

        objProcessingDlg.SetReportDescription("Collecting '" & GetReportTitle(_reportName) & "' report for '" & _domainName & "'")
        objProcessingDlg.EnableCancelButton(True)

        ' If this open fails, `state` stays 0 and the whole body is skipped, leaving only the
        ' cleanup at the end.
        m_adoErrCn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & ReportFile)

        If CBool(m_adoErrCn.state) Then
            m_adoRSetErrLog = CreateObject("ADODB.Recordset")

            ' The condition 1=2 matches no rows, so the recordset holds only the table's columns
            ' and serves purely as a target for `AddNew`.
            ObjConStr = "Select * from " & _tableName & " where 1=2"

            ' ADO cursor type 2 (dynamic) and lock type 3 (optimistic) make the recordset
            ' updatable for appending rows.
            m_adoRSetErrLog.Open(ObjConStr, m_adoErrCn, 2, 3)

            If CBool(m_adoRSetErrLog.state) Then

                'get all clients
                objAD.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & TargetFile)

                If CBool(objAD.state) Then

                    objRSet = CreateObject("ADODB.Recordset")
                    ' Cursor type 0 and lock type 1 give a forward-only, read-only pass over the
                    ' enumerated accounts, which matches the single `MoveNext` walk below.
                    objRSet.Open("Select * from tblADEnum where [HostName] = " & AdHelper.Quotes(_hostName) & " And [ClassName] = " & AdHelper.Quotes(_className), objAD, 0, 1)

                    If CBool(objRSet.state) Then

                        Do While Not _cancelRequested And Not objRSet.EOF

                            ' UI messages are pumped only when input is pending, so the cancel
                            ' button enabled above can be handled between rows without slowing
                            ' every iteration.
                            If AdsConstants.GetInputState() <> 0 Then
                                System.Windows.Forms.Application.DoEvents()
                            End If

                            strADSPath = CStr(objRSet("adspath").Value)

                            Err.Clear()

                            If AdHelper.ADsOpenObject(strADSPath, UserName, _password, objObject, MyErrInfo) = True Then 'Only if we successfuly bound to computer object

                                'first get the object Computer Name
                                objProcessingDlg.SetReportItemDescription("Processing: " & objRSet("Name").Value)

                                Err.Clear()

                                ' This loads the three attributes into the object's property cache
                                ' in one call before the individual `Get` calls below.
                                objObject.GetInfoEx(New Object() {"cn", "canonicalName", "ntSecurityDescriptor"}, 0)

                                Err.Clear()

                                objSec = objObject.Get("ntSecurityDescriptor")

                                ' A computer whose security descriptor could not be read produces
                                ' no report rows at all.
                                If Err.Number = 0 Then

                                    'get computer other properties from active directory
                                    Err.Clear()
                                    strDistinguishedName = String.Empty
                                    strDistinguishedName = CStr(objObject.Get("canonicalName"))

                                    ' If `canonicalName` could not be read, the value falls back
                                    ' to the `distinguishedName` column of the enumeration row.
                                    If Err.Number <> 0 Then
                                        strDistinguishedName = CStr(objRSet("distinguishedName").Value)
                                    End If

                                    strOwner = String.Empty
                                    strOwner = CStr(objSec.Owner)

                                    ' FIRST check if Create Security Rights are present
                                    ObjectArrayToBeUsed = objSec.DiscretionaryAcl

                                    '1. CHECK IF Create/Delete Security Permissions are present
                                    bIsCriticalPermissionPresentBeforeHardening = AdHelper.IsCreateOrDeleteRightPresentInACL(ObjectArrayToBeUsed, m_RightsNeedsToBeReplacedDictionary)

                                    ' Each ACE is handed to `CollectAceSecurityInfo` together with
                                    ' the dictionary already passed to
                                    ' `IsCreateOrDeleteRightPresentInACL`; any entries it adds to
                                    ' `AcesAsCollection` are written out before the next ACE.
                                    For Each objAce In ObjectArrayToBeUsed

                                        CollectAceSecurityInfo(objAce, AcesAsCollection, m_RightsNeedsToBeReplacedDictionary)

                                        Err.Clear()

                                        ' Clearing the name first means a failed `Get` leaves it
                                        ' empty, which triggers the fallback to the object's
                                        ' `name` property.
                                        strObjName = String.Empty
                                        strObjName = objObject.Get("cn")

                                        If AdHelper.ISEmpty(strObjName) = True Then
                                            Err.Clear()
                                            strObjName = objObject.name
                                        End If

                                        ' The list is drained from the front, one report row per
                                        ' entry, so it is empty again before the next ACE is
                                        ' collected and no entry is written twice.
                                        Do While AcesAsCollection.Count > 0

                                            Err.Clear()
                                            m_adoRSetErrLog.AddNew()

                                            m_adoRSetErrLog("Object Name") = strObjName
                                            m_adoRSetErrLog("Fully qualified domain name of object") = strDistinguishedName

                                            ' For any other `_objectType`, the Object Type column
                                            ' is left unset.
                                            If _objectType = 4 Then
                                                m_adoRSetErrLog("Object Type") = "Computer"
                                            End If


                                            m_adoRSetErrLog("DomainName") = _domainName
                                            m_adoRSetErrLog("HostName") = _hostName
                                            m_adoRSetErrLog("Owner") = strOwner
                                            m_adoRSetErrLog("Name") = AcesAsCollection(0).AccountName
                                            m_adoRSetErrLog("Type") = AcesAsCollection(0).ACEType
                                            m_adoRSetErrLog("Permissions") = AcesAsCollection(0).Permission
                                            m_adoRSetErrLog("Inherited") = AcesAsCollection(0).InheritedAce
                                            m_adoRSetErrLog("Inherited") = AcesAsCollection(0).InheritedAce
                                            m_adoRSetErrLog("Apply To") = AcesAsCollection(0).ObjectNameToWhichACEApplies

                                            m_adoRSetErrLog.Update()

                                            ' A failed `Update` is logged, and `CancelUpdate`
                                            ' discards the pending new row before the entry is
                                            ' dropped.
                                            If Err.Number <> 0 Then
                                                AdHelper.WriteToLog(Err.Number, Err.Description, "ComputerAccount", GetReportTitle(_reportName))
                                                m_adoRSetErrLog.CancelUpdate()
                                            End If

                                            Err.Clear()

                                            ' Removing the written entry is what shrinks the list
                                            ' and ends the loop, including when the row failed.
                                            AcesAsCollection.RemoveAt(0)

                                        Loop

                                    Next 'For Each objACE In ObjectArrayToBeUsed

                                End If

                            Else

                                ' Element 0 of `MyErrInfo` holds the error number and element 1
                                ' the description returned by the failed bind.
                                AdHelper.SetErrorInfo(_errorSource, _hostName, _hostName, _reportName, "Bind to: " & strADSPath, CInt(MyErrInfo(0)), CStr(MyErrInfo(1)), "ComputerAccount", GetReportTitle(_reportName))

                                ' A critical code stops processing of all remaining computers, not
                                ' just this one.
                                If AdHelper.IsCriticalErrorCode(MyErrInfo(0)) = True Then
                                    Exit Do
                                End If

                                ' `MyErrInfo` is reset so the next bind does not start with this
                                ' row's error details.
                                If Not IsNothing(MyErrInfo) Then
                                    MyErrInfo = Nothing
                                End If

                            End If

                            ' The cursor advances on both the bound and the failed-bind paths.
                            objRSet.MoveNext()

                        Loop

                    End If

                End If

                m_adoRSetErrLog.Close()

                If CBool(objRSet.state) Then
                    objRSet.Close()
                End If

            End If

            m_adoErrCn.Close()

            If CBool(objAD.state) Then
                objAD.Close()
            End If

        End If

        ' The dictionary was shared by the two helpers across every computer, so it is emptied
        ' once here, after all rows are done.
        m_RightsNeedsToBeReplacedDictionary.Clear()

        'Dispose
        If CBool(objAD.state) Then
            ' These checks repeat the earlier closes but test `state` first, so a connection or
            ' recordset already closed above is not closed again.
            objAD.Close()
        End If

        If CBool(objRSet.state) Then
            objRSet.Close()
        End If

        If CBool(m_adoErrCn.state) Then
            m_adoErrCn.Close()
        End If

        If CBool(m_adoRSetErrLog.state) Then
            m_adoRSetErrLog.Close()
        End If

        If Not IsNothing(MyErrInfo) Then
            MyErrInfo = Nothing
        End If

        ' References are dropped so the ADO and ADSI COM objects can be released.
        AcesAsCollection = Nothing
        objObject = Nothing
        objAD = Nothing
        objRSet = Nothing
        m_adoErrCn = Nothing
        m_adoRSetErrLog = Nothing

    End Sub

End Class
End Namespace
