' Holds one report's settings as plain get/set properties over private fields: its ID, display
' name, numeric type, named filter criteria, criteria parameters, selected fields and their data
' types, plus a dirty flag. No property checks or converts its value. Setting one does not change
' IsDirty, so callers must set that flag themselves.
Namespace Reporting
Friend Class ReportDefinition

    Private mstrFilterCriteriaName As String
    Private mstrReportID As String
    Private mstrReportDisplayName As String
    ''' <summary>
    ''' A Short, so the report type must fit in 16 bits.
    ''' </summary>
    Private mintReportType As Short
    Private mblnIsDirty As Boolean
    ''' <summary>
    ''' These three are typed as Object so any value, such as an array or collection, can be stored
    ''' and used late-bound. Nothing here keeps FieldList and FieldDataTypeList the same length or
    ''' order.
    ''' </summary>
    Private mCriteriaParams As Object
    Private mSelectedFields As Object
    Private mSelectedFieldsDataType As Object


    Public Property FilterCriteriaName() As String
        Get
            Return mstrFilterCriteriaName
        End Get
        Set(ByVal Value As String)
            mstrFilterCriteriaName = Value
        End Set
    End Property


    Public Property ReportID() As String
        Get
            Return mstrReportID
        End Get
        Set(ByVal Value As String)
            mstrReportID = Value
        End Set
    End Property


    Public Property ReportDisplayName() As String
        Get
            Return mstrReportDisplayName
        End Get
        Set(ByVal Value As String)
            mstrReportDisplayName = Value
        End Set
    End Property


    Public Property ReportType() As Short
        Get
            Return mintReportType
        End Get
        Set(ByVal Value As Short)
            mintReportType = Value
        End Set
    End Property


    Public Property ReportCriteria() As Object
        Get
            Return mCriteriaParams
        End Get
        Set(ByVal Value As Object)
            mCriteriaParams = Value
        End Set
    End Property


    Public Property FieldList() As Object
        Get
            Return mSelectedFields
        End Get
        Set(ByVal Value As Object)
            mSelectedFields = Value
        End Set
    End Property


    Public Property FieldDataTypeList() As Object
        Get
            Return mSelectedFieldsDataType
        End Get
        Set(ByVal Value As Object)
            mSelectedFieldsDataType = Value
        End Set
    End Property


    ''' <summary>
    ''' Only this setter changes the flag.
    ''' </summary>
    Public Property IsDirty() As Boolean
        Get
            Return mblnIsDirty
        End Get
        Set(ByVal Value As Boolean)
            mblnIsDirty = Value
        End Set
    End Property
End Class

End Namespace
