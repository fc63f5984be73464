' Stand-in for the Remote Desktop Services extension of ADSI's user object (tsuserex.dll), which is
' Windows COM: the bound object (Adsi.vb's AdsObject) implements TSUSEREXLib.IADsTSUserEx with the
' members that the program reads, from the user's msTS* attributes, and where the user carries none
' of an attribute, the value that Windows takes for it. Compiled with Adsi.vb into 002.
Imports System.DirectoryServices

Partial Friend Class AdsObject
    Implements TSUSEREXLib.IADsTSUserEx

    ''' <summary>The first value of an attribute in ADSI's type, or the default when the user carries none.</summary>
    Private Function TsValue(ByVal strName As String, ByVal objDefault As Object) As Object
        Dim colValues As PropertyValueCollection = _entry.Properties(strName)
        If colValues.Count = 0 Then Return objDefault
        Return ToAdsValue(strName, colValues(0))
    End Function

    ''' <summary>A Boolean attribute as the interface gives it: 1 or 0.</summary>
    Private Function TsFlag(ByVal strName As String, ByVal blnDefault As Boolean) As Integer
        Return If(CBool(TsValue(strName, blnDefault)), 1, 0)
    End Function

    Public ReadOnly Property TerminalServicesProfilePath As String Implements TSUSEREXLib.IADsTSUserEx.TerminalServicesProfilePath
        Get
            Return CStr(TsValue("msTSProfilePath", ""))
        End Get
    End Property

    Public ReadOnly Property TerminalServicesHomeDirectory As String Implements TSUSEREXLib.IADsTSUserEx.TerminalServicesHomeDirectory
        Get
            Return CStr(TsValue("msTSHomeDirectory", ""))
        End Get
    End Property

    Public ReadOnly Property TerminalServicesHomeDrive As String Implements TSUSEREXLib.IADsTSUserEx.TerminalServicesHomeDrive
        Get
            Return CStr(TsValue("msTSHomeDrive", ""))
        End Get
    End Property

    Public ReadOnly Property AllowLogon As Integer Implements TSUSEREXLib.IADsTSUserEx.AllowLogon
        Get
            Return TsFlag("msTSAllowLogon", True)
        End Get
    End Property

    ''' <summary>0 disabled; 1 to 4 full or view-only control, with or without the user's leave (1, full control with leave, by default).</summary>
    Public ReadOnly Property EnableRemoteControl As Integer Implements TSUSEREXLib.IADsTSUserEx.EnableRemoteControl
        Get
            Return CInt(TsValue("msTSRemoteControl", 1))
        End Get
    End Property

    ''' <summary>In minutes; 0 is no limit.</summary>
    Public ReadOnly Property MaxDisconnectionTime As Integer Implements TSUSEREXLib.IADsTSUserEx.MaxDisconnectionTime
        Get
            Return CInt(TsValue("msTSMaxDisconnectionTime", 0))
        End Get
    End Property

    Public ReadOnly Property MaxConnectionTime As Integer Implements TSUSEREXLib.IADsTSUserEx.MaxConnectionTime
        Get
            Return CInt(TsValue("msTSMaxConnectionTime", 0))
        End Get
    End Property

    Public ReadOnly Property MaxIdleTime As Integer Implements TSUSEREXLib.IADsTSUserEx.MaxIdleTime
        Get
            Return CInt(TsValue("msTSMaxIdleTime", 0))
        End Get
    End Property

    ''' <summary>0 disconnects the session, 1 ends it.</summary>
    Public ReadOnly Property BrokenConnectionAction As Integer Implements TSUSEREXLib.IADsTSUserEx.BrokenConnectionAction
        Get
            Return TsFlag("msTSBrokenConnectionAction", False)
        End Get
    End Property

    ''' <summary>0 reconnects from any client, 1 from the first client only.</summary>
    Public ReadOnly Property ReconnectionAction As Integer Implements TSUSEREXLib.IADsTSUserEx.ReconnectionAction
        Get
            Return TsFlag("msTSReconnectionAction", False)
        End Get
    End Property

    Public ReadOnly Property TerminalServicesInitialProgram As String Implements TSUSEREXLib.IADsTSUserEx.TerminalServicesInitialProgram
        Get
            Return CStr(TsValue("msTSInitialProgram", ""))
        End Get
    End Property

    Public ReadOnly Property TerminalServicesWorkDirectory As String Implements TSUSEREXLib.IADsTSUserEx.TerminalServicesWorkDirectory
        Get
            Return CStr(TsValue("msTSWorkDirectory", ""))
        End Get
    End Property

    Public ReadOnly Property ConnectClientDrivesAtLogon As Integer Implements TSUSEREXLib.IADsTSUserEx.ConnectClientDrivesAtLogon
        Get
            Return TsFlag("msTSConnectClientDrives", True)
        End Get
    End Property

    Public ReadOnly Property ConnectClientPrintersAtLogon As Integer Implements TSUSEREXLib.IADsTSUserEx.ConnectClientPrintersAtLogon
        Get
            Return TsFlag("msTSConnectPrinterDrives", True)
        End Get
    End Property

    Public ReadOnly Property DefaultToMainPrinter As Integer Implements TSUSEREXLib.IADsTSUserEx.DefaultToMainPrinter
        Get
            Return TsFlag("msTSDefaultToMainPrinter", True)
        End Get
    End Property
End Class
