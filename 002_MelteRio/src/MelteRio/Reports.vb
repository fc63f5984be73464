Namespace MelteRio
''' <summary>
''' Holds one directory object's type, name and report collection; no values are checked, so Nothing
''' is stored and returned as given.
''' </summary>
Public Class Reports
    Private strObjectType As String
    Private strObjectName As String
    Private colObjectReports As SingleObjectWholeReports

    Public Property ObjectType() As String
        '-------------------------------------------------------------------------------
        ' Procedure:    objectType
        ' Description:  Gets or sets the type of object
        ' Returns:      type of object
        '-------------------------------------------------------------------------------
        Get
            ObjectType = strObjectType
        End Get

        Set(ByVal strObjectType As String)
            ' The parameter shadows the field, so Me is required; without it the value is assigned
            ' to itself and the field stays unset.
            Me.strObjectType = strObjectType
        End Set
    End Property
    Public Property ObjectName() As String
        '-------------------------------------------------------------------------------
        ' Procedure:    objectName
        ' Description:  Gets or sets target name of object (user account name, replica name, 
        '               etc.)
        ' Returns:      name of object
        '-------------------------------------------------------------------------------
        Get
            ObjectName = strObjectName
        End Get

        Set(ByVal strObjectName As String)
            ' Me is required because the parameter shadows the field.
            Me.strObjectName = strObjectName
        End Set
    End Property

    Public Property colObjectInstantReports() As SingleObjectWholeReports
        '-------------------------------------------------------------------------------
        ' Procedure:    colInstantReports
        ' Description:  Gets or sets all instant reports associated with current object
        ' Returns:      Collection of instant reports
        '-------------------------------------------------------------------------------
        Get
            ' Returns Nothing until a collection has been set.
            colObjectInstantReports = colObjectReports
        End Get

        Set(ByVal colObjectReports As SingleObjectWholeReports)
            Me.colObjectReports = colObjectReports
        End Set
    End Property
End Class
End Namespace
