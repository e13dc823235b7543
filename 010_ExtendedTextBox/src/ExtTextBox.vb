' Extends a text box so typed characters are filtered by the chosen InputType, and its background
' colour changes when it gains and loses focus. Every KeyPress goes through ValidateInput, and a
' False result marks the key as handled so it never reaches the text. In the numeric modes a minus
' key can flip the sign of the current Text and then be consumed. Decimal entry can cap the digits
' before and after the separator through two properties, where zero means no cap.
Imports System.ComponentModel
Imports System.Globalization

Public Class ExtTextBox

    Private mInputType As enmInputType
    ''' <summary>
    ''' Both colours stay Color.Empty until they are set, and Enter and Leave assign them to
    ''' BackColor whether or not they were set.
    ''' </summary>
    Private mOnFocusColor As Color
    Private mOnLeaveColor As Color
    Private mOnFocusSelText As Boolean
    Private mAcceptMinus As Boolean
    ''' <summary>
    ''' Both digit limits only take effect when they are above zero, so zero or a negative value
    ''' means no limit.
    ''' </summary>
    Private mInputKommaDigits As Integer
    Private mPreInputKommaDigits As Integer

    Public Sub New()
        InitializeComponent()
        ' Filtering only sees typed keys, so Ctrl+V and the context menu are turned off to keep
        ' pasted text from going around it.
        ShortcutsEnabled = False
        ' The control starts with no filtering, and a value set on the form replaces this default
        ' afterwards.
        InputType = enmInputType.No_Validation
    End Sub

    <Description("Changes the BackColor on Focus")> _
    Public Property OnFocusColor As Color
        Get
            Return mOnFocusColor
        End Get
        Set(ByVal Value As Color)
            mOnFocusColor = Value
        End Set
    End Property

    <Description("Accept Minus on Input")> _
    Public Property OnAcceptMinus As Boolean
        Get
            Return mAcceptMinus
        End Get
        Set(ByVal Value As Boolean)
            mAcceptMinus = Value
        End Set
    End Property

    <Description("Changes BackColor On Lost Focus")> _
Public Property OnLeaveColor As Color
        Get
            Return mOnLeaveColor
        End Get
        Set(ByVal Value As Color)
            mOnLeaveColor = Value
        End Set
    End Property

    <Description("Selects the Text On Focus if True")> _
Public Property OnFocusSelText As Boolean
        Get
            Return mOnFocusSelText
        End Get
        Set(ByVal Value As Boolean)
            mOnFocusSelText = Value
        End Set
    End Property

    Private Sub ExtTextBox_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Enter
        BackColor = mOnFocusColor
        ' Selecting the whole text lets the first keystroke replace it. Len gives 0 for empty
        ' text.
        If mOnFocusSelText = True Then
            SelectionStart = 0
            SelectionLength = Len(Text)
        End If

    End Sub

    Private Sub ExtTextBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress

        ' Setting Handled to True drops the character. ValidateInput also returns False after it
        ' rewrites Text for a sign change, so the minus key itself is not typed as well.
        If Not ValidateInput(e.KeyChar) Then e.Handled = True

    End Sub

    Private Sub ExtTextBox_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Leave
        BackColor = mOnLeaveColor

    End Sub

    Public Enum enmInputType
        [Integer]
        Alphabets
        [Decimal]
        AlphaNumeric
        No_Validation
        Numeric10Space1
    End Enum

    <Description("Selection of Choosing Input Possibilities")> _
    Public Property InputType() As enmInputType
        Get
            Return mInputType
        End Get
        Set(ByVal Value As enmInputType)
            mInputType = Value
        End Set
    End Property

    <Description("KommaDigits")> _
Public Property DecimalKommaDigits As Integer
        Get
            Return mInputKommaDigits
        End Get
        Set(ByVal Value As Integer)
            mInputKommaDigits = Value
        End Set
    End Property

    <Description("PreKommaDigits")> _
   Public Property PreDecimalKommaDigits As Integer
        Get
            Return mPreInputKommaDigits
        End Get
        Set(ByVal Value As Integer)
            mPreInputKommaDigits = Value
        End Set
    End Property


    ''' <summary>
    ''' Returns True to let the key through and False to block it. For a minus key in the numeric
    ''' modes it may change Text itself before returning False.
    ''' </summary>
    Private Function ValidateInput(ByRef keyC As Char) As Boolean
        Dim tmpChar As String = ","
        Dim tmpMinus As String = "-"
        Dim tmpOut As Long = 0
        Dim tmpDecimal As Decimal
        Dim tmpText As String

        ' The decimal separator is a period when the current region's name is "CH" and a comma
        ' otherwise.
        If RegionInfo.CurrentRegion.Name = "CH" Then
            tmpChar = "."
        End If

        ' Backspace and other control characters pass in every mode, so editing keys are never
        ' blocked.
        If Char.IsControl(keyC) = True Then
            Return True
        End If

        Select Case mInputType
            Case enmInputType.Integer
                'Steuerzeichen ausgefiltert
                If Char.IsNumber(keyC) = True Or (mAcceptMinus = True And keyC = tmpMinus) Then ' Wenn Zahl
                    ' For example, Text "42" plus a minus key becomes "-42" with the caret at the
                    ' end. "-42" goes back to "42". Empty or unparsable Text rejects the minus.
                    If keyC = tmpMinus Then
                        If Long.TryParse(Text, tmpOut) = True Then
                            If tmpOut > 0 Then
                                'Einfügung eines Minuszeichens
                                Text = Text.Insert(0, "-")
                                'Curser ganz nach ganz rechts verschieben
                                SelectionStart = Text.Length
                                Return False
                            ElseIf tmpOut < 0 Then
                                'Wenn Zahl schon negativ, soll Minus weggenommen werden
                                Text = Text.Remove(0, 1)
                                SelectionStart = Text.Length
                                Return False
                            ElseIf tmpOut = 0 Then
                                ' For a value of zero, such as "0", the minus is typed normally at
                                ' the caret.
                                Return True
                                'Nichts machen
                            End If
                        Else
                            Return False
                        End If
                    End If
                    Return True

                Else

                    Return False

                End If

            Case enmInputType.Decimal
                tmpText = Text
                ' Split returns one piece when Text has no separator yet (empty Text also gives
                ' one piece), so only the first separator is accepted.
                If Char.IsNumber(keyC) = True Or (keyC = tmpChar And Split(Text, tmpChar).Length <= 1) Or (mAcceptMinus = True And keyC = tmpMinus) Then
                    If keyC = tmpMinus Then
                        If Decimal.TryParse(Text, tmpDecimal) = True Then
                            If tmpDecimal > 0 Then
                                Text = Text.Insert(0, "-")
                                SelectionStart = Text.Length
                                Return False
                            ElseIf tmpDecimal < 0 Then
                                Text = Text.Remove(0, 1)
                                SelectionStart = Text.Length
                                Return False
                            ElseIf tmpDecimal = 0 Then
                                Return True
                            End If
                        Else
                            Return False
                        End If
                    End If

                    ' When text is selected, the key will replace it, so the digit limits below
                    ' are skipped.
                    If SelectionLength > 0 Then
                        Return True
                    End If
                    If mPreInputKommaDigits > 0 Then
                        'Hier muss bei Eingabe eine begrenzung der Vorkommastellen statt finden

                        If Text.Contains(tmpChar) = False Then
                            If Not keyC = tmpChar Then
                                ' These lengths are counted over the whole Text, wherever the
                                ' caret is. For example, with a limit of 3 and Text "123", the key
                                ' "4" is refused, but a separator is still accepted.
                                If Text.Substring(0, Text.Length).Length >= mPreInputKommaDigits Then
                                    Return False
                                End If
                            End If
                        End If
                    End If

                    If mInputKommaDigits > 0 Then
                        'Nach Dem Komma dürfen nur X Zeichen verwendet werden
                        'Wenn Komma enthalten
                        If Text.Contains(tmpChar) = True Then
                            ' For example, with a limit of 2 and Text "1,23", the two characters
                            ' after the last separator already reach the limit, so "4" is refused.
                            If Text.Substring(Text.LastIndexOf(tmpChar) + 1).Length >= mInputKommaDigits Then
                                Return False
                            End If
                            Return True
                        End If
                        Return True
                    End If
                    Return True
                Else
                    Return False
                End If

            Case enmInputType.Alphabets
                ' Any Unicode letter passes, and so do space and other whitespace characters.
                If Char.IsLetter(keyC) = True Or Char.IsWhiteSpace(keyC) = True Then

                    Return True

                Else

                    Return False

                End If

            Case enmInputType.AlphaNumeric
                ' The same as Alphabets, but digits are also allowed.
                If Char.IsLetterOrDigit(keyC) = True Or Char.IsWhiteSpace(keyC) = True Then

                    Return True

                Else

                    Return False

                End If

            Case enmInputType.No_Validation
                Return True

            Case enmInputType.Numeric10Space1
                ' Digits 0 to 9 and one separator: the till's quantity entry ("0,000"), which is read
                ' with Decimal.Parse. A minus, where accepted, turns the quantity's sign as in Decimal
                ' (the order window's +/- key).
                If mAcceptMinus = True And keyC = tmpMinus And Decimal.TryParse(Text, tmpDecimal) = True Then
                    If tmpDecimal = 0 Then Return True
                    Text = If(tmpDecimal > 0, Text.Insert(0, "-"), Text.Remove(0, 1))
                    SelectionStart = Text.Length
                    Return False
                End If
                ' Only ASCII 0 to 9 pass here, unlike Char.IsNumber in the Integer and Decimal
                ' modes, which also accepts other Unicode numeric characters.
                If (keyC >= "0"c And keyC <= "9"c) Or (keyC = tmpChar And Split(Text, tmpChar).Length <= 1) Then
                    Return True
                Else
                    Return False
                End If

        End Select

    End Function

End Class
