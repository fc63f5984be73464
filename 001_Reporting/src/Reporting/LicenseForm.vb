' Loads License.txt from the program path into a text box when the form opens and then makes the
' box read-only, ignoring file errors. The Close button shuts the form.
Namespace Reporting
Friend Class LicenseForm
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub

    Private Sub frmLicense_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        On Error Resume Next

        Call Me.LoadLicenseFile(StartupHelpers.ProgramFilePath("License.txt", True))

    End Sub

    Public Sub LoadLicenseFile(ByVal strFileName As String)
        On Error Resume Next

        Dim strLine_Renamed As String

        Me.tbLicense.ReadOnly = False
        Me.tbLicense.Text = ""

        ' If the file is missing, the box is left empty and the method returns before the
        ' read-only flag is set again.
        If Dir(strFileName, FileAttribute.Hidden) = vbNullString Then Exit Sub

        ' With On Error Resume Next active, failures show up only in Err.Number, so each step
        ' checks it and stops reading.
        FileOpen(1, strFileName, OpenMode.Input)
        If Err.Number > 0 Then
            Exit Sub
        End If

        Do While Not EOF(1)
            strLine_Renamed = LineInput(1)
            If Err.Number > 0 Then Exit Do
            ' Every line, the last one included, gets vbNewLine appended, so the text ends with a
            ' line break.
            tbLicense.Text = tbLicense.Text & strLine_Renamed & vbNewLine
            If Err.Number > 0 Then Exit Do
        Loop

        FileClose(1)

        Me.tbLicense.ReadOnly = True
        ' Clears any selection and puts the caret at the start of the text.
        Me.tbLicense.Select(0, 0)
    End Sub
End Class
End Namespace
