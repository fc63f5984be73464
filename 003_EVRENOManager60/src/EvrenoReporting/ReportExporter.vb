' Writes the rows of a grid-like source object to a report file as HTML, CSV, XML or an Access MDB
' table. Callers set the path, name, format and grid properties, then call OpenExport once to
' write the file header or create the table. Export then appends rows, possibly several times for
' one file, each time under the current DomainName. CloseExport writes the footer and resets the
' per-report data flag. Every step rebuilds the same file path from ExportPath, FileName and
' ExportFormat, so those must not change between the three calls.
Imports EVRENOManager60
Imports VB = Microsoft.VisualBasic

Namespace Global.EvrenoReporting
Friend Class ReportExporter
    ''' <summary>
    ''' Passed to WriteToLog as the module name, so logged errors from any method here can be traced
    ''' to this exporter.
    ''' </summary>
    Private Const MODULE_NAME As String = "Exporter"
    Private m_sExportPath As String
    Private m_sFileName As String
    Private m_sExportFormat As String
    Private m_sFileTitle As String
    Private m_sSelectedTab As String
    Private m_sResourceName As String
    Private m_sHostName As String
    Private m_sDomainName As String
    Private m_sReportID As String
    ''' <summary>
    ''' Late-bound grid. Row 0 of TextMatrix holds the column headers and rows 1 to Rows - 1 hold
    ''' data. Rows and Cols must include that header row.
    ''' </summary>
    Private m_oSourceGrid As Object
    ''' <summary>
    ''' Set by Export when any call sees data rows, and cleared only by CloseExport. CloseExport
    ''' uses it to add an error line to CSV and XML files when no call produced data.
    ''' </summary>
    Private m_bHasData As Boolean
    ''' <summary>
    ''' Row cap for Export(False). The export writes at most this many data rows, or fewer when the
    ''' grid has fewer.
    ''' </summary>
    Private Const MAX_TRIAL_ROWS As Short = 10
    ''' <summary>
    ''' CSS class names that OpenHTML defines and ExportAsHTML alternates between rows.
    ''' </summary>
    Private Const ROW_CLASS_EVEN As String = "Tr0"
    Private Const ROW_CLASS_ODD As String = "Tr1"
    Private m_sAppPath As String
    ''' <summary>
    ''' Defaults to True. When False, OpenExport deletes an existing MDB at the target path before
    ''' OpenMDB runs, because OpenMDB refuses to work on a file that already exists.
    ''' </summary>
    Private m_bExportToTimeStampedFolder As Boolean = True
    Private m_sTargetHostName As String
    Private m_eReportType As EVRENOManager60.Support.Common.ReportTypeEnum
    Private m_sAppInstallFolderPath As String

    Public Property AppInstallFolderPath() As String
        Get
            AppInstallFolderPath = m_sAppInstallFolderPath
        End Get
        Set(ByVal Value As String)
            m_sAppInstallFolderPath = Value
        End Set
    End Property
    Public Property TargetHostName() As String
        Get
            TargetHostName = m_sTargetHostName
        End Get
        Set(ByVal Value As String)
            m_sTargetHostName = Value
        End Set
    End Property
    ''' <summary>
    ''' Exposed as Short but stored in the enum field. Only the object-based forest report value
    ''' changes behaviour: it drops the Domain Name column and domain grouping in every format.
    ''' </summary>
    Public Property ReportType() As Short
        Get
            ReportType = m_eReportType
        End Get
        Set(ByVal Value As Short)
            m_eReportType = Value
        End Set
    End Property
    Public WriteOnly Property ExportPath() As String
        Set(ByVal Value As String)
            m_sExportPath = Value
        End Set
    End Property
    Public WriteOnly Property FileName() As String
        Set(ByVal Value As String)
            m_sFileName = Value
        End Set
    End Property
    Public WriteOnly Property ExportFormat() As String
        Set(ByVal Value As String)
            m_sExportFormat = Value
        End Set
    End Property
    Public WriteOnly Property FileTitle() As String
        Set(ByVal Value As String)
            m_sFileTitle = Value
        End Set
    End Property
    Public WriteOnly Property SelectedTab() As String
        Set(ByVal Value As String)
            m_sSelectedTab = Value
        End Set
    End Property
    Public WriteOnly Property ResourceName() As String
        Set(ByVal Value As String)
            m_sResourceName = Value
        End Set
    End Property
    Public WriteOnly Property HostName() As String
        Set(ByVal Value As String)
            m_sHostName = Value
        End Set
    End Property
    Public WriteOnly Property DomainName() As String
        Set(ByVal Value As String)
            m_sDomainName = Value
        End Set
    End Property
    Public WriteOnly Property ReportID() As String
        Set(ByVal Value As String)
            m_sReportID = Value
        End Set
    End Property
    Public WriteOnly Property SourceGrid() As Object
        Set(ByVal Value As Object)
            m_oSourceGrid = Value
        End Set
    End Property
    Public Property AppPath() As String
        Get
            AppPath = m_sAppPath
        End Get
        Set(ByVal Value As String)
            m_sAppPath = Value
            Dim oValue As Object = Value
        End Set
    End Property
    Public Property ExportToTimeStampedFolder() As Boolean
        Get
            ExportToTimeStampedFolder = m_bExportToTimeStampedFolder
        End Get
        Set(ByVal Value As Boolean)
            m_bExportToTimeStampedFolder = Value
        End Set
    End Property

    ''' <summary>
    ''' Creates or overwrites the CSV file. It writes one title line (the quoted tab name, the
    ''' product title and the current time) and a blank line. Then it writes the column header line,
    ''' led by "Domain Name" unless this is a forest report. Print adds no line break, so each field
    ''' carries its own trailing comma and PrintLine ends the line.
    ''' </summary>
    Private Function OpenCSV() As Boolean
        On Error GoTo eR0010
        Dim sFileName As String
        Dim hWndFile As Short
        Dim i As Short
        OpenCSV = True
        sFileName = m_sExportPath & "\" & m_sFileName & "." & m_sExportFormat
        hWndFile = FreeFile
        ' OpenMode.Output truncates any existing file. ExportAsCSV later reopens the file in
        ' Append mode so that rows follow this header.
        FileOpen(hWndFile, sFileName, OpenMode.Output)
        Print(hWndFile, DoubleQuotes(m_sSelectedTab) & ",")
        Print(hWndFile, "Admin Report Kit for Active Directory (EVRENO) v8.5,")
        PrintLine(hWndFile, Now & ",")
        PrintLine(hWndFile, "")
        If m_eReportType <> EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeObjectBasedForestReport Then
            Print(hWndFile, "Domain Name,")
        End If
        For i = 0 To CShort(m_oSourceGrid.Cols - 1)
            Print(hWndFile, m_oSourceGrid.TextMatrix(0, i) & ",")
        Next
        PrintLine(hWndFile, "")
CleanUp:
        ' hWndFile is still 0 if the error came before FreeFile returned, so there is no file to
        ' close in that case.
        If hWndFile Then
            FileClose(hWndFile)
        End If
        Exit Function
eR0010:
        OpenCSV = False
        Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "OpenCSV")
        Resume CleanUp
    End Function

    ''' <summary>
    ''' Creates a new MDB and a table with one TEXT(255) column per grid header, plus Domain Name
    ''' for non-forest reports. It returns True only if the CREATE TABLE ran. If the file already
    ''' exists it returns False without touching it. OpenExport clears the old file first when
    ''' time-stamped folders are off.
    ''' </summary>
    Private Function OpenMDB() As Boolean
        On Error GoTo eR0010
        Dim sCreateQuery As String
        Dim iStatus As Short
        Dim i As Short
        Dim sTableName As String
        Dim sFileName As String
        Dim adoDB As Object = Nothing
        Dim bValue As Boolean = False
        OpenMDB = False
        ''''''''''''''''''''''''''''''''''''''''''''''''''''
        '   Define Database & Table Structure
        ''''''''''''''''''''''''''''''''''''''''''''''''''''
        sFileName = m_sExportPath & "\" & m_sFileName & "." & m_sExportFormat
        ' Dir returns the file name when the file exists, including read-only, hidden or system
        ' files. A non-zero length therefore means the file is already there.
        If Len(Dir(sFileName, FileAttribute.ReadOnly Or FileAttribute.Hidden Or FileAttribute.System)) Then
            Exit Function
        End If
        ''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' Create MDB File
        ''''''''''''''''''''''''''''''''''''''''''''''''''''
        If Not CreateMDB(sFileName) Then
            Exit Function
        End If
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        '   Open Database Connection
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        If Len(Dir(sFileName, FileAttribute.ReadOnly Or FileAttribute.Hidden Or FileAttribute.System)) Then
            sTableName = VB.Replace(m_sSelectedTab, "=", "-") 'Replacing = with - as adodb cant create a table with Uniqueidentifier field as that field contains = in it.
            ' Long tab names are shortened to fit a table name. The name is cut before the first
            ' "(", or else to 60 characters. For example, an 80-character "Users (OU-Sales,...)"
            ' becomes "Users". ExportAsMDB repeats these exact steps, so both methods must stay in
            ' step to reach the same table.
            If Len(Trim(sTableName)) > 64 Then
                iStatus = InStr(sTableName, "(")
                If iStatus Then
                    sTableName = Trim(Mid(sTableName, 1, iStatus - 1))
                Else
                    sTableName = Trim(Mid(sTableName, 1, 60))
                End If
            End If
            ' Removing "]" keeps the name from closing the bracketed identifier early.
            sTableName = VB.Replace(sTableName, "]", "")
            ''''''''''''''''''''''''''''''''''''''''''''''''''''
            '   Create Table
            ''''''''''''''''''''''''''''''''''''''''''''''''''''
            sCreateQuery = "Create Table [" & "tbl" & sTableName & "] ("
            ' Applied while the query holds only the table-name prefix, so dots are removed from
            ' the table name but not from column names. ExportAsMDB removes dots the same way.
            sCreateQuery = VB.Replace(sCreateQuery, ".", "")
            If m_eReportType <> EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeObjectBasedForestReport Then
                sCreateQuery = sCreateQuery & "[Domain Name]"
                sCreateQuery = sCreateQuery & " TEXT(255), "
            End If
            For i = 0 To CShort(m_oSourceGrid.Cols - 1)
                sCreateQuery = sCreateQuery & "[" & m_oSourceGrid.TextMatrix(0, i) & "]"
                sCreateQuery = sCreateQuery & " TEXT(255), "
            Next
            ' Drops the trailing ", " left by the last column. Two columns A and B with a domain
            ' give "Create Table [tblX] ([Domain Name] TEXT(255), [A] TEXT(255), [B] TEXT(255))".
            sCreateQuery = Left(sCreateQuery, Len(sCreateQuery) - 2) & ")"
            adoDB = VB.CreateObject("ADODB.Connection")
            If OpenConnection(adoDB, sFileName) Then
                adoDB.execute(sCreateQuery, , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
                bValue = True
                Call CloseConnection(adoDB)
            End If
        End If
CleanUp:
        ' Runs on both the success path and the error path, so the connection is released however
        ' the method ends.
        Call CloseConnection(adoDB)
        OpenMDB = bValue
        Exit Function
eR0010:
        bValue = False
        Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "OpenMDB")
        Resume CleanUp
    End Function

    ''' <summary>
    ''' Creates or overwrites the XML file. It writes the declaration and the opening EVRENO root
    ''' element, with the report name escaped by SecurityElement.Escape. The root stays open until
    ''' CloseExport appends "&lt;/EVRENO&gt;".
    ''' </summary>
    Private Function OpenXML() As Boolean
        On Error GoTo eR0010
        Dim sFilename As String
        Dim hWndFile As Short
        OpenXML = True
        sFilename = m_sExportPath & "\" & m_sFileName & "." & m_sExportFormat
        hWndFile = FreeFile
        FileOpen(hWndFile, sFilename, OpenMode.Output)
        PrintLine(hWndFile, "<?xml version='1.0'?>")
        PrintLine(hWndFile, "<EVRENO" & " Version=" & Quotes("8.5") & " ReportDate = " & Quotes(Now) & " ReportName = " & Quotes(System.Security.SecurityElement.Escape(m_sSelectedTab)) & ">")
CleanUp:
        If hWndFile Then
            FileClose(hWndFile)
        End If
        Exit Function
eR0010:
        OpenXML = False
        Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "OpenXML")
        Resume CleanUp
    End Function

    ''' <summary>
    ''' Creates or overwrites the HTML file. It writes the style block, including the Tr0/Tr1 row
    ''' colours, and a title table holding the product name, the current time and the HTML-encoded
    ''' tab name. Domain tables from ExportAsHTML and the footer from CloseExport are appended after
    ''' it.
    ''' </summary>
    Private Function OpenHTML() As Boolean
        'This function prints HTML Header in to file.
        On Error GoTo eR0010
        Dim sFileName As String
        Dim hWndFile As Short
        OpenHTML = True
        sFileName = m_sExportPath & "\" & m_sFileName & "." & m_sExportFormat
        hWndFile = FreeFile
        FileOpen(hWndFile, sFileName, OpenMode.Output)
        PrintLine(hWndFile, "<HTML>")
        PrintLine(hWndFile, "   <HEAD>")
        PrintLine(hWndFile, "       <TITLE>Admin Report Kit for Active Directory (EVRENO) v8.5</TITLE>")
        PrintLine(hWndFile, "       <BaseFont Face= ""Times New Roman"" >")
        PrintLine(hWndFile, "       <Style>")
        PrintLine(hWndFile, "       <!--")
        PrintLine(hWndFile, "       HR     {Height:1Px;Wdth:100%;}")
        PrintLine(hWndFile, "       Table  {Width:100%;Border-Collapse:Collapse;Border:1px Outset}")
        PrintLine(hWndFile, "       TH     {background-color:#d4d0c8;Border:1Px Outset}")
        PrintLine(hWndFile, "       TD     {Border-Right:1Px Solid;}")
        PrintLine(hWndFile, "       .TableNone {Width:100%;Border:0Px}")
        PrintLine(hWndFile, "       .TdNone {Border:0Px}")
        PrintLine(hWndFile, "       .Tr0    {BackGround-Color:#FFFFFF}")
        PrintLine(hWndFile, "       .Tr1    {BackGround-Color:#EEEEEE}")
        PrintLine(hWndFile, "       -->")
        PrintLine(hWndFile, "       </Style>")
        PrintLine(hWndFile, "       </Font>")
        PrintLine(hWndFile, "       </Head>")
        PrintLine(hWndFile, "       </Body>")
        PrintLine(hWndFile, "       <Table Class='TableNone'>")
        PrintLine(hWndFile, "        <Tr>")
        PrintLine(hWndFile, "        <Td Class='TdNone'><Font Size='4'>Admin Report Kit for Active Directory (EVRENO) v8.5</Font></Td>")
        PrintLine(hWndFile, "        <Td Class='TdNone' Align='Right'>" & Now & "</Td>")
        PrintLine(hWndFile, "        </Tr>")
        PrintLine(hWndFile, "        <Tr><Td Class='TdNone' Colspan='3'><Hr></Td></Tr>")
        PrintLine(hWndFile, "        <Tr><Td Class='TdNone' align=center Colspan='3'><B>" & System.Net.WebUtility.HtmlEncode(m_sSelectedTab) & "</B></Td></Tr>")
        PrintLine(hWndFile, "        <Tr><Td Class='TdNone' Colspan='3'><Hr></Td></Tr>")
        PrintLine(hWndFile, "        </Table>")
CleanUp:
        If hWndFile Then FileClose(hWndFile)
        Exit Function
eR0010:
        OpenHTML = False
        Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "OpenHTML")
        Resume CleanUp
    End Function

    ''' <summary>
    ''' Appends the grid's rows in the current format. Passing False limits the output to
    ''' MAX_TRIAL_ROWS. An unrecognised format matches no case, so the method returns the default
    ''' False.
    ''' </summary>
    Public Function Export(ByVal blnFullVersion As Boolean) As Boolean
        ' A grid with only the header row (Rows = 1) leaves the flag unchanged. A flag set by an
        ' earlier call in the same report stays set until CloseExport.
        If m_oSourceGrid.Rows > 1 Then
            m_bHasData = True
        End If
        Select Case m_sExportFormat
            Case "HTML"
                Export = ExportAsHTML(blnFullVersion)
            Case "CSV"
                Export = ExportAsCSV(blnFullVersion)
            Case "MDB"
                Export = ExportAsMDB(blnFullVersion)
            Case "XML"
                Export = ExportAsXML(blnFullVersion)
        End Select
    End Function

    ''' <summary>
    ''' Appends one CSV line per data row. Each line begins with the quoted DomainName unless this
    ''' is a forest report, then holds each cell quoted. When the grid has no data rows, nothing is
    ''' written and the method still returns True.
    ''' </summary>
    Private Function ExportAsCSV(ByVal bAllRecords As Boolean) As Boolean
        ' With Resume Next, a failing statement is skipped. Only the errors checked explicitly
        ' through Err.Number set bError.
        On Error Resume Next
        Dim sHeader As String
        Dim sClientDomain As String
        Dim bValue As Boolean
        Dim i As Integer
        Dim j As Short
        Dim iStart As Integer
        Dim iReccounter As Integer
        Dim iFileCounter As Short
        Dim iFileID As Short
        Dim bError As Boolean
        Dim sFileName As String
        Dim sNewFileName As String
        bValue = False
        bError = False
        iFileID = FreeFile
        iFileCounter = 0
        sFileName = m_sExportPath & "\" & m_sFileName & "." & m_sExportFormat
        sNewFileName = sFileName
        Err.Clear()
        FileOpen(iFileID, sNewFileName, OpenMode.Append)
        If Err.Number Then
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ExportAsCSV")
            Exit Function
        End If
        If m_oSourceGrid.Rows > 1 Then
            Err.Clear()
            ' The row count is Rows - 1 for a full export, else the smaller of Rows - 1 and
            ' MAX_TRIAL_ROWS. For example, with Rows = 25 a trial export writes 10 rows and a full
            ' export writes 24. With Rows = 4, either kind writes 3.
            iReccounter = CInt(IIf(bAllRecords, m_oSourceGrid.Rows - 1, IIf(m_oSourceGrid.Rows - 1 < MAX_TRIAL_ROWS, m_oSourceGrid.Rows - 1, MAX_TRIAL_ROWS)))
            iStart = 1
            If Err.Number = 0 Then
                For i = iStart To iReccounter
                    ' j = -1 is a pseudo column for the domain value, so it comes before the
                    ' grid's columns and matches the "Domain Name" header that OpenCSV writes.
                    For j = -1 To m_oSourceGrid.Cols - 1
                        If j = -1 Then
                            If m_eReportType <> EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeObjectBasedForestReport Then
                                Err.Clear()
                                sClientDomain = m_sDomainName
                                Print(iFileID, DoubleQuotes(sClientDomain) & ",")
                                If Err.Number Then
                                    bError = True
                                    Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ExportAsCSV")
                                    Exit For
                                End If
                            End If
                        Else
                            ' Line breaks inside a cell become spaces so that each record stays on
                            ' one physical line.
                            sHeader = VB.Replace(m_oSourceGrid.TextMatrix(i, j), vbNewLine, " ")
                            Print(iFileID, DoubleQuotes(sHeader) & ",")
                        End If
                    Next
                    PrintLine(iFileID, "")
                    If bError Then
                        Exit For
                    End If
                Next
            Else
                bError = True
                Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ExportAsCSV")
            End If
        End If
        If Not bError Then
            bValue = True
        End If
        If iFileID Then
            FileClose(iFileID)
        End If
        ExportAsCSV = bValue
    End Function

    ''' <summary>
    ''' Adds one record per data row to the table that OpenMDB created. Each field is looked up by
    ''' its header text from grid row 0, so headers must match the created column names. The first
    ''' failing field cancels that row and stops the export, and the method then returns False.
    ''' </summary>
    Private Function ExportAsMDB(ByVal bAllRecords As Boolean) As Boolean
        On Error Resume Next
        Dim bError As Boolean
        Dim sFileName As String
        Dim i As Integer
        Dim j As Short
        Dim iStart As Integer
        Dim iReccounter As Integer
        Dim adoDB As Object = Nothing
        Dim adoRS As Object = Nothing
        Dim bValue As Boolean
        Dim sTableName As String
        Dim iStatus As Short
        bValue = False
        bError = False
        sFileName = m_sExportPath & "\" & m_sFileName & "." & m_sExportFormat
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' Open Database Connection
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        adoDB = VB.CreateObject("ADODB.Connection")
        Err.Clear()
        If Not OpenConnection(adoDB, sFileName) Then
            bError = True
            GoTo CleanUp
        End If
        ' The same table-name derivation as OpenMDB, so the SELECT opens the table that OpenMDB
        ' created.
        sTableName = VB.Replace(m_sSelectedTab, "=", "-")
        If Len(Trim(sTableName)) > 64 Then
            iStatus = InStr(sTableName, "(")
            If iStatus Then
                sTableName = Trim(Mid(sTableName, 1, iStatus - 1))
            Else
                sTableName = Trim(Mid(sTableName, 1, 60))
            End If
        End If
        sTableName = VB.Replace(VB.Replace(sTableName, ".", ""), "]", "")
        adoRS = VB.CreateObject("ADODB.Recordset")
        Err.Clear()
        ' The recordset is opened with optimistic locking so that AddNew and Update can write
        ' through it. If the table does not exist, the error is logged and the method returns
        ' False.
        adoRS.Open("Select * from" & " [tbl" & sTableName & "]", adoDB, EvrenoConstants.CursorType.adOpenForwardOnly, EvrenoConstants.RecordsetLockType.adLockOptimistic)
        If Err.Number Then
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ExportAsMDB")
            bError = True
            GoTo CleanUp
        End If
        If m_oSourceGrid.Rows > 1 Then
            Err.Clear()
            iReccounter = CInt(IIf(bAllRecords, m_oSourceGrid.Rows - 1, IIf(m_oSourceGrid.Rows - 1 < MAX_TRIAL_ROWS, m_oSourceGrid.Rows - 1, MAX_TRIAL_ROWS)))
            iStart = 1
            If Err.Number = 0 Then
                For i = iStart To iReccounter
                    Err.Clear()
                    ' Cleared for each row. A row with an error exits the loop right away, so
                    ' bError after the loop reflects the failing row.
                    bError = False
                    adoRS.AddNew()
                    For j = 0 To CShort(m_oSourceGrid.Cols - 1)
                        Err.Clear()
                        If m_eReportType <> EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeObjectBasedForestReport Then
                            ' Domain Name is assigned inside the column loop, so the same value is
                            ' written once per column of the row.
                            adoRS("Domain Name") = m_sDomainName
                        End If
                        adoRS(m_oSourceGrid.TextMatrix(0, j)) = m_oSourceGrid.TextMatrix(i, j)
                        If Err.Number Then
                            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ExportAsMDB")
                            bError = True
                            Err.Clear()
                            Exit For
                        End If
                    Next
                    If Not bError Then
                        adoRS.Update()
                    Else ' One of the items is not added
                        ' CancelUpdate discards the partly filled record, so a failed row never
                        ' reaches the table.
                        adoRS.CancelUpdate()
                        Exit For
                    End If
                Next
            Else
                Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ExportAsMDB")
                bError = True
            End If
        End If
        If Not bError Then
            bValue = True
        End If
CleanUp:
        If Not adoRS Is Nothing Then
            ' State is non-zero while the object is open. Closing is skipped for objects that
            ' never opened.
            If adoRS.State Then
                adoRS.Close()
            End If
        End If
        If Not adoDB Is Nothing Then
            If adoDB.State Then
                adoDB.Close()
            End If
        End If
        adoDB = Nothing
        adoRS = Nothing
        ExportAsMDB = bValue
    End Function

    ''' <summary>
    ''' Appends the grid's rows as Properties elements, one per data row. Each Property element is
    ''' named by its column header. For non-forest reports the rows are wrapped in an element named
    ''' after DomainName. The closing domain tag is written even when an error was logged, as long
    ''' as the file opened.
    ''' </summary>
    Private Function ExportAsXML(ByVal bAllRecords As Boolean) As Boolean
        On Error Resume Next
        Dim bValue As Boolean
        Dim i As Integer
        Dim j As Short
        Dim iStart As Integer
        Dim iReccounter As Integer
        Dim iFileCounter As Short
        Dim iFileID As Short
        Dim bError As Boolean
        Dim sFileName As String
        Dim sNewFileName As String
        bValue = False
        bError = False
        iFileID = FreeFile
        iFileCounter = 0
        sFileName = m_sExportPath & "\" & m_sFileName & "." & m_sExportFormat
        sNewFileName = sFileName
        Err.Clear()
        FileOpen(iFileID, sNewFileName, OpenMode.Append)
        If Err.Number Then
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ExportAsXML")
            Exit Function
        End If
        Err.Clear()
        If m_eReportType <> EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeObjectBasedForestReport Then
            ' DomainName is used as the element name exactly as set, with no escaping.
            PrintLine(iFileID, "<" & m_sDomainName & ">")
        End If
        If Err.Number = 0 Then
            ' Rows = 1 means only the header row exists. A message line is written in place of
            ' Properties, and the method still returns True.
            If m_oSourceGrid.Rows = 1 Then
                PrintLine(iFileID, "Report collection was either cancelled/no data is available.")
            Else
                Err.Clear()
                iReccounter = CInt(IIf(bAllRecords, m_oSourceGrid.Rows - 1, IIf(m_oSourceGrid.Rows - 1 < MAX_TRIAL_ROWS, m_oSourceGrid.Rows - 1, MAX_TRIAL_ROWS)))
                iStart = 1
                If Err.Number = 0 Then
                    For i = iStart To iReccounter
                        PrintLine(iFileID, "   <Properties>")
                        For j = 0 To m_oSourceGrid.Cols - 1
                            ' The header goes into the Name attribute escaped by
                            ' SecurityElement.Escape. The cell value is escaped separately on the
                            ' next line, as text content.
                            Print(iFileID, "       <Property Name=" & Quotes(System.Security.SecurityElement.Escape(CStr(m_oSourceGrid.Get_TextMatrix(0, j)))) & ">")
                            ' "&" is escaped first so the entities added for "<" and ">" are not
                            ' escaped again. For example, a<b&c becomes a&lt;b&amp;c.
                            PrintLine(iFileID, Replace(Replace(Replace(m_oSourceGrid.TextMatrix(i, j), "&", "&amp;"), "<", "&lt;"), ">", "&gt;") & "</Property>")
                        Next
                        PrintLine(iFileID, "   </Properties>")
                    Next
                Else
                    bError = True
                    Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ExportAsXML")
                End If
            End If
        Else
            bError = True
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ExportAsXML")
        End If
        If Not bError Then
            bValue = True
        End If
        If m_eReportType <> EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeObjectBasedForestReport Then
            PrintLine(iFileID, "</" & m_sDomainName & ">")
        End If
        If iFileID Then
            FileClose(iFileID)
        End If
        ExportAsXML = bValue
    End Function

    ''' <summary>
    ''' Appends a bold, HTML-encoded domain heading (except for forest reports) and then a table
    ''' with a header row and one row per data row. Every call adds a separate table, so several
    ''' Export calls on one file produce one table per domain.
    ''' </summary>
    Private Function ExportAsHTML(ByVal bAllRecords As Boolean) As Boolean
        On Error Resume Next
        Dim sValue As String
        Dim bValue As Boolean
        Dim i As Integer
        Dim j As Short
        Dim iStart As Integer
        Dim iReccounter As Integer
        Dim iFileCounter As Short
        Dim iFileID As Short
        Dim bError As Boolean
        Dim sFileName As String
        Dim sNewFileName As String
        bValue = False
        bError = False
        iFileID = FreeFile
        iFileCounter = 0
        sFileName = m_sExportPath & "\" & m_sFileName & "." & m_sExportFormat
        sNewFileName = sFileName
        Err.Clear()
        FileOpen(iFileID, sNewFileName, OpenMode.Append)
        If Err.Number Then
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ExportAsHTML")
            Exit Function
        End If
        Err.Clear()
        If m_eReportType <> EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeObjectBasedForestReport Then
            PrintLine(iFileID, "<b>" & System.Net.WebUtility.HtmlEncode(m_sDomainName) & "</b><br>")
        End If
        ' Err.Number is zero here only when writing the domain heading did not fail. For forest
        ' reports nothing was written and Err was just cleared, so this branch is always taken.
        If Err.Number = 0 Then ' Directory printing successful
            If m_oSourceGrid.Rows = 1 Then
                PrintLine(iFileID, "     <Font Color='Red'>Report collection was either cancelled/no data is available</Font><br><br>")
            Else
                Err.Clear()
                iReccounter = CInt(IIf(bAllRecords, m_oSourceGrid.Rows - 1, IIf(m_oSourceGrid.Rows - 1 < MAX_TRIAL_ROWS, m_oSourceGrid.Rows - 1, MAX_TRIAL_ROWS)))
                iStart = 1
                If Err.Number = 0 Then
                    PrintLine(iFileID, "<Table>")
                    PrintLine(iFileID, "<Tr>")
                    For j = 0 To CShort(m_oSourceGrid.Cols - 1)
                        PrintLine(iFileID, "<Th>" & System.Net.WebUtility.HtmlEncode(CStr(m_oSourceGrid.TextMatrix(0, j))) & "</Th>")
                    Next
                    PrintLine(iFileID, "</Tr>")
                    For i = iStart To iReccounter
                        ' Classes alternate by grid row index. Row 1 gets Tr1 (#EEEEEE), row 2
                        ' gets Tr0 (#FFFFFF), row 3 gets Tr1, and so on.
                        PrintLine(iFileID, "<Tr Class=" & IIf(i Mod 2 = 0, Quotes(ROW_CLASS_EVEN), Quotes(ROW_CLASS_ODD)) & ">")
                        For j = 0 To m_oSourceGrid.Cols - 1
                            sValue = System.Net.WebUtility.HtmlEncode(CStr(m_oSourceGrid.TextMatrix(i, j)))
                            ' An empty cell gets a non-breaking space so that the cell still
                            ' renders with its border.
                            If String.IsNullOrEmpty(sValue) Then
                                sValue = "&nbsp;"
                            End If
                            PrintLine(iFileID, "<Td>" & sValue & "</Td>")
                        Next
                        PrintLine(iFileID, "</Tr>")
                    Next
                    PrintLine(iFileID, "</Table>")
                    PrintLine(iFileID, "<br>")
                Else
                    Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ExportAsHTML")
                    bError = True
                End If
            End If
        Else
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ExportAsHTML")
            bError = True
        End If
        If Not bError Then
            bValue = True
        End If
        If iFileID Then
            FileClose(iFileID)
        End If
        ExportAsHTML = bValue
    End Function

    ''' <summary>
    ''' Finishes the file started by OpenExport. HTML gets the end-of-report banner and the closing
    ''' Body and HTML tags. CSV and XML get an error line when no Export call saw data, and XML also
    ''' gets its root closing tag. MDB needs no footer. m_bHasData is always reset so the next
    ''' report starts clean.
    ''' </summary>
    Public Function CloseExport() As Boolean
        On Error GoTo eR0010
        Dim hWndFile As Short
        Dim sFileName As String
        CloseExport = True
        sFileName = m_sExportPath & "\" & m_sFileName & "." & m_sExportFormat
        Select Case m_sExportFormat
            Case "HTML"
                hWndFile = FreeFile
                FileOpen(hWndFile, sFileName, OpenMode.Append)
                PrintLine(hWndFile, "<Font style='width:100%;background-color:#ffeee0;text-align:center'>End of report</Font>")
                PrintLine(hWndFile, "</Body>")
                PrintLine(hWndFile, "</HTML>")
            Case "CSV"
                hWndFile = FreeFile
                FileOpen(hWndFile, sFileName, OpenMode.Append)
                If Not m_bHasData Then
                    PrintLine(hWndFile, "Error in collecting data for all selected items.")
                End If
            Case "XML"
                hWndFile = FreeFile
                FileOpen(hWndFile, sFileName, OpenMode.Append)
                If Not m_bHasData Then
                    PrintLine(hWndFile, "Error in collecting data for all selected items.")
                End If
                PrintLine(hWndFile, "</EVRENO>")
                FileClose(hWndFile)
        End Select
CleanUp:
        m_bHasData = False
        ' For MDB no file was opened and hWndFile is still 0, so nothing is closed.
        If hWndFile Then
            FileClose(hWndFile)
        End If
        Exit Function
eR0010:
        CloseExport = False
        Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CloseExport")
        Resume CleanUp
    End Function

    ''' <summary>
    ''' Starts a report by dispatching on ExportFormat to the matching Open method and returning its
    ''' result. An unknown format, or an error caught here, returns False.
    ''' </summary>
    Public Function OpenExport() As Boolean
        On Error GoTo ERR_Handler
        OpenExport = False
        Dim sFileName As String
        Select Case m_sExportFormat
            Case "HTML"
                OpenExport = OpenHTML()
            Case "CSV"
                OpenExport = OpenCSV()
            Case "MDB"
                If Not m_bExportToTimeStampedFolder Then
                    sFileName = m_sExportPath & "\" & m_sFileName & "." & m_sExportFormat
                    ' This check also includes archive files. A plain existing MDB is deleted here
                    ' so that OpenMDB, which exits when the file exists, can create it again.
                    If Len(Dir(sFileName, FileAttribute.ReadOnly Or FileAttribute.Hidden Or FileAttribute.System Or FileAttribute.Archive)) Then
                        Kill(sFileName)
                    End If
                End If
                OpenExport = OpenMDB()
            Case "XML"
                OpenExport = OpenXML()
        End Select
        Exit Function
ERR_Handler:
        Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "OpenExport")
    End Function

    ''' <summary>
    ''' Joins AppPath and the given name with exactly one backslash. For example, "C:\App" or
    ''' "C:\App\" with "x.mdb" both give "C:\App\x.mdb".
    ''' </summary>
    Private Function GetAppFilePath(ByRef sFileName As String) As String
        GetAppFilePath = AppPath & IIf(VB.Right(AppPath, 1) = "\", "", "\") & sFileName
    End Function
End Class
End Namespace
