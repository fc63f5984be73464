Option Strict Off
Option Explicit On

Namespace Reporting
''' <summary>
''' Carries a domain or domain controller selection between the callers, DomainSelectionForm and
''' DomainListStatusForm: what to do (ActionToPerform), the chosen DC, domain and credentials, and
''' the outcome (IsDomainSelectionValid, IsDialogCanceled).
''' </summary>
Friend Class DomainSelectionInfo

    ' How the domain controller name was given.
    Public Enum DcNameInputOption
        ''' <summary>
        ''' Minus one keeps this value apart from the two real choices, 0 and 1. The constructor
        ''' starts every new selection here, so it counts as neither specified nor selected until a
        ''' caller sets DCInputOption.
        ''' </summary>
        DCNameInputOptionUnknown = -1
        DCNameInputOptionSpecifiedDC = 0
        DCNameInputOptionSelectedDC = 1
    End Enum

    ' The work that DomainListStatusForm does with this object.
    Public Enum DomainSelectionAction
        ''' <summary>
        ''' Zero is also the default of an unset enum field. A selection read before anything
        ''' assigns an action reports Unknown either way.
        ''' </summary>
        ActionTypeUnknown = 0
        ActionTypeCollectDomainList = 1
        ActionTypeCollectDCList = 2
        ActionTypeValidateDC = 3
        ActionTypeValidateAndInitConnMGRForDC = 4
        ActionTypeGetNETBIOSNameAndValidateDC = 5
        ActionTypeGetNETBIOSNameValidateAndInitConnMGRForDC = 6
    End Enum

    ' The message shown when a DC of another domain is chosen while CanChangeDomain is False.
    Public Enum AlertKind
        ''' <summary>
        ''' The constructor leaves AlertType here. Since CanChangeDomain also starts True, no alert
        ''' is needed until a caller restricts the domain and picks a kind.
        ''' </summary>
        AlertTypeUnknown = 0
        AlertTypeContainerSelectionDomainImmutable = 1
        AlertTypeReportTargetDomainImmutable = 2
        AlertTypeReportInUseDomainImmutable = 3
    End Enum

    ''' <summary>
    ''' Each field backs exactly one property below. The setters store whatever they are given
    ''' without checks, so any enum value or Nothing can end up here.
    ''' </summary>
    Private mvarActionToPerform As DomainSelectionAction
    Private mvarResetActionType As Boolean
    Private mvarDomainName As String
    Private mvarDCName As String
    Private mvarSelectedDomainName As String
    Private mvarSelectedHostName As String
    Private mvarUserName As String
    Private mvarAccount As String
    ''' <summary>
    ''' Held as an ordinary String for the object's lifetime. It starts empty until a caller assigns
    ''' it.
    ''' </summary>
    Private mvarAuthInfo As String
    Private mvarConnectionOption As ConnectionManager.ConnectionOption
    Private mvarDCNameInputOption As DcNameInputOption
    Private mvarConnectionObjectID As String
    Private mvarConnectionStatus As String
    ''' <summary>
    ''' The constructor does not set ConnectAs or SaveAs, so both start at the Boolean default,
    ''' False.
    ''' </summary>
    Private mvarConnectAs As Boolean
    Private mvarSaveAs As Boolean
    Private mvarMonikerType As ReportConstants.MonikerType2
    Private mvarCanChangeDomain As Boolean
    Private mvarAlertType As AlertKind
    ''' <summary>
    ''' Both outcome flags start False, so a fresh object reports neither a valid selection nor a
    ''' cancel until the dialog fills them in.
    ''' </summary>
    Private mvarIsDomainSelectionValid As Boolean
    Private mvarIsDialogCanceled As Boolean

    ''' <summary>
    ''' While ResetActionType is True, which is the constructor default, a value set here before the
    ''' dialog runs can be replaced. A caller that needs its own action kept must set
    ''' ResetActionType to False first.
    ''' </summary>
    Public Property ActionToPerform() As DomainSelectionAction
        Get
            ActionToPerform = mvarActionToPerform
        End Get
        Set(ByVal Value As DomainSelectionAction)
            mvarActionToPerform = Value
        End Set
    End Property

    ' When True, DomainSelectionForm replaces ActionToPerform with the action of the chosen option.
    Public Property ResetActionType() As Boolean
        Get
            ResetActionType = mvarResetActionType
        End Get
        Set(ByVal Value As Boolean)
            mvarResetActionType = Value
        End Set
    End Property

    Public Property DomainName() As String
        Get
            DomainName = mvarDomainName
        End Get
        Set(ByVal Value As String)
            mvarDomainName = Value
        End Set
    End Property

    Public Property DCName() As String
        Get
            DCName = mvarDCName
        End Get
        Set(ByVal Value As String)
            mvarDCName = Value
        End Set
    End Property

    ' The domain shown first in the dialog and, with CanChangeDomain False, the only one allowed.
    Public Property SelectedDomainName() As String
        Get
            SelectedDomainName = mvarSelectedDomainName
        End Get
        Set(ByVal Value As String)
            mvarSelectedDomainName = Value
        End Set
    End Property

    Public Property SelectedHostName() As String
        Get
            SelectedHostName = mvarSelectedHostName
        End Get
        Set(ByVal Value As String)
            mvarSelectedHostName = Value
        End Set
    End Property

    Public Property UserName() As String
        Get
            UserName = mvarUserName
        End Get
        Set(ByVal Value As String)
            mvarUserName = Value
        End Set
    End Property

    Public Property Account() As String
        Get
            Account = mvarAccount
        End Get
        Set(ByVal Value As String)
            mvarAccount = Value
        End Set
    End Property

    ' The password of UserName.
    Public Property AuthInfo() As String
        Get
            AuthInfo = mvarAuthInfo
        End Get
        Set(ByVal Value As String)
            mvarAuthInfo = Value
        End Set
    End Property

    Public Property ConnectionOption() As ConnectionManager.ConnectionOption
        Get
            ConnectionOption = mvarConnectionOption
        End Get
        Set(ByVal Value As ConnectionManager.ConnectionOption)
            mvarConnectionOption = Value
        End Set
    End Property

    ''' <summary>
    ''' The public name DCInputOption differs from its field, mvarDCNameInputOption. Search for both
    ''' when tracing uses.
    ''' </summary>
    Public Property DCInputOption() As DcNameInputOption
        Get
            DCInputOption = mvarDCNameInputOption
        End Get
        Set(ByVal Value As DcNameInputOption)
            mvarDCNameInputOption = Value
        End Set
    End Property

    Public Property ConnectionObjectID() As String
        Get
            ConnectionObjectID = mvarConnectionObjectID
        End Get
        Set(ByVal Value As String)
            mvarConnectionObjectID = Value
        End Set
    End Property

    Public Property ConnectionStatus() As String
        Get
            ConnectionStatus = mvarConnectionStatus
        End Get
        Set(ByVal Value As String)
            mvarConnectionStatus = Value
        End Set
    End Property

    Public Property ConnectAs() As Boolean
        Get
            ConnectAs = mvarConnectAs
        End Get
        Set(ByVal Value As Boolean)
            mvarConnectAs = Value
        End Set
    End Property

    Public Property SaveAs() As Boolean
        Get
            SaveAs = mvarSaveAs
        End Get
        Set(ByVal Value As Boolean)
            mvarSaveAs = Value
        End Set
    End Property

    Public Property MonikerType() As ReportConstants.MonikerType2
        Get
            MonikerType = mvarMonikerType
        End Get
        Set(ByVal Value As ReportConstants.MonikerType2)
            mvarMonikerType = Value
        End Set
    End Property

    ''' <summary>
    ''' When this is False, SelectedDomainName is the only domain allowed, and AlertType picks the
    ''' message shown for a DC of another domain.
    ''' </summary>
    Public Property CanChangeDomain() As Boolean
        Get
            CanChangeDomain = mvarCanChangeDomain
        End Get
        Set(ByVal Value As Boolean)
            mvarCanChangeDomain = Value
        End Set
    End Property

    Public Property AlertType() As AlertKind
        Get
            AlertType = mvarAlertType
        End Get
        Set(ByVal Value As AlertKind)
            mvarAlertType = Value
        End Set
    End Property

    Public Property IsDomainSelectionValid() As Boolean
        Get
            IsDomainSelectionValid = mvarIsDomainSelectionValid
        End Get
        Set(ByVal Value As Boolean)
            mvarIsDomainSelectionValid = Value
        End Set
    End Property

    Public Property IsDialogCanceled() As Boolean
        Get
            IsDialogCanceled = mvarIsDialogCanceled
        End Get
        Set(ByVal Value As Boolean)
            mvarIsDialogCanceled = Value
        End Set
    End Property

    ''' <summary>
    ''' A new selection may change domain, uses the LDAP moniker, takes the action of the option
    ''' chosen in DomainSelectionForm (ResetActionType) and holds empty names.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        mvarActionToPerform = DomainSelectionAction.ActionTypeUnknown
        mvarResetActionType = True
        ' The string fields start as String.Empty rather than Nothing, so reads return an empty
        ' string unless a caller later assigns Nothing through a setter.
        mvarDomainName = String.Empty
        mvarDCName = String.Empty
        mvarSelectedDomainName = String.Empty
        mvarSelectedHostName = String.Empty
        mvarUserName = String.Empty
        mvarAccount = String.Empty
        mvarAuthInfo = String.Empty
        ' By default the connection uses the current user option, so a new selection needs no
        ' UserName or AuthInfo to be filled in.
        mvarConnectionOption = ConnectionManager.ConnectionOption.ConMGRConnectionOptionCurrentUser
        mvarDCNameInputOption = DcNameInputOption.DCNameInputOptionUnknown
        mvarConnectionObjectID = String.Empty
        mvarConnectionStatus = String.Empty
        mvarMonikerType = ReportConstants.MonikerType2.MonikerTypeLDAP
        ' Starting True means a new selection accepts any domain, and AlertType only matters once
        ' a caller sets this to False.
        mvarCanChangeDomain = True
        mvarAlertType = AlertKind.AlertTypeUnknown
        mvarIsDomainSelectionValid = False
        mvarIsDialogCanceled = False
    End Sub
End Class
End Namespace
