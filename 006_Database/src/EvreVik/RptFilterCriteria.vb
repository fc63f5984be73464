' Keeps named report filter criteria in a Jet database file and drives a dialog for editing them.
' Initialize must run first: it records the application and log paths and, when the database file
' is missing, creates it with its tables. The save, get, delete and dialog calls raise if it has
' not. Each saved condition is one row, ordered by Sno. ParseFilterCondition rewrites each
' condition on the way in and out, guided by bit flags. InvokeDialog gives this object to a
' ReportCriteriaForm, then builds its result from state that SetFilterCriteriaState and
' DialogResult leave in the fields.
Option Strict Off
Option Explicit On

Imports Database

Namespace EvreVik
''' <summary>
''' Exposed to COM clients under the ProgId below. Failures reach callers as Err.Raise errors whose
''' number comes from ReportFilterCriteriaErrorConstants and whose source is csModName.
''' </summary>
<System.Runtime.InteropServices.ProgId("RptFilterCriteria_NET.RptFilterCriteria")> Public Class RptFilterCriteria
	'
	Private Const FilterCriteriaDBFileName As String = "EVRENORptFiltCrt.dat"
	''' <summary>
	''' Used both as the Err.Raise source and as the module name written with each log entry.
	''' </summary>
	Private Const csModName As String = "RptFilterCriteria"
	Private Const csErrMsgObjNotInit As String = "Initialize has not been called."
	Private Const csErrMsgInvalidFilterName As String = "An invalid filter name was passed."
	Private Const csErrMsgInvalidReportCriteria As String = "An invalid report criteria was passed."
	Private Const csErrMsgInvalidReportName As String = "An invalid report name was passed."
	Private Const csErrMsgInvalidReportId As String = "An invalid report ID was passed."
	Private Const csErrMsgInvalidLogFilePathName As String = "An invalid log file pathname was passed."
	Private Const csErrMsgInvalidAppPath As String = "An invalid app pathname was passed."
	Private Const csErrMsgCreateDBError As String = "Unable to create report criteria database."
	Private Const csErrMsgInvalidCreationDisposition As String = "Invalid disposition value."
	Private Const csErrMsgSaveFilterCriteriaToDBFailed As String = "An error occurred saving report criteria."
	Private Const csErrMsgInvalidFilterConditionProcessingFlag As String = "An invalid combination of filter condition processing flag was passed."
	Private Const csErrMsgFieldListEntriesMismatch As String = "Number of Entries in field list and field data type list are not same."
	Private Const csErrMsgEmptyFieldListPassed As String = "The field list and/or field data type list is empty."
	Private Const csErrMsgEmptyFieldName As String = "The field name cannot be empty."
	Private Const csErrMsgInvalidFieldType As String = "The field type is invalid."
	Private Const csErrMsgInvalidFieldList As String = "An invalid field list was passed."
	'
	Private mcFieldList As Object
	''' <summary>
	''' Zero-based array of condition strings copied from a list box by SetFilterCriteriaState. It
	''' stays Nothing when that list box was empty, and InvokeDialog returns it as ReportCriteria.
	''' </summary>
	Private mvarCurrentReportFilterCriteria As Object
	Private mstrAppPath As String
	Private mstrLogFilePathName As String
	''' <summary>
	''' When this is blank after an OK dialog, InvokeDialog hands back no ReportCriteriaInfo.
	''' </summary>
	Private mCurrentReportFilterCriteriaCriteriaName As String
	Private mCurrentReportCriteriaDirty As Boolean
	Private miFilterConditionProcessingFlags As Integer
	''' <summary>
	''' Only Initialize sets this. It is cleared at the start of Initialize, so an Initialize that
	''' raises leaves the object unusable.
	''' </summary>
	Private mbInitialized As Boolean
	''' <summary>
	''' InvokeDialog resets this to Cancel on each call. Apart from that, only the DialogResult
	''' property setter changes it.
	''' </summary>
	Private mlDialogResult As ReportFilterCriteriaDialogResultEnum
	'
	Public Enum FilterConditionOutputFormatEnum
		FilterConditionOutputFormatString = 0
		FilterConditionOutputFormatArray
	End Enum
	''' <summary>
	''' Cancel is 0 and is the default result of InvokeDialog.
	''' </summary>
	Public Enum ReportFilterCriteriaDialogResultEnum
		rfcDialogResultCancel = 0
		rfcDialogResultOK
	End Enum
	Public Enum ReportFilterCriteriaErrorConstants
		rfcErrorObjectNotInitialized = &H800400C9
		rfcErrorInvalidArgument = &H800400CA
		rfcErrorDatabaseCreationFailed = &H800400CB
		rfcErrorFilterCriteriaNotFound = &H800400CC
		rfcErrorFilterCriteriaSaveFailed = &H800400CD
		rfcErrorFilterCriteriaAlreadyExists = &H800400CE
		rfcErrorFieldListEntriesMismatch = &H800400CF
		rfcErrorFieldNotFound = &H800400D0
	End Enum
	''' <summary>
	''' IsValidCreationDisposition accepts only these three values; 0 and anything above 3 are
	''' rejected.
	''' </summary>
	Public Enum ReportFilterCriteriaCreationDispositionEnum
		rfcDispositionCreateNew = 1
		rfcDispositionEditExisting = 2
		rfcDispositionCreateNewFromArray = 3
	End Enum
	''' <summary>
	''' Bit flags. GetFilterCriteria accepts only two sums of them: 20 (&amp;H10 + &amp;H4, SQL
	''' patterns with SQL-compatible dates) and 9 (&amp;H1 + &amp;H8, Date values with pattern words
	''' kept). SaveFilterConditionsToDB passes 10 (&amp;H8 + &amp;H2).
	''' </summary>
	Public Enum FilterConditionProcessingFlagsEnum
		FCP_FLAG_DATE_VALUE_FORMAT_DATE = &H1
		FCP_FLAG_DATE_VALUE_FORMAT_ANSI_STRING = &H2
		FCP_FLAG_DATE_VALUE_FORMAT_SQL_COMPATIBLE = &H4
		FCP_FLAG_SKIP_PATTERN_OPERATOR_TRANSLATION = &H8
		FCP_FLAG_PATTERN_OPERATOR_FORMAT_SQL = &H10
	End Enum
	'
	' *********************************** Properties Section  Begin **********************************
	'
	Friend Property AppPath() As String
		Get
			AppPath = mstrAppPath
		End Get
		Set(ByVal Value As String)
			' A value that ISEmpty reports as empty after trimming raises rfcErrorInvalidArgument,
			' and the stored path stays as it was.
			If Not ISEmpty(Trim(Value)) Then
				mstrAppPath = Value
			Else
				Err.Raise(ReportFilterCriteriaErrorConstants.rfcErrorInvalidArgument, csModName, csErrMsgInvalidAppPath)
			End If
		End Set
    End Property

    Friend Property ErrorLogFileName() As String
        Get
            ErrorLogFileName = mstrLogFilePathName
        End Get
        Set(ByVal Value As String)
            ' Same rule as AppPath: a blank or whitespace-only log path raises, and the previous
            ' path is kept.
            If Not ISEmpty(Trim(Value)) Then
                mstrLogFilePathName = Value
            Else
                Err.Raise(ReportFilterCriteriaErrorConstants.rfcErrorInvalidArgument, csModName, csErrMsgInvalidLogFilePathName)
            End If
        End Set
    End Property

	''' <summary>
	''' The form receives this object, so it can set this value. InvokeDialog reads it after
	''' ShowDialog returns.
	''' </summary>
	Friend Property DialogResult() As ReportFilterCriteriaDialogResultEnum
		Get
			DialogResult = mlDialogResult
		End Get
		Set(ByVal Value As ReportFilterCriteriaDialogResultEnum)
			mlDialogResult = Value
		End Set
	End Property

	Friend Property FilterCriteriaName() As String
		Get
			FilterCriteriaName = mCurrentReportFilterCriteriaCriteriaName
		End Get
		Set(ByVal Value As String)
            mCurrentReportFilterCriteriaCriteriaName = Value
		End Set
	End Property
	'
	Friend Property IsDirty() As Boolean
        Get
            IsDirty = mCurrentReportCriteriaDirty
        End Get
		Set(ByVal Value As Boolean)
			mCurrentReportCriteriaDirty = Value
		End Set
	End Property
	'
	Friend WriteOnly Property FieldList() As Object
		Set(ByVal Value As Object)
			mcFieldList = Value
		End Set
	End Property
	'
	' *********************************** Properties Section  End ************************************
	'
    Public Function Initialize(ByVal strAppPath As String, ByVal strLogFilePathName As String) As Boolean

        ' Either returns True or raises: a blank path raises in a property setter, and a failed
        ' database creation is turned into rfcErrorDatabaseCreationFailed.
        Dim bRet As Boolean = False

        ' Cleared first, so a second Initialize that raises leaves the object uninitialized rather
        ' than half set up.
        mbInitialized = False

        ' These setters check the paths, so blank arguments raise here before any file work is
        ' done.
        Me.AppPath = strAppPath
        Me.ErrorLogFileName = strLogFilePathName

        ' Create the database if required.
        If (Len(FileSystem.Dir(GetAppDataDirectory(FilterCriteriaDBFileName), FileAttribute.ReadOnly Or FileAttribute.Hidden Or FileAttribute.System)) = 0) Then
            ' FileSystem.Dir returns an empty string when no file matches. Read-only, hidden and
            ' system attributes are included, so such a file still counts as present. An existing
            ' file is accepted without checking its tables.
            bRet = (CreateReportCriteriaDatabase(GetAppDataDirectory(FilterCriteriaDBFileName)))
            If bRet = False Then
                ' CreateReportCriteriaDatabase logs its own errors and returns False, which is
                ' turned into a raised error here.
                Err.Raise(ReportFilterCriteriaErrorConstants.rfcErrorDatabaseCreationFailed, csModName, csErrMsgCreateDBError)
            End If
        Else
            bRet = True
        End If

        mbInitialized = bRet

        Initialize = bRet

    End Function

    ''' <summary>
    ''' Validation errors raise to the caller. Errors from the form itself are logged, and the
    ''' current dialog result is returned instead. The result is OK only if the form set
    ''' DialogResult. varReportCriteriaInfo is a new ReportCriteriaInfo only when the result is OK
    ''' and a criteria name was recorded.
    ''' </summary>
    Public Function InvokeDialog(ByVal creationDisposition As ReportFilterCriteriaCreationDispositionEnum, ByVal strFilterCriteriaName As String, ByVal strReportDisplayName As String, ByVal varFieldList As Object, ByVal varFieldDataTypeList As Object, ByVal varReportFilterCriteria As Object, ByRef varReportCriteriaInfo As Object) As ReportFilterCriteriaDialogResultEnum

        Dim bRet As Boolean
        Dim lRet As ReportFilterCriteriaDialogResultEnum = ReportFilterCriteriaDialogResultEnum.rfcDialogResultCancel
        Dim strMsg As String

        ' Reset so that a form that never sets DialogResult, or a failure before ShowDialog,
        ' yields Cancel.
        mlDialogResult = ReportFilterCriteriaDialogResultEnum.rfcDialogResultCancel

        ' The ByRef output is cleared first, so callers see Nothing for every outcome except OK
        ' with a name.
        varReportCriteriaInfo = Nothing

        ' Check whether object is initialized.
        If Not mbInitialized Then
            ' Err.Raise runs with no active handler here, so these argument checks propagate to
            ' the caller rather than being logged.
            Err.Raise(ReportFilterCriteriaErrorConstants.rfcErrorObjectNotInitialized, csModName, csErrMsgObjNotInit)
        End If

        ' Check wheher the disposition is valid or not.
        If Not IsValidCreationDisposition(creationDisposition) Then
            Err.Raise(ReportFilterCriteriaErrorConstants.rfcErrorInvalidArgument, csModName, csErrMsgInvalidCreationDisposition)
        End If

        ' Throw an error if the field list and the field data type list do not match.
        ValidateFieldList(varFieldList, varFieldDataTypeList)

        ' CreateNew and CreateNewFromArray require a report display name. CreateNewFromArray also
        ' requires the criteria, if given, to be an array; Nothing is allowed. EditExisting
        ' requires a name that already has rows in the database. ValidateFieldList has already
        ' raised if the field lists disagree.
        If creationDisposition = ReportFilterCriteriaCreationDispositionEnum.rfcDispositionCreateNew Then
            If ISEmpty(Trim(strReportDisplayName)) Then
                Err.Raise(ReportFilterCriteriaErrorConstants.rfcErrorInvalidArgument, csModName, csErrMsgInvalidReportName)
            End If
        ElseIf creationDisposition = ReportFilterCriteriaCreationDispositionEnum.rfcDispositionCreateNewFromArray Then
            If ISEmpty(Trim(strReportDisplayName)) Then
                Err.Raise(ReportFilterCriteriaErrorConstants.rfcErrorInvalidArgument, csModName, csErrMsgInvalidReportName)
            End If

            If Not IsNothing(varReportFilterCriteria) Then
                If Not IsArray(varReportFilterCriteria) Then
                    Err.Raise(ReportFilterCriteriaErrorConstants.rfcErrorInvalidArgument, csModName, csErrMsgInvalidReportCriteria)
                End If
            End If
        ElseIf creationDisposition = ReportFilterCriteriaCreationDispositionEnum.rfcDispositionEditExisting Then
            If ISEmpty(Trim(strFilterCriteriaName)) Then
                Err.Raise(ReportFilterCriteriaErrorConstants.rfcErrorInvalidArgument, csModName, csErrMsgInvalidFilterName)
            End If

            ' Check whether FilterCriteria name exists or not.
            bRet = DoesFilterCriteriaExistInDB(strFilterCriteriaName)
            If Not bRet Then
                ' Reports the missing name in the error text rather than as a generic invalid
                ' argument.
                strMsg = "The filter criteria " + Quotes(strFilterCriteriaName) + " was not found."
                Err.Raise(ReportFilterCriteriaErrorConstants.rfcErrorFilterCriteriaNotFound, csModName, strMsg)
            End If
        End If

        Dim strName As String
        Dim pFrm As ReportCriteriaForm
        strName = strFilterCriteriaName

        ' From this point any runtime error, including one raised by the form, is logged and
        ' resumes at ExitSub, so InvokeDialog returns rather than raising.
        On Error GoTo ErrHandler
        ' Must happen before the form runs, because SetFieldListFromListBox validates against this
        ' stored list.
        FieldList() = varFieldList
        pFrm = New ReportCriteriaForm
        ' When the form's Initialize returns False, the dialog is never shown, only a log line is
        ' written, and the result stays Cancel.
        If pFrm.Initialize(strName, creationDisposition, strReportDisplayName, varFieldList, varFieldDataTypeList, mstrLogFilePathName, mstrAppPath, varReportFilterCriteria) Then
            ' Gives the form this object, so it can set DialogResult and the current criteria
            ' state before closing.
            pFrm.RptFilterCriteriaObject = Me
            pFrm.ShowDialog()
            pFrm.Dispose()
            pFrm = Nothing

            ' The returned info is built from the fields that SetFilterCriteriaState last filled.
            If (mlDialogResult = ReportFilterCriteriaDialogResultEnum.rfcDialogResultOK) Then
                If Not ISEmpty(Trim(mCurrentReportFilterCriteriaCriteriaName)) Then
                    varReportCriteriaInfo = New ReportCriteriaInfo()
                    varReportCriteriaInfo.FilterCriteriaName = mCurrentReportFilterCriteriaCriteriaName
                    varReportCriteriaInfo.ReportCriteria = mvarCurrentReportFilterCriteria
                    varReportCriteriaInfo.IsDirty = mCurrentReportCriteriaDirty
                End If
            End If
        Else
            ' Logging is skipped when no log path is set. Initialize keeps it from being blank, so
            ' this is a guard only.
            If Not ISEmpty(mstrLogFilePathName) Then
                WriteToLogFile(mstrLogFilePathName, -1, "Dialog initialization failed.", csModName, "InvokeDialog")
            End If
        End If

ExitSub:
        InvokeDialog = mlDialogResult
        Exit Function

' Logs the error with the method name and falls through to return whatever mlDialogResult holds at
' that moment.
ErrHandler:
        If Not ISEmpty(mstrLogFilePathName) Then
            WriteToLogFile(mstrLogFilePathName, Err.Number, Err.Description, csModName, "InvokeDialog")
        End If
        Resume ExitSub
    End Function

    ''' <summary>
    ''' Either returns True or raises. Saving replaces every existing row for the name. Passing
    ''' Nothing for varReportCriteria is allowed: the old rows are deleted and none are written,
    ''' which leaves the name with no conditions.
    ''' </summary>
    Public Function SaveFilterCriteria(ByVal strFilterCriteriaName As String, ByVal strReportId As String, ByVal iReportType As Short, ByRef varReportCriteria As Object) As Boolean
        '
        Dim bRet As Boolean
        Dim lRet As Boolean = False

        ' Check whether object is initialized.
        If Not mbInitialized Then
            Err.Raise(ReportFilterCriteriaErrorConstants.rfcErrorObjectNotInitialized, csModName, csErrMsgObjNotInit)
        End If

        ' Check for empty filter criteria name.
        If ISEmpty(Trim(strFilterCriteriaName)) Then
            Err.Raise(ReportFilterCriteriaErrorConstants.rfcErrorInvalidArgument, csModName, csErrMsgInvalidFilterName)
        End If

        ' Check for empty report id.
        If ISEmpty(Trim(strReportId)) Then
            Err.Raise(ReportFilterCriteriaErrorConstants.rfcErrorInvalidArgument, csModName, csErrMsgInvalidReportId)
        End If

        ' Nothing passes this check. Any other non-array value raises rfcErrorInvalidArgument
        ' before the database is touched.
        If Not IsNothing(varReportCriteria) Then
            If Not IsArray(varReportCriteria) Then
                Err.Raise(ReportFilterCriteriaErrorConstants.rfcErrorInvalidArgument, csModName, csErrMsgInvalidReportCriteria)
            End If
        End If

        ' Insert the filter conditions into the report criteria database.
        bRet = SaveFilterConditionsToDB(strFilterCriteriaName, strReportId, iReportType, varReportCriteria)
        If Not bRet Then
            ' A False from the database layer, including an error it logged, becomes
            ' rfcErrorFilterCriteriaSaveFailed.
            Err.Raise(ReportFilterCriteriaErrorConstants.rfcErrorFilterCriteriaSaveFailed, csModName, csErrMsgSaveFilterCriteriaToDBFailed)
        End If

        lRet = bRet

        SaveFilterCriteria = lRet

    End Function

    ''' <summary>
    ''' Checks run in order: initialization, blank name, name present in the database, flag
    ''' combination. Only then are the rows read. A database failure during the read returns False
    ''' instead of raising.
    ''' </summary>
    Public Function GetFilterCriteria(ByVal strFilterCriteriaName As String, ByVal DesiredFormat As FilterConditionOutputFormatEnum, ByVal iFilterConditionProcessingFlags As Short, ByRef varFilterCriteria As Object) As Boolean
        '
        Dim lRet As Boolean = False
        Dim bRet As Boolean = False
        Dim strMsg As String
        '
        ' Check whether object is initialized.
        If Not mbInitialized Then
            strMsg = csErrMsgObjNotInit
            Err.Raise(ReportFilterCriteriaErrorConstants.rfcErrorObjectNotInitialized, csModName, csErrMsgObjNotInit)
        End If
        ' Check for empty filter name.
        If ISEmpty(Trim(strFilterCriteriaName)) Then
            strMsg = csErrMsgInvalidFilterName
            Err.Raise(ReportFilterCriteriaErrorConstants.rfcErrorInvalidArgument, csModName, strMsg)
        End If

        ' Check whether FilterCriteria name exists or not.
        If Not DoesFilterCriteriaExistInDB(strFilterCriteriaName) Then
            strMsg = "The filter criteria " + Quotes(strFilterCriteriaName) + " was not found."
            Err.Raise(ReportFilterCriteriaErrorConstants.rfcErrorFilterCriteriaNotFound, csModName, strMsg)
        End If

        ' The flags must equal exactly 20 (&H10 + &H4) or 9 (&H1 + &H8). Any other value raises,
        ' including 0 and a single flag such as 4. Adding works as OR here because the bits do not
        ' overlap.
        If (iFilterConditionProcessingFlags <> FilterConditionProcessingFlagsEnum.FCP_FLAG_PATTERN_OPERATOR_FORMAT_SQL + _
            FilterConditionProcessingFlagsEnum.FCP_FLAG_DATE_VALUE_FORMAT_SQL_COMPATIBLE) And _
            (iFilterConditionProcessingFlags <> FilterConditionProcessingFlagsEnum.FCP_FLAG_DATE_VALUE_FORMAT_DATE + _
            FilterConditionProcessingFlagsEnum.FCP_FLAG_SKIP_PATTERN_OPERATOR_TRANSLATION) Then
            Err.Raise(ReportFilterCriteriaErrorConstants.rfcErrorInvalidArgument, csModName, csErrMsgInvalidFilterConditionProcessingFlag)
        End If

        ' varFilterCriteria receives a string or an array, depending on DesiredFormat.
        lRet = GetFilterCriteriaFromDB(strFilterCriteriaName, DesiredFormat, iFilterConditionProcessingFlags, varFilterCriteria)

        GetFilterCriteria = lRet

    End Function
    '
    ' Deletes filter criteria with the given name from the database.
    ' Return true on successful deletion.
    '
    Public Function DeleteFilterCriteria(ByVal strFilterCriteriaName As String) As Boolean
        '
        Dim lRet As Boolean = False
        Dim strMsg As String
        Dim bRet As Boolean

        ' Raises in order for an uninitialized object, a blank name, or a name with no rows.
        ' Otherwise it returns the result of DeleteFilterCriteriaFromDB, which is False when a
        ' database error was logged.
        If mbInitialized Then
            If Not ISEmpty(Trim(strFilterCriteriaName)) Then
                ' Check whether FilterCriteria name exists or not.
                If DoesFilterCriteriaExistInDB(strFilterCriteriaName) Then
                    bRet = DeleteFilterCriteriaFromDB(strFilterCriteriaName)
                Else
                    strMsg = "The filter criteria " + Quotes(strFilterCriteriaName) + " was not found."
                    Err.Raise(ReportFilterCriteriaErrorConstants.rfcErrorFilterCriteriaNotFound, csModName, strMsg)
                End If
            Else
                Err.Raise(ReportFilterCriteriaErrorConstants.rfcErrorInvalidArgument, csModName, csErrMsgInvalidFilterName)
            End If
        Else
            Err.Raise(ReportFilterCriteriaErrorConstants.rfcErrorObjectNotInitialized, csModName, csErrMsgObjNotInit)
        End If
        '
        lRet = bRet

        DeleteFilterCriteria = lRet
        '
    End Function
  
    ''' <summary>
    ''' Does not require Initialize. A Nothing criteria returns False without looking at the field
    ''' list. Otherwise it returns True or raises: rfcErrorInvalidArgument for a non-array argument,
    ''' or rfcErrorFieldNotFound from ValidateCriteriaFields for the first unknown field.
    ''' </summary>
    Public Function IsValidateReportCriteria(ByRef varReportCriteria As Object, ByRef varFieldListToCompare As Object) As Boolean
        '
        Dim bRet As Boolean

        If Not IsNothing(varReportCriteria) Then
            ' The report criteria has the format [Field Name] Comparision Operator Value.
            If Not IsArray(varReportCriteria) Then
                Err.Raise(ReportFilterCriteriaErrorConstants.rfcErrorInvalidArgument, csModName, csErrMsgInvalidReportCriteria)
            End If

            If IsNothing(varFieldListToCompare) Then
                Err.Raise(ReportFilterCriteriaErrorConstants.rfcErrorInvalidArgument, csModName, csErrMsgInvalidFieldList)
            End If

            If Not IsArray(varFieldListToCompare) Then
                Err.Raise(ReportFilterCriteriaErrorConstants.rfcErrorInvalidArgument, csModName, csErrMsgInvalidFieldList)
            End If

            ' Each condition's first bracketed name is matched, case-insensitively, against the
            ' plain names in varFieldListToCompare.
            bRet = ValidateCriteriaFields(varReportCriteria, varFieldListToCompare)

        End If

        IsValidateReportCriteria = bRet

    End Function

    ' ************* Private Functions *****************

    Private Function DeleteFilterCriteriaFromDB(ByVal strFilterCriteriaName As String) As Boolean
        ' Removes every row stored under the name in a single DeleteRecords call. The name is
        ' quoted through ToSqlStringLiteral. Errors are logged and give False.
        Dim lRet As Boolean
        Dim strWhereClause As String
        Dim oDBObj As DatabaseHelper
        Dim oRS As Object = Nothing

        On Error GoTo ErrHandler

        oDBObj = New DatabaseHelper()
        oDBObj.AppPath = mstrAppPath
        oDBObj.ErrorLogFileName = mstrLogFilePathName

        DeleteFilterCriteriaFromDB = False
        lRet = False

        If Not ISEmpty(strFilterCriteriaName) Then
            ' Matches the exact stored name, for example [Filter Criteria Name] = 'Monthly'.
            strWhereClause = "[Filter Criteria Name] = " & ToSqlStringLiteral(strFilterCriteriaName)
            lRet = oDBObj.DeleteRecords("[tblReportFilterCriteria]", GetAppDataDirectory(FilterCriteriaDBFileName), strWhereClause)
        End If

        ' -- Exit gracefully

typ_exit:

        ' The typ_exit cleanup runs on both the normal path and the error path.
        oDBObj.CloseConnection(oRS)
        oDBObj = Nothing

        DeleteFilterCriteriaFromDB = lRet
        Exit Function
        '
ErrHandler:
        If Not ISEmpty(mstrLogFilePathName) Then
            Call WriteToLogFile(mstrLogFilePathName, Err.Number, Err.Description, csModName, "DeleteFilterCriteriaFromDB")
        End If
        lRet = False
        Resume typ_exit
        '
    End Function

    ''' <summary>
    ''' Works by delete-then-insert. Every old row for the name is removed, then one row is added
    ''' per non-blank array entry. The delete's result is not checked, so if opening the connection
    ''' or recordset then fails, the old rows are already gone and False is returned.
    ''' </summary>
    Private Function SaveFilterConditionsToDB(ByRef strFilterCriteriaName As String, ByRef strReportId As String, ByRef iReportType As Short, ByRef varReportCriteria As Object) As Boolean
        '
        ' Function will save the filter conditions on the grid into the database.
        ' Fields are stored with the name as enclosed by the "[ ]".
        ' input:
        '       varReportCriteria: Array of ReportFilterCriteria.
        ' returns:
        '       "[Field List] Operator 'Value'" into the database.
        '
        Dim lRet As Boolean
        Dim oDBObj As DatabaseHelper
        Dim oRS As Object
        Dim oConn As Object
        Dim strDBName As String
        Dim iCounterOne As Short
        Dim iIndent As Short
        Dim strFilterCondition As String
        Dim strParsedField As String

        On Error GoTo ErrHandler

        strParsedField = ""

        oConn = Nothing
        oRS = Nothing
        oDBObj = New DatabaseHelper()
        oDBObj.AppPath = mstrAppPath
        oDBObj.ErrorLogFileName = mstrLogFilePathName

        strDBName = GetAppDataDirectory(FilterCriteriaDBFileName)
        ' Passed as the processing flags to ParseFilterCondition: 10 = &H8 + &H2. Pattern words
        ' such as starts with are stored untranslated, and #date# values are stored as ANSI date
        ' strings.
        iIndent = 10
        '
        oDBObj.DeleteRecords("[tblReportFilterCriteria]", strDBName, "[Filter Criteria Name] = " & ToSqlStringLiteral(strFilterCriteriaName))
        ' --Walk thru the each line item.
        If oDBObj.OpenConnection(oConn, GetAppDataDirectory(FilterCriteriaDBFileName)) Then
            ' WHERE 1=2 matches no row, giving an empty updatable recordset with the table's
            ' columns that is used only for AddNew.
            If oDBObj.OpenRecordSet(oRS, "SELECT * FROM [tblReportFilterCriteria] WHERE 1=2", oConn, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockOptimistic, ReportConstants.CursorLocation.adUseServer) Then
                If Not IsNothing(varReportCriteria) Then
                    For iCounterOne = 0 To UBound(varReportCriteria)
                        ' Blank entries are skipped but still use their array index, so Sno gaps
                        ' can appear: entries A, blank, B are stored with Sno 1 and 3.
                        If Not ISEmpty(Trim(varReportCriteria(iCounterOne))) Then
                            oRS.AddNew()
                            oRS("Filter Criteria Name") = strFilterCriteriaName
                            oRS("Report Id") = strReportId
                            oRS("Report Type") = iReportType
                            strFilterCondition = varReportCriteria(iCounterOne)
                            ' When ParseFilterCondition returns False, the condition is stored
                            ' exactly as passed.
                            If (ParseFilterCondition(varReportCriteria(iCounterOne), strParsedField, iIndent)) Then
                                strFilterCondition = strParsedField
                            End If

                            oRS("Filter Condition") = strFilterCondition
                            ' Sno is the one-based array position. GetFilterCriteriaFromDB orders
                            ' by it, so conditions read back in their saved order.
                            oRS("Sno") = iCounterOne + 1
                            oRS.Update()
                        End If
                    Next iCounterOne
                End If

                ' Reached only when both the connection and the recordset opened; otherwise the
                ' function returns False without raising.
                lRet = True
            End If
        End If

        ' -- Exit gracefully

typ_exit:
        oDBObj.CloseRecordset(oRS, True)
        oDBObj.CloseConnection(oConn)
        oDBObj = Nothing

        SaveFilterConditionsToDB = lRet
        Exit Function
        '
ErrHandler:
        If Not ISEmpty(mstrLogFilePathName) Then
            Call WriteToLogFile(mstrLogFilePathName, Err.Number, Err.Description, csModName, "SaveFilterConditions")
        End If
        lRet = False
        Resume typ_exit
    End Function

    ''' <summary>
    ''' Reads the named rows in Sno order and runs each through ParseFilterCondition with the
    ''' caller's flags, keeping the raw text when parsing returns False. Returns True only when the
    ''' recordset opened. A blank name, a failed open or a logged error gives False.
    ''' </summary>
    Private Function GetFilterCriteriaFromDB(ByVal strFilterCriteriaName As String, ByVal DesiredFormat As FilterConditionOutputFormatEnum, ByVal iFilterConditionProcessingFlags As Short, ByRef varFilterCriteria As Object) As Boolean
        '
        Dim lRet As Boolean
        Dim oDBObj As DatabaseHelper
        Dim oRS As Object = Nothing
        Dim oConn As Object = Nothing
        Dim iCounterOne As Short
        Dim strFilterCondition As String
        Dim strNewFilterCondition As String = ""
        ' Declared as Object so it can hold either the joined string or the ReDim'd array,
        ' depending on the requested format.
        Dim strCombinedFilterConditions As Object = Nothing

        On Error GoTo ErrHandler

        oDBObj = New DatabaseHelper()
        oDBObj.AppPath = mstrAppPath
        oDBObj.ErrorLogFileName = mstrLogFilePathName

        GetFilterCriteriaFromDB = False
        lRet = False

        If Not ISEmpty(strFilterCriteriaName) Then
            If oDBObj.OpenConnection(oConn, GetAppDataDirectory(FilterCriteriaDBFileName)) Then
                If oDBObj.OpenRecordSet(oRS, "SELECT [Filter Condition] FROM [tblReportFilterCriteria] WHERE [Filter Criteria Name]=" & ToSqlStringLiteral(strFilterCriteriaName) & " ORDER BY [Sno]", oConn, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockReadOnly, ReportConstants.CursorLocation.adUseClient) Then
                    ' String format: each condition gets a trailing space. If the rows [A] = 'x'
                    ' and AND [B] = 'y' pass through unchanged, the result is ([A] = 'x' AND [B] =
                    ' 'y' ). Note the space before the closing parenthesis.
                    If DesiredFormat = FilterConditionOutputFormatEnum.FilterConditionOutputFormatString Then
                        ' -- Walk thru the each line item.
                        varFilterCriteria = Nothing
                        Do While Not oRS.EOF
                            strFilterCondition = oRS("Filter Condition").Value
                            If (ParseFilterCondition(strFilterCondition, strNewFilterCondition, iFilterConditionProcessingFlags)) Then
                                strCombinedFilterConditions = strCombinedFilterConditions & strNewFilterCondition & Space(1)
                            Else
                                strCombinedFilterConditions = strCombinedFilterConditions & strFilterCondition & Space(1)
                            End If

                            oRS.MoveNext()
                        Loop

                        ' With no rows the value is still Nothing, so Len gives 0 and no empty
                        ' parentheses are produced.
                        If Len(strCombinedFilterConditions) <> 0 Then
                            strCombinedFilterConditions = "(" & strCombinedFilterConditions & ")"
                        End If
                    ElseIf DesiredFormat = FilterConditionOutputFormatEnum.FilterConditionOutputFormatArray Then
                        If Not IsNothing(varFilterCriteria) Then
                            varFilterCriteria = Nothing
                        End If

                        iCounterOne = 0
                        ' The recordset uses a client-side cursor (adUseClient), so ADO reports a
                        ' real RecordCount for sizing the array. With zero rows the output stays
                        ' Nothing.
                        If oRS.Recordcount > 0 Then
                            ReDim strCombinedFilterConditions(oRS.Recordcount - 1)
                            Do While Not oRS.EOF
                                strFilterCondition = oRS("Filter Condition").Value
                                If (ParseFilterCondition(strFilterCondition, strNewFilterCondition, iFilterConditionProcessingFlags)) Then
                                    ' Array slots follow read order, so index 0 holds the lowest
                                    ' Sno.
                                    strCombinedFilterConditions(iCounterOne) = strNewFilterCondition
                                Else
                                    strCombinedFilterConditions(iCounterOne) = strFilterCondition
                                End If

                                iCounterOne = iCounterOne + 1
                                oRS.MoveNext()
                            Loop
                        End If
                    End If
                    '
                    oDBObj.CloseRecordset(oRS, True)
                    ' Set only after the recordset opened, so a failed OpenRecordSet still leaves
                    ' the output Nothing and returns False.
                    lRet = True
                End If
                '
                varFilterCriteria = strCombinedFilterConditions
                oDBObj.CloseConnection(oConn)
                '
            End If
        End If

' Cleanup for both paths. The recordset and connection are closed again only if the earlier close
' left a reference.
typ_exit:
        GetFilterCriteriaFromDB = lRet
        If Not oRS Is Nothing Then
            oDBObj.CloseRecordset(oRS, True)
        End If
        If Not oConn Is Nothing Then
            oDBObj.CloseConnection(oConn)
        End If
        oDBObj = Nothing
        Exit Function
        '
ErrHandler:
        If Not ISEmpty(mstrLogFilePathName) Then
            Call WriteToLogFile(mstrLogFilePathName, Err.Number, Err.Description, csModName, "GetFilterCriteriaFromDB")
        End If
        lRet = False
        Resume typ_exit
        '
    End Function

    Private Function IsValidCreationDisposition(ByVal disposition As ReportFilterCriteriaCreationDispositionEnum) As Boolean
        '
        Dim lRet As Boolean

        ' True only for the three defined dispositions 1, 2 and 3.
        If (disposition <> ReportFilterCriteriaCreationDispositionEnum.rfcDispositionCreateNew) And _
           (disposition <> ReportFilterCriteriaCreationDispositionEnum.rfcDispositionEditExisting) And _
            (disposition <> ReportFilterCriteriaCreationDispositionEnum.rfcDispositionCreateNewFromArray) Then
            lRet = False
        Else
            lRet = True
        End If

        IsValidCreationDisposition = lRet

    End Function

    ''' <summary>
    ''' Called from outside this file, presumably by the form. Records the name and dirty flag, and
    ''' copies each list box item's text into a new zero-based array. An empty list box leaves the
    ''' array Nothing. InvokeDialog reads these three fields after the dialog closes.
    ''' </summary>
    Friend Sub SetFilterCriteriaState(ByVal strFilterCriteriaName As String, ByVal bIsDirty As Boolean, ByRef ReportFilterCrtieria As System.Windows.Forms.ListBox)
        '
        Dim lngCount As Short
        '
        ' Set the current Filter criteria.
        mCurrentReportFilterCriteriaCriteriaName = strFilterCriteriaName

        mCurrentReportCriteriaDirty = bIsDirty

        If Not IsNothing(mvarCurrentReportFilterCriteria) Then
            ' The previous array is dropped first, so an empty list box never returns stale
            ' conditions.
            mvarCurrentReportFilterCriteria = Nothing
        End If

        If ReportFilterCrtieria.Items.Count > 0 Then
            ReDim mvarCurrentReportFilterCriteria(ReportFilterCrtieria.Items.Count - 1)
            For lngCount = 0 To ReportFilterCrtieria.Items.Count - 1
                ' GetItemString from the VB6 compatibility library returns the display text of the
                ' item at that index.
                mvarCurrentReportFilterCriteria(lngCount) = Microsoft.VisualBasic.Compatibility.VB6.Support.GetItemString(ReportFilterCrtieria, lngCount)
            Next lngCount
        End If

    End Sub    

    ''' <summary>
    ''' Clears the list box, then fills it with the stored conditions in Sno order. Returns False
    ''' when the read fails or no rows exist; the list box is left empty in those cases.
    ''' </summary>
    Friend Function LoadFilterConditionsToListBox(ByRef strFilterCriteriaName As String, ByRef ReportFilterCriteriaCollection As System.Windows.Forms.ListBox) As Boolean
        '
        Dim iFilterConditionProcessingFlags As Short
        Dim lngCount As Short
        Dim lRet As Boolean
        '
        lRet = False
        LoadFilterConditionsToListBox = False

        ReportFilterCriteriaCollection.Items.Clear()

        ' 9 = &H1 + &H8: stored ANSI dates are turned back into date values, and pattern words
        ' stay readable for editing.
        iFilterConditionProcessingFlags = RptFilterCriteria.FilterConditionProcessingFlagsEnum.FCP_FLAG_DATE_VALUE_FORMAT_DATE + RptFilterCriteria.FilterConditionProcessingFlagsEnum.FCP_FLAG_SKIP_PATTERN_OPERATOR_TRANSLATION
        Dim varFilterCriteria As Object = Nothing
        If (GetFilterCriteriaFromDB(strFilterCriteriaName, FilterConditionOutputFormatEnum.FilterConditionOutputFormatArray, iFilterConditionProcessingFlags, varFilterCriteria)) Then
            If Not IsNothing(varFilterCriteria) Then
                For lngCount = 0 To UBound(varFilterCriteria)
                    ReportFilterCriteriaCollection.Items.Add(varFilterCriteria(lngCount))
                Next lngCount

                lRet = True
            End If
        End If

        LoadFilterConditionsToListBox = lRet
        '
    End Function
    '
    ' Function parses the given filter condition of the form
    ' ([Rptdate] >= #20100601# AND [Rptdate] <= #20100630# And ([LGEntityCode] starts with "RE" OR [LGCnsctvCode] starts with "R1")
    ' to
    ' ([Rptdate] >= #2010-06-01# AND [Rptdate] <= #2010-06-30# And ([LGEntityCode] like 'RE%' OR [LGCnsctvCode] like 'R1%')
    '
    Public Function ParseFilterCondition(ByVal strFilterCondition As String, ByRef strFormattedDateValue As String, ByVal iFilterConditionProcessingFlags As Short) As Boolean
        '
        Dim bVBDefinedPatternOperator As Boolean
        Dim strFirstHalfCondition As String
        Dim strSecondHalfCondition As String
        Dim strValue As String = ""
        Dim strFormattedValue As String
        Dim strFormattedField As String = ""
        Dim strSecondHalf As String
        Dim dtTime As Date
        Dim iIndex As Short
        Dim iFirstCloseBraceCount As Short
        Dim iLastOpenBraceCount As Short
        Dim bRet As Boolean
        Dim strFirstPattern As String
        Dim strFilterConditionPrefix As String = Nothing

        On Error GoTo ErrHandler

        iLastOpenBraceCount = 0
        iFirstCloseBraceCount = 0
        '
        ' -- Filter condition with prefix 'AND' or 'OR'
        strFormattedDateValue = Nothing
        ' The prefix is cut by taking the text from position 5. That fits AND plus one space and
        ' OR plus two spaces: OR  [A] = 'b' becomes [A] = 'b'. The same widths are used when the
        ' prefix is put back.
        If Mid(strFilterCondition, 1, 3) = "AND" Then
            strFilterConditionPrefix = "AND "
        ElseIf Mid(strFilterCondition, 1, 2) = "OR" Then
            strFilterConditionPrefix = "OR  "
        End If

        If Not ISEmpty(strFilterConditionPrefix) Then
            strFilterCondition = Mid(strFilterCondition, 5)
        End If

        strSecondHalf = Nothing

        ' Forward count of leading ( and backward count of trailing ). For (([A] = 'x') this gives
        ' 2 and 1, and ConcateOpenAndCloseBrace restores them around the rewritten condition.
        iLastOpenBraceCount = GetRepeatingCharCount(strFilterCondition, iLastOpenBraceCount, "(", False)
        iFirstCloseBraceCount = GetRepeatingCharCount(strFilterCondition, iFirstCloseBraceCount, ")", True)
        ' When the text opens with parentheses, everything before the first [ is dropped, so the
        ' field always starts the remaining text.
        If Mid(strFilterCondition, 1, 1) = "(" Then
            iIndex = InStr(strFilterCondition, "[")
            strSecondHalf = Mid(strFilterCondition, 1, iIndex - 1)
            strFilterCondition = Mid(strFilterCondition, iIndex)
        End If

        ' strFirstHalfCondition keeps the field with its brackets, such as [Rptdate]. The rest is
        ' trimmed, for example >= #20100601#.
        iIndex = InStr(strFilterCondition, "]")
        strFirstHalfCondition = Mid(strFilterCondition, 1, iIndex)
        strFilterCondition = Trim(Mid(strFilterCondition, iIndex + 1))

        iIndex = 0
        bVBDefinedPatternOperator = True
        ' Collects characters into the operator until the first ' or #. The condition is expected
        ' to contain one of them. For >= #20100601# the operator becomes >= and iIndex ends at 4,
        ' the position of the #.
        Do While bVBDefinedPatternOperator = True
            strFirstPattern = Mid(strFilterCondition, iIndex + 1, 1)
            iIndex = iIndex + 1
            If (Trim(strFirstPattern) <> "'") And (Trim(strFirstPattern) <> "#") Then
                strValue = strValue + strFirstPattern
            Else
                bVBDefinedPatternOperator = False '
            End If
        Loop

        strValue = Trim(strValue)
        '
        ' -- Perform special handling only if the condition is of type BEFORE, WITHIN etc.
        bVBDefinedPatternOperator = False
        ' Only flag value 20 maps the words before, within and is to comparison operators. It also
        ' marks the value for relative date or null handling.
        If iFilterConditionProcessingFlags = FilterConditionProcessingFlagsEnum.FCP_FLAG_PATTERN_OPERATOR_FORMAT_SQL + FilterConditionProcessingFlagsEnum.FCP_FLAG_DATE_VALUE_FORMAT_SQL_COMPATIBLE Then
            ConWhenOperators(strValue, bVBDefinedPatternOperator)
        End If

        ' Keeps the opening delimiter as the first character, giving #20100601#.
        strFilterCondition = Mid(strFilterCondition, iIndex)
        '
        ' Check whether filter condition is in the form of [Rptdate] >= #20100601# AND [Rptdate] <= #20100630#
        ' or [Rptdate] >= '20100601' AND [Rptdate] <= '20100630#.
        '
        ' -- Filter condition with #..#
        If (Left(strFilterCondition, 1) = "#") Then
            ' Only #-delimited values set bRet here. For #20100601#, iIndex is the closing # at
            ' position 10, and the value taken is 20100601. A quoted value leaves bRet False
            ' unless a pattern word follows.
            bRet = True
            iIndex = InStr(2, strFilterCondition, "#")
            strSecondHalfCondition = Mid(strFilterCondition, 2, iIndex - 2)
            '
            ' -- Filter condition with '..'
        ElseIf (Left(strFilterCondition, 1) = "'") Then '
            iIndex = InStr(2, strFilterCondition, "'")
            strSecondHalfCondition = Mid(strFilterCondition, 2, iIndex - 2)
        End If

        If bVBDefinedPatternOperator = True Then
            ' Replaces relative spans such as 3 day(s) with a timestamp, and turns null or not
            ' null into an empty value with = or <>.
            AlterSpecialDateOperators(strSecondHalfCondition, strValue)
        End If

        If bRet Then
            If Len(strFilterCondition) > iIndex Then
                 strSecondHalf = Mid(strFilterCondition, iIndex + 1)
            End If

            ' -- Dont change the date format for comparing time as calculated is already in the format of 'yyyymmdd'
            If (iFilterConditionProcessingFlags And FilterConditionProcessingFlagsEnum.FCP_FLAG_DATE_VALUE_FORMAT_DATE) = FilterConditionProcessingFlagsEnum.FCP_FLAG_DATE_VALUE_FORMAT_DATE Then
                If (Not IsDate(strSecondHalfCondition)) Then
                    strFormattedValue = ConvertANSIDateStringToDate(strSecondHalfCondition, False)
                End If
            ElseIf (iFilterConditionProcessingFlags And FilterConditionProcessingFlagsEnum.FCP_FLAG_DATE_VALUE_FORMAT_ANSI_STRING) = FilterConditionProcessingFlagsEnum.FCP_FLAG_DATE_VALUE_FORMAT_ANSI_STRING Then
                If IsDate(strSecondHalfCondition) Then
                    dtTime = strSecondHalfCondition
                    strFormattedValue = ConvertDateToANSIDateString(dtTime, False)
                Else
                    strFormattedValue = strSecondHalfCondition
                End If
            ElseIf (iFilterConditionProcessingFlags And FilterConditionProcessingFlagsEnum.FCP_FLAG_DATE_VALUE_FORMAT_SQL_COMPATIBLE) = FilterConditionProcessingFlagsEnum.FCP_FLAG_DATE_VALUE_FORMAT_SQL_COMPATIBLE Then
                If Not IsDate(strSecondHalfCondition) Then
                    strFormattedValue = strSecondHalfCondition
                Else
                    dtTime = strSecondHalfCondition
                    strFormattedValue = ConvertDateToANSIDateString(dtTime, True)
                End If
            End If

            ' With the SQL-compatible flag, the field is wrapped as format([Rptdate], 'yyyyMMdd')
            ' and compared with the quoted value. Otherwise the #value# form is rebuilt around the
            ' converted date.
            If Not ISEmpty(strFormattedValue) Then
                If (iFilterConditionProcessingFlags And FilterConditionProcessingFlagsEnum.FCP_FLAG_DATE_VALUE_FORMAT_SQL_COMPATIBLE) = FilterConditionProcessingFlagsEnum.FCP_FLAG_DATE_VALUE_FORMAT_SQL_COMPATIBLE Then
                    strFormattedDateValue = strFilterConditionPrefix & "format(" & strFirstHalfCondition & ", 'yyyyMMdd') " & strValue & Space(1) & Quotes(strFormattedValue)
                Else
                    strFormattedDateValue = strFilterConditionPrefix & strFirstHalfCondition & Space(1) & strValue & Space(1) & "#" & strFormattedValue & "#"
                End If
            Else
                If (iFilterConditionProcessingFlags And FilterConditionProcessingFlagsEnum.FCP_FLAG_DATE_VALUE_FORMAT_SQL_COMPATIBLE) = FilterConditionProcessingFlagsEnum.FCP_FLAG_DATE_VALUE_FORMAT_SQL_COMPATIBLE Then
                    ' An empty value, for example after null or not null was cleared, is compared
                    ' with an empty quoted string using the = or <> chosen earlier. This happens
                    ' only when the SQL-compatible flag is set.
                    strFormattedDateValue = strFilterConditionPrefix & "format(" & strFirstHalfCondition & ", 'yyyyMMdd') " & strValue & Space(1) & Quotes(String.Empty)
                End If
            End If
        End If

        '
        If (strValue = "starts with" Or strValue = "ends with" Or _
            strValue = "does not start with" Or strValue = "does not end with" Or _
            strValue = "contains" Or strValue = "does not contain") Then
            ' The case for SQL Database access

            bRet = True
            ' Pattern words always make the result True. When the value is blank,
            ' GetFormattedFieldForPatternOperator returns Nothing and the earlier output is kept.
            strFormattedField = GetFormattedFieldForPatternOperator(strFirstHalfCondition, strValue, strSecondHalfCondition)
            If Not ISEmpty(strFormattedField) Then
                If (iFilterConditionProcessingFlags And FilterConditionProcessingFlagsEnum.FCP_FLAG_PATTERN_OPERATOR_FORMAT_SQL) = FilterConditionProcessingFlagsEnum.FCP_FLAG_PATTERN_OPERATOR_FORMAT_SQL Then
                    ' The SQL form puts one more space after the prefix, so AND becomes AND
                    ' followed by two spaces before the like expression.
                    strFormattedDateValue = strFilterConditionPrefix & Space(1) & strFormattedField
                Else
                    ' Without flag &H10, the word operator is kept and only the value is
                    ' re-quoted. This is the form that flags 9 and 10 produce.
                    strFormattedDateValue = strFilterConditionPrefix & strFirstHalfCondition & Space(1) & strValue & Space(1) & Quotes(strSecondHalfCondition)
                End If
            End If
        End If

        ' Parentheses are re-added to whatever result was built, opening ones after the prefix and
        ' closing ones at the end.
        ConcateOpenAndCloseBrace(strFormattedDateValue, strFilterConditionPrefix, iLastOpenBraceCount, iFirstCloseBraceCount)

        ParseFilterCondition = bRet

        Exit Function

ErrHandler:

        ' Any runtime error ends the function here without assigning its value, so it returns
        ' False and callers keep the original condition.
        bRet = False

        Exit Function

    End Function

    ' Function that retuns the count of repeating character str.
    ' depending upone the existance, true or false is used
    ' for lookup either from start to end or end to start.
    ' All other chars will terminate the lookup.
    Private Function GetRepeatingCharCount(ByVal strString As String, ByRef lCount As Short, ByVal str As String, ByVal bBackward As Boolean) As Short
        ' lCount is both input and output; every caller passes 0. Counting starts at the first or
        ' last character and stops at the first different one. For (([A] forward the result is 2.
        ' A Nothing or empty string returns the default 0.
        Dim iTargetIndex As Short
        '
        If (Not strString Is Nothing) Then
            If strString.Length > 0 Then
                If bBackward = True Then
                    iTargetIndex = strString.Length - 1
                Else
                    iTargetIndex = 0
                End If

                While (String.Compare(strString.Chars(iTargetIndex), str) = 0)
                    lCount = lCount + 1
                    If bBackward = True Then
                        iTargetIndex = iTargetIndex - 1
                    Else
                        iTargetIndex = iTargetIndex + 1
                    End If
                End While

                GetRepeatingCharCount = lCount
            End If
        End If
        '
    End Function
    '
    Private Sub ConcateOpenAndCloseBrace(ByRef strString As String, ByVal strFilterConditionPrefix As String, ByVal iLastOpenCharCount As Short, ByVal iFirstCloseCharCount As Short)
        ' Builds n opening and m closing parentheses. Opening ones go straight after the prefix
        ' when there is one, otherwise at the start; closing ones are appended. With prefix AND,
        ' one open and no close, AND [A] = 'x' becomes AND ([A] = 'x'.
        Dim i As Short
        Dim strBraceStr As String = String.Empty
        Dim strCombineBraceStr As String = String.Empty

        ' --- Adding the count open brace.
        If (iLastOpenCharCount > 0) Then
            For i = 0 To (iLastOpenCharCount - 1)
                strBraceStr = strBraceStr & "("
            Next i
        End If

        ' --- Adding the count close brace.
        If (iFirstCloseCharCount > 0) Then
            For i = 0 To (iFirstCloseCharCount - 1)
                strCombineBraceStr = strCombineBraceStr & ")"
            Next i
        End If

        If (strBraceStr.Length > 0) Then
            If (String.IsNullOrEmpty(strFilterConditionPrefix)) Then
                strString = strBraceStr & strString
            Else
                ' Inserting at the prefix length relies on strString starting with that prefix,
                ' which every result built in ParseFilterCondition does.
                strString = strString.Insert(strFilterConditionPrefix.Length, strBraceStr)
            End If
        End If

        If (strCombineBraceStr.Length > 0) Then
            strString = strString + strCombineBraceStr
        End If
        '
    End Sub
    '
    Private Sub ConWhenOperators(ByRef strOperator As String, ByRef bSpecialDateOperator As Boolean)
        '
        Select Case strOperator
            ' before becomes <= and within becomes >=. is keeps its text but is still flagged. Any
            ' other operator is left as it is, and the flag keeps the False that
            ' ParseFilterCondition set.
            Case "before"
                strOperator = "<="
                bSpecialDateOperator = True
            Case "within"
                strOperator = ">="
                bSpecialDateOperator = True
            Case "is"
                bSpecialDateOperator = True
        End Select
        '
    End Sub

    ''' <summary>
    ''' Units are tested in the order day, month, week, year, by substring. The plain null and not
    ''' null tests need an exact, case-sensitive match. A blank value returns at once.
    ''' </summary>
    Private Sub AlterSpecialDateOperators(ByRef strFilterConditionString As String, ByRef strOperator As String)
        '
        If String.IsNullOrEmpty(strFilterConditionString) Then
            Return
        End If
        '
        If (strFilterConditionString.Contains("day(s)")) Then
            GetDurationForTimeSpan(strFilterConditionString, "day(s)")
        ElseIf (strFilterConditionString.Contains("month(s)")) Then
            GetDurationForTimeSpan(strFilterConditionString, "month(s)")
        ElseIf (strFilterConditionString.Contains("week(s)")) Then
            GetDurationForTimeSpan(strFilterConditionString, "week(s)")
        ElseIf (strFilterConditionString.Contains("year(s)")) Then
            GetDurationForTimeSpan(strFilterConditionString, "year(s)")
        ElseIf (String.Compare(strFilterConditionString, "null") = 0 OrElse String.Compare(strFilterConditionString, "not null") = 0) Then
            ' null gives =, not null gives <>. The value is cleared, so the SQL-compatible form
            ' compares the formatted field with an empty string.
            If strFilterConditionString = "null" Then
                strOperator = "="
            Else
                strOperator = "<>"
            End If

            strFilterConditionString = String.Empty
        End If
        '
    End Sub

    ''' <summary>
    ''' Strips the unit suffix, reads the leading number, subtracts that span from Date.Now and
    ''' replaces the value with the timestamp text. For 5 day(s) the count is 5 and the value
    ''' becomes the current time minus five days. For 3 week(s) it is 21 days.
    ''' </summary>
    Private Sub GetDurationForTimeSpan(ByRef strDOperatorCondition As String, ByVal str As String)
        Dim dDuration As Double
        Dim strDuration As String
        '
        Try
            Select Case str
                Case "day(s)"
                    strDuration = strDOperatorCondition.Substring(0, strDOperatorCondition.Length - "day(s)".Length)
                    strDuration = strDuration.Trim()
                    ' Days apply even for 0, giving the current time. Week, month and year counts
                    ' of 0 leave the original text.
                    dDuration = CInt(strDuration)

                    strDOperatorCondition = Date.Now.AddDays(-dDuration).ToString("yyyyMMddhhmmss").ToString()
                Case "week(s)"
                    strDuration = strDOperatorCondition.Substring(0, strDOperatorCondition.Length - "week(s)".Length)
                    strDuration = strDuration.Trim()
                    dDuration = strDuration
                    If (dDuration <> 0) Then
                        dDuration = dDuration * 7
                        strDOperatorCondition = Date.Now.AddDays(-dDuration).ToString("yyyyMMddhhmmss").ToString()
                    End If

                Case "month(s)"
                    strDuration = strDOperatorCondition.Substring(0, strDOperatorCondition.Length - "month(s)".Length)
                    strDuration = strDuration.Trim()
                    dDuration = strDuration
                    If (dDuration <> 0) Then
                        strDOperatorCondition = Date.Now.AddMonths(CInt(-dDuration)).ToString("yyyyMMddhhmmss").ToString()
                    End If
                Case "year(s)"
                    strDuration = strDOperatorCondition.Substring(0, strDOperatorCondition.Length - "week(s)".Length)
                    strDuration = strDuration.Trim()
                    dDuration = strDuration
                    If (dDuration <> 0) Then
                        strDOperatorCondition = Date.Now.AddYears(CInt(-dDuration)).ToString("yyyyMMddhhmmss").ToString()
                    End If
            End Select

        Catch ex As Exception
            ' Any exception, such as a count that is not numeric, is logged, and the value keeps
            ' whatever it held when the exception occurred.
            WriteToLogFile(mstrLogFilePathName, Err.Number, ex.Message, csModName, "GetDurationForTimeSpan")
        End Try
    End Sub

    ''' <summary>
    ''' Builds the SQL like form of a pattern word. [LGEntityCode], starts with and RE give
    ''' [LGEntityCode] like RE% in quotes; contains wraps the value in % on both sides. like and not
    ''' like turn * into % and ? into _. A blank value returns Nothing.
    ''' </summary>
    Private Function GetFormattedFieldForPatternOperator(ByVal strFirstHalfCondition As String, ByVal strOperator As String, ByVal strValue As String) As String
        '
        Dim lRet As String = Nothing
        Dim strFormattedField As String
        '
        If (Len(Trim(strValue)) = 0) Then
            Return lRet
        End If
        '
        Select Case strOperator
            Case "like", "not like"
                ' -- Convert * -> % and ? -> _
                strFormattedField = Replace(strValue, "*", "%")
                strFormattedField = Replace(strFormattedField, "?", "_")
                strFormattedField = strFirstHalfCondition & Space(1) & strOperator & Quotes(strFormattedField)
            Case "starts with"
                strFormattedField = strValue & "%"
                strFormattedField = strFirstHalfCondition & " like " & Quotes(strFormattedField)
            Case "does not start with"
                strFormattedField = strValue & "%"
                strFormattedField = strFirstHalfCondition & " not like " & Quotes(strFormattedField)
            Case "ends with"
                strFormattedField = strFirstHalfCondition & " like " & Quotes("%" & strValue)
            Case "does not end with"
                strFormattedField = strFirstHalfCondition & " not like " & Quotes("%" & strValue)
            Case "contains"
                strFormattedField = strFirstHalfCondition & " like " & Quotes("%" & strValue & "%")
            Case "does not contain"
                strFormattedField = strFirstHalfCondition & " not like " & Quotes("%" & strValue & "%")
            Case Else
                strFormattedField = strFirstHalfCondition & Space(1) & strOperator & Quotes(strValue)
        End Select
        '
        lRet = strFormattedField
        '
        Return lRet
        '
    End Function
    '
    Private Function ValidateFieldList(ByRef varFieldList As Object, ByRef varFieldDataTypeList As Object) As Boolean
        ' Returns True or raises rfcErrorInvalidArgument. Both lists must be present, must have
        ' equal upper bounds, must hold no blank names, and each type must lie from FieldTypeText
        ' to FieldTypeEqualsOrNotEqualsType inclusive.
        Dim bRet As Boolean = False
        Dim iCounter As Short
        '
        If Not IsNothing(varFieldList) And Not IsNothing(varFieldDataTypeList) Then
            Dim iFieldListCount, iFieldListDataTypeCount As Short
            iFieldListCount = UBound(varFieldList)
            iFieldListDataTypeCount = UBound(varFieldDataTypeList)
            ' Only the upper bounds are compared, so both lists are treated as zero-based. Three
            ' names with two types give upper bounds 2 and 1 and raise the mismatch error.
            If iFieldListCount = iFieldListDataTypeCount Then
                For iCounter = 0 To iFieldListCount
                    If ISEmpty(Trim(varFieldList(iCounter))) Then
                        Err.Raise(ReportFilterCriteriaErrorConstants.rfcErrorInvalidArgument, csModName, csErrMsgEmptyFieldName)
                    End If
                Next

                For iCounter = 0 To iFieldListDataTypeCount
                    If Not ((varFieldDataTypeList(iCounter) >= ReportConstants.FilterFieldType.FieldTypeText) And (varFieldDataTypeList(iCounter) <= ReportConstants.FilterFieldType.FieldTypeEqualsOrNotEqualsType)) Then
                        Err.Raise(ReportFilterCriteriaErrorConstants.rfcErrorInvalidArgument, csModName, csErrMsgInvalidFieldType)
                    End If
                Next
                bRet = True
            Else
                Err.Raise(ReportFilterCriteriaErrorConstants.rfcErrorInvalidArgument, csModName, csErrMsgFieldListEntriesMismatch)
            End If
        Else
            Err.Raise(ReportFilterCriteriaErrorConstants.rfcErrorInvalidArgument, csModName, csErrMsgEmptyFieldListPassed)
        End If

        ValidateFieldList = bRet
    End Function
    '
    Friend Function SetFieldListFromListBox(ByRef ListOfFilterConditions As System.Windows.Forms.ListBox) As Boolean
        '
        Dim iCounterOne As Short
        ' Copies the list box texts into an array and checks their fields against mcFieldList.
        ' Nothing assigns the return value, so it is always False. A failure shows only as the
        ' re-raised error, for example rfcErrorFieldNotFound with its original message.
        Dim lErrNumber As Integer
        Dim strErrMsg As String
        Dim varAllFilterConditions As Object = Nothing

        On Error GoTo ErrHandler

        If Not ListOfFilterConditions Is Nothing Then
            If ListOfFilterConditions.Items.Count > 0 Then

                ReDim varAllFilterConditions(ListOfFilterConditions.Items.Count - 1)
                For iCounterOne = 0 To ListOfFilterConditions.Items.Count - 1
                    varAllFilterConditions(iCounterOne) = Microsoft.VisualBasic.Compatibility.VB6.Support.GetItemString(ListOfFilterConditions, iCounterOne)
                Next iCounterOne

                ' -- Check whether the fields of the filter conditions are in the field list.
                ValidateCriteriaFields(varAllFilterConditions, mcFieldList)
            End If
        End If

        Exit Function
        '
ErrHandler:
        ' Number and text are captured before cleanup, then raised again with csModName as the
        ' source.
        lErrNumber = Err.Number
        strErrMsg = Err.Description

        If (Not IsNothing(varAllFilterConditions)) Then
            varAllFilterConditions = Nothing
        End If

        If (lErrNumber <> 0) Then
            Err.Raise(lErrNumber, csModName, strErrMsg)
        End If

    End Function

    Private Function CreateReportCriteriaDatabase(ByVal strDBLocation As String) As Boolean
        '
        ' Return True if successful in creating the database.
        '
        ' Check whether the filter database is created.
        Dim oDBObj As DatabaseHelper
        ' Returns True only when the file did not exist, CreateMDB made it, and both tables were
        ' created. If the file already exists the function returns False, and Initialize turns
        ' that into a raised error. Errors are logged and give False.
        Dim oConn As Object = Nothing
        Dim lErrNumber As Integer
        Dim strErrMsg As String

        On Error GoTo ErrHandler

        oDBObj = New DatabaseHelper()
        oDBObj.AppPath = mstrAppPath
        oDBObj.ErrorLogFileName = mstrLogFilePathName

        CreateReportCriteriaDatabase = False

        If (Len(FileSystem.Dir(strDBLocation, FileAttribute.ReadOnly Or FileAttribute.Hidden)) = 0) Then
            If (CreateMDB(strDBLocation)) Then
                If (oDBObj.OpenConnection(oConn, strDBLocation)) Then
                    ' One row per condition: the criteria name, report id and report type are
                    ' repeated on each row, the condition text is a Memo, and Sno gives the order.
                    oConn.Execute("Create table [tblReportFilterCriteria] ([Filter Criteria Name] Text(200), [Report ID] Text(100), [Report Type] Integer, [Filter Condition] Memo, [Sno] Integer)", , adExecuteNoRecords)
                    oConn.Execute("Create Table [tblReportFilterCriteriaFields]  ([Filter Criteria Name] Text(200), [Report ID] Text(100), [Report Type] Integer, [Field] Memo)", , adExecuteNoRecords)
                    CreateReportCriteriaDatabase = True
                End If
            End If
        End If

        ' Skips the handler on success. Both paths end at typ_exit, which closes the connection if
        ' one was opened.
        GoTo typ_exit

ErrHandler:
        lErrNumber = Err.Number
        strErrMsg = Err.Description

        If Not ISEmpty(mstrLogFilePathName) Then
            WriteToLogFile(mstrLogFilePathName, lErrNumber, strErrMsg, csModName, "CreateReportCriteriaDatabaseError")
        End If

        CreateReportCriteriaDatabase = False

        Resume typ_exit

typ_exit:
        If Not oConn Is Nothing Then
            oDBObj.CloseConnection(oConn)
        End If
        oDBObj = Nothing

    End Function

    ''' <summary>
    ''' Uses ADOX Catalog.Create with the Jet 4.0 OLE DB provider to write a new, empty Access
    ''' database at the path. Any error is logged and gives False.
    ''' </summary>
    Private Function CreateMDB(ByRef strDBLocation As String) As Boolean

        On Error GoTo errHandler

        Dim bRet As Boolean
        bRet = False

        Dim strDatabaseFullPathName As String
        Dim objCatalog As Object = CreateObject("ADOX.Catalog")

        strDatabaseFullPathName = strDBLocation

        objCatalog.Create("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strDatabaseFullPathName)

        bRet = True

typ_exit:

        CreateMDB = bRet
        objCatalog = Nothing

        Exit Function

errHandler:

        If Not ISEmpty(mstrLogFilePathName) Then
            WriteToLogFile(mstrLogFilePathName, Err.Number, Err.Description, csModName, "CreateMDB")
        End If

        Resume typ_exit
    End Function

    ''' <summary>
    ''' Uses AppPath when it is not blank, otherwise the executable's directory. A backslash is
    ''' added only when missing, so D:\App and D:\App\ both give D:\App\EVRENORptFiltCrt.dat.
    ''' </summary>
    Private Function GetAppDataDirectory(ByRef strFileName As String) As String
        '
        Dim strRet As String
        Dim strAppPath As String

        strAppPath = AppPath

        If ISEmpty(Trim(strAppPath)) Then
            strRet = My.Application.Info.DirectoryPath & IIf(Right(My.Application.Info.DirectoryPath, 1) <> "\", "\", "") & strFileName
        Else
            strRet = strAppPath & IIf(Right(strAppPath, 1) <> "\", "\", "") & strFileName
        End If

        GetAppDataDirectory = strRet

    End Function

    Private Function ToSqlStringLiteral(ByVal strValue As String) As String
        ' Doubles each embedded single quote and wraps the result, so O'Brien becomes 'O''Brien'.
        Return "'" & Replace(strValue, "'", "''") & "'"
    End Function

    Private Function DoesFilterCriteriaExistInDB(ByVal strFilterCriteriaName As String) As Boolean
        '
        ' Return true if exists in DB, else return false.
        Dim lRet As Boolean
        ' Counts the rows stored under the name; any count above zero means it exists. A blank
        ' name returns False without opening the database. This method has no handler, so database
        ' errors propagate to the caller.
        Dim oDBObj As DatabaseHelper
        Dim strDBName As String
        Dim strWherecondition As String

        lRet = False

        If Not ISEmpty(Trim(strFilterCriteriaName)) Then
            strDBName = GetAppDataDirectory(FilterCriteriaDBFileName)
            oDBObj = New DatabaseHelper()
            oDBObj.AppPath = mstrAppPath
            oDBObj.ErrorLogFileName = mstrLogFilePathName

            strWherecondition = "[Filter Criteria Name]=" & ToSqlStringLiteral(strFilterCriteriaName)
            If (oDBObj.GetRecordCount("tblReportFilterCriteria", strDBName, strWherecondition) = 0) Then
                lRet = False
            Else
                lRet = True
            End If
        End If

        oDBObj = Nothing
        DoesFilterCriteriaExistInDB = lRet

    End Function

    Private Function GetFieldsFromFilterConditons(ByRef FilterConditions As Object, ByRef Fields As Object) As Boolean
        ' For each condition, takes the text from the first [ through the first ], brackets
        ' included; AND ([Rptdate] >= #20100601# gives [Rptdate]. Fields is resized to match.
        ' Entries without a bracket pair stay Nothing. A non-array input or a logged error gives
        ' False.
        Dim iFilterConditionCount As Short
        Dim iCounter As Short
        Dim iFieldStart As Short
        Dim iFieldEnd As Short
        Dim bRet As Boolean

        On Error GoTo ErrHandler

        If Not (IsNothing(FilterConditions)) Then
            If IsArray(FilterConditions) Then
                ReDim Fields(UBound(FilterConditions))
                iFilterConditionCount = UBound(FilterConditions)
                For iCounter = 0 To iFilterConditionCount
                    iFieldStart = InStr(1, FilterConditions(iCounter), "[")
                    iFieldEnd = InStr(1, FilterConditions(iCounter), "]")
                    If ((iFieldStart > 0) And (iFieldEnd > 0)) Then
                        ' Requires the ] to come after the [; otherwise the slot is left empty.
                        If iFieldEnd - iFieldStart > 0 Then
                            Fields(iCounter) = Mid(FilterConditions(iCounter), iFieldStart, iFieldEnd - iFieldStart + 1)
                        End If
                    End If
                Next
                bRet = True
            End If
        End If

typ_exit:
        GetFieldsFromFilterConditons = bRet
        Exit Function

ErrHandler:
        If Not ISEmpty(mstrLogFilePathName) Then
            Call WriteToLogFile(mstrLogFilePathName, Err.Number, Err.Description, csModName, "GetFieldsFromFilterConditons")
        End If
        bRet = False
        Resume typ_exit
    End Function

    ' Function uses the field list to validate the given report criteria.
    Friend Function ValidateCriteriaFields(ByRef varReportCriteria As Object, ByRef varFieldList As Object) As Boolean
        '
        ' Function validates the varFieldList and the varReportCriteria to make sure
        ' that the report criteria are same as the fieled list.
        Dim i As Short
        ' Stops at the first field not in varFieldList and raises rfcErrorFieldNotFound after
        ' cleanup. Returns True when every field matches, and also when the criteria or the field
        ' list is Nothing.
        Dim bIsValidField As Boolean
        Dim lngErrNo As Integer
        Dim strErrMsgOne As String
        Dim varFields As String
        Dim varAttachement As Object = Nothing
        '
        strErrMsgOne = ""
        lngErrNo = 0

        If Not IsNothing(varReportCriteria) Then
            If GetFieldsFromFilterConditons(varReportCriteria, varAttachement) Then
                If Not IsNothing(varAttachement) Then
                    If Not IsNothing(varFieldList) Then
                        For i = 0 To UBound(varAttachement)
                            bIsValidField = IsFieldExists(varFieldList, varAttachement(i))
                            ' -- Check whether a valid field name
                            If (bIsValidField = False) Then
                                ' Strips the surrounding brackets for the message, so [Rptdate] is
                                ' reported as Rptdate.
                                varFields = Mid(varAttachement(i), 2, Len(varAttachement(i)) - 2)
                                lngErrNo = ReportFilterCriteriaErrorConstants.rfcErrorFieldNotFound
                                strErrMsgOne = "Invalid report criteria. The field " & Quotes(varFields) & " was not found in field list."
                                GoTo typ_exit
                            End If

                        Next
                    End If
                End If
            End If
        End If

typ_exit:
        ' --
        If (Not IsNothing(varAttachement)) Then
            varAttachement = Nothing
        End If

        If (lngErrNo = 0) Then
            ValidateCriteriaFields = True
        Else
            ValidateCriteriaFields = False
            ' Raised after varAttachement is released, so the error reaches the caller with the
            ' field named in its text.
            Err.Raise(lngErrNo, csModName, strErrMsgOne)
        End If

    End Function

    Private Function IsFieldExists(ByRef varFieldList As Object, ByRef strField As Object) As Boolean
        '
        Dim iCounter As Short
        ' Adds brackets to each plain list name and compares upper case, so rptDate in the list
        ' matches [RPTDATE]. A Nothing list gives False.
        Dim bRet As Boolean
        '
        bRet = False

        If Not IsNothing(varFieldList) Then
            For iCounter = 0 To UBound(varFieldList)
                If UCase("[" & varFieldList(iCounter) & "]") = UCase(strField) Then
                    bRet = True
                    Exit For
                End If
            Next
        End If

        IsFieldExists = bRet
        '
    End Function

    Private Sub Class_Initialize_Renamed()
        mCurrentReportCriteriaDirty = False
    End Sub

    Public Sub New()
        MyBase.New()
        ' The only start-up state is a clean dirty flag; the paths stay unset until Initialize
        ' runs.
        Class_Initialize_Renamed()
    End Sub

    Private Sub Class_Terminate_Renamed()
        On Error Resume Next
        If Not IsNothing(mcFieldList) Then
            mcFieldList = Nothing
        End If
        If Not IsNothing(mvarCurrentReportFilterCriteria) Then
            mvarCurrentReportFilterCriteria = Nothing
        End If
    End Sub

End Class
End Namespace
