Imports EVRENOManager60.BaseClasses
Imports System.DirectoryServices
Imports EvrenoReporting

Partial Public Class User
    Inherits SchemaAttributeManager

    'Returns the list of built-in reports available for selected object
    Public ReadOnly Property GetBuiltinReportNames() As String()
        Get
            '================================================================
            'Procedure Name: GetBuiltinReportNames
            'Description: This function returns an array of built-in reports.
            ' Each report item contains name of the report and the report unique ID,
            ' separated by ";".
            '================================================================
            Dim strMods() As String = Nothing
            ' The upper bound is the last index, so this holds 28 entries (0 to 27). Raise it when
            ' a report is added, or the new assignment throws IndexOutOfRangeException.
            ReDim strMods(27)

            ' Each entry is "display name;report ID", and callers split on ";". A name must never
            ' contain ";". The list follows display order, not ID order: item 25 and item 27 sit
            ' after item 7.
            strMods(0) = "Recently created Users" & ";" & "BRUserReportItem1"

            strMods(1) = "Recently modified Users" & ";" & "BRUserReportItem2"
            strMods(2) = "Recently deleted Users" & ";" & "BRUserReportItem3"
            strMods(3) = "Users required to change password at next logon" & ";" & "BRUserReportItem4"
            strMods(4) = "Users who cannot change their password" & ";" & "BRUserReportItem5"
            strMods(5) = "Users whose password never expire" & ";" & "BRUserReportItem6"
            strMods(6) = "User accounts whose password expires in the time period" & ";" & "BRUserReportItem7"
            strMods(7) = "Active User accounts" & ";" & "BRUserReportItem25"
            strMods(8) = "List of Users in an OU" & ";" & "BRUserReportItem27"
            strMods(9) = "Disabled User accounts" & ";" & "BRUserReportItem8"
            strMods(10) = "Locked out User accounts" & ";" & "BRUserReportItem9"
            strMods(11) = "User accounts that expire" & ";" & "BRUserReportItem10"
            strMods(12) = "User accounts that expire in the time period" & ";" & "BRUserReportItem11"
            strMods(13) = "Users whose password is stored using reversible encryption" & ";" & "BRUserReportItem12"
            strMods(14) = "User accounts that are required to use smart card for interactive logon" & ";" & "BRUserReportItem13"
            strMods(15) = "User accounts that are trusted for delegation" & ";" & "BRUserReportItem14"
            strMods(16) = "User accounts that are sensitive and cannot be delegated" & ";" & "BRUserReportItem15"
            strMods(17) = "User accounts that use DES encryption types for keys" & ";" & "BRUserReportItem16"
            strMods(18) = "User accounts that do not require Kerberos pre-authentication for logging on" & ";" & "BRUserReportItem17"
            strMods(19) = "Users who are member of more than N groups" & ";" & "BRUserReportItem18"
            strMods(20) = "Users who have NOT logged on recently" & ";" & "BRUserReportItem19"
            strMods(21) = "Users who have logged on recently" & ";" & "BRUserReportItem20"
            strMods(22) = "Users without Logon script" & ";" & "BRUserReportItem21"
            strMods(23) = "Users Dial-in permissions" & ";" & "BRUserReportItem22"
            strMods(24) = "Domain Admins only" & ";" & "BRUserReportItem23"
            strMods(25) = "Users and their last Logon faliure details" & ";" & "BRUserReportItem24"
            strMods(26) = "Users Logon Workstations" & ";" & "BRUserReportItem26"
            strMods(27) = "Users and their dates of last password change" & ";" & "BRUserReportItem28" 'Configuration Change in EA
            Return strMods

        End Get
    End Property

    ''' <summary>
    ''' Unknown or empty IDs return "". For items 21 to 23 the description is just the report name.
    ''' </summary>
    Public ReadOnly Property GetReportDescription(ByVal strReportID As String) As String
        Get
            Select Case strReportID
                Case "BRUserReportItem1" 'created user 
                    Return "Displays the list of user accounts that were created in a specified time period."
                Case "BRUserReportItem2" ' modified user
                    Return "Displays the list of user accounts that were modified in a specified time period."
                Case "BRUserReportItem3" ' Deletd user
                    Return "Displays the list of user accounts that were deleted in a specified time period."
                Case "BRUserReportItem4" 'Password Reset at next logon
                    Return "Displays the list of user accounts whose password has expired and are required to change their password at next logon."
                Case "BRUserReportItem5"  'user cannot change password
                    Return "Displays the list of user accounts who cannot change their password."
                Case "BRUserReportItem6"  'password neves expires
                    Return "Displays the list of user accounts whose password never expires."
                Case "BRUserReportItem7"  'passwon expires in a specified time period
                    Return "Displays the list of user accounts whose password expires in the specified time period."
                Case "BRUserReportItem8"  'disabled
                    Return "Displays the list of user accounts that are disabled."
                Case "BRUserReportItem9"  'locked out
                    Return "Displays the list of user accounts that are locked out."
                Case "BRUserReportItem10"  'exipre
                    Return "Displays the list of user accounts that are set to expire."
                Case "BRUserReportItem11" 'expire in a time period
                    Return "Displays the list of user accounts that expire in the specified time period."
                Case "BRUserReportItem12"  'reversible encyrption
                    Return "Displays the list of users whose password is stored using reversible encryption."
                Case "BRUserReportItem13"  'smart card logon
                    Return "Displays the list of users that are required to use Smart card for logon."
                Case "BRUserReportItem14"  'Trusted for delegation
                    Return "Displays the list of user accounts that are trusted for delegation."
                Case "BRUserReportItem15"  'sensitive and cannot be delegated
                    Return "Displays the list of user accounts that are sensitive and cannot be delegated."
                Case "BRUserReportItem16"  'DES encryption
                    Return "Displays the list of user accounts that use DES encryption types for keys."
                Case "BRUserReportItem17" 'keberous
                    Return "Displays the list of user accounts that do not require Kerberos pre-authentication for logging on."
                Case "BRUserReportItem18"  'member of N groups
                    Return "Displays the list of user accounts that are member of more than the specified number of groups."
                Case "BRUserReportItem19"  ' not logged on in last specified time period
                    Return "Displays the list of users who have NOT logged on in a specified time period."
                Case "BRUserReportItem20"  'logged on in last specified time period
                    Return "Displays the list of users who have logged on in a specified time period."
                Case "BRUserReportItem21" 'without logon script
                    Return "Users without Logon script"
                Case "BRUserReportItem22" 'dial in user permisision
                    Return "Users Dial-in permissions"
                Case "BRUserReportItem23" ' administrator
                    Return "Domain Admins only"
                Case "BRUserReportItem24"  ' logon faliure user details
                    Return "Displays the list of users and their last Logon faliure details"
                Case "BRUserReportItem25"  ' active user
                    Return "Displays the list of user accounts that are active."
                Case "BRUserReportItem26"  ' user's work stations
                    Return "Displays the list of user and their Logon to workstations."
                Case "BRUserReportItem27"
                    Return "Displays the list of Users in an OU"
                Case "BRUserReportItem28"
                    Return "Displays the list of Users and their dates of last password change."
                Case Else
                    Return ""
            End Select

        End Get
    End Property

    ''' <summary>
    ''' objBRItemObject is ByRef because the item is created inside. Any exception is logged and
    ''' swallowed, so the caller can get back Nothing or a partly filled item.
    ''' </summary>
    Public Sub GetBRItemObjectForSelectedBRReport(ByVal strReportID As String, ByRef objBRItemObject As Object)
        '================================================================
        'Procedure Name: GetBRItemObjectForSelectedBRReport
        'Description: Function returns built in report object associated with the report for selected report. 
        'Parameters:
        ' strReportID - Report ID
        ' objBRItemObject - Returns Report Item object associated with selected report.
        'Returns: Nothing
        '================================================================
        Try
            'Initialize Built-in report item object
            InitializeBuiltinReportObject(strReportID, objBRItemObject)

            ' This must follow InitializeBuiltinReportObject. Every later step works on the object
            ' created there.
            StoreDefaultParamsForBRItem(objBRItemObject)

            ' It runs after the defaults are stored, so it sees them already on the item.
            Me.ApplyParameterInfo(objBRItemObject)

            ' PrimaryReportID was set to String.Empty in ApplyReportMetadata. This later step is
            ' where primary report data is applied.
            InitPrimaryReportInfoForBRItem(objBRItemObject)
            StoreDefaultFieldsForBRItem(objBRItemObject)

        Catch Excep As Exception
            ' Failures are only logged and the item is returned as far as it got, so check it
            ' before use.
            ReportDatabaseUtilities.WriteToLog(0, Excep.Message, LogSourceName, "GetBRItemObjectForSelectedBRReport")
        End Try
    End Sub

    ''' <summary>
    ''' Any object passed in is replaced by a new BuiltinReportItem.
    ''' </summary>
    Private Sub InitializeBuiltinReportObject(ByVal szReportID As String, ByRef objBRItemObject As Object)
        '================================================================
        'Procedure Name: InitializeBuiltinReportObject
        'Description: This subroutine initializes built in report.
        'Parameters:
        ' szReportID - BR Report ID
        ' objBRItemObject - BRItem Object
        'Returns: Nothing
        '================================================================
        Try
            'Get Report name from Report ID
            Dim strReportName As String = GetReportName(szReportID)

            'Create built in report item object
            objBRItemObject = New BuiltinReportItem

            'Populate built in report item object
            ApplyReportMetadata(strReportName, szReportID, objBRItemObject)

        Catch Excep As Exception
            ReportDatabaseUtilities.WriteToLog(0, Excep.Message, LogSourceName, "InitializeBuiltinReportObject")
        End Try
    End Sub

    ''' <summary>
    ''' There is no Case Else, so an unknown ID returns Nothing. This name, not the one in
    ''' GetBuiltinReportNames, becomes the item's ReportName.
    ''' </summary>
    Private Function GetReportName(ByVal strReportID As String) As String
        Select Case strReportID
            Case "BRUserReportItem1"
                Return "Recently created Users" 'User created in last 24  hours
            Case "BRUserReportItem2"
                Return "Recently modified Users" 'recently modified user
            Case "BRUserReportItem3"
                Return "Recently deleted Users" 'recently delete user
            Case "BRUserReportItem4"
                Return "Users required to change password at next logon" ' user reset password at next logon
            Case "BRUserReportItem5"
                Return "Users who cannot change their password" ' user cannot change password
            Case "BRUserReportItem6"
                Return "Users whose password never expires" ' user password never expire
            Case "BRUserReportItem7"
                Return "User accounts whose password expires in the time period" ' user password expires in selected time period
            Case "BRUserReportItem8"
                Return "Disabled User accounts" ' account is disabled
            Case "BRUserReportItem9"
                Return "Locked out User accounts" ' account is locked
            Case "BRUserReportItem10"
                Return "User accounts that expire" ' account expire after specific time 
            Case "BRUserReportItem11"
                Return "User accounts that expire in the time period" ' account expiers in time period
            Case "BRUserReportItem12"
                Return "Users whose password is stored using reversible encryption" ' user password is stored using reversible encryption
            Case "BRUserReportItem13"
                Return "User accounts that are required to use smart card for interactive logon" ' user is required to use smart card for logon
            Case "BRUserReportItem14"
                Return "User accounts that are trusted for delegation" ' user is trusted for delegation
            Case "BRUserReportItem15"
                Return "User accounts that are sensitive and cannot be delegated" ' user is sensitive and cannot be delegated
            Case "BRUserReportItem16"
                Return "User accounts that use DES encryption types for keys" ' user use DES encryption type
            Case "BRUserReportItem17"
                Return "User accounts that do not require Kerberos pre-authentication for logging on" ' user does not require keberous authentication
            Case "BRUserReportItem18"
                Return "Users who are member of more than N groups" ' user is member of more than N groups
            Case "BRUserReportItem19"
                Return "Users who have NOT logged on recently" ' user has not logged on recently
            Case "BRUserReportItem20"
                Return "Users who have logged on recently" ' user has logged on in recent days
            Case "BRUserReportItem21"
                Return "Users without Logon script"
            Case "BRUserReportItem22"
                Return "Users Dial-in permissions"
            Case "BRUserReportItem23"
                Return "Domain Admins only"
            Case "BRUserReportItem24"
                Return "Users and their last Logon faliure details"
            Case "BRUserReportItem25"
                Return "Active User accounts"
            Case "BRUserReportItem26"
                Return "Users Logon Workstations"
            Case "BRUserReportItem27"
                Return "List of Users in an OU"
            Case "BRUserReportItem28"
                Return "Users and their dates of last password change" 'Changes on Configuration Change in EA
        End Select
    End Function

    ''' <summary>
    ''' objBuiltinReportItem is typed Object, so the property assignments below are late-bound. A
    ''' misspelled property fails only at run time, and that failure is caught and logged here.
    ''' </summary>
    Private Sub ApplyReportMetadata(ByVal szReportName As String, ByVal szReportID As String, ByRef objBuiltinReportItem As Object)
        Try
            ' For an ID matched by no Case, these keep their defaults: False, False, 0, 0. The
            ' item then gets ReportType 0.
            Dim bIsParameterized As Boolean
            Dim bIsBREnabledForContainer As Boolean
            Dim nParamType As Integer
            Dim nReportType As Integer
            Dim vtParamName As Object = Nothing, vtParamType As Object = Nothing

            ' If Nothing is passed, nothing is set and no error is logged.
            If Not objBuiltinReportItem Is Nothing Then

                Select Case szReportID

                    'reports that are parameterzied specific to the module and not generic(name prefix)
                    Case "BRUserReportItem1", _
                        "BRUserReportItem2", _
                        "BRUserReportItem3", _
                        "BRUserReportItem19", _
                        "BRUserReportItem20", _
                        "BRUserReportItem7", _
                        "BRUserReportItem11"

                        bIsParameterized = True
                        bIsBREnabledForContainer = False
                        ' Parameter type 1 is used for the reports that take a date range.
                        nParamType = 1
                        nReportType = 2

                    Case "BRUserReportItem18"
                        bIsParameterized = True
                        bIsBREnabledForContainer = False
                        ' Parameter type 2 is the single numeric threshold N.
                        nParamType = 2
                        nReportType = 2

                    Case "BRUserReportItem4", _
                         "BRUserReportItem5", _
                         "BRUserReportItem6", _
                         "BRUserReportItem8", _
                         "BRUserReportItem9", _
                         "BRUserReportItem10", _
                         "BRUserReportItem12", _
                         "BRUserReportItem13", _
                         "BRUserReportItem14", _
                         "BRUserReportItem15", _
                         "BRUserReportItem16", _
                         "BRUserReportItem17", _
                         "BRUserReportItem21", _
                         "BRUserReportItem22", _
                         "BRUserReportItem23", _
                         "BRUserReportItem24", _
                         "BRUserReportItem25", _
                         "BRUserReportItem26", _
                         "BRUserReportItem28" 'Configuration Change in EA

                        ' nParamType is not assigned here, so these reports keep 0 as their
                        ' parameter type.
                        bIsParameterized = False
                        bIsBREnabledForContainer = False
                        nReportType = 2
                    Case "BRUserReportItem27"
                        'Getting OU based User report item properties
                        bIsParameterized = True
                        ' Only this report requires a container to be chosen before it runs.
                        bIsBREnabledForContainer = True
                        nParamType = 3
                        nReportType = 2

                End Select


                'Get Built-in report item parameter info
                GetReportParameterInfo(szReportID, vtParamName, vtParamType)

                'Populate Basic Built-in Report Item Properties
                objBuiltinReportItem.ReportID = szReportID
                objBuiltinReportItem.ReportName = szReportName
                ' This is cleared here and filled later by InitPrimaryReportInfoForBRItem.
                objBuiltinReportItem.PrimaryReportID = String.Empty
                objBuiltinReportItem.ReportType = nReportType
                objBuiltinReportItem.IsParameterized = bIsParameterized
                objBuiltinReportItem.ReportItemParameterType = nParamType
                objBuiltinReportItem.IsContainerSelectionBRItem = bIsBREnabledForContainer
                ' ParameterName and ParameterType are parallel arrays. Element i of one describes
                ' element i of the other. Both are Nothing for reports without parameters.
                objBuiltinReportItem.ParameterName = vtParamName
                objBuiltinReportItem.ParameterType = vtParamType
            End If

        Catch Excep As Exception
            ' Errors from this method are logged under "InitBuiltinReportItem", not its own name.
            ReportDatabaseUtilities.WriteToLog(0, Excep.Message, LogSourceName, "InitBuiltinReportItem")
        End Try
    End Sub


    ''' <summary>
    ''' The two outputs are parallel arrays of equal length: index 0 names and types the first
    ''' criteria control, index 1 the second.
    ''' </summary>
    Private Sub GetReportParameterInfo(ByVal strReportID As String, ByRef vtParamName As Object, ByRef vtParamType As Object)
        '================================================================
        'Procedure Name: GetReportParameterInfo
        'Description: This subroutine sets Parameter name and type for Criteria UI Controls for the report
        'Parameters:
        ' strReportID - Report ID
        ' vtParamName - Parameter name
        ' vtParamType - Parameter type
        'Returns: Nothing
        '================================================================
        Try
            ' For an empty ID both outputs are left as the caller passed them (Nothing from
            ' ApplyReportMetadata).
            If Not ReportDatabaseUtilities.ISEmpty(strReportID) Then

                Select Case strReportID
                    'Set parameter Name and type for reports that require parameters
                    Case "BRUserReportItem1", _
                         "BRUserReportItem2", _
                         "BRUserReportItem3", _
                         "BRUserReportItem19", _
                         "BRUserReportItem20", _
                         "BRUserReportItem7", _
                         "BRUserReportItem11"

                        ' New Object(1) {} gives two elements, indices 0 and 1, for the "From" and
                        ' "To" controls.
                        vtParamName = New Object(1) {}
                        vtParamName(0) = "From" : vtParamName(1) = "To"
                        vtParamType = New Object(1) {}
                        vtParamType(0) = EvrenoConstants.ParameterType.ParameterTypeDate : vtParamType(1) = EvrenoConstants.ParameterType.ParameterTypeDate
                    Case "BRUserReportItem18"
                        ' New Object(0) {} gives one element, for the numeric N.
                        vtParamName = New Object(0) {}
                        vtParamName(0) = "N"
                        vtParamType = New Object(0) {}
                        vtParamType(0) = EvrenoConstants.ParameterType.ParameterTypeNumeric
                    Case "BRUserReportItem27"
                        vtParamName = New Object(1) {}
                        vtParamName(0) = "Container Name" : vtParamName(1) = "Includesubcontainers"
                        vtParamType = New Object(1) {}
                        ' Both the container name and the include-subcontainers flag use the
                        ' container selection type.
                        vtParamType(0) = EvrenoConstants.ParameterType.ParameterTypeContainerSelection : vtParamType(1) = EvrenoConstants.ParameterType.ParameterTypeContainerSelection

                    Case Else
                        ' These are reset explicitly so a report without parameters never keeps
                        ' arrays passed in by the caller.
                        vtParamName = Nothing
                        vtParamType = Nothing
                End Select
            End If

        Catch Excep As Exception
            ' Errors from this method are logged under "GetBuiltinReportItemParameterInfo".
            ReportDatabaseUtilities.WriteToLog(0, Excep.Message, LogSourceName, "GetBuiltinReportItemParameterInfo")
        End Try
    End Sub

End Class
