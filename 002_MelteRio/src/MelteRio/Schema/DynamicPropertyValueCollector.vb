' Collects the values of a set of directory attributes for every enumerated object of one class on
' one domain controller and turns them into a single report table. CollectData opens a status
' dialog, and that dialog calls PrepareReport back by name. PrepareReport reads the object rows
' from the enumeration database, binds to each object and reads its attributes. It buffers the
' values in one in-memory table per attribute and then hands them to StoreToDatabaseFromDataset.
' That method writes each buffer to a temporary database, joins the tables pairwise on the
' object's fully qualified name, and copies the result into the report database. The cancel flag,
' set by the dialog's event, is the only state shared between the dialog and the collection loop.
Imports System.DirectoryServices
Imports System.Text
Imports System.Windows.Forms
Imports ActiveDirectory
Imports EVRENOManager60.Support.Common
Imports EVRENOManager60.Support

Namespace MelteRio.Schema

''' <summary>
''' Its IConnectionProperies members hold the connection and report settings, and its other
''' properties hold the enumeration, temporary and report database settings. All of them must be set
''' before CollectData, because PrepareReport reads the backing fields directly.
''' </summary>
Public Class DynamicPropertyValueCollector
    Implements EVRENOManager60.Support.Common.IConnectionProperies

#Region "Variable Declaration"
    ''' <summary>
    ''' Backs DCName; it is used as the HostName value in enumeration queries and in every row the
    ''' report writes.
    ''' </summary>
    Private msName As String

    Private msDomainName As String

    Private msUserName As String

    Private msPassWord As String

    Private msReportName As String

    Private msDataBasePath As String


    '************ Used for accessing from Schedule Manager *********
    Private mstrEnumDBPath As String

    Private mstrReportTableName As String

    Private mstrTableAttributeInfo As String

    Private mstrObjectClassLDAPName As String
    '***************************************************************
    Private mstrTemporaryDBPath As String

    ''' <summary>
    ''' Passed with the domain, host, report name and report database path when the collection
    ''' status is recorded.
    ''' </summary>
    Private mstrUniqueID As String
    '***************************************************************

    Private msModule As String = "EVRENODataCOM-DynamicPropertyValueCollector"
    ''' <summary>
    ''' Maps attribute keys to their AttributeInfo; its keys become the properties to load, and each
    ''' value's CommonName names one buffer table and its value column.
    ''' </summary>
    Private mstrAttributeInfo As Dictionary(Of String, AttributeInfo) = Nothing
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Keeps the given dictionary by reference; it must not be Nothing, since PrepareReport
    ''' enumerates its keys and AddDynamicAttributeTablesToDataSet enumerates its entries.
    ''' </summary>
    Public Sub New(ByVal AttributeInfo As Dictionary(Of String, AttributeInfo))

        mstrAttributeInfo = AttributeInfo


    End Sub
#End Region

#Region "Properties"

    ''' <summary>
    ''' Path of the report database; the consolidated table is copied into it and the collection
    ''' status is recorded against it.
    ''' </summary>
    Public Property DataBasePath() As String Implements EVRENOManager60.Support.Common.IConnectionProperies.DataBasePath
        Get
            Return msDataBasePath
        End Get
        Set(ByVal value As String)
            msDataBasePath = value
        End Set
    End Property


    ''' <summary>
    ''' Exposes msName, the domain controller that both the enumeration filter and the directory
    ''' lookups use.
    ''' </summary>
    Public Property DCName() As String Implements EVRENOManager60.Support.Common.IConnectionProperies.DCName
        Get
            Return msName
        End Get
        Set(ByVal value As String)
            msName = value
        End Set
    End Property


    Public Property DomainName() As String Implements EVRENOManager60.Support.Common.IConnectionProperies.DomainName
        Get
            Return msDomainName
        End Get
        Set(ByVal value As String)
            msDomainName = value
        End Set
    End Property


    Public Property PassWord() As String Implements EVRENOManager60.Support.Common.IConnectionProperies.PassWord
        Get
            Return msPassWord
        End Get
        Set(ByVal value As String)
            msPassWord = value
        End Set
    End Property


    Public Property ReportName() As String Implements EVRENOManager60.Support.Common.IConnectionProperies.ReportName
        Get
            Return msReportName
        End Get
        Set(ByVal value As String)
            msReportName = value
        End Set
    End Property


    Public Property UserName() As String Implements EVRENOManager60.Support.Common.IConnectionProperies.UserName
        Get
            Return msUserName
        End Get
        Set(ByVal value As String)
            msUserName = value
        End Set
    End Property


    ''' <summary>
    ''' Path of the enumeration database that holds tblADEnum, the list of objects to process.
    ''' </summary>
    Public Property EnumDBPath() As String
        Get
            Return mstrEnumDBPath
        End Get
        Set(ByVal value As String)
            mstrEnumDBPath = value
        End Set
    End Property

    Public Property ReportTableName() As String
        Get
            Return mstrReportTableName
        End Get
        Set(ByVal value As String)
            mstrReportTableName = value
        End Set
    End Property

    ''' <summary>
    ''' Stored only; the collection code shown does not read it.
    ''' </summary>
    Public Property TableAttributeInfo() As String
        Get
            Return mstrTableAttributeInfo
        End Get
        Set(ByVal value As String)
            mstrTableAttributeInfo = value
        End Set
    End Property

    Public Property ObjectClassLDAPName() As String
        Get
            Return mstrObjectClassLDAPName
        End Get
        Set(ByVal value As String)
            mstrObjectClassLDAPName = value
        End Set
    End Property

    ''' <summary>
    ''' Path of the temporary database; StoreToDatabaseFromDataset deletes this file when it
    ''' finishes, whether it succeeds or fails.
    ''' </summary>
    Public Property TemporaryDBPath() As String
        Get
            Return mstrTemporaryDBPath
        End Get
        Set(ByVal value As String)
            mstrTemporaryDBPath = value
        End Set
    End Property

    Public Property UniqueID() As String
        Get
            Return mstrUniqueID
        End Get
        Set(ByVal value As String)
            mstrUniqueID = value
        End Set
    End Property

    ''' <summary>
    ''' Declared WithEvents so UserClicksCancel receives its OnCancelClicked event; PrepareReport
    ''' also reports progress through it and closes it.
    ''' </summary>
    Private WithEvents objStatusUpdater As StatusUpdater = Nothing
    ''' <summary>
    ''' Set from the dialog's cancel event and polled once per enumerated object, so a cancel takes
    ''' effect only after the current object is finished.
    ''' </summary>
    Private mblnOnCancelClicked As Boolean
    Private mblnIsScheduleMode As Boolean
#End Region


#Region "Main Methods"

    ''' <summary>
    ''' Entry point; the work itself runs in PrepareReport once the dialog calls it back.
    ''' </summary>
    Public Sub CollectData(ByVal IsScheduleMode As Boolean)
        Dim objStatusUpdaterInfo As New StatusUpdaterInfo()
        objStatusUpdaterInfo.DataCollectorObject = Me
        ' The callback is found by this string, so renaming PrepareReport would break collection
        ' without a compile error.
        objStatusUpdaterInfo.CallBackProcedureName = "PrepareReport"
        objStatusUpdaterInfo.StatusUpdaterType = StatusUpdaterTypeEnum.ShowNormalWithPercantage
        objStatusUpdaterInfo.IsCancelButtonNeeded = True
        ' The caller's schedule flag is passed through as the dialog's synchronous mode.
        objStatusUpdaterInfo.ISSynchronousMode = IsScheduleMode

        ' objStatusUpdater must be assigned before ShowDialog, because PrepareReport calls
        ' ReportProgress and CloseDialog on this field.
        objStatusUpdater = New StatusUpdater
        objStatusUpdater.StatusUpdaterInfo = objStatusUpdaterInfo
        objStatusUpdater.ShowDialog()
    End Sub

    ''' <summary>
    ''' Called when the progress bar is shown
    ''' </summary>
    Public Sub PrepareReport()
        ' The connection and recordset are declared outside the Try so that the Finally block can
        ' close them on every exit path, including the early Exit Sub.
        Dim lobjConnection As Object = Nothing
        Dim lobjRecordSet As Object = Nothing
        Try


            'Get the attributes list
            Dim lstrAllAttributes As New List(Of String)(mstrAttributeInfo.Keys)

            ' Converts the attribute keys into the array of property names that RefreshCache and
            ' the property reader both use.
            Dim lstrPropertiesToLoad As String() = GetDesiredCollection(lstrAllAttributes, CollectionTypeEnum.Array)

            'For Domain dynamic attributes, if the domains are not collected during enumeration, then no need to
            'proceed further with the dynamic attribute collection for the domains
            If String.Compare(mstrObjectClassLDAPName, "domainDNS", True) = 0 Then
                ' For domainDNS the enumeration row is rebuilt first. If that fails, the method
                ' leaves here: the Finally still closes the dialog, but no collection status is
                ' recorded.
                If PerformDatabaseAdjustmentForDomainClass() = False Then
                    DirectoryUtilities.WriteToLog(eEventType.adEventInformation, "Temporary database for domain is not filled with data", msModule, "PrepareReport")
                    Exit Sub
                End If


            End If


            'Declare a dataset, which represents the temporary database
            Dim lobjTemporaryDataSet = New DataSet()

            'Add tables to the temporary dataset for each attribute
            AddDynamicAttributeTablesToDataSet(lobjTemporaryDataSet)

            ' Filters tblADEnum to the objects of this class on this host. For example, class
            ' "user" on host DC1 gives [ClassName]="user" And [HostName]="DC1", assuming Quotes
            ' wraps the value in quotes.
            Dim lstrCriteria As String = "[ClassName]=" & _
                DirectoryUtilities.Quotes(mstrObjectClassLDAPName) & Space(1) & "And [HostName]=" & DirectoryUtilities.Quotes(msName)

            ' The connection is opened only when at least one object matches. With zero objects
            ' the empty buffer tables still go through the store step.
            Dim lintRecordCount As Integer = DirectoryUtilities.GetRecordCount("tblADEnum", mstrEnumDBPath, lstrCriteria)

            If lintRecordCount > 0 Then
                objStatusUpdater.ReportProgress("Enumerating directory structure. Please wait...", "" _
                                               , frmProgress.ProgressBarState.ShowMarquee)

                If DirectoryUtilities.OpenConnection(lobjConnection, mstrEnumDBPath) Then

                    Dim lstrSql As String = "Select * from tblADEnum Where " & lstrCriteria

                    ' A dynamic, pessimistically locked, server-side cursor is requested; the loop
                    ' then only reads the rows and moves forward.
                    If DirectoryUtilities.OpenRecordSet(lobjRecordSet, lstrSql, lobjConnection, DirectoryConstants.CursorType.adOpenDynamic, DirectoryConstants.LockType.adLockPessimistic, DirectoryConstants.CursorLocation.adUseServer) Then

                        ' One parser instance, built from the same attribute dictionary, is reused
                        ' for every object.
                        Dim lobjAttributeResult As New AttributeInfo(mstrAttributeInfo)
                        'Process each object in the enumerate database
                        While Not lobjRecordSet.Eof

                            ' The loop ends here on cancel; the buffered objects are still stored,
                            ' and the run is then marked "C" rather than "D".
                            If mblnOnCancelClicked Then
                                Exit While
                            End If

                            Dim lstrADsPath As String = lobjRecordSet("ADsPath").Value
                            Dim lstrObjectName As String = lobjRecordSet("Name").Value


                            objStatusUpdater.ReportProgress("Collecting 'Dynamic Attributes' report for " & DirectoryUtilities.Quotes(UCase(msDomainName)) _
                    , "Processing " & lstrObjectName _
                    , frmProgress.ProgressBarState.ShowMarquee)

                            Dim lobjDirectoryEntry As DirectoryEntry
                            ' Binds with the stored credentials and secure authentication. An
                            ' object that cannot be opened is skipped, but MoveNext still runs, so
                            ' the loop keeps going.
                            If DirectoryUtilities.OpenDirectoryEntryObject(lstrADsPath, _
                                                                    msUserName, _
                                                                    msPassWord, _
                                                                    AuthenticationTypes.Secure, _
                                                                    lobjDirectoryEntry) Then
                              Using lobjDirectoryEntry

                                ' Filled by reference below. The qualified name computed next is
                                ' the join key for all buffer tables, and its last argument is
                                ' True only for foreignSecurityPrincipal objects.
                                Dim lobjResults As Dictionary(Of String, Object) = Nothing

                                'get the common fully qualified domain name / DN based on the object class name passed 


                                Dim strFullyQualifiedDomainName As String = _
                                    DirectoryServiceUtilities.GetFQDN(lstrADsPath, msUserName, msPassWord, _
                                            (String.Compare(mstrObjectClassLDAPName, "foreignSecurityPrincipal", True) = 0))


                                'Log and ignore any errors generated by RefreshCache()
                                Try

                                    'Call RefreshCache() for all the attributes listed in lstrPropertiesToLoad collection
                                    lobjDirectoryEntry.RefreshCache(lstrPropertiesToLoad)

                                Catch ex_COM As System.Runtime.InteropServices.COMException
                                    ' RefreshCache failures are only logged, so the property read
                                    ' below is still attempted with whatever the entry can
                                    ' provide.
                                    DirectoryUtilities.WriteToLog(Err.Number, "Runtime.InteropServices.COMException on object name - " & lstrObjectName & Space(1) & ex_COM.Message, msModule, "PrepareReport")
                                Catch ex As Exception
                                    DirectoryUtilities.WriteToLog(Err.Number, "On object name - " & lstrObjectName & Space(1) & ex.Message, msModule, "PrepareReport")
                                End Try

                                ' Values are copied only when the reader returns True and a
                                ' results dictionary; otherwise the object adds no rows to any
                                ' buffer table.
                                If DirectoryServiceUtilities.GetPropertyResultsForDirectoryEntry(lobjDirectoryEntry, lstrPropertiesToLoad, lobjResults, True) Then
                                    lobjDirectoryEntry.Dispose()
                                    If Not lobjResults Is Nothing Then

                                        ' The parsed dictionary's keys must equal the CommonName
                                        ' values, because FillDataSetWithAttributeDetails uses
                                        ' each key as both a table suffix and a column name.
                                        Dim lobjAttributeResults = lobjAttributeResult.Parse(lobjResults, True)

                                        FillDataSetWithAttributeDetails(lobjTemporaryDataSet, lobjAttributeResults, lstrObjectName, strFullyQualifiedDomainName)
                                    End If
                                End If
                              End Using
                            End If

                            ' Advances in every case, whether or not the object could be read, so
                            ' one failing object does not stall the loop.
                            lobjRecordSet.MoveNext()

                        End While
                    End If
                End If
            End If

            ' The wait cursor covers the database work, and it is reset both after it and in the
            ' Finally block.
            Cursor.Current = Cursors.WaitCursor

            ' A status is recorded only when storing succeeds; on a False result no status is
            ' written for this run.
            If StoreToDatabaseFromDataset(lobjTemporaryDataSet) Then

                If Not mblnOnCancelClicked Then
                    DirectoryUtilities.SetReportCollectionStatus(msDomainName, _
                            msName, _
                            mstrUniqueID, _
                            msReportName, _
                            msDataBasePath, _
                            "D")
                Else
                    DirectoryUtilities.SetReportCollectionStatus(msDomainName, _
                            msName, _
                            mstrUniqueID, _
                            msReportName, _
                            msDataBasePath, _
                            "C")
                End If

                lobjTemporaryDataSet.Dispose()

            End If

            Cursor.Current = Cursors.Default

        Catch ex As Exception
            ' Any unhandled failure in collection is logged and the run is marked "E".
            DirectoryUtilities.WriteToLog(Err.Number, ex.Message, msModule, "PrepareReport")
            DirectoryUtilities.SetReportCollectionStatus(msDomainName, _
                            msName, _
                            mstrUniqueID, _
                            msReportName, _
                            msDataBasePath, _
                            "E")
        Finally

            ' Runs on every exit path, so the enumeration connection is released and the dialog
            ' closed even after a cancel, an error or the domain early exit.
            DirectoryUtilities.CloseConnection(lobjConnection)
            DirectoryUtilities.CloseRecordset(lobjRecordSet, True)

            If Not objStatusUpdater Is Nothing Then
                objStatusUpdater.CloseDialog()
            End If
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    'Makes sure the enumeration database holds the domain object, so that the dynamic attributes
    'report for the domain class does not fail when the domain was not collected during enumeration
    Private Function PerformDatabaseAdjustmentForDomainClass() As Boolean
        ' Returns True only after the replacement row has been written; any exception is logged
        ' and leaves the result False.
        Dim lobjConnection As Object = Nothing
        Dim lobjRecordSet As Object = Nothing
        Dim lblnResult As Boolean
        Try
            Dim lstrADsPath As String = Nothing
            Dim lobjSearchResults As Object = Nothing
            Dim lstrObjectName As String = Nothing
            Dim lobjDirectoryEntry As DirectoryEntry = Nothing
            ' Finds the domain's default naming context on the controller; it returns the path
            ' used both to bind and as the stored ADsPath.
            If DirectoryFunctions.GetDefaultNamingContext(msName, msUserName, msPassWord, lstrADsPath, lobjSearchResults) Then
                If DirectoryUtilities.OpenDirectoryEntryObject(lstrADsPath, _
                                            msUserName, _
                                            msPassWord, _
                                            AuthenticationTypes.Secure, _
                                            lobjDirectoryEntry) Then
                    Using lobjDirectoryEntry
                        ' Reads the domain's "name" property into lstrObjectName. If the bind
                        ' fails, the row below is still written, with Name left as Nothing.
                        DirectoryServiceUtilities.GetPropertyResultsForDirectoryEntry(lobjDirectoryEntry, New String() {"name"}, lstrObjectName, False)
                    End Using
                End If

                'Cleanup the enumeration database just for this domain
                DirectoryUtilities.DeleteTableRows("tblADEnum", mstrEnumDBPath, "[ClassName]=" & DirectoryUtilities.Quotes("domainDNS") & Space(1) & "And [HostName]=" & DirectoryUtilities.Quotes(msName))

                ' The old domainDNS rows for this host were deleted just before this, so each run
                ' leaves exactly one domain row per host.
                If DirectoryUtilities.OpenConnection(lobjConnection, mstrEnumDBPath) Then
                    ' The "where 1=2" filter opens an empty recordset with the table's columns, so
                    ' AddNew can insert a row without fetching any existing rows.
                    If DirectoryUtilities.OpenRecordSet(lobjRecordSet, "Select * from tblADEnum where 1=2", lobjConnection, DirectoryConstants.CursorType.adOpenDynamic, DirectoryConstants.LockType.adLockPessimistic, DirectoryConstants.CursorLocation.adUseServer) Then
                        lobjRecordSet.AddNew()
                        lobjRecordSet("HostName") = msName
                        lobjRecordSet("Name") = lstrObjectName
                        lobjRecordSet("ADsPath") = lstrADsPath
                        lobjRecordSet("ClassName") = "domainDNS"
                        lobjRecordSet.Update()

                        lblnResult = True
                    End If
                End If

            End If
        Catch ex As Exception
            DirectoryUtilities.WriteToLog(Err.Number, ex.Message, msModule, "PerformDatabaseAdjustmentForDomainClass")
        Finally


            DirectoryUtilities.CloseRecordset(lobjRecordSet, True)

            DirectoryUtilities.CloseConnection(lobjConnection)
        End Try
        Return lblnResult
    End Function

    ''' <summary>
    ''' This method consolidates all the attribute tables into a single report table 
    ''' </summary>
    ''' <param name="objDataset">The dataset holding one table per dynamic attribute</param>
    Private Function StoreToDatabaseFromDataset(ByVal objDataset As DataSet) As Boolean
        Dim lobjConnection As Object = Nothing
        Dim lobjRecordSet As Object = Nothing

        ' Receives one entry per buffer table (table name to attribute column name).
        ' WriteDynamicValuesToTable replaces it with a new dictionary through its ByRef parameter.
        Dim objDynamicTableAttributeDictionary As New Dictionary(Of String, String)
        Dim strCommonColumn As String = "Fully qualified domain name of object"

        Dim strMasterTable As String

        Try
            ' Cancel is disabled from here on, so the consolidation and final copy always run to
            ' completion once they start.
            objStatusUpdater.EnableCancelButton(False)

            'Write each dynamic attribute table to the temporary database
            objStatusUpdater.ReportProgress("Performing Database Operations ...", "Storing dynamic attributes to database...", frmProgress.ProgressBarState.ShowMarquee)
            WriteDynamicValuesToTable(objDataset, objDynamicTableAttributeDictionary, strCommonColumn)

            objStatusUpdater.ReportProgress("Preparing to consolidate ...", "Gathering dynamic attributes...", frmProgress.ProgressBarState.ShowMarquee)

            ' Two or more tables are folded pairwise. For tables tblA, tblB and tblC: pass 1 joins
            ' tblA with tblB into TemptblDynamic1, pass 2 is skipped, and pass 3 joins
            ' TemptblDynamic1 with tblC into TemptblDynamic3, which becomes the master table.
            If objDynamicTableAttributeDictionary.Count > 1 Then

                Dim lintCounter As Integer
                Dim lstrTempTable As String
                Dim sw As DateTime = DateTime.Now

                For Each keypair As KeyValuePair(Of String, String) In objDynamicTableAttributeDictionary

                    lintCounter += 1

                    ' The second entry is skipped because the first pass has already merged it
                    ' together with the first entry.
                    If lintCounter <> 2 Then

                        lstrTempTable = "TemptblDynamic" & lintCounter.ToString

                        ' These locals have no initializer, so VB keeps their values between loop
                        ' passes; this is how lstrMainTable carries the previous temporary table
                        ' into the next join.
                        Dim lstrMainTable As String
                        Dim lstrMergeTable As String
                        Dim lstrMergeAttribute As String

                        If lintCounter = 1 Then
                            With objDynamicTableAttributeDictionary
                                lstrMainTable = .Keys(0)
                                lstrMergeTable = .Keys(1)
                                lstrMergeAttribute = .Values(1)
                            End With
                        Else
                            lstrMergeTable = keypair.Key
                            lstrMergeAttribute = keypair.Value
                        End If

                        ' Builds a SELECT ... INTO join of the current main table with one more
                        ' attribute column, matched on the common column. A multi-valued attribute
                        ' multiplies rows: an object with 2 values of A and 3 of B yields 6 joined
                        ' rows.
                        Dim strJoinStatement As String = GetJoinStateMents(lstrMainTable, lstrMergeTable, lstrMergeAttribute, strCommonColumn, mstrTemporaryDBPath, lstrTempTable, msName, msDomainName)

                        Dim strSelectInto As String = "SELECT " & strJoinStatement
                        ExecuteSQLCommand(DirectoryUtilities.CurrentPath(mstrTemporaryDBPath), strSelectInto, True)

                        'create an index on the temporary table
                        Dim strCreateIndex As String = "Create Index " & DataUtilities.GetBoundedWord("IDX_" & lstrTempTable, Nothing) & Space(1) & "on " & _
                        DataUtilities.GetBoundedWord(lstrTempTable, Nothing) & Space(1) & "(" & DataUtilities.GetBoundedWord(strCommonColumn, Nothing) & ")"

                        ' Each intermediate table is indexed on the join column, because it
                        ' becomes the left side of the next join.
                        ExecuteSQLCommand(DirectoryUtilities.CurrentPath(mstrTemporaryDBPath), strCreateIndex, True)

                        Dim lstrMessage As String = DirectoryUtilities.Percentage(objDynamicTableAttributeDictionary.Count, lintCounter).ToString & Space(1) & "% completed"
                        objStatusUpdater.ReportProgress("Consolidating dynamic attributes ...", lstrMessage, frmProgress.ProgressBarState.ShowMarquee)

                        ' The next pass joins onto the table just created, not onto the first
                        ' buffer table.
                        lstrMainTable = lstrTempTable

                    End If
                Next

                strMasterTable = lstrTempTable

            ElseIf objDynamicTableAttributeDictionary.Count = 1 Then
                ' With a single attribute that table is copied as it is, and no join is needed.
                strMasterTable = objDynamicTableAttributeDictionary.Keys(0)
            End If

            ' The IN clause writes the report table into the report database while the statement
            ' runs against the temporary one.
            Dim lstrMasterTableSelect As String = "SELECT" & Space(1) & DataUtilities.GetBoundedWord(strMasterTable, Nothing) & ".*" & "INTO" & Space(1) & DataUtilities.GetBoundedWord(mstrReportTableName, Nothing) & Space(1) & "IN" & Space(1) & DirectoryUtilities.Quotes(msDataBasePath) & Space(1) & "FROM" & Space(1) & DataUtilities.GetBoundedWord(strMasterTable, Nothing)

            objStatusUpdater.ReportProgress("Preparing final report...", "Please Wait...", frmProgress.ProgressBarState.ShowMarquee)

            ExecuteSQLCommand(DirectoryUtilities.CurrentPath(mstrTemporaryDBPath), lstrMasterTableSelect, True)

            Return True

        Catch ex As Exception

            DirectoryUtilities.WriteToLog(Err.Number, ex.Message, msModule, "ConsolidateToSingleTable")
            ' Failures anywhere in storing are logged and reported as False, so PrepareReport
            ' records no status for this run.
            Return False

        Finally

            DirectoryUtilities.CloseConnection(lobjConnection)
            DirectoryUtilities.CloseRecordset(lobjRecordSet, True)

            'Dropping the temporary DB
            If System.IO.File.Exists(mstrTemporaryDBPath) Then
                ' The temporary database file is deleted whether storing succeeded or failed, so
                ' every run must start with a fresh one.
                Kill(mstrTemporaryDBPath)
            End If
        End Try

    End Function

    ''' <summary>
    ''' Writes all dynamic attributes to tables and creates an index on each table
    ''' </summary>
    ''' <param name="lobjDsDynamic">The dataset holding one table per dynamic attribute</param>
    ''' <param name="dicDynamicTableAttribute">Receives the table name and attribute name of each table</param>
    ''' <param name="strCommonColumn">The column to index</param>
    Private Sub WriteDynamicValuesToTable(ByVal lobjDsDynamic As DataSet, ByRef dicDynamicTableAttribute As Dictionary(Of String, String), ByVal strCommonColumn As String)
        Dim objConnection As Object = Nothing
        Dim objRecordset As Object = Nothing
        Try
            ' Nothing is written if the temporary database cannot be opened. In that case the
            ' dictionary is not replaced, and the consolidation finds no entries.
            If DirectoryUtilities.OpenConnection(objConnection, mstrTemporaryDBPath) Then
                Dim lstrRecordSet As String, strTrgtField As String
                dicDynamicTableAttribute = New Dictionary(Of String, String)
                Dim strDynamicAttributeTable As String

                For Each adtDatatable As DataTable In lobjDsDynamic.Tables
                    strDynamicAttributeTable = adtDatatable.TableName
                    ' The attribute column name is recovered from the table name by removing the
                    ' "tbl" prefix; for "tblmail" this gives "mail".
                    strTrgtField = GetOriginalColumnName(strDynamicAttributeTable)
                    dicDynamicTableAttribute.Add(strDynamicAttributeTable, strTrgtField)

                    ' Opens the table of the same name in the temporary database as an empty
                    ' recordset. Here the table is only opened, never created, so it must already
                    ' exist with these column names.
                    lstrRecordSet = "Select * from [" & strDynamicAttributeTable & "] Where 1=2"
                    If DirectoryUtilities.OpenRecordSet(objRecordset, lstrRecordSet, objConnection, DirectoryConstants.CursorType.adOpenDynamic, DirectoryConstants.LockType.adLockPessimistic, DirectoryConstants.CursorLocation.adUseServer) Then
                        'enumerate through each row and add to the db
                        For Each drData As DataRow In adtDatatable.Rows
                            ' A COM error on one row is logged and that row is skipped, so the
                            ' other rows of the table are still written.
                            Try
                                objRecordset.AddNew()
                                objRecordset("HostName") = drData("HostName")
                                objRecordset("DomainName") = drData("DomainName")
                                objRecordset("Object Name") = drData("Object Name")
                                objRecordset("Fully qualified domain name of object") = drData("Fully qualified domain name of object")

                                objRecordset(strTrgtField) = drData(strTrgtField)

                                objRecordset.Update()
                            Catch ex_inst As System.Runtime.InteropServices.COMException
                                DirectoryUtilities.WriteToLog(Err.Number, "InteropServices.COMException in Db additon of attribute -" & strTrgtField & ex_inst.Message, msModule, "StoreToDatabaseFromDataset")
                            End Try

                        Next
                        ' Each table's recordset is closed before the next one reuses
                        ' objRecordset.
                        DirectoryUtilities.CloseRecordset(objRecordset, True)
                    End If
                    'creating an index in the target table
                    Dim strCreateIndex As String = "CREATE INDEX " & DataUtilities.GetBoundedWord("IDX_" & strDynamicAttributeTable, Nothing) & Space(1) & _
                    "on " & DataUtilities.GetBoundedWord(strDynamicAttributeTable, Nothing) & Space(1) & _
                    "(" & DataUtilities.GetBoundedWord(strCommonColumn, Nothing) & ")"

                    ' Indexing each attribute table on the join column speeds up the pairwise
                    ' joins in StoreToDatabaseFromDataset.
                    objConnection.execute(strCreateIndex, , DirectoryConstants.adExecuteNoRecords)
                Next

                If Not objRecordset Is Nothing Then
                    DirectoryUtilities.CloseRecordset(objRecordset, True)
                End If

            End If
        Catch ex As Exception
            DirectoryUtilities.WriteToLog(Err.Number, ex.Message, msModule, "StoreToDatabaseFromDataset")
            ' Rethrown after logging so that StoreToDatabaseFromDataset takes its failure path and
            ' returns False.
            Throw
        Finally
            DirectoryUtilities.CloseConnection(objConnection)
            DirectoryUtilities.CloseRecordset(objRecordset, True)
        End Try

    End Sub

    ''' <summary>
    ''' Builds "main.*, merge.attribute INTO [result] IN 'tempdb' FROM main, merge WHERE
    ''' main.key=merge.key". The second parameter is the merge table and the third is its attribute
    ''' column. On an exception the error is logged and Nothing is returned.
    ''' </summary>
    Private Function GetJoinStateMents(ByVal strCommonTable As String, ByVal strCommonColumn As String, ByVal strCommonField As String, _
    ByVal strResultCommonColumn As String, ByVal strTempDB As String, ByVal strResultTableName As String, _
    ByVal strDCName As String, ByVal strDomainName As String) As String
        Try
            Dim strResultSet As String
            Dim sbrSelect As New StringBuilder()
            Dim sbrFrom As New StringBuilder()

            ' The FROM list starts with the main table; the merge table is appended after the
            ' select list is built.
            With sbrFrom
                .Append(DataUtilities.GetBoundedWord(strCommonTable, Nothing))
                .Append(",")
            End With

            With sbrSelect
                .Append(DataUtilities.GetBoundedWord(strCommonTable, Nothing))
                .Append(".*")
                .Append(",")
            End With

            ' Only the merge table's attribute column is added, so the joined table keeps one copy
            ' of the host, domain, name and key columns, taken from the main table.
            With sbrSelect
                .Append(DataUtilities.GetBoundedWord(strCommonColumn, Nothing))
                .Append(".")
                .Append(DataUtilities.GetBoundedWord(strCommonField, Nothing))
            End With

            sbrFrom.Append(DataUtilities.GetBoundedWord(strCommonColumn, Nothing))

            strResultSet = sbrSelect.ToString & Space(1) & _
            "INTO [" & strResultTableName & "]" & Space(1) & "IN" & Space(1) & _
            DirectoryUtilities.Quotes(strTempDB) & Space(1) & "FROM" & Space(1) & _
            sbrFrom.ToString

            Dim strWhereStatement As String = String.Empty

            ' An equality join on the common column; objects that have no row in either table drop
            ' out of the result.
            strWhereStatement = DataUtilities.GetBoundedWord(strCommonTable, Nothing) & "." & _
                DataUtilities.GetBoundedWord(strResultCommonColumn, Nothing) & _
                "=" & DataUtilities.GetBoundedWord(strCommonColumn, Nothing) & "." & _
                DataUtilities.GetBoundedWord(strResultCommonColumn, Nothing)
            strResultSet = strResultSet & Space(1) & "WHERE" & Space(1) & strWhereStatement

            Return strResultSet

        Catch ex As Exception
            DirectoryUtilities.WriteToLog(Err.Number, ex.Message, msModule, "GetJoinStateMents")
        End Try
    End Function

    ''' <summary>
    ''' generates the where statement for one to many relationships
    ''' </summary>
    Private Function GetDynamicAttributeWhereStatement(ByVal dicDistinctTableAttribute As Dictionary(Of String, String) _
    , ByVal strCommonColumn As String, ByRef strWhereStatement As String, ByVal strDCName As String, ByVal strDomainName As String) As Boolean
        ' Joins every later table's common column to the first table's. For tables A, B and C it
        ' gives A.col=B.col AND A.col=C.col (bounding omitted). It returns False for Nothing, zero
        ' or one table.
        Try
            Dim sbrWhere As New StringBuilder()
            Dim lstrFieldName As String
            If Not dicDistinctTableAttribute Is Nothing Then
                If dicDistinctTableAttribute.Count > 1 Then
                    Dim i As Integer = 0
                    For Each kpiData In dicDistinctTableAttribute
                        i = i + 1
                        ' The first entry supplies only the left-hand field; it adds no condition
                        ' of its own.
                        If i = 1 Then
                            Dim strTableName As String = DataUtilities.GetBoundedWord(kpiData.Key, Nothing)

                            Dim lstrColumnName As String = DataUtilities.GetBoundedWord(strCommonColumn, Nothing)

                            lstrFieldName = strTableName & "." & lstrColumnName
                        Else
                            With sbrWhere
                                .Append(lstrFieldName)
                                .Append("=")
                                .Append(DataUtilities.GetBoundedWord(kpiData.Key, Nothing))
                                .Append(".")
                                .Append(DataUtilities.GetBoundedWord(strCommonColumn, Nothing))

                                ' AND is placed between conditions but not after the last one,
                                ' because i reaches Count only on the final entry.
                                If Not i = dicDistinctTableAttribute.Count Then

                                    .Append(Space(1))
                                    .Append("AND")
                                    .Append(Space(1))

                                End If
                            End With
                        End If
                    Next

                    strWhereStatement = sbrWhere.ToString
                    Return True
                End If
            End If
            Return False
        Catch ex As Exception
            DirectoryUtilities.WriteToLog(Err.Number, ex.Message, msModule, "GetDynamicAttributeWhereStatement")
            Return False
        End Try
    End Function

    ''' <summary>
    '''  Fills the dataset with the attributename column,type , value column  
    ''' </summary>
    ''' <param name="objDataset">The dataset holding one table per dynamic attribute</param>
    ''' <param name="objAttributeResults">The attribute values of the object</param>
    ''' <param name="strCommonName">The name of the object</param>
    ''' <param name="strFullyQualifiedDomainName">The fully qualified domain name of the object</param>
    Private Sub FillDataSetWithAttributeDetails(ByRef objDataset As DataSet _
    , ByVal objAttributeResults As Dictionary(Of String, Object), ByVal strCommonName As String, ByVal strFullyQualifiedDomainName As String)

        ' An exception is logged and ends the fill for this object, so any attributes after the
        ' failing one get no rows for this object.
        Try

            For Each kpiData As KeyValuePair(Of String, Object) In objAttributeResults
                ' Tables are looked up by the "tbl" prefix plus the result key. A key with no
                ' matching table leaves dataTable as Nothing, and the first NewRow call throws.
                Dim dataTable As DataTable = objDataset.Tables(GetDynamicAttributeTableName(kpiData.Key))

                'If the attribute has multiple values
                If Not kpiData.Value Is Nothing Then
                    ' Only an exact Object() array counts as multi-valued; any other value, arrays
                    ' of other types included, is stored as one value in one row.
                    If kpiData.Value.GetType Is GetType(Object()) Then


                        ' Each value gets its own row, and the object's host, domain, name and
                        ' qualified name are repeated on every row. For 3 values this gives 3
                        ' rows.
                        For i As Integer = 0 To kpiData.Value.Length - 1

                            Dim row As DataRow = dataTable.NewRow()


                            row("HostName") = msName
                            row("DomainName") = msDomainName
                            row("Object Name") = strCommonName
                            row("Fully qualified domain name of object") = strFullyQualifiedDomainName
                            row(kpiData.Key) = kpiData.Value(i)

                            dataTable.Rows.Add(row)

                        Next
                    Else
                        ' A single value produces exactly one row for the object.
                        Dim lobjRow As DataRow = dataTable.NewRow()

                        lobjRow("HostName") = msName
                        lobjRow("DomainName") = msDomainName
                        lobjRow("Object Name") = strCommonName
                        lobjRow("Fully qualified domain name of object") = strFullyQualifiedDomainName

                        lobjRow(kpiData.Key) = kpiData.Value

                        dataTable.Rows.Add(lobjRow)
                    End If
                Else
                    ' An attribute with no value still gets a row, so the object is not dropped by
                    ' the inner joins during consolidation.
                    Dim lobjRow As DataRow = dataTable.NewRow()

                    lobjRow("HostName") = msName
                    lobjRow("DomainName") = msDomainName
                    lobjRow("Object Name") = strCommonName
                    lobjRow("Fully qualified domain name of object") = strFullyQualifiedDomainName

                    lobjRow(kpiData.Key) = Nothing

                    dataTable.Rows.Add(lobjRow)
                End If
            Next

        Catch ex As Exception
            DirectoryUtilities.WriteToLog(Err.Number, ex.Message, msModule, "FillDataSetWithAttributeDetails")
        End Try


    End Sub

    ''' <summary>
    ''' Adds the report tables to the dataset object
    ''' </summary>
    ''' <param name="objDataset">The dataset that receives the tables</param>
    Private Sub AddDynamicAttributeTablesToDataSet(ByRef objDataset As DataSet)
        'Add single table to the dataset for each dynamic attribute

        For Each keyData As KeyValuePair(Of String, AttributeInfo) In mstrAttributeInfo
            ' The table name must match what FillDataSetWithAttributeDetails looks up, namely
            ' "tbl" plus the parsed result key.
            Dim lobjDataTable As New DataTable(GetDynamicAttributeTableName(keyData.Value.CommonName))
            With lobjDataTable.Columns
                .Add("HostName")
                .Add("DomainName")
                .Add("Object Name")
                .Add("Fully qualified domain name of object")
                ' The value column is named after the attribute itself, and GetOriginalColumnName
                ' later recovers this name from the table name.
                .Add(keyData.Value.CommonName)
            End With
            objDataset.Tables.Add(lobjDataTable)
        Next


    End Sub

    ''' <summary>
    ''' Returns the name of the temporary table that holds the values of a dynamic attribute
    ''' </summary>
    ''' <param name="strOriginalColumnName">The attribute name</param>
    Private Function GetDynamicAttributeTableName(ByVal strOriginalColumnName As String) As String
        ' Inverse of GetOriginalColumnName; the three-character prefix must stay in step with the
        ' Remove(0, 3) there.
        Return "tbl" & strOriginalColumnName
    End Function

    ''' <summary>
    ''' this method is used by the consolidation method to remove the prefix tbl from the dynamic attribute table names.
    ''' </summary>
    ''' <param name="strStaticAttributeName">The table name</param>
    Private Function GetOriginalColumnName(ByVal strStaticAttributeName As String) As String
        ' Removes the first three characters; a name shorter than three characters makes
        ' String.Remove throw ArgumentOutOfRangeException.
        Return strStaticAttributeName.Remove(0, 3)
    End Function

#End Region


    ''' <summary>
    ''' Only sets the flag; PrepareReport checks it before each object and again when choosing the
    ''' final status.
    ''' </summary>
    Private Sub UserClicksCancel() Handles objStatusUpdater.OnCancelClicked
        mblnOnCancelClicked = True
    End Sub

End Class

End Namespace
