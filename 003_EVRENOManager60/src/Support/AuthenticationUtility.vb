' Describes directory attributes for reporting and turns raw attribute values into display-ready
' values. AttributeInfo records are built from a schema property object or from database rows, and
' are usually keyed by LDAP name in a dictionary. That dictionary is passed to the
' AttributeResultParser base constructor. Parse then looks up each raw result's key to find its
' syntax, gets a field type through GetDataBaseFieldType, and converts each value, or each element
' of an object array, through ActiveDirectoryObjectParser. Most failures are logged and come back
' as Nothing or False rather than being rethrown.
Imports System.DirectoryServices
Imports System.DirectoryServices.ActiveDirectory

Imports EvrenoReporting

Namespace Support

    ''' <summary>
    ''' One record per directory attribute. Because it inherits the parser, a record built with the
    ''' lookup dictionary can also parse result sets.
    ''' </summary>
    Public Class AttributeInfo
        Inherits AttributeResultParser

        ''' <summary>
        ''' Module tag passed as the source name in every log entry this class writes.
        ''' </summary>
        Private Const strMODULENAME As String = "EVRENO.Support.AttributeInfo"

        ''' <summary>
        ''' Kept as a string and copied unchanged from the caller or from the Priority column.
        ''' </summary>
        Public Priority As String
        Public CommonName As String
        Public LDAPName As String

        Public IsInGlobalCatalog As Boolean
        Public IsSingleValued As Boolean
        ''' <summary>
        ''' Drives both the display field type and the storage field type chosen in
        ''' GetDataBaseFieldType.
        ''' </summary>
        Public Syntax As System.DirectoryServices.ActiveDirectory.ActiveDirectorySyntax

        ''' <summary>
        ''' Only this constructor gives Parse its lookup dictionary. An instance made with the
        ''' parameterless constructor leaves it Nothing, so Parse logs an error and returns Nothing.
        ''' </summary>
        Public Sub New(ByVal IndexedAttributeInfo As Dictionary(Of String, AttributeInfo))
            MyBase.New(IndexedAttributeInfo)
        End Sub

        Public Sub New()
        End Sub


        ''' <summary>
        ''' Builds a record from names alone. Syntax keeps the enum's default value and both Boolean
        ''' flags stay False, so the field types derived later reflect that default rather than the
        ''' real syntax.
        ''' </summary>
        Public Shared Function GetObject(ByVal strAttributePriority As String, ByVal strAttributeCommonName As String, ByVal strAttributeLDAPName As String) As AttributeInfo
            Dim attributeInfo As New AttributeInfo
            With attributeInfo
                .CommonName = strAttributeCommonName
                .LDAPName = strAttributeLDAPName
                .Priority = strAttributePriority
            End With
            Return attributeInfo
        End Function

        ''' <summary>
        ''' Attribute is typed Object, so member access is late bound. Any object exposing Name,
        ''' CommonName, IsInGlobalCatalog, IsSingleValued and Syntax works, such as an
        ''' ActiveDirectorySchemaProperty. A missing member fails only at run time.
        ''' </summary>
        Public Shared Function GetObject(ByVal Attribute As Object, ByVal strPriority As String) As AttributeInfo
            Dim objAttributeInfo As New AttributeInfo
            Try
                'Modified to Add AD functionality
                With objAttributeInfo
                    .LDAPName = Attribute.Name
                    .CommonName = Attribute.CommonName
                    .IsInGlobalCatalog = Attribute.IsInGlobalCatalog
                    .IsSingleValued = Attribute.IsSingleValued
                    .Syntax = Attribute.Syntax
                    .Priority = strPriority
                End With
                Return objAttributeInfo
            Catch objActiveDirectoryServerDownException As System.DirectoryServices.ActiveDirectory.ActiveDirectoryServerDownException
                ReportDatabaseUtilities.WriteToLog(Err().Number, "ActiveDirectoryServerDownException - " & objActiveDirectoryServerDownException.Message, strMODULENAME, "GetObject-Adproperty")
            Catch ex As Exception
                ReportDatabaseUtilities.WriteToLog(Err().Number, ex.Message, strMODULENAME, "GetObject-Adproperty")
            End Try
            Return Nothing
        End Function

        ''' <summary>
        ''' Loads attribute rows ordered by common name, optionally limited to one custom report.
        ''' colAttributes is replaced only when at least one row was read, and then the result is
        ''' True. If the connection or recordset does not open, or no rows match, colAttributes is
        ''' left untouched and the Boolean's default False is returned.
        ''' </summary>
        Public Shared Function RetrieveAttributeDataFromDataBase(ByVal strDBPath As String, ByVal strTableName As String, ByRef colAttributes As Dictionary(Of String, AttributeInfo), Optional ByVal strReportName As String = Nothing) As Boolean
            Dim _Connection As Object = Nothing : Dim _RecordSet As Object = Nothing
            Dim strSQL As String
            Dim _AttributeObject As AttributeInfo
            Dim objAttributes As Dictionary(Of String, AttributeInfo) = Nothing
            Try

                If ReportDatabaseUtilities.OpenConnection(_Connection, strDBPath) Then
                    strSQL = "Select * from [" & strTableName & " ] ORDER BY [Attribute Common Name]"
                    If Not strReportName Is Nothing Then
                        ' The report name is wrapped by Quotes before being placed in the WHERE
                        ' clause. The table name is inserted inside square brackets in both
                        ' statements.
                        strSQL = "Select * from [" & strTableName & " ] where [Custom Report Name] =" & ReportDatabaseUtilities.Quotes(strReportName) & " ORDER BY [Attribute Common Name] "
                    End If

                    If ReportDatabaseUtilities.OpenRecordSet(_RecordSet, strSQL, _Connection, EvrenoConstants.CursorType.adOpenDynamic, EvrenoConstants.RecordsetLockType.adLockPessimistic, EvrenoConstants.CursorLocation.adUseServer) Then
                        ' State is read late bound. A nonzero value converts to True and is taken
                        ' to mean the recordset is open.
                        If _RecordSet.State Then
                            objAttributes = New Dictionary(Of String, AttributeInfo)
                            While Not _RecordSet.Eof
                                _AttributeObject = New AttributeInfo()
                                With _AttributeObject
                                    .CommonName = _RecordSet("Attribute Common Name").Value
                                    .LDAPName = _RecordSet("Attribute LDAP Name").Value
                                    .Priority = _RecordSet("Priority").Value
                                    ' The Syntax column holds the enum's integer value, which is
                                    ' converted with CInt and then stored as the enum.
                                    .Syntax = CInt(_RecordSet("Syntax").Value)
                                    .IsInGlobalCatalog = _RecordSet("IsInGlobalCatalog").Value
                                    .IsSingleValued = _RecordSet("IsSingleValued").Value
                                End With
                                ' Keyed by LDAP name. A duplicate LDAP name makes Add throw, which
                                ' is caught below, so the whole call returns False and no rows are
                                ' handed back.
                                objAttributes.Add(_AttributeObject.LDAPName, _AttributeObject)
                                _RecordSet.MoveNext()
                            End While
                        End If
                    End If
                End If
                ' The Count check means an empty table or filter yields False rather than an empty
                ' dictionary.
                If Not objAttributes Is Nothing AndAlso objAttributes.Count > 0 Then
                    colAttributes = objAttributes
                    Return True
                End If
            Catch ex As Exception
                ReportDatabaseUtilities.WriteToLog(Err().Number, ex.Message, strMODULENAME, "RetrieveAttributeDataFromDataBase")
                Return False
            Finally
                ' Finally runs on every path, including after the Return statements, so the
                ' recordset and connection are always closed.
                ReportDatabaseUtilities.CloseRecordset(_RecordSet, True)
                ReportDatabaseUtilities.CloseConnection(_Connection)
            End Try


        End Function


        ''' <summary>
        ''' Returns the List of Common Names for the User Selected Attributes
        ''' </summary>
        ''' <param name="strDBPath"></param>
        ''' <param name="strTableName"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function CommonNamesFromCustomDBForReportName(ByVal strDBPath As String, ByVal strTableName As String, ByVal strReportName As String) As List(Of String)
            ' Returns Nothing both when no rows match the report and when reading fails. Otherwise
            ' it returns one common name per stored attribute.
            Try
                Dim objAttributes As Dictionary(Of String, AttributeInfo) = Nothing
                If RetrieveAttributeDataFromDataBase(strDBPath, strTableName, objAttributes, strReportName) Then
                    'Ability to Run the Report with multiple Attribute values

                    Dim listAttributes As New List(Of String)
                    For Each attr As KeyValuePair(Of String, AttributeInfo) In objAttributes
                        listAttributes.Add(attr.Value.CommonName)
                    Next

                    Return listAttributes
                End If
            Catch ex As Exception
                ReportDatabaseUtilities.WriteToLog(Err().Number, ex.Message, strMODULENAME, "")
            End Try
            Return Nothing
        End Function

        ''' <summary>
        ''' Returns the common name, or an empty string when it is Nothing or empty. A Nothing
        ''' argument throws.
        ''' </summary>
        Public Shared Function GetDisplayName(ByVal AttributeInfo As AttributeInfo) As String
            If Not String.IsNullOrEmpty(AttributeInfo.CommonName) Then
                Return AttributeInfo.CommonName
            Else
                Return String.Empty
            End If
        End Function

        ''' <summary>
        ''' Holds two separate mappings. With False it returns the type used for showing values;
        ''' with True it returns the type used for storing them. For example, Int64 maps to Text for
        ''' display but Memo for storage, and Bool maps to Boolean for display but Text for storage.
        ''' </summary>
        Public Shared Function GetDataBaseFieldType(ByVal AttributeSyntax As System.DirectoryServices.ActiveDirectory.ActiveDirectorySyntax, ByVal IsForDataBaseOperation As Boolean) As Common.ReportFieldTypeEnum
            If Not IsForDataBaseOperation Then

                Select Case AttributeSyntax

                    Case ActiveDirectorySyntax.Bool
                        Return Common.ReportFieldTypeEnum.FieldTypeBoolean

                    Case ActiveDirectorySyntax.CaseExactString, ActiveDirectorySyntax.CaseIgnoreString, ActiveDirectorySyntax.NumericString, ActiveDirectorySyntax.DirectoryString, _
                        ActiveDirectorySyntax.OctetString, ActiveDirectorySyntax.SecurityDescriptor, ActiveDirectorySyntax.Int64, ActiveDirectorySyntax.Oid, _
                        ActiveDirectorySyntax.DN, ActiveDirectorySyntax.DNWithBinary, ActiveDirectorySyntax.DNWithString, ActiveDirectorySyntax.IA5String, _
                        ActiveDirectorySyntax.PrintableString, ActiveDirectorySyntax.Sid, ActiveDirectorySyntax.AccessPointDN, ActiveDirectorySyntax.ORName, _
                        ActiveDirectorySyntax.PresentationAddress, ActiveDirectorySyntax.ReplicaLink
                        Return Common.ReportFieldTypeEnum.FieldTypeText

                    Case ActiveDirectorySyntax.Int, ActiveDirectorySyntax.Enumeration
                        Return Common.ReportFieldTypeEnum.FieldTypeNumeric

                    Case ActiveDirectorySyntax.GeneralizedTime, ActiveDirectorySyntax.UtcTime
                        Return Common.ReportFieldTypeEnum.FieldTypeDate

                    ' Any syntax not listed above is logged and then displayed as text.
                    Case Else
                        ReportDatabaseUtilities.WriteToLog(0, "other syntax type entered ", "EVRENO.Support.AttributeInfo", "GetDataBaseFieldType")
                        Return Common.ReportFieldTypeEnum.FieldTypeText
                End Select

            Else
                Return GetStorageFieldType(AttributeSyntax)
            End If
        End Function

        ''' <summary>
        ''' Storage mapping. CaseExactString and any other unlisted syntax fall to Text through Case
        ''' Else without a log entry, unlike the display mapping.
        ''' </summary>
        Private Shared Function GetStorageFieldType(ByVal syntax As System.DirectoryServices.ActiveDirectory.ActiveDirectorySyntax) As Common.ReportFieldTypeEnum
            Select Case syntax

                Case ActiveDirectorySyntax.CaseIgnoreString, ActiveDirectorySyntax.DirectoryString, ActiveDirectorySyntax.OctetString, _
                     ActiveDirectorySyntax.Int64, ActiveDirectorySyntax.DN, ActiveDirectorySyntax.DNWithBinary, ActiveDirectorySyntax.DNWithString, ActiveDirectorySyntax.PresentationAddress

                    Return Common.ReportFieldTypeEnum.FieldTypeMemo

                Case ActiveDirectorySyntax.Bool

                    Return Common.ReportFieldTypeEnum.FieldTypeText

                Case ActiveDirectorySyntax.UtcTime, ActiveDirectorySyntax.GeneralizedTime

                    Return Common.ReportFieldTypeEnum.FieldTypeDate

                Case ActiveDirectorySyntax.Int, ActiveDirectorySyntax.Enumeration

                    Return Common.ReportFieldTypeEnum.FieldTypeNumeric

                Case Else

                    Return Common.ReportFieldTypeEnum.FieldTypeText

            End Select
        End Function
    End Class

    ''' <summary>
    ''' Holds the attribute lookup used by Parse. Its keys must match the keys of the raw result
    ''' dictionaries passed to Parse.
    ''' </summary>
    Public MustInherit Class AttributeResultParser
        Private strMODULENAME As String = "AttributeResultParser-Support"
        ''' <summary>
        ''' Public and settable, so it can be replaced after construction. Parse reads it on every
        ''' call.
        ''' </summary>
        Public _IndexedAttributeInfo As Dictionary(Of String, AttributeInfo)

        Public Sub New()
        End Sub
        Public Sub New(ByVal IndexedAttributeInfo As Dictionary(Of String, AttributeInfo))
            _IndexedAttributeInfo = IndexedAttributeInfo
        End Sub


        ''' <summary>
        ''' Produces a new dictionary with one entry per raw entry. IsCommonNameToBeReturnedAsKey
        ''' chooses whether output keys are common names or the original raw keys. A Nothing input
        ''' returns Nothing.
        ''' </summary>
        Public Function Parse(ByVal UnParsedAttributeResults As Dictionary(Of String, Object), ByVal IsCommonNameToBeReturnedAsKey As Boolean) As Dictionary(Of String, Object)
            Dim ParsedAttributeResult As Dictionary(Of String, Object) = Nothing
            Try
                If _IndexedAttributeInfo Is Nothing OrElse _IndexedAttributeInfo.Count < 1 Then
                    ' Thrown inside the Try and caught immediately below, so the caller sees only
                    ' a log entry and a Nothing result.
                    Throw New ArgumentNullException("_IndexedAttributeInfo Should not be null")
                End If

                If Not UnParsedAttributeResults Is Nothing Then
                    ParsedAttributeResult = New Dictionary(Of String, Object)

                    For Each UnParsedAttributeResult As KeyValuePair(Of String, Object) In UnParsedAttributeResults
                        Dim attributeKey As String = String.Empty
                        ' IIf evaluates both branches, so the lookup runs even when the flag is
                        ' False. A raw key missing from the lookup throws KeyNotFoundException and
                        ' the whole Parse returns Nothing. Two raw keys sharing one common name
                        ' also make Add throw.
                        attributeKey = CStr(IIf(IsCommonNameToBeReturnedAsKey, _IndexedAttributeInfo(UnParsedAttributeResult.Key).CommonName, UnParsedAttributeResult.Key))
                        ' Entries with null values are kept as Nothing, so every raw key still
                        ' appears in the output.
                        If Not UnParsedAttributeResult.Value Is Nothing Then
                            Dim AttributeSyntax As System.DirectoryServices.ActiveDirectory.ActiveDirectorySyntax = _IndexedAttributeInfo(UnParsedAttributeResult.Key).Syntax
                            Dim DisplayType As Common.ReportFieldTypeEnum = AttributeInfo.GetDataBaseFieldType(AttributeSyntax, False)
                            ParsedAttributeResult.Add(attributeKey, GetRelevantDisplayData(attributeKey, UnParsedAttributeResult.Value, DisplayType, AttributeSyntax))
                        Else
                            ParsedAttributeResult.Add(attributeKey, Nothing)
                        End If
                    Next
                End If
                Return ParsedAttributeResult
            Catch ex As Exception
                ReportDatabaseUtilities.WriteToLog(Err().Number, ex.Message, strMODULENAME, "Parse")
            End Try
            Return Nothing
        End Function

        ''' <summary>
        ''' Only a value whose exact type is Object() is converted element by element. Any other
        ''' array type, such as Byte(), is passed whole to ParseDataType. Elements are replaced
        ''' inside the same array instance, so the caller's input array is altered.
        ''' </summary>
        Private Function GetRelevantDisplayData(ByVal attributeKey As String, ByVal AttributeValue As Object, ByVal AttributeSyntaxDisplayEnum As Common.ReportFieldTypeEnum, ByVal AttributeSyntax As System.DirectoryServices.ActiveDirectory.ActiveDirectorySyntax) As Object
            Try
                If AttributeValue.GetType Is GetType(Object()) Then
                    AttributeValue = CType(AttributeValue, Array)
                    For Index As Integer = 0 To AttributeValue.Length - 1
                        AttributeValue(Index) = ParseDataType(attributeKey, AttributeValue(Index), AttributeSyntaxDisplayEnum, AttributeSyntax)
                    Next
                    Return AttributeValue
                Else
                    Return ParseDataType(attributeKey, AttributeValue, AttributeSyntaxDisplayEnum, AttributeSyntax)
                End If
            Catch ex As Exception
                ReportDatabaseUtilities.WriteToLog(Err().Number, ex.Message, strMODULENAME, "GetRelevantDisplayData")
            End Try
            Return Nothing
        End Function

        ''' <summary>
        ''' Converts one value through ActiveDirectoryObjectParser.Parse. A cast failure is logged
        ''' together with the attribute key. Any failure turns only this value into Nothing, unlike
        ''' Parse, where one bad key discards the whole result.
        ''' </summary>
        Private Function ParseDataType(ByVal attributeKey As String, ByVal AttributeValue As Object, ByVal AttributeSyntaxDisplayEnum As Common.ReportFieldTypeEnum, ByVal AttributeSyntax As System.DirectoryServices.ActiveDirectory.ActiveDirectorySyntax) As Object
            Dim DataTypeParsedAttributeValue As Object = Nothing
            Try
                DataTypeParsedAttributeValue = ActiveDirectoryObjectParser.Parse(AttributeValue, AttributeSyntax, False, attributeKey)
            Catch ex As InvalidCastException
                ReportDatabaseUtilities.WriteToLog(Err().Number, "InvalidCastException Occurred for " & attributeKey & " ." & ex.Message, strMODULENAME, "ParseDataType")
                DataTypeParsedAttributeValue = Nothing
            Catch ex As Exception
                ReportDatabaseUtilities.WriteToLog(Err().Number, ex.Message, strMODULENAME, "ParseDataType")
                DataTypeParsedAttributeValue = Nothing
            End Try
            Return DataTypeParsedAttributeValue
        End Function


    End Class

End Namespace
