''' <summary>
''' Holds the settings for one report task as get/set properties over private fields, with no
''' validation or side effects: each setter stores the value as given and each getter returns it.
''' The settings cover the target domain and its credentials, export and print choices, and email
''' delivery. Every string field except ExportFormat starts as an empty string.
''' ExportToTimeStampFolder starts True and every other flag starts False. Page layout is kept
''' separately in PagesSetupInfo, a public structure field.
''' </summary>
Friend Class ReportSettings

    'Summary:
    '       Task Properties
    '
    'Description:
    '       store Task Properties values

#Region " Properties Declarations "

    ''' <summary>
    ''' Starts empty rather than Nothing, so callers can use string methods on TaskName before it is
    ''' ever set.
    ''' </summary>
    Private _TaskName As String = ""

    Public Property TaskName() As String
        Get
            Return (_TaskName)
        End Get
        Set(ByVal Value As String)
            _TaskName = Value
        End Set
    End Property

    Private _DomainName As String = ""

    Public Property DomainName() As String
        Get
            Return (_DomainName)
        End Get
        Set(ByVal Value As String)
            _DomainName = Value
        End Set
    End Property

    ''' <summary>
    ''' Kept apart from DomainName; setting one never fills in the other.
    ''' </summary>
    Private _DomainControllerName As String = ""

    Public Property DomainControllerName() As String
        Get
            Return (_DomainControllerName)
        End Get
        Set(ByVal Value As String)
            _DomainControllerName = Value
        End Set
    End Property

    Private _UserName As String = String.Empty

    Public Property UserName() As String
        Get
            Return (_UserName)
        End Get
        Set(ByVal Value As String)
            _UserName = Value
        End Set
    End Property

    ''' <summary>
    ''' Held exactly as assigned; this class does not transform it in any way.
    ''' </summary>
    Private _Password As String = String.Empty

    Public Property Password() As String
        Get
            Return (_Password)
        End Get
        Set(ByVal Value As String)
            _Password = Value
        End Set
    End Property

    ''' <summary>
    ''' ExportReports and PrintReports are independent flags that both default to False, so a new
    ''' instance asks for neither action until a caller sets one.
    ''' </summary>
    Private _ExportReports As Boolean = False

    Public Property ExportReports() As Boolean
        Get
            Return (_ExportReports)
        End Get
        Set(ByVal Value As Boolean)
            _ExportReports = Value
        End Set
    End Property

    Private _PrintReports As Boolean = False

    Public Property PrintReports() As Boolean
        Get
            Return (_PrintReports)
        End Get
        Set(ByVal Value As Boolean)
            _PrintReports = Value
        End Set
    End Property

    Private _ExportPath As String = String.Empty

    Public Property ExportPath() As String
        Get
            Return (_ExportPath)
        End Get
        Set(ByVal Value As String)
            _ExportPath = Value
        End Set
    End Property

    ''' <summary>
    ''' Separate from PagesSetupInfo._printerName; assigning either one leaves the other unchanged.
    ''' </summary>
    Private _PrinterName As String = String.Empty

    Public Property PrinterName() As String
        Get
            Return (_PrinterName)
        End Get
        Set(ByVal Value As String)
            _PrinterName = Value
        End Set
    End Property

    ''' <summary>
    ''' Has no initializer, unlike the other string fields, so ExportFormat returns Nothing rather
    ''' than an empty string until it is assigned.
    ''' </summary>
    Private _ExportFormat As String

    Public Property ExportFormat() As String
        Get
            Return (_ExportFormat)
        End Get
        Set(
             ByVal Value As String)
            _ExportFormat = Value
        End Set
    End Property

    ''' <summary>
    ''' This is the only flag that defaults to True.
    ''' </summary>
    Private _ExportToTimeStampFolder As Boolean = True

    Public Property ExportToTimeStampFolder() As Boolean
        Get
            Return (_ExportToTimeStampFolder)
        End Get
        Set(ByVal Value As Boolean)
            _ExportToTimeStampFolder = Value
        End Set
    End Property

    ''' <summary>
    ''' Without an initializer this Boolean takes the language default, False, so no email is
    ''' requested by default.
    ''' </summary>
    Private _EmailReport As Boolean

    Public Property EmailReport() As Boolean
        Get
            Return (_EmailReport)
        End Get
        Set(ByVal Value As Boolean)
            _EmailReport = Value
        End Set
    End Property

    ''' <summary>
    ''' The address settings are plain strings; nothing here checks their format or splits multiple
    ''' addresses.
    ''' </summary>
    Private _EMailToAddress As String = ""

    Public Property EMailToAddress() As String
        Get
            Return (_EMailToAddress)
        End Get
        Set(ByVal Value As String)
            _EMailToAddress = Value
        End Set
    End Property

    Private _EMailSubjectText As String = ""

    Public Property EMailSubjectText() As String
        Get
            Return (_EMailSubjectText)
        End Get
        Set(ByVal Value As String)
            _EMailSubjectText = Value
        End Set
    End Property

    Private _EMailBodyText As String = ""

    Public Property EMailBodyText() As String
        Get
            Return (_EMailBodyText)
        End Get
        Set(ByVal Value As String)
            _EMailBodyText = Value
        End Set
    End Property

    Private _EMailAttachFormat As String = ""

    Public Property EMailAttachFormat() As String
        Get
            Return (_EMailAttachFormat)
        End Get
        Set(ByVal Value As String)
            _EMailAttachFormat = Value
        End Set
    End Property

    ''' <summary>
    ''' Also defaults to False through the language default for Boolean.
    ''' </summary>
    Private _EMailCanCompress As Boolean

    Public Property EMailCanCompress() As Boolean
        Get
            Return (_EMailCanCompress)
        End Get
        Set(ByVal Value As Boolean)
            _EMailCanCompress = Value
        End Set
    End Property

    Private _EMailFromAddress As String = ""

    Public Property EMailFromAddress() As String
        Get
            Return (_EMailFromAddress)
        End Get
        Set(ByVal Value As String)
            _EMailFromAddress = Value
        End Set
    End Property

    ''' <summary>
    ''' Like the other email settings, this starts empty and is returned exactly as stored.
    ''' </summary>
    Private _SMTPServerName As String = ""

    Public Property SMTPServerName() As String
        Get
            Return (_SMTPServerName)
        End Get
        Set(ByVal Value As String)
            _SMTPServerName = Value
        End Set
    End Property

#End Region 'Properties Declarations

    'Summary:
    '       PrintPageSetup structure
    '
    'Description:
    '       decleare pages property(s)

    Public PagesSetupInfo As PrintPageSetup

    ''' <summary>
    ''' PrintPageSetup is a value type, so copying PagesSetupInfo into a local variable gives an
    ''' independent copy, and changing the copy leaves the stored settings untouched. Because
    ''' PagesSetupInfo is a field rather than a property, assigning through it, such as to
    ''' PagesSetupInfo._landscape, changes the stored value directly. Margins and PaperSize are
    ''' classes, so in a new instance _pageMargins and Size are Nothing until they are assigned.
    ''' </summary>
    Public Structure PrintPageSetup

        '       store if the pages are landscape
        Friend _landscape As Boolean
        '       store page margins
        Friend _pageMargins As System.Drawing.Printing.Margins
        '       store page size
        Friend Size As System.Drawing.Printing.PaperSize
        '       store printer name
        Friend _printerName As String

    End Structure


End Class
