' Runs a directory-object "quick report" collection, reading objects listed in a Jet enumeration
' database and writing one report row per object into a Jet output database. CollectData stores
' the report settings, builds the bind account name and hands this instance to a
' ReportProgressController before showing its dialog. PrepareReport then calls
' QuickReportCollectData; for "QCustom" IDs that method refills tblADEnum from stored LDAP
' queries, and for any ID it checks that rows exist for this host and class. Only when rows exist
' does UpdateObjectClass bind to each object and append its attributes to the report table.
' objProcessingDlg must exist before PrepareReport runs, and its cancel event sets
' m_blnUserCancel, which the row loop checks.
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports System.DirectoryServices
Imports System.Windows.Forms
Imports System.Security.Principal
Imports System.Security.Permissions
Imports System.Guid
Imports Microsoft.Win32
Imports ActiveDirectory

Namespace MelteRio
Public Class QuickReports

    ''' <summary>
    ''' Passed as the module name in log and error records from this class.
    ''' </summary>
    Const MODULE_NAME As String = "QuickReports"


    Private m_strAppPath As String
    Private m_strErrorLogFile As String
    Private m_strHostname As String
    Private m_strDomainName As String
    Private m_strConnectAsUser As String
    Private m_strConnectAsPassword As String
    Private m_strReportID As String
    Private m_strClassName As String
    Private m_strBindUserName As String
    Private m_lngWndHandle As Integer
    ''' <summary>
    ''' Set by the dialog's cancel event or by a failure in QuickReportCollectData. It stops the
    ''' UpdateObjectClass loop and decides the collection status in PrepareReport.
    ''' </summary>
    Private m_blnUserCancel As Boolean
    Private m_strADEnumerationDBName As String
    Private m_strOUReportDBName As String
    Private m_strReportTableName As String
    Private m_strADObjectEnumerationDBName As String
    Private m_shtProcessing As Short
    ''' <summary>
    ''' Holds the output database path. It is passed as the context argument to SetErrorInfo and
    ''' SetReportCollectionStatus.
    ''' </summary>
    Private m_systemContext As String
    '
    '   Custom Queries
    '
    Private m_strCustomQueryID As String

    '
    '   Class property to determine if there was error in the collecting data
    '
    Private m_blnCollectionError As Boolean

    ''' <summary>
    ''' Declared WithEvents so objProcessingDlg_onReportCollectionCanceled can receive the cancel
    ''' event. PrepareReport and UpdateObjectClass use it without a null check, so CollectData must
    ''' have created it first.
    ''' </summary>
    Private WithEvents objProcessingDlg As ReportProgressController

    Public Property AppInstallFolderPath() As String
        Get
            Return m_strInstallFolder
        End Get
        Set(value As String)
            m_strInstallFolder = value
        End Set
    End Property

    Private m_strInstallFolder As String

    Public Property AppPath() As String
        Get
            Return m_strAppPath
        End Get
        Set(value As String)
            m_strAppPath = value
            ' Also publishes the path to the shared DirectoryConstants.gstrAppPath, so setting it
            ' affects every reader of that global.
            DirectoryConstants.gstrAppPath = value
        End Set
    End Property

    Public WriteOnly Property ErrorLogFile() As String
        Set(value As String)
            m_strErrorLogFile = value
        End Set
    End Property

    Public WriteOnly Property HostName() As String
        Set(value As String)
            m_strHostname = value
        End Set
    End Property

    Public WriteOnly Property ConnectAsPassword() As String
        Set(value As String)
            m_strConnectAsPassword = value
        End Set
    End Property

    Public WriteOnly Property DomainName() As String
        Set(value As String)
            m_strDomainName = value
        End Set
    End Property

    Public WriteOnly Property ConnectAsUser() As String
        Set(value As String)
            m_strConnectAsUser = value
        End Set
    End Property

    ''' <summary>
    ''' Set HostName, DomainName, ConnectAsUser and ConnectAsPassword before calling this, because
    ''' the bind name and later queries read those fields. Each call resets both the cancel flag and
    ''' the error flag, so state from a previous run is not carried over.
    ''' </summary>
    Sub CollectData(ByRef strReportID As String, ByRef strClassName As String, ByRef strADEnumerationDBName As String, ByRef strOUReportDBName As String, ByRef strReportTableName As String, ByRef lngWndHandle As Integer, ByVal blnRefreshData As Boolean, ByVal IsScheduleMode As Boolean, Optional ByRef strADObjectEnumerationDBName As String = "")
        On Error Resume Next

        m_strClassName = strClassName
        m_strReportID = strReportID
        m_strADEnumerationDBName = strADEnumerationDBName
        m_strOUReportDBName = strOUReportDBName
        m_strADObjectEnumerationDBName = strADObjectEnumerationDBName
        m_lngWndHandle = lngWndHandle
        m_blnUserCancel = False
        m_blnCollectionError = False
        '
        ' Set the m_systemContext to Output Database Name
        '
        m_systemContext = m_strOUReportDBName
        m_strReportTableName = strReportTableName

        ' Example: user "jsmith" with domain "CORP" binds as "CORP\jsmith", while "CORP\jsmith" is
        ' used unchanged. A blank user or a blank domain leaves the bind name untouched.
        If Not Len(Trim(m_strConnectAsUser)) = 0 And Not Len(Trim(m_strDomainName)) = 0 Then
            If Not m_strConnectAsUser.Contains("\") Then
                m_strBindUserName = m_strDomainName + "\" + m_strConnectAsUser
            Else
                m_strBindUserName = m_strConnectAsUser
            End If
        End If

        ' The controller and its dialog are created once and reused on later calls.
        If objProcessingDlg Is Nothing Then
            objProcessingDlg = New ReportProgressController
        End If

        If objProcessingDlg.ProgressDialog Is Nothing Then
            objProcessingDlg.ProgressDialog = New ProgressDialog
        End If

        ' Gives the controller a reference back to this instance.
        objProcessingDlg.DataCollectorObject = Me

        objProcessingDlg.ShowCancelButton(True)
        objProcessingDlg.CancelButtonEnabled = False
        ' The cancel button is shown but starts disabled. PrepareReport keeps it off during
        ' enumeration, and UpdateObjectClass turns it on once the per-object loop begins.
        objProcessingDlg.ShowDialog(IsScheduleMode)
    err:
        Exit Sub
        MsgBox(Err.Description, , "DataCOM CollecData - Error")
        Resume err
    End Sub

    ''' <summary>
    ''' Depends on objProcessingDlg having been created by CollectData. The dialog is closed before
    ''' the status is written, whether or not collection found anything.
    ''' </summary>
    Sub PrepareReport()

        On Error Resume Next

        Dim blnResult As Boolean
        Dim strLastModified As String
        Dim strGUID As String = ""
        Dim blnProcessing As Boolean

        strLastModified = ""
        blnProcessing = ""

        objProcessingDlg.EnableCancelButton(False)

        objProcessingDlg.SetReportDescription("Preparing to collect report...")

        Cursor.Current = Cursors.Default
        ' Computed before collection because QuickReportCollectData may shorten QuickReportID. The
        ' reportID argument used here is the separate m_strReportID.
        Dim fullReportID As String = GetReportResultID(m_strClassName, m_strReportID)

        blnResult = QuickReportCollectData()
        ' A False result, meaning no enumerated rows or an exception, skips the object pass
        ' completely, so no report rows are added.
        If blnResult Then
            UpdateObjectClass(m_strADEnumerationDBName, m_strOUReportDBName, m_strBindUserName)
        End If

        objProcessingDlg.CloseDialog()

        '
        ' Set Status Report Collection
        '
        If Not m_blnUserCancel Then
            ' Any run that was not canceled gets the error flag set here. A canceled run,
            ' including one where QuickReportCollectData failed and set the cancel flag, keeps the
            ' False that CollectData assigned.
            m_blnCollectionError = True
        End If

        ' The status letter depends only on m_blnCollectionError: "D" when it is True and "C" when
        ' it is False.
        Dim reportCollectionStatus As String = "D"
        If Not m_blnCollectionError Then
            reportCollectionStatus = "C"
        End If

        DirectoryUtilities.SetReportCollectionStatus(m_strDomainName, m_strHostname, m_strReportID, fullReportID, m_systemContext, reportCollectionStatus)

        Cursor.Current = Cursors.Default

    End Sub

    ''' <summary>
    ''' Runs under On Error Resume Next, so a failing step does not stop the method. Each attribute
    ''' read is followed by Err.Clear so that the next Err.Number check only sees its own failure.
    ''' Nested state checks mean the row loop runs only when both databases and both recordsets
    ''' opened.
    ''' </summary>
    Private Sub UpdateObjectClass(ByRef strADEnumerationDBName As String, ByRef strOUReportDBName As String, ByRef strBindUserName As String)
        On Error Resume Next
        Dim objByteArray As Byte()
        Dim objSID As Byte()

        Dim C As Integer
        Dim D As Integer

        Dim objADEnumeration As Object
        Dim objOUReport As Object
        Dim rsADEnumeration As Object
        Dim rsReport As Object
        Dim objADsObject As Object

        Dim strObjectADsPath As String
        Dim objErrorInfo As Object = Nothing

        objADEnumeration = Nothing
        rsADEnumeration = Nothing
        objOUReport = Nothing
        rsReport = Nothing

        objADEnumeration = CreateObject("ADODB.Connection")
        objOUReport = CreateObject("ADODB.Connection")

        objProcessingDlg.SetReportDescription("Collecting '" + GetReportResultID(m_strClassName, m_strReportID) + "' report for '" + m_strDomainName + "'")
        objProcessingDlg.EnableCancelButton(True)

        ' The state checks that follow read zero when an open failed, because the error is
        ' swallowed.
        objOUReport.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " + strOUReportDBName + "")

        If objOUReport.state Then

            rsReport = CreateObject("ADODB.Recordset")
            Dim sqlSelect As String
            ' The "1=2" filter returns no rows. The recordset is opened only to supply the table's
            ' columns for AddNew.
            sqlSelect = "Select * from " + m_strReportTableName + " where 1=2"

            rsReport.Open(sqlSelect, objOUReport, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockPessimistic)

            If rsReport.state Then
                objADEnumeration.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " + strADEnumerationDBName + "")

                If objADEnumeration.state Then
                    rsADEnumeration = CreateObject("ADODB.Recordset")
                    ' Only objects enumerated for this host and class are processed, matching the
                    ' filter QuickReportCollectData used for its count.
                    rsADEnumeration.Open("Select * from tblADEnum where [HostName] = " & DirectoryUtilities.Quotes(m_strHostname) & " And [ClassName] = " & DirectoryUtilities.Quotes(m_strClassName), objADEnumeration, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockReadOnly)
                    If rsADEnumeration.state Then
                        '
                        ' Add entries to the report table
                        '
                        While Not m_blnUserCancel And Not rsADEnumeration.EOF
                            ' Pumps pending window messages only when input is waiting, which lets
                            ' the cancel event run and set m_blnUserCancel between objects.
                            If DirectoryConstants.GetInputState() <> 0 Then System.Windows.Forms.Application.DoEvents()
                            ' If ADsOpenObject fails, objErrorInfo carries the error code and text
                            ' into the Else branch.
                            strObjectADsPath = rsADEnumeration("adspath").Value
                            Err.Clear()
                            Err.Clear()
                            ' On success objADsObject holds the bound object. On failure objErrorInfo
                            ' holds the error code at index 0 and the text at index 1.
                            If DirectoryUtilities.ADsOpenObject(strObjectADsPath, strBindUserName, m_strConnectAsPassword, objADsObject, objErrorInfo) = True Then
                                ' The cancel button stays enabled during this loop, so the flag
                                ' can change after any object.
                                objProcessingDlg.SetReportItemDescription("Processing: " & rsADEnumeration("Name").Value)

                                Err.Clear()
                                ' Loads the listed attributes into the ADSI property cache in one
                                ' request before the individual Get calls.
                                objADsObject.GetInfoEx(New Object() {"name", "objectGUID", "objectSID", "cn", "canonicalName", "distinguishedname", "mail", "whenCreated", "whenChanged"}, 0)
                                Err.Clear()

                                Dim strObjectName As String = String.Empty
                                ' If cn is missing, the swallowed error leaves the name empty, and
                                ' the next check falls back to the name attribute.
                                strObjectName = Trim(CStr(objADsObject.Get("cn")))
                                If DirectoryUtilities.ISEmpty(strObjectName) Then
                                    ' If cn user attribute is not set then get the value of name user attribute
                                    Err.Clear()
                                    strObjectName = objADsObject.get("name")
                                End If
                                Err.Clear()

                                Dim strGUIDString As String = String.Empty
                                ' The GUID and SID strings are converted only when their Get
                                ' succeeded. Otherwise they stay empty and the row stores empty
                                ' strings.
                                objByteArray = objADsObject.Get("objectGUID")
                                If Err.Number = 0 Then
                                    DirectoryUtilities.GetStringGUID(objByteArray, strGUIDString)
                                    If Not IsNothing(objByteArray) Then
                                        objByteArray = Nothing
                                    End If
                                End If
                                Err.Clear()

                                Dim strSid As String = String.Empty
                                objSID = objADsObject.Get("objectSID")
                                If Err.Number = 0 Then
                                    DirectoryUtilities.GetStringSID(objSID, strSid)
                                    If Not IsNothing(objSID) Then
                                        objSID = Nothing
                                    End If
                                End If
                                Err.Clear()

                                Dim strCanonicalName As String = String.Empty
                                strCanonicalName = objADsObject.Get("canonicalName")
                                ' When canonicalName cannot be read, the distinguishedName column
                                ' from the enumeration row is stored in its place.
                                If Err.Number <> 0 Then
                                    strCanonicalName = rsADEnumeration("distinguishedName").Value
                                End If
                                Err.Clear()

                                Dim email As String = String.Empty
                                ' A missing mail or description value leaves the empty default in
                                ' place instead of stopping the row.
                                email = Trim(CStr(objADsObject.Get("mail")))
                                Err.Clear()

                                Dim strDescription As String = String.Empty
                                strDescription = Trim(CStr(objADsObject.Get("description")))
                                Err.Clear()


                                ' #1/1/1601# marks "no value". If CDate or Get fails, the
                                ' assignment is skipped and the marker remains.
                                Dim dtmDateCreated As Date = #1/1/1601#
                                dtmDateCreated = CDate(objADsObject.Get("whenCreated"))

                                If dtmDateCreated <> #1/1/1601# Then
                                    dtmDateCreated = DateAdd(DateInterval.Minute, D, dtmDateCreated)
                                    dtmDateCreated = DateAdd(DateInterval.Minute, C, dtmDateCreated)

                                End If
                                Err.Clear()

                                Dim dtmLastModified As Date = #1/1/1601#
                                dtmLastModified = CDate(objADsObject.Get("whenChanged"))

                                If dtmDateCreated <> #1/1/1601# Then
                                    dtmLastModified = DateAdd(DateInterval.Minute, D, dtmLastModified)
                                    dtmLastModified = DateAdd(DateInterval.Minute, C, dtmLastModified)
                                End If
                                ' Errors are cleared just before AddNew so that the check after
                                ' Update reflects only the insert.
                                Err.Clear()
                                Err.Clear()

                                ' save the object to the results database
                                rsReport.AddNew()

                                ' The column names, spaces included, must match the report table
                                ' fetched by the 1=2 query.
                                rsReport("DomainName") = m_strDomainName
                                rsReport("HostName") = m_strHostname
                                rsReport("Object Name") = strObjectName
                                rsReport("Object GUID") = strGUIDString
                                rsReport("Object SID") = strSid
                                rsReport("Fully qualified domain name of object") = strCanonicalName
                                rsReport("E-mail").Value = email
                                rsReport("Description").Value = strDescription
                                ' Dates still equal to the marker are not written, so those
                                ' columns keep the table's default.
                                If dtmDateCreated <> #1/1/1601# Then
                                    rsReport("Created") = dtmDateCreated
                                End If
                                If dtmLastModified <> #1/1/1601# Then
                                    rsReport("Modified") = dtmLastModified
                                End If
                                rsReport.Update()

                                ' A failed insert is logged and cancelled, and the loop continues
                                ' with the next object.
                                If Err.Number Then
                                    DirectoryUtilities.WriteToLog(Err.Number, Err.Description, MODULE_NAME, GetReportResultID(m_strClassName, m_strReportID))
                                    rsReport.CancelUpdate()
                                End If
                            Else
                                ' A failed bind is recorded against the report and the object path
                                ' instead of adding a row.
                                Call DirectoryUtilities.SetErrorInfo(m_systemContext, m_strHostname, m_strHostname, m_strReportID, "Bind to: " & strObjectADsPath, CInt(objErrorInfo(0)), CStr(objErrorInfo(1)), MODULE_NAME, GetReportResultID(m_strClassName, m_strReportID))
                                ' A critical error code ends the whole loop, skipping all
                                ' remaining objects. Other bind errors only skip the current
                                ' object.
                                If DirectoryUtilities.IsCriticalErrorCode(CInt(objErrorInfo(0))) Then
                                    Exit While
                                End If

                                If Not IsNothing(objErrorInfo) Then
                                    objErrorInfo = Nothing
                                End If
                            End If
                            ' Runs after both branches, so a failed bind never stalls the loop on
                            ' the same row.
                            rsADEnumeration.MoveNext()
                        End While
                    End If
                End If
            End If

        End If

        ' Each close is guarded by state. An object that was never created raises an error here,
        ' and On Error Resume Next skips it.
        If objADEnumeration.state Then
            objADEnumeration.Close()
        End If

        If rsADEnumeration.state Then
            rsADEnumeration.Close()
        End If

        If objOUReport.state Then
            objOUReport.Close()
        End If

        If rsReport.state Then
            rsReport.Close()
        End If


        If Not IsNothing(objErrorInfo) Then
            objErrorInfo = Nothing
        End If
        If Not IsNothing(objByteArray) Then
            objByteArray = Nothing
        End If
        If Not IsNothing(objSID) Then
            objSID = Nothing
        End If

        objADsObject = Nothing
        objADEnumeration = Nothing
        rsADEnumeration = Nothing
        objOUReport = Nothing
        rsReport = Nothing
        Exit Sub
        MsgBox(Err.Description, , "GetCustomQueryGeneralProp - Error")
        Resume Next
    End Sub

    ''' <summary>
    ''' Only the text after the first dash in reportID is kept. Example: class "user" with
    ''' "QCustom-7" gives "user-7", "A-B-C" gives "user-B-C", and "Q1" gives just "user".
    ''' </summary>
    Private Function GetReportResultID(ByVal className As String, ByVal reportID As String) As String
        Dim fullReportID As String

        If reportID.Contains("-") Then
            fullReportID = className + "-" + reportID.Substring(reportID.IndexOf("-") + 1)
        Else
            fullReportID = className
        End If
        Return fullReportID
    End Function

    ''' <summary>
    ''' objTable is ByRef because an unknown report ID sets the caller's reference to Nothing.
    ''' </summary>
    Private Sub SetReportHeader(ByVal strReportID As String, ByRef objTable As DataTable)
        Dim objException As Exception
        Try
            ' A null table is logged and left alone. Otherwise its existing columns are cleared
            ' before the new header is built.
            If objTable Is Nothing Then
                Call DirectoryUtilities.WriteToLog(Err.Number, "DataTable is Nothing", "mGlob-DataCom", "SetReportHeader")
                Exit Sub
            End If
            objTable.Columns.Clear()

            ' Only "Custom Queries Settings" has a header: six string columns and a Boolean
            ' ONELEVEL column.
            Select Case strReportID
                Case "Custom Queries Settings"
                    objTable.Columns.Add("HostName", Type.GetType("System.String"))
                    objTable.Columns.Add("DomainName", Type.GetType("System.String"))
                    objTable.Columns.Add("Name", Type.GetType("System.String"))
                    objTable.Columns.Add("Description", Type.GetType("System.String"))
                    objTable.Columns.Add("DN", Type.GetType("System.String"))
                    objTable.Columns.Add("LDAPQUERY", Type.GetType("System.String"))
                    objTable.Columns.Add("ONELEVEL", Type.GetType("System.Boolean"))


                Case Else
                    objTable = Nothing
            End Select
        Catch e As Exception
            objException = e
            Call DirectoryUtilities.WriteToLog(Err.Number, objException.Message, "mGlob-DataCom", "SetReportHeader")
        Finally
        End Try
    End Sub

    Property QuickReportID() As String
        Get

            Return m_strQuickReportID
        End Get
        Set(ByVal value As String)
            m_strQuickReportID = value
        End Set
    End Property
    Private m_strQuickReportID As String

    ''' <summary>
    ''' Returns True only when tblADEnum holds at least one row for this host and class. Any
    ''' exception is logged, treated as a cancel and returns False.
    ''' </summary>
    Private Function QuickReportCollectData() As Boolean
        Dim objEx As Exception
        Dim strFullyQualifiedDomainName As String = ""
        Dim strCustomQueryID As String
        Try
            Dim strCustomQueryTitle As String = String.Empty
            Dim strCustomQueryConstraint As String = String.Empty
            '
            ' Enumerate The Contents of the Custom Query
            '
            objProcessingDlg.SetReportItemDescription("Enumerating directory structure. Please wait...")
            ' The split overwrites QuickReportID with its first part, so "QCustom-5" becomes
            ' "QCustom" with query ID "5". A second call without resetting the property sees no
            ' dash and has no query ID.
            If m_strQuickReportID.Contains("-") Then
                Dim strID() As String
                strID = m_strQuickReportID.Split("-"c)
                m_strQuickReportID = strID(0)
                strCustomQueryID = strID(1)
            End If

            ' Other quick report IDs skip enumeration and rely on rows already present in
            ' tblADEnum.
            If m_strQuickReportID = "QCustom" Then
                Dim blnOneLevel() As String
                Dim arrLDAPQuery() As String
                ' Fills the title, the LDAP query array and a parallel array of one-level flags
                ' stored as strings. The two arrays are indexed together below.
                DirectoryUtilities.GetCustomQueryDetailsFromDB(strCustomQueryID, m_strReportID, strCustomQueryTitle, arrLDAPQuery, blnOneLevel, m_strInstallFolder)
                strFullyQualifiedDomainName = strCustomQueryTitle
                ' Clears earlier rows for this class, for every host, before re-enumerating, so
                ' repeated runs do not duplicate objects.
                DirectoryUtilities.DeleteTableRows("tblADEnum", DirectoryUtilities.CurrentPath(m_strADEnumerationDBName), "[ClassName]=" & DirectoryUtilities.Quotes(m_strClassName))
                If Not arrLDAPQuery Is Nothing Then
                    For i As Integer = 0 To arrLDAPQuery.Length - 1
                        ' The flag string is converted to Boolean. True passes constraint "1" and
                        ' False passes "2" to EnumerateDirectoryStructure.
                        If blnOneLevel(i) Then
                            strCustomQueryConstraint = 1
                        Else
                            strCustomQueryConstraint = 2
                        End If
                        ' Each query appends its results to tblADEnum under this class name, which
                        ' later feeds the count and UpdateObjectClass.
                        DirectoryUtilities.EnumerateDirectoryStructure(arrLDAPQuery(i), m_strHostname, m_strDomainName, m_strConnectAsUser, m_strConnectAsPassword, m_strClassName, strCustomQueryTitle, strCustomQueryConstraint, m_strADEnumerationDBName, m_strQuickReportID)
                    Next
                End If
            End If
            '
            ' Has the object been enumerated
            '
            Dim lngCount As Long
            lngCount = DirectoryUtilities.GetRecordCount("tblADEnum", m_strADEnumerationDBName, "[HostName] = " & DirectoryUtilities.Quotes(m_strHostname) _
                & " and [ClassName] = " & DirectoryUtilities.Quotes(m_strClassName))
            ' With no rows, PrepareReport skips the per-object pass.
            If lngCount = 0 Then
                Return False
            End If
            Return True
        Catch objEx
            DirectoryUtilities.WriteToLog(Err.Number, objEx.Message, MODULE_NAME, GetReportResultID(m_strClassName, m_strReportID))
            ' Setting the cancel flag on failure stops the row loop. It also keeps PrepareReport
            ' from forcing the error flag, so the status is then written as "C".
            m_blnUserCancel = True
            Return False
        End Try
    End Function
    '
    '   Cancel Report Collection
    '
    Private Sub objProcessingDlg_onReportCollectionCanceled() Handles objProcessingDlg.onReportCollectionCanceled
        ' Only sets the flag. The running loop notices it before the next object once DoEvents has
        ' delivered the event.
        m_blnUserCancel = True
    End Sub
End Class
End Namespace
