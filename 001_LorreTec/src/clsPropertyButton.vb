' Holds the editable properties of one table button and checks edits before storing them,
' restoring the value captured at construction whenever input is rejected. The constructor records
' width, height and table number twice: once as the current value and once as the Original*
' baseline. The Breite, Hoehe and Tischnummer setters fall back to that baseline on failure,
' usually after showing a dialog. Size checks run only when KeineGroessenaend was passed as True,
' and Rund ignores writes when keineFormaend was True. Tischnummer also strips leading zeros,
' normalises the decimal separator and rejects numbers already listed in the AlleTischnummern
' array passed in.
Imports System.ComponentModel

''' <summary>
''' DefaultProperty makes Tischnummer the property a property browser selects first; the Category
''' prefixes "01 " to "04 " fix the order in which the groups sort.
''' </summary>
<DefaultProperty("Tischnummer")> Public Class clsPropertyButton
    Protected bWidth As String
    Protected bHeight As String
    Protected bColor1 As Color
    Protected bColor2 As Color
    Protected bTischnummer As String
    Protected bRund As Boolean
    Protected bTag As String
    Protected bTischButton As Integer
    Protected bOriginalForm As Integer
    ''' <summary>
    ''' Table numbers a new Tischnummer must not duplicate; when it is Nothing the duplicate check
    ''' is skipped.
    ''' </summary>
    Protected AlleTischnummern As String()
    ''' <summary>
    ''' Baseline that the Tischnummer setter restores on every rejected input; it starts as the
    ''' constructor's table number.
    ''' </summary>
    Protected bOriginalTischnummer As String
    Protected bOriginalTischbreite As String
    Protected bOriginalTischhoehe As String
    Protected windowFont As Font = New Font("Arial", 8, FontStyle.Regular)
    Protected fore_Color As Color
    ''' <summary>
    ''' While False, the Tischnummer setter rejects any number that contains a decimal separator.
    ''' </summary>
    Private MitKomma As Boolean = False
    ''' <summary>
    ''' Taken from KeineGroessenaend; True turns on the checks in Breite and Hoehe, and False lets
    ''' any string through unchecked.
    ''' </summary>
    Private Groesse_nichtveraendern As Boolean = False
    ''' <summary>
    ''' Taken from keineFormaend; True makes writes to Rund be ignored.
    ''' </summary>
    Private Form_nichtveraendern As Boolean = False
    Protected PTag As String
    Protected PTischButton As Integer
    Protected POriginalForm As Integer

    ''' <summary>
    ''' Colour arguments are packed ARGB integers unpacked with Color.FromArgb; both optional flags
    ''' default to False, which leaves size unchecked and shape editable.
    ''' </summary>
    Public Sub New(ByVal pWidth As Integer, ByVal pHeight As Integer, ByVal pColor1 As Integer, ByVal pColor2 As Integer, ByVal pTischnr As String, ByVal pRund As Boolean, ByVal opTag As String, ByVal opTischButton As Integer, ByVal opOriginalForm As Integer, ByVal opAlleTischNummern As String(), ByVal fColor As Integer, ByVal fSchriftart As String, ByVal fSchriftgroesse As Single, Optional ByVal KeineGroessenaend As Boolean = False, Optional ByVal keineFormaend As Boolean = False)
        Me.Groesse_nichtveraendern = KeineGroessenaend
        Me.Form_nichtveraendern = keineFormaend

        'Eigenschaften der Komp.
        Me.bWidth = Trim(pWidth)
        Me.bHeight = Trim(pHeight)
        Me.bColor1 = Color.FromArgb(pColor1)
        Me.bColor2 = Color.FromArgb(pColor2)
        Me.ForeColor = Color.FromArgb(fColor)

        Me.bTischnummer = pTischnr
        Me.bRund = pRund
        Me.bTag = opTag
        Me.bTischButton = opTischButton
        Me.bOriginalForm = opOriginalForm
        ' The Original* copies are the fallback values the setters restore; they change again only
        ' through their own public setters.
        Me.bOriginalTischnummer = pTischnr
        ' Trim turns the integer sizes into strings, so a width of 80 is stored as "80" both as
        ' the current value and as the baseline.
        Me.bOriginalTischbreite = Trim(pWidth)
        Me.bOriginalTischhoehe = Trim(pHeight)
        ' The field initializer already created an Arial 8 font; it is disposed before the
        ' caller's family and size replace it.
        Me.windowFont.Dispose()
        Me.windowFont = New Font("" & fSchriftart & "", fSchriftgroesse, FontStyle.Regular)
        Me.AlleTischnummern = opAlleTischNummern
    End Sub

    <Category("04 Groesse"), Description("Breite des Buttons"), DefaultValue("unknown")> Public Property Breite() As String
        Get
            Return bWidth
        End Get
        Set(ByVal NeueBreite As String)
            ' Checks run only when the size flag is True: no decimal separator, at most three
            ' characters, and a scaled width within 25..150; each rejection restores
            ' OriginalTischbreite.
            If Groesse_nichtveraendern = True Then
                If IsNumeric(NeueBreite) Then
                    ' Any comma or dot rejects the input, so "80.0" fails even though its value is
                    ' whole.
                    If (NeueBreite.ToString.IndexOf(",") <> -1) Or (NeueBreite.ToString.IndexOf(".") <> -1) Then
                        Dim fm As New frmMessagebox("Bitte nur ganzzahlige Nummern eingeben!", "Tischplan", 4, 1)
                        fm.ShowDialog()
                        fm.Dispose()
                        bWidth = OriginalTischbreite
                        Exit Property
                    ElseIf NeueBreite.ToString.Length > 3 Then
                        Dim fm As New frmMessagebox("Maximal 3-stellige Zahlen erlaubt!", "Tischplan", 4, 1)
                        fm.ShowDialog()
                        fm.Dispose()
                        bWidth = OriginalTischbreite
                        Exit Property
                    End If
                    Dim br As Integer = CInt(NeueBreite)
                    ' The width is divided by clsFaktor.FaktorX and rounded by CInt, which rounds
                    ' .5 to even, before the range test. With FaktorX = 1, "160" gives 160 > 150
                    ' and reverts without any message, unlike the checks above.
                    If (CInt(br / clsFaktor.FaktorX) > 150) Or (CInt(br / clsFaktor.FaktorX) < 25) Then
                        bWidth = OriginalTischbreite
                        Exit Property
                    Else
                        bWidth = NeueBreite
                    End If
                Else
                    Dim fm As New frmMessagebox("Es ist ein Eingabefehler aufgetreten - bitte überprüfen sie den entsprechenden Wert!", "Tischplan", 4, 1)
                    fm.ShowDialog()
                    fm.Dispose()
                    bWidth = OriginalTischbreite
                    Exit Property
                End If
            Else
                ' Without the flag the string is stored exactly as given, including non-numeric
                ' text.
                bWidth = NeueBreite
            End If
        End Set
    End Property

    <Category("04 Groesse"), Description("Höhe des Buttons"), DefaultValue("unknown")> Public Property Hoehe() As String
        Get
            Return bHeight
        End Get
        Set(ByVal NeueHoehe As String)
            ' Same sequence as Breite, but uses clsFaktor.FaktorY and allows a scaled height of
            ' 25..75 only.
            If Groesse_nichtveraendern = True Then
                If IsNumeric(NeueHoehe) Then
                    If (NeueHoehe.ToString.IndexOf(",") <> -1) Or (NeueHoehe.ToString.IndexOf(".") <> -1) Then
                        Dim fm As New frmMessagebox("Bitte nur ganzzahlige Nummern eingeben!", "Tischplan", 4, 1)
                        fm.ShowDialog()
                        fm.Dispose()
                        bHeight = OriginalTischhoehe
                        Exit Property
                    ElseIf NeueHoehe.ToString.Length > 3 Then
                        Dim fm As New frmMessagebox("Maximal 3-stellige Zahlen erlaubt!", "Tischplan", 4, 1)
                        fm.ShowDialog()
                        fm.Dispose()
                        bHeight = OriginalTischhoehe
                        Exit Property
                    End If
                    Dim ho As Integer = CInt(NeueHoehe)

                    ' With FaktorY = 1, "80" exceeds 75 and silently reverts to
                    ' OriginalTischhoehe.
                    If (CInt(ho / clsFaktor.FaktorY) > 75) Or (CInt(ho / clsFaktor.FaktorY) < 25) Then
                        bHeight = OriginalTischhoehe
                        Exit Property
                    Else
                        bHeight = NeueHoehe
                    End If
                Else
                    Dim fm As New frmMessagebox("Es ist ein Eingabefehler aufgetreten - bitte überprüfen sie den entsprechenden Wert!", "Tischplan", 4, 1)
                    fm.ShowDialog()
                    fm.Dispose()
                    bHeight = OriginalTischhoehe
                    Exit Property
                End If
            Else
                bHeight = NeueHoehe
            End If
        End Set
    End Property

    <Category("02 Aussehen"), Description("1.Farbe des Buttons"), DefaultValue("unknown")> Public Property Color1() As Color
        Get
            Return bColor1
        End Get
        Set(ByVal NeueColor1 As Color)
            bColor1 = NeueColor1
        End Set
    End Property

    <Category("02 Aussehen"), Description("2.Farbe des Buttons"), DefaultValue("unknown")> Public Property Color2() As Color
        Get
            Return bColor2
        End Get
        Set(ByVal NeueColor2 As Color)
            bColor2 = NeueColor2
        End Set
    End Property

    <Category("02 Aussehen"), Description("Form des Buttons"), DefaultValue("unknown")> Public Property Rund() As Boolean
        Get
            Return bRund
        End Get
        Set(ByVal NeueRund As Boolean)
            ' Writes are dropped without notice when keineFormaend was True, so the getter keeps
            ' returning the constructor's value.
            If Form_nichtveraendern = False Then
                bRund = NeueRund
            End If
        End Set
    End Property

    <Category("01 Tischnummer"), Description("Tischnummer des Buttons"), DefaultValue("unknown")> Public Property Tischnummer() As String
        Get
            Return bTischnummer
        End Get
        Set(ByVal NeueTischnr As String)
            ' Removes leading zeros one at a time, at most Length times. "007" becomes "7", while
            ' "000" becomes an empty string, which later fails IsNumeric and reverts.
            Dim Laenge As Integer = NeueTischnr.Length
            For i As Integer = 1 To Laenge
                If NeueTischnr.StartsWith("0") Then
                    NeueTischnr = NeueTischnr.Remove(0, 1)
                Else
                    Exit For
                End If
            Next
            ' The seven-character limit applies after zero stripping, so "0001234567" passes as
            ' "1234567" but "12345678" is rejected.
            If NeueTischnr.Length > 7 Then
                Dim fm As New frmMessagebox("Bitte maximal 7-stellige Tischnummern eingeben!", "Tischplan", 4, 1)
                fm.ShowDialog()
                fm.Dispose()
                bTischnummer = OriginalTischnummer
            Else
                Dim akTischnummer As String
                Dim j As Integer

                ' When Kultur_Schweiz is set, a comma becomes a dot before the numeric test; in
                ' the other branch, dots become commas after it.
                If frmTischplan.Tischplan.Kultur_Schweiz = True Then NeueTischnr = NeueTischnr.Replace(",", ".")

                If IsNumeric(NeueTischnr) = True Then
                    If frmTischplan.Tischplan.Kultur_Schweiz = True Then 'SCHWEIZ
                        ' Both sides are strings, so this compares text with "1" rather than
                        ' numbers; "9" and "10" both pass.
                        If NeueTischnr < CStr(1) Then
                            Dim fm As New frmMessagebox("Tischnummer darf nicht kleiner als 1 sein!", "Tischplan", 4, 1)
                            fm.ShowDialog()
                            fm.Dispose()
                            bTischnummer = OriginalTischnummer
                            Exit Property
                        End If
                        ' Without a separator the text is accepted as is and goes on to the
                        ' duplicate check.
                        If (NeueTischnr.IndexOf(".", 0) = -1) Then
                            bTischnummer = NeueTischnr
                        Else
                            If (MitKomma = False) Then
                                Dim fm As New frmMessagebox("Bitte nur ganzzahlige Tischnummern eingeben!", "Tischplan", 4, 1)
                                fm.ShowDialog()
                                fm.Dispose()
                                bTischnummer = OriginalTischnummer
                                Exit Property
                            End If
                            ' Exactly one separator is allowed: the first and last index differ
                            ' whenever there are two or more.
                            If NeueTischnr.IndexOf(".", 0) = NeueTischnr.LastIndexOf(".") Then
                                bTischnummer = NeueTischnr
                            Else
                                MsgBox("Es ist ein Eingabefehler aufgetreten - bitte überprüfen sie den entsprechenden Wert!", MsgBoxStyle.Information)
                                bTischnummer = OriginalTischnummer
                                Exit Property
                            End If
                            '----------------------------------------------KOMMAZAHL NACHKOMMASTELLEN PRÜFEN---------------------------
                            Dim str_Laenge As Integer = bTischnummer.Length
                            ' Length minus the separator index equals the number of decimals plus
                            ' one. "12.5" gives 4 - 2 = 2, so a zero is appended to make "12.50";
                            ' "12.345" gives 6 - 2 = 4 > 3 and is rejected.
                            If (str_Laenge - bTischnummer.IndexOf(".", 0)) > 3 Then
                                Dim fm As New frmMessagebox("Tischnummer darf maximal 2 Nachkommastellen haben!", "Tischplan", 4, 1)
                                fm.ShowDialog()
                                fm.Dispose()
                                bTischnummer = OriginalTischnummer
                                Exit Property
                            ElseIf (str_Laenge - bTischnummer.IndexOf(".", 0)) = 2 Then
                                bTischnummer &= "0"
                            End If
                        End If
                    Else ' RESTLICHE WELT
                        ' Outside Kultur_Schweiz the separator is normalised to a comma, and the
                        ' same rules as the branch above then apply to it.
                        NeueTischnr = NeueTischnr.Replace(".", ",")
                        If NeueTischnr < CStr(1) Then
                            Dim fm As New frmMessagebox("Tischnummer darf nicht kleiner als 1 sein!", "Tischplan", 4, 1)
                            fm.ShowDialog()
                            fm.Dispose()
                            bTischnummer = OriginalTischnummer
                            Exit Property
                        End If
                        If (NeueTischnr.IndexOf(",", 0) = -1) Then
                            bTischnummer = NeueTischnr
                        Else
                            If (MitKomma = False) Then
                                Dim fm As New frmMessagebox("Bitte nur ganzzahlige Tischnummern eingeben!", "Tischplan", 4, 1)
                                fm.ShowDialog()
                                fm.Dispose()
                                bTischnummer = OriginalTischnummer
                                Exit Property
                            End If
                            If NeueTischnr.IndexOf(",", 0) = NeueTischnr.LastIndexOf(",") Then
                                bTischnummer = NeueTischnr
                            Else
                                MsgBox("Es ist ein Eingabefehler aufgetreten - bitte überprüfen sie den entsprechenden Wert!", MsgBoxStyle.Information)
                                bTischnummer = OriginalTischnummer
                                Exit Property
                            End If
                            '----------------------------------------------KOMMAZAHL NACHKOMMASTELLEN PRÜFEN---------------------------
                            Dim str_Laenge As Integer = bTischnummer.Length
                            If (str_Laenge - bTischnummer.IndexOf(",", 0)) > 3 Then
                                Dim fm As New frmMessagebox("Tischnummer darf maximal 2 Nachkommastellen haben!", "Tischplan", 4, 1)
                                fm.ShowDialog()
                                fm.Dispose()
                                bTischnummer = OriginalTischnummer
                                Exit Property
                            ElseIf (str_Laenge - bTischnummer.IndexOf(",", 0)) = 2 Then
                                bTischnummer &= "0"
                            End If
                        End If
                    End If
                Else
                    ' Reached when the text is not numeric after zero stripping and separator
                    ' handling, for example "A1" or an empty string.
                    Dim fm As New frmMessagebox("Es ist ein Eingabefehler aufgetreten - bitte überprüfen sie den entsprechenden Wert!", "Tischplan", 4, 1)
                    fm.ShowDialog()
                    fm.Dispose()
                    bTischnummer = OriginalTischnummer
                    Exit Property
                End If

                ' The duplicate check runs only after a value has been accepted; if
                ' AlleTischnummern is Nothing, the value stays as stored.
                If IsNothing(AlleTischnummern) Then
                    Exit Property
                Else
                    ' The loop ends at Length - 2, so the last array entry is not compared; an
                    ' empty or one-element array runs no iterations.
                    For j = 0 To (AlleTischnummern.Length - 2)
                        akTischnummer = AlleTischnummern(j)
                        If akTischnummer = bTischnummer Then
                            ' A match equal to OriginalTischnummer is allowed, so re-entering the
                            ' baseline is not a duplicate. After a revert, any later match equals
                            ' the baseline and raises no second dialog.
                            If bTischnummer <> OriginalTischnummer Then
                                Dim m As New frmMessagebox("Diese Tischnummer existiert bereits!", "Tischplan", 4, 1)
                                m.ShowDialog()
                                m.Dispose()
                                bTischnummer = OriginalTischnummer
                            End If
                        End If
                    Next
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Browsable(False) hides this property and the following bookkeeping ones from property
    ''' browsers; each is a plain pass-through to its field.
    ''' </summary>
    <Browsable(False)> Public Property Tag() As String
        Get
            Return bTag
        End Get
        Set(ByVal NeuerTag As String)
            bTag = NeuerTag
        End Set
    End Property

    <Browsable(False)> Public Property TischButton() As Integer
        Get
            Return bTischButton
        End Get
        Set(ByVal NeuerTischButton As Integer)
            bTischButton = NeuerTischButton
        End Set
    End Property

    <Browsable(False)> Public Property OriginalForm() As Integer
        Get
            Return bOriginalForm
        End Get
        Set(ByVal NeuerOriginalForm As Integer)
            bOriginalForm = NeuerOriginalForm
        End Set
    End Property

    ''' <summary>
    ''' The public setter lets callers move the baseline that rejected table numbers fall back to.
    ''' </summary>
    <Browsable(False)> Public Property OriginalTischnummer() As String
        Get
            Return bOriginalTischnummer
        End Get
        Set(ByVal NeueOriginalTischnummer As String)
            bOriginalTischnummer = NeueOriginalTischnummer
        End Set
    End Property

    <Browsable(False)> Public Property OriginalTischbreite() As String
        Get
            Return bOriginalTischbreite
        End Get
        Set(ByVal NeueOriginaleTischbreite As String)
            bOriginalTischbreite = NeueOriginaleTischbreite
        End Set
    End Property

    <Browsable(False)> Public Property OriginalTischhoehe() As String
        Get
            Return bOriginalTischhoehe
        End Get
        Set(ByVal NeueOriginaleTischhoehe As String)
            bOriginalTischhoehe = NeueOriginaleTischhoehe
        End Set
    End Property

    ''' <summary>
    ''' Initially set by the constructor from an ARGB integer; later writes are stored unchecked.
    ''' </summary>
    <Category("03 Einstellungen"), Description("ForeColor des Buttons"), DefaultValue("unknown")> Public Property ForeColor() As Color
        Get
            Return Me.fore_Color
        End Get
        Set(ByVal Value As Color)
            Me.fore_Color = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the stored Font object itself; the setter replaces the reference without disposing
    ''' the previous font.
    ''' </summary>
    <Category("03 Einstellungen"), Description("Schriftart"), DefaultValue("unknown")> Public Property Schriftart() As Font
        Get
            Return windowFont
        End Get
        Set(ByVal NeueSchriftart As Font)
            windowFont = NeueSchriftart
        End Set
    End Property
End Class
