' Stand-in for the TSUSEREXLib COM interop type (tsuserex.dll, the remote desktop extension of
' a user object), which is Windows only. It holds only the members that the program reads. The
' ADSI stand-in's user object (stubs/Framework/Adsi/AdsiTsUser.vb) implements it.
Namespace TSUSEREXLib
    Public Interface IADsTSUserEx
        ReadOnly Property TerminalServicesProfilePath() As String
        ReadOnly Property TerminalServicesHomeDirectory() As String
        ReadOnly Property TerminalServicesHomeDrive() As String
        ReadOnly Property AllowLogon() As Integer
        ReadOnly Property EnableRemoteControl() As Integer
        ReadOnly Property MaxDisconnectionTime() As Integer
        ReadOnly Property MaxConnectionTime() As Integer
        ReadOnly Property MaxIdleTime() As Integer
        ReadOnly Property BrokenConnectionAction() As Integer
        ReadOnly Property ReconnectionAction() As Integer
        ReadOnly Property TerminalServicesInitialProgram() As String
        ReadOnly Property TerminalServicesWorkDirectory() As String
        ReadOnly Property ConnectClientDrivesAtLogon() As Integer
        ReadOnly Property ConnectClientPrintersAtLogon() As Integer
        ReadOnly Property DefaultToMainPrinter() As Integer
    End Interface
End Namespace
