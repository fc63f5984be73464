' Filters keystrokes on one wrapped WinForms control so that a text box accepts only digits. The
' control's KeyDown and KeyPress events are raised again as two private events. Those events have
' no handlers until HandleEvents attaches the integer-mode pair. KeyDown must run first, because
' it sets the flag that the following KeyPress reads to decide whether to drop the character.
Option Explicit On
Option Strict On

Namespace Reporting

    Friend Class ControlKeyFilter

        Private Const Me_ As String = "Control Events"

        ''' <summary>
        ''' WithEvents lets the Handles clauses below hook this control's KeyDown and KeyPress as
        ''' soon as the constructor assigns it.
        ''' </summary>
        Private WithEvents _Control As System.Windows.Forms.Control
        Private Event TextBoxEnableSpaceKey As KeyDownHandler
        Private Event TextBoxAllowsOnlyInteger As KeyPressHandler

        ''' <summary>
        ''' Set by each KeyDown and read by the KeyPress that follows it; True means the pending
        ''' character is rejected, and it is set for far more than Shift.
        ''' </summary>
        Private mblnShiftPressed As Boolean = False

        Public Sub New(ByVal Control As System.Windows.Forms.Control)
            _Control = Control
        End Sub

        Private Sub TextBoxAllowsOnlyIntegerKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)

            mblnShiftPressed = False

            ' Example: pressing A leaves the flag True, since A is not a top-row digit, a keypad
            ' digit or Backspace; pressing 7 or Backspace leaves it False.
            If ((e.KeyCode >= System.Windows.Forms.Keys.D0 And e.KeyCode <= System.Windows.Forms.Keys.D9) = False) Then

                If ((e.KeyCode >= System.Windows.Forms.Keys.NumPad0 And e.KeyCode <= System.Windows.Forms.Keys.NumPad9) = False) Then

                    If e.KeyCode <> System.Windows.Forms.Keys.Back Then
                        mblnShiftPressed = True
                    End If

                End If

            End If

            ' This is an exact comparison, so Shift alone blocks Shift+5 while Shift held with
            ' Ctrl does not match here.
            If System.Windows.Forms.Control.ModifierKeys = System.Windows.Forms.Keys.Shift Then
                mblnShiftPressed = True
            End If

        End Sub

        Private Sub TextBoxAllowsOnlyIntegerKeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)

            Dim objTextBox As System.Windows.Forms.TextBox = CType(_Control, System.Windows.Forms.TextBox)

            ' An empty box also rejects a typed 0, so a value typed from empty cannot begin with
            ' zero.
            If (mblnShiftPressed = True) Or (objTextBox.TextLength = 0 And e.KeyChar = "0") Then
                e.Handled = True
            End If
        End Sub

        Private Sub _Control_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles _Control.KeyPress
            RaiseEvent TextBoxAllowsOnlyInteger(sender, e)
        End Sub

        Private Sub _Control_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles _Control.KeyDown
            RaiseEvent TextBoxEnableSpaceKey(sender, e)
        End Sub

        Public Sub HandleEvents(ByVal Action As ReportConstants.TextBoxInputMode)

            Try
                Select Case Action

                    Case ReportConstants.TextBoxInputMode.TextBoxAllowsOnlyInteger

                        ' this code makes sure that the textbox allows only integers ....
                        If _Control.GetType Is GetType(System.Windows.Forms.TextBox) Then
                            'Bind keydown and keypress events
                            AddHandler TextBoxEnableSpaceKey, AddressOf TextBoxAllowsOnlyIntegerKeyDown
                            ' Each call adds another copy of both handlers; they only set a flag
                            ' or Handled, so copies repeat the same result.
                            AddHandler TextBoxAllowsOnlyInteger, AddressOf TextBoxAllowsOnlyIntegerKeyPress
                        Else
                            ' The type test above compares the exact type, so a class derived from
                            ' TextBox also lands here; the exception goes straight to the Catch
                            ' and is only logged.
                            Throw New InvalidCastException
                        End If

                End Select
            Catch eX As Exception
                WriteToLog(Err.Number, eX.Message, Me_, "HandleEvents", "")
            End Try

        End Sub

        ''' <summary>
        ''' These signatures match Control.KeyDown and KeyPress, so the original event arguments
        ''' pass through, and Handled set by a handler reaches the control.
        ''' </summary>
        Private Delegate Sub KeyDownHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Private Delegate Sub KeyPressHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)

    End Class

End Namespace
