' Holds the choices a user makes when selecting objects for a builtin security report, so they can
' be passed along together as one object. Each public property reads or writes exactly one private
' field with no checks. A value therefore comes back exactly as it was last set, or as the field's
' default (Nothing, zero or False) if it was never set. The report type differs only in form: it
' is kept as text and converted to and from a Short on each access. Several properties expose
' fields under different names, so a property's name and its field's name do not always match.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic

Public Class BuiltinSecurityReportSelInfo
    'Class which defines the structure of selection info for a builtin report
    'which uses ObjectSelectionControl. In the control it is mostly possible to
    'pick multiple objects of certain baseclasses, on the basis of a common attribute/propertyname.
    'This structure is modified from that class and contains modules which represents the basic user input

    Private mDomainSelectionInfoObject As Object
    Private mstrReportName As String
    Private mstrReportID As String
    Private mvarFieldName As Object
    Private mstrDomainControllerName As String
    Private mstrMachineName As String
    Private mvarADObjectName As Object
    ''' <summary>
    ''' Starts at zero, so DomainScanOption returns zero until a caller sets it.
    ''' </summary>
    Private miDomainScanOption As Short
    Private mvarAccountName As Object
    Private mvarContainerDisplayName As Object
    Private mvarContainerLevel As Object
    Private mvarIncludeSubContainer As Object
    ''' <summary>
    ''' Holds the report type as text; ReportType turns it into a Short when read and back into text
    ''' when written.
    ''' </summary>
    Private mstrReportType As String
    ''' <summary>
    ''' Stays False until a caller sets IsDialogCanceled, so a new instance reads as not canceled.
    ''' </summary>
    Private mbIsDialogCanceled As Boolean
    Private mstrTargetServerName As String
    Private mstrConnectionObjectID As String
    ''' <summary>
    ''' Like the other Object fields, this stays Nothing until set, so readers must allow for a
    ''' missing value.
    ''' </summary>
    Private mvarDefaultFieldNames As Object

    Public Property DomainSelectionInfoObject() As Object
        Get
            DomainSelectionInfoObject = mDomainSelectionInfoObject
        End Get
        Set(ByVal varValue As Object)
            mDomainSelectionInfoObject = varValue
        End Set
    End Property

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

    Public Property ReportType() As Short
        Get
            ' Parses the stored text back into a number. For example, after ReportType = 3 the
            ' field holds "3" and this getter returns 3.
            ReportType = CShort(mstrReportType)
        End Get
        Set(ByVal iType As Short)
            ' Stores the decimal text of the value, which is the form the getter parses back.
            mstrReportType = CStr(CInt(iType))
        End Set
    End Property

    Public Property FieldName() As Object
        Get
            FieldName = mvarFieldName
        End Get
        Set(ByVal varValue As Object)
            mvarFieldName = varValue
        End Set
    End Property

    Public Property DefaultFieldNames() As Object
        Get
            DefaultFieldNames = mvarDefaultFieldNames
        End Get
        Set(ByVal varValue As Object)
            mvarDefaultFieldNames = varValue
        End Set
    End Property

    Public Property IsDialogCanceled() As Boolean
        Get
            IsDialogCanceled = mbIsDialogCanceled
        End Get
        Set(ByVal bValue As Boolean)
            mbIsDialogCanceled = bValue
        End Set
    End Property

    Public Property HostName() As String
        Get
            ' HostName is backed by the machine-name field; there is no separate host-name field.
            HostName = mstrMachineName
        End Get
        Set(ByVal strValue As String)
            mstrMachineName = strValue
        End Set
    End Property

    Public Property DomainName() As String
        Get
            ' DomainName is the only property that reads or writes the domain-controller-name
            ' field.
            DomainName = mstrDomainControllerName
        End Get
        Set(ByVal strValue As String)
            mstrDomainControllerName = strValue
        End Set
    End Property

    Public Property ADObjectName() As Object
        Get
            ADObjectName = mvarADObjectName
        End Get
        Set(ByVal varValue As Object)
            mvarADObjectName = varValue
        End Set
    End Property

    Public Property DomainScanOption() As Short
        Get
            DomainScanOption = miDomainScanOption
        End Get
        Set(ByVal iValue As Short)
            miDomainScanOption = iValue
        End Set
    End Property

    Public Property AccountName() As Object
        Get
            AccountName = mvarAccountName
        End Get
        Set(ByVal varValue As Object)
            mvarAccountName = varValue
        End Set
    End Property

    Public Property ContainerDN() As Object
        Get
            ' ContainerDN is backed by the container-display-name field, and the value is stored
            ' as given without checking its form.
            ContainerDN = mvarContainerDisplayName
        End Get
        Set(ByVal varValue As Object)
            mvarContainerDisplayName = varValue
        End Set
    End Property

    Public Property ContainerLevel() As Object
        Get
            ContainerLevel = mvarContainerLevel
        End Get
        Set(ByVal varValue As Object)
            mvarContainerLevel = varValue
        End Set
    End Property

    Public Property IncludeSubContainers() As Object
        Get
            ' Typed as Object rather than Boolean, so it holds whatever value the caller passed,
            ' including Nothing.
            IncludeSubContainers = mvarIncludeSubContainer
        End Get
        Set(ByVal varValue As Object)
            mvarIncludeSubContainer = varValue
        End Set
    End Property

    Public Property TargetServerName() As String
        Get
            TargetServerName = mstrTargetServerName
        End Get
        Set(ByVal strValue As String)
            mstrTargetServerName = strValue
        End Set
    End Property

    Public Property ConnectionObjectID() As String
        Get
            ConnectionObjectID = mstrConnectionObjectID
        End Get
        Set(ByVal strValue As String)
            mstrConnectionObjectID = strValue
        End Set
    End Property
End Class
