' Builds a security-permissions report for directory contact objects and writes one row per access
' entry into a log table. For each configured container, a directory search returns the
' distinguished names of matching contacts. Each contact is then bound, and its security
' descriptor is read. Every entry in the descriptor's discretionary ACL is expanded by
' DescribeAccessEntry into a shared trustee list, which is drained into the log recordset. Errors
' are handled with On Error Resume Next, so each checked call is preceded by Err.Clear.
' Cancellation through _isCancelled is polled once per contact row.
Option Strict Off
Option Explicit On

Imports System
Imports System.IO
Imports System.DirectoryServices.AccountManagement
Imports System.Collections.Generic
Imports System.DirectoryServices
Imports EVRENOManager60
Imports Microsoft.VisualBasic
Imports System.Runtime.InteropServices
Imports System.Security.Principal
Namespace MelteRio
Partial Public Class Contact

	''' <summary>
	''' Credential passed to the container search, while binding to each found object uses the
	''' UserName parameter instead.
	''' </summary>
	Private _userName As String
	''' <summary>
	''' Zero-based array of container distinguished names, walked from 0 to UBound. When it is
	''' Nothing, no search runs and no log rows are written.
	''' </summary>
	Private _containerDnList As Object
	''' <summary>
	''' Search level per container, read with the same index as _containerDnList.
	''' </summary>
	Private _containerEnumLevel As Object

    ''' <summary>
    ''' For each configured container, finds contact objects, reads each one's security descriptor
    ''' and adds one log row per access entry. Logging uses the name passed as ReportDBName. Binding to
    ''' each object uses UserName and _password.
    ''' </summary>
    Private Sub CollectSecurityPermissions(ByRef EnumDBName As String, ByRef ReportDBName As String, ByRef UserName As String)

        ' With Resume Next, a failing statement is skipped and only Err is set, so later
        ' Err.Number tests are meaningful only because Err.Clear runs just before the call being
        ' checked.
        On Error Resume Next

        Dim oSecurityDescriptor As Object
        Dim i As Short
        Dim intScope As Short
        Dim intLBound As Short

        Dim strContainer As String
        Dim strFilter As String
        Dim rsADO As Object = Nothing
        Dim ado_conn As Object = Nothing

        Dim rsLog As Object = Nothing
        Dim conLog As Object = Nothing

        Dim org As Object = Nothing

        ' Used as a first-in, first-out queue: DescribeAccessEntry appends entries, and the inner
        ' While writes and removes index 0 until the list is empty again.
        Dim objTrustees As List(Of ActiveDirectory.AceEntry) = New List(Of ActiveDirectory.AceEntry)
        ' Shared across every contact in every container and cleared only once, after all
        ' containers, so cached entries persist from one object to the next.
        Dim objUniqueACE As Dictionary(Of String, ActiveDirectory.AceCache) = New Dictionary(Of String, ActiveDirectory.AceCache)
        Dim vSidInACL As Object
        Dim bContainsCreateOrDeleteRight As Boolean

        Dim vPermissions As Object
        Dim sGetContainerName As String
        Dim sOrgLogRecordsetQuery As String
        Dim sGetOwnerName As String
        Dim sGetContainerLdapPath As String
        Dim sGetTrusteeName As String

        'To log error code and msgs
        Dim arrLdapErrorRecordset As Object = Nothing


        ' Both clauses must match, so only objects of class contact whose category is person are
        ' returned.
        strFilter = "(&(objectCategory=person)(objectClass=contact))"

        objProcessingDlg.SetReportDescription("Collecting '" & GetReportTitle(_reportName) & "' report for '" & _domainName & "'")
        objProcessingDlg.EnableCancelButton(True)

        'Open ADO connection to log DACL related info
        If ActiveDirectory.AdHelper.OpenConnection(conLog, ReportDBName) Then

            'Build a query that opens an empty recordset on the log table to add records to
            sOrgLogRecordsetQuery = "Select * from " & _tableName & " where 1=2"

            ' The condition 1=2 never holds, so the recordset opens with the table's columns and
            ' no rows. The dynamic server cursor with optimistic locking allows AddNew and Update
            ' to insert rows.
            If ActiveDirectory.AdHelper.OpenRecordSet(rsLog, sOrgLogRecordsetQuery, conLog, ActiveDirectory.AdsConstants.CursorType.adOpenDynamic, ActiveDirectory.AdsConstants.LockType.adLockOptimistic, ActiveDirectory.AdsConstants.CursorLocation.adUseServer) Then

                'No need to enumerate for this case
                If Not IsNothing(_containerDnList) Then

                    intLBound = 0
                    ' _containerDnList and _containerEnumLevel are parallel arrays read with the same
                    ' index, so they must have the same bounds.
                    For i = intLBound To UBound(_containerDnList)

                        strContainer = "LDAP://" & (_hostName & "/" & ActiveDirectory.AdHelper.GetValidDNSegment(_containerDnList(i)))

                        ' A stored level of 0 is raised to 1, so levels 0 and 1 search the same
                        ' way, while any other value is passed through unchanged.
                        intScope = _containerEnumLevel(i)
                        If intScope = 0 Then
                            intScope = 1
                        End If

                        ' Fills rsADO with a distinguishedName column and org with its connection.
                        ' On failure it fills arrLdapErrorRecordset, whose index 0 and index 1 are
                        ' passed to WriteToLog as the code and the message.
                        Call ActiveDirectory.AdHelper.EnumerateDirectoryPersistAdoRecordset(strContainer, _userName, _password, strFilter, intScope, "distinguishedName", org, rsADO, arrLdapErrorRecordset)

                        If Not IsNothing(arrLdapErrorRecordset) Then
                            If Not IsNothing(arrLdapErrorRecordset) Then

                                Call ActiveDirectory.AdHelper.WriteToLog(arrLdapErrorRecordset(0), arrLdapErrorRecordset(1), "Contact", "GetComputerSecurityPermissions: EnumerateDirectory")
                                ' Reset so the same search error is not logged again for the next
                                ' container.
                                arrLdapErrorRecordset = Nothing

                            End If
                        End If

                        If Not rsADO Is Nothing Then

                            ' A nonzero ADO state means the recordset is open. A search that
                            ' returned a closed recordset is skipped, but it is still closed
                            ' below.
                            If rsADO.state Then


                                ' Cancellation is checked once per row, so the contact being
                                ' processed is finished before the loop stops.
                                While Not _isCancelled And Not rsADO.EOF

                                    ' Pumps window messages only when input is pending, so the
                                    ' dialog's buttons stay responsive without slowing every row.
                                    If ActiveDirectory.AdsConstants.GetInputState() <> 0 Then

                                        System.Windows.Forms.Application.DoEvents()

                                    End If

                                    sGetContainerLdapPath = rsADO("distinguishedName").Value
                                    strContainer = "LDAP://" & _hostName & "/" & ActiveDirectory.AdHelper.GetValidDNSegment(sGetContainerLdapPath)

                                    Err.Clear()

                                    'Bind to the path
                                    If ActiveDirectory.AdHelper.ADsOpenObject(strContainer, UserName, _password, ado_conn, arrLdapErrorRecordset) Then

                                        'Log current container
                                        objProcessingDlg.SetReportItemDescription("Processing: " & ado_conn.name)

                                        Err.Clear()

                                        ' Loads the three attributes into the object's property
                                        ' cache in one request, so the Get calls below read from
                                        ' that cache.
                                        ado_conn.GetInfoEx(New Object() {"cn", "canonicalName", "ntSecurityDescriptor"}, 0)

                                        Err.Clear()
                                        'get the security descriptor
                                        oSecurityDescriptor = ado_conn.Get("ntSecurityDescriptor")

                                        ' When the descriptor cannot be read, the object produces
                                        ' no rows and no log entry, and the loop moves to the next
                                        ' row.
                                        If Err.Number = 0 Then
                                            Err.Clear()
                                            'get the resource name
                                            sGetContainerName = String.Empty

                                            sGetContainerName = ado_conn.Get("canonicalName")
                                            ' Falls back to the distinguished name from the search
                                            ' when canonicalName cannot be read.
                                            If Err.Number Then

                                                sGetContainerName = rsADO("distinguishedName").Value

                                            End If

                                            'get the owner name
                                            sGetOwnerName = String.Empty
                                            sGetOwnerName = oSecurityDescriptor.Owner

                                            'get the ACl
                                            vPermissions = oSecurityDescriptor.DiscretionaryAcl

                                            bContainsCreateOrDeleteRight = ActiveDirectory.AdHelper.IsCreateOrDeleteRightPresentInACL(vPermissions, objUniqueACE)

                                            'start enumerating the DACL
                                            For Each vSidInACL In vPermissions
                                                'Process the ACEs in a DACL
                                                DescribeAccessEntry(vSidInACL, objTrustees, objUniqueACE)
                                                'Get the name of the object the ACL belongs to
                                                sGetTrusteeName = String.Empty
                                                ' Trimmed so that a cn made only of spaces counts as
                                                ' empty and falls back to the object's Name below.
                                                sGetTrusteeName = Trim(ado_conn.Get("cn"))
                                                'If no cn attribute, use the object's name
                                                If ActiveDirectory.AdHelper.ISEmpty(sGetTrusteeName) Then
                                                    Err.Clear()
                                                    sGetTrusteeName = ado_conn.name
                                                End If
                                                'Enumerate trustees in the trustee list
                                                While objTrustees.Count > 0

                                                    Err.Clear()

                                                    ' One row is added per queued trustee entry. For
                                                    ' example, a contact whose DACL expands to three
                                                    ' entries gets three rows sharing the same object,
                                                    ' owner and domain columns.
                                                    rsLog.AddNew()
                                                    rsLog("Object Name") = sGetTrusteeName
                                                    rsLog("Fully qualified domain name of object") = sGetContainerName
                                                    rsLog("Object Type") = "Contact"
                                                    rsLog("DomainName") = _domainName
                                                    rsLog("HostName") = _hostName
                                                    rsLog("TargetHostName") = _targetHostName
                                                    rsLog("Owner") = sGetOwnerName
                                                    ' Always reads the head of the queue, which
                                                    ' RemoveAt(0) below advances.
                                                    rsLog("Name") = objTrustees(0).AccountName
                                                    rsLog("Type") = objTrustees(0).ACEType
                                                    rsLog("Permissions") = objTrustees(0).Permission
                                                    rsLog("Inherited") = objTrustees(0).InheritedAce
                                                    rsLog("Apply To") = objTrustees(0).ObjectNameToWhichACEApplies

                                                    rsLog.Update()

                                                    'To capture error in GetSecurity
                                                    If Err.Number Then
                                                        ' Any failure while filling or saving the row is
                                                        ' logged under the report title. CancelUpdate then
                                                        ' discards the pending row so the next AddNew starts
                                                        ' fresh.
                                                        Call ActiveDirectory.AdHelper.WriteToLog(Err.Number, Err.Description, "Contact", GetReportTitle(_reportName))
                                                        rsLog.CancelUpdate()
                                                    End If

                                                    ' Cleared so that the next row's error test sees
                                                    ' only its own failure. Removing index 0 is what
                                                    ' ends this While.
                                                    Err.Clear()
                                                    'remove the trustee, already processed
                                                    objTrustees.RemoveAt(0)

                                                End While
                                            Next vSidInACL


                                        End If 'check for error in retrieval of ntSecurityDescriptor from Active Directory

                                    Else

                                        ' A failed bind is recorded with the LDAP path and the
                                        ' error code and message returned by ADsOpenObject.
                                        Call ActiveDirectory.AdHelper.SetErrorInfo(_errorSource, _hostName, _hostName, _reportName, "Bind to: " & strContainer, arrLdapErrorRecordset(0), arrLdapErrorRecordset(1), "Contact", GetReportTitle(_reportName))

                                        'Check for critical error, 8007203e, bad object path
                                        'Abort report enumeration
                                        If ActiveDirectory.AdHelper.IsCriticalErrorCode(arrLdapErrorRecordset(0)) Then

                                            'Break out of the report/enumeration loop
                                            Exit While

                                        End If


                                        If Not IsNothing(arrLdapErrorRecordset) Then

                                            ' Cleared so that the next failed bind or search
                                            ' reports its own error rather than this one.
                                            arrLdapErrorRecordset = Nothing

                                        End If


                                    End If

                                    ' Reached after both successful and failed binds, so one
                                    ' unreadable contact does not stop the walk over the remaining
                                    ' rows.
                                    rsADO.MoveNext()

                                End While

                            End If

                                If Not rsADO Is Nothing Then

                                    ' Closed per container because rsADO and org are reused by the
                                    ' next search.
                                    Call ActiveDirectory.AdHelper.CloseRecordset(rsADO, True)

                                End If

                                If Not org Is Nothing Then

                                    Call ActiveDirectory.AdHelper.CloseConnection(org)

                                End If


                        End If


                    Next i

                End If

            End If
        End If

        ' Cleanup below runs on every path, including when the log connection or log recordset
        ' failed to open.
        objUniqueACE.Clear()

        Call ActiveDirectory.AdHelper.CloseRecordset(rsADO, True)

        Call ActiveDirectory.AdHelper.CloseConnection(org)

        'Disconnect from log file
        Call ActiveDirectory.AdHelper.CloseRecordset(rsLog, True)

        Call ActiveDirectory.AdHelper.CloseConnection(conLog)


        If Not IsNothing(arrLdapErrorRecordset) Then
            arrLdapErrorRecordset = Nothing
        End If

        objTrustees = Nothing
        ado_conn = Nothing

    End Sub

End Class
End Namespace
