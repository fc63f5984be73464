Namespace Reporting
Friend Class frmSplash
	
	Private Sub frmSplash_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		Dim lstrLicense As String
		lblDescription.text = "Initializing..."
		lblProductName.Text = "ARK for Active Directory" + vbCrLf + "Version: " + "9.0"
		lblCopyright.Text = "Copyright (c) 2006 - 2017 Pelvera Software Systems Private Limited. All Rights Reserved." + vbCrLf + "Email: " & "support@pelvera.example" & "   Web: www.pelvera.example"
		' Starts empty, so an evaluation type matched by no branch, or an expired license with no
		' display name, leaves the license label blank.
		lstrLicense = ""
        If ReportConstants.gFennodexEvalType = ReportConstants.FennodexEvalType.FennodexEvalTypeExpired Then
            If Not String.IsNullOrEmpty(ReportConstants.gstrLicenseDisplayName) Then
                lstrLicense = ReportConstants.gstrLicenseDescription & vbCrLf & "(" & ReportConstants.gstrLicenseDisplayName & ")"
            End If
        ElseIf ReportConstants.gFennodexEvalType = ReportConstants.FennodexEvalType.FennodexEvalTypeCorporate Or ReportConstants.gFennodexEvalType = ReportConstants.FennodexEvalType.FennodexEvalTypeFull Then
            ' Corporate and Full put the customer name first and the description last. FullFeature
            ' and Consulting build the same lines with the description first.
            lstrLicense = "This product is licensed to: " & vbCrLf & ReportConstants.gstrCustomerName & vbCrLf & "(" & ReportConstants.gstrLicenseDisplayName & ")" & vbCrLf & ReportConstants.gstrLicenseDescription
        ElseIf ReportConstants.gFennodexEvalType = ReportConstants.FennodexEvalType.FennodexEvalTypeFullFeature Then
            lstrLicense = ReportConstants.gstrLicenseDescription & vbCrLf & "This product is licensed to: " & vbCrLf & ReportConstants.gstrCustomerName & vbCrLf & "(" & ReportConstants.gstrLicenseDisplayName & ")"
        ElseIf ReportConstants.gFennodexEvalType = ReportConstants.FennodexEvalType.FennodexEvalTypeEval Then
            ' Eval licenses show no customer name.
            lstrLicense = ReportConstants.gstrLicenseDescription & vbCrLf & "(" & ReportConstants.gstrLicenseDisplayName & ")"
        ElseIf ReportConstants.gFennodexEvalType = ReportConstants.FennodexEvalType.FennodexEvalTypeConsulting Then
            lstrLicense = ReportConstants.gstrLicenseDescription & vbCrLf & "This product is licensed to: " & vbCrLf & ReportConstants.gstrCustomerName & vbCrLf & "(" & ReportConstants.gstrLicenseDisplayName & ")"
        End If
        lblLicenseInfo.Text = lstrLicense
    End Sub

    Public Sub SetDescription(ByVal vNewValue As String)
        lblDescription.Text = vNewValue
        ' Refresh repaints at once, so the new text appears even while the UI thread is busy and
        ' not handling paint messages.
        lblDescription.Refresh()
    End Sub

End Class
End Namespace
