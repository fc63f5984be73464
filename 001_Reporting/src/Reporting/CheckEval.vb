Imports EVRENOManager60.Support.Common

Namespace Reporting
Partial Module StartupHelpers

    ''' <summary>
    ''' Key values that the licence screen fills when a licence is activated.
    ''' </summary>
    Public gstrHashValue As String
    Public gstrPKVUVSICValue As String
    Public gstrEncryptedTextValue As String

    ''' <summary>
    ''' Reads the licence state from the licence component into the licence fields. With
    ''' blnActivate the component's licence screen is shown first, so that the user can activate.
    ''' Returns False when the evaluation has expired or no licence type was found.
    ''' </summary>
    Public Function CheckEval(ByVal blnActivate As Boolean) As Boolean

        Dim objLic As LicenseComponentHost.LicenseComponent
        Dim intLicenseInfo As Integer

        Try
            objLic = New LicenseComponentHost.LicenseComponent()
            objLic.SetAppDataPath(CurrentPathofAppData(""))
            objLic.SetProductName("ARK for Active Directory")
            objLic.SetProductShortName("EVRENO")
            objLic.SetProductVersion("9.0")
            objLic.SetErrorLogPath(CurrentPath("EVRENOErrorLog.Log"))

            If blnActivate Then
                objLic.btnLicense_Click(Form.ActiveForm, False, Nothing, ProgramFilePath("", True), CurrentPathofAppData(""), CurrentPath(""), "EVRENO" & Space(1) & "9.x", False, gstrHashValue, _
                 gstrPKVUVSICValue, gstrEncryptedTextValue)
            End If

            ' The values 2 to 5 mark a licensed copy; the number is also the evaluation type.
            intLicenseInfo = CInt(objLic.funRetrieveLicenseInfoFromRegistry("EVRENO", "9.0", 1))
            gblnIsEvalVersion = Not (intLicenseInfo >= 2 And intLicenseInfo <= 5)
            gFennodexEvalType = CType(intLicenseInfo, ReportConstants.FennodexEvalType)

            gblnEvalExpired = objLic.funReturnEvalExpiredStatus
            gstrCustomerName = objLic.funReturnCustomerName()
            gstrLicenseType = objLic.funReturnLicenseType()
            gstrLicenseDisplayName = objLic.funReturnLicenseDisplayName()
            gstrLicenseDescription = objLic.funReturnLicenseDescription()
            giNthEvalDay = objLic.funReturnEvalStartDateInfo

            For Each kvp As KeyValuePair(Of String, String) In objLic.funReturnHT
                If Not String.IsNullOrEmpty(kvp.Value) Then gstrTotalNumberOfUnits = kvp.Value
            Next

            If String.Compare(objLic.funReturnLicenseName(), "Standard Edition", True) = 0 Then
                gLicenseTypeValue = LicenseTypeEnum.LicenseTypeStandard
            Else
                gLicenseTypeValue = LicenseTypeEnum.LicenseTypeAdvanced
            End If

        Catch ex As System.Exception
            WriteToLog("mMain", "CheckEval", ex.Message)
        End Try

        Return Not (gblnEvalExpired Or gFennodexEvalType = ReportConstants.FennodexEvalType.FennodexEvalTypeExpired Or String.IsNullOrEmpty(gstrLicenseType))

    End Function

End Module
End Namespace
