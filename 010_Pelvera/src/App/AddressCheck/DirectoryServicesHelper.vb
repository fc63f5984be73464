' Helpers for a directory and reporting tool: they set up Active Directory lookups (bind an entry,
' find the default naming context, build LDAP filters, open a paged searcher), validate mail
' addresses, zip files with System.IO.Packaging, export a report without user interaction, and
' send mail with an attachment. A directory lookup runs GetDefalutNamingContext, then
' OpenDirectoryEntryObject on the path it returns, then OpenDirectorySearcher with a filter from
' GetLDAPFilterString. SendEmail may call ZipFilesAndFolders, which walks paths through
' AddFilesAndFolder into AddFileToZip. Most methods catch their own exceptions, write them through
' WriteToLogFile and return False or an empty string rather than throwing. Several of those
' methods log to the shared gErrorLogFileName, so it must be set before they run.
Imports System.IO
Imports Pelvera.ReportViewer.Manager
Imports System.IO.Packaging
Imports System.DirectoryServices
Imports System.Windows.Forms
Imports System.Text.RegularExpressions
Imports System.Net.Mail

Namespace App.AddressCheck
Module DirectoryServicesHelper
    ''' <summary>
    ''' Passed as the module part of every log line written from this module; its leading space is
    ''' kept in the log text.
    ''' </summary>
    Const cstrModuleName As String = " Pelvera.DirectoryServices.Common"

    Public gProductLongName As String
    Public gProductShortName As String
    Public gErrorLogFileName As String
    ''' <summary>
    ''' The domain controller that the address book and the name checks search: the server of the
    ''' report's connection. Empty binds serverless, to the machine's own domain.
    ''' </summary>
    Public gServerName As String

    Public Const NT_FORMAT As Short = 0
    Public Const AD_FORMAT As Short = 1

    Private strSource As String

    ''' <summary>
    ''' Creates the searcher but does not run it; the caller calls FindAll or FindOne. Setting
    ''' PageSize makes the search return results in pages of 1000, so a result set larger than the
    ''' server's size limit still comes back in full. If any step throws, for example a null
    ''' PropertiesToLoad in AddRange, the error is logged and False is returned, but
    ''' objDirectorySearcher may already hold the new searcher.
    ''' </summary>
    Public Function OpenDirectorySearcher(ByVal objDirectoryEntry As DirectoryEntry, ByVal SearchScopeMode As SearchScope, ByVal PropertiesToLoad() As String, ByVal FilterString As String, ByRef objDirectorySearcher As DirectorySearcher) As Boolean
        Try
            objDirectorySearcher = New DirectorySearcher(objDirectoryEntry)
            With objDirectorySearcher
                .SearchScope = SearchScopeMode
                .PropertiesToLoad.AddRange(PropertiesToLoad)
                .PageSize = 1000
                .Filter = FilterString
            End With
            Return True
        Catch ex As Exception
            WriteToLogFile(cstrModuleName, "OpenDirectorySearcher", ex.Message, gErrorLogFileName)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Builds a DirectoryEntry for ADsPath. An empty user name uses the constructor without
    ''' credentials, so the process's own identity is used. The constructor does not contact the
    ''' server, so True means the object exists, not that binding worked; bind errors surface later,
    ''' when a property is first read. A null or empty path skips both branches and the function
    ''' ends with its default result, False, leaving objDirectoryEntry untouched. The failure log
    ''' names the path and the user, never the password.
    ''' </summary>
    Public Function OpenDirectoryEntryObject(ByVal ADsPath As String, ByVal strUserName As String, ByVal strPassword As String, ByVal AuthenticationMode As AuthenticationTypes, ByRef objDirectoryEntry As DirectoryEntry) As Boolean
        Try
            If Not String.IsNullOrEmpty(ADsPath) Then
                If strUserName = "" Then
                    objDirectoryEntry = New DirectoryEntry(ADsPath)
                Else
                    objDirectoryEntry = New DirectoryEntry(ADsPath, strUserName, strPassword, AuthenticationMode)
                End If
                Return True
            End If
        Catch ex As Exception
            WriteToLogFile(cstrModuleName, "OpenDirectoryEntryObject  Binding to the object path '" & ADsPath & "' using credential '" & strUserName & "'", Err.Description, gErrorLogFileName)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Appends one line per call, such as "&lt;time&gt;
    ''' &lt;module&gt;-&lt;function&gt;&lt;tab&gt;&lt;message&gt;", with the error number and a tab
    ''' inserted before the message only when ErrorNumber is not 0. The file is opened and closed on
    ''' every call, so nothing stays locked between calls. If writing fails, the user sees a message
    ''' box instead, which blocks until dismissed.
    ''' </summary>
    Public Sub WriteToLogFile(ByVal strModuleName As String, ByVal strFunctionName As String, ByVal strErrorMessage As String, ByVal ErrLogFileName As String, Optional ByVal ErrorNumber As Long = 0)
        Dim objStreamWriter As StreamWriter
        Try
            objStreamWriter = File.AppendText(ErrLogFileName)
            If ErrorNumber = 0 Then
                objStreamWriter.WriteLine(Now.ToString() & Space(3) & strModuleName & "-" & strFunctionName & vbTab & strErrorMessage)
            Else
                objStreamWriter.WriteLine(Now.ToString() & Space(3) & strModuleName & "-" & strFunctionName & vbTab & ErrorNumber & vbTab & strErrorMessage)
            End If
            objStreamWriter.Flush()
            objStreamWriter.Close()
        Catch ex As Exception
            MsgBox("Error occurred while writing to log file: " & vbCrLf & ex.Message, MsgBoxStyle.Information, "")
        Finally
        End Try
    End Sub

    Private Function GetDefalutNamingContextEX(ByVal ServerName As String, ByVal UserName As String, ByVal Password As String) As String
        Dim rootDSEPath As String
        Dim defaultNamingContext As String
        Dim rootDSE As DirectoryEntry
        defaultNamingContext = String.Empty
        rootDSEPath = String.Empty
        rootDSE = Nothing
        Try
            ' An empty server name binds serverless, so the machine's own domain answers.
            If String.IsNullOrEmpty(ServerName) Then
                rootDSEPath = "LDAP://rootDSE"
            Else
                rootDSEPath = "LDAP://" & ServerName & "/rootDSE"
            End If

            If OpenDirectoryEntryObject(rootDSEPath, UserName, Password, AuthenticationTypes.Secure, rootDSE) Then
                ' Reading the property is what actually binds. A bind failure or an absent value
                ' throws here, and the catch below logs it.
                defaultNamingContext = rootDSE.Properties("defaultNamingContext")(0).ToString()
                If Not String.IsNullOrEmpty(defaultNamingContext) Then
                    If String.IsNullOrEmpty(ServerName) Then
                        rootDSEPath = "LDAP://" & defaultNamingContext
                    Else
                        rootDSEPath = "LDAP://" & ServerName & "/" & defaultNamingContext
                    End If
                    rootDSE.Close()
                    rootDSE = Nothing
                End If
            End If
        Catch ex As Exception
            WriteToLogFile(cstrModuleName, "GetDefalutNamingContextEX", ex.Message, gErrorLogFileName)
        Finally
            ' Closes the rootDSE entry on every path where it was not already closed and cleared,
            ' including after an exception. Assigning the result here makes the returned path
            ' whatever rootDSEPath holds at that moment.
            If Not rootDSE Is Nothing Then rootDSE.Close()
            GetDefalutNamingContextEX = rootDSEPath
        End Try

    End Function

    ''' <summary>
    ''' Checks the whole string against one pattern. The local part is either a quoted string or
    ''' letters and digits with the listed symbols, with no doubled dots. The domain is either a
    ''' bracketed IPv4 literal or dotted labels ending in a 2–6 letter suffix. A null address makes
    ''' Regex.IsMatch throw; that is logged and False is returned.
    ''' </summary>
    Friend Function IsValidMailAddress(ByVal strMailAddress As String) As Boolean
        Dim flags As Boolean = False
        Dim SenderList() As String = New String() {}
        Try
            Dim expression As String
            expression = "^(?(" & Chr(34) & ")(" & Chr(34) & ".+?" & Chr(34) & "@)|(([0-9a-zA-Z]((\.(?!\.))|[-!#\$%&'\*\+/=\?\^`\{\}\|~\w])*)(?<=[0-9a-zA-Z])@))(?(\[)(\[(\d{1,3}\.){3}\d{1,3}\])|(([0-9a-zA-Z][-\w]*[0-9a-zA-Z]\.)+[a-zA-Z]{2,6}))$"
            flags = Regex.IsMatch(strMailAddress, expression)
        Catch ex As Exception
            WriteToLogFile(cstrModuleName, "IsValidMailAddress", ex.Message, gErrorLogFileName)
            flags = False
        Finally
            IsValidMailAddress = flags
        End Try
    End Function

    ''' <summary>
    ''' Builds and exports a report from a DataTable with no user interaction. The viewer is
    ''' created, headers are added in dictionary order, page setup is applied, then the report is
    ''' created, loaded and exported, and each step runs only if the one before it succeeded. It
    ''' returns True only when loading succeeded and Export did not throw. A Nothing table is logged
    ''' and gives False without creating a viewer.
    ''' </summary>
    Public Function ShowReportViewerInNonInteractiveMode(ByVal mReportDTable As DataTable, ByVal strTimeStampFolderPath As String, ByVal strExportFormat As String, ByVal strProductLongName As String, ByVal strProductShortVersion As String, ByVal strProductShortName As String, ByVal strErrorLogFileName As String, ByVal strExportPath As String, ByVal strReportName As String, ByVal IsEval As Boolean, ByVal EvalCount As Integer, ByVal ReportHeaders As Dictionary(Of String, String)) As Boolean
        Dim mViewer As Main = Nothing
        Dim IsViewerLoaded As Boolean = False
        Try
            If mReportDTable Is Nothing Then
                WriteToLogFile(cstrModuleName, "ShowReportViewerInNonInteractiveMode", "DataTable object can not be nothing", strErrorLogFileName)
            Else
                ' Shows the wait cursor for the export; nothing in this method restores it.
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
                mViewer = New Main(strProductLongName, strProductShortVersion, strProductShortName, strExportPath, strErrorLogFileName, IsEval, "", EvalCount, False, False, True, False)
                If (Not ReportHeaders Is Nothing) Then
                    For Each item As KeyValuePair(Of String, String) In ReportHeaders
                        mViewer.AddReportHeader(item.Key, item.Value)
                    Next
                End If
                ' Passes fixed page settings: 8.5 by 11, portrait, and 0.25 for each of the four
                ' margins.
                mViewer.SetExportPageSetupSettings(True, 8.5D, 11D, "Portrait", 0.25D, 0.25D, 0.25D, 0.25D)
                If mViewer.CreateReportUsingDataTable(mReportDTable) Then
                    If mViewer.LoadReportViewer Then
                        mViewer.Export(strTimeStampFolderPath, strReportName, strExportFormat, True, "")
                        IsViewerLoaded = True
                    End If
                End If
            End If
        Catch ex As Exception
            WriteToLogFile(cstrModuleName, "ShowReportViewerInNonInteractiveMode", ex.Message, strErrorLogFileName)
            IsViewerLoaded = False
        Finally
            ShowReportViewerInNonInteractiveMode = IsViewerLoaded
        End Try
    End Function

    ''' <summary>
    ''' Recurses through a folder, handing each file to AddFileToZip under its bare file name.
    ''' Subfolder structure is flattened, so "a\x.txt" and "a\b\x.txt" both become part "/x.txt",
    ''' and the later one replaces the earlier. A path that is neither a folder nor a file is
    ''' ignored. Errors are logged and stop only the current folder's walk.
    ''' </summary>
    Private Sub AddFilesAndFolder(ByVal zipItemPath As String, ByVal zip As Package, ByVal strErrorLogFileName As String)
        Dim strFileName As String = ""
        Try
            If Directory.Exists(zipItemPath) Then
                If Directory.GetFiles(zipItemPath).Length > 0 Then
                    For Each filepath As String In Directory.GetFiles(zipItemPath)
                        strFileName = Path.GetFileName(filepath)
                        AddFileToZip(strFileName, filepath, zip, strErrorLogFileName)
                    Next
                End If
                If Directory.GetDirectories(zipItemPath).Length > 0 Then
                    For Each folderName As String In Directory.GetDirectories(zipItemPath)
                        AddFilesAndFolder(folderName, zip, strErrorLogFileName)
                    Next
                End If
            ElseIf File.Exists(zipItemPath) Then
                strFileName = Path.GetFileName(zipItemPath)
                AddFileToZip(strFileName, zipItemPath, zip, strErrorLogFileName)
            End If
        Catch ex As Exception
            WriteToLogFile(cstrModuleName, "AddFilesAndFolder", ex.Message, strErrorLogFileName)
        End Try
    End Sub

    ''' <summary>
    ''' Writes one file as a package part named after zipItemName, with spaces turned into
    ''' underscores: "My Report.pdf" becomes part "/My_Report.pdf". An existing part with that URI
    ''' is deleted first, so CreatePart does not throw on a duplicate name. Any failure, including
    ''' an unreadable file, is logged and the file is left out of the package.
    ''' </summary>
    Private Sub AddFileToZip(ByVal zipItemName As String, ByVal zipFileName As String, ByVal zip As Package, ByVal strErrorLogFileName As String)
        Dim contentType As String
        Dim bytesData() As Byte
        Dim cleanPartUri As String = ""
        contentType = ""
        Try
            If zipItemName.Contains(" ") Then
                cleanPartUri = zipItemName.Replace(" ", "_")
            Else
                cleanPartUri = zipItemName
            End If
            Dim partUri As Uri = PackUriHelper.CreatePartUri(New Uri(cleanPartUri, UriKind.Relative))
            If zip.PartExists(partUri) Then
                zip.DeletePart(partUri)
            End If

            contentType = System.Net.Mime.MediaTypeNames.Application.Zip
            ' The extension is lowercased so ".PDF" and ".pdf" match. Extensions not listed get
            ' "application/octet-stream". ".doc", ".docx" and ".ppt" leave the zip media type set
            ' just above.
            Select Case Path.GetExtension(zipFileName).ToLower
                Case ".xml"
                    contentType = System.Net.Mime.MediaTypeNames.Text.Xml
                Case ".txt"
                    contentType = System.Net.Mime.MediaTypeNames.Text.Plain
                Case ".rtf"
                    contentType = System.Net.Mime.MediaTypeNames.Application.Rtf
                Case ".gif"
                    contentType = System.Net.Mime.MediaTypeNames.Image.Gif
                Case ".jpeg"
                    contentType = System.Net.Mime.MediaTypeNames.Image.Jpeg
                Case ".tiff"
                    contentType = System.Net.Mime.MediaTypeNames.Image.Tiff
                Case ".pdf"
                    contentType = System.Net.Mime.MediaTypeNames.Application.Pdf
                Case ".doc", ".docx", ".ppt"
                    Exit Select
                Case ".xls"
                    contentType = System.Net.Mime.MediaTypeNames.Text.RichText
                Case Else
                    contentType = "application/octet-stream"
            End Select
            Dim part As PackagePart = zip.CreatePart(partUri, contentType, CompressionOption.Normal)
            ' Reads the whole file into memory before writing it to the part stream, so memory use
            ' grows with file size.
            bytesData = File.ReadAllBytes(zipFileName)
            part.GetStream().Write(bytesData, 0, bytesData.Length)
        Catch ex As Exception
            WriteToLogFile(cstrModuleName, "AddFileToZip", ex.Message, strErrorLogFileName)
        End Try
    End Sub

    ''' <summary>
    ''' Builds a fresh package at zipFilePath from a semicolon-separated list of files and folders.
    ''' For example, "C:\out;C:\log.txt" adds every file under C:\out and also log.txt. Items that
    ''' do not exist are skipped without a log entry. Returns True once all items have been tried
    ''' and the package is flushed and closed. Problems inside a single file are logged but do not
    ''' change the result.
    ''' </summary>
    Public Function ZipFilesAndFolders(ByVal itemToZip As String, ByVal zipFilePath As String, ByVal strErrorLogFileName As String) As Boolean
        Dim result As Boolean
        Dim sperater As Char = ";"c
        Try
            result = False
            If Not String.IsNullOrEmpty(zipFilePath) Then
                Try
                    ' Deletes any old package first. Because Package.Open uses OpenOrCreate, a
                    ' stale file would otherwise be opened and added to. A failed delete is logged
                    ' and the method carries on.
                    If File.Exists(zipFilePath) Then
                        File.Delete(zipFilePath)
                    End If
                Catch ex As Exception
                    WriteToLogFile(cstrModuleName, "ZipFilesAndFolders", ex.Message, strErrorLogFileName)
                End Try
            End If

            ' A null or empty zipFilePath, or an unwritable one, throws here; the outer catch logs
            ' it and returns False.
            Dim zip As Package = Package.Open(zipFilePath, FileMode.OpenOrCreate, FileAccess.ReadWrite)
            For Each zipItemPath As String In itemToZip.Split(New Char() {sperater})
                If Directory.Exists(zipItemPath) Then
                    strSource = zipItemPath
                    AddFilesAndFolder(zipItemPath, zip, strErrorLogFileName)
                ElseIf (File.Exists(zipItemPath)) Then
                    Dim mcontainerdir As New FileInfo(zipItemPath)
                    strSource = mcontainerdir.Directory.FullName
                    AddFilesAndFolder(zipItemPath, zip, strErrorLogFileName)
                End If
            Next
            result = True
            zip.Flush()
            zip.Close()
        Catch ex As Exception
            result = False
            WriteToLogFile(cstrModuleName, "ZipFilesAndFolders", ex.Message, strErrorLogFileName)
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Both overloads pass through to GetDefalutNamingContextEX: this one with empty credentials,
    ''' so the current identity is used, and the next one with explicit credentials. That method
    ''' already catches and logs its own errors.
    ''' </summary>
    Public Function GetDefalutNamingContext(ByVal ServerName As String) As String
        On Error Resume Next
        Return GetDefalutNamingContextEX(ServerName, String.Empty, String.Empty)
    End Function

    Public Function GetDefalutNamingContext(ByVal ServerName As String, ByVal UserName As String, ByVal Password As String) As String
        On Error Resume Next
        Return GetDefalutNamingContextEX(ServerName, UserName, Password)
    End Function

    ''' <summary>
    ''' Maps a recipient kind to a fixed LDAP filter, matching the name case-insensitively, so
    ''' "contact" and "Contact" both give the contact filter. Whether a user is mailbox-enabled
    ''' depends on whether homeMDB or msExchHomeServerName is present. Any unrecognised name,
    ''' including an empty one, gets the catch-all filter, which requires mailnickname and then
    ''' accepts any of the five kinds.
    ''' </summary>
    Public Function GetLDAPFilterString(ByVal RecipientObjectClassName As String) As String
        Dim StrLDAPFilterString As String = String.Empty
        Try
            If (String.Compare(RecipientObjectClassName, "Mailbox-Enabled User", True) = 0) Then
                StrLDAPFilterString = "(&(objectCategory=person)(objectClass=user)(|(homeMDB=*)(msExchHomeServerName=*)))"
            ElseIf (String.Compare(RecipientObjectClassName, "Mail-Enabled User", True) = 0) Then
                StrLDAPFilterString = "(&(mailnickname=*)(|(&(objectCategory=person)(objectClass=user)(!(homeMDB=*))(!(msExchHomeServerName=*)))))"
            ElseIf (String.Compare(RecipientObjectClassName, "Mail-Enabled Group", True) = 0) Then
                StrLDAPFilterString = "(&(mailnickname=*)(|(&(objectCategory=group)(!(homeMDB=*))(!(msExchHomeServerName=*)))))"
            ElseIf (String.Compare(RecipientObjectClassName, "Contact", True) = 0) Then
                StrLDAPFilterString = "(&(objectCategory=person)(objectClass=contact))"
            ElseIf (String.Compare(RecipientObjectClassName, "Public Folder", True) = 0) Then
                StrLDAPFilterString = "(&(objectCategory=publicFolder)(objectClass=publicFolder)(|(homeMDB=*)(msExchHomeServerName=*)))"
            Else
                StrLDAPFilterString = "(&(&(& (mailnickname=*) (|(&(objectCategory=person)(objectClass=user)(!(homeMDB=*))(!(msExchHomeServerName=*)))(&(objectCategory=person)(objectClass=user)(|(homeMDB=*)(msExchHomeServerName=*)))(&(objectCategory=person)(objectClass=contact))(objectCategory=group)(objectCategory=publicFolder)))))"
            End If
            Return StrLDAPFilterString
        Catch ex As Exception
            WriteToLogFile(cstrModuleName, "GetLDAPFilterString", ex.Message, gErrorLogFileName)
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Maps a directory object class to an LDAP filter. Unlike the other overload, the names here
    ''' are compared case-sensitively, so "User" falls through to the all-classes filter. Names
    ''' containing "|" are treated as a list and built by ConstructCombinedFilter. If the list has
    ''' no letters or produces no filter, the all-classes filter is used instead. A null name gets
    ''' past the comparisons, throws at Contains, and returns an empty string after logging.
    ''' </summary>
    Public Function GetLDAPFilterString(ByVal RecipientObjectClassName As String, ByVal Specification As String) As String
        Dim StrLDAPFilterString As String = String.Empty

        Try
            If String.Compare(RecipientObjectClassName, "user") = 0 Then
                StrLDAPFilterString = "(&(objectCategory=person)(objectClass=user))"
            ElseIf String.Compare(RecipientObjectClassName, "computer") = 0 Then
                StrLDAPFilterString = "(objectCategory=computer)"
            ElseIf String.Compare(RecipientObjectClassName, "group") = 0 Then
                StrLDAPFilterString = "(objectCategory=group)"
            ElseIf String.Compare(RecipientObjectClassName, "contact") = 0 Then
                StrLDAPFilterString = "(&(objectCategory=person)(objectClass=contact))"
            ElseIf String.Compare(RecipientObjectClassName, "organizationalUnit") = 0 Then
                StrLDAPFilterString = "(objectClass=organizationalUnit)"
            ElseIf String.Compare(RecipientObjectClassName, "built-in security group") = 0 Then
                StrLDAPFilterString = "(&(objectCategory=group)(groupType:1.2.840.113556.1.4.803:=2147483649))"
            Else
                If RecipientObjectClassName.Contains("|") Then
                    Dim bCombinedFilter As Boolean = ValidateCombinedFilter(RecipientObjectClassName)
                    Dim strCombinedFilter As String = ConstructCombinedFilter(RecipientObjectClassName)
                    If bCombinedFilter AndAlso Not String.IsNullOrEmpty(strCombinedFilter) Then
                        StrLDAPFilterString = strCombinedFilter
                    Else
                        StrLDAPFilterString = "(|(&(objectCategory=person)(objectClass=user))(objectCategory=computer)(objectCategory=group)(&(objectCategory=person)(objectClass=contact))(objectClass=organizationalUnit))"
                    End If
                Else
                    StrLDAPFilterString = "(|(&(objectCategory=person)(objectClass=user))(objectCategory=computer)(objectCategory=group)(&(objectCategory=person)(objectClass=contact))(objectClass=organizationalUnit))"
                End If
            End If
            Return StrLDAPFilterString
        Catch ex As Exception
            WriteToLogFile(cstrModuleName, "GetLDAPFilterString(ByVal RecipientObjectClassName As String, ByVal Specification As String) ", ex.Message, gErrorLogFileName)
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' ORs the filters for each named class in a "|" list. For example, "user|group" gives
    ''' "(|(&amp;(objectCategory=person)(objectClass=user))(objectCategory=group))". Only the whole
    ''' string is trimmed, not each item, so "user | group" matches nothing. Empty items from "||"
    ''' are dropped, unknown names are ignored, and a repeated name adds its filter twice. If no
    ''' name matches, the problem is logged and an empty string is returned, which the caller treats
    ''' as "use the default filter".
    ''' </summary>
    Public Function ConstructCombinedFilter(ByVal CombinedFilter As String) As String
        Dim Filter As String = String.Empty
        Try

            CombinedFilter = CombinedFilter.Trim()

            Dim filters() As String = CombinedFilter.Split("|"c)

            Dim strFilter As New List(Of String)
            For Each item As String In filters
                If Not String.IsNullOrEmpty(item) Then
                    strFilter.Add(item)
                End If
            Next
            Dim UserFilter As String = "(&(objectCategory=person)(objectClass=user))"
            Dim ComputerFilter As String = "(objectCategory=computer)"
            Dim GroupFilter As String = "(objectCategory=group)"
            Dim ContactFilter As String = "(&(objectCategory=person)(objectClass=contact))"
            Dim OUFilter As String = "(objectClass=organizationalUnit)"
            Dim BuiltInsgFilter As String = "(&(objectCategory=group)(groupType:1.2.840.113556.1.4.803:=2147483649))"
            Filter = "(|"
            For Each Ftr As String In strFilter
                If Ftr = "user" Then
                    Filter += UserFilter
                End If
                If Ftr = "contact" Then
                    Filter += ContactFilter
                End If
                If Ftr = "computer" Then
                    Filter += ComputerFilter
                End If
                If Ftr = "group" Then
                    Filter += GroupFilter
                End If
                If Ftr = "organizationalUnit" Then
                    Filter += OUFilter
                End If
                If Ftr = "built-in security group" Then
                    Filter += BuiltInsgFilter
                End If
            Next
            If Filter <> "(|" Then
                Filter += ")"
            Else
                WriteToLogFile(cstrModuleName, "ConstructCombinedFilter", "wrong filter passed", gErrorLogFileName)
                Return String.Empty
            End If
            Return Filter
        Catch ex As Exception
            WriteToLogFile(cstrModuleName, "ConstructCombinedFilter", ex.Message, gErrorLogFileName)
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Returns True as soon as any character is a letter. A string with no letters, such as "|||",
    ''' ends the loop, and the function returns its default, False. A null string throws at Length,
    ''' which is logged, and False is returned.
    ''' </summary>
    Public Function ValidateCombinedFilter(ByVal CombinedString As String) As Boolean
        Dim CStrlen As Integer
        Dim index As Integer
        Try
            CStrlen = CombinedString.Length
            For index = 0 To CStrlen - 1
                If Char.IsLetter(CombinedString, index) = True Then
                    Return True
                End If
            Next
        Catch ex As Exception
            WriteToLogFile(cstrModuleName, "ValidateCombinedFilter", ex.Message, gErrorLogFileName)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Changes the caller's variable as well as returning it, because strWord is ByRef. The word is
    ''' trimmed, lowercased, and its first character is capitalised: "  hELLO " becomes "Hello".
    ''' Null or empty input is returned unchanged. Whitespace-only input trims to empty, Chars(0)
    ''' throws, and an empty string is returned while the caller's variable keeps its original
    ''' value.
    ''' </summary>
    Public Function ConvertFirstLetterToCapital(ByRef strWord As String) As String
        Dim strFirstLetter As Char
        Try
            Dim strRemaingWord As String = strWord
            If Not String.IsNullOrEmpty(strRemaingWord) Then
                strRemaingWord = strRemaingWord.Trim()
                strRemaingWord = strRemaingWord.ToLower()
                strFirstLetter = strRemaingWord.Chars(0)
                strFirstLetter = Char.ToUpper(strFirstLetter)
                strRemaingWord = strRemaingWord.Remove(0, 1)
                strWord = strFirstLetter & strRemaingWord
            End If
            Return strWord
        Catch ex As Exception
            WriteToLogFile(cstrModuleName, "ConvertFirstLetterToCapital", ex.Message, gErrorLogFileName)
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Sends one message with both a plain-text and an HTML view, each followed by a generated
    ''' product footer, and one attachment. If IsZipNeeded is set and zipping succeeds, the
    ''' attachment is the zip file; otherwise it is attachmentPath as given. Every error text is
    ''' collected in failure, copied to ReportStatus, and shown to the user in a message box before
    ''' returning. The result is True only when Send completed.
    ''' </summary>
    Public Function SendEmail(ByVal sender As String, ByVal recipients As String, ByVal subject As String, ByVal body As String, ByVal attachmentFormat As String, ByVal smtpServerName As String, ByVal attachmentPath As String, ByVal IsZipNeeded As Boolean, ByVal ZipfilePathName As String, ByVal ProductShortName As String, ByVal ProductLongName As String, ByVal ProductShortVersion As String, ByVal ErrorLogFileName As String, Optional ByRef ReportStatus As String = "", Optional ByVal SenderDisplayName As String = "") As Boolean
        Dim sSmtpServerName As String = ""
        Dim bSent As Boolean = False
        Dim bZipped As Boolean
        Dim mail As String = ""
        Dim sperater As Char = ";"c

        Dim failure As String = ""
        Dim strHTMLFooter As String = "<br /><br /><br /><hr color=""#0000ff"" style=""font-size: 12pt; font-family: Times New Roman"" />" &
            "<span style=""font-size: 10pt; font-family: Tahoma"">" & "This is automatically generated mail from " & ProductLongName & " v" & ProductShortVersion & " (" & ProductShortName & "). Please visit </span><a href=""http://www.product-vendor.example/""><span style=""font-size: 10pt; font-family: Tahoma"">www.product-vendor.example</span></a><span style=""font-size: 10pt; font-family: Tahoma"">" &
            " for updates and more products.</span>"
        Dim strTextFooter As String = vbCrLf & vbCrLf & vbCrLf & "This is automatically generated mail from " & ProductLongName & " " & ProductShortVersion & " (" & ProductShortName & "). Please visit www.product-vendor.example for updates and more products."

        Try
            bZipped = False
            ' An empty server name is replaced with "Default", so the host name "Default" is used
            ' from here on.
            If String.IsNullOrEmpty(smtpServerName) Then
                smtpServerName = "Default"
            End If
            sSmtpServerName = smtpServerName
            If Not String.IsNullOrEmpty(sSmtpServerName) Then
                'Create the mail message
                Dim mMailMsg As New MailMessage()
                If Not String.IsNullOrEmpty(SenderDisplayName) Then
                    mMailMsg.From = New MailAddress(sender, SenderDisplayName)
                Else
                    mMailMsg.From = New MailAddress(sender, sender)
                End If
                For Each recipient As String In recipients.Split(New Char() {sperater})
                    If Not String.IsNullOrEmpty(recipient) Then
                        mMailMsg.To.Add(recipient)
                    End If
                Next

                mMailMsg.Subject = subject

                Dim textView As AlternateView = AlternateView.CreateAlternateViewFromString(body & strTextFooter, Nothing, "text/plain")

                ' Only LF is turned into "<br />", so a CRLF body keeps its CR characters in the
                ' HTML view.
                Dim strHTML As String = body.Replace(vbLf, "<br />")
                Dim htmlView As AlternateView = AlternateView.CreateAlternateViewFromString(strHTML & strHTMLFooter, Nothing, "text/html")

                mMailMsg.AlternateViews.Add(textView)
                mMailMsg.AlternateViews.Add(htmlView)
                mMailMsg.Body = body
                Dim attachment As System.Net.Mail.Attachment
                ' Zipping is attempted only when requested. A failed zip falls back to attaching
                ' attachmentPath directly, which fails if that value is a folder or a semicolon
                ' list.
                If IsZipNeeded Then
                    bZipped = ZipFilesAndFolders(attachmentPath, ZipfilePathName, ErrorLogFileName)
                End If

                If bZipped Then
                    attachment = New System.Net.Mail.Attachment(ZipfilePathName)
                Else
                    attachment = New System.Net.Mail.Attachment(attachmentPath)
                End If
                mMailMsg.Attachments.Add(attachment)
                Dim mEmailSession As SmtpClient = Nothing

                Try
                    mEmailSession = New SmtpClient(sSmtpServerName)
                    ' The SMTP server sees the process's own Windows credentials, not the sender
                    ' address.
                    mEmailSession.Credentials = System.Net.CredentialCache.DefaultNetworkCredentials

                    mEmailSession.Send(mMailMsg)
                    bSent = True
                    mMailMsg.Attachments.Clear()
                    mEmailSession = Nothing
                    attachment.Dispose()

                Catch exw As SmtpFailedRecipientsException
                    bSent = False
                    WriteToLogFile(cstrModuleName, "SendEmail-SMTPException", exw.Message, ErrorLogFileName)
                    failure = "Failed to deliver message to following recipients."

                    For i As Integer = 0 To exw.InnerExceptions.Length - 1
                        WriteToLogFile(cstrModuleName, "SendEmail - Failed to deliver message to " + exw.InnerExceptions(i).FailedRecipient, exw.Message, ErrorLogFileName)
                        failure += vbCrLf & exw.InnerExceptions(i).FailedRecipient
                    Next
                Catch ex As SmtpException
                    bSent = False

                    ' The inner exception's message is appended directly after the outer one, with
                    ' no separator, because it usually carries the server's actual reply.
                    If Not ex.InnerException Is Nothing Then
                        failure += ex.Message & ex.InnerException.Message
                        WriteToLogFile(cstrModuleName, "SendEmail-SMTPException", ex.Message & ex.InnerException.Message, ErrorLogFileName)
                    Else
                        failure += ex.Message
                        WriteToLogFile(cstrModuleName, "SendEmail-SMTPException", ex.Message, ErrorLogFileName)
                    End If

                Catch ex As System.Exception
                    bSent = False
                    failure += ex.Message
                    WriteToLogFile(cstrModuleName, "SendEmail", ex.Message, ErrorLogFileName)
                Finally
                    ' Runs after success or any send error, releasing the client, the attachment's
                    ' file handle and the message. A zip file created above can then be deleted or
                    ' replaced by the next call.
                    If Not mEmailSession Is Nothing Then mEmailSession.Dispose()
                    attachment.Dispose()
                    mMailMsg.Dispose()
                End Try
            Else
                failure += "SMTP Server name is not set. Go to Tools menu and click E-mail Settings to Enter SMTP Server name."
                WriteToLogFile(cstrModuleName, "SendEmail", "SMTP Server name is not set. Go to Tools menu and click E-mail Settings to Enter SMTP Server name.", ErrorLogFileName)
                bSent = False
            End If
        Catch ex As Exception
            bSent = False
            failure += ex.Message
            WriteToLogFile(cstrModuleName, "SendEmail", ex.Message, ErrorLogFileName)
        Finally
            ReportStatus = failure
        End Try
        ' The message box is shown after all logging and disposal, so the caller gets the result
        ' only after the user dismisses it.
        If Not String.IsNullOrEmpty(failure) Then
            MessageBox.Show(failure, "E-mail", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
        Return bSent
    End Function
End Module
End Namespace
