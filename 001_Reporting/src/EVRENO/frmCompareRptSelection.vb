' Lets the user pick a base report file and a compared report file, checks both, and writes the
' chosen paths into a CompareReportSettings object that the caller supplies through
' ReportSettings. The two browse buttons only fill the text boxes, and the user may also type
' paths there. On OK, ValidateInputData decides whether anything is stored. Then the settings get
' the trimmed paths, a fixed report database name and CloseReason PlannedClosing before the form
' closes. Cancel sets CloseReason ClosedByUser. ReportSettings must be assigned before either
' button is clicked, because both handlers write straight into the held object.
Imports Reporting

Namespace EVRENO
Public Class frmCompareRptSelection
    Private frmModuleName As String = "frmCompareRptSelection"
    ''' <summary>
    ''' Set only through the write-only ReportSettings property. The form fills this object in place
    ''' rather than returning values, so the caller sees the results through its own reference.
    ''' </summary>
    Private CompareSettings As CompareReportSettings

    '************************************************************************************************************
    'Procedure:             Load
    'Purpose:               Clears the selected report files
    'Returns                Nil
    '************************************************************************************************************
    Private Sub frmCompareRptSelection_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Both boxes start empty on each load, so ValidateInputData rejects an OK click until both
        ' paths are supplied.
        BaseFileTextBox.Text = String.Empty
        CompareFileTextBox.Text = String.Empty
    End Sub

    '************************************************************************************************************
    'Procedure:             Open Base File Button Click
    'Purpose:               Lets the user select the Base Report
    'Returns                Nil
    '************************************************************************************************************
    Private Sub btnOpenBaseFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OpenBaseFileButton.Click
        Dim ofd As OpenFileDialog = New OpenFileDialog
        Dim DlgResult As DialogResult = New DialogResult
        Try
            ofd.Title = "Select the Base Report"
            ofd.CheckFileExists = True
            ofd.CheckPathExists = True
            ' With CheckFileExists and CheckPathExists set, the dialog itself refuses a name that
            ' doesn't exist. Browsing starts in the folder that CurrentPath returns for "Export".
            ofd.InitialDirectory = EVRENOManager60.Support.Common.CurrentPath("Export")
            DlgResult = ofd.ShowDialog()
            ' Any result other than OK, such as the user cancelling, leaves the text box as it
            ' was, so an earlier choice survives.
            If DlgResult = Windows.Forms.DialogResult.OK Then
                BaseFileTextBox.Text = ofd.FileName
            End If
        Catch ex As Exception
            ' A failure while showing the dialog is written to the log, not shown to the user, and
            ' the text box keeps its previous value.
            StartupHelpers.WriteToLog(frmModuleName, "btnOpenBaseFile_Click", ex.Message, 0, "", "")
        Finally
            DlgResult = Windows.Forms.DialogResult.None
            If Not ofd Is Nothing Then
                ofd = Nothing
            End If
        End Try
    End Sub

    '************************************************************************************************************
    'Procedure:             Open Compare File Button Click
    'Purpose:               Lets the user select the Compared Report
    'Returns                Nil
    '************************************************************************************************************
    Private Sub btnOpenCompareFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OpenCompareFileButton.Click
        Dim ofd As OpenFileDialog = New OpenFileDialog
        Dim DlgResult As DialogResult
        Dim ErrorMessageToDisplay As String = String.Empty
        Try
            ofd.Title = "Select the Compared Report"
            ofd.CheckFileExists = True
            ofd.CheckPathExists = True
            ofd.InitialDirectory = EVRENOManager60.Support.Common.CurrentPath("Export")

            ' Same flow as the base-file button, but the chosen path goes to CompareFileTextBox.
            DlgResult = ofd.ShowDialog()
            If DlgResult = Windows.Forms.DialogResult.OK Then
                CompareFileTextBox.Text = ofd.FileName
            End If
        Catch ex As Exception
            StartupHelpers.WriteToLog(frmModuleName, "btnOpenCompareFile_Click", ex.Message, 0, "", "")
        Finally
            DlgResult = Windows.Forms.DialogResult.None
            If Not ofd Is Nothing Then
                ofd = Nothing
            End If
        End Try
    End Sub

    '************************************************************************************************************
    'Procedure:             OK Button Click
    'Purpose:               Stores the selected reports in the compare settings
    'Returns                Nil
    '************************************************************************************************************
    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkButton.Click
        ' Nothing is written to the settings, and the form stays open, unless both files pass
        ' validation. The user gets a message for the first check that fails.
        If ValidateInputData(BaseFileTextBox.Text, CompareFileTextBox.Text) Then
            With CompareSettings
                ' Trim drops stray spaces typed around a path, so the stored path can differ from
                ' the raw text that was validated.
                .BaseFile = BaseFileTextBox.Text.Trim
                .CompareFile = CompareFileTextBox.Text.Trim
                ' The report database name is a fixed value, set on every successful OK and
                ' independent of the chosen files.
                .ReportDBName = "EVRENOCompareReports.ark"
                ' PlannedClosing is the marker that both files were accepted. Cancel sets
                ' ClosedByUser instead.
                .CloseReason = EVRENOManager60.Support.Common.CloseReason.PlannedClosing
            End With
            Me.Close()
        End If
    End Sub

    '************************************************************************************************************
    'Procedure:             Cancel Button Click
    'Purpose:               Marks the selection as cancelled
    'Returns                Nil
    '************************************************************************************************************
    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        ' Only the close reason is written here, so BaseFile and CompareFile keep whatever values
        ' the settings object already held.
        CompareSettings.CloseReason = EVRENOManager60.Support.Common.CloseReason.ClosedByUser
        Me.Close()
    End Sub

    '************************************************************************************************************
    'Procedure:             Validate Input Data
    'Purpose:               Checks that both reports exist and have a supported format
    'Returns                True if the input is valid
    '************************************************************************************************************
    Private Function ValidateInputData(ByVal BaseFile As String, ByVal CompareFile As String) As Boolean
        Dim ReportFileExtension As String = String.Empty
        Dim ErrorMessageToDisplay As String = String.Empty
        Try
            ' Checks run in a fixed order: base file present, base file exists, base extension,
            ' then the same three for the compared file. The first failure shows its message and
            ' returns False.
            If String.IsNullOrEmpty(BaseFileTextBox.Text) Then
                MessageBox.Show("Select a Base Report to compare.", ReportFunctions.gProductShortName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
                Return False
            End If

            ' This catches a path typed by hand into the text box, which never went through the
            ' dialog's existence check.
            If Not IO.File.Exists(BaseFileTextBox.Text) Then
                MessageBox.Show("Base Report does not exist in the specified location.", ReportFunctions.gProductShortName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
                Return False
            End If
            ' ToUpper makes the check case-insensitive. For example, "report.Html" gives ".HTML"
            ' and is accepted, while "data.xls" gives ".XLS" and is rejected. A name with no
            ' extension gives an empty string and is rejected too.
            ReportFileExtension = IO.Path.GetExtension(BaseFileTextBox.Text).ToUpper.Trim
            If ReportFileExtension <> ".HTML" AndAlso ReportFileExtension <> ".XLSX" AndAlso ReportFileExtension <> ".CSV" Then
                ErrorMessageToDisplay = String.Format("Invalid Base Report Format." & vbCrLf & vbCrLf & "The file format should be HTML, CSV, XLSX.", IO.Path.GetFileName(BaseFileTextBox.Text))
                MessageBox.Show(ErrorMessageToDisplay, ReportFunctions.gProductShortName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
                Return False
            End If

            If String.IsNullOrEmpty(CompareFileTextBox.Text) Then
                MessageBox.Show("Select a Compared Report to compare.", ReportFunctions.gProductShortName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
                Return False
            End If
            If Not IO.File.Exists(CompareFileTextBox.Text) Then
                MessageBox.Show("Compared Report does not exist in the specified location.", ReportFunctions.gProductShortName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
                Return False
            End If
            ' The same extension rule as for the base file, applied to the compared file.
            ReportFileExtension = IO.Path.GetExtension(CompareFileTextBox.Text).ToUpper.Trim
            If ReportFileExtension <> ".HTML" AndAlso ReportFileExtension <> ".XLSX" AndAlso ReportFileExtension <> ".CSV" Then
                ErrorMessageToDisplay = String.Format("Invalid Compared Report Format." & vbCrLf & vbCrLf & "The file format should be HTML, CSV, XLSX.", IO.Path.GetFileName(BaseFileTextBox.Text))
                MessageBox.Show(ErrorMessageToDisplay, ReportFunctions.gProductShortName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
                Return False
            End If

            ' Reached only when all six checks pass.
            Return True
        Catch ex As Exception
            ' An unexpected exception is logged and execution falls through to the final Return
            ' False, so the input counts as invalid.
            StartupHelpers.WriteToLog(Err.Number, ex.Message, frmModuleName, "ValidateInputData", "")
        Finally
            ErrorMessageToDisplay = String.Empty
            ReportFileExtension = String.Empty
        End Try
        ' Reached only after an exception was caught, because every other path returns inside the
        ' Try.
        Return False
    End Function

    '************************************************************************************************************
    'Procedure:             ReportSettings
    'Purpose:               Sets the compare report settings object
    'Accepts                Compare Report Settings
    'Returns                Nil
    '************************************************************************************************************
    Public WriteOnly Property ReportSettings() As CompareReportSettings
        Set(ByVal value As CompareReportSettings)
            ' Holds the caller's object itself. Later writes by the OK and Cancel handlers change
            ' that same instance.
            CompareSettings = value
        End Set
    End Property
End Class
End Namespace
