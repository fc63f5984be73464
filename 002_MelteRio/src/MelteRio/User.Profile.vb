' Copies profile-related attributes of directory user objects into a Jet report table. The routine
' opens the report database, then reads the enumeration database's tblADEnum rows for the target
' host and class. For each row it binds to the row's ADs path with the supplied credentials,
' fetches naming, identity, profile, script and home attributes, and appends one report row. It
' relies on class state (_tableName, _domainName, _hostName, _password, _stopRequested,
' objProcessingDlg) being set before it runs. Progress and bind failures are reported through the
' dialog and AdHelper as it goes.
Imports System.Windows.Forms

Namespace MelteRio

    Partial Public Class User

        ''' <summary>
        ''' Both paths must name Jet files, and strOpenAsUser together with the class's _password is
        ''' the credential for every bind. Errors never propagate out of this routine: a failed
        ''' statement is skipped, and the Err.Number checks below decide which values were actually
        ''' read.
        ''' </summary>
        Private Sub CollectUserProfiles(ByRef strEnumDbPath As String, ByRef strReportDbPath As String, ByRef strOpenAsUser As String)
            On Error Resume Next
            Dim rsTemplate As Object
            Dim rsPZ As Object
            Dim cnTemplate As Object
            Dim cnPZ As Object
            Dim strADsPath As String
            Dim objUserList As Object = Nothing
            Dim objCurrentUser As Object
            Dim GUIDByte() As Byte
            Dim SIDByte() As Byte
            Dim strSql As String
            Dim strDescription As String
            Dim strDN As String

            Dim strUserName As String
            Dim strDisplayName As String
            Dim strHomeDirectory As String
            Dim strHomeDrive As String
            Dim strLogonScriptPath As String
            Dim strLocalPath As String
            Dim strRemoteServer As String

            cnTemplate = Nothing
            rsTemplate = Nothing
            cnPZ = Nothing
            rsPZ = Nothing
            cnTemplate = CreateObject("ADODB.Connection")
            cnPZ = CreateObject("ADODB.Connection")
            objProcessingDlg.SetReportDescription("Collecting '" & GetReportCategory(_reportName) & "' report for '" & _domainName & "'")
            objProcessingDlg.EnableCancelButton(True)

            cnPZ.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & strReportDbPath)
            If CBool(cnPZ.state) Then
                rsPZ = CreateObject("ADODB.Recordset")
                ' The 1=2 filter matches no rows, so the recordset opens empty with only the
                ' table's columns, which is all AddNew needs to append rows.
                strSql = "Select * from " & _tableName & " where 1=2"
                rsPZ.Open(strSql, cnPZ, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockPessimistic)
                If CBool(rsPZ.state) Then
                    cnTemplate.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & strEnumDbPath)
                    If CBool(cnTemplate.state) Then
                        rsTemplate = CreateObject("ADODB.Recordset")
                        ' Template rows are filtered by both host name and class name, so only
                        ' entries enumerated for this target and object class are processed, read
                        ' forward once.
                        rsTemplate.Open("Select * from tblADEnum where [HostName] = " & AdHelper.Quotes(_targetHostName) & " And [ClassName] = " & AdHelper.Quotes(_className), cnTemplate, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockReadOnly)
                        If CBool(rsTemplate.state) Then
                            ' The stop flag is tested before every template row, so a stop takes
                            ' effect between users and never leaves a row half written.
                            Do While _stopRequested = False And Not rsTemplate.EOF
                                'This will give other events (OutOfMemory etc) a chance to fire
                                If AdsConstants.GetInputState() <> 0 Then
                                    Application.DoEvents()
                                End If
                                strADsPath = rsTemplate("adspath").Value
                                Err.Clear()
                                Err.Clear()
                                ' A true result means objCurrentUser is bound; on false,
                                ' objUserList carries the error details used in the Else branch.
                                If AdHelper.ADsOpenObject(strADsPath, strOpenAsUser, _password, objCurrentUser, objUserList) Then
                                    objProcessingDlg.SetReportItemDescription("Processing: " & rsTemplate("Name").Value)
                                    Err.Clear()
                                    ' GetInfoEx loads all nine attributes into the ADSI property
                                    ' cache in one call, so the Get calls below read from that
                                    ' cache; an attribute the user lacks makes only its own Get
                                    ' fail.
                                    objCurrentUser.GetInfoEx(New Object() {"cn", "objectGUID", "objectSID", "canonicalName", "displayName", "profilePath", _
                                                                    "scriptPath", "HomeDirectory", "homeDrive"}, 0)
                                    'cn
                                    Err.Clear()
                                    ' Each value is reset before its Get because a failed Get
                                    ' skips the assignment; without the reset, the previous user's
                                    ' value would be written into this user's row. For example, a
                                    ' user with no readable cn keeps String.Empty here and then
                                    ' falls back to the object's name.
                                    strUserName = String.Empty
                                    strUserName = Trim(objCurrentUser.Get("cn"))
                                    If AdHelper.ISEmpty(strUserName) Then
                                        Err.Clear()
                                        strUserName = objCurrentUser.name
                                    End If

                                    'objectGUID
                                    Err.Clear()
                                    strDN = String.Empty
                                    ' The GUID bytes are converted to text only when the Get
                                    ' succeeded; that text goes into strDN, which is written to
                                    ' the Object GUID column.
                                    GUIDByte = objCurrentUser.Get("objectGUID")
                                    If Err.Number = 0 Then
                                        AdHelper.GetStringGUID(GUIDByte, strDN)
                                        If Not (IsNothing(GUIDByte)) Then
                                            GUIDByte = Nothing
                                        End If
                                    End If

                                    'objectSID
                                    Err.Clear()
                                    strDescription = String.Empty
                                    ' Likewise, the SID text goes into strDescription, which is
                                    ' written to the Object SID column.
                                    SIDByte = objCurrentUser.Get("objectSID")
                                    If Err.Number = 0 Then
                                        AdHelper.GetStringSID(SIDByte, strDescription)
                                        If Not (IsNothing(SIDByte)) Then
                                            SIDByte = Nothing
                                        End If
                                    End If

                                    'canonicalname
                                    Err.Clear()
                                    strRemoteServer = String.Empty
                                    strRemoteServer = objCurrentUser.Get("canonicalName")
                                    ' When canonicalName can't be read, the template row's
                                    ' distinguishedName is stored instead, so the column still
                                    ' gets a path form of the object's name.
                                    If Err.Number <> 0 Then
                                        strRemoteServer = rsTemplate("distinguishedName").Value
                                    End If

                                    'displayName
                                    Err.Clear()
                                    strDisplayName = String.Empty
                                    strDisplayName = Trim(objCurrentUser.Get("displayName"))

                                    'profilePath
                                    Err.Clear()
                                    ' Through these variables, profilePath is written to Profile
                                    ' Path, scriptPath to Logon Script, HomeDirectory to Local
                                    ' Path and homeDrive to Connect to.
                                    strLogonScriptPath = String.Empty
                                    strLogonScriptPath = Trim(objCurrentUser.Get("profilePath"))

                                    'scriptPath
                                    Err.Clear()
                                    strLocalPath = String.Empty
                                    strLocalPath = Trim(objCurrentUser.Get("scriptPath"))

                                    'HomeDirectory
                                    Err.Clear()
                                    strHomeDirectory = String.Empty
                                    strHomeDirectory = Trim(objCurrentUser.Get("HomeDirectory"))

                                    'homeDrive
                                    Err.Clear()
                                    strHomeDrive = String.Empty
                                    strHomeDrive = Trim(objCurrentUser.Get("homeDrive"))
                                    ' Clearing here makes the check after Update reflect only the
                                    ' row write, not a missing optional attribute read above.
                                    Err.Clear()

                                    rsPZ.AddNew()
                                    rsPZ("DomainName").Value = _domainName
                                    rsPZ("HostName").Value = _hostName
                                    rsPZ("Object Name").Value = strUserName
                                    rsPZ("Object GUID") = strDN
                                    rsPZ("Object SID") = strDescription
                                    rsPZ("Fully qualified domain name of object") = strRemoteServer
                                    rsPZ("Display Name").Value = strDisplayName
                                    rsPZ("Profile Path").Value = strLogonScriptPath
                                    rsPZ("Logon Script").Value = strLocalPath
                                    rsPZ("Local Path").Value = strHomeDirectory
                                    rsPZ("Connect to").Value = strHomeDrive
                                    rsPZ.Update()

                                    ' A failure in AddNew, a field assignment or Update is logged,
                                    ' and the pending row is cancelled so it isn't kept; the loop
                                    ' then moves on to the next template row.
                                    If Err.Number <> 0 Then
                                        AdHelper.WriteToLog(Err.Number, Err.Description, "User", GetReportCategory(_reportName))
                                        rsPZ.CancelUpdate()
                                    End If
                                    Err.Clear()
                                Else

                                    AdHelper.SetErrorInfo(_errorSource, _hostName, _hostName, _reportName, "Bind to: " & strADsPath, _
                                    objUserList(0), objUserList(1), "User", GetReportCategory(_reportName))

                                    ' A critical bind error ends the loop at once, skipping
                                    ' MoveNext and all remaining template rows; any other bind
                                    ' failure is only recorded and the next row is tried.
                                    If AdHelper.IsCriticalErrorCode(objUserList(0)) Then
                                        Exit Do
                                    End If
                                    ' The error list is dropped after each failure so the next
                                    ' iteration starts without it.
                                    If Not (IsNothing(objUserList)) Then
                                        objUserList = Nothing
                                    End If
                                End If
                                rsTemplate.MoveNext()
                            Loop
                        End If
                    End If
                End If
            End If

            ' Each connection and recordset is closed only when its state reports open, since any
            ' of the opens above may have failed and left it unopened.
            If cnTemplate.state Then cnTemplate.Close()
            If rsTemplate.state Then rsTemplate.Close()
            If cnPZ.state Then cnPZ.Close()
            If rsPZ.state Then rsPZ.Close()

            If Not (IsNothing(objUserList)) Then
                objUserList = Nothing
            End If
            If Not (IsNothing(GUIDByte)) Then
                GUIDByte = Nothing
            End If

            If Not (IsNothing(SIDByte)) Then
                SIDByte = Nothing
            End If

            objCurrentUser = Nothing
            cnTemplate = Nothing
            rsTemplate = Nothing
            cnPZ = Nothing
            rsPZ = Nothing
            Exit Sub
            MsgBox(Err.Description, MsgBoxStyle.OkOnly, "GetUserProfileProp - Error")
            Resume Next
        End Sub

    End Class
End Namespace
