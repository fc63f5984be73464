' Builds a report table that lists, for each directory object in the enumeration table matching
' the configured host and class, one row per group in its memberOf attribute. ExportGroupMemberOf
' reads the tblADEnum rows from the source Jet database and binds to each object through its
' adspath. It reads the object's name, GUID, SID, readable name and FQDN, then resolves each
' memberOf DN through DirectoryUtilities helpers and appends a row to _tableName in the output
' database. It uses class state set elsewhere: _tableName, _hostName, _className, _domainName,
' _password, _reportName, _cancelRequested and objProcessingDlg. Errors are not raised as
' exceptions; each risky call is followed by an Err.Number check or Err.Clear.
Imports System
Imports System.Runtime.InteropServices.Marshal
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports System.DirectoryServices.AccountManagement
Imports System.DirectoryServices
Imports ActiveDirectory

Imports MelteRio

Namespace MelteRio
Partial Public Class ForeignSecurityPrincipal
#Region "private class data"

    'parameters/properties

#End Region

#Region "Private ExportGroupMemberOf(ByRef mSourceDatabase As String, ByRef mGroupSourceDatabase As String, ByRef mDestinationMDBPath As String, ByRef pUserName As String)"
    Private Sub ExportGroupMemberOf(ByRef mSourceDatabase As String, ByRef mGroupSourceDatabase As String, ByRef mDestinationMDBPath As String, ByRef pUserName As String)
        ' Every failing statement below falls through to the next one, so the Err.Clear calls
        ' before risky calls and the Err.Number checks after them are what detect individual
        ' failures.
        On Error Resume Next

        Dim amEnumObject As Object
        Dim pMemberOfList As Object
        Dim objMember As Object

        'Database Connections
        Dim objReportConnection As Object
        Dim objEnumConnection As Object
        'RecordSets
        Dim objReportRS As Object
        Dim oRs As Object
        Dim pAdsPath As String
        Dim pName As String
        Dim pObjectGUID() As Byte
        Dim strObjectGUID As String
        Dim pObjectSID() As Byte
        Dim strObjectSID As String
        Dim pReadableName As String
        Dim pMemberofCN As String
        Dim pMemberOfDisplayName As String
        Dim pMemberOfGUID As String
        Dim pMemberOfFQDN As String
        Dim pMemberOfSID As String
        Dim pFSPObjectFQDN As String
        Dim pMemberOfGroup As String
        Dim lngErrNum As Integer
        Dim amRC As Object
        Dim pLDAPClassName As String
        Dim pNTAccountName As String
        Dim mstrReportDescription As String
        Dim mstrReportSQL As String
        Dim pForeignSourceDomainName As String
        Dim pForeignSourceHName As String

        pMemberOfList = Nothing
        amRC = Nothing
        objEnumConnection = Nothing
        oRs = Nothing
        objReportConnection = Nothing
        objReportRS = Nothing

        'Setup Connections and RecordSets inside Output MDB
        objReportConnection = CreateObject("ADODB.Connection")
        ' Two separate Jet connections are used: the report connection writes to the output
        ' database and the enumeration connection reads the source database.
        objEnumConnection = CreateObject("ADODB.Connection")

        'Report Description
        mstrReportDescription = "Collecting '" & GetReportTitle(_reportName) & "' report for '" & _domainName & "'"
        objProcessingDlg.SetReportDescription(mstrReportDescription)
        'enable cancel button
        objProcessingDlg.EnableCancelButton(True)

        'Open objReportConnection Connection to Output.mdb
        objReportConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & mDestinationMDBPath)

        ' ADO's State is nonzero once the connection is open, so any open state counts as True
        ' here.
        If (objReportConnection.state) Then

            'create ADODB recordset object
            objReportRS = CreateObject("ADODB.Recordset")

            ' The condition 1=2 matches no rows, so the recordset carries the table's columns and
            ' is used only to append new rows with AddNew.
            mstrReportSQL = "Select * from " & _tableName & " where 1=2"

            ' ADO constants 0 and 2 are a forward-only cursor with pessimistic locking, which
            ' allows writes through AddNew and Update.
            objReportRS.Open(mstrReportSQL, objReportConnection, 0, 2)

            If (objReportRS.state) Then

                'Open connection for oRs
                objEnumConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & mSourceDatabase)

                'if objEnumConnection openned
                If (objEnumConnection.state) Then

                    'create ADODB recordset object
                    oRs = CreateObject("ADODB.Recordset")

                    'now loop thru recordset
                    'Open recordset for oRs
                    oRs.Open("Select * from tblADEnum where [HostName] = " & DirectoryUtilities.Quotes(_hostName) & " And [ClassName] = " & DirectoryUtilities.Quotes(_className), objEnumConnection, 0, 1)

                    ' The enumeration rows are opened forward-only (0) and read-only (1) because
                    ' they are only read, and MoveNext is the only navigation used.
                    If (oRs.state) Then

                        ' The loop ends at EOF, when a critical bind error exits it, or when
                        ' _cancelRequested is set.
                        While (Not _cancelRequested) And (Not oRs.EOF)

                            ' Messages are pumped only when input is pending, so the dialog and
                            ' its cancel button stay responsive without calling DoEvents on every
                            ' row.
                            If (DirectoryConstants.GetInputState() <> 0) Then
                                Call System.Windows.Forms.Application.DoEvents()
                            End If

                            'process entries
                            'first must bind to object
                            pAdsPath = oRs("adspath").Value
                            ' Cleared so that an error left over from the previous row cannot be
                            ' mistaken for a failure of this bind.
                            Err.Clear()
                            ' On success the bound object is returned in amEnumObject. On failure
                            ' amRC holds an error code at index 0 and text at index 1, which the
                            ' Else branch uses.
                            If DirectoryUtilities.ADsOpenObject(pAdsPath, pUserName, _password, amEnumObject, amRC) Then

                                'Processing-Report Description
                                objProcessingDlg.SetReportItemDescription("Processing: " & oRs("Name").Value)
                                Err.Clear()

                                'To Speedup with GetInfoEx
                                'extension name - [Objectclass] - property value
                                'extension name - User properties listed at [http://msdn.microsoft.com/en-us/library/ms675090.aspx]
                                amEnumObject.GetInfoEx(New Object() {"cn", "objectGUID", "objectSID", "canonicalName", "memberOf", "msds-PrincipalName"}, 0)

                                Err.Clear()
                                pName = String.Empty
                                'gather properties
                                pName = Trim(amEnumObject.Get("cn"))

                                ' If cn is missing or blank, the object's ADSI name is used, so
                                ' the Object Name column still gets a value.
                                If DirectoryUtilities.ISEmpty(pName) Then
                                    Err.Clear()
                                    pName = amEnumObject.name
                                End If

                                'gather properties
                                Err.Clear()
                                strObjectGUID = String.Empty
                                pObjectGUID = amEnumObject.Get("objectGUID")
                                ' Get fails when the attribute is absent. In that case the string
                                ' stays empty and an empty GUID is written to the report.
                                If Err.Number = 0 Then
                                    Call DirectoryUtilities.GetStringGUID(pObjectGUID, strObjectGUID)

                                    If Not IsNothing(pObjectGUID) Then
                                        pObjectGUID = Nothing
                                    End If
                                End If

                                Err.Clear()
                                strObjectSID = String.Empty
                                pObjectSID = amEnumObject.Get("objectSID")
                                If Err.Number = 0 Then
                                    Call DirectoryUtilities.GetStringSID(pObjectSID, strObjectSID)

                                    If Not IsNothing(pObjectSID) Then
                                        pObjectSID = Nothing
                                    End If
                                End If

                                ' The SID is read again here because the array was released after
                                ' it was converted to a string above.
                                Err.Clear()
                                pForeignSourceDomainName = String.Empty
                                pForeignSourceHName = String.Empty
                                pReadableName = String.Empty
                                pObjectSID = amEnumObject.Get("objectSID")
                                ' When the SID resolves, its first output becomes the readable
                                ' name. If it does not resolve, msds-PrincipalName is used
                                ' instead.
                                If DirectoryUtilities.ConvertSIDToAccountName(pObjectSID, pForeignSourceDomainName, pForeignSourceHName) Then
                                    pReadableName = pForeignSourceDomainName
                                    pNTAccountName = pForeignSourceHName
                                Else
                                    pReadableName = Trim((amEnumObject.Get("msds-PrincipalName")))
                                End If

                                'AdsPath
                                Err.Clear()
                                pFSPObjectFQDN = String.Empty
                                pFSPObjectFQDN = oRs("distinguishedName").Value
                                ' The distinguishedName column of the enumeration row is
                                ' preferred. If reading that field raises an error, the object's
                                ' canonicalName from the directory is used.
                                If Err.Number <> 0 Then
                                    pFSPObjectFQDN = amEnumObject.Get("canonicalName")
                                End If

                                ' Reset for each object, so that an object with no groups does not
                                ' inherit the previous object's membership values in the single
                                ' row written by the Else branch.
                                Err.Clear()
                                pMemberofCN = String.Empty
                                pMemberOfDisplayName = String.Empty
                                pMemberOfGUID = String.Empty
                                pMemberOfSID = String.Empty
                                pMemberOfFQDN = String.Empty

                                ' GetEx returns the memberOf DNs as an array. If memberOf is empty
                                ' or absent the call sets Err, and one row is written with blank
                                ' membership columns. For example, an object in three groups gives
                                ' three rows, and an object in none gives one row.
                                pMemberOfList = amEnumObject.GetEx("memberOf")
                                If Err.Number = 0 Then

                                    'spin through the enum object and retrieve members of
                                    For Each objMember In pMemberOfList
                                        ' Reset for each group, so that a failed attribute lookup
                                        ' leaves blanks rather than the previous group's GUID, SID
                                        ' or FQDN.
                                        pMemberOfGUID = String.Empty
                                        pMemberOfSID = String.Empty
                                        pMemberOfFQDN = String.Empty

                                        'gather properties
                                        pMemberofCN = objMember
                                        ' The DN is kept in pMemberofCN as the lookup key, and the
                                        ' Member Of column receives the display name resolved
                                        ' through _hostName.
                                        pMemberOfDisplayName = DirectoryUtilities.GetDisplayNameofDN(_hostName, pUserName, _password, pMemberofCN)

                                        'use GetObjectAttributesEx sub
                                        Call DirectoryUtilities.GetObjectAttributesEx(pMemberofCN, _hostName, _userName, _password, pLDAPClassName, pMemberOfGroup, pMemberOfGUID, pMemberOfSID, pMemberOfFQDN, lngErrNum, amRC, "", "", "")

                                        ' The lookup error is logged and amRC is cleared, so the
                                        ' next group's check does not log the same error again.
                                        If Not IsNothing(amRC) Then
                                            Call DirectoryUtilities.WriteToLog(amRC(0), amRC(1), "ForeignSecurityPrincipal", "GetObjectAttributesEx call - GetGroupMemberOfProp")
                                            amRC = Nothing
                                        End If

                                        Err.Clear()
                                        ' Each field is set on the pending new row, and Update
                                        ' then commits it to the output table.
                                        objReportRS.AddNew()

                                        objReportRS("DomainName") = _domainName
                                        objReportRS("HostName") = _hostName
                                        objReportRS("Object Name") = pName
                                        objReportRS("Readable Name") = pReadableName

                                        objReportRS("Object GUID") = strObjectGUID
                                        objReportRS("Object SID") = strObjectSID
                                        objReportRS("Fully qualified domain name of object") = pFSPObjectFQDN

                                        objReportRS("Member Of") = pMemberOfDisplayName
                                        objReportRS("Membership group GUID") = pMemberOfGUID
                                        objReportRS("Membership group SID") = pMemberOfSID
                                        objReportRS("Membership group FQDN") = pMemberOfFQDN

                                        objReportRS.Update()
                                        ' If Update fails, the error is logged and CancelUpdate
                                        ' discards the pending row, so the next AddNew starts from
                                        ' a clean state.
                                        If Err.Number <> 0 Then
                                            Call DirectoryUtilities.WriteToLog(Err.Number, Err.Description, "ForeignSecurityPrincipal", GetReportTitle(_reportName))
                                            objReportRS.CancelUpdate()
                                        End If
                                        Err.Clear()
                                    Next

                                Else
                                    ' Here pMemberofCN and the group GUID, SID and FQDN are still
                                    ' the empty values set above, so only the object's own columns
                                    ' are filled.
                                    Err.Clear()
                                    objReportRS.AddNew()

                                    objReportRS("DomainName") = _domainName
                                    objReportRS("HostName") = _hostName
                                    objReportRS("Object Name") = pName
                                    objReportRS("Readable Name") = pReadableName

                                    objReportRS("Object GUID") = strObjectGUID
                                    objReportRS("Object SID") = strObjectSID
                                    objReportRS("Fully qualified domain name of object") = pFSPObjectFQDN

                                    objReportRS("Member Of") = pMemberofCN
                                    objReportRS("Membership group GUID") = pMemberOfGUID
                                    objReportRS("Membership group SID") = pMemberOfSID
                                    objReportRS("Membership group FQDN") = pMemberOfFQDN

                                    objReportRS.Update()
                                    If Err.Number <> 0 Then
                                        Call DirectoryUtilities.WriteToLog(Err.Number, Err.Description, "ForeignSecurityPrincipal", GetReportTitle(_reportName))
                                        objReportRS.CancelUpdate()
                                    End If
                                    Err.Clear()
                                End If

                                ' The memberOf array is released before moving to the next
                                ' enumeration row.
                                If Not IsNothing(pMemberOfList) Then
                                    pMemberOfList = Nothing
                                End If

                            Else
                                ' The bind failure is recorded with the adspath and amRC's code
                                ' and text, and the row is skipped.
                                Call DirectoryUtilities.SetErrorInfo(_errorSource, _hostName, _hostName, _reportName, ("Bind to: " & pAdsPath), amRC(0), amRC(1), "ForeignSecurityPrincipal", GetReportTitle(_reportName))

                                ' A critical error code stops processing the remaining rows. Any
                                ' other bind failure moves on to the next row.
                                If DirectoryUtilities.IsCriticalErrorCode(amRC(0)) Then
                                    Exit While
                                End If
                                If Not IsNothing(amRC) Then
                                    amRC = Nothing
                                End If
                            End If

                            ' The loop advances whether or not the bind succeeded, so a single
                            ' failing object does not stall it.
                            oRs.MoveNext()

                        End While

                    End If

                End If

                'cleanup
                objReportRS.Close()

                ' The enumeration recordset is closed only if it reached the open state.
                If (oRs.state) Then
                    oRs.Close()
                End If

            End If

            objReportConnection.Close()

            If (objEnumConnection.state) Then
                objEnumConnection.Close()
            End If

        End If

        ' This second round of closes covers paths where an earlier open failed and the inner
        ' cleanup was skipped. The State checks keep Close from being called on objects that are
        ' not open.
        If (objEnumConnection.state) Then
            objEnumConnection.Close()
        End If

        If (oRs.state) Then
            oRs.Close()
        End If

        If (objReportConnection.state) Then
            objReportConnection.Close()
        End If

        If (objReportRS.state) Then
            objReportRS.Close()
        End If

        'release variables
        If Not IsNothing(pMemberOfList) Then
            pMemberOfList = Nothing
        End If

        If Not IsNothing(amRC) Then
            amRC = Nothing
        End If

        If Not IsNothing(pObjectGUID) Then
            pObjectGUID = Nothing
        End If

        If Not IsNothing(pObjectSID) Then
            pObjectSID = Nothing
        End If

        ' Setting the COM object references to Nothing releases the bound directory object and the
        ' ADO objects before the method returns.
        amEnumObject = Nothing
        objEnumConnection = Nothing
        oRs = Nothing
        objReportConnection = Nothing
        objReportRS = Nothing
        Exit Sub
errexit:
        MsgBox(Err.Description, MsgBoxStyle.OkOnly, "GetGroupMemberOfProp - Error")
        Resume Next
    End Sub
#End Region

End Class
End Namespace
