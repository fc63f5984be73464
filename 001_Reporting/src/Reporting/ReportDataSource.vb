Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Namespace Reporting
Friend Class ReportProgressController
    ' A form to show progress of database operation
    Private mstrCallBackProcedureName As String 'To store the Application callbak sub
    Private mblnDialogShown As Boolean 'shows or hides the progress
    Public Event onReportCollectionCanceled As ReportCollectionCanceledHandler 'Event called when cancel is clicked
    'Object of the progress form
    Private WithEvents objProgressDlg As frmFindProgressDialog
    Private mblnShowCancel As Boolean 'To show or hide cancel button
    Private mblnCancelButtonEnabled As Boolean 'To enable or disable the cancel button
    Private mblnCancelButtonVisible As Boolean
    Private mobjDataCollector As ReportSearcher
    Private mobjPermissionDataCollector As ReportGridLoader
    Private mstrDialogCaption As String 'Initialize Caption to blanck 
    Private mblnCurrentProgressLabelVisible As Boolean 'Added on 8 aug 2010

    Private mshtDialogHeight As Short
    'To set the height of the dialog, default height is 0
    Private mshtDialogWidth As Short
    'To set the width of the dialog, default width is 0

    Public Delegate Sub ReportCollectionCanceledHandler()

    Public Property CurrentProgressLabelVisible() As Boolean
        Get
            Return mblnCurrentProgressLabelVisible
        End Get
        Set(ByVal Value As Boolean)
            mblnCurrentProgressLabelVisible = Value
        End Set
    End Property
    Public Property DialogWidth() As Short
        Get
            Return mshtDialogWidth
        End Get
        Set(ByVal Value As Short)
            mshtDialogWidth = Value
        End Set
    End Property

    Public Property DialogHeight() As Short
        Get
            Return mshtDialogHeight
        End Get
        Set(ByVal Value As Short)
            mshtDialogHeight = Value
        End Set
    End Property


    Public Property DialogCaption() As String
        Get
            Return mstrDialogCaption
        End Get
        Set(ByVal Value As String)
            mstrDialogCaption = Value
        End Set
    End Property

    ' Object of the progress form
    Public Property ProgressDialog() As Object
        Get
            ProgressDialog = objProgressDlg
        End Get
        Set(ByVal Value As Object)
            objProgressDlg = Value
        End Set
    End Property
    Public Property DataCollectorObject() As ReportSearcher
        Get
            DataCollectorObject = mobjDataCollector
        End Get
        Set(ByVal Value As ReportSearcher)
            mobjDataCollector = Value
        End Set
    End Property
    Public Property DataCollectorObjectForPermissionReports() As ReportGridLoader
        Get
            DataCollectorObjectForPermissionReports = mobjPermissionDataCollector
        End Get
        Set(ByVal Value As ReportGridLoader)
            mobjPermissionDataCollector = Value
        End Set
    End Property

    Public Property CancelButtonEnabled() As Boolean
        Get
            CancelButtonEnabled = mblnCancelButtonEnabled
        End Get
        Set(ByVal Value As Boolean)
            mblnCancelButtonEnabled = Value
        End Set
    End Property
    Public Property CancelButtonVisible() As Boolean
        Get
            CancelButtonVisible = mblnCancelButtonVisible
        End Get
        Set(ByVal Value As Boolean)
            mblnCancelButtonVisible = Value
        End Set
    End Property


    Public Property CallBackProcedureName() As String
        Get
            CallBackProcedureName = mstrCallBackProcedureName
        End Get
        Set(ByVal Value As String)
            mstrCallBackProcedureName = Value
        End Set
    End Property

    Public Sub ShowDialog()

        Dim intStatus As Integer

        'Check / Modified to release the objProgressDlg object
        If Not (Me.objProgressDlg Is Nothing) Then
            intStatus = 0
            If Not (Me.mobjDataCollector Is Nothing) Then intStatus = 1
            If Not (Me.mobjPermissionDataCollector Is Nothing) Then intStatus = 1
            If intStatus <> 0 Then
                mblnDialogShown = True
                'Set the ProgressInfo property
                Me.objProgressDlg.gProcessingInfo = Me
                'Set the dialog caption.
                If Not IsNothing(Me.mstrDialogCaption) Then
                    Me.objProgressDlg.Text = Me.mstrDialogCaption
                End If

                'Set the dialog Width.
                If Me.mshtDialogWidth > 0 Then
                    Me.objProgressDlg.Width = mshtDialogWidth
                End If

                'Set the dialog Height.
                If Me.mshtDialogHeight > 0 Then
                    Me.objProgressDlg.Height = mshtDialogHeight
                End If

                'Display the dialog
                Me.objProgressDlg.ShowDialog()
                System.Windows.Forms.Application.DoEvents()
            Else
                'Not set the DataCollectorObject property
                MsgBox("DataCollectorObject property not set.")
            End If
        End If
    End Sub

    'Close the dialog/form
    Public Sub CloseDialog()
        'Modified to release the objProgressDlg object
        If Not (Me.objProgressDlg Is Nothing) Then
            If mblnDialogShown Then
                mblnDialogShown = False
                Me.objProgressDlg.Close()
            End If
        End If
    End Sub

    Public Sub New()
        mblnDialogShown = False
        mblnCancelButtonEnabled = True
        mblnCancelButtonVisible = True
        mstrDialogCaption = String.Empty
        mshtDialogHeight = 0
        mshtDialogWidth = 0
    End Sub

    'Cancel button clicked event in the Progress dialog
    Private Sub objProgressDlg_OnCancelClicked() Handles objProgressDlg.OnCancelClicked
        If Not (Me.objProgressDlg Is Nothing) Then
            RaiseEvent onReportCollectionCanceled()
        End If
    End Sub

    'Shows the description about the current report getting processed
    Public Sub SetReportDescription(ByVal strDescription As String)
        'Modified to release the objProgressDlg object
        If Not (Me.objProgressDlg Is Nothing) Then
            'Only while the dialog is shown
            If mblnDialogShown Then
                objProgressDlg.lblOverallProcessDescription.Text = strDescription
                objProgressDlg.lblOverallProcessDescription.Refresh()
            End If
        End If
    End Sub

    'Shows the description about the sub report getting processed
    Public Sub SetReportItemDescription(ByVal strDescription As String)
        'Modified to release the objProgressDlg object
        If Not (Me.objProgressDlg Is Nothing) Then
            'Only while the dialog is shown
            If mblnDialogShown Then
                objProgressDlg.lblCurrentProcessDescription.Text = strDescription
                objProgressDlg.lblCurrentProcessDescription.Refresh()
            End If
        End If
    End Sub

    'To enable or disable the Cancel Button
    Public Sub EnableCancelButton(ByVal blnEnable As Boolean)
        'Modified to release the objProgressDlg object
        If Not (Me.objProgressDlg Is Nothing) Then
            'Only while the dialog is shown
            If mblnDialogShown Then
                mblnCancelButtonEnabled = blnEnable
                objProgressDlg.cmdCancel.Enabled = blnEnable
            End If
        End If
    End Sub

    'To show or hide the cancel button
    Public Sub ShowCancelButton(ByVal blnShow As Boolean)
        'Modified to release the objProgressDlg object
        If Not (Me.objProgressDlg Is Nothing) Then
            'Only while the dialog is shown
            If mblnDialogShown Then
                mblnCancelButtonVisible = blnShow
                objProgressDlg.cmdCancel.Visible = blnShow
            End If
        End If
    End Sub


End Class
Friend Class ReportDataSource
    Private Const SELECT_ITEM_TEXT As String = "--Select--"

    Private Const FIELD_TYPE_ANY As Short = 0
    Private Const FIELD_TYPE_NONE As Short = -1

    Private mstrReportDatabaseName As String
    Private mstrReportTableName As String

    Private mstrReportSQLQuery As String
    Public Property ReportDatabaseName() As String
        Get
            ReportDatabaseName = mstrReportDatabaseName
        End Get
        Set(ByVal Value As String)
            mstrReportDatabaseName = Value
        End Set
    End Property

    Public Property ReportSQLQuery() As String
        Get
            ReportSQLQuery = mstrReportSQLQuery
        End Get
        Set(ByVal Value As String)
            mstrReportSQLQuery = Value
        End Set
    End Property

    Public Property ReportTableName() As String
        Get
            ReportTableName = mstrReportTableName
        End Get
        Set(ByVal Value As String)
            mstrReportTableName = Value
        End Set
    End Property

    Private Function IsReportTableDefined() As Boolean
        Dim blnReportTableIsDefined As Boolean
        blnReportTableIsDefined = False

        If Len(VB.Trim(mstrReportDatabaseName)) = 0 Then Exit Function
        If Len(VB.Trim(mstrReportTableName)) = 0 Then Exit Function
        If Len(Dir(mstrReportDatabaseName, FileAttribute.ReadOnly Or FileAttribute.Hidden Or FileAttribute.System)) = 0 Then Exit Function
        blnReportTableIsDefined = True
        IsReportTableDefined = blnReportTableIsDefined
    End Function

    Function LoadFieldsToCombo(ByRef objCombo As ComboBox, Optional ByRef strCommaSeparatedFieldsList As String = "") As Boolean
        Dim strSql As String
        Dim i As Short
        Dim objCon As Object = Nothing
        Dim objReport As Object = Nothing
        Dim fields As Object
        Dim blnRetVal As Boolean
        Dim blnStatus As Boolean

        Dim iListIndex As Short

        blnRetVal = False

        If Not (IsReportTableDefined()) Then Exit Function

        If Len(VB.Trim(strCommaSeparatedFieldsList)) = 0 Then
            strSql = "Select * from " & mstrReportTableName
        Else
            strSql = "Select " & strCommaSeparatedFieldsList & " from " & mstrReportTableName
        End If

        If Not (String.IsNullOrEmpty(mstrReportSQLQuery)) Then
            strSql = mstrReportSQLQuery
        End If

        blnStatus = ReportFunctions.OpenConnection(objCon, mstrReportDatabaseName)
        If blnStatus Then
            blnStatus = ReportFunctions.OpenRecordSet(objReport, strSql, objCon, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockReadOnly, ReportConstants.CursorLocation.adUseServer, True)
            If blnStatus Then
                fields = objReport.fields

                objCombo.Items.Clear()
                'UPGRADE_WARNING: Lower bound of collection fields has changed from 1 to 0. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="0F1C9BE1-1104-4ABD-9EFE-A1D2B9C1735F"'
                objCombo.Items.Add(New VB6.ListBoxItem("Any Field", 0))
                For i = 0 To fields.Count - 1
                    iListIndex = -1
                    iListIndex = objCombo.Items.Add("[" & fields(i).Name & "]")
                    Call VB6.SetItemData(objCombo, iListIndex, fields(i).Type)
                Next i

                ReportFunctions.CloseRecordset(objReport, True)

            End If

            Call ReportFunctions.CloseConnection(objCon)
        End If
        fields = Nothing
        blnRetVal = blnStatus
        If Not (objReport Is Nothing) Then
            Call ReportFunctions.CloseConnection(objReport)
        End If
        If Not (objCon Is Nothing) Then
            Call ReportFunctions.CloseConnection(objCon)
        End If
        LoadFieldsToCombo = blnRetVal
    End Function

    Function LoadFilterOperatorsToCombo(ByRef objCombo As ComboBox, ByRef iFieldType As Short) As Boolean
        Dim blnRetVal As Boolean

        objCombo.Items.Clear()
        blnRetVal = False

        If iFieldType = -1 Then Exit Function
        If Not (IsReportTableDefined()) Then Exit Function

        Select Case iFieldType
            Case 0
                objCombo.Items.Add("=")

            Case 130, 200 To 203
                objCombo.Items.Add("=")
                objCombo.Items.Add("<>")

            Case 11
                'Content for the YES/No field should be shown as 
                'Y and N. Therefore this change is equivalent of the 
                'change that we have done earlier for the YES/NO field
                'in the report.
                objCombo.Items.Add("=")
                objCombo.Items.Add("<>")

            Case 7
                'Added on Jan 6 2005
                objCombo.Items.Add("=")
                objCombo.Items.Add("<>")
                objCombo.Items.Add(">")
                objCombo.Items.Add(">=")
                objCombo.Items.Add("<")
                objCombo.Items.Add("<=")
            Case 3, 4, 5
                'Set the filter criteria for the Numeric Field
                objCombo.Items.Add("=")
                objCombo.Items.Add("<>")
                objCombo.Items.Add(">")
                objCombo.Items.Add(">=")
                objCombo.Items.Add("<")
                objCombo.Items.Add("<=")
            Case Else
                objCombo.Items.Add("=")
                objCombo.Items.Add("<>")

        End Select
        blnRetVal = True
        LoadFilterOperatorsToCombo = blnRetVal

    End Function


    Private Function BuildSingleCriteria(ByVal strFieldName As String, ByVal iFieldType As Short, ByVal strOperator As String, ByVal strExpression As String) As String
        Dim strLeftSide As String
        'Expression ti check
        Dim strCriteria As String
        Dim dtmDateTimeToPassToFunction As Date
        Dim strDateTimeString As String

        strCriteria = String.Empty
        BuildSingleCriteria = String.Empty

        If Len(VB.Trim(strExpression)) = 0 Then Exit Function
        If iFieldType = -1 Then Exit Function

        Select Case iFieldType
            'this case will select all records
            'that fit this expression.
            Case 130, 200 To 203
                Select Case strOperator

                    Case "like", "not like"
                        strLeftSide = Replace(strExpression, "*", "%")
                        strLeftSide = Replace(strLeftSide, "?", "_")
                        strCriteria = strFieldName & Space(1) & strOperator & ReportFunctions.Quotes(strLeftSide)
                    Case "starts with"
                        strLeftSide = strExpression & "%"
                        strCriteria = strFieldName & " like " & ReportFunctions.Quotes(strLeftSide)
                    Case "does not start with"
                        strLeftSide = strExpression & "%"
                        strCriteria = strFieldName & " not like " & ReportFunctions.Quotes(strLeftSide)
                    Case "ends with"
                        strCriteria = strFieldName & " like " & ReportFunctions.Quotes("%" & strExpression)
                    Case "does not end with"
                        strCriteria = strFieldName & " not like " & ReportFunctions.Quotes("%" & strExpression)
                    Case Else
                        strCriteria = strFieldName & Space(1) & strOperator & ReportFunctions.Quotes(strExpression)
                End Select


            'Added on Jan 6, 2005
            'Handling of Boolean Field
            Case 11
                If IsNumeric(strExpression) Then
                    strCriteria = strFieldName & Space(1) & strOperator & Space(1) & strExpression
                Else
                    Select Case UCase(VB.Trim(strExpression))
                        Case "TRUE", "FALSE", "YES", "NO", "ON", "OFF"
                            strCriteria = strFieldName & Space(1) & strOperator & Space(1) & VB.Trim(strExpression)
                    End Select
                End If

            Case 7
                Select Case strOperator

                    Case "like", "not like"
                        strLeftSide = Replace(strExpression, "*", "%")

                        strCriteria = strFieldName & Space(1) & strOperator & ReportFunctions.Quotes(strLeftSide)

                    Case Else

                        If IsDate(strExpression) Then
                            dtmDateTimeToPassToFunction = CDate(strExpression)
                            strDateTimeString = BuildDateCriteria(strFieldName, strOperator, dtmDateTimeToPassToFunction)
                            strCriteria = strDateTimeString
                        End If
                End Select


            'Numeric Filtering as on 07 Jan 2006
            Case 3, 4, 5
                Select Case strOperator

                    Case "like", "not like"
                        strLeftSide = Replace(strExpression, "*", "%")

                        strCriteria = strFieldName & Space(1) & strOperator & ReportFunctions.Quotes(strLeftSide)

                    Case Else
                        If IsNumeric(strExpression) Then
                            strCriteria = strFieldName & Space(1) & strOperator & Space(1) & strExpression
                        End If


                End Select


        End Select

        BuildSingleCriteria = strCriteria

    End Function
    Private Function BuildDateCriteria(ByVal strFieldName As String, ByVal strOperator As String, ByVal dtmDateTimeToPassToFunction As Date) As String

        Dim strDateTime As String
        Dim strDateTimeString As String
        Dim strReturnDateString As String
        strDateTimeString = String.Empty
        strReturnDateString = String.Empty
        strDateTime = "format(" & strFieldName & ", 'yyyymmddhhMM') " & strOperator & Space(1)
        strDateTimeString = ReportFunctions.ConvertDateToANSIDateString(dtmDateTimeToPassToFunction, True)
        strDateTime = strDateTime & ReportFunctions.Quotes(strDateTimeString)
        BuildDateCriteria = strDateTime
    End Function
    '********************************************************************************************
    'Function	    :	GetFilterCriteria
    'Inputs	        : 	strFieldName As String
    '                   iFieldType As Short
    '                   strOperator As String
    '                   strSearchCondition As String
    'Output	        : 	String
    'Changes	    :	Code added to handle the comparison operator with Boolean values
    '                   Code modified to handle the YES/No values as on 09 Apr 2008
    '********************************************************************************************
    Function GetFilterCriteria(ByVal strFieldName As String, ByVal iFieldType As Short, ByVal strOperator As String, ByVal strSearchCondition As String, Optional ByRef objFieldsComboBox As Object = Nothing) As String
        Dim blnAnyField As Boolean
        Dim strFilterCriteria As String
        Dim i As Short
        Dim strSingleCondition As String

        strFilterCriteria = String.Empty
        GetFilterCriteria = String.Empty

        If Len(VB.Trim(strSearchCondition)) = 0 Then Exit Function
        If iFieldType = -1 Then Exit Function

        Select Case iFieldType
            'this case will select all records
            'that fit this expression.
            Case 0
                If objFieldsComboBox Is Nothing Then Exit Function

                If InStr(strSearchCondition, "*") <> 0 Or InStr(strSearchCondition, "?") <> 0 Then
                    'if one of them, the * or ?, is there in the expression clause, 
                    'then we will do a WILDCARD search
                    blnAnyField = True
                    If strOperator = "=" Then
                        strOperator = "like"
                    ElseIf strOperator = "<>" Then
                        strOperator = "not like"
                    End If

                End If


                For i = 0 To objFieldsComboBox.Items.Count - 1
                    'Apply the Filter condition only if the Field is Valid
                    If Not VB6.GetItemData(objFieldsComboBox, i) = FIELD_TYPE_ANY Then
                        strSingleCondition = BuildSingleCriteria(objFieldsComboBox.Items.Item(i).ToString(), VB6.GetItemData(objFieldsComboBox, i), strOperator, strSearchCondition)
                        If Not (Len(VB.Trim(strSingleCondition)) = 0) Then
                            strFilterCriteria = strFilterCriteria & IIf(String.IsNullOrEmpty(strFilterCriteria), strSingleCondition, " OR " & strSingleCondition)
                        End If
                    End If
                Next i

            'Changes added to handle the comparison operator with boolean values


            Case 130, 200 To 203

                Select Case strOperator
                    Case "="


                        If InStr(strSearchCondition, "*") <> 0 Or InStr(strSearchCondition, "?") <> 0 Then
                            'if one of them, the * or ?, is there in the expression clause, 
                            'then we will do a WILDCARD search


                            strOperator = "like"

                            strFilterCriteria = BuildSingleCriteria(strFieldName, iFieldType, strOperator, strSearchCondition)
                        Else
                            strFilterCriteria = BuildSingleCriteria(strFieldName, iFieldType, strOperator, strSearchCondition)

                        End If

                    Case "<>"
                        If InStr(strSearchCondition, "*") <> 0 Or InStr(strSearchCondition, "?") <> 0 Then
                            'if one of them, the * or ?, is there in the expression clause, 
                            'then we will do a WILDCARD search
                            strOperator = "not like"
                            strFilterCriteria = BuildSingleCriteria(strFieldName, iFieldType, strOperator, strSearchCondition)
                        Else
                            strFilterCriteria = BuildSingleCriteria(strFieldName, iFieldType, strOperator, strSearchCondition)

                        End If
                    Case Else

                        strFilterCriteria = strFieldName & Space(1) & strOperator & ReportFunctions.Quotes(strSearchCondition)

                End Select
            Case Else
                strFilterCriteria = BuildSingleCriteria(strFieldName, iFieldType, strOperator, strSearchCondition)

        End Select

        GetFilterCriteria = strFilterCriteria

    End Function

End Class
End Namespace
