Option Strict Off
Option Explicit On

Namespace Reporting
Friend Class ReportInfo
    ' Properties that are common to all the report types.
    Public Property ReportGeneratedTimeStamp As String
    Public Property ReportIdentifier As String
    Public Property ReportCollectionStatus As String
	
    Public Property SavedFilterName As String
	Public Property QuickFilterFieldName As String
    Public Property QuickFilterOperator As String
    Public Property QuickFilterCondition As String

	' Properties that deal with Errors that occur during the report generation process.
	Public Property ADEnumerationErrorsCount As Integer
	Public Property ReportErrorsCount As Integer
	Public Property ReportID As String
	
	Public Property HostName As String
	Public Property ReportDatabaseName As String
	Public Property DomainName As String
	
	''' <summary>
	''' Raised by one each time SetReportState marks the report open, and reset to 0 on close.
	''' </summary>
	Friend Property OpenCount As Short
	
	' Store the primary report ID
    Public Property PrimaryReportID As Object

	
	''' <summary>
	''' A new report starts in the open state.
	''' </summary>
	Private mReportState As ReportStatus = ReportStatus.ReportStateOpen
	' Return the state of the report 1 - Open 0-Closed
	Public Enum ReportStatus
		ReportStateUnknown = 0
		''' <summary>
		''' Closed and Unknown share the value 0, so they compare equal and a closed report cannot
		''' be told apart from an unknown one.
		''' </summary>
		ReportStateClosed = 0
		ReportStateOpen = 1
	End Enum
	
	' Return the state of the report 1 - Open 0-Closed
	Public Property ReportState() As ReportStatus
		Get
			ReportState = mReportState
		End Get
		Set(ByVal Value As ReportStatus)
			mReportState = Value
		End Set
	End Property
	
	''' <summary>
	''' Starts as ReportTypeUnknown, which GetReportState refuses to look up.
	''' </summary>
	Private mReportType As EVRENOManager60.Support.Common.ReportTypeEnum = EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeUnknown
	
	Public Property ReportType() As EVRENOManager60.Support.Common.ReportTypeEnum
		Get
			ReportType = mReportType
		End Get
		Set(ByVal Value As EVRENOManager60.Support.Common.ReportTypeEnum)
			mReportType = Value
		End Set
	End Property
	
	
    ''' <summary>
    ''' PrimaryReportID must already hold an array. Returns False when it is Nothing or the index is
    ''' outside 0 to its upper bound.
    ''' </summary>
    Public Function SetPrimaryReportID(ByRef iIndex As Short, ByVal strReportIDValue As Object) As Boolean
        ' Stores the report ID value.
        SetPrimaryReportID = False
        If IsNothing(PrimaryReportID) = True Then Exit Function
        If iIndex < 0 Or iIndex > UBound(PrimaryReportID) Then Exit Function
        PrimaryReportID(iIndex) = strReportIDValue
        SetPrimaryReportID = True
    End Function
	
    Public Function GetPrimaryReportID(ByRef iIndex As Short, ByRef strReportIDValue As Object) As Boolean

        ' Returns with the report ID value.
        GetPrimaryReportID = False
        strReportIDValue = Nothing
        If IsNothing(PrimaryReportID) = True Then Exit Function
        If iIndex < 0 Or iIndex > UBound(PrimaryReportID) Then Exit Function

        ' The stored value is handed back converted with CStr.
        strReportIDValue = CStr(PrimaryReportID(iIndex))
        GetPrimaryReportID = True
    End Function

End Class
End Namespace
