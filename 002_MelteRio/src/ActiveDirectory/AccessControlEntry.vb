Namespace ActiveDirectory
''' <summary>
''' Friend scope keeps this type out of the public, COM-visible surface of the assembly. Every field
''' is a String left as Nothing until set, so readers must handle Nothing for any column that was
''' never filled.
''' </summary>
Friend Class AceEntry
    'Retrieve the parent name (x) of the current parent-child object (y).
    Private m_OwnerAccountname As String
    Public Property OwnerAccountname() As String
        Get
            Return m_OwnerAccountname
        End Get
        Set(ByVal value As String)
            m_OwnerAccountname = value
        End Set
    End Property
    'Retrieve the parent-child object name(y).
    Private m_AccountName As String
    Public Property AccountName() As String
        Get
            Return m_AccountName
        End Get
        Set(ByVal value As String)
            m_AccountName = value
        End Set
    End Property
    'Value to determine the current parent-child object ACL type (allow/deny)
    Private m_ACEType As String
    Public Property ACEType() As String
        Get
            Return m_ACEType
        End Get
        Set(ByVal value As String)
            m_ACEType = value
        End Set
    End Property
    'Value to determine the permission granted to the current parent-child object.
    Private m_Permission As String
    Public Property Permission() As String
        Get
            Return m_Permission
        End Get
        Set(ByVal value As String)
            m_Permission = value
        End Set
    End Property
    'Value to determine which object the current parent-child object ACE applies to
    Private m_ObjectNameToWhichACEApplies As String
    Public Property ObjectNameToWhichACEApplies() As String
        Get
            Return m_ObjectNameToWhichACEApplies
        End Get
        Set(ByVal value As String)
            m_ObjectNameToWhichACEApplies = value
        End Set
    End Property
    'Retrieve if the current parent-child object ACE Inherted is ( Y/N )
    Private m_InheritedAce As String
    ''' <summary>
    ''' Stored as text rather than Boolean, so any comparison depends on the exact Y/N spelling
    ''' written here.
    ''' </summary>
    Public Property InheritedAce() As String
        Get
            Return m_InheritedAce
        End Get
        Set(ByVal value As String)
            m_InheritedAce = value
        End Set
    End Property
End Class
End Namespace
