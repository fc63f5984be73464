' Collects the members of directory groups into a report table. GetGroupMembers reads group rows
' for the target host and class from the enumeration database and binds to each group. It reads
' the group's naming and identity attributes and passes them to EnumerateGroupMembers, which works
' with the shared _memberCache and _groupDistinguishedNames. SaveGroupMembers then writes the
' cache into an empty recordset over the report table, and the cache is emptied before the next
' group. GetObjectAttributes and ReadMemberAttribute each bind to one object, return its class,
' name and primary group token or its raw member list, and return False when they fail.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports ActiveDirectory

Namespace MelteRio
Partial Public Class Group

    Private Sub GetGroupMembers(ByRef sEnumDbPath As String, ByRef sReportDbPath As String, ByRef sUserName As String)
        ' Every failing statement is skipped. Err.Clear before each attribute read makes the
        ' following Err.Number test reflect only that read, and the closing calls below can run on
        ' objects that never opened.
        On Error Resume Next
        Dim objADGroup As Object = Nothing
        Dim objADOEnumRecordSet As Object
        Dim objADOConn As Object
        Dim objADORecordSet As Object
        Dim objADOReportConn As Object
        Dim sADsPath As String
        Dim sSearchBasePath As String
        Dim baObjectGUID() As Byte
        Dim baObjectSID() As Byte
        Dim sCName As String
        Dim sCN As String
        Dim sGUIDString As String
        Dim sSIDString As String
        Dim sDN As String
        Dim varErrorInfo As Object = Nothing
        Dim nsFileADs As Object = Nothing

        objADOConn = Nothing
        objADOEnumRecordSet = Nothing
        objADOReportConn = Nothing
        objADORecordSet = Nothing

        ' The search base comes from the domain's defaultNamingContext. A failure here is only
        ' logged, and the group loop still runs with whatever path was returned.
        sSearchBasePath = DirectoryUtilities.PrepareAdsPath(_targetHost, sUserName, _password, "defaultNamingContext", String.Empty, DirectoryConstants.MonikerType2.MonikerTypeLDAP, varErrorInfo)

        If Not IsNothing(varErrorInfo) Then
            DirectoryUtilities.WriteToLog(varErrorInfo(0), varErrorInfo(1), "Group", "GetGroupMembers-PrepareAdsPath")
            varErrorInfo = Nothing
        End If

        ' A new cache is created for each call. It is filled for one group at a time and emptied
        ' after that group is saved.
        _memberCache = New MemberInfoStore

        objADOConn = CreateObject("ADODB.Connection")
        objADOReportConn = CreateObject("ADODB.Connection")

        objProcessingDlg.SetReportDescription("Collecting '" & GetReportName(_reportName) & "' report for '" & _domainName & "'")
        objProcessingDlg.EnableCancelButton(True)

        'Open connection to the CSV for reading
        objADOReportConn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & sReportDbPath)

        ' A non-zero ADO State means the connection opened, so nothing is read or written when the
        ' report database cannot be opened.
        If objADOReportConn.state Then
            objADORecordSet = CreateObject("ADODB.Recordset")

            ' The condition 1=2 matches no rows. This opens the report table as an empty recordset
            ' over its columns, which SaveGroupMembers receives as its write target.
            Dim sSQL As String = "Select * from " & _tableName & " where 1=2"
            objADORecordSet.Open(sSQL, objADOReportConn, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockPessimistic)

            If objADORecordSet.state Then

                ' open connection
                objADOConn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & sEnumDbPath)
                If objADOConn.state Then

                    'create recordset
                    objADOEnumRecordSet = CreateObject("ADODB.Recordset")

                    ' Only enumeration rows whose HostName and ClassName match this instance are
                    ' read, once each, in forward order.
                    objADOEnumRecordSet.Open("Select * from tblADEnum where [HostName] = " & DirectoryUtilities.Quotes(_targetHost) & " And [ClassName] = " & DirectoryUtilities.Quotes(_className), objADOConn, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockReadOnly)

                    'Read each record 
                    If objADOEnumRecordSet.state Then
                        ' Cancel is checked once per group, so a request takes effect only after
                        ' the current group has been processed and saved.
                        While (Not _cancelRequested And Not objADOEnumRecordSet.EOF)
                            ' DoEvents runs only when input is waiting, so the dialog and its
                            ' cancel button stay responsive without pumping messages on every row.
                            If DirectoryConstants.GetInputState() <> 0 Then Application.DoEvents()

                            sADsPath = objADOEnumRecordSet("adspath").Value

                            Err.Clear()

                            If DirectoryUtilities.ADsOpenObject(sADsPath, sUserName, _password, objADGroup, varErrorInfo) Then

                                objProcessingDlg.SetReportItemDescription("Processing: " & objADOEnumRecordSet("Name").Value)

                                Err.Clear()

                                ' All five attributes are loaded into the ADSI property cache in
                                ' one request before the Get calls below.
                                objADGroup.GetInfoEx(New Object() {"cn", "objectGUID", "objectSID", "canonicalName", "member"}, 0)

                                Err.Clear()

                                sCN = String.Empty

                                ' The cn is trimmed. If it comes back empty, the object's name
                                ' property is used instead.
                                sCN = Trim(objADGroup.Get("cn"))
                                If DirectoryUtilities.ISEmpty(sCN) Then
                                    Err.Clear()
                                    sCN = objADGroup.name
                                End If

                                Err.Clear()
                                sGUIDString = String.Empty
                                baObjectGUID = objADGroup.Get("objectGUID")
                                ' GUID conversion happens only when the Get raised no error.
                                ' Otherwise the string stays empty, and the same rule applies to
                                ' the SID below.
                                If Err.Number = 0 Then
                                    DirectoryUtilities.GetStringGUID(baObjectGUID, sGUIDString)
                                    If Not IsNothing(baObjectGUID) Then baObjectGUID = Nothing
                                End If

                                Err.Clear()
                                sSIDString = String.Empty
                                baObjectSID = objADGroup.Get("objectSID")
                                If Err.Number = 0 Then
                                    DirectoryUtilities.GetStringSID(baObjectSID, sSIDString)
                                    If Not IsNothing(baObjectSID) Then baObjectSID = Nothing
                                End If

                                Err.Clear()
                                sDN = String.Empty
                                ' The distinguished name is taken from the enumeration row, not
                                ' from the bound directory object.
                                sDN = objADOEnumRecordSet("distinguishedName").Value

                                Err.Clear()
                                sCName = String.Empty
                                sCName = objADGroup.Get("canonicalName")

                                ' A fresh list is created before expansion and cleared afterwards,
                                ' so it only holds names gathered for this one group. The cn and
                                ' DN are passed in two argument positions each, together with 0
                                ' and the search base.
                                _groupDistinguishedNames = New List(Of String)
                                EnumerateGroupMembers(sCN, sCName, sDN, sGUIDString, sSIDString, sCN, sDN, 0, sSearchBasePath)
                                _groupDistinguishedNames.Clear()
                                objProcessingDlg.SetReportItemDescription("Processing: " & objADOEnumRecordSet("Name").Value)

                                ' Saving and then emptying the cache after each group keeps one
                                ' group's members out of the next group's rows.
                                SaveGroupMembers(_memberCache, objADORecordSet)

                                'Clear the AD object arrray
                                _memberCache.RemoveAll()
                            Else
                                ' A failed bind is recorded against this group. varErrorInfo holds
                                ' the error number at 0 and the description at 1.
                                DirectoryUtilities.SetErrorInfo(_errorSource, _hostName, _targetHost, _reportName, "Bind to: " & sADsPath, varErrorInfo(0), varErrorInfo(1), "Group", GetReportName(_reportName))

                                ' A critical bind error stops the whole loop. Any other error is
                                ' recorded and cleared so the next group's bind starts without
                                ' stale error info.
                                If DirectoryUtilities.IsCriticalErrorCode(varErrorInfo(0)) Then
                                    Exit While
                                Else
                                    If Not IsNothing(varErrorInfo) Then varErrorInfo = Nothing
                                End If
                            End If

                            'Move to next object in the enumeration recordset
                            objADOEnumRecordSet.MoveNext()
                        End While
                    End If
                End If
                'Close the recordset.
                objADORecordSet.Close()

                'Close the recordset.
                If objADOEnumRecordSet.state Then objADOEnumRecordSet.Close()
            End If
            'Close the CSV                
            objADOReportConn.Close()
            'Close the enumeration connection.                
            If objADOConn.state Then objADOConn.Close()
        End If

        'Close the enumeration connection.                
        If objADOConn.state Then objADOConn.Close()
        ' This second round of closes, each guarded by State, covers paths where the inner blocks
        ' never ran. Under Resume Next, a close on an object that is Nothing or never opened is
        ' simply skipped.
        If objADOEnumRecordSet.state Then objADOEnumRecordSet.Close()
        If objADOReportConn.state Then objADOReportConn.Close()
        If objADORecordSet.state Then objADORecordSet.Close()

        If Not IsNothing(nsFileADs) Then nsFileADs = Nothing
        If Not IsNothing(varErrorInfo) Then varErrorInfo = Nothing
        objADGroup = Nothing

        objADOConn = Nothing

        objADOEnumRecordSet = Nothing

        objADOReportConn = Nothing
        objADORecordSet = Nothing

        ' The cache is emptied again on exit, including when no group was processed.
        _memberCache.RemoveAll()
        Exit Sub

DisplayError:
        MsgBox(Err.Description, MsgBoxStyle.OkOnly, "GetGroupMembers - Error")
        Resume Next
    End Sub

    ''' <summary>
    ''' Binds to one object and returns True when the bind succeeds. The lowercased class and the
    ''' cn, or the name when cn is empty, come back through the ByRef arguments, and the primary
    ''' group token is filled only for groups.
    ''' </summary>
    Private Function GetObjectAttributes(ByVal sADsPath As String, ByVal sUserName As String, ByVal sPassword As String, ByRef sCN As String, ByRef sClass As String, ByRef nPrimaryGroupToken As Integer, ByRef nsADs As Object) As Boolean
        Dim bReturn As Boolean
        Dim objADS As Object

        On Error GoTo LocalError

        ' These defaults are what the caller sees when the bind fails: "unknown" and 0.
        sClass = "unknown" ' initialization
        nPrimaryGroupToken = 0 ' initialization        
        ' The error info from the bind is written into nsADs, not raised.
        If DirectoryUtilities.ADsOpenObject(sADsPath, sUserName, sPassword, objADS, nsADs) Then
            sClass = LCase(objADS.Class)

            sCN = String.Empty
            sCN = objADS.Get("cn")
            If DirectoryUtilities.ISEmpty(sCN) Then
                Err.Clear()
                sCN = objADS.name
            End If

            If LCase(sClass) = "group" Then
                ' primaryGroupToken is loaded explicitly before it is read. Non-group objects keep
                ' the token at 0.
                objADS.GetInfoEx(New Object() {"primaryGroupToken"}, 0)
                nPrimaryGroupToken = objADS.Get("primaryGroupToken")
            End If
            bReturn = True
        End If

LocalExit:
        GetObjectAttributes = bReturn
        objADS = Nothing
        Exit Function
' Any error is logged and the function returns the value set so far, which is False unless it was
' raised after the bind had already succeeded.
LocalError:
        Call DirectoryUtilities.WriteToLog(Err.Number, Err.Description, "Group", "GetObjectAttributes")
        Resume LocalExit
    End Function

    ''' <summary>
    ''' Returns a group's member attribute through nMembersHandler. On failure it returns False,
    ''' with narrError holding the error number at 0 and the description at 1.
    ''' </summary>
    Private Function ReadMemberAttribute(ByVal sADsPath As String, ByVal sUserName As String, ByVal sPassword As String, ByRef nMembersHandler As Object, ByRef narrError As Object) As Boolean

        Dim nsADs As Object
        Dim bReturn As Boolean

        On Error GoTo LocalError

        bReturn = False
        ' The handler is cleared first, so a False result never leaves a previous member list in
        ' place.
        If Not IsNothing(nMembersHandler) Then nMembersHandler = Nothing

        If Not DirectoryUtilities.ISEmpty(sADsPath) Then

            ' bind to DC
            If DirectoryUtilities.ADsOpenObject(sADsPath, sUserName, sPassword, nsADs, narrError) Then

                Err.Clear()
                nsADs.GetInfoEx(New Object() {"member"}, 0)

                ' GetEx returns an array even when only one value is present, so callers can treat
                ' the result as a list in every case.
                nMembersHandler = nsADs.GetEx("member")

                bReturn = True

            End If

        End If

LocalExit:
        nsADs = Nothing
        ReadMemberAttribute = bReturn
        Exit Function

LocalError:
        Dim nNumber As Integer
        Dim sDescription As String
        nNumber = Err.Number
        sDescription = Err.Description

        ' The caught error is stored in the same two-element layout used for bind errors, so
        ' callers handle both the same way.
        ReDim narrError(0 To 1)
        narrError(0) = nNumber
        narrError(1) = sDescription

        bReturn = False
        Resume LocalExit
    End Function

End Class
End Namespace
