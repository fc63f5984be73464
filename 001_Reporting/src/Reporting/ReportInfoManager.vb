Namespace Reporting
''' <summary>
''' Reports are keyed by their lower-cased ReportIdentifier, so lookups ignore the case of the
''' identifier.
''' </summary>
Friend Class ReportInfoManager

    ' Reports are identified by the ReportIdentifier value which needs to be unique in the system.

    Private mReportInfoCollection As Collection

    ' Adds the report information object to the collection when no report with the same identifier is present.
    Public Function AddReportInfo(ByRef objReportInfo As ReportInfo) As Boolean
        On Error Resume Next

        Dim bFunctionSucceeded As Boolean = False
        Dim objTemp As ReportInfo
        Dim strTempID As String

        If objReportInfo Is Nothing Then Return bFunctionSucceeded
        ' The collection is created by the constructor and never here.
        If mReportInfoCollection Is Nothing Then Return bFunctionSucceeded

        ' Matching will be based on report identifier object property
        ' Simulating a case-insensitive match
        strTempID = LCase(objReportInfo.ReportIdentifier)

        Err.Clear()
        ' A failing Item lookup means the key is absent. Only then is the object added. A
        ' duplicate identifier returns False and leaves the stored object in place.
        objTemp = mReportInfoCollection.Item(strTempID)
        If Err.Number <> 0 Then
            Err.Clear()
            mReportInfoCollection.Add(objReportInfo, strTempID)
            bFunctionSucceeded = True
        End If

        Return bFunctionSucceeded
    End Function

    ' Removes the report information object with the given identifier from the collection.
    Public Function RemoveReportInfo(ByVal strReportIdentifier As Object) As Boolean
        On Error Resume Next

        Dim bFunctionSucceeded As Boolean

        bFunctionSucceeded = False

        If Len(Trim(CStr(strReportIdentifier))) = 0 Then Return bFunctionSucceeded

        If mReportInfoCollectionIsInitialized() = False Then Return bFunctionSucceeded

        Err.Clear()
        mReportInfoCollection.Remove(LCase(strReportIdentifier))
        ' Succeeds only when Remove raised no error, meaning the key existed.
        If Err.Number = 0 Then bFunctionSucceeded = True
        Err.Clear()
        Return bFunctionSucceeded

    End Function

    ' Search and return the report Info object based on the report identifier
    Public Function GetReportInfoObject(ByRef strReportIdentifier As String, ByRef ReferenceToReportInfoObject As ReportInfo) As Boolean

        On Error Resume Next
        ReferenceToReportInfoObject = Nothing
        GetReportInfoObject = False

        If Len(Trim(strReportIdentifier)) = 0 Then Return False
        If mReportInfoCollectionIsInitialized() = False Then Return False
        Dim objTemp As ReportInfo = Nothing

        ' Under Resume Next a missing key leaves objTemp as Nothing, so the function returns
        ' False.
        objTemp = mReportInfoCollection.Item(LCase(strReportIdentifier))
        If objTemp Is Nothing = False Then
            ReferenceToReportInfoObject = objTemp
            GetReportInfoObject = True
        End If
    End Function

    Public Sub New()

        ' Initialize the report information collection
        If mReportInfoCollection Is Nothing = True Then mReportInfoCollection = New Collection

    End Sub

    ''' <summary>
    ''' An empty collection counts as not initialized, so Remove, Get and Set return False on a
    ''' manager with no reports.
    ''' </summary>
    Private Function mReportInfoCollectionIsInitialized() As Boolean

        mReportInfoCollectionIsInitialized = False
        If mReportInfoCollection Is Nothing = True Then
            ' Do nothing
        ElseIf mReportInfoCollection.Count = 0 Then
            ' Do nothing
        Else
            mReportInfoCollectionIsInitialized = True
        End If

    End Function

    ' Control and retrieve report state information
    Public Function GetReportState(ByVal strReportID As String, ByVal ReportTypeValue As EVRENOManager60.Support.Common.ReportTypeEnum, ByRef ReportStateValue As ReportInfo.ReportStatus) As Boolean
        On Error GoTo LogErrorAndReturn

        ' The report state is being collected from the report info collection

        ' Read forward this collection to find if the state is a closed state
        Dim iCounter As Integer
        Dim bFunctionSucceeded As Boolean = False

        GetReportState = False
        ReportStateValue = ReportInfo.ReportStatus.ReportStateUnknown

        If ReportTypeValue = EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeUnknown Then Return GetReportState

        If mReportInfoCollectionIsInitialized() = False Then Return GetReportState

        ' Collection indexes run from 1. Entries match on ReportType and ReportID, not on the
        ' lower-cased key.
        For iCounter = 1 To mReportInfoCollection.Count
            If mReportInfoCollection.Item(iCounter).ReportType = ReportTypeValue Then
                ' ReportID is compared as given and is not lower-cased.
                If mReportInfoCollection.Item(iCounter).ReportID = strReportID Then
                    ReportStateValue = mReportInfoCollection.Item(iCounter).ReportState

                    bFunctionSucceeded = True

                    ' If you find an open state then return - This is important
                    If ReportStateValue = ReportInfo.ReportStatus.ReportStateOpen Then Exit For
                End If
            End If
        Next

ReturnResult:
        Return bFunctionSucceeded

LogErrorAndReturn:
        ' Any error is logged and the function returns False.
        StartupHelpers.WriteToLog(Err.Number, Err.Description, "ReportInfoManager", "GetReportState", "")
        bFunctionSucceeded = False
        Resume ReturnResult

    End Function


    Public Function SetReportState(ByVal strReportIdentifier As String, ByVal ReportStateValue As ReportInfo.ReportStatus) As Boolean
        On Error Resume Next

        Dim bFunctionSucceeded As Boolean
        bFunctionSucceeded = False

        Dim iTempState As Short
        Dim objTemp As ReportInfo

        SetReportState = False

        If Len(Trim(strReportIdentifier)) = 0 Then Return bFunctionSucceeded
        If mReportInfoCollectionIsInitialized() = False Then Return bFunctionSucceeded

        Err.Clear()
        objTemp = mReportInfoCollection.Item(LCase(strReportIdentifier))

        If Err.Number = 0 Then
            iTempState = objTemp.OpenCount

            If ReportStateValue = ReportInfo.ReportStatus.ReportStateOpen Then
                ' At 32767 the Short overflows. Resume Next skips the assignment, so the state
                ' still becomes Open and the count stays at 32767.
                iTempState = iTempState + 1
                objTemp.ReportState = ReportStateValue
                objTemp.OpenCount = iTempState
            ElseIf ReportStateValue = ReportInfo.ReportStatus.ReportStateUnknown Then
                iTempState = 0
                If iTempState <> 0 Then
                    objTemp.ReportState = ReportInfo.ReportStatus.ReportStateOpen
                Else
                    objTemp.ReportState = ReportInfo.ReportStatus.ReportStateUnknown
                End If

                objTemp.OpenCount = iTempState
            End If
            bFunctionSucceeded = True

        End If
        SetReportState = bFunctionSucceeded
        Err.Clear()
    End Function

End Class
End Namespace
