' Fills a rich text box with a fixed set of formatted tips and lets the user choose whether tips
' should be shown. On load, the checkbox is set from the "ShowTips" application setting.
' DisplayTips then appends each heading, body and separator through the helpers, which all write
' at the end of the text and leave the font ready for the next call. When the form closes, the
' checkbox state is written back under the same key into gdtStartUpTable, so load and close make a
' read-then-write round trip of that one setting. A flag that load resets limits the refresh to
' the first activation.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Namespace Reporting
Friend Class StartupTipsForm
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' False after load. The first Activated event sets it to True, so later activations skip the
	''' refresh.
	''' </summary>
	Private bAllowSelect As Boolean
    Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click

        ' Passing 0 to LockWindowUpdate releases a window drawing lock, if one is held, so the
        ' screen can repaint once this form closes.
        LockWindowUpdate(0)

        Me.Close()
    End Sub

    ''' <summary>
    ''' Builds the tips text strictly top to bottom. Every helper inserts at the end of the box, so
    ''' the order of calls here is the order on screen. Headings go through SetAsBoldText, and
    ''' bodies and separators go through SetAsText.
    ''' </summary>
    Private Sub DisplayTips()

        SetAsBoldText("You can create your own custom reports and schedule for offline generation." & Microsoft.VisualBasic.ChrW(13) & Microsoft.VisualBasic.ChrW(10))

        SetAsText("The Custom Reports Wizard allows you to create your own reports with custom selected fields. Using the 'Power Export' tool wizard you can also schedule these custom reports. The Custom Reports Manager assists you to manage your custom reports (you can access the Custom Reports Manager from the Tools menu)." & Microsoft.VisualBasic.ChrW(13) & Microsoft.VisualBasic.ChrW(10))

        ' Space(64) with its spaces replaced gives a rule of 64 underscores. The two CRLFs after
        ' it end that line and leave one blank line before the next heading.
        SetAsText(Replace(Space(64), " ", "_") & Microsoft.VisualBasic.ChrW(13) & Microsoft.VisualBasic.ChrW(10) & Microsoft.VisualBasic.ChrW(13) & Microsoft.VisualBasic.ChrW(10))

        SetAsBoldText("You can setup and schedule multiple reports for offline generation for an Active Directory domain." & Microsoft.VisualBasic.ChrW(13) & Microsoft.VisualBasic.ChrW(10))

        SetAsText("In a few simple steps, the 'Power Export' tool wizard allows you to run and export different types of reports for an Active Directory domain at scheduled intervals. You can export the reports in different file formats." & Microsoft.VisualBasic.ChrW(13) & Microsoft.VisualBasic.ChrW(10))

        SetAsText(Replace(Space(64), " ", "_") & Microsoft.VisualBasic.ChrW(13) & Microsoft.VisualBasic.ChrW(10) & Microsoft.VisualBasic.ChrW(13) & Microsoft.VisualBasic.ChrW(10))

        ' Ends with two CRLFs instead of one, which leaves a blank line between this lead heading
        ' and the Quick Filter subheading.
        SetAsBoldText("You can apply a Quick Filter or an Advanced Filter to the data." & Microsoft.VisualBasic.ChrW(13) & Microsoft.VisualBasic.ChrW(10) & Microsoft.VisualBasic.ChrW(13) & Microsoft.VisualBasic.ChrW(10))

        SetAsBoldText("Quick Filter" & Microsoft.VisualBasic.ChrW(13) & Microsoft.VisualBasic.ChrW(10))
        SetAsText("You can use the Quick Filter tool to apply a filter to the data based on either any of the fields or a specific field in a report. You can use * (asterisk) and ? wildcard characters in the filter condition as place holders. For example, to view all data pertaining to administrators just type *admin* as the filter string. Quick Filter is very useful to quickly filter records based on just a single string without having to build queries." & Microsoft.VisualBasic.ChrW(13) & Microsoft.VisualBasic.ChrW(10) & Microsoft.VisualBasic.ChrW(13) & Microsoft.VisualBasic.ChrW(10))

        SetAsBoldText("Advanced Filter" & Microsoft.VisualBasic.ChrW(13) & Microsoft.VisualBasic.ChrW(10))
        SetAsText("You can use the Advanced Filter tool to create query-based filters and save them for future use. Advanced filters are ""named"" filters that allow you to set complex boolean filter conditions. For instance to find out all users whose password never expires and all user accounts that never expire, you can build enhanced filter conditions like :" & Microsoft.VisualBasic.ChrW(13) & Microsoft.VisualBasic.ChrW(10))
        ' Shown as plain body text and not evaluated. It only illustrates the filter syntax.
        SetAsText("[Password never expires] = 'True' AND [Account expires] = 'False'" & Microsoft.VisualBasic.ChrW(13) & Microsoft.VisualBasic.ChrW(10))

        SetAsText(Replace(Space(64), " ", "_") & Microsoft.VisualBasic.ChrW(13) & Microsoft.VisualBasic.ChrW(10) & Microsoft.VisualBasic.ChrW(13) & Microsoft.VisualBasic.ChrW(10))

        SetAsBoldText("You can search for data in a report." & Microsoft.VisualBasic.ChrW(13) & Microsoft.VisualBasic.ChrW(10))
        SetAsText("You can use the find feature to search for occurrences of specific words or characters in the report. You can use *(asterisk) wildcard character in the search criteria as a place holder for zero or more characters. EVRENO instantaneously finds all the occurrences of the search criteria and highlights the matches found. This feature is very useful to get an idea of the frequency of occurrence of certain text in the report by highlighting the occurrence of such text." & Microsoft.VisualBasic.ChrW(13) & Microsoft.VisualBasic.ChrW(10))

        SetAsText(Replace(Space(64), " ", "_") & Microsoft.VisualBasic.ChrW(13) & Microsoft.VisualBasic.ChrW(10) & Microsoft.VisualBasic.ChrW(13) & Microsoft.VisualBasic.ChrW(10))

        SetAsBoldText("You can add/remove columns displayed in the grid." & Microsoft.VisualBasic.ChrW(13) & Microsoft.VisualBasic.ChrW(10))
        SetAsText("Using the Advanced Filter tool you can choose the columns to be displayed in the grid for each report. You can create named filters to filter unwanted columns without building queries. Just give a name for the Filter and then click on Fields to filter the unwanted fields and click Save." & Microsoft.VisualBasic.ChrW(13) & Microsoft.VisualBasic.ChrW(10))

        SetAsText(Replace(Space(64), " ", "_") & Microsoft.VisualBasic.ChrW(13) & Microsoft.VisualBasic.ChrW(10) & Microsoft.VisualBasic.ChrW(13) & Microsoft.VisualBasic.ChrW(10))

        SetAsBoldText("You can create meaningful reports by sorting on the columns." & Microsoft.VisualBasic.ChrW(13) & Microsoft.VisualBasic.ChrW(10))
        SetAsText("You can view and print meaningful information by grouping together certain useful field values in columns. (You can sort and group field values by clicking on the required column heading)." & Microsoft.VisualBasic.ChrW(13) & Microsoft.VisualBasic.ChrW(10))

        SetAsText(Replace(Space(64), " ", "_") & Microsoft.VisualBasic.ChrW(13) & Microsoft.VisualBasic.ChrW(10) & Microsoft.VisualBasic.ChrW(13) & Microsoft.VisualBasic.ChrW(10))

        ' Appending leaves the caret at the end. Setting it to 0 returns it to the first character
        ' once all the tips are in.
        txtTips.SelectionStart = 0
    End Sub
	
	
	
	''' <summary>
	''' Refreshes only on the first activation after load. bAllowSelect stays True until the next
	''' load resets it.
	''' </summary>
	Private Sub frmTipsWindow_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated

        If bAllowSelect = True Then
            Exit Sub
        Else
            bAllowSelect = True

            Me.Refresh()


        End If

    End Sub
	
	
    Private Sub Form_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        bAllowSelect = False
        Me.Text = "Tips"

        ' IIf evaluates both branches and returns Object, which Option Strict Off converts to
        ' CheckState. The setting's value is used as a Boolean test: true gives Checked, and false
        ' gives Unchecked.
        chkShowTip.CheckState = VB.IIf(ApplicationSettingsValue("ShowTips"), CheckState.Checked, CheckState.Unchecked)

        ' Runs after the checkbox is set, so the tips are built once per load.
        DisplayTips()
    End Sub


    ''' <summary>
    ''' Inserting at the end with a bold 11-point selection font formats only the new text. The
    ''' second half resets the font at the new end to non-bold 10 point. SetAsText relies on this
    ''' reset because it changes the size but never clears bold.
    ''' </summary>
    Private Sub SetAsBoldText(ByRef strText As String)



        txtTips.SelectionStart = Len(txtTips.Text)
        txtTips.SelectionFont = VB6.FontChangeBold(txtTips.SelectionFont, True)
        txtTips.SelectionFont = VB6.FontChangeSize(txtTips.SelectionFont, 11)
        txtTips.SelectedText = strText

        txtTips.SelectionStart = Len(txtTips.Text)
        txtTips.SelectionFont = VB6.FontChangeBold(txtTips.SelectionFont, False)
        txtTips.SelectionFont = VB6.FontChangeSize(txtTips.SelectionFont, 10)

    End Sub
	
	''' <summary>
	''' Follows the same append-then-reset pattern as SetAsBoldText, but only toggles italic and
	''' leaves the size as it was.
	''' </summary>
	Public Sub SetAsItalicText(ByVal strText As String)
        txtTips.SelectionStart = Len(txtTips.Text)
        txtTips.SelectionFont = VB6.FontChangeItalic(txtTips.SelectionFont, True)
        txtTips.SelectedText = strText
        txtTips.SelectionStart = Len(txtTips.Text)
        txtTips.SelectionFont = VB6.FontChangeItalic(txtTips.SelectionFont, False)
    End Sub

    ''' <summary>
    ''' Sets 10 point before inserting, so text that follows a bold heading appears at body size.
    ''' Boldness is inherited from whatever the previous helper left at the end.
    ''' </summary>
    Private Sub SetAsText(ByRef strText As String)

        txtTips.SelectionStart = Len(txtTips.Text)
        txtTips.SelectionFont = VB6.FontChangeSize(txtTips.SelectionFont, 10)
        txtTips.SelectedText = strText
        ' Leaves the caret at the end so the next append continues after this text.
        txtTips.SelectionStart = Len(txtTips.Text)

    End Sub

	
    ''' <summary>
    ''' Handles FormClosed, so the value is saved whichever way the form is closed, including
    ''' through cmdClose. The comparison stores True only for Checked; Unchecked and Indeterminate
    ''' both save False.
    ''' </summary>
    Private Sub Form_Unload(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed

        WriteApplicationStartUpSettingsValueToTable("ShowTips", (chkShowTip.CheckState = System.Windows.Forms.CheckState.Checked), gdtStartUpTable)

    End Sub
End Class
End Namespace
