' Shows a dialog for choosing a last-logon inactivity threshold: either one of four preset day
' counts or a custom number with a unit. On load, InitializeUI sets up the controls and calls
' FillUI, which maps the current DurationValue and DurationDenomination onto the combo boxes. OK
' runs ValidateUI. On success it raises the private OkButtonPressed event, whose handler on this
' same form writes the chosen values back into the two properties before the form closes with
' DialogResult.OK. Callers set the properties before showing the form and read them after OK;
' Cancel closes without touching them.
Imports EVRENOManager60.Support

Namespace EVRENO
Public Class frmLastLogonThresh
    Implements Reporting.ReportConstants.IWizardPage

#Region "Members and Properties"
    Private Const FORM_TITLE As String = "Set inactive threshold (Last logon)"
    Private Const FORM_NAME As String = "frmLastLogon"

    Private txtFltr As Reporting.ControlKeyFilter
    Private ToolTip1 As New ToolTip

    ''' <summary>
    ''' Preset day counts that FillRespectiveValues may show as a preset entry; they must stay in
    ''' step with its Select Case and with the preset strings below.
    ''' </summary>
    Private lstThresholdValues As New List(Of Integer)({30, 60, 90, 180})
    ''' <summary>
    ''' Backing field for DurationValue; starting at 30 means a fresh dialog opens on the "30 days"
    ''' preset.
    ''' </summary>
    Private defaultDurationNumber As Integer = 30
    Private Const Thirty_Days As String = "30 days"
    Private Const Sixty_Days As String = "60 days"
    Private Const Ninety_Days As String = "90 days"
    Private Const Hundred_Eight_Days As String = "180 days"
    Private Const Custom As String = "Custom"
    ''' <summary>
    ''' Items of DefaultComboBox; selections are matched against these constants by string equality,
    ''' so the texts must stay identical.
    ''' </summary>
    Private comboboxValues As String() = {Thirty_Days, Sixty_Days, Ninety_Days, Hundred_Eight_Days, Custom}

    'NUMBER section
    Public Property DurationValue() As Integer
        Get
            Return defaultDurationNumber
        End Get
        Set(ByVal value As Integer)
            defaultDurationNumber = value
        End Set
    End Property

    'DENOMINATION section
    Private _myDurationDenomination As Common.DurationEnum = Common.DurationEnum.Days
    Public Property DurationDenomination() As Common.DurationEnum
        Get
            Return _myDurationDenomination
        End Get
        Set(ByVal value As Common.DurationEnum)
            _myDurationDenomination = value
        End Set
    End Property

    ''' <summary>
    ''' Signature of the private event raised by ValidateUI and handled by this form; it is the only
    ''' path by which validated values reach the public properties.
    ''' </summary>
    Private Delegate Sub DurationChangedHandler(ByVal DurationNumber As Integer, ByVal DurationDenomination As Common.DurationEnum)

    Private Event OkButtonPressed As DurationChangedHandler

    Private _IsChangeOccured As Boolean
    Public ReadOnly Property IsChangeOccured() As Boolean
        Get
            Return _IsChangeOccured
        End Get
    End Property

#End Region

#Region "IWizardPage"

    Private Sub FillUI() Implements Reporting.ReportConstants.IWizardPage.FillUI
        ' The panel is hidden before filling: if FillRespectiveValues selects Custom,
        ' SelectedIndexChanged makes it visible again, so reversing these steps would hide a
        ' custom value.
        CustomPanel.Visible = False
        FillRespectiveValues(defaultDurationNumber, _myDurationDenomination)
    End Sub

    Private Sub InitializeUI() Implements Reporting.ReportConstants.IWizardPage.InitializeUI
        Me.Text = FORM_TITLE
        ' Six digits cap the entry at 999999, so CInt cannot overflow and weeks times 7 still fits
        ' in an Integer.
        ValueTextBox.MaxLength = 6
        DurationComboBox.Items.AddRange(New String() {"day(s)", "week(s)", "month(s)", "year(s)"})
        DurationComboBox.SelectedItem = DurationComboBox.Items(DurationComboBox.FindString("day(s)"))
        txtFltr = New Reporting.ControlKeyFilter(ValueTextBox)
        Try
            ' If the filter cannot be attached, the InvalidCastException is logged and setup goes
            ' on.
            txtFltr.HandleEvents(Reporting.ReportConstants.TextBoxInputMode.TextBoxAllowsOnlyInteger)
        Catch ex As InvalidCastException
            Reporting.StartupHelpers.WriteToLog(FORM_NAME, "InitializeForm", ex.Message, 0, "", "")
        End Try

        FillUI()
    End Sub

    Private Function ValidateUI() As Boolean Implements Reporting.ReportConstants.IWizardPage.ValidateUI
        Try
            ' Custom path: both text and a unit are required. A non-numeric entry makes CInt throw
            ' InvalidCastException, which the outer Catch turns into the same tooltip.
            If DefaultComboBox.SelectedItem = Custom Then
                If ValueTextBox.TextLength > 0 AndAlso Not DurationComboBox.SelectedItem Is Nothing Then
                    Dim eventVal As Integer = CInt(ValueTextBox.Text)
                    ' Zero only shows a tooltip; the function then ends without a Return and
                    ' yields False, so the dialog stays open.
                    If eventVal <> 0 Then
                        Dim selectedDenomination As Common.DurationEnum = Reporting.ReportFunctions.GetDurationForString(DurationComboBox.SelectedItem.ToString())
                        ' For example, 500 years reaches back past the file-time epoch and is
                        ' rejected with the message below.
                        If ValidateForDateRange(eventVal, selectedDenomination) = True Then
                            RaiseEvent OkButtonPressed(eventVal, Reporting.ReportFunctions.GetDurationForString(DurationComboBox.SelectedItem.ToString()))
                            Return True
                        Else
                            Dim msgRangeExceded As String = "Enter a valid threshold value which corresponds to a date value greater than minimum start date (1/1/1601)."
                            Global.System.Windows.Forms.MessageBox.Show(msgRangeExceded, "EVRENO", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            Return False
                        End If

                    Else
                        Reporting.ReportFunctions.ShowBaloonTooltip(ToolTip1, "Enter a non-zero number", ValueTextBox, "EVRENO", ToolTipIcon.Info, 3000)
                    End If
                Else
                    Reporting.ReportFunctions.ShowBaloonTooltip(ToolTip1, "Enter a number as threshold value", ValueTextBox, "EVRENO", ToolTipIcon.Info, 3000)
                End If

            Else
                ' The local starts at 0, and PopulateDurationValue changes it only for a preset.
                ' Zero therefore means nothing is selected.
                Dim defaultDurationValue As Integer
                Dim defaultDurationDenomination As Common.DurationEnum
                PopulateDurationValue(defaultDurationValue, defaultDurationDenomination)
                If defaultDurationValue = 0 Then
                    Global.System.Windows.Forms.MessageBox.Show("Select a threshold value.", "EVRENO", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Return False
                End If
                RaiseEvent OkButtonPressed(defaultDurationValue, defaultDurationDenomination)
                Return True
            End If
        Catch ex As InvalidCastException
            Reporting.ReportFunctions.ShowBaloonTooltip(ToolTip1, "Enter a number as threshold value", ValueTextBox, "EVRENO", ToolTipIcon.Info, 3000)
            Return False
        End Try
    End Function

    Private Function ValidateForDateRange(ByVal DurationNumber As Integer, ByVal DurationDenomination As Common.DurationEnum) As Boolean
        Try
            Dim tempDate As DateTime

            ' Three weeks become AddDays(-21). Any other denomination leaves tempDate at
            ' DateTime.MinValue, which fails the check below.
            Select Case DurationDenomination
                Case Common.DurationEnum.Days
                    tempDate = Today.AddDays(-DurationNumber)
                Case Common.DurationEnum.Weeks
                    tempDate = Today.AddDays(-(DurationNumber * 7))
                Case Common.DurationEnum.Months
                    tempDate = Today.AddMonths(-DurationNumber)
                Case Common.DurationEnum.Years
                    tempDate = Today.AddYears(-DurationNumber)
            End Select


            ' FromFileTime(0) is the file-time epoch converted to local time, the earliest date
            ' the threshold may reach.
            If tempDate >= DateTime.FromFileTime(0) = True Then
                Return True
            Else
                Return False
            End If

        Catch ex As ArgumentOutOfRangeException
            Return False
        End Try
    End Function

#End Region

#Region "Events/Functions for handling set inactive threshold dialog"
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkButton.Click
        ' On failure the form stays open so the user can correct the entry.
        If ValidateUI() = True Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub cmdOK_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkButton.LostFocus
        ' Hides any validation balloon that is still showing over the value box.
        ToolTip1.Hide(ValueTextBox)
    End Sub

    Private Sub Form_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        InitializeUI()
    End Sub

    Private Sub frmLastLogonThresh_OkButtonPressed(ByVal DurationNumber As Integer, ByVal selectedDenomination As Common.DurationEnum) Handles Me.OkButtonPressed
        DurationValue = DurationNumber
        DurationDenomination = selectedDenomination
    End Sub

    Private Sub FillRespectiveValues(ByVal DurationNumber As Integer, ByVal DurationDenomination As EVRENOManager60.Support.Common.DurationEnum)
        ' Clearing first keeps repeated fills from duplicating the preset entries.
        DefaultComboBox.Items.Clear()
        DefaultComboBox.Items.AddRange(comboboxValues)
        ' A zero or negative number, or None, leaves DefaultComboBox with no selection, so OK will
        ' ask the user to select a threshold.
        If DurationNumber > 0 AndAlso DurationDenomination <> Common.DurationEnum.None Then
            If DurationDenomination = Common.DurationEnum.Days Then
                ' For example, 60 days selects "60 days", while 45 days or 2 weeks fall through to
                ' Custom with "45" or "2" in the text box.
                If lstThresholdValues.Contains(DurationNumber) Then
                    Select Case DurationNumber
                        Case 30
                            DefaultComboBox.SelectedItem = Thirty_Days
                        Case 60
                            DefaultComboBox.SelectedItem = Sixty_Days
                        Case 90
                            DefaultComboBox.SelectedItem = Ninety_Days
                        Case 180
                            DefaultComboBox.SelectedItem = Hundred_Eight_Days
                    End Select

                    Exit Sub

                End If
            End If
            DefaultComboBox.SelectedItem = Custom
            ValueTextBox.Text = DurationNumber.ToString()
            Try
                ' The unit text from GetStringForDuration is matched exactly against the unit
                ' entries added in InitializeUI.
                DurationComboBox.SelectedItem = DurationComboBox.Items(DurationComboBox.FindStringExact(Reporting.ReportFunctions.GetStringForDuration(DurationDenomination)))
            Catch ex As IndexOutOfRangeException
                Reporting.StartupHelpers.WriteToLog(FORM_NAME, "FillRespectiveValues", "IndexOutOfRangeException-Customization failed - " & ex.Message, 0, "", "")
            End Try

        End If
    End Sub

    ''' <summary>
    ''' Fills the ByRef outputs from the preset selection. The denomination is always Days, and the
    ''' number is left as passed when Custom or nothing is selected.
    ''' </summary>
    Private Sub PopulateDurationValue(ByRef DurationNumber As Integer, ByRef DurationDenomination As Common.DurationEnum)
        DurationDenomination = Common.DurationEnum.Days
        If DefaultComboBox.SelectedItem = Thirty_Days Then
            DurationNumber = 30
        ElseIf DefaultComboBox.SelectedItem = Sixty_Days Then
            DurationNumber = 60
        ElseIf DefaultComboBox.SelectedItem = Ninety_Days Then
            DurationNumber = 90
        ElseIf DefaultComboBox.SelectedItem = Hundred_Eight_Days Then
            DurationNumber = 180
        End If
    End Sub

    Private Sub CboDefault_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DefaultComboBox.SelectedIndexChanged
        ' This also fires when FillRespectiveValues sets the selection in code, which is how a
        ' stored custom value reveals the panel.
        CustomPanel.Visible = (DefaultComboBox.SelectedItem = Custom)
    End Sub

#End Region

End Class
End Namespace
