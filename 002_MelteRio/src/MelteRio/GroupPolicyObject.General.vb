' Collects Group Policy objects and turns them into rows for the general-properties report.
' EnumerateGroupPolicyObjects runs a GPMC search for either GPOs or SOMs. StoreGpoListInDatabase
' copies each GPO's ID and display name into tblADEnum, tagged with host, class and enumerator id
' 2. GetGPOGeneralProperties then reads back the rows matching _targetHost, _className and id 2,
' binds each GPO through GpoProvider and writes one row per GPO into _tableName. GetReportName
' supplies the display names used in progress text and error logs. A failure on one item is logged
' and that item skipped, so the loop moves on to the remaining objects.
Imports System.Windows.Forms
Imports ActiveDirectory

Namespace MelteRio
Partial Public Class GroupPolicyObject

#Region " Member Variables And Constants "

    'Declare object
#End Region

#Region " GPO Help Methods "

    ''' <summary>
    ''' Returns True when the search ran, with the result in pobjGPOColl. On an error it returns
    ''' False and fills pvarErrArray with the error number at index 0 and a friendly message at
    ''' index 1.
    ''' </summary>
    Private Function EnumerateGroupPolicyObjects(ByVal pstrHostName As String, _
                  ByVal pstrDomainName As String, _
                  ByVal pstrADConnString As String, _
                  ByRef pobjADsCollection As Object, _
                  ByRef pobjSearchCriteria As GPMGMTLib.GPMSearchCriteria, _
                  ByRef pobjGPOColl As Object, _
                  ByRef pvarErrArray As Object, _
                  ByVal enumSearchObjectType As DirectoryConstants.GpoSearchObjectType) As Boolean
        On Error GoTo ErrHandler
        ' Clearing the output first means a caller never sees a collection left over from an
        ' earlier call, whether the call fails or returns early.
        pobjGPOColl = Nothing

        ' When the collection object is Nothing, the function keeps the Boolean default of False
        ' and does no search.
        If Not pobjADsCollection Is Nothing Then

            ' True is set before the criteria and type checks. So Nothing criteria, or a type
            ' other than GPOs or SOMs, still returns True with pobjGPOColl left as Nothing.
            EnumerateGroupPolicyObjects = True

            If Not pobjSearchCriteria Is Nothing Then
                If enumSearchObjectType = DirectoryConstants.GpoSearchObjectType.SearchObjectTypeGPOs Then
                    pobjGPOColl = pobjADsCollection.SearchGPOs(pobjSearchCriteria)
                    EnumerateGroupPolicyObjects = True
                ElseIf enumSearchObjectType = DirectoryConstants.GpoSearchObjectType.SearchObjectTypeSOMs Then
                    pobjGPOColl = pobjADsCollection.SearchSOMs(pobjSearchCriteria)
                    EnumerateGroupPolicyObjects = True
                End If
            End If
        End If
ExitHere:
        Exit Function
ErrHandler:
        Dim lngErrNum As Integer
        Dim strErrDescription As String
        ' Number and description are copied at once, because calling WriteToLog could reset Err.
        lngErrNum = Err.Number
        strErrDescription = Err.Description
        Call DirectoryUtilities.WriteToLog(lngErrNum, strErrDescription, "GroupPolicyObject", "EnumerateGroupPolicyObjects")
        ' The raw description goes only to the log; the caller gets the friendlier message from
        ' GetErrorMessage in slot 1.
        strErrDescription = DirectoryUtilities.GetErrorMessage(lngErrNum, "Group Policy Object")
        pvarErrArray = New Object(1) {}
        pvarErrArray(0) = lngErrNum
        pvarErrArray(1) = strErrDescription
        EnumerateGroupPolicyObjects = False
        Resume ExitHere

    End Function

    ''' <summary>
    ''' This function stores the GPO's info fetched from GPMC object in temp database.
    ''' </summary>
    Private Sub StoreGpoListInDatabase(ByVal pstrHostName As String, _
                                      ByVal pstrClassName As String, _
                                      ByVal pstrADConnString As String, _
                                      ByRef pobjGpoColl As Object)
        On Error GoTo ErrHandler

        Dim objGPO As Object
        Dim objADOADConnection As Object = Nothing
        Dim objADOTempRecordset As Object = Nothing

        ' A Nothing collection skips all work and falls through to cleanup, where both objects are
        ' still Nothing.
        If Not pobjGpoColl Is Nothing Then
            If Not DirectoryUtilities.OpenConnection(objADOADConnection, pstrADConnString) Then
                GoTo ExitHere
            End If

            ' The WHERE 1=2 filter opens an empty recordset that still carries the table's
            ' columns, so AddNew can append rows without reading existing data.
            If Not DirectoryUtilities.OpenRecordSet(objADOTempRecordset, _
                                  "SELECT * FROM [tblADEnum] WHERE 1=2", _
                                    objADOADConnection, _
                                  DirectoryConstants.CursorType.adOpenForwardOnly, _
                                  DirectoryConstants.LockType.adLockOptimistic, _
                                  DirectoryConstants.CursorLocation.adUseServer) Then
                GoTo ExitHere
            End If

            ' A failure on one GPO is logged and its row cancelled, and the loop continues.
            On Error Resume Next
            ' Rows are written with enumerator id 2, the same value GetGPOGeneralProperties
            ' filters on when it reads them back.
            For Each objGPO In pobjGpoColl
                ' Letting queued window messages run keeps the form responsive while a large
                ' collection is walked.
                If DirectoryConstants.GetInputState <> 0 Then Application.DoEvents()
                Err.Clear()
                objADOTempRecordset.AddNew()
                objADOTempRecordset("HostName") = pstrHostName
                ' The GPO's ID is stored in the DistinguishedName column. GetGPOGeneralProperties
                ' later passes that column to GpoProvider.GetGPO.
                objADOTempRecordset("DistinguishedName") = objGPO.ID
                objADOTempRecordset("Name") = objGPO.DisplayName
                objADOTempRecordset("ClassName") = pstrClassName
                objADOTempRecordset("Enumerator Id") = 2S
                ' Update runs only if every field assignment succeeded. If Update itself fails,
                ' the check below catches that too.
                If Err.Number = 0 Then objADOTempRecordset.Update()
                If Err.Number <> 0 Then
                    Call DirectoryUtilities.WriteToLog(Err.Number, Err.Description, "GroupPolicyObject", "StoreGpoListInDatabase")
                    ' CancelUpdate discards the half-built row, so the next AddNew starts clean
                    ' rather than carrying bad values forward.
                    objADOTempRecordset.CancelUpdate()
                End If
            Next objGPO
            ' The normal handler is restored after the loop, so a failure during cleanup setup is
            ' logged instead of ignored.
            On Error GoTo ErrHandler
        End If

ExitHere:
        ' Cleanup runs on every path: the normal end, an early GoTo when opening fails, and a
        ' Resume from the handler.
        DirectoryUtilities.CloseConnection(objADOADConnection)
        Call DirectoryUtilities.CloseRecordset(objADOTempRecordset, True)

        Exit Sub
ErrHandler:
        Call DirectoryUtilities.WriteToLog(Err.Number, Err.Description, "GroupPolicyObject", "StoreGpoListInDatabase")
        Resume ExitHere
    End Sub

    ''' <summary>
    ''' This function gets the report name readable by user
    ''' </summary>
    ''' <param name="strReportID">strReportID is Report ID</param>
    Public Function GetReportName(ByRef strReportID As String) As String
        ' The match is exact and case-sensitive. GeneralReportId and SomLinksReportId are
        ' constants compared like the literal ids.
        Select Case strReportID

            Case GeneralReportId
                GetReportName = "Group Policy Objects-General"

            Case "GroupPolicyObjectReport2"
                GetReportName = "Group Policy Objects-Links"

            Case "GroupPolicyObjectReport3"
                GetReportName = "Group Policy Objects-Security Filtering"

            Case "GroupPolicyObjectReport4"
                GetReportName = "Group Policy Objects-Security"

            Case "GroupPolicyObjectReport5"
                GetReportName = "Group Policy Objects-Auditing"

            Case "GroupPolicyObjectReport8"
                GetReportName = "Group Policy Objects-Comment"

            Case "GroupPolicyObjectReport6"
                GetReportName = "Group Policy Objects-Deleted Objects"

            Case SomLinksReportId
                GetReportName = "Group Policy Objects-SOM Links"

            ' All four security ids share one display name, as do the four auditing ids below.
            Case "BRSecurityReport1", "BRSecurityReport2", "BRSecurityReport3", "BRSecurityReport4"
                GetReportName = "GroupPolicyObject-Security Reports"

            Case "BRAuditingReport1", "BRAuditingReport2", "BRAuditingReport3", "BRAuditingReport4"
                GetReportName = "GroupPolicyObject-Auditing Reports"

            Case Else
                ' Unknown ids still get a readable name. For example, "GroupPolicyObjectReport7"
                ' becomes "Group Policy Objects-GroupPolicyObjectReport7".
                GetReportName = "Group Policy Objects-" & strReportID

        End Select

    End Function

    ''' <summary>
    ''' This function collects GPO's general info.
    ''' </summary>
    ''' <param name="strADConnString">Pass AD connection string</param>
    ''' <param name="strDBConnString">Pass database connection string</param>
    ''' <param name="strUserName">User name used to bind.</param>
    Private Sub GetGPOGeneralProperties(ByRef strADConnString As String, ByRef strDBConnString As String, ByRef strUserName As String)

        ' Under Resume Next, a failed property read leaves the variable holding whatever was
        ' assigned just before it. That is why each field is reset to empty, or to the 1601
        ' sentinel, right before being read.
        On Error Resume Next

        'property to be fetched
        Dim strGpoDisplayName As String
        Dim strGpoDomainName As String
        Dim strGpoCanonicalname As String
        Dim strGpoCreationDate As Date
        Dim strGpoModifiedDate As Date
        Dim strGpoWMIFilterName As String
        Dim strGpoUserConfigEnabled As String
        Dim strGpoComputerConfigEnabled As String
        Dim strGpoUserConfigVersion As String
        Dim strGpoComputerConfigVersion As String
        Dim strADPropVer As String
        Dim strSysVolPropVer As String

        Dim strGpoPath As String
        Dim objADOTempRecordset As Object = Nothing
        Dim objADOADConnection As Object = Nothing
        Dim objADOTarRecordset As Object = Nothing
        Dim objADOADSDispRecordset As Object = Nothing
        Dim objGPO As Object
        Dim strGpoGUID As String
        Dim objWMIFilter As Object = Nothing
        Dim pvarOutputArray As Object = Nothing
        Dim strQuery As String

        objADOADConnection = Nothing
        objADOTarRecordset = Nothing
        objADOADSDispRecordset = Nothing

        'Show message on ProcessingDlg 
        objProcessingDlg.SetReportDescription("Collecting '" _
                    & GetReportName(_reportId) & "' report for '" & _domainName & "'")

        'Enable cancel button
        objProcessingDlg.EnableCancelButton(True)
        ' objADOADSDispRecordset holds the report database connection. The target recordset is
        ' opened on it, while tblADEnum is read through the separate connection from
        ' strADConnString.
        If DirectoryUtilities.OpenConnection(objADOADSDispRecordset, strDBConnString) = False Then
            GoTo ExitHere
        End If

        ' An empty recordset on _tableName is opened only for appending report rows.
        strQuery = "SELECT * FROM " & _tableName & " WHERE 1=2"

        If DirectoryUtilities.OpenRecordSet(objADOTarRecordset, strQuery, objADOADSDispRecordset, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockOptimistic, DirectoryConstants.CursorLocation.adUseServer) = False Then
            GoTo ExitHere
        End If

        If DirectoryUtilities.OpenConnection(objADOADConnection, strADConnString) = False Then
            GoTo ExitHere
        End If

        ' Only the rows for this target host and class written with enumerator id 2 are read. This
        ' is the list StoreGpoListInDatabase builds.
        If DirectoryUtilities.OpenRecordSet(objADOTempRecordset, "SELECT * FROM [tblADEnum] WHERE [HostName] = " & DirectoryUtilities.Quotes(_targetHost) & " And [ClassName] = " & DirectoryUtilities.Quotes(_className) & " AND [Enumerator ID] = " & 2, objADOADConnection, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockReadOnly, DirectoryConstants.CursorLocation.adUseServer) = False Then
            GoTo ExitHere
        End If

        ' The loop ends at the last row or when _cancelled becomes true. The cancel button enabled
        ' above is serviced by the DoEvents call inside.
        Do While (Not _cancelled And Not objADOTempRecordset.EOF)

            If DirectoryConstants.GetInputState <> 0 Then Application.DoEvents()

            'get GPO distinguished name
            strGpoGUID = CStr(objADOTempRecordset("DistinguishedName").Value)

            'clear err
            Err.Clear()
            ' Err is cleared just before the bind, so the check below reflects only GetGPO. A bind
            ' failure goes to the Else branch, which records it and moves on.
            objGPO = GpoProvider.GetGPO(strGpoGUID)
            If Err.Number = 0 Then

                If Not objGPO Is Nothing Then
                    'Fetch general information

                    'set values
                    'Get GPO'S Name
                    strGpoDisplayName = String.Empty
                    strGpoDisplayName = objGPO.DisplayName
                    Call objProcessingDlg.SetReportItemDescription("Processing: " & strGpoDisplayName)
                    'Get canonical name of the gpo
                    strGpoCanonicalname = String.Empty
                    'Get gpo's path 
                    strGpoPath = String.Empty
                    strGpoPath = objGPO.Path
                    ' When GetCanonicalName fails, it hands back pvarOutputArray with number and
                    ' message at indexes 0 and 1. The array is then logged and cleared so the next
                    ' GPO starts fresh.
                    Call DirectoryUtilities.GetCanonicalName(strGpoPath, _targetHost, strUserName, _password, strGpoCanonicalname, pvarOutputArray)
                    'Log error if failed to get canonical name of the GPO
                    If Not IsNothing(pvarOutputArray) Then
                        DirectoryUtilities.WriteToLog(pvarOutputArray(0), pvarOutputArray(1), "GroupPolicyObject", "GetGPOGeneralProperties-CanonicalName")
                        pvarOutputArray = Nothing
                    End If


                    'Gets gpo's domain name
                    strGpoDomainName = String.Empty
                    strGpoDomainName = objGPO.DomainName
                    'Check user configuration enabled property
                    strGpoUserConfigEnabled = String.Empty
                    If objGPO.IsUserEnabled Then
                        strGpoUserConfigEnabled = "True"
                    Else
                        strGpoUserConfigEnabled = "False"
                    End If
                    'Check computer configuration enabled property
                    strGpoComputerConfigEnabled = String.Empty
                    If objGPO.IsComputerEnabled Then
                        strGpoComputerConfigEnabled = "True"
                    Else
                        strGpoComputerConfigEnabled = "False"
                    End If

                    'gpo's creation date
                    strGpoCreationDate = #1/1/1601#
                    ' If CDate fails, the 1601 sentinel stays in place, and the check before
                    ' writing then leaves Created unset instead of storing a false date.
                    strGpoCreationDate = CDate(objGPO.CreationTime)
                    'gpo's last modified date 
                    strGpoModifiedDate = #1/1/1601#
                    strGpoModifiedDate = CDate(objGPO.ModificationTime)
                    'get gpo's WMI filter
                    strGpoWMIFilterName = String.Empty
                    ' objWMIFilter is reset to Nothing at the end of each pass. Without that, a
                    ' failed GetWMIFilter call would keep the previous GPO's filter and report its
                    ' name.
                    objWMIFilter = objGPO.GetWMIFilter
                    If Not objWMIFilter Is Nothing Then
                        strGpoWMIFilterName = CStr(objWMIFilter.name)
                    End If

                    'get user and computer configuration version
                    strGpoUserConfigVersion = String.Empty
                    strADPropVer = String.Empty
                    strSysVolPropVer = String.Empty
                    strADPropVer = CStr(objGPO.UserDSVersionNumber)
                    strSysVolPropVer = CStr(objGPO.UserSysvolVersionNumber)

                    ' When DirectoryUtilities.ISEmpty reports a value empty, that part becomes
                    ' "Unknown". For example, AD 5 and sysvol 5 give "5 (AD) , 5 (sysvol)", and
                    ' two empty values give "Unknown (AD) , Unknown (sysvol)".
                    If Not DirectoryUtilities.ISEmpty(strADPropVer) Then
                        strGpoUserConfigVersion = strADPropVer & " (AD) "
                    Else
                        strGpoUserConfigVersion = "Unknown (AD) "
                    End If
                    If Not DirectoryUtilities.ISEmpty(strSysVolPropVer) Then
                        strGpoUserConfigVersion = strGpoUserConfigVersion & ", " & strSysVolPropVer & " (sysvol)"
                    Else
                        strGpoUserConfigVersion = strGpoUserConfigVersion & ", Unknown (sysvol)"
                    End If

                    strGpoComputerConfigVersion = String.Empty
                    strADPropVer = String.Empty
                    strSysVolPropVer = String.Empty
                    ' The computer-side version string is built the same way as the user-side one,
                    ' from the computer DS and sysvol numbers.
                    strADPropVer = CStr(objGPO.ComputerDSVersionNumber)
                    strSysVolPropVer = CStr(objGPO.ComputerSysvolVersionNumber)

                    If Not DirectoryUtilities.ISEmpty(strADPropVer) Then
                        strGpoComputerConfigVersion = strADPropVer & " (AD) "
                    Else
                        strGpoComputerConfigVersion = "Unknown (AD) "
                    End If
                    If Not DirectoryUtilities.ISEmpty(strSysVolPropVer) Then
                        strGpoComputerConfigVersion = strGpoComputerConfigVersion & ", " & strSysVolPropVer & " (sysvol)"
                    Else
                        strGpoComputerConfigVersion = strGpoComputerConfigVersion & ", Unknown (sysvol)"
                    End If

                    'clear err before adding data to database
                    Err.Clear()
                    'write to DB
                    objADOTarRecordset.AddNew()
                    ' DomainName and "Domain Name" both receive _domainName. "Domain" holds the
                    ' domain the GPO itself reports.
                    objADOTarRecordset("DomainName") = _domainName
                    objADOTarRecordset("HostName") = _hostName
                    objADOTarRecordset("TargetHostName") = _targetHost
                    objADOTarRecordset("Domain Name") = _domainName
                    objADOTarRecordset("Object Name") = strGpoDisplayName
                    objADOTarRecordset("Unique ID") = strGpoGUID
                    objADOTarRecordset("Fully qualified domain name of object") = strGpoCanonicalname
                    objADOTarRecordset("Domain") = strGpoDomainName
                    objADOTarRecordset("User configuration enabled") = strGpoUserConfigEnabled
                    objADOTarRecordset("Computer configuration enabled") = strGpoComputerConfigEnabled
                    ' The 1601 sentinel marks a date that could not be read, so that column is
                    ' left empty rather than filled with a wrong value.
                    If strGpoCreationDate <> #1/1/1601# Then
                        objADOTarRecordset("Created") = strGpoCreationDate
                    End If
                    If strGpoModifiedDate <> #1/1/1601# Then
                        objADOTarRecordset("Modified") = strGpoModifiedDate
                    End If
                    objADOTarRecordset("WMI Filter") = strGpoWMIFilterName
                    objADOTarRecordset("User configuration version") = strGpoUserConfigVersion
                    objADOTarRecordset("Computer configuration version") = strGpoComputerConfigVersion
                    ' Err was cleared before AddNew, so the check below catches a failure in any
                    ' field assignment or in Update. CancelUpdate then drops the row and the loop
                    ' continues.
                    objADOTarRecordset.Update()

                    'log error if any
                    If Err.Number <> 0 Then
                        'log error into database
                        DirectoryUtilities.WriteToLog(Err.Number, Err.Description, "GroupPolicyObject", GetReportName(_reportId))
                        'cancel update so as to continue with other objects
                        objADOTarRecordset.CancelUpdate()
                    End If
                End If
            Else
                ' A failed bind is recorded through SetErrorInfo rather than WriteToLog. The GPO's
                ' GUID goes into the context text, and no report row is added for it.
                Dim lngErrNum As Integer
                Dim strErrDescription As String
                lngErrNum = Err.Number
                strErrDescription = DirectoryUtilities.GetErrorMessage(lngErrNum, "Group Policy Object")
                Call DirectoryUtilities.SetErrorInfo(ErrorContext, _
                                  _hostName, _
                                  _targetHost, _
                                  _reportId, _
                                  "Bind to GPO: " & strGpoGUID, _
                                  lngErrNum, _
                                  strErrDescription, _
                                  "GroupPolicyObject", _
                                  GetReportName(_reportId))
                If Not IsNothing(pvarOutputArray) Then
                    pvarOutputArray = Nothing
                End If

            End If

            'call release
            objGPO = Nothing
            ' Releasing both objects each pass keeps one GPO's COM objects from lingering into the
            ' next iteration.
            objWMIFilter = Nothing

            ' The forward-only cursor visits each tblADEnum row exactly once.
            Call objADOTempRecordset.MoveNext()
        Loop

ExitHere:

        ' This cleanup is reached both after the loop and by the early GoTo jumps when a
        ' connection or recordset fails to open.
        DirectoryUtilities.CloseRecordset(objADOTarRecordset, True)
        DirectoryUtilities.CloseRecordset(objADOTempRecordset, True)
        DirectoryUtilities.CloseConnection(objADOADSDispRecordset)
        DirectoryUtilities.CloseConnection(objADOADConnection)

        'call release
        objGPO = Nothing
        objWMIFilter = Nothing
        If Not IsNothing(pvarOutputArray) Then
            pvarOutputArray = Nothing
        End If
        Exit Sub

ErrorHandler:
        Call DirectoryUtilities.WriteToLog(Err.Number, Err.Description, "GroupPolicyObject", "GetGPOGeneralProperties")
        Resume ExitHere

    End Sub

#End Region

End Class
End Namespace
