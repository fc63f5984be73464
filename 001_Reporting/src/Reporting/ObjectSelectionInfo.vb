Namespace Reporting
''' <summary>
''' No constructor sets anything, so every property, TabID included, is Nothing until assigned.
''' TabID is kept as a string, not a number.
''' </summary>
Friend Class ObjectSelectionInfo
    ''' <summary>
    ''' Each backing field is read and written only through the property of the same name below, and
    ''' no setter checks or trims its value, so an empty string or Nothing is stored as given.
    ''' </summary>
    Private mvarFieldName As String
    Private mvarADObjectName As String
    Private mvarTabName As String
    Private mvarTableName As String
    Private mvarTabID As String

    Public Property FieldName() As String
        Get
            ' Assigning to the property name sets the getter's return value, which is returned
            ' when the getter ends.
            FieldName = mvarFieldName
        End Get
        Set(ByVal Value As String)
            mvarFieldName = Value
        End Set
    End Property

    Public Property ADObjectName() As String
        Get
            ADObjectName = mvarADObjectName
        End Get
        Set(ByVal Value As String)
            mvarADObjectName = Value
        End Set
    End Property

    Public Property TabName() As String
        Get
            TabName = mvarTabName
        End Get
        Set(ByVal Value As String)
            mvarTabName = Value
        End Set
    End Property

    ''' <summary>
    ''' TableName and TabName use separate fields, so setting one leaves the other unchanged.
    ''' </summary>
    Public Property TableName() As String
        Get
            TableName = mvarTableName
        End Get
        Set(ByVal Value As String)
            mvarTableName = Value
        End Set
    End Property

    Public Property TabID() As String
        Get
            TabID = mvarTabID
        End Get
        Set(ByVal Value As String)
            ' Any text is stored here, even text that does not parse as a number.
            mvarTabID = Value
        End Set
    End Property
End Class
End Namespace
