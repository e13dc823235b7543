' Drives ExtTextBox's key filter through its KeyPress handling, as a form's key messages do:
' a key that the filter lets through is then inserted at the caret.
Public Class ExtTextBoxTests

    ''' <summary>
    ''' The subclass exists to reach the protected OnKeyPress.
    ''' </summary>
    Private Class TypedBox
        Inherits ExtTextBox

        Public Sub Type(keys As String)
            For Each c As Char In keys
                Dim e As New KeyPressEventArgs(c)
                OnKeyPress(e)
                ' Handled means the filter refused the key. Otherwise the character replaces the
                ' selection and the caret moves past it.
                If Not e.Handled Then
                    Dim pos As Integer = SelectionStart
                    Text = Text.Remove(pos, SelectionLength).Insert(pos, c)
                    SelectionStart = pos + 1
                End If
            Next
        End Sub
    End Class

    Private Function Box(type As ExtTextBox.enmInputType, Optional minus As Boolean = False) As TypedBox
        Dim b As New TypedBox()
        b.InputType = type
        b.OnAcceptMinus = minus
        Return b
    End Function

    <Fact>
    Public Sub Integer_takes_digits_only()
        Dim b = Box(ExtTextBox.enmInputType.Integer)
        ' The letter, the comma, the minus (not accepted here) and the space are refused, which
        ' leaves "123".
        b.Type("1a2,-3 ")
        Assert.Equal("123", b.Text)
    End Sub

    <Fact>
    Public Sub Minus_toggles_the_sign_of_the_whole_text_only_when_accepted()
        Dim b = Box(ExtTextBox.enmInputType.Integer, True)
        b.Type("-")
        ' A minus on empty text changes nothing.
        Assert.Equal("", b.Text)
        b.Type("12-")
        ' The minus is not inserted at the caret; it turns the sign of the whole text, so "12"
        ' becomes "-12".
        Assert.Equal("-12", b.Text)
        b.Type("-")
        Assert.Equal("12", b.Text)

        Dim d = Box(ExtTextBox.enmInputType.Decimal, True)
        d.Type("3,5-")
        Assert.Equal("-3,5", d.Text)

        Dim n = Box(ExtTextBox.enmInputType.Integer)
        n.Type("12-")
        Assert.Equal("12", n.Text)
    End Sub

    <Fact>
    Public Sub Decimal_takes_one_separator_and_keeps_the_digit_limits()
        Dim b = Box(ExtTextBox.enmInputType.Decimal)
        b.PreDecimalKommaDigits = 3
        b.DecimalKommaDigits = 2
        ' With 3 digits before the separator, "4" and "5" are refused. The second comma is
        ' refused. With 2 digits after it, "6" and "7" are kept and "8", "9" and "x" are refused,
        ' which gives "123,67".
        b.Type("12345,6,789x")
        Assert.Equal("123,67", b.Text)
    End Sub

    <Fact>
    Public Sub Letters_and_alphanumerics_take_whitespace_and_refuse_the_rest()
        Dim a = Box(ExtTextBox.enmInputType.Alphabets)
        a.Type("Ab 1c-")
        Assert.Equal("Ab c", a.Text)

        Dim an = Box(ExtTextBox.enmInputType.AlphaNumeric)
        an.Type("Ab 1c-,")
        Assert.Equal("Ab 1c", an.Text)

        Dim nv As New TypedBox()
        ' With no InputType set, every key goes through.
        nv.Type("a1-,")
        Assert.Equal("a1-,", nv.Text)
    End Sub

    <Fact>
    Public Sub Numeric10Space1_takes_digits_and_one_separator_and_nothing_else()
        ' The till's quantity entry: the text must stay readable by Decimal.Parse; the minus, where
        ' accepted, turns the sign of the whole quantity.
        Dim b = Box(ExtTextBox.enmInputType.Numeric10Space1, True)
        ' "12,5" is typed, the minus turns it into "-12,5", the space and the second comma are
        ' refused, "3" follows and "x" is refused.
        b.Type("1a2,5- ,3x")
        Assert.Equal("-12,53", b.Text)
        Assert.Equal(-12.53D, Decimal.Parse(b.Text))
    End Sub

End Class
