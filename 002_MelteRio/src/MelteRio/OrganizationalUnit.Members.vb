' Builds a report of what each organizational unit in a domain contains. SaveMembers walks the
' enumeration rows stored for the current host and class, binds to each unit through ADSI, and
' writes one row per child object into tblOUMembers. A unit with no children gets a single
' placeholder row. LoadOrganizationalUnitInfo instead passes the whole collection to a late-bound
' COM component, handing it the processing dialog's window handles. Both methods rely on class
' fields such as _hostName, _domainName, _password, _reportName and objProcessingDlg being set
' first, and the loops stop early when _isCancelled turns True.
#Region "Imports"

Imports System.Security
Imports System.Runtime.InteropServices
Imports System.Linq
Imports System.Windows.Forms
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
#End Region

Namespace MelteRio
Partial Public Class OrganizationalUnit


#Region "Properties"
#End Region

#Region "Public procedures"

#Region "SaveMembers"
    ''' <summary>
    ''' Reads tblADEnum from strEnumDbName and appends the rows it builds to tblOUMembers in DBName,
    ''' binding to the directory as strUserName with _password.
    ''' </summary>
    Private Sub SaveMembers(ByRef strEnumDbName As String, ByRef DBName As String, ByRef strUserName As String)
        ' With Resume Next, a failing statement is skipped and execution moves on. That is why
        ' Err.Clear appears before each check: Err.Number then reflects only the statements since
        ' the last clear.
        On Error Resume Next
        Dim objOU As Object = Nothing
        Dim objMemberOU As Object
        Dim strOUPath As String
        Dim strMemberFQDN As String
        Dim strMemberDesc As String
        Dim strMemberName As String
        Dim strObjectName As String
        Dim mconADO As Object
        Dim mrstADO As Object
        Dim mconADOWrite As Object
        Dim mrstADOWrite As Object
        Dim strMemberClass As String
        Dim bolDirectMember As Boolean
        Dim objErrInfo As Object = Nothing

        mconADO = Nothing
        mrstADO = Nothing
        mconADOWrite = Nothing
        mrstADOWrite = Nothing

        objProcessingDlg.SetReportDescription("Collecting '" & GetReportTitle(_reportName) & "' report for '" & _domainName & "'")
        objProcessingDlg.EnableCancelButton(True)

        ' The four opens are nested so each close below runs only when its matching open returned
        ' True.
        If ActiveDirectory.AdHelper.OpenConnection(mconADOWrite, DBName) = True Then
            ' The filter matches no rows, so this recordset only serves as a target for AddNew and
            ' Update.
            If ActiveDirectory.AdHelper.OpenRecordSet(mrstADOWrite, "Select * from tblOUMembers where 1=2", mconADOWrite, ActiveDirectory.AdsConstants.CursorType.adOpenForwardOnly, ActiveDirectory.AdsConstants.LockType.adLockOptimistic, ActiveDirectory.AdsConstants.CursorLocation.adUseServer) = True Then
                If ActiveDirectory.AdHelper.OpenConnection(mconADO, strEnumDbName) = True Then
                    If ActiveDirectory.AdHelper.OpenRecordSet(mrstADO, "Select * from tblADEnum where [HostName] = " & ActiveDirectory.AdHelper.Quotes(_hostName) & " And [ClassName] = " & ActiveDirectory.AdHelper.Quotes(_className), mconADO, ActiveDirectory.AdsConstants.CursorType.adOpenForwardOnly, ActiveDirectory.AdsConstants.LockType.adLockReadOnly, ActiveDirectory.AdsConstants.CursorLocation.adUseServer) = True Then
                        Do While Not _isCancelled And Not mrstADO.EOF
                            ' Trap if report has been canceled.
                            If ActiveDirectory.AdsConstants.GetInputState Then Application.DoEvents()

                            strOUPath = mrstADO("adspath").Value

                            Err.Clear()

                            ' On failure objErrInfo comes back holding the error code at index 0
                            ' and its text at index 1, as the Else branch reads it.
                            If ActiveDirectory.AdHelper.ADsOpenObject(strOUPath, strUserName, _password, objOU, objErrInfo) = True Then

                                objProcessingDlg.SetReportItemDescription("Processing: " & mrstADO("Name").Value)

                                Err.Clear()


                                ' Stays False unless the child enumeration yields at least one
                                ' object, which decides whether a placeholder row is written after
                                ' the loop.
                                bolDirectMember = False
                                'Use GetInfoEx for Windows 2003 or greater domains
                                objOU.GetInfoEx(New Object() {"ou", "canonicalName"}, 0)
                                ' Discards any GetInfoEx failure so the Get calls below still run
                                ' and are judged on their own.
                                Err.Clear()
                                strObjectName = String.Empty
                                strObjectName = mrstADO("Name").Value
                                Err.Clear()

                                strMemberFQDN = String.Empty

                                'Lets try the ADSI Method first.
                                strMemberFQDN = objOU.Get("canonicalName")

                                ' If reading canonicalName failed, the distinguishedName stored in
                                ' the enumeration row is used instead. Whichever value results, it
                                ' names the unit itself and is copied into every member row for
                                ' that unit.
                                If Err.Number Then
                                    'Canonical name property not supported - use string method instead
                                    strMemberFQDN = mrstADO("distinguishedName").Value

                                End If


                                If ActiveDirectory.AdsConstants.GetInputState Then Application.DoEvents()
                                Err.Clear()

                                ' Enumerating the bound container yields its direct children.
                                For Each objMemberOU In objOU


                                    ' Trap if report has been canceled.
                                    If ActiveDirectory.AdsConstants.GetInputState Then Application.DoEvents()

                                    If _isCancelled = True Then
                                        Exit For
                                    End If
                                    bolDirectMember = True

                                    Err.Clear()
                                    Err.Clear()

                                    strMemberClass = String.Empty


                                    strMemberClass = objMemberOU.Class

                                    ' The raw ADSI class is mapped to a display name, so the test
                                    ' below compares against the display text "Organizational
                                    ' Unit".
                                    strMemberClass = GetObjectDisplayName(strMemberClass)

                                    If strMemberClass <> "Organizational Unit" Then
                                        'Use GetInfoEx for Windows 2003 or greater domains
                                        objMemberOU.GetInfoEx(New Object() {"cn"}, 0)
                                        Err.Clear()

                                        strMemberName = String.Empty
                                        ' A child that is not a unit is named by its trimmed cn.
                                        ' If cn is empty, the object's name property is used
                                        ' instead.
                                        strMemberName = Trim(objMemberOU.Get("cn"))

                                        If ActiveDirectory.AdHelper.ISEmpty(strMemberName) = True Then
                                            Err.Clear()
                                            strMemberName = objMemberOU.name
                                        End If
                                    Else
                                        'Use GetInfoEx for Windows 2003 or greater domains
                                        objMemberOU.GetInfoEx(New Object() {"ou"}, 0)
                                        Err.Clear()

                                        strMemberName = String.Empty
                                        ' Child units are named by their ou attribute, with no
                                        ' fallback if it is empty.
                                        strMemberName = Trim(objMemberOU.Get("ou"))

                                    End If

                                    strMemberDesc = String.Empty

                                    ' Pre-cleared to String.Empty so a failed Get leaves the
                                    ' description blank. The Err.Clear that follows keeps that
                                    ' failure out of the write check.
                                    strMemberDesc = Trim(objMemberOU.Get("description"))
                                    Err.Clear()
                                    objProcessingDlg.SetReportItemDescription("Processing: " & mrstADO("Name").Value & " - " & strMemberName)

                                    mrstADOWrite.AddNew()
                                    mrstADOWrite("DomainName") = _domainName
                                    mrstADOWrite("HostName") = _hostName
                                    mrstADOWrite("Object Name") = strObjectName
                                    mrstADOWrite("Fully qualified domain name of object") = strMemberFQDN
                                    mrstADOWrite("Member Name") = strMemberName
                                    mrstADOWrite("Member Type") = strMemberClass
                                    mrstADOWrite("Member Description") = strMemberDesc
                                    mrstADOWrite.Update()
                                    ' Err.Number covers every statement since the last Err.Clear,
                                    ' that is the AddNew, field writes and Update. A set value
                                    ' logs the error and drops the pending row.
                                    If Err.Number Then
                                        ActiveDirectory.AdHelper.WriteToLog(Err.Number, Err.Description, "OrganizationalUnit", GetReportTitle(_reportName))
                                        mrstADOWrite.CancelUpdate()
                                    End If
                                Next

                                ' Skipped on cancel, so a unit interrupted before any child was
                                ' read gets no placeholder row.
                                If _isCancelled = False Then
                                    If bolDirectMember = False Then
                                        mrstADOWrite.AddNew()
                                        mrstADOWrite("DomainName") = _domainName
                                        mrstADOWrite("HostName") = _hostName
                                        mrstADOWrite("Object Name") = strObjectName
                                        mrstADOWrite("Fully qualified domain name of object") = strMemberFQDN
                                        ' Member Name and Type are written as Nothing and the
                                        ' description as empty, which marks the unit as having no
                                        ' members.
                                        mrstADOWrite("Member Name") = Nothing
                                        mrstADOWrite("Member Type") = Nothing
                                        mrstADOWrite("Member Description") = String.Empty


                                        mrstADOWrite.Update()
                                        If Err.Number Then
                                            ActiveDirectory.AdHelper.WriteToLog(Err.Number, Err.Description, "OrganizationalUnit", GetReportTitle(_reportName))
                                            mrstADOWrite.CancelUpdate()
                                        End If
                                    End If
                                End If
                            Else
                                ' Records the bind failure against the unit's path, then checks
                                ' whether the code is critical.
                                ActiveDirectory.AdHelper.SetErrorInfo(_componentName, _hostName, _hostName, _reportName, "Bind to: " & strOUPath, CInt(objErrInfo(0)), CStr(objErrInfo(1)), "OrganizationalUnit", GetReportTitle(_reportName))
                                If ActiveDirectory.AdHelper.IsCriticalErrorCode(objErrInfo(0)) = True Then
                                    ' A critical bind error ends the whole walk, leaving the
                                    ' remaining units unprocessed.
                                    Exit Do
                                Else
                                    ' For a non-critical error the info is dropped, so the next
                                    ' bind starts without it.
                                    If IsNothing(objErrInfo) = False Then objErrInfo = Nothing
                                End If
                            End If


                            ' Reached after a successful bind and after a non-critical bind
                            ' failure alike, so each enumeration row is visited once.
                            mrstADO.MoveNext()

                        Loop

                        ActiveDirectory.AdHelper.CloseRecordset(mrstADO)
                    End If

                    ActiveDirectory.AdHelper.CloseConnection(mconADO)

                End If
                ActiveDirectory.AdHelper.CloseRecordset(mrstADOWrite)
            End If
            ActiveDirectory.AdHelper.CloseConnection(mconADOWrite)
        End If

        ' Closes any handle still assigned after the nested block, whichever branch it left by.
        If Not mconADOWrite Is Nothing Then ActiveDirectory.AdHelper.CloseConnection(mconADOWrite)
        If Not mrstADOWrite Is Nothing Then ActiveDirectory.AdHelper.CloseRecordset(mrstADOWrite)
        If Not mconADO Is Nothing Then ActiveDirectory.AdHelper.CloseConnection(mconADO)
        If Not mrstADO Is Nothing Then ActiveDirectory.AdHelper.CloseRecordset(mrstADO)


        If IsNothing(objErrInfo) = False Then objErrInfo = Nothing
        objOU = Nothing

        Exit Sub
        MsgBox(Err.Description, , "GetMembersError - Error")
        Resume Next
    End Sub
#End Region


    ''' <summary>
    ''' Delegates the collection to a COM component. The fields it passes carry the host,
    ''' credentials, report, class and target database.
    ''' </summary>
    Private Sub LoadOrganizationalUnitInfo(ByVal DBName As String, ByVal strUserName As String)
        On Error GoTo ErrHandler
        Dim lngCancelButtonHWND As Integer
        Dim lngCancelDialogHWND As Integer
        Dim lngReportItemIndicatorHWND As Integer
        Dim lngReportNameIndicatorHWND As Integer
        Dim objADInfo As Object


        ' The four window handles let the component update the same processing dialog and watch
        ' its cancel button.
        lngCancelDialogHWND = objProcessingDlg.GetCancelDialogHWND

        lngCancelButtonHWND = objProcessingDlg.GetCancelButtonHWND

        lngReportNameIndicatorHWND = objProcessingDlg.GetReportNameIndicatorHWND

        lngReportItemIndicatorHWND = objProcessingDlg.GetReportItemIndicatorHWND

        ' Created late-bound by ProgID. If creation or the call fails, control jumps to
        ' ErrHandler.
        objADInfo = CreateObject("EVRENO60Support.ADInfo")
        objADInfo.ErrorLogFileName = _errorLogFile
        objADInfo.GetADOrganizationalUnitInfo(_hostName, _domainName, _connectAsUser, _password, _reportName, _className, _reportDbName, lngCancelDialogHWND, lngReportNameIndicatorHWND, lngReportItemIndicatorHWND, lngCancelButtonHWND)

ExitProc:
        objADInfo = Nothing
        Exit Sub
ErrHandler:
        ' The failure is logged under fixed component and title labels rather than the report
        ' title.
        ActiveDirectory.AdHelper.WriteToLog(Err.Number, Err.Description, "OrganizationalUnit", "GetDeletedObjects")
        ' Resumes at ExitProc so the COM reference is released on the error path as well.
        Resume ExitProc

    End Sub
#End Region

End Class

End Namespace
