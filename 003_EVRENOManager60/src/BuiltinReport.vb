Imports System.Windows.Forms
Imports EvrenoReporting
Imports EVRENOManager60.Support.Common

Public Class BuiltinReport

    Const MODULE_NAME As String = "BuiltinReport"
    Private strAppPath As String
    Private strConnectAsUser As String
    Private strDomainName As String
    Private strConnectAsPassword As String
    Private strHostName As String
    Private strDBPath As String
    Private strOutFileName As String
    Private strTargetHostName As String
    Private strAppInstallFolderPath As String
    Private objBuiltinReportItemObject As Object

#Region "Properties"

    Public Property AppInstallFolderPath() As String
        Get
            AppInstallFolderPath = strAppInstallFolderPath
        End Get
        Set(ByVal Value As String)
            strAppInstallFolderPath = Value
        End Set
    End Property

    Public Property TargetHostName() As String
        Get
            TargetHostName = strTargetHostName
        End Get
        Set(ByVal Value As String)
            strTargetHostName = Value
        End Set
    End Property

    Public Property AppPath() As String
        Get
            AppPath = strAppPath
        End Get
        Set(ByVal Value As String)
            strAppPath = Value
            ' This also sets the shared gstrAppPath, so every user of EvrenoConstants sees the new
            ' value.
            EvrenoConstants.gstrAppPath = Value
        End Set
    End Property

    Public WriteOnly Property HostName() As String
        Set(ByVal Value As String)
            strHostName = Value
        End Set
    End Property

    Public WriteOnly Property ConnectAsPassword() As String
        Set(ByVal Value As String)
            strConnectAsPassword = Value
        End Set
    End Property

    Public WriteOnly Property DomainName() As String
        Set(ByVal Value As String)
            strDomainName = Value
        End Set
    End Property

    Public WriteOnly Property ConnectAsUser() As String
        Set(ByVal Value As String)
            strConnectAsUser = Value
        End Set
    End Property

    Public Property BuiltinReportItemObject() As Object
        Get
            BuiltinReportItemObject = objBuiltinReportItemObject
        End Get
        Set(ByVal Value As Object)
            objBuiltinReportItemObject = Value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' The result comes back through objBRItemObject. An empty class name leaves it untouched, and
    ''' errors are logged rather than raised.
    ''' </summary>
    Public Sub GetBuiltinReportItemObject(ByVal ADObjectClassName As String, ByVal ReportID As String, ByRef objBRItemObject As Object)
        Dim objClass As Object

        Try
            If Not ReportDatabaseUtilities.ISEmpty(ADObjectClassName) Then
                objClass = ReportDatabaseUtilities.CreateAppropriteClassObject(ADObjectClassName)

                If Not objClass Is Nothing Then
                    ' initialize the class object members
                    objClass.AppPath = AppPath
                    objClass.AppInstallFolderPath = AppInstallFolderPath

                    objClass.GetBRItemObjectForSelectedBRReport(ReportID, objBRItemObject)
                End If
            End If
        Catch ex As Exception
            ReportDatabaseUtilities.WriteToLog(0, ex.Message, MODULE_NAME, "GetBuiltinReportItemObject")
        Finally
            objClass = Nothing
        End Try

    End Sub

    ' function calls the respective reports collect functions and returns true if the collect is successful
    Public Function Collect(ByRef strCollectionStatus As String, ByVal strADObjectClassName As String, _
                            ByVal strReportID As String, ByVal iReportType As Short, _
                            ByVal strDatabaseName As String, ByVal lngWndHandle As Integer, _
                            ByVal blnRefreshData As Boolean, ByVal IsScheduleMode As Boolean) As Boolean

        On Error GoTo Err_Handler

        Dim objClass As Object = Nothing
        Dim strPrimaryReportID As Object = ""
        Dim conIndexCounter As Short
        Dim blnDataCollectionResult, blnHasCriticalErrorOccurred As Boolean
        Dim msgboxResult As DialogResult
        Dim blnIsRefreshed As Boolean
        Dim blnIsADFSObject As Boolean

        ' remember the database path
        If ReportDatabaseUtilities.ISEmpty(strDBPath) Then
            SetDBPath(strDatabaseName)
        End If

        blnIsRefreshed = False
        blnDataCollectionResult = False
        blnHasCriticalErrorOccurred = False
        ' Every early Exit Function below returns False.
        Collect = False

        ' if its not a refresh, then check whether collection has already been done or if it has been refreshed.
        If Not blnRefreshData Then
            If strCollectionStatus = "Canceled" Then
                ' do not refresh just return
                If Not lngWndHandle = 0 Then
                    msgboxResult = MessageBox.Show("The previous data collection was canceled." & vbCrLf _
                                                    & "Do you want to refresh data?", "EVRENO", MessageBoxButtons.YesNo, _
                                                    MessageBoxIcon.Question)
                    If msgboxResult = DialogResult.No Then
                        Exit Function
                    Else
                        ' if data is already collected but user wants to refresh it
                        blnIsRefreshed = True
                    End If
                Else
                    Exit Function
                End If
            End If
        End If

        If blnRefreshData = True Or blnIsRefreshed = True Then
            ' Dir$ is given the read-only, hidden, system and archive attributes so that a file
            ' carrying any of them is still found and deleted before recollection.
            If Len(Dir$(ReportDatabaseUtilities.CurrentPath(strDatabaseName), FileAttribute.ReadOnly Or FileAttribute.Hidden Or FileAttribute.System Or FileAttribute.Archive)) <> 0 Then
                ReportDatabaseUtilities.DeleteFile(ReportDatabaseUtilities.CurrentPath(strDatabaseName))
            End If
        End If

        ' A status of "Done" skips collection unless a refresh was asked for, and the call still
        ' returns True. If the user agreed to refresh after a cancel, the status is still
        ' "Canceled", so collection runs.
        If Not strCollectionStatus = "Done" Or blnRefreshData = True Then

            ' check the AD object class name, create appropriate object instance
            If Not ReportDatabaseUtilities.ISEmpty(strADObjectClassName) Then
                ' Class names are matched without regard to case. An unknown name leaves objClass
                ' as Nothing, and Collect returns False.
                Select Case LCase(strADObjectClassName)
                    Case LCase("Domain"), LCase("Site")
                        ' if the object class is domain, create the ForestReport class
                        objClass = New ForestReport
                    Case LCase("OrganizationalUnit")
                        ' if the object class is OU, create the objOrganizationalUnit class
                        objClass = New OrganizationalUnit
                    Case LCase("ComputerAccount")
                        objClass = New ComputerAccount
                    Case LCase("User")
                        objClass = New User
                    Case LCase("Group")
                        objClass = New Group(False)
                    Case LCase("Contact")
                        objClass = New Contact
                    Case LCase("GroupPolicyObject")
                        blnIsADFSObject = True
                        objClass = New GroupPolicyObject
                    Case LCase("WMIFilter")
                        blnIsADFSObject = True
                        objClass = New WMIFilter
                    Case LCase("PasswordSettingsObject")
                        objClass = New PasswordSettingsObject
                    Case LCase("ForeignSecurityPrincipal")
                        objClass = New ForeignSecurityPrincipal
                End Select

                ' initialize the class object members
                If Not objClass Is Nothing Then
                    ' The connection settings and credentials set on this object are handed to the
                    ' collector before it runs.
                    objClass.HostName = strHostName
                    objClass.TargetHostName = strTargetHostName
                    objClass.DomainName = strDomainName
                    objClass.ConnectAsUser = strConnectAsUser
                    objClass.ConnectAsPassword = strConnectAsPassword
                    objClass.AppPath = strAppPath


                    ' Domain and Site take the forest path below. Every other class needs CheckDB
                    ' to pass first, or nothing is collected and the result stays False.
                    If Not strADObjectClassName.ToLower() = "Domain".ToLower() And Not strADObjectClassName.ToLower() = "Site".ToLower() Then

                        ' if the corresponding database is missing, then do not display the database availability error this time
                        If objClass.CheckDB(ReportDatabaseUtilities.CurrentPath(strDatabaseName)) Then

                            ' PrimaryReportID is read as an array and walked from LBound to
                            ' UBound. BuiltinReportItemObject must be set before Collect; if it is
                            ' not, the error is logged and False is returned.
                            strPrimaryReportID = objBuiltinReportItemObject.PrimaryReportID
                            If Not strPrimaryReportID Is Nothing Then
                                ' based on primary report id invoke the Collect method of the class instance objClass
                                For conIndexCounter = LBound(strPrimaryReportID) To UBound(strPrimaryReportID)
                                    objClass.Collect(strCollectionStatus, strPrimaryReportID(conIndexCounter), _
                                        ReportTypeEnum.ReportTypeObjectReport, strDatabaseName, lngWndHandle, blnRefreshData, IsScheduleMode)
                                    blnDataCollectionResult = True

                                    ' check whether critical error like Access denied or object not found has occured or not
                                    ' check for the error only for that particular report collection
                                    blnHasCriticalErrorOccurred = Me.HasCriticalErrorOccurred(strPrimaryReportID(conIndexCounter))

                                    ' if a critical error has occured while collecting the report
                                    ' then stop the data collection process
                                    If blnIsADFSObject Then
                                        If blnHasCriticalErrorOccurred = False Then
                                            blnHasCriticalErrorOccurred = Me.HasCriticalDataCollectionErrorOccurred(strDatabaseName, strPrimaryReportID(conIndexCounter))
                                        End If
                                    End If

                                    ' The loop stops at the first critical error or cancellation,
                                    ' so the remaining primary reports are not collected. The
                                    ' status is checked after every report, so a "Canceled" value
                                    ' that comes back from the collector takes effect straight
                                    ' away.
                                    If blnHasCriticalErrorOccurred Or Not blnDataCollectionResult Or strCollectionStatus = "Canceled" Then
                                        Exit For
                                    End If
                                Next conIndexCounter
                            End If
                        End If
                    Else
                        strPrimaryReportID = objBuiltinReportItemObject.PrimaryReportID
                        If Not strPrimaryReportID Is Nothing Then
                            ' based on primary report id invoke the Collect method of the class instance objClass
                            For conIndexCounter = LBound(strPrimaryReportID) To UBound(strPrimaryReportID)
                                ' The forest collector also receives the class name, unlike the
                                ' object collectors above.
                                objClass.Collect(strCollectionStatus, strADObjectClassName, strPrimaryReportID(conIndexCounter), _
                                                 ReportTypeEnum.ReportTypeObjectBasedForestReport, strDatabaseName, _
                                                 lngWndHandle, _
                                                 blnRefreshData, IsScheduleMode)
                                blnDataCollectionResult = True

                                ' check whether critical error like Access denied or object not found has occured or not
                                ' check for the error only for that particular report collection
                                blnHasCriticalErrorOccurred = Me.HasCriticalErrorOccurred(strPrimaryReportID(conIndexCounter))

                                ' if a critical error has occured while collecting the report
                                ' then stop the data collection process
                                If blnIsADFSObject Then
                                    If blnHasCriticalErrorOccurred = False Then
                                        blnHasCriticalErrorOccurred = Me.HasCriticalDataCollectionErrorOccurred(strDatabaseName, strPrimaryReportID(conIndexCounter))
                                    End If
                                End If

                                If blnHasCriticalErrorOccurred Or Not blnDataCollectionResult Or strCollectionStatus = "Canceled" Then
                                    Exit For
                                End If
                            Next conIndexCounter
                        End If
                        ' Support multipledomain reports...
                        If ReportDatabaseUtilities.GetRecordCount("tblStatus", ReportDatabaseUtilities.CurrentPath(strDatabaseName), "") <> 0 Then
                            If ReportDatabaseUtilities.HasData("SELECT [ReportStatus] FROM tblStatus WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomainName) _
                                        & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHostName) & " AND [ReportStatus] = " & ReportDatabaseUtilities.Quotes("C"), _
                                        ReportDatabaseUtilities.CurrentPath(strDatabaseName)) Then
                                ' update the report status
                                strCollectionStatus = "Canceled"
                            Else
                                ' update the report status
                                strCollectionStatus = "Done"
                            End If

                        End If
                    End If
                End If

            End If
        Else
            blnDataCollectionResult = True
        End If

' The normal path and the error handler both end here, so the cleanup runs once either way.
SkipDataCollection:

        Collect = blnDataCollectionResult

        ' Release system resources
        objClass = Nothing

        ' Release system resources used by the objects
        If Not IsNothing(strPrimaryReportID) Then
            strPrimaryReportID = Nothing
        End If

        Exit Function

' Errors are logged, the result is forced to False, and control resumes at the cleanup label
' instead of being raised.
Err_Handler:
        ReportDatabaseUtilities.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "Collect")
        blnDataCollectionResult = False
        Resume SkipDataCollection
    End Function

    Private Sub SetDBPath(ByRef strPath As String)
        strDBPath = strPath
    End Sub

    ''' <summary>
    ''' An empty report id returns False without running a query. Only rows in EVRENOEnum.ark whose
    ''' ReportName equals the id are considered.
    ''' </summary>
    Public Function HasCriticalErrorOccurred(ByRef strPrimaryReportID As String) As Boolean

        Dim strQuery As String
        Dim blnRetValue As Boolean = False
        Dim blnHasCriticalError As Boolean

        If Not ReportDatabaseUtilities.ISEmpty(strPrimaryReportID) Then
            strQuery = "SELECT [ReportName] FROM [tblError] WHERE [ReportName] = " _
                    & ReportDatabaseUtilities.Quotes(strPrimaryReportID) _
                    & " AND ( [ErrorNumber] = -2147016646 OR [ErrorNumber] = -2147016689 OR [ErrorNumber] = -2147016672)"

            blnHasCriticalError = ReportDatabaseUtilities.HasData(strQuery, ReportDatabaseUtilities.CurrentPath("EVRENOEnum.ark"))
        End If

        blnRetValue = blnHasCriticalError

        Return blnRetValue

    End Function

    ''' <summary>
    ''' This matches the same error numbers as HasCriticalErrorOccurred plus 429. It reads the
    ''' database named by the caller, not EVRENOEnum.ark.
    ''' </summary>
    Public Function HasCriticalDataCollectionErrorOccurred(ByRef strDatabasePathName As String, ByRef strPrimaryReportID As String) As Boolean

        Dim strQuery As String
        Dim blnRetValue As Boolean = False
        Dim blnHasCriticalError As Boolean

        If Not ReportDatabaseUtilities.ISEmpty(strPrimaryReportID) Then
            strQuery = "SELECT [ReportName] FROM [tblError] WHERE [ReportName] = " _
                    & ReportDatabaseUtilities.Quotes(strPrimaryReportID) _
                    & " AND ( [ErrorNumber] = -2147016646 OR [ErrorNumber] = -2147016689 OR [ErrorNumber] = -2147016672" _
                    & " OR [ErrorNumber] = 429)"

            blnHasCriticalError = ReportDatabaseUtilities.HasData(strQuery, ReportDatabaseUtilities.CurrentPath(strDatabasePathName))
        End If

        blnRetValue = blnHasCriticalError

        Return blnRetValue

    End Function

    ''' <summary>
    ''' This builds a WHERE clause over the first label. The first parameter pair is always added,
    ''' even with a blank value. Later pairs are added only when their value is not blank. Each
    ''' further label is then joined to the first on every field in strarrFieldNames. Example: labels
    ''' (A, B), fields (Dom, Host), values (x, blank) gives "WHERE A.Dom = &lt;quoted x&gt; AND
    ''' A.Dom = B.Dom AND A.Host = B.Host".
    ''' </summary>
    Private Overloads Function ConstructQuery(ByRef arrOfSelectedLabels As Object, _
                                ByRef strarrFieldNames() As String, _
                                ByRef strarrFieldValues() As String) As String

        Dim ShortInd As Short
        Dim ShortIndex As Short
        Dim strSQL As String = ""
        Dim strSQLCriteria As String = String.Empty

        ' If any argument is Nothing, an empty string is returned.
        If Not IsNothing(arrOfSelectedLabels) And Not IsNothing(strarrFieldNames) And Not IsNothing(strarrFieldValues) Then
            ' Loop Accross all the collections for primary report id
            For ShortInd = 0 To UBound(strarrFieldNames)
                ' add the corresponding data field
                If ShortInd = 0 Then
                    strSQL = "WHERE " & arrOfSelectedLabels(0) & "." _
                        & strarrFieldNames(ShortInd) & " = " & ReportDatabaseUtilities.Quotes(strarrFieldValues(ShortInd))
                Else
                    ' add the corresponding data field
                    If Not ReportDatabaseUtilities.ISEmpty(Trim$(strarrFieldValues(ShortInd))) Then
                        strSQL = strSQL & " AND " & arrOfSelectedLabels(0) & "." _
                            & strarrFieldNames(ShortInd) & " = " & ReportDatabaseUtilities.Quotes(strarrFieldValues(ShortInd))
                    End If
                End If
            Next

            If UBound(arrOfSelectedLabels) > 0 Then
                ' add the corresponding data field
                For ShortIndex = 1 To UBound(arrOfSelectedLabels)
                    For ShortInd = 0 To UBound(strarrFieldNames)
                        strSQL = strSQL & " AND " & arrOfSelectedLabels(0) & "." _
                                            & strarrFieldNames(ShortInd) & " = " _
                                            & arrOfSelectedLabels(ShortIndex) & "." _
                                            & strarrFieldNames(ShortInd)
                    Next
                Next ShortIndex
            End If

            strSQLCriteria = strSQL
        End If

        Return strSQLCriteria

    End Function

    'This property assumes that database has already been created
    Public ReadOnly Property Query(ByVal strReportID As String, ByVal strADObjectClassName As String, ByVal strDBName As String) As String
        Get
            Dim objClass As Object
            Dim strSQLQuery As String = String.Empty

            Try
                ' create an instance of class based on the given report id
                objClass = ReportDatabaseUtilities.CreateAppropriteClassObject(strADObjectClassName)

                ' call report specific function to get sql query with generic parameters for headers
                strSQLQuery = objClass.GetBuiltinReportSQLQuery(strDomainName, strHostName, strDBName, objBuiltinReportItemObject)
            Catch ex As Exception
                ReportDatabaseUtilities.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "Query")
            Finally
                objClass = Nothing
            End Try

            Return strSQLQuery
        End Get
    End Property

    ''' <summary>
    ''' An empty string is returned when the fields cannot be consolidated or the lookup throws.
    ''' Finally makes sure the return value is always assigned.
    ''' </summary>
    Public ReadOnly Property Fields(ByVal strReportID As String, ByVal strBRParametersDBName As String) As String
        Get
            Dim strALLSelectedFields As String = ""

            Try
                strALLSelectedFields = String.Empty
                If Not ReportDatabaseUtilities.GetConsolidatedFieldsForBuiltinReport(strReportID, strBRParametersDBName, strALLSelectedFields) Then
                    strALLSelectedFields = String.Empty
                End If
            Catch ex As Exception
                ReportDatabaseUtilities.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "Fields")
            Finally
                Fields = strALLSelectedFields
            End Try
        End Get
    End Property

    Public ReadOnly Property GetAllFields(ByVal strReportID As String, ByVal strBRParametersDBName As String)
        Get
            Dim strALLSelectedFields As String = ""
            Dim arrOfSelectedFields As Object

            Try
                If ReportDatabaseUtilities.GetConsolidatedFieldsForBuiltinReport(strReportID, strBRParametersDBName, strALLSelectedFields) Then
                    ' The brackets are removed so that callers get plain names. Example:
                    ' "[Name],[Mail]" becomes "Name,Mail", which splits into Name and Mail.
                    strALLSelectedFields = strALLSelectedFields.Replace("[", String.Empty)
                    strALLSelectedFields = strALLSelectedFields.Replace("]", String.Empty)
                    arrOfSelectedFields = strALLSelectedFields.Split(","c)
                End If

                arrOfSelectedFields = Split(strALLSelectedFields, ",")
            Catch ex As Exception
                ReportDatabaseUtilities.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetAllFields")
            Finally
                GetAllFields = arrOfSelectedFields
            End Try
        End Get
    End Property

End Class
