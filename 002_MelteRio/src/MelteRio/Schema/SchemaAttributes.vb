' Reads the attribute definitions of one Active Directory schema class from a named domain
' controller and writes them as rows to a database table. CollectData opens a status dialog that
' calls PrepareReport back by name; PrepareReport calls GetAttributes, which reports progress
' through the same status updater, and passes the resulting dictionary to FillToDataBase.
' Connection details are fixed by the constructor, while the report, database, table, collection
' type and mandatory-only settings come from properties and must be set before CollectData runs.
' Failures are logged and the report is marked "E", and a completed fill marks it "D".
Imports System.DirectoryServices
Imports System.DirectoryServices.ActiveDirectory

Imports EVRENOManager60
Imports ActiveDirectory

Namespace MelteRio.Schema
    Public Class SchemaAttributes
        ''' <summary>
        ''' Passed as the module identifier to every WriteToLog, SetErrorInfo call made here.
        ''' </summary>
        Private Const ModuleName As String = "EVRENODataCOM-Schema"
        Private mstrDCName As String
        Private mstrDomainName As String
        Private mstrUserName As String
        Private mstrPassword As String
        Private mstrObjectClassName As String
        ''' <summary>
        ''' Created anew by each CollectData call and shared by GetAttributes and PrepareReport, so
        ''' GetAttributes needs CollectData to have run first; otherwise its first ReportProgress
        ''' call fails and ends in its general error path, which returns Nothing.
        ''' </summary>
        Private WithEvents objStatusUpdater As Support.StatusUpdater = Nothing
        Private mstrReportName As String
        Private mstrReportID As String
        Private mstrDBPath As String
        Private mstrTableName As String
        Private mCollectionType As Support.Common.CollectionTypeEnum
        Private mIsMandatoryPropertiesOnly As Boolean
        ''' <summary>
        ''' These names are filtered only from optional properties; they still count towards the
        ''' progress total but never reach the dictionary.
        ''' </summary>
        Private mstrRestrictedAttributes As New List(Of String)(New String() {"allowedAttributes", "allowedAttributesEffective", "allowedChildClassesEffective", "allowedChildClasses"})

        Public Property ReportID() As String
            Get
                Return mstrReportID
            End Get
            Set(ByVal value As String)
                mstrReportID = value
            End Set
        End Property

        Public Property ReportName() As String
            Get
                Return mstrReportName
            End Get
            Set(ByVal value As String)
                mstrReportName = value
            End Set
        End Property

        Public Property DBPath() As String
            Get
                Return mstrDBPath
            End Get
            Set(ByVal value As String)
                mstrDBPath = value
            End Set
        End Property


        Public Property TableName() As String
            Get
                Return mstrTableName
            End Get
            Set(ByVal value As String)
                mstrTableName = value
            End Set
        End Property

        ''' <summary>
        ''' When True, optional properties are neither counted for progress nor collected.
        ''' </summary>
        Public Property IsMandatoryPropertiesOnly() As Boolean
            Get
                Return mIsMandatoryPropertiesOnly
            End Get
            Set(ByVal value As Boolean)
                mIsMandatoryPropertiesOnly = value
            End Set
        End Property

        ''' <summary>
        ''' None makes GetAttributes return the full dictionary; Array and GenericList make it
        ''' return only the attribute names.
        ''' </summary>
        Public Property CollectionType() As Support.Common.CollectionTypeEnum
            Get
                Return mCollectionType
            End Get
            Set(ByVal value As Support.Common.CollectionTypeEnum)
                mCollectionType = value
            End Set
        End Property


        ''' <summary>
        ''' An empty string fails the same way as Nothing for the DC and class names; domain, user
        ''' and password are stored unchecked.
        ''' </summary>
        Public Sub New(ByVal DCName As String, ByVal DomainName As String, ByVal UserName As String, ByVal PassWord As String, ByVal ObjectClassLDAPName As String)
            If String.IsNullOrEmpty(DCName) Then
                Throw New ArgumentNullException("DCName", "DC name cannot be null")
            End If

            If String.IsNullOrEmpty(ObjectClassLDAPName) Then
                Throw New ArgumentNullException("ObjectClassName", "ObjectClassName cannot be null")
            End If

            mstrDCName = DCName
            mstrDomainName = DomainName
            mstrUserName = UserName
            mstrPassword = PassWord
            mstrObjectClassName = ObjectClassLDAPName
        End Sub

        ''' <summary>
        '''   retrieve schema attributes in asynchronous mode
        ''' </summary>
        Public Sub CollectData(ByVal IsScheduleMode As Boolean)
            ' Replaces any updater left by an earlier call, so progress and closing always target
            ' this run's dialog.
            Me.objStatusUpdater = New Support.StatusUpdater()
            Dim objStatus As New Support.StatusUpdaterInfo
            objStatus.DataCollectorObject = Me
            ' PrepareReport is referenced by this string, so renaming that method breaks the
            ' callback without a compile error.
            objStatus.CallBackProcedureName = "PrepareReport"
            objStatus.StatusUpdaterType = Support.Common.StatusUpdaterTypeEnum.ShowProgressBarWithPercentage
            objStatus.IsCancelButtonNeeded = False
            ' Schedule mode runs the collection synchronously; interactive mode runs it
            ' asynchronously.
            objStatus.ISSynchronousMode = IsScheduleMode
            objStatusUpdater.StatusUpdaterInfo = objStatus
            objStatusUpdater.ShowDialog()
        End Sub

        ''' <summary>
        ''' Report preparation executed in the  status updater thread 
        ''' </summary>
        Public Sub PrepareReport()
            ' The outer Finally closes the dialog on every path, including the Exit Sub and error
            ' exits.
            Try
                Dim colAttributes As Dictionary(Of String, Support.AttributeInfo)
                Try
                    ' The result is held as a Dictionary, which GetAttributes returns only when
                    ' CollectionType is None.
                    colAttributes = GetAttributes(CollectionType, IsMandatoryPropertiesOnly)
                    ' Nothing means GetAttributes already logged the error and marked the report
                    ' "E", so no rows are written.
                    If Not colAttributes Is Nothing Then
                        FillToDataBase(colAttributes, mstrTableName)
                    End If
                    Exit Sub
                Catch ex As System.UnauthorizedAccessException
                    WriteToLog(Err.Number, "Error occured for DC name" & mstrDCName & "Error message - " & ex.Message, ModuleName, "GetAttributes")
                    SetReportCollectionStatus(mstrDomainName, mstrDCName, mstrReportID, mstrReportName, mstrDBPath, "E")
                    SetErrorInfo(mstrDBPath, mstrDCName, mstrDCName, mstrReportID, "Access Denied", Err.Number, ex.Message, ModuleName, "GetAttributes")
                    Exit Sub
                Catch ex As Exception
                    WriteToLog(Err.Number, ex.Message, ModuleName, "PrepareReport")
                    Exit Sub
                End Try
            Finally
                If Not objStatusUpdater Is Nothing Then
                    objStatusUpdater.CloseDialog()
                End If
            End Try
        End Sub

        '''	<summary>
        ''' Retrieves all the attributes appropriate to the classSchema object specified by the name parameter, at the given schema directory context.
        ''' </summary>
        Public Function GetAttributes(ByVal collectionType As Support.Common.CollectionTypeEnum, _
                                 ByVal IsMandatoryPropertiesOnly As Boolean) As Object
            ' Progress runs over mandatory then optional properties. Example: 3 mandatory and 5
            ' optional give a total of 8, so the first message reads "Retrieving 1 of 8" with
            ' Percentage(8, 1), and the last optional one is item 8.
            Dim intMandatotyCount As Integer
            Dim intOptionalCount As Integer
            Dim intTotalAttributes As Integer
            Dim intTotalItemsCount As Integer
            Dim strMessage As String
            Dim strItemDiscription As String
            Dim tempMandatoryProperties As ActiveDirectorySchemaPropertyCollection
            Dim tempOptionalPropperties As ActiveDirectorySchemaPropertyCollection
            Dim tempSchemaProperty As ActiveDirectorySchemaProperty
            Dim dicAttributes As Dictionary(Of String, Support.AttributeInfo) = Nothing
            Dim DirectoryContext As System.DirectoryServices.ActiveDirectory.DirectoryContext = Nothing
            Dim schemaclass As ActiveDirectorySchemaClass = Nothing
            Dim colkeys As List(Of String)
            Try
                strMessage = "Retrieving attributes from " & UCase(mstrDCName)
                strItemDiscription = "Please wait..."
                objStatusUpdater.ReportProgress(strMessage, strItemDiscription, 0)
                ' When no context is returned, or no class is found, dicAttributes stays Nothing:
                ' None then returns Nothing, and any other collection type fails on reading its
                ' Keys and goes to the general catch.
                DirectoryContext = SelectSuitableConnectionFormat(mstrDCName, mstrUserName, mstrPassword)
                If Not DirectoryContext Is Nothing Then
                    schemaclass = ActiveDirectorySchemaClass.FindByName(DirectoryContext, mstrObjectClassName)
                    If Not schemaclass Is Nothing Then
                        ' Both counts are read before the loops so the total is known for every
                        ' progress message.
                        intOptionalCount = schemaclass.OptionalProperties.Count
                        intMandatotyCount = schemaclass.MandatoryProperties.Count
                        If Not IsMandatoryPropertiesOnly Then
                            intTotalItemsCount = intOptionalCount + intMandatotyCount
                        Else
                            intTotalItemsCount = intMandatotyCount
                        End If
                        ' Sets the dialog's maximum to match the running index passed to
                        ' ReportProgress.
                        objStatusUpdater.TotalItemsCount = intTotalItemsCount
                        'create dictionary containing the attribute details
                        dicAttributes = New Dictionary(Of String, Support.AttributeInfo)

                        'get mandatory attributes
                        tempMandatoryProperties = schemaclass.MandatoryProperties
                        'add to the attribute collection
                        For Each tempSchemaProperty In tempMandatoryProperties
                            intTotalAttributes += 1
                            strMessage = "Retrieving " & intTotalAttributes.ToString & " of " & intTotalItemsCount.ToString & " attributes from " & UCase(mstrDCName)
                            strItemDiscription = Percentage(intTotalItemsCount, intTotalAttributes).ToString & " % completed"
                            objStatusUpdater.ReportProgress(strMessage, strItemDiscription, intTotalAttributes)
                            ' Dictionary.Add throws on a name already present, which sends the
                            ' whole call to the general catch.
                            dicAttributes.Add(tempSchemaProperty.Name, Support.AttributeInfo.GetObject(tempSchemaProperty, "Mandatory"))
                            'dispose all collected 'ActiveDirectorySchemaProperty' objects
                            tempSchemaProperty.Dispose()
                        Next

                        ' Optional properties are read only when mandatory-only is off, matching
                        ' the total computed above.
                        If Not IsMandatoryPropertiesOnly Then
                            tempOptionalPropperties = schemaclass.OptionalProperties
                            For Each tempSchemaProperty In tempOptionalPropperties
                                intTotalAttributes += 1
                                strMessage = "Retrieving " & intTotalAttributes.ToString & " of " & intTotalItemsCount.ToString & " attributes from " & UCase(mstrDCName)
                                strItemDiscription = Percentage(intTotalItemsCount, intTotalAttributes).ToString & " % completed"
                                objStatusUpdater.ReportProgress(strMessage, strItemDiscription, intTotalAttributes)
                                ' A skipped name still advances the counter, so the dictionary can
                                ' hold fewer entries than TotalItemsCount.
                                If Not mstrRestrictedAttributes.Contains(tempSchemaProperty.Name) Then
                                    dicAttributes.Add(tempSchemaProperty.Name, Support.AttributeInfo.GetObject(tempSchemaProperty, "Optional"))
                                End If
                                'dispose all collected 'ActiveDirectorySchemaProperty' objects
                                tempSchemaProperty.Dispose()

                            Next

                        End If
                    End If
                End If
                ' Any non-None type returns the names only, losing the AttributeInfo values.
                If collectionType <> Support.Common.CollectionTypeEnum.None Then
                    colkeys = New List(Of String)(dicAttributes.Keys)
                    Select Case collectionType
                        Case Support.Common.CollectionTypeEnum.Array
                            ' The conversion to an array is done by GetDesiredCollection.
                            Return Support.Common.GetDesiredCollection(colkeys, Support.Common.CollectionTypeEnum.Array)

                        Case Support.Common.CollectionTypeEnum.GenericList
                            Return colkeys

                    End Select
                    ' A collection type other than Array or GenericList reaches this exit and
                    ' returns Nothing.
                    Exit Function
                End If
                Return dicAttributes
            Catch ex As System.UnauthorizedAccessException
                ' Rethrown unchanged so PrepareReport can record it as an access failure.
                Throw
            Catch ex As Exception
                ' Every other failure is logged, the report is marked "E", error info naming the
                ' quoted class is stored, and Nothing is returned.
                WriteToLog(Err.Number, "Error occured for DC name" & mstrDCName & "Error message - " & ex.Message, ModuleName, "GetAttributes")
                SetReportCollectionStatus(mstrDomainName, mstrDCName, mstrReportID, mstrReportName, mstrDBPath, "E")
                SetErrorInfo(mstrDBPath, mstrDCName, mstrDCName, mstrReportID, "Error occured while collecting attributes for" & Space(1) & Quotes(mstrObjectClassName), Err.Number, ex.Message, ModuleName, "GetAttributes")
                Return Nothing
            Finally
                ' The class object is disposed on every exit; each property object was disposed
                ' inside its loop after being converted.
                If Not schemaclass Is Nothing Then
                    schemaclass.Dispose()
                End If


            End Try

        End Function

        ''' <summary>
        ''' write the attributes held in the dictionary to the database table
        ''' </summary>
        Public Sub FillToDataBase(ByVal colAttributes As Dictionary(Of String, Support.AttributeInfo), ByVal strTableName As String)
            ' Held as late-bound Object; OpenConnection and OpenRecordSet fill them through their
            ' first argument.
            Dim dbCon As Object = Nothing
            Dim dbRs As Object = Nothing
            Try
                ' AndAlso stops at the first failed step, so with no dictionary, connection or
                ' recordset nothing is written and no status is set. The table name is placed
                ' directly into the query text.
                If Not colAttributes Is Nothing AndAlso OpenConnection(dbCon, mstrDBPath) AndAlso OpenRecordSet(dbRs, "Select * from " & strTableName, dbCon, DirectoryConstants.CursorType.adOpenDynamic, DirectoryConstants.LockType.adLockPessimistic, DirectoryConstants.CursorLocation.adUseServer) Then
                    Dim selectedAttribute As KeyValuePair(Of String, Support.AttributeInfo)
                    For Each selectedAttribute In colAttributes
                        If Not selectedAttribute.Value Is Nothing Then
                            ' Attributes with SecurityDescriptor syntax are skipped without any
                            ' log entry.
                            If Not selectedAttribute.Value.Syntax = ActiveDirectorySyntax.SecurityDescriptor Then
                                ' Each kept attribute becomes one new row, committed by Update
                                ' before the next one is started.
                                dbRs.Addnew()
                                dbRs("DomainName") = mstrDomainName
                                dbRs("HostName") = mstrDCName
                                ' HostName and TargetHostName both receive the DC name.
                                dbRs("TargetHostName") = mstrDCName
                                dbRs("Attribute LDAP Name") = selectedAttribute.Key
                                dbRs("Attribute Common Name") = selectedAttribute.Value.CommonName
                                dbRs("Priority") = selectedAttribute.Value.Priority
                                dbRs("IsInGlobalCatalog") = selectedAttribute.Value.IsInGlobalCatalog
                                dbRs("IsSingleValued") = selectedAttribute.Value.IsSingleValued
                                dbRs("Syntax") = selectedAttribute.Value.Syntax
                                dbRs.Update()
                            End If
                        Else
                            ' A missing AttributeInfo is logged and recorded as error info, but
                            ' the loop goes on, so the report can still end as "D".
                            WriteToLog(Nothing, "No Info returned for LDAPNAme" & selectedAttribute.Key, ModuleName, "FillToDataBase")
                            SetErrorInfo(mstrDBPath, mstrDCName, mstrDCName, mstrReportID, "Error occured while collecting" & selectedAttribute.Key & " attribute for" & Space(1) & Quotes(mstrObjectClassName), Err.Number, "Try Refreshing afer some time", ModuleName, "FillToDataBase")
                        End If
                    Next
                    ' Reached only after every entry was handled without an exception.
                    SetReportCollectionStatus(mstrDomainName, mstrDCName, mstrReportID, mstrReportName, mstrDBPath, "D")
                End If
                Exit Sub
            Catch ex As Exception
                ' A failure part way through the loop marks the report "E"; rows already updated
                ' are not removed here.
                WriteToLog(Err.Number, ex.Message, ModuleName, "FillToDataBase")
                SetReportCollectionStatus(mstrDomainName, mstrDCName, mstrReportID, mstrReportName, mstrDBPath, "E")
                Exit Sub
            Finally
                ' The recordset is closed before its connection, on both success and failure.
                CloseRecordset(dbRs, True)
                CloseConnection(dbCon)
            End Try

        End Sub


    End Class
End Namespace
