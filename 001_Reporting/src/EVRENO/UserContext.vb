' Holds the settings and state of one directory connection: domain and controller names,
' credentials, a custom report filter, and connection flags and codes. Every property is a plain
' get and set over its own private field, with no validation or side effects, so the values are
' only as consistent as the callers make them. Strings start as Nothing, the Boolean as False and
' the Int16 values as zero until assigned.
Namespace EVRENO
''' <summary>
''' Models a User Context of ActiveDirectory
''' </summary>
''' <remarks></remarks>
Public Class UserContext

    ''' <summary>Holds a reference to the custom filter which will be applied on the report</summary>
    ''' <remarks></remarks>
    Private _customFilter As String

    Public Property CustomFilter() As String
        Get
            Return _customFilter
        End Get
        Set(ByVal value As String)
            _customFilter = value
        End Set
    End Property

    Public Property DomainName() As String
        Get
            Return _domainName
        End Get
        Set(ByVal value As String)
            _domainName = value
        End Set
    End Property

    Public Property DCName() As String
        Get
            Return _dcName
        End Get
        Set(ByVal value As String)
            _dcName = value
        End Set
    End Property

    Public Property UserName() As String
        Get
            Return _userName
        End Get
        Set(ByVal value As String)
            _userName = value
        End Set
    End Property

    Public Property Password() As String
        Get
            Return _password
        End Get
        Set(ByVal value As String)
            _password = value
        End Set
    End Property

    ''' <summary>
    ''' Nothing here ties this flag to ConnectStatus, so the two can disagree if a caller updates
    ''' only one.
    ''' </summary>
    Public Property Connected() As Boolean
        Get
            Return _connected
        End Get
        Set(ByVal value As Boolean)
            _connected = value
        End Set
    End Property

    ''' <summary>
    ''' Stored as a 16-bit signed integer, so only values from -32768 to 32767 fit; a wider Integer
    ''' must be narrowed, and an out-of-range one fails to convert.
    ''' </summary>
    Public Property ConnectStatus() As Int16
        Get
            Return _connectStatus
        End Get
        Set(ByVal Value As Int16)
            _connectStatus = Value
        End Set
    End Property

    ''' <summary>
    ''' Same Int16 range as ConnectStatus; this class gives no meaning to any particular number.
    ''' </summary>
    Public Property ConnectionOption() As Int16
        Get
            Return _connectionOption
        End Get
        Set(ByVal Value As Int16)
            _connectionOption = Value
        End Set
    End Property


    Private _domainName As String
    Private _dcName As String
    Private _userName As String
    Private _password As String
    Private _connected As Boolean
    Private _connectStatus As Int16
    Private _connectionOption As Int16

End Class
End Namespace
