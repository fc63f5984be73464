' Stand-in for the VB6 compatibility library (Microsoft.VisualBasic.Compatibility), which Mono lacks.
' It holds only the members that the program calls.
Namespace Microsoft.VisualBasic.Compatibility.VB6
    Public Module Support
        Private Const TwipsPerPixel As Single = 15.0F

        ' VB6's Format: text that reads as a number or a date is formatted as one, and in a date
        ' style "m" is the month (the minute only right after an hour, "n" is the minute), as
        ' the letters of a date style are read without regard to case.
        Public Function Format(ByVal expression As Object, Optional ByVal style As String = "") As String
            If TypeOf expression Is String AndAlso style <> "" Then
                If IsNumeric(expression) Then
                    expression = CDbl(expression)
                ElseIf IsDate(expression) Then
                    expression = CDate(expression)
                End If
            End If
            If TypeOf expression Is Date AndAlso style <> "" Then
                Dim sbStyle As New System.Text.StringBuilder
                Dim blnAfterHour As Boolean = False
                For Each chr As Char In style
                    Select Case chr
                        Case "m"c, "M"c
                            sbStyle.Append(If(blnAfterHour, "m"c, "M"c))
                        Case "n"c, "N"c
                            sbStyle.Append("m"c)
                        Case Else
                            sbStyle.Append(chr)
                            If Char.ToLower(chr) = "h"c Then
                                blnAfterHour = True
                            ElseIf Char.IsLetter(chr) Then
                                blnAfterHour = False
                            End If
                    End Select
                Next
                style = sbStyle.ToString()
            End If
            Return Strings.Format(expression, style)
        End Function

        ' A copy of the array, as VB6 handed arrays back by value.
        Public Function CopyArray(ByVal source As Array) As Array
            If source Is Nothing Then Return Nothing
            Return CType(source.Clone(), Array)
        End Function

        Public Function TwipsToPixelsX(ByVal twips As Double) As Single
            Return CSng(twips / TwipsPerPixel)
        End Function

        Public Function TwipsToPixelsY(ByVal twips As Double) As Single
            Return CSng(twips / TwipsPerPixel)
        End Function

        Public Function PixelsToTwipsX(ByVal pixels As Double) As Single
            Return CSng(pixels * TwipsPerPixel)
        End Function

        Public Function PixelsToTwipsY(ByVal pixels As Double) As Single
            Return CSng(pixels * TwipsPerPixel)
        End Function

        Public Function GetItemData(ByVal list As Object, ByVal index As Integer) As Integer
            Dim item = TryCast(list.Items(index), ListBoxItem)
            If item Is Nothing Then Return 0
            Return item.ItemData
        End Function

        Public Sub SetItemData(ByVal list As Object, ByVal index As Integer, ByVal itemData As Integer)
            Dim item = TryCast(list.Items(index), ListBoxItem)
            If item Is Nothing Then
                list.Items(index) = New ListBoxItem(CStr(list.Items(index)), itemData)
            Else
                item.ItemData = itemData
            End If
        End Sub

        Public Function GetItemString(ByVal list As Object, ByVal index As Integer) As String
            Return list.GetItemText(list.Items(index))
        End Function

        ' Sets the text of an item, keeping the number beside it.
        Public Sub SetItemString(ByVal list As Object, ByVal index As Integer, ByVal itemString As String)
            Dim item = TryCast(list.Items(index), ListBoxItem)
            If item Is Nothing Then
                list.Items(index) = itemString
            Else
                item.ItemString = itemString
                list.Items(index) = item
            End If
        End Sub

        Public Function FontChangeBold(ByVal font As Font, ByVal bold As Boolean) As Font
            Return FontChangeStyle(font, FontStyle.Bold, bold)
        End Function

        Public Function FontChangeItalic(ByVal font As Font, ByVal italic As Boolean) As Font
            Return FontChangeStyle(font, FontStyle.Italic, italic)
        End Function

        Public Function FontChangeUnderline(ByVal font As Font, ByVal underline As Boolean) As Font
            Return FontChangeStyle(font, FontStyle.Underline, underline)
        End Function

        Public Function FontChangeSize(ByVal font As Font, ByVal size As Decimal) As Font
            Return New Font(font.FontFamily, CSng(size), font.Style, font.Unit)
        End Function

        Private Function FontChangeStyle(ByVal font As Font, ByVal style As FontStyle, ByVal isSet As Boolean) As Font
            ' A control or tree node without a font of its own (Nothing) shows the default font.
            If font Is Nothing Then font = System.Windows.Forms.Control.DefaultFont
            Dim newStyle As FontStyle = If(isSet, font.Style Or style, font.Style And Not style)
            Return New Font(font, newStyle)
        End Function
    End Module

    ' An item of a list or combo box with the number that VB6 kept beside it.
    Public Class ListBoxItem
        Public ItemString As String
        Public ItemData As Integer

        Public Sub New(ByVal itemString As String, ByVal itemData As Integer)
            Me.ItemString = itemString
            Me.ItemData = itemData
        End Sub

        Public Overrides Function ToString() As String
            Return ItemString
        End Function
    End Class

    ' A string of fixed length, padded with blanks or cut to its length.
    Public Class FixedLengthString
        Private ReadOnly m_length As Integer
        Private m_value As String

        Public Sub New(ByVal length As Integer)
            m_length = length
            m_value = New String(ChrW(0), length)
        End Sub

        Public Sub New(ByVal length As Integer, ByVal initialValue As String)
            Me.New(length)
            Value = initialValue
        End Sub

        Public Property Value() As String
            Get
                Return m_value
            End Get
            Set(ByVal newValue As String)
                m_value = Left(newValue & Space(m_length), m_length)
            End Set
        End Property

        Public Overrides Function ToString() As String
            Return m_value
        End Function
    End Class
End Namespace
