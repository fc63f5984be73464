' Holds the settings for a permissions report as plain get/set properties over private fields: the
' report name, report type, domain selection, a cancel flag, a target server name and a connection
' object ID. No property checks or changes its value, and the constructor only sets defaults,
' which callers read until they assign their own.
Imports EVRENO.Helper.ErrLogger
Imports EVRENO.Helper.Common
Imports EVRENO.Helper.Classes
Imports EVRENOManager60.Settings
Imports EVRENOManager60.Settings.Query

Namespace Reporting
Friend Class PermissionsReportOptions

#Region "Properties"
  Dim m_strPermissionsReportName As String

  Public Property PermissionsReportName() As String
    Get
      Return m_strPermissionsReportName
    End Get
    Set(ByVal Value As String)
      m_strPermissionsReportName = Value
    End Set
  End Property

  ''' <summary>
  ''' The constructor sets this to PermissionsReportTypeUnknown, so it reads that value until a
  ''' caller assigns a type.
  ''' </summary>
  Dim m_nReportType As ReportConstants.PermissionsReportType2

  Public Property PermissionsReportType() As ReportConstants.PermissionsReportType2
    Get
      Return m_nReportType
    End Get
    Set(ByVal Value As ReportConstants.PermissionsReportType2)
      m_nReportType = Value
    End Set
  End Property

  Dim pDomainSelectionInfoObject As DomainSelectionInfo

  Public Property DomainSelectionInfoObject() As DomainSelectionInfo

    Get
      Return pDomainSelectionInfoObject
    End Get

    Set(ByVal Value As DomainSelectionInfo)
      pDomainSelectionInfoObject = Value
    End Set

  End Property

  Dim m_bIsDialogCanceled As Boolean = False

  Public Property IsDialogCanceled() As Boolean
    Get
      Return m_bIsDialogCanceled
    End Get

    Set(ByVal Value As Boolean)
      m_bIsDialogCanceled = Value
    End Set
  End Property

  ''' <summary>
  ''' This field and the connection object ID get no initial value, so both read Nothing until set.
  ''' </summary>
  Private m_strTargetServerName As String

  Public Property TargetServerName() As String

    Get
      Return Me.m_strTargetServerName
    End Get

    Set(ByVal Value As String)
      Me.m_strTargetServerName = Value
    End Set
  End Property

  Private m_strConnectionObjectID As String

  Public Property ConnectionObjectID() As String

    Get
      Return Me.m_strConnectionObjectID
    End Get

    Set(ByVal Value As String)
      Me.m_strConnectionObjectID = Value
    End Set
  End Property

#End Region

#Region "Public Methods"
  Public Sub New()
    ' Starting from an empty string rather than Nothing means reading the name before it is
    ' assigned returns empty text.
    m_strPermissionsReportName = String.Empty
    pDomainSelectionInfoObject = Nothing
    m_nReportType = ReportConstants.PermissionsReportType2.PermissionsReportTypeUnknown
  End Sub

#End Region

End Class
End Namespace
