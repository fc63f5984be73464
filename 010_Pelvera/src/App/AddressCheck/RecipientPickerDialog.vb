' Lets the user browse a directory over LDAP and pick one or more recipient objects. The first
' activation or a Find/Clear click runs EnumerateRecipients, which builds an LDAP filter, reads
' defaultNamingContext from rootDSE, configures the AdSearcher and starts StartSearch on a new
' thread. ResultFound marshals each hit onto the UI thread through Invoke, where items are
' buffered and added to the list in batches of 300. SearchCompleted flushes the rest and
' re-enables the controls. OK copies the selected rows into RecipientObjectsInfo, which the caller
' reads after the dialog returns DialogResult.OK.
#Region " Imports "
Imports System.DirectoryServices
Imports System.Collections.ObjectModel
Imports Pelvera.DirectoryServices
#End Region

Namespace App.AddressCheck
    ''' <summary>
    ''' Modal picker form; the caller passes connection settings in a constructor, shows the dialog
    ''' and reads RecipientObjectsInfo afterwards.
    ''' </summary>
    Friend Class RecipientPickerDialog

#Region " Membervariables "
        ''' <summary>
        ''' Filled only by OK_Button_Click, with one entry per selected row; stays as the caller set
        ''' it when the dialog is cancelled.
        ''' </summary>
        Private m_alFoundRecipients As Collection(Of RecipientSelectionInfo)
        Private m_strLogFileName As String = DirectoryServicesHelper.gErrorLogFileName
        ''' <summary>
        ''' One-shot guard so the initial enumeration runs on the first Activated event only, not
        ''' every time the form regains focus.
        ''' </summary>
        Private m_blnFormIsLanding As Boolean
        Private m_strServerNameWithPortNo As String
        Private m_strOrganizationName As String
        Private m_strRecipientObjectClassName As String
        Private m_strUserName As String
        Private m_strPassword As String
        ''' <summary>
        ''' Only the exact value "AD" changes behaviour: it picks the two-argument filter builder
        ''' and allows the custom title and description.
        ''' </summary>
        Private m_strSpecification As String
        Private m_strPickerDialogText As String
        Private m_strPickerDialogDesc As String
        Private m_strAdsPath As String
        Private m_strAdsPathFilter As String
        ''' <summary>
        ''' Buffer of rows not yet added to the list view; touched only inside Invoke-marshalled
        ''' methods, so only the UI thread uses it.
        ''' </summary>
        Private m_aryPendingObjs As ListViewItem()
        ''' <summary>
        ''' Most recently started search thread; StopSearchThread only sets the searcher's flag and
        ''' does not use this reference.
        ''' </summary>
        Private m_thdList As System.Threading.Thread
        Private WithEvents bkgSearch As New AdSearcher
#End Region

#Region " Constructor "
        ''' <summary>
        ''' Initializes new instance of <see cref="RecipientPickerDialog"/>
        ''' </summary>
        ''' <param name="strServerNameWithPortNo"></param>
        ''' <param name="strOrganizationName"></param>
        ''' <param name="strRecipientObjectClassName"></param>
        ''' <param name="strUserName"></param>
        ''' <param name="strPassword"></param>
        ''' <param name="lngHandle"></param>
        ''' <remarks></remarks>
        Public Sub New(ByVal strServerNameWithPortNo As String, ByVal strOrganizationName As String, ByVal strRecipientObjectClassName As String, ByVal strUserName As String, ByVal strPassword As String, ByVal lngHandle As Long)
            ' The short overload leaves m_strSpecification, the dialog texts and the extra ADs
            ' path fields as Nothing, so the default filter builder is used and the title is not
            ' replaced.
            MyBase.New()
            'This call is required by the Windows Form Designer.
            Me.InitializeComponent()
            m_strServerNameWithPortNo = strServerNameWithPortNo
            m_strOrganizationName = strOrganizationName
            m_strRecipientObjectClassName = strRecipientObjectClassName
            m_strUserName = strUserName
            m_strPassword = strPassword
        End Sub
        ''' <summary>
        ''' Initializes new instance of <see cref="RecipientPickerDialog"/>
        ''' </summary>
        ''' <param name="strServerNameWithPortNo"></param>
        ''' <param name="strOrganizationName"></param>
        ''' <param name="strRecipientObjectClassName"></param>
        ''' <param name="strUserName"></param>
        ''' <param name="strPassword"></param>
        ''' <param name="strSpecification"></param>
        ''' <param name="strPickerDialogText"></param>
        ''' <param name="strPickerDialogDesc"></param>
        ''' <param name="lngHandle"></param>
        ''' <param name="strAdsPath"></param>
        ''' <param name="strAdsPathFilter"></param>
        ''' <remarks></remarks>
        Public Sub New(ByVal strServerNameWithPortNo As String, ByVal strOrganizationName As String, ByVal strRecipientObjectClassName As String, ByVal strUserName As String, ByVal strPassword As String, ByVal strSpecification As String, ByVal strPickerDialogText As String, ByVal strPickerDialogDesc As String, ByVal lngHandle As Long, Optional ByVal strAdsPath As String = Nothing, Optional ByVal strAdsPathFilter As String = Nothing)
            ' strAdsPath and strAdsPathFilter are handed to the searcher as its additional path
            ' and filter; a search term is appended to the filter only when strAdsPath is
            ' non-empty.
            MyBase.New()
            'This call is required by the Windows Form Designer.
            Me.InitializeComponent()
            m_strServerNameWithPortNo = strServerNameWithPortNo
            m_strOrganizationName = strOrganizationName
            m_strRecipientObjectClassName = strRecipientObjectClassName
            m_strUserName = strUserName
            m_strPassword = strPassword
            m_strSpecification = strSpecification
            m_strPickerDialogText = strPickerDialogText
            m_strPickerDialogDesc = strPickerDialogDesc
            m_strAdsPath = strAdsPath
            m_strAdsPathFilter = strAdsPathFilter
        End Sub
#End Region

#Region " Properties "
        ''' <summary>
        ''' Gets or sets the Recipient collection
        ''' </summary>
        Public Property RecipientObjectsInfo() As Collection(Of RecipientSelectionInfo)
            Get
                ' Returns the live collection rather than a copy, so callers see the same instance
                ' the dialog built.
                Return m_alFoundRecipients
            End Get
            Set(ByVal Value As Collection(Of RecipientSelectionInfo))
                m_alFoundRecipients = Value
            End Set
        End Property
#End Region

#Region " Methods "
        ''' <summary>
        ''' Executes when user selects proceed to next button in the Recipient picker
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkButton.Click
            ' With no selection the dialog stays open and only shows a message.
            If RecipientsListView.SelectedItems.Count > 0 Then
                m_alFoundRecipients = Nothing
                m_alFoundRecipients = New Collection(Of RecipientSelectionInfo)
                For Each eachItem As ListViewItem In RecipientsListView.SelectedItems
                    Dim objRecipient As New RecipientSelectionInfo
                    objRecipient.Name = eachItem.Text
                    objRecipient.ObjectDN = eachItem.SubItems(1).Text
                    objRecipient.ObjectType = eachItem.SubItems(2).Text
                    objRecipient.ObjectSid = eachItem.Tag
                    m_alFoundRecipients.Add(objRecipient)
                    objRecipient = Nothing
                Next
                ' DialogResult is set before Close so the caller of ShowDialog receives OK; the
                ' search stop flag is also raised so no more results are queued.
                Me.DialogResult = Windows.Forms.DialogResult.OK
                StopSearchThread()
                Me.Close()
            Else
                ' The OK button is normally disabled when nothing is selected (see the
                ' SelectedIndexChanged handler), so this message is a fallback.
                MessageBox.Show("Select atleast one object to proceed", "Recipient Picker", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        End Sub
        ''' <summary>
        ''' Executes when System selects Cancel button in the Recipient picker
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButton.Click
            ' Signals the background search first, so results arriving after the close are not
            ' routed into a closed form by its handlers.
            StopSearchThread()
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Close()
        End Sub
        ''' <summary>
        ''' Executes when the form gets activated; starts the enumeration the first time
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub Form_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
            ' Activated fires on every focus return, so the flag makes this run once; an empty
            ' argument means no name term, which lists every object matching the class filter.
            If Not m_blnFormIsLanding Then
                m_blnFormIsLanding = True
                ProgressBar.Visible = True
                EnumerateRecipients(String.Empty)
            End If
        End Sub
        ''' <summary>
        ''' Initializes and prepares user interface elements for displaying record details
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub InitializeListView()
            ' Column order matters: OK_Button_Click reads SubItems(1) as the distinguished name
            ' and SubItems(2) as the type.
            With Me.RecipientsListView
                .Items.Clear()
                .Columns.Clear()
                .View = View.Details
                .LabelEdit = False
                .HideSelection = False
                .FullRowSelect = True
                .MultiSelect = True
                ' Rows pick their icon from this image list by key; UpdateListViewItem uses the
                ' displayed type name as that key.
                .SmallImageList = Me.imgListReports
                .Columns.Add(String.Empty, "Name", 150)
                .Columns.Add(String.Empty, "Distinguished Name", 325)
                .Columns.Add(String.Empty, "Type", 175)
            End With
        End Sub
        ''' <summary>
        ''' Function to Enumerates Recepient Objects.
        ''' It works by using DirectoryEntry by querying with following criteria.
        ''' Build LDAP filter string defining which object have to get
        ''' Criteria - Class - Recipients Object class
        ''' </summary>
        ''' <param name="cn"></param>
        ''' <remarks></remarks>
        Private Sub EnumerateRecipients(ByVal cn As String)
            ' The cn argument is either empty or a ready-made filter term such as "(cn=abc*)"
            ' built by FindNowButton_Click.
            Try
                Dim strFilter As String = String.Empty
                Dim strAdditionalFilter As String = String.Empty
                Dim strADsPath As String = String.Empty
                Dim strDefaultNamingContext As String = String.Empty
                Dim strSearchPath As String = String.Empty
                Dim strObjectName As String = String.Empty
                Dim strObjectDN As String = String.Empty
                Dim objDirecoryEntry As DirectoryEntry = Nothing
                Dim blnEnumerationResult As Boolean = False
                ' Without an object class nothing is searched; the problem is only logged, and the
                ' user sees no message.
                If String.IsNullOrEmpty(m_strRecipientObjectClassName) Then
                    'Exception thrown, if user doesn't supply desired Recepient object class for collection
                    DirectoryServicesHelper.WriteToLogFile("DirectoryServices", "EnumerateRecipients", "ReceipientObjectClassName can not be Empty", m_strLogFileName, 0L)
                Else
                    ' The helper builds the object-class filter; the "AD" variant is chosen only
                    ' for that exact, case-sensitive specification value.
                    If m_strSpecification = "AD" Then
                        strFilter = DirectoryServicesHelper.GetLDAPFilterString(m_strRecipientObjectClassName, "AD")
                    Else
                        strFilter = DirectoryServicesHelper.GetLDAPFilterString(m_strRecipientObjectClassName)
                    End If
                    ' The extra filter starts as the caller's ADs path filter and gets the same
                    ' name term appended as the main filter when an extra path is set.
                    strAdditionalFilter = m_strAdsPathFilter
                    If Not String.IsNullOrEmpty(cn) Then
                        ' A "|" in the class name means several classes, so the whole filter is
                        ' wrapped in an AND with the name term; a filter F becomes
                        ' "(&F(cn=abc*))".
                        If m_strRecipientObjectClassName.Contains("|") Then
                            strFilter = strFilter.Insert(0, "(&")
                            strFilter = strFilter.Insert(strFilter.Length, cn & ")")
                            If Not String.IsNullOrEmpty(m_strAdsPath) Then
                                strAdditionalFilter = strAdditionalFilter.Insert(0, "(&")
                                strAdditionalFilter = strAdditionalFilter.Insert(strAdditionalFilter.Length, cn & ")")
                            End If
                        Else
                            ' For a single class the term is inserted before the filter's last
                            ' character; a filter of the form "(&X)" becomes "(&X(cn=abc*))".
                            strFilter = strFilter.Insert(strFilter.Length - 1, cn)
                            If Not String.IsNullOrEmpty(m_strAdsPath) Then
                                strAdditionalFilter = strAdditionalFilter.Insert(strAdditionalFilter.Length - 1, cn)
                            End If
                        End If
                    End If
                    If Not String.IsNullOrEmpty(strFilter) Then
                        ' Binding to rootDSE first lets the search root be found without the
                        ' caller knowing the domain's naming context.
                        strADsPath = String.Concat("LDAP://", m_strServerNameWithPortNo, "/", "rootDSE")
                        ' If this bind fails, the method returns without starting a search or
                        ' showing a message, and the search controls are not disabled.
                        blnEnumerationResult = DirectoryServicesHelper.OpenDirectoryEntryObject(strADsPath, m_strUserName, m_strPassword, AuthenticationTypes.Secure, objDirecoryEntry)
                        If blnEnumerationResult Then
                            Try
                                ' Get the DefaultNamingContext from rootDSE
                                strDefaultNamingContext = objDirecoryEntry.Properties("defaultNamingContext")(0).ToString
                            Finally
                                'Close ADSI parent entry
                                objDirecoryEntry.Close()
                                ' The Finally block closes the rootDSE entry even if reading
                                ' defaultNamingContext throws; that exception then reaches the
                                ' outer Catch.
                                objDirecoryEntry = Nothing
                            End Try
                            If Not String.IsNullOrEmpty(strDefaultNamingContext) Then
                                ' Build the ADsPath
                                ' LDAP://<Server Name or IP Address>/<Default Naming Context>
                                strADsPath = String.Concat("LDAP://", m_strServerNameWithPortNo, "/", strDefaultNamingContext)
                                With bkgSearch
                                    .RootPath = strADsPath
                                    .FilterString = strFilter
                                    .AdditionalAdsPath = m_strAdsPath
                                    .AdditionalAdsPathFilter = strAdditionalFilter
                                    'check if the credentials are supplied then proceed with it
                                    If Not String.IsNullOrEmpty(m_strUserName) Then
                                        ' Credentials are passed only when a user name was
                                        ' supplied; otherwise the searcher keeps its own defaults.
                                        .UserID = m_strUserName
                                        .Password = m_strPassword
                                        .IntegratedAuthentication = True
                                    End If
                                    ' The old results and selection text are cleared before the
                                    ' new search, so rows from a previous query never mix with the
                                    ' new ones.
                                    Me.RecipientsListView.Items.Clear()
                                    Me.SelectedObjectLabel.Text = String.Empty
                                    .PageSize = 1000
                                    ' These are all the attributes ResultFound reads: cn or ou for
                                    ' the name, name as a fallback, distinguishedName, and
                                    ' objectSid.
                                    .PropertiesToLoad = New String() {"distinguishedName", "name", "cn", "ADsPath", "ou", "objectClass", "objectSid"}
                                    ' Disabling the controls also turns the Clear button into
                                    ' Stop, which is how ClearButton_Click knows a search is
                                    ' running.
                                    SetSearchControlsEnable(False)
                                    ' The earlier search is signalled to stop, then the flag is
                                    ' reset so the new StartSearch run starts unstopped.
                                    StopSearchThread()
                                    bkgSearch.ISThreadStoped = False
                                    ' StartSearch runs off the UI thread; its ResultFound and
                                    ' SearchCompleted events come back through the handlers below,
                                    ' which use Invoke to update the form.
                                    m_thdList = New System.Threading.Thread(AddressOf .StartSearch)
                                    m_thdList.Start()
                                End With
                            End If
                        End If
                    End If
                End If
            Catch ex As Exception
                ' Any failure while building the filter or binding is logged, shown to the user,
                ' and the search controls are restored.
                DirectoryServicesHelper.WriteToLogFile("BrowseForReceipientsDialog", "EnumerateRecipients", ex.Message, m_strLogFileName, 0L)
                ' Restores Find and the search box after a failure, because they may already have
                ' been disabled at that point.
                SetSearchControlsEnable(True)
                MessageBox.Show(ex.Message, "Recipient Picker", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Finally
            End Try
        End Sub
        ''' <summary>
        ''' Changes the control enable/disable property
        ''' </summary>
        ''' <param name="blnEnableControls"></param>
        ''' <remarks></remarks>
        Private Sub SetSearchControlsEnable(ByVal blnEnableControls As Boolean)
            ' Passing False marks a running search, and passing True marks an idle dialog.
            Me.SearchTextBox.Enabled = blnEnableControls
            Me.FindNowButton.Enabled = blnEnableControls
            ' The progress text is set only when a search starts; when the controls are
            ' re-enabled, the label keeps whatever count SearchCopleted left there.
            If Not blnEnableControls Then
                Me.ClearButton.Text = "Stop"
                Me.ProgressLabel.Text = "Enumerating..."
                Me.ProgressBar.Visible = True
            Else
                Me.ClearButton.Text = "Clear"
                Me.ProgressBar.Visible = False
            End If
        End Sub
        ''' <summary>
        ''' Function to actual calls to enumerate entries
        ''' </summary>
        ''' <param name="resultEntry"></param>
        ''' <remarks></remarks>
        Private Sub bkgSearch_ResultFound(ByVal resultEntry As SearchResult) Handles bkgSearch.ResultFound
            ' Entries with cn are treated as ordinary objects and get a SID; entries with only ou
            ' are organizational units with no SID. Any other entry keeps an empty display name.
            Dim itemToAdd As New ListViewItem
            Dim strItemText As String = String.Empty
            Dim strAdsPath As String = String.Empty
            Dim byteSid() As Byte = Nothing
            Dim strObjSid As String = Nothing
            If resultEntry.Properties.Contains("cn") And resultEntry.Properties.Contains("distinguishedName") Then
                ' objectSid arrives as the binary SID, which ForeignSidString turns into text.
                If resultEntry.Properties.Contains("objectSid") Then
                    byteSid = DirectCast(resultEntry.Properties("objectSid")(0), Byte())
                Else
                    byteSid = Nothing
                End If
                ' An empty cn falls back to the name attribute for the display text.
                If Not String.IsNullOrEmpty(resultEntry.Properties("cn")(0).ToString) Then
                    strItemText = resultEntry.Properties("cn")(0).ToString
                Else
                    strItemText = resultEntry.Properties("name")(0).ToString
                End If
            ElseIf resultEntry.Properties.Contains("ou") And resultEntry.Properties.Contains("distinguishedName") Then
                ' Organizational units are not security principals here, so their Tag later holds
                ' an empty string.
                byteSid = Nothing
                If Not String.IsNullOrEmpty(resultEntry.Properties("ou")(0).ToString) Then
                    strItemText = resultEntry.Properties("ou")(0).ToString
                Else
                    strItemText = resultEntry.Properties("name")(0).ToString
                End If
            End If
            ' Runs on the thread that raised the event, so the form's controls are not touched
            ' until the Invoke below.
            strObjSid = ForeignSidString(byteSid)
            strAdsPath = resultEntry.Properties("distinguishedName")(0).ToString
            ' GetDirectoryEntry gives access to the schema class name, which becomes the Type
            ' column and the icon key after the helper capitalises its first letter.
            Dim strObjectClass As String = resultEntry.GetDirectoryEntry.SchemaClassName.ToString
            Dim strObjectClassToDisplay As String = DirectoryServicesHelper.ConvertFirstLetterToCapital(strObjectClass)
            ' Invoke runs UpdateListViewItem on the UI thread and blocks until it finishes, so the
            ' pending buffer is never touched by two threads at once.
            Me.Invoke(New AddItemHandler(AddressOf UpdateListViewItem), strItemText, strAdsPath, strObjectClassToDisplay, strObjSid)
        End Sub
        ''' <summary>
        ''' Function to Convert byte according to forign sid
        ''' </summary>
        ''' <param name="byteSID">byte array representing as forein Sid</param>
        ''' <returns>Sid in string</returns>
        ''' <remarks></remarks>
        Private Function ForeignSidString(ByRef byteSID() As Byte) As String
            ' Returns the SID's standard textual form (S-1-...) from binary data read at offset 0,
            ' or an empty string when there is no SID.
            Dim objSid As Object
            If Not byteSID Is Nothing Then
                ' A malformed byte array makes this constructor throw, and nothing in this method
                ' catches it.
                objSid = New System.Security.Principal.SecurityIdentifier(byteSID, 0)
                ForeignSidString = objSid.ToString
            Else
                ForeignSidString = String.Empty
            End If
            objSid = Nothing
        End Function
        ''' <summary>
        ''' Function to update list view item with serched recepient object
        ''' </summary>
        ''' <param name="ObjectName"></param>
        ''' <param name="ObjectDN"></param>
        ''' <param name="ObjectType"></param>
        ''' <param name="objectSid"></param>
        ''' <remarks></remarks>
        Private Sub UpdateListViewItem(ByVal ObjectName As String, ByVal ObjectDN As String, ByVal ObjectType As String, ByVal objectSid As String)
            ' Items are not added one at a time; each goes into m_aryPendingObjs, and the list
            ' view gets them in batches to limit repaints.
            Dim objItem As ListViewItem = New ListViewItem
            ' Create a new item in the collection of items in the list view
            If m_aryPendingObjs Is Nothing Then
                ' The first pending item creates a one-element array; this branch never triggers a
                ' flush, because a flush needs 300 items.
                ReDim Preserve m_aryPendingObjs(0)
                objItem.Text = ObjectName
                objItem.Tag = objectSid
                ' ImageKey equals the displayed type, such as "User", so imgListReports must use
                ' those names as keys for an icon to show.
                objItem.ImageKey = ObjectType
                objItem.SubItems.Add(ObjectDN)
                objItem.SubItems.Add(ObjectType)
                m_aryPendingObjs(m_aryPendingObjs.GetUpperBound(0)) = objItem
            Else
                ' Each later item grows the array by one; ReDim Preserve copies the existing
                ' elements every time.
                ReDim Preserve m_aryPendingObjs(m_aryPendingObjs.GetUpperBound(0) + 1)
                objItem.Text = ObjectName
                objItem.Tag = objectSid
                objItem.ImageKey = ObjectType
                objItem.SubItems.Add(ObjectDN)
                objItem.SubItems.Add(ObjectType)
                m_aryPendingObjs(m_aryPendingObjs.GetUpperBound(0)) = objItem
                ' An upper bound of 299 means 300 buffered items: they are added in one AddRange,
                ' the count label is refreshed and the buffer resets, so the 301st item starts a
                ' new one-element array.
                If m_aryPendingObjs.GetUpperBound(0) >= 299 Then
                    Me.RecipientsListView.Items.AddRange(m_aryPendingObjs)
                    Me.ProgressLabel.Text = Me.RecipientsListView.Items.Count & " object(s) found."
                    m_aryPendingObjs = Nothing
                Else
                End If
            End If
            objItem = Nothing
        End Sub
        ''' <summary>
        ''' Function to Method which is called when enumeration complateds
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub bkgSearch_SearchCompleted() Handles bkgSearch.SearchCompleted
            ' Completion may be raised off the UI thread, so the final flush and control updates
            ' are marshalled through Invoke.
            Me.Invoke(New UpdateListHandler(AddressOf SearchCopleted))
        End Sub
        ''' <summary>
        ''' Also called directly from the Stop button, so it must work whether or not the search has
        ''' really finished.
        ''' </summary>
        Private Sub SearchCopleted()
            ProgressBar.Visible = False
            ' Flushes the last partial batch (under 300 items) that UpdateListViewItem did not
            ' add.
            If Not m_aryPendingObjs Is Nothing Then
                Me.RecipientsListView.Items.AddRange(m_aryPendingObjs)
                Me.ProgressLabel.Text = Me.RecipientsListView.Items.Count & " object(s) found."
                m_aryPendingObjs = Nothing
            End If
            ' With no rows, the no-data label is shown on top of the list and the count text is
            ' cleared.
            If RecipientsListView.Items.Count = 0 Then
                NoDataLabel.Visible = True
                NoDataLabel.BringToFront()
                Me.ProgressLabel.Text = String.Empty
            Else
                ' Selecting the first row fires SelectedIndexChanged, which enables OK and updates
                ' the selection count.
                RecipientsListView.Items(0).Selected = True
                NoDataLabel.Visible = False
                NoDataLabel.SendToBack()
            End If
            SetSearchControlsEnable(True)
        End Sub
        ''' <summary>
        ''' Executes when form is closing. Stops search thread if running
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Private Sub RecipientPickerDialog_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
            ' Covers closing by the title bar or other paths that skip the OK and Cancel handlers.
            StopSearchThread()
        End Sub
        ''' <summary>
        ''' Executes when form loads
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub RecipientPickerDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
            ' The custom title and description apply only for the "AD" specification with a
            ' non-empty title; the description is taken as given even if empty.
            If String.Compare(m_strSpecification, "AD", False) = 0 Then
                If Not String.IsNullOrEmpty(m_strPickerDialogText) Then
                    Me.Text = m_strPickerDialogText
                    Me.DescriptionLabel.Text = m_strPickerDialogDesc
                End If
            End If
            ' Columns are created at load, before Activated starts the first search that fills
            ' them.
            InitializeListView()
        End Sub
        ''' <summary>
        ''' Executes when an object gets selected
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Private Sub ListView1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RecipientsListView.SelectedIndexChanged
            ' Runs for each selection change; OK is enabled only while at least one row is
            ' selected.
            SelectedObjectLabel.Text = RecipientsListView.SelectedItems.Count & " object(s) selected."
            OkButton.Enabled = RecipientsListView.SelectedItems.Count > 0
        End Sub
        ''' <summary>
        ''' Executes when user selects Find now button
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Private Sub FindNowButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FindNowButton.Click
            Dim strSearch As String = String.Empty
            ' Any running search is signalled before a new one is built.
            StopSearchThread()
            Me.NoDataLabel.Visible = False
            ' Empty text sends an empty term, which lists all objects of the class; otherwise a
            ' prefix match on cn is built.
            If Not String.IsNullOrEmpty(SearchTextBox.Text) Then
                ' The user text is escaped so only the appended * acts as a wildcard; "Smith (HR)"
                ' becomes "(cn=Smith \28HR\29*)".
                strSearch = "(" & "cn=" & EscapeLdapFilterValue(SearchTextBox.Text.Trim) & "*" & ")"
                Me.ProgressBar.Visible = True
            End If
            EnumerateRecipients(strSearch)
        End Sub
        ''' <summary>
        ''' Executes when key pressed in the searchtextbox
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Private Sub SearchTextbox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles SearchTextBox.KeyPress
            ' Enter in the search box works like clicking Find Now.
            If (e.KeyChar = ChrW(Keys.Enter)) Then
                FindNowButton_Click(Me.FindNowButton, New System.EventArgs)
            End If
        End Sub
        ''' <summary>
        ''' Executes when user selects Clear button
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Private Sub ClearButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ClearButton.Click
            ' The button caption is the mode: "Stop" while a search runs, "Clear" otherwise, as
            ' set by SetSearchControlsEnable.
            If Me.ClearButton.Text.ToLower() = "Stop".ToLower() Then
                StopSearchThread()
                ' Stopping runs the completion logic directly, so rows already buffered are shown
                ' and the no-data state is updated.
                SearchCopleted()
                SetSearchControlsEnable(True)
            Else
                ' Clearing the text and rerunning Find lists all objects again with no name term.
                SearchTextBox.Clear()
                FindNowButton_Click(Me.FindNowButton, New System.EventArgs)
            End If
        End Sub
        ''' <summary>
        ''' To Stops currently running thread
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub StopSearchThread()
            'Stoping the thread
            bkgSearch.ISThreadStoped = True
        End Sub
        ''' <summary>
        ''' Replaces the LDAP filter special characters backslash, asterisk, both parentheses and
        ''' NUL with a backslash and their two-digit hex code; the backslash is escaped too, so
        ''' existing escapes are not misread.
        ''' </summary>
        Private Function EscapeLdapFilterValue(ByVal strValue As String) As String
            Dim sbEscaped As New System.Text.StringBuilder
            For Each chValue As Char In strValue
                Select Case chValue
                    Case "\"c
                        sbEscaped.Append("\5c")
                    Case "*"c
                        sbEscaped.Append("\2a")
                    Case "("c
                        sbEscaped.Append("\28")
                    Case ")"c
                        sbEscaped.Append("\29")
                    Case ChrW(0)
                        sbEscaped.Append("\00")
                    ' All other characters, including non-ASCII ones, are copied unchanged.
                    Case Else
                        sbEscaped.Append(chValue)
                End Select
            Next
            ' An empty input gives an empty result, so the term becomes "(cn=*)".
            Return sbEscaped.ToString
        End Function
        ''' <summary>
        ''' Delegate function to add an item to listview
        ''' </summary>
        ''' <param name="ObjectName"></param>
        ''' <param name="ObjectDN"></param>
        ''' <param name="ObjectType"></param>
        ''' <param name="objectSid"></param>
        ''' <remarks></remarks>
        Private Delegate Sub AddItemHandler(ByVal ObjectName As String, ByVal ObjectDN As String, ByVal ObjectType As String, ByVal objectSid As String)
        ''' <summary>
        ''' Delegate function to tell the listview item add completed
        ''' </summary>
        ''' <remarks></remarks>
        Private Delegate Sub UpdateListHandler()
#End Region
    End Class
End Namespace
