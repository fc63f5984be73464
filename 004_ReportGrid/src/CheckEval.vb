Partial Module ScheduleHelpers

   ''' <summary>
   ''' Reads the licence state from the licence component into the licence fields, and sets
   ''' gblnEvalPeriodExpired. Returns False when no licence information could be read.
   ''' </summary>
   Public Function CheckEval() As Boolean

      Dim objLic As LicenseComponentHost.LicenseComponent
      Dim intLicenseInfo As Integer

      Try
         objLic = New LicenseComponentHost.LicenseComponent()
         objLic.SetAppDataPath(EVRENOManager60.Support.Common.CurrentPathofAppData(""))
         objLic.SetProductName("ARK for Active Directory")
         objLic.SetProductShortName("EVRENO")
         objLic.SetProductVersion("9.0")
         objLic.SetErrorLogPath(CurrentPath("EVRENOErrorLog.Log"))

         ' The values 2 to 5 mark a licensed copy; the number is also the evaluation type.
         intLicenseInfo = CInt(objLic.funRetrieveLicenseInfoFromRegistry("EVRENO", "9.0", 1))
         gblnIsEvalVersion = Not (intLicenseInfo >= 2 And intLicenseInfo <= 5)
         gFennodexEvalType = CType(intLicenseInfo, FennodexEvalType)

         gblnEvalPeriodExpired = objLic.funReturnEvalExpiredStatus
         gstrCustomerName = objLic.funReturnCustomerName()
         gstrLicenseType = objLic.funReturnLicenseType()
         gstrLicenseDisplayName = objLic.funReturnLicenseDisplayName()
         gstrLicenseDescription = objLic.funReturnLicenseDescription()

         If String.Compare(objLic.funReturnLicenseName(), "Standard Edition", True) = 0 Then
            gLicenseTypeValue = EVRENOManager60.Support.Common.LicenseTypeEnum.LicenseTypeStandard
         Else
            gLicenseTypeValue = EVRENOManager60.Support.Common.LicenseTypeEnum.LicenseTypeAdvanced
         End If

      Catch ex As System.Exception
         WriteToLog(0, ex.Message, MODULE_NAME, "CheckEval")
         Return False
      End Try

      Return Not String.IsNullOrEmpty(gstrLicenseType)

   End Function

End Module
