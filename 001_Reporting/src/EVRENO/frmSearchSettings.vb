' Shows a read-only summary of saved search settings in a dialog's rich text box. The caller sets
' ReportName, Description, the settings object and the form's Tag before showing the form. On
' load, the title is built from the report name, and Tag picks whether the account-search or
' power-search settings are rendered. Closing clears the description and the power-search
' settings, so a reused instance needs them set again, while the report name and account settings
' stay.
Imports EVRENOManager60.Support
Imports Reporting

Namespace EVRENO
Public Class frmSearchSettings

    Private mstrReportName As String
    Public Property ReportName() As String
        Get
            Return mstrReportName
        End Get
        Set(ByVal value As String)
            mstrReportName = value
        End Set
    End Property
    Private mstrDescription As String
    Public Property Description() As String
        Get
            Return mstrDescription
        End Get
        Set(ByVal value As String)
            mstrDescription = value
        End Set
    End Property

    Private mPowerSearchSettings As PowerSearchSettings
    Public Property PowerSearchSettings() As PowerSearchSettings
        Get
            Return mPowerSearchSettings
        End Get
        Set(ByVal value As PowerSearchSettings)
            mPowerSearchSettings = value
        End Set
    End Property

    Private mAccountSearchSettings As AccountSearchSettings
    Public Property AccountSearchSettings() As AccountSearchSettings
        Get
            Return mAccountSearchSettings
        End Get
        Set(ByVal value As AccountSearchSettings)
            mAccountSearchSettings = value
        End Set
    End Property

    ''' <summary>
    ''' Only the description and power-search settings are reset here. A second Show on this
    ''' instance without setting them again would render with no power-search settings.
    ''' </summary>
    Private Sub frmSearchSettings_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        mstrDescription = String.Empty
        mPowerSearchSettings = Nothing
    End Sub

    Private Sub frmSearchSettings_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' For example, a ReportName of "Q1" gives the title "Summary - Q1", while Nothing or ""
        ' gives just "Summary".
        If Not String.IsNullOrEmpty(mstrReportName) Then
            Me.Text = "Summary - " & mstrReportName
        Else
            Me.Text = "Summary"
        End If

        ' The wait cursor covers the rendering below and is set back to the default once it ends
        ' normally.
        Cursor.Current = Cursors.WaitCursor

        ' Tag is compared as an object, so an unset Tag is not equal to "AS" and falls to the
        ' power-search branch. Only account search passes Nothing for the description argument.
        If Me.Tag = "AS" Then
            ReportFunctions.InitializeRichTextBoxForAccountSearch(mAccountSearchSettings, Me.ResultsBox, Nothing)
        Else
            ReportFunctions.InitializeRichTextBoxForPowerSearch(mPowerSearchSettings, Me.ResultsBox, mstrDescription, ReportConstants.PermissionsDisplayMode.ShowAll)
        End If
        Cursor.Current = Cursors.Default
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CloseButton.Click
        Me.Close()
    End Sub

End Class
End Namespace
