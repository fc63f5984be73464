' Carries one report's filter choices as strings: the name of a saved filter, a quick filter made
' of a field name, an operator and a condition, and the identifier of the report they apply to.
' Every property is a plain get/set, so empty or Nothing values pass through unchanged.
Namespace Reporting
Friend Class ReportFilter

    Private mstrSavedFilterName As String
    Private mstrQuickFilterFieldName As String
    Private mstrQuickFilterOperator As String
    Private mstrQuickFilterCondition As String


    ''' <summary>
    ''' ReportInfo declares properties with the same five names.
    ''' </summary>
    Private mstrReportIdentifier As String


    Public Property SavedFilterName() As String
        Get
            Return mstrSavedFilterName
        End Get
        Set(ByVal Value As String)
            mstrSavedFilterName = Value
        End Set
    End Property


    Public Property QuickFilterFieldName() As String
        Get
            Return mstrQuickFilterFieldName
        End Get
        Set(ByVal Value As String)
            mstrQuickFilterFieldName = Value
        End Set
    End Property


    Public Property QuickFilterOperator() As String
        Get
            Return mstrQuickFilterOperator
        End Get
        Set(ByVal Value As String)
            mstrQuickFilterOperator = Value
        End Set
    End Property


    Public Property QuickFilterCondition() As String
        Get
            Return mstrQuickFilterCondition
        End Get
        Set(ByVal Value As String)
            mstrQuickFilterCondition = Value
        End Set
    End Property


    Public Property ReportIdentifier() As String
        Get
            Return mstrReportIdentifier
        End Get
        Set(ByVal Value As String)
            mstrReportIdentifier = Value
        End Set
    End Property

End Class
End Namespace
