Imports MelteRio

''' <summary>
''' Holds one built-in report's settings as given by the caller. No setter validates or copies its
''' value, and every field keeps its type default until assigned.
''' </summary>
Public Class BuiltinReportItem

    Private mstrClassName As String = "BuiltinReportItem"

    Private mstrReportName As String = String.Empty 'Will hold report name 
    Private mstrReportID As String = String.Empty  'Will hold report id
    Private mvarPrimaryReportID As Object = Nothing 'Will hold primary report ID
    Private mvarPrimaryReportFullName As Object   'Will hold the primary report full name
    Private mvarPrimaryReportTable As Object  'Will hold the primary report table
    ''' <summary>
    ''' ReportName, ReportID and this display query start as String.Empty. The source query, source
    ''' DB name, detail query and ParameterInfo have no initializer and start as Nothing, so callers
    ''' should check for Nothing as well as empty.
    ''' </summary>
    Private mstrReportDisplaySQLQuery As String = String.Empty 'Will hold the report primary display SQL query
    Private mvarDefaultFields As Object         'Will hold the default field is
    Private marrDefaultSelectFields As Object    'Will hold the list of default fields for new report
    Private mvarFields As Object                'Will hold a list of fields that flows with certain property of reports
    Private mstrSourceSQLQuery As String           'Will hold the report source SQL query
    Private mstrSourceDBName As String             'Will hold the report source DBName
    ''' <summary>
    ''' Kept as the enum but read and written as Short through ReportType.
    ''' </summary>
    Private miReportType As EvrenoReporting.EvrenoConstants.InsightReportType               'Will hold ReporpType
    Private marrDetailReportDisplaySQLQuery As String  'Will hold the detail report primary display SQL query

    'Report parameter type related information variables
    Private mbReportIsParam As Boolean = False    'Instance indicating whether the report is parameterized
    Private mbytBuiltinReportItemParamType As EvrenoReporting.EvrenoConstants.InsightParamType  'Will hold the type of parameter, if the report is parameterized
    Private mobjParameterName As Object = Nothing 'Will hold the name of the parameter   
    Private mstrParamaterType As Object = Nothing     'Will hold the datatype of the parameter
    Private mbIsContainerSelectionBRItem As Boolean   'Will hold boolen value to identify it is container selection type builtin report item
    Private mstrParameterInfo As String           'Will hold the string as parameter information

    Private mbMessageSet As Boolean
    Private miMessageNo As Integer
    Private strMessage As String
    Private strStatusMessage As String

    Public Property ReportName() As String
        Get
            ReportName = mstrReportName
        End Get
        Set(ByVal strReportName As String)
            mstrReportName = strReportName
        End Set
    End Property

    Public Property ReportID() As String
        Get
            ReportID = mstrReportID
        End Get
        Set(ByVal strReportID As String)
            mstrReportID = strReportID
        End Set
    End Property

    Public Property DefaultFields() As Object
        Get
            DefaultFields = mvarDefaultFields
        End Get
        Set(ByVal varValue As Object)
            mvarDefaultFields = varValue
        End Set
    End Property

    Public Property DefaultSelectFields() As Object
        Get
            DefaultSelectFields = marrDefaultSelectFields
        End Get
        Set(ByVal varValue As Object)
            marrDefaultSelectFields = varValue
        End Set
    End Property

    Public Property PrimaryReportTableName() As Object
        Get
            PrimaryReportTableName = mvarPrimaryReportTable
        End Get
        Set(ByVal varValue As Object)
            mvarPrimaryReportTable = varValue
        End Set
    End Property

    Public Property PrimaryReportFullName() As Object
        Get
            PrimaryReportFullName = mvarPrimaryReportFullName
        End Get
        Set(ByVal varValue As Object)
            mvarPrimaryReportFullName = varValue
        End Set
    End Property

    Public Property PrimaryReportID() As Object
        Get
            PrimaryReportID = mvarPrimaryReportID
        End Get
        Set(ByVal varValue As Object)
            mvarPrimaryReportID = varValue
        End Set
    End Property

    Public Property SourceSQLQuery() As String
        Get
            SourceSQLQuery = mstrSourceSQLQuery
        End Get
        Set(ByVal strQuery As String)
            mstrSourceSQLQuery = strQuery
        End Set
    End Property

    Public Property SourceDBName() As String
        Get
            SourceDBName = mstrSourceDBName
        End Get
        Set(ByVal strDBName As String)
            mstrSourceDBName = strDBName
        End Set
    End Property

    Public Property ReportDisplaySQLQuery() As String
        Get
            ReportDisplaySQLQuery = mstrReportDisplaySQLQuery
        End Get
        Set(ByVal strQuery As String)
            mstrReportDisplaySQLQuery = strQuery
        End Set
    End Property

    ''' <summary>
    ''' The setter casts any Short to the enum without a range check, so a number that is not a
    ''' defined InsightReportType is stored and returned unchanged.
    ''' </summary>
    Public Property ReportType() As Short
        Get
            ReportType = CShort(miReportType)
        End Get
        Set(ByVal iType As Short)
            miReportType = CType(iType, EvrenoReporting.EvrenoConstants.InsightReportType)
        End Set
    End Property

    Public Property DetailReportDisplaySQLQuery() As String
        Get
            DetailReportDisplaySQLQuery = marrDetailReportDisplaySQLQuery
        End Get
        Set(ByVal strQuery As String)
            marrDetailReportDisplaySQLQuery = strQuery
        End Set
    End Property

    Public Property IsParameterized() As Boolean
        Get
            IsParameterized = mbReportIsParam
        End Get
        Set(ByVal bParam As Boolean)
            mbReportIsParam = bParam
        End Set
    End Property

    Public Property IsContainerSelectionBRItem() As Boolean
        Get
            IsContainerSelectionBRItem = mbIsContainerSelectionBRItem
        End Get
        Set(ByVal bIsSelBRItem As Boolean)
            mbIsContainerSelectionBRItem = bIsSelBRItem
        End Set
    End Property

    ''' <summary>
    ''' Like ReportType, any Short is accepted and cast to InsightParamType without checking that it
    ''' names a member.
    ''' </summary>
    Public Property ReportItemParameterType() As Short
        Get
            ReportItemParameterType = CShort(mbytBuiltinReportItemParamType)
        End Get
        Set(ByVal iType As Short)
            mbytBuiltinReportItemParamType = CType(iType, EvrenoReporting.EvrenoConstants.InsightParamType)
        End Set
    End Property

    Public Property ParameterName() As Object
        Get
            ParameterName = mobjParameterName
        End Get
        Set(ByVal varValue As Object)
            mobjParameterName = varValue
        End Set
    End Property

    Public Property ParameterType() As Object
        Get
            ParameterType = mstrParamaterType
        End Get
        Set(ByVal varValue As Object)
            mstrParamaterType = varValue
        End Set
    End Property

    Public Property ParameterInfo() As String
        Get
            ParameterInfo = mstrParameterInfo
        End Get
        Set(ByVal strParameterInfo As String)
            mstrParameterInfo = strParameterInfo
        End Set
    End Property

    ''' <summary>
    ''' Writes one entry of the mvarFields array and returns True. It returns False and changes
    ''' nothing when mvarFields is Nothing or the index is outside 0..UBound. For a 3-element array
    ''' UBound is 2, so index 3 or -1 gives False. iIndex is ByRef but never changed.
    ''' </summary>
    Public Function SetPrimaryReportCollectionStatus(ByRef iIndex As Short, ByVal strReportStatus As Object) As Boolean

        Dim bRet As Boolean = False
        'Makesure the collection us valid and also that the index values is valid.
        If (Not IsNothing(Me.mvarFields)) Then
            ' And does not short-circuit, so UBound runs for a negative index too. UBound raises
            ' an error if mvarFields holds something other than an array.
            If (iIndex >= 0 And iIndex <= UBound(Me.mvarFields)) Then
                'Set value.
                Me.mvarFields(iIndex) = strReportStatus
                bRet = True
            End If
        End If

        Return bRet
    End Function

    ''' <summary>
    ''' The parameter type starts as ParamTypeUnknown, so an item that is never marked as
    ''' parameterized reads as unknown. Other fields keep the defaults from their declarations.
    ''' </summary>
    Public Sub New()

        With Me
            .mbytBuiltinReportItemParamType = EvrenoReporting.EvrenoConstants.InsightParamType.ParamTypeUnknown
        End With

    End Sub

End Class
