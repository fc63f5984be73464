''' <summary>
''' Holds the settings of one report entry: its name and id, source and display SQL queries, grid
''' placement, and parameter details, each behind a plain get/set property pair. The report type and
''' parameter type are stored as enums but read and written as Short, with casts in both directions.
''' The primary report status and full name are held as Object values used as arrays, and three
''' index functions read or write single elements. Those functions range-check the index and return
''' False, rather than raising, when the status array is absent or the index falls outside 0 to its
''' upper bound.
''' </summary>
<System.Runtime.InteropServices.ProgId("InsightReportItem_NET.InsightReportItem")> Public Class InsightReportItem
    Private m_strReportName As String = String.Empty
    Private m_strReportID As String = String.Empty
    ''' <summary>
    ''' Kept as Object rather than a typed array, so the index functions below reach its elements
    ''' through late binding and need Option Strict off.
    ''' </summary>
    Private m_objPrimaryReportID As Object = Nothing
    Private m_objPrimaryReportFullName As Object = Nothing
    Private m_strSourceSQLQuery As String = String.Empty
    Private m_strSourceDBName As String = String.Empty
    Private m_strReportDisplaySQLQuery As String = String.Empty
    ''' <summary>
    ''' Unlike the string fields above it, this has no initializer, so DetailReportDisplaySQLQuery
    ''' returns Nothing rather than an empty string until it is set.
    ''' </summary>
    Private m_strDetailReportDisplaySQLQuery As String
    Private m_objPrimaryReportCollectionStatus As Object = Nothing
    ''' <summary>
    ''' With no initializer this holds the enum's zero value, and ReportType returns 0, until a
    ''' value is assigned.
    ''' </summary>
    Private m_eReportType As EvrenoReporting.EvrenoConstants.InsightReportType
    Private m_iGridRowNumber As Integer
    Private m_blnSetGridSortOrder As Boolean = True
    Private m_blnIsParameterized As Boolean = False
    Private m_objParameterName As Object = Nothing
    Private m_objParameterType As Object = Nothing
    ''' <summary>
    ''' Because of this default, ReportItemParameterType returns the Short value of ParamTypeUnknown
    ''' until a caller sets it.
    ''' </summary>
    Private m_eReportItemParameterType As EvrenoReporting.EvrenoConstants.InsightParamType = EvrenoReporting.EvrenoConstants.InsightParamType.ParamTypeUnknown
    Private m_strParameterDescription As String
    Private m_strParameterInfo As String
    Private m_strCountOfObjects As String

    Public Property ReportName() As String
        Get
            Return m_strReportName
        End Get
        Set(ByVal Value As String)
            m_strReportName = Value
        End Set
    End Property

    Public Property ReportID() As String
        Get
            Return m_strReportID
        End Get
        Set(ByVal Value As String)
            m_strReportID = Value
        End Set
    End Property

    Public Property PrimaryReportID() As Object
        Get
            Return m_objPrimaryReportID
        End Get
        Set(ByVal Value As Object)
            m_objPrimaryReportID = Value
        End Set
    End Property

    Public Property SourceSQLQuery() As String
        Get
            Return m_strSourceSQLQuery
        End Get
        Set(ByVal Value As String)
            m_strSourceSQLQuery = Value
        End Set
    End Property

    Public Property SourceDBName() As String
        Get
            Return m_strSourceDBName
        End Get
        Set(ByVal Value As String)
            m_strSourceDBName = Value
        End Set
    End Property

    Public Property ReportDisplaySQLQuery() As String
        Get
            Return m_strReportDisplaySQLQuery
        End Get
        Set(ByVal Value As String)
            m_strReportDisplaySQLQuery = Value
        End Set
    End Property

    ''' <summary>
    ''' The setter casts any Short into the enum without checking it against the defined members,
    ''' and the getter converts it back unchanged. A value with no named member is therefore stored
    ''' and returned as given.
    ''' </summary>
    Public Property ReportType() As Short
        Get
            Return CShort(m_eReportType)
        End Get
        Set(ByVal Value As Short)
            m_eReportType = CType(Value, EvrenoReporting.EvrenoConstants.InsightReportType)
        End Set
    End Property

    Public Property PrimaryReportCollectionStatus() As Object
        Get
            Return m_objPrimaryReportCollectionStatus
        End Get
        Set(ByVal Value As Object)
            m_objPrimaryReportCollectionStatus = Value
        End Set
    End Property

    Public Property PrimaryReportFullName() As Object
        Get
            Return m_objPrimaryReportFullName
        End Get
        Set(ByVal Value As Object)
            m_objPrimaryReportFullName = Value
        End Set
    End Property

    Public Property GridRowNumber() As Integer
        Get
            Return m_iGridRowNumber
        End Get
        Set(ByVal Value As Integer)
            m_iGridRowNumber = Value
        End Set
    End Property

    Public Property DetailReportDisplaySQLQuery() As String
        Get
            Return m_strDetailReportDisplaySQLQuery
        End Get
        Set(ByVal Value As String)
            m_strDetailReportDisplaySQLQuery = Value
        End Set
    End Property

    Public Property SetGridSortOrder() As Boolean
        Get
            Return m_blnSetGridSortOrder
        End Get
        Set(ByVal Value As Boolean)
            m_blnSetGridSortOrder = Value
        End Set
    End Property

    Public Property IsParameterized() As Boolean
        Get
            Return m_blnIsParameterized
        End Get
        Set(ByVal Value As Boolean)
            m_blnIsParameterized = Value
        End Set
    End Property

    ''' <summary>
    ''' Same Short-to-enum round trip as ReportType, applied to the parameter type.
    ''' </summary>
    Public Property ReportItemParameterType() As Short
        Get
            Return CShort(m_eReportItemParameterType)
        End Get
        Set(ByVal Value As Short)
            m_eReportItemParameterType = CType(Value, EvrenoReporting.EvrenoConstants.InsightParamType)
        End Set
    End Property

    Public Property ParameterName() As Object
        Get
            Return m_objParameterName
        End Get
        Set(ByVal Value As Object)
            m_objParameterName = Value
        End Set
    End Property

    Public Property ParameterType() As Object
        Get
            Return m_objParameterType
        End Get
        Set(ByVal Value As Object)
            m_objParameterType = Value
        End Set
    End Property

    Public Property ParameterInfo() As String
        Get
            Return m_strParameterInfo
        End Get
        Set(ByVal Value As String)
            m_strParameterInfo = Value
        End Set
    End Property

    Public Property CountOfObjects() As String
        Get
            Return m_strCountOfObjects
        End Get
        Set(ByVal Value As String)
            m_strCountOfObjects = Value
        End Set
    End Property

    ''' <summary>
    ''' Writes one element of the status array in place and returns True only when it was written.
    ''' It never creates or resizes the array, so PrimaryReportCollectionStatus must already hold an
    ''' array of the needed size.
    ''' </summary>
    Public Function SetPrimaryReportCollectionStatus(ByRef iIndex As Short, ByVal strReportStatus As Object) As Boolean
        Dim blnReportStatusSet As Boolean = False
        ' AndAlso stops evaluation before UBound when the field is Nothing. For a three-element
        ' array UBound is 2, so indexes 0, 1 and 2 pass, while -1 and 3 return False with nothing
        ' written.
        If Not IsNothing(m_objPrimaryReportCollectionStatus) AndAlso (iIndex >= 0 And iIndex <= UBound(m_objPrimaryReportCollectionStatus)) Then
            m_objPrimaryReportCollectionStatus(iIndex) = strReportStatus
            blnReportStatusSet = True
        End If
        SetPrimaryReportCollectionStatus = blnReportStatusSet
    End Function

    Public Function GetPrimaryReportCollectionStatus(ByRef iIndex As Short, ByRef strReportStatus As Object) As Boolean
        Dim blnReportStatusSet As Boolean = False
        ' The output is cleared first, so a caller receives Nothing whenever the function returns
        ' False.
        strReportStatus = Nothing
        If Not IsNothing(m_objPrimaryReportCollectionStatus) AndAlso (iIndex >= 0 And iIndex <= UBound(m_objPrimaryReportCollectionStatus)) Then
            strReportStatus = m_objPrimaryReportCollectionStatus(iIndex)
            blnReportStatusSet = True
        End If
        GetPrimaryReportCollectionStatus = blnReportStatusSet
    End Function

    Public Function GetPrimaryReportFullName(ByRef iIndex As Short, ByRef strReportFullName As Object) As Boolean
        Dim blnReportStatusSet As Boolean = False
        ' As in the status getter, a False result leaves the output set to Nothing.
        strReportFullName = Nothing
        If Not IsNothing(m_objPrimaryReportCollectionStatus) AndAlso (iIndex >= 0 And iIndex <= UBound(m_objPrimaryReportCollectionStatus)) Then
            strReportFullName = m_objPrimaryReportFullName(iIndex)
            blnReportStatusSet = True
        End If
        GetPrimaryReportFullName = blnReportStatusSet
    End Function
End Class

''' <summary>
''' Empty class registered under a COM ProgId, so COM clients can create it by that name.
''' </summary>
<System.Runtime.InteropServices.ProgId("LicensingSite_NET.LicensingSite")> Public Class LicensingSite


End Class

''' <summary>
''' Empty class exposed to COM under its ProgId, in the same way as LicensingSite.
''' </summary>
<System.Runtime.InteropServices.ProgId("IntersiteTransport_NET.IntersiteTransport")> Public Class IntersiteTransport


End Class
