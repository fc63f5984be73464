' Shows a message with a checkbox in one of two modes, stores the checkbox choice as a start-up
' setting, and can open the help file. The constructor fixes the mode and window size. Load copies
' MsgDescription into the label and sets the checkbox from the stored setting. The OK button
' writes the choice back and closes the form. MsgDescription must be set before the form is shown,
' because it is read only on Load.
Imports Reporting

Namespace EVRENO
Public Class frmLoadingDialog

    Enum DialogTypeEnum
        ForUnknown = -1
        ForActionPane = 1
        ForProductEdition = 2
    End Enum

    Private _DialogType As DialogTypeEnum
    Private _MsgDescription As String

    Public Property MsgDescription() As String
        Get
            Return _MsgDescription
        End Get
        Set(ByVal value As String)
            _MsgDescription = value
        End Set
    End Property


    Public Sub New(ByVal InputFrom As DialogTypeEnum)
        InitializeComponent()
        _DialogType = InputFrom
        ' ForUnknown matches neither branch, so the window keeps its designer size.
        If _DialogType = DialogTypeEnum.ForActionPane Then
            'Because the Info is not there, hence reducing the size
            Me.Size = New System.Drawing.Size(337, 159)
        ElseIf _DialogType = DialogTypeEnum.ForProductEdition Then
            Me.Size = New System.Drawing.Size(480, 199)
        End If
    End Sub
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Button1.Click
        ' Any mode other than ForActionPane, ForUnknown included, writes ShowEditionsInfo. The
        ' stored value is True when the box is unchecked, which is the inverse of how Load sets
        ' the box.
        If _DialogType = DialogTypeEnum.ForActionPane Then
            Call ReportFunctions.WriteApplicationStartUpSettingsValueToTable("ActionPaneAlertMSG", chkShowAlert.CheckState = CheckState.Unchecked, ReportConstants.gdtStartUpTable)
        Else
            Call ReportFunctions.WriteApplicationStartUpSettingsValueToTable("ShowEditionsInfo", chkShowAlert.CheckState = CheckState.Unchecked, ReportConstants.gdtStartUpTable)
        End If
        Me.Close()
    End Sub

    Private Sub frmLoadingDialog_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Load
        Label1.Text = _MsgDescription
        Me.Text = "EVRENO"

        ' For ForUnknown neither branch runs, so the checkbox and help picture keep their designer
        ' state.
        If _DialogType = DialogTypeEnum.ForActionPane Then
            HelpPictureBox.Visible = False
            ' A stored True leaves the box unchecked, matching the inverted value that cmdOK_Click
            ' writes back.
            If ReportFunctions.ApplicationSettingsValue("ActionPaneAlertMSG") Then
                chkShowAlert.Checked = False
            Else
                chkShowAlert.Checked = True
            End If
        ElseIf _DialogType = DialogTypeEnum.ForProductEdition Then
            HelpPictureBox.Visible = True
            If ReportFunctions.ApplicationSettingsValue("ShowEditionsInfo") Then
                chkShowAlert.Checked = False
            Else
                chkShowAlert.Checked = True
            End If
        End If
    End Sub
    'Help File URL linking
    Private Sub PicHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HelpPictureBox.Click
        ' Errors raised while launching the help file are ignored, and the click simply returns.
        On Error Resume Next
        ReportFunctions.LaunchHelpFile(MainForm, Application.StartupPath & "\EVRENO.CHM", "\EVRENO.chm::/general/about-evreno.htm")
    End Sub

End Class
End Namespace
