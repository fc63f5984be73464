' Holds one table selection: its field list, the names of the directory object, tab, table and
' object, and the tab's ID. Each property simply stores and returns its field, with no validation.
Namespace Reporting
Friend Class TableSelectionInfo
    ''' <summary>
    ''' Typed Object, so whatever a caller assigns is kept and returned with no check on its shape.
    ''' </summary>
    Private mvarFields As Object
    Private mvarADObjectName As String
    Private mvarTabName As String
    Private mvarTableName As String
    Private mvarTabID As String
    ''' <summary>
    ''' The only field given a starting value: ObjectName reads String.Empty on a new instance,
    ''' while the other string properties read Nothing until set.
    ''' </summary>
    Private mvarObjectName As String = String.Empty

    Public Property Fields() As Object
        Get
            Fields = mvarFields
        End Get
        Set(ByVal Value As Object)
            mvarFields = Value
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
            mvarTabID = Value
        End Set
    End Property

    Public Property ObjectName() As String
        Get
            ObjectName = mvarObjectName
        End Get
        Set(ByVal Value As String)
            mvarObjectName = Value
        End Set
    End Property
End Class
End Namespace
