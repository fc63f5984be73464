' Resolves a recipient name the directory could not match uniquely, letting the user pick a
' suggested entry or drop the name. The caller sets ToAddressName and SearchResultCollection
' before showing the dialog. On first activation, several results fill the tree and zero results
' switch to a no-suggestions state. On OK the caller reads ISDeleteThisList and UserDisplayName,
' the latter being the chosen node's cn.
Namespace App.AddressCheck
Friend Class CheckNamesDialog

    Private mUserDisplayName As String

    ''' <summary>
    ''' True only when the user left the delete option checked on OK; the caller reads it after the
    ''' dialog closes.
    ''' </summary>
    Private mISDeleteThisList As Boolean = False


    Public Property UserDisplayName() As String

        Get

            Return mUserDisplayName

        End Get

        Set(ByVal value As String)

            mUserDisplayName = value

        End Set

    End Property

    Public Property ISDeleteThisList() As Boolean

        Get

            Return mISDeleteThisList

        End Get

        Set(ByVal value As Boolean)

            mISDeleteThisList = value

        End Set

    End Property

    ''' <summary>
    ''' Must be set before the form is first activated, because the Activated handler reads its
    ''' Count directly.
    ''' </summary>
    Public WriteOnly Property SearchResultCollection() As System.DirectoryServices.SearchResultCollection

        Set(ByVal value As System.DirectoryServices.SearchResultCollection)

            mSearchResultCollection = value

        End Set

    End Property
    Private mSearchResultCollection As System.DirectoryServices.SearchResultCollection
    Private mToAddressName As String
    ''' <summary>
    ''' Activated fires every time the form regains focus, so this flag, reset in Load, keeps the
    ''' tree from being filled more than once.
    ''' </summary>
    Private mIsLoaded As Boolean
    Private mFACILITY_NAME As String = "CheckNamesDialog"


    Public WriteOnly Property ToAddressName() As String

        Set(ByVal Value As String)
            mToAddressName = Value
        End Set

    End Property

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()

    End Sub

    Public Sub New()

        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub


    ''' <summary>
    ''' A count of exactly one falls through both branches and leaves the tree empty.
    ''' </summary>
    Private Sub CheckNamesDialog_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated

        Dim strClass As String
        Dim objSearchResult As System.DirectoryServices.SearchResult
        Dim sDisplayName As String

        If mIsLoaded = False Then
            mIsLoaded = True
            If mSearchResultCollection.Count > 1 Then

                For Each objSearchResult In mSearchResultCollection
                    ' Each result needs at least one cn and one mail value, since index 0 is read;
                    ' cn Sales with mail sales gives the text Sales[sales].
                    sDisplayName = objSearchResult.Properties("cn")(0).ToString + "[" + objSearchResult.Properties("mail")(0).ToString + "]"
                    ' The class is lower-cased before comparing; anything other than user or group
                    ' is shown as Contact, and the same string serves as image key and
                    ' selected-image key into IconList.
                    If objSearchResult.GetDirectoryEntry.SchemaClassName.ToLower = "user" Then
                        strClass = "User"
                    ElseIf objSearchResult.GetDirectoryEntry.SchemaClassName.ToLower = "group" Then
                        strClass = "Group"
                    Else
                        strClass = "Contact"
                    End If

                    ' The node key is the bare cn, which OK returns, while the visible text
                    ' carries the mail in brackets.
                    Dim objNode As TreeNode = Me.SuggestionTree.Nodes.Add(objSearchResult.Properties("cn")(0).ToString, sDisplayName, strClass, strClass)


                    ' The mail kept in Tag is what the Properties button passes on.
                    objNode.Tag = objSearchResult.Properties("mail")(0).ToString

                Next
                ChangeToOption.Checked = True
            ElseIf mSearchResultCollection.Count = 0 Then
                ConStInGView()
            End If
        End If


    End Sub

    ''' <summary>
    ''' No-match state: one placeholder node, tree and Properties disabled, delete preselected, and
    ''' the label rewritten over the one set in Load.
    ''' </summary>
    Private Sub ConStInGView()
        Me.SuggestionTree.Nodes.Clear()
        SuggestionTree.Nodes.Add("(No suggestions)")
        DeleteOption.Checked = True
        SuggestionTree.Enabled = False
        PropertiesBtn.Enabled = False
        DescriptionLabel.Text = DirectoryServicesHelper.gProductLongName + " does not recognize " + """" + mToAddressName + """"
    End Sub

    Private Sub CheckNamesDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        mIsLoaded = False
        Me.SuggestionTree.ImageList = IconList
        DescriptionLabel.Text = DirectoryServicesHelper.gProductLongName + " Founds more than one " + """" + mToAddressName + """"
    End Sub

    ''' <summary>
    ''' Exceptions are only logged, so a failure leaves the dialog open with DialogResult unchanged.
    ''' </summary>
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkBtn.Click

        Try

            If DeleteOption.Checked Then
                mISDeleteThisList = True
                mUserDisplayName = String.Empty
            Else
                mISDeleteThisList = False
                ' And does not short-circuit, but both operands are safe to evaluate here; with
                ' nothing selected the name comes back empty.
                If Me.SuggestionTree.Nodes.Count > 0 And Not Me.SuggestionTree.SelectedNode Is Nothing Then
                    mUserDisplayName = Me.SuggestionTree.SelectedNode.Name
                Else
                    mUserDisplayName = String.Empty
                End If

            End If

            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()

        Catch ex As Exception
            DirectoryServicesHelper.WriteToLogFile(mFACILITY_NAME, "OK_Button_Click", ex.Message, DirectoryServicesHelper.gErrorLogFileName, 0L)
        End Try

    End Sub

    ''' <summary>
    ''' Does nothing when no node is selected; otherwise shows the node's cn and mail in a modal
    ''' dialog and disposes it afterwards.
    ''' </summary>
    Private Sub PropertiesButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PropertiesBtn.Click

        Try

            If Me.SuggestionTree.SelectedNode Is Nothing Then
            Else
                Dim objFrmProperties As New RecipientPropertiesDialog
                objFrmProperties.DisplayName = Me.SuggestionTree.SelectedNode.Name
                objFrmProperties.EMail = CType(Me.SuggestionTree.SelectedNode.Tag, String)
                objFrmProperties.ShowDialog()
                objFrmProperties.Dispose()
                objFrmProperties = Nothing
            End If

        Catch ex As Exception
            DirectoryServicesHelper.WriteToLogFile(mFACILITY_NAME, "PropertiesButton_Click", ex.Message, DirectoryServicesHelper.gErrorLogFileName, 0L)
        End Try

    End Sub

    ''' <summary>
    ''' A double-click on a node runs the same logic as pressing OK.
    ''' </summary>
    Private Sub tvwUser_NodeMouseDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles SuggestionTree.NodeMouseDoubleClick
        OK_Button_Click(OkBtn, New System.EventArgs)
    End Sub
End Class
End Namespace
