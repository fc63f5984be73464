' Builds a per-permission security report for directory objects listed in an enumeration database.
' It reads each tblADEnum row for the target host and class, binds to that object's ADsPath with
' the supplied credentials and reads its security descriptor. It then appends one row per
' described access entry to the Jet report table named by _tableName. The routine uses class state
' from the partial Contact class (progress dialog, cancel flag, domain and host names, password,
' object type) and relies on DescribeAccessEntry to fill a list that it then drains. Errors are
' absorbed by On Error Resume Next, so a bad row is logged and cancelled; only a user cancel or a
' critical bind error stops the scan early.
Imports Microsoft.VisualBasic
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports ActiveDirectory
Namespace MelteRio
Partial Public Class Contact

#Region "Privates"
    ''' <summary>
    ''' Represent object type
    ''' </summary>
    ''' <remarks></remarks>
    Private _objectType As Short
#End Region

#Region "Functions"
    ''' <summary>
    ''' Collects the permissions of the contacts into the report table.
    ''' </summary>
    ''' <param name="p_strEnumDBPath">path of the enumeration database</param>
    ''' <param name="p_strReportDBPath">path of the report database</param>
    ''' <param name="p_strUserName">user name used to bind</param>
    ''' <remarks></remarks>
    Private Sub CollectContactSecurity(ByRef p_strEnumDBPath As String, ByRef p_strReportDBPath As String, ByRef p_strUserName As String)
        ' Execution always continues at the next statement after an error, so failures matter only
        ' where Err is cleared and Err.Number is checked afterwards.
        On Error Resume Next
        Dim objAce, objDACL, objPermission As Object
        Dim blnIfInheritObject As Boolean
        ' Passed to both the ACL check and DescribeAccessEntry for every object; this routine
        ' empties it only once, after the whole scan.
        Dim colRemovedAceItems As Generic.Dictionary(Of String, UserRightsEntry)
        ' Queue of report entries for the current access entry; each is written and removed, so it
        ' is empty before the next entry is described.
        Dim colAddedAceItems As Generic.List(Of AccessControlEntry)
        Dim objAllUsers As Object = Nothing
        Dim m_objTempConnection As Object = Nothing
        Dim m_objADConnection As Object = Nothing
        Dim objTempAllUsers As Object = Nothing
        Dim strAccountName, strGroupPath, strADspathOfContact, strQuery As String
        Dim strOwner As String
        Dim atpParameter As Object = Nothing
        Dim objRSSCTemp As Object = Nothing
        m_objADConnection = CreateObject("ADODB.Connection")
        m_objTempConnection = CreateObject("ADODB.Connection")
        colAddedAceItems = New Generic.List(Of AccessControlEntry)
        colRemovedAceItems = New Generic.Dictionary(Of String, UserRightsEntry)
        objProcessingDlg.SetReportDescription("Collecting '" & GetReportTitle(_reportName) & "' report for '" & _domainName & "'")
        objProcessingDlg.EnableCancelButton(True)
        ' If this open fails, state stays closed and the whole collection is skipped.
        m_objTempConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & p_strReportDBPath)

        If m_objTempConnection.state Then
            objRSSCTemp = CreateObject("ADODB.Recordset")
            ' The 1=2 condition matches no rows, giving an empty recordset with the report table's
            ' columns that is used only to append rows.
            strQuery = "Select * from " & _tableName & " where 1=2"
            ' ADO cursor type 2 and lock type 3 (dynamic, optimistic) allow AddNew and Update on
            ' this recordset.
            objRSSCTemp.Open(strQuery, m_objTempConnection, 2, 3)

            If objRSSCTemp.state Then
                m_objADConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & p_strEnumDBPath)

                If m_objADConnection.state Then
                    objTempAllUsers = CreateObject("ADODB.Recordset")
                    ' Only rows for the target host and the class in _className are read,
                    ' forward-only and read-only (0, 1), once in order through MoveNext.
                    objTempAllUsers.Open("Select * from tblADEnum where [HostName] = " & DirectoryUtilities.Quotes(_targetHostName) & " And [ClassName] = " & DirectoryUtilities.Quotes(_className), m_objADConnection, 0, 1)

                    If objTempAllUsers.state Then
                        ' _isCancelled is checked only here, so a cancel takes effect between
                        ' objects, not in the middle of one.
                        Do While Not _isCancelled And Not objTempAllUsers.EOF
                            ' Messages are pumped only when input is pending, so the dialog and
                            ' its cancel button stay responsive.
                            If DirectoryConstants.GetInputState() Then
                                System.Windows.Forms.Application.DoEvents()
                            End If

                            strGroupPath = objTempAllUsers("adspath").Value
                            Err.Clear()
                            ' On failure atpParameter holds an error code at index 0 and a message
                            ' at index 1, which the Else branch reports.
                            If DirectoryUtilities.ADsOpenObject(strGroupPath, p_strUserName, _password, objAllUsers, atpParameter) Then
                                objProcessingDlg.SetReportItemDescription("Processing: " & objTempAllUsers("Name").Value)
                                Err.Clear()
                                ' Loads the three attributes into the property cache in one
                                ' request before the separate Get calls.
                                objAllUsers.GetInfoEx(New Object() {"cn", "canonicalName", "ntSecurityDescriptor"}, 0)
                                Err.Clear()
                                objPermission = objAllUsers.Get("ntSecurityDescriptor")

                                ' An object whose security descriptor cannot be read produces no
                                ' rows.
                                If Err.Number = 0 Then
                                    Err.Clear()
                                    strADspathOfContact = String.Empty
                                    strADspathOfContact = objAllUsers.Get("canonicalName")

                                    ' Uses the distinguishedName stored in the enumeration table
                                    ' when the canonical name cannot be read.
                                    If Err.Number Then
                                        strADspathOfContact = objTempAllUsers("distinguishedName").Value
                                    End If

                                    ' Reset before the read so that, if Owner fails, the previous
                                    ' object's owner is not written for this one.
                                    strOwner = String.Empty
                                    strOwner = objPermission.Owner
                                    objDACL = objPermission.DiscretionaryAcl
                                    blnIfInheritObject = DirectoryUtilities.IsCreateOrDeleteRightPresentInACL(objDACL, colRemovedAceItems)

                                    For Each objAce In objDACL
                                        DescribeAccessEntry(objAce, colAddedAceItems, colRemovedAceItems)
                                        strAccountName = String.Empty
                                        strAccountName = Trim(objAllUsers.Get("cn"))

                                        ' Falls back to the object's name property when cn is
                                        ' missing or blank.
                                        If DirectoryUtilities.ISEmpty(strAccountName) Then
                                            Err.Clear()
                                            strAccountName = objAllUsers.name
                                        End If

                                        ' Example: if two entries were queued for this access
                                        ' entry, two rows are written with the same object columns
                                        ' but their own Name, Type, Permissions, Inherited and
                                        ' Apply To values, removing index 0 each pass until Count
                                        ' reaches 0.
                                        Do While colAddedAceItems.Count > 0
                                            Err.Clear()
                                            objRSSCTemp.AddNew()
                                            objRSSCTemp("Object Name") = strAccountName
                                            objRSSCTemp("Fully qualified domain name of object") = strADspathOfContact

                                            ' Object Type is set only when _objectType is 4; for
                                            ' any other value the column keeps its default.
                                            If _objectType = 4 Then
                                                objRSSCTemp("Object Type") = "Contact"
                                            End If

                                            objRSSCTemp("DomainName") = _domainName
                                            objRSSCTemp("HostName") = _hostName
                                            objRSSCTemp("TargetHostName") = _targetHostName
                                            objRSSCTemp("Owner") = strOwner
                                            objRSSCTemp("Name") = colAddedAceItems.Item(0).AccountName
                                            objRSSCTemp("Type") = colAddedAceItems.Item(0).ACEType
                                            objRSSCTemp("Permissions") = colAddedAceItems.Item(0).Permission
                                            objRSSCTemp("Inherited") = colAddedAceItems.Item(0).InheritedAce
                                            objRSSCTemp("Apply To") = colAddedAceItems.Item(0).ObjectNameToWhichACEApplies
                                            objRSSCTemp.Update()

                                            ' A failed AddNew or Update is logged and the pending
                                            ' row cancelled, so the next AddNew does not start
                                            ' while a broken edit is still pending.
                                            If Err.Number Then
                                                DirectoryUtilities.WriteToLog(Err.Number, Err.Description, "Contact", GetReportTitle(_reportName))
                                                objRSSCTemp.CancelUpdate()
                                            End If

                                            Err.Clear()
                                            ' The entry is removed even after a failed write,
                                            ' which guarantees this loop ends.
                                            colAddedAceItems.RemoveAt(0)
                                        Loop
                                    Next
                                End If

                            Else

                                DirectoryUtilities.SetErrorInfo(_errorSource, _hostName, _hostName, _reportName, "Bind to: " & strGroupPath, CInt(atpParameter(0)), CStr(atpParameter(1)), "Contact", GetReportTitle(_reportName))
                                ' An error that IsCriticalErrorCode judges critical ends the whole
                                ' scan; other bind errors are recorded and the next row is tried.
                                If DirectoryUtilities.IsCriticalErrorCode(CInt(atpParameter(0))) Then
                                    Exit Do
                                Else
                                    If Not IsNothing(atpParameter) Then
                                        ' Cleared so the error array from this failure is not
                                        ' carried into the next bind.
                                        atpParameter = Nothing
                                    End If

                                End If
                            End If

                            objTempAllUsers.MoveNext()
                        Loop
                    End If
                End If

                ' The checks after this block close whatever is still open when an earlier open
                ' failed and this path was skipped.
                objRSSCTemp.Close()
                If objTempAllUsers.state Then
                    objTempAllUsers.Close()
                End If
            End If

            m_objTempConnection.Close()
            If m_objADConnection.state Then
                m_objADConnection.Close()
            End If
        End If

        ' Entries gathered for every object in the run are discarded here.
        colRemovedAceItems.Clear()

        If m_objADConnection.state Then
            m_objADConnection.Close()
        End If

        If objTempAllUsers.state Then
            objTempAllUsers.Close()
        End If

        If m_objTempConnection.state Then
            m_objTempConnection.Close()
        End If

        If objRSSCTemp.state Then
            objRSSCTemp.Close()
        End If

        If Not IsNothing(atpParameter) Then
            atpParameter = Nothing
        End If

        ' References are dropped so the COM objects can be released.
        colAddedAceItems = Nothing
        objAllUsers = Nothing
        m_objADConnection = Nothing
        objTempAllUsers = Nothing
        m_objTempConnection = Nothing
        objRSSCTemp = Nothing
    End Sub
#End Region

End Class
End Namespace
