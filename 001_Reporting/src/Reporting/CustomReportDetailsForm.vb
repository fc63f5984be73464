' Shows, in a two-column list view, the contents of a saved report chosen by the caller: either
' the fields of a custom report with the tab each came from, or the stored settings of a power
' search report. The caller sets ReportType, the report name, the description and the database
' name through write-only properties before the form is shown. Form_Load then picks the title,
' banner and columns from ReportType, and the first Activated event fills the list from the
' database. A report type of 9 selects the power search path throughout; any other value takes the
' custom report path.
Option Strict Off
Option Explicit On
Imports EVRENOManager60.Support
Imports EVRENOManager60.Support.Common
Imports Microsoft.VisualBasic.Compatibility.VB6
Namespace Reporting
Friend Class CustomReportDetailsForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Banner text for the custom report view; Form_Load shows it whenever the report type is not
    ''' 9.
    ''' </summary>
    Private Const CustomReportBanner As String = "This Window shows the list of fields defined for the custom report with the corresponding Source Object Report from which the fields were selected. The Source Object Report means the Tab View pertaining to each object in the Object Reports Window."
    Private PowerSearchBanner As String = "This dialog shows the list of report settings and their values defined for the selected Power Search report. Multiple values are separated by comma."
    Private csReportName As String
    Private csReportDescription As String
    ''' <summary>
    ''' Guards the Activated handler so the list is filled only on the first activation, not each
    ''' time the form regains focus; Form_Load resets it to False.
    ''' </summary>
    Private IsFormLoaded As Boolean
    ''' <summary>
    ''' Table name passed to AttributeInfo when the attribute fields of a custom report are read, so
    ''' the caller must assign it before the form first activates.
    ''' </summary>
    Public _DynamicAttributeTableName As String
    ''' <summary>
    ''' Read in both Form_Load and SetListViewStructure, so it must be set before the form loads; 9
    ''' means power search, anything else custom report.
    ''' </summary>
    Private m_ReportType As Short
    ''' <summary>
    ''' Names the database that holds tblPowerSearchMain; only the power search path uses it, while
    ''' the custom report path opens EVRENOCustom.src.
    ''' </summary>
    Private m_CustomDBName As String
    'WritableProperty

    Public WriteOnly Property ReportType() As Short
        Set(ByVal value As Short)
            m_ReportType = value
        End Set
    End Property

    'WritableProperty

    Public WriteOnly Property CustomDBName() As String
        Set(ByVal Value As String)
            m_CustomDBName = Value
        End Set
    End Property

    'WritableProperty

    Public WriteOnly Property CustomReportName() As String
        Set(ByVal Value As String)
            csReportName = Value
        End Set
    End Property

    'WritableProperty

    Public WriteOnly Property CustomReportDescription() As String
        Set(ByVal Value As String)
            csReportDescription = Value
        End Set
    End Property

    Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub

    Private Sub frmCustomReportDetails_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Activated
        ' Any error while filling the list is logged, and the handler then exits without
        ' rethrowing.
        On Error GoTo ErrorHandler
        If Not IsFormLoaded Then
            IsFormLoaded = True

            txtReporName.Text = csReportName

            ' An empty or missing description leaves the box's existing text untouched.
            If Not String.IsNullOrEmpty(csReportDescription) Then
                txtDescription.Text = csReportDescription
            End If

            ' The Short is cast to ReportTypeEnum only to match the loader's signature; the branch
            ' itself tests the raw number.
            If m_ReportType = 9 Then
                LoadPowerSearchReportDetails(csReportName, CType(m_ReportType, ReportTypeEnum))
            Else
                LoadCustomReportDetails(csReportName)
            End If
        End If
' Normal exit point; after logging, the error path resumes here so the sub ends without raising.
ErroHandler:
        Exit Sub
ErrorHandler:
        StartupHelpers.WriteToLog(Err.Number, Err.Description, "frmCustomReportDetails", "Form_Activate", "")
        Resume ErroHandler
    End Sub

    Private Sub Form_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        IsFormLoaded = False
        If m_ReportType <> 9 Then
            Me.Text = "Custom Report Details"
            lblBanner.Text = CustomReportBanner
        Else
            Me.Text = "Power Search Report Details"
            lblBanner.Text = PowerSearchBanner
        End If
        ' Columns are built at load time so they exist before activation adds any rows.
        SetListViewStructure()
    End Sub

    ' Lists the settings of a saved power search, one row per stored setting, from the table of
    ' saved power searches in m_CustomDBName.
    Private Sub LoadPowerSearchReportDetails(ByVal PowerSearchName As String, ByVal ReportType As ReportTypeEnum)
        Dim Conn As Object = Nothing
        Dim oCmd As Object
        Dim resultSet As Object
        Dim lstViewItem As System.Windows.Forms.ListViewItem

        ' Clearing first means a missing name leaves an empty list rather than rows from an
        ' earlier load.
        lvwCustomReportFields.Items.Clear()
        If String.IsNullOrEmpty(PowerSearchName) Then Exit Sub
        Try
            If ReportFunctions.OpenConnection(Conn, CurrentPath(m_CustomDBName)) Then
                oCmd = CreateObject("ADODB.Command")
                oCmd.ActiveConnection = Conn
                oCmd.CommandText = "SELECT * FROM [tblPowerSearchMain] WHERE [Power Search Name] = ?"
                ' The name is passed as a command parameter rather than being joined into the SQL
                ' text.
                oCmd.Parameters.Append(oCmd.CreateParameter("p0", 202, 1, 255, PowerSearchName))
                resultSet = oCmd.Execute()
                ' Only the first matching record is read; if several power searches share the
                ' name, the rest are not shown.
                If Not resultSet.EOF Then
                    For Each objField As Object In resultSet.Fields
                        ' Every other column becomes one row of setting name and value. For
                        ' example, a record with Power Search Name, Description and Status set to
                        ' Open yields the single row Status | Open, and a null value shows as an
                        ' empty string.
                        If objField.Name <> "Power Search Name" And objField.Name <> "Description" Then
                            lstViewItem = lvwCustomReportFields.Items.Add(objField.Name)
                            lstViewItem.SubItems.Add(CStr(IIf(IsDBNull(objField.Value), String.Empty, objField.Value)))
                        End If
                    Next
                End If
                resultSet.Close()
                ReportFunctions.CloseConnection(Conn)
            End If
        Catch ex As Exception
            StartupHelpers.WriteToLog(Err.Number, ex.Message, "frmCustomReportDetails", "LoadPowerSearchReportDetails", "")
            ' Logs the exception and closes the connection if one was assigned, so a failed query
            ' does not leave it open.
            If Not Conn Is Nothing Then ReportFunctions.CloseConnection(Conn)
        End Try
    End Sub

    Private Sub LoadCustomReportDetails(ByRef CustomReportName As String)
        On Error GoTo ErrorHandler

        Dim resultSet As Object = Nothing
        Dim Conn As Object = Nothing
        Dim lstViewItem As System.Windows.Forms.ListViewItem

        lvwCustomReportFields.Items.Clear()

        If Not String.IsNullOrEmpty(CustomReportName) Then

            Dim DBName As String
            DBName = "EVRENOCustom.src"
            If ReportFunctions.OpenConnection(Conn, CurrentPath(DBName)) Then
                ' Rows come back in SNo order, so the list shows the fields in the sequence they
                ' were defined; each row gives the field name and the tab it was picked from.
                If ReportFunctions.OpenRecordSet(resultSet, "SELECT [Field Name], [Tab Name] FROM [tblCustomReportDetails] " & "WHERE [Custom Report Name] = " & ReportFunctions.Quotes(CustomReportName) & " ORDER BY [SNo]", Conn, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockReadOnly, ReportConstants.CursorLocation.adUseServer, True) Then
                    While Not resultSet.EOF
                        lstViewItem = lvwCustomReportFields.Items.Add(resultSet.Fields("Field Name").Value)
                        lstViewItem.SubItems.Add(resultSet.Fields("Tab Name").Value)
                        resultSet.MoveNext()
                    End While
                    ReportFunctions.CloseRecordset(resultSet, True)
                End If
                ReportFunctions.CloseConnection(Conn)
            End If

            '-----This block of code is to populate the user-defined attribute fields involved in custom report to the list view.----------
            Dim pDict As Dictionary(Of String, AttributeInfo) = Nothing
            Dim kvpValue As KeyValuePair(Of String, AttributeInfo)
            DBName = "EVRENOCustom.src"
            ' Fills pDict with the attribute definitions for this report from the given table; if
            ' pDict stays Nothing, no attribute rows are added.
            AttributeInfo.RetrieveAttributeDataFromDataBase(CurrentPath(DBName), _DynamicAttributeTableName, pDict, CustomReportName)

            If Not (pDict Is Nothing) Then
                For Each kvpValue In pDict
                    lstViewItem = lvwCustomReportFields.Items.Add(kvpValue.Value.CommonName)
                    ' Attribute fields are not tied to a single tab, so their second column reads
                    ' All.
                    lstViewItem.SubItems.Add("All")
                Next kvpValue
            End If
            '-----This is the end of the code block-------------------------------------------------------------------

        End If

' Reached both after normal completion and, through Resume, after an error, so any recordset or
' connection still assigned is released on either path.
CleanUp:
        If Not resultSet Is Nothing Then
            ReportFunctions.CloseRecordset(resultSet, True)
        End If

        If Not Conn Is Nothing Then
            ReportFunctions.CloseConnection(Conn)
        End If
        Exit Sub

ErrorHandler:
        StartupHelpers.WriteToLog(Err.Number, Err.Description, "frmCustomReportDetails", "LoadCustomReportDetails", "")
        Resume CleanUp
    End Sub

    ' the Custom report and AutomationSearch Report are handled here

    Private Sub SetListViewStructure()
        ' Rebuilds the list view as a read-only details grid with full-row selection; the column
        ' titles depend on the report type.
        lvwCustomReportFields.Items.Clear()
        lvwCustomReportFields.Columns.Clear()
        lvwCustomReportFields.View = System.Windows.Forms.View.Details
        lvwCustomReportFields.LabelEdit = False
        lvwCustomReportFields.HideSelection = False
        lvwCustomReportFields.FullRowSelect = True

        If m_ReportType = 9 Then 'Power Search Report
            ' Widths are given in twips and converted for the screen: at 96 DPI, with 1440 twips
            ' per inch, 2750 twips is about 183 pixels and 2150 is about 143.
            lvwCustomReportFields.Columns.Add("", "Settings", CInt(TwipsToPixelsX(2750)))
            lvwCustomReportFields.Columns.Add("", "Value", CInt(TwipsToPixelsX(2150)))
        Else 'Custom report
            lvwCustomReportFields.Columns.Add("", "Field Name", CInt(TwipsToPixelsX(2750)))
            lvwCustomReportFields.Columns.Add("", "Source Object Report", CInt(TwipsToPixelsX(2150)))
        End If
    End Sub
End Class
End Namespace
