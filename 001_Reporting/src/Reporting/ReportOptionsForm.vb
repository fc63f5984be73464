' A Windows Forms dialog that lets the user set the filter values of one report, held as a
' late-bound object, and saves changed values to a parameter database. The caller assigns the
' report object, the parameter database name and the domain name before showing the form. On first
' activation it shows the report's name and reads stored values into either the date-range or the
' count controls, chosen by ReportItemParameterType (1 or 2). Each loaded value is also copied to
' the control's Tag. When OK is clicked, each control is compared with its Tag; if a value
' changed, every parameter is written back and OnParameterChanged is raised before the form
' closes.
Option Explicit On 

Namespace Reporting
Friend Class ReportOptionsForm
    Inherits System.Windows.Forms.Form

    '
    ' Purpose: For Insight reports
    ' Assigns values to the report parameters and
    ' applies to the reports
    ' 
    Private Const cINSIGHT_HELP_PARAM_SENTENCE As String = "You may specify parameter values to filter the report data."

    Private Const PARAM_SETTING_TABLE_NAME As String = "[tblInsightParameters]"

    ''' <summary>
    ''' Passed both as the database to read from and as the first argument of the save path; when
    ''' empty, nothing is read or written.
    ''' </summary>
    Private mstrReportParamDBName As String
    Private moInsightReportObject As Object  ' oInsightDefinedReport class object
    Private mblnLoadedAlready As Boolean
    ''' <summary>
    ''' Makes the Activated handler run only once, since Load is the only place that resets it;
    ''' later reactivation therefore cannot reload stored values over the user's edits.
    ''' </summary>
    Private mblnProcessingAlready As Boolean
    Private mstrDomainName As String

    Public Delegate Sub ParameterChangedHandler()

    ''' <summary>
    ''' Raised only from the OK handler, after the changed values have been stored.
    ''' </summary>
    Public Event OnParameterChanged As ParameterChangedHandler


    Public Property CurrentDomainName() As String
        Get
            CurrentDomainName = mstrDomainName
        End Get
        Set(ByVal Value As String)
            mstrDomainName = Value
        End Set
    End Property

    Public Property ReportParametersDatabaseName() As String
        Get
            ReportParametersDatabaseName = mstrReportParamDBName
        End Get
        Set(ByVal Value As String)
            mstrReportParamDBName = Value
        End Set
    End Property

    ''' <summary>
    ''' Must be assigned before the form is first activated, because Activated and OK read it. An
    ''' error during the assignment is logged rather than raised to the caller.
    ''' </summary>
    Public WriteOnly Property PutInsightReportObject() As Object
        Set(ByVal Value As Object)
            On Error GoTo GenericErrorHandler

            moInsightReportObject = Value
            Exit Property

GenericErrorHandler:
            StartupHelpers.WriteToLog(Err.Number, Err.Description, "frmInsightReportOptions", "PutInsightReportObject", "")

        End Set
    End Property


    ''' <summary>
    ''' Closes without saving, so any edits made in the parameter controls are discarded.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Saves only when the visible controls differ from the values loaded into their Tags, then
    ''' always closes.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        Dim bInpValChanged As Boolean


        '==================================================================================
        ' When OK is clicked, we need to save the paramter setting for this report first.
        '==================================================================================
        If IsNothing(moInsightReportObject) Then
            Me.Close()
            Exit Sub
        End If
        bInpValChanged = CheckInputValueChanged(moInsightReportObject.ReportItemParameterType)
        If bInpValChanged Then
            ' Save the input setting to the database
            PutReportItemParameterValuesToControls(ReportParametersDatabaseName, moInsightReportObject.ReportID, CurrentDomainName, moInsightReportObject.ReportItemParameterType)
            RaiseEvent OnParameterChanged()
        End If
        Me.Close()
    End Sub

    Private Sub frmInsightReportOptions_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Activated
        If mblnProcessingAlready Then Exit Sub
        mblnProcessingAlready = True

        ' Repaints the form before the wait-cursor work below starts.
        Me.Refresh()
        Call DisplayReportItemParameterInfo(moInsightReportObject)
        ' ReportsText is filled only when a report object is present, and
        ' InitializeParameterObjectItemControls dereferences that object, so an empty label skips
        ' the load.
        If Not String.IsNullOrEmpty(ReportsText.Text) Then
            Call InitializeParameterObjectItemControls(ReportsText.Text)
        End If
    End Sub

    Private Sub frmInsightReportOptions_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Load

        Me.Text = "Options"
        mblnProcessingAlready = False
        mblnLoadedAlready = False

        ' The count control accepts 1 to 32767, the largest value a Short can hold.
        CountValue.Minimum = 1
        CountValue.Maximum = 32767

        ' Both parameter frames stay hidden until Activated selects the one matching the report's
        ' parameter type.
        fraCountParam.Visible = False
        fraDateRangeParam.Visible = False

        ' Cleared so that the check in Activated reflects only what DisplayReportItemParameterInfo
        ' writes.
        ReportsText.Text = ""

    End Sub

    ''' <summary>
    ''' Builds the label from the report name plus ParameterInfo separated by one space; for
    ''' example, a name "Top Items" and info "by Region" give "Top Items by Region". With no report
    ''' object the label is left unchanged.
    ''' </summary>
    Private Sub DisplayReportItemParameterInfo(ByRef oInsightReportObj As Object)
        Dim strParamInstanceName, strQText3, strReportId As String


        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

        If Not IsNothing(oInsightReportObj) Then
            strReportId = oInsightReportObj.ReportID
            strQText3 = oInsightReportObj.ReportName
            strParamInstanceName = oInsightReportObj.ParameterInfo
            If Not String.IsNullOrEmpty(strParamInstanceName) Then
                strQText3 = strQText3 & Space(1) & strParamInstanceName
            End If

            ReportsText.Text = strQText3
        End If

        System.Windows.Forms.Cursor.Current = Cursors.Default


    End Sub

    ''' <summary>
    ''' Drops the report reference when the form closes, so a reopened instance needs the object
    ''' assigned again.
    ''' </summary>
    Private Sub frmInsightReportOptions_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        If Not moInsightReportObject Is Nothing Then
            moInsightReportObject = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Stored values are read into the controls first, and the matching frame is shown afterwards.
    ''' </summary>
    Private Sub InitializeParameterObjectItemControls(ByRef pstrInputText As String)

        Call ReadReportItemParameters(ReportParametersDatabaseName, moInsightReportObject.ReportID, CurrentDomainName, moInsightReportObject.ReportItemParameterType)

        ' Read Report Item parameters from File and Put values to parameter controls
        Call ConfigDisplayForInsightReportParameters(moInsightReportObject.ReportItemParameterType)

    End Sub

    ''' <summary>
    ''' LockWindowUpdate suspends redraw while the frames are toggled and is released by passing 0.
    ''' Type 1 shows the date range and type 2 the count; any other type leaves both frames hidden.
    ''' </summary>
    Private Sub ConfigDisplayForInsightReportParameters(ByVal iParamType As Short)

        ' This subroutine allows selecting parameter items
        ' for the report instance by setting its Report item parameter type.
        ' If it needs paraneters, then will display the parameters according to its type.
        ' If none parameters needs to be specified for the report item, then parameter items frame
        ' will be invisiable

        Call ReportConstants.LockWindowUpdate(Me.Handle.ToInt32)
        ' hide all options first
        fraCountParam.Visible = False
        fraDateRangeParam.Visible = False

        Select Case iParamType
            Case 1
                fraDateRangeParam.Visible = True
                fraDateRangeParam.BringToFront()
            Case 2
                fraCountParam.Visible = True
                fraCountParam.BringToFront()
        End Select

        Call ReportConstants.LockWindowUpdate(0)
    End Sub

    Private Sub PutReportItemParameterValuesToControls(ByVal strReportParameterId As String, _
    ByVal pstrReportId As String, ByVal pstrDomainName As String, _
    ByVal piParamType As Short)

        ' ParameterName and ParameterType are parallel arrays, so one index selects a name and its
        ' type.
        Dim oParamTypeObj As Object, oParamValueObj As Object
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        ' Without a parameter database name nothing is stored, although the wait cursor is still
        ' set and reset.
        If Not String.IsNullOrEmpty(strReportParameterId) Then
            oParamTypeObj = moInsightReportObject.ParameterName
            oParamValueObj = moInsightReportObject.ParameterType

            Select Case piParamType
                Case 1
                    PutDateRangeParam(strReportParameterId, pstrReportId, _
                    pstrDomainName, oParamTypeObj, oParamValueObj)
                Case 2
                    PutCountParam(strReportParameterId, pstrReportId, _
                    pstrDomainName, oParamTypeObj, oParamValueObj)
                Case Else
            End Select

            If Not IsNothing(oParamTypeObj) Then oParamTypeObj = Nothing
            If Not IsNothing(oParamValueObj) Then oParamValueObj = Nothing

        End If

        System.Windows.Forms.Cursor.Current = Cursors.Default

    End Sub

    ''' <summary>
    ''' Walks the name array from index 0 to its upper bound and stores one row per name, so the
    ''' type array must have at least as many entries. For example, names ("From", "To") store two
    ''' rows, indices 0 and 1.
    ''' </summary>
    Private Sub PutDateRangeParam(ByRef strReportParameterId As String, ByRef pstrReportId As String, _
    ByRef pstrDomainName As String, _
                              ByRef pParameterNameObj As Object, ByRef pParameterValueObj As Object)

        Dim iParmCount, iParmIndex As Short
        Dim pDateRangeValue As System.DateTime
        Dim strAddValue As Object = Nothing
        iParmCount = 0

        If Not IsNothing(pParameterNameObj) And Not IsNothing(pParameterValueObj) Then
            For iParmIndex = iParmCount To CShort(UBound(pParameterNameObj))
                Select Case pParameterNameObj(iParmIndex)
                    Case "From"
                        ' From is saved as the date part only, while To passes the picker's full
                        ' value to the conversion.
                        pDateRangeValue = FromDate.Value
                        strAddValue = ReportFunctions.ConvertDateToANSIDateString(pDateRangeValue.Date, False)
                    Case "To"
                        strAddValue = ReportFunctions.ConvertDateToANSIDateString(ToDate.Value, False)
                End Select

                ' This call runs for every index; a name other than From or To is stored with
                ' whatever strAddValue last held, which is Nothing if no earlier name matched.
                ReportFunctions.StoreInsightReportItemParamValueInDB(strReportParameterId, pstrReportId, pstrDomainName, pParameterNameObj(iParmIndex), pParameterValueObj(iParmIndex), strAddValue)

            Next iParmIndex

        End If
    End Sub

    ''' <summary>
    ''' Same walk as PutDateRangeParam, with only the parameter named "N" taking the count control's
    ''' value.
    ''' </summary>
    Private Sub PutCountParam(ByRef strReportParameterId As String, ByRef pstrReportId As String, _
    ByRef pstrDomainName As String, _
                              ByRef pParameterNameObj As Object, ByRef pParameterValueObj As Object)

        Dim iParmCount, iParmIndex As Short
        Dim strAddValue As Object = Nothing
        iParmCount = 0

        If Not IsNothing(pParameterNameObj) And Not IsNothing(pParameterValueObj) Then
            For iParmIndex = iParmCount To CShort(UBound(pParameterNameObj))
                If pParameterNameObj(iParmIndex) = "N" Then
                    ' NumericUpDown.Value is a Decimal; the control's 1 to 32767 range always fits
                    ' in an Int32.
                    strAddValue = Convert.ToInt32(CountValue.Value)
                End If

                ReportFunctions.StoreInsightReportItemParamValueInDB(strReportParameterId, pstrReportId, pstrDomainName, pParameterNameObj(iParmIndex), pParameterValueObj(iParmIndex), strAddValue)

            Next iParmIndex

        End If
    End Sub

    ''' <summary>
    ''' Only parameter names are needed for reading, because the stored type comes back through
    ''' iParamDataType.
    ''' </summary>
    Private Sub ReadReportItemParameters(ByVal pstrDBName As String, ByVal pstrReportId As String, ByVal pstrDomain As String, ByVal piParamType As Short)

        Dim oParameterTypeObj As Object


        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

        If Not String.IsNullOrEmpty((pstrDBName)) Then
            oParameterTypeObj = moInsightReportObject.ParameterName
            Select Case piParamType
                Case 1
                    Call ReadDateRangeParam(pstrDBName, pstrReportId, pstrDomain, oParameterTypeObj)
                Case 2
                    Call ReadCountParam(pstrDBName, pstrReportId, pstrDomain, oParameterTypeObj)
            End Select

            If Not IsNothing(oParameterTypeObj) Then oParameterTypeObj = Nothing

        End If
        System.Windows.Forms.Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' Each found value is written to both the picker and its Tag, so the OK handler sees no change
    ''' until the user edits it. If the database returns Nothing, the picker keeps its current value
    ''' and its Tag is not set.
    ''' </summary>
    Private Sub ReadDateRangeParam(ByRef strDBName As String, ByRef strReportId As String, ByRef strDomain As String, ByRef pParameterNameObj As Object)
        Dim iParmCount, iParmIndex As Short
        Dim iParamDataType As Short
        Dim strAddValue As Object = Nothing
        iParmCount = 0

        If Not IsNothing(pParameterNameObj) Then
            For iParmIndex = iParmCount To CShort(UBound(pParameterNameObj))
                Select Case pParameterNameObj(iParmIndex)
                    Case "From"
                        Call ReportFunctions.GetInsightReportItemParamValueFromDB(strDBName, strReportId, strDomain, "From", iParamDataType, strAddValue)
                        If Not IsNothing(strAddValue) Then
                            Dim oDtm As DateTime
                            oDtm = ReportFunctions.ConvertANSIDateStringToDate(CStr(strAddValue), False)
                            FromDate.Value = oDtm
                            FromDate.Tag = oDtm
                        End If
                    Case "To"
                        Call ReportFunctions.GetInsightReportItemParamValueFromDB(strDBName, strReportId, strDomain, "To", iParamDataType, strAddValue)
                        If Not IsNothing(strAddValue) Then
                            Dim oDtm As DateTime
                            oDtm = ReportFunctions.ConvertANSIDateStringToDate(CStr(strAddValue), False)
                            ToDate.Value = oDtm
                            ToDate.Tag = oDtm
                        End If
                End Select
            Next iParmIndex

        End If

    End Sub


    ''' <summary>
    ''' Loads only the "N" entry; its raw stored value goes into Tag, and a Decimal conversion of it
    ''' goes into the control.
    ''' </summary>
    Private Sub ReadCountParam(ByRef strDBName As String, ByRef strReportId As String, ByRef strDomain As String, ByRef pParameterNameObj As Object)
        Dim iParmCount, iParmIndex As Short
        Dim iParamDataType As Short
        Dim strAddValue As Object = Nothing
        iParmCount = 0

        If Not IsNothing(pParameterNameObj) Then
            For iParmIndex = iParmCount To CShort(UBound(pParameterNameObj))
                If pParameterNameObj(iParmIndex) = "N" Then
                    Call ReportFunctions.GetInsightReportItemParamValueFromDB(strDBName, strReportId, strDomain, "N", iParamDataType, strAddValue)
                    If Not IsNothing(strAddValue) Then
                        ' NumericUpDown throws when assigned a value outside its Minimum and
                        ' Maximum, so a stored count must lie between 1 and 32767.
                        CountValue.Value = CDec(strAddValue)
                        CountValue.Tag = strAddValue
                    End If
                End If
            Next iParmIndex
        End If

    End Sub

    ''' <summary>
    ''' The result is assigned only when a difference is found, so an unchanged type 1 or 2 returns
    ''' the default False. For example, a count loaded as 10 and changed to 12 returns True, and the
    ''' caller then saves.
    ''' </summary>
    Private Function CheckInputValueChanged(ByVal iTemplateReportItemParmType As Short) As Boolean

        ' Checks to see whether the Parameter type of the selected report is date range or count value
        ' For parameter type date range, we will only look for the changes in date range fields
        ' if there is any changes in either from value or to value, then return true
        ' For parameter type count value, we will only check if the count value is changed or not.
        ' as in insight reports, there is no comparing two date value or count values against each other.

        ' now check to see if any changes are made
        Select Case iTemplateReportItemParmType

            Case 1
                ' A difference in either date is enough to count as a change, so both dates are
                ' then written back together.
                If (FromDate.Value <> FromDate.Tag) _
                Or (ToDate.Value <> ToDate.Tag) Then
                    CheckInputValueChanged = True
                End If

            Case 2
                If (CountValue.Value <> CountValue.Tag) Then
                    CheckInputValueChanged = True
                End If

            Case Else
                CheckInputValueChanged = False

        End Select

    End Function

End Class
End Namespace
