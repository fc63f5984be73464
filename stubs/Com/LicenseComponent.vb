' Stand-in for the licence component LicenseComponentHost.LicenseComponent, an outside library that
' is not to be had here. It always refuses: there is no licence and no evaluation time left. It
' holds no key, reads no setting and keeps no date; the program's own code decides what follows.
' Only the members that the program calls are here.
Imports System.Drawing
Imports System.Windows.Forms

Namespace LicenseComponentHost
    Public Class LicenseComponent

        Public Delegate Sub AppDataFolderChangedHandler(ByVal szOldPath As String, ByVal szNewPath As String)
        Public Delegate Sub LicenseActivatedHandler(ByVal eType As ActivationType, ByVal AllowToShowAboutScreenAfterActivation As Boolean)
        Public Delegate Sub ProductUpgradeHandler(ByVal ProceedToOnlineOrder As Boolean)

        ''' <summary>The kind of an activation; numbered like the program's evaluation types.</summary>
        Public Enum ActivationType
            Evaluation = 1
            Full = 2
        End Enum

        Private _appDataPath As String = String.Empty
        Private _productName As String = String.Empty
        Private _productShortName As String = String.Empty
        Private _productVersion As String = String.Empty
        Private _errorLogPath As String = String.Empty

        Public Sub SetAppDataPath(ByVal szPath As String)
            _appDataPath = szPath
        End Sub

        Public Sub SetProductName(ByVal szName As String)
            _productName = szName
        End Sub

        Public Sub SetProductShortName(ByVal szName As String)
            _productShortName = szName
        End Sub

        Public Sub SetProductVersion(ByVal szVersion As String)
            _productVersion = szVersion
        End Sub

        Public Sub SetErrorLogPath(ByVal szPath As String)
            _errorLogPath = szPath
        End Sub

        ''' <summary>
        ''' The licence screen: it tells the user that the product has no licence and no evaluation
        ''' time left. It activates nothing and fills none of the key values.
        ''' </summary>
        Public Sub btnLicense_Click(ByRef OwnerForm As Object, ByVal IsAtStartUp As Boolean, ByVal ProductLogo As Image, ByVal ProgramPath As String, ByVal AppDataPath As String, ByVal DataPath As String, ByVal ProductNameAndVersion As String, ByVal ShowAtStartUp As Boolean, ByRef HashValue As String, ByRef PKVValue As String, ByRef EncryptedText As String)
            Dim owner As IWin32Window = TryCast(OwnerForm, IWin32Window)
            MessageBox.Show(owner, _productName & " (" & ProductNameAndVersion & ")" & vbCrLf & vbCrLf & _
                "No licence is installed, and no evaluation time is left.", _productShortName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Sub

        ''' <summary>The licence state: 0, as there is no licence of any kind.</summary>
        Public Function funRetrieveLicenseInfoFromRegistry(ByVal szProductShortName As String, ByVal szVersion As String, ByVal iInfo As Integer) As Integer
            Return 0
        End Function

        ''' <summary>The licensed units by date; empty, as there is no licence.</summary>
        Public Function funReturnHT() As Dictionary(Of String, String)
            Return New Dictionary(Of String, String)
        End Function

        Public Function funReturnEvalExpiredStatus() As Boolean
            Return True
        End Function

        Public Function funReturnCustomerName() As String
            Return String.Empty
        End Function

        Public Function funReturnLicenseType() As String
            Return String.Empty
        End Function

        Public Function funReturnLicenseName() As String
            Return String.Empty
        End Function

        Public Function funReturnLicenseDisplayName() As String
            Return String.Empty
        End Function

        Public Function funReturnLicenseDescription() As String
            Return String.Empty
        End Function

        ''' <summary>The day of the evaluation; 0, as no evaluation is running.</summary>
        Public Function funReturnEvalStartDateInfo() As Short
            Return 0
        End Function

    End Class
End Namespace
