' Shared report constants: lock, cursor and cursor-location enums in ADO style, the execute option
' for statements that return no rows, a filter-criteria file name, affixes for criteria names,
' filter operator words and a field-type classification. Every value is a plain literal, so any
' code comparing against these strings depends on their exact spelling and case.
Option Strict Off
Option Explicit On

Namespace Database
Module ReportConstants

	''' <summary>
	''' The numeric values match ADO's lock, cursor and cursor-location numbering, so members can be
	''' passed where ADO expects those numbers.
	''' </summary>
	Public Enum LockType
        adLockReadOnly = 1
        adLockPessimistic = 2
        adLockOptimistic = 3
        adLockBatchOptimistic = 4
    End Enum

	Public Enum CursorType
		adOpenForwardOnly = 0
		adOpenKeyset = 1
		adOpenDynamic = 2
		adOpenStatic = 3
	End Enum
	
	Public Enum CursorLocation
		adUseNone = 1
		adUseServer = 2
		adUseClient = 3
	End Enum
	
	Public Const gstrMsgCap As String = "Report Criteria"
	
	Public Const REPORT_FILTER_CRITERIA_DB_NAME As String = "EVRENORptFiltCrt.dat"

	''' <summary>
	''' This is ADO's Execute option bit that tells it not to build a recordset for the statement.
	''' </summary>
	Public Const adExecuteNoRecords As Short = &H80s
	Public Const REPORT_FIELD_LEN As Short = 90s
	
	Public Const FILTER_CRITERIA_NAME_PREFIX As String = "Def-"
	Public Const FILTER_CRITERIA_NAME_SUFFIX As String = "-criteria-"
	
	'Condition Abbreviations
	Public Const FILTER_OPERATOR_STARTS_WITH As String = "starts with"
	Public Const FILTER_OPERATOR_ENDS_WITH As String = "ends with"
	Public Const FILTER_OPERATOR_DOES_NOT_START_WITH As String = "does not start with"
	Public Const FILTER_OPERATOR_DOES_NOT_END_WITH As String = "does not end with"
	Public Const FILTER_OPERATOR_CONTAINS As String = "contains"
	Public Const FILTER_OPERATOR_DOES_NOT_CONTAIN As String = "does not contain"
	Public Const FILTER_OPERATOR_IS As String = "is"
	Public Const FILTER_OPERAND_NULL As String = "null"
	Public Const FILTER_OPERAND_NOT_NULL As String = "not null"
	Public Const TIME_SPAN_BEFORE As String = "before"
	Public Const TIME_SPAN_WITHIN As String = "within"
	
	Public Enum FilterFieldType
		''' <summary>
		''' -1 lies outside the 0 to 4 range of real types, so it can mark a field that has not been
		''' classified.
		''' </summary>
		FieldTypeUnknown = - 1
		FieldTypeText = 0
		FieldTypeBoolean = 1
		FieldTypeNumeric = 2
		FieldTypeDate = 3
		FieldTypeEqualsOrNotEqualsType = 4
	End Enum
	
End Module
End Namespace
