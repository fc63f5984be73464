' Makes sure a report database and a per-class table exist, then runs the MelteRio
' SchemaAttributes collector to fill that table with schema attribute rows for one object class.
' CollectSchemaAttributes drives the flow: it prepares the file, skips work when the stored status
' is already Done and no refresh is asked, clears the table on refresh, creates the table if
' absent, and judges success by re-reading the status. Table names come from the class name
' through TableName.
Imports EvrenoReporting
Imports EVRENOManager60.Support.Common
Imports MelteRio.Schema


Namespace BaseClasses


    Public Class SchemaAttributeManager : Implements ISchemaAttributeRelatedReport

        ''' <summary>
        ''' Used as the source tag when errors are written to the log.
        ''' </summary>
        Private strClassName As String = "BaseClasses-SchemaAttributeManager"
        Private strReportID_SchemaAttributeEnumeration As String = "AttributeEnumeration"
        Private strSchemaAttributesSuffix As String = "SchemaAttributes"

#Region "COM Implementation of interface ISchemaAttributeRelatedReport"
        ''' <summary>
        ''' Passes straight through to the shared status lookup for this report, domain and host.
        ''' </summary>
        ReadOnly Property GetSchemaAttributesStatus(ByVal strDataBasePath As String,
                                                    ByVal strReportID As String,
                                                    ByVal strDomainName As String,
                                                    ByVal strHostName As String) As String
            Get
                Dim strStatus As String = ReportDatabaseUtilities.GetReportStatus(strReportID, strDataBasePath, strDomainName, strHostName)

                Return strStatus

            End Get
        End Property

        ''' <summary>
        ''' Returns True only when the stored status is Done, either before collection (without
        ''' refresh) or after it; an exception is logged and returns False. The comparison with Done
        ''' is case-sensitive.
        ''' </summary>
        Public Function CollectSchemaAttributes(ByVal strDCName As String,
                                                ByVal strDomainName As String,
                                                ByVal strUserName As String,
                                                ByVal strPassWord As String,
                                                ByVal strObjectClassName As String,
                                                ByVal strReportID As String,
                                                ByVal strDBPath As String,
                                                Optional ByVal blnRefresh As Boolean = False,
                                                Optional ByVal blnSchedule As Boolean = False) As Boolean Implements ISchemaAttributeRelatedReport.CollectSchemaAttributes

            ' Makes sure the file and its default tables exist before the status is read.
            CheckDB(strDBPath)

            Dim blnStatus As Boolean

            Dim strStatus As String = GetSchemaAttributesStatus(strDBPath, strReportID, strDomainName, strDCName)

            If blnRefresh = False And String.Compare(strStatus, "Done", False) = 0 Then
                blnStatus = True
                Return blnStatus
            End If

            Try
                Const IsTaskMode As Boolean = False

                ' e.g. class User gives tblUser; this same name is cleared, created if needed and
                ' handed to the collector.
                Dim strTableName As String = Me.TableName(strObjectClassName)

                If blnRefresh = True Then
                    ' Called with an empty filter, so the clear is not limited to this domain or
                    ' host.
                    Call ReportDatabaseUtilities.Zap(strTableName, strDBPath, "")
                End If

                ' Runs after the clear and before collection so the collector has a table to write
                ' into.
                CreateTableToAppropriateClassIfNeeded(strObjectClassName, strDBPath, strTableName)

                Dim objSchemaAttributes As New SchemaAttributes(strDCName, strDomainName, strUserName, strPassWord, strObjectClassName)
                objSchemaAttributes.DBPath = strDBPath
                objSchemaAttributes.ReportID = strReportID
                objSchemaAttributes.ReportName = strReportID_SchemaAttributeEnumeration

                ' IsTaskMode is fixed to False, so the mandatory-only flag is always off here.
                objSchemaAttributes.IsMandatoryPropertiesOnly = IsTaskMode
                objSchemaAttributes.CollectionType = CollectionTypeEnum.conCollectNormalMode

                objSchemaAttributes.TableName = strTableName
                objSchemaAttributes.CollectData(False)

                ' Success is judged from the status row the collector leaves, not from a value
                ' returned by CollectData.
                strStatus = GetSchemaAttributesStatus(strDBPath, strReportID, strDomainName, strDCName)
                blnStatus = strStatus = "Done"

                Return blnStatus

            Catch ex As Exception
                ReportDatabaseUtilities.WriteToLog(Err.Number, ex.Message, strClassName, "CollectSchemaAttributes")
            End Try

            Return blnStatus
        End Function
#End Region

#Region "Private Methods"
        Private Function CheckDB(ByVal strDBPath As String) As Boolean


            ' When the file cannot be created, the function returns its own unset value, False.
            If ReportDatabaseUtilities.CreateMDB(strDBPath) = False Then Return CheckDB

            Dim adoDBConn As Object = Nothing

            If ReportDatabaseUtilities.OpenConnection(adoDBConn, strDBPath) Then
                ReportDatabaseUtilities.CreateDefaultTables(adoDBConn)
            End If

            ReportDatabaseUtilities.CloseConnection(adoDBConn)

        End Function

        Private Sub CreateTableToAppropriateClassIfNeeded(ByVal strObjectClassName As String, ByVal strDBPath As String, ByVal strTableName As String)

            Dim adoDBConn As Object = Nothing

            Try
                ' The table is created only when the list is missing or lacks the name, so
                ' repeated calls leave existing data alone.
                Dim tableList = GetTablesFromDataBase(strDBPath)

                'Check table existence ' if not, create the table 
                If tableList Is Nothing OrElse Not tableList.Contains(strTableName) Then

                    If ReportDatabaseUtilities.OpenConnection(adoDBConn, strDBPath) Then
                        ' DomainName and HostName come first like the other report tables,
                        ' followed by the target host and per-attribute columns.
                        adoDBConn.execute("Create Table [" & strTableName & "]  ([DomainName] Text(25), [HostName] Text(255), [TargetHostName] Text(255), [Attribute LDAP Name] Text(255),[Attribute Common Name] Text(255),[Priority] Text(10),[IsInGlobalCatalog] YesNo,[IsSingleValued] YesNo,[Syntax] Integer)", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
                    End If

                End If

            Catch ex As Exception
                ' Failures are logged rather than thrown, so the caller goes on to collection even
                ' if the table was not created.
                ReportDatabaseUtilities.WriteToLog(Err.Number, ex.Message, strClassName, "CreateTableToAppropriateClassIfNeeded")
            Finally
                ReportDatabaseUtilities.CloseConnection(adoDBConn)
            End Try

        End Sub


#End Region

#Region "Helper methods"

        ReadOnly Property TableName(ByVal strObjectDisplayName As String) As String
            Get
                ' e.g. User gives tblUser.
                Dim strTableNameForTheObjectClass As String = "tbl" & strObjectDisplayName
                Return strTableNameForTheObjectClass
            End Get
        End Property

        ReadOnly Property MyReportID(ByVal strObjectName As String) As String
            Get
                ' e.g. User gives User-SchemaAttributes.
                Dim strMyReportID As String = strObjectName & "-" & strSchemaAttributesSuffix
                Return strMyReportID
            End Get
        End Property

#End Region


    End Class

End Namespace
